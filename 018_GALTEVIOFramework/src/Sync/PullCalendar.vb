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

        ''' <summary>
        ''' True when the folder is set to pull its meetings from a feed.
        ''' </summary>
        Public Shared Function isPullCalendar(ByVal folderKey As Long) As Boolean
            If folderKey <= 0 Then Return False
            Dim u As New Utilities
            Dim d As New DAL
            d.RemoveParameters()
            d.AddParameter("@CMFolderKey", folderKey)
            Dim row As DataRow = d.ExecuteDataRow("sptCMFolderGetPullCalendarSettings")
            Return row IsNot Nothing AndAlso u.OverrideNull(row("PullCalendar"), 0) = 1
        End Function

        ''' <summary>
        ''' One meeting of the folder, with editLevel: a meeting pulled from a feed may only be viewed.
        ''' </summary>
        Public Function getEvent(ByVal calendarKey As Long) As ASObject
            Dim ev As CalendarSyncEvent = New CalendarSync(userKey, companyKey, "icsImport", timeZoneIndex).getEvent(calendarKey)
            Dim meeting As ASObject = If(ev.eventData, New ASObject)
            meeting("editLevel") = If(meeting.Count > 0, CalendarSync.EVENT_EDIT_LEVEL_VIEW, CalendarSync.EVENT_EDIT_LEVEL_NONE)
            Return meeting
        End Function

        ''' <summary>
        ''' What one refresh of the feed read and added.
        ''' </summary>
        Public Class FeedStats
            Public eventsRead As Integer
            Public eventsAdded As Integer
            Public errorMessage As String = ""
            Public Function toASObject() As ASObject
                Dim o As New ASObject
                o("EventsRead") = eventsRead
                o("EventsAdded") = eventsAdded
                o("Error") = errorMessage
                Return o
            End Function
        End Class

        ''' <summary>
        ''' Reads the folder's feed and adds the meetings the folder does not hold yet.
        ''' </summary>
        Public Function refreshFeed() As FeedStats
            Dim stats As New FeedStats
            Dim url As String = feedURL()
            Dim text As String = If(url.Length = 0, "", download(url))
            If text.Length = 0 Then
                stats.errorMessage = "The feed could not be read"
                Return stats
            End If
            addMeetingFronmICSText(folderKey, userKey, companyKey, timeZoneIndex, text, stats)
            Return stats
        End Function

        ''' <summary>
        ''' Adds each event of the iCalendar text to the folder as a meeting, unless an event of
        ''' that UID is in the folder already.
        ''' </summary>
        Public Shared Sub addMeetingFronmICSText(ByVal folderKey As Long, ByVal userKey As Long, ByVal companyKey As Long, ByVal timeZoneIndex As Integer, ByVal icsText As String, Optional ByVal stats As FeedStats = Nothing)
            If stats Is Nothing Then stats = New FeedStats
            Dim parser As New icsParser()
            If Not parser.load(icsText) Then
                stats.errorMessage = parser.lastError
                Return
            End If
            Dim csync As New CalendarSync(userKey, companyKey, "icsImport", timeZoneIndex)
            For Each calEvent As Object In parser.events
                Dim ev As New icsParserEventProperties(calEvent, icsParser.PARSER_COMPONENT.DDAY, timeZoneIndex, False, False)
                stats.eventsRead += 1
                If csync.getEvent(ev.UID, folderKey, False, "").eventData.Count > 0 Then Continue For
                If csync.insertEvent(ev, folderKey, ev.UID) Then stats.eventsAdded += 1
            Next
        End Sub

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
