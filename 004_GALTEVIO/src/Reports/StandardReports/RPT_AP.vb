' Two AP report classes follow the same sequence: load localized condition labels, initialize the
' report, build a SQL query from request parameters, run it into a data view and bind that view to
' a report object. Each filter appends an " and ..." clause to the query and records a header
' condition; the number between the first pipes of each condition matches a stringKey in the JSON
' passed to loadLanguage. Results, conditions, errors and the response live in base class members
' (parms, dv, rpt, conditions, response), so the order of calls inside run matters.
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports

''' <summary>
''' Lists voucher detail rows from vVoucherDetail for one company, filtered by vendor, status,
''' office, GL company, approver, payment, dates, open amount, client billing and currency.
''' </summary>
Public Class APVendorInvoiceDetail
	Inherits StandardReportBase
	''' <summary>
	''' The populated flag of this data access object is read after the query to tell an empty
	''' result from a filled one.
	''' </summary>
	Private Database As GALTEVIO.Framework.DAL = d
	
	''' <summary>
	''' Returns the base response, which carries any errors added here and, when none exist, the
	''' output of runReport.
	''' </summary>
	Public Overrides Function run(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
		' The keys 34940 to 34955 in this JSON are the ones cited by the addCondition calls below.
		MyBase.loadLanguage("{'S_34949':{'text':'Only Paid Invoices','DE':'Nur bezahlte Rechnungen','stringKey':34949,'ES':'Solo facturas pagadas','FR':'Seules les factures payées'},'S_34948':{'text':'Approver: ','DE':'Genehmiger: ','stringKey':34948,'ES':'Aprobador: ','FR':'Approbateur: '},'S_34953':{'text':'Only Invoices Billed to Client','DE':'Nur Rechnungen, die dem Kunden in Rechnung gestellt werden','stringKey':34953,'ES':'Solo facturas facturadas al cliente','FR':'Seules les factures facturées au client'},'S_34952':{'text':'Open Invoices Only','DE':'Nur Rechnungen öffnen','stringKey':34952,'ES':'Abrir solo facturas','FR':'Factures ouvertes uniquement'},'S_34951':{'text':'Invoice Date <= ','DE':'Rechnungsdatum ','stringKey':34951,'ES':'Fecha de la factura <- ','FR':'Date de la facture '},'S_34950':{'text':'Invoice Date >= ','DE':'Rechnungsdatum >= ','stringKey':34950,'ES':'Fecha de la factura >- ','FR':'Date de la facture '},'S_34955':{'text':'Home Currency','DE':'Home Währung','stringKey':34955,'ES':'Moneda local','FR':'Monnaie d’accueil'},'S_34954':{'text':'Currency = ','DE':'Währung = ','stringKey':34954,'ES':'Moneda ? ','FR':'Monnaie '},'S_34943':{'text':'Status: Rejected','DE':'Status: Abgelehnt','stringKey':34943,'ES':'Estado: Rechazado','FR':'Statut: Rejeté'},'S_34942':{'text':'Status: Sent for Approval','DE':'Status: Zur Genehmigung gesendet','stringKey':34942,'ES':'Estado: Enviado para aprobación','FR':'Statut: Envoyé pour approbation'},'S_34941':{'text':'Status: Not Sent For Approval','DE':'Status: Nicht zur Genehmigung gesendet','stringKey':34941,'ES':'Estado: No enviado para aprobación','FR':'Statut: Non envoyé pour approbation'},'S_34940':{'text':'Vendor: ','DE':'Anbieter: ','stringKey':34940,'ES':'Proveedor: ','FR':'Fournisseur: '},'S_34947':{'text':'Company: ','DE':'Unternehmen: ','stringKey':34947,'ES':'Empresa: ','FR':'Société: '},'S_34946':{'text':'Office Name: ','DE':'Name des Büros: ','stringKey':34946,'ES':'Nombre de la oficina: ','FR':'Nom du bureau: '},'S_34945':{'text':'Status: Posted','DE':'Status: Gepostet','stringKey':34945,'ES':'Estado: Registrado','FR':'Statut: Publié'},'S_34944':{'text':'Status: Approved, Not Posted','DE':'Status: Genehmigt, nicht gepostet','stringKey':34944,'ES':'Estatus: Aprobado, No Publicado','FR':'Statut: Approuvé, non affiché'}}")
		
		' When initialization fails, the response is returned before any report, query or end time
		' is set.
		If Not MyBase.initReport(request, False, False) Then Return MyBase.response
		' The session is loaded for the current user and is used only for the customization check
		' that sets AutoNbrVisible.
		Dim myDBSession As New DBSession
		reportName = "APVendorInvoiceDetail"
		rpt = New rptVoucher()
		
		'parms
		Dim ch As Boolean = restrictToGLCompany()
		Dim bMultiCurrency As Boolean = False
		' Only a value of 1 turns the currency filter on; blank becomes 0 and leaves it off.
		If OverrideBlank(parms("MultiCurrency"), 0, "") = 1 Then bMultiCurrency = True
		' A blank CurrencyID stays an empty string, which later selects home currency rows.
		Dim sCurrencyID As String = OverrideBlank(parms("CurrencyID"), "")
		myDBSession.Load("user", userKey, False)
		' Every later filter begins with a space and "and", so the clauses join directly onto this
		' company-scoped base.
		Dim sQuery As String="Select * from vVoucherDetail Where CompanyKey = " & companyKey
		' OverrideBlank with 0 turns a missing or blank key into 0, so the vendor filter and its
		' condition are skipped.
		If OverrideBlank(parms("VendorKey"), 0, "") > 0 Then
			sQuery &= " and VendorKey = " & OverrideBlank(parms("VendorKey"), 0, "")
			addCondition("|34940|Vendor: |" & Helper.GetCompanyName(parms("VendorKey")), 100)
		End If
		If OverrideBlank(parms("Status"), 0, "") > 0 Then
			' Statuses 1 to 3 test Status alone; 4 also requires Posted = 0, so posted approved
			' vouchers drop out; 5 tests only Posted = 1. Any other positive value adds no clause
			' and no condition.
			Select Case parms("Status")
				Case 1
					sQuery &= " and Status = 1"
					addCondition("|34941|Status: Not Sent For Approval|", 100)
				Case 2
					sQuery &= " and Status = 2"
					addCondition("|34942|Status: Sent for Approval|", 100)
				Case 3
					sQuery &= " and Status = 3"
					addCondition("|34943|Status: Rejected|", 100)
				Case 4
					sQuery &= " and Status = 4 and Posted = 0"
					addCondition("|34944|Status: Approved, Not Posted|", 100)
				Case 5
					sQuery &= " and Posted = 1"
					addCondition("|34945|Status: Posted|", 100)
			End Select
		End If
		If OverrideBlank(parms("OfficeKey"), 0, "")  > 0 Then
			sQuery &= " and OfficeKey = " & OverrideBlank(parms("OfficeKey"), 0, "")
			addCondition("|34946|Office Name: |" & Helper.GetOfficeName(parms("OfficeKey")), 100)
		End If
		If OverrideBlank(parms("GLCompanyKey"), 0, "") > 0 Then
			sQuery &= " and GLCompanyKey = " & OverrideBlank(parms("GLCompanyKey"), 0, "")
			addCondition("|34947|Company: |" & Helper.GetGLCompanyName(parms("GLCompanyKey")), 100)
		End If
		' With GL company restriction on, rows are limited to GL companies listed for this user in
		' tUserGLCompanyAccess, in addition to any single GLCompanyKey chosen above.
		If ch Then sQuery &= " and GLCompanyKey in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ") "
		If OverrideBlank(parms("Approver"), 0, "") > 0 Then
			sQuery &= " and ApprovedByKey = " & OverrideBlank(parms("Approver"), 0, "")
			addCondition("|34948|Approver: |" & Helper.GetUserName(parms("Approver")), 100)
		End If
		
		'check paid by client parameter
		If OverrideBlank(parms("PaidByClient"), 0, "") > 0 Then
			' Keeps only vouchers that have a client paid date.
			sQuery &= " and DatePaidByClient is not null"
			addCondition("|34949|Only Paid Invoices|", 100)
		End If
		
		If ValueExists(parms("StartDate")) Then
			' Both date bounds are inclusive and quoted as SQL strings; the condition shows the
			' date formatted for the user's culture.
			sQuery &= " and InvoiceDate >= '" & SQLEscape(parms("StartDate")) & "'"
			addCondition("|34950|Invoice Date >= |" & FormatDate(parms("StartDate"), culture, DateType.DateOnly), 100)
		End If
		
		If ValueExists(parms("EndDate")) Then
			sQuery &= " and InvoiceDate <= '" & SQLEscape(parms("EndDate")) & "'"
			addCondition("|34951|Invoice Date <= |" & FormatDate(parms("EndDate"), culture, DateType.DateOnly), 100)
		End If

		' Unlike the other flags, OpenOnly is compared as the trimmed string "1", and keeps rows
		' with a nonzero open amount, negative or positive.
		If Trim(parms("OpenOnly")) = "1" Then
			sQuery &= " and OpenAmount <> 0"
			addCondition("|34952|Open Invoices Only|", 100)
		End If		
	
		If OverrideBlank(parms("BilledToClient"), 0, "") > 0 Then
			'restrict to vouchers billed to client
			addCondition("|34953|Only Invoices Billed to Client|", 100)
			' The subquery selects this company's vouchers with status 4 that have at least one
			' detail line linked to an invoice line.
			sQuery &= " AND VoucherKey IN"
			sQuery &= "   (SELECT v.VoucherKey"
			sQuery &= "   FROM tVoucher v (nolock)"
			sQuery &= "   INNER JOIN tVoucherDetail vd (nolock) ON v.VoucherKey = vd.VoucherKey"
			sQuery &= "   WHERE v.CompanyKey = " & companyKey
			sQuery &= "   AND v.Status = 4"
			sQuery &= "   AND vd.InvoiceLineKey IS NOT NULL)"
		End If

		If (bMultiCurrency) Then
			' isnull maps a null CurrencyID to an empty string, so an empty sCurrencyID matches
			' home currency rows; "EUR" gives isnull(CurrencyID, '') = 'EUR'.
			sQuery &= " and isnull(CurrencyID, '') = '" & SQLEscape(sCurrencyID) & "' "
			If sCurrencyID.Length > 0 Then
				addCondition("|34954|Currency = |" & sCurrencyID, 100)
			Else
				addCondition("|34955|Home Currency|", 100)
			End If
		End If
		
		' Sorts by vendor and then invoice number.
		sQuery &= " Order By VendorID, InvoiceNumber"	
		dv = Database.ExecuteDataView(CommandType.Text, sQuery)

		If database.populated Then
			'Prevent prohibitively large reports from running on server
			If OverrideNull(calendarReportKey, 0) > 0 And dv.Count > 5000 Then
				' Scheduled runs (calendarReportKey above 0) that return more than 5000 rows get
				' an error instead of a data source; interactive runs have no row limit.
				MyBase.appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row", "", "")
			Else
				' AutoNbrVisible follows a customization flag read from the user's session.
				rpt.AutoNbrVisible = myDBSession.HasCustomization("spark44")
				rpt.conditions = conditions
				rpt.DataSource = dv	
			End If
		Else
			' An empty result is reported as an error, which also stops runReport below.
			MyBase.appendError("No Data Found", "row", "", "")
		End If
		
		' runReport runs only when no error was added; setEndTime runs on every path past
		' initialization.
		If Not errorsExist Then runReport()
		setEndTime()
		Return response
    End Function
End Class



''' <summary>
''' Lists purchase order lines from vReport_PurchaseOrderListing, filtered by PO number or by vendor
''' and date range, plus overbilled, open, GL company and currency filters.
''' </summary>
Public Class APPurchaseOrderListing
	Inherits StandardReportBase
	Private Database As GALTEVIO.Framework.DAL = d
	
	Public Overrides Function run(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
		MyBase.loadLanguage("{'S_34933':{'text':'Vendor: ','DE':'Anbieter: ','stringKey':34933,'ES':'Proveedor: ','FR':'Fournisseur: '},'S_34932':{'text':'PO Number like: ','DE':'PO-Nummer wie: ','stringKey':34932,'ES':'Número de pedido como: ','FR':'Numéro PO comme: '},'S_34937':{'text':'Only Open Orders','DE':'Nur offene Aufträge','stringKey':34937,'ES':'Sólo órdenes abiertas','FR':'Seules les commandes ouvertes'},'S_34936':{'text':'Overbilled Lines Only','DE':'Nur überrechnungte Linien','stringKey':34936,'ES':'Solo líneas sobrefacturadas','FR':'Lignes surfacturées seulement'},'S_34935':{'text':'PO Date <= ','DE':'PO-Datum ','stringKey':34935,'ES':'Fecha de pedido de compra <- ','FR':'Po Date '},'S_34934':{'text':'PO Date >= ','DE':'PO-Datum >= ','stringKey':34934,'ES':'Fecha del pedido de compra >- ','FR':'Date PO '},'S_34939':{'text':'Home Currency','DE':'Home Währung','stringKey':34939,'ES':'Moneda local','FR':'Monnaie d’accueil'},'S_34938':{'text':'Currency = ','DE':'Währung = ','stringKey':34938,'ES':'Moneda ? ','FR':'Monnaie '}}")
		
		' A failed initialization returns early, as in the voucher report.
		If Not MyBase.initReport(request, False, False) Then Return MyBase.response
		reportName = "APPurchaseOrderListing"
		rpt = New rptPOList()

		Dim ch As Boolean = restrictToGLCompany()
		Dim bMultiCurrency As Boolean = False
		If OverrideBlank(parms("MultiCurrency"), 0, "") = 1 Then bMultiCurrency = True
		Dim sCurrencyID As String = OverrideBlank(parms("CurrencyID"), "")

		'Build query
		Dim sQuery As String="Select * from vReport_PurchaseOrderListing Where CompanyKey = " & companyKey
		' A PO number search is a case-insensitive substring match (UPPER on both sides, wrapped
		' in %); when one is given, the vendor and date filters in the Else branch are ignored.
		If OverrideBlank(parms("PurchaseOrderNumber"), "") <> "" Then
			sQuery &= " and UPPER(PurchaseOrderNumber) like ('%" & SQLEscape(parms("PurchaseOrderNumber").ToString.ToUpper) & "%') "
			addCondition("|34932|PO Number like: |" & parms("PurchaseOrderNumber"), 100)
		Else
			If OverrideBlank(parms("VendorKey"), 0, "") > 0 Then
				sQuery &= " and VendorKey = " & OverrideBlank(parms("VendorKey"), 0, "")
				addCondition("|34933|Vendor: |" & Helper.GetCompanyName(parms("VendorKey")), 100)
			End If
			If ValueExists(parms("StartDate")) Then
				sQuery &= " and PODate >= '" & SQLEscape(parms("StartDate")) & "'"
				addCondition("|34934|PO Date >= |" & FormatDate(parms("StartDate"), culture, DateType.DateOnly), 100)
			End If
			If ValueExists(parms("EndDate")) Then
				sQuery &= " and PODate <= '" & SQLEscape(parms("EndDate")) & "'"
				addCondition("|34935|PO Date <= |" & FormatDate(parms("EndDate"), culture, DateType.DateOnly), 100)
			End If
		End If
		' Overbilled lines are those whose open amount has gone below zero.
		If OverrideBlank(parms("Overbilled"),0,"") = 1 Then
			sQuery &= " and OpenAmount < 0"
			addCondition("|34936|Overbilled Lines Only|", 100)
		End If
		' Open orders are rows with Closed = 0.
		If OverrideBlank(parms("OpenOnly"),0,"") = 1 Then
			sQuery &= " and Closed = 0"
			addCondition("|34937|Only Open Orders|", 100)
		End If
		' The user's GL company access limit applies whether or not a PO number was entered.
		If ch Then sQuery &= " and GLCompanyKey in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ") "				
		If (bMultiCurrency) Then
			' Null currencies compare as empty strings, so a blank CurrencyID selects home
			' currency rows.
			sQuery &= " and isnull(CurrencyID, '') = '" & SQLEscape(sCurrencyID) & "' "
			If sCurrencyID.Length > 0 Then
				addCondition("|34938|Currency = |" & sCurrencyID, 100)
			Else
				addCondition("|34939|Home Currency|", 100)
			End If
		End If
		' Sorts by vendor, then PO number, then line number within each order.
		sQuery &= "Order By VendorID, PurchaseOrderNumber, LineNumber"
		'Execute query
		dv = Database.ExecuteDataView(CommandType.Text, sQuery)
		
		' Same outcome handling as the voucher report: scheduled runs over 5000 rows and empty
		' results become errors.
		If database.populated Then
			'Prevent prohibitively large reports from running on server
			If OverrideNull(calendarReportKey, 0) > 0 And dv.Count > 5000 Then
				MyBase.appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row", "", "")
			Else
				rpt.conditions = conditions	
				rpt.DataSource = dv	
			End If
		Else
			MyBase.appendError("No Data Found", "row", "", "")
		End If
		
		' The report is rendered only when no error was recorded during building or checking.
		If Not errorsExist Then runReport()
		setEndTime()
		Return response
    End Function
End Class

End Namespace
