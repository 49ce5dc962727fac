' Drives the line-item screen of a vendor invoice (voucher). Page_Load first loads the invoice
' header through GetInvoiceInfo. On a postback it reads the posted line and its other sales taxes,
' then dispatches msCommandButton to save, delete, status, posting, billing or
' default-recalculation routines. Last it builds the line list, the lock state, tabs, buttons and
' the form fields that carry state into the next postback. The class fields act as shared working
' state between helpers within one request. The header must load before ReadForm and ClearForm,
' because they rely on header values such as the tax names and the header project.
#Region " Namespaces "

Imports System
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports GALTEVIO.Framework

#End Region

Namespace Purchasing

    ''' <summary>
    ''' One request is handled by a chain of private helpers that read and write the class fields
    ''' below, so the order of calls in Page_Load decides which values each helper sees.
    ''' </summary>
    Public Class voucher_expense

        Inherits GALTEVIO.Framework.Page

#Region " Class-wide Variables "

        ''' <summary>
        ''' Key of the line being edited: 0 means a new line, and Insert replaces it with the
        ''' identity that sptVoucherDetailInsert returns.
        ''' </summary>
        Protected mlVoucherDetailKey As Int64
        Protected mlVoucherKey As Int64
        Protected mlProjectKey As Int64
        Protected mlTaskKey As Int64
        Protected msShortDescription As String
        Protected mlItemKey As Int64
        Protected mdQuantity As Double
        Protected mcUnitCost As Double
        Protected msUnitDescription As String
        Protected mcTotalCost As Double
        Protected mdUnitRate As Double
        Protected miBillable As Int32
        Protected mdMarkup As Double
        Protected mcBillableCost As Double
        Protected mlExpenseAccountKey As Int64
        Protected mlClassKey As Int64
        Protected mlPurchaseOrderKey As Int64
        Protected msVendorID As String
        Protected msProjectNumber As String
        Protected msTaskID As String
        Protected msClassID As String
        Protected msExpenseAccountNumber As String
        Protected msItemID As String
        ''' <summary>
        ''' The Recurrence tab is added only when this header value is 0.
        ''' </summary>
        Protected miUsePO As Short
        Protected miBilled As Short
        Protected miPaid As Short
        Protected miWIPPost As Short
        Protected miBillingDetail As Short
        ''' <summary>
        ''' Computed in Page_Load after the command runs. It decides whether the standard buttons
        ''' are built and whether the noprompt field is written.
        ''' </summary>
        Protected mbLocked As Boolean
        Protected mcVoucherTotal As Double
        ''' <summary>
        ''' Header status. Page_Load compares it against InvoiceStatus.Approved and against the
        ''' literals 1, 3 and 4 to choose tabs and actions. Approve, Unapprove and SubmitForApproval
        ''' set it locally before GetInvoiceInfo reloads it.
        ''' </summary>
        Protected miStatus As Int32
        Protected msHeaderProjectNumber As String
        Protected msHeaderProjectName As String
        ''' <summary>
        ''' Project set on the invoice header. When it is above 0, ClearForm and GetMarkup use it in
        ''' place of whatever the line holds.
        ''' </summary>
        Protected mlHeaderProjectKey As Int64
        Protected msHeaderClassID As String
        Protected mlHeaderClassKey As Int64
        Protected mlCompanyKey As Int64
        Protected mlRecurringParentKey As Int64
        Protected mlApprovedByKey As Int64
        Protected miPosted As Int32
        Protected msInvoiceNumber As String
        Protected mlVendorKey As Int64
        Protected mcExpenseTotal As Double
        Protected mcPOTotal As Double
        Protected msPurchaseOrderNumber As String
        Protected msPOShortDescription As String
        Protected mlPOLineNumber As Int64
        Protected miPOKind As Int32
        Protected mlPurchaseOrderDetailKey As Int64
        Protected msClientID As String
        Protected mlClientKey As Int64
        Protected mcAmountBilled As Double
        Protected mcPOBillableCost As Double
        Protected mcPOTotalCost As Double
        Protected mcPOOtherAppliedCost As Double
        Protected mcPOOtherAppliedBillableCost As Double
        Protected PageList As GALTEVIO.Framework.Controls.DataGrid
        Protected tblDetail As HtmlControls.HtmlTable
        Protected miMarkupMode As Short
        Protected mbIsBillable As Boolean
        Protected miIsWriteOff As Short
        ''' <summary>
        ''' Posting date as text. It is reloaded from the header, falling back to today, and
        ''' MarkBilled writes it as the billed date.
        ''' </summary>
        Protected mdtePostingDate As String = Now.ToShortDateString
        Protected miTaxable As Int32
        Protected miTaxable2 As Int32
        Protected miLastVoucher As Short
        ''' <summary>
        ''' -2 marks a line never loaded from the database (set here, in ClearForm and as the
        ''' ReadForm fallback). GetData uses -1 when the stored value is null, and MarkBilled stores
        ''' 0. Page_Load shows "Mark Unbilled" for 0 and "Mark Billed" for -1, so -2 shows neither.
        ''' </summary>
        Protected mlInvoiceLineKey As Int64 = -2
        Protected mlHeaderGLCompanyKey As Int64
        Protected mlGLCompanyKey As Int64
        Protected mlOfficeKey As Int64
        Protected msOfficeName As String
        Protected mbLockOffice As Boolean
        Protected mlDepartmentKey As Int64
        Protected msDepartmentName As String
        Protected ProjectRow As DataRow
        Protected mbProjectLocked As Boolean = False
        Protected PreferenceRow As DataRow
        Protected miIOClientLink As Int32
        Protected miBCClientLink As Int32
        Protected miUseUnitRate As Short
        Protected ItemRow As DataRow
        Private msSort As String = ""
        Protected msLinkID As String
        Protected mlSalesTaxKey As Int64
        Protected msSalesTax1Name As String
        Protected mdTax1Rate As Double
        Protected miPiggyBackTax1 As Int32
        Protected mcSalesTax1Amount As Double
        Protected mlSalesTax2Key As Int64
        Protected msSalesTax2Name As String
        Protected mdTax2Rate As Double
        Protected miPiggyBackTax2 As Int32
        Protected mcSalesTax2Amount As Double
        ''' <summary>
        ''' Pipe-separated sales tax keys, for example "5|9". It is posted back through the
        ''' SalesTaxKeys field and rebuilt by GetOtherSalesTaxes.
        ''' </summary>
        Protected msSalesTaxKeys As String = ""
        ''' <summary>
        ''' Tax rows for the current line. They come either from the full tax table filtered to the
        ''' selected keys, or from only the taxes saved on the line.
        ''' </summary>
        Protected mdvSalesTax As DataView
        Protected rSalesTax As DataRowView
        Protected mlTargetGLCompanyKey As Int64

#End Region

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
        ''' <summary>
        ''' Runs setup, then the postback command or first-load branch, then the lock computation
        ''' and page decoration. The decoration reads fields that the command branch may have
        ''' changed, which is why it runs last.
        ''' </summary>
        Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

            DualModeQS = True
            UsingCalendar = True

            'Initialize page
            InitPage("purch_editvoucher")
            miTaskLookupRestrict = GALTEVIO.Framework.TaskRestriction.ActiveBillableTransactionLevel
            'Retrieve query string values
            mlVoucherDetailKey = u.OverrideBlank(QS("VoucherDetailKey", False), 0)
            mlVoucherKey = u.OverrideBlank(QS("VoucherKey", False), 0)
            mlCompanyKey = s.CompanyKey

            ' The two client-link preference values are passed to sptVoucherDetailFindClient
            ' whenever GetClient looks up a line's client.
            PreferenceRow = f.GetPreferenceRow(s.CompanyKey)
            miIOClientLink = u.OverrideNull(PreferenceRow("IOClientLink"), 0)
            miBCClientLink = u.OverrideNull(PreferenceRow("BCClientLink"), 0)

            'Set listing link
            msListingPage = u.BuildLink("voucher_expense.aspx", "VoucherKey=" & mlVoucherKey)
            ' Runs before ReadForm so that the tax names used in ReadForm's messages are set. It
            ' also sets the header project that ClearForm copies.
            GetInvoiceInfo()

            ' The grid sort is read on every request and written back to the _sort field at the
            ' end, so it survives postbacks.
            msSort = u.OverrideBlank(Request.Form("_sort"))

            'Handle postbacks
            If IsPostBack Then
                ' ReadOtherSalesTaxes needs msSalesTaxKeys, which ReadForm fills, so these two
                ' calls must stay in this order.
                ReadForm()
                ReadOtherSalesTaxes()

                ' Command names match the Submit('...') actions and button captions that this page
                ' adds further down.
                Select Case msCommandButton

                    Case "Save"

                        ' Only an insert triggers ProjectRollup here. An update of an existing
                        ' line does not roll up the project on this path.
                        If mbAddMode Then
                            Insert()
                            ProjectRollup()
                        Else
                            Update()

                        End If
                        ' After a successful save the form resets to a blank add-mode line. The
                        ' header is reloaded so totals and status reflect the saved line.
                        If u.ErrorCount = 0 Then
                            ClearForm()
                            'Message set in Insert
                            mbAddMode = True
                            GetInvoiceInfo()
                        End If

                    Case "New"

                        ClearForm()
                        mbAddMode = True

                    Case "Cancel"

                        Cancel()

                    Case "Delete"

                        Delete()
                        GetInvoiceInfo()

                    Case "Select Orders"

                        Response.Redirect(u.BuildLink("voucher_po.aspx", "VoucherKey=" & mlVoucherKey))

                    ' Refreshes defaults after the project changes: markup (only for billable
                    ' lines), expense account, the tax refresh script, the client (when a project
                    ' number is present) and the project's default class.
                    Case "GetMarkupP"

                        If miBillable = 1 Then
                            GetMarkup()
                        End If
                        GetExpenseAccount()
                        AddScript("GetOtherSalesTaxes", "RefreshTaxes(document.forms[0].TotalCost.value,0);")
                        If msProjectNumber.Length > 0 Then
                            GetClient()
                        End If
                        ' An empty class ID from f.DefaultClassID leaves the class the user
                        ' already had.
                        If mlProjectKey > 0 And s.UseClasses Then
                            Dim sClassID As String = f.DefaultClassID(s.CompanyKey, mlProjectKey)
                            If sClassID.Length > 0 Then
                                msClassID = sClassID
                            End If
                        End If
                        SetFocus("ProjectNumber")


                    ' Unlike GetMarkupP, this branch validates the project, and it looks up the
                    ' client only when no error has been recorded.
                    Case "ProjectChanged"

                        GetExpenseAccount()
                        ' Clearing the header project key here makes the project typed on the line
                        ' the one validated, rather than the header project.
                        mlHeaderProjectKey = 0
                        ProjectValidations()
                        If mlProjectKey > 0 And s.UseClasses Then
                            Dim sClassID As String = f.DefaultClassID(s.CompanyKey, mlProjectKey)
                            If sClassID.Length > 0 Then
                                msClassID = sClassID
                            End If
                        End If
                        If u.ErrorCount = 0 Then
                            GetClient()
                        End If
                        SetFocus("ProjectNumber")

                    ' The task changed: markup is recalculated only for billable lines and the tax
                    ' amounts are refreshed. The account and client are not touched.
                    Case "GetMarkupT"

                        If miBillable = 1 Then
                            GetMarkup()
                        End If
                        AddScript("GetOtherSalesTaxes", "RefreshTaxes(document.forms[0].TotalCost.value,0);")
                        SetFocus("TaskID")

                    ' Item changed. GetItemDefaults runs first because it sets miUseUnitRate and
                    ' the unit cost, and both feed GetMarkup's rate and markup calculation.
                    Case "GetMarkupI"

                        ' Also re-reads ItemID from the posted form.
                        GetItemDefaults()
                        If miBillable = 1 Then
                            GetMarkup()
                        End If
                        GetExpenseAccount()
                        AddScript("GetOtherSalesTaxes", "RefreshTaxes(document.forms[0].TotalCost.value,0);")
                        SetFocus("ItemID")

                    ' Each status action checks its right (or approver identity) first and then
                    ' reloads the header, so the tabs and actions built below reflect the new
                    ' status.
                    Case "Post"
                        If s.Right("gl_postvoucher") Then Post()
                        GetInvoiceInfo()

                    Case "Unpost"
                        If s.Right("GL_unpost") Then UnPost()
                        GetInvoiceInfo()

                    ' Only the user whose key equals the header's ApprovedByKey can approve.
                    ' Anyone else just gets the header reloaded.
                    Case "Approve"
                        If mlApprovedByKey = s.UserKey Then Approve()
                        GetInvoiceInfo()

                    Case "Unapprove"
                        Unapprove()
                        GetInvoiceInfo()

                    Case "SubmitForApproval"
                        SubmitForApproval()
                        GetInvoiceInfo()

                    ' After the WIP undo, GetData reloads the line so the reset InvoiceLineKey
                    ' decides which billing button appears.
                    Case "Mark Unbilled"
                        MarkUnbilled()
                        GetInvoiceInfo()
                        GetData()

                    ' Marks the line billed, rolls up the project, then reloads the header and the
                    ' line so the buttons switch from "Mark Billed" to "Mark Unbilled".
                    Case "Mark Billed"
                        MarkBilled()
                        ProjectRollup()
                        GetInvoiceInfo()
                        GetData()

                    ' Passing 1 rebuilds the tax view from the full tax table filtered to the keys
                    ' the user selected.
                    Case "GetOtherSalesTaxes"
                        GetOtherSalesTaxes(1)
                        AddScript("GetOtherSalesTaxes", "RefreshTaxes(document.forms[0].TotalCost.value,0);")

                End Select

            Else
                ' First load: no detail key means a blank line in add mode, with markup defaults
                ' computed from the header or line project. Otherwise the stored line is loaded.
                If mlVoucherDetailKey = 0 Then
                    ClearForm()
                    mbAddMode = True
                    GetMarkup()
                Else
                    GetData()
                    mbAddMode = False
                End If

            End If


            'Get page data
            GetList()
            ' Lock rule: below Approved the line is editable. At Approved or above it is locked if
            ' the header is billed, paid, WIP-posted, posted or has billing detail; otherwise it
            ' is locked unless the user holds accteditanytime.
            If miStatus >= GALTEVIO.Framework.InvoiceStatus.Approved Then
                If (miBilled = 1) Or (miPaid = 1) Or (miWIPPost = 1) Or (miPosted = 1) Or (miBillingDetail = 1) Then
                    mbLocked = True
                Else
                    If s.Right("accteditanytime") Then
                        mbLocked = False
                    Else
                        mbLocked = True
                    End If
                End If
            Else
                mbLocked = False
            End If

            'Configure controls
            With ctlFormTabs
                .Theme = mlTheme
                .CCSection = GALTEVIO.Framework.Controls.CCSection.Purchasing
                .AddCrumb("Edit Invoice (" & msInvoiceNumber & ")", "")
                .AddTab("Invoice", u.BuildLink("voucher_header.aspx", "VoucherKey=" & mlVoucherKey), 80, False)
                .AddSelectedTab("Line Items", 80)
                ' The Recurrence tab is hidden for invoices that use purchase orders.
                If miUsePO = 0 Then
                    .AddTab("Recurrence", u.BuildLink("voucher_recurring.aspx", "VoucherKey=" & mlVoucherKey), 80, False)
                End If
                .AddTab("Payments", u.BuildLink("voucher_payment.aspx", "VoucherKey=" & mlVoucherKey), 80, False)

                ' Statuses 1 and 3 offer either Approve (for the designated approver) or Submit
                ' for Approval. Status 4 adds the credit tab and the unapprove and post actions.
                Select Case miStatus

                    Case 1, 3

                        If mlApprovedByKey = s.UserKey Then
                            .AddAction("Approve", "Submit('Approve');", "#")
                        Else
                            .AddAction("Submit for Approval", "Submit('SubmitForApproval');", "#")
                        End If

                    Case 4

                        ' A negative total means the invoice is a credit, so the tab is labelled
                        ' for applying it to other invoices. The same page is linked in both
                        ' cases.
                        If mcVoucherTotal < 0 Then
                            .AddTab("Apply to Invoices", u.BuildLink("voucher_credit.aspx", "VoucherKey=" & mlVoucherKey), 80, False)
                        Else
                            .AddTab("Apply Credits", u.BuildLink("voucher_credit.aspx", "VoucherKey=" & mlVoucherKey), 80, False)
                        End If

                        ' Unapprove is offered only while the line is unlocked and the header is
                        ' unposted.
                        If mbLocked = False And miPosted = 0 Then
                            .AddAction("Unapprove", "Submit('Unapprove');", "#")
                        End If

                        If s.Right("gl_postvoucher") Then

                            If miPosted = 0 Then
                                .AddAction("Post", "Submit('Post');", "#")
                            End If

                        End If

                        If miPosted = 1 Then
                            If s.Right("GL_unpost") Then .AddAction("Unpost", "Submit('Unpost');", "#")
                        End If

                End Select

            End With

            ' A project on the line ties the office to that project, so the office cannot be
            ' edited. The office key and name are then written out below.
            If mlProjectKey > 0 Or msProjectNumber <> "" Then
                mbLockOffice = True
            End If

            ' When unlocked the standard buttons appear. "Select Orders" is offered only when the
            ' invoice is not a recurring child (mlRecurringParentKey = 0).
            If mbLocked = False Then
                With ctlFormButtons
                    .AddStandardButtons(mbAddMode)
                    If mlRecurringParentKey = 0 Then 'show the select orders
                        .AddButton("Select Orders")
                    End If
                    ' A line with InvoiceLineKey 0 that has not gone to WIP or billing detail can
                    ' be reverted with "Mark Unbilled".
                    If mlInvoiceLineKey = 0 And miWIPPost = 0 And miBillingDetail = 0 Then
                        .AddButton("Mark Unbilled")
                    End If
                    ' "Mark Billed" needs an unbilled stored line (-1), no write-off and an
                    ' approved header (status 4).
                    If mlInvoiceLineKey = -1 And miIsWriteOff = 0 And miStatus = 4 Then 'Billed
                        .AddButton("Mark Billed")
                    End If
                End With
                AddSecondButton()
            Else
                ' When locked, the billing buttons still appear. Here "Mark Billed" does not also
                ' require status 4.
                If mlInvoiceLineKey = 0 And miWIPPost = 0 And miBillingDetail = 0 Then
                    Me.ctlFormButtons.AddButton("Mark Unbilled")
                End If
                If mlInvoiceLineKey = -1 And miIsWriteOff = 0 Then 'Billed
                    Me.ctlFormButtons.AddButton("Mark Billed")
                End If
                AddSecondButton()
            End If

            ' With the office locked, the office values are written out here because the page does
            ' not post them back from an editable control.
            If mbLockOffice Then
                AddField("OfficeKey", mlOfficeKey)
                AddField("OfficeName", msOfficeName)
            End If

            ' ClientLocked returns False, so this branch does not run.
            If ClientLocked() Then
                AddField("ClientKey", mlClientKey)
                AddField("ClientID", msClientID)
            End If
            ' These values are read back by ReadForm on the next postback under the same names,
            ' for example AddMode, PurchaseOrderKey, InvoiceLineKey, SalesTaxKeys and
            ' TargetGLCompanyKey.
            AddField("AddMode", mbAddMode)
            AddField("VoucherDetailKey", mlVoucherDetailKey)
            AddField("VoucherKey", mlVoucherKey)
            AddField("MarkupMode", miMarkupMode)
            AddField("PurchaseOrderDetailKey", mlPurchaseOrderDetailKey)
            AddField("PurchaseOrderKey", mlPurchaseOrderKey)
            AddField("POKind", miPOKind)
            If mbLocked Then
                AddField("noprompt", 1)
            End If
            AddField("AmountBilled", mcAmountBilled)
            AddField("POBillableCost", mcPOBillableCost)
            AddField("OldBillableCost", mcBillableCost)
            AddField("InvoiceLineKey", mlInvoiceLineKey)
            AddField("POTotalCost", mcPOTotalCost)
            AddField("POOtherAppliedCost", mcPOOtherAppliedCost)
            AddField("POOtherAppliedBillableCost", mcPOOtherAppliedBillableCost)
            AddField("_sort", msSort)
            AddField("LinkID", msLinkID)
            AddField("SalesTaxKey", mlSalesTaxKey)
            AddField("SalesTax2Key", mlSalesTax2Key)
            AddField("SalesTaxKeys", msSalesTaxKeys)
            AddField("TargetGLCompanyKey", mlTargetGLCompanyKey)


        End Sub

#Region " Form Functions "

        ''' <summary>
        ''' Returns f.GetOfficeDD's output for the company, passing mlOfficeKey as the current
        ''' office.
        ''' </summary>
        Protected Function OfficeDD() As String

            Return f.GetOfficeDD(s.CompanyKey, 1, "", mlOfficeKey)

        End Function

        ''' <summary>
        ''' Returns f.GetDepartmentDD's output for the company, passing mlDepartmentKey as the
        ''' current department.
        ''' </summary>
        Protected Function DepartmentDD() As String

            Return f.GetDepartmentDD(s.CompanyKey, 1, "", mlDepartmentKey)


        End Function

        ''' <summary>
        ''' Asks sptVoucherDetailFindClient for a client using the line's project, item and PO
        ''' detail plus the two client-link preferences. The client is taken only when the call
        ''' succeeds with return value 1. A key of 0 or another return value leaves msClientID and
        ''' mlClientKey unchanged.
        ''' </summary>
        Private Sub GetClient()

            d.RemoveParameters()
            d.AddParameter("@ProjectKey", SqlDbType.Int, 16, mlProjectKey)
            d.AddParameter("@ItemKey", SqlDbType.Int, 16, mlItemKey)
            d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, mlPurchaseOrderDetailKey)
            d.AddParameter("@IOClientLink", SqlDbType.Int, 16, miIOClientLink)
            d.AddParameter("@BCClientLink", SqlDbType.Int, 16, miBCClientLink)
            ' Output parameter: its value is read back after the call.
            d.AddParameter("@ClientKey", SqlDbType.Int, ParameterDirection.Output)
            d.ExecNonQuery("sptVoucherDetailFindClient")

            If d.ErrorCount = 0 Then
                If d.ReturnValue = 1 Then
                    mlClientKey = u.OverrideNull(d.GetParameterValue("@ClientKey"), 0)
                    If mlClientKey > 0 Then
                        ' The client key is a company key, so the displayed client ID is that
                        ' company row's CustomerID.
                        Dim CompanyRow As DataRow = f.GetCompanyRow(mlClientKey)
                        msClientID = u.OverrideNull(CompanyRow("CustomerID"), "")
                    End If
                End If
            Else
                u.ErrorAdd("There was an error finding the Client.")
            End If

        End Sub

        ''' <summary>
        ''' Resets the line fields to defaults for a new entry. Header values (project, class,
        ''' vendor) must already be loaded by GetInvoiceInfo. When the header has a project it also
        ''' locks the office, takes the project's default class and looks up the client.
        ''' </summary>
        Private Sub ClearForm()
            mlVoucherDetailKey = 0
            ' A new line starts on the header project. If the header has none, the project number
            ' is empty and both key and number are cleared below.
            mlProjectKey = mlHeaderProjectKey
            msProjectNumber = msHeaderProjectNumber
            msTaskID = ""
            msShortDescription = Nothing
            msItemID = ""
            mdQuantity = 0
            mcUnitCost = 0
            ' "Each" is the unit description a new line starts with; GetItemDefaults uses the same
            ' fallback when the item has none.
            msUnitDescription = "Each"
            mcTotalCost = 0
            mdUnitRate = 0
            ' New lines start billable, which makes the GetMarkup branches in Page_Load run for
            ' them.
            miBillable = 1
            mdMarkup = 0
            mcBillableCost = 0
            mlPurchaseOrderDetailKey = 0
            mlPurchaseOrderKey = 0
            ' -2 hides both the "Mark Billed" and "Mark Unbilled" buttons for a line that is not
            ' yet saved.
            mlInvoiceLineKey = -2
            miIsWriteOff = 0

            ' The expense account default depends on the company and vendor only. Both branches
            ' pass the same arguments.
            If msProjectNumber.Length > 0 Then
                Dim ProjectRow As DataRow = f.GetProjectRow(mlProjectKey)
                msExpenseAccountNumber = f.DefaultAccountNumber(mlCompanyKey, DefaultAccountType.ExpenseAccount, mlVendorKey)
            Else
                msProjectNumber = ""
                mlProjectKey = 0
                msExpenseAccountNumber = f.DefaultAccountNumber(mlCompanyKey, DefaultAccountType.ExpenseAccount, mlVendorKey)
            End If


            ' A header project fixes the office and supplies the default class and client. Without
            ' one, the office and client are cleared and the header class is used.
            If mlHeaderProjectKey > 0 Then
                mbLockOffice = True
                msClassID = f.DefaultClassID(s.CompanyKey, mlHeaderProjectKey)
                GetClient()
            Else
                mbLockOffice = False
                msOfficeName = ""
                mlOfficeKey = 0
                msClassID = msHeaderClassID
                msClientID = ""
                mlClientKey = 0
            End If
            mlDepartmentKey = 0

            ' Focus goes to the first field the user still has to fill: the project when the
            ' header has none, otherwise the task.
            If mlHeaderProjectKey = 0 Then
                SetFocus("ProjectNumber")
            Else
                SetFocus("TaskID")
            End If
            miTaxable = 0
            miTaxable2 = 0
            miLastVoucher = 0
            miPOKind = 0
            ' Clearing msSalesTaxKeys and the tax view drops the other-tax selection of the
            ' previous line, so SaveAllSalesTaxes on the next new line starts empty.
            msLinkID = Nothing
            mcSalesTax1Amount = 0D
            mcSalesTax2Amount = 0D
            msSalesTaxKeys = ""
            mdvSalesTax = Nothing
            mlTargetGLCompanyKey = 0

        End Sub

        ''' <summary>
        ''' Resolves msProjectNumber to mlProjectKey within the header's GL company and loads the
        ''' project's office. A non-empty project always locks the office, even when the project
        ''' proves invalid.
        ''' </summary>
        Private Sub ProjectValidations()
            If msProjectNumber.Length > 0 Then
                mbLockOffice = True
                ' The result encodes the outcome: 0 means unknown, inactive or not assigned to the
                ' user; -1 means the project belongs to another company than the header's GL
                ' company; a positive value is the project key.
                mlProjectKey = f.ValidProjectGLCompany(mlCompanyKey, msProjectNumber, s.UserKey, ProjectActiveStatus.All, mlHeaderGLCompanyKey, -1, 1)
                If mlProjectKey = 0 Then
                    u.ErrorAdd("The project number is invalid. Verify that is active and you are assigned to the project.")
                ElseIf mlProjectKey = -1 Then
                    u.ErrorAdd("The Project is not created for the Company on the header of the Invoice.")
                Else
                    row = f.GetProjectRow(mlProjectKey)
                    mlOfficeKey = u.OverrideNull(row("OfficeKey"), 0)
                    msOfficeName = u.OverrideNull(row("OfficeName"))
                End If
            Else
                ' Without a project the office is unlocked and its name cleared. The office key is
                ' kept as posted.
                mbLockOffice = False
                msOfficeName = ""
            End If

        End Sub

        ''' <summary>
        ''' Copies the posted form into the fields. The trailing numeric arguments match those
        ''' GetData uses for the same columns: 3 for quantity, 4 for unit cost, rate and markup, and
        ''' 2 for amounts.
        ''' </summary>
        Private Sub ReadForm()

            'Determine which command button was pressed
            GetButton("Save")

            'Get form transaction info
            mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False)
            ' On a postback nothing earlier in Page_Load sets mbLockOffice, so this reads the
            ' office from the form. That includes the OfficeKey and OfficeName fields Page_Load
            ' writes when the office is locked.
            If mbLockOffice Then
            Else
                mlOfficeKey = u.OverrideBlank(Request.Form("OfficeKey"), 0)
                msOfficeName = u.OverrideBlank(Request.Form("OfficeName"), "")
            End If
            mlDepartmentKey = u.OverrideBlank(Request.Form("DepartmentKey"), 0)
            msProjectNumber = u.OverrideBlank(Request.Form("ProjectNumber"))
            msTaskID = u.OverrideBlank(Request.Form("TaskID"))
            msShortDescription = u.OverrideBlank(Request.Form("ShortDescription"), "")
            msItemID = u.OverrideBlank(Request.Form("ItemID"))
            mdQuantity = u.OverrideBlank(Request.Form("Quantity"), 0.0, "The Quantity is not a valid number", 3)
            mcUnitCost = u.OverrideBlank(Request.Form("UnitCost"), 0.0, "The Unit Cost is not a valid number", 4)
            msUnitDescription = u.OverrideBlank(Request.Form("UnitDescription"), "")
            mcTotalCost = u.OverrideBlank(Request.Form("TotalCost"), 0.0, "The Net Cost is not a valid number", 2)
            mdUnitRate = u.OverrideBlank(Request.Form("UnitRate"), 0.0, "The Unit Rate is not a valid number", 4)
            ' Billable and the other flags use an empty message, unlike the amount fields above,
            ' which pass a text naming the field.
            miBillable = u.OverrideBlank(Request.Form("Billable"), 0, "")
            mdMarkup = u.OverrideBlank(Request.Form("Markup"), 0.0, "The Markup is not a valid number", 4)
            mcBillableCost = u.OverrideBlank(Request.Form("BillableCost"), 0.0, "The Gross Amount is not a valid number", 2)
            msExpenseAccountNumber = u.OverrideBlank(Request.Form("ExpenseAccountNumber"))
            msClassID = u.OverrideBlank(Request.Form("ClassID"))
            msClientID = u.OverrideBlank(Request.Form("ClientID"))
            mlPurchaseOrderDetailKey = u.OverrideBlank(Request.Form("PurchaseOrderDetailKey"), 0, "")
            mlPurchaseOrderKey = u.OverrideBlank(Request.Form("PurchaseOrderKey"), 0, "")
            miMarkupMode = u.OverrideBlank(Request.Form("MarkupMode"), 0, "")
            miTaxable = u.OverrideBlank(Request.Form("Taxable"), 0, "")
            miTaxable2 = u.OverrideBlank(Request.Form("Taxable2"), 0, "")
            miLastVoucher = u.OverrideBlank(Request.Form("LastVoucher"), 0, "")
            ' The fallback -2 matches the "not yet saved" value ClearForm uses.
            mlInvoiceLineKey = u.OverrideBlank(Request.Form("InvoiceLineKey"), -2, "")
            miPOKind = u.OverrideBlank(Request.Form("POKind"), 0, "")
            msLinkID = u.OverrideBlank(Request.Form("LinkID"))
            ' A tax amount is read only when its taxable flag is 1; otherwise it is forced to 0.
            ' The message uses the tax names that GetInvoiceInfo loaded earlier.
            If miTaxable = 1 Then
                mcSalesTax1Amount = u.OverrideBlank(Request.Form("SalesTax1Amount"), 0.0, msSalesTax1Name & " is not a valid number", 2)
            Else
                mcSalesTax1Amount = 0
            End If
            If miTaxable2 = 1 Then
                mcSalesTax2Amount = u.OverrideBlank(Request.Form("SalesTax2Amount"), 0.0, msSalesTax2Name & " is not a valid number", 2)
            Else
                mcSalesTax2Amount = 0
            End If
            ' The pipe-separated key list drives both ReadOtherSalesTaxes and SaveAllSalesTaxes.
            msSalesTaxKeys = u.OverrideBlank(Request.Form("SalesTaxKeys"), "")
            mlTargetGLCompanyKey = u.OverrideBlank(Request.Form("TargetGLCompanyKey"), 0)

        End Sub

        ''' <summary>
        ''' Resolves the typed IDs (project, task, class, client, account, item) into keys and
        ''' records a message for each failure. All checks run before the count is read, so the user
        ''' sees every problem in one pass. It returns True when the error count is 0.
        ''' </summary>
        Private Function ValidateForm() As Boolean

            ' Sets mlProjectKey before the task check, which needs the project key.
            ProjectValidations()

            'Validate required form values

            If msProjectNumber.Length > 0 Then 'send a message if the user doesnt enter a task id
                ' Without a task ID the task key is 0. This is an error only when the RequireTasks
                ' setting is on.
                If msTaskID.Length = 0 Then
                    mlTaskKey = 0
                    If s.RequireTasks Then u.ErrorAdd("A Task ID is required with a Project Number")
                Else
                    ' A positive result is the task key. Zero or less is a status code mapped to a
                    ' message below, after which the key is reset to 0 so an invalid task is never
                    ' saved.
                    mlTaskKey = f.ValidTaskIDPercentComplete("tVoucherDetail", mlVoucherDetailKey, "", mlProjectKey, msTaskID, s.UserKey, -1)
                    If mlTaskKey <= 0 Then
                        Select Case mlTaskKey
                            Case GALTEVIO.Framework.ValidTaskPercentCompleteStatus.TaskInvalid
                                u.ErrorAdd("The Task ID is invalid")
                            Case GALTEVIO.Framework.ValidTaskPercentCompleteStatus.TaskIsCompleteNotRights
                                u.ErrorAdd("The task is 100% complete and you do not have the rights to charge completed tasks.")
                            Case GALTEVIO.Framework.ValidTaskPercentCompleteStatus.PriorTaskIsCompleteNotRights
                                u.ErrorAdd("The previous task is 100% complete and you do not have the rights to modify completed tasks.")
                            Case Else
                                u.ErrorAdd("The Task ID is invalid")
                        End Select
                        mlTaskKey = 0
                    End If
                End If
            End If

            If s.RequireOffices Then
                If mlOfficeKey = 0 Then
                    u.ErrorAdd("An Office is required")
                End If
            End If

            If s.RequireDepartments Then
                If mlDepartmentKey = 0 Then
                    u.ErrorAdd("A Department is required")
                End If
            End If

            ' The class is validated only when entered. An empty class is an error only under
            ' RequireClasses.
            If msClassID.Length > 0 Then
                mlClassKey = f.ValidClassID(mlCompanyKey, msClassID)
                If mlClassKey = 0 Then
                    u.ErrorAdd("The Class ID is invalid")
                End If
            Else
                If s.RequireClasses Then
                    u.ErrorAdd("A Class is required")
                End If
            End If

            ' ClientLocked returns False, so a typed client ID is always validated here. An empty
            ' client ID keeps whatever client key GetClient found earlier.
            If ClientLocked() = False Then
                If msClientID.Length > 0 Then
                    'Validate Client ID
                    mlClientKey = f.ValidClient(mlCompanyKey, msClientID)
                    If mlClientKey = 0 Then
                        u.ErrorAdd("The " & s.LangS("Client") & " ID is invalid")
                    End If
                End If
            End If

            ' The expense account follows the same pattern: empty is allowed unless
            ' RequireGLAccounts is set, and a typed value must resolve to a key.
            If msExpenseAccountNumber.Length = 0 Then
                If s.RequireGLAccounts Then
                    u.ErrorAdd("An Expense Account number is required")
                End If
            Else
                mlExpenseAccountKey = f.ValidGLAccount(mlCompanyKey, msExpenseAccountNumber)
                If mlExpenseAccountKey = 0 Then
                    u.ErrorAdd("The expense account number is invalid")
                End If
            End If

            'Validate Item ID
            If msItemID.Length = 0 Then
                If s.RequireItems Then
                    u.ErrorAdd("An Item ID is required")
                End If
            Else
                ' The item key resolved here is what Insert and Update send as @ItemKey.
                mlItemKey = f.ValidItemID(mlCompanyKey, msItemID)
                If mlItemKey = 0 Then
                    u.ErrorAdd("The item ID is invalid")
                End If
            End If

            If u.ErrorCount > 0 Then
                Return False
            Else
                Return True
            End If


        End Function

        ''' <summary>
        ''' Leaves without saving by redirecting to the listing link, which carries only VoucherKey
        ''' and so reopens the page on a new line.
        ''' </summary>
        Private Sub Cancel()
            Response.Redirect(msListingPage)
        End Sub
#End Region

#Region " UI Section "
        ''' <summary>
        ''' Loads one stored line through sptVoucherDetailGet. If no row comes back, the form falls
        ''' back to a cleared new line.
        ''' </summary>
        Private Sub GetData()

            d.RemoveParameters()
            d.AddParameter("@VoucherDetailKey", SqlDbType.Int, 16, mlVoucherDetailKey)
            row = d.ExecuteDataRow("sptVoucherDetailGet")

            If d.Populated Then

                msProjectNumber = u.OverrideNull(row("ProjectNumber"))
                mlProjectKey = u.OverrideNull(row("ProjectKey"), 0)
                msTaskID = u.OverrideNull(row("TaskID"))
                msShortDescription = u.OverrideNull(row("ShortDescription"), "")
                msItemID = u.OverrideNull(row("ItemID"))
                mdQuantity = u.OverrideNull(row("Quantity"), 0.0, 3)
                mcUnitCost = u.OverrideNull(row("UnitCost"), 0.0, 4)
                msUnitDescription = u.OverrideNull(row("UnitDescription"), "")
                mcTotalCost = u.OverrideNull(row("TotalCost"), 0.0, 2)
                mdUnitRate = u.OverrideNull(row("UnitRate"), 0.0, 4)
                miBillable = u.OverrideNull(row("Billable"), 0)
                mdMarkup = u.OverrideNull(row("Markup"), 0.0, 4)
                mcBillableCost = u.OverrideNull(row("BillableCost"), 0.0, 2)
                msExpenseAccountNumber = u.OverrideNull(row("ExpenseAccountNumber"))
                msClassID = u.OverrideNull(row("ClassID"))
                msClientID = u.OverrideNull(row("ClientID"))
                miMarkupMode = u.OverrideNull(row("GetMarkupFrom"), 0)
                mlPurchaseOrderKey = u.OverrideNull(row("PurchaseOrderKey"), 0)
                mlPurchaseOrderDetailKey = u.OverrideNull(row("PurchaseOrderDetailKey"), 0)
                msPurchaseOrderNumber = u.OverrideNull(row("PurchaseOrderNumber"))
                mlPOLineNumber = u.OverrideNull(row("POLineNumber"), 0)
                miPOKind = u.OverrideNull(row("POKind"), 0)
                msPOShortDescription = u.OverrideNull(row("POShortDescription"))
                mcAmountBilled = u.OverrideNull(row("POAmountBilled"), 0.0, 2)
                mcPOBillableCost = u.OverrideNull(row("POBillableCost"), 0.0, 2)
                mcPOTotalCost = u.OverrideNull(row("POTotalCost"), 0.0, 2)
                mcPOOtherAppliedCost = u.OverrideNull(row("POOtherAppliedCost"), 0.0, 2)
                mcPOOtherAppliedBillableCost = u.OverrideNull(row("POOtherAppliedBillableCost"), 0.0, 2)
                miTaxable = u.OverrideNull(row("Taxable"), 0)
                miTaxable2 = u.OverrideNull(row("Taxable2"), 0)
                miLastVoucher = u.OverrideNull(row("LastVoucher"), 0)
                ' A null invoice line key becomes -1, which is the value that makes "Mark Billed"
                ' available in Page_Load.
                mlInvoiceLineKey = u.OverrideNull(row("InvoiceLineKey"), -1)
                miIsWriteOff = u.OverrideNull(row("WriteOff"), 0)
                mlOfficeKey = u.OverrideNull(row("OfficeKey"), 0)
                msOfficeName = u.OverrideNull(row("OfficeName"), "")
                mlDepartmentKey = u.OverrideNull(row("DepartmentKey"), 0)
                msDepartmentName = u.OverrideNull(row("DepartmentName"), "")
                msLinkID = u.OverrideNull(row("LinkID"))
                mcSalesTax1Amount = u.OverrideNull(row("SalesTax1Amount"), 0.0, 2)
                mcSalesTax2Amount = u.OverrideNull(row("SalesTax2Amount"), 0.0, 2)
                ' Runs after the tax amounts are loaded and before the last field. Called without
                ' the popup flag, it rebuilds msSalesTaxKeys from the taxes saved on the line.
                GetOtherSalesTaxes()
                mlTargetGLCompanyKey = u.OverrideNull(row("TargetGLCompanyKey"), 0)
            Else
                ClearForm()
            End If


        End Sub

        ''' <summary>
        ''' Validates, takes a snapshot of the stored values for change logging, writes the line,
        ''' then saves taxes, logs the differences and reloads.
        ''' </summary>
        Private Sub Update()

            If ValidateForm() = True Then

                'Get the value of the fields so the changes can be logged
                Dim ht As New Hashtable
                ' The stored row is read before the update so LogChanges can compare old values
                ' with the posted ones. If no row is found, the hashtable stays empty.
                d.RemoveParameters()
                d.AddParameter("@VoucherDetailKey", SqlDbType.Int, 16, mlVoucherDetailKey)
                row = d.ExecuteDataRow("sptVoucherDetailGet")
                If d.Populated Then
                    ht.Add("Quantity", u.OverrideNull(row("Quantity"), 0.0, 3))
                    ht.Add("UnitCost", u.OverrideNull(row("UnitCost"), 0.0, 4))
                    ht.Add("TotalCost", u.OverrideNull(row("TotalCost"), 0.0, 2))
                    ht.Add("UnitRate", u.OverrideNull(row("UnitRate"), 0.0, 4))
                    ht.Add("Billable", u.OverrideNull(row("Billable"), 0))
                    ht.Add("Markup", u.OverrideNull(row("Markup"), 0.0, 4))
                    ht.Add("BillableCost", u.OverrideNull(row("BillableCost"), 0.0, 4))
                    ht.Add("PurchaseOrderNumber", u.OverrideNull(row("PurchaseOrderNumber"), ""))
                    ht.Add("POLineNumber", u.OverrideNull(row("POLineNumber"), ""))
                    ht.Add("LinkID", u.OverrideNull(row("LinkID"), ""))
                End If

                ' Unlike Insert, this call passes the detail key and @TargetGLCompanyKey.
                d.RemoveParameters()
                d.AddParameter("@VoucherDetailKey", SqlDbType.Int, 16, u.DBValue(mlVoucherDetailKey))
                d.AddParameter("@VoucherKey", SqlDbType.Int, 16, u.DBValue(mlVoucherKey))
                d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderDetailKey, 0))
                d.AddParameter("@ClientKey", SqlDbType.Int, 16, u.DBValue(mlClientKey, 0))
                d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(mlProjectKey, 0))
                d.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(mlTaskKey, 0))
                d.AddParameter("@ItemKey", SqlDbType.Int, 16, u.DBValue(mlItemKey, 0))
                d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(mlClassKey, 0))
                d.AddParameter("@ShortDescription", SqlDbType.VarChar, 2000, u.DBValue(msShortDescription))
                d.AddParameter("@Quantity", SqlDbType.Decimal, 16, u.DBValue(mdQuantity))
                d.AddParameter("@UnitCost", SqlDbType.Money, 16, u.DBValue(mcUnitCost))
                d.AddParameter("@UnitDescription", SqlDbType.VarChar, 30, u.DBValue(msUnitDescription))
                d.AddParameter("@TotalCost", SqlDbType.Money, 16, u.DBValue(mcTotalCost))
                d.AddParameter("@UnitRate", SqlDbType.Money, 16, u.DBValue(mdUnitRate))
                d.AddParameter("@Billable", SqlDbType.TinyInt, 16, u.DBValue(miBillable))
                d.AddParameter("@Markup", SqlDbType.Decimal, 16, u.DBValue(mdMarkup))
                d.AddParameter("@BillableCost", SqlDbType.Money, 16, u.DBValue(mcBillableCost))
                d.AddParameter("@ExpenseAccountKey", SqlDbType.Int, 16, u.DBValue(mlExpenseAccountKey, 0))
                d.AddParameter("@Taxable", SqlDbType.TinyInt, 16, u.DBValue(miTaxable))
                d.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, u.DBValue(miTaxable2))
                d.AddParameter("@LastVoucher", SqlDbType.TinyInt, 16, u.DBValue(miLastVoucher))
                d.AddParameter("@OfficeKey", u.DBValue(mlOfficeKey, 0))
                d.AddParameter("@DepartmentKey", u.DBValue(mlDepartmentKey, 0))
                d.AddParameter("@TargetGLCompanyKey", u.DBValue(mlTargetGLCompanyKey, 0))

                d.ExecNonQuery("sptVoucherDetailUpdate")

                ' -1 and -2 map to messages. Other negative codes add none, and the taxes, change
                ' log and reload are skipped for every negative result.
                If d.ReturnValue < 0 Then

                    If d.ReturnValue = -1 Then
                        u.ErrorAdd("This value could not be updated")
                    ElseIf d.ReturnValue = -2 Then
                        u.ErrorAdd("The Project Status on the selected project does not allow Expenses to be added")
                    End If

                Else

                    ' Taxes are saved only after the line update succeeds, so they always belong
                    ' to an existing line key.
                    SaveAllSalesTaxes()

                    ' Logging runs before GetData, because GetData overwrites the fields that
                    ' LogChanges compares.
                    LogChanges(ht)

                    'Set form status
                    mbAddMode = False
                    ctlFormButtons.Updated()

                    'Reload in case of nav button
                    GetData()

                End If

            End If

        End Sub

        ''' <summary>
        ''' Validates and inserts a new line. On success it stores the new identity as
        ''' mlVoucherDetailKey, saves the line's taxes and reloads it. On a negative return it stays
        ''' in add mode.
        ''' </summary>
        Private Sub Insert()

            If ValidateForm() = True Then

                d.RemoveParameters()
                d.AddParameter("@VoucherKey", SqlDbType.Int, 16, u.DBValue(mlVoucherKey))
                d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderDetailKey, 0))
                d.AddParameter("@ClientKey", SqlDbType.Int, 16, u.DBValue(mlClientKey, 0))
                d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(mlProjectKey, 0))
                d.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(mlTaskKey, 0))
                d.AddParameter("@ItemKey", SqlDbType.Int, 16, u.DBValue(mlItemKey, 0))
                d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(mlClassKey, 0))
                d.AddParameter("@ShortDescription", SqlDbType.VarChar, 2000, u.DBValue(msShortDescription))
                d.AddParameter("@Quantity", SqlDbType.Decimal, 16, u.DBValue(mdQuantity))
                d.AddParameter("@UnitCost", SqlDbType.Money, 16, u.DBValue(mcUnitCost))
                d.AddParameter("@UnitDescription", SqlDbType.VarChar, 30, u.DBValue(msUnitDescription))
                d.AddParameter("@TotalCost", SqlDbType.Money, 16, u.DBValue(mcTotalCost))
                d.AddParameter("@UnitRate", SqlDbType.Money, 16, u.DBValue(mdUnitRate))
                d.AddParameter("@Billable", SqlDbType.TinyInt, 16, u.DBValue(miBillable))
                d.AddParameter("@Markup", SqlDbType.Decimal, 16, u.DBValue(mdMarkup))
                d.AddParameter("@BillableCost", SqlDbType.Money, 16, u.DBValue(mcBillableCost))
                d.AddParameter("@ExpenseAccountKey", SqlDbType.Int, 16, u.DBValue(mlExpenseAccountKey, 0))
                d.AddParameter("@Taxable", SqlDbType.TinyInt, 16, u.DBValue(miTaxable))
                d.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, u.DBValue(miTaxable2))
                d.AddParameter("@LastVoucher", SqlDbType.TinyInt, 16, u.DBValue(miLastVoucher))
                d.AddParameter("@OfficeKey", u.DBValue(mlOfficeKey, 0))
                d.AddParameter("@DepartmentKey", u.DBValue(mlDepartmentKey, 0))
                ' Registers the output that receives the new line's key, read after the call by
                ' GetIdentity.
                d.AddIdentity("@oIdentity")
                d.ExecNonQuery("sptVoucherDetailInsert")

                If d.ErrorCount = 0 Then
                    If d.ReturnValue < 0 Then
                        If d.ReturnValue = -1 Then u.ErrorAdd("This value could not be added")
                        If d.ReturnValue = -2 Then u.ErrorAdd("The Project Status on the selected project does not allow Expenses to be added")
                        mbAddMode = True
                    Else
                        ' The key must be set before SaveAllSalesTaxes, which writes and deletes
                        ' tax rows by mlVoucherDetailKey.
                        mlVoucherDetailKey = d.GetIdentity("@oIdentity")

                        SaveAllSalesTaxes()

                        'Set form status
                        mbAddMode = False
                        ctlFormButtons.Added()

                        'Reload in case of nav button
                        GetData()
                    End If

                End If

            End If

        End Sub

        ''' <summary>
        ''' Deletes the current line unless the percent-complete check on its task forbids it. After
        ''' a successful delete it redirects to the listing link, so the code after the redirect in
        ''' Page_Load does not run for this request.
        ''' </summary>
        Private Sub Delete()

            Dim lCode As Integer
            ' -1 means the task is complete and the user lacks the right to change it.
            lCode = f.ValidTaskPercentCompleteDelete("tVoucherDetail", mlVoucherDetailKey, "", s.UserKey)
            If lCode = -1 Then
                u.ErrorAdd("The task is 100% complete and you do not have the rights to charge completed tasks.")
            End If
            ' The delete is skipped if any error has been recorded in the request, not only the
            ' one added just above.
            If u.ErrorCount <> 0 Then
                Exit Sub
            End If

            d.RemoveParameters()
            d.AddParameter("@VoucherDetailKey", SqlDbType.Int, 16, mlVoucherDetailKey)
            d.ExecNonQuery("sptVoucherDetailDelete")
            If d.ErrorCount = 0 Then

                If d.ReturnValue < 0 Then

                    'Handle errors
                    If d.ReturnValue = -1 Then
                        u.ErrorAdd("This value could not be deleted")
                    End If
                    ' On a failed delete the page stays in edit mode on the same line.
                    mbAddMode = False

                Else

                    Response.Redirect(msListingPage)

                End If

            End If

        End Sub

        ''' <summary>
        ''' Binds every line of the invoice to the grid, marking the row whose VoucherDetailKey
        ''' equals the current line. The detail table is hidden when the list returns nothing.
        ''' </summary>
        Private Sub GetList()

            'Get list
            d.RemoveParameters()
            d.AddParameter("@VoucherKey", SqlDbType.Int, mlVoucherKey)
            PageList.DataSource = d.ExecuteDataView("sptVoucherDetailGetList")
            PageList.s = s
            PageList.Theme = mlTheme
            PageList.SelectedField = "VoucherDetailKey"
            PageList.SelectedValue = mlVoucherDetailKey
            tblDetail.Visible = d.Populated

            PageList.DataBind()

        End Sub


#End Region

#Region " Calculations "
        ''' <summary>
        ''' Fills the markup, unit rate, total and billable cost from the project's purchase markup
        ''' for the task and item. The header project takes precedence over the line's. Nothing
        ''' changes unless a project key is found.
        ''' </summary>
        Private Sub GetMarkup()

            If mlHeaderProjectKey > 0 Then
                mlProjectKey = mlHeaderProjectKey
            Else
                ProjectValidations()
            End If
            ' Total cost is quantity times unit cost, for example 5 × 10 = 50.
            If mlProjectKey > 0 Then
                mdMarkup = f.GetPurchaseMarkup(mlCompanyKey, mlProjectKey, msTaskID, msItemID)
                mcTotalCost = mcUnitCost * mdQuantity


                ' When the item uses unit rates and the markup mode is ItemToExpenseRate, the
                ' lookup result is treated as the unit rate and markup is derived from it. For
                ' example, rate 12 on cost 10 gives (12 − 10) / 10 × 100 = 20.
                If miUseUnitRate = 1 And miMarkupMode = MarkupMode.ItemToExpenseRate Then
                    mdUnitRate = f.GetPurchaseMarkup(mlCompanyKey, mlProjectKey, msTaskID, msItemID)
                    If mdUnitRate <> 0 Then
                        mdMarkup = ((mdUnitRate - mcUnitCost) / mcUnitCost) * 100
                    End If
                Else
                    ' Otherwise the result is a percent, and the rate is derived from it: 20 on
                    ' cost 10 gives 10 × 1.2 = 12. A 0 markup leaves the previous unit rate
                    ' untouched.
                    mdMarkup = f.GetPurchaseMarkup(mlCompanyKey, mlProjectKey, msTaskID, msItemID)
                    If mdMarkup <> 0 Then
                        mdUnitRate = mcUnitCost * (1 + (mdMarkup / 100))
                    End If
                End If
                ' The mode is taken from f.MarkupMode after the lookup calls, so the mode test
                ' above used the value from before this call.
                miMarkupMode = f.MarkupMode
                ' For example, quantity 5 at rate 12 gives a billable cost of 60. GetItemRate
                ' below may replace this.
                mcBillableCost = mdQuantity * mdUnitRate
                ' miUseUnitRate is set only by GetItemDefaults. On other paths it is still 0 here,
                ' so the item rate is not consulted.
                If miUseUnitRate = 1 Then
                    If miMarkupMode <> MarkupMode.ItemToExpenseRate Then
                        GetItemRate()
                    End If
                End If

                ' NonBillable = 1 on the project marks the line as not billable.
                Dim ProjectRow As DataRow = f.GetProjectRow(mlProjectKey)

                If ProjectRow("NonBillable") = 1 Then
                    mbIsBillable = False
                Else
                    mbIsBillable = True
                End If
            End If

        End Sub

        ''' <summary>
        ''' Picks the default expense account. When the session setting
        ''' GL_DefaultExpenseAccountFromItem is 1, the item's account is used; otherwise the vendor
        ''' default. If the default comes back blank, the account the line already had is kept.
        ''' </summary>
        Private Sub GetExpenseAccount()

            ' sOrigAccount is the expense account before GetExpenseAccount is run
            Dim sOrigAccount As String = msExpenseAccountNumber

            ' The project number is re-read from the form, so this works before ReadForm's value
            ' is validated. A project that fails validation leaves mlProjectKey as 0 or -1.
            msProjectNumber = u.OverrideBlank(Request.Form("ProjectNumber"))
            If msProjectNumber.Length > 0 Then
                mlProjectKey = f.ValidProjectGLCompany(mlCompanyKey, msProjectNumber, s.UserKey, ProjectActiveStatus.All, mlHeaderGLCompanyKey, -1, 1)
            End If

            If mlProjectKey > 0 Then

                Dim ProjectRow As DataRow = f.GetProjectRow(mlProjectKey)
                ' get the default defined in GL Preferences > 'When Entering Invoice Take Default From Item Expense Account and > Cost of Goods Sold Account
                '  instead of the project expense account
                If s.Session("GL_DefaultExpenseAccountFromItem", 0) = 1 Then
                    ' The trailing 0 argument is passed to f.ValidItemID for the item lookup used
                    ' in choosing the account.
                    Dim lItemKey As Long = f.ValidItemID(s.CompanyKey, msItemID, , 0)
                    msExpenseAccountNumber = u.OverrideBlank(f.DefaultAccountNumber(mlCompanyKey, DefaultAccountType.ExpenseAccount, mlVendorKey, lItemKey), sOrigAccount)
                Else ' get the default defined in GL Preferences > 'When Entering Invoice Take Default Account From Expense In'
                    msExpenseAccountNumber = u.OverrideBlank(f.DefaultAccountNumber(mlCompanyKey, DefaultAccountType.ExpenseAccount, mlVendorKey), sOrigAccount)
                End If

            Else
                'no project key entered
                If s.Session("GL_DefaultExpenseAccountFromItem", 0) = 1 Then
                    Dim lItemKey As Long = f.ValidItemID(s.CompanyKey, msItemID, , 0)
                    msExpenseAccountNumber = u.OverrideBlank(f.DefaultAccountNumber(mlCompanyKey, DefaultAccountType.ExpenseAccount, mlVendorKey, lItemKey), sOrigAccount)
                Else ' get the default defined in GL Preferences > 'When Entering Invoice Take Default Account From Expense In'
                    msExpenseAccountNumber = u.OverrideBlank(f.DefaultAccountNumber(mlCompanyKey, DefaultAccountType.ExpenseAccount, mlVendorKey), sOrigAccount)
                End If

            End If

        End Sub

        ''' <summary>
        ''' Item-only variant: applies the item's default expense account when
        ''' GL_DefaultExpenseAccountFromItem is 1, keeping the previous account if that default is
        ''' blank, and does nothing otherwise.
        ''' </summary>
        Private Sub GetExpenseAccountForItem()

            ' sOrigAccount is the expense account before GetExpenseAccount is run
            Dim sOrigAccount As String = msExpenseAccountNumber

            ' get the default defined in GL Preferences > 'When Entering Invoice Take Default From Item Expense Account and > Cost of Goods Sold Account
            '  instead of the project expense account
            If s.Session("GL_DefaultExpenseAccountFromItem", 0) = 1 Then
                Dim lItemKey As Long = f.ValidItemID(s.CompanyKey, msItemID, , 0)
                msExpenseAccountNumber = u.OverrideBlank(f.DefaultAccountNumber(mlCompanyKey, DefaultAccountType.ExpenseAccount, mlVendorKey, lItemKey), sOrigAccount)
            End If

        End Sub
        ''' <summary>
        ''' Applies the item's own unit cost and unit rate, then recomputes markup and totals. For
        ''' example, cost 8, rate 10, quantity 3 gives markup 25, total 24 and billable 30.
        ''' </summary>
        Private Sub GetItemRate()
            msItemID = u.OverrideBlank(Request.Form("ItemID"))
            If msItemID.Length > 0 Then
                row = f.GetItem(s.CompanyKey, msItemID)
                If IsNothing(row) Then
                    u.ErrorAdd("The Item ID specified is invalid")
                    mcUnitCost = 0
                    mcTotalCost = 0
                    mcBillableCost = 0
                Else
                    ' Item values of 0 do not overwrite the line's cost or rate, so a manually
                    ' entered value survives.
                    If u.OverrideNull(row("UnitCost"), 0.0, 2) <> 0 Then mcUnitCost = u.OverrideNull(row("UnitCost"), 0.0, 2)
                    If u.OverrideNull(row("UnitRate"), 0.0, 2) <> 0 Then mdUnitRate = u.OverrideNull(row("UnitRate"), 0.0, 2)
                    mcTotalCost = mcUnitCost * mdQuantity
                    ' This interim billable cost is always replaced by the quantity branch further
                    ' down.
                    mcBillableCost = (mcUnitCost * mdQuantity) * (mdMarkup / 100)

                    ' Markup is derived only when both values are non-zero, which avoids dividing
                    ' by a zero cost.
                    If mdUnitRate <> 0 And mcUnitCost <> 0 Then
                        mdMarkup = ((mdUnitRate - mcUnitCost) / mcUnitCost) * 100
                    End If
                    ' Quantity 0 makes the totals equal a single unit, for example total 8 and
                    ' billable 10 for cost 8 and rate 10.
                    If mdQuantity = 0 Then
                        mcTotalCost = mcUnitCost
                        mcBillableCost = mdUnitRate
                    Else
                        mcTotalCost = mcUnitCost * mdQuantity
                        mcBillableCost = mdUnitRate * mdQuantity
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Applies an item's defaults when the item changes: department, description, unit, taxable
        ''' flags and unit cost, then the unit rate and total cost. An unknown item records an error
        ''' and zeroes the costs.
        ''' </summary>
        Private Sub GetItemDefaults()

            'Handle Item change
            msItemID = u.OverrideBlank(Request.Form("ItemID"))

            If msItemID.Length > 0 Then
                ItemRow = f.GetItem(s.CompanyKey, msItemID)

                If IsNothing(ItemRow) Then
                    u.ErrorAdd("The Item ID specified is invalid")
                    mcUnitCost = 0
                    mcTotalCost = 0
                    mcBillableCost = 0
                Else
                    ' The department, description and taxable flags always come from the item,
                    ' replacing what the user entered.
                    mlDepartmentKey = u.OverrideNull(ItemRow("DepartmentKey"), 0)
                    msShortDescription = u.OverrideNull(ItemRow("ItemName"))

                    msUnitDescription = u.OverrideNull(ItemRow("UnitDescription"), "Each")

                    'Handle Taxable
                    miTaxable = u.OverrideNull(ItemRow("Taxable"), 0)
                    miTaxable2 = u.OverrideNull(ItemRow("Taxable2"), 0)

                    ' Read before GetMarkup runs in the GetMarkupI branch, so the item's unit-rate
                    ' setting applies to that calculation.
                    miUseUnitRate = u.OverrideNull(ItemRow("UseUnitRate"), 0)
                    If u.OverrideNull(ItemRow("UnitCost"), 0.0, 2) <> 0 Then mcUnitCost = u.OverrideNull(ItemRow("UnitCost"), 0.0, 4)

                    ' Items using unit rates take their rate from the item record unless the
                    ' markup mode already derives the rate from the expense rate. Other items
                    ' apply the current markup to the cost, for example 10 × (1 + 15 / 100) =
                    ' 11.5.
                    If miUseUnitRate = 1 Then
                        If miMarkupMode <> MarkupMode.ItemToExpenseRate Then
                            GetItemRate()
                        End If
                    Else
                        mdUnitRate = mcUnitCost * (1 + (mdMarkup / 100))
                    End If

                    ' As in GetItemRate, a quantity of 0 makes the total equal one unit's cost.
                    If mdQuantity = 0 Then
                        mcTotalCost = mcUnitCost
                    Else
                        mcTotalCost = mcUnitCost * mdQuantity
                    End If
                End If
            End If

        End Sub


#End Region

#Region "Client"

        ''' <summary>
        ''' Always returns False.
        ''' </summary>
        Protected Function ProjectLocked() As Boolean

            Return False

        End Function

        ''' <summary>
        ''' Always returns False. Page_Load therefore never writes the client fields through its
        ''' locked-client branch, and ValidateForm always validates a typed client ID.
        ''' </summary>
        Protected Function ClientLocked() As Boolean

            Return False

        End Function

#End Region

#Region " Navigation "
        ''' <summary>
        ''' Resolves the item key and loads its department name and key. When the item ID is empty,
        ''' the lookup uses whatever mlItemKey already holds.
        ''' </summary>
        Private Sub GetItemDept()

            'Handle Item change
            If msItemID.Length > 0 Then
                mlItemKey = f.ValidItemID(mlCompanyKey, msItemID)
                If mlItemKey = 0 Then
                    u.ErrorAdd("The item ID is invalid")
                End If
            End If
            Dim ItemRow As DataRow = f.GetItemDepartmentRow(mlItemKey)
            If ItemRow Is Nothing = False Then
                mlDepartmentKey = u.OverrideNull(ItemRow("DepartmentKey"), 0)
                msDepartmentName = u.OverrideNull(ItemRow("DepartmentName"), "")
            End If


        End Sub

        ''' <summary>
        ''' Recalculates project totals for expense entries. It is skipped when the line has no
        ''' project.
        ''' </summary>
        Private Sub ProjectRollup()
            If mlProjectKey = 0 Then
                Return
            End If

            f.ProjectRollup(Nothing, mlProjectKey, ProjectRollupTranType.ExpenseEntry)
        End Sub

        ''' <summary>
        ''' Builds the link to the purchase order line by PO kind: 0 opens po_detail, 1 opens
        ''' io_detail and 2 opens bc_detail in the media folder, each with both PO keys.
        ''' </summary>
        Protected Function GetLinkToPODetail() As String
            Dim sLink As String
            Select Case miPOKind
                Case 0
                    sLink = u.BuildLink("po_detail.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey & "&PurchaseOrderDetailKey=" & mlPurchaseOrderDetailKey)
                Case 1
                    sLink = u.BuildLink("../media/io_detail.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey & "&PurchaseOrderDetailKey=" & mlPurchaseOrderDetailKey)
                Case 2
                    sLink = u.BuildLink("../media/bc_detail.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey & "&PurchaseOrderDetailKey=" & mlPurchaseOrderDetailKey)
            End Select

            Return sLink

        End Function
#End Region

#Region "Invoice "


        ''' <summary>
        ''' Loads the invoice header into the header fields: status flags, vendor, header project
        ''' and class, GL company, posting date and the two sales tax definitions. If no header
        ''' exists it redirects to voucher.aspx, which ends the request.
        ''' </summary>
        Private Sub GetInvoiceInfo()

            d.RemoveParameters()
            d.AddParameter("@VoucherKey", SqlDbType.Int, 16, mlVoucherKey)
            row = d.ExecuteDataRow("sptVoucherGet")

            If d.Populated Then
                mlVoucherKey = u.OverrideNull(row("VoucherKey"), 0)
                msInvoiceNumber = u.OverrideNull(row("InvoiceNumber"), "")
                msVendorID = u.OverrideNull(row("VendorID"))
                mlRecurringParentKey = u.OverrideNull(row("RecurringParentKey"), 0)
                msHeaderClassID = u.OverrideNull(row("ClassID"))
                mlHeaderClassKey = u.OverrideNull(row("ClassKey"), 0)
                msHeaderProjectNumber = u.OverrideNull(row("ProjectNumber"))
                msHeaderProjectName = u.OverrideNull(row("ProjectName"))
                mlHeaderProjectKey = u.OverrideNull(row("ProjectKey"), 0)
                mcVoucherTotal = u.OverrideNull(row("VoucherTotal"), 0)
                mlApprovedByKey = u.OverrideNull(row("ApprovedByKey"), 0)
                ' A null status is treated as 1, the earliest status Page_Load's action switch
                ' handles.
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
                miMarkupMode = u.OverrideNull(row("GetMarkupFrom"), 0)
                mlHeaderGLCompanyKey = u.OverrideNull(row("GLCompanyKey"), 0)
                mdtePostingDate = u.OverrideNull(row("PostingDate"), Now.ToShortDateString)

                ' With a header project, the office name comes from that project. ProjectRow is
                ' also kept in the shared field.
                If mlHeaderProjectKey > 0 Then
                    ProjectRow = f.GetProjectRow(mlHeaderProjectKey)
                    msOfficeName = u.OverrideNull(ProjectRow("OfficeName"))
                End If
                ' The tax names default to "(Not Selected)" labels so ReadForm's messages always
                ' have a name to show.
                mlSalesTaxKey = u.OverrideNull(row("SalesTaxKey"), 0)
                msSalesTax1Name = u.OverrideNull(row("SalesTax1Name"), "Tax 1 (Not Selected)")
                mdTax1Rate = u.OverrideNull(row("Tax1Rate"), 0.0, 4)
                miPiggyBackTax1 = u.OverrideNull(row("PiggyBackTax1"), 0)
                mlSalesTax2Key = u.OverrideNull(row("SalesTax2Key"), 0)
                msSalesTax2Name = u.OverrideNull(row("SalesTax2Name"), "Tax 2 (Not Selected)")
                mdTax2Rate = u.OverrideNull(row("Tax2Rate"), 0.0, 4)
                miPiggyBackTax2 = u.OverrideNull(row("PiggyBackTax2"), 0)
            Else
                Response.Redirect("voucher.aspx")
            End If

        End Sub

        ''' <summary>
        ''' Reverses a "mark billed" through spProcessWIPUndoMarkBilled for this line as a VOUCHER
        ''' entity with rollup on. A closed project is reported as an error.
        ''' </summary>
        Private Sub MarkUnbilled()

            d.RemoveParameters()
            d.AddParameter("@EntityKey", mlVoucherDetailKey)
            d.AddParameter("@WOType", "VOUCHER")
            d.AddParameter("@Rollup", 1)
            d.ExecNonQuery("spProcessWIPUndoMarkBilled")

            If d.ReturnValue = ProcessWipReturn.ProjectClosed Then u.ErrorAdd("The transaction can not be reopened because the project is closed")

        End Sub

        ''' <summary>
        ''' Marks the line billed outside an invoice: clears the write-off and sets InvoiceLineKey
        ''' to 0. AmountBilled is set to the billable cost read from the posted form, and the billed
        ''' date to the header posting date.
        ''' </summary>
        Private Sub MarkBilled()
            Dim sStmt As String = ""

            u.ValidateDate(mdtePostingDate, "Invalid Posting Date")
            ' InvoiceLineKey 0 is the value that later shows "Mark Unbilled" rather than "Mark
            ' Billed".
            sStmt = "update tVoucherDetail set WriteOff = 0, InvoiceLineKey = 0, "
            sStmt = sStmt & "AmountBilled = " & mcBillableCost
            sStmt = sStmt & ", DateBilled = '" & mdtePostingDate & "'"
            sStmt = sStmt & " where VoucherDetailKey = " & mlVoucherDetailKey
            d.ExecNonQuery(CommandType.Text, sStmt, True)

        End Sub

        ''' <summary>
        ''' Posts the whole invoice to the GL through spGLPostVoucher. Each negative return is
        ''' turned into a message naming the missing account or the closed period.
        ''' </summary>
        Private Sub Post()

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", SqlDbType.Int, mlCompanyKey)
            d.AddParameter("@VoucherKey", SqlDbType.Int, mlVoucherKey)
            d.ExecNonQuery("spGLPostVoucher")

            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case CommandReturn.BadTaxRate2Account
                        AppendError("The sales tax rate (2) is missing a GL account")
                    Case CommandReturn.BadTaxRateAccount
                        AppendError("The sales tax rate is missing a GL account")
                    Case CommandReturn.AccountIsMissing
                        AppendError("Either the header or line items are missing a GL account")
                    Case CommandReturn.PrebilledAccrualAccountIsMissing
                        AppendError("The Prebilled Accrual Account is missing in System Setup/Control Accounts")
                    Case CommandReturn.AccruedCostAcctIsMissing
                        AppendError("The Accrued Cost Account (Expense) is missing in System Setup/Control Accounts")
                    Case CommandReturn.ClosedDate
                        AppendError("You can not post an invoice earlier than " & s.Session("GL_GLClosedDate"))
                    Case Else
                        AppendError("There was a problem posting the invoice")
                End Select
            Else
                ' Set locally on success; Page_Load then reloads the header regardless.
                miPosted = 1
            End If

        End Sub

        ''' <summary>
        ''' Unposts the invoice for the current user. Two negative codes get their own messages;
        ''' other negative codes add none. Success is logged as an event with the invoice and vendor
        ''' IDs.
        ''' </summary>
        Private Sub UnPost()

            d.RemoveParameters()
            d.AddParameter("@VoucherKey", SqlDbType.Int, mlVoucherKey)
            d.AddParameter("@UserKey", s.UserKey)
            d.ExecNonQuery("spGLUnPostVoucher")

            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case CommandReturn.TransactionCleared
                        AppendError("This vendor invoice can not be unposted because a GL transaction has been cleared")
                    ' -3 is reported as the GL closing date blocking the unpost.
                    Case -3
                        AppendError("This vendor invoice can not be unposted prior to the GL closing date of " & s.Session("GL_GLClosedDate"))
                End Select
            Else
                f.LogEvent(s, "Vendor Invoice", mlVoucherKey, "Unposted", 0, "Vendor Invoice " & msInvoiceNumber & " was unposted", msInvoiceNumber, msVendorID)
                ' False converts to 0 in this Int32 field.
                miPosted = False

            End If

        End Sub


        'status = 4
        Private Sub Approve()

            ' Sets the Approved status with today's date and no comments through
            ' sptVoucherUpdateStatus. The return value is not checked.
            d.RemoveParameters()
            d.AddParameter("@VoucherKey", SqlDbType.Int, mlVoucherKey)
            d.AddParameter("@Status", SqlDbType.SmallInt, InvoiceStatus.Approved)
            d.AddParameter("@ApprovedDate", Now.ToShortDateString)
            d.AddParameter("@ApprovalComments", DBNull.Value)
            d.ExecNonQuery("sptVoucherUpdateStatus")

            miStatus = 4

        End Sub


        'status = 1
        Private Sub Unapprove()

            ' Unapproves through sptVoucherUnApprove. Negative codes map to reasons such as
            ' posted, payments applied, billed or WIP-posted. Success is logged and the status
            ' drops to 1.
            d.RemoveParameters()
            d.AddParameter("@VoucherKey", SqlDbType.Int, mlVoucherKey)
            d.ExecNonQuery("sptVoucherUnApprove")

            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case CommandReturn.BadInvoiceStatus
                        AppendError("The Invoice has been posted and can not be unapproved")
                    Case CommandReturn.BadApplicationStatus
                        AppendError("Payments \ Credits have been applied against the invoice and it can not be unapproved")
                    Case CommandReturn.BadInvoiceBILLEDStatus
                        AppendError("The Invoice has been billed and posted to WIP and can not be approved")
                    Case CommandReturn.BadCreditAppliedStatus
                        AppendError("The credit has been applied to other invoices and can not be unapproved")
                    Case CommandReturn.BilledError
                        AppendError("You can not unapprove a vendor invoice that has been billed or Written Off")
                    Case -6
                        AppendError("The Invoice has posted to WIP and can not be approved")
                End Select
            Else
                f.LogEvent(s, "Vendor Invoice", mlVoucherKey, "Unapproved", 0, "Vendor Invoice " & msInvoiceNumber & " was unapproved", msInvoiceNumber, msVendorID)
                miStatus = 1
            End If

        End Sub

        'status = 2
        Private Sub SubmitForApproval()

            ' Moves the invoice to ReadyForApproval with null approval date and comments, then
            ' mirrors status 2 locally.
            d.RemoveParameters()
            d.AddParameter("@VoucherKey", SqlDbType.Int, mlVoucherKey)
            d.AddParameter("@Status", SqlDbType.SmallInt, InvoiceStatus.ReadyForApproval)
            d.AddParameter("@ApprovedDate", System.DBNull.Value)
            d.AddParameter("@ApprovalComments", System.DBNull.Value)
            d.ExecNonQuery("sptVoucherUpdateStatus")
            miStatus = 2

        End Sub

#End Region

        ''' <summary>
        ''' Writes one log event for each tracked field whose posted value differs from the
        ''' pre-update snapshot. Each description starts with the invoice number, PO number, PO line
        ''' and link ID, for example "Quantity changed from 2 to 3".
        ''' </summary>
        Private Sub LogChanges(ByVal ht As Hashtable)

            Dim sDescription As String
            Dim sHead As String
            ' The PO details come from the snapshot, so the header shows the line as it was before
            ' the update.
            sHead = "Vendor Invoice, " & msInvoiceNumber & ", " & ht("PurchaseOrderNumber") & " - Line:" & ht("POLineNumber") & " - " & ht("LinkID") & ": "

            If ht("Quantity") <> mdQuantity Then
                sDescription = sHead & "Quantity changed from " & ht("Quantity") & " to " & mdQuantity & " "
                f.LogEvent(mlCompanyKey, s.UserKey, "Vendor Invoice", mlVoucherDetailKey, "Update to Sync", mlProjectKey, sDescription, "", "")
            End If
            If ht("UnitCost") <> mcUnitCost Then
                sDescription = sHead & "UnitCost changed from " & ht("UnitCost") & " to " & mcUnitCost & " "
                f.LogEvent(mlCompanyKey, s.UserKey, "Vendor Invoice", mlVoucherDetailKey, "Update to Sync", mlProjectKey, sDescription, "", "")
            End If
            If ht("TotalCost") <> mcTotalCost Then
                sDescription = sHead & "TotalCost changed from " & ht("TotalCost") & " to " & mcTotalCost & " "
                f.LogEvent(mlCompanyKey, s.UserKey, "Vendor Invoice", mlVoucherDetailKey, "Update to Sync", mlProjectKey, sDescription, "", "")
            End If
            If ht("UnitRate") <> mdUnitRate Then
                sDescription = sHead & "UnitRate changed from " & ht("UnitRate") & " to " & mdUnitRate & " "
                f.LogEvent(mlCompanyKey, s.UserKey, "Vendor Invoice", mlVoucherDetailKey, "Update to Sync", mlProjectKey, sDescription, "", "")
            End If
            If ht("Billable") <> miBillable Then
                sDescription = sHead & "Billable changed from " & ht("Billable") & " to " & miBillable & " "
                f.LogEvent(mlCompanyKey, s.UserKey, "Vendor Invoice", mlVoucherDetailKey, "Update to Sync", mlProjectKey, sDescription, "", "")
            End If
            If ht("Markup") <> mdMarkup Then
                sDescription = sHead & "Markup changed from " & ht("Markup") & " to " & mdMarkup & " "
                f.LogEvent(mlCompanyKey, s.UserKey, "Vendor Invoice", mlVoucherDetailKey, "Update to Sync", mlProjectKey, sDescription, "", "")
            End If
            If ht("BillableCost") <> mcBillableCost Then
                sDescription = sHead & "BillableCost changed from " & ht("BillableCost") & " to " & mcBillableCost & " "
                f.LogEvent(mlCompanyKey, s.UserKey, "Vendor Invoice", mlVoucherDetailKey, "Update to Sync", mlProjectKey, sDescription, "", "")
            End If

        End Sub


        ''' <summary>
        ''' With the flag 1, the view holds the full tax table filtered to the keys selected on the
        ''' form, for the other-taxes popup. Otherwise it holds only the taxes saved on the line,
        ''' and msSalesTaxKeys is rebuilt from them.
        ''' </summary>
        Public Sub GetOtherSalesTaxes(Optional fromOtherSalesTaxPopup As Integer = 0)

            'If they click on apply taxes and have added or removed taxes they want applied or not applied, then the newly selected items will be read into the
            'selected taxes list and the ones they did not save will be removed

            Dim sTaxKeys As String = ""
            ' The pipe list is converted for the filter's IN list, for example "5|9" becomes
            ' "5,9".
            sTaxKeys = u.Replace(msSalesTaxKeys, "|", ",")

            If fromOtherSalesTaxPopup = 1 Then
                'read both Sales Tax Table and what was saved in the voucher for apply flag
                d.RemoveParameters()
                d.AddParameter("@VoucherDetailKey", mlVoucherDetailKey)
                d.AddParameter("@CompanyKey", s.CompanyKey)
                d.AddParameter("@FromSalesTaxTable", 1)

                mdvSalesTax = d.ExecuteDataView("sptVoucherDetailTaxGetList")

                ' An empty selection becomes "0" so the IN list is never empty, which keeps the
                ' RowFilter expression valid.
                If Len(sTaxKeys) = 0 Then
                    sTaxKeys = "0"
                End If

                'Compare the vouchers Other SalesTaxes to the table list of sales taxes and have the apply flag set to true
                'everything currently applied will be set to true, anything that we do NOT want applied will be set to false in the Other Sales Taxes popup
                mdvSalesTax.RowFilter = "SalesTaxKey IN (" & sTaxKeys & ")"
            Else
                'read just what was saved in the voucher
                d.RemoveParameters()
                d.AddParameter("@VoucherDetailKey", mlVoucherDetailKey)
                d.AddParameter("@CompanyKey", s.CompanyKey)
                mdvSalesTax = d.ExecuteDataView("sptVoucherDetailTaxGetList")

                ' Rebuilt from the saved rows, for example keys 5 and 9 give "5|9". No saved taxes
                ' leave it empty.
                msSalesTaxKeys = "" 'refresh and rebuild
                For Each rTax As DataRowView In mdvSalesTax
                    If Len(msSalesTaxKeys) = 0 Then
                        msSalesTaxKeys = u.OverrideNull(rTax("SalesTaxKey"), 0)
                    Else
                        msSalesTaxKeys += "|" & u.OverrideNull(rTax("SalesTaxKey"), 0)
                    End If
                Next
            End If

        End Sub
        ''' <summary>
        ''' Writes each selected other tax with its posted amount, deletes the line's tax rows that
        ''' are no longer selected, and stores the combined tax total on the line. It needs a valid
        ''' mlVoucherDetailKey, so Insert calls it only after the identity is read.
        ''' </summary>
        Public Sub SaveAllSalesTaxes()

            Dim arTaxKeys() As String
            ' Starts with "0" so the delete statement's IN list is never empty. With no selection
            ' the list is just "0".
            Dim sSalesTaxKeys As String = "0"
            Dim sSql As String = ""
            Dim i As Int16

            Dim dSalesTaxAmount As Double = 0
            Dim OrigTotalTax As Double = 0
            ' Each key is converted with CLng both for the list and for the parameter, so a
            ' non-numeric piece of msSalesTaxKeys raises an exception here.
            If msSalesTaxKeys.Length > 0 Then
                arTaxKeys = Split(msSalesTaxKeys, "|")
                For i = 0 To UBound(arTaxKeys)
                    sSalesTaxKeys += "," & CLng(arTaxKeys(i))
                    ' Each amount comes from its own form field named after the key, for example
                    ' SalesTaxAmount_7 for key 7.
                    dSalesTaxAmount = u.OverrideBlank(Request.Form("SalesTaxAmount_" & arTaxKeys(i)), 0.0, "", 2)

                    d.RemoveParameters()
                    d.AddParameter("@VoucherDetailKey", mlVoucherDetailKey)
                    d.AddParameter("@SalesTaxKey", CLng(arTaxKeys(i)))
                    d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, dSalesTaxAmount)
                    d.AddIdentity("@oIdentity")
                    d.ExecNonQuery("sptVoucherDetailTaxInsert")

                    ' Sums the other-tax amounts, for example 1.50 + 2.00 = 3.50.
                    OrigTotalTax += dSalesTaxAmount
                Next
            End If

            'Delete all SalesTaxKeys that the user removed from the Multi-Select Sales Tax box in the Add Other Sales Tax popup
            d.RemoveParameters()
            ' Removes the line's tax rows whose key is not in the list just built, for example
            ' "0,5,9". The list is made only of numbers from CLng.
            sSql = "Delete tVoucherDetailTax Where VoucherDetailKey = " & mlVoucherDetailKey & " and SalesTaxKey not in (" & sSalesTaxKeys & ")"
            d.ExecNonQuery(CommandType.Text, sSql, True)

            'Update VoucherDetail with current other taxes applied
            'Add up OtherSalesTax Total and include TaxGroup totals
            OrigTotalTax += mcSalesTax1Amount
            ' The line total adds tax 1 and tax 2 to the other taxes, for example 3.50 + 3.00 + 0
            ' = 6.50, while tax 1 and tax 2 are also stored separately.
            OrigTotalTax += mcSalesTax2Amount

            d.RemoveParameters()
            d.AddParameter("@VoucherDetailKey", mlVoucherDetailKey)
            d.AddParameter("@VoucherKey", mlVoucherKey)
            d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, OrigTotalTax)
            d.AddParameter("@SalesTax1Amount", System.Data.SqlDbType.Money, 16, mcSalesTax1Amount)
            d.AddParameter("@SalesTax2Amount", System.Data.SqlDbType.Money, 16, mcSalesTax2Amount)
            d.ExecNonQuery("sptVoucherDetailUpdateTaxes")

        End Sub

        ''' <summary>
        ''' Runs on every postback so the popup's tax rows show the amounts the user typed. It loads
        ''' the tax table filtered to the posted keys and overwrites each row's SalesTaxAmount with
        ''' its posted value.
        ''' </summary>
        Public Sub ReadOtherSalesTaxes()
            Dim iKey As Int64, dSalesTaxAmount As Double
            Dim sTaxKeys As String = ""
            sTaxKeys = u.Replace(msSalesTaxKeys, "|", ",")

            'read just what was saved in the voucher
            d.RemoveParameters()
            d.AddParameter("@VoucherDetailKey", mlVoucherDetailKey)
            d.AddParameter("@CompanyKey", s.CompanyKey)
            d.AddParameter("@FromSalesTaxTable", 1)
            ' Same query and filter as GetOtherSalesTaxes with the popup flag. The "0"
            ' substitution again keeps the IN list non-empty.
            mdvSalesTax = d.ExecuteDataView("sptVoucherDetailTaxGetList")

            If Len(sTaxKeys) = 0 Then
                sTaxKeys = "0"
            End If

            'Compare the vouchers Other SalesTaxes to the table list of sales taxes and have the apply flag set to true
            'everything currently applied will be set to true, anything that we do NOT want applied will be set to false in the Other Sales Taxes popup
            mdvSalesTax.RowFilter = "SalesTaxKey IN (" & sTaxKeys & ")"

            ' Each row's amount comes from the SalesTaxAmount_<key> field. A missing or blank
            ' field gives 0.
            For Each rTax As DataRowView In mdvSalesTax
                iKey = u.OverrideNull(rTax("SalesTaxKey"), 0)
                dSalesTaxAmount = u.OverrideBlank(Request.Form("SalesTaxAmount_" & iKey), 0.0, "", 2)
                rTax("SalesTaxAmount") = dSalesTaxAmount
            Next

        End Sub

    End Class

End Namespace
