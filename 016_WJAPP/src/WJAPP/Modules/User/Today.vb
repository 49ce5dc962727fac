' Serves the client's daily-workspace requests for one signed-in user: the Today page settings,
' the task list with recomputed remaining hours on planning projects, time entries with optional
' default rows, timers, the day's meetings merged with logged time, timesheet listings, and
' meeting viewing and approval. Each request method begins with initRequest and ends with
' setResponse. In between it runs stored procedures or text SQL through the shared d object and
' places results into data through addTable or direct assignment. Another user's time is checked
' with userCanAccessTime before it is read. The calMgr property builds one MobileCalendarManager
' per handler and reuses it. approveMeeting and rejectMeeting both go through setApprovalStatus,
' whose returned approver key decides whether notifications and event logging follow.
Imports GALTEVIO.Framework
Imports WJAPP.Framework.CommonObjects
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.User
Public Class Today
    Inherits RemoteObjectHandler

    ' ##########################################################################################
    ' # Load Today page
    ' ##########################################################################################
    Function loadToday(ByVal request As ASObject) As ASObject

        ' When initRequest fails, Me.response is returned as is; checkAccess runs second, so a
        ' denied user gets no data loaded at all.
        If Not Me.initRequest(request, True, False) Then Return Me.response
        If Not checkAccess() Then Return setResponseAccessDenied()

        ' Later code in this method reads data("init")("session") entries whose names appear in
        ' these lists, such as w_zipcode and myTasks. This call must therefore come before them.
        packageSetup(data, "w_zipcode,w_citycode,w_unittype,w_location", "billingusetimesheet,accteditanytime,adminUserSettings,prjviewspecs,prjnotes,prjviewtasks,prjMiscExpense,fileAccess,approveadd,timetotasksnocompletedpreds,admineditinout,caladdmeetings,prjEditOthersDiary,prjnotesedit",
                     "RequireUserTimeDetails,RequireTimeDetails,RequireCommentsOnTime,UseMilitaryTime,TimerInterval,TimerRounding,ReqProjectOnTime,ReqServiceOnTime,ShowServicesOnGrid,TimeSheetPeriod," +
                     "UseToDo,UseStatusOnToDo,ShowProjectManager,LoadNext50Conversations", "myTasks|timeEntry|projectDashBoard")

        ' get user data
        Dim dr As DataRow = permissions.user
        ' The saved ProjectType setting of the My Tasks grid is a key list that is placed straight
        ' inside an SQL IN clause below, which is why it goes through scrubFreeSQLParameter first.
        Dim projectType As String = u.OverrideBlank(data("init")("session")("myTasks")("ProjectType"), "")
        Dim projectTypeName As String = ""
        Dim projectTypeCommaList As String = ""
        Dim separator As String = ""
        Dim projectTypeList As ArrayList
        projectType = u.scrubFreeSQLParameter(projectType, False)

        ' The name lookup runs only when keys are present; otherwise the label stays empty and
        ' projectTypeList is Nothing, which the client receives as the projectTypeName value.
        If u.OverrideBlank(projectType).Length > 0 Then
            d.RemoveParameters(False)
            ' The returned rows are joined on "|" with an empty separator before the first one, so
            ' rows named Design and Build give "Design|Build", with no leading pipe.
            projectTypeList = d.ExecuteArrayList(CommandType.Text, "Select ProjectTypeName from tProjectType where CompanyKey = " & companyKey & " And ProjectTypeKey In (" & projectType & ")")
            For Each project As Object In projectTypeList
                projectTypeCommaList = projectTypeCommaList + separator + project("ProjectTypeName")
                separator = "|"
            Next
        Else
            projectTypeCommaList = ""
            projectTypeList = Nothing
        End If

        ' Three forms of the same filter go to the client: the raw key list, the row list from the
        ' lookup, and the pipe-joined display label.
        data("projectType") = projectType
        data("projectTypeName") = projectTypeList
        data("projectType_label") = projectTypeCommaList
        data("defaultServiceKey") = dr("ServiceKey")
        data("defaultServiceName") = dr("ServiceDescription")
        data("rateLevel") = u.OverrideBlank(dr("RateLevel"), 1, "")
        data("securityGroupKey") = u.OverrideNull(dr("SecurityGroupKey"), 0&)

        ' push require user time details
        data("init")("session")("RequireUserTimeDetails") = dr("RequireUserTimeDetails")

        ' push user rights
        If u.OverrideNull(dr("TimeApprover"), 0&) = userKey Then data("init")("rights")("canApprove") = True

        ' get user init location from company address
        If u.OverrideBlank(data("init")("session")("w_zipcode")).Length = 0 Then
            ' This runs only when the session holds no zip code. The company row's DPostalCode is
            ' then used, with DCity and DState forming the location text; without a postal code
            ' the location reads "Location Not Set".
            Dim cr As DataRow = dl.GetCompanyRow(companyKey)

            If u.OverrideNull(cr("DPostalCode")).Length > 0 Then
                data("init")("session")("w_zipcode") = u.OverrideNull(cr("DPostalCode"))
                data("init")("session")("w_location") = u.OverrideNull(cr("DCity")) & ", " & u.OverrideNull(cr("DState"))
            Else
                data("init")("session")("w_zipcode") = ""
                data("init")("session")("w_location") = "Location Not Set"
            End If

            ' City code and unit type are reset in both branches, because the company row supplies
            ' neither.
            data("init")("session")("w_citycode") = ""
            data("init")("session")("w_unittype") = 0
        End If

        ' any CFs in General tasks page?
        Dim columns As String = u.OverrideBlank(Me.data("init")("session")("myTasks")("grdMyTasksCols"))
        ' Custom-field columns are recognised only by the "CF_" substring in the saved grid column
        ' list. For example, "TaskName,CF_12" triggers the field-definition load, while
        ' "TaskName,DueDate" skips it.
        Dim hasCFs As Boolean = columns.IndexOf("CF_") > -1

        If hasCFs Then
            Dim cm As CFManager = New CFManager
            data.Add("fieldList", cm.loadFieldDefs("General", companyKey))
        End If

        ' fieldList is present in data only when the grid shows custom-field columns, so the
        ' client has to allow for its absence.
        Return setResponse()

    End Function

    ' ##########################################################################################
    ' # Load Tasks
    ' ##########################################################################################
    Function loadTasks(ByVal request As ASObject) As ASObject

        If Not Me.initRequest(request, True, False) Then Return Me.response
        If Not checkAccess() Then Return setResponseAccessDenied()

        ' The filter object carries ProjectType as a pipe-separated key list, which may end in a
        ' pipe, for example "4|9|"; the other filter values feed the stored procedure parameters
        ' below.
        Dim options As ASObject = parms("Filter")
        Dim columns As String = u.OverrideBlank(parms("columns"))
        Dim ProjectTypeList As String = u.OverrideBlank(options("ProjectType"), "")
        With Me.d

            '  1. create #ProjectKeys
            '  2. loadTasks will focus only on the projectKeys passed in 
            .AutoCloseConnection = False
            ' SQL Server #temp tables exist only on the connection that created them, so the
            ' connection is held open from here until AutoCloseConnection is set back to True
            ' after the task list and planning adjustments finish.
            .RemoveParameters(False)
            ' #ProjectKeys is always created, even when no schedule data arrives, so later SQL on
            ' this connection can refer to it either way.
            .ExecNonQuery(CommandType.Text, "CREATE TABLE #ProjectKeys (ProjectKey int NULL)", True)

            ' update the schedule
            Dim hasScheduleData As Boolean = parms("scheduleUpdatedData") IsNot Nothing

            ' Schedule update data is a list of objects carrying RTNQueueKey, aid and projectKey;
            ' each one is logged and its project key is inserted into #ProjectKeys.
            If hasScheduleData Then

                ' A single GUID is generated per request and shared by every log call in the loop,
                ' tying all entries of this batch together.
                Dim rtnKey As String = System.Guid.NewGuid().ToString()

                ' log rtn
                For Each p As ASObject In parms("scheduleUpdatedData")
                    u.logClientRTNRequest(u.OverrideBlank(p("RTNQueueKey"), 0&, ""), Me.userKey, u.OverrideBlank(p("aid")), rtnKey, "loadTasks", 0, 0, "")
                    .RemoveParameters(False)
                    ' One INSERT runs per schedule entry, with no duplicate check, so the same
                    ' project key can appear in #ProjectKeys more than once.
                    .ExecNonQuery(CommandType.Text, "INSERT #ProjectKeys (ProjectKey) VALUES (" & u.OverrideBlank(p("projectKey"), 0&, "") & ")", True)
                Next

            End If

            ' chop last | character
            If ProjectTypeList.EndsWith("|") Then ProjectTypeList = ProjectTypeList.Remove(ProjectTypeList.Length - 1)

            ' Load User's Time Zone Information to get UI date with time
            Dim session As New DBSession
            ' The user's time zone index is loaded so that "today" is the user's calendar day, not
            ' the server's. For example, at 01:00 UTC a user five hours behind UTC is still on the
            ' previous date.
            session.LoadUser(userKey, False)
            Dim wkToday As Date = u.ToLocalTime(Now.ToUniversalTime, session.TimeZoneIndex)
            ' Assigning the short date string back to a Date drops the time of day, so
            ' defaultTimeStart is built from midnight of the user's local date.
            Dim todayDate As Date = wkToday.ToShortDateString()
            Dim defaultTimeStart As String = u.getSQLDate(todayDate, False)

            ' Custom Fields into SP
            Dim cm As New CFManager
            ' The filter restricts the custom-field merge to active, unclosed projects of this
            ' company.
            Dim filter As String = "Active = 1 and Closed = 0 and CompanyKey = " & companyKey

            ' mergeSPCustomFields receives the shared d object while the connection is still held
            ' open, and RemoveParameters follows right after it, before the project type inserts.
            cm.mergeSPCustomFields(d, companyKey, columns, "Project", "tProject", "General", filter, "Project")
            .RemoveParameters(False)

            ' Begin by populating a temp table with the project type keys
            Dim sql As String = "create table #projectTypeKeys (ProjectTypeKey int null)"
            ' #projectTypeKeys is created even when the filter list is empty, so the table always
            ' exists on this connection.
            .ExecNonQuery(CommandType.Text, sql, True)
            If Len(ProjectTypeList) > 0 Then
                ' The pipe list becomes a comma list that Split breaks into keys: "4|9|" loses its
                ' trailing pipe above and then splits into "4" and "9". Empty pieces left by runs
                ' of pipes are skipped by the length check below.
                ProjectTypeList = u.Replace(u.Replace(ProjectTypeList, "||", "|"), "|", ",")
                Dim ProjectTypeKeys() As String = ProjectTypeList.Split(",")

                For iCtr = 0 To ProjectTypeKeys.Length - 1
                    If u.OverrideBlank(ProjectTypeKeys(iCtr)).Length > 0 Then
                        ' Only keys greater than zero are inserted, so a "0" in the list never
                        ' reaches #projectTypeKeys.
                        If u.OverrideBlank(ProjectTypeKeys(iCtr), 0, "") > 0 Then
                            sql = "insert #projectTypeKeys (ProjectTypeKey) "
                            sql &= " values (" & u.OverrideBlank(ProjectTypeKeys(iCtr), 0, "") & ") "
                            .ExecNonQuery(CommandType.Text, sql, True)
                        End If
                    End If
                Next

            End If

            ' The task list parameters are built only after every temp table insert, because each
            ' of those inserts started with its own RemoveParameters.
            .RemoveParameters(False)
            .AddParameter("@UserKey", userKey)
            .AddParameter("@PredecessorsComplete", u.OverrideBlank(options("PredCompOnly"), 0, ""))
            .AddParameter("@DateOption", u.OverrideBlank(options("DateOption"), 6, ""))
            .AddParameter("@OpenToDoOnly", u.OverrideBlank(options("OpenToDo"), 0, ""))
            .AddParameter("@OpenDeliverablesOnly", u.OverrideBlank(options("OpenDeliverablesOnly"), 0, ""))

            ' @ProjectKey is sent as -1 only in the same case in which #ProjectKeys received rows
            ' above.
            If hasScheduleData Then .AddParameter("@ProjectKey", -1&)

            .AddParameter("@WKStartDate", parms("wkStartDate"))
            .AddParameter("@WKEndDate", parms("wkEndDate"))
            ' The local-date start built above is passed here, alongside the week bounds sent by
            ' the client.
            .AddParameter("@DefaultTimeStart", defaultTimeStart)

            dt = .ExecuteDataTable("sptTaskUserGetTaskList2")

            '
            ' adjust the remaining hours for planning projects
            '
            Try

                ' this is an expensive operation, so we are only 
                ' going to do it for planning projects
                Dim dv As DataView = dt.DefaultView
                ' Edits made through a DataView write into the rows of its underlying table. The
                ' filter therefore limits the costly per-row work to planning projects, while the
                ' changed RemainingHours still reach addTable through dt.
                dv.RowFilter = "PlanningProject = 1"

                ' establish Monday for the current period
                Dim pMon As Date = TaskUserHour.getPreviousMonday(Today)

                ' for each row fetch the TaskUserHours and adjust the remaining hours
                For Each rv As DataRowView In dv

                    ' Used hours for a row are the change rows dated before this Monday plus the
                    ' hour buckets from this Monday on. For example, with 40 assigned hours, 6
                    ' changed hours before Monday and 10 bucket hours after it, remaining = 40 -
                    ' 16 = 24.
                    Dim hrs As Double = 0
                    Dim serviceKey As Long = u.OverrideNull(rv("ServiceKey"), 0&)

                    .RemoveParameters(False)
                    .AddParameter("@PlanningProjectKey", u.OverrideNull(rv("ProjectKey"), 0&))
                    .AddParameter("@UserKey", userKey)
                    .AddParameter("@ServiceKey", serviceKey)

                    ' One dataset is fetched per planning row. Table 0 holds the hour buckets and
                    ' table 1 the recorded changes, and each is read by position.
                    With .ExecuteDataset("sptTaskUserHourGetForPlanningProject")
                        Dim taskUserHours As DataTable = .Tables(0)
                        Dim dataChanges As DataTable = .Tables(1)

                        ' accumulate changed hours
                        For Each rc As DataRow In dataChanges.Rows
                            ' Change rows count only strictly before Monday, while bucket rows
                            ' count from Monday on, so a row dated on Monday itself is taken from
                            ' the buckets alone and never counted twice.
                            If rc("BucketStart") < pMon Then
                                hrs += u.OverrideNull(rc("Hours"), 0.0, 2)
                            End If
                        Next

                        ' accumulate hours
                        For Each r As DataRow In taskUserHours.Rows
                            If r("BucketStart") >= pMon Then
                                hrs += u.OverrideNull(r("Hours"), 0.0, 2)
                            End If
                        Next
                    End With

                    ' BeginEdit and EndEdit wrap the single assignment, so the new RemainingHours
                    ' is committed to the underlying row before the next view row is read.
                    rv.BeginEdit()
                    rv("RemainingHours") = (u.OverrideNull(rv("AssignedHours"), 0.0, 2) - hrs)
                    rv.EndEdit()
                Next
            Catch ex As Exception
                ' what can you do?
            End Try

            ' add tasks list into data package
            addTable(dt, "tasks")

            ' make sure we close the conn
            .AutoCloseConnection = True
        End With

        ' This is reached even when the planning adjustment threw, because the Catch swallows the
        ' exception. Rows adjusted before the failure keep their new values; the others keep
        ' RemainingHours as the procedure returned it.
        Return setResponse()

    End Function

    '
    '#########################################################################
    ' getTimeEntriesForAssignment
    '#########################################################################
    Public Function getTimeEntriesForAssignment(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim taskKey As Long = u.OverrideBlank(parms("taskKey"))
        Dim serviceKey As Long = u.OverrideBlank(parms("serviceKey"))

        d.RemoveParameters()
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@TaskKey", parms("taskKey"))
        d.AddParameter("@ServiceKey", parms("serviceKey"))
        ' The procedure receives taskKey and serviceKey straight from parms, together with the
        ' current user, and its rows are returned as timeEntries.
        Dim dt As DataTable = d.ExecuteDataTable("sptTimeGetUserTimeTaskList")
        addTable(dt, "timeEntries")

        Return setResponse()
    End Function

    '
    '#########################################################################
    ' getFavoritesList
    '#########################################################################
    ''' <summary>
    ''' Lists the favorite activities 
    ''' </summary>
    ''' <param name="request"></param>
    ''' <returns></returns>
    Public Function getFavoritesList(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim columns As String = u.OverrideBlank(parms("columns"))
        Dim cm As CFManager = New CFManager
        ' The connection is held open across mergeSPCustomFields and the favorites procedure so
        ' both run on one connection; it is released again right after the query.
        d.AutoCloseConnection = False
        cm.mergeSPCustomFields(d, companyKey, columns, "Project", "tProject", "General", "", "Project")

        d.RemoveParameters(False)
        d.AddParameter("@UserKey", userKey)
        ' actionID and the OnlyYourOpenAssignments flag both come from the client, and the column
        ' list drives which custom fields are merged.
        d.AddParameter("@ActionID", parms("actionID"))
        d.AddParameter("@OnlyYourOpenAssignments", u.OverrideBlank(parms("OnlyYourOpenAssignments")))
        Dim dt As DataTable = d.ExecuteDataTable("sptAppFavoriteGetList")
        d.AutoCloseConnection = True
        addTable(dt, "favorites")

        Return setResponse()
    End Function

    ' ###########################################################################
    ' # getProjectFieldDefs
    ' ###########################################################################
    ''' <summary>
    ''' Gets the possible fields for the Project that are considered General
    ''' </summary>
    ''' <param name="request">the usual request object</param>
    ''' <returns></returns>
    Function getProjectFieldDefs(ByVal request As ASObject) As ASObject

        If Not Me.initRequest(request, True, False) Then Return Me.response
        If Not checkAccess() Then Return setResponseAccessDenied()

        Dim cm As New CFManager
        ' Every General field definition for the company is loaded first and then trimmed to those
        ' used in a Project field set.
        Dim fieldListFull As DataTable = cm.loadFieldDefs("General", companyKey)

        'we only want to return the projectFieldDefs that exist in the myTasks grid fieldset
        Dim dvFieldSet As DataView
        ' A HashSet gives constant-time membership checks while the full definition list is
        ' filtered below.
        Dim hsFieldSet As HashSet(Of Int32) = New HashSet(Of Int32)

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        dvFieldSet = d.ExecuteDataView("spCF_InitLoadFieldSets")
        ' When the field-set query returns nothing, the set stays empty and the loop below removes
        ' every definition, so fieldList goes back empty rather than unfiltered.
        If d.Populated Then
            dvFieldSet.RowFilter = "FSAssociatedEntity = 'Project'"
            For Each r As DataRowView In dvFieldSet
                hsFieldSet.Add(r("FieldDefKey"))
            Next
        End If

        ' The loop walks backwards because RemoveAt shifts the later rows down. With keys [5, 8,
        ' 9] and the set {8}, index 2 is removed, then index 0, leaving [8].
        For i As Int32 = fieldListFull.Rows.Count - 1 To 0 Step -1
            If Not hsFieldSet.Contains(fieldListFull.Rows(i).Item("FieldDefKey")) Then
                fieldListFull.Rows.RemoveAt(i)
            End If
        Next
        data.Add("fieldList", fieldListFull)
        Return setResponse()

    End Function

    ' ###########################################################################
    ' # Gets a list of users assigned to a task
    ' ###########################################################################
    Function getTaskUsers(ByVal request As ASObject) As ASObject

        If Not Me.initRequest(request, True, False) Then Return Me.response

        ' The task key is read from parms and the assigned users come back as assignedUsers, with
        ' the current user also passed to the procedure.
        Dim TaskKey As Long = u.OverrideBlank(parms("TaskKey"), 0, "")

        d.RemoveParameters(False)
        d.AddParameter("@TaskKey", TaskKey)
        d.AddParameter("@UserKey", userKey)
        Dim dt As DataTable = d.ExecuteDataTable("sptTaskUserGetListForTask")

        ' add assigned users list into data package
        addTable(dt, "assignedUsers")

        Return setResponse()

    End Function

    ' ###########################################################################
    ' # Load Assign Tasks page
    ' ###########################################################################
    Function loadAssignedTasks(ByVal request As Object) As ASObject

        If Not Me.initRequest(request, True, False) Then Return Me.response

        ' This page needs only the adminUserSettings right and the assignTasks setting, so nothing
        ' else is queried.
        packageSetup(data, "", "adminUserSettings", "", "assignTasks", "")
        Return setResponse()

    End Function

    '
    '#########################################################################
    ' searchTasks
    '#########################################################################
    Public Function searchTasks(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim options As ASObject = parms("options")

        d.RemoveParameters()
        d.AddParameter("@UserKey", userKey)
        ' Dates, section and search text come from parms("options"), while otherPeoplesTasks and
        ' completedPredecessors are read from parms itself, so the client must send those two at
        ' the top level.
        d.AddParameter("@StartDate", u.DBValue(options("StartDate")))
        d.AddParameter("@EndDate", u.DBValue(options("EndDate")))
        d.AddParameter("@Section", u.OverrideBlank(options("Section"), 1, ""))
        d.AddParameter("@SearchText", u.DBValue(options("searchText")))
        d.AddParameter("@OtherPeoplesTasks", u.OverrideBlank(parms("otherPeoplesTasks"), 0, ""))
        d.AddParameter("@CompletedPredecessors", u.DBValue(u.OverrideBlank(parms("completedPredecessors"), 1, ""), 0))
        Dim dt As DataTable = d.ExecuteDataTable("sptTaskUserSearchTaskList")

        Me.addTable(dt, "table")

        Return Me.setResponse
    End Function

    ''' <summary>
    ''' Assigns the current user to multiple tasks 
    ''' </summary>
    ''' <param name="request"></param>
    ''' <returns></returns>
    Public Function assignTasks(ByVal request As ASObject) As ASObject
        If Not Me.initRequest(request, True, False) Then Return Me.response

        ' the tasks to be assigned
        Dim assignedTasks() As Object = parms("tasks")
        Dim assignMent As String = ""

        ' assign user to the tasks that are passed
        For Each r In assignedTasks

            ' The comma goes before every key except the first, so tasks 12 and 15 build "12,15"
            ' for the IN clause below.
            assignMent &= If(assignMent.Length > 0, ",", "")
            assignMent &= u.OverrideBlank(r("TaskKey"), 0, "").ToString

            d.RemoveParameters(False)
            d.AddParameter("@TaskKey", r("TaskKey"))
            d.AddParameter("@TaskUserKey", u.DBValue(r("TaskUserKey")))
            d.AddParameter("@UserKey", userKey)
            ' Each task gets its own sptTaskUserAssign call, immediately followed by a project
            ' event log entry.
            d.ExecNonQuery("sptTaskUserAssign")

            ' The log text reads like "T1 - Design was reassigned to <current user name> from
            ' <AssignedTo>", using "unassigned." as the from part when AssignedTo is null.
            dl.LogEvent(userKey, "Project", r("ProjectKey"), "Task Reassigned", r("ProjectKey"), r("TaskID") + " - " + r("TaskName") + " was reassigned to " +
                                dl.GetUserName(userKey) + " from " + u.OverrideNull(r("AssignedTo"), "unassigned."))

        Next

        '
        'get list of all the projects which were affected by this
        '
        Dim mySQL As String = "SELECT DISTINCT ProjectKey FROM tTask (NOLOCK) WHERE TaskKey IN (" & assignMent & ") "
        ' The affected projects are looked up again from tTask by the collected task keys, instead
        ' of being taken from the client's ProjectKey values.
        d.RemoveParameters()
        Dim von As DataView = d.ExecuteDataView(CommandType.Text, mySQL)
        ' projectList works as a set keyed by project key string, so each project receives a
        ' single schedule update.
        Dim projectList As New ASObject
        For Each row As DataRowView In von
            projectList(u.OverrideNull(row("ProjectKey"), 0&).ToString) = True
        Next

        '
        ' push a schedule update for each of the project
        '
        For Each kvp As DictionaryEntry In projectList
            ' Tasks in projects 4, 4 and 7 lead to two scheduleUpdatedRTN calls, one for project 4
            ' and one for project 7.
            Projects.Schedule.scheduleUpdatedRTN(companyKey, userKey, u.OverrideBlank(kvp.Key, 0, ""))
        Next

        Return setResponse()

    End Function

    ' ###########################################################################
    ' # Load Log Time page
    ' ###########################################################################
    Function loadTime(ByVal request As ASObject) As ASObject

        If Not Me.initRequest(request, True, False) Then Return Me.response

        ' parms
        Dim parms As ASObject = Me.parms

        ' get user
        Dim timeUserKey As Long = u.OverrideBlank(parms("UserKey"), 0, "")
        If timeUserKey = 0 Then timeUserKey = userKey

        ' Only view access is checked here; userCanAccessTime is called without editTime.
        If Not userCanAccessTime(timeUserKey) Then Return Me.setResponseAccessDenied()

        ' load dataRow for user whose time we are working on
        Dim dr As DataRow = dl.GetUserRow(timeUserKey)
        ' A missing user row ends the request with error code "-998" and no time data.
        If dr Is Nothing Then
            appendError("-998")
            Return setResponse()
        End If

        ' get data
        With d

            .RemoveParameters(False)
            .AddParameter("@UserKey", timeUserKey)
            ' The same workDate expression is used again for the defaults, the system log window
            ' and the timesheet status, so every query here is keyed on one day.
            .AddParameter("@WorkDate", u.OverrideBlank(parms("workDate"), Now.ToShortDateString()))
            Dim dt As DataTable = .ExecuteDataTable("sptTimeGetUserForWorkDate")

            ' add default times if selected
            If u.OverrideBlank(parms("defaultProjects"), False) Or u.OverrideBlank(parms("defaultSystemLog"), False) Then

                ' convert the data table to arraylist
                Dim fullTimeList As New ArrayList(getArrayFromDataTable(dt))

                ' add default projects
                If u.OverrideBlank(parms("defaultProjects"), False) Then

                    ' get user's default times
                    .RemoveParameters(False)
                    .AddParameter("@UserKey", timeUserKey)
                    .AddParameter("@EndDate", u.OverrideBlank(parms("workDate"), Now.ToShortDateString()))
                    Dim defaults As Array = getArrayFromDataTable(.ExecuteDataTable("sptTaskUserGetDefaultsForTime"))

                    ' push defualt projects into data
                    Dim ctr As Int32 = 1
                    For Each nt As ASObject In defaults

                        ' Is there an existing time entry
                        ' at the day, task / service combo
                        ' of the default
                        Dim DefTaskKey As Long = u.OverrideBlank(nt("TaskKey"), 0, "")
                        Dim DefServiceKey As Long = u.OverrideBlank(nt("ServiceKey"), 0, "")

                        Dim foundTask = False
                        For Each tm As ASObject In fullTimeList
                            Dim ExistingTaskKey As Long = u.OverrideBlank(tm("TaskKey"), 0, "")
                            Dim ExistingServiceKey As Long = u.OverrideBlank(tm("ServiceKey"), 0, "")

                            ' A default matches an existing entry only on both TaskKey and
                            ' ServiceKey. An entry for task 10 with service 3 blocks a default for
                            ' task 10 with service 3, but not one for task 10 with service 4.
                            If ExistingTaskKey = DefTaskKey And ExistingServiceKey = DefServiceKey Then
                                foundTask = True
                                Exit For
                            End If
                        Next

                        If Not foundTask Then
                            nt("TimeKey") = ctr
                            nt("WorkDate") = u.OverrideBlank(parms("workDate"), Now.ToShortDateString())
                            fullTimeList.Add(nt)
                            ctr += 1
                        End If
                    Next

                End If

                If u.OverrideBlank(parms("defaultSystemLog"), False) Then
                    ' convert time zone
                    Dim workDate As Date = u.OverrideBlank(parms("workDate"), Now.ToShortDateString())
                    ' The offset is worked out for the work date in the user's TimeZone, and only
                    ' its Hours part goes to the procedure, so a +5:30 offset is sent as 5.
                    Dim timeZoneOffset As TimeSpan = u.getTimeZoneOffset(workDate, dr("TimeZone"))


                    ' push defualt system logs into data
                    Dim AllDayStart As DateTime
                    Dim AllDayEnd As DateTime

                    ' The window is one day long, starting at the requested work date or at
                    ' today's date when none was sent.
                    If Not parms("workDate") Is Nothing Then
                        AllDayStart = parms("workDate")
                        AllDayEnd = AllDayStart.AddDays(1)
                    Else
                        AllDayStart = Now.ToShortDateString()
                        AllDayEnd = AllDayStart.AddDays(1)
                    End If

                    .RemoveParameters(False)

                    .AddParameter("@UserKey", timeUserKey)
                    .AddParameter("@WorkDate", AllDayStart)
                    .AddParameter("@EndWorkDate", AllDayEnd)
                    .AddParameter("@UTCOffsetHours", timeZoneOffset.Hours)

                    Dim logList As New ArrayList(getArrayFromDataTable(.ExecuteDataTable("sptActionLogGetDefaultsForTime")))
                    Dim ctr As Int32 = 1
                    For Each nt As ASObject In logList

                        ' Is there an existing time entry
                        ' at the day, task / project combo
                        ' of the default
                        Dim DefaultSLTaskKey As Long = u.OverrideBlank(nt("TaskKey"), 0, "")
                        Dim DefaultSLProjectKey As Long = u.OverrideBlank(nt("ProjectKey"), 0, "")

                        Dim foundTask = False
                        For Each tm As ASObject In fullTimeList
                            Dim ExistingTaskKey As Long = u.OverrideBlank(tm("TaskKey"), 0, "")
                            Dim ExistingProjectKey As Long = u.OverrideBlank(tm("ProjectKey"), 0, "")

                            ' System log defaults are matched on TaskKey and ProjectKey, unlike
                            ' project defaults, which are matched on service.
                            If ExistingTaskKey = DefaultSLTaskKey And ExistingProjectKey = DefaultSLProjectKey Then
                                foundTask = True
                                Exit For
                            End If
                        Next

                        If Not foundTask Then
                            nt("TimeKey") = ctr
                            nt("WorkDate") = u.OverrideBlank(parms("workDate"), Now.ToShortDateString())
                            fullTimeList.Add(nt)
                            ctr += 1
                        End If
                    Next

                End If

                ' data("table") receives the merged ASObject array; addTable is not used on this
                ' path.
                data("table") = fullTimeList.ToArray()

            Else

                ' add time list into data package
                Me.addTable(dt, "table")

            End If

            ' add user's timesheets for week
            d.RemoveParameters(False)
            ' The daily timesheet status for the same user and date is sent as timesheets on both
            ' paths.
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@UserKey", timeUserKey)
            d.AddParameter("@WorkDate", u.OverrideBlank(parms("workDate"), Now.ToShortDateString()))
            Me.addTable(d.ExecuteDataTable("sptTimesheetGetDailyStatus"), "timesheets")

            ' push rights
            If timeUserKey <> userKey Then

                ' Either the TimeApprover or the TimeApproverBackupApprover column can make the
                ' current user an approver; both branches return at once, so the final Return only
                ' runs for the user's own time.
                If u.OverrideBlank(dr("TimeApprover"), 0&, "") = userKey Or
                   u.OverrideBlank(dr("TimeApproverBackupApprover"), 0&, "") = userKey Then

                    response("isApprover") = True
                    Return setResponse()
                Else
                    response("isApprover") = False
                    Return setResponse()
                End If

            End If

        End With

        Return setResponse()

    End Function

    ' ###########################################################################
    ' # Load Timers page
    ' ###########################################################################
    Function loadTimers(ByVal request As ASObject) As ASObject

        If Not Me.initRequest(request, True, False) Then Return Me.response

        ' parms
        Dim parms As ASObject = Me.parms

        ' get list of all user timers
        With d
            ' Timers are listed for the current user only; the UserKey in parms is not consulted
            ' here.
            .RemoveParameters(False)
            .AddParameter("@UserKey", userKey)
            Dim dt As DataTable = .ExecuteDataTable("sptTimerGetList")
            Me.addTable(dt, "table")
        End With

        Return setResponse()

    End Function

#Region "Load Today Meetings and Time"

    ''' <summary>
    ''' This shared entry wraps the raw request in a RemoteObjectRequest, runs loadEvents on a new
    ''' handler and returns only the "data" part of the response.
    ''' </summary>
    Public Shared Function loadTodayMeetingsAndTime(request As ASObject) As ASObject
        Dim setRequest As RemoteObjectRequest = New RemoteObjectRequest(request)
        Dim todayHandler As Today = New Today()
        Dim response As ASObject = todayHandler.loadEvents(setRequest)
        Return response("data")
    End Function

    ''' <summary>
    ''' Next load meeting for this date and then load his/her time.
    ''' </summary>
    ''' <param name="request"></param>
    ''' <returns></returns>
    Function loadEvents(ByVal request As ASObject) As ASObject
        If Not Me.initRequest(request, True, False) Then Return Me.response

        ' currentDate arrives as a string; the window below runs from it to one minute before the
        ' next day, so for midnight it ends at 23:59 of the same day.
        Dim currentDate As String = u.OverrideBlank(parms("currentDate"), Today.ToShortDateString)
        Dim calManager As New Calendar(userKey, companyKey, "WJApp")

        ' get list of calendars that should be excluded from the results
        Dim excludeCalendarKeys As String() = New String() {}
        ' Excluded calendar keys arrive as one comma-separated string and are split into an array
        ' only when it is non-empty.
        If u.OverrideBlank(parms("excludeCalendarKeys"), "").Length > 0 Then excludeCalendarKeys = parms("excludeCalendarKeys").Split(",")

        ' Meeting and Events
        Dim updatedFolderList As Array = parms("updatedFolderList")
        Dim events As ArrayList = New ArrayList(calManager.getAllUserMeetings(currentDate, CDate(currentDate).AddDays(1).AddMinutes(-1), , , u.OverrideBlank(parms("includePublicMeetings"), False, ""), "user", , False, False, True, False, excludeCalendarKeys, True, updatedFolderList))

        ' When updatedFolderList is sent, the call is a partial refresh: fresh events are merged
        ' into the client's currentEvents and time entries are not loaded. Without it, the
        ' calendar list and the day's time entries are added as well.
        If updatedFolderList IsNot Nothing Then
            Dim currentEvents As Array = parms("currentEvents")

            If currentEvents IsNot Nothing Then

                ' begin by adding all the updated folders 
                Dim calFolders As ASObject = New ASObject
                ' calFolders works as a set of updated folder keys, checked per client event
                ' below.
                For Each folderKey As Long In updatedFolderList
                    calFolders(folderKey) = True
                Next

                ' delete items in the currentEvents list that are part of these folders
                Dim allTasks As ArrayList = New ArrayList(currentEvents)
                Dim folderDeleteCtr As Int32 = 0
                Dim deleteCtr As Int32 = 0
                ' The index moves on only when nothing was removed, because RemoveAt shifts the
                ' next item into the current slot. deleteCtr caps the passes at 1000, so client
                ' lists longer than that are not fully checked.
                While (folderDeleteCtr < allTasks.Count() And deleteCtr < 1000)
                    Dim item As ASObject = allTasks.Item(folderDeleteCtr)
                    If calFolders(u.OverrideBlank(item("CMFolderKey"), 0&, "")) IsNot Nothing Then
                        allTasks.RemoveAt(folderDeleteCtr)
                    Else
                        folderDeleteCtr += 1
                    End If
                    deleteCtr += 1
                End While

                ' toBeDeleted maps CalendarKey to a client item; a later item with the same key
                ' replaces an earlier one, so only that later item can be removed below.
                Dim toBeDeleted As ASObject = New ASObject

                For Each item As ASObject In allTasks
                    Dim calKey As Long = u.OverrideBlank(item("CalendarKey"), 0&, "")
                    If calKey > 0 Then toBeDeleted(calKey) = item
                Next

                For Each newItem As ASObject In events
                    Dim calKey As Long = u.OverrideBlank(newItem("CalendarKey"), 0&, "")
                    ' Fresh server events replace client copies with the same CalendarKey, so the
                    ' merged list does not hold both.
                    If toBeDeleted(calKey) IsNot Nothing Then
                        allTasks.Remove(toBeDeleted(calKey))
                    End If
                Next

                ' The client items that remain are appended after the fresh events.
                events.AddRange(allTasks.ToArray())
            End If
        Else
            ' force the folder list to load
            data("calendarList") = calManager.lastCalendarList

            ' Time
            With d
                .RemoveParameters(False)
                .AddParameter("@UserKey", userKey)
                .AddParameter("@WorkDate", currentDate)

                ' get data into time view
                Dim v As DataView = .ExecuteDataView("sptTimeGetUserForWorkDate")
                ' Each time row becomes a calendar-style item; a null StartTime turns it into an
                ' all-day item on currentDate with no EventEnd.
                For Each r As Object In v
                    Dim calItem As ASObject = New ASObject
                    calItem("TimeKey") = r("TimeKey")
                    calItem("ProjectNumber") = r("ProjectNumber")
                    calItem("ProjectName") = r("ProjectName")
                    calItem("TaskName") = r("TaskName")
                    calItem("ServiceName") = r("ServiceName")
                    calItem("Comments") = r("Comments")
                    calItem("ActualHours") = r("ActualHours")
                    calItem("Status") = r("Status")
                    calItem("ApprovalComments") = r("ApprovalComments")
                    calItem("TimeSheetKey") = r("TimeSheetKey")
                    If IsDBNull(r("StartTime")) Then
                        calItem("IsAllDay") = 1
                        calItem("EventStart") = currentDate
                    Else
                        calItem("IsAllDay") = 0
                        calItem("EventStart") = r("StartTime")
                        calItem("EventEnd") = r("EndTime")
                    End If

                    events.Add(calItem)
                Next r
            End With

        End If
        ' events holds meetings and, on a full load, time items as well, all sent as one array.
        data("events") = events.ToArray()
        Return setResponse()
    End Function

#End Region

#Region "Handle Online Time"

    ''' <summary>
    ''' Returns the tables needed by timesheet listing
    ''' Online time will run the same timesheets data
    ''' as anything else. To avoid any confusion,
    ''' separating from the rest
    ''' 
    ''' </summary>
    ''' <param name="request"></param>
    ''' <returns></returns>
    Public Function getTimeSheetsListing(ByVal request As ASObject) As ASObject
        If Not Me.initRequest(request, True, False) Then Return Me.response

        ' parms
        Dim entity As String = u.OverrideBlank(parms("Entity"), "employee")
        Dim entityKey As Long = u.OverrideBlank(parms("EntityKey"), 0, "")
        ' An EntityKey of 0 skips the access check and then lists timesheets for user key 0.
        If entityKey <> 0 AndAlso Not userCanAccessTime(entityKey) Then Return Me.setResponseAccessDenied()

        ' pass along user name
        If Not loaded("loaded") Then packageSetup(data, , , , "connectionsTimesheets")

        ' The entity key is passed as the user key of the private overload, which filters the
        ' listing view by UserKey.
        dt = getTimeSheetsListing(entityKey, entity)
        addTable(dt, "timesheets")

        Return setResponse
    End Function

    ''' <summary>
    ''' Returns the timesheets listing
    ''' 
    ''' </summary>
    ''' <param name="userKey">user key</param>
    ''' <param name="entity">optional: entity</param>
    ''' <returns></returns>
    Private Function getTimeSheetsListing(userKey As Long, entity As String) As DataTable
        Dim isAdmin As Boolean = dl.UserIsAdmin(userKey)

        ' sql query
        Dim sSQL As String = ""
        ' The view's spaced column names are aliased to plain names that the client reads:
        ' StartDate, EndDate, TotalHours and Status.
        sSQL = "SELECT TimeSheetKey, [Start Date] AS StartDate, [End Date] AS EndDate, [Total Hours] AS TotalHours, [Approval Status] AS Status "
        sSQL &= vbCrLf & "From vListing_TimeSheet (nolock)"

        ' set clause
        sSQL &= vbCrLf & "WHERE UserKey = " & userKey.ToString

        With d
            .RemoveParameters(False)
            ' The query goes through the class field dt, which the public overload then reads
            ' back.
            dt = d.ExecuteDataTable(CommandType.Text, sSQL)
        End With
        Return dt
    End Function

    ''' <summary>
    ''' Checks if userKey can access (view or edit) user's timeKey
    ''' </summary>
    ''' <param name="timeUserKey">userkey whose time is to be accessed</param>
    ''' <param name="editTime">optional: defaults to false i.e. view access</param>
    ''' <returns>true if userkey has access to timeKey, false otherwise</returns>
    Private Function userCanAccessTime(timeUserKey As Long, Optional editTime As Boolean = False) As Boolean
        Dim sSQL As String = ""

        With Me
            ' Access to one's own time is always granted; every other rule applies only when the
            ' target user differs.
            If timeUserKey <> .userKey Then

                ' billingeditanyone and billingviewalltime both grant access without looking at
                ' editTime, so either one also permits edits here.
                If .hasRight("billingeditanyone", True) Then

                ElseIf .hasRight("billingviewalltime", True) Then

                ' With approver rights, the target user's row must name the current user as
                ' TimeApprover or BackupApprover; the COUNT is 0 or more.
                ElseIf .hasRight("billingviewusersiapprove", True) _
                    Or .hasRight("billingeditusersiapprove", True) Then

                    sSQL = "SELECT COUNT(UserKey) AS CanViewOrEditTime FROM tUser WHERE UserKey = " &
                    timeUserKey & " AND (TimeApprover = " & .userKey & " OR BackupApprover = " & .userKey & ")"

                    Dim canViewOrEdit As Int16 = d.ExecuteDataRow(CommandType.Text, sSQL).Item("CanViewOrEditTime")

                    ' A zero count denies access. Otherwise an edit request needs
                    ' billingeditusersiapprove, so a view-only approver asking to edit gets False.
                    If canViewOrEdit = 0 Then
                        Return False
                    Else
                        If editTime And Not .hasRight("billingeditusersiapprove", True) Then Return False
                    End If
                Else
                    ' A user with none of these rights cannot see anyone else's time.
                    Return False
                End If

            End If
        End With

        Return True

    End Function

#End Region

    ' ###########################################################################
    ' # Load Meeting page
    ' ###########################################################################
    ''' <summary>
    ''' Equivalent method in Meeting to init a meeting object before edit
    ''' </summary>
    ''' <param name="request"></param>
    ''' <returns></returns>
    ''' <remarks>Historically, user module used to own meetings and events, but not anymore. CM module handles everything these days
    ''' <see cref="WJAPP.Modules.CM.Meeting.initMeeting"/></remarks>
    Function initMeeting(ByVal request As ASObject) As ASObject
        If Not Me.initRequest(request, True, False) Then Return Me.response


        ' parms
        Dim meetingParms As New ASObject
        ' get user/company session data
        Dim session As New DBSession
        ' The session's TimeZoneIndex is used further down to shift DateCreated into the user's
        ' local time.
        session.Load("user", userKey)

        ' load list data
        If Not loaded("loaded") Then

            ' Lists, rights and user defaults are packaged only on the client's first load, as
            ' signalled by loaded("loaded").
            packageSetup(data, , "billingusetimesheet,accteditanytime,timetotasksnocompletedpreds,prjTimeCompletedTask,caladdmeetings", "RequireCommentsOnTime,RequireTimeDetails,UseMilitaryTime,TimerInterval,TimerRounding,ReqProjectOnTime,ReqServiceOnTime,ShowServicesOnGrid,TimeSheetPeriod")

            ' get user row
            Dim dr = permissions.user

            ' default service/rate level
            data("defaultServiceKey") = dr("ServiceKey")
            data("defaultServiceName") = dr("ServiceDescription")
            data("rateLevel") = u.OverrideBlank(dr("RateLevel"), 1, "")

            ' push userKey in the data package
            data("userKey") = userKey

            ' push user rights
            If u.OverrideNull(dr("TimeApprover"), 0&) = userKey Then data("canApprove") = True

            ' Setup WebDav access keys
            WJAPP.Framework.CommonObjects.WebDAVUtils.initWebdav(companyKey, userKey, data)
        End If

        Dim meeting As ASObject = New ASObject

        ' Events in pull calendar folders come from PullCalendar instead of calMgr and get a
        ' reduced package: a single organizer attendee, no attachments, and an early return.
        If Sync.PullCalendar.isPullCalendar(u.OverrideBlank(parms("CMFolderKey"), 0&, "")) Then
            Dim pullCalendar As Sync.PullCalendar = New Sync.PullCalendar(parms("CMFolderKey"), Me.userKey, Me.companyKey, Me.timeZoneIndex)

            ' get the meeting
            meeting = pullCalendar.getEvent(parms("CalendarKey"))

            ' push rights
            If u.OverrideBlank(meeting("editLevel"), 0&, "") = 0 Then
                ' Access denied is appended, but the pull calendar meeting is still placed in data
                ' afterwards.
                appendAccessDenied()
            End If

            meeting("isPullCalendar") = True
            data("meeting") = meeting

            ' attendees
            ' Note: attendees is a replacement of attendee 
            Dim attendee As ASObject = New ASObject
            attendee("Entity") = "Organizer"
            attendee("EntityKey") = u.OverrideBlank(meeting("OrganizerKey"), 0&, "")
            attendee("UserName") = u.OverrideBlank(meeting("AuthorName"))

            ' push the attendee into the data's collection
            Dim attendees As ArrayList = New System.Collections.ArrayList
            attendees.Add(attendee)
            data("attendees") = attendees.ToArray()

            'attachments
            data("attachments") = (New ArrayList).ToArray()


            Return setResponse()
        End If

        ' get meeting
        meeting = calMgr.getEvent(parms("CalendarKey"), True, True, 0)


        ' right check
        If u.OverrideBlank(meeting("BudgetTaskKey"), 0&, "") > 0 Then
            If Not hasRight("timealltasks", True) Then

                Dim AssignedUserTaskCtr As Long = dl.ValidUserTask(meeting("ProjectKey"), meeting("TaskID"), userKey)

                If AssignedUserTaskCtr > 0 Then
                    meeting("AssignedUser") = 1
                Else
                    meeting("AssignedUser") = 0
                End If
                meeting("RightAllTasks") = 0
            Else
                meeting("RightAllTasks") = 1
                meeting("AssignedUser") = 1
            End If
        Else
            meeting("RightAllTasks") = 1
            meeting("AssignedUser") = 0
        End If

        ' adjust creation date to local time
        If IsDate(meeting("DateCreated")) Then
            ' The stored creation time is shifted into the user's zone only when it parses as a
            ' date.
            meeting("DateCreated") = u.ToLocalTime(meeting("DateCreated"), session.TimeZoneIndex)
        End If

        ' need unformatted description
        meeting("DescriptionNoFormat") = u.StripHTML(meeting("Description"))

        ' get custom fields
        Dim cm As CFManager = New CFManager
        ' Custom field values load only when the meeting has a positive CustomFieldKey.
        If u.OverrideBlank(meeting("CustomFieldKey"), 0&, "") > 0 Then meeting("CF") = cm.loadCF(0, meeting("CustomFieldKey"), False, userKey)

        ' An editLevel of 0 appends access denied and leaves the meeting out of data; 1 or 2 sends
        ' the full package; any other value falls through with no meeting data.
        Select Case u.OverrideBlank(meeting("editLevel"), 0&, "")
            Case 0
                ' reset all data
                appendAccessDenied()
            Case 1, 2
                ' allowed to edit events its own calendar
                ' Let's push the user controlled folder list
                data("userCalendars") = WJAPP.Framework.LookupUtils.packageLookupList(calMgr.getUserCalendars(), "FolderName", "CMFolderKey")
                data("meeting") = meeting
                data("attendees") = calMgr.getAttendees(parms("CalendarKey"))
                data("attachments") = calMgr.getAttachments(parms("CalendarKey"))
                data("isAttendee") = calMgr.isAttendee(userKey, data("attendees"))
                data("isApprover") = calMgr.isApprover(userKey, meeting)

                ' log application access
                dl.logAppHistory(companyKey, userKey, "Calendar", "user.meeting", parms("CalendarKey"), data("meeting")("Subject"))

                Return setResponse()
        End Select

        Return setResponse()

    End Function

    ''' <summary>
    ''' Approve Meeting If Meeting Approval is Enabled
    ''' Approve Comments Added
    ''' User sends return approval email if user is attendee for approved one.  
    ''' </summary>
    ''' <param name="request"></param>
    ''' <returns></returns>
    Function approveMeeting(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        ' Status 4 means approved. The returned key is the approver, or -1 when the procedure did
        ' not approve.
        Dim approverKey As Long = setApprovalStatus(u.OverrideBlank(parms("calendarKey"), 0, ""), 4, parms("approvalComments"))

        ' log app/comp event
        If approverKey > 0 Then
            response("approved") = True

            ' Growl, API notification, status update and event log follow only after a positive
            ' approver key, in this order.
            u.notificationGrowlOnly(companyKey, userKey, Utilities.NotificationType.Meeting, u.OverrideBlank(parms("calendarKey"), 0, ""), approverKey)

            ' publish API notification
            u.publishAPINotification(companyKey, userKey, Utilities.NotificationType.Meeting, u.OverrideBlank(parms("calendarKey"), 0, ""), approverKey)

            u.notificationApprovalStatusUpdate(companyKey, userKey, Utilities.NotificationType.Meeting, u.OverrideBlank(parms("calendarKey"), 0, ""), "approved")

            dl.LogEvent(companyKey, userKey, "Meeting Approval", parms("calendarKey"), "Approved")
        End If

        Return setResponse()
    End Function

    '
    '#########################################################################
    ' rejectMeeting
    '#########################################################################
    Public Function rejectMeeting(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        ' Status 3 means rejected; the rest mirrors approveMeeting, with "rejected" as the status
        ' text.
        Dim approverKey As Long = setApprovalStatus(u.OverrideBlank(parms("calendarKey"), 0, ""), 3, parms("approvalComments"))

        ' log app/comp event
        If approverKey > 0 Then
            response("rejected") = True

            u.notificationGrowlOnly(companyKey, userKey, Utilities.NotificationType.Meeting, u.OverrideBlank(parms("calendarKey"), 0, ""), approverKey)

            ' publish API notification
            u.publishAPINotification(companyKey, userKey, Utilities.NotificationType.Meeting, u.OverrideBlank(parms("calendarKey"), 0, ""), approverKey)

            u.notificationApprovalStatusUpdate(companyKey, userKey, Utilities.NotificationType.Meeting, u.OverrideBlank(parms("calendarKey"), 0, ""), "rejected")

            dl.LogEvent(companyKey, userKey, "Meeting Approval", parms("calendarKey"), "Rejected")
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' A positive return value from spCalendarManagerApprove is taken as the approver user key. The
    ''' attendee refresh is sent first and the email after it, and every early exit in the email
    ''' part still returns that key, so the caller notifies even when no mail goes out.
    ''' </summary>
    Private Function setApprovalStatus(calendarKey As Long, status As Int16, Optional approvalComments As String = Nothing) As Long
        '
        ' status:
        '   3 = rejected
        '   4 = approved
        '
        Dim approverKey As Long

        d.RemoveParameters(False)
        d.AddParameter("@CalendarKey", calendarKey)
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@Status", status)
        d.AddParameter("@ApprovalComments", u.DBValue(approvalComments))

        d.ExecNonQuery("spCalendarManagerApprove")

        If d.ReturnValue > 0 Then
            approverKey = d.ReturnValue

            ' notify attendee
            Dim data As New ASObject
            ' hardRefresh is set on the event payload so listeners of calendar.meetingUpdated
            ' receive the meeting key with a forced refresh flag.
            Dim eventData As New ASObject
            eventData("CalendarKey") = calendarKey
            eventData("hardRefresh") = True
            data("CalendarKey") = calendarKey
            data("meeting") = eventData

            u.realTimeNotification(companyKey, userKey, "calendar.meetingUpdated", data)

            '
            ' send email
            '
            Dim userRights As New Rights(userKey, True)
            Dim approverDR As DataRow = dl.GetUserRow(approverKey)
            ' With no approver row, the email is skipped but the approval still counts as done.
            If approverDR Is Nothing Then Return approverKey

            Dim email As EmailV2 = New EmailV2(companyKey, userKey)

            With email

                Dim attendeeEmail As String = u.OverrideNull(approverDR("Email"))
                If Not u.ValidateEMail(attendeeEmail) Then
                    Return approverKey
                End If

                Dim meeting As ASObject = calMgr.getEvent(calendarKey, True, True, 0)

                If meeting Is Nothing Then
                    Return approverKey
                End If

                ' header info
                .from = userEmail
                .fromName = userName
                .addTo(attendeeEmail, u.OverrideNull(approverDR("UserName")))

                ' Three candidate time zone indexes are nested here: the approver row's, the
                ' meeting's, and the current user's from Rights.
                Dim wkTimeZoneIndex As Int32 = CInt(u.OverrideNull(approverDR("TimeZoneIndex"), u.OverrideBlank(meeting("TimeZoneIndex"), userRights.TimeZoneIndex, "")))
                '
                ' START by setting 2 sets of date values the DB value 
                ' and the user's local time values
                '
                Dim userEventStart As DateTime = u.ToLocalTime(u.OverrideBlank(meeting("DBEventStart")), wkTimeZoneIndex, u.OverrideBlank(meeting("TimeZoneIndex"), wkTimeZoneIndex, ""))
                ' Both DB times are converted from the meeting's zone into the chosen index, so
                ' the email shows times in the recipient's zone.
                Dim userEventEnd As DateTime = u.ToLocalTime(u.OverrideBlank(meeting("DBEventEnd")), wkTimeZoneIndex, u.OverrideBlank(meeting("TimeZoneIndex"), wkTimeZoneIndex, ""))

                ' add in the correct time to send emails, taking timezones and standard into consideration
                ' set up the user's culture for formatting
                Dim culture As Globalization.CultureInfo = u.ci(userRights.Culture)

                ' set the 
                Dim sUserEventStart As String
                Dim sUserEventEnd As String
                Dim emailData As New ASObject

                ' All-day events show only the long date; timed events show full date and time
                ' followed by the zone name.
                If u.OverrideBlank(meeting("AllDayEvent"), 0&, "") = 1 Then
                    sUserEventStart = Format(userEventStart, culture.DateTimeFormat.LongDatePattern)
                    sUserEventEnd = Format(userEventEnd, culture.DateTimeFormat.LongDatePattern)
                Else
                    sUserEventStart = Format(userEventStart, culture.DateTimeFormat.FullDateTimePattern) & " " & u.TimeZoneName(wkTimeZoneIndex)
                    sUserEventEnd = Format(userEventEnd, culture.DateTimeFormat.FullDateTimePattern) & " " & u.TimeZoneName(wkTimeZoneIndex)
                End If

                emailData("toUserKey") = approverKey
                emailData("sUserEventStart") = sUserEventStart
                emailData("sUserEventEnd") = sUserEventEnd
                emailData("approvalStatus") = status

                ' Any status other than 3 gets the approved subject.
                Const APPROVALREJECTED As Int16 = 3
                Const APPROVALAPPROVED As Int16 = 4

                If status = APPROVALREJECTED Then
                    .subject = .localizeSubject("|43487|Meeting has been rejected: |", EmailV2.EmailType.CalendarEventApproval) & u.OverrideBlank(meeting("Subject")) & " " & sUserEventStart
                Else
                    .subject = .localizeSubject("|43488|Meeting has been approved: |", EmailV2.EmailType.CalendarEventApproval) & u.OverrideBlank(meeting("Subject")) & " " & sUserEventStart
                End If
                ' Mail is sent only when processEmailPage returns a positive value.
                If .processEmailPage(EmailV2.EmailType.CalendarEventApproval, calendarKey, emailData) > 0 Then
                    .sendMail()
                End If

            End With

            Return approverKey
        End If

        ' A return value of -1 is reported as "No approver specified"; any other non-positive
        ' value returns -1 without an error message.
        Select Case d.ReturnValue
            Case -1
                appendError("No approver specified")
        End Select

        Return -1&

    End Function

    ' ###########################################################################
    ' # Update / Create Meeting
    ' ###########################################################################
    Function updateAttendance(ByVal request As ASObject) As ASObject

        ' The CM Meeting handler does the work on a fresh RemoteObjectRequest; only its error
        ' message is copied into this response.
        If Not Me.initRequest(request, True, False) Then Return Me.response

        ' attempt to update the attendance
        Dim calRequest As New RemoteObjectRequest(request)
        Dim meeting As Modules.CM.Meeting = New Modules.CM.Meeting


        Dim calManagerResponse As ASObject = meeting.updateAttendance(calRequest)
        If Me.responseErrorsExist(calManagerResponse) Then

            ' log errors
            appendError(getResponseErrorMessage(calManagerResponse))

        End If

        Return setResponse()

    End Function

#Region " Calendar Manager "

    ''' <summary>
    ''' Cached per handler instance so that initMeeting, setApprovalStatus and updateUserCalendar
    ''' share one manager.
    ''' </summary>
    Private _calMgr As MobileCalendarManager
    ''' <summary>
    ''' calendar Manager on the server
    ''' </summary>
    Private ReadOnly Property calMgr() As MobileCalendarManager
        Get
            ' The manager is built on first use, and loadPreferences runs before the constructor
            ' reads permissions.Pref("UseMilitaryTime").
            If _calMgr Is Nothing Then
                Me.loadPreferences(companyKey)
                _calMgr = New MobileCalendarManager(Me.companyKey,
                                      Me.userKey,
                                      System.Web.HttpContext.Current.Application,
                                      "WJAPP",
                                      Me.timeZoneIndex,
                                      Me.culture,
                                      u.DBBool(Me.permissions.Pref("UseMilitaryTime")),
                                      "#CCC",
                                      "#CCC")
            End If
            Return _calMgr
        End Get
    End Property

    Public Function updateUserCalendar(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        ' The calendar key and the user's folder key are read from parms and passed to the cached
        ' manager.
        calMgr.updateUserCalendar(u.OverrideBlank(parms("CalendarKey"), 0, ""),
                                           u.OverrideBlank(parms("UserCMFolderKey"), 0, ""))
        Return setResponse()
    End Function

#End Region

End Class
End Namespace
