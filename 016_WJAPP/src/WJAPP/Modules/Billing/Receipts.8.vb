' Charges one client's card once for a combined amount covering several checks, then stamps the
' resulting auth code on every check and emails a receipt. Both charge functions start with
' initRequest, read the card fields from parms("ccData"), and report failures through appendError
' or ErrorAdd before returning setResponse. One function passes the card data to ChargeMgr. The
' other builds an Authorize.Net createTransaction request, using credentials chosen by the invoice
' currency. On success, each hands the charged amount, the check keys and the auth code to
' updateAuthCodeAndEmailMultiple, which writes to the database through the shared db object and
' sends the receipt email.
Imports GALTEVIO.Framework
Imports nsoftware.InEBank
Imports nsoftware.IPWorksSSL
Imports com.TheSilentGroup.Fluorine
Imports System.Drawing.Imaging
Imports Google.Dfa
Imports MELVOTRO
Imports System.Drawing.Printing
Imports System.Printing
Imports QRCoder
Imports System.Xml
Imports wnvhtmltopdf
Imports ChilkatDotNet45
Imports ComponentSpace.SAML2
Imports GALTEVIO.Framework.API.Models
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports AuthorizeNet
Imports AuthorizeNet.Api.Contracts.V1
Imports AuthorizeNet.Api.Controllers
Imports AuthorizeNet.Api.Controllers.Bases
Imports Aspose.Pdf
Imports System.Runtime.InteropServices

Namespace WJAPP.Modules.Billing

    Partial Public Class Receipts
        Inherits RemoteObjectHandler
        Implements GALTEVIO.Framework.IValidation

        ''' <summary>
        ''' Called only after a successful charge. For each key in checkKeys it stores the auth
        ''' code, logs the charge, and appends the check's invoice keys to invoiceList and the check
        ''' key itself to checkList. Both lists are ByRef and are returned comma-joined. For
        ''' example, checks 101 and 102 applied to invoices 5 and 6 give invoiceList "5,6" and
        ''' checkList "101,102".
        ''' </summary>
        Private Sub updateAuthCodeAndEmailMultiple(ByVal amount As Decimal, ByVal checkKeys As Array, ByVal val As ASObject, ByRef invoiceList As String, ByRef checkList As String, ByVal authCode As String)
            Dim checkKey As Long
            Dim GLCompanyName As String = ""
            Dim checkAmount As String
            Dim receiptParams As New ASObject()
            Dim LSql As String = String.Empty

            ' checkKey keeps the last key of the loop, and the email below is keyed on it. If
            ' checkKeys is empty, checkKey stays 0 and both lists stay as passed in.
            For Each i As Long In checkKeys
                'set the check's auth code
                checkKey = i
                ' Parameters are cleared before each stored-procedure call, because the same db
                ' object is reused for the query that follows.
                db.RemoveParameters(False)
                db.AddParameter("@CheckKey", i)
                db.AddParameter("@AuthCode", authCode)
                db.ExecNonQuery("sptCheckUpdateCCAuthCode")

                Dim precision As Integer = OverrideBlank(permissions.Culture, 1033, "")
                checkAmount = OverrideBlank(val("ReferenceNumber")) & " charged " & FormatNumber(amount, precision) & " with Auth Code: " & OverrideBlank(authCode)
                ' Each check's log entry reports the full combined amount, not that check's share,
                ' with the reference number from ccData.
                log.LogEvent(userKey, "Receipt", i, "Processing Credit Card", Nothing, checkAmount, val("ReferenceNumber"))

                ' Only @CheckKey is needed by the text query below, so the auth-code parameter is
                ' dropped first.
                db.RemoveParameters(False)
                db.AddParameter("@CheckKey", i)

                LSql = "Select c.CheckDate, glc.GLCompanyName, i.InvoiceKey, i.InvoiceDate from tCheck c "
                LSql &= "Left OUTER JOIN tCompany client on c.ClientKey = client.CompanyKey "
                LSql &= "Left OUTER JOIN tCheckAppl ca on ca.CheckKey = c.CheckKey "
                LSql &= "Left OUTER JOIN tInvoice i on i.InvoiceKey = ca.InvoiceKey "
                LSql &= "Left OUTER JOIN tGLCompany glc on c.GLCompanyKey = glc.GLCompanyKey "
                ' Because the filter is on ca.CheckKey, a check with no tCheckAppl row returns no
                ' rows and adds no invoices. It is still added to checkList.
                LSql &= "WHERE ca.CheckKey = @CheckKey "

                Dim dt As DataTable = db.ExecuteDataTable(CommandType.Text, LSql)
                ' A check applied to several invoices yields one row per invoice. An invoice that
                ' appears under more than one check is appended once per check, with no
                ' de-duplication.
                For Each lrow In dt.Rows
                    If (OverrideBlank(lrow("InvoiceKey"), "") <> "") Then
                        invoiceList &= lrow("InvoiceKey") & ","
                    End If
                    ' GLCompanyName ends up as the last non-blank value found across all checks,
                    ' not a per-check value.
                    If (OverrideBlank(lrow("GLCompanyName"), "") <> "") Then
                        GLCompanyName = lrow("GLCompanyName").ToString()
                    End If
                Next

                checkList &= checkKey.ToString & ","


            Next
            receiptParams("checkAmount") = amount
            receiptParams("glCompanyName") = GLCompanyName
            ' The receipt date is today's date at the moment of the charge, not the CheckDate read
            ' by the query.
            receiptParams("checkDate") = DateTime.Now.ToShortDateString()
            receiptParams("refrenceNumber") = authCode
            ' Removes the trailing comma left by the loop. For example, "5,6," becomes "5,6".
            invoiceList = invoiceList.TrimEnd(",")
            receiptParams("invoiceList") = invoiceList
            checkList = checkList.Trim(",")
            receiptParams("checkList") = checkList
            receiptParams("receiptOrInvoice") = "invoice"

            ' The receipt email is sent only when ccData carries a positive BillingContactKey.
            ' Otherwise the auth codes are saved and no email goes out.
            If (OverrideBlank(val("BillingContactKey"), 0) > 0) Then
                emailCheckAuth(checkKey, val("BillingContactKey"), receiptParams)
            End If

        End Sub

        ''' <summary>
        ''' Charges through ChargeMgr, using processor settings from the company preference row. If
        ''' initRequest fails, the response is returned as is, before anything is charged.
        ''' </summary>
        Private Function processCCForOneClientMultipleCheckKeys(ByVal request As ASObject, ByVal amount As Decimal, ByVal checkKeys As Array) As ASObject
            If (Not initRequest(request, True, False)) Then
                Return response
            End If

            Dim ccData As ASObject = parms("ccData")
            Dim f As New GALTEVIO.Framework.Functions
            ' The processor id, partner, login, password and Authorize.Net keys all come from this
            ' company's preferences. Blank or null columns become empty strings or 0.
            Dim prefRow As DataRow = f.GetPreferenceRow(companyKey)
            Dim ccProcessor As Long = OverrideNull(prefRow("CCProcessor"), 0)
            Dim ccPartnerID As String = OverrideNull(prefRow("CCPartnerID"))
            Dim ccLoginID As String = OverrideNull(prefRow("CCLoginID"))
            Dim ccPassword As String = OverrideNull(prefRow("CCPassword"))
            Dim ccAltURL As String = OverrideNull(prefRow("CCAltURL"))
            Dim ANTranKey As String = OverrideNull(prefRow("ANTranKey"))
            Dim ANHashSecret As String = OverrideNull(prefRow("ANHashSecret"))

            Dim invoiceCCInvoiceList As String = "" ' must be pulled from auth code receipt formatting
            Dim invoiceCCCheckList As String = ""
            Dim invoiceCCInvoiceDate As String = ""

            Dim cm As ChargeMgr = New ChargeMgr
            Dim addressNoBRs As String
            Dim CardNumber As String
            CardNumber = OverrideBlank(ccData("CCNumber"))

            ' Joins Address1 with Address2 and Address3 into one street line for the charge.
            addressNoBRs = ccData("Address1")
            addressNoBRs = AppendText(addressNoBRs, " ", ccData("Address2"), "<br>")
            addressNoBRs = AppendText(addressNoBRs, " ", ccData("Address3"), "<br>")
            Try
                With cm
                    .CCProcessor = ccProcessor
                    .CCPartner = ccPartnerID
                    .CCLoginID = ccLoginID
                    .CCPassword = ccPassword
                    .Address = ccData("Address1")
                    .CardHolderName = ccData("CardHolderName")
                    ' This second assignment replaces the Address1-only value set above, so the
                    ' joined address is what ProcessCharge receives.
                    .Address = addressNoBRs
                    .City = ccData("City")
                    .State = ccData("State")
                    .PostalCode = ccData("PostalCode")
                    .ReferenceNumber = ccData("ReferenceNumber")
                    .ExpMonth = ccData("ExpMonth")
                    .ExpYear = ccData("ExpYear")
                    ' these have to be passed by properties in case they change passing new ones at charge time
                    .ANTranKey = ANTranKey
                    .ANHashSecret = ANHashSecret
                    .CustomerCountry = ccData("BCountry")
                    .CustomerEmail = ccData("Email")
                    .CustomerID = ccData("ClientID")
                    .CustomerPhone = ccData("Phone1")

                    .CCNumber = CardNumber
                    .Amount = amount
                    .Comment = ccData("Comment")

                    ' The app setting is compared case-insensitively. Any value other than "true"
                    ' leaves TestMode at its ChargeMgr default.
                    If GetAppSetting("CreditCardTestMode").ToLower = "true" Then .TestMode = True
                    If (.ProcessCharge) Then
                        ' A true result from ProcessCharge still counts as a failure if ErrorHTML
                        ' is non-empty. In that case no auth code is stored and no email is sent.
                        If (.ErrorHTML.Length > 0) Then
                            appendError(.ErrorHTML, "row", "")
                        Else
                            ' invoice UI "row" session changed for auth code 
                            ' need to set the transaction response to Response var so that it wouldn't display under Errors
                            response("data")("AuthCode") = .AuthCode
                            Dim successMessage As String = "Success, Transaction ID : " + .TransactionID
                            f.LogEvent(userKey, "Credit Card Charge", 0, successMessage, Nothing, successMessage)
                            ' The two list strings start empty, so they end up holding only this
                            ' charge's invoices and checks.
                            updateAuthCodeAndEmailMultiple(amount, checkKeys, ccData, invoiceCCInvoiceList, invoiceCCCheckList, .AuthCode)
                        End If
                    Else
                        appendError(.ErrorHTML, "row", "")
                    End If
                End With
            Catch ex As Exception
                ' Any exception from the charge or the follow-up updates becomes a row error.
                ' Updates that ran before the exception are not reversed here.
                appendError(ex.Message, "row", "")
            End Try

            Return setResponse()
        End Function

        ' Auth .net
        Private Function processAuthDotNetForOneClientMultipleCheckKeys(ByVal request As ASObject, ByVal amount As Decimal, ByVal checkKeys As Array) As ASObject
            ' Charges the card through the Authorize.Net SDK as a single authorize-and-capture
            ' transaction. The merchant credentials are chosen by the currency of the check given
            ' in ccData("CheckKey"), not by the preference row read below.
            If (Not initRequest(request, True, False)) Then
                Return response
            End If

            Dim f As New GALTEVIO.Framework.Functions
            Dim prefRow As DataRow = f.GetPreferenceRow(companyKey)
            Dim ccProcessor As Long = OverrideNull(prefRow("CCProcessor"), 0)
            Dim ccPartnerID As String = OverrideNull(prefRow("CCPartnerID"))
            Dim ccLoginID As String = OverrideNull(prefRow("CCLoginID"))
            Dim ccPassword As String = OverrideNull(prefRow("CCPassword"))
            Dim ccAltURL As String = OverrideNull(prefRow("CCAltURL"))
            Dim ANTranKey As String = OverrideNull(prefRow("ANTranKey"))
            Dim ANHashSecret As String = OverrideNull(prefRow("ANHashSecret"))

            Dim invoiceCCInvoiceList As String = ""
            Dim invoiceCCCheckList As String = ""
            Dim invoiceCCInvoiceDate As String = ""

            Dim cm As ChargeMgr = New ChargeMgr
            Dim addressNoBRs, CardNumber As String
            CardNumber = String.Empty
            Dim ccdata As ASObject = parms("ccData")
            ' Only this one check key drives the currency lookup and the log entries. All of
            ' checkKeys receive the auth code on success.
            Dim checkKey As Integer = ccdata("CheckKey")
            Dim expmonth As String = ccdata("ExpMonth")
            Dim expyear As String = ccdata("ExpYear")
            Dim cvv As String = ccdata("CVV")

            db.RemoveParameters(False)
            db.AddParameter("@CheckKey", checkKey)
            ' Table index 2 of this dataset is read further down for the currency.
            Dim ds As DataSet = db.ExecuteDataset("sptCheckGetDetail")

            CardNumber = OverrideBlank(ccdata("CCNumber"))
            addressNoBRs = ccdata("Address1")
            addressNoBRs = AppendText(addressNoBRs, " ", ccdata("Address2"), "<br>")
            addressNoBRs = AppendText(addressNoBRs, " ", ccdata("Address3"), "<br>")
            Dim cardName As String = ccdata("CardHolderName")
            ' The name is split on spaces, and only the first two tokens are used. "Mary Ann
            ' Smith" gives first name "Mary" and last name "Ann". A single word leaves the last
            ' name empty.
            Dim firstName As String = cardName.Split(" ")(0)
            Dim lastName As String = String.Empty
            If cardName.Split(" ").Length > 1 Then
                lastName = cardName.Split(" ")(1)
            End If

            Dim ccAddress1 As String = OverrideNull(ccdata("Address1"))
            Dim ccAddress2 As String = OverrideNull(ccdata("Address2"))
            Dim ccAddress3 As String = OverrideNull(ccdata("Address3"))
            Dim ccCity As String = OverrideNull(ccdata("City"))
            Dim ccState As String = OverrideNull(ccdata("State"))
            Dim ccPostalCode As String = OverrideNull(ccdata("PostalCode"))
            Dim ccEmail As String = ""
            Dim ccComment As String = OverrideNull(ccdata("Comment"))
            ccEmail = OverrideNull(ccdata("Email"))
            expmonth = OverrideNull(ccdata("ExpMonth"))
            expyear = OverrideNull(ccdata("ExpYear"))

            ' Below gets the customer Reference Number from Invoice screen
            Dim referenceNumber As String = OverrideBlank(ccdata("ReferenceNumber"), companyKey, "")
            '-- Currency changes
            'Check for Invoice currency to use a different Processor ID
            Dim currencyId As String = ""
            ' If that table has no rows, currencyId stays "" rather than "USD". A row with a blank
            ' CurrencyID gives "USD".
            If ds.Tables(2).Rows.Count > 0 Then currencyId = OverrideBlank(ds.Tables(2).Rows(0)("CurrencyID"), "USD")
            db.RemoveParameters(False)
            db.AddParameter("@CompanyKey", companyKey)
            ' @CurrencyID is sent only for non-USD values. That includes the "" case, so a check
            ' with no currency row still passes an empty currency id.
            If currencyId <> "USD" Then db.AddParameter("@CurrencyID", currencyId)
            ' prefRow is replaced here by the processor row for the currency. From this point the
            ' login and transaction key come from this row.
            prefRow = db.ExecuteDataRow("sptCCProcessorGetForCurrency")
            Dim CCPartner As String = prefRow("APILoginID")
            Dim anKey As String = prefRow("APITransactionKey")
            Try
                'sfb9820
                Dim emailAddress As String = ccEmail
                ' referenceNumber is logged as a Long when it converts, otherwise as 0. A blank
                ' reference falls back to companyKey.
                f.LogEvent(userKey, "DORLEMEX-Private", referenceLogKey(referenceNumber), "calling cm.ProcessCharge")

                ' The environment and the merchant login go with this request alone. These two
                ' transaction keys select the sandbox, and any other key runs against production.
                Dim runEnvironment As AuthorizeNet.Environment
                If anKey = "SANDBOX_TRANSACTION_KEY_1" Or anKey = "SANDBOX_TRANSACTION_KEY_2" Then
                    '"Sandbox"
                    runEnvironment = AuthorizeNet.Environment.SANDBOX
                Else
                    runEnvironment = AuthorizeNet.Environment.PRODUCTION
                End If

                ' The transaction key travels in the generic Item field, and ItemElementName tells
                ' the SDK which kind of credential Item holds.
                Dim merchantAuthentication As merchantAuthenticationType = New merchantAuthenticationType() With {
                    .name = CCPartner,
                    .Item = anKey,
                    .ItemElementName = ItemChoiceType.transactionKey
                }

                Dim creditCard As creditCardType = New creditCardType()
                creditCard.cardNumber = CardNumber
                ' Assumes a two-digit year. ExpYear "27" with ExpMonth "05" gives "2027-05".
                creditCard.expirationDate = "20" & expyear & "-" & expmonth
                creditCard.cardCode = cvv

                Dim paymentCard As paymentType = New paymentType() With {.Item = creditCard}

                Dim billingData As customerAddressType = New customerAddressType() With {.firstName = firstName, .lastName = lastName, .address = addressNoBRs, .city = ccCity, .state = ccState, .zip = ccPostalCode}
                billingData.email = emailAddress

                ' This is a two-slot array, and only index 0 is set: one line item for the whole
                ' amount.
                Dim lineItems As lineItemType() = New lineItemType(2 - 1) {}
                lineItems(0) = New lineItemType() With {.itemId = "1", .name = "item1", .quantity = 1, .unitPrice = amount}


                ' authCaptureTransaction authorizes and captures the funds in one call, so a
                ' success here means the card has been charged.
                Dim transactionRequest As transactionRequestType = New transactionRequestType() With {
            .transactionType = transactionTypeEnum.authCaptureTransaction.ToString(),
            .amount = amount,
            .payment = paymentCard,
            .billTo = billingData,
            .lineItems = lineItems
            }
                Dim createRequest As createTransactionRequest = New createTransactionRequest() With {.transactionRequest = transactionRequest, .merchantAuthentication = merchantAuthentication}
                Dim controller As createTransactionController = New createTransactionController(createRequest)
                controller.Execute(runEnvironment)

                ' GetApiResponse returns Nothing when the call produced no parsable response. That
                ' case is handled in the final Else using GetResults.
                Dim apiResponse As createTransactionResponse = controller.GetApiResponse()
                If (Not IsNothing(apiResponse)) Then
                    ' Success needs both an Ok result code and transaction messages. An Ok result
                    ' without messages is treated as a declined transaction, and only its first
                    ' error is reported.
                    If (apiResponse.messages.resultCode = messageTypeEnum.Ok) Then
                        If (Not IsNothing(apiResponse.transactionResponse.messages)) Then
                            f.LogEvent(userKey, "Authorize.net", checkKey, "Successfully created transaction With Transaction ID: " & apiResponse.transactionResponse.transId)
                            f.LogEvent(userKey, "Authorize.net", checkKey, "Response Code: " & apiResponse.transactionResponse.responseCode)
                            f.LogEvent(userKey, "Authorize.net", checkKey, "Message Code: " & apiResponse.transactionResponse.messages(0).code)
                            f.LogEvent(userKey, "Authorize.net", checkKey, "Description: " & apiResponse.transactionResponse.messages(0).description)
                            Dim successMessage As String = "Success, Transaction Code : " + apiResponse.transactionResponse.transId
                            f.LogEvent(userKey, "Authorize.net", checkKey, successMessage)
                            f.LogEvent(userKey, "Receipt", checkKey, "Success, Auth Code : " + apiResponse.transactionResponse.authCode)
                            Dim authCode As String
                            authCode = apiResponse.transactionResponse.authCode
                            ' Unlike the ChargeMgr path, the client's AuthCode field receives the
                            ' transaction id. The processor's auth code goes into referenceNumber
                            ' instead.
                            response("data")("AuthCode") = apiResponse.transactionResponse.transId
                            ' Card last four plus auth code. A card ending 4242 with auth code
                            ' ABC123 gives "4242-ABC123".
                            response("data")("referenceNumber") = Right(CardNumber, 4) & "-" & authCode
                            ' The checks store the processor's auth code, not the transaction id.
                            updateAuthCodeAndEmailMultiple(amount, checkKeys, ccdata, invoiceCCInvoiceList, invoiceCCCheckList, authCode)
                        Else
                            f.LogEvent(userKey, "Authorize.net", checkKey, "Failed Transaction.")
                            If (Not IsNothing(apiResponse.transactionResponse.errors)) Then
                                f.LogEvent(userKey, "Authorize.net", checkKey, "Error Code: " & apiResponse.transactionResponse.errors(0).errorCode)
                                f.LogEvent(userKey, "Authorize.net", checkKey, "Error message: " & apiResponse.transactionResponse.errors(0).errorText)
                                appendError(apiResponse.transactionResponse.errors(0).errorText, "row", "")
                                ErrorAdd("Error Code: " & apiResponse.transactionResponse.errors(0).errorCode)
                            End If
                        End If
                    Else
                        f.LogEvent(userKey, "Authorize.net", checkKey, "Failed Transaction.")
                        ' With a non-Ok result, every transaction error is logged and added. If
                        ' there are no transaction errors, only the first top-level message is
                        ' used.
                        If ((Not IsNothing(apiResponse.transactionResponse)) AndAlso (Not IsNothing(apiResponse.transactionResponse.errors))) Then
                            For i = 0 To apiResponse.transactionResponse.errors.Length - 1
                                f.LogEvent(userKey, "Authorize.net", checkKey, "Error Code: " & apiResponse.transactionResponse.errors(i).errorCode)
                                f.LogEvent(userKey, "Authorize.net", checkKey, "Error message: " & apiResponse.transactionResponse.errors(i).errorText)
                                appendError(apiResponse.transactionResponse.errors(i).errorText, "row", "")
                                ErrorAdd("Error Code: " & apiResponse.transactionResponse.errors(i).errorCode)
                            Next
                        Else
                            ' These two log calls also pass the text as the event's detail
                            ' argument, which the transaction-error branch above does not.
                            f.LogEvent(userKey, "Authorize.net", checkKey, "Error Code: " & apiResponse.messages.message(0).code, Nothing, "Error Code: " & apiResponse.messages.message(0).code)
                            f.LogEvent(userKey, "Authorize.net", checkKey, "Error message: " & apiResponse.messages.message(0).text, Nothing, "Error message: " & apiResponse.messages.message(0).text)
                            appendError(apiResponse.messages.message(0).text, "row", "")
                            ErrorAdd("Error Code: " & apiResponse.messages.message(0).code)
                        End If
                    End If
                Else
                    If (Not IsNothing(controller.GetResults())) Then
                        Dim resMsg As String = String.Empty
                        Dim res As List(Of String) = controller.GetResults()
                        ' The SDK's result strings are joined with no separator into one error
                        ' entry.
                        For Each e In res
                            resMsg &= e.ToString()
                        Next
                        f.LogEvent(userKey, "Authorize.net", checkKey, "Error Code: " + resMsg)
                        ErrorAdd("Error Code: " + resMsg)
                    End If
                End If

                ' Both paths return setResponse, so errors do not change the return value. They
                ' only travel inside the response.
                If ErrorCount > 0 Then
                    Return setResponse()
                End If


                Return setResponse()
            Catch ex As Exception
                ' Exceptions are logged with their stack trace under the reference-number key,
                ' then surfaced as a row error. Any earlier database updates are left in place.
                f.LogEvent(userKey, "DORLEMEX-Private", referenceLogKey(referenceNumber), "processACH:" & ex.Message & ",st:" & ex.StackTrace)
                appendError(ex.Message, "row", "")
                Return setResponse()
            End Try
        End Function

        ''' <summary>
        ''' Turns a reference number into the numeric key used for log events. "12345" gives 12345,
        ''' while "INV-7" or an over-long number gives 0.
        ''' </summary>
        Private Function referenceLogKey(ByVal referenceNumber As String) As Long
            Dim key As Long
            If Long.TryParse(referenceNumber, key) Then Return key
            Return 0
        End Function

    End Class
End Namespace
