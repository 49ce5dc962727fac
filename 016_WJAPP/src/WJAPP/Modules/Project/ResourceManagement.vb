' Assembles one user's resource-management view for a date range and returns it over the remoting
' layer: task assignments, optional calendar events, time entries, weekday slot descriptors,
' task-user status defaults and settings. getUserAssignmentsForWeek checks the request and access,
' then turns off AutoCloseConnection so the temp tables it creates (#ProjectKeys, #tPreload,
' #RecalcTask) last across later calls on the same connection. preloadTasks must run after
' #tPreload exists, and the first getAssignments call (recalc check) must come before the bucket
' recalculation, which comes before the reporting call. Every helper shares the parameter
' collection d, so each clears it before adding its own parameters. When scheduleUpdatedData is
' sent, only the task tables are built and the method returns early.
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports GALTEVIO
Imports GALTEVIO.Framework
Imports Aspose.PDF
Imports ComponentSpace.SAML2

Imports com.TheSilentGroup.Fluorine
Imports com.TheSilentGroup.Fluorine.RemotingService

Namespace WJAPP.Modules.Project
Public Class ResourceManagement
    Inherits GALTEVIO.Framework.RemoteObjectHandler

    ''' <summary>
    ''' Does nothing and returns response as it is when initRequest rejects the request; otherwise
    ''' builds the response from parms and returns setResponse().
    ''' </summary>
    Public Function getUserAssignmentsForWeek(ByVal request As ASObject) As ASObject

        If initRequest(request, True, False) Then

            Dim application As String
            ' The application name is only passed on to TaskUserHour and the calendar manager, but
            ' a blank value fails the whole request before any database work.
            application = u.OverrideBlank(parms("application"))

            If application.Length = 0 Then
                Throw New Exception("Application parameter not set")
            End If

            ' Loaded for the session user, not getUserKey, so "today" below follows the caller's
            ' time zone even when another user's schedule is requested.
            Dim db As New GALTEVIO.Framework.DBSession
            db.LoadUser(Me.userKey, False)

            ' A blank userKey parameter means the session user is viewing their own schedule.
            Dim getUserKey As Long = u.OverrideBlank(parms("userKey"), Me.userKey, "")
            ' get assignments

            Dim predecessorsComplete As Integer = u.OverrideBlank(parms("predecessorsComplete"), 0, "")
            Dim showAssignmentZeroAllocated As Integer = u.OverrideBlank(parms("showAssignmentZeroAllocated"), 0, "")
            Dim sessionUserOnly As Boolean = u.OverrideBlank(parms("sessionUserOnly"), False, "")
            Dim openToDoOnly As Integer = u.OverrideBlank(parms("openToDoOnly"), 0, "")
            Dim openDeliverablesOnly As Integer = u.OverrideBlank(parms("openDeliverablesOnly"), 0, "")
            Dim skipAssignmentLoad As Boolean = u.OverrideBlank(parms("skipAssignmentLoad"), False, "")

            ' Converts the current UTC time to local time using the session user's time zone
            ' index.
            Dim localNow As DateTime = u.ToLocalTime(Now.ToUniversalTime(), db.TimeZoneIndex, -1, #1/1/1900#, False)
            ' Round-tripping through ToShortDateString drops the time, so a local 14:30 becomes
            ' midnight of the same day; todaySQL is that date passed as @DefaultTimeStart.
            Dim today As Date = CDate(localNow.ToShortDateString)
            Dim todaySQL As String = u.getSQLDate(today, False)

            ' The debug log is written only when callingLog is present and non-blank.
            If parms("callingLog") IsNot Nothing AndAlso u.OverrideBlank(parms("callingLog")).Length > 0 Then
                Dim debugLog As New GALTEVIO.Framework.DebugLog(userKey, "getUserAssignmentsForWeek", 45, False, True, False)
                debugLog.addDebugText(parms("callingLog"), True)
            End If

            ' Runs before any temp table is created, so a denied request leaves no database state
            ' behind.
            If Not checkAccess("tUser", getUserKey, "", True, False, False, "") Then
                Return setResponseAccessDenied()
            End If

            ' Temp tables belong to the connection, so the connection must stay open until every
            ' procedure that uses them has run; it is set back to True after the task work.
            d.AutoCloseConnection = False
            d.RemoveParameters(False)
            ' Created on every request so it exists, possibly empty, for the rest of the request.
            d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ProjectKeys (ProjectKey int NULL)", True)

            Dim getUpdatedCount As Boolean = False
            ' Only the presence of the parameter matters: even an empty array switches to the
            ' partial-update path, which passes -1 as the project key to preloadTasks and
            ' getAssignments.
            If parms("scheduleUpdatedData") IsNot Nothing Then
                getUpdatedCount = True
                ' One GUID per request, so every logged item from this batch shares the same
                ' identifier.
                Dim scheduleLogGUID As String = System.Guid.NewGuid.ToString

                ' Each entry is logged and then inserted as its own row; duplicate project keys
                ' are inserted again, and a missing projectKey becomes 0.
                For Each data As ASObject In parms("scheduleUpdatedData")
                    u.logClientRTNRequest(u.OverrideBlank(data("RTNQueueKey"), 0, ""), Me.userKey, u.OverrideBlank(data("aid")), scheduleLogGUID, "getUserAssignmentsForWeek", getUserKey, u.OverrideBlank(data("projectKey"), 0, ""), "")
                    d.RemoveParameters(False)
                    d.AddParameter("@ProjectKey", u.OverrideBlank(data("projectKey"), 0, ""), 0, 0)
                    d.ExecNonQuery(CommandType.Text, "INSERT #ProjectKeys (ProjectKey) VALUES (@ProjectKey)", True)
                Next

            End If

            Dim qry As String

            ' Created here rather than inside spRMPreloadTasks, because a temp table created
            ' inside a stored procedure is dropped when that procedure returns.
            qry = "CREATE TABLE #tPreload ( " &
                "TaskUserKey INT NULL " &
                ",TaskKey INT NULL " &
                ",FormattedName NVARCHAR(535) NULL " &
                ",TaskName NVARCHAR(535) NULL " &
                ",TaskID NVARCHAR(50) NULL " &
                ",ProjectFullName NVARCHAR(255) NULL " &
                ",Description NVARCHAR(MAX) NULL " &
                ",ProjectKey INT NULL " &
                ",PlanStart SMALLDATETIME NULL " &
                ",PlanComplete SMALLDATETIME NULL " &
                ",ActStart SMALLDATETIME NULL " &
                ",ActComplete SMALLDATETIME NULL " &
                ",PlanDuration INT NULL " &
                ",Hours DECIMAL(24, 4) NULL " &
                ",WorkAnyDay INT NULL " &
                ",UserKey INT NULL " &
                ",ServiceKey INT NULL " &
                ",ServiceName NVARCHAR(100) NULL " &
                ",ServiceDescription NVARCHAR(100) NULL " &
                ",CompanyKey INT NULL " &
                ",CompanyName NVARCHAR(200) NULL " &
                ",WorkSun INT NULL " &
                ",WorkMon INT NULL " &
                ",WorkTue INT NULL " &
                ",WorkWed INT NULL " &
                ",WorkThur INT NULL " &
                ",WorkFri INT NULL " &
                ",WorkSat INT NULL " &
                ",PercComp INT NULL " &
                ",PercCompSeparate TINYINT NULL " &
                ",ActualHours DECIMAL(24, 4) NULL " &
                ",ProjectNumber VARCHAR(155) NULL " &
                ",ProjectName NVARCHAR(155) NULL " &
                ",ClientKey INT NULL " &
                ",ProjectOrder INT NULL " &
                ",SummaryTaskID NVARCHAR(30) NULL " &
                ",SummaryTaskName NVARCHAR(500) NULL " &
                ",SummaryTask NVARCHAR(531) NULL " &
                ",APlanStart SMALLDATETIME NULL " &
                ",APlanComplete SMALLDATETIME NULL " &
                ",ManualAdjustment TINYINT NULL " &
                ",TaskUserStatusKey int NULL " &
                ",TaskUserDisplayOrder int NULL " &
                ",DueBy VARCHAR(200) NULL " &
                ",ADescription NVARCHAR(MAX) NULL " &
                ",OpenToDos INT NULL " &
                ",TrackBudget TINYINT NULL " &
                ",RecalcRequired tinyint NULL " &
                ",ActualHourRecalcDate smalldatetime NULL " &
                ",PrevHours decimal(24, 4) NULL " &
                ",PredecessorsComplete tinyint NULL " &
                ",TaskUserOrigHours DECIMAL(24, 4) NULL " &
                ",NumWeeks int NULL " &
                ",BucketCount int NULL " &
                ",DisplayHours DECIMAL(24, 4) NULL " &
                ",Offset int NULL " &
                ",BucketStart smalldatetime NULL " &
                ",Retainer tinyint NULL " &
                ",RetainerKey int NULL " &
                ",PlanningProject tinyint NULL " &
                ",Priority int NULL " &
                ",PriorityName VARCHAR(100) NULL " &
                ",ActualHoursBefore DECIMAL(24, 4) NULL " &
                ",RemainingHours DECIMAL(24, 4) NULL " &
                ",OpenDeliverables INT NULL " &
                ",UpdateCount INT NULL " &
                ",LimitProjectServices tinyint NULL " &
                ",AssignedServiceKey INT NULL " &
                ",AllTaskUsers TEXT NULL " &
                ",AllTaskUserNames NVARCHAR(4000) NULL" &
                ")"

            d.ExecNonQuery(CommandType.Text, qry, True)


            Dim tbl As DataTable

            ' The preload window always starts two months before Me.Today, whatever startDate is,
            ' and it includes completed assignments (includeCompleted = 1).
            preloadTasks(getUserKey, Me.Today.AddMonths(-2), parms("endDate"), predecessorsComplete, 1, showAssignmentZeroAllocated, sessionUserOnly, todaySQL, openToDoOnly, openDeliverablesOnly, IIf(getUpdatedCount, -1, 0))
            Dim preload As Array = d.ExecuteArrayList(CommandType.Text, "select * from #tPreload").ToArray()

            ' With skipAssignmentLoad set, none of the task tables or slot fields are added, but
            ' calendars, time and settings still follow.
            If Not skipAssignmentLoad Then
                ' Start and End date slots
                response("startDateSlot") = Me.getDayDataField(parms("startDate"), False)
                response("endDateSlot") = Me.getDayDataField(parms("endDate"), False)

                d.RemoveParameters(False)
                ' Like #tPreload, it must exist on the open connection before the recalc-check
                ' call below runs.
                d.ExecNonQuery(CommandType.Text, "CREATE TABLE #RecalcTask (TaskKey int NULL, PlanStart smalldatetime NULL, PlanComplete smalldatetime NULL, PlanDuration int NULL, ProjectKey int NULL, WorkAnyDay tinyint NULL)", True)
                ' The recalc-check call returns the raw table without computing remaining hours;
                ' here it only decides whether the bucket recalculation is needed.
                tbl = getAssignments(getUserKey, parms("startDate"), parms("endDate"), predecessorsComplete, 1, showAssignmentZeroAllocated, sessionUserOnly, todaySQL, openToDoOnly, openDeliverablesOnly, IIf(getUpdatedCount, -1, 0), True, True)

                ' PBI 9018 - (Silver Resources section) recalculate data in bottom solutions grid
                Dim blockoutDays As ASObject
                If tbl IsNot Nothing Then
                    ' An empty or null result skips the recalculation, and reportData below is
                    ' then read without it.
                    If tbl.Rows.Count > 0 Then
                        ' Blockout days sent by the client take priority; otherwise they are
                        ' loaded for the company and the viewed user.
                        If parms("blockoutDays") Is Nothing Then
                            blockoutDays = GALTEVIO.Framework.TaskUserHour.getBlockoutDays(companyKey, getUserKey)
                        Else
                            blockoutDays = GALTEVIO.Framework.TaskUserHour.formatBlockoutDaysFromArray(parms("blockoutDays"))
                        End If

                        d.RemoveParameters(False)
                        d.AddParameter("@CompanyKey", companyKey, 0, 0)
                        ' The batch-load dataset is handed to TaskUserHour, and the buckets are
                        ' recalculated only when it is not null.
                        Dim dsRecalcData As DataSet = d.ExecuteDataset("spScheduleBucketBatchLoad")

                        Dim thu As New GALTEVIO.Framework.TaskUserHour(application, companyKey, userKey, "", blockoutDays)
                        If dsRecalcData IsNot Nothing Then
                            thu.dsRecalcData = dsRecalcData
                            thu.recalcBucketsWithDataSet()
                        End If
                    End If
                End If

                ' Second call, made after the recalculation so the reported rows reflect it; with
                ' recalcRequiredCheck False, getAssignments also fills RemainingHours for
                ' planning-project rows.
                Dim reportData As DataTable = getAssignments(getUserKey, parms("startDate"), parms("endDate"), predecessorsComplete, 1, showAssignmentZeroAllocated, sessionUserOnly, todaySQL, openToDoOnly, openDeliverablesOnly, IIf(getUpdatedCount, -1, 0), False, True)

                ' deduct past hours from display hours in planning projects assignment
                Try
                    Dim dv As DataView = reportData.DefaultView
                    ' The filter only limits which rows the loop visits; edits through DataRowView
                    ' write to reportData, and the full table is added below.
                    dv.RowFilter = "PlanningProject = 1"

                    Dim hours As Double
                    Dim serviceKey As Long
                    ' Actual hours are counted from buckets before this Monday, and retained hours
                    ' from buckets on or after it.
                    Dim cutoff As DateTime = GALTEVIO.Framework.TaskUserHour.getPreviousMonday(Me.Today)

                    For Each row As DataRowView In dv
                        hours = 0
                        serviceKey = u.OverrideNull(row("ServiceKey"), 0)

                        d.RemoveParameters(False)
                        d.AddParameter("@ProjectKey", u.OverrideNull(row("ProjectKey"), 0), 0, 0)
                        ' The rollover runs before the hours are read, so the read below sees its
                        ' result; a project that appears on several rows is rolled over once per
                        ' row.
                        d.ExecNonQuery("sptTaskUserHourPlanningProjectRollover")

                        d.RemoveParameters(False)
                        d.AddParameter("@PlanningProjectKey", u.OverrideNull(row("ProjectKey"), 0), 0, 0)
                        d.AddParameter("@UserKey", getUserKey, 0, 0)
                        d.AddParameter("@ServiceKey", serviceKey, 0, 0)

                        Dim dsRetained As DataSet = d.ExecuteDataset("sptTaskUserHourGetForPlanningProject")

                        ' Expects the retained hours in the first table and the actual hours in
                        ' the second; if either table is missing, an exception is caught by the
                        ' Catch below.
                        Dim tblRetained As DataTable = dsRetained.Tables(0)
                        Dim tblActuals As DataTable = dsRetained.Tables(1)

                        For Each rowActuals As DataRow In tblActuals.Rows
                            If rowActuals("BucketStart") < cutoff Then
                                hours = hours + u.OverrideNull(rowActuals("Hours"), 0.0, 2)
                            End If
                        Next

                        For Each rowPrior As DataRow In tblRetained.Rows
                            If rowPrior("BucketStart") >= cutoff Then
                                hours = hours + u.OverrideNull(rowPrior("Hours"), 0.0, 2)
                            End If
                        Next

                        row.BeginEdit()
                        ' For example, DisplayHours 40 with 6 actual hours before the cutoff and
                        ' 10 retained hours from the cutoff onward leaves 24; a null DisplayHours
                        ' counts as 0, so the result can go negative.
                        row("DisplayHours") = u.OverrideNull(row("DisplayHours"), 0.0, 2) - hours
                        row.EndEdit()
                    Next

                Catch ex As Exception
                    appendError(ex.Message)
                End Try

                addTable(reportData, "trafficTasks", "")

                ' Prior tasks run from two months before today to the day before startDate and
                ' leave out completed assignments (includeCompleted = 0). They do not use the
                ' preload table.
                If u.OverrideBlank(parms("includePrior"), 0, "") = 1 Then
                    addTable(getAssignments(getUserKey, Me.Today.AddMonths(-2), CDate(parms("startDate")).AddDays(-1), predecessorsComplete, 0, showAssignmentZeroAllocated, sessionUserOnly, todaySQL, openToDoOnly, openDeliverablesOnly, IIf(getUpdatedCount, -1, 0), False, True), "priorTasks", "")
                End If
            End If

            ' If getUpdatedCount is true, we're just getting updated data, the only thing the scheduleEvent will
            ' use from the response is the tasks
            If getUpdatedCount Then
                Return setResponse()
            End If

            d.AutoCloseConnection = True

            ' calendars
            If u.OverrideBlank(parms("loadCalendars"), False, "") Then
                ' Calendar events go into data as an array of task-shaped objects, not as a table.
                data("trafficCalendarEvents") = getCalendarEvents(getUserKey, parms("startDate"), parms("endDate"), application)
            End If

            ' time off
            If u.OverrideBlank(parms("loadTime"), False, "") Then
                addTable(getTime(getUserKey, parms("startDate"), parms("endDate")), "trafficTime", "")
            End If


            ' Always seven entries starting at startDate; for example, a Wednesday start yields
            ' HoursWednesday first and HoursTuesday last.
            If u.OverrideBlank(parms("loadDaySlots"), False, "") Then
                Dim arrVO As New ArrayList
                Dim vo As ASObject

                Dim currentDate As Date = parms("startDate")
                Dim fieldName As String = ""

                ' The seven If tests cover every DayOfWeek value, so fieldName is always set for
                ' each day.
                For i As Integer = 0 To 6
                    If currentDate.DayOfWeek = DayOfWeek.Monday Then fieldName = "HoursMonday"
                    If currentDate.DayOfWeek = DayOfWeek.Tuesday Then fieldName = "HoursTuesday"
                    If currentDate.DayOfWeek = DayOfWeek.Wednesday Then fieldName = "HoursWednesday"
                    If currentDate.DayOfWeek = DayOfWeek.Thursday Then fieldName = "HoursThursday"
                    If currentDate.DayOfWeek = DayOfWeek.Friday Then fieldName = "HoursFriday"
                    If currentDate.DayOfWeek = DayOfWeek.Saturday Then fieldName = "HoursSaturday"
                    If currentDate.DayOfWeek = DayOfWeek.Sunday Then fieldName = "HoursSunday"

                    vo = New ASObject
                    ' Unlike the start and end slot fields, these keep the four-zero suffix from
                    ' getDayDataField.
                    vo("dataField") = "Slot_" & Me.getDayDataField(currentDate)
                    vo("startDate") = currentDate
                    vo("minDayHoursField") = fieldName
                    vo("minHoursWeeklyField") = "HoursWeekly"
                    arrVO.Add(vo)

                    currentDate = currentDate.AddDays(1)
                Next

                data("daySlots") = arrVO.ToArray

            End If

            Dim s As New GALTEVIO.Framework.AppSession("user", getUserKey)
            data("sessionSettings") = s.getSettings(getUserKey, "trafficRM")

            d.RemoveParameters(False)
            d.AddParameter("@EntityKey", getUserKey, 0, 0)
            d.AddParameter("@Entity", "user", 0, 0)
            d.AddParameter("@UserKey", getUserKey, 0, 0)
            d.AddParameter("@ReturnAll", 0, 0, 0)
            ' Status defaults are loaded for the viewed user as a "user" entity, with ReturnAll 0.
            addTable(d.ExecuteDataTable("sptTaskUserStatusLoadDefaults"), "taskUserStatus", "")

            ' Overwrites the sessionSettings value set above, so the client receives the group
            ' settings for trafficRM.
            data("sessionSettings") = getGroupSettings("trafficRM")

            Return setResponse()

        End If

        Return response

    End Function

    ''' <summary>
    ''' Builds year plus two-digit month and day through padZero; for the ninth day of the seventh
    ''' month the tail is 0709, or 07090000 when appendFourZeros is True.
    ''' </summary>
    Private Function getDayDataField(ByVal currentDate As Date, Optional ByVal appendFourZeros As Boolean = True) As String
        Dim dayData As String = currentDate.Year.ToString & Me.padZero(currentDate.Month) & Me.padZero(currentDate.Day)

        If appendFourZeros Then
            dayData &= "0000"
        End If

        Return dayData
    End Function

    ' Prepend zero if number is less than 10, used to format calendar day data
    Private Function padZero(ByVal val As Short) As String
        ' Month and day are widened to Short, so values from 10 upward are returned unpadded.
        If val < 10 Then
            Return "0" & val.ToString
        Else
            Return val.ToString
        End If
    End Function


    Private Function getTime(ByVal getUserKey As Long, ByVal startDate As Date, ByVal endDate As Date) As DataTable
        Dim db As New GALTEVIO.Framework.DBSession
        db.LoadUser(Me.userKey, False)

        Dim localNow As DateTime = u.ToLocalTime(Now.ToUniversalTime(), db.TimeZoneIndex, -1, #1/1/1900#, False)
        Dim today As Date = CDate(localNow.ToShortDateString)
        Dim todaySQL As String = u.getSQLDate(today, False)

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@UserKey", getUserKey, 0, 0)
        d.AddParameter("@StartDate", startDate, 0, 0)
        d.AddParameter("@EndDate", endDate, 0, 0)
        d.AddParameter("@LoggedUserKey", userKey, 0, 0)
        d.AddParameter("@DefaultTimeStart", todaySQL, 0, 0)

        Return d.ExecuteDataTable("spRMGetTimeForUser")

    End Function


    ' PBI 5320 - Traffic Calendar Time backend load
    Private Function getCalendarEvents(ByVal getUserKey As Long, ByVal startDate As Date, ByVal endDate As Date, ByVal application As String) As Array

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@UserKey", getUserKey, 0, 0)
        Dim arrCalendars As Array = getArrayFromDataTable(d.ExecuteDataTable("spRMGetUserCalendars"), False)

        Dim arrVO As New ArrayList

        ' No calendars means no calendar manager is built and an empty array is returned.
        If arrCalendars.Length > 0 Then

            ' must add tHTML when making calendar manager
            ' get events and organize by date
            Dim cmManager As New GALTEVIO.Framework.MobileCalendarManager(companyKey, userKey, System.Web.HttpContext.Current.Application, application, timeZoneIndex, 1033, False, "", "", False)

            Dim calendarList As New ArrayList
            ' updateDisplayCalendar collects into calendarList; a blank folder key becomes 0.
            For Each calendarData As ASObject In arrCalendars
                GALTEVIO.Framework.MobileCalendarManager.updateDisplayCalendar(calendarList, u.OverrideBlank(calendarData("CMFolderKey"), 0, ""), True, calendarData)
            Next

            ' Widen the range by a day on each side so the event is displayed even if the time zone is different
            Dim startUtcDate As Date = startDate.AddDays(-1)
            Dim endUtcDate As Date = endDate.AddDays(1)

            Dim events As Array
            events = cmManager.getEvents(calendarList.ToArray, startUtcDate, endUtcDate, True, False, False, False, True, True, False, False, False, 0, False, False)

            Dim authorizedCompanies As New Hashtable
            ' When the RestrictToGLCompany preference is 1, the allowed GL company keys are
            ' collected as strings so they can be looked up against each event's key below.
            Dim restrictToGLCompany As Boolean = u.OverrideNull(getPreference("RestrictToGLCompany"), 0) = 1
            If restrictToGLCompany Then
                Dim dvGLC As DataView = d.ExecuteDataView(CommandType.Text, "SELECT GLCompanyKey FROM tUserGLCompanyAccess (nolock) WHERE UserKey = " & userKey)
                If d.Populated Then
                    Dim glCompanyKey As Long
                    For Each row As DataRowView In dvGLC
                        glCompanyKey = u.OverrideNull(row("GLCompanyKey"), 0)
                        ' Hashtable.Add throws on a duplicate key, so repeated GL company rows are
                        ' skipped.
                        If Not authorizedCompanies.Contains(glCompanyKey.ToString) Then
                            authorizedCompanies.Add(glCompanyKey.ToString, glCompanyKey)
                        End If
                    Next
                End If
            End If

            ' get events for each user
            Dim voUnique As New ASObject, arrVOMulti As New ArrayList
            Dim currentUserKey As Long, currentCalendarKey As Long, eventKey As String,
                isValidEvent As Boolean, eventList As Array, eventVO As ASObject, dataVO As ASObject
            ' Each element carries a userKey, a folderName and an events array; a null events
            ' array is skipped.
            For Each userData As ASObject In events
                currentUserKey = u.OverrideBlank(userData("userKey"), 0, "")
                eventList = userData("events")
                If eventList IsNot Nothing Then
                    For Each eventVO In eventList

                        dataVO = eventVO("data")
                        If dataVO IsNot Nothing Then
                            ' Ensure event occurs in datespan
                            isValidEvent = True
                            ' Formatting to a short date and parsing back drops the time of day,
                            ' so the range tests below compare whole days.
                            Dim eventStartDate As Date = CDate(u.ShortDate(dataVO("EventStart"), "MM/dd/yyyy"))
                            Dim eventEndDate As Date = CDate(u.ShortDate(dataVO("EventEnd"), "MM/dd/yyyy"))
                            Dim rangeStartDate, rangeEndDate As Date
                            Dim yesterday As Date = Date.Today()

                            If IsDate(startDate) Then
                                rangeStartDate = startDate
                            End If

                            If IsDate(endDate) Then
                                rangeEndDate = endDate
                            End If

                            ' yesterday holds the server's current date, so an event is dropped
                            ' only when both its start and its end fall before it.
                            If isValidEvent And eventStartDate < yesterday And eventEndDate < yesterday Then
                                isValidEvent = False
                            End If

                            ' Compared against endDate, not the widened range, so an event is
                            ' dropped only when it lies entirely after the requested end.
                            If isValidEvent And eventStartDate > rangeEndDate And eventEndDate > rangeEndDate Then
                                isValidEvent = False
                            End If

                            ' Events without a positive GL company key always pass this filter.
                            If isValidEvent AndAlso u.OverrideBlank(dataVO("GLCompanyKey"), 0, "") > 0 AndAlso restrictToGLCompany Then
                                If Not authorizedCompanies.Contains(u.OverrideBlank(dataVO("GLCompanyKey"), 0, "").ToString) Then
                                    isValidEvent = False
                                End If
                            End If

                            If isValidEvent Then
                                currentCalendarKey = u.OverrideBlank(dataVO("CalendarKey"), 0, "")

                                ' Create a unique key based on our requirements
                                eventKey = currentCalendarKey.ToString & "|" & eventStartDate.ToString

                                If voUnique(eventKey) Is Nothing Then

                                    dataVO("CalUserKey") = currentUserKey
                                    dataVO("FolderName") = u.OverrideBlank(userData("folderName"))
                                    arrVOMulti.Add(dataVO)

                                    ' add to key
                                    voUnique(eventKey) = True
                                End If
                            End If
                        End If
                    Next
                End If
            Next

            Dim finalArray As New ArrayList()

            'Updated to add private meeting.
            For Each item As ASObject In arrVOMulti
                Dim dataVO2 As New ASObject
                dataVO2("Entity") = "tCalendar"
                dataVO2("TaskKey") = u.OverrideBlank(item("CalendarKey"), 0, "")
                ' The subject is hidden when Private is 1.
                dataVO2("FormattedName") = IIf(u.OverrideBlank(item("Private"), 0, "") = 1, "Private meeting", u.OverrideBlank(item("Subject")))
                dataVO2("EventStart") = item("EventStart")
                dataVO2("EventEnd") = item("EventEnd")
                dataVO2("ValidDate") = 1
                dataVO2("PlanDuration") = 1
                dataVO2("WorkAnyDay") = 1
                dataVO2("AllDayEvent") = u.OverrideBlank(item("AllDayEvent"), 0, "")
                dataVO2("FolderName") = u.OverrideBlank(item("FolderName"))
                ' An all-day event ending at midnight has end hour 0, so its end date moves back
                ' one day; all-day events carry 0 hours.
                If u.OverrideBlank(item("AllDayEvent"), 0, "") = 1 Then
                    ' Bump back the start date if the start hour is > 12 to sure it's included in the display
                    If IsDate(dataVO2("EventStart")) Then
                        If Hour(dataVO2("EventStart")) > 12 Then
                            dataVO2("EventStart") = DateAdd(DateInterval.Day, 1, dataVO2("EventStart"))
                        End If
                    End If

                    ' Dial back the end date if end hour < 12 to escure it's included in the display
                    If IsDate(dataVO2("EventEnd")) Then
                        If Hour(dataVO2("EventEnd")) < 12 Then
                            dataVO2("EventEnd") = DateAdd(DateInterval.Day, -1, dataVO2("EventEnd"))
                        End If
                    End If

                    dataVO2("Hours") = 0
                Else
                    ' Timed events carry their length in hours from the minute difference, so 90
                    ' minutes gives 1.5.
                    dataVO2("Hours") = u.Round(DateDiff(DateInterval.Minute, item("EventStart"), item("EventEnd")) / 60.0, 2)
                End If
                dataVO2("PlanStart") = dataVO2("EventStart")
                dataVO2("PlanComplete") = dataVO2("EventEnd")
                dataVO2("UserKey") = u.OverrideBlank(item("CalUserKey"), 0, "")
                dataVO2("CompanyKey") = companyKey
                dataVO2("WorkSun") = 1
                dataVO2("WorkMon") = 1
                dataVO2("WorkTue") = 1
                dataVO2("WorkWed") = 1
                dataVO2("WorkThur") = 1
                dataVO2("WorkFri") = 1
                dataVO2("WorkSat") = 1
                dataVO2("PercComp") = 0
                dataVO2("ActualHours") = 0
                dataVO2("TimeZoneIndex") = u.OverrideBlank(item("TimeZoneIndex"), 35, "")
                dataVO2("Organizer") = u.OverrideBlank(item("AuthorName"))
                dataVO2("Location") = u.OverrideBlank(item("Location"))

                finalArray.Add(dataVO2)
            Next

            'Added to filter data to upload by customer, otherwise is empty
            If hasCustomization("fentetec") Then

                Dim strAddMeeting As String = "[add]"
                Dim strAddMeeting2 As String = "[Add]"
                Dim strAddMeeting3 As String = "[ADD]"

                Dim filtereddata As New ArrayList()

                For i As Integer = 0 To finalArray.Count() - 1
                    If finalArray(i)("FormattedName").Contains(strAddMeeting) Or finalArray(i)("FormattedName").Contains(strAddMeeting2) Or finalArray(i)("FormattedName").Contains(strAddMeeting3) Then
                        filtereddata.Add(finalArray(i))
                    End If
                Next

                Return filtereddata.ToArray()

            End If

            Return finalArray.ToArray

        Else
            Return New ArrayList().ToArray
        End If

    End Function

    ''' <summary>
    ''' Takes the same filters as getAssignments apart from the last two and returns nothing; the
    ''' caller reads #tPreload right after this runs, on the same open connection.
    ''' </summary>
    Private Sub preloadTasks(ByVal getUserKey As Long, ByVal startDate As Date, ByVal endDate As Date, ByVal predecessorsComplete As Integer, ByVal includeCompleted As Integer, ByVal showAssignmentZeroAllocated As Integer, ByVal sessionUserOnly As Boolean, ByVal defaultTimeStart As String, ByVal openToDoOnly As Integer, ByVal openDeliverablesOnly As Integer, Optional ByVal projectKey As Long = 0)
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@UserKey", getUserKey, 0, 0)
        d.AddParameter("@LoggedUserKey", userKey, 0, 0)
        d.AddParameter("@StartDate", startDate, 0, 0)
        d.AddParameter("@EndDate", endDate, 0, 0)
        d.AddParameter("@PredecessorsComplete", predecessorsComplete, 0, 0)
        d.AddParameter("@IncludeCompleted", includeCompleted, 0, 0)
        d.AddParameter("@ShowAssignmentZeroAllocated", showAssignmentZeroAllocated, 0, 0)
        d.AddParameter("@SessionUserOnly", u.BoolToDB(sessionUserOnly), 0, 0)
        d.AddParameter("@DefaultTimeStart", defaultTimeStart, 0, 0)
        d.AddParameter("@OpenToDoOnly", openToDoOnly, 0, 0)
        d.AddParameter("@OpenDeliverablesOnly", openDeliverablesOnly, 0, 0)
        ' On the partial-update path the caller passes -1 here; otherwise 0.
        d.AddParameter("@ProjectKey", u.DBValue(projectKey, 0), 0, 0)
        d.ExecNonQuery("spRMPreloadTasks")
    End Sub

    ''' <summary>
    ''' Runs spRMGetAssignmentsForUser with the shared filters. Unless only a recalc check is
    ''' requested, it sets RemainingHours on planning-project rows to the task user's hours in the
    ''' cutoff week minus the retained and actual hours recorded for that same week.
    ''' </summary>
    Private Function getAssignments(ByVal getUserKey As Long, ByVal startDate As Date, ByVal endDate As Date, ByVal predecessorsComplete As Integer, ByVal includeCompleted As Integer, ByVal showAssignmentZeroAllocated As Integer, ByVal sessionUserOnly As Boolean, ByVal defaultTimeStart As String, ByVal openToDoOnly As Integer, ByVal openDeliverablesOnly As Integer, Optional ByVal projectKey As Long = 0, Optional ByVal recalcRequiredCheck As Boolean = False, Optional ByVal usePreloadTable As Boolean = False) As DataTable

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@UserKey", getUserKey, 0, 0)
        d.AddParameter("@LoggedUserKey", userKey, 0, 0)
        d.AddParameter("@StartDate", startDate, 0, 0)
        d.AddParameter("@EndDate", endDate, 0, 0)
        d.AddParameter("@PredecessorsComplete", predecessorsComplete, 0, 0)
        d.AddParameter("@IncludeCompleted", includeCompleted, 0, 0)
        d.AddParameter("@ShowAssignmentZeroAllocated", showAssignmentZeroAllocated, 0, 0)
        d.AddParameter("@SessionUserOnly", u.BoolToDB(sessionUserOnly), 0, 0)
        d.AddParameter("@DefaultTimeStart", defaultTimeStart, 0, 0)
        d.AddParameter("@OpenToDoOnly", openToDoOnly, 0, 0)
        d.AddParameter("@OpenDeliverablesOnly", openDeliverablesOnly, 0, 0)
        d.AddParameter("@ProjectKey", u.DBValue(projectKey, 0), 0, 0)
        d.AddParameter("@RecalcRequiredCheck", u.DBBoolValue(recalcRequiredCheck), 0, 0)
        d.AddParameter("@UsePreloadTable", u.DBBoolValue(usePreloadTable), 0, 0)
        Dim reportData As DataTable = d.ExecuteDataTable("spRMGetAssignmentsForUser")

        ' The recalc-check call needs only the row set, so it skips the per-row procedure calls
        ' below.
        If recalcRequiredCheck Then
            Return reportData
        End If

        ' calculate remaining hours for planning project assignments
        Dim currentHours As Double
        Dim hours As Double
        Dim dv As DataView = reportData.DefaultView
        ' The cutoff here is the Monday before startDate, not before today, so RemainingHours
        ' always describes the first week shown.
        Dim cutoff As DateTime = GALTEVIO.Framework.TaskUserHour.getPreviousMonday(startDate)
        dv.RowFilter = "PlanningProject = 1"

        For Each row As DataRowView In dv
            currentHours = 0
            hours = 0
            d.RemoveParameters(False)
            d.AddParameter("@TaskUserKey", u.OverrideNull(row("TaskUserKey"), 0), 0, 0)
            Dim tblCurrent As DataTable = d.ExecuteDataTable("sptTaskUserHourGet")
            If tblCurrent IsNot Nothing Then
                ' Takes the first bucket that starts exactly on the cutoff; with no such bucket,
                ' currentHours stays 0.
                For Each rowCurrent In tblCurrent.Rows
                    If rowCurrent("BucketStart") = cutoff Then
                        currentHours = u.OverrideNull(rowCurrent("Hours"), 0.0, 2)
                        Exit For
                    End If
                Next
            End If

            d.RemoveParameters(False)
            d.AddParameter("@PlanningProjectKey", u.OverrideNull(row("ProjectKey"), 0), 0, 0)
            d.AddParameter("@TaskUserKey", u.OverrideNull(row("TaskUserKey"), 0), 0, 0)
            Dim dsRetained As DataSet = d.ExecuteDataset("sptTaskUserHourGetForPlanningProject")
            ' With anything other than two tables, RemainingHours is left as the procedure
            ' returned it.
            If dsRetained.Tables.Count = 2 Then
                Dim tblRetained As DataTable = dsRetained.Tables(0)
                ' Only the first retained bucket exactly at the cutoff is added.
                For Each rowRetained In tblRetained.Rows
                    If rowRetained("BucketStart") = cutoff Then
                        hours = hours + u.OverrideNull(rowRetained("Hours"), 0.0, 2)
                        Exit For
                    End If
                Next
                ' The variable is reused for the actual-hours table, which is read the same way.
                tblRetained = dsRetained.Tables(1)
                For Each rowActuals In tblRetained.Rows
                    If rowActuals("BucketStart") = cutoff Then
                        hours = hours + u.OverrideNull(rowActuals("Hours"), 0.0, 2)
                        Exit For
                    End If
                Next

                row.BeginEdit()
                ' For example, 20 current hours, 8 retained and 5 actual give 7; the result can be
                ' negative.
                row("RemainingHours") = currentHours - hours
                row.EndEdit()
            End If
        Next

        Return reportData
    End Function

End Class
End Namespace
