''' <summary>
''' The machine's time zones as Win32TimeZone objects. The index is the zone's Windows registry
''' Index where the registry has one; elsewhere (Mono) the zones are numbered in the order the
''' system lists them.
''' </summary>
Public Class TimeZones

    Private Shared _zones As Win32TimeZone()

    Public Shared Function GetTimeZones() As Win32TimeZone()
        If _zones Is Nothing Then
            Dim list As New List(Of Win32TimeZone)
            Dim position As Integer = 0
            For Each info As TimeZoneInfo In TimeZoneInfo.GetSystemTimeZones()
                list.Add(FromTimeZoneInfo(info, RegistryIndex(info.Id, position)))
                position += 1
            Next
            _zones = list.ToArray()
        End If
        Return CType(_zones.Clone(), Win32TimeZone())
    End Function

    ''' <summary>
    ''' The zone of the index, or Nothing when no zone has it.
    ''' </summary>
    Public Shared Function GetTimeZone(ByVal index As Integer) As Win32TimeZone
        For Each tz As Win32TimeZone In GetTimeZones()
            If tz.Index = index Then Return tz
        Next
        Return Nothing
    End Function

    Private Shared Function RegistryIndex(ByVal id As String, ByVal fallback As Integer) As Integer
        Try
            Using key As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion\Time Zones\" & id)
                If key IsNot Nothing AndAlso key.GetValue("Index") IsNot Nothing Then Return CInt(key.GetValue("Index"))
            End Using
        Catch ex As Exception
        End Try
        Return fallback
    End Function

    ''' <summary>
    ''' The rule in force this year gives the daylight changes; a missing rule leaves the zone on
    ''' standard time.
    ''' </summary>
    Public Shared Function FromTimeZoneInfo(ByVal info As TimeZoneInfo, ByVal index As Integer) As Win32TimeZone
        Dim today As Date = Date.Today
        For Each rule As TimeZoneInfo.AdjustmentRule In info.GetAdjustmentRules()
            ' Mono gives one rule for each daylight period of each year, with fixed dates.
            If rule.DateStart.Year <= today.Year AndAlso rule.DateEnd.Year >= today.Year AndAlso rule.DaylightDelta <> TimeSpan.Zero Then
                Return New Win32TimeZone(index, info.DisplayName, info.BaseUtcOffset, info.StandardName, Abbreviation(info.StandardName),
                    rule.DaylightDelta, info.DaylightName, Abbreviation(info.DaylightName), ToChange(rule.DaylightTransitionStart, rule.DateStart.Year), ToChange(rule.DaylightTransitionEnd, rule.DateEnd.Year))
            End If
        Next
        Return New Win32TimeZone(index, info.DisplayName, info.BaseUtcOffset, info.StandardName, Abbreviation(info.StandardName))
    End Function

    Private Shared Function ToChange(ByVal t As TimeZoneInfo.TransitionTime, ByVal year As Integer) As DaylightTimeChange
        If t.IsFixedDateRule Then
            ' A fixed date becomes the weekday of the month it falls on in its year; the last one of
            ' the month counts as the last (5). Mono ends a period at 01:59:59 for 02:00.
            Dim day As New Date(year, t.Month, t.Day)
            Dim time As TimeSpan = t.TimeOfDay.TimeOfDay
            If time.Seconds = 59 Then time = time.Add(TimeSpan.FromSeconds(1))
            Return New DaylightTimeChange(t.Month, day.DayOfWeek, If(t.Day + 7 > Date.DaysInMonth(year, t.Month), 5, (t.Day - 1) \ 7 + 1), time)
        End If
        Return New DaylightTimeChange(t.Month, t.DayOfWeek, t.Week, t.TimeOfDay.TimeOfDay)
    End Function

    ''' <summary>
    ''' The initials of the name, as "Eastern Standard Time" gives "EST".
    ''' </summary>
    Private Shared Function Abbreviation(ByVal name As String) As String
        Dim result As String = ""
        For Each word As String In If(name, "").Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            If Char.IsLetter(word(0)) Then result &= Char.ToUpperInvariant(word(0))
        Next
        Return result
    End Function

End Class
