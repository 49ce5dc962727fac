' Serves the credit card payment screens as remote calls: it loads the payment form with a
' client's open invoices and masked saved card, charges a card, and turns the approved amount into
' receipts. chargeCC drives the main path. processCreditCard charges through either the ChargeMgr
' route or the Authorize.Net route and leaves AuthCode and ApprovedAmount in response data. The
' approved amount is then spread over the paid invoices, the invoices are grouped by GL company,
' and one receipt per group is saved, stamped with card details and the auth code, and announced
' by email. The _clientKey field carries the receipt client across the per-invoice loop. Entry
' points call initRequest first and return its response when it fails.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Billing

Public Class CreditCardReceipt
  Inherits RemoteObjectHandler
  ''' <summary>
  ''' Client for the receipts built by chargeCC. chargeCC resets it to 0 before its invoice loop and
  ''' setClientKey fills it from the first paid invoice, so every receipt in one charge uses that
  ''' client.
  ''' </summary>
  Dim _clientKey As Long = 0

#Region "Credit Card methods"
  ''' <summary>
  ''' Builds the credit card payment form: the client, its billing address, the saved card in masked
  ''' form, an invoice to greet by, the open invoices for the client and user in the client's
  ''' currency, and the invoices the caller asked to pay.
  ''' </summary>
  Public Function loadModule(request As ASObject) As ASObject
    If Not MyBase.initRequest(request) Then
      Return MyBase.response
    End If

    Dim action As String = "ShowClientPortalLogo"
    ' Must run before the data.Add calls at the end, which write into the same data object.
    MyBase.packageSetup(data, "", "", action)

    ' invoiceKeys is a comma-separated list. For "12,15" the array is {"12","15"} and InvoiceKey
    ' becomes 12. A blank list splits into one empty element, so InvoiceKey falls back to 0.
    Dim invoiceKeys As String = u.OverrideBlank(parms("invoiceKeys"), "")
    Dim invoiceKeyArray As Array = invoiceKeys.Split(",")

    Dim InvoiceKey As Long = u.OverrideBlank(invoiceKeyArray(0), 0)
    Dim ClientKey As Long = 0
    Dim BillAddressKey As Long = 0
    Dim ClientLocationKey As Long = 0
    Dim clientCurrency As String = String.Empty
    Dim firstInvoice As ASObject = Nothing

    ' Portal callers pass the client directly, so access is checked on the company. Otherwise
    ' access is checked on the first invoice, and the client and currency are read from that
    ' invoice.
    If u.OverrideBlank(parms("fromClientVendorPortal"), 0) = 1 Then
      ClientKey = parms("clientKey")
      If Me.checkAccess("tCompany", ClientKey, "", True, False, True) = False Then Return MyBase.setResponseAccessDenied()
      db.RemoveParameters()
      db.AddParameter("@CompanyKey", u.DBValue(ClientKey))

      ' For portal callers only the currency is taken from the company row here.
      Dim drClient As DataRow = db.ExecuteDataRow("sptCompanyGet")
      If IsNothing(drClient) = False Then
        ' Only a non-null CurrencyID is copied. Otherwise clientCurrency stays empty when it is
        ' passed to sptInvoiceGetOpenForUser.
        If drClient("CurrencyID").Equals(DBNull.Value) = False Then clientCurrency = drClient("CurrencyID")
      End If

    Else
      'load info on invoice, such as the amount due to greet the customer by
      If Me.checkAccess("tInvoice", InvoiceKey) = False Then Return MyBase.setResponseAccessDenied()

      db.RemoveParameters()
      db.AddParameter("@InvoiceKey", u.DBValue(InvoiceKey))

      Dim drClient As DataRow = db.ExecuteDataRow("sptInvoiceGet")
      'load clientKey to get the client's addresslogo for the CC form
      If IsNothing(drClient) = False Then
        ClientKey = drClient("ClientKey")
        ClientLocationKey = 0
        clientCurrency = u.OverrideBlank(drClient("CurrencyID"), String.Empty)
      End If

      ' The looked-up invoice becomes the greeting invoice. In the portal path firstInvoice is
      ' still Nothing at this point and is filled from the open-invoice list below.
      firstInvoice = u.getASObjectFromDataRow(drClient)
    End If

    'if we did not find an invoice then we will default the first
    'invoice in the list.  This is for the front facing credit card screen
    db.RemoveParameters()
    ' ClientKey is either the portal client or the first invoice's client. It stays 0 when the
    ' invoice row was not found.
    db.AddParameter("@CompanyKey", ClientKey)
    db.AddParameter("@UserKey", MyBase.userKey)
    db.AddParameter("@CurrencyID", clientCurrency)
    Dim dt As DataTable = db.ExecuteDataTable("sptInvoiceGetOpenForUser")
    ' Falls back to the first open invoice only when no invoice was found yet, as in the portal
    ' path. An empty open list leaves invoice as Nothing.
    If IsNothing(firstInvoice) Then
      If dt.Rows.Count > 0 Then
        firstInvoice = u.getASObjectFromDataRow(dt.Rows(0))
      End If
    End If

    Dim invoicesToPay As New List(Of ASObject)
    ' Each requested key is matched against the open invoices. Matched rows are deleted and
    ' accepted at once, so the openInvoices table returned excludes invoices listed for payment.
    ' Blank keys, such as those from a trailing comma, are skipped, and keys with no open row add
    ' nothing.
    For Each invKey In invoiceKeyArray
      If invKey.ToString.Trim.Length = 0 Then Continue For
      ' The key text goes straight into the DataTable filter, so "15" gives the expression
      ' InvoiceKey = 15.
      Dim rows() As DataRow = dt.Select("InvoiceKey = " + invKey.ToString)
      For i As Integer = 0 To rows.Length - 1
        invoicesToPay.Add(u.getASObjectFromDataRow(rows(0)))
        rows(i).Delete()
        dt.AcceptChanges()
      Next
    Next

    db.RemoveParameters()
    db.AddParameter("@CompanyKey", u.DBValue(ClientKey))
    Dim dr As DataRow = db.ExecuteDataRow("sptCompanyGet")
    ' The billing address wins over the default address. When both are null, BillAddressKey stays
    ' 0 and no address is attached to client.
    If IsNothing(dr) = False Then BillAddressKey = u.OverrideNull(dr("BillingAddressKey"), u.OverrideNull(dr("DefaultAddressKey"), 0))

    Dim client As ASObject = u.getASObjectFromDataRow(dr)

    If BillAddressKey > 0 Then
      db.RemoveParameters()
      db.AddParameter("@AddressKey", BillAddressKey)
      client.Add("address", db.ExecuteASObject("sptAddressGet"))
    End If
    Dim ccnum As String = ""
    If IsNothing(dr) = False Then
      ' The saved number is kept encrypted on the company row and is decrypted here only to build
      ' the masked form.
      ccnum = u.Decrypt(u.OverrideNull(dr("CCNumber")), True)
    End If
    Dim ccDisplay As String = ""
    ' Every character except the last four becomes "*", so 1234567812345678 gives
    ' ************5678. An empty or missing number makes no passes and leaves ccDisplay empty. A
    ' number of four characters or fewer is copied as is, because ccnum.Length - 4 is then zero or
    ' less.
    For i As Integer = 0 To u.OverrideBlank(ccnum, "").Length - 1
      If i < (ccnum.Length - 4) Then
        ccDisplay += "*"
      Else
        ccDisplay += ccnum.Substring(i, 1)
      End If
    Next
    Dim ccInfo As ASObject = New ASObject()
    ' ccInfo stays an empty object when no company row was found.
    If IsNothing(dr) = False Then
      ccInfo("CardHolderName") = u.OverrideNull(dr("CardHolderName"))
      ccInfo("CCNumberDisplay") = ccDisplay
      ' CCNumber also carries the masked text, so the form never holds the real number. When it
      ' comes back still containing "*", both charge routes charge the saved card through
      ' savedCCNumber, and updateCreditCardInfo stores "*" instead.
      ccInfo("CCNumber") = ccDisplay
      ccInfo("ExpMonth") = u.OverrideNull(dr("ExpMonth"))
      ccInfo("ExpYear") = u.OverrideNull(dr("ExpYear"))
    End If

    data.Add("ccInfo", ccInfo)
    data.Add("client", client)
    data.Add("invoice", firstInvoice)
    ' openInvoices is the table after the requested invoices were removed from it.
    data.Add("openInvoices", dt)
    data.Add("invoicesToPay", invoicesToPay)

    Return MyBase.setResponse()

  End Function
  ''' <summary>
  ''' Returns the credit card receipts for the client in clientKey as one table.
  ''' </summary>
  Public Function loadCCReceipts(request As ASObject) As ASObject
    If Not MyBase.initRequest(request) Then Return MyBase.response
    Dim ClientKey As Long = 0

    ClientKey = parms("clientKey")
    db.RemoveParameters()
    db.AddParameter("@ClientKey", u.DBValue(ClientKey))
    Dim dt As DataTable = db.ExecuteDataTable("sptCheckGetCreditCard")
    data.Add("ccReceipts", dt)

    Return MyBase.setResponse()

  End Function
  ''' <summary>
  ''' Returns the invoices applied to the given check.
  ''' </summary>
  Public Function getInvoicesForCheck(request As ASObject) As ASObject
    If Not MyBase.initRequest(request) Then Return MyBase.response
    Dim iCheckKey As Long = u.OverrideBlank(parms("checkKey"))
    db.RemoveParameters()
    db.AddParameter("@CheckKey", iCheckKey)
    Dim invoices As DataTable = db.ExecuteDataTable("sptCheckGetApplied")
    data.Add("invoices", invoices)

    Return MyBase.setResponse()
  End Function
  ''' <summary>
  ''' Charges the card, then records the approved money as receipts, one per GL company among the
  ''' paid invoices. On a failed charge the processor's response, with its errors, becomes this
  ''' call's response and no receipt is written. On success the response data holds the new check
  ''' keys and the approved amount.
  ''' </summary>
  Public Function chargeCC(request As ASObject) As ASObject
    If Not MyBase.initRequest(request) Then Return MyBase.response
    Dim ccData As ASObject = parms("ccData")

    ' The Receipts handler saves each receipt through updateAddData.
    Dim receiptHandler As New Receipts()

    ' Falls back to companyKey when the form sends no reference number, so log entries always
    ' carry a reference.
    Dim referenceNumber As String = u.OverrideBlank(ccData("ReferenceNumber"), companyKey)
    fx.LogEvent(userKey, "Credit Card Receipt", referenceNumber, "Processing Credit Card")
    ' processCreditCard writes AuthCode and ApprovedAmount into response data, and both are read
    ' back below.
    Dim results As ASObject = Me.processCreditCard(request)

    Dim checkKeys As New List(Of Long)
    ' A failed charge shows up as an errors entry. Its messages are joined with ", " for the log,
    ' so errors A and B are logged as "A, B, ".
    If (results.ContainsKey("errors")) Then
      MyBase.response = results
      Dim errors As String = String.Empty
      For Each err As Object In results.Item("errors")
        errors = errors & err.ToString & ", "
      Next
      fx.LogEvent(userKey, "Credit Card Receipt", CLng(referenceNumber), errors, 0, errors)
      Return MyBase.setResponse()
    Else
      Try
        Dim authCode As String = results("data")("AuthCode").ToString
        Dim clientKey As Long = 0
        'save info on tCheck record
        Dim invoices As Array = parms("invoices")
        Dim invoicesByGLCompany As New Hashtable
        ' Reset so setClientKey looks up the client again for this charge instead of reusing a
        ' value from an earlier call on this handler.
        _clientKey = 0
        fx.LogEvent(userKey, "Credit Card Receipt", referenceNumber, "Cycling Thru all invoices")
        ' ApprovedAmount is what the processor accepted. When it is blank, the full CheckAmount is
        ' assumed.
        Dim approvedAmount As Double = Double.Parse(u.OverrideBlank(Me.response("data")("ApprovedAmount"), ccData("CheckAmount")))

        ' approvedAmountHolder is the part of the approved amount not yet given to an invoice. It
        ' is spent in the order the invoices arrive.
        Dim approvedAmountHolder As Double = approvedAmount
        For Each invoice As ASObject In invoices
          If invoice("Paid") = 1 Then
            ' Amount is capped at the invoice's open amount. Asking to pay 150 on an invoice with
            ' 120 open records 120 and leaves the holder unchanged.
            If u.OverrideBlank(invoice("AmountToPay"), 0.0) <= u.OverrideBlank(invoice("OpenAmount"), 0.0) Then
              ' A partial approval is spread in order. With CheckAmount 300, an approval of 250
              ' and AmountToPay 100 then 200, the first invoice gets 100 and leaves 150, and the
              ' second gets the remaining 150 and drops the holder to 0. Any later invoice then
              ' gets 0. With full approval the holder equals CheckAmount, so each invoice simply
              ' gets its AmountToPay.
              If (ccData("CheckAmount") <> approvedAmountHolder) Then
                If (invoice("AmountToPay") < approvedAmountHolder) Then
                  invoice("Amount") = invoice("AmountToPay")
                  ' Both values are rounded to four decimals before subtracting, which keeps
                  ' floating point drift from building up across many invoices.
                  approvedAmountHolder = (Math.Round(approvedAmountHolder, 4) - Math.Round(invoice("AmountToPay"), 4))
                Else
                  invoice("Amount") = Math.Round(approvedAmountHolder, 4)
                  approvedAmountHolder = 0
                End If
              Else
                invoice("Amount") = u.OverrideBlank(invoice("AmountToPay"), 0.0)
              End If
            Else
              invoice("Amount") = u.OverrideBlank(invoice("OpenAmount"), 0.0)
            End If

            'Determine Client Key
            setClientKey(invoice("InvoiceKey"))

            ' Paid invoices are grouped by GLCompanyKey, with a blank key grouped under 0. Each
            ' group later becomes one receipt.
            If invoicesByGLCompany.ContainsKey(u.OverrideBlank(invoice("GLCompanyKey"), 0)) Then
              Dim invoicesArray As Object = invoicesByGLCompany(Long.Parse(u.OverrideBlank(invoice("GLCompanyKey"), 0)))
              Dim invoicesList As List(Of ASObject) = DirectCast(invoicesArray, List(Of ASObject))
              invoicesList.Add(invoice)
            Else
              Dim newInvoiceList As New List(Of ASObject)
              newInvoiceList.Add(invoice)
              invoicesByGLCompany.Add(u.OverrideBlank(invoice("GLCompanyKey"), 0), newInvoiceList)
            End If
          End If
        Next

        fx.LogEvent(userKey, "Credit Card Receipt", referenceNumber, "Cycling Thru all invoicesByGLCompany")
        For Each itemPair As DictionaryEntry In invoicesByGLCompany
          ' loadReceiptAdd supplies a fresh default receipt for each group, including the credit
          ' card cash account and today's dates.
          Dim rData As ASObject = loadReceiptAdd(request)
          Dim newReceipt As ASObject = TryCast(rData("data")("newReceipt"), ASObject)

          Dim receiptAddRequest As New RemoteObjectRequest(Me.companyKey, Me.userKey)
          Dim receiptAddParam As New ASObject
          ' The deposit ID is "CC Receipt " plus a yyyyMMddHHmmss timestamp, followed by the GL
          ' company ID of the first invoice in the group that has a GL company.
          Dim depositID As String = "CC Receipt " + DateTime.Now.ToString("yyyyMMddHHmmss")
          Dim glCompId As Boolean = False
          For Each invoice As ASObject In itemPair.Value
            ' The caller's ccData is kept for the card-detail update made after the receipt is
            ' saved.
            receiptAddParam = request("parameters")("ccData")
            Dim sales As ASObject = New ASObject
            receiptAddRequest.addParam("sales", sales)
            ' CheckAmount accumulates over the group, so invoices with Amount 100 and 150 give a
            ' receipt of 250.
            newReceipt("CheckAmount") = u.OverrideBlank(newReceipt("CheckAmount"), 0.0) + u.OverrideBlank(invoice("Amount"), 0.0)
            newReceipt("ClientKey") = _clientKey
            ' When the invoice has a currency, getCashAccountKey chooses the cash account. Without
            ' one, the default from loadReceiptAdd stays.
            If u.OverrideBlank(invoice("CurrencyID"), "").Length > 0 Then
              newReceipt("CashAccountKey") = getCashAccountKey(invoice)
            End If
            If (u.OverrideBlank(invoice("GLCompanyKey"), 0, "") > 0) Then
              newReceipt("GLCompanyKey") = invoice("GLCompanyKey")
              If glCompId = False Then
                depositID = depositID + u.OverrideBlank(invoice("GLCompanyID"), String.Empty)
                glCompId = True
              End If
            End If
            ' The exchange rate comes from CurrencyRates for the invoice's currency, GL company
            ' and check date, with today used when the date is missing. Later invoices in the
            ' group overwrite earlier values.
            If (u.OverrideBlank(invoice("CurrencyID"), String.Empty) <> String.Empty) Then
              newReceipt("CurrencyID") = invoice("CurrencyID")

              Dim currency As New Framework.CommonObjects.CurrencyRates
              Dim checkDate As Date = u.OverrideBlank(invoice("CheckDate"), DateTime.Now, "")
              Dim glCompanyKey As Long = u.OverrideBlank(invoice("GLCompanyKey"), 0, "")
              newReceipt("ExchangeRate") = currency.getRate(companyKey, glCompanyKey, invoice("CurrencyID"), checkDate, 0)
            End If
            newReceipt("ReferenceNumber") = depositID
            ' The same newReceipt object is passed each time, so it ends with the group's totals.
            receiptAddRequest.addParam("receipt", newReceipt)
          Next
          ' The group's invoices, each with its allocated Amount, are sent along with the receipt.
          receiptAddRequest.addParam("invoices", itemPair.Value.ToArray)
          fx.LogEvent(userKey, "Credit Card Receipt", referenceNumber, "Receipt UpdateAddData")
          Dim updateResults = receiptHandler.updateAddData(receiptAddRequest)
          ' The CheckKey of the saved receipt is needed by the card update, the auth code update
          ' and the email that follow.
          Dim checkKey As Long = updateResults("CheckKey")
          receiptAddParam("CheckKey") = checkKey
          receiptAddParam("ReferenceNumber") = depositID
          ' The same request object, now carrying CheckKey and the deposit ID in ccData, is passed
          ' on to store the card and address details on the receipt.
          receiptAddRequest.addParam("ccData", receiptAddParam)
          receiptAddRequest.addParam("receipt", newReceipt)

          fx.LogEvent(userKey, "Credit Card Receipt", referenceNumber, "updateCreditCardInfoAfterProcessed")
          ' Its returned response is not read here, so errors it records do not stop the auth code
          ' step.
          updateCreditCardInfoAfterProcessed(receiptAddRequest)
          fx.LogEvent(userKey, "Credit Card Receipt", referenceNumber, "updateReceiptWithAuthCode")
          Dim proccessAuth As Boolean = updateReceiptWithAuthCode(checkKey, authCode)

          ' The email goes out only when sptCheckUpdateCCAuthCode did not return a negative value.
          If proccessAuth Then emailCheckAuth(checkKey)
          checkKeys.Add(checkKey)
        Next

        data.Add("checkKeys", checkKeys)
        data.Add("approvedAmount", approvedAmount)

        ' Check keys are joined with ", " for the log, so keys 7 and 9 give "7, 9, ".
        Dim keyListString As String = String.Empty
        For Each ckKey As Long In checkKeys
          keyListString = keyListString & ckKey.ToString & ", "
        Next

        fx.LogEvent(userKey, "Credit Card Receipt", referenceNumber, "Check Keys: " & keyListString)
      Catch cEx As SystemException
        ' The exception is logged with its stack trace under companyKey and then rethrown to the
        ' caller.
        fx.LogEvent(userKey, "Credit Card Receipt", companyKey, "Message: " & cEx.Message, 0, "Message: " & cEx.Message & " StackTrace " & cEx.StackTrace)
        Throw cEx
      End Try
    End If

    Return MyBase.setResponse
  End Function

  ''' <summary>
  ''' With the multiCurrCCBill customization, the cash account is the processor's account for the
  ''' invoice's currency and GL company, and a GL company of 0 is sent as null. Otherwise the
  ''' invoice's own CashAccountKey is returned.
  ''' </summary>
  Private Function getCashAccountKey(invoice As ASObject) As Integer
    If MyBase.hasCustomization("multiCurrCCBill") Then
      Dim accountKey As Integer = 0
      Dim currencyID As String = invoice("CurrencyID")
      Dim glCompanyKey As Integer = u.OverrideBlank(invoice("GLCompanyKey"), 0, "")
      db.RemoveParameters()
      db.AddParameter("@CompanyKey", MyBase.companyKey)
      db.AddParameter("@CurrencyID", currencyID)
      If glCompanyKey > 0 Then db.AddParameter("@GLCompanyKey", glCompanyKey) Else db.AddParameter("@GLCompanyKey", DBNull.Value)
      Dim dr As DataRow = db.ExecuteDataRow("sptCCProcessorGetForCurrency")
      Return dr("CCCashAccountKey")
    Else
      Return invoice("CashAccountKey")
    End If
  End Function

  'this function is called by old CreditCard receipt when the user clicks 'save' instead of 'process' if they are editing a saved credit card
  'invalid code for Receipt Add
  Public Function updateCreditCardInfo(request As ASObject) As ASObject
    If Not MyBase.initRequest(request) Then Return MyBase.response

    ' Saves the card entered on the form onto the client's company row.
    Dim client As ASObject = parms("client")
    Dim ccData As ASObject = parms("ccData")
    Dim ClientKey As Long = client("CompanyKey")
    Dim CcNumberEncrypted As String
    CcNumberEncrypted = u.OverrideBlank(ccData("CCNumber"))
    ' An empty number skips both branches and is passed to the procedure as given.
    If CcNumberEncrypted.Length > 0 Then
      'if CcNumberEncrypted is masked it will contain "*" If it does, just assign "*" to Cc number.
      'otherwise, we have the whole number and we will encrypt that to store it in the DB.
      If CcNumberEncrypted.IndexOf("*") >= 0 Then
        CcNumberEncrypted = "*"
      Else
        CcNumberEncrypted = u.Encrypt(CcNumberEncrypted, True)
      End If
    End If

    db.RemoveParameters()
    db.AddParameter("@CompanyKey", ClientKey)
    db.AddParameter("@CardHolderName", u.DBValue(ccData("CardHolderName")))
    db.AddParameter("@CCNumber", u.DBValue(CcNumberEncrypted))
    db.AddParameter("@ExpMonth", u.DBValue(ccData("ExpMonth")))
    db.AddParameter("@ExpYear", u.DBValue(ccData("ExpYear")))
    db.AddParameter("@CVV", u.DBValue(ccData("CVV")))
    db.ExecNonQuery("sptCompanyUpdateCC")

    Return MyBase.setResponse
  End Function

  ''' <summary>
  ''' Stores the card holder, billing address, encrypted card number, auth code and currency details
  ''' on the receipt named by ccData CheckKey. chargeCC calls it with a RemoteObjectRequest, and
  ''' failures are recorded as errors in the response rather than thrown.
  ''' </summary>
  Private Function updateCreditCardInfoAfterProcessed(request As ASObject) As ASObject
    If Not MyBase.initRequest(request, True, False) Then Return MyBase.response
    Dim ccData As ASObject = parms("ccData")
    Dim receipt As ASObject = parms("receipt")

    Dim ccNumberEncrypted As String

    Dim currencyID As Object = receipt("CurrencyID")
    Dim accountKey As Integer
    Dim currencyDescription As String = String.Empty
    Dim glCompanyKey As Integer = u.OverrideBlank(receipt("GLCompanyKey"), 0, "")
    Dim exchangeRate As Double

    ' Without multiCurrCCBill the cash account key is 0 and the cash currency is empty. With it,
    ' both come from the processor row for the receipt's currency and GL company.
    If MyBase.hasCustomization("multiCurrCCBill") = False Then
      accountKey = 0
    Else
      db.RemoveParameters()
      db.AddParameter("@CompanyKey", MyBase.companyKey)
      db.AddParameter("@CurrencyID", u.DBValue(currencyID))
      If glCompanyKey > 0 Then db.AddParameter("@GLCompanyKey", u.DBValue(glCompanyKey)) Else db.AddParameter("@GLCompanyKey", DBNull.Value)
      Dim dr2 As DataRow = db.ExecuteDataRow("sptCCProcessorGetForCurrency")
      accountKey = dr2("CCCashAccountKey")
      currencyDescription = u.OverrideBlank(dr2("CashAccountCurrency"))
    End If
    ' The receipt's exchange rate is used below for both the cash rate and the transaction rate.
    exchangeRate = receipt("ExchangeRate")

    Try
      ccNumberEncrypted = u.OverrideBlank(ccData("CCNumber"))
      ' A non-empty number is encrypted before storage; an empty one stays empty.
      If ccNumberEncrypted.Length > 0 Then ccNumberEncrypted = u.Encrypt(ccNumberEncrypted, True)

      db.RemoveParameters()

      'updates the 3 elements from valuelist.js, update misc info into the receipt records
      db.AddParameter("@CheckKey", SqlDbType.Int, 16, u.DBValue(ccData("CheckKey")))
      db.AddParameter("@CardHolderName", SqlDbType.VarChar, 250, u.DBValue(ccData("CardHolderName")))
      db.AddParameter("@Address1", SqlDbType.VarChar, 100, u.DBValue(ccData("Address1")))
      db.AddParameter("@Address2", SqlDbType.VarChar, 100, u.DBValue(ccData("Address2")))
      db.AddParameter("@Address3", SqlDbType.VarChar, 100, u.DBValue(ccData("Address3")))
      db.AddParameter("@City", SqlDbType.VarChar, 100, u.DBValue(ccData("City")))
      db.AddParameter("@State", SqlDbType.VarChar, 50, u.DBValue(ccData("State")))
      db.AddParameter("@PostalCode", SqlDbType.VarChar, 20, u.DBValue(ccData("PostalCode")))
      db.AddParameter("@CustomerContactKey", u.DBValue(ccData("CustomerContactKey")))
      db.AddParameter("@Comment", SqlDbType.VarChar, 500, u.DBValue(ccData("Comment")))

      db.AddParameter("@CCNumber", SqlDbType.VarChar, 200, u.DBValue(ccNumberEncrypted))
      db.AddParameter("@ExpMonth", SqlDbType.VarChar, 2, u.DBValue(ccData("ExpMonth")))
      db.AddParameter("@ExpYear", SqlDbType.VarChar, 2, u.DBValue(ccData("ExpYear")))
      ' CVV is always written as null, so it is not stored on the receipt.
      db.AddParameter("@CVV", SqlDbType.VarChar, 10, DBNull.Value)
      db.AddParameter("@AuthCode", SqlDbType.VarChar, 100, u.DBValue(ccData("AuthCode")))
      db.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, currencyID)
      db.AddParameter("@CashAccountKey", SqlDbType.Int, u.DBValue(accountKey, 0))
      db.AddParameter("@CashCurrencyID", SqlDbType.VarChar, 10, currencyDescription)
      db.AddParameter("@CashExchangeRate", SqlDbType.Decimal, 16, exchangeRate)
      db.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, exchangeRate)
      db.AddParameter("@ReferenceNumber", SqlDbType.VarChar, 100, u.DBValue(ccData("ReferenceNumber")))
      db.ExecNonQuery("sptCheckUpdateCC")

      ' A return value of -1 from sptCheckUpdateCC is reported as error "-1". Other negative
      ' values add no error.
      If db.ReturnValue < 0 Then
        If db.ReturnValue = -1 Then
          MyBase.appendError("-1", "row", "", "")
        End If
      End If
    Catch ex As Exception
      ' Exceptions become error entries on the response.
      MyBase.appendError(ex.Message & " ", "row", "", "")
    End Try

    Return MyBase.setResponse

  End Function

  ''' <summary>
  ''' Emails the payment confirmation for a saved receipt to the current user. When GL companies are
  ''' used, the message text comes from the receipt's GL company, falling back to the company-wide
  ''' default. Either the GL company name or the company name is passed to the email page.
  ''' </summary>
  Private Function emailCheckAuth(checkKey As Long)
    Dim mail As New EmailV2(companyKey, userKey)
    db.RemoveParameters()
    db.AddParameter("@CheckKey", SqlDbType.Int, 16, checkKey)
    Dim drCheck As DataRow = db.ExecuteDataRow("sptCheckGet")

    Dim emailMsg As String
    Dim glcompName As String
    Dim prefRow As DataRow = fx.GetPreferenceRow(companyKey)
    ' With UseGLCompany = 1 and an empty GL company message, the DefaultCCReceiptMessage
    ' preference is used.
    If (u.OverrideBlank(prefRow("UseGLCompany"), 0) = 1) Then
      glcompName = u.OverrideBlank(drCheck("GLCompanyName"))
      Dim glCompRow As DataRow = (fx.GetGLCompanyRow(u.OverrideBlank(drCheck("GLCompanyKey"), 0)))
      emailMsg = u.OverrideBlank(glCompRow("GLCoDefaultCCReceiptMessage"), u.OverrideBlank(prefRow("DefaultCCReceiptMessage"), ""))
    Else
      glcompName = fx.GetCompanyName(companyKey)
      emailMsg = u.OverrideBlank(prefRow("DefaultCCReceiptMessage"), "")
    End If
    Dim emailData As New ASObject()
    emailData("glCompanyName") = glcompName
    emailData("emailMessage") = u.OverrideBlank(emailMsg, "")
    ' Nothing is sent when the user has no email address or when processEmailPage returns 0 or
    ' less.
    If Me.userEmail <> "" Then
      With mail
        Dim sendEMail As Long = .processEmailPage(EmailV2.EmailType.CheckAuth, checkKey, emailData)
        If sendEMail > 0 Then
          ' The subject is handed to localizeSubject in its pipe-delimited form.
          .subject = .localizeSubject("|36806|Your payment has been received|", EmailV2.EmailType.CheckAuth)
          .addTo(u.OverrideNull(Me.userEmail))
          .from = u.OverrideBlank(Me.getPreference("SystemEmail"))
          .sendMail("", "tCheck", checkKey.ToString)
        End If
      End With
    End If
  End Function

  'may be invalid, only called from valuelist.js within addCCReceiptDialog(application.js)
  Protected Friend Function emailCheckAuth(request As ASObject) As ASObject
    If Not MyBase.initRequest(request, True, False) Then Return response
    ' Sends or resends the confirmation for a receipt to the address and subject the caller
    ' supplies.
    Dim checkKey As Long = u.OverrideBlank(parms("checkKey"), 0, "")
    Dim mailTo As ASObject = parms("email")
    Dim subject As String = mailTo("Subject")
    Dim emailTo As String = mailTo("To")
    Dim resend As Boolean = u.OverrideBlank(parms("resend"), False, "")

    db.RemoveParameters()
    db.AddParameter("@companyKey", Me.companyKey)
    db.AddParameter("@checkKey", checkKey)

    ' Looks up an existing send log row for this receipt. Its key is passed to sendMail only when
    ' resend is set.
    Dim emailSendKey As Long = db.ExecScalar(CommandType.Text, "SELECT EmailSendLogKey FROM tEmailSendLog WHERE EntityKey = @checkKey AND CompanyKey = @companyKey")
    Dim mail As New EmailV2(companyKey, userKey)
    ' The send is gated on the current user's email, even though the mail goes to the caller's
    ' address.
    If Me.userEmail <> "" Then
      With mail
        Dim sendEMail As Long = .processEmailPage(EmailV2.EmailType.CheckAuth, checkKey, Nothing, False)
        If sendEMail > 0 Then
          ' A blank subject falls back to the default pipe-delimited subject.
          .subject = .localizeSubject(u.OverrideBlank(subject, "|0|Your payment has been received|"), EmailV2.EmailType.CheckAuth)
          .addTo(u.OverrideNull(emailTo))
          .from = u.OverrideBlank(Me.getPreference("SystemEmail"))
          If resend = True Then .sendMail("", "tCheck", checkKey.ToString, "", emailSendKey) Else .sendMail("", "tCheck", checkKey.ToString)
        End If
      End With
    End If

    Return MyBase.setResponse()
  End Function

  ''' <summary>
  ''' Inserts or updates an address from the form and returns the saved row.
  ''' </summary>
  Public Function updateAddress(request As ASObject) As ASObject
    If Not MyBase.initRequest(request) Then Return MyBase.response
    Dim address As ASObject = parms("address")

    db.RemoveParameters()
    db.AddParameter("@AddressKey", SqlDbType.Int, 16, address("AddressKey"))
    db.AddParameter("@OwnerCompanyKey", SqlDbType.Int, 16, address("OwnerCompanyKey"))
    db.AddParameter("@CompanyKey", SqlDbType.Int, 16, address("CompanyKey"))
    ' Entity and EntityKey are read from the Enity and EnityKey keys, and EntityKey falls back to
    ' CompanyKey when null.
    db.AddParameter("@Entity", SqlDbType.VarChar, 50, u.DBValue(address("Enity")))
    db.AddParameter("@EntityKey", SqlDbType.Int, 16, u.DBValue(u.OverrideNull(address("EnityKey"), address("CompanyKey"))))
    ' The address name defaults to "Main Address" when null.
    db.AddParameter("@AddressName", SqlDbType.VarChar, 200, u.OverrideNull(address("AddressName"), "Main Address"))
    db.AddParameter("@Address1", SqlDbType.VarChar, 100, u.DBValue(address("Address1")))
    db.AddParameter("@Address2", SqlDbType.VarChar, 100, u.DBValue(address("Address2")))
    db.AddParameter("@Address3", SqlDbType.VarChar, 100, u.DBValue(address("Address3")))
    db.AddParameter("@City", SqlDbType.VarChar, 100, u.DBValue(address("City")))
    db.AddParameter("@State", SqlDbType.VarChar, 50, u.DBValue(address("State")))
    db.AddParameter("@PostalCode", SqlDbType.VarChar, 20, u.DBValue(address("PostalCode")))
    db.AddParameter("@Country", SqlDbType.VarChar, 50, u.DBValue(address("Country")))
    db.AddParameter("@Active", SqlDbType.TinyInt, 16, 1)
    db.ExecNonQuery("sptAddressUpdate")

    'need this as it indicates that the sp has ran as a 0 would mean nothing was updated or inserted
    If db.ErrorCount = 0 Then
      ' A return value of -1 means failure; a non-negative value is the saved AddressKey.
      If db.ReturnValue < 0 Then
        If db.ReturnValue = -1 Then
          u.ErrorAdd("Address could not be updated")
        End If

      Else
        Dim addressKey As Long = db.ReturnValue
        ' A new address, with AddressKey 0 or null, becomes the company's default address, so
        ' loadModule picks it up when no billing address is set.
        If u.OverrideNull(address("AddressKey"), 0) = 0 Then
          db.RemoveParameters()
          db.AddParameter("@DefaultAddressKey", addressKey)
          db.AddParameter("@CompanyKey", u.DBValue(address("CompanyKey")))
          db.ExecNonQuery(System.Data.CommandType.Text, "Update tCompany Set DefaultAddressKey = @DefaultAddressKey Where CompanyKey = @CompanyKey", True)
        End If

        db.RemoveParameters()
        db.AddParameter("@AddressKey", addressKey)
        ' Reloads the address so the caller gets the stored values, including a newly assigned
        ' key.
        data.Add("address", db.ExecuteASObject("sptAddressGet"))
      End If
    End If

    Return MyBase.setResponse()
  End Function

  'the saved card goes to the client masked; a masked number is charged with the card saved for the invoice's client
  Private Function savedCCNumber(invoices As Array) As String
    ' Returns an empty string when there are no invoices or the invoice or client row is missing.
    ' Only the first invoice is read, so a charge uses the card of that invoice's client.
    If invoices.Length = 0 Then Return String.Empty
    db.RemoveParameters()
    db.AddParameter("@InvoiceKey", u.OverrideBlank(invoices(0).Item("InvoiceKey"), 0, ""))
    Dim drInvoice As DataRow = db.ExecuteDataRow("sptInvoiceGet")
    If IsNothing(drInvoice) Then Return String.Empty
    db.RemoveParameters()
    db.AddParameter("@CompanyKey", drInvoice("ClientKey"))
    Dim drClient As DataRow = db.ExecuteDataRow("sptCompanyGet")
    If IsNothing(drClient) Then Return String.Empty
    Return u.Decrypt(u.OverrideNull(drClient("CCNumber")), True)
  End Function

  ''' <summary>
  ''' Looks up the client of the given invoice only while _clientKey is 0, then keeps returning that
  ''' cached value. chargeCC relies on resetting it to 0 before its loop.
  ''' </summary>
  Private Function setClientKey(invoiceKey As Long) As Long
    If _clientKey = 0 Then
      db.RemoveParameters()
      db.AddParameter("@InvoiceKey", invoiceKey)

      Dim drClient As DataRow = db.ExecuteDataRow("sptInvoiceGet")
      _clientKey = drClient("ClientKey")
    End If
    Return _clientKey
  End Function

  ''' <summary>
  ''' Writes the auth code to the receipt. A negative procedure return gives False, which chargeCC
  ''' uses to skip the email.
  ''' </summary>
  Private Function updateReceiptWithAuthCode(checkKey As Long, authCode As String) As Boolean
    db.RemoveParameters()
    db.AddParameter("@CheckKey", checkKey)
    db.AddParameter("@AuthCode", authCode)

    db.ExecNonQuery("sptCheckUpdateCCAuthCode")

    If db.ReturnValue < 0 Then
      Return False
    Else
      Return True
    End If
  End Function

  ''' <summary>
  ''' Charges the card from parms ccData. On success it leaves AuthCode and ApprovedAmount in
  ''' response data; on failure it adds error entries. The ChargeMgr route is used when the
  ''' multiCurrCCBill customization is absent or when the CCProcessor preference equals 10.
  ''' Otherwise the charge goes through Authorize.Net.
  ''' </summary>
  Private Function processCreditCard(request As ASObject) As ASObject
    Dim prefRow As DataRow = fx.GetPreferenceRow(companyKey)

    If MyBase.hasCustomization("multiCurrCCBill") = False Or u.OverrideNull(prefRow("CCProcessor"), 0) = 10 Then
      Dim ccData As ASObject = parms("ccData")
      Dim invoices As Array = parms("invoices")
      Dim totalAmount As Double = ccData("CheckAmount")

      Dim cFun As New Functions

      Dim ccProcessorKey As Long = u.OverrideNull(prefRow("CCProcessor"), 0)
      Dim ccPartner As String = u.OverrideNull(prefRow("CCPartnerID"))
      Dim ccLoginID As String = u.OverrideNull(prefRow("CCLoginID"))
      Dim ccPassword As String = u.OverrideNull(prefRow("CCPassword"))
      Dim ccAltURL As String = u.OverrideNull(prefRow("CCAltURL"))
      Dim aNTranKey As String = u.OverrideNull(prefRow("ANTranKey"))
      Dim aNHashSecret As String = u.OverrideNull(prefRow("ANHashSecret"))

      ' The currency defaults to USD and takes the first invoice's currency when invoices exist. A
      ' blank invoice currency stays USD.
      Dim ccCurrencyID As String = "USD"
      Dim cm As New ChargeMgr()
      Dim address As String
      Dim referenceNumber As String = u.OverrideBlank(ccData("ReferenceNumber"), companyKey, "")

      If invoices.Length > 0 Then
        ccCurrencyID = u.OverrideBlank(invoices(0).Item("CurrencyID"), "USD")
      End If
      Dim ccNumber As String = u.OverrideBlank(ccData("CCNumber"))
      ' A masked number means the saved card, which savedCCNumber resolves.
      If ccNumber.IndexOf("*") >= 0 Then ccNumber = savedCCNumber(invoices)
      address = ccData("Address1")
      address = u.AppendText(address, " ", ccData("Address2"), "<br>")
      address = u.AppendText(address, " ", ccData("Address3"), "<br>")
      Try
        With cm
          .CCProcessor = ccProcessorKey
          .CCPartner = ccPartner
          .CCLoginID = ccLoginID
          .CCPassword = ccPassword
          .Address = ccData("Address1")
          .CardHolderName = ccData("CardHolderName")
          .Address = address
          .City = ccData("City")
          .State = ccData("State")
          .PostalCode = ccData("PostalCode")
          .ReferenceNumber = ccData("ReferenceNumber")
          .ExpMonth = ccData("ExpMonth")
          .ExpYear = ccData("ExpYear")
          .ANTranKey = aNTranKey
          .ANHashSecret = aNHashSecret
          .CustomerCountry = ccData("BCountry")
          .CustomerEmail = ccData("Email")
          .CustomerID = ccData("ClientID")
          .CustomerPhone = ccData("Phone1")
          .CCNumber = ccNumber
          .Amount = ccData("CheckAmount")
          .Comment = ccData("Comment")
          .CVV = ccData("CVV")
          .CurrencyCode = ccCurrencyID
          ' CreditCardTestMode set to "true", in any case, puts ChargeMgr in test mode.
          If u.GetAppSetting("CreditCardTestMode").ToLower = "true" Then .TestMode = True

          ' FakeProcessCharge set to YES, in any case, skips the processor: the auth code is a
          ' fixed test text and the full CheckAmount is approved.
          If u.GetAppSetting("FakeProcessCharge").ToUpper = "YES" Then
            .AuthCode = "TEST auth success"
            response("data")("AuthCode") = .AuthCode
            .ApprovedAmount = ccData("CheckAmount")
            ' CCAmountApprovedTest lowers the approved amount by 100 to simulate a partial
            ' approval. A CheckAmount of 500 is approved as 400, which sends chargeCC through its
            ' spreading of a partial amount.
            If (MyBase.hasCustomization("CCAmountApprovedTest")) Then
              .ApprovedAmount = .ApprovedAmount - 100
            End If
            response("data")("ApprovedAmount") = .ApprovedAmount
          Else 'NOT TEST MODE
            fx.LogEvent(userKey, "Credit Card Receipt", referenceNumber, "calling cm.ProcessCharge")
            If .ProcessCharge = True Then
              ' A true result with error text is still treated as a failure, and no AuthCode is
              ' set.
              If .ErrorHTML.Length > 0 Then
                MyBase.appendError(.ErrorHTML, "row", "", "")
                fx.LogEvent(userKey, "Credit Card Receipt", referenceNumber, "cm.ProcessCharge true but ErrorHTMl " & .ErrorHTML)
              Else
                response("data")("AuthCode") = .AuthCode
                If (MyBase.hasCustomization("CCAmountApprovedTest")) Then
                  .ApprovedAmount = .ApprovedAmount - 100
                End If
                response("data")("ApprovedAmount") = .ApprovedAmount
                fx.LogEvent(userKey, "Credit Card Receipt", referenceNumber, "cm.ProcessCharge true AuthCode " & .AuthCode)
                fx.LogEvent(userKey, "Credit Card Receipt", referenceNumber, "transaction ID: " & .TransactionID & " ApprovedAmount " & .ApprovedAmount)
              End If
            Else
              MyBase.appendError(.ErrorHTML, "row", "", "")
              fx.LogEvent(userKey, "Credit Card Receipt", referenceNumber, "cm.ProcessCharge return false " & .ErrorHTML)
            End If
          End If
        End With
      Catch ex As Exception
        ' The exception is turned into an error and logged with its stack trace, so the failure
        ' reaches chargeCC as an error rather than an exception.
        MyBase.appendError(ex.Message, "row", "", "")
        fx.LogEvent(userKey, "Credit Card Receipt", referenceNumber, "ProcCC:" & ex.Message + ",st:" + ex.StackTrace)
      End Try
    Else
      Return processAuthorizeDotNetCharge(request)
    End If

    Return MyBase.setResponse
  End Function

  ''' <summary>
  ''' Builds the default objects for a new credit card receipt: newReceipt, a newSale template and a
  ''' newPrePayment template. The defaults below read data("init")("prefs") after packageSetup runs
  ''' with the prefFields list, so that call has to come first. chargeCC uses only newReceipt.
  ''' </summary>
  Private Function loadReceiptAdd(request As ASObject) As ASObject
    If Not MyBase.initRequest(request) Then Return MyBase.response

    'load the fields the user needs access too
    Dim modFields As String = "adminUserSettings,billingpayments,gl_currencyrates,cm_editacctinfo"
    Dim prefFields As String = "UseClass,RequireClasses,DefaultClassKey,DefaultClassID,DefaultClassName,UseOffice,RequireOffice,UseDepartment,RequireDepartment,CCProcessor"
    prefFields = prefFields & ",UseGLCompany,RequireGLCompany,DefaultGLCompanyKey,DefaultGLCompanyID,DefaultGLCompanyName,CheckMethodKey,CheckMethod,RestrictToGLCompany"
    prefFields = prefFields & ",RequireGLAccounts,UseMedia,MultiCurrency,CurrencyID,UseBillingTitles,DefaultCashAccountKey,DefaultCashAccountNumber,DefaultCashAccountName"
    prefFields = prefFields & ",DefaultSalesAccountKey,DefaultSalesAccountNumber,DefaultSalesAccountName,UnappliedCashAccountNumber,UnappliedCashAccountName,UnappliedCashAccountKey,"
    prefFields = prefFields & ",CCCashAccountKey,CCCashAccountNumber,CCCashAccountName"
    Dim modNames As String = ""
    Dim extraObjects As String = "receiptAddSession"

    Dim extraTables As String = "tClass,tOffice,tDepartment,tGLCompany,tGLCompanyMap,tSalesTax"
    MyBase.packageSetup(data, modNames, modFields, prefFields, extraObjects, extraTables)

    Dim criteria As String = ""
    Dim recentKeys As String = u.OverrideBlank(parms("recentReceiptKeys"), "0")

    Dim preference As ASObject = New ASObject
    Dim culture As Long
    Dim prefRow As DataRow = fx.GetPreferenceRow(companyKey)
    ' Culture defaults to 1033 when unset and sets the date format of DepositID.
    culture = u.OverrideNull(prefRow("Culture"), 1033)

    'Load Variables used to create new check

    preference = New ASObject
    ' Both dates are today's date without a time part.
    preference("CheckDate") = CDate(Now.ToShortDateString)
    preference("PostingDate") = CDate(Now.ToShortDateString)
    ' DepositID is the local-format date, then "cc", then the HHmmss time.
    preference("DepositID") = u.ToLocalDate(Now.ToShortDateString, culture) + "cc" + DateTime.Now.ToString("HHmmss")
    preference("CheckAmount") = 0
    preference("OriginalAmount") = 0
    preference("OriginalOpen") = 0
    preference("AddMoreReceipts") = 0
    ' The cash account key prefers CCCashAccountKey, then DefaultCashAccountKey, then 0.
    preference("CashAccountKey") = u.OverrideBlank(data("init")("prefs")("CCCashAccountKey"), u.OverrideBlank(data("init")("prefs")("DefaultCashAccountKey"), 0), "")
    preference("CashAccountNumber") = u.OverrideBlank(data("init")("prefs")("CCAccountNumber"), "")
    preference("CashAccountName") = u.OverrideBlank(data("init")("prefs")("CCCashAccountName"), "")
    preference("PrepayAccountKey") = u.OverrideBlank(data("init")("prefs")("UnappliedCashAccountKey"), 0, "")
    preference("PrepayAccountNumber") = u.OverrideBlank(data("init")("prefs")("UnappliedCashAccountNumber"), "")
    preference("PrepayAccountName") = u.OverrideBlank(data("init")("prefs")("UnappliedCashAccountName"), "")
    preference("CCProcessor") = u.OverrideBlank(data("init")("prefs")("CCProcessor"), 0, "")
    preference("PostOnSave") = 0

    If u.OverrideBlank(data("init")("prefs")("UseClass"), 0, "") = 1 Then
      preference("ClassKey") = u.OverrideBlank(data("init")("prefs")("DefaultClassKey"), 0, "")
      preference("ClassID") = u.OverrideBlank(data("init")("prefs")("DefaultClassID"), "")
      preference("ClassName") = u.OverrideBlank(data("init")("prefs")("DefaultClassName"), "")
    End If
    If u.OverrideBlank(data("init")("prefs")("UseGLCompany"), 0, "") = 1 Then
      If u.OverrideBlank(data("init")("prefs")("DefaultGLCompanyKey"), 0, "") > 0 Then
        preference("GLCompanyKey") = u.OverrideBlank(data("init")("prefs")("DefaultGLCompanyKey"), 0, "")
        preference("GLCompanyID") = u.OverrideBlank(data("init")("prefs")("DefaultGLCompanyID"), "")
        preference("GLCompanyName") = u.OverrideBlank(data("init")("prefs")("DefaultGLCompanyName"), "")
      End If
    End If
    ' A check method named Credit Card takes priority over the preferred check method. When
    ' neither exists, no method is set.
    Dim ccPaymentMethodKey As Long = getCCPaymentMethodKey()
    If ccPaymentMethodKey > 0 Then
      preference("CheckMethodKey") = ccPaymentMethodKey
      preference("CheckMethod") = "Credit Card"
    ElseIf u.OverrideBlank(data("init")("prefs")("CheckMethodKey"), 0, "") > 0 Then
      preference("CheckMethodKey") = u.OverrideBlank(data("init")("prefs")("CheckMethodKey"), 0, "")
      preference("CheckMethod") = u.OverrideBlank(data("init")("prefs")("CheckMethod"), "")
    End If

    ' The cash currency comes from the default cash account only when multi-currency is on and
    ' that account has a currency. Every other case leaves CashCurrencyID null, and the cash
    ' exchange rate is 1 in all cases.
    If u.OverrideBlank(data("init")("prefs")("MultiCurrency"), 0, "") = 1 Then
      If u.OverrideBlank(data("init")("prefs")("DefaultCashAccountKey"), 0, "") > 0 Then
        Dim acctRow As DataRow = fx.GetAccountRow(u.OverrideBlank(data("init")("prefs")("DefaultCashAccountKey"), 0, ""))
        If Not acctRow Is Nothing Then
          If u.OverrideBlank(acctRow("CurrencyID"), "").Length > 0 Then
            preference("CashCurrencyID") = acctRow("CurrencyID")
            preference("CashCurrencyDescription") = ""
            preference("CashExchangeRate") = 1
          Else
            preference("CashCurrencyID") = DBNull.Value
            preference("CashCurrencyDescription") = ""
            preference("CashExchangeRate") = 1
          End If
        Else
          preference("CashCurrencyID") = DBNull.Value
          preference("CashCurrencyDescription") = ""
          preference("CashExchangeRate") = 1
        End If
      Else
        preference("CashCurrencyID") = DBNull.Value
        preference("CashCurrencyDescription") = ""
        preference("CashExchangeRate") = 1
      End If
    Else
      preference("CashCurrencyID") = DBNull.Value
      preference("CashCurrencyDescription") = ""
      preference("CashExchangeRate") = 1
    End If
    ' The receipt currency starts null at rate 1, and chargeCC fills CurrencyID and ExchangeRate
    ' from the invoices.
    preference("CurrencyID") = DBNull.Value
    preference("CurrencyDescription") = ""
    preference("ExchangeRate") = 1
    preference("DefaultSalesAccountKey") = u.OverrideBlank(data("init")("prefs")("DefaultSalesAccountKey"), 0, "")
    preference("DefaultSalesAccountNumber") = u.OverrideBlank(data("init")("prefs")("DefaultSalesAccountNumber"), "")
    preference("DefaultSalesAccountName") = u.OverrideBlank(data("init")("prefs")("DefaultSalesAccountName"), "")
    data.Add("newReceipt", preference)

    'A Sales ASObject this data will create a sales ASObject except the missing Tax info and InvoiceKey
    Dim ziSales As New ASObject
    ' The sale template uses the default sales account with a zero amount. Class, office and
    ' department fields are present only when the matching preference is on.
    ziSales("GLAccountKey") = u.OverrideBlank(data("init")("prefs")("DefaultSalesAccountKey"), 0, "")
    ziSales("AccountNumber") = u.OverrideBlank(data("init")("prefs")("DefaultSalesAccountNumber"), "")
    ziSales("AccountName") = u.OverrideBlank(data("init")("prefs")("DefaultSalesAccountName"), "")
    ziSales("Amount") = 0
    ziSales("SalesDescription") = DBNull.Value

    If u.OverrideBlank(data("init")("prefs")("UseClass"), 0, "") = 1 Then
      ziSales("SalesClassKey") = u.OverrideBlank(data("init")("prefs")("DefaultClassKey"), 0, "")
      ziSales("SalesClassID") = u.OverrideBlank(data("init")("prefs")("DefaultClassID"), "")
      ziSales("SalesClassName") = u.OverrideBlank(data("init")("prefs")("DefaultClassName"), "")
    End If
    If u.OverrideBlank(data("init")("prefs")("UseOffice"), 0, "") = 1 Then
      ziSales("OfficeKey") = 0
      ziSales("OfficeID") = DBNull.Value
      ziSales("OfficeName") = DBNull.Value
    End If
    If u.OverrideBlank(data("init")("prefs")("UseDepartment"), 0, "") = 1 Then
      ziSales("DepartmentKey") = 0
      ziSales("DepartmentName") = DBNull.Value
    End If
    ziSales("TargetGLCompanyKey") = 0
    ziSales("TargetGLCompanyID") = DBNull.Value
    ziSales("TargetGLCompanyName") = DBNull.Value
    ziSales("SalesTaxKey") = 0
    ziSales("SalesTaxID") = DBNull.Value
    ziSales("SalesTaxName") = DBNull.Value
    ziSales("InvoiceKey") = DBNull.Value
    ziSales("Prepay") = DBNull.Value

    data.Add("newSale", ziSales)

    'a payment ASObject
    Dim zPayment As New ASObject
    zPayment("Amount") = 0
    data.Add("newPrePayment", zPayment)

    Return MyBase.setResponse

  End Function

  ''' <summary>
  ''' Returns the key of the check method named Credit Card, or 0 when none exists or the key does
  ''' not parse.
  ''' </summary>
  Private Function getCCPaymentMethodKey() As Long
    Dim ccPayMethodKey As Long = 0
    db.RemoveParameters()
    db.AddParameter("@CompanyKey", companyKey)
    db.AddParameter("@CheckMethod", "Credit Card")
    Dim dr As DataRow = db.ExecuteDataRow("sptCheckMethodGetByCheckMethod")
    If IsNothing(dr) = False Then
      Long.TryParse(dr("CheckMethodKey").ToString, ccPayMethodKey)
    End If
    Return ccPayMethodKey
  End Function

  ''' <summary>
  ''' Charges the card through the Authorize.Net API as one auth-capture transaction. The API
  ''' credentials come from the processor row for the company, GL company and currency. On approval,
  ''' AuthCode and ApprovedAmount (the full requested amount) go into response data; otherwise error
  ''' codes are added and logged. It reads parms without calling initRequest, so it depends on its
  ''' caller having set up the request.
  ''' </summary>
  Function processAuthorizeDotNetCharge(request As ASObject) As ASObject
    Dim ccData As ASObject = parms("ccData")
    Dim invoices As Array = parms("invoices")
    Dim referenceNumber As String = u.OverrideBlank(ccData("ReferenceNumber"), companyKey, "")

    Dim cFun As New Functions
    Dim ccCurrencyID As String = ""
    Dim ccGLCompanyKey As Integer

    ' Currency and GL company come from the first invoice. With no invoices, the currency stays
    ' empty and the GL company 0.
    If invoices.Length > 0 Then
      ccCurrencyID = u.OverrideBlank(invoices(0).Item("CurrencyID"), "USD")
      ccGLCompanyKey = invoices(0).Item("GLCompanyKey")
    End If
    Dim amount As Decimal = ccData("CheckAmount")
    Dim creditCardNumber As String = u.OverrideBlank(ccData("CCNumber"))
    If creditCardNumber.IndexOf("*") >= 0 Then creditCardNumber = savedCCNumber(invoices)
    Dim expirationMonth As String = ccData("ExpMonth")
    Dim expirationYear As String = ccData("ExpYear")
    Dim CVV As String = ccData("CVV")

    Dim address As String
    address = ccData("Address1")
    address = u.AppendText(address, " ", ccData("Address2"), "<br>")
    address = u.AppendText(address, " ", ccData("Address3"), "<br>")

    Dim street As String = address
    Dim city As String = ccData("City")
    Dim state As String = ccData("State")
    Dim postalCode = ccData("PostalCode")
    Dim cardHolderName = ccData("CardHolderName")
    ' The card holder name splits at the first space, so "First Middle Last" gives first name
    ' "First" and last name "Middle Last". A single word leaves the last name empty.
    Dim nameParts() As String = CStr(cardHolderName).Trim().Split(New Char() {" "c}, 2)
    Dim firstName As String = nameParts(0)
    Dim lastName As String = If(nameParts.Length > 1, nameParts(1).Trim(), String.Empty)
    Dim authCode As String = String.Empty

    Dim apiLoginId As String = String.Empty
    Dim apiKey As String = String.Empty

    db.RemoveParameters()
    db.AddParameter("@CompanyKey", companyKey)
    If ccGLCompanyKey > 0 Then db.AddParameter("@GLCompanyKey", ccGLCompanyKey) Else db.AddParameter("@GLCompanyKey", DBNull.Value)
    ' USD leaves @CurrencyID out of the processor lookup.
    If ccCurrencyID <> "USD" Then db.AddParameter("@CurrencyID", ccCurrencyID)
    Dim drKeyInfo As DataRow = db.ExecuteDataRow("sptCCProcessorGetForCurrency")
    ' With no processor row, the login ID and key stay empty.
    If IsNothing(drKeyInfo) = False Then
      apiLoginId = drKeyInfo("APILoginID")
      apiKey = drKeyInfo("APITransactionKey")
    End If

    Try
      fx.LogEvent(userKey, "DORLEMEX-Private", referenceNumber, "calling cm.ProcessCharge")

      Dim runEnvironment As AuthorizeNet.Environment
      ' The sandbox is used only when the key equals one of two fixed values. Any other key,
      ' including an empty one, targets production.
      If apiKey = "SANDBOX_TRANSACTION_KEY_1" Or apiKey = "SANDBOX_TRANSACTION_KEY_2" Then
        runEnvironment = AuthorizeNet.Environment.SANDBOX
        Console.WriteLine("Sample written for the SANDBOX environment.")
      Else
        'used for live Authorize.net 
        runEnvironment = AuthorizeNet.Environment.PRODUCTION
      End If
      'define the merchant information (access control list)
      Dim merchantAuthenticationType As AuthorizeNet.Api.Contracts.V1.merchantAuthenticationType = _
        New AuthorizeNet.Api.Contracts.V1.merchantAuthenticationType()
      merchantAuthenticationType.name = apiLoginId
      merchantAuthenticationType.Item = apiKey
      merchantAuthenticationType.ItemElementName = AuthorizeNet.Api.Contracts.V1.ItemChoiceType.transactionKey
      'Define the customer as well as their credit card information
      Dim creditCard As AuthorizeNet.Api.Contracts.V1.creditCardType = _
        New AuthorizeNet.Api.Contracts.V1.creditCardType()
      creditCard.cardNumber = creditCardNumber
      ' A two-digit year YY and month MM become 20YY-MM.
      creditCard.expirationDate = "20" & expirationYear & "-" & expirationMonth
      creditCard.cardCode = CVV
      Dim customerAddressType As AuthorizeNet.Api.Contracts.V1.customerAddressType = _
      New AuthorizeNet.Api.Contracts.V1.customerAddressType()
      customerAddressType.firstName = firstName
      customerAddressType.lastName = lastName
      customerAddressType.address = street
      customerAddressType.city = city
      customerAddressType.state = state
      customerAddressType.zip = postalCode
      ' The billing email is a fixed value, not the form's Email field.
      customerAddressType.email = "billing.contact@mail.example"
      Dim billingAddressType As AuthorizeNet.Api.Contracts.V1.customerAddressType = _
        New AuthorizeNet.Api.Contracts.V1.customerAddressType()

      'standard api call to retrieve response
      Dim paymentType As AuthorizeNet.Api.Contracts.V1.paymentType = New AuthorizeNet.Api.Contracts.V1.paymentType()
      paymentType.Item = creditCard
      'Create the payment transaction request
      Dim txnRequest As AuthorizeNet.Api.Contracts.V1.transactionRequestType = _
        New AuthorizeNet.Api.Contracts.V1.transactionRequestType()

      ' A single line item carries the full amount.
      Dim lineItems(1) As AuthorizeNet.Api.Contracts.V1.lineItemType
      lineItems(0) = New AuthorizeNet.Api.Contracts.V1.lineItemType()
      lineItems(0).itemId = "1"
      lineItems(0).name = "item1"
      lineItems(0).quantity = 1
      lineItems(0).unitPrice = amount

      ' authCaptureTransaction authorizes and captures the charge in one request.
      txnRequest.transactionType = AuthorizeNet.Api.Contracts.V1.transactionTypeEnum.authCaptureTransaction.ToString
      txnRequest.amount = amount
      txnRequest.payment = paymentType
      txnRequest.billTo = customerAddressType
      txnRequest.lineItems = lineItems

      'Make the API Request
      Dim request1 As AuthorizeNet.Api.Contracts.V1.createTransactionRequest = _
      New AuthorizeNet.Api.Contracts.V1.createTransactionRequest()
      request1.transactionRequest = txnRequest
      request1.merchantAuthentication = merchantAuthenticationType

      Dim controller As AuthorizeNet.Api.Controllers.createTransactionController = _
        New AuthorizeNet.Api.Controllers.createTransactionController(request1)
      ' Sends the request to the chosen environment; GetApiResponse then returns the parsed reply
      ' or Nothing.
      controller.Execute(runEnvironment)

      Dim response1 As AuthorizeNet.Api.Contracts.V1.createTransactionResponse = controller.GetApiResponse()
      'If (response1 is null) there's a communications error.  
      If (Not IsNothing(response1)) Then

        ' Ok with transaction messages is an approval. Ok without them is a declined transaction,
        ' and its first error is reported.
        If response1.messages.resultCode = AuthorizeNet.Api.Contracts.V1.messageTypeEnum.Ok Then
          'Request is valid
          If Not IsNothing(response1.transactionResponse.messages) Then 'a null message means no messages, so  handle a null response accordingly
            fx.LogEvent(userKey, "DORLEMEX-Private", referenceNumber, "Successfully created transaction with Transaction ID: " + response1.transactionResponse.transId)
            fx.LogEvent(userKey, "DORLEMEX-Private", referenceNumber, "Response Code: " + response1.transactionResponse.responseCode.ToString())
            fx.LogEvent(userKey, "DORLEMEX-Private", referenceNumber, "Message Code: " + response1.transactionResponse.messages(0).code)
            fx.LogEvent(userKey, "DORLEMEX-Private", referenceNumber, "Description: " + response1.transactionResponse.messages(0).description)
            fx.LogEvent(userKey, "DORLEMEX-Private", referenceNumber, "Success, Transaction Code : " + response1.transactionResponse.transId)
            fx.LogEvent(userKey, "DORLEMEX-Private", referenceNumber, "Success, Auth Code : " + response1.transactionResponse.authCode)
            authCode = response1.transactionResponse.authCode
            response("data")("AuthCode") = authCode
            ' The approved amount is recorded as the full requested amount.
            response("data")("ApprovedAmount") = u.OverrideBlank(amount, 0.0)

          Else
            fx.LogEvent(userKey, "DORLEMEX-Private", referenceNumber, "Failed Transaction.")
            If Not IsNothing(response1.transactionResponse.errors) Then
              fx.LogEvent(userKey, "DORLEMEX-Private", referenceNumber, "Error Code: " + response1.transactionResponse.errors(0).errorCode)
              fx.LogEvent(userKey, "DORLEMEX-Private", referenceNumber, "Error message: " + response1.transactionResponse.errors(0).errorText)
              u.ErrorAdd("Error Code: " & response1.transactionResponse.errors(0).errorCode)
            End If
          End If
        Else
          ' A non-Ok result reports every transaction error when there are any, otherwise the
          ' first top-level message.
          fx.LogEvent(userKey, "DORLEMEX-Private", referenceNumber, "Failed Transaction.")
          If (Not IsNothing(response1.transactionResponse) AndAlso Not IsNothing(response1.transactionResponse.errors)) Then
            For i As Integer = 0 To response1.transactionResponse.errors.Length - 1
              fx.LogEvent(userKey, "DORLEMEX-Private", referenceNumber, "Error Code: " + response1.transactionResponse.errors(i).errorCode)
              fx.LogEvent(userKey, "DORLEMEX-Private", referenceNumber, "Error message: " + response1.transactionResponse.errors(i).errorText)
              u.ErrorAdd("Error Code: " & response1.transactionResponse.errors(i).errorCode)
            Next

          Else
            fx.LogEvent(userKey, "DORLEMEX-Private", referenceNumber, "Error Code: " + response1.messages.message(0).code)
            fx.LogEvent(userKey, "DORLEMEX-Private", referenceNumber, "Error message: " + response1.messages.message(0).text)
            u.ErrorAdd("Error Code: " & response1.messages.message(0).code)
          End If
        End If
      Else
        ' Without a response, the controller's result messages are joined into one error code.
        If Not IsNothing(controller.GetResults()) Then
          Dim errorCode As String = String.Empty
          For Each message As String In controller.GetResults()
            errorCode = errorCode + message.ToString()
          Next
          fx.LogEvent(userKey, "DORLEMEX-Private", referenceNumber, "Error Code: " & errorCode)
          u.ErrorAdd("Error Code: " & errorCode)
        End If
      End If

      ' Both paths return setResponse, which carries any errors added above.
      If u.ErrorCount > 0 Then Return MyBase.setResponse
      Return MyBase.setResponse()
    Catch ex As SystemException
      ' Exceptions are logged with their stack trace and turned into an error on the response.
      fx.LogEvent(userKey, "DORLEMEX-Private", referenceNumber, "processACH:" & ex.Message + ",st:" + ex.StackTrace)
      MyBase.appendError(ex.Message, "row", "", "")
      Return MyBase.setResponse
    End Try

  End Function

#End Region

End Class

End Namespace
