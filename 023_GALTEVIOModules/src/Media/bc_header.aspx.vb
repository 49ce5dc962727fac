' Edit page for the header of one broadcast order: it loads, validates, inserts, updates, copies
' and deletes the order, and moves it through the approval states 1 to 4. Page_Load does the
' routing. A first request loads the order with GetData, or default values with ClearForm when no
' key is given. A postback rebuilds state with ReadForm and then sends msCommandButton to one
' handler. Handlers work on the protected fields, and those fields then feed the dropdown
' builders, the action menu and the hidden fields written by AddField, which ReadForm reads back
' on the next postback. Custom fields are loaded with LoadCF before any save and written with
' UpdateCF after it.
Imports GALTEVIO.Framework

Namespace Media
''' <summary>
''' Holds the order's state between requests only through the protected fields below, which are
''' rebuilt on every request from the database, the preferences or the posted form.
''' </summary>
Public Class bc_header
  Inherits GALTEVIO.Framework.ReportPage

  Protected mlPurchaseOrderKey As Long
  Protected mlCompanyKey As Long
  Protected miPOKind As Integer = 2
  Protected mlPurchaseOrderTypeKey As Long
  Protected msPurchaseOrderNumber As String = String.Empty
  Protected mlProjectKey As Long
  Protected mlCopyProjectKey As Long
  Protected mlTaskKey As Long
  Protected mlCopyTaskKey As Long
  Protected mlItemKey As Long
  Protected mlVendorKey As Long
  Protected msContact As String = String.Empty
  ''' <summary>
  ''' Dates are held as strings: GetData copies them from the row, ReadForm converts some through
  ''' ToSystemDate, and they are passed to SmallDateTime parameters on save.
  ''' </summary>
  Protected mdteDateCreated As String = String.Empty
  Protected mdtePODate As String = String.Empty
  Protected mdteDueDate As String = String.Empty
  Protected mdteFlightStartDate As String = String.Empty
  Protected mdteFlightEndDate As String = String.Empty
  Protected miFlightInterval As Integer
  Protected msOrderedBy As String = String.Empty
  Protected mlRevision As Long
  Protected mdteApprovedDate As String = String.Empty
  Protected mlApprovedByKey As Long
  Protected msApprovalComments As String = String.Empty
  ''' <summary>
  ''' Approval state: 1 not sent, 2 sent for approval, 3 rejected, 4 approved, as StatusName maps
  ''' them; many menu and button rules test this value against 4.
  ''' </summary>
  Protected miStatus As Integer
  Protected miClosed As Integer
  Protected miPrinted As Integer
  Protected miPrintOption As Integer
  Protected miDownloaded As Integer
  Protected mdteDateAdded As String = String.Empty
  Protected mdteDateUpdated As String = String.Empty
  Protected mlLastUpdateBy As Long
  Protected mlCustomFieldKey As Long
  Protected mlHeaderTextKey As Long
  Protected mlFooterTextKey As Long
  Protected mlClassKey As Long
  Protected mlCopyClassKey As Long
  Protected mlCopyClassID As String = String.Empty
  Protected mlCompanyMediaKey As Long
  Protected msStationID As String = String.Empty
  Protected mlMediaEstimateKey As Long
  Protected mlCopyMediaEstimateKey As Long
  Protected msMediaEstimateID As String = String.Empty
  Protected msCopyMediaEstimateID As String = String.Empty
  Protected msMarketID As String = String.Empty
  Protected msMarketName As String = String.Empty
  Protected msVendorID As String = String.Empty
  Protected msVendorName As String = String.Empty
  Protected msProjectNumber As String = String.Empty
  Protected msCopyProjectNumber As String = String.Empty
  Protected msTaskID As String = String.Empty
  Protected msCopyTaskID As String = String.Empty
  Protected msItemID As String = String.Empty
  Protected msClassID As String = String.Empty
  Protected msCopyClassID As String = String.Empty
  Protected msLastUpdateBy As String = String.Empty
  Protected msPurchaseOrderType As String = String.Empty
  Protected msApprovedByName As String = String.Empty

  ''' <summary>
  ''' Net total; GetData and Approve read it from the TotalCost column, and it is compared with
  ''' s.BCLimit to decide who may approve.
  ''' </summary>
  Protected mcNetAmount As Double
  Protected mcGrossAmount As Double
  Protected mcAppliedNet As Double
  Protected mcAmountBilled As Double
  ''' <summary>
  ''' Billing basis chosen in BillAtDD: 0 Gross, 1 Net, 2 Commission Only; defaulted from the client
  ''' in GetProjectDefaults or from the estimate in GetEstimateDefaults.
  ''' </summary>
  Protected miBillAt As Short

  Protected mcAccruedBalance As Double
  ''' <summary>
  ''' Set to 1 only when GetData finds a non-null AccruedBalance, so a balance of zero can still be
  ''' shown while a null balance hides it.
  ''' </summary>
  Protected miShowAccruedBalance As Short

  Protected moCF As New GALTEVIO.Framework.Controls.CustomFields
  Protected SpecList As GALTEVIO.Framework.Controls.DataGrid
  Protected ContactList As GALTEVIO.Framework.Controls.DataGrid

  Protected msCustomFields As String = String.Empty
  Protected PageList As GALTEVIO.Framework.Controls.DataGrid
  Protected tblDetail As System.Web.UI.HtmlControls.HtmlTable
  ''' <summary>
  ''' Display mode as offered by OrderDisplayModeDD: 1 Net Only, 2 Gross Only, 3 Gross and Net.
  ''' </summary>
  Protected miOrderDisplayMode As Short
  ''' <summary>
  ''' Says which entity links the order to a client: 1 uses the project and 2 uses the media
  ''' estimate. It drives which field ValidateForm requires and when Prebill is allowed.
  ''' </summary>
  Protected miBCClientLink As Short
  Protected miBCPrintClientOnOrder As Short
  Protected miBilled As Short
  ''' <summary>
  ''' Starts True and is cleared by GetContactList whenever the order has at least one contact row.
  ''' </summary>
  Protected mbShowContact As Boolean = True
  Protected miBillingDetail As Short
  Protected miBillingID As Long
  Protected mlNewPurchaseOrderKey As Long
  Protected miPrintTraffic As Short
  Protected WarningBox As System.Web.UI.HtmlControls.HtmlGenericControl
  Protected mlGLCompanyKey As Long
  Protected mlEstimateGLCompanyKey As Long
  Protected mlProjectGLCompanyKey As Long
  Protected mlEstimateOfficeKey As Long
  Protected mlProjectOfficeKey As Long
  Protected msGLCompanyName As String = String.Empty
  ''' <summary>
  ''' Set when estimate defaults are applied under client link mode 2, and cleared when the estimate
  ''' lookup finds nothing.
  ''' </summary>
  Protected mbLockCompany As Boolean
  ''' <summary>
  ''' Number of lines on the order; any value above zero makes EstimateLocked return True.
  ''' </summary>
  Protected mlLineCount As Long
  ''' <summary>
  ''' Only GetData sets this; a value of 1 makes CompanyLocked return True, which decides whether
  ''' the GL company is posted back as a hidden field or read from the editable input.
  ''' </summary>
  Protected miVoucherDetail As Short
  Protected mlCompanyAddressKey As Long
  Protected msLinkID As String = String.Empty

  Protected miUseClientCosting As Short
  Protected msDescription As String

  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

  End Sub

  ''' <summary>
  ''' Runs on Init before Page_Load and only calls the empty designer initializer.
  ''' </summary>
  Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
    'CODEGEN: This method call is required by the Web Form Designer
    'Do not modify it using the code editor.
    InitializeComponent()
  End Sub

  ''' <summary>
  ''' Entry point for every request. It sets the page up, reads the order key and preferences, then
  ''' either loads or clears the order or dispatches one posted command. After that it rebuilds the
  ''' lists, tabs, buttons and hidden fields from whatever state the command left.
  ''' </summary>
  Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Dim oPrefDR As DataRow


    UsingCalendar = True
    DualModeQS = True
    InitPage("media_editbc", "")

    moCF.Session = s
    msListingPage = "bc.aspx"
    miTaskLookupRestrict = TaskRestriction.Media
    ' A missing or blank PurchaseOrderKey gives 0, and 0 is how the rest of the first-request
    ' branch recognises an add.
    mlPurchaseOrderKey = u.OverrideBlank(QS("PurchaseOrderKey", False), 0, "")

    'Determine preferences
    oPrefDR = f.GetPreferenceRow(s.CompanyKey)
    ' Both preferences fall back to 1 when the column is null, so an unset BCClientLink means
    ' orders link to clients through projects.
    miBCClientLink = u.OverrideNull(oPrefDR("BCClientLink"), 1)
    miBCPrintClientOnOrder = u.OverrideNull(oPrefDR("BCPrintClientOnOrder"), 1)

    If Not IsPostBack Then
      ' On the first request the form is built from data: defaults for a new order, or the stored
      ' order for a given key.
      If mlPurchaseOrderKey = 0 Then
        'this is an add
        ClearForm()
        ' LoadCF needs either a custom field key or a type key. A new order has no custom field
        ' key, so the type's field set can only load when the preferred default type is set.
        If mlPurchaseOrderTypeKey > 0 Then LoadCF()
        mbAddMode = True
      Else
        'this is not an add
        mbAddMode = False
        GetData()
        LoadCF()
      End If
      ' Focus is requested here for both the add and the edit case of the first request.
      SetFocus("PurchaseOrderNumber")
    Else
      'this is a postback
      ReadForm()
      LoadCF()

      Select Case msCommandButton
        Case "Save"
          ' On a successful insert, Insert saves custom fields itself and redirects, which ends
          ' the response. The UpdateCF call that follows therefore matters for updates and for
          ' inserts that stopped with errors.
          If mbAddMode Then Insert() Else Update()
          If u.ErrorCount = 0 Then UpdateCF()
        Case "New"
          ClearForm()
          mbAddMode = True
        Case "ChangeType"
          GetTypeDefaults()
          SetFocus("PurchaseOrderTypeKey")
        Case "Cancel"
          Cancel()
        Case "Delete"
          Delete()
        Case "Approve"
          Approve()
        Case "Reject"
          Reject()
        ' The order is saved first and the status changes only if saving and the custom fields
        ' raised no errors, so approvers never get an order that failed validation.
        Case "SubmitForApproval"
          Update()
          If u.ErrorCount = 0 Then UpdateCF()
          If u.ErrorCount = 0 Then SubmitForApproval()
        Case "Close"
          Close()
        Case "Reopen"
          Reopen()
        Case "Prebill"
          Prebill()
        Case "Unapprove"
          Unapprove()
        Case "Print"
          Print()
        Case "PrintTraffic"
          PrintTraffic()
        Case "ChangeProject"
          GetProjectDefaults()
          SetFocus("ProjectNumber")
        Case "ChangeStation"
          ChangeStation()
        Case "RefreshSpecs"
          ' Both refresh commands only stamp LastUpdateBy; the spec and contact lists are
          ' re-queried further down on every request anyway.
          SetLastUpdateBy()
        Case "RefreshContacts"
          SetLastUpdateBy()
        Case "ChangeEstimate"
          GetEstimateDefaults()
          SetFocus("MediaEstimateID")
        Case "Copy"
          CopyOrder()
        Case "ChangeGLCompany"
          ChangeGLCompany()
        Case "CopyProjectSelected"
          CheckCopyProject()
        Case "CopyTaskSelected"
          CheckCopyTask()
        Case "CopyChangeEstimate"
          CheckCopyChangeEstimate()
      End Select
    End If

    ' Rendered after the command so the inputs show custom field values as they stand after any
    ' save.
    msCustomFields = moCF.RenderForInput(False)

    ' The three lists are bound on every request after the command, so inserts, copies and deletes
    ' are reflected at once; with key 0 they simply return no rows.
    GetList()
    GetSpecList()
    GetContactList()

    'Set the tabstrip.
    With ctlFormTabs
      .Theme = mlTheme
      .CCSection = GALTEVIO.Framework.Controls.CCSection.Media
      .AddCrumb("Edit Order", "")
      .AddSelectedTab("Order Info", 80)
      ' The other tabs and all actions need an existing order key, so a new order shows only the
      ' Order Info tab.
      If mbAddMode = False Then
        .AddTab("Address / Instructions", u.BuildLink("bc_headeraddr.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey, False), 80, False)
        .AddTab("Line Items", u.BuildLink("bc_detail.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey, False), 80, False)
        .AddTab("Traffic", u.BuildLink("bc_traffic.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey, False), 80, False)
        .AddTab("Vendor Invoices", u.BuildLink("bc_voucher.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey, False), 80, False)
        .AddTab("Client Invoices", u.BuildLink("bc_invoice.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey, False), 80, False)
        ' Below 4 the order is not yet approved. Approve is offered when the net total is within
        ' the user's BCLimit and the user is the assigned approver. For example, net 5000 with
        ' limit 10000 and approver equal to the user shows Approve; otherwise status 1 or 3 shows
        ' Submit for Approval.
        If ((miStatus < 4)) Then
          If (mcNetAmount <= s.BCLimit And mlApprovedByKey = s.UserKey) Then
            .AddAction("Approve", "Submit('Approve');", "#")
          Else
            If (miStatus = 1 Or miStatus = 3) Then
              .AddAction("Submit for Approval", "Submit('SubmitForApproval');", "#")
            End If
          End If
          ' Reject is offered only while the order waits for approval (status 2) and the current
          ' user is its assigned approver.
          If (miStatus = 2 And mlApprovedByKey = s.UserKey) Then
            .AddAction("Reject", "Submit('Reject');", "#")
          End If
        Else
          ' An approved order can be unapproved only with the accteditanytime right and when
          ' nothing has been applied, billed or written to billing detail; Unapprove repeats the
          ' applied and billed checks on the server.
          If (s.Right("accteditanytime") And mcAppliedNet = 0 And mcAmountBilled = 0 And miBilled = 0 And miBillingDetail = 0) Then
            .AddAction("Unapprove", "Submit('Unapprove');", "#")
          End If
          If (miClosed = 0) Then
            ' Close needs an open, approved order with no billing detail; a closed order offers
            ' Reopen instead.
            If (miBillingDetail = 0 And miStatus = 4) Then
              .AddAction("Close", "Submit('Close');", "#")
            End If
          Else
            .AddAction("Reopen", "Submit('Reopen');", "#")
          End If
          ' Prebill needs the billingeditinvoice right, an unbilled order, and the linking entity
          ' for the current mode. Mode 1 needs a project number and mode 2 an estimate ID, so mode
          ' 2 with only a project shows no Prebill action.
          If (s.Right("billingeditinvoice") And miBilled = 0 And miBillingDetail = 0 And ((miBCClientLink = 1 And msProjectNumber.Length > 0) Or (miBCClientLink = 2 And msMediaEstimateID.Length > 0))) Then
            .AddAction("Prebill Order", "Submit('Prebill');", "#")
          End If
        End If
        ' Print, Print Traffic and, with the logging right, the action log are offered for every
        ' saved order whatever its status.
        .AddAction("Print", "Submit('Print');", "#")
        .AddAction("Print Traffic", "Submit('PrintTraffic');", "#")
        If s.Right("EnableLogging") Then
          .AddAction("Log", "ShowActionLog('Broadcast Order', '" & mlPurchaseOrderKey & "')", "#")
        End If
      End If
    End With
    ' Add submit buttons.
    If (miBillingDetail = 0 And miVoucherDetail = 0 And miClosed = 0) Then ctlFormButtons.AddButton(" Save ")
    ' Cancel and New are always added; Save, added just above, is withheld once the order has
    ' billing or voucher detail or is closed, and Delete below is offered only before approval.
    ctlFormButtons.AddButton("Cancel")
    ctlFormButtons.AddButton(" New ")
    If (miStatus < 4) Then ctlFormButtons.AddButton("Delete")
    AddSecondButton()


    ' These hidden fields carry state across the postback; ReadForm reads AddMode,
    ' PurchaseOrderKey and BCClientLink back first thing on the next request.
    AddField("AddMode", CStr(mbAddMode))
    AddField("PurchaseOrderKey", CStr(mlPurchaseOrderKey))
    AddField("BCClientLink", CStr(miBCClientLink))

    ' Vendor, type, status and the amounts travel as hidden fields only for saved orders, so the
    ' approval menu and the validation rules see the same values on the next postback.
    If (Not mbAddMode) Then
      AddField("VendorID", msVendorID)
      AddField("VendorKey", CStr(mlVendorKey))
      AddField("VendorName", msVendorName)
      AddField("PurchaseOrderTypeKey", CStr(mlPurchaseOrderTypeKey))
      AddField("PurchaseOrderType", msPurchaseOrderType)
      AddField("Status", CStr(miStatus))
      AddField("Closed", CStr(miClosed))
      AddField("NetAmount", CStr(mcNetAmount))
      AddField("GrossAmount", CStr(mcGrossAmount))
      AddField("AppliedNet", CStr(mcAppliedNet))
      AddField("AmountBilled", CStr(mcAmountBilled))
      AddField("Revision", CStr(mlRevision))
      AddField("Entity", "BO")
      AddField("EntityKey", CStr(mlPurchaseOrderKey))
      ' ApprovedByKey is written as a hidden field only for approved orders; for other states
      ' ReadForm gets it from whatever ApprovedByKey input the form posts.
      If (miStatus = 4) Then AddField("ApprovedByKey", CStr(mlApprovedByKey))
    End If
    ' When the company is locked its key travels in a hidden field, and ReadForm skips reading
    ' GLCompanyKey and GLCompanyName in that case.
    If CompanyLocked() Then
      AddField("GLCompanyKey", CStr(mlGLCompanyKey))
    End If

    AddField("CustomFieldKey", CStr(mlCustomFieldKey))
    AddField("Billed", CStr(miBilled))
    AddField("BillingDetail", CStr(miBillingDetail))
    AddField("BillingID", CStr(miBillingID))
    AddField("DateCreated", mdteDateCreated)
    AddField("DateUpdated", mdteDateUpdated)
    AddField("LineCount", CStr(mlLineCount))
    AddField("AccruedBalance", CStr(mcAccruedBalance))
    AddField("ShowAccruedBalance", CStr(miShowAccruedBalance))
    AddField("LinkID", msLinkID)

    AddField("UseClientCosting", CStr(miUseClientCosting))

    ' The copy targets found by CheckCopyProject, CheckCopyTask and CheckCopyChangeEstimate are
    ' carried here so that a later Copy command can use them.
    AddField("CopyProjectKey", CStr(mlCopyProjectKey))
    AddField("CopyTaskKey", CStr(mlCopyTaskKey))
    AddField("CopyMediaEstimateKey", CStr(mlCopyMediaEstimateKey))
    AddField("LastUpdateBy", msLastUpdateBy)
    AddField("MarketID", msMarketID)
    AddField("MarketName", msMarketName)

  End Sub

  ''' <summary>
  ''' Resets every field to a new order's defaults, taking several of them from the company
  ''' preference row: type, header and footer text, approver, display mode, traffic printing and
  ''' client costing.
  ''' </summary>
  Private Sub ClearForm()
    Dim oPref As DataRow = f.GetPreferenceRow(s.CompanyKey)

    miPrintTraffic = CShort(u.OverrideNull(oPref("PrintTrafficOnBC"), 0))

    mlPurchaseOrderKey = 0
    ' A new order starts with the preferred type, or 0 when none is set; Page_Load then loads that
    ' type's custom fields only when the key is above 0.
    mlPurchaseOrderTypeKey = u.OverrideNull(oPref("DefaultBCPOType"), 0)
    msPurchaseOrderNumber = Nothing

    msProjectNumber = ""
    msCopyProjectNumber = ""
    msTaskID = ""
    msCopyTaskID = ""
    msItemID = ""
    ' The class comes from the session's default class ID, not from a preference column.
    msClassID = s.Session("GL_DefaultClassID")
    msVendorID = ""
    mlVendorKey = 0
    msStationID = ""
    msContact = Nothing
    mdteDateCreated = ""
    ' PO date and due date both default to today as a short date string; flight dates stay blank
    ' and must be entered before ValidateForm passes.
    mdtePODate = Now.ToShortDateString
    mdteDueDate = Now.ToShortDateString
    mdteFlightStartDate = ""
    mdteFlightEndDate = ""
    ' Interval 3 is the Summary option in FlightIntervalDD.
    miFlightInterval = 3
    msOrderedBy = s.UserName
    msLastUpdateBy = ""
    mlRevision = 0
    miStatus = 1
    miClosed = 0
    miPrinted = 0
    miPrintOption = 1
    miDownloaded = 0
    mlCustomFieldKey = 0
    mlHeaderTextKey = u.OverrideNull(oPref("BOHeaderStandardTextKey"), 0)
    mlFooterTextKey = u.OverrideNull(oPref("BOFooterStandardTextKey"), 0)
    ' The approver comes from the BCApprover preference, or the current user when that is null.
    mlApprovedByKey = u.OverrideNull(oPref("BCApprover"), s.UserKey)

    SetFocus("PurchaseOrderNumber")

    mcAmountBilled = 0
    mcAppliedNet = 0
    msMediaEstimateID = ""
    msCopyMediaEstimateID = ""
    miOrderDisplayMode = CShort(u.OverrideNull(oPref("BCOrderDisplayMode"), 1))
    miBilled = 0
    miBillAt = 0
    miBillingDetail = 0
    miBillingID = 0
    msMarketID = String.Empty
    msMarketName = String.Empty
    mlGLCompanyKey = 0
    msGLCompanyName = Nothing
    mlLineCount = 0
    mlCompanyAddressKey = 0
    mcAccruedBalance = 0
    miShowAccruedBalance = 0
    msLinkID = ""
    miUseClientCosting = CShort(u.OverrideNull(oPref("BCUseClientCosting"), 0))
    msDescription = Nothing
  End Sub

  ''' <summary>
  ''' Copies the current order through sptPurchaseOrderCopy, using the project, task, class and
  ''' estimate chosen by the copy lookups. On success it redirects to the new order; on failure it
  ''' adds a message and stays on the source order.
  ''' </summary>
  Private Sub CopyOrder()
    ' ValidateCopyOrder also resolves mlCopyClassKey, so it must run before the copy parameters
    ' are built.
    If ValidateCopyOrder() Then
      'copy the order with the selected filters
      d.RemoveParameters(False)
      d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, mlPurchaseOrderKey, 0, 0)
      d.AddParameter("@CreatedByKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
      d.AddParameter("@OrderedBy", SqlDbType.VarChar, 200, s.UserName, 0, 0)
      ' Each copy target goes through u.DBValue with 0, so a target that was never chosen is sent
      ' in the same form as the other optional keys.
      d.AddParameter("@CopyProjectKey", SqlDbType.Int, 16, u.DBValue(mlCopyProjectKey, 0), 0, 0)
      d.AddParameter("@CopyTaskKey", SqlDbType.Int, 16, u.DBValue(mlCopyTaskKey, 0), 0, 0)
      d.AddParameter("@CopyClassKey", SqlDbType.Int, 16, u.DBValue(mlCopyClassKey, 0), 0, 0)
      d.AddParameter("@CopyMediaEstimateKey", SqlDbType.Int, 16, u.DBValue(mlCopyMediaEstimateKey, 0), 0, 0)
      d.AddIdentity("@oIdentity")
      d.ExecNonQuery("sptPurchaseOrderCopy")

      If d.ErrorCount = 0 Then
        ' Negative return codes are failures with known meanings; any other negative code is
        ' reported with its number, for example -5 gives the generic copy message ending in (-5).
        If d.ReturnValue < 0 Then
          Select Case d.ReturnValue
            Case -8
              u.ErrorAdd("Copy Order:  The GL Company is invalid for this Vendor")
            Case -2
              u.ErrorAdd("Copy Order:  The Project Status on the project does not allow Expenses to be added")
            Case -1
              u.ErrorAdd("Copy Order:  This purchase order number has already been used")
            Case Else
              u.ErrorAdd("Copy Order:  There was a problem copying the purchase order (" & d.ReturnValue & ")")
          End Select
          ' Keeps the page in edit mode of the source order, so its hidden fields and tabs are
          ' rendered again after the error.
          mbAddMode = False
        Else
          ' The new order's key comes from the identity output and becomes the query string key of
          ' the page reloaded by the redirect.
          mlNewPurchaseOrderKey = d.GetIdentity("@oIdentity")
          Response.Redirect(u.BuildLink("../media/bc_header.aspx", "PurchaseOrderKey=" & mlNewPurchaseOrderKey, False))
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Rebuilds every editable and hidden value from the posted form. Page_Load calls it before any
  ''' command, so handlers and validation work on what the user submitted and not on database
  ''' values.
  ''' </summary>
  Private Sub ReadForm()

    ' Set default button.
    GetButton("Save", "CommandButton")

    ' AddMode is read first because the approver rule below depends on it.
    mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")
    mlPurchaseOrderKey = u.OverrideBlank(Request.Form("PurchaseOrderKey"), 0, "")
    mlCompanyKey = u.OverrideBlank(Request.Form("CompanyKey"), 0, "")
    mlPurchaseOrderTypeKey = u.OverrideBlank(Request.Form("PurchaseOrderTypeKey"), 0, "")
    msPurchaseOrderType = u.OverrideBlank(Request.Form("PurchaseOrderType"), "")
    msPurchaseOrderNumber = u.OverrideBlank(Request.Form("PurchaseOrderNumber"), "")
    msProjectNumber = u.OverrideBlank(Request.Form("ProjectNumber"))
    msCopyProjectNumber = u.OverrideBlank(Request.Form("CopyProjectNumber"))
    mlCopyProjectKey = u.OverrideBlank(Request.Form("CopyProjectKey"), 0, "")
    msTaskID = u.OverrideBlank(Request.Form("TaskID"))
    msCopyTaskID = u.OverrideBlank(Request.Form("CopyTaskID"))
    mlCopyTaskKey = u.OverrideBlank(Request.Form("CopyTaskKey"), 0, "")
    msItemID = u.OverrideBlank(Request.Form("ItemID"))
    msClassID = u.OverrideBlank(Request.Form("ClassID"))
    msCopyClassID = u.OverrideBlank(Request.Form("CopyClassID"))
    msVendorID = u.OverrideBlank(Request.Form("VendorID"))
    msVendorName = u.OverrideBlank(Request.Form("VendorName"))
    mlVendorKey = u.OverrideBlank(Request.Form("VendorKey"), 0, "")
    msMarketID = u.OverrideBlank(Request.Form("MarketID"))
    msMarketName = u.OverrideBlank(Request.Form("MarketName"))
    msStationID = u.OverrideBlank(Request.Form("StationID"))
    msMediaEstimateID = u.OverrideBlank(Request.Form("MediaEstimateID"))
    msCopyMediaEstimateID = u.OverrideBlank(Request.Form("CopyMediaEstimateID"))
    mlCopyMediaEstimateKey = u.OverrideBlank(Request.Form("CopyMediaEstimateKey"), 0, "")
    msContact = u.OverrideBlank(Request.Form("Contact"), "")
    mdteDateCreated = u.OverrideBlank(Request.Form("DateCreated"), "")
    mdteDateUpdated = u.OverrideBlank(Request.Form("DateUpdated"), "")
    ' PO date and flight dates are converted with ToSystemDate, while DueDate keeps the text as
    ' typed and is checked later by ValidateDate in ValidateForm.
    mdtePODate = u.ToSystemDate(Request.Form("PODate"), "", -1)
    mdteDueDate = u.OverrideBlank(Request.Form("DueDate"), "")
    mdteFlightStartDate = u.ToSystemDate(Request.Form("FlightStartDate"), "", -1)
    mdteFlightEndDate = u.ToSystemDate(Request.Form("FlightEndDate"), "", -1)
    miFlightInterval = u.OverrideBlank(Request.Form("FlightInterval"), 3, "")
    msOrderedBy = u.OverrideBlank(Request.Form("OrderedBy"), "")
    msLastUpdateBy = u.OverrideBlank(Request.Form("LastUpdateBy"), "")
    mlRevision = u.OverrideBlank(Request.Form("Revision"), 0, "")
    mdteApprovedDate = u.OverrideBlank(Request.Form("ApprovedDate"), "")
    ' A new order always takes the current user as approver, matching the @ApprovedByKey that
    ' Insert sends; saved orders keep the posted approver.
    If mbAddMode Then
      mlApprovedByKey = s.UserKey
    Else
      mlApprovedByKey = u.OverrideBlank(Request.Form("ApprovedByKey"), 0, "")
    End If
    msApprovalComments = u.OverrideBlank(Request.Form("ApprovalComments"), "")
    ' A missing Status posts back as 1, the state of an order not yet sent for approval.
    miStatus = u.OverrideBlank(Request.Form("Status"), 1, "")
    miClosed = u.OverrideBlank(Request.Form("Closed"), 0, "")
    miPrinted = u.CheckBoxDBVal(Request.Form("Printed"))
    miPrintOption = u.OverrideBlank(Request.Form("PrintOption"), 1, "")
    miDownloaded = u.CheckBoxDBVal(Request.Form("Downloaded"))
    mlCustomFieldKey = u.OverrideBlank(Request.Form("CustomFieldKey"), 0, "")
    mlHeaderTextKey = u.OverrideBlank(Request.Form("HeaderTextKey"), 0, "")
    mlFooterTextKey = u.OverrideBlank(Request.Form("FooterTextKey"), 0, "")
    mcNetAmount = u.OverrideBlank(Request.Form("NetAmount"), 0, "", 2)
    mcGrossAmount = u.OverrideBlank(Request.Form("GrossAmount"), 0, "", 2)
    mcAppliedNet = u.OverrideBlank(Request.Form("AppliedNet"), 0, "", 2)
    mcAmountBilled = u.OverrideBlank(Request.Form("AmountBilled"), 0, "", 2)
    miOrderDisplayMode = u.OverrideBlank(Request.Form("OrderDisplayMode"), 1, "")
    miBCPrintClientOnOrder = u.OverrideBlank(Request.Form("BCPrintClientOnOrder"), 0, "")
    miBilled = u.OverrideBlank(Request.Form("Billed"), 0, "")
    miBillAt = u.OverrideBlank(Request.Form("BillAt"), 0, "")
    miBCClientLink = u.OverrideBlank(Request.Form("BCClientLink"), 1, "")
    miBillingDetail = u.OverrideBlank(Request.Form("BillingDetail"), 0, "")
    miBillingID = u.OverrideBlank(Request.Form("BillingID"), 0, "")
    miPrintTraffic = u.OverrideBlank(Request.Form("PrintTraffic"), 0, "")
    mlLineCount = u.OverrideBlank(Request.Form("LineCount"), 0, "")
    mcAccruedBalance = u.OverrideBlank(Request.Form("AccruedBalance"), 0, "", 2)
    miShowAccruedBalance = u.OverrideBlank(Request.Form("ShowAccruedBalance"), 0, "")
    ' When CompanyLocked is True the posted GL company is ignored; Page_Load writes the key as a
    ' hidden field in that case.
    If (Not CompanyLocked()) Then
      mlGLCompanyKey = u.OverrideBlank(Request.Form("GLCompanyKey"), 0, "")
      msGLCompanyName = u.OverrideBlank(Request.Form("GLCompanyName"))
    End If

    mlCompanyAddressKey = u.OverrideBlank(Request.Form("CompanyAddressKey"), 0, "")
    msLinkID = u.OverrideBlank(Request.Form("LinkID"))
    ' Unlike most reads here, no default value is given for UseClientCosting.
    miUseClientCosting = u.OverrideBlank(Request.Form("UseClientCosting"))
    msDescription = u.OverrideBlank(Request.Form("Description"), "")
  End Sub

  ''' <summary>
  ''' Checks the copy targets before CopyOrder runs. It adds a Copy Order message for each problem
  ''' and returns False when u.ErrorCount is above zero, which also counts errors raised earlier in
  ''' the same request.
  ''' </summary>
  Private Function ValidateCopyOrder() As Boolean
    If miBCClientLink = 2 Then
      If msCopyMediaEstimateID.Length = 0 Then
        'no validation
      End If
    Else 'miBCClientLink = 1
      If msCopyProjectNumber.Length = 0 Then
        'no validation
      End If
    End If

    ' A task is demanded only when tasks are required and a copy project was entered;
    ' mlCopyTaskKey comes from CheckCopyTask or CheckCopyChangeEstimate on an earlier postback.
    If s.RequireTasks And msCopyProjectNumber.Length > 0 Then
      If mlCopyTaskKey <= 0 Then
        u.ErrorAdd("Copy Order:  A Task is required")
      End If
    End If

    'Class ID
    If msCopyClassID.Length > 0 Then
      ' The class key is resolved here and stored in the field that CopyOrder sends as
      ' @CopyClassKey.
      mlCopyClassKey = f.ValidClassID(s.CompanyKey, msCopyClassID, -1)
      If mlCopyClassKey <= 0 Then
        u.ErrorAdd("Copy Order:  The Class ID is invalid")
      End If
    Else
      If s.RequireClasses Then
        ' A class IS required.
      End If
    End If

    Dim lProjectOfficeKey As Long
    Dim lProjectGLCompanyKey As Long
    Dim lEstimateOfficeKey As Long
    Dim lEstimateGLCompanyKey As Long

    'get the gl company key based on estimate or project
    'check that estimate and project match
    If mlCopyProjectKey > 0 Then
      ' The GL company and office of the copy project and copy estimate are read so they can be
      ' compared below; a target that was not chosen leaves its keys at 0.
      row = f.GetProjectRow(mlCopyProjectKey)
      lProjectGLCompanyKey = u.OverrideNull(row.Item("GLCompanyKey"), 0)
      lProjectOfficeKey = u.OverrideNull(row.Item("OfficeKey"), 0)
    End If
    If mlCopyMediaEstimateKey > 0 Then
      row = f.GetMediaEstimateRow(mlCopyMediaEstimateKey)
      lEstimateGLCompanyKey = u.OverrideNull(row.Item("GLCompanyKey"), 0)
      lEstimateOfficeKey = u.OverrideNull(row.Item("OfficeKey"), 0)
    End If
    ' The company check runs only when GL companies are in use and both a copy estimate and a copy
    ' project were given. For example, project GL company 3 against estimate GL company 5 adds the
    ' error.
    If s.UseGLCompanies And msCopyMediaEstimateID <> "" And msCopyProjectNumber <> "" Then
      If lProjectGLCompanyKey <> lEstimateGLCompanyKey Then
        u.ErrorAdd("Copy Order:  Project and Estimate do not belong to the same Company")
      End If
    End If
    ' The same comparison is made for offices when offices are in use, again only when both copy
    ' targets were entered.
    If s.UseOffices And msCopyMediaEstimateID <> "" And msCopyProjectNumber <> "" Then
      If lProjectOfficeKey <> lEstimateOfficeKey Then
        u.ErrorAdd("Copy Order:  Project and Estimate do not belong to the same Office")
      End If
    End If

    If u.ErrorCount > 0 Then Return False Else Return True

  End Function


  ''' <summary>
  ''' Validates the posted header before Insert or Update. It resolves vendor, station, estimate,
  ''' project and class into their keys, stores the GL company and office of estimate and project,
  ''' and checks dates, required fields and custom fields. Problems are collected as errors, and it
  ''' returns False if any exist.
  ''' </summary>
  Private Function ValidateForm() As Boolean

    ' Default Station
    If mbAddMode Then
      ' In add mode a missing vendor can be filled from the station. The station is looked up
      ' without a vendor, and the vendor ID and key are then read from that company media row.
      If msVendorID.Length = 0 Then
        If msStationID.Length > 0 Then
          ' Find Vendor
          mlCompanyMediaKey = f.ValidCompanyMedia(s.CompanyKey, miPOKind, "", msStationID, -1)
          If mlCompanyMediaKey = 0 Then
            u.ErrorAdd("The Station ID could not be found")
          Else
            d.RemoveParameters(False)
            d.AddParameter("@CompanyMediaKey", mlCompanyMediaKey, 0, 0)
            Dim oDR As DataRow = d.ExecuteDataRow("sptCompanyMediaGet")
            msVendorID = oDR("VendorID")
            mlVendorKey = oDR("VendorKey")
          End If
        Else
          u.ErrorAdd("A Vendor ID is required")
        End If
      Else
        ' 	Validation for Vendor.
        If (s.RestrictToGLCompany) Then
          ' When users are restricted to their GL company, the vendor must also be valid for the
          ' order's GL company and for the current user.
          mlVendorKey = f.ValidVendorRestrict(s.CompanyKey, msVendorID, 1, -1, mlGLCompanyKey, s.UserKey, "transactions")
        Else
          mlVendorKey = f.ValidVendor(s.CompanyKey, msVendorID, 1, -1)
        End If
        If mlVendorKey = 0 Then
          u.ErrorAdd("The Vendor ID is invalid")
        End If
      End If
    Else
      ' For saved orders the vendor is rechecked only under the GL company restriction; otherwise
      ' mlVendorKey keeps the posted hidden VendorKey.
      If (s.RestrictToGLCompany) Then
        mlVendorKey = f.ValidVendorRestrict(s.CompanyKey, msVendorID, 0, -1, mlGLCompanyKey, s.UserKey, "transactions")
        If mlVendorKey = 0 Then
          u.ErrorAdd("The GL Company is invalid for this Vendor")
        End If
      End If
    End If

    ' Verify combination.  
    If mlVendorKey > 0 And msStationID.Length > 0 And mlCompanyMediaKey = 0 Then
      ' The vendor and station pair is checked only if the add-mode station lookup above did not
      ' already produce a media key, and this time the vendor ID narrows the search.
      mlCompanyMediaKey = f.ValidCompanyMedia(s.CompanyKey, miPOKind, msVendorID, msStationID, -1)
      If mlCompanyMediaKey = 0 Then
        u.ErrorAdd("The Station ID entered is invalid")
      End If
    End If

    ' Validation for Estimate
    If msMediaEstimateID.Length > 0 Then
      ' A valid estimate also supplies its GL company and office, kept in fields for the
      ' comparison checks that follow.
      mlMediaEstimateKey = f.ValidMediaEstimate(s.CompanyKey, msMediaEstimateID, -1)
      If mlMediaEstimateKey = 0 Then
        u.ErrorAdd("The media estimate entered is invalid")
      Else
        row = f.GetMediaEstimateRow(mlMediaEstimateKey)
        mlEstimateGLCompanyKey = u.OverrideNull(row.Item("GLCompanyKey"), 0)
        mlEstimateOfficeKey = u.OverrideNull(row.Item("OfficeKey"), 0)
      End If
    End If

    ' Validation for Project
    If msProjectNumber.Length > 0 Then
      ' The project must be one the user may use; the message says it has to be active and
      ' assigned to the user.
      mlProjectKey = f.ValidProject(s.CompanyKey, msProjectNumber, s.UserKey, 4, -1, 1, 0)
      If mlProjectKey = 0 Then
        u.ErrorAdd("The project number is invalid. Verify that it is active and you are assigned to the project.")
      Else
        row = f.GetProjectRow(mlProjectKey)
        mlProjectGLCompanyKey = u.OverrideNull(row.Item("GLCompanyKey"), 0)
        mlProjectOfficeKey = u.OverrideNull(row.Item("OfficeKey"), 0)
      End If
    End If

    If s.RequireGLCompanies Then
      If mlGLCompanyKey = 0 Then
        u.ErrorAdd("A Company is required")
      End If
    End If

    ' The project and the estimate must share GL company and office only when both are entered and
    ' the matching feature is on; comparing 0 with a real key also fails.
    If s.UseGLCompanies And msMediaEstimateID <> "" And msProjectNumber <> "" Then
      If mlProjectGLCompanyKey <> mlEstimateGLCompanyKey Then
        u.ErrorAdd("Project and Estimate do not belong to the same Company")
      End If
    End If
    If s.UseOffices And msMediaEstimateID <> "" And msProjectNumber <> "" Then
      If mlProjectOfficeKey <> mlEstimateOfficeKey Then
        u.ErrorAdd("Project and Estimate do not belong to the same Office")
      End If
    End If
    ' The client link mode decides which entity is mandatory: mode 1 errors when no valid project
    ' key was resolved and mode 2 when no valid estimate key was.
    Select Case miBCClientLink
      Case 1
        'project
        If mlProjectKey = 0 Then u.ErrorAdd("A project is required to link this order to a client")
      Case 2
        If mlMediaEstimateKey = 0 Then u.ErrorAdd("An estimate is required to link this order to a client")
    End Select


    ' Class ID
    If msClassID.Length > 0 Then
      ' ValidClassID gives 0 for an unknown class, which is reported here; an empty class is an
      ' error only when classes are required.
      mlClassKey = f.ValidClassID(s.CompanyKey, msClassID, -1)
      If mlClassKey = 0 Then
        u.ErrorAdd("The Class ID is invalid")
      End If
    Else
      If s.RequireClasses Then
        u.ErrorAdd("A Class is required")
      End If
    End If

    ' 	Validation for PODate.
    If Request.Form("PODate").Length = 0 Then
      ' Emptiness is tested on the raw posted PO date rather than on the converted field, and only
      ' a non-empty value is format-checked.
      u.ErrorAdd("A Purchase Order Date is required")
    Else
      u.ValidateDate(mdtePODate, "The purchase order date is not a valid date format")
    End If

    ' DueDate
    If mdteDueDate.Length > 0 Then
      u.ValidateDate(mdteDueDate, "The due date is not a valid date format")
    End If

    ' FlightStartDate
    If Request.Form("FlightStartDate").Length = 0 Then
      ' Flight start and end dates are both mandatory and are checked the same way as the PO date.
      u.ErrorAdd("A flight start date is required")
    Else
      u.ValidateDate(mdteFlightStartDate, "The flight start date is not a valid date format")
    End If

    ' FlightEndDate
    If Request.Form("FlightEndDate").Length = 0 Then
      u.ErrorAdd("A flight end date is required")
    Else
      u.ValidateDate(mdteFlightEndDate, "The flight end date is not a valid date format")
    End If

    ' OrderedBy
    u.Required(msOrderedBy, "An Ordered By Name is required")

    If (Not mbAddMode) Then
      ' PurchaseOrderNumber
      u.Required(msPurchaseOrderNumber, "A purchase order number is required")
    End If

    ' Validate CF
    moCF.ReadFromForm()
    ' The custom field values are read from the form and validated in the same pass, so their
    ' errors appear together with the header errors.
    moCF.Validate()
    If (Not moCF.Validated) Then
      u.ErrorAdd(moCF.ErrorString)
    End If

    If u.ErrorCount > 0 Then
      ' Even when validation fails the custom fields go through UpdateCF before False is returned,
      ' so its outcome or message is added too.
      UpdateCF()
      Return False
    Else
      Return True
    End If
  End Function


  ''' <summary>
  ''' Throws away the posted edits by reloading the stored order.
  ''' </summary>
  Private Sub Cancel()
    GetData()
  End Sub

  ''' <summary>
  ''' Loads the order with the current key from sptPurchaseOrderGet into the fields. It redirects
  ''' away when the row belongs to another company and falls back to ClearForm when no row is found.
  ''' </summary>
  Private Sub GetData()

    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, mlPurchaseOrderKey, 0, 0)
    row = d.ExecuteDataRow("sptPurchaseOrderGet")
    If d.Populated Then
      ' An order of another company is never shown; the request is redirected to po.aspx instead.
      If row.Item("CompanyKey") <> s.CompanyKey Then Response.Redirect("po.aspx")

      mlPurchaseOrderKey = u.OverrideNull(row.Item("PurchaseOrderKey"), 0)
      mlCompanyKey = u.OverrideNull(row.Item("CompanyKey"), 0)
      mlPurchaseOrderTypeKey = u.OverrideNull(row.Item("PurchaseOrderTypeKey"), 0)
      msPurchaseOrderNumber = u.OverrideNull(row.Item("PurchaseOrderNumber"), "")
      ' A null type name is shown as General.
      msPurchaseOrderType = u.OverrideNull(row.Item("PurchaseOrderTypeName"), "General")
      msProjectNumber = u.OverrideNull(row.Item("ProjectNumber"))
      msTaskID = u.OverrideNull(row.Item("TaskID"))
      msItemID = u.OverrideNull(row.Item("ItemID"))
      msClassID = u.OverrideNull(row.Item("ClassID"))
      msVendorID = u.OverrideNull(row.Item("VendorID"))
      msVendorName = u.OverrideNull(row.Item("CompanyName"))
      mlVendorKey = u.OverrideNull(row.Item("VendorKey"), 0)
      msMarketID = u.OverrideNull(row.Item("MarketID"))
      msMarketName = u.OverrideNull(row.Item("MarketName"))
      msStationID = u.OverrideNull(row.Item("StationID"))
      msMediaEstimateID = u.OverrideNull(row.Item("EstimateID"))
      msContact = u.OverrideNull(row.Item("Contact"), "")
      mdteDateCreated = u.OverrideNull(row.Item("DateCreated"), "")
      mdtePODate = u.OverrideNull(row.Item("PODate"), "")
      mdteDueDate = u.OverrideNull(row.Item("DueDate"), "")
      mdteFlightStartDate = u.OverrideNull(row.Item("FlightStartDate"), "")
      mdteFlightEndDate = u.OverrideNull(row.Item("FlightEndDate"), "")
      miFlightInterval = u.OverrideNull(row.Item("FlightInterval"), 3)
      msOrderedBy = u.OverrideNull(row.Item("OrderedBy"), "")
      mlRevision = u.OverrideNull(row.Item("Revision"), 0)
      mdteApprovedDate = u.OverrideNull(row.Item("ApprovedDate"), "")
      mlApprovedByKey = u.OverrideNull(row.Item("ApprovedByKey"), 0)
      msApprovedByName = u.OverrideNull(row.Item("ApprovedByName"))
      msApprovalComments = u.OverrideNull(row.Item("ApprovalComments"), "")
      miStatus = u.OverrideNull(row.Item("Status"), 0)
      miClosed = u.OverrideNull(row.Item("Closed"), 0)
      miPrinted = u.OverrideNull(row.Item("Printed"), 0)
      miPrintOption = u.OverrideBlank(row.Item("PrintOption"), 1, "")
      miDownloaded = u.OverrideNull(row.Item("Downloaded"), 0)
      mdteDateAdded = u.OverrideNull(row.Item("DateAdded"), "")
      mdteDateUpdated = u.OverrideNull(row.Item("DateUpdated"), "")
      mlCustomFieldKey = u.OverrideNull(row.Item("CustomFieldKey"), 0)
      mlHeaderTextKey = u.OverrideNull(row.Item("HeaderTextKey"), 0)
      mlFooterTextKey = u.OverrideNull(row.Item("FooterTextKey"), 0)
      ' Net, gross, applied and billed amounts map to the TotalCost, BillableCost, AppliedCost and
      ' AmountBilled columns.
      mcNetAmount = u.OverrideNull(row.Item("TotalCost"), 0, 2)
      mcGrossAmount = u.OverrideNull(row.Item("BillableCost"), 0, 2)
      mcAppliedNet = u.OverrideNull(row.Item("AppliedCost"), 0, 2)
      mcAmountBilled = u.OverrideNull(row.Item("AmountBilled"), 0, 2)
      miOrderDisplayMode = u.OverrideNull(row.Item("OrderDisplayMode"), 1)
      miBCPrintClientOnOrder = u.OverrideNull(row.Item("PrintClientOnOrder"), 1)
      miBilled = u.OverrideNull(row.Item("Billed"), 0)
      miBillAt = u.OverrideNull(row.Item("BillAt"), 0)
      miBillingDetail = u.OverrideNull(row.Item("BillingDetail"), 0)
      miBillingID = u.OverrideNull(row.Item("BillingID"), 0)
      miPrintTraffic = u.OverrideNull(row.Item("PrintTraffic"), 0)
      msLastUpdateBy = u.OverrideNull(row.Item("LastUpdateByName"), "")
      mlLastUpdateBy = u.OverrideNull(row.Item("LastUpdateBy"), 0)
      miVoucherDetail = u.OverrideNull(row.Item("VoucherDetail"), 0)
      mlGLCompanyKey = u.OverrideNull(row.Item("GLCompanyKey"), 0)
      msGLCompanyName = u.OverrideNull(row.Item("GLCompanyName"), "")
      mlLineCount = u.OverrideNull(row.Item("LineCount"), 0)
      mlCompanyAddressKey = u.OverrideNull(row.Item("CompanyAddressKey"), 0)
      ' A null accrued balance hides the balance; any value, including 0, shows it.
      If IsDBNull((row.Item("AccruedBalance"))) Then
        mcAccruedBalance = 0
        miShowAccruedBalance = 0
      Else
        mcAccruedBalance = u.OverrideNull(row.Item("AccruedBalance"), 0, 2)
        miShowAccruedBalance = 1
      End If

      'If this record does not pass the current apporved by filter, remove
      If (mcNetAmount >= s.BCLimit And mlApprovedByKey = s.UserKey) Then
        ' When the net total is at or above the user's BCLimit and that user is the assigned
        ' approver, the approver is cleared both in memory and in tPurchaseOrder. For example,
        ' limit 10000 and net 12000 reset the key to 0.
        mlApprovedByKey = 0
        d.RemoveParameters(False)
        d.ExecNonQuery(CommandType.Text, "Update tPurchaseOrder Set ApprovedByKey = 0 Where PurchaseOrderKey = " & mlPurchaseOrderKey, True)
      End If


      msLinkID = u.OverrideNull(row.Item("LinkID"), "")
      miUseClientCosting = u.OverrideNull(row.Item("UseClientCosting"), 0)
      msDescription = u.OverrideNull(row.Item("Description"), "")
    Else
      ClearForm()
    End If
  End Sub

  ''' <summary>
  ''' Saves the posted header of an existing order through sptPurchaseOrderUpdate after ValidateForm
  ''' passes. Negative return codes become messages; success logs the change and reloads the order.
  ''' </summary>
  Private Sub Update()
    If ValidateForm() Then
      d.RemoveParameters(False)
      ' The keys set by ValidateForm (vendor, project, class, media, estimate) are sent here, so
      ' validation must run first to fill them.
      d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey), 0, 0)
      d.AddParameter("@POKind", SqlDbType.SmallInt, 16, miPOKind, 0, 0)
      d.AddParameter("@CompanyKey", SqlDbType.Int, 16, s.CompanyKey, 0, 0)
      d.AddParameter("@PurchaseOrderNumber", SqlDbType.VarChar, 30, u.DBValue(msPurchaseOrderNumber), 0, 0)
      d.AddParameter("@VendorKey", SqlDbType.Int, 16, u.DBValue(mlVendorKey), 0, 0)
      d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(mlProjectKey), 0, 0)
      d.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(mlTaskKey), 0, 0)
      d.AddParameter("@ItemKey", SqlDbType.Int, 16, u.DBValue(mlItemKey), 0, 0)
      d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(mlClassKey, 0), 0, 0)
      d.AddParameter("@Contact", SqlDbType.VarChar, 200, u.DBValue(msContact), 0, 0)
      d.AddParameter("@PODate", SqlDbType.SmallDateTime, 16, u.DBValue(mdtePODate), 0, 0)
      d.AddParameter("@DueDate", SqlDbType.SmallDateTime, 16, u.DBValue(mdteDueDate), 0, 0)
      d.AddParameter("@OrderedBy", SqlDbType.VarChar, 200, u.DBValue(msOrderedBy), 0, 0)
      d.AddParameter("@Printed", SqlDbType.SmallInt, 16, u.DBValue(miPrinted), 0, 0)
      d.AddParameter("@PrintOption", SqlDbType.SmallInt, 16, u.DBValue(miPrintOption), 0, 0)
      d.AddParameter("@Downloaded", SqlDbType.SmallInt, 16, u.DBValue(miDownloaded), 0, 0)
      d.AddParameter("@CustomFieldKey", SqlDbType.Int, 16, u.DBValue(mlCustomFieldKey), 0, 0)
      d.AddParameter("@HeaderTextKey", SqlDbType.Int, 16, u.DBValue(mlHeaderTextKey), 0, 0)
      d.AddParameter("@FooterTextKey", SqlDbType.Int, 16, u.DBValue(mlFooterTextKey), 0, 0)
      ' The approver is sent as posted, without DBValue, so a key of 0 is sent as 0.
      d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, mlApprovedByKey, 0, 0)
      d.AddParameter("@CompanyMediaKey", SqlDbType.Int, 16, u.DBValue(mlCompanyMediaKey, 0), 0, 0)
      d.AddParameter("@MediaEstimateKey", SqlDbType.Int, 16, u.DBValue(mlMediaEstimateKey, 0), 0, 0)
      d.AddParameter("@OrderDisplayMode", SqlDbType.SmallInt, 16, miOrderDisplayMode, 0, 0)
      d.AddParameter("@BillAt", SqlDbType.SmallInt, 16, miBillAt, 0, 0)
      ' Both sales tax keys are always sent as null from this page.
      d.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
      d.AddParameter("@SalesTax2Key", SqlDbType.Int, 16, DBNull.Value, 0, 0)
      d.AddParameter("@FlightStartDate", SqlDbType.SmallDateTime, 16, u.DBValue(mdteFlightStartDate), 0, 0)
      d.AddParameter("@FlightEndDate", SqlDbType.SmallDateTime, 16, u.DBValue(mdteFlightEndDate), 0, 0)
      d.AddParameter("@FlightInterval", SqlDbType.TinyInt, 16, u.DBValue(miFlightInterval), 0, 0)
      d.AddParameter("@PrintClientOnOrder", SqlDbType.TinyInt, 16, u.DBValue(miBCPrintClientOnOrder), 0, 0)
      d.AddParameter("@PrintTraffic", SqlDbType.TinyInt, 16, u.DBValue(miPrintTraffic), 0, 0)
      d.AddParameter("@GLCompanyKey", u.DBValue(mlGLCompanyKey, 0), 0, 0)
      d.AddParameter("@CompanyAddressKey", u.DBValue(mlCompanyAddressKey, 0), 0, 0)
      ' LastUpdateBy is always the current user, not the posted LastUpdateBy name.
      d.AddParameter("@LastUpdateBy", SqlDbType.Int, 16, u.DBValue(s.UserKey), 0, 0)
      d.AddParameter("@Description", u.DBValue(msDescription), 0, 0)
      d.ExecNonQuery("sptPurchaseOrderUpdate")

      ' Each negative code has its own message; -5 for example blocks a change of flight dates
      ' while lines fall outside the new range.
      If d.ReturnValue < 0 Then
        Select Case d.ReturnValue
          Case -1
            u.ErrorAdd("Some line items of this purchase order have been invoiced")
          Case -2
            u.ErrorAdd("The Purchase Order has been closed and can not be updated")
          Case -3
            u.ErrorAdd("The Project Status on the selected project does not allow Expenses to be added")
          Case -4
            u.ErrorAdd("This purchase order number has already been used")
          Case -5
            u.ErrorAdd("There are lines on this order that exist before the flight<br> start date or after the flight end date, the flight date(s)<br> cannot be changed")
          Case -6
            u.ErrorAdd("Projects on lines belong to a different Company.")
          Case -7
            u.ErrorAdd("Media Estimate belongs to a different Company. ")
          Case -8
            u.ErrorAdd("The GL Company is invalid for this Vendor")
          Case -10
            u.ErrorAdd("The Prebill option cannot be changed because lines have been applied or prebilled")
        End Select
      Else
        f.LogEvent(s, "Broadcast Order", mlPurchaseOrderKey, "Update", 0, "Broadcast Order " & msPurchaseOrderNumber & " was updated", msPurchaseOrderNumber, "", 0)
        mbAddMode = False
        ctlFormButtons.Updated()
        ' Reloading after a save brings back values the procedure may have changed, such as
        ' totals, revision and status, instead of keeping the posted ones.
        GetData()
      End If
    End If
  End Sub

  ''' <summary>
  ''' Creates a new order through sptPurchaseOrderInsert after ValidateForm passes. On success it
  ''' fetches any generated order number, logs the insert, saves custom fields and redirects to the
  ''' line items page.
  ''' </summary>
  Private Sub Insert()
    Dim sLog As String = ""

    If ValidateForm() Then
      d.RemoveParameters(False)
      d.AddParameter("@CompanyKey", SqlDbType.Int, 16, s.CompanyKey, 0, 0)
      d.AddParameter("@POKind", SqlDbType.SmallInt, 16, miPOKind, 0, 0)
      d.AddParameter("@PurchaseOrderTypeKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderTypeKey), 0, 0)
      d.AddParameter("@PurchaseOrderNumber", SqlDbType.VarChar, 30, u.DBValue(msPurchaseOrderNumber), 0, 0)
      d.AddParameter("@VendorKey", SqlDbType.Int, 16, u.DBValue(mlVendorKey), 0, 0)
      d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(mlProjectKey), 0, 0)
      d.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(mlTaskKey), 0, 0)
      d.AddParameter("@ItemKey", SqlDbType.Int, 16, u.DBValue(mlItemKey), 0, 0)
      d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(mlClassKey, 0), 0, 0)
      d.AddParameter("@Contact", SqlDbType.VarChar, 200, u.DBValue(msContact), 0, 0)
      d.AddParameter("@PODate", SqlDbType.SmallDateTime, 16, u.DBValue(mdtePODate), 0, 0)
      d.AddParameter("@DueDate", SqlDbType.SmallDateTime, 16, u.DBValue(mdteDueDate), 0, 0)
      d.AddParameter("@OrderedBy", SqlDbType.VarChar, 200, u.DBValue(msOrderedBy), 0, 0)
      d.AddParameter("@CustomFieldKey", SqlDbType.Int, 16, u.DBValue(mlCustomFieldKey), 0, 0)
      d.AddParameter("@HeaderTextKey", SqlDbType.Int, 16, u.DBValue(mlHeaderTextKey), 0, 0)
      d.AddParameter("@FooterTextKey", SqlDbType.Int, 16, u.DBValue(mlFooterTextKey), 0, 0)
      ' A new order always starts with the creator as approver and as CreatedByKey.
      d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
      d.AddParameter("@CreatedByKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
      d.AddParameter("@CompanyMediaKey", SqlDbType.Int, 16, u.DBValue(mlCompanyMediaKey, 0), 0, 0)
      d.AddParameter("@MediaEstimateKey", SqlDbType.Int, 16, u.DBValue(mlMediaEstimateKey, 0), 0, 0)
      d.AddParameter("@OrderDisplayMode", SqlDbType.SmallInt, 16, miOrderDisplayMode, 0, 0)
      d.AddParameter("@BillAt", SqlDbType.SmallInt, 16, miBillAt, 0, 0)
      d.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
      d.AddParameter("@SalesTax2Key", SqlDbType.Int, 16, DBNull.Value, 0, 0)
      d.AddParameter("@FlightStartDate", SqlDbType.SmallDateTime, 16, u.DBValue(mdteFlightStartDate), 0, 0)
      d.AddParameter("@FlightEndDate", SqlDbType.SmallDateTime, 16, u.DBValue(mdteFlightEndDate), 0, 0)
      d.AddParameter("@FlightInterval", SqlDbType.TinyInt, 16, u.DBValue(miFlightInterval), 0, 0)
      d.AddParameter("@PrintClientOnOrder", SqlDbType.TinyInt, 16, u.DBValue(miBCPrintClientOnOrder), 0, 0)
      d.AddParameter("@PrintTraffic", SqlDbType.TinyInt, 16, u.DBValue(miPrintTraffic), 0, 0)
      d.AddParameter("@PrintOption", SqlDbType.TinyInt, 16, u.DBValue(miPrintOption), 0, 0)
      d.AddParameter("@GLCompanyKey", u.DBValue(mlGLCompanyKey, 0), 0, 0)
      d.AddParameter("@CompanyAddressKey", u.DBValue(mlCompanyAddressKey, 0), 0, 0)
      d.AddIdentity("@oIdentity")
      d.ExecNonQuery("sptPurchaseOrderInsert")

      If d.ErrorCount = 0 Then
        If d.ReturnValue < 0 Then
          Select Case d.ReturnValue
            Case -1
              u.ErrorAdd("This purchase order number has already been used")
            Case -2
              u.ErrorAdd("The Project Status on the selected project does not allow Expenses to be added")
            Case -3
              u.ErrorAdd("Media Estimate belongs to a different Company. ")
          End Select
          ' Stays in add mode after a failed insert so the next Save tries an insert again.
          mbAddMode = True
        Else
          mlPurchaseOrderKey = d.GetIdentity("@oIdentity")
          ' A blank number is left to the database to fill, so the stored order is read back to
          ' learn the number used in the log text.
          If (msPurchaseOrderNumber = "") Then
            d.RemoveParameters(False)
            d.AddParameter("@PurchaseOrderKey", mlPurchaseOrderKey, 0, 0)
            Dim dt As DataTable = d.ExecuteDataTable("sptPurchaseOrderGet")
            If d.Populated Then
              msPurchaseOrderNumber = u.OverrideBlank(dt.Rows(0)("PurchaseOrderNumber"), "")
            End If
          End If
          ' The log message names the order only when a number exists, for example Broadcast Order
          ' 1042 was inserted.
          sLog = "Broadcast Order was inserted"
          If msPurchaseOrderNumber <> "" Then
            sLog = "Broadcast Order " & msPurchaseOrderNumber & " was inserted"
          End If
          f.LogEvent(s, "Broadcast Order", mlPurchaseOrderKey, "Insert", 0, sLog, msPurchaseOrderNumber, "", 0)

          ' Custom fields can be saved only now, because UpdateCF writes the new field set key
          ' into tPurchaseOrder using mlPurchaseOrderKey.
          UpdateCF()
          If u.ErrorCount = 0 Then
            Response.Redirect(u.BuildLink("bc_detail.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey, False))
          Else
            ' If saving custom fields failed, the new order is reloaded and the page stays on it
            ' in edit mode instead of moving on.
            GetData()
          End If
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Deletes the order unless a task check forbids it. On success it logs the deletion and adds the
  ''' close script; otherwise it stays on the order.
  ''' </summary>
  Private Sub Delete()
    Dim lResponse As Integer
    ' A result of -1 means a completed task blocks the delete for this user, which stops the
    ' delete procedure from running.
    lResponse = f.ValidTaskPercentCompleteDeleteHeader("tPurchaseOrder", mlPurchaseOrderKey, s.UserKey, -1)
    If lResponse = -1 Then u.ErrorAdd("A task is 100% complete and you do not have the rights to change completed tasks.")


    If (u.ErrorCount = 0) Then
      d.RemoveParameters(False)
      d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, mlPurchaseOrderKey, 0, 0)
      d.ExecNonQuery("sptPurchaseOrderDelete")
      If d.ErrorCount = 0 Then
        If d.ReturnValue < 0 Then
          ' Only -1 has a message; any other negative result still keeps the page in edit mode.
          If (d.ReturnValue = -1) Then
            u.ErrorAdd("This value could not be deleted")
          End If
          mbAddMode = False
        Else
          f.LogEvent(s, "Broadcast Order", mlPurchaseOrderKey, "Delete", 0, "Broadcast Order " & msPurchaseOrderNumber & " was deleted", msPurchaseOrderNumber, "", 0)
          AddCloseScript()
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' GL company dropdown with the order's current GL company selected.
  ''' </summary>
  Protected Function GLCompanyDD() As String
    Return f.GetGLCompanyDD(s, 1, "", mlGLCompanyKey, False)
  End Function

  ''' <summary>
  ''' Binds the order's detail lines to PageList and hides the detail table when the order has no
  ''' lines, as in add mode where the key is 0.
  ''' </summary>
  Private Sub GetList()
    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, mlPurchaseOrderKey)
    PageList.DataSource = d.ExecuteDataView("sptPurchaseOrderDetailGetBCList")
    PageList.s = s
    PageList.Theme = mlTheme
    PageList.DataBind()
    tblDetail.Visible = d.Populated
  End Sub


  ' Specs
  Private Sub GetSpecList()
    ' Lists the spec sheets linked to the order as entity BO, the same entity code Page_Load
    ' writes in the Entity hidden field.
    d.RemoveParameters(False)
    d.AddParameter("@EntityKey", mlPurchaseOrderKey, 0, 0)
    d.AddParameter("@Entity", "BO", 0, 0)
    SpecList.DataSource = d.ExecuteDataView("sptSpecSheetLinkGetList")
    SpecList.DataBind()
    SpecList.Dispose()
  End Sub


  ' Contacts
  Private Sub GetContactList()
    ' Binds the order's users to ContactList and turns mbShowContact off as soon as at least one
    ' row comes back.
    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderKey", mlPurchaseOrderKey, 0, 0)
    ContactList.DataSource = d.ExecuteDataView("sptPurchaseOrderUserGetList")
    If d.Populated Then
      mbShowContact = False
    End If
    ContactList.DataBind()
    ContactList.Dispose()
  End Sub


  ''' <summary>
  ''' Applies the selected estimate's defaults to the header when the estimate changes: project,
  ''' task, display mode, billing basis, class and GL company, plus flight dates in estimate link
  ''' mode. If the estimate is unknown it adds an error and leaves everything unchanged.
  ''' </summary>
  Private Sub GetEstimateDefaults()

    ' With an empty estimate ID the lookup still runs with the current key; on a postback that key
    ' was not read from the form, so it stays 0 and normally clears the defaults below.
    If msMediaEstimateID.Length > 0 Then
      mlMediaEstimateKey = f.ValidMediaEstimate(s.CompanyKey, msMediaEstimateID, -1)
      If mlMediaEstimateKey = 0 Then
        u.ErrorAdd("The media estimate entered is invalid")
        Return
      End If
    End If

    'a media estimate has been selected
    'populate defaults from media estimate
    d.RemoveParameters(False)
    d.AddParameter("@MediaEstimateKey", mlMediaEstimateKey, 0, 0)
    row = d.ExecuteDataRow("sptMediaEstimateGet")
    If d.Populated Then
      msProjectNumber = u.OverrideNull(row.Item("ProjectNumber"), "")
      msTaskID = u.OverrideNull(row.Item("TaskID"), "")
      miOrderDisplayMode = u.OverrideNull(row.Item("BCOrderDisplayMode"), 1)
      miBillAt = u.OverrideNull(row.Item("BCBillAt"), 0)
      msClassID = u.OverrideNull(row.Item("ClassID"))
      mlGLCompanyKey = u.OverrideNull(row.Item("GLCompanyKey"), 0)
      msGLCompanyName = u.OverrideNull(row.Item("GLCompanyName"), "")
      ' Only when estimates link orders to clients (mode 2) do the estimate's flight dates and
      ' interval replace the order's, and the company is locked.
      If (miBCClientLink = 2) Then
        mbLockCompany = True
        mdteFlightStartDate = u.OverrideNull(row.Item("FlightStartDate"), "")
        mdteFlightEndDate = u.OverrideNull(row.Item("FlightEndDate"), "")
        miFlightInterval = u.OverrideNull(row.Item("FlightInterval"), 3)
      End If
    Else
      ' No estimate row clears every value the estimate would have supplied and unlocks the
      ' company.
      mbLockCompany = False
      msProjectNumber = ""
      msTaskID = ""
      miOrderDisplayMode = 0
      msClassID = ""
      mlGLCompanyKey = 0
      msGLCompanyName = ""
    End If

  End Sub

  ''' <summary>
  ''' Replaces header and footer text with the standard texts of the newly chosen type; other fields
  ''' keep their values when no type row is found.
  ''' </summary>
  Private Sub GetTypeDefaults()
    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderTypeKey", mlPurchaseOrderTypeKey, 0, 0)
    row = d.ExecuteDataRow("sptPurchaseOrderTypeGet")
    If d.Populated Then
      mlHeaderTextKey = u.OverrideNull(row.Item("StandardHeaderTextKey"), 0)
      mlFooterTextKey = u.OverrideNull(row.Item("StandardFooterTextKey"), 0)
    End If
  End Sub


  ''' <summary>
  ''' Always False, so the project is never locked on this page.
  ''' </summary>
  Protected Function ProjectLocked() As Boolean
    Return False
  End Function

  ''' <summary>
  ''' Locks the company only when GetData found voucher detail (value 1).
  ''' </summary>
  Protected Function CompanyLocked() As Boolean
    Dim bLocked As Boolean = False
    If (miVoucherDetail = 1) Then
      bLocked = True
    End If

    Return bLocked
  End Function

  ''' <summary>
  ''' Locks the estimate once the order has any lines.
  ''' </summary>
  Protected Function EstimateLocked() As Boolean
    Dim bLocked As Boolean = False
    If (mlLineCount > 0) Then
      bLocked = True
    End If

    Return bLocked
  End Function

  ''' <summary>
  ''' Applies the new project's defaults when the project changes. Flight dates and interval are
  ''' copied only for a new order in project link mode, and the billing basis is taken from the
  ''' project's client. The project is then checked against the GL company, and the class defaults
  ''' from it.
  ''' </summary>
  Private Sub GetProjectDefaults()

    ' Get new defaults for building.
    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", SqlDbType.Int, 16, s.CompanyKey, 0, 0)
    d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
    ' The project number is read straight from the posted form; ReadForm has already stored the
    ' same value in msProjectNumber, which is used below.
    d.AddParameter("@ProjectNumber", SqlDbType.VarChar, 50, u.OverrideBlank(Request.Form("ProjectNumber")), 0, 0)
    row = d.ExecuteDataRow("sptProjectGetByNumber")
    If d.Populated Then
      ' An existing order keeps its flight dates when the project changes, and estimate link mode
      ' never takes them from the project.
      If mbAddMode Then
        'Only default Dates and Interval for add, leave it alone for edit
        If miBCClientLink = 1 Then 'if client link is project level default dates.
          mdteFlightStartDate = u.OverrideNull(row.Item("FlightStartDate"), "")
          mdteFlightEndDate = u.OverrideNull(row.Item("FlightEndDate"), "")
          miFlightInterval = u.OverrideNull(row.Item("FlightInterval"), 3)
        End If
      End If
      ' The billing basis comes from the client's company row, and only when the project has a
      ' client key above 0.
      If (u.OverrideNull(row.Item("ClientKey"), 0) > 0) Then
        row = f.GetCompanyRow(row.Item("ClientKey"))
        If (Not row Is Nothing) Then
          miBillAt = u.OverrideNull(row.Item("BCBillAt"), 0)
        End If
      End If
    End If


    If msProjectNumber.Length > 0 Then
      ' The result 0 means an unknown project and -1 means the project does not belong to the
      ' selected GL company; each has its own message.
      mlProjectKey = f.ValidProjectGLCompany(s.CompanyKey, msProjectNumber, s.UserKey, 0, mlGLCompanyKey, -1, 1)
      If mlProjectKey = 0 Then
        u.ErrorAdd("The Project Number is not valid")
      ElseIf mlProjectKey = -1 Then
        u.ErrorAdd("The Project is invalid for the selected Company.")
      Else
        row = f.GetProjectRow(mlProjectKey)
        ' A valid project replaces the class with the project's default class.
        msClassID = f.DefaultClassID(s.CompanyKey, mlProjectKey)
      End If
    End If

  End Sub

  ''' <summary>
  ''' Looks up the entered station within the company for media kind 2. For a new order it fills
  ''' vendor, item and contact from it; saved orders ignore the result.
  ''' </summary>
  Private Sub ChangeStation()

    d.RemoveParameters(False)
    d.AddParameter("@StationID", msStationID, 0, 0)
    d.AddParameter("@MediaKind", 2, 0, 0)
    d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
    row = d.ExecuteDataRow("sptCompanyMediaGetByStationID")
    If d.Populated Then
      If mbAddMode Then
        msVendorID = u.OverrideNull(row.Item("VendorID"))
        msItemID = u.OverrideNull(row.Item("ItemID"))
        msContact = u.OverrideBlank(row.Item("Contact"))
      End If
    End If

  End Sub

  ''' <summary>
  ''' Picks up the GL company's address when one is set; a company without an address (key 0) keeps
  ''' the order's current address.
  ''' </summary>
  Private Sub ChangeGLCompany()
    d.RemoveParameters(False)
    d.AddParameter("@GLCompanyKey", SqlDbType.Int, mlGLCompanyKey)
    Dim dr As DataRow = d.ExecuteDataRow("sptGLCompanyGet")
    If d.Populated Then
      If (u.OverrideNull(dr("AddressKey"), 0) > 0) Then
        mlCompanyAddressKey = u.OverrideNull(dr("AddressKey"), 0)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Builds the warning box HTML with the theme's error icon spanning two rows, a Warning header
  ''' and the given text in the cell below.
  ''' </summary>
  Protected Function RenderWarning(ByVal sWarningString As String) As String
    Dim sHTML As String = String.Empty

    ' WarningBox
    sHTML = "<table border=0 cellpadding=0 cellspacing=0 width=""100%"" >"

    sHTML &= "<tr>"
    sHTML &= "<td rowspan=2 class=""ErrorBox"" valign=top><image class=""clearpng"" src=""../images/" & mlTheme & "/error.png""></td>"
    sHTML &= "<td class=""ErrorHeader"" width=""100%"">Warning</td>"
    sHTML &= "</tr><tr>"
    sHTML &= "<td class=""ErrorBox"" width=""100%"">" & sWarningString & "</td>"
    sHTML &= "</tr></table>"

    Return sHTML
  End Function

  ''' <summary>
  ''' Validates the project chosen for a copy. It uses the GL company restricted check when that
  ''' restriction is on, reports 0 and -1 separately, and on success rechecks the copy task against
  ''' the new project.
  ''' </summary>
  Protected Sub CheckCopyProject()
    If msCopyProjectNumber.Length > 0 Then
      If s.RestrictToGLCompany Then
        mlCopyProjectKey = f.ValidProjectGLCompany(s.CompanyKey, msCopyProjectNumber, s.UserKey, 4, mlGLCompanyKey, -1, 1)
      Else
        mlCopyProjectKey = f.ValidProject(s.CompanyKey, msCopyProjectNumber, s.UserKey, 4, -1, 1, 0)
      End If
      If mlCopyProjectKey = 0 Then
        u.ErrorAdd("Copy Order:  The project number is invalid. Verify that is active and you are assigned to the project.")
      ElseIf mlCopyProjectKey = -1 Then
        u.ErrorAdd("Copy Order:  The Project is invalid for the selected Company.")
      Else
        CheckCopyTask()
      End If
    End If
  End Sub

  ''' <summary>
  ''' Validates the estimate chosen for a copy and takes the copy project, task and class from that
  ''' estimate, resolving each one to a key.
  ''' </summary>
  Protected Sub CheckCopyChangeEstimate()

    If msCopyMediaEstimateID.Length > 0 Then
      mlCopyMediaEstimateKey = f.ValidMediaEstimate(s.CompanyKey, msCopyMediaEstimateID, -1)
      If mlCopyMediaEstimateKey = 0 Then
        u.ErrorAdd("Copy Order:  The media estimate entered is invalid")
      Else
        'a media estimate has been selected
        'populate defaults from media estimate
        d.RemoveParameters(False)
        d.AddParameter("@MediaEstimateKey", mlCopyMediaEstimateKey, 0, 0)
        row = d.ExecuteDataRow("sptMediaEstimateGet")
        ' The copy project and task are cleared first, so an estimate whose row is not found
        ' leaves no stale targets behind.
        msCopyProjectNumber = ""
        msCopyTaskID = ""
        If d.Populated Then
          msCopyProjectNumber = u.OverrideNull(row.Item("ProjectNumber"), "")
          ' The copy project is resolved from the estimate's project number without showing an
          ' error; its key then scopes the task lookup on the next line.
          mlCopyProjectKey = f.ValidProject(s.CompanyKey, msCopyProjectNumber, s.UserKey, 0, -1, 1, 0)
          msCopyTaskID = u.OverrideNull(row.Item("TaskID"), "")
          mlCopyTaskKey = f.ValidTask(mlCopyProjectKey, msCopyTaskID, TaskRestriction.Media, -1)
          msCopyClassID = u.OverrideNull(row.Item("ClassID"))
          mlCopyClassKey = f.ValidClassID(s.CompanyKey, msCopyClassID, -1)
        End If
      End If
    End If

  End Sub

  ''' <summary>
  ''' Checks the copy task against mlCopyProjectKey. An invalid task is blanked so that the form no
  ''' longer shows it, and an error is added.
  ''' </summary>
  Protected Sub CheckCopyTask()
    ' Validation for Task
    If msCopyTaskID.Length > 0 Then
      mlCopyTaskKey = f.ValidTask(mlCopyProjectKey, msCopyTaskID, TaskRestriction.Media, -1)
      If mlCopyTaskKey = 0 Then
        msCopyTaskID = String.Empty
        u.ErrorAdd("Copy Order:  The Task ID is invalid for this project")
      End If
    End If

  End Sub

  Private Sub Prebill()
    ' The conditions behind the Prebill menu are checked again on the server, here together with
    ' approved status 4, so a posted Prebill on an unapproved order does nothing.
    If s.Right("billingeditinvoice") And miStatus = 4 And ((miBCClientLink = 1 And msProjectNumber.Length > 0) Or (miBCClientLink = 2 And msMediaEstimateID.Length > 0)) Then
      d.RemoveParameters(False)
      d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, mlPurchaseOrderKey, 0, 0)
      d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
      d.ExecNonQuery("sptPurchaseOrderPrebill")

      ' Each negative result explains why no invoice was created; unknown codes are shown with
      ' their number.
      If d.ReturnValue < 0 Then
        Select Case d.ReturnValue
          Case -1
            u.ErrorAdd("All line items have either been billed or have vendor invoices applied")
          Case -2
            u.ErrorAdd("There is no project number specified on the header of the order")
          Case -3
            u.ErrorAdd("There is no " & s.LangS("Client") & " assigned to the selected project on the header of the order")
          Case -4
            u.ErrorAdd("Some of the projects to be billed have been closed")
          Case -7
            u.ErrorAdd("There is no estimate specified on the header of the order")
          Case -8
            u.ErrorAdd("There is no " & s.LangS("Client") & " assigned to the selected estimate on the header of the order")
          Case Else
            u.ErrorAdd("The system was not able to create the invoice. " & d.ReturnValue)
        End Select
      Else
        f.LogEvent(s, "Broadcast Order", mlPurchaseOrderKey, "Prebilled", 0, "Broadcast Order " & msPurchaseOrderNumber & " was prebilled", msPurchaseOrderNumber, "", 0)
        ' A positive result is the key of the created invoice and is opened by the InvoiceOpen
        ' script; a result of 0 is logged without opening anything.
        If d.ReturnValue > 0 Then
          AddScript("invoice_open", "InvoiceOpen(" & d.ReturnValue & ");")
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Approves the order when its stored net total is within the user's BCLimit. It sets status 4
  ''' with the current user as approver, logs the approval and emails the creator. Above the limit
  ''' nothing changes and no message is added.
  ''' </summary>
  Private Sub Approve()
    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, mlPurchaseOrderKey)
    ' The order is read again from the database so that the limit check uses the stored total and
    ' company rather than posted values; any other company returns silently.
    Dim oOrderDR As DataRow = d.ExecuteDataRow("sptPurchaseOrderGet")
    If Not d.Populated Then Return
    If u.OverrideNull(oOrderDR.Item("CompanyKey"), 0) <> s.CompanyKey Then Return
    mcNetAmount = u.OverrideNull(oOrderDR.Item("TotalCost"), 0, 2)

    If mcNetAmount <= s.BCLimit Then
      d.RemoveParameters(False)
      d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey), 0, 0)
      d.AddParameter("@Status", SqlDbType.SmallInt, 16, 4, 0, 0)
      d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
      d.AddParameter("@ApprovalComments", SqlDbType.VarChar, 300, DBNull.Value, 0, 0)
      d.ExecNonQuery("sptPurchaseOrderUpdateStatus")
      miStatus = 4

      d.RemoveParameters(False)
      d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, mlPurchaseOrderKey)
      Dim row2 As DataRow = d.ExecuteDataRow("sptPurchaseOrderGet")
      'add log entry
      f.LogEvent(s, "Broadcast Order", mlPurchaseOrderKey, "Approved", 0, "Broadcast Order " & msPurchaseOrderNumber & " was approved", msPurchaseOrderNumber, "", 0)
      ' The creator is notified only when the creator is known and is not the approving user.
      If u.OverrideNull(row2("CreatedByKey"), 0) > 0 And u.OverrideNull(row2("CreatedByKey"), 0) <> s.UserKey Then
        Dim r As DataRow = f.GetUserRow(row2("CreatedByKey"))
        If Not IsNothing(r) Then
          'create message to user that created it
          If (u.OverrideNull(r("Email"))).Length > 0 Then
            ' Mail goes out only when the creator has an email address and the email_bc.aspx body
            ' could be built; the sender is the user's email, or the system address when that is
            ' blank.
            Dim oSMTP As New SMTP(s, Nothing)
            If (oSMTP.GetBodyFromPage(s.CompanyKey, "media", u.BuildLink("email_bc.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=2&PurchaseOrderKey=" & mlPurchaseOrderKey, False), False, True)) Then
              oSMTP.AddTo(r("Email"), "")
              oSMTP.Subject = "Your Broadcast Order has been approved"
              oSMTP.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@notifications.example"))
              oSMTP.SendMail("", "", 0)
            End If
          End If
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Rejects the order by setting status 3 with the current user as approver. It logs the rejection
  ''' and emails the creator in the same way as Approve, with no limit check.
  ''' </summary>
  Private Sub Reject()
    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey), 0, 0)
    d.AddParameter("@Status", SqlDbType.SmallInt, 16, 3, 0, 0)
    d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
    d.AddParameter("@ApprovalComments", SqlDbType.VarChar, 300, DBNull.Value, 0, 0)
    d.ExecNonQuery("sptPurchaseOrderUpdateStatus")
    miStatus = 3
    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, mlPurchaseOrderKey)
    Dim row2 As DataRow = d.ExecuteDataRow("sptPurchaseOrderGet")
    'add log entry
    f.LogEvent(s, "Broadcast Order", mlPurchaseOrderKey, "Rejected", 0, "Broadcast Order " & msPurchaseOrderNumber & " was rejected", msPurchaseOrderNumber, "", 0)
    If u.OverrideNull(row2("CreatedByKey"), 0) > 0 And u.OverrideNull(row2("CreatedByKey"), 0) <> s.UserKey Then
      Dim r As DataRow = f.GetUserRow(row2("CreatedByKey"))
      If Not IsNothing(r) Then
        'create message to user that created it
        If (u.OverrideNull(r("Email"))).Length > 0 Then
          Dim oSMTP As New SMTP(s, Nothing)
          ' Uses the same Action=2 email page as approval; only the subject line differs.
          If (oSMTP.GetBodyFromPage(s.CompanyKey, "media", u.BuildLink("email_bc.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=2&PurchaseOrderKey=" & mlPurchaseOrderKey, False), False, True)) Then
            oSMTP.AddTo(r("Email"), "")
            oSMTP.Subject = "Your Broadcast Order has been rejected"
            oSMTP.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@notifications.example"))
            oSMTP.SendMail("", "", 0)
          End If
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Sends the order for approval. It sets status 2 with a null approver, then emails the approvers
  ''' whose limits cover the net total for type 2 and the order's GL company. When an approver had
  ''' been chosen, only that user receives the mail.
  ''' </summary>
  Private Sub SubmitForApproval()

    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey), 0, 0)
    d.AddParameter("@Status", SqlDbType.SmallInt, 16, 2, 0, 0)
    ' The stored approver is cleared by the status call, but the approver from the posted form is
    ' still used below to filter recipients.
    d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
    d.AddParameter("@ApprovalComments", SqlDbType.VarChar, 300, DBNull.Value, 0, 0)
    d.ExecNonQuery("sptPurchaseOrderUpdateStatus")
    miStatus = 2
    Dim oSMTP As New SMTP(s, Nothing)
    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
    d.AddParameter("@OrderAmount", SqlDbType.Money, mcNetAmount)
    d.AddParameter("@Type", 2, 0, 0)
    d.AddParameter("@GLCompanyKey", mlGLCompanyKey, 0, 0)

    Dim dv As DataView = d.ExecuteDataView("sptPurchaseOrderGetApproverList")
    If mlApprovedByKey > 0 Then
      ' For example, with approver key 57 only the row whose UserKey is 57 gets the mail; with key
      ' 0 every listed approver is added as a recipient.
      dv.RowFilter = "UserKey = " & mlApprovedByKey
    End If


    ' The body comes from email_bc.aspx with Action=1; if it cannot be built no mail is sent,
    ' while the status change above still stands.
    If oSMTP.GetBodyFromPage(s.CompanyKey, "media", u.BuildLink("email_bc.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=1&PurchaseOrderKey=" & mlPurchaseOrderKey, False), False, True) Then
      For Each rowView As DataRowView In dv
        oSMTP.AddTo(u.OverrideNull(rowView("Email")), u.OverrideNull(rowView("UserName")))
      Next
      oSMTP.Subject = "A Broadcast Order has been sent to you for review"
      oSMTP.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@notifications.example"))
      oSMTP.SendMail("", "", 0)
    End If
  End Sub

  ''' <summary>
  ''' Returns an approved order to status 1 with no approver. It logs the change with the vendor ID
  ''' and raises the revision in memory; the procedure can still refuse with -1 (prebilled) or -2
  ''' (vendor invoices applied).
  ''' </summary>
  Private Sub Unapprove()

    'If the order has been billed, or has vendor invoices, it cannot be unapproved.
    If mcAppliedNet = 0 And mcAmountBilled = 0 Then

      d.RemoveParameters(False)
      d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey), 0, 0)
      d.AddParameter("@Status", SqlDbType.SmallInt, 16, 1, 0, 0)
      d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
      d.AddParameter("@ApprovalComments", SqlDbType.VarChar, 300, DBNull.Value, 0, 0)
      d.ExecNonQuery("sptPurchaseOrderUpdateStatus")

      If d.ReturnValue < 0 Then
        Select Case d.ReturnValue
          Case -2
            u.ErrorAdd("The PO could not be unapproved because it has vendor invoices applied to it")
          Case -1
            u.ErrorAdd("The PO could not be unapproved because it has already been prebilled")
        End Select
      Else
        f.LogEvent(s, "Broadcast Order", mlPurchaseOrderKey, "Unapproved", 0, "Broadcast Order " & msPurchaseOrderNumber & " was unapproved", msPurchaseOrderNumber, msVendorID, 0)

        miStatus = 1
        ' Only the in-memory revision goes up here, and the new value is written back as the
        ' Revision hidden field.
        mlRevision += 1
      End If
    End If

  End Sub

  ''' <summary>
  ''' Closes the order through sptPurchaseOrderClose, marks it closed, logs it, and opens any
  ''' voucher the procedure returns, if the user has the voucher edit right.
  ''' </summary>
  Private Sub Close()

    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey), 0, 0)
    d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
    ' The procedure returns a voucher key in this output parameter, read after execution; 0 or
    ' null means no voucher to open.
    d.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
    d.ExecNonQuery("sptPurchaseOrderClose")

    miClosed = 1
    f.LogEvent(s, "Broadcast Order", mlPurchaseOrderKey, "Closed", 0, "Broadcast Order " & msPurchaseOrderNumber & " was closed", msPurchaseOrderNumber, "", 0)

    ' Get return: VoucherKey
    Dim lVoucherKey As Long = u.OverrideNull(d.GetParameterValue("@VoucherKey"), 0)
    If lVoucherKey > 0 And s.Right("purch_editvoucher") Then
      AddScript("voucher_open", "VoucherOpen(" & lVoucherKey & ");")
    End If
  End Sub

  ''' <summary>
  ''' Runs the broadcast order report for this single order, passing the print option from
  ''' PrintOptionDD (1 all lines, 2 open lines only).
  ''' </summary>
  Private Sub Print()
    AddParam("PurchaseOrderKeys", CStr(mlPurchaseOrderKey))
    AddParam("PrintOption", CStr(miPrintOption))
    RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.MediaBroadcastOrder(), True, Nothing)
  End Sub

  ''' <summary>
  ''' Runs the traffic report for this order.
  ''' </summary>
  Private Sub PrintTraffic()
    AddParam("PurchaseOrderKey", CStr(mlPurchaseOrderKey))
    RunReport("rptBOTraffic")
  End Sub

  ''' <summary>
  ''' Reopens the order by setting Closed to 0 through sptPurchaseOrderChangeClose, then logs it.
  ''' </summary>
  Private Sub Reopen()
    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, mlPurchaseOrderKey, 0, 0)
    d.AddParameter("@Closed", 0, 0, 0)
    d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
    d.ExecNonQuery("sptPurchaseOrderChangeClose")
    miClosed = 0

    f.LogEvent(s, "Broadcast Order", mlPurchaseOrderKey, "Reopened", 0, "Broadcast Order " & msPurchaseOrderNumber & " was reopened", msPurchaseOrderNumber, "", 0)
  End Sub

  ''' <summary>
  ''' Stamps the current user as LastUpdateBy on this order, limited to the user's company.
  ''' </summary>
  Private Sub SetLastUpdateBy()
    d.RemoveParameters(False)
    d.ExecNonQuery(CommandType.Text, "Update tPurchaseOrder Set LastUpdateBy = " & s.UserKey & " Where CompanyKey = " & s.CompanyKey & " And PurchaseOrderKey = " & mlPurchaseOrderKey, True)
  End Sub

  ''' <summary>
  ''' Billing basis options 0 Gross, 1 Net and 2 Commission Only, with miBillAt selected.
  ''' </summary>
  Protected Function BillAtDD() As String
    Dim sHTML As String
    sHTML = "<option value='0'>Gross</option><option value='1'>Net</option><option value='2'>Commission Only</option>"

    Return u.DDSetSelected(sHTML, miBillAt)
  End Function

  ''' <summary>
  ''' Display mode options; the values are not in numeric order, as 2 Gross Only is listed before 1
  ''' Net Only.
  ''' </summary>
  Protected Function OrderDisplayModeDD() As String
    Dim sHTML As String
    sHTML = "<option value='2'>Gross Only</option><option value='1'>Net Only</option><option value='3'>Gross and Net</option>"

    Return u.DDSetSelected(sHTML, miOrderDisplayMode)
  End Function

  ''' <summary>
  ''' Order type dropdown for the company with the current type selected; its change is handled by
  ''' the ChangeType command.
  ''' </summary>
  Protected Function PurchaseOrderTypeDD() As String
    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
    d.AddParameter("@PurchaseOrderTypeKey", mlPurchaseOrderTypeKey, 0, 0)
    Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptPurchaseOrderTypeGetList"), "PurchaseOrderTypeName", "PurchaseOrderTypeKey", "", ""), mlPurchaseOrderTypeKey)
  End Function

  ''' <summary>
  ''' Header text choices are the company's standard texts of type PO Header, with the current one
  ''' selected; FooterTextDD does the same for PO Footer.
  ''' </summary>
  Protected Function HeaderTextDD() As String
    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
    d.AddParameter("@Type", SqlDbType.VarChar, 50, "PO Header", 0, 0)
    d.AddParameter("@StandardTextKey", mlHeaderTextKey, 0, 0)
    Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptStandardTextGetDD"), "TextName", "StandardTextKey", "", ""), mlHeaderTextKey)
  End Function

  Protected Function FooterTextDD() As String
    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
    d.AddParameter("@Type", SqlDbType.VarChar, 50, "PO Footer", 0, 0)
    d.AddParameter("@StandardTextKey", mlFooterTextKey, 0, 0)
    Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptStandardTextGetDD"), "TextName", "StandardTextKey", "", ""), mlFooterTextKey)
  End Function

  ''' <summary>
  ''' Maps miStatus 1 to 4 to display text; any other value, such as 0 from a null Status column,
  ''' falls through and returns Nothing.
  ''' </summary>
  Public Function StatusName() As String
    Select Case miStatus
      Case 1
        Return "Not Sent For Approval"
      Case 2
        Return "Sent for Approval"
      Case 3
        Return "Rejected"
      Case 4
        Return "Approved"
    End Select
  End Function

  ''' <summary>
  ''' Approvers whose limit covers the current net total for type 2 and the order's GL company; the
  ''' blank first option means any approver within the limit.
  ''' </summary>
  Public Function ApproverDD() As String
    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
    d.AddParameter("@OrderAmount", SqlDbType.Money, mcNetAmount)
    d.AddParameter("@Type", 2, 0, 0)
    d.AddParameter("@UserKey", mlApprovedByKey, 0, 0)
    d.AddParameter("@GLCompanyKey", mlGLCompanyKey, 0, 0)
    Dim sNA As String = "Anyone approved for this limit"

    Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptPurchaseOrderGetApproverList"), "UserName", "UserKey", sNA, ""), mlApprovedByKey)
  End Function

  ''' <summary>
  ''' Interval options 1 Daily, 2 Weekly and 3 Summary; 3 is the default used by ClearForm, GetData
  ''' and ReadForm.
  ''' </summary>
  Protected Function FlightIntervalDD() As String
    Dim sReturn As String = String.Empty

    sReturn = "<option value='1'>Daily</option>"
    sReturn &= "<option value='2'>Weekly</option>"
    sReturn &= "<option value='3'>Summary</option>"

    Return u.DDSetSelected(sReturn, miFlightInterval)
  End Function

  Protected Function FormatLineNumber(ByVal row As DataRowView) As String
    Dim msg As String
    Dim liLine As Integer
    Dim liAdj As Integer

    liLine = u.OverrideNull(row("LineNumber"), 0)
    liAdj = u.OverrideNull(row("AdjustmentNumber"), 0)
    If (liAdj > 0) Then
      msg = liLine.ToString & "." & liAdj.ToString
    Else
      msg = liLine.ToString
    End If
    Return msg
  End Function

  ''' <summary>
  ''' The first option has an empty value and stands for the company's default address; the
  ''' company's addresses follow with the current one selected.
  ''' </summary>
  Protected Function AddressDD() As String
    Dim sReturn As String = String.Empty
    sReturn = "<option value=''>Use Company's Default Address</option>"
    sReturn &= f.GetAddressDD(mlCompanyAddressKey, s.CompanyKey, "", "", 0, False)
    Return sReturn
  End Function
  ''' <summary>
  ''' Print options 1 All Lines and 2 Open Lines Only, with miPrintOption selected.
  ''' </summary>
  Protected Function PrintOptionDD() As String
    Dim sHTML As String
    sHTML = "<option value='1'>All Lines</option><option value='2'>Open Lines Only</option>"
    Return u.DDSetSelected(sHTML, miPrintOption)
  End Function

  ''' <summary>
  ''' Points the custom field control at the right field set before its values are loaded. An order
  ''' with no saved set uses its type's header field set. An order with a saved set uses that set.
  ''' With neither, only the data load runs.
  ''' </summary>
  Private Sub LoadCF()

    moCF.Session = s

    If mlCustomFieldKey = 0 Then
      If mlPurchaseOrderTypeKey > 0 Then
        d.RemoveParameters(False)
        d.AddParameter("@PurchaseOrderTypeKey", SqlDbType.Int, mlPurchaseOrderTypeKey)
        Dim oDR As DataRow = d.ExecuteDataRow("sptPurchaseOrderTypeGet")
        ' The type's header field set defines which fields a new set shows; the order's own set is
        ' created later by UpdateCF.
        moCF.FieldSetKey = u.OverrideNull(oDR("HeaderFieldSetKey"), 0)
      End If
    Else
      moCF.ObjectFieldSetKey = mlCustomFieldKey
    End If

    moCF.GetData()
  End Sub

  ''' <summary>
  ''' Saves the custom field values from the form. The first time a set is created, its key is
  ''' written into tPurchaseOrder; failures are added as errors.
  ''' </summary>
  Private Sub UpdateCF()
    Dim bAddMode As Boolean

    ' Whether a set existed is captured before UpdateFromForm, because a successful call replaces
    ' mlCustomFieldKey with the control's key.
    If mlCustomFieldKey = 0 Then bAddMode = True

    If moCF.UpdateFromForm(False, True) Then
      mlCustomFieldKey = moCF.ObjectFieldSetKey
      ' Assign the new UDF key to the entity
      If (bAddMode) Then
        ' Only a newly created set has to be linked to the order; later saves reuse the same key,
        ' which Update also sends as @CustomFieldKey.
        d.RemoveParameters(False)
        d.ExecNonQuery(CommandType.Text, "Update tPurchaseOrder Set CustomFieldKey = " & mlCustomFieldKey & ", LastUpdateBy = " & s.UserKey & " Where PurchaseOrderKey = " & mlPurchaseOrderKey, True)
      End If
    Else
      AppendError(moCF.ErrorString)
    End If
  End Sub
End Class
End Namespace
