' Applies a vendor payment (check) against open vouchers, records discount and 1099-excluded
' amounts per voucher, and posts, unposts or voids the payment. Page_Load loads the payment header
' through GetCheckInfo and derives the restriction flag. On postback it validates form fields
' named by voucher key, writes them in one transaction through Insert, Update or Delete, and then
' runs Post, Unpost or Void. Finally it rebinds the voucher and prepay grids, whose cells
' FormatPayAmount and FormatDiscountAmount render as the same named fields. Exclude1099Only
' governs most branches: when set, only the excluded amounts may change.
Namespace Purchasing
Public Class check_voucher
  Inherits GALTEVIO.Framework.Page

  Protected mlCompanyKey As Long
  Protected mlPaymentKey As Long
  Protected mlVoucherKey As Long
  Protected mlVendorKey As Long
  ''' <summary>
  ''' Nonzero once the payment has a void counterpart; together with miPosted it locks the page into
  ''' restricted mode.
  ''' </summary>
  Protected mlVoidPaymentKey As Long
  ''' <summary>
  ''' Loaded from the payment record, then replaced on postback by the form's Total field before the
  ''' over-apply check.
  ''' </summary>
  Protected mcPaymentAmount As Double
  Protected miPosted As Short
  Protected miRestrict As Short
  Protected mcGLTotal As Double
  Protected mlClassKey As Long
  Protected msCheckNumber As String
  Protected msVendorID As String
  Protected mcDiscountAmount As Double
  Protected mcAmount As Double
  Protected PageList As GALTEVIO.Framework.Controls.DataGrid
  ''' <summary>
  ''' Pipe-joined VoucherKey values of the rendered rows, sent back to the page as the hidden field
  ''' Keys.
  ''' </summary>
  Private msKeys As String = ""
  Protected PrepayList As GALTEVIO.Framework.Controls.DataGrid
  Protected trPrepay As System.Web.UI.HtmlControls.HtmlTableRow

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

    Dim oPageDV As DataView
    Dim oPageDR As DataRowView
    Dim sAmount As String
    Dim sDiscAmount As String
    Dim sExclude1099Amount As String
    Dim cAmount As Double

    InitPage("purch_editpayment", "")
    ' A missing or blank PaymentKey becomes 0.
    mlPaymentKey = u.OverrideBlank(QS("PaymentKey", False), 0)
    mlCompanyKey = s.CompanyKey

    'Get the check info.
    GetCheckInfo()

    msListingPage = u.BuildLink("check_invoice.aspx", "PaymentKey=" & mlPaymentKey, False)

    ' Recomputed on every request because it depends on the header just loaded; Post and Unpost
    ' change it again later in the request.
    If miPosted = 1 Or mlVoidPaymentKey > 0 Then
      miRestrict = 1
    Else
      miRestrict = 0
    End If

    If IsPostBack Then

      GetButton("Save", "CommandButton")

      ' Every action button saves the applied amounts first, so Post, Unpost and Void act on what
      ' the form currently shows.
      Select Case msCommandButton
        Case "Save", "Post", "Unpost", "Void"

          d.RemoveParameters(False)
          d.AddParameter("@PaymentKey", SqlDbType.Int, mlPaymentKey)
          d.AddParameter("@Restrict", miRestrict, 0, 0)
          ' Uses the same procedure and restrict flag as the display query further down, so these
          ' rows match the fields that were rendered.
          oPageDV = d.ExecuteDataView("sptPaymentDetailGetVoucherList")

          ' Rows are ordered by their stored Amount, which sets the order of writes in the save
          ' loop: for a negative payment, DESC puts -5 before -50.
          If mcPaymentAmount >= 0 Then
            oPageDV.Sort = "Amount"
          Else
            oPageDV.Sort = "Amount DESC"
          End If

          'Check the posted values using apply on the form
          cAmount = 0
          ' First pass only validates and totals; nothing is written until every row passes.
          For Each oPageDR In oPageDV

            ' The row counts as applied only if its CHK_<VoucherKey> field is present and
            ' positive; a missing field becomes 0.
            If u.OverrideBlank(Request.Form.Item("CHK_" & oPageDR.Item("VoucherKey")), 0) > 0 Then

              sAmount = u.OverrideBlank(Request.Form.Item("AMT_" & oPageDR.Item("VoucherKey")))
              sExclude1099Amount = u.OverrideBlank(Request.Form.Item("Exclude1099_" & oPageDR.Item("VoucherKey")))

              If sAmount.Length > 0 Then
                If IsNumeric(sAmount) Then
                  ' Each nonzero amount is rounded to 2 places before being added to the running
                  ' total.
                  If CDbl(sAmount) <> 0 Then cAmount = cAmount + u.OverrideBlank(sAmount, 0, , 2)
                End If

                If sExclude1099Amount.Length > 0 Then
                  If IsNumeric(sExclude1099Amount) And IsNumeric(sAmount) Then
                    'they don't match so something else is wrong, display a message
                    If (CDbl(sAmount) < 0 And CDbl(sAmount) - CDbl(sExclude1099Amount) > 0) Or (CDbl(sAmount) >= 0 And CDbl(sAmount) - CDbl(sExclude1099Amount) < 0) Then u.ErrorAdd("An amount excluded from the 1099 may not be more than the amount paid")

                    ' The exclusion must have the same sign as the amount; amount 100 with
                    ' exclusion -10 is rejected.
                    If (CDbl(sAmount) < 0 And CDbl(sExclude1099Amount) > 0) Or (CDbl(sAmount) > 0 And CDbl(sExclude1099Amount) < 0) Then u.ErrorAdd("The amount excluded from the 1099 may not be negative")
                  End If
                End If
              End If
            End If
          Next

          mcPaymentAmount = u.OverrideBlank(Request.Form.Item("Total"), 0, , 2)
          ' Rounding the sum removes floating-point residue, so 0.1 + 0.2 compares as 0.3 against
          ' the total.
          cAmount = System.Math.Round(cAmount, 2)

          ' Skipped in exclusion-only mode because applied amounts are not rewritten there. For
          ' total 500, applying 520 fails; for a total of -100, a sum of -120 fails because -100 >
          ' -120.
          If Exclude1099Only() = 0 Then
            If mcPaymentAmount > 0 Then
              If cAmount > mcPaymentAmount Then u.ErrorAdd("You can not apply more than the total amount of the check")
            Else
              If mcPaymentAmount > cAmount Then u.ErrorAdd("You can not apply more than the total amount of the check")
            End If
          End If

          'Save the values if we can
          If u.ErrorCount = 0 Then

            ' All writes share one transaction; the first failing row rolls everything back and
            ' ends the loop.
            d.BeginTransaction()

            For Each oPageDR In oPageDV

              If u.OverrideBlank(Request.Form.Item("CHK_" & oPageDR.Item("VoucherKey")), 0) > 0 Then

                sAmount = u.OverrideBlank(Request.Form.Item("AMT_" & oPageDR.Item("VoucherKey")))
                sDiscAmount = u.OverrideBlank(Request.Form.Item("DISC_" & oPageDR.Item("VoucherKey")))
                sExclude1099Amount = u.OverrideBlank(Request.Form.Item("Exclude1099_" & oPageDR.Item("VoucherKey")))

                ' Blank discount or exclusion fields become "0" so the IsNumeric test below
                ' accepts them.
                If sDiscAmount.Length = 0 Then sDiscAmount = 0
                If sExclude1099Amount.Length = 0 Then sExclude1099Amount = 0
                If sAmount.Length > 0 Then
                  If IsNumeric(sAmount) And IsNumeric(sDiscAmount) And IsNumeric(sExclude1099Amount) Then
                    ' A checked row with amount 0 is neither inserted, updated nor deleted, so an
                    ' existing application keeps its stored values.
                    If CDbl(sAmount) <> 0 Then
                      ' Applied = 1 means a payment detail row already exists and is updated by
                      ' its key; otherwise a new one is inserted.
                      If oPageDR.Item("Applied") = 1 Then
                        Update(oPageDR("PaymentDetailKey"), oPageDR("VoucherKey"), sDiscAmount, sExclude1099Amount, sAmount)
                        If u.ErrorCount > 0 Then
                          d.RollbackTransaction()
                          Exit For
                        End If
                      Else
                        Insert(oPageDR("VoucherKey"), sDiscAmount, sExclude1099Amount, sAmount)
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
                ' An unchecked row that was applied is removed, except in exclusion-only mode. The
                ' unapply event is logged only when the delete returns a positive value.
                If Exclude1099Only() = 0 Then
                  If oPageDR.Item("Applied") = 1 Then
                    If Delete(oPageDR("PaymentDetailKey")) > 0 Then
                      f.LogEvent(s, "Payment", mlPaymentKey, "Unapplied", 0, "Invoice " & oPageDR.Item("InvoiceNumber") & " was unapplied from payment " & msCheckNumber, msCheckNumber, msVendorID, 0)
                    End If
                    If u.ErrorCount > 0 Then
                      d.RollbackTransaction()
                      Exit For
                    End If
                  End If
                End If
              End If
            Next

            ' The commit happens only when every row succeeded; otherwise the transaction was
            ' already rolled back inside the loop.
            If u.ErrorCount = 0 Then
              d.CommitTransaction()
              ctlFormButtons.Updated()
            End If

          End If

          ' Actions run after the commit, outside the transaction, and only if saving raised no
          ' error.
          If u.ErrorCount = 0 Then
            Select Case msCommandButton
              Case "Post"
                ' Post and Unpost both require the gl_postpayment right; without it the button
                ' silently does nothing beyond the save.
                If u.ErrorCount = 0 And s.Right("gl_postpayment") = True Then Post()
              Case "Unpost"
                If s.Right("gl_postpayment") = True Then Unpost()
              Case "Void"
                If u.ErrorCount = 0 Then Void()
            End Select
          End If
      End Select
    End If

    ' Requeried after any save or action so the grid shows stored values and the possibly changed
    ' restrict flag. A successful Void has already redirected and does not reach here.
    d.RemoveParameters(False)
    d.AddParameter("@PaymentKey", SqlDbType.Int, mlPaymentKey)
    d.AddParameter("@Restrict", miRestrict, 0, 0)
    oPageDV = d.ExecuteDataView("sptPaymentDetailGetVoucherList")
    oPageDV.Sort = "Applied DESC, InvoiceDate, InvoiceNumber"

    For Each oPageDR In oPageDV
      msKeys = msKeys & oPageDR.Item("VoucherKey") & "|"
    Next
    ' Trims the trailing pipe; keys 12 and 15 give "12|15". With no rows, msKeys stays empty.
    If msKeys.Length > 0 Then msKeys = Left(msKeys, msKeys.Length - 1)

    PageList.DataSource = oPageDV
    PageList.s = s
    PageList.Theme = mlTheme
    PageList.Sort = "Applied DESC, InvoiceDate, InvoiceNumber"
    If s.Right("purch_editvoucher") = False Then
      PageList.RemoveItem("Edit")
    End If
    PageList.DataBind()

    'OK, now do the pre-pay amounts window
    d.RemoveParameters(False)
    d.AddParameter("@PaymentKey", SqlDbType.Int, mlPaymentKey)
    ' The prepay grid's table row is hidden when the procedure returns no rows.
    oPageDV = d.ExecuteDataView("sptPaymentDetailGetPrepayVoucherList")
    If d.Populated = True Then
      PrepayList.DataSource = oPageDV
      PrepayList.s = s
      PrepayList.Theme = mlTheme
      If s.Right("purch_editvoucher") = False Then
        PrepayList.RemoveItem("Edit")
      End If
      PrepayList.DataBind()
    Else
      trPrepay.Visible = False
    End If

    ' Save buttons appear while the payment is unposted and not voided, or on a posted payment in
    ' exclusion-only mode.
    If miPosted = 0 And mlVoidPaymentKey = 0 Then
      ctlFormButtons.AddStandardButtons(True, False)
    Else 'posted
      ' if exclude1099only = true then allow saving of data
      If Exclude1099Only() = 1 Then
        ctlFormButtons.AddStandardButtons(True, False)
      End If
    End If

    With ctlFormTabs
      .Theme = mlTheme
      .CCSection = GALTEVIO.Framework.Controls.CCSection.Purchasing
      .AddCrumb("Edit Payment", "")
      .AddTab("Check Info", u.BuildLink("check_header.aspx", "PaymentKey=" & mlPaymentKey, False), 80, False)
      .AddSelectedTab("Apply to Invoices", 80)
      .AddTab("Apply to Expenses", u.BuildLink("check_expense.aspx", "PaymentKey=" & mlPaymentKey, False), 80, False)
      If s.Right("gl_postpayment") = True Then
        ' Only one of Post or Unpost is offered, chosen by the current posted state.
        If miPosted = 1 Then 'only one can be
          .AddAction("Unpost", "Submit('Unpost');", "#")
        Else
          .AddAction("Post", "Submit('Post');", "#")
        End If
      End If
      ' Void is offered only while the payment has no void counterpart.
      If mlVoidPaymentKey = 0 Then
        .AddAction("Void", "Submit('Void');", "#")
      End If
    End With

    AddField("PaymentKey", mlPaymentKey)
    AddField("Keys", msKeys)
    AddScript("calc", "calc();")

  End Sub

  ''' <summary>
  ''' Returns 1 only when the payment is posted and the user holds purch_editpayment; otherwise 0.
  ''' Insert, Update, Delete handling, the over-apply check, the buttons and both Format functions
  ''' all branch on it.
  ''' </summary>
  Protected Function Exclude1099Only() As Integer

    'if the payment is posted and you CAN edit, then they can ONLY edit the excluded amounts
    Exclude1099Only = 0
    If miPosted = 1 Then
      If s.Right("purch_editpayment") = True Then
        Exclude1099Only = 1
      End If
    End If
  End Function
  ''' <summary>
  ''' Creates a payment detail row tied to a voucher, with no GL account or description and zero
  ''' quantity and unit amount. Does nothing in exclusion-only mode. A negative return value adds a
  ''' message: -2 means the payment is over-applied, -1 means the invoice is over-applied, and
  ''' anything else gives a generic message. These messages are only added when the data layer
  ''' reported no error of its own.
  ''' </summary>
  Private Sub Insert(ByVal VoucherKey As Long, ByVal DiscAmount As Double, ByVal Exclude1099Amount As Double, ByVal Amount As Double)

    If Exclude1099Only() = 1 Then
      Exit Sub
    End If

    d.RemoveParameters(False)

    'Setup the parameters of the stored procedure
    d.AddParameter("@PaymentKey", SqlDbType.Int, 16, u.DBValue(mlPaymentKey), 0, 0)
    d.AddParameter("@GLAccountKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
    d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(mlClassKey, 0), 0, 0)
    d.AddParameter("@VoucherKey", SqlDbType.Int, 16, u.DBValue(VoucherKey), 0, 0)
    d.AddParameter("@Description", SqlDbType.VarChar, 500, DBNull.Value, 0, 0)
    d.AddParameterDec("@Quantity", 0)
    d.AddParameter("@UnitAmount", SqlDbType.Money, 16, 0, 0, 0)
    d.AddParameter("@DiscAmount", SqlDbType.Money, 16, DiscAmount, 0, 0)
    d.AddParameter("@Amount", SqlDbType.Money, 16, Amount, 0, 0)
    d.AddParameter("@Prepay", SqlDbType.TinyInt, 16, 0, 0, 0)
    d.AddParameter("@NoOverApplyCheck", 1, 0, 0)
    d.AddParameter("@OfficeKey", DBNull.Value, 0, 0)
    d.AddParameter("@DepartmentKey", DBNull.Value, 0, 0)
    d.AddParameter("@Exclude1099", SqlDbType.Money, 16, Exclude1099Amount, 0, 0)
    d.AddIdentity("@oIdentity")

    d.ExecNonQuery("sptPaymentDetailInsert")

    If d.ErrorCount = 0 Then
      If d.ReturnValue < 0 Then
        Select Case d.ReturnValue
          Case -2 : u.ErrorAdd("You can not apply more than the amount of the payment")
          Case -1 : u.ErrorAdd("You can not apply more than the total amount of the invoice")
          Case Else : u.ErrorAdd("The system was not able to apply some of the amounts")
        End Select
      End If
    End If

  End Sub
  ''' <summary>
  ''' In exclusion-only mode only the Exclude1099 column is written. Otherwise the full row is
  ''' updated. Negative returns other than -1 and -2 add no message, so the caller continues.
  ''' </summary>
  Private Sub Update(ByVal PaymentDetailKey As Long, ByVal VoucherKey As Long, ByVal DiscAmount As Double, ByVal Exclude1099Amount As Double, ByVal Amount As Double)

    If Exclude1099Only() = 1 Then
      UpdateExclude1099(PaymentDetailKey, Exclude1099Amount)
      Exit Sub
    End If

    d.RemoveParameters(False)

    d.AddParameter("@PaymentDetailKey", SqlDbType.Int, 16, u.DBValue(PaymentDetailKey), 0, 0)
    d.AddParameter("@PaymentKey", SqlDbType.Int, 16, u.DBValue(mlPaymentKey), 0, 0)
    d.AddParameter("@GLAccountKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
    d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(mlClassKey, 0), 0, 0)
    d.AddParameter("@VoucherKey", SqlDbType.Int, 16, VoucherKey, 0, 0)
    d.AddParameter("@Description", SqlDbType.VarChar, 500, DBNull.Value, 0, 0)
    d.AddParameter("@Quantity", SqlDbType.Decimal, 16, 0, 0, 0)
    d.AddParameter("@UnitAmount", SqlDbType.Money, 16, 0, 0, 0)
    d.AddParameter("@DiscAmount", SqlDbType.Money, 16, DiscAmount, 0, 0)
    d.AddParameter("@Amount", SqlDbType.Money, 16, Amount, 0, 0)
    d.AddParameter("@OfficeKey", DBNull.Value, 0, 0)
    d.AddParameter("@DepartmentKey", DBNull.Value, 0, 0)
    d.AddParameter("@Exclude1099", SqlDbType.Money, 16, Exclude1099Amount, 0, 0)

    d.ExecNonQuery("sptPaymentDetailUpdate")

    If d.ReturnValue < 0 Then
      Select Case d.ReturnValue
        Case -2 : u.ErrorAdd("You can not apply more than the amount of the payment")
        Case -1 : u.ErrorAdd("You can not apply more than the total amount of the invoice")
      End Select
    End If

  End Sub

  ''' <summary>
  ''' Writes only the Exclude1099 column of one detail row by plain SQL text, leaving the amount and
  ''' discount as stored.
  ''' </summary>
  Private Sub UpdateExclude1099(ByVal PaymentDetailKey As Long, ByVal Exclude1099Amount As Double)

    d.RemoveParameters(False)

    Dim strSQL As String = "Update tPaymentDetail Set Exclude1099 = " & Exclude1099Amount & " where PaymentDetailKey = " & PaymentDetailKey
    d.ExecNonQuery(CommandType.Text, strSQL, True)

  End Sub
  ''' <summary>
  ''' Returns the procedure's return value. A negative value also adds an error, which the caller
  ''' turns into a rollback; a positive value triggers the unapply log entry.
  ''' </summary>
  Private Function Delete(ByVal PaymentDetailKey As Long) As Short

    d.RemoveParameters(False)
    d.AddParameter("@PaymentDetailKey", SqlDbType.Int, 16, PaymentDetailKey, 0, 0)
    d.ExecNonQuery("sptPaymentDetailDelete")
    If d.ReturnValue < 0 Then u.ErrorAdd("Some of the values could not be unapplied")
    Delete = d.ReturnValue

  End Function
  ''' <summary>
  ''' If no payment row is found, the fields keep their defaults, so the page behaves as an
  ''' unposted, unvoided payment with amount 0.
  ''' </summary>
  Private Sub GetCheckInfo()

    d.RemoveParameters(False)
    d.AddParameter("@PaymentKey", SqlDbType.Int, 16, mlPaymentKey, 0, 0)
    row = d.ExecuteDataRow("sptPaymentGet")
    If d.Populated = True Then
      mlVendorKey = u.OverrideNull(row.Item("VendorKey"), 0)
      mcPaymentAmount = u.OverrideNull(row.Item("PaymentAmount"), 0, 2)
      miPosted = u.OverrideNull(row.Item("Posted"), 0)
      mlVoidPaymentKey = u.OverrideNull(row.Item("VoidPaymentKey"), 0)
      mcGLTotal = u.OverrideNull(row.Item("GLTotal"), 0, 2)
      mlClassKey = u.OverrideNull(row.Item("ClassKey"), 0)
      msCheckNumber = u.OverrideNull(row.Item("CheckNumber"))
      msVendorID = u.OverrideNull(row.Item("VendorID"))
    End If

  End Sub
  ''' <summary>
  ''' In normal mode, renders an editable DISC_&lt;VoucherKey&gt; box plus a hidden OPENDISC_ field.
  ''' In exclusion-only mode, it shows formatted text plus a hidden DISC_ field, so the postback
  ''' still receives the stored discount.
  ''' </summary>
  Protected Function FormatDiscountAmount(ByVal row As DataRowView) As String

    If Exclude1099Only() = 0 Then
      FormatDiscountAmount = "<input type=hidden name='OPENDISC_" & row("VoucherKey") & "' value='" & row("OpenDiscount") & "' >"
      FormatDiscountAmount = FormatDiscountAmount & "<input type=text size=15 class='numbertextbox' name='DISC_" & row("VoucherKey") & "' value='" & (u.OverrideNull(row("DiscAmount"), 0, 2)) & "' onchange='calc();' >"
    Else
      FormatDiscountAmount = u.FormatCurrency(u.OverrideNull(row("DiscAmount"), 0, 2), s.Culture, 2)
      FormatDiscountAmount = FormatDiscountAmount & "<input type=hidden name='DISC_" & row("VoucherKey") & "' value='" & (u.OverrideNull(row("DiscAmount"), 0, 2)) & "' >"
    End If
  End Function
  ''' <summary>
  ''' Computes open = VoucherAmountOpen + Amount - OpenDiscount; for example, 500 + 200 - 10 = 690.
  ''' This value goes only into the hidden OPEN_ field, which Page_Load does not read back. In
  ''' exclusion-only mode the amount is shown as text with a hidden AMT_ copy.
  ''' </summary>
  Protected Function FormatPayAmount(ByVal row As DataRowView) As String

    Dim open As Double

    open = u.OverrideNull(row("VoucherAmountOpen"), 0, 2) + u.OverrideNull(row("Amount"), 0, 2) - u.OverrideNull(row("OpenDiscount"), 0, 2)

    If Exclude1099Only() = 0 Then
      FormatPayAmount = "<input type=hidden name='OPEN_" & row("VoucherKey") & "' value='" & open & "' >"
      FormatPayAmount = FormatPayAmount & "<input type=text size=15 class='numbertextbox' name='AMT_" & row("VoucherKey") & "' value='" & u.OverrideNull(row("Amount"), 0, 2) & "' onchange='calc();' >"
    Else
      FormatPayAmount = u.FormatCurrency(u.OverrideNull(row("Amount"), 0, 2), s.Culture, 2)
      FormatPayAmount = FormatPayAmount & "<input type=hidden name='AMT_" & row("VoucherKey") & "' value='" & u.OverrideNull(row("Amount"), 0, 2) & "' >"
    End If
  End Function
  ''' <summary>
  ''' On success, sets the posted and restricted flags so the rest of this request renders the
  ''' payment as posted. On failure, adds a posting message that includes the GL closed date from
  ''' the session.
  ''' </summary>
  Private Sub Post()

    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
    d.AddParameter("@PaymentKey", SqlDbType.Int, mlPaymentKey)
    d.ExecNonQuery("spGLPostPayment")
    If d.ReturnValue < 0 Then
      AppendError(f.GetPostingErrorMessage("PAYMENT", d.ReturnValue, u.ToLocalDate(s.Session("GL_GLClosedDate"), s.Culture)))
    Else
      miPosted = 1
      miRestrict = 1
    End If

  End Sub
  ''' <summary>
  ''' Maps return codes -4 to -1 to specific reasons. On success, logs the event and clears both
  ''' flags so the page reopens for editing in the same request.
  ''' </summary>
  Private Sub Unpost()

    d.RemoveParameters(False)
    d.AddParameter("@PaymentKey", SqlDbType.Int, mlPaymentKey)
    d.AddParameter("@UserKey", s.UserKey, 0, 0)
    d.ExecNonQuery("spGLUnPostPayment")
    If d.ReturnValue < 0 Then

      Select Case d.ReturnValue
        Case -4 : AppendError("This payment can not be unposted because its payment date is before the GL closing date of " & u.ToLocalDate(s.Session("GL_GLClosedDate"), s.Culture))
        Case -3 : AppendError("You must first delete the voided transaction before unposting this payment")
        Case -2 : AppendError("This payment has already been cleared in the ledger. You must open the reconciliation before unposting it")
        Case -1 : AppendError("This payment cannot be unposted because it has been applied as a prepayment")
      End Select
    Else
      f.LogEvent(s, "Payment", mlPaymentKey, "Unposted", 0, "Payment " & msCheckNumber & " was unposted", msCheckNumber, msVendorID, 0)
      miPosted = 0
      miRestrict = 0
    End If

  End Sub
  ''' <summary>
  ''' Voids with today's date. On success, the return value is treated as the key of the resulting
  ''' payment, and the user is redirected to that payment's header page, which ends this request.
  ''' </summary>
  Private Sub Void()

    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", SqlDbType.Int, mlCompanyKey)
    d.AddParameter("@PaymentKey", SqlDbType.Int, mlPaymentKey)
    d.AddParameter("@VoidDate", SqlDbType.SmallDateTime, Now.ToShortDateString)

    d.ExecNonQuery("sptPaymentVoid")
    If d.ReturnValue < 0 Then
      Select Case d.ReturnValue
        Case -99 : AppendError("The payment could not be voided")
        Case -2 : AppendError("This vendor invoice can not be voided because a payment already exists with the ID of " & msCheckNumber & " VOID")
        Case -1 : AppendError("This payment can not be voided because the void date (today) is before the GL closing date of " & s.Session("GL_GLClosedDate"))
      End Select
    Else
      f.LogEvent(s, "Payment", mlPaymentKey, "Void", 0, "Payment " & msCheckNumber & " was voided", msCheckNumber, msVendorID, 0)
      mlPaymentKey = d.ReturnValue
      Response.Redirect(u.BuildLink("check_header.aspx", "PaymentKey=" & mlPaymentKey, False))
    End If

  End Sub

End Class
End Namespace
