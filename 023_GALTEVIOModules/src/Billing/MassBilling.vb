' Serves mass billing requests for production projects, media orders and retainers: search lists
' candidate items and generateInvoices bills the items the caller selected. Both public entry
' points read a "criteria" object from the request and dispatch on its invoiceType; a blank or
' unknown type takes the Production path. The production and media paths stage rows in SQL Server
' local temp tables that stored procedures fill, so each table's create, the procedure call and
' the read must share one session. After billing, each bill method reruns its matching search with
' afterCreate set, so the response table shows what is left. Some per-item failures are gathered
' in the instance's errors table and reported as one summary message.
Imports GALTEVIO.Framework.Tools
Imports com.TheSilentGroup.Fluorine

Namespace Billing
	Public Class MassBilling
		Inherits GALTEVIO.Framework.RemoteObjectHandler

		''' <summary>
		''' Keyed by ProjectKey, RetainerKey or ClientKey, depending on the billing path, with a
		''' message for each failed item. Nothing shown clears it, so entries last as long as the
		''' instance. Hashtable.Add throws on a key that is already present.
		''' </summary>
		Private errors As New Hashtable

#Region "Search"

		''' <summary>
		''' Returns the candidate rows for one invoice type as a table named "table". If initRequest
		''' fails, the response it prepared is returned unchanged. The search helpers add to the
		''' error list themselves; they never throw out of this method.
		''' </summary>
		Public Function search(ByVal request As ASObject) As ASObject

			If initRequest(request, True, False) = False Then Return response

			Dim criteria As ASObject = parms("criteria")

			' A blank invoiceType is treated as "Production", and Case Else also sends unknown
			' values there, so every request gets a production search unless Media or Retainer is
			' named.
			Select Case u.OverrideBlank(criteria("invoiceType"), "Production")
				Case "Production"
					addTable(searchProduction(criteria), "table", "")
				Case "Media"
					addTable(searchMedia(criteria), "table", "")
				Case "Retainer"
					addTable(searchRetainer(criteria), "table", "")
				Case Else
					addTable(searchProduction(criteria), "table", "")
			End Select

			Return setResponse()

		End Function

		''' <summary>
		''' Builds #tMassBilling, runs spMassBillingGet with the criteria, then reads the table
		''' back. Any exception is reported through appendError, and dt is returned as it stands.
		''' afterCreate is True only when called from billProduction. In that case an empty result
		''' is an expected outcome after billing and is not reported as "No data found".
		''' </summary>
		Private Function searchProduction(ByVal criteria As ASObject, Optional ByVal afterCreate As Boolean = False) As DataTable

			Dim sql As String = ""

			Try

				d.RemoveParameters(False)
				d.AutoCloseConnection = False

				' SQL Server local temp tables live only for the session that created them. The
				' CREATE here, the procedure that fills the table and the SELECT below therefore
				' have to run on the same connection, which is why connection auto-closing is
				' switched off just before.
				sql = "CREATE TABLE #tMassBilling ( " &
				"ProjectKey int NULL, " &
				"Description varchar(300) NULL, " &
				"BillingStatusKey int NULL, " &
				"ProductionStatusKey int NULL, " &
				"BillingStatus varchar(200) NULL, " &
				"ProductionStatus varchar(200) NULL, " &
				"UnbilledAmount money NULL, " &
				"GLCompanyKey int NULL, " &
				"OfficeKey int NULL, " &
				"GPFlag int NULL" &
				") "
				d.ExecNonQuery(CommandType.Text, sql, True)

				' Set after the CREATE, so the longer timeout applies to the procedure call and
				' the read that follow.
				d.CommandTimeOut = 1200

				d.AddParameter("@UserKey", userKey, 0, 0)
				d.AddParameter("@ClientKey", u.DBValue(criteria("ClientKey")), 0, 0)
				d.AddParameter("@ParentClientKey", u.DBValue(criteria("ParentClientKey")), 0, 0)
				d.AddParameter("@CampaignKey", u.DBValue(criteria("CampaignKey")), 0, 0)
				' The status filters fall back to 0, which is passed to the procedure in place of
				' a missing value.
				d.AddParameter("@ProjectStatusKey", u.DBValue(criteria("ProjectStatusKey"), CLng(0)), 0, 0)
				d.AddParameter("@BillingStatusKey", u.DBValue(criteria("ProjectBillingStatusKey"), CLng(0)), 0, 0)
				' The end date and the PO, IO and BC end dates fall back to Today. The begin dates
				' have no fallback, so a missing begin date leaves that range open on the low side
				' for the procedure to handle.
				d.AddParameter("@ThruDate", u.OverrideBlank(criteria("EndDate"), Today, ""), 0, 0)
				d.AddParameter("@Time", u.OverrideBlank(criteria("Time"), CLng(0), ""), 0, 0)
				d.AddParameter("@Expense", u.OverrideBlank(criteria("Expenses"), CLng(0), ""), 0, 0)
				d.AddParameter("@PO", u.OverrideBlank(criteria("PurchaseOrders"), CLng(0), ""), 0, 0)
				d.AddParameter("@POBeginDate", u.DBValue(criteria("POBegin")), 0, 0)
				d.AddParameter("@POEndDate", u.OverrideBlank(criteria("POEnd"), Today, ""), 0, 0)
				d.AddParameter("@IO", u.OverrideBlank(criteria("InsertionOrders"), CLng(0), ""), 0, 0)
				d.AddParameter("@IOBeginDate", u.DBValue(criteria("IOBegin")), 0, 0)
				d.AddParameter("@IOEndDate", u.OverrideBlank(criteria("IOEnd"), Today, ""), 0, 0)
				d.AddParameter("@BC", u.OverrideBlank(criteria("BroadcastOrders"), CLng(0), ""), 0, 0)
				d.AddParameter("@BCBeginDate", u.DBValue(criteria("BOBegin")), 0, 0)
				d.AddParameter("@BCEndDate", u.OverrideBlank(criteria("BOEnd"), Today, ""), 0, 0)
				' GLCompanyKey and OfficeKey fall back to -1 rather than 0. The billing code later
				' maps any negative office key to 0 for @DefaultOfficeKey.
				d.AddParameter("@GLCompanyKey", u.OverrideBlank(criteria("GLCompanyKey"), CLng(-1), ""), 0, 0)
				d.AddParameter("@OfficeKey", u.OverrideBlank(criteria("OfficeKey"), CLng(-1), ""), 0, 0)
				d.AddParameter("@OpenOrdersOnly", u.OverrideBlank(criteria("OpenOrdersOnly"), CLng(1), ""), 0, 0)

				d.ExecNonQuery("spMassBillingGet")

				d.RemoveParameters(False)
				' The rows returned are whatever spMassBillingGet inserted into #tMassBilling.
				' Parameters are cleared first so the earlier list does not travel with this text
				' query.
				dt = d.ExecuteDataTable(CommandType.Text, "SELECT * FROM #tMassBilling")

				If Not d.Populated And Not afterCreate Then appendError("No data found", "row", "", "")

			Catch ex As Exception
				appendError(ex.Message, "row", "", "")
			End Try

			Return dt

		End Function

		''' <summary>
		''' Creates a summary temp table and a detail temp table, fills them with
		''' spMassBillingGetMedia, and returns one of the two. SelectionFormat 2 selects the detail
		''' rows in a caller-chosen order; any other value selects the summary rows. Error handling
		''' and afterCreate work as in searchProduction.
		''' </summary>
		Private Function searchMedia(ByVal criteria As ASObject, Optional ByVal afterCreate As Boolean = False) As DataTable

			Dim sql As String = ""
			Dim groupBy As String = ""

			Try

				d.RemoveParameters(False)
				d.AutoCloseConnection = False

				' Summary shape: one row per client, project and estimate, plus worksheet and
				' currency columns. It is read back when SelectionFormat is not 2.
				sql = "create table #tMediaMassBilling " & _
							"(ClientKey int," & _
							"CustomerID varchar(50)," & _
							"ProjectKey int NULL," & _
							"ProjectName varchar(200) NULL," & _
							"MediaEstimateKey int NULL," & _
							"EstimateName varchar(200) NULL," & _
							"UnbilledAmount money NULL," & _
							"SalesTaxAmount money NULL," & _
							"DetailOrderDate datetime NULL," & _
							"DetailOrderEndDate datetime NULL," &
							"OrderProgram varchar(150) NULL," & _
							"Quantity decimal(24,4) NULL," & _
							"TotalCost money NULL, " & _
							"AccountManager varchar(255) null, " &
							"MediaWorksheetKey int null, " &
							"MarketName varchar(200) null, " &
							"WorksheetID varchar(50) null, " &
							"WorksheetName varchar(1000) null, " &
							"CurrencyID varchar(10) null " &
							") "

				d.ExecNonQuery(CommandType.Text, sql, True)

				' Detail shape: one row per order line or invoice line. Its column names are the
				' ones that GroupBy1 and GroupBy2 may name for ordering.
				sql = "create table #tMediaMassBillingDetail " & _
							"(GLCompanyKey int NULL," &
							"OfficeKey int NULL," &
							"ClientKey int NULL," & _
							"CustomerID varchar(50) NULL," & _
							"Entity varchar(20) NULL," & _
							"EntityKey int NULL," & _
							"EntityDate datetime NULL," & _
							"EntityNumber varchar(250) NULL," & _
							"ProjectKey int NULL," &
							"ProjectName varchar(200) NULL," &
							"MediaEstimateKey int NULL," & _
							"EstimateName varchar(200) NULL," & _
							"ClientDivisionKey int NULL," & _
							"ClientProductKey int NULL," & _
							"CampaignKey int NULL," & _
							"MediaMarketKey int NULL," &
							"MarketName varchar(200) null," &
							"PurchaseOrderNumber varchar(30) NULL," & _
							"TaskID varchar(60) NULL," & _
							"DetailOrderDate datetime NULL," & _
							"DetailOrderEndDate datetime NULL," &
							"MediaID varchar(50) NULL," & _
							"OrderProgram varchar(150) NULL," & _
							"OrderTime varchar(50) NULL," & _
							"Quantity decimal (24,4) NULL," & _
							"UnitCost money NULL," & _
							"TotalCost money NULL," & _
							"UnbilledAmount money NULL," & _
							"SalesTaxAmount money NULL,"

				sql += "LineNumber int null,"
				sql += "CompanyMediaKey int null,"
				sql += "VendorKey int null,"
				sql += "StationName varchar(255) null,"
				sql += "TransactionMonth" & vbTab & "VARCHAR(20) NULL,"
				sql += "TransactionMonthNumeric INT NULL,"
				sql += "TransactionType      varchar(50) null,"
				sql += "CompanyName         varchar(255) null,"
				sql += "AccountManager      varchar(255) null,"
				sql += "AdjustmentNumber    int null,"
				sql += "LineAdjustment      varchar(50) null,"
				sql += "InvoiceLineNumber   int null,"
				sql += "InvoiceNumber       varchar(250) null,"
				sql += "InvoiceDetails      varchar(250) null, "
				sql += "MediaWorksheetKey int null, "
				sql += "WorksheetID varchar(50) null,"
				sql += "WorksheetName varchar(1000) null, "
				sql += "CurrencyID varchar(10) null"
				sql += ")"

				d.ExecNonQuery(CommandType.Text, sql, True)

				d.CommandTimeOut = 1200

				d.AddParameter("@UserKey", userKey, 0, 0)
				' Unlike the production search, the IO and BC end dates here have no Today
				' fallback.
				d.AddParameter("@IO", u.OverrideBlank(criteria("InsertionOrders"), CLng(0), ""), 0, 0)
				d.AddParameter("@IOBeginDate", u.DBValue(criteria("IOBegin")), 0, 0)
				d.AddParameter("@IOEndDate", u.DBValue(criteria("IOEnd")), 0, 0)
				d.AddParameter("@BC", u.OverrideBlank(criteria("BroadcastOrders"), CLng(0), ""), 0, 0)
				d.AddParameter("@BCBeginDate", u.DBValue(criteria("BOBegin")), 0, 0)
				d.AddParameter("@BCEndDate", u.DBValue(criteria("BOEnd")), 0, 0)
				d.AddParameter("@Invoice", u.OverrideBlank(criteria("VendorInvoices"), CLng(0), ""), 0, 0)
				d.AddParameter("@UseInvoicePostingDate", u.OverrideBlank(criteria("UseInvoicePostingDate"), CLng(0), ""), 0, 0)
				d.AddParameter("@InvoiceBeginDate", u.DBValue(criteria("InvoiceBegin")), 0, 0)
				d.AddParameter("@InvoiceEndDate", u.DBValue(criteria("InvoiceEnd")), 0, 0)
				d.AddParameter("@ClientKey", u.DBValue(criteria("ClientKey"), CLng(0)), 0, 0)
				d.AddParameter("@ClientDivisionKey", u.DBValue(criteria("ClientDivisionKey"), CLng(0)), 0, 0)
				d.AddParameter("@ClientProductKey", u.DBValue(criteria("ClientProductKey"), CLng(0)), 0, 0)
				d.AddParameter("@CampaignKey", u.DBValue(criteria("CampaignKey"), CLng(0)), 0, 0)
				d.AddParameter("@MediaMarketKey", u.DBValue(criteria("MediaMarketKey"), CLng(0)), 0, 0)
				d.AddParameter("@PurchaseOrderNumber", u.DBValue(criteria("PurchaseOrderNumber")), 0, 0)
				d.AddParameter("@TaskID", u.DBValue(criteria("TaskID")), 0, 0)
				d.AddParameter("@GLCompanyKey", u.OverrideBlank(criteria("GLCompanyKey"), CLng(-1), ""), 0, 0)
				d.AddParameter("@OfficeKey", u.OverrideBlank(criteria("OfficeKey"), CLng(-1), ""), 0, 0)
				d.AddParameter("@OpenOrdersOnlyOnInvoices", u.OverrideBlank(criteria("OpenOrdersOnlyOnInvoices"), CLng(0), ""), 0, 0)
				d.AddParameter("@ProjectKey", u.DBValue(criteria("ProjectKey"), CLng(0)), 0, 0)
				d.AddParameter("@MediaEstimateKey", u.DBValue(criteria("MediaEstimateKey"), CLng(0)), 0, 0)
				d.AddParameter("@Interactive", u.OverrideBlank(criteria("InteractiveOrders"), CLng(0), ""), 0, 0)
				d.AddParameter("@InteractiveBeginDate", u.DBValue(criteria("InteractiveBegin")), 0, 0)
				d.AddParameter("@InteractiveEndDate", u.DBValue(criteria("InteractiveEnd")), 0, 0)
				d.AddParameter("@MediaWorksheetKey", u.DBValue(criteria("MediaWorksheetKey"), CLng(0)), 0, 0)
				d.AddParameter("@CompanyMediaKey", u.DBValue(criteria("CompanyMediaKey"), CLng(0)), 0, 0)
				d.AddParameter("@OpenOrdersOnly", u.OverrideBlank(criteria("OpenOrdersOnly"), CLng(1), ""), 0, 0)
				d.AddParameter("@ParentClientKey", u.DBValue(criteria("ParentClientKey"), CLng(0)), 0, 0)
				d.ExecNonQuery("spMassBillingGetMedia")

				' Builds the ORDER BY list for the detail table. The optional GroupBy1 and
				' GroupBy2 columns come first, then a fixed tail. GroupBy2 is skipped when it is
				' "0", blank or the same as GroupBy1.
				groupBy = CStr(u.OverrideBlank(criteria("GroupBy1")))

				Dim groupBy2 As String = CStr(u.OverrideBlank(criteria("GroupBy2")))
				If groupBy2 = "0" Then groupBy2 = ""
				' Example: GroupBy1 "ClientKey" and GroupBy2 "TransactionMonth" give
				' "ClientKey,TransactionMonth". After the tail and the replace below, this becomes
				' "ClientKey,TransactionMonthNumeric,PurchaseOrderNumber, LineNumber,
				' AdjustmentNumber, DetailOrderDate".
				If groupBy2.Length > 0 And u.OverrideBlank(criteria("GroupBy2")) <> groupBy Then
					If groupBy.Length > 0 Then groupBy &= ","
					groupBy &= u.OverrideBlank(criteria("GroupBy2"))
				End If

				If (groupBy.Length > 0) Then groupBy &= ","

				groupBy &= "PurchaseOrderNumber, LineNumber, AdjustmentNumber, DetailOrderDate"

				' TransactionMonth is a text column, so ordering by it would sort month names
				' alphabetically. Swapping in TransactionMonthNumeric sorts the months by number
				' instead.
				groupBy = u.Replace(groupBy, "TransactionMonth", "TransactionMonthNumeric")

				' The list is pasted straight into the SQL text, so any value holding a character
				' other than letters, digits, underscore, comma or space is dropped in favour of
				' the fixed ordering alone.
				If Not System.Text.RegularExpressions.Regex.IsMatch(groupBy, "^[A-Za-z0-9_, ]*$") Then
					groupBy = "PurchaseOrderNumber, LineNumber, AdjustmentNumber, DetailOrderDate"
				End If

				d.RemoveParameters(False)
				' SelectionFormat falls back to 1, so only an explicit 2 returns detail rows.
				If u.OverrideBlank(criteria("SelectionFormat"), CLng(1), "") = CLng(2) Then
					dt = d.ExecuteDataTable(CommandType.Text, "SELECT * FROM #tMediaMassBillingDetail ORDER BY " & groupBy)
				Else
					dt = d.ExecuteDataTable(CommandType.Text, "SELECT * FROM #tMediaMassBilling ORDER BY CustomerID, ProjectName, EstimateName")
				End If

				If Not d.Populated And Not afterCreate Then appendError("No data found", "row", "", "")


			Catch ex As Exception
				appendError(ex.Message, "row", "", "")
			End Try

			Return dt


		End Function
		''' <summary>
		''' Runs spMassBillingGetRetainer directly and takes its result set, with no temp table.
		''' Unlike the other two searches, it passes the company key and has no IO, BC or PO ranges.
		''' Error handling and afterCreate work as in searchProduction.
		''' </summary>
		Private Function searchRetainer(ByVal criteria As ASObject, Optional ByVal afterCreate As Boolean = False) As DataTable

			Try

				d.CommandTimeOut = 1200

				d.RemoveParameters(False)
				d.AddParameter("@CompanyKey", companyKey, 0, 0)
				d.AddParameter("@ClientKey", u.DBValue(criteria("ClientKey"), CLng(0)), 0, 0)
				d.AddParameter("@GLCompanyKey", u.OverrideBlank(criteria("GLCompanyKey"), CLng(-1), ""), 0, 0)
				d.AddParameter("@OfficeKey", u.OverrideBlank(criteria("OfficeKey"), CLng(-1), ""), 0, 0)
				' EndDate has no Today fallback here, unlike the production search.
				d.AddParameter("@ThruDate", u.DBValue(criteria("EndDate")), 0, 0)
				d.AddParameter("@InvoiceDate", u.DBValue(criteria("InvoiceDate")), 0, 0)
				d.AddParameter("@UserKey", userKey, 0, 0)
				d.AddParameter("@ParentClientKey", u.DBValue(criteria("ParentClientKey"), CLng(0)), 0, 0)

				dt = d.ExecuteDataTable("spMassBillingGetRetainer")

				If Not d.Populated And Not afterCreate Then appendError("No data found", "row", "", "")

			Catch ex As Exception
				appendError(ex.Message, "row", "", "")
			End Try

			Return dt


		End Function

#End Region

#Region "Bill Invoice"

		''' <summary>
		''' Bills the selected items for the requested invoice type. The chosen bill method also
		''' appends the refreshed search table, so a single response carries both the errors and the
		''' remaining rows.
		''' </summary>
		Public Function generateInvoices(ByVal request As ASObject) As ASObject

			If initRequest(request, True, False) = False Then Return response

			Dim criteria As ASObject = parms("criteria")

			Dim invoiceType As String = u.OverrideBlank(criteria("invoiceType"), "Production")

			Select Case invoiceType
				Case "Production"
					billProduction(criteria)
				Case "Media"
					billMedia(criteria)
				Case "Retainer"
					billRetainer(criteria)
				Case Else
					billProduction(criteria)
			End Select

			Return setResponse()

		End Function

		Private Sub billProduction(ByVal criteria As ASObject)
			' OneInvoicePer 0 means one invoice per project. Any positive value groups projects by
			' client. 1 uses each project's own client; any other positive value rolls clients up
			' to their parent company, as the queries below show.
			Dim groupByProject As Long = CLng(u.OverrideBlank(criteria("GroupByProjectTypeProject"), CLng(0), ""))
			Dim invoiceBy As Long = CLng(u.OverrideBlank(criteria("OneInvoicePer"), CLng(0), ""))
			Dim rollupBy As Long = CLng(u.OverrideBlank(criteria("OneLineItemPer"), CLng(0), ""))

			' When grouping invoices and GroupByProjectTypeProject is 1, the line-item rollup is
			' forced to 7 and the OneLineItemPer choice is ignored.
			If invoiceBy > 0 Then
				If groupByProject = 1 Then
					rollupBy = 7
				End If
			End If

			Try

				Dim selectedItems As Array = criteria("selectedItems")
				Dim selectedItem As ASObject

				' The per-project path calls spMassBillingBill once per selected project. A
				' negative return value or an exception is recorded in errors under that
				' ProjectKey, and the loop goes on to the next project.
				If invoiceBy = 0 Then

					'each project on its own invoice
					For Each selectedItem In selectedItems

						d.RemoveParameters(False)
						d.AddParameter("@ProjectKey", selectedItem("ProjectKey"), 0, 0)
						d.AddParameter("@Rollup", rollupBy, 0, 0)
						d.AddParameter("@UserKey", userKey, 0, 0)
						d.AddParameter("@ThruDate", u.OverrideBlank(criteria("EndDate"), Today, ""), 0, 0)
						d.AddParameter("@BillingStatusKey", u.DBValue(criteria("NewProjectBillingStatusKey"), CLng(0)), 0, 0)
						' BillPercent is a whole percentage, so 75 becomes 0.75. This line has no
						' fallback value, so a blank BillPercent depends on what OverrideBlank and
						' CDbl return.
						d.AddParameter("@PercentOfActual", CDbl(u.OverrideBlank(criteria("BillPercent"))) / 100, 0, 0)
						d.AddParameter("@Time", u.OverrideBlank(criteria("Time"), CLng(0), ""), 0, 0)
						d.AddParameter("@Expense", u.OverrideBlank(criteria("Expenses"), CLng(0), ""), 0, 0)
						d.AddParameter("@PO", u.OverrideBlank(criteria("PurchaseOrders"), CLng(0), ""), 0, 0)
						d.AddParameter("@POBeginDate", u.DBValue(criteria("POBegin")), 0, 0)
						d.AddParameter("@POEndDate", u.OverrideBlank(criteria("POEnd"), Today, ""), 0, 0)
						d.AddParameter("@IO", u.OverrideBlank(criteria("InsertionOrders"), CLng(0), ""), 0, 0)
						d.AddParameter("@IOBeginDate", u.DBValue(criteria("IOBegin")), 0, 0)
						d.AddParameter("@IOEndDate", u.OverrideBlank(criteria("IOEnd"), Today, ""), 0, 0)
						d.AddParameter("@BC", u.OverrideBlank(criteria("BroadcastOrders"), CLng(0), ""), 0, 0)
						d.AddParameter("@BCBeginDate", u.DBValue(criteria("BOBegin")), 0, 0)
						d.AddParameter("@BCEndDate", u.OverrideBlank(criteria("BOEnd"), Today, ""), 0, 0)
						d.AddParameter("@InvoiceDate", u.OverrideBlank(criteria("InvoiceDate"), Today, ""), 0, 0)
						d.AddParameter("@PostingDate", u.OverrideBlank(criteria("PostingDate"), Today, ""), 0, 0)
						d.AddParameter("@DefaultClassKey", u.DBValue(criteria("DefaultClassKey"), CLng(0)), 0, 0)
						d.AddParameter("@CreateAsApproved", u.OverrideBlank(criteria("CreateAsApproved"), CLng(0), ""), 0, 0)
						d.AddParameter("@OpenOrdersOnly", u.OverrideBlank(criteria("OpenOrdersOnly"), CLng(1), ""), 0, 0)
						' Each project's own UnbilledAmount from the selected row is passed,
						' falling back to 0.
						d.AddParameter("@UnbilledAmount", u.OverrideBlank(selectedItem("UnbilledAmount"), CDbl(0), "", 2), 0, 0)

						Try
							d.ExecNonQuery("spMassBillingBill")
							If d.ReturnValue < CLng(0) Then
								errors.Add(selectedItem("ProjectKey"), getErrorMessage(d.ReturnValue))
							End If
						Catch ex As Exception
							errors.Add(selectedItem("ProjectKey"), ex.Message)
							appendError(ex.Message, "row", "", "")
						End Try

					Next

					' Runs for every selected project after the loop, including those whose
					' billing failed.
					projectRollup(selectedItems)

				Else

					Dim sql As String = ""
					Dim projectKeys As String = ""

					' Builds an IN list from the keys after safeKey parsing. Keys 12 and 15 give
					' "(12,15)". The same parenthesised text is later passed as @ProjectKeys.
					For Each selectedItem In selectedItems
						If projectKeys.Length > 0 Then projectKeys &= ","
						projectKeys &= safeKey(selectedItem("ProjectKey"))
					Next
					projectKeys = "(" & projectKeys & ")"

					If invoiceBy = 1 Then
						' ISNULL maps projects without a client to 0, and the RowFilter below
						' drops those rows.
						sql = "SELECT DISTINCT ISNULL(ClientKey, 0) AS ClientKey "
						sql &= " FROM tProject (nolock) "
						sql &= " WHERE CompanyKey = " & companyKey.ToString
						sql &= " AND ProjectKey IN " & projectKeys
					Else
						' Groups by top-level client. A client whose ParentCompanyKey is NULL or 0
						' stands for itself; otherwise its parent company is used. Two child
						' clients of one parent therefore produce one row.
						sql = "  SELECT DISTINCT"
						sql &= " CASE "
						sql &= " WHEN  client.ParentCompanyKey IS NULL THEN client.CompanyKey "
						sql &= " WHEN  client.ParentCompanyKey = 0     THEN client.CompanyKey "
						sql &= " ELSE  client.ParentCompanyKey "
						sql &= " END  AS ClientKey "
						sql &= " FROM  tProject p (NOLOCK) "
						sql &= " INNER JOIN tCompany client (NOLOCK) ON p.ClientKey = client.CompanyKey "
						sql &= " WHERE p.CompanyKey = " & companyKey.ToString
						sql &= " AND ProjectKey IN " & projectKeys
					End If

					d.RemoveParameters(False)
					Dim ClientView As DataView = d.ExecuteDataView(CommandType.Text, sql)
					ClientView.RowFilter = "ClientKey > 0"

					' This only adds a message. The loop that follows simply runs zero times.
					If ClientView.Count = 0 Then
						appendError("No Client found on the Projects selected", "row", "", "")
					End If
					' Each client gets one spMassBillingBillClient call with the full project key
					' list. The procedure is given @ClientKey to pick out that client's projects
					' from the list.
					For Each row As DataRowView In ClientView

						d.CommandTimeOut = 1200

						d.RemoveParameters(False)
						d.AddParameter("@CompanyKey", companyKey, 0, 0)
						d.AddParameter("@ClientKey", row("ClientKey"), 0, 0)
						d.AddParameter("@ProjectKeys", projectKeys, 0, 0)
						' The raw OneInvoicePer value is passed on, unlike the media path, which
						' remaps it.
						d.AddParameter("@InvoiceBy", criteria("OneInvoicePer"), 0, 0)
						d.AddParameter("@Rollup", rollupBy, 0, 0)
						d.AddParameter("@UserKey", userKey, 0, 0)
						d.AddParameter("@ThruDate", u.OverrideBlank(criteria("EndDate"), Today, ""), 0, 0)
						d.AddParameter("@BillingStatusKey", u.DBValue(criteria("NewProjectBillingStatusKey"), CLng(0)), 0, 0)
						d.AddParameter("@PercentOfActual", CDbl(u.OverrideBlank(criteria("BillPercent"))) / 100, 0, 0)
						d.AddParameter("@Time", u.OverrideBlank(criteria("Time"), CLng(0), ""), 0, 0)
						d.AddParameter("@Expense", u.OverrideBlank(criteria("Expenses"), CLng(0), ""), 0, 0)
						d.AddParameter("@PO", u.OverrideBlank(criteria("PurchaseOrders"), CLng(0), ""), 0, 0)
						d.AddParameter("@POBeginDate", u.DBValue(criteria("POBegin")), 0, 0)
						d.AddParameter("@POEndDate", u.OverrideBlank(criteria("POEnd"), Today, ""), 0, 0)
						d.AddParameter("@IO", u.OverrideBlank(criteria("InsertionOrders"), CLng(0), ""), 0, 0)
						d.AddParameter("@IOBeginDate", u.DBValue(criteria("IOBegin")), 0, 0)
						d.AddParameter("@IOEndDate", u.OverrideBlank(criteria("IOEnd"), Today, ""), 0, 0)
						d.AddParameter("@BC", u.OverrideBlank(criteria("BroadcastOrders"), CLng(0), ""), 0, 0)
						d.AddParameter("@BCBeginDate", u.DBValue(criteria("BOBegin")), 0, 0)
						d.AddParameter("@BCEndDate", u.OverrideBlank(criteria("BOEnd"), Today, ""), 0, 0)
						d.AddParameter("@InvoiceDate", u.OverrideBlank(criteria("InvoiceDate"), Today, ""), 0, 0)
						d.AddParameter("@PostingDate", u.OverrideBlank(criteria("PostingDate"), Today, ""), 0, 0)
						d.AddParameter("@DefaultClassKey", u.DBValue(criteria("DefaultClassKey"), CLng(0)), 0, 0)
						' A negative office key, such as the -1 fallback used for @OfficeKey in
						' the searches, becomes 0 before the 0 fallback is applied.
						d.AddParameter("@DefaultOfficeKey", u.DBValue(IIf(criteria("OfficeKey") < 0, 0, criteria("OfficeKey")), CLng(0)), 0, 0)
						d.AddParameter("@CreateAsApproved", u.OverrideBlank(criteria("CreateAsApproved"), CLng(0), ""), 0, 0)
						d.AddParameter("@UILayoutKey", u.DBValue(criteria("LayoutKey"), CLng(0)), 0, 0)
						d.AddParameter("@OpenOrdersOnly", u.OverrideBlank(criteria("OpenOrdersOnly"), CLng(1), ""), 0, 0)

						d.ExecNonQuery("spMassBillingBillClient")
						' A client-level failure is keyed by ClientKey, not ProjectKey, so the
						' errors table can hold both kinds of key.
						If d.ReturnValue < CLng(0) Then
							errors.Add(row("ClientKey"), getErrorMessage(d.ReturnValue))
						End If

					Next

				End If

			Catch ex As Exception
				appendError(ex.Message, "row", "", "")
			End Try

			' Individual messages from the errors table are not written to the response here. Only
			' this summary line is added.
			If errors.Count > 0 Then
				appendError("One or more Invoices could not be created", "row", "", "")
			End If

			' The refresh runs even after an exception above, so the caller always gets the
			' current unbilled list.
			addTable(searchProduction(criteria, True), "table", "")

		End Sub

		''' <summary>
		''' Billing for media happens in two stages. First, each selected row is staged into
		''' #tProcWIPKeys and #tMediaMassBillingDetail through a summary or a detail procedure. Then
		''' a single spMassBillingBillMedia call creates the invoices from everything staged. The
		''' temp tables are dropped before the refresh search, which creates
		''' #tMediaMassBillingDetail again on the same session.
		''' </summary>
		Private Sub billMedia(ByVal criteria As ASObject)

			Try

				Dim sql As String = ""
				Dim selectedItems As Array = criteria("selectedItems")

				d.RemoveParameters(False)
				d.AutoCloseConnection = False

				sql = "CREATE TABLE #tProcWIPKeys " & _
					"(ClientKey int NULL, " & _
					"ProjectKey int NULL, " & _
					"MediaEstimateKey int NULL, " & _
					"EntityType varchar(20) NULL, " & _
					"EntityKey varchar(50) NULL, " & _
					"Action int NULL, " & _
					"CompanyMediaKey int NULL" & _
					")"

				d.ExecNonQuery(CommandType.Text, sql, True)

				' This detail table has a different column set from the one searchMedia creates
				' under the same name, so it has to be dropped before searchMedia runs.
				sql = "CREATE TABLE #tMediaMassBillingDetail " & _
							"(GLCompanyKey int NULL," &
							"OfficeKey int NULL," &
							"ClientKey int NULL," &
							"ProjectKey int NULL," &
							"MediaEstimateKey int NULL," &
							"Entity varchar(20) NULL," & _
							"EntityClass varchar(20) NULL," & _
							"EntityKey int NULL," & _
							"EntityDate datetime NULL," & _
							"ClientDivisionKey int NULL," & _
							"ClientProductKey int NULL," & _
							"CampaignKey int NULL," & _
							"MediaMarketKey int NULL," & _
							"PurchaseOrderNumber varchar(30) NULL," & _
							"TaskID varchar(30) NULL," & _
							"ParentCompanyKey int NULL," &
							"UnbilledAmount money null," & _
							"CurrencyID varchar(10) null," &
							"CurrencyKey int null" &
							")"

				d.ExecNonQuery(CommandType.Text, sql, True)

				' SelectionFormat 1 (also the fallback) means the selected rows are summary rows.
				' Project, estimate and worksheet come from each row, and every other filter comes
				' from the criteria, as in the search.
				If u.OverrideBlank(criteria("SelectionFormat"), CLng(1), "") = CLng(1) Then

					For Each selectedItem As ASObject In selectedItems

						d.CommandTimeOut = 1200

						d.RemoveParameters(False)
						d.AddParameter("@ProjectKey", u.DBValue(selectedItem("ProjectKey"), CLng(0)), 0, 0)
						d.AddParameter("@MediaEstimateKey", u.DBValue(selectedItem("MediaEstimateKey"), CLng(0)), 0, 0)
						d.AddParameter("@MediaWorksheetKey", u.DBValue(selectedItem("MediaWorksheetKey"), CLng(0)), 0, 0)
						d.AddParameter("@UserKey", userKey, 0, 0)
						d.AddParameter("@IO", u.OverrideBlank(criteria("InsertionOrders"), CLng(0), ""), 0, 0)
						d.AddParameter("@IOBeginDate", u.DBValue(criteria("IOBegin")), 0, 0)
						d.AddParameter("@IOEndDate", u.DBValue(criteria("IOEnd")), 0, 0)
						d.AddParameter("@BC", u.OverrideBlank(criteria("BroadcastOrders"), CLng(0), ""), 0, 0)
						d.AddParameter("@BCBeginDate", u.DBValue(criteria("BOBegin")), 0, 0)
						d.AddParameter("@BCEndDate", u.DBValue(criteria("BOEnd")), 0, 0)
						d.AddParameter("@Invoice", u.OverrideBlank(criteria("VendorInvoices"), CLng(0), ""), 0, 0)
						d.AddParameter("@UseInvoicePostingDate", u.OverrideBlank(criteria("UseInvoicePostingDate"), CLng(0), ""), 0, 0)
						d.AddParameter("@InvoiceBeginDate", u.DBValue(criteria("InvoiceBegin")), 0, 0)
						d.AddParameter("@InvoiceEndDate", u.DBValue(criteria("InvoiceEnd")), 0, 0)
						d.AddParameter("@ClientKey", u.DBValue(criteria("ClientKey"), CLng(0)), 0, 0)
						d.AddParameter("@ClientDivisionKey", u.DBValue(criteria("ClientDivisionKey"), CLng(0)), 0, 0)
						d.AddParameter("@ClientProductKey", u.DBValue(criteria("ClientProductKey"), CLng(0)), 0, 0)
						d.AddParameter("@CampaignKey", u.DBValue(criteria("CampaignKey"), CLng(0)), 0, 0)
						d.AddParameter("@MediaMarketKey", u.DBValue(criteria("MediaMarketKey"), CLng(0)), 0, 0)
						d.AddParameter("@PurchaseOrderNumber", u.DBValue(criteria("PurchaseOrderKey")), 0, 0)
						d.AddParameter("@TaskID", u.DBValue(criteria("TaskID")), 0, 0)
						d.AddParameter("@GLCompanyKey", u.OverrideBlank(criteria("GLCompanyKey"), CLng(-1), ""), 0, 0)
						d.AddParameter("@OfficeKey", u.OverrideBlank(criteria("OfficeKey"), CLng(-1), ""), 0, 0)
						d.AddParameter("@OpenOrdersOnlyOnInvoices", u.OverrideBlank(criteria("OpenOrdersOnlyOnInvoices"), CLng(0), ""), 0, 0)
						d.AddParameter("@Interactive", u.OverrideBlank(criteria("InteractiveOrders"), CLng(0), ""), 0, 0)
						d.AddParameter("@InteractiveBeginDate", u.DBValue(criteria("InteractiveBegin")), 0, 0)
						d.AddParameter("@InteractiveEndDate", u.DBValue(criteria("InteractiveEnd")), 0, 0)
						d.AddParameter("@CompanyMediaKey", u.DBValue(criteria("CompanyMediaKey"), CLng(0)), 0, 0)
						d.AddParameter("@OpenOrdersOnly", u.OverrideBlank(criteria("OpenOrdersOnly"), CLng(1), ""), 0, 0)
						d.AddParameter("@ParentClientKey", u.DBValue(criteria("ParentClientKey"), CLng(0)), 0, 0)

						d.ExecNonQuery("spMassBillingBillMediaSummary")

					Next
				Else

					' Detail rows are staged one at a time by entity. A row with no Entity is
					' treated as "Invoice".
					For Each selectedItem As ASObject In selectedItems
						d.CommandTimeOut = 1200

						d.RemoveParameters(False)
						d.AddParameter("@UserKey", userKey, 0, 0)
						d.AddParameter("@Entity", u.OverrideBlank(selectedItem("Entity"), "Invoice"), 0, 0)
						d.AddParameter("@EntityKey", u.OverrideBlank(selectedItem("EntityKey"), CLng(0), ""), 0, 0)
						d.AddParameter("@OpenOrdersOnlyOnInvoices", u.OverrideBlank(criteria("OpenOrdersOnlyOnInvoices"), CLng(0), ""), 0, 0)
						d.AddParameter("@OpenOrdersOnly", u.OverrideBlank(criteria("OpenOrdersOnly"), CLng(1), ""), 0, 0)

						d.ExecNonQuery("spMassBillingBillMediaDetail")

					Next

				End If
				d.CommandTimeOut = 1200
				d.RemoveParameters(False)
				d.AddParameter("@UserKey", userKey, 0, 0)
				' Maps the screen's OneInvoicePer choice onto the procedure's own codes: 0→3, 1→0,
				' 2→1, 3→2. A value outside 0 to 3 adds no @InvoiceBy parameter at all.
				Select Case u.OverrideBlank(criteria("OneInvoicePer"), CLng(0), "")
					Case CLng(0)
						d.AddParameter("@InvoiceBy", 3, 0, 0)
					Case CLng(1)
						d.AddParameter("@InvoiceBy", 0, 0, 0)
					Case CLng(2)
						d.AddParameter("@InvoiceBy", 1, 0, 0)
					Case CLng(3)
						d.AddParameter("@InvoiceBy", 2, 0, 0)
				End Select

				' Maps OneLineItemPer onto procedure rollup codes: 0→0, 1→5, 2→4, 3→6, 4→3, 5→8,
				' 6→10. Values outside 0 to 6 add no @Rollup parameter.
				Select Case u.OverrideBlank(criteria("OneLineItemPer"), CLng(0), "")
					Case CLng(0)
						d.AddParameter("@Rollup", 0, 0, 0)
					Case CLng(1)
						d.AddParameter("@Rollup", 5, 0, 0)
					Case CLng(2)
						d.AddParameter("@Rollup", 4, 0, 0)
					Case CLng(3)
						d.AddParameter("@Rollup", 6, 0, 0)
					Case CLng(4)
						d.AddParameter("@Rollup", 3, 0, 0)
					Case CLng(5)
						d.AddParameter("@Rollup", 8, 0, 0)
					Case CLng(6)
						d.AddParameter("@Rollup", 10, 0, 0)
				End Select

				' Media is always billed at 100% of actual; BillPercent is not read on this path.
				d.AddParameter("@PercentOfActual", CDbl(1), 0, 0)
				d.AddParameter("@InvoiceDate", u.OverrideBlank(criteria("InvoiceDate"), Today, ""), 0, 0)
				d.AddParameter("@PostingDate", u.OverrideBlank(criteria("PostingDate"), Today, ""), 0, 0)
				d.AddParameter("@DefaultClassKey", u.DBValue(criteria("DefaultClassKey"), CLng(0)), 0, 0)
				d.AddParameter("@DefaultOfficeKey", u.DBValue(IIf(criteria("OfficeKey") < 0, 0, criteria("OfficeKey")), CLng(0)), 0, 0)
				d.AddParameter("@CreateAsApproved", u.OverrideBlank(criteria("CreateAsApproved"), CLng(0), ""), 0, 0)

				d.ExecNonQuery("spMassBillingBillMedia")

				If errors.Count > 0 Then
					appendError("One or more Invoices could not be created", "row", "", "")
				End If

				' These checks read the return value of the final spMassBillingBillMedia call
				' only. The staging calls in the loops are not checked.
				If d.ReturnValue < CLng(0) Then
					appendError("An invoice could not be created, error: " & CStr(d.ReturnValue), "row", "", "")
				End If

				' A return value of 2 is not negative, so it gets its own message.
				If d.ReturnValue = CLng(2) Then
					appendError("Missing Media Estimate", "row", "", "")
				End If

				' Both drops come before the refresh, because searchMedia would fail to create
				' #tMediaMassBillingDetail while it still exists on this session.
				d.ExecNonQuery(CommandType.Text, "DROP TABLE #tProcWIPKeys", True)
				d.ExecNonQuery(CommandType.Text, "DROP TABLE #tMediaMassBillingDetail", True)

			Catch ex As Exception
				appendError(ex.Message, "row", "", "")
			End Try

			addTable(searchMedia(criteria, True), "table", "")

		End Sub

		''' <summary>
		''' OneInvoicePer falls back to 1 here, so an unset value bills each retainer on its own.
		''' Values 2 and above group retainers by client (2) or by top-level client (anything else),
		''' and the procedure receives invoiceBy - 1.
		''' </summary>
		Private Sub billRetainer(ByVal criteria As ASObject)

			Dim invoiceBy As Integer = CInt(u.OverrideBlank(criteria("OneInvoicePer"), CLng(1), ""))
			Dim selectedItems As Array = criteria("selectedItems")
			Dim selectedItem As ASObject
			Dim sKey As String = ""
			Dim sSql As String = ""

			If invoiceBy = 1 Then   'one retainer per invoice

				Try

					' Each retainer is billed with @ClientKey set to null and a single key in
					' @RetainerKeys. A negative return value is recorded in errors under that
					' RetainerKey.
					For Each selectedItem In selectedItems

						d.RemoveParameters(False)
						d.AddParameter("@CompanyKey", companyKey, 0, 0)
						d.AddParameter("@ClientKey", DBNull.Value, 0, 0)
						d.AddParameter("@RetainerKeys", selectedItem("RetainerKey"), 0, 0)
						' Always evaluates to 0 on this branch, since invoiceBy is 1.
						d.AddParameter("@InvoiceBy", CLng(u.OverrideBlank(criteria("OneInvoicePer"), CLng(1), "")) - 1, 0, 0)
						d.AddParameter("@ThruDate", u.DBValue(criteria("EndDate")), 0, 0)
						d.AddParameter("@InvoiceDate", u.OverrideBlank(criteria("InvoiceDate"), Today, ""), 0, 0)
						d.AddParameter("@PostingDate", u.OverrideBlank(criteria("PostingDate"), Today, ""), 0, 0)
						d.AddParameter("@DefaultClassKey", u.DBValue(criteria("DefaultClassKey"), CLng(0)), 0, 0)
						d.AddParameter("@CreateAsApproved", u.OverrideBlank(criteria("CreateAsApproved"), CLng(0), ""), 0, 0)
						d.AddParameter("@WJAPP", 0, 0, 0)
						d.AddParameter("@UserKey", userKey, 0, 0)

						d.ExecNonQuery("spMassBillingBillRetainer")
						If d.ReturnValue < CLng(0) Then
							errors.Add(selectedItem("RetainerKey"), getErrorMessage(d.ReturnValue))
						End If

					Next

					If errors.Count > 0 Then
						appendError("One or more Invoices could not be created", "row", "", "")
					End If
				Catch ex As Exception
					appendError(ex.Message, "row", "", "")
				End Try

			Else

				' Joins the safeKey-parsed retainer keys with commas and no parentheses. Example:
				' 4 and 9 give "4,9". The SQL below adds the parentheses itself.
				For Each selectedItem In selectedItems
					If Len(sKey) > 0 Then
						sKey = sKey & "," & safeKey(selectedItem("RetainerKey"))
					Else
						sKey = safeKey(selectedItem("RetainerKey"))
					End If
				Next

				If Len(sKey) > 0 Then

					If invoiceBy = 2 Then   'one client per invoice
						sSql = "SELECT DISTINCT ClientKey FROM tRetainer (NOLOCK) WHERE CompanyKey = "
						sSql = sSql & companyKey & " AND RetainerKey IN (" & sKey & ")"
					Else
						' Same parent-company rollup as billProduction: a NULL or 0
						' ParentCompanyKey keeps the client itself, so each top-level client
						' appears once.
						sSql = "  SELECT DISTINCT"
						sSql &= " CASE "
						sSql &= " WHEN  client.ParentCompanyKey IS NULL THEN client.CompanyKey "
						sSql &= " WHEN  client.ParentCompanyKey = 0     THEN client.CompanyKey "
						sSql &= " ELSE  client.ParentCompanyKey "
						sSql &= " END  AS ClientKey "
						sSql &= " FROM  tRetainer r (NOLOCK) "
						sSql &= " INNER JOIN tCompany client (NOLOCK) ON r.ClientKey = client.CompanyKey "
						sSql &= " WHERE r.CompanyKey = " & companyKey
						sSql &= " AND r.RetainerKey IN (" & sKey & ")"
					End If
					d.RemoveParameters(False)
					Dim ClientView As DataView = d.ExecuteDataView(CommandType.Text, sSql)
					' If the query returned no rows, nothing is billed and no message is added on
					' this branch.
					If d.Populated Then
						Dim ClientKey As Long
						For Each row As DataRowView In ClientView

							' A NULL ClientKey becomes 0 and is still passed to the procedure.
							ClientKey = u.OverrideNull(row("ClientKey"), CLng(0))

							d.RemoveParameters(False)
							d.AddParameter("@CompanyKey", companyKey, 0, 0)
							d.AddParameter("@ClientKey", ClientKey, 0, 0)
							' Every client call gets the full key list; @ClientKey is what tells
							' the calls apart. With OneInvoicePer 2 the procedure gets @InvoiceBy
							' 1, and with 3 it gets 2.
							d.AddParameter("@RetainerKeys", sKey, 0, 0)
							d.AddParameter("@InvoiceBy", invoiceBy - 1, 0, 0)
							d.AddParameter("@ThruDate", u.DBValue(criteria("EndDate")), 0, 0)
							' The invoice and posting dates go through a different AddParameter
							' overload here, with an explicit SmallDateTime type.
							d.AddParameter("@InvoiceDate", SqlDbType.SmallDateTime, u.OverrideBlank(criteria("InvoiceDate"), Today, ""))
							d.AddParameter("@PostingDate", SqlDbType.SmallDateTime, u.OverrideBlank(criteria("PostingDate"), Today, ""))
							d.AddParameter("@DefaultClassKey", u.DBValue(criteria("DefaultClassKey"), CLng(0)), 0, 0)
							d.AddParameter("@CreateAsApproved", u.OverrideBlank(criteria("CreateAsApproved"), CLng(0), ""), 0, 0)
							d.AddParameter("@WJAPP", 0, 0, 0)
							d.AddParameter("@UserKey", userKey, 0, 0)
							d.ExecNonQuery("spMassBillingBillRetainer")
							' Failures on this branch add a message directly instead of an errors
							' entry. An exception here has no Try around it in this method.
							If d.ReturnValue < CLng(0) Then
								appendError("One or more Invoices could not be created", "row", "", "")
							End If
						Next
					End If

				End If

			End If

			addTable(searchRetainer(criteria, True), "table", "")

		End Sub

		''' <summary>
		''' Calls sptProjectRollupUpdate once for each selected project, with the same fixed flag
		''' values every time. A blank ProjectKey is passed as 0.
		''' </summary>
		Private Sub projectRollup(ByVal selectedItems As Array)
			Dim projectKey As Long
			For Each selectedItem As Object In selectedItems
				projectKey = u.OverrideBlank(selectedItem("ProjectKey"), CLng(0), "")
				d.RemoveParameters(False)
				d.AddParameter("@ProjectKey", projectKey, 0, 0)
				d.AddParameter("@TranType", CInt(6), 0, 0)
				d.AddParameter("@BaseRollup", CInt(0), 0, 0)
				d.AddParameter("@Approved", CInt(0), 0, 0)
				d.AddParameter("@Unbilled", CInt(1), 0, 0)
				d.AddParameter("@WriteOff", CInt(0), 0, 0)
				d.ExecNonQuery(CommandType.StoredProcedure, "sptProjectRollupUpdate", True)
			Next
		End Sub

		''' <summary>
		''' Returns the canonical decimal text of an integer key, or "" when the value does not
		''' parse as a Long. " 42" gives "42" and "007" gives "7". "12a" gives "", so only digits
		''' and an optional sign reach the IN lists built from this.
		''' </summary>
		Private Function safeKey(ByVal value As Object) As String
			Dim key As Long
			If Long.TryParse(u.OverrideBlank(value, ""), key) Then Return key.ToString
			Return ""
		End Function

		''' <summary>
		''' Turns a negative return code from a billing procedure into text. Only -100, -101, -1000,
		''' -25 and -5 are mapped. Any other code leaves message unassigned, so Nothing is stored as
		''' that item's message.
		''' </summary>
		Private Function getErrorMessage(ByVal ReturnCode As Long) As String
			Dim message As String
			Select Case ReturnCode
				Case CLng(-100)
					message = "Some transactions have been billed"
				Case CLng(-101)
					message = "Some transactions are on a billing worksheet"
				Case CLng(-1000)
					message = "A company is required on the project "
				Case CLng(-25)
					message = "No client was found on the project"
				Case CLng(-5)
					message = "The invoice record itself could not be created"
			End Select

			Return message
		End Function

#End Region

	End Class
End Namespace
