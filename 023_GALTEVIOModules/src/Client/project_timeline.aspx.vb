' Renders a client-facing project timeline grid for the project named in the query string,
' zoomable by day, week or month. A first request uses defaults (week zoom, 12 slots, starting
' today). A postback reads the zoom, slot count, start date or year and the display flags from the
' form, and a Print command sends the same settings to a timeline report. When no validation
' errors were recorded, TrafficMgr.DisplayTasks builds the grid HTML into sTaskGrid. Zoom and
' YearDD build dropdown options that reflect the current settings.
Imports GALTEVIO.Framework.Controls

Namespace Client
Partial Class project_timeline
	Inherits GALTEVIO.Framework.ReportPage

	Protected mlZoom As Short
	''' <summary>
	''' Date kept as a string: converted with u.ToSystemDate for day and week zoom, or built as
	''' "1/1/" plus the year for month zoom.
	''' </summary>
	Protected dteCurDate As String
	''' <summary>
	''' Number of day or week columns. A postback in month zoom never sets it, so it stays 0 there.
	''' </summary>
	Protected miNumSlots As Long
	Protected mlYear As Long
	Protected mlMonth As Long
	Protected miShowBaseLine As Short
	Protected sTaskGrid As String
	Protected mlProjectKey As Long
	Protected msProjectNumber As String
	Protected miShowSummaryTasksOnly As Short = 0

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
		Me.UsingCalendar = True
		Me.ClientVendorAllowed = True

		InitPage("client_schedule")

		' A missing or blank ProjectKey becomes 0, and the page cannot work without a project, so
		' it redirects.
		mlProjectKey = u.OverrideBlank(QS("ProjectKey"), 0, "")
		If mlProjectKey = 0 Then
			Response.Redirect("project_list.aspx")
			Exit Sub
		End If
		msProjectNumber = f.GetProjectNumber(mlProjectKey)

		AddField("ProjectKey", mlProjectKey)

		If IsPostBack Then
			GetButton("Save", "CommandButton")

			' A blank Zoom field falls back to 2 (week).
			mlZoom = u.OverrideBlank(Request.Form("Zoom"), 2, "")
			Select Case mlZoom
				Case 1 'Day
					miNumSlots = u.OverrideBlank(Request.Form("NumSlots"), 0, "The number of days is not a valid number")
					' Blank or 0 gives 31 days. ChangeType forces 31 even when a count was posted,
					' so a count typed for another zoom level is not reused.
					If miNumSlots = 0 Then miNumSlots = 31
					If msCommandButton = "ChangeType" Then
						miNumSlots = 31
					End If
					' A blank start date falls back to today's short date, converted using the
					' user's culture and then validated. A bad date blocks the grid build further
					' down.
					dteCurDate = u.ToSystemDate(u.OverrideBlank(Request.Form("StartDate"), Now.ToShortDateString), "", s.Culture)
					u.ValidateDate(dteCurDate, "The start date is not a valid date format")

				Case 2 'Week
					miNumSlots = u.OverrideBlank(Request.Form("NumSlots"), 0, "The number of weeks is not a valid number")
					' Same rule as day zoom, but the default is 12 weeks, and ChangeType resets
					' the count to 12.
					If miNumSlots = 0 Then miNumSlots = 12

					dteCurDate = u.ToSystemDate(u.OverrideBlank(Request.Form("StartDate"), Now.ToShortDateString), "", s.Culture)
					u.ValidateDate(dteCurDate, "The start date is not a valid date format")

					If msCommandButton = "ChangeType" Then
						miNumSlots = 12
					End If

				Case 3 'Month
					' Month zoom always starts on January 1 of the chosen year, which defaults to
					' the current year.
					mlYear = u.OverrideBlank(Request.Form("Year"), Now.Year, "")
					dteCurDate = "1/1/" & mlYear

			End Select


			miShowBaseLine = u.OverrideBlank(Request.Form("ShowBaseLine"), 0, "")
			miShowSummaryTasksOnly = u.OverrideBlank(Request.Form("ShowSummaryTasksOnly"), 0, "")


			' Print passes the settings already resolved above. FromClient=1 marks the request as
			' coming from this client page.
			If msCommandButton = "Print" Then
				AddParam("ProjectKey", mlProjectKey)
				AddParam("StartDate", dteCurDate)
				AddParam("Zoom", mlZoom)
				AddParam("NumSlots", miNumSlots)
				AddParam("FromClient", 1)
				AddParam("ShowSummaryTasksOnly", miShowSummaryTasksOnly)
				RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.TrafficProjectTimeline, True)
			End If

		Else
			' First request: week zoom, 12 slots from today, no baseline, all tasks shown.
			mlZoom = 2
			miNumSlots = 12
			dteCurDate = Now.ToShortDateString()
			miShowBaseLine = 0
			miShowSummaryTasksOnly = 0

		End If

		' The grid is skipped when any validation above added an error, for example an unparseable
		' start date.
		If u.ErrorCount = 0 Then
			Dim mgr As New Modules.Common.TrafficMgr()
			sTaskGrid = mgr.DisplayTasks(mlTheme, mlProjectKey, mlZoom, miNumSlots, dteCurDate, u.DBBool(miShowBaseLine), u.DBBool(miShowSummaryTasksOnly), False, s.TimeZoneIndex, True, s.Culture)
		End If

		With Me.ctlFormTabs
			.Theme = mlTheme
			.CCSection = CCSection.Client
			.AddCrumb("Project - " & msProjectNumber)

			' The Print action posts back with the command "Print", which the postback branch
			' handles.
			.AddAction("Print", "Submit('Print');", "#")
		End With

		Me.ctlFormButtons.AddButton("Refresh")

	End Sub

	Protected Function Zoom() As String
		Dim sFormat As String

		sFormat = "<option value='1'>Day</option>" & _
			"<option value='2'>Week</option>" & _
			"<option value='3'>Month</option>"

		Return u.DDSetSelected(sFormat, mlZoom)
	End Function

	''' <summary>
	''' Builds eleven year options, from mlYear-5 through mlYear+5, with mlYear selected. mlYear is
	''' only set in month zoom; otherwise it is 0, giving -5 through 5.
	''' </summary>
	Protected Function YearDD() As String
		Dim lCount As Short, lStartYear As Short, lEndYear As Short

		Dim sDD As String = ""
		lStartYear = mlYear - 5
		lEndYear = mlYear + 5

		For lCount = lStartYear To lEndYear
			sDD = sDD & "<option value='" & lCount & "'>" & lCount & "</option>"
		Next

		Return u.DDSetSelected(sDD, mlYear)
	End Function

	Protected Function MonthDD() As String
		Dim sFormat As String

		sFormat = "<option value='1'>January</option>" & _
			"<option value='2'>February</option>" & _
			"<option value='3'>March</option>" & _
			"<option value='4'>April</option>" & _
			"<option value='5'>May</option>" & _
			"<option value='6'>June</option>" & _
			"<option value='7'>July</option>" & _
			"<option value='8'>August</option>" & _
			"<option value='9'>September</option>" & _
			"<option value='10'>October</option>" & _
			"<option value='11'>November</option>" & _
			"<option value='12'>December</option>"

		Return u.DDSetSelected(sFormat, mlMonth)
	End Function

	''' <summary>
	''' Summary tasks (TaskType 1) are shown in bold. Each row is indented 10px per TaskLevel, so
	''' level 3 gives 30px. The ID and name are HTML-encoded, and a null ID or level becomes empty
	''' or 0.
	''' </summary>
	Protected Function FormatTask(ByVal row As DataRowView) As String
		If row("TaskType") = 1 Then
			Return "<div style=""font-weight:bold; margin-left:" & 10 * u.OverrideNull(row("TaskLevel"), 0) & "px"">" & Server.HtmlEncode(Convert.ToString(u.OverrideNull(row("TaskID"), ""))) & " - " & Server.HtmlEncode(Convert.ToString(row("TaskName"))) & "</div>"

		Else
			Return "<div style=""margin-left:" & 10 * u.OverrideNull(row("TaskLevel"), 0) & "px"">" & Server.HtmlEncode(Convert.ToString(u.OverrideNull(row("TaskID"), ""))) & " - " & Server.HtmlEncode(Convert.ToString(row("TaskName"))) & "</div>"
		End If

	End Function

End Class
End Namespace
