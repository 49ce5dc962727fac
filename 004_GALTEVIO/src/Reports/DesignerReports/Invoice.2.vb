' Builds a client invoice report from a designer layout. run reads the invoice, picks the layout,
' generates it and fetches its named subreports. It then gathers custom field keys from the
' invoice's project, line projects, campaign, retainer lines and client company into temp tables,
' and runs sptInvoiceGetForReportLayout on the same open connection. Its three result tables feed
' the main report, the tax views and the service item subreport. Subtotal levels are then
' numbered, the print is logged, and the report is rendered or returned.
Imports System.Data.SqlClient
Imports GALTEVIO.Reports
Imports GALTEVIO.Reports.Framework
Imports GrapeCity.ActiveReports

Namespace Reports.DesignerReports
Partial Public Class Invoice
	Inherits GALTEVIO.DesignerReportBase

#Region "Member Variables"

	''' <summary>
	''' Header and footer sections for subtotal levels 4 and 5, declared WithEvents so their section
	''' events can be handled.
	''' </summary>
	Private WithEvents boSubtotalHeader4 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
	Private WithEvents boSubtotalFooter4 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
	Private WithEvents boSubtotalHeader5 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
	Private WithEvents boSubtotalFooter5 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter

#End Region

#Region "Section Events"

	Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
		Dim aspxCaller As Boolean = u.OverrideBlank(request("aspxCaller"), False, "")

		' initReport failing ends the run at once, returning whatever response already holds.
		If Not initReport(request, aspxCaller, False) Then Return response

		'Get report parameters
		invoiceKey = u.OverrideBlank(CType(parms, Hashtable)("invoiceKey"), 0L, "")

		perfLog("Invoice PRINT START", invoiceKey, "run", 1, 0, 0L, 0L)

		perfLog("Invoice GET INVOICE START", invoiceKey, "run", 1, 1, 0L, 0L)

		Dim invoiceRow As DataRow = f.GetInvoiceRow(invoiceKey)
		perfLog("Invoice GET INVOICE COMPLETE", invoiceKey, "run", 1, 2, 0L, 0L)

		' The key is taken first from the request, then from the invoice's LayoutKey, then 0. For
		' example, a blank request value with LayoutKey 12 gives 12, and a missing invoice gives
		' 0.
		layoutKey = u.OverrideBlank(CType(parms, Hashtable)("layoutKey"), If(invoiceRow Is Nothing, 0L, u.OverrideBlank(invoiceRow("LayoutKey"), 0L, "")), "")
		' A missing invoice or a blank PercentageSplit gives 100.
		percentageSplit = If(invoiceRow Is Nothing, 100.0, u.OverrideBlank(invoiceRow("PercentageSplit"), 100.0, "", 2))
		Dim runReportOnly = u.OverrideBlank(CType(parms, Hashtable)("runReportOnly"), False, "")
		Dim invoiceNumber As String = ""

		' Each key list starts as "-1" so it is never empty, and later keys are appended after a
		' comma. For example, line projects with keys 5 and 9 give "-1,5,9".
		Dim invProductCustomFieldKeys As String = "-1"
		Dim invProjectCustomFieldKeys As String = "-1"
		Dim invCampaignCustomFieldKeys As String = "-1"
		Dim invRetainerCustomFieldKeys As String = "-1"
		Dim invClientCustomFieldKeys As String = "-1"

		' Each call names a combined address field and then its seven component columns: three
		' address lines, city, state, postal code and country.
		addAddressField("BillingFormattedAddress", "BAddress1", "BAddress2", "BAddress3", "BCity", "BState", "BPostalCode", "BCountry")
		addAddressField("CompanyFormattedAddress", "CAddress1", "CAddress2", "CAddress3", "CCity", "CState", "CPostalCode", "CCountry")
		addAddressField("ClientDefaultFormattedAddress", "CDAddress1", "CDAddress2", "CDAddress3", "CDCity", "CDState", "CDPostalCode", "CDCountry")

		perfLog("Invoice SET LAYOUT START", invoiceKey, "run", 1, 3, 0L, 0L)

		' Subreports are looked up only after the layout exists. serivceItemBalanceForward is
		' checked for Nothing below, so the layout need not contain it.
		generateReport("invoice", layoutKey)
		otherTaxes = getSubReport("otherTaxes")
		allTaxes = getSubReport("allTaxes")
		expenses = getSubReport("expenses")
		time = getSubReport("time")
		broadcastOrders = getSubReport("broadcastOrders")
		insertionOrders = getSubReport("insertionOrders")
		serivceItemBalanceForward = getSubReport("serivceItemBalanceForward")
		setupOrderSubreportGroups()
		If serivceItemBalanceForward IsNot Nothing Then

			Dim sct As GrapeCity.ActiveReports.SectionReportModel.Section
			For Each sct In serivceItemBalanceForward.Report.Sections
				If sct.Type = GrapeCity.ActiveReports.Document.Section.SectionType.Detail Then
					serviceItemDetail = sct
					' Hidden Entity and LayoutLevel boxes bind those columns in the detail section
					' without showing them.
					Dim entity As New GrapeCity.ActiveReports.SectionReportModel.TextBox
					Dim layoutLevel As New GrapeCity.ActiveReports.SectionReportModel.TextBox
					entity.DataField = "Entity"
					layoutLevel.DataField = "LayoutLevel"
					entity.Visible = False
					layoutLevel.Visible = False
					sct.Controls.Add(entity)
					sct.Controls.Add(layoutLevel)
				End If
			Next
			' For this customization, a page break placed 0.1 above the subreport in the report
			' footer makes it start on a new page.
			If hasCustomization("lorreNexLayout") Then
				If serivceItemBalanceForward.Parent.Name = "ReportFooter" Then
					Dim oPageBreak = New GrapeCity.ActiveReports.SectionReportModel.PageBreak()
					oPageBreak.Top = serivceItemBalanceForward.Top - 0.1
					Me.reportFooterSection.Controls.Add(oPageBreak)
				End If
			End If
		End If

		perfLog("Invoice SET LAYOUT COMPLETE", invoiceKey, "run", 1, 4, 0L, 0L)

		'Populate fields and subreports based control name/data field values
		If Not errorsExist Then
			'Get The invoice record
			Dim invoiceRecord As DataRow = f.GetInvoiceRow(invoiceKey)
			Dim clientDefaultCompanyFilter As String = ""
			Dim projectKey As Long
			Dim campaignKey As Long

			If Not invoiceRecord Is Nothing Then
				projectKey = u.OverrideBlank(invoiceRecord("ProjectKey"), 0L, "")
				campaignKey = u.OverrideBlank(invoiceRecord("CampaignKey"), 0L, "")


				Dim projectRow As DataRow = f.GetProjectRow(projectKey)
				Dim campaignRow As DataRow = f.GetCampaignRow(campaignKey)
				Dim companyRow As DataRow = f.GetCompanyRow(CLng(invoiceRecord("ClientKey")))

				'Get Product Custom Fields Keys
				If Not projectRow Is Nothing Then
					' A CustomFieldKey of "0" or blank becomes "-1", so no real key is added.
					invProductCustomFieldKeys = IIf(u.OverrideBlank(projectRow("CustomFieldKey"), "-1") = "0", "-1", u.OverrideBlank(projectRow("CustomFieldKey"), "-1"))
				End If

				'Get Project Custom Fields Keys
				d.RemoveParameters(False)
				' Collects the custom field key of each project on the invoice lines and skips 0
				' or blank keys. A project shared by several lines is appended once per line.
				dt = d.ExecuteDataTable(CommandType.Text, "SELECT p.CustomFieldKey FROM tInvoiceLine il (nolock) INNER JOIN tProject p (nolock) ON il.ProjectKey = p.ProjectKey WHERE il.InvoiceKey = " & invoiceKey.ToString)
				For Each dr As DataRow In dt.Rows
					If u.OverrideBlank(dr("CustomFieldKey"), 0L, "") > 0L Then
						invProjectCustomFieldKeys = invProjectCustomFieldKeys & "," & u.OverrideBlank(dr("CustomFieldKey"))
					End If
				Next

				'Get Campaign Custom Fields Keys
				If Not campaignRow Is Nothing Then
					invCampaignCustomFieldKeys = IIf(u.OverrideBlank(campaignRow("CustomFieldKey"), "-1") = "0", "-1", u.OverrideBlank(campaignRow("CustomFieldKey"), "-1"))
				End If

				'Get Retainer Custom Fields Keys
				d.RemoveParameters(False)
				dt = d.ExecuteDataTable(CommandType.Text, "SELECT r.CustomFieldKey FROM tInvoiceLine il (nolock) INNER JOIN tRetainer r (nolock) ON il.RetainerKey = r.RetainerKey WHERE il.InvoiceKey = " & invoiceKey.ToString)
				For Each dr As DataRow In dt.Rows
					If u.OverrideBlank(dr("CustomFieldKey"), 0L, "") > 0L Then
						invRetainerCustomFieldKeys = invRetainerCustomFieldKeys & "," & u.OverrideBlank(dr("CustomFieldKey"))
					End If
				Next

				'Get Company Custom Fields Keys
				If Not companyRow Is Nothing Then
					invClientCustomFieldKeys = IIf(u.OverrideBlank(companyRow("CustomFieldKey"), "-1") = "0", "-1", u.OverrideBlank(companyRow("CustomFieldKey"), "-1"))
					' Limits the client temp table to this company.
					clientDefaultCompanyFilter = " AND CompanyKey = " & companyRow("CompanyKey").ToString
				End If
			End If

			' Temp tables starting with # live only for their connection. The connection is kept
			' open until the stored procedure has read them, and autoclose is restored afterwards.
			d.AutoCloseConnection = False

			createCustomFieldTempTable("General", "Project", "CF_", "#cfProjectHeader", "CustomFieldKey", "tProject", invProductCustomFieldKeys, "")
			createCustomFieldTempTable("General", "Project", "CF_LINE_", "#cfProjectLine", "CustomFieldKey", "tProject", invProjectCustomFieldKeys, "")
			createCustomFieldTempTable("Campaign", "Campaign", "CF_CAMPAIGN_", "#cfCampaign", "CustomFieldKey", "tCampaign", invCampaignCustomFieldKeys, "")
			createCustomFieldTempTable("Retainer", "Retainer", "CF_RETAINER_", "#cfRetainer", "CustomFieldKey", "tInvoiceLine", invRetainerCustomFieldKeys, "")
			createCustomFieldTempTable("General", "Company", "CF_COMPANY_", "#cfClient", "CustomFieldKey", "tCompany", invClientCustomFieldKeys, clientDefaultCompanyFilter)

			perfLog("Invoice GET INVOICE DATA START", invoiceKey, "run", 1, 5, 0L, 0L)
			d.RemoveParameters(False)
			d.AddParameter("@InvoiceKey", invoiceKey, 0, 0)
			Dim ds As DataSet = d.ExecuteDataset("sptInvoiceGetForReportLayout")
			perfLog("Invoice GET INVOICE DATA COMPLETE", invoiceKey, "run", 1, 6, 0L, 0L)
			d.AutoCloseConnection = True

			If d.Populated Then

				' The procedure's table order is lines in 0, taxes in 1 and service items in 2.
				' All taxes uses a copy of the tax table, so it can be filtered apart from other
				' taxes.
				dvServiceItems = ds.Tables(2).DefaultView
				dvOtherTaxes = ds.Tables(1).DefaultView
				dvAllTaxes = dvOtherTaxes.Table.Copy.DefaultView

				' Uses the invoiceRow from the first read rather than invoiceRecord.
				dt = rollupData(ds.Tables(0), u.OverrideNull(invoiceRow("ProjectKey"), 0L))

				'Set DataSource for subreports
				If serivceItemBalanceForward IsNot Nothing Then
					serivceItemBalanceForward.Report.DataSource = dvServiceItems
				End If

				Dim subtotalFields As Array = getFieldsByConfigData("ShowSubtotal", True, Nothing)
				Dim config As ReportDesigner.LayoutItem = Nothing
				Dim level As Integer = 0
				If dt.Rows.Count > 0 Then invoiceNumber = u.OverrideBlank(dt.Rows(0)("InvoiceNumber"))

				perfLog("Invoice SET SUBTOTAL FIELDS START", invoiceKey, "run", 1, 7, 0L, 0L)
				Dim t As GrapeCity.ActiveReports.SectionReportModel.TextBox
				' Each pass overwrites config, so only the last subtotal field's layout properties
				' are kept. With no such fields, config stays Nothing.
				For Each t In subtotalFields
					config = getControlLayoutProperties(t.Name)
				Next
				perfLog("Invoice SET SUBTOTAL FIELDS COMPLETE", invoiceKey, "run", 1, 8, 0L, 0L)

				perfLog("Invoice SET SUBTOTALS START", invoiceKey, "run", 1, 9, 0L, 0L)
				htSubtotalGroupMap = New Hashtable
				Dim showSubtotal As Boolean
				' showSubtotal actually holds each level's SuppressSubtotal flag. Levels that are
				' not suppressed get consecutive numbers. For example, with Level2 suppressed the
				' map is 1→1, 3→2, 4→3, 5→4. If config is Nothing, all five levels map to
				' themselves. createSubtotalGroup runs for every level either way.
				For l = 1 To 5
					If Not config Is Nothing Then
						showSubtotal = u.OverrideBlank(config.configData("Level" & l.ToString & "SuppressSubtotal"), False, "")
					End If
					If Not showSubtotal Then
						level = level + 1
						htSubtotalGroupMap.Add(l, level)
					End If
					createSubtotalGroup(l)
				Next
				perfLog("Invoice SET SUBTOTALS COMPLETE", invoiceKey, "run", 1, 10, 0L, 0L)

				' With no rows, the main report's data source is left unchanged.
				If dt.Rows.Count <> 0 Then
					rpt.DataSource = dt.DefaultView
				End If

				'Log this event
				If Not emailedInvoice Then
					f.LogEvent(userKey, "Client Invoice", invoiceKey, "Invoice Printed", projectKey, "Invoice " & u.OverrideBlank(invoiceRecord("InvoiceNumber")).Trim & " was printed by " & userName, "", "", campaignKey)
				End If
			Else
				appendError("No Data Found", "row", "", "")
			End If

		End If

		' Plus signs and any spaces left by FileSystemSafe become underscores. For example, "INV
		' 0042" gives "ClientInvoice_INV_0042", and an empty invoice number gives
		' "ClientInvoice_".
		reportName = "ClientInvoice_" & u.FileSystemSafe(invoiceNumber.Trim, "_").Replace("+", "_").Replace(" ", "_")
		If Not errorsExist Then
			'Run the report
			perfLog("Invoice RENDER REPORT START", invoiceKey, "run", 1, 11, 0L, 0L)
			' With runReportOnly, the run report object is handed back in the response instead of
			' going through runReport.
			If runReportOnly Then
				runOnly(Nothing)
				CType(response, Hashtable)("report") = rpt
			Else
				runReport()
			End If
			perfLog("Invoice RENDER REPORT COMPLETE", invoiceKey, "run", 1, 12, 0L, 0L)
		End If
		perfLog("Invoice PRINT COMPLETE", invoiceKey, "run", 1, 9999, 0L, 0L)
		' The invoice is marked printed even when errors stopped rendering.
		setPrinted(invoiceKey)

		Return setResponse()

	End Function

	Protected Overrides Sub formatControl(ByVal section As SectionReportModel.Section, ByVal ctl As Object)
		If TypeOf (ctl) Is GrapeCity.ActiveReports.SectionReportModel.RichTextBox Then
			' Reassigning the text as Html makes any markup held in the text render as formatting.
			ctl.Html = ctl.Text
		End If
	End Sub

	Private Sub suppressMarkup(ByRef ExpenseView As DataView)
		Dim drv As DataRowView
		' A zero or blank Markup is set to DBNull, so the view shows it as empty.
		For Each drv In ExpenseView
			If u.OverrideBlank(drv("Markup"), CLng(0), "") = 0 Then
				drv("Markup") = DBNull.Value
			End If
		Next
	End Sub

	Protected Overrides Sub reportFooterSection_Format(sender As Object, e As EventArgs)
		' Each breakout footer is finished in turn while the report footer formats.
		expensesBreakout_Footer()
		timeBreakout_Footer()
		otherTaxesBreakout_Footer()
		allTaxesBreakout_Footer()
	End Sub

#End Region

End Class
End Namespace
