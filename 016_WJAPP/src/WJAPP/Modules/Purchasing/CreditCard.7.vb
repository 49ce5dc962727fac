' Handles credit card charge requests from the remote client: deleting a charge line, working out
' billable amounts for detail lines, submitting a charge for approval, setting its approver and
' approving it. Public handlers start with initRequest, read keys from parms, run stored
' procedures or SQL through the shared helper d, and end with setResponse, which returns what was
' put in data along with any appended errors. Each command is preceded by RemoveParameters so
' parameters from the earlier command are not sent again. orderCalcAmountToBill gives a per-line
' amount that orderCalcAmountoBillOnApplied writes back through a temp table on a connection held
' open across statements. The approval paths read Posted and Status back through
' getPostedAndStatus to decide which events to log.
Imports System.Data.SqlClient
Imports Google.Ads.Common
Imports System.Math
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Purchasing
Partial Public Class CreditCard
    Inherits RemoteObjectHandler
    Implements IValidation


    'Vendor Credit Card Helpers


    Public Function deleteVoucherCC(request As ASObject) As ASObject
        ' When initRequest fails, the prepared response goes back unchanged and no parameters are
        ' read.
        If (Not initRequest(request)) Then Return response

        Dim voucherCCKey As Long = u.OverrideBlank(parms("VoucherCCKey"))
        Dim voucherKey As Long = u.OverrideBlank(parms("VoucherKey"), 0)

        ' Delete row from tVoucherCC (credit card)
        d.RemoveParameters()
        d.AddParameter("@VoucherCCKey", voucherCCKey)
        d.AddParameter("@VoucherKey", voucherKey)
        ' A failed delete only appends an error; the rollup and reload below still run, so the
        ' client gets the current header and summary either way.
        Try
            d.ExecNonQuery(System.Data.CommandType.StoredProcedure, "sptVoucherCCDelete", True)
        Catch ex As Exception
            appendError("Error deleting vendor invoice", "row")
        End Try

        'Recalc header amounts
        d.RemoveParameters()
        d.AddParameter("@VoucherKey", voucherKey)
        ' The rollup runs after the delete so the header totals no longer count the removed row.
        d.ExecNonQuery(System.Data.CommandType.StoredProcedure, "sptVoucherRollupAmounts", True)
        ' sptVoucherGet is called without RemoveParameters, so it uses the @VoucherKey added for
        ' the rollup; clearing parameters between these calls would leave it with no key.
        data.Add("header", getASObjectFromDataRow(d.ExecuteDataRow("sptVoucherGet")))
        data.Add("summary", loadBottomSummary(voucherKey))

        Return setResponse()
    End Function

    ''' <summary>
    ''' Copies the row into item2 under one set of keys, then picks the amount to bill from BillAt.
    ''' Quantities and rates are passed 4 and money 2 as the digits argument. Example with nothing
    ''' billed yet: PGrossAmount 110, PTotalCost 100 and BillAt 2 give 10. A BillAt other than 0, 1
    ''' or 2 leaves 0.
    ''' </summary>
    Private Function orderCalcAmountToBill(item As DataRow, isOpen As Boolean) As Double
        Dim amtToBill As Double = 0
        Dim item2 As New ASObject
        If Not isOpen Then
            Dim Quantity As Double = u.OverrideNull(item.Item("Quantity"), 0D, 4)
            item2.Item("Quantity") = u.OverrideNull(item.Item("Quantity"), 0D, 4)
            item2.Item("UnitCost") = u.OverrideNull(item.Item("UnitCost"), 0D, 4)
            item2.Item("TotalCost") = u.OverrideNull(item.Item("TotalCost"), 0D, 2)
            item2.Item("PTotalCost") = u.OverrideNull(item.Item("PTotalCost"), 0D, 2)
            item2.Item("Markup") = u.OverrideNull(item.Item("Markup"), 0D, 4)
            item2.Item("UnitRate") = u.OverrideNull(item.Item("UnitRate"), 0D, 4)
            item2.Item("PGrossAmount") = u.OverrideNull(item.Item("PGrossAmount"), 0D, 2)
            item2.Item("LastVoucher") = u.OverrideNull(item.Item("LastVoucher"), 0L)
            item2.Item("POTotalCost") = u.OverrideNull(item.Item("POTotalCost"), 0D, 2)
            item2.Item("POAmountBilled") = u.OverrideNull(item.Item("POAmountBilled"), 0D, 2)
            item2.Item("POOtherAppliedTotalCost") = u.OverrideNull(item.Item("POOtherAppliedCost"), 0D, 2)
            item2.Item("POOtherAppliedPTotalCost") = u.OverrideNull(item.Item("POOtherAppliedPTotalCost"), 0D, 2)
            item2.Item("POOtherAppliedBillableCost") = u.OverrideNull(item.Item("POOtherAppliedBillableCost"), 0D, 2)
            item2.Item("BillAt") = u.OverrideNull(item.Item("BillAt"), 0L)
        Else
            ' Open lines use their own columns (OpenQuantity, OpenNet, CloseLine, AmountBilled,
            ' Applied*) under the same keys, so the calculation below serves both cases.
            item2.Item("Quantity") = u.OverrideNull(item.Item("OpenQuantity"), 0D, 4)
            item2.Item("UnitCost") = u.OverrideNull(item.Item("UnitCost"), 0D, 4)
            item2.Item("TotalCost") = u.OverrideNull(item.Item("OpenNet"), 0D, 2)
            item2.Item("PTotalCost") = u.OverrideNull(item.Item("PTotalCost"), 0D, 2)
            item2.Item("Markup") = u.OverrideNull(item.Item("Markup"), 0D, 4)
            item2.Item("UnitRate") = u.OverrideNull(item.Item("UnitRate"), 0D, 4)
            item2.Item("PGrossAmount") = u.OverrideNull(item.Item("PGrossAmount"), 0D, 2)
            item2.Item("LastVoucher") = u.OverrideNull(item.Item("CloseLine"), 0L)
            item2.Item("POTotalCost") = u.OverrideNull(item.Item("TotalCost"), 0D, 2)
            item2.Item("POAmountBilled") = u.OverrideNull(item.Item("AmountBilled"), 0D, 2)
            item2.Item("POOtherAppliedTotalCost") = u.OverrideNull(item.Item("AppliedCost"), 0D, 2)
            item2.Item("POOtherAppliedPTotalCost") = u.OverrideNull(item.Item("AppliedPTotalCost"), 0D, 2)
            item2.Item("POOtherAppliedBillableCost") = u.OverrideNull(item.Item("AppliedBillableCost"), 0D, 2)
            item2.Item("BillAt") = u.OverrideNull(item.Item("BillAt"), 0L)
        End If

        Dim lastLine As Boolean = False
        ' With nothing billed on the PO, this line is billed in full by its BillAt rule and the
        ' cap checks are skipped.
        If item2.Item("POAmountBilled") = 0 Then    ' nothing has been billed
            Select Case item2.Item("BillAt")
                Case 0 : amtToBill = item2.Item("PGrossAmount")
                Case 1 : amtToBill = item2.Item("PTotalCost")
                Case 2 : amtToBill = item2.Item("PGrossAmount") - item2.Item("PTotalCost")
            End Select
        Else    ' Something has already been billed, see if we hit the cap
            If item2.Item("LastVoucher") = 1 Then lastLine = True
            If Abs(item2.Item("TotalCost") + item2.Item("POOtherAppliedTotalCost")) > Abs(item2.Item("POTotalCost")) Then lastLine = True ' If the amount PO amount remaining is negative then this line is complete, so set it to true 
            If lastLine Then
                ' we have hit the cap, so add only the remaining
                Select Case item2.Item("BillAt")
                    ' On the last line only the remainder is billed. Example: applied billable 70,
                    ' gross 40, already billed 80 gives 30.
                    Case 0 : amtToBill = item2.Item("POOtherAppliedBillableCost") + item2.Item("PGrossAmount") - item2.Item("POAmountBilled")
                    Case 1 : amtToBill = item2.Item("POOtherAppliedPTotalCost") + item2.Item("PTotalCost") - item2.Item("POAmountBilled")
                    Case 2 : amtToBill = item2.Item("POOtherAppliedBillableCost") - item2.Item("POOtherAppliedPTotalCost") + item2.Item("PGrossAmount") - item2.Item("PTotalCost") - item2.Item("POAmountBilled")
                End Select
            Else
                ' Once part of the PO is billed, lines before the last one bill nothing.
                amtToBill = 0
            End If
        End If
        ' The result is passed through OverrideBlank with a 0 default and 2 digits, as the money
        ' values above.
        amtToBill = u.OverrideBlank(amtToBill, 0D, "", 2)

        Return amtToBill
    End Function

    ''' <summary>
    ''' Recomputes BillableCost for each non-labor detail line of one voucher. All errors are
    ''' swallowed, so the caller gets no sign of failure.
    ''' </summary>
    Private Sub orderCalcAmountoBillOnApplied(voucherKey As Long)
        Try
            'Get the selected invoice's voucher detail lines
            d.RemoveParameters()
            d.AddParameter("@VoucherKey", voucherKey)
            ' The detail lines are read first, before auto-close is switched off.
            Dim vdDT As DataTable = d.ExecuteDataTable("sptVoucherDetailGetList")

            'Do outside of the row object so we can run an SP that uses a temp table
            d.AutoCloseConnection = False

            'Create the temp table
            Dim sql = "create table #billablecost (VoucherDetailKey int null, BillableCost money null)"
            ' A #temp table exists only on the session that created it, so the connection must
            ' stay open from this statement through the update; otherwise the inserts and the
            ' update would not find #billablecost.
            d.RemoveParameters()
            d.ExecNonQuery(System.Data.CommandType.Text, sql, True)

            'Populate the temp table with the correct billable amounts
            For Each row As DataRow In vdDT.Rows
                ' Labor lines get no temp row, so the join in the update leaves their BillableCost
                ' unchanged.
                If u.OverrideNull(row("ShortDescription"), "") <> LABOR_LINE_DESC Then  'Skip if this is a labor line
                    Dim amt As Double = orderCalcAmountToBill(row, False)
                    sql = "insert #billablecost(VoucherDetailKey, BillableCost) "
                    ' Values are concatenated into the SQL text; a missing VoucherDetailKey
                    ' becomes 0 and so matches no detail line.
                    sql += " values ( " & u.OverrideNull(row("VoucherDetailKey"), 0) & ", " & amt & ")"
                    d.ExecNonQuery(System.Data.CommandType.Text, sql, True)
                End If
            Next

            'Update the bill field
            sql = "update tVoucherDetail "
            sql += " set tVoucherDetail.BillableCost = b.BillableCost "
            sql += " from #billablecost b "
            ' The update is limited to this voucher and joined on VoucherDetailKey, so only lines
            ' given a temp row are changed.
            sql += " where tVoucherDetail.VoucherKey = " & voucherKey
            sql += " and tVoucherDetail.VoucherDetailKey = b.VoucherDetailKey "
            d.ExecNonQuery(System.Data.CommandType.Text, sql, True)

            ' If any statement above throws, this line is skipped and the Catch ignores the error;
            ' the assignment after End Try restores auto-close in that case.
            d.AutoCloseConnection = True
        Catch ex As Exception
            'nothing
        End Try

        'Close connection just in case we didn't already
        d.AutoCloseConnection = True

    End Sub

    ''' <summary>
    ''' Marks the charge Submitted with a null approved date, records the submitter and comments,
    ''' then notifies and optionally emails the approver, and always logs the event.
    ''' </summary>
    Public Function submitForApproval(request As ASObject) As ASObject
        If (Not initRequest(request)) Then Return response

        Dim row As DataRow
        Dim subMailData As New ASObject
        Dim email As New EmailV2(companyKey, userKey)
        Dim cMailData As New ASObject
        Dim firstApprover As String


        Dim voucherKey As Long = u.OverrideBlank(parms("VoucherKey"), 0)

        Dim prefObj As ASObject = (u.getASObjectFromDataRow(f.GetPreferenceRow(companyKey)))
        ' An email goes to the approver only when the company preference SendCCApproverEmail is 1.
        Dim sendEmail As Long = u.OverrideBlank(prefObj("SendCCApproverEmail"), 0)

        ' check permissions
        If Not checkAccess("tVoucher", voucherKey, "purch_usecreditcard") Then Return setResponseAccessDenied()

        ' The access check above comes before any update, so a denied user changes nothing.
        Dim approvalComments As String = u.OverrideBlank(parms("ApprovalComments"))
        d.RemoveParameters()
        d.AddParameter("@VoucherKey", SqlDbType.Int, voucherKey)
        d.AddParameter("@Status", SqlDbType.SmallInt, Utilities.ApprovalStatus.Submitted)
        d.AddParameter("@ApprovedDate", DBNull.Value)
        d.AddParameter("@UserKey", SqlDbType.Int, userKey)
        d.AddParameter("@ApprovalComments", approvalComments)
        d.AddParameter("@SubmittedByKey", SqlDbType.Int, userKey)
        d.ExecNonQuery("sptVoucherUpdateStatus")

        d.RemoveParameters()
        d.AddParameter("@VoucherKey", voucherKey)
        ' The voucher is read after the status update; its ApprovedByKey decides whether anyone is
        ' notified.
        Dim dr As DataRow = d.ExecuteDataRow(System.Data.CommandType.StoredProcedure, "sptVoucherGet")
        Dim invoice As String = u.OverrideNull(dr.Item("InvoiceNumber"))
        Dim vendorName As String = u.OverrideNull(dr.Item("VendorID"))
        Dim approvedByKey As Long = u.OverrideNull(dr.Item("ApprovedByKey"), 0)

        d.RemoveParameters()
        d.AddParameter("@VoucherKey", voucherKey)
        ' A second read of the same voucher feeds BoughtFrom and InvoiceNumber to the email.
        row = d.ExecuteDataRow("sptVoucherGet")

        ' Without an approver set, no notification or email goes out, but the event below is still
        ' logged.
        If approvedByKey > 0 Then
            ' broadcast update to event queue
            u.notificationCountUpdate(companyKey, userKey, Utilities.NotificationType.Purchasing_Credit_Card, voucherKey, approvedByKey)
            u.publishAPINotification(companyKey, userKey, Utilities.NotificationType.Purchasing_Credit_Card, voucherKey, approvedByKey)
            With email
                If sendEmail = 1 Then
                    subMailData.Item("aid") = "purchasing.creditcards.edit"
                    ' Get first approver email 
                    Dim userRow As DataRow = f.GetUserRow(approvedByKey)
                    firstApprover = u.OverrideNull(userRow.Item("Email"))
                    subMailData.Item("approverKey") = u.OverrideNull(approvedByKey, 0L)
                    cMailData.Item("vendorName") = row.Item("BoughtFrom")
                    cMailData.Item("invoiceNumber") = row.Item("InvoiceNumber")
                    ' The email is addressed and sent only when processEmailPage returns a
                    ' positive value.
                    If .processEmailPage(EmailV2.EmailType.CreditCard_Approve, voucherKey, subMailData, False, cMailData) > 0 Then
                        .addTo(firstApprover)
                        .from = userEmail
                        ' The subject is two localized fragments with the invoice number between
                        ' them.
                        .subject = .localizeSubject("|45911|Credit Card Charge |", EmailV2.EmailType.CreditCard_Approve) & invoice &
                                   .localizeSubject("|45912| has been generated for your review|", EmailV2.EmailType.CreditCard_Approve)
                        .sendMail()
                    End If
                End If
            End With
        End If

        ' The comment clause is added to the log text only when comments are not empty.
        f.LogEvent(companyKey, userKey, "Credit Card Charge", voucherKey, ACTION_SUBMITTED, 0, "Credit Card Charge " & invoice & " was submitted for approval" & IIf(approvalComments.Length > 0, " with this comment: " & approvalComments, ""), invoice, vendorName)

        Return setResponse()
    End Function

    Public Function setApprover(request As ASObject) As ASObject
        If (Not initRequest(request)) Then Return response

        Dim voucherKey As Long = u.OverrideBlank(parms("VoucherKey"), 0)
        ' A blank ApprovedByKey becomes 0, which is written to the voucher as it is.
        Dim approvedByKey As Long = u.OverrideBlank(parms("ApprovedByKey"), 0)

        ' check permissions
        If Not checkAccess("tVoucher", voucherKey, "purch_usecreditcard") Then Return setResponseAccessDenied()

        Dim sql As String = "update tVoucher set ApprovedByKey = " & approvedByKey & " where VoucherKey = " & voucherKey
        d.RemoveParameters()
        d.ExecNonQuery(System.Data.CommandType.Text, sql, True)

        Return setResponse()

    End Function

    ''' <summary>
    ''' Reads Posted and Status into the ByRef arguments; when no row comes back they keep whatever
    ''' the caller passed, which is 0 for the callers' undeclared Integers.
    ''' </summary>
    Private Sub getPostedAndStatus(voucherKey As Long, ByRef posted As Integer, ByRef status As Integer)
        Dim sql As String
        d.RemoveParameters()
        sql = "select Posted, Status from tVoucher (nolock) where VoucherKey = " & voucherKey
        Dim row As DataRow = d.ExecuteDataRow(System.Data.CommandType.Text, sql)
        If d.Populated Then
            ' The column name comes from ACTION_POSTED, the same constant used as the data key in
            ' approve.
            posted = u.OverrideNull(row(ACTION_POSTED), 0)
            status = u.OverrideNull(row("Status"), 0)
        End If
    End Sub

    Public Function approve(request As ASObject) As ASObject
        If (Not initRequest(request)) Then Return response

        ' check permissions
        If Not checkAccess("tVoucher", u.OverrideBlank(parms("VoucherKey"), 0), "purch_approvecreditcardcharge") Then Return setResponseAccessDenied()

        ' The access check above reads VoucherKey from parms separately, with the same 0 default.
        Dim voucherKey As Long = u.OverrideBlank(parms("VoucherKey"), 0)
        Dim approvalComments As String = u.OverrideBlank(parms("ApprovalComments"), "")
        Dim fromUI As Boolean = u.OverrideBlank(parms("FromUI"), False)
        Dim status As Integer
        Dim posted As Integer
        Dim invoiceNum As String = ""
        Dim vendorId As String = ""

        ' Get invoice number and vendor for event logging
        d.RemoveParameters()
        d.AddParameter("@VoucherKey", voucherKey)
        ' Invoice number and vendor are read before the update and stay empty if the voucher row
        ' is missing.
        Dim r As DataRow = d.ExecuteDataRow(System.Data.CommandType.StoredProcedure, "sptVoucherGet")
        If Not (IsNothing(r)) Then
            invoiceNum = u.OverrideNull(r("InvoiceNumber"), "")
            vendorId = u.OverrideNull(r("VendorID"), "")
        End If

        d.RemoveParameters()
        d.AddParameter("@VoucherKey", SqlDbType.Int, voucherKey)
        d.AddParameter("@Status", SqlDbType.SmallInt, Utilities.ApprovalStatus.Approved)
        ' The approved date is sent as the server's current date in short date text.
        d.AddParameter("@ApprovedDate", Now.ToShortDateString)
        d.AddParameter("@UserKey", SqlDbType.Int, userKey)
        d.AddParameter("@ApprovalComments", approvalComments)
        d.ExecNonQuery("sptVoucherUpdateStatus")

        ' A negative return value from the status procedure becomes an error; calls from the UI
        ' also pass the voucher key and the creditCardApprovals context.
        If d.ReturnValue < 0 Then
            If fromUI Then
                appendError(d.ReturnValue, "row", voucherKey, "creditCardApprovals")
            Else
                appendError(d.ReturnValue, "row", "", "")
            End If
        End If

        ' Status and Posted are read back from tVoucher rather than assumed, so the events logged
        ' below match what was stored.
        getPostedAndStatus(voucherKey, posted, status)

        If status = Utilities.ApprovalStatus.Approved Then f.LogEvent(companyKey, userKey, "Credit Card Charge", voucherKey, ACTION_APPROVED, 0, "Credit Card Charge " & invoiceNum & " was approved" & IIf(approvalComments.Length > 0, " with this comment: " & approvalComments, ""), invoiceNum, vendorId)

        If posted = 1 Then f.LogEvent(companyKey, userKey, "Credit Card Charge", voucherKey, ACTION_POSTED, 0, "Credit Card Charge " & invoiceNum & " was posted", invoiceNum, vendorId)

        data.Item("ApprovalComments") = approvalComments
        data.Item(ACTION_POSTED) = posted
        data.Item("Status") = status

        ' The approval notification is published only when no error was appended during this
        ' request.
        If Not errorsExist Then
            ' broadcast update to event queue
            u.notificationApprovalStatusUpdate(companyKey, userKey, Utilities.NotificationType.Purchasing_Credit_Card, voucherKey, "approved", False)
        End If
        Return setResponse()
    End Function

    Private Sub approveAndPost(voucherKey As Long)
        ' This local f hides the class member f, and logging goes through a DBSession loaded for
        ' the current user.
        Dim f As New Functions
        Dim appDBsession As New GALTEVIO.Framework.DBSession
        appDBsession.Load("user", userKey)

        Dim invoiceNum As String = ""
        Dim vendorId As String = ""
        Dim r As DataRow
        Dim approvalComments As String = u.OverrideBlank(parms("ApprovalComments"), "")

        d.RemoveParameters()
        d.AddParameter("@VoucherKey", voucherKey)
        r = d.ExecuteDataRow(System.Data.CommandType.StoredProcedure, "sptVoucherGet")
        If Not (IsNothing(r)) Then
            invoiceNum = u.OverrideNull(r("InvoiceNumber"), "")
            vendorId = u.OverrideNull(r("VendorID"), "")
        End If

        Dim posted, status As Integer
        Try
            d.RemoveParameters()
            d.AddParameter("@VoucherKey", SqlDbType.Int, voucherKey)
            d.AddParameter("@Status", SqlDbType.SmallInt, Utilities.ApprovalStatus.Approved)
            d.AddParameter("@ApprovedDate", Now.ToShortDateString)
            d.AddParameter("@UserKey", SqlDbType.Int, userKey)
            d.AddParameter("@ApprovalComments", approvalComments)
            d.ExecNonQuery("sptVoucherUpdateStatus")
            getPostedAndStatus(voucherKey, posted, status)

            ' These events use the same text as approve but without the comment clause.
            If status = Utilities.ApprovalStatus.Approved Then f.LogEvent(appDBsession, "Credit Card Charge", voucherKey, ACTION_APPROVED, 0, "Credit Card Charge " & invoiceNum & " was approved", invoiceNum, vendorId)
            If posted = 1 Then f.LogEvent(appDBsession, "Credit Card Charge", voucherKey, ACTION_POSTED, 0, "Credit Card Charge " & invoiceNum & " was posted", invoiceNum, vendorId)
        Catch ex As Exception
            ' Any failure in the update or logging appends one generic error and stops there.
            appendError("Error approving credit card charge", "row")
            Return
        End Try

    End Sub


End Class
End Namespace
