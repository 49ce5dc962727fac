' Charges a client's bank account by ACH through the Authorize.Net API and sends "payment
' received" emails, as routines of the client invoice handler. ChargeACH reads gateway credentials
' from the company preferences and builds a single auth-and-capture request from the company row
' and contact details. It reports the outcome through the shared response("data") fields AuthCode
' and status, through appendError entries keyed by invoice, and through LogEvent entries keyed by
' the check. The two email routines look up the contact's address and send a templated receipt
' only when the template page processes.
#Region "Imports"
Imports System.Data.SqlClient
Imports System.Web
Imports GALTEVIO.Framework
Imports wvTransaction
Imports wvUtilities
Imports com.TheSilentGroup.Fluorine
Imports wvLocalization
Imports wvDocument
Imports wvContact
Imports wvData
Imports AuthorizeNet.Api.Contracts.V1
Imports AuthorizeNet.Api.Controllers
Imports AuthorizeNet.Api.Controllers.Bases
Imports AuthorizeNet
Imports nsoftware.InEBank
#End Region
Namespace WJAPP.Modules.Billing
Partial Public Class ClientInvoice : Inherits RemoteObjectHandler : Implements IValidation

#Region "Routines"

    ''' <summary>
    ''' Returns True only when the gateway approves the charge. Every other path ends in False,
    ''' either by an explicit Return or by reaching the end of the function: a declined or erroring
    ''' response, a null response with no results, or an exception. invoiceKeys is a comma-separated
    ''' list, and each entry gets its own row error on failure.
    ''' </summary>
    Private Function ChargeACH(ByVal checkKey As Long, ByVal company As DataRow, ByVal openAmount As Double, ByVal firstName As String, ByVal lastName As String, ByVal email As String, Optional ByVal invoiceKeys As String = "") As Boolean

        Dim cm As New ChargeMgr
        With New Functions
            ' The ACH login ID and transaction key come from the preference row of the current
            ' companyKey, not from the company row that is passed in.
            Dim prefRow As DataRow = .GetPreferenceRow(companyKey)

            Dim gwLoginID As String = prefRow("ACHLoginID")
            Dim gwPassword As String = prefRow("ACHTransactionKey")

            Try
                .LogEvent(userKey, "ACH Receipt", checkKey, "calling cm.ChargeACH")

                ' The environment and the merchant login go with this request alone, not through
                ' ApiOperationBase's shared settings. Only this exact transaction key value selects
                ' the sandbox; any other key charges in production.
                Dim runEnvironment As AuthorizeNet.Environment
                If (gwPassword = "YOUR_SANDBOX_TRANSACTION_KEY") Then
                    runEnvironment = AuthorizeNet.Environment.SANDBOX
                Else
                    runEnvironment = AuthorizeNet.Environment.PRODUCTION
                End If

                Dim merchantAuthentication As New merchantAuthenticationType
                merchantAuthentication.name = gwLoginID
                merchantAuthentication.Item = gwPassword
                merchantAuthentication.ItemElementName = ItemChoiceType.transactionKey

                Dim bankAccountType As bankAccountTypeEnum
                ' OverrideBlank turns a blank account type into "Checking" in the first test, so
                ' blank values are charged as checking. Any text other than the three names also
                ' falls to checking.
                If u.OverrideBlank(company("ACHAccountType"), "Checking") = "Checking" Then
                    bankAccountType = bankAccountTypeEnum.checking
                ElseIf u.OverrideBlank(company("ACHAccountType"), "Business Checking") = "Business Checking" Then
                    bankAccountType = bankAccountTypeEnum.businessChecking
                ElseIf u.OverrideBlank(company("ACHAccountType"), "Savings") = "Savings" Then
                    bankAccountType = bankAccountTypeEnum.savings
                Else
                    bankAccountType = bankAccountTypeEnum.checking
                End If

                ' Account name on ACH payment cannot be over 22 characters!
                Dim accountName As String = CType(company("ACHNameOnAccount"), String)
                ' For example, a 30-character name on the account is cut to its first 22
                ' characters before it is sent.
                If accountName.Length > 22 Then accountName = accountName.Substring(0, 22)


                Dim bankAccount As New bankAccountType
                bankAccount.accountType = bankAccountType
                bankAccount.nameOnAccount = accountName
                bankAccount.routingNumber = CType(company("ACHRoutingNumber"), String)
                bankAccount.accountNumber = CType(company("ACHAccountNumber"), String) 'Send value from db without any formating.

                ' WEB is the default eCheck type. Only business checking switches to CCD, so
                ' savings and personal checking both go out as WEB.
                bankAccount.echeckType = echeckTypeEnum.WEB
                If bankAccount.accountType = bankAccountTypeEnum.businessChecking Then
                    bankAccount.echeckType = echeckTypeEnum.CCD
                End If

                Dim billingPayment As New paymentType
                billingPayment.Item = bankAccount

                ' Company name on ACH payment cannot be over 22 characters!
                Dim companyName As String = CType(company("CompanyName"), String)
                ' The same 22-character cut as the account name is applied here, before
                ' OverrideBlank runs.
                If companyName.Length > 22 Then companyName = companyName.Substring(0, 22)

                Dim billTo As New customerAddressExType
                billTo.phoneNumber = u.OverrideBlank(company("Phone"))
                billTo.firstName = u.OverrideBlank(firstName)
                billTo.lastName = u.OverrideBlank(lastName)
                billTo.company = u.OverrideBlank(companyName)
                billTo.address = u.OverrideBlank(company("Address1"))
                billTo.city = u.OverrideBlank(company("City"))
                billTo.state = u.OverrideBlank(company("State"))
                billTo.zip = u.OverrideBlank(company("PostalCode"))
                billTo.email = u.OverrideBlank(email)
                ' Missing address parts are sent through OverrideBlank. Only country has an
                ' explicit fallback, "US".
                billTo.country = u.OverrideBlank(company("Country"), "US")

                Dim transactionRequest As New transactionRequestType
                ' authCaptureTransaction authorizes and captures in one call. The full openAmount
                ' is debited in USD with no separate capture step.
                transactionRequest.transactionType = transactionTypeEnum.authCaptureTransaction.ToString
                transactionRequest.payment = billingPayment
                transactionRequest.amount = openAmount
                transactionRequest.billTo = billTo
                transactionRequest.currencyCode = "USD"

                Dim request As New createTransactionRequest
                request.transactionRequest = transactionRequest
                request.merchantAuthentication = merchantAuthentication

                ' instantiate the controller that will call the service
                Dim controller As New createTransactionController(request)
                ' Execute sends the request to the environment picked from the transaction key
                ' above.
                controller.Execute(runEnvironment)

                Dim apiResponse As createTransactionResponse = controller.GetApiResponse()

                If Not IsNothing(apiResponse) Then
                    If apiResponse.messages.resultCode = messageTypeEnum.Ok Then

                        ' An Ok result code with transaction messages counts as approval. The
                        ' transaction ID is stored both as AuthCode and inside the status text
                        ' that the caller reads.
                        If Not IsNothing(apiResponse.transactionResponse.messages) Then
                            .LogEvent(userKey, "ACH Receipt", checkKey, "Success, Transaction Code : " & apiResponse.transactionResponse.transId)
                            response("data")("AuthCode") = apiResponse.transactionResponse.transId
                            response("data")("status") = "Authorization Code: " & apiResponse.transactionResponse.transId & " Transaction Approved."
                            Return True
                        End If
                        ' Reaching this line means the result code was Ok but no transaction
                        ' messages came back. If errors are also absent, neither branch returns
                        ' and the function ends with False.
                        .LogEvent(userKey, "ACH Receipt", checkKey, "Failed Transaction.")
                        If Not IsNothing(apiResponse.transactionResponse.errors) Then
                            'There is some issue with the transaction
                            Dim checkKeys() = invoiceKeys.ToString.Split(",")
                            For i = 0 To checkKeys.Length - 1
                                appendError(apiResponse.transactionResponse.errors(0).errorText, "row", checkKeys(i).ToString(), "")
                                response("data")("status") = apiResponse.transactionResponse.errors(0).errorText
                            Next
                            Return False
                        End If
                    Else
                        .LogEvent(userKey, "ACH Receipt", checkKey, "Failed Transaction.")
                        ' On a non-Ok result, transaction-level error text is preferred when
                        ' present. Otherwise the first top-level message text is used.
                        If Not IsNothing(apiResponse.transactionResponse) AndAlso Not IsNothing(apiResponse.transactionResponse.errors) Then
                            Dim checkKeys() = invoiceKeys.ToString.Split(",")
                            For i = 0 To checkKeys.Length - 1
                                appendError(apiResponse.transactionResponse.errors(0).errorText, "row", checkKeys(i).ToString(), "")
                                response("data")("status") = apiResponse.transactionResponse.errors(0).errorText
                            Next
                            Return False
                        Else
                            Dim checkKeys() = invoiceKeys.ToString.Split(",")
                            For i = 0 To checkKeys.Length - 1
                                appendError(apiResponse.messages.message(0).text, "row", checkKeys(i).ToString(), "")
                                response("data")("status") = apiResponse.messages.message(0).text
                            Next
                            Return False
                        End If
                    End If
                Else
                    ' A null API response with no controller results leaves the Try block without
                    ' setting status or errors, and the function returns False.
                    If IsNothing(controller.GetResults) Then Exit Try
                    Dim errorString As String = String.Empty
                    ' All controller result strings are joined with no separator into one error
                    ' text, which is logged and attached to each invoice key.
                    For Each err As String In controller.GetResults
                        errorString += err.ToString()
                    Next
                    .LogEvent(userKey, "ACH Receipt", checkKey, "Error Code: " & errorString)
                    Dim checkKeys() = invoiceKeys.ToString.Split(",")
                    For i = 0 To checkKeys.Length - 1
                        appendError(errorString, "row", checkKeys(i).ToString(), "")
                        response("data")("status") = errorString
                    Next
                    Return False
                End If

            Catch ex As Exception
                ' An exception records a single row error with no invoice key and logs the message
                ' and stack trace. The function then returns False.
                appendError(ex.Message, "row")

                .LogEvent(userKey, "ACH Receipt", checkKey, "chargeACH:" & ex.Message & ",st:" & ex.StackTrace)
            End Try
        End With
        cm = Nothing
    End Function

    ''' <summary>
    ''' Sends the ACH receipt email to the contact's address, passing invoiceList, a company name
    ''' and emailMessage into the template context. Nothing is sent when the contact has no email or
    ''' the template page returns zero or less.
    ''' </summary>
    Private Sub emailCheckAuth(ByVal checkKey As Long, ByVal customerContactKey As Long, Optional ByVal invoiceList As String = "", Optional ByVal glCompanyKey As String = "", Optional ByVal emailMessage As String = "", Optional ByVal fromAddress As String = "")
        Dim email As String = ""
        Dim userRow As DataRow = f.GetUserRow(customerContactKey)
        If Not IsNothing(userRow) Then
            email = u.OverrideNull(userRow("Email"), "")
        End If
        Dim context As New ASObject
        context("invoiceList") = invoiceList
        ' The GL company name is used when glCompanyKey resolves to one; a blank result falls back
        ' to the current company's name.
        context("glCompanyName") = u.OverrideBlank(f.GetGLCompanyName(glCompanyKey), f.GetCompanyName(companyKey))
        context("emailMessage") = emailMessage

        Dim emailv2 As New EmailV2(companyKey, customerContactKey)

        If email <> "" Then
            With emailv2
                If .processEmailPage(EmailV2.EmailType.ACHRcptAuth, checkKey, context) > 0 Then
                    .subject = .localizeSubject("|36806|Your payment has been received|", EmailV2.EmailType.ACHRcptAuth)
                    .addTo(u.OverrideNull(email))
                    ' An explicit fromAddress wins; when it is blank, the SystemEmail preference
                    ' is the sender.
                    .from = u.OverrideBlank(fromAddress, getPreference("SystemEmail"))
                    ' The literal "tCheck" and the check key as text are handed to sendMail along
                    ' with the message.
                    .sendMail(, "tCheck", checkKey.ToString)
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Sends the newer ACH receipt template for a check to the contact looked up by
    ''' customerContactKey. The sender is always the SystemEmail preference.
    ''' </summary>
    Private Sub emailACHAuth(ByVal checkKey As Long, ByVal customerContactKey As Long, Optional ByVal invoiceList As String = "")
        Dim email As String = ""
        Dim userRow As DataRow = f.GetUserRow(customerContactKey)
        If Not IsNothing(userRow) Then
            email = u.OverrideNull(userRow("Email"), "")
        End If
        Dim context As New ASObject
        context("invoiceList") = invoiceList

        Dim emailv2 As New EmailV2(companyKey, customerContactKey)

        If userEmail <> "" Then
            With emailv2
                ' The email goes out only when processing the ACHRcptAuthNew page for this check
                ' returns a positive value.
                If .processEmailPage(EmailV2.EmailType.ACHRcptAuthNew, checkKey) > 0 Then
                    .subject = .localizeSubject("|40764|Your payment has been received|", EmailV2.EmailType.ACHRcptAuthNew)
                    .addTo(u.OverrideNull(email))
                    .from = u.OverrideBlank(getPreference("SystemEmail"))
                    .sendMail()
                End If
            End With
        End If
    End Sub

#End Region

End Class
End Namespace
