' Charges a credit card for a check (receipt) record and reports the outcome to the remote caller.
' processCreditCard sends the card through a ChargeMgr set up from the company's preference row.
' processAuthorizeDotNetCharge builds an Authorize.net auth-and-capture request from the check,
' the company defaults or the submitted card data. Both start with initRequest, read the card
' fields from the "ccData" object, put failures into the shared error list through appendError or
' ErrorAdd, and finish with setResponse. On success both pass the authorization code to
' updateAuthCodeAndEMail, which stores it on the check, logs the charge and may email the billing
' contact. Every stored-procedure call first clears the shared db parameter list.
Imports System.IO
Imports com.TheSilentGroup.Fluorine
Imports System.Xml.XPath
Imports System.Xml.Xsl
Imports GALTEVIO.Framework
Imports System
Imports GALTEVIO.API.BaseWebControls
Imports Chilkat
Imports System.Net.Mail
Imports CkGlobal = Chilkat.Global
Imports AuthorizeNet.Api.Contracts.V1
Imports AuthorizeNet.Api.Controllers
Imports AuthorizeNet.Api.Controllers.Bases
Imports QRCoder


Namespace WJAPP.Modules.Billing
Partial Public Class Receipts
    Inherits RemoteObjectHandler
    Implements IValidation

#Region "processCreditCard() "
    Function processCreditCard(ByVal [request] As ASObject) As ASObject
        ' When initRequest rejects the request, the current response is returned and no charge is
        ' attempted.
        If initRequest(request, True) = False Then Return response

        'Get Functions method
        Dim f As New Functions
        'Get parameters
        Dim t As ASObject = parms("ccData")

        'Get Merchant Account
        Dim dr As DataRow = f.GetPreferenceRow(companyKey)
        ' Merchant settings come from the company's preference row. A missing processor id becomes
        ' 0, and missing credentials become the OverrideNull default.
        Dim CCProcessor As Long = OverrideNull(dr("CCProcessor"), 0)
        Dim ccPartnerId As String = OverrideNull(dr("CCPartnerID"))
        Dim ccLoginID As String = OverrideNull(dr("CCLoginID"))
        Dim ccPassword As String = OverrideNull(dr("CCPassword"))
        Dim altURL As String = OverrideNull(dr("CCAltURL"))
        Dim authNetTranKey As String = OverrideNull(dr("ANTranKey"))
        Dim authNetHashKey As String = OverrideNull(dr("ANHashSecret"))

        'Process Credit Card
        Dim cm As New ChargeMgr
        ' The street lines are joined in order by AppendText, using the separator arguments it is
        ' given, so blank Address2 or Address3 values can be left out of the combined address.
        Dim myAddress As String
        Dim CCNumber As String = OverrideBlank(t("CCNumber"))
        myAddress = t("Address1")
        myAddress = AppendText(myAddress, " ", t("Address2"), "<br>")
        myAddress = AppendText(myAddress, " ", t("Address3"), "<br>")

        ' Any exception from the charge manager or the follow-up database work is turned into a
        ' response error, so the caller always gets a setResponse result.
        Try
            With cm
                .CCProcessor = CCProcessor
                .CCPartner = ccPartnerId
                .CCLoginID = ccLoginID
                .CCPassword = ccPassword
                .Address = t("Address1")
                .CardHolderName = t("CardHolderName")
                ' This second assignment replaces the Address1-only value set above, so the
                ' processor receives the combined multi-line address.
                .Address = myAddress
                .City = t("City")
                .State = t("State")
                .PostalCode = t("PostalCode")
                .ReferenceNumber = t("ReferenceNumber")
                .ExpMonth = t("ExpMonth")
                .ExpYear = t("ExpYear")
                .ANTranKey = authNetTranKey
                .ANHashSecret = authNetHashKey
                .CustomerCountry = t("BCountry")
                .CustomerEmail = t("Email")
                .CustomerID = t("ClientID")
                .CustomerPhone = t("Phone1")
                .CCNumber = CCNumber
                .Amount = t("CheckAmount")
                .Comment = t("Comment")

                '* Testing Only *'
                If GetAppSetting("CreditCardTestMode").ToLower = "true" Then .TestMode = True

                ' A charge counts as successful only when ProcessCharge returns True and ErrorHTML
                ' is empty. A True result that carries error HTML is still reported as an error.
                If .ProcessCharge = True Then
                    If .ErrorHTML.Length > 0 Then
                        appendError(.ErrorHTML)
                    Else
                        ' CheckKey is needed here only for the event log. A blank value logs
                        ' against key 0.
                        Dim CheckKey As Long = OverrideBlank(t("CheckKey"), 0)
                        response("data")("AuthCode") = .AuthCode

                        '* Record the Cc Auth Code and Transaction ID with the check record
                        updateAuthCodeAndEMail(t("CheckKey"), .AuthCode, t)

                        '* Log to the Event Log file for debug purposes.
                        Dim Status As String = "Success, Transaction ID : " & .TransactionID
                        ' The success entry records the processor's transaction id. The auth code
                        ' itself is returned to the caller and stored by updateAuthCodeAndEMail.
                        f.LogEvent(userKey, "Credit Card Charge", CheckKey, Status, 0, Status)
                    End If
                Else
                    ' When ProcessCharge fails, its error HTML is the only detail returned to the
                    ' caller.
                    appendError(.ErrorHTML)
                End If
            End With
        Catch ex As Exception
            appendError(ex.Message)
        End Try

        Return setResponse()
    End Function
#End Region

#Region "processAuthorizeDotNetCharge()"
    ''' <summary>
    ''' Charges the card for one check through the Authorize.net SDK. Card and address data come
    ''' either from the company record or from the submitted ccData, and the merchant credentials
    ''' are looked up for the invoice currency.
    ''' </summary>
    Function processAuthorizeDotNetCharge(ByVal [request] As ASObject) As ASObject
        If initRequest(request, True) = False Then Return response

        Dim myAddress As String = String.Empty
        Dim myAddress1 As String = String.Empty
        Dim myAddress2 As String = String.Empty
        Dim city As String = String.Empty
        Dim state As String = String.Empty
        Dim zip As String = String.Empty
        Dim cardHolderName As String = String.Empty
        Dim Comment As String = String.Empty
        Dim EmailStr As String = String.Empty

        ' Nothing is added to this list in this method. Its joined form is used below only to tag
        ' row-level errors.
        Dim notSendingList As New List(Of Integer)
        Dim dsCheck As DataSet

        'Get the Check details 
        Dim t As ASObject = parms("ccData")
        Dim CheckKey As Integer = t("CheckKey")

        '// Get the Check Details
        db.RemoveParameters()
        db.AddParameter("@CheckKey", CheckKey)
        ' The check header row supplies ClientKey, GLCompanyKey and the card-holder fields used to
        ' pick the data source below.
        Dim row As DataRow = db.ExecuteDataRow("sptCheckGet")

        ' No RemoveParameters call comes between these two calls, so this detail query reuses the
        ' @CheckKey parameter added above.
        dsCheck = db.ExecuteDataset("sptCheckGetDetail")

        Dim ReferenceNumber As String = OverrideBlank(t("ReferenceNumber"), String.Empty)

        '// Get the Invoice Currency
        Dim currencyID As String = ""
        ' Third table of the detail set holds the invoice currency; a blank CurrencyID there
        ' becomes "USD".
        If dsCheck.Tables(2).Rows.Count > 0 Then
            currencyID = OverrideBlank(dsCheck.Tables(2).Rows(0)("CurrencyID"), "USD")
        End If

        'Get billing details
        Dim amount As Decimal = t("CheckAmount")
        ' These request values are the defaults. The company branch below replaces all four of
        ' them; the request branch replaces only the expiry fields.
        Dim ccNumber As String = OverrideBlank(t("CCNumber"))
        Dim expMonth As String = t("ExpMonth").ToString()
        Dim expYear As String = t("ExpYear").ToString()
        Dim cvv As String = t("CVV").ToString()

        Dim ClientKey As Long = CLng(row("ClientKey"))
        Dim drComp As DataRow = f.GetCompanyRow(ClientKey)
        Dim AuthTransCode As String = String.Empty

        ' This value is overwritten in both branches below. The Authorize.net bill-to name is
        ' built from FName and lastName instead.
        cardHolderName = OverrideNull(row("CardHolderName"), OverrideNull(row("CompanyName")))

        Dim firstName As String = t("CardHolderName")
        ' The name is split on single spaces. "Mary Ann Lee" gives FName "Mary" and lastName
        ' "Ann", and later words are dropped. A one-word name leaves lastName empty.
        Dim FName As String = firstName.Split(" "c)(0)
        Dim lastName As String = String.Empty

        If firstName.Split(" "c).Length > 1 Then lastName = firstName.Split(" "c)(1)

        ' When the check has neither a stored card holder nor a stored card number, the charge
        ' uses the client company's stored card and address. Otherwise it uses the submitted data.
        If OverrideNull(row("CardHolderName")).Length = 0 And OverrideNull(row("CCNumber")).Length = 0 Then
            'Use Default data from Company file.

            db.RemoveParameters()
            Dim drCom As DataRow = f.GetCompanyRow(ClientKey)
            cardHolderName = OverrideNull(drCom("CardHolderName"), OverrideNull(drCom("CompanyName")))

            ' A positive BillingAddressKey selects the company's billing-address columns (DB*).
            ' Otherwise the default-address columns (D*) are used.
            If OverrideNull(drCom("BillingAddressKey"), 0) > 0 Then
                myAddress = OverrideNull(drCom("DBAddress1"))
                myAddress1 = OverrideNull(drCom("DBAddress2"))
                myAddress2 = OverrideNull(drCom("DBAddress3"))
                city = OverrideNull(drCom("DBCity"))
                state = OverrideNull(drCom("DBState"))
                zip = OverrideNull(drCom("DBPostalCode"))
            Else
                myAddress = OverrideNull(drCom("DAddress1"))
                myAddress1 = OverrideNull(drCom("DAddress2"))
                myAddress2 = OverrideNull(drCom("DAddress3"))
                city = OverrideNull(drCom("DCity"))
                state = OverrideNull(drCom("DState"))
                zip = OverrideNull(drCom("DPostalCode"))
            End If

            ' The company's card number is stored encrypted and is decrypted here before it goes
            ' to the gateway.
            ccNumber = Decrypt(OverrideNull(drCom("CCNumber")), True)
            expMonth = OverrideNull(drCom("ExpMonth"))
            expYear = OverrideNull(drCom("ExpYear"))
            cvv = OverrideNull(drCom("CVV"))
        Else
            cardHolderName = OverrideNull(t("CardHolderName"))
            myAddress = OverrideNull(t("Address1"))
            myAddress1 = OverrideNull(t("Address2"))
            myAddress2 = OverrideNull(t("Address3"))
            city = OverrideNull(t("City"))
            state = OverrideNull(t("State"))
            zip = OverrideNull(t("PostalCode"))
            Comment = OverrideNull(t("Comment"))
            expMonth = OverrideNull(t("ExpMonth"))
            expYear = OverrideNull(t("ExpYear"))
        End If

        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@GLCompanyKey", DBValue(row("GLCompanyKey")))
        ' The currency parameter is added for every non-USD value. When the currency table was
        ' empty, currencyID is still "", so an empty @CurrencyID is passed.
        If currencyID <> "USD" Then
            db.AddParameter("@CurrencyID", currencyID)
        End If
        Dim drM As DataRow = db.ExecuteDataRow("sptCCProcessorGetForCurrency")
        ' CStr on these columns throws if the looked-up row has nulls. That happens outside the
        ' Try block below, so the exception is not caught here.
        Dim merchantLoginid As String = CStr(drM("APILoginID"))
        Dim merchantTranId As String = CStr(drM("APITransactionKey"))

        Try
            f.LogEvent(userKey, "DORLEMEX-Private", referenceLogKey(ReferenceNumber), "calling cm.ProcessCharge")

            Dim runEnvironment As AuthorizeNet.Environment
            ' The sandbox endpoint is chosen only when the transaction key equals one of these two
            ' fixed strings. Any other key goes to production.
            If merchantTranId = "SANDBOX_TRANSACTION_KEY_1" Or merchantTranId = "SANDBOX_TRANSACTION_KEY_2" Then
                runEnvironment = AuthorizeNet.Environment.SANDBOX
            Else
                runEnvironment = AuthorizeNet.Environment.PRODUCTION
            End If

            'define Marchant Login Credential:
            Dim merchantLogCred As New merchantAuthenticationType()
            merchantLogCred.name = merchantLoginid
            merchantLogCred.Item = merchantTranId
            merchantLogCred.ItemElementName = ItemChoiceType.transactionKey


            'create a credit card object:
            Dim creditCard As New creditCardType()
            creditCard.cardNumber = ccNumber
            ' The gateway expects yyyy-MM, built from a two-digit year: expYear "27" and expMonth
            ' "05" give "2027-05".
            creditCard.expirationDate = "20" & expYear & "-" & expMonth  'yyyy-MM'
            creditCard.cardCode = cvv

            'create billing Address:
            Dim billingAddress As New customerAddressType()
            billingAddress.firstName = FName
            billingAddress.lastName = lastName
            ' Only the first street line is sent in the bill-to address. EmailStr is still empty
            ' at this point.
            billingAddress.address = myAddress
            billingAddress.city = city
            billingAddress.state = state
            billingAddress.zip = zip
            billingAddress.email = EmailStr

            'Add credit card to payment object:
            Dim paymentOne As New paymentType()
            paymentOne.Item = creditCard

            'define line items in order and assign them to a list:
            Dim orderItems(1) As lineItemType
            ' A single line item carries the whole amount. The array is declared with bound 1, so
            ' it has two slots and the second stays Nothing.
            orderItems(0) = New lineItemType()
            orderItems(0).itemId = "1"
            orderItems(0).name = "item1"
            orderItems(0).quantity = 1
            orderItems(0).unitPrice = amount

            'Transaction requestObject
            Dim transactionObj As New transactionRequestType()
            ' authCaptureTransaction authorizes and captures in one step, so the card is charged
            ' immediately.
            transactionObj.transactionType = transactionTypeEnum.authCaptureTransaction.ToString() 'charge the card
            transactionObj.amount = amount
            transactionObj.payment = paymentOne
            transactionObj.billTo = billingAddress
            transactionObj.lineItems = orderItems

            'Assign transaction object to request.
            Dim transRequest As New createTransactionRequest()
            transRequest.transactionRequest = transactionObj
            transRequest.merchantAuthentication = merchantLogCred

            'Instantiate and execute controller
            Dim controller As New createTransactionController(transRequest)
            ' Execute sends the request to the selected environment. The outcome is then read back
            ' through GetApiResponse, or through GetResults when no response object is produced.
            controller.Execute(runEnvironment)

            ' Get the validation response from Authoriz.net:
            Dim apiResponse As createTransactionResponse

            'Get Response for the transaction:
            apiResponse = controller.GetApiResponse()

            'Validate response if it is meaningful
            If IsNothing(apiResponse) = False Then
                ' Success needs both an Ok result code and a transactionResponse that has
                ' messages. An Ok result without transaction messages is logged as a failed
                ' transaction.
                If apiResponse.messages.resultCode = messageTypeEnum.Ok Then
                    If IsNothing(apiResponse.transactionResponse.messages) = False Then
                        f.LogEvent(userKey, "Authorize.net", CheckKey, "Successfully created transaction With Transaction ID: " & apiResponse.transactionResponse.transId)
                        f.LogEvent(userKey, "Authorize.net", CheckKey, "Response Code: " & apiResponse.transactionResponse.responseCode)
                        f.LogEvent(userKey, "Authorize.net", CheckKey, "Message Code: " & apiResponse.transactionResponse.messages(0).code)
                        f.LogEvent(userKey, "Authorize.net", CheckKey, "Description: " & apiResponse.transactionResponse.messages(0).description)
                        f.LogEvent(userKey, "Authorize.net", CheckKey, "Success, Transaction Code : " & apiResponse.transactionResponse.transId)
                        f.LogEvent(userKey, "Receipt", CheckKey, "Success, Auth Code : " & apiResponse.transactionResponse.authCode)
                        AuthTransCode = apiResponse.transactionResponse.authCode
                        ' The caller receives the gateway transaction id as AuthCode. The real
                        ' authorization code is stored on the check.
                        response("data")("AuthCode") = apiResponse.transactionResponse.transId
                        ' The reference is the last four card digits plus the auth code; a card
                        ' ending 1111 with auth code A1B2C3 gives "1111-A1B2C3".
                        response("data")("referenceNumber") = Right(ccNumber, 4) & "-" & AuthTransCode
                        '// Record the Cc Auth Code and Transaction ID with the check record
                        updateAuthCodeAndEMail(CheckKey, AuthTransCode, t)
                    Else
                        f.LogEvent(userKey, "Authorize.net", CheckKey, "Failed Transaction.")
                        If IsNothing(apiResponse.transactionResponse.errors) = False Then
                            f.LogEvent(userKey, "Authorize.net", CheckKey, "Error Code: " & apiResponse.transactionResponse.errors(0).errorCode)
                            f.LogEvent(userKey, "Authorize.net", CheckKey, "Error message: " & apiResponse.transactionResponse.errors(0).errorText)
                            ' In this branch only the first transaction error is logged and
                            ' returned.
                            appendError(apiResponse.transactionResponse.errors(0).errorText)
                            ErrorAdd("Error Code: " & apiResponse.transactionResponse.errors(0).errorCode)
                            ' notSendingList is empty, so the join gives "" and Split returns one
                            ' empty element. The loop therefore adds the error text once more with
                            ' an empty "row" value.
                            Dim refcodeValues() As String = String.Join(",", notSendingList).Split(","c)
                            For l As Integer = 0 To refcodeValues.Length - 1
                                appendError(apiResponse.transactionResponse.errors(0).errorText, "row", refcodeValues(l).ToString)
                            Next
                        End If
                    End If
                Else
                    f.LogEvent(userKey, "Authorize.net", CheckKey, "Failed Transaction.")
                    ' For a non-Ok result, all transaction-level errors are returned when present.
                    ' Otherwise the first top-level message is used.
                    If IsNothing(apiResponse.transactionResponse) = False AndAlso IsNothing(apiResponse.transactionResponse.errors) = False Then
                        For l As Integer = 0 To apiResponse.transactionResponse.errors.Length - 1
                            f.LogEvent(userKey, "Authorize.net", CheckKey, "Error Code: " & apiResponse.transactionResponse.errors(l).errorCode)
                            f.LogEvent(userKey, "Authorize.net", CheckKey, "Error message: " & apiResponse.transactionResponse.errors(l).errorText)
                            appendError(apiResponse.transactionResponse.errors(l).errorText)
                            ErrorAdd("Error Code: " & apiResponse.transactionResponse.errors(l).errorCode)
                        Next
                    Else
                        f.LogEvent(userKey, "Authorize.net", CheckKey, "Error Code: " & apiResponse.messages.message(0).code, 0, "Error Code: " & apiResponse.messages.message(0).code)
                        f.LogEvent(userKey, "Authorize.net", CheckKey, "Error message: " & apiResponse.messages.message(0).text, 0, "Error message: " & apiResponse.messages.message(0).text)
                        appendError(apiResponse.messages.message(0).text)
                        ErrorAdd("Error Code: " & apiResponse.messages.message(0).code)
                    End If
                End If
            Else
                ' With no parsed response, the controller's raw result strings are joined without
                ' separators into one error code.
                If IsNothing(controller.GetResults()) = False Then
                    Dim resultErr As String = String.Empty
                    Dim listResults As List(Of String) = controller.GetResults()
                    For Each errorRes As String In listResults
                        resultErr += errorRes.ToString()
                    Next
                    f.LogEvent(userKey, "Authorize.net", CheckKey, "Error Code: " & resultErr)
                    ErrorAdd("Error Code: " & resultErr)
                    Dim refcodeValues() As String = String.Join(",", notSendingList).Split(","c)
                    For l As Integer = 0 To refcodeValues.Length - 1
                        appendError(resultErr, "row", refcodeValues(l).ToString)
                    Next
                End If
            End If

            ' Both paths return setResponse, which reflects any errors appended above.
            If ErrorCount > 0 Then
                Return setResponse()
            End If
            Return setResponse()

        Catch ex As Exception
            ' Exceptions from the gateway call or its handling are logged with their stack trace
            ' and returned as a response error.
            f.LogEvent(userKey, "Authorize.net", CheckKey, "processACH:" & ex.Message & ",st:" & ex.StackTrace)
            appendError(ex.Message)

            Return setResponse()
        End Try
    End Function
#End Region

#Region "updateAuthCodeAndEMail()"
    ''' <summary>
    ''' Stores the authorization code on the check, writes a receipt log entry and, when the request
    ''' names a billing contact, emails a receipt to that contact.
    ''' </summary>
    Private Sub updateAuthCodeAndEMail(ByVal checkKey As Long, ByVal authCode As String, ByVal val As ASObject)
        db.RemoveParameters()
        db.AddParameter("@CheckKey", checkKey)
        db.AddParameter("@AuthCode", authCode)
        db.ExecNonQuery("sptCheckUpdateCCAuthCode")

        ' This value comes from permissions.Culture, defaulting to 1033, and is passed to
        ' FormatNumber as the digit count for the logged amount.
        Dim decimalPlaces As Integer = OverrideBlank(permissions.Culture, 1033)
        Dim Description As String = OverrideBlank(val("ReferenceNumber")) & " charged " & FormatNumber(val("CheckAmount"), decimalPlaces) & " with Auth Code: " & OverrideBlank(authCode)
        f.LogEvent(userKey, "Receipt", checkKey, "Processing Credit Card", 0, Description, val("ReferenceNumber"))

        ' A blank or zero BillingContactKey skips the email entirely. The auth code is still
        ' recorded.
        Dim BillingContactKey As Long = OverrideBlank(val("BillingContactKey"), 0)

        If BillingContactKey > 0 Then
            'email receipt to billing contact
            Dim envelope As New ASObject
            ' The email is built with the invoice design and dated with today's server date, not
            ' the check's own date.
            envelope("receiptOrInvoice") = "invoice" 'don't use receipt design for now.
            envelope("checkDate") = DateTime.Now.ToShortDateString()
            Dim preference As DataRow = f.GetPreferenceRow(companyKey)

            db.RemoveParameters()
            ' The check row is reloaded here to get its GL company name and key for the sender
            ' details.
            db.AddParameter("@CheckKey", SqlDbType.Int, 16, checkKey)
            Dim row As DataRow = db.ExecuteDataRow("sptCheckGet")

            Dim PreferenceCompanyName As String
            Dim EmailMessage As String
            ' When the preference UseGLCompany is 1, the GL company's name is used, and its
            ' receipt message falls back to the preference-level message. Otherwise the main
            ' company's name and the preference message are used.
            If OverrideBlank(preference("UseGLCompany"), 0, "") = 1 Then
                PreferenceCompanyName = OverrideBlank(row("GLCompanyName"))
                Dim drg As DataRow = f.GetGLCompanyRow(OverrideBlank(row("GLCompanyKey"), 0, ""))
                EmailMessage = OverrideBlank(drg("GLCoDefaultCCReceiptMessage"), OverrideBlank(preference("DefaultCCReceiptMessage"), ""))
            Else
                PreferenceCompanyName = f.GetCompanyName(companyKey)
                EmailMessage = OverrideBlank(preference("DefaultCCReceiptMessage"), "")
            End If

            envelope("companyName") = PreferenceCompanyName
            envelope("emailMessage") = OverrideBlank(EmailMessage)


            ' The email is keyed by the CheckKey in the request object, not by the checkKey
            ' argument. Both callers pass the same value.
            emailCheckAuth(val("CheckKey"), val("BillingContactKey"), envelope)
        End If

    End Sub
#End Region

End Class
End Namespace
