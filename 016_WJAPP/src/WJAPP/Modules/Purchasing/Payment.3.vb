' Serves the purchasing payment screens' remote calls. Each public function initializes the
' request, checks access where it does, queries through the shared DB object, and packs results
' into the shared data object that setResponse returns. loadPaymentEdit gathers everything the
' payment editor shows: on first load, package settings and default GL accounts; on every call,
' the header, expenses, prepayments, attachments, applied vouchers and card charges, vendor,
' addresses, lookup lists and the last email. getVendorInfomation can call getUnappliedInvoices
' and getUnappliedCCCs on a second Payment instance to fold open items into its reply. DB
' parameters persist until RemoveParameters runs, and several queries depend on that carry-over.
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports System.Web

Imports GALTEVIO.Framework
Imports WJAPP.Framework

Namespace WJAPP.Modules.Purchasing

	Partial Public Class Payment
		Inherits RemoteObjectHandler
		Implements IValidation

#Region " Populates "

		Public Function loadPaymentEdit(ByVal request As ASObject) As ASObject

			'Make sure we can initialize the request object
			If Not initRequest(request) Then
				Return response
			End If

			' A blank key becomes -1, and that value is used for the access check, every query and
			' the history log.
			Dim paymentKey As Long = OverrideBlank(parms("paymentKey"), -1)

			If Not checkAccess("tPayment", paymentKey, "purch_editpayment") Then
				Return setResponseAccessDenied()
			End If

			Dim PackageRequired As String = "adminUserSettings,purch_editpayment,gl_currencyrates,gl_unpost,gl_postpayment,adminsetup_GLSettings,menu_todayAccounting,useActivities"
			Dim PackageOptional As String = "UseClass,RequireClasses,DefaultClassKey,DefaultClassID,DefaultClassName,UseOffice,RequireOffice,UseGLCompany,RequireGLCompany,DefaultGLCompanyKey,UseBillingTitles,UseDepartment,RequireDepartment"
			PackageOptional &= ",RequireGLAccounts,UseMedia,UnappliedPaymentAccountKey,DefaultCashAccountKey,DefaultExpenseAccountKey,MultiCurrency,CurrencyID,RestrictToGLCompany"
			Dim LookupLists As String = ""
			Dim OtherLists As String = "paymentEditDetail"
			Dim Tables As String = "tClass,tOffice,tDepartment,tGLCompany,tGLCompanyMap,tSalesTax"

			' Package setup and company defaults run only when the client has not flagged the
			' screen as loaded, so later reloads return just the payment data.
			If Not loaded("loaded") Then
				packageSetup(data, LookupLists, PackageRequired, PackageOptional, OtherLists, Tables)

				'default the payment account
				Dim ht As New ASObject
				' All three default accounts follow one pattern. The key is read from the init
				' prefs, and a blank key becomes 0. The account is looked up only when the key is
				' above 0, and number and name are added only when a row comes back. Otherwise
				' companyDefaults holds just the key.
				ht("UnappliedPaymentAccountKey") = OverrideBlank(data("init")("prefs")("UnappliedPaymentAccountKey"), 0)
				If ht("UnappliedPaymentAccountKey") > 0 Then
					' Clearing is needed before each lookup because the DB object keeps parameters
					' between executes.
					DB.RemoveParameters()
					DB.AddParameter("@GLAccountKey", OverrideBlank(ht("UnappliedPaymentAccountKey"), 0))
					Dim dr As DataRow = DB.ExecuteDataRow("sptGLAccountGet")
					If DB.Populated Then
						ht("UnappliedPaymentAccountNumber") = OverrideNull(dr("AccountNumber"), "")
						ht("UnappliedPaymentAccountName") = OverrideNull(dr("AccountName"), "")
					End If
				End If

				ht("DefaultCashAccountKey") = OverrideBlank(data("init")("prefs")("DefaultCashAccountKey"), 0)
				If ht("DefaultCashAccountKey") > 0 Then
					DB.RemoveParameters()
					DB.AddParameter("@GLAccountKey", OverrideBlank(ht("DefaultCashAccountKey"), 0))
					Dim dr As DataRow = DB.ExecuteDataRow("sptGLAccountGet")
					If DB.Populated Then
						ht("DefaultCashAccountNumber") = OverrideNull(dr("AccountNumber"), "")
						ht("DefaultCashAccountName") = OverrideNull(dr("AccountName"), "")
					End If
				End If

				ht("DefaultExpenseAccountKey") = OverrideBlank(data("init")("prefs")("DefaultExpenseAccountKey"), 0)
				If ht("DefaultExpenseAccountKey") > 0 Then
					DB.RemoveParameters()
					DB.AddParameter("@GLAccountKey", OverrideBlank(ht("DefaultExpenseAccountKey"), 0))
					Dim dr As DataRow = DB.ExecuteDataRow("sptGLAccountGet")
					If DB.Populated Then
						ht("DefaultExpenseAccountNumber") = OverrideNull(dr("AccountNumber"), "")
						ht("DefaultExpenseAccountName") = OverrideNull(dr("AccountName"), "")
					End If
				End If

				data.Add("companyDefaults", ht)

				'Webdav
				WebDAVUtils.initWebdav(companyKey, userKey, data, 0)
			End If

			Dim vendorKey As Long
			Dim type As String = "Payment"

			' GET Payment Header info
			DB.RemoveParameters()
			DB.AddParameter("@PaymentKey", paymentKey)
			dt = DB.ExecuteDataTable("sptPaymentGet")
			addTable(dt, "paymentHeader")
			' If no header row is found, vendorKey stays 0 and the log label stays "Payment";
			' otherwise a blank check number also falls back to "Payment". The expense and
			' prepayment queries that follow do not clear parameters, so they still run with this
			' @PaymentKey.
			If DB.Populated Then

				' SET VENDOR KEY
				vendorKey = OverrideBlank(dt.Rows(0)("VendorKey"), 0)

				' SET PAYMENT TYPE FOR LOGGING
				type = OverrideBlank(dt.Rows(0)("CheckNumber"), "Payment")

			End If

			' GET Payment Expense List
			addTable(DB.ExecuteDataTable("sptPaymentDetailGetGLList"), "expenses")

			' GET Prepayment List
			addTable(DB.ExecuteDataTable("sptPaymentDetailGetPrepayVoucherList"), "prepayments")

			' GET PaymentAttachments
			DB.RemoveParameters()
			DB.AddParameter("@PaymentKey", paymentKey)
			addTable(DB.ExecuteDataTable("sptPaymentGetAttachments"), "attachments")

			' GET Applied Invoice List
			DB.RemoveParameters()
			DB.AddParameter("@PaymentKey", paymentKey)
			DB.AddParameter("@Restrict", 1)
			' @Restrict is set to 1 for this voucher list. The same parameters stay attached for
			' the credit card query below.
			Dim voucherDT As DataTable = DB.ExecuteDataTable("sptPaymentDetailGetVoucherList")
			Dim voucherDR As DataRow
			Dim voucher As ASObject
			Dim invoices As New ArrayList
			For Each voucherDR In voucherDT.Rows
				voucher = New ASObject
				voucher = getASObjectFromDataRow(voucherDR)
				' The Original* copies keep the loaded amount, open balance and discount next to
				' the fields the editor may change.
				voucher("OriginalAmount") = voucher("Amount")
				voucher("OriginalOpen") = voucher("VoucherAmountOpen")
				voucher("OriginalDiscount") = voucher("DiscAmount")
				invoices.Add(voucher)
			Next
			data("invoices") = invoices

			' GET Applied CCC List
			DB.AddParameter("@CreditCard", 1)
			' This calls the same procedure again, with @PaymentKey and @Restrict still set and
			' @CreditCard added as 1, so it returns the applied credit card charges.
			Dim cccDT As DataTable = DB.ExecuteDataTable("sptPaymentDetailGetVoucherList")
			Dim cccDR As DataRow
			Dim ccc As ASObject
			Dim cccs As New ArrayList
			For Each cccDR In cccDT.Rows
				ccc = New ASObject
				ccc = getASObjectFromDataRow(cccDR)
				ccc("OriginalAmount") = ccc("Amount")
				ccc("OriginalOpen") = ccc("VoucherAmountOpen")
				ccc("OriginalDiscount") = ccc("DiscAmount")
				cccs.Add(ccc)
			Next
			data("cccs") = cccs

			' COMPANY
			DB.RemoveParameters()
			' vendorKey is 0 here when the payment header was not found.
			DB.AddParameter("@CompanyKey", vendorKey)
			addTable(DB.ExecuteDataTable("sptCompanyGet"), "vendorInfomation")

			' ADDRESS
			DB.AddParameter("@Entity", DBNull.Value)
			' Parameters are not cleared before this call, so the address query runs with
			' @CompanyKey still set to the vendor key, plus null entity values and @Active 1.
			DB.AddParameter("@EntityKey", DBNull.Value)
			DB.AddParameter("@Active", 1)
			DB.AddParameter("@AddressKey", DBNull.Value)
			addTable(DB.ExecuteDataTable("sptAddressGetList"), "addresses")

			' LOOKUP LISTS
			data.Add("lists", New ASObject)
			Dim List As String
			' parms("lists") is pipe-delimited, and each name gets its own spInitLoad call. For
			' example, "tCurrencyCompany|tSalesTax" makes two calls, each passing its own
			' CheckTime_<name> value. A list is added only when rows come back.
			For Each List In parms("lists").ToString.Split("|")
				DB.RemoveParameters()
				DB.AddParameter("@List", List)
				DB.AddParameter("@CheckTime", DBValue(OverrideBlank(parms("CheckTime_" & List))))
				DB.AddParameter("@CompanyKey", companyKey)
				DB.AddParameter("@UserKey", userKey)
				dt = DB.ExecuteDataTable("spInitLoad")
				If DB.Populated Then
					' Only the currency list is reshaped with packageLookupList, using Description
					' and CurrencyID plus "All" and "Is Blank" options; every other list is sent
					' as the raw table.
					If List = "tCurrencyCompany" Then
						data("lists").Add(List, LookupUtils.packageLookupList(dt, "Description", "CurrencyID", , , , , , , "All", , , , , "Is Blank"))
					Else
						data("lists").Add(List, dt)
					End If
				End If
			Next

			' GET RECENT EMAIL
			DB.RemoveParameters()
			DB.AddParameter("@companyKey", companyKey)
			DB.AddParameter("@paymentKey", paymentKey)
			Dim sSQL As String
			' The query returns at most one subject: the latest entry by ActionDate in the email
			' send log for this payment and company. Values are bound as parameters.
			sSQL = "select top(1) Subject "
			sSQL &= " from tEmailSendLog e (nolock)"
			sSQL &= " where e.CompanyKey = @companyKey"
			sSQL &= " and EntityKey = @paymentKey"
			sSQL &= " and Entity = 'tPayment'"
			sSQL &= " order by ActionDate Desc"
			Dim recentEmail As DataTable = DB.ExecuteDataTable(CommandType.Text, sSQL)
			addTable(recentEmail, "email")

			DB.RemoveParameters()
			' This fetches the user's company GL access rows for the office and GL account
			' entities.
			DB.AddParameter("@CompanyKey", companyKey)
			DB.AddParameter("@Entity1", "tOffice")
			DB.AddParameter("@Entity2", "tGLAccount")
			addTable(DB.ExecuteDataTable("sptGLCompanyAccessGetList"), "glcompanyaccess")

			' The view is logged against the payment key, labeled with the check number or
			' "Payment".
			app.logAppHistory(companyKey, userKey, "Purchasing", "purchasing.payments.edit", paymentKey, type, "", "i-purchasing", False, "")

			Return setResponse()

		End Function

		Public Function getVendorInfomation(ByVal request As ASObject) As ASObject

			'Make sure we can initialize the request object
			If Not initRequest(request) Then
				Return response
			End If

			' When the flag is true, the reply also includes the vendor's unapplied invoices and
			' credit card charges.
			Dim getAllInvoicesAndCCCharges As Boolean = OverrideBlank(parms("getAllInvoicesAndCCCharges"), False)

			If Not checkAccess("tCompany", OverrideBlank(parms("vendorKey"), 0)) Then
				Return setResponseAccessDenied()
			End If

			DB.RemoveParameters()
			DB.AddParameter("@CompanyKey", OverrideBlank(parms("vendorKey"), 0))
			' As in loadPaymentEdit, the address query below runs with this @CompanyKey still
			' attached.
			addTable(DB.ExecuteDataTable("sptCompanyGet"), "vendorInfomation")

			' ADDRESS
			DB.AddParameter("@Entity", DBNull.Value)
			DB.AddParameter("@EntityKey", DBNull.Value)
			DB.AddParameter("@Active", 1)
			DB.AddParameter("@AddressKey", DBNull.Value)
			addTable(DB.ExecuteDataTable("sptAddressGetList"), "addresses")

			If getAllInvoicesAndCCCharges = True Then

				' Get Unapplied Invoices
				Dim rop As New RemoteObjectRequest(companyKey, userKey)
				' A separate Payment instance handles a request built from the current company and
				' user. Its reply's "data" holds the list, and parameters are cleared and re-added
				' before the second call.
				Dim wjppmt As New Payment
				rop.clearParams()
				rop.addParam("vendorKey", OverrideBlank(parms("vendorKey"), 0))
				rop.addParam("glcompanyKey", OverrideBlank(parms("glcompanyKey"), 0))
				rop.addParam("currencyID", OverrideBlank(parms("currencyID"), ""))
				Dim rop_result As ASObject = wjppmt.getUnappliedInvoices(rop)
				data.Add("unappliedInvoices", rop_result("data")("unappliedInvoices"))

				' Get Unapplied CCCs
				rop.clearParams()
				rop.addParam("vendorKey", OverrideBlank(parms("vendorKey"), 0))
				rop.addParam("glcompanyKey", OverrideBlank(parms("glcompanyKey"), 0))
				rop.addParam("currencyID", OverrideBlank(parms("currencyID"), ""))
				Dim rop_result1 As ASObject = wjppmt.getUnappliedCCCs(rop)
				data.Add("unappliedCCCs", rop_result1("data")("unappliedCCCs"))

			End If

			Return setResponse()

		End Function

		Public Function getUnappliedInvoices(ByVal request As ASObject) As ASObject

			'Make sure we can initialize the request object
			If Not initRequest(request) Then
				Return response
			End If

			DB.RemoveParameters()
			DB.AddParameter("@VendorKey", OverrideBlank(parms("vendorKey"), 0))
			DB.AddParameter("@GLCompanyKey", OverrideBlank(parms("glcompanyKey"), 0))
			DB.AddParameter("@UserKey", userKey)
			DB.AddParameter("@CurrencyID", OverrideBlank(parms("currencyID"), ""))
			' Blank vendor and GL company keys become 0, and a blank currency becomes an empty
			' string.
			Dim dt As DataTable = DB.ExecuteDataTable("sptPaymentDetailGetUnappliedVouchers")

			Dim dr As DataRow

			Dim invoices As New ArrayList
			Dim invoice As ASObject

			For Each dr In dt.Rows
				invoice = New ASObject
				invoice = getASObjectFromDataRow(dr)
				' Nothing is applied yet, so the amount, 1099 exclusion, discount and their
				' originals start at 0. Only OriginalOpen carries the voucher's open balance.
				invoice("Amount") = 0
				invoice("Exclude1099") = 0
				invoice("DiscAmount") = 0
				invoice("OriginalAmount") = 0
				invoice("OriginalOpen") = invoice("VoucherAmountOpen")
				invoice("OriginalDiscount") = 0
				invoices.Add(invoice)
			Next

			data("unappliedInvoices") = invoices

			Return setResponse()

		End Function

		Public Function getUnappliedCCCs(ByVal request As ASObject) As ASObject

			'Make sure we can initialize the request object
			If Not initRequest(request) Then
				Return response
			End If

			DB.RemoveParameters()
			DB.AddParameter("@VendorKey", OverrideBlank(parms("vendorKey"), 0))
			DB.AddParameter("@GLCompanyKey", OverrideBlank(parms("glcompanyKey"), 0))
			DB.AddParameter("@UserKey", userKey)
			' The same procedure as getUnappliedInvoices, with @CreditCard set to 1, so it returns
			' card charges. No Exclude1099 field is set on these rows.
			DB.AddParameter("@CreditCard", 1)
			DB.AddParameter("@CurrencyID", OverrideBlank(parms("currencyID"), ""))
			Dim dt As DataTable = DB.ExecuteDataTable("sptPaymentDetailGetUnappliedVouchers")

			Dim dr As DataRow

			Dim cccs As New ArrayList
			Dim ccc As ASObject

			For Each dr In dt.Rows
				ccc = New ASObject
				ccc = getASObjectFromDataRow(dr)
				ccc("Amount") = 0
				ccc("OriginalAmount") = 0
				ccc("DiscAmount") = 0
				ccc("OriginalOpen") = ccc("VoucherAmountOpen")
				ccc("OriginalDiscount") = 0
				cccs.Add(ccc)
			Next

			data("unappliedCCCs") = cccs

			Return setResponse()

		End Function

		Public Function getAppliedPrepayments(ByVal request As ASObject) As ASObject

			'Make sure we can initialize the request object
			If Not initRequest(request) Then
				Return response
			End If

			DB.RemoveParameters()
			' The key is read from "PaymentKey" with a capital P, and a blank value becomes 0.
			DB.AddParameter("@PaymentKey", OverrideBlank(parms("PaymentKey"), 0))
			dt = DB.ExecuteDataTable("sptPaymentDetailGetPrepayVoucherList")
			addTable(dt, "appliedPrepayments")

			Return setResponse()

		End Function

		Public Function getPaymentsListing(ByVal request As ASObject, Optional ByVal countOnly As Boolean = False) As ASObject

			'Make sure we can initialize the request object
			If Not initRequest(request) Then
				Return response
			End If

			Dim VendorKey As Long = OverrideBlank(parms("EntityKey"), 0)
			' Blank dates widen to 1900 through 2079, so a missing bound does not filter anything
			' out.
			Dim CheckStartDate As DateTime = OverrideBlank(parms("CheckStartDate"), #1/1/1900#)
			Dim CheckEndDate As DateTime = OverrideBlank(parms("CheckEndDate"), #1/1/2079#)

			If Not checkAccess("tCompany", VendorKey) Then
				Return setResponseAccessDenied()
			End If

			' need these for the custom report table
			Dim LookupLists As String = "adminUserSettings"
			Dim OtherLists As String = ""
			Dim Tables As String = ""
			Dim defaultPackage As String = "connectionsVendorPayments"
			packageSetup(data, Tables, LookupLists, OtherLists, defaultPackage)

			' GET PAYMENTS
			Dim sSQL As String = ""
			' In count mode the query returns one PaymentCount column instead of the listing
			' columns.
			If countOnly Then
				sSQL = "Select COUNT(PaymentKey) As PaymentCount FROM vListing_Payment (nolock) "
			Else
				sSQL = "Select PaymentKey, Cleared, [Check Number] As Check_Number, [Check Date] As Check_Date, " _
			 & "[Check Amount] As Check_Amount, Posted, [Check Memo] As Check_Memo, " _
			 & "[Cash Account Number] As Cash_Account, [Cash Account Name] As Cash_Account_Name, " _
			 & "[Cash Account Full Name] As Cash_Account_Full_Name " _
			 & "FROM vListing_Payment (nolock) "
			End If

			' When the company's RestrictToGLCompany preference is 1, only payments whose GL
			' company is in the user's access list are kept; a null GL company counts as 0. The
			' vendor and user keys are Long values, so they are concatenated as digits.
			If OverrideBlank(app.GetPreference(companyKey, "RestrictToGLCompany"), 0) = 1 Then
				sSQL &= "WHERE VendorKey = " & VendorKey.ToString() & " And isnull(GLCompanyKey, 0) In (Select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey.ToString() & ") "
			Else
				sSQL &= "WHERE VendorKey = " & VendorKey.ToString()
			End If

			' getSQLDateRange appends the date condition on [Check Date] using the bounds above.
			sSQL &= getSQLDateRange(CheckStartDate, CheckEndDate, "[Check Date]")

			DB.RemoveParameters()

			' The ORDER BY is appended in count mode too.
			sSQL &= " ORDER BY [Check Date] DESC"

			dt = DB.ExecuteDataTable(CommandType.Text, sSQL)
			addTable(dt, "payments")

			Return setResponse()

		End Function

		Public Function getCCPaymentListing(ByVal request As ASObject, Optional ByVal countOnly As Boolean = False) As ASObject

			'Make sure we can initialize the request object
			If Not initRequest(request) Then
				Return response
			End If

			Dim VendorKey As Long = OverrideBlank(parms("EntityKey"), 0)

			If Not checkAccess("tCompany", VendorKey) Then
				Return setResponseAccessDenied()
			End If


			' need these for the custom report table
			Dim LookupLists As String = "adminUserSettings"
			Dim OtherLists As String = ""
			Dim Tables As String = ""
			Dim defaultPackage As String = "connectionsVendorPayments"
			packageSetup(data, Tables, LookupLists, OtherLists, defaultPackage)

			' GET PAYMENTS
			DB.RemoveParameters()
			DB.AddParameter("@VendorKey", VendorKey)

			' Credit card payments come from a stored procedure filtered only by vendor, with no
			' date range.
			dt = DB.ExecuteDataTable("sptVoucherGetCCPayments")
			addTable(dt, "ccpayments")

			Return setResponse()

		End Function

		Public Function getRecentPaymentList(ByVal request As ASObject) As ASObject

			If Not initRequest(request) Then
				Return response
			End If

			' The key list is passed to getPaymentRptList as received, or as "0" when blank.
			Dim keys As String = OverrideBlank(parms("recentPaymentKeys"), "0")
			Dim recentPaymentsTable As DataTable = getPaymentRptList(keys)

			addTable(recentPaymentsTable, "recentPayments")

			Return setResponse()

		End Function

#End Region

	End Class

End Namespace
