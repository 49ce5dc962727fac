Imports GALTEVIO.Reports.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Data.SqlClient
Imports System.Web.HttpContext
Imports System.Web.SessionState
Imports System.Math
Imports GALTEVIO.Framework


Namespace Reports.StandardReports
	Public Class Timesheet
		Inherits GALTEVIO.Reports.Framework.StandardReportBase

		Public Overrides Function run(ByVal request As ASObject) As ASObject
			Dim iReportUsersKey As Long

			If initReport(request, False) = False Then Return response

			'Get the passed userkey and default to it. Otherwise default to the logged-in user's key
			iReportUsersKey = u.OverrideBlank(parms("userKey"), 0, "")
			If iReportUsersKey = 0 Then iReportUsersKey = userKey

			reportName = "Timesheet"
			rpt = New rptTimeSheet

			'this property prevents the need to bind data to the the report (as the report can be launched either singly or in summary).
			rpt.showSummary = u.OverrideBlank(parms("showSummary"), True, "")

			d.AddParameter("@UserKey", iReportUsersKey, 0, 0)
			d.AddParameter("@TimeSheetKey", u.DBValue(u.OverrideBlank(parms("timesheetKey"), 0, ""), 0), 0, 0)
			d.AddParameter("@StartDate", u.DBDateValue(parms("startDate"), False), 0, 0)
			d.AddParameter("@EndDate", u.DBDateValue(parms("endDate"), False), 0, 0)

			' Grab the right data view
			dv = d.ExecuteDataView("spvTimeSheetReportGet")

			If d.Populated Then

				If parms("viewRate") = 1 Then
					rpt.bViewRate = True
				Else
					rpt.bViewRate = False
				End If

				' For the balance of hours calculation, add the date range to the data view
				If Not parms("startDate") Is Nothing Then
					Dim dvRow As DataRowView
					For Each dvRow In dv
						dvRow.BeginEdit()
						dvRow("StartDate") = parms("startDate")
						dvRow("EndDate") = parms("endDate")
						dvRow.EndEdit()
					Next
				End If

				' Remove the zero hours rows and set the data source
				dv.RowFilter = "ActualHours <> 0"
				If dv.Count > 0 Then
					rpt.DataSource = dv
				Else
					appendError("No Data Found", "row", "", "")
				End If

			Else
				appendError("No Data Found", "row", "", "")
			End If

			If errorsExist = False Then runReport()
			setEndTime()
			Return response

		End Function
	End Class
End Namespace
