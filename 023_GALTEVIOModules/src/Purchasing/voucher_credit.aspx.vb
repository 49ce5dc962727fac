' Lets a user link vendor invoices and vendor credits in either direction, and drives the
' voucher's approval and GL posting from the same page. Page_Load first reads the voucher through
' GetInvoiceInfo and sends unapproved vouchers (status below 4) back to the header page. It then
' uses the sign of the voucher total to pick a mode: a negative total is a credit applied to other
' invoices, and any other total has credits applied to it. On postback the pressed button runs
' Post, UnPost, Approve, Unapprove, SubmitForApproval, or a Save loop that calls Insert, Update or
' Delete for each listed row. GetInvoiceInfo runs again after each action so the shared fields
' match the stored voucher before the list, tabs and actions are built.
Namespace Purchasing
Public Class voucher_credit
  Inherits GALTEVIO.Framework.Page

  ''' <summary>
  ''' Voucher being edited, taken from the VoucherKey query-string value and later replaced by the
  ''' key in the stored row.
  ''' </summary>
  Protected mlVoucherKey As Long
  Protected miUsePO As Short
  Protected miBilled As Short
  Protected miPaid As Short
  Protected miWIPPost As Short
  Protected miBillingDetail As Short
  ''' <summary>
  ''' Worked out near the end of Page_Load and used only to decide whether the Unapprove action is
  ''' offered.
  ''' </summary>
  Protected mbLocked As Boolean
  ''' <summary>
  ''' Voucher total read from the stored row; a value below zero marks this voucher as a credit and
  ''' switches the page into apply-to-invoices mode.
  ''' </summary>
  Protected mcVoucherTotal As Double
  ''' <summary>
  ''' Approval status; values below 4 count as not yet approved, SubmitForApproval sets 2, Approve
  ''' sets 4 and a successful Unapprove sets 1.
  ''' </summary>
  Protected miStatus As Integer
  Protected msHeaderProjectNumber As String
  Protected msHeaderProjectName As String
  Protected mlHeaderProjectKey As Long
  Protected msHeaderClassID As String
  Protected mlHeaderClassKey As Long
  Protected mlCompanyKey As Long
  Protected mlRecurringParentKey As Long
  Protected mlApprovedByKey As Long
  Protected miPosted As Integer
  Protected msInvoiceNumber As String
  Protected msVendorID As String
  Protected mlVendorKey As Long
  Protected mcExpenseTotal As Double
  Protected mcPOTotal As Double
  Protected miRestrict As Short
  Protected mcAppliedCredit As Double
  Protected mcAppliedPayment As Double
  Protected mlGLCompanyKey As Long

#Region " Web Form Designer Generated Code "

  'This call is required by the Web Form Designer.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

  End Sub

  Private designerPlaceholderDeclaration As System.Object

  Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    'CODEGEN: This method call is required by the Web Form Designer
    'Do not modify it using the code editor.
    InitializeComponent()
  End Sub

#End Region


  Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    InitPage("purch_editvoucher", "")
    mlVoucherKey = u.OverrideBlank(QS("VoucherKey", False), 0, "")
    mlCompanyKey = s.CompanyKey

    ' Must run before anything else, because every later branch reads the status, total, vendor
    ' and GL company it fills in.
    GetInvoiceInfo()

    ' Unapproved vouchers get no credit page, so the user goes back to the Invoice tab instead.
    If miStatus < 4 Then
      Response.Redirect(u.BuildLink("voucher_header.aspx", "VoucherKey=" & mlVoucherKey, False))
    End If

    Dim dv As DataView
    Dim drv As DataRowView
    Dim sAmt As String
    Dim sDesc As String
    Dim sITKeys As String

    ' The sign of the total picks the mode. Example: a total of -150.00 lists the invoices this
    ' credit can be applied to (@Side 1), while a total of 400.00 lists the credits that can be
    ' applied to this invoice (@Side 0).
    If mcVoucherTotal < 0 Then
      If IsPostBack Then
        ' The pressed button decides the action, and each state change is followed by
        ' GetInvoiceInfo so the fields match the stored voucher.
        GetButton("Save", "CommandButton")
        Select Case msCommandButton
          Case "Post"
            Post()
            GetInvoiceInfo()
          Case "Unpost"
            UnPost()
            GetInvoiceInfo()
          Case "Approve"
            Approve()
            GetInvoiceInfo()
          Case "Unapprove"
            Unapprove()
            GetInvoiceInfo()
          Case "SubmitForApproval"
            SubmitForApproval()
            GetInvoiceInfo()
          Case "Save"
            d.RemoveParameters(False)
            d.AddParameter("@VendorKey", SqlDbType.Int, mlVendorKey)
            d.AddParameter("@VoucherKey", SqlDbType.Int, mlVoucherKey)
            d.AddParameter("@Side", 1, 0, 0)
            d.AddParameter("@GLCompanyKey", SqlDbType.Int, mlGLCompanyKey)
            ' The same list the user saw is fetched again so that the posted CHK_, AMT_ and DESC_
            ' fields can be matched to each row's VoucherKey.
            dv = d.ExecuteDataView("sptVoucherCreditGetList")
            For Each drv In dv
              If u.OverrideBlank(Request.Form.Item("CHK_" & drv("VoucherKey")), 0, "") > 0 Then
                sAmt = u.OverrideBlank(Request.Form.Item("AMT_" & drv("VoucherKey")))
                sDesc = u.OverrideBlank(Request.Form.Item("DESC_" & drv("VoucherKey")))

                ' Rules for each checked row: a nonzero numeric amount updates an existing
                ' application (Applied = 1) or inserts a new one. An amount of 0 leaves the row as
                ' it is, a blank amount removes an existing application, and non-numeric text
                ' stops the loop with an error. Example: a checked row with AMT '25.50' and
                ' Applied 0 calls Insert for 25.50.
                If sAmt.Length > 0 Then
                  If IsNumeric(sAmt) Then
                    If CDbl(sAmt) = 0 Then
                      'do nothing
                    Else
                      If drv("Applied") = 1 Then
                        Update(u.OverrideNull(drv("VoucherCreditKey"), 0), sDesc, CDbl(sAmt))
                        ' Insert and Update report over-application through the error list, so the
                        ' first failing row rolls back and ends the loop, and later rows are not
                        ' processed.
                        If u.ErrorCount > 0 Then
                          d.RollbackTransaction()
                          Exit For
                        End If
                      Else
                        ' In credit mode the listed row is the invoice being paid, so its key goes
                        ' first and this voucher is passed as the credit.
                        Insert(u.OverrideNull(drv("VoucherKey"), 0), mlVoucherKey, sDesc, CDbl(sAmt))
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
                Else
                  If drv("Applied") = 1 Then
                    Delete(u.OverrideNull(drv("VoucherKey"), 0), u.OverrideNull(drv("VoucherCreditKey"), 0))
                    ' The log text names this voucher as the credit and the row's invoice as the
                    ' one it had been applied to.
                    f.LogEvent(s, "Vendor Invoice", mlVoucherKey, "Unapplied", 0, "Invoice " & msInvoiceNumber & " was unapplied as a credit against invoice " & drv("InvoiceNumber"), msInvoiceNumber, msVendorID, 0)
                    If u.ErrorCount > 0 Then
                      d.RollbackTransaction()
                      Exit For
                    End If
                  End If
                End If
              End If
            Next
        End Select
        ' Reloads the voucher so the totals reflect what was saved before the list is bound again.
        GetInvoiceInfo()
      End If

      ' Credit mode shows only the apply table.
      tblApply.Visible = True
      tblApplied.Visible = False

      d.RemoveParameters(False)
      d.AddParameter("@VendorKey", SqlDbType.Int, mlVendorKey)
      d.AddParameter("@VoucherKey", SqlDbType.Int, mlVoucherKey)
      d.AddParameter("@Side", 1, 0, 0)
      d.AddParameter("@GLCompanyKey", SqlDbType.Int, mlGLCompanyKey)
      ' The view bound here is also the one used below to build the Keys field.
      dv = d.ExecuteDataView("sptVoucherCreditGetList")
      ApplyList.DataSource = dv
      ApplyList.s = s
      ApplyList.Theme = mlTheme
      ApplyList.DataBind()
      If u.ErrorCount > 0 Then
        ApplyErrorBox.AddError(u.ErrorGetHTML(False))
      End If

    Else
      If IsPostBack Then
        GetButton("Save", "CommandButton")
        Select Case msCommandButton
          Case "Post"
            Post()
            GetInvoiceInfo()
          Case "Unpost"
            UnPost()
            GetInvoiceInfo()
          Case "Approve"
            Approve()
            GetInvoiceInfo()
          Case "Unapprove"
            Unapprove()
            GetInvoiceInfo()
          Case "SubmitForApproval"
            SubmitForApproval()
            GetInvoiceInfo()
          Case "Save"
            d.RemoveParameters(False)
            d.AddParameter("@VendorKey", SqlDbType.Int, mlVendorKey)
            d.AddParameter("@VoucherKey", SqlDbType.Int, mlVoucherKey)
            d.AddParameter("@Side", 0, 0, 0)
            d.AddParameter("@GLCompanyKey", SqlDbType.Int, mlGLCompanyKey)
            dv = d.ExecuteDataView("sptVoucherCreditGetList")
            For Each drv In dv
              If u.OverrideBlank(Request.Form.Item("CHK_" & drv("VoucherKey")), 0, "") > 0 Then
                sAmt = u.OverrideBlank(Request.Form.Item("AMT_" & drv("VoucherKey")))
                sDesc = u.OverrideBlank(Request.Form.Item("DESC_" & drv("VoucherKey")))

                If sAmt.Length > 0 Then
                  If IsNumeric(sAmt) Then
                    If CDbl(sAmt) = 0 Then
                      'do nothing
                    Else
                      If drv("Applied") = 1 Then
                        Update(u.OverrideNull(drv("VoucherCreditKey"), 0), sDesc, CDbl(sAmt))
                        If u.ErrorCount > 0 Then
                          d.RollbackTransaction()
                          Exit For
                        End If
                      Else
                        ' The roles are reversed here: this voucher is the invoice and the listed
                        ' row is the credit applied to it.
                        Insert(mlVoucherKey, u.OverrideNull(drv("VoucherKey"), 0), sDesc, CDbl(sAmt))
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
                Else
                  If drv("Applied") = 1 Then
                    Delete(mlVoucherKey, u.OverrideNull(drv("VoucherCreditKey"), 0))
                    ' The log text is the reverse of the credit-mode message: the row's invoice is
                    ' the credit and this voucher is the invoice.
                    f.LogEvent(s, "Vendor Invoice", mlVoucherKey, "Unapplied", 0, "Invoice " & drv("InvoiceNumber") & " was unapplied as a credit against invoice " & msInvoiceNumber, msInvoiceNumber, msVendorID, 0)
                    If u.ErrorCount > 0 Then
                      d.RollbackTransaction()
                      Exit For
                    End If
                  End If
                End If
              End If
            Next
        End Select
        GetInvoiceInfo()
      End If

      ' Invoice mode shows only the applied table.
      tblApply.Visible = False
      tblApplied.Visible = True

      d.RemoveParameters(False)
      d.AddParameter("@VendorKey", SqlDbType.Int, mlVendorKey)
      d.AddParameter("@VoucherKey", SqlDbType.Int, mlVoucherKey)
      d.AddParameter("@Side", 0, 0, 0)
      d.AddParameter("@GLCompanyKey", SqlDbType.Int, mlGLCompanyKey)
      dv = d.ExecuteDataView("sptVoucherCreditGetList")
      AppliedList.DataSource = dv
      AppliedList.s = s
      AppliedList.Theme = mlTheme
      AppliedList.DataBind()
      If u.ErrorCount > 0 Then
        AppliedErrorBox.AddError(u.ErrorGetHTML(False))
      End If
    End If

    ' Builds a pipe-separated list of the listed voucher keys. Example: keys 12 and 15 give
    ' '12|15|', which is trimmed to '12|15'; an empty list leaves an empty string.
    sITKeys = ""
    For Each drv In dv
      sITKeys &= drv("VoucherKey") & "|"
    Next
    If sITKeys.Length > 0 Then
      sITKeys = Left(sITKeys, sITKeys.Length - 1)
    End If

    ' Postback actions can reload a status below 4 (for example after Unapprove), which leaves the
    ' voucher unlocked. An approved voucher is locked once it is billed, paid, posted to WIP,
    ' posted, or has billing detail; otherwise the AcctEditAnytime setting decides.
    If miStatus < 4 Then
      mbLocked = False
    Else
      If miBilled = 1 Or miPaid = 1 Or miWIPPost = 1 Or miPosted = 1 Or miBillingDetail = 1 Then
        mbLocked = True
      Else
        If s.AcctEditAnytime Then
          mbLocked = False
        Else
          mbLocked = True
        End If
      End If
    End If

    With ctlFormTabs
      .Theme = CShort(mlTheme)
      .CCSection = GALTEVIO.Framework.Controls.CCSection.Purchasing
      .AddCrumb("Edit Invoice (" & msInvoiceNumber & ")", "")
      .AddTab("Invoice", u.BuildLink("voucher_header.aspx", "VoucherKey=" & mlVoucherKey, False), 80, False)
      .AddTab("Line Items", u.BuildLink("voucher_expense.aspx", "VoucherKey=" & mlVoucherKey, False), 80, False)
      ' The Recurrence tab is offered only for vouchers that are not based on a PO.
      If miUsePO = 0 Then
        .AddTab("Recurrence", u.BuildLink("voucher_recurring.aspx", "VoucherKey=" & mlVoucherKey, False), 80, False)
      End If
      ' The selected tab's label follows the same sign test as the list mode.
      If mcVoucherTotal < 0 Then
        .AddSelectedTab("Apply to Invoices", 80)
      Else
        .AddSelectedTab("Apply Credits", 80)
      End If
      .AddTab("Payments", u.BuildLink("voucher_payment.aspx", "VoucherKey=" & mlVoucherKey, False), 80, False)

      ' For an unapproved voucher, the approver named on it may approve directly, and anyone else
      ' can only submit it for approval.
      If miStatus < 4 Then
        If mlApprovedByKey = s.UserKey Then
          .AddAction("Approve", "Submit('Approve');", "#")
        Else
          .AddAction("Submit for Approval", "Submit('SubmitForApproval');", "#")
        End If
      Else
        ' For an approved voucher, Unapprove is offered only when it is unlocked and unposted;
        ' Post and Unpost each also need their own right and the matching posted flag.
        If mbLocked = False And miPosted = 0 Then
          .AddAction("Unapprove", "Submit('Unapprove');", "#")
        End If

        If s.Right("gl_postvoucher") Then
          If miPosted = 0 Then
            .AddAction("Post", "Submit('Post');", "#")
          End If
        End If

        If (miPosted = 1) Then
          If s.Right("GL_unpost") Then
            .AddAction("Unpost", "Submit('Unpost');", "#")
          End If
        End If
      End If
    End With

    ctlFormButtons.AddStandardButtons(True, False)
    AddSecondButton()

    ' Registers the client calc() call and writes VoucherKey and the Keys list as page fields.
    AddScript("calc", "calc();")
    AddField("VoucherKey", mlVoucherKey)
    AddField("Keys", sITKeys)

  End Sub

  ''' <summary>
  ''' Loads the voucher row into the page's fields, passing each column through OverrideNull with a
  ''' fallback such as 1 for Status and 0 for keys, flags and totals.
  ''' </summary>
  Private Sub GetInvoiceInfo()

    d.RemoveParameters(False)
    d.AddParameter("@VoucherKey", SqlDbType.Int, 16, mlVoucherKey, 0, 0)
    row = d.ExecuteDataRow("sptVoucherGet")

    ' When d.Populated is false, nothing matched the voucher key and the user is sent to
    ' voucher.aspx.
    If d.Populated Then
      mlVoucherKey = u.OverrideNull(row("VoucherKey"), 0)
      msInvoiceNumber = u.OverrideNull(row("InvoiceNumber"), "")
      msVendorID = u.OverrideNull(row("VendorID"), "")
      mlRecurringParentKey = u.OverrideNull(row("RecurringParentKey"), 0)
      msHeaderClassID = u.OverrideNull(row("ClassID"))
      mlHeaderClassKey = u.OverrideNull(row("ClassKey"), 0)
      msHeaderProjectNumber = u.OverrideNull(row("ProjectNumber"))
      msHeaderProjectName = u.OverrideNull(row("ProjectName"))
      mlHeaderProjectKey = u.OverrideNull(row("ProjectKey"), 0)
      mcVoucherTotal = u.OverrideNull(row("VoucherTotal"), 0, 2)
      mlApprovedByKey = u.OverrideNull(row("ApprovedByKey"), 0)
      miStatus = u.OverrideNull(row("Status"), 1)
      miPosted = u.OverrideNull(row("Posted"), 0)
      miUsePO = u.OverrideNull(row("UsePO"), 0)
      miBilled = u.OverrideNull(row("Billed"), 0)
      miWIPPost = u.OverrideNull(row("WIPPost"), 0)
      miBillingDetail = u.OverrideNull(row("BillingDetail"), 0)
      miPaid = u.OverrideNull(row("Paid"), 0)
      mlVendorKey = u.OverrideNull(row("VendorKey"), 0)
      mcPOTotal = u.OverrideNull(row("POTotal"), 0, 2)
      mcExpenseTotal = u.OverrideNull(row("ExpenseTotal"), 0, 2)
      mcAppliedCredit = u.OverrideNull(row("AppliedCredit"), 0, 2)
      mcAppliedPayment = u.OverrideNull(row("AppliedPayment"), 0, 2)
      mlGLCompanyKey = u.OverrideNull(row("GLCompanyKey"), 0)
    Else
      Response.Redirect("voucher.aspx")
    End If

  End Sub

  ''' <summary>
  ''' Records Amount of the credit voucher CreditVoucherKey as applied against VoucherKey. A return
  ''' of -1 means more than the voucher's open amount and -2 means more than the credit's total;
  ''' either one adds an error that the Save loop checks.
  ''' </summary>
  Protected Sub Insert(ByVal VoucherKey As Long, ByVal CreditVoucherKey As Long, ByVal Description As String, ByVal Amount As Double)
    d.RemoveParameters(False)
    d.AddParameter("@VoucherKey", SqlDbType.Int, VoucherKey)
    d.AddParameter("@CreditVoucherKey", SqlDbType.Int, CreditVoucherKey)
    d.AddParameter("@Description", SqlDbType.VarChar, 200, Description, 0, 0)
    d.AddParameter("@Amount", SqlDbType.Money, Amount)
    d.ExecNonQuery("sptVoucherCreditInsert")
    Select Case d.ReturnValue
      Case -1
        u.ErrorAdd("You can not apply more than the open amount of the Voucher")
      Case -2
        u.ErrorAdd("You can not apply more than the total amount of the credit")
    End Select
  End Sub

  ''' <summary>
  ''' Removes one credit application, identified by VoucherCreditKey.
  ''' </summary>
  Protected Sub Delete(ByVal VoucherKey As Long, ByVal VoucherCreditKey As Long)
    d.RemoveParameters(False)
    d.AddParameter("@VoucherCreditKey", VoucherCreditKey, 0, 0)
    d.ExecNonQuery("sptVoucherCreditDelete")
  End Sub

  ''' <summary>
  ''' Changes the description and amount of an existing application, with the same -1 and -2 return
  ''' checks as Insert.
  ''' </summary>
  Protected Sub Update(ByVal VoucherCreditKey As Long, ByVal Description As String, ByVal Amount As Double)
    d.RemoveParameters(False)
    d.AddParameter("@VoucherCreditKey", VoucherCreditKey, 0, 0)
    d.AddParameter("@Description", Description, 0, 0)
    d.AddParameter("@Amount", Amount, 0, 0)
    d.ExecNonQuery("sptVoucherCreditUpdate")
    Select Case d.ReturnValue
      Case -1
        u.ErrorAdd("You can not apply more than the open amount of the Voucher")
      Case -2
        u.ErrorAdd("You can not apply more than the total amount of the credit")
    End Select
  End Sub

  ''' <summary>
  ''' Requires the gl_postvoucher right. A negative return from spGLPostVoucher becomes a message
  ''' that uses the session's GL_GLClosedDate, and only success marks the voucher as posted.
  ''' </summary>
  Private Sub Post()
    If Not s.Right("gl_postvoucher") Then Exit Sub
    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", SqlDbType.Int, mlCompanyKey)
    d.AddParameter("@VoucherKey", SqlDbType.Int, mlVoucherKey)
    d.ExecNonQuery("spGLPostVoucher")
    If d.ReturnValue < 0 Then
      AppendError(f.GetPostingErrorMessage("VOUCHER", d.ReturnValue, s.Session("GL_GLClosedDate")))
      Exit Sub
    End If
    miPosted = 1
  End Sub

  ''' <summary>
  ''' Requires the GL_unpost right. A return of -3 means the voucher falls before the GL closing
  ''' date, and -4 means a GL transaction was cleared; other negative codes add no message. Only
  ''' success logs the event and clears the posted flag.
  ''' </summary>
  Private Sub UnPost()
    If Not s.Right("GL_unpost") Then Exit Sub
    d.RemoveParameters(False)
    d.AddParameter("@VoucherKey", SqlDbType.Int, mlVoucherKey)
    d.AddParameter("@UserKey", s.UserKey, 0, 0)
    d.ExecNonQuery("spGLUnPostVoucher")
    If d.ReturnValue < 0 Then
      Select Case d.ReturnValue
        Case -3
          AppendError("This vendor invoice can not be unposted prior to the GL closing date of " & s.Session("GL_GLClosedDate"))
        Case -4
          AppendError("This vendor invoice can not be unposted because a GL transaction has been cleared")
      End Select
    Else
      f.LogEvent(s, "Vendor Invoice", mlVoucherKey, "Unposted", 0, "Vendor Invoice " & msInvoiceNumber & " was unposted", msInvoiceNumber, msVendorID, 0)
      miPosted = 0
    End If
  End Sub

  ''' <summary>
  ''' Sets status 4 with today's short date and no comments; no return value is checked here, so the
  ''' reload in Page_Load shows the stored result.
  ''' </summary>
  Private Sub Approve()
    d.RemoveParameters(False)
    d.AddParameter("@VoucherKey", SqlDbType.Int, mlVoucherKey)
    d.AddParameter("@Status", SqlDbType.SmallInt, 4)
    d.AddParameter("@ApprovedDate", Now.ToShortDateString, 0, 0)
    d.AddParameter("@ApprovalComments", DBNull.Value, 0, 0)
    d.ExecNonQuery("sptVoucherUpdateStatus")
    miStatus = 4
  End Sub

  ''' <summary>
  ''' Each negative return from sptVoucherUnApprove maps to its own message, and only a non-negative
  ''' return logs the event and sets status 1.
  ''' </summary>
  Private Sub Unapprove()
    d.RemoveParameters(False)
    d.AddParameter("@VoucherKey", SqlDbType.Int, mlVoucherKey)
    d.ExecNonQuery("sptVoucherUnApprove")
    If d.ReturnValue < 0 Then
      Select Case d.ReturnValue
        Case -5
          AppendError("You can not unapprove a vendor invoice that has been billed or Written Off")
        Case -4
          AppendError("The credit has been applied to other invoices and can not be unapproved")
        Case -3
          AppendError("The Invoice has been billed and posted to WIP and can not be approved")
        Case -2
          AppendError("Payments \ Credits have been applied against the invoice and it can not be unapproved")
        Case -1
          AppendError("The Invoice has been posted and can not be unapproved")
      End Select
    Else
      f.LogEvent(s, "Vendor Invoice", mlVoucherKey, "Unapproved", 0, "Vendor Invoice " & msInvoiceNumber & " was unapproved", msInvoiceNumber, msVendorID, 0)
      miStatus = 1
    End If
  End Sub

  ''' <summary>
  ''' Sets status 2 with no approval date or comments, using the same procedure as Approve.
  ''' </summary>
  Private Sub SubmitForApproval()
    d.RemoveParameters(False)
    d.AddParameter("@VoucherKey", SqlDbType.Int, mlVoucherKey)
    d.AddParameter("@Status", SqlDbType.SmallInt, 2)
    d.AddParameter("@ApprovedDate", DBNull.Value, 0, 0)
    d.AddParameter("@ApprovalComments", DBNull.Value, 0, 0)
    d.ExecNonQuery("sptVoucherUpdateStatus")
    miStatus = 2
  End Sub

End Class
End Namespace
