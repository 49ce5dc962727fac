' Builds a snapshot report for either a campaign or a project from the request's parameters. run
' calls initReport first and returns the response at once if that fails. It then chooses a stored
' procedure by whether CampaignKey is positive, and loads the resulting data view and the matching
' header row into rptProjectSnapshot. The report runs only when no error was appended, and
' setEndTime follows either way.
Option Explicit On
Imports com.TheSilentGroup.Fluorine
Imports System.Drawing.Printing
Imports GALTEVIO.Reports.Framework
Imports System.Data.SqlClient
Imports System.Web.HttpContext

Namespace Reports.StandardReports
Public Class ProjectSnapshot
	Inherits StandardReportBase

	Public Overrides Function run(ByVal request As ASObject) As ASObject

		Dim caller As Boolean = u.OverrideBlank(request("aspxCaller"), False)

		If initReport(request, caller) = False Then Return response

		Dim fx As New GALTEVIO.Framework.Functions()

		rpt = New rptProjectSnapshot

		' A positive CampaignKey takes precedence, so ProjectKey is ignored whenever both are
		' sent.
		If u.OverrideBlank(parms("CampaignKey"), 0) > 0 Then

			reportName = "CampaignSnapshot"
			rpt.rptType = rptProjectSnapshot.SnapshotType.Campaign
			' Only this branch clears earlier parameters on d; the project branch adds to whatever
			' d already holds.
			d.RemoveParameters()
			d.AddParameter("@CampaignKey", parms.Item("CampaignKey"))
			' Both flags default to 0 when blank.
			d.AddParameter("@IncludeUnapprovedTrans", u.OverrideBlank(parms("IncludeUnapprovedTransactions"), 0))
			d.AddParameter("@IncludeSalesTaxes", u.OverrideBlank(parms("IncludeSalesTaxes"), 0))

			dv = d.ExecuteDataView("spCampaignSnapshot")

			' Campaign snapshots never show profit, whatever ShowProfit holds.
			rpt.bShowProfit = False
			rpt.rowProject = fx.GetCampaignRow(parms("CampaignKey"))

		Else

			reportName = "ProjectSnapshot"
			rpt.rptType = rptProjectSnapshot.SnapshotType.Project
			d.AddParameter("@ProjectKey", parms.Item("ProjectKey"))
			d.AddParameter("@IncludeUnapprovedTrans", u.OverrideBlank(parms("IncludeUnapprovedTransactions"), 0))
			d.AddParameter("@IncludeSalesTaxes", u.OverrideBlank(parms("IncludeSalesTaxes"), 0))
			' AllocateBy is sent only for projects, and defaults to 0.
			d.AddParameter("@AllocateBy", u.OverrideBlank(parms("AllocateBy"), 0))
			dv = d.ExecuteDataView("spProjectSnapshotFromRollup")

			rpt.bShowProfit = parms("ShowProfit")
			rpt.rowProject = fx.GetProjectRow(parms("ProjectKey"))

		End If

		' When nothing came back, the data source and labels stay unset, and the appended error
		' stops runReport below.
		If d.Populated Then
			rpt.DataSource = dv
			rpt.ClientLabel = parms("ClientLabel")
			' Rate calculation method defaults to 1 when blank.
			rpt.iRateCalcMethod = u.OverrideBlank(parms("RateCalcMethod"), 1)

		Else
			appendError("No Data Found")
		End If

		If errorsExist = False Then runReport()
		setEndTime()
		Return response

	End Function

End Class
End Namespace
