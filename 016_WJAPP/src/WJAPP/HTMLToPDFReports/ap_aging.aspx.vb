Imports GALTEVIO.Reports
Imports WJAPP.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.HTMLToPDFReports
Partial Public Class ap_aging
	Inherits HTMLToPDFReportBase

	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		If Not initRequest() Then	'common initialization code for reports
			setResponseAccessDenied()	'report security rights check
		End If
		summaryView = u.OverrideBlank(io("SummaryView"), False, "") 'get the summary view input values
		ro = New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)	'create a new remoting object
		ro.setParms(io)	'pass the current input paramters to the remote object
		Dim r As New StandardReports.APAging	'create the report object
		' This local d hides the inherited data access object for the rest of this method.
		Dim d As ASObject = r.getData(ro)	'use the remote objects function to return data
		If responseErrorsExist(d) Then responseEnd()	'if any errors occurred, display a simple error page for pdf output
		reportData = u.getArrayFromDataTable(d("data")("report"))	'the report data is an array of objects
		' The projects view is loaded only in detail view. In summary view getProjectFullName
		' returns an empty string.
		If Not summaryView Then dvProjects = TryCast(d("data")("projects"), DataTable).DefaultView	'dvProjects is a dataview which will be used to retrieve projects
		setCondition(r.conditions)	'set the conditions to be displayed on the report header

		'additional company information for aging for grouping and column headers
		autoNbrVisible = hasCustomization("selnorex")
		'columns
		useGLCompany = u.OverrideBlank(io("UseGLCompany"), 0) <> 0
		useClass = u.OverrideBlank(io("UseClass"), 0) <> 0
		' Each period takes the PeriodN input, then the older FirstPeriod-style name, then a
		' default. With neither set, the periods are 30, 60 and 90 days.
		days1 = u.OverrideBlank(io("Period1"), u.OverrideBlank(io("FirstPeriod"), 30))
		days2 = u.OverrideBlank(io("Period2"), u.OverrideBlank(io("SecondPeriod"), 60))
		days3 = u.OverrideBlank(io("Period3"), u.OverrideBlank(io("ThirdPeriod"), 90))
		'grouping
		useOffice = u.OverrideBlank(io("UseOffice"), 0) <> 0
		' -1 when no GL company is given.
		glCompanyKey = u.OverrideBlank(io("GLCompanyKey"), -1)
		hideGroupByOffice = u.OverrideBlank(io("GroupByOffice"), 0) <> 0
		multiCurrency = u.OverrideBlank(io("MultiCurrency"), 0)

		If u.OverrideBlank(io("AEView"), 0) > 0 Then AEView = True
		If u.OverrideBlank(io("AEViewPageBreak"), 0) > 0 Then AEViewPageBreak = True

		'Prepare the grouping object for column headers and grouping
		If groupByOffice And useOffice And Not AEView Then _
		grpOffice = addGrouping("OfficeName", totalFields)
		' AEView replaces office grouping with account-manager grouping. Vendor grouping is always
		' added last. Every grouping totals the fields in totalFields.
		If AEView Then _
		grpAE = addGrouping("AccountManagerName", totalFields)
		grpVendor = addGrouping("VendorID", totalFields)

	End Sub


	Protected Function getProjectFullName(ByVal dataItem As ASObject) As String
		Dim v As DataRowView
		getProjectFullName = ""
		Dim RealVoucherKey As Long = u.OverrideBlank(dataItem("RealVoucherKey"), 0)
		If RealVoucherKey > 0 Then
			If dvProjects IsNot Nothing Then
				' The filter is reset on each call, so the shared view always reflects the current
				' voucher. Several projects are joined with line breaks.
				dvProjects.RowFilter = "RealVoucherKey = " & RealVoucherKey
				For Each v In dvProjects
					If Len(getProjectFullName) = 0 Then
						getProjectFullName = u.OverrideNull(v("ProjectFullName"), "")
					Else
						getProjectFullName &= (vbCrLf & u.OverrideNull(v("ProjectFullName"), ""))
					End If
				Next
			End If
		End If
	End Function
End Class
End Namespace
