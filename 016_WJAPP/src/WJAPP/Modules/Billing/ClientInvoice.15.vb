' Settles an invoice's whole open balance with one receipt, optionally charges it by card or ACH,
' and emails the customer. billInvoice reads the invoice's open amount and contact, then opens a
' transaction. Inside it, the receipt is inserted with sptCheckInsert, applied to the invoice with
' sptCheckApplInsert, and charged. After a successful charge, updateReceiptInfoAfterProcessed and
' then updateReceiptWithAuthCode record the result on the receipt. Both helpers read the auth code
' from response("data"), which the charge call fills, so they must run after it. Every database
' step clears the shared DB parameter list first, and the shared bError flag decides between
' commit and rollback.
Imports GALTEVIO.Framework.Components
Imports com.TheSilentGroup.Fluorine
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports GALTEVIO.Email
Imports System.Web
Imports WJAPP.Framework
Imports nsoftware.IPWorksSSL
Imports WJAPP.Framework.CommonObjects
Imports WJAPP.Framework.Utilities
Namespace WJAPP.Modules.Billing
    Partial Public Class ClientInvoice
        Inherits GALTEVIO.Framework.RemoteObjectHandler
        Implements GALTEVIO.Framework.IValidation

        ''' <summary>
        ''' Returns the shared response object; when initRequest rejects the request, it is returned
        ''' unchanged before any database work.
        ''' </summary>
        Public Function billInvoice(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then
                Return response
            End If
            ' ACHCharge chooses the payment path: 1 means ACH, and 0 runs the card branch below.
            Dim lInvoiceKey As Long = parms("InvoiceKey")
            bError = False
            Dim lACHCharge As Long = parms("ACHCharge")
            mlClassKey = parms("ClassKey")
            mdteCheckDate = parms("ReceiptDate")
            Dim sEmailMessage As String = parms("EmailMessage")
            Dim lGLCompanyKey As Long = parms("GLCompanyKey")
            Dim sFromEmail As String = parms("FromEmail")
            Dim sReferenceNumber As String = Nothing
            Try
                ' OpenAmount is the total less amounts received, written off and held as retainer,
                ' with each NULL counted as 0; for example 1000 - 200 - 50 - 0 gives 750.
                Dim sSQLInvoice As String = "Select InvoiceKey, ClientKey, i.GLCompanyKey, i.OfficeKey, ISNULL(InvoiceTotalAmount, 0) - ISNULL(AmountReceived, 0) - ISNULL(WriteoffAmount, 0) - ISNULL(RetainerAmount, 0) As OpenAmount "
                ' The contact is the client's billing email contact when one is set, otherwise the
                ' invoice's primary contact.
                sSQLInvoice += ", ISNULL(c.BillingEmailContact, i.PrimaryContactKey) as CustomerContactKey "
                ' The name and email come from the billing contact only when that user has a
                ' non-blank email; otherwise all three come from the primary contact, so the name
                ' always matches the email's owner.
                sSQLInvoice += " ,case when isnull(u2.Email, '') = '' "
                sSQLInvoice += " then u.FirstName else u2.FirstName end as FirstName "
                sSQLInvoice += " ,case when isnull(u2.Email, '') = '' "
                sSQLInvoice += " then u.LastName else u2.LastName end as LastName "
                sSQLInvoice += " ,case when isnull(u2.Email, '') = '' "
                sSQLInvoice += " then u.Email "
                sSQLInvoice += " else u2.Email "
                sSQLInvoice += " end as Email ,"
                sSQLInvoice += " i.InvoiceStatus "
                sSQLInvoice &= " from tInvoice i (nolock) "
                sSQLInvoice &= " JOIN tCompany c (nolock) on c.CompanyKey = i.ClientKey "
                sSQLInvoice &= " Left outer join tUser u (nolock) on i.PrimaryContactKey = u.UserKey "
                sSQLInvoice &= " Left outer join tUser u2 (nolock) on c.BillingEmailContact = u2.UserKey "
                ' The key is a Long, so only digits are concatenated. If no invoice matches, oData
                ' is Nothing and the first field access throws into the outer Catch.
                sSQLInvoice &= " Where InvoiceKey = " & lInvoiceKey
                Dim oData As DataRow = DB.ExecuteDataRow(CommandType.Text, sSQLInvoice)
                ' DB keeps one parameter list across calls, so it is cleared before every stored
                ' procedure; leftover parameters would otherwise be sent to the next call.
                DB.RemoveParameters()
                'Get the cash account key
                DB.AddParameter("@CompanyKey", companyKey)
                ' The current company's settings row supplies the default cash account for the new
                ' receipt.
                Dim oGlobalSettings As DataRow = DB.ExecuteDataRow("sptCompanyGet")
                Dim sPaymentType As String
                If lACHCharge = 1 Then
                    sPaymentType = "ACH"
                Else
                    sPaymentType = "Credit Card"
                End If
                'Lets find the check Method Key for the payment type
                Dim lCheckMethodKey As Long
                DB.RemoveParameters()
                DB.AddParameter("@CompanyKey", companyKey)
                DB.AddParameter("@CheckMethod", sPaymentType)
                Dim oCheckMethod As DataRow = DB.ExecuteDataRow("sptCheckMethodGetByCheckMethod")
                ' When no check method matches the payment type name, lCheckMethodKey keeps its
                ' default of 0.
                If Not IsNothing(oCheckMethod) Then
                    lCheckMethodKey = OverrideNull(oCheckMethod("CheckMethodKey"), 0)
                End If
                'Now we are going to have to create this thing.
                DB.BeginTransaction()
                DB.RemoveParameters()
                DB.AddParameter("@ClientKey", OverrideNull(oData("ClientKey"), 0))
                ' The receipt amount is the invoice's full open amount, so the receipt settles the
                ' whole remaining balance.
                DB.AddParameter("@CheckAmount", OverrideNull(oData("OpenAmount"), 0.0, 2))
                DB.AddParameter("@CheckDate", DBValue(mdteCheckDate))
                DB.AddParameter("@PostingDate", DBValue(mdteCheckDate))
                DB.AddParameter("@ReferenceNumber", DBNull.Value)
                DB.AddParameter("@Description", DBNull.Value)
                DB.AddParameter("@CashAccountKey", OverrideNull(oGlobalSettings("DefaultCashAccountKey"), 0))
                DB.AddParameter("@ClassKey", DBValue(mlClassKey, 0))
                DB.AddParameter("@PrepayAccountKey", DBNull.Value)
                ' The deposit ID is the receipt date as text in month/day/year form.
                DB.AddParameter("@DepositID", mdteCheckDate.ToString("MM/dd/yyyy"))
                DB.AddParameter("@CheckMethodKey", lCheckMethodKey)
                DB.AddParameter("@GLCompanyKey", DBValue(oData("GLCompanyKey"), 0))
                DB.AddParameter("@CustomerContactKey", OverrideNull(oData("CustomerContactKey"), 0))
                DB.AddIdentity("@oIdentity")
                DB.ExecNonQuery("sptCheckInsert")
                ' The new receipt key comes back through the @oIdentity output; a NULL identity
                ' becomes 0.
                Dim lCheckKey As Long = OverrideNull(DB.GetIdentity("@oIdentity"), 0)
                ' Any of three signs marks the insert as failed: database errors, a negative
                ' return value, or a receipt key that is not positive.
                If DB.ErrorCount = 0 Then
                    If DB.ReturnValue < 0 Then
                        data("status") = "An error has occurred when creating the receipt."
                        bError = True
                    End If
                    If lCheckKey <= 0 Then
                        data("status") = "An error has occurred when creating the receipt."
                        bError = True
                    End If
                Else
                    data("status") = "An error has occurred when creating the receipt."
                    bError = True
                End If
                ' The receipt is applied to this invoice only when the insert succeeded, for the
                ' same open amount, with NoOverApplyCheck set to 1.
                If Not bError Then
                    DB.RemoveParameters()
                    DB.AddParameter("@CompanyKey", companyKey)
                    DB.AddParameter("@CheckKey", lCheckKey)
                    DB.AddParameter("@InvoiceKey", lInvoiceKey)
                    DB.AddParameter("@SalesAccountKey", DBNull.Value)
                    DB.AddParameter("@OfficeKey", DBValue(oData("OfficeKey"), 0))
                    DB.AddParameter("@DepartmentKey", DBNull.Value)
                    DB.AddParameter("@ClassKey", DBValue(mlClassKey, 0))
                    DB.AddParameter("@Description", DBNull.Value)
                    DB.AddParameter("@Amount", OverrideNull(oData("OpenAmount"), 0.0, 2))
                    DB.AddParameter("@Prepay", 0)
                    DB.AddParameter("@NoOverApplyCheck", 1)
                    DB.AddIdentity("@oIdentity")
                    DB.ExecNonQuery("sptCheckApplInsert")
                    If DB.ErrorCount = 0 Then
                        If DB.ReturnValue < 0 Then
                            data("status") = "An error has occurred when creating the receipt."
                            bError = True
                        End If
                        If OverrideNull(DB.GetIdentity("@oIdentity"), 0) <= 0 Then
                            data("status") = "An error has occurred when creating the receipt."
                            bError = True
                        End If
                    Else
                        data("status") = "An error has occurred when creating the receipt."
                        bError = True
                    End If
                End If
                ' Card charging runs only with no earlier error and ACHCharge 0. The
                ' multiCurrCCBill customization chooses between ProcessCharge and the
                ' Authorize.Net path.
                If Not bError And lACHCharge = 0 Then
                    If Not hasCustomization("multiCurrCCBill") Then
                        If Not ProcessCharge(lCheckKey) Then
                            bError = True
                        End If
                        ' The status is overwritten with the invoice status even when
                        ' ProcessCharge failed; bError still forces the rollback further down.
                        data("status") = GetInvoiceStatus(lInvoiceKey)
                    Else
                        ' The invoice row is re-read for its CurrencyID and client. The client's
                        ' own company row then supplies the card holder, address and card fields
                        ' that updateReceiptInfoAfterProcessed stores.
                        Dim oInvoiceData = GetInvoiceRow(lInvoiceKey)
                        DB.RemoveParameters()
                        DB.AddParameter("@CompanyKey", oInvoiceData("ClientKey"))
                        Dim oGlobalSetting = DB.ExecuteDataRow("sptCompanyGet")
                        If Not processAuthorizeDotNetCharge(lCheckKey, oData("OpenAmount"), OverrideNull(oData("FirstName")), OverrideNull(oData("LastName")), OverrideNull(oData("Email")), "") Then
                            bError = True
                        Else
                            ' response("data") holds the processor's reference number and AuthCode
                            ' only after a successful charge, which is why they are read in this
                            ' branch.
                            sReferenceNumber = (response("data")("referenceNumber"))
                            updateReceiptInfoAfterProcessed(oGlobalSetting, sReferenceNumber, lCheckKey, OverrideNull(oData("CustomerContactKey")), response("data")("AuthCode"), OverrideBlank(oInvoiceData("CurrencyID")))
                            updateReceiptWithAuthCode(lCheckKey, response("data")("AuthCode"))
                            data("status") = GetInvoiceStatus(lInvoiceKey)
                        End If
                    End If
                    ' The receipt's stored reference number replaces any processor value. A failed
                    ' cast, such as a NULL column assigned to the String, is swallowed and the
                    ' earlier value is kept.
                    Try
                        Dim sSQLReceiptNumber As String = "Select ReferenceNumber FROM tCheck (nolock) "
                        sSQLReceiptNumber &= " WHERE CheckKey = " & lCheckKey

                        sReferenceNumber = DB.ExecScalar(CommandType.Text, sSQLReceiptNumber)
                    Catch ex As InvalidCastException
                        'Nothing to do some how we dont have the receipt number but we are good 
                    End Try
                    ' The reference number is logged only when one is known, whether it came from
                    ' the processor or from tCheck.
                    If sReferenceNumber IsNot Nothing Then
                        Dim sLogMessage As String = "Credit Card Receipt Reference Number: " & sReferenceNumber
                        LogEvent(userKey, "Charge Credit Cards", lInvoiceKey, "Creating the Credit Card Receipt", 0, sLogMessage)
                    End If
                End If
                ' The ACH branch charges only when the client company's ACHReceipts setting is 1;
                ' otherwise the uncharged receipt is still committed.
                If Not bError And lACHCharge = 1 Then
                    Dim oInvoiceData = GetInvoiceRow(lInvoiceKey)
                    DB.RemoveParameters()
                    DB.AddParameter("@CompanyKey", oInvoiceData("ClientKey"))
                    Dim oGlobalSetting = DB.ExecuteDataRow("sptCompanyGet")
                    If OverrideBlank(oGlobalSetting("ACHReceipts"), 0) = 1 Then 'Are we charging ACH for receipts automatically.
                        Dim sTemp As String
                        ' The stored routing and account numbers are decrypted into the in-memory
                        ' row only, so ChargeACH receives plain values while the table stays
                        ' unchanged.
                        If OverrideBlank(oGlobalSetting("ACHRoutingNumber")).Length > 0 Then
                            sTemp = Decrypt(oGlobalSetting("ACHRoutingNumber"), True, False)
                            oGlobalSetting("ACHRoutingNumber") = sTemp
                        End If
                        If OverrideBlank(oGlobalSetting("ACHAccountNumber")).Length > 0 Then
                            sTemp = Decrypt(oGlobalSetting("ACHAccountNumber"), True, False)
                            oGlobalSetting("ACHAccountNumber") = sTemp
                        End If
                        If Not ChargeACH(lCheckKey, oGlobalSetting, oData("OpenAmount"), OverrideNull(oData("FirstName")), OverrideNull(oData("LastName")), OverrideNull(oData("Email")), "") Then
                            bError = True
                        Else
                            ' The ACH reference is "ACH Receipt " plus the current time as
                            ' yyyyMMddHHmmss. When the company has a positive GLCompanyKey, its
                            ' GLCompanyID is appended with no separator.
                            sReferenceNumber = "ACH Receipt " & DateTime.Now.ToString("yyyyMMddHHmmss")
                            If OverrideBlank(oGlobalSetting("GLCompanyKey"), 0, "") > 0 Then
                                sReferenceNumber += OverrideBlank(oGlobalSetting("GLCompanyID"), String.Empty)
                            End If
                            updateReceiptInfoAfterProcessed(oGlobalSetting, sReferenceNumber, lCheckKey, OverrideNull(oData("CustomerContactKey")), response("data")("AuthCode"), OverrideBlank(oInvoiceData("CurrencyID")))
                            updateReceiptWithAuthCode(lCheckKey, response("data")("AuthCode"))
                        End If
                    End If
                End If
                ' The 707598Error customization forces an exception here, so the Catch rolls back
                ' a fully processed receipt and reports the message.
                If hasCustomization("707598Error") Then
                    Throw New Exception("707598Error")
                End If
                ' Emails are sent only after the commit, so a rolled-back receipt never produces a
                ' customer email.
                If bError Then
                    DB.RollbackTransaction()
                Else
                    DB.CommitTransaction()
                    If lACHCharge = 0 Then

                        ' Card receipts use emailCheckAuth with the caller's message and sender
                        ' address; a contact key of 0 skips the email.
                        If OverrideNull(oData("CustomerContactKey"), 0) <> 0 Then
                            emailCheckAuth(lCheckKey, oData("CustomerContactKey"), "", lGLCompanyKey, sEmailMessage, sFromEmail)
                        End If
                    Else
                        If OverrideNull(oData("CustomerContactKey"), 0) <> 0 Then
                            ' ACH receipts use emailACHAuth. It runs whenever ACHCharge is 1
                            ' without error, even if ACHReceipts skipped the charge.
                            emailACHAuth(lCheckKey, oData("CustomerContactKey"), "")
                        End If
                    End If

                End If
                data("InvoiceKey") = lInvoiceKey
                getList()
            Catch ex As Exception
                DB.RollbackTransaction()
                data("InvoiceKey") = lInvoiceKey
                data("status") = "An unexpected error has occurred when creating the receipt. " & ex.Message
                LogEvent(userKey, "DORLEMEX-Private", lInvoiceKey, "billInvoice", 0, "An unexpected error has occurred when creating the receipt. " & ex.Message & ",st:" & ex.StackTrace)
            End Try
            ' setEndTime runs on both the success and failure paths before the response is
            ' returned.
            setEndTime()
            Return response
        End Function

        ''' <summary>
        ''' Stores the auth code on the receipt. If that call returns a negative value, the method
        ''' returns False and skips logging; otherwise it logs the insert under the receipt's
        ''' reference number and adds an approval status line, then returns True.
        ''' </summary>
        Private Function updateReceiptWithAuthCode(ByVal checkKey As Long, ByVal authCode As String) As Boolean
            DB.RemoveParameters()
            DB.AddParameter("@CheckKey", checkKey)
            DB.AddParameter("@AuthCode", authCode)
            DB.ExecNonQuery("sptCheckUpdateCCAuthCode")
            If DB.ReturnValue < 0 Then
                Return False
            End If
            Dim bOk As Boolean = True
            DB.RemoveParameters()
            ' Unlike billInvoice's query, this one binds the key as @checkKey instead of
            ' concatenating it into the SQL.
            DB.AddParameter("@checkKey", checkKey)
            Dim sSQLReference As String = "Select ReferenceNumber "
            sSQLReference &= "FROM tCheck (nolock) "
            sSQLReference &= "WHERE CheckKey = @checkKey"
            Dim sReferenceNumber As String = DB.ExecScalar(CommandType.Text, sSQLReference)

            LogEvent(userKey, "Receipt", checkKey, ACTION_INSERTED, 0, "Receipt " & sReferenceNumber & " was inserted", sReferenceNumber, companyKey)
            AddCheckStatus(checkKey, "Authorization Code: " & authCode & " Transaction Approved.")
            Return bOk
        End Function

        ''' <summary>
        ''' Writes card and currency details onto a charged receipt, then logs the charged amount.
        ''' The company row must carry the card holder, address and card columns, and the receipt
        ''' must already exist for sptCheckGet to find it.
        ''' </summary>
        Private Function updateReceiptInfoAfterProcessed(ByVal company As DataRow, ByVal referenceNumber As String, ByVal checkKey As Long, customerContactKey As Long, authCode As String, currencyID As String) As Object
            Dim iCCProcessingCashAccountKey As Integer
            Dim sCCProcessingCashAccountCurrency As String = String.Empty
            ' A blank or Nothing currency is treated as "Home", the value passed both to the
            ' processor lookup and to the rate lookup.
            If OverrideBlank(currencyID, "") = "" Then
                currencyID = "Home"
            End If
            DB.RemoveParameters()
            DB.AddParameter("@CheckKey", SqlDbType.Int, 16, checkKey)
            Dim oCheck As DataRow = DB.ExecuteDataRow("sptCheckGet")
            ' The receipt's GL company key scopes both the processor lookup and the exchange rate.
            Dim lGLCompanyKey As Long = oCheck("GLCompanyKey")
            ' Without multiCurrCCBill, the cash account key is 0 and the cash currency stays
            ' empty.
            If Not hasCustomization("multiCurrCCBill") Then
                iCCProcessingCashAccountKey = 0
            Else
                DB.RemoveParameters()
                DB.AddParameter("@CompanyKey", companyKey)
                DB.AddParameter("@CurrencyID", DBValue(currencyID))
                ' A GL company key of 0 or less is sent as NULL rather than as a key.
                If lGLCompanyKey > 0 Then
                    DB.AddParameter("@GLCompanyKey", lGLCompanyKey)
                Else
                    DB.AddParameter("@GLCompanyKey", DBNull.Value)
                End If

                Dim processor As DataRow = DB.ExecuteDataRow("sptCCProcessorGetForCurrency")
                ' This lookup runs outside the Try, so a missing processor row throws back to
                ' billInvoice, whose Catch rolls back the whole receipt.
                iCCProcessingCashAccountKey = processor("CCCashAccountKey")
                sCCProcessingCashAccountCurrency = OverrideBlank(processor("CashAccountCurrency"))

            End If
            Dim oCCRates As New WJAPP.Framework.CommonObjects.CurrencyRates
            ' One rate for the current time is used as both the cash exchange rate and the receipt
            ' exchange rate.
            Dim dCCRate As Double = oCCRates.getRate(companyKey, lGLCompanyKey, currencyID, DateTime.Now, 0)
            Try
                DB.RemoveParameters()
                DB.AddParameter("@CheckKey", SqlDbType.Int, 16, checkKey)
                DB.AddParameter("@CardHolderName", SqlDbType.VarChar, 250, company("CardHolderName"))
                DB.AddParameter("@Address1", SqlDbType.VarChar, 100, company("Address1"))
                DB.AddParameter("@Address2", SqlDbType.VarChar, 100, company("Address2"))
                DB.AddParameter("@Address3", SqlDbType.VarChar, 100, company("Address3"))
                DB.AddParameter("@City", SqlDbType.VarChar, 100, company("City"))
                DB.AddParameter("@State", SqlDbType.VarChar, 50, company("State"))
                DB.AddParameter("@PostalCode", SqlDbType.VarChar, 20, company("PostalCode"))
                DB.AddParameter("@CustomerContactKey", customerContactKey)
                DB.AddParameter("@Comment", SqlDbType.VarChar, 500, "")
                DB.AddParameter("@CCNumber", SqlDbType.VarChar, 200, OverrideBlank(company("CCNumber")))
                DB.AddParameter("@ExpMonth", SqlDbType.VarChar, 2, company("ExpMonth"))
                DB.AddParameter("@ExpYear", SqlDbType.VarChar, 2, company("ExpYear"))
                ' CVV is always written as NULL, and the comment is always empty.
                DB.AddParameter("@CVV", SqlDbType.VarChar, 10, DBNull.Value)
                DB.AddParameter("@AuthCode", SqlDbType.VarChar, 100, authCode)
                DB.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, currencyID)
                DB.AddParameter("@CashAccountKey", SqlDbType.Int, DBValue(iCCProcessingCashAccountKey, 0))
                DB.AddParameter("@CashCurrencyID", SqlDbType.VarChar, 10, sCCProcessingCashAccountCurrency)
                DB.AddParameter("@CashExchangeRate", SqlDbType.Decimal, 16, dCCRate)
                DB.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, dCCRate)
                DB.AddParameter("@ReferenceNumber", SqlDbType.VarChar, 100, referenceNumber)
                DB.ExecNonQuery("sptCheckUpdateCC")
                ' Only a return value of -1 is reported, through appendError with "row"; an
                ' exception in this block is reported the same way, and neither stops the method.
                If DB.ReturnValue < 0 Then
                    If DB.ReturnValue = -1 Then
                        appendError("-1", "row")
                        Exit Try
                    End If
                End If
            Catch ex As Exception
                appendError(ex.Message & " ", "row")
            End Try

            Dim dCheckAmount As Decimal
            ' The amount is formatted with the user's culture, or 1033 when the permission's
            ' culture is blank.
            Dim iCulture As Integer = OverrideBlank(permissions.Culture, 1033)
            dCheckAmount = OverrideBlank(oCheck("CheckAmount"), 0)
            Dim sLogMessage As String = referenceNumber & " charged " & FormatNumber(dCheckAmount, iCulture) & " With Auth Code: " & OverrideBlank(authCode)
            LogEvent(userKey, "Receipt", checkKey, "Processing Credit Card", 0, sLogMessage, referenceNumber)
            ' The result of setResponse is returned after the log entry, whether or not the update
            ' reported an error.
            Return setResponse()
        End Function
    End Class
End Namespace
