' Handles calendar requests from a remote client: it reads and writes events, attendees, links and
' recurrence rules through stored procedures, sends notification and attendance e-mails with ICS
' attachments, and pushes real-time refresh messages. Public request methods share one pattern:
' initRequest unpacks the request into parms, tables and values are written to response, and
' setEndTime or setResponse completes it. Saving runs updateEvent, then updateAttendees and
' updateLinks, then the attendee-folder and Google sync procedures, then updatedRTN. Deleting runs
' deleteEvent, which also calls itself on fresh instances to remove recurrence children. The
' NoticeSent column of tCalendarAttendee links updateAttendees, updateRecurrence and sendEmail,
' because it decides who is mailed next.
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports GALTEVIO.Framework.Sync

Public Class CalendarManager
    Inherits RemoteObjectHandler

    ''' <summary>
    ''' Shared, so it needs no request state. It sends a "calendar.meetingUpdated" message whose
    ''' meeting payload asks only for a hard refresh of one folder; folderKey 42 gives a payload
    ''' meeting of {hardRefresh: True, folderKey: 42}. The trailing arguments 0, Nothing, 0, 0 are
    ''' the same ones updatedRTN passes.
    ''' </summary>
    Public Shared Sub updatedFolderRTN(companyKey As Long, userKey As Long, folderKey As Long)
        Dim eventData As New ASObject
        eventData("hardRefresh") = True
        eventData("folderKey") = folderKey

        Dim data As New ASObject
        data("meeting") = eventData

        Dim util As New Utilities
        util.realTimeNotification(companyKey, userKey, "calendar.meetingUpdated", data, 0, Nothing, 0, 0)
    End Sub

    ''' <summary>
    ''' Builds the "calendar.meetingUpdated" real-time payload after a save or delete. A deleted
    ''' meeting, missing eventData, a forced refresh, an add, or Recurring = 1 all produce
    ''' hardRefresh. Only an edit of an existing non-recurring event gets softRefresh with its
    ''' fields copied, so the client can patch one entry instead of reloading. Example: saving
    ''' existing non-recurring key 77 sends softRefresh with CalendarKey 77 and the event's Subject
    ''' and times. It uses the instance companyKey and userKey rather than parameters.
    ''' </summary>
    Private Sub updatedRTN(ByVal calendarKey As Long, ByVal addMode As Boolean, ByVal forceHardRefresh As Boolean, ByVal meetingDeleted As Boolean, Optional ByVal updatedFolders As Array = Nothing, Optional ByVal eventData As ASObject = Nothing)

        Dim meetingData As New ASObject
        If meetingDeleted Then
            meetingData("CalendarKey") = calendarKey
            meetingData("hardRefresh") = True
        Else
            ' Without event data the soft-refresh fields cannot be filled, so hardRefresh is
            ' flagged here. The empty ASObject only gives the Recurring lookup below something to
            ' read.
            If eventData Is Nothing Then
                eventData = New ASObject
                meetingData("hardRefresh") = True
            End If

            If forceHardRefresh Or addMode Or eventData("Recurring") = 1 Then
                meetingData("hardRefresh") = True
            Else
                meetingData("softRefresh") = True
                meetingData("CalendarKey") = calendarKey
                meetingData("Subject") = eventData("Subject")
                meetingData("DBEventStart") = eventData("DBEventStart")
                meetingData("DBEventEnd") = eventData("DBEventEnd")
                meetingData("AllDayEvent") = eventData("AllDayEvent")
                meetingData("CalendarTypeKey") = eventData("CalendarTypeKey")
                meetingData("ShowTimeAs") = eventData("ShowTimeAs")
                ' The event's TimeZoneIndex reaches the client under the name
                ' OrganizerTimeZoneIndex.
                meetingData("OrganizerTimeZoneIndex") = eventData("TimeZoneIndex")
            End If
        End If

        ' The outer payload repeats CalendarKey and the add and delete flags even on a hard
        ' refresh. updatedFolders holds the rows updateEvent read from
        ' spCalendarManagerGetEventFolders, or Nothing when called from deleteEvent.
        Dim data As New ASObject
        data("CalendarKey") = calendarKey
        data("meeting") = meetingData
        data("addMode") = addMode
        data("meetingDeleted") = meetingDeleted
        data("updatedFolders") = updatedFolders

        u.realTimeNotification(companyKey, userKey, "calendar.meetingUpdated", data, 0, Nothing, 0, 0)
    End Sub

    ''' <summary>
    ''' When True, the shadowing appendError at the end of the class records the short code, such as
    ''' "-3", instead of the message text. Errors raised directly through MyBase.appendError are
    ''' never swapped for codes.
    ''' </summary>
    Public useErrorCodes As Boolean = False

    ''' <summary>
    ''' Edit levels written to response("editLevel") by getEvent: EDIT for edit rights or a new
    ''' event, VIEW for view rights only, NONE when the rights procedure grants neither.
    ''' </summary>
    Public Const EVENT_EDIT_LEVEL_NONE As Integer = 0
    Public Const EVENT_EDIT_LEVEL_VIEW As Integer = 1
    Public Const EVENT_EDIT_LEVEL_EDIT As Integer = 2

    ''' <summary>
    ''' ShowTimeAs values. updateEvent saves a missing ShowTimeAs as SHOW_TIME_AS_FREE, and the
    ''' attendee conflict check skips events with value 1, so free time never counts as a conflict
    ''' for users.
    ''' </summary>
    Public Const SHOW_TIME_AS_FREE As Integer = 1
    Public Const SHOW_TIME_AS_TENTATIVE As Integer = 2
    Public Const SHOW_TIME_AS_BUSY As Integer = 3
    Public Const SHOW_TIME_AS_OUT_OF_OFFICE As Integer = 4

    ''' <summary>
    ''' Folder key bases that pack a non-calendar source and a user key into one number: getEvents
    ''' treats a key above a base as that source for user key = key minus base, so 2000000015 means
    ''' tasks of user 15. FORM and TIME exceed the Integer range, which is why they are Long.
    ''' getEvents tests the bases from highest to lowest, so a key goes to the largest base it
    ''' exceeds.
    ''' </summary>
    Public Const ACTIVITY_FOLDER_KEY As Integer = 1000000000
    Public Const TASK_FOLDER_KEY As Integer = 2000000000
    Public Const FORM_FOLDER_KEY As Long = 3000000000
    Public Const TIME_FOLDER_KEY As Long = 6000000000

    Public Const FOLDER_GROUP_BY_NONE As Integer = 0
    Public Const FOLDER_GROUP_BY_DEPARTMENT As Integer = 1
    Public Const FOLDER_GROUP_BY_OFFICE As Integer = 2

    Public Const SEND_NOTIFICATIONS_ALWAYS As Integer = 0
    Public Const SEND_NOTIFICATIONS_ASK As Integer = 1
    Public Const SEND_NOTIFICATIONS_NEVER As Integer = 2

    ''' <summary>
    ''' Returns an event table for every calendar the client asks to display, named by source prefix
    ''' and folder key (Cal_, Tim_, Frm_, Tsk_, Act_), plus a database UTC timestamp and optional
    ''' reminders. An entry in displayCalendars is loaded only when it is displayed and is either
    ''' not yet loaded or, on autoRefresh, a plain or resource calendar below ACTIVITY_FOLDER_KEY. A
    ''' refresh therefore reloads calendar events but leaves activities, tasks, forms and time
    ''' untouched.
    ''' </summary>
    Public Function getEvents(request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        'Get the Server TimeStamp...
        Dim timeStamp As Date
        Try
            d.RemoveParameters()
            ' The stamp comes from SQL Server's GETUTCDATE so it follows the database clock; if
            ' the query throws, the web server's UTC clock is used instead.
            timeStamp = d.ExecScalar(CommandType.Text, "SELECT GETUTCDATE() AS TimeStamp")
        Catch ex As Exception
            timeStamp = Now.ToUniversalTime
        End Try
        response("timeStamp") = timeStamp

        'Get the checkTime parms...
        Dim checkTime As Boolean = u.DBBool(u.OverrideBlank(parms("autoRefresh"), 0))

        'Load the events for each 'displayCalendar'...
        Dim displayCalendars As Array = parms("displayCalendars")
        Dim lFolderKey As Long
        Dim onCalendar As Boolean
        Dim onLoaded As Boolean
        Dim tableData As String = ""
        Dim i As Integer

        Dim blockOutOnly As Boolean = u.OverrideBlank(parms("blockOutOnly"), False)
        Dim allowPartialDayBlockouts As Boolean = u.OverrideBlank(parms("allowPartialDayBlockouts"), False)
        Dim specialBlockout As Boolean = u.OverrideBlank(parms("specialBlockout"), False)

        Dim useTempTable As Boolean = u.OverrideBlank(parms("useTempTable"), False)

        ' #CMFolderKeys is a SQL Server local temp table, which exists only on the connection that
        ' created it. AutoCloseConnection therefore stays False from here until the temp-table
        ' read after the loop, and is switched back afterwards. The table is created even when
        ' useTempTable is False.
        d.AutoCloseConnection = False

        'Prepare the temp table if any of this code needs to be executed...
        d.RemoveParameters()
        ' All columns are nullable; only CMFolderKey is filled by this method, through the INSERT
        ' statements in temp-table mode.
        d.ExecNonQuery(CommandType.Text, "CREATE TABLE #CMFolderKeys (" &
                                            "CMFolderKey int NULL, " &
                                            "CanView tinyint NULL, " &
                                            "CanEdit tinyint NULL," &
                                            "FolderUserKey int NULL," &
                                            "CalendarColor varchar(50) NULL," &
                                            "DefaultCalendarColor varchar(50) NULL, " &
                                            "Approval tinyint NULL," &
                                            "FolderIsPublic tinyint NULL)", True)

        'Load the active calendars...
        For i = 0 To displayCalendars.Length - 1
            lFolderKey = u.OverrideBlank(displayCalendars(i)("folderKey"), 0)
            onCalendar = u.OverrideBlank(displayCalendars(i)("display"), False)
            onLoaded = u.OverrideBlank(displayCalendars(i)("loaded"), False)

            ' Example: a folder with display True, loaded True and autoRefresh on is reloaded only
            ' if its key is below 1000000000. Tasks key 2000000015 is skipped on that refresh,
            ' while an unloaded tasks folder is loaded on any call.
            If onCalendar And (Not onLoaded Or (checkTime And lFolderKey < ACTIVITY_FOLDER_KEY)) Then
                ' Non-negative keys are ordinary folders or packed sources; negative keys are
                ' resource calendars, handled in the Else branch further down.
                If lFolderKey >= 0 Then
                    ' Branch order matters: TIME (6e9) is tested before FORM (3e9), TASK (2e9) and
                    ' ACTIVITY (1e9). A key equal to a base is not greater than it, so 2000000000
                    ' falls to the activity branch with user key 1000000000, and 1000000000 itself
                    ' falls through to the plain calendar branch.
                    If lFolderKey > TIME_FOLDER_KEY Then
                        If u.OverrideBlank(parms("showTime"), False) Then
                            d.RemoveParameters()
                            ' Example: key 6000000042 sends @UserKey 42 and adds table
                            ' "Tim_6000000042". Each packed source loads only when its flag
                            ' (showTime, showForms, showTasks, showActivities) is True; otherwise
                            ' nothing is added for that key.
                            d.AddParameter("@UserKey", lFolderKey - TIME_FOLDER_KEY)
                            d.AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, parms("startDate"))
                            d.AddParameter("@EndDate", SqlDbType.SmallDateTime, 16, parms("endDate"))
                            Me.addTable(d.ExecuteDataTable("spCalendarManagerGetTime"), "Tim_" & lFolderKey)
                        End If

                    ElseIf lFolderKey > FORM_FOLDER_KEY Then
                        If u.OverrideBlank(parms("showForms"), False) Then
                            d.RemoveParameters()
                            d.AddParameter("@UserKey", lFolderKey - FORM_FOLDER_KEY)
                            d.AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, parms("startDate"))
                            d.AddParameter("@EndDate", SqlDbType.SmallDateTime, 16, parms("endDate"))
                            Me.addTable(d.ExecuteDataTable("spCalendarManagerGetForms"), "Frm_" & lFolderKey)
                        End If

                    ElseIf lFolderKey > TASK_FOLDER_KEY Then
                        If u.OverrideBlank(parms("showTasks"), False) Then
                            d.RemoveParameters()
                            d.AddParameter("@UserKey", lFolderKey - TASK_FOLDER_KEY)
                            d.AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, parms("startDate"))
                            d.AddParameter("@EndDate", SqlDbType.SmallDateTime, 16, parms("endDate"))
                            ' Task filters come from excludeCompletedTasks and completedPredOnly,
                            ' both False when blank.
                            d.AddParameter("@ExcludeCompletedTasks", u.DBBoolValue(u.OverrideBlank(parms("excludeCompletedTasks"), False)))
                            d.AddParameter("@PredecessorsComplete", u.DBBoolValue(u.OverrideBlank(parms("completedPredOnly"), False)))
                            Me.addTable(d.ExecuteDataTable("spCalendarManagerGetTasks"), "Tsk_" & lFolderKey)
                        End If

                    ElseIf lFolderKey > ACTIVITY_FOLDER_KEY Then
                        If u.OverrideBlank(parms("showActivities"), False) Then
                            d.RemoveParameters()
                            d.AddParameter("@UserKey", lFolderKey - ACTIVITY_FOLDER_KEY)
                            ' Activities are the only packed source that also sends the logged-in
                            ' user as @LoggedUserKey, separate from the user packed into the
                            ' folder key.
                            d.AddParameter("@LoggedUserKey", userKey)
                            d.AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, parms("startDate"))
                            d.AddParameter("@EndDate", SqlDbType.SmallDateTime, 16, parms("endDate"))
                            d.AddParameter("@ExcludeCompletedActivities", u.DBBoolValue(u.OverrideBlank(parms("excludeCompletedActivities"), False)))
                            Me.addTable(d.ExecuteDataTable("spCalendarManagerGetActivities"), "Act_" & lFolderKey)
                        End If

                    Else
                        'Is this a Google Pull calendar?
                        d.RemoveParameters()
                        d.AddParameter("@CMFolderKey", lFolderKey)
                        ' A return value of 1 from fCMFolderIsPullCalendar marks a pull calendar.
                        ' Such folders are read through Sync.PullCalendar with the request's time
                        ' zone, not through the event procedures, and still produce a "Cal_"
                        ' table.
                        d.ExecNonQuery("dbo.fCMFolderIsPullCalendar")
                        Dim calFlag As Integer = u.OverrideNull(d.ReturnValue, 0)
                        If calFlag = 1 Then
                            Dim pullCalendar As New Sync.PullCalendar(lFolderKey, userKey, companyKey, timeZoneIndex)
                            Me.addTable(pullCalendar.getCalendar(blockOutOnly, allowPartialDayBlockouts, parms("startDate"), parms("endDate"), True), "Cal_" & lFolderKey)
                        Else
                            ' specialBlockout requests use their own procedure, which receives
                            ' company and folder but not the requesting user.
                            If specialBlockout Then
                                d.RemoveParameters()
                                d.AddParameter("@CompanyKey", companyKey)
                                d.AddParameter("@CMFolderKey", lFolderKey)
                                d.AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, parms("startDate"))
                                d.AddParameter("@EndDate", SqlDbType.SmallDateTime, 16, parms("endDate"))
                                Me.addTable(d.ExecuteDataTable("spCalendarManagerGetEventsForBlockout"), "Cal_" & lFolderKey)
                            Else
                                ' In temp-table mode the folder key is only queued into
                                ' #CMFolderKeys here. All queued folders are read by a single
                                ' procedure call after the loop.
                                If useTempTable Then
                                    d.RemoveParameters()
                                    d.ExecNonQuery(CommandType.Text, "INSERT #CMFolderKeys (CMFolderKey) VALUES (" & lFolderKey.ToString & ")", True)
                                    tableData += "INSERT #CMFolderKeys (CMFolderKey) VALUES (" & lFolderKey.ToString & ") "
                                Else
                                    ' Per-folder mode makes one spCalendarManagerGetEvents call
                                    ' per folder. A failure is recorded as an error and the loop
                                    ' goes on to the next folder. Unlike temp-table mode, an empty
                                    ' result still adds an empty Cal_ table.
                                    d.RemoveParameters()
                                    d.AddParameter("@UserKey", userKey)
                                    d.AddParameter("@CompanyKey", companyKey)
                                    d.AddParameter("@CMFolderKey", lFolderKey)
                                    d.AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, parms("startDate"))
                                    d.AddParameter("@EndDate", SqlDbType.SmallDateTime, 16, parms("endDate"))
                                    d.AddParameter("@IncludeAddresses", u.DBBoolValue(u.OverrideBlank(parms("includeAddresses"), False)))
                                    ' @CheckTime, @BlockOutOnly and @AllowPartialDayBlockouts are
                                    ' sent only when their flags are True, and are left out of the
                                    ' call otherwise.
                                    If checkTime Then d.AddParameter("@CheckTime", u.DBDateValue(parms("checkTime")))
                                    If blockOutOnly Then d.AddParameter("@BlockOutOnly", 1)
                                    If allowPartialDayBlockouts Then d.AddParameter("@AllowPartialDayBlockouts", 1)
                                    d.AddParameter("@CalendarKey", u.DBValue(u.OverrideBlank(parms("calendarKey"), 0), 0))
                                    Try
                                        Me.addTable(d.ExecuteDataTable("spCalendarManagerGetEvents"), "Cal_" & lFolderKey)
                                    Catch ex As Exception
                                        MyBase.appendError("Error loading calendar data", "row")
                                    End Try
                                End If
                            End If
                        End If

                    End If

                Else

                    'Resource Calendar
                    d.RemoveParameters()
                    ' Resource calendar: the folder key is the negated resource key, so -7 queries
                    ' resource 7 with @Resources 1, while the table keeps the negative key as
                    ' "Cal_-7". This call has no Try, so an exception here is not turned into a
                    ' row error the way the per-folder branch's is.
                    d.AddParameter("@UserKey", userKey)
                    d.AddParameter("@CompanyKey", companyKey)
                    d.AddParameter("@CMFolderKey", (-1 * lFolderKey))
                    d.AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, parms("startDate"))
                    d.AddParameter("@EndDate", SqlDbType.SmallDateTime, 16, parms("endDate"))
                    d.AddParameter("@Resources", 1)
                    If checkTime Then d.AddParameter("@CheckTime", u.DBDateValue(parms("checkTime")))
                    d.AddParameter("@CalendarKey", u.DBValue(u.OverrideBlank(parms("calendarKey"), 0), 0))

                    Me.addTable(d.ExecuteDataTable("spCalendarManagerGetEvents"), "Cal_" & lFolderKey)

                End If
                'lFolderKey >= 0

            End If
        Next

        ' Temp-table mode: one spCalendarManagerGetEvents call with @CMFolderKey NULL runs on the
        ' still-open connection and covers every folder queued in #CMFolderKeys.
        If useTempTable Then
            d.RemoveParameters()
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@CMFolderKey", DBNull.Value)
            d.AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, parms("startDate"))
            d.AddParameter("@EndDate", SqlDbType.SmallDateTime, 16, parms("endDate"))
            d.AddParameter("@IncludeAddresses", u.DBBoolValue(u.OverrideBlank(parms("includeAddresses"), False)))
            If checkTime Then d.AddParameter("@CheckTime", u.DBDateValue(parms("checkTime")))
            If blockOutOnly Then d.AddParameter("@BlockOutOnly", 1)
            If allowPartialDayBlockouts Then d.AddParameter("@AllowPartialDayBlockouts", 1)
            d.AddParameter("@CalendarKey", u.DBValue(u.OverrideBlank(parms("calendarKey"), 0), 0))


            Dim allTable As DataView = d.ExecuteDataView("spCalendarManagerGetEvents")
            If Not allTable Is Nothing Then
                ' The combined result is split back per folder by filtering on ForCMFolderKey.
                ' Queued keys 3 and 8 give "Cal_3" and "Cal_8", but a queued folder with no rows
                ' produces no table at all.
                Dim tempTable As DataTable = d.ExecuteDataTable(CommandType.Text, "SELECT CMFolderKey FROM #CMFolderKeys")
                For Each r As DataRow In tempTable.Rows
                    lFolderKey = u.OverrideNull(r("CMFolderKey"), 0)
                    allTable.RowFilter = "ForCMFolderKey = " & lFolderKey
                    If allTable.Count > 0 Then
                        Me.addTable(allTable.ToTable(), "Cal_" & lFolderKey)

                    End If

                Next

            End If
        End If

        ' Restores closing once the temp table is no longer read; the reminder query below runs
        ' with it restored.
        d.AutoCloseConnection = True

        If u.OverrideBlank(parms("includeReminderData"), False) Then
            d.RemoveParameters()
            d.AddParameter("@UserKey", userKey)
            ' The reminders table is for the requesting user, not for any displayed folder.
            Me.addTable(d.ExecuteDataTable("sptCalendarReminderGetForUser"), "Reminders")
        End If

        Me.setEndTime()

        Return response

    End Function

    ''' <summary>
    ''' With no argument (-1) the current request's userKey is used. The procedure's return value is
    ''' the default folder key; a null result gives 0, which getAvailableCalendarList treats as no
    ''' default.
    ''' </summary>
    Public Function getUserDefaultCalendar(Optional userKey As Long = -1) As Long
        If userKey = -1 Then userKey = Me.userKey
        d.RemoveParameters()
        d.AddParameter("@UserKey", userKey)
        d.ExecNonQuery("spCalendarManagerEnsureUserDefaultCalendar")
        Return u.OverrideNull(d.ReturnValue, 0)
    End Function

    ''' <summary>
    ''' Lists the calendars available for a user (the default entity), a distribution group, or a
    ''' resource. defaultFolderKey is set only when the ensure procedure returns a key above 0. Any
    ''' other entity value returns the response with no calendar table.
    ''' </summary>
    Overridable Function getAvailableCalendarList(request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim defaultKey As Long = getUserDefaultCalendar()
        If defaultKey > 0 Then response("defaultFolderKey") = defaultKey

        Select Case u.OverrideBlank(parms("entity"), "user")
            Case "user", "group"

                ' #tAvailableCalendars is created on this connection before the procedure runs. A
                ' local temp table created in a session is visible to procedures executed later in
                ' that same session, which is why AutoCloseConnection stays False until the call
                ' has finished.
                Dim sSQL As String =
                    "CREATE TABLE #tAvailableCalendars" &
                    " (Section varchar(50) NULL," &
                    " UserName nvarchar(200) NULL," &
                    " CMFolderKey bigint NULL," &
                    " FolderName varchar(200) NULL," &
                    " UserKey int NULL," &
                    " UserID varchar(100) NULL," &
                    " Color varchar(50) NULL," &
                    " SyncFolderKey int NULL," &
                    " SyncDirection smallint NULL," &
                    " IsDefault tinyint NULL," &
                    " IncludeInSync tinyint NULL," &
                    " CanAdd tinyint NULL," &
                    " GroupKey int NULL," &
                    " GroupName varchar(200) NULL," &
                    " BlockoutAttendees tinyint NULL," &
                    " GoogleUserID varchar(100) NULL," &
                    " GooglePassword varchar(250) NULL," &
                    " GoogleSyncDirection smallint NULL," &
                    " GoogleSyncFolderKey int NULL," &
                    " GoogleSyncFolderName varchar(500) NULL," &
                    " GoogleAccessCode varchar(2000) NULL," &
                    " GoogleRefreshToken varchar(2000) NULL," &
                    " FolderID varchar(6000) NULL," &
                    " GoogleLastSync datetime NULL," &
                    " GoogleCalDAVEnabled tinyint NULL," &
                    " CalendarTypeKey int NULL," &
                    " TypeName varchar(200) NULL)"

                d.AutoCloseConnection = False

                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, sSQL, True)

                ' For a group, entityKey is the distribution group key, 0 when blank. For a user,
                ' a blank entityKey falls back to the requesting user. The include flags default
                ' to 1, and groupBy defaults to 0 (FOLDER_GROUP_BY_NONE).
                If u.OverrideBlank(parms("entity")) = "group" Then
                    d.RemoveParameters()
                    d.AddParameter("@DistributionGroupKey", u.OverrideBlank(parms("entityKey"), 0))
                    Me.addTable(d.ExecuteDataTable("spCalendarManagerGetGroupCalendar"))

                Else
                    d.RemoveParameters()
                    d.AddParameter("@UserKey", u.OverrideBlank(parms("entityKey"), userKey))
                    d.AddParameter("@IncludeOtherUserCalendars", u.OverrideBlank(parms("includeOtherUserCalendars"), 1))
                    d.AddParameter("@IncludePersonalCalendars", u.OverrideBlank(parms("includePersonalCalendars"), 1))
                    d.AddParameter("@IncludePublicCalendars", u.OverrideBlank(parms("includePublicCalendars"), 1))
                    d.AddParameter("@IncludePublicBlockoutAttendeeCalendars", u.OverrideBlank(parms("includePublicBlockoutAttendeeCalendars"), 1))
                    d.AddParameter("@GroupBy", u.OverrideBlank(parms("groupBy"), 0))
                    Me.addTable(d.ExecuteDataTable("spCalendarManagerGetAvailableCalendars"))

                End If

                d.AutoCloseConnection = True

            Case "resource"

                d.RemoveParameters()
                ' Resources need no temp table, so the connection is not held open for this
                ' branch.
                d.AddParameter("@CalendarResourceKey", u.OverrideBlank(parms("entityKey"), 0))
                Me.addTable(d.ExecuteDataTable("spCalendarManagerGetResourceCalendar"))

        End Select

        setEndTime()
        Return response
    End Function

    ''' <summary>
    ''' Returns one event with its related tables and the caller's rights on it. When parms userKey
    ''' names another user, the work runs as that user, but only after f.MayUpdateAttendee allows
    ''' it; otherwise setResponseAccessDenied is returned. For a new event nothing is looked up,
    ''' attendees are still returned, and editLevel is EDIT.
    ''' </summary>
    Function getEvent(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim calendarKey As Long = u.OverrideBlank(parms("calendarKey"), 0)

        Dim targetUserKey As Long = u.OverrideBlank(parms("userKey"), userKey)
        If targetUserKey <> userKey Then
            If Not f.MayUpdateAttendee(companyKey, userKey, targetUserKey) Then Return setResponseAccessDenied()
        End If
        ' Overwrites the instance userKey for the rest of this request, so the manage-user, rights
        ' and user-calendar queries below all run as the target user.
        userKey = targetUserKey

        If Not u.OverrideBlank(parms("newEvent"), False) Then

            d.RemoveParameters()
            d.AddParameter("@CalendarKey", calendarKey)
            ' The event is found by calendarKey or by UID; CMFolderKey is sent as -1 when blank,
            ' and parentOnly as 0.
            d.AddParameter("@UID", u.OverrideBlank(parms("UID")))
            d.AddParameter("@CMFolderKey", u.DBValue(u.OverrideBlank(parms("CMFolderKey"), -1), -1))
            d.AddParameter("@ParentOnly", u.OverrideBlank(parms("parentOnly"), 0))
            d.AddParameter("@Application", u.OverrideBlank(parms("application"), ""))
            Dim [event] As DataTable = d.ExecuteDataTable("spCalendarManagerGetEvent")

            ' After a UID lookup, the first row's CalendarKey replaces calendarKey, so links,
            ' attachments, attendees and rights below are read for the event actually found rather
            ' than for the key the caller sent.
            If d.Populated And u.OverrideBlank(parms("UID")).Length > 0 Then
                'Has the event being looked up by UID

                If [event].Rows.Count > 0 Then
                    calendarKey = u.OverrideNull([event].Rows(0)("CalendarKey"), 0)

                End If

            End If

            Me.addTable([event], "table")

        End If

        ' abbreviated skips the manage list, links, attachments and the organizer and user
        ' calendar tables. Attendees and editLevel are returned either way.
        Dim abbreviated As Boolean = u.OverrideBlank(parms("abbreviated"), False)
        If Not abbreviated Then

            d.RemoveParameters()
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@CalendarKey", calendarKey)
            Me.addTable(d.ExecuteDataTable("spCalendarManagerGetManageUsers"), "manageList")

            d.RemoveParameters()
            d.AddParameter("@CalendarKey", calendarKey)
            Me.addTable(d.ExecuteDataTable("spCalendarManagerGetEventLinks"), "links")

            d.RemoveParameters()
            d.AddParameter("@AssociatedEntity", "Calendar")
            d.AddParameter("@EntityKey", calendarKey)
            Me.addTable(d.ExecuteDataTable("sptAttachmentGetEntityList"), "attachments")

        End If

        ' Attendees are read by the current calendarKey; for a new event that is whatever parms
        ' calendarKey held.
        Me.addTable(Me.getEventAttendees(calendarKey), "attendees")

        If u.OverrideBlank(parms("newEvent"), False) Then
            response("editLevel") = EVENT_EDIT_LEVEL_EDIT
        Else


            'Determine the event view level for this user...
            d.RemoveParameters()
            ' The output parameters are declared with their SQL types and sizes for the rights
            ' procedure to fill. Edit beats view: CanView 1 with CanEdit 1 gives EDIT (2), CanView
            ' 1 alone gives VIEW (1), and anything else gives NONE (0).
            d.AddParameter("@CalendarKey", calendarKey)
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@CanView", SqlDbType.TinyInt, ParameterDirection.Output)
            d.AddParameter("@CanEdit", SqlDbType.TinyInt, ParameterDirection.Output)
            d.AddParameter("@IsPublic", SqlDbType.TinyInt, ParameterDirection.Output)
            d.AddParameter("@ActualFolderName", SqlDbType.VarChar, ParameterDirection.Output, 200)
            d.AddParameter("@UserCMFolderKey", SqlDbType.Int, ParameterDirection.Output)
            d.AddParameter("@UserFolderName", SqlDbType.VarChar, ParameterDirection.Output, 200)
            d.AddParameter("@OrganizerKey", SqlDbType.Int, ParameterDirection.Output)
            d.AddParameter("@AttendeeStatus", SqlDbType.SmallInt, ParameterDirection.Output)
            d.AddParameter("@AttendeeComments", SqlDbType.VarChar, ParameterDirection.Output, 500)
            d.AddParameter("@OrganizerFolderKey", SqlDbType.Int, ParameterDirection.Output)

            d.ExecNonQuery("spCalendarManagerGetEventRights")

            If u.OverrideNull(d.GetParameterValue("@CanEdit"), 0) = 1 Then
                response("editLevel") = EVENT_EDIT_LEVEL_EDIT
            Else
                If u.OverrideNull(d.GetParameterValue("@CanView"), 0) = 1 Then
                    response("editLevel") = EVENT_EDIT_LEVEL_VIEW
                Else
                    response("editLevel") = EVENT_EDIT_LEVEL_NONE
                End If
            End If
            ' The remaining outputs are copied into response as they come back, with nulls read as
            ' 0 or blank, so the client sees folder names and the attendee status even without
            ' edit rights.
            response("isPublic") = u.OverrideNull(d.GetParameterValue("@IsPublic"), 0) = 1
            response("actualFolderName") = u.OverrideNull(d.GetParameterValue("@ActualFolderName"))
            response("userCMFolderKey") = u.OverrideNull(d.GetParameterValue("@UserCMFolderKey"), 0)
            response("userFolderName") = u.OverrideNull(d.GetParameterValue("@UserFolderName"))
            response("attendeeStatus") = u.OverrideNull(d.GetParameterValue("@AttendeeStatus"), 0)
            response("attendeeComments") = u.OverrideNull(d.GetParameterValue("@AttendeeComments"))
            response("organizerFolderKey") = u.OverrideNull(d.GetParameterValue("@OrganizerFolderKey"), 0)

            If Not abbreviated Then
                ' The organizer key comes from the rights procedure's output, so
                ' organizerCalendars reflects the stored organizer, or key 0 when the output is
                ' null.
                Me.addTable(Me.getOrganizerCalendars(u.OverrideNull(d.GetParameterValue("@OrganizerKey"), 0), calendarKey), "organizerCalendars")

                Me.addTable(Me.getUserCalendars, "userCalendars")
            End If


        End If


        Me.setEndTime()

        Return response

    End Function

    ''' <summary>
    ''' Returns a calendar key instead of a response: 0 when initRequest fails, otherwise the return
    ''' value of the subject and date lookup procedure. Company, user and folder come from parms,
    ''' not from the request's own keys.
    ''' </summary>
    Function getCalendarKeyFromSubjectDate(ByVal request As ASObject) As Long
        If Not Me.initRequest(request, True) Then Return 0

        Dim lCalendarKey As Long

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", u.OverrideBlank(parms("companyKey"), 0))
        d.AddParameter("@UserKey", u.OverrideBlank(parms("userKey"), 0))
        d.AddParameter("@CMFolderKey", u.OverrideBlank(parms("folderKey"), 0))
        d.AddParameter("@Subject", u.OverrideBlank(parms("eventSubject")))
        d.AddParameter("@EventStart", u.OverrideBlank(parms("eventStart")))
        d.AddParameter("@EventEnd", u.OverrideBlank(parms("eventEnd")))

        d.ExecuteDataView("spCalendarManagerGetEventBySubjectDate")
        lCalendarKey = d.ReturnValue
        Return lCalendarKey

    End Function

    ''' <summary>
    ''' Request wrapper over the private overload of the same name. allowPullCalendars defaults to
    ''' True, and includeUserCalendar adds the caller's own calendars as userCalendars.
    ''' </summary>
    Function getOrganizerCalendars(ByVal request As ASObject) As ASObject
        If Not Me.initRequest(request, True) Then Return response

        Me.addTable(Me.getOrganizerCalendars(u.OverrideBlank(parms("organizerKey"), 0), u.OverrideBlank(parms("calendarKey"), 0), u.OverrideBlank(parms("allowPullCalendars"), True)), "organizerCalendars")

        If u.OverrideBlank(parms("includeUserCalendar"), False) Then
            Me.addTable(Me.getUserCalendars, "userCalendars")
        End If


        Me.setEndTime()

        Return response

    End Function

    Function getUserCalendars(ByVal request As ASObject) As ASObject
        If Not Me.initRequest(request, True) Then Return response

        Me.addTable(Me.getUserCalendars, "userCalendars")

        Me.setEndTime()

        Return response

    End Function

    ''' <summary>
    ''' Saves a new or existing event and everything attached to it. The order matters: guards
    ''' first, then recurrence splitting or exception cleanup, then spCalendarManagerUpdate. That
    ''' procedure's return value is the saved key, which every later step uses (attendees, links,
    ''' folders, sync, refresh). A "this and following" edit of a recurring event is handled by a
    ''' nested updateEvent on a fresh manager that saves the new series; the old series is then
    ''' trimmed and the method returns early.
    ''' </summary>
    Function updateEvent(ByVal request As ASObject) As ASObject
        If Not Me.initRequest(request, True) Then Return response
        If Not validateApplicationParm(parms("application")) Then Return response

        Dim newEventAdded As Boolean = True
        Dim [event] As ASObject = parms("event")
        Dim attendees As Array = parms("attendees")
        Dim eventDirty As Boolean = u.OverrideBlank(parms("eventDirty"), False)
        Dim settingNewRecurDate As Boolean = u.OverrideBlank(parms("settingNewRecurDate"), False)

        Dim followingInstances As Boolean = u.DBBool(u.OverrideBlank([event]("Following"), 0))

        'Confirm dates are valid...if not bail...
        If IsDate([event]("DBEventStart")) Then If (DirectCast([event]("DBEventStart"), Date).Year < 2000) Or (DirectCast([event]("DBEventStart"), Date).Year > 2050) Then Return response
        ' A start or end date outside the years 2000 to 2050 makes the method return without
        ' saving and without any error, so DBEventEnd of 1999-12-31 yields an empty response.
        ' Values that are not dates pass both checks.
        If IsDate([event]("DBEventEnd")) Then If (DirectCast([event]("DBEventEnd"), Date).Year < 2000) Or (DirectCast([event]("DBEventEnd"), Date).Year > 2050) Then Return response

        ' A blank or 0 CalendarKey means an insert. This is returned as newCalendarEvent and makes
        ' updatedRTN send a hard refresh.
        If u.OverrideBlank([event]("CalendarKey"), 0) = 0 Then
            newEventAdded = True

        Else
            newEventAdded = False

        End If

        ' When ReminderAction is not 4, a ReminderTime over 20160 is rejected with code -1. If
        ' ignoreReminderTimeError is set, the time is zeroed instead and the save goes on, so
        ' 30000 becomes 0. When ReminderAction is 4 the time is always zeroed.
        If u.OverrideBlank([event]("ReminderAction"), 0) <> 4 Then
            If u.OverrideBlank([event]("ReminderTime"), 0) > 20160 Then
                If u.OverrideBlank(parms("ignoreReminderTimeError"), False) Then
                    [event]("ReminderTime") = 0
                Else
                    appendError("Invalid Reminder Time", "-1")
                    Return response
                End If
            End If
        Else
            [event]("ReminderTime") = 0
        End If

        ' A special blockout is a new event (CalendarKey 0 or less) that has a ParentKey. After
        ' the save its attendee folders are copied from the parent by
        ' spCalendarManagerCopyAttendeeFoldersFromParent.
        Dim specialBlockout As Boolean = False

        'detect special blockout events...file under a project folder but created at the company level (company folder key already set)
        If u.OverrideBlank([event]("CalendarKey"), 0) <= 0 And u.OverrideBlank([event]("ParentKey"), 0) > 0 Then
            specialBlockout = True
        End If

        ' "This and following": with Following set and an OldCalendarKey above 0, the new series
        ' is saved by a nested call and the old series is cut back. With OldCalendarKey 0 this
        ' branch does nothing and the event is saved normally below.
        If followingInstances And Not settingNewRecurDate Then
            Dim lOldCalendarKey As Long = u.OverrideBlank([event]("OldCalendarKey"), 0)

            If lOldCalendarKey > 0 Then

                ' The nested updateEvent uses the split path only if it reads settingNewRecurDate
                ' as True. That flag makes it skip this branch and zero CalendarKey, so the series
                ' is stored as a new event. Errors from it are copied into this response and stop
                ' the split.
                parms("settingNewRecurDate") = True
                Dim manager As New CalendarManager()
                Dim ro As New RemoteObjectRequest(request)

                Dim data As ASObject = manager.updateEvent(ro)
                If RemoteObjectRequest.responseErrorsExist(data) Then
                    MyBase.appendError(RemoteObjectRequest.getResponseErrorMessage(data), "row")
                    Return response
                End If

                d.RemoveParameters()
                ' spCalendarManagerRecurrenceCleanup trims the old series at the new start date
                ' and returns the keys of rows to remove. cleanupExceptions deletes each of them
                ' without e-mail.
                d.AddParameter("@OldCalendarKey", lOldCalendarKey)
                d.AddParameter("@RecurSaveDate", [event]("DBEventStart"))
                d.AddParameter("@Application", u.DBValue(u.OverrideBlank(parms("application"))))
                d.AddParameter("@UserKey", userKey)
                Dim dvCalendarKeys As DataView = d.ExecuteDataView("spCalendarManagerRecurrenceCleanup")
                If d.Populated Then cleanupExceptions(dvCalendarKeys, ro)

                ' The old key, not the new one, is flagged for recalculation, and the client is
                ' told to reload. The nested call's new key is not passed back in this response.
                setRecalcRequired(lOldCalendarKey)

                response("refreshRequired") = True
                Return response

            End If

        End If

        'These are the exceptions removed from update context menu or drag in calendar
        Dim deleteExceptions As Boolean = u.OverrideNull([event]("DeleteRecurringChildren"), 0) = 1
        If deleteExceptions Then
            ' Exceptions are removed from the series named by OldCalendarKey. A return value other
            ' than 1 adds error -2, but the save still continues.
            Dim lOldCalendarKey As Long = u.OverrideBlank([event]("OldCalendarKey"), 0)
            If lOldCalendarKey > 0 Then
                d.RemoveParameters()
                d.AddParameter("@CalendarKey", lOldCalendarKey)
                d.AddParameter("@UserKey", userKey)
                d.AddParameter("@Application", u.DBValue(u.OverrideBlank(parms("application"))))
                d.ExecNonQuery("sptCalendarDeleteExceptions")
                If d.ReturnValue <> 1 Then
                    appendError("Unable to cleanup recurring exceptions", "-2")
                End If
            End If
        End If

        If Not followingInstances And Not settingNewRecurDate Then
            ' Applies to an existing recurring parent (ParentKey 0, key above 0, Recurring 1)
            ' saved in a plain edit. refreshRequired is set only when the child query found rows.
            If u.OverrideBlank([event]("ParentKey"), 0) = 0 And u.OverrideBlank([event]("CalendarKey"), 0) > 0 And u.OverrideBlank([event]("Recurring"), 0) = 1 Then
                If u.OverrideBlank(parms("timeChanged"), False) Then
                    'If the event is a recurring parent and the times are changed then cleanup the exceptions.
                    Dim childSQL As String = "SELECT	CalendarKey FROM tCalendar (nolock) WHERE ParentKey = " & u.OverrideBlank([event]("CalendarKey"), 0)
                    ' The child keys are read straight from tCalendar by ParentKey and deleted one
                    ' by one through cleanupExceptions, without e-mail.
                    Dim dvCalendarKeys As DataView = d.ExecuteDataView(CommandType.Text, childSQL)
                    If d.Populated Then
                        Dim ro As New RemoteObjectRequest(request)
                        cleanupExceptions(dvCalendarKeys, ro)
                        response("refreshRequired") = True
                    End If
                End If
            End If
        End If

        ' Only ExportType 0 events need an organizer. A Nothing attendee array passes
        ' validateOrganizer, so a save that sends no attendee data is not blocked.
        If u.OverrideBlank([event]("ExportType"), 0) = 0 Then
            If Not validateOrganizer(attendees) Then
                appendError("An Organizer is required", "-3")
                Return response
            End If
        End If

        ' Inside the nested split call, zeroing CalendarKey makes the save insert a new row for
        ' the new series instead of overwriting the old series.
        If settingNewRecurDate Then
            [event]("CalendarKey") = 0
        End If

        d.RemoveParameters()
        d.AddParameter("@CalendarKey", u.OverrideBlank([event]("CalendarKey"), 0))
        d.AddParameter("@EventLevel", u.OverrideBlank([event]("EventLevel"), 0))
        d.AddParameter("@Subject", u.OverrideBlank([event]("Subject")))
        d.AddParameter("@Description", u.OverrideBlank([event]("Description")))
        d.AddParameter("@Location", u.OverrideBlank([event]("Location")))
        d.AddParameter("@EventStart", u.DBDateValue([event]("DBEventStart")))
        d.AddParameter("@EventEnd", u.DBDateValue([event]("DBEventEnd")))
        d.AddParameter("@ProjectKey", u.OverrideBlank([event]("ProjectKey"), 0))
        d.AddParameter("@CompanyKey", u.OverrideBlank([event]("CompanyKey"), 0))
        ' A missing ShowTimeAs is saved as SHOW_TIME_AS_FREE. The recurrence fields that follow
        ' (Freq, Interval, BySetPos, ByMonthDay, ByMonth and the Su to Sa day flags) use the same
        ' names updateRecurrence sends.
        d.AddParameter("@ShowTimeAs", u.OverrideBlank([event]("ShowTimeAs"), SHOW_TIME_AS_FREE))
        d.AddParameter("@Visibility", u.OverrideBlank([event]("Visibility"), 0))
        d.AddParameter("@Recurring", u.OverrideBlank([event]("Recurring"), 0))
        d.AddParameter("@RecurringEndType", u.OverrideBlank([event]("RecurringEndType")))
        d.AddParameter("@RecurringCount", u.OverrideBlank([event]("RecurringCount"), 0))
        d.AddParameter("@RecurringEndDate", u.DBDateValue([event]("RecurringEndDate")))
        d.AddParameter("@ReminderTime", u.OverrideBlank([event]("ReminderTime"), 0))
        d.AddParameter("@ContactCompanyKey", u.OverrideBlank([event]("ContactCompanyKey"), 0))
        d.AddParameter("@ContactUserKey", u.OverrideBlank([event]("ContactUserKey"), 0))
        d.AddParameter("@ContactLeadKey", u.OverrideBlank([event]("ContactLeadKey"), 0))
        d.AddParameter("@CalendarTypeKey", u.OverrideBlank([event]("CalendarTypeKey"), 0))
        d.AddParameter("@OrganizerKey", u.OverrideBlank([event]("OrganizerKey"), 0))
        d.AddParameter("@AllDayEvent", u.OverrideBlank([event]("AllDayEvent"), 0))
        d.AddParameter("@BlockOutOnSchedule", u.OverrideBlank([event]("BlockOutOnSchedule"), 0))
        d.AddParameter("@Freq", u.OverrideBlank([event]("Freq")))
        d.AddParameter("@Interval", u.OverrideBlank([event]("Interval"), 0))
        d.AddParameter("@BySetPos", u.OverrideBlank([event]("BySetPos"), 0))
        d.AddParameter("@ByMonthDay", u.OverrideBlank([event]("ByMonthDay"), 0))
        d.AddParameter("@ByMonth", u.OverrideBlank([event]("ByMonth"), 0))
        d.AddParameter("@Su", u.OverrideBlank([event]("Su"), 0))
        d.AddParameter("@Mo", u.OverrideBlank([event]("Mo"), 0))
        d.AddParameter("@Tu", u.OverrideBlank([event]("Tu"), 0))
        d.AddParameter("@We", u.OverrideBlank([event]("We"), 0))
        d.AddParameter("@Th", u.OverrideBlank([event]("Th"), 0))
        d.AddParameter("@Fr", u.OverrideBlank([event]("Fr"), 0))
        d.AddParameter("@Sa", u.OverrideBlank([event]("Sa"), 0))
        d.AddParameter("@Private", u.OverrideBlank([event]("Private"), 0))
        d.AddParameter("@ParentKey", u.OverrideBlank([event]("ParentKey"), 0))
        d.AddParameter("@OriginalStart", u.DBDateValue([event]("OriginalStart")))
        d.AddParameter("@OriginalEnd", u.DBDateValue([event]("OriginalEnd")))
        d.AddParameter("@Deleted", u.OverrideBlank([event]("Deleted"), 0))
        ' @CreatedBy is the requesting user on every save, including updates of existing events.
        d.AddParameter("@CreatedBy", userKey)
        d.AddParameter("@Application", u.DBValue(u.OverrideBlank(parms("application"))))
        d.AddParameter("@UID", u.DBValue(u.OverrideBlank(parms("UID"))))
        d.AddParameter("@TaskKey", u.DBValue(u.OverrideBlank([event]("TaskKey"), 0)))
        d.AddParameter("@TypeColor", SqlDbType.VarChar, ParameterDirection.Output, 50)
        d.AddParameter("@ReportOptions", u.DBValue(u.OverrideBlank([event]("ReportOptions"))))
        d.AddParameter("@DaysToKeep", u.DBValue(u.OverrideBlank([event]("DaysToKeep"), 0), 0))
        d.AddParameter("@ExportType", u.DBValue(u.OverrideBlank([event]("ExportType"), 0), 0))
        d.AddParameter("@Notes", u.OverrideBlank([event]("Notes")))
        d.ExecNonQuery("spCalendarManagerUpdate")
        ' The procedure's return value is the saved key. For an insert it is the new key, and
        ' every later step uses it instead of the key the client sent.
        Dim lCalendarKey As Long = d.ReturnValue
        response("calendarKey") = lCalendarKey
        response("typeColor") = u.OverrideNull(d.GetParameterValue("@TypeColor"))


        ' updateAttendees resets NoticeSent for attendees whose DisplaySent is not 1, which
        ' decides who the next default sendEmail call mails.
        Me.updateAttendees(lCalendarKey, attendees, eventDirty)
        Me.updateLinks(lCalendarKey)

        'If this is a copy, and we need to copy the event links...
        If u.OverrideNull([event]("EventCopy"), False) = True Then
            d.RemoveParameters()
            d.AddParameter("@OriginalCalendarKey", u.OverrideNull([event]("EventCopyOriginalCalendarID"), 0))
            d.AddParameter("@NewCalendarKey", lCalendarKey)
            d.ExecNonQuery("sptCalendarLinkCopy")
        End If

        ' Runs after updateAttendees, so the attendee rows exist when their folders are copied
        ' from the parent.
        If specialBlockout Then
            d.RemoveParameters()
            d.AddParameter("@CalendarKey", lCalendarKey)
            d.ExecNonQuery("spCalendarManagerCopyAttendeeFoldersFromParent")
        End If


        d.RemoveParameters()
        d.AddParameter("@CalendarKey", lCalendarKey)
        'ActualFolderKey is Approval Folder, UserFolderKey is Primary Folder
        d.AddParameter("@CMFolderKey", u.OverrideBlank([event]("ActualFolderKey"), 0))
        d.AddParameter("@UserFolderKey", u.OverrideBlank([event]("UserFolderKey"), 0))
        d.AddParameter("@LoggedUserKey", userKey)
        ' @FolderChanged is sent only when ActualFolderKey differs from OriginalCMFolderKey.
        ' Moving from folder 12 to 30 sends 1; an unchanged folder leaves the parameter out.
        If u.OverrideBlank([event]("ActualFolderKey"), 0) <> u.OverrideBlank([event]("OriginalCMFolderKey"), 0) Then d.AddParameter("@FolderChanged", 1)
        d.ExecNonQuery("spCalendarManagerUpdateAttendeeFolders")

        ' setOrganizerCalendar writes OrganizerFolderKey onto the Organizer attendee row, and a
        ' key of 0 is stored as NULL.
        If u.OverrideBlank(parms("setOrganizerCalendar"), False) Then
            Dim sOrganizerFolderKey As String = u.OverrideBlank([event]("OrganizerFolderKey"), 0).ToString
            d.RemoveParameters()
            If sOrganizerFolderKey = "0" Then d.AddParameter("@CMFolderKey", DBNull.Value) Else d.AddParameter("@CMFolderKey", sOrganizerFolderKey)
            d.AddParameter("@CalendarKey", lCalendarKey)
            Dim sSQL As String = "UPDATE tCalendarAttendee SET CMFolderKey = @CMFolderKey WHERE CalendarKey = @CalendarKey AND Entity = 'Organizer'"
            d.ExecNonQuery(CommandType.Text, sSQL, True)
        End If

        'Perform GoogleCalendarSync updating...
        'On New Event or Updated Event
        If googleUpdateRequired(parms) Then Me.updateSync(lCalendarKey, attendees)

        'Return the event folders collection to update calendar folder key and colors...
        d.RemoveParameters()
        d.AddParameter("@CalendarKey", lCalendarKey)
        ' The folder rows are both returned to the client and passed to updatedRTN as
        ' updatedFolders, so the real-time message names the same folders the caller receives.
        Dim eventFolders As DataTable = d.ExecuteDataTable("spCalendarManagerGetEventFolders")
        Me.addTable(eventFolders)

        Me.addTable(Me.getEventAttendees(lCalendarKey), "attendees")

        response("newCalendarEvent") = newEventAdded

        ' Recalculation is flagged after every successful save. updatedRTN is called last, after
        ' all writes.
        setRecalcRequired(lCalendarKey)

        updatedRTN(lCalendarKey, newEventAdded, False, False, getArrayFromDataTable(eventFolders), [event])

        Me.setEndTime()

        Return response

    End Function

    ''' <summary>
    ''' Flags an event for recalculation through spCalendarManagerSetRecalcRequired. It is called
    ''' after saves, after series splits (on the old key) and before deletes.
    ''' </summary>
    Private Sub setRecalcRequired(ByVal calendarKey As Object)

        d.RemoveParameters()
        d.AddParameter("@CalendarKey", calendarKey)
        d.AddParameter("@CompanyKey", companyKey)
        d.ExecNonQuery("spCalendarManagerSetRecalcRequired")

    End Sub

    ''' <summary>
    ''' Queues the event for Google calendar sync, then its attendee rows. Organizers are sent in a
    ''' first pass and attendees in a second, so organizer rows reach the sync procedure first.
    ''' Group and Resource entries are not sent, and only attendee rows carry a CMFolderKey. With
    ''' attendees Nothing, only the event itself is queued.
    ''' </summary>
    Private Sub updateSync(ByVal calendarKey As Long, ByVal attendees As Array)
        'Insert the new or updated Calendar record
        d.RemoveParameters()
        d.AddParameter("@CalendarKey", calendarKey)
        d.ExecNonQuery("sptSyncCalendarInsert")

        'Are we getting attendees back in the set?
        If attendees Is Nothing Then Return

        'Sync up the attendees for this calendar record...
        Dim i As Short
        'ORGANIZERS FIRST!!!
        For i = 0 To attendees.Length - 1
            If attendees(i)("Entity") = "Organizer" Then

                d.RemoveParameters()
                d.AddParameter("@CalendarKey", calendarKey)
                d.AddParameter("@EntityKey", attendees(i)("EntityKey"))
                d.AddParameter("@Entity", attendees(i)("Entity"))
                d.AddParameter("@Status", attendees(i)("Status"))

                d.ExecNonQuery("sptSyncCalendarAttendeeInsert")
            End If

        Next
        'Now do the USERs...
        For i = 0 To attendees.Length - 1
            If attendees(i)("Entity") = "Attendee" Then
                d.RemoveParameters()
                d.AddParameter("@CalendarKey", calendarKey)
                d.AddParameter("@EntityKey", attendees(i)("EntityKey"))
                d.AddParameter("@Entity", attendees(i)("Entity"))
                d.AddParameter("@Status", attendees(i)("Status"))
                d.AddParameter("@CMFolderKey", attendees(i)("CMFolderKey"))

                d.ExecNonQuery("sptSyncCalendarAttendeeInsert")
            End If

        Next

    End Sub

    ''' <summary>
    ''' Deletes each key in dvCalendarKeys through deleteEvent on a fresh CalendarManager, reusing
    ''' one request object whose parameters are cleared each time. The application name gets
    ''' "-cleanupOldModified" appended and noEmail is set, so no cancellation mail goes out.
    ''' "WMJCalendarManager" becomes "WMJCalendarManager-cleanupOldModified", which
    ''' googleUpdateRequired accepts, so those deletes still reach Google sync. A failure is
    ''' recorded and the loop moves to the next key.
    ''' </summary>
    Private Sub cleanupExceptions(ByVal dvCalendarKeys As DataView, ByVal ro As RemoteObjectRequest)
        Dim manager As New CalendarManager()
        Dim data As ASObject
        Dim lCalendarKey As Long
        Dim sApplication As String = u.OverrideBlank(parms("application")) & "-cleanupOldModified"

        For Each row As DataRowView In dvCalendarKeys
            lCalendarKey = u.OverrideNull(row("CalendarKey"), 0)

            With ro
                .clearParams()
                .addParam("application", sApplication)
                .addParam("calendarKey", lCalendarKey)
                .addParam("noEmail", True)
            End With

            data = manager.deleteEvent(ro)
            If RemoteObjectRequest.responseErrorsExist(data) Then
                MyBase.appendError(RemoteObjectRequest.getResponseErrorMessage(data), "row")

            End If
        Next
    End Sub

    ''' <summary>
    ''' Rewrites only the recurrence rule of an existing event. It then sets NoticeSent to NULL on
    ''' all of its attendee rows, so the next default sendEmail call (not cancelled, not sendToAll)
    ''' mails every non-organizer attendee again.
    ''' </summary>
    Function updateRecurrence(request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        If Not validateApplicationParm(parms("application")) Then Return response

        Dim recur As ASObject = parms("recur")
        Dim lCalendarKey As Long = u.OverrideBlank(recur("CalendarKey"), 0)

        d.RemoveParameters()
        d.AddParameter("@CalendarKey", lCalendarKey)
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@Recurring", u.OverrideBlank(recur("Recurring"), 0))
        d.AddParameter("@RecurringEndType", u.OverrideBlank(recur("RecurringEndType")))
        d.AddParameter("@RecurringCount", u.OverrideBlank(recur("RecurringCount"), 0))
        d.AddParameter("@RecurringEndDate", u.DBDateValue(recur("RecurringEndDate")))
        d.AddParameter("@Freq", u.OverrideBlank(recur("Freq")))
        d.AddParameter("@Interval", u.OverrideBlank(recur("Interval"), 0))
        d.AddParameter("@BySetPos", u.OverrideBlank(recur("BySetPos"), 0))
        d.AddParameter("@ByMonthDay", u.OverrideBlank(recur("ByMonthDay"), 0))
        d.AddParameter("@ByMonth", u.OverrideBlank(recur("ByMonth"), 0))
        d.AddParameter("@Su", u.OverrideBlank(recur("Su"), 0))
        d.AddParameter("@Mo", u.OverrideBlank(recur("Mo"), 0))
        d.AddParameter("@Tu", u.OverrideBlank(recur("Tu"), 0))
        d.AddParameter("@We", u.OverrideBlank(recur("We"), 0))
        d.AddParameter("@Th", u.OverrideBlank(recur("Th"), 0))
        d.AddParameter("@Fr", u.OverrideBlank(recur("Fr"), 0))
        d.AddParameter("@Sa", u.OverrideBlank(recur("Sa"), 0))
        d.AddParameter("@Application", u.DBValue(u.OverrideBlank(parms("application"))))
        d.ExecNonQuery("spCalendarManagerUpdateRecurrence")

        Dim sSQL As String = "Update tCalendarAttendee Set NoticeSent = NULL Where CalendarKey = " & lCalendarKey
        d.ExecNonQuery(CommandType.Text, sSQL, True)

        Me.setEndTime()

        Return response

    End Function

    ''' <summary>
    ''' Returns the attendee table for parms calendarKey, 0 when blank, as an unnamed table.
    ''' </summary>
    Function getAttendees(request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        Me.addTable(Me.getEventAttendees(u.OverrideBlank(parms("calendarKey"), 0)))

        Me.setEndTime()

        Return response

    End Function

    ''' <summary>
    ''' Deletes an event, one occurrence, or the rest of a series. With Following set on the event,
    ''' only the series trim runs: the old series is cut at DBEventStart and each returned key is
    ''' deleted by a nested deleteEvent. Otherwise cancellation mail, Google sync, recalculation and
    ''' the delete procedure run in that order. Only this plain path deletes attachments, logs the
    ''' deletion and sends the real-time message.
    ''' </summary>
    Function deleteEvent(request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        If Not validateApplicationParm(parms("application")) Then Return response

        Dim lCalendarKey As Long = u.OverrideBlank(parms("calendarKey"), 0)
        Dim deleteRecurring As Boolean = u.OverrideBlank(parms("deleteRecurring"), False)
        Dim followingInstances As Boolean = False
        Dim [event] As ASObject = parms("event")

        ' Without an event object, Following is treated as False and the plain path runs.
        If Not [event] Is Nothing Then followingInstances = u.DBBool(u.OverrideBlank([event]("Following"), 0))

        If followingInstances Then
            Dim lOldCalendarKey As Long = u.OverrideBlank([event]("OldCalendarKey"), 0)
            d.RemoveParameters()
            d.AddParameter("@OldCalendarKey", lOldCalendarKey)
            d.AddParameter("@RecurSaveDate", [event]("DBEventStart"))
            d.AddParameter("@Application", u.DBValue(u.OverrideBlank(parms("application"))))
            d.AddParameter("@UserKey", userKey)
            Dim dvCalendarKeys As DataView = d.ExecuteDataView("spCalendarManagerRecurrenceCleanup")
            If d.Populated Then
                ' For the exact names in googleUpdateRequired this suffix prevents a match, so
                ' "WJApp" becomes "wjapp-cleanupoldmodifiedfromdelete" and the nested deletes skip
                ' sync. A name starting with "wjapp_" still matches by prefix.
                Dim calendarApplication As String = u.OverrideBlank(parms("application")) & "-cleanupOldModifiedFromDelete"
                'This application string will cause the recurrence deletes not to send emails...if the cleanup deletes were to send
                'email notifications the end users would get very annoyed with the number of deleted event emails received.
                'This would happen when the very last instance is deleted (Following instances) and the master is deleted as well, which 
                'causes this cleanup on child deletes to fire and therefore all the child deletes would also send a deleted email.

                Dim manager As New CalendarManager()
                Dim ro As New RemoteObjectRequest(request)
                Dim lRecurCalendarKey As Long
                Dim data As ASObject

                For Each row As DataRowView In dvCalendarKeys
                    lRecurCalendarKey = u.OverrideNull(row("CalendarKey"), 0)

                    With ro
                        .clearParams()
                        .addParam("application", calendarApplication)
                        .addParam("calendarKey", lRecurCalendarKey)
                        .addParam("noEmail", True)
                    End With

                    ' Each child is deleted by its own request with noEmail True, so the nested
                    ' plain path skips sendEmail. Errors are collected and the loop continues.
                    data = manager.deleteEvent(ro)
                    If RemoteObjectRequest.responseErrorsExist(data) Then
                        MyBase.appendError(RemoteObjectRequest.getResponseErrorMessage(data), "row")

                    End If
                Next
            End If

            If googleUpdateRequired(parms) Then
                d.RemoveParameters()
                d.AddParameter("@CalendarKey", lOldCalendarKey)
                ' The old series is queued once for sync, without the @Action "D" that the plain
                ' path sends.
                d.ExecNonQuery("sptSyncCalendarInsert")
            End If

            ' This path finishes through setResponse rather than setEndTime.
            Return setResponse()

        Else
            ' Cancellation mail is sent before the delete procedure runs. sendEmail reads the
            ' attendees and attachments by the CalendarKey of parms event. noEmail, which cleanup
            ' callers set, suppresses it.
            If Not u.OverrideBlank(parms("noEmail"), False) Then Me.sendEmail(parms("event"), True)
            If googleUpdateRequired(parms) Then
                d.RemoveParameters()
                d.AddParameter("@CalendarKey", lCalendarKey)
                d.AddParameter("@Action", "D")
                d.ExecNonQuery("sptSyncCalendarInsert")
            End If


            ' Recalculation is flagged before the row is deleted.
            setRecalcRequired(lCalendarKey)


            ' deleteRecurring selects sptCalendarDeleteOccurence instead of sptCalendarDelete;
            ' both receive the same three parameters.
            If deleteRecurring Then
                d.RemoveParameters()
                d.AddParameter("@CalendarKey", lCalendarKey)
                d.AddParameter("@UserKey", userKey)
                d.AddParameter("@Application", u.DBValue(u.OverrideBlank(parms("application"))))
                d.ExecNonQuery("sptCalendarDeleteOccurence")

            Else
                d.RemoveParameters()
                d.AddParameter("@CalendarKey", lCalendarKey)
                d.AddParameter("@UserKey", userKey)
                d.AddParameter("@Application", u.DBValue(u.OverrideBlank(parms("application"))))
                d.ExecNonQuery("sptCalendarDelete")

            End If

            ' The outcome depends on the delete procedure's return value. A return of -1 reports
            ' "could not be deleted", other negative values return without a message, and zero or
            ' above counts as success. Success deletes the attachments, sends a deleted
            ' hard-refresh message, and logs "Event Deleted" when event data came with the
            ' request.
            If d.ErrorCount = 0 Then
                If d.ReturnValue < 0 Then
                    If d.ReturnValue = -1 Then
                        appendError("This value could not be deleted", "-3")
                    End If
                Else
                    ' This local Functions instance hides the class-level f inside this block.
                    Dim f As New Functions
                    f.DeleteAttachments("Calendar", lCalendarKey, companyKey, userKey)
                    updatedRTN(lCalendarKey, False, True, True)

                    If Not [event] Is Nothing Then f.LogEvent(userKey, "Calendar", lCalendarKey, "Event Deleted", [event]("ProjectKey"), "Event " & [event]("Subject") & " was deleted", [event]("Subject"), "", 0)


                End If
            End If


            Me.setEndTime()

            Return response

        End If

    End Function

    ''' <summary>
    ''' Mails the event either to an explicit list of user keys (the UserKey of each sendToList
    ''' entry) or to attendees chosen by sendEmail's NoticeSent rules. sendToAll widens the attendee
    ''' path to everyone except organizers and groups. reloadAttendees returns the attendee table
    ''' after sendEmail has updated NoticeSent.
    ''' </summary>
    Function sendNotifications(request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim newCalendarEvent As Boolean = u.OverrideBlank(parms("newCalendarEvent"), False)

        If Not parms("sendToList") Is Nothing Then
            Dim sendToList As Array = parms("sendToList")
            ' sendTo gets one slot per entry, so two entries fill indices 0 and 1. Keys that are
            ' not numeric are dropped later inside sendEmail.
            Dim sendTo(sendToList.Length - 1) As String
            For i As Integer = 0 To sendToList.Length - 1
                sendTo(i) = sendToList(i)("UserKey")
            Next
            Me.sendEmail(parms("event"), False, u.OverrideBlank(parms("sendToAll"), False), sendTo, newCalendarEvent)
        Else
            Me.sendEmail(parms("event"), False, u.OverrideBlank(parms("sendToAll"), False), , newCalendarEvent)

        End If

        If u.OverrideBlank(parms("reloadAttendees"), False) Then
            Me.addTable(Me.getEventAttendees(u.OverrideBlank(parms("event")("CalendarKey"), 0)), "attendees")

        End If

        Me.setEndTime()

        Return response

    End Function


    ''' <summary>
    ''' Records one attendee's response (status and comments) and notifies the organizer. A caller
    ''' may answer for another user only if f.MayUpdateAttendee allows it. With sendEmail False, the
    ''' mail content is returned as emailData instead of being sent. SyncManager.processSync runs
    ''' after the response timing has been closed by setEndTime.
    ''' </summary>
    Function updateAttendance(request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim [event] As ASObject = parms("event")

        Dim lCalendarKey As Long = u.OverrideBlank([event]("CalendarKey"), 0)
        Dim status As Short = u.OverrideBlank(parms("status"), 0)
        Dim comments As String = u.OverrideBlank(parms("comments"))

        Dim targetUserKey As Long = u.OverrideBlank(parms("attendeeUserKey"), userKey)

        'Are we authorized to update this approval status of this attendee?
        If targetUserKey <> userKey Then
            If Not f.MayUpdateAttendee(companyKey, userKey, targetUserKey) Then Return setResponseAccessDenied()
        End If

        d.RemoveParameters()
        d.AddParameter("@CalendarKey", lCalendarKey)
        d.AddParameter("@UserKey", targetUserKey)
        d.AddParameter("@Comments", comments)
        d.AddParameter("@Status", status)
        d.ExecNonQuery("sptCalendarUpdateAttendeeStatus")

        If googleUpdateRequired(parms) Then
            d.RemoveParameters()
            d.AddParameter("@CalendarKey", lCalendarKey)
            d.ExecNonQuery("sptSyncCalendarInsert")

            d.RemoveParameters()
            d.AddParameter("@CalendarKey", lCalendarKey)
            d.AddParameter("@EntityKey", targetUserKey)
            d.AddParameter("@Entity", "Attendee")
            ' The synced status comes from the event object's AttendeeStatus, not from the status
            ' parameter saved above.
            d.AddParameter("@Status", [event]("AttendeeStatus"))
            d.AddParameter("@AttendanceUpdate", 1)
            d.ExecNonQuery("sptSyncCalendarAttendeeInsert")
        End If

        If u.OverrideBlank(parms("sendEmail"), True) Then
            Me.sendAttendanceEmail([event], status, comments)
        Else
            ' emailData holds the same three values that sendAttendanceEmail would receive.
            Dim data As New ASObject

            data("eventDetail") = [event]
            data("status") = status
            data("comments") = comments
            Me.data("emailData") = data
        End If

        Me.setEndTime()

        'Must run GoogleCalendarSync here to update the attendee's additional calendars
        'so that status changes show on the other attendees calendars. Works for accept/tenitve
        'but not decline.
        Dim syncManager As New GALTEVIO.Framework.Sync.SyncManager
        syncManager.processSync(New RemoteObjectRequest(companyKey, userKey))

        Return response

    End Function

    ''' <summary>
    ''' Moves an activity to a new date and new times for the requesting user, then returns the
    ''' first table of sptActivityGetDetail for that activity.
    ''' </summary>
    Function updateActivity(ByVal request As ASObject) As ASObject
        If Not Me.initRequest(request, True) Then Return response

        d.RemoveParameters()
        d.AddParameter("@ActivityKey", u.OverrideBlank(parms("activityKey"), 0))
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@ActivityDate", u.DBDateValue(parms("activityDate")))
        d.AddParameter("@StartTime", u.DBDateValue(parms("startTime")))
        d.AddParameter("@EndTime", u.DBDateValue(parms("endTime")))
        d.ExecNonQuery("spCalendarManagerUpdateActivity")

        'Now return the details of the single edited event so that it can be updated on the calendar code...
        d.RemoveParameters()
        d.AddParameter("@ActivityKey", u.OverrideBlank(parms("activityKey"), 0))
        Dim ds As DataSet = d.ExecuteDataset("sptActivityGetDetail")
        Dim dt As DataTable = ds.Tables(0)
        Me.addTable(dt)

        Me.setEndTime()

        Return response

    End Function

    ''' <summary>
    ''' Saves a time entry addressed by its GUID, optionally as a copy or marked verified. A
    ''' negative return value adds error -4, yet the entry's current state is still read and
    ''' returned.
    ''' </summary>
    Function updateTime(ByVal request As ASObject) As ASObject
        If Not Me.initRequest(request, True) Then Return response

        Dim timeKey As Guid = u.cGUID(u.OverrideBlank(parms("timeKey")))

        d.RemoveParameters()
        d.AddParameter("@TimeKey", SqlDbType.UniqueIdentifier, timeKey)
        d.AddParameter("@WorkDate", u.DBDateValue(parms("workDate"), True))
        d.AddParameter("@StartTime", u.DBDateValue(parms("startTime")))
        d.AddParameter("@EndTime", u.DBDateValue(parms("endTime")))
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@SetVerified", u.DBBoolValue(u.OverrideBlank(parms("setVerified"), False)))
        d.AddParameter("@Copy", u.DBBoolValue(u.OverrideBlank(parms("copy"), False)))
        d.ExecNonQuery("spCalendarManagerUpdateTime")

        If d.ReturnValue < 0 Then
            Me.appendError("A submitted or approved timesheet already exists for this date and your time sheet options don't allow overlapping.", "-4")

        End If

        'Now return the details of the single edited event so that it can be updated on the calendar code...
        d.RemoveParameters()
        d.AddParameter("@TimeKey", SqlDbType.UniqueIdentifier, timeKey)
        Dim ds As DataSet = d.ExecuteDataset("spCalendarManagerGetTime")
        Dim dt As DataTable = ds.Tables(0)
        Me.addTable(dt)

        Return setResponse()

    End Function

    ''' <summary>
    ''' Sets a user's default calendar folder. Only keys above 0 are handled. The user (parms
    ''' userKey, or the caller) must belong to the session company, directly or through
    ''' OwnerCompanyKey, and the folder must belong to that company; otherwise access is denied
    ''' before anything is written. The chosen folder is then also marked for inclusion in sync.
    ''' </summary>
    Public Function updateDefaultCalendar(request As ASObject) As ASObject
        If Not Me.initRequest(request, True) Then Return response

        If u.OverrideBlank(parms("CMFolderKey"), 0) > 0 Then

            Dim lUserKey As Long = u.OverrideBlank(parms("userKey"), userKey)

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@UserKey", lUserKey)
            d.AddParameter("@CMFolderKey", CLng(u.SQLKey(parms("CMFolderKey"))))
            ' Example: user 40 with OwnerCompanyKey 5 and folder 12 in company 5, with session
            ' company 5, gives count 1. If folder 12 is in company 6, the count is 0 and access is
            ' denied.
            Dim lFolderCount As Long = u.OverrideNull(d.ExecScalar(CommandType.Text, "SELECT COUNT(*) FROM tUser u (nolock) INNER JOIN tCMFolder f (nolock) ON f.CMFolderKey = @CMFolderKey AND f.CompanyKey = @CompanyKey WHERE u.UserKey = @UserKey AND ISNULL(u.OwnerCompanyKey, u.CompanyKey) = @CompanyKey"), 0)
            If lFolderCount = 0 Then Return setResponseAccessDenied()

            d.RemoveParameters()
            d.AddParameter("@UserKey", lUserKey)
            d.AddParameter("@CMFolderKey", CLng(u.SQLKey(parms("CMFolderKey"))))
            d.ExecNonQuery(CommandType.Text, "UPDATE tUser SET DefaultCMFolderKey = @CMFolderKey WHERE UserKey = @UserKey", True)

            d.RemoveParameters()
            d.AddParameter("@CMFolderKey", parms("CMFolderKey"))
            d.AddParameter("@UserKey", u.OverrideBlank(parms("userKey"), userKey))
            d.AddParameter("@IncludeInSync", 1)
            d.ExecNonQuery("sptCMFolderIncludeInSyncUpdate")

        End If

        Me.setEndTime()

        Return response

    End Function

    ''' <summary>
    ''' Returns users of the selected distribution groups who are not already on the event. Only
    ''' Organizer and Attendee keys from currentList are excluded, and each must parse as Long.
    ''' [{Organizer,5},{Resource,9},{Attendee,"x"}] gives the exclusion list "5". If no group key
    ''' parses, no table is returned.
    ''' </summary>
    Function getDistributionGroupUsers(ByVal request As ASObject) As ASObject
        If Not Me.initRequest(request, True) Then Return response

        Dim currentList As String = ""
        Dim attendees As Array = parms("currentList")
        If Not attendees Is Nothing Then
            If attendees.Length > 0 Then
                Dim attendeeList As New ArrayList
                Dim entity As String
                For i As Integer = 0 To attendees.Length - 1
                    entity = u.OverrideBlank(attendees(i)("Entity"))
                    If entity = "Organizer" Or entity = "Attendee" Then
                        Dim entityKey As Long
                        If Long.TryParse(u.OverrideBlank(attendees(i)("EntityKey")), entityKey) Then attendeeList.Add(entityKey.ToString)
                    End If
                Next
                ' ToArray(GetType(String)) yields an Array that VB converts to String() here; Join
                ' then produces a list such as "5,7".
                Dim theArray As String() = attendeeList.ToArray(GetType(String))
                currentList = Join(theArray, ",")
            End If
        End If

        Dim selectedGroups As Array = parms("selectedGroups")
        If Not selectedGroups Is Nothing Then
            If selectedGroups.Length > 0 Then
                Dim groupList As New ArrayList
                For i As Integer = 0 To selectedGroups.Length - 1
                    Dim groupKey As Long
                    If Long.TryParse(u.OverrideBlank(selectedGroups(i)("DistributionGroupKey")), groupKey) Then groupList.Add(groupKey.ToString)
                Next
                Dim theArray As String() = groupList.ToArray(GetType(String))
                Dim groupkeys As String = Join(theArray, ",")
                If groupkeys.Length > 0 Then

                    ' DISTINCT keeps a user who belongs to several selected groups from appearing
                    ' more than once.
                    Dim sSQL As String = "SELECT DISTINCT u.UserKey, u.UserName, u.Phone1, u.Email"
                    sSQL += " FROM tDistributionGroupUser dgu (nolock)"
                    sSQL += " INNER JOIN tDistributionGroup dg (nolock) ON dgu.DistributionGroupKey = dg.DistributionGroupKey"
                    sSQL += " INNER JOIN vUserName u (nolock) ON dgu.UserKey = u.UserKey"
                    sSQL += " WHERE dgu.DistributionGroupKey IN (" & groupkeys & ")"
                    If currentList.Length > 0 Then sSQL += " AND u.UserKey NOT IN (" & currentList & ")"
                    sSQL += " ORDER BY u.UserName"

                    d.RemoveParameters()
                    Me.addTable(d.ExecuteDataTable(CommandType.Text, sSQL))
                End If

            End If
        End If

        setEndTime()

        Return response

    End Function

    ''' <summary>
    ''' Checks the event's attendees and resources for overlapping events and reports any as a
    ''' single warning through appendWarning; nothing is saved.
    ''' </summary>
    Function checkForConflicts(request As ASObject) As ASObject
        If Not Me.initRequest(request, True) Then Return response

        Dim eventDetail As ASObject = parms("event")

        getAttendeeConflicts(u.OverrideBlank(eventDetail("CalendarKey"), 0), eventDetail)

        Me.setEndTime()

        Return response

    End Function

    ''' <summary>
    ''' Loads an event by key into an ASObject keyed by column name and mails it with
    ''' meetingCancelled True. When no row is found the detail stays empty, and sendEmail reads its
    ''' CalendarKey as 0.
    ''' </summary>
    Sub sendNotificationsByCalendarKey(ByVal calendarKey As Long)
        Dim eventDetail As New ASObject

        d.RemoveParameters()
        d.AddParameter("@CalendarKey", calendarKey)
        Dim [event] As DataTable = d.ExecuteDataTable("spCalendarManagerGetEvent")
        If d.Populated Then
            For Each column As DataColumn In [event].Columns
                eventDetail(column.ColumnName) = u.OverrideNull([event].Rows(0)(column.ColumnName))
            Next
        End If

        Me.sendEmail(eventDetail, True)
    End Sub

    ''' <summary>
    ''' Mails the event's organizer (OrganizerKey) about the requesting user's response: status 3
    ''' reads declined, 1 not sure, 2 accepted, and any other status adds no sentence. Nothing is
    ''' sent when the organizer has no user row or no valid address.
    ''' </summary>
    Sub sendAttendanceEmail(ByVal eventDetail As ASObject, ByVal status As Short, ByVal comments As String)

        Dim s As New DBSession
        s.Load("user", userKey)
        Dim mail As New SMTP(companyKey, userKey)
        Dim body As String
        Dim contact As String = ""
        Dim subject As String = u.OverrideBlank(eventDetail("Subject"))
        Dim location As String = u.OverrideBlank(eventDetail("Location"))
        Dim description As String = u.OverrideBlank(eventDetail("Description"))
        Dim contactDetail As String = ""
        Dim allDayEvent As Integer = u.OverrideBlank(eventDetail("AllDayEvent"), 0)
        Dim companyName As String = u.OverrideBlank(eventDetail("CompanyName"))
        Dim organizerKey As Long = u.OverrideBlank(eventDetail("OrganizerKey"), 0)

        body = "<body><style>body{FONT: 10pt Verdana, Geneva, Arial, Helvetica, sans-serif}</style>"

        Select Case status
            Case 3
                body += s.UserName & " has declined your meeting invitation. "
                body += "<br>"
            Case 1
                body += s.UserName & " is not sure if they can attend this meeting. "
                body += "<br>"
            Case 2
                body += s.UserName & " has accepted your meeting invitation. "
                body += "<br>"
        End Select
        If u.OverrideBlank(comments).Length > 0 Then
            body += u.ToHTML(comments) & "<br><br>"
        End If

        body += "<b>Meeting Details</b><br>"
        body += "<b>Subject:</b>  " & subject & "<br>"
        If Len(location) > 0 Then body += "<b>Location: </b> " & location & "<br>"
        If Len(description) > 0 Then body += "<b>Description: </b> " & description & "<br>"
        ' [!EVENTTIME!] is a placeholder, replaced below once the time zone and date labels are
        ' known.
        body += "[!EVENTTIME!]"
        ' The contact block appears only when the company name has two or more characters.
        If Len(companyName) > 1 Then
            body += "<b>Contact Information:</b><br>"
            body += "Company: " & companyName & "<BR>"
            If Len(contact) > 0 Then body += "Contact: " & contact & "<BR>"
            If Len(contactDetail) > 0 Then body += contactDetail
        End If
        body += "</body>"

        Dim ci As System.Globalization.CultureInfo = u.ci(s.Culture)

        Dim f As New Functions

        Dim userRow As DataRow = f.GetUserRow(organizerKey)
        If Not userRow Is Nothing Then
            Dim sEmail As String = u.OverrideNull(userRow("Email"))
            If u.ValidateEMail(sEmail) Then
                With mail
                    .From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@calendar-mail.example"))
                    .Recipients.Clear()
                    .AddTo(sEmail)

                    ' The display zone is the event's TimeZoneIndex, else the SystemTimeZoneIndex
                    ' app setting, else 35. Start and end are converted from the event's own zone
                    ' into it.
                    Dim tzIndex As Integer = u.OverrideNull(u.OverrideBlank(eventDetail("TimeZoneIndex")), u.OverrideBlank(u.GetAppSetting("SystemTimeZoneIndex"), 35))
                    Dim localStartTime As DateTime = u.ToLocalTime(u.OverrideBlank(eventDetail("DBEventStart")), tzIndex, u.OverrideBlank(eventDetail("TimeZoneIndex"), tzIndex))
                    Dim localEndTime As DateTime = u.ToLocalTime(u.OverrideBlank(eventDetail("DBEventEnd")), tzIndex, u.OverrideBlank(eventDetail("TimeZoneIndex"), tzIndex))

                    Dim dateStartLabel As String
                    Dim dateEndLabel As String
                    ' All-day events show dates only. Timed events show the full date and time
                    ' followed by the zone name.
                    If allDayEvent = 1 Then
                        dateStartLabel = Format(localStartTime, ci.DateTimeFormat.LongDatePattern)
                        dateEndLabel = Format(localEndTime, ci.DateTimeFormat.LongDatePattern)
                    Else
                        dateStartLabel = Format(localStartTime, ci.DateTimeFormat.FullDateTimePattern) & " " & u.TimeZoneName(tzIndex)
                        dateEndLabel = Format(localEndTime, ci.DateTimeFormat.FullDateTimePattern) & " " & u.TimeZoneName(tzIndex)
                    End If
                    If allDayEvent = 1 Then
                        .SetHTMLBody(Replace(body, "[!EVENTTIME!]", "<b>Date: </b> " & dateStartLabel & " to " & dateEndLabel & "<br>"))
                    Else
                        .SetHTMLBody(Replace(body, "[!EVENTTIME!]", "<b>Start Date/Time: </b> " & dateStartLabel & "<br>" &
                            "<b>End Date/Time: </b> " & dateEndLabel & "<br>"))
                    End If
                    .Subject = "Calendar Event Update: " & subject & " " & dateStartLabel 'Add calendar time to make the subject unique
                    .SendMail()

                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the key of the event with the given UID, or 0 when none is found.
    ''' </summary>
    Overloads Function getCalendarKeyByUID(UID As String) As Long
        d.RemoveParameters()
        d.AddParameter("@UID", UID)
        Dim row As DataRow = d.ExecuteDataRow("sptCalendarGetByUID")
        If d.Populated Then
            Return u.OverrideNull(row("CalendarKey"), 0)
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Returns every event sharing a UID and parent key, optionally limited to a folder (default
    ''' -1). The date range is sent only when neither date equals Date's default value; if either is
    ''' missing, neither is sent. Returns Nothing when no rows come back.
    ''' </summary>
    Overloads Function getCalendarKeysByUIDAndParentKey(UID As String, parentKey As Long, Optional CMFolderKey As Long = -1, Optional startDate As Date = Nothing, Optional endDate As Date = Nothing) As DataView
        d.RemoveParameters()
        d.AddParameter("@UID", UID)
        d.AddParameter("@ParentKey", parentKey)
        d.AddParameter("@CMFolderKey", u.DBValue(CMFolderKey, -1))
        If Not startDate = Nothing And Not endDate = Nothing Then
            d.AddParameter("@StartDate", u.DBDateValue(startDate))
            d.AddParameter("@EndDate", u.DBDateValue(endDate))
        End If
        Dim dv As DataView = d.ExecuteDataView("sptCalendarGetByUID")
        If d.Populated Then
            Return dv
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Activity counterpart of getCalendarKeyByUID, returning 0 when nothing matches.
    ''' </summary>
    Overloads Function getActivityKeyByUID(UID As String) As Long
        d.RemoveParameters()
        d.AddParameter("@UID", UID)
        Dim row As DataRow = d.ExecuteDataRow("sptActivityGetByUID")
        If d.Populated Then
            Return u.OverrideNull(row("ActivityKey"), 0)
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Returns the row of a recurring parent's exception whose OriginalStart matches, or Nothing.
    ''' </summary>
    Overloads Function getCalendarByParentOriginalStart(parentKey As Long, originalStart As DateTime) As DataRow
        d.RemoveParameters()
        d.AddParameter("@ParentKey", parentKey)
        d.AddParameter("@OriginalStart", u.DBDateValue(originalStart))
        Dim row As DataRow = d.ExecuteDataRow("spCalendarManagerGetEventByParentOriginalStart")
        If d.Populated Then
            Return row
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' True when the application name, compared in lower case, is one of the listed names or starts
    ''' with "wjapp_". "WJApp_Mobile" and "ICSImport" give True; a blank name gives False. Callers
    ''' use it to decide whether to queue Google calendar sync.
    ''' </summary>
    Private Function googleUpdateRequired(parms As ASObject) As Boolean
        If u.OverrideBlank(parms("application")).ToString.ToLower = "wmjcalendarmanager" Or
            u.OverrideBlank(parms("application")).ToString.ToLower = "wjmobile-calendar.aspx.vb" Or
            u.OverrideBlank(parms("application")).ToString.ToLower = "wmjcalendarmanager-cleanupoldmodified" Or
            u.OverrideBlank(parms("application")).ToString.ToLower = "icsimport" Or
            u.OverrideBlank(parms("application")).ToString.ToLower = "wjapp" Or
            u.OverrideBlank(parms("application")).ToString.ToLower.StartsWith("wjapp_") Then

            Return True
        End If

        Return False


    End Function

    ''' <summary>
    ''' Attendee rows of one event within the session company; shared by getEvent, updateEvent,
    ''' getAttendees and sendNotifications.
    ''' </summary>
    Private Function getEventAttendees(ByVal calendarKey As Long) As DataTable
        'Get All the Attendee Data
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@CalendarKey", calendarKey)
        Return d.ExecuteDataTable("spCalendarManagerGetEventAttendees")
    End Function

    ''' <summary>
    ''' A Nothing array counts as valid, so saves without attendee data skip the check. Otherwise at
    ''' least one Organizer with a key above 0 is required, and an empty array fails.
    ''' </summary>
    Private Function validateOrganizer(attendees As Array) As Boolean
        'Must have an organizer...
        If attendees Is Nothing Then Return True
        For z As Integer = 0 To attendees.Length - 1
            If attendees(z)("Entity") = "Organizer" And attendees(z)("EntityKey") > 0 Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Writes the attendee list in four passes (organizers, groups, attendees, resources), removes
    ''' stored rows of each entity type whose keys are not in the lists, then sets NoticeSent per
    ''' person. When attendees is Nothing it exits before writing or removing anything, so the
    ''' stored attendees stay as they were.
    ''' </summary>
    Private Sub updateAttendees(ByVal calendarKey As Long, ByVal attendees As Array, ByVal eventDirty As Boolean)

        Dim attendeeString As String
        Dim resourceString As String
        Dim groupString As String
        Dim sentAttendeeString As String
        Dim notSentAttendeeString As String
        Dim clearNoticeSentSQL As String = ""
        'Cleanup attendees...delete those not in attendees record...
        attendeeString = "0"
        ' The key lists start with "0", so the IN-lists sent to cleanup and to the NoticeSent
        ' updates are never empty, even for an event with no entries of that type.
        resourceString = "0"
        groupString = "0"
        clearNoticeSentSQL = ""
        ' The sent and not-sent lists start as "0," and each key adds "key,", so both always end
        ' with a comma that is trimmed later.
        sentAttendeeString = "0,"
        notSentAttendeeString = "0,"

        If attendees Is Nothing Then Exit Sub

        Dim i As Short
        Dim attendeeType As String
        Dim attendeeKey As Long
        Dim status As Short
        Dim DisplaySent As Integer

        'Now do the ORGANIZERs...
        For i = 0 To attendees.Length - 1
            attendeeType = attendees(i)("Entity")
            attendeeKey = attendees(i)("EntityKey")
            status = attendees(i)("Status")
            DisplaySent = u.OverrideBlank(attendees(i)("DisplaySent"), 0)
            If attendeeType = "Organizer" Then

                ' Organizer keys also go into attendeeString, so the Attendee cleanup keeps a user
                ' listed as organizer. Organizer 5 with attendees 7 and 9 gives "0,5,7,9". An
                ' organizer joins the sent list when DisplaySent is 1, and is never added to the
                ' not-sent list.
                attendeeString = attendeeString & "," & attendeeKey
                If DisplaySent = 1 Then sentAttendeeString = sentAttendeeString & attendeeKey & ","

                d.RemoveParameters()
                d.AddParameter("@CalendarKey", calendarKey)
                d.AddParameter("@EntityKey", attendeeKey)
                d.AddParameter("@Entity", attendeeType)
                d.AddParameter("@Status", status)

                d.ExecNonQuery("sptCalendarAttendeeInsert")

            End If

        Next

        'Now do the GROUP's...
        For i = 0 To attendees.Length - 1
            attendeeType = attendees(i)("Entity")
            attendeeKey = attendees(i)("EntityKey")
            status = attendees(i)("Status")
            If attendeeType = "Group" Then
                groupString = groupString & "," & attendeeKey

                d.RemoveParameters()
                d.AddParameter("@CalendarKey", calendarKey)
                d.AddParameter("@EntityKey", attendeeKey)
                d.AddParameter("@Entity", attendeeType)
                d.AddParameter("@Status", status)

                d.ExecNonQuery("sptCalendarAttendeeInsert")

            End If

        Next

        'Now do the USERs...
        For i = 0 To attendees.Length - 1
            attendeeType = attendees(i)("Entity")
            attendeeKey = attendees(i)("EntityKey")
            status = attendees(i)("Status")
            DisplaySent = u.OverrideNull(attendees(i)("DisplaySent"), 0)

            If attendeeType = "Attendee" Then
                attendeeString = attendeeString & "," & attendeeKey
                ' Example: attendee 7 with DisplaySent 1 and attendee 9 without it, plus organizer
                ' 5 marked sent, give sent "0,5,7," and not-sent "0,9,".
                If DisplaySent = 1 Then
                    sentAttendeeString = sentAttendeeString & attendeeKey & ","
                Else
                    notSentAttendeeString = notSentAttendeeString & attendeeKey & ","
                End If

                d.RemoveParameters()
                d.AddParameter("@CalendarKey", calendarKey)
                d.AddParameter("@EntityKey", attendeeKey)
                d.AddParameter("@Entity", attendeeType)
                d.AddParameter("@Status", status)

                d.ExecNonQuery("sptCalendarAttendeeInsert")

            End If

        Next

        'Now do the RESOURCEs...
        For i = 0 To attendees.Length - 1
            attendeeType = attendees(i)("Entity")
            attendeeKey = attendees(i)("EntityKey")
            status = attendees(i)("Status")
            If attendeeType = "Resource" Then

                resourceString = resourceString & "," & attendeeKey

                d.RemoveParameters()
                d.AddParameter("@CalendarKey", calendarKey)
                d.AddParameter("@EntityKey", attendeeKey)
                d.AddParameter("@Entity", attendeeType)
                d.AddParameter("@Status", status)

                d.ExecNonQuery("sptCalendarAttendeeInsert")

            End If

        Next
        'remove extra groups
        d.RemoveParameters()
        ' Cleanup runs only after all inserts. Each call passes one entity type and the full list
        ' of keys kept for it, as a VarChar of up to 8000 characters.
        d.AddParameter("@CalendarKey", calendarKey)
        d.AddParameter("@Entity", "Group")
        d.AddParameter("@EntityKeys", SqlDbType.VarChar, 8000, groupString)

        d.ExecNonQuery("sptCalendarAttendeeInsertCleanup")

        'remove extra attendees
        d.RemoveParameters()
        d.AddParameter("@CalendarKey", calendarKey)
        d.AddParameter("@Entity", "Attendee")
        d.AddParameter("@EntityKeys", SqlDbType.VarChar, 8000, attendeeString)

        d.ExecNonQuery("sptCalendarAttendeeInsertCleanup")

        'remove extra resources
        d.RemoveParameters()
        d.AddParameter("@CalendarKey", calendarKey)
        d.AddParameter("@Entity", "Resource")
        d.AddParameter("@EntityKeys", SqlDbType.VarChar, 8000, resourceString)

        d.ExecNonQuery("sptCalendarAttendeeInsertCleanup")

        d.RemoveParameters()

        'Changing the sentAttendeeString variable to entity attendees (attendee and organizer)
        'now that we need to show ALL on list because of sequence of events on whether an attendee
        'can block time when on pcp...  because in some cases an attendee will not be sent an email notice
        sentAttendeeString = sentAttendeeString.Substring(0, sentAttendeeString.Length - 1)

        ' Dropping the last character removes the trailing comma, so "0,5,7," becomes "0,5,7".
        ' Both lists always end with a comma, so no digit is cut.
        notSentAttendeeString = notSentAttendeeString.Substring(0, notSentAttendeeString.Length - 1)

        'MARK NOTICE SENT...  TO PREVENT EMAILING MULTIPLE TIMES
        clearNoticeSentSQL = "Update tCalendarAttendee Set NoticeSent = 1 Where CalendarKey = " & calendarKey & " and Entity in ('Attendee','Organizer') and EntityKey in (" & sentAttendeeString & ")"
        ' Listed users are marked as notified and the rest are reset to NULL. sendEmail's default
        ' filter later mails only rows whose NoticeSent is 0 or NULL, so DisplaySent 1 keeps a
        ' person from being invited again.
        d.ExecNonQuery(CommandType.Text, clearNoticeSentSQL, True)

        clearNoticeSentSQL = "Update tCalendarAttendee Set NoticeSent = NULL Where CalendarKey = " & calendarKey & " and Entity in ('Attendee','Organizer') and EntityKey in (" & notSentAttendeeString & ")"
        d.ExecNonQuery(CommandType.Text, clearNoticeSentSQL, True)

    End Sub

    ''' <summary>
    ''' Applies link edits from parms links: all insertedItems first, then all deletedItems, each
    ''' through sptCalendarLinkUpdate with the action word "insert" or "delete". A missing links
    ''' object or missing list does nothing.
    ''' </summary>
    Private Sub updateLinks(ByVal calendarKey As Long)

        Dim links As ASObject = parms("links")
        If links Is Nothing Then Exit Sub

        'Carry out insert for each, then deletes for each
        Dim i As Long
        Dim data As ASObject
        Dim inserts As Array = links("insertedItems")
        If Not inserts Is Nothing Then
            For i = 0 To inserts.Length - 1
                data = inserts(i)

                d.RemoveParameters()
                d.AddParameter("@CalendarKey", calendarKey)
                d.AddParameter("@Entity", data("Entity"))
                d.AddParameter("@EntityKey", data("EntityKey"))
                d.AddParameter("@Action", "insert")
                d.ExecNonQuery("sptCalendarLinkUpdate")
            Next
        End If

        'now the deletes...
        Dim deletes As Array = links("deletedItems")
        If Not deletes Is Nothing Then
            For i = 0 To deletes.Length - 1
                data = deletes(i)

                d.RemoveParameters()
                d.AddParameter("@CalendarKey", calendarKey)
                d.AddParameter("@Entity", data("Entity"))
                d.AddParameter("@EntityKey", data("EntityKey"))
                d.AddParameter("@Action", "delete")
                d.ExecNonQuery("sptCalendarLinkUpdate")
            Next

        End If

    End Sub

    ''' <summary>
    ''' Builds a download URL for an attachment, chosen by the company's WebDAV server type; a key
    ''' of 0 or below gives "". HttpContext.Current.Server is read, so it must run inside an ASP.NET
    ''' request.
    ''' </summary>
    Private Function getAttachmentString(key As Long) As String
        Dim attachment As String = ""
        Dim lKey As Long = u.OverrideBlank(key)
        If lKey > 0 Then

            Dim filePath As String = ""
            Dim filename As String = ""
            Dim fileID As String = ""
            Dim options As WebDAVServerOptions = f.GetWebDAVServerOptions(companyKey)

            d.RemoveParameters()
            d.AddParameter("@AttachmentKey", lKey)
            Dim attach As DataRow = d.ExecuteDataRow("sptAttachmentGet")
            If Not attach Is Nothing Then
                filePath = u.OverrideNull(attach("Path"))
                filename = u.OverrideNull(attach("FileName"))
                fileID = u.OverrideNull(attach("FileID"))
            End If

            Dim serverTgt As System.Web.HttpServerUtility = System.Web.HttpContext.Current.Server

            Select Case options.type
                Case WebDAV.ServerType.INVALID_SERVER, WebDAV.ServerType.MAC
                    ' Uri.EscapeDataString also turns "/" into %2F; putting "/" back keeps the
                    ' folder structure, so "docs/a b.pdf" becomes "docs/a%20b.pdf".
                    attachment = u.EndsWith(options.serverURL, "/") & "attachments/" & Uri.EscapeDataString(u.EndsWith(filePath, "/") & filename).Replace("%2F", "/") & "?a=" & u.Encrypt("0|" & companyKey.ToString, True)
                Case WebDAV.ServerType.BOX_NET
                    Dim box As New BoxWebDav(userKey, companyKey, serverTgt, options)
                    attachment = box.getDownloadLink(fileID)
                Case WebDAV.ServerType.DROPBOX
                    attachment = DropBoxWebDAV.downloadURL("attachments/" & serverTgt.UrlEncode(u.EndsWith(filePath, "/") & filename), options)
                ' Server types of 100 or more take the Amazon branch along with AMAZON itself. A
                ' type matching no case leaves the result "".
                Case WebDAV.ServerType.AMAZON, Is >= 100
                    Dim amazonDAV As AmazonWebDAV = AmazonWebDAV.getAmazonWD(userKey, companyKey, serverTgt, options)
                    attachment = amazonDAV.getDownloadLink("attachments/" & u.EndsWith(filePath, "/") & filename)
            End Select
        End If

        Return attachment
    End Function

    ''' <summary>
    ''' Sends meeting mail, one message per recipient, each with its own time-zone labels, view link
    ''' and ICS attachment. The HTML body is built once with the placeholders [!EVENTTIME!] and
    ''' [!ApproveLink!], which are filled per recipient. Recipients are either the event's attendees
    ''' filtered by NoticeSent or an explicit list of user keys. Afterwards every non-organizer,
    ''' non-group attendee row is marked NoticeSent = 1; any exception skips the rest, including
    ''' that update, and becomes an error.
    ''' </summary>
    Public Sub sendEmail(ByVal eventDetail As ASObject, Optional ByVal meetingCancelled As Boolean = False, Optional ByVal sendToAll As Boolean = False, Optional ByVal sendToList As String() = Nothing, Optional newCalendarEvent As Boolean = False)
        Try

            Dim f As New Functions
            Dim body As String
            Dim lEventCalendarKey As Long = u.OverrideBlank(eventDetail("CalendarKey"), 0)
            Dim allDayEvent As Boolean = u.OverrideBlank(eventDetail("AllDayEvent"), 0) = 1

            'Determine notification data...
            Dim notificationsToStaffOnly As Boolean = u.OverrideBlank(f.GetPreference(companyKey, "CalendarNotificationsToStaffOnly"), 0) = 1
            ' Meeting links carry a login token only when RequireLoginToAcceptMeeting is 0; a
            ' missing preference counts as 1.
            Dim requireLoginToAcceptMeeting As Boolean = u.OverrideBlank(f.GetPreference(companyKey, "RequireLoginToAcceptMeeting"), 1) <> 0

            body = "<body><style>body{FONT: 10pt Verdana, Geneva, Arial, Helvetica, sans-serif}</style>"
            If meetingCancelled Then
                body += "The following meeting has been cancelled. "
                body += "<br><br>"
            Else
                If newCalendarEvent Then
                    body += "You have been invited to the following meeting. "
                    body += "<br><br>"
                Else
                    body += "The following meeting has been updated. "
                    body += "<br><br>"
                End If
            End If

            'Load up the company and contact data...
            d.RemoveParameters()
            d.AddParameter("@CMFolderKey", u.OverrideBlank(eventDetail("ActualFolderKey"), 0))
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@FolderOnly", 1)
            Dim folderRow As DataRow = d.ExecuteDataRow("sptCMFolderGet")
            If d.Populated Then
                ' The public-calendar line appears only when the event's folder has no owning user
                ' (UserKey 0).
                If u.OverrideNull(folderRow("UserKey"), 0) = 0 Then body += "<b>Public calendar:</b> " & u.OverrideNull(folderRow("FolderName")) & "<br>"
            End If

            body += "<b>Subject:</b> " & u.OverrideBlank(eventDetail("Subject")) & "<br>"
            If Len(u.OverrideBlank(eventDetail("Location"))) > 0 Then body += "<b>Location: </b> " & eventDetail("Location") & "<br>"
            If Len(u.OverrideBlank(eventDetail("Description"))) > 0 Then body += "<b>Description: </b> " & eventDetail("Description") & "<br>"

            If u.OverrideBlank(eventDetail("ProjectKey"), 0) > 0 Then
                Dim prjData As DataRow = f.GetProjectRow(eventDetail("ProjectKey"))
                If Not prjData Is Nothing Then body += "<b>Project:</b> " & u.OverrideNull(prjData("ProjectNumber")) & " - " & u.OverrideNull(prjData("ProjectName")) & "<br>"

            End If
            body += "[!EVENTTIME!]"
            ' Cancellations omit the "All Day Event" line.
            If Not meetingCancelled Then
                If allDayEvent Then
                    body += "All Day Event"
                    body += "<br>"
                End If
            End If

            If u.OverrideBlank(eventDetail("ContactUserKey"), 0) > 0 Then
                'Contact
                Dim contactData As DataRow = f.GetUserRow(eventDetail("ContactUserKey"))
                If Not contactData Is Nothing Then
                    body += "<b>Contact Information:</b><br>"
                    body += "Company: " & u.OverrideNull(contactData("CompanyName")) & "<BR>"
                    body += "Contact Name: " & u.OverrideNull(contactData("UserName")) & "<BR>"
                    Dim detail As String = "Phone: " & u.OverrideNull(contactData("Phone")) & "<br>"
                    Dim sEmail As String = u.OverrideNull(contactData("Email"))
                    If sEmail.Length > 0 Then
                        detail += "Email: <a class='ul' href='mailto:" & sEmail & "'>" & sEmail & "</a><br>"
                    End If
                    detail += FormatAddress(contactData)

                    If detail.Length > 0 Then
                        body += detail
                    End If
                End If
            End If

            'Add Link to events...
            d.RemoveParameters()
            d.AddParameter("@AssociatedEntity", "Calendar")
            d.AddParameter("@EntityKey", lEventCalendarKey)
            Dim attachList As DataTable = d.ExecuteDataTable("sptAttachmentGetEntityList")
            ' Each attachment becomes a link built by getAttachmentString, so the URL form depends
            ' on the company's WebDAV server type.
            If attachList.Rows.Count > 0 Then
                body += "<br><b>Attachments: </b><br>"
                For Each attachment As DataRow In attachList.Rows
                    Dim aKey As String = "<a href='" & getAttachmentString(attachment("AttachmentKey")) & "'>"
                    body += aKey & attachment("FileName") & "</a>" & "<br>"
                Next
            End If

            Dim attendees As DataView
            ' Attendee path: the body lists every attendee row except organizers, then resources
            ' when there are any. The approve-link placeholder is left out of cancellations.
            If sendToList Is Nothing Then
                'Attendees
                d.RemoveParameters()
                d.AddParameter("@CalendarKey", lEventCalendarKey)
                attendees = d.ExecuteDataView("sptCalendarGetAttendees")
                attendees.RowFilter = " Entity <> 'Organizer' "
                body += "<br><b>Attendees: </b><br>"
                For Each row As DataRowView In attendees
                    body += u.OverrideNull(row("ContactName")) & "<br>"
                Next
                'Resources
                d.RemoveParameters()
                d.AddParameter("@CalendarKey", lEventCalendarKey)
                Dim resources As DataView = d.ExecuteDataView("sptCalendarGetAttendingResources")
                If resources.Count > 0 Then
                    body += "<br><b>Resources: </b><br>"
                    For Each row As DataRowView In resources
                        body += u.OverrideNull(row("ResourceName")) & "<br>"
                    Next
                End If
                If Not meetingCancelled Then
                    body += "[!ApproveLink!]"
                End If
            Else
                ' Explicit list: keys that do not parse as Long are dropped. The query supplies a
                ' blank Entity and an EntityKey of 0, so its rows have the columns the ICS step
                ' reads. No attendee names are written into the body.
                Dim safeKeys As New List(Of String)
                For Each sendToKey As String In sendToList
                    Dim sendToKeyValue As Long
                    If Long.TryParse(sendToKey, sendToKeyValue) Then safeKeys.Add(sendToKeyValue.ToString)
                Next
                Dim attendeeArray As String = Join(safeKeys.ToArray, ",")
                Dim sSQL As String = "SELECT UserKey, UserName AS ContactName, Email, TimeZoneIndex, '' AS Entity, 0 AS EntityKey FROM vUserName (nolock) WHERE UserKey IN(" & attendeeArray & ")"
                attendees = d.ExecuteDataView(CommandType.Text, sSQL)
                body += "[!ApproveLink!]"
            End If
            body += "<br><br>The attached ICS file can be used to import this event into your calendar software if it supports ICS file types."
            body += "</body>"

            Dim s As New DBSession
            s.Load("user", userKey)
            Dim mail As New SMTP(companyKey, userKey)
            With mail
                .From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@calendar-mail.example"))
                .FromName = u.OverrideBlank(s.UserName, s.SystemEmail("system@calendar-mail.example"))
            End With

            ' Filters apply only on the attendee path. sendToAll selects everyone but Organizer
            ' and Group rows. Cancelled selects only rows already notified (NoticeSent 1),
            ' organizers included when marked. Otherwise it selects non-organizer, non-group rows
            ' not yet notified. notificationsToStaffOnly narrows each case to rows with no
            ' OwnerCompanyKey, or with one plus a UserID and ClientVendorLogin 0.
            If sendToList Is Nothing Then
                If sendToAll Then 'send to attendees, resources, customers/prospects too
                    attendees.RowFilter = " Entity NOT IN ( 'Organizer', 'Group' )"
                    If notificationsToStaffOnly Then attendees.RowFilter += " AND (ISNULL(OwnerCompanyKey, 0) = 0 OR (ISNULL(OwnerCompanyKey, 0) > 0 AND LEN(ISNULL(UserID, '')) > 0 AND ClientVendorLogin = 0)) "
                Else
                    If meetingCancelled Then
                        'send notification to those originally notified of the meeting... 
                        attendees.RowFilter = " Isnull(NoticeSent, 0) = 1 "
                        If notificationsToStaffOnly Then attendees.RowFilter += " AND (ISNULL(OwnerCompanyKey, 0) = 0 OR (ISNULL(OwnerCompanyKey, 0) > 0 AND LEN(ISNULL(UserID, '')) > 0 AND ClientVendorLogin = 0)) "
                    Else
                        'send to those who haven't received notification yet - possibly new invitations/changes that need to be sent...
                        attendees.RowFilter = " Entity NOT IN ( 'Organizer', 'Group' ) AND  Isnull(NoticeSent, 0) = 0"
                        If notificationsToStaffOnly Then attendees.RowFilter += " AND (ISNULL(OwnerCompanyKey, 0) = 0 OR (ISNULL(OwnerCompanyKey, 0) > 0 AND LEN(ISNULL(UserID, '')) > 0 AND ClientVendorLogin = 0)) "
                    End If
                End If
            End If

            'Get Formatted event date and timezone to build the subject 
            Dim ci As System.Globalization.CultureInfo = u.ci(s.Culture)

            Dim localStartTime As Date
            Dim localEndTime As Date
            Dim addr As String
            Dim contactName As String
            Dim dTimeZoneIndex As Integer
            Dim dateStartLabel As String
            Dim dateEndLabel As String
            Dim appLink As String = ""
            Dim linkedBody As String
            appLink = u.AppUrl() & "/default.aspx"
            ' Recipients and attachments are cleared at the start of each pass, before one address
            ' and one ICS file are added.
            For Each row As Object In attendees

                mail.Recipients.Clear()
                mail.DropAttachments()

                addr = u.OverrideNull(row("Email"))
                Dim contactUserKey As Long = u.OverrideNull(row("UserKey"), 0)
                contactName = u.OverrideNull(row("ContactName"))

                ' The display zone is the recipient's TimeZoneIndex, then the event's, then the
                ' SystemTimeZoneIndex setting, then 35. With a null recipient zone and event zone
                ' 12, the labels are in zone 12.
                dTimeZoneIndex = u.OverrideNull(row("TimeZoneIndex"), u.OverrideBlank(eventDetail("TimeZoneIndex"), u.OverrideBlank(u.GetAppSetting("SystemTimeZoneIndex"), 35), ""))
                localStartTime = u.ToLocalTime(u.OverrideBlank(eventDetail("DBEventStart")), dTimeZoneIndex, u.OverrideBlank(eventDetail("TimeZoneIndex"), dTimeZoneIndex, ""))
                localEndTime = u.ToLocalTime(u.OverrideBlank(eventDetail("DBEventEnd")), dTimeZoneIndex, u.OverrideBlank(eventDetail("TimeZoneIndex"), dTimeZoneIndex, ""))

                If allDayEvent Then
                    dateStartLabel = Format(localStartTime, ci.DateTimeFormat.LongDatePattern)
                    dateEndLabel = Format(localEndTime, ci.DateTimeFormat.LongDatePattern)
                Else
                    dateStartLabel = Format(localStartTime, ci.DateTimeFormat.FullDateTimePattern) & " " & u.TimeZoneName(dTimeZoneIndex)
                    dateEndLabel = Format(localEndTime, ci.DateTimeFormat.FullDateTimePattern) & " " & u.TimeZoneName(dTimeZoneIndex)
                End If

                ' Rows with an invalid address get no mail but are still marked NoticeSent by the
                ' update after the loop.
                If u.ValidateEMail(addr) Then

                    With mail
                        .AddTo(addr, contactName)
                        Dim gci As String = ""

                        'Make sure token has pcp on current attendee
                        If requireLoginToAcceptMeeting Then
                            ' The link opens the meeting for this recipient's user key. When login
                            ' is not required, an encrypted auth token for that user is appended.
                            gci = "<br><a href=""" & appLink & "?aid=user.meeting&k=" & lEventCalendarKey & "&io=%7B%22userKey%22%3A" & contactUserKey & "%7D"">Click here to view this meeting.</a>"
                        Else
                            gci = "<br><a href=""" & appLink & "?aid=user.meeting&k=" & lEventCalendarKey & "&io=%7B%22userKey%22%3A" & contactUserKey & "%7D&a=" & u.getEncryptedAuthToken(contactUserKey, companyKey, 5) & """>Click here to view this meeting.</a>"
                        End If

                        linkedBody = Replace(body, "[!ApproveLink!]", gci)

                        If allDayEvent Then
                            .SetHTMLBody(Replace(linkedBody, "[!EVENTTIME!]", "<b>Date: </b> " & dateStartLabel & " to " & dateEndLabel & "<br>"))
                        Else
                            .SetHTMLBody(Replace(linkedBody, "[!EVENTTIME!]", "<b>Start Date/Time: </b> " & dateStartLabel & "<br>" &
                                "<b>End Date/Time: </b> " & dateEndLabel & "<br>"))
                        End If
                        .Subject = "Calendar Event Notification: " & u.OverrideBlank(eventDetail("Subject")) & " " & dateStartLabel 'Add calendar time to make the subject unique
                        Dim ics As New Sync.ICS(d, s.SystemEmail("system@calendar-mail.example"))
                        ' The ICS is built per recipient from its Entity, EntityKey and time zone,
                        ' and is attached only when BuildICS reports a file.
                        ics.BuildICS(lEventCalendarKey, u.OverrideNull(row("Entity")), u.OverrideNull(row("EntityKey")), True, True, dTimeZoneIndex)
                        If ics.FileBuilt Then .AddDataAttachment("Event" & lEventCalendarKey & ".ics", ics.ICSData)
                        .SendMail()
                    End With
                End If
            Next

            'Add note sent...
            Dim sSQLSent As String = "UPDATE tCalendarAttendee SET NoticeSent = 1 WHERE CalendarKey = " & lEventCalendarKey
            ' The update marks every non-organizer, non-group attendee row of the event, not only
            ' the rows mailed in this call. A sendToList mail to one user therefore still marks
            ' all attendees as notified.
            sSQLSent += " AND Entity NOT IN ( 'Organizer', 'Group' ) "
            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, sSQLSent, True)
        Catch ex As Exception
            MyBase.appendError("Unable to send meeting notifications: " & ex.Message, "row")
        End Try

    End Sub

    ''' <summary>
    ''' Builds an HTML address block; it returns "" when Address1 is empty and skips an empty
    ''' Address2 or Address3. Address1 "A", City "C", State "S" and PostalCode "P" give
    ''' "A&lt;br&gt;C, S P".
    ''' </summary>
    Private Function FormatAddress(ByVal row As DataRow) As String
        If u.OverrideNull(row("Address1")).Length = 0 Then Return ""

        Dim addr As Object = u.OverrideNull(row("Address1"))
        If Len(u.OverrideNull(row("Address2"))) > 0 Then addr &= "<br>" & u.OverrideNull(row("Address2"))
        If Len(u.OverrideNull(row("Address3"))) > 0 Then addr &= "<br>" & u.OverrideNull(row("Address3"))
        addr &= "<br>" & u.OverrideNull(row("City")) & ", " & u.OverrideNull(row("State")) & " " & u.OverrideNull(row("PostalCode"))
        Return addr
    End Function

    ''' <summary>
    ''' Lists the organizer's calendars for placing the event, evaluated for the requesting user;
    ''' pull calendars are excluded when allowPullCalendars is False.
    ''' </summary>
    Private Function getOrganizerCalendars(ByVal organizerKey As Long, ByVal calendarKey As Long, Optional allowPullCalendars As Boolean = True) As DataTable
        d.RemoveParameters()
        d.AddParameter("@OrganizerKey", organizerKey)
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@CalendarKey", calendarKey)
        d.AddParameter("@AllowPullCalendars", u.DBBoolValue(allowPullCalendars))
        Return d.ExecuteDataTable("spCalendarManagerGetOrganizerCalendars")
    End Function

    Function getUserCalendars() As DataTable
        d.RemoveParameters()
        d.AddParameter("@UserKey", userKey)
        Return d.ExecuteDataTable("spCalendarManagerGetUserCalendars")
    End Function

    ''' <summary>
    ''' A blank application name stops save, delete and recurrence requests with error -5. The same
    ''' name later drives googleUpdateRequired.
    ''' </summary>
    Private Function validateApplicationParm(application As String) As Boolean
        'Check to see if the application parameter has been set...
        If u.OverrideBlank(application).Length = 0 Then
            appendError("Application parameter is not set", "-5")
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' For a non-recurring event, collects the names of attendees and resources with overlapping
    ''' events and issues one warning; recurring events return at once. Overlap means StartTime &lt;
    ''' end and EndTime &gt; start, so events that only touch do not conflict. For a 10:00 to 11:00
    ''' meeting, 10:30 to 12:00 conflicts but 11:00 to 12:00 does not. The event itself is excluded
    ''' by key.
    ''' </summary>
    Private Sub getAttendeeConflicts(ByVal calendarKey As Long, ByVal eventDetail As ASObject)

        Dim f As New Functions
        Dim dv As DataView
        Dim row As DataRowView
        Dim rowData As DataRow
        Dim attendeeName As String
        Dim userTimeZoneIndex As Long
        Dim cal As Calendar.Calendar
        Dim rowDV As DataView
        Dim contactKey As Long
        Dim resourceName As String
        Dim dv2 As DataView
        Dim dateStart As Date = u.OverrideBlank(eventDetail("DBEventStart"))
        Dim dateEnd As Date = u.OverrideBlank(eventDetail("DBEventEnd"))
        Dim organizerTimeZoneIndex As Long = u.OverrideBlank(eventDetail("TimeZoneIndex"), u.OverrideBlank(u.GetAppSetting("SystemTimeZoneIndex"), 35), "")
        If u.OverrideBlank(eventDetail("Recurring"), 0) = 1 Then Exit Sub 'not programmed to get valid conflict data for future/past recurring meeting instances...the organizer could set up a recurring meeting to work around the conflicts...

        Dim conflict As String
        Dim addrConflictList As String = ""


        'Get Attendees list...
        d.RemoveParameters()
        d.AddParameter("@CalendarKey", calendarKey)
        dv = d.ExecuteDataView("sptCalendarGetAttendees")
        For Each row In dv
            contactKey = u.OverrideNull(row("EntityKey"), 0)
            ' Each attendee row is looked up as a user by EntityKey, and rows with no user row are
            ' skipped.
            rowData = f.GetUserRow(contactKey)
            If Not rowData Is Nothing Then
                attendeeName = u.OverrideNull(rowData("FirstName"), "") & " " & u.OverrideNull(rowData("LastName"), "")
                'Add User Time Zone...
                userTimeZoneIndex = u.OverrideNull(rowData("TimeZoneIndex"), u.GetAppSetting("SystemTimeZoneIndex"))

                ' The user's zone, falling back to SystemTimeZoneIndex, is used both to build
                ' their calendar and to convert the meeting times for the comparison.
                cal = getAttendeeCalendar(contactKey, userTimeZoneIndex, eventDetail)

                If Not cal Is Nothing Then
                    rowDV = cal.moRSEvents.Table.Copy.DefaultView
                    If Not rowDV Is Nothing Then
                        'hit the recordset and build the string
                        conflict = "Key <> " & calendarKey
                        conflict += " And StartTime < '" & u.ToLocalTime(dateEnd, userTimeZoneIndex, organizerTimeZoneIndex)
                        conflict += "' And EndTime > '" & u.ToLocalTime(dateStart, userTimeZoneIndex, organizerTimeZoneIndex) & "' "
                        ' Events shown as free (1) never count as conflicts for users; the
                        ' resource check below has no such condition.
                        conflict += " And ShowTimeAs <> 1 "

                        rowDV.RowFilter = conflict

                        If rowDV.Count > 0 Then
                            If addrConflictList.Length = 0 Then addrConflictList = attendeeName Else addrConflictList += vbCrLf & attendeeName
                        End If
                    End If
                End If

            End If
        Next
        dv.Dispose()

        'Get Resources List...
        d.RemoveParameters()
        d.AddParameter("@CalendarKey", calendarKey)
        d.AddParameter("@Entity", SqlDbType.VarChar, 50, "Resource")
        dv = d.ExecuteDataView("sptCalendarAttendeeGetList")
        For Each row In dv
            contactKey = u.OverrideNull(row("EntityKey"), 0)
            resourceName = u.OverrideNull(row("AttendeeName"), "")

            cal = getResourceCalendar(contactKey, organizerTimeZoneIndex, eventDetail)

            If Not cal Is Nothing Then

                dv2 = cal.moRSEvents.Table.Copy.DefaultView
                If Not dv2 Is Nothing Then
                    'hit the recordset and build the string
                    conflict = "Key <> " & calendarKey
                    ' For resources, the meeting times are converted into the organizer's zone
                    ' with -1 as the source argument, the same way the resource calendar dates are
                    ' built.
                    conflict += " And StartTime < '" & u.ToLocalTime(dateEnd, organizerTimeZoneIndex, -1)
                    conflict += "' And EndTime > '" & u.ToLocalTime(dateStart, organizerTimeZoneIndex, -1) & "' "

                    dv2.RowFilter = conflict

                    If dv2.Count > 0 Then
                        'conflicts exist  - add it to addrConflict list...
                        If addrConflictList.Length = 0 Then addrConflictList = resourceName Else addrConflictList += vbCrLf & resourceName
                    End If
                End If

            End If


        Next

        'Return completed list of attendees that have a conflict...
        If addrConflictList.Length > 0 Then
            ' Names are separated by line breaks under one heading.
            addrConflictList = "Conflicts have been detected for:" & vbCrLf & addrConflictList

            appendWarning(addrConflictList)

        End If
    End Sub

    ''' <summary>
    ''' Builds a Calendar.Calendar of one user's events around the meeting, in that user's zone, for
    ''' the conflict check. Rows not marked IsAttendee and deleted rows are left out. Recurring rows
    ''' are expanded through Calendar.Recurrence, and each occurrence is added separately.
    ''' </summary>
    Private Function getAttendeeCalendar(ByVal lUserKey As Long, ByVal lUserTimeZoneIndex As Long, eventDetail As ASObject) As Calendar.Calendar

        Dim dv As DataView
        Dim row As DataRowView
        Dim isAttendee As Boolean

        Dim sMeetingTime As String
        Dim sApprovalLink As String
        Dim cal As New Calendar.Calendar
        Dim eventTimeZoneIndex As Long
        Dim calendarKey As Integer
        Dim lMonthCol As Integer = 1


        Dim lWeekCol As Integer = 1
        Dim lDayCol As Integer = 1
        Dim dateStart As Date = u.OverrideBlank(eventDetail("DBEventStart"))
        Dim dateEnd As Date = u.OverrideBlank(eventDetail("DBEventEnd"))
        Dim organizerTimeZoneIndex As Long = u.OverrideBlank(eventDetail("TimeZoneIndex"), u.OverrideBlank(u.GetAppSetting("SystemTimeZoneIndex"), 35), "")

        Dim rec As Calendar.Recurrence

        ' StartDate and EndDate are the meeting's dates in the user's zone, passed through
        ' ToShortDateString, so the range covers whole days.
        cal.StartDate = u.ToLocalTime(dateStart, lUserTimeZoneIndex, organizerTimeZoneIndex).ToShortDateString
        cal.EndDate = u.ToLocalTime(dateEnd, lUserTimeZoneIndex, organizerTimeZoneIndex).ToShortDateString

        d.RemoveParameters()
        d.AddParameter("@UserKey", lUserKey)
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@ProjectKey", 0)
        d.AddParameter("@StartDate", dateStart)
        d.AddParameter("@EndDate", dateEnd)
        d.AddParameter("@LoggedUserKey", userKey)

        dv = d.ExecuteDataView("sptCalendarGetEvents")

        rec = New Calendar.Recurrence

        If d.Populated Then

            ' The recurrence helper works on its own copy of the table and in the user's zone.
            rec.mdvEvents = dv.Table.Copy.DefaultView
            rec.mlTimeZoneIndex = lUserTimeZoneIndex

            'Loop through each record to build the rows...
            For Each row In dv

                If u.OverrideNull(row("AllDayEvent"), 0) = 1 Then
                    'For all day events use the original timezone, so
                    'they show on that day in the timezone the event was
                    'set in...
                    eventTimeZoneIndex = u.OverrideNull(row("TimeZoneIndex"), u.OverrideBlank(u.GetAppSetting("SystemTimeZoneIndex"), 35))

                Else
                    eventTimeZoneIndex = lUserTimeZoneIndex

                End If

                isAttendee = u.DBBool(row("IsAttendee"))
                If row("Deleted") = 1 Then isAttendee = False   'Filter out deleted here so that they won't show on anyone's calendar.
                If isAttendee Then

                    'Initialize the values we want to track in this loop...
                    calendarKey = 1
                    sMeetingTime = ""
                    sApprovalLink = ""

                    'Loop through the moEvents recordset collection to add all
                    'the events to the calafia array...
                    If row("Recurring") = 1 Then
                        rec.dteStartDate = cal.StartDate
                        ' The expansion ends one day after EndDate, so a meeting on the 5th
                        ' expands occurrences from the 5th up to the 6th.
                        rec.dteEndDate = cal.EndDate.AddDays(1)
                        rec.GetEvents(row)

                        For Each recRow As DataRow In rec.dtResult.Rows
                            cal.AddEvent(calendarKey, row("CalendarKey"), u.OverrideNull(row("Subject")), sApprovalLink, u.OverrideNull(row("Location")), u.ToLocalTime(recRow("EventStart"), eventTimeZoneIndex, u.OverrideNull(row("TimeZoneIndex"), -1), cal.StartDate), u.ToLocalTime(recRow("EventEnd"), eventTimeZoneIndex, u.OverrideNull(row("TimeZoneIndex"), -1), cal.EndDate), u.OverrideNull(row("TypeColor"), "#cccccc"), sMeetingTime, calendarKey, , row("ShowTimeAs"))
                        Next
                        rec.Clear()

                    Else
                        cal.AddEvent(calendarKey, row("CalendarKey"), u.OverrideNull(row("Subject")), sApprovalLink, u.OverrideNull(row("Location")), u.ToLocalTime(row("EventStart"), eventTimeZoneIndex, u.OverrideNull(row("TimeZoneIndex"), -1), cal.StartDate), u.ToLocalTime(row("EventEnd"), eventTimeZoneIndex, u.OverrideNull(row("TimeZoneIndex"), -1), cal.EndDate), u.OverrideNull(row("TypeColor"), "#cccccc"), sMeetingTime, calendarKey, , row("ShowTimeAs"))
                    End If

                End If


            Next

        End If

        Return cal
    End Function

    ''' <summary>
    ''' Resource counterpart of getAttendeeCalendar: every non-deleted booking of the resource
    ''' counts, all drawn in #cccccc. The range dates are converted with -1 as the source argument.
    ''' </summary>
    Private Function getResourceCalendar(ByVal lCalendarResourceKey As Long, ByVal lUserTimeZoneIndex As Long, eventDetail As ASObject) As Calendar.Calendar

        Dim dv As DataView
        Dim row As DataRowView
        Dim isAttendee As Boolean

        Dim sMeetingTime As String
        Dim sApprovalLink As String
        Dim cal As New Calendar.Calendar
        Dim eventTimeZoneIndex As Long
        Dim calendarKey As Integer
        Dim lMonthCol As Integer = 1
        Dim lWeekCol As Integer = 1
        Dim lDayCol As Integer = 1
        Dim dateStart As Date = u.OverrideBlank(eventDetail("DBEventStart"))
        Dim dateEnd As Date = u.OverrideBlank(eventDetail("DBEventEnd"))
        Dim organizerTimeZoneIndex As Long = u.OverrideBlank(eventDetail("TimeZoneIndex"), u.OverrideBlank(u.GetAppSetting("SystemTimeZoneIndex"), 35), "")

        Dim rec As Calendar.Recurrence
        cal.StartDate = u.ToLocalTime(dateStart, lUserTimeZoneIndex, -1).ToShortDateString
        cal.EndDate = u.ToLocalTime(dateEnd, lUserTimeZoneIndex, -1).ToShortDateString

        'Get the resource calendar for this  resource.  The key dates have to be converted to the timezone of the user making the request.
        'This was added for the approvals page...
        d.RemoveParameters()
        d.AddParameter("@CalendarResourceKey", lCalendarResourceKey)
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@StartDate", dateStart)
        d.AddParameter("@EndDate", dateEnd)
        dv = d.ExecuteDataView("sptCalendarGetResourceEventList")

        rec = New Calendar.Recurrence

        If d.Populated Then

            rec.mdvEvents = dv.Table.Copy.DefaultView
            rec.mlTimeZoneIndex = lUserTimeZoneIndex

            'Loop through each record to build the rows...
            For Each row In dv

                If u.OverrideNull(row("AllDayEvent"), 0) = 1 Then
                    'For all day events use the original timezone, so
                    'they show on that day in the timezone the event was
                    'set in...
                    eventTimeZoneIndex = u.OverrideNull(row("TimeZoneIndex"), u.OverrideBlank(u.GetAppSetting("SystemTimeZoneIndex"), 35))

                Else
                    eventTimeZoneIndex = lUserTimeZoneIndex

                End If


                isAttendee = True
                If row("Deleted") = 1 Then isAttendee = False   'Filter out deleted here so that they won't show on anyone's calendar.
                If isAttendee Then


                    'Initialize the values we want to track in this loop...
                    calendarKey = 1
                    sMeetingTime = ""
                    sApprovalLink = ""


                    'Loop through the moEvents recordset collection to add all
                    'the events to the calafia array...
                    If row("Recurring") = 1 Then
                        rec.dteStartDate = cal.StartDate
                        rec.dteEndDate = cal.EndDate.AddDays(1)
                        rec.GetEvents(row)

                        For Each recRow As DataRow In rec.dtResult.Rows
                            cal.AddEvent(calendarKey, row("CalendarKey"), u.OverrideNull(row("Subject")), sApprovalLink, u.OverrideNull(row("Location")), u.ToLocalTime(recRow("EventStart"), eventTimeZoneIndex, u.OverrideNull(row("TimeZoneIndex"), -1), cal.StartDate), u.ToLocalTime(recRow("EventEnd"), eventTimeZoneIndex, u.OverrideNull(row("TimeZoneIndex"), -1), cal.EndDate), "#cccccc", sMeetingTime, calendarKey, , row("ShowTimeAs"))
                        Next
                        rec.Clear()

                    Else
                        cal.AddEvent(calendarKey, row("CalendarKey"), u.OverrideNull(row("Subject")), sApprovalLink, u.OverrideNull(row("Location")), u.ToLocalTime(row("EventStart"), eventTimeZoneIndex, u.OverrideNull(row("TimeZoneIndex"), -1), cal.StartDate), u.ToLocalTime(row("EventEnd"), eventTimeZoneIndex, u.OverrideNull(row("TimeZoneIndex"), -1), cal.EndDate), "#cccccc", sMeetingTime, calendarKey, , row("ShowTimeAs"))
                    End If

                End If


            Next

        End If

        Return cal
    End Function

    ''' <summary>
    ''' Returns the contact company's details and default address, limited to companies owned by the
    ''' session company. ContactValid is 1 when contactUserKey belongs to that company and NULL
    ''' otherwise.
    ''' </summary>
    Function getCompanyData(request As ASObject) As ASObject
        If Not Me.initRequest(request, True) Then Return response

        Dim contactUserKey As Long = u.OverrideBlank(parms("contactUserKey"), 0)
        Dim contactCompanyKey As Long = u.OverrideBlank(parms("companyKey"), 0)

        Dim sSQL As String =
            "Select c.CompanyKey,c.CompanyName" &
            ",a.Address1,a.Address2,a.Address3,a.City,a.State,a.Country,a.PostalCode" &
            ",c.Phone,c.Fax,c.WebSite" &
            ",(select 1 from tUser where UserKey = " & contactUserKey & " and CompanyKey = " & contactCompanyKey & ") as ContactValid" &
            " from tCompany c (nolock) left join tAddress a (nolock) on c.DefaultAddressKey = a.AddressKey" &
            " where c.CompanyKey = " & contactCompanyKey & " and ISNULL(c.OwnerCompanyKey, c.CompanyKey) = @CompanyKey"

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        Me.addTable(d.ExecuteDataTable(CommandType.Text, sSQL))

        Return setResponse()
    End Function

    ''' <summary>
    ''' Lists active opportunities (tLead) for a contact company within the session company. Without
    ''' viewOtherOppRight, only those whose AccountManagerKey equals forUserKey are returned, and
    ''' forUserKey is 0 when blank.
    ''' </summary>
    Function checkForOpps(request As ASObject) As ASObject
        If Not Me.initRequest(request, True) Then Return response

        Dim contactCompanyKey As Long = u.OverrideBlank(parms("contactCompanyKey"), 0)

        Dim viewOtherOppRight As Boolean = u.OverrideBlank(parms("viewOtherOppRight"), False)
        Dim forUserKey As Long = u.OverrideBlank(parms("forUserKey"), 0)

        Dim sSQL As String = "Select 'Opportunity' as Type, 'tLead' as Entity, l.LeadKey as EntityKey, l.Subject as LinkDescription"
        sSQL += " from tLead l (nolock)"
        sSQL += " inner join tLeadStatus ls (nolock) on l.LeadStatusKey = ls.LeadStatusKey "
        sSQL += " Where ls.Active = 1 AND l.CompanyKey = " & companyKey
        sSQL += " AND l.ContactCompanyKey = " & contactCompanyKey
        If Not viewOtherOppRight Then sSQL += " AND AccountManagerKey = " & forUserKey
        sSQL += " Order By Subject"

        d.RemoveParameters()
        Me.addTable(d.ExecuteDataTable(CommandType.Text, sSQL))
        Return setResponse()
    End Function

    ''' <summary>
    ''' Partial-text search for links: area 1 finds active projects the user is assigned to, 2 finds
    ''' companies owned by the session company, 3 finds opportunities. Names are matched in upper
    ''' case on both sides. For opportunities, non-numeric folder keys are dropped ("12, x,7"
    ''' becomes "12,7"). The list limits rows to those with no folder or a listed folder; an empty
    ''' list leaves only rows with no folder.
    ''' </summary>
    Function linkSearch(ByVal request As ASObject) As ASObject
        'Return partial find for project or company...
        If Not Me.initRequest(request, True) Then Return response

        Dim area As Integer = u.OverrideBlank(parms("area"), 0)
        Dim search As String = u.DBSafe(u.OverrideBlank(parms("searchText"))).ToUpper
        Dim viewOtherCompaniesRight As Boolean = u.OverrideBlank(parms("viewOtherCompaniesRight"), False)
        Dim viewOtherOppRight As Boolean = u.OverrideBlank(parms("viewOtherOppRight"), False)
        Dim oppFolderKeys As String = u.OverrideBlank(parms("oppFolderKeys"))

        Dim folderKeyList As New List(Of String)
        For Each folderKey As String In oppFolderKeys.Split(","c)
            Dim folderKeyValue As Long
            If Long.TryParse(folderKey.Trim, folderKeyValue) Then folderKeyList.Add(folderKeyValue.ToString)
        Next
        oppFolderKeys = Join(folderKeyList.ToArray, ",")

        Dim sSQL As String = ""
        Select Case area
            Case 1
                sSQL = "Select 'Project' as Type, 'tProject' as Entity, p.ProjectKey as EntityKey, p.ProjectNumber + ' ' + p.ProjectName as LinkDescription,"
                sSQL += " p.ClientKey, c.CompanyName, p.BillingContact, u.FirstName + ' ' + u.LastName as PrimaryContactName"
                sSQL += " from tProject p (nolock) inner join tAssignment a (nolock) on p.ProjectKey = a.ProjectKey"
                sSQL += " left outer join tCompany c (nolock) on p.ClientKey = c.CompanyKey"
                sSQL += " left outer join tUser u (nolock) on p.BillingContact = u.UserKey"
                sSQL += " Where p.Active = 1 AND p.CompanyKey = " & companyKey & " AND a.UserKey = " & userKey
                sSQL += " AND ( UPPER(ProjectNumber) like '%" & search & "%' "
                sSQL += " OR UPPER(ProjectName) like '%" & search & "%' "
                sSQL += " OR UPPER(c.CompanyName) like '%" & search & "%' "
                sSQL += " OR Description like '%" & u.SQLEscape(parms("searchText")) & "%' )"
                sSQL += " Order By c.CompanyName, p.ProjectNumber"

            Case 2
                sSQL = "Select 'Company' as Type, 'tCompany' as Entity, CompanyKey as EntityKey, CompanyName as LinkDescription"
                sSQL += " from tCompany (nolock)"
                sSQL += " Where Active = 1 and OwnerCompanyKey = " & companyKey
                If Not viewOtherCompaniesRight Then sSQL += " AND AccountManagerKey = " & userKey
                sSQL += " AND UPPER(CompanyName) like '%" & search & "%' "
                sSQL += " Order By CompanyName"

            Case 3
                sSQL = "Select 'Opportunity' as Type, 'tLead' as Entity, l.LeadKey as EntityKey, l.Subject as LinkDescription, c.CompanyName"
                sSQL += " from tLead l (nolock) "
                sSQL += " inner join tLeadStatus ls (nolock) on l.LeadStatusKey = ls.LeadStatusKey"
                sSQL += " left join tCompany c (nolock) on l.ContactCompanyKey = c.CompanyKey"
                sSQL += " Where ls.Active = 1 AND l.CompanyKey = " & companyKey & " AND (UPPER(Subject) like '%" & search & "%'"
                sSQL += " OR UPPER(c.CompanyName) like '%" & search & "%')"
                If Not viewOtherOppRight Then sSQL += " AND AccountManagerKey = " & userKey
                If oppFolderKeys.Length > 0 Then
                    sSQL += " AND (l.CMFolderKey is null OR l.CMFolderKey in (" & oppFolderKeys & "))"
                Else
                    sSQL += " AND l.CMFolderKey is null"
                End If
                sSQL += " Order By c.CompanyName, Subject"
        End Select

        d.RemoveParameters()
        Me.addTable(d.ExecuteDataTable(CommandType.Text, sSQL))

        Return setResponse()

    End Function

    ''' <summary>
    ''' Hides the base method, so that error calls made in this class report the short code when
    ''' useErrorCodes is True. appendError("An Organizer is required", "-3") then records "-3". The
    ''' code is not passed to the base otherwise; entity and the other arguments go through
    ''' unchanged.
    ''' </summary>
    Public Shadows Sub appendError(ByVal message As String, ByVal code As String, Optional ByVal entity As String = "", Optional ByVal rowindexOrKey As String = "", Optional ByVal errorType As String = "")
        Dim outMessage As String = IIf(useErrorCodes, code, message)
        MyBase.appendError(outMessage, entity, rowindexOrKey, errorType)
    End Sub

End Class
