' Serves a remote pay-vouchers screen. loadModule sends setup values, the home currency and lookup
' lists. getSelectList returns posted, unpaid, not-on-hold vouchers that match the client's search
' object. createPayments and createCreditCardCharge turn the chosen vouchers into cash payments or
' credit card charges: they load the selected rows into the session temp table #tVoucherSelect on
' one open connection, then call a stored procedure on that same connection. Each public method
' starts with initRequest, which fills parms, and returns the shared response, usually through
' setResponse.
Imports com.TheSilentGroup
Imports GALTEVIO.Framework
Imports AppUtils

Namespace WJAPP.Modules.Purchasing
	Public Class PayVouchers : Inherits GALTEVIO.Framework.RemoteObjectHandler

		''' <summary>
		''' Sends the screen setup in one call. A user without the purch_editpayment right gets the
		''' access-denied response and nothing is loaded.
		''' </summary>
		Public Function loadModule(ByVal request As Fluorine.ASObject) As Fluorine.ASObject

			If Not initRequest(request, True, False) Then Return response

			If Not hasRight("purch_editpayment") Then Return setResponseAccessDenied()

			Dim sectionNames As String = "adminUserSettings"
			sectionNames &= ",purch_usecreditcard"
			Dim columnNames As String = "UseClass,RequireClasses,DefaultClassKey,DefaultClassID,DefaultClassName"
			columnNames &= ",UseOffice,RequireOffice,RequireOfficeOnHeaders,UseDepartment,RequireDepartment,RequireTasks,UseItems,UseSplitItemsByQuantity"
			columnNames &= ",UseGLCompany,RequireGLCompany,DefaultGLCompanyKey,DefaultGLCompanyID,DefaultGLCompanyName,RestrictToGLCompany"
			columnNames &= ",DefaultCashAccountKey,DefaultCashAccountNumber,DefaultCashAccountName,DefaultCashCurrencyID"
			columnNames &= ",MultiCurrency,CurrencyID"
			columnNames &= ",FirstMonth"
			packageSetup(data, "", sectionNames, columnNames, "payvouchers")

			db.RemoveParameters()
			db.AddParameter("@companyKey", Me.companyKey)

			' The inner join drops the row when the preferred currency has no tCurrency match, so
			' HomeCurrency can come back as an empty table.
			Dim sql As String = "select t.CurrencyID , c.Description"
			sql &= " from tPreference t"
			sql &= " inner join tCurrency c (nolock) on c.CurrencyID = t.CurrencyID "
			sql &= " where t.CompanyKey = @companyKey"

			Dim homeCUrrency As DataTable = db.ExecuteDataTable(CommandType.Text, sql)
			addTable(homeCUrrency, "HomeCurrency")

			data("lists") = New Fluorine.ASObject
			' parms("lists") holds list names separated by pipes. For example, "A|B" gives two
			' spInitLoad calls, and each result is stored in data("lists") under its own name.
			Dim selectLists() As String = CStr(parms("lists")).Split("|")
			For i As Int32 = 0 To selectLists.Length - 1
				Dim selectList As String = selectLists(i)
				' Parameters are cleared on every pass because each list is a separate procedure
				' call with its own @List and CheckTime_<name> value.
				db.RemoveParameters()
				db.AddParameter("@List", selectList)
				db.AddParameter("@CheckTime", DBValue(OverrideBlank(parms("CheckTime_" & selectLists(i)))))
				db.AddParameter("@CompanyKey", Me.companyKey)
				db.AddParameter("@UserKey", Me.userKey)
                dt = db.ExecuteDataTable("spInitLoad")
                If selectLists(i) = "tCurrencyCompany" Then

                    If homeCUrrency.Rows.Count > 0 Then
                        ' Appends the home currency to the company currency list so it can be
                        ' chosen. Values are added by column position, so the list's first two
                        ' columns must accept CurrencyID and then Description. Nothing is added
                        ' when HomeCurrency is empty.
                        dt.Rows.Add(homeCUrrency.Rows(0).Item("CurrencyID"), homeCUrrency.Rows(0).Item("Description"))
                    End If
                    ' Only this list is reshaped through packageLookupList on its Description and
                    ' CurrencyID columns; every other list goes to the client as the raw table.
                    data("lists").Add(selectLists(i), WJAPP.Framework.LookupUtils.packageLookupList(dt, "Description", "CurrencyID"))

                Else
                    data("lists").Add(selectLists(i), dt)
                End If

            Next

			Return setResponse()

		End Function

		''' <summary>
		''' Builds one SQL select from the search object, adding a condition and parameter only for
		''' each filter the client set. It then appends an ORDER BY from up to three numbered sort
		''' choices; if any sort choice is invalid, the query does not run.
		''' </summary>
		Public Function getSelectList(ByVal request As Fluorine.ASObject) As Fluorine.ASObject

			Dim sql As String
			Dim orderBy As String = ""
			Dim pb1099Only As Boolean = False
			Dim orderByFields As New Hashtable

			If Not initRequest(request, True, False) Then Return response

			Dim search As Fluorine.ASObject = parms("search")

			' OverrideBlank turns blank search values into 0, and most filters below apply only to
			' keys above 0, so 0 means no filter.
			Dim vendorKey As Long = OverrideBlank(search("VendorKey"), 0, "")
			Dim companyTypeKey As Long = OverrideBlank(search("CompanyTypeKey"), 0, "")
			Dim classKey As Long = OverrideBlank(search("ClassKey"), 0, "")
			Dim GLCompanyKey As Long = OverrideBlank(search("GLCompanyKey"), 0, "")
			Dim APAccountKey As Long = OverrideBlank(search("APAccountKey"), 0, "")
			Dim billedToClientOpt As Long = OverrideBlank(search("BilledToClient"), 0, "")
			Dim markedAsBilledOpt As Long = OverrideBlank(search("MarkedAsBilled"), 0, "")
			Dim paidByClientOpt As Long = OverrideBlank(search("PaidByClient"), 0, "")
			Dim postedOnlyOpt As Long = OverrideBlank(search("PostedOnly"), 0, "")
			Dim ccAcceptedOpt As Long = OverrideBlank(search("CCAccepted"), 0, "")
			Dim ccNotAcceptedOpt As Long = OverrideBlank(search("CCNotAccepted"), 0, "")
			Dim vcardAcceptedOpt As Long = OverrideBlank(search("VCardAccepted"), 0, "")
			Dim vcardNotAcceptedOpt As Long = OverrideBlank(search("VCardNotAccepted"), 0, "")
			Dim achAcceptedOpt As Long = OverrideBlank(search("ACHEnabled"), 0, "")
			Dim achNotAcceptedOpt As Long = OverrideBlank(search("ACHNotEnabled"), 0, "")
			Dim filterCCAccountKey As Long = OverrideBlank(search("FilterCCAccountKey"), 0, "")
			' A missing DueByDate converts to Date.MinValue, which the due-date check below treats
			' as no filter.
			Dim dueByDate As Date = search("DueByDate")
			Dim restrictToGLCompany As Int32 = OverrideBlank(search("RestrictToGLCompany"), 0, "")
			' The payment date defaults to today and decides whether the early-payment discount
			' still applies.
			Dim paymentDate As Date = OverrideNull(search("PaymentDate"), Me.Today)
			Dim orderBy1 As String = OverrideBlank(search("OrderBy1"), 0, "").ToString()
			Dim orderBy2 As String = OverrideBlank(search("OrderBy2"), 0, "").ToString()
			Dim orderBy3 As String = OverrideBlank(search("OrderBy3"), 0, "").ToString()
			Dim multiCurrency As Int32 = OverrideBlank(search("MultiCurrency"), 0, "")
			Dim filterCurrencyID As String = OverrideBlank(search("FilterCurrencyID"), "")
			'expense report
			Dim expenseReceipt As Int32 = OverrideBlank(search("ExpenseReport"), 0, "")

			Dim clientKey As Long = OverrideBlank(search("ClientKey"), 0, "")
			Dim postingStartDate As String = OverrideBlank(search("PostingStartDate"), "")
			Dim postingEndDate As String = OverrideBlank(search("PostingEndDate"), "")
			' These two exact strings are treated as empty bounds. This matters because the
			' posting-date filter further down runs only when an end date remains.
			If postingStartDate = "01/02/1900" Then
				postingStartDate = ""
			End If
			If postingEndDate = "01/01/2079" Then
				postingEndDate = ""
			End If

			db.RemoveParameters()
            db.AddParameter("@companyKey", Me.companyKey)
            Dim homeCurrency As String
            ' Vouchers with no currency are shown in the home currency. ISNULL covers a null
            ' preference value, and OverrideNull turns a null scalar into an empty string for
            ' @homeCurrency.
            sql = "select ISNULL(CurrencyID, 'USD')"
            sql &= " from tPreference t"
            sql &= " where t.CompanyKey = @companyKey"

            homeCurrency = db.ExecScalar(CommandType.Text, sql)
            db.RemoveParameters()
            db.AddParameter("@companyKey", Me.companyKey)
            db.AddParameter("@userKey", Me.userKey.ToString)
            db.AddParameter("@paymentDate", paymentDate)
            db.AddParameter("@homeCurrency", OverrideNull(homeCurrency, ""))

			' DISTINCT is needed because the left join to tUserGLCompanyAccess can return one row
			' per user who has access to the voucher's GL company.
			sql = "Select distinct vv.VoucherKey, vv.VendorName, vv.VendorID, vv.VoucherID, vv.ClassName, vv.ClassID, vv.ACHEnabled" & vbCrLf
			sql &= ", vv.InvoiceNumber, vv.InvoiceDate, vv.DiscountDate, vv.DueDate, vv.VoucherDescription,vv.DateCreated,vv.DateReceived" & vbCrLf
			sql &= ", vv.ClientName, vv.ClientID" & vbCrLf
			sql &= ", vv.GLCompanyName, vv.GLCompanyID, isnull(vv.CurrencyID,@homeCurrency) As CurrencyID , ct.CompanyTypeName " & vbCrLf
			' Open amount is total minus paid; for example, a 500 total with 200 paid gives 300.
			' The WHERE clause keeps only rows where this is not 0, so credits with a negative
			' open amount stay in.
			sql &= ", isnull(vv.VoucherTotal,0) - isnull(vv.AmountPaid,0) As OpenAmount" & vbCrLf
			sql &= ", isnull(vv.VoucherTotal,0) - isnull(vv.AmountPaid,0) As OriginalOpenAmount" & vbCrLf
			' The discount applies when invoice date plus TermsDays is later than the payment
			' date, and equals the total times TermsPercent rounded to cents. For example, total
			' 1000, 2 percent and 10 days, invoiced 1 March: paying 5 March gives 20.00, since 11
			' March is later; paying 12 March gives 0.
			sql &= ", Case When DATEADD(dd, ISNULL(vv.TermsDays, 0), vv.InvoiceDate) > @paymentDate Then" & vbCrLf
			sql &= " ROUND(ISNULL(vv.VoucherTotal, 0) * (ISNULL(vv.TermsPercent, 0) / 100.0), 2) " & vbCrLf
			sql &= " Else 0 End As DiscountAmount" & vbCrLf
			' Exclude1099 always starts at 0 here; createPayments later reads back whatever the
			' client sends in this column.
			sql &= ",0 As Exclude1099 " & vbCrLf
			' PaidByClient is 1 when any detail line of the voucher has a DatePaidByClient.
			sql &= ", Case When (" & vbCrLf
			sql &= "        Select COUNT(*) FROM tVoucherDetail vd (nolock) " & vbCrLf
			sql &= "        WHERE vd.VoucherKey = vv.VoucherKey And vv.Status = 4 And vd.DatePaidByClient Is Not NULL " & vbCrLf
			sql &= ") > 0 Then 1 Else 0 End As PaidByClient " & vbCrLf
			' BilledToClient is 1 when any detail line, or the purchase order line it came from,
			' has an InvoiceLineKey above 0. The two counts are added so either source is enough.
			sql &= ", Case When (" & vbCrLf
			sql &= "    (" & vbCrLf
			sql &= "    Select COUNT(*) FROM tVoucherDetail vd (nolock) " & vbCrLf
			sql &= "    WHERE vd.VoucherKey = vv.VoucherKey And vv.Status = 4 And vd.InvoiceLineKey > 0 " & vbCrLf
			sql &= "    )" & vbCrLf
			sql &= "    + " & vbCrLf
			sql &= "    (" & vbCrLf
			sql &= "    Select COUNT(*) FROM tVoucherDetail vd (nolock) " & vbCrLf
			sql &= "         inner join tPurchaseOrderDetail pod (nolock) On pod.PurchaseOrderDetailKey  =vd.PurchaseOrderDetailKey " & vbCrLf
			sql &= "    WHERE vd.VoucherKey = vv.VoucherKey And vv.Status = 4 And pod.InvoiceLineKey > 0 " & vbCrLf
			sql &= "    )" & vbCrLf
			sql &= ") > 0 Then 1 Else 0 End As BilledToClient " & vbCrLf
			sql &= " from vVoucher vv" & vbCrLf
			sql &= " left outer join tUserGLCompanyAccess gla (nolock) On vv.GLCompanyKey = gla.GLCompanyKey" & vbCrLf
			sql &= " left outer join tCompany c (nolock) On vv.VendorKey = c.CompanyKey" & vbCrLf
			sql &= " LEFT JOIN tCompanyType ct (nolock) On vv.CompanyTypeKey = ct.CompanyTypeKey" & vbCrLf
			' Every row must belong to this company, not be on hold, have a nonzero open amount,
			' have Status 4 and not be a credit card voucher.
			sql &= " Where vv.CompanyKey = @companyKey" & vbCrLf
			sql &= " And ISNULL(vv.OnHold,0) = 0 " & vbCrLf
			sql &= " And (isnull(vv.VoucherTotal,0) - isnull(vv.AmountPaid,0)) <> 0" & vbCrLf
			sql &= " And vv.Status = 4 And vv.CreditCard = 0" & vbCrLf

			' With RestrictToGLCompany set to 1, only GL companies for which the current user has
			' an access row are returned.
			If restrictToGLCompany = 1 Then sql &= " And gla.UserKey = @userKey" & vbCrLf
			' A blank GL company key becomes 0, which matches vouchers with no GL company through
			' ISNULL; only a negative key skips this filter.
			If GLCompanyKey >= 0 Then
				db.AddParameter("@glCompanyKey", GLCompanyKey)
				sql &= " And ISNULL(vv.GLCompanyKey,0) = @glCompanyKey" & vbCrLf
			End If

			If vendorKey > 0 Then
				db.AddParameter("@vendorKey", vendorKey)
				sql &= " And vv.VendorKey = @vendorKey" & vbCrLf
			End If
			If companyTypeKey > 0 Then
				db.AddParameter("@companyTypeKey", companyTypeKey)
				sql &= " And vv.CompanyTypeKey = @companyTypeKey" & vbCrLf
			End If
			If dueByDate <> Date.MinValue Then
				db.AddParameter("@dueDate", dueByDate)
				sql &= " And vv.DueDate <= @dueDate" & vbCrLf
			End If

			If classKey > 0 Then
				db.AddParameter("@classKey", classKey)
				sql &= " And vv.ClassKey = @classKey" & vbCrLf
			End If

			If APAccountKey > 0 Then
				db.AddParameter("@APAccountKey", APAccountKey)
				sql &= " And vv.APAccountKey = @APAccountKey" & vbCrLf
			End If

			If postedOnlyOpt = 1 Then
				sql &= " And vv.Posted = 1 " & vbCrLf
			End If

			'Credit Card Accepted Option
			If Not (ccAcceptedOpt = 1 And ccNotAcceptedOpt = 1) Then
				' Each vendor option pair (card, virtual card, ACH) works the same way. Checking
				' both or neither adds no filter; checking one keeps vendors with that flag at 1
				' or at 0, and a missing vendor flag counts as 0.
				If ccAcceptedOpt = 1 Then
					sql &= " And ISNULL(c.CCAccepted, 0) = 1 " & vbCrLf
				End If
				If ccNotAcceptedOpt = 1 Then
					sql &= " And ISNULL(c.CCAccepted, 0) = 0 " & vbCrLf
				End If
			End If

			'Virtual Card Accepted Option
			If Not (vcardAcceptedOpt = 1 And vcardNotAcceptedOpt = 1) Then
				If vcardAcceptedOpt = 1 Then
					sql &= " And ISNULL(c.VCardAccepted, 0) = 1 " & vbCrLf
				End If
				If vcardNotAcceptedOpt = 1 Then
					sql &= " And ISNULL(c.VCardAccepted, 0) = 0 " & vbCrLf
				End If
			End If
			'ACH Enabled
			If Not (achAcceptedOpt = 1 And achNotAcceptedOpt = 1) Then
				If achAcceptedOpt = 1 Then
					sql &= " And ISNULL(c.ACHEnabled, 0) = 1 " & vbCrLf
				End If
				If achNotAcceptedOpt = 1 Then
					sql &= " And ISNULL(c.ACHEnabled, 0) = 0 " & vbCrLf
				End If
			End If
			'Filter by CC Account
			If filterCCAccountKey > 0 Then
				db.AddParameter("@CCAccountKey", filterCCAccountKey)
				sql &= " And c.CCAccountKey = @CCAccountKey" & vbCrLf
			End If

			'Billed To Client Option
			'Marked as Billed Option
			'Paid by Client Option
			If billedToClientOpt = 1 Or paidByClientOpt = 1 Or markedAsBilledOpt = 1 Then
				' When any of the three billing options is set, a voucher-key subquery opens here.
				' The conditions below use its vd and pod aliases, so they must stay before the
				' closing bracket appended further down.
				sql &= " And vv.VoucherKey In (Select v.VoucherKey from tVoucher v (nolock)" & vbCrLf
				sql &= " inner join tVoucherDetail vd (nolock) On v.VoucherKey = vd.VoucherKey" & vbCrLf
                sql &= " left join tPurchaseOrderDetail pod (nolock) On vd.PurchaseOrderDetailKey = pod.PurchaseOrderDetailKey " & vbCrLf
                sql &= " where v.CompanyKey = @companyKey And v.Status = 4 " & vbCrLf
            End If

			'Billed To Client
			If billedToClientOpt = 1 And markedAsBilledOpt = 0 Then
                ' With only Billed set, a voucher qualifies if a detail line or its purchase order
                ' line has an invoice line.
                sql &= " And (ISNULL(vd.InvoiceLineKey,0) > 0  Or ISNULL(pod.InvoiceLineKey,0) > 0 ) " & vbCrLf
            End If

			'Marked As Billed
			If billedToClientOpt = 0 And markedAsBilledOpt = 1 Then
                ' With only Marked as Billed set, the detail line's InvoiceLineKey must be 0 and
                ' its purchase order line must have no invoice line.
                sql &= " And vd.InvoiceLineKey = 0 And ISNULL(pod.InvoiceLineKey,0) = 0 " & vbCrLf
            End If

			' With both options set, any detail line with a non-null InvoiceLineKey qualifies, as
			' does any purchase order line with an invoice line.
			If billedToClientOpt = 1 And markedAsBilledOpt = 1 Then
                sql &= " And (vd.InvoiceLineKey Is Not null Or ISNULL(pod.InvoiceLineKey,0) > 0 ) " & vbCrLf
            End If

			'Paid by Client
			If paidByClientOpt = 1 Then
				' Paid by Client also admits vouchers with a negative total, even without a paid
				' date.
				sql &= " And (vd.DatePaidByClient Is Not null Or vv.VoucherTotal < 0) " & vbCrLf
			End If
			' Closes the subquery under the same condition that opened it, so the parentheses
			' balance.
			If billedToClientOpt = 1 Or paidByClientOpt = 1 Or markedAsBilledOpt = 1 Then
				sql &= " ) " & vbCrLf
			End If
			'Expense Report filter
			If expenseReceipt > -1 Then
				' A blank ExpenseReport value becomes 0, which keeps only vouchers with
				' ExpenseReceipt = 0. A value of -1 leaves this filter off, and 1 keeps vouchers
				' above 0.
				If expenseReceipt = 1 Then
					sql &= " and vv.ExpenseReceipt > 0  " & vbCrLf
				Else
					sql &= " and vv.ExpenseReceipt = 0 " & vbCrLf
				End If
			End If

			'Client filter
			If clientKey > 0 Then
				' Vouchers with no project client count as 0 and so never match a positive client
				' key.
				db.AddParameter("@clientKey", clientKey)
				sql &= " and ISNULL(vv.ProjectClientKey, 0) = @clientKey" & vbCrLf
			End If

			' Posting dates are passed as strings and filter only when an end date is present;
			' both bounds are inclusive.
			If Len(postingEndDate) > 0 Then
				db.AddParameter("@postingEndDate", postingEndDate)
				db.AddParameter("@postingStartDate", postingStartDate)
				sql &= " and vv.PostingDate <= @postingEndDate and vv.PostingDate >= @postingStartDate" & vbCrLf
			End If

			' Sort choices arrive as the strings "1" to "9" and map to these columns; any other
			' first choice is an error.
			orderByFields.Add("1", "vv.VendorName")
			orderByFields.Add("2", "vv.VendorID")
			orderByFields.Add("3", "vv.ClientName")
			orderByFields.Add("4", "vv.ClientID")
			orderByFields.Add("5", "vv.InvoiceNumber")
			orderByFields.Add("6", "vv.InvoiceDate")
			orderByFields.Add("7", "vv.DueDate")
			orderByFields.Add("8", "OpenAmount")
			orderByFields.Add("9", "CompanyTypeName")


			' For example, OrderBy1 "7" and OrderBy2 "8" give " ORDER BY vv.DueDate, OpenAmount".
			' Picking the same column twice appends an error instead.
			If orderByFields.ContainsKey(orderBy1) Then
				orderBy = " ORDER BY " & orderByFields(orderBy1)
			Else
				appendError("The 1st 'Order By' sort selection is not a recognized field.")
			End If
			' A second or third choice of 0 means none. Any other value must be a known key whose
			' column is not already in the ORDER BY text.
			If orderBy2 <> 0 Then
				If orderByFields.ContainsKey(orderBy2) Then
					If Not orderBy.Contains(orderByFields(orderBy2)) Then
						orderBy &= ", " & orderByFields(orderBy2)
					Else
						Me.appendError("The 2nd 'Order By' sort field is already being used.")
					End If
				Else
					appendError("The 2nd 'Order By' sort selection is not a recognized field.")
				End If
			End If
			If orderBy3 <> 0 Then
				If orderByFields.ContainsKey(orderBy3) Then
					If Not orderBy.Contains(orderByFields(orderBy3)) Then
						orderBy &= ", " & orderByFields(orderBy3)
					Else
						Me.appendError("The 3rd 'Order By' sort field is already being used.")
					End If
				Else
					appendError("The 3rd 'Order By' sort selection is not a recognized field.")
				End If
			End If
			' If any sort choice produced an error, the response goes back here without running
			' the query.
			If Me.errorsExist Then Return setResponse()

			Dim vouchers As DataTable = db.ExecuteDataTable(CommandType.Text, sql & orderBy)
			addTable(vouchers, "vouchers")

			Return setResponse()


		End Function
		''' <summary>
		''' Turns the selected vouchers into cash payments through sptPaymentProcessSelection, after
		''' the same right check used by loadModule. Failures come back as row errors, and no table
		''' is returned.
		''' </summary>
		Public Function createPayments(ByVal request As Fluorine.ASObject) As Fluorine.ASObject

			If Not initRequest(request, True, False) Then Return response
			If Not hasRight("purch_editpayment") Then Return setResponseAccessDenied()
			Dim dbManager As New DBSession
			dbManager.Load("user", Me.userKey)
			Dim vouchers As System.Array = CType(parms("vouchers"), System.Array)
			Dim search As Fluorine.ASObject = parms("search")
			Dim cashAccountKey As Long = OverrideBlank(search("CashAccountKey"), 0, "")
			Dim vendorKey As Long = OverrideBlank(search("VendorKey"), 0, "")
			Dim financeAccountKey As Long = OverrideBlank(search("FinanceAccountKey"), 0, "")
			Dim financeCharge As Double = OverrideBlank(search("FinanceCharge"), 0.0, "", 2)
			Dim totalAmountToPay As Double = OverrideBlank(search("TotalAmountToPay"), 0.0, "", 2)
			Dim paymentDate As Date = OverrideBlank(search("PaymentDate"), "")
			Dim classKey As Long = OverrideBlank(search("ClassKey"), 0, "")
			Dim fin As New Functions
			Dim requireClasses As Long = OverrideNull(fin.GetPreference(companyKey, "RequireClasses"), 0)
			Dim classReq As String = ""

			' When the company preference RequireClasses is 1, a class key of 0 ends the request
			' with an error before any database work.
			If requireClasses = 1 And classKey = 0 Then
				Me.appendError("A Class is required", "row")
				Return setResponse()
			End If

			' The connection stays open until the Finally block because #tVoucherSelect is a
			' session temp table; a new connection would not see it when the procedure runs.
			db.AutoCloseConnection = False

			Try
			db.RemoveParameters()
			db.ExecNonQuery(CommandType.Text, "create table #tVoucherSelect (VoucherKey int, GLCompanyKey int null, VendorKey int NULL, OnePaymentPerVoucher int NULL, Amount money, Discount money, Exclude1099 money)", True)

			' Each selected row supplies its key, open amount, discount and Exclude1099, with
			' blanks becoming 0. Only those four temp-table columns are filled here.
			For Each voucher As Object In vouchers
				Dim voucherKey As Long = OverrideBlank(voucher("VoucherKey"), 0, "")
				Dim openAmount As Double = OverrideBlank(voucher("OpenAmount"), 0.0, "", 2)
				Dim discountAmount As Double = OverrideBlank(voucher("DiscountAmount"), 0.0, "", 2)
				Dim Exclude1099 As Double = OverrideBlank(voucher("Exclude1099"), 0.0, "", 2)

				db.RemoveParameters()
				db.AddParameter("@voucherKey", voucherKey)
				db.AddParameter("@openAmount", openAmount)
				db.AddParameter("@discountAmount", discountAmount)
				db.AddParameter("@Exclude1099", Exclude1099)
				db.ExecNonQuery(CommandType.Text, "insert #tVoucherSelect (VoucherKey,Amount,Discount,Exclude1099) values (@voucherKey, @openAmount,@discountAmount,@Exclude1099)", True)
			Next

			db.RemoveParameters()
			db.AddParameter("@CompanyKey", SqlDbType.Int, Me.companyKey)
			db.AddParameter("@CashAccountKey", SqlDbType.Int, cashAccountKey)
			db.AddParameter("@PaymentDate", SqlDbType.SmallDateTime, paymentDate)
			db.AddParameter("@ClassKey", SqlDbType.Int, DBValue(classKey, 0))
            db.AddParameter("@WJApp", SqlDbType.Int, 1)
			' The procedure works from the rows in #tVoucherSelect together with the cash account,
			' payment date and class passed here.
			db.ExecNonQuery("sptPaymentProcessSelection")
			' Codes -1 to -5 are sent back as the bare code text; any other negative value gets a
			' generic message that includes the code.
			If db.ReturnValue < 0 Then
				Select Case db.ReturnValue
					Case -5 : appendError("-5", "row")
					Case -4 : appendError("-4", "row")
					Case -3 : appendError("-3", "row")
					Case -2 : appendError("-2", "row")
					Case -1 : appendError("-1", "row")
					Case Else
						Me.appendError("A payment could not be created " & db.ReturnValue, "row")
				End Select
			End If

			Finally
				' Runs even when an insert or the procedure throws, so the connection held open
				' above is released.
				db.CloseConnection()
			End Try

			Return setResponse()


		End Function

		''' <summary>
		''' Works like createPayments but charges the vouchers to a credit card account through
		''' sptVoucherProcessPaymentList. On success it writes one "Credit Card Charge" event per
		''' voucher, using a DBSession loaded for the current user.
		''' </summary>
		Public Function createCreditCardCharge(ByVal request As Fluorine.ASObject) As Fluorine.ASObject

			If Not initRequest(request, True, False) Then Return response
			If Not hasRight("purch_editpayment") Then Return setResponseAccessDenied()
			Dim dbManager As New DBSession
			dbManager.Load("user", Me.userKey)
			Dim vouchers As System.Array = CType(parms("vouchers"), System.Array)
			Dim search As Fluorine.ASObject = parms("search")
			Dim CCAccountKey As Long = OverrideBlank(search("CCAccountKey"), 0, "")
			Dim paymentDate As Date = OverrideBlank(search("PaymentDate"), "")
			Dim classKey As Long = OverrideBlank(search("ClassKey"), 0, "")
			Dim fin As New Functions
			Dim requireClasses As Long = OverrideNull(fin.GetPreference(companyKey, "RequireClasses"), 0)
			Dim classReq As String = ""
			Dim financeChargeAmount As Long = 0

			If requireClasses = 1 And classKey = 0 Then
				Me.appendError("A Class is required", "row")
				Return setResponse()
			End If

			db.AutoCloseConnection = False

			db.RemoveParameters()
			' Same temp table as in createPayments, minus the OnePaymentPerVoucher column. The
			' connection must stay open until the procedure has read it.
			db.ExecNonQuery(CommandType.Text, "create table #tVoucherSelect (VoucherKey int, GLCompanyKey int null, VendorKey int NULL, Amount money, Discount money, Exclude1099 money)", True)

			Dim voucher As Object
			For Each voucher In vouchers
				Dim voucherKey As Long = OverrideBlank(voucher("VoucherKey"), 0, "")
				Dim openAmount As Double = OverrideBlank(voucher("OpenAmount"), 0.0, "", 2)
				Dim discountAmount As Double = OverrideBlank(voucher("DiscountAmount"), 0.0, "", 2)
				Dim Exclude1099 As Double = OverrideBlank(voucher("Exclude1099"), 0.0, "", 2)

				db.RemoveParameters()
				db.AddParameter("@voucherKey", voucherKey)
				db.AddParameter("@openAmount", openAmount)
				db.AddParameter("@discountAmount", discountAmount)
				db.AddParameter("@Exclude1099", Exclude1099)
				db.ExecNonQuery(CommandType.Text, "insert #tVoucherSelect (VoucherKey,Amount,Discount,Exclude1099) values (@voucherKey, @openAmount,@discountAmount,@Exclude1099)", True)
			Next

			db.RemoveParameters()
			db.AddParameter("@CompanyKey", SqlDbType.Int, Me.companyKey)
			db.AddParameter("@UserKey", SqlDbType.Int, Me.userKey)
			db.AddParameter("@CCAccountKey", SqlDbType.Int, CCAccountKey)
			db.AddParameter("@PaymentDate", SqlDbType.SmallDateTime, paymentDate)
			db.AddParameter("@ClassKey", SqlDbType.Int, DBValue(classKey, 0))
			Dim insertSuccess As Boolean = True
			' An exception from the procedure becomes a row error, so the method still reaches the
			' close below and returns normally.
			Try
				db.ExecNonQuery("sptVoucherProcessPaymentList")
			Catch ex As Exception
				insertSuccess = False
				Me.appendError("The payment by credit card could not be created", "row")

			End Try
			' A negative return value also counts as failure: -1 and -2 go back as bare codes, and
			' other values get a generic message.
			If db.ReturnValue < 0 Then
				insertSuccess = False
				Select Case db.ReturnValue
					Case -2 : appendError("-2", "row")
					Case -1 : appendError("-1", "row")
					Case Else
						Me.appendError("The payment by credit card could not be created, error " & db.ReturnValue, "row")
				End Select
			End If

			' The connection is closed before logging because LogEvent is given the separately
			' loaded DBSession, not this connection.
			db.CloseConnection()
			Dim ccChargeResult As String = ""
			Dim description As String = ""
			If insertSuccess Then
				For Each voucher In vouchers
					description = "Credit Card Charge was inserted"
					' For example, invoice number "INV-7" gives "Credit Card Charge for INV-7 was
					' inserted"; a blank number keeps the generic text.
					If OverrideBlank(voucher("InvoiceNumber"), "") <> "" Then
						description = "Credit Card Charge for " & voucher("InvoiceNumber") & " was inserted"
					End If
					' Voucher key, invoice number and vendor ID come from the client's row, not
					' from the database.
					fin.LogEvent(dbManager, "Credit Card Charge", OverrideBlank(voucher("VoucherKey"), 0, ""), "Inserted", 0, description, OverrideBlank(voucher("InvoiceNumber"), ""), OverrideBlank(voucher("VendorID"), ""))
				Next
			End If

			Return setResponse()


		End Function

		Public Function getAccountCashBalance(ByVal request As Fluorine.ASObject) As Fluorine.ASObject

			If Not initRequest(request, True, False) Then Return response
			' Converts the client's PaymentDate to a short date string and turns blank keys into 0
			' before calling the private overload.
			data("CashBalance") = getAccountCashBalance(OverrideBlank(parms("CashAccountKey"), 0, ""), CDate(parms("PaymentDate")).ToShortDateString(), OverrideBlank(parms("GLCompanyKey"), 0, ""))
			Return setResponse()

		End Function

		''' <summary>
		''' Sums Debit minus Credit for the cash account up to and including the payment date; for
		''' example, debits of 5000 and credits of 1200 give 3800. With no matching rows, ISNULL
		''' gives 0.
		''' </summary>
		Private Function getAccountCashBalance(ByVal cashAccountKey As Long, ByVal paymentDate As String, ByVal glCompanyKey As Long) As Double

			Dim cashBalance As Double = 0.0
			Dim dr As DataRow

			db.RemoveParameters()
			db.AddParameter("@companyKey", Me.companyKey)
			db.AddParameter("@cashAccountKey", cashAccountKey)
			db.AddParameter("@paymentDate", paymentDate)
			Dim sql = " select ISNULL(SUM(Debit - Credit), 0) AS CashBalance "
			sql &= " from tTransaction (nolock) "
			sql &= " where CompanyKey = @companyKey"
			sql &= " and GLAccountKey = @cashAccountKey"
			sql &= " and TransactionDate <= @paymentDate"
			' Same rule as in the voucher search: 0 selects transactions with no GL company, and a
			' negative key covers all of them.
			If glCompanyKey >= 0 Then
				db.AddParameter("@glCompanyKey", glCompanyKey)
				sql &= " and isnull(GLCompanyKey, 0) = @glCompanyKey"
			End If

			dr = db.ExecuteDataRow(CommandType.Text, sql)
			' If no row comes back, the balance stays 0.
			If db.Populated Then
				cashBalance = OverrideNull(dr("CashBalance"), 0.0, 2)
			End If
			Return cashBalance

		End Function

		''' <summary>
		''' Returns one GL company's fields from sptGLCompanyGet in data("glCompany"); a blank key
		''' is sent as 0.
		''' </summary>
		Public Function getGLCompanyDefaults(ByVal request As Fluorine.ASObject) As Fluorine.ASObject

			If Not initRequest(request, True, False) Then Return response

			Dim glCompanyKey As Long = OverrideBlank(parms("GLCompanyKey"), 0, "")
			db.RemoveParameters()
			db.AddParameter("@GLCompanyKey", glCompanyKey)
			Dim glCompany As Fluorine.ASObject = db.ExecuteASObject(CommandType.StoredProcedure, "sptGLCompanyGet", "")
			data("glCompany") = glCompany

			Return response

		End Function

	End Class
End Namespace
