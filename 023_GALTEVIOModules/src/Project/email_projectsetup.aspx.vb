' Renders the HTML body of a project status e-mail: the header fields of one project and its task
' grid. Page_Load checks the keys from the link against the loaded user's company, then runs
' GetData for the header fields and GetList for the task views. While the grid binds, it calls
' FormatTask, StatusLight, GetPredecessors and GetAssigned for each row. The last two filter
' page-level views that GetList filled, so GetList must run before DataBind.
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls

Namespace Project
	Public Class email_projectsetup
		Inherits GALTEVIO.Framework.Page

		Protected mlProjectKey, mlOldStatusKey As Long
		Protected miMode As Short
		Protected msSourceName, msApprovalComments As String
		Protected msProjectName, msProjectNumber As String
		Protected mdteProjectStartDate, mdteProjectCompleteDate, msStatusNotes, msDetailNotes, msStatusName, msOldStatusName As String
		Private mdvTasks, mdvPred, mdvAssign As DataView
		Private mbHasAssigned, mbHasPred As Boolean

		Protected PageList As Framework.Controls.DataGrid
		Protected mlUserKey, mlCompanyKey As Long
		Protected msMessage As String
		Protected miAction As Long
		Protected msEditLink As String


#Region " Web Form Designer Generated Code "

		'This call is required by the Web Form Designer.
		<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

		End Sub

		Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
			'CODEGEN: This method call is required by the Web Form Designer
			'Do not modify it using the code editor.
			InitializeComponent()
		End Sub

#End Region

		Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

			' The server renders this e-mail body from the link BuildLink encrypts (SMTP.GetBodyFromPage): the
			' keys are read from that link alone, never from a plain query string or a post.
			If IsPostBack Then Exit Sub
			DualModeQS = False
			mlUserKey = u.OverrideBlank(QS("UserKey"), 0)
			mlCompanyKey = u.OverrideBlank(QS("CompanyKey"), 0)
			mlProjectKey = u.OverrideBlank(QS("ProjectKey"), 0)
			miAction = u.OverrideBlank(QS("Action"), 0)
			mlOldStatusKey = u.OverrideBlank(QS("OldStatusKey"), 0)

			' If any required key is missing or zero, loading stops and the page renders with
			' empty fields.
			If mlUserKey = 0 Or mlCompanyKey = 0 Or mlProjectKey = 0 Then
				'bad link
				Exit Sub
			Else
				' The session is loaded as the linked user, so a company key that differs from
				' that user's company is refused.
				s.Load("user", mlUserKey)
				If mlCompanyKey <> s.CompanyKey Then
					'bad link
					Exit Sub
				End If
			End If

			' The edit link is built with BuildLink on the configured public site address, so the
			' e-mail points at the project's edit action on the public site.
			msEditLink = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "default.aspx", "actionid=pmProjectEdit&actionkey=" & mlProjectKey)

			' Only action 1 sets a message; any other action leaves msMessage empty.
			Select Case miAction
				Case 1
					msMessage = "The status on the following project has updated"
			End Select

			mlTheme = s.Theme
			' The stylesheet is requested with the company key, so the mail uses that company's
			' styles.
			msStyle = "../styles.aspx?CK=" & s.CompanyKey

			GetData()		'must be called first
			GetList()

		End Sub

		Private Sub GetData()
			row = f.GetProjectRow(mlProjectKey)
			' The old status name is looked up whether or not the project row is found.
			msOldStatusName = f.GetProjectStatus(mlOldStatusKey, False)

			' When no project row comes back, the header fields stay Nothing.
			If Not row Is Nothing Then
				msProjectName = u.OverrideNull(row("ProjectName"), "")
				msProjectNumber = u.OverrideNull(row("ProjectNumber"), "")
				mdteProjectStartDate = u.ShortDate(row("StartDate"))
				mdteProjectCompleteDate = u.ShortDate(row("CompleteDate"))
				msStatusNotes = u.OverrideNull(row("StatusNotes"), "")
				msDetailNotes = u.OverrideNull(row("DetailedNotes"), "")
				msStatusName = u.OverrideNull(row("ProjectStatus"), "")
			End If
		End Sub


		Private Sub GetList()
			'work the data first

			d.RemoveParameters()
			d.AddParameter("@ProjectKey", mlProjectKey)
			mdvTasks = d.ExecuteDataView("sptTaskGetList")

			d.RemoveParameters()
			d.AddParameter("@ProjectKey", mlProjectKey)
			mdvPred = d.ExecuteDataView("sptTaskGetProjectPredecessorList")
			' Populated describes only the most recent query, so each flag has to be captured
			' right after its own query runs.
			mbHasPred = d.Populated

			d.RemoveParameters()
			d.AddParameter("@ProjectKey", mlProjectKey)
			mdvAssign = d.ExecuteDataView("sptTaskGetProjectAssignedList")
			mbHasAssigned = d.Populated

			'roll up the summary dates
			u.RollupDates(mdvTasks, "TaskKey", "SummaryTaskKey", "PlanStart", 1)
			u.RollupDates(mdvTasks, "TaskKey", "SummaryTaskKey", "PlanComplete", 2)
			u.RollupDates(mdvTasks, "TaskKey", "SummaryTaskKey", "ActStart", 1)
			u.RollupDates(mdvTasks, "TaskKey", "SummaryTaskKey", "ActComplete", 2)
			u.RollupDates(mdvTasks, "TaskKey", "SummaryTaskKey", "BaseStart", 1)
			u.RollupDates(mdvTasks, "TaskKey", "SummaryTaskKey", "BaseComplete", 2)
			PageList.Sort = "ProjectOrder"
			PageList.s = s
			PageList.Theme = mlTheme
			PageList.DataSource = mdvTasks
			PageList.DataBind()

		End Sub

		Protected Function FormatTask(ByVal row As DataRowView) As String
			If row("TaskType") = 1 Then
				' Task type 1 rows are drawn in bold. The indent is 10px per TaskLevel, so level 3
				' gives margin-left:30px. TaskName is HTML-encoded here but TaskID is not.
				Return "<div style=""font-family:arial;font-weight:bold;font-size:9px; margin-left:" & 10 * u.OverrideNull(row("TaskLevel"), 0) & "px"">" & u.OverrideNull(row("TaskID"), "") & " - " & HttpUtility.HtmlEncode(CStr(u.OverrideNull(row("TaskName"), ""))) & "</div>"
			Else
				Return "<div style=""font-family:arial;font-size:9px; margin-left:" & 10 * u.OverrideNull(row("TaskLevel"), 0) & "px"">" & u.OverrideNull(row("TaskID"), "") & " - " & HttpUtility.HtmlEncode(CStr(u.OverrideNull(row("TaskName"), ""))) & "</div>"
			End If
		End Function

		Private Function ScriptText(ByVal value As String) As String
			' The text is HTML-encoded first. Backslashes are escaped next, before the CR and LF
			' replacements add their own backslashes, so those are not doubled. A note "a", CR,
			' LF, "b" becomes the text a\r\nb. The final attribute encoding is needed because the
			' result sits inside the double-quoted onmouseover attribute.
			value = HttpUtility.HtmlEncode(value)
			value = value.Replace("\", "\\").Replace("'", "\'").Replace(vbCr, "\r").Replace(vbLf, "\n")
			Return HttpUtility.HtmlAttributeEncode(value)
		End Function

		Protected Function StatusLight(ByVal row As DataRowView) As String

			' Only task type 2 rows get a status light with a hover popup; every other row gets a
			' non-breaking space.
			If row("TaskType") = 2 Then

				' The popup shows the planned start and finish, the percent complete and the
				' escaped schedule note. The image name comes from TaskStatus, for example
				' status_2.gif in the theme's folder.
				StatusLight = "<a href='javascript:void(0);' onmouseout='return nd()' onmouseover=""return overlib('Start: " & u.ShortDate(u.OverrideNull(row("PlanStart")), "MM/dd/yy h:mm tt") & " <br>Finish: " & u.ShortDate(u.OverrideNull(row("PlanComplete")), "MM/dd/yy h:mm tt") & " <br>Complete: " & u.OverrideNull(row("PercComp"), 0) & "% <br>" & ScriptText(CStr(u.OverrideNull(row("ScheduleNote"), ""))) & "', CAPTION, 'Task Status')""><img border=0 src='../images/" & mlTheme & "/status_" & u.OverrideBlank(row("TaskStatus"), 1, "") & ".gif'></a>"

			Else
				Return "&nbsp;"
			End If

		End Function

		Protected Function GetPredecessors(ByVal row As DataRowView) As String

			Dim rowPred As DataRowView
			Dim results As String

			If mbHasPred Then
				' RowFilter is reset on every call, so the filter left by the previous grid row
				' never carries over.
				mdvPred.RowFilter = "TaskKey = " & row("TaskKey")

				For Each rowPred In mdvPred
					results &= u.OverrideNull(rowPred("TaskID"), "")

					' A positive lag goes in parentheses after the ID, so predecessor 3 with lag 2
					' and predecessor 5 give "3(2),5".
					If rowPred("Lag") > 0 Then
						results &= "(" & rowPred("Lag") & ")"
					End If

					results &= ","
				Next

				' When no rows match, results was never assigned and Len gives 0, so an empty
				' string is returned.
				If Len(results) > 0 Then	'chop off the end comma
					Return Left(results, Len(results) - 1)
				Else
					Return ""
				End If
			Else
				Return ""
			End If
		End Function

		Protected Function GetAssigned(ByVal row As DataRowView) As String

			Dim rowAssign As DataRowView
			Dim results As String

			If mbHasAssigned Then
				' Uses the same filtering as GetPredecessors but joins initials, so two assignees
				' give "AB,CD".
				mdvAssign.RowFilter = "TaskKey = " & row("TaskKey")

				For Each rowAssign In mdvAssign
					results &= rowAssign("Initials")
					results &= ","
				Next

				If Len(results) > 0 Then	'chop off the end comma
					Return Left(results, Len(results) - 1)
				Else
					Return ""
				End If

			Else
				Return ""
			End If

		End Function
	End Class
End Namespace
