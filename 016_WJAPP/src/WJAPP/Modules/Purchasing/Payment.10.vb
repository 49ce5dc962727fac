' Holds part of the Payment handler: numeric codes for payment methods and positive-pay record
' kinds, getting and caching a vCard service token, resending ACH authorization emails, saving
' payment edits through updateEDI, and the two IValidation hooks used during import.
' getVCardAuthToken calls getBaseURL, which loads the printCheck session package and sets the TLS
' protocols before choosing a test or production endpoint. ResendAuthEmail and updateEDI both
' begin with initRequest and end with setResponse, and they rely on the shared request state
' (parms, data, companyKey, userKey) between those calls. For imports, prepImport resolves keys
' and normalizes fields for a master or detail row. validateData then enforces the required fields
' for that scope.
Imports System.Web
Imports System.IO
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.DBSession
Imports GALTEVIO.Framework.Functions
Imports GALTEVIO.Framework.Converters
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Purchasing
    Partial Public Class Payment
        Inherits GALTEVIO.Framework.RemoteObjectHandler
        Implements GALTEVIO.Framework.IValidation

        ''' <summary>
        ''' The explicit values 1 to 9 fix each method's integer code, so reordering or inserting
        ''' members does not renumber the existing ones.
        ''' </summary>
        Public Enum PaymentType
            Checking = 1
            ACH = 2
            Wire = 3
            BACS = 4
            PAIN = 5
            ABA = 6
            VCard = 7
            FastPay = 8
            Coupa = 9
        End Enum

        ''' <summary>
        ''' Record kinds for a positive-pay file, numbered 1 to 3 with DETAIL first.
        ''' </summary>
        Public Enum PosPay_RecordType
            DETAIL = 1
            HEADER = 2
            FOOTER = 3
        End Enum

        'Get VCard Authtokent from PlaformServices
        Private Function getVCardAuthToken() As String
            ' msCachedToken lives on the instance, so once it is non-empty every later call
            ' returns it without reading preferences or calling the service.
            If msCachedToken.Length > 0 Then Return msCachedToken

            ' The stored VCardToken value is tried next; only when it is empty does the code log
            ' in with the stored user name and password.
            msCachedToken = f.GetPreference(companyKey, "VCardToken")
            If msCachedToken.Length = 0 Then 'Getting new token
                Dim userName As String = f.GetPreference(companyKey, "VCardUserName")
                Dim pass As String = f.GetPreference(companyKey, "VCardPassword")
                ' If either credential is empty, an error is appended and the still-empty token is
                ' returned, so callers must treat an empty result as failure.
                If userName.Length = 0 Or pass.Length = 0 Then
                    appendError("Unable to authenticate. Missing vCard authentication parameters")
                    Return msCachedToken
                End If
                ' The endpoint is the base URL from getBaseURL plus "tokens"; calling getBaseURL
                ' also sets the process TLS protocols before the POST is sent.
                Dim url As String = getBaseURL() & "tokens"
                Dim accept As String = "application/json"
                Try
                    Dim tokenRequest As ASObject = New ASObject()
                    tokenRequest.Add("username", userName)
                    tokenRequest.Add("password", u.Decrypt(pass, True, True))
                    ' The credentials go out as a JSON body in a POST; the reply is parsed as JSON
                    ' and its "token" field is read next.
                    Dim tokenJson As String = HTTPService.Send(url, jsonSer.SerializeASObject(tokenRequest, timeFormat), HTTPService.HTTPMethod.HTTP_POST, accept)
                    Dim index As ASObject = jsonSer.DeserializeObject(tokenJson)

                    ' The new token becomes the cache and is written to tPreference.VCardToken for
                    ' this company, so a later instance can use the stored value instead of
                    ' logging in again.
                    msCachedToken = index.Item("token")
                    Dim update As String = "UPDATE tPreference SET VCardToken = @token WHERE CompanyKey = @companyKey"
                    d.RemoveParameters()
                    d.AddParameter("@token", msCachedToken)
                    d.AddParameter("@companyKey", companyKey)
                    d.ExecNonQuery(CommandType.Text, update, True)
                Catch ex As Exception
                    ' Failures are classified by substrings of the exception message, and any
                    ' message that does not match gets a generic error. When the request or
                    ' parsing failed, msCachedToken is still empty and the empty string is
                    ' returned.
                    If ex.Message.Contains("Bad credentials") Then
                        appendError("Invalid Username and/or Password")
                    ElseIf ex.Message.Contains("User credentials have expired") Then
                        appendError("Unable to login. User VCard credentials have expired")
                    ElseIf ex.Message.Contains("Error Message: User is disabled") Then
                        appendError("Unable to login. Error Message: VCard User is disabled")
                    Else
                        appendError("Unable to login with VCard credentials. Unknown Error. Contact Support")
                    End If
                End Try
            End If
            Return msCachedToken
        End Function

        Public Function getBaseURL() As String
            ' Loads the printCheck package into data so the csiTestSite flag can be read; a flag
            ' of 1 selects the demo partner endpoint and any other value selects production.
            packageSetup(data, msSession, msRights, msPrefs, "printCheck")
            ' ServicePointManager.SecurityProtocol is process-wide, so this setting applies to
            ' every later outbound connection, not only the vCard calls.
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls Or Net.SecurityProtocolType.Tls12
            If (u.OverrideBlank(data("init")("session")("printCheck")("csiTestSite"), 0)) = 1 Then
                Return "https://partners.gvcdemo.com/v2/"
            End If
            Return "https://www.globalvcard.com/v2/"
        End Function


        Public Function ResendAuthEmail(ByVal request As ASObject) As ASObject
            ' If initRequest fails, the response it prepared is returned at once and nothing below
            ' runs.
            If Not initRequest(request) Then Return response

            Dim userDBS As New DBSession
            userDBS.Load("user", userKey, False)

            Dim checkKey As Long = u.OverrideBlank(parms.Item("checkKey"), 0)
            Dim checkNumberString As String = u.OverrideBlank(parms.Item("payment")("CheckNumber"), "")
            Dim vendorKey = u.OverrideBlank(parms.Item("payment")("VendorID"), "")
            Dim email As ASObject = CType(parms.Item("email"), ASObject)
            Dim emailTo As String = u.OverrideBlank(email("To"), "")
            Dim emailSubject As String = u.OverrideBlank(email("Subject"))
            Dim emailFrom As String = ""
            ' Adds resend = True to the incoming parameters before any other work.
            request("parameters").add("resend", True)
            Dim payment As ASObject = CType(parms("payment"), ASObject)
            Dim glCompanyKey As Long = CType(payment("GLCompanyKey"), Long)
            Dim vendorKey2 = u.OverrideBlank(parms.Item("VendorKey"), 0)

            d.RemoveParameters()
            ' Re-reads the payment by key, scoped to the caller's company; a payment key from
            ' another company yields no row and an access-denied response.
            Dim sql As String = "SELECT VendorKey, GLCompanyKey " _
                & "from tPayment (nolock) " _
                & "WHERE PaymentKey = " & u.SQLKey(payment("PaymentKey")) _
                & " AND CompanyKey = " & companyKey

            Dim dRow As DataRow = d.ExecuteDataRow(CommandType.Text, sql)
            If dRow Is Nothing Then Return setResponseAccessDenied()


            If dRow IsNot Nothing Then 'The payment key is valid, so this is an edit of an existing record
                ' Database values replace the client-sent VendorKey and GLCompanyKey. The sender
                ' address comes from the GL company's Email when a company is set; otherwise
                ' emailFrom stays blank and the user's SystemEmail is used when sending.
                vendorKey2 = u.OverrideNull(dRow.Item("VendorKey"), 0)
                glCompanyKey = u.OverrideNull(dRow.Item("GLCompanyKey"), 0)
                If glCompanyKey > 0 Then
                    emailFrom = u.OverrideNull(d.ExecScalar(CommandType.Text, "SELECT Email from tGLCompany WHERE GLCompanyKey = " & glCompanyKey & " AND CompanyKey = " & companyKey))
                End If

            End If
            ' The match is ordinal and case-sensitive, so "ACH1023" is resent while "ach1023" or
            ' "1023" is not; those payments reach setResponse with no email sent.
            If payment("CheckNumber").ToString.StartsWith("ACH", StringComparison.Ordinal) Then ' Only resend if the check number indicates an auth form

                Dim util As New GALTEVIO.Framework.EmailV2(companyKey, userKey)
                Dim EmailUtilData As New ASObject

                EmailUtilData("paymentKey") = payment("PaymentKey")

                'ACH WJMAIL Process
                d.RemoveParameters()
                d.AddParameter("@companyKey", companyKey)
                d.AddParameter("@paymentKey", payment("PaymentKey"))
                ' Looks up the existing send-log row for this payment so that sendMail receives
                ' its key along with the resend.
                Dim emailSendLogKey As Long = d.ExecScalar(CommandType.Text, "SELECT EmailSendLogKey from tEmailSendLog WHERE EntityKey = @paymentKey and CompanyKey = @companyKey")
                With util
                    ' The email is addressed, sent and logged only when processEmailPage builds
                    ' the ACH authorization page; otherwise nothing is sent, but the method still
                    ' ends with setResponse.
                    If .processEmailPage(GALTEVIO.Framework.EmailV2.EmailType.ACHAuthForm, CType(payment("PaymentKey"), Long), EmailUtilData, False, Nothing) Then
                        .addTo(u.OverrideNull(emailTo))
                        .subject = u.OverrideNull(emailSubject)
                        .from = u.OverrideBlank(emailFrom, userDBS.SystemEmail)
                        .sendMail(, "tPayment", payment("PaymentKey").ToString, , emailSendLogKey, True)

                        ' Records an event on the payment that names the recipient address.
                        f.LogEvent(userKey, "Payment", CType(payment("PaymentKey"), Long), "Email", 0, "Payment email was resent to " & emailTo)
                    End If
                End With
            End If
            Return setResponse()
        End Function
        Public Function updateEDI(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            Dim success As Boolean = False

            ' Builds a new RemoteObjectRequest that carries the caller's authentication and
            ' parameters, so addPaymentData and updatePaymentData receive a request of the usual
            ' shape.
            Dim remoteData As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            remoteData("authentication") = request("authentication")
            remoteData("parameters") = request("parameters")
            'parms is populated under initRequest

            Dim lines As ASObject = CType(request("parameters")("lines"), ASObject)
            Dim invoiceInsertLines As New ArrayList
            Dim expenseInsertLines As New ArrayList
            Dim invoiceUpdateLines As New ArrayList
            Dim expenseUpdateLines As New ArrayList
            Dim deletedInvoiceLines As New ArrayList
            Dim deletedExpenseLines As New ArrayList


            Dim header As ASObject = CType(request("parameters")("header"), ASObject)
            Dim paymentData As New ASObject, voucherData As New ASObject, expenseData As New ASObject

            ' Each line list is split by VoucherKey: a positive key puts the line in an invoice
            ' list, and a missing or zero key puts it in an expense list. For example, a line with
            ' VoucherKey 57 counts as an invoice line, and a line without one counts as an expense
            ' line.
            If lines IsNot Nothing Then
                'Items to be deleted go to the deleteLines arraylist
                'Inserted items needs to be segregated as well !!
                For Each line As ASObject In lines("deletedItems")
                    If u.OverrideBlank(line("VoucherKey"), CType(0, Long)) > 0 Then
                        deletedInvoiceLines.Add(line)
                    Else
                        deletedExpenseLines.Add(line)
                    End If
                Next
                For Each line As ASObject In lines("insertedItems")
                    If u.OverrideBlank(line("VoucherKey"), CType(0, Long)) > 0 Then
                        invoiceInsertLines.Add(line)
                    Else
                        expenseInsertLines.Add(line)
                    End If
                Next
                For Each line As ASObject In lines("updatedItems")
                    If u.OverrideBlank(line("VoucherKey"), CType(0, Long)) > 0 Then
                        invoiceUpdateLines.Add(line)
                    Else
                        expenseUpdateLines.Add(line)
                    End If
                Next
                ' Inserted lines are attached as the "invoices" and "expenses" parameters of the
                ' forwarded request.
                remoteData.addParam("invoices", invoiceInsertLines.ToArray)
                remoteData.addParam("expenses", expenseInsertLines.ToArray)
            End If

            Dim result As ASObject
            ' A positive PaymentKey updates the existing payment; otherwise a new payment is added
            ' and its key is copied into data so the client receives it.
            If u.OverrideBlank(remoteData("parameters")("payment")("PaymentKey"), CType(0, Long)) > 0 Then
                result = updatePaymentData(remoteData)
            Else
                result = addPaymentData(remoteData)
                Dim paymentKey = result("PaymentKey")
                data.Add("PaymentKey", paymentKey)
            End If

            Return setResponse()
        End Function

        ''' <summary>
        ''' Called for each import row. A master row resolves its company, vendor, currency and
        ''' accounts and copies the company and vendor keys onto its detail rows. A detail row
        ''' resolves its own office, account and voucher. Returns False as soon as any row error has
        ''' been recorded.
        ''' </summary>
        Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
            Dim fn As New Functions
            Dim glCompanyKey As Long = 0
            Dim glCompanyKey2 As Long = 0
            Dim v As Validation = validation
            Dim restrictedObjects As Boolean = u.convertBoolean(v.rights.Pref("RestrictToGLCompany"), False)
            Dim vendorKey As Long = 0
            Dim currencyID As String = ""
            Dim tempLong As Long

            If v.fieldScope = GALTEVIO.Framework.Validation.ValidationFieldScope.Master Then
                'Get the glCompanyKey
                If restrictedObjects Then
                    ' With RestrictToGLCompany on, the GL company is validated together with the
                    ' importing user's key.
                    glCompanyKey = fn.ValidGLCompanyRestrict(v.companyKey, v.getFieldValue("GLCompanyKey"), v.userKey)
                Else
                    glCompanyKey = fn.ValidGLCompany(v.companyKey, v.getFieldValue("GLCompanyKey"))
                End If
                v.setEntityKey("GLCompanyKey", glCompanyKey)

                'Get the vendorKey
                If restrictedObjects And glCompanyKey > 0 Then
                    vendorKey = fn.ValidVendorRestrict(v.companyKey, v.getFieldValue("VendorKey"), 0, -1, glCompanyKey, v.userKey)
                Else
                    vendorKey = fn.ValidVendor(v.companyKey, v.getFieldValue("VendorKey"))
                End If
                v.setEntityKey("VendorKey", vendorKey)
                ' VendorKey is copied to every detail row because the detail branch matches
                ' vouchers by that vendor.
                v.setValueOnEveryDetailRow("VendorKey", vendorKey)
                If u.convertBoolean(v.rights.Pref("MultiCurrency"), False) Then
                    currencyID = UCase(v.getFieldValue("CurrencyID"))

                    'Validate the currencies - Payables accounts must be set
                    If currencyID.Length > 0 Then
                        tempLong = fn.validCurrency(v.companyKey, currencyID)
                        ' A non-negative result leaves CurrencyID and ExchangeRate as supplied.
                        ' The home currency is stored as a blank CurrencyID with a rate of 1.
                        Select Case tempLong
                            Case -1 'Invalid currency
                                v.addRowError("Invalid currency")
                            Case -2 'Home currency
                                v.setFieldValue("CurrencyID", "")
                                v.setFieldValue("ExchangeRate", 1)

                            Case -3 'Bank account needs to be set for the specified currency
                                v.addRowError("You must have a bank account for this currency")
                        End Select
                    Else
                        v.setFieldValue("ExchangeRate", 1)
                    End If
                End If
                ' A missing rate defaults to 1, and any rate of zero or below is forced to 1; for
                ' example, -0.5 becomes 1.
                If v.getFieldValue("ExchangeRate", CType(1, Double)) <= 0 Then v.setFieldValue("ExchangeRate", 1)

                v.validLength("CheckNumber", 50)
                v.validNumber("PaymentAmount")
                v.validDate("PaymentDate")
                v.validDate("PostingDate")
                v.setEntityKey("CashAccountKey", fn.ValidGLAccount(v.companyKey, v.getFieldValue("CashAccountKey"), GLAccountType.OptCashBank, , , v.userkey, glCompanyKey))
                v.setEntityKey("ClassKey", fn.ValidClassID(v.companyKey, v.getFieldValue("ClassKey")))
                v.validLength("PayToName", 300)
                v.validLength("PayToAddress1", 300)
                v.validLength("PayToAddress2", 300)
                v.validLength("PayToAddress3", 300)
                v.validLength("PayToAddress4", 300)
                v.validLength("PayToAddress5", 300)
                v.validBoolean("OpeningTransaction", False)
                v.validLength("Memo", 500)
                v.validBoolean("Posted", False)
                ' A row imported as Posted is flagged PostOnSave.
                If v.getFieldValue("Posted") Then
                    v.setFieldValue("PostOnSave", True)
                End If
                v.setEntityKey("UnappliedPaymentAccountKey", fn.ValidGLAccount(v.companyKey, v.getFieldValue("UnappliedPaymentAccountKey"), GLAccountType.OptCashBank, , , v.userkey, glCompanyKey))

                'Need to set glCompanyKey on every detail row in case of glCompanyKey conflict in file
                v.setValueOnEveryDetailRow("GLCompanyKey", glCompanyKey)
            Else
                'Set the target fields
                glCompanyKey = v.getFieldValue("GLCompanyKey", CType(0, Long))
                ' A detail row may target another GL company. If the target equals the master's
                ' company, it is set to -1, so only a different company overrides glCompanyKey for
                ' office and account checks. For example, master 12 with target 12 gives -1 and
                ' accounts use 12, while target 15 gives 15.
                glCompanyKey2 = fn.ValidGLCompany(v.companyKey, v.getFieldValue("TargetGLCompanyKey"))
                If glCompanyKey2 = glCompanyKey Then glCompanyKey2 = -1
                If glCompanyKey2 > 0 Then
                    glCompanyKey = glCompanyKey2
                End If
                v.setEntityKey("TargetGLCompanyKey", glCompanyKey2)

                If restrictedObjects And glCompanyKey > 0 Then
                    v.setEntityKey("OfficeKey", fn.ValidOfficeRestrict(v.companyKey, v.getFieldValue("OfficeKey"), -1, glCompanyKey, , "transactions"))
                Else
                    v.setEntityKey("OfficeKey", fn.ValidOffice(v.companyKey, v.getFieldValue("OfficeKey")))
                End If

                v.setEntityKey("GLAccountKey", fn.ValidGLAccount(v.companyKey, v.getFieldValue("GLAccountKey"), GLAccountType.OptCashBank, , , v.userkey, glCompanyKey))

                v.validLength("VoucherKey2", 100)
                v.validNumber("VoucherKey")
                ' The voucher is first matched by the numeric VoucherKey for the row's vendor. A
                ' negative result retries with the VoucherKey2 text, and VoucherKey2 is passed as
                ' the extra argument when the key is set.
                Dim voucherKey As Long = fn.ValidVoucher(v.companyKey, v.getFieldValue("VendorKey", CType(0, Long)), v.getFieldValue("VoucherKey", CType(0, Long)))
                If voucherKey < 0 Then
                    voucherKey = fn.ValidVoucher(v.companyKey, v.getFieldValue("VendorKey", CType(0, Long)), v.getFieldValue("VoucherKey2"))
                    v.setEntityKey("VoucherKey", voucherKey, , "VoucherKey2")
                Else
                    v.setEntityKey("VoucherKey", voucherKey)
                End If
                v.validLength("Description", 500)
                v.validNumber("Quantity")
                v.validNumber("UnitAmount")
                v.validNumber("DiscAmount")
                v.validNumber("Amount")
                v.setEntityKey("DepartmentKey", fn.ValidDepartment(v.companyKey, v.getFieldValue("DepartmentKey")))
                v.validNumber("Exclude1099")
                v.setEntityKey("SalesTaxKey", fn.ValidSalesTax(v.companyKey, v.getFieldValue("SalesTaxKey")))
                v.setEntityKey("ClassKey", fn.ValidClassID(v.companyKey, v.getFieldValue("ClassKey")))
            End If

            ' Any row error added in either branch makes the row fail.
            Return Not v.rowErrorsExist
        End Function
        ''' <summary>
        ''' Master rows always need vendor, amount and both dates, and detail rows always need
        ''' Amount. The Require* preferences add class, GL company, office or department on top of
        ''' those.
        ''' </summary>
        Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
            Dim v As Validation = validation
            If v.fieldScope = GALTEVIO.Framework.Validation.ValidationFieldScope.Master Then
                v.required("VendorKey")
                v.required("PaymentAmount")
                v.required("PaymentDate")
                v.required("PostingDate")
                If u.convertBoolean(v.rights.Pref("RequireClasses"), False) Then
                    v.required("ClassKey")
                End If
                If u.convertBoolean(v.rights.Pref("RequireGLCompany"), False) Then
                    v.required("GLCompanyKey")
                End If
            Else
                v.required("Amount")
                If u.convertBoolean(v.rights.Pref("RequireOffice"), False) Then
                    v.required("OfficeKey")
                End If

                If u.convertBoolean(v.rights.Pref("RequireDepartment"), False) Then
                    v.required("DepartmentKey")
                End If
                If u.convertBoolean(v.rights.Pref("RequireClasses"), False) Then
                    v.required("ClassKey")
                End If
            End If
            Return Not v.rowErrorsExist
        End Function
    End Class
End Namespace
