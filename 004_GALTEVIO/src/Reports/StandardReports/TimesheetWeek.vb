Imports GALTEVIO.Reports.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Data.SqlClient
Imports System.Web.HttpContext
Imports System.Web.SessionState
Imports System.Math
Imports GALTEVIO.Framework


Namespace Reports.StandardReports
	Public Class TimesheetWeek
		Inherits GALTEVIO.Reports.Framework.StandardReportBase

		Public Overrides Function run(ByVal request As ASObject) As ASObject
			Dim iReportUsersKey As Long

			If initReport(request, False) = False Then Return response

			'Get the passed userkey and default to it. Otherwise default to the logged-in user's key
			iReportUsersKey = u.OverrideBlank(parms("userKey"), 0, "")
			If iReportUsersKey = 0 Then iReportUsersKey = userKey

			reportName = "Timesheet"
			rpt = New rptTimeSheetWeek

			' Set the right culture for mask formatting 
			rpt.culture = culture

			' Timesheet customization is not passed in from the front-end, it is generated at the back-end
			If Not parms.Contains("addTimesheetColumns") Then
				Dim oSession = New DBSession
				oSession.Load("user", userKey, False)
				rpt.addColumns = oSession.HasCustomization("Add Columns on Time Sheet") Or oSession.HasCustomization("ADD COLUMNS ON TIME SHEET")
			Else
				rpt.addColumns = u.OverrideBlank(parms("addTimesheetColumns"), False, "")
			End If

			d.RemoveParameters(False)
			If parms.Contains("timesheetKey") Then
				d.AddParameter("@TimeSheetKey", u.OverrideBlank(parms("timesheetKey"), 0, ""), 0, 0)
			Else

				d.AddParameter("@UserKey", iReportUsersKey, 0, 0)
				d.AddParameter("@StartDate", parms("startDate"), 0, 0)
				If Not parms("startDate") Is Nothing Then
					rpt.startDate = parms("startDate")
				End If
			End If

			' Grab the right data view
			dv = d.ExecuteDataView("spvTimeSheetReportGetWeek")
			If d.Populated Then
				' Remove the zero hours rows and set the data source
				dv.RowFilter = "WeekHours <> 0"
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
