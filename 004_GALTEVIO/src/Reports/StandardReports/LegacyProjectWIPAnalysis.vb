' Builds a project work-in-progress report. It reads grouping, filter and advance-billing options
' from the request parameters, sets up the report's group sections and page breaks, and fetches
' rows with the spRptProjectWip stored procedure. Those rows are then filtered and sorted in
' memory. A readable filter label is built alongside the SQL filter and is printed as the report's
' condition text. A "No Data Found" error stops runReport from being called, but the end time is
' still set and the response is still returned.
#Region "Namespaces"
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Linq
Imports GALTEVIO.Framework.Error
Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.Framework


#End Region
Namespace Reports.StandardReports
Public Class LegacyProjectWIPAnalysis
	Inherits StandardReportBase
	Private DB As GALTEVIO.Framework.DAL = d

	Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
		' If initialisation fails, the response is returned as it stands and nothing else is
		' built.
		If Not Me.initReport(request) Then
			Return Me.response
		End If

		Me.reportName = "LegacyProjectWIPAnalysis"
		Me.rpt = New rptProjectWip
		Dim dbu As New DBSession

		dbu.Load("user", Me.userKey, False)

		Dim GroupBy1 As Integer
		Dim GroupBy2 As Integer
		Dim GroupBySQL As String = ""
		Dim GroupByLbl As String = ""
		Dim FilterLbl As String = ""
		' The base filter keeps only rows where at least one unbilled amount or cost is non-zero.
		' Client, division and product conditions are appended to it with AND.
		Dim FilterSQL As String = " (LaborUnBilled <> 0 or ERUnBilled <> 0 or MCUnBilled <> 0 or VOUnBilled <> 0 or LaborUnBilledCost <> 0 or ERUnBilledCost <> 0 or MCUnBilledCost <> 0 or VOUnBilledCost <> 0 )"
		Dim ChildClientKeys As String = ""
		Dim GroupHeader2Left As Integer
		Dim IncludeAdvBill As Int16 = 0
		' Missing or blank parameters default to 0.
		GroupBy1 = OverrideBlank(Me.parms("GroupBy1"), 0, "")
		GroupBy2 = OverrideBlank(Me.parms("GroupBy2"), 0, "")
		IncludeAdvBill = OverrideBlank(Me.parms("IncludeAdvBill"), 0, "")
		GroupHeader2Left = 0

		' populate Group By Header
		If Len(Me.GroupByField(GroupBy1)) > 0 Then
			' The trailing ", " lets GroupBySQL be placed directly in front of "ProjectNumber" in
			' the final sort. With both groups set, the sort becomes "Field1, Field2,
			' ProjectNumber".
			GroupBySQL = Me.GroupByField(GroupBy1) & ", "
			rpt.GroupHeader1.DataField = Me.GroupByField(GroupBy1)
			rpt.txtHeader1.DataField = Me.GroupByField(GroupBy1)
			GroupByLbl = Me.GroupByFieldDisplayName(GroupBy1)
			GroupHeader2Left = 0
		Else
			' With no first grouping, its header and footer are hidden instead of being bound to a
			' field.
			rpt.GroupHeader1.Visible = False
			rpt.GroupFooter1.Visible = False
		End If
		If Len(Me.GroupByField(GroupBy2)) > 0 Then
			GroupBySQL = GroupBySQL & Me.GroupByField(GroupBy2) & ", "
			rpt.GroupHeader2.DataField = Me.GroupByField(GroupBy2)
			rpt.txtHeader2.DataField = Me.GroupByField(GroupBy2)
			If Len(GroupByLbl) > 0 Then GroupByLbl = GroupByLbl & ", "
			GroupByLbl = GroupByLbl & Me.GroupByFieldDisplayName(GroupBy2)
			rpt.txtHeader2.Left = GroupHeader2Left
			rpt.txtHeader2.Width = rpt.txtHeader2.Width - GroupHeader2Left
			GroupHeader2Left += 0.1388888888888889
		Else
			rpt.GroupHeader2.Visible = False
			rpt.GroupFooter2.Visible = False
		End If

		' With both groups, the label reads "Group By: Name1, Name2" followed by a line break, and
		' it is placed before the filter criteria.
		If Len(GroupByLbl) > 0 Then GroupByLbl = "Group By: " & GroupByLbl & vbCrLf
		FilterLbl = "Filter Criteria: "

		If ValueExists(parms("EndDate")) Then FilterLbl = FilterLbl & "End Date: " & FormatDate(parms("EndDate"), Me.culture, 0) & vbCrLf


		FilterLbl = GroupByLbl & FilterLbl

		'parms from the form
		If OverrideBlank(parms("ClientKey"), 0, "") > 0 Then
			ChildClientKeys = Me.GetChildCompanyKeys(parms("ClientKey"))

			' When the client has child companies, the filter matches the client itself or any of
			' its children.
			If ChildClientKeys.Length > 0 Then
				FilterSQL &= " AND (ClientKey = " & parms("ClientKey")
				FilterSQL &= " OR ClientKey IN ( " & ChildClientKeys & ") "
				FilterSQL &= ")"
			Else
				FilterSQL &= " AND ClientKey = " & parms("ClientKey")
			End If

			FilterLbl = FilterLbl & dbu.LangS("Client") & " = " & GetCompanyName(parms("ClientKey")) & vbCrLf

		End If
		If OverrideBlank(parms("ClientDivisionKey"), 0, "") > 0 Then
			FilterSQL &= " AND ClientDivisionKey = " & parms("ClientDivisionKey")
			FilterLbl = FilterLbl & "Division = " & GetClientDivisionName(parms("ClientDivisionKey")) & vbCrLf
		End If
		If OverrideBlank(parms("ClientProductKey"), 0, "") > 0 Then
			FilterSQL &= " AND ClientProductKey = " & parms("ClientProductKey")
			FilterLbl = FilterLbl & "Product = " & GetClientProductName(parms("ClientProductKey")) & vbCrLf
		End If
		' Only the value 1 adds the label line and passes the flag to the report.
		If IncludeAdvBill = 1 Then
			FilterLbl = FilterLbl & "Advance Billings Included" & vbCrLf
			rpt.miIncludeAdvBill = IncludeAdvBill
		End If

		' A value of 1 starts a new page after each footer of that group.
		If parms("Break1") = 1 Then rpt.GroupFooter1.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
		If parms("Break2") = 1 Then rpt.GroupFooter2.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After

		DB.CommandTimeOut = 1200
		DB.AddParameter("@CompanyKey", SqlDbType.Int, DBValue(Me.companyKey))
		DB.AddParameter("@EndDate", SqlDbType.DateTime, DBValue(parms("EndDate")))
		DB.AddParameter("@UserKey", SqlDbType.Int, userKey)
		Me.dv = DB.ExecuteDataView("spRptProjectWip")

		' All filtering happens on the returned view. Both an unpopulated result and an empty
		' filtered view report "No Data Found".
		If DB.Populated Then
			dv.RowFilter = FilterSQL

			If dv.Count > 0 Then
				Me.addCondition(FilterLbl, 100)
				rpt.conditions = conditions
				'post process sort
				dv.Sort = GroupBySQL & "ProjectNumber"
				rpt.DataSource = dv
			Else
				Me.appendError("No Data Found", "row", "", "")
			End If
		Else
			Me.appendError("No Data Found", "row", "", "")
		End If


		' Rendering runs only when no error was recorded during setup or data retrieval.
		If Not Me.errorsExist Then Me.runReport()
		Me.setEndTime()

		Return Me.response

	End Function

End Class
End Namespace
