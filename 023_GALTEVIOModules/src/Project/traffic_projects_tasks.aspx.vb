' Builds a task summary grid with one row per project that passes the filters and one date column
' per task ID in the saved layout. Page_Load reads the pipe-separated task ID list from the report
' session and turns it into mdvTask. On postback it reads and validates the filters, and for Print
' or Excel it also passes them to the report as parameters. GetList then builds mdvProjectTask
' from a temp table that has a numbered column set per task, and BindGrid adds grid columns in the
' same order. mdvTask must be loaded before both, because both number their columns by its row
' position.
Namespace Project
Public Class traffic_projects_tasks
	Inherits GALTEVIO.Framework.ReportPage

	''' <summary>
	''' Sort expression posted back in the hidden "_sort" field; it may end in " DESC", and BindGrid
	''' resets it to ProjectNumber when it does not name a task date column.
	''' </summary>
	Private msSort As String = ""

#Region " Page Level Variables "

	Protected mlProjectStatusKey As Long
	Protected mlProjectTypeKey As Long
	Protected mlAccountManagerKey As Long
	Protected msClientID As String
	Protected mlClientKey As Long
	Protected mlCampaignKey As Long
	Protected msCampaignID As String = ""
	''' <summary>
	''' Pipe-separated task IDs saved by the layout page; their order sets the column order.
	''' </summary>
	Protected msTaskIDs As String
	''' <summary>
	''' One row per selected TaskID; the row at 1-based position i owns the PlanStart{i},
	''' PlanComplete{i} and TaskKey{i} columns.
	''' </summary>
	Protected mdvTask As DataView
	Protected mdvProjectTask As DataView
	Protected PageList As GALTEVIO.Framework.Controls.DataGrid
	Protected mbShowGrid As Boolean = False
	Protected msGroupBy As String
	''' <summary>
	''' 0 shows each task's PlanStart column, any other value its PlanComplete column.
	''' </summary>
	Protected miPlanDateOption As Integer
	''' <summary>
	''' 1 leaves dates empty for tasks at 100 percent complete or more.
	''' </summary>
	Protected miOnlyIncomplete As Integer
	''' <summary>
	''' A second session store, loaded for "report" and the company, where the layout page saves the
	''' task list.
	''' </summary>
	Protected s2 As GALTEVIO.Framework.DBSession = New GALTEVIO.Framework.DBSession

#End Region

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	'Placeholder declaration required by the Web Form Designer.
	Private designerPlaceholderDeclaration As System.Object

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

#Region " Page Event Handlers "

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		InitPage("traffic_viewschedule")

		msSort = u.OverrideBlank(Me.Request.Form("_sort"))

		' The layout is read on every request, so postbacks and first loads build the same task
		' columns.
		s2.Load("report", s.CompanyKey)
		msTaskIDs = s2.Session("TrafficTasks_Layout")
		GetTaskDataView()

		If IsPostBack Then

			ReadForm()

			If InputValid() Then
				If msCommandButton = "Print" Then

					AddParam("ClientKey", CStr(mlClientKey))
					AddParam("CampaignKey", CStr(mlCampaignKey))
					AddParam("ProjectStatusKey", CStr(mlProjectStatusKey))
					AddParam("ProjectTypeKey", CStr(mlProjectTypeKey))
					AddParam("AccountManagerKey", CStr(mlAccountManagerKey))
					AddParam("GroupBy", msGroupBy)
					AddParam("PlanDateOption", CStr(miPlanDateOption))
					AddParam("OnlyIncomplete", CStr(miOnlyIncomplete))

					RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.TrafficProjectsTasks, True)

				End If
				' Excel sends the same parameters as Print plus an exportType parameter.
				If msCommandButton = "Excel" Then

					AddParam("ClientKey", CStr(mlClientKey))
					AddParam("CampaignKey", CStr(mlCampaignKey))
					AddParam("ProjectStatusKey", CStr(mlProjectStatusKey))
					AddParam("ProjectTypeKey", CStr(mlProjectTypeKey))
					AddParam("AccountManagerKey", CStr(mlAccountManagerKey))
					AddParam("GroupBy", msGroupBy)
					AddParam("PlanDateOption", CStr(miPlanDateOption))
					AddParam("OnlyIncomplete", CStr(miOnlyIncomplete))
					AddParam("exportType", CStr(4))

					RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.TrafficProjectsTasks, True)

				End If
			End If

		Else

			' First visit: remember this page as the last traffic page and set defaults of
			' grouping by client, active projects only (-1) and sorting by project number.
			s.SetValue("TrafficLastPage", "tasks")
			s.Save()

			msGroupBy = "ClientName"
			mlProjectStatusKey = -1
			msSort = "ProjectNumber"

		End If

		' The grid is built on a first load and on any postback that has no errors, including
		' after Print or Excel.
		If u.ErrorCount = 0 Then
			mbShowGrid = True
			GetList()
			BindGrid()
		End If

		With ctlFormTabs
			.Theme = CType(mlTheme, Short)
			.CCSection = Framework.Controls.CCSection.Project
			.AddCrumb("Traffic")
			.AddCrumb("Task Summary")
			.AddAction("Edit Field Layout", "OpenLayout();")
			.AddAction("Print", "Submit('Print');")
			.AddAction("Excel", "Submit('Excel');")
		End With

		AddSecondButton()

		With ctlFormButtons
			.AddButton("Search")
		End With

		' Written after BindGrid so the hidden field carries any reset of msSort to ProjectNumber.
		AddField("_sort", msSort)

	End Sub

	''' <summary>
	''' Adds one centred short-date column per selected task, headed by its TaskID, then binds
	''' mdvProjectTask grouped by msGroupBy. Position decides the field: with layout "A|B" and
	''' miPlanDateOption 1, the columns are PlanComplete1 and PlanComplete2. Each header calls
	''' SetSort with that field, and each cell link uses the TaskKey column of the same position.
	''' </summary>
	Private Sub BindGrid()

		' Add the bound columns based on the selected tasks
		Dim drvTask As DataRowView
		Dim dgiTask As GALTEVIO.Framework.Controls.DataItem
		Dim iIdx As Integer
		Dim sFieldName As String
		' Field names added here; the sort check below accepts only these.
		Dim aColumns As Hashtable = New Hashtable
		' Starts at 1 to match the numbering GetList uses for the temp table columns.
		iIdx = 1
		For Each drvTask In mdvTask
			dgiTask = New GALTEVIO.Framework.Controls.DataItem
			If miPlanDateOption = 0 Then
				sFieldName = "PlanStart" & CStr(iIdx)
			Else
				sFieldName = "PlanComplete" & CStr(iIdx)
			End If
			dgiTask.DataField = sFieldName
			aColumns.Add(sFieldName, sFieldName)
			dgiTask.HrefCSS = "ul"
			dgiTask.FormatString = "ShortDate"
			dgiTask.HeaderText = u.OverrideNull(drvTask.Item("TaskID"))
			dgiTask.Align = "center"
			If miPlanDateOption = 0 Then
				dgiTask.HeaderURL = "javascript:SetSort('PlanStart" & CStr(iIdx) & "');"
			Else
				dgiTask.HeaderURL = "javascript:SetSort('PlanComplete" & CStr(iIdx) & "');"
			End If
			dgiTask.JavaScriptLink = "javascript:TaskDetailPopup([TaskKey" & CStr(iIdx) & "]);"
			dgiTask.Width = CStr(65)
			PageList.AddDataItem(dgiTask)
			iIdx = iIdx + 1
		Next drvTask
		PageList.DataSource = mdvProjectTask
		PageList.s = s

		' " DESC" is stripped before the lookup, so "PlanStart2 DESC" is accepted while keeping
		' its direction. Any other value, including ProjectNumber itself, falls back to
		' ProjectNumber ascending. The group field always sorts first so each group's rows stay
		' together.
		Dim sSortField As String = msSort
		sSortField = u.Replace(sSortField, " DESC", "")

		If aColumns.Contains(sSortField) Then
			PageList.Sort = msGroupBy & ", " & msSort
		Else
			msSort = "ProjectNumber"
			PageList.Sort = msGroupBy & ", ProjectNumber"
		End If
		PageList.Theme = mlTheme

		Dim g As GALTEVIO.Framework.Controls.Group = New GALTEVIO.Framework.Controls.Group

		g.GroupByField = msGroupBy

		PageList.Group = g
		PageList.DataBind()

	End Sub

	''' <summary>
	''' Splits msTaskIDs on "|" into a one-column table. An empty string gives no rows and so no
	''' task columns; repeated IDs stay as separate rows.
	''' </summary>
	Private Sub GetTaskDataView()

		' Load the task key array so they can be added to the project/task temp table below
		Dim iIdx As Integer
		Dim asTaskID() As String

		Dim dtProject As DataTable = New DataTable
		Dim drNew As DataRow

		With dtProject.Columns
			.Add("TaskID", System.Type.GetType("System.String"))
		End With

		If msTaskIDs.Length > 0 Then
			asTaskID = Split(msTaskIDs, "|")
			For iIdx = 0 To asTaskID.GetUpperBound(0)
				drNew = dtProject.NewRow
				drNew.Item("TaskID") = asTaskID(iIdx)
				dtProject.Rows.Add(drNew)
			Next iIdx
		End If

		mdvTask = dtProject.DefaultView

	End Sub

	''' <summary>
	''' Creates #tProjectTask with project description columns plus a PlanStart/PlanComplete/TaskKey
	''' triple per task. It inserts the filtered projects and runs one UPDATE per task to copy that
	''' task's dates by position. It then reads the table into mdvProjectTask and drops it. Failures
	''' in the insert, the updates or the read add an error instead of throwing.
	''' </summary>
	Private Sub GetList()

		Dim sSQL As String
		Dim drvProjectTask As DataRowView
		Dim iIdx As Integer

		'create the temp table for groupbyed results
		sSQL = "CREATE TABLE #tProjectTask(" & _
		"ProjectKey INT NULL, " & _
		"ProjectNumber VARCHAR(50) NULL, " & _
		"ProjectName VARCHAR(100) NULL " & _
		" , ClientName VARCHAR(200) NULL, ProjectStatusName VARCHAR(200) NULL, ProjectTypeName VARCHAR(100) NULL, AccountManagerName VARCHAR(200) NULL, CampaignID VARCHAR(50) NULL "
		' With two tasks this adds PlanStart1, PlanComplete1, TaskKey1, PlanStart2, PlanComplete2
		' and TaskKey2.
		For iIdx = 1 To mdvTask.Count
			sSQL = sSQL & " ,PlanStart" & CStr(iIdx) & " DATETIME NULL "
			sSQL = sSQL & " ,PlanComplete" & CStr(iIdx) & " DATETIME NULL "
			sSQL = sSQL & " ,TaskKey" & CStr(iIdx) & " INT NULL "
		Next iIdx
		sSQL = sSQL & ")"

		' The connection stays open across these statements because a # temp table exists only on
		' the connection that created it. It is turned back on at the end.
		d.AutoCloseConnection = False
		d.RemoveParameters()
		Try
			d.ExecNonQuery(CommandType.Text, sSQL)
		Catch
		End Try
		' Errors from the create are ignored; the truncate empties the table if it already exists
		' on this connection.
		Try
			d.ExecNonQuery(CommandType.Text, "TRUNCATE TABLE #tProjectTask ")
		Catch
		End Try

		' load it with the initial set of project/campaign/client data
		sSQL = " INSERT #tProjectTask (ProjectKey, ProjectNumber, ProjectName, ClientName, ProjectStatusName, ProjectTypeName, AccountManagerName, CampaignID) "
		sSQL = sSQL & " SELECT p.ProjectKey, p.ProjectNumber, p.ProjectName, cl.CompanyName, ps.ProjectStatus, pt.ProjectTypeName, ISNULL(u.FirstName, '')+' '+ISNULL(u.LastName, ''), cp.CampaignID  "
		sSQL = sSQL & " FROM tProject p (NOLOCK) "
		sSQL = sSQL & " LEFT OUTER JOIN tCompany cl (NOLOCK) ON p.ClientKey = cl.CompanyKey "
		sSQL = sSQL & " LEFT OUTER JOIN tProjectStatus ps (NOLOCK) ON p.ProjectStatusKey = ps.ProjectStatusKey "
		sSQL = sSQL & " LEFT OUTER JOIN tProjectType pt (NOLOCK) ON p.ProjectTypeKey = pt.ProjectTypeKey "
		sSQL = sSQL & " LEFT OUTER JOIN tUser u (NOLOCK) ON p.AccountManager = u.UserKey "
		sSQL = sSQL & " LEFT OUTER JOIN tCampaign cp (NOLOCK) ON p.CampaignKey = cp.CampaignKey "
		' Client, campaign, type and account manager filters apply only for keys above 0.
		sSQL = sSQL & " WHERE p.CompanyKey = " & s.CompanyKey
		If mlClientKey > 0 Then
			sSQL = sSQL & " AND p.ClientKey = " & mlClientKey
		End If
		If mlCampaignKey > 0 Then
			sSQL = sSQL & " AND cp.CampaignKey = " & mlCampaignKey
		End If
		' Status -1 means active projects only, -2 inactive only, and a positive key one status.
		' -3 ("All Projects") and 0 add no status filter.
		If mlProjectStatusKey = -1 Then
			sSQL = sSQL & " AND p.Active = 1 "
		End If
		If mlProjectStatusKey = -2 Then
			sSQL = sSQL & " AND p.Active = 0 "
		End If
		If mlProjectStatusKey > 0 Then
			sSQL = sSQL & " AND p.ProjectStatusKey = " & mlProjectStatusKey
		End If
		If mlProjectTypeKey > 0 Then
			sSQL = sSQL & " AND p.ProjectTypeKey = " & mlProjectTypeKey
		End If
		If mlAccountManagerKey > 0 Then
			sSQL = sSQL & " AND p.AccountManager = " & mlAccountManagerKey
		End If

		d.RemoveParameters()
		Try
			d.ExecNonQuery(CommandType.Text, sSQL)
		Catch
			u.ErrorAdd("The project list could not be loaded.")
		End Try

		' fill in the task dates for each selected task
		iIdx = 1
		' Tasks are matched by TaskID text within each project, with apostrophes doubled. Projects
		' without a matching task keep NULL in that task's columns.
		For Each drvProjectTask In mdvTask
			sSQL = "UPDATE #tProjectTask "
			sSQL = sSQL & " SET #tProjectTask.PlanStart" & CStr(iIdx) & " = t.PlanStart "
			sSQL = sSQL & "     ,#tProjectTask.PlanComplete" & CStr(iIdx) & " = t.PlanComplete "
			sSQL = sSQL & "     ,#tProjectTask.TaskKey" & CStr(iIdx) & " = t.TaskKey "
			sSQL = sSQL & " FROM tTask t (NOLOCK) "
			sSQL = sSQL & " WHERE t.ProjectKey = #tProjectTask.ProjectKey "
			sSQL = sSQL & " AND t.TaskID ='" & Replace(u.OverrideNull(drvProjectTask.Item("TaskID")), "'", "''") & "' "
			If miOnlyIncomplete = 1 Then
				' A task with no percent complete counts as 0, so it is kept.
				sSQL = sSQL & " AND ISNULL(t.PercComp, 0) < 100"
			End If
			iIdx = iIdx + 1

			d.RemoveParameters()
			Try
				d.ExecNonQuery(CommandType.Text, sSQL)
			Catch
				u.ErrorAdd("The dates for task " & u.OverrideNull(drvProjectTask.Item("TaskID")) & " could not be loaded.")
			End Try
		Next drvProjectTask

		'get the project/task dataview
		sSQL = "SELECT * FROM #tProjectTask "
		d.RemoveParameters()
		Try
			mdvProjectTask = d.ExecuteDataView(CommandType.Text, sSQL)
		Catch
			u.ErrorAdd("The project list could not be loaded.")
		End Try

		'drop the temp table
		sSQL = "DROP TABLE #tProjectTask "
		d.RemoveParameters()
		Try
			d.ExecNonQuery(CommandType.Text, sSQL)
		Catch
		End Try

		d.AutoCloseConnection = True

	End Sub

	''' <summary>
	''' Blank fields fall back to 0 or "", so a blank status gives 0, which applies no status
	''' filter. Client and campaign IDs stay as text until InputValid resolves them.
	''' </summary>
	Private Sub ReadForm()
		GetButton("Save")
		msClientID = u.OverrideBlank(Request.Form("ClientID"), "")
		msCampaignID = u.OverrideBlank(Request.Form("CampaignID"), "")
		mlProjectStatusKey = u.OverrideBlank(Request.Form("ProjectStatusKey"), 0)
		mlProjectTypeKey = u.OverrideBlank(Request.Form("ProjectTypeKey"), 0)
		mlAccountManagerKey = u.OverrideBlank(Request.Form("AccountManagerKey"), 0)
		msGroupBy = u.OverrideBlank(Request.Form("GroupBy"), "")
		miPlanDateOption = CInt(u.OverrideBlank(Request.Form("PlanDateOption"), 0))
		miOnlyIncomplete = CInt(u.OverrideBlank(Request.Form("OnlyIncomplete"), 0))
	End Sub

	''' <summary>
	''' Resolves the typed client and campaign IDs to keys, where a result of 0 means not found and
	''' adds an error. The campaign lookup uses the client key resolved just before it, so this
	''' order matters. Blank IDs leave the keys at 0, meaning no filter. Returns True only when no
	''' error of any kind has been recorded.
	''' </summary>
	Public Function InputValid() As Boolean
		If msClientID.Length > 0 Then
			mlClientKey = f.ValidClient(s.CompanyKey, msClientID)
			If mlClientKey = 0 Then
				u.ErrorAdd("The " & s.LangS("Client") & " ID specified is invalid")
			End If
		End If

		If msCampaignID.Length > 0 Then
			mlCampaignKey = f.ValidCampaign(s.CompanyKey, mlClientKey, msCampaignID)
			If mlCampaignKey = 0 Then
				u.ErrorAdd("The Campaign ID specified is invalid")
			End If
		End If

		If u.ErrorCount = 0 Then
			Return True
		Else
			Return False
		End If
	End Function

	''' <summary>
	''' The three fixed options carry the negative status values GetList understands, ahead of the
	''' company's own statuses. The local s hides the session s, hence Me.s.
	''' </summary>
	Public Function ProjectStatusDD() As String
		Dim s As String
		d.RemoveParameters()
		d.AddParameter("@CompanyKey", SqlDbType.Int, Me.s.CompanyKey)
		s = "<option value='-1'>All Active Projects</option><option value='-2'>All Inactive Projects</option><option value='-3'>All Projects</option>"
		s &= u.DDBuildDropDown(d.ExecuteDataView("sptProjectStatusGetList"), "ProjectStatus", "ProjectStatusKey", True)
		Return u.DDSetSelected(s, CStr(mlProjectStatusKey))
	End Function

	Protected Function ProjectTypeDD() As String

		Dim dv As DataView
		d.RemoveParameters()
		d.AddParameter("@CompanyKey", s.CompanyKey)
		dv = d.ExecuteDataView("sptProjectTypeGetList")
		ProjectTypeDD = u.DDSetSelected(u.DDBuildDropDown(dv, "ProjectTypeName", "ProjectTypeKey", "", ""), CStr(mlProjectTypeKey))

	End Function

	Protected Function AccountManagerDD() As String
		AccountManagerDD = u.DDSetSelected(f.ActiveUserList(s.CompanyKey), CStr(mlAccountManagerKey))
	End Function

	''' <summary>
	''' Option values are temp table column names, used directly as the group field and as the first
	''' sort field.
	''' </summary>
	Public Function GroupByDD() As String
		Dim s As String

		s = "<option value='ClientName'>Client</option>"
		s = s & "<option value='ProjectStatusName'>Project Status</option>"
		s = s & "<option value='ProjectTypeName'>Project Type</option>"
		s = s & "<option value='AccountManagerName'>Account Manager</option>"
		s = s & "<option value='CampaignID'>Campaign ID</option>"

		Return u.DDSetSelected(s, msGroupBy)
	End Function

	Public Function PlanDateOptionDD() As String
		Dim s As String

		s = "<option value='0'>Plan Start</option>"
		s = s & "<option value='1'>Plan Complete</option>"

		Return u.DDSetSelected(s, CStr(miPlanDateOption))
	End Function

#End Region

End Class
End Namespace
