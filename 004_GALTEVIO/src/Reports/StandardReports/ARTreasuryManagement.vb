' Builds two accounts-receivable reports on the shared standard report base: an invoice line-item
' summary and an invoice summary. Each run loads its translated condition labels and initializes
' from the request. It then sets up to two grouping levels on the report layout and records the
' chosen filters as display conditions. Finally it passes the filters to a stored procedure and
' binds the sorted result view to the report. Errors gathered along the way stop rendering, but
' once initialization succeeds the end time is set and the response is returned.
Option Explicit On

Imports GALTEVIO.Reports.Framework
Imports com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports

#Region "Invoice Line Item Summary"
	''' <summary>
	''' Line-item level report that can be narrowed to a single invoice, a date range and a
	''' currency.
	''' </summary>
	Public Class ARInvoiceLineItemSummary
		Inherits GALTEVIO.Reports.Framework.StandardReportBase
		Private cDP As New GALTEVIO.Framework.Functions
		Private cDBA As GALTEVIO.Framework.DAL = d

		''' <summary>
		''' Follows a fixed order: init, layout grouping, conditions, page breaks, parameters,
		''' query, then binding, with errors gating only the final render.
		''' </summary>
		Public Overrides Overloads Function run(ByVal request As ASObject) As ASObject
			' Each S_nnnnn entry holds the translations for the number used in the matching
			' addCondition string below, such as 34993 for the invoice label.
			loadLanguage("{'S_34997':{'text':'Home Currency','DE':'Home Währung','stringKey':34997,'ES':'Moneda local','FR':'Monnaie d’accueil'},'S_34993':{'text':'Invoice Number: ','DE':'Rechnungsnummer: ','stringKey':34993,'ES':'Número de factura: ','FR':'Numéro de facture: '},'S_34996':{'text':'Currency = ','DE':'Währung = ','stringKey':34996,'ES':'Moneda ? ','FR':'Monnaie '},'S_34995':{'text':'End Date: ','DE':'Enddatum: ','stringKey':34995,'ES':'Fecha de finalización: ','FR':'Date de fin: '},'S_34994':{'text':'Start Date: ','DE':'Startdatum: ','stringKey':34994,'ES':'Fecha de inicio: ','FR':'Date de début: '}}")

			' Initialization failure returns immediately, before any report object or parameter
			' exists.
			If Not initReport(request) Then Return response
			reportName = "ARInvoiceLineItemSummary"
			rpt = New rptARInvoiceLineItemSummary
			Dim sortOrder As String = ""
			Dim groupByFieldDisplay As String = ""
			' Blank group-by values become code 0, and any code whose GroupByField name is empty
			' turns that grouping level off.
			Dim groupByCriteria1 As Integer = OverrideBlank(parms("GroupBy1"), 0, "")
			Dim groupByCriteria2 As Integer = OverrideBlank(parms("GroupBy2"), 0, "")
			Dim summaryInvoiceKey As Long = 0
			Dim multiCurrency As Boolean = False
			' Only a value of 1 enables the currency condition; blank becomes 0.
			If OverrideBlank(parms("MultiCurrency"), 0, "") = 1 Then multiCurrency = True
			Dim currencyID As String = OverrideBlank(parms("CurrencyID"), "")
			Dim left As Integer = 0

			' The group field goes first in the sort so rows reach the report already ordered by
			' group, which the group header needs to break correctly.
			If Len(GroupByField(groupByCriteria1)) > 0 Then
				sortOrder = GroupByField(groupByCriteria1) & ", "

				rpt.GroupHeader1.DataField = GroupByField(groupByCriteria1)
				rpt.txtHeader1.DataField = GroupByField(groupByCriteria1)
				groupByFieldDisplay = GroupByFieldDisplayName(groupByCriteria1)
				left = 0
			Else
				rpt.GroupHeader1.Visible = False
				rpt.GroupFooter1.Visible = False
			End If

			' The second level is appended after the first. If both levels resolve to fields F1
			' and F2, the sort prefix becomes "F1, F2, ".
			If Len(GroupByField(groupByCriteria2)) > 0 Then
				sortOrder = sortOrder & GroupByField(groupByCriteria2) & ", "
				rpt.GroupHeader2.DataField = GroupByField(groupByCriteria2)
				rpt.txtHeader2.DataField = GroupByField(groupByCriteria2)

				If Len(groupByFieldDisplay) > 0 Then groupByFieldDisplay = groupByFieldDisplay & ", "
				groupByFieldDisplay = groupByFieldDisplay & GroupByFieldDisplayName(groupByCriteria2)
				' Moves the second header right by left and narrows it by the same amount, so its
				' right edge stays put.
				rpt.txtHeader2.Left = left
				rpt.txtHeader2.Width = rpt.txtHeader2.Width - left
				left = left + 0.2
			Else
				rpt.GroupHeader2.Visible = False
				rpt.GroupFooter2.Visible = False
			End If

			' With display names A and B this yields "Group By: A, B, ", which is later placed in
			' front of "Filter Criteria: ".
			If Len(groupByFieldDisplay) > 0 Then groupByFieldDisplay = "Group By: " & groupByFieldDisplay & ", "

			' The invoice number is looked up within the current company. An unknown number leaves
			' the key at 0.
			If OverrideBlank(parms("InvoiceNumber")).Length > 0 Then
				summaryInvoiceKey = cDP.ValidInvoice(companyKey, parms("InvoiceNumber"))
				' The error does not stop this method, but errorsExist later blocks runReport.
				If summaryInvoiceKey = 0 Then appendError("The invoice number specified is not valid")
				addCondition("|34993|Invoice Number: |" & OverrideBlank(parms("InvoiceNumber")))
			End If

			If ValueExists(parms("StartDate")) Then addCondition("|34994|Start Date: |" & FormatDate(parms("StartDate"), culture))
			If ValueExists(parms("EndDate")) Then addCondition("|34995|End Date: |" & FormatDate(parms("EndDate"), culture))

			' The currency label is shown only when no specific invoice was resolved.
			If multiCurrency And summaryInvoiceKey = 0 Then
				If currencyID.Length > 0 Then
					addCondition("|34996|Currency = |" & currencyID)
				Else
					addCondition("|34997|Home Currency|")
				End If
			End If

			' Value 1 forces a page break after each group footer at that level.
			If parms("Break1") = 1 Then
				rpt.GroupFooter1.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
			End If
			If parms("Break2") = 1 Then
				rpt.GroupFooter2.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
			End If

			' Parameters build up on the shared data access object and are consumed by the
			' ExecuteDataView call that follows. Blank filter values go through DBValue.
			cDBA.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
			cDBA.AddParameter("@InvoiceKey", SqlDbType.Int, DBValue(summaryInvoiceKey, 0))
			cDBA.AddParameter("@StartDate", SqlDbType.DateTime, DBValue(parms("StartDate")))
			cDBA.AddParameter("@EndDate", SqlDbType.DateTime, DBValue(parms("EndDate")))
			cDBA.AddParameter("@UserKey", SqlDbType.Int, userKey)
			cDBA.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, DBValue(parms("CurrencyID")), 0, 0)

			dv = cDBA.ExecuteDataView("spRptARInvoiceLineItemSummary")
			' Rows are ordered within their groups by invoice number. With no grouping the sort is
			' just "InvoiceNumber".
			dv.Sort = sortOrder & "InvoiceNumber"

			If cDBA.Populated Then
				' Scheduled runs, where calendarReportKey is above 0, are refused over 5000 rows.
				' Interactive runs have no row limit here.
				If OverrideNull(calendarReportKey, 0) > 0 And dv.Count > 5000 Then
					appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.")
				Else
					' The report header shows the grouping text first, then the accumulated filter
					' conditions.
					rpt.conditions = groupByFieldDisplay & "Filter Criteria: " & conditions
					rpt.DataSource = dv
				End If
			Else
				appendError("No Data Found")
			End If

			' Rendering happens only when no error was appended.
			If Not errorsExist Then runReport()
			setEndTime()

			Return response

		End Function

	End Class

	''' <summary>
	''' Invoice-level report with optional GL company, date, currency and open/paid filters.
	''' </summary>
	Public Class ARInvoiceSummary
		Inherits GALTEVIO.Reports.Framework.StandardReportBase
		Private cDP As New GALTEVIO.Framework.Functions
		Private cDBA As GALTEVIO.Framework.DAL = d

		''' <summary>
		''' Same flow as the line-item report, plus company and payment-status conditions.
		''' </summary>
		Public Overrides Overloads Function run(ByVal request As ASObject) As ASObject
			loadLanguage("{'S_35000':{'text':'All Companies','DE':'Alle Unternehmen','stringKey':35000,'ES':'Todas las empresas','FR':'Toutes les entreprises'},'S_35001':{'text':'Start Date: ','DE':'Startdatum: ','stringKey':35001,'ES':'Fecha de inicio: ','FR':'Date de début: '},'S_35006':{'text':'Open Invoices Only','DE':'Nur Rechnungen öffnen','stringKey':35006,'ES':'Abrir solo facturas','FR':'Factures ouvertes uniquement'},'S_35007':{'text':'Paid Invoices Only','DE':'Nur bezahlte Rechnungen','stringKey':35007,'ES':'Solo facturas pagadas','FR':'Factures payées uniquement'},'S_34999':{'text':'Company Is Blank','DE':'Unternehmen ist leer','stringKey':34999,'ES':'La empresa está en blanco','FR':'Société est vide'},'S_34998':{'text':'Company: ','DE':'Unternehmen: ','stringKey':34998,'ES':'Empresa: ','FR':'Société: '},'S_35004':{'text':'Home Currency','DE':'Home Währung','stringKey':35004,'ES':'Moneda local','FR':'Monnaie d’accueil'},'S_35005':{'text':'All Invoices','DE':'Alle Rechnungen','stringKey':35005,'ES':'Todas las facturas','FR':'Toutes les factures'},'S_35002':{'text':'End Date: ','DE':'Enddatum: ','stringKey':35002,'ES':'Fecha de finalización: ','FR':'Date de fin: '},'S_35003':{'text':'Currency = ','DE':'Währung = ','stringKey':35003,'ES':'Moneda ? ','FR':'Monnaie '}}")

			If Not initReport(request) Then Return response
			reportName = "ARInvoiceSummary"
			rpt = New rptARInvoiceSummary
			Dim sortOrder As String = ""
			Dim groupByFieldDisplay As String = ""
			Dim groupByCriteria1 As Integer = OverrideBlank(parms("GroupBy1"), 0, "")
			Dim groupByCriteria2 As Integer = OverrideBlank(parms("GroupBy2"), 0, "")
			' A value of 1 switches on the GL company condition line.
			Dim useGLCompany As Short = OverrideBlank(parms("UseGLCompany"), 0, "")
			Dim left As Integer
			Dim multiCurrency As Boolean = False
			If OverrideBlank(parms("MultiCurrency"), 0, "") = 1 Then multiCurrency = True
			Dim currencyID As String = OverrideBlank(parms("CurrencyID"), "")
			left = 0

			If Len(GroupByField(groupByCriteria1)) > 0 Then
				sortOrder = GroupByField(groupByCriteria1) & ", "

				rpt.GroupHeader1.DataField = GroupByField(groupByCriteria1)
				rpt.txtHeader1.DataField = GroupByField(groupByCriteria1)
				groupByFieldDisplay = GroupByFieldDisplayName(groupByCriteria1)
				left = 0
			Else
				rpt.GroupHeader1.Visible = False
				rpt.GroupFooter1.Visible = False
			End If

			If Len(GroupByField(groupByCriteria2)) > 0 Then
				sortOrder = sortOrder & GroupByField(groupByCriteria2) & ", "
				rpt.GroupHeader2.DataField = GroupByField(groupByCriteria2)
				rpt.txtHeader2.DataField = GroupByField(groupByCriteria2)

				If Len(groupByFieldDisplay) > 0 Then groupByFieldDisplay = groupByFieldDisplay & ", "
				groupByFieldDisplay = groupByFieldDisplay & GroupByFieldDisplayName(groupByCriteria2)
				rpt.txtHeader2.Left = left
				rpt.txtHeader2.Width = rpt.txtHeader2.Width - left
				left = left + 0.2
			Else
				rpt.GroupHeader2.Visible = False
				rpt.GroupFooter2.Visible = False
			End If

			If Len(groupByFieldDisplay) > 0 Then groupByFieldDisplay = "Group By: " & groupByFieldDisplay & ", "

			' The key selects one of three labels: above 0 names that company, 0 reads "Company Is
			' Blank", and a negative value reads "All Companies".
			If useGLCompany = 1 Then
				If OverrideBlank(parms("GLCompanyKey"), 0, "") > 0 Then
					addCondition("|34998|Company: |" & cDP.GetGLCompanyName(OverrideBlank(parms("GLCompanyKey"), 0, "")))
				ElseIf OverrideBlank(parms("GLCompanyKey"), 0, "") = 0 Then
					addCondition("|34999|Company Is Blank|")
				Else
					addCondition("|35000|All Companies|")
				End If
			End If

			If ValueExists(parms("StartDate")) Then addCondition("|35001|Start Date: |" & FormatDate(parms("StartDate"), culture))
			If ValueExists(parms("EndDate")) Then addCondition("|35002|End Date: |" & FormatDate(parms("EndDate"), culture))
			If multiCurrency Then
				If currencyID.Length > 0 Then
					addCondition("|35003|Currency = |" & currencyID)
				Else
					addCondition("|35004|Home Currency|")
				End If
			End If

			' Status 0, 1 and 2 map to all, open and paid invoices. Any other value adds no
			' condition but is still sent to the procedure.
			Select Case OverrideBlank(parms("OpenStatus"), 0, "")
				Case 0 : addCondition("|35005|All Invoices|")
				Case 1 : addCondition("|35006|Open Invoices Only|")
				Case 2 : addCondition("|35007|Paid Invoices Only|")
			End Select

			' Page breaks after group footers follow the same rule as the line-item report.
			If parms("Break1") = 1 Then
				rpt.GroupFooter1.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
			End If
			If parms("Break2") = 1 Then
				rpt.GroupFooter2.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
			End If

			cDBA.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
			cDBA.AddParameter("@StartDate", SqlDbType.DateTime, DBValue(parms("StartDate")))
			cDBA.AddParameter("@EndDate", SqlDbType.DateTime, DBValue(parms("EndDate")))
			' A blank GL company key is sent as -1.
			cDBA.AddParameter("@GLCompanyKey", SqlDbType.Int, OverrideBlank(parms("GLCompanyKey"), -1, ""))
			cDBA.AddParameter("@UserKey", SqlDbType.Int, userKey)
			cDBA.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, DBValue(parms("CurrencyID")), 0, 0)
			cDBA.AddParameter("@OpenStatus", SqlDbType.Int, OverrideBlank(parms("OpenStatus"), 0, ""))

			dv = cDBA.ExecuteDataView("spRptARInvoiceSummary")
			' Rows are ordered within their groups by invoice date instead of invoice number.
			dv.Sort = sortOrder & "InvoiceDate"

			If cDBA.Populated Then
				' The 5000-row limit applies only to scheduled runs, as in the line-item report.
				If OverrideNull(calendarReportKey, 0) > 0 And dv.Count > 5000 Then
					appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.")
				Else
					rpt.conditions = conditions
					rpt.conditions = groupByFieldDisplay & "Filter Criteria: " & conditions
					rpt.DataSource = dv
				End If
			Else
				appendError("No Data Found")
			End If

			' Rendering is skipped whenever an error was recorded, including "No Data Found".
			If Not errorsExist Then runReport()
			setEndTime()

			Return response

		End Function


	End Class

#End Region

End Namespace
