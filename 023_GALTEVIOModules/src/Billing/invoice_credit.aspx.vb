' Lets a user apply a credit invoice (one whose total is negative) against other invoices, or
' apply other invoices' credits to an invoice with a zero or positive total. The same page also
' drives the invoice's status actions: post, unpost, write off, close, approval and print.
' Page_Load first loads the invoice into the protected fields through GetInvoiceInfo and picks a
' side from the sign of the total. It then runs the posted-back command, reloads the invoice,
' binds the apply list for that side, works out the lock state, and builds tabs, actions and
' hidden fields from the refreshed fields. Every call starts with RemoveParameters so parameters
' from an earlier call are never carried over, and failures are collected through u.ErrorAdd and
' shown in the error box for the active side.
Option Explicit On

Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls

Namespace Billing
Public Class invoice_credit
    Inherits GALTEVIO.Framework.ReportPage

    Private designerPlaceholderDeclaration As System.Object

    Protected msClientName As String
    Protected msInvoiceNumber As String
    ''' <summary>
    ''' Taken from the InvoiceKey query string value, with 0L given as the fallback; every call on
    ''' this page is keyed by it.
    ''' </summary>
    Protected mlInvoiceKey As Long
    Protected mbHasRecurring As Boolean
    Protected miRecurringInterval As Short
    Protected mlRecurringCount As Long
    Protected mcInvoiceTotalAmount As Double
    ''' <summary>
    ''' Holds TotalOpen plus CreditAmount, as summed in GetInvoiceInfo.
    ''' </summary>
    Protected mcInvoiceOpenAmount As Double
    Protected mcAppliedAmount As Double
    Protected mcAdvanceApplied As Double
    Protected mcRetainerAmount As Double
    ''' <summary>
    ''' Status values as this page uses them: 1 entered, 2 submitted for approval, 3 rejected, 4
    ''' approved.
    ''' </summary>
    Protected miInvoiceStatus As Long
    ''' <summary>
    ''' Compared with s.UserKey; only when they match are Approve and Reject offered and allowed to
    ''' run.
    ''' </summary>
    Protected mlApprovedByKey As Long
    Protected miPosted As Long
    Protected miPaid As Long
    Protected miWIPPost As Long
    Protected miAdvanceBill As Long
    ''' <summary>
    ''' Decides whether the Line Items tab and the Unapprove, Approve and Reject actions appear, and
    ''' adds the noprompt hidden field when True.
    ''' </summary>
    Protected mbLocked As Boolean
    Protected miUseDetail As Short
    Protected miRestrict As Short
    Protected mcWriteoffAmount As Double
    Protected mcAmountReceived As Double
    Protected miParentInvoice As Short
    ''' <summary>
    ''' Non-zero when this invoice is a child of another invoice; it hides the Line Items and
    ''' Recurrance tabs.
    ''' </summary>
    Protected mlParentInvoiceKey As Long
    Protected msClientID As String
    Protected mbHasNewLayoutDesign As Boolean


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim dvDetails As DataView
        Dim drvDetail As DataRowView
        Dim sAmount As String
        Dim sDescription As String
        Dim sKeyList As String

        InitPage("billingeditinvoice")

        mlInvoiceKey = CLng(u.OverrideBlank(QS("InvoiceKey"), 0L))
        mbHasNewLayoutDesign = HasLab("NewLayoutDesign")
        ' Must run before the branch below, because the sign of mcInvoiceTotalAmount decides which
        ' side of the credit relation the page shows.
        Call GetInvoiceInfo()

        'Get the list of invoices to apply this credit to.
        If mcInvoiceTotalAmount < 0 Then
            If IsPostBack Then
                ' The command read here lands in msCommandButton, and the Select Case below acts
                ' on it; "Save" is passed as the first argument.
                Call GetButton("Save", "CommandButton")
                Select Case msCommandButton
                    Case "Post"
                        Call Post()
                    Case "Unpost"
                        ' The invoice is reloaded only when the unpost succeeded; on failure the
                        ' error stays queued for the error box.
                        If UnPost() Then
                            Call GetInvoiceInfo()
                        End If
                    ' WriteOff(1) writes the balance off and WriteOff(0) closes an advance bill.
                    ' On success WriteOff redirects to the header page, so the reload after it
                    ' only matters if no redirect happens.
                    Case "WriteOff"
                        If WriteOff(1) Then Call GetInvoiceInfo()
                    Case "Close"
                        If WriteOff(0) Then Call GetInvoiceInfo()
                    Case "SubmitForApproval"
                        Call SubmitForApproval()
                    Case "Approve"
                        ' Approve exits silently when the user is not the approver, so the reload
                        ' is what keeps the displayed status in line with the stored one.
                        Call Approve()
                        Call GetInvoiceInfo()
                    Case "Unapprove"
                        Call UnApprove()
                        Call GetInvoiceInfo()
                    Case "Reject"
                        Call Reject()
                        Call GetInvoiceInfo()
                    Case "Print"
                        Call Print()
                    Case "Save"
                        ' Fetches the same Side 1 list the form was rendered from, so each row's
                        ' CHK_, AMT_ and DESC_ fields can be found by that row's InvoiceKey
                        ' suffix.
                        d.RemoveParameters()
                        d.AddParameter("@InvoiceKey", SqlDbType.Int, mlInvoiceKey)
                        d.AddParameter("@Side", 1)
                        dvDetails = d.ExecuteDataView("sptInvoiceCreditGetApplyList")
                        For Each drvDetail In dvDetails
                            ' A checked row with a blank or zero amount changes nothing. A
                            ' non-zero numeric amount updates the existing application when
                            ' Applied is 1, or inserts a new one otherwise. A non-numeric amount,
                            ' such as "12,5x", adds an error and stops processing the rest of the
                            ' rows.
                            If u.OverrideBlank(Request.Form.Item("CHK_" & drvDetail("InvoiceKey")), 0L) > 0 Then
                                sAmount = u.OverrideBlank(Request.Form.Item("AMT_" & drvDetail("InvoiceKey")))
                                sDescription = u.OverrideBlank(Request.Form.Item("DESC_" & drvDetail("InvoiceKey")))
                                If sAmount.Length > 0 Then
                                    If IsNumeric(sAmount) Then
                                        If CDbl(sAmount) <> 0 Then
                                            If drvDetail("Applied") = 1 Then
                                                ' An existing application is changed through its own
                                                ' InvoiceCreditKey, so the invoice keys are not
                                                ' needed here.
                                                Call Update(CLng(drvDetail("InvoiceCreditKey")), sDescription, CDbl(sAmount))
                                                ' The first error from Insert, Update or Delete
                                                ' rolls back and ends the loop, so the rows after it
                                                ' are left unprocessed.
                                                If u.ErrorCount > 0 Then
                                                    d.RollbackTransaction()
                                                    Exit For
                                                End If
                                            Else
                                                ' This invoice is the credit, so the row's invoice
                                                ' goes in as InvoiceKey and this invoice goes in as
                                                ' CreditInvoiceKey; the branch for the other side
                                                ' swaps the two.
                                                Call Insert(CLng(drvDetail("InvoiceKey")), mlInvoiceKey, sDescription, CDbl(sAmount))
                                                If u.ErrorCount > 0 Then
                                                    d.RollbackTransaction()
                                                    Exit For
                                                End If
                                            End If
                                        End If
                                    Else
                                        u.ErrorAdd("One of the applied amounts was not numeric")
                                        d.RollbackTransaction()
                                        Exit For
                                    End If
                                End If
                            Else
                                ' An unchecked row that was applied before counts as removed: its
                                ' application is deleted and an Unapplied event is logged against
                                ' this invoice.
                                If drvDetail("Applied") = 1 Then
                                    Call Delete(CLng(drvDetail("InvoiceKey")), CLng(drvDetail("InvoiceCreditKey")))
                                    f.LogEvent(s, "Client Invoice", mlInvoiceKey, "Unapplied", 0, "Invoice " & msInvoiceNumber & " was unapplied as a credit against invoice " & drvDetail("InvoiceNumber"), msInvoiceNumber, msClientID)
                                    If u.ErrorCount > 0 Then
                                        d.RollbackTransaction()
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                End Select
                ' Reloads after any command so the totals, status and posted flags used for the
                ' tabs and actions reflect what the command changed.
                Call GetInvoiceInfo()
            End If
            tblApply.Visible = True
            tblApplied.Visible = False
            d.RemoveParameters()
            d.AddParameter("@InvoiceKey", SqlDbType.Int, mlInvoiceKey)
            d.AddParameter("@Side", 1)
            ' Queried again after the Save so the grid shows the amounts just stored, not the list
            ' read before the loop.
            dvDetails = d.ExecuteDataView("sptInvoiceCreditGetApplyList")
            ApplyList.s = s
            ApplyList.Theme = mlTheme
            ApplyList.DataSource = dvDetails
            ApplyList.DataBind()
            If u.ErrorCount > 0 Then ApplyErrorBox.AddError(u.ErrorGetHTML())
        Else
            If IsPostBack Then
                Call GetButton("Save", "CommandButton")
                Select Case msCommandButton
                    Case "Post"
                        Call Post()
                    Case "Unpost"
                        If UnPost() Then
                            Call GetInvoiceInfo()
                        End If
                    Case "WriteOff"
                        If WriteOff(1) Then Call GetInvoiceInfo()
                    Case "Close"
                        If WriteOff(0) Then Call GetInvoiceInfo()
                    Case "SubmitForApproval"
                        Call SubmitForApproval()
                    Case "Approve"
                        Call Approve()
                        Call GetInvoiceInfo()
                    Case "Unapprove"
                        Call UnApprove()
                        Call GetInvoiceInfo()
                    Case "Reject"
                        Call Reject()
                        Call GetInvoiceInfo()
                    Case "Print"
                        Call Print()
                    Case "Save"
                        d.RemoveParameters()
                        d.AddParameter("@InvoiceKey", SqlDbType.Int, mlInvoiceKey)
                        d.AddParameter("@Side", 0)
                        dvDetails = d.ExecuteDataView("sptInvoiceCreditGetApplyList")
                        For Each drvDetail In dvDetails
                            If u.OverrideBlank(Request.Form.Item("CHK_" & drvDetail("InvoiceKey")), 0L) > 0 Then
                                sAmount = u.OverrideBlank(Request.Form.Item("AMT_" & drvDetail("InvoiceKey")))
                                sDescription = u.OverrideBlank(Request.Form.Item("DESC_" & drvDetail("InvoiceKey")))
                                If sAmount.Length > 0 Then
                                    If IsNumeric(sAmount) Then
                                        If CDbl(sAmount) <> 0 Then
                                            If drvDetail("Applied") = 1 Then
                                                Call Update(CLng(drvDetail("InvoiceCreditKey")), sDescription, CDbl(sAmount))
                                                If u.ErrorCount > 0 Then
                                                    d.RollbackTransaction()
                                                    Exit For
                                                End If
                                            Else
                                                ' Here this invoice is the one being credited, so it
                                                ' goes in as InvoiceKey and the row's invoice goes
                                                ' in as CreditInvoiceKey.
                                                Call Insert(mlInvoiceKey, CLng(drvDetail("InvoiceKey")), sDescription, CDbl(sAmount))
                                                If u.ErrorCount > 0 Then
                                                    d.RollbackTransaction()
                                                    Exit For
                                                End If
                                            End If
                                        End If
                                    Else
                                        u.ErrorAdd("One of the applied amounts was not numeric")
                                        d.RollbackTransaction()
                                        Exit For
                                    End If
                                End If
                            Else
                                If drvDetail("Applied") = 1 Then
                                    ' Delete is given this invoice's key, which is the credited
                                    ' side in this branch.
                                    Call Delete(mlInvoiceKey, CLng(drvDetail("InvoiceCreditKey")))
                                    ' The log text names the row's invoice as the credit and this
                                    ' invoice as the target, the reverse of the message in the
                                    ' Side 1 branch.
                                    f.LogEvent(s, "Client Invoice", mlInvoiceKey, "Unapplied", 0, "Invoice " & drvDetail("InvoiceNumber") & " was unapplied as a credit against invoice " & msInvoiceNumber, msInvoiceNumber, msClientID)
                                    If u.ErrorCount > 0 Then
                                        d.RollbackTransaction()
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                End Select
                Call GetInvoiceInfo()
            End If
            tblApply.Visible = False
            tblApplied.Visible = True
            d.RemoveParameters()
            d.AddParameter("@InvoiceKey", SqlDbType.Int, mlInvoiceKey)
            d.AddParameter("@Side", 0)
            dvDetails = d.ExecuteDataView("sptInvoiceCreditGetApplyList")
            AppliedList.s = s
            AppliedList.Theme = mlTheme
            AppliedList.DataSource = dvDetails
            AppliedList.DataBind()
            If u.ErrorCount > 0 Then AppliedErrorBox.AddError(u.ErrorGetHTML())
        End If
        ' Built from whichever list was bound above. For example, rows with keys 12 and 15 give
        ' "12|15|", and the trailing bar is then trimmed to "12|15"; an empty list leaves an empty
        ' string.
        sKeyList = ""
        For Each drvDetail In dvDetails
            sKeyList &= drvDetail.Item("InvoiceKey") & "|"
        Next
        If sKeyList.Length > 0 Then sKeyList = Left(sKeyList, sKeyList.Length - 1)

        ' Entered (1) or rejected (3) invoices, and add mode, are editable. Otherwise a paid,
        ' WIP-posted or posted invoice is locked. Any other invoice is editable only for users
        ' with the accteditanytime right.
        If miInvoiceStatus = 1 Or miInvoiceStatus = 3 Or mbAddMode Then
            mbLocked = False
        Else
            If miPaid = 1 Or miWIPPost = 1 Or miPosted = 1 Then
                mbLocked = True
            Else
                If s.Right("accteditanytime") Then
                    mbLocked = False
                Else
                    mbLocked = True
                End If
            End If
        End If
        With ctlFormTabs
            .Theme = CType(mlTheme, Int16)
            .CCSection = CCSection.Billing
            .AddCrumb("Edit Invoice (" & msInvoiceNumber & ")", "")
            .AddTab("Invoice", u.BuildLink("invoice_header.aspx", "InvoiceKey=" & mlInvoiceKey, False), 80)

            ' The Splits tab appears only when this invoice is a parent invoice.
            If miParentInvoice = 1 Then
                .AddTab("Splits", u.BuildLink("invoice_split.aspx", "ParentInvoiceKey=" & mlInvoiceKey, False), 80)
            End If
            ' Line Items can be edited only on an unlocked invoice that is not a child of another
            ' invoice.
            If mbLocked = False And mlParentInvoiceKey = 0 Then
                .AddTab("Line Items", u.BuildLink("invoice_line.aspx", "InvoiceKey=" & mlInvoiceKey, False), 80)
            End If

            ' A credit invoice applies itself to others, so the tab label is singular; otherwise
            ' the invoice receives several credits.
            If mcInvoiceTotalAmount < 0 Then
                .AddSelectedTab("Apply Credit", 80)
            Else
                .AddSelectedTab("Apply Credits", 80)
            End If
            ' An advance bill links to applying itself to invoices. A non-advance invoice with a
            ' non-negative total links to receiving advance billings. A credit invoice gets
            ' neither link.
            If miAdvanceBill = 1 Then
                .AddTab("Apply to Invoices", u.BuildLink("invoice_advbill.aspx", "InvoiceKey=" & mlInvoiceKey, False), 80)
            Else
                If mcInvoiceTotalAmount >= 0 Then
                    .AddTab("Apply Advance Billings", u.BuildLink("invoice_advbill.aspx", "InvoiceKey=" & mlInvoiceKey, False), 80)
                End If
            End If
            ' Recurrance is offered only when UseDetail is 0 and the invoice is neither a parent
            ' nor a child.
            If miUseDetail = 0 And mlParentInvoiceKey = 0 And miParentInvoice = 0 Then
                .AddTab("Recurrance", u.BuildLink("invoice_recurring.aspx", "InvoiceKey=" & mlInvoiceKey, False), 80)
            End If
            .AddTab("Receipts", u.BuildLink("invoice_payment.aspx", "InvoiceKey=" & mlInvoiceKey, False), 80)
            If miPosted = 0 Then
                If miInvoiceStatus = 1 Or miInvoiceStatus = 3 Then
                    ' For an entered or rejected invoice, the designated approver can approve it
                    ' directly, and anyone else can only submit it for approval.
                    If mlApprovedByKey = s.UserKey Then
                        .AddAction("Approve", "Submit('Approve');", "#")
                    Else
                        .AddAction("Submit for Approval", "Submit('SubmitForApproval');", "#")
                    End If
                End If
                If miInvoiceStatus = 4 And mbLocked = False Then
                    .AddAction("Unapprove", "Submit('Unapprove');", "#")
                End If
                ' Approve and Reject on a submitted invoice are shown only to the designated
                ' approver, matching the check inside Approve and Reject.
                If miInvoiceStatus = 2 And mbLocked = False And mlApprovedByKey = s.UserKey Then
                    .AddAction("Approve", "Submit('Approve');", "#")
                    .AddAction("Reject", "Submit('Reject');", "#")
                End If
                ' Posting is offered only for approved invoices and only to users with the
                ' gl_postclientinvoice right, which Post checks again.
                If s.Right("gl_postclientinvoice") And miInvoiceStatus = 4 Then
                    .AddAction("Post", "Submit('Post');", "#")
                End If
            Else
                If s.Right("gl_unpost") Then
                    .AddAction("Unpost", "Submit('Unpost');", "#")
                End If
                ' Write Off needs no prior writeoff, a non-negative total and an unpaid balance.
                ' For example, a total of 500 with 200 received leaves 300, so the action is
                ' shown.
                If mcWriteoffAmount = 0 And mcInvoiceTotalAmount >= 0 And mcInvoiceTotalAmount - mcAmountReceived > 0 Then
                    .AddAction("Write Off", "Submit('WriteOff');", "#")
                End If
                ' Close is offered for an advance bill that still has an unapplied remainder, for
                ' example a total of 1000 with 600 applied.
                If miAdvanceBill = 1 And mcInvoiceTotalAmount - mcAdvanceApplied > 0 Then
                    .AddAction("Close", "Submit('Close');", "#")
                End If
            End If
            ' Print is added in every status, whether the invoice is posted or not.
            .AddAction("Print", "Submit('Print');", "#")

        End With
        ctlFormButtons.AddStandardButtons(True)

        AddSecondButton()

        Call AddScript("calc", "calc();")
        Call AddField("InvoiceKey", CStr(mlInvoiceKey))
        ' Keys holds the bound rows' invoice keys joined by bars; these are the same suffixes used
        ' by the CHK_, AMT_ and DESC_ form fields.
        Call AddField("Keys", sKeyList)
        If mbLocked Then AddField("noprompt", CStr(1))

    End Sub

    ''' <summary>
    ''' Fills the protected fields from the single row returned by sptInvoiceGetFull. If no row
    ''' comes back, every field keeps its current value. Null columns are replaced by the defaults
    ''' given, and a null status becomes 1 (entered).
    ''' </summary>
    Private Function GetInvoiceInfo()

        d.RemoveParameters()
        d.AddParameter("@InvoiceKey", SqlDbType.Int, 16, u.DBValue(mlInvoiceKey))
        Dim drInvoice As DataRow = d.ExecuteDataRow("sptInvoiceGetFull")

        If Not IsNothing(drInvoice) Then
            msClientName = u.OverrideNull(drInvoice.Item("ClientName"))
            msInvoiceNumber = u.OverrideNull(drInvoice.Item("InvoiceNumber"))
            msClientID = u.OverrideNull(drInvoice.Item("ClientID"))
            miAdvanceBill = u.OverrideNull(drInvoice.Item("AdvanceBill"), 0L)
            mcInvoiceTotalAmount = u.OverrideNull(drInvoice.Item("InvoiceTotalAmount"), 0, 2)
            ' The open amount adds the invoice's credit amount to its total open balance.
            mcInvoiceOpenAmount = u.OverrideNull(drInvoice.Item("TotalOpen"), 0, 2) + u.OverrideNull(drInvoice.Item("CreditAmount"), 0, 2)
            mcAppliedAmount = u.OverrideNull(drInvoice.Item("AmountReceived"), 0, 2)
            mcAdvanceApplied = u.OverrideNull(drInvoice.Item("AdvanceApplied"), 0, 2)
            miInvoiceStatus = u.OverrideNull(drInvoice.Item("InvoiceStatus"), 1L)
            miPosted = u.OverrideNull(drInvoice.Item("Posted"), 0L)
            miPaid = u.OverrideNull(drInvoice.Item("Paid"), 0L)
            miAdvanceBill = u.OverrideNull(drInvoice.Item("AdvanceBill"), 0L)
            msInvoiceNumber = u.OverrideNull(drInvoice.Item("InvoiceNumber"))
            miWIPPost = u.OverrideNull(drInvoice.Item("WIPPost"), 0L)
            mcAmountReceived = u.OverrideNull(drInvoice.Item("AmountReceived"), 0, 2)
            mlApprovedByKey = u.OverrideNull(drInvoice.Item("ApprovedByKey"), 0L)
            mcWriteoffAmount = u.OverrideNull(drInvoice.Item("WriteoffAmount"), 0, 2)
            miUseDetail = u.OverrideNull(drInvoice.Item("UseDetail"), 0L)
            miParentInvoice = u.OverrideNull(drInvoice.Item("ParentInvoice"), 0L)
            mlParentInvoiceKey = u.OverrideNull(drInvoice.Item("ParentInvoiceKey"), 0L)

            ' Same decision as in Page_Load, but without a branch for a missing accteditanytime
            ' right, so mbLocked then keeps its earlier value. Page_Load recomputes the lock after
            ' the command runs, before any tab or action depends on it.
            If miInvoiceStatus = 1 Or miInvoiceStatus = 3 Or mbAddMode Then
                mbLocked = False
            Else
                If miPaid = 1 Or miWIPPost = 1 Or miPosted = 1 Then
                    mbLocked = True
                Else
                    If s.Right("accteditanytime") Then
                        mbLocked = False
                    End If
                End If
            End If
        End If

    End Function

    ''' <summary>
    ''' Records one application of CreditInvoiceKey's credit against InvoiceKey. Return value -1
    ''' means the credit's total would be exceeded, and -2 means the invoice's open amount would be
    ''' exceeded. Other negative values add no message, and the caller finds out about errors only
    ''' through u.ErrorCount.
    ''' </summary>
    Protected Sub Insert(ByVal InvoiceKey As Long, ByVal CreditInvoiceKey As Long, ByVal Description As String, ByVal Amount As Double)

        d.RemoveParameters()
        d.AddParameter("@InvoiceKey", InvoiceKey)
        d.AddParameter("@CreditInvoiceKey", CreditInvoiceKey)
        d.AddParameter("@Description", Description)
        d.AddParameter("@Amount", Amount)
        d.ExecNonQuery("sptInvoiceCreditInsert")

        'handle any errors that came back.
        If d.ReturnValue < 0 Then
            Select Case d.ReturnValue
                Case -1
                    u.ErrorAdd("You can not apply more than the total amount of the credit")
                Case -2
                    u.ErrorAdd("You can not apply more than the open amount of the invoice")
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Removes the application identified by InvoiceCreditKey; the return value is not checked
    ''' here.
    ''' </summary>
    Protected Sub Delete(ByVal InvoiceKey As Long, ByVal InvoiceCreditKey As Long)
        d.RemoveParameters()
        d.AddParameter("@InvoiceKey", InvoiceKey)
        d.AddParameter("@InvoiceCreditKey", InvoiceCreditKey)
        d.ExecNonQuery("sptInvoiceCreditDelete")

    End Sub

    ''' <summary>
    ''' Changes the amount and description of an existing application, using the same -1 and -2
    ''' return codes as Insert.
    ''' </summary>
    Protected Sub Update(ByVal InvoiceCreditKey As Long, ByVal Description As String, ByVal Amount As Double)
        d.RemoveParameters()
        d.AddParameter("@InvoiceCreditKey", InvoiceCreditKey)
        d.AddParameter("@Description", Description)
        d.AddParameter("@Amount", Amount)
        d.ExecNonQuery("sptInvoiceCreditUpdate")

        'handle any errors that came back.
        If d.ReturnValue < 0 Then
            Select Case d.ReturnValue
                Case -1
                    u.ErrorAdd("You can not apply more than the total amount of the credit")
                Case -2
                    u.ErrorAdd("You can not apply more than the open amount of the invoice")
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Does nothing without the gl_postclientinvoice right. A negative return is turned into a
    ''' message by GetPostingErrorMessage, which is given the session's GL closed date.
    ''' </summary>
    Private Function Post() As Boolean
        If Not s.Right("gl_postclientinvoice") Then Return False
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", s.CompanyKey)
        d.AddParameter("@InvoiceKey", mlInvoiceKey)
        d.ExecNonQuery("spGLPostInvoice")
        If d.ReturnValue < 0 Then
            u.ErrorAdd(f.GetPostingErrorMessage("INVOICE", CInt(d.ReturnValue), s.Session("GL_GLClosedDate")))
            Return False
        Else
            ' Updates the local flag right away, although Page_Load reloads it through
            ' GetInvoiceInfo afterwards.
            miPosted = 1
            Return True
        End If
    End Function

    ''' <summary>
    ''' Requires the gl_unpost right. Return codes -2, -3 and -4 get specific messages, and any
    ''' other negative value gets a generic message with the code appended. Only a successful unpost
    ''' is logged.
    ''' </summary>
    Private Function UnPost() As Boolean
        If Not s.Right("gl_unpost") Then Return False
        d.RemoveParameters()
        d.AddParameter("@InvoiceKey", mlInvoiceKey)
        d.AddParameter("@UserKey", s.UserKey)
        d.ExecNonQuery("spGLUnPostInvoice")
        If d.ReturnValue < 0 Then
            Select Case d.ReturnValue
                Case -2
                    u.ErrorAdd("You can not unpost an invoice prior to the GL Close Date of " & s.Session("GL_GLClosedDate"))
                    Return False
                Case -3
                    u.ErrorAdd("This invoice has transactions that have been marked as cleared in the General Ledger and can not be unposted")
                    Return False
                Case -4
                    u.ErrorAdd("This invoice has prebilled orders on it with posted vendor invoices and can not be unposted")
                    Return False
            End Select
            u.ErrorAdd("There was an error unposting the transaction " & d.ReturnValue)
            Return False
        Else
            ' log the event
            f.LogEvent(s, "Client Invoice", mlInvoiceKey, "Unposted", 0, "Invoice " & msInvoiceNumber & " was unposted", msInvoiceNumber, msClientID)
            miPosted = 0
            Return True
        End If
    End Function
    ''' <summary>
    ''' DoWriteOff 1 writes off the balance, and 0 closes the invoice against the default sales
    ''' account, as the -1 messages show. A non-negative return is used as the InvoiceKey of the
    ''' invoice_header page the user is redirected to.
    ''' </summary>
    Private Function WriteOff(ByVal DoWriteOff As Short) As Boolean
        d.RemoveParameters()
        d.AddParameter("@InvoiceKey", mlInvoiceKey)
        d.AddParameter("@DoWriteOff", DoWriteOff)
        d.ExecNonQuery("sptInvoiceWriteOff")
        Select Case d.ReturnValue
            Case -1
                If DoWriteOff = 1 Then
                    u.ErrorAdd("There is no writeoff account specified in the system preferences")
                Else
                    u.ErrorAdd("There is no default sales account specified in the system preferences")
                End If
                Return False
            Case -2
                u.ErrorAdd("There is no AR account on the invoice")
                Return False
            Case -3
                u.ErrorAdd("There was no amount to write off")
                Return False
            Case -4
                u.ErrorAdd("There was a problem creating the writeoff transaction")
                Return False
            Case Else
                Response.Redirect(u.BuildLink("invoice_header.aspx", "InvoiceKey=" & d.ReturnValue, False))
        End Select
    End Function
    ''' <summary>
    ''' Sets status 2 without checking the return value, so the local status changes even if the
    ''' call fails.
    ''' </summary>
    Private Sub SubmitForApproval()
        d.RemoveParameters()
        d.AddParameter("@InvoiceKey", mlInvoiceKey)
        d.AddParameter("@Status", 2) 'Submitted for Approval
        d.ExecNonQuery("sptInvoiceChangeStatus")
        miInvoiceStatus = 2
    End Sub

    ''' <summary>
    ''' Only the designated approver can approve; anyone else returns without a message.
    ''' </summary>
    Private Sub Approve()
        If mlApprovedByKey <> s.UserKey Then Exit Sub
        d.RemoveParameters()
        d.AddParameter("@InvoiceKey", mlInvoiceKey)
        d.AddParameter("@Status", 4) 'Approved
        d.ExecNonQuery("sptInvoiceChangeStatus")
        miInvoiceStatus = 4
    End Sub

    ''' <summary>
    ''' Moves a submitted invoice to status 3, which Page_Load treats as editable again, like an
    ''' entered invoice.
    ''' </summary>
    Private Sub Reject()
        If mlApprovedByKey <> s.UserKey Then Exit Sub
        d.RemoveParameters()
        d.AddParameter("@InvoiceKey", mlInvoiceKey)
        d.AddParameter("@Status", 3) 'Rejected
        d.ExecNonQuery("sptInvoiceChangeStatus")
        miInvoiceStatus = 3
    End Sub

    ''' <summary>
    ''' Returns the invoice to status 1. It is refused with -1 to -4 when the invoice is applied as
    ''' an advance billing or credit, has approved child invoices, or has applied payments. The
    ''' status and log are updated only on success.
    ''' </summary>
    Private Sub UnApprove()
        d.RemoveParameters()
        d.AddParameter("@InvoiceKey", mlInvoiceKey)
        d.AddParameter("@Status", 1) 'Entered
        d.ExecNonQuery("sptInvoiceChangeStatus")
        If d.ReturnValue < 0 Then
            Select Case d.ReturnValue
                Case -1
                    u.ErrorAdd("You can not unapprove an invoice that has been applied as an advance billing to other invoices")
                Case -2
                    u.ErrorAdd("You can not unapprove an invoice that has been applied as a credit to other invoices")
                Case -3
                    u.ErrorAdd("You can not unapprove an invoice that has approved child invoices.")
                Case -4
                    u.ErrorAdd("You can not unapprove an invoice with applied payments.")
            End Select
        Else
            'log the event
            f.LogEvent(s, "Client Invoice", mlInvoiceKey, "Unapproved", 0, "Invoice " & msInvoiceNumber & " was unapproved", msInvoiceNumber, msClientID)
            miInvoiceStatus = 1
        End If
    End Sub

    ''' <summary>
    ''' Passes this invoice alone as the InvoiceKeys parameter to the BillingInvoice report.
    ''' </summary>
    Private Sub Print()
        AddParam("InvoiceKeys", CStr(mlInvoiceKey))
        RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.BillingInvoice, True)
    End Sub


End Class
End Namespace
