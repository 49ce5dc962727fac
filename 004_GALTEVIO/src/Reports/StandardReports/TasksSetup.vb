' Builds the task setup report. It reads request parameters, sets up to two group levels on the
' report layout, and builds two parallel SQL queries: one for task summary rows and one for task
' user assignment rows, which share most filters. The summary query feeds the report data source
' and decides whether errors are appended. The assignment query is attached to the report
' separately unless only summary tasks are requested. A readable filter description is built
' alongside the SQL, and the report runs only when no errors were appended.
Option Strict Off
Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Data.SqlClient
Imports System.Web.HttpContext
Imports System.Web.SessionState
Imports GrapeCity.ActiveReports

Namespace Reports.StandardReports
	Public Class TasksSetup
		Inherits GALTEVIO.Reports.Framework.StandardReportBase

		Public Overrides Function run(ByVal request As ASObject) As ASObject

			' When initReport fails, the response it prepared is returned unchanged and no query
			' runs.
			If initReport(request, False) = False Then
				Return response
			End If

			Dim sSQL, sSqlA, sFilter As String
			Dim sSortOrder As String = ""
			Dim sGroupByLabel As String = ""
			Dim iGroupBy1, iGroupBy2 As Integer
			Dim bRestricted As Boolean = True
			Dim bPortraitOrientation As Boolean

			bPortraitOrientation = u.OverrideBlank(parms("PortraitOrientation"), False, "")
			Dim restrictToGLCompany As Boolean = Me.restrictToGLCompany()

			' Users with prjAccessAny see every project; all others are limited to projects they
			' are assigned to through the tAssignment join added below.
			If permissions.hasRight("prjAccessAny", True) = True Then bRestricted = False

			reportName = "TasksSetup"
			rpt = New rptTasksSetup

			iGroupBy1 = u.OverrideBlank(parms("GroupBy1"), 0, "")
			iGroupBy2 = u.OverrideBlank(parms("GroupBy2"), 0, "")
			' A second group level equal to the first is dropped, e.g. GroupBy1 = 3 and GroupBy2 =
			' 3 leaves GroupBy2 = 0.
			If iGroupBy1 > 0 Then
				If iGroupBy1 = iGroupBy2 Then iGroupBy2 = 0
			End If

			' An empty field name means no grouping at that level. Group fields are put at the
			' front of the sort order so that rows reach each group header in sorted order.
			If Len(GroupByField(iGroupBy1)) > 0 Then
				sSortOrder = GroupByField(iGroupBy1) & ", "
				rpt.GroupHeader1.DataField = GroupByField(iGroupBy1)
				rpt.txtHeader1.DataField = GroupByField(iGroupBy1)
				sGroupByLabel = GroupByFieldDisplayName(iGroupBy1)
				If iGroupBy2 > 0 Then
					' With two levels, the inner header text is indented by 0.25 and narrowed by
					' the same amount, so its right edge stays in place.
					rpt.txtHeader2.Left = 0.25
					rpt.txtHeader2.Width = rpt.txtHeader2.Width - 0.25
				End If
				rpt.GroupHeader1.Visible = True
				rpt.GroupFooter1.Visible = True
			Else
				rpt.GroupHeader1.Visible = False
				rpt.GroupFooter1.Visible = False
			End If

			If Len(GroupByField(iGroupBy2)) > 0 Then
				sSortOrder &= GroupByField(iGroupBy2) & ", "
				rpt.GroupHeader2.DataField = GroupByField(iGroupBy2)
				rpt.txtHeader2.DataField = GroupByField(iGroupBy2)
				' The comma is added only when the first level already supplied a label, e.g.
				' "Client, Office".
				If Len(GroupByField(iGroupBy1)) > 0 Then sGroupByLabel &= ", "
				sGroupByLabel &= GroupByFieldDisplayName(iGroupBy2)

				rpt.GroupHeader2.Visible = True
				rpt.GroupFooter2.Visible = True
			Else
				rpt.GroupHeader2.Visible = False
				rpt.GroupFooter2.Visible = False
			End If

			' The label, e.g. "Group By: Client" plus a line break, is later put in front of the
			' filter text.
			If Len(sGroupByLabel) > 0 Then sGroupByLabel = "Group By: " & sGroupByLabel & vbCrLf

			sFilter = "Filter Criteria: "

			sSQL = "Select * from vTaskSummary ps (nolock) "

			sSqlA = "Select * from vTaskUser ps (nolock) "

			' The restricted case adds a comma join to tAssignment; the matching condition on
			' ProjectKey and UserKey is added in the WHERE clause below.
			If bRestricted = True Then
				sSQL &= " , tAssignment a (nolock) "
				sSqlA &= " , tAssignment a (nolock) "
			End If

			sSQL &= " Where CompanyKey = " & companyKey

			sSqlA &= " Where CompanyKey = " & companyKey

			If bRestricted = True Then
				sSQL &= " And ps.ProjectKey = a.ProjectKey And a.UserKey = " & userKey
				sSqlA &= " And ps.ProjectKey = a.ProjectKey And a.UserKey = " & userKey
			End If

			' Budget-only, scheduled-only and summary-only flags narrow only the summary query,
			' not the assignment query.
			If u.OverrideBlank(parms("ShowBudgetOnly"), 0, "") = 1 Then
				sSQL &= " AND MoneyTask = 1"
			End If

			If restrictToGLCompany Then
				sSQL &= " And GLCompanyKey in (select GLCompanyKey from tUserGLCompanyAccess (nolock) " &
							"where UserKey = " & userKey & ") "
				sSqlA &= " And GLCompanyKey in (select GLCompanyKey from tUserGLCompanyAccess (nolock) " &
							"where UserKey = " & userKey & ") "
			End If

			If u.OverrideBlank(parms("ClientKey"), 0, "") > 0 Then
				sSQL &= " and ClientKey = " & CLng(parms("ClientKey"))
				sSqlA &= " and ClientKey = " & CLng(parms("ClientKey"))
				sFilter &= parms("clientLabel") & " = " & f.GetCompanyName(parms("ClientKey")) & vbCrLf
			End If

			If u.OverrideBlank(parms("ShowScheduledTasksOnly"), 0, "") = 1 Then
				sSQL &= " and ScheduleTask = 1 "
				sFilter &= "Show Scheduled Tasks Only" & vbCrLf
			End If


			' A positive key selects one status, -2 selects all inactive and -1 all active; any
			' other number adds no status filter.
			If IsNumeric(parms("ProjectStatusKey")) Then
				If parms("ProjectStatusKey") > 0 Then
					sSQL &= " and ProjectStatusKey = " & CLng(parms("ProjectStatusKey"))
					sSqlA &= " and ProjectStatusKey = " & CLng(parms("ProjectStatusKey"))
					sFilter &= "Status = " & f.GetStatusName(parms("ProjectStatusKey")) & vbCrLf
				ElseIf parms("ProjectStatusKey") = -2 Then
					sSQL &= " and Active = 0"
					sSqlA &= " and Active = 0"
					sFilter &= "Status = All Inactive" & vbCrLf
				ElseIf parms("ProjectStatusKey") = -1 Then
					sSQL &= " and Active = 1"
					sSqlA &= " and Active = 1"
					sFilter &= "Status = All Active" & vbCrLf
				End If
			End If

			If u.OverrideBlank(parms("AccountManager"), 0, "") > 0 Then
				sSQL &= " and AccountManager = " & CLng(parms("AccountManager"))
				sSqlA &= " and AccountManager = " & CLng(parms("AccountManager"))
				sFilter &= "Account Manager = " & f.GetUserName(parms("AccountManager")) & vbCrLf
			End If

			If u.OverrideBlank(parms("ProjectKey"), 0, "") > 0 Then
				sSQL &= " and ps.ProjectKey = " & CLng(parms("ProjectKey"))
				sSqlA &= " and ps.ProjectKey = " & CLng(parms("ProjectKey"))
				sFilter &= "Project = " & f.GetProjectName(parms("ProjectKey")) & vbCrLf
			End If

			If u.OverrideBlank(parms("OfficeKey"), 0, "") > 0 Then
				sSQL &= " and OfficeKey = " & CLng(parms("OfficeKey"))
				sSqlA &= " and OfficeKey = " & CLng(parms("OfficeKey"))
				sFilter &= "Office = " & f.GetOfficeName(parms("OfficeKey")) & vbCrLf
			End If

			' Showing summary tasks only also hides assignments, and the assignment query is then
			' skipped near the end.
			If u.OverrideBlank(parms("ShowSummaryTasksOnly"), 0, "") = 1 Then
				sSQL &= " and TaskType = 1 "
				sFilter &= "Show Summary Tasks Only" & vbCrLf
				rpt.bShowTaskAssignments = False
			Else
				rpt.bShowTaskAssignments = True
			End If

			' Template projects are excluded from both queries.
			sSQL &= " AND ISNULL(ps.Template, 0 ) = 0"
			sSqlA &= " AND ISNULL(ps.Template, 0) = 0"

			' Only the summary query is ordered, e.g. "Order By ClientName, ProjectNumber,
			' ProjectOrder" with one group field.
			sSQL = sSQL & " Order By " & sSortOrder & "ProjectNumber, ProjectOrder"

			If Len(sGroupByLabel) > 0 Then sFilter = sGroupByLabel & sFilter

			If parms("HideHours") = 1 Then
				rpt.bHideHours = True
			Else
				rpt.bHideHours = False
			End If

			Dim bShowTaskUserHours As Boolean
			If u.OverrideBlank(parms("ShowAssignedHours"), 0, "") = 1 Then
				bShowTaskUserHours = True
			Else
				bShowTaskUserHours = False
			End If

			'Break Page
			If parms("Break1") = 1 Then rpt.GroupFooter1.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
			If parms("Break2") = 1 Then rpt.GroupFooter2.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After

			dv = d.ExecuteDataView(CommandType.Text, sSQL)
			rpt.bPortraitOrientation = bPortraitOrientation
			rpt.ShowTaskUserHours = bShowTaskUserHours
			' Populated reflects whether the summary query just run returned data.
			If d.Populated Then

				'If sent via scheduler, we return error if rowcount > 5000 
				If (Not u.OverrideNull(Me.calendarReportKey, 0) <= 0) And dv.Count > 5000 Then
					appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row", "", "")
				Else

					rpt.txtConditions.Text = sFilter
					rpt.DataSource = dv
				End If

			Else
				appendError("No Data Found", "row", "", "")
			End If

			' The assignment view is loaded whether or not the summary query found rows.
			If u.OverrideBlank(parms("ShowSummaryTasksOnly"), 0, "") = 0 Then rpt.vTaskAssignments = d.ExecuteDataView(CommandType.Text, sSqlA)


			' End time is recorded even when errors prevented the run.
			If errorsExist = False Then runReport()
			setEndTime()
			Return response

		End Function


	End Class
End Namespace
