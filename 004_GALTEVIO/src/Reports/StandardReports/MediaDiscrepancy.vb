' Builds the media discrepancy report from the request parameters. It checks the invoice number
' and the grouping choices, then sets up to three group levels on one of two report layouts. It
' runs spRptMediaDiscrepancy with the filters and records a condition line for each active filter.
' It then loads the order detail keys into a session temp table, taken from either the detail rows
' or, when details are hidden, from spRptMediaDiscrepancyLines. It calls
' spRptMediaDiscrepancyInvoices on that same open connection and passes every data view and
' setting to the report before running it.
Namespace Reports.StandardReports
''' <summary>
''' Media Discrepancy Report
''' </summary>
Public Class MediaDiscrepancy
	Inherits Framework.StandardReportBase

	''' <summary>
	''' Becomes True only in run, when exportType is 4, and is copied to the report unchanged.
	''' </summary>
	Private notToWrap As Boolean = False
	Public Overrides Function run(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

		' Loads the label table keyed by string numbers; these are the same numbers embedded as
		' the first field of each addCondition text below, such as the 35244 in the insertion
		' order condition.
		loadLanguage("{'S_35248':{'text':'Over/Under Net Only','DE':'Nur Über-/Unternetz','stringKey':35248,'ES':'Solo sobre/bajo red','FR':'Over/Under Net Only'},'S_35249':{'text':'Over/Under Gross Only','DE':'Over/Under Nur Brutto','stringKey':35249,'ES':'Más/menos de bruto solamente','FR':'Plus/Sous Gross Seulement'},'S_35244':{'text':'Insertion Orders Included ','DE':'Einfügeaufträge enthalten ','stringKey':35244,'ES':'Pedidos de inserción incluidos ','FR':'Ordres d’insertion inclus '},'S_35245':{'text':'Broadcast Orders Included Start Date ','DE':'Sendeaufträge enthalten Startdatum ','stringKey':35245,'ES':'Ordenes de transmisión incluidafecha de inicio ','FR':'Ordres de diffusion Inclus Date de début '},'S_35246':{'text':'Purchase Orders Included ','DE':'Bestellungen enthalten ','stringKey':35246,'ES':'Pedidos de compra incluidos ','FR':'Ordres d’achat inclus '},'S_35247':{'text':'Show Closed Orders','DE':'Geschlossene Aufträge anzeigen','stringKey':35247,'ES':'Mostrar pedidos cerrados','FR':'Afficher les commandes fermées'},'S_35250':{'text':'Exclude Commission Only','DE':'Nur Kommission ausschließen','stringKey':35250,'ES':'Excluir solo la Comisión','FR':'Exclure la Commission uniquement'},'S_35251':{'text':'Vendor: ','DE':'Anbieter: ','stringKey':35251,'ES':'Proveedor: ','FR':'Fournisseur: '},'S_35252':{'text':'Publication: ','DE':'Veröffentlichung: ','stringKey':35252,'ES':'Publicación: ','FR':'Publication: '},'S_35253':{'text':'Station: ','DE':'Station: ','stringKey':35253,'ES':'Estación: ','FR':'Station: '},'S_35254':{'text':'Media Market: ','DE':'Medienmarkt: ','stringKey':35254,'ES':'Mercado de medios: ','FR':'Marché des médias : '},'S_35255':{'text':'Hide Details','DE':'Details ausblenden','stringKey':35255,'ES':'Ocultar detalles','FR':'Masquer les détails'},'S_35256':{'text':'Rollup by Order','DE':'Rollup nach Bestellung','stringKey':35256,'ES':'Rollup por pedido','FR':'Rollup par ordre'},'S_35257':{'text':'Invoice Number: ','DE':'Rechnungsnummer: ','stringKey':35257,'ES':'Número de factura: ','FR':'Numéro de facture: '}}")
		' When initialisation fails, the method returns before any report object exists, so
		' nothing below may assume rpt is set on that path.
		If Not initReport(request, False, False) Then Return response
		reportName = "MediaDetails"
		' A blank or 0 value picks the standard layout and any other value picks the universal
		' one, while later blocks only react to the exact value 1.
		If u.OverrideBlank(parms("CustomMediaDetails"), 0, "") = 0 Then
			rpt = New rptMediaDiscrpency
		Else
			rpt = New rptMediaDiscrpencyUniversal
		End If
		Dim sSortOrder As String = ""
		Dim sGroupBY1 As String
		Dim sGroupBY2 As String
		Dim sGroupBY3 As String


		Dim iGroupBy1 As Integer
		Dim iGroupBy2 As Integer
		Dim iGroupBy3 As Integer
		Dim dr As DataRow
		Dim drv As DataRowView

		Dim sMediaPlanName As String = ""

		Dim user As New GALTEVIO.Framework.DBSession
		user.Load("user", userKey, False)

		Dim dvInvoices As DataView = Nothing
		Dim dvLines As DataView = Nothing
		' A blank exportType counts as 2, so only an explicit 4 turns on the no-wrap setting.
		If u.OverrideBlank(parms("exportType"), 2, "") = 4 Then
			notToWrap = True
		End If

		' w-004787 - Resrict magic minuend following the network abbreviation in the invoice number.
		Dim invoicekey As Integer
		' invoicekey stays 0 when no invoice number is given. An unknown number only appends an
		' error, so the query still runs, but errorsExist later stops runReport.
		If u.OverrideBlank(parms("InvoiceNumber")).Length > 0 Then
			invoicekey = f.ValidInvoice(user.CompanyKey, parms("InvoiceNumber"), -1)
			If invoicekey = 0 Then
				appendError("The invoice number specified is not valid", "row", "", "")
			End If
		End If

		' Blank group levels become 0, meaning no grouping at that level.
		iGroupBy1 = u.OverrideBlank(parms("GroupBy1"), 0, "")
		iGroupBy2 = u.OverrideBlank(parms("GroupBy2"), 0, "")
		iGroupBy3 = u.OverrideBlank(parms("GroupBy3"), 0, "")

		' Duplicates are found by collecting nonzero codes; for 3, 0, 3 the second 3 is already in
		' the list and sets the flag, while any number of zeros passes.
		Dim GroupBYArray() As Integer = {iGroupBy1, iGroupBy2, iGroupBy3}
		Dim GroupBYCollection As New System.Collections.ArrayList
		Dim inGroupBys As Boolean = False
		For Each gb As Integer In GroupBYArray
			If gb > 0 Then
				If Not GroupBYCollection.Contains(gb) Then
					GroupBYCollection.Add(gb)
				Else
					inGroupBys = True
				End If
			End If
		Next
		If inGroupBys Then
			appendError("You can not have the same grouping at several levels", "row", "", "")
			' This return skips the query and setEndTime.
			Return response
		End If

		' Each active level indents its header 0.2 further and narrows it by a growing amount.
		' With all three active, the Left values are 0, 0.2 and 0.4 and the widths shrink by 0,
		' 0.25 and 0.5. When level 1 is empty, level 2 starts at Left 0.
		Dim iPosition As Decimal = 0
		Dim iWidth As Decimal = 0

		' The field name returned for the chosen code drives the group break, the header text box
		' and the sort, so all three stay in step.
		If Len(GroupByField(iGroupBy1)) > 0 Then
			sGroupBY1 = u.OverrideBlank(GroupByField(iGroupBy1), "")
			sSortOrder = GroupByField(iGroupBy1) & ", "
			rpt.GroupHeader1.DataField = GroupByField(iGroupBy1)
			rpt.txtHeader1.DataField = GroupByField(iGroupBy1)
			rpt.txtHeader1.Left = iPosition
			rpt.txtHeader1.Width = rpt.txtHeader1.Width - iWidth
			iPosition = iPosition + 0.2
			iWidth = iWidth + 0.25
		Else
			sGroupBY1 = ""
			' Unused levels have both header and footer hidden, so no empty bands print.
			rpt.GroupHeader1.Visible = False
			rpt.GroupFooter1.Visible = False
		End If
		If Len(GroupByField(iGroupBy2)) > 0 Then
			sGroupBY2 = u.OverrideBlank(GroupByField(iGroupBy2), "")
			sSortOrder = sSortOrder & GroupByField(iGroupBy2) & ", "
			rpt.GroupHeader2.DataField = GroupByField(iGroupBy2)
			rpt.txtHeader2.DataField = GroupByField(iGroupBy2)
			rpt.txtHeader2.Left = iPosition
			rpt.txtHeader2.Width = rpt.txtHeader2.Width - iWidth
			iPosition = iPosition + 0.2
			iWidth = iWidth + 0.25
		Else
			sGroupBY2 = ""
			rpt.GroupHeader2.Visible = False
			rpt.GroupFooter2.Visible = False
		End If
		If Len(GroupByField(iGroupBy3)) > 0 Then
			sGroupBY3 = u.OverrideBlank(GroupByField(iGroupBy3), "")
			sSortOrder = sSortOrder & GroupByField(iGroupBy3) & ", "
			rpt.GroupHeader3.DataField = GroupByField(iGroupBy3)
			rpt.txtHeader3.DataField = GroupByField(iGroupBy3)
			rpt.txtHeader3.Left = iPosition
			rpt.txtHeader3.Width = rpt.txtHeader3.Width - iWidth
			iPosition = iPosition + 0.2
			iWidth = iWidth + 0.25
		Else
			sGroupBY3 = ""
			rpt.GroupHeader3.Visible = False
			rpt.GroupFooter3.Visible = False
		End If

		' The order keys go after any group fields. For example, grouping on field X with rollup
		' gives "X,  PurchaseOrderNumber, FlightStartDate". Hide Details takes priority over
		' rollup.
		If u.OverrideBlank(parms("HideDetails"), 0, "") = 1 Then
			sSortOrder = sSortOrder & " PurchaseOrderNumber"
		Else
			If u.OverrideBlank(parms("RollupByOrder"), 0, "") = 1 Then
				sSortOrder = sSortOrder & " PurchaseOrderNumber, FlightStartDate"
			Else
				sSortOrder = sSortOrder & " PurchaseOrderNumber, LineNumber, AdjustmentNumber, FlightStartDate"
			End If
		End If
		' Order matters here: running the year-and-month swap first would leave
		' TransactionMonthNumeric in the text, and this line would then turn it into
		' TransactionMonthNumericNumeric.
		sSortOrder = u.Replace(sSortOrder, "TransactionMonth", "TransactionMonthNumeric")
		sSortOrder = u.Replace(sSortOrder, "TransactionYearAndMonth", "TransactionYearAndMonthNumeric,TransactionMonthNumeric")

		' Key filters default to 0 through DBValue and GLCompanyKey defaults to -1. These
		' parameters stay on d after the main query and are reused by the lines query further
		' down.
		d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
		d.AddParameter("@ClientKey", SqlDbType.Int, u.DBValue(parms("ClientKey"), 0))
		d.AddParameter("@ParentClientKey", u.DBValue(parms("ParentClientKey"), 0), 0S, 0S)
		d.AddParameter("@MediaEstimateKey", SqlDbType.Int, u.DBValue(parms("MediaEstimateKey"), 0))
		d.AddParameter("@ProjectKey", SqlDbType.Int, u.DBValue(parms("ProjectKey"), 0))
		d.AddParameter("@IO", SqlDbType.TinyInt, 16, u.OverrideBlank(parms("IO"), 0, ""), 0S, 0S)
		d.AddParameter("@StartDate", SqlDbType.DateTime, u.DBValue(parms("StartDate")))
		d.AddParameter("@EndDate", SqlDbType.DateTime, u.DBValue(parms("EndDate")))
		d.AddParameter("@BC", SqlDbType.TinyInt, 16, u.OverrideBlank(parms("BC"), 0, ""), 0S, 0S)
		d.AddParameter("@StartDateBO", SqlDbType.DateTime, u.DBValue(parms("StartDateBO")))
		d.AddParameter("@EndDateBO", SqlDbType.DateTime, u.DBValue(parms("EndDateBO")))
		d.AddParameter("@IncludePurchaseOrders", SqlDbType.Int, u.OverrideBlank(parms("IncludePurchaseOrders"), 0, ""))
		d.AddParameter("@StartDatePO", SqlDbType.DateTime, u.DBValue(parms("StartDatePO")))
		d.AddParameter("@EndDatePO", SqlDbType.DateTime, u.DBValue(parms("EndDatePO")))
		d.AddParameter("@ShowClosedOrders", SqlDbType.Int, u.OverrideBlank(parms("ShowClosedOrders"), 0, ""))
		d.AddParameter("@OverUnderNet", SqlDbType.Int, u.OverrideBlank(parms("OverUnderNet"), 0, ""))
		d.AddParameter("@OverUnderGross", SqlDbType.Int, u.OverrideBlank(parms("OverUnderGross"), 0, ""))
		d.AddParameter("@ExcludeCommissionOnly", SqlDbType.Int, u.OverrideBlank(parms("ExcludeCommissionOnly"), 0, ""))
		d.AddParameter("@HideDetails", SqlDbType.Int, u.OverrideBlank(parms("HideDetails"), 0, ""))
		d.AddParameter("@RollupByOrder", SqlDbType.Int, u.OverrideBlank(parms("RollupByOrder"), 0, ""))
		d.AddParameter("@InvoiceKey", SqlDbType.Int, u.DBValue(invoicekey, 0))
		d.AddParameter("@VendorKey", SqlDbType.Int, u.DBValue(parms("VendorKey"), 0))
		d.AddParameter("@PublicationMediaKey", SqlDbType.Int, u.DBValue(parms("PublicationMediaKey"), 0))
		d.AddParameter("@StationMediaKey", SqlDbType.Int, u.DBValue(parms("StationMediaKey"), 0))
		d.AddParameter("@MediaMarketKey", SqlDbType.Int, u.DBValue(parms("MediaMarketKey"), 0))
		d.AddParameter("@UserKey", SqlDbType.Int, userKey)
		d.AddParameter("@GLCompanyKey", SqlDbType.Int, u.OverrideBlank(parms("GLCompanyKey"), -1, ""))
		d.AddParameter("@MediaPlanKey", SqlDbType.Int, u.DBValue(parms("MediaPlanKey"), 0))
		dv = d.ExecuteDataView("spRptMediaDiscrepancy")
		If d.Populated Then
			' The 5000-row cap applies only to scheduled runs (calendarReportKey above 0). Such a
			' run gets an error instead of a report, while interactive runs have no cap.
			If u.OverrideNull(calendarReportKey, 0) > 0 And dv.Count > 5000 Then
				appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row", "", "")
			Else
				' Conditions are built only when rows exist. Each one has the form |key|default
				' text|value, so the loaded label for the key can replace the default text.
				If u.OverrideBlank(parms("IO"), 0, "") = 1 Then
					addCondition("|35244|Insertion Orders Included |" & u.FormatDate(parms("StartDate"), culture, 0) & " to End Date " & u.FormatDate(parms("EndDate"), culture, 0), 100)
				End If
				If u.OverrideBlank(parms("BC"), 0, "") = 1 Then
					addCondition("|35245|Broadcast Orders Included Start Date |" & u.FormatDate(parms("StartDateBO"), culture, 0) & " to End Date " & u.FormatDate(parms("EndDateBO"), culture, 0), 100)
				End If
				If u.OverrideBlank(parms("IncludePurchaseOrders"), 0, "") = 1 Then
					addCondition("|35246|Purchase Orders Included |" & u.FormatDate(parms("StartDatePO"), culture, 0) & " to End Date " & u.FormatDate(parms("EndDatePO"), culture, 0), 100)
				End If
				If u.OverrideBlank(parms("ShowClosedOrders"), 0, "") = 1 Then
					addCondition("|35247|Show Closed Orders|", 100)
				End If
				If u.OverrideBlank(parms("OverUnderNet"), 0, "") = 1 Then
					addCondition("|35248|Over/Under Net Only|", 100)
				End If
				If u.OverrideBlank(parms("OverUnderGross"), 0, "") = 1 Then
					addCondition("|35249|Over/Under Gross Only|", 100)
				End If
				If u.OverrideBlank(parms("ExcludeCommissionOnly"), 0, "") = 1 Then
					addCondition("|35250|Exclude Commission Only|", 100)
				End If
				If u.OverrideBlank(parms("VendorKey"), 0, "") > 0 Then
					addCondition("|35251|Vendor: |" & f.GetCompanyName(parms("VendorKey")), 100)
				End If
				If u.OverrideBlank(parms("PublicationMediaKey"), 0, "") > 0 Then
					addCondition("|35252|Publication: |" & f.GetCompanyMediaName(parms("PublicationMediaKey")), 100)
				End If
				If u.OverrideBlank(parms("StationMediaKey"), 0, "") > 0 Then
					addCondition("|35253|Station: |" & f.GetCompanyMediaName(parms("StationMediaKey")), 100)
				End If
				If u.OverrideBlank(parms("MediaMarketKey"), 0, "") > 0 Then
					addCondition("|35254|Media Market: |" & f.GetMediaMarketName(parms("MediaMarketKey")), 100)
				End If
				If u.OverrideBlank(parms("MediaPlanKey"), 0, "") > 0 Then
					dr = f.GetMediaPlanRow(parms("MediaPlanKey"))
					If d.Populated Then
						sMediaPlanName = u.OverrideNull(dr("PlanName"), "")
						' Key 0 is used because the loaded label table has no entry for the media
						' plan caption.
						addCondition("|0|Media Plan: |" & sMediaPlanName, 100)
					End If
				End If
				If u.OverrideBlank(parms("HideDetails"), 0, "") = 1 Then
					addCondition("|35255|Hide Details|", 100)
					' The report flag is set here and read again below to choose which rows fill
					' the temp table and what the invoices procedure is told.
					rpt.miHideDetails = 1
				End If
				If u.OverrideBlank(parms("RollupByOrder"), 0, "") = 1 Then
					addCondition("|35256|Rollup by Order|", 100)
				End If
				If u.OverrideBlank(parms("InvoiceNumber")).Length > 0 Then
					' With the custom layout flag at 1, the invoice number goes through
					' setCondition instead of addCondition and carries no label key.
					If u.OverrideBlank(parms("CustomMediaDetails"), 0, "") = 1 Then
						setCondition("Invoice Number: " & u.OverrideBlank(parms("InvoiceNumber"), ""))
					Else
						addCondition("|35257|Invoice Number: |" & u.OverrideBlank(parms("InvoiceNumber"), ""), 100)
					End If
				End If

				dv.Sort = sSortOrder
				' spRptMediaDiscrepancyLines runs with the main query's parameters still attached
				' to d, because they are only removed inside the Try below.
				If rpt.miHideDetails = 1 Then
					dvLines = d.ExecuteDataView("spRptMediaDiscrepancyLines")
				End If

				' w-004787 - Resrict magic minuend following the network abbreviation in the invoice number.
				Dim sql As String = "CREATE TABLE #tDiscrepancyInvoice(PurchaseOrderKey INT NULL "
				sql &= ", PurchaseOrderDetailKey INT NULL "
				sql &= ", TransactionType VARCHAR(25) NULL "
				sql &= ", CompanyName VARCHAR(255) NULL "
				sql &= ", ClientKey INT NULL "
				sql &= ", ProjectName VARCHAR(255) NULL "
				sql &= ", ProjectKey Int NULL "
				sql &= ", EstimateName VARCHAR(255) NULL "
				sql &= ", MediaEstimateKey INT NULL "
				sql &= ", TransactionMonth VARCHAR(20) NULL "
				sql &= ", TransactionYearAndMonth VARCHAR(50) NULL "
				sql &= ", StationName VARCHAR(255) NULL "
				sql &= ", MarketName VARCHAR(255) NULL "
				sql &= ", ItemName VARCHAR(255) NULL "
				sql &= ", CompanyMediaKey INT NULL "
				sql &= ", InvoiceNumber VARCHAR(50) NULL "
				sql &= ", VendorName VARCHAR(200) NULL "
				sql &= ", InvoiceType INT NULL "
				sql &= ", Paid INT NULL ) "

				' The connection must stay open from CREATE TABLE to the invoices call, because a
				' SQL Server # temp table exists only for the session that created it.
				d.AutoCloseConnection = False
				Try
					d.RemoveParameters(False)
					d.ExecNonQuery(CommandType.Text, sql, True)
					' One INSERT runs per row, with InvoiceType and Paid always 0. A null key
					' becomes 0, a null TransactionType becomes 'Purchase Order', and single
					' quotes are doubled so the literal stays intact.
					If rpt.miHideDetails = 0 Then
						For Each drv In dv
							sql = "INSERT #tDiscrepancyInvoice(PurchaseOrderDetailKey, InvoiceType, TransactionType, Paid) "
							sql &= " VALUES (" & CStr(u.OverrideNull(drv("PurchaseOrderDetailKey"), 0)) & ", 0, '" & u.OverrideNull(drv("TransactionType"), "Purchase Order").Replace("'", "''") & "', 0)"
							d.ExecNonQuery(CommandType.Text, sql, True)
						Next
					Else
						For Each drv In dvLines
							sql = "INSERT #tDiscrepancyInvoice(PurchaseOrderDetailKey, InvoiceType, TransactionType, Paid) "
							sql &= " VALUES (" & CStr(u.OverrideNull(drv("PurchaseOrderDetailKey"), 0)) & ", 0, '" & u.OverrideNull(drv("TransactionType"), "Purchase Order").Replace("'", "''") & "', 0)"
							d.ExecNonQuery(CommandType.Text, sql, True)
						Next
					End If
					' Clears the parameters before the invoices call, so
					' spRptMediaDiscrepancyInvoices receives only these three.
					d.RemoveParameters(False)
					d.AddParameter("@HideDetails", rpt.miHideDetails, 0S, 0S)
					d.AddParameter("@CompanyKey", companyKey, 0S, 0S)
					d.AddParameter("@InvoiceKey", SqlDbType.Int, u.DBValue(invoicekey, 0))
					dvInvoices = d.ExecuteDataView("spRptMediaDiscrepancyInvoices")
				Catch ex As Exception
					d.AutoCloseConnection = True
					Throw New Exception(ex.Message)
				End Try
				d.AutoCloseConnection = True
				' The line rows were needed only to fill the temp table.
				dvLines = Nothing

				rpt.conditions = conditions
				rpt.txtCompanyName.Text = user.Session("LoggedCompanyName")
				rpt.txtConditions.Text = conditions
				' The report reads its detail rows from dv, already sorted, and matches invoices
				' through mdvInvoices.
				rpt.DataSource = dv
				rpt.mdvInvoices = dvInvoices
				rpt.notToWrap = notToWrap
				rpt.sGroupBy1 = sGroupBY1
				rpt.sGroupBy2 = sGroupBY2
				rpt.sGroupBy3 = sGroupBY3

				' The hide-difference setting is passed only for the custom layout value 1;
				' otherwise the report keeps its own default.
				If u.OverrideBlank(parms("CustomMediaDetails"), 0, "") = 1 Then
					rpt.miHideDifference = u.OverrideBlank(parms("CustomMediaDetailsDifference"), 0, "")
				End If

				rpt.conditions = conditions	'Need to set this again for massaging in rptMediaDiscrpency
				rpt.DataSource = dv

			End If
		Else
			' Reached when the main procedure returns no rows; no conditions, temp table or
			' invoice data are built.
			appendError("No Data Found", "row", "", "")
		End If

		' Any error appended earlier, including an invalid invoice number or the scheduled row
		' cap, blocks the report from running.
		If Not errorsExist Then
			runReport()
		End If

		' Runs on every path that passed the grouping check, whether or not errors were recorded.
		setEndTime()

		Return response

	End Function

End Class
End Namespace
