' Produces project resource utilization data, either rendered as a report by run or returned as a
' table by getData(request). Both go through the private getData, which runs the stored procedure
' with company, user, date range and an optional resource. It then narrows the rows in memory by
' comma-separated GL company, office and department key lists and sorts them by the grouping
' field. getDataDD queries a separate procedure for one resource over the date range, with no key
' filtering.
Option Explicit On
Imports com.TheSilentGroup.Fluorine
Imports System.Drawing.Printing
Imports GALTEVIO.Reports.Framework
Imports System.Data.SqlClient
Imports System.Web.HttpContext


Namespace Reports.StandardReports
Public Class ProjectResourceUtiliaztionZALVEBEX
	Inherits StandardReportBase

	Public Overrides Function run(ByVal request As ASObject) As ASObject

		Dim caller As Boolean = u.OverrideBlank(request("aspxCaller"), False)
		If initReport(request, caller) = False Then Return response
		Try

			reportName = "ProjectResourceUtilization"

			rpt = New rptProjectResourceUtiliaztionZALVEBEX

			' Errors raised while fetching are appended rather than thrown, so the report is
			' skipped below instead of failing the request.
			rpt.DataSource = getData()
			rpt.GroupingField = u.OverrideBlank(parms("Grouping"))
		Catch ex As Exception
			appendError(ex.Message)
		End Try

		If errorsExist = False Then runReport()

		Return setResponse

	End Function

	Public Function getData(ByVal request As ASObject) As ASObject
		If initRequest(request) = False Then Return response
		addTable(getData(), "table")
		Return setResponse()
	End Function

	Private Function getData() As DataTable


		Dim filter As String = ""
		Try
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@UserKey", userKey)
			d.AddParameter("@StartDate", parms.Item("StartDate"))
			d.AddParameter("@EndDate", parms.Item("EndDate"))

			' A blank Resource defaults to 0, so the resource parameter is sent only for a
			' positive key.
			If u.OverrideBlank(parms("Resource"), 0) > 0 Then
				d.AddParameter("@ResourceUserKey", parms("Resource"))
			End If

			dv = d.ExecuteDataView("spRptProjectResourceUtilization")
			If Not d.Populated Then
				appendError("No Data Found")
			Else
				' Each non-empty key list adds an IN clause joined by AND; GLCompanyKeys "3, 7"
				' and OfficeKeys "12" give "GLCompanyKey IN (3,7) AND OfficeKey IN (12)".
				If u.OverrideBlank(parms("GLCompanyKeys")).Length > 0 Then
					If filter.Length > 0 Then filter += " AND "
					filter &= "GLCompanyKey IN (" & keyList(u.OverrideBlank(parms("GLCompanyKeys"))) & ")"
				End If
				If u.OverrideBlank(parms("OfficeKeys")).Length > 0 Then
					If filter.Length > 0 Then filter += " AND "
					filter &= "OfficeKey IN (" & keyList(u.OverrideBlank(parms("OfficeKeys"))) & ")"
				End If

				If u.OverrideBlank(parms("DepartmentKeys")).Length > 0 Then
					If filter.Length > 0 Then filter += " AND "
					filter &= "DepartmentKey IN (" & keyList(u.OverrideBlank(parms("DepartmentKeys"))) & ")"
				End If

			End If

			dv.RowFilter = filter

			' Counted after the row filter, so rows that the key lists exclude also lead to "No
			' Data Found".
			If dv.Count = 0 Then appendError("No Data Found")
			' The Grouping value is used directly as the sort expression, and run passes the same
			' value as the report's grouping field.
			If u.OverrideBlank(parms("Grouping")).Length > 0 Then dv.Sort = u.OverrideBlank(parms.Item("Grouping"))
			' ToTable copies only the filtered rows, in sorted order.
			dt = dv.ToTable
		Catch ex As Exception
			appendError(ex.Message)
		End Try

		Return dt

	End Function

	''' <summary>
	''' Splits on commas, trims each piece, skips blanks and re-formats each key as an invariant
	''' Long; " 4, ,09" becomes "4,9". A non-numeric key throws, which getData catches and appends
	''' as an error.
	''' </summary>
	Private Function keyList(ByVal keys As String) As String
		Dim values As New System.Collections.Generic.List(Of String)
		For Each key As String In keys.Split(","c)
			If key.Trim().Length > 0 Then
				values.Add(Long.Parse(key.Trim(), System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture))
			End If
		Next
		Return String.Join(",", values)
	End Function

	Public Function getDataDD(ByVal request As ASObject) As ASObject
		If initRequest(request) = False Then Return response
		Try
			d.RemoveParameters()
			d.AddParameter("@StartDate", parms.Item("StartDate"))
			d.AddParameter("@EndDate", parms.Item("EndDate"))
			d.AddParameter("@ResourceUserKey", parms.Item("Resource"))

			dt = d.ExecuteDataTable("spRptProjectResourceUtilizationDD")

		Catch ex As Exception
			appendError(ex.Message)
		End Try
		' The table is added even when the query threw, alongside the appended error.
		addTable(dt, "table")
		Return setResponse()
	End Function
End Class
End Namespace
