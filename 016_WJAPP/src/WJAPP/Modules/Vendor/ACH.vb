' Builds the load package for the vendor payment edit screen, keyed by the request's paymentKey.
' After the access check, one-time setup data (descriptors, preferences and three default GL
' accounts) is added only when the client has not already loaded it. Every call then adds the
' payment header, expense and prepayment lines, attachments, applied and credit card vouchers,
' vendor and address data, and any requested init lists. All queries share the handler's `d`
' object, so each parameter set carries into the next call until it is removed. The view is logged
' to app history before the response is returned.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Vendor

Public Class ACH
  Inherits RemoteObjectHandler

  Public Function loadModule(ByVal request As ASObject) As ASObject

    'Initialize the request.
    If Not initRequest(request, True, True) Then Return response

    'Get parameters
    Dim paymentKey As Long = OverrideBlank(parms("paymentKey"), 0, "")
    Dim vendorKey As Long
    Dim transType As String

    'Check permissions
    If Not checkAccess("tPayment", paymentKey, "purch_editpayment", True, False, False, "") Then Return setResponseAccessDenied()

    'Load initialization data

    If Not loaded("loaded") Then
      ' This block runs only when the "loaded" flag is not set, so repeat loads skip the
      ' descriptor package and the companyDefaults lookups below.
      Dim tableDescriptor As String = ""    'Add initialization table descriptors to this parameter.
      Dim dataDescriptors As String = "adminUserSettings,purch_editpayment,gl_currencyrates,gl_unpost,gl_postpayment,adminsetup_GLSettings,menu_todayAccounting"
      Dim prefDescriptors As String = "UseClass,RequireClasses,DefaultClassKey,DefaultClassID,DefaultClassName,UseOffice,RequireOffice,UseGLCompany,RequireGLCompany,DefaultGLCompanyKey,UseBillingTitles,UseDepartment,RequireDepartment"
      prefDescriptors &= ",RequireGLAccounts,UseMedia,UnappliedPaymentAccountKey,DefaultCashAccountKey,DefaultExpenseAccountKey,MultiCurrency,CurrencyID,RestrictToGLCompany"
      Dim lists As String = "paymentEditDetail"          'Add list table descriptors to this parameter.
      Dim listFilters As String = "tClass,tOffice,tDepartment,tGLCompany,tGLCompanyMap,tSalesTax"

      'Initialize the package.
      packageSetup(data, tableDescriptor, dataDescriptors, prefDescriptors, lists, listFilters)


      'Add custom init data below.
      Dim defaults As New ASObject

      ' Each of the three default accounts follows the same pattern: read the key from the
      ' preferences just packaged, then attach its number and name. packageSetup must therefore
      ' run first.
      defaults("UnappliedPaymentAccountKey") = OverrideBlank(data("init")("prefs")("UnappliedPaymentAccountKey"), 0, "")
      ' A key of 0 or less skips the lookup, so companyDefaults then holds only the key, with no
      ' AccountNumber or AccountName entries.
      If defaults("UnappliedPaymentAccountKey") > 0 Then
        d.RemoveParameters(False)
        d.AddParameter("@GLAccountKey", OverrideBlank(defaults("UnappliedPaymentAccountKey"), 0, ""), 0, 0)
        Dim oGLA As DataRow = d.ExecuteDataRow("sptGLAccountGet")
        ' If sptGLAccountGet returns no row, the number and name are left out rather than set to
        ' empty strings.
        If d.Populated Then
          defaults("UnappliedPaymentAccountNumber") = OverrideNull(oGLA("AccountNumber"), "")
          defaults("UnappliedPaymentAccountName") = OverrideNull(oGLA("AccountName"), "")
        End If
      End If

      'Cash Account
      defaults("DefaultCashAccountKey") = OverrideBlank(data("init")("prefs")("DefaultCashAccountKey"), 0, "")
      If defaults("DefaultCashAccountKey") > 0 Then
        d.RemoveParameters(False)
        d.AddParameter("@GLAccountKey", OverrideBlank(defaults("DefaultCashAccountKey"), 0, ""), 0, 0)
        Dim oGLA As DataRow = d.ExecuteDataRow("sptGLAccountGet")
        If d.Populated Then
          defaults("DefaultCashAccountNumber") = OverrideNull(oGLA("AccountNumber"), "")
          defaults("DefaultCashAccountName") = OverrideNull(oGLA("AccountName"), "")
        End If
      End If

      'Default Expense Account
      defaults("DefaultExpenseAccountKey") = OverrideBlank(data("init")("prefs")("DefaultExpenseAccountKey"), 0, "")
      If defaults("DefaultExpenseAccountKey") > 0 Then
        d.RemoveParameters(False)
        d.AddParameter("@GLAccountKey", OverrideBlank(defaults("DefaultExpenseAccountKey"), 0, ""), 0, 0)
        Dim oGLA As DataRow = d.ExecuteDataRow("sptGLAccountGet")
        If d.Populated Then
          defaults("DefaultExpenseAccountNumber") = OverrideNull(oGLA("AccountNumber"), "")
          defaults("DefaultExpenseAccountName") = OverrideNull(oGLA("AccountName"), "")
        End If
      End If

      ' companyDefaults is added only inside the not-loaded branch, so clients that already hold
      ' the init data do not receive it again.
      data.Add("companyDefaults", defaults)


    End If

    'Get payment info

    transType = "Payment"

    d.RemoveParameters(False)
    d.AddParameter("@PaymentKey", paymentKey, 0, 0)
    dt = d.ExecuteDataTable("sptPaymentGet")
    addTable(dt, "paymentHeader", "")

    ' When a header row exists, vendorKey drives the vendor lookups below. transType becomes the
    ' payment's CheckNumber, or stays "Payment" if that is blank, and is used as the label in the
    ' history log.
    If d.Populated Then
      vendorKey = OverrideBlank(dt.Rows(0)("VendorKey"), 0, "")
      transType = OverrideBlank(dt.Rows(0)("CheckNumber"), "Payment")
    End If

    'Get list of GL expense lines
    addTable(d.ExecuteDataTable("sptPaymentDetailGetGLList"), "expenses", "")
    'Get list of prepayments (vouchers of voucher type 'Vendor Prepayment' that have been applied to vendor Prepay Account)
    addTable(d.ExecuteDataTable("sptPaymentDetailGetPrepayVoucherList"), "prepayments", "")

    'Get attachments

    d.RemoveParameters(False)
    d.AddParameter("@PaymentKey", paymentKey, 0, 0)
    addTable(d.ExecuteDataTable("sptPaymentGetAttachments"), "attachments", "")

    'Get a list of applied vouchers
    d.RemoveParameters(False)
    d.AddParameter("@PaymentKey", paymentKey, 0, 0)
    d.AddParameter("@Restrict", 1, 0, 0)
    Dim oPaymentList As DataTable = d.ExecuteDataTable("sptPaymentDetailGetVoucherList")
    Dim oInvoiceList As New ArrayList
    For Each odr As DataRow In oPaymentList.Rows
      Dim line As New ASObject
      line = getASObjectFromDataRow(odr, False)
      ' Keeps the loaded Amount, VoucherAmountOpen and DiscAmount values beside the editable
      ' fields, so each line carries its starting values.
      line("OriginalAmount") = line("Amount")
      line("OriginalOpen") = line("VoucherAmountOpen")
      line("OriginalDiscount") = line("DiscAmount")
      oInvoiceList.Add(line)
    Next
    data("invoices") = oInvoiceList

    'Get list of Credit card payments
    d.AddParameter("@CreditCard", 1, 0, 0)
    Dim oCCPaymentList As DataTable = d.ExecuteDataTable("sptPaymentDetailGetVoucherList")
    Dim oCCList As New ArrayList
    For Each odr As DataRow In oCCPaymentList.Rows
      Dim line As New ASObject
      line = getASObjectFromDataRow(odr, False)
      line("OriginalAmount") = line("Amount")
      line("OriginalOpen") = line("VoucherAmountOpen")
      line("OriginalDiscount") = line("DiscAmount")
      oCCList.Add(line)
    Next
    data("cccs") = oCCList

    'Get vendor info
    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", vendorKey, 0, 0)
    addTable(d.ExecuteDataTable("sptCompanyGet"), "vendorInfomation", "")

    ' @CompanyKey from the vendor lookup is still set, so the address list runs for that vendor
    ' along with these null Entity, EntityKey and AddressKey filters and Active = 1.
    d.AddParameter("@Entity", DBNull.Value, 0, 0)
    d.AddParameter("@EntityKey", DBNull.Value, 0, 0)
    d.AddParameter("@Active", 1, 0, 0)
    d.AddParameter("@AddressKey", DBNull.Value, 0, 0)
    addTable(d.ExecuteDataTable("sptAddressGetList"), "addresses", "")

    data.Add("lists", New ASObject)
    ' The "lists" parameter is pipe-separated. For example, "tClass|tOffice" makes two spInitLoad
    ' calls, each passing its own CheckTime_tClass or CheckTime_tOffice value.
    Dim listNames() As String = parms("lists").ToString.Split("|"c)
    For i As Integer = 0 To listNames.Length - 1
      d.RemoveParameters(False)
      d.AddParameter("@List", listNames(i), 0, 0)
      d.AddParameter("@CheckTime", DBValue(OverrideBlank(parms(("CheckTime_" & listNames(i))))), 0, 0)
      d.AddParameter("@CompanyKey", companyKey, 0, 0)
      d.AddParameter("@UserKey", userKey, 0, 0)
      dt = d.ExecuteDataTable("spInitLoad")
      If d.Populated Then
        ' A populated tCurrencyCompany result is not added to "lists". Every other populated list
        ' is stored under its own name, and empty results are not added at all.
        If listNames(i) = "tCurrencyCompany" Then
        Else
          Call data("lists").Add(listNames(i), dt)
        End If

      End If

    Next


    'log in Custom App History
    logAppHistory(companyKey, userKey, "Purchasing", "purchasing.payments.edit", paymentKey, transType, "", "i-purchasing", False, "")

    'Return
    Return setResponse()

  End Function


End Class

End Namespace
