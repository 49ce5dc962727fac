' Shows an invoice's receipts tab, listing prepayment checks that can be applied to the invoice
' and the payments already applied, and runs the invoice workflow actions. Page_Load loads the
' invoice through GetInvoiceInfo. On postback it dispatches the submitted command to Post, UnPost,
' WriteOff, the approval status changes, Print, or a save of prepayment applications. It then
' rebuilds both lists, the lock state, the tabs and the action links from the protected fields, so
' they reflect whatever the action just changed. Saving reads form fields keyed by each check's
' CheckKey and inserts, updates or deletes applications inside one transaction, rolling back on
' the first error.
Imports System.Web.UI

Namespace Billing
Partial Class invoice_payment
  Inherits GALTEVIO.Framework.ReportPage

  ''' <summary>
  ''' Filled by GetInvoiceInfo from the sptInvoiceGetFull row. Protected, so the .aspx markup that
  ''' derives from this class can read them.
  ''' </summary>
  Protected msClientName As String
  Protected msInvoiceNumber As String
  ''' <summary>
  ''' Taken from the InvoiceKey query string value, falling back to 0 when blank.
  ''' </summary>
  Protected mlInvoiceKey As Int64
  Protected mbHasRecurring As Boolean
  Protected miRecurringInterval As Int16
  Protected mlRecurringCount As Int64

  Protected mlCompanyKey As Int64
  Protected mlClassKey As Int64
  Protected msClientID As String
  Protected mcInvoiceTotalAmount As Double
  ''' <summary>
  ''' After GetInvoiceInfo this holds the invoice total minus everything credited against it, not
  ''' the credited sum itself.
  ''' </summary>
  Protected mcAppliedAmount As Double
  Protected mcAdvanceApplied As Double
  Protected mcRetainerAmount As Double
  ''' <summary>
  ''' Status codes as this page uses them: 1 and 3 are editable, 2 awaits approval, 4 is approved
  ''' and can be posted. Null loads as 1.
  ''' </summary>
  Protected miInvoiceStatus As Int64
  Protected mlApprovedByKey As Int64
  Protected miPosted As Int64
  Protected miPaid As Int64
  Protected miWIPPost As Int64
  Protected miAdvanceBill As Int64
  ''' <summary>
  ''' When true, the Line Items tab is hidden, Unapprove/Approve/Reject are withheld, and the
  ''' noprompt field is added.
  ''' </summary>
  Protected mbLocked As Boolean
  Protected miUseDetail As Int16
  Protected miRestrict As Int16
  Protected mcWriteoffAmount As Double
  Protected mcAmountReceived As Double
  Protected miParentInvoice As Int16
  Protected mlParentInvoiceKey As Int64
  ''' <summary>
  ''' Decides whether the standard form buttons appear. Post clears it and UnPost sets it again.
  ''' </summary>
  Protected mbCanSave As Boolean
  Protected mbHasNewLayoutDesign As Boolean

#Region " Web Form Designer Generated Code "

  'This call is required by the Web Form Designer.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

  End Sub

  'NOTE: The following placeholder declaration is required by the Web Form Designer.
  'Do not delete or move it.
  Private designerPlaceholderDeclaration As System.Object

  Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
    'CODEGEN: This method call is required by the Web Form Designer
    'Do not modify it using the code editor.
    InitializeComponent()
  End Sub

#End Region

  ''' <summary>
  ''' The order matters: the invoice must be loaded before the postback dispatch, and the lists,
  ''' tabs and actions are built after it, so the page shows the post-action state.
  ''' </summary>
  Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    InitPage("billingeditinvoice", "")
    mlInvoiceKey = u.OverrideBlank(QS("InvoiceKey"), 0, "")
    mlCompanyKey = s.CompanyKey
    ' Must run before the dispatch, because Approve and Reject compare mlApprovedByKey to the
    ' user, and Save depends on miRestrict and mlClassKey.
    GetInvoiceInfo()
    mbHasNewLayoutDesign = hasLab("NewLayoutDesign")

    Dim oAppl As DataView
    Dim oRow As DataRowView
    Dim sPrepays As String

    If IsPostBack Then
      GetButton("Save", "CommandButton")
      ' The case strings match the names passed to Submit(...) by the actions added to ctlFormTabs
      ' further down.
      Select Case msCommandButton
        Case "Post"
          Post()
        Case "Unpost"
          ' The invoice is reloaded only on success, so the tabs and actions are rebuilt from the
          ' unposted state.
          If UnPost() Then GetInvoiceInfo()
        Case "WriteOff"
          ' Argument 1 writes the balance off. Close passes 0, which, judging by WriteOff's
          ' messages, uses the default sales account instead.
          If WriteOff(1) Then GetInvoiceInfo()
        Case "Close"
          If WriteOff(0) Then GetInvoiceInfo()
        Case "SubmitForApproval"
          ' SubmitForApproval redirects back to this page, so no reload follows.
          SubmitForApproval()
        Case "Approve"
          Approve()
          GetInvoiceInfo()
        Case "Unapprove"
          UnApprove()
          GetInvoiceInfo()
        Case "Reject"
          Reject()
          GetInvoiceInfo()
        Case "Print"
          Print()
        Case "Save"
          ' Save compares each prepayment row against its posted CHK_, AMT_ and DESC_ fields, all
          ' suffixed with the row's CheckKey.
          d.RemoveParameters()
          d.AddParameter("@InvoiceKey", SqlDbType.Int, mlInvoiceKey)
          d.AddParameter("@Restrict", SqlDbType.TinyInt, 16, miRestrict, 0, 0)
          oAppl = d.ExecuteDataView("sptInvoiceGetPrepayments")
          ' All inserts, updates and deletes share one transaction. The first error rolls back and
          ' leaves the loop, so the commit further down runs only when u.ErrorCount is still 0.
          d.BeginTransaction()
          For Each oRow In oAppl
            ' A ticked checkbox keeps or creates the application. An unticked one removes an
            ' application that already exists (Applied = 1).
            If u.OverrideBlank(Request.Form.Item("CHK_" & oRow("CheckKey")), 0, "") > 0 Then
              ' We could be adding or updating, try to get the amount
              Dim Amount As String = u.OverrideBlank(Request.Form.Item("AMT_" & oRow("CheckKey")))
              Dim Desc As String = u.OverrideBlank(Request.Form.Item("DESC_" & oRow("CheckKey")))
              ' A blank or zero amount on a ticked row is skipped: the row is neither inserted,
              ' updated nor deleted.
              If Amount.Length > 0 Then
                If IsNumeric(Amount) Then
                  If Amount <> 0 Then
                    ' Applied rows already have an application, so they are updated by
                    ' CheckApplKey. Other rows get a new application keyed by CheckKey.
                    If oRow("Applied") = 1 Then
                      Update(CType(oRow("CheckApplKey"), Long), Desc, CType(Amount, Double))
                      If u.ErrorCount > 0 Then
                        d.RollbackTransaction()
                        Exit For
                      End If
                    Else
                      Insert(CType(oRow("CheckKey"), Long), Desc, CType(Amount, Double))
                      If u.ErrorCount > 0 Then
                        d.RollbackTransaction()
                        Exit For
                      End If
                    End If
                  End If
                Else
                  ' One non-numeric amount cancels the whole save, including rows already
                  ' processed in this loop.
                  u.ErrorAdd("One of the applied amounts was not numeric")
                  d.RollbackTransaction()
                  Exit For
                End If
              End If
            Else
              If (oRow("Applied") = 1) Then
                ' Delete returns the procedure's return value. Only a non-negative result is
                ' logged as an unapply event.
                If Delete(oRow("CheckApplKey")) >= 0 Then f.LogEvent(s, "Client Invoice", mlInvoiceKey, "Unapplied", 0, "Receipt " & oRow("ReferenceNumber") & " was unaplied from invoice " & msInvoiceNumber, msInvoiceNumber, msClientID)
                If u.ErrorCount > 0 Then
                  d.RollbackTransaction()
                  Exit For
                End If
              End If
            End If
          Next
          ' On success the buttons are marked updated and the invoice is reloaded, so the balance
          ' and locking reflect the new applications.
          If u.ErrorCount = 0 Then
            d.CommitTransaction()
            ctlFormButtons.Updated()
            GetInvoiceInfo()
          End If
      End Select
    End If

    d.RemoveParameters()
    d.AddParameter("@InvoiceKey", SqlDbType.Int, mlInvoiceKey)
    ' The displayed list uses miPosted as @Restrict, while the save path uses miRestrict.
    d.AddParameter("@Restrict", SqlDbType.TinyInt, 16, miPosted, 0, 0)
    oAppl = CType(d.ExecuteDataView("sptInvoiceGetPrepayments"), DataView)
    ApplyList.s = s
    ApplyList.Theme = mlTheme
    If Not s.Right("billingpayments") Then
      ApplyList.RemoveItem("edit")
    End If
    ' The prepayment table shows only when the query returned rows.
    tblApply.Visible = d.Populated
    ApplyList.DataSource = oAppl
    ' Applied prepayments are listed first, then the rest by check date.
    ApplyList.Sort = "Applied DESC, CheckDate"
    ApplyList.DataBind()
    sPrepays = ""
    ' The CheckKeys are joined with "|" and the trailing bar is trimmed. For example, keys 12 and
    ' 15 give "12|15|" and then "12|15", which is sent as the Keys field.
    For Each oRow In oAppl
      sPrepays &= oRow("CheckKey") & "|"
    Next
    If sPrepays.Length > 0 Then
      sPrepays = Left(sPrepays, sPrepays.Length - 1)
    End If

    d.RemoveParameters()
    d.AddParameter("@InvoiceKey", SqlDbType.Int, mlInvoiceKey)
    AppliedList.s = s
    AppliedList.Theme = mlTheme
    If Not s.Right("billingpayments") Then
      AppliedList.RemoveItem("edit")
    End If
    ' When payments exist, the client-side calc() script is queued and their table is shown.
    AppliedList.DataSource = d.ExecuteDataView("sptInvoiceGetPayments")
    AppliedList.DataBind()
    If d.Populated Then
      AddScript("calc", "calc();")
      tblApplied.Visible = True
    Else
      tblApplied.Visible = False
    End If

    ' DETERMINE IF THIS SCREEN IS LOCKED
    If miInvoiceStatus = 1 Or miInvoiceStatus = 3 Or mbAddMode Then
      mbLocked = False
    Else
      ' Outside statuses 1 and 3 and add mode, a paid, WIP-posted or posted invoice is locked.
      ' Otherwise only the accteditanytime right unlocks it. This recomputes mbLocked after any
      ' action above changed the loaded fields.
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

    'FORM TABS
    With ctlFormTabs
      .Theme = CType(mlTheme, Short)
      .CCSection = GALTEVIO.Framework.Controls.CCSection.Billing
      .AddCrumb("Edit Invoice (" & msInvoiceNumber & ")", "")
      .AddTab("Invoice", u.BuildLink("invoice_header.aspx", "InvoiceKey=" & mlInvoiceKey), 80)
      ' Splits appear only for parent invoices. Line Items appear only when the invoice is
      ' unlocked and is not itself a child (mlParentInvoiceKey = 0).
      If miParentInvoice = 1 Then .AddTab("Splits", u.BuildLink("invoice_split.aspx", "ParentInvoiceKey=" & mlInvoiceKey), 80)
      If Not mbLocked And mlParentInvoiceKey = 0 Then .AddTab("Line Items", u.BuildLink("invoice_line.aspx", "InvoiceKey=" & mlInvoiceKey), 80)
      ' A negative total marks a credit invoice, so the tab takes the singular label.
      If mcInvoiceTotalAmount < 0 Then
        .AddTab("Apply Credit", u.BuildLink("invoice_credit.aspx", "InvoiceKey=" & mlInvoiceKey), 80)
      Else
        .AddTab("Apply Credits", u.BuildLink("invoice_credit.aspx", "InvoiceKey=" & mlInvoiceKey), 80)
      End If
      ' Advance billings apply themselves to other invoices. Other non-negative invoices can
      ' receive advance billings, and negative non-advance invoices get neither tab.
      If miAdvanceBill = 1 Then
        .AddTab("Apply to Invoices", u.BuildLink("invoice_advbill.aspx", "InvoiceKey=" & mlInvoiceKey), 80)
      ElseIf mcInvoiceTotalAmount >= 0 Then
        .AddTab("Apply Advance Billings", u.BuildLink("invoice_advbill.aspx", "InvoiceKey=" & mlInvoiceKey), 80)
      End If
      ' Recurrence is offered only when UseDetail is 0 and the invoice is neither a parent nor a
      ' child.
      If miUseDetail = 0 And mlParentInvoiceKey = 0 And miParentInvoice = 0 Then .AddTab("Recurrence", u.BuildLink("invoice_recurring.aspx", "InvoiceKey=" & mlInvoiceKey), 80)
      .AddSelectedTab("Receipts", 80)

      ' ACTIONS
      If miPosted = 0 Then
        ' For editable statuses the designated approver can approve directly, while anyone else
        ' can only submit.
        If miInvoiceStatus = 1 Or miInvoiceStatus = 3 Then
          If mlApprovedByKey = s.UserKey Then
            .AddAction("Approve", "Submit('Approve');", "#")
          Else
            .AddAction("Submit for Approval", "Submit('SubmitForApproval');", "#")
          End If
        End If
        If miInvoiceStatus = 4 And Not mbLocked Then .AddAction("Unapprove", "Submit('Unapprove');", "#")
        If miInvoiceStatus = 2 And Not mbLocked And mlApprovedByKey = s.UserKey Then
          .AddAction("Approve", "Submit('Approve');", "#")
          .AddAction("Reject", "Submit('Reject');", "#")
        End If
        ' Posting needs both the gl_postclientinvoice right and status 4.
        If s.Right("gl_postclientinvoice") And miInvoiceStatus = 4 Then .AddAction("Post", "Submit('Post');", "#")
      Else
        If s.Right("gl_unpost") Then .AddAction("Unpost", "Submit('Unpost');", "#")
        ' Write Off appears only when nothing has been written off and a balance remains. For
        ' example, a total of 500 with 450 received leaves 50, so the action shows.
        If mcWriteoffAmount = 0 And mcInvoiceTotalAmount >= 0 And mcInvoiceTotalAmount - mcAmountReceived > 0 Then .AddAction("Write Off", "Submit('WriteOff');", "#")
        ' Close appears for advance billings with an unapplied remainder. For example, a total of
        ' 1000 with 600 applied leaves 400.
        If miAdvanceBill = 1 And mcInvoiceTotalAmount - mcAdvanceApplied > 0 Then .AddAction("Close", "Submit('Close');", "#")
      End If
      .AddAction("Print", "Submit('Print');", "#")
    End With

    If mbCanSave Then
      ctlFormButtons.AddStandardButtons(True)
      AddSecondButton()
    End If
    AddField("InvoiceKey", mlInvoiceKey)
    AddField("Keys", sPrepays)
    ' A locked page sends noprompt = 1.
    If mbLocked Then AddField("noprompt", 1)
  End Sub

  ''' <summary>
  ''' When sptInvoiceGetFull returns no row, a close script is added and every field keeps its
  ''' previous value.
  ''' </summary>
  Private Function GetInvoiceInfo()
    d.RemoveParameters()
    d.AddParameter("@InvoiceKey", SqlDbType.Int, 16, u.DBValue(mlInvoiceKey), 0, 0)
    Dim dr As DataRow = d.ExecuteDataRow("sptInvoiceGetFull")
    If Not d.Populated Then
      AddCloseScript()
      Exit Function
    End If
    msClientName = u.OverrideNull(dr("ClientName"))
    msInvoiceNumber = u.OverrideNull(dr("InvoiceNumber"))
    miAdvanceBill = u.OverrideNull(dr("AdvanceBill"), 0)
    mcInvoiceTotalAmount = u.OverrideNull(dr("InvoiceTotalAmount"), 0, 2)
    ' The result is the total minus (retainer + received − prepay + writeoff + discount). For
    ' example, 1000 − (100 + 300 − 50 + 0 + 20) = 630.
    mcAppliedAmount = u.OverrideNull(dr("RetainerAmount"), 0, 2) + u.OverrideNull(dr("AmountReceived"), 0, 2) - u.OverrideNull(dr("PrepayAmount"), 0, 2) + u.OverrideNull(dr("WriteOffAmount"), 0, 2) + u.OverrideNull(dr("DiscountAmount"), 0, 2)
    mcAppliedAmount = u.OverrideBlank(mcInvoiceTotalAmount - mcAppliedAmount, 0, "", 2)
    mcAdvanceApplied = u.OverrideNull(dr("AdvanceApplied"), 0, 2)
    mlClassKey = u.OverrideNull(dr("ClassKey"), 0)
    msClientID = u.OverrideNull(dr("ClientID"))
    miInvoiceStatus = u.OverrideNull(dr("InvoiceStatus"), 1)
    miPosted = u.OverrideNull(dr("Posted"), 0)
    miPaid = u.OverrideNull(dr("Paid"), 0)
    miAdvanceBill = u.OverrideNull(dr("AdvanceBill"), 0)
    msInvoiceNumber = u.OverrideNull(dr("InvoiceNumber"))
    miWIPPost = u.OverrideNull(dr("WIPPost"), 0)
    mcInvoiceTotalAmount = u.OverrideNull(dr("InvoiceTotalAmount"), 0, 2)
    mcAmountReceived = u.OverrideNull(dr("AmountReceived"), 0, 2)
    mlApprovedByKey = u.OverrideNull(dr("ApprovedByKey"), 0)
    mcWriteoffAmount = u.OverrideNull(dr("WriteoffAmount"), 0, 2)
    miUseDetail = u.OverrideNull(dr("UseDetail"), 0)
    miParentInvoice = u.OverrideNull(dr("ParentInvoice"), 0)
    mlParentInvoiceKey = u.OverrideNull(dr("ParentInvoiceKey"), 0)
    ' Posted invoices cannot be saved. Paid or WIP-posted ones are locked but still saveable. With
    ' neither flag, a user lacking accteditanytime cannot save, and mbLocked keeps its prior value
    ' on that path.
    mbCanSave = True
    If miInvoiceStatus = 1 Or miInvoiceStatus = 3 Or mbAddMode = True Then
      mbLocked = False
    Else
      If miPaid = 1 Or miWIPPost = 1 Or miPosted = 1 Then
        mbLocked = True
        If miPosted <> 0 Then mbCanSave = False
      Else
        If s.Right("accteditanytime") Then
          mbLocked = False
        Else
          mbCanSave = False
        End If
      End If
    End If
    If mbCanSave Then
      miRestrict = 0
    Else
      miRestrict = 1
    End If
  End Function

  Private Sub Insert(ByVal CheckKey As Int64, ByVal sDesc As String, ByVal Amount As Double)
    Dim lRet As Int64
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
    d.AddParameter("@CheckKey", SqlDbType.Int, 16, u.DBValue(CheckKey), 0, 0)
    d.AddParameter("@InvoiceKey", SqlDbType.Int, 16, mlInvoiceKey, 0, 0)
    d.AddParameter("@SalesAccountKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
    d.AddParameter("@OfficeKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
    d.AddParameter("@DepartmentKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
    d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(mlClassKey, 0), 0, 0)
    d.AddParameter("@Description", SqlDbType.VarChar, 500, sDesc, 0, 0)
    d.AddParameter("@Amount", SqlDbType.Money, 16, u.DBValue(Amount), 0, 0)
    d.AddParameter("@Prepay", 1, 0, 0)
    d.AddParameter("@NoOverApplyCheck", 0, 0, 0)
    d.AddIdentity("@oIdentity")
    d.ExecNonQuery("sptCheckApplInsert")
    ' The return value is inspected only when the call itself raised no errors. Codes -1 to -3 map
    ' to the over-apply and date messages, and other negatives add no message.
    If d.ErrorCount = 0 Then
      lRet = d.ReturnValue
      If lRet < 0 Then
        Select Case lRet
          Case -3
            u.ErrorAdd("You can only apply a prepayment to an invoice date prior to the invoice. Apply this check as a receipt")
          Case -2
            u.ErrorAdd("You can not apply more than the total amount of the check")
          Case -1
            u.ErrorAdd("You can not apply more than the total amount of the invoice")
        End Select
      End If
    End If
  End Sub

  ''' <summary>
  ''' Changes the amount and description of an existing application. Unlike Insert, it reads the
  ''' return value without first checking d.ErrorCount.
  ''' </summary>
  Private Sub Update(ByVal CheckApplKey As Int64, ByVal Description As String, ByVal Amount As Double)
    Dim lRet As Int64
    d.RemoveParameters()
    d.AddParameter("@CheckApplKey", SqlDbType.Int, 16, u.DBValue(CheckApplKey), 0, 0)
    d.AddParameter("@InvoiceKey", SqlDbType.Int, 16, mlInvoiceKey, 0, 0)
    d.AddParameter("@SalesAccountKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
    d.AddParameter("@OfficeKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
    d.AddParameter("@DepartmentKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
    d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(mlClassKey, 0), 0, 0)
    d.AddParameter("@Description", SqlDbType.VarChar, 500, Description, 0, 0)
    d.AddParameter("@Amount", SqlDbType.Money, 16, u.DBValue(Amount), 0, 0)
    d.ExecNonQuery("sptCheckApplUpdate")
    lRet = d.ReturnValue
    If lRet < 0 Then
      Select Case lRet
        Case -3
          u.ErrorAdd("You can only apply a check to invoices prior to the check date. Apply this check as a prepayment")
        Case -2
          u.ErrorAdd("You can not apply more than the total amount of the check")
        Case -1
          u.ErrorAdd("You can not apply more than the total amount of the invoice")
      End Select
    End If
  End Sub

  ''' <summary>
  ''' Returns the procedure's return value narrowed with CType to Int16, which throws an
  ''' OverflowException for values outside the Int16 range. Page_Load logs the unapply only for
  ''' results of 0 or more.
  ''' </summary>
  Private Function Delete(ByVal CheckApplKey) As Int16
    Dim lRet As Int64
    d.RemoveParameters()
    d.AddParameter("@CheckApplKey", SqlDbType.Int, 16, CheckApplKey, 0, 0)
    d.ExecNonQuery("sptCheckApplDelete")
    lRet = d.ReturnValue
    If lRet < 0 Then
      Select Case lRet
        Case -1
          u.ErrorAdd("This value could not be deleted")
        Case -2
          u.ErrorAdd("This value can not be deleted as it would cause the applied amount to be greater than the check amount")
      End Select
    End If
    Return CType(lRet, Int16)
  End Function

  ''' <summary>
  ''' On success, the in-memory flags are updated instead of reloading, so the action list built
  ''' afterwards already shows the posted state. Failure messages come from
  ''' f.GetPostingErrorMessage, given the session's GL close date.
  ''' </summary>
  Private Function Post() As Boolean
    If Not s.Right("gl_postclientinvoice") Then Return False
    Dim lRet As Int32
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
    d.AddParameter("@InvoiceKey", mlInvoiceKey, 0, 0)
    d.ExecNonQuery("spGLPostInvoice")
    lRet = d.ReturnValue
    If lRet < 0 Then
      u.ErrorAdd(f.GetPostingErrorMessage("INVOICE", lRet, s.Session("GL_GLClosedDate")))
      Return False
    Else
      miPosted = 1
      mbCanSave = False
      Return True
    End If
  End Function

  ''' <summary>
  ''' Codes -2 to -4 give specific messages and any other negative code reports the raw value.
  ''' Success logs an event and resets the posted and save flags before the caller reloads.
  ''' </summary>
  Private Function UnPost() As Boolean
    If Not s.Right("gl_unpost") Then Return False
    Dim lRet As Int32
    d.RemoveParameters()
    d.AddParameter("@InvoiceKey", mlInvoiceKey, 0, 0)
    d.AddParameter("@UserKey", s.UserKey, 0, 0)
    d.ExecNonQuery("spGLUnPostInvoice")
    lRet = d.ReturnValue
    If lRet < 0 Then
      Select Case lRet
        Case -2
          u.ErrorAdd("You can not unpost an invoice prior to the GL Close Date of " & s.Session("GL_GLClosedDate"))
          Return False
        Case -3
          u.ErrorAdd("This invoice has transactions that have been marked as cleared in the General Ledger and can not be unposted")
          Return False
        Case -4
          u.ErrorAdd("This invoice has prebilled orders on it with posted vendor invoices and can not be unposted")
          Return False
        Case Else
          u.ErrorAdd("There was an error unposting the transaction " & d.ReturnValue)
          Return False
      End Select
    Else
      f.LogEvent(s, "Client Invoice", mlInvoiceKey, "Unposted", 0, "Invoice " & msInvoiceNumber & " was unposted", msInvoiceNumber, msClientID)
      miPosted = 0
      mbCanSave = True
      Return True
    End If
  End Function

  ''' <summary>
  ''' Negative codes -1 to -4 add a message and return False. Any other return value redirects to
  ''' invoice_header.aspx, using that value as the InvoiceKey.
  ''' </summary>
  Private Function WriteOff(ByVal DoWriteOff As Int16) As Boolean
    Dim lRet As Int64
    d.RemoveParameters()
    d.AddParameter("@InvoiceKey", mlInvoiceKey, 0, 0)
    d.AddParameter("@DoWriteOff", DoWriteOff, 0, 0)
    d.ExecNonQuery("sptInvoiceWriteOff")
    lRet = d.ReturnValue
    Select Case lRet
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
        Response.Redirect(u.BuildLink("invoice_header.aspx", "InvoiceKey=" & d.ReturnValue))
    End Select
  End Function

  ''' <summary>
  ''' Sets status 2 and then redirects back to this page, which ends the current request.
  ''' </summary>
  Private Sub SubmitForApproval()
    d.RemoveParameters()
    d.AddParameter("@InvoiceKey", mlInvoiceKey, 0, 0)
    d.AddParameter("@Status", 2, 0, 0)
    d.ExecNonQuery("sptInvoiceChangeStatus")
    Response.Redirect(u.BuildLink("invoice_payment.aspx", "InvoiceKey=" & mlInvoiceKey))
  End Sub

  ''' <summary>
  ''' Sets status 4, but only when the current user is the invoice's designated approver.
  ''' </summary>
  Private Sub Approve()
    If mlApprovedByKey <> s.UserKey Then Exit Sub
    d.RemoveParameters()
    d.AddParameter("@InvoiceKey", mlInvoiceKey, 0, 0)
    d.AddParameter("@Status", 4, 0, 0)
    d.ExecNonQuery("sptInvoiceChangeStatus")
  End Sub

  ''' <summary>
  ''' Sets status 3 under the same approver check as Approve.
  ''' </summary>
  Private Sub Reject()
    If mlApprovedByKey <> s.UserKey Then Exit Sub
    d.RemoveParameters()
    d.AddParameter("@InvoiceKey", mlInvoiceKey, 0, 0)
    d.AddParameter("@Status", 3, 0, 0)
    d.ExecNonQuery("sptInvoiceChangeStatus")
  End Sub

  ''' <summary>
  ''' Sets status 1. Codes -1 to -4 block it when the invoice is used as an advance billing or
  ''' credit, has approved children, or has applied payments. Success logs an event and updates
  ''' miInvoiceStatus locally.
  ''' </summary>
  Private Sub UnApprove()
    d.RemoveParameters()
    d.AddParameter("@InvoiceKey", mlInvoiceKey, 0, 0)
    d.AddParameter("@Status", 1, 0, 0)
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
      f.LogEvent(s, "Client Invoice", mlInvoiceKey, "Unapproved", 0, "Invoice " & msInvoiceNumber & " was unapproved", msInvoiceNumber, msClientID)
      miInvoiceStatus = 1
    End If
  End Sub

  ''' <summary>
  ''' Passes this single invoice as the InvoiceKeys parameter to the BillingInvoice report.
  ''' </summary>
  Private Sub Print()
    AddParam("InvoiceKeys", mlInvoiceKey)
    RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.BillingInvoice, True)
  End Sub

End Class
End Namespace
