' Serves the project schedule screen and its task dialogs by answering requests that arrive as
' Fluorine ASObject bags. Nearly every public function follows one sequence: initRequest must
' succeed, then access is checked on the project, task or task user keys taken from parms, then
' one or more stored procedures are run and their results are placed in data or response before
' setResponse returns. initSchedule, initTask and initTaskAdd package roles and settings only when
' the client has not yet reported a loaded state. The _forAPI flag, fixed by the constructor,
' decides which of two shapes getTask returns. setD lets a caller supply the data access object
' and the user and company keys directly.
#Region " Imports "

Imports System.Data
Imports System.Collections
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.FrameWork
Imports WJAPP.Framework

Imports WJAPI

#End Region

Namespace WJAPP.Modules.Projects
Partial Public Class Schedule
    Inherits TransactionEntryBase
    Implements IValidation

#Region " Class Constructor "

    ''' <summary>
    ''' The default constructor gives the non-API behaviour, so getTask returns the screen-oriented
    ''' task shape.
    ''' </summary>
    Public Sub New()
        _forAPI = False
    End Sub

    ''' <summary>
    ''' The untyped forAPI argument is converted to Boolean when assigned; getTask reads the flag to
    ''' choose the spApiTaskGet result shape over the screen shape.
    ''' </summary>
    Public Sub New(ByVal forAPI)
        _forAPI = forAPI
    End Sub

#End Region 'Class Constructor

#Region " Class Properties"

    Private _updateDM As Object
    Private _forAPI As Boolean = False

#End Region 'Class Properties

#Region " Class Methods "
    ''' <summary>
    ''' Assigns one DAL instance to both Me.d and f.d, so queries issued through either member share
    ''' it, and replaces the user and company keys used as stored procedure parameters below.
    ''' </summary>
    Public Sub setD(ByVal d As GALTEVIO.Framework.DAL, ByVal userKey As Long, ByVal companyKey As Long)
        Me.d = d
        f.d = d
        Me.userKey = userKey
        Me.companyKey = companyKey
    End Sub

    ''' <summary>
    ''' Performs no save of its own here: a failed initRequest returns the prepared response,
    ''' otherwise the standard response is built.
    ''' </summary>
    Public Overrides Function updateData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        If Not initRequest(request, True) Then Return response

        Return setResponse()

    End Function

    Private htScheduleDirections As Hashtable

    ''' <summary>
    ''' Scheduling direction codes, measured from the project start (1) or the project end (2).
    ''' </summary>
    Private Const FROM_PROJECT_START As Short = 1
    Private Const FROM_PROJECT_END As Short = 2

    ''' <summary>
    ''' Task constraint type codes, 0 through 7.
    ''' </summary>
    Private Const AS_SOON_AS_POSSIBLE As Short = 0
    Private Const AS_LATE_AS_POSSIBLE As Short = 0
    Private Const MUST_START_ON As Short = 1
    Private Const MUST_FINISH_ON As Short = 2
    Private Const FINISH_NO_EARLIER_THAN As Short = 3
    Private Const FINISH_NO_LATER_THAN As Short = 4
    Private Const START_NO_EARLIER_THAN As Short = 5
    Private Const START_NO_LATER_THAN As Short = 6
    Private Const DURATION_OF_PROJECT As Short = 7

    ''' <summary>
    ''' Day codes with 0 for any day, then Sunday = 1 through Saturday = 7, the same numbering as
    ''' Visual Basic's vbSunday through vbSaturday.
    ''' </summary>
    Private Const ANY_DAY As Short = 0
    Private Const SUNDAY As Short = 1
    Private Const MONDAY As Short = 2
    Private Const TUESDAY As Short = 3
    Private Const WEDNESDAY As Short = 4
    Private Const THURSDAY As Short = 5
    Private Const FRIDAY As Short = 6
    Private Const SATURDAY As Short = 7

    Private emptyIGFieldList As New ASObject

#Region " Schedule Initialization "
    Public Function initSchedule(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True) Then Return response

        ' OverrideBlank is given 0 as its fallback, and that value becomes @ProjectKey for
        ' sptProjectGet2 and the key for every access check below.
        Dim projectKey As Long = OverrideBlank(parms("ProjectKey"), 0, "")

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey, SqlDbType.Int)
        d.AddParameter("@UserKey", userKey, SqlDbType.Int)
        d.AddParameter("@ProjectKey", projectKey, SqlDbType.Int)

        Dim project As ASObject = d.ExecuteASObject("sptProjectGet2")

        Dim isTemplate As Boolean = False
        ' Only a Template value equal to 1 marks the project as a template; any other value leaves
        ' isTemplate False, which later selects the schedule column set rather than the template
        ' one.
        If OverrideBlank(project("Template"), 0, "") = 1 Then isTemplate = True

        'NAMING KLUDGE until we are ready to move to a new company
        If isTemplate Then
            If Not checkAccess("tProject", projectKey) Then Return setResponseAccessDenied()
        Else
            If Not checkAccess("tProject", projectKey) Then Return setResponseAccessDenied()
        End If

        ' Roles, settings and WebDAV data are packaged only when the request does not report
        ' loaded("loaded"), so later calls from a client that already holds them skip this work.
        If Not loaded("loaded") Then
            packageSetup(data, "", "adminUserSettings,prjedittasks,prjUnlockLocked,prjEditToDos,prjDeleteToDos,prjnotes,prjViewToDos,prjEditTeam,adminsetup_globaloptionslists,prjeditestimate", "ActualDateUpdatesPlan,AutoScheduleProjects,AutoScheduleTaskEndDate,UseToDo,UseStatusOnToDo,UseTypeOnToDo,CrossProjectPreds,DisplayAssignedServicesOnly,AvalaraEnabled,WeekendBucket,SendAssignmentEmail", "projectSchedule|projectTemplate", "")
            GALTEVIO.Framework.WebDAVUtils.initWebdav(companyKey, userKey, data)
        End If


        'Default the working days to monday through friday if no days are flagged as working
        If OverrideBlank(project("WorkSun"), 0, "") + OverrideBlank(project("WorkMon"), 0, "") _
            + OverrideBlank(project("WorkTue"), 0, "") + OverrideBlank(project("WorkWed"), 0, "") _
            + OverrideBlank(project("WorkThur"), 0, "") + OverrideBlank(project("WorkFri"), 0, "") _
            + OverrideBlank(project("WorkSat"), 0, "") = 0 Then
            ' Runs only when all seven flags add up to 0. With every flag blank or 0, Monday to
            ' Friday become 1 while Sunday and Saturday stay as they were. If only WorkSat is 1,
            ' the sum is 1 and no flags change.
            project("WorkMon") = 1
            project("WorkTue") = 1
            project("WorkWed") = 1
            project("WorkThur") = 1
            project("WorkFri") = 1
        End If

        ' Keeps the status key as it was loaded beside the current one, so the client holds both
        ' values inside data("project").
        project("OldProjectStatusKey") = project("ProjectStatusKey")
        data("project") = project

        'Get List of ColSets
        If Not isTemplate Then
            ' The grid entity name depends on the template flag: grdProjectScheduleCols for
            ' projects and grdProjectTemplateCols for templates, each scoped by company and user
            ' and stored under "colSets".
            d.RemoveParameters()
            d.AddParameter("@Entity", "grdProjectScheduleCols")
            d.AddParameter("@EntityKey", companyKey, SqlDbType.Int)
            d.AddParameter("@UserKey", userKey, SqlDbType.Int)
            addTable(d.ExecuteDataTable("sptGridColSetGet"), "colSets")
        Else
            d.RemoveParameters()
            d.AddParameter("@Entity", "grdProjectTemplateCols")
            d.AddParameter("@EntityKey", companyKey, SqlDbType.Int)
            d.AddParameter("@UserKey", userKey, SqlDbType.Int)
            addTable(d.ExecuteDataTable("sptGridColSetGet"), "colSets")
        End If

        'Get ToDo lookups
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey, SqlDbType.Int)
        d.AddParameter("@Entity", "ToDo")
        data("activityStatus") = WJAPP.Framework.LookupUtils.packageLookupList(d.ExecuteDataTable("sptActivityStatusGetList"), "StatusName", _
                                                   "ActivityStatusKey", "", "Completed", "")

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey, SqlDbType.Int)
        data("taskPriority") = WJAPP.Framework.LookupUtils.packageLookupList(d.ExecuteDataTable("sptTaskPriorityGetList"), "PriorityName", _
                                                 "TaskPriorityKey", "", "IsDefault", "Active")

        ' Upper-casing makes the match case-insensitive. "Development" and "qa-east" (which
        ' becomes "QA-EAST") both set edit3DevMode, while "Production" leaves it unset.
        Dim installationLocation As String = OverrideBlank(GetAppSetting("InstallLocation")).ToUpper()
        If installationLocation = "DEVELOPMENT" Or installationLocation.StartsWith("QA") Then response("edit3DevMode") = True

        ' The history description joins the project's number and name with " - ". For example,
        ' 1024 and Website give "1024 - Website".
        f.logAppHistory(companyKey, userKey, "Projects", "projects.dashboard.dash", projectKey, _
                        data("project")("ProjectNumber") & " - " & data("project")("ProjectName"), "", "i-projects")

        Return setResponse()

    End Function

    Public Function loadAssignedUsers(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True) Then Return response

        ' The project key from parms, with 0 as the fallback, has to pass the tProject access
        ' check before spProjectLoadAssignedUsers runs.
        If Not checkAccess("tProject", OverrideBlank(parms("ProjectKey"), 0, "")) Then Return setResponseAccessDenied()

        d.RemoveParameters()
        d.AddParameter("@ProjectKey", SqlDbType.Int, OverrideBlank(parms("ProjectKey"), 0, ""))

        addTable(d.ExecuteDataTable("spProjectLoadAssignedUsers"), "users")

        Return setResponse()

    End Function

    Public Function loadTaskUserStatuses(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True) Then Return response

        ' This local variable hides the class field of the same name, so the statuses belong to
        ' the user sent in parms. That value is passed as both @EntityKey and @UserKey.
        Dim userKey As Long = OverrideBlank(parms("UserKey"), 0, "")

        ' A zero, negative or blank user key returns an empty list under taskUserStatus without
        ' running the query.
        If userKey <= 0 Then
            data("taskUserStatus") = New ArrayList
            Return setResponse()
        End If

        d.RemoveParameters()
        d.AddParameter("@EntityKey", userKey)
        d.AddParameter("@Entity", "user")
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@ReturnAll", 0)
        data("taskUserStatus") = WJAPP.Framework.LookupUtils.packageLookupList(d.ExecuteDataTable("sptTaskUserStatusLoadDefaults"), "StatusName", "TaskUserStatusKey", "", "IsDefault", "")

        Return setResponse()

    End Function

    Public Function loadPeopleAndServicesToAssign(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True) Then Return response

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@ProjectKey", parms("ProjectKey"))
        d.AddParameter("@IncludeUserServices", 1)
        d.AddParameter("@UserKey", userKey)

        ' Expects three result tables in this order: users, services, then user-to-service links.
        ' Indexing Tables(2) throws if the procedure returns fewer.
        Dim results As DataSet = d.ExecuteDataset("sptProjectGetToAssign")

        addTable(results.Tables(0), "users")
        addTable(results.Tables(1), "services")
        addTable(results.Tables(2), "userServices")

        Return setResponse()

    End Function

    Public Function loadAllUsers(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True) Then Return response

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        d.AddParameter("@ProjectKey", SqlDbType.Int, OverrideBlank(parms("ProjectKey"), 0, ""))
        ' Lists the company users available for the project named in parms, stored under "users".
        addTable(d.ExecuteDataTable("sptUserGetProjectAvailableList"), "users")

        Return setResponse()

    End Function

    Public Function loadServices(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True) Then Return response

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)

        ' Returns the company-wide service list; no project key is involved.
        addTable(d.ExecuteDataTable("sptServiceGetList"), "services")

        Return setResponse()

    End Function

    Public Function getTrackBudgetRestriction(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True) Then Return response

        If Not checkAccess("tProject", OverrideBlank(parms("projectKey"), 0, "")) Then Return setResponseAccessDenied()

        d.RemoveParameters()
        d.AddParameter("@ProjectKey", OverrideBlank(parms("projectKey"), 0, ""))
        ' Lists the project's tasks as spScheduleGetTaskResetTrackBudget returns them; note that
        ' the parms key here is the lower-case "projectKey".
        addTable(d.ExecuteDataTable("spScheduleGetTaskResetTrackBudget"), "tasks")

        Return setResponse()

    End Function

    Public Function getOpenToDosForSchedule(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True) Then Return response

        Dim projectKey As Long = OverrideBlank(parms("projectKey"), 0, "")

        If Not checkAccess("tProject", projectKey) Then Return setResponseAccessDenied()

        d.RemoveParameters()
        d.AddParameter("@ProjectKey", projectKey)
        d.AddParameter("@UserKey", userKey)
        addTable(d.ExecuteDataTable("sptTaskGetOpenToDosForProject"), "table")

        Return setResponse()

    End Function

    Public Function getOtherProjectsDD(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True) Then Return response

        Dim projectKey As Long = OverrideBlank(parms("projectKey"), 0, "")

        ' Both checks must pass: the caller needs access to the project and to the task user row
        ' whose hours are drilled into.
        If Not checkAccess("tProject", projectKey) Then Return setResponseAccessDenied()
        If Not checkAccess("tTaskUser", OverrideBlank(parms("taskUserKey"), 0, "")) Then Return setResponseAccessDenied()

        d.RemoveParameters()
        d.AddParameter("@TaskUserKey", OverrideBlank(parms("taskUserKey"), 0, ""))
        d.AddParameter("@Offset", OverrideBlank(parms("offset"), 0, ""))
        ' @GetActuals is added only when prevWeek is true. Otherwise the parameter is left off and
        ' the procedure's own default applies.
        If OverrideBlank(parms("prevWeek"), False, "") Then d.AddParameter("@GetActuals", 1)
        addTable(d.ExecuteDataTable("sptTaskUserHourGetDrillDown"), "table")

        Return setResponse()

    End Function

    Public Function initTask(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True) Then Return response

        'Get project key from task key if this is a "vanilla send" from another module (recently added)
        If OverrideBlank(parms("projectKey"), 0, "") = 0 And OverrideBlank(parms("taskKey"), 0, "") > 0 Then
            d.RemoveParameters()
            d.AddParameter("@TaskKey", parms("taskKey"))
            Dim dr As DataRow = d.ExecuteDataRow("sptTaskGetForTime")
            If d.Populated Then parms("projectKey") = dr("ProjectKey")
        End If

        If Not checkAccess("tProject", parms("projectKey")) Then Return setResponseAccessDenied()

        Dim roles As String = "prjViewToDos," & _
        "prjEditToDos," & _
        "prjeditmastertaskdefs," & _
        "prjEditTeam," & _
        "prjedittasks," & _
        "prjUnlockLocked," & _
        "prjviewtasks," & _
        "prjEditOtherToDos," & _
        "UseStatusOnToDo," & _
        "prjnotes," & _
        "prjDeleteToDos," & _
        "adminUserSettings"

        Dim settings As String = _
        "Customizations," & _
        "UseToDo," & _
        "UseStatusOnToDo," & _
        "UseTypeOnToDo," & _
        "CrossProjectPreds"

        If Not loaded("loaded") Then
            ' The role and setting lists above are packaged together with the taskEditToDo layout
            ' only on the first, unloaded request.
            packageSetup(data, "", roles, settings, "taskEditToDo")
            GALTEVIO.Framework.WebDAVUtils.initWebdav(companyKey, userKey, data)
        End If

        d.RemoveParameters()
        d.AddParameter("@ProjectKey", parms("projectKey"))
        d.AddParameter("@CompanyKey", companyKey)
        ' Uses sptProjectGet with project and company keys, not the sptProjectGet2 call that
        ' initSchedule uses.
        data("project") = d.ExecuteASObject("sptProjectGet")

        'ToDo lookups
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        data("taskPriority") = WJAPP.Framework.LookupUtils.packageLookupList(d.ExecuteDataTable("sptTaskPriorityGetList"), "PriorityName", _
                                                 "TaskPriorityKey", "", "IsDefault", "Active")
        Return setResponse()

    End Function

    Public Function initTaskAdd(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True) Then Return response

        Dim roles As String = "prjViewToDos," & _
                              "prjEditToDos," & _
                              "prjeditmastertaskdefs," & _
                              "prjEditTeam," & _
                              "prjedittasks," & _
                              "prjUnlockLocked," & _
                              "prjviewtasks," & _
                              "prjEditOtherToDos," & _
                              "UseStatusOnToDo"

        Dim settings As String = _
        "Customizations," & _
        "UseToDo"

        If Not loaded("loaded") Then

            packageSetup(data, "", roles, settings, "projectSchedule")

            GALTEVIO.Framework.WebDAVUtils.initWebdav(companyKey, userKey, data)

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@Active", 1)
            ' Only the number of active activity types is sent to the client, not the rows
            ' themselves.
            Dim activityTypeCount As Integer = d.ExecuteDataTable("sptActivityTypeGetList").Rows.Count
            data("activityTypeCount") = activityTypeCount
        End If

        'if there is a pred defined on the initTaskAdd, populate it into response bag
        Dim predTaskKey As Long = OverrideBlank(parms("predTaskKey"), 0, "")
        ' A positive predTaskKey returns that task's row as response("predTask"); a value of 0 or
        ' blank skips the lookup.
        If predTaskKey > 0 Then response("predTask") = getASObjectFromDataRow(f.GetTaskRow(predTaskKey))  'this is the page task, so quick ref

        'Get the default task priority key to default in the priority dd for the task.
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        Dim dr As DataRow = d.ExecuteDataRow("sptTaskPriorityGetDefault")
        ' The default priority is set only when sptTaskPriorityGetDefault returns a row, and a
        ' null TaskPriorityKey becomes 0.
        If Not dr Is Nothing Then response("defaultPriorityKey") = OverrideNull(dr("TaskPriorityKey"), 0)

        Return setResponse()

    End Function

    Public Function getTask(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True) Then Return response

        If Not checkAccess("tTask", OverrideBlank(parms("taskKey"), 0, "")) Then Return setResponseAccessDenied()

        If Not _forAPI Then
            Dim row As DataRow = f.GetTaskRow(parms("taskKey"))
            Dim cfm As New GALTEVIO.Framework.CFManager

            data("task") = u.getASObjectFromDataRow(row)
            ' Custom fields are loaded by the task's CustomFieldKey, with 0 used when it is blank,
            ' and attached under "CF".
            data("task")("CF") = cfm.loadCF(0, OverrideBlank(data("task")("CustomFieldKey"), 0, ""), False, userKey)

            'Set TrackBudgetEditRestricted on the task
            d.RemoveParameters()
            d.AddParameter("@TaskKey", OverrideBlank(parms("taskKey"), 0, ""), 0, 0)
            d.ExecNonQuery("sptTaskCheckResetTrackBudget")
            ' A ReturnValue of 0 or less marks the track-budget setting as restricted. For
            ' example, 0 gives True and 1 gives False.
            data("task")("TrackBudgetEditRestricted") = (d.ReturnValue <= 0)

            ' Starts as True and is cleared by any one of three rules: TaskType 1 (a blank type
            ' defaults to 2, so the option stays shown), a failed ValidTaskConstraint check, or,
            ' without the selleVanDuration customization, a SummaryTaskKey above 0.
            Dim showDurationOfProject As Boolean = True
            If OverrideBlank(data("task")("TaskType"), 2, "") = 1 Then showDurationOfProject = False
            If Not f.ValidTaskConstraint(parms("taskKey"), hasCustomization("selleVanDuration")) Then showDurationOfProject = False
            If Not hasCustomization("selleVanDuration") Then
                'Without the duration customization, do not show for summary tasks
                If OverrideBlank(data("task")("SummaryTaskKey"), 0, "") > 0 Then showDurationOfProject = False
            End If

            response("showDurationOfProject") = showDurationOfProject
        Else
            Dim task As New ASObject
            Dim ds As DataSet
            d.RemoveParameters()
            d.AddParameter("@TaskKey", SqlDbType.Int, parms("taskKey"))
            ds = d.ExecuteDataset("spApiTaskGet")
            ' data("task") is set only when exactly three tables come back and the first has a
            ' row; in every other case the response carries no task.
            If ds.Tables.Count = 3 Then
                If ds.Tables(0).Rows.Count > 0 Then
                    task = u.getASObjectFromDataRow(ds.Tables(0).Rows(0))
                    ' The 1/1/1900 placeholder dates for actual start and completion are turned
                    ' into DBNull so the caller sees them as empty.
                    If task("ActStart") = Date.Parse("1/1/1900") Then task("ActStart") = DBNull.Value
                    If task("ActComplete") = Date.Parse("1/1/1900") Then task("ActComplete") = DBNull.Value
                    If ds.Tables(1).Rows.Count > 0 Then
                        ' The same assignment table is attached under both "details" and
                        ' "tTaskUser". Like "predecessors", these keys are present only when rows
                        ' exist, so callers must allow for them to be missing.
                        task.Add("details", ds.Tables(1))
                        task.Add("tTaskUser", ds.Tables(1))
                    End If
                    If ds.Tables(2).Rows.Count > 0 Then task.Add("predecessors", ds.Tables(2))
                    data("task") = task
                End If
            End If
        End If

        Return setResponse()

    End Function

    Public Function getRecurringTasks(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True) Then Return response

        ' All three keys must pass before the query runs: the project, the current task and the
        ' recurring parent task. A blank key is checked as 0.
        If Not checkAccess("tProject", u.OverrideBlank(parms.Item("projectKey"), 0, "")) Then Return setResponseAccessDenied()
        If Not checkAccess("tTask", u.OverrideBlank(parms.Item("taskKey"), 0, "")) Then Return setResponseAccessDenied()
        If Not checkAccess("tTask", u.OverrideBlank(parms.Item("recurringParentKey"), 0, "")) Then Return setResponseAccessDenied()

        d.RemoveParameters()
        ' Each key goes through OverrideBlank with 0, then DBValue with 0L as the second argument,
        ' before becoming a procedure parameter.
        d.AddParameter("@ProjectKey", u.DBValue(u.OverrideBlank(parms.Item("projectKey"), 0, ""), 0L))
        d.AddParameter("@RecurringParentKey", u.DBValue(u.OverrideBlank(parms.Item("recurringParentKey"), 0, ""), 0L))
        d.AddParameter("@TaskKey", u.DBValue(u.OverrideBlank(parms.Item("taskKey"), 0, ""), 0L))
        addTable(d.ExecuteDataTable("spScheduleGetRecurringTasks"), "table")

        Return setResponse()

    End Function

#End Region

#End Region

#Region " IValidation Interface "

    Protected mdvPreds As DataView

    Private _xPP As CrossProjectPreds

#End Region

End Class
End Namespace
