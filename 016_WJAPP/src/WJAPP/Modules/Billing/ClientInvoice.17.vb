' Settles a client's billed invoices with one combined receipt, charges that receipt by ACH or
' credit card, and lists selected invoices for the charge screen. billInvoices stages the
' qualifying invoices in the session temp table #tMassBill. It inserts one receipt for their
' summed open amount, applies it to each invoice, runs the charge, then commits or rolls back
' everything and emails each contact. Failures are recorded per invoice through AddInvoiceStatus,
' which keeps the first message per key, and AddCheckStatus, which copies a message to every
' invoice on a receipt. SafeKeyList filters the comma-separated invoice keys that both queries
' splice into their IN clauses.
Imports WJAPP.MergeStorage
Imports GALTEVIO.Framework
Imports Aspose.PDF
Imports System.Math
Imports MELVOTRO.Framework
Imports WJRpt
Imports com.TheSilentGroup.Fluorine
Imports WJAPI.WJAPI
Imports System.Security.Cryptography
Imports WJAPI
Imports System.IO
Imports nsoftware.InEBank
Imports AuthorizeNet
Imports nsoftware.IPWorks
Imports System.Xml
Imports ComponentSpace.Saml2
Imports QRCoder

Namespace WJAPP.Modules.Billing
Partial Public Class ClientInvoice
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation
    ''' <summary>
    ''' Read-only accessor through which this file reaches GetCompanyRow and LogEvent.
    ''' </summary>
    Private ReadOnly Property oData As Functions
        Get
            Return f
        End Get
    End Property

#Region "Member Variables"

#End Region


#Region "Functions"

    ''' <summary>
    ''' Reads the charge type, invoice keys, class, receipt date, client, GL company and sender
    ''' address from parms, then returns response with getList's refresh plus any statuses or
    ''' errors. An ACHCharge of 1 selects ACH; any other value selects the Credit Card check method,
    ''' and the card charge itself runs only for 0.
    ''' </summary>
    Function billInvoices(ByVal request As ASObject) As ASObject
        Dim sSQL As String
        Dim rdView As DataView
        Dim drTable As DataRow
        Dim drView As DataRowView
        Dim lCheckKey As Long
        Dim lInvKey As Long
        Dim lNewInvoiceKey As Long
        Dim dAmount As Double
        Dim sRef As String = ""
        Dim lRetainerMethod As Long

        Dim sFirstName As String
        Dim sLastName As String
        Dim sEmail As String
        'Added 7/8/2016
        Dim sInvoiceEmailText As String
        Dim sEmailFrom As String
        'end add 

        If Not initRequest(request, True, False) Then Return response
        ' bError gates every later stage: once true, application, charging and emailing are
        ' skipped and the transaction is rolled back.
        bError = False

        Dim CharAmount As Long
        Dim CompanyRow As DataRow
        Dim ClientContactKey As Long

        Dim dtBatches As DataTable
        Dim chkRow As Object
        Dim CheckMethod As String
        Dim CheckMethodRow As DataRow

        ' CLng of a missing hashtable entry yields 0, so an absent ACHCharge takes the credit-card
        ' path.
        CharAmount = CLng(CType(parms, Hashtable)("ACHCharge"))
        invoiceKeys = CStr(CType(parms, Hashtable)("InvoiceKeys"))
        mlClassKey = CLng(CType(parms, Hashtable)("ClassKey"))
        mdteCheckDate = CDate(CType(parms, Hashtable)("ReceiptDate"))
        mlClientKey = CLng(CType(parms, Hashtable)("ClientKey"))
        mlGLCompanyKey = CLng(CType(parms, Hashtable)("GLCompanyKey"))
        sEmailFrom = CStr(CType(parms, Hashtable)("FromEmail"))

        ' miUseGLCompany decides whether GLCompanyKey is copied into #tMassBill and whether
        ' invoices are filtered by GL company; a null result counts as 0.
        sSQL = "Select UseGLCompany From tPreference (NOLOCK) Where CompanyKey = " & companyKey
        miUseGLCompany = OverrideNull(oDB.ExecScalar(CommandType.Text, sSQL), 0)

        ' #tMassBill is a session temp table, so it exists only while this connection stays open;
        ' the Finally block restores auto-close.
        oDB.AutoCloseConnection = False 'so the connection stays open between commands (for the transaction)
        Try

            ' Holds one row per invoice to settle; every later step reads its invoices, amounts
            ' and contacts from here.
            sSQL = "CREATE TABLE #tMassBill"
            sSQL &= " (InvoiceKey int NULL,"
            sSQL &= " ClientKey int NULL,"
            sSQL &= " OfficeKey int NULL,"
            sSQL &= " GLCompanyKey int NULL,"
            sSQL &= " OpenAmount money NULL,"
            sSQL &= " CustomerContactKey int NULL,"
            sSQL &= " FirstName nvarchar(100) NULL,"
            sSQL &= " LastName nvarchar(100) NULL,"
            sSQL &= " Email nvarchar(100) NULL)"

            oDB.ExecNonQuery(CommandType.Text, sSQL, True)

            ' OpenAmount is total minus received, written off and retainer, with nulls as 0. For
            ' example, 1000 - 300 - 50 - 0 = 650. The contact is the client's billing email
            ' contact, or else the invoice's primary contact. Names and email come from the
            ' billing contact when that user has a non-empty email, otherwise from the primary
            ' contact.
            sSQL = "INSERT #tMassBill (InvoiceKey, ClientKey, GLCompanyKey, OfficeKey, OpenAmount, CustomerContactKey, FirstName, LastName, Email)"
            If miUseGLCompany = 1 Then
                sSQL &= "Select InvoiceKey, ClientKey, i.GLCompanyKey, i.OfficeKey, ISNULL(InvoiceTotalAmount, 0) - ISNULL(AmountReceived, 0) - ISNULL(WriteoffAmount, 0) - ISNULL(RetainerAmount, 0) "
                sSQL &= " ,ISNULL(c.BillingEmailContact, i.PrimaryContactKey) As CustomerContactKey "
                sSQL &= " ,Case When isnull(u2.Email, '') = '' "
                sSQL &= " then u.FirstName else u2.FirstName end as FirstName "
                sSQL &= " ,case when isnull(u2.Email, '') = '' "
                sSQL &= " then u.LastName else u2.LastName end as LastName "
                sSQL &= " ,case when isnull(u2.Email, '') = '' "
                sSQL &= " then u.Email "
                sSQL &= " else u2.Email "
                sSQL &= " end as Email "
            Else
                ' Without GL companies the staged GLCompanyKey is NULL, and the receipt later gets
                ' whatever DBValue makes of mlGLCompanyKey.
                sSQL &= "Select InvoiceKey, ClientKey, NULL, i.OfficeKey, ISNULL(InvoiceTotalAmount, 0) - ISNULL(AmountReceived, 0) - ISNULL(WriteoffAmount, 0) - ISNULL(RetainerAmount, 0) "
                sSQL &= " ,ISNULL(c.BillingEmailContact, i.PrimaryContactKey) as CustomerContactKey "
                sSQL &= " ,case when isnull(u2.Email, '') = '' "
                sSQL &= " then u.FirstName else u2.FirstName end as FirstName "
                sSQL &= " ,case when isnull(u2.Email, '') = '' "
                sSQL &= " then u.LastName else u2.LastName end as LastName "
                sSQL &= " ,case when isnull(u2.Email, '') = '' "
                sSQL &= " then u.Email "
                sSQL &= " else u2.Email "
                sSQL &= " end as Email "
            End If
            sSQL &= " from tInvoice i (nolock) "
            sSQL &= " Join tCompany c (nolock) on c.CompanyKey = i.ClientKey "
            sSQL &= " Left outer join tUser u (nolock) on i.PrimaryContactKey = u.UserKey "
            sSQL &= " Left outer join tUser u2 (nolock) on c.BillingEmailContact = u2.UserKey "
            ' Only listed invoices that belong to this client and have status 4 are staged; other
            ' keys are dropped without a status. With GL companies, ISNULL lets a GL company key
            ' of 0 match invoices that have none.
            sSQL &= " Where InvoiceKey in (" & SafeKeyList(invoiceKeys) & ")"
            sSQL &= " And ClientKey = " & mlClientKey
            sSQL &= " And InvoiceStatus = 4 " 'billed only
            If miUseGLCompany = 1 Then
                sSQL &= " And ISNULL(i.GLCompanyKey, 0) = " & mlGLCompanyKey
            End If
            oDB.ExecNonQuery(CommandType.Text, sSQL, True)
            ' The aggregate always returns one row. With no staged invoices SUM and MIN are NULL,
            ' so dAmount becomes 0. MIN picks the lowest contact key as the receipt's contact when
            ' invoices have different contacts.
            sSQL = "SELECT SUM(OpenAmount) AS OpenAmount, MIN(CustomerContactKey) as CustomerContactKey FROM #tMassBill"

            drTable = oDB.ExecuteDataRow(CommandType.Text, sSQL)

            CompanyRow = oData.GetCompanyRow(mlClientKey)

            dAmount = OverrideNull(drTable("OpenAmount"), 0, 2)
            ClientContactKey = OverrideNull(drTable("CustomerContactKey"), 0)

            ' A total of 0 inserts no receipt, so lCheckKey stays 0 and bError stays false.
            If Not IsNothing(drTable) And Not bError Then
                dAmount = OverrideNull(drTable("OpenAmount"), 0, 2)

                If dAmount <> 0 Then
                    bError = False

                    Dim companyDR As DataRow
                    oDB.RemoveParameters(False)
                    oDB.AddParameter("@CompanyKey", companyKey, 0, 0)
                    companyDR = oDB.ExecuteDataRow("sptCompanyGet")

                    ' The check method is looked up by its name; if none matches, lRetainerMethod
                    ' keeps its default of 0.
                    If CharAmount = 1 Then
                        CheckMethod = "ACH"
                    Else
                        CheckMethod = "Credit Card"
                    End If
                    oDB.RemoveParameters(False)
                    oDB.AddParameter("@CompanyKey", companyKey, 0, 0)
                    oDB.AddParameter("@CheckMethod", CheckMethod, 0, 0)
                    CheckMethodRow = oDB.ExecuteDataRow("sptCheckMethodGetByCheckMethod")
                    If Not IsNothing(CheckMethodRow) Then
                        lRetainerMethod = OverrideNull(CheckMethodRow("CheckMethodKey"), 0)
                    End If
                    ' The transaction starts only here, after the reads. The receipt insert, its
                    ' applications and the charge bookkeeping all belong to it.
                    oDB.BeginTransaction()
                    oDB.RemoveParameters(False)
                    oDB.AddParameter("@ClientKey", mlClientKey, 0, 0)
                    oDB.AddParameter("@CheckAmount", dAmount, 0, 0)
                    oDB.AddParameter("@CheckDate", DBValue(mdteCheckDate), 0, 0)
                    oDB.AddParameter("@PostingDate", DBValue(mdteCheckDate), 0, 0)
                    oDB.AddParameter("@ReferenceNumber", System.DBNull.Value, 0, 0)
                    oDB.AddParameter("@Description", System.DBNull.Value, 0, 0)
                    ' The cash account comes from the owning company (companyKey) fetched above,
                    ' not from the client.
                    oDB.AddParameter("@CashAccountKey", OverrideNull(companyDR("DefaultCashAccountKey"), 0), 0, 0)
                    oDB.AddParameter("@ClassKey", DBValue(mlClassKey, 0), 0, 0)
                    oDB.AddParameter("@PrepayAccountKey", System.DBNull.Value, 0, 0)
                    oDB.AddParameter("@DepositID", mdteCheckDate.ToString("MM/dd/yyyy"), 0, 0)
                    oDB.AddParameter("@CheckMethodKey", lRetainerMethod, 0, 0)
                    oDB.AddParameter("@GLCompanyKey", DBValue(mlGLCompanyKey, 0), 0, 0)
                    oDB.AddParameter("@CustomerContactKey", ClientContactKey, 0, 0)
                    oDB.AddIdentity("@oIdentity")
                    oDB.ExecNonQuery("sptCheckInsert")
                    ' The new receipt key comes back through the identity output. The insert
                    ' counts as failed on any database error, a negative return value or a key
                    ' that is not positive.
                    lCheckKey = OverrideNull(oDB.GetIdentity("@oIdentity"), 0)
                    If oDB.ErrorCount = 0 Then
                        If oDB.ReturnValue < 0 Then
                            AddInvoiceStatus(lInvKey, "An error has occurred when creating the receipt.")
                            bError = True
                        End If
                        If lCheckKey <= 0 Then
                            AddInvoiceStatus(lInvKey, "An error has occurred when creating the receipt.")
                            bError = True
                        End If
                    Else
                        AddInvoiceStatus(lInvKey, "An error has occurred when creating the receipt.")
                        bError = True
                    End If
                End If
            End If

            ' On failure every staged invoice gets the generic message; invoices that already have
            ' a status keep their earlier message.
            If bError Then
                sSQL = "SELECT InvoiceKey FROM #tMassBill"
                oDB.RemoveParameters(False)
                rdView = oDB.ExecuteDataView(CommandType.Text, sSQL)
                For Each drView In rdView
                    lInvKey = OverrideNull(drView("InvoiceKey"), 0)
                    AddInvoiceStatus(lInvKey, "An error has occurred when creating the receipt.")
                Next
            End If

            'apply the receipt to the invoice

            If Not bError Then
                ' Each invoice receives its own open amount, and zero amounts are skipped. The
                ' applications therefore add up to the receipt amount, which was their sum.
                sSQL = "SELECT InvoiceKey, OpenAmount, OfficeKey "
                sSQL &= " FROM #tMassBill"
                oDB.RemoveParameters(False)
                rdView = oDB.ExecuteDataView(CommandType.Text, sSQL)
                If oDB.Populated Then
                    For Each drView In rdView
                        lInvKey = OverrideNull(drView("InvoiceKey"), 0)
                        dAmount = OverrideNull(drView("OpenAmount"), 0, 2)
                        If dAmount <> 0 Then
                            oDB.RemoveParameters(False)
                            oDB.AddParameter("@CompanyKey", companyKey, 0, 0)
                            oDB.AddParameter("@CheckKey", lCheckKey, 0, 0)
                            oDB.AddParameter("@InvoiceKey", lInvKey, 0, 0)
                            oDB.AddParameter("@SalesAccountKey", System.DBNull.Value, 0, 0)
                            oDB.AddParameter("@OfficeKey", DBValue(drView("OfficeKey"), 0), 0, 0)
                            oDB.AddParameter("@DepartmentKey", System.DBNull.Value, 0, 0)
                            oDB.AddParameter("@ClassKey", DBValue(mlClassKey, 0), 0, 0)
                            oDB.AddParameter("@Description", System.DBNull.Value, 0, 0)
                            oDB.AddParameter("@Amount", OverrideNull(drView("OpenAmount"), 0, 2), 0, 0)
                            oDB.AddParameter("@Prepay", 0, 0, 0)
                            oDB.AddParameter("@NoOverApplyCheck", 1, 0, 0)
                            oDB.AddIdentity("@oIdentity")
                            oDB.ExecNonQuery("sptCheckApplInsert")
                            If oDB.ErrorCount = 0 Then
                                If oDB.ReturnValue < 0 Then
                                    AddInvoiceStatus(lInvKey, "An error has occurred when creating the receipt.")
                                    bError = True
                                End If
                                ' Holds the identity of the new application row; it is only
                                ' checked for being positive.
                                lNewInvoiceKey = OverrideNull(oDB.GetIdentity("@oIdentity"), 0)
                                If lNewInvoiceKey <= 0 Then
                                    AddInvoiceStatus(lInvKey, "An error has occurred when creating the receipt.")
                                    bError = True
                                End If
                            Else
                                AddInvoiceStatus(lInvKey, "An error has occurred when creating the receipt.")
                                bError = True
                            End If
                        End If
                    Next
                End If
            End If

            ' The application loop overwrote dAmount with the last invoice's amount, so it is
            ' reset to the staged total before charging.
            dAmount = OverrideNull(drTable("OpenAmount"), 0, 2)
            If Not bError And CharAmount = 1 Then
                oDB.RemoveParameters(False)
                ' Loads the client's company row, not the owner's, for its bank details and
                ' receipt settings.
                oDB.AddParameter("@CompanyKey", mlClientKey, 0, 0)
                Dim dr, dr4 As DataRow
                dr = oDB.ExecuteDataRow("sptCompanyGet")
                ' Routing and account numbers are stored encrypted. They are decrypted into the
                ' in-memory row before ChargeACH; blank values are left as they are.
                If OverrideBlank(dr("ACHRoutingNumber")).Length > 0 Then
                    Dim rn = Decrypt(CStr(dr("ACHRoutingNumber")), True, False)
                    dr("ACHRoutingNumber") = rn
                End If
                If OverrideBlank(dr("ACHAccountNumber")).Length > 0 Then
                    Dim an = Decrypt(CStr(dr("ACHAccountNumber")), True, False)
                    dr("ACHAccountNumber") = an
                End If
                ' Every staged row has this client, so the first match supplies the payer's name
                ' and email.
                sSQL = "SELECT FirstName, LastName, Email FROM #tMassBill Where ClientKey = " & mlClientKey
                dr4 = oDB.ExecuteDataRow(CommandType.Text, sSQL)
                sFirstName = OverrideBlank(dr4("FirstName"))
                sLastName = OverrideBlank(dr4("LastName"))
                sEmail = OverrideBlank(dr4("Email"))

                ' The ACH charge runs only when the client has ACHReceipts set to 1; otherwise the
                ' receipt is committed without a charge. On failure, the status text in response
                ' is copied to every invoice on the receipt.
                If OverrideBlank(dr("ACHReceipts"), 0, "") = 1 Then
                    If Not ChargeACH(lCheckKey, dr, dAmount, sFirstName, sLastName, sEmail, invoiceKeys) Then
                        AddCheckStatus(lCheckKey, response("data")("status"))
                        bError = True
                    Else
                        ' The reference is "ACH Receipt " plus a 14-digit local timestamp, with
                        ' the client row's GLCompanyID appended when its GLCompanyKey is positive.
                        sRef = "ACH Receipt " & Date.Now.ToString("yyyyMMddHHmmss")
                        If OverrideBlank(dr("GLCompanyKey"), 0, "") > 0 Then
                            sRef = sRef & OverrideBlank(dr("GLCompanyID"), String.Empty)
                        End If
                        'update the receipt info
                        updateReceiptInfoAfterProcessed(dr, sRef, lCheckKey, OverrideNull(drTable("CustomerContactKey"), 0), response("data")("AuthCode"), String.Empty)
                        updateReceiptWithAuthCode(lCheckKey, response("data")("AuthCode"))
                    End If
                End If
            End If

            If Not bError And CharAmount = 0 Then
                ' Without the multiCurrCCBill customization, ProcessCharge charges the receipt.
                ' After success the reference number is read back from tCheck and logged once per
                ' staged invoice, and that reference is the same for each.
                If Not hasCustomization("multiCurrCCBill") Then
                    If ProcessCharge(lCheckKey) <> True Then
                        bError = True
                    Else
                        sSQL = "SELECT InvoiceKey FROM #tMassBill"
                        rdView = oDB.ExecuteDataView(CommandType.Text, sSQL)
                        For Each drView In rdView
                            lInvKey = OverrideNull(drView("InvoiceKey"), 0)
                            sSQL = "Select ReferenceNumber FROM tCheck (nolock) "
                            sSQL &= " WHERE CheckKey = " & lCheckKey
                            sRef = oDB.ExecScalar(CommandType.Text, sSQL)
                            If Not sRef Is Nothing Then oData.LogEvent(userKey, "Charge Credit Cards", lInvKey, "Creating the Credit Card Receipt", 0, "Credit Card Receipt Reference Number: " & sRef, "", "", 0)
                        Next
                    End If
                Else
                    ' The customization path charges through processAuthorizeDotNetCharge. The
                    ' receipt key is narrowed to Integer for the call, which would overflow above
                    ' Integer range, and then assigned back to lCheckKey.
                    oDB.RemoveParameters(False)
                    oDB.AddParameter("@CompanyKey", mlClientKey, 0, 0)
                    Dim dr, dr2 As DataRow
                    dr = oDB.ExecuteDataRow("sptCompanyGet")
                    sSQL = "SELECT FirstName, LastName, Email FROM #tMassBill Where ClientKey = " & mlClientKey
                    dr2 = oDB.ExecuteDataRow(CommandType.Text, sSQL)
                    sFirstName = OverrideBlank(dr2("FirstName"))
                    sLastName = OverrideBlank(dr2("LastName"))
                    sEmail = OverrideBlank(dr2("Email"))

                    Dim lCheck As Integer
                    lCheck = lCheckKey
                    Dim authOk As Boolean = Me.processAuthorizeDotNetCharge(lCheck, dAmount, sFirstName, sLastName, sEmail, invoiceKeys)
                    lCheckKey = lCheck
                    If Not authOk Then
                        AddCheckStatus(lCheckKey, response("data")("status"))
                        bError = True
                    Else
                        ' The reference number, auth code and currency ID are taken from the
                        ' response data filled by the charge call.
                        sRef = response("data")("referenceNumber")
                        updateReceiptInfoAfterProcessed(dr, sRef, lCheckKey, OverrideNull(drTable("CustomerContactKey"), 0), response("data")("AuthCode"), OverrideBlank(response("data")("currencyID")))
                        updateReceiptWithAuthCode(lCheckKey, response("data")("AuthCode"))
                        sSQL = "SELECT InvoiceKey FROM #tMassBill"
                        rdView = oDB.ExecuteDataView(CommandType.Text, sSQL)
                        For Each drView In rdView
                            lInvKey = OverrideNull(drView("InvoiceKey"), 0)
                            sSQL = "Select ReferenceNumber FROM tCheck (nolock) "
                            sSQL &= " WHERE CheckKey = " & lCheckKey
                            sRef = oDB.ExecScalar(CommandType.Text, sSQL)
                            If Not sRef Is Nothing Then oData.LogEvent(userKey, "Charge Credit Cards", lInvKey, "Creating the Credit Card Receipt", 0, "Credit Card Receipt Reference Number: " & sRef, "", "", 0)
                        Next
                    End If
                End If
            End If

            ' Throws before commit when the 707598Error customization is on, so the catch block
            ' rolls everything back.
            If hasCustomization("707598Error") Then Throw New Exception("707598Error")

            ' The receipt, its applications and the charge bookkeeping are committed or rolled
            ' back together; emails go out only after a commit.
            If bError Then
                oDB.RollbackTransaction()
            Else
                oDB.CommitTransaction()
                'send emails
                'need to group by contact so one email is sent if the same contact has multiple invoice keys to receipt
                sSQL = "SELECT InvoiceKey,CustomerContactKey"
                sSQL &= " FROM #tMassBill"
                rdView = oDB.ExecuteDataView(CommandType.Text, sSQL)
                If oDB.Populated Then
                    ' Groups invoices by contact so each contact gets one email. FOR XML PATH
                    ' concatenates ", key" pieces and STUFF removes the first two characters; for
                    ' example, invoices 12 and 15 become "12, 15".
                    sSQL = "Select CustomerContactKey, InvoiceList = STUFF((SELECT ', ' + CAST(InvoiceKey as Varchar(10))"
                    sSQL &= " From #tMassBill a"
                    sSQL &= " Where a.CustomerContactKey = b.CustomerContactKey"
                    sSQL &= " For XML PATH('')), 1, 2, '')"
                    sSQL &= " From #tMassBill b"
                    sSQL &= " Group By CustomerContactKey"
                    dtBatches = oDB.ExecuteDataTable(CommandType.Text, sSQL)
                    For Each chkRow In dtBatches.Rows
                        ' Each contact's email runs in its own Try with an empty Catch, so one
                        ' failed email neither stops the others nor affects the committed receipt.
                        Try
                            ClientContactKey = OverrideBlank(chkRow("CustomerContactKey"), 0, "")
                            Dim InvoiceList As String
                            InvoiceList = OverrideBlank(chkRow("InvoiceList"))

                            sInvoiceEmailText = CType(parms, Hashtable)("EmailMessage")
                            If CharAmount = 0 Then
                                ' Contacts with key 0 or null are skipped. Card receipts send the
                                ' supplied message text and sender address; ACH receipts pass only
                                ' the receipt, contact and invoice list.
                                If OverrideNull(ClientContactKey, 0) <> 0 Then
                                    emailCheckAuth(lCheckKey, ClientContactKey, InvoiceList, OverrideNull(mlGLCompanyKey, 0), sInvoiceEmailText, sEmailFrom)
                                End If
                            Else
                                If OverrideNull(ClientContactKey, 0) <> 0 Then
                                    emailACHAuth(lCheckKey, ClientContactKey, InvoiceList)
                                End If
                            End If

                        Catch ex As Exception

                        End Try
                    Next
                End If
            End If

            ' Refreshes the list after both success and rollback, but not after an exception.
            getList()

        Catch ex As Exception

            ' Any exception rolls back, reports a message worded for the charge type and logs the
            ' exception text with its stack trace.
            oDB.RollbackTransaction()
            If CharAmount = 0 Then
                appendError("An error occurred while processing the credit cards. " & ex.Message, "row", "", "")
            Else
                appendError("An error occurred while processing the ACH charge. " & ex.Message, "row", "", "")
            End If
            oData.LogEvent(userKey, "DORLEMEX-Private", 0, "billInvoices", 0, "An unexpected error has occurred when creating the receipt. " & ex.Message & ",st:" & ex.StackTrace, "", "", 0)

        Finally

            ' Restoring auto-close lets the connection close, which also drops #tMassBill.
            oDB.AutoCloseConnection = True

        End Try

        ' Runs on every path except the early return when initRequest fails.
        setEndTime()
        Return response

    End Function

    ''' <summary>
    ''' Long keys are converted to String on the call. The first message recorded for an invoice
    ''' wins, and later messages for the same key are ignored.
    ''' </summary>
    Private Sub AddInvoiceStatus(ByVal Key As String, ByVal Msg As String)
        If Not mhtStatus.ContainsKey(Key) Then
            mhtStatus.Add(Key, Msg)
        End If
    End Sub

    ''' <summary>
    ''' Finds the invoices applied to the receipt through sptCheckGetInvoices and gives each one the
    ''' message; if none are found, nothing is recorded.
    ''' </summary>
    Private Sub AddCheckStatus(ByVal CheckKey As Long, ByVal Msg As String)
        Dim vw As DataView
        Dim drView As DataRowView
        oDB.RemoveParameters(False)
        oDB.AddParameter("@CheckKey", CheckKey, 0, 0)
        vw = oDB.ExecuteDataView("sptCheckGetInvoices")
        If oDB.Populated Then
            For Each drView In vw
                AddInvoiceStatus(OverrideNull(drView("InvoiceKey")), Msg)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Trims each comma-separated piece and keeps only those that parse as Long, rejoining them in
    ''' their normalized form. For example, " 12, x,15,," becomes "12,15", and Nothing becomes an
    ''' empty string. A leading sign is accepted, so "-3" is kept.
    ''' </summary>
    Private Function SafeKeyList(ByVal keys As String) As String
        Dim parts As New List(Of String)
        Dim key As Long
        For Each part As String In If(keys, "").Split(","c)
            If Long.TryParse(part.Trim(), key) Then parts.Add(key.ToString())
        Next
        Return String.Join(",", parts)
    End Function

    ''' <summary>
    ''' Returns the selected invoices with their open amount, contact, GL company and the client's
    ''' receipt settings, each with a Status filled in by checkRowForErrors.
    ''' </summary>
    Function getBillCCList(ByVal request As ASObject) As ASObject
        Dim sSQL As String

        Dim sHierarchy As String
        Dim sInstructions As String
        Dim sPackageSetupList As String
        Dim sRPTList As String
        Dim sInvoiceKeys As String
        Dim lCharge As Long
        Dim dt As DataTable
        Dim dr As DataRow
        Dim cash As ASObject

        If Not initRequest(request, True, False) Then Return response

        sHierarchy = ""
        sInstructions = ""
        sPackageSetupList = "UseClass,UseGLCompany,DefaultCCReceiptMessage"
        sRPTList = "ccInvoicesSendEmail"

        ' Package setup and the email setting run only on the first load of the screen.
        If Not loaded("loaded") Then
            packageSetup(data, sHierarchy, sInstructions, sPackageSetupList, sRPTList, "")
        End If

        sInvoiceKeys = OverrideBlank(CType(parms, Hashtable)("InvoiceKeys"))
        ' lCharge is a Long, so only a number is spliced into the query below as the ACHCharge
        ' column.
        lCharge = OverrideBlank(CType(parms, Hashtable)("ACHCharge"), 0, "")

        sSQL = ""

        ' Unlike billInvoices, this applies no client or status filter and uses left joins, so
        ' every listed invoice appears. Sorting by ContactKey keeps each contact's invoices
        ' together.
        sSQL = "Select InvoiceKey, InvoiceNumber, i.InvoiceStatus, c.CompanyName "
        sSQL &= ", ISNULL(i.InvoiceTotalAmount, 0) - ISNULL(AmountReceived, 0) - ISNULL(WriteoffAmount, 0) - ISNULL(i.RetainerAmount, 0) As OpenAmount "
        sSQL &= ", glc.GLCompanyName, glc.GLCompanyKey, i.ClientKey  "
        sSQL &= ", ISNULL(c.BillingEmailContact, i.PrimaryContactKey) As ContactKey "
        ' The contact name follows the same rule as ContactKey: the billing contact's full name
        ' when that user exists, otherwise the primary contact's.
        sSQL &= ", ISNULL(u4.UserFullName, u3.UserFullName) As ContactName "
        sSQL &= " ,Case When isnull(u2.Email, '') = '' "
        sSQL &= " then u.FirstName else u2.FirstName end as FirstName "
        sSQL &= " ,case when isnull(u2.Email, '') = '' "
        sSQL &= " then u.LastName else u2.LastName end as LastName "
        sSQL &= " ,case when isnull(u2.Email, '') = '' "
        sSQL &= " then u.Email "
        sSQL &= " else u2.Email "
        sSQL &= " end as Email "
        sSQL &= ",CCReceipts "
        sSQL &= ",ACHReceipts , "
        sSQL &= lCharge & " as ACHCharge "
        sSQL &= ",GLCoDefaultCCReceiptMessage"
        sSQL &= " From tInvoice i (nolock)"
        sSQL &= " Left outer join tCompany c (nolock) on i.ClientKey = c.CompanyKey"
        sSQL &= " Left outer join tGLCompany glc (nolock) on i.GLCompanyKey = glc.GLCompanyKey"
        sSQL &= " Left outer join tUser u (nolock) on i.PrimaryContactKey = u.UserKey "
        sSQL &= " Left outer join tUser u2 (nolock) on c.BillingEmailContact = u2.UserKey "
        sSQL &= " Left outer join vUserName u3 (nolock) on i.PrimaryContactKey = u3.UserKey "
        sSQL &= " Left outer join vUserName u4(nolock) on c.BillingEmailContact = u4.UserKey "
        sSQL &= " Where InvoiceKey in (" & SafeKeyList(sInvoiceKeys) & ")"
        sSQL &= " Order By ContactKey, InvoiceNumber"

        oDB.RemoveParameters(False)
        dt = oDB.ExecuteDataTable(CommandType.Text, sSQL)

        ' The Status column is added after the query. Each row is converted to an ASObject so
        ' checkRowForErrors can judge it.
        If Not IsNothing(dt) Then
            dt.Columns.Add("Status", GetType(String))
            For Each dr In dt.Rows
                cash = getASObjectFromDataRow(dr, False)
                dr("Status") = checkRowForErrors(cash)
            Next
        End If

        addTable(dt, "table", "")

        setEndTime()
        Return response

    End Function

#End Region



End Class
End Namespace
