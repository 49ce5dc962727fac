' Converts dates between UTC and a Windows time zone picked by integer index, and looks up that
' zone's display name. Each of the three functions first gets a Hashtable keyed by zone Index from
' the application-wide "TimeZones" slot. If the slot is empty, the function builds the table from
' TimeZones.GetTimeZones() and stores it there, so later calls from any request reuse it. An index
' not in the table is not an error: the conversions return the input date unchanged, and the name
' lookup returns "???". HttpContext.Current must be available, so these functions only work while
' a web request is running.
Imports System.Web

Public Class TimeZoneUtil
    Public Function ToLocalTime(dteTime As Date, TimeZoneIndex As Integer) As Date
        Dim zones As Hashtable = New Hashtable
        Dim tz As Win32TimeZone
        If HttpContext.Current.Application("TimeZones") Is Nothing Then
            Dim timezonesA As Win32TimeZone() = TimeZones.GetTimeZones()
            'We invert the index and Name
            For Each tz In timezonesA
                ' When two zones share an Index, the first one is kept and the rest are skipped,
                ' because Hashtable.Add throws on a duplicate key.
                If Not zones.ContainsKey(tz.Index) Then
                    zones.Add(tz.Index, tz)
                End If
            Next
            ' The table is cached without a lock, so requests that start together may each build
            ' it, and the last one stored is kept.
            HttpContext.Current.Application("TimeZones") = zones
        Else
            zones = CType(HttpContext.Current.Application("TimeZones"), Hashtable)
        End If
        If zones.ContainsKey(TimeZoneIndex) Then
            tz = zones(TimeZoneIndex)
        Else
            ' An unknown index gives back the input unchanged, so the caller cannot tell that no
            ' conversion happened.
            Return dteTime
        End If
        Dim local As Date = tz.ToLocalTime(dteTime)
        tz = Nothing
        Return local
    End Function
    Public Function ToUTCTime(dteTime As Date, TimeZoneIndex As Integer) As Date
        Dim zones As Hashtable = New Hashtable
        Dim tz As Win32TimeZone
        If HttpContext.Current.Application("TimeZones") Is Nothing Then
            Dim timezonesA As Win32TimeZone() = TimeZones.GetTimeZones()
            'We invert the index and Name
            For Each tz In timezonesA
                If Not zones.ContainsKey(tz.Index) Then
                    zones.Add(tz.Index, tz)
                End If
            Next
            HttpContext.Current.Application("TimeZones") = zones
        Else
            zones = CType(HttpContext.Current.Application("TimeZones"), Hashtable)
        End If
        If zones.ContainsKey(TimeZoneIndex) Then
            tz = zones(TimeZoneIndex)
        Else
            Return dteTime
        End If
        ' The zone itself decides whether dteTime falls in its daylight period, and that flag
        ' picks which offset is removed.
        Dim utc As Date = tz.ToUniversalTime(dteTime, tz.IsDaylightSavingTime(dteTime))
        tz = Nothing
        Return utc
    End Function
    Public Function TimeZoneName(TimeZoneIndex As Integer) As String
        Dim zones As Hashtable = New Hashtable
        Dim tz As Win32TimeZone
        If HttpContext.Current.Application("TimeZones") Is Nothing Then
            Dim timezonesA As Win32TimeZone() = TimeZones.GetTimeZones()
            'We invert the index and Name
            For Each tz In timezonesA
                If Not zones.ContainsKey(tz.Index) Then
                    zones.Add(tz.Index, tz)
                End If
            Next
            HttpContext.Current.Application("TimeZones") = zones
        Else
            zones = CType(HttpContext.Current.Application("TimeZones"), Hashtable)
        End If
        If zones.ContainsKey(TimeZoneIndex) Then
            tz = zones(TimeZoneIndex)
        Else
            ' For an unknown index the caller gets this fixed placeholder instead of Nothing.
            Return "???"
        End If
        Return tz.DisplayName
    End Function
End Class
