' Drives the line-item tab of a media insertion order. Each request first loads the order header,
' then does one of two things: on first display it shows a blank or stored line, and on a postback
' it reads the posted line and runs the command named by the clicked button. Header values load
' first and also serve as defaults for a new line, because GetPOData copies the header project,
' task, item and class into the line fields and ClearForm keeps them. Saving validates through
' ValidateForm, writes through Insert or Update, and then stores the custom fields. After the
' command, GetList binds the order's lines, and the tabs, actions, buttons and hidden fields are
' built from the status, billing and closed flags just loaded.
Option Explicit On

Imports GALTEVIO.Framework.Controls
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports

Namespace Media
Public Class io_detail
  Inherits GALTEVIO.Framework.ReportPage
  ' primary keys
  Protected mlPurchaseOrderDetailKey As Long
  ''' <summary>
  ''' Order whose lines are shown. Page_Load redirects to io.aspx when the query string gives none,
  ''' and every header, list and status call keys on it.
  ''' </summary>
  Protected mlPurchaseOrderKey As Long
  ''' <summary>
  ''' Displayed line number. FormatLineNumber and FormatLineNumberTitle add the adjustment number
  ''' after a dot when that number is above zero.
  ''' </summary>
  Protected mlLineNumber As Long
  Protected mlAdjustmentNumber As Long
  Protected mlMediaRevisionReasonKey As Long
  Protected msLinkID As String
  ' fields
  Protected mlProjectKey As Long
  ''' <summary>
  ''' Set by ValidateForm from the task ID. It stays 0 when no task is given or the task check
  ''' fails.
  ''' </summary>
  Protected mlTaskKey As Long
  Protected mlClassKey As Long
  Protected msShortDescription As String
  Protected msLongDescription As String
  Protected mlItemKey As Long
  Protected mdQuantity As Double
  Protected mcUnitCost As Double
  Protected msUnitDescription As String
  ''' <summary>
  ''' Line net cost. GetMarkup derives it from the gross amount and the markup percentage.
  ''' </summary>
  Protected mcTotalCost As Double
  Protected miBillable As Integer
  ''' <summary>
  ''' Markup percentage. ClearForm takes it from GetPrintCommission unless the header markup mode is
  ''' 2, in which case it uses the header's IOCommission.
  ''' </summary>
  Protected mdMarkup As Double
  ''' <summary>
  ''' Line gross amount. GetItemDefaults seeds it from the item's UnitRate.
  ''' </summary>
  Protected mcBillableCost As Double
  Protected mcAppliedCost As Double
  Protected mcOriginalCost As Double
  Protected mlMakeGoodDetailKey As Long
  Protected mlSpecSheetKey As Long
  Protected mlCustomFieldKey As Long
  Protected mlQuoteReplyDetailKey As Long
  ''' <summary>
  ''' mlInvoiceLineKey is the client invoice line tied to the detail row, and a nonzero value hides
  ''' Delete and Prebill Line. mlLineCount holds the header's MaxLine and is used to number a new
  ''' line.
  ''' </summary>
  Protected mlInvoiceLineKey, mlLineCount As Long
  Protected mdteApprovedDate As String
  Protected mlApprovedByKey As Long
  Protected msApprovalComments As String
  ''' <summary>
  ''' Header status. SubmitForApproval sets 2, Approve sets 4 and Unapprove sets 1. Values below 4
  ''' offer approval actions, while 4 and above offer the billing and closing ones.
  ''' </summary>
  Protected miStatus As Integer
  ''' <summary>
  ''' Header closed flag. Close sets it to 1, and a closed header shows Open Line in place of Close
  ''' Line.
  ''' </summary>
  Protected miClosed As Integer
  Protected msProjectNumber As String
  Protected msTaskID As String
  Protected msItemID As String
  Protected msClassID As String = ""
  Protected mlPurchaseOrderTypeKey As Long
  Protected mlFieldSetKey As Long
  Protected msFieldSetName As String
  Protected msPurchaseOrderNumber As String
  Protected miHeaderStatus As Integer
  Protected miHeaderClosed As Integer
  Protected miPrinted As Integer
  Protected miPrintOption As Integer
  Protected miDownloaded As Integer
  ''' <summary>
  ''' mcNetAmount, mcGrossAmount and mcAppliedNet are header totals kept beside their line
  ''' counterparts. GetMarkup also overwrites mcNetAmount with the line's net, and the approval test
  ''' compares mcNetAmount with the user's PO limit.
  ''' </summary>
  Protected mcNetAmount, mcGrossAmount, mcAppliedNet, mcAmountBilled, mcLineAppliedNet, mcLineAmountBilled As Double
  ''' <summary>
  ''' ClearForm copies this from the header's GetMarkupFrom, GetMarkup replaces it, and it travels
  ''' back in the MarkupMode hidden field.
  ''' </summary>
  Protected miMarkupMode As Short
  Protected msInvoiceNumber As String
  Protected mlInvoiceKey As Long
  ''' <summary>
  ''' Project on the order header. When it is set, a new line locks its office and takes its default
  ''' class from that project, and Prebill Order can be offered.
  ''' </summary>
  Protected mlHeaderProjectKey As Long
  Protected mlHeaderTaskKey As Long
  Protected mlCompanyKey As Long
  ''' <summary>
  ''' Grid of every line on the order, bound by GetList.
  ''' </summary>
  Protected PageList As GALTEVIO.Framework.Controls.DataGrid
  ''' <summary>
  ''' Custom fields for the current line. LoadCF picks the field set they show and UpdateCF saves
  ''' them.
  ''' </summary>
  Protected moCF As New GALTEVIO.Framework.Controls.CustomFields
  Protected msCustomFields, msDetailOrderDate, msUserDate1, msUserDate2, msUserDate3, msUserDate4, msUserDate5, msUserDate6 As String
  ''' <summary>
  ''' Day counts read from the header's Date1Days to Date6Days and sent to the browser in hidden
  ''' fields.
  ''' </summary>
  Protected mlUserDate1Days, mlUserDate2Days, mlUserDate3Days, mlUserDate4Days, mlUserDate5Days, mlUserDate6Days As String
  Protected miHeaderGetMarkupFrom As Short
  Protected mdHeaderMarkup As Double
  Protected miBilled As Short
  ''' <summary>
  ''' Client link mode. Mode 1 requires a project on the line and takes the office from it; mode 2
  ''' takes class and office from the header's media estimate. The company preference sets it first,
  ''' and on postbacks the posted hidden field replaces it.
  ''' </summary>
  Protected miIOClientLink As Short
  ''' <summary>
  ''' Line closed flag. A closed line gets only Save and Cancel, with the select-update lock set.
  ''' </summary>
  Protected miLineClosed As Short
  ''' <summary>
  ''' GetOverBudgetWarning fills this with a message after a successful save.
  ''' </summary>
  Protected WarningBox As System.Web.UI.HtmlControls.HtmlGenericControl
  ''' <summary>
  ''' Company preference IOAllowChangesAfterClientInvoice. A value of 1 keeps a line editable after
  ''' it is on a client invoice.
  ''' </summary>
  Protected miAllowChangesAfterClientInvoice As Short = 0
  ''' <summary>
  ''' Company preference passed to the client-side AddAdjustment call behind the Add Revision
  ''' button.
  ''' </summary>
  Protected miShowAdjustmentsAsSingleLine As Short = 1
  ''' <summary>
  ''' Header and line BillingDetail flags. The header flag hides Unapprove, Close PO and Prebill
  ''' Order. The line flag hides Prebill Line, Delete and Close Line, and also Save on an editable
  ''' line.
  ''' </summary>
  Protected miBillingDetailPO As Short = 0
  Protected miBillingDetailPOD As Short = 0
  Protected miBillingID As Long
  ''' <summary>
  ''' Grid sort expression, kept across postbacks in the _sort hidden field.
  ''' </summary>
  Protected msSort As String = ""
  ''' <summary>
  ''' Key returned by the order copy, used only to redirect to the copy's header page.
  ''' </summary>
  Protected mlNewPurchaseOrderKey As Long
  Protected mlOfficeKey As Long
  Protected msOfficeName As String
  ''' <summary>
  ''' True when the project or estimate fixes the office. Page_Load then writes the office key and
  ''' name into hidden fields.
  ''' </summary>
  Protected mbLockOffice As Boolean
  Protected mbSelectUpdateLock As Boolean
  Protected mlDepartmentKey As Long
  Protected msDepartmentName As String
  Protected ProjectRow As DataRow
  Protected miBCClientLink As Integer
  ''' <summary>
  ''' GL company on the header. Project validation, the office dropdown and the approver list are
  ''' all limited to it.
  ''' </summary>
  Protected mlHeaderGLCompanyKey As Long
  Protected msMediaEstimateID As String
  ''' <summary>
  ''' Resolved from msMediaEstimateID by GetEstimateDefaults. A nonzero value locks the office when
  ''' IOClientLink is not 1.
  ''' </summary>
  Protected mlMediaEstimateKey As Long
  Protected ItemRow As DataRow

  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()

  End Sub


  Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
    'CODEGEN: This method call is required by the Web Form Designer
    'Do not modify it using the code editor.
    InitializeComponent()
  End Sub

  ''' <summary>
  ''' Runs on every request. The header and preferences load before any branch because every branch
  ''' reads the status, line count and link mode they set. A first display shows either a blank line
  ''' (no detail key) or the stored one, and a postback reads the form and dispatches on
  ''' msCommandButton. The list, tabs, buttons and hidden fields are rebuilt after the command so
  ''' they reflect its result.
  ''' </summary>
  Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    UsingCalendar = True
    DualModeQS = True
    InitPage("media_editio", "")
    miTaskLookupRestrict = GALTEVIO.Framework.TaskRestriction.Media

    moCF.Session = s
    ' The grid sort arrives in the _sort post field. When it is blank, the list sorts by insertion
    ' date, then line number, then adjustment number, and the hidden field is seeded with
    ' DetailOrderDate.
    msSort = u.OverrideBlank(Request.Form("_sort"))
    If msSort.Length = 0 Then
      msSort = "DetailOrderDate, LineNumber, AdjustmentNumber"
      AddField("_sort", "DetailOrderDate")
    Else
      AddField("_sort", msSort)
    End If
    ' read in incoming variables
    mlPurchaseOrderDetailKey = u.OverrideBlank(QS("PurchaseOrderDetailKey", False), 0, "")
    mlPurchaseOrderKey = u.OverrideBlank(QS("PurchaseOrderKey", False), 0, "")
    mlCompanyKey = s.CompanyKey
    ' The listing page is this same page for the same order with no line selected, so Cancel and a
    ' successful Delete return to the order's line list.
    msListingPage = u.BuildLink("io_detail.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey, False)
    If mlPurchaseOrderKey = 0 Then
      Response.Redirect("io.aspx")
    End If
    Dim dtRowPref As DataRow = f.GetPreferenceRow(s.CompanyKey)
    miIOClientLink = u.OverrideNull(dtRowPref("IOClientLink"), 1)
    ' GetPOData must come before ClearForm and ReadForm. It supplies the line count, markup mode,
    ' header project and order type they use, and it copies the header project, task, item and
    ' class into the line fields as defaults.
    GetPOData()
    GetPreferences()
    If IsPostBack = False Then
      If mlPurchaseOrderDetailKey = 0 Then
        ClearForm()
        mbAddMode = True
        ' A header item makes a new line start with that item's descriptions, department and gross
        ' rate.
        If msItemID.Length > 0 Then
          GetItemDefaults()
        End If
      Else
        GetData()
        LoadCF()
        ' ProjectLocked returns False, so focus goes to the project number here.
        If Not ProjectLocked() Then SetFocus("ProjectNumber")
        mbAddMode = False
      End If
    Else
      ' LoadCF runs after ReadForm so that the posted FieldSetKey and CustomFieldKey decide which
      ' custom fields are rebound.
      ReadForm()
      LoadCF()
      Select Case msCommandButton
        Case "Save"
          If mbAddMode Then
            Insert()
            ' The project rollup follows inserts only; the update branch does not call it.
            ProjectRollup()
          Else
            Update()
          End If
          ' Custom fields are stored only when the line save raised no error. The form resets to a
          ' fresh line only when both steps succeeded; otherwise the posted values stay on screen
          ' with the errors.
          If u.ErrorCount = 0 Then
            UpdateCF()
          End If
          If u.ErrorCount = 0 Then
            ClearForm()
            mbAddMode = True
            ' Reloads the header after the save so the totals, line count and status reflect the
            ' new or changed line.
            GetPOData()
          End If
        Case "Add Revision"
          ' On the server this only reloads the stored line.
          GetData()
        Case "New"
          ClearForm()
          mbAddMode = True
          GetPOData()
        Case "Cancel"
          Cancel()
        Case "Delete"
          Delete()
          GetPOData()
        Case "ChangeType"
          SetFocus("FieldSetKey")
        Case "GetMarkupP"
          GetMarkup()
          If Not ProjectLocked() Then SetFocus("ProjectNumber")
        Case "GetMarkupT"
          GetMarkup()
          SetFocus("TaskID")
        Case "GetMarkupI"
          ' GetItemDefaults runs first so that the item's gross rate is in place when GetMarkup
          ' derives the net from it.
          GetItemDefaults()
          GetMarkup()
          SetFocus("ItemID")
        Case "Approve"
          Approve()
        Case "SubmitForApproval"
          SubmitForApproval()
        Case "Open Line"
          ' After a line is reopened or closed, the form returns to a new line with the header
          ' reloaded, because the closed state changes which buttons apply.
          Reopen()
          GetPOData()
          mbAddMode = True
          ClearForm()
        Case "Close Line"
          CloseLine()
          GetPOData()
          mbAddMode = True
          ClearForm()
        Case "Prebill"
          Prebill()
        Case "PrebillLine"
          PrebillLine()
        Case "Close"
          Close()
          GetPOData()
        Case "Unapprove"
          Unapprove()
        Case "Copy"
          CopyPO()
        Case "Print"
          Print()
        Case "Copy Line"
          Dim lNewDetailKey As Long = CopyLine()
          ' On success the page reloads on the copied line. A zero key leaves the page as it was.
          If lNewDetailKey > 0 Then
            SetLastUpdateBy()
            Response.Redirect(u.BuildLink("io_detail.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey & "&PurchaseOrderDetailKey=" & lNewDetailKey, False))
          End If
      End Select
    End If

    ' The grid is bound after the command so it shows any insert, update or delete done above.
    GetList()

    msCustomFields = moCF.RenderForInput(False)

    With ctlFormTabs
      .Theme = mlTheme
      .CCSection = GALTEVIO.Framework.Controls.CCSection.Media
      .AddCrumb("Edit Order" & " (" & msPurchaseOrderNumber & ")", "")
      .AddTab("Order Info", u.BuildLink("io_header.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey, False), 80, False)
      .AddTab("Address / Instructions", u.BuildLink("io_headeraddr.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey, False), 80, False)
      .AddSelectedTab("Line Items", 80)
      .AddTab("Vendor Invoices", u.BuildLink("io_voucher.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey, False), 80, False)
      .AddTab("Client Invoices", u.BuildLink("io_invoice.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey, False), 80, False)
      ' Before approval, Approve shows only when the order net is within the user's PO limit and
      ' the user is the order's assigned approver; otherwise Submit for Approval shows for status
      ' 1 or 3. Example: a net of 4,000 with a limit of 5,000 and ApprovedByKey equal to the user
      ' gives Approve.
      If miStatus < 4 Then
        If mcNetAmount <= s.POLimit And mlApprovedByKey = s.UserKey Then
          .AddAction("Approve", "Submit('Approve');", "#")
        Else
          If miStatus = 1 Or miStatus = 3 Then
            .AddAction("Submit for Approval", "Submit('SubmitForApproval');", "#")
          End If
        End If
      Else
        ' Unapprove needs the accteditanytime right, no vendor cost applied, an unbilled order and
        ' no header billing detail.
        If s.Right("accteditanytime") And mcAppliedNet = 0 And miBilled = 0 And miBillingDetailPO = 0 Then
          .AddAction("Unapprove", "Submit('Unapprove');", "#")
        End If
        If miClosed = 0 Then
          If miBillingDetailPO = 0 And miStatus = 4 Then
            .AddAction("Close PO", "Submit('Close');", "#")
          End If
        End If
        If s.Right("billingeditinvoice") And mlHeaderProjectKey > 0 And miBilled = 0 And miBillingDetailPO = 0 Then
          .AddAction("Prebill Order", "Submit('Prebill');", "#")
        End If
        ' Prebill Line is a form button rather than an action. It shows for the selected line when
        ' no vendor cost is applied, there is no client invoice line and there is no line billing
        ' detail.
        If s.Right("billingeditinvoice") And mlPurchaseOrderDetailKey > 0 And mcLineAppliedNet = 0 And mlInvoiceLineKey = 0 And miBillingDetailPOD = 0 Then
          ctlFormButtons.AddButton("Prebill Line", "Button", "Button", "Submit('PrebillLine');")
        End If
      End If
      .AddAction("Print", "Submit('Print');", "#")
    End With

    ' Office lock. In link mode 1 a project on the line fixes the office; in any other mode a
    ' resolved media estimate fixes it.
    If miIOClientLink = 1 Then
      If mlProjectKey > 0 Or msProjectNumber <> "" Then
        mbLockOffice = True
      End If
    Else
      If mlMediaEstimateKey > 0 Then
        mbLockOffice = True
      End If
    End If

    ' A line stays editable while it is open and is either not on a client invoice or allowed by
    ' IOAllowChangesAfterClientInvoice. Otherwise it is shown with the select-update lock, though
    ' Save and Cancel still appear.
    If miLineClosed = 0 And (mlInvoiceLineKey = 0 Or miAllowChangesAfterClientInvoice = 1) Then
      mbSelectUpdateLock = False
      If miBillingDetailPOD = 0 Then
        ctlFormButtons.AddButton(" Save ")
      End If
      ctlFormButtons.AddButton("Cancel")
      If mbAddMode = False Then
        ctlFormButtons.AddButton(" New ")
        If mcLineAppliedNet = 0 And mlInvoiceLineKey = 0 And miBillingDetailPOD = 0 Then
          ctlFormButtons.AddButton("Delete")
        End If
      End If
    Else
      mbSelectUpdateLock = True
      ctlFormButtons.AddButton(" Save ")
      ctlFormButtons.AddButton("Cancel")
    End If
    ' Revision, close/open and copy buttons apply only to a stored line. Close Line needs both the
    ' line and the order open, and Open Line shows whenever either one is closed.
    If mlPurchaseOrderDetailKey > 0 Then
      ctlFormButtons.AddButton("Add Revision", "javascript:AddAdjustment(" & miShowAdjustmentsAsSingleLine & ");")
      If miLineClosed = 0 And miClosed = 0 Then
        If miBillingDetailPOD = 0 Then
          ctlFormButtons.AddButton("Close Line")
        End If
      Else
        ctlFormButtons.AddButton("Open Line")
      End If
      If Not mbAddMode Then
        ctlFormButtons.AddButton("Copy Line")
      End If
    End If
    AddSecondButton()

    ' These hidden fields carry the page state into the next postback, where ReadForm reads them
    ' back.
    AddField("AddMode", mbAddMode)
    AddField("PurchaseOrderDetailKey", mlPurchaseOrderDetailKey)
    AddField("PurchaseOrderKey", mlPurchaseOrderKey)
    AddField("LineNumber", mlLineNumber)
    AddField("AdjustmentNumber", mlAdjustmentNumber)
    AddField("Quantity", mdQuantity)
    AddField("MediaRevisionReasonKey", mlMediaRevisionReasonKey)
    AddField("CustomFieldKey", mlCustomFieldKey)
    AddField("MarkupMode", miMarkupMode)
    AddField("LineAppliedNet", mcLineAppliedNet)
    AddField("AmountBilled", mcAmountBilled)
    AddField("InvoiceLineKey", mlInvoiceLineKey)
    AddField("UserDate1Days", mlUserDate1Days)
    AddField("UserDate2Days", mlUserDate2Days)
    AddField("UserDate3Days", mlUserDate3Days)
    AddField("UserDate4Days", mlUserDate4Days)
    AddField("UserDate5Days", mlUserDate5Days)
    AddField("UserDate6Days", mlUserDate6Days)
    AddField("IOClientLink", miIOClientLink)
    AddField("BillingDetailPO", miBillingDetailPO)
    AddField("BillingDetailPOD", miBillingDetailPOD)
    AddField("SelectUpdateLock", mbSelectUpdateLock)
    ' The field set key and name are echoed only for a stored line.
    If Not mbAddMode Then
      AddField("FieldSetKey", mlFieldSetKey)
      AddField("FieldSetName", msFieldSetName)
    End If
    ' The office key and name are echoed only while the office is locked.
    If mbLockOffice Then
      AddField("OfficeKey", mlOfficeKey)
      AddField("OfficeName", msOfficeName)
    End If
    AddField("LinkID", msLinkID)

  End Sub

  ''' <summary>
  ''' Office dropdown with mlOfficeKey selected, restricted to the header's GL company.
  ''' </summary>
  Protected Function OfficeDD() As String
    Return f.GetOfficeDD(s, 1, "", mlOfficeKey, mlHeaderGLCompanyKey)
  End Function

  ''' <summary>
  ''' Department dropdown for the company with mlDepartmentKey selected.
  ''' </summary>
  Protected Function DepartmentDD() As String
    Return f.GetDepartmentDD(s.CompanyKey, 1, "", mlDepartmentKey)
  End Function

  ''' <summary>
  ''' Resets the line fields for a new line but keeps project, task, item and short description,
  ''' which GetPOData copied from the header. The new line number is the header's highest line plus
  ''' one, so MaxLine 4 gives 5. Class comes from the header project or the session default, markup
  ''' comes from the header according to its markup mode, and the custom fields reload for the
  ''' type's default field set.
  ''' </summary>
  Private Sub ClearForm()
    mlPurchaseOrderDetailKey = 0
    mlLineNumber = mlLineCount + 1
    mlAdjustmentNumber = 0
    mlMediaRevisionReasonKey = 0
    msLinkID = Nothing
    msLongDescription = Nothing
    mdQuantity = 1
    mcUnitCost = 0
    msUnitDescription = "Each"
    mcTotalCost = 0
    mcBillableCost = 0
    mcAppliedCost = 0
    mcOriginalCost = 0
    mlMakeGoodDetailKey = 0
    mlSpecSheetKey = 0
    mlCustomFieldKey = 0
    mlQuoteReplyDetailKey = 0
    mlInvoiceLineKey = 0
    mcLineAppliedNet = 0
    mcLineAmountBilled = 0
    ' SetDefaultFS resets mlFieldSetKey to the order type's detail field set.
    SetDefaultFS()
    msFieldSetName = ""
    miLineClosed = 0
    msUserDate1 = ""
    msUserDate2 = ""
    msUserDate3 = ""
    msUserDate4 = ""
    msUserDate5 = ""
    msUserDate6 = ""
    msDetailOrderDate = ""

    mcAmountBilled = 0

    If mlHeaderProjectKey > 0 Then
      mbLockOffice = True
      ' With a header project the office is locked and the class defaults from that project.
      msClassID = f.DefaultClassID(s.CompanyKey, mlHeaderProjectKey)
    Else
      msClassID = s.Session("GL_DefaultClassID")
    End If
    ' A header item keeps the department that GetItemDefaults fills afterwards. Without an item,
    ' the department is cleared.
    If msItemID.Length = 0 Then
      mlDepartmentKey = 0
    End If
    miMarkupMode = miHeaderGetMarkupFrom
    ' Markup mode 2 takes the header's commission. Any other mode looks it up for the header
    ' project, task and item.
    If miMarkupMode <> 2 Then
      mdMarkup = f.GetPrintCommission(mlCompanyKey, mlHeaderProjectKey, msTaskID, msItemID)
    Else
      mdMarkup = mdHeaderMarkup
    End If
    ' Zeroing the object field set key, with mlCustomFieldKey already 0, makes LoadCF start from a
    ' field set rather than a stored record.
    moCF.ObjectFieldSetKey = 0
    LoadCF()
    SetFocus("FieldSetKey")
    ' Falls back to the session default class when the header project gives none.
    If msClassID.Length = 0 Then
      msClassID = s.Session("GL_DefaultClassID")
    End If
    miBillingDetailPOD = 0
    miBillingID = 0
  End Sub

  ''' <summary>
  ''' Reads the posted line and the hidden state fields. Numeric fields fall back to 0 and pass an
  ''' error message to OverrideBlank for invalid input, and dates pass through ToSystemDate.
  ''' Billable is always set to 1, and miBillingID is reset to 0.
  ''' </summary>
  Private Sub ReadForm()
    ' read in values
    GetButton("Save", "CommandButton")
    mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")
    mbSelectUpdateLock = u.OverrideBlank(Request.Form("SelectUpdateLock"), False, "")
    mlAdjustmentNumber = u.OverrideBlank(Request.Form("AdjustmentNumber"), 0, "")
    mlMediaRevisionReasonKey = u.OverrideBlank(Request.Form("MediaRevisionReasonKey"), 0, "")
    If mbLockOffice = False Then
      mlOfficeKey = u.OverrideBlank(Request.Form("OfficeKey"), 0, "")
      msOfficeName = u.OverrideBlank(Request.Form("OfficeName"), "")
    End If
    mlDepartmentKey = u.OverrideBlank(Request.Form("DepartmentKey"), 0, "")
    mlLineNumber = u.OverrideBlank(Request.Form("LineNumber"), 0, "")
    msProjectNumber = u.OverrideBlank(Request.Form("ProjectNumber"))
    msTaskID = u.OverrideBlank(Request.Form("TaskID"))
    msItemID = u.OverrideBlank(Request.Form("ItemID"))
    msClassID = u.OverrideBlank(Request.Form("ClassID"))
    msShortDescription = u.OverrideBlank(Request.Form("ShortDescription"), "")
    msLongDescription = u.OverrideBlank(Request.Form("LongDescription"), "")
    mdQuantity = u.OverrideBlank(Request.Form("Quantity"), CDbl(0), "The Quantity is not a valid number", 3)
    mcUnitCost = u.OverrideBlank(Request.Form("UnitCost"), CDbl(0), "The Unit Cost is not a valid number", 2)
    msUnitDescription = u.OverrideBlank(Request.Form("UnitDescription"), "")
    mcTotalCost = u.OverrideBlank(Request.Form("TotalCost"), CDbl(0), "The Net Cost is not a valid number", 2)
    miBillable = 1
    mdMarkup = u.OverrideBlank(Request.Form("Markup"), CDbl(0), "The Markup is not a valid number", 4)
    mcBillableCost = u.OverrideBlank(Request.Form("BillableCost"), CDbl(0), "The Gross Amount is not a valid number", 2)
    mlCustomFieldKey = u.OverrideBlank(Request.Form("CustomFieldKey"), 0, "")
    mlFieldSetKey = u.OverrideBlank(Request.Form("FieldSetKey"), 0, "")
    msFieldSetName = u.OverrideBlank(Request.Form("FieldSetName"))
    ' A missing markup mode defaults to 2, the header-commission mode.
    miMarkupMode = u.OverrideBlank(Request.Form("MarkupMode"), 2, "")
    mcLineAppliedNet = u.OverrideBlank(Request.Form("LineAppliedNet"), CDbl(0), "", 2)
    mcAmountBilled = u.OverrideBlank(Request.Form("AmountBilled"), CDbl(0), "", 2)
    mlInvoiceLineKey = u.OverrideBlank(Request.Form("InvoiceLineKey"), 0, "")

    msDetailOrderDate = u.ToSystemDate(Request.Form("DetailOrderDate"), "", -1)
    msUserDate1 = u.ToSystemDate(Request.Form("UserDate1"), "", -1)
    msUserDate2 = u.ToSystemDate(Request.Form("UserDate2"), "", -1)
    msUserDate3 = u.ToSystemDate(Request.Form("UserDate3"), "", -1)
    msUserDate4 = u.ToSystemDate(Request.Form("UserDate4"), "", -1)
    msUserDate5 = u.ToSystemDate(Request.Form("UserDate5"), "", -1)
    msUserDate6 = u.ToSystemDate(Request.Form("UserDate6"), "", -1)
    miIOClientLink = u.OverrideBlank(Request.Form("IOClientLink"), 1, "")
    miBillingDetailPO = u.OverrideBlank(Request.Form("BillingDetailPO"), 0, "")
    miBillingDetailPOD = u.OverrideBlank(Request.Form("BillingDetailPOD"), 0, "")
    miBillingID = 0
    msLinkID = u.OverrideBlank(Request.Form("LinkID"))

  End Sub

  ''' <summary>
  ''' Runs every check and collects all errors instead of stopping at the first, so the user sees
  ''' every problem at once. It also resolves the project, task, item and class keys that Insert and
  ''' Update send. Returns False when any error was recorded.
  ''' </summary>
  Private Function ValidateForm() As Boolean
    ' called to validate fields prior to inserts and updates
    'independent validations
    ProjectValidations()
    If msProjectNumber.Length > 0 Then
      If msTaskID.Length = 0 Then
        mlTaskKey = 0
        If s.RequireTasks Then
          u.ErrorAdd("A Task ID is required with a Project Number")
        End If
      Else
        ' A result above 0 is the task key. A result of -2 means an invalid ID, -1 a completed
        ' task the user cannot charge, and 0 a previously completed task the user cannot modify.
        ' Any non-positive result also zeroes the key.
        mlTaskKey = f.ValidTaskIDPercentComplete("tPurchaseOrderDetail", mlPurchaseOrderDetailKey, "", mlProjectKey, msTaskID, s.UserKey, -1)
        If mlTaskKey <= 0 Then
          Select Case mlTaskKey
            Case -2
              u.ErrorAdd("The Task ID is invalid")
            Case -1
              u.ErrorAdd("The task is 100% complete and you do not have the rights to charge completed tasks.")
            Case 0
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
    ' Link mode 1 needs a project on every line.
    If miIOClientLink = 1 Then
      If mlProjectKey = 0 Then
        u.ErrorAdd("A project is required to link this order to a client")
      End If
    End If
    If msItemID.Length > 0 Then
      mlItemKey = f.ValidItemID(s.CompanyKey, msItemID, Framework.ItemType.Media)
      If mlItemKey = 0 Then
        u.ErrorAdd("The Item ID is invalid")
      End If
    Else
      If s.RequireItems Then
        u.ErrorAdd("An Item ID is required")
      End If
    End If
    If msClassID.Length > 0 Then
      mlClassKey = f.ValidClassID(s.CompanyKey, msClassID)
      If mlClassKey = 0 Then
        u.ErrorAdd("The Class ID is invalid")
      End If
    Else
      If s.RequireClasses Then
        u.ErrorAdd("A Class is required")
      End If
    End If
    ' The insertion date is required. The six user dates are checked only when entered, and each
    ' error is labeled by its MediaPrint language string.
    If msDetailOrderDate.Length > 0 Then
      u.ValidateDate(msDetailOrderDate, "The insertion date is not a valid date format")
    Else
      u.ErrorAdd("An insertion date is required")
    End If
    If msUserDate1.Length > 0 Then
      u.ValidateDate(msUserDate1, "The " & s.LangS("MediaPrint1") & " date is not a valid date format")
    End If
    If msUserDate2.Length > 0 Then
      u.ValidateDate(msUserDate2, "The " & s.LangS("MediaPrint2") & " date is not a valid date format")
    End If
    If msUserDate3.Length > 0 Then
      u.ValidateDate(msUserDate3, "The " & s.LangS("MediaPrint3") & " date is not a valid date format")
    End If
    If msUserDate4.Length > 0 Then
      u.ValidateDate(msUserDate4, "The " & s.LangS("MediaPrint4") & " date is not a valid date format")
    End If
    If msUserDate5.Length > 0 Then
      u.ValidateDate(msUserDate5, "The " & s.LangS("MediaPrint5") & " date is not a valid date format")
    End If
    If msUserDate6.Length > 0 Then
      u.ValidateDate(msUserDate6, "The " & s.LangS("MediaPrint6") & " date is not a valid date format")
    End If
    If u.ErrorCount > 0 Then
      ' Custom field values are processed before the failure is returned.
      UpdateCF()
      Return False
    End If

    Return True
  End Function

  Private Sub Cancel()
    Response.Redirect(msListingPage)
  End Sub

  ''' <summary>
  ''' Loads the two order preferences. When no preference row comes back, the field initializers (0
  ''' and 1) stay.
  ''' </summary>
  Private Sub GetPreferences()
    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", SqlDbType.Int, 16, s.CompanyKey)
    row = d.ExecuteDataRow("sptPreferenceGet")
    If d.Populated Then
      miAllowChangesAfterClientInvoice = u.OverrideNull(row("IOAllowChangesAfterClientInvoice"), 0)
      miShowAdjustmentsAsSingleLine = u.OverrideNull(row("IOShowAdjustmentsAsSingleLine"), 1)
    End If
  End Sub

  ''' <summary>
  ''' Loads one stored line into the fields, replacing the header defaults that GetPOData put there.
  ''' Missing values fall back to 0 or empty, and a missing field set name shows as General. If the
  ''' key finds no line, the form is reset as a new line.
  ''' </summary>
  Private Sub GetData()
    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, mlPurchaseOrderDetailKey)
    row = d.ExecuteDataRow("sptPurchaseOrderDetailGet")
    If d.Populated Then
      mlPurchaseOrderDetailKey = u.OverrideNull(row("PurchaseOrderDetailKey"), 0)
      mlPurchaseOrderKey = u.OverrideNull(row("PurchaseOrderKey"), 0)
      mlLineNumber = u.OverrideNull(row("LineNumber"), 0)
      mlAdjustmentNumber = u.OverrideNull(row("AdjustmentNumber"), 0)
      mlMediaRevisionReasonKey = u.OverrideNull(row("MediaRevisionReasonKey"), 0)
      msLinkID = u.OverrideNull(row("LinkID"), "")
      msProjectNumber = u.OverrideNull(row("ProjectNumber"))
      msTaskID = u.OverrideNull(row("TaskID"))
      msItemID = u.OverrideNull(row("ItemID"))
      msClassID = u.OverrideNull(row("ClassID"))
      msShortDescription = u.OverrideNull(row("ShortDescription"), "")
      msLongDescription = u.OverrideNull(row("LongDescription"), "")
      mdQuantity = u.OverrideNull(row("Quantity"), CDbl(0), 3)
      mcUnitCost = u.OverrideNull(row("UnitCost"), CDbl(0), 2)
      msUnitDescription = u.OverrideNull(row("UnitDescription"), "")
      mcTotalCost = u.OverrideNull(row("TotalCost"), CDbl(0), 2)
      miBillable = u.OverrideNull(row("Billable"), 0)
      mdMarkup = u.OverrideNull(row("Markup"), CDbl(0), 4)
      mcBillableCost = u.OverrideNull(row("BillableCost"), CDbl(0), 2)
      mlCustomFieldKey = u.OverrideNull(row("CustomFieldKey"), 0)
      mlQuoteReplyDetailKey = u.OverrideNull(row("QuoteReplyDetailKey"), 0)
      mlInvoiceLineKey = u.OverrideNull(row("InvoiceLineKey"), 0)
      ' The line's AppliedCost is its applied vendor amount. A nonzero value hides Delete and
      ' Prebill Line.
      mcLineAppliedNet = u.OverrideNull(row("AppliedCost"), CDbl(0), 2)
      mcLineAmountBilled = u.OverrideNull(row("AmountBilled"), CDbl(0), 2)
      msInvoiceNumber = u.OverrideNull(row("InvoiceNumber"))
      mlInvoiceKey = u.OverrideNull(row("InvoiceKey"), 0)
      msFieldSetName = u.OverrideNull(row("FieldSetName"), "General")
      miLineClosed = u.OverrideNull(row("Closed"), 0)
      ' AmountBilled fills both mcLineAmountBilled and mcAmountBilled.
      mcAmountBilled = u.OverrideNull(row("AmountBilled"), CDbl(0), 2)

      msDetailOrderDate = u.OverrideNull(row("DetailOrderDate"))
      msUserDate1 = u.OverrideNull(row("UserDate1"))
      msUserDate2 = u.OverrideNull(row("UserDate2"))
      msUserDate3 = u.OverrideNull(row("UserDate3"))
      msUserDate4 = u.OverrideNull(row("UserDate4"))
      msUserDate5 = u.OverrideNull(row("UserDate5"))
      msUserDate6 = u.OverrideNull(row("UserDate6"))
      miBillingDetailPOD = u.OverrideNull(row("BillingDetail"))

      mlOfficeKey = u.OverrideNull(row("OfficeKey"), 0)
      msOfficeName = u.OverrideNull(row("OfficeName"), "")
      mlDepartmentKey = u.OverrideNull(row("DepartmentKey"), 0)
    Else
      ClearForm()
    End If
  End Sub

  ''' <summary>
  ''' Saves an existing line after validation. The stored net, markup and gross are read first and
  ''' kept in a hashtable so LogChanges can log what the update changed. Return codes -1, -2 and -3
  ''' map to messages. On success the header is stamped, the line is reloaded and any over-budget
  ''' warning is shown.
  ''' </summary>
  Private Sub Update()
    If ValidateForm() = False Then
      Return
    End If
    ' save edited form variables to the database
    Dim Params As New Collections.Hashtable
    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, mlPurchaseOrderDetailKey)
    ' Snapshot taken before the write; LogChanges rereads the row afterwards.
    row = d.ExecuteDataRow("sptPurchaseOrderDetailGet")
    If d.Populated Then
      Params.Clear()
      Params.Add("TotalCost", u.OverrideNull(row("TotalCost"), CDbl(0), 4))
      Params.Add("Markup", u.OverrideNull(row("Markup"), CDbl(0), 4))
      Params.Add("BillableCost", u.OverrideNull(row("BillableCost"), CDbl(0), 4))
    End If
    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderDetailKey))
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey))
    d.AddParameter("@ProjectKey", SqlDbType.Int, 16, mlProjectKey)
    d.AddParameter("@TaskKey", SqlDbType.Int, 16, mlTaskKey)
    d.AddParameter("@ItemKey", SqlDbType.Int, 16, u.DBValue(mlItemKey, 0))
    d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(mlClassKey, 0))
    d.AddParameter("@ShortDescription", u.DBValue(msShortDescription))
    d.AddParameter("@Quantity", SqlDbType.Decimal, 16, u.DBValue(mdQuantity))
    d.AddParameter("@UnitCost", SqlDbType.Money, 16, u.DBValue(mcUnitCost))
    d.AddParameter("@UnitDescription", SqlDbType.VarChar, 30, u.DBValue(msUnitDescription))
    d.AddParameter("@TotalCost", SqlDbType.Money, 16, u.DBValue(mcTotalCost))
    d.AddParameter("@UnitRate", SqlDbType.Money, 16, DBNull.Value)
    d.AddParameter("@Billable", SqlDbType.TinyInt, 16, u.DBValue(miBillable))
    d.AddParameter("@Markup", SqlDbType.Decimal, 16, u.DBValue(mdMarkup))
    d.AddParameter("@BillableCost", SqlDbType.Money, 16, u.DBValue(mcBillableCost))
    d.AddParameter("@LongDescription", u.DBValue(msLongDescription))
    d.AddParameter("@CustomFieldKey", SqlDbType.Int, 16, u.DBValue(mlCustomFieldKey))
    d.AddParameter("@DetailOrderDate", SqlDbType.SmallDateTime, 16, u.DBValue(msDetailOrderDate))
    d.AddParameter("@DetailOrderEndDate", SqlDbType.SmallDateTime, 16, DBNull.Value)
    d.AddParameter("@UserDate1", SqlDbType.SmallDateTime, 16, u.DBValue(msUserDate1))
    d.AddParameter("@UserDate2", SqlDbType.SmallDateTime, 16, u.DBValue(msUserDate2))
    d.AddParameter("@UserDate3", SqlDbType.SmallDateTime, 16, u.DBValue(msUserDate3))
    d.AddParameter("@UserDate4", SqlDbType.SmallDateTime, 16, u.DBValue(msUserDate4))
    d.AddParameter("@UserDate5", SqlDbType.SmallDateTime, 16, u.DBValue(msUserDate5))
    d.AddParameter("@UserDate6", SqlDbType.SmallDateTime, 16, u.DBValue(msUserDate6))
    d.AddParameter("@OrderDays", SqlDbType.VarChar, 50, DBNull.Value)
    d.AddParameter("@OrderTime", SqlDbType.VarChar, 50, DBNull.Value)
    d.AddParameter("@OrderLength", SqlDbType.VarChar, 50, DBNull.Value)
    d.AddParameter("@Taxable", SqlDbType.TinyInt, 16, 0)
    d.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, 0)
    d.AddParameter("@OfficeKey", u.DBValue(mlOfficeKey, 0))
    d.AddParameter("@DepartmentKey", u.DBValue(mlDepartmentKey, 0))
    ' Passes the lock that the previous render computed for closed or invoiced lines.
    d.AddParameter("@SelectUpdate", SqlDbType.TinyInt, 16, u.DBBoolValue(mbSelectUpdateLock))
    d.ExecNonQuery("sptPurchaseOrderDetailUpdate")
    If d.ReturnValue < 0 Then
      If d.ReturnValue = -1 Then
        u.ErrorAdd("This value could not be updated")
      ElseIf d.ReturnValue = -2 Then
        u.ErrorAdd("The Purchase Order has been closed and can not be updated")
      ElseIf d.ReturnValue = -3 Then
        u.ErrorAdd("The Project Status on the selected project does not allow Expenses to be added")
      End If
    Else
      LogChanges(Params)
      SetLastUpdateBy()
      mbAddMode = False
      ctlFormButtons.Updated()
      ' GetData runs after LogChanges so the form shows the stored values.
      GetData()

      GetOverBudgetWarning(mlProjectKey, mlTaskKey, mlItemKey)
    End If

  End Sub

  Private Sub Insert()


    If ValidateForm() = False Then
      Return
    End If
    ' Insert new form variables into the database
    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey))
    d.AddParameter("@LineNumber", SqlDbType.Int, 16, 0)
    d.AddParameter("@ProjectKey", SqlDbType.Int, 16, mlProjectKey)
    d.AddParameter("@TaskKey", SqlDbType.Int, 16, mlTaskKey)
    d.AddParameter("@ItemKey", SqlDbType.Int, 16, u.DBValue(mlItemKey, 0))
    d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(mlClassKey, 0))
    d.AddParameter("@ShortDescription", u.DBValue(msShortDescription))
    d.AddParameter("@Quantity", SqlDbType.Decimal, 16, u.DBValue(mdQuantity))
    d.AddParameter("@UnitCost", SqlDbType.Money, 16, u.DBValue(mcUnitCost))
    d.AddParameter("@UnitDescription", SqlDbType.VarChar, 30, u.DBValue(msUnitDescription))
    d.AddParameter("@TotalCost", SqlDbType.Money, 16, u.DBValue(mcTotalCost))
    d.AddParameter("@UnitRate", SqlDbType.Money, 16, DBNull.Value)
    d.AddParameter("@Billable", SqlDbType.TinyInt, 16, u.DBValue(miBillable))
    d.AddParameter("@Markup", SqlDbType.Decimal, 16, u.DBValue(mdMarkup))
    d.AddParameter("@BillableCost", SqlDbType.Money, 16, u.DBValue(mcBillableCost))
    d.AddParameter("@LongDescription", u.DBValue(msLongDescription))
    d.AddParameter("@CustomFieldKey", SqlDbType.Int, 16, u.DBValue(mlCustomFieldKey))
    d.AddParameter("@DetailOrderDate", SqlDbType.SmallDateTime, 16, u.DBValue(msDetailOrderDate))
    d.AddParameter("@DetailOrderEndDate", SqlDbType.SmallDateTime, 16, DBNull.Value)
    d.AddParameter("@UserDate1", SqlDbType.SmallDateTime, 16, u.DBValue(msUserDate1))
    d.AddParameter("@UserDate2", SqlDbType.SmallDateTime, 16, u.DBValue(msUserDate2))
    d.AddParameter("@UserDate3", SqlDbType.SmallDateTime, 16, u.DBValue(msUserDate3))
    d.AddParameter("@UserDate4", SqlDbType.SmallDateTime, 16, u.DBValue(msUserDate4))
    d.AddParameter("@UserDate5", SqlDbType.SmallDateTime, 16, u.DBValue(msUserDate5))
    d.AddParameter("@UserDate6", SqlDbType.SmallDateTime, 16, u.DBValue(msUserDate6))
    d.AddParameter("@OrderDays", SqlDbType.VarChar, 50, DBNull.Value)
    d.AddParameter("@OrderTime", SqlDbType.VarChar, 50, DBNull.Value)
    d.AddParameter("@OrderLength", SqlDbType.VarChar, 50, DBNull.Value)
    d.AddParameter("@Taxable", SqlDbType.TinyInt, 16, 0)
    d.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, 0)
    d.AddParameter("@OfficeKey", u.DBValue(mlOfficeKey, 0))
    d.AddParameter("@DepartmentKey", u.DBValue(mlDepartmentKey, 0))
    d.AddIdentity("@oIdentity")
    d.ExecNonQuery("sptPurchaseOrderDetailInsert")
    If d.ErrorCount = 0 Then
      If d.ReturnValue < 0 Then
        If d.ReturnValue = -1 Then
          u.ErrorAdd("This value could not be updated")
        ElseIf d.ReturnValue = -2 Then
          u.ErrorAdd("The Purchase Order has been closed and can not be updated")
        ElseIf d.ReturnValue = -3 Then
          u.ErrorAdd("The Project Status on the selected project does not allow Expenses to be added")
        End If
        mbAddMode = True
      Else
        ' The new key must be set before UpdateCF runs in Page_Load, because that is the key the
        ' custom field record is linked to.
        mlPurchaseOrderDetailKey = d.GetIdentity("@oIdentity")
        SetLastUpdateBy()
        mbAddMode = False
        ctlFormButtons.Added()
        GetData()

        GetOverBudgetWarning(mlProjectKey, mlTaskKey, mlItemKey)
      End If
    End If

  End Sub

  ''' <summary>
  ''' Deletes the current line after checking the task's percent-complete rights, and a result of -1
  ''' from that check stops the delete. Return codes -1 to -3 from the delete map to messages. On
  ''' success the line's custom fields are removed, the header is stamped and the page redirects to
  ''' the order's line list.
  ''' </summary>
  Private Sub Delete()
    ' delete a record
    Dim iResult As Integer
    iResult = f.ValidTaskPercentCompleteDelete("tPurchaseOrderDetail", mlPurchaseOrderDetailKey, "", s.UserKey, -1)
    If iResult = -1 Then
      u.ErrorAdd("The task is 100% complete and you do not have the rights to charge completed tasks.")
    End If
    If u.ErrorCount <> 0 Then Return

    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, mlPurchaseOrderDetailKey)
    d.ExecNonQuery("sptPurchaseOrderDetailDelete")
    If d.ErrorCount = 0 Then
      If d.ReturnValue < 0 Then
        Select Case d.ReturnValue
          Case -1
            u.ErrorAdd("You can not modify a purchase order line that has a vendor invoice applied")
          Case -2
            u.ErrorAdd("You can not modify a purchase order that has been closed")
          Case -3
            AppendError("You can not delete an order line that has been prebilled")
          Case Else
        End Select
        mbAddMode = False
      Else
        moCF.Delete(mlCustomFieldKey)
        SetLastUpdateBy()
        Response.Redirect(msListingPage)
      End If
    End If

  End Sub

  ''' <summary>
  ''' Copies the whole order with the current user as creator and orderer, and on success opens the
  ''' new order's header page. Only -1 produces a message; other negative codes leave the page on
  ''' this order without one.
  ''' </summary>
  Private Sub CopyPO()

    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, mlPurchaseOrderKey)
    d.AddParameter("@CreatedByKey", SqlDbType.Int, 16, s.UserKey)
    d.AddParameter("@OrderedBy", SqlDbType.VarChar, 200, s.UserName)
    d.AddIdentity("@oIdentity")
    d.ExecNonQuery("sptPurchaseOrderCopy")


    If d.ErrorCount = 0 Then
      If d.ReturnValue < 0 Then
        Select Case d.ReturnValue
          Case -1
            u.ErrorAdd("This PO did not copy, there may be a problenm with the data")
          Case -2
          Case -3
          Case -4
          Case -5
          Case Else

        End Select
        mbAddMode = False
      Else
        mlNewPurchaseOrderKey = d.GetIdentity("@oIdentity")

        Response.Redirect(u.BuildLink("../media/io_header.aspx", "PurchaseOrderKey=" & mlNewPurchaseOrderKey, False))

      End If
    End If

  End Sub

  ''' <summary>
  ''' Copies the current line and returns the new line's key, or 0 when no identity comes back.
  ''' </summary>
  Private Function CopyLine() As Long
    d.RemoveParameters()
    d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, mlPurchaseOrderDetailKey)
    d.AddIdentity("@oIdentity")
    d.ExecNonQuery("sptPurchaseOrderDetailCopyLine")
    Return u.OverrideNull(d.GetIdentity("@oIdentity"), 0)
  End Function

  ''' <summary>
  ''' Records the current user as the header's last updater, matching on the company as well as the
  ''' order key.
  ''' </summary>
  Private Sub SetLastUpdateBy()
    d.RemoveParameters()
    d.ExecNonQuery(CommandType.Text, "Update tPurchaseOrder Set LastUpdateBy = " & s.UserKey & " Where CompanyKey = " & s.CompanyKey & " And PurchaseOrderKey = " & mlPurchaseOrderKey, True)
  End Sub

  ''' <summary>
  ''' Loads the order header into the header fields, and also into the line fields for project,
  ''' task, item, item name and class, which is how a new line inherits them. In link mode 1 with a
  ''' header project, the office name comes from that project. In mode 2, class and office come from
  ''' the media estimate. With no header row the request redirects away.
  ''' </summary>
  Private Sub GetPOData()

    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, mlPurchaseOrderKey)
    row = d.ExecuteDataRow("sptPurchaseOrderGet")
    If d.Populated Then
      msPurchaseOrderNumber = u.OverrideNull(row("PurchaseOrderNumber"), "")
      miStatus = u.OverrideNull(row("Status"), 0)
      miClosed = u.OverrideNull(row("Closed"), 0)
      miPrinted = u.OverrideNull(row("Printed"), 0)
      miPrintOption = u.OverrideBlank(row("PrintOption"), 1, "")
      mlLineCount = u.OverrideNull(row("MaxLine"), 0)
      mlPurchaseOrderTypeKey = u.OverrideNull(row("PurchaseOrderTypeKey"), 0)
      miDownloaded = u.OverrideNull(row("Downloaded"), 0)
      mcNetAmount = u.OverrideNull(row("TotalCost"), CDbl(0), 2)
      mcGrossAmount = u.OverrideNull(row("BillableCost"), CDbl(0), 2)
      mlApprovedByKey = u.OverrideNull(row("ApprovedByKey"), 0)
      msProjectNumber = u.OverrideNull(row("ProjectNumber"))
      msTaskID = u.OverrideNull(row("TaskID"))
      msItemID = u.OverrideNull(row("ItemID"))
      msShortDescription = u.OverrideNull(row("ItemName"))
      msClassID = u.OverrideNull(row("ClassID"))
      mlHeaderProjectKey = u.OverrideNull(row("ProjectKey"), 0)
      mlHeaderTaskKey = u.OverrideNull(row("TaskKey"), 0)
      miBilled = u.OverrideNull(row("Billed"), 0)
      miHeaderGetMarkupFrom = u.OverrideNull(row("GetMarkupFrom"), 2)
      mdHeaderMarkup = u.OverrideNull(row("IOCommission"), CDbl(0), 2)
      mcAppliedNet = u.OverrideNull(row("AppliedCost"), CDbl(0), 2)
      mlHeaderGLCompanyKey = u.OverrideNull(row("GLCompanyKey"), 0)
      msMediaEstimateID = u.OverrideNull(row("EstimateID"))
      ' Each day count defaults to 0 when absent.
      mlUserDate1Days = u.OverrideNull(row("Date1Days"), 0)
      mlUserDate2Days = u.OverrideNull(row("Date2Days"), 0)
      mlUserDate3Days = u.OverrideNull(row("Date3Days"), 0)
      mlUserDate4Days = u.OverrideNull(row("Date4Days"), 0)
      mlUserDate5Days = u.OverrideNull(row("Date5Days"), 0)
      mlUserDate6Days = u.OverrideNull(row("Date6Days"), 0)
      miBillingDetailPO = u.OverrideNull(row("BillingDetail"), 0)
      miBillingID = u.OverrideNull(row("BillingID"), 0)

      If mlHeaderProjectKey > 0 And miIOClientLink = 1 Then
        ProjectRow = f.GetProjectRow(mlHeaderProjectKey)
        If Not ProjectRow Is Nothing Then
          msOfficeName = u.OverrideNull(ProjectRow("OfficeName"))
        End If
      ElseIf miIOClientLink = 2 Then
        GetEstimateDefaults()
      End If

    Else
      Response.Redirect("po.aspx")
    End If
  End Sub

  ''' <summary>
  ''' Entering a project locks the office and resolves the key against the header's GL company. A
  ''' result of 0 means the project was not found or the user is not assigned, and -1 means it
  ''' belongs to another company. In link mode 1 the office then comes from the project. A blank
  ''' project unlocks the office and clears its name.
  ''' </summary>
  Private Sub ProjectValidations()
    If msProjectNumber.Length > 0 Then
      mbLockOffice = True
      mlProjectKey = f.ValidProjectGLCompany(mlCompanyKey, msProjectNumber, s.UserKey, ProjectActiveStatus.NonClosed, mlHeaderGLCompanyKey, -1, 1)
      If mlProjectKey = 0 Then
        u.ErrorAdd("The project number is invalid. Verify that is active and you are assigned to the project.")
      ElseIf mlProjectKey = -1 Then
        u.ErrorAdd("The Project is not created for the Company on the header of the Order.")
      Else
        row = f.GetProjectRow(mlProjectKey)
        If miIOClientLink = 1 Then
          mlOfficeKey = u.OverrideNull(row("OfficeKey"), 0)
          msOfficeName = u.OverrideNull(row("OfficeName"))
        End If
      End If
    Else
      mbLockOffice = False
      msOfficeName = ""
    End If
  End Sub

  ''' <summary>
  ''' Binds every line of the order to the grid, sorted by msSort. Each user date column takes its
  ''' header from the matching MediaPrint language string and is dropped when that string is empty;
  ''' for example, a blank MediaPrint3 removes UserDate3. The current line is marked as selected by
  ''' its key.
  ''' </summary>
  Private Sub GetList()
    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, mlPurchaseOrderKey)
    PageList.DataSource = d.ExecuteDataView("sptPurchaseOrderDetailGetList")
    PageList.Sort = msSort
    PageList.s = s
    PageList.Theme = mlTheme
    If Len(s.LangS("MediaPrint1")) > 0 Then
      PageList.GetDataItem("UserDate1").HeaderText = s.LangS("MediaPrint1")
    Else
      PageList.RemoveItem("UserDate1")
    End If
    If Len(s.LangS("MediaPrint2")) > 0 Then
      PageList.GetDataItem("UserDate2").HeaderText = s.LangS("MediaPrint2")
    Else
      PageList.RemoveItem("UserDate2")
    End If
    If Len(s.LangS("MediaPrint3")) > 0 Then
      PageList.GetDataItem("UserDate3").HeaderText = s.LangS("MediaPrint3")
    Else
      PageList.RemoveItem("UserDate3")
    End If
    If Len(s.LangS("MediaPrint4")) > 0 Then
      PageList.GetDataItem("UserDate4").HeaderText = s.LangS("MediaPrint4")
    Else
      PageList.RemoveItem("UserDate4")
    End If
    If Len(s.LangS("MediaPrint5")) > 0 Then
      PageList.GetDataItem("UserDate5").HeaderText = s.LangS("MediaPrint5")
    Else
      PageList.RemoveItem("UserDate5")
    End If
    If Len(s.LangS("MediaPrint6")) > 0 Then
      PageList.GetDataItem("UserDate6").HeaderText = s.LangS("MediaPrint6")
    Else
      PageList.RemoveItem("UserDate6")
    End If
    PageList.SelectedField = "PurchaseOrderDetailKey"
    PageList.SelectedValue = mlPurchaseOrderDetailKey
    PageList.DataBind()
  End Sub

  ''' <summary>
  ''' Recomputes markup and net after a project, task or item change. The posted project, task and
  ''' item replace the loaded ones, and the header project serves as the project key unless
  ''' ProjectValidations resolves one from the line. Net is gross less the markup percentage: a
  ''' gross of 1,000 at 15 gives 1,000 - 150 = 850.
  ''' </summary>
  Private Sub GetMarkup()

    msProjectNumber = u.OverrideBlank(Request.Form("ProjectNumber"))
    msTaskID = u.OverrideBlank(Request.Form("TaskID"))
    msItemID = u.OverrideBlank(Request.Form("ItemID"))

    If mlHeaderProjectKey > 0 Then
      mlProjectKey = mlHeaderProjectKey
    End If

    ProjectValidations()

    If u.ErrorCount = 0 Then
      If msItemID.Length > 0 Then
        row = f.GetItem(s.CompanyKey, msItemID)
        If IsNothing(row) = False Then
          msShortDescription = u.OverrideNull(row("ItemName"))
        Else
          u.ErrorAdd("The Item ID specified is invalid")
          msShortDescription = ""
        End If
      End If

      Dim dCommission As Double = f.GetPrintCommission(mlCompanyKey, mlProjectKey, msTaskID, msItemID)
      ' A zero commission keeps the markup already on the form.
      If dCommission <> 0 Then
        mdMarkup = dCommission
      End If
      miMarkupMode = f.MarkupMode
      mcNetAmount = mcBillableCost - (mcBillableCost * (mdMarkup / 100))
      mcTotalCost = mcNetAmount

    End If

  End Sub

  ''' <summary>
  ''' Fills the department, short and long descriptions and the gross amount from the item. The item
  ''' ID is taken from the post only when none is loaded yet. An unknown item adds an error and
  ''' zeroes both net and gross.
  ''' </summary>
  Private Sub GetItemDefaults()
    If msItemID = "" Then
      msItemID = u.OverrideBlank(Request.Form("ItemID"))
    End If
    If msItemID.Length > 0 Then
      ItemRow = f.GetItem(s.CompanyKey, msItemID)
      If IsNothing(ItemRow) = False Then
        mlDepartmentKey = u.OverrideNull(ItemRow("DepartmentKey"), 0)
        msShortDescription = u.OverrideNull(ItemRow("ItemName"))
        If u.OverrideNull(ItemRow("StandardDescription")).Length > 0 Then
          msLongDescription = u.OverrideNull(ItemRow("StandardDescription"))
        Else
          msLongDescription = ""
        End If
        mcBillableCost = u.OverrideNull(ItemRow("UnitRate"), CDbl(0), 2)

      Else
        u.ErrorAdd("The Item ID specified is invalid")

        mcTotalCost = 0
        mcBillableCost = 0
      End If
    End If
  End Sub

  ''' <summary>
  ''' Resolves the header's estimate ID to a key and loads the estimate's class and office. An
  ''' invalid ID adds an error and leaves class and office untouched, while an estimate row that is
  ''' not found clears them.
  ''' </summary>
  Private Sub GetEstimateDefaults()
    If msMediaEstimateID.Length > 0 Then
      mlMediaEstimateKey = f.ValidMediaEstimate(s.CompanyKey, msMediaEstimateID)
      If mlMediaEstimateKey = 0 Then
        u.ErrorAdd("The media estimate entered is invalid")
        Return
      End If
    End If

    d.RemoveParameters()
    d.AddParameter("@MediaEstimateKey", mlMediaEstimateKey)
    row = d.ExecuteDataRow("sptMediaEstimateGet")
    If d.Populated Then
      msClassID = u.OverrideNull(row("ClassID"))
      mlOfficeKey = u.OverrideNull(row("OfficeKey"), 0)
      msOfficeName = u.OverrideNull(row("OfficeName"), "")
    Else
      msClassID = ""
      mlOfficeKey = 0
      msOfficeName = ""
    End If
  End Sub

  ''' <summary>
  ''' Returns False in every case, so callers always set focus to the project number.
  ''' </summary>
  Protected Function ProjectLocked() As Boolean
    Return False
  End Function

  ''' <summary>
  ''' Checks the project budget twice, once for the task and once for the item. Each result is 1
  ''' when within budget, -1 when there is no budget and -2 when the entry goes over. The nine pairs
  ''' map to one combined message; for example, task -1 with item -2 reports no task budget and an
  ''' item overrun. Both at 1 give an empty message and no warning box.
  ''' </summary>
  Protected Sub GetOverBudgetWarning(ByVal lProjectKey As Long, ByVal lTaskKey As Long, ByVal lItemKey As Long)

    Dim iTaskResult As Integer = f.ProjectOverBudget(lProjectKey, lTaskKey, 0)
    Dim iItemResult As Integer = f.ProjectOverBudget(lProjectKey, 0, lItemKey)
    Dim sRetVal As String

    Select Case iTaskResult
      Case 1
        Select Case iItemResult
          Case 1
            'Current project is not over budget, this item is ok
            sRetVal = ""
          Case -1
            'There is no budget for this item
            sRetVal = "There is no budget for this item"
          Case -2
            'This item will cause the project to go over budget
            sRetVal = "This entry will cause the project to go over budget for this item."
        End Select
      Case -1
        Select Case iItemResult
          Case 1
            'There is no budget for this task.
            sRetVal = "There is no budget for this task"
          Case -1
            'There is no budget for this product nor is there a budget for the task
            sRetVal = "There is no budget for this task and item"
          Case -2
            'No budget task, but overbudget item
            sRetVal = "There is no budget for this task <br>This entry will cause the project to go over budget for this item."
        End Select
      Case -2
        'This task will make this project go over budget
        Select Case iItemResult
          Case 1
            'Task is over budget, item not an issue
            sRetVal = "This entry will cause the project to go over budget for this task."
          Case -1
            'Task is over budget, no item budget
            sRetVal = "There is no budget for this item <br>This entry will cause the project to go over budget for this task."
          Case -2
            'Task is over budget, item is also over budget
            sRetVal = "This entry will cause the project to go over budget for this task and item."
        End Select
    End Select

    If sRetVal.Length > 0 Then
      WarningBox.InnerHtml = RenderWarning(sRetVal)
    End If

  End Sub

  ''' <summary>
  ''' Builds a two-row table with the theme's error icon and a Warning header. The text is inserted
  ''' as markup, which is why the messages use &lt;br&gt; for line breaks.
  ''' </summary>
  Protected Function RenderWarning(ByVal sWarningString As String) As String
    Dim iTheme As Integer = mlTheme
    Dim sRetVal As String = "<table border=0 cellpadding=0 cellspacing=0 width=""100%"" >"
    sRetVal &= "<tr>"
    sRetVal &= "<td rowspan=2 class=""ErrorBox"" valign=top><image class=""clearpng"" src=""../images/" & iTheme & "/error.png""></td>"
    sRetVal &= "<td class=""ErrorHeader"" width=""100%"">Warning</td>"
    sRetVal &= "</tr><tr>"
    sRetVal &= "<td class=""ErrorBox"" width=""100%"">" & sWarningString & "</td>"
    sRetVal &= "</tr></table>"
    Return sRetVal
  End Function

  ''' <summary>
  ''' Skips lines with no project; otherwise it requests a purchase-order rollup for the line's
  ''' project.
  ''' </summary>
  Private Sub ProjectRollup()
    If mlProjectKey = 0 Then Return
    f.ProjectRollup(0, mlProjectKey, ProjectRollupTranType.PurchaseOrder, 1, 1, 1, 1, 1)
  End Sub

  ''' <summary>
  ''' Approves the order by setting status 4 with the current user as approver, but only when the
  ''' order net is within the user's PO limit. The order is reread to find its creator. If the
  ''' creator is another user with an email address, a message built from email_io.aspx with
  ''' Action=2 is sent to them, and only when that body page loads.
  ''' </summary>
  Private Sub Approve()

    'Only do an approval if below the limit.
    If mcNetAmount <= s.POLimit Then
      d.RemoveParameters()
      d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey))
      d.AddParameter("@Status", SqlDbType.SmallInt, 16, 4)
      d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, s.UserKey)
      d.AddParameter("@ApprovalComments", SqlDbType.VarChar, 300, DBNull.Value)
      d.ExecNonQuery("sptPurchaseOrderUpdateStatus")
      miStatus = 4
      d.RemoveParameters(False)
      d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, mlPurchaseOrderKey)
      Dim dtPO As DataRow = d.ExecuteDataRow("sptPurchaseOrderGet")

      f.LogEvent(s, "Insertion Order", mlPurchaseOrderKey, "Approved", 0, "Insertion Order " & msPurchaseOrderNumber & " was approved", msPurchaseOrderNumber)

      ' Skips the mail when the approver created the order or the creator is unknown.
      If u.OverrideNull(dtPO("CreatedByKey"), 0) > 0 And u.OverrideNull(dtPO("CreatedByKey"), 0) <> s.UserKey Then

        Dim drCreater As DataRow = f.GetUserRow(dtPO("CreatedByKey"))

        If Not IsNothing(drCreater) Then
          If u.OverrideNull(drCreater("Email")).Length > 0 Then

            Dim oMail As New SMTP(s)

            If oMail.GetBodyFromPage(s.CompanyKey, "media", u.BuildLink("email_io.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=2" & "&PurchaseOrderKey=" & mlPurchaseOrderKey, False), False, True) = True Then
              oMail.AddTo(drCreater("Email"))
              oMail.Subject = "Your Insertion Order has been approved"
              ' The sender is the user's email, or the system address when that is blank.
              oMail.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mailer.example"))
              oMail.SendMail()

            End If

          End If
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Sets status 2 with no approver, then mails the approvers returned for this company, amount and
  ''' GL company. When the order already names an approver, only that user stays in the list. The
  ''' body comes from email_io.aspx with Action=1, and nothing is sent if it does not load.
  ''' </summary>
  Private Sub SubmitForApproval()

    d.RemoveParameters()
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey))
    d.AddParameter("@Status", SqlDbType.SmallInt, 16, 2)
    d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, DBNull.Value)
    d.AddParameter("@ApprovalComments", SqlDbType.VarChar, 300, DBNull.Value)
    d.ExecNonQuery("sptPurchaseOrderUpdateStatus")
    miStatus = 2

    Dim oMail = New SMTP(s)
    Dim dvApprovers As DataView
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
    d.AddParameter("@OrderAmount", SqlDbType.Money, mcNetAmount)
    d.AddParameter("@Type", 1)
    d.AddParameter("@GLCompanyKey", mlHeaderGLCompanyKey)
    dvApprovers = d.ExecuteDataView("sptPurchaseOrderGetApproverList")
    If mlApprovedByKey > 0 Then
      dvApprovers.RowFilter = "UserKey = " & mlApprovedByKey
    End If
    If oMail.GetBodyFromPage(s.CompanyKey, "media", u.BuildLink("email_io.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=1" & "&PurchaseOrderKey=" & mlPurchaseOrderKey, False), False, True) = True Then

      Dim drvApprover As DataRowView

      For Each drvApprover In dvApprovers
        oMail.AddTo(u.OverrideNull(drvApprover("Email")), u.OverrideNull(drvApprover("UserName")))
      Next
      oMail.Subject = "An Insertion Order has been sent to you for review"
      oMail.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mailer.example"))
      oMail.SendMail()
    End If

  End Sub

  ''' <summary>
  ''' Creates a client invoice for the whole order. It rechecks the conditions used to show the
  ''' action and also requires approval status 4. Negative returns map to messages, with unknown
  ''' codes shown in the text. A positive return is passed to InvoiceOpen in a page script.
  ''' </summary>
  Private Sub Prebill()
    If s.Right("billingeditinvoice") = True And miStatus = 4 And mlHeaderProjectKey > 0 And miBilled = 0 Then
      d.RemoveParameters()
      d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, mlPurchaseOrderKey)
      d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey)
      d.ExecNonQuery("sptPurchaseOrderPrebill")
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
          Case Else
            u.ErrorAdd("The system was not able to create the invoice. " & d.ReturnValue)
        End Select
      Else
        f.LogEvent(s, "Insertion Order", mlPurchaseOrderKey, "Prebilled", 0, "Insertion Order " & msPurchaseOrderNumber & " was prebilled", msPurchaseOrderNumber)
        If d.ReturnValue > 0 Then
          AddScript("invoice_open", "InvoiceOpen(" & d.ReturnValue & ");")
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Works like Prebill but for the current line, and does not require a header project.
  ''' </summary>
  Private Sub PrebillLine()
    If s.Right("billingeditinvoice") = True And miStatus = 4 And mlPurchaseOrderDetailKey > 0 Then
      d.RemoveParameters()
      d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, mlPurchaseOrderDetailKey)
      d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey)
      d.ExecNonQuery("sptPurchaseOrderDetailPrebill")
      If d.ReturnValue < 0 Then
        Select Case d.ReturnValue
          Case -1
            u.ErrorAdd("This line item either been billed or have vendor invoices applied")
          Case -2
            u.ErrorAdd("There is no project number specified on the line")
          Case -3
            u.ErrorAdd("There is no " & s.LangS("Client") & " assigned to the selected project on this line")
          Case -4
            u.ErrorAdd("The project for this line item has been closed")
          Case Else
            u.ErrorAdd("The system was not able to create the invoice. " & d.ReturnValue)
        End Select
      Else
        f.LogEvent(s, "Insertion Order", mlPurchaseOrderKey, "Prebilled Line", 0, "Insertion Order " & msPurchaseOrderNumber & " line " & mlLineNumber & " was prebilled", msPurchaseOrderNumber)
        If d.ReturnValue > 0 Then
          AddScript("invoice_open", "InvoiceOpen(" & d.ReturnValue & ");")
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Returns the order to status 1 when no vendor cost is applied. Codes -2 and -1 report vendor
  ''' invoices and prebilling, and the event is logged only on success.
  ''' </summary>
  Private Sub Unapprove()

    If mcAppliedNet = 0 Then
      d.RemoveParameters()
      d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey))
      d.AddParameter("@Status", SqlDbType.SmallInt, 16, 1)
      d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, DBNull.Value)
      d.AddParameter("@ApprovalComments", SqlDbType.VarChar, 300, DBNull.Value)
      d.ExecNonQuery("sptPurchaseOrderUpdateStatus")
      If d.ReturnValue < 0 Then
        Select Case d.ReturnValue
          Case -2
            u.ErrorAdd("The PO could not be unapproved because it has vendor invoices applied to it")
          Case -1
            u.ErrorAdd("The PO could not be unapproved because it has already been prebilled")
          Case Else
        End Select
      Else
        f.LogEvent(s, "Insertion Order", mlPurchaseOrderKey, "Unapproved", 0, "Insertion Order " & msPurchaseOrderNumber & " was unapproved", msPurchaseOrderNumber)
        miStatus = 1
      End If
    End If

  End Sub

  Private Sub Reopen()
    d.RemoveParameters()
    d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, mlPurchaseOrderDetailKey)
    d.AddParameter("@Closed", 0)
    d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey)
    d.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
    d.ExecNonQuery("sptPurchaseOrderDetailChangeClose")
    miLineClosed = 0

    f.LogEvent(s, "Insertion Order", mlPurchaseOrderKey, "Line Reopened", 0, "Insertion Order " & msPurchaseOrderNumber & " line " & mlLineNumber & " was reopened.", msPurchaseOrderNumber)

  End Sub

  Private Sub CloseLine()
    d.RemoveParameters()
    d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, mlPurchaseOrderDetailKey)
    d.AddParameter("@Closed", 1)
    d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey)
    d.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
    d.ExecNonQuery("sptPurchaseOrderDetailChangeClose")
    miLineClosed = 1

    f.LogEvent(s, "Insertion Order", mlPurchaseOrderKey, "Line Closed", 0, "Insertion Order " & msPurchaseOrderNumber & " line " & mlLineNumber & " was closed.", msPurchaseOrderNumber)

    Dim lVoucherKey As Long = u.OverrideNull(d.GetParameterValue("@VoucherKey"), 0)
    If lVoucherKey > 0 And s.Right("purch_editvoucher") Then
      AddScript("voucher_open", "VoucherOpen(" & lVoucherKey & ");")
    End If

  End Sub

  ''' <summary>
  ''' Closes the whole order and logs it. As in CloseLine, a returned voucher key opens the voucher
  ''' for users allowed to edit vouchers.
  ''' </summary>
  Private Sub Close()
    d.RemoveParameters()
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey))
    d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey)
    d.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
    d.ExecNonQuery("sptPurchaseOrderClose")
    miClosed = 1

    f.LogEvent(s, "Insertion Order", mlPurchaseOrderKey, "Closed", 0, "Insertion Order " & msPurchaseOrderNumber & " was closed", msPurchaseOrderNumber)

    Dim lVoucherKey As Long = u.OverrideNull(d.GetParameterValue("@VoucherKey"), 0)
    If lVoucherKey > 0 And s.Right("purch_editvoucher") Then
      AddScript("voucher_open", "VoucherOpen(" & lVoucherKey & ");")
    End If
  End Sub

  ''' <summary>
  ''' Runs the insertion-order report for this order, using the header's print option.
  ''' </summary>
  Private Sub Print()
    AddParam("PurchaseOrderKeys", mlPurchaseOrderKey)
    AddParam("PrintOption", miPrintOption)
    RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.MediaInsertionOrder, True)
  End Sub

  ''' <summary>
  ''' Rereads the line after Update and compares net, markup and gross with the values saved
  ''' beforehand, logging one Update to Sync event for each changed value. Example: a net of 1,000
  ''' before and 900 after logs "Net changed from 1000 to 900" under the line's project.
  ''' </summary>
  Private Sub LogChanges(ByVal ht As System.Collections.Hashtable)
    Dim sLogMsg As String
    Dim cTotal, cMarkup, cBill As Double
    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, mlPurchaseOrderDetailKey)
    row = d.ExecuteDataRow("sptPurchaseOrderDetailGet")
    If d.Populated Then
      cTotal = u.OverrideNull(row("TotalCost"), CDbl(0), 4)
      cMarkup = u.OverrideNull(row("Markup"), CDbl(0), 4)
      cBill = u.OverrideNull(row("BillableCost"), CDbl(0), 4)
    End If
    If ht("TotalCost") <> cTotal Then
      sLogMsg = msPurchaseOrderNumber & " - Net changed from " & ht("TotalCost") & " to " & cTotal & " "
      f.LogEvent(mlCompanyKey, s.UserKey, "Insertion Order", mlPurchaseOrderKey, "Update to Sync", mlProjectKey, sLogMsg)
    End If

    If ht("Markup") <> cMarkup Then
      sLogMsg = msPurchaseOrderNumber & " - Commission changed from " & ht("Markup") & " to " & cMarkup & " "
      f.LogEvent(mlCompanyKey, s.UserKey, "Insertion Order", mlPurchaseOrderKey, "Update to Sync", mlProjectKey, sLogMsg)
    End If

    If ht("BillableCost") <> cBill Then
      sLogMsg = msPurchaseOrderNumber & " - Gross changed from " & ht("BillableCost") & " to " & cBill & " "
      f.LogEvent(mlCompanyKey, s.UserKey, "Insertion Order", mlPurchaseOrderKey, "Update to Sync", mlProjectKey, sLogMsg)
    End If
  End Sub

  ''' <summary>
  ''' Field-set dropdown for PO_Detail, with General passed as the default label and mlFieldSetKey
  ''' selected.
  ''' </summary>
  Protected Function LineTypeDD() As String

    d.RemoveParameters()
    d.AddParameter("@OwnerEntityKey", SqlDbType.Int, s.CompanyKey)
    d.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, "PO_Detail")
    Dim dd As String = u.DDBuildDropDown(d.ExecuteDataView("spCF_tFieldSetGetList"), "FieldSetName", "FieldSetKey", "General")
    Return (u.DDSetSelected(dd, mlFieldSetKey))

  End Function

  Protected Function FormatLineNumber(ByVal row As DataRowView) As String
    Dim iLineNumber As Integer = u.OverrideNull(row("LineNumber"), 0)
    Dim iAdjNumber As Integer = u.OverrideNull(row("AdjustmentNumber"), 0)

    If iAdjNumber > 0 Then
      Return iLineNumber.ToString & "." & iAdjNumber.ToString
    Else
      Return iLineNumber.ToString
    End If
  End Function

  ''' <summary>
  ''' Title number. A stored line shows its number with any adjustment; a new line shows the
  ''' header's highest line plus one.
  ''' </summary>
  Protected Function FormatLineNumberTitle() As String
    If mlPurchaseOrderDetailKey > 0 Then
      If mlAdjustmentNumber > 0 Then
        Return mlLineNumber.ToString & "." & mlAdjustmentNumber.ToString
      Else
        Return mlLineNumber.ToString
      End If
    Else
      Return CInt(mlLineCount + 1).ToString
    End If
  End Function

  ''' <summary>
  ''' Sets mlFieldSetKey to the order type's detail field set, or 0 when the order has no type. A
  ''' type that is not found leaves it unchanged.
  ''' </summary>
  Private Sub SetDefaultFS()
    If mlPurchaseOrderTypeKey > 0 Then
      d.RemoveParameters(False)
      d.AddParameter("@PurchaseOrderTypeKey", SqlDbType.Int, mlPurchaseOrderTypeKey)
      Dim drType As DataRow = d.ExecuteDataRow("sptPurchaseOrderTypeGet")
      If d.Populated Then
        mlFieldSetKey = u.OverrideNull(drType("DetailFieldSetKey"), 0)
      End If
    Else
      mlFieldSetKey = 0
    End If
  End Sub

  ''' <summary>
  ''' Chooses what the custom fields show. A line with a stored custom field record loads that
  ''' record. Otherwise a first display uses the order type's detail field set, and a postback uses
  ''' the posted field set, so changing the type on the form switches the fields.
  ''' </summary>
  Private Sub LoadCF()

    moCF.Session = s

    If mlCustomFieldKey = 0 Then
      If IsPostBack = False Then
        If mlPurchaseOrderTypeKey > 0 Then
          d.RemoveParameters(False)
          d.AddParameter("@PurchaseOrderTypeKey", SqlDbType.Int, mlPurchaseOrderTypeKey)
          Dim drType As DataRow = d.ExecuteDataRow("sptPurchaseOrderTypeGet")
          If d.Populated Then
            mlFieldSetKey = u.OverrideNull(drType("DetailFieldSetKey"), 0)
            moCF.FieldSetKey = u.OverrideNull(drType("DetailFieldSetKey"), 0)
          End If
        Else
          mlFieldSetKey = 0
        End If
      Else
        moCF.FieldSetKey = mlFieldSetKey
      End If
    Else
      moCF.ObjectFieldSetKey = mlCustomFieldKey
    End If
    moCF.GetData()

  End Sub

  ''' <summary>
  ''' Saves the custom fields from the post. When the line had no custom field record, the key of
  ''' the new one is written onto the detail row so later loads find it. A failed save appends the
  ''' custom field errors.
  ''' </summary>
  Private Sub UpdateCF()
    Dim bAdd As Boolean
    If mlCustomFieldKey = 0 Then
      bAdd = True
    End If
    If moCF.UpdateFromForm(False, True) = True Then
      mlCustomFieldKey = moCF.ObjectFieldSetKey
      If bAdd Then
        d.RemoveParameters(False)
        d.ExecNonQuery(CommandType.Text, "Update tPurchaseOrderDetail Set CustomFieldKey = " & mlCustomFieldKey & " Where PurchaseOrderDetailKey = " & mlPurchaseOrderDetailKey, True)
      End If
    Else
      AppendError(moCF.ErrorString)
    End If
  End Sub

End Class
End Namespace
