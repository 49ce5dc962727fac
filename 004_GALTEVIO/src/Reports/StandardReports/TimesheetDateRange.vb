' Produces a timesheet report for one user, optionally limited to a date range or to one
' timesheet: run resolves the user, passes the request values to spvTimeSheetReportGet, then
' adjusts and filters the returned rows before binding them to the report.
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Data

Namespace Reports.StandardReports
	Public Class TimesheetDateRange
		Inherits StandardReportBase
		Private db As GALTEVIO.Framework.DAL = d
		Public Sub New()
			MyBase.New()
		End Sub

		Public Overrides Function run(ByVal request As ASObject) As ASObject
			If Not initReport(request, False, False) Then
				Return response
			End If
			Dim userKey As Long
			userKey = OverrideBlank(parms("userKey"), 0L, "")
			' A missing or zero userKey falls back to the requesting user; Me is needed because
			' the local variable hides the class field.
			If userKey = 0 Then userKey = Me.userKey
            reportName = "Timesheet"
            rpt = New rptTimeSheetDateRange
			rpt.showSummary = OverrideBlank(parms("showSummary"), True, "")
            ' Each date is parsed only when present; otherwise it is left unset on the report.
            If Not String.IsNullOrEmpty(CStr(parms("startDate"))) Then rpt.startDate = DateTime.Parse(CStr(parms("startDate")))
            If Not String.IsNullOrEmpty(CStr(parms("endDate"))) Then rpt.endDate = DateTime.Parse(CStr(parms("endDate")))
			rpt.userKey = userKey
			' Get the data
			db.AddParameter("@UserKey", userKey, 0, 0)
			db.AddParameter("@TimeSheetKey", DBValue(parms("timeSheetKey")), 0, 0)
            db.AddParameter("@StartDate", DBDateValue(parms("startDate"), False), 0, 0)
            db.AddParameter("@EndDate", DBDateValue(parms("endDate"), False), 0, 0)
			db.AddParameter("@TimeSheetOnly", OverrideBlank(parms("timeSheetOnly"), 0L, ""), 0, 0)
			dv = db.ExecuteDataView("spvTimeSheetReportGet")
			If db.Populated Then
				If parms("viewRate") = 1 Then
					rpt.bViewRate = True
				Else
					rpt.bViewRate = False
				End If
				' When a start date was requested, each returned row's StartDate and EndDate are
				' overwritten with the requested range, so the printed range matches the request.
				If parms("startDate") IsNot Nothing Then
                    Dim r As DataRowView
					For Each r In dv
						r.BeginEdit()
                        r.Item("StartDate") = parms("startDate")
                        r.Item("EndDate") = parms("endDate")
						r.EndEdit()
					Next
				End If
				' Rows with zero actual hours are hidden; if none remain, the same No Data Found
				' error is raised as for an empty result.
				dv.RowFilter = "ActualHours <> 0"
				' Attach the report to the data.
				If dv.Count > 0 Then
					rpt.DataSource = dv
				Else
					appendError("No Data Found", "row", "", "")
				End If
			Else
				appendError("No Data Found", "row", "", "")
			End If

			If Not errorsExist Then runReport()

			setEndTime()
			Return response
		End Function

	End Class
End Namespace
