' Serves remote calls from the client for the project screens. Each public function starts with
' initRequest and an access check, then fills the shared data object and returns setResponse.
' initProjects and initTimeDetail load settings through packageSetup. loadProject and
' loadProjectSummary read a project with sptProjectGet2 and attach its custom fields, and
' loadProjectSummary also builds a task list with assignment text. loadDiary sets up WebDAV on the
' first load.
Imports System.Math
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.CFManager
Imports GALTEVIO.Framework.WebDAVUtils

Namespace WJAPP.Modules.Projects
Partial Public Class Production
    Inherits GALTEVIO.Framework.RemoteObjectHandler
#Region ""
    Dim s As New GALTEVIO.Framework.DBSession

    Dim msWarningMsg As String = ""
    Dim mhProjects As New Hashtable
    ''' <summary>
    ''' Set only by the constructors: False from the parameterless one, otherwise the CBool of the
    ''' argument.
    ''' </summary>
    Dim _forAPI As Boolean = False

    Sub New()
        MyBase.New()
        _forAPI = False
    End Sub

    ''' <summary>
    ''' CBool turns Nothing into False and throws InvalidCastException for a value it cannot
    ''' convert, such as a non-boolean string.
    ''' </summary>
    Sub New(ByVal forAPI As Object)
        MyBase.New()
        _forAPI = CBool(forAPI)
    End Sub

#End Region
#Region "Invoke Methods"
    Function initProjects(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        If Not checkAccess("CLIENT") Then Return setResponseAccessDenied()

        Dim DashType As String = "productionDash"

        ' Planning projects use a different dashboard key, which also picks the session section
        ' read in the lines below.
        If CBool(parms("isPlanningProject")) Then
            DashType = "productionDashPlanning"
        End If

        packageSetup(data, "", "adminCreateProject,adminCreatePlanningProject,adminUserSettings,prjMiscExpense,approveadd,approveview,fileAccess,prjviewspecs,prjnotes,prjviewtasks,prjeditestimate,prjviewestimate,prjInfo,prjEditTeam,prjviewbudget,billingedittran,prjViewSetupAccounting,adminsetup_templates,prjEditLocked,adminsetup_globaloptionslists,prjViewRevenueSource", _
            "UseToDo,UseStatusOnToDo,projectSetup,UseGLCompany,RequireGLCompany,ShowProjectManager,CustomReportAssignedProjectOnly,RequireCampaignProjectClientMatch,UseOffice,RequireOffice,ProjectNumStyle", DashType, "tPromptUsage")

        Dim projectTypeKey As String = u.OverrideBlank(data("init")("session")(DashType)("ProjectTypeKey"))
        Dim projectTypeName As String = u.OverrideBlank(data("init")("session")(DashType)("ProjectTypeName"))
        ' Each filter falls back in turn, first from the key setting to the name setting and then
        ' to "-1".
        Dim StatusKeys As String = u.OverrideBlank(data("init")("session")(DashType)("ProjectStatusKey"), u.OverrideBlank(data("init")("session")(DashType)("ProjectStatus"), "-1"))
        Dim BillingStatusKeys As String = u.OverrideBlank(data("init")("session")(DashType)("ProjectBillingStatusKey"), u.OverrideBlank(data("init")("session")(DashType)("ProjectBillingStatus"), "-1"))
        Dim ClientKeys As String = u.OverrideBlank(data("init")("session")(DashType)("ClientKeys"), "")
        Dim ClientName As String = u.OverrideBlank(data("init")("session")(DashType)("ClientName"), "")
        Dim ClientNames As String = u.OverrideBlank(data("init")("session")(DashType)("ClientNames"), "")
        ' A blank GLCompanyID becomes -1 before CInt, so the conversion does not fail on an empty
        ' value.
        Dim GLCompanyID As Integer = CInt(u.OverrideBlank(data("init")("session")(DashType)("GLCompanyID"), -1, ""))

        getFilterOptions(StatusKeys, BillingStatusKeys, GLCompanyID, ClientKeys)

        Dim fm As New GALTEVIO.Framework.CFManager
        data.Add("fieldList", fm.loadFieldDefs("General", companyKey))

        Return setResponse()
    End Function

    Function initTimeDetail(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        If Not checkAccess("CLIENT") Then Return setResponseAccessDenied()

        packageSetup(data, "", "prjviewbudget", "", "productionTimeDetail")

        Return setResponse()
    End Function

    Function loadProject(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        If Not checkAccess("tProject", parms("ProjectKey")) Then Return setResponseAccessDenied()

        ' Settings are packaged only when the client has not already loaded them, so repeated
        ' calls skip this work.
        If Not loaded("loaded") Then packageSetup(data, "", "prjnotes,prjnotesedit,prjEditOthersDiary,deleteActivities", "UseDraftsWithConversations", "projectDashBoard")

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@UserKey", userKey)
        ' A blank ProjectKey is sent as 0 instead of an empty value.
        d.AddParameter("@ProjectKey", u.OverrideBlank(parms("ProjectKey"), 0))
        data("project") = d.ExecuteASObject("sptProjectGet2")
        ' Custom fields are loaded only when CustomFieldKey is positive, and a null key counts as
        ' 0.
        If u.OverrideNull(data("project")("CustomFieldKey"), 0) > 0 Then
            Dim cfm As New CFManager
            data("project")("CF") = cfm.loadCF(, data("project")("CustomFieldKey"), , userKey)
        End If

        'now log it
        f.logAppHistory(companyKey, userKey, "Projects", "projects.dashboard.dash", CLng(parms("ProjectKey")), data("project")("ProjectNumber") & " - " & data("project")("ProjectName"), "", "i-projects")

        Return setResponse()
    End Function
    Function loadProjectSummary(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        ' Unlike loadProject, setup is packaged here before the access check.
        If Not loaded("loaded") Then packageSetup(data, , , , "projectSetup")
        If Not checkAccess("tProject", parms("ProjectKey")) Then Return setResponseAccessDenied()

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@ProjectKey", u.OverrideBlank(parms("ProjectKey"), 0))
        data("project") = d.ExecuteASObject("sptProjectGet2")
        If u.OverrideNull(data("project")("CustomFieldKey"), 0) > 0 Then
            Dim cfm As New CFManager
            data("project")("CF") = cfm.loadCF(, data("project")("CustomFieldKey"), , userKey)
        End If

        d.RemoveParameters()
        d.AddParameter("ProjectKey", parms("ProjectKey"))
        Dim dt As DataTable = d.ExecuteDataTable("spProjectLoadTasks")
        Dim dv As DataView = d.ExecuteDataView("spProjectLoadTaskUsers")
        filterTableColumns(dt, "TaskKey,SummaryTaskKey,TaskName,PlanComplete,ActualHours,AllocatedHours,ToDoCount,PercComp,TaskLevel,ProjectOrder,TaskType,Comments")

        ' FindRows searches on the sort column, so sorting by TaskKey lets each task find its user
        ' rows below.
        dv.Sort = "TaskKey"
        Dim tasks As New ArrayList

        loadPreferences(companyKey)

        ' The ArrayList is a reference type, so tasks added in the loop still appear in
        ' data("tasks").
        data("tasks") = tasks

        For Each dr As DataRow In dt.Rows
            Dim aso As New ASObject
            aso = getASObjectFromDataRow(dr)

            ' Converts the nesting level to an indent: level 2 becomes 30, and a blank level
            ' becomes 0.
            aso("TaskLevel") = u.OverrideBlank(aso("TaskLevel"), 0) * 15

            ' Only tasks with TaskType 2 get an Assigned string.
            If aso("TaskType") = 2 Then
                Dim drv() As DataRowView = dv.FindRows(aso("TaskKey"))
                Dim Users As String = ""
                ' Builds a comma-separated list from the matching rows. A row uses its Initials
                ' when UserKey is positive and its ServiceDescription otherwise. For example, a
                ' user "AB" with 4 hours followed by a service "Design" with no hours gives "AB
                ' (4.00), Design", with the number shown in the current culture.
                For i As Long = 0 To drv.Length - 1
                    If i > 0 Then Users &= ", "

                    If u.OverrideNull(drv(i)("UserKey"), 0) > 0 Then
                        Users = Users + drv(i)("Initials")
                    Else
                        Users = Users + drv(i)("ServiceDescription")
                    End If

                    ' Null hours count as zero, so such a row gets no hours suffix.
                    If u.OverrideNull(drv(i)("Hours"), 0.0, 2) <> 0 Then
                        Users &= " (" & u.FormatNumber(drv(i)("Hours"), culture, 2) & ")"
                    End If
                Next
                aso("Assigned") = Users
            End If

            tasks.Add(aso)
        Next

        Return setResponse()
    End Function

    Function loadDiary(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        ' Entity defaults to tProject, and the access check uses it together with EntityKey.
        If Not checkAccess(u.OverrideBlank(parms("Entity"), "tProject"), parms("EntityKey")) Then Return setResponseAccessDenied()
        If Not loaded("loaded") Then
            packageSetup(data, , "prjViewToDos")
            ' WebDAV is set up only together with the first-load settings.
            initWebdav(companyKey, userKey, data)
        End If

        Return setResponse()
    End Function
#End Region
#Region "Helper Methods"

#End Region
End Class
End Namespace
