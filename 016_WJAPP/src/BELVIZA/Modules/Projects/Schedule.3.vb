' Date helpers for scheduling: one moves a date onto a work day, one turns loosely typed values
' into dates, and one counts the work days in a span, each judging work days through isWorkDay
' with the project's work-day and blockout settings.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Projects
Partial Public Class Schedule
    Inherits TransactionEntryBase
    Implements IValidation

#Region "Helper Functions"

    Private Function onOrAfterWorkDay(dte As Date, projectWorkDays As ASObject, blockoutDays As ASObject) As Date
        If isWorkDay(dte, projectWorkDays, blockoutDays) Then
            Return dte.Date
        End If
        ' A non-work date goes to findNextWorkDate with 1 as its last argument; either way the
        ' time of day is dropped.
        Return findNextWorkDate(dte, projectWorkDays, blockoutDays, 1).Date
    End Function

    Private Function tryGetDate(value As Object, ByRef result As Date) As Boolean
        If value Is Nothing OrElse IsDBNull(value) Then Return False
        If TypeOf value Is Date Then
            result = CDate(value)
            Return True
        End If
        ' Non-Date values are parsed as text using the current culture.
        Return Date.TryParse(value.ToString(), result)
    End Function

    Private Function calcDuration(dteStart As Date, dteEnd As Date, origDur As Long, workAnyDay As Short, projectWorkDays As ASObject, blockoutDays As ASObject) As Long
        ' A zero-duration task that starts and ends on the same day keeps 0 instead of counting
        ' that day.
        If origDur = 0 And dteStart = dteEnd Then Return 0
        If workAnyDay = 1 Then
            ' Both ends count, so the 3rd to the 5th gives 3.
            Return DateDiff(DateInterval.Day, dteStart, dteEnd) + 1
        End If
        ' Otherwise, day difference plus one then remove non-work days
        Dim numDays As Long = DateDiff(DateInterval.Day, dteStart, dteEnd) + 1
        Dim currentDate As Date = dteStart
        Dim actualDays As Long = 0
        ' An end date before the start makes numDays zero or less, so the loop is skipped and 0 is
        ' returned.
        For i As Long = 0 To numDays - 1
            If isWorkDay(currentDate, projectWorkDays, blockoutDays) Then
                actualDays += 1
            End If
            currentDate = currentDate.AddDays(1)
        Next
        Return actualDays
    End Function

#End Region

End Class
End Namespace
