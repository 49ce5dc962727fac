' Drives the Recurrence tab of the vendor invoice (voucher) editor. Page_Load checks the page
' right, loads the voucher header with GetInvoiceInfo and sends PO-based vouchers to the header
' page. It then runs the posted command: cancel, update or delete the selected recurring copies,
' generate copies, post, unpost, approve, unapprove or submit. Finally it reloads the recurring
' list, works out whether the voucher is locked and builds the tabs, actions and buttons. Every
' database call goes through the shared d object, with parameters cleared first. The header fields
' loaded by GetInvoiceInfo drive both the command checks and the controls rendered afterwards, so
' GetInvoiceInfo must run before any command.
Namespace Purchasing
Partial Class voucher_recurring
  Inherits GALTEVIO.Framework.Page

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' Shown as "VendorID - VendorName".
    ''' </summary>
    Protected msVendorName As String
    Protected mlVoucherKey As Long
    ''' <summary>
    ''' Read only by FormatLinks, and the shown code never assigns it, so it stays False.
    ''' </summary>
    Protected mbCanCreate As Boolean
    Protected mbHasRecurring As Boolean
    ''' <summary>
    ''' Read from the form just before generation, together with mlRecurringCount.
    ''' </summary>
    Protected miRecurringInterval As Short
    Protected mlRecurringCount As Long

    Protected miUsePO As Short
    Protected miBilled As Short
    Protected miPaid As Short
    Protected miWIPPost As Short
    Protected miBillingDetail As Short
    ''' <summary>
    ''' Worked out after commands run. When True, the second button is left off and the "noprompt"
    ''' field is added.
    ''' </summary>
    Protected mbLocked As Boolean
    Protected mcVoucherTotal As Double

    Protected miStatus As Integer

    '/* Header Project and Class ID */
    Protected msHeaderProjectNumber As String
    Protected msHeaderProjectName As String
    Protected mlHeaderProjectKey As Long
    Protected msHeaderClassID As String
    Protected mlHeaderClassKey As Long

    '/* Security Dates */
    Protected mlCompanyKey As Long

    ''' <summary>
    ''' A value above 0 switches the page from the create form to the recurring list.
    ''' </summary>
    Protected mlRecurringParentKey As Long
    Protected mlApprovedByKey As Long
    Protected miPosted As Integer
    Protected msInvoiceNumber As String
    Protected mlVendorKey As Long
    Protected mcExpenseTotal As Double
    Protected mcPOTotal As Double
    Protected msVendorID As String

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Check security
        InitPage("purch_editvoucher", "")

        ' Get Request Input
        mlVoucherKey = u.OverrideBlank(QS("VoucherKey", False), 0, "")

        ' Get Session Info
        mlCompanyKey = s.CompanyKey

        '/*******************************************/
        '/* Process Commands for Diff. Button Types */
        '/*******************************************/
        GetInvoiceInfo()

        '/* Redirect if the voucher is not for Recurring or Recurring Credit Card */
        If miUsePO = 1 Then
            ' Vouchers tied to a purchase order (UsePO = 1) go to the header page. Redirect(url)
            ' ends the request, so no command or rendering follows.
            Response.Redirect(u.BuildLink("voucher_header.aspx", "VoucherKey=" & mlVoucherKey, False))
        End If

        ' Commands run only on postback, with the clicked button name read into msCommandButton.
        If IsPostBack Then
            ' Get Button that was clicked from popup
            GetButton("Save", "CommandButton")

            Select Case msCommandButton
                Case "Cancel"
                    Response.Redirect("voucher_detail.aspx?VoucherKey=" & CStr(mlVoucherKey))
                Case "GO"
                    ' A RecurringAction of 1 re-links the checked vouchers and 2 deletes them.
                    ' Blank or any other value does nothing, and the header is re-read in every
                    ' case.
                    Select Case CLng(u.OverrideBlank(Request.Form("RecurringAction"), 0, ""))
                        Case 1
                            UpdateSelected()
                        Case 2
                            DeleteSelected()
                    End Select

                    ' Refresh tables
                    GetInvoiceInfo()
                Case "Create Invoices"
                    ' A blank count becomes 0 and trips the check below. Generation runs only when
                    ' no error at all has been recorded in this request.
                    miRecurringInterval = CShort(u.OverrideBlank(Request.Form("RecurringInterval"), 0, ""))
                    mlRecurringCount = u.OverrideBlank(Request.Form("RecurringCount"), 0, "The number of recurring transactions is not a valid number")
                    If mlRecurringCount <= 0 Then u.ErrorAdd("The number of recurring transactions must be greater than 0")

                    If u.ErrorCount = 0 Then
                        GenerateTransactions()
                    End If

                    ' Refresh tables
                    GetInvoiceInfo()
                Case "Post"
                    ' Each command checks its right again, because a command can be posted without
                    ' its action link having been shown.
                    If s.Right("gl_postvoucher") Then Post()
                Case "Unpost"
                    If s.Right("GL_unpost") Then UnPost()
                Case "Approve"
                    ' Only the user recorded as approver can approve, which matches the Approve
                    ' action offered for status 1 or 3.
                    If mlApprovedByKey = s.UserKey Then Approve()

                Case "Unapprove"
                    Unapprove()

                Case "SubmitForApproval"
                    SubmitForApproval()
            End Select
        End If

        '/* Get Current Recurring Transactions (if any) */
        GetRecurring()

        '/*******************************************/
        '/* Title and Menu Buttons                  */
        '/*******************************************/

        ' Add the second button
        If miStatus < 4 Then
            ' Status 1 to 3 (not yet approved) is never locked.
            mbLocked = False
        Else
            ' An approved voucher is locked if it is billed, paid, posted to WIP, posted or has
            ' billing detail. Otherwise it is locked unless the user has "accteditanytime". For
            ' example, status 4 with all flags at 0 and no such right gives locked.
            If (miBilled = 1) Or (miPaid = 1) Or (miWIPPost = 1) Or (miPosted = 1) Or (miBillingDetail = 1) Then
                mbLocked = True
            Else
                If s.Right("accteditanytime") Then
                    mbLocked = False
                Else
                    mbLocked = True
                End If
            End If
        End If

        If Not mbLocked Then
            AddSecondButton()
        End If

        ' Add the tabs
        With ctlFormTabs
            .Theme = CShort(mlTheme)
            .CCSection = GALTEVIO.Framework.Controls.CCSection.Purchasing
            .AddCrumb("Edit Invoice (" & msInvoiceNumber & ")", "")
            .AddTab("Invoice", u.BuildLink("voucher_header.aspx", "VoucherKey=" & mlVoucherKey, False), 80, False)
            .AddTab("Line Items", u.BuildLink("voucher_expense.aspx", "VoucherKey=" & mlVoucherKey, False), 80, False)
            .AddSelectedTab("Recurrence", 80)
            .AddTab("Payments", u.BuildLink("voucher_payment.aspx", "VoucherKey=" & mlVoucherKey, False), 80, False)


            '/* Check for status tab */
            Select Case miStatus
                ' Status 1 or 3 offers Approve to the approver and Submit for Approval to anyone
                ' else. Status 2 gets no status action.
                Case 1, 3
                    If mlApprovedByKey = s.UserKey Then
                        .AddAction("Approve", "Submit('Approve');", "#")
                    Else
                        .AddAction("Submit for Approval", "Submit('SubmitForApproval');", "#")
                    End If
                ' An approved voucher with a negative total is a credit, so its tab reads "Apply
                ' to Invoices". Unapprove needs the voucher unlocked and unposted, Post needs the
                ' right and an unposted voucher, and Unpost needs a posted voucher and its right.
                Case 4
                    If mcVoucherTotal < 0 Then
                        .AddTab("Apply to Invoices", u.BuildLink("voucher_credit.aspx", "VoucherKey=" & mlVoucherKey, False), 80, False)
                    Else
                        .AddTab("Apply Credits", u.BuildLink("voucher_credit.aspx", "VoucherKey=" & mlVoucherKey, False), 80, False)
                    End If
                    If Not mbLocked And miPosted = 0 Then
                        .AddAction("Unapprove", "Submit('Unapprove');", "#")
                    End If

                    '/* If the voucher is already posted then disable the posting options */
                    If s.Right("gl_postvoucher") Then
                        If miPosted = 0 Then
                            .AddAction("Post", "Submit('Post');", "#")
                        End If
                    End If
                    If miPosted = 1 Then
                        If s.Right("GL_unpost") Then
                            .AddAction("Unpost", "Submit('Unpost');", "#")
                        End If
                    End If
            End Select
        End With

        ' Added whatever the lock state is.
        With ctlFormButtons
            .AddButton("Create Invoices")
        End With

        AddField("VoucherKey", mlVoucherKey)

        ' Do not prompt user to save data if page is in read mode
        If mbLocked Then
            ' Set only for a locked voucher, to keep the page from asking to save data that cannot
            ' be edited.
            AddField("noprompt", 1)
        End If
    End Sub

    ''' <summary>
    ''' The stored procedure creates the recurring copies from the interval and count. Page_Load
    ''' re-reads the header afterwards so that RecurringParentKey switches the view to the list.
    ''' </summary>
    Private Sub GenerateTransactions()
        With d
            .RemoveParameters(False)
            .AddParameter("@VoucherKey", mlVoucherKey, 0, 0)
            .AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
            .AddParameter("@RecurringInterval", miRecurringInterval, 0, 0)
            .AddParameter("@RecurringCount", mlRecurringCount, 0, 0)
            .ExecNonQuery("sptVoucherGenerateRecurring")
        End With
    End Sub

    ''' <summary>
    ''' Loads the voucher header into the fields and replaces mlVoucherKey with the row's key. A
    ''' null status counts as 1. If no row is found, the user is sent to voucher.aspx and the
    ''' request ends.
    ''' </summary>
    Private Sub GetInvoiceInfo()
        ' Initialize command object
        With d
            .RemoveParameters(False)
            .AddParameter("@VoucherKey", SqlDbType.Int, 16, mlVoucherKey, 0, 0)
            row = .ExecuteDataRow("sptVoucherGet")

            If d.Populated Then

                mlVoucherKey = u.OverrideNull(row("VoucherKey"), 0)

                msInvoiceNumber = u.OverrideNull(row("InvoiceNumber"), "")
                mlRecurringParentKey = u.OverrideNull(row("RecurringParentKey"), 0)
                msHeaderClassID = u.OverrideNull(row("ClassID"))
                mlHeaderClassKey = u.OverrideNull(row("ClassKey"), 0)
                msHeaderProjectNumber = u.OverrideNull(row("ProjectNumber"))
                msHeaderProjectName = u.OverrideNull(row("ProjectName"))
                mlHeaderProjectKey = u.OverrideNull(row("ProjectKey"), 0)
                mcVoucherTotal = u.OverrideNull(row("VoucherTotal"), 0)
                mlApprovedByKey = u.OverrideNull(row("ApprovedByKey"), 0)
                miStatus = u.OverrideNull(row("Status"), 1)
                miPosted = u.OverrideNull(row("Posted"), 0)
                miUsePO = u.OverrideNull(row("UsePO"), 0)
                miBilled = u.OverrideNull(row("Billed"), 0)
                miWIPPost = u.OverrideNull(row("WIPPost"), 0)
                miBillingDetail = u.OverrideNull(row("BillingDetail"), 0)
                miPaid = u.OverrideNull(row("Paid"), 0)
                mlVendorKey = u.OverrideNull(row("VendorKey"), 0)
                mcPOTotal = u.OverrideNull(row("POTotal"), 0.0, 2)
                mcExpenseTotal = u.OverrideNull(row("ExpenseTotal"), 0.0, 2)

                msVendorName = u.OverrideNull(row("VendorID")) & " - " & u.OverrideNull(row("VendorName"))

                msVendorID = u.OverrideNull(row("VendorID"))

                ' Toggle control
                If u.OverrideNull(row("RecurringParentKey"), 0) > 0 Then
                    tblList.Visible = True
                    tblCreate.Visible = False
                Else
                    tblList.Visible = False
                    tblCreate.Visible = True
                End If
            Else
                Response.Redirect("voucher.aspx")
            End If
        End With

    End Sub

    ''' <summary>
    ''' Binds the recurring list for this voucher, with the current voucher marked by SelectedField
    ''' and SelectedValue.
    ''' </summary>
    Protected Sub GetRecurring()
        With d
            .RemoveParameters(False)
            .AddParameter("@VoucherKey", SqlDbType.Int, 16, u.DBValue(mlVoucherKey), 0, 0)

            ' MVC - initialize DataGrid object
            PageList.SelectedField = "VoucherKey"
            PageList.SelectedValue = mlVoucherKey
            PageList.DataSource = .ExecuteDataView("sptVoucherGetRecurringList")
            PageList.s = s
            PageList.Theme = mlTheme
            PageList.DataBind()
        End With
    End Sub

    ' Sets all selected vouchers to the same recurring parent
    Protected Sub UpdateSelected()
        ' Re-reads the same list that was rendered and matches each row against its checkbox,
        ' named "Voucher" plus the key. Each checked voucher other than the current one is linked
        ' to the current voucher as source. The current voucher is skipped because it is the
        ' source.
        Dim loDV As DataView
        Dim rowView As DataRowView
        With d
            .RemoveParameters(False)
            .AddParameter("@VoucherKey", SqlDbType.Int, 16, u.DBValue(mlVoucherKey), 0, 0)
            loDV = .ExecuteDataView("sptVoucherGetRecurringList")
        End With

        For Each rowView In loDV
            If u.DBBool(Request.Form("Voucher" & rowView("VoucherKey"))) And (rowView("VoucherKey") <> mlVoucherKey) Then
                With d
                    .RemoveParameters(False)
                    .AddParameter("@SourceVoucherKey", mlVoucherKey, 0, 0)
                    .AddParameter("@TargetVoucherKey", rowView("VoucherKey"), 0, 0)
                    .ExecNonQuery("sptVoucherUpdateRecurring")
                End With
            End If
        Next

        loDV.Dispose()
        loDV = Nothing
        rowView = Nothing
    End Sub

    ' Deletes all selected vouchers. If current voucher is deleted then redirect to list page
    Protected Sub DeleteSelected()
        ' Deletes each checked voucher. When the current voucher is among them, the user is sent
        ' to the list page afterwards. Any negative return, for any voucher, clears that redirect
        ' so the page stays to show the errors.
        Dim loDV As DataView
        Dim bRedirect As Boolean
        Dim rowView As DataRowView
        With d
            .RemoveParameters(False)
            .AddParameter("@VoucherKey", SqlDbType.Int, 16, u.DBValue(mlVoucherKey), 0, 0)
            loDV = .ExecuteDataView("sptVoucherGetRecurringList")
        End With

        For Each rowView In loDV
            If u.DBBool(Request.Form("Voucher" & rowView("VoucherKey"))) Then
                If rowView("VoucherKey") = mlVoucherKey Then
                    bRedirect = True
                End If

                ' Note that the biz object will handle security, so simply run the delete stored procedure
                With d
                    .RemoveParameters(False)
                    .AddParameter("@VoucherKey", rowView("VoucherKey"), 0, 0)
                    .ExecNonQuery("sptVoucherDelete")
                    If .ReturnValue < 0 Then
                        Select Case d.ReturnValue
                            Case -1
                                ' Only -1 and -2 add a message. Other negative codes still stop
                                ' the redirect but say nothing.
                                u.ErrorAdd("You can not delete a posted invoice")
                            Case -2
                                u.ErrorAdd("You can not delete an invoice with payments applied")
                        End Select
                        bRedirect = False
                    End If
                End With
            End If
        Next

        loDV.Dispose()
        loDV = Nothing
        rowView = Nothing

        If bRedirect Then
            Response.Redirect("voucher.aspx")
        End If

    End Sub

    '####################################################################################################
    '################################# Utilities Specific to Edit Voucher  ##############################
    '####################################################################################################
    Protected Function StatusName(ByVal row As DataRowView) As String
        Dim lsReturn As String

        ' Same numbering as the header. An approved row with Posted = 1 shows "Posted", and other
        ' values return Nothing.
        Select Case row("Status")
            Case 1
                lsReturn = "Not Sent for Approval"
            Case 2
                lsReturn = "Sent for Approval"
            Case 3
                lsReturn = "Rejected"
            Case 4
                If row("Posted") = 1 Then
                    lsReturn = "Posted"
                Else
                    lsReturn = "Approved"
                End If
        End Select

        Return lsReturn

    End Function

    Protected Function FormatLinks(ByVal row As DataRowView) As String
        Dim lsReturn As String

        ' A row with AmountPaid above 0 always gets a blank cell. A posted row does only when
        ' mbCanCreate is True, since And binds before Or. The checkbox name matches the "Voucher"
        ' plus key fields read by UpdateSelected and DeleteSelected.
        If (row("AmountPaid") > 0) Or (row("Posted") = 1) And mbCanCreate Then
            FormatLinks = "&nbsp;"
        Else
            lsReturn = "<input type='checkbox' value='1' name='Voucher" & row("VoucherKey") & "'>"
            Return lsReturn
        End If
    End Function

    '/* Post the Invoice */
    Private Sub Post()
        ' A negative return becomes a message that also uses the GL closed date from the session.
        ' Success sets miPosted, so the lock and actions built later in this request treat the
        ' voucher as posted.
        With d
            .RemoveParameters(False)
            .AddParameter("@CompanyKey", SqlDbType.Int, mlCompanyKey)
            .AddParameter("@VoucherKey", SqlDbType.Int, mlVoucherKey)
            .ExecNonQuery("spGLPostVoucher")

            If d.ReturnValue < 0 Then
                AppendError(f.GetPostingErrorMessage("VOUCHER", d.ReturnValue, s.Session("GL_GLClosedDate")))
            Else
                miPosted = 1
            End If
        End With
    End Sub

    Private Sub UnPost()
        ' Only -4 and -3 produce a message. Success logs the event and clears miPosted, which
        ' brings back the Post action in this request.
        With d
            .RemoveParameters(False)
            .AddParameter("@VoucherKey", SqlDbType.Int, mlVoucherKey)
            .AddParameter("@UserKey", s.UserKey, 0, 0)
            .ExecNonQuery("spGLUnPostVoucher")
            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case -4
                        AppendError("This vendor invoice can not be unposted because a GL transaction has been cleared")
                    Case -3
                        AppendError("This vendor invoice can not be unposted prior to the GL closing date of " & s.Session("GL_GLClosedDate"))
                End Select
            Else
                f.LogEvent(s, "Vendor Invoice", mlVoucherKey, "Unposted", 0, "Vendor Invoice " & msInvoiceNumber & " was unposted", msInvoiceNumber, msVendorID, 0)
                miPosted = 0
            End If
        End With

    End Sub

    Private Sub Approve()
        ' Writes status 4 with today's short date and no comments. The return value is not
        ' checked, and miStatus is set to 4 so the approved-state actions render straight away.
        With d
            .RemoveParameters(False)
            .AddParameter("@VoucherKey", SqlDbType.Int, mlVoucherKey)
            .AddParameter("@Status", SqlDbType.SmallInt, 4)
            .AddParameter("@ApprovedDate", Now.ToShortDateString, 0, 0)
            .AddParameter("@ApprovalComments", DBNull.Value, 0, 0)
            .ExecNonQuery("sptVoucherUpdateStatus")
            miStatus = 4
        End With

    End Sub

    Private Sub Unapprove()
        ' Each negative code maps to its own message. Success logs the event and sets status back
        ' to 1, so the approval actions show again.
        With d
            .RemoveParameters(False)
            .AddParameter("@VoucherKey", SqlDbType.Int, mlVoucherKey)
            .ExecNonQuery("sptVoucherUnApprove")
            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case -1
                        AppendError("The Invoice has been posted and can not be unapproved")
                    Case -2
                        AppendError("Payments \ Credits have been applied against the invoice and it can not be unapproved")
                    Case -3
                        AppendError("The Invoice has been billed and posted to WIP and can not be approved")
                    Case -4
                        AppendError("The credit has been applied to other invoices and can not be unapproved")
                    Case -5
                        AppendError("You can not unapprove a vendor invoice that has been billed or Written Off")
                End Select
            Else
                f.LogEvent(s, "Vendor Invoice", mlVoucherKey, "Unapproved", 0, "Vendor Invoice " & msInvoiceNumber & " was unapproved", msInvoiceNumber, msVendorID, 0)
                miStatus = 1
            End If
        End With
    End Sub

    Private Sub SubmitForApproval()
        ' Sets status 2 and clears the approved date and comments. Status 2 has no action, so none
        ' is offered afterwards.
        With d
            .RemoveParameters(False)
            .AddParameter("@VoucherKey", SqlDbType.Int, mlVoucherKey)
            .AddParameter("@Status", SqlDbType.SmallInt, 2)
            .AddParameter("@ApprovedDate", DBNull.Value, 0, 0)
            .AddParameter("@ApprovalComments", DBNull.Value, 0, 0)
            .ExecNonQuery("sptVoucherUpdateStatus")
            miStatus = 2
        End With
    End Sub

End Class
End Namespace
