' Produces the task assignment sheet for one project and task: run reads both keys from the
' request, queries spRptTaskAssignmentSheet, sorts the rows and binds them to the report,
' rendering only when no error was recorded.
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework
Imports com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports
	Public Class TaskAssignmentSheet
		Inherits StandardReportBase
		Private db As GALTEVIO.Framework.DAL = d
		Public Sub New()
			MyBase.New()
		End Sub

		Public Overrides Function run(ByVal request As ASObject) As ASObject
			If Not initReport(request, False, False) Then
				Return response
			End If
			reportName = "TaskAssignmentSheet"
			rpt = New rptTaskAssignmentSheet

			' Get Parms
			Dim projectKey As Long = OverrideBlank(parms("ProjectKey"), 0L, "")
			Dim taskKey As Long = OverrideBlank(parms("TaskKey"), 0L, "")
			Dim printedBy As Long = OverrideBlank(parms("PrintedBy"), 0L, "")

			' The label text comes from the request with Client as its fallback and always ends in
			' a colon, e.g. Customer becomes "Customer:".
			rpt.lblClient.text = OverrideBlank(parms("clientLabel"), "Client") & ":"

			' Get the data
			rpt.showFooterPageNbr = False
			db.RemoveParameters(False)
			db.AddParameter("@ProjectKey", projectKey, 0, 0)
			db.AddParameter("@TaskKey", taskKey, 0, 0)

			dv = db.ExecuteDataView("spRptTaskAssignmentSheet")
			' Rows are ordered by user, then by planned completion, then by priority.
			dv.Sort = "UserName, PlanComplete, Priority"
			If db.Populated Then
				' Attach the report to the data.
				rpt.DataSource = dv
			Else
				appendError("No Data Found", "row", "", "")
			End If

			If Not errorsExist Then runReport()

			setEndTime()
			Return response
		End Function

	End Class
End Namespace
