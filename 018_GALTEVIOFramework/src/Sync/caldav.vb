' Serves CalDAV over ASP.NET. processRequest splits the request path into user, calendar and
' suffix segments and reads the body. It answers blank bodies and OPTIONS without authentication,
' then runs digest authentication and hands PROPFIND, REPORT, PUT, GET and DELETE to handlers that
' read and write events or activities through CalendarSync. The handlers share the per-request
' fields filled by parsePath and processRequest (path, requested user key, calendar name, suffix,
' activity flag, body, authenticated keys and the session in s), so both must run before any
' handler. REPORT and PROPFIND bodies are parsed by the nested ReportParms and PropFindParms
' classes. Answers are DAV multistatus XML whose element prefixes match the namespaces declared on
' the root.
Imports System.IO
Imports System.Web
Imports System.Xml
Imports System.Collections
Imports System.Security.Cryptography
Imports System.Data


Namespace Sync
    Public Class CalDAV
        Private context As HttpContext
        Private request As HttpRequest
        Private response As HttpResponse

        ''' <summary>
        ''' Raw request path. parsePath splits it, getUIDFromPath reads its last segment, and
        ''' PROPFIND and REPORT echo it back inside href elements.
        ''' </summary>
        Private path As String = ""
        ''' <summary>
        ''' Built by parsePath as everything up to and including the user segment of the path.
        ''' </summary>
        Private requestedHomePath As String = ""
        ''' <summary>
        ''' Key returned by sptUserGetByID for the user segment. It stays 0 when that segment is
        ''' "public" or no row comes back, and folder lookups and deleteEvent receive it as it
        ''' stands.
        ''' </summary>
        Private requestedUserKey As Int64
        Private requestedUserID As String = ""
        ''' <summary>
        ''' Second path segment with underscores kept; parsePath fails the request when it is empty.
        ''' </summary>
        Private requestedCalendar As String = ""
        ''' <summary>
        ''' Third path segment, lowercased; PROPFIND compares it with the SUFFIX_ constants.
        ''' </summary>
        Private requestedSuffix As String = ""
        ''' <summary>
        ''' requestedCalendar with underscores turned into spaces. Each handler sets it just before
        ''' looking up the folder, and PROPFIND returns it as displayname.
        ''' </summary>
        Private displayName As String = ""
        ''' <summary>
        ''' True when the calendar segment equals ACTIVITY_FOLDER_NAME, ignoring case. Handlers then
        ''' work on activities instead of events and check activity rights first.
        ''' </summary>
        Private activityFolder As Boolean = False
        ''' <summary>
        ''' Request body as text, read once in processRequest. PUT parses it as iCalendar, while
        ''' PROPFIND and REPORT parse it as XML through loadRequestXML.
        ''' </summary>
        Private body As String = ""
        Private d As New DAL
        Private s As DBSession
        Private f As New Functions
        Private u As New Utilities
        ''' <summary>
        ''' userKey and companyKey come from digest authentication. logUserKey is nonzero only when
        ''' the LogUserKey setting names the signed-in user. timeZoneIndex is set by put from the
        ''' user's row.
        ''' </summary>
        Private userKey, companyKey, logUserKey, timeZoneIndex As Int64

        Public Const ACTIVITY_FOLDER_NAME As String = "activities"

        ''' <summary>
        ''' These four namespaces are bound to the prefixes D, C, CS and A, both for XPath queries
        ''' on requests and for elements written into responses.
        ''' </summary>
        Private Const D_NAMESPACE_URI As String = "DAV:"
        Private Const C_NAMESPACE_URI As String = "urn:ietf:params:xml:ns:caldav"
        Private Const CS_NAMESPACE_URI As String = "http://calendarserver.org"
        Private Const A_NAMESPACE_URI As String = "http://apple.com/ns/ical"

        ''' <summary>
        ''' Values compared against requestedSuffix. SUFFIX_NONE matches a path that ends at the
        ''' calendar segment.
        ''' </summary>
        Private Const SUFFIX_NONE As String = ""
        Private Const SUFFIX_EVENTS As String = "events"
        Private Const SUFFIX_USER As String = "user"
        Private Const SUFFIX_INBOX As String = "inbox"
        Private Const SUFFIX_OUTBOX As String = "outbox"

        Public userAgent As String = ""
        ''' <summary>
        ''' Set per request from the DebugCALDAV app setting. logDebug writes whenever this is on.
        ''' </summary>
        Private LOG_DEBUG As Boolean = False

        ''' <summary>
        ''' Values are the numeric HTTP status codes, so setupResponse can assign them straight to
        ''' response.StatusCode.
        ''' </summary>
        Private Enum StatusCodes As Integer
            MULTISTATUS = 207
            BAD_REQUEST = 400
            NOT_FOUND = 404
            FORBIDDEN = 403
            INTERNAL_SERVER_ERROR = 500
            METHOD_NOT_ALLOWED = 405
            NO_CONTENT = 204
            OK = 200
        End Enum

        ''' <summary>
        ''' Parses a REPORT body into its report type, the hrefs to fetch, the requested properties
        ''' and an optional VEVENT time range. report reads the results through the read-only
        ''' properties.
        ''' </summary>
        Private Class ReportParms
            Private xmlRequest As XmlDocument
            Private nsMgr As XmlNamespaceManager
            Private _calendarList As Hashtable
            Private _propList As Hashtable
            Private _filterList As Hashtable
            Private _parmsLoaded As Boolean = False
            ''' <summary>
            ''' QUERY for a calendar-query root and MULTI_GET for calendar-multiget. Any other root
            ''' name leaves UNKNOWN, which report handles like a query.
            ''' </summary>
            Private _reportType As reportTypes
            Private u As New Utilities
            Public propNode As XmlNode
            Public filterNode As XmlNode
            ''' <summary>
            ''' Left at DateTime.MinValue when the request has no time-range, and report reads
            ''' MinValue as "no bound given".
            ''' </summary>
            Public startDate As DateTime
            Public endDate As DateTime
            Public Enum reportTypes As Integer
                UNKNOWN = 0
                QUERY = 1
                MULTI_GET = 2
            End Enum
            Public Sub New(ByVal xmlRequest As XmlDocument)
                Me.xmlRequest = xmlRequest
                Dim root As XmlElement = Me.xmlRequest.DocumentElement
                Dim uid As String
                ' The root name is lowercased before the match, so a root named "Calendar-Query"
                ' still counts as a query.
                Select Case root.LocalName.ToLower
                    Case "calendar-query"
                        _reportType = reportTypes.QUERY
                    Case "calendar-multiget"
                        _reportType = reportTypes.MULTI_GET
                End Select
                ' The XPath prefixes below refer to the manager's bindings, not the client's.
                ' "D:prop" matches a prop element in the DAV namespace whatever prefix the request
                ' used.
                nsMgr = CalDAV.getXMLNamespaceManager(Me.xmlRequest)
                Me.propNode = root.SelectSingleNode("D:prop", Me.nsMgr)
                Me.filterNode = root.SelectSingleNode("C:filter", Me.nsMgr)
                ' Only href elements that are direct children of the root are read.
                Dim hrefs As XmlNodeList = root.SelectNodes("D:href", Me.nsMgr)
                If hrefs.Count > 0 Then
                    _calendarList = New Hashtable
                    For Each href As XmlNode In hrefs
                        uid = Me.getCalendarUID(href.InnerText)
                        ' Hrefs that yield no UID are skipped. Hashtable.Add throws on a repeated
                        ' key, so two hrefs with the same UID make the constructor throw, and
                        ' processRequest then answers 500.
                        If uid.Length > 0 Then _calendarList.Add(uid, href.InnerText)
                    Next
                End If
                loadProps()
                loadFilters()
                ' Set only after every parsing step has finished. Any exception before this point
                ' leaves the constructor instead.
                _parmsLoaded = True
            End Sub
            Public ReadOnly Property parmsLoaded() As Boolean
                Get
                    Return _parmsLoaded
                End Get
            End Property
            ''' <summary>
            ''' Never returns Nothing: callers get an empty table when the request had no hrefs.
            ''' </summary>
            Public ReadOnly Property calendarList() As Hashtable
                Get
                    If Me._calendarList Is Nothing Then
                        Return New Hashtable
                    Else
                        Return Me._calendarList
                    End If
                End Get
            End Property
            Public ReadOnly Property propList() As Hashtable
                Get
                    Return Me._propList
                End Get
            End Property
            Public ReadOnly Property reportType() As reportTypes
                Get
                    Return Me._reportType
                End Get
            End Property
            Public ReadOnly Property filterList() As Hashtable
                Get
                    Return Me._filterList
                End Get
            End Property
            ''' <summary>
            ''' Takes the last path segment, URL-decodes it and cuts it at ".ics". For example,
            ''' ".../Work/a%20b.ics" gives "a b". The result is "" when ".ics" is missing or sits at
            ''' position 0.
            ''' </summary>
            Private Function getCalendarUID(url As String) As String
                Dim pos As Integer = url.LastIndexOf("/")
                url = url.Substring(pos + 1)
                url = HttpUtility.UrlDecode(url)
                pos = url.IndexOf(".ics")
                If pos > 0 Then
                    Dim uid As String = url.Substring(0, pos)
                    If uid IsNot Nothing Then Return uid
                End If
                Return ""
            End Function
            Private Sub loadFilters()
                _filterList = New Hashtable
                If Me.filterNode Is Nothing Then Exit Sub
                ' Only a time-range nested in a VCALENDAR comp-filter and then a VEVENT
                ' comp-filter is read. Other filters leave the dates unset.
                Dim filter As XmlNode = Me.filterNode.SelectSingleNode("C:comp-filter[@name=""VCALENDAR""]/C:comp-filter[@name=""VEVENT""]/C:time-range", Me.nsMgr)
                If filter IsNot Nothing Then
                    Dim val As String = Me.u.XMLGetAttrValue(filter, "start")
                    startDate = CalDAV.convertICSDateToDateTime(val)
                    ' The raw attribute strings are kept under the keys "start" and "end", next to
                    ' the converted startDate and endDate.
                    _filterList.Add("start", val)
                    val = Me.u.XMLGetAttrValue(filter, "end")
                    endDate = CalDAV.convertICSDateToDateTime(val)
                    _filterList.Add("end", val)
                End If
            End Sub
            ''' <summary>
            ''' Keys each requested property by its local name and stores the XmlNode so its
            ''' namespace can be echoed back. A repeated name makes Hashtable.Add throw;
            ''' PropFindParms skips repeats instead.
            ''' </summary>
            Private Sub loadProps()
                _propList = New Hashtable
                If Me.propNode Is Nothing Then Exit Sub
                For Each n As XmlNode In Me.propNode.ChildNodes
                    If Me.u.OverrideBlank(n.LocalName).Length > 0 Then Me._propList.Add(n.LocalName, n)
                Next
            End Sub
        End Class

        ''' <summary>
        ''' Parses a PROPFIND body into the requested property nodes keyed by local name.
        ''' parmsLoaded stays False when the root is not propfind, and propFind then answers 400.
        ''' </summary>
        Private Class PropFindParms
            Private xmlRequest As XmlDocument
            Private nsMgr As XmlNamespaceManager
            Private _parmsLoaded As Boolean = False
            Private _propList As Hashtable
            Private u As New Utilities
            Public propNode As XmlNode
            Public Sub New(ByVal xmlRequest As XmlDocument)
                Me.xmlRequest = xmlRequest
                Dim root As XmlElement = Me.xmlRequest.DocumentElement
                Dim tag As String = root.LocalName
                ' Compared case-sensitively. Any other root leaves the constructor with
                ' _parmsLoaded False and _propList unset.
                If tag <> "propfind" Then Exit Sub
                nsMgr = CalDAV.getXMLNamespaceManager(Me.xmlRequest)
                Me.propNode = root.SelectSingleNode("D:prop", Me.nsMgr)
                Me._parmsLoaded = Me.loadProps()
            End Sub
            Public ReadOnly Property propList() As Hashtable
                Get
                    Return Me._propList
                End Get
            End Property
            Public ReadOnly Property parmsLoaded() As Boolean
                Get
                    Return Me._parmsLoaded
                End Get
            End Property
            Private Function loadProps() As Boolean
                _propList = New Hashtable
                For Each n As XmlNode In Me.propNode.ChildNodes
                    If Me.u.OverrideBlank(n.LocalName).Length > 0 Then
                        ' When a name repeats, the first node is kept, so the response uses the
                        ' first one's namespace.
                        If Not Me._propList.Contains(n.LocalName) Then Me._propList.Add(n.LocalName, n)
                    End If
                Next
                Return True
            End Function
        End Class

        ''' <summary>
        ''' Entry point for one request. It fills the shared fields, answers early cases (bad path,
        ''' blank or all-NUL bodies, OPTIONS), authenticates, loads the session and calls the
        ''' handler for the verb. Any exception becomes a 500 plus a log line.
        ''' </summary>
        Public Sub processRequest(ByRef context As HttpContext)
            ' A missing or blank DebugCALDAV setting falls back to False.
            Me.LOG_DEBUG = u.OverrideBlank(u.GetAppSetting("DebugCALDAV"), False)
            If LOG_DEBUG Then u.logDebug("CalDAV Request")
            Me.context = context
            Me.request = context.Request
            Me.response = context.Response
            ' Without both objects there is nothing to read from or answer into.
            If Me.request Is Nothing Or Me.response Is Nothing Then Exit Sub
            Try
                Me.userAgent = u.OverrideBlank(Me.request.UserAgent, "Nothing")
                Me.path = u.OverrideBlank(Me.request.Path)
                ' parsePath fails when the path has no calendar segment after the user, and such
                ' requests get 400 before the body is read.
                If Not Me.parsePath() Then
                    Me.setupResponse(StatusCodes.BAD_REQUEST)
                    Exit Sub
                End If
                ' VB declares arrays by upper bound, so this buffer has one byte more than the
                ' stream and its last byte stays zero. loadRequestXML drops a trailing NUL
                ' character before parsing.
                Dim bytes(CInt(Me.request.InputStream.Length)) As Byte
                Me.request.InputStream.Read(bytes, 0, CInt(Me.request.InputStream.Length))
                Me.body = u.ByteString(bytes)
                ' Uppercased, so the verb checks below ignore the client's casing.
                Dim verb As String = u.OverrideBlank(Me.request.RequestType).ToUpper

                If LOG_DEBUG Then u.logDebug("CalDAV Request Verb: " & verb & "; Path: " & Me.path & vbCrLf & "; Body: " & Me.body & vbCrLf & vbCrLf)
                ' A blank body gets 200 here before authentication runs, except for GET, DELETE
                ' and OPTIONS, which go on to the verb handlers below.
                If u.OverrideBlank(Me.body).Length = 0 AndAlso verb <> "GET" AndAlso verb <> "DELETE" AndAlso verb <> "OPTIONS" Then
                    Me.setupResponse(StatusCodes.OK)
                    Exit Sub
                End If
                ' Despite its name, noBody becomes True as soon as any character is not NUL. A
                ' body made only of NUL characters is answered like an empty one: OPTIONS is still
                ' served, GET and DELETE go on to authentication, and every other verb gets 200
                ' with nothing done.
                Dim noBody As Boolean = False
                For i As Long = 0 To Me.body.Length - 1
                    If Asc(Me.body.Substring(CInt(i), 1)) <> 0 Then
                        noBody = True
                        Exit For
                    End If
                Next
                If Not noBody Then
                    If verb = "OPTIONS" Then
                        Me.options()
                        Exit Sub
                    ElseIf verb <> "DELETE" AndAlso verb <> "GET" Then
                        Me.setupResponse(StatusCodes.OK)
                        Exit Sub
                    End If
                End If
                ' OPTIONS is answered without authentication, so clients can discover capabilities
                ' first.
                If verb = "OPTIONS" Then
                    Me.options()
                    Exit Sub
                Else
                    ' When authentication fails, nothing further is done here; any response comes
                    ' from DigestAuthentication itself.
                    Dim da As New DigestAuthentication(Me.request, Me.response)
                    If da.authenticated() Then
                        Me.companyKey = da.companyKey
                        Me.userKey = da.userKey
                        ' The LogUserKey setting turns on logging for one user only. A key naming
                        ' anyone else is reset to 0, so logDebug stays quiet for them.
                        Me.logUserKey = u.OverrideBlank(u.GetAppSetting("LogUserKey"), 0L)
                        If Me.logUserKey <> Me.userKey Then Me.logUserKey = 0
                        ' Runs only when LOG_DEBUG is off, because the earlier line has already
                        ' logged the request in that case. With debug off, logDebug writes only
                        ' for the user named by LogUserKey.
                        If Not LOG_DEBUG Then Me.logDebug("CalDAV Request Verb: " & verb & "; Path: " & Me.path & "; Body: " & Me.body)
                        ' The session is loaded for the authenticated user before dispatch,
                        ' because the handlers call s.Right, s.SystemEmail and s.UserEmail.
                        s = New DBSession
                        s.Load(SUFFIX_USER, Me.userKey, False)
                        Select Case verb
                            Case "PROPFIND"
                                Me.propFind()
                            Case "REPORT"
                                Me.report()
                            Case "PUT"
                                Me.put()
                            Case "GET"
                                Me.getProcess()
                            Case "DELETE"
                                Me.delete()
                            Case Else
                                ' Verbs advertised by OPTIONS but not handled here, such as HEAD,
                                ' POST and PROPPATCH, end up in this branch.
                                Me.setupResponse(StatusCodes.METHOD_NOT_ALLOWED)
                                logDebug("CalDAV Response StatusCode: " & Me.response.StatusCode)
                        End Select
                    End If
                End If
            Catch ex As Exception
                ' Setting the status can itself throw once output has been flushed, as report does
                ' after each entry. The inner Try keeps that from skipping the log line below.
                Try
                    Me.setupResponse(StatusCodes.INTERNAL_SERVER_ERROR)
                Catch ex2 As Exception

                End Try
                Me.logDebug("CalDAV Response StatusCode: " & Me.response.StatusCode & "; Error Message: " & ex.Message & "; Stack Trace: " & ex.StackTrace)
            End Try
        End Sub
        ''' <summary>
        ''' Example: path "/dav/CalDAV/u1/Work_Calendar/events". "/CALDAV/" is found at index 4
        ''' regardless of case, so pos becomes 12. The home path is "/dav/CalDAV/", the user is
        ''' "u1", the calendar is "Work_Calendar" and the suffix is "events". A path ending at
        ''' "/caldav/u1/" leaves the calendar empty and returns False.
        ''' </summary>
        Private Function parsePath() As Boolean
            Dim pos As Integer = Me.path.ToUpper.IndexOf("/CALDAV/")
            If pos >= 0 Then
                ' Moves past the eight characters of "/CALDAV/" so the substring starts at the
                ' user segment.
                pos += 8
                Me.requestedHomePath = Me.path.Substring(0, pos)
                If Me.path.Length >= pos Then
                    Dim requestedCalanderPath As String = Me.path.Substring(pos)
                    Dim s() As String = requestedCalanderPath.Split("/"c)
                    If s.Length > 0 Then
                        Me.requestedUserID = Me.u.OverrideBlank(s(0))
                        ' "public", in any case, skips the user lookup and leaves requestedUserKey
                        ' at 0.
                        If Me.requestedUserID.ToLower <> "public" Then
                            Me.d.RemoveParameters()
                            Me.d.AddParameter("@UserID", Me.requestedUserID)
                            Dim dr As DataRow = Me.d.ExecuteDataRow("sptUserGetByID")
                            ' A null UserKey column maps to 0, the same as no matching row.
                            If dr IsNot Nothing Then Me.requestedUserKey = Me.u.OverrideNull(dr.Item("UserKey"), 0L)
                        End If
                        Me.requestedHomePath &= Me.requestedUserID
                        If s.Length > 1 Then
                            Me.requestedCalendar = s(1)
                            ' The activity flag is set only when the calendar segment matches
                            ' ACTIVITY_FOLDER_NAME, ignoring case.
                            If Me.u.OverrideBlank(requestedCalendar).ToLower = ACTIVITY_FOLDER_NAME Then activityFolder = True
                            If s.Length > 2 Then Me.requestedSuffix = Me.u.OverrideBlank(s(2)).ToLower
                        End If
                    End If
                End If
            End If
            ' Success depends only on a non-empty calendar segment; a user id that was not found
            ' does not fail the path.
            Return Me.requestedCalendar.Length > 0
        End Function
        ''' <summary>
        ''' Answers OPTIONS with an empty 200. The headers list the verbs and the DAV compliance
        ''' classes calendar-access and calendar-schedule. Only PROPFIND, REPORT, PUT, GET and
        ''' DELETE are dispatched after authentication.
        ''' </summary>
        Private Sub options()
            With Me.response
                .AppendHeader("Content-Length", "0")
                .AppendHeader("Public", "OPTIONS, GET, HEAD, DELETE, PUT, POST, PROPFIND, PROPPATCH, REPORT")
                .AppendHeader("Allow", "OPTIONS, GET, HEAD, DELETE, PUT, POST, PROPFIND, PROPPATCH, REPORT")
                .AppendHeader("Cache-Control", "no-cache")
                .AppendHeader("DAV", "1, calendar-access, calendar-schedule")
                .StatusCode = 200
            End With
        End Sub
        ''' <summary>
        ''' Returns one event or activity, with its children, as iCalendar text. The item must be
        ''' loaded with a nonzero editLevel, and the folder named by the path must exist and allow
        ''' viewing.
        ''' </summary>
        Private Sub getProcess()
            Dim key As Int64
            ' The time-zone index is fixed at 35 here, while put reads it from the user's row.
            Dim csync As New CalendarSync(userKey, companyKey, "CalDAV-" & userAgent, 35)
            Dim event_Renamed As CalendarSyncEvent
            If activityFolder Then
                ' Activities are refused outright with 403 unless s.Right("useActivities") holds.
                If Not s.Right("useActivities") Then
                    Me.setupResponse(StatusCodes.FORBIDDEN)
                    logDebug("CalDAV Response StatusCode: " & Me.response.StatusCode)
                    Exit Sub
                End If
                key = getActivityKeyFromPath()
                event_Renamed = csync.getActivity(key)
            Else
                key = getCalendarKeyFromPath()
                event_Renamed = csync.getEvent(key)
            End If
            If event_Renamed.eventLoaded Then
                ' editLevel 0 is answered with 403 here. put and delete demand editLevel 2 before
                ' changing anything.
                If event_Renamed.editLevel = 0 Then
                    Me.setupResponse(StatusCodes.FORBIDDEN)
                    logDebug("CalDAV Response StatusCode: " & Me.response.StatusCode)
                    Exit Sub
                End If
                displayName = requestedCalendar.Replace("_", " ")
                ' The folder is looked up by display name under the path's user key, not the
                ' signed-in user's key.
                Dim folder As CalendarSyncFolder = csync.getFolder(displayName, requestedUserKey, s)
                If folder.folderLoaded Then
                    If Not folder.canView Then
                        Me.setupResponse(StatusCodes.FORBIDDEN)
                        Me.logDebug("CalDAV Response StatusCode: " & Me.response.StatusCode)
                        Exit Sub
                    End If
                Else
                    Me.setupResponse(StatusCodes.NOT_FOUND)
                    Me.logDebug("CalDAV Response StatusCode: " & Me.response.StatusCode)
                    Exit Sub
                End If
                ' folder.CMFolderKey is passed along with the event, together with the session's
                ' system address.
                Dim ics As String = csync.getICSTextIncludingChildren(event_Renamed, s.SystemEmail("system@mailhost.example"), True, True, folder.CMFolderKey)
                ' Writing before setupResponse still works because setupResponse turns on output
                ' buffering, so headers can still change until the response is flushed.
                If ics.Length > 0 Then response.Write(ics)
                ' The length is the UTF-8 byte count of the text. An empty ics gives 0, and
                ' setupResponse then adds no Content-Length header.
                Me.setupResponse(StatusCodes.OK, System.Text.Encoding.UTF8.GetByteCount(ics), "text/calendar")
                logDebug("CalDAV Response StatusCode: " & Me.response.StatusCode & ". Body: " & ics)
            Else
                Me.setupResponse(StatusCodes.NOT_FOUND)
                Me.logDebug("CalDAV Response StatusCode: " & Me.response.StatusCode)
            End If
        End Sub
        ''' <summary>
        ''' Deletes the event or activity whose UID is the last path segment. It needs editLevel 2
        ''' and, for activities, the deleteActivities right. Success gives 204, a failed delete 500,
        ''' a UID with no match 404, and a user without enough rights 200 with nothing removed.
        ''' </summary>
        Private Sub delete()
            Dim csync As New CalendarSync(userKey, companyKey, "CalDAV-" & userAgent, 35)
            Dim event_Renamed As CalendarSyncEvent
            Dim key As Int64
            If Me.activityFolder Then
                If Not s.Right("deleteActivities") Then
                    Me.setupResponse(StatusCodes.FORBIDDEN)
                    logDebug("CalDAV Response StatusCode: " & Me.response.StatusCode)
                    Exit Sub
                End If
                key = Me.getActivityKeyFromPath()
            Else
                key = Me.getCalendarKeyFromPath()
            End If
            ' getCalendarKeyFromPath and getActivityKeyFromPath return 0 when the UID is empty or
            ' unknown, which leads to 404.
            If key > 0 Then
                If activityFolder Then
                    event_Renamed = csync.getActivity(key)
                Else
                    event_Renamed = csync.getEvent(key)
                End If
                ' When the item does not load, no status is set here, so the response keeps
                ' whatever status the framework already holds.
                If event_Renamed.eventLoaded Then
                    ' Any level below 2 is answered with 200 and nothing is deleted, and the
                    ' reason appears only in the log.
                    If event_Renamed.editLevel <> 2 Then
                        Me.setupResponse(StatusCodes.OK)
                        logDebug("CalDAV Response StatusCode: " & Me.response.StatusCode & "; User does not have the right to delete this")
                        Exit Sub
                    End If
                    If Me.activityFolder Then
                        If csync.deleteActivity(event_Renamed) Then
                            Me.setupResponse(StatusCodes.NO_CONTENT)
                            logDebug("CalDAV Response StatusCode: " & Me.response.StatusCode)
                        Else
                            Me.setupResponse(StatusCodes.INTERNAL_SERVER_ERROR)
                            logDebug("CalDAV Response StatusCode: " & Me.response.StatusCode)
                        End If
                    Else
                        ' The third argument is True when the path's user is "public" or was not
                        ' found, because requestedUserKey is then 0.
                        If csync.deleteEvent(event_Renamed, False, Me.requestedUserKey = 0) Then
                            Me.setupResponse(StatusCodes.NO_CONTENT)
                            logDebug("CalDAV Response StatusCode: " & Me.response.StatusCode)
                        Else
                            Me.setupResponse(StatusCodes.INTERNAL_SERVER_ERROR)
                            logDebug("CalDAV Response StatusCode: " & Me.response.StatusCode)
                        End If
                    End If
                End If
            Else
                Me.setupResponse(StatusCodes.NOT_FOUND)
                Me.logDebug("CalDAV Response StatusCode: " & Me.response.StatusCode)
            End If

        End Sub
        ''' <summary>
        ''' Stores an iCalendar body. When the path's UID names an existing item, that item is
        ''' updated, given editLevel 2. Otherwise a new item is inserted into the folder named by
        ''' the path, unless an item with the same subject and date already exists there.
        ''' </summary>
        Private Sub put()
            Dim ics As New icsParser(icsParser.PARSER_COMPONENT.DDAY)
            ' A body that icsParser cannot load leaves the response without any status set here.
            If ics.load(Me.body) Then
                Dim dr As DataRow = f.GetUserRow(userKey)
                If dr IsNot Nothing Then
                    ' A null column falls back to index 35. With no user row, the field keeps its
                    ' earlier value, which is 0 on a new instance.
                    timeZoneIndex = u.OverrideNull(dr.Item("TimeZoneIndex"), 35L)
                End If
                Dim csync As New CalendarSync(userKey, companyKey, "CalDAV-" & userAgent, timeZoneIndex)
                Dim event_Renamed As CalendarSyncEvent
                Dim key As Int64
                If Me.activityFolder Then
                    If Not s.Right("useActivities") Then
                        Me.setupResponse(StatusCodes.FORBIDDEN)
                        logDebug("CalDAV Response StatusCode: " & Me.response.StatusCode)
                        Exit Sub
                    End If
                    key = Me.getActivityKeyFromPath()
                Else
                    key = Me.getCalendarKeyFromPath()
                End If
                ' A positive key means the path's UID matched a stored item, so the item is
                ' updated. Otherwise the request follows the insert branch.
                If key > 0 Then
                    If activityFolder Then
                        event_Renamed = csync.getActivity(key)
                    Else
                        event_Renamed = csync.getEvent(key)
                    End If
                    If event_Renamed.eventLoaded Then
                        If Me.activityFolder Then
                            If Not s.Right("editOtherActivities") Then
                                ' Without editOtherActivities, a user who is neither the
                                ' originator nor the assignee has editLevel lowered to 1. The next
                                ' check then refuses the update.
                                If (u.OverrideNull(event_Renamed.eventDataRow.Item("OriginatorUserKey"), 0L) <> userKey) And (u.OverrideNull(event_Renamed.eventDataRow.Item("AssignedUserKey"), 0L) <> userKey) Then event_Renamed.editLevel = 1
                            End If
                        End If
                        ' Refusals are answered with 200 and nothing changes, matching delete.
                        If event_Renamed.editLevel <> 2 Then
                            Me.setupResponse(StatusCodes.OK)
                            logDebug("CalDAV Response StatusCode: " & Me.response.StatusCode & "; User does not have the right to update this")
                            Exit Sub
                        End If
                        If Me.activityFolder Then
                            If csync.updateActivityFromICSParser(ics.events, event_Renamed) Then
                                Me.setupResponse(StatusCodes.NO_CONTENT)
                                logDebug("CalDAV Response StatusCode: " & Me.response.StatusCode)
                            Else
                                Me.setupResponse(StatusCodes.INTERNAL_SERVER_ERROR)
                                logDebug("CalDAV Response StatusCode: " & Me.response.StatusCode)
                            End If
                        Else
                            If csync.updateEventFromICSParser(ics.events, event_Renamed, s) Then
                                Me.setupResponse(StatusCodes.NO_CONTENT)
                                logDebug("CalDAV Response StatusCode: " & Me.response.StatusCode)
                            Else
                                Me.setupResponse(StatusCodes.INTERNAL_SERVER_ERROR)
                                logDebug("CalDAV Response StatusCode: " & Me.response.StatusCode)
                            End If
                        End If
                    End If
                Else
                    displayName = requestedCalendar.Replace("_", " ")
                    Dim folder As CalendarSyncFolder = csync.getFolder(displayName, requestedUserKey, s)
                    ' When the folder does not load, key stays 0 and the insert branch runs. The
                    ' activity case passes this folder key too.
                    If folder.folderLoaded Then key = getCalendarKeyFromSubjectDate(ics.events, folder.CMFolderKey)
                    If key <= 0 Then
                        If Me.activityFolder Then
                            If Not s.Right("editOtherActivities") Then
                                ' Without editOtherActivities, a user may only insert activities
                                ' for themselves, that is, when the path's user key equals the
                                ' signed-in key.
                                If requestedUserKey <> userKey Then
                                    Me.setupResponse(StatusCodes.FORBIDDEN)
                                    logDebug("CalDAV Response StatusCode: " & Me.response.StatusCode)
                                    Exit Sub
                                End If
                            End If
                            ' The UID from the path goes into the new record. GET, PUT and DELETE
                            ' on the same path later look the item up by that UID.
                            If csync.insertActivityFromICSParser(ics, requestedUserKey, getUIDFromPath()) Then
                                Me.setupResponse(StatusCodes.NO_CONTENT)
                            Else
                                Me.setupResponse(StatusCodes.INTERNAL_SERVER_ERROR)
                            End If
                            logDebug("CalDAV Response StatusCode: " & Me.response.StatusCode)
                        Else
                            ' The folder is fetched again here to check canEdit, which the
                            ' subject/date lookup above did not test.
                            displayName = requestedCalendar.Replace("_", " ")
                            folder = csync.getFolder(displayName, requestedUserKey, s)
                            If folder.folderLoaded Then
                                If Not folder.canEdit Then
                                    Me.setupResponse(StatusCodes.FORBIDDEN)
                                    logDebug("CalDAV Response StatusCode: " & Me.response.StatusCode)
                                    Exit Sub
                                End If
                            Else
                                Me.setupResponse(StatusCodes.NOT_FOUND)
                                logDebug("CalDAV Response StatusCode: " & Me.response.StatusCode)
                                Exit Sub
                            End If
                            If csync.insertEventFromICSParser(ics, folder.CMFolderKey, getUIDFromPath()) Then
                                Me.setupResponse(StatusCodes.NO_CONTENT)
                            Else
                                Me.setupResponse(StatusCodes.INTERNAL_SERVER_ERROR)
                            End If
                            logDebug("CalDAV Response StatusCode: " & Me.response.StatusCode)
                        End If
                    Else
                        ' A match by subject and date means nothing is inserted and no status is
                        ' set.
                        logDebug("CalDAV insert skipped, event match by subject and date/time found.")
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' Answers a REPORT with a streamed multistatus document. A multiget with hrefs gets one
        ''' response per UID, carrying the etag and calendar data. Any other report lists every
        ''' event in the folder within a date window, giving etags only.
        ''' </summary>
        Private Sub report()
            Dim xr As XmlDocument = loadRequestXML()
            Dim rp As New ReportParms(xr)
            If Not rp.parmsLoaded Then
                Me.setupResponse(StatusCodes.BAD_REQUEST)
                logDebug("CalDAV Response StatusCode: " & response.StatusCode)
                Exit Sub
            End If
            Dim x As XmlDocument
            ' The rights check runs before any output is written, so a 403 can still be set
            ' cleanly.
            If activityFolder Then
                If Not s.Right("useActivities") Then
                    Me.setupResponse(StatusCodes.FORBIDDEN)
                    logDebug("CalDAV Response StatusCode: " & response.StatusCode)
                    Exit Sub
                End If
            End If
            x = New XmlDocument
            Dim y As XmlNode = Me.setupResponseRootNode(x)
            Dim csync As New CalendarSync(userKey, companyKey, "CalDAV-" & userAgent, 35)
            Dim z As Integer = 0
            ' Buffering is enabled and the 207 status is set before anything is written. After
            ' each entry is flushed, the headers have already been sent.
            Me.response.Buffer = True
            Me.setupResponse(StatusCodes.MULTISTATUS)
            ' The opening tag is written as text so that entries can be streamed one by one. It
            ' declares the same four prefixes that setupResponseRootNode puts on the root of x.
            Me.response.Write("<D:multistatus xmlns:D=""DAV:"" xmlns:C=""urn:ietf:params:xml:ns:caldav"" xmlns:CS=""http://calendarserver.org"" xmlns:A=""http://apple.com/ns/ical"">")
            Dim node As XmlNode
            Dim propertyName As String = ""
            Dim bad As Hashtable = New Hashtable
            Dim propFound As Boolean
            Dim calendarEnum As IDictionaryEnumerator
            Dim calendarEntry, nullCalendarEntry As DictionaryEntry
            ' Only a multiget with at least one usable href takes this branch. A multiget without
            ' hrefs and an unknown report type fall through to the date-window listing.
            If rp.reportType = ReportParms.reportTypes.MULTI_GET And rp.calendarList.Count > 0 Then
                ' Hashtable enumeration order is not defined, so the responses need not follow the
                ' order of the hrefs in the request.
                calendarEnum = rp.calendarList.GetEnumerator
                While calendarEnum.MoveNext
                    calendarEntry = CType(calendarEnum.Current,  _
            DictionaryEntry)
                    propFound = False
                    Dim href As String = calendarEntry.Value
                    Dim uid As String = calendarEntry.Key
                    ' z numbers the entries only in the debug log.
                    z += 1
                    logDebug(z & ":" & uid & vbCrLf)
                    Dim E As CalendarSyncEvent
                    Dim folderKey As Int64 = -1
                    Dim responseNode As XmlNode
                    ' Activities are looked up by UID alone, with folderKey left at -1. Events are
                    ' looked up by UID within the path's folder.
                    If activityFolder Then
                        E = csync.getActivityByUID(uid)
                    Else
                        displayName = requestedCalendar.Replace("_", " ")
                        ' The folder is looked up again for every href, and its checks run before
                        ' this entry is written.
                        Dim folder As CalendarSyncFolder = csync.getFolder(displayName, requestedUserKey, s)
                        If folder.folderLoaded Then
                            If Not folder.canView Then
                                Me.setupResponse(StatusCodes.FORBIDDEN)
                                logDebug("CalDAV Response StatusCode: " & Me.response.StatusCode)
                                Exit Sub
                            End If
                        Else
                            Me.setupResponse(StatusCodes.NOT_FOUND)
                            logDebug("CalDAV Response StatusCode: " & Me.response.StatusCode)
                            Exit Sub
                        End If
                        folderKey = folder.CMFolderKey
                        E = csync.getEventByUID(uid, folderKey)
                    End If
                    logDebug(z & ": got event or activity:" & uid & vbCrLf)
                    responseNode = Me.XMLAppendChild(x, y, "response")
                    Me.XMLAppendChild(x, responseNode, "href", value:=href)
                    If E.eventLoaded = True Then
                        ' editLevel 0 hides the item, and so does empty iCalendar text: neither
                        ' gets a propstat, and each ends with the 404 status below.
                        If E.editLevel <> 0 Then
                            Dim ics As String = csync.getICSTextIncludingChildren(E, s.SystemEmail("system@mailhost.example"), True, True, folderKey, Me.userAgent)
                            If ics.Length > 0 Then
                                propFound = True
                                Dim propstat As XmlNode = Me.XMLAppendChild(x, responseNode, "propstat")
                                Dim prop As XmlNode = Me.XMLAppendChild(x, propstat, "prop")
                                Dim propEnum As IDictionaryEnumerator = rp.propList.GetEnumerator
                                While propEnum.MoveNext
                                    nullCalendarEntry = CType(propEnum.Current,  _
                            DictionaryEntry)
                                    node = CType(nullCalendarEntry.Value, XmlNode)
                                    propertyName = node.LocalName
                                    Select Case propertyName
                                        Case "getetag"
                                            ' The etag is the item's Sequence value in double
                                            ' quotes; for example, Sequence 3 gives "3" with the
                                            ' quotes. A missing value gives "0".
                                            Me.XMLAppendChild(x, prop, node, """" & E.getEventData("Sequence", 0L) & """")
                                        Case "calendar-data"
                                            ' The iCalendar text goes into a CDATA section, so its
                                            ' characters need no XML escaping.
                                            Me.XMLAppendChild(x, prop, node, ics, True)
                                        Case Else
                                            ' Add needs no Contains check here, because
                                            ' ReportParms already made the property keys unique.
                                            bad.Add(propertyName, node)
                                    End Select
                                End While
                                addPropStatusOK(x, propstat)
                                addBadProps(bad, x, responseNode)
                                bad.Clear()
                            End If
                        End If
                    End If
                    ' Written for unknown UIDs, hidden items and items with empty text alike.
                    If Not propFound Then Me.XMLAppendChild(x, responseNode, "status", value:="HTTP/1.1 404 Not Found")
                    Me.response.Write(responseNode.OuterXml)
                    Me.response.Flush()
                End While
            Else
                Dim begDate, endDate As DateTime
                ' With no start, the window begins two months before today. A start more than two
                ' calendar-month boundaries back, as DateDiff counts them, is clamped to the same
                ' point; for example, a start five months back gives 5 > 2. Otherwise the
                ' requested start is used.
                If rp.startDate = DateTime.MinValue Then begDate = Today.AddMonths(-2) Else If DateDiff(DateInterval.Month, rp.startDate, Today) > 2 Then begDate = Today.AddMonths(-2) Else begDate = rp.startDate
                ' With no end, a fixed far-future date serves as the upper bound.
                If rp.endDate = DateTime.MinValue Then endDate = #1/1/2079# Else endDate = rp.endDate
                displayName = requestedCalendar.Replace("_", " ")
                Dim folder As CalendarSyncFolder = csync.getFolder(displayName, requestedUserKey, s)
                If folder.folderLoaded Then
                    If Not folder.canView Then
                        Me.setupResponse(StatusCodes.FORBIDDEN)
                        logDebug("CalDAV Response StatusCode: " & Me.response.StatusCode)
                        Exit Sub
                    End If
                Else
                    Me.setupResponse(StatusCodes.NOT_FOUND)
                    logDebug("CalDAV Response StatusCode: " & Me.response.StatusCode)
                    Exit Sub
                End If
                Dim dv As DataView = csync.getEvents(folder.CMFolderKey, begDate, endDate)
                If dv IsNot Nothing AndAlso dv.Count > 0 Then
                    For Each drv As DataRowView In dv
                        Dim responseNode, propstat, props As XmlNode
                        responseNode = Me.XMLAppendChild(x, y, "response")
                        ' The href is the request path with a trailing "/" ensured, then the row's
                        ' UID and ".ics", so clients can fetch each item afterwards with GET.
                        Me.XMLAppendChild(x, responseNode, "href", value:=endsWith(Me.path) & Me.u.OverrideNull(drv.Item("UID")) & ".ics")
                        propstat = Me.XMLAppendChild(x, responseNode, "propstat")
                        props = Me.XMLAppendChild(x, propstat, "prop")
                        Dim propEnum As IDictionaryEnumerator = rp.propList.GetEnumerator
                        While propEnum.MoveNext
                            nullCalendarEntry = CType(propEnum.Current,  _
                    DictionaryEntry)
                            node = CType(nullCalendarEntry.Value, XmlNode)
                            propertyName = node.LocalName
                            Select Case propertyName
                                Case "getetag"
                                    ' This listing answers only getetag and resourcetype. Any
                                    ' other requested name, calendar-data included, goes into bad
                                    ' and is reported under a 404 propstat.
                                    Me.XMLAppendChild(x, props, propertyName, value:="""" & Me.u.OverrideNull(drv.Item("Sequence"), 0L) & """")
                                Case "resourcetype"
                                    Me.XMLAppendChild(x, props, propertyName, value:="")
                                Case Else
                                    If Not bad.Contains(propertyName) Then bad.Add(propertyName, node)
                            End Select
                        End While
                        addPropStatusOK(x, propstat)
                        addBadProps(bad, x, responseNode)
                        bad.Clear()
                        ' Each entry is written and flushed as soon as it is built, so a large
                        ' folder does not wait for the whole document.
                        Me.response.Write(responseNode.OuterXml)
                        Me.response.Flush()
                    Next

                End If
            End If
            Me.response.Write("</D:multistatus>")
            Me.response.Flush()
            ' x holds every response node, since each was appended under its root y, so the log
            ' shows the full document even though it was sent piecemeal.
            Me.logDebug("CalDAV Response StatusCode: " & response.StatusCode & ". Body: " & x.OuterXml)
        End Sub
        ''' <summary>
        ''' Answers PROPFIND with one response for the requested path and its requested properties,
        ''' plus 404 entries for unknown names. For an "events" path that does not ask for
        ''' calendar-home-set, it adds one response per event in the two-month-back window, carrying
        ''' etags. The document is built in full and then sent once.
        ''' </summary>
        Private Sub propFind()
            Dim xr As XmlDocument = loadRequestXML()
            Dim propParms As New PropFindParms(xr)
            ' A root other than propfind, or a parse failure reported by PropFindParms, gives 400
            ' before any folder lookup.
            If Not propParms.parmsLoaded Then
                Me.setupResponse(StatusCodes.BAD_REQUEST)
                logDebug("CalDAV Response StatusCode: " & response.StatusCode)
                Exit Sub
            End If
            displayName = requestedCalendar.Replace("_", " ")
            Dim csync As New CalendarSync(userKey, companyKey, "CalDAV-" & userAgent, 35)
            Dim folder As CalendarSyncFolder = csync.getFolder(displayName, requestedUserKey, s)
            ' The folder is required even for principal-style properties, so a path whose calendar
            ' segment names no folder answers 404.
            If folder.folderLoaded Then
                If Not folder.canView Then
                    Me.setupResponse(StatusCodes.FORBIDDEN)
                    logDebug("CalDAV Response StatusCode: " & Me.response.StatusCode)
                    Exit Sub
                End If
            Else
                Me.setupResponse(StatusCodes.NOT_FOUND)
                logDebug("CalDAV Response StatusCode: " & Me.response.StatusCode)
                Exit Sub
            End If
            Dim x As New XmlDocument
            Dim root As XmlNode = Me.setupResponseRootNode(x)
            ' The first response describes the requested path itself.
            Dim responseNode As XmlNode = Me.XMLAppendChild(x, root, "response")
            Me.XMLAppendChild(x, responseNode, "href", value:=Me.path)

            Dim propstat As XmlNode = Me.XMLAppendChild(x, responseNode, "propstat")
            Dim prop As XmlNode = Me.XMLAppendChild(x, propstat, "prop")
            Dim y As XmlNode
            Dim p As XmlNode
            Dim propertyName As String = ""
            Dim bad As Hashtable = New Hashtable
            Dim propER As IDictionaryEnumerator = propParms.propList.GetEnumerator
            Dim entry, nullEntry As DictionaryEntry
            Dim nodeC As XmlNode
            Dim userPrincipalSet As Boolean
            Do While propER.MoveNext
                entry = CType(propER.Current, _
                         DictionaryEntry)
                p = CType(entry.Value, XmlNode)
                propertyName = p.LocalName
                Select Case propertyName
                    ' Also sets userPrincipalSet, which skips the per-event listing further down.
                    Case "calendar-home-set"
                        userPrincipalSet = True
                        y = Me.XMLAppendChild(x, prop, p)
                        Me.XMLAppendChild(x, y, "href", value:=endsWith(Me.path) & SUFFIX_EVENTS)
                    Case "calendar-user-address-set"
                        y = Me.XMLAppendChild(x, prop, p)
                        ' Returns two addresses: a mailto built from the session's user email, and
                        ' the request path with the "user" suffix.
                        Me.XMLAppendChild(x, y, "href", value:="mailto:" & s.UserEmail())
                        Me.XMLAppendChild(x, y, "href", value:=endsWith(Me.path) & SUFFIX_USER)
                    Case "schedule-inbox-URL"
                        y = Me.XMLAppendChild(x, prop, p)
                        ' The same trailing-slash helper is applied after the suffix as well, and
                        ' the outbox case below does the same.
                        Me.XMLAppendChild(x, y, "href", value:=endsWith(endsWith(Me.path) & SUFFIX_INBOX))
                    Case "schedule-outbox-URL"
                        y = Me.XMLAppendChild(x, prop, p)
                        Me.XMLAppendChild(x, y, "href", value:=endsWith(endsWith(Me.path) & SUFFIX_OUTBOX))
                    Case "displayname"
                        y = Me.XMLAppendChild(x, prop, p, value:=displayName)
                    Case "resourcetype"
                        y = Me.XMLAppendChild(x, prop, p)
                        ' The resource type follows the path suffix. Any other suffix, such as
                        ' "outbox", returns an empty resourcetype element.
                        Select Case requestedSuffix
                            Case SUFFIX_INBOX
                                Me.XMLAppendChild(x, y, "collection", D_NAMESPACE_URI)
                                Me.XMLAppendChild(x, y, "schedule-inbox", C_NAMESPACE_URI)
                            Case SUFFIX_USER
                                Me.XMLAppendChild(x, y, "principal", D_NAMESPACE_URI)
                            Case SUFFIX_EVENTS
                                Me.XMLAppendChild(x, y, "collection", D_NAMESPACE_URI)
                                Me.XMLAppendChild(x, y, "calendar", C_NAMESPACE_URI)
                            Case SUFFIX_NONE
                                Me.XMLAppendChild(x, y, "collection", D_NAMESPACE_URI)
                        End Select
                    ' Only the inbox gets a ctag, and its value is fixed. Anywhere else getctag is
                    ' reported as not found.
                    Case "getctag"
                        If requestedSuffix = SUFFIX_INBOX Then
                            y = Me.XMLAppendChild(x, prop, p, value:="never-changes")
                        Else
                            bad.Add(propertyName, p)
                        End If
                    Case "supported-calendar-component-set"
                        y = Me.XMLAppendChild(x, prop, p)
                        nodeC = Me.XMLAppendChild(x, y, "comp", C_NAMESPACE_URI)
                        Me.u.XMLSetAttrValue(x, nodeC, "name", "VEVENT")
                    ' calendar-description is neither answered nor listed under 404, so it is left
                    ' out of the response.
                    Case "calendar-description"
                    Case "principal-URL", "current-user-principal"
                        y = Me.XMLAppendChild(x, prop, p)
                        Me.XMLAppendChild(x, y, "href", value:=Me.path)
                    Case Else
                        bad.Add(propertyName, p)
                End Select
            Loop
            addPropStatusOK(x, propstat)
            addBadProps(bad, x, responseNode)
            bad.Clear()
            ' The per-event listing runs only for the "events" suffix and only when
            ' calendar-home-set was not requested.
            If Not userPrincipalSet Then
                Select Case requestedSuffix
                    Case SUFFIX_EVENTS
                        ' This uses the same default window as report: two months back to the
                        ' fixed far-future bound.
                        Dim dv As DataView = csync.getEvents(folder.CMFolderKey, Today.AddMonths(-2), #1/1/2079#)
                        If dv IsNot Nothing AndAlso dv.Count > 0 Then
                            For Each drv As DataRowView In dv
                                responseNode = Me.XMLAppendChild(x, root, "response")
                                Me.XMLAppendChild(x, responseNode, "href", value:=endsWith(Me.path) & Me.u.OverrideNull(drv.Item("UID")) & ".ics")
                                propstat = Me.XMLAppendChild(x, responseNode, "propstat")
                                prop = Me.XMLAppendChild(x, propstat, "prop")
                                Dim propEnum As IDictionaryEnumerator = propParms.propList.GetEnumerator
                                While propEnum.MoveNext
                                    nullEntry = CType(propEnum.Current,  _
                            DictionaryEntry)
                                    p = CType(nullEntry.Value, XmlNode)
                                    propertyName = p.LocalName
                                    Select Case propertyName
                                        Case "getetag"
                                            y = Me.XMLAppendChild(x, prop, propertyName, value:="""" & Me.u.OverrideNull(drv.Item("Sequence"), 0L) & """")
                                        Case "resourcetype"
                                            y = Me.XMLAppendChild(x, prop, propertyName, value:="")
                                        Case Else
                                            ' These names are collected in bad, but no 404
                                            ' propstat is written for the per-event entries.
                                            If Not bad.Contains(propertyName) Then bad.Add(propertyName, p)
                                    End Select
                                End While
                                addPropStatusOK(x, propstat)

                            Next
                        End If
                End Select
            End If
            ' The Content-Length is the UTF-8 byte count of the serialized XML string.
            setupResponse(StatusCodes.MULTISTATUS, contentLength:=System.Text.Encoding.UTF8.GetByteCount(x.OuterXml))

            Me.response.Write(x.OuterXml)

            Me.logDebug("CalDAV Response StatusCode: " & response.StatusCode & ". Body: " & x.OuterXml)

        End Sub
        ''' <summary>
        ''' Sets the status, content type and utf-8 charset on a buffered response. It adds a
        ''' Strict-Transport-Security header on secure connections and a Content-Length only when
        ''' one greater than zero is given. Handlers call it before or after writing, which
        ''' buffering allows until the first flush.
        ''' </summary>
        Private Sub setupResponse(Optional ByVal statusCode As StatusCodes = StatusCodes.MULTISTATUS, Optional ByVal contentLength As Integer = 0, Optional ByVal contentType As String = "application/xml")
            Me.response.BufferOutput = True
            Me.response.StatusCode = statusCode
            Me.response.ContentType = contentType
            Me.response.Charset = "utf-8"
            If Me.request.IsSecureConnection Then Me.response.AddHeader("Strict-Transport-Security", "max-age=31536000; includeSubDomains")
            ' The default of 0 adds no header.
            If contentLength > 0 Then Me.response.AddHeader("Content-Length", contentLength)
        End Sub
        ''' <summary>
        ''' Parses the body as XML for PROPFIND and REPORT. It relies on processRequest having
        ''' already answered blank bodies for those verbs, because an empty body would make the
        ''' Substring call throw.
        ''' </summary>
        Private Function loadRequestXML() As XmlDocument
            Dim xr As XmlDocument = New XmlDocument
            ' With no resolver, the parser does not fetch external resources the document refers
            ' to.
            xr.XmlResolver = Nothing
            ' A trailing NUL character is dropped before parsing.
            If Asc(Me.body.Substring(Me.body.Length - 1, 1)) = 0 Then
                xr.LoadXml(Me.body.Substring(0, Me.body.Length - 1))
            Else
                xr.LoadXml(Me.body)
            End If
            Return xr
        End Function
        ''' <summary>
        ''' Maps each of the four known namespaces to the prefix declared on the multistatus root,
        ''' so output elements reuse those declarations. Any other namespace gets an empty prefix.
        ''' </summary>
        Private Function XMLAppendChild(ByVal doc As XmlDocument, ByVal node As XmlNode, ByVal childName As String, Optional ByVal namespaceURI As String = D_NAMESPACE_URI, Optional ByVal value As String = "", Optional ByVal CDATA As Boolean = False) As XmlElement
            ' return a specific prefix when a known namespaceURI is used
            Dim xPref As String = ""
            Select Case namespaceURI
                Case C_NAMESPACE_URI
                    xPref = "C"
                Case D_NAMESPACE_URI
                    xPref = "D"
                Case A_NAMESPACE_URI
                    xPref = "A"
                Case CS_NAMESPACE_URI
                    xPref = "CS"
            End Select
            Return Me.u.XMLAppendChild(doc, node, childName, xPref, namespaceURI, value, CDATA)
        End Function
        ''' <summary>
        ''' Copies the local name and namespace of a requested property node, so the answer echoes
        ''' the property in the namespace the client asked in.
        ''' </summary>
        Private Function XMLAppendChild(ByVal doc As XmlDocument, ByVal node As XmlNode, ByVal copyNode As XmlNode, Optional ByVal value As String = "", Optional ByVal CDATA As Boolean = False) As XmlElement
            Return Me.XMLAppendChild(doc, node, copyNode.LocalName, copyNode.NamespaceURI, value, CDATA)
        End Function
        ''' <summary>
        ''' Shared so the nested parameter classes can use it without a CalDAV instance. It binds D,
        ''' C, CS and A in the request's own name table.
        ''' </summary>
        Public Shared Function getXMLNamespaceManager(ByVal xmlRequest As XmlDocument) As XmlNamespaceManager
            Dim namespaceManager As XmlNamespaceManager
            namespaceManager = New XmlNamespaceManager(xmlRequest.NameTable)
            namespaceManager.AddNamespace("C", CalDAV.C_NAMESPACE_URI)
            namespaceManager.AddNamespace("D", CalDAV.D_NAMESPACE_URI)
            namespaceManager.AddNamespace("CS", CalDAV.CS_NAMESPACE_URI)
            namespaceManager.AddNamespace("A", CalDAV.A_NAMESPACE_URI)
            Return namespaceManager
        End Function
        ''' <summary>
        ''' Creates the D:multistatus root, declares all four prefixes on it and appends it to the
        ''' document, then returns it as the parent for response elements.
        ''' </summary>
        Private Function setupResponseRootNode(ByRef xmlResponse As XmlDocument) As XmlNode
            Dim root As XmlNode = xmlResponse.CreateElement("D", "multistatus", D_NAMESPACE_URI)
            Me.u.XMLSetAttrValue(xmlResponse, root, "xmlns:D", D_NAMESPACE_URI)
            Me.u.XMLSetAttrValue(xmlResponse, root, "xmlns:C", C_NAMESPACE_URI)
            Me.u.XMLSetAttrValue(xmlResponse, root, "xmlns:CS", CS_NAMESPACE_URI)
            Me.u.XMLSetAttrValue(xmlResponse, root, "xmlns:A", A_NAMESPACE_URI)
            xmlResponse.AppendChild(root)
            Return root
        End Function
        ''' <summary>
        ''' Reverses the underscore-to-space mapping that the handlers apply to requestedCalendar.
        ''' </summary>
        Private Function formatFolderName(ByVal folderName As String) As String
            Return folderName.Replace(" ", "_")
        End Function
        ''' <summary>
        ''' Passes the value to u.EndsWith with "/". Callers then append a name directly after the
        ''' result.
        ''' </summary>
        Private Function endsWith(ByVal value As String) As String
            Return Me.u.EndsWith(value, "/")
        End Function
        ''' <summary>
        ''' When any properties were not recognised, adds a second propstat listing each one as an
        ''' empty element in its own namespace, with a 404 status. With none, nothing is added.
        ''' </summary>
        Private Sub addBadProps(ByVal badPropList As Hashtable, ByVal xmlResponse As XmlDocument, ByVal responseNode As XmlNode)
            If badPropList.Count > 0 Then
                Dim propstat As XmlNode = Me.XMLAppendChild(xmlResponse, responseNode, "propstat")
                Dim prop As XmlNode = Me.XMLAppendChild(xmlResponse, propstat, "prop")
                Dim node As XmlNode
                Dim propertyName As String
                Dim enumer As IDictionaryEnumerator = badPropList.GetEnumerator
                Dim entry As DictionaryEntry
                While enumer.MoveNext
                    entry = CType(enumer.Current, DictionaryEntry)
                    node = CType(entry.Value, XmlNode)
                    propertyName = node.LocalName
                    Me.XMLAppendChild(xmlResponse, prop, propertyName, node.NamespaceURI)
                End While
                Me.XMLAppendChild(xmlResponse, propstat, "status", value:="HTTP/1.1 404 NOT FOUND")
            End If
        End Sub
        Private Sub addPropStatusOK(ByVal xmlResponse As XmlDocument, ByVal propstatNode As XmlNode)
            Me.XMLAppendChild(xmlResponse, propstatNode, "status", value:="HTTP/1.1 200 OK")
        End Sub
        ''' <summary>
        ''' Hands the parsed iCalendar events and a folder key to CalendarSync, which returns a
        ''' stored item's key or a value of 0 or below when none matches.
        ''' </summary>
        Private Function getCalendarKeyFromSubjectDate(ByVal events As Array, ByRef folderKey As Int64) As Int64
            Dim csync As New CalendarSync(userKey, companyKey, "CalDAV-" & userAgent, 35)
            Return csync.getCalendarKeyFromSubjectDate(events, folderKey)
        End Function
        ''' <summary>
        ''' Returns the key of the event whose UID is the path's last segment. When the UID is empty
        ''' or not found, the function ends without a Return and so yields Int64's default, 0.
        ''' </summary>
        Private Function getCalendarKeyFromPath() As Int64
            Dim uid As String = getUIDFromPath()
            If uid.Length > 0 Then
                Dim csync As New CalendarSync(userKey, companyKey, "CalDAV-" & userAgent, 35)
                Dim E As CalendarSyncEvent = csync.getEventByUID(uid)
                If E.eventLoaded Then Return E.calendarKey
            End If
        End Function
        ''' <summary>
        ''' Same lookup as getCalendarKeyFromPath, but for activities. It also yields 0 when nothing
        ''' matches.
        ''' </summary>
        Private Function getActivityKeyFromPath() As Int64
            Dim uid As String = getUIDFromPath()
            If uid.Length > 0 Then
                Dim csync As New CalendarSync(userKey, companyKey, "CalDAV-" & userAgent, 35)
                Dim E As CalendarSyncEvent = csync.getActivityByUID(uid)
                If E.eventLoaded Then Return E.calendarKey
            End If
        End Function
        ''' <summary>
        ''' Unlike ReportParms.getCalendarUID, it does not URL-decode. For example,
        ''' ".../Work/abc123.ics" gives "abc123", and a last segment without ".ics" gives "".
        ''' </summary>
        Private Function getUIDFromPath() As String
            Dim pos As Integer = Me.path.LastIndexOf("/")
            Dim val As String = Me.path.Substring(pos + 1)
            pos = val.IndexOf(".ics")
            If pos > 0 Then
                Dim uid As String = val.Substring(0, pos)
                If uid IsNot Nothing Then Return uid
            End If
            Return ""
        End Function
        ''' <summary>
        ''' Writes only when debug logging is on or when the signed-in user is the one named by
        ''' LogUserKey.
        ''' </summary>
        Private Sub logDebug(ByVal msg As String)
            If Me.logUserKey > 0 Or LOG_DEBUG Then u.logDebug("CalDAV Debug: " & msg)
        End Sub
        ''' <summary>
        ''' Converts an iCalendar date or date-time string. A value with "T" needs an 8-digit date
        ''' part and an HHMM or HHMMSS time, with an optional trailing Z that is dropped. A
        ''' date-only value is parsed only when it ends in Z. Anything else returns
        ''' DateTime.MinValue, and a parse exception returns a fixed fallback date.
        ''' </summary>
        Public Shared Function convertICSDateToDateTime(ByVal value As String) As DateTime
            Try
                Dim d As DateTime
                If value IsNot Nothing Then
                    Dim datepart As String = ""
                    Dim timePart As String = ""
                    If value.ToUpper.IndexOf("T") >= 0 Then
                        Dim s() As String = value.Split("T"c)
                        If s.Length >= 2 Then
                            datepart = s(0)
                            timePart = s(1)
                            If datepart.Length = 8 Then
                                ' Only the last character is removed, so a time part such as
                                ' "093000Z" becomes "093000".
                                If timePart.ToUpper.LastIndexOf("Z") >= 0 Then timePart = timePart.Substring(0, timePart.Length - 1)
                                ' The strings are converted to Integer implicitly. "093000" gives
                                ' 9 hours, 30 minutes and 0 seconds, and a four-digit "0930"
                                ' leaves seconds at 0.
                                Dim hrs As Integer = timePart.Substring(0, 2)
                                Dim mins As Integer = timePart.Substring(2, 2)
                                Dim secs As Integer
                                If timePart.Length = 6 Then secs = timePart.Substring(4)
                                ' The year, month and day strings are also converted implicitly.
                                ' An impossible date throws, and the Catch then returns the
                                ' fallback.
                                d = New DateTime(datepart.Substring(0, 4), datepart.Substring(4, 2), datepart.Substring(6), hrs, mins, secs)
                            End If
                        End If
                    ElseIf value.ToUpper.LastIndexOf("Z") >= 0 Then
                        value = value.Substring(0, value.Length - 1)
                        ' A date-only value such as eight digits followed by Z loses the Z and is
                        ' split 4-2-2 into year, month and day.
                        d = New DateTime(value.Substring(0, 4), value.Substring(4, 2), value.Substring(6))

                    End If
                End If
                ' A date-only value without Z, or a "T" value whose date part is not 8 characters,
                ' reaches here with d still at DateTime.MinValue.
                Return d
            Catch ex As Exception
                Return New DateTime(1969, 12, 31)
            End Try
        End Function
    End Class
End Namespace
