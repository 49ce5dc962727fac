' Serves the client payment portal for paying invoices by bank account (ACH) through the
' Authorize.Net API. loadModule gathers the client, its billing address, its decrypted bank
' details and its open invoices, and updateACHInfo encrypts and saves bank details entered by the
' user. chargeACH first charges the full amount through processACH, and only after a successful
' charge does it group the paid invoices by GL company. For each group it builds a receipt from
' loadReceiptAdd's defaults, saves it through Receipts.updateAddData, records the payment details
' and the gateway transaction ID on the resulting check, and emails a confirmation. The methods
' share the handler's inherited parms, data, response and db members plus the _clientKey field, so
' the helpers rely on chargeACH having initialised the request before they run.
Imports GALTEVIO.Framework
Imports GALTEVIO.Common
Imports com.TheSilentGroup.Fluorine
Imports AuthorizeNet.Api.Controllers.Bases
Imports AuthorizeNet.Api.Controllers
Imports AuthorizeNet.Api.Contracts.V1
Imports WJAPP.Framework.CommonObjects

Namespace WJAPP.Modules.Billing

    ''' <summary>
    ''' Each public function is a remote entry point that takes the client's request object and
    ''' returns the response built by setResponse. Private helpers either re-run initRequest on a
    ''' request they are given or read the parms already set up by their caller.
    ''' </summary>
    Public Class ACHReceipt
        Inherits GALTEVIO.Framework.RemoteObjectHandler

        ''' <summary>
        ''' Caches the client of the first paid invoice during one chargeACH call. chargeACH resets
        ''' it to 0 before its invoice loop, and setClientKey fills it on first use, so every
        ''' receipt of that call carries the same ClientKey.
        ''' </summary>
        Private _clientKey As Long = 0

        ''' <summary>
        ''' The client comes from one of two sources. When fromClientVendorPortal is 1, it is taken
        ''' directly from parms. Otherwise it comes from the first listed invoice, and access is
        ''' checked against that invoice.
        ''' </summary>
        Public Function loadModule(request As ASObject) As ASObject
            ' --------------------------------------------------------------------------------------------
            ' Loads the client's ACH information and the open invoices that can be paid
            ' --------------------------------------------------------------------------------------------
            If Not initRequest(request, True, True) Then Return response

            ' Passed to packageSetup as the page ID so the standard lists for the portal page are
            ' included in data.
            Dim pageID As String = "ShowClientPortalLogo"

            ' ==================================================================================
            ' Set up data object with standard system lists and objects
            ' ==================================================================================
            packageSetup(data, "", "", pageID, "", "")


            ' invoiceKeys is a comma-separated list such as "12,15". Only the first key, 12 here,
            ' drives the access check and the invoice lookup; the whole list is used later to
            ' preselect invoices.
            Dim invoiceKeys As String = OverrideBlank(parms("invoiceKeys"), "")
            Dim invoiceKeysList As Array
            ' Splitting an empty string returns a one-element array holding "", so index 0 below
            ' always exists.
            invoiceKeysList = invoiceKeys.Split(",")
            Dim invoiceKey As Long = OverrideBlank(invoiceKeysList(0), CLng(0), "")
            Dim clientKey As Long = 0
            Dim accessAddressKey As Long = 0
            Dim defaultCurrencyID As String = String.Empty
            Dim invoiceDR As DataRow
            Dim invoiceAS As ASObject
            ' In the portal branch, invoiceAS stays Nothing and defaultCurrencyID stays empty, so
            ' the open-invoice query runs with an empty currency.
            If OverrideBlank(parms("fromClientVendorPortal"), CLng(0), "") = 1 Then
                clientKey = parms("clientKey")
                If Not checkAccess("tCompany", clientKey, "", True, False, True, "") Then Return setResponseAccessDenied()
            Else
                ' Access is checked against the invoice before the invoice is read, so a denied
                ' caller never reaches the lookup.
                If Not checkAccess("tInvoice", invoiceKey, "", True, False, False, "") Then Return setResponseAccessDenied()

                db.RemoveParameters(False)
                db.AddParameter("@InvoiceKey", DBValue(invoiceKey, CLng(0)), 0, 0)
                ' If no invoice row comes back, clientKey stays 0 and the currency stays empty for
                ' the open-invoice query below.
                invoiceDR = db.ExecuteDataRow("sptInvoiceGet")
                accessAddressKey = 0
                If Not IsNothing(invoiceDR) Then
                    clientKey = invoiceDR("ClientKey")
                    accessAddressKey = 0
                    defaultCurrencyID = OverrideBlank(invoiceDR("CurrencyID"), String.Empty)
                End If
                ' invoiceAS is built even when invoiceDR is Nothing. The fallback below only
                ' replaces it when the result is Nothing.
                invoiceAS = getASObjectFromDataRow(invoiceDR, False)
            End If

            ' The open invoices are filtered by client, the current user and, in the invoice
            ' branch, the first invoice's currency.
            db.RemoveParameters(False)
            db.AddParameter("@CompanyKey", clientKey, 0, 0)
            db.AddParameter("@UserKey", userKey, 0, 0)
            db.AddParameter("@CurrencyID", defaultCurrencyID, 0, 0)
            Dim openInvoicesDT As DataTable = db.ExecuteDataTable("sptInvoiceGetOpenForUser")
            ' When no specific invoice was loaded, the first open invoice becomes the "invoice"
            ' returned to the caller. If there are no open invoices, it stays Nothing.
            If IsNothing(invoiceAS) Then
                If openInvoicesDT.Rows.Count > 0 Then
                    invoiceAS = getASObjectFromDataRow(openInvoicesDT.Rows(0), False)
                End If
            End If
            Dim invoicesByDefault As New List(Of ASObject)
            ' Builds the list of invoices to pay by default from the requested keys, matching each
            ' key against the open-invoice table.
            For Each keyvalue In invoiceKeysList
                ' Val plus CLng keeps the filter numeric: "15" gives "InvoiceKey = 15", and a
                ' non-numeric entry becomes "InvoiceKey = 0", which matches nothing real. This
                ' also keeps arbitrary text out of the Select expression.
                Dim selectedInvoiceRows() As DataRow = openInvoicesDT.Select("InvoiceKey = " & CLng(Val(keyvalue.ToString())).ToString())
                For lp = 0 To selectedInvoiceRows.Length - 1
                    ' Each matched row is deleted and AcceptChanges commits the deletion, so the
                    ' returned openInvoices list excludes invoices already in invoicesToPay. If a
                    ' key is listed twice, it finds no row the second time.
                    invoicesByDefault.Add(getASObjectFromDataRow(selectedInvoiceRows(0), False))
                    ' remove row so duplicates are not shown
                    selectedInvoiceRows(lp).Delete()
                    ' commit change to table
                    openInvoicesDT.AcceptChanges()
                Next
            Next
            ' The company row is loaded for every path, because the address and the ACH fields
            ' both come from it.
            db.RemoveParameters(False)
            db.AddParameter("@CompanyKey", DBValue(clientKey, CLng(0)), 0, 0)
            Dim clientDR As DataRow = db.ExecuteDataRow("sptCompanyGet")
            If Not IsNothing(clientDR) Then
                ' The billing address key is preferred, then the default address key, then 0. A
                ' result of 0 skips the address lookup below.
                accessAddressKey = OverrideNull(clientDR("BillingAddressKey"), OverrideNull(clientDR("DefaultAddressKey"), CLng(0)))
            End If
            Dim clientAS As ASObject = getASObjectFromDataRow(clientDR, False)
            ' The address is attached to clientAS under "address" only when a positive key was
            ' found.
            If accessAddressKey > 0 Then
                db.RemoveParameters(False)
                db.AddParameter("@AddressKey", accessAddressKey, 0, 0)
                clientAS.Add("address", db.ExecuteASObject("sptAddressGet"))
            End If
            Dim routingCode = String.Empty
            ' The stored routing and account numbers are encrypted. They are decrypted only when
            ' non-empty, so a blank stored value is returned as an empty string. This mirrors
            ' updateACHInfo, which encrypts only non-empty input.
            If OverrideBlank(clientDR("ACHRoutingNumber")).Length > 0 Then
                routingCode = Decrypt(clientDR("ACHRoutingNumber"), True, False)
            End If
            Dim accountNumber = String.Empty
            If OverrideBlank(clientDR("ACHAccountNumber")).Length > 0 Then
                accountNumber = Decrypt(clientDR("ACHAccountNumber"), True, False)
            End If
            ' achInfoAS stays empty when there is no company row, but it is still added to data as
            ' "achInfo".
            Dim achInfoAS As New ASObject
            If Not IsNothing(clientDR) Then
                achInfoAS("ACHAccountType") = OverrideNull(clientDR("ACHAccountType"))
                achInfoAS("ACHNameOnAccount") = OverrideNull(clientDR("ACHNameOnAccount"))
                achInfoAS("ACHRoutingNumber") = routingCode
                achInfoAS("ACHAccountNumber") = accountNumber
                Dim accountTypeKey = "checking"
                ' Maps the stored display name to the key that processACH expects: "Savings" gives
                ' savings, "Business Checking" gives businessChecking, and blank or any other
                ' value gives checking.
                Select Case OverrideBlank(achInfoAS("ACHAccountType"), "Checking")
                    Case "Checking"
                        accountTypeKey = "checking"
                    Case "Savings"
                        accountTypeKey = "savings"
                    Case "Business Checking"
                        accountTypeKey = "businessChecking"
                    Case Else
                        accountTypeKey = "checking"
                End Select
                achInfoAS("ACHAccountTypeKey") = accountTypeKey
            End If
            ' The client screen reads these five entries: achInfo, client, invoice, openInvoices
            ' (with the preselected rows removed) and invoicesToPay.
            data.Add("achInfo", achInfoAS)
            data.Add("client", clientAS)
            data.Add("invoice", invoiceAS)
            data.Add("openInvoices", openInvoicesDT)
            data.Add("invoicesToPay", invoicesByDefault)
            Return setResponse()
        End Function

        ''' <summary>
        ''' Writes the ACH fields of the company named by client.CompanyKey from the achData entered
        ''' by the user.
        ''' </summary>
        Public Function updateACHInfo(request As ASObject) As ASObject
            ' --------------------------------------------------------------------------------------------
            ' Saves the client's ACH bank account information
            ' --------------------------------------------------------------------------------------------
            If Not initRequest(request, True, True) Then Return response

            ' -- Get module parms -----------------------------------------------------------------------
            Dim clientAS As ASObject = parms("client")
            Dim achDataAS As ASObject = parms("achData")
            ' The company key comes from the client object the caller sends back, not from any
            ' lookup here.
            Dim clientKey As Long = clientAS("CompanyKey")

            'Encrypting Bank Account Values
            Dim referenceNumber As String = String.Empty
            ' Only non-empty routing and account numbers are encrypted. A blank one is sent to the
            ' procedure as an empty string rather than an encrypted value.
            If OverrideBlank(achDataAS("ACHRoutingNumber"), String.Empty) <> String.Empty Then
                referenceNumber = Encrypt(achDataAS("ACHRoutingNumber"), True, False, False)
            End If

            'Encrypting Bank Account Values
            Dim accountNumber As String = String.Empty
            If OverrideBlank(achDataAS("ACHAccountNumber"), String.Empty) <> String.Empty Then
                accountNumber = Encrypt(achDataAS("ACHAccountNumber"), True, False, False)
            End If

            ' -- Update ACH information -----------------------------------------------------------------
            db.RemoveParameters(False)
            ' Account type and name are passed through DBValue unencrypted. Only the two numbers
            ' are stored encrypted, and loadModule decrypts them.
            db.AddParameter("@CompanyKey", clientKey, 0, 0)
            db.AddParameter("@ACHAccountType", DBValue(achDataAS("ACHAccountType")), 0, 0)
            db.AddParameter("@ACHNameOnAccount", DBValue(achDataAS("ACHNameOnAccount")), 0, 0)
            db.AddParameter("@ACHRoutingNumber", referenceNumber, 0, 0)
            db.AddParameter("@ACHAccountNumber", accountNumber, 0, 0)
            ' No return value is checked here, so the response carries no error if the procedure
            ' reports none.
            db.ExecNonQuery("sptCompanyUpdateACH")

            ' -- Return response -----------------------------------------------------------------------
            Return setResponse()

        End Function

        ''' <summary>
        ''' The charge happens once, for the whole amount, before any receipt exists. If it fails,
        ''' its errors become the response and no receipts are written. If it succeeds, one receipt
        ''' is created per GL company, and the new check keys are returned in data as "checkKeys".
        ''' </summary>
        Public Function chargeACH(request As ASObject) As ASObject


            If Not initRequest(request, True, True) Then Return response

            'Process the ACH amount
            Dim achDataAS As ASObject = parms("achData")
            Dim rj As New Receipts
            ' The reference number used in the log events falls back to companyKey when achData
            ' has no ReferenceNumber.
            Dim referenceNumber As String = OverrideBlank(achDataAS("ReferenceNumber"), companyKey, "")
            LogEvent(userKey, "ACH Receipt", referenceNumber, "Processing Credit Card", 0, "", "", "", 0)
            ' processACH reads the achData already in parms and reports failure through the
            ' "errors" key of the object it returns.
            Dim achRequestResponse As ASObject = processACH(request)
            Dim checkKeysToAddCC As New List(Of Long)
            ' On failure, response is replaced by processACH's result, so the caller receives the
            ' gateway errors unchanged.
            If achRequestResponse.ContainsKey("errors") Then
                'Then Some Error has occured while processing transaction

                response = achRequestResponse
                Dim message As String = String.Empty
                ' Joins the errors into one log line. For example, errors "A" and "B" give "A, B,
                ' ".
                For Each e In achRequestResponse("errors")
                    message = message & e.ToString() & ", "
                Next
                LogEvent(userKey, "ACH Receipt", referenceNumber, message, 0, "", "", "", 0)
            Else
                Try

                    'Get Auth Code For Transaction
                    Dim authCode As String = achRequestResponse("data")("AuthCode").ToString()
                    Dim paymentMethodKey As Long = 0

                    Dim invoicesProcessingCreditCard As Array = parms("invoices")
                    Dim invoicesToPayAScol As New List(Of ASObject)
                    Dim invoicesByGLCompany As Hashtable = New Hashtable

                    ' Reset so that setClientKey reloads the client from this call's first paid
                    ' invoice instead of keeping a value from an earlier call on the same
                    ' instance.
                    _clientKey = 0
                    LogEvent(userKey, "ACH Receipt", referenceNumber, "Cycling Thru all invoices", 0, "", "", "", 0)
                    For Each invoiceToPayAS As ASObject In invoicesProcessingCreditCard
                        ' Only rows flagged Paid = 1 are used. Amount is copied from AmountToPay
                        ' because the receipt total below sums the Amount field.
                        If invoiceToPayAS("Paid") = 1 Then
                            invoiceToPayAS("Amount") = invoiceToPayAS("AmountToPay")
                            invoicesToPayAScol.Add(invoiceToPayAS)
                            setClientKey(CLng(invoiceToPayAS("InvoiceKey")))
                            'Group by GLCompany
                            If invoicesByGLCompany.ContainsKey(OverrideBlank(invoiceToPayAS("GLCompanyKey"), CLng(0), "")) Then
                                Dim glc As Object = invoicesByGLCompany(Long.Parse(OverrideBlank(invoiceToPayAS("GLCompanyKey"), CLng(0), "")))
                                Dim selInvoicesByGLCo As List(Of ASObject) = CType(glc, List(Of ASObject))
                                selInvoicesByGLCo.Add(invoiceToPayAS)
                            Else
                                Dim invoicesByGLCo As New List(Of ASObject)
                                invoicesByGLCo.Add(invoiceToPayAS)
                                invoicesByGLCompany.Add(OverrideBlank(invoiceToPayAS("GLCompanyKey"), CLng(0), ""), invoicesByGLCo)
                            End If
                        End If
                    Next

                    'Loop through array of invoices
                    LogEvent(userKey, "ACH Receipt", referenceNumber, "Cycling Thru all invoicesByGLCompany", 0, "", "", "", 0)
                    ' Each entry becomes one receipt. Hashtable enumeration order is not defined,
                    ' so the order of receipts and check keys need not follow the invoice order.
                    For Each entry As DictionaryEntry In invoicesByGLCompany

                        ' loadReceiptAdd is called once per group, so each receipt starts from
                        ' fresh defaults, including a CheckAmount of 0.
                        Dim receiptToAddAS As ASObject = loadReceiptAdd(request)
                        Dim newReceiptAS As ASObject = TryCast(receiptToAddAS("data")("newReceipt"), ASObject)
                        Dim rjAdd As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
                        Dim achInfoAS As New ASObject
                        ' The reference is "ACH Receipt " followed by a yyyyMMddHHmmss timestamp.
                        ' The GLCompanyID of the first invoice in the group with a positive GL
                        ' company key is appended once, for example "...HHmmss" + "NY".
                        Dim achReferenceNumber As String = "ACH Receipt " & DateTime.Now.ToString("yyyyMMddHHmmss")
                        Dim updatedRefNumber As Boolean = False
                        ' Every invoice in the group updates the same newReceiptAS. The amount
                        ' accumulates, and the fields set per invoice end up holding the last
                        ' invoice's values.
                        For Each invoiceForGLCompanyAS As ASObject In entry.Value
                            ' This is the request's own achData object, so the CheckKey and
                            ' ReferenceNumber written below are overwritten for each group.
                            achInfoAS = request("parameters")("achData")
                            rjAdd.addParam("sales", New ASObject())
                            ' The receipt amount is the sum of the group's invoice amounts. For
                            ' example, invoices of 100 and 250 give a CheckAmount of 350.
                            newReceiptAS("CheckAmount") = newReceiptAS("CheckAmount") + invoiceForGLCompanyAS("Amount")
                            ' All receipts in this call use the client resolved from the first
                            ' paid invoice.
                            newReceiptAS("ClientKey") = _clientKey
                            ' The receipt takes the GL company only when it is positive. The 0
                            ' group keeps whatever GL company loadReceiptAdd defaulted.
                            If OverrideBlank(invoiceForGLCompanyAS("GLCompanyKey"), CLng(0), "") > 0 Then
                                newReceiptAS("GLCompanyKey") = invoiceForGLCompanyAS("GLCompanyKey")
                                If Not updatedRefNumber Then
                                    achReferenceNumber = achReferenceNumber & OverrideBlank(invoiceForGLCompanyAS("GLCompanyID"), String.Empty)
                                    updatedRefNumber = True
                                End If
                            End If
                            ' The currency and exchange rate are set only when the invoice has a
                            ' currency. Otherwise the defaults from loadReceiptAdd remain: a null
                            ' currency and a rate of 1.
                            If OverrideBlank(invoiceForGLCompanyAS("CurrencyID"), String.Empty) <> String.Empty Then
                                newReceiptAS("CurrencyID") = invoiceForGLCompanyAS("CurrencyID")
                                Dim rates As New CurrencyRates
                                ' The rate date is the invoice's CheckDate when present, otherwise
                                ' the current time.
                                Dim dateRate As Date = OverrideBlank(invoiceForGLCompanyAS("CheckDate"), Date.Now, "")
                                Dim glCompanyKey As Long = OverrideBlank(invoiceForGLCompanyAS("GLCompanyKey"), CLng(0), "")
                                newReceiptAS("ExchangeRate") = rates.getRate(companyKey, glCompanyKey, invoiceForGLCompanyAS("CurrencyID"), dateRate, 1)
                            End If
                            ' Every invoice writes the same reference, so the receipt ends up with
                            ' the value that includes any GL company suffix.
                            newReceiptAS("ReferenceNumber") = achReferenceNumber
                            rjAdd.addParam("receipt", newReceiptAS)
                        Next
                        'Setting Invoices to be processed
                        rjAdd.addParam("invoices", entry.Value.ToArray)
                        'Update New Fields ReferenceNumber,Check Date,Check Method for that Invoice.
                        LogEvent(userKey, "ACH Receipt", referenceNumber, "Receipt UpdateAddData", 0, "", "", "", 0)
                        ' Receipts.updateAddData saves the receipt with the group's invoices and
                        ' returns the new CheckKey. The later steps all target this check.
                        Dim checkReturnAs As ASObject = rj.updateAddData(rjAdd)
                        Dim checkKey As Long = checkReturnAs("CheckKey")
                        ' CheckKey and ReferenceNumber are placed in achData so
                        ' updateACHInfoAfterProcessed updates the check just created.
                        achInfoAS("CheckKey") = checkKey
                        achInfoAS("ReferenceNumber") = achReferenceNumber
                        ' The achData is added after the receipt exists, because
                        ' updateACHInfoAfterProcessed needs the CheckKey it carries.
                        rjAdd.addParam("achData", achInfoAS)
                        'Update Credit Card Information after being processed.
                        LogEvent(userKey, "ACH Receipt", referenceNumber, "updateCreditCardInfoAfterProcessed", 0, "", "", "", 0)
                        ' Its returned response is not inspected, so an error recorded there does
                        ' not stop the remaining steps for this group.
                        updateACHInfoAfterProcessed(rjAdd)

                        'Update Receipt
                        LogEvent(userKey, "ACH Receipt", referenceNumber, "updateReceiptWithAuthCode", 0, "", "", "", 0)
                        ' Stores the gateway transaction ID on the check. The result is false only
                        ' when the procedure returns a negative value.
                        Dim isReceiptUpdated As Boolean = updateReceiptWithAuthCode(checkKey, authCode)

                        ' The confirmation email is sent only when the transaction ID was stored.
                        If isReceiptUpdated Then
                            emailCheckAuth(checkKey)
                        End If
                        ' The check key is collected whether or not the email was sent.
                        checkKeysToAddCC.Add(checkKey)
                    Next

                    ' The list of new check keys goes back to the client as "checkKeys".
                    data.Add("checkKeys", checkKeysToAddCC)

                    'Print all Keys from the array
                    Dim sb As String = String.Empty
                    For Each key In checkKeysToAddCC
                        sb = sb & key.ToString() & ", "
                    Next

                    LogEvent(userKey, "ACH Receipt", referenceNumber, "Check Keys: " & sb, 0, "", "", "", 0)
                Catch ex As SystemException
                    ' Logs the message and stack trace, then rethrows, so the caller sees the
                    ' failure instead of a normal response.
                    LogEvent(userKey, "ACH Receipt", companyKey, "Message: " & ex.Message, 0, "Message: " & ex.Message & " StackTrace " & ex.StackTrace, "", "", 0)
                    Throw ex
                End Try
            End If

            Return setResponse()

        End Function

        ''' <summary>
        ''' Sends the achCheckAuth template for a check to the current user's email address. Nothing
        ''' is sent when the user has no email address or when processEmailPage returns a value of 0
        ''' or less.
        ''' </summary>
        Private Function emailCheckAuth(checkKey As Long)
            Dim message As String
            Dim cco As New GALTEVIO.Framework.EmailV2(companyKey, userKey)

            db.RemoveParameters(False)
            db.AddParameter("@companyKey", companyKey, 0, 0)
            db.AddParameter("@checkKey", checkKey, 0, 0)

            ' Get previously sent email key for resending
            Dim sendLogKey As Long = db.ExecScalar(CommandType.Text, "SELECT EmailSendLogKey FROM tEmailSendLog WHERE EntityKey = @checkKey AND CompanyKey = @companyKey")

            '  get sent check auth template
            If userEmail <> "" Then
                ' processEmailPage must run before the subject and recipients are set. Its
                ' positive result is what allows sending.
                With cco
                    '  messageKey parameter passed to EmailType enumerated type
                    If .processEmailPage(EmailV2.EmailType.achCheckAuth, checkKey, Nothing, False, Nothing) > 0 Then

                        ' The subject is passed through localizeSubject for the achCheckAuth email
                        ' type.
                        .subject = .localizeSubject("|40764|Your payment has been received|", EmailV2.EmailType.achCheckAuth)
                        .addTo(OverrideNull(userEmail), "")
                        .from = OverrideBlank(getPreference("SystemEmail"))
                        message = .sendMail("", "tCheck", checkKey.ToString, "", 0, True, True)
                    End If
                End With
            End If
        End Function

        ''' <summary>
        ''' Sends the checkAuth template for a check. The subject and recipient come from
        ''' parms("email"), and resend reuses the check's existing send-log key.
        ''' </summary>
        Protected Friend Function emailCheckAuth(request As ASObject) As ASObject
            ' --------------------------------------------------------------------------------------------
            ' This proc sends an email to customer confirming the authNumber
            ' --------------------------------------------------------------------------------------------
            If Not initRequest(request, True, False) Then Return response

            Dim message As String
            ' A blank checkKey falls back to 0.
            Dim checkKey As Long = OverrideBlank(parms("checkKey"), CLng(0), "")
            Dim as_message As ASObject = parms("email")
            Dim subject As String = as_message("Subject")
            Dim sendTo As String = as_message("To")
            ' A blank resend falls back to False, which sends a new email rather than a resend.
            Dim resend As Boolean = OverrideBlank(parms("resend"), False, "")

            db.RemoveParameters(False)
            db.AddParameter("@companyKey", companyKey, 0, 0)
            db.AddParameter("@checkKey", checkKey, 0, 0)

            ' Get previously sent email key for resending
            Dim sendLogKey As Long = db.ExecScalar(CommandType.Text, "SELECT EmailSendLogKey FROM tEmailSendLog WHERE EntityKey = @checkKey AND CompanyKey = @companyKey")

            ' The lookup above finds the send-log entry for this check and company, which the
            ' resend path passes to sendMail.
            Dim cco As New GALTEVIO.Framework.EmailV2(companyKey, userKey)

            '  get sent check auth template
            If userEmail <> "" Then
                ' Sending is gated on the current user having an email address, even though the
                ' recipient is the To address from the request.
                With cco
                    '  messageKey parameter passed to EmailType enumerated type
                    If .processEmailPage(EmailV2.EmailType.checkAuth, checkKey, Nothing, False, Nothing) > 0 Then

                        ' When no subject is supplied, a default localizable subject is used.
                        .subject = .localizeSubject(OverrideBlank(subject, "|0|Your payment has been received|"), EmailV2.EmailType.checkAuth)
                        .addTo(OverrideNull(sendTo), "")
                        .from = OverrideBlank(getPreference("SystemEmail"))
                        ' A resend passes the existing send-log key; a new send passes 0.
                        If resend Then
                            message = .sendMail("", "tCheck", checkKey.ToString, "", sendLogKey, True, True)
                        Else
                            message = .sendMail("", "tCheck", checkKey.ToString, "", 0, True, True)
                        End If
                    End If
                End With
            End If

            Return setResponse()
        End Function

        ''' <summary>
        ''' Returns the key of the company's check method named "ACH", or 0 when there is no such
        ''' row or its key cannot be parsed as a Long. loadReceiptAdd prefers this key over the
        ''' preferences.
        ''' </summary>
        Private Function getACHPaymentMethodKey() As Long
            Dim paymentKey As Long = 0

            db.RemoveParameters(False)
            db.AddParameter("@CompanyKey", companyKey, 0, 0)
            db.AddParameter("@CheckMethod", "ACH", 0, 0)

            ' The lookup is by the literal method name "ACH" within the current company.
            Dim paymentMethodDR As DataRow = db.ExecuteDataRow("sptCheckMethodGetByCheckMethod")
            If Not IsNothing(paymentMethodDR) Then
                ' TryParse leaves paymentKey at 0 on failure, so a bad value is treated as "not
                ' found".
                Long.TryParse(paymentMethodDR("CheckMethodKey").ToString(), paymentKey)
            End If
            Return paymentKey
        End Function

        ''' <summary>
        ''' Builds the default receipt, sale line and prepayment objects in data. chargeACH then
        ''' reads data("newReceipt") from this method's response.
        ''' </summary>
        Private Function loadReceiptAdd(request As ASObject) As ASObject
            ' --------------------------------------------------------------------------------------------
            ' Builds the default values for a new receipt
            ' --------------------------------------------------------------------------------------------
            If Not initRequest(request, True, True) Then Return response

            ' These table names, session lists and value lists are passed to packageSetup. The
            ' code below reads preference names from data("init")("prefs") that appear in
            ' valueLists.
            Dim tableList As String = "tClass,tOffice,tDepartment,tGLCompany,tGLCompanyMap,tSalesTax"
            Dim sessionReturnList As String = "adminUserSettings,billingpayments,gl_currencyrates,cm_editacctinfo"
            ' valueLists is one long comma-separated list assembled over several lines. Entries
            ' such as ACHProcessor and ACHCashAccountKey are needed by the defaults below.
            Dim valueLists As String = "UseClass,RequireClasses,DefaultClassKey,DefaultClassID,DefaultClassName,UseOffice,RequireOffice,UseDepartment,RequireDepartment,ACHProcessor"
            valueLists = valueLists & ",UseGLCompany,RequireGLCompany,DefaultGLCompanyKey,DefaultGLCompanyID,DefaultGLCompanyName,CheckMethodKey,CheckMethod,RestrictToGLCompany"
            valueLists = valueLists & ",RequireGLAccounts,UseMedia,MultiCurrency,CurrencyID,UseBillingTitles,DefaultCashAccountKey,DefaultCashAccountNumber,DefaultCashAccountName"
            valueLists = valueLists & ",DefaultSalesAccountKey,DefaultSalesAccountNumber,DefaultSalesAccountName,UnappliedCashAccountNumber,UnappliedCashAccountName,UnappliedCashAccountKey,"
            valueLists = valueLists & ",ACHCashAccountKey,ACHCashAccountNumber,ACHCashAccountName"
            Dim pageID As String = ""

            ' ==================================================================================
            ' Set up data object with standard system lists and objects
            ' ==================================================================================
            packageSetup(data, pageID, sessionReturnList, valueLists, "receiptAddSession", tableList)

            Dim defaults As String = ""

            ' ==================================================================================
            ' Load default values
            ' ==================================================================================
            Dim recentReceiptKeys As String = OverrideBlank(parms("recentReceiptKeys"), "0")
            Dim defaultData As New ASObject

            ' The preference row supplies only the culture used to format DepositID.
            Dim dr As DataRow = GetPreferenceRow(companyKey)

            ' A null Culture falls back to 1033.
            Dim culture As Long = OverrideNull(dr("Culture"), CLng(1033))

            defaultData = New ASObject
            ' The dates are truncated to the day by going through the short date string.
            defaultData("CheckDate") = CDate(Now.ToShortDateString)
            defaultData("PostingDate") = CDate(Now.ToShortDateString)
            ' DepositID is the local-format date, then "ach", then the HHmmss time, so two
            ' receipts in the same second get the same value.
            defaultData("DepositID") = ToLocalDate(Now.ToShortDateString, culture) & "ach" & DateTime.Now.ToString("HHmmss")
            defaultData("CheckAmount") = 0
            defaultData("OriginalAmount") = 0
            defaultData("OriginalOpen") = 0
            defaultData("AddMoreReceipts") = 0
            ' The cash account is the ACH cash account when set, otherwise the default cash
            ' account, otherwise 0.
            defaultData("CashAccountKey") = OverrideBlank(data("init")("prefs")("ACHCashAccountKey"), OverrideBlank(data("init")("prefs")("DefaultCashAccountKey"), CLng(0), ""), "")
            defaultData("CashAccountNumber") = OverrideBlank(data("init")("prefs")("ACHAccountNumber"), "")
            defaultData("CashAccountName") = OverrideBlank(data("init")("prefs")("ACHCashAccountName"), "")
            defaultData("PrepayAccountKey") = OverrideBlank(data("init")("prefs")("UnappliedCashAccountKey"), CLng(0), "")
            defaultData("PrepayAccountNumber") = OverrideBlank(data("init")("prefs")("UnappliedCashAccountNumber"), "")
            defaultData("PrepayAccountName") = OverrideBlank(data("init")("prefs")("UnappliedCashAccountName"), "")
            ' The processor stored in CCProcessor comes from the ACHProcessor preference.
            defaultData("CCProcessor") = OverrideBlank(data("init")("prefs")("ACHProcessor"), CLng(0), "")
            defaultData("PostOnSave") = 0

            ' Class defaults are applied only when classes are in use.
            If OverrideBlank(data("init")("prefs")("UseClass"), CLng(0), "") = 1 Then
                defaultData("ClassKey") = OverrideBlank(data("init")("prefs")("DefaultClassKey"), CLng(0), "")
                defaultData("ClassID") = OverrideBlank(data("init")("prefs")("DefaultClassID"), "")
                defaultData("ClassName") = OverrideBlank(data("init")("prefs")("DefaultClassName"), "")
            End If

            ' A GL company default is set only when GL companies are in use and a positive default
            ' key exists.
            If OverrideBlank(data("init")("prefs")("UseGLCompany"), CLng(0), "") = 1 Then
                If OverrideBlank(data("init")("prefs")("DefaultGLCompanyKey"), CLng(0), "") > 0 Then
                    defaultData("GLCompanyKey") = OverrideBlank(data("init")("prefs")("DefaultGLCompanyKey"), CLng(0), "")
                    defaultData("GLCompanyID") = OverrideBlank(data("init")("prefs")("DefaultGLCompanyID"), "")
                    defaultData("GLCompanyName") = OverrideBlank(data("init")("prefs")("DefaultGLCompanyName"), "")
                End If
            End If

            ' The ACH check method wins. Otherwise the preference method is used if its key is
            ' positive. If neither applies, CheckMethodKey is not set at all.
            Dim achCheckMethodKey As Long = getACHPaymentMethodKey()
            If achCheckMethodKey > 0 Then
                defaultData("CheckMethodKey") = achCheckMethodKey
                defaultData("CheckMethod") = "ACH"
            Else
                If OverrideBlank(data("init")("prefs")("CheckMethodKey"), CLng(0), "") > 0 Then
                    defaultData("CheckMethodKey") = OverrideBlank(data("init")("prefs")("CheckMethodKey"), CLng(0), "")
                    defaultData("CheckMethod") = OverrideBlank(data("init")("prefs")("CheckMethod"), "")
                End If
            End If

            ' CashCurrencyID comes from the default cash account's currency only when
            ' MultiCurrency is 1 and that account exists with a non-empty currency. Every other
            ' path gives a null currency, an empty description and a rate of 1.
            If OverrideBlank(data("init")("prefs")("MultiCurrency"), CLng(0), "") = 1 Then
                If OverrideBlank(data("init")("prefs")("DefaultCashAccountKey"), CLng(0), "") > 0 Then
                    Dim accountDR As DataRow = f.GetAccountRow(OverrideBlank(data("init")("prefs")("DefaultCashAccountKey"), CLng(0), ""))
                    If accountDR IsNot Nothing Then
                        If OverrideBlank(accountDR("CurrencyID"), "").Length > 0 Then
                            defaultData("CashCurrencyID") = accountDR("CurrencyID")
                            defaultData("CashCurrencyDescription") = ""
                            defaultData("CashExchangeRate") = 1
                        Else
                            defaultData("CashCurrencyID") = DBNull.Value
                            defaultData("CashCurrencyDescription") = ""
                            defaultData("CashExchangeRate") = 1
                        End If
                    Else
                        defaultData("CashCurrencyID") = DBNull.Value
                        defaultData("CashCurrencyDescription") = ""
                        defaultData("CashExchangeRate") = 1
                    End If
                Else
                    defaultData("CashCurrencyID") = DBNull.Value
                    defaultData("CashCurrencyDescription") = ""
                    defaultData("CashExchangeRate") = 1
                End If
            Else
                defaultData("CashCurrencyID") = DBNull.Value
                defaultData("CashCurrencyDescription") = ""
                defaultData("CashExchangeRate") = 1
            End If
            ' The receipt currency starts as null with rate 1. chargeACH overwrites both for
            ' invoices that carry a currency.
            defaultData("CurrencyID") = DBNull.Value
            defaultData("CurrencyDescription") = ""
            defaultData("ExchangeRate") = 1
            defaultData("DefaultSalesAccountKey") = OverrideBlank(data("init")("prefs")("DefaultSalesAccountKey"), CLng(0), "")
            defaultData("DefaultSalesAccountNumber") = OverrideBlank(data("init")("prefs")("DefaultSalesAccountNumber"), "")
            defaultData("DefaultSalesAccountName") = OverrideBlank(data("init")("prefs")("DefaultSalesAccountName"), "")
            data.Add("newReceipt", defaultData)

            ' newSale is a blank sale line using the default sales account. Class, office and
            ' department fields are added only when the matching preference is 1.
            Dim newSale As New ASObject
            newSale("GLAccountKey") = OverrideBlank(data("init")("prefs")("DefaultSalesAccountKey"), CLng(0), "")
            newSale("AccountNumber") = OverrideBlank(data("init")("prefs")("DefaultSalesAccountNumber"), "")
            newSale("AccountName") = OverrideBlank(data("init")("prefs")("DefaultSalesAccountName"), "")
            newSale("Amount") = 0
            newSale("SalesDescription") = DBNull.Value

            If OverrideBlank(data("init")("prefs")("UseClass"), CLng(0), "") = 1 Then
                newSale("SalesClassKey") = OverrideBlank(data("init")("prefs")("DefaultClassKey"), CLng(0), "")
                newSale("SalesClassID") = OverrideBlank(data("init")("prefs")("DefaultClassID"), "")
                newSale("SalesClassName") = OverrideBlank(data("init")("prefs")("DefaultClassName"), "")
            End If

            If OverrideBlank(data("init")("prefs")("UseOffice"), CLng(0), "") = 1 Then
                newSale("OfficeKey") = 0
                newSale("OfficeID") = DBNull.Value
                newSale("OfficeName") = DBNull.Value
            End If

            If OverrideBlank(data("init")("prefs")("UseDepartment"), CLng(0), "") = 1 Then
                newSale("DepartmentKey") = 0
                newSale("DepartmentName") = DBNull.Value
            End If

            newSale("TargetGLCompanyKey") = 0
            newSale("TargetGLCompanyID") = DBNull.Value
            newSale("TargetGLCompanyName") = DBNull.Value

            newSale("SalesTaxKey") = 0
            newSale("SalesTaxID") = DBNull.Value
            newSale("SalesTaxName") = DBNull.Value

            newSale("InvoiceKey") = DBNull.Value
            newSale("Prepay") = DBNull.Value
            data.Add("newSale", newSale)

            ' newPrePayment starts at 0 and is returned as "newPrePayment".
            Dim newPrePayment As New ASObject
            newPrePayment("Amount") = 0
            data.Add("newPrePayment", newPrePayment)

            Return setResponse()
        End Function
        ''' <summary>
        ''' Returns the cached client key. Only while it is still 0 does it look up the given
        ''' invoice's client, so within one chargeACH call only the first invoice passed here
        ''' decides the client.
        ''' </summary>
        Private Function setClientKey(invoiceKey As Long) As Long

            ' The zero test is the only guard. A client key of 0 read from the invoice would cause
            ' a new lookup on the next call.
            If _clientKey = 0 Then
                Dim invoiceDR As DataRow
                db.RemoveParameters(False)
                db.AddParameter("@InvoiceKey", invoiceKey, 0, 0)
                invoiceDR = db.ExecuteDataRow("sptInvoiceGet")
                _clientKey = invoiceDR("ClientKey")
            End If
            Return _clientKey
        End Function

        ''' <summary>
        ''' Has no initRequest of its own and reads the achData from the parms prepared by
        ''' chargeACH. On success it sets response("data")("AuthCode") to the transaction ID. Every
        ''' failure path calls appendError with the first error text found.
        ''' </summary>
        Private Function processACH(request As ASObject) As ASObject
            ' --------------------------------------------------------------------------------------------
            ' Charges the ACH payment through the payment gateway
            ' --------------------------------------------------------------------------------------------
            ' If there are errors, response("error") will be set
            Dim achDataAS As ASObject = parms("achData")
            ' The API login ID and transaction key come from the company's preference row, not
            ' from the request.
            Dim cm As New GALTEVIO.Framework.Functions
            Dim qrDR As DataRow

            ' --- get ACHLoginID and ACHTransactionKey from db
            qrDR = cm.GetPreferenceRow(companyKey)

            ' The preference row is read outside the Try, so a missing row or value is not caught
            ' by the handler below.
            Dim ACHLoginID As String = qrDR("ACHLoginID")
            Dim ACHTransactionKey As String = qrDR("ACHTransactionKey")
            ' The reference number is converted to Long here for logging and falls back to
            ' companyKey when blank.
            Dim referenceNumber As Long = OverrideBlank(achDataAS("ReferenceNumber"), companyKey, "")

            Try
                ' ---send charge
                cm.LogEvent(userKey, "ACH Receipt", referenceNumber, "calling cm.ProcessCharge", 0, "", "", "", 0)
                Dim runEnvironment As AuthorizeNet.Environment
                ' The sandbox endpoint is used only when the stored login ID equals this exact
                ' literal; any other value goes to production.
                If ACHLoginID = "YOUR_SANDBOX_API_LOGIN_ID" Then
                    runEnvironment = AuthorizeNet.Environment.SANDBOX
                Else
                    runEnvironment = AuthorizeNet.Environment.PRODUCTION
                End If

                ' define the merchant information (authentication / transaction id)
                Dim merchantAuthentication As merchantAuthenticationType = New merchantAuthenticationType() With {
                    .name = ACHLoginID,
                    .Item = ACHTransactionKey,
                    .ItemElementName = ItemChoiceType.transactionKey
                }

                ' Maps ACHAccountTypeKey, the same keys loadModule produces, to the gateway's
                ' enum. Any value other than checking, businessChecking or savings becomes
                ' checking.
                Dim bankAccountType As New bankAccountType
                Dim itemAccountTypeName As bankAccountTypeEnum
                Dim ACHAccountTypeKey As String = OverrideBlank(achDataAS("ACHAccountTypeKey"), "checking")

                If OverrideBlank(achDataAS("ACHAccountTypeKey"), "checking") = "checking" Then
                    itemAccountTypeName = bankAccountTypeEnum.checking
                ElseIf OverrideBlank(achDataAS("ACHAccountTypeKey"), "checking") = "businessChecking" Then
                    itemAccountTypeName = bankAccountTypeEnum.businessChecking
                ElseIf OverrideBlank(achDataAS("ACHAccountTypeKey"), "businessChecking") = "savings" Then
                    itemAccountTypeName = bankAccountTypeEnum.savings
                Else
                    itemAccountTypeName = bankAccountTypeEnum.checking
                End If
                Dim itemNameOnAccount = achDataAS("ACHNameOnAccount")
                ' The name on the account is cut to its first 22 characters. For example, a
                ' 30-character name keeps only characters 1 to 22.
                If itemNameOnAccount.Length > 22 Then
                    itemNameOnAccount = itemNameOnAccount.Substring(0, 22)
                End If
                ' The default eCheck type is WEB. The block below switches it to CCD for business
                ' checking accounts.
                bankAccountType = New bankAccountType() With {
                    .accountType = itemAccountTypeName,
                    .nameOnAccount = itemNameOnAccount,
                    .routingNumber = achDataAS("ACHRoutingNumber"),
                    .accountNumber = achDataAS("ACHAccountNumber"),
                    .echeckType = echeckTypeEnum.WEB
                 }
                With bankAccountType
                    If .accountType = bankAccountTypeEnum.businessChecking Then
                        .echeckType = echeckTypeEnum.CCD
                    End If
                End With

                ' The bank account becomes the payment item of the transaction.
                Dim paymentType As paymentType = New paymentType With {.Item = bankAccountType}
                ' The bill-to fields are set through base-type casts because they are declared on
                ' the parent address types. They are copied from achData as sent.
                Dim customerAddressExType As New customerAddressExType
                CType(customerAddressExType, customerAddressType).phoneNumber = achDataAS("Phone")
                CType(customerAddressExType, nameAndAddressType).firstName = achDataAS("FirstName")
                CType(customerAddressExType, nameAndAddressType).lastName = achDataAS("LastName")
                CType(customerAddressExType, nameAndAddressType).company = achDataAS("CompanyName")
                CType(customerAddressExType, nameAndAddressType).address = achDataAS("Address1")
                CType(customerAddressExType, nameAndAddressType).city = achDataAS("City")
                CType(customerAddressExType, nameAndAddressType).state = achDataAS("State")
                CType(customerAddressExType, nameAndAddressType).zip = achDataAS("PostalCode")
                CType(customerAddressExType, customerAddressType).email = achDataAS("Email")
                ' Country falls back to "US" when blank.
                CType(customerAddressExType, nameAndAddressType).country = OverrideBlank(achDataAS("Country"), "US")
                ' standard api call to retrieve response
                Dim transactionRequest As New transactionRequestType With {
                    .transactionType = transactionTypeEnum.authCaptureTransaction.ToString(),
                    .payment = paymentType,
                    .amount = achDataAS("CheckAmount"),
                    .billTo = customerAddressExType,
                    .currencyCode = "USD"
                }
                ' The transaction above is an authorize-and-capture in USD. It charges achData's
                ' CheckAmount as sent by the client, not a total recomputed from the invoices.
                Dim createRequest As New createTransactionRequest With {
                    .transactionRequest = transactionRequest,
                    .merchantAuthentication = merchantAuthentication
                }
                ' instantiate the controller that will call the service
                Dim controller As New createTransactionController(createRequest)
                ' Execute sends the request synchronously to the chosen environment. The response,
                ' or the controller's result list, is read right after.
                controller.Execute(runEnvironment) ' execute the configured action

                ' A null response means the call itself failed, which is handled by the final Else
                ' using GetResults.
                Dim createResponse As createTransactionResponse = controller.GetApiResponse()
                If Not IsNothing(createResponse) Then
                    ' Ok at the top level is not enough on its own: the transaction is treated as
                    ' successful only when transactionResponse also carries messages.
                    If (createResponse.messages.resultCode = AuthorizeNet.Api.Contracts.V1.messageTypeEnum.Ok) Then
                        ' Each success detail is logged on its own line, and only the first
                        ' transaction message's code and description are recorded.
                        If (Not IsNothing(createResponse.transactionResponse.messages)) Then
                            cm.LogEvent(userKey, "ACH Receipt", referenceNumber, "Successfully created transaction with Transaction ID: " & createResponse.transactionResponse.transId, 0, "", "", "", 0)
                            cm.LogEvent(userKey, "ACH Receipt", referenceNumber, "Response Code: " & createResponse.transactionResponse.responseCode, 0, "", "", "", 0)
                            cm.LogEvent(userKey, "ACH Receipt", referenceNumber, "Message Code: " & createResponse.transactionResponse.messages(0).code, 0, "", "", "", 0)
                            cm.LogEvent(userKey, "ACH Receipt", referenceNumber, "Description: " & createResponse.transactionResponse.messages(0).description, 0, "", "", "", 0)
                            cm.LogEvent(userKey, "ACH Receipt", referenceNumber, "Success, Transaction Code : " & createResponse.transactionResponse.transId, 0, "", "", "", 0)
                            ' chargeACH reads this value as the auth code for every receipt it
                            ' creates.
                            response("data")("AuthCode") = createResponse.transactionResponse.transId
                        Else
                            cm.LogEvent(userKey, "ACH Receipt", referenceNumber, "Failed Transaction.", 0, "", "", "", 0)
                            ' When the transaction has no messages but has errors, only the first
                            ' error is logged and appended. With no errors either, no error is
                            ' appended on this path.
                            If (Not IsNothing(createResponse.transactionResponse.errors)) Then
                                cm.LogEvent(userKey, "ACH Receipt", referenceNumber, "Error Code: " & createResponse.transactionResponse.errors(0).errorCode, 0, "", "", "", 0)
                                cm.LogEvent(userKey, "ACH Receipt", referenceNumber, "Error message: " & createResponse.transactionResponse.errors(0).errorText, 0, "", "", "", 0)
                                appendError(createResponse.transactionResponse.errors(0).errorText, "row", "", "")
                            End If
                        End If
                    Else
                        ' This is the non-Ok branch. Transaction-level errors are preferred, and
                        ' the top-level message is used when there are none.
                        cm.LogEvent(userKey, "ACH Receipt", referenceNumber, "Failed Transaction.", 0, "", "", "", 0)
                        ' The null check on transactionResponse guards this branch, where the
                        ' gateway may return only top-level messages.
                        If (Not IsNothing(createResponse.transactionResponse) AndAlso Not IsNothing(createResponse.transactionResponse.errors)) Then
                            cm.LogEvent(userKey, "ACH Receipt", referenceNumber, "Error Code: " & createResponse.transactionResponse.errors(0).errorCode, 0, "", "", "", 0)
                            cm.LogEvent(userKey, "ACH Receipt", referenceNumber, "Error message: " & createResponse.transactionResponse.errors(0).errorText, 0, "", "", "", 0)
                            appendError(createResponse.transactionResponse.errors(0).errorText, "row", "", "")
                        Else
                            cm.LogEvent(userKey, "ACH Receipt", referenceNumber, "Error Code: " & createResponse.messages.message(0).code, 0, "", "", "", 0)
                            cm.LogEvent(userKey, "ACH Receipt", referenceNumber, "Error message: " & createResponse.messages.message(0).text, 0, "", "", "", 0)
                            appendError(createResponse.messages.message(0).text, "row", "", "")
                        End If
                    End If
                Else
                    ' With no parsed response, the controller's result strings are joined with no
                    ' separator into one error.
                    If (Not IsNothing(controller.GetResults())) Then
                        Dim errorMessage As String = String.Empty
                        Dim errorResponse As List(Of String) = controller.GetResults()
                        For Each element In errorResponse
                            errorMessage = errorMessage & element.ToString()
                        Next
                        cm.LogEvent(userKey, "ACH Receipt", referenceNumber, "Error Code: " & errorMessage, 0, "", "", "", 0)
                        appendError(errorMessage, "row", "", "")
                    End If
                End If

            Catch ex As Exception
                ' An exception raised inside the Try becomes an appended error, which chargeACH
                ' then sees as a failed charge.
                appendError(ex.Message, "row", "", "")
                cm.LogEvent(userKey, "ACH Receipt", referenceNumber, "processACH:" & ex.Message & ",st:" & ex.StackTrace, 0, "", "", "", 0)
            End Try

            ' chargeACH tells success from failure by whether this response contains "errors".
            Return setResponse()
        End Function

        ''' <summary>
        ''' Checks gateway credentials sent in the request's achData, not the stored ones, by
        ''' requesting merchant details. It returns "Success" or "Failed" in data("message"), and on
        ''' failure also appends an error.
        ''' </summary>
        Public Function authorizeACHInfo(request As ASObject) As ASObject
            'Validates the ACH gateway credentials.
            If Not initRequest(request, True, False) Then Return response


            Dim achData As ASObject = parms("achData")
            Dim cm As New GALTEVIO.Framework.Functions
            ' --- get preference details from db
            Dim settingsDR As DataRow = cm.GetPreferenceRow(companyKey)
            ' Both values are read as strings straight from achData, so the credentials being
            ' tested are the ones the user just entered.
            Dim achLoginID As String = achData("ACHLoginID")
            Dim achTransactionKey As String = achData("ACHTransactionKey")
            Dim testMode As Boolean = False
            Dim responseMessage As String
            Dim runEnvironment As AuthorizeNet.Environment
            ' The same literal test as processACH picks sandbox or production.
            If achLoginID = "YOUR_SANDBOX_API_LOGIN_ID" Then
                runEnvironment = AuthorizeNet.Environment.SANDBOX
            Else
                runEnvironment = AuthorizeNet.Environment.PRODUCTION
            End If

            ' define the merchant information (authentication / transaction id)
            Dim merchantAuthentication As merchantAuthenticationType = New merchantAuthenticationType()
            merchantAuthentication.name = achLoginID
            merchantAuthentication.Item = achTransactionKey
            merchantAuthentication.ItemElementName = ItemChoiceType.transactionKey

            ' A merchant-details request needs only authentication, so it tests the credentials
            ' without charging anything.
            Dim request2 = New getMerchantDetailsRequest()
            request2.merchantAuthentication = merchantAuthentication

            'instantiate the controller that will call the service
            Dim controller = New getMerchantDetailsController(request2)

            ' The call is synchronous, and the result code is read from the controller afterwards.
            controller.Execute(runEnvironment)
            'get the response from the service (errors contained if any)
            Dim response2 As getMerchantDetailsResponse = controller.GetApiResponse()
            ' On failure, temp collects the first controller result, then the first response
            ' message as "code: text<br>".
            Dim temp = String.Empty
            'validate response
            If (controller.GetResultCode() = messageTypeEnum.Ok) Then
                data.Add("message", "Success")
            Else
                ' Each source is added only if present, so the error text can be empty when
                ' neither exists.
                If Not IsNothing(controller.GetResults()) Then
                    temp = temp + controller.GetResults()(0).ToString()
                End If
                ' Only the first message of a non-null response is used.
                If (Not IsNothing(response2)) Then
                    If (Not IsNothing(response2.messages.message(0))) Then
                        temp = temp + response2.messages.message(0).code + ": " + response2.messages.message(0).text + "<br>"
                    End If
                End If
                testMode = True
                responseMessage = temp
                data.Add("message", "Failed")
                appendError(responseMessage, "row", "", "")
            End If
            Return setResponse()
        End Function

        ''' <summary>
        ''' Called by chargeACH with a request holding the new CheckKey and the achData. It writes
        ''' the payment details to that check through sptCheckUpdateCC and reports problems only as
        ''' appended errors.
        ''' </summary>
        Private Function updateACHInfoAfterProcessed(request As ASObject) As ASObject
            ' --------------------------------------------------------------------------------------------
            ' Saves the payment details of the processed receipt
            ' --------------------------------------------------------------------------------------------
            If Not initRequest(request, True, False) Then Return response

            ' These values come from the achData object that chargeACH filled with CheckKey and
            ' ReferenceNumber.
            Dim achDataAS As ASObject = parms("achData")

            Try
                ' CCNumber is encrypted only when non-empty. A blank value is passed through
                ' DBValue unencrypted.
                Dim CCNumberEncr As String = OverrideBlank(achDataAS("CCNumber"))
                If CCNumberEncr.Length > 0 Then CCNumberEncr = Encrypt(CCNumberEncr, True, False, False)
                db.RemoveParameters(False)
                ' Most parameters are typed with explicit sizes. The values come from achData keys
                ' as sent, and a missing key goes through DBValue.
                db.AddParameter("@CheckKey", SqlDbType.Int, 16, DBValue(achDataAS("CheckKey")), 0, 0)
                db.AddParameter("@CardHolderName", SqlDbType.VarChar, 250, DBValue(achDataAS("CardHolderName")), 0, 0)
                db.AddParameter("@Address1", SqlDbType.VarChar, 100, DBValue(achDataAS("Address1")), 0, 0)
                db.AddParameter("@Address2", SqlDbType.VarChar, 100, DBValue(achDataAS("Address2")), 0, 0)
                db.AddParameter("@Address3", SqlDbType.VarChar, 100, DBValue(achDataAS("Address3")), 0, 0)
                db.AddParameter("@City", SqlDbType.VarChar, 100, DBValue(achDataAS("City")), 0, 0)
                db.AddParameter("@State", SqlDbType.VarChar, 50, DBValue(achDataAS("State")), 0, 0)
                db.AddParameter("@PostalCode", SqlDbType.VarChar, 20, DBValue(achDataAS("PostalCode")), 0, 0)
                db.AddParameter("@CustomerContactKey", DBValue(achDataAS("CustomerContactKey")), 0, 0)
                db.AddParameter("@Comment", SqlDbType.VarChar, 500, DBValue(achDataAS("Comment")), 0, 0)
                db.AddParameter("@CCNumber", SqlDbType.VarChar, 200, DBValue(CCNumberEncr), 0, 0)
                db.AddParameter("@ExpMonth", SqlDbType.VarChar, 2, DBValue(achDataAS("ExpMonth")), 0, 0)
                db.AddParameter("@ExpYear", SqlDbType.VarChar, 2, DBValue(achDataAS("ExpYear")), 0, 0)
                db.AddParameter("@CVV", SqlDbType.VarChar, 10, DBValue(achDataAS("CVV")), 0, 0)
                db.AddParameter("@AuthCode", SqlDbType.VarChar, 100, DBValue(achDataAS("AuthCode")), 0, 0)
                db.AddParameter("@ReferenceNumber", SqlDbType.VarChar, 100, DBValue(achDataAS("ReferenceNumber")), 0, 0)
                ' The procedure's return value is read right after execution.
                db.ExecNonQuery("sptCheckUpdateCC")

                ' Only a return value of -1 appends an error, with the text "-1". Other negative
                ' values pass silently.
                If db.ReturnValue < 0 Then
                    ' received failure return value
                    If db.ReturnValue = -1 Then

                        appendError("-1", "row", "", "")
                    End If
                End If

            Catch ex As Exception

                ' Exceptions are turned into an appended error rather than thrown, so chargeACH
                ' continues with the next step.
                appendError(ex.Message & " ", "row", "", "")
            End Try
            Return setResponse()
        End Function

        ''' <summary>
        ''' Stores the gateway transaction ID on the check. It returns False only when the procedure
        ''' returns a negative value; zero or positive counts as success.
        ''' </summary>
        Private Function updateReceiptWithAuthCode(checkKey As Long, authCode As String) As Boolean


            db.RemoveParameters(False)
            db.AddParameter("@CheckKey", checkKey, 0, 0)
            db.AddParameter("@AuthCode", authCode, 0, 0)
            db.ExecNonQuery("sptCheckUpdateCCAuthCode")

            ' chargeACH uses this result to decide whether to send the confirmation email.
            If db.ReturnValue < 0 Then

                Return False
            Else
                Return True
            End If

        End Function
    End Class
End Namespace
