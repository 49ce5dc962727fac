Imports GALTEVIO.Framework.Controls

Namespace Client
Partial Class project_taskassignments
	Inherits GALTEVIO.Framework.ReportPage

	Protected miClosed As Short 'Flag indicating if this Project has been closed, used for disallowing edits
	Protected mlProjectStatusKey As Long 'Key of this Project's Status
	Protected mlCurrentStatusKey As Long
	Protected msProjectStatus As String 'String value of Project's Status (i.e. "Completed")

	Protected mdvTasks As DataView
	Protected mdvEstimates As DataView
	Protected mlProjectKey As Long
	Protected msProjectNumber As String

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	'NOTE: The following placeholder declaration is required by the Web Form Designer.
	'Do not delete or move it.
	Private designerPlaceholderDeclaration As System.Object

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer - Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Me.ClientVendorAllowed = True

		' A missing or blank ProjectKey becomes 0, which sends the user back to the project list.
		mlProjectKey = u.OverrideBlank(QS("ProjectKey"), 0, "")
		If mlProjectKey = 0 Then
			Response.Redirect("project_list.aspx")
		End If
		msProjectNumber = f.GetProjectNumber(mlProjectKey)

		InitPage("client_assignments")

		LoadProjectHeader("project", False)

		AddField("ProjectKey", mlProjectKey)

		'Get info abouts this Project
		GetProjectInfo()

		d.RemoveParameters()
		d.AddParameter("@ProjectKey", SqlDbType.Int, mlProjectKey)
		d.AddParameter("@UserKey", s.UserKey)
		mdvTasks = d.ExecuteDataView("sptTaskAssignmentGetProjectList")
		' Null flags count as visible, so a row is hidden only when the task or its assignment is
		' marked hidden from the client.
		mdvTasks.RowFilter = "isnull(TaskHideFromClient, 0) = 0 AND isnull(HideFromClient, 0) = 0"
		mdvTasks.Sort = "PlanStart"

		PageList.DataSource = mdvTasks
		PageList.s = s
		PageList.Theme = mlTheme
		PageList.DataBind()

		' The view is released right after DataBind, so anything that reads mdvTasks must run
		' before this point.
		mdvTasks.Dispose()
		mdvTasks = Nothing

		With Me.ctlFormTabs
			.Theme = mlTheme
			.CCSection = CCSection.Client
			.AddCrumb("Project - " & msProjectNumber)
		End With

	End Sub

	''' <summary>
	''' Fills the closed flag and status fields. Closed, ProjectStatusKey and ProjectStatus are read
	''' without a null default, so these columns must hold values.
	''' </summary>
	Function GetProjectInfo() As String
		'Get some meta-data about this Project
		Dim row As DataRow

		row = f.GetProjectRow(mlProjectKey)

		miClosed = row("Closed")
		mlProjectStatusKey = row("ProjectStatusKey")
		mlCurrentStatusKey = mlProjectStatusKey

		msProjectStatus = row("ProjectStatus")
	End Function

	''' <summary>
	''' Summary tasks (TaskType 1) are shown bold. Indent is 10px per TaskLevel, so level 3 gives
	''' 30px. A null TaskID shows as blank, and ID and name are HTML-encoded.
	''' </summary>
	Protected Function FormatTask(ByVal row As DataRowView) As String
		If row("TaskType") = 1 Then
			Return "<div style=""font-weight:bold; margin-left:" & 10 * u.OverrideNull(row("TaskLevel"), 0) & "px"">" & Server.HtmlEncode(Convert.ToString(u.OverrideNull(row("TaskID"), ""))) & " - " & Server.HtmlEncode(Convert.ToString(row("TaskName"))) & "</div>"

		Else
			Return "<div style=""margin-left:" & 10 * u.OverrideNull(row("TaskLevel"), 0) & "px"">" & Server.HtmlEncode(Convert.ToString(u.OverrideNull(row("TaskID"), ""))) & " - " & Server.HtmlEncode(Convert.ToString(row("TaskName"))) & "</div>"
		End If

	End Function

	''' <summary>
	''' Joins the work description and comments with a line break. Returns Nothing when both are
	''' empty so the cell renders nothing.
	''' </summary>
	Protected Function GetComments(ByVal row As DataRowView) As String
		Dim sWorkDescription As String
		Dim sComments As String

		sWorkDescription = u.ToHTML(u.OverrideNull(row("WorkDescription")))
		sComments = u.OverrideNull(row("Comments"))

		If sComments.Length > 0 Then
			If sWorkDescription.Length > 0 Then
				sWorkDescription = sWorkDescription & "<br>"
			End If
			sWorkDescription = sWorkDescription & u.ToHTML(u.OverrideNull(row("Comments")))
		End If

		If sWorkDescription.Length = 0 Then
			Return Nothing
		Else
			Return sWorkDescription
		End If
	End Function

End Class
End Namespace
