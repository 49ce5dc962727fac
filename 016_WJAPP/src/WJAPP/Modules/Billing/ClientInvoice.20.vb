' Charges a stored check's amount to a card through the Authorize.Net API and records the outcome
' on the check and in the response data. The check row supplies the amount and, when it carries a
' card holder or card number, the card and address. Otherwise the client's company row supplies
' them. A processor row chosen by currency and GL company supplies the API credentials. Results
' are logged, written as check statuses and returned as response fields, and True means no errors
' were recorded.
Imports GALTEVIO.Framework
Imports AuthorizeNet
Imports AuthorizeNet.Api.Controllers
Imports AuthorizeNet.Api.Contracts.V1
Imports AuthorizeNet.Api.Controllers.Bases

Namespace WJAPP.Modules.Billing
    Partial Public Class ClientInvoice
        Inherits RemoteObjectHandler
        Implements IValidation

        ''' <summary>
        ''' Returns True only when no errors were recorded after the gateway call. The amount
        ''' charged comes from the check row, not from openAmount, and the invoice keys are used
        ''' only to attach errors to rows.
        ''' </summary>
        Public Function processAuthorizeDotNetCharge(ByRef checkKey As Integer, openAmount As Double, firstName As String, lastName As String, email As String, Optional invoiceKeys As String = "") As Boolean
            Dim billingStreet As String = ""
            Dim streetAddress1 As String = ""
            Dim streetAddress2 As String = ""
            Dim streetAddress3 As String = ""
            Dim city As String = ""
            Dim state As String = ""
            Dim postalCode As String = ""
            Dim cardFullName As String = ""
            Dim comments As String = String.Empty
            ' Only @CheckKey is added before both check lookups, so sptCheckGet and
            ' sptCheckGetDetail are called with the same single parameter.
            d.RemoveParameters()
            d.AddParameter("@CheckKey", checkKey)
            Dim checkRow As DataRow = d.ExecuteDataRow("sptCheckGet")
            Dim checkData As DataSet = d.ExecuteDataset("sptCheckGetDetail")

            Dim invoiceNumber = u.OverrideBlank(Val("ReferenceNumber"), String.Empty)
            Dim currencyID = ""
            ' The currency comes from the first row of the third table of the detail set. With no
            ' rows it stays empty and is later looked up as the home currency.
            If checkData.Tables(2).Rows.Count > 0 Then currencyID = u.OverrideBlank(checkData.Tables(2).Rows(0)("CurrencyID"), "")
            Dim amount As Decimal = CDec(checkRow("CheckAmount"))
            Dim creditCardNumber As String = u.OverrideBlank(checkRow("CCNumber"))
            ' The card values read here are replaced in both branches below, where the card number
            ' is also decrypted.
            Dim expirationMonth As String = checkRow("ExpMonth").ToString
            Dim expirationYear As String = checkRow("ExpYear").ToString
            Dim CVV As String = checkRow("CVV").ToString
            Dim clientKey As Long = CLng(checkRow("ClientKey"))
            Dim companyRow As DataRow
            companyRow = f.GetCompanyRow(clientKey)
            Dim AuthorizationCode As String = String.Empty
            cardFullName = u.OverrideNull(checkRow("CardHolderName"), u.OverrideNull(checkRow("CompanyName")))
            Dim cardHolderName As String = Val("CardHolderName")
            ' The card and address come from the company only when the check has neither a card
            ' holder name nor a card number. If either one is present, every card and address
            ' field comes from the check.
            If u.OverrideNull(checkRow("CardHolderName")).Length = 0 And u.OverrideNull(checkRow("CCNumber")).Length = 0 Then
                d.RemoveParameters()
                companyRow = f.GetCompanyRow(clientKey)
                cardFullName = u.OverrideNull(companyRow("CardHolderName"), u.OverrideNull(companyRow("CompanyName")))
                ' A positive BillingAddressKey selects the DB-prefixed billing address columns.
                ' Zero or null falls back to the D-prefixed columns.
                If u.OverrideNull(companyRow("BillingAddressKey"), 0) > 0 Then
                    streetAddress1 = u.OverrideNull(companyRow("DBAddress1"))
                    streetAddress2 = u.OverrideNull(companyRow("DBAddress2"))
                    streetAddress3 = u.OverrideNull(companyRow("DBAddress3"))
                    city = u.OverrideNull(companyRow("DBCity"))
                    state = u.OverrideNull(companyRow("DBState"))
                    postalCode = u.OverrideNull(companyRow("DBPostalCode"))
                Else
                    streetAddress1 = u.OverrideNull(companyRow("DAddress1"))
                    streetAddress2 = u.OverrideNull(companyRow("DAddress2"))
                    streetAddress3 = u.OverrideNull(companyRow("DAddress3"))
                    city = u.OverrideNull(companyRow("DCity"))
                    state = u.OverrideNull(companyRow("DState"))
                    postalCode = u.OverrideNull(companyRow("DPostalCode"))
                End If
                creditCardNumber = u.Decrypt(u.OverrideNull(companyRow("CCNumber")))
                expirationMonth = u.OverrideNull(companyRow("ExpMonth"))
                expirationYear = u.OverrideNull(companyRow("ExpYear"))
                CVV = u.OverrideNull(companyRow("CVV"))
            Else
                cardFullName = u.OverrideNull(checkRow("CardHolderName"))
                streetAddress1 = u.OverrideNull(checkRow("Address1"))
                streetAddress2 = u.OverrideNull(checkRow("Address2"))
                streetAddress3 = u.OverrideNull(checkRow("Address3"))
                city = u.OverrideNull(checkRow("City"))
                state = u.OverrideNull(checkRow("State"))
                postalCode = u.OverrideNull(checkRow("PostalCode"))
                ' Only the check branch reads a comment, and the value is never sent to the
                ' gateway.
                comments = u.OverrideNull(checkRow("Comment"))
                creditCardNumber = u.Decrypt(u.OverrideNull(checkRow("CCNumber")))
                expirationMonth = u.OverrideNull(checkRow("ExpMonth"))
                expirationYear = u.OverrideNull(checkRow("ExpYear"))
                CVV = u.OverrideNull(checkRow("CVV"))
            End If
            ' The parameters are reset so the processor lookup sees only the company, GL company
            ' and currency values.
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@GLCompanyKey", u.DBValue(checkRow("GLCompanyKey")))
            ' USD, or a currency the blank override turns into USD, is looked up as "Home". Any
            ' other code, such as CAD, is passed as is.
            If u.OverrideBlank(currencyID, "USD") <> "USD" Then
                d.AddParameter("@CurrencyID", currencyID)
            Else
                d.AddParameter("@CurrencyID", "Home")
            End If
            Dim processorRow = d.ExecuteDataRow("sptCCProcessorGetForCurrency")
            ' With no matching processor the method stops before any gateway call, so no charge is
            ' attempted and the status explains why.
            If processorRow Is Nothing Then
                f.LogEvent(userKey, "Auth.net CC Charge", checkKey, "No processor found for this currency")
                response.Item("data").Item("status") = "No processor found for this currency/gl company"
                Return False
            End If
            Dim APILoginId As String = processorRow("APILoginID")
            Dim APITransactionKey As String = processorRow("APITransactionKey")
            Try
                f.LogEvent(userKey, "DORLEMEX-Private", invoiceNumber, "calling cm.ProcessCharge")
                Dim runEnvironment As AuthorizeNet.Environment
                ' Either of two fixed transaction key values routes the request to the sandbox
                ' environment. Any other key charges in production.
                If APITransactionKey = "SANDBOX_TRANSACTION_KEY_1" Or APITransactionKey = "SANDBOX_TRANSACTION_KEY_2" Then
                    runEnvironment = AuthorizeNet.Environment.SANDBOX
                Else
                    runEnvironment = AuthorizeNet.Environment.PRODUCTION
                End If

                ' The transaction key travels as the choice item, and ItemElementName tells the
                ' API which kind of credential it is.
                Dim merchantAuthentication As merchantAuthenticationType = New merchantAuthenticationType()
                With merchantAuthentication
                    .name = APILoginId
                    .ItemElementName = ItemChoiceType.transactionKey
                    .Item = APITransactionKey
                End With
                ' The expiration is built as "20" plus the stored year, a dash and the stored
                ' month. The stored year must therefore be two digits, and the month is sent
                ' without padding.
                Dim creditCard As New creditCardType With {.cardNumber = creditCardNumber, .expirationDate = "20" & expirationYear & "-" & expirationMonth, .cardCode = CVV}
                ' The billing name and email come from the parameters, while city, state and
                ' postal code come from whichever source was chosen above.
                Dim billingAddress As New customerAddressType With {.firstName = firstName, .lastName = lastName, .address = billingStreet, .city = city, .state = state, .zip = postalCode, .email = email}
                Dim paymentType As New paymentType With {.Item = creditCard}
                Dim lineItems = New lineItemType(1) {}
                ' The single line item carries the whole check amount at quantity one, matching
                ' the transaction amount.
                lineItems(0) = New lineItemType() With {.itemId = "1", .name = "item1", .quantity = Decimal.One, .unitPrice = amount}

                Dim transactionRequest = New transactionRequestType()

                With transactionRequest
                    ' An auth-capture transaction authorises and captures the funds in one
                    ' request.
                    .transactionType = transactionTypeEnum.authCaptureTransaction.ToString()
                    .amount = amount
                    .payment = paymentType
                    .billTo = billingAddress
                    .lineItems = lineItems
                End With
                Dim request = New createTransactionRequest With {.transactionRequest = transactionRequest, .merchantAuthentication = merchantAuthentication}
                Dim controller = New createTransactionController(request)
                controller.Execute(runEnvironment)
                Dim apiResponse = controller.GetApiResponse()
                ' A null API response means the call produced no parsed reply, so the controller's
                ' result list is checked instead.
                If (Not IsNothing(apiResponse)) Then
                    If (apiResponse.messages.resultCode = messageTypeEnum.Ok) Then
                        ' An Ok result with transaction messages is treated as approved. An Ok
                        ' result without them goes to the failure branch.
                        If (Not IsNothing(apiResponse.transactionResponse.messages)) Then
                            f.LogEvent(userKey, "DORLEMEX-Private", checkKey, "Successfully created transaction with Transaction ID: " & apiResponse.transactionResponse.transId)
                            f.LogEvent(userKey, "DORLEMEX-Private", checkKey, "Response Code: " & apiResponse.transactionResponse.responseCode)
                            f.LogEvent(userKey, "DORLEMEX-Private", checkKey, "Message Code: " & apiResponse.transactionResponse.messages(0).code)
                            f.LogEvent(userKey, "DORLEMEX-Private", checkKey, "Description: " & apiResponse.transactionResponse.messages(0).description)
                            f.LogEvent(userKey, "DORLEMEX-Private", checkKey, "Success, Transaction Code : " & apiResponse.transactionResponse.transId)
                            f.LogEvent(userKey, "DORLEMEX-Private", checkKey, "Success, Auth Code : " & apiResponse.transactionResponse.authCode)
                            AuthorizationCode = apiResponse.transactionResponse.authCode
                            ' The check status records the authorization code, while the status
                            ' field in the response shows the transaction ID instead.
                            Me.AddCheckStatus(checkKey, "Authorization Code: " & AuthorizationCode & " Transaction Approved.")
                            response.Item("data").Item("AuthCode") = AuthorizationCode
                            response.Item("data").Item("status") = "Authorization Code: " & apiResponse.transactionResponse.transId & " Transaction Approved."
                            ' The reference number joins the last four card digits and the
                            ' authorization code, so a card ending 1234 with code ABC123 gives
                            ' "1234-ABC123".
                            response.Item("data").Item("referenceNumber") = Right(creditCardNumber, 4) & "-" & AuthorizationCode
                            response.Item("data").Item("currencyID") = currencyID
                        Else
                            f.LogEvent(userKey, "DORLEMEX-Private", checkKey, "Failed Transaction.")
                            ' Only the first transaction error is reported in this branch.
                            If (Not IsNothing(apiResponse.transactionResponse.errors)) Then
                                f.LogEvent(userKey, "DORLEMEX-Private", checkKey, "Error Code: " & apiResponse.transactionResponse.errors(0).errorCode)
                                f.LogEvent(userKey, "DORLEMEX-Private", checkKey, "Error message: " & apiResponse.transactionResponse.errors(0).errorText)
                                u.ErrorAdd("Error Code: " & apiResponse.transactionResponse.errors(0).errorCode)
                                ' Invoice keys are split on commas so each row receives the error.
                                ' "12,15" yields two rows, and an empty string yields one empty
                                ' key.
                                Dim ids() As String = invoiceKeys.ToString().Split(CChar(","))
                                For i As Integer = 0 To ids.Length - 1
                                    appendError(apiResponse.transactionResponse.errors(0).errorText, "row", ids(i).ToString())
                                    response.Item("data").Item("status") = apiResponse.transactionResponse.errors(0).errorText
                                Next
                                Me.AddCheckStatus(checkKey, "Error message: " & apiResponse.transactionResponse.errors(0).errorText)
                            End If
                        End If
                    Else
                        f.LogEvent(userKey, "DORLEMEX-Private", checkKey, "Failed Transaction.")
                        ' When the result is not Ok, every transaction error is logged and added
                        ' if there are any. Otherwise only the first top-level API message is
                        ' used.
                        If (Not IsNothing(apiResponse.transactionResponse) AndAlso Not IsNothing(apiResponse.transactionResponse.errors)) Then
                            For i As Integer = 0 To apiResponse.transactionResponse.errors.Length - 1
                                f.LogEvent(userKey, "DORLEMEX-Private", checkKey, "Error Code: " & apiResponse.transactionResponse.errors(i).errorCode)
                                f.LogEvent(userKey, "DORLEMEX-Private", checkKey, "Error message: " & apiResponse.transactionResponse.errors(i).errorText)
                                u.ErrorAdd("Error Code: " & apiResponse.transactionResponse.errors(i).errorCode)
                                Me.AddCheckStatus(checkKey, "Error message: " & apiResponse.transactionResponse.errors(i).errorText)
                            Next
                        Else
                            f.LogEvent(userKey, "DORLEMEX-Private", checkKey, "Error Code: " & apiResponse.messages.message(0).code, 0, "Error Code: " & apiResponse.messages.message(0).code)
                            f.LogEvent(userKey, "DORLEMEX-Private", checkKey, "Error message: " & apiResponse.messages.message(0).text, 0, "Error message: " & apiResponse.messages.message(0).text)
                            u.ErrorAdd("Error Code: " & apiResponse.messages.message(0).code)
                            Me.AddCheckStatus(checkKey, "Error message: " & apiResponse.messages.message(0).text)
                        End If
                    End If
                ElseIf (Not IsNothing(controller.GetResults())) Then
                    ' With no API response, the controller's result entries are joined without
                    ' separators into one error string.
                    Dim strError = String.Empty
                    Dim errorcodeid = controller.GetResults()
                    For Each item In errorcodeid
                        strError += item.ToString()
                    Next
                    f.LogEvent(userKey, "DORLEMEX-Private", checkKey, "Error Code: " & strError)
                    u.ErrorAdd("Error Code: " & strError)
                    ' As in the Ok-failure branch, each comma-separated invoice key gets the same
                    ' error, and the status is overwritten with that text on each pass.
                    Dim ids() As String = invoiceKeys.ToString().Split(CChar(","))
                    For i As Integer = 0 To ids.Length - 1
                        appendError(strError, "row", ids(i).ToString())
                        response.Item("data").Item("status") = strError
                    Next
                End If
                ' Success is judged by the recorded error count rather than by the branch taken
                ' above.
                If (u.ErrorCount > 0) Then
                    Return False
                End If
                Return True
            Catch ex As Exception
                ' Any exception inside the gateway call is logged with its stack trace and
                ' reported as a failed charge.
                f.LogEvent(userKey, "DORLEMEX-Private", checkKey, "processACH:" & ex.Message & ",st:" & ex.StackTrace)
                Return False
            End Try
        End Function
    End Class
End Namespace
