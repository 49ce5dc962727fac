' Handles credit-card payment of vendor vouchers for remote ASObject requests. emailToVendor reads
' the voucher, its vendor and its AP GL account. Depending on the requested delivery option, it
' gets card data from a vPayment charge, from a VCard (through processVCard and
' getVCardAuthToken), or from the account's manual card, stores it with sptVoucherUpdateCCData,
' and then emails the vendor. markSentAndViewed stamps sent and viewed dates on a list of
' vouchers, and getCCCharges returns a vendor's card-charge listing. UpdateEDI builds a voucher
' from an EDI header and lines, recalculates it, and then approves it or submits it for approval.
' Each public method starts with initRequest, and if that fails the method returns the response
' unchanged.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Purchasing
Partial Public Class CreditCard : Inherits RemoteObjectHandler : Implements IValidation
    ''' <summary>
    ''' Needs the purch_usecreditcard right. Every configuration problem found below is reported
    ''' through appendError followed by an early setResponse, so no card is issued and no email is
    ''' sent after such a failure.
    ''' </summary>
    Public Function emailToVendor(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then Return response
        If Not hasRight("purch_usecreditcard") Then Return setResponseAccessDenied()

        Try

            ' The delivery option picks the branch of the Select below. CC_PULL returns right
            ' after the voucher lookup, and CC_NONE skips card handling but still sends the email.
            Dim iCCDeliveryMethod As DeliveryOption = CInt(u.OverrideBlank(parms("CCDeliveryOption"), 0, ""))
            Dim lVoucherKey As Long = u.OverrideBlank(parms("VoucherKey"), 0, "")
            Dim lVendorKey As Long = u.OverrideBlank(parms("VendorKey"), 0, "")
            Dim sUserName As String = u.OverrideBlank(parms("UserID"), permissions.user("UserID"))
            Dim sEmailCCToAddress As String = ""
            Dim sVoucherID As String = ""
            Dim dblAmount As Double
            Dim sVendorName As String = ""
            Dim sCardPoolID As String = ""
            Dim sSenderID As String = ""
            Dim bAlreadyHasCCData As Boolean = False
            Dim sVCardUserID As String = ""
            Dim sVCardPW As String = ""
            Dim sVCardAuthToken As String = ""
            Dim sCCNumber = ""
            ' Nothing assigned to a Short gives 0, so a missing manual expiry stays 0.
            Dim sCCExpMonth As Short = Nothing
            Dim sCCExpYear As Short = Nothing
            Dim sCCV = ""
            ' The CompanyKey filter means a voucher belonging to another company returns no row,
            ' which the next check treats as access denied.
            Dim sql As String = "SELECT bf.EmailCCToAddress, v.VoucherID, v.InvoiceNumber, bf.CompanyName, ISNULL(v.VoucherTotal, 0) AS Total, " & _
                  "gl.CardPoolID, gl.SenderID, v.CCNumber, v.DateSentToVendor,     " & _
                  "gl.ManualCCNumber, ManualCCExpMonth, ManualCCExpYear, ManualCCV, gl.VCardUserID, gl.VCardPW, gl.VCardAuthToken " & _
                  "FROM tVoucher v (nolock) " & _
                  "INNER JOIN tCompany bf (nolock) ON v.BoughtFromKey = bf.CompanyKey " & _
                  "INNER JOIN tGLAccount gl (nolock) on v.APAccountKey = gl.GLAccountKey " & _
                  "WHERE v.VoucherKey = " & lVoucherKey & " AND v.CompanyKey = @CompanyKey"
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            Dim row As DataRow = d.ExecuteDataRow(CommandType.Text, sql)
            If row Is Nothing Then Return setResponseAccessDenied()
            If Not row Is Nothing Then

                sEmailCCToAddress = u.OverrideNull(row("EmailCCToAddress"))
                sVoucherID = u.OverrideNull(row("VoucherID"))
                sVendorName = u.OverrideNull(row("CompanyName"))
                dblAmount = u.OverrideNull(row("Total"), 0.0, 2)
                sCardPoolID = u.OverrideNull(row("CardPoolID"))
                sSenderID = u.OverrideNull(row("SenderID"))
                ' Card data counts as already issued only when the voucher has a stored card
                ' number and also a DateSentToVendor date. In that case the vPayment and VCard
                ' branches reuse the existing card instead of issuing a new one.
                bAlreadyHasCCData = u.OverrideNull(row("CCNumber")).Length > 0 And IsDate(row("DateSentToVendor"))

                sVCardUserID = u.OverrideNull(row("VCardUserID"))
                sVCardPW = u.OverrideNull(row("VCardPW"))
                sVCardAuthToken = u.OverrideNull(row("VCardAuthToken"))

                sCCNumber = u.OverrideNull(row("ManualCCNumber"))
                sCCExpMonth = u.OverrideNull(row("ManualCCExpMonth"), 0)
                sCCExpYear = u.OverrideNull(row("ManualCCExpYear"), 0)
                sCCV = u.OverrideNull(row("ManualCCV"))

            End If

            ' Stays 0 unless the address comes from the vendor's primary contact; it is handed to
            ' the email template as vendorUserKey.
            Dim lVendorCareOfUserKey As Long = 0
            If iCCDeliveryMethod = DeliveryOption.CC_PULL Then 'we are using the financial institution profile with the card pool id etc, so no need to process a card - it will be charged on delivery of voucher
                Return setResponse()
            End If
            ' When the vendor has no EmailCCToAddress, falls back to the email of the primary
            ' contact of the company given by the VendorKey parameter, not the voucher's
            ' BoughtFromKey.
            If sEmailCCToAddress.Length = 0 Then
                d.RemoveParameters()
                row = d.ExecuteDataRow(CommandType.Text, "SELECT u.Email, u.UserKey FROM tUser u (nolock) INNER JOIN tCompany c (nolock) ON c.PrimaryContact = u.UserKey where c.CompanyKey = " & lVendorKey.ToString())
                If Not row Is Nothing Then
                    sEmailCCToAddress = u.OverrideNull(row("Email"))
                    lVendorCareOfUserKey = u.OverrideNull(row("UserKey"), 0)
                End If
            End If
            ' This check runs before the Select, so a vendor with no reachable address never gets
            ' a card charged or issued.
            If sEmailCCToAddress.Length = 0 Then
                appendError("No email address has been specified to receive payment emails, and this vendor does not have a primary contact email address")
                Return setResponse()
            End If

            Select Case iCCDeliveryMethod

                Case DeliveryOption.CC_V_PAYMENT

                    ' The card pool ID and the sender ID are stored encrypted and are decrypted
                    ' only when they are passed to processVPayment.
                    If sCardPoolID.Length = 0 Then
                        appendError("Card Pool ID has not been set up. Contact vpayment@support.example")
                        Return setResponse()
                    End If
                    If sSenderID.Length = 0 Then
                        appendError("Sender ID has not been set up. Contact vpayment@support.example")
                        Return setResponse()
                    End If

                    If Not bAlreadyHasCCData Then
                        'use v Payment to process a CC Charge and get card data back
                        Dim vr As GALTEVIO.Framework.vPaymentResponse = processVPayment(u.Decrypt(sCardPoolID, True), u.Decrypt(sSenderID, True), lVoucherKey, sVoucherID, dblAmount, sUserName, sVendorName)
                        With vr
                            ' On a vPayment error the method returns before any card data is
                            ' stored or any email is sent.
                            If .hasError Then
                                appendError(.errorMessage)
                                Return setResponse()
                            End If
                            'update tVoucherCCData
                            d.RemoveParameters()
                            d.AddParameter("@VoucherKey", lVoucherKey)

                            ' The card number and CCV returned by the service are stored through
                            ' u.Encrypt. The manual branch instead stores the account's values
                            ' exactly as they were read.
                            d.AddParameter("@CCNumber", u.Encrypt(.accountNumber, True))
                            d.AddParameter("@CCExpMonth", .expMonth)
                            d.AddParameter("@CCExpYear", .expYear)
                            d.AddParameter("@CCV", u.Encrypt(.CCV, True))
                            ' Only the vPayment branch records a pre-authorisation expiry date.
                            d.AddParameter("@PreAuthCCExpDate", u.DBDateValue(.preAuthExpDate, False))
                            d.ExecNonQuery("sptVoucherUpdateCCData")
                        End With
                    End If

                Case DeliveryOption.CC_V_CARD

                    'if no global auth token then try to get one
                    If sVCardAuthToken.Length = 0 Then
                        ' The user ID and password are required only when no auth token is saved,
                        ' because processVCard needs them only to fetch a new token.
                        If sVCardUserID.Length = 0 Then
                            appendError("Global VCard User ID has not been set up. Contact vpayment@support.example")
                            Return setResponse()
                        End If
                        If sVCardPW.Length = 0 Then
                            appendError("Global VCard Password has not been set up. Contact vpayment@support.example")
                            Return setResponse()
                        End If
                    End If

                    If Not bAlreadyHasCCData Then
                        ' The saved token may be empty after decryption. processVCard then fetches
                        ' one, and it retries once if the token is rejected.
                        Dim vr As GALTEVIO.Framework.vPaymentResponse = processVCard(u.Decrypt(sVCardAuthToken, True), lVoucherKey, u.Decrypt(sVCardUserID, True), u.Decrypt(sVCardPW, True), dblAmount, sVendorName)
                        ' processVCard returns Nothing when no token could be obtained or when
                        ' both attempts ended in an auth error.
                        If vr Is Nothing Then
                            appendError("Error processing VCard")
                            Return setResponse()
                        End If
                        With vr
                            If .hasError Then
                                appendError(.errorMessage)
                                Return setResponse()
                            End If
                            'update tVoucherCCData
                            d.RemoveParameters()
                            d.AddParameter("@VoucherKey", lVoucherKey)
                            d.AddParameter("@CCNumber", u.Encrypt(.accountNumber, True))
                            d.AddParameter("@CCExpMonth", .expMonth)
                            d.AddParameter("@CCExpYear", .expYear)
                            d.AddParameter("@CCV", u.Encrypt(.CCV, True))
                            ' Only the VCard branch stores the card's ID, and it is stored
                            ' encrypted.
                            d.AddParameter("@VCardID", u.Encrypt(.id, True))
                            d.ExecNonQuery("sptVoucherUpdateCCData")
                        End With

                        'post voucherCC to InEbank
                        d.RemoveParameters()
                        d.AddParameter("@VoucherKey", lVoucherKey)
                        ' Reloads the voucher header with sptVoucherGet and posts it through a
                        ' fresh CreditCard instance, passing both the voucher key and the header.
                        Dim header As ASObject = getASObjectFromDataRow(d.ExecuteDataRow("sptVoucherGet"))
                        If Not header Is Nothing Then
                            Dim req As New RemoteObjectRequest(companyKey, userKey)
                            req.clearParams()
                            req.addParam("VoucherKey", lVoucherKey)
                            req.addParam("header", header)
                            Dim cc As New CreditCard
                            Dim resp As ASObject = cc.post(req) 'successful connection response must be returned HERE
                            If responseErrorsExist(resp) Then
                                Dim sError As String = getResponseErrorMessage(resp)
                                Select Case sError
                                    ' An "already been posted" error is ignored. Any other posting
                                    ' error is appended, but the method does not return, so the
                                    ' email below is still sent.
                                    Case "This invoice has already been posted"
                                    Case Else
                                        appendError("Error posting credit card charge: " & getResponseErrorMessage(resp))
                                End Select

                            End If

                        End If
                    End If

                Case DeliveryOption.CC_MANUAL

                    ' The manual branch needs a card number on the GL account. It copies the
                    ' account's number, expiry and CCV onto the voucher exactly as read.
                    If sCCNumber.Length = 0 Then
                        appendError("No credit card number has been set up for this account")
                        Return setResponse()
                    End If
                    d.RemoveParameters()
                    d.AddParameter("@VoucherKey", lVoucherKey)
                    d.AddParameter("@CCNumber", sCCNumber)
                    d.AddParameter("@CCExpMonth", sCCExpMonth)
                    d.AddParameter("@CCExpYear", sCCExpYear)
                    d.AddParameter("@CCV", sCCV)


                    d.ExecNonQuery("sptVoucherUpdateCCData")

                Case DeliveryOption.CC_NONE
                    'do nothing
            End Select


            ' The mail is sent only when processEmailPage builds the template page for this
            ' voucher and returns a positive value. The subject uses the company name, and the
            ' sender is the current user's email.
            Dim email As New EmailV2(companyKey, userKey)
            With email
                Dim e As New ASObject
                e("vendorUserKey") = lVendorCareOfUserKey
                If .processEmailPage(EmailV2.EmailType.Template, lVoucherKey, e) > 0 Then
                    .addTo(u.OverrideNull(sEmailCCToAddress))
                    .subject = f.GetCompanyName(companyKey) & " is sending you a payment"
                    .from = userEmail
                    .sendMail("", "tVoucher", lVoucherKey)

                    d.RemoveParameters()
                    ' Stamping DateSentToVendor after each send, together with a stored card
                    ' number, makes later calls treat the card as already issued.
                    d.ExecNonQuery(CommandType.Text, "UPDATE tVoucher SET DateSentToVendor = GETDATE() WHERE VoucherKey = " & lVoucherKey.ToString(), True)

                End If
            End With

        Catch ex As Exception
            ' Any exception, including database or payment failures, is replaced by this single
            ' message. Card data stored before the failure is not rolled back here.
            appendError("Error sending email to Vendor")

        End Try

        Return setResponse()
    End Function
    ''' <summary>
    ''' Makes up to two attempts. Each attempt fetches a token if it has none, then posts a
    ''' VirtualCard request with the total and the current user's first and last name. For example,
    ''' if the saved token has expired, the first post fails with a message containing "auth". The
    ''' token is then cleared, and the second attempt fetches and saves a new token before posting
    ''' again.
    ''' </summary>
    Private Function processVCard(authToken As String, voucherKey As Long, vCardUserID As String, vCardPW As String, total As Double, vendorName As String) As GALTEVIO.Framework.vPaymentResponse
        Dim f As New GALTEVIO.Framework.Functions
        Dim localHost As Boolean = u.OverrideBlank(u.GetAppSetting("vPaymentLocalHost"), False, "")

        Dim i As Int16 = 0
        Dim vr As GALTEVIO.Framework.vPaymentResponse = Nothing
        ' The loop stops after a result that is not Nothing, or after two passes. A pass where no
        ' token could be fetched leaves vr as Nothing and still counts.
        Do While i < 2 And vr Is Nothing
            If authToken.Length = 0 Then
                authToken = getVCardAuthToken(vCardUserID, vCardPW, userKey, localHost, voucherKey)
            End If
            If authToken.Length > 0 Then
                Dim firstName As String = ""
                Dim lastName As String = ""
                Dim dr As DataRow = f.GetUserRow(userKey)
                If Not dr Is Nothing Then
                    firstName = u.OverrideNull(dr("FirstName"))
                    lastName = u.OverrideNull(dr("LastName"))
                End If


                Dim t As New Hashtable
                With t
                    .Add("Total", total)

                    .Add("FirstName", firstName)
                    .Add("LastName", lastName)

                End With


                vr = f.vPaymentPost(GALTEVIO.Framework.Functions.vPaymentMethod.VirtualCard, authToken, t, userKey, localHost)
                If vr.hasError Then
                    ' The match ignores case. Errors that do not mention "auth" stay in vr, which
                    ' ends the loop so the caller can report errorMessage.
                    If vr.errorMessage.ToLower().IndexOf("auth") >= 0 Then
                        authToken = ""
                        vr = Nothing
                    End If
                End If
            End If
            i = i + 1
        Loop

        Return vr
    End Function
    ''' <summary>
    ''' A non-empty token is saved encrypted on the GL account used as this voucher's AP account, so
    ''' later calls read it back as VCardAuthToken. An empty token is returned without being saved.
    ''' </summary>
    Private Function getVCardAuthToken(userID As String, pw As String, userKey As Long, localHost As Boolean, voucherKey As Long) As String
        Dim f As New GALTEVIO.Framework.Functions
        Dim authToken As String = f.vPaymentGetAuthToken(userID, pw, userKey, localHost)
        If authToken.Length > 0 Then
            d.RemoveParameters()
            d.AddParameter("@VCardAuthToken", u.Encrypt(authToken, True))
            d.ExecNonQuery(CommandType.Text, "UPDATE tGLAccount SET VCardAuthToken = @VCardAuthToken FROM tGLAccount INNER JOIN tVoucher ON tGLAccount.GLAccountKey = tVoucher.APAccountKey WHERE tVoucher.VoucherKey = " & voucherKey.ToString(), True)
        End If

        Return authToken
    End Function
    ''' <summary>
    ''' Packs the voucher key, reference ID, total, user ID and vendor name into the request table.
    ''' It then posts with the vPayment method, the card pool ID and sender ID, and the
    ''' vPaymentLocalHost app setting.
    ''' </summary>
    Private Function processVPayment(cardPoolID As String, senderID As String, voucherKey As Long, referenceID As String, total As Double, userID As String, vendorName As String) As GALTEVIO.Framework.vPaymentResponse

        Dim t As New Hashtable
        With t
            .Add("VoucherKey", voucherKey)
            .Add("ReferenceID", referenceID)
            .Add("Total", total)
            .Add("UserID", userID)
            .Add("VendorName", vendorName)

        End With

        Dim f As New GALTEVIO.Framework.Functions

        Return f.vPaymentPost(GALTEVIO.Framework.Functions.vPaymentMethod.vPayment, cardPoolID, senderID, t, userKey, u.OverrideBlank(u.GetAppSetting("vPaymentLocalHost"), False, ""))


    End Function

    ''' <summary>
    ''' Needs the purch_usecreditcard right. Each date is set only where it is still null, so
    ''' existing sent or viewed dates are kept, and only vouchers of the caller's company are
    ''' affected.
    ''' </summary>
    Public Function markSentAndViewed(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        If Not hasRight("purch_usecreditcard") Then Return setResponseAccessDenied()

        Dim voucherKeys As New List(Of String)

        Dim VoucherKeysParam As String = u.OverrideBlank(parms("VoucherKeys"), "").ToString()
        For Each key As String In VoucherKeysParam.Split(","c)
            Dim intKey As Integer
            ' Only positive integers are kept, and they are rebuilt from the parsed value. For
            ' example, "12, abc,-3,7" gives the IN list "12,7".
            If (Integer.TryParse(key.Trim, intKey) AndAlso intKey > 0) Then voucherKeys.Add(intKey.ToString())
        Next

        ' If no key is usable, returns the response as it is, without calling setResponse and
        ' without updating anything.
        If voucherKeys.Count = 0 Then Return response

        Dim whereVoucherKeys As String = String.Join(",", voucherKeys)
        Dim sql As String = ""
        ' Both updates stamp today's date from u.getSQLDate(Today).
        sql = "Update tVoucher Set DateSentToVendor = '" & u.getSQLDate(Today) & "' Where CompanyKey = @CompanyKey and DateSentToVendor is null and VoucherKey in (" & whereVoucherKeys & ")"
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.ExecNonQuery(CommandType.Text, sql, True)
        sql = "Update tVoucher Set DateViewedByVendor = '" & u.getSQLDate(Today) & "' Where CompanyKey = @CompanyKey and DateViewedByVendor is null and VoucherKey in (" & whereVoucherKeys & ")"
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.ExecNonQuery(CommandType.Text, sql, True)
        Return response
    End Function
    ''' <summary>
    ''' Access is checked against the vendor's tCompany record. The listing comes from
    ''' sptVoucherCCChargeGetVendorListing and is returned as the "vouchers" table.
    ''' </summary>
    Public Function getCCCharges(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim lVendorKey As Long = u.OverrideBlank(parms("VendorKey"), 0, "")
        If Not checkAccess("tCompany", lVendorKey) Then Return setResponseAccessDenied()
        ' The admin user settings and the connectionsCCCharges package are set up only on the
        ' first load.
        If Not loaded() Then
            packageSetup(data, , "adminUserSettings", , "connectionsCCCharges")
        End If

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("VendorKey", lVendorKey)

        dt = d.ExecuteDataTable("sptVoucherCCChargeGetVendorListing")
        addTable(dt, "vouchers")
        Return setResponse()
    End Function

    ''' <summary>
    ''' Creates the voucher header first, then adds each EDI line, recalculates, and finally
    ''' approves or submits the voucher. Errors from each sub-call are copied into
    ''' response("errors"), so a later line's errors overwrite an earlier line's.
    ''' </summary>
    Public Function UpdateEDI(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim p As ASObject = parms
        Dim header As ASObject = parms("header")
        Dim lines As Array
        Dim recalc As Integer
        Dim recalcForex As Integer
        Dim recalcBilling As Integer

        'EDI Header and Lines passed in from the mapping page
        If Not IsNothing(parms("lines")) Then
            ' Lines come from the insertedItems of the lines parameter. If that parameter is
            ' absent, an empty array is used and only the header is created.
            lines = parms("lines")("insertedItems")
        Else
            lines = New ASObject() {}
        End If

        ' A blank header description takes the ShortDescription of the first line.
        If u.OverrideBlank(header("Description")) = "" Then
            If lines.Length > 0 Then
                Dim ln As ASObject = lines(0)
                header("Description") = ln("ShortDescription")
            End If
        End If

        Dim newKey As Long = updateVoucherHeader(header)
        'EDI vouchers are posted. We need to replicate the entry and posting without the UI.
        bImport = True ' added to skip some validations
        ' A line with no positive VoucherKeyBeingPaid becomes a detail line of the new voucher,
        ' with an empty tax list. Any other line applies the new voucher as a card payment against
        ' the voucher named in VoucherKeyBeingPaid.
        For Each i As ASObject In lines
            If u.OverrideBlank(i("VoucherKeyBeingPaid"), 0, "") <= 0 Then
                'add voucher detail
                i("VoucherKey") = newKey
                Dim lineTaxes As New List(Of ASObject)

                Dim req As New RemoteObjectRequest(request)
                req.addParam("dataItem", i)
                req.addParam("lineTaxes", lineTaxes.ToArray)
                Dim resp As ASObject = updateDetail(req)
                If (resp.Contains("errors")) Then
                    response("errors") = resp("errors")
                End If
            Else
                'add voucher cc detail
                Dim req As New RemoteObjectRequest(companyKey, userKey)
                Dim voucherCC As New ASObject
                voucherCC("VoucherCCKey") = newKey
                voucherCC("VoucherKey") = i("VoucherKeyBeingPaid")
                voucherCC("Amount") = i("TotalCost")
                voucherCC("Exclude1099") = i("Exclude1099")
                voucherCC("Discount") = i("Discount")
                Dim lineCCs As New List(Of ASObject)
                lineCCs.Add(voucherCC)
                req.addParam("VoucherCCKey", newKey)
                req.addParam("unappliedVouchers", lineCCs.ToArray)
                Dim resp As ASObject = insertVoucherCC(req)
                If (resp.Contains("errors")) Then
                    response("errors") = resp("errors")
                End If
            End If

            ' Compares each line's tax keys, exchange rate (to 7 places) and voucher type with the
            ' saved header. The flags are never reset, so for example a header with SalesTaxKey 5
            ' and one line with 6 triggers one recalculation after the loop.
            If newKey > 0 Then
                Dim sql As String = "Select SalesTaxKey, SalesTax2Key, ExchangeRate, VoucherType from tVoucher (nolock) where VoucherKey = " & newKey
                d.RemoveParameters()
                Dim row As DataRow = d.ExecuteDataRow(CommandType.Text, sql)
                If d.Populated Then
                    If Not u.OverrideBlank(i("SalesTaxKey"), 0, "") = u.OverrideNull(row("SalesTaxKey"), 0) Then
                        recalc = 1
                    End If
                    If Not u.OverrideBlank(i("SalesTax2Key"), 0, "") = u.OverrideNull(row("SalesTax2Key"), 0) Then
                        recalc = 1
                    End If
                    If Not u.OverrideBlank(i("ExchangeRate"), 0.0, "", 7) = u.OverrideNull(row("ExchangeRate"), 0.0, 7) Then
                        recalcForex = 1
                    End If
                    If u.OverrideBlank(i("VoucherType"), 0, "") = 1 And u.OverrideNull(row("VoucherType"), 0) = 0 Then
                        recalcBilling = 1
                    End If
                End If
            End If
        Next

        ' Amounts are recalculated once, after all lines exist, rather than once per line.
        If recalc = 1 Then
            d.RemoveParameters()
            d.AddParameter("@VoucherKey", newKey)
            d.ExecNonQuery("sptVoucherRecalcAmounts")
        End If
        ' Exchange rates on the lines are refreshed first, and only then are the bill-on-applied
        ' amounts recalculated for the voucher.
        If recalcForex = 1 Then
            d.RemoveParameters()
            d.AddParameter("@Entity", "tVoucher")
            d.AddParameter("@EntityKey", newKey)
            d.ExecNonQuery("spCurrencyRefreshExchangeRateOnLines")

            orderCalcAmountoBillOnApplied(newKey)
        End If

        ' Approval or submission happens only when no errors were recorded. A header with
        ' ACTION_APPROVED equal to 1 is approved and posted at once, and any other header is
        ' submitted for approval.
        If Not errorsExist Then
            Dim header2 As ASObject = p("header")
            If header2(ACTION_APPROVED) = 1 Then
                approveAndPost(newKey)
            Else
                Dim req As New RemoteObjectRequest(companyKey, userKey)
                req.clearParams()
                req.addParam("VoucherKey", newKey)
                submitForApproval(req)
            End If

        End If
        ' The new voucher key is returned even when errors stopped the approval step.
        response("VoucherKey") = newKey
        Return response
    End Function

End Class
End Namespace
