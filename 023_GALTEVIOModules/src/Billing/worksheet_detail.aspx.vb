' Edits one billing worksheet. On the first request it loads the worksheet by key from the query
' string, or starts a blank one. On postback it reads the posted form, rechecks access against the
' stored record, and runs the command the user clicked: saving, deleting, checking a project,
' linking child worksheets, applying advance billings or moving the worksheet through review and
' approval. State lives in the protected m-prefixed fields. GetData fills them from the stored
' record, ReadForm from the posted form and ClearForm from defaults. Page_Load then builds tabs,
' buttons and actions from those fields and writes most of them back as hidden fields for the next
' postback. Master worksheets also list their child worksheets, and invoices can be applied to a
' worksheet as advance billings.
Imports GALTEVIO.Framework

Namespace Billing
Public Class worksheet_detail
  Inherits GALTEVIO.Framework.Page

  Protected mlBillingKey As Long
  Protected mlCompanyKey As Long
  Protected mlClientKey As Long
  Protected mlBillingID As Long
  ''' <summary>
  ''' Billing method code. 0 is used for master worksheets and maps to the Client entity, 1 is time
  ''' and material, 2 is fixed fee and 3 is retainer, as mapped by GetEntity and BillingMethod.
  ''' ValidateForm forces 0 whenever miParentWorksheet is 1.
  ''' </summary>
  Protected miBillingMethod As Integer
  ''' <summary>
  ''' Uses the same codes as miBillingMethod. It is only loaded, round-tripped and checked in
  ''' ValidateForm, where a value of 3 forbids a billing group code.
  ''' </summary>
  Protected miProjectBillingMethod As Integer
  ''' <summary>
  ''' 1 means the project is non-billable; the CheckProject command and ValidateForm then add an
  ''' error and reset mlProjectKey to 0.
  ''' </summary>
  Protected miNonBillable As Integer
  Protected mlProjectKey As Long
  Protected mlClassKey As Long
  Protected msInvoiceComment As String
  Protected msWorkSheetComment As String
  Protected msApprovalComments As String
  ''' <summary>
  ''' Status code: 1 In Review, 2 Sent for Approval, 3 Rejected, 4 Approved, 5 Billed or marked as
  ''' billed. Buttons, actions, access checks and status changes all branch on these values.
  ''' </summary>
  Protected miStatus As Integer
  ''' <summary>
  ''' 1 marks a master worksheet and 0 a regular one. mlParentWorksheetKey is nonzero when this
  ''' worksheet is a child linked under a master.
  ''' </summary>
  Protected miParentWorksheet As Integer
  Protected mlParentWorksheetKey As Long
  Protected mlSalesTaxKey As Long
  Protected mlSalesTax2Key As Long
  Protected mlTermsKey As Long
  Protected miDefaultARLineFormat As Integer
  Protected mlDefaultSalesAccountKey As Long
  Protected miFixedFeeDisplay As Integer
  Protected miFixedFeeCalcMethod As Integer
  Protected miFixedFeeGroupByBI As Integer
  ''' <summary>
  ''' Entity the worksheet bills against, such as Client, Project, Retainer or BillingGroup, as
  ''' chosen by Insert. The value "RetainerMaster" hides the currency dropdown.
  ''' </summary>
  Protected msEntity As String
  Protected mlEntityKey As Long
  ''' <summary>
  ''' Nonzero marks an advance bill. When it is 0, Update deletes the stored payment rows, and fixed
  ''' fee worksheets also get a Transactions tab.
  ''' </summary>
  Protected miAdvanceBill As Int16
  ''' <summary>
  ''' Retainer key. It is set from the posted RetainerKey field, or from the EntityKey column in
  ''' GetData.
  ''' </summary>
  Protected mlRetainerKey As Long
  Protected mcRetainerAmount As Double
  Protected msRetainerDescription As String
  Protected msRetainerTitle As String
  ''' <summary>
  ''' User assigned to review the worksheet. Users without the billingeditinvoice right may only
  ''' open the page when this equals their own user key.
  ''' </summary>
  Protected mlApprover As Long
  Protected msClientID As String
  Protected msClassID As String
  Protected msProjectNumber As String
  Protected msDefaultSalesAccountNumber As String
  Protected msParentBillingID As String
  Protected msSalesTaxDD As String
  Protected PageList As GALTEVIO.Framework.Controls.DataGrid
  Protected AppliedList As GALTEVIO.Framework.Controls.DataGrid
  ''' <summary>
  ''' Calling page: 0 list, 1 review, 2 approve, 3 staff approval. It selects the listing page,
  ''' crumbs and header section, and is passed on to the tab links.
  ''' </summary>
  Protected miSource As Int16
  ''' <summary>
  ''' Number of days from today to the due date. Insert stores it in the session as WS_DaysToReview
  ''' so the next new worksheet starts with the same offset, for example 10 days.
  ''' </summary>
  Protected miDaysToReview As Integer
  ''' <summary>
  ''' Due date kept as a string: a short date from ClearForm, a system-format date from ReadForm, or
  ''' the raw column value from GetData.
  ''' </summary>
  Protected mdteDueDate As String
  ''' <summary>
  ''' Comma-separated child worksheet keys built by GetList, for example "101, 102". It stays empty
  ''' for regular worksheets.
  ''' </summary>
  Protected msChildBillingKeys As String = ""
  ''' <summary>
  ''' Sum of the LaborTotal, ExpenseTotal and FFTotal columns computed in GetData, then
  ''' round-tripped through a hidden field.
  ''' </summary>
  Protected mdTotalToBill As Double = 0
  Protected mlPrimaryContactKey As Long
  Protected mlAddressKey As Long
  Protected mlInvoiceKey As Long
  Protected mlGLCompanyKey As Long
  Protected mlOfficeKey As Long
  Protected msGLCompanyName As String
  Protected msInvoiceNumber As String = ""
  ''' <summary>
  ''' When this lab is on, LineFormatDD offers a different option set, and GetClientInfo copies the
  ''' client's layout onto the worksheet.
  ''' </summary>
  Protected mbHasLabNewLayoutDesign As Boolean
  Protected mlLayoutKey As Long
  Protected msMasterEntity As String
  Protected msMasterEntityName As String
  Protected msBillingGroupCode As String
  Protected mlBillingGroupKey As Long
  Protected msCurrencyID As String
  ''' <summary>
  ''' Session flag that adds the title-based line formats 11 to 13 to LineFormatDD.
  ''' </summary>
  Protected mbUseBillingTitles As Boolean = False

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
  ''' Runs on every request. It first loads or reads state, then runs the requested command,
  ''' enforces the approver check, and finally builds tabs, buttons, actions and hidden fields from
  ''' the resulting field values. Any step that calls AddCloseScript exits early, so nothing after
  ''' it renders.
  ''' </summary>
  Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    Dim sAction As String
    Dim sWorksheetURL As String
    Dim sButton As String
    Dim drProject As DataRow


    UsingCalendar = True
    DualModeQS = True
    InitPage("", "")

    mbHasLabNewLayoutDesign = HasLab("NewLayoutDesign")
    mbUseBillingTitles = s.Session("UseBillingTitles", False)

    msListingPage = "worksheets.aspx"

    ' A missing or blank BillingKey gives 0, which means a new worksheet.
    mlBillingKey = u.OverrideBlank(QS("BillingKey", False), 0)
    miSource = u.OverrideBlank(QS("Source", False), 0)
    ' Any Source value outside 0 to 3 keeps the worksheets.aspx default assigned just above.
    Select Case miSource
      Case 0 'Regular list page
        msListingPage = "worksheets.aspx"
      Case 1 'Review page
        msListingPage = "worksheets_review.aspx"
      Case 2 'Approval page
        msListingPage = "worksheets_approve.aspx"
      Case 3 'Staff Approval page
        msListingPage = "../approval/approval_list.aspx"
    End Select


    If Not IsPostBack Then

      'check for lab to open new code
      If HasLab("billingWorksheet") And (mlBillingKey > 0) Then
        ' Only existing worksheets on the first request are sent to the newer editor when the
        ' billingWorksheet lab is on. A development install uses a different relative path. Exit
        ' Sub stops the rest of this page after the redirect.
        sWorksheetURL = "../platinum/default.aspx?aid=billing.worksheets.edit&k="
        If u.GetAppSetting("InstallLocation").ToLower = "development" Then sWorksheetURL = "../../WJApp/default.aspx?aid=billing.worksheets.edit&k="
        Response.Redirect(sWorksheetURL & mlBillingKey)
        Exit Sub
      End If

      If mlBillingKey = 0 Then
        ClearForm()
        mbAddMode = True
      Else
        GetData()
        ' Query-string actions run after GetData, so mlBillingKey holds the master's key. Remove
        ' detaches the child named by ChildKey, and Up or Down move it by -1 or +1 in the master's
        ' order.
        sAction = u.OverrideBlank(QS("Action", False))
        Select Case sAction
          Case "Remove"
            RemoveWorksheet()
          Case "Up"
            MoveDetail(-1)
          Case "Down"
            MoveDetail(1)
        End Select
        mbAddMode = False
      End If
    Else
      ' On postback every value comes from the posted form, including the hidden fields written at
      ' the end of the previous request.
      ReadForm()

      If mlBillingKey > 0 Then
        ' Access is rechecked against the stored status and approver rather than the posted ones.
        ' A failure closes the window before any command runs.
        If Not CheckStoredAccess() Then
          AddCloseScript()
          Exit Sub
        End If
      End If

      ' msCommandButton holds the name of the command that posted the form; each Case below
      ' handles one command.
      sButton = msCommandButton
      Select Case sButton
        Case "Save"
          ' The AddMode hidden field decides between creating a new worksheet and updating the
          ' stored one.
          If mbAddMode Then Insert() Else Update()
        Case "New"
          ClearForm()
          mbAddMode = True
        Case "Cancel"
          Cancel()
        Case "Delete"
          Delete()
        Case "CheckProject"
          ' Checks the typed project number and copies the project's billing defaults onto the
          ' form. Retainer projects (billing method 3) clear the billing group. A non-billable
          ' project adds an error and resets the project key, but client info is still refreshed.
          If msProjectNumber.Length > 0 Then
            mlProjectKey = f.ValidProject(s.CompanyKey, msProjectNumber, s.UserKey, ProjectActiveStatus.All, -1, 1, 0)
            If mlProjectKey = 0 Then
              u.ErrorAdd("The specified project is invalid")
            Else
              drProject = f.GetProjectRow(mlProjectKey)
              miBillingMethod = u.OverrideNull(drProject("BillingMethod"), 1)
              msBillingGroupCode = u.OverrideNull(drProject("BillingGroup"), "")
              mlBillingGroupKey = u.OverrideNull(drProject("BillingGroupKey"), 0)
              If miBillingMethod = 3 Then
                msBillingGroupCode = ""
                mlBillingGroupKey = 0
              End If
              miNonBillable = u.OverrideNull(drProject("NonBillable"), 0)
              mlClientKey = u.OverrideNull(drProject("ClientKey"), 0)
              mlPrimaryContactKey = u.OverrideNull(drProject("BillingContact"), 0)
              ' The class ID is only replaced when the project has one, so the default or typed
              ' class survives otherwise.
              If Len(u.OverrideNull(drProject("ClassID"), "")) > 0 Then
                msClassID = u.OverrideNull(drProject("ClassID"), "")
              End If
              mlGLCompanyKey = u.OverrideNull(drProject("GLCompanyKey"), 0)
              mlOfficeKey = u.OverrideNull(drProject("OfficeKey"), 0)
              mlLayoutKey = u.OverrideNull(drProject("LayoutKey"), 0)
              If miNonBillable = 1 Then
                u.ErrorAdd("This project is non billable")
                mlProjectKey = 0
              End If
              ' Passing False refreshes only the address and line format from the client. This
              ' keeps the billing contact and layout just copied from the project.
              GetClientInfo(False)
              SetFocus("ProjectNumber")
            End If
          Else
            u.ErrorAdd("A project number is required for a Billing Worksheet")
          End If
        Case "AddWorksheets"
          AddWorksheets()
        Case "ChangeAdvBill"
          ' An advance bill defaults to the company's advance billing account; otherwise the
          ' client's AR trade account is used.
          If u.DBBool(miAdvanceBill) Then
            msDefaultSalesAccountNumber = f.DefaultAccountNumber(s.Session("LoggedCompanyKey"), DefaultAccountType.Advance_Billing, 0, 0)
          Else
            msDefaultSalesAccountNumber = f.DefaultAccountNumber(s.Session("LoggedCompanyKey"), DefaultAccountType.AR_Trade, mlClientKey, 0)
          End If
        Case "SubmitForApproval"
          SubmitForApproval()
        Case "Approve"
          Approve()
        Case "Reject"
          Reject()
        Case "Unapprove"
          Unapprove()
        Case "ChangeClient"
          GetClientInfo()
        ' ChangePrimaryContact and ChangeGLCompany need no extra work here. Re-rendering with the
        ' posted values rebuilds AddressDD and OfficeDD from the new contact or GL company.
        Case "ChangePrimaryContact"
        Case "ChangeRetainer"
          ' True also copies the retainer's description, amount per period and GL company, not
          ' just its title.
          GetRetainerInfo(True)
        Case "ChangeGLCompany"
        Case "Refresh"
          GetData()
      End Select
    End If

    'Supervisorial level of access is required 
    'if the WS is not approveable by this person
    If Not s.Right("billingeditinvoice") Then
      ' Without the billingeditinvoice right, only the assigned approver may use the page, and
      ' only at status 1, 3 or 4. For example, status 2 or 5 closes the window. ClearForm sets the
      ' approver to the current user, so new worksheets pass this check.
      If mlApprover <> s.UserKey Then
        AddCloseScript()
        Exit Sub
      Else
        If miStatus > 4 Or miStatus = 2 Then
          AddCloseScript()
          Exit Sub
        End If
      End If
    End If
    ' Child worksheets get no advance bill list; only masters and standalone worksheets do. The
    ' child grid is only filled for masters.
    If miParentWorksheet = 1 Then GetList()
    If miParentWorksheet = 1 Or mlParentWorksheetKey = 0 Then GetAdvanceBill()

    With ctlFormTabs
      .Theme = mlTheme
      Select Case miSource
        Case 0  'Regular list - editing
          .CCSection = GALTEVIO.Framework.Controls.CCSection.Billing
          .AddCrumb("Edit Worksheet", "")
        Case 1 'Review page
          .CCSection = GALTEVIO.Framework.Controls.CCSection.Billing
          .AddCrumb("Review Worksheet", "")
        Case 2 'approve page
          .CCSection = GALTEVIO.Framework.Controls.CCSection.Billing
          .AddCrumb("Approve Worksheet", "")
        Case 3 'Staff approval page
          .CCSection = GALTEVIO.Framework.Controls.CCSection.Staff
          Header1.Section = "staff" : Header1.PageID = "appr"
          .AddCrumb("Review Worksheet", "")
      End Select

      'add tabs
      If Not mbAddMode And miParentWorksheet = 0 And miBillingMethod < 3 Then
        ' Detail tabs appear only for saved regular worksheets with method 1 or 2. Each link
        ' passes Source and BillingKey so the detail page can return to the same list.
        .AddSelectedTab("Worksheet Settings", 80)
        Select Case miBillingMethod
          Case 1
            .AddTab("Details", u.BuildLink("worksheet_tm.aspx", "Source=" & miSource & "&BillingKey=" & mlBillingKey), 80)
          Case 2
            .AddTab("Fixed Fee", u.BuildLink("worksheet_ff.aspx", "Source=" & miSource & "&BillingKey=" & mlBillingKey), 80)
            If miAdvanceBill = 0 Then
              .AddTab("Transactions", u.BuildLink("worksheet_tm.aspx", "Source=" & miSource & "&BillingKey=" & mlBillingKey), 80)
            End If
        End Select
      End If
    End With

    ' Edit buttons are only offered before approval (status below 4). Approved or billed
    ' worksheets render read-only.
    If miStatus < 4 Then
      With ctlFormButtons
        If s.Right("billingremovefromsheet") Then
          .AddStandardButtons(mbAddMode, False)
        Else
          .AddStandardButtons(mbAddMode, True)
        End If
        .StatusMsg = msStatus
        ' Mass Change only applies to a saved master worksheet, which has children to change.
        If miParentWorksheet = 1 And Not mbAddMode Then .AddButton("Mass Change", "MassChange();")
      End With
      AddSecondButton()
    End If

    ' A worksheet marked as billed without an invoice (status 5, no invoice key) can still be
    ' deleted.
    If miStatus = 5 And mlInvoiceKey = 0 Then
      With ctlFormButtons
        .AddButton("Delete")
      End With
      AddSecondButton()
    End If


    ' Status actions for saved worksheets. At 1 or 3, the approver with the billingeditinvoice
    ' right gets Approve, and the approver without it gets Submit for Approval. Other users get
    ' Approve only with the right. At 2, Approve and Reject need the right. At 4, Unapprove is
    ' always offered. Print is always added.
    If Not mbAddMode Then
      Select Case miStatus
        Case 1, 3    'In review or rejected
          If mlApprover = s.UserKey Then
            If s.Right("billingeditinvoice") Then
              ctlFormTabs.AddAction("Approve", "Submit('Approve');", "#")
            Else
              ctlFormTabs.AddAction("Submit for Approval", "Submit('SubmitForApproval');", "#")
            End If
          Else
            If s.Right("billingeditinvoice") Then ctlFormTabs.AddAction("Approve", "Submit('Approve');", "#")
          End If
        Case 2    'Submitted for approval
          If s.Right("billingeditinvoice") Then
            ctlFormTabs.AddAction("Approve", "Submit('Approve');", "#")
            ctlFormTabs.AddAction("Reject", "Submit('Reject');", "#")
          End If
        Case 4    'Approved
          ctlFormTabs.AddAction("Unapprove", "Submit('Unapprove');", "#")
      End Select
      ctlFormTabs.AddAction("Print", "OpenPrintPopup();", "#")
    End If


    ' These hidden fields carry state to ReadForm on the next postback under the same names.
    ' Fields written only outside add mode are left for ReadForm to default, or for the visible
    ' inputs to supply.
    AddField("AddMode", mbAddMode)
    AddField("BillingKey", mlBillingKey)
    AddField("BillingID", mlBillingID)
    AddField("Status", miStatus)
    If Not mbAddMode Then AddField("ParentWorksheet", miParentWorksheet)
    AddField("ParentWorksheetKey", mlParentWorksheetKey)
    AddField("ParentBillingID", msParentBillingID)
    AddField("ChildBillingKeys", msChildBillingKeys)
    AddField("NewKeys", "")
    AddField("Entity", msEntity)
    AddField("EntityKey", mlEntityKey)
    AddField("Source", miSource)
    AddField("TotalToBill", mdTotalToBill)
    AddField("InvoiceKey", mlInvoiceKey)
    AddField("GLCompanyName", msGLCompanyName)
    AddField("InvoiceNumber", msInvoiceNumber)
    AddField("MasterEntityName", msMasterEntityName)
    AddField("MasterEntity", msMasterEntity)
    AddField("FixedFeeDisplay", miFixedFeeDisplay)
    AddField("FixedFeeCalcMethod", miFixedFeeCalcMethod)
    AddField("FixedFeeGroupByBI", miFixedFeeGroupByBI)
    If Not mbAddMode Then
      AddField("BillingMethod", miBillingMethod)
      AddField("ProjectBillingMethod", miProjectBillingMethod)
      AddField("ClientID", msClientID)
      AddField("ProjectNumber", msProjectNumber)
      AddField("DueDate", mdteDueDate)
      AddField("RetainerTitle", msRetainerTitle)
      AddField("BillingGroupCode", msBillingGroupCode)
      AddField("BillingGroupKey", mlBillingGroupKey)
    End If
    If Not (mbAddMode And miParentWorksheet = 1) Then AddField("GLCompanyKey", mlGLCompanyKey)
    ' CurrencyID travels in a hidden field only when the currency dropdown is not shown, so
    ' exactly one of the two posts it.
    If Not bShowCurrencyDD() Then AddField("CurrencyID", msCurrencyID)

  End Sub

  ''' <summary>
  ''' Resets every field to the defaults for a new worksheet. The class comes from the company's
  ''' DefaultClassKey preference, the approver is the current user and the status is 1 (In Review).
  ''' The due date is today plus the session's WS_DaysToReview, defaulting to 7, so with no session
  ''' value it is 7 days from today.
  ''' </summary>
  Private Sub ClearForm()

    mlBillingKey = 0
    msClientID = ""
    mlBillingID = 0
    miBillingMethod = 0
    miProjectBillingMethod = 0
    mlProjectKey = 0
    mlClassKey = u.OverrideNull(f.GetPreference(s.CompanyKey, "DefaultClassKey"), 0)
    If mlClassKey > 0 Then
      msClassID = f.GetClassID(mlClassKey)
    End If
    msInvoiceComment = ""
    msWorkSheetComment = ""
    msApprovalComments = ""
    miStatus = 1
    miParentWorksheet = 0
    mlParentWorksheetKey = 0
    mlSalesTaxKey = 0
    mlSalesTax2Key = 0
    mlTermsKey = 0
    miDefaultARLineFormat = 0
    msDefaultSalesAccountNumber = ""
    miFixedFeeDisplay = 0
    miFixedFeeCalcMethod = 0
    miFixedFeeGroupByBI = 0
    msParentBillingID = ""
    miAdvanceBill = 0
    mcRetainerAmount = 0
    msRetainerDescription = ""
    mlApprover = s.UserKey
    msEntity = "Client"
    miDaysToReview = CInt(s.Session("WS_DaysToReview", 7))
    mdteDueDate = Today.AddDays(miDaysToReview).ToShortDateString

    mdTotalToBill = 0
    mlPrimaryContactKey = 0
    mlAddressKey = 0
    msProjectNumber = ""
    mlInvoiceKey = 0
    mlGLCompanyKey = 0
    mlOfficeKey = 0
    msGLCompanyName = ""
    msInvoiceNumber = ""
    mlLayoutKey = 0
    msMasterEntity = ""
    msMasterEntityName = ""
    msBillingGroupCode = ""
    mlBillingGroupKey = 0
    msCurrencyID = ""

  End Sub


  ''' <summary>
  ''' Rebuilds page state from the posted form. Numeric fields fall back to the second argument when
  ''' blank. Client, project and billing group keys are then resolved from the codes the user typed.
  ''' </summary>
  Private Sub ReadForm()

    GetButton("Save", "CommandButton")

    mlBillingKey = u.OverrideBlank(Request.Form("BillingKey"), 0)
    mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False)
    mlInvoiceKey = u.OverrideBlank(Request.Form("InvoiceKey"), 0)
    msClientID = u.OverrideBlank(Request.Form("ClientID"))
    msProjectNumber = u.OverrideBlank(Request.Form("ProjectNumber"))
    mlBillingID = u.OverrideBlank(Request.Form("BillingID"), 0)
    ' BillingMethod is only written as a hidden field outside add mode, so a new worksheet
    ' defaults to 1 here unless the form posts its own value.
    miBillingMethod = CInt(u.OverrideBlank(Request.Form("BillingMethod"), 1))
    miProjectBillingMethod = CInt(u.OverrideBlank(Request.Form("ProjectBillingMethod"), 0))
    msProjectNumber = u.OverrideBlank(Request.Form("ProjectNumber"))
    msRetainerTitle = u.OverrideBlank(Request.Form("RetainerTitle"))
    msClassID = u.OverrideBlank(Request.Form("ClassID"))
    msInvoiceComment = u.OverrideBlank(Request.Form("InvoiceComment"))
    msWorkSheetComment = u.OverrideBlank(Request.Form("WorkSheetComment"))
    msApprovalComments = u.OverrideBlank(Request.Form("ApprovalComments"))
    miStatus = CInt(u.OverrideBlank(Request.Form("Status"), 1))
    miParentWorksheet = CInt(u.OverrideBlank(Request.Form("ParentWorksheet"), 0))
    mlParentWorksheetKey = u.OverrideBlank(Request.Form("ParentWorksheetKey"), 0)
    mlSalesTaxKey = u.OverrideBlank(Request.Form("SalesTaxKey"), 0)
    mlSalesTax2Key = u.OverrideBlank(Request.Form("SalesTax2Key"), 0)
    mlTermsKey = u.OverrideBlank(Request.Form("TermsKey"), 0)
    miDefaultARLineFormat = CInt(u.OverrideBlank(Request.Form("DefaultARLineFormat"), 0))
    msDefaultSalesAccountNumber = u.OverrideBlank(Request.Form("DefaultSalesAccountNumber"))
    miFixedFeeDisplay = CInt(u.OverrideBlank(Request.Form("FixedFeeDisplay"), 0))
    miFixedFeeCalcMethod = CInt(u.OverrideBlank(Request.Form("FixedFeeCalcMethod"), 0))
    miFixedFeeGroupByBI = CInt(u.OverrideBlank(Request.Form("FixedFeeGroupByBI"), 0))
    msParentBillingID = u.OverrideBlank(Request.Form("ParentBillingID"))
    miAdvanceBill = u.OverrideBlank(Request.Form("AdvanceBill"), 0)
    mcRetainerAmount = u.OverrideBlank(Request.Form("RetainerAmount"), 0, "The Retainer amount is not a valid number", 2)
    msRetainerDescription = u.OverrideBlank(Request.Form("RetainerDescription"))
    mlApprover = u.OverrideBlank(Request.Form("Approver"), 0)
    ' Converted to a system-format date string before ValidateForm and Insert read it.
    mdteDueDate = u.ToSystemDate(Request.Form("DueDate"))
    mlRetainerKey = u.OverrideBlank(Request.Form("RetainerKey"), 0)
    mlGLCompanyKey = u.OverrideBlank(Request.Form("GLCompanyKey"), 0)
    mlOfficeKey = u.OverrideBlank(Request.Form("OfficeKey"), 0)
    msGLCompanyName = u.OverrideBlank(Request.Form("GLCompanyName"), "")
    msInvoiceNumber = u.OverrideBlank(Request.Form("InvoiceNumber"), "")


    ' A typed client ID wins. Otherwise the client is taken from the typed project's record, and
    ' stays unchanged if the project is invalid.
    If msClientID.Length > 0 Then
      mlClientKey = f.ValidClient(s.CompanyKey, msClientID, 1, -1)
    Else
      If msProjectNumber.Length > 0 Then
        mlProjectKey = f.ValidProject(s.CompanyKey, msProjectNumber, s.UserKey, ProjectActiveStatus.All, -1, 1, 0)
        If mlProjectKey > 0 Then
          Dim dr As DataRow = f.GetProjectRow(mlProjectKey)
          mlClientKey = u.OverrideNull(dr.Item("ClientKey"), 0)
        End If
      End If
    End If

    mlPrimaryContactKey = u.OverrideBlank(Request.Form("PrimaryContactKey"), 0)
    mlAddressKey = u.OverrideBlank(Request.Form("AddressKey"), 0)
    mlLayoutKey = u.OverrideBlank(Request.Form("LayoutKey"), 0)
    msMasterEntity = u.OverrideBlank(Request.Form("MasterEntity"), "")
    msMasterEntityName = u.OverrideBlank(Request.Form("MasterEntityName"), "")

    msBillingGroupCode = u.OverrideBlank(Request.Form("BillingGroupCode"), "")
    ' On a saved worksheet the key comes from the hidden field. For a new one, ValidateForm looks
    ' it up from the code instead.
    If Not mbAddMode Then mlBillingGroupKey = u.OverrideBlank(Request.Form("BillingGroupKey"), 0)


    mdTotalToBill = u.OverrideBlank(Request.Form("TotalToBill"), 0, "", 2)

    msCurrencyID = u.OverrideBlank(Request.Form("CurrencyID"), "")

  End Sub


  ''' <summary>
  ''' Records each problem through u.ErrorAdd and returns True only when u.ErrorCount is 0. Errors
  ''' added earlier in the same request therefore also make it fail. Along the way it resolves keys
  ''' (client, project, class, sales account, billing group) that Insert and Update then send.
  ''' </summary>
  Private Function ValidateForm() As Boolean

    If mbAddMode Then

      ' A master worksheet needs a valid client. When GL company restriction is on and a GL
      ' company is chosen, the lookup is limited to that company.
      If miParentWorksheet = 1 Then
        If msClientID.Length > 0 Then
          If s.RestrictToGLCompany And mlGLCompanyKey > 0 Then
            mlClientKey = f.ValidClientRestrict(s.CompanyKey, msClientID, 1, -1, mlGLCompanyKey, s.UserKey, "transactions")
          Else
            mlClientKey = f.ValidClient(s.CompanyKey, msClientID, 1, -1)
          End If
          If mlClientKey = 0 Then u.ErrorAdd("The specified client is invalid")
        Else
          u.ErrorAdd("A client ID is required for a Master Worksheet")
        End If

        If s.RequireGLCompanies Then
          If mlGLCompanyKey = 0 Then u.ErrorAdd("A Company is required")
        End If
      End If


      If miParentWorksheet = 0 Then

        ' A retainer worksheet needs both a valid client and a chosen retainer.
        If miBillingMethod = 3 Then
          If msClientID.Length > 0 Then
            If s.RestrictToGLCompany And mlGLCompanyKey > 0 Then
              mlClientKey = f.ValidClientRestrict(s.CompanyKey, msClientID, 1, -1, mlGLCompanyKey, s.UserKey, "transactions")
            Else
              mlClientKey = f.ValidClient(s.CompanyKey, msClientID, 1, -1)
            End If
            If mlClientKey = 0 Then u.ErrorAdd("The specified client is invalid")
          Else
            u.ErrorAdd("A client ID is required")
          End If
          If mlRetainerKey = 0 Then u.ErrorAdd("A retainer is required")

        Else
          ' Every other regular worksheet needs a valid, billable project. A non-billable project
          ' clears the project key so it cannot be saved.
          If msProjectNumber.Length > 0 Then
            mlProjectKey = f.ValidProject(s.CompanyKey, msProjectNumber, s.UserKey, ProjectActiveStatus.All, -1, 1, 0)
            If mlProjectKey = 0 Then
              u.ErrorAdd("The specified project is invalid")
            Else
              Dim drProject As DataRow = f.GetProjectRow(mlProjectKey)
              If Not drProject Is Nothing Then
                miNonBillable = u.OverrideNull(drProject("NonBillable"), 0)
                If miNonBillable = 1 Then
                  u.ErrorAdd("This project is non billable")
                  mlProjectKey = 0
                End If
              End If
            End If
          Else
            u.ErrorAdd("A project number is required for a Billing Worksheet")
          End If
        End If

      End If

      ' The due date is only checked in add mode. A due date of today gives a DateDiff of 0 and
      ' passes; yesterday gives -1 and fails.
      If u.Required(mdteDueDate, "A Due Date is required") Then
        If u.ValidateDate(mdteDueDate, "The Due Date is not a valid date") Then
          If DateDiff(DateInterval.Day, Today, CDate(mdteDueDate)) < 0 Then u.ErrorAdd("The Due Date must be after today ")
        End If
      End If
    End If


    If msClassID.Length > 0 Then
      mlClassKey = f.ValidClassID(s.CompanyKey, msClassID)
      If mlClassKey = 0 Then u.ErrorAdd("The specified class ID is invalid")
    Else
      ' Child worksheets (nonzero parent key) are exempt from the company's class requirement.
      If mlParentWorksheetKey = 0 And s.RequireClasses Then
        u.ErrorAdd("A Class ID is required")
      End If
    End If

    ' Only saved worksheets that are not children must name a valid default sales account; its key
    ' is resolved here for Update.
    If Not mbAddMode Then
      If mlParentWorksheetKey = 0 Then
        If msDefaultSalesAccountNumber.Length > 0 Then
          mlDefaultSalesAccountKey = f.ValidGLAccount(s.CompanyKey, msDefaultSalesAccountNumber, 0, False, , s.UserKey)
          If mlDefaultSalesAccountKey = 0 Then u.ErrorAdd("The Default Sales Account is not valid")
        Else
          u.ErrorAdd("A Default Sales Account is required")
        End If
      End If
    End If

    ' Masters are saved with method 0, so GetEntity picks Client unless a billing group overrides
    ' it in Insert.
    If miParentWorksheet = 1 Then miBillingMethod = 0

    If mlApprover = 0 Then u.ErrorAdd("An review person is required")

    If miBillingMethod = 2 And mlOfficeKey = 0 And s.RequireOffices Then
      u.ErrorAdd("An Office is required")
    End If

    ' Format 9 depends on a layout. Without one it falls back to 8, which LineFormatDD also labels
    ' as a Billing Item and Item format.
    If miDefaultARLineFormat = 9 And mlLayoutKey = 0 Then
      miDefaultARLineFormat = 8
    End If

    msBillingGroupCode = RTrim(LTrim(msBillingGroupCode))
    ' A retainer worksheet, or one whose project bills as a retainer, cannot carry a billing group
    ' code.
    If (miBillingMethod = 3 Or miProjectBillingMethod = 3) And msBillingGroupCode.Length > 0 Then
      u.ErrorAdd("The Billing Group Code is not valid for retainers. Retainers have their own grouping methods")
    End If
    ' The billing group is only looked up for new worksheets and only when nothing has failed yet.
    ' An invalid code adds a final error.
    If mbAddMode And Len(msBillingGroupCode) > 0 And u.ErrorCount = 0 Then
      mlBillingGroupKey = f.ValidBillingGroup(s.CompanyKey, msBillingGroupCode, 0, -1, mlGLCompanyKey, s.UserKey, "transactions")
      If mlBillingGroupKey = 0 Then
        u.ErrorAdd("The billing group code you selected is invalid")
      End If
    End If


    If u.ErrorCount > 0 Then
      Return False
    Else
      Return True
    End If

  End Function


  ''' <summary>
  ''' Drops the posted edits by reloading the stored worksheet.
  ''' </summary>
  Private Sub Cancel()
    GetData()
  End Sub


  ''' <summary>
  ''' Re-reads the stored worksheet and applies the same approver and status rule as Page_Load. It
  ''' returns True when the record is not found, leaving that case to the command that follows. It
  ''' also overwrites miStatus with the stored value.
  ''' </summary>
  Private Function CheckStoredAccess() As Boolean
    Dim drStored As DataRow

    d.RemoveParameters()
    d.AddParameter("@BillingKey", SqlDbType.Int, 16, mlBillingKey)
    drStored = d.ExecuteDataRow("sptBillingGet")

    If Not d.Populated Or drStored Is Nothing Then Return True

    miStatus = u.OverrideNull(drStored("Status"), 0)

    If s.Right("billingeditinvoice") Then Return True
    If CLng(u.OverrideNull(drStored("Approver"), 0)) <> s.UserKey Then Return False
    If miStatus > 4 Or miStatus = 2 Then Return False
    Return True
  End Function


  ''' <summary>
  ''' Loads every field from the stored worksheet for mlBillingKey. If the read fails, the form is
  ''' cleared and the data layer's errors are shown.
  ''' </summary>
  Private Sub GetData()

    d.RemoveParameters()
    d.AddParameter("@BillingKey", SqlDbType.Int, 16, mlBillingKey)

    row = d.ExecuteDataRow("sptBillingGet")

    If Not d.Populated Then
      ClearForm()
      msErrors = d.ErrorsHTML
      Exit Sub
    End If

    mlBillingKey = u.OverrideNull(row("BillingKey"), 0)
    mlClientKey = u.OverrideNull(row("ClientKey"), 0)
    msClientID = u.OverrideNull(row("ClientID"))
    mlBillingID = u.OverrideNull(row("BillingID"), 0)
    miBillingMethod = u.OverrideNull(row("BillingMethod"), 0)
    miProjectBillingMethod = u.OverrideNull(row("ProjectBillingMethod"), 0)
    msProjectNumber = u.OverrideNull(row("ProjectNumber"))
    msClassID = u.OverrideNull(row("ClassID"))
    msInvoiceComment = u.OverrideNull(row("InvoiceComment"))
    msWorkSheetComment = u.OverrideNull(row("WorkSheetComment"))
    msApprovalComments = u.OverrideNull(row("ApprovalComments"))
    miStatus = u.OverrideNull(row("Status"), 0)
    miParentWorksheet = u.OverrideNull(row("ParentWorksheet"), 0)
    mlParentWorksheetKey = u.OverrideNull(row("ParentWorksheetKey"), 0)
    mlSalesTaxKey = u.OverrideNull(row("SalesTaxKey"), 0)
    mlSalesTax2Key = u.OverrideNull(row("SalesTax2Key"), 0)
    mlTermsKey = u.OverrideNull(row("TermsKey"), 0)
    miDefaultARLineFormat = u.OverrideNull(row("DefaultARLineFormat"), 0)
    msDefaultSalesAccountNumber = u.OverrideNull(row("DefaultSalesAccountNumber"))
    miFixedFeeDisplay = u.OverrideNull(row("FixedFeeDisplay"), 0)
    ' A missing fixed fee calculation method becomes -1, which Update also uses as its fallback.
    miFixedFeeCalcMethod = u.OverrideNull(row("FixedFeeCalcMethod"), -1)
    miFixedFeeGroupByBI = u.OverrideNull(row("FixedFeeGroupByBI"), 0)
    msParentBillingID = u.OverrideNull(row("ParentBillingID"))
    msEntity = u.OverrideNull(row("Entity"))
    mlEntityKey = u.OverrideNull(row("EntityKey"), 0)
    miAdvanceBill = u.OverrideNull(row("AdvanceBill"), 0)
    mcRetainerAmount = u.OverrideNull(row("RetainerAmount"), 0, 2)
    msRetainerDescription = u.OverrideNull(row("RetainerDescription"))
    mlApprover = u.OverrideNull(row("Approver"), 0)
    mdteDueDate = u.OverrideNull(row("DueDate"))
    mlGLCompanyKey = u.OverrideNull(row("GLCompanyKey"), 0)
    mlOfficeKey = u.OverrideNull(row("OfficeKey"), 0)
    msGLCompanyName = u.OverrideNull(row("GLCompanyname"), "")
    msInvoiceNumber = u.OverrideNull(row("InvoiceNumber"), "")

    ' The retainer key is read from EntityKey. For retainer worksheets only the title is
    ' refreshed, keeping the stored amount and description.
    mlRetainerKey = u.OverrideNull(row("EntityKey"), 0)
    If mlRetainerKey > 0 And miBillingMethod = 3 Then
      GetRetainerInfo(False)
    End If

    ' For example, labor 1000 + expenses 250 + fixed fee 500 gives 1750.
    mdTotalToBill = u.OverrideNull(row("LaborTotal"), 0, 2) + u.OverrideNull(row("ExpenseTotal"), 0, 2) + u.OverrideNull(row("FFTotal"), 0, 2)
    mlPrimaryContactKey = u.OverrideNull(row("PrimaryContactKey"), 0)
    mlAddressKey = u.OverrideNull(row("AddressKey"), 0)

    mlInvoiceKey = u.OverrideNull(row("InvoiceKey"), 0)

    mlLayoutKey = u.OverrideNull(row("LayoutKey"), 0)
    msMasterEntity = u.OverrideNull(row("MasterEntity"), "")
    msMasterEntityName = u.OverrideNull(row("MasterEntityName"), "")

    msBillingGroupCode = u.OverrideNull(row("BillingGroupCode"), "")
    mlBillingGroupKey = u.OverrideNull(row("BillingGroupKey"), 0)

    msCurrencyID = u.OverrideNull(row("CurrencyID"), "")

  End Sub


  ''' <summary>
  ''' Saves only the settings that may change after creation; client, project and billing method are
  ''' fixed once the worksheet exists. The stored procedure's negative return codes become user
  ''' errors. On success the worksheet is reloaded and the advance bill selections are saved.
  ''' </summary>
  Private Sub Update()

    If ValidateForm() Then

      d.RemoveParameters()
      d.AddParameter("@BillingKey", SqlDbType.Int, 16, mlBillingKey)
      d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(mlClassKey, 0))
      d.AddParameter("@InvoiceComment", u.DBValue(msInvoiceComment))
      d.AddParameter("@WorkSheetComment", SqlDbType.Text, Integer.MaxValue, u.DBValue(msWorkSheetComment))
      d.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, u.DBValue(mlSalesTaxKey, 0))
      d.AddParameter("@SalesTax2Key", SqlDbType.Int, 16, u.DBValue(mlSalesTax2Key, 0))
      d.AddParameter("@TermsKey", SqlDbType.Int, 16, u.DBValue(mlTermsKey))
      d.AddParameter("@DefaultARLineFormat", SqlDbType.SmallInt, 16, u.DBValue(miDefaultARLineFormat))
      d.AddParameter("@DefaultSalesAccountKey", SqlDbType.Int, 16, u.DBValue(mlDefaultSalesAccountKey, 0))
      d.AddParameter("@AdvanceBill", SqlDbType.SmallInt, 16, miAdvanceBill)
      d.AddParameter("@RetainerAmount", SqlDbType.Money, 16, mcRetainerAmount)
      d.AddParameter("@RetainerDescription", SqlDbType.VarChar, 1500, u.DBValue(msRetainerDescription))
      d.AddParameter("@Approver", SqlDbType.Int, 16, mlApprover)
      d.AddParameter("@PrimaryContactKey", SqlDbType.Int, 16, u.DBValue(mlPrimaryContactKey, 0))
      d.AddParameter("@AddressKey", SqlDbType.Int, 16, u.DBValue(mlAddressKey, 0))
      d.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, u.DBValue(mlGLCompanyKey, 0))
      d.AddParameter("@OfficeKey", SqlDbType.Int, 16, u.DBValue(mlOfficeKey, 0))
      d.AddParameter("@LayoutKey", SqlDbType.Int, 16, u.DBValue(mlLayoutKey, 0))
      d.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, msCurrencyID)
      d.AddParameter("@FixedFeeDisplay", SqlDbType.SmallInt, 16, u.DBValue(miFixedFeeDisplay, 0))
      d.AddParameter("@FixedFeeCalcMethod", SqlDbType.SmallInt, 16, u.DBValue(miFixedFeeCalcMethod, -1))
      d.AddParameter("@FixedFeeGroupByBI", SqlDbType.TinyInt, 16, u.OverrideBlank(miFixedFeeGroupByBI, 0))
      d.ExecNonQuery("sptBillingUpdate")

      If d.ReturnValue < 0 Then
        Select Case d.ReturnValue
          Case -1 'ADVANCE BILL ERROR
            u.ErrorAdd("You can not make a billing worksheet an advance bill if it has transactions tied to the worksheet")
          Case -2
            u.ErrorAdd("A worksheet for this project already exists. It must stay as an advance billing.")
            ' Return -2 forces the flag back to advance bill so the redisplayed form matches the
            ' stored state.
            miAdvanceBill = 1
          Case -3
            u.ErrorAdd("This master worksheet is linked to regular worksheets. The currency cannot be changed")
        End Select
      Else
        mbAddMode = False

        msStatus = "(Updated)"
        ' A worksheet that is not an advance bill drops all of its stored payment rows before
        ' SaveAdvanceBill re-applies the checked invoices.
        If miAdvanceBill = 0 Then
          d.RemoveParameters()
          d.AddParameter("@BillingKey", SqlDbType.Int, 16, mlBillingKey)
          d.ExecNonQuery(CommandType.Text, "DELETE FROM tBillingPayment WHERE BillingKey = @BillingKey", True)
        End If

        GetData()

        ' Runs after GetData so the parent flags reflect the stored record. It is skipped for
        ' children and whenever an error was raised.
        If (miParentWorksheet = 1 Or mlParentWorksheetKey = 0) And u.ErrorCount = 0 Then SaveAdvanceBill()
      End If

    End If

  End Sub


  ''' <summary>
  ''' Creates the worksheet after validation. It remembers the due date offset in the session and
  ''' picks the billing entity from the method. When a billing group code is set, a master bills the
  ''' group directly, while a regular worksheet keeps its own entity and records the group
  ''' separately. A negative return keeps the page in add mode with a matching error.
  ''' </summary>
  Private Sub Insert()

    Dim sEntity As String = ""
    Dim lEntityKey As Long
    Dim sGroupEntity As String = ""
    Dim lGroupEntityKey As Long


    If ValidateForm() Then

      ' For example, a due date 10 days out stores 10, so the next ClearForm defaults to the same
      ' offset.
      miDaysToReview = DateDiff(DateInterval.Day, Today, CDate(mdteDueDate))
      s.SetValue("WS_DaysToReview", miDaysToReview)
      sEntity = GetEntity()
      lEntityKey = GetEntityKey()

      If msBillingGroupCode.Length > 0 Then
        If miParentWorksheet = 1 Then
          sEntity = "BillingGroup"
          lEntityKey = mlBillingGroupKey
        Else
          sGroupEntity = "BillingGroup"
          lGroupEntityKey = mlBillingGroupKey
        End If
      End If

      d.RemoveParameters()
      d.AddParameter("@CompanyKey", SqlDbType.Int, 16, s.CompanyKey)
      d.AddParameter("@ClientKey", SqlDbType.Int, 16, u.DBValue(mlClientKey, 0))
      d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(mlProjectKey, 0))
      d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(mlClassKey, 0))
      d.AddParameter("@BillingMethod", SqlDbType.SmallInt, 16, miBillingMethod)
      d.AddParameter("@WorkSheetComment", SqlDbType.Text, Integer.MaxValue, u.DBValue(msWorkSheetComment))
      d.AddParameter("@InvoiceComment", SqlDbType.VarChar, 500, u.DBValue(msInvoiceComment))
      d.AddParameter("@ParentWorksheet", SqlDbType.TinyInt, 16, miParentWorksheet)
      d.AddParameter("@ParentWorksheetKey", SqlDbType.Int, 16, u.DBValue(mlParentWorksheetKey, 0))
      d.AddParameter("@Entity", SqlDbType.VarChar, 50, sEntity)
      d.AddParameter("@EntityKey", SqlDbType.Int, 16, lEntityKey)
      ' Masters never carry a group entity, because any billing group already became their main
      ' entity above.
      If miParentWorksheet = 1 Then
        d.AddParameter("@GroupEntity", SqlDbType.VarChar, 50, DBNull.Value)
        d.AddParameter("@GroupEntityKey", SqlDbType.Int, 16, DBNull.Value)
      Else
        d.AddParameter("@GroupEntity", SqlDbType.VarChar, 50, u.DBValue(sGroupEntity))
        d.AddParameter("@GroupEntityKey", SqlDbType.Int, 16, u.DBValue(lGroupEntityKey, 0))
      End If
      d.AddParameter("@RetainerAmount", SqlDbType.Money, 16, mcRetainerAmount)
      d.AddParameter("@RetainerDescription", SqlDbType.VarChar, 1500, u.DBValue(msRetainerDescription))
      d.AddParameter("@Approver", SqlDbType.Int, 16, mlApprover)
      d.AddParameter("@AdvanceBill", SqlDbType.SmallInt, 16, miAdvanceBill)
      d.AddParameter("@ThruDate", SqlDbType.DateTime, 16, DBNull.Value)
      d.AddParameter("@DueDate", SqlDbType.DateTime, 16, mdteDueDate)
      d.AddParameter("@DefaultAsOfDate", SqlDbType.DateTime, 16, DBNull.Value)
      d.AddParameter("@PrimaryContactKey", SqlDbType.Int, 16, u.DBValue(mlPrimaryContactKey, 0))
      d.AddParameter("@AddressKey", SqlDbType.Int, 16, u.DBValue(mlAddressKey, 0))
      d.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, u.DBValue(mlGLCompanyKey, 0))
      d.AddParameter("@OfficeKey", SqlDbType.Int, 16, u.DBValue(mlOfficeKey, 0))
      d.AddParameter("@LayoutKey", SqlDbType.Int, 16, u.DBValue(mlLayoutKey, 0))
      d.AddParameter("@UserKey", SqlDbType.Int, 16, u.DBValue(s.UserKey))
      d.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, msCurrencyID)
      d.AddIdentity("@oIdentity")
      d.ExecNonQuery("sptBillingInsert")

      If d.ErrorCount = 0 Then

        If d.ReturnValue < 0 Then

          If d.ReturnValue = -1 Then u.ErrorAdd("There is no client specified")
          If d.ReturnValue = -2 Then u.ErrorAdd("An unbilled billing worksheet already exists for this project")
          If d.ReturnValue = -3 Then u.ErrorAdd("An unbilled billing worksheet already exists for this retainer")
          If d.ReturnValue = -4 Then u.ErrorAdd("There is no company specified on the project")
          If d.ReturnValue = -5 Then u.ErrorAdd("There is no company specified on the retainer")
          If d.ReturnValue = -6 Then u.ErrorAdd("An office is required")

          mbAddMode = True

        Else
          mlBillingKey = d.GetIdentity("@oIdentity")
          mbAddMode = False

          msStatus = "(Added)"
          GetData()

        End If

        ' New fixed fee worksheets are also linked to their schedule. This is skipped when the
        ' insert failed and no key was returned.
        If mlBillingKey > 0 And miBillingMethod = 2 Then
          'If Fixed Fee WS, then more processing
          d.RemoveParameters()
          d.AddParameter("@BillingKey", mlBillingKey)
          d.ExecNonQuery(CommandType.StoredProcedure, "spBillingLinkToSchedule", True)
        End If

      End If

    End If
  End Sub


  ''' <summary>
  ''' Deletes the stored worksheet. A negative return code keeps the page open with an error;
  ''' success closes the window.
  ''' </summary>
  Private Sub Delete()

    d.RemoveParameters()
    d.AddParameter("@BillingKey", SqlDbType.Int, 16, mlBillingKey)
    d.ExecNonQuery("sptBillingDelete")

    If d.ErrorCount = 0 Then
      If d.ReturnValue < 0 Then
        u.ErrorAdd("This value could not be deleted")
        mbAddMode = False
      Else
        AddCloseScript()
      End If
    End If
  End Sub

  ''' <summary>
  ''' Reads the retainer for mlRetainerKey. With bUpdateAll False only the title is set (the GetData
  ''' case); with True the description, amount per period and GL company are also copied (the
  ''' ChangeRetainer case). If no row is found, nothing changes.
  ''' </summary>
  Private Sub GetRetainerInfo(ByVal bUpdateAll As Boolean)
    Dim row As DataRow

    d.RemoveParameters()
    d.AddParameter("@RetainerKey", SqlDbType.Int, 16, mlRetainerKey)

    row = d.ExecuteDataRow(CommandType.StoredProcedure, "sptRetainerGet")
    If Not row Is Nothing Then
      msRetainerTitle = u.OverrideNull(row("Title"), "")
      If bUpdateAll Then
        msRetainerDescription = u.OverrideNull(row("Description"), "")
        mcRetainerAmount = u.OverrideNull(row("AmountPerPeriod"), 0, 2)
        mlGLCompanyKey = u.OverrideNull(row("GLCompanyKey"), 0)
      End If
    End If
  End Sub


  ''' <summary>
  ''' Maps the billing method to the entity name sent to sptBillingInsert. Any other code falls off
  ''' the end and returns Nothing.
  ''' </summary>
  Private Function GetEntity() As String

    Select Case miBillingMethod
      Case 0
        Return "Client"
      Case 1
        Return "Project"
      Case 2
        Return "Project"
      Case 3
        Return "Retainer"
    End Select

  End Function

  ''' <summary>
  ''' Returns the key that matches GetEntity's choice for the same method code. Any other code
  ''' returns 0.
  ''' </summary>
  Private Function GetEntityKey() As Long

    Select Case miBillingMethod
      Case 0
        Return mlClientKey
      Case 1
        Return mlProjectKey
      Case 2
        Return mlProjectKey
      Case 3
        Return mlRetainerKey
    End Select

  End Function

  ''' <summary>
  ''' Links each worksheet key posted in NewKeys as a child of this master. For example, "12|15"
  ''' runs sptBillingAddChild twice. An empty value does nothing.
  ''' </summary>
  Protected Sub AddWorksheets()
    Dim sKeys As String = u.OverrideBlank(Request.Form("NewKeys"))
    Dim sBillings() As String
    Dim sBilling As String

    If sKeys.Length = 0 Then
      Exit Sub
    End If

    sBillings = Split(sKeys, "|")

    For Each sBilling In sBillings

      d.RemoveParameters(False)
      d.AddParameter("@BillingKey", mlBillingKey)
      d.AddParameter("@NewChildKey", sBilling)
      d.ExecNonQuery("sptBillingAddChild")

    Next sBilling


  End Sub

  ''' <summary>
  ''' Detaches the child named by the ChildKey query value. A missing key (0) skips the call.
  ''' </summary>
  Protected Sub RemoveWorksheet()
    Dim lChildKey As Long

    lChildKey = u.OverrideBlank(QS("ChildKey", False), 0)
    If lChildKey > 0 Then
      d.RemoveParameters(False)
      d.AddParameter("@BillingKey", lChildKey)
      d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey)
      d.ExecNonQuery("sptBillingRemoveChild")
    End If
  End Sub

  ''' <summary>
  ''' Moves a child within this master's order. Page_Load passes -1 for Up and 1 for Down.
  ''' </summary>
  Protected Sub MoveDetail(ByVal Direction As Int16)
    Dim lChildKey As Long

    lChildKey = u.OverrideBlank(QS("ChildKey", False), 0)
    d.RemoveParameters(False)
    d.AddParameter("@BillingKey", lChildKey)
    d.AddParameter("@ParentWorksheetKey", mlBillingKey)
    d.AddParameter("@Direction", Direction)
    d.ExecNonQuery("sptBillingMove")
  End Sub

  ''' <summary>
  ''' Saves the form first and stops on any error. Only In Review (1) or Rejected (3) worksheets
  ''' move to status 2. Return -10 means an invoice already exists. A successful change is logged,
  ''' and the worksheet is reloaded either way.
  ''' </summary>
  Protected Sub SubmitForApproval()

    If ValidateForm() Then
      Update()
    End If

    If u.ErrorCount > 0 Then Exit Sub

    If miStatus = 1 Or miStatus = 3 Then

      d.RemoveParameters()
      d.AddParameter("@BillingKey", mlBillingKey)
      d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey)
      d.AddParameter("@Status", 2)
      d.ExecNonQuery("sptBillingChangeStatus")

      If d.ReturnValue < 0 Then
        Select Case d.ReturnValue
          Case -10
            u.ErrorAdd("You can not change the status of a billing worksheet with an existing invoice")
        End Select
      Else
        f.LogEvent(s, "Billing Worksheet", mlBillingKey, "Reviewed", 0, "This billing worksheet " & mlBillingID & " was reviewed and submitted for approval.", "ID " & mlBillingID, "", 0)
      End If

      GetData()

    End If

  End Sub

  ''' <summary>
  ''' Saves the form first, then sets status 4 unless the worksheet is already billed (above 4).
  ''' Each negative return code maps to a specific error message. The worksheet is reloaded whether
  ''' the change succeeded or not.
  ''' </summary>
  Protected Sub Approve()

    If ValidateForm() Then
      Update()
    End If

    If u.ErrorCount > 0 Then Exit Sub

    If miStatus > 4 Then Exit Sub

    d.RemoveParameters()
    d.AddParameter("@BillingKey", mlBillingKey)
    d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey)
    d.AddParameter("@Status", 4)
    d.ExecNonQuery("sptBillingChangeStatus")

    If d.ReturnValue < 0 Then
      Select Case d.ReturnValue
        Case -11
          u.ErrorAdd("You must first edit a fixed fee worksheet before approving it")
        Case -1
          u.ErrorAdd("You can not apply an advance billing amount greater than the amount to bill")
        Case -10
          u.ErrorAdd("You can not change the status of a billing worksheet with an existing invoice")
        Case -2
          u.ErrorAdd("The sales tax 1 does not exist")
        Case -3
          u.ErrorAdd("The sales tax 2 does not exist")
        Case -4
          u.ErrorAdd("The default sales account does not exist")
        Case -5
          u.ErrorAdd("The Class ID does not exist")
        Case -6
          u.ErrorAdd("A Class ID is required")
        Case -7
          u.ErrorAdd("Some children worksheets are not approved")
        Case -8
          u.ErrorAdd("Some transfers are not valid and cannot be completed")
      End Select
    Else
      f.LogEvent(s, "Billing Worksheet", mlBillingKey, "Approved", mlProjectKey, "Billing worksheet " & mlBillingID & " was approved.", "ID " & mlBillingID, "", 0)
    End If

    GetData()

  End Sub

  ''' <summary>
  ''' Saves first, then moves a Sent for Approval (2) worksheet to Rejected (3). Any other status
  ''' leaves it unchanged.
  ''' </summary>
  Protected Sub Reject()

    If ValidateForm() Then
      Update()
    End If
    If u.ErrorCount > 0 Then Exit Sub

    If miStatus <> 2 Then Exit Sub

    d.RemoveParameters()
    d.AddParameter("@BillingKey", mlBillingKey)
    d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey)
    d.AddParameter("@Status", 3)
    d.ExecNonQuery("sptBillingChangeStatus")

    If d.ReturnValue < 0 Then
      Select Case d.ReturnValue
        Case -10
          u.ErrorAdd("You can not change the status of a billing worksheet with an existing invoice")
      End Select
    Else
      f.LogEvent(s, "Billing Worksheet", mlBillingKey, "Rejected", mlProjectKey, "Billing worksheet " & mlBillingID & " was rejected.", "ID " & mlBillingID, "", 0)
    End If

    GetData()

  End Sub


  ''' <summary>
  ''' Returns an Approved (4) worksheet to In Review (1) without saving the form. Return -10 means
  ''' an invoice already exists.
  ''' </summary>
  Protected Sub Unapprove()

    If miStatus <> 4 Then Exit Sub

    d.RemoveParameters()
    d.AddParameter("@BillingKey", mlBillingKey)
    d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey)
    d.AddParameter("@Status", 1)
    d.ExecNonQuery("sptBillingChangeStatus")

    If d.ReturnValue < 0 Then
      Select Case d.ReturnValue
        Case -10
          u.ErrorAdd("You can not change the status of a billing worksheet with an existing invoice")
      End Select
    Else
      f.LogEvent(s, "Billing Worksheet", mlBillingKey, "Unapproved", mlProjectKey, "Billing worksheet " & mlBillingID & " was unapproved.", "ID " & mlBillingID, "", 0)
    End If


    GetData()

  End Sub

  ''' <summary>
  ''' Builds the Regular (0) and Master (1) options with the current type selected.
  ''' </summary>
  Protected Function ParentWorksheetDD() As String
    Dim sList As String = ""

    sList = "<option value='0'>" & "Regular Worksheet" & "</option>"
    sList &= "<option value='1'>" & "Master Worksheet" & "</option>"

    sList = u.DDSetSelected(sList, miParentWorksheet)

    Return sList
  End Function

  ''' <summary>
  ''' When no GL company is chosen, the office list is requested with the extra "reports" argument.
  ''' </summary>
  Protected Function OfficeDD() As String
    If mlGLCompanyKey = 0 Then
      Return f.GetOfficeDD(s, 1, "", mlOfficeKey, mlGLCompanyKey, "reports")
    Else
      Return f.GetOfficeDD(s, 1, "", mlOfficeKey, mlGLCompanyKey)
    End If
  End Function

  Protected Function GLCompanyDD() As String
    Return f.GetGLCompanyDD(s, 1, "", mlGLCompanyKey)
  End Function

  ''' <summary>
  ''' Lists invoices that can be applied as advance billings. Before approval (status below 4) all
  ''' candidates are shown; from approval on only applied ones. The invoice keys are joined for the
  ''' Keys hidden field: for example, rows 5 and 9 give "5|9|", trimmed to "5|9".
  ''' </summary>
  Protected Function GetAdvanceBill()
    Dim sKeys As String = ""
    Dim iAppliedOnly As Int16
    Dim dv As DataView
    Dim drv As DataRowView

    If miStatus < 4 Then iAppliedOnly = 0 Else iAppliedOnly = 1

    d.RemoveParameters()
    d.AddParameter("@BillingKey", SqlDbType.Int, mlBillingKey)
    d.AddParameter("@AppliedOnly", iAppliedOnly, 0, 0)
    dv = d.ExecuteDataView("sptBillingPaymentGetList")
    If d.Populated Then

      For Each drv In dv
        sKeys = sKeys & drv("InvoiceKey") & "|"
      Next

      AppliedList.s = s
      AppliedList.Theme = mlTheme
      AppliedList.DataSource = dv
      AppliedList.DataBind()

      AddField("Keys", Left(sKeys, sKeys.Length - 1))
    End If
  End Function

  ''' <summary>
  ''' Reconciles the invoice list with the CHK_ and AMT_ fields posted for each invoice key. For
  ''' example, CHK_42 checked with AMT_42 "150" inserts 150 for invoice 42, or updates the existing
  ''' link if it is already applied. A blank or zero amount leaves the row as it is. An unchecked
  ''' applied invoice is removed. A non-numeric amount stops the loop, and rows handled earlier stay
  ''' saved.
  ''' </summary>
  Protected Function SaveAdvanceBill()
    Dim dv As DataView
    Dim drv As DataRowView
    Dim sNewAmount As String

    d.RemoveParameters()
    d.AddParameter("@BillingKey", SqlDbType.Int, mlBillingKey)
    d.AddParameter("@AppliedOnly", 0, 0, 0)
    dv = d.ExecuteDataView("sptBillingPaymentGetList")

    For Each drv In dv

      If u.OverrideBlank(Request.Form("CHK_" & drv("InvoiceKey")), 0) > 0 Then

        sNewAmount = u.OverrideBlank(Request.Form("AMT_" & drv("InvoiceKey")))

        If sNewAmount.Length > 0 Then
          If IsNumeric(sNewAmount) Then
            If sNewAmount <> 0 Then
              If drv("Applied") = 1 Then
                UpdateAB(drv("InvoiceAdvanceBillKey"), CDbl(sNewAmount))
              Else
                InsertAB(drv("InvoiceKey"), CDbl(sNewAmount))
              End If
            End If
          Else
            u.ErrorAdd("One of the applied amounts was not numeric")
            Exit For
          End If
        End If

      Else

        If drv("Applied") = 1 Then
          DeleteAB(drv("InvoiceKey"))
        End If

      End If

    Next drv

  End Function

  ''' <summary>
  ''' Applies an invoice to this worksheet as an advance billing of the given amount.
  ''' </summary>
  Protected Sub InsertAB(ByVal InvoiceKey As Long, ByVal Amount As Double)

    d.RemoveParameters()
    d.AddParameter("@BillingKey", SqlDbType.Int, mlBillingKey)
    d.AddParameter("@Entity", "INVOICE")
    d.AddParameter("@EntityKey", SqlDbType.Int, InvoiceKey)
    d.AddParameter("@Amount", SqlDbType.Money, Amount)
    d.ExecNonQuery("sptBillingPaymentInsert")

  End Sub

  ''' <summary>
  ''' Removes the link between this worksheet and the invoice. It is keyed by worksheet and invoice,
  ''' not by payment key.
  ''' </summary>
  Protected Sub DeleteAB(ByVal InvoiceKey As Long)

    d.RemoveParameters()
    d.AddParameter("@BillingKey", mlBillingKey)
    d.AddParameter("@Entity", "INVOICE")
    d.AddParameter("@EntityKey", SqlDbType.Int, InvoiceKey)
    d.ExecNonQuery("sptBillingPaymentDelete")

  End Sub

  ''' <summary>
  ''' Changes the amount of an existing link, identified by its own key (the InvoiceAdvanceBillKey
  ''' column).
  ''' </summary>
  Protected Sub UpdateAB(ByVal BillingPaymentKey As Long, ByVal Amount As Double)

    d.RemoveParameters()
    d.AddParameter("@BillingPaymentKey", BillingPaymentKey)
    d.AddParameter("@Amount", Amount)
    d.ExecNonQuery("sptBillingPaymentUpdate")

  End Sub

  ''' <summary>
  ''' Copies the client's billing address and default line format. With bAllInfo it also copies the
  ''' primary contact, and the layout when the new layout lab is on. An unknown client resets the
  ''' same fields to 0.
  ''' </summary>
  Protected Sub GetClientInfo(Optional ByVal bAllInfo As Boolean = True)
    Dim drClient As DataRow
    drClient = f.GetCompanyRow(mlClientKey)
    If Not drClient Is Nothing Then
      mlAddressKey = u.OverrideNull(drClient("BillingAddressKey"), 0)
      miDefaultARLineFormat = u.OverrideNull(drClient("DefaultARLineFormat"), 0)
      If bAllInfo Then
        If mbHasLabNewLayoutDesign Then mlLayoutKey = u.OverrideNull(drClient("LayoutKey"), 0)
        mlPrimaryContactKey = u.OverrideNull(drClient("PrimaryContact"), 0)
      End If
    Else
      mlAddressKey = 0
      miDefaultARLineFormat = 0
      If bAllInfo Then
        mlLayoutKey = 0
        mlPrimaryContactKey = 0
      End If
    End If
  End Sub

  ''' <summary>
  ''' Fills the child worksheet grid for a master and collects the child keys into
  ''' msChildBillingKeys. The edit column is hidden once the master is approved or billed. Rows are
  ''' shown in DisplayOrder.
  ''' </summary>
  Protected Function GetList()
    Dim dv As DataView
    Dim drv As DataRowView

    If miStatus >= 4 Then
      PageList.RemoveItem("edit")
    End If

    d.RemoveParameters()
    d.AddParameter("@BillingKey", mlBillingKey)
    dv = d.ExecuteDataView("sptBillingGetList")

    For Each drv In dv
      If msChildBillingKeys.Length = 0 Then
        msChildBillingKeys = u.OverrideNull(drv("BillingKey"), 0).ToString
      Else
        msChildBillingKeys &= ", " & u.OverrideNull(drv("BillingKey"), 0).ToString
      End If
    Next

    PageList.DataSource = d.ExecuteDataView("sptBillingGetList")
    PageList.Sort = "DisplayOrder"
    PageList.DataBind()

  End Function

  ''' <summary>
  ''' Builds the payment terms list for the company with the worksheet's terms selected.
  ''' </summary>
  Protected Function TermsDD() As String
    Dim sList As String

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", s.CompanyKey)

    sList = u.DDBuildDropDown(d.ExecuteDataView("spPaymentTermsGetByCompany"), "TermsDescription", "PaymentTermsKey", "")

    Return u.DDSetSelected(sList, mlTermsKey)

  End Function

  Protected Function SalesTax1DD() As String
    Return f.GetSalesTaxDD(s.CompanyKey, 1, "", mlSalesTaxKey)
  End Function

  Protected Function SalesTax2DD() As String
    Return f.GetSalesTaxDD(s.CompanyKey, 1, "", mlSalesTax2Key)
  End Function

  ''' <summary>
  ''' Status 5 is labelled Billed only when an invoice exists. Codes outside 1 to 5 return Nothing.
  ''' </summary>
  Public Function StatusName() As String

    Select Case miStatus
      Case 1
        Return "In Review"
      Case 2
        Return "Sent for Approval"
      Case 3
        Return "Rejected"
      Case 4
        Return "Approved"
      Case 5
        If mlInvoiceKey > 0 Then
          Return "Billed"
        Else
          Return "Marked as Billed, no Invoice"
        End If
    End Select


  End Function

#Region " Formatting Functions "


  ''' <summary>
  ''' Display label for miBillingMethod. Method 0, used by masters, shows as blank.
  ''' </summary>
  Protected Function BillingMethod() As String

    Select Case miBillingMethod
      Case 1
        Return "Time and Material"
      Case 2
        Return "Fixed Fee"
      Case 3
        Return "Retainer"
      Case Else
        Return ""
    End Select

  End Function


  ''' <summary>
  ''' Display label for the project's billing method, using the same codes.
  ''' </summary>
  Protected Function ProjectBillingMethod() As String

    Select Case miProjectBillingMethod
      Case 1
        Return "Time and Material"
      Case 2
        Return "Fixed Fee"
      Case 3
        Return "Retainer"
      Case Else
        Return ""
    End Select

  End Function


  ''' <summary>
  ''' Offers methods 1 to 3 only. Masters, saved with 0, match no option.
  ''' </summary>
  Protected Function BillingMethodDD() As String
    Dim sList As String

    sList = "<option value='1'>Time and Materials</option>"
    sList &= "<option value='2'>Fixed Fee</option>"
    sList &= "<option value='3'>Retainer</option>"

    Return u.DDSetSelected(sList, miBillingMethod)

  End Function


  ''' <summary>
  ''' The local s hides the page's session object s inside this function. With the new layout lab,
  ''' legacy format 3 is only listed when it is already selected, so existing worksheets still show
  ''' their setting. Title formats 11 to 13 are added when billing titles are enabled. Labels change
  ''' between regular and master worksheets.
  ''' </summary>
  Protected Function LineFormatDD() As String
    Dim s As String = ""
    If mbHasLabNewLayoutDesign Then
      If miParentWorksheet = 0 Then
        s = "<option value='0'>" & "Invoice" & "</option>"
      Else
        s = "<option value='0'>" & "Project" & "</option>"
      End If
      s &= "<option value='9'>" & "Billing Item and Item" & "</option>"
      s &= "<option value='1'>" & "Project and Task" & "</option>"
      s &= "<option value='8'>" & "Project then Billing Item and Item" & "</option>"
      s &= "<option value='2'>" & "Project and Service" & "</option>"
      s &= "<option value='14'>" & "Project and Service/Item" & "</option>"
      If miDefaultARLineFormat = 3 Then
        s &= "<option value='3'>" & "Project and Billing Item (Legacy)" & "</option>"
      End If
    Else
      If miParentWorksheet = 0 Then
        s = "<option value='0'>" & "Invoice" & "</option>"
        s &= "<option value='1'>" & "Task" & "</option>"
        s &= "<option value='2'>" & "Service" & "</option>"
        s &= "<option value='14'>" & "Service/Item" & "</option>"
        s &= "<option value='3'>" & "Billing Item" & "</option>"
        s &= "<option value='8'>" & "Billing Item and Item" & "</option>"
      Else
        s = "<option value='0'>" & "Project" & "</option>"
        s &= "<option value='1'>" & "Project and Task" & "</option>"
        s &= "<option value='2'>" & "Project and Service" & "</option>"
        s &= "<option value='14'>" & "Project and Service/Item" & "</option>"
        s &= "<option value='3'>" & "Project and Billing Item" & "</option>"
        s &= "<option value='8'>" & "Project then Billing Item and Item" & "</option>"
      End If
    End If
    If mbUseBillingTitles Then
      If miParentWorksheet = 0 Then
        s &= "<option value='11'>" & "Title" & "</option>"
        s &= "<option value='12'>" & "Title and Service" & "</option>"
        s &= "<option value='13'>" & "Service and Title" & "</option>"
      Else
        s &= "<option value='11'>" & "Project and Title" & "</option>"
        s &= "<option value='12'>" & "Project then Title and Service" & "</option>"
        s &= "<option value='13'>" & "Project then Service and Title" & "</option>"
      End If
    End If
    LineFormatDD = u.DDSetSelected(s, miDefaultARLineFormat)
  End Function

  ''' <summary>
  ''' The line format list is shown for masters and for time and material worksheets.
  ''' </summary>
  Protected Function bShowLineFormatDD() As Boolean
    Dim bShow As Boolean = False
    If miParentWorksheet = 1 Then
      bShow = True
    Else
      If miBillingMethod = 1 Then
        bShow = True
      Else
        bShow = False
      End If
    End If
    Return bShow
  End Function

  ''' <summary>
  ''' The layout list is shown for masters and for time and material or fixed fee worksheets.
  ''' </summary>
  Protected Function bShowLayoutDD() As Boolean
    Dim bShow As Boolean = False
    If miParentWorksheet = 1 Then
      bShow = True
    Else
      If miBillingMethod = 1 Or miBillingMethod = 2 Then
        bShow = True
      Else
        bShow = False
      End If
    End If
    Return bShow
  End Function

  ''' <summary>
  ''' The currency list is shown only when multi-currency is on, and only for masters whose entity
  ''' is not RetainerMaster. Otherwise Page_Load posts the currency as a hidden field.
  ''' </summary>
  Protected Function bShowCurrencyDD() As Boolean
    Dim bShow As Boolean = False
    If s.Session("MultiCurrency", 0) = 0 Then
      Return False
    End If

    If miParentWorksheet = 1 Then
      If msEntity = "RetainerMaster" Then
        bShow = False
      Else
        bShow = True
      End If
    Else
      bShow = False
    End If
    Return bShow
  End Function

  ''' <summary>
  ''' Lists billing layouts for the company. The current layout key is also passed to the stored
  ''' procedure.
  ''' </summary>
  Protected Function LayoutDD() As String
    Dim dv As DataView

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", s.CompanyKey)
    d.AddParameter("@LayoutKey", mlLayoutKey)
    d.AddParameter("@Entity", SqlDbType.VarChar, 50, "billing")
    dv = d.ExecuteDataView("sptLayoutGetDDList")

    Return u.DDSetSelected(u.DDBuildDropDown(dv, "ShortName", "LayoutKey", ""), mlLayoutKey)

  End Function

  ''' <summary>
  ''' When GL company restriction is on and a GL company is chosen, the approver list is limited to
  ''' that company.
  ''' </summary>
  Protected Function ApproverDD() As String
    If s.RestrictToGLCompany And mlGLCompanyKey > 0 Then
      ApproverDD = u.DDSetSelected(f.ActiveUserList(s.CompanyKey, , , mlApprover, mlGLCompanyKey), mlApprover)
    Else
      ApproverDD = u.DDSetSelected(f.ActiveUserList(s.CompanyKey, , , mlApprover), mlApprover)
    End If
  End Function

  ''' <summary>
  ''' Lists the company's retainers filtered to the current client and sorted by title, for example
  ''' with the filter "ClientKey = 37".
  ''' </summary>
  Protected Function RetainerDD() As String
    Dim dv As DataView
    Dim sList As String

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", s.CompanyKey)
    d.AddParameter("@RetainerKey", u.DBValue(mlRetainerKey, 0))
    dv = d.ExecuteDataView("sptRetainerGetList")
    dv.RowFilter = "ClientKey = " & mlClientKey
    dv.Sort = "Title"
    sList = u.DDBuildDropDown(dv, "Title", "RetainerKey", "")

    Return u.DDSetSelected(sList, mlRetainerKey)

  End Function

  ''' <summary>
  ''' Lists the contacts of the current client, passing the current primary contact key as well.
  ''' </summary>
  Protected Function ContactDD() As String
    Dim dv As DataView

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", mlClientKey)
    d.AddParameter("@UserKey", mlPrimaryContactKey)
    dv = d.ExecuteDataView("sptUserGetContactList")

    Return u.DDSetSelected(u.DDBuildDropDown(dv, "UserName", "UserKey", ""), mlPrimaryContactKey)

  End Function

  ''' <summary>
  ''' The address list depends on both the client and the chosen primary contact.
  ''' </summary>
  Protected Function AddressDD() As String
    Return f.GetAddressDD(mlAddressKey, mlClientKey, LIST_tUser, "Contact", mlPrimaryContactKey)
  End Function

  ''' <summary>
  ''' A blank first option lets the worksheet carry no currency, matching an empty msCurrencyID.
  ''' </summary>
  Function CurrencyDD() As String
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
    Dim sList As String = "<option value=''></option>"
    sList &= u.DDBuildDropDown(d.ExecuteDataView("sptCurrencyGetList"), "CurrencyID", "CurrencyID", True)
    Return u.DDSetSelected(sList, msCurrencyID)
  End Function
#End Region

End Class
End Namespace
