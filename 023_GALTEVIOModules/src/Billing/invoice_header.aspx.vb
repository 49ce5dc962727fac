' Edits one client invoice header. Page_Load reads the invoice key from the query string. On first
' load it either starts a blank form through ClearForm or loads the stored invoice through
' GetData. On postback it rebuilds state from the posted form in ReadForm and then handles the
' posted command. Saving goes through ValidateForm and then Insert or Update, while the approval,
' posting, write-off and delete commands call stored procedures and turn negative return codes
' into messages. After the command, Page_Load works out the lock state from status and posting
' flags, and that state decides which buttons, tabs, actions and line-grid columns appear; many
' fields are then written out through AddField so the next postback can read them again.
Namespace Billing

''' <summary>
''' Invoice state lives in the Protected fields below and is rebuilt on every request: by ClearForm
''' or GetData on first load and by ReadForm on postback, since nothing in this class keeps it
''' between requests.
''' </summary>
Public Class invoice_header
    Inherits GALTEVIO.Framework.ReportPage

    ''' <summary>
    ''' mlInvoiceKey is 0 for a new invoice; Page_Load uses that value to choose between ClearForm
    ''' and GetData, and Insert replaces it with the new identity.
    ''' </summary>
    Protected mlInvoiceKey As Long
    Protected mlCompanyKey As Long
    Protected mlClientKey As Long
    Protected msInvoiceNumber As String
    ''' <summary>
    ''' Dates are held as strings: ClearForm fills them with today's short date, ReadForm with
    ''' u.ToSystemDate output and GetData with the stored value, and ValidateForm checks them before
    ''' they go into SmallDateTime parameters.
    ''' </summary>
    Protected mdteInvoiceDate As String
    Protected mdteDueDate As String
    Protected mdtePostingDate As String
    Protected mlTermsKey As Long
    Protected mlARAccountKey As Long
    Protected mlClassKey As Long
    Protected msClassID As String
    Protected mlProjectKey As Long
    Protected msProjectNumber As String
    Protected msProjectName As String
    ''' <summary>
    ''' Money amounts are Doubles read with two decimals by ReadForm and GetData; Page_Load compares
    ''' them to decide which credit, advance billing, write-off and close tabs and actions to show.
    ''' </summary>
    Protected mcRetainerAmount As Double
    Protected mcWriteoffAmount As Double
    Protected mcDiscountAmount As Double
    Protected mcSalesTaxAmount As Double
    Protected mcSalesTax1Amount As Double
    Protected mcSalesTax2Amount As Double
    Protected mcTotalNonTaxAmount As Double
    Protected mcInvoiceTotalAmount As Double
    Protected mcAmountReceived As Double
    Protected mcAdvanceApplied As Double
    ''' <summary>
    ''' Status codes follow StatusName: 1 not sent, 2 sent for approval, 3 rejected, 4 approved.
    ''' Statuses 1 and 3 keep the invoice editable, and 4 is required before Post is offered.
    ''' </summary>
    Protected miInvoiceStatus As Long
    Protected msHeaderComment As String
    Protected mlSalesTaxKey As Long
    Protected mlSalesTax2Key As Long
    Protected msSalesTax1Name As String
    Protected msSalesTax2Name As String
    Protected mdteApprovedDate As String
    Protected mlApprovedByKey As Long
    Protected msApprovalComments As String
    ''' <summary>
    ''' miPosted, miPaid, miWIPPost and miChildLocked are compared with 1 in Page_Load; any of them
    ''' at 1 locks an invoice whose status is not 1 or 3.
    ''' </summary>
    Protected miPosted As Long
    Protected miDownloaded As Short
    Protected miCleared As Short
    Protected mlInvoiceTemplateKey As Long
    ''' <summary>
    ''' The ten user-defined values pair with the ten template labels further down; GetTemplateInfo
    ''' can refill blank ones from the stored invoice.
    ''' </summary>
    Protected msUserDefined1 As String
    Protected msUserDefined2 As String
    Protected msUserDefined3 As String
    Protected msUserDefined4 As String
    Protected msUserDefined5 As String
    Protected msUserDefined6 As String
    Protected msUserDefined7 As String
    Protected msUserDefined8 As String
    Protected msUserDefined9 As String
    Protected msUserDefined10 As String
    Protected miPaid As Long
    Protected miWIPPost As Long
    Protected miAdvanceBill As Short
    Protected miPrinted As Short
    Protected miEmailed As Short
    Protected miUseDetail As Short
    Protected miParentInvoice As Short
    Protected mlParentInvoiceKey As Long
    Protected miParentCompany As Short
    Protected miChildLocked As Short
    Protected msARAccountNumber As String
    Protected msARAccountName As String
    Protected msTerms As String
    Protected msClientName As String
    Protected msClientID As String
    Protected msClassName As String
    Protected miRecurring As Short
    Protected mlRecurringParentKey As Long
    ''' <summary>
    ''' Template labels are set only by GetTemplateInfo and blanked by ClearForm; ReadForm does not
    ''' read them, so on a postback they depend on GetTemplateInfo running again.
    ''' </summary>
    Protected msLabelUserDefined1 As String
    Protected msLabelUserDefined2 As String
    Protected msLabelUserDefined3 As String
    Protected msLabelUserDefined4 As String
    Protected msLabelUserDefined5 As String
    Protected msLabelUserDefined6 As String
    Protected msLabelUserDefined7 As String
    Protected msLabelUserDefined8 As String
    Protected msLabelUserDefined9 As String
    Protected msLabelUserDefined10 As String
    ''' <summary>
    ''' GetData sets this to False when the invoice has a prepay or uses detail, and to True
    ''' otherwise; ClearForm sets it to False.
    ''' </summary>
    Protected mbCanGenerate As Boolean
    Protected msSalesTaxDD As String
    Protected Account As System.Web.UI.HtmlControls.HtmlTableRow
    Protected ClassID As System.Web.UI.HtmlControls.HtmlTableRow
    ''' <summary>
    ''' Computed in Page_Load after the command runs; it controls the buttons, tabs and actions, the
    ''' edit column removed in GetList and the noprompt field.
    ''' </summary>
    Protected mbLocked As Boolean
    Protected PageList As GALTEVIO.Framework.Controls.DataGrid
    Protected tblDetail As System.Web.UI.HtmlControls.HtmlTable
    ''' <summary>
    ''' Due days of the selected payment terms; when the client changes, the due date is moved this
    ''' many days out from the invoice date.
    ''' </summary>
    Protected mlTermDays As Long = 0
    ''' <summary>
    ''' JavaScript array text built by GetTerms, with one arrDays entry per payment term in dropdown
    ''' order and entry 0 set to 0.
    ''' </summary>
    Protected msArrayDays As String
    ''' <summary>
    ''' Terms dropdown markup built once by GetTerms and then given the selected key by TermsDD, so
    ''' GetTerms must run before TermsDD is used.
    ''' </summary>
    Protected msTermsDD As String
    ''' <summary>
    ''' Set by GetPreferenceInfo; stays False if no preference row comes back.
    ''' </summary>
    Protected mbInvoiceNumberRequired As Boolean
    Protected msContactName As String
    Protected mlPrimaryContactKey As Long
    Protected mlAddressKey As Long
    Protected mlGLCompanyKey As Long
    Protected msGLCompanyName As String
    Protected mlOfficeKey As Long
    Protected msOfficeName As String
    Protected mlLineCount As Long
    Protected mlChildCount As Long
    ''' <summary>
    ''' When this is 1, ValidateForm and ValidateFormForApproval treat the PostToGL preference as
    ''' off, so an empty posting date is accepted.
    ''' </summary>
    Protected miOpeningTransaction As Short = 0
    Protected miSplitBilling As Short
    Protected mlBillingKey As Long
    Protected mlBillingID As Long
    Protected msCampaignFullName As String
    Protected mbHasNewLayoutDesign As Boolean
    Protected mlLayoutKey As Long
    Protected msCurrencyID As String
    ''' <summary>
    ''' Starts at 1, and ReadForm and GetData both pass 1 as the default argument when reading it
    ''' with six decimals.
    ''' </summary>
    Protected mdExchangeRate As Double = 1
    Protected mlCampaignKey As Long
    Protected mlBillingGroupKey As Long
    Protected mlAlternatePayerKey As Long

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Runs each request in a fixed order: preferences, invoice key, then load or postback command,
    ''' then lock state, buttons, tabs, actions, line grid, terms and hidden fields. The later steps
    ''' read fields that the command may have changed, so the command must run first.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' These two flags are set before InitPage runs.
        UsingCalendar = True
        DualModeQS = True

        InitPage("billingeditinvoice", "")
        msListingPage = "invoices.aspx"

        ' The company comes from the session, and GetData rejects any invoice whose CompanyKey
        ' differs from it.
        mlCompanyKey = s.CompanyKey
        mbHasNewLayoutDesign = hasLab("NewLayoutDesign")

        ' Preferences load on every request because ReadForm does not carry
        ' mbInvoiceNumberRequired or miSplitBilling.
        GetPreferenceInfo()

        ' A missing or blank InvoiceKey becomes 0, which means a new invoice.
        mlInvoiceKey = u.OverrideBlank(QS("InvoiceKey", False), 0, "")

        If Not IsPostBack Then
            ' On first load the key alone decides the mode: 0 gives a blank form in add mode, and
            ' any other value loads that invoice.
            If mlInvoiceKey = 0 Then
                ClearForm()
                mbAddMode = True
            Else
                mbAddMode = False
                GetData()
            End If
        Else
            ' On postback the form is read first. GetTemplateInfo then reloads the template labels
            ' and may refill blank user-defined fields, and only after that is the command
            ' handled, so each command works on the posted values.
            ReadForm()

            GetTemplateInfo()
            Select Case msCommandButton
                Case "Save"
                    ' Add mode comes from the posted AddMode field, which Page_Load writes at the
                    ' end of each request.
                    If mbAddMode Then
                        Insert()
                    Else
                        Update()
                    End If
                ' New only resets the fields; with mbAddMode set, the tabs and actions below that
                ' need a saved invoice are skipped.
                Case "New"
                    ClearForm()
                    mbAddMode = True
                Case "Cancel"
                    Cancel()
                Case "Delete"
                    Delete()
                ' Only moves focus; the labels for the newly chosen template were already loaded
                ' by GetTemplateInfo above from the posted InvoiceTemplateKey.
                Case "ChangeTemplate"
                    SetFocus("InvoiceTemplateKey")
                Case "ChangeClient"
                    ' A client ID that does not resolve leaves mlClientKey at 0 with an error
                    ' message, and none of the client defaults below are applied.
                    mlClientKey = f.ValidClient(s.CompanyKey, msClientID, 1, -1)
                    If mlClientKey = 0 Then
                        u.ErrorAdd("The " & s.LangS("Client") & " ID is invalid")
                    Else
                        row = f.GetCompanyRow(mlClientKey)
                        If row Is Nothing Then
                            miParentCompany = 0
                        Else
                            miParentCompany = u.OverrideNull(row("ParentCompany"), 0)
                            ' Client defaults fill only what is still empty: the template and
                            ' sales tax keys are kept if already chosen, but the payment terms key
                            ' is always replaced by the client's value, even when that value is 0.
                            If mlInvoiceTemplateKey = 0 Then
                                'Updated to get template from client if available
                                mlInvoiceTemplateKey = u.OverrideNull(row("InvoiceTemplateKey"), 0)
                                ' A template taken from the client needs its labels loaded again,
                                ' because GetTemplateInfo already ran above with key 0.
                                If mlInvoiceTemplateKey > 0 Then
                                    GetTemplateInfo()
                                End If
                            End If
                            If mlSalesTaxKey = 0 Then
                                mlSalesTaxKey = u.OverrideNull(row("SalesTaxKey"), 0)
                            End If
                            If mlSalesTax2Key = 0 Then
                                mlSalesTax2Key = u.OverrideNull(row("SalesTax2Key"), 0)
                            End If
                            mlTermsKey = u.OverrideNull(row("PaymentTermsKey"), 0)
                        End If

                        ' If the client row gave no terms, the company PaymentTermsKey preference
                        ' is the next source.
                        If mlTermsKey = 0 Then
                            mlTermsKey = u.OverrideBlank(f.GetPreference(s.CompanyKey, "PaymentTermsKey"), 0, "")
                        End If
                        If mlTermsKey > 0 Then
                            d.RemoveParameters(False)
                            d.AddParameter("@PaymentTermsKey", mlTermsKey, 0, 0)
                            row = d.ExecuteDataRow("sptPaymentTermsGet")
                            If d.Populated Then
                                mlTermDays = u.OverrideNull(row("DueDays"), 0)
                                ' The due date is the invoice date plus DueDays. With DueDays 30,
                                ' it lands 30 days after the date that u.OverrideBlank returns for
                                ' mdteInvoiceDate, with Now() passed as its other argument. The
                                ' result is stored as a short date string like the other dates.
                                mdteDueDate = u.OverrideBlank(mdteInvoiceDate, Now(), "").AddDays(mlTermDays).ToShortDateString
                            End If
                        End If
                    End If
                    ' ChangeClient always ends in add mode, whatever the posted AddMode was.
                    SetFocus("ClientID")
                    mbAddMode = True
                Case "ChangeProject"
                    ' The client is validated again here because the project check below is scoped
                    ' to it; without a valid client nothing changes.
                    mlClientKey = f.ValidClient(s.CompanyKey, msClientID, 1, -1)
                    If mlClientKey > 0 Then
                        If Len(msProjectNumber) > 0 Then
                            ' ValidClientProject returns 0 for a project it does not accept, and
                            ' GetProjectRow with that key decides whether the defaults below
                            ' apply.
                            mlProjectKey = ValidClientProject(s.CompanyKey, msProjectNumber, s.UserKey, mlClientKey)

                            row = f.GetProjectRow(mlProjectKey)
                            If Not row Is Nothing Then
                                ' The project's GL company, office and class overwrite the posted
                                ' ones.
                                mlGLCompanyKey = u.OverrideNull(row("GLCompanyKey"), 0)
                                msGLCompanyName = u.OverrideNull(row("GLCompanyName"), "")
                                mlOfficeKey = u.OverrideNull(row("OfficeKey"), 0)
                                msOfficeName = u.OverrideNull(row("OfficeName"), "")
                                msClassID = u.OverrideNull(row("ClassID"), "")

                                d.RemoveParameters(False)
                                d.AddParameter("@ProjectKey", mlProjectKey, 0, 0)
                                Dim dvSplit As DataView = d.ExecuteDataView("sptProjectSplitBillingGetByProject")

                                ' Any split-billing row for the project marks this invoice as a
                                ' parent invoice; with none, the posted ParentInvoice value stays.
                                If d.Populated Then
                                    miParentInvoice = 1
                                End If
                            End If
                        End If
                    End If
                Case "Post"
                    ' Post runs only with the gl_postclientinvoice right, and no reload follows;
                    ' Post sets miPosted itself, so the lock and action logic below sees the new
                    ' state.
                    If s.Right("gl_postclientinvoice") Then Call Post()
                Case "Unpost"
                    ' UnPost checks its own right and the invoice is reloaded only on success, so
                    ' a failed unpost keeps the posted form values.
                    If UnPost() Then GetData()
                Case "WriteOff"
                    ' The same procedure handles write-off (1) and close (0); on a successful call
                    ' WriteOff redirects to this page itself.
                    If WriteOff(1) Then GetData()
                Case "Close"
                    If WriteOff(0) Then GetData()
                Case "SubmitForApproval"
                    ' The approval commands always reload from the database afterwards, whether or
                    ' not the status change succeeded, so the form shows the stored status.
                    Call SubmitForApproval()
                    Call GetData()
                Case "Approve"
                    Call Approve()
                    Call GetData()
                Case "Unapprove"
                    Call UnApprove()
                    Call GetData()
                Case "Reject"
                    Call Reject()
                    Call GetData()
                Case "ChangePrimaryContact"
                    ' Changing the contact clears the chosen address, which AddressDD lists per
                    ' contact, and then looks up the new contact's name.
                    mlAddressKey = 0
                    GetContactName()
                Case "RefreshTaxes"
                    ' Reloading from the database discards unsaved form edits and shows the tax
                    ' amounts as stored.
                    GetData()
                Case "Print"
                    ' Print hands this invoice key to the BillingInvoice report.
                    Call Print()
            End Select
        End If

        ' Lock rule: status 1 or 3, or add mode, is always editable. Otherwise any of the paid,
        ' WIP-posted, posted or child-locked flags locks the invoice, and with none of them set
        ' the accteditanytime right decides. For example, an approved (4) invoice with all flags
        ' at 0 is editable only for a user with that right.
        If (miInvoiceStatus = 1 Or miInvoiceStatus = 3) Or mbAddMode Then
            mbLocked = False
        Else
            If miPaid = 1 Or miWIPPost = 1 Or miPosted = 1 Or miChildLocked = 1 Then
                mbLocked = True
            Else
                If s.Right("accteditanytime") Then
                    mbLocked = False
                Else
                    mbLocked = True
                End If
            End If
        End If

        ' Save and Cancel need an unlocked invoice; New and Delete need a saved one, and Delete
        ' also needs it unlocked.
        With ctlFormButtons
            If Not mbLocked Then
                .AddButton(" Save ")
                .AddButton(" Cancel ")
            End If
            If Not mbAddMode Then
                .AddButton(" New ")
                If Not mbLocked Then .AddButton(" Delete ")
            End If
        End With

        AddSecondButton()

        ' Tabs other than Invoice link to sibling pages keyed by mlInvoiceKey, so they are added
        ' only outside add mode.
        With ctlFormTabs
            .Theme = mlTheme
            .CCSection = GALTEVIO.Framework.Controls.CCSection.Billing
            .AddCrumb("Edit Invoice", "")
            .AddSelectedTab("Invoice", 80)
            If Not mbAddMode Then
                ' The Splits tab appears only on a parent invoice.
                If miParentInvoice = 1 Then
                    .AddTab("Splits", u.BuildLink("invoice_split.aspx", "ParentInvoiceKey=" & mlInvoiceKey, False), 80, False)
                End If

                ' Line items can be edited only while the invoice is unlocked and has no parent
                ' invoice key.
                If Not mbLocked And mlParentInvoiceKey = 0 Then
                    .AddTab("Line Items", u.BuildLink("invoice_line.aspx", "InvoiceKey=" & mlInvoiceKey, False), 80, False)
                End If

                ' Parent invoices get no credit, advance billing, recurrence or receipts tabs.
                If miParentInvoice = 0 Then
                    ' A negative total changes the tab label to the singular. For example, -250
                    ' shows Apply Credit and 250 shows Apply Credits, and both link to
                    ' invoice_credit.aspx.
                    If mcInvoiceTotalAmount < 0 Then
                        .AddTab("Apply Credit", u.BuildLink("invoice_credit.aspx", "InvoiceKey=" & mlInvoiceKey, False), 80, False)
                    Else
                        .AddTab("Apply Credits", u.BuildLink("invoice_credit.aspx", "InvoiceKey=" & mlInvoiceKey, False), 80, False)
                    End If
                    ' An advance billing gets Apply to Invoices. A normal invoice with a total of
                    ' zero or more gets Apply Advance Billings, and a normal invoice with a
                    ' negative total gets neither tab.
                    If miAdvanceBill = 1 Then
                        .AddTab("Apply to Invoices", u.BuildLink("invoice_advbill.aspx", "InvoiceKey=" & mlInvoiceKey, False), 80, False)
                    Else
                        If mcInvoiceTotalAmount >= 0 Then
                            .AddTab("Apply Advance Billings", u.BuildLink("invoice_advbill.aspx", "InvoiceKey=" & mlInvoiceKey, False), 80, False)
                        End If
                    End If
                    ' miParentInvoice is already 0 inside this block, so the Recurrence tab
                    ' depends on UseDetail being 0 and on there being no parent invoice key.
                    If miUseDetail = 0 And mlParentInvoiceKey = 0 And miParentInvoice = 0 Then
                        .AddTab("Recurrence", u.BuildLink("invoice_recurring.aspx", "InvoiceKey=" & mlInvoiceKey, False), 80, False)
                    End If
                    .AddTab("Receipts", u.BuildLink("invoice_payment.aspx", "InvoiceKey=" & mlInvoiceKey, False), 80, False)
                End If
            End If
            ' Approval actions are offered only on unposted saved invoices; posted ones get the
            ' unpost, write-off and close actions instead.
            If miPosted = 0 Then
                If Not mbAddMode Then
                    If miInvoiceStatus = 1 Or miInvoiceStatus = 3 Then
                        ' When the current user is the approver of a new or rejected invoice,
                        ' Approve is offered directly and the submit step is skipped.
                        If mlApprovedByKey = s.UserKey Then
                            .AddAction("Approve", "Submit('Approve');", "#")
                        Else
                            .AddAction("Submit for Approval", "Submit('SubmitForApproval');", "#")
                        End If
                    End If

                    If miInvoiceStatus = 4 And Not mbLocked Then
                        .AddAction("Unapprove", "Submit('Unapprove');", "#")
                    End If

                    ' Approve and Reject on a submitted invoice are shown only to its approver,
                    ' and Approve checks this again against the stored row.
                    If miInvoiceStatus = 2 And Not mbLocked And mlApprovedByKey = s.UserKey Then
                        .AddAction("Approve", "Submit('Approve');", "#")
                        .AddAction("Reject", "Submit('Reject');", "#")
                    End If

                    ' Posting needs both the right and approved status 4.
                    If s.Right("gl_postclientinvoice") And miInvoiceStatus = 4 Then
                        .AddAction("Post", "Submit('Post');", "#")
                    End If
                End If
            Else
                If s.Right("gl_unpost") Then
                    .AddAction("Unpost", "Submit('Unpost');", "#")
                End If
                ' Write Off needs no earlier write-off, a non-negative total and an open balance.
                ' For example, a total of 1000 with 400 received leaves 600, so the action shows;
                ' with 1000 received the balance is 0 and it does not.
                If mcWriteoffAmount = 0 And mcInvoiceTotalAmount >= 0 And mcInvoiceTotalAmount - mcAmountReceived > 0 Then
                    .AddAction("Write Off", "Submit('WriteOff');", "#")
                End If
                ' Close applies to advance billings with an unapplied amount left; for example,
                ' 500 billed with 200 applied leaves 300.
                If miAdvanceBill = 1 And mcInvoiceTotalAmount - mcAdvanceApplied > 0 Then
                    .AddAction("Close", "Submit('Close');", "#")
                End If
            End If

            ' The Log action needs the EnableLogging right and a saved invoice.
            If Not mbAddMode And s.Right("EnableLogging") Then
                .AddAction("Log", "ShowActionLog('Client Invoice', '" & mlInvoiceKey & "')", "#")
            End If
            ' Print is not offered for parent invoices.
            If Not mbAddMode And miParentInvoice = 0 Then
                .AddAction("Print", "Submit('Print');", "#")
            End If
        End With

        ' GetList must follow the lock computation because it drops the edit column when the
        ' invoice is locked; GetTerms fills msTermsDD and msArrayDays before the page renders
        ' them.
        GetList()
        GetTerms()

        ' ReadForm reads most of these names back from Request.Form on the next postback, which is
        ' how flags, totals and counts that are not form inputs carry over.
        AddField("AddMode", mbAddMode)
        AddField("InvoiceKey", mlInvoiceKey)
        AddField("ClientName", msClientName)
        AddField("ClientKey", mlClientKey)
        AddField("SalesTaxAmount", mcSalesTaxAmount)
        AddField("SalesTax1Amount", mcSalesTax1Amount)
        AddField("SalesTax2Amount", mcSalesTax2Amount)
        AddField("InvoiceAmount", mcInvoiceTotalAmount)
        AddField("AppliedAmount", mcAmountReceived)
        AddField("AdvanceApplied", mcAdvanceApplied)
        AddField("WriteoffAmount", mcWriteoffAmount)
        AddField("RetainerAmount", mcRetainerAmount)
        AddField("Posted", miPosted)
        AddField("Cleared", miCleared)
        AddField("Paid", miPaid)
        AddField("ChildLocked", miChildLocked)
        AddField("UseDetail", miUseDetail)
        AddField("WIPPost", miWIPPost)
        AddField("InvoiceStatus", miInvoiceStatus)
        AddField("Recurring", miRecurring)
        AddField("RecurringParentKey", mlRecurringParentKey)
        AddField("ParentInvoiceKey", mlParentInvoiceKey)
        AddField("ParentCompany", miParentCompany)
        AddField("TermDays", mlTermDays)
        AddField("LineCount", mlLineCount)
        AddField("ChildCount", mlChildCount)
        AddField("BillingKey", mlBillingKey)
        AddField("BillingID", mlBillingID)
        AddField("SalesTax1Name", msSalesTax1Name)
        AddField("SalesTax2Name", msSalesTax2Name)
        AddField("CampaignFullName", msCampaignFullName)
        AddField("CurrencyID", msCurrencyID)
        AddField("ExchangeRate", mdExchangeRate)
        AddField("CampaignKey", mlCampaignKey)
        AddField("BillingGroupKey", mlBillingGroupKey)
        AddField("AlternatePayerKey", mlAlternatePayerKey)

        ' noprompt is written only for locked invoices.
        If mbLocked Then AddField("noprompt", 1)
    End Sub

    ''' <summary>
    ''' Reads company preferences. An invoice number is optional only when
    ''' SetInvoiceNumberOnApproval is 1 and DefaultARApprover is not 2. For example, 1 and 0 makes
    ''' it optional, 1 and 2 makes it required, and 0 with any approver setting makes it required.
    ''' </summary>
    Private Sub GetPreferenceInfo()
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
        Dim row As DataRow = d.ExecuteDataRow("sptPreferenceGet")
        If d.Populated Then
            Dim iDefaultARApprover As Short
            Dim iSetInvoiceNumber As Short
            iDefaultARApprover = u.OverrideNull(row("DefaultARApprover"), 0)
            iSetInvoiceNumber = u.OverrideNull(row("SetInvoiceNumberOnApproval"), 0)
            If iSetInvoiceNumber = 1 And iDefaultARApprover <> 2 Then
                mbInvoiceNumberRequired = False
            Else
                mbInvoiceNumberRequired = True
            End If
            ' With no preference row, miSplitBilling keeps its previous value.
            miSplitBilling = u.OverrideNull(row("SplitBilling"), 0)
        End If
    End Sub

    ''' <summary>
    ''' Makes two separate reads: the labels of the selected template, then the stored invoice to
    ''' refill user-defined fields. It runs on every postback before the command, and from GetData
    ''' when a template is set.
    ''' </summary>
    Private Sub GetTemplateInfo()
        d.RemoveParameters(False)
        d.AddParameter("@InvoiceTemplateKey", mlInvoiceTemplateKey, 0, 0)
        Dim row As DataRow = d.ExecuteDataRow("sptInvoiceTemplateGet")
        ' With no template row, the labels keep whatever they already held.
        If d.Populated Then
            msLabelUserDefined1 = u.OverrideNull(row("LabelUserDefined1"))
            msLabelUserDefined2 = u.OverrideNull(row("LabelUserDefined2"))
            msLabelUserDefined3 = u.OverrideNull(row("LabelUserDefined3"))
            msLabelUserDefined4 = u.OverrideNull(row("LabelUserDefined4"))
            msLabelUserDefined5 = u.OverrideNull(row("LabelUserDefined5"))
            msLabelUserDefined6 = u.OverrideNull(row("LabelUserDefined6"))
            msLabelUserDefined7 = u.OverrideNull(row("LabelUserDefined7"))
            msLabelUserDefined8 = u.OverrideNull(row("LabelUserDefined8"))
            msLabelUserDefined9 = u.OverrideNull(row("LabelUserDefined9"))
            msLabelUserDefined10 = u.OverrideNull(row("LabelUserDefined10"))
        End If

        ' The local row from the template read is reused for the invoice row. Because it is
        ' declared locally, the page's own row field used by GetData is left untouched.
        d.RemoveParameters(False)
        d.AddParameter("@InvoiceKey", mlInvoiceKey, 0, 0)
        row = d.ExecuteDataRow("sptInvoiceGet")
        ' This is skipped on Save, so values the user emptied stay empty for Update. For other
        ' commands, each user-defined field is passed through u.OverrideBlank with the stored
        ' value as its other argument.
        If d.Populated And msCommandButton <> "Save" Then
            msUserDefined1 = u.OverrideBlank(msUserDefined1, u.OverrideNull(row("UserDefined1")))
            msUserDefined2 = u.OverrideBlank(msUserDefined2, u.OverrideNull(row("UserDefined2")))
            msUserDefined3 = u.OverrideBlank(msUserDefined3, u.OverrideNull(row("UserDefined3")))
            msUserDefined4 = u.OverrideBlank(msUserDefined4, u.OverrideNull(row("UserDefined4")))
            msUserDefined5 = u.OverrideBlank(msUserDefined5, u.OverrideNull(row("UserDefined5")))
            msUserDefined6 = u.OverrideBlank(msUserDefined6, u.OverrideNull(row("UserDefined6")))
            msUserDefined7 = u.OverrideBlank(msUserDefined7, u.OverrideNull(row("UserDefined7")))
            msUserDefined8 = u.OverrideBlank(msUserDefined8, u.OverrideNull(row("UserDefined8")))
            msUserDefined9 = u.OverrideBlank(msUserDefined9, u.OverrideNull(row("UserDefined9")))
            msUserDefined10 = u.OverrideBlank(msUserDefined10, u.OverrideNull(row("UserDefined10")))
        End If
    End Sub

    ''' <summary>
    ''' Sets blank-invoice defaults for add mode: dates are today, status is 1, the approver is the
    ''' logged user from the session, the AR account is the company default and the class is the
    ''' session default. Currency, exchange rate, campaign, billing group, alternate payer, project
    ''' key and tax names are not touched, so after New they keep the values ReadForm posted.
    ''' </summary>
    Private Sub ClearForm()
        mlInvoiceKey = 0
        mlClientKey = 0
        msInvoiceNumber = ""
        mdteInvoiceDate = Today.ToShortDateString
        mdtePostingDate = Today.ToShortDateString
        mdteDueDate = Today.ToShortDateString
        mlTermsKey = 0
        mlARAccountKey = 0
        mlClassKey = 0
        msProjectNumber = ""
        mcRetainerAmount = 0
        mcWriteoffAmount = 0
        mcDiscountAmount = 0
        mcSalesTaxAmount = 0
        mcSalesTax1Amount = 0
        mcSalesTax2Amount = 0
        mcTotalNonTaxAmount = 0
        mcInvoiceTotalAmount = 0
        mcAmountReceived = 0
        mcAdvanceApplied = 0
        miInvoiceStatus = 1
        msHeaderComment = ""
        mlSalesTaxKey = 0
        mlSalesTax2Key = 0
        mdteApprovedDate = ""
        mlApprovedByKey = s.Session("LoggedUserKey")
        msApprovalComments = ""
        miPosted = 0
        miCleared = 0
        miDownloaded = 0
        mlInvoiceTemplateKey = 0
        msUserDefined1 = ""
        msUserDefined2 = ""
        msUserDefined3 = ""
        msUserDefined4 = ""
        msUserDefined5 = ""
        msUserDefined6 = ""
        msUserDefined7 = ""
        msUserDefined8 = ""
        msUserDefined9 = ""
        msUserDefined10 = ""
        miPaid = 0
        miWIPPost = 0
        miParentInvoice = 0
        msARAccountNumber = f.DefaultAccountNumber(mlCompanyKey, GALTEVIO.Framework.DefaultAccountType.AccountsReceivable, 0, 0)
        msClassID = s.Session("GL_DefaultClassID")
        msTerms = ""
        msClientName = ""
        msClientID = ""
        miRecurring = 0
        mlRecurringParentKey = 0
        mbCanGenerate = False
        miParentCompany = 0
        mlParentInvoiceKey = 0
        miEmailed = 0
        mlLineCount = 0
        mlChildCount = 0
        miOpeningTransaction = 0
        msLabelUserDefined1 = ""
        msLabelUserDefined2 = ""
        msLabelUserDefined3 = ""
        msLabelUserDefined4 = ""
        msLabelUserDefined5 = ""
        msLabelUserDefined6 = ""
        msLabelUserDefined7 = ""
        msLabelUserDefined8 = ""
        msLabelUserDefined9 = ""
        msLabelUserDefined10 = ""
        miAdvanceBill = 0
        miPrinted = 0
        miUseDetail = 0
        miChildLocked = 0
        mlTermDays = 0
        msContactName = ""
        mlPrimaryContactKey = 0
        mlAddressKey = 0
        ' The default GL company applies only when GL companies are in use and the preference
        ' holds a positive key; otherwise both the key and the name are cleared.
        If s.UseGLCompanies Then
            Dim lGLCompanyKey As Long = u.OverrideBlank(f.GetPreference(s.CompanyKey, "DefaultGLCompanyKey"), 0, "")
            If lGLCompanyKey > 0 Then
                mlGLCompanyKey = lGLCompanyKey
                msGLCompanyName = f.GetGLCompanyName(lGLCompanyKey)
            Else
                mlGLCompanyKey = 0
                msGLCompanyName = ""
            End If
        Else
            mlGLCompanyKey = 0
            msGLCompanyName = ""
        End If
        mlOfficeKey = 0
        msOfficeName = ""
        mlBillingKey = 0
        mlBillingID = 0
        mlLayoutKey = 0
        msCampaignFullName = ""
    End Sub

    'consolidating the reading of form items allows it to be called by other methods
    Private Sub ReadForm()
        ' GetButton runs with Save and CommandButton as its arguments before Page_Load's Select
        ' Case reads msCommandButton.
        GetButton("Save", "CommandButton")
        ' AddMode is the field Page_Load wrote on the previous request, and a blank value reads as
        ' False.
        mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")
        msInvoiceNumber = u.OverrideBlank(Request.Form("InvoiceNumber"))
        msClientID = u.OverrideBlank(Request.Form("ClientID"))
        mlClientKey = u.OverrideBlank(Request.Form("ClientKey"), 0, "")
        ' Dates pass through u.ToSystemDate, and ValidateForm then checks the resulting strings.
        mdteInvoiceDate = u.ToSystemDate(Request.Form("InvoiceDate"), "", -1)
        mdteDueDate = u.ToSystemDate(Request.Form("DueDate"), "", -1)
        mdtePostingDate = u.ToSystemDate(Request.Form("PostingDate"), "", -1)
        mlTermsKey = u.OverrideBlank(Request.Form("TermsKey"), 0, "")
        msARAccountNumber = u.OverrideBlank(Request.Form("ARAccountNumber"))
        msClassID = u.OverrideBlank(Request.Form("ClassID"))
        msProjectNumber = u.OverrideBlank(Request.Form("ProjectNumber"))
        mlApprovedByKey = u.OverrideBlank(Request.Form("ApprovedByKey"), 0, "")
        ' Amounts are read with two decimals and 0 as the default argument.
        mcInvoiceTotalAmount = u.OverrideBlank(Request.Form("InvoiceAmount"), 0, "", 2)
        mcRetainerAmount = u.OverrideBlank(Request.Form("RetainerAmount"), 0, "", 2)
        mcWriteoffAmount = u.OverrideBlank(Request.Form("WriteoffAmount"), 0, "", 2)
        mcDiscountAmount = u.OverrideBlank(Request.Form("DiscountAmount"), 0, "", 2)
        mlApprovedByKey = u.OverrideBlank(Request.Form("ApprovedByKey"), 0, "")
        msHeaderComment = u.OverrideBlank(Request.Form("HeaderComment"))
        mlSalesTaxKey = u.OverrideBlank(Request.Form("SalesTaxKey"), 0, "")
        mlSalesTax2Key = u.OverrideBlank(Request.Form("SalesTax2Key"), 0, "")
        mlInvoiceTemplateKey = u.OverrideBlank(Request.Form("InvoiceTemplateKey"), 0, "")
        msUserDefined1 = u.OverrideBlank(Request.Form("UserDefined1"))
        msUserDefined2 = u.OverrideBlank(Request.Form("UserDefined2"))
        msUserDefined3 = u.OverrideBlank(Request.Form("UserDefined3"))
        msUserDefined4 = u.OverrideBlank(Request.Form("UserDefined4"))
        msUserDefined5 = u.OverrideBlank(Request.Form("UserDefined5"))
        msUserDefined6 = u.OverrideBlank(Request.Form("UserDefined6"))
        msUserDefined7 = u.OverrideBlank(Request.Form("UserDefined7"))
        msUserDefined8 = u.OverrideBlank(Request.Form("UserDefined8"))
        msUserDefined9 = u.OverrideBlank(Request.Form("UserDefined9"))
        msUserDefined10 = u.OverrideBlank(Request.Form("UserDefined10"))
        ' Checkbox inputs go through u.CheckBoxDBVal rather than OverrideBlank.
        miDownloaded = u.CheckBoxDBVal(Request.Form("Downloaded"))
        miPrinted = u.CheckBoxDBVal(Request.Form("Printed"))
        miEmailed = u.CheckBoxDBVal(Request.Form("Emailed"))
        miUseDetail = u.CheckBoxDBVal(Request.Form("UseDetail"))
        miParentInvoice = u.CheckBoxDBVal(Request.Form("ParentInvoice"))
        mlParentInvoiceKey = u.OverrideBlank(Request.Form("ParentInvoiceKey"), 0, "")
        miParentCompany = u.OverrideBlank(Request.Form("ParentCompany"), 0, "")
        msClientName = u.OverrideBlank(Request.Form("ClientName"))
        mcSalesTaxAmount = u.OverrideBlank(Request.Form("SalesTaxAmount"), 0, "", 2)
        mcSalesTax1Amount = u.OverrideBlank(Request.Form("SalesTax1Amount"), 0, "", 2)
        mcSalesTax2Amount = u.OverrideBlank(Request.Form("SalesTax2Amount"), 0, "", 2)
        msSalesTax1Name = u.OverrideBlank(Request.Form("SalesTax1Name"), "")
        msSalesTax2Name = u.OverrideBlank(Request.Form("SalesTax2Name"), "")
        mcInvoiceTotalAmount = u.OverrideBlank(Request.Form("InvoiceAmount"), 0, "", 2)
        mcAmountReceived = u.OverrideBlank(Request.Form("AppliedAmount"), 0, "", 2)
        mcAdvanceApplied = u.OverrideBlank(Request.Form("AdvanceApplied"), 0, "", 2)
        mcWriteoffAmount = u.OverrideBlank(Request.Form("WriteoffAmount"), 0, "", 2)
        ' Status and posting flags come from the fields Page_Load wrote, not from the database, so
        ' lock and action decisions on a postback use what came back with the form.
        miRecurring = u.OverrideBlank(Request.Form("Recurring"), 0, "")
        mlRecurringParentKey = u.OverrideBlank(Request.Form("RecurringParentKey"), 0, "")
        miPosted = u.OverrideBlank(Request.Form("Posted"), 0, "")
        miCleared = u.OverrideBlank(Request.Form("Cleared"), 0, "")
        miPaid = u.OverrideBlank(Request.Form("Paid"), 0, "")
        miChildLocked = u.OverrideBlank(Request.Form("ChildLocked"), 0, "")
        miWIPPost = u.OverrideBlank(Request.Form("WIPPost"), 0, "")
        miInvoiceStatus = u.OverrideBlank(Request.Form("InvoiceStatus"), 0, "")
        miAdvanceBill = u.OverrideBlank(Request.Form("AdvanceBill"), 0, "")
        mlTermDays = u.OverrideBlank(Request.Form("TermDays"), 0, "")
        msContactName = u.OverrideBlank(Request.Form("ContactName"))
        mlPrimaryContactKey = u.OverrideBlank(Request.Form("PrimaryContactKey"), 0, "")
        mlAddressKey = u.OverrideBlank(Request.Form("AddressKey"), 0, "")
        mlGLCompanyKey = u.OverrideBlank(Request.Form("GLCompanyKey"), 0, "")
        msGLCompanyName = u.OverrideBlank(Request.Form("GLCompanyName"), "")
        mlOfficeKey = u.OverrideBlank(Request.Form("OfficeKey"), 0, "")
        msOfficeName = u.OverrideBlank(Request.Form("OfficeName"), "")
        mlLineCount = u.OverrideBlank(Request.Form("LineCount"), 0, "")
        mlChildCount = u.OverrideBlank(Request.Form("ChildCount"), 0, "")
        miOpeningTransaction = u.CheckBoxDBVal(Request.Form("OpeningTransaction"))
        mlBillingKey = u.OverrideBlank(Request.Form("BillingKey"), 0, "")
        mlBillingID = u.OverrideBlank(Request.Form("BillingID"), 0, "")
        mlLayoutKey = u.OverrideBlank(Request.Form("LayoutKey"), 0, "")
        msCampaignFullName = u.OverrideBlank(Request.Form("CampaignFullName"))
        msCurrencyID = u.OverrideBlank(Request.Form("CurrencyID"), "")
        ' The exchange rate keeps six decimals and uses 1 as its default argument.
        mdExchangeRate = u.OverrideBlank(Request.Form("ExchangeRate"), 1, "", 6)
        mlCampaignKey = u.OverrideBlank(Request.Form("CampaignKey"), 0, "")
        mlBillingGroupKey = u.OverrideBlank(Request.Form("BillingGroupKey"), 0, "")
        mlAlternatePayerKey = u.OverrideBlank(Request.Form("AlternatePayerKey"), 0, "")
    End Sub

    ''' <summary>
    ''' Collects every problem through u.ErrorAdd instead of stopping at the first one, and returns
    ''' True only when u.ErrorCount is 0, so an error added earlier in the same request also fails
    ''' validation. It also resolves keys for Insert and Update: mlClientKey (in add mode only),
    ''' mlARAccountKey, mlProjectKey and mlClassKey.
    ''' </summary>
    Private Function ValidateForm() As Boolean
        If mbAddMode Then
            ' The client is checked only for new invoices because Update never sends a client key.
            If Len(msClientID) > 0 Then
                mlClientKey = f.ValidClient(mlCompanyKey, msClientID, 1, -1)
                If mlClientKey = 0 Then
                    u.ErrorAdd("You have selected an invalid " & s.LangS("Client") & " id")
                End If
            Else
                u.ErrorAdd("A " & s.LangS("Client") & " ID is required")
            End If
        End If
        If Len(msARAccountNumber) > 0 Then
            mlARAccountKey = f.ValidGLAccount(mlCompanyKey, msARAccountNumber, GALTEVIO.Framework.GLAccountType.AccountsReceivable, False, -1, 0, 0)
            If mlARAccountKey = 0 Then
                u.ErrorAdd("You have selected an invalid AR account number")
            End If
        Else
            ' An empty AR account gives key 0 unless the GL_RequireGLAccounts session value is 1,
            ' which makes it an error.
            If CLng(s.Session("GL_RequireGLAccounts")) = 1 Then
                u.ErrorAdd("A GL Account is required")
            Else
                mlARAccountKey = 0
            End If
        End If
        ' An empty project number leaves mlProjectKey as it was; a non-empty one must resolve
        ' through ValidClientProject, with the current user and client passed in.
        If Len(msProjectNumber) > 0 Then
            mlProjectKey = ValidClientProject(s.CompanyKey, msProjectNumber, s.UserKey, mlClientKey)
            If mlProjectKey = 0 Then
                u.ErrorAdd("The selected project number is not valid. Verify that it is open and you are assigned to the project.")
            End If
        End If
        If Len(msClassID) > 0 Then
            mlClassKey = f.ValidClassID(mlCompanyKey, msClassID, -1)
            If mlClassKey = 0 Then u.ErrorAdd("The selected class ID is not valid")
        Else
            If s.RequireClasses Then u.ErrorAdd("A Class is required")
        End If
        ' A GL company is required only when s.RequireGLCompanies is set.
        If s.RequireGLCompanies Then
            If mlGLCompanyKey = 0 Then u.ErrorAdd("A Company is required")
        End If
        u.ValidateNumber(mcRetainerAmount, "The advance bill amount is not numeric")
        u.ValidateNumber(mcDiscountAmount, "The discount amount is not numeric")

        If mdteInvoiceDate.Length > 0 Then
            u.ValidateDate(mdteInvoiceDate, "The invoice date is not a valid date")
        Else
            u.Required(mdteInvoiceDate, "An invoice date is required")
        End If

        ' A PostToGL preference of 1 makes the posting date required, and an opening transaction
        ' turns that requirement off; a posting date that is entered must still be a valid date.
        Dim iPostToGL As Short = u.OverrideBlank(f.GetPreference(s.CompanyKey, "PostToGL"), 0, "")
        If miOpeningTransaction = 1 Then
            iPostToGL = 0
        End If
        If Len(mdtePostingDate) > 0 Then
            u.ValidateDate(mdtePostingDate, "The posting date is not a valid date")
        Else
            If iPostToGL = 1 Then
                u.Required(mdtePostingDate, "A posting date is required")
            End If
        End If

        If mdteDueDate.Length > 0 Then
            u.ValidateDate(mdteDueDate, "The due date is not a valid date")
        Else
            u.Required(mdteDueDate, "A due date is required")
        End If
        ' Both tax keys may be 0, but the same positive key twice is rejected. For example, 5 and
        ' 5 fails, while 5 and 0 or 0 and 0 pass.
        If mlSalesTaxKey > 0 And mlSalesTaxKey = mlSalesTax2Key Then
            u.ErrorAdd("Please select 2 different sales taxes")
        End If
        ' Saved invoices need an approver; new ones get the current user as approver in Insert.
        If Not mbAddMode Then
            If mlApprovedByKey = 0 Then
                u.ErrorAdd("An approver is required for an invoice")
            End If
        End If

        If u.ErrorCount > 0 Then
            ValidateForm = False
        Else
            ValidateForm = True
        End If
    End Function

    ''' <summary>
    ''' Date-only checks used before approval: the invoice and due dates must be present and valid,
    ''' and the posting date is required only under the same PostToGL and opening-transaction rule
    ''' as in ValidateForm.
    ''' </summary>
    Private Function ValidateFormForApproval() As Boolean
        If mdteInvoiceDate.Length > 0 Then
            u.ValidateDate(mdteInvoiceDate, "The invoice date is not a valid date")
        Else
            u.Required(mdteInvoiceDate, "An invoice date is required")
        End If

        Dim iPostToGL As Short = u.OverrideBlank(f.GetPreference(s.CompanyKey, "PostToGL"), 0, "")
        If miOpeningTransaction = 1 Then
            iPostToGL = 0
        End If
        If Len(mdtePostingDate) > 0 Then
            u.ValidateDate(mdtePostingDate, "The posting date is not a valid date")
        Else
            If iPostToGL = 1 Then
                u.Required(mdtePostingDate, "A posting date is required")
            End If
        End If

        If mdteDueDate.Length > 0 Then
            u.ValidateDate(mdteDueDate, "The due date is not a valid date")
        Else
            u.Required(mdteDueDate, "A due date is required")
        End If

        If u.ErrorCount > 0 Then
            ValidateFormForApproval = False
        Else
            ValidateFormForApproval = True
        End If
    End Function

    ''' <summary>
    ''' Returns the stored procedure's return value as the project key, and callers treat 0 as not
    ''' valid. An invoice with a parent invoice key uses sptProjectValidNumber with ActiveOnly 0 and
    ''' no client parameter; any other invoice uses sptProjectValidNumberClient, which also receives
    ''' ClientKey.
    ''' </summary>
    Private Function ValidClientProject(ByVal CompanyKey As Long, ByVal ProjectNumber As String, ByVal UserKey As Long, ByVal ClientKey As Long) As Long
        If mlParentInvoiceKey > 0 Then
            Dim iActiveOnly As Integer = 0

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", SqlDbType.Int, CompanyKey)
            d.AddParameter("@ProjectNumber", SqlDbType.VarChar, 50, ProjectNumber, 0, 0)
            d.AddParameter("@UserKey", SqlDbType.Int, UserKey)
            d.AddParameter("@ActiveOnly", SqlDbType.Int, iActiveOnly)
            d.AddParameter("@AccountingType", SqlDbType.Int, 1)
            d.ExecNonQuery("sptProjectValidNumber")
        Else
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", SqlDbType.Int, CompanyKey)
            d.AddParameter("@ProjectNumber", SqlDbType.VarChar, 50, ProjectNumber, 0, 0)
            d.AddParameter("@UserKey", SqlDbType.Int, UserKey)
            d.AddParameter("@ClientKey", SqlDbType.Int, ClientKey)
            d.AddParameter("@AccountingType", SqlDbType.Int, 1)
            d.ExecNonQuery("sptProjectValidNumberClient")
        End If
        ValidClientProject = d.ReturnValue
    End Function

    ''' <summary>
    ''' Cancel discards form edits by reloading the stored invoice through GetData.
    ''' </summary>
    Private Sub Cancel()
        GetData()
    End Sub

    ''' <summary>
    ''' Loads the stored invoice into the fields only when the row exists and belongs to the session
    ''' company; otherwise the browser is redirected to this page with no InvoiceKey, which starts a
    ''' blank invoice.
    ''' </summary>
    Private Sub GetData()
        d.RemoveParameters(False)
        d.AddParameter("@InvoiceKey", mlInvoiceKey, 0, 0)
        row = d.ExecuteDataRow("sptInvoiceGet")

        If d.Populated AndAlso u.OverrideNull(row("CompanyKey"), 0) = s.CompanyKey Then
            mlCompanyKey = u.OverrideNull(row("CompanyKey"), 0)
            mlInvoiceKey = u.OverrideNull(row("InvoiceKey"), 0)
            mlClientKey = u.OverrideNull(row("ClientKey"), 0)
            msClientID = u.OverrideNull(row("ClientID"))
            miAdvanceBill = u.OverrideNull(row("AdvanceBill"), 0)
            ' Text fields shown in the form are trimmed and HTML-encoded here, so the encoded text
            ' is what the form displays and posts back.
            msInvoiceNumber = Server.HtmlEncode(Trim(u.OverrideNull(row("InvoiceNumber"))))
            mdteInvoiceDate = u.OverrideNull(row("InvoiceDate"))
            mdteDueDate = u.OverrideNull(row("DueDate"))
            mdtePostingDate = u.OverrideNull(row("PostingDate"))
            mlTermsKey = u.OverrideNull(row("TermsKey"), 0)
            msARAccountNumber = u.OverrideNull(row("ARAccountNumber"))
            msClassID = u.OverrideNull(row("ClassID"))
            msProjectNumber = u.OverrideNull(row("ProjectNumber"))
            msProjectName = u.OverrideNull(row("ProjectName"))
            mcRetainerAmount = u.OverrideNull(row("RetainerAmount"), 0.0, 2)
            mcWriteoffAmount = u.OverrideNull(row("WriteoffAmount"), 0.0, 2)
            mcDiscountAmount = u.OverrideNull(row("DiscountAmount"), 0.0, 2)
            mcSalesTaxAmount = u.OverrideNull(row("SalesTaxAmount"), 0.0, 2)
            mcSalesTax1Amount = u.OverrideNull(row("SalesTax1Amount"), 0.0, 2)
            mcSalesTax2Amount = u.OverrideNull(row("SalesTax2Amount"), 0.0, 2)
            mcTotalNonTaxAmount = u.OverrideNull(row("TotalNonTaxAmount"), 0.0, 2)
            mcInvoiceTotalAmount = u.OverrideNull(row("InvoiceTotalAmount"), 0.0, 2)
            mcAmountReceived = u.OverrideNull(row("AmountReceived"), 0.0, 2)
            mcAdvanceApplied = u.OverrideNull(row("AdvanceApplied"), 0.0, 2)
            msHeaderComment = Server.HtmlEncode(Trim(u.OverrideNull(row("HeaderComment"))))
            mlSalesTaxKey = u.OverrideNull(row("SalesTaxKey"), 0)
            mlSalesTax2Key = u.OverrideNull(row("SalesTax2Key"), 0)
            ' Tax names get placeholder text when no tax name is stored.
            msSalesTax1Name = u.OverrideNull(row("SalesTax1Name"), "Tax 1 (Not Selected)")
            msSalesTax2Name = u.OverrideNull(row("SalesTax2Name"), "Tax 2 (Not Selected)")
            miInvoiceStatus = u.OverrideNull(row("InvoiceStatus"), 0)
            mdteApprovedDate = u.OverrideNull(row("ApprovedDate"))
            mlApprovedByKey = u.OverrideNull(row("ApprovedByKey"), 0)
            msApprovalComments = Server.HtmlEncode(Trim(u.OverrideNull(row("ApprovalComments"))))
            miPosted = u.OverrideNull(row("Posted"), 0)
            miDownloaded = u.OverrideNull(row("Downloaded"), 0)
            miPrinted = u.OverrideNull(row("Printed"), 0)
            miEmailed = u.OverrideNull(row("Emailed"), 0)
            mlInvoiceTemplateKey = u.OverrideNull(row("InvoiceTemplateKey"), 0)
            msUserDefined1 = Server.HtmlEncode(Trim(u.OverrideNull(row("UserDefined1"))))
            msUserDefined2 = Server.HtmlEncode(Trim(u.OverrideNull(row("UserDefined2"))))
            msUserDefined3 = Server.HtmlEncode(Trim(u.OverrideNull(row("UserDefined3"))))
            msUserDefined4 = Server.HtmlEncode(Trim(u.OverrideNull(row("UserDefined4"))))
            msUserDefined5 = Server.HtmlEncode(Trim(u.OverrideNull(row("UserDefined5"))))
            msUserDefined6 = Server.HtmlEncode(Trim(u.OverrideNull(row("UserDefined6"))))
            msUserDefined7 = Server.HtmlEncode(Trim(u.OverrideNull(row("UserDefined7"))))
            msUserDefined8 = Server.HtmlEncode(Trim(u.OverrideNull(row("UserDefined8"))))
            msUserDefined9 = Server.HtmlEncode(Trim(u.OverrideNull(row("UserDefined9"))))
            msUserDefined10 = Server.HtmlEncode(Trim(u.OverrideNull(row("UserDefined10"))))
            msClientName = Server.HtmlEncode(u.OverrideNull(row("ClientName")))
            miPaid = u.OverrideNull(row("Paid"), 0)
            miCleared = u.OverrideNull(row("Cleared"), 0)
            miWIPPost = u.OverrideNull(row("WIPPost"), 0)
            mlRecurringParentKey = u.OverrideNull(row("RecurringParentKey"), 0)
            miUseDetail = u.OverrideNull(row("UseDetail"), 0)
            miChildLocked = u.OverrideNull(row("ChildLocked"), 0)
            miParentInvoice = u.OverrideNull(row("ParentInvoice"), 0)
            mlParentInvoiceKey = u.OverrideNull(row("ParentInvoiceKey"), 0)
            miParentCompany = u.OverrideNull(row("ParentCompany"), 0)
            mlTermDays = u.OverrideNull(row("TermDays"), 0)
            msContactName = Server.HtmlEncode(Trim(u.OverrideNull(row("ContactName"))))
            mlPrimaryContactKey = u.OverrideNull(row("PrimaryContactKey"), 0)
            mlAddressKey = u.OverrideNull(row("AddressKey"), 0)
            mlGLCompanyKey = u.OverrideNull(row("GLCompanyKey"), 0)
            msGLCompanyName = u.OverrideNull(row("GLCompanyName"), "")
            mlOfficeKey = u.OverrideNull(row("OfficeKey"), 0)
            msOfficeName = u.OverrideNull(row("OfficeName"), "")
            mlLineCount = u.OverrideNull(row("LineCount"), 0)
            mlChildCount = u.OverrideNull(row("ChildCount"), 0)
            miOpeningTransaction = u.OverrideNull(row("OpeningTransaction"), 0)
            mlBillingKey = u.OverrideNull(row("BillingKey"), 0)
            mlBillingID = u.OverrideNull(row("BillingID"), 0)
            ' The campaign display is the ID and name joined by a dash, or only the name when the
            ' ID is blank; for example, ID ABC with name Spring gives ABC - Spring. It keeps its
            ' previous value when the campaign key is 0.
            If u.OverrideNull(row("CampaignKey"), 0) > 0 Then
                msCampaignFullName = u.OverrideNull(row("CampaignID"))
                If Len(msCampaignFullName) > 0 Then
                    msCampaignFullName &= " - " & u.OverrideNull(row("CampaignName"))
                Else
                    msCampaignFullName = u.OverrideNull(row("CampaignName"))
                End If
            End If
            ' Generation is blocked for invoices with a prepay and for invoices using detail.
            If u.OverrideNull(row("HasPrepay"), 0) = 1 Or u.OverrideNull(row("UseDetail"), 0) = 1 Then
                mbCanGenerate = False
            Else
                mbCanGenerate = True
            End If
            ' GetTemplateInfo declares its own row, so the fields read after this call still come
            ' from this invoice.
            If mlInvoiceTemplateKey > 0 Then
                GetTemplateInfo()
            End If

            mlLayoutKey = u.OverrideNull(row("LayoutKey"), 0)
            msCurrencyID = u.OverrideNull(row("CurrencyID"), "")
            mdExchangeRate = u.OverrideNull(row("ExchangeRate"), 1.0, 6)

            mlCampaignKey = u.OverrideNull(row("CampaignKey"), 0)
            mlBillingGroupKey = u.OverrideNull(row("BillingGroupKey"), 0)
            mlAlternatePayerKey = u.OverrideNull(row("AlternatePayerKey"), 0)
        Else
            ' A missing invoice, or one from another company, redirects to a blank invoice page.
            Response.Redirect("invoice_header.aspx")
            msErrors = d.ErrorsHTML
        End If
    End Sub

    ''' <summary>
    ''' Saves a stored invoice: validation first resolves the keys, then sptInvoiceUpdate receives
    ''' the editable fields. No client key is sent, so the client of a saved invoice is not changed
    ''' here.
    ''' </summary>
    Private Sub Update()
        If ValidateForm Then
            d.RemoveParameters(False)

            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(mlCompanyKey), 0, 0)
            d.AddParameter("@InvoiceKey", SqlDbType.Int, 16, u.DBValue(mlInvoiceKey), 0, 0)
            d.AddParameter("@ContactName", SqlDbType.VarChar, 100, u.DBValue(msContactName), 0, 0)
            d.AddParameter("@PrimaryContactKey", SqlDbType.Int, 16, u.DBValue(mlPrimaryContactKey, 0), 0, 0)
            d.AddParameter("@AddressKey", SqlDbType.Int, 16, u.DBValue(mlAddressKey, 0), 0, 0)
            d.AddParameter("@AdvanceBill", SqlDbType.TinyInt, 16, miAdvanceBill, 0, 0)
            d.AddParameter("@InvoiceNumber", SqlDbType.VarChar, 35, u.DBValue(msInvoiceNumber), 0, 0)
            d.AddParameter("@InvoiceDate", SqlDbType.SmallDateTime, 16, u.DBValue(mdteInvoiceDate), 0, 0)
            d.AddParameter("@DueDate", SqlDbType.SmallDateTime, 16, u.DBValue(mdteDueDate), 0, 0)
            d.AddParameter("@PostingDate", SqlDbType.SmallDateTime, 16, u.DBValue(mdtePostingDate), 0, 0)
            d.AddParameter("@TermsKey", SqlDbType.Int, 16, u.DBValue(mlTermsKey), 0, 0)
            d.AddParameter("@ARAccountKey", SqlDbType.Int, 16, u.DBValue(mlARAccountKey, 0), 0, 0)
            d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(mlClassKey, 0), 0, 0)
            d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(mlProjectKey, 0), 0, 0)
            d.AddParameter("@WriteoffAmount", SqlDbType.Money, 16, u.DBValue(mcWriteoffAmount), 0, 0)
            d.AddParameter("@DiscountAmount", SqlDbType.Money, 16, u.DBValue(mcDiscountAmount), 0, 0)
            d.AddParameter("@HeaderComment", SqlDbType.Text, Len(msHeaderComment), u.DBValue(msHeaderComment), 0, 0)
            d.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, u.DBValue(mlSalesTaxKey, 0), 0, 0)
            d.AddParameter("@SalesTax2Key", SqlDbType.Int, 16, u.DBValue(mlSalesTax2Key, 0), 0, 0)
            d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, u.DBValue(mlApprovedByKey), 0, 0)
            d.AddParameter("@InvoiceTemplateKey", SqlDbType.Int, 16, u.DBValue(mlInvoiceTemplateKey), 0, 0)
            d.AddParameter("@UserDefined1", SqlDbType.VarChar, 250, u.DBValue(msUserDefined1), 0, 0)
            d.AddParameter("@UserDefined2", SqlDbType.VarChar, 250, u.DBValue(msUserDefined2), 0, 0)
            d.AddParameter("@UserDefined3", SqlDbType.VarChar, 250, u.DBValue(msUserDefined3), 0, 0)
            d.AddParameter("@UserDefined4", SqlDbType.VarChar, 250, u.DBValue(msUserDefined4), 0, 0)
            d.AddParameter("@UserDefined5", SqlDbType.VarChar, 250, u.DBValue(msUserDefined5), 0, 0)
            d.AddParameter("@UserDefined6", SqlDbType.VarChar, 250, u.DBValue(msUserDefined6), 0, 0)
            d.AddParameter("@UserDefined7", SqlDbType.VarChar, 250, u.DBValue(msUserDefined7), 0, 0)
            d.AddParameter("@UserDefined8", SqlDbType.VarChar, 250, u.DBValue(msUserDefined8), 0, 0)
            d.AddParameter("@UserDefined9", SqlDbType.VarChar, 250, u.DBValue(msUserDefined9), 0, 0)
            d.AddParameter("@UserDefined10", SqlDbType.VarChar, 250, u.DBValue(msUserDefined10), 0, 0)
            d.AddParameter("@Downloaded", SqlDbType.TinyInt, 16, miDownloaded, 0, 0)
            d.AddParameter("@Printed", SqlDbType.TinyInt, 16, miPrinted, 0, 0)
            d.AddParameter("@ParentInvoice", SqlDbType.TinyInt, 16, miParentInvoice, 0, 0)
            d.AddParameter("@Emailed", SqlDbType.TinyInt, 16, miEmailed, 0, 0)
            d.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, u.DBValue(mlGLCompanyKey, 0), 0, 0)
            d.AddParameter("@OfficeKey", SqlDbType.Int, 16, u.DBValue(mlOfficeKey, 0), 0, 0)
            d.AddParameter("@OpeningTransaction", SqlDbType.TinyInt, 16, miOpeningTransaction, 0, 0)
            d.AddParameter("@LayoutKey", SqlDbType.Int, 16, u.DBValue(mlLayoutKey), 0, 0)
            d.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, u.DBValue(msCurrencyID), 0, 0)
            d.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, mdExchangeRate, 24, 7)
            d.AddParameter("@CampaignKey", SqlDbType.Int, 16, u.DBValue(mlCampaignKey), 0, 0)
            d.AddParameter("@BillingGroupKey", SqlDbType.Int, 16, u.DBValue(mlBillingGroupKey), 0, 0)
            d.AddParameter("@AlternatePayerKey", SqlDbType.Int, 16, u.DBValue(mlAlternatePayerKey), 0, 0)

            d.ExecNonQuery("sptInvoiceUpdate")
            ' Negative return codes become messages, and several of them also reset the
            ' advance-bill or parent-invoice flag so the form returns to the state the database
            ' kept. For example, -3 means child invoices exist, so miParentInvoice is set back to
            ' 1.
            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case -10
                        u.ErrorAdd("You cannot convert this invoice to an advance billing if it has some time and material lines.")
                        miAdvanceBill = 0
                    Case -9
                        u.ErrorAdd("The company on the project does not match the company on the invoice.")
                    Case -8
                        u.ErrorAdd("You can not convert a normal invoice to an advance billing if it has other advance billings applied to it.")
                        miAdvanceBill = 0
                    Case -7
                        u.ErrorAdd("You can not make an invoice with receipts applied a parent invoice.")
                        miParentInvoice = 0
                    Case -6
                        u.ErrorAdd("You can not make an invoice with credits applied a parent invoice.")
                        miParentInvoice = 0
                    Case -5
                        u.ErrorAdd("You can not make an invoice with advance billings applied a parent invoice.")
                        miParentInvoice = 0
                    Case -4
                        u.ErrorAdd("You can not make a recurring invoice into a parent invoice.")
                        miParentInvoice = 0
                    Case -3
                        u.ErrorAdd("This parent invoice has existing child invoices. You must first delete the child invoices.")
                        miParentInvoice = 1
                    Case -2
                        u.ErrorAdd("This advance billing has already been applied to other invoices and can not be converted to a normal invoice.")
                        miAdvanceBill = 1
                    Case -1
                        u.ErrorAdd("Invoice number already exists")
                End Select
            Else
                ' On success the page leaves add mode and reloads, so computed totals and flags
                ' come from the database.
                mbAddMode = False
                ctlFormButtons.Updated()
                GetData()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Creates the invoice and, on success, redirects straight to its line items page. The approver
    ''' and creator are both the current user whatever the form posted, and currency, exchange rate,
    ''' campaign, billing group and alternate payer are not sent on insert.
    ''' </summary>
    Private Sub Insert()
        If ValidateForm() Then
            d.RemoveParameters(False)

            d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(mlCompanyKey), 0, 0)
            d.AddParameter("@ClientKey", SqlDbType.Int, 16, u.DBValue(mlClientKey), 0, 0)
            d.AddParameter("@ContactName", SqlDbType.VarChar, 100, u.DBValue(msContactName), 0, 0)
            d.AddParameter("@PrimaryContactKey", SqlDbType.Int, 16, u.DBValue(mlPrimaryContactKey, 0), 0, 0)
            d.AddParameter("@AddressKey", SqlDbType.Int, 16, u.DBValue(mlAddressKey, 0), 0, 0)
            d.AddParameter("@AdvanceBill", SqlDbType.TinyInt, 16, miAdvanceBill, 0, 0)
            d.AddParameter("@InvoiceNumber", SqlDbType.VarChar, 35, u.DBValue(msInvoiceNumber), 0, 0)
            d.AddParameter("@InvoiceDate", SqlDbType.SmallDateTime, 16, u.DBValue(mdteInvoiceDate), 0, 0)
            d.AddParameter("@DueDate", SqlDbType.SmallDateTime, 16, u.DBValue(mdteDueDate), 0, 0)
            d.AddParameter("@PostingDate", SqlDbType.SmallDateTime, 16, u.DBValue(mdtePostingDate), 0, 0)
            d.AddParameter("@TermsKey", SqlDbType.Int, 16, u.DBValue(mlTermsKey), 0, 0)
            d.AddParameter("@ARAccountKey", SqlDbType.Int, 16, u.DBValue(mlARAccountKey), 0, 0)
            d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(mlClassKey, 0), 0, 0)
            d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(mlProjectKey, 0), 0, 0)
            d.AddParameter("@HeaderComment", SqlDbType.Text, Len(msHeaderComment), u.DBValue(msHeaderComment), 0, 0)
            d.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, u.DBValue(mlSalesTaxKey, 0), 0, 0)
            d.AddParameter("@SalesTax2Key", SqlDbType.Int, 16, u.DBValue(mlSalesTax2Key, 0), 0, 0)
            d.AddParameter("@InvoiceTemplateKey", SqlDbType.Int, 16, u.DBValue(mlInvoiceTemplateKey), 0, 0)
            d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
            d.AddParameter("@UserDefined1", SqlDbType.VarChar, 250, u.DBValue(msUserDefined1), 0, 0)
            d.AddParameter("@UserDefined2", SqlDbType.VarChar, 250, u.DBValue(msUserDefined2), 0, 0)
            d.AddParameter("@UserDefined3", SqlDbType.VarChar, 250, u.DBValue(msUserDefined3), 0, 0)
            d.AddParameter("@UserDefined4", SqlDbType.VarChar, 250, u.DBValue(msUserDefined4), 0, 0)
            d.AddParameter("@UserDefined5", SqlDbType.VarChar, 250, u.DBValue(msUserDefined5), 0, 0)
            d.AddParameter("@UserDefined6", SqlDbType.VarChar, 250, u.DBValue(msUserDefined6), 0, 0)
            d.AddParameter("@UserDefined7", SqlDbType.VarChar, 250, u.DBValue(msUserDefined7), 0, 0)
            d.AddParameter("@UserDefined8", SqlDbType.VarChar, 250, u.DBValue(msUserDefined8), 0, 0)
            d.AddParameter("@UserDefined9", SqlDbType.VarChar, 250, u.DBValue(msUserDefined9), 0, 0)
            d.AddParameter("@UserDefined10", SqlDbType.VarChar, 250, u.DBValue(msUserDefined10), 0, 0)
            d.AddParameter("@Downloaded", SqlDbType.TinyInt, 16, miDownloaded, 0, 0)
            d.AddParameter("@Printed", SqlDbType.TinyInt, 16, miPrinted, 0, 0)
            d.AddParameter("@ParentInvoice", SqlDbType.TinyInt, 16, miParentInvoice, 0, 0)
            d.AddParameter("@Emailed", SqlDbType.TinyInt, 16, miEmailed, 0, 0)
            d.AddParameter("@CreatedByKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
            d.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, u.DBValue(mlGLCompanyKey, 0), 0, 0)
            d.AddParameter("@OfficeKey", SqlDbType.Int, 16, u.DBValue(mlOfficeKey, 0), 0, 0)
            d.AddParameter("@OpeningTransaction", SqlDbType.TinyInt, 16, miOpeningTransaction, 0, 0)
            d.AddParameter("@LayoutKey", SqlDbType.Int, 16, u.DBValue(mlLayoutKey), 0, 0)
            d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
            d.ExecNonQuery("sptInvoiceInsert")

            ' Return codes are inspected only when d.ErrorCount is 0.
            If d.ErrorCount = 0 Then
                If d.ReturnValue < 0 Then
                    Select Case d.ReturnValue
                        Case -2
                            'error condition set in sp
                            u.ErrorAdd("The company on the project does not match the company on the invoice")
                        Case -1
                            'error condition set in sp
                            u.ErrorAdd("This value could not be added")
                        Case Else
                            'error condition set in sp
                            u.ErrorAdd("This value could not be added")
                    End Select
                    ' On failure the page stays in add mode, so the next Save calls Insert again.
                    mbAddMode = True
                Else
                    mlInvoiceKey = d.GetParameterValue("@oIdentity")
                    ' A new key that is not positive is reported as a duplicate invoice number.
                    If mlInvoiceKey > 0 Then
                        Response.Redirect(u.BuildLink("invoice_line.aspx", "InvoiceKey=" & mlInvoiceKey, False))
                    Else
                        u.ErrorAdd("this invoice number already exists for your company")
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes through sptInvoiceDelete and maps codes -1 to -9 to messages. On success it logs a
    ''' deletion event with the invoice number and client ID and calls AddCloseScript instead of
    ''' reloading.
    ''' </summary>
    Private Sub Delete()
        'this sub will succeed if there is no detail on the Invoice and it has not been downloaded.
        d.RemoveParameters(False)
        d.AddParameter("@InvoiceKey", mlInvoiceKey, 0, 0)
        d.ExecNonQuery("sptInvoiceDelete")

        If d.ErrorCount = 0 Then
            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case -9
                        u.ErrorAdd("You can not delete this invoice if it is a parent invoice and its split invoices still exists")
                    Case Is = -8
                        u.ErrorAdd("You can not delete an invoice with a credit applied")
                    Case Is = -7
                        u.ErrorAdd("You can not delete an invoice applied to an advance billing invoice ")
                    Case Is = -6
                        u.ErrorAdd("You can not delete an invoice with prebilled orders when those orders have Vendor Invoices applied<br>This would cause a possible accrual problem.")
                    Case Is = -5
                        u.ErrorAdd("You can not delete a credit invoice that has been applied to other invoices")
                    Case Is = -4
                        u.ErrorAdd("You can not delete an advance billing invoice that has been applied to other invoices")
                    Case Is = -3
                        u.ErrorAdd("You can not delete a posted invoice")
                    Case Is = -2
                        u.ErrorAdd("You can not delete an invoice with detail that has been posted to the GL WIP")
                    Case Is = -1
                        u.ErrorAdd("You cannot delete an Invoice that has Payments applied to it.")
                End Select
                ' After a refused delete the page stays on the saved invoice.
                mbAddMode = False
            Else
                f.LogEvent(s, "Client Invoice", 0, "Deleted", 0, "Client Invoice " & msInvoiceNumber & " was deleted", msInvoiceNumber, msClientID, 0L)
                AddCloseScript()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills msContactName from the selected primary contact; with no contact, or an empty name,
    ''' the current name is kept.
    ''' </summary>
    Protected Sub GetContactName()
        Dim sContactName As String = ""

        If mlPrimaryContactKey = 0 Then Exit Sub
        sContactName = f.GetUserName(mlPrimaryContactKey)
        If sContactName.Length > 0 Then msContactName = sContactName
    End Sub

    ''' <summary>
    ''' Posts the invoice through spGLPostInvoice. Negative codes are turned into text by
    ''' f.GetPostingErrorMessage, which also receives the GL closed date from the session.
    ''' </summary>
    Private Function Post() As Boolean
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
        d.AddParameter("@InvoiceKey", mlInvoiceKey, 0, 0)
        d.ExecNonQuery("spGLPostInvoice")

        If d.ReturnValue < 0 Then
            u.ErrorAdd(f.GetPostingErrorMessage("INVOICE", d.ReturnValue, s.Session("GL_GLClosedDate")))
            Return False
        Else
            ' Setting miPosted lets Page_Load lock the invoice and show the posted actions in this
            ' same request without a reload.
            miPosted = 1
            Return True
        End If
    End Function

    ''' <summary>
    ''' Checks the gl_unpost right itself, since Page_Load calls it without checking. Each negative
    ''' code adds a message and returns False, and success logs the event and clears miPosted.
    ''' </summary>
    Private Function UnPost() As Boolean
        If Not s.Right("gl_unpost") Then Return False
        d.RemoveParameters(False)
        d.AddParameter("@InvoiceKey", mlInvoiceKey, 0, 0)
        d.AddParameter("@UserKey", s.UserKey, 0, 0)
        d.ExecNonQuery("spGLUnPostInvoice")
        If d.ReturnValue < 0 Then
            Select Case d.ReturnValue
                Case -5
                    u.ErrorAdd("This invoice has applied payments and can not be unposted")
                    Return False
                Case -4
                    u.ErrorAdd("This invoice has prebilled orders on it with posted vendor invoices and can not be unposted")
                    Return False
                Case -3
                    u.ErrorAdd("This invoice has transactions that have been marked as cleared in the General Ledger and can not be unposted")
                    Return False
                ' This message uses the GL close date held in the session.
                Case -2
                    u.ErrorAdd("You can not unpost an invoice prior to the GL Close Date of " & s.Session("GL_GLClosedDate"))
                    Return False
                Case Else
                    u.ErrorAdd("There was an error unposting the transaction " & d.ReturnValue)
                    Return False
            End Select
        Else
            f.LogEvent(s, "Client Invoice", mlInvoiceKey, "Unposted", 0, "Invoice " & msInvoiceNumber & " was unposted", msInvoiceNumber, msClientID, 0L)
            miPosted = 0
            Return True
        End If
    End Function

    ''' <summary>
    ''' DoWriteOff 1 writes off the open balance and 0 closes an advance billing, matching
    ''' Page_Load's WriteOff and Close commands; codes -1 to -4 add a message and return False.
    ''' </summary>
    Private Function WriteOff(ByVal DoWriteOff As Short) As Boolean
        d.RemoveParameters(False)
        d.AddParameter("@InvoiceKey", mlInvoiceKey, 0, 0)
        d.AddParameter("@DoWriteOff", DoWriteOff, 0, 0)
        d.ExecNonQuery("sptInvoiceWriteOff")

        Select Case d.ReturnValue
            Case -1
                ' The -1 message names the missing preference account for whichever operation was
                ' requested.
                If DoWriteOff = 1 Then  'Writeoff
                    u.ErrorAdd("There is no writeoff account specified in the system preferences")
                Else  'Close
                    u.ErrorAdd("There is no default sales account specified in the system preferences")
                End If
                WriteOff = False
            Case -2
                u.ErrorAdd("There is no AR account on the invoice")
                WriteOff = False
            Case -3
                u.ErrorAdd("There was no amount to write off")
                WriteOff = False
            Case -4
                u.ErrorAdd("There was a problem creating the writeoff transaction")
                WriteOff = False
            Case Else
                ' Any other return value is used as the InvoiceKey of the redirect, so the page
                ' opens the invoice that value identifies.
                Response.Redirect(u.BuildLink("invoice_header.aspx", "InvoiceKey=" & d.ReturnValue, False))
        End Select
    End Function

    ''' <summary>
    ''' Sets status 2 without validation and without checking the return value.
    ''' </summary>
    Private Sub SubmitForApproval()
        d.RemoveParameters(False)
        d.AddParameter("@InvoiceKey", mlInvoiceKey, 0, 0)
        d.AddParameter("@Status", 2, 0, 0)
        d.ExecNonQuery("sptInvoiceChangeStatus")
    End Sub

    ''' <summary>
    ''' Approval needs valid dates and a stored approver equal to the current user; the check uses
    ''' the approver re-read from sptInvoiceGet, not the posted ApprovedByKey.
    ''' </summary>
    Private Sub Approve()
        If Not ValidateFormForApproval() Then Exit Sub

        d.RemoveParameters(False)
        d.AddParameter("@InvoiceKey", mlInvoiceKey, 0, 0)
        Dim rowApprover As DataRow = d.ExecuteDataRow("sptInvoiceGet")
        ' A missing row also fails this check.
        If Not d.Populated OrElse u.OverrideNull(rowApprover("ApprovedByKey"), 0) <> s.UserKey Then
            u.ErrorAdd("You are not the approver for this invoice")
            Exit Sub
        End If

        d.RemoveParameters(False)
        d.AddParameter("@InvoiceKey", mlInvoiceKey, 0, 0)
        ' Status 4 is approved, which lets Page_Load offer Post.
        d.AddParameter("@Status", 4, 0, 0)
        d.ExecNonQuery("sptInvoiceChangeStatus")
    End Sub

    ''' <summary>
    ''' Sets status 3, after which the invoice is editable again and can be resubmitted.
    ''' </summary>
    Private Sub Reject()
        d.RemoveParameters(False)
        d.AddParameter("@InvoiceKey", mlInvoiceKey, 0, 0)
        d.AddParameter("@Status", 3, 0, 0)
        d.ExecNonQuery("sptInvoiceChangeStatus")
    End Sub

    ''' <summary>
    ''' Returns the invoice to status 1. Codes -1 to -4 block this when credits, advance billings,
    ''' approved child invoices or payments are tied to it, and success logs the event.
    ''' </summary>
    Private Sub UnApprove()
        d.RemoveParameters(False)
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
            f.LogEvent(s, "Client Invoice", mlInvoiceKey, "Unapproved", 0, "Invoice " & msInvoiceNumber & " was unapproved", msInvoiceNumber, msClientID, 0L)
            miInvoiceStatus = 1
        End If
    End Sub

    ''' <summary>
    ''' Passes this invoice key as InvoiceKeys and runs the BillingInvoice report through
    ''' RunDORLEMEXReport.
    ''' </summary>
    Private Sub Print()
        AddParam("InvoiceKeys", mlInvoiceKey)
        RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.BillingInvoice(), True, Nothing)
    End Sub

    ''' <summary>
    ''' This and the dropdown helpers below build option markup from the current field values, so
    ''' the fields must be filled before the helpers are used.
    ''' </summary>
    Protected Function OfficeDD() As String
        OfficeDD = f.GetOfficeDD(s.CompanyKey, 1, "", mlOfficeKey)
    End Function

    Protected Function GLCompanyDD() As String
        GLCompanyDD = f.GetGLCompanyDD(s, 1, "", mlGLCompanyKey, False)
    End Function

    ''' <summary>
    ''' The approver choices come from f.ActiveUserList with mlApprovedByKey passed in, and that key
    ''' is then selected.
    ''' </summary>
    Protected Function ApproverDD() As String
        ApproverDD = u.DDSetSelected(f.ActiveUserList(mlCompanyKey, "", "", mlApprovedByKey, 0), mlApprovedByKey)
    End Function

    Protected Function TemplateDD() As String
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
        d.AddParameter("@Active", 0, 0, 0)
        TemplateDD = u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptInvoiceTemplateGetList"), "TemplateName", "InvoiceTemplateKey", "", ""), mlInvoiceTemplateKey)
    End Function

    ''' <summary>
    ''' Lists layouts for the billing entity; the current layout key is passed to the procedure and
    ''' also selected.
    ''' </summary>
    Protected Function LayoutDD() As String
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
        d.AddParameter("@LayoutKey", mlLayoutKey, 0, 0)
        d.AddParameter("@Entity", SqlDbType.VarChar, 50, "billing", 0, 0)
        LayoutDD = u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptLayoutGetDDList"), "ShortName", "LayoutKey", "", ""), mlLayoutKey)
    End Function

    ''' <summary>
    ''' Uses the markup GetTerms stored in msTermsDD instead of querying again.
    ''' </summary>
    Protected Function TermsDD() As String
        TermsDD = u.DDSetSelected(msTermsDD, mlTermsKey)
    End Function

    ''' <summary>
    ''' One query feeds both the terms dropdown and msArrayDays. For example, terms with 30 and 60
    ''' DueDays give arrDays[0] = 0, arrDays[1] = 30 and arrDays[2] = 60, so index i matches the
    ''' i-th row of the same view; a null DueDays becomes 0.
    ''' </summary>
    Private Sub GetTerms()
        Dim i As Short = 0
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
        Dim dv As DataView = d.ExecuteDataView("spPaymentTermsGetByCompany")
        msTermsDD = u.DDBuildDropDown(dv, "TermsDescription", "PaymentTermsKey", "", "")
        msArrayDays = "arrDays[0] = 0;" & vbCrLf
        If d.Populated Then
            For Each rowView As DataRowView In dv
                i = i + 1
                msArrayDays = msArrayDays & "arrDays[" & i & "] = " & u.OverrideNull(rowView("DueDays"), 0) & ";" & vbCrLf
            Next
            dv.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Both tax dropdowns use the same list, and ValidateForm rejects choosing the same positive
    ''' key in both.
    ''' </summary>
    Protected Function SalesTax1DD() As String
        SalesTax1DD = f.GetSalesTaxDD(s.CompanyKey, 1, "", mlSalesTaxKey)
    End Function

    Protected Function SalesTax2DD() As String
        SalesTax2DD = f.GetSalesTaxDD(s.CompanyKey, 1, "", mlSalesTax2Key)
    End Function

    ''' <summary>
    ''' Maps status codes 1 to 4 to labels; any other value, such as 0 from a blank posted status,
    ''' leaves the result Nothing.
    ''' </summary>
    Public Function StatusName() As String
        Select Case miInvoiceStatus
            Case 1
                StatusName = "Not Sent For Approval"
            Case 2
                StatusName = "Sent for Approval"
            Case 3
                StatusName = "Rejected"
            Case 4
                StatusName = "Approved"
        End Select
    End Function

    Protected Function ContactDD() As String
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", mlClientKey, 0, 0)
        d.AddParameter("@UserKey", mlPrimaryContactKey, 0, 0)
        ContactDD = u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptUserGetContactList"), "UserName", "UserKey", "", ""), mlPrimaryContactKey)
    End Function

    ''' <summary>
    ''' Addresses are listed for the client and the selected contact, which is why
    ''' ChangePrimaryContact clears mlAddressKey.
    ''' </summary>
    Protected Function AddressDD() As String
        AddressDD = f.GetAddressDD(mlAddressKey, mlClientKey, LIST_tUser, "Contact", mlPrimaryContactKey, True)
    End Function

    ''' <summary>
    ''' Binds the invoice lines as a tree, passing InvoiceLineKey, ParentLineKey, TotalAmount and
    ''' RollupTotal to u.RollupValues before binding; FormatAmount later reads RollupTotal. The
    ''' detail table is hidden when there are no lines, and the edit column is removed when locked,
    ''' so mbLocked must be set first.
    ''' </summary>
    Private Function GetList() As Object
        Dim dv As DataView

        d.RemoveParameters(False)
        d.AddParameter("@InvoiceKey", mlInvoiceKey, 0, 0)
        dv = d.ExecuteDataView("sptInvoiceLineGetTree")
        tblDetail.Visible = d.Populated
        If d.Populated Then
            u.RollupValues(dv, "InvoiceLineKey", "ParentLineKey", "TotalAmount", "RollupTotal")
            If mbLocked Then PageList.RemoveItem("edit")
            PageList.s = s
            PageList.Theme = mlTheme
            PageList.DataSource = dv
            PageList.DataBind()
        End If
    End Function

    ''' <summary>
    ''' Line subjects are HTML-encoded and indented 10 pixels per LineLevel, so level 2 gives
    ''' margin-left:20px; LineType 1 lines are also bold.
    ''' </summary>
    Protected Function FormatSubject(ByVal row As DataRowView) As String
        If row("LineType") = 1 Then
            FormatSubject = "<div style=""font-weight:bold; margin-left:" & 10 * u.OverrideNull(row("LineLevel"), 0) & "px"">" & Server.HtmlEncode(u.OverrideNull(row("LineSubject"))) & "</div>"
        Else
            FormatSubject = "<div style=""margin-left:" & 10 * u.OverrideNull(row("LineLevel"), 0) & "px"">" & Server.HtmlEncode(u.OverrideNull(row("LineSubject"))) & "</div>"
        End If
    End Function

    ''' <summary>
    ''' LineType 1 lines show the bold RollupTotal, or a non-breaking space when it is 0; other
    ''' lines show their own TotalAmount. Both use the session culture and two decimals.
    ''' </summary>
    Protected Function FormatAmount(ByVal row As DataRowView) As String
        FormatAmount = ""
        If row("LineType") = 1 Then
            If row("RollupTotal") <> 0 Then
                FormatAmount = "<b>" & u.FormatCurrency(row("RollupTotal"), s.Culture, 2) & "</b>"
            Else
                FormatAmount = "&nbsp;"
            End If
        Else
            FormatAmount = u.FormatCurrency(row("TotalAmount"), s.Culture, 2)
        End If
    End Function

    ''' <summary>
    ''' ProjectLocked and OfficeLocked always return False.
    ''' </summary>
    Protected Function ProjectLocked() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' The GL company is locked once the invoice has lines, child invoices or a parent invoice. For
    ''' example, LineCount 0, ChildCount 0 and ParentInvoiceKey 0 give False, and any one of them
    ''' above 0 gives True.
    ''' </summary>
    Protected Function GLCompanyLocked() As Boolean
        Dim bLocked As Boolean = False

        If mlLineCount > 0 Then bLocked = True
        If mlChildCount > 0 Then bLocked = True
        If mlParentInvoiceKey > 0 Then bLocked = True

        Return bLocked
    End Function

    Protected Function OfficeLocked() As Boolean
        Return False
    End Function
End Class
End Namespace
