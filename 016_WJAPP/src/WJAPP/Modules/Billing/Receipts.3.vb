' Serves the receipt screens of the billing module to a Fluorine/AMF client; each public function
' takes an ASObject request and returns the shared response. Every entry point first calls
' initRequest and stops if it fails, then usually calls checkAccess, fills data through addTable
' or direct items, and ends with setResponse. loadReceiptEdit gathers everything the edit screen
' needs, calling setClientInfo to fill and mask card details on the header row. The other
' functions serve smaller lookups: unapplied invoices, client info, receipt lists for billing
' email and recent receipts, and a client's receipt listing. All database work goes through one
' shared db object and the shared dt field, so parameters are cleared before each call.
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports System.Data.SqlClient
Imports WJAPP.Framework

Namespace WJAPP.Modules.Billing
Partial Public Class Receipts
  Inherits GALTEVIO.Framework.RemoteObjectHandler
  Implements GALTEVIO.Framework.IValidation

  'Receipt Functions
  Public Function loadReceiptEdit(ByVal request As ASObject) As ASObject
    ' initRequest must run before anything that reads parms or data; on failure the unchanged
    ' response is returned at once.
    If Not initRequest(request, True) Then Return response
    ' A missing or blank checkKey becomes 0, and that 0 is what the access check and the detail
    ' procedure receive.
    Dim checkKey = OverrideBlank(parms.Item("checkKey"), 0)
    If Not checkAccess("tCheck", checkKey, "billingpayments") Then Return setResponseAccessDenied()
    Dim initLists = "adminUserSettings,billingpayments,gl_currencyrates,gl_unpost,gl_postreceipt,adminsetup_GLSettings,menu_todayAccounting,useActivities" 'menu_todayAccounting is to load the locks when ejecting from today page
    Dim initFields = "UseClass,RequireClasses,DefaultClassKey,DefaultClassID,DefaultClassName,UseOffice,RequireOffice,UseGLCompany,RequireGLCompany,DefaultGLCompanyKey,UseBillingTitles" _
                   + ",RequireGLAccounts,UseMedia,DefaultSalesAccountKey,DefaultCashAccountKey,MultiCurrency,CurrencyID,RestrictToGLCompany,UseDepartment,RequireDepartment"
    Dim initTables = "tClass,tOffice,tDepartment,tGLCompany,tGLCompanyMap,tSalesTax"
    Dim initDetails = "receiptEditDetail"
    ' Setup lists, fields and company defaults are built only when the request's loaded flag is
    ' not set, so repeat loads skip this work.
    If Not loaded("loaded") Then
      packageSetup(data, "", initLists, initFields, initDetails, initTables)
      Dim companyDefaults As New ASObject
      companyDefaults.Item("DefaultSalesAccountKey") = OverrideBlank(data.Item("init")("prefs")("DefaultSalesAccountKey"), 0)
      ' The default sales account is looked up only when the preference is above 0, and its number
      ' and name are added only if a row came back.
      If companyDefaults.Item("DefaultSalesAccountKey") > 0 Then
        db.RemoveParameters()
        db.AddParameter("@GLAccountKey", OverrideBlank(companyDefaults.Item("DefaultSalesAccountKey"), 0))
        Dim dr = db.ExecuteDataRow("sptGLAccountGet")
        If db.Populated Then
          companyDefaults.Item("DefaultSalesAccountNumber") = OverrideNull(dr.Item("AccountNumber"), "")
          companyDefaults.Item("DefaultSalesAccountName") = OverrideNull(dr.Item("AccountName"), "")
        End If
      End If
      data.Add("companyDefaults", companyDefaults)
    End If

    ' The db object is shared and keeps its parameters between calls, so each query starts by
    ' clearing them.
    db.RemoveParameters()
    db.AddParameter("@CheckKey", checkKey)
    ' The procedure's result sets are read by position: 0 header, 1 sales, 2 invoices, 3 prepay, 4
    ' attachments. Their order in the procedure must match.
    Dim ds = db.ExecuteDataset("sptCheckGetDetail")
    dt = ds.Tables(0)
    ' Card and address fields are filled and masked on the header row before the table is added to
    ' the response.
    setClientInfo(dt)
    Dim referenceNumber = "Receipt"
    If Not (dt Is Nothing) Then referenceNumber = OverrideBlank(dt.Rows(0).Item("ReferenceNumber"), "Receipt")
    addTable(dt, "CheckHeader")
    addTable(ds.Tables(1), "Sales")
    Dim dtInvoices As DataTable = ds.Tables(2)
    Dim objAry As ArrayList = New ArrayList
    ' Each invoice keeps its starting Amount and TotalOpen under the Original names, beside the
    ' values the client may edit.
    For Each dr As DataRow In dtInvoices.Rows
      Dim obj As New ASObject
      obj = getASObjectFromDataRow(dr)
      obj.Item("OriginalAmount") = obj.Item("Amount")
      obj.Item("OriginalOpen") = obj.Item("TotalOpen")
      objAry.Add(obj)
    Next
    data.Item("Invoices") = objAry
    addTable(ds.Tables(3), "Prepay")
    addTable(ds.Tables(4), "Attachments")

    'for webdav
    GALTEVIO.Framework.WebDAVUtils.initWebdav(companyKey, userKey, data)

    Dim itemLists As ASObject = New ASObject
    data.Add("lists", itemLists)
    ' lists is pipe-separated, for example "tCurrencyCompany|tOffice". Each name runs spInitLoad
    ' with its own CheckTime_ parameter. A list is added only when the call returned rows.
    Dim listAry As String() = parms.Item("lists").ToString().Split("|")
    For x As Integer = 0 To listAry.Length - 1
      Dim listName As String = listAry(x)
      db.RemoveParameters()
      db.AddParameter("@List", listName)
      db.AddParameter("@CheckTime", DBValue(OverrideBlank(parms.Item("CheckTime_" + listAry(x)))))
      db.AddParameter("@CompanyKey", companyKey)
      db.AddParameter("@UserKey", userKey)
      dt = db.ExecuteDataTable("spInitLoad")
      If db.Populated Then
        If listAry(x) = "tCurrencyCompany" Then
          ' The currency list is packaged as a lookup keyed by CurrencyID and shown by
          ' Description; every other list is sent as the raw table.
          itemLists.Add(listName, LookupUtils.packageLookupList(dt, "Description", "CurrencyID", "", "", "", False, False, 0, "All", "", "", , , "Is Blank"))
        Else
          itemLists.Add(listName, dt)
        End If
      End If
    Next

    db.RemoveParameters()
    db.AddParameter("@companyKey", companyKey)
    db.AddParameter("@checkKey", checkKey)
    ' Fetches at most one row: the subject of the newest logged email for this check in this
    ' company.
    Dim sb As New Text.StringBuilder()
    sb.Append("Select top(1) Subject ")
    sb.Append(" from tEmailSendLog e (nolock)")
    sb.Append(" where e.CompanyKey = @companyKey")
    sb.Append(" And EntityKey = @checkKey")
    sb.Append(" And Entity = 'tCheck'")
    sb.Append(" order by ActionDate Desc")
    Dim dtEmailNote As DataTable
    dtEmailNote = db.ExecuteDataTable(CommandType.Text, sb.ToString())
    addTable(dtEmailNote, "email")

    db.RemoveParameters()
    db.AddParameter("@CompanyKey", companyKey)
    db.AddParameter("@Entity1", "tOffice")
    db.AddParameter("@Entity2", "tGLAccount")
    ' Access lists for offices and GL accounts are loaded together for the GL company filter.
    addTable(db.ExecuteDataTable("sptGLCompanyAccessGetList"), "glcompanyaccess")

    ' The history entry uses the header's reference number, or "Receipt" when it is blank.
    f.logAppHistory(companyKey, userKey, "Billing", "billing.receipts.edit", checkKey, referenceNumber, "", "i-billing")


    Return setResponse()
  End Function

  ''' <summary>
  ''' Returns the client's open invoices for the given GL company and currency, with the check key
  ''' passed so the procedure can relate them to the receipt.
  ''' </summary>
  Public Function getUnappliedInvoices(ByVal request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    Dim checkKey = OverrideBlank(parms.Item("checkKey"), 0)
    If Not checkAccess("tCheck", checkKey) Then Return setResponseAccessDenied()
    db.RemoveParameters()
    db.AddParameter("@ClientKey", DBValue(parms.Item("clientKey"), 0))
    db.AddParameter("@CheckKey", DBValue(checkKey, 0))
    db.AddParameter("@GLCompanyKey", DBValue(parms.Item("glcompanyKey"), 0))
    db.AddParameter("@UserKey", userKey)
    db.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, DBValue(parms.Item("currencyID"))) ' /* WJ-1383 ability to convert between current currencies */
    Dim dt1 As DataTable = db.ExecuteDataTable("sptCheckGetUnappliedInvoice")
    Dim objAry As ArrayList = New ArrayList
    For Each dr As DataRow In dt1.Rows
      Dim obj As New ASObject
      obj = getASObjectFromDataRow(dr)
      ' Both branches zero Applied, Amount, Prepay and OriginalAmount and copy TotalOpen into
      ' OriginalOpen. Only when checkKey is 0 or less is CurrentOpen also set.
      If checkKey > 0 Then
        obj.Item("Applied") = 0
        obj.Item("Amount") = 0
        obj.Item("Prepay") = 0
        obj.Item("OriginalAmount") = 0
        obj.Item("OriginalOpen") = obj.Item("TotalOpen")
        objAry.Add(obj)
      Else
        ' copied from applications. May only have limited effect if any on an invoice. 
        obj.Item("Applied") = 0
        obj.Item("Amount") = 0
        obj.Item("Prepay") = 0
        obj.Item("OriginalAmount") = 0
        obj.Item("OriginalOpen") = obj.Item("TotalOpen")
        obj.Item("CurrentOpen") = obj.Item("TotalOpen")
        objAry.Add(obj)
      End If
    Next
    data.Item("UnappliedInvoices") = objAry
    Return setResponse()
  End Function

  ''' <summary>
  ''' Loads one company row and runs it through setClientInfo, naming CompanyKey as the key column
  ''' because this table has no ClientKey.
  ''' </summary>
  Public Function getClientInfo(ByVal request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    Dim clientKey = OverrideBlank(parms.Item("clientKey"), 0)
    If Not checkAccess("tCompany", clientKey) Then Return setResponseAccessDenied()
    db.RemoveParameters()
    db.AddParameter("@CompanyKey", clientKey)
    dt = db.ExecuteDataTable("sptCompanyGet")
    setClientInfo(dt, "CompanyKey")
    addTable(dt, "ClientInfo")
    Return setResponse()
  End Function

  ''' <summary>
  ''' Adds a CCNumberDisplay column and fills the first row only. An empty table returns before the
  ''' column is added. A second call on the same table would fail, because DataColumnCollection
  ''' rejects a duplicate column name.
  ''' </summary>
  Private Sub setClientInfo(ByRef CheckHeader As DataTable, Optional ByVal ClientKeyField As String = "ClientKey")
    ' Get client information if new

    If CheckHeader.Rows.Count = 0 Then Return
    Dim dr As DataRow = CheckHeader.Rows(0)
    Dim drClient As DataRow
    Dim newCCNumberDisplay As String = ""
    Dim newCCNumber As String
    Dim f As New GALTEVIO.Framework.Functions
    Dim colDisplay As New DataColumn("CCNumberDisplay", Type.GetType("System.String"))
    CheckHeader.Columns.Add(colDisplay)

    ' When the row has neither a card holder nor a card number, name, address and card data are
    ' copied from the client's company row.
    If (dr.Item("CardHolderName").ToString.Length = 0 And dr.Item("CCNumber").ToString.Length = 0) Then
      drClient = f.GetCompanyRow(CLng(dr.Item(ClientKeyField)))
      ' The card holder falls back to the company name when the client has none.
      dr.Item("CardHolderName") = OverrideNull(drClient.Item("CardHolderName"), OverrideNull(drClient.Item("CompanyName")))
      ' The billing address columns are used when a billing address key above 0 exists; otherwise
      ' the default address columns are used.
      If OverrideNull(drClient.Item("BillingAddressKey"), 0) > 0 Then
        dr.Item("Address1") = OverrideNull(drClient.Item("DBAddress1"))
        dr.Item("Address2") = OverrideNull(drClient.Item("DBAddress2"))
        dr.Item("Address3") = OverrideNull(drClient.Item("DBAddress3"))
        dr.Item("City") = OverrideNull(drClient.Item("DBCity"))
        dr.Item("State") = OverrideNull(drClient.Item("DBState"))
        dr.Item("PostalCode") = OverrideNull(drClient.Item("DBPostalCode"))

      Else
        dr.Item("Address1") = OverrideNull(drClient.Item("DAddress1"))
        dr.Item("Address2") = OverrideNull(drClient.Item("DAddress2"))
        dr.Item("Address3") = OverrideNull(drClient.Item("DAddress3"))
        dr.Item("City") = OverrideNull(drClient.Item("DCity"))
        dr.Item("State") = OverrideNull(drClient.Item("DState"))
        dr.Item("PostalCode") = OverrideNull(drClient.Item("DPostalCode"))

      End If

      ' Masking keeps the last four characters. For "123456", i = 0 and 1 are below 2 and become
      ' "*", giving "**3456". A value of four characters or fewer is shown in full.
      newCCNumber = Decrypt(OverrideNull(drClient.Item("CCNumber")), True)
      If Not newCCNumber Is Nothing Then
        For i As Integer = 0 To newCCNumber.Length - 1
          If i < newCCNumber.Length - 4 Then
            newCCNumberDisplay += "*"
          Else
            newCCNumberDisplay += newCCNumber.Substring(i, 1)
          End If
        Next
      End If
      dr.Item("CCNumberDisplay") = newCCNumberDisplay
      ' The CCNumber column is overwritten with the decrypted value that the display string was
      ' built from.
      dr.Item("CCNumber") = newCCNumber
      dr.Item("ExpMonth") = OverrideNull(drClient.Item("ExpMonth"))
      dr.Item("ExpYear") = OverrideNull(drClient.Item("ExpYear"))
      dr.Item("CVV") = OverrideNull(drClient.Item("CVV"))
    Else
      ' When the row already has card or holder data, only the number is decrypted and masked;
      ' address and expiry fields stay as loaded.
      newCCNumber = Decrypt(OverrideNull(dr.Item("CCNumber")), True)
      If Not newCCNumber Is Nothing Then
        For i As Integer = 0 To newCCNumber.Length - 1
          If i < newCCNumber.Length - 4 Then
            newCCNumberDisplay += "*"
          Else
            newCCNumberDisplay += newCCNumber.Substring(i, 1)
          End If
        Next
      End If
      dr.Item("CCNumberDisplay") = newCCNumberDisplay
      dr.Item("CCNumber") = newCCNumber
    End If

  End Sub
  Public Function getBillCCList(ByVal request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    Dim detailsKey = ""
    Dim initLists = ""
    Dim initFields = "UseClass,UseGLCompany"
    If Not loaded("loaded") Then
      packageSetup(data, detailsKey, initLists, initFields)
    End If
    ' ReceiptKeys is comma-separated. Each token is trimmed and kept only if it parses as a Long,
    ' then rejoined. For example, " 12, x,7" becomes "12,7", so only digits reach the IN list.
    Dim receiptKeys As String = OverrideBlank(parms.Item("ReceiptKeys"))
    Dim safeReceiptKeys As New List(Of String)
    For Each keyText As String In (receiptKeys & "").Split(","c)
      Dim keyValue As Long
      If Long.TryParse(keyText.Trim(), keyValue) Then safeReceiptKeys.Add(keyValue.ToString())
    Next
    receiptKeys = String.Join(",", safeReceiptKeys)
    Dim sb As String = ""
    ' The contact prefers the receipt's billing email contact over the invoice's primary contact.
    ' The email is taken from the first of these unless it is blank. The join runs through
    ' applications, so a receipt applied to several invoices yields one row per application.
    sb = "Select r.CheckKey, [Reference Number] as ReferenceNumber, [Client Full Name] as ClientFullName, [Unapplied Amount] as UnappliedAmount"
    sb += ", [Check Amount] as CheckAmount"
    sb += ", ISNULL(r.[BillingEmailContactKey], i.PrimaryContactKey) as ContactKey "
    sb += ", ISNULL(u2.UserFullName, u.UserFullName) as ContactName "
    sb += " ,case when isnull(u2.Email, '') = '' "
    sb += " then u.Email"
    sb += " else u2.Email"
    sb += " end as Email "
    sb += " from vListing_Receipts r (nolock) "
    sb += " LEFT OUTER JOIN tCheckAppl apl (nolock) on r.CheckKey = apl.CheckKey"
    sb += " LEFT OUTER JOIN tInvoice i (nolock) on apl.InvoiceKey = i.InvoiceKey"
    sb += " LEFT OUTER JOIN vUserName u (nolock) on i.PrimaryContactKey = u.UserKey " & vbCrLf
    sb += " LEFT OUTER JOIN vUserName u2 (nolock) on r.[BillingEmailContactKey] = u2.UserKey " & vbCrLf
    sb += " Where r.CheckKey in (" & receiptKeys & ")"
    sb += " Order By ContactKey, InvoiceNumber"
    db.RemoveParameters()

    Dim dt1 As DataTable = db.ExecuteDataTable(CommandType.Text, sb)
    addTable(dt1, "table")
    Return response

  End Function
  Public Function getRecentReceiptList(ByVal request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    ' With no keys given, "0" is used, so the query runs with a single key.
    Dim recentReceiptKeys = OverrideBlank(parms.Item("recentReceiptKeys"), "0")
    Dim recentReceipts = getRecentRptList(recentReceiptKeys)
    addTable(recentReceipts, "recentReceipts")
    Return setResponse()
  End Function
  ''' <summary>
  ''' Filters the comma-separated keys the same way as getBillCCList. It returns checks newest first
  ''' by CheckKey. The inner join leaves out any check without a matching company row.
  ''' </summary>
  Public Function getRecentRptList(ByVal recentRptsKeys As String) As DataTable
    Dim safeRptKeys As New List(Of String)
    For Each keyText As String In (recentRptsKeys & "").Split(","c)
      Dim keyValue As Long
      If Long.TryParse(keyText.Trim(), keyValue) Then safeRptKeys.Add(keyValue.ToString())
    Next
    recentRptsKeys = String.Join(",", safeRptKeys)
    Dim sb As String = ""
    sb = "select ck.CheckKey, ck.ReferenceNumber, ck.CheckAmount " & vbCrLf
    sb += " ,c.CompanyName " & vbCrLf
    sb += " from tCheck ck (nolock) " & vbCrLf
    sb += " inner join tCompany c (nolock) on ck.ClientKey = c.CompanyKey " & vbCrLf
    sb += " where ck.CheckKey in (" & recentRptsKeys & ") " & vbCrLf
    sb += " order by ck.CheckKey desc "

    db.RemoveParameters()

    Return db.ExecuteDataTable(CommandType.Text, sb)
  End Function

  Public Function getReceipts(ByVal request As ASObject) As ASObject
    If Not initRequest(request, True) Then Return response
    ' EntityKey carries the client's company key here; blank becomes 0.
    Dim clientKey As Long = OverrideBlank(parms.Item("EntityKey"), 0)
    If Not checkAccess("tCompany", clientKey) Then Return setResponseAccessDenied()
    Dim initLists = "adminUserSettings"
    Dim initFields = ""
    Dim detailsKey = ""
    Dim initTables = "connectionsReceipts"
    ' Unlike loadReceiptEdit, setup here runs on every call, without a loaded check.
    packageSetup(data, detailsKey, initLists, initFields, initTables)
    dt = getReceipts(clientKey)
    addTable(dt, "checks")
    Return setResponse()
  End Function
  ''' <summary>
  ''' The listing is scoped by the session's company and user as well as the client, and the result
  ''' is also left in the shared dt field.
  ''' </summary>
  Private Function getReceipts(ByVal clientKey As Long) As DataTable
    db.RemoveParameters()
    db.AddParameter("@CompanyKey", companyKey)
    db.AddParameter("@UserKey", userKey)
    db.AddParameter("@ClientKey", clientKey)
    dt = db.ExecuteDataTable("sptCheckGetClientListing")
    Return dt
  End Function

End Class
End Namespace
