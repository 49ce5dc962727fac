' Handles the approval and general-ledger lifecycle of vendor invoices (vouchers): approval,
' rejection with notification e-mail, unapproval, posting and unposting, plus prebill accrual
' balances and order accrual details. Each public entry point calls initRequest first and returns
' the prepared response if that fails. Most then check access to the tVoucher row and read inputs
' from parms. They call stored procedures through the shared dataAccess object, whose parameter
' list is cleared with RemoveParameters before each new call so no earlier parameters leak into
' it. Successful state changes are logged through LogEvent and followed by voucherUpdatedRTN, and
' results placed in data are returned through setResponse.
Imports System.Data.SqlClient
Imports System.Web
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine


Namespace WJAPP.Modules.Purchasing


    Partial Public Class Voucher
        Inherits TransactionEntryBase
        Implements GALTEVIO.Framework.IValidation



        'private method to approve a voucher
        Private Function approve(voucherKey As Long) As Boolean

            Dim row As DataRow
            Dim SuperApproverKey As Long
            Dim SuperApprovalAmount As Decimal
            Dim MaxVoucherAmount As Decimal
            Dim voucherTotal As Decimal


            ' Chooses between two approval paths from company preferences. If a super approver
            ' other than the current user is configured and the voucher total exceeds the
            ' threshold, the voucher is written with status 2 under the super approver's key.
            ' Otherwise it is written with status 4 under the current user's key. For example,
            ' with super approver key 10, current user 5, threshold 1000 and total 1500, the
            ' status-2 path is taken; if the current user were 10, the status-4 path would be
            ' taken.
            SuperApproverKey = OverrideBlank(f.GetPreference(companyKey, "VoucherSuperApproverKey"), 0, "")

            ' Both amounts fall back to 0.0 when the preference is blank, so with no threshold
            ' configured any positive total takes the super approval path.
            SuperApprovalAmount = OverrideBlank(f.GetPreference(companyKey, "VoucherSuperMinLevel"), 0.0, "", 2)
            MaxVoucherAmount = OverrideBlank(f.GetPreference(companyKey, "VoucherMaxAmount"), 0.0, "", 2)

            ' A blank approver key becomes 0, which skips the super approval check entirely; an
            ' approver approving their own voucher also skips it.
            If OverrideBlank(SuperApproverKey, 0, "") > 0 And OverrideBlank(SuperApproverKey, 0, "") <> Me.userKey Then

                'check to see if this voucherTotal exceeds the SuperApprovalAmount

                dataAccess.RemoveParameters()
                dataAccess.AddParameter("@VoucherKey", voucherKey)
                ' The total is re-read from the database rather than taken from the request, so
                ' the threshold is compared against the stored voucher total.
                row = dataAccess.ExecuteDataRow(CommandType.StoredProcedure, "sptVoucherGet")

                voucherTotal = row("voucherTotal")

                ' Strictly greater than: a total equal to the threshold takes the ordinary
                ' status-4 path.
                If voucherTotal > SuperApprovalAmount Then
                    'this needs super approval


                    'check that the super approver has the correct rights
                    dataAccess.RemoveParameters()
                    dataAccess.AddParameter("@UserKey", SuperApproverKey)
                    dataAccess.AddParameter("@RightID", "purch_approvevoucher")
                    ' The rights check is run against the super approver's key, not the current
                    ' user's, because the voucher will be recorded as approved by the super
                    ' approver.
                    dataAccess.ExecNonQuery("sptUserGetRight")

                    ' A return value of 0 means the right was not found; the voucher is left
                    ' unchanged and False signals the failure to the caller.
                    If dataAccess.ReturnValue = 0 Then
                        appendError("The super approver does not the right to approve vouchers", "row")
                        Return False
                    End If

                    'code to approve voucher
                    dataAccess.RemoveParameters()
                    dataAccess.AddParameter("@VoucherKey", SqlDbType.Int, voucherKey)
                    dataAccess.AddParameter("@Status", SqlDbType.SmallInt, 2)
                    dataAccess.AddParameter("@ApprovedDate", Now.ToShortDateString)
                    ' The approval is recorded under the super approver's key, so the current
                    ' user's identity is not written by this call.
                    dataAccess.AddParameter("@UserKey", SqlDbType.Int, SuperApproverKey)
                    dataAccess.AddParameter("@ApprovalComments", DBNull.Value)
                    dataAccess.ExecNonQuery("sptVoucherUpdateStatus")
                    Return True
                End If
            End If

            'code to approve voucher
            dataAccess.RemoveParameters()
            dataAccess.AddParameter("@VoucherKey", SqlDbType.Int, voucherKey)
            ' Ordinary approval path, reached when no super approval applies.
            dataAccess.AddParameter("@Status", SqlDbType.SmallInt, 4)
            dataAccess.AddParameter("@ApprovedDate", Now.ToShortDateString)
            dataAccess.AddParameter("@UserKey", SqlDbType.Int, userKey)
            dataAccess.AddParameter("@ApprovalComments", DBNull.Value)
            dataAccess.ExecNonQuery("sptVoucherUpdateStatus")
            Return True

        End Function


        'public method to reject a voucher
        Public Function reject(request As ASObject) As ASObject

            Dim header As ASObject
            Dim voucherKey As Long
            Dim rejectionComments As String
            Dim project As Long
            Dim vendorID As String
            Dim projectNumberAndName As String
            Dim accountRow As DataRow
            Dim createdByUserKey As Long
            Dim submittedByUserKey As Long
            Dim userInfo As DataRow
            Dim vendorName As String
            Dim status As Integer
            Dim body As String
            Dim rejectNumber As String
            Dim senderEmail As String
            Dim rejectedBy As String
            Dim ee As EmailV2
            Dim resp As ASObject

            'init the reponse/request
            Dim success As Boolean = initRequest(request, True, False)
            If Not (success) Then
                Return response
            End If

            ' The voucher fields arrive nested under the "Voucher" entry of the request
            ' parameters, unlike the other methods, which read VoucherKey directly from parms.
            header = parms("Voucher")
            voucherKey = OverrideBlank(header("VoucherKey"), 0, "")

            If Not (checkAccess("tVoucher", voucherKey)) Then
                Return setResponseAccessDenied()
            End If

            ' A blank or missing key becomes 0 and is refused here, so no status update runs
            ' without a positive key.
            If voucherKey <= 0 Then
                Return setResponseAccessDenied()
            End If

            ' Rejection comments are optional; an empty value selects the shorter log and e-mail
            ' text below.
            rejectionComments = OverrideBlank(header("ApprovalComments"), "")
            body = ""
            rejectNumber = ""
            vendorID = ""
            projectNumberAndName = ""
            vendorName = ""

            dataAccess.RemoveParameters()
            dataAccess.AddParameter("@VoucherKey", voucherKey)
            accountRow = dataAccess.ExecuteDataRow(CommandType.StoredProcedure, "sptVoucherGet")

            If Not IsNothing(accountRow) Then
                'get the user keys of the users who created and submitted the invoice
                createdByUserKey = OverrideNull(accountRow("CreatedByKey"), 0)
                ' If the voucher row is not found, the creator and submitter keys stay 0 and the
                ' text fields stay empty, so the later user lookups and the e-mail step work with
                ' those defaults.
                submittedByUserKey = OverrideNull(accountRow("SubmittedByKey"), 0)
                rejectNumber = OverrideNull(accountRow("InvoiceNumber"), "")
                vendorID = OverrideNull(accountRow("VendorID"), "")
                project = OverrideNull(accountRow("ProjectKey"), 0)
                vendorName = OverrideNull(accountRow("VendorName"), "")
                ' The project label is built only for a positive project key, as "number - name".
                If project > 0 Then projectNumberAndName = OverrideNull(accountRow("ProjectNumber"), "") & " - " & OverrideNull(accountRow("ProjectName"), "")
            End If

            senderEmail = ""
            ' The creator's e-mail address is the primary notification recipient; it stays empty
            ' when no user row is returned.
            userInfo = f.GetUserRow(createdByUserKey)
            If Not IsNothing(userInfo) Then
                senderEmail = OverrideNull(userInfo.Item("Email"), "")
            End If

            rejectedBy = ""
            ' The rejecting user's address is used both as the sender and to suppress a message to
            ' oneself further down.
            userInfo = f.GetUserRow(Me.userKey)
            If Not IsNothing(userInfo) Then
                rejectedBy = OverrideNull(userInfo.Item("Email"), "")
            End If

            'code to reject voucher
            dataAccess.RemoveParameters()
            dataAccess.AddParameter("@VoucherKey", SqlDbType.Int, voucherKey)
            ' Status 3 is written with a null approval date and the rejection comments, under the
            ' current user's key.
            dataAccess.AddParameter("@Status", SqlDbType.SmallInt, 3)
            dataAccess.AddParameter("@ApprovedDate", DBNull.Value)
            dataAccess.AddParameter("@UserKey", SqlDbType.Int, userKey)
            dataAccess.AddParameter("@ApprovalComments", rejectionComments)
            dataAccess.ExecNonQuery("sptVoucherUpdateStatus")

            ' Example: invoice "A-17" with comments "wrong amount" gives "Vendor invoice A-17 was
            ' rejected with comments: wrong amount".
            If rejectionComments.Length > 0 Then
                body = "Vendor invoice " & rejectNumber & " was rejected with comments: " & rejectionComments
            Else
                body = "Vendor invoice " & rejectNumber & " was rejected."
            End If

            ' The event is logged after the status update, using the project key read from the
            ' voucher (0 when the row was missing).
            f.LogEvent(userKey, "Vendor Invoice", voucherKey, ACTION_REJECTED, project, body, rejectNumber, vendorID, 0)

            voucherUpdatedRTN(voucherKey)

            ' The status value returned to the client matches the code just written to the
            ' database.
            status = 3

            'send an email
            ee = New EmailV2(companyKey, Me.userKey)
            ' resp is passed to processEmailPage and carries the voucher key used to build the
            ' message page.
            resp = New ASObject
            resp("voucherKey") = voucherKey

            ' An e-mail is sent only when the creator has an address, that address differs from
            ' the rejecter's, and processEmailPage returns a positive value; otherwise the
            ' rejection still completes silently.
            If senderEmail.Length > 0 Then

                If Not senderEmail = rejectedBy Then

                    If ee.processEmailPage(EmailV2.EmailType.VoucherRejected, voucherKey, resp) > 0 Then

                        ' The subject is the localized prefix followed by the invoice number and a
                        ' closing parenthesis.
                        ee.subject = ee.localizeSubject("|36876|Your vendor invoice has been rejected (|", EmailV2.EmailType.VoucherRejected) & rejectNumber & ")"
                        ' When one user both created and submitted the invoice, a single recipient
                        ' is used; otherwise both addresses are joined with a comma.
                        If createdByUserKey = submittedByUserKey Then
                            ee.addTo(OverrideNull(senderEmail))
                        Else
                            Dim submittedByEmail As String = ""
                            userInfo = f.GetUserRow(submittedByUserKey)
                            If Not IsNothing(userInfo) Then
                                submittedByEmail = OverrideNull(userInfo.Item("Email"), "")
                            End If
                            ' If the submitter has no address, the joined string ends with a
                            ' trailing comma after the creator's address.
                            ee.addMultipleTo(OverrideNull(senderEmail) & "," & OverrideNull(submittedByEmail))
                        End If
                        ' The rejecting user's address becomes the sender, so replies go back to
                        ' the person who rejected.
                        ee.from = rejectedBy
                        ee.sendMail("approvals", "", 0, "", 0, True, True)

                    End If


                End If

            End If

            ' Status and comments are returned so the client can update its view without
            ' reloading.
            data.Add("status", status)
            data.Add("ApprovalComments", rejectionComments)

            ' The approval notification is skipped whenever any error was appended during the
            ' request.
            If Not errorsExist Then

                notificationApprovalStatusUpdate(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.VoucherApprovals, voucherKey, "rejected")

            End If

            Return setResponse()

        End Function


        'public method to unapprove a voucher
        Public Function unapprove(request As ASObject) As ASObject

            Dim voucherKey As Long
            Dim invoiceNumber As String
            Dim vendorID As String
            Dim row As DataRow
            Dim status As Integer
            Dim outcome As Long
            Dim project As Long

            'init the reponse/request
            Dim success As Boolean = initRequest(request, True, False)
            If Not (success) Then
                Return response
            End If

            ' Unlike reject, the key is read directly from parms rather than from a nested header
            ' object.
            voucherKey = OverrideBlank(parms("VoucherKey"), 0, "")

            If Not (checkAccess("tVoucher", voucherKey)) Then
                Return setResponseAccessDenied()
            End If

            invoiceNumber = ""
            vendorID = ""
            ' The status starts at 1 and is replaced by the stored status when the voucher row is
            ' found, so a failed unapprove reports the voucher's current status.
            status = 1

            'get the invoice no and the vendor id
            dataAccess.RemoveParameters()
            dataAccess.AddParameter("@VoucherKey", voucherKey)
            ' Invoice number, vendor ID and project are loaded before the unapprove call, because
            ' they are only needed for the log entry on success.
            row = dataAccess.ExecuteDataRow(CommandType.StoredProcedure, "sptVoucherGet")

            If Not IsNothing(row) Then
                invoiceNumber = OverrideNull(row("InvoiceNumber"), "")
                vendorID = OverrideNull(row("VendorID"), "")
                status = OverrideNull(row("Status"), 1)
                project = OverrideNull(row("ProjectKey"), 0)
            End If

            'init the request
            dataAccess.RemoveParameters()
            ' The parameter list is cleared first, so the unapprove procedure receives only the
            ' voucher key.
            dataAccess.AddParameter("@VoucherKey", SqlDbType.Int, voucherKey)

            'exec the request
            dataAccess.ExecNonQuery("sptVoucherUnApprove")

            ' A negative return value from the procedure means the unapprove was refused; zero or
            ' positive means it succeeded.
            outcome = dataAccess.ReturnValue
            If outcome < 0 Then
                ' Each recognised code from -1 to -6 is passed on as its number in text form for
                ' the client to interpret; any other negative value appends no error but still
                ' skips logging and the update.
                Select Case outcome
                    Case -1
                        appendError("-1", "row")
                    Case -2
                        appendError("-2", "row")
                    Case -3
                        appendError("-3", "row")
                    Case -4
                        appendError("-4", "row")
                    Case -5
                        appendError("-5", "row")
                    Case -6
                        appendError("-6", "row")
                End Select
            Else
                'log the unapprove event
                f.LogEvent(userKey, "Vendor Invoice", voucherKey, ACTION_UNAPPROVED, project, "Vendor invoice " & invoiceNumber & " was unapproved", invoiceNumber, vendorID, 0)

                'do a voucher updated
                voucherUpdatedRTN(voucherKey)
                ' After a successful unapprove the returned status is forced to 1, whatever status
                ' was read earlier.
                status = 1
            End If

            ' The client always receives a status, the stored one on failure or 1 on success.
            data.Add("status", status)

            Return setResponse()

        End Function


        'public method to post a voucher
        Public Function post(request As ASObject) As ASObject

            Dim voucherKey As Long
            Dim invoiceNumber As String
            Dim glCompanyKey As Long
            Dim vendorID As String


            'init the reponse/request
            Dim success As Boolean = initRequest(request, True, False)
            If Not (success) Then
                Return response
            End If

            voucherKey = OverrideBlank(parms("VoucherKey"), 0, "")

            If Not (checkAccess("tVoucher", voucherKey)) Then
                Return setResponseAccessDenied()
            End If

            ' Invoice number, vendor ID and GL company come from the client's header object, not
            ' from the database, and are used only for the closing-date lookup and the log entry.
            invoiceNumber = OverrideBlank(parms("header")("InvoiceNumber"))
            vendorID = OverrideBlank(parms("header")("VendorID"))
            glCompanyKey = OverrideBlank(parms("header")("GLCompanyKey"), 0, "")

            ' Delegates to the private overload, which records any posting failure with
            ' appendError, so setResponse carries the result.
            post(voucherKey, invoiceNumber, glCompanyKey, vendorID)

            Return setResponse()

        End Function


        'private method to post a voucher that callers of this class can call directly
        Private Sub post(voucherKey As Long, invoiceNumber As String, glCompanyKey As Long, Optional vendorID As String = "")

            Dim row As DataRow
            Dim closingDate As String
            Dim culture As Long

            ' The company preference row supplies the culture used to format dates, defaulting to
            ' 1033 when null.
            row = f.GetPreferenceRow(companyKey)
            culture = OverrideNull(row("Culture"), 1033)

            ' Per-company closing dates are used only when the preference flag is 1 and a positive
            ' GL company key was given; otherwise the global closing date applies.
            If OverrideNull(row("MultiCompanyClosingDate"), 0) = 1 And glCompanyKey > 0 Then

                'code to get the closing date per company
                row = f.GetGLCompanyRow(glCompanyKey)
                closingDate = OverrideNull(row("GLCloseDate"), "")

            Else    'code to get the global closing date
                ' The global closing date is read from the preference row loaded above; the
                ' per-company branch reads it from the GL company row instead.
                closingDate = OverrideNull(row("GLClosedDate"), "")
            End If

            ' Any exception from the posting call is caught and turned into a row error, so
            ' callers continue to setResponse instead of failing.
            Try

                'exec the post transaction proc
                dataAccess.RemoveParameters()
                dataAccess.AddParameter("@CompanyKey", companyKey)
                dataAccess.AddParameter("@VoucherKey", voucherKey)
                dataAccess.AddParameter("@UserKey", userKey)
                ' The closing date is not passed to the posting procedure; it is used only to word
                ' the error message if posting is refused.
                dataAccess.ExecNonQuery("spGLPostVoucher")
                If dataAccess.ReturnValue < 0 Then
                    ' The negative return code and the localized closing date are turned into a
                    ' readable message by GetPostingErrorMessage.
                    appendError(f.GetPostingErrorMessage("VOUCHER", dataAccess.ReturnValue, ToLocalDate(closingDate, culture)), "row")
                Else
                    ' The log entry and voucher update run only after a non-negative return, so a
                    ' refused post leaves no "posted" event.
                    f.LogEvent(userKey, "Vendor Invoice", voucherKey, ACTION_POSTED, 0, "Vendor Invoice " & invoiceNumber & " was posted", invoiceNumber, vendorID, 0)
                    voucherUpdatedRTN(voucherKey)
                End If

            Catch ex As Exception

                'handle the error
                appendError(ex.Message, "row")

            End Try

        End Sub


        'public method to unpost a voucher
        Public Function unpost(request As ASObject) As ASObject

            Dim voucherKey As Long
            Dim invoiceNumber As String
            Dim vendorID As String
            Dim row As DataRow
            Dim closingDate As String
            Dim glCompanyKey As Long
            Dim culture As Long
            Dim functionLocal As GALTEVIO.Framework.Functions
            Dim view As DataView
            Dim drv As DataRowView
            Dim message As String

            'init the response/request
            Dim success As Boolean = initRequest(request, True, False)
            If Not (success) Then
                Return response
            End If

            'get the voucher key
            voucherKey = OverrideBlank(parms("VoucherKey"), 0, "")

            If Not (checkAccess("tVoucher", voucherKey)) Then
                Return setResponseAccessDenied()
            End If

            ' A separate Functions instance is created here and used for the preference, GL
            ' company and log calls in this method, instead of the shared f.
            functionLocal = New GALTEVIO.Framework.Functions

            invoiceNumber = OverrideBlank(parms("header")("InvoiceNumber"))
            vendorID = OverrideBlank(parms("header")("VendorID"))
            glCompanyKey = OverrideBlank(parms("header")("GLCompanyKey"), 0, "")

            'check if any payments are applied to a credit card charge that is posted
            dataAccess.RemoveParameters()
            dataAccess.AddParameter("@VoucherKey", SqlDbType.Int, voucherKey)
            ' The validation procedure returns one row per payment that blocks the unpost; an
            ' empty or missing view lets the unpost go ahead.
            view = dataAccess.ExecuteDataView("spGLValidateUnpostVoucher")
            If Not view Is Nothing Then
                ' Any blocking row ends the request before unposting, returning only the error
                ' message.
                If view.Count > 0 Then
                    message = "The following payments applied to a credit card charge are posted: "
                    ' Example: check numbers 1001 and 1002 give "... are posted: 1001, 1002, they
                    ' must first be unposted before unposting the vendor invoice".
                    For Each drv In view
                        message = message & OverrideNull(drv("CheckNumber"), "") & ", "
                    Next
                    message = message & "they must first be unposted before unposting the vendor invoice"
                    appendError(message, "row")
                    Return setResponse()
                End If
            End If

            ' The closing date is only needed for the -3 error message below; it is chosen the
            ' same way as in the private post method.
            row = functionLocal.GetPreferenceRow(companyKey)
            culture = OverrideNull(row("Culture"), 1033)

            If OverrideNull(row("MultiCompanyClosingDate"), 0) = 1 And glCompanyKey > 0 Then

                'code to get the closing date per company
                row = functionLocal.GetGLCompanyRow(glCompanyKey)
                closingDate = OverrideNull(row("GLCloseDate"), "")

            Else    'code to get the global closing date
                closingDate = OverrideNull(row("GLClosedDate"), "")
            End If

            'exec the unpost transaction proc
            dataAccess.RemoveParameters()
            dataAccess.AddParameter("@VoucherKey", voucherKey)
            dataAccess.AddParameter("@UserKey", userKey)
            ' The company key is not passed here, unlike the posting procedure, which takes it.
            dataAccess.ExecNonQuery("spGLUnPostVoucher")

            ' Only -4 and -3 have messages; any other negative value appends no error but still
            ' prevents logging below.
            Select Case dataAccess.ReturnValue
                Case -4
                    appendError("This vendor invoice can not be unposted because a GL transaction has been cleared", "row")
                Case -3
                    appendError("This vendor invoice can not be unposted prior to the GL closing date of " & ToLocalDate(closingDate, culture), "row")
            End Select

            ' Logging and the voucher update happen only when the procedure did not return a
            ' negative code.
            If dataAccess.ReturnValue >= 0 Then
                'log the event
                functionLocal.LogEvent(userKey, "Vendor Invoice", voucherKey, ACTION_UNPOSTED, 0, "Vendor Invoice " & invoiceNumber & " was unposted", invoiceNumber, vendorID, 0)

                'do a voucher updated
                voucherUpdatedRTN(voucherKey)

            End If

            Return setResponse()

        End Function


        ''' <summary>
        ''' Returns accrued order detail report rows for the options sent by the client, and on the
        ''' first load also adds package setup data for the accrued order detail table.
        ''' </summary>
        Public Function runAPAccruedOrderDetail(request As ASObject) As ASObject

            Dim SQLOptional As String = ""
            Dim SQLOptionalJoins As String = ""
            ' These extra columns are handed to packageSetup along with the table name when the
            ' package is first set up.
            Dim SQLOptionalColumns As String = "GLClosedDate," +
                "POPrebillAccrualAccountKey," +
                "POPrebillAccrualAccountNumber," +
                "POPrebillAccrualAccountName," +
                "MediaPrebillAccrualAccountKey," +
                "MediaPrebillAccrualAccountNumber," +
                "MediaPrebillAccrualAccountName"

            Dim sqlTable As String = "accruedOrderDetail"


            Dim success As Boolean = initRequest(request, True, False)
            If Not (success) Then
                Return response
            End If

            ' Package setup runs only while loaded("loaded") is false, so later requests skip it
            ' and fetch only report data.
            If Not (loaded("loaded")) Then
                packageSetup(data, SQLOptional, SQLOptionalJoins, SQLOptionalColumns, sqlTable)
            End If

            Dim options As ASObject = parms("options")
            Dim report As New GALTEVIO.Reports.StandardReports.APAccruedOrderDetail
            ' The report is filtered by the client-supplied options plus the current company and
            ' user.
            Dim view As DataView = report.getData(options, companyKey, userKey)
            ' The view is converted to a table so it can be returned under "orders".
            data.Add("orders", view.ToTable)

            Return setResponse()

        End Function


        'public method to get the account balance
        Public Function orderGetAccrualAccountBalance(request As ASObject) As ASObject

            Dim functionLocal As GALTEVIO.Framework.Functions
            Dim row As DataRow
            Dim glCompanyKey As Long
            Dim asOfDate As String
            Dim sql As String
            Dim balance As Double
            Dim mediaBalance As Double
            Dim accountKey As Long
            Dim mediaAccountKey As Long


            'init the reponse/request
            Dim success As Boolean = initRequest(request, True, False)
            If Not (success) Then
                Return response
            End If

            functionLocal = New GALTEVIO.Framework.Functions

            ' A missing GL company key becomes -1, which is not positive, so the balances then
            ' cover all GL companies.
            glCompanyKey = OverrideBlank(parms("GLCompanyKey"), -1, "")
            asOfDate = OverrideBlank(parms("AsOfDate"))

            'get the prebill accrual account
            row = functionLocal.GetPreferenceRow(companyKey)
            ' Both accrual account keys come from company preferences; a blank key becomes 0.
            accountKey = OverrideBlank(row("POPrebillAccrualAccountKey"), 0, "")
            mediaAccountKey = OverrideBlank(row("MediaPrebillAccrualAccountKey"), 0, "")

            'get the balance
            sql = "select sum(HCredit - HDebit) from tTransaction (nolock) where GLAccountKey = " & accountKey
            ' The company filter is added only for a positive key.
            If glCompanyKey > 0 Then sql = sql & " and GLCompanyKey = " & glCompanyKey
            ' The as-of date is passed as a parameter and includes transactions on that date;
            ' credits minus debits means, for example, credits of 500 and debits of 200 give a
            ' balance of 300.
            sql = sql & " and TransactionDate <= @AsOfDate "
            dataAccess.RemoveParameters()
            dataAccess.AddParameter("@AsOfDate", asOfDate)
            ' SUM returns null when no transactions match, and that null falls back to 0.0 here.
            balance = OverrideNull(dataAccess.ExecScalar(CommandType.Text, sql), 0.0, 2)

            'get the media balance
            sql = "select sum(HCredit - HDebit) from tTransaction (nolock) where GLAccountKey = " & mediaAccountKey
            If glCompanyKey > 0 Then sql = sql & " and GLCompanyKey = " & glCompanyKey
            sql = sql & " and TransactionDate <= @AsOfDate "
            ' No RemoveParameters call precedes this query, so the @AsOfDate parameter added for
            ' the first query is reused by the second.
            mediaBalance = OverrideNull(dataAccess.ExecScalar(CommandType.Text, sql), 0.0, 2)

            'add the totals to the data
            data("balance") = balance
            ' Both balances are returned together, so the client receives the ordinary and the
            ' media accrual totals in one response.
            data("mediaBalance") = mediaBalance

            Return setResponse()

        End Function


        'public method to get the accrual details of an order
        Public Function orderGetAccrualDetails(request As ASObject) As ASObject

            Dim orderKey As Long
            Dim asOfDate As String
            Dim IODateRange As Long
            Dim IOBeginDate As String
            Dim IOEndDate As String
            Dim BCDateRange As Long
            Dim BCBeginDate As String
            Dim BCEndDate As String
            Dim accrualSet As DataSet

            'init the reponse/request
            Dim success As Boolean = initRequest(request, True, False)
            ' The order key and date bounds below come straight from parms; no access check runs
            ' for the order here.
            If Not (success) Then Return response

            'get the params
            orderKey = OverrideBlank(parms("PurchaseOrderKey"), 0, "")
            asOfDate = OverrideBlank(parms("AsOfDate"), "")
            IODateRange = OverrideBlank(parms("IODateRange"), 0, "")
            IOBeginDate = OverrideBlank(parms("IOBeginDate"), "")
            IOEndDate = OverrideBlank(parms("IOEndDate"), "")
            BCDateRange = OverrideBlank(parms("BCDateRange"), 0, "")
            BCBeginDate = OverrideBlank(parms("BCBeginDate"), "")
            BCEndDate = OverrideBlank(parms("BCEndDate"), "")

            'get the dataset
            dataAccess.RemoveParameters()
            dataAccess.AddParameter("@PurchaseOrderKey", orderKey)

            ' DBValue is applied to the date text before it is passed; the same treatment is used
            ' for the range bounds below.
            dataAccess.AddParameter("@AsOfDate", DBValue(asOfDate))

            ' Each date-range pair is sent only when its flag is nonzero; with a zero flag the
            ' procedure receives no begin or end date for that range.
            If IODateRange <> 0 Then
                dataAccess.AddParameter("@IOBeginDate", DBValue(IOBeginDate))
                dataAccess.AddParameter("@IOEndDate", DBValue(IOEndDate))
            End If

            ' The BC range works the same way as the IO range above and is controlled by its own
            ' flag.
            If BCDateRange <> 0 Then
                dataAccess.AddParameter("@BCBeginDate", DBValue(BCBeginDate))
                dataAccess.AddParameter("@BCEndDate", DBValue(BCEndDate))
            End If

            ' The procedure's first result set is read as order details and its second as accrual
            ' details.
            accrualSet = dataAccess.ExecuteDataset("sptTransactionOrderAccrualGetDetail")

            'add the orderdetails table to the data
            Me.addTable(accrualSet.Tables(0), "orderdetails")
            ' Both tables are added to the response under fixed names, in the same order as the
            ' result sets.
            Me.addTable(accrualSet.Tables(1), "accrualdetails")

            Return setResponse()

        End Function

    End Class
End Namespace
