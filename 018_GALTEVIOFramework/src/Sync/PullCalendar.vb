Imports System.Net

Namespace Sync

    ''' <summary>
    ''' A calendar folder filled from an outside iCalendar feed (PullCalendarFeedURL of the
    ''' folder), read on demand and shown beside the application's own events.
    ''' </summary>
    Public Class PullCalendar

        Private ReadOnly folderKey As Long
        Private ReadOnly userKey As Long
        Private ReadOnly companyKey As Long
        Private ReadOnly timeZoneIndex As Integer
        Private u As New Utilities

        Public Sub New(ByVal folderKey As Long, ByVal userKey As Long, ByVal companyKey As Long, ByVal timeZoneIndex As Integer)
            Me.folderKey = folderKey
            Me.userKey = userKey
            Me.companyKey = companyKey
            Me.timeZoneIndex = timeZoneIndex
        End Sub

        ''' <summary>
        ''' The folder's feed URL; webcal:// is read as https://.
        ''' </summary>
        Public Function feedURL() As String
            Dim d As New DAL
            d.RemoveParameters()
            d.AddParameter("@CMFolderKey", folderKey)
            Dim row As DataRow = d.ExecuteDataRow("sptCMFolderGetPullCalendarSettings")
            If row Is Nothing Then Return ""
            Dim url As String = u.OverrideNull(row("PullCalendarFeedURL"))
            If url.StartsWith("webcal://", StringComparison.OrdinalIgnoreCase) Then url = "https://" & url.Substring(9)
            Return url
        End Function

        ''' <summary>
        ''' The feed's events that overlap the dates, one row each. With blockOutOnly, events shown
        ''' as free are left out; without allowPartialDayBlockouts a blockout covers whole days.
        ''' </summary>
        Public Function getCalendar(ByVal blockOutOnly As Boolean, ByVal allowPartialDayBlockouts As Boolean, ByVal startDate As Object, ByVal endDate As Object, Optional ByVal includeDescription As Boolean = False) As DataTable
            Dim table As New DataTable("Cal_" & folderKey)
            table.Columns.Add("CalendarKey", GetType(Long))
            table.Columns.Add("CMFolderKey", GetType(Long))
            table.Columns.Add("UID", GetType(String))
            table.Columns.Add("Subject", GetType(String))
            table.Columns.Add("Location", GetType(String))
            table.Columns.Add("EventStart", GetType(Date))
            table.Columns.Add("EventEnd", GetType(Date))
            table.Columns.Add("AllDayEvent", GetType(Short))
            table.Columns.Add("ShowTimeAs", GetType(Short))
            table.Columns.Add("Description", GetType(String))
            table.Columns.Add("PullCalendar", GetType(Short))

            Dim url As String = feedURL()
            If url.Length = 0 Then Return table
            Dim parser As New icsParser()
            If Not parser.load(download(url)) Then Return table

            Dim rangeStart As Date = u.OverrideBlank(startDate, Date.MinValue, "")
            Dim rangeEnd As Date = u.OverrideBlank(endDate, Date.MaxValue, "")
            For Each calEvent As Object In parser.events
                Dim ev As New icsParserEventProperties(calEvent, icsParser.PARSER_COMPONENT.DDAY, timeZoneIndex, True)
                If ev.eventEnd < rangeStart OrElse ev.eventStart > rangeEnd Then Continue For
                ' ShowTimeAs 0 is free time, which blocks nothing out.
                If blockOutOnly AndAlso ev.showTimeAs = 0 Then Continue For
                Dim eventStart As Date = ev.eventStart, eventEnd As Date = ev.eventEnd
                If blockOutOnly AndAlso Not allowPartialDayBlockouts AndAlso ev.allDay = 0 Then
                    eventStart = eventStart.Date
                    eventEnd = eventEnd.Date.AddDays(If(eventEnd.TimeOfDay = TimeSpan.Zero, 0, 1))
                End If
                table.Rows.Add(0L, folderKey, ev.UID, ev.subject, ev.location, eventStart, eventEnd, ev.allDay, ev.showTimeAs,
                               If(includeDescription, ev.description, ""), CShort(1))
            Next
            Return table
        End Function

        Private Function download(ByVal url As String) As String
            Try
                Using client As New WebClient()
                    client.Encoding = System.Text.Encoding.UTF8
                    Return client.DownloadString(url)
                End Using
            Catch ex As WebException
                u.logError("PullCalendar " & folderKey & ": " & ex.Message)
                Return ""
            End Try
        End Function

    End Class

End Namespace
