' Renders a project job jacket in one of three layouts chosen by print flags: RalriLio, large or
' standard. Each path queries spRptProjectGetJacket by ProjectKey, using 0 when the key is blank.
' It also loads a DBSession for the current user to supply the company name. The path then copies
' display options from the parameters onto the report and runs it only if no error was appended.
Option Explicit On
Imports com.TheSilentGroup.Fluorine
Imports System.Drawing.Printing
Imports GALTEVIO.Reports.Framework
Imports System.Data.SqlClient
Imports System.Web.HttpContext

Namespace Reports.StandardReports
Public Class ProjectSetup
	Inherits StandardReportBase

	Public Overrides Function run(ByVal request As ASObject) As ASObject

		If initReport(request) = False Then Return response

		' RalriLioPrint is checked first, so it wins when both print flags are 1.
		If u.OverrideBlank(parms("RalriLioPrint"), 0) = 1 Then
			' The layout methods skip initReport, so they rely on run having already initialised
			' the request before branching to them.
			Return rptRalriLioJobJacket(request)
		ElseIf u.OverrideBlank(parms("LargePrint"), 0) = 1 Then
			Return rptLGJobJacket(request)
		End If

		reportName = "ProjectSetup"
		rpt = New rptJobJacket

		d.AddParameter("@ProjectKey", u.OverrideBlank(parms("ProjectKey"), 0))
		dv = d.ExecuteDataView("spRptProjectGetJacket")

		Dim sess As New GALTEVIO.Framework.DBSession
		' The session is loaded whether or not the query found a row.
		sess.Load("user", userKey)

		If d.Populated Then
			With rpt
				' Each show option defaults to 1 when its parameter is blank, while PrintFormat
				' and SpecSheetPageBreak default to False here.
				.miShowSummaryTasksOnly = u.OverrideBlank(parms("ShowSummaryTasksOnly"), 1)
				.miShowCF = u.OverrideBlank(parms("PrintCF"), 1)
				.miShowDescription = u.OverrideBlank(parms("PrintDescription"), 1)
				.miShowSchedule = u.OverrideBlank(parms("PrintSchedule"), 1)
				.miShowSpecSheet = u.OverrideBlank(parms("PrintSpecSheet"), 1)
				.printFormat = u.OverrideBlank(parms("PrintFormat"), False)
				.specPageBreak = u.OverrideBlank(parms("SpecSheetPageBreak"), False)
				.s = sess
				.txtCompanyName.Text = sess.Session("LoggedCompanyName")
				.DataSource = dv
				.msSpecSheetKeys = u.OverrideBlank(parms("SpecSheetKey"))
			End With
		Else
			appendError("No Data Found")
		End If

		If errorsExist = False Then runReport()
		setEndTime()
		Return response

	End Function

	Public Function rptLGJobJacket(ByVal request As ASObject) As ASObject

		reportName = "ProjectSetup"
		rpt = New rptLGJobJacket

		d.AddParameter("@ProjectKey", u.OverrideBlank(parms("ProjectKey"), 0))
		dv = d.ExecuteDataView("spRptProjectGetJacket")

		Dim sess As New GALTEVIO.Framework.DBSession
		sess.Load("user", userKey)

		If d.Populated Then
			With rpt
				.miShowSummaryTasksOnly = u.OverrideBlank(parms("ShowSummaryTasksOnly"), 1)
				.miShowCF = u.OverrideBlank(parms("PrintCF"), 1)
				.miShowDescription = u.OverrideBlank(parms("PrintDescription"), 1)
				.miShowSchedule = u.OverrideBlank(parms("PrintSchedule"), 1)
				.miShowSpecSheet = u.OverrideBlank(parms("PrintSpecSheet"), 1)
				.printFormat = u.OverrideBlank(parms("PrintFormat"), False)
				' Unlike the standard layout, SpecSheetPageBreak defaults to 1 here when the
				' parameter is blank.
				.specPageBreak = u.OverrideBlank(parms("SpecSheetPageBreak"), 1)
				.s = sess
				.txtCompanyName.Text = sess.Session("LoggedCompanyName")
				.DataSource = dv
				.msSpecSheetKeys = u.OverrideBlank(parms("SpecSheetKey"))
			End With
		Else
			appendError("No Data Found")
		End If

		If errorsExist = False Then runReport()
		setEndTime()
		Return response

	End Function

	''' <summary>
	''' The RalriLio layout takes only the summary-tasks flag and the project key, so the other
	''' print options have no effect on it.
	''' </summary>
	Public Function rptRalriLioJobJacket(ByVal request As ASObject) As ASObject

		reportName = "ProjectSetup"
		rpt = New rptRalriLioJobJacket

		d.AddParameter("@ProjectKey", u.OverrideBlank(parms("ProjectKey"), 0))
		dv = d.ExecuteDataView("spRptProjectGetJacket")

		Dim sess As New GALTEVIO.Framework.DBSession
		sess.Load("user", userKey)

		If d.Populated Then
			With rpt
				.miShowSummaryTasksOnly = u.OverrideBlank(parms("ShowSummaryTasksOnly"), 1)
				' The project key is passed to the report as well as to the query, with the same 0
				' default.
				.miProjectKey = u.OverrideBlank(parms("ProjectKey"),0)
				.s = sess
				.txtCompanyName.Text = sess.Session("LoggedCompanyName")
				.DataSource = dv
			End With
		Else
			appendError("No Data Found")
		End If

		' Every layout path ends the same way: render only without errors, set the end time, then
		' return the shared response.
		If errorsExist = False Then runReport()
		setEndTime()
		Return response

	End Function

End Class
End Namespace
