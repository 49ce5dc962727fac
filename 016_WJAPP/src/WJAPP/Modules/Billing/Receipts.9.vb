' Charges credit cards for receipts (tCheck rows) from remote requests, either as one combined
' charge for several receipts of a single client or as one charge for a single receipt. Both paths
' read the card and contact fields from the first table of sptCheckGetDetail, fall back to an
' invoice's primary contact when the receipt has no billing contact, and then pick a charge method
' by the "multiCurrCCBill" customization. The combined path keeps the connection open so a session
' temp table and the commit or rollback share it. That path records one status message per receipt
' key in mhtStatus, and GetResultsList later merges those messages into listing rows returned as
' "results".
Imports System.Web
Imports GALTEVIO.Framework
Imports WJAPP.Modules.Billing.Credit_Card_Payment
Imports WJAPP.Modules.Billing.ReceiptBulkSetting
Imports WJAPP.Modules.Web_Site_Customizations
Imports Aspose.Pdf
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.Linq
Imports com.TheSilentGroup.Fluorine
Namespace WJAPP.Modules.Billing
Partial Public Class Receipts
    Inherits RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation

    ' Passed in variable for the receipts to process cc together
    ' Store errors and successful messages about each receipt key
    ' Stores the client key for the receipts to create one cc

#Region "Credit Card"
    ''' <summary>
    ''' Charges one card once for the total of several receipts. receiptKeys and mlClientKey are
    ''' shared fields set here and read again by GetResultsList, so they must be assigned before
    ''' that call.
    ''' </summary>
    Public Function processMultipleCCsOnePerClient(ByVal request As ASObject) As ASObject
        If initRequest(request, True, False) Then
            receiptKeys = parms("receiptKeys")
            mlClientKey = CType(parms("clientKey"), Long)
            ' The raw split list labels the statuses, so every requested key gets a message even
            ' if the client filter below drops it. For example, with "5,9" where receipt 9 belongs
            ' to another client, both keys get a status, but only 5 appears in the results grid.
            Dim aReceipts As Array = receiptKeys.Split(",")
            Dim sStatus As String = String.Empty
            Dim sErrors As String = String.Empty

            ' This process the CC from the check information, it doesn't use the invoices
            ' Its purpose is to process the the receipts, if the invoice keys are passed in
            ' It means that the credit card was charged on the invoice accounting page
            ' so the receipt has already been processed and we should just send the receipt email. 

            'This turns off the wjdata.autoCloseConnection so we can make trans call that spans calls
            d.AutoCloseConnection = False

            ' A # temp table in SQL Server lives only on the session that created it, so every
            ' statement up to the commit or rollback must use the same open connection. The
            ' Finally block restores automatic closing on every path.
            Try
                Dim sSQL As String

                ' Key all checks in the passed in string from the temp table
                sSQL = "CREATE TABLE #tReceipts"
                sSQL = sSQL & " (CheckKey int NULL,"
                sSQL = sSQL & " ClientKey int NULL,"
                sSQL = sSQL & " GLCompanyKey int NULL,"
                sSQL = sSQL & " CheckAmount money NULL)"
                d.ExecNonQuery(CommandType.Text, sSQL, True)


                ' Only receipts that are both in the numeric-only key list and owned by the
                ' requested client are copied, so the total never includes another client's
                ' receipts.
                sSQL = "INSERT #tReceipts (CheckKey, ClientKey, GLCompanyKey, CheckAmount) "
                sSQL = sSQL & "Select CheckKey, ClientKey, GLCompanyKey, CheckAmount "
                sSQL = sSQL & "FROM tCheck (nolock) "
                sSQL &= "WHERE CheckKey In (" & ToSafeKeyList(receiptKeys) & ") "
                sSQL &= "And ClientKey = " & mlClientKey.ToString
                d.ExecNonQuery(CommandType.Text, sSQL, True)

                Dim lstReceiptKeys As New List(Of Long)

                ' These are the keys actually kept after filtering, and they are handed to the
                ' charge method as the receipts covered by this one charge.
                sSQL = "SELECT CheckKey from #tReceipts"
                Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, sSQL)
                For Each row As DataRow In dt.Rows
                    lstReceiptKeys.Add(row("CheckKey"))
                Next

                ' The combined charge amount is the sum over the temp table, for example 40.00 +
                ' 60.50 = 100.50. With no rows, SUM still returns one row holding NULL, which
                ' OverrideNull turns into 0.
                sSQL = "Select SUM(CheckAmount) As CheckAmount from #tReceipts "

                Dim drInfo As DataRow = d.ExecuteDataRow(CommandType.Text, sSQL)
                If Not IsNothing(drInfo) Then
                    Dim dAmount As Double
                    Dim lCheckKey As Long

                    'check to see if we have an open amount.  If not there is no reason to do anything after this and we should exit out.
                    dAmount = u.OverrideNull(drInfo("CheckAmount"), 0.0, 2)
                    ' The first kept receipt supplies the card and contact details for the whole
                    ' charge; the other receipts only add their amounts.
                    lCheckKey = lstReceiptKeys.Item(0)
                    ' A zero total skips the charge entirely and gives every requested key the
                    ' zero-amount message instead.
                    If dAmount <> 0 Then

                        d.RemoveParameters(False)
                        d.addParameter("@CheckKey", lCheckKey, 0, 0)
                        ' The first table of the result holds the receipt and card fields, and the
                        ' third table is read for linked invoice keys.
                        Dim ds As DataSet = d.ExecuteDataset("sptCheckGetDetail")
                        Dim dt_ReceiptDetail As DataTable = ds.Tables(0)
                        setClientInfo(dt_ReceiptDetail, "ClientKey")

                        Dim ccData As New ASObject
                        Dim dr As DataRow = dt_ReceiptDetail.Rows(0)
                        ccData("CardHolderName") = dr("CardHolderName")
                        ccData("CCNumber") = dr("CCNumber")
                        ccData("Address1") = u.OverrideBlank(dr("Address1"))
                        ccData("Address2") = u.OverrideBlank(dr("Address2"))
                        ccData("Address3") = u.OverrideBlank(dr("Address3"))
                        ccData("City") = u.OverrideBlank(dr("City"))
                        ccData("State") = u.OverrideBlank(dr("State"))
                        ccData("PostalCode") = u.OverrideBlank(dr("PostalCode"))
                        ccData("ExpMonth") = dr("ExpMonth")
                        ccData("ExpYear") = dr("ExpYear")
                        ccData("ReferenceNumber") = u.OverrideBlank(dr("ReferenceNumber"))
                        ccData("BCountry") = u.OverrideBlank(dr("BCountry"))
                        ccData("Email") = u.OverrideBlank(dr("Email"))
                        ccData("ClientID") = u.OverrideBlank(dr("ClientID"))
                        ccData("Phone1") = u.OverrideBlank(dr("Phone1"))
                        ccData("ccNumber") = dr("CCNumber")
                        ' This is the first receipt's own amount; the combined total dAmount is
                        ' passed to the charge method separately.
                        ccData("CheckAmount") = dr("CheckAmount")
                        ccData("Comment") = u.OverrideBlank(dr("Comment"))
                        ccData("CVV") = u.OverrideBlank(dr("CVV"))

                        ' A blank billing contact becomes 0. In that case the code uses the
                        ' primary contact of the first linked invoice, and falls back to the
                        ' receipt's PrimaryContact. With no invoice rows, the key stays 0.
                        Dim iBillingContactKey As Long = u.OverrideBlank(dr("BillingContactKey"), 0, "")
                        If iBillingContactKey = 0 Then
                            If ds.Tables(2).Rows.Count > 0 Then
                                Dim ilInvoiceKey As Long = 0
                                ilInvoiceKey = ds.Tables(2).Rows(0)("InvoiceKey")
                                Dim drIR As DataRow = f.GetInvoiceRow(ilInvoiceKey)
                                iBillingContactKey = u.OverrideBlank(drIR("PrimaryContactKey"), dr("PrimaryContact"))
                            End If
                        End If

                        ccData("BillingContactKey") = iBillingContactKey
                        ' A new request object carries the card data, so the charge method can be
                        ' called in-process with the same company and user.
                        Dim requestCC = New RemoteObjectRequest(companyKey, userKey)
                        requestCC.clearParams()
                        requestCC.addParam("ccData", ccData)

                        Dim ccResponse As ASObject
                        ' Both charge methods receive the combined amount and the array of kept
                        ' receipt keys, not just the single receipt in ccData.
                        If hasCustomization("multiCurrCCBill") Then
                            ccResponse = processAuthDotNetForOneClientMultipleCheckKeys(requestCC, dAmount, lstReceiptKeys.ToArray)
                        Else
                            ccResponse = processCCForOneClientMultipleCheckKeys(requestCC, dAmount, lstReceiptKeys.ToArray)
                        End If

                        ' Only the first error message in the response is kept, and it is appended
                        ' with a leading space.
                        If Not IsNothing(ccResponse("errors")) Then
                            sErrors = sErrors + " " + ccResponse("errors")(0)("message")
                        End If

                        ' On success, the work done on the held connection is committed and the
                        ' auth code goes into the status. On failure, it is rolled back and the
                        ' message is also added to the response errors.
                        If sErrors = String.Empty Then
                            sStatus = " Credit cards successfully processed. Auth Code " + ccResponse("data")("AuthCode")
                            d.CommitTransaction()
                        Else
                            d.RollbackTransaction()
                            sStatus = sErrors
                            appendError(sErrors, "row", "", "")
                        End If

                        'add it into the results to display
                        For Each key As Long In aReceipts
                            AddReceiptStatus(key, sStatus)
                        Next key
                    Else
                        Dim sMsg As String = "The open amounts For the receipts For this client Is $0."
                        'add it into the results to display
                        For Each key As Long In aReceipts
                            AddReceiptStatus(key, sMsg)
                        Next key
                    End If
                End If
                ' This runs after both the charged and the zero-amount outcomes, but not when an
                ' exception jumps to the Catch.
                GetResultsList()
            Catch ex As Exception
                'rollback the trans for any errors
                d.RollbackTransaction()
                ' Any failure, including one from the SQL steps, rolls back and adds the exception
                ' text to the response errors.
                appendError("An Error occurred While processing the credit cards. " & ex.Message, "row", "", "")
            Finally
                'reset the autoCLoseConnection
                d.AutoCloseConnection = True
            End Try
            ' When initRequest returns False, the existing response object is returned as it is.
            Return setResponse()
        End If
        Return response
    End Function


    ''' <summary>
    ''' Process one receipt for invoices no contact
    ''' </summary>
    ''' <param name="request"></param>
    ''' <returns></returns>
    Public Function processCCReceipt(ByVal request As ASObject) As ASObject
        ' Charges a single receipt taken from parms("receiptKey"). It returns ReceiptKey and
        ' status in data instead of the results grid, and it uses no temp table and no commit or
        ' rollback.
        If initRequest(request, True, False) Then
            Dim aReceipts As Array = receiptKeys.Split(",")
            Dim sStatus As String = String.Empty
            Dim sErrors As String = String.Empty
            Dim lCheckKey As Long = parms("receiptKey")

            d.RemoveParameters(False)
            d.addParameter("@CheckKey", lCheckKey, 0, 0)
            Dim ds As DataSet = d.ExecuteDataset("sptCheckGetDetail")
            Dim dt_ReceiptDetail As DataTable = ds.Tables(0)
            setClientInfo(dt_ReceiptDetail, "ClientKey")

            ' Card fields are copied only when the receipt has a positive client key; otherwise
            ' ccData is passed on with no entries.
            Dim lClientKey As Long = 0
            If Not IsNothing(ds.Tables(0).Rows(0)) Then
                lClientKey = ds.Tables(0).Rows(0)("ClientKey")
            End If
            Dim ccData As New ASObject
            If lClientKey > 0 Then
                Dim dr As DataRow = dt_ReceiptDetail.Rows(0)
                ' Unlike the combined path, the receipt key travels inside ccData, because no key
                ' array is passed to the single-charge methods.
                ccData("CheckKey") = lCheckKey
                ccData("CardHolderName") = dr("CardHolderName")
                ccData("CCNumber") = dr("CCNumber")
                ccData("Address1") = u.OverrideBlank(dr("Address1"))
                ccData("Address2") = u.OverrideBlank(dr("Address2"))
                ccData("Address3") = u.OverrideBlank(dr("Address3"))
                ccData("City") = u.OverrideBlank(dr("City"))
                ccData("State") = u.OverrideBlank(dr("State"))
                ccData("PostalCode") = u.OverrideBlank(dr("PostalCode"))
                ccData("ExpMonth") = dr("ExpMonth")
                ccData("ExpYear") = dr("ExpYear")
                ccData("ReferenceNumber") = u.OverrideBlank(dr("ReferenceNumber"))
                ccData("BCountry") = u.OverrideBlank(dr("BCountry"))
                ccData("Email") = u.OverrideBlank(dr("Email"))
                ccData("ClientID") = u.OverrideBlank(dr("ClientID"))
                ccData("Phone1") = u.OverrideBlank(dr("Phone1"))
                ccData("ccNumber") = dr("CCNumber")
                ccData("CheckAmount") = dr("CheckAmount")
                ccData("Comment") = u.OverrideBlank(dr("Comment"))
                ccData("CVV") = u.OverrideBlank(dr("CVV"))

                Dim iBillingContactKey As Long = u.OverrideBlank(dr("BillingContactKey"), 0, "")
                If iBillingContactKey = 0 Then
                    If ds.Tables(2).Rows.Count > 0 Then
                        Dim ilInvoiceKey As Long = 0
                        ilInvoiceKey = ds.Tables(2).Rows(0)("InvoiceKey")
                        Dim drIR As DataRow = f.GetInvoiceRow(ilInvoiceKey)
                        ' The fallback chain is the invoice's primary contact, then the receipt's
                        ' PrimaryContact, then 0 when both are blank.
                        iBillingContactKey = u.OverrideBlank(drIR("PrimaryContactKey"), u.OverrideBlank(dr("PrimaryContact"), 0, ""), "")
                    End If
                End If

                ccData("BillingContactKey") = iBillingContactKey
            End If

            Dim requestCC = New RemoteObjectRequest(companyKey, userKey)
            requestCC.clearParams()
            requestCC.addParam("ccData", ccData)
            Dim ccResponse As ASObject
            If hasCustomization("multiCurrCCBill") Then
                ' Only the request is passed here, so the amount and receipt come from ccData
                ' alone.
                ccResponse = processAuthorizeDotNetCharge(requestCC)
            Else
                ccResponse = processCreditCard(requestCC)
            End If
            If Not IsNothing(ccResponse("errors")) Then
                sErrors = sErrors + " " + ccResponse("errors")(0)("message")
            End If

            If sErrors = String.Empty Then
                sStatus = " Credit cards successfully processed. Auth Code " + ccResponse("data")("AuthCode")
            Else
                sStatus = sErrors
                appendError(sErrors, "row", "", "")
            End If
            data.Add("ReceiptKey", lCheckKey)
            data.Add("status", sStatus)
            Return setResponse()
        End If
        Return response
    End Function



    ''' <summary>
    ''' Send the receipt confirmation email to the contact
    ''' </summary>
    ''' <param name="checkKey"></param>
    ''' <param name="contactKey"></param>
    ''' <param name="io"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function emailCheckAuth(ByVal checkKey As Long, ByVal contactKey As Long, Optional ByVal io As ASObject = Nothing)
        ' The address comes from the contact's user row. When there is no row or the email is
        ' blank, nothing is sent.
        Dim sEmail As String = ""
        Dim dr_Contact As DataRow = f.GetUserRow(contactKey)

        If Not IsNothing(dr_Contact) Then
            sEmail = u.OverrideNull(dr_Contact("Email"), "")
        End If

        ' The email object is created for every call but only used when an address was found.
        Dim email As New GALTEVIO.Framework.EmailV2(companyKey, contactKey)
        If sEmail <> "" Then
            'build the email content
            With email
                ' The mail is addressed and sent only when processEmailPage returns a positive
                ' value. The sender comes from the SystemEmail preference, and the mail is sent
                ' with the tCheck table name and the check key.
                If .processEmailPage(EmailV2.EmailType.ReceiptConfirmation, checkKey, io, False, Nothing) > 0 Then
                    .subject = .localizeSubject("|36806|Your payment has been received|", EmailV2.EmailType.ReceiptConfirmation)
                    .addTo(u.OverrideNull(sEmail), "")
                    .from = u.OverrideBlank(getPreference("SystemEmail"))
                    .sendMail("", "tCheck", checkKey.ToString, "", 0, True, True)
                End If
            End With

        End If
    End Function


#End Region

    ''' <summary>
    ''' The status map is keyed by string and keeps the first message for a duplicate key. Callers
    ''' pass Long keys, so "012" is stored as "12", which matches the lookup in GetResultsList.
    ''' </summary>
    Private Sub AddReceiptStatus(ByVal Key As String, ByVal Msg As String)
        If Not mhtStatus.ContainsKey(Key) Then
            mhtStatus.Add(Key, Msg)
        End If
    End Sub

    ' Rebuilds a comma separated key list from numeric keys only
    Private Function ToSafeKeyList(ByVal keys As String) As String
        ' Entries that do not parse as Long are dropped, and spaces are trimmed. For example, "12,
        ' abc,7" becomes "12,7". A Nothing input or one with no numeric entries yields an empty
        ' string.
        Dim lstKeys As New List(Of String)
        If Not IsNothing(keys) Then
            For Each sKey As String In keys.Split(",")
                Dim lKey As Long
                If Long.TryParse(sKey.Trim, lKey) Then lstKeys.Add(lKey.ToString)
            Next
        End If
        Return String.Join(",", lstKeys)
    End Function


#Region "CC One per client."


    ''' <summary>
    ''' Retrieves the list of receipts for the grid.
    ''' </summary>
    ''' <remarks></remarks>

    Private Sub GetResultsList()
        ' Builds one listing row per requested receipt of mlClientKey, with the status column
        ' starting as an empty string.
        If (receiptKeys.Length > 0) Then
            Dim sSQL As String
            sSQL = "Select r.CheckKey, r.[Client Full Name] As ClientFullName, "
            sSQL = sSQL & " '' status "
            sSQL = sSQL & " FROM vListing_Receipts r (NOLOCK)"


            'add the close paren after the key code
            sSQL = sSQL & " WHERE r.CheckKey IN (" & ToSafeKeyList(receiptKeys) & ")"
            ' Filtering by client here matches the temp-table filter, so only receipts that were
            ' in the charge are shown.
            sSQL = sSQL & " AND r.ClientKey = " & mlClientKey
            Dim dv As DataView = d.ExecuteDataView(CommandType.Text, sSQL)
            For Each row As DataRowView In dv
                ' The lookup uses the Long key's string form, the same form AddReceiptStatus
                ' stored. Rows with no entry keep the empty status.
                Dim lCheckKey As Long = u.OverrideNull(row("CheckKey"), 0)
                If mhtStatus.ContainsKey(lCheckKey.ToString) Then
                    row.BeginEdit()
                    row("status") = mhtStatus.Item(lCheckKey.ToString)
                    row.EndEdit()
                End If
            Next row
            ' The whole edited table is returned as "results", not the filtered view.
            data("results") = dv.Table
        End If
    End Sub

#End Region

End Class
End Namespace
