' Runs the line-items page of a client invoice: it loads the invoice header, lets the user add,
' edit, delete and reorder lines and their sales taxes, and runs invoice actions such as approval,
' posting, write-off and printing. Each request enters Page_Load, which calls GetInvoiceInfo first
' so the header state is in place: status, lock flags, default project, office and class, and tax
' setup. It then loads a line through GetData or rebuilds it from the posted form through ReadForm
' and ReadOtherSalesTaxes, and branches on msCommandButton. Saves pass through ValidateForm and
' then Insert or Update, which on success may also store the display option, campaign segment and
' taxes before reloading the line. Hidden fields written at the end of Page_Load carry the keys
' and add mode into the next postback, and GetList draws the line tree with rolled-up totals.
Imports System.Data.SqlClient
Imports GALTEVIO
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls
Imports GALTEVIO.Enums.FormButtons


Namespace Billing
''' <summary>
''' Every field below holds state for a single request only. It is rebuilt on each hit from the
''' query string, the invoice header, the saved line or the posted form, in the order Page_Load
''' calls them.
''' </summary>
Public Class invoice_line
    Inherits GALTEVIO.Framework.ReportPage

    '---------------------------------------------------------------------------------------
    ' Local Variable Declarations
    '---------------------------------------------------------------------------------------
    Protected mlInvoiceLineKey As Long
    ''' <summary>
    ''' Comes from the InvoiceKey query value and is sent back as a hidden field. GetInvoiceInfo,
    ''' GetList, status changes and Print all key on it.
    ''' </summary>
    Protected mlInvoiceKey As Long
    Protected mlProjectKey As Long
    Protected msLineSubject As String
    Protected msLineDescription As String
    ''' <summary>
    ''' BillFromDD offers 1 for amounts entered on the line and 2 for amounts taken from
    ''' transactions. ReadForm, ValidateForm and Page_Load each take a different path for these two
    ''' values.
    ''' </summary>
    Protected miBillFrom As Short
    Protected mdQuantity As Double
    Protected mcUnitAmount As Double
    Protected mcTotalAmount As Double
    Protected mlClassKey As Long
    ''' <summary>
    ''' ClearForm starts new lines at 2, and only type 2 gets sales account, class, office and
    ''' department checks in ValidateForm. ChangeLineType treats 1 as the type that gets sub-item
    ''' detail.
    ''' </summary>
    Protected miLineType As Short
    ''' <summary>
    ''' A value of 0 marks a top-level line. setHiddenFlags starts its walk of the line tree from
    ''' those lines.
    ''' </summary>
    Protected mlParentLineKey As Long
    Protected mbSetFocus As Boolean
    Protected mlSalesAccountKey As Long
    Protected msSalesAccountNumber As String
    Protected miRollupOnInvoice As Short
    Protected miShowDetail As Short
    Protected miShowQuantity As Short
    Protected msProjectName As String
    Protected miCheckProject As Short

    Protected miTaxable As Short
    Protected miTaxable2 As Short

    Protected mlWorkTypeKey As Long

    Protected msClassID As String
    Protected msSalesAccountName As String
    Protected msClassName As String
    Protected mcInvoiceTotal As Double
    Protected msAction As String
    Protected msProjectNumber As String
    ''' <summary>
    ''' The status methods write 2 on submit, 4 on approve, 3 on reject and 1 on unapprove.
    ''' InvoiceLocked treats 1 and 3 as always editable.
    ''' </summary>
    Protected miInvoiceStatus As Short
    Protected miPosted As Short
    Protected mlUserKey As Long
    Protected mlClientKey As Long
    Protected miPaid As Short
    Protected miPostSalesUsingDetail As Short
    Protected mdLaborAmount As Double
    Protected mdExpenseAmount As Double
    Protected mbCanEdit As Boolean
    Protected miAdvanceBill As Short
    Protected mlHeaderProjectKey As Long
    Protected msHeaderProjectNumber As String
    Protected msHeaderProjectName As String
    Protected mlHeaderOfficeKey As Long
    Protected msHeaderOfficeName As String
    Protected msOfficeName As String
    ''' <summary>
    ''' Filled by GetInvoiceInfo. ClearForm copies it into msClassID so that new lines start with
    ''' the header's class.
    ''' </summary>
    Private msHeaderClassID As String
    Protected miWIPPost As Short
    ''' <summary>
    ''' The header total. Page_Load uses it to choose between the credit tab labels, to hide the
    ''' advance-billing tab when the total is negative, and to decide whether Write Off is offered.
    ''' </summary>
    Protected mcInvoiceTotalAmount As Double
    ''' <summary>
    ''' Only the user whose key matches this value sees Approve and Reject. The Approve and Reject
    ''' commands also check this match before they change the status.
    ''' </summary>
    Protected mlApprovedByKey As Long

    '---------------------------------------------------------------------------------------
    ' Class Level Declarations
    '---------------------------------------------------------------------------------------
    Protected mcWriteoffAmount As Double
    Protected mlRecurringParentKey As Long
    Protected msInvoiceNumber As String
    Protected mcAmountReceived As Double
    Protected msWorkTypeDD As String
    Protected msParentLineDD As String
    Protected Account As System.Web.UI.HtmlControls.HtmlTableRow
    Protected ClassID As System.Web.UI.HtmlControls.HtmlTableRow
    Protected PostInDetail As System.Web.UI.HtmlControls.HtmlTableRow
    ''' <summary>
    ''' Set near the end of Page_Load, after any command has run. A status change made in the same
    ''' request therefore shows in the buttons and in the noprompt field.
    ''' </summary>
    Protected mbLocked As Boolean
    Protected miUseDetail As Short
    Protected miParentInvoice As Short
    Protected mlParentInvoiceKey As Long
    Protected miChildLocked As Short
    Protected msTax1Name As String
    Protected msTax2Name As String

    Protected msTaskID As String
    Protected mlTaskKey As Long

    Protected msEntity As String
    Protected mlEntityKey As Long = 0
    Protected msEntityID As String
    Protected msEntityDescription As String
    Protected msClientID As String

    Protected msRetainerTitle As String
    Protected msSalesTaxNames As String = ""
    Protected msSalesTaxAmounts As String = ""
    Protected mlGLCompanyKey As Long
    Protected mlOfficeKey As Long
    Protected mlDepartmentKey As Long
    Protected mlTransactionProjectCount As Long
    Protected mlTransactionCount As Long

    Protected mlSalesTaxKey As Long
    Protected msSalesTax1Name As String
    Protected mdTax1Rate As Double
    Protected miPiggyBackTax1 As Integer
    Protected mcSalesTax1Amount As Double

    Protected mlSalesTax2Key As Long
    Protected msSalesTax2Name As String
    Protected mdTax2Rate As Double
    Protected miPiggyBackTax2 As Integer
    Protected mcSalesTax2Amount As Double

    ''' <summary>
    ''' Pipe-separated sales tax keys, for example "5|9". GetOtherSalesTaxes and the two tax readers
    ''' turn it into a comma list, and SaveAllSalesTaxes splits it on the pipe.
    ''' </summary>
    Protected msSalesTaxKeys As String = ""
    Protected mdvSalesTax As DataView
    Protected rSalesTax As DataRowView
    Protected mbHasNewLayoutDesign As Boolean
    Protected miDisplayOption As Integer
    ''' <summary>
    ''' These three values are the line display options. ChangeLineType and ClearForm choose between
    ''' them, and they are stored only when the new layout is on.
    ''' </summary>
    Protected Const kDISPLAY_OPTION_NODETAIL As Integer = 1
    Protected Const kDISPLAY_OPTION_SUBITEMDETAIL As Integer = 2
    Protected Const kDISPLAY_OPTION_TRANSACTIONS As Integer = 3
    ''' <summary>
    ''' Set by GetList when the current line is flagged DOHidden in the tree, so the page can show
    ''' that its display option has no effect.
    ''' </summary>
    Protected mbDisplayOptionHidden As Boolean
    Protected mlCampaignKey As Long
    ''' <summary>
    ''' True only when the header has a campaign and MultipleSegments is above 0. Insert and Update
    ''' write the segment only in that case.
    ''' </summary>
    Protected mbShowCampaignSegment As Boolean
    Protected mlCampaignSegmentKey As Long
    '---------------------------------------------------------------------------------------

#Region " Web Form Designer Generated Code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' The order matters: header info is loaded before ClearForm, InvoiceLocked or any command
    ''' runs, because they read the header fields. Tabs, actions and hidden fields are built last so
    ''' they reflect the outcome of the command.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitPage("billingeditinvoice", "")
        miTaskLookupRestrict = TaskRestriction.UserCanEnter

        ' Both keys come from the query string. A missing InvoiceLineKey gives 0, which opens the
        ' page in add mode.
        mlInvoiceKey = OverrideBlank(QS("InvoiceKey", False), 0, "")
        mlInvoiceLineKey = OverrideBlank(QS("InvoiceLineKey", False), 0, "")
        ' The listing page is this same page for the invoice with no line selected. Delete and
        ' SubmitForApproval redirect here.
        msListingPage = BuildLink("invoice_line.aspx", "InvoiceKey=" & mlInvoiceKey, False)
        mlUserKey = s.UserKey
        ' Must run before the IsPostBack branch. ClearForm copies header defaults, and
        ' InvoiceLocked reads status, paid, posted and child-lock values that only this call
        ' loads.
        GetInvoiceInfo()

        mbHasNewLayoutDesign = hasLab("NewLayoutDesign")

        If IsPostBack = False Then
            If mlInvoiceLineKey = 0 Then
                ClearForm()
                mbAddMode = True
            Else
                ' An Up or Down action reorders the line through a stored procedure and then shows
                ' an empty add form instead of the moved line.
                msAction = OverrideBlank(QS("Action", False))

                If msAction.Length > 0 Then
                    Select Case msAction
                        Case "Up"
                            MoveLineUp()
                        Case "Down"
                            MoveLineDown()
                    End Select
                    ClearForm()
                    mbAddMode = True
                Else
                    mbAddMode = False
                    GetData()
                End If
            End If
        Else
            ' ReadForm runs first because ReadOtherSalesTaxes filters the tax list by
            ' msSalesTaxKeys, which ReadForm has just read from the post.
            ReadForm()
            ReadOtherSalesTaxes()
            Select Case msCommandButton
                Case "Save"
                    ' The lock is checked again on the server, because a post can arrive even when
                    ' no Save button was drawn.
                    If InvoiceLocked() Then
                        ErrorAdd("This invoice is locked and its lines can not be changed")
                    Else
                        If mbAddMode = True Then
                            Insert()
                        Else
                            Update()
                        End If
                        If ErrorCount = 0 Then
                            ' After a successful save, a line with entered amounts clears for
                            ' quick entry of the next line. A transaction-based line stays loaded
                            ' in its saved state.
                            If miBillFrom = 1 Then
                                ClearForm()
                                mbAddMode = True
                            End If
                        End If
                        ' Header totals and status can change after a line is saved, so they are
                        ' reloaded before the tabs and actions are built.
                        GetInvoiceInfo()
                    End If
                Case "New"
                    ClearForm()
                    mbAddMode = True
                Case "Cancel"
                    Cancel()
                Case "Delete"
                    If InvoiceLocked() Then
                        ErrorAdd("This invoice is locked and its lines can not be changed")
                    Else
                        Delete()
                    End If
                    GetInvoiceInfo()
                Case "ChangeBillFrom"
                    ' When switching to transaction billing, the post-using-detail flag resets to
                    ' the company preference. When switching back, the sales account resets to the
                    ' company's default billing account.
                    If miBillFrom = 2 Then
                        miPostSalesUsingDetail = PostSalesDefault()
                    Else
                        msSalesAccountNumber = f.DefaultAccountNumber(s.Session("LoggedCompanyKey", 0), DefaultAccountType.Billing, 0, 0)
                    End If
                Case "ChangePostUsingDetail"
                    ' For a saved line, GetData restores the stored values, and the checkbox is
                    ' then read again because GetData has just overwritten the value that was
                    ' posted.
                    If mbAddMode = False Then
                        GetData()
                        miPostSalesUsingDetail = CType(CheckBoxDBVal(Request.Form("PostSalesUsingDetail")), Short)

                    End If
                    If miPostSalesUsingDetail = 0 Then
                        msSalesAccountNumber = f.DefaultAccountNumber(s.Session("LoggedCompanyKey", 0), DefaultAccountType.Billing, 0, 0)
                    End If
                Case "ChangeBillingItem"
                    SetBillingItemDefaults()
                    ' The script marks the form dirty and asks the page script to recompute taxes
                    ' from the current TotalAmount.
                    AddScript("GetOtherSalesTaxes", "SetDirty();RefreshTaxes(document.forms[0].TotalAmount.value,0);")
                Case "ChangeItem"
                    SetItemDefaults()
                Case "ChangeService"
                    SetServiceDefaults()
                Case "ChangeEntity"
                    mlEntityKey = 0
                    msEntityID = ""
                    msEntityDescription = ""
                Case "Post"
                    ' The right is checked here as well as when the action link is drawn. Post
                    ' redirects to the header page only when it succeeds.
                    If s.Right("gl_postclientinvoice") = True Then Post()
                Case "Unpost"
                    If s.Right("gl_unpost") = True AndAlso UnPost() Then
                        GetData()
                    End If
                Case "WriteOff"
                    If WriteOff() Then
                        GetData()
                    End If
                Case "SubmitForApproval"
                    SubmitForApproval()
                Case "Approve"
                    ' Only the assigned approver can change the status. GetData then runs whether
                    ' or not the status changed.
                    If mlApprovedByKey = s.UserKey Then Approve()
                    GetData()
                Case "Reject"
                    If mlApprovedByKey = s.UserKey Then Reject()
                    GetData()
                Case "Unapprove"
                    UnApprove()
                    GetData()
                Case "Print"
                    Print()
                Case "GetOtherSalesTaxes"
                    GetOtherSalesTaxes(1)
                    AddScript("GetOtherSalesTaxes", "SetDirty();RefreshTaxes(document.forms[0].TotalAmount.value,0);")
                Case "ChangeProject"
                    ' Looks up the project and copies its office and class into the line. A
                    ' project number that does not validate gives a key that GetProjectRow may not
                    ' find, in which case the fields stay as posted.
                    If Len(msProjectNumber) > 0 Then
                        mlProjectKey = ValidClientProject()
                        row = f.GetProjectRow(mlProjectKey)
                        If Not row Is Nothing Then
                            mlOfficeKey = OverrideNull(row.Item("OfficeKey"), 0)
                            msClassID = OverrideNull(row.Item("ClassID"), "")
                            msOfficeName = OverrideNull(row.Item("OfficeName"))
                        End If
                    End If
                Case "ChangeTask"
                    If Len(msProjectNumber) > 0 Then
                        mlProjectKey = ValidClientProject()
                        If Len(msTaskID) > 0 Then
                            GetLineDescriptionFromTask()
                        End If
                    End If
                Case "ChangeLineType"
                    ' Type 1 defaults to sub-item detail and every other type defaults to no
                    ' detail, which matches the options DisplayOptionDD offers.
                    If miLineType = 1 Then
                        miDisplayOption = kDISPLAY_OPTION_SUBITEMDETAIL
                    Else
                        miDisplayOption = kDISPLAY_OPTION_NODETAIL
                    End If

                Case Else
            End Select
        End If

        ' InvoiceLocked is evaluated once more here because Approve, Reject and UnApprove update
        ' miInvoiceStatus in memory during this request.
        mbLocked = InvoiceLocked()
        If mbLocked = False Then
            ctlFormButtons.AddStandardButtons(mbAddMode, False)
            AddSecondButton()
        End If

        With ctlFormTabs
            .Theme = mlTheme
            .CCSection = Framework.Controls.CCSection.Billing
            .AddCrumb("Edit Invoice (" & msInvoiceNumber & ")", "")
            .AddTab("Invoice", BuildLink("invoice_header.aspx", "InvoiceKey=" & mlInvoiceKey, False), 80)
            ' Only a parent invoice gets a Splits tab. The credit, advance-billing, recurrence and
            ' receipts tabs are shown only when miParentInvoice is 0.
            If miParentInvoice = 1 Then
                .AddTab("Splits", BuildLink("invoice_split.aspx", "ParentInvoiceKey=" & mlInvoiceKey, False), 80)
            End If
            .AddSelectedTab("Line Items", 80)
            If miParentInvoice = 0 Then
                ' A negative total reads as a credit memo, so the tab label is singular. For
                ' example, a total of -250 gives "Apply Credit" and hides "Apply Advance
                ' Billings".
                If mcInvoiceTotalAmount < 0 Then
                    .AddTab("Apply Credit", BuildLink("invoice_credit.aspx", "InvoiceKey=" & mlInvoiceKey, False), 80)
                Else
                    .AddTab("Apply Credits", BuildLink("invoice_credit.aspx", "InvoiceKey=" & mlInvoiceKey, False), 80)
                End If
                If miAdvanceBill = 1 Then
                    .AddTab("Apply to Invoices", BuildLink("invoice_advbill.aspx", "InvoiceKey=" & mlInvoiceKey, False), 80)
                Else
                    If mcInvoiceTotalAmount >= 0 Then
                        .AddTab("Apply Advance Billings", BuildLink("invoice_advbill.aspx", "InvoiceKey=" & mlInvoiceKey, False), 80)
                    End If
                End If
                ' Recurrence is offered only for an invoice that does not use detail and is
                ' neither a parent nor a child of another invoice.
                If miUseDetail = 0 And mlParentInvoiceKey = 0 And miParentInvoice = 0 Then
                    .AddTab("Recurrence", BuildLink("invoice_recurring.aspx", "InvoiceKey=" & mlInvoiceKey, False), 80)
                End If
                .AddTab("Receipts", BuildLink("invoice_payment.aspx", "InvoiceKey=" & mlInvoiceKey, False), 80)
            End If
            If miPosted = 0 Then
                ' Statuses 1 and 3 lead to approval. The assigned approver can approve directly,
                ' and any other user can only submit.
                If miInvoiceStatus = 1 Or miInvoiceStatus = 3 Then
                    If mlApprovedByKey = s.UserKey Then
                        .AddAction("Approve", "Submit('Approve');", "#")
                    Else
                        .AddAction("Submit for Approval", "Submit('SubmitForApproval');", "#")
                    End If
                End If
                If miInvoiceStatus = 4 And mbLocked = False Then .AddAction("Unapprove", "Submit('Unapprove');", "#")
                If miInvoiceStatus = 2 And mbLocked = False And mlApprovedByKey = s.UserKey Then
                    .AddAction("Approve", "Submit('Approve');", "#")
                    .AddAction("Reject", "Submit('Reject');", "#")
                End If
                If s.Right("gl_postclientinvoice") = True Then
                    If miInvoiceStatus = 4 Then
                        .AddAction("Post", "Submit('Post');", "#")
                    End If
                End If
            Else
                If s.Right("gl_unpost") = True Then
                    .AddAction("Unpost", "Submit('Unpost');", "#")
                End If
                ' Write Off appears only when nothing has been written off yet, the total is not
                ' negative and a balance remains. For example, a total of 1000 with 600 received
                ' shows it, while 1000 received does not.
                If mcWriteoffAmount = 0 And mcInvoiceTotalAmount >= 0 And (mcInvoiceTotalAmount - mcAmountReceived) > 0 Then
                    .AddAction("Write Off", "Submit('WriteOff');", "#")
                End If
            End If
            .AddAction("Print", "Submit('Print');", "#")
        End With

        ' GetList runs after every command so the tree reflects inserts, deletes, moves and new
        ' rollup totals.
        GetList()

        ' These hidden fields carry state through the postback. ReadForm reads AddMode back, and
        ' the keys are read again from the query string.
        AddField("InvoiceLineKey", CStr(mlInvoiceLineKey))
        AddField("InvoiceKey", CStr(mlInvoiceKey))
        AddField("AddMode", CStr(mbAddMode))

        ' The noprompt field is written only when the invoice is locked.
        If mbLocked = True Then
            AddField("noprompt", CStr(1))
        End If

        If s.Session("LoggedProductVersion") = "CPM" Then
            PostInDetail.Visible = False
        End If

        ' The entity fields are written as hidden fields only for a line that already exists.
        If mlInvoiceLineKey > 0 Then
            AddField("Entity", msEntity)

            AddField("EntityKey", CStr(mlEntityKey))

            AddField("EntityID", msEntityID)
            AddField("EntityDescription", msEntityDescription)

        End If

        AddField("SalesTaxKey", CStr(mlSalesTaxKey))
        AddField("SalesTax2Key", CStr(mlSalesTax2Key))
        AddField("SalesTaxKeys", msSalesTaxKeys)
        AddField("RetainerTitle", msRetainerTitle)

        AddField("TransactionProjectCount", CStr(mlTransactionProjectCount))
        AddField("TransactionCount", CStr(mlTransactionCount))
        AddField("OfficeName", msOfficeName)

        ' A transaction-based line's amounts are carried as hidden fields, and ReadForm reads them
        ' back without number validation.
        If miBillFrom = 2 Then
            AddField("TotalAmount", CStr(mcTotalAmount))
            AddField("LaborAmount", CStr(mdLaborAmount))
            AddField("ExpenseAmount", CStr(mdExpenseAmount))
        End If

    End Sub

    ''' <summary>
    ''' Resets every line field for a new entry. Header values must already be loaded, because
    ''' project, office and class are copied from them.
    ''' </summary>
    Private Sub ClearForm()
        mlInvoiceLineKey = 0
        ' New lines inherit the header's project, office and class.
        mlProjectKey = mlHeaderProjectKey
        msProjectNumber = msHeaderProjectNumber
        msProjectName = msHeaderProjectName
        mlOfficeKey = mlHeaderOfficeKey
        msOfficeName = msHeaderOfficeName
        mlDepartmentKey = 0
        msTaskID = ""
        msLineSubject = Nothing
        msLineDescription = Nothing
        miBillFrom = 1
        mdQuantity = 0
        mcUnitAmount = 0
        mcTotalAmount = 0
        miLineType = 2
        mlParentLineKey = 0

        ' Advance bills default to the company's advance-billing account. Other invoices use the
        ' billing account lookup, which also receives the client key.
        If DBBool(miAdvanceBill) Then
            msSalesAccountNumber = f.DefaultAccountNumber(CType(s.Session("LoggedCompanyKey"), Long), DefaultAccountType.AdvanceBilling, 0, 0)
        Else
            msSalesAccountNumber = f.DefaultAccountNumber(CType(s.Session("LoggedCompanyKey"), Long), DefaultAccountType.Billing, mlClientKey, 0)
        End If

        msClassID = msHeaderClassID
        miRollupOnInvoice = 0
        miShowDetail = 0
        miShowQuantity = 0
        mbSetFocus = True

        miTaxable = 0
        miTaxable2 = 0

        mlWorkTypeKey = 0

        miPostSalesUsingDetail = 0
        msEntity = ""
        mlEntityKey = 0
        msEntityID = ""
        msEntityDescription = ""
        msRetainerTitle = ""

        mlTransactionProjectCount = 0
        mlTransactionCount = 0

        mcSalesTax1Amount = 0
        mcSalesTax2Amount = 0
        msSalesTaxKeys = ""

        mdvSalesTax = Nothing

        ' Matches the default line type of 2, for which DisplayOptionDD offers no sub-item detail
        ' option.
        miDisplayOption = kDISPLAY_OPTION_NODETAIL
        mlCampaignSegmentKey = 0

        SetFocus("LineType")
    End Sub

    ''' <summary>
    ''' Status 1 and 3 are always editable. Any other status is locked if the invoice is paid,
    ''' WIP posted, posted, or a locked child. If none of those apply, it is locked unless the
    ''' user has the accteditanytime right. It uses the header values loaded by GetInvoiceInfo.
    ''' </summary>
    Private Function InvoiceLocked() As Boolean
        If (miInvoiceStatus = 1) Or (miInvoiceStatus = 3) Then Return False
        If (miPaid = 1) Or (miWIPPost = 1) Or (miPosted = 1) Or (miChildLocked = 1) Then Return True
        Return Not s.Right("accteditanytime")
    End Function

    ''' <summary>
    ''' Reads the company preference row. If sptPreferenceGet returns no row, the result is 0 and
    ''' sales post to the line's own account.
    ''' </summary>
    Private Function PostSalesDefault() As Short
        Dim row As DataRow

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", s.Session("LoggedCompanyKey", 0))
        row = d.ExecuteDataRow("sptPreferenceGet")
        If d.Populated Then
            Return CType(OverrideNull(row("PostSalesUsingDetail"), 0), Short)
        Else
            Return CType(0, Short)
        End If
    End Function

    ''' <summary>
    ''' Rebuilds the line from the posted form. It does not touch the header fields, which
    ''' GetInvoiceInfo has already set for this request.
    ''' </summary>
    Private Sub ReadForm()
        'Handle the Command Button
        GetButton("Save", "CommandButton")

        ' Add mode comes only from the hidden field that Page_Load wrote on the previous response.
        mbAddMode = OverrideBlank(Request.Form("AddMode"), False, "")
        msProjectNumber = OverrideBlank(Request.Form("ProjectNumber"), "")
        mlProjectKey = OverrideBlank(Request.Form("ProjectKey"), 0, "")
        ' The project name is not posted, so the header's name is used even if another project
        ' number was typed.
        msProjectName = msHeaderProjectName

        msTaskID = OverrideBlank(Request.Form("TaskID"))

        msLineSubject = Request.Form("LineSubject")
        msLineDescription = Request.Form("LineDescription")

        ' BillFrom defaults to 1 when blank. Only then are the quantity, unit and total parsed
        ' with error messages.
        miBillFrom = CType(OverrideBlank(Request.Form("BillFrom"), 1, ""), Short)
        If miBillFrom = 1 Then
            mdQuantity = OverrideBlank(Request.Form("Quantity"), 0.0, "The quantity is not a valid number", 2)
            mcUnitAmount = OverrideBlank(Request.Form("UnitAmount"), 0.0, "The unit amount is not a valid number", 2)
            mcTotalAmount = OverrideBlank(Request.Form("TotalAmount"), 0.0, "The total amount is not a valid number", 2)
        Else
            mdQuantity = 0
            mcUnitAmount = 0
            mcTotalAmount = OverrideBlank(Request.Form("TotalAmount"), 0.0, "", 2)
            mdLaborAmount = OverrideBlank(Request.Form("LaborAmount"), 0.0, "", 2)
            mdExpenseAmount = OverrideBlank(Request.Form("ExpenseAmount"), 0.0, "", 2)
        End If

        msClassID = OverrideBlank(Request.Form("ClassID"))

        ' LineType defaults to 1 when blank, which differs from ClearForm's default of 2.
        miLineType = CType(OverrideBlank(Request.Form("LineType"), 1, ""), Short)

        mlParentLineKey = OverrideBlank(Request.Form("ParentLineKey"), 0, "")

        msSalesAccountNumber = Request.Form("SalesAccountNumber")
        miRollupOnInvoice = CType(OverrideBlank(Request.Form("RollupOnInvoice"), 0, ""), Short)
        miShowDetail = CType(OverrideBlank(Request.Form("ShowDetail"), 0, ""), Short)
        miShowQuantity = CType(OverrideBlank(Request.Form("ShowQuantity"), 0, ""), Short)

        miTaxable = CType(OverrideBlank(Request.Form("Taxable"), 0, ""), Short)
        miTaxable2 = CType(OverrideBlank(Request.Form("Taxable2"), 0, ""), Short)

        mlWorkTypeKey = OverrideBlank(Request.Form("WorkTypeKey"), 0, "")

        miPostSalesUsingDetail = CType(CheckBoxDBVal(Request.Form("PostSalesUsingDetail")), Short)

        msEntity = OverrideBlank(Request.Form("Entity"))
        ' Commas are stripped from the entity value.
        msEntity = u.Replace(msEntity, ",", "")
        mlEntityKey = OverrideBlank(Request.Form("EntityKey"), 0, "")
        msEntityID = OverrideBlank(Request.Form("EntityID"))
        msEntityDescription = OverrideBlank(Request.Form("EntityDescription"))

        ' A tax amount is read only when its taxable flag is 1. Otherwise it is stored as 0, so an
        ' unchecked tax cannot carry an old amount into SaveAllSalesTaxes.
        If miTaxable = 1 Then
            mcSalesTax1Amount = OverrideBlank(Request.Form("SalesTax1Amount"), 0.0, msSalesTax1Name & " is not a valid number", 2)
        Else
            mcSalesTax1Amount = 0
        End If

        If miTaxable2 = 1 Then
            mcSalesTax2Amount = OverrideBlank(Request.Form("SalesTax2Amount"), 0.0, msSalesTax2Name & " is not a valid number", 2)
        Else
            mcSalesTax2Amount = 0
        End If

        msSalesTaxKeys = OverrideBlank(Request.Form("SalesTaxKeys"), "")

        msRetainerTitle = OverrideNull(Request.Form("RetainerTitle"), "")

        mlOfficeKey = OverrideBlank(Request.Form("OfficeKey"), 0, "")
        msOfficeName = OverrideBlank(Request.Form("OfficeName"), "")
        mlDepartmentKey = OverrideBlank(Request.Form("DepartmentKey"), 0, "")

        mlTransactionProjectCount = OverrideBlank(Request.Form("TransactionProjectCount"), 0, "")
        mlTransactionCount = OverrideBlank(Request.Form("TransactionCount"), 0, "")
        ' DisplayOption defaults to 0 when not posted. That matches none of the three display
        ' constants, so FormatDisplayOption would give an empty label.
        miDisplayOption = OverrideBlank(Request.Form("DisplayOption"), 0, "")

        mlCampaignSegmentKey = OverrideBlank(Request.Form("CampaignSegmentKey"), 0, "")

    End Sub

    ''' <summary>
    ''' Collects all errors through ErrorAdd and then reports success only when ErrorCount is 0. As
    ''' side effects it fills mlProjectKey, mlTaskKey, mlSalesAccountKey and mlClassKey for Insert
    ''' and Update.
    ''' </summary>
    Private Function ValidateForm() As Boolean
        ' Invoice Key
        Required(mlInvoiceKey, "A InvoiceKey is required")

        ' ValidClientProject returns 0 when the project is not open or the user is not assigned,
        ' and -1 when its company differs from the header's. Any other value is the project key.
        If Len(msProjectNumber) > 0 Then
            mlProjectKey = ValidClientProject()
            If mlProjectKey = 0 Then
                ErrorAdd("The selected project number is not valid. Verify that it is open and you are assigned to the project.")
            ElseIf mlProjectKey = -1 Then
                ErrorAdd("The selected project number is not valid for the company on the header.")
            Else
                ' The task is checked only when the project is valid, because the task lookup
                ' needs the project key.
                If msTaskID.Length > 0 Then
                    mlTaskKey = f.ValidTask(mlProjectKey, msTaskID, CType(miTaskLookupRestrict, TaskRestriction))
                    If mlTaskKey = 0 Then
                        ErrorAdd("The selected task id is not valid")
                    End If
                End If

            End If
        End If

        Required(msLineSubject, "A subject is required for each line")

        ' Account, class, office and department are validated only for type 2 lines. Other types
        ' keep whatever keys they already hold.
        If miLineType = 2 Then
            ' When posting uses detail, the line's own sales account is cleared to 0. A blank
            ' account is accepted unless the session setting requires GL accounts.
            If miPostSalesUsingDetail = 0 Then
                If Len(msSalesAccountNumber) > 0 Then
                    mlSalesAccountKey = f.ValidGLAccount(CType(s.Session("LoggedCompanyKey"), Long), msSalesAccountNumber)
                    If mlSalesAccountKey = 0 Then
                        ErrorAdd("You have selected an invalid sales account number")
                    End If
                Else
                    If CType(s.Session("GL_RequireGLAccounts"), Long) = 1 Then
                        ErrorAdd("A GL Account is required")
                    Else
                        mlSalesAccountKey = 0
                    End If
                End If
            Else
                mlSalesAccountKey = 0
            End If

            If miPostSalesUsingDetail = 0 Then
                If Len(msClassID) > 0 Then
                    mlClassKey = f.ValidClassID(CType(s.Session("LoggedCompanyKey"), Long), msClassID)
                    If mlClassKey = 0 Then
                        ErrorAdd("You have selected an invalid class")
                    End If
                Else
                    mlClassKey = 0
                    If s.RequireClasses = True Then
                        ErrorAdd("A Class is required")
                    End If
                End If
            End If

            ' Office and department requirements apply only to lines whose amounts are entered
            ' directly.
            If miBillFrom = 1 Then
                If s.RequireOffices = True Then
                    If mlOfficeKey = 0 Then
                        ErrorAdd("An office is required")
                    End If
                End If
                If s.RequireDepartments = True Then
                    If mlDepartmentKey = 0 Then
                        ErrorAdd("A Department is required")
                    End If
                End If
            End If
        End If

        If ErrorCount > 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Cancel drops the posted edits by reloading the saved line.
    ''' </summary>
    Private Sub Cancel()
        GetData()
    End Sub

    ''' <summary>
    ''' Loads the saved line into the fields and then rebuilds the tax key list from the stored line
    ''' taxes.
    ''' </summary>
    Private Sub GetData()
        d.RemoveParameters()
        d.AddParameter("@InvoiceLineKey", SqlDbType.Int, 16, CType(mlInvoiceLineKey, Object))
        row = d.ExecuteDataRow("sptInvoiceLineGet")

        ' If sptInvoiceLineGet returns no row, the form resets to add-mode defaults and the
        ' data-layer errors are shown.
        If d.Populated Then
            mlInvoiceLineKey = OverrideNull(row("InvoiceLineKey"), 0)
            mlInvoiceKey = OverrideNull(row("InvoiceKey"), 0)
            mlProjectKey = OverrideNull(row("ProjectKey"), 0)
            msLineSubject = OverrideNull(row("LineSubject"), "")
            msLineDescription = OverrideNull(row("LineDescription"), "")
            miBillFrom = CType(OverrideNull(row("BillFrom"), 0), Short)
            mdQuantity = OverrideNull(row("Quantity"), 0.0, 2)
            mcUnitAmount = OverrideNull(row("UnitAmount"), 0.0, 2)
            mcTotalAmount = OverrideNull(row("TotalAmount"), 0.0, 2)
            miLineType = CType(OverrideNull(row("LineType"), 0), Short)
            mlParentLineKey = OverrideNull(row("ParentLineKey"), 0)
            mlSalesAccountKey = OverrideNull(row("SalesAccountKey"), 0)
            msSalesAccountName = OverrideNull(row("SalesAccountName"))
            mlClassKey = OverrideNull(row("ClassKey"), 0)
            miTaxable = CType(OverrideNull(row("Taxable"), 0), Short)
            miTaxable2 = CType(OverrideNull(row("Taxable2"), 0), Short)
            mlWorkTypeKey = OverrideNull(row("WorkTypeKey"), 0)
            msSalesAccountNumber = OverrideNull(row("SalesAccountNumber"))
            msClassID = OverrideNull(row("ClassID"))
            msClassName = OverrideNull(row("ClassName"))
            msProjectName = OverrideNull(row("ProjectName"))
            msProjectNumber = OverrideNull(row("ProjectNumber"))
            msTaskID = OverrideNull(row("TaskID"))
            miPostSalesUsingDetail = CType(OverrideBlank(row("PostSalesUsingDetail"), 0, ""), Short)
            mdLaborAmount = OverrideNull(row("LaborAmount"), 0.0, 2)
            mdExpenseAmount = OverrideNull(row("ExpenseAmount"), 0.0, 2)
            msEntity = OverrideNull(row("Entity"))
            mlEntityKey = OverrideNull(row("EntityKey"), 0)
            msEntityID = OverrideNull(row("EntityID"))
            msEntityDescription = OverrideNull(row("EntityDescription"))

            ' The retainer title is HTML-encoded on load, while ReadForm takes it raw from the
            ' post.
            msRetainerTitle = Server.HtmlEncode(OverrideNull(row("RetainerTitle")))

            mlOfficeKey = OverrideNull(row("OfficeKey"), 0)
            msOfficeName = OverrideNull(row("OfficeName"))
            mlDepartmentKey = OverrideNull(row("DepartmentKey"), 0)

            mlTransactionProjectCount = OverrideNull(row("TransactionProjectCount"), 0)
            mlTransactionCount = OverrideNull(row("TransactionCount"), 0)
            miDisplayOption = OverrideNull(row("DisplayOption"), 0)

            mlCampaignSegmentKey = OverrideNull(row("CampaignSegmentKey"), 0)

            mcSalesTax1Amount = OverrideNull(row("SalesTax1Amount"), 0.0, 2)
            mcSalesTax2Amount = OverrideNull(row("SalesTax2Amount"), 0.0, 2)
            mlCampaignSegmentKey = OverrideNull(row("CampaignSegmentKey"), 0)
            ' Called with its default argument, so msSalesTaxKeys is rebuilt from the taxes stored
            ' for this line.
            GetOtherSalesTaxes()

        Else
            ClearForm()
            msErrors = d.ErrorsHTML
        End If

    End Sub

    ''' <summary>
    ''' Saves an existing line. On success it writes the side values, reloads the line and leaves
    ''' add mode.
    ''' </summary>
    Private Sub Update()

        If ValidateForm() = True Then
            d.RemoveParameters()
            d.AddParameter("@InvoiceLineKey", SqlDbType.Int, 16, DBValue(mlInvoiceLineKey))
            d.AddParameter("@InvoiceKey", SqlDbType.Int, 16, DBValue(mlInvoiceKey))
            d.AddParameter("@ProjectKey", SqlDbType.Int, 16, DBValue(mlProjectKey, 0))
            d.AddParameter("@TaskKey", SqlDbType.Int, 16, DBValue(mlTaskKey, 0))
            d.AddParameter("@LineSubject", SqlDbType.VarChar, 100, DBValue(msLineSubject))
            ' The parameter size is set to the current length of the description.
            d.AddParameter("@LineDescription", SqlDbType.Text, Len(msLineDescription), DBValue(msLineDescription))
            d.AddParameter("@BillFrom", SqlDbType.SmallInt, 16, DBValue(miBillFrom))
            d.AddParameter("@Quantity", SqlDbType.Decimal, 16, DBValue(mdQuantity))
            d.AddParameter("@UnitAmount", SqlDbType.Money, 16, DBValue(mcUnitAmount))
            d.AddParameter("@TotalAmount", SqlDbType.Money, 16, DBValue(mcTotalAmount))
            d.AddParameter("@LineType", SqlDbType.SmallInt, 16, DBValue(miLineType))
            d.AddParameter("@ParentLineKey", SqlDbType.Int, 16, DBValue(mlParentLineKey))
            d.AddParameter("@SalesAccountKey", SqlDbType.Int, 16, DBValue(mlSalesAccountKey))
            d.AddParameter("@ClassKey", SqlDbType.Int, 16, DBValue(mlClassKey, 0))
            d.AddParameter("@Taxable", SqlDbType.TinyInt, 16, miTaxable)
            d.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, miTaxable2)
            d.AddParameter("@WorkTypeKey", SqlDbType.Int, 16, DBValue(mlWorkTypeKey, 0))
            d.AddParameter("@PostSalesUsingDetail", SqlDbType.TinyInt, 16, DBValue(miPostSalesUsingDetail))
            d.AddParameter("@OfficeKey", SqlDbType.Int, 16, DBValue(mlOfficeKey, 0))
            d.AddParameter("@DepartmentKey", SqlDbType.Int, 16, DBValue(mlDepartmentKey, 0))
            d.ExecNonQuery("sptInvoiceLineUpdate")
            ' Negative return codes from sptInvoiceLineUpdate become the messages below. The side
            ' saves and the reload run only when the return is not negative.
            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case -301
                        ErrorAdd("Modifying the lines in this manner will cause the invoice to be overpaid")
                    Case -401
                        ErrorAdd("The company on the project does not match the company on the invoice")
                    Case -501
                        ErrorAdd("An advance bill cannot have Time and Material lines")
                    Case -201
                        ErrorAdd("Modifying the lines in this manner will cause an overapplied Advance Billing")

                    Case -101
                        ErrorAdd("You can not make this a positive invoice when the invoices is applied as a credit")
                    Case -100
                        ErrorAdd("Modifying the lines in this manner will cause an overapplied credit")
                End Select
            Else
                ' Display option and campaign segment are separate updates, made only after the
                ' main update succeeds and only when their features are enabled.
                If mbHasNewLayoutDesign Then
                    UpdateDisplayOption(mlInvoiceLineKey, miDisplayOption)
                End If
                If mbShowCampaignSegment Then
                    UpdateCampaignSegment(mlInvoiceLineKey, mlCampaignSegmentKey)
                End If

                ' SaveAllSalesTaxes needs the line key, so it runs after the line is stored.
                SaveAllSalesTaxes()

                mbAddMode = False
                msStatus = "(Updated)"
                ctlFormButtons.Updated()
                ' The reload replaces the posted values with what was stored, including any
                ' changes made by the procedures.
                GetData()
            End If
        End If
    End Sub

    Private Sub Insert()
        If ValidateForm() = True Then
            d.RemoveParameters()
            d.AddParameter("@InvoiceKey", SqlDbType.Int, 16, DBValue(mlInvoiceKey))
            d.AddParameter("@ProjectKey", SqlDbType.Int, 16, DBValue(mlProjectKey))
            d.AddParameter("@TaskKey", SqlDbType.Int, 16, DBValue(mlTaskKey, 0))
            d.AddParameter("@LineSubject", SqlDbType.VarChar, 100, DBValue(msLineSubject))
            d.AddParameter("@LineDescription", SqlDbType.Text, Len(msLineDescription), DBValue(msLineDescription))
            d.AddParameter("@BillFrom", SqlDbType.SmallInt, 16, DBValue(miBillFrom))
            d.AddParameter("@Quantity", SqlDbType.Decimal, 16, DBValue(mdQuantity))
            d.AddParameter("@UnitAmount", SqlDbType.Money, 16, DBValue(mcUnitAmount))
            d.AddParameter("@TotalAmount", SqlDbType.Money, 16, DBValue(mcTotalAmount))
            d.AddParameter("@LineType", SqlDbType.SmallInt, 16, DBValue(miLineType))
            d.AddParameter("@ParentLineKey", SqlDbType.Int, 16, DBValue(mlParentLineKey))
            d.AddParameter("@SalesAccountKey", SqlDbType.Int, 16, DBValue(mlSalesAccountKey))
            d.AddParameter("@ClassKey", SqlDbType.Int, 16, DBValue(mlClassKey, 0))
            d.AddParameter("@Taxable", SqlDbType.TinyInt, 16, miTaxable)
            d.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, miTaxable2)
            d.AddParameter("@WorkTypeKey", SqlDbType.Int, 16, DBValue(mlWorkTypeKey, 0))
            d.AddParameter("@PostSalesUsingDetail", SqlDbType.TinyInt, 16, DBValue(miPostSalesUsingDetail))
            d.AddParameter("@Entity", SqlDbType.VarChar, 100, DBValue(msEntity))
            d.AddParameter("@EntityKey", SqlDbType.Int, 16, DBValue(mlEntityKey, 0))
            d.AddParameter("@OfficeKey", SqlDbType.Int, 16, DBValue(mlOfficeKey, 0))
            d.AddParameter("@DepartmentKey", SqlDbType.Int, 16, DBValue(mlDepartmentKey, 0))
            ' @oIdentity is an output parameter. Its value becomes mlInvoiceLineKey only when the
            ' insert succeeds.
            d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
            d.ExecNonQuery("sptInvoiceLineInsert")

            ' The return code is inspected only when the data layer reports no errors. A refused
            ' insert leaves the form in add mode with the posted values kept.
            If d.ErrorCount = 0 Then
                If d.ReturnValue < 0 Then
                    Select Case d.ReturnValue
                        Case -301
                            ErrorAdd("Modifying the lines in this manner will cause the invoice to be overpaid")
                        Case -401
                            ErrorAdd("The company on the project does not match the company on the invoice")
                        Case -501
                            ErrorAdd("An advance bill cannot have Time and Material lines")
                        Case -201

                            ErrorAdd("Modifying the lines in this manner will cause an overapplied Advance Billing")
                        Case -101
                            ErrorAdd("You can not make this a positive invoice when the invoices is applied as a credit")
                        Case -100
                            ErrorAdd("Modifying the lines in this manner will cause an overapplied credit")
                    End Select
                    mbAddMode = True
                Else
                    ' The new key is captured first, because the display option, campaign segment
                    ' and tax saves that follow all key on it.
                    mlInvoiceLineKey = CLng(d.GetParameterValue("@oIdentity"))

                    If mbHasNewLayoutDesign Then
                        UpdateDisplayOption(mlInvoiceLineKey, miDisplayOption)
                    End If
                    If mbShowCampaignSegment Then
                        UpdateCampaignSegment(mlInvoiceLineKey, mlCampaignSegmentKey)
                    End If

                    SaveAllSalesTaxes()

                    mbAddMode = False
                    msStatus = "(Added)"
                    ctlFormButtons.Added()
                    GetData()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes the current line. On success the page redirects to the listing, which drops the
    ''' deleted line's key.
    ''' </summary>
    Private Sub Delete()
        d.RemoveParameters()
        d.AddParameter("@InvoiceLineKey", SqlDbType.Int, 16, CType(mlInvoiceLineKey, Object))
        d.ExecNonQuery("sptInvoiceLineDelete")

        If d.ErrorCount = 0 Then
            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case -1
                        ' -1 means the line still has detail lines. The remaining codes follow the
                        ' same meanings as in Insert and Update, plus -3 for prebilled orders that
                        ' have vendor invoices applied.
                        ErrorAdd("This line cannot be deleted, all associated detail lines must be deleted before this line can be deleted")
                    Case -3
                        ErrorAdd("You can not delete an invoice line with prebilled orders when those orders have Vendor Invoices applied<br>This would cause a possible accrual problem.")
                    Case -101
                        ErrorAdd("You can not make this a positive invoice when the invoices is applied as a credit")
                    Case -100
                        ErrorAdd("Modifying the lines in this manner will cause an overapplied credit")
                    Case -201
                        ErrorAdd("Modifying the lines in this manner will cause an overapplied Advance Billing")
                    Case -301
                        ErrorAdd("Modifying the lines in this manner will cause the invoice to be overpaid")
                End Select
                mbAddMode = False
            Else
                Response.Redirect(msListingPage)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reordering is done entirely by the stored procedure. Page_Load then shows an empty add form,
    ''' and GetList shows the new order.
    ''' </summary>
    Private Sub MoveLineUp()
        d.RemoveParameters()
        d.AddParameter("@InvoiceLineKey", SqlDbType.Int, 16, DBValue(mlInvoiceLineKey))
        d.ExecNonQuery("sptInvoiceLineMoveUp")
    End Sub

    Private Sub MoveLineDown()
        d.RemoveParameters()
        d.AddParameter("@InvoiceLineKey", SqlDbType.Int, 16, DBValue(mlInvoiceLineKey))
        d.ExecNonQuery("sptInvoiceLineMoveDown")
    End Sub

    ''' <summary>
    ''' Loads the invoice header into the header fields. Nearly every other method depends on these,
    ''' so Page_Load calls it before anything else and again after saves and deletes.
    ''' </summary>
    Private Sub GetInvoiceInfo()
        Dim row As DataRow
        d.RemoveParameters()
        d.AddParameter("@InvoiceKey", SqlDbType.Int, 16, DBValue(mlInvoiceKey))
        row = d.ExecuteDataRow("sptInvoiceGet")
        ' If the invoice is missing, the header fields keep their default values. A status of 0 is
        ' not 1 or 3, so InvoiceLocked then decides the lock from the other flags and the
        ' accteditanytime right.
        If d.Populated = False Then
            ErrorAdd("The invoice could not be found")
            Exit Sub
        End If
        ' A null status becomes 1, which InvoiceLocked treats as editable.
        miInvoiceStatus = CType(OverrideNull(row("InvoiceStatus"), 1), Short)
        mlClientKey = OverrideNull(row("ClientKey"), 0)
        miPosted = CType(OverrideNull(row("Posted"), 0), Short)
        miPaid = CType(OverrideNull(row("Paid"), 0), Short)
        miAdvanceBill = CType(OverrideNull(row("AdvanceBill"), 0), Short)
        msHeaderClassID = OverrideNull(row("ClassID"))
        msInvoiceNumber = OverrideNull(row("InvoiceNumber"))
        msClientID = OverrideNull(row("ClientID"))
        mlHeaderProjectKey = OverrideNull(row("ProjectKey"), 0)
        msHeaderProjectNumber = OverrideNull(row("ProjectNumber"))
        msHeaderProjectName = OverrideNull(row("ProjectName"))
        mlHeaderOfficeKey = OverrideNull(row("OfficeKey"), 0)
        msHeaderOfficeName = OverrideNull(row("OfficeName"))
        miWIPPost = CType(OverrideNull(row("WIPPost"), 0), Short)
        mcInvoiceTotalAmount = OverrideNull(row("InvoiceTotalAmount"), 0.0, 2)
        mcAmountReceived = OverrideNull(row("AmountReceived"), 0.0, 2)
        mlApprovedByKey = OverrideNull(row("ApprovedByKey"), 0)
        mcWriteoffAmount = OverrideNull(row("WriteoffAmount"), 0.0, 2)
        miUseDetail = CType(OverrideNull(row("UseDetail"), 0), Short)
        mlRecurringParentKey = OverrideNull(row("RecurringParentKey"), 0)
        miParentInvoice = CType(OverrideNull(row("ParentInvoice"), 0), Short)
        mlParentInvoiceKey = OverrideNull(row("ParentInvoiceKey"), 0)
        miChildLocked = CType(OverrideNull(row("ChildLocked"), 0), Short)
        ' Unset tax names get placeholder labels. The same names also feed the error messages in
        ' ReadForm.
        msTax1Name = OverrideNull(row("SalesTax1Name"), "Tax 1 (Not Selected)")
        msTax2Name = OverrideNull(row("SalesTax2Name"), "Tax 2 (Not Selected)")

        mlGLCompanyKey = OverrideNull(row("GLCompanyKey"), 0)


        mlSalesTaxKey = OverrideNull(row("SalesTaxKey"), 0)
        msSalesTax1Name = OverrideNull(row("SalesTax1Name"), "Tax 1 (Not Selected)")
        mdTax1Rate = OverrideNull(row("Tax1Rate"), 0.0, 4)
        miPiggyBackTax1 = CType(OverrideNull(row("PiggyBackTax1"), 0), Integer)

        mlSalesTax2Key = OverrideNull(row("SalesTax2Key"), 0)
        msSalesTax2Name = OverrideNull(row("SalesTax2Name"), "Tax 2 (Not Selected)")
        mdTax2Rate = OverrideNull(row("Tax2Rate"), 0.0, 4)
        miPiggyBackTax2 = CType(OverrideNull(row("PiggyBackTax2"), 0), Integer)

        mlCampaignKey = OverrideNull(row("CampaignKey"), 0)
        ' The segment dropdown is shown only when the header has a campaign and MultipleSegments
        ' is greater than 0.
        If mlCampaignKey > 0 And OverrideNull(row("MultipleSegments"), 0) > 0 Then
            mbShowCampaignSegment = True
        Else
            mbShowCampaignSegment = False
        End If

        ' Lines of a child invoice are not edited here, so the page redirects to the header page
        ' instead.
        If mlParentInvoiceKey > 0 Then
            Response.Redirect(BuildLink("invoice_header.aspx", "InvoiceKey=" & mlInvoiceKey, False))
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Stores the display option outside the main update procedure. Insert and Update call it only
    ''' when the new layout is on.
    ''' </summary>
    Private Sub UpdateDisplayOption(ByVal lInvoiceLineKey As Long, ByVal iDisplayOption As Integer)
        Dim sqlstr As String = ""
        sqlstr = "Update tInvoiceLine set DisplayOption = " & iDisplayOption & " where InvoiceLineKey = " & lInvoiceLineKey
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sqlstr, True)
    End Sub

    Private Sub UpdateCampaignSegment(ByVal lInvoiceLineKey As Long, ByVal lCampaignSegmentKey As Long)
        Dim sqlstr As String = ""
        sqlstr = "Update tInvoiceLine set CampaignSegmentKey = " & lCampaignSegmentKey & " where InvoiceLineKey = " & lInvoiceLineKey
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sqlstr, True)
    End Sub

    ''' <summary>
    ''' Returns 0 for a blank number or a data-layer error. Otherwise it returns the procedure's
    ''' return value: 0 for not valid or not assigned, -1 for a company mismatch, and the project
    ''' key otherwise.
    ''' </summary>
    Private Function ValidClientProject() As Long
        If Len(msProjectNumber) = 0 Then Return 0

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", s.CompanyKey)
        d.AddParameter("@ProjectNumber", msProjectNumber.Trim)
        d.AddParameter("@UserKey", mlUserKey)
        d.AddParameter("@ClientKey", mlClientKey)
        d.AddParameter("@GLCompanyKey", mlGLCompanyKey)
        ' The procedure is asked to check the project against the header's GL company, which
        ' produces the -1 case.
        d.AddParameter("@ValidateGLCompany", 1)
        d.AddParameter("@AccountingType", SqlDbType.Int, CType(1, Object))
        d.ExecNonQuery("sptProjectValidNumberClient")
        If d.ErrorCount = 0 Then
            Return d.ReturnValue
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Fills defaults from the chosen billing item: the price always, the account except on advance
    ''' bills, and the description and class only when blank. The department always comes from the
    ''' item.
    ''' </summary>
    Public Sub SetBillingItemDefaults()
        If mlWorkTypeKey > 0 Then
            d.RemoveParameters()
            d.AddParameter("@WorkTypeKey", SqlDbType.Int, CType(mlWorkTypeKey, Object))
            Dim row As DataRow = d.ExecuteDataRow("sptWorkTypeGet")
            If d.Populated = True Then
                mcUnitAmount = OverrideNull(row("StandardPrice"), 0.0, 2)
                ' Advance bills keep the advance-billing account set by ClearForm.
                If miAdvanceBill = 0 Then
                    msSalesAccountNumber = OverrideNull(row("AccountNumber"), msSalesAccountNumber)
                End If
                If msLineDescription.Length = 0 Then
                    msLineDescription = OverrideNull(row("Description"))
                End If
                If msClassID.Length = 0 Then
                    msClassID = OverrideNull(row("ClassID"))
                End If
                mlDepartmentKey = OverrideNull(row("DepartmentKey"), 0)
            End If
        End If
        SetFocus("WorkTypeKey")
    End Sub

    ''' <summary>
    ''' Takes only the department from the chosen item. SetServiceDefaults does the same from a
    ''' service.
    ''' </summary>
    Public Sub SetItemDefaults()
        If mlEntityKey > 0 Then
            d.RemoveParameters()
            d.AddParameter("@ItemKey", SqlDbType.Int, CType(mlEntityKey, Object))
            Dim row As DataRow = d.ExecuteDataRow("sptItemGet")
            If d.Populated = True Then
                mlDepartmentKey = OverrideNull(row("DepartmentKey"), 0)
            End If
        End If
        SetFocus("EntityKey")
    End Sub

    Public Sub SetServiceDefaults()
        If mlEntityKey > 0 Then
            d.RemoveParameters()
            d.AddParameter("@ServiceKey", SqlDbType.Int, CType(mlEntityKey, Object))
            Dim row As DataRow = d.ExecuteDataRow("sptServiceGet")
            If d.Populated = True Then
                mlDepartmentKey = OverrideNull(row("DepartmentKey"), 0)
            End If
        End If
        SetFocus("EntityKey")
    End Sub

    Private Sub ProjectRollup()
        If mlProjectKey > 0 Then
            f.ProjectRollup(0, CStr(mlProjectKey), ProjectRollupTranType.Invoice)
        End If
    End Sub

    ''' <summary>
    ''' Copies the task's description into the line only when the task's ShowDescOnEst is 1, cut to
    ''' 4000 characters. Otherwise the description is left as entered.
    ''' </summary>
    Private Sub GetLineDescriptionFromTask()
        mlTaskKey = f.ValidTask(mlProjectKey, msTaskID, CType(miTaskLookupRestrict, TaskRestriction))

        If mlTaskKey > 0 Then
            row = f.GetTaskRow(mlTaskKey)

            If Not row Is Nothing Then
                Dim iShowDescOnEst As Integer = CType(OverrideNull(row.Item("ShowDescOnEst"), 0), Integer)

                If iShowDescOnEst = 1 Then
                    Dim sDescription As String = OverrideNull(row.Item("Description"), "")
                    sDescription = Left(sDescription, 4000)
                    msLineDescription = sDescription
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' With 1, reloads the tax table and filters it to the keys already in msSalesTaxKeys, so the
    ''' popup's picks survive. With 0, it reads the line's stored taxes and rebuilds msSalesTaxKeys
    ''' from them.
    ''' </summary>
    Public Sub GetOtherSalesTaxes(Optional ByVal fromOtherSalesTaxPopup As Integer = 0)
        Dim dr As DataRowView
        Dim sSalesTaxKeys As String = ""

        ' The pipe list becomes a comma list for the IN filter, so "5|9" becomes "5,9".
        sSalesTaxKeys = u.Replace(msSalesTaxKeys, "|", ",")

        If fromOtherSalesTaxPopup = 1 Then
            d.RemoveParameters()
            d.AddParameter("@InvoiceLineKey", mlInvoiceLineKey)
            d.AddParameter("@CompanyKey", s.CompanyKey)
            d.AddParameter("@FromSalesTaxTable", 1)

            mdvSalesTax = d.ExecuteDataView("sptInvoiceLineTaxGetList")

            ' An empty list becomes "0", which keeps the IN clause valid.
            If Len(sSalesTaxKeys) = 0 Then
                sSalesTaxKeys = "0"
            End If

            mdvSalesTax.RowFilter = "SalesTaxKey IN (" & sSalesTaxKeys & ")"
        Else
            d.RemoveParameters()
            d.AddParameter("@InvoiceLineKey", mlInvoiceLineKey)
            d.AddParameter("@CompanyKey", s.CompanyKey)

            mdvSalesTax = d.ExecuteDataView("sptInvoiceLineTaxGetList")

            ' Each row key is joined with pipes, so rows with keys 5 and 9 give "5|9".
            msSalesTaxKeys = ""
            For Each dr In mdvSalesTax
                If Len(msSalesTaxKeys) = 0 Then
                    msSalesTaxKeys = CType(OverrideNull(dr("SalesTaxKey"), 0), String)
                Else
                    msSalesTaxKeys &= "|" & CType(OverrideNull(dr("SalesTaxKey"), 0), String)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Writes one row per chosen tax, deletes taxes no longer chosen, stores the line's tax totals,
    ''' and then refreshes project rollups and the advance-bill tax check.
    ''' </summary>
    Public Sub SaveAllSalesTaxes()
        Dim aryTaxes() As String
        ' Starts at "0", so the delete's NOT IN list is never empty. With no keys chosen, every
        ' tax row for the line is deleted.
        Dim sCommaSeparatedTaxList As String = "0"
        Dim sSQLcmd As String = ""
        Dim iCnt As Short
        Dim ctSalesTaxAmount As Double = 0
        Dim ctTaxTotal As Double = 0

        If msSalesTaxKeys.Length > 0 Then

            aryTaxes = Split(msSalesTaxKeys, "|")

            ' For keys "5|9" with posted amounts 10 and 2.5, the list becomes "0,5,9" and the
            ' running total 12.5.
            For iCnt = 0 To UBound(aryTaxes)
                sCommaSeparatedTaxList &= "," & CStr(CLng(aryTaxes(iCnt)))
                ctSalesTaxAmount = OverrideBlank(Request.Form("SalesTaxAmount_" & aryTaxes(iCnt)), 0.0, "", 2)

                d.RemoveParameters()
                d.AddParameter("@InvoiceLineKey", mlInvoiceLineKey)
                d.AddParameter("@SalesTaxKey", CLng(aryTaxes(iCnt)))
                d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, ctSalesTaxAmount)
                d.AddIdentity("@oIdentity")
                d.ExecNonQuery("sptInvoiceLineTaxInsert")

                ctTaxTotal += ctSalesTaxAmount

            Next
        End If

        d.RemoveParameters()
        ' Rows for taxes that were removed in the form are deleted after the chosen ones are
        ' written.
        sSQLcmd = "Delete tInvoiceLineTax Where InvoiceLineKey = " & mlInvoiceLineKey & " and SalesTaxKey not in (" & sCommaSeparatedTaxList & ")"
        d.ExecNonQuery(CommandType.Text, sSQLcmd, True)

        ' The two header taxes are added to the other taxes. For example, 12.5 plus 8 plus 0 gives
        ' 20.5 as the line's total tax.
        ctTaxTotal = ctTaxTotal + mcSalesTax1Amount + mcSalesTax2Amount

        d.RemoveParameters()
        d.AddParameter("@InvoiceLineKey", mlInvoiceLineKey)
        d.AddParameter("@InvoiceKey", mlInvoiceKey)
        d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, CType(ctTaxTotal, Object))
        d.AddParameter("@SalesTax1Amount", SqlDbType.Money, 16, CType(mcSalesTax1Amount, Object))
        d.AddParameter("@SalesTax2Amount", SqlDbType.Money, 16, CType(mcSalesTax2Amount, Object))

        d.ExecNonQuery("sptInvoiceLineUpdateTaxes")

        ' The timeout is raised before sptProjectRollupUpdateEntity runs.
        d.CommandTimeOut = 600
        d.RemoveParameters()
        d.AddParameter("@Entity", SqlDbType.VarChar, 50, "tInvoiceLine")
        d.AddParameter("@EntityKey", mlInvoiceLineKey)
        d.ExecNonQuery("sptProjectRollupUpdateEntity")


        d.RemoveParameters()
        d.AddParameter("@InvoiceKey", mlInvoiceKey)
        d.ExecNonQuery("sptInvoiceAdvanceBillTaxCheck")

    End Sub

    ''' <summary>
    ''' Overlays the posted amounts onto the tax rows, so a redisplay after a failed save shows what
    ''' the user typed instead of the stored values.
    ''' </summary>
    Public Sub ReadOtherSalesTaxes()
        Dim drs As DataRowView
        Dim sSalesTaxKeys As String = ""
        Dim ctTaxAmount As Double
        Dim lSalesTaxKey As Long

        sSalesTaxKeys = u.Replace(msSalesTaxKeys, "|", ",")

        d.RemoveParameters()
        d.AddParameter("@InvoiceLineKey", mlInvoiceLineKey)
        d.AddParameter("@CompanyKey", s.CompanyKey)
        d.AddParameter("@FromSalesTaxTable", 1)

        mdvSalesTax = d.ExecuteDataView("sptInvoiceLineTaxGetList")

        If Len(sSalesTaxKeys) = 0 Then
            sSalesTaxKeys = "0"
        End If

        mdvSalesTax.RowFilter = "SalesTaxKey IN (" & sSalesTaxKeys & ")"

        For Each drs In mdvSalesTax
            lSalesTaxKey = OverrideNull(drs("SalesTaxKey"), 0)
            ' Each amount is read from a form field named SalesTaxAmount_ followed by the key, the
            ' same names SaveAllSalesTaxes reads.
            ctTaxAmount = OverrideBlank(Request.Form("SalesTaxAmount_" & lSalesTaxKey), 0.0, "", 2)
            drs("SalesTaxAmount") = ctTaxAmount
        Next
    End Sub

    ''' <summary>
    ''' Posts the invoice. A negative return is turned into a message through
    ''' GetPostingErrorMessage, and success redirects to the header page.
    ''' </summary>
    Private Function Post() As Boolean

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", s.CompanyKey)
        d.AddParameter("@InvoiceKey", mlInvoiceKey)
        d.ExecNonQuery("spGLPostInvoice")


        If d.ReturnValue < 0 Then
            ErrorAdd(f.GetPostingErrorMessage("INVOICE", CType(d.ReturnValue, Integer), s.Session("GL_GLClosedDate")))
            Return False
        Else
            Response.Redirect(BuildLink("invoice_header.aspx", "InvoiceKey=" & mlInvoiceKey, False))
            Return True
        End If
    End Function

    ''' <summary>
    ''' Unposts the invoice, maps refusal codes to messages and logs the event. Page_Load reloads
    ''' the line only when this returns True.
    ''' </summary>
    Private Function UnPost() As Boolean

        d.RemoveParameters()
        d.AddParameter("@InvoiceKey", mlInvoiceKey)
        d.AddParameter("@UserKey", s.UserKey)
        d.ExecNonQuery("spGLUnPostInvoice")


        If d.ReturnValue < 0 Then
            Select Case d.ReturnValue
                Case -4
                    ErrorAdd("This invoice has prebilled orders on it with posted vendor invoices and can not be unposted")
                Case -3
                    ErrorAdd("This invoice has transactions that have been marked as cleared in the General Ledger and can not be unposted")
                Case -2
                    ErrorAdd("You can not unpost an invoice prior to the GL Close Date of " & CType(s.Session("GL_GLClosedDate"), String))
                Case Else
                    ErrorAdd("There was an error unposting the transaction " & d.ReturnValue)
            End Select
            Return False
        Else
            f.LogEvent(s, "Client Invoice", mlInvoiceKey, "Unposted", 0, _
            "Invoice " & msInvoiceNumber & " was unposted", msInvoiceNumber, msClientID)
            ' Clearing miPosted lets the same response show the unposted actions.
            miPosted = 0
            Return True
        End If

    End Function

    ''' <summary>
    ''' Asks sptInvoiceWriteOff to write off the balance. Return codes -1 to -4 name the missing
    ''' setup or failure and return False.
    ''' </summary>
    Private Function WriteOff() As Boolean
        d.RemoveParameters()
        d.AddParameter("@InvoiceKey", mlInvoiceKey)
        d.ExecNonQuery("sptInvoiceWriteOff")

        Select Case d.ReturnValue
            Case -1
                ErrorAdd("There is no writeoff account specified in the system preferences")
                Return False
            Case -2
                ErrorAdd("There is no AR account on the invoice")
                Return False
            Case -3
                ErrorAdd("There was no amount to write off")
                Return False
            Case -4
                ErrorAdd("There was a problem creating the writeoff transaction")
                Return False
        End Select

        Response.Redirect(BuildLink("invoice_header.aspx", "InvoiceKey=" & d.ReturnValue, False))

    End Function


    ''' <summary>
    ''' Writes status 2 and returns to the listing page.
    ''' </summary>
    Private Sub SubmitForApproval()
        d.RemoveParameters()
        d.AddParameter("@InvoiceKey", mlInvoiceKey)
        d.AddParameter("@Status", 2)
        d.ExecNonQuery("sptInvoiceChangeStatus")

        Response.Redirect(msListingPage)
    End Sub

    ''' <summary>
    ''' Writes status 4 and updates the field in memory, so the later lock check and action links
    ''' match the new status.
    ''' </summary>
    Private Sub Approve()
        d.RemoveParameters()
        d.AddParameter("@InvoiceKey", mlInvoiceKey)
        d.AddParameter("@Status", 4)
        d.ExecNonQuery("sptInvoiceChangeStatus")
        miInvoiceStatus = 4
    End Sub

    ''' <summary>
    ''' Writes status 3, which InvoiceLocked treats as editable again.
    ''' </summary>
    Private Sub Reject()
        d.RemoveParameters()
        d.AddParameter("@InvoiceKey", mlInvoiceKey)
        d.AddParameter("@Status", 3)
        d.ExecNonQuery("sptInvoiceChangeStatus")
        miInvoiceStatus = 3
    End Sub

    ''' <summary>
    ''' Writes status 1 unless the procedure refuses, for example because credits, advance billings,
    ''' approved child invoices or payments are applied. The in-memory status changes only on
    ''' success.
    ''' </summary>
    Private Sub UnApprove()
        d.RemoveParameters()
        d.AddParameter("@InvoiceKey", mlInvoiceKey)
        d.AddParameter("@Status", 1)
        d.ExecNonQuery("sptInvoiceChangeStatus")

        If d.ReturnValue < 0 Then
            Select Case d.ReturnValue
                Case -1
                    ErrorAdd("You can not unapprove an invoice that has been applied as an advance billing to other invoices")
                Case -2
                    ErrorAdd("You can not unapprove an invoice that has been applied as a credit to other invoices")
                Case -3
                    ErrorAdd("You can not unapprove an invoice that has approved child invoices.")
                Case -4
                    ErrorAdd("You can not unapprove an invoice with applied payments.")
            End Select
        Else
            f.LogEvent(s, "Client Invoice", mlInvoiceKey, "Unapproved", 0, _
            "Invoice " & msInvoiceNumber & " was unapproved", msInvoiceNumber, msClientID)
            miInvoiceStatus = 1
        End If
    End Sub

    ''' <summary>
    ''' Runs the standard invoice report for this invoice only.
    ''' </summary>
    Private Sub Print()
        AddParam("InvoiceKeys", CStr(mlInvoiceKey))
        RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.BillingInvoice(), True, Nothing)
    End Sub

    Protected Function OfficeDD() As String
        Return f.GetOfficeDD(s.CompanyKey, 1, "", mlOfficeKey)
    End Function

    Protected Function DepartmentDD() As String
        Return f.GetDepartmentDD(s.CompanyKey, 1, "", mlDepartmentKey)
    End Function

    Protected Function LineTypeDD() As String
        Return DDSetSelected("<option value='" & LINE_TYPE_SUMMARY & "'>Summary Line</option>" & _
        "<option value='" & LINE_TYPE_DETAIL & "'>Detail Line</option>", CStr(miLineType))
    End Function

    Protected Function EntityDD() As String
        Return DDSetSelected("<option value=''></option>" & _
            "<option value='" & LIST_tItem & "'>Item</option>" & _
            "<option value='" & LIST_tService & "'>Service</option>", msEntity)
    End Function

    Protected Function GetEntityDDDescription(ByVal msEntity As String) As String
        Select Case msEntity
            Case LIST_tItem
                Return "Item"
            Case LIST_tService
                Return "Service"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' The current item key is passed so the list can include the selected item. The list is sorted
    ''' by name.
    ''' </summary>
    Protected Function ItemDD() As String
        Dim dv As DataView

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", s.CompanyKey)
        d.AddParameter("@ItemType", CInt(-1))
        d.AddParameter("@ItemKey", mlEntityKey)
        dv = d.ExecuteDataView("sptItemGetActiveList")

        dv.Sort = "ItemName"

        Return DDSetSelected(DDBuildDropDown(dv, "ItemName", "ItemKey"), mlEntityKey.ToString)

    End Function

    ''' <summary>
    ''' Only active services are offered.
    ''' </summary>
    Protected Function ServiceDD() As String
        Dim dv As DataView

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", s.CompanyKey)
        dv = d.ExecuteDataView("sptServiceGetCompanyList")

        dv.Sort = "FullServiceName"
        dv.RowFilter = "Active = 1 "

        Return DDSetSelected(DDBuildDropDown(dv, "FullServiceName", "ServiceKey"), mlEntityKey.ToString)

    End Function

    ''' <summary>
    ''' Segments of the header's campaign are listed in display order, with names cut to 100
    ''' characters.
    ''' </summary>
    Protected Function CampaignSegmentDD() As String
        Dim sSql As String = ""
        Dim dv As DataView

        sSql = "select CampaignSegmentKey, left(SegmentName, 100) as SegmentName " & _
            " from tCampaignSegment (nolock) where CampaignKey = " & mlCampaignKey
        sSql &= " order by DisplayOrder"

        d.RemoveParameters()
        dv = d.ExecuteDataView(CommandType.Text, sSql)
        Return DDSetSelected(DDBuildDropDown(dv, "SegmentName", "CampaignSegmentKey"), CStr(mlCampaignSegmentKey))

    End Function

    ''' <summary>
    ''' For type 1 lines the current line key is passed, otherwise null. The result is stored in
    ''' msParentLineDD, and the function returns only whether rows came back.
    ''' </summary>
    Protected Function ParentLineDD() As Boolean

        d.RemoveParameters()
        d.AddParameter("@InvoiceKey", mlInvoiceKey)
        If miLineType = 1 Then
            d.AddParameter("@InvoiceLineKey", mlInvoiceLineKey)
        Else
            d.AddParameter("@InvoiceLineKey", DBNull.Value)
        End If
        msParentLineDD = DDSetSelected(DDBuildDropDown(d.ExecuteDataView("sptInvoiceLineGetSummary"), "LineSubject", "InvoiceLineKey"), mlParentLineKey.ToString)
        Return d.Populated
    End Function

    ''' <summary>
    ''' Builds msWorkTypeDD and returns False when no active work types are found, so the page can
    ''' skip the field.
    ''' </summary>
    Protected Function WorkTypeDD() As Boolean
        Dim dv As DataView

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", s.Session("LoggedCompanyKey", 0))
        d.AddParameter("@WorkTypeKey", DBValue(mlWorkTypeKey, 0))
        d.AddParameter("@Active", 1)
        dv = d.ExecuteDataView("sptWorkTypeGetList")

        If dv Is Nothing Then
            Return False
        End If

        If dv.Count = 0 Then
            Return False
        End If

        msWorkTypeDD = DDSetSelected(DDBuildDropDown(dv, "WorkTypeName", "WorkTypeKey"), mlWorkTypeKey.ToString)
        Return True


    End Function

    ''' <summary>
    ''' Loads the line tree and adds RollupTotal per line. With the new layout it also sets DOHidden
    ''' flags and notes whether the current line is hidden.
    ''' </summary>
    Private Sub GetList()
        Dim lLine As Long
        Dim dv As DataView

        d.RemoveParameters()
        d.AddParameter("@InvoiceKey", mlInvoiceKey)
        dv = d.ExecuteDataView("sptInvoiceLineGetTree")
        u.RollupValues(dv, "InvoiceLineKey", "ParentLineKey", "TotalAmount", "RollupTotal")

        If mbHasNewLayoutDesign Then

            ' Find needs the view sorted by InvoiceLineKey. The sort is put back to InvoiceOrder
            ' afterwards for display.
            dv.Sort = "InvoiceLineKey"
            setHiddenFlags(dv)

            lLine = OverrideNull(dv.Find(mlInvoiceLineKey), -1)
            If lLine > -1 Then
                If dv(lLine)("DOHidden") = 1 Then
                    mbDisplayOptionHidden = True
                End If
            End If

            dv.Sort = "InvoiceOrder"

        End If

        PageList.Theme = mlTheme
        PageList.SelectedField = "InvoiceLineKey"
        PageList.SelectedValue = mlInvoiceLineKey
        PageList.s = s
        PageList.Theme = mlTheme
        PageList.DataSource = dv
        If Not mbHasNewLayoutDesign Then
            PageList.RemoveItem("displayoption")
        End If
        PageList.DataBind()
    End Sub

    ''' <summary>
    ''' Walks from each top-level line, marks it visible, and lets setChildHiddenFlags spread hidden
    ''' flags down the tree.
    ''' </summary>
    Private Sub setHiddenFlags(ByVal dv As DataView)
        Dim drv As DataRowView
        Dim lLine As Long
        With dv
            For Each drv In dv
                If drv("ParentLineKey") = 0 Then
                    lLine = OverrideNull(dv.Find(drv("InvoiceLineKey")), -1)
                    If lLine > -1 Then
                        dv(lLine)("DOHidden") = 0
                    End If
                    setChildHiddenFlags(dv, Nothing, drv)
                End If
            Next

        End With
    End Sub

    ''' <summary>
    ''' Recursive. A line is hidden when its parent is hidden or the parent's display option is no
    ''' detail or transactions. For example, under a summary set to no detail, its children and
    ''' grandchildren are all hidden.
    ''' </summary>
    Private Sub setChildHiddenFlags(ByVal dv As DataView, ByVal parentnode As DataRowView, ByVal node As DataRowView)
        Dim strName As String = ""
        Dim strParentName As String = ""

        Dim lParentDOHidden As Integer = 0
        ' With no parent, these defaults leave a top-level line visible.
        Dim lParentDO As Integer = LINE_DISPLAY_OPTION_SUBITEM_DETAIL
        Dim iChildHidden As Integer = 0

        If Not parentnode Is Nothing Then
            lParentDOHidden = CType(OverrideNull(parentnode("DOHidden"), 0), Integer)
            lParentDO = CType(OverrideNull(parentnode("DisplayOption"), LINE_DISPLAY_OPTION_SUBITEM_DETAIL), Integer)
            strParentName = OverrideNull(parentnode("LineSubject"), "")
        End If

        If Not node Is Nothing Then
            If lParentDOHidden = 1 Then
                iChildHidden = 1
            End If

            If lParentDO = LINE_DISPLAY_OPTION_NO_DETAIL Or lParentDO = LINE_DISPLAY_OPTION_TRANSACTIONS Then
                iChildHidden = 1
            End If

            strName = node("LineSubject")

            Dim cln As Long = OverrideNull(dv.Find(node("InvoiceLineKey")), -1)

            If cln > -1 Then
                dv(cln)("DOHidden") = iChildHidden
            End If

            Dim lInvoiceLineKey As Long = CType(node("InvoiceLineKey"), Long)

            ' The child filter runs on a separate view of the table, so the sort on dv stays as it is.
            ' dv.Find and the outer loop in setHiddenFlags depend on that sort.
            Dim dvChild As DataView = New DataView(dv.Table)
            dvChild.RowFilter = "ParentLineKey = " & lInvoiceLineKey

            If dvChild.Count > 0 Then
                For Each drvChild As Object In dvChild
                    setChildHiddenFlags(dv, node, drvChild)
                Next
            End If

        End If

    End Sub


    ''' <summary>
    ''' Lines of a recurring invoice can only enter amounts directly, so the transaction option is
    ''' left out.
    ''' </summary>
    Protected Function BillFromDD() As String
        Dim sDD As String

        If mlRecurringParentKey = 0 Then
            sDD = "<option value='1'>NO TRANSACTIONS - ENTER HERE</option><option value='2'>USE TRANSACTIONS</option>"
        Else
            sDD = "<option value='1'>NO TRANSACTIONS - ENTER HERE</option>"
        End If

        Return DDSetSelected(sDD, CType(miBillFrom, String))

    End Function

    ''' <summary>
    ''' Indents 10 pixels per level, so level 2 gets 20px. Summary lines are bold, and the subject
    ''' is HTML-encoded.
    ''' </summary>
    Protected Function FormatSubject(ByVal row As DataRowView) As String
        If row("LineType") = LINE_TYPE_SUMMARY Then
            Return "<div style=""font-weight:bold; margin-left:" & CType(10 * OverrideNull(row("LineLevel"), 0), String) & "px"">" & Server.HtmlEncode(OverrideNull(row("LineSubject"), "")) & "</div>"
        Else
            Return "<div style=""margin-left:" & CType(10 * OverrideNull(row("LineLevel"), 0), String) & "px"">" & Server.HtmlEncode(OverrideNull(row("LineSubject"), "")) & "</div>"
        End If
    End Function

    ''' <summary>
    ''' Summary lines show the rolled-up total of their children, while other lines show their own
    ''' amount.
    ''' </summary>
    Protected Function FormatAmount(ByVal row As DataRowView) As String
        Dim sAmount As String = ""

        If row("LineType") = LINE_TYPE_SUMMARY Then
            Return "<b>" & u.FormatCurrency(row("RollupTotal"), s.Culture, 2) & "</b>"
        Else
            Return u.FormatCurrency(row("TotalAmount"), s.Culture, 2)
        End If
    End Function

    Protected Function FormatDisplayOption(ByVal row As DataRowView) As String
        Dim lDOHidden As Long = OverrideNull(row("DOHidden"), 0)
        Dim lDO As Long = OverrideNull(row("DisplayOption"), LINE_DISPLAY_OPTION_NO_DETAIL)

        ' Select Case 1 makes a hidden flag take priority over the stored display option.
        Select Case 1
            Case lDOHidden
                Return "Hidden"
            Case Else
                Select Case lDO
                    Case LINE_DISPLAY_OPTION_NO_DETAIL
                        Return "No Detail"
                    Case LINE_DISPLAY_OPTION_SUBITEM_DETAIL
                        Return "Sub Item Details"
                    Case LINE_DISPLAY_OPTION_TRANSACTIONS
                        Return "Transactions"
                End Select
        End Select

        Return ""
    End Function

    ''' <summary>
    ''' Only summary lines may use sub-item detail. Any other line holding that value is switched to
    ''' no detail before the list is built.
    ''' </summary>
    Protected Function DisplayOptionDD() As String
        If miLineType = LINE_TYPE_SUMMARY Then
            Return DDSetSelected("<option value='" & LINE_DISPLAY_OPTION_NO_DETAIL & "'>No Detail</option>" & _
                "<option value='" & LINE_DISPLAY_OPTION_SUBITEM_DETAIL & "'>Sub Item Details</option>" & _
                "<option value='" & LINE_DISPLAY_OPTION_TRANSACTIONS & "'>Transactions</option>", CType(miDisplayOption, String))
        Else
            If miDisplayOption = LINE_DISPLAY_OPTION_SUBITEM_DETAIL Then
                miDisplayOption = LINE_DISPLAY_OPTION_NO_DETAIL
            End If
            Return DDSetSelected("<option value='" & LINE_DISPLAY_OPTION_NO_DETAIL & "'>No Detail</option>" & _
            "<option value='" & LINE_DISPLAY_OPTION_TRANSACTIONS & "'>Transactions</option>", CType(miDisplayOption, String))
        End If
    End Function

    Protected Function ProjectVisible() As Boolean
        Return True
    End Function

    Protected Function ProjectLocked() As Boolean
        Return False
    End Function

End Class
End Namespace
