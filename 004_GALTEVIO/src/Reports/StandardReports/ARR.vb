' Three A/R reports share one flow. Once initReport accepts the request, each report reads its
' options from parms, runs a stored procedure into the inherited data view and, if rows come back,
' turns the chosen filters into condition text and binds the view to its ActiveReports layout. A
' scheduled run (calendarReportKey above zero) that returns more than 5000 rows gets an error
' instead of a layout. Any appended error stops runReport, but setEndTime and the response are
' reached on every path after initialization. The sales tax analysis keeps its connection open so
' that temporary tables created on it can be filled by the procedure and read back afterwards.
Imports GrapeCity.ActiveReports
Imports System.Drawing
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.File
Imports GALTEVIO.Utility
Imports System.Data.SqlClient
Imports System.Math
Imports GrapeCity.ActiveReports.Export.Pdf
Imports GrapeCity.ActiveReports.Graphing
Imports GrapeCity.ActiveReports.Chart
Imports GALTEVIO.Reports.Framework 
Imports com.TheSilentGroup.Fluorine
Namespace Reports.StandardReports
#Region " A/R Pending Invoices "
''' <summary>
''' Pending-invoice journal whose criteria block is built as plain text and placed directly in
''' txtConditions instead of going through addCondition.
''' </summary>
Public Class ARPNSalesJournal
	Inherits StandardReportBase
	Private rs As GALTEVIO.Framework.DAL = d

	Public Overrides Function run(ByVal request As ASObject) As ASObject
		' A failed initReport returns the response at once, before a layout exists or an end time
		' is recorded.
		If Not initReport(request) Then Return response
		reportName = "rptPNSalesJournal"
		rpt = New rptPNSalesJournal
		Dim dbSesh As New GALTEVIO.Framework.DBSession
		Dim sCriteria As String
		Dim iGroupBy As Integer
		Dim iExportType As Integer

		dbSesh.Load("user", userKey, False)
		sCriteria = ""
		' Blank options fall back to defaults. GroupBy becomes 0, which means ungrouped, and
		' ExportType becomes 2, so an unspecified export gets the narrowed layout below.
		iGroupBy = OverrideBlank(parms("GroupBy"), 0, "")
		iExportType = OverrideBlank(parms("ExportType"), 2, "")

		If iExportType = 2 Then
			rpt.txtParentClient.Visible = False ' hide columns on CSV exports so they line up properly
			rpt.lblParentClient.Visible = False
			' Hiding the parent client column and its label leaves a print width of 13.25 for the
			' remaining columns.
			rpt.PrintWidth = 13.25
		End If

		' Group header and footer show only for a positive GroupBy. The matching sort below then
		' puts ClientFullName first, so each client's invoices stay together.
		If iGroupBy <= 0 Then
			rpt.GroupHeader1.Visible = False
			rpt.GroupFooter1.Visible = False
		End If

		If OverrideBlank(parms("ClientID"), "").Length > 0 Then
			' The client label comes from LangS, so it follows the loaded user's wording.
			sCriteria &= dbSesh.LangS("Client") + " ID: " & parms("ClientID") & vbNewLine
		End If
		If OverrideBlank(parms("ClassKey"), 0, "") > 0 Then
			sCriteria &= "Class: " & GetClassName(parms("ClassKey")) & vbNewLine
		End If
		' DateTime.Parse throws a FormatException on text it cannot read, so StartDate and EndDate
		' must both be valid dates before the query runs.
		sCriteria &= DateTime.Parse(parms("StartDate")).ToShortDateString + " to " + DateTime.Parse(parms("EndDate")).ToShortDateString & vbNewLine

		' Earlier parameters are cleared so only these five reach the procedure.
		rs.RemoveParameters(False)
		rs.AddParameter("@CompanyKey", dbSesh.CompanyKey, 0, 0)
		rs.AddParameter("@StartDate", parms("StartDate"), 0, 0)
		rs.AddParameter("@EndDate", parms("EndDate"), 0, 0)
		rs.AddParameter("@ClientKey", DBValue(parms("ClientKey"), 0), 0, 0)
		rs.AddParameter("@ClassKey", DBValue(parms("ClassKey"), 0), 0, 0)
		dv = rs.ExecuteDataView("spRptPNInvoiceSummary")
		If rs.Populated Then
			' For example, a scheduled run with key 12 that returns 5001 rows appends this error,
			' and errorsExist then skips runReport. An on-demand run has a null key, which becomes
			' 0, so it has no row cap.
			If OverrideNull(calendarReportKey, 0) > 0 And dv.Count > 5000 Then
				appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row", "", "")
			Else

				' Sorting by client before invoice number makes group breaks fall on client
				' changes, with invoices in number order inside each group.
				If iGroupBy > 0 Then
					dv.Sort = "ClientFullName, InvoiceNumber"
				Else
					dv.Sort = "InvoiceNumber"
				End If

				With rpt
					.txtConditions.Text = sCriteria
					.txtDatePrinted.Text = FormatDate(Now, culture, 0)
					.DataSource = dv
				End With

			End If
		Else
			appendError("No Data Found", "row", "", "")
		End If

		' runReport happens only when no error was appended. setEndTime runs either way.
		If Not errorsExist Then runReport()
		setEndTime()
		Return response
	End Function


End Class
#End Region
#Region " A/R Sales Journal "
''' <summary>
''' Sales journal sorted by invoice date, with its filters described through addCondition.
''' </summary>
Public Class ARSalesJournal
	Inherits StandardReportBase
	Private rs As GALTEVIO.Framework.DAL = d

	Public Overrides Function run(ByVal request As ASObject) As ASObject
		' Each S_ entry carries a stringKey and its translated texts. The numbers in the
		' addCondition strings below (35008 to 35013) match these keys.
		loadLanguage("{'S_35012':{'text':'No Company Specified','DE':'Kein Unternehmen angegeben','stringKey':35012,'ES':'Ninguna empresa especificada','FR':'Aucune société spécifiée'},'S_35013':{'text':'Company: ','DE':'Unternehmen: ','stringKey':35013,'ES':'Empresa: ','FR':'Société: '},'S_35010':{'text':'Income Accounts Only','DE':'Nur Einkommenskonten','stringKey':35010,'ES':'Solo cuentas de ingresos','FR':'Comptes de revenu seulement'},'S_35011':{'text':'All Companies','DE':'Alle Unternehmen','stringKey':35011,'ES':'Todas las empresas','FR':'Toutes les entreprises'},'S_35008':{'text':'From ','DE':'Von ','stringKey':35008,'ES':'De ','FR':'De '},'S_35009':{'text':'Customer: ','DE':'Kunde: ','stringKey':35009,'ES':'Cliente: ','FR':'Client: '}}")
		If Not initReport(request) Then Return response
		reportName = "ARSalesJournal"
		rpt = New rptARSalesJournal
		Dim dbSesh As New GALTEVIO.Framework.DBSession

		dbSesh.Load("user", userKey, False)

		' A blank GLCompanyKey becomes -1, which is reported below as all companies. A value of 0
		' is reported as no company specified, and for example 7 is reported as that company's
		' name.
		Dim lGLCompanyKey As Long = OverrideBlank(parms("GLCompanyKey"), -1, "")

		rs.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
		rs.AddParameter("@StartDate", SqlDbType.DateTime, DBValue(parms("StartDate")))
		rs.AddParameter("@EndDate", SqlDbType.DateTime, DBValue(parms("EndDate")))
		rs.AddParameter("@IncomeOnly", SqlDbType.TinyInt, OverrideBlank(parms("IncomeOnly"), 0, ""))
		rs.AddParameter("@GLCompanyKey", SqlDbType.Int, lGLCompanyKey)
		rs.AddParameter("@UserKey", SqlDbType.Int, userKey)
		dv = rs.ExecuteDataView("spRptARSalesJournal")
		If rs.Populated Then
			If OverrideNull(calendarReportKey, 0) > 0 And dv.Count > 5000 Then
				appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row", "", "")
			Else
				' The number between the first pipes matches a loaded stringKey, followed by the
				' English text and then any filled-in value such as the date range.
				addCondition("|35008|From |" + FormatDate(parms("StartDate"), culture, 0) + " to " + FormatDate(parms("EndDate"), culture, 0), 100)
				If OverrideBlank(parms("ClientKey"), 0, "") > 0 Then
					addCondition("|35009|Customer: |" + GetCompanyName(parms("ClientKey")), 100)
					' ClientKey is not sent to the procedure, so the client filter is applied to
					' the returned view through RowFilter.
					dv.RowFilter = "ClientKey = " & parms("ClientKey") & vbNewLine
				End If
				If OverrideBlank(parms("IncomeOnly"), 0, "") = 1 Then
					addCondition("|35010|Income Accounts Only|", 100)
				End If
				' The GL company line appears only when the user's session has UseGLCompanies set.
				If dbSesh.UseGLCompanies Then
					If lGLCompanyKey = -1 Then
						addCondition("|35011|All Companies|", 100)
					ElseIf lGLCompanyKey = 0 Then
						addCondition("|35012|No Company Specified|", 100)
					Else
						addCondition("|35013|Company: |" + GetGLCompanyName(lGLCompanyKey), 100)
					End If
				End If
				dv.Sort = "InvoiceDate, CustomerID, Type, TranKey"
				With rpt
					' The layout receives the same keys, dates and income flag used for the query,
					' with a null ClientKey passed as 0.
					.mlCompanyKey = companyKey
					.mlGLCompanyKey = lGLCompanyKey
					.mlUserKey = userKey
					.mlClientKey = OverrideNull(parms("ClientKey"), 0)
					.dteStartDate = parms("StartDate")
					.dteEndDate = parms("EndDate")
					.miIncomeOnly = OverrideBlank(parms("IncomeOnly"), 0, "")
					.conditions = conditions
					.DataSource = dv
				End With
			End If
		Else
			appendError("No Data Found", "row", "", "")
		End If
		If Not errorsExist Then runReport()
		setEndTime()
		Return response
	End Function


End Class
#End Region
#Region " A/R Sales Tax Analysis "
''' <summary>
''' Sales tax analysis whose detail rows come from the procedure's result, and whose per-tax and
''' overall totals come from temporary tables on the same connection.
''' </summary>
Public Class ARSalesTaxAnalysis
	Inherits StandardReportBase
	Private rs As GALTEVIO.Framework.DAL = d
	Private f As New GALTEVIO.Framework.Functions

	Public Overrides Function run(ByVal request As ASObject) As ASObject
		loadLanguage("{'S_35020':{'text':'Show Collected Taxes','DE':'Gesammelte Steuern anzeigen','stringKey':35020,'ES':'Mostrar impuestos recaudados','FR':'Afficher les taxes collectées'},'S_35021':{'text':'Show Paid Taxes','DE':'Bezahlte Steuern anzeigen','stringKey':35021,'ES':'Mostrar impuestos pagados','FR':'Afficher les impôts payés'},'S_35024':{'text':'Show Tax Applied Lines Only','DE':'Nur Steuer-angewendete Positionen anzeigen','stringKey':35024,'ES':'Mostrar solo líneas aplicadas de impuestos','FR':'Afficher les lignes appliquées d’impôt seulement'},'S_35016':{'text':'Company Is Blank ','DE':'Unternehmen ist leer ','stringKey':35016,'ES':'La empresa está en blanco ','FR':'Société est vide '},'S_35017':{'text':'Company: ','DE':'Unternehmen: ','stringKey':35017,'ES':'Empresa: ','FR':'Société: '},'S_35014':{'text':'From ','DE':'Von ','stringKey':35014,'ES':'De ','FR':'De '},'S_35015':{'text':'Sales Tax ID: ','DE':'Umsatzsteuer-ID: ','stringKey':35015,'ES':'Identificación fiscal de ventas: ','FR':'ID de taxe de vente: '},'S_35018':{'text':'Currency = ','DE':'Währung = ','stringKey':35018,'ES':'Moneda ? ','FR':'Monnaie '},'S_35019':{'text':'Home Currency','DE':'Home Währung','stringKey':35019,'ES':'Moneda local','FR':'Monnaie d’accueil'},'S_35022':{'text':'Paid Invoices Only','DE':'Nur bezahlte Rechnungen','stringKey':35022,'ES':'Solo facturas pagadas','FR':'Factures payées uniquement'},'S_35023':{'text':'All Invoices (Paid/Unpaid) ','DE':'Alle Rechnungen (bezahlt/unbezahlt) ','stringKey':35023,'ES':'Todas las facturas (pagadas/no pagadas) ','FR':'Toutes les factures (payées/impayées) '}}")
		If Not initReport(request) Then Return response
		Dim iMultiCurrency As Integer = OverrideBlank(parms("MultiCurrency"), 0, "")
		' A nonzero AvalaraEnabled preference allows the Sales Tax Name condition further down.
		Dim bUseAvalara As Long = OverrideBlank(f.GetPreference(companyKey, "AvalaraEnabled"), 0, "")
		reportName = "ARSalesTaxAnalysis"
		rpt = New rptSalesTaxAnalysis
		' SQL Server # temporary tables last only for the session that created them. The creates,
		' the procedure and the later Selects therefore need this connection to stay open between
		' calls.
		rs.AutoCloseConnection = False

		'######## Temp Tables ############
		Dim sSql As String = "CREATE TABLE #taxes_summary( " & vbNewLine
		' Read back after the procedure as dvTaxSummary, one row per sales tax with collected,
		' paid, VAT and taxable amounts.
		sSql &= "SalesTaxKey INT NULL"
		sSql &= ",SalesTaxID VARCHAR(100) NULL, SalesTaxName VARCHAR(100) NULL, SalesTaxFullName VARCHAR(100) NULL " & vbNewLine
		sSql &= ",TaxCollected MONEY NULL, TaxPaid MONEY NULL, VAT MONEY NULL " & vbNewLine
		sSql &= ",SalesTaxableAmount MONEY NULL,PurchaseTaxableAmount MONEY NULL, InvoiceTotalAmount MONEY NULL " & vbNewLine
		sSql &= ") "
		rs.RemoveParameters(False)
		rs.ExecNonQuery(CommandType.Text, sSql, True)

		' Read back as dvSummary, with rows named by TotalName that carry collected, paid and net
		' amounts.
		sSql = "CREATE TABLE #summary( " & vbNewLine
		sSql &= "TotalName varchar(30) null " & vbNewLine
		sSql &= ",Collected money null " & vbNewLine
		sSql &= ",Paid money null " & vbNewLine
		sSql &= ",Net money null " & vbNewLine
		sSql &= ") "
		rs.RemoveParameters(False)
		rs.ExecNonQuery(CommandType.Text, sSql, True)

		sSql = "CREATE TABLE #details (InvoiceKey int null" & vbNewLine
		sSql &= ",Source varchar(25) null" & vbNewLine
		sSql &= ",Amount money null" & vbNewLine
		sSql &= ")"
		rs.RemoveParameters(False)
		rs.RemoveParameters(False)
		rs.ExecNonQuery(CommandType.Text, sSql, True)

		rs.RemoveParameters(False)
		rs.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
		rs.AddParameter("@SalesTaxKey", SqlDbType.Int, parms("SalesTaxKey"))
		rs.AddParameter("@StartDate", SqlDbType.DateTime, DBValue(parms("StartDate")))
		rs.AddParameter("@EndDate", SqlDbType.DateTime, DBValue(parms("EndDate")))
		rs.AddParameter("@ShowCollected", SqlDbType.TinyInt, DBValue(parms("ShowCollected")))
		rs.AddParameter("@ShowPaid", SqlDbType.TinyInt, DBValue(parms("ShowPaid")))
		rs.AddParameter("@PaidInvoicesOnly", SqlDbType.TinyInt, DBValue(parms("PaidInvoicesOnly")))
		rs.AddParameter("@ShowTaxAppliedLinesOnly", SqlDbType.TinyInt, DBValue(parms("ShowTaxAppliedLinesOnly")))
		' SalesTaxKey and GLCompanyKey are passed as received, while the date and flag values go
		' through DBValue.
		rs.AddParameter("@GLCompanyKey", SqlDbType.Int, parms("GLCompanyKey"))
		rs.AddParameter("@PostedTransactionsOnly", SqlDbType.TinyInt, DBValue(parms("PostedTransactionsOnly")))
		rs.AddParameter("@SalesTaxName", SqlDbType.VarChar, 50, DBValue(parms("SalesTaxName")), 0, 0)
		rs.AddParameter("@UserKey", SqlDbType.Int, userKey)
		rs.AddParameter("@CurrencyID", SqlDbType.VarChar, 6, DBValue(parms("CurrencyID")), 0, 0)
		dv = rs.ExecuteDataView("spRptSalesTaxAnalysis")
		If rs.Populated Then
			If OverrideNull(calendarReportKey, 0) > 0 And dv.Count > 5000 Then
				appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row", "", "")
			Else
				addCondition("|35014|From |" + FormatDate(parms("StartDate"), culture, 0) + " to " + FormatDate(parms("EndDate"), culture, 0), 100)
				If OverrideBlank(parms("SalesTaxKey"), 0, "") > 0 Then addCondition("|35015|Sales Tax ID: |" + GetSalesTaxName(parms("SalesTaxKey")), 100)
				' Company lines appear only when the UseGLCompany preference is nonzero. A blank
				' or 0 key shows "Company Is Blank", a positive key names the company, and a
				' negative key adds nothing.
				If OverrideBlank(permissions.Pref.Item("UseGLCompany"), 0, "") <> 0 Then
					If OverrideBlank(parms("GLCompanyKey"), 0, "") = 0 Then
						addCondition("|35016|Company Is Blank |", 100)
					End If
					If OverrideBlank(parms("GLCompanyKey"), 0, "") > 0 Then 'Don't display statement below all companies or specific companies can be quite large
						addCondition("|35017|Company: |" + GetGLCompanyName(parms("GLCompanyKey")), 100)
					End If
				End If
				' With multicurrency on, a blank CurrencyID is described as home currency.
				If iMultiCurrency = 1 Then
					If OverrideBlank(parms("CurrencyID"), "").Length > 0 Then
						addCondition("|35018|Currency = |" + OverrideBlank(parms("CurrencyID"), ""), 100)
					Else
						addCondition("|35019|Home Currency|", 100)
					End If
				End If
				If OverrideBlank(parms("ShowCollected"), 0, "") = 1 Then
					addCondition("|35020|Show Collected Taxes|", 100)
				End If
				If OverrideBlank(parms("ShowPaid"), 0, "") = 1 Then
					addCondition("|35021|Show Paid Taxes|", 100)
				End If
				' This condition always adds exactly one of the two invoice-scope lines.
				If OverrideBlank(parms("PaidInvoicesOnly"), 0, "") = 1 Then
					addCondition("|35022|Paid Invoices Only|", 100)
				Else
					addCondition("|35023|All Invoices (Paid/Unpaid) |", 100)
				End If
				If OverrideBlank(parms("ShowTaxAppliedLinesOnly"), 0, "") = 1 Then
					addCondition("|35024|Show Tax Applied Lines Only|", 100)
				End If
				If OverrideBlank(parms("PostedTransactionsOnly"), 0, "") = 1 Then
					' Key 0 marks conditions that have no entry in the loaded language set.
					addCondition("|0|Posted Transactions Only|", 100)
				End If
				' The name condition needs both a nonzero Avalara preference and a nonblank
				' SalesTaxName.
				If bUseAvalara And OverrideBlank(parms("SalesTaxName"), "") <> "" Then
					addCondition("|0|Sales Tax Name Contains " + OverrideBlank(parms("SalesTaxName"), ""), 100)
				End If

				' Both temporary tables are read while the connection is still open, and only then
				' is AutoCloseConnection restored.
				sSql = "Select * from #taxes_summary"
				rs.RemoveParameters(False)
				Dim dvTaxSummary As DataView = rs.ExecuteDataView(CommandType.Text, sSql)

				sSql = "Select * from #summary"
				rs.RemoveParameters(False)
				Dim dvSummary As DataView = rs.ExecuteDataView(CommandType.Text, sSql)
				rs.AutoCloseConnection = True
				With rpt
					.AutoNbrVisible = hasCustomization("selnorex")
					.iShowCollected = OverrideBlank(parms("ShowCollected"), 0, "")
					.iShowPaid = OverrideBlank(parms("ShowPaid"), 0, "")
					.iPaidOnly = OverrideBlank(parms("PaidInvoicesOnly"), 0, "")
					.conditions = conditions
					.DataSource = dv
					.dvTaxSummary = dvTaxSummary
					.dvSummary = dvSummary
					' UniqueAutoInOwnColumn is true only for the "selnorex" customization combined
					' with exportType 4. For example, "selnorex" with exportType 2 leaves it
					' false.
					If hasCustomization("selnorex") And OverrideBlank(parms("exportType"), 0, "") = 4 Then
						.UniqueAutoInOwnColumn = True
					Else
						.UniqueAutoInOwnColumn = False
					End If
					Dim oSession As New GALTEVIO.Framework.DBSession
					oSession.Load("user", userKey, False)
					' The client caption comes from LangS for the requesting user, loaded through
					' its own session.
					.clientText = oSession.LangS("Client")
				End With
			End If
		Else
			appendError("No Data Found", "row", "", "")
		End If
		' Any error appended above, including the row limit, skips runReport, while setEndTime and
		' the response still follow.
		If Not errorsExist Then runReport()
		setEndTime()
		Return response
	End Function
End Class
#End Region
End Namespace
