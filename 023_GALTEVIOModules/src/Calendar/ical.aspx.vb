' Serves an authenticated iCalendar subscription feed. Page_Load checks digest credentials and
' resolves the UserID query value to a user key. It then uses the Calendar query value to pick one
' of four builders: activities, forms, tasks or folder meetings. Each builder opens a VCALENDAR
' block and asks a CalendarSync object for events from two months before today onward. It keeps
' only events that load and have a non-zero edit level, appends their ICS text and closes the
' block. The builders read page fields that Page_Load fills first, and Page_Error logs and mails
' any unhandled failure.
Namespace Calendar
Public Class ical
    Inherits System.Web.UI.Page
    Private designerPlaceholderDeclaration As System.Object
    ''' <summary>
    ''' Session for the authenticated caller, loaded in Page_Load. The builders use it for
    ''' SystemEmail and for Right permission checks, addMeetings passes it to getFolder, and
    ''' Page_Error hands it to the mailer.
    ''' </summary>
    Private s As GALTEVIO.Framework.DBSession
    ''' <summary>
    ''' Shared data access object; its parameter list still holds the values of the last call, which
    ''' Page_Error copies into the error report.
    ''' </summary>
    Private d As New GALTEVIO.Framework.DAL
    Private f As New GALTEVIO.Framework.Functions
    Private u As New GALTEVIO.Framework.Utilities

    ''' <summary>
    ''' companyKey and userKey come from digest authentication and identify the caller;
    ''' requestedUserKey identifies whose calendar is being asked for.
    ''' </summary>
    Private companyKey As Int64
    Private userKey As Int64
    ''' <summary>
    ''' Lower-cased UserID query value. When empty, the task, form and activity builders walk every
    ''' folder the caller can see; the default calendar writes nothing at all.
    ''' </summary>
    Private userID As String = ""
    Private requestedUserKey As Int64
    Private calendarType As RequestedCalendars
    Private requestedCalendar As String = ""
    Private taskType As RequestedTaskTypes
    Private projectNumber As String = ""
    Private client_ID As String = ""
    ''' <summary>
    ''' The UserID value "public" maps to this key, which equals the Int64 default left in
    ''' requestedUserKey when a UserID lookup finds no row.
    ''' </summary>
    Private Const PUBLIC_USER_KEY As Integer = 0

    Private Enum RequestedCalendars
        CALENDAR = 1
        ACTIVITIES = 2
        FORMS = 3
        TASKS = 4
    End Enum
    ''' <summary>
    ''' The chosen value is copied into SubcriptionTaskOpts.TaskType for getEvents. A missing or
    ''' unknown TaskType leaves the field at 0, which matches no member.
    ''' </summary>
    Private Enum RequestedTaskTypes
        SUMMARY = 1
        DETAIL = 2
        CLIENT = 3
        PROJECT = 4
    End Enum
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Everything runs only after DigestAuthentication reports success; the chosen builder's whole
    ''' result is written in one Response.Write.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim da As New GALTEVIO.Framework.DigestAuthentication(Request, Response)
        If da.authenticated Then
            companyKey = da.companyKey
            userKey = da.userKey
            s = New GALTEVIO.Framework.DBSession
            ' Must run before any builder, since they all call into the session.
            s.Load("user", userKey, False)
            userID = u.OverrideBlank(Request.QueryString("UserID")).ToLower
            Dim row As DataRow
            If userID.ToLower = "public" Then
                requestedUserKey = PUBLIC_USER_KEY
            Else
                ' Clears parameters from any earlier call so that only @UserID reaches the stored
                ' procedure.
                d.RemoveParameters(False)
                d.AddParameter("@UserID", userID, 0, 0)
                row = d.ExecuteDataRow("sptUserGetByID")
                If Not row Is Nothing Then
                    ' A row with a null UserKey also yields 0.
                    requestedUserKey = u.OverrideNull(row("UserKey"), 0)
                End If
            End If
            ' Defaults to "*". Any value other than activities, forms or tasks falls to the last
            ' case and is treated as a meeting folder name, or "*" for all folders.
            requestedCalendar = u.OverrideBlank(Request.QueryString("Calendar"), "*").ToLower
            Select Case requestedCalendar
                Case "activities"
                    calendarType = RequestedCalendars.ACTIVITIES
                    Response.Write(getActivities)
                Case "forms"
                    calendarType = RequestedCalendars.FORMS
                    Response.Write(getForms)
                Case "tasks"
                    calendarType = RequestedCalendars.TASKS

                    Select Case u.OverrideBlank(Request.QueryString("TaskType"), "default").ToLower
                        Case "summary"
                            taskType = RequestedTaskTypes.SUMMARY
                        Case "detail"
                            taskType = RequestedTaskTypes.DETAIL
                        Case "client"
                            taskType = RequestedTaskTypes.CLIENT
                        Case "project"
                            taskType = RequestedTaskTypes.PROJECT
                    End Select
                    ' These two values, possibly empty, go into the task options only; no other
                    ' builder reads them.
                    projectNumber = u.OverrideBlank(Request.QueryString("ProjectNumber"))
                    client_ID = u.OverrideBlank(Request.QueryString("ClientID"))
                    Response.Write(getTasks)

                Case Else ' Default is CALENDAR
                    calendarType = RequestedCalendars.CALENDAR
                    ' Meetings need an explicit UserID, because getMeetings looks folders up by
                    ' requestedUserKey.
                    If userID.Length > 0 Then
                        Response.Write(getMeetings)
                    End If

            End Select
        End If
        ' Runs whether or not authentication succeeded, so nothing after the feed text is added to
        ' the response.
        Response.End()
    End Sub
    ''' <summary>
    ''' Builds the tasks feed, filtered by the task type, client and project options gathered in
    ''' Page_Load.
    ''' </summary>
    Private Function getTasks() As String
        Dim cs As New GALTEVIO.Framework.Sync.CalendarSync(userKey, companyKey, "iCalSubscription", 35)
        Dim evnt As GALTEVIO.Framework.Sync.CalendarSyncEvent
        Dim calendarText As String = ""
        Dim icsText As String
        Dim checkFolderUser As Int64 = 0
        Dim subTaskOpts As New GALTEVIO.Framework.Sync.SubcriptionTaskOpts
        Dim projects As New Hashtable

        calendarText = "BEGIN:VCALENDAR" & vbCrLf & _
                            "VERSION:2.0" & vbCrLf & _
                            "METHOD:REQUEST" & vbCrLf & _
                            "PRODID:-//Creative Manager//Creative Manager//FN" & vbCrLf & _
                            "CALSCALE:GREGORIAN" & vbCrLf
        subTaskOpts.TaskType = taskType
        subTaskOpts.ClientID = client_ID
        subTaskOpts.ProjectNumber = projectNumber

        ' No UserID given: visit every folder returned for the caller, skipping rows whose UserKey
        ' is null or not positive.
        If userID = "" Then
            Dim tblFolders As DataTable = cs.getAvailableFolders(-1, True)
            Dim i As Integer
            Dim dvTasks As DataView
            For i = 0 To tblFolders.Rows.Count - 1
                If u.OverrideNull(tblFolders.Rows(i)("UserKey"), 0) > 0 Then
                    ' Skips a row only when its UserKey equals the previous fetched one, so only
                    ' adjacent duplicates are merged. For keys 5, 5, 7, 5, events are fetched for
                    ' 5, 7 and 5 again.
                    If Not tblFolders.Rows(i)("UserKey") = checkFolderUser Then
                        ' The first getEvents argument is the user key plus a fixed offset; user
                        ' key 42 becomes 2000000042. The same offset appears in the single-user
                        ' branch below.
                        dvTasks = cs.getEvents(tblFolders.Rows(i)("UserKey") + 2000000000, Today.AddMonths(-2), #1/1/2079#, False, subTaskOpts, #1/1/1901#)
                        If Not dvTasks Is Nothing Then
                            ' Walks the rows of the view's underlying table rather than the view
                            ' itself.
                            For Each r As DataRow In dvTasks.Table.Rows
                                ' projects only gains entries in PROJECT mode, so this check only
                                ' skips rows there. There it keeps the first row per ProjectKey
                                ' across all users; the key is recorded even when that row's event
                                ' fails to load.
                                If Not projects.Contains(r("ProjectKey")) Then
                                    evnt = New GALTEVIO.Framework.Sync.CalendarSyncEvent(r, userKey, GALTEVIO.Framework.Sync.CalendarSyncEvent.enEventType.tasks)
                                    If evnt.eventLoaded Then
                                        If evnt.editLevel <> 0 Then
                                            icsText = cs.getICSTextIncludingChildren(evnt, s.SystemEmail("system@mailer.example"), False, False, -1, "")
                                            If icsText.Length > 0 Then
                                                calendarText &= icsText
                                            End If
                                        End If
                                    End If
                                    If taskType = RequestedTaskTypes.PROJECT Then
                                        projects.Add(r("ProjectKey"), r("ProjectKey"))
                                    End If
                                End If
                            Next
                        End If
                        checkFolderUser = tblFolders.Rows(i)("UserKey")
                    End If
                End If
            Next
        Else
            ' Single-user branch: events are fetched only if the requested user has at least one
            ' folder, and no project de-duplication is applied.
            Dim tblFolders As DataTable = cs.getAvailableFolders(requestedUserKey, False)
            Dim dvTasks As DataView
            If tblFolders.Rows.Count > 0 Then
                dvTasks = cs.getEvents(requestedUserKey + 2000000000, Today.AddMonths(-2), #1/1/2079#, False, subTaskOpts, #1/1/1901#)
                If Not dvTasks Is Nothing Then
                    For Each r As DataRow In dvTasks.Table.Rows
                        evnt = New GALTEVIO.Framework.Sync.CalendarSyncEvent(r, userKey, GALTEVIO.Framework.Sync.CalendarSyncEvent.enEventType.tasks)
                        If evnt.eventLoaded Then
                            If evnt.editLevel <> 0 Then
                                icsText = cs.getICSTextIncludingChildren(evnt, s.SystemEmail("system@mailer.example"), False, False, -1, "")
                                If icsText.Length > 0 Then
                                    calendarText &= icsText
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        End If

        calendarText &= "END:VCALENDAR" & vbCrLf
        Return calendarText
    End Function
    ''' <summary>
    ''' Builds the forms feed with the same folder walk as getTasks. It uses a different key offset
    ''' and no task options, and adds a permission gate.
    ''' </summary>
    Private Function getForms() As String
        Dim cs As New GALTEVIO.Framework.Sync.CalendarSync(userKey, companyKey, "iCalSubscription", 35)
        Dim icsText As String
        Dim evnt As GALTEVIO.Framework.Sync.CalendarSyncEvent
        Dim calendarText As String = ""
        Dim checkFolderUser As Long = 0

        calendarText = "BEGIN:VCALENDAR" & vbCrLf & _
                            "VERSION:2.0" & vbCrLf & _
                            "METHOD:REQUEST" & vbCrLf & _
                            "PRODID:-//Creative Manager//Creative Manager//FN" & vbCrLf & _
                            "CALSCALE:GREGORIAN" & vbCrLf

        If userID = "" Then
            Dim tblFolders As DataTable = cs.getAvailableFolders(-1, True)
            For i As Integer = 0 To tblFolders.Rows.Count - 1
                If u.OverrideNull(tblFolders.Rows(i)("UserKey"), 0) > 0 Then
                    If Not tblFolders.Rows(i)("UserKey") = checkFolderUser Then
                        ' Forms of other users are included only when the session holds the
                        ' formviewall right; the caller's own forms always pass.
                        If tblFolders.Rows(i)("UserKey") = userKey Or s.Right("formviewall") Then
                            ' Offset example: user key 42 becomes 3000000042.
                            Dim dvForms As DataView = cs.getEvents(tblFolders.Rows(i)("UserKey") + 3000000000, Today.AddMonths(-2), #1/1/2079#, False, Nothing, #1/1/1901#)
                            If Not dvForms Is Nothing Then
                                For Each r As DataRow In dvForms.Table.Rows
                                    evnt = New GALTEVIO.Framework.Sync.CalendarSyncEvent(r, userKey, GALTEVIO.Framework.Sync.CalendarSyncEvent.enEventType.forms)
                                    If evnt.eventLoaded Then
                                        If evnt.editLevel <> 0 Then
                                            icsText = cs.getICSTextIncludingChildren(evnt, s.SystemEmail("system@mailer.example"), False, False, -1, "")
                                            If icsText.Length > 0 Then
                                                calendarText &= icsText
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                        ' Recorded even when the permission check failed, so an adjacent repeat of
                        ' a denied user is not checked again.
                        checkFolderUser = tblFolders.Rows(i)("UserKey")
                    End If
                End If
            Next
        Else
            ' The same own-or-formviewall rule applies when a specific UserID was given.
            If (requestedUserKey = userKey Or s.Right("formviewall")) Then
                Dim tblFolders As DataTable = cs.getAvailableFolders(requestedUserKey, False)
                If tblFolders.Rows.Count > 0 Then
                    Dim dvForms As DataView = cs.getEvents(requestedUserKey + 3000000000, Today.AddMonths(-2), #1/1/2079#, False, Nothing, #1/1/1901#)
                    If Not dvForms Is Nothing Then
                        For Each r As DataRow In dvForms.Table.Rows
                            evnt = New GALTEVIO.Framework.Sync.CalendarSyncEvent(r, userKey, GALTEVIO.Framework.Sync.CalendarSyncEvent.enEventType.forms)
                            If evnt.eventLoaded Then
                                If evnt.editLevel <> 0 Then
                                    icsText = cs.getICSTextIncludingChildren(evnt, s.SystemEmail("system@mailer.example"), False, False, -1, "")
                                    If icsText.Length > 0 Then
                                        calendarText &= icsText
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        End If

        calendarText &= "END:VCALENDAR" & vbCrLf
        Return calendarText
    End Function
    ''' <summary>
    ''' Builds the activities feed. It only checks here that a user's activity view has rows, then
    ''' leaves loading and rendering to addActivities.
    ''' </summary>
    Private Function getActivities() As String
        Dim cs As New GALTEVIO.Framework.Sync.CalendarSync(userKey, companyKey, "iCalSubscription", 35)
        Dim calendarText As String = ""
        Dim checkFolderUser As Long = 0

        calendarText = "BEGIN:VCALENDAR" & vbCrLf & _
                            "VERSION:2.0" & vbCrLf & _
                            "METHOD:REQUEST" & vbCrLf & _
                            "PRODID:-//Creative Manager//Creative Manager//FN" & vbCrLf & _
                            "CALSCALE:GREGORIAN" & vbCrLf

        If userID = "" Then
            ' These are the folders this user has access to
            Dim tblFolders As DataTable = cs.getAvailableFolders(-1, True)
            For i As Integer = 0 To tblFolders.Rows.Count - 1
                If u.OverrideNull(tblFolders.Rows(i)("UserKey"), 0) > 0 Then
                    If Not tblFolders.Rows(i)("UserKey") = checkFolderUser Then
                        ' Other users' activities need the viewOtherActivities right.
                        If tblFolders.Rows(i)("UserKey") = userKey Or s.Right("viewOtherActivities") Then
                            ' Offset example: user key 42 becomes 1000000042; addActivities
                            ' repeats this same call.
                            Dim dvCalendar As DataView = cs.getEvents(tblFolders.Rows(i)("UserKey") + 1000000000, Today.AddMonths(-2), #1/1/2079#, False, Nothing, #1/1/1901#)
                            If Not dvCalendar Is Nothing Then
                                If dvCalendar.Count > 0 Then
                                    ' calendarText is passed ByRef, so addActivities appends
                                    ' straight into it.
                                    addActivities(tblFolders.Rows(i)("UserKey"), calendarText)
                                End If
                            End If
                        End If
                        checkFolderUser = tblFolders.Rows(i)("UserKey")
                    End If
                End If
            Next
        Else
            If (requestedUserKey = userKey Or s.Right("viewOtherActivities")) Then
                Dim tblFolders As DataTable = cs.getAvailableFolders(requestedUserKey, False)
                If tblFolders.Rows.Count > 0 Then
                    Dim dvCalendar As DataView = cs.getEvents(requestedUserKey + 1000000000, Today.AddMonths(-2), #1/1/2079#, False, Nothing, #1/1/1901#)
                    If Not dvCalendar Is Nothing Then
                        If dvCalendar.Count > 0 Then
                            addActivities(requestedUserKey, calendarText)
                        End If
                    End If
                End If
            End If
        End If

        calendarText &= "END:VCALENDAR" & vbCrLf
        Return calendarText
    End Function
    ''' <summary>
    ''' Re-fetches the activity view for one user and appends each usable activity's ICS text to
    ''' responseText. It walks the DataRowView items, so any sort or filter on the view applies.
    ''' </summary>
    Private Sub addActivities(ByVal reqUKey As Int64, ByRef responseText As String)
        Dim cs As New GALTEVIO.Framework.Sync.CalendarSync(userKey, companyKey, "iCalSubscription", 35)
        Dim evnt As GALTEVIO.Framework.Sync.CalendarSyncEvent
        Dim icsText As String

        Dim dvCalendar As DataView = cs.getEvents(reqUKey + 1000000000, Today.AddMonths(-2), #1/1/2079#, False, Nothing, #1/1/1901#)
        If Not dvCalendar Is Nothing Then
            If dvCalendar.Count > 0 Then
                For Each r As DataRowView In dvCalendar
                    ' Each row is reloaded in full by its ActivityKey; a null key becomes 0.
                    evnt = cs.getActivity(u.OverrideNull(r("ActivityKey"), 0))
                    If evnt.eventLoaded Then
                        If evnt.editLevel <> 0 Then
                            icsText = cs.getICSTextIncludingChildren(evnt, s.SystemEmail("system@mailer.example"), False, False, -1, "")
                            If icsText.Length > 0 Then
                                responseText &= icsText
                            End If
                        End If
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the meetings feed. A named calendar yields that one folder; "*" yields every folder
    ''' returned for the requested user, each by its FolderName.
    ''' </summary>
    Private Function getMeetings() As String
        Dim cs As New GALTEVIO.Framework.Sync.CalendarSync(userKey, companyKey, "iCalSubscription", 35)
        Dim calendarText As String = ""

        calendarText = "BEGIN:VCALENDAR" & vbCrLf & _
                            "VERSION:2.0" & vbCrLf & _
                            "METHOD:REQUEST" & vbCrLf & _
                            "PRODID:-//Creative Manager//Creative Manager//FN" & vbCrLf & _
                            "CALSCALE:GREGORIAN" & vbCrLf

        If requestedCalendar <> "*" Then
            addMeetings(requestedCalendar, calendarText)
        Else
            Dim tblFolders As DataTable = cs.getAvailableFolders(requestedUserKey, False)
            For i As Integer = 0 To tblFolders.Rows.Count - 1
                addMeetings(tblFolders.Rows(i)("FolderName"), calendarText)
            Next
        End If

        calendarText &= "END:VCALENDAR" & vbCrLf
        Return calendarText
    End Function
    ''' <summary>
    ''' Unlike the other builders, this CalendarSync is created for requestedUserKey rather than the
    ''' caller's key. The folder's own canView flag decides whether anything is added.
    ''' </summary>
    Private Sub addMeetings(ByVal reqCal As String, ByRef responseText As String)
        Dim cs As New GALTEVIO.Framework.Sync.CalendarSync(requestedUserKey, companyKey, "iCalSubscription", 35)

        Dim evnt As GALTEVIO.Framework.Sync.CalendarSyncEvent
        Dim icsText As String

        ' Underscores in the query value become spaces, so "team_events" looks up the folder "team
        ' events". The name arrives lower-cased from Page_Load.
        Dim requestedFolder As GALTEVIO.Framework.Sync.CalendarSyncFolder = cs.getFolder(reqCal.Replace("_", " "), requestedUserKey, s)
        If requestedFolder.folderLoaded Then
            If requestedFolder.canView Then
                ' Events are fetched by the folder's own key rather than by a user key plus
                ' offset.
                Dim dvCalendar As DataView = cs.getEvents(requestedFolder.CMFolderKey, Today.AddMonths(-2), #1/1/2079#, False, Nothing, #1/1/1901#)
                If Not dvCalendar Is Nothing Then
                    If dvCalendar.Count > 0 Then
                        For Each r As DataRowView In dvCalendar
                            ' Each row is reloaded in full by its CalendarKey; a null key becomes
                            ' 0.
                            evnt = cs.getEvent(u.OverrideNull(r("CalendarKey"), 0))
                            If evnt.eventLoaded Then
                                If evnt.editLevel <> 0 Then
                                    ' Passes the folder key where the other builders pass -1.
                                    icsText = cs.getICSTextIncludingChildren(evnt, s.SystemEmail("system@mailer.example"), False, False, requestedFolder.CMFolderKey, "")
                                    If icsText.Length > 0 Then
                                        responseText &= icsText
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds a plain-text report of the unhandled error, appends it to a log file and mails it.
    ''' </summary>
    Private Sub Page_Error(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Error
        Dim exc As Exception = Server.GetLastError
        Dim errorText As String
        Dim appDirectory As String = u.GetAppSetting("InstallLocation")

        errorText = "Location: " & appDirectory & vbCrLf
        errorText = errorText & "Message: " & exc.Message & vbCrLf
        errorText = errorText & "Time: " & Now & vbCrLf
        errorText = errorText & "Base Stack: " & exc.StackTrace & vbCrLf

        ' Records the full request URL, which includes the query string holding UserID and
        ' Calendar.
        errorText = errorText & "Query String: " & Web.HttpContext.Current.Request.Url.ToString & vbCrLf
        errorText = errorText & "Form: " & Web.HttpContext.Current.Request.Form().ToString & vbCrLf

        ' Adds the name and value of each parameter left on the shared DAL object, such as @UserID
        ' from the lookup in Page_Load.
        If Not d Is Nothing Then
            If d.Parameters.Count > 0 Then
                errorText &= "Parameters:" & vbCrLf
                For Each p As SqlClient.SqlParameter In d.Parameters
                    errorText &= p.ParameterName & ": " & p.Value & vbCrLf
                Next
            End If
        End If
        Try
            ' The log file sits in the parent of the page's folder; the path goes through
            ' u.EndsWith with a backslash before the file name is added. The writer opens in
            ' append mode.
            Dim m_writer As New System.IO.StreamWriter(u.EndsWith(Server.MapPath("../"), "\") & "Errors.wjlog", True)
            Try
                m_writer.WriteLine(errorText)
                m_writer.Close()
            Catch ex As Exception
                ' A failed write is noted in the report text, so the mailed copy still carries it.
                errorText &= ex.Message
            Finally
                m_writer = Nothing
            End Try

            ' Reached only when the writer was created. If the constructor throws, control jumps
            ' to the outer Catch and the application path is left out.
            errorText &= Request.ApplicationPath
        Catch ex As Exception
            errorText &= ex.Message
        End Try

        Dim errEmail As String = "alerts@support.example"
        If errEmail.Length > 0 Then
            ' The mail is built on the session loaded in Page_Load and carries the same text that
            ' was written to the log.
            Dim m As New GALTEVIO.Framework.SMTP(s, Nothing)
            With m
                .AddTo(errEmail, "")
                .Subject = "System Error: " & appDirectory
                .Body = errorText
                .From = "system@mailer.example"
                .SendMail("", "", 0)
            End With
        End If
    End Sub
End Class
End Namespace
