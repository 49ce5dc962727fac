' Serves calendar data as iCalendar text over HTTP and manages the per-entity feed URLs and tokens
' that unlock it. getiCalFeedURL builds and stores a feed URL whose auth value carries a feed
' token. processRequest parses that URL with processQS, checks the token against getFeedToken and
' logs the pull. It then dispatches on the entity to getCalendar, getProjectSchedule,
' getCampaignSchedule or getPublishCalendar. The instance fields userKey, companyKey, request and
' response are set by processRequest and read by the private builders, so those builders only work
' after it has run for the current request.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Xml
Imports Newtonsoft.Json

Namespace Sync
Public Class iCalFeed

    ''' <summary>
    ''' Set from the parsed query string in processRequest; zero means the caller was not identified
    ''' and the request is rejected with 401.
    ''' </summary>
    Private userKey As Long
    Private companyKey As Long
    Private u As New Utilities
    ''' <summary>
    ''' One DAL shared by the instance builders; each use clears its parameters first so values from
    ''' an earlier stored procedure call are not resent.
    ''' </summary>
    Private d As New DAL
    Private f As New Functions
    Private request As HttpRequest
    Private response As HttpResponse

    ''' <summary>
    ''' Each header line ends in CRLF so appended properties start on a fresh line; the footer has
    ''' none because it is always the last text written.
    ''' </summary>
    Public Const VCALENDAR_HEADER As String = "BEGIN:VCALENDAR" & vbCrLf &
        "PRODID:-//Evrebex//Evrebex//EN" & vbCrLf &
        "VERSION:2.0" & vbCrLf &
        "CALSCALE:GREGORIAN" & vbCrLf &
        "METHOD:PUBLISH" & vbCrLf
    Public Const VCALENDAR_FOOTER As String = "END:VCALENDAR"
    Public Const ENTITY_CALENDAR As String = "calendar"
    Public Const ENTITY_PUBLISH As String = "publish"
    Public Const ENTITY_PROJECT As String = "project"
    Public Const ENTITY_CAMPAIGN As String = "campaign"
    Public Const ENTITY_RESOURCE As String = "resource"

    ''' <summary>
    ''' Returns the stored URL for the entity when one exists and clearToken is False; otherwise
    ''' builds a new one and saves it. For project 12 the result is appURL &amp;
    ''' "iCal.ics?k=12&amp;entity=project&amp;a=" plus the encrypted token; the plain calendar
    ''' entity omits the entity parameter, which processQS then defaults back to calendar.
    ''' </summary>
    Public Shared Function getiCalFeedURL(ByVal userKey As Long, ByVal companyKey As Long, ByVal entityKey As Long, Optional ByVal entity As String = ENTITY_CALENDAR, Optional ByVal clearToken As Boolean = False) As String
        Dim u As New Utilities, sURL As String
        If Not clearToken Then
            sURL = getURL(entityKey, entity)
            If sURL.Length > 0 Then Return sURL
        End If
        Dim appURL As String = u.AppUrl() & "/calfeed/"
        ' clearToken is passed through so the stored procedure can issue a token for the new URL;
        ' the token goes into the encrypted "a" value, and processRequest later compares it with
        ' the stored token.
        Dim feedToken As Long = getFeedToken(userKey, entityKey, entity, clearToken)
        sURL = appURL & "iCal.ics?k=" & entityKey & IIf(entity <> ENTITY_CALENDAR, "&entity=" & entity, "") &
            "&a=" & u.getEncryptedAuthToken(userKey, companyKey, 0, feedToken.ToString, "ical")
        Dim d As New DAL
        ' Saving the URL lets the next call with clearToken False return it through getURL without
        ' building a new token.
        d.RemoveParameters(False)
        d.AddParameter("@Entity", entity, 0, 0)
        d.AddParameter("@EntityKey", entityKey, 0, 0)
        d.AddParameter("@URL", sURL, 0, 0)
        d.ExecNonQuery("sptCalendarFeedUpdateURL")
        Return sURL
    End Function

    ''' <summary>
    ''' An empty result means no URL is stored, which getiCalFeedURL takes as the signal to build
    ''' one.
    ''' </summary>
    Private Shared Function getURL(ByVal entityKey As Long, Optional ByVal entity As String = ENTITY_CALENDAR) As String
        Dim d As New DAL, u As New Utilities
        d.RemoveParameters(False)
        d.AddParameter("@Entity", entity, 0, 0)
        d.AddParameter("@EntityKey", entityKey, 0, 0)
        Return u.OverrideNull(d.ExecScalar("sptCalendarFeedGetURL"))
    End Function

    Public Shared Function getFeedToken(ByVal userKey As Long, ByVal entityKey As Long, Optional ByVal entity As String = ENTITY_CALENDAR, Optional ByVal clearToken As Boolean = False) As Long
        Dim d As New DAL, u As New Utilities
        d.RemoveParameters(False)
        d.AddParameter("@Entity", entity, 0, 0)
        d.AddParameter("@EntityKey", entityKey, 0, 0)
        d.AddParameter("@UserKey", userKey, 0, 0)
        d.AddParameter("@Clear", CLng(u.DBBoolValue(clearToken)), 0, 0)
        Return d.ExecScalar("sptCalendarFeedGetFeedToken")
    End Function

    ''' <summary>
    ''' Accepts two token formats. A V2 ticket must parse for the "ical" purpose and carries the
    ''' feed token in Extra. Any other value is decrypted and split on "|": it needs at least five
    ''' fields, fields 1 and 2 numeric user and company keys, field 4 the feed token, and
    ''' LegacyAllowed must approve. On any failure the keys stay 0 and authToken stays empty, which
    ''' processRequest rejects.
    ''' </summary>
    Public Shared Function processQS(ByVal request As HttpRequest) As CalFeedParms
        Dim u As New Utilities, o As New CalFeedParms
        With o
            Dim authToken As String = u.OverrideBlank(request("a"))
            If AuthTicket.IsV2(authToken) Then
                Dim claims As AuthTicket.Claims = Nothing
                If AuthTicket.TryParseV2(authToken, "ical", claims) Then
                    .userKey = claims.UserKey
                    .companyKey = claims.CompanyKey
                    .authToken = claims.Extra
                End If
            Else
                Dim sVal As String = u.Decrypt(authToken, True, False)
                Dim p As String() = Split(sVal, "|")
                If p.Length >= 5 Then
                    If u.ValidateNumber(p(1), "") And u.ValidateNumber(p(2), "") Then
                        If AuthTicket.LegacyAllowed("v1-ical", u.OverrideBlank(p(1), 0, ""), u.OverrideBlank(p(2), 0, "")) Then
                            .userKey = u.OverrideBlank(p(1), 0, "")
                            .companyKey = u.OverrideBlank(p(2), 0, "")
                            .authToken = p(4)
                        End If
                    End If
                End If
            End If
            ' With no entity parameter the request is treated as a calendar feed; a missing k
            ' becomes key 0.
            .entity = u.OverrideBlank(request("entity"), ENTITY_CALENDAR)
            .key = u.OverrideBlank(request("k"), 0, "")
        End With
        Return o
    End Function

    ''' <summary>
    ''' Order matters: authentication and the per-entity token check run before any data is built.
    ''' response.End ends the request, so a 401 stops the later steps. An entity outside the five
    ''' constants passes authentication but matches no builder, so nothing is written.
    ''' </summary>
    Public Sub processRequest(ByRef context As HttpContext)

        Me.request = context.Request
        response = context.Response
        ' Set before any 401 so every response from this handler carries the calendar content
        ' type.
        response.ContentType = "text/calendar"

        Dim qs As CalFeedParms = processQS(request)
        userKey = qs.userKey
        companyKey = qs.companyKey

        If userKey = 0 Or companyKey = 0 Or qs.authToken.Length = 0 Then
            response.StatusCode = 401
            response.End()
        End If

        ' The publish entity gets no feed-token check or log entry here. Its k and a values are
        ' forwarded URL-encoded by getPublishCalendar.
        Select Case qs.entity
            Case ENTITY_CALENDAR, ENTITY_PROJECT, ENTITY_CAMPAIGN, ENTITY_RESOURCE
                ' The URL is accepted only while its embedded token equals what
                ' sptCalendarFeedGetFeedToken returns now for this user and entity, so a token
                ' issued later rejects URLs that hold the earlier one.
                Dim feedToken As Long = getFeedToken(userKey, qs.key, qs.entity, False)
                If Not qs.authToken = feedToken.ToString Then
                    context.Response.StatusCode = 401
                    response.End()
                End If
                ' Only pulls that passed the token check are recorded.
                logRequest(Me.request, qs.entity, qs.key)
            Case ENTITY_PUBLISH

        End Select

        Dim sData As String = ""
        Select Case qs.entity
            Case ENTITY_CALENDAR
                sData = getCalendar(qs.key)
            Case ENTITY_RESOURCE
                ' Resource feeds reuse the calendar builder with the key negated: k=42 becomes
                ' folder -42, which also skips the folder share settings lookup because that only
                ' runs for positive keys.
                sData = getCalendar(-1 * qs.key)
            Case ENTITY_PUBLISH
                sData = getPublishCalendar()
            Case ENTITY_PROJECT
                sData = getProjectSchedule(qs.key)
            Case ENTITY_CAMPAIGN
                sData = getCampaignSchedule(qs.key)
        End Select

        ' An empty result, such as a folder the user cannot view, leaves a 200 response with no
        ' body.
        If sData.Length > 0 Then response.Write(sData)

    End Sub

    ''' <summary>
    ''' Defaults ensure a failed parse gives zero keys, an empty token and the calendar entity,
    ''' never null fields.
    ''' </summary>
    Public Class CalFeedParms
        Public userKey As Long
        Public companyKey As Long
        Public authToken As String = ""
        Public key As Long
        Public entity As String = ENTITY_CALENDAR
    End Class

    Public Shared Sub logRequest(ByVal request As HttpRequest, ByVal entity As String, ByVal entityKey As Long)
        Dim d As New DAL
        d.RemoveParameters(False)
        d.AddParameter("@Entity", entity, 0, 0)
        d.AddParameter("@EntityKey", entityKey, 0, 0)
        ' The pull time is stored in UTC, matching the other UTC times used in this class.
        d.AddParameter("@PullTimeStamp", Now.ToUniversalTime, 0, 0)
        d.AddParameter("@RemoteHost", getIPAddress(request), 0, 0)
        d.ExecNonQuery("sptCalendarFeedLogUpdate")
    End Sub

    Public Shared Function getFeedLog(ByVal entity As String, ByVal entityKey As Long) As Array
        Dim d As New DAL
        d.RemoveParameters(False)
        d.AddParameter("@Entity", entity, 0, 0)
        d.AddParameter("@EntityKey", entityKey, 0, 0)
        ' Each row from sptCalendarFeedLogGet becomes one array element, for callers outside this
        ' handler.
        Return d.ExecuteArrayList("sptCalendarFeedLogGet").ToArray()
    End Function

    ''' <summary>
    ''' Uses the first comma-separated X-Forwarded-For entry, taken as-is without trimming, and
    ''' falls back to REMOTE_ADDR when the header is absent or empty.
    ''' </summary>
    Private Shared Function getIPAddress(ByVal request As HttpRequest) As String
        Dim val As String = request.ServerVariables("HTTP_X_FORWARDED_FOR")
        If String.IsNullOrEmpty(val) Then
            Return request.ServerVariables("REMOTE_ADDR")
        End If
        Dim p As String() = val.Split(New Char() {","c})
        Return p(0)
    End Function

    ''' <summary>
    ''' Builds one VCALENDAR for a folder, covering events from one year before to two years after
    ''' the current UTC time. It returns empty when the folder loads but the user cannot view it.
    ''' When the folder does not load at all, it also returns empty because no header is written.
    ''' </summary>
    Private Function getCalendar(ByVal folderKey As Long) As String
        Dim sData As String = ""
        Dim timeZoneIndex As Integer = 35
        Dim f As New Functions
        Dim userRow As DataRow = f.GetUserRow(userKey)
        ' 35 is the fallback when the user row or its TimeZoneIndex is missing; the index selects
        ' the VTIMEZONE block and is passed to CalendarSync.
        If Not userRow Is Nothing Then timeZoneIndex = u.OverrideNull(userRow("TimeZoneIndex"), 35)

        Dim showDescription As Boolean = False
        If folderKey > 0 Then
            d.RemoveParameters(False)
            d.AddParameter("@CMFolderKey", folderKey, 0, 0)
            Dim r As DataRow = d.ExecuteDataRow("sptCMFolderGetPullCalendarSettings")
            If Not r Is Nothing Then
                ' Descriptions are included only when the folder's share settings ask for it;
                ' otherwise showDescription stays False.
                showDescription = u.DBBool(u.OverrideNull(r("ShareIncludeDescription"), 0))
            End If
        End If

        ' The user agent is appended to the label given to CalendarSync, with "Nothing" when the
        ' client sends none.
        Dim cs As New CalendarSync(userKey, companyKey, "iCalFeed" & u.OverrideBlank(request.UserAgent, "Nothing"), timeZoneIndex)
        Dim startDate As DateTime = DateTime.Now.ToUniversalTime.AddYears(-1)
        Dim endDate As DateTime = DateTime.Now.ToUniversalTime.AddYears(2)
        Dim cf As CalendarSyncFolder = cs.getFolder(folderKey)
        If cf.folderLoaded Then
            If Not cf.canView Then Return ""
            Dim roh As New RemoteObjectHandler(companyKey, userKey)
            sData &= VCALENDAR_HEADER
            sData &= "X-WR-CALNAME:" & cf.folderName & vbCrLf
            sData &= addTimeZone(timeZoneIndex)
            Dim dv As DataView = cs.getEvents(cf.CMFolderKey, startDate, endDate, False, Nothing, #1/1/1901#)
            If Not dv Is Nothing Then
                If dv.Count > 0 Then
                    ' First pass: records every top-level event (ParentKey 0) under "C" plus its
                    ' CalendarKey, so the second pass can tell which children will be emitted with
                    ' their parent.
                    Dim hashParent As New ASObject
                    For Each row As DataRowView In dv
                        If u.OverrideNull(row("ParentKey"), 0) = 0 Then
                            hashParent("C" & u.OverrideNull(row("CalendarKey"), 0).ToString) = True
                        End If
                    Next
                    ' Second pass emits each top-level, non-deleted event together with its
                    ' children. A child whose parent is not in this view is emitted by itself:
                    ' ParentKey 7 with no "C7" entry sets verifyChildParent.
                    For Each row As DataRowView In dv
                        Dim calendarKey As Long = u.OverrideNull(row("CalendarKey"), 0)
                        If calendarKey > 0 Then
                            Dim verifyChildParent As Boolean = False
                            Dim e As CalendarSyncEvent = cs.getEvent(calendarKey)
                            If e.eventLoaded Then
                                ' Events below edit level 1 are left out of the feed.
                                If e.editLevel >= 1 Then
                                    ' Failures are swallowed per event, so one bad event drops
                                    ' only itself and the rest of the feed is still built.
                                    Try
                                        If u.OverrideBlank(e.eventData("ParentKey"), 0, "") > 0 Then
                                            If hashParent("C" & e.eventData("ParentKey").ToString) Is Nothing Then verifyChildParent = True
                                        End If
                                        If (u.OverrideBlank(e.eventData("ParentKey"), 0, "") = 0 Or verifyChildParent) And u.OverrideBlank(e.eventData("Deleted"), 0, "") = 0 Then
                                            Dim icsData As String = cs.getICSTextIncludingChildren(e, u.OverrideBlank(roh.permissions.Pref("SystemEmail"), "system@calendarfeed.example"), False, False,
                                                                                                   cf.CMFolderKey, "", False, True, startDate, endDate, showDescription)
                                            If icsData.Length > 0 Then sData &= icsData
                                        End If
                                    Catch ex As Exception
                                    End Try
                                End If
                            End If
                        End If
                    Next
                End If
            End If
            sData &= VCALENDAR_FOOTER
        End If
        Return sData
    End Function

    ''' <summary>
    ''' Returns empty when the index has no entry, leaving the calendar without a VTIMEZONE block.
    ''' Otherwise each standard and daylight node's text is trimmed and stripped of all spaces, then
    ''' wrapped in BEGIN/END lines, so the XML must hold the property lines in that form.
    ''' </summary>
    Private Function addTimeZone(ByVal timeZoneIndex As Integer) As String
        Dim timeZoneNode As XmlNode = getTimeZone(timeZoneIndex)
        If timeZoneNode Is Nothing Then
            Return ""
        Else
            Dim tzid As String = getTZID(timeZoneNode)
            Dim sData As String = "X-WR-TIMEZONE:" & tzid & vbCrLf &
                "BEGIN:VTIMEZONE" & vbCrLf &
                "TZID:" & tzid & vbCrLf &
                "X-LIC-LOCATION:" & tzid & vbCrLf
            Dim standard As XmlNodeList = timeZoneNode.SelectNodes("standard")
            Dim daylight As XmlNodeList = timeZoneNode.SelectNodes("daylight")
            If Not standard Is Nothing Then
                If standard.Count > 0 Then
                    For Each node As XmlNode In standard
                        sData &= "BEGIN:STANDARD" & vbCrLf
                        sData &= node.InnerText.Trim.Replace(" ", "") & vbCrLf
                        sData &= "END:STANDARD" & vbCrLf
                    Next
                End If
            End If
            If Not daylight Is Nothing Then
                If daylight.Count > 0 Then
                    For Each node As XmlNode In daylight
                        sData &= "BEGIN:DAYLIGHT" & vbCrLf
                        sData &= node.InnerText.Trim.Replace(" ", "") & vbCrLf
                        sData &= "END:DAYLIGHT" & vbCrLf
                    Next
                End If
            End If
            sData &= "END:VTIMEZONE" & vbCrLf
            Return sData
        End If
    End Function

    Private Function getTZID(ByVal xmlTimeZone As XmlNode) As String
        Dim tzidNode As XmlNode = xmlTimeZone.SelectSingleNode("tzid")
        Return tzidNode.InnerText
    End Function

    ''' <summary>
    ''' The parsed TimeZones.xml is cached in application state under "xmlTimeZones" and loaded from
    ''' the application root on first use. Any load or lookup failure yields Nothing instead of an
    ''' exception. The XPath matches a timeZone child whose index element equals the number as text.
    ''' </summary>
    Private Function getTimeZone(ByVal timeZoneIndex As Integer) As XmlNode
        Try
            Dim t As XmlDocument = CType(HttpContext.Current.Application("xmlTimeZones"), XmlDocument)
            If t Is Nothing Then
                Try
                    t = New XmlDocument
                    t.Load(u.EndsWith(HttpContext.Current.Server.MapPath(HttpContext.Current.Request.ApplicationPath), "\") & "TimeZones.xml")
                    HttpContext.Current.Application("xmlTimeZones") = t
                Catch ex As Exception
                End Try
                If t Is Nothing Then
                    Return Nothing
                Else
                    If t.OuterXml.Length = 0 Then Return Nothing
                End If
            End If
            Return t.DocumentElement.SelectSingleNode("timeZone[index = """ & timeZoneIndex & """]")
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' A caller without access to the project gets 401. Otherwise each task row is passed to
    ''' getTaskCalendar with the project name as the calendar title.
    ''' </summary>
    Private Function getProjectSchedule(ByVal key As Long) As String
        Dim r As New Rights(userKey, companyKey, True)
        If Not r.checkAccess(companyKey, "tProject", key, "", True, False, False, "") Then
            response.StatusCode = 401
            response.End()
        Else
            d.RemoveParameters(False)
            d.AddParameter("@ProjectKey", key, 0, 0)
            Return getTaskCalendar(d.ExecuteDataTable("spProjectLoadTasks"), f.GetProjectName(key), ENTITY_PROJECT)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Merges the campaign's project tasks with milestone rows into one task table. Task names are
    ''' prefixed with their project's name, such as "Alpha: Design". Each dated project and segment
    ''' adds start and complete entries. A complete entry is a single all-day entry on the day after
    ''' PlanComplete: day N becomes day N+1 for both start and end.
    ''' </summary>
    Private Function getCampaignSchedule(ByVal key As Long) As String
        Dim r As New Rights(userKey, companyKey, True)
        If Not r.checkAccess(companyKey, "tCampaign", key, "", True, False, False, "") Then
            response.StatusCode = 401
            response.End()
        Else
            Dim campaignHash As ASObject = u.getASObjectFromDataRow(f.GetCampaignRow(key), False)
            d.RemoveParameters(False)
            d.AddParameter("@CampaignKey", key, 0, 0)
            Dim segments As DataTable = d.ExecuteDataTable("sptLayoutSegmentRollup")
            d.RemoveParameters(False)
            d.AddParameter("@CampaignKey", key, 0, 0)
            Dim ds As DataSet = d.ExecuteDataset("sptCampaignGetProjectList")
            ' The first table lists the projects and the second their tasks; with fewer tables
            ' nothing is returned.
            If ds.Tables.Count >= 2 Then
                Dim projects As DataTable = ds.Tables(0)
                Dim tasks As DataTable = ds.Tables(1)
                Dim hashProjects As New ASObject
                For Each row As DataRow In projects.Rows
                    hashProjects(u.OverrideNull(row("ProjectKey"), 0)) = u.OverrideNull(row("DisplayName"))
                Next
                For Each row As DataRow In tasks.Rows
                    row("DisplayName") = u.OverrideBlank(hashProjects(u.OverrideNull(row("ProjectKey"), 0))) & ": " & u.OverrideNull(row("DisplayName"))
                Next
                For Each row As DataRow In projects.Rows
                    If IsDate(row("PlanStart")) Then
                        Dim newRow As DataRow = tasks.NewRow
                        newRow("DisplayName") = "Project Start: " & u.OverrideNull(row("DisplayName"))
                        ' Milestones reuse the project or segment key as TaskKey, which becomes
                        ' the event's CalendarKey in getTaskCalendar.
                        newRow("TaskKey") = u.OverrideNull(row("ProjectKey"), 0)
                        newRow("PlanStart") = row("PlanStart")
                        newRow("PlanComplete") = row("PlanStart")
                        tasks.Rows.Add(newRow)
                    End If
                    If IsDate(row("PlanComplete")) Then
                        Dim newRow As DataRow = tasks.NewRow
                        newRow("DisplayName") = "Project Complete: " & u.OverrideNull(row("DisplayName"))
                        newRow("TaskKey") = u.OverrideNull(row("ProjectKey"), 0)
                        newRow("PlanStart") = CDate(row("PlanComplete")).AddDays(1)
                        newRow("PlanComplete") = CDate(row("PlanComplete")).AddDays(1)
                        tasks.Rows.Add(newRow)
                    End If
                Next
                For Each row As DataRow In segments.Rows
                    If IsDate(row("PlanStart")) Then
                        Dim newRow As DataRow = tasks.NewRow
                        newRow("DisplayName") = "Segment Start: " & u.OverrideNull(row("DisplayName"))
                        newRow("TaskKey") = u.OverrideNull(row("CampaignSegmentKey"), 0)
                        newRow("PlanStart") = row("PlanStart")
                        newRow("PlanComplete") = row("PlanStart")
                        tasks.Rows.Add(newRow)
                    End If
                    If IsDate(row("PlanComplete")) Then
                        Dim newRow As DataRow = tasks.NewRow
                        newRow("DisplayName") = "Segment Complete: " & u.OverrideNull(row("DisplayName"))
                        newRow("TaskKey") = u.OverrideNull(row("CampaignSegmentKey"), 0)
                        newRow("PlanStart") = CDate(row("PlanComplete")).AddDays(1)
                        newRow("PlanComplete") = CDate(row("PlanComplete")).AddDays(1)
                        tasks.Rows.Add(newRow)
                    End If
                Next
                Return getTaskCalendar(tasks, u.OverrideBlank(campaignHash("CampaignName")), ENTITY_CAMPAIGN)
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Turns task rows into all-day events. The WHERE 1=2 query returns no rows, only tCalendar's
    ''' column layout plus a TimeZoneIndex column, so each task can be copied into a row shaped as
    ''' CalendarSyncEvent expects. Project subjects are TaskID-TaskName and campaign subjects the
    ''' prepared DisplayName. Backslashes in the title become "-".
    ''' </summary>
    Private Function getTaskCalendar(ByVal tasks As DataTable, ByVal calendarName As String, Optional ByVal entity As String = ENTITY_PROJECT) As String
        Dim sData As String = ""
        Dim cs As New CalendarSync(userKey, companyKey, "iCalFeed" & u.OverrideBlank(request.UserAgent, "Nothing"), -3)
        Dim roh As New RemoteObjectHandler(companyKey, userKey)
        If Not tasks Is Nothing Then
            Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, "SELECT *, 0 AS TimeZoneIndex FROM tCalendar WHERE 1=2")
            sData &= VCALENDAR_HEADER
            sData &= "X-WR-CALNAME:" & calendarName.Replace("\", "-") & vbCrLf
            For Each row As DataRow In tasks.Rows
                Dim r As DataRow = dt.NewRow
                If entity = ENTITY_PROJECT Then
                    r("CalendarKey") = u.OverrideNull(row("TaskKey"), 0)
                    r("Subject") = u.OverrideNull(row("TaskID")) & "-" & u.OverrideNull(row("TaskName"))
                ElseIf entity = ENTITY_CAMPAIGN Then
                    r("CalendarKey") = u.OverrideNull(row("TaskKey"), 0)
                    r("Subject") = u.OverrideNull(row("DisplayName"))
                End If
                r("EventStart") = row("PlanStart")
                ' EventEnd is set only when PlanComplete is a date; otherwise the row keeps the
                ' column's default.
                If IsDate(row("PlanComplete")) Then r("EventEnd") = CDate(row("PlanComplete"))
                r("AllDayEvent") = 1
                ' TimeZoneIndex is null on every row, and the CalendarSync here is built with -3
                ' instead of a user time zone.
                r("TimeZoneIndex") = DBNull.Value
                r("LastModified") = Now.ToUniversalTime

                Dim h As ASObject = u.getASObjectFromDataRow(row, False)
                h("CalendarKey") = r("CalendarKey")
                Dim e As New CalendarSyncEvent(h, userKey, CalendarSyncEvent.enEventType.publish, r)
                If e.eventLoaded Then
                    Try
                        ' Folder key -1 and DateTime.MinValue bounds are passed because these
                        ' events come from task rows, not from a folder date window.
                        Dim eventData As String = cs.getICSTextIncludingChildren(e, CStr(roh.permissions.Pref("SystemEmail")), False, False, -1, "", False, True, DateTime.MinValue, DateTime.MinValue, False)
                        If eventData.Length > 0 Then sData &= eventData
                    Catch ex As Exception
                    End Try
                End If

            Next
            sData &= VCALENDAR_FOOTER
        End If
        Return sData
    End Function


    ''' <summary>
    ''' Forwards the original k and a values, URL-encoded, to publishCalendar.aspx by HTTP GET and
    ''' returns the response body unchanged; this class does no feed-token check or logging for it.
    ''' </summary>
    Private Function getPublishCalendar() As String
        Dim sData As String
        Dim appURL As String = u.AppUrl() & "/services/publishCalendar.aspx"
        Dim sURL As String = appURL & "?k=" & HttpUtility.UrlEncode(request("k")) & "&entity=publish&a=" & HttpUtility.UrlEncode(request("a"))
        sData = HTTPService.Send(sURL, "", HTTPService.HTTPMethod.HTTP_GET, "", "", False, "", "", False, True, True, True, False, "")
        Return sData
    End Function

End Class
End Namespace
