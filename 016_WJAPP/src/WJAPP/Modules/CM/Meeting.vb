' Serves the calendar module's remote calls: nearly every public function first runs initRequest,
' which builds a fresh Calendar for the caller and replaces permissions with that calendar's
' rights, then reads parms, calls Calendar, helper classes or stored procedures, fills data or
' response, and returns setResponse(). If initRequest fails, the function returns the response as
' it stands. The calls cover loading, moving, saving, deleting and approving meetings, including
' linked company, project and lead rows, custom fields and attendee mail. Others read and write
' calendar folder settings and folder security, manage which calendars appear in the user's app
' list, and export or import ICS data. dragDropMeeting drives loadMeeting and updateMeeting on a
' second instance, so the data shapes those two exchange must stay in step.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports WJAPP.Framework
Imports WJAPP.Framework.CommonObjects

Namespace WJAPP.Modules.CM
''' <summary>
''' Remote-call handler whose public functions each take the raw request object; the base class
''' supplies parms, data, response, db, u, fun and the rights helpers used throughout.
''' </summary>
Public Class Meeting
    Inherits RemoteObjectHandler

    ''' <summary>
    ''' Set only by initRequest, so every method that touches it depends on a successful initRequest
    ''' earlier in the same call; getOrganizerDefaults runs only MyBase.initRequest and does not use
    ''' it.
    ''' </summary>
    Private cal As Calendar
    ''' <summary>
    ''' Values of the numeric "type" parameter that getAddAttendeeList switches on;
    ''' GLOBAL_DISTRIBUTION_GROUPS and PERSONAL_DISTRIBUTION_GROUPS share one branch and return the
    ''' same table.
    ''' </summary>
    Private Const STAFF As Short = 0
    Private Const CONTACTS As Short = 1
    Private Const GLOBAL_DISTRIBUTION_GROUPS As Short = 2
    Private Const PERSONAL_DISTRIBUTION_GROUPS As Short = 3
    Private Const RESOURCES As Short = 4
    Private Const PROJECT_TYPE As Short = 5
    Private Const TEAM As Short = 6
    Private Const MODE_MONTH As String = "month"
    Private Const MODE_WEEK As String = "week"
    Private Const MODE_DAY As String = "day"
    ''' <summary>
    ''' Field-name list handed to cal.getMeetings by getCalendar to choose which meeting columns
    ''' come back; a field the month, week or day views read must be listed here.
    ''' </summary>
    Private Const MIN_DATA_FIELDS = "['CalendarKey', 'Subject', 'EventStart', 'EventEnd', 'AllDayEvent', 'CalendarTypeKey', 'IsPublicEvent', 'CanView', 'CanEdit', 'Private','Recurring', 'ShowTimeAs', 'TypeColor', 'Location', 'Description', 'ContactCompanyKey', 'ContactCompanyName', 'ContactUserKey', 'ContactUserName', 'AuthorName', 'ProjectKey', 'TaskKey', 'CMFolderKey', 'DateCreated', 'Notes', 'ApprovalStatus']"

    Protected Overrides ReadOnly Property actionRightID As String
        Get
            ' Comma-separated right names passed as one value to hasRight; getCalendar,
            ' loadMeeting and userUpdateAllowed all gate on it, so changing it changes access for
            ' all three.
            Return "calUseCalendar,client_calendar"
        End Get
    End Property

    ''' <summary>
    ''' Only when the base check succeeds is a new Calendar built and its rights copied into
    ''' permissions; on failure cal keeps whatever it held and False tells the caller to return
    ''' response untouched.
    ''' </summary>
    Public Overrides Function initRequest(request As ASObject, Optional validateTicket As Boolean = True, Optional validateClientLogin As Boolean = False) As Boolean
        If MyBase.initRequest(request, validateTicket, validateClientLogin) Then
            ' The Calendar's application name is the method name, plus an optional suffix; for
            ' example methodName "getCalendar" with appName "phone" gives
            ' "WJApp_getCalendar_phone", and a blank appName leaves "WJApp_getCalendar".
            Dim appName As String = "WJApp_" & request("methodName")
            If u.OverrideBlank(parms("appName")).Length > 0 Then
                appName = appName & "_" & parms("appName")
            End If
            cal = New Calendar(userKey, companyKey, appName)
            ' Later hasRight and checkAccess calls in the same request read these calendar rights,
            ' not whatever the base class loaded.
            permissions = cal.rights
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns the calendar list grouped by section plus, unless returnMeetingData is false, every
    ''' meeting and publish-calendar task in a date window, all in one response.
    ''' </summary>
    Function getCalendar(ByVal request As ASObject) As ASObject
        If initRequest(request) Then
            If Not loaded("loaded") Then
                ' Setup settings are packaged into data only when loaded("loaded") is false; the
                ' access check below runs either way.
                packageSetup(data, "", "adminUserSettings,caladdmeetings", "UseOffice", "calendar", "")
            End If
            If Not hasRight(actionRightID) Then
                Return setResponseAccessDenied()
            End If
            'Check to see if autoSync option is on, don't auto sync on community login user
            '   track the last time they last did a pull sync
            Dim startDate As Date = parms("startDate")
            Dim endDate As Date = parms("endDate")
            ' bufferDays defaults to 7 and only widens the window when a start or end date had to
            ' be defaulted.
            Dim bufferDays As Integer = u.OverrideBlank(parms("bufferDays"), 7, "")
            Dim bufferDaysExist As Boolean = False
            ' The "phone" parameter is what drives autoSync, which only changes how
            ' cal.getAppCalendarList builds the calendar list.
            Dim autoSync As Boolean = u.OverrideBlank(parms("phone"), False, "")
            Dim returnMeetingData As Boolean = u.OverrideBlank(parms("returnMeetingData"), True, "")
            ' Defaults to 0, so meetings the user declined are left out unless the client asks for
            ' them.
            Dim includeWillNotAttend As Boolean = u.DBBool(u.OverrideBlank(parms("includeWillNotAttend"), 0, ""))

            ' A missing start becomes today; if the end is also missing, the next block moves that
            ' start back to 8 days before the first of the month. For example, on the 20th: start
            ' moves back 19 + 8 = 27 days, end becomes that start plus one month plus 17 days,
            ' then each edge widens by 7 buffer days.
            If startDate = Nothing Then
                startDate = Today
                bufferDaysExist = True
            End If
            If endDate = Nothing Then
                ' (Day - 1) * -1 - 8 lands on the 8th day before the 1st of the start month; the
                ' end adds one month and 17 days so the window covers leading and trailing weeks
                ' shown around a month grid.
                startDate = startDate.AddDays((startDate.Day - 1) * -1 - 8)
                endDate = startDate.AddMonths(1).AddDays(17)
                bufferDaysExist = True
            End If
            ' With both dates supplied no buffer is applied, so the client gets exactly the range
            ' it requested.
            If bufferDaysExist Then
                startDate = startDate.AddDays(0 - bufferDays)
                endDate = endDate.AddDays(bufferDays)
            End If

            ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Retrieve a list of the calendar's by group (MY, PUBLIC, OTHER)
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Dim calList As Array
            ' A client-supplied calendarList is used as is; otherwise the user's app calendar list
            ' is read again, and both paths feed the same grouping and meeting query.
            If parms("calendarList") IsNot Nothing Then
                calList = parms("calendarList")
            Else
                calList = cal.getAppCalendarList(autoSync)
            End If

            ' UserSelectedCalendars splits the flat list into my, other, public, resource and
            ' publish groups, which are returned under selectedCalendars.
            Dim useCals As New UserSelectedCalendars(calList)

            Dim selectedCals As New ASObject
            Dim allMeetings As New ArrayList

            With useCals
                selectedCals("my") = .myCalendars
                selectedCals("other") = .otherCalendars
                selectedCals("public") = .publicCalendars
                selectedCals("resource") = .resourceCalendars
                selectedCals("publish") = .publishCalendars
                response("currentSelectedCals") = .currentSelectedCalendars

                Dim userGroups As ArrayList = .currentCalendarUserGroups
                ' Groups are sorted in place by the Calendar object before being put on the
                ' response, so the client receives them in display order.
                cal.sortCalendarGroups(userGroups)
                response("currentCalendarUserGroups") = userGroups

                ' Publish calendars are not stored meetings; their tasks are fetched and converted
                ' to meeting entries here, and only when meeting data is wanted.
                If returnMeetingData And .publishCalendars.Length > 0 Then
                    Try
                        Dim calPublish As PublishCalendar = Nothing
                        Dim rr As New RemoteObjectRequest(companyKey, userKey)
                        Dim eachPC
                        For Each eachPC In .publishCalendars
                            ' Only publish calendars marked for display are fetched, and the
                            ' PublishCalendar helper is created lazily on the first one.
                            If u.OverrideBlank(eachPC("Display"), 0, "") = 1 Then
                                If calPublish Is Nothing Then
                                    calPublish = New PublishCalendar
                                End If
                                ' One request object is reused for every publish calendar, so it
                                ' is cleared before each PublishCalendarKey is added.
                                rr.clearParams()
                                rr.addParam("PublishCalendarKey", u.OverrideBlank(eachPC("EntityKey"), 0, ""))
                                Dim res As ASObject = calPublish.getTasks(rr)
                                ' An error response from any publish calendar ends the whole call
                                ' at once, discarding tasks already gathered and skipping the
                                ' meeting query.
                                If u.responseErrorsExist(res) Then
                                    appendError(u.getResponseErrorMessage(res))
                                    Return setResponse()
                                End If
                                Dim criteria As ASObject = res("criteria")
                                If criteria IsNot Nothing Then
                                    ' Tasks are flattened, filtered by the publish criteria flags
                                    ' (projects, summary, detail, end dates, numbers, names),
                                    ' limited to the window and coloured from the calendar entry,
                                    ' defaulting to white with dark text.
                                    Dim taskList As Array = calPublish.buildCalendarMeetings(cal, startDate, endDate, calPublish.createFlatTaskList(u.getArrayFromDataTable(res("getTasksResponse")("data")("trafficCalendarTasks")), 0), u.OverrideBlank(criteria("IncludeProjects"), False, ""), u.OverrideBlank(criteria("IncludeSummaryTasks"), False, ""), u.OverrideBlank(criteria("IncludeDetailTasks"), False, ""), u.OverrideBlank(criteria("UseEndDates"), False, ""), u.OverrideBlank(criteria("ShowProjectNumbers"), False, ""), timeZoneIndex, u.OverrideBlank(eachPC("CalendarColor"), "#FFFFFF"), u.DBBool(u.OverrideBlank(eachPC("WhiteText"), 0, "")), u.OverrideBlank(eachPC("CustomFolderKey"), 0, ""), False, u.OverrideBlank(criteria("ShowProjectNames"), False, ""))
                                    allMeetings.AddRange(taskList)
                                End If
                            End If
                        Next
                    Catch ex As Exception
                        ' An exception while building publish tasks adds a generic error but does
                        ' not stop the call, so ordinary meetings are still loaded.
                        appendError("Error loading publish calendars")
                    End Try
                End If
            End With

            ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Load the meeting information for the specified period
            ' ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            If returnMeetingData Then
                ' Stored meetings for calList and the converted publish tasks go to
                ' cal.getMeetings together, so calData holds both kinds in one list.
                response("calData") = cal.getMeetings(startDate, endDate, MIN_DATA_FIELDS, True, calList, allMeetings.ToArray(), u.OverrideBlank(parms("calendarKey"), 0, ""), includeWillNotAttend)
            End If
            response("startDate") = startDate
            ' The reported end is one day earlier than the queried end, so a window ending at
            ' midnight on the 28th is reported as ending on the 27th.
            response("endDate") = endDate.AddDays(-1)
            response("selectedCalendars") = selectedCals
            response("editPublic") = hasRight("foldersCalendar")
            ' When meetings are not requested the caller gets the raw calendar list instead, which
            ' it can send back as calendarList next time.
            If Not returnMeetingData Then
                response("calendarList") = calList
            End If
            Return setResponse()
        End If
        Return response
    End Function

    ''' <summary>
    ''' Returns the Google CalDAV setup for personal and public calendars with their GoogleLastSync
    ''' times converted to the caller's time zone, plus the auth data.
    ''' </summary>
    Function getSyncSettings(request As ASObject) As ASObject
        If initRequest(request) Then
            Dim googleCal As New Sync.GoogleCalDAV
            Dim rslt As ASObject = googleCal.getUserSetupData(request)
            u.TableToLocalTime(rslt("data")("personal"), "GoogleLastSync", timeZoneIndex, Nothing)
            u.TableToLocalTime(rslt("data")("public"), "GoogleLastSync", timeZoneIndex, Nothing)
            data.Add("calDavPersonal", rslt("data")("personal"))
            data.Add("calDavPublic", rslt("data")("public"))
            data.Add("googleAuth", rslt("auth"))
            Return setResponse()
        End If
        Return response
    End Function

    ''' <summary>
    ''' Reports only whether a Google calendar token exists for the user, never the token itself.
    ''' </summary>
    Function checkGoogleAuth(ByVal request As ASObject) As ASObject
        If initRequest(request) Then
            Dim userKey As Long = parms("UserKey")
            ' Checking another user's token requires admin employee access to that user's tUser
            ' row; asking about oneself needs no further check.
            If userKey <> Me.userKey AndAlso checkAccess("tUser", userKey, "adminemployee", True, False, False, "") = False Then Return setResponseAccessDenied()
            Dim userRow As DataRow = fun.GetUserRow(userKey)
            ' The result is True when the stored token is non-blank, so a blank or null column
            ' reads as not authorised.
            data.Add("GoogleCalendarAuthToken", u.OverrideBlank(u.getASObjectFromDataRow(userRow, False)("GoogleCalendarAuthToken")).Length > 0)
            Return setResponse()
        End If
        Return response
    End Function

    ''' <summary>
    ''' Passes the list and meeting straight to cal.softUpdateMeeting and returns its result as
    ''' calData, with no edit-rights check here.
    ''' </summary>
    Function softUpdateMeeting(request As ASObject) As ASObject
        If initRequest(request) Then
            response("calData") = cal.softUpdateMeeting(parms("list"), parms("meeting"))
            Return setResponse()
        End If
        Return response
    End Function

    ''' <summary>
    ''' Returns the custom field definitions and approval flag for a calendar type; a missing or
    ''' zero calendarTypeKey returns an empty successful response.
    ''' </summary>
    Function getCF(request As ASObject) As ASObject
        If initRequest(request) Then
            If u.OverrideBlank(parms("calendarTypeKey"), 0, "") > 0 Then
                If Not checkAccess("tCalendarType", u.OverrideBlank(parms("calendarTypeKey"), 0, ""), " ") Then Return setResponseAccessDenied()
                db.RemoveParameters(False)
                db.AddParameter("@CalendarTypeKey", parms("calendarTypeKey"), Nothing, Nothing)
                Dim rw As DataRow = db.ExecuteDataRow("sptCalendarTypeGet")
                If rw IsNot Nothing Then
                    ' A null FieldSetKey becomes 0, which is still passed to loadCF.
                    Dim fieldSetKey As Long = u.OverrideNull(rw("FieldSetKey"), 0)
                    Dim cf As New CFManager
                    data("CF") = cf.loadCF(fieldSetKey, 0, False, userKey, "", False)
                End If
                db.RemoveParameters(False)
                db.AddParameter("@CalendarTypeKey", parms("calendarTypeKey"), Nothing, Nothing)
                ' The type row is fetched again for UseApproval, which falls back to 0 when null
                ' or when the row is missing.
                rw = db.ExecuteDataRow("sptCalendarTypeGet")
                If rw IsNot Nothing Then
                    data("UseApproval") = u.OverrideNull(rw("UseApproval"), 0)
                End If
            End If
            Return setResponse()
        End If
        Return response
    End Function

    ''' <summary>
    ''' Builds the edit form for an existing meeting, or a blank new one when CalendarKey is 0 or
    ''' missing, together with its attendee, resource, link and attachment lists.
    ''' </summary>
    Function loadMeeting(request As ASObject) As ASObject
        If initRequest(request) Then
            If Not loaded("loaded") Then
                packageSetup(data, "", "calBlockOutDays, activityAllwaysCheckOpp, caladdmeetings", "", "calendar", "")

                'This sets up the objects/functions to access conversionWebdav
                WJAPP.Framework.CommonObjects.WebDAVUtils.initWebdav(companyKey, userKey, data)
            End If

            ' Creating a meeting needs caladdmeetings on top of the general calendar right checked
            ' next.
            If u.OverrideBlank(parms("CalendarKey"), 0, "") <= 0 Then
                If Not hasRight("caladdmeetings") Then
                    Return setResponseAccessDenied()
                End If
            End If
            If Not hasRight(actionRightID) Then
                Return setResponseAccessDenied()
            End If
            ' CalendarUpdateLogKey lets the caller load the meeting as recorded in a given update
            ' log entry; 0 loads its current state.
            Dim calKey As Long = u.OverrideBlank(parms("CalendarKey"), 0, "")
            Dim calendarUpdateLogKey As Long = u.OverrideBlank(parms("CalendarUpdateLogKey"), 0, "")
            Dim cData As ASObject
            If calKey > 0 Then
                cData = cal.getMeeting(calKey, False, Nothing, calendarUpdateLogKey)
            Else
                ' New meetings start with a 30-minute reminder unless settings say otherwise.
                Dim rm As Integer = 30
                If loaded("loaded") Then
                    Dim functions As New AppSession
                    Dim preferences As ASObject = functions.getSettings(userKey, "calendar")
                    ' The company calendar ReminderTime is read first, then replaced by the user's
                    ' DefaultReminderTime when that is above 0; for example company 15 and user 0
                    ' gives 15, company 15 and user 10 gives 10.
                    rm = u.OverrideBlank(preferences("calendar")("ReminderTime"), 30, "")

                    'Let's check if user has reminder time setup in thier user profile, if yes, let's override what is set in the System/Company Settings
                    Dim userRow As DataRow = fun.GetUserRow(userKey)
                    If userRow IsNot Nothing Then
                        Dim defaultReminderTime As Long = u.OverrideBlank(userRow("DefaultReminderTime"), 0, "")
                        If defaultReminderTime > 0 Then
                            rm = defaultReminderTime
                        End If
                    End If
                Else
                    ' Without the loaded flag the reminder comes from the session settings that
                    ' packageSetup placed in data above.
                    rm = u.OverrideBlank(data("init")("session")("calendar")("ReminderTime"), 30, "")

                End If

                ' -1 is passed when day options were not used; with dayOptions the new meeting is
                ' assigned to newUserKey, which is 0 when that parameter is missing.
                Dim assignUserKey As Long = -1
                If u.OverrideBlank(parms("dayOptions"), False, "") Then
                    assignUserKey = u.OverrideBlank(parms("newUserKey"), 0, "")
                End If

                ' New meetings get the caller's time zone and name so the created-by label below
                ' has something to show.
                cData = cal.newMeeting(0, rm, assignUserKey)
                cData("TimeZoneIndex") = timeZoneIndex
                cData("CreatedByUser") = u.OverrideBlank(userName)
            End If

            ' A missing meeting, such as a deleted or unknown key, stops here before any access
            ' check.
            If cData Is Nothing Then
                appendError("-101") 'is an invalid row identifier
                Return setResponse()
            End If

            'Make sure to clear otherLists for security
            If cal.checkAccess(cData, 2, "editLevel") Then
                ' Everything up to the Else is filled in only when cal.checkAccess accepts the
                ' meeting at level 2 for editLevel; otherwise the client gets -102 and is told to
                ' close the window.
                Dim timeZone = New TimeZoneUtil
                'checks the created date
                Dim createdByLabelPrefix As String = "Created By: " & u.OverrideBlank(cData("CreatedByUser"))
                ' The creation time is converted to the caller's zone and formatted for the
                ' culture; if that fails the label keeps only the creator's name.
                If cData("DateCreated") IsNot Nothing Then
                    'this is located in the calendar has it's own memory based TimeZoneList that will not support the second parameter
                    Try
                        createdByLabelPrefix &= " (" & u.FormatDate(timeZone.ToLocalTime(cData("DateCreated"), timeZoneIndex), culture, 0) & ")"
                    Catch ex As Exception

                    End Try
                End If
                cData("CreatedByLabel") = createdByLabelPrefix

                ' A ParentKey marks a changed occurrence of a series, while Recurring = 1 on its
                ' own marks the series itself.
                If u.OverrideBlank(cData("ParentKey"), 0, "") > 0 Then
                    'This is a virtual meeting, it does not physically exist in the DB
                    cData("RecurrenceDescription") = "Modified occurrence - Click to edit series"
                ElseIf u.OverrideBlank(cData("Recurring"), 0, "") = 1 Then

                    ' With ApprovalStatus 2 or 4 RecurringOption is 0; any other status makes
                    ' edits apply to the whole series (2).
                    If u.OverrideBlank(cData("ApprovalStatus"), 0, "") = 2 Or u.OverrideBlank(cData("ApprovalStatus"), 0, "") = 4 Then
                        cData("RecurringOption") = 0
                    Else
                        cData("RecurringOption") = 2 'series
                    End If
                End If

                ' A blank description is replaced with "edit".
                If u.OverrideBlank(cData("RecurrenceDescription")).Length = 0 Then
                    cData("RecurrenceDescription") = "edit"
                End If

                'Keep record of Public status when cData passed in for validation, base on its value we sent out emails to reflect changes
                cData("OldIsPublic") = cData("IsPublic")

                ' The time zone the meeting was loaded in travels with it so updateMeeting can
                ' convert times back, for example OriginalStart.
                cData("LoggedTimeZoneIndex") = timeZoneIndex
                cData("TimeZoneName") = timeZone.TimeZoneName(timeZoneIndex)

                data("meeting") = cData
                data("showTimeAsList") = Calendar.showTimeAsDD
                data("reminderList") = Calendar.reminderDD
                data("weekList") = Calendar.weekDD
                data("daysOptionList") = Calendar.daysOptionDD
                ' The reminder label is worked out from ReminderTime, with 0 when it is blank.
                cData("reminderLabel") = Calendar.reminderLabel(u.OverrideBlank(cData("ReminderTime"), 0, ""))

                ' otherLists is taken off the meeting and its parts sent as separate data entries,
                ' so the meeting object the client edits and returns does not carry them.
                Dim otherLists As ASObject = cData("otherLists")
                cData("otherLists") = Nothing

                ' The raw attendee rows are split into organizer, attendees and resources;
                ' dragDropMeeting sends these three lists back into updateMeeting.
                Dim al As AttendeeList = cal.getAttendeeList(otherLists("attendees"))
                With al
                    data("organizer") = .organizer
                    data("attendees") = .attendees
                    data("resources") = .resources
                End With

                data("manageList") = otherLists("manageList")
                ' The user's calendars are turned into a lookup list labelled by FolderName and
                ' keyed by CMFolderKey.
                data("userCalendars") = LookupUtils.packageLookupList(otherLists("userCalendars"), "FolderName", "CMFolderKey", , , , True)
                data("attachments") = otherLists("attachments")
                data("links") = otherLists("links")
                data("organizerCalendars") = otherLists("organizerCalendars")
            Else
                appendError("-102") 'Access denied
                response("closeWindow") = True
            End If

            'Build Distribution Group Counts for team page
            Dim personalCount As Integer = 0
            Dim globalCount As Integer = 0
            ' These counts are built even when access was denied, since they sit outside the
            ' access branch.
            Dim rslt As Array = u.getArrayFromDataTable(LookupUtils.initLoadTable("tDistributionGroup", userKey, companyKey, db))
            For Each rw As ASObject In rslt
                ' Personal = 1 counts as personal and 0 as global; any other value is counted in
                ' neither.
                If u.OverrideBlank(rw("Personal"), 0, "") = 1 Then
                    personalCount += 1
                End If
                If u.OverrideBlank(rw("Personal"), 0, "") = 0 Then
                    globalCount += 1
                End If
            Next
            data("personalDistGroupCount") = personalCount
            data("globalDistGroupCount") = globalCount

            Return setResponse()
        End If
        Return response
    End Function

    ''' <summary>
    ''' Converts the event's times with cal.setLocalMeetingTime and returns the same object as
    ''' eventData.
    ''' </summary>
    Function setLocalMeetingTime(request As ASObject) As ASObject
        If initRequest(request) Then
            Dim eventData As ASObject = parms("eventData")
            cal.setLocalMeetingTime(eventData)
            data("eventData") = eventData
            Return setResponse()
        End If
        Return response
    End Function

    ''' <summary>
    ''' Editing needs the calendar action right and an editLevel of exactly 2 for this meeting;
    ''' folderKey is 0 when left out.
    ''' </summary>
    Private Function userUpdateAllowed(ByVal calendarKey As Long, Optional ByVal folderKey As Long = Nothing) As Boolean
        If Not hasRight(actionRightID) Then
            Return False
        End If
        Dim rights As EventRights = cal.getMeetingRights(calendarKey, folderKey)
        Return (rights.editLevel = 2)
    End Function

    ''' <summary>
    ''' Moves, resizes or copies a meeting from a drag on the calendar by loading it through
    ''' loadMeeting, changing its times and saving through updateMeeting, so all the checks of those
    ''' two methods apply.
    ''' </summary>
    Function dragDropMeeting(request As ASObject) As ASObject
        If initRequest(request) Then
            Dim dragItem As ASObject = parms("dragItem")
            Dim allDayChange As Boolean = u.OverrideBlank(parms("allDayChange"), False, "")
            Dim allDay As Boolean = u.OverrideBlank(parms("allDay"), False, "")
            Dim isRecurring As Boolean = u.DBBool(u.OverrideBlank(dragItem("Recurring"), 0, ""))
            ' A recurring meeting always needs a refresh, because the move becomes a separate
            ' occurrence rather than a change to the stored series.
            Dim isNewInstanceNeed As Boolean = isRecurring
            Dim copyItem As Boolean = u.OverrideBlank(parms("copy"), False, "")

            ' A second handler instance is used, so its own initRequest, parms and response serve
            ' the nested calls and this call's parms are not overwritten; the local name hides the
            ' cal field here.
            Dim cal As New Meeting

            Dim rr As New RemoteObjectRequest(companyKey, userKey)
            rr.clearParams()
            ' The "loaded" flag makes loadMeeting skip packageSetup and read the reminder from
            ' saved settings.
            rr.addParam("loaded", True)
            rr.addParam("CalendarKey", u.OverrideBlank(dragItem("CalendarKey"), 0, ""))
            Dim res As ASObject = cal.loadMeeting(rr)
            If Not responseErrorsExist(res) Then
                Dim meetingData As ASObject = res("data")
                Dim meeting As ASObject = meetingData("meeting")
                ' Changing the all-day state rewrites both times: all-day spans the whole day,
                ' timed spans 30 minutes from the drop point.
                If allDayChange Then
                    meeting("AllDayEvent") = u.DBBoolValue(allDay)
                    If allDay Then
                        If parms("newStart") IsNot Nothing Then
                            meeting("EventStart") = CDate(parms("newStart"))
                        End If
                        ' Times are cut to the date: a drop at 14:30 gives 00:00 to 23:59 on that
                        ' same day.
                        meeting("EventStart") = New Date(meeting("EventStart").Year, meeting("EventStart").Month, meeting("EventStart").Day, 0, 0, 0)
                        meeting("EventEnd") = New Date(meeting("EventStart").Year, meeting("EventStart").Month, meeting("EventStart").Day, 23, 59, 0)
                    Else
                        ' Going from all-day to timed needs newStart; the end is set 30 minutes
                        ' later, so a drop at 09:00 gives 09:00 to 09:30.
                        meeting("EventStart") = CDate(parms("newStart"))
                        meeting("EventEnd") = meeting("EventStart").AddMinutes(30)
                    End If
                Else
                    ' A plain move or resize takes both new times from the client as given.
                    meeting("EventStart") = parms("newStart")
                    meeting("EventEnd") = parms("newEnd")
                End If

                ' A copy clears ParentKey, CalendarKey and the original times so updateMeeting
                ' saves a new single meeting, and the view must refresh to show it.
                If copyItem Then
                    meeting("ParentKey") = 0
                    meeting("CalendarKey") = 0
                    meeting("Recurring") = 0
                    meeting("OriginalStart") = Nothing
                    meeting("OriginalEnd") = Nothing
                    isNewInstanceNeed = True
                Else
                    ' Dragging one occurrence of a series turns it into an exception: ParentKey
                    ' points at the series, CalendarKey -1 marks a new row and OriginalStart
                    ' records which occurrence moved.
                    If isRecurring Then
                        meeting("ParentKey") = u.OverrideBlank(dragItem("CalendarKey"), 0, "")
                        meeting("CalendarKey") = -1
                        meeting("Recurring") = 0
                        meeting("OriginalStart") = dragItem("EventStart")
                    End If
                End If

                rr.clearParams()
                rr.addParam("meeting", meeting)
                rr.addParam("organizer", meetingData("organizer"))
                rr.addParam("attendees", meetingData("attendees"))
                rr.addParam("resources", meetingData("resources"))
                ' updateMeeting repeats the edit-rights check for the meeting or its parent
                ' series.
                res = cal.updateMeeting(rr)
                If responseErrorsExist(res) Then
                    appendError(getResponseErrorMessage(res))
                Else
                    response("updatedMeeting") = meeting
                End If
            Else
                appendError(getResponseErrorMessage(res))
            End If

            ' After any failure the client is told to refresh so the view drops the unsaved
            ' position.
            If responseErrorsExist(response) Then
                isNewInstanceNeed = True
            End If

            response("refreshRequired") = isNewInstanceNeed
            Return setResponse()
        End If
        Return response
    End Function

    ''' <summary>
    ''' Saves a meeting with its attendees and links: the company, project and lead keys on the
    ''' meeting are compared to the existing link rows to build insert and delete lists, custom
    ''' fields are checked first and saved after, and approval can be submitted at the end.
    ''' </summary>
    Function updateMeeting(request As ASObject) As ASObject
        If initRequest(request) Then
            Dim meeting As ASObject = parms("meeting")
            ' A new meeting has CalendarKey 0, so its rights are judged through ActualFolderKey.
            If Not userUpdateAllowed(u.OverrideBlank(meeting("CalendarKey"), 0, ""), u.OverrideBlank(meeting("ActualFolderKey"), 0, "")) Then
                Return setResponseAccessDenied()
            End If
            ' These are the keys the meeting should now link to; 0 means no link of that kind.
            Dim existingCompanyKey As Long = u.OverrideBlank(meeting("ContactCompanyKey"), 0, "")
            Dim existingProjectKey As Long = u.OverrideBlank(meeting("ProjectKey"), 0, "")
            Dim existingLeadKey As Long = u.OverrideBlank(meeting("ContactLeadKey"), 0, "")
            Dim inserted As ArrayList = New ArrayList()
            Dim updated As ArrayList = New ArrayList()
            Dim deleted As ArrayList = New ArrayList()

            Dim rowFound As Boolean = False
            Dim projectFound As Boolean = False
            Dim leadFound As Boolean = False

            'Convert OriginalStart to UCT?
            'Why this is needed I'm not exactly sure, but originally I added it when
            'trying to get the copy to work.  Maybe this effects the original process in saving a meeting?
            'I can't find another spot where OriginalStart is required to be UTC
            If IsDate(meeting("OriginalStart")) Then
                ' OriginalStart is turned into UTC from the meeting's own TimeZoneIndex, the value
                ' loadMeeting put on it.
                meeting("OriginalStart") = u.ToUTCTime(meeting("OriginalStart"), meeting("TimeZoneIndex"))
            End If

            'Link Values
            Dim links As Array = parms("links")
            ' Missing links are treated as an empty list, so every non-zero key below turns into
            ' an insert.
            If links Is Nothing Then
                links = New ArrayList().ToArray
            End If
            Dim i As ASObject


            'Set Company
            If existingCompanyKey > 0 Then
                ' The company loop stops at the first tCompany row whose key matches; tCompany
                ' rows before it with other keys are queued for deletion.
                For Each i In links
                    If i("Entity") = "tCompany" Then
                        If i("EntityKey") = existingCompanyKey Then
                            rowFound = True
                            Exit For
                        Else
                            'Delete
                            deleted.Add(i)
                        End If
                    End If
                Next
                ' When no row matches, a new link row holding only Entity and EntityKey is queued
                ' for insert.
                If Not rowFound Then
                    'Insert
                    i = New ASObject
                    i("Entity") = "tCompany"
                    i("EntityKey") = existingCompanyKey
                    inserted.Add(i)
                End If
            Else
                'Make sure we delete it
                For Each i In links
                    If i("Entity") = "tCompany" Then
                        deleted.Add(i)
                    End If
                Next
            End If

            'Set Project
            If existingProjectKey > 0 Then
                ' Unlike the company loop this one runs to the end: with ProjectKey 12 and links
                ' for projects 7 and 12, project 7 is deleted, 12 is kept and nothing is inserted.
                For Each i In links
                    If i("Entity") = "tProject" Then
                        If i("EntityKey") = existingProjectKey Then
                            projectFound = True
                        Else
                            'Delete
                            deleted.Add(i)
                        End If
                    End If
                Next
                ' With ProjectKey 12 and no matching link, a new tProject row for 12 is queued;
                ' with ProjectKey 0 every tProject row goes to the delete list.
                If Not projectFound Then
                    'Insert
                    i = New ASObject
                    i("Entity") = "tProject"
                    i("EntityKey") = existingProjectKey
                    inserted.Add(i)
                End If
            Else
                'Make sure we delete it
                For Each i In links
                    If i("Entity") = "tProject" Then
                        deleted.Add(i)
                    End If
                Next
            End If

            'Set Lead
            If existingLeadKey > 0 Then
                ' Lead links follow the same rule as project links.
                For Each i In links
                    If i("Entity") = "tLead" Then
                        If i("EntityKey") = existingLeadKey Then
                            leadFound = True
                        Else
                            'Delete
                            deleted.Add(i)
                        End If
                    End If
                Next
                If Not leadFound Then
                    'Insert
                    i = New ASObject
                    i("Entity") = "tLead"
                    i("EntityKey") = existingLeadKey
                    inserted.Add(i)
                End If
            Else
                'Make sure we delete it
                For Each i In links
                    If i("Entity") = "tLead" Then
                        deleted.Add(i)
                    End If
                Next
            End If

            ' The updated list stays empty; link changes are only inserts and deletes.
            Dim dm As New DataManager(Nothing)
            With dm
                .insertedItems = inserted.ToArray()
                .updatedItems = updated.ToArray()
                .deletedItems = deleted.ToArray()
            End With

            'Validate CF
            If meeting("CF") IsNot Nothing Then
                Dim cf As New CFManager()
                ' Each custom field error becomes its own response error, and any error stops the
                ' save before the meeting is written.
                If Not cf.validate(meeting("CF")) Then
                    For Each cfErr As ASObject In cf.errors
                        appendError(cfErr("message"))
                    Next
                End If
            End If

            If errorsExist Then
                Return setResponse()
            End If

            ' The organizer, attendees and resources from the request are rebuilt into an
            ' AttendeeList for the save.
            Dim res As ASObject = cal.updateMeeting(meeting, New AttendeeList(parms("organizer"), parms("attendees"), parms("resources")), dm)
            If responseErrorsExist(res) Then
                appendError(getResponseErrorMessage(res))
            Else
                ' The key comes from the save result, so a new meeting's key is known before
                ' custom fields and approval use it.
                response("CalendarKey") = u.OverrideBlank(res("calendarKey"), 0, "")

                'Save CF
                If meeting("CF") IsNot Nothing Then
                    Dim cfm As New CFManager()
                    ' Custom fields are saved only when a field record already exists or the
                    ' client marked them changed.
                    If u.OverrideBlank(meeting("CustomFieldKey"), 0, "") > 0 Or u.OverrideBlank(meeting("CFDirty"), False, "") Then
                        cfm.save(meeting("CF"), "Calendar", response("CalendarKey"), userKey)
                    End If
                End If

                ' Folder rows changed by the save are sent back as updatedFolders.
                If res("data")("table") IsNot Nothing Then
                    addTable(res("data")("table"), "updatedFolders")
                End If

                'Approvals submit logic here
                If u.OverrideBlank(parms("submit"), False, "") Then
                    ' Submission uses the saved key, so a newly created meeting can be submitted
                    ' in the same call.
                    submitForApproval(response("CalendarKey"))
                End If
            End If

            Return setResponse()
        End If
        Return response
    End Function

    ''' <summary>
    ''' Submits a meeting for approval through a stored procedure; its return value is the
    ''' approver's user key when positive, -2 when the caller is not the organizer and -1 when no
    ''' approver is set. On success it notifies, logs and mails the approver.
    ''' </summary>
    Private Sub submitForApproval(calendarKey As Object)
        db.RemoveParameters(False)
        db.AddParameter("@CalendarKey", calendarKey)
        db.AddParameter("@UserKey", userKey)
        db.AddParameter("@CompanyKey", companyKey)
        db.ExecNonQuery("spCalendarManagerSubmitForApproval")

        ' A return value of 0 matches no case and leaves the response unchanged.
        Select Case db.ReturnValue
            Case Is > 0
                ' The approver key is read before any other database call can change ReturnValue.
                Dim approverKey As Long = db.ReturnValue
                response("submitted") = True

                'Create a notification for the app user
                u.notificationCountUpdate(companyKey, userKey, Utilities.NotificationType.CalendarMeetings_Submitted, response("CalendarKey"), approverKey, True)
                u.publishAPINotification(companyKey, userKey, Utilities.NotificationType.CalendarMeetings_Submitted, response("CalendarKey"), approverKey)
                fun.LogEvent(companyKey, userKey, "Meeting Approval", response("CalendarKey"), "Submitted")

                'Create a notification for the approver
                Dim approverRights As New Rights(approverKey)
                ' Mail goes only to an approver whose user row exists and whose address is valid.
                Dim approver As DataRow = fun.GetUserRow(approverKey)
                If approver IsNot Nothing Then
                    Dim mail As New EmailV2(companyKey, userKey)
                    With mail
                        Dim sendTo As String = u.OverrideNull(approver("Email"))
                        If u.ValidateEMail(sendTo) Then
                            Dim meeting As ASObject = cal.getMeeting(calendarKey, False, Nothing, Nothing)
                            If meeting IsNot Nothing Then
                                .from = userEmail
                                .fromName = userName
                                .addTo(sendTo, u.OverrideNull(approver("UserName")))
                                ' The zone for the mail is the approver's own TimeZoneIndex; only
                                ' when that is null does it fall back to the meeting's zone, then
                                ' the approver's rights.
                                Dim meetingTimeZoneIndex = CInt(u.OverrideNull(approver("TimeZoneIndex"), u.OverrideBlank(meeting("TimeZoneIndex"), approverRights.TimeZoneIndex, "")))
                                ' The stored start and end are converted from the meeting's zone
                                ' to the chosen zone before formatting.
                                Dim startDate = u.ToLocalTime(u.OverrideBlank(meeting("DBEventStart")), meetingTimeZoneIndex, u.OverrideBlank(meeting("TimeZoneIndex"), meetingTimeZoneIndex), , False)
                                Dim endDate = u.ToLocalTime(u.OverrideBlank(meeting("DBEventEnd")), meetingTimeZoneIndex, u.OverrideBlank(meeting("TimeZoneIndex"), meetingTimeZoneIndex), , False)
                                Dim dfmt As Globalization.CultureInfo = u.ci(approverRights.Culture)
                                Dim sUserEventStart, sUserEventEnd As String
                                Dim emailData As New ASObject
                                ' All-day meetings show long dates only; timed meetings show full
                                ' date and time followed by the zone name.
                                If u.OverrideBlank(meeting("AllDayEvent"), 0, "") = 1 Then
                                    sUserEventStart = Format(startDate, dfmt.DateTimeFormat.LongDatePattern)
                                    sUserEventEnd = Format(endDate, dfmt.DateTimeFormat.LongDatePattern)
                                Else
                                    sUserEventStart = Format(startDate, dfmt.DateTimeFormat.FullDateTimePattern) & " " & u.TimeZoneName(meetingTimeZoneIndex)
                                    sUserEventEnd = Format(endDate, dfmt.DateTimeFormat.FullDateTimePattern) & " " & u.TimeZoneName(meetingTimeZoneIndex)
                                End If
                                emailData("toUserKey") = approverKey
                                emailData("sUserEventStart") = sUserEventStart
                                emailData("sUserEventEnd") = sUserEventEnd
                                ' The mail template receives approvalStatus 2 along with the
                                ' approver key and formatted times.
                                emailData("approvalStatus") = 2
                                .subject = .localizeSubject("|43469|A Meeting has been submitted for your approval: |", EmailV2.EmailType.CalendarInvitation) & u.OverrideBlank(meeting("Subject")) & " " & sUserEventStart
                                ' The mail is sent only when building the page reports a positive
                                ' result.
                                If .processEmailPage(EmailV2.EmailType.CalendarInvitation, calendarKey, emailData, False) > 0 Then
                                    .sendMail("", "", 0, "", 0, True)
                                End If
                            End If
                        End If
                    End With
                End If
            Case -2
                appendError("User is not the organizer of this meeting and can't submit it for approval")
            Case -1
                appendError("No approver specified")
        End Select
    End Sub

    ''' <summary>
    ''' Public entry for submitting an existing meeting by key; unlike updateMeeting, it does not
    ''' put CalendarKey on the response.
    ''' </summary>
    Public Function submitForApproval(request As ASObject) As ASObject
        If initRequest(request) Then
            Dim calendarKey As Long = u.OverrideBlank(parms("calendarKey"), 0, "")
            submitForApproval(calendarKey)
            Return setResponse()
        End If
        Return response
    End Function

    ''' <summary>
    ''' Records an attendee's accept or decline, by default for the caller, and mails the organizer
    ''' when the Calendar result asks for it.
    ''' </summary>
    Public Function updateAttendance(request As ASObject) As ASObject
        If initRequest(request) Then
            Dim attendeeUserKey As Long = u.OverrideBlank(parms("attendeeUserKey"), 0, "")
            ' Acting for another attendee, as reception does, is allowed only when
            ' fun.MayUpdateAttendee agrees.
            If attendeeUserKey > 0 AndAlso attendeeUserKey <> userKey Then
                'In case of reception accept/decline on behalf of attendee
                If Not mayUpdateAttendee(attendeeUserKey) Then
                    Return setResponseAccessDenied()
                End If
            End If
            ' attendeeUserKey 0 is passed through unchanged; cal.updateAttendance decides whose
            ' attendance that means.
            Dim resp As ASObject = cal.updateAttendance(u.OverrideBlank(parms("CalendarKey"), 0, ""), u.OverrideBlank(parms("Status"), 0, ""), u.OverrideBlank(parms("Comments")), attendeeUserKey)
            Dim data As ASObject = resp("data")
            If data IsNot Nothing Then
                Dim emailData As Object = data("emailData")
                If emailData IsNot Nothing Then
                    sendAttendanceEmail(emailData("eventDetail"), emailData("status"), emailData("comments"))
                End If
            End If
            ' The Calendar result is returned directly rather than through setResponse, so errors
            ' added on this handler are not included.
            Return resp
        End If
        Return response
    End Function

    ''' <summary>
    ''' Thin wrapper so updateAttendance can check acting-on-behalf rights with the current company
    ''' and caller.
    ''' </summary>
    Private Function mayUpdateAttendee(ByVal attendeeUserKey As Long) As Boolean
        Return fun.MayUpdateAttendee(companyKey, userKey, attendeeUserKey)
    End Function

    Public Sub sendAttendanceEmail(ByVal eventDetail As ASObject, ByVal status As Short, ByVal comments As String)
        Dim eventSubject As String = u.OverrideBlank(eventDetail("Subject"))
        ' Despite its name this holds the organizer's key, which is who the status mail goes to.
        Dim attendeeKey As Long = u.OverrideBlank(eventDetail("OrganizerKey"), 0, "")

        Dim mail As New EmailV2(companyKey, userKey)
        Dim fun As New Functions
        Dim userRow As DataRow = fun.GetUserRow(attendeeKey)
        If userRow IsNot Nothing Then
            Dim sendTo As String = u.OverrideNull(userRow("Email"))
            If u.ValidateEMail(sendTo) Then
                With mail
                    Dim senderRights As New Rights(userKey)
                    .from = senderRights.Email
                    .addTo(sendTo)
                    Dim data As New ASObject
                    data("eventDetail") = eventDetail
                    data("status") = status
                    data("comments") = comments
                    ' The event's zone wins, then the SystemTimeZoneIndex app setting, then 35.
                    Dim meetingTimeZoneIndex = CInt(u.OverrideBlank(eventDetail("TimeZoneIndex"), u.OverrideBlank(u.GetAppSetting("SystemTimeZoneIndex"), 35, ""), ""))
                    Dim startDate = u.ToLocalTime(u.OverrideBlank(eventDetail("DBEventStart")), meetingTimeZoneIndex, u.OverrideBlank(eventDetail("TimeZoneIndex"), meetingTimeZoneIndex), , False)
                    Dim sUserEventStart As String
                    ' All-day events use date format 1; timed events use format 0 plus the zone
                    ' name, both in the sender's culture.
                    If u.OverrideBlank(eventDetail("AllDayEvent"), 0, "") = 1 Then
                        sUserEventStart = u.FormatDate(startDate, senderRights.Culture, 1)
                    Else
                        sUserEventStart = u.FormatDate(startDate, senderRights.Culture, 0) & " " & u.TimeZoneName(meetingTimeZoneIndex)
                    End If
                    .subject = .localizeSubject("|36816|Calendar Event Update: |", EmailV2.EmailType.AttendeeStatusChange) & eventSubject & " " & sUserEventStart
                    ' Mail is sent only when the attendee-status page builds with a positive
                    ' result.
                    If .processEmailPage(EmailV2.EmailType.AttendeeStatusChange, Nothing, Nothing, False, data) > 0 Then
                        .sendMail("", "", 0, "", 0, True)
                    End If
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes a meeting after the same edit-rights check used for saving, telling attendees unless
    ''' noEmail is set.
    ''' </summary>
    Function deleteMeeting(request As ASObject) As ASObject
        If initRequest(request) Then
            Dim calendarKey As Long = u.OverrideBlank(parms("meeting")("CalendarKey"), 0, "")
            If Not userUpdateAllowed(calendarKey) Then
                Return setResponseAccessDenied()
            End If

            ' The noEmail flag is written into the meeting object itself, since that object is
            ' what cal.deleteMeeting receives.
            Dim noEmail As Boolean = u.OverrideBlank(parms("noEmail"), False, "")
            'So if the parents delete has been called, the parent email will already be sent out and embedded into the recurringBuff in PBX.  If noEmail check is called there it will not look in recurringBuff again when the children are called to be deleted.
            parms("meeting")("noEmail") = noEmail

            'Get a list of attendees
            If parms("attendees") Is Nothing Then
                ' When the client sends no attendee list, the stored attendees are loaded so they
                ' can still be notified; any failure is reported as -103.
                If Not cal.deleteMeeting(parms("meeting"), cal.getAttendees(calendarKey)) Then
                    appendError("-103") 'Error deleting event
                End If
            Else
                If Not cal.deleteMeeting(parms("meeting"), New AttendeeList(parms("organizer"), parms("attendees"), parms("resources"))) Then
                    appendError("-103") 'Error deleting event
                End If
            End If
            Return setResponse()
        End If
        Return response
    End Function

    ''' <summary>
    ''' Hands the meeting, attendees and notification flags straight to cal.sendNotifications; all
    ''' flags default to False.
    ''' </summary>
    Function sendNotifications(request As ASObject) As ASObject
        If initRequest(request) Then
            cal.sendNotifications(parms("meeting"), parms("attendees"), u.OverrideBlank(parms("sendToAll"), False, ""), parms("sendToList"), u.OverrideBlank(parms("reloadAttendees"), False, ""), u.OverrideBlank(parms("newCalendarEvent"), False, ""), u.OverrideBlank(parms("growlOnly"), False, ""))
            Return setResponse()
        End If
        Return response
    End Function

    'This is used in add attendee screens and is also manually loaded from ManageQueries
    Function getAddAttendeeList(request As ASObject) As ASObject
        ' Returns candidates for the add-attendee screen; the rows for groups and resources get a
        ' UserKey copy of their own key so the client can treat every type as users.
        If initRequest(request) Then
            Select Case CShort(u.OverrideBlank(parms("type"), 0, ""))
                Case STAFF
                    Dim tbl As DataTable = LookupUtils.initLoadTable("tUser", userKey, companyKey, db)
                    Dim view As DataView = tbl.DefaultView
                    ' Only active users are listed; searchText narrows by full name.
                    view.RowFilter = "Active = 1"
                    If u.OverrideBlank(parms("searchText")) <> "" Then
                        ' Single quotes are doubled for the DataView filter, so a search for
                        ' O'Neil becomes LIKE '%O''Neil%'.
                        view.RowFilter = "Active = 1 AND UserFullName LIKE '%" & u.OverrideBlank(parms("searchText")).Replace("'", "''") & "%'"
                    End If
                    addTable(view.ToTable(), "table")
                ' Both distribution group types return the whole group table; the Personal column
                ' is left for the client to filter.
                Case GLOBAL_DISTRIBUTION_GROUPS, PERSONAL_DISTRIBUTION_GROUPS
                    Dim rslt As Array = u.getArrayFromDataTable(LookupUtils.initLoadTable("tDistributionGroup", userKey, companyKey, db))
                    For Each rw As ASObject In rslt
                        rw("UserKey") = rw("DistributionGroupKey")
                    Next
                    data("table") = rslt
                Case CONTACTS
                    ' Contact search honours the company's contact-folder setting and the caller's
                    ' right to see other users' contacts, and can be limited to one company.
                    Dim prefs As ASObject = permissions.loadPreferences(companyKey, "UseContactFolders")
                    Dim rr As New RemoteObjectRequest(companyKey, userKey)
                    rr.clearParams()
                    rr.addParam("searchMode", "contacts")
                    rr.addParam("useContactFolders", (u.OverrideBlank(prefs("UseContactFolders"), 0, "") = 1))
                    rr.addParam("folders", LookupUtils.getFolders("tCMFolderContact", companyKey, userKey, permissions, db))
                    rr.addParam("viewOtherContactsRight", hasRight("viewOtherContacts"))
                    rr.addParam("requireCompany", False)
                    rr.addParam("restictCompanyKey", u.OverrideBlank(parms("contactCompanyKey"), 0, ""))
                    rr.addParam("activeOnly", True)
                    rr.addParam("fullUsersOnly", False)
                    rr.addParam("value", u.OverrideBlank(parms("searchText")))
                    Dim cfn As New GALTEVIO.Framework.CommonFunctions.Lookup
                    Dim rslt As ASObject = cfn.contact(rr)
                    addTable(u.getDataTable(rslt, "table"), "table")
                Case RESOURCES
                    Dim rslt As Array = u.getArrayFromDataTable(LookupUtils.initLoadTable("tCalendarResource", userKey, companyKey, db))
                    For Each rw As ASObject In rslt
                        ' Resource keys are copied into UserKey the same way as distribution group
                        ' keys.
                        rw("UserKey") = rw("CalendarResourceKey")
                    Next
                    data("table") = rslt
                Case PROJECT_TYPE
                    db.RemoveParameters(False)
                    db.AddParameter("@ProjectKey", u.OverrideBlank(parms("projectKey"), 0, ""), Nothing, Nothing)
                    ' Project type returns the project's diary team rows.
                    addTable(db.ExecuteDataTable("sptActivityGetDiaryTeam"), "table")
                Case TEAM
                    '@TeamKey, @SearchText = NULL, @SortByLastname = 1, @IncludeOwner = 0
                    db.RemoveParameters(False)
                    ' Only @TeamKey is set; the procedure's other parameters keep their defaults.
                    db.AddParameter("@TeamKey", u.OverrideBlank(parms("teamKey"), 0, ""), Nothing, Nothing)
                    addTable(db.ExecuteDataTable("sptTeamUserGetList"), "table")
            End Select
            Return setResponse()
        End If
        Return response
    End Function

    ''' <summary>
    ''' Returns cal.getRecurrenceDscription's text for the meeting sent in.
    ''' </summary>
    Function getRecurrenceDescription(ByVal request As ASObject) As ASObject
        If initRequest(request) Then
            response("RecurrenceDescription") = cal.getRecurrenceDscription(parms("meeting"))
            Return setResponse()
        End If
        Return response
    End Function

    ''' <summary>
    ''' cal.getDistributionGroupUsers gets both the current attendee list and the selected groups,
    ''' and its result is returned as list.
    ''' </summary>
    Function getDistributionGroupUsers(request As ASObject) As ASObject
        If initRequest(request) Then
            data("list") = cal.getDistributionGroupUsers(parms("currentList"), parms("selectedGroups"))
            Return setResponse()
        End If
        Return response
    End Function

    ''' <summary>
    ''' Returns the organizer's user row and time zone name; only the base request check runs, so no
    ''' Calendar is built and no calendar right is checked.
    ''' </summary>
    Function getOrganizerDefaults(request As ASObject) As ASObject
        If MyBase.initRequest(request) Then
            Dim fun As New Functions
            data("defaults") = u.getASObjectFromDataRow(fun.GetUserRow(u.OverrideBlank(parms("OrganizerKey"), 0, "")), False)
            Dim timeZone As New TimeZoneUtil
            ' A user without TimeZoneIndex gets the zone name for index 35.
            data("defaults")("TimeZoneName") = timeZone.TimeZoneName(u.OverrideBlank(data("defaults")("TimeZoneIndex"), 35, ""))
            Return setResponse()
        End If
        Return response
    End Function

    ''' <summary>
    ''' Builds each attendee's busy list for one day and reports whether any clash with the meeting,
    ''' after the usual edit-rights check.
    ''' </summary>
    Function getAttendeeCalendarList(request As ASObject) As ASObject
        If initRequest(request) Then
            If Not userUpdateAllowed(u.OverrideBlank(parms("meeting")("CalendarKey"), 0, "")) Then
                Return setResponseAccessDenied()
            End If
            Dim eventData As ASObject = parms("meeting")
            Dim scheduleList As Array = parms("schedule")

            Dim schDate As Date
            ' The day shown is scheduleDate when valid, otherwise the meeting's start date.
            If IsDate(parms("scheduleDate")) Then
                schDate = parms("scheduleDate")
            Else
                schDate = eventData("EventStart")
            End If

            ' The window runs from midnight of that day to the next midnight, so a meeting at
            ' 15:00 on the 9th is checked against the whole of the 9th.
            Dim startDate As New Date(schDate.Year, schDate.Month, schDate.Day, 0, 0, 0)
            Dim endDate As Date = startDate.AddDays(1)

            Dim al As AttendeeCalendarList

            'When we are doing it from IAdmin, attendees needs to be filter by scheduleList
            'so let's reuse the public version of getAttendeeCalendarList here instead of building this ArrayList twice

            'Do we have a list or is there something existing in the DB?
            If scheduleList Is Nothing Then
                Dim orgData As ASObject = parms("organizer")
                ' Commas in the organizer's icon are replaced with spaces before the organizer is
                ' put first in the list.
                orgData("icon") = u.OverrideBlank(orgData("icon")).Replace(",", " ")
                Dim al2 As New ArrayList
                al2.Add(orgData)

                If parms("attendees") IsNot Nothing Then
                    al2.AddRange(parms("attendees"))
                End If
                ' With no schedule list the organizer and attendees from the form are used.
                al = cal.getAttendeeCalendarList(al2.ToArray(), u.OverrideBlank(eventData("CalendarKey"), 0, ""), u.OverrideBlank(eventData("ParentKey"), 0, ""), u.OverrideBlank(eventData("AllDayEvent"), 0, ""), eventData("EventStart"), eventData("EventEnd"), startDate, endDate)
            Else
                ' A schedule list from the client, such as the admin schedule view, is used as
                ' sent, without the organizer being added.
                al = cal.getAttendeeCalendarList(scheduleList, u.OverrideBlank(eventData("CalendarKey"), 0, ""), u.OverrideBlank(eventData("ParentKey"), 0, ""), u.OverrideBlank(eventData("AllDayEvent"), 0, ""), eventData("EventStart"), eventData("EventEnd"), startDate, endDate)
            End If

            ' Only the attendees and the conflict flag are returned from the AttendeeCalendarList.
            data("list") = al.attendees
            data("conflictsExists") = al.conflictsExist
            Return setResponse()
        End If
        Return response
    End Function

    ''' <summary>
    ''' Runs a sync for the caller; any exception becomes one generic error and the call still
    ''' returns normally.
    ''' </summary>
    Function googleSync(request As ASObject) As ASObject
        If initRequest(request) Then
            Try
                Dim sm As New GALTEVIO.Framework.Sync.SyncManager
                sm.processSync(New RemoteObjectRequest(companyKey, userKey))
            Catch ex As Exception
                appendError("There was an error syncing")
            End Try
            Return setResponse()
        End If
        Return response
    End Function

    ''' <summary>
    ''' Loads the settings for one calendar: resource and publish calendars return early with their
    ''' iCal feed details, ordinary folders are checked for rights and then given offices,
    ''' pull-feed, CalDAV, sync, security and sync-folder data, and key 0 yields defaults for a new
    ''' calendar.
    ''' </summary>
    Function getCalendarSettings(request As ASObject) As ASObject
        If initRequest(request) Then
            Dim cmFolderKey As Long = u.OverrideBlank(parms("CMFolderKey"), 0, "")
            Dim colorOnly As Boolean = u.OverrideBlank(parms("colorOnly"), False, "")
            Dim isResource As Boolean = u.OverrideBlank(parms("isResource"), False, "")
            Dim isPublish As Boolean = u.OverrideBlank(parms("isPublish"), False, "")
            Dim isNewPublic As Boolean = u.OverrideBlank(parms("newPublic"), False, "")
            Dim resp As ASObject
            Dim rw As DataRow
            If cmFolderKey > 0 Then
                ' Resource calendars return at this point, skipping the rights checks and folder
                ' detail below.
                If isResource Then
                    resp = cal.getDisplayResourceCalendar(cmFolderKey)
                    resp("IsResource") = True
                    'Check for a valid ical feed url and clear the token
                    Dim iCalFeedURL As String = getiCalFeedURL(cmFolderKey, , "resource")
                    ' A feed URL longer than 255 characters is reported as an error and left off
                    ' the settings.
                    If iCalFeedURL.Length > 255 Then
                        appendError("Error getting iCal Feed URL")
                    Else
                        resp("iCalFeedURL") = iCalFeedURL
                    End If
                    'Get iCalFeedLog entry to populate iCalFeedLastPull and iCalFeedRemoteHost
                    Dim log As Array = getFeedLog(cmFolderKey, "resource")
                    ' Only the first log row is used; its pull time is converted to the caller's
                    ' zone and shown with the remote host.
                    If log IsNot Nothing Then
                        If log.Length > 0 Then
                            Dim iCalFeedLog As ASObject = log(0)
                            If IsDate(iCalFeedLog("PullTimeStamp")) Then
                                Dim pullTimeStamp As Date = u.ToLocalTime(iCalFeedLog("PullTimeStamp"), timeZoneIndex, , , False)
                                resp("iCalFeedLastPull") = pullTimeStamp
                                resp("iCalFeedRemoteHost") = u.OverrideBlank(iCalFeedLog("RemoteHost"))
                            End If
                        End If
                    End If

                    data("settings") = resp
                    Return setResponse()
                End If

                ' Publish calendars are handled like resources but with their own feed entity.
                If isPublish Then
                    resp = cal.getDisplayPublishCalendar(cmFolderKey)
                    resp("IsPublish") = True
                    'Check for a valid ical feed url and clear the token
                    Dim iCalFeedURL As String = getiCalFeedURL(cmFolderKey, , "publish")
                    If iCalFeedURL.Length > 255 Then
                        appendError("Error getting iCal Feed URL")
                    Else
                        resp("iCalFeedURL") = iCalFeedURL
                    End If
                    'Get iCalFeedLog entry to populate iCalFeedLastPull and iCalFeedRemoteHost
                    Dim log As Array = getFeedLog(cmFolderKey, "publish")
                    If log IsNot Nothing Then
                        If log.Length > 0 Then
                            Dim iCalFeedLog As ASObject = log(0)
                            If IsDate(iCalFeedLog("PullTimeStamp")) Then
                                Dim pullTimeStamp As Date = u.ToLocalTime(iCalFeedLog("PullTimeStamp"), timeZoneIndex, , , False)
                                resp("iCalFeedLastPull") = pullTimeStamp
                                resp("iCalFeedRemoteHost") = u.OverrideBlank(iCalFeedLog("RemoteHost"))
                            End If
                        End If
                    End If

                    data("settings") = resp
                    Return setResponse()
                End If

                'Protect this information if user does not have rights
                'Check for right here
                Dim rights As Integer = cal.getCalendarRights(cmFolderKey)
                ' approval becomes True only when an edit is allowed solely through the folder's
                ' approval setting.
                Dim approval As Boolean = False

                ' Colour-only requests need rights of at least 1; a full settings view needs 2, or
                ' 1 on a folder with Approval = 1.
                If colorOnly Then
                    If rights < 1 Then
                        Return setResponseAccessDenied()
                    End If
                Else
                    If rights < 2 Then
                        ' For example rights 1 on a folder with Approval 1 passes with approval
                        ' True, while rights 1 without approval and rights 0 are both denied.
                        If rights = 1 Then
                            'Check for approval
                            db.RemoveParameters(False)
                            db.AddParameter("@CMFolderKey", cmFolderKey, Nothing, Nothing)
                            db.AddParameter("@CompanyKey", companyKey, Nothing, Nothing)
                            db.AddParameter("@FolderOnly", 1, Nothing, Nothing)
                            rw = db.ExecuteDataRow("sptCMFolderGet")
                            If rw IsNot Nothing Then
                                If u.OverrideNull(rw("Approval"), 0) = 1 Then
                                    approval = True
                                End If
                            End If
                            If approval = False Then
                                Return setResponseAccessDenied()
                            End If
                        Else
                            Return setResponseAccessDenied()
                        End If
                    End If
                End If

                ' A Nothing result from getDisplayCalendar is turned into access denied below.
                resp = cal.getDisplayCalendar(cmFolderKey)
                resp("approval") = approval
            Else
                'Store this information in the Calendar Section update the app calendar with these settings
                resp = New ASObject

                ' New calendars get key 0, the next unused default colour, no meetings and the
                ' caller's zone for pulled feeds.
                resp("CMFolderKey") = 0

                Dim calList As Array = cal.getAppCalendarList(False)
                Dim useCals As New UserSelectedCalendars(calList)

                resp("CalendarColor") = useCals.nextDefaultColor(cal.defaultColorList)
                resp("MeetingsExist") = 0
                ' A new public calendar starts with the company colour equal to its own colour and
                ' is visible.
                If isNewPublic Then
                    resp("CompanyColor") = resp("CalendarColor")
                    resp("IsPublic") = 1
                    resp("Display") = 1
                End If
                resp("PullTimeZoneIndex") = timeZoneIndex
                Dim timeZone = New TimeZoneUtil
                resp("TimeZoneDescription") = timeZone.TimeZoneName(timeZoneIndex)
                data("settings") = resp
                Return setResponse()
            End If

            If resp Is Nothing Then
                Return setResponseAccessDenied()
            End If

            ' A calendar is treated as public exactly when its Section is "Public Calendars".
            resp("IsPublic") = (u.OverrideBlank(resp("Section")) = "Public Calendars")

            If CBool(resp("IsPublic")) Then
                ' Office keys are joined with "," and names with "|", for example keys 3 and 7
                ' give "3,7" and "North|South".
                Dim office As String = ""
                Dim officeName As String = ""
                db.RemoveParameters(False)
                db.AddParameter("@CMFolderKey", cmFolderKey, Nothing, Nothing)
                Dim rslt As DataView = db.ExecuteDataView("sptCMFolderOfficeGet")
                If db.Populated Then
                    For Each rw2 As DataRowView In rslt
                        If office.Length > 0 Then
                            office &= ","
                            officeName &= "|"
                        End If
                        office &= u.OverrideNull(rw2("OfficeKey"), 0).ToString()
                        officeName &= u.OverrideNull(rw2("OfficeName"))
                    Next
                End If
                resp("OfficeKeys") = office
                resp("OfficeNames") = officeName
            Else
                ' For the caller's own calendar the user's default colour and the calendar colour
                ' are both returned in lower case.
                If resp("UserKey") = userKey Then
                    Dim rw3 As DataRow = fun.GetUserRow(userKey)
                    If rw3 IsNot Nothing Then
                        resp("DefaultCalendarColor") = u.OverrideNull(rw3("DefaultCalendarColor")).ToLower()
                        resp("CalendarColor") = u.OverrideBlank(resp("CalendarColor")).ToLower()
                    End If
                End If
            End If

            ' Pull Calendar Information
            db.RemoveParameters(False)
            db.AddParameter("@CMFolderKey", cmFolderKey, Nothing, Nothing)
            ' With no pull-settings row the fields from getDisplayCalendar stay as they were.
            Dim resultsSet As DataRow = db.ExecuteDataRow("sptCMFolderGetPullCalendarSettings")
            If resultsSet IsNot Nothing Then
                resp("PullCalendar") = u.OverrideNull(resultsSet("PullCalendar"), 0)
                resp("PullCalendarFeedURL") = u.OverrideNull(resultsSet("PullCalendarFeedURL"))
                resp("MeetingsExist") = u.OverrideNull(resultsSet("MeetingsExist"), 0)
                If IsDate(resultsSet("PullProcessEnd")) Then
                    resp("PullProcessEnd") = u.ToLocalTime(resultsSet("PullProcessEnd"), timeZoneIndex, , , False)
                End If
                resp("PullStatus") = u.OverrideNull(resultsSet("PullStatus"))
                resp("PullMeetingCount") = u.OverrideNull(resultsSet("PullMeetingCount"), 0)
                resp("PullBlockout") = u.OverrideNull(resultsSet("PullBlockout"), 0)
                resp("PullProjectFromDescription") = u.OverrideNull(resultsSet("PullProjectFromDescription"), 0)
                resp("ShareIncludeDescription") = u.OverrideNull(resultsSet("ShareIncludeDescription"), 0)
                resp("PullMonths") = u.OverrideNull(resultsSet("PullMonths"), 0)
                ' PullTimeZoneIndex falls back to the caller's zone, and its name is resolved from
                ' whichever index results.
                resp("PullTimeZoneIndex") = u.OverrideNull(resultsSet("PullTimeZoneIndex"), timeZoneIndex)
                Dim timeZone = New TimeZoneUtil
                resp("TimeZoneDescription") = timeZone.TimeZoneName(resp("PullTimeZoneIndex"))
            End If

            'Check for a valid ical feed url and clear the token
            If u.OverrideBlank(resp("PullCalendar"), 0, "") = 0 Then
                ' The iCal feed is offered only for calendars that do not pull from an outside
                ' feed.
                Dim iCalFeedURL As String = getiCalFeedURL(cmFolderKey)
                If iCalFeedURL.Length > 255 Then
                    appendError("Error getting iCal Feed URL")
                Else
                    resp("iCalFeedURL") = iCalFeedURL
                End If
                'Get iCalFeedLog entry to populate iCalFeedLastPull and iCalFeedRemoteHost
                Dim log As Array = getFeedLog(cmFolderKey)
                If log IsNot Nothing Then
                    If log.Length > 0 Then
                        Dim iCalFeedLog As ASObject = log(0)
                        If IsDate(iCalFeedLog("PullTimeStamp")) Then
                            Dim pullTimeStamp As Date = u.ToLocalTime(iCalFeedLog("PullTimeStamp"), timeZoneIndex, , , False)
                            resp("iCalFeedLastPull") = pullTimeStamp
                            resp("iCalFeedRemoteHost") = u.OverrideBlank(iCalFeedLog("RemoteHost"))
                        End If
                    End If
                End If
            End If

            ' The CalDAV address is the public site address, "caldav/", the owner's UserID and the
            ' URL-encoded folder name with spaces made underscores, so "Team Events" becomes
            ' "Team_Events".
            resp("CalDAVUrl") = u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "caldav/" & u.OverrideBlank(resp("UserID")) & "/" & System.Web.HttpContext.Current.Server.UrlEncode(u.OverrideBlank(resp("FolderName")).Replace(" ", "_"))

            'Get the LastSync information, only if it is being synced
            If u.OverrideBlank(resp("FolderID")).Length > 0 Then
                ' GoogleLastSync is fetched only when the folder has a FolderID.
                Dim rw4 As DataRow
                db.RemoveParameters(False)
                db.AddParameter("@CMFolderKey", u.OverrideBlank(resp("CMFolderKey"), 0, ""), Nothing, Nothing)
                db.AddParameter("@CompanyKey", companyKey, Nothing, Nothing)
                db.AddParameter("@FolderOnly", 1, Nothing, Nothing)
                rw4 = db.ExecuteDataRow("sptCMFolderGet")
                If rw4 IsNot Nothing Then
                    resp("GoogleLastSync") = rw4("GoogleLastSync")
                End If
            End If

            data("settings") = resp

            'Sync Direction Label
            Select Case u.OverrideBlank(resp("SyncDirection"), 1, "")
                ' SyncDirection defaults to 1, so a folder with none shows "Both".
                Case 1
                    resp("SyncDirectionLabel") = "Both"
                Case 2
                    resp("SyncDirectionLabel") = "From Evrebex"
                Case 3
                    resp("SyncDirectionLabel") = "To Evrebex"
            End Select

            'Security Info
            db.RemoveParameters(False)
            db.AddParameter("@CMFolderKey", cmFolderKey, Nothing, Nothing)
            Dim ds As DataSet = db.ExecuteDataset("sptCMFolderSecurityGet")
            If ds IsNot Nothing Then
                ' Security groups and users are added only when the procedure returns at least two
                ' tables.
                If ds.Tables.Count >= 2 Then
                    addTable(ds.Tables(0), "securityGroups")
                    addTable(ds.Tables(1), "users")
                End If
            End If

            'get available exchange folders based on this appUser's  syncFolderKey, display the name for text label
            Dim syncFolderKey As Long = u.OverrideBlank(resp("SyncFolderKey"), 0, "")
            db.RemoveParameters(False)
            db.AddParameter("@CompanyKey", companyKey, Nothing, Nothing)
            db.AddParameter("@Entity", "tCalendar", Nothing, Nothing)
            db.AddParameter("@UserKey", u.OverrideBlank(resp("UserKey"), 0, ""), Nothing, Nothing)
            db.AddParameter("@SyncFolderKey", syncFolderKey, Nothing, Nothing)
            ' The sync-folder lookup gets a "Do Not Sync" entry with key 0 in front of the
            ' returned folders.
            Dim mySyncFolder As Array = LookupUtils.packageLookupList(db.ExecuteDataTable("sptSyncFolderGetListForFolderEdit"), "SyncFolderName", "SyncFolderKey", , , , , , , , "[{SyncFolderKey:0, SyncFolderName:'Do Not Sync', SyncApp:0}]", , , , "Is Blank")
            ' The name comes from the lookup's "k" key and "l" label entries; if no entry matches,
            ' SyncFolderName stays unset.
            If syncFolderKey = 0 Then
                resp("SyncFolderName") = "Do Not Sync"
            Else
                For Each eachSyncFolder As ASObject In mySyncFolder
                    If u.OverrideBlank(eachSyncFolder("k"), 0, "") = syncFolderKey Then
                        resp("SyncFolderName") = u.OverrideBlank(eachSyncFolder("l"))
                    End If
                Next
            End If

            data("exchangeFolders") = mySyncFolder

            Return setResponse()
        End If
        Return response
    End Function

    ''' <summary>
    ''' Issues a fresh iCal feed URL for a folder with the old token cleared; entity defaults to
    ''' "calendar".
    ''' </summary>
    Function cleariCalFeedURL(request As ASObject) As ASObject
        If initRequest(request) Then
            data("iCalFeedURL") = getiCalFeedURL(u.OverrideBlank(parms("folderKey"), 0, ""), True, u.OverrideBlank(parms("entity"), "calendar"))
            Return setResponse()
        End If
        Return response
    End Function

    ''' <summary>
    ''' Returns Sync.iCalFeed's URL for the caller and company; callers treat results over 255
    ''' characters as errors.
    ''' </summary>
    Private Function getiCalFeedURL(ByVal folderKey As Long, Optional ByVal clearToken As Boolean = False, Optional entity As String = "calendar") As String
        Return Sync.iCalFeed.getiCalFeedURL(userKey, companyKey, folderKey, entity, clearToken)
    End Function

    ''' <summary>
    ''' Returns the feed log rows for the entity and folder; callers use only the first row.
    ''' </summary>
    Private Function getFeedLog(folderKey As Long, Optional entity As String = "calendar") As Array
        Return Sync.iCalFeed.getFeedLog(entity, folderKey)
    End Function


    ''' <summary>
    ''' Saves calendar settings: colour-only requests change just the caller's display colour, while
    ''' full saves check rights, clean the name, normalise colours, write the folder, replace
    ''' security and office links and can refresh a pulled feed.
    ''' </summary>
    Function updateCalendarSettings(request As ASObject) As ASObject
        If initRequest(request) Then
            Dim rw As ASObject = parms("settings")
            'FolderName check
            Dim folderName As String = u.OverrideBlank(rw("FolderName"))
            Dim cmFolderKey As Long = u.OverrideBlank(rw("CMFolderKey"), 0, "")
            Dim isPublic As Boolean = u.OverrideBlank(rw("IsPublic"), False, "")
            Dim colorOnly As Boolean = u.OverrideBlank(parms("colorOnly"), False, "")
            Dim isResource As Boolean = u.OverrideBlank(parms("isResource"), False, "")
            Dim isPublish As Boolean = u.OverrideBlank(parms("isPublish"), False, "")

            If colorOnly Then
                db.RemoveParameters(False)
                db.AddParameter("@UserKey", userKey)
                ' Publish wins over resource: isPublish picks tPublishCalendar, else isResource
                ' picks tCalendarResource, else tCMFolder.
                db.AddParameter("@Entity", IIf(isPublish, "tPublishCalendar", IIf(isResource, "tCalendarResource", "tCMFolder")))
                db.AddParameter("@EntityKey", u.OverrideBlank(rw("CMFolderKey"), 0, ""))
                db.AddParameter("@CalendarColor", u.OverrideBlank(rw("CalendarColor")))
                db.AddParameter("@WhiteText", u.OverrideBlank(rw("WhiteText"), 0, ""))
                db.ExecNonQuery("sptAppCalendarUpdateColor")
                Return setResponse()
            Else
                'Protect this information unless user has rights
                'Public logic
                If isPublic Then
                    If Not hasRight("foldersCalendar") Then
                        Return setResponseAccessDenied()
                    End If
                Else
                    ' A new private calendar (key 0) needs no folder right; an existing one needs
                    ' rights of exactly 2, and public calendars need foldersCalendar.
                    If cmFolderKey > 0 Then
                        If Not cal.getCalendarRights(cmFolderKey) = 2 Then
                            Return setResponseAccessDenied()
                        End If
                    End If
                End If

                'safe check against database constraint - "tCMFolder_UX1"
                folderName = safeCalendarName(folderName)
                'filter apps names that get through the safty filter
                If folderName.ToLower() = "activities" Then
                    appendError("-202") 'Not a valid conference calendar name
                End If

                ' Blank colours get the next default colour and short forms are expanded, so both
                ' go to the database as full hex.
                Dim color As String = getValidColor(u.OverrideBlank(rw("CalendarColor")).ToLower())
                Dim companyColor As String = getValidColor(u.OverrideBlank(rw("CompanyColor")).ToLower())
                ' Any error so far, including the -202 name check, skips the whole write but still
                ' returns a response.
                If Not errorsExist Then
                    db.RemoveParameters(False)
                    db.AddParameter("@CMFolderKey", cmFolderKey)
                    db.AddParameter("@FolderName", folderName)
                    db.AddParameter("@UserKey", userKey)
                    db.AddParameter("@OwnerUserKey", u.OverrideBlank(rw("UserKey"), 0, ""))
                    db.AddParameter("@CompanyKey", companyKey)
                    db.AddParameter("@BlockoutAttendees", u.OverrideBlank(rw("BlockoutAttendees"), 0, ""))
                    db.AddParameter("@CalendarColor", color)
                    db.AddParameter("@WhiteText", u.OverrideBlank(rw("WhiteText"), 0, ""))
                    db.AddParameter("@CompanyColor", companyColor)
                    db.AddParameter("@IsPublic", u.DBBoolValue(isPublic))
                    db.AddParameter("@Display", u.OverrideBlank(rw("Display"), 0, ""))
                    db.AddParameter("@PullCalendar", u.OverrideBlank(rw("PullCalendar"), 0, ""))
                    db.AddParameter("@PullCalendarFeedURL", u.OverrideBlank(rw("PullCalendarFeedURL")))
                    db.AddParameter("@PullBlockout", u.OverrideBlank(rw("PullBlockout"), 0, ""))
                    db.AddParameter("@PullTimeZoneIndex", u.OverrideBlank(rw("PullTimeZoneIndex"), 35, ""))
                    db.AddParameter("@PullProjectFromDescription", u.OverrideBlank(rw("PullProjectFromDescription"), 0, ""))
                    db.AddParameter("@ShareIncludeDescription", u.OverrideBlank(rw("ShareIncludeDescription"), 0, ""))
                    db.AddParameter("@PullMonths", u.OverrideBlank(rw("PullMonths"), 0, ""))
                    db.AddParameter("@CalendarTypeKey", u.DBValue(u.OverrideBlank(rw("CalendarTypeKey"), 0, ""), 0))
                    db.ExecNonQuery("sptCMFolderUpdateCalendarSettings")
                    ' ReturnValue carries the folder key, which for a new calendar is the key just
                    ' created, so security and offices below attach to the right folder.
                    cmFolderKey = db.ReturnValue
                    updateSecurityOnFolder(cmFolderKey, New DataManager(parms("securityGroups")), New DataManager(parms("users")))

                    db.RemoveParameters(False)
                    db.AddParameter("@CMFolderKey", cmFolderKey)
                    ' All office links are dropped before the submitted ones are inserted, so an
                    ' empty OfficeKeys leaves the folder with none.
                    db.ExecNonQuery("sptCMFolderOfficeDelete")

                    ' Empty pieces are skipped, so "3,,7" inserts offices 3 and 7.
                    Dim officeKeys() As String = u.OverrideBlank(rw("OfficeKeys")).Split(",")
                    For Each officeKey As String In officeKeys
                        If officeKey.Length > 0 Then
                            db.RemoveParameters(False)
                            db.AddParameter("@CMFolderKey", cmFolderKey)
                            db.AddParameter("@OfficeKey", u.OverrideBlank(officeKey, 0, ""))
                            db.ExecNonQuery("sptCMFolderOfficeInsert")
                        End If
                    Next

                    'handle pull calendar option
                    If u.OverrideBlank(rw("PullCalendar"), 0, "") = 1 Then
                        ' Turning on pulling refreshes the feed at once, using the saved folder
                        ' key.
                        Dim obj As New Sync.PullCalendar(cmFolderKey, userKey, companyKey, timeZoneIndex)
                        obj.refreshFeed()
                    End If

                End If
                Return setResponse()
            End If
        End If
        Return response
    End Function

    ''' <summary>
    ''' Replaces characters in calendar names and trims leading spaces; for example "R&amp;D: Q1"
    ''' becomes "R_and_D_ Q1" and "(Team)" becomes "Team ".
    ''' </summary>
    Private Function safeCalendarName(folderName As String) As String
        Return folderName.Replace("&", "_and_").Replace("%", "_percent_").Replace("$", "_").Replace("*", "-").Replace(":", "_").Replace(";", "_").Replace("#", "_").Replace("""", "_").Replace("<", "_").Replace(">", "_").Replace("?", "_").Replace("\", "_").Replace("/", "_").Replace("|", " ").Replace("'", "_").Replace("(", " ").Replace(")", " ").Replace("+", " ").Replace(",", "_").TrimStart(" ")
    End Function

    ''' <summary>
    ''' Returns a "#"-prefixed colour: blank input takes the next unused default colour, a missing
    ''' "#" is added and three-digit colours double each digit, so "f0a" becomes "#ff00aa".
    ''' </summary>
    Private Function getValidColor(color As String) As String
        If color.Length = 0 Then
            Dim calList As Array = cal.getAppCalendarList(False)
            Dim useCals As New UserSelectedCalendars(calList)
            color = useCals.nextDefaultColor(cal.defaultColorList)
        End If
        If color.IndexOf("#") <> 0 Then
            color = "#" & color
        End If
        ' Length 4 means "#" plus three digits; any other length is returned unchanged.
        If color.Length = 4 Then
            color = "#" & color.Substring(1, 1) & color.Substring(1, 1) & color.Substring(2, 1) & color.Substring(2, 1) & color.Substring(3, 1) & color.Substring(3, 1)
        End If
        Return color
    End Function

    ''' <summary>
    ''' Turns a row's CanEdit into stored rights: CanEdit 1 gives view and add, anything else gives
    ''' view only, and deleting clears both.
    ''' </summary>
    Private Sub setCanAddView(item As ASObject, Optional deleting As Boolean = False)
        If deleting Then
            item("CanView") = 0
            item("CanAdd") = 0
        Else
            If u.OverrideBlank(item("CanEdit"), 0, "") = 1 Then
                item("CanView") = 1
                item("CanAdd") = 1
            Else
                item("CanView") = 1
                item("CanAdd") = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes group and user rights for a folder through one update procedure; deleted rows are
    ''' sent with both rights at 0 rather than removed.
    ''' </summary>
    Private Sub updateSecurityOnFolder(folderKey As Long, securityGroups As DataManager, users As DataManager)
        Dim group As ASObject
        Dim al As New ArrayList
        With securityGroups
            For Each group In .insertedItems
                setCanAddView(group)
                al.Add(group)
            Next
            For Each group In .updatedItems
                setCanAddView(group)
                al.Add(group)
            Next
            For Each group In .deletedItems
                setCanAddView(group, True)
                al.Add(group)
            Next
        End With
        ' Each group row is written with its SecurityGroupKey and the rights set above.
        For Each group In al
            db.RemoveParameters(False)
            db.AddParameter("@CMFolderKey", folderKey)
            db.AddParameter("@Entity", "tSecurityGroup")
            db.AddParameter("@EntityKey", u.OverrideBlank(group("SecurityGroupKey"), 0, ""))
            db.AddParameter("@CanView", u.OverrideBlank(group("CanView"), 0, ""))
            db.AddParameter("@CanAdd", u.OverrideBlank(group("CanAdd"), 0, ""))
            db.ExecNonQuery("sptCMFolderSecurityUpdate")
        Next
        ' The list is emptied so the same ArrayList can collect the user rows.
        al.Clear()

        With users
            For Each user As ASObject In .insertedItems
                setCanAddView(user)
                al.Add(user)
            Next
            For Each user As ASObject In .updatedItems
                setCanAddView(user)
                al.Add(user)
            Next
            For Each user As ASObject In .deletedItems
                setCanAddView(user, True)
                al.Add(user)
            Next
        End With
        For Each user As ASObject In al
            db.RemoveParameters(False)
            db.AddParameter("@CMFolderKey", folderKey)
            db.AddParameter("@Entity", "tUser")
            db.AddParameter("@EntityKey", u.OverrideBlank(user("UserKey"), 0, ""))
            db.AddParameter("@CanView", u.OverrideBlank(user("CanView"), 0, ""))
            db.AddParameter("@CanAdd", u.OverrideBlank(user("CanAdd"), 0, ""))
            db.ExecNonQuery("sptCMFolderSecurityUpdate")
        Next
    End Sub

    ''' <summary>
    ''' Runs toggleCalendarDisplay for every item with a fresh request, sharing the phone flag.
    ''' </summary>
    Function toggleCalendarDisplayAll(request As ASObject) As ASObject
        If initRequest(request) Then
            Dim rr As New RemoteObjectRequest(companyKey, userKey)
            Dim res As ASObject
            Dim items As Array = parms("allItems")
            Dim phone As Boolean = u.OverrideBlank(parms("phone"), False, "")
            For i As Integer = 0 To items.Length - 1
                rr.clearParams()
                rr.addParam("item", items(i))
                rr.addParam("phone", phone)
                res = toggleCalendarDisplay(rr)
            Next
            Return setResponse()
        End If
        Return response
    End Function

    ''' <summary>
    ''' Sets one calendar's display flag for the caller, with a separate phone flag.
    ''' </summary>
    Function toggleCalendarDisplay(request As ASObject) As ASObject
        If initRequest(request) Then
            Dim item As ASObject = parms("item")
            db.RemoveParameters(False)
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@Entity", u.OverrideBlank(item("Entity")))
            db.AddParameter("@EntityKey", u.OverrideBlank(item("EntityKey"), 0, ""))
            db.AddParameter("@Display", u.OverrideBlank(item("Display"), 0, ""))
            db.AddParameter("@Phone", u.DBBoolValue(u.OverrideBlank(parms("phone"), False, "")))
            db.ExecNonQuery("sptAppCalendarToggleDisplay")
            Return setResponse()
        End If
        Return response
    End Function

    ''' <summary>
    ''' Re-reads a pulled feed for one folder and returns its stats.
    ''' </summary>
    Function refreshPullCalendar(request As ASObject) As ASObject
        If initRequest(request) Then
            Dim cmFolderKey As Long = u.OverrideBlank(parms("CMFolderKey"), 0, "")
            Dim obj As New Sync.PullCalendar(cmFolderKey, userKey, companyKey, timeZoneIndex)
            Dim stats As Sync.PullCalendar.FeedStats = obj.refreshFeed()
            data("stats") = stats.toASObject()
            Return setResponse()
        End If
        Return response
    End Function

    ''' <summary>
    ''' Removes sync records for a folder and user; a negative return value becomes an error.
    ''' </summary>
    Function cleanSync(request As ASObject) As ASObject
        If initRequest(request) Then
            Dim cmFolderKey As Long = u.OverrideNull(parms("CMFolderKey"), 0)
            Dim delUserKey As Long = u.OverrideNull(parms("UserKey"), 0)
            db.RemoveParameters(False)
            db.AddParameter("@CMFolderKey", cmFolderKey)
            db.AddParameter("@UserKey", delUserKey)
            db.AddParameter("@CompanyKey", companyKey)
            db.ExecNonQuery("sptSyncItemClean")
            If db.ReturnValue < 0 Then
                appendError("There was an error syncing")
            End If
            Return setResponse()
        End If
        Return response
    End Function

    ''' <summary>
    ''' Makes the given folder the caller's default calendar through cal.updateDefaultCalendar.
    ''' </summary>
    Function updateDefaultCalendar(request As ASObject) As ASObject
        If initRequest(request) Then
            Dim item As ASObject = parms("item")
            cal.updateDefaultCalendar(u.OverrideBlank(item("CMFolderKey"), 0, ""))
            Return setResponse()
        End If
        Return response
    End Function

    Function deleteCalendar(request As ASObject) As ASObject
        If initRequest(request) Then
            Dim settings As ASObject = parms("settings")
            Dim deleteOptions As ASObject = parms("deleteOptions")
            ' The delete option and move-to folder tell cal.deleteCalendar what to do with
            ' existing meetings; a False result becomes one error.
            If Not cal.deleteCalendar(u.OverrideBlank(settings("CMFolderKey")), u.OverrideBlank(settings("IsPublic"), False, ""), False, u.OverrideBlank(parms("sendNotifications"), False, ""), u.OverrideBlank(deleteOptions("Opt"), 0, ""), u.OverrideBlank(deleteOptions("MoveFolderKey"), 0, "")) Then
                appendError("Error deleting calendar")
            End If
            Return setResponse()
        End If
        Return response
    End Function

    ''' <summary>
    ''' Lists active security groups and users not already on the folder, each offered as view only.
    ''' </summary>
    Function getAddSecurityList(request As ASObject) As ASObject
        If initRequest(request) Then
            Dim existingSecurityGroups As Array = parms("existingSecurityGroups")
            Dim existingUsers As Array = parms("existingUsers")
            Dim hSecurity As New Hashtable
            Dim hKey As String
            For Each rw As ASObject In existingSecurityGroups
                ' Keys carry "sg" or "u" prefixes so group 5 and user 5 are tracked separately.
                hKey = "sg" & u.OverrideBlank(rw("SecurityGroupKey"), 0, "")
                If Not hSecurity.Contains(hKey) Then
                    hSecurity.Add(hKey, True)
                End If
            Next
            For Each rw As ASObject In existingUsers
                hKey = "u" & u.OverrideBlank(rw("UserKey"), 0, "")
                If Not hSecurity.Contains(hKey) Then
                    hSecurity.Add(hKey, True)
                End If
            Next
            db.RemoveParameters(False)
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@Active", 1)
            ' Only active groups are fetched for the company.
            Dim rslt As Array = getArrayFromDataTable(db.ExecuteDataTable("sptSecurityGroupGetCompanyList"))

            Dim tbl As DataTable = LookupUtils.initLoadTable("tUser", userKey, companyKey, db)
            Dim view As DataView = tbl.DefaultView
            ' Only active users are offered.
            view.RowFilter = "Active = 1"
            Dim rslt2 As Array = getArrayFromDataTable(view.ToTable())

            Dim al As New ArrayList
            Dim rw2 As ASObject
            ' Rows whose prefixed key is in the table are skipped, so existing members never
            ' reappear.
            For Each rw As ASObject In rslt
                If Not hSecurity.Contains("sg" & u.OverrideBlank(rw("SecurityGroupKey"), 0, "")) Then
                    rw2 = New ASObject
                    rw2("SecurityGroupKey") = u.OverrideBlank(rw("SecurityGroupKey"), 0, "")
                    rw2("GroupName") = u.OverrideBlank(rw("GroupName"))
                    rw2("CanView") = 1
                    rw2("CanEdit") = 0
                    rw2("EditLabel") = "view only"
                    al.Add(rw2)
                End If
            Next
            response("SecurityGroups") = al.ToArray()
            al = New ArrayList
            For Each rw As ASObject In rslt2
                If Not hSecurity.Contains("u" & u.OverrideBlank(rw("UserKey"), 0, "")) Then
                    rw2 = New ASObject
                    rw2("UserKey") = u.OverrideBlank(rw("UserKey"), 0, "")
                    rw2("UserName") = u.OverrideBlank(rw("UserName"))
                    rw2("CanView") = 1
                    rw2("CanEdit") = 0
                    rw2("EditLabel") = "view only"
                    al.Add(rw2)
                End If
            Next
            response("Users") = al.ToArray()
            Return setResponse()
        End If
        Return response
    End Function

    ''' <summary>
    ''' Returns calendars the user could add to their app list, excluding those already in it, split
    ''' into other people, public, resource and publish groups.
    ''' </summary>
    Function getAddCalendarList(request As ASObject) As ASObject
        If initRequest(request) Then
            Dim calList As Array = cal.getAppCalendarList(False)

            Dim visible As New Hashtable
            Dim visibleResource As New Hashtable
            Dim visiblePublish As New Hashtable
            Dim cmFolderKey As Long
            Dim sEntityKey As String
            Dim sEntity As String

            ' The app list is indexed by entity so each section checks against the right keys.
            For Each rw As ASObject In calList
                cmFolderKey = u.OverrideBlank(rw("EntityKey"), 0, "")
                sEntity = u.OverrideBlank(rw("Entity"))
                Select Case sEntity
                    Case "tCMFolder"
                        If Not visible.Contains(cmFolderKey.ToString()) Then
                            visible.Add(cmFolderKey.ToString(), True)
                        End If
                    Case "tCalendarResource"
                        If Not visibleResource.Contains(cmFolderKey.ToString()) Then
                            visibleResource.Add(cmFolderKey.ToString(), True)
                        End If
                    Case "tPublishCalendar"
                        If Not visiblePublish.Contains(cmFolderKey.ToString()) Then
                            visiblePublish.Add(cmFolderKey.ToString(), True)
                        End If
                End Select
            Next

            ' The available calendars carry a Section name that decides which group each row
            ' joins.
            Dim allList As Array = cal.getAvailableCalendars()

            Dim availPublic As New ArrayList
            Dim availResource As New ArrayList
            Dim availOther As New Hashtable
            Dim availPublish As New ArrayList

            Dim tempArrayList As ArrayList
            Dim uK As Long

            For Each rw As ASObject In allList
                cmFolderKey = u.OverrideBlank(rw("CMFolderKey"), 0, "")
                sEntity = u.OverrideBlank(rw("Section")).ToLower()
                Select Case sEntity
                    Case "public calendars"
                        If Not visible.Contains(cmFolderKey.ToString()) Then
                            availPublic.Add(rw)
                        End If
                    Case "resources"
                        ' Resource keys differ in sign between the two lists, so a CMFolderKey of
                        ' -5 matches an app entry with EntityKey 5; addAppCalendars flips the sign
                        ' the same way.
                        If Not visibleResource.Contains((cmFolderKey * -1).ToString()) Then
                            availResource.Add(rw)
                        End If
                    Case "other people"
                        If Not visible.Contains(cmFolderKey.ToString()) Then
                            ' Other people's calendars are grouped by owner so folder names can be
                            ' shown only when an owner has several.
                            uK = u.OverrideBlank(rw("UserKey"), 0, "")
                            If Not availOther.Contains(uK.ToString()) Then
                                availOther.Add(uK.ToString(), New ArrayList())
                            End If
                            availOther(uK.ToString()).Add(rw)
                        End If
                End Select
            Next

            ' Publish calendars come from their own table and are matched on PublishCalendarKey.
            Dim publishList As Array = getArrayFromDataTable(LookupUtils.initLoadTable("tPublishCalendar", userKey, companyKey, db))
            For Each rw As ASObject In publishList
                cmFolderKey = u.OverrideBlank(rw("PublishCalendarKey"), 0, "")
                If Not visiblePublish.Contains(cmFolderKey.ToString()) Then
                    availPublish.Add(rw)
                End If
            Next

            Dim availOtherFinal As New ArrayList
            For Each oEntry As DictionaryEntry In availOther
                tempArrayList = oEntry.Value
                ' An owner with one calendar has its FolderName blanked; an owner with two or more
                ' keeps the names so the calendars can be told apart.
                Dim addFolderName As Boolean = (tempArrayList.Count > 1)
                For Each oCalendar As ASObject In tempArrayList
                    If Not addFolderName Then
                        oCalendar("FolderName") = ""
                    End If
                    availOtherFinal.Add(oCalendar)
                Next
            Next
            response("other") = availOtherFinal.ToArray()
            response("public") = availPublic.ToArray()
            response("resource") = availResource.ToArray()
            response("publish") = availPublish.ToArray()
            Return setResponse()
        End If
        Return response
    End Function

    ''' <summary>
    ''' Adds the chosen calendars to the caller's app list; the current list is read once and passed
    ''' in for every add.
    ''' </summary>
    Function addAppCalendars(request As ASObject) As ASObject
        If initRequest(request) Then
            Dim addOther As Array = parms("addOther")
            Dim addPublic As Array = parms("addPublic")
            Dim addResource As Array = parms("addResource")
            Dim addPublish As Array = parms("addPublish")
            Dim calList As Array = cal.getAppCalendarList(False)
            For Each item As ASObject In addOther
                cal.addAppCalendar("tCMFolder", u.OverrideBlank(item("CMFolderKey"), 0, ""), u.OverrideBlank(item("UserKey"), 0, ""), , , , , calList)
            Next
            For Each item As ASObject In addPublic
                cal.addAppCalendar("tCMFolder", u.OverrideBlank(item("CMFolderKey"), 0, ""), 0, , , , , calList)
            Next
            For Each item As ASObject In addResource
                ' Resource keys are negated before adding, matching the sign flip in
                ' getAddCalendarList.
                cal.addAppCalendar("tCalendarResource", u.OverrideBlank(item("CMFolderKey"), 0, "") * -1, 0, , , , , calList)
            Next
            For Each item As ASObject In addPublish
                cal.addAppCalendar("tPublishCalendar", u.OverrideBlank(item("PublishCalendarKey"), 0, ""), 0, , , , , calList)
            Next
            Return setResponse()
        End If
        Return response
    End Function

    Function removeAppCalendar(request As ASObject) As ASObject
        If initRequest(request) Then
            ' Removes one entry from the caller's app list by entity and key.
            cal.removeAppCalendar(u.OverrideBlank(parms("entity")), u.OverrideBlank(parms("entityKey"), 0, ""))
            Return setResponse()
        End If
        Return response
    End Function

    ''' <summary>
    ''' Returns a meeting's update log with times in the caller's zone; each row after the first
    ''' gets ViewKey set to the previous row's CalendarUpdateLogKey.
    ''' </summary>
    Function getMeetingLog(request As ASObject) As ASObject
        If initRequest(request) Then
            db.RemoveParameters(False)
            db.AddParameter("@CalendarKey", u.OverrideBlank(parms("calendarKey"), 0, ""), Nothing, Nothing)
            Dim rslt As Array = getArrayFromDataTable(db.ExecuteDataTable("sptCalendarUpdateLogGet"))
            Dim eRow As ASObject
            Dim viewKey As Long
            For i As Long = 0 To rslt.Length - 1
                eRow = rslt(i)
                ' With log keys 50, 48 and 45 in that order, the second row gets ViewKey 50 and
                ' the third 48; the first has none.
                If i > 0 Then
                    eRow("ViewKey") = viewKey
                End If
                viewKey = u.OverrideBlank(eRow("CalendarUpdateLogKey"), 0, "")
                eRow("ActionDate") = u.ToLocalTime(eRow("ActionDate"), timeZoneIndex)
            Next
            data("table") = rslt
            Return setResponse()
        End If
        Return response
    End Function

    ''' <summary>
    ''' Returns the approval log with ActionDate in the caller's zone.
    ''' </summary>
    Function getApprovalLog(ByVal request As ASObject) As ASObject
        If initRequest(request) Then
            db.RemoveParameters(False)
            db.AddParameter("@CalendarKey", u.OverrideBlank(parms("calendarKey"), 0, ""), Nothing, Nothing)
            addTable(u.TableToLocalTime(db.ExecuteDataTable("sptCalendarApprovalLogGet"), "ActionDate", timeZoneIndex), "table")
            Return setResponse()
        End If
        Return response
    End Function

    ''' <summary>
    ''' cal.checkForOpps gets the company key, the caller's viewOtherOpp right and user key, and its
    ''' result is returned as opps.
    ''' </summary>
    Function checkForOpps(request As ASObject) As ASObject
        If initRequest(request) Then
            data("opps") = cal.checkForOpps(u.OverrideBlank(parms("contactCompanyKey"), 0, ""), getRight("viewOtherOpp"), userKey)
            Return setResponse()
        End If
        Return response
    End Function

    ''' <summary>
    ''' Builds an ICS file for one meeting in the caller's zone, writes it under report_files and
    ''' returns its relative path.
    ''' </summary>
    Function downloadICS(request As ASObject) As ASObject
        If initRequest(request) Then
            Dim calendarKey As Long = u.OverrideBlank(parms("calendarKey"), 0, "")
            Dim icsObj As New Sync.ICS(db, u.OverrideBlank(fun.GetPreference(companyKey, "SystemEmail"), "support@evrebex.com"), True)
            icsObj.BuildICS(calendarKey, , , , , CInt(timeZoneIndex))
            If icsObj.FileBuilt Then
                ' The folder name is the user key, an underscore and the current month, day, year,
                ' hour, minute and second, run together without padding.
                Dim subFolder As String = userKey & "_" & Now.Month & Now.Day & Now.Year & Now.Hour & Now.Minute & Now.Second
                Dim folderPath As String = u.EndsWith(System.Web.HttpContext.Current.Server.MapPath("report_files"), "\") & subFolder
                Dim rslt As Boolean = u.FolderExists(folderPath, True)
                Dim filePath As String = u.EndsWith(folderPath, "\") & "meeting_" & calendarKey & ".txt"
                System.IO.File.WriteAllBytes(filePath, icsObj.ICSData)

                ' The returned path uses "/" and is relative to the site, unlike the disk path
                ' above.
                data("path") = "report_files/" & subFolder & "/meeting_" & calendarKey & ".txt"
            Else
                appendError("Error generating ICS file")
            End If
            Return setResponse()
        End If
        Return response
    End Function

    ''' <summary>
    ''' Imports events from uploaded ICS files into the given calendar or the user's default one;
    ''' any exception becomes one generic error.
    ''' </summary>
    Function importICS(request As ASObject) As ASObject
        If initRequest(request) Then
            Try
                Dim fileList As Array = parms("files")
                If fileList IsNot Nothing Then
                    For Each f As ASObject In fileList
                        Dim assetDir As String = System.Web.HttpContext.Current.Server.MapPath("~/report_files")
                        Dim path = u.ResolveUnderRoot(assetDir, u.OverrideBlank(f("Path")))
                        Dim filename = u.OverrideBlank(f("FileName"))
                        ' The resolved path must be longer than the report_files root itself, and
                        ' a file name is required; otherwise the import stops.
                        If path.TrimEnd("\"c).Length <= System.IO.Path.GetFullPath(assetDir).TrimEnd("\"c).Length OrElse filename.Length = 0 Then
                            appendError("Error importing ICS file")
                            Return setResponse()
                        End If
                        ' Only the last part of the file name is used, so folder parts in FileName
                        ' are dropped.
                        Dim fullFilePath As String = u.EndsWith(path, "\") & New System.IO.FileInfo(filename).Name
                        If Not IO.File.Exists(fullFilePath) Then
                            appendError("Error importing ICS file")
                            Return setResponse()
                        End If
                        ' The file is read with the system default encoding unless a byte order
                        ' mark says otherwise.
                        Using reader As New System.IO.StreamReader(fullFilePath, System.Text.Encoding.Default, True)
                        Dim dataIn As String = u.OverrideBlank(reader.ReadToEnd)
                        If dataIn.Length > 0 Then
                            Dim folderKey As Long = u.OverrideBlank(parms("folderKey"), 0, "")
                            ' With no target folder the user's default calendar is made if needed
                            ' and its key taken from ReturnValue; a key of 0 or less skips the
                            ' import.
                            If folderKey = 0 Then
                                'let's assign it to user's default calendar
                                db.RemoveParameters(False)
                                db.AddParameter("@UserKey", userKey)
                                db.ExecNonQuery("spCalendarManagerEnsureUserDefaultCalendar")
                                folderKey = db.ReturnValue
                            End If
                            If folderKey > 0 Then
                                Sync.PullCalendar.addMeetingFronmICSText(folderKey, userKey, companyKey, timeZoneIndex, dataIn)
                            End If
                        End If
                        reader.Close()
                        End Using

                    Next
                End If
            Catch ex As Exception
                ' An error here ends the loop, so files after the failing one are not imported.
                appendError("Error importing ICS file")
            End Try
            Return setResponse()
        End If
        Return response
    End Function
End Class
End Namespace
