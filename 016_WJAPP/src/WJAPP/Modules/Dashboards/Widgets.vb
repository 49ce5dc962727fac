' Serves two remote requests for a project dashboard widget: one sets up the widget, the other
' returns a filtered project list. getProjects turns the Filter object into rows in five temp
' tables and, alongside that, into a WHERE fragment in MainCondition. It then runs the stored
' procedure sptProjectTrackingGetListApp on the same connection. Automatic closing is turned off
' for the whole sequence, because the temp tables exist only on that open connection. Each key
' list taken from the request goes through SafeKeyList before it is added to SQL.
Imports com.TheSilentGroup.Fluorine
Namespace WJAPP.Modules.Dashboards
Class Widgets
	Inherits GALTEVIO.FrameWork.RemoteObjectHandler
	
	Function initProjects(ByVal request As ASObject) As ASObject		
		' Each check returns early: initRequest fails with its own response, and checkAccess fails
		' with access denied.
		If Not initRequest(request, True, False) Then Return response
		If Not checkAccess("CLIENT", 0L, "", True, False, False, "") Then Return setResponseAccessDenied()
		
		Dim module_id As String = "productionDash"
		Call packageSetup(data,"","adminCreateProject,adminCreatePlanningProject,adminUserSettings,prjMiscExpense,approveadd,approveview,fileAccess,prjviewspecs,prjnotes,prjviewtasks,prjeditestimate,prjviewestimate,prjInfo,prjEditTeam,prjviewbudget,billingedittran,prjViewSetupAccounting,adminsetup_templates,prjEditLocked,adminsetup_globaloptionslists","UseToDo,UseStatusOnToDo,projectSetup,UseGLCompany,RequireGLCompany,ShowProjectManager,CustomReportAssignedProjectOnly,RequireCampaignProjectClientMatch,UseOffice,RequireOffice,ProjectNumStyle",module_id,"")
		
		Dim fm As New GALTEVIO.FrameWork.CFManager()		
		' Sends the custom field definitions of the General group alongside the rights and
		' preferences gathered by packageSetup.
		data.Add("fieldList", fm.loadFieldDefs("General", companyKey))	
		
		Return setResponse()
		
	End Function
	
	Function getProjects(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then Return response

		Dim params As ASObject = parms("Filter")
		Dim list As String = u.OverrideBlank(parms("columns"))
		Dim includeCF As Boolean = (list.IndexOf("CF_") > -1)
		
		' A value of 1 limits the list to projects the user is assigned to. Admins and users with
		' prjAccessAny get 0, but OnlyProjectsOnTeam = 1 forces 1 again even for them.
		Dim checkAssignment As Integer = 1
		If permissions.Admin Then
			checkAssignment = 0
		Else
			If getRight("prjAccessAny") Then
				checkAssignment = 0
			End If
		End If
		If u.OverrideBlank(params("OnlyProjectsOnTeam"),0,"") = 1 Then
			checkAssignment = 1
		End If
		
		' Must stay false until the procedure has run, or the #temp tables would be lost with the
		' connection; it is restored at the end.
		d.AutoCloseConnection = false
		Dim sql As String, col As String
		Dim MainCondition As String = " CompanyKey = " & companyKey
		
		d.RemoveParameters(false)
		d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ProjectType (ProjectTypeKey INT NULL)", true)
		d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ProjectStatus (ProjectStatusKey INT NULL)", true)
		d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ProjectBillingStatus (ProjectBillingStatusKey INT NULL)", true)
		d.ExecNonQuery(CommandType.Text, "CREATE TABLE #Clients (ClientKey INT NULL)", true)
		d.ExecNonQuery(CommandType.Text, "CREATE TABLE #Offices (OfficeKey INT NULL)", true)
		
		'ProjectType
		If u.OverrideBlank(params("ProjectTypeKey")) = "0" Then
			' A filter of exactly "0" puts only key 0 in the table and adds nothing to
			' MainCondition.
			sql = " insert into #ProjectType (ProjectTypeKey) values(0) "
		Else
			sql = "insert into #ProjectType (ProjectTypeKey) select ProjectTypeKey from tProjectType (nolock) where CompanyKey = " & companyKey
			' Example "3,0": types 3 and 0 found in tProjectType, then a separate insert of 0, and
			' MainCondition gets "in (3,0)". A blank filter gives all company types plus 0 and no
			' condition.
			If u.OverrideBlank(params("ProjectTypeKey")).Length > 0 Then
				sql &= " and ProjectTypeKey in (" & SafeKeyList(params("ProjectTypeKey")) & ")"
				For Each col In Split(params("ProjectTypeKey"), ",")
					If col = "0" Then
						sql &= " insert into #ProjectType (ProjectTypeKey) values(0) "
						Exit For
					End If
				Next
				MainCondition &= " AND ProjectTypeKey in (" & SafeKeyList(params("ProjectTypeKey")) & ")"
			Else
				sql &= " insert into #ProjectType (ProjectTypeKey) values(0) "
			End If
		End If
		d.ExecNonQuery(CommandType.Text, sql, true)
		
		'ProjectStatus
		sql = "insert into #ProjectStatus (ProjectStatusKey) Select ProjectStatusKey from tProjectStatus (nolock) where CompanyKey = " & companyKey
		' One item that is blank or negative selects active statuses plus 0 and adds Active = 1. A
		' non-numeric single item makes CInt throw. Example "5" gives in (5), and "5,7" takes the
		' list branch.
		If Split(params("ProjectStatusKey"),",").Length < 2 Then
			If CInt(u.OverrideBlank(params("ProjectStatusKey"), "-1")) < 0 Then
				sql &= " And ISNULL(IsActive, 1) = 1 And ISNULL(Active, 1) = 1"
				sql &= " insert into #ProjectStatus (ProjectStatusKey) values(0) "
				MainCondition &= " AND Active = 1"
			Else
				sql &= " And ProjectStatusKey In (" & SafeKeyList(params("ProjectStatusKey")) & ")"
				MainCondition &= " AND ProjectStatusKey in (" & SafeKeyList(params("ProjectStatusKey")) & ")"
			End If
		Else
			sql &= " And ProjectStatusKey In (" & SafeKeyList(params("ProjectStatusKey")) & ")"
			MainCondition &= " AND ProjectStatusKey in (" & SafeKeyList(params("ProjectStatusKey")) & ")"
		End If
		d.ExecNonQuery(CommandType.Text, sql, true)
		
		'ProjectBillingStatus
		sql = "insert into #ProjectBillingStatus (ProjectBillingStatusKey) Select ProjectBillingStatusKey from tProjectBillingStatus (nolock) where CompanyKey = " & companyKey
        ' Blank or negative here inserts all company billing statuses plus 0 and leaves
        ' MainCondition unchanged.
        If Split(params("ProjectBillingStatusKey"), ",").Length < 2 Then
            If CInt(u.OverrideBlank(params("ProjectBillingStatusKey"), "-1")) < 0 Then
                sql &= " insert into #ProjectBillingStatus (ProjectBillingStatusKey) values(0) "
            Else
                sql &= " And ProjectBillingStatusKey In (" & SafeKeyList(params("ProjectBillingStatusKey")) & ")"
                MainCondition &= " AND ProjectBillingStatusKey in (" & SafeKeyList(params("ProjectBillingStatusKey")) & ")"
            End If
        Else
            sql &= " And ProjectBillingStatusKey In (" & SafeKeyList(params("ProjectBillingStatusKey")) & ")"
            MainCondition &= " AND ProjectBillingStatusKey in (" & SafeKeyList(params("ProjectBillingStatusKey")) & ")"
        End If
				
		' Runs after either branch, so a "0" item (for example "0" or "4,0") also inserts key 0
		' explicitly.
		For Each col In Split(params("ProjectBillingStatusKey"), ",")
			If col = "0" Then
				sql &= " insert into #ProjectBillingStatus (ProjectBillingStatusKey) values(0) "
				Exit For
			End If
		Next
		d.ExecNonQuery(CommandType.Text, sql, true)
		
		If u.OverrideBlank(params("GLCompanyKey"),0,"") > 0 Then
			MainCondition &= " AND GLCompanyKey = " & SafeKeyList(params("GLCompanyKey"))
		End If
		If u.OverrideBlank(params("IncludePlanningProjects"),0,"") = 0 Then
			' isPlanningProject comes from the top-level request parms, not from the Filter
			' object.
			MainCondition &= " AND ISNULL(PlanningProject, 0) = " & u.DBBoolValue(u.OverrideBlank(parms("isPlanningProject"), False, ""))
		End If

		Dim permGLCoProject As Int16 = u.OverrideBlank(f.GetPreference(companyKey,"RestrictToGLCompany"), 0, "")
		' With the RestrictToGLCompany preference set to 1, only GL companies that have an access
		' row for this user remain.
		If permGLCoProject = 1 Then MainCondition &= " AND GLCompanyKey in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ")"

		If checkAssignment = 1 Then
			MainCondition &= " AND ProjectKey in (SELECT ProjectKey FROM tAssignment (nolock) WHERE ProjectKey = tProject.ProjectKey AND UserKey = " & userKey & ")"
		End If

		Dim fm As New GALTEVIO.FrameWork.CFManager()
		' Receives the finished MainCondition, so every filter that changes it must come before
		' this call. The same text is also sent back as cfrestrict.
		fm.mergeSPCustomFields(Me.d, companyKey, list, "Project", "tProject", "General", MainCondition, "Project")
		data("cfrestrict") = MainCondition

		'client
		sql = "insert into #Clients (ClientKey) Select CompanyKey from tCompany (nolock) where OwnerCompanyKey = " & companyKey
		' Without ClientKeys, every client owned by the company is inserted, plus 0.
		If u.OverrideBlank(params("ClientKeys")).Length > 0 Then
			sql &= " And CompanyKey In (" & SafeKeyList(params("ClientKeys")) & ")"
		Else
			sql &= " insert into #Clients (ClientKey) values(0) "
		End If
		d.ExecNonQuery(CommandType.Text, sql, true)
		
		'offices
		sql = "insert into #Offices (OfficeKey) Select OfficeKey from tOffice (nolock) where CompanyKey = " & companyKey
		' Same pattern as clients: a blank filter inserts all company offices and 0.
		If u.OverrideBlank(params("OfficeKeys")).Length > 0 Then
			sql &= " And OfficeKey In (" & SafeKeyList(params("OfficeKeys")) & ")"
		Else
			sql &= " insert into #Offices (OfficeKey) values(0) "
		End If
		d.ExecNonQuery(CommandType.Text, sql, true)

		'run main query
		d.RemoveParameters(false)
		' The temp tables are not passed as parameters and exist only on the still-open
		' connection. The defaults are BudgetWarning 80, OnlyYourOpenAssignments 1, and
		' GLCompanyKey -1 when blank.
		d.AddParameter("@CompanyKey", companyKey, 0,0)
		d.AddParameter("@UserKey", userKey, 0,0)
		
		d.AddParameter("@BudgetWarning", u.OverrideBlank(params("BudgetWarning"), 80, ""), 0,0)
		d.AddParameter("@CheckAssignment", checkAssignment, 0,0)
		
		d.AddParameter("@RestrictToGLCompany", permGLCoProject, 0,0)
		d.AddParameter("@GLCompanyKey", u.DBValue(params("GLCompanyKey"),-1), 0,0)
		d.AddParameter("@OpenAssignmentsOnly", u.OverrideBlank(params("OpenAssignments"), 0, ""), 0,0)
		d.AddParameter("@OnlyYourOpenAssignments", u.OverrideBlank(params("OnlyYourOpenAssignments"), 1, ""), 0,0)
		d.AddParameter("@PlanningProject", u.DBBoolValue(u.OverrideBlank(parms("isPlanningProject"), false, "")), 0,0)
		
		d.AddParameter("@IncludePlanningProjects", u.OverrideBlank(params("IncludePlanningProjects"), 0, ""), 0,0)
		d.AddParameter("@IAmAM", u.OverrideBlank(params("IAmAM"), 0, ""),0,0)
		d.AddParameter("@IAmPM", u.OverrideBlank(params("IAmPM"), 0, ""),0,0)
		d.AddParameter("@IAmBM", u.OverrideBlank(params("IAmBM"), 0, ""),0,0)
		
		dt = d.ExecuteDataTable("sptProjectTrackingGetListApp")
		' The rows reach the client under the name "projects".
		Call addTable(dt, "projects", "")
				
		d.AutoCloseConnection = True		
		Return setResponse()
		
	End Function	
	
	'keeps only the numeric keys of a comma separated list
	Private Function SafeKeyList(ByVal value As Object) As String
		' Long.TryParse allows surrounding spaces and a sign, so " 12,x,,-4" becomes "12,-4".
		' Blank or Nothing input yields "".
		Dim keys As New List(Of String)
		For Each item As String In Split(u.OverrideBlank(value), ",")
			Dim key As Long
			If Long.TryParse(item, key) Then keys.Add(key.ToString())
		Next
		Return String.Join(",", keys)
	End Function
	
End Class
End Namespace
