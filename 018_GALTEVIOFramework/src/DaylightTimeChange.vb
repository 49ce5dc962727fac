''' <summary>
''' A yearly change between standard and daylight time: the dayOfWeekIndex-th (1 to 4, 5 = last)
''' dayOfWeek of the month, at timeOfDay local time.
''' </summary>
<Serializable>
Public Class DaylightTimeChange
    Public ReadOnly month As Integer
    Public ReadOnly dayOfWeek As DayOfWeek
    Public ReadOnly dayOfWeekIndex As Integer
    Public ReadOnly timeOfDay As TimeSpan

    Public Sub New(month As Integer, dayOfWeek As DayOfWeek, dayOfWeekIndex As Integer, timeOfDay As TimeSpan)
        Me.month = month
        Me.dayOfWeek = dayOfWeek
        Me.dayOfWeekIndex = dayOfWeekIndex
        Me.timeOfDay = timeOfDay
    End Sub

    ''' <summary>
    ''' The local date and time of the change in the year.
    ''' </summary>
    Public Function GetDate(year As Integer) As Date
        Dim first As New Date(year, month, 1)
        Dim day As Date = first.AddDays((CInt(dayOfWeek) - CInt(first.DayOfWeek) + 7) Mod 7)
        day = day.AddDays(7 * (dayOfWeekIndex - 1))
        While day.Month <> month
            day = day.AddDays(-7)
        End While
        Return day + timeOfDay
    End Function
End Class
