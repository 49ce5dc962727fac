' Runs the edit form for one insertion order header. On first load it either clears the form for a
' new order or loads a stored one by the PurchaseOrderKey query value. On postback it reads the
' posted fields back into the protected fields and dispatches on the command button: save, submit,
' approve, reject, close, reopen, prebill, copy, delete and the field-change refreshes. Most of
' these call a stored procedure and turn its negative return codes into error messages. After
' dispatch the page binds the line, spec and contact grids and builds tabs and actions from
' status, closed and billing state. It then writes its state back out through AddField so the next
' postback can rebuild it.
Imports System.Data.SqlClient

Namespace Media
Public Class io_header
	Inherits GALTEVIO.Framework.ReportPage

	''' <summary>
	''' Zero means a new, unsaved order. It comes from the query string on first load and from the
	''' posted PurchaseOrderKey field on postback, and Insert replaces it with the new identity.
	''' </summary>
	Protected mlPurchaseOrderKey As Long
	Protected mlCompanyKey As Long
  Protected miPOKind As Integer = 1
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
	''' Date fields are kept as the strings read from the row or the form; ValidateForm checks the
	''' PO and due dates before any save sends them as SmallDateTime parameters.
	''' </summary>
	Protected mdteDateCreated As String = String.Empty
	Protected mdtePODate As String = String.Empty
	Protected mdteDueDate As String = String.Empty
  Protected msOrderedBy As String = String.Empty
	Protected mlRevision As Long
	Protected mdteApprovedDate As String = String.Empty
	Protected mlApprovedByKey As Long
  Protected msApprovalComments As String = String.Empty
  ''' <summary>
  ''' 1 not sent for approval, 2 sent for approval, 3 rejected, 4 approved, as StatusName lists
  ''' them; the tab actions and the Delete button branch on whether it is below 4.
  ''' </summary>
  Protected miStatus As Integer
	''' <summary>
	''' Non-zero hides Save and swaps the Close action for Reopen; Close and Reopen set it directly
	''' after their procedure runs.
	''' </summary>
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
  ''' <summary>
  ''' The Copy fields describe where CopyOrder re-links the copy (project, task, class, estimate);
  ''' CheckCopyProject, CheckCopyTask, CheckCopyChangeEstimate and ValidateCopyOrder resolve and
  ''' check them.
  ''' </summary>
  Protected mlCopyMediaEstimateKey As Long
  Protected msMediaEstimateID As String = String.Empty
  Protected msCopyMediaEstimateID As String = String.Empty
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
	Protected msMarketID As String = String.Empty
	Protected msMarketName As String = String.Empty
	''' <summary>
	''' Read from TotalCost in GetData and compared with s.IOLimit both when loading (to clear the
	''' approver) and when choosing whether to offer Approve.
	''' </summary>
	Protected mcNetAmount As Double
	Protected mcGrossAmount As Double
	''' <summary>
	''' AppliedNet and AmountBilled must both be zero before Unapprove is offered or allowed to run.
	''' </summary>
	Protected mcAppliedNet As Double
  Protected mcAmountBilled As Double
  Protected miBillAt As Short
  ''' <summary>
  ''' ShowAccruedBalance is 1 only when the stored AccruedBalance is not null, so a balance of zero
  ''' is still shown when the column holds a value.
  ''' </summary>
  Protected mcAccruedBalance As Double
  Protected miShowAccruedBalance As Short
  Protected moCF As New GALTEVIO.Framework.Controls.CustomFields
  Protected SpecList As GALTEVIO.Framework.Controls.DataGrid
  Protected ContactList As GALTEVIO.Framework.Controls.DataGrid
  Protected msCustomFields As String = String.Empty
  Protected PageList As GALTEVIO.Framework.Controls.DataGrid
  Protected tblDetail As System.Web.UI.HtmlControls.HtmlTable
  ''' <summary>
  ''' Holds the value selected in OrderDisplayModeDD: 1 net only, 2 gross only, 3 gross and net;
  ''' defaults from the IOOrderDisplayMode preference or the estimate.
  ''' </summary>
  Protected miOrderDisplayMode As Short
  Protected miIOPrintClientOnOrder As Short
  ''' <summary>
  ''' 1 links the order to its client through the project, 2 through the media estimate;
  ''' ValidateForm requires the matching key and the Prebill checks use the matching ID. It is read
  ''' from preferences on every request and then replaced by the posted value on postback.
  ''' </summary>
  Protected miIOClientLink As Short
  Protected miBilled As Short
  ''' <summary>
  ''' Cleared by GetContactList whenever the order already has linked users.
  ''' </summary>
  Protected mbShowContact As Boolean = True
  ''' <summary>
  ''' Non-zero blocks Save, Close, Prebill and Unapprove; it is loaded from the stored order and
  ''' carried through a posted field.
  ''' </summary>
  Protected miBillingDetail As Short
  Protected miBillingID As Long
  ''' <summary>
  ''' Sort expression for PageList; it comes from the posted _sort field and is written back for the
  ''' next postback.
  ''' </summary>
  Protected msSort As String = ""
  Protected mlNewPurchaseOrderKey As Long
  Protected WarningBox As System.Web.UI.HtmlControls.HtmlGenericControl
  Protected mlGLCompanyKey As Long
  Protected mlEstimateGLCompanyKey As Long
  Protected mlProjectGLCompanyKey As Long
  Protected msGLCompanyName As String = String.Empty
  ''' <summary>
  ''' Set only by GetEstimateDefaults: true when the estimate row is found and orders link by
  ''' estimate, false when no row is found.
  ''' </summary>
  Protected mbLockCompany As Boolean
	''' <summary>
	''' A positive count makes EstimateLocked return true.
	''' </summary>
	Protected mlLineCount As Long
  Protected mlEstimateOfficeKey As Long
  Protected mlProjectOfficeKey As Long
  ''' <summary>
  ''' Loaded only by GetData; ReadForm does not read it, so on postback it stays 0 unless GetData
  ''' runs again during the request.
  ''' </summary>
  Protected miVoucherDetail As Short
  Protected mlCompanyAddressKey As Long
  Protected msLinkID As String = String.Empty
  Protected miUseClientCosting As Short
  Protected msDescription As String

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
  ''' Runs on every request. ReadForm must run before LoadCF so the custom field set is chosen from
  ''' the posted type and key. The command handlers must finish before the grids, tabs, buttons and
  ''' AddField values are built, because those read the state the handlers leave behind.
  ''' </summary>
  Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    UsingCalendar = True
    DualModeQS = True
    InitPage("media_editio")
    moCF.Session = s
    msListingPage = "io.aspx"
    ' A missing or blank query value gives 0, which sends the first load into add mode.
    mlPurchaseOrderKey = u.OverrideBlank(QS("PurchaseOrderKey"), 0, "")
    miTaskLookupRestrict = GALTEVIO.Framework.TaskRestriction.NoCostOrExpense

    msSort = u.OverrideBlank(Request.Form("_sort"))
    ' With no posted sort, lines sort by order date, then line number, then adjustment. Only
    ' DetailOrderDate is written back to _sort, so the next postback sorts by that column alone.
    If msSort.Length = 0 Then
      msSort = "DetailOrderDate, LineNumber, AdjustmentNumber"
      AddField("_sort", "DetailOrderDate")
    Else
      AddField("_sort", msSort)
    End If
    ' The preference row is read on each request; its client link and print-client values are
    ' overwritten by ReadForm on postback.
    Dim oRow As DataRow = f.GetPreferenceRow(s.CompanyKey)
    miIOClientLink = u.OverrideNull(oRow("IOClientLink"), 1)
    miIOPrintClientOnOrder = u.OverrideNull(oRow("IOPrintClientOnOrder"), 1)
    If Not IsPostBack Then
      If mlPurchaseOrderKey = 0 Then
        ClearForm()
        ' ClearForm sets the type key from the DefaultPrintPOType preference, so a new order gets
        ' custom fields only when that preference names a type.
        If mlPurchaseOrderTypeKey > 0 Then LoadCF()
        mbAddMode = True
      Else
        mbAddMode = False
        GetData()
        LoadCF()
      End If
      SetFocus("PurchaseOrderNumber")
    Else
      ' Posted state is restored and custom fields loaded before dispatch, so every handler below
      ' sees the user's current entries.
      ReadForm()
      LoadCF()
      Select Case msCommandButton
        Case "Save"
          ' Insert or Update depending on the posted AddMode. UpdateCF runs here only when no
          ' error was recorded; a successful Insert has already redirected by then, and
          ' ValidateForm writes custom fields itself when it fails.
          If mbAddMode Then
            Insert()
          Else
            Update()
          End If
          If u.ErrorCount = 0 Then UpdateCF()
        Case "New"
          ClearForm()
          mbAddMode = True
        ' Picking a new type refreshes its header and footer text defaults without saving the
        ' order.
        Case "ChangeType"
          GetTypeDefaults()
          SetFocus("PurchaseOrderTypeKey")
        Case "Cancel"
          Cancel()
        Case "Delete"
          Delete()
        Case "Approve"
          Me.Approve()
        Case "Reject"
          Reject()
        Case "SubmitForApproval"
          ' Saves first so the approval request reflects the current header; each later step runs
          ' only if the earlier ones recorded no error.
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
        Case "Copy"
          CopyOrder()
        Case "Print"
          Print()
        Case "SendNotifications"
          SendNotifications()
        ' ChangeProject, ChangeEstimate, ChangeStation, ChangeGLCompany and the Copy selection
        ' commands only refresh or check values in memory; none of them saves the order.
        Case "ChangeProject"
          GetProjectDefaults()
          SetFocus("ProjectNumber")
        Case "RefreshSpecs"
          ' RefreshSpecs and RefreshContacts only stamp LastUpdateBy on the stored order; the spec
          ' and contact grids are re-read below on every request anyway.
          SetLastUpdateBy()
        Case "RefreshContacts"
          SetLastUpdateBy()
        Case "ChangeEstimate"
          GetEstimateDefaults()
          SetFocus("MediaEstimateID")
        Case "ChangeStation"
          ChangeStation()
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
    ' Rendered after dispatch so any custom field errors or a newly created set are reflected.
    msCustomFields = moCF.RenderForInput

    ' Bound after the handlers so the lists reflect any insert, delete or status change made
    ' above.
    GetList()
    GetSpecList()
    SetContactList()
    With ctlFormTabs
      .Theme = mlTheme
      .CCSection = Framework.Controls.CCSection.Media
      .AddCrumb("Edit Order")
      .AddSelectedTab("Order Info")
      ' The other tabs and all actions need a stored order key, so a new order shows only the
      ' Order Info tab.
      If Not mbAddMode Then
        .AddTab("Address / Instructions", u.BuildLink("io_headeraddr.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey))
        .AddTab("Line Items", u.BuildLink("io_detail.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey))
        .AddTab("Vendor Invoices", u.BuildLink("io_voucher.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey))
        .AddTab("Client Invoices", u.BuildLink("io_invoice.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey))
        If miStatus < 4 Then
          ' Approve is offered when the net total is within the user's limit and this user is the
          ' selected approver. Otherwise an order that was not sent (1) or was rejected (3) can be
          ' submitted. Example: net 5000, limit 10000 and ApprovedByKey equal to the user shows
          ' Approve; the same order with ApprovedByKey 0 and status 1 shows Submit for Approval.
          If mcNetAmount <= s.IOLimit And mlApprovedByKey = s.UserKey Then
            .AddAction("Approve", "Submit('Approve');")
          Else
            If miStatus = 1 Or miStatus = 3 Then
              .AddAction("Submit for Approval", "Submit('SubmitForApproval');")
            End If
          End If
          ' Only the named approver of an order that was sent for approval can reject it.
          If miStatus = 2 And mlApprovedByKey = s.UserKey Then
            .AddAction("Reject", "Submit('Reject');")
          End If
        Else
          ' Unapprove needs the accteditanytime right and nothing applied, billed, flagged billed
          ' or carrying billing detail; Unapprove itself checks the applied and billed amounts
          ' again.
          If s.Right("accteditanytime") And mcAppliedNet = 0 And mcAmountBilled = 0 And miBilled = 0 And miBillingDetail = 0 Then .AddAction("Unapprove", "Submit('Unapprove');")
          If miClosed = 0 Then
            ' Close is offered only for an approved order without billing detail; a closed order
            ' offers Reopen instead.
            If miBillingDetail = 0 And miStatus = 4 Then
              .AddAction("Close", "Submit('Close');")
            End If
          Else
            .AddAction("Reopen", "Submit('Reopen');")
          End If
          ' The same right, link and ID test is repeated in Prebill. Example: with IOClientLink 2,
          ' an order with an estimate ID but no project can be prebilled.
          If s.Right("billingeditinvoice") And miBilled = 0 And _
          ((miIOClientLink = 1 And msProjectNumber.Length > 0) Or _
          (miIOClientLink = 2 And msMediaEstimateID.Length > 0)) And _
          miBillingDetail = 0 Then
            .AddAction("Prebill Order", "Submit('Prebill');")
          End If
        End If
        .AddAction("Print", "Submit('Print');")
        ' AllowSendNotifications reads ContactList.DataSource, which SetContactList bound just
        ' above.
        If AllowSendNotifications() Then .AddAction("Send Notifications", "Submit('SendNotifications');")
        If s.Right("EnableLogging") Then .AddAction("Log", "ShowActionLog('Insertion Order', '" & mlPurchaseOrderKey & "')")
      End If
    End With
    ' Save is withheld once the order has billing detail, voucher detail or is closed, so such
    ' orders are read-only on this page.
    If miBillingDetail = 0 And miVoucherDetail = 0 And miClosed = 0 Then ctlFormButtons.AddButton(" Save ")
    ctlFormButtons.AddButton("Cancel")
    ctlFormButtons.AddButton(" New ")
    ' Approved orders (status 4) cannot be deleted from here.
    If miStatus < 4 Then ctlFormButtons.AddButton("Delete")
    AddSecondButton()

    ' These values are written through AddField under the same names ReadForm reads on the next
    ' postback; a name not written here comes back blank and ReadForm falls back to its default.
    AddField("AddMode", mbAddMode)
    AddField("PurchaseOrderKey", mlPurchaseOrderKey)
    AddField("IOClientLink", miIOClientLink)
    ' Written only for stored orders, so vendor, type, status, amounts and revision survive a
    ' postback without another database read.
    If Not mbAddMode Then
      AddField("VendorID", msVendorID)
      AddField("VendorKey", mlVendorKey)
      AddField("VendorName", msVendorName)
      AddField("PurchaseOrderTypeKey", mlPurchaseOrderTypeKey)
      AddField("PurchaseOrderType", msPurchaseOrderType)
      AddField("Status", miStatus)
      AddField("Closed", miClosed)
      AddField("NetAmount", mcNetAmount)
      AddField("GrossAmount", mcGrossAmount)
      AddField("AppliedNet", mcAppliedNet)
      AddField("AmountBilled", mcAmountBilled)
      AddField("Revision", mlRevision)
      AddField("Entity", "IO")
      AddField("EntityKey", mlPurchaseOrderKey)
    End If
    ' The approver key is carried this way only for approved orders or in add mode.
    If miStatus = 4 Or mbAddMode Then AddField("ApprovedByKey", mlApprovedByKey)
    ' Because ReadForm never reads VoucherDetail, CompanyLocked is false there on postback, and
    ' this written value is what supplies GLCompanyKey to it.
    If CompanyLocked() Then AddField("GLCompanyKey", mlGLCompanyKey)

    AddField("CustomFieldKey", mlCustomFieldKey)
    AddField("Billed", miBilled)
    AddField("BillingDetail", miBillingDetail)
    AddField("BillingID", miBillingID)
    AddField("DateCreated", mdteDateCreated)
    AddField("DateUpdated", mdteDateUpdated)
    AddField("LineCount", mlLineCount)
    AddField("AccruedBalance", mcAccruedBalance)
    AddField("ShowAccruedBalance", miShowAccruedBalance)
    AddField("LinkID", msLinkID)
    AddField("UseClientCosting", miUseClientCosting)
    AddField("CopyProjectKey", mlCopyProjectKey)
    AddField("CopyTaskKey", mlCopyTaskKey)
    AddField("CopyMediaEstimateKey", mlCopyMediaEstimateKey)
    AddField("LastUpdateBy", msLastUpdateBy)
    AddField("MarketID", msMarketID)
    AddField("MarketName", msMarketName)
  End Sub

  ''' <summary>
  ''' Looks up the station ID in the current company. Only in add mode does it take vendor, item and
  ''' contact from the match; a stored order keeps its vendor.
  ''' </summary>
  Private Sub ChangeStation()

    d.RemoveParameters()
    d.AddParameter("@StationID", msStationID)
    d.AddParameter("@MediaKind", 1)
    d.AddParameter("@CompanyKey", s.CompanyKey)
    row = d.ExecuteDataRow("sptCompanyMediaGetByStationID")

    ' Populate form fields with the data

    If d.Populated Then
      If mbAddMode Then
        msVendorID = u.OverrideNull(row("VendorID"))
        msItemID = u.OverrideNull(row("ItemID"))
        msContact = u.OverrideBlank(row("Contact"))
      End If
    End If
  End Sub
  ''' <summary>
  ''' Takes the GL company's address only when its AddressKey is positive; otherwise the current
  ''' address selection stays.
  ''' </summary>
  Private Sub ChangeGLCompany()
    d.RemoveParameters()
    d.AddParameter("@GLCompanyKey", SqlDbType.Int, mlGLCompanyKey)
    Dim dr As DataRow = d.ExecuteDataRow("sptGLCompanyGet")
    If d.Populated Then
      If u.OverrideNull(dr("AddressKey"), 0) > 0 Then mlCompanyAddressKey = u.OverrideNull(dr("AddressKey"), 0)
    End If
  End Sub
  ''' <summary>
  ''' Copies the stored order (by its key, not the posted header values) onto the checked copy
  ''' targets, with the current user as creator and OrderedBy. Success redirects to the new order;
  ''' failure keeps the page on the source order with the mapped message.
  ''' </summary>
  Private Sub CopyOrder()
    If ValidateCopyOrder() Then
      d.RemoveParameters()
      d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, mlPurchaseOrderKey)
      d.AddParameter("@CreatedByKey", SqlDbType.Int, 16, s.UserKey)
      d.AddParameter("@OrderedBy", SqlDbType.VarChar, 200, s.UserName)
      d.AddParameter("@CopyProjectKey", SqlDbType.Int, 16, u.DBValue(mlCopyProjectKey, 0))
      d.AddParameter("@CopyTaskKey", SqlDbType.Int, 16, u.DBValue(mlCopyTaskKey, 0))
      d.AddParameter("@CopyClassKey", SqlDbType.Int, 16, u.DBValue(mlCopyClassKey, 0))
      d.AddParameter("@CopyMediaEstimateKey", SqlDbType.Int, 16, u.DBValue(mlCopyMediaEstimateKey, 0))
      d.AddIdentity("@oIdentity")
      d.ExecNonQuery("sptPurchaseOrderCopy")

      If d.ErrorCount = 0 Then
        ' Negative return codes carry the reason; any unlisted code is shown with its number so it
        ' can still be traced.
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
          mbAddMode = False
        Else
          ' The new key is read from the identity output before redirecting to edit the copy.
          mlNewPurchaseOrderKey = d.GetIdentity("@oIdentity")
          Response.Redirect(u.BuildLink("../media/io_header.aspx", "PurchaseOrderKey=" & mlNewPurchaseOrderKey))
        End If
      End If

    End If
  End Sub
  ''' <summary>
  ''' Resets every field to a new-order state. Defaults come from the company preference row: print
  ''' type, header and footer text, approver (the current user when the preference is null), display
  ''' mode and client costing. PO and due dates default to today in the server's short date format.
  ''' </summary>
  Private Sub ClearForm()
    Dim oRow As DataRow = f.GetPreferenceRow(s.CompanyKey)

    mlPurchaseOrderKey = 0
    mlPurchaseOrderTypeKey = u.OverrideNull(oRow("DefaultPrintPOType"), 0)
    ' Left empty so Insert reads back the number the stored order received.
    msPurchaseOrderNumber = Nothing
    msProjectNumber = ""
    msCopyProjectNumber = ""
    msTaskID = ""
    msCopyTaskID = ""
    msItemID = ""
    ' The default class comes from the session value GL_DefaultClassID.
    msClassID = s.Session("GL_DefaultClassID")
    msVendorID = ""
    mlVendorKey = 0
    msStationID = ""
    msContact = Nothing
    mdteDateCreated = ""
    mdtePODate = Now.ToShortDateString
    mdteDueDate = Now.ToShortDateString
    msOrderedBy = s.UserName
    msLastUpdateBy = ""
    mlRevision = 0
    ' A new order starts as not sent for approval and open.
    miStatus = 1
    miClosed = 0
    miPrinted = 0
    miPrintOption = 1
    miDownloaded = 0
    mlCustomFieldKey = 0
    mlHeaderTextKey = u.OverrideNull(oRow("IOHeaderStandardTextKey"), 0)
    mlFooterTextKey = u.OverrideNull(oRow("IOFooterStandardTextKey"), 0)
    mlApprovedByKey = u.OverrideNull(oRow("IOApprover"), s.UserKey)
    SetFocus("PurchaseOrderNumber")
    mcAmountBilled = 0
    mcAppliedNet = 0
    msMediaEstimateID = ""
    msCopyMediaEstimateID = ""
    miOrderDisplayMode = u.OverrideNull(oRow("IOOrderDisplayMode"), 1)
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
    miUseClientCosting = u.OverrideNull(oRow("IOUseClientCosting"), 0)
    msDescription = Nothing
  End Sub

  ''' <summary>
  ''' Rebuilds page state from the posted form, including every value written through AddField at
  ''' the end of Page_Load. Blank numeric fields fall back to their default argument (0 or 1);
  ''' amounts are read with 2 as an extra argument, as GetData does.
  ''' </summary>
  Private Sub ReadForm()
    GetButton("Save")

    ' AddMode decides whether Save inserts or updates.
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
    mdtePODate = u.ToSystemDate(Request.Form("PODate"), "", -1)
    mdteDueDate = u.OverrideBlank(Request.Form("DueDate"), "")
    msOrderedBy = u.OverrideBlank(Request.Form("OrderedBy"), "")
    msLastUpdateBy = u.OverrideBlank(Request.Form("LastUpdateBy"), "")
    mlRevision = u.OverrideBlank(Request.Form("Revision"), 0, "")
    mdteApprovedDate = u.OverrideBlank(Request.Form("ApprovedDate"), "")
    mlApprovedByKey = u.OverrideBlank(Request.Form("ApprovedByKey"), 0, "")
    msApprovalComments = u.OverrideBlank(Request.Form("ApprovalComments"), "")
    miStatus = u.OverrideBlank(Request.Form("Status"), 1, "")
    miClosed = u.OverrideBlank(Request.Form("Closed"), 0, "")
    ' Printed and Downloaded come from checkboxes, so an unchecked box posts nothing.
    miPrinted = u.CheckBoxDBVal(Request.Form("Printed"))
    miPrintOption = u.OverrideBlank(Request.Form("PrintOption"), 1, "")
    miDownloaded = u.CheckBoxDBVal(Request.Form("Downloaded"))
    mlCustomFieldKey = u.OverrideBlank(Request.Form("CustomFieldKey"), 0, "")
    mlHeaderTextKey = u.OverrideBlank(Request.Form("HeaderTextKey"), 0, "")
    mlFooterTextKey = u.OverrideBlank(Request.Form("FooterTextKey"), 0, "")
    miOrderDisplayMode = u.OverrideBlank(Request.Form("OrderDisplayMode"), 1, "")
    miIOPrintClientOnOrder = u.OverrideBlank(Request.Form("IOPrintClientOnOrder"), 0, "")
    mcNetAmount = u.OverrideBlank(Request.Form("NetAmount"), 0, "", 2)
    mcGrossAmount = u.OverrideBlank(Request.Form("GrossAmount"), 0, "", 2)
    mcAppliedNet = u.OverrideBlank(Request.Form("AppliedNet"), 0, "", 2)
    mcAmountBilled = u.OverrideBlank(Request.Form("AmountBilled"), 0, "", 2)
    miBilled = u.OverrideBlank(Request.Form("Billed"), 0, "")
    miBillAt = u.OverrideBlank(Request.Form("BillAt"), 0, "")
    miIOClientLink = u.OverrideBlank(Request.Form("IOClientLink"), 1, "")
    miBillingDetail = u.OverrideBlank(Request.Form("BillingDetail"), 0, "")
    miBillingID = u.OverrideBlank(Request.Form("BillingID"), 0, "")
    mlLineCount = u.OverrideBlank(Request.Form("LineCount"), 0, "")
    mcAccruedBalance = u.OverrideBlank(Request.Form("AccruedBalance"), 0, "", 2)
    miShowAccruedBalance = u.OverrideBlank(Request.Form("ShowAccruedBalance"), 0, "")
    ' The GL company is read from the form only when CompanyLocked is false.
    If Not CompanyLocked() Then
      mlGLCompanyKey = u.OverrideBlank(Request.Form("GLCompanyKey"), 0, "")
      msGLCompanyName = u.OverrideBlank(Request.Form("GLCompanyName"))
    End If
    mlCompanyAddressKey = u.OverrideBlank(Request.Form("CompanyAddressKey"), 0, "")
    msLinkID = u.OverrideBlank(Request.Form("LinkID"))
    miUseClientCosting = u.OverrideBlank(Request.Form("UseClientCosting"))
    msDescription = u.OverrideBlank(Request.Form("Description"), "")
  End Sub

  ''' <summary>
  ''' Checks the copy targets before CopyOrder runs. It requires a task when tasks are required and
  ''' a copy project is given, and a valid class when a copy class ID is typed. When both a copy
  ''' project and a copy estimate are named, they must share the GL company and the office. Returns
  ''' false when the error count is above zero.
  ''' </summary>
  Private Function ValidateCopyOrder() As Boolean
    If miIOClientLink = 2 Then
      If msCopyMediaEstimateID.Length = 0 Then
      End If
    Else
      If msCopyProjectNumber.Length = 0 Then
      End If
    End If

    If s.RequireTasks And msCopyProjectNumber.Length > 0 Then
      If mlCopyTaskKey <= 0 Then
        u.ErrorAdd("Copy Order:  A Task is required")
      End If
    End If

    ' A typed class ID must resolve to a positive key.
    If msCopyClassID.Length > 0 Then
      mlCopyClassKey = f.ValidClassID(s.CompanyKey, msCopyClassID)
      If mlCopyClassKey <= 0 Then
        u.ErrorAdd("Copy Order:  The Class ID is invalid")
      End If
    ElseIf s.RequireClasses Then
    End If

    Dim lProjCopyGLCompanyKey As Long
    Dim lEstCopyOfficeKey As Long, lProjCopyOfficeKey As Long
    ' Each key is looked up only when positive; an unset key leaves its GL company and office at
    ' 0, and the checks below compare against that 0.
    If mlCopyProjectKey > 0 Then
      row = f.GetProjectRow(mlCopyProjectKey)
      lProjCopyGLCompanyKey = u.OverrideNull(row("GLCompanyKey"), 0)
      lProjCopyOfficeKey = u.OverrideNull(row("OfficeKey"), 0)
    End If
    Dim lTargetGLCompanyKey As Long
    If mlCopyMediaEstimateKey > 0 Then
      row = f.GetMediaEstimateRow(mlCopyMediaEstimateKey)
      lTargetGLCompanyKey = u.OverrideNull(row("GLCompanyKey"), 0)
      lEstCopyOfficeKey = u.OverrideNull(row("OfficeKey"), 0)
    End If

    ' Example: a project in GL company 3 and an estimate in GL company 5 adds the Company error.
    ' Both checks apply only when both IDs are non-empty and the matching setting is on.
    If s.UseGLCompanies And msCopyMediaEstimateID <> "" And msCopyProjectNumber <> "" Then
      If lProjCopyGLCompanyKey <> lTargetGLCompanyKey Then
        u.ErrorAdd("Copy Order:  Project and Estimate do not belong to the same Company")
      End If
    End If
    If s.UseOffices And msCopyMediaEstimateID <> "" And msCopyProjectNumber <> "" Then
      If lProjCopyOfficeKey <> lEstCopyOfficeKey Then
        u.ErrorAdd("Copy Order:  Project and Estimate do not belong to the same Office")
      End If
    End If

    If u.ErrorCount > 0 Then
      Return False
    Else
      Return True
    End If

  End Function

  ''' <summary>
  ''' Resolves the posted IDs to keys and collects every validation error before a save. The vendor,
  ''' company media, estimate, project and class keys it sets are the ones Insert and Update send,
  ''' so it must run first. When any error was recorded it still saves custom fields through
  ''' UpdateCF and then returns false.
  ''' </summary>
  Private Function ValidateForm() As Boolean
    ' Verify that the vendor identifier matches a vendor in this company

    If mbAddMode Then
      'checked vendor id or station id
      If msVendorID.Length = 0 Then
        ' In add mode with no vendor ID, a publication (station) ID alone is enough: the vendor ID
        ' and key are taken from the matched company media record.
        If msStationID.Length > 0 Then
          mlCompanyMediaKey = f.ValidCompanyMedia(s.CompanyKey, miPOKind, "", msStationID)
          If mlCompanyMediaKey = 0 Then
            u.ErrorAdd("The Publication ID could not be found")
          Else
            ' Get the remaining data
            d.RemoveParameters()
            d.AddParameter("@CompanyMediaKey", mlCompanyMediaKey)
            Dim dr As DataRow = d.ExecuteDataRow("sptCompanyMediaGet")
            msVendorID = dr("VendorID")
            mlVendorKey = dr("VendorKey")
          End If

        Else
          u.ErrorAdd("A Vendor ID is required")
        End If
      Else
        'check vendor 
        If s.RestrictToGLCompany Then
          mlVendorKey = f.ValidVendorRestrict(s.CompanyKey, msVendorID, , , mlGLCompanyKey, s.UserKey)
        Else
          mlVendorKey = f.ValidVendor(s.CompanyKey, msVendorID, , )
        End If
        If mlVendorKey = 0 Then
          u.ErrorAdd("The Vendor ID is invalid")
        End If
      End If
    Else
      'on edit form vendor id is validated
      If s.RestrictToGLCompany Then
        mlVendorKey = f.ValidVendorRestrict(s.CompanyKey, msVendorID, 0, , mlGLCompanyKey, s.UserKey)
        If mlVendorKey = 0 Then u.ErrorAdd("The GL Company is invalid for this Vendor")
      End If

    End If

    'if we have a vendor from the vendor id field check Station ID
    If mlVendorKey > 0 And msStationID.Length > 0 And mlCompanyMediaKey = 0 Then
      mlCompanyMediaKey = f.ValidCompanyMedia(s.CompanyKey, miPOKind, msVendorID, msStationID)
      If mlCompanyMediaKey = 0 Then
        u.ErrorAdd("The Publication ID entered is invalid")
      End If
    End If

    'validate the Estimate id on the form
    If msMediaEstimateID.Length > 0 Then
      mlMediaEstimateKey = f.ValidMediaEstimate(s.CompanyKey, msMediaEstimateID)
      If mlMediaEstimateKey = 0 Then
        u.ErrorAdd("The media estimate entered is invalid")
      Else
        Dim oEstimate As DataRow = f.GetMediaEstimateRow(mlMediaEstimateKey)
        mlEstimateGLCompanyKey = u.OverrideNull(oEstimate("GLCompanyKey"), 0)
        mlEstimateOfficeKey = u.OverrideNull(oEstimate("OfficeKey"), 0)
      End If
    End If
    ' The project's GL company and office are kept for the checks below.
    If msProjectNumber.Length > 0 Then
      mlProjectKey = f.ValidProject(s.CompanyKey, msProjectNumber, s.UserKey, GALTEVIO.Framework.ProjectActiveStatus.IfOrder, , 1)
      If mlProjectKey = 0 Then
        u.ErrorAdd("The project number is invalid. Verify that it is active and you are assigned to the project.")
      Else
        Dim oProject As DataRow = f.GetProjectRow(mlProjectKey)
        mlProjectGLCompanyKey = u.OverrideNull(oProject("GLCompanyKey"), 0)
        mlProjectOfficeKey = u.OverrideNull(oProject("OfficeKey"), 0)
      End If
    End If
    If s.RequireGLCompanies Then
      If mlGLCompanyKey = 0 Then u.ErrorAdd("A Company is required")
    End If

    ' Both checks apply only when an estimate and a project are both typed; an invalid one leaves
    ' its keys at 0 or at earlier values.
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
    ' IOClientLink 1 requires a resolved project and 2 a resolved estimate; any other value
    ' requires neither.
    Select Case miIOClientLink
      Case 1
        If mlProjectKey = 0 Then u.ErrorAdd("A project is required to link this order to a client")
      Case 2
        If mlMediaEstimateKey = 0 Then u.ErrorAdd("An estimate is required to link this order to a client")
    End Select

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

    'validate required fields and link
    If mdtePODate.Length = 0 Then
      u.ErrorAdd("A Purchase Order Date is required")
    Else
      u.ValidateDate(mdtePODate, "The purchase order date is not a valid date format")
    End If
    If mdteDueDate.Length > 0 Then
      u.ValidateDate(mdteDueDate, "The due date is not a valid date format")
    End If
    u.Required(msOrderedBy, "An Ordered By Name is required")
    ' The PO number may be blank when adding, so the insert can proceed with none typed; editing
    ' requires one.
    If Not mbAddMode Then
      u.Required(msPurchaseOrderNumber, "A purchase order number is required")
    End If

    ' Validate the custom fields
    moCF.ReadFromForm()
    moCF.Validate()
    If Not moCF.Validated Then
      u.ErrorAdd(moCF.ErrorString)
    End If

    If u.ErrorCount > 0 Then
      UpdateCF()
      Return False
    Else
      Return True
    End If

  End Function

  ''' <summary>
  ''' Drops posted edits by reloading the stored order.
  ''' </summary>
  Private Sub Cancel()
    GetData()
  End Sub

  ''' <summary>
  ''' Loads the stored order into the fields. A row from another company redirects to po.aspx, and
  ''' no row at all resets the page to a new order through ClearForm.
  ''' </summary>
  Private Sub GetData()
    d.RemoveParameters()
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, mlPurchaseOrderKey)
    row = d.ExecuteDataRow("sptPurchaseOrderGet")

    ' Populate form fields with the data
    If d.Populated Then
      If row("CompanyKey") <> s.CompanyKey Then Response.Redirect("po.aspx")
      mlPurchaseOrderKey = u.OverrideNull(row("PurchaseOrderKey"), 0)
      mlCompanyKey = u.OverrideNull(row("CompanyKey"), 0)
      mlPurchaseOrderTypeKey = u.OverrideNull(row("PurchaseOrderTypeKey"), 0)
      msPurchaseOrderNumber = u.OverrideNull(row("PurchaseOrderNumber"), "")
      ' An order without a type shows the name General.
      msPurchaseOrderType = u.OverrideNull(row("PurchaseOrderTypeName"), "General")
      msProjectNumber = u.OverrideNull(row("ProjectNumber"))
      msTaskID = u.OverrideNull(row("TaskID"))
      msItemID = u.OverrideNull(row("ItemID"))
      msClassID = u.OverrideNull(row("ClassID"))
      msVendorID = u.OverrideNull(row("VendorID"))
      msVendorName = u.OverrideNull(row("CompanyName"))
      mlVendorKey = u.OverrideNull(row("VendorKey"), 0)
      msMarketID = u.OverrideNull(row("MarketID"))
      msMarketName = u.OverrideNull(row("MarketName"))
      msStationID = u.OverrideNull(row("StationID"))
      msMediaEstimateID = u.OverrideNull(row("EstimateID"))
      msContact = u.OverrideNull(row("Contact"), "")
      mdteDateCreated = u.OverrideNull(row("DateCreated"), "")
      mdtePODate = u.OverrideNull(row("PODate"), "")
      mdteDueDate = u.OverrideNull(row("DueDate"), "")
      msOrderedBy = u.OverrideNull(row("OrderedBy"), "")
      mlRevision = u.OverrideNull(row("Revision"), 0)
      mdteApprovedDate = u.OverrideNull(row("ApprovedDate"), "")
      mlApprovedByKey = u.OverrideNull(row("ApprovedByKey"), 0)
      msApprovedByName = u.OverrideNull(row("ApprovedByName"))
      msApprovalComments = u.OverrideNull(row("ApprovalComments"), "")
      miStatus = u.OverrideNull(row("Status"), 0)
      miClosed = u.OverrideNull(row("Closed"), 0)
      miPrinted = u.OverrideNull(row("Printed"), 0)
      miPrintOption = u.OverrideBlank(row("PrintOption"), 1, "")
      miDownloaded = u.OverrideNull(row("Downloaded"), 0)
      mdteDateAdded = u.OverrideNull(row("DateAdded"), "")
      mdteDateUpdated = u.OverrideNull(row("DateUpdated"), "")
      mlCustomFieldKey = u.OverrideNull(row("CustomFieldKey"), 0)
      mlHeaderTextKey = u.OverrideNull(row("HeaderTextKey"), 0)
      mlFooterTextKey = u.OverrideNull(row("FooterTextKey"), 0)
      ' TotalCost becomes the net amount, BillableCost the gross, AppliedCost the applied net.
      mcNetAmount = u.OverrideNull(row("TotalCost"), 0.0, 2)
      mcGrossAmount = u.OverrideNull(row("BillableCost"), 0.0, 2)
      mcAppliedNet = u.OverrideNull(row("AppliedCost"), 0.0, 2)
      mcAmountBilled = u.OverrideNull(row("AmountBilled"), 0.0, 2)
      miOrderDisplayMode = u.OverrideNull(row("OrderDisplayMode"), 1) '1=net, 2=gross
      miIOPrintClientOnOrder = u.OverrideNull(row("PrintClientOnOrder"), 1)
      miBilled = u.OverrideNull(row("Billed"), 0)
      miBillAt = u.OverrideNull(row("BillAt"), 0)
      miBillingDetail = u.OverrideNull(row("BillingDetail"), 0)
      miBillingID = u.OverrideNull(row("BillingID"), 0)
      msLastUpdateBy = u.OverrideNull(row("LastUpdateByName"), "")
      mlLastUpdateBy = u.OverrideNull(row("LastUpdateBy"), 0)
      miVoucherDetail = u.OverrideNull(row("VoucherDetail"), 0)
      mlGLCompanyKey = u.OverrideNull(row("GLCompanyKey"), 0)
      msGLCompanyName = u.OverrideNull(row("GLCompanyName"), "")
      mlLineCount = u.OverrideNull(row("LineCount"), 0)

      ' A null AccruedBalance hides the balance; any value, zero included, shows it.
      If IsDBNull(row("AccruedBalance")) Then
        mcAccruedBalance = 0
        miShowAccruedBalance = 0
      Else
        mcAccruedBalance = u.OverrideNull(row("AccruedBalance"), 0.0, 2)
        miShowAccruedBalance = 1
      End If
      mlCompanyAddressKey = u.OverrideNull(row("CompanyAddressKey"), 0)
      ' When the net total is at or over the user's limit and this user is the approver, the
      ' approver is cleared in memory and on the stored order, so Approve is not offered. Example:
      ' with a limit of 10000, a net of 10000 or 12000 clears it; 9999.99 keeps it.
      If mcNetAmount >= s.IOLimit And mlApprovedByKey = s.UserKey Then

        ' Clear the approver if the order is at or over the limit
        mlApprovedByKey = 0
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, "Update tPurchaseOrder Set ApprovedByKey = 0 Where PurchaseOrderKey = " & mlPurchaseOrderKey)
      End If

      msLinkID = u.OverrideNull(row("LinkID"), "")
      miUseClientCosting = u.OverrideNull(row("UseClientCosting"), 0)
      msDescription = u.OverrideNull(row("Description"), "")
    Else
      ClearForm()
    End If

  End Sub

  ''' <summary>
  ''' Saves header changes once ValidateForm passes; the procedure's rule failures come back as
  ''' negative codes mapped below. On success it logs the update, rewrites the contact links from
  ''' the posted checkboxes and reloads the order so amounts and other stored values replace the
  ''' posted ones.
  ''' </summary>
  Private Sub Update()
    If ValidateForm() Then
      d.RemoveParameters()
      d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey))
      d.AddParameter("@POKind", SqlDbType.SmallInt, 16, miPOKind)
      d.AddParameter("@CompanyKey", SqlDbType.Int, 16, s.CompanyKey)
      d.AddParameter("@PurchaseOrderNumber", SqlDbType.VarChar, 30, u.DBValue(msPurchaseOrderNumber))
      d.AddParameter("@VendorKey", SqlDbType.Int, 16, u.DBValue(mlVendorKey))
      d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(mlProjectKey))
      d.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(mlTaskKey))
      d.AddParameter("@ItemKey", SqlDbType.Int, 16, u.DBValue(mlItemKey))
      d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(mlClassKey, 0))
      d.AddParameter("@Contact", SqlDbType.VarChar, 200, u.DBValue(msContact))
      d.AddParameter("@PODate", SqlDbType.SmallDateTime, 16, u.DBValue(mdtePODate))
      d.AddParameter("@DueDate", SqlDbType.SmallDateTime, 16, u.DBValue(mdteDueDate))
      d.AddParameter("@OrderedBy", SqlDbType.VarChar, 200, u.DBValue(msOrderedBy))
      d.AddParameter("@Printed", SqlDbType.SmallInt, 16, u.DBValue(miPrinted))
      d.AddParameter("@PrintOption", SqlDbType.SmallInt, 16, u.DBValue(miPrintOption))
      d.AddParameter("@Downloaded", SqlDbType.SmallInt, 16, u.DBValue(miDownloaded))
      d.AddParameter("@CustomFieldKey", SqlDbType.Int, 16, u.DBValue(mlCustomFieldKey))
      d.AddParameter("@HeaderTextKey", SqlDbType.Int, 16, u.DBValue(mlHeaderTextKey))
      d.AddParameter("@FooterTextKey", SqlDbType.Int, 16, u.DBValue(mlFooterTextKey))
      d.AddParameter("@ApprovedByKey", mlApprovedByKey)
      d.AddParameter("@CompanyMediaKey", SqlDbType.Int, 16, u.DBValue(mlCompanyMediaKey, 0))
      d.AddParameter("@MediaEstimateKey", SqlDbType.Int, 16, u.DBValue(mlMediaEstimateKey, 0))
      d.AddParameter("@OrderDisplayMode", SqlDbType.SmallInt, 16, miOrderDisplayMode)

      d.AddParameter("@BillAt", SqlDbType.SmallInt, 16, miBillAt)
      ' Sales tax keys are always sent as null and the flight fields as the DBValue of an empty
      ' string; this page has no inputs for them.
      d.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, DBNull.Value)
      d.AddParameter("@SalesTax2Key", SqlDbType.Int, 16, DBNull.Value)
      d.AddParameter("@FlightStartDate", SqlDbType.SmallDateTime, 16, u.DBValue(""))
      d.AddParameter("@FlightEndDate", SqlDbType.SmallDateTime, 16, u.DBValue(""))
      d.AddParameter("@FlightInterval", SqlDbType.TinyInt, u.DBValue(""))
      d.AddParameter("@PrintClientOnOrder", SqlDbType.TinyInt, u.DBValue(miIOPrintClientOnOrder))
      d.AddParameter("@PrintTraffic", SqlDbType.TinyInt, 16, 0)
      d.AddParameter("@GLCompanyKey", u.DBValue(mlGLCompanyKey, 0))
      d.AddParameter("@CompanyAddressKey", u.DBValue(mlCompanyAddressKey, 0))

      d.AddParameter("@LastUpdateBy", SqlDbType.Int, 16, u.DBValue(s.UserKey))
      d.AddParameter("@Description", u.DBValue(msDescription))

      d.ExecNonQuery("sptPurchaseOrderUpdate")

      ' Unlike Insert, d.ErrorCount is not checked first, so only the return value decides between
      ' the error messages and the success path.
      If d.ReturnValue < 0 Then
        Select Case d.ReturnValue
          Case -10
            u.ErrorAdd("The Prebill option cannot be changed because lines have been applied or prebilled")
          Case -8
            u.ErrorAdd("The GL Company is invalid for this Vendor")
          Case -7
            u.ErrorAdd("Media Estimate belongs to a different Company. ")
          Case -6
            u.ErrorAdd("Projects on lines belong to a different Company.")
          Case -4
            u.ErrorAdd("This purchase order number has already been used")
          Case -3
            u.ErrorAdd("The Project Status on the selected project does not allow Expenses to be added")
          Case -2
            u.ErrorAdd("The Purchase Order has been closed and can not be updated")
          Case -1
            u.ErrorAdd("Some line items of this purchase order have been invoiced")
          ' Any other negative code adds no message.
          Case Else
        End Select
      Else
        f.LogEvent(s, "Insertion Order", mlPurchaseOrderKey, "Update", 0, "Insertion Order " & msPurchaseOrderNumber & " was updated", msPurchaseOrderNumber)
        mbAddMode = False
        ctlFormButtons.Updated()
        ' Contact links are rewritten before GetData reloads the order.
        UpdateContactList()
        GetData()
      End If
    End If

  End Sub

  ''' <summary>
  ''' Creates the order. On success it reads back the new key, fetches the assigned PO number when
  ''' none was typed, logs the insert, saves custom fields against the new key and redirects to the
  ''' line items page. A custom field error keeps the user on the reloaded order instead.
  ''' </summary>
  Private Sub Insert()
    Dim sWhat As String = ""

    If ValidateForm() Then
      d.RemoveParameters()
      d.AddParameter("@CompanyKey", SqlDbType.Int, 16, s.CompanyKey)
      d.AddParameter("@POKind", SqlDbType.SmallInt, 16, miPOKind)
      d.AddParameter("@PurchaseOrderTypeKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderTypeKey))
      d.AddParameter("@PurchaseOrderNumber", SqlDbType.VarChar, 30, u.DBValue(msPurchaseOrderNumber))
      d.AddParameter("@VendorKey", SqlDbType.Int, 16, u.DBValue(mlVendorKey))
      d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(mlProjectKey))
      d.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(mlTaskKey))
      d.AddParameter("@ItemKey", SqlDbType.Int, 16, u.DBValue(mlItemKey))
      d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(mlClassKey, 0))
      d.AddParameter("@Contact", SqlDbType.VarChar, 200, u.DBValue(msContact))
      d.AddParameter("@PODate", SqlDbType.SmallDateTime, 16, u.DBValue(mdtePODate))
      d.AddParameter("@DueDate", SqlDbType.SmallDateTime, 16, u.DBValue(mdteDueDate))
      d.AddParameter("@OrderedBy", SqlDbType.VarChar, 200, u.DBValue(msOrderedBy))
      d.AddParameter("@CustomFieldKey", SqlDbType.Int, 16, u.DBValue(mlCustomFieldKey))
      d.AddParameter("@HeaderTextKey", SqlDbType.Int, 16, u.DBValue(mlHeaderTextKey))
      d.AddParameter("@FooterTextKey", SqlDbType.Int, 16, u.DBValue(mlFooterTextKey))
      d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, mlApprovedByKey)
      d.AddParameter("@CreatedByKey", SqlDbType.Int, 16, s.UserKey)
      d.AddParameter("@CompanyMediaKey", SqlDbType.Int, 16, u.DBValue(mlCompanyMediaKey, 0))
      d.AddParameter("@MediaEstimateKey", SqlDbType.Int, 16, u.DBValue(mlMediaEstimateKey, 0))
      d.AddParameter("@OrderDisplayMode", SqlDbType.SmallInt, 16, miOrderDisplayMode)

      d.AddParameter("@BillAt", SqlDbType.SmallInt, 16, miBillAt)
      d.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, DBNull.Value)
      d.AddParameter("@SalesTax2Key", SqlDbType.Int, 16, DBNull.Value)
      d.AddParameter("@FlightStartDate", SqlDbType.SmallDateTime, 16, u.DBValue(""))
      d.AddParameter("@FlightEndDate", SqlDbType.SmallDateTime, 16, u.DBValue(""))
      d.AddParameter("@FlightInterval", SqlDbType.TinyInt, u.DBValue(""))
      d.AddParameter("@PrintClientOnOrder", SqlDbType.TinyInt, u.DBValue(miIOPrintClientOnOrder))
      d.AddParameter("@PrintTraffic", SqlDbType.TinyInt, 16, 0)
      d.AddParameter("@PrintOption", SqlDbType.TinyInt, 16, u.DBValue(miPrintOption))
      d.AddParameter("@GLCompanyKey", u.DBValue(mlGLCompanyKey, 0))
      d.AddParameter("@CompanyAddressKey", u.DBValue(mlCompanyAddressKey, 0))

      d.AddIdentity("@oIdentity")
      d.ExecNonQuery("sptPurchaseOrderInsert")

      If d.ErrorCount = 0 Then
        If d.ReturnValue < 0 Then
          Select Case d.ReturnValue
            Case -3
              u.ErrorAdd("Media Estimate belongs to a different Company. ")
            Case -2
              u.ErrorAdd("The Project Status on the selected project does not allow Expenses to be added")
            Case -1
              u.ErrorAdd("This purchase order number has already been used")
            Case Else
          End Select
          ' A failed insert stays in add mode, so the next Save tries to insert again.
          mbAddMode = True
        Else
          mlPurchaseOrderKey = d.GetIdentity("@oIdentity")

          ' The number was left blank, so it is read back from the stored order for the log text.
          If msPurchaseOrderNumber = "" Then
            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderKey", mlPurchaseOrderKey)
            Dim oTable As DataTable = d.ExecuteDataTable("sptPurchaseOrderGet")

            If d.Populated Then
              msPurchaseOrderNumber = u.OverrideBlank(oTable.Rows(0)("PurchaseOrderNumber"), "")
            End If

          End If

          sWhat = "Insertion Order was inserted"
          If msPurchaseOrderNumber <> "" Then sWhat = "Insertion Order " & msPurchaseOrderNumber & " was inserted"
          f.LogEvent(s, "Insertion Order", mlPurchaseOrderKey, "Insert", 0, sWhat, msPurchaseOrderNumber)
          ' UpdateCF runs after mlPurchaseOrderKey holds the new key, so a new custom field set is
          ' written onto this order.
          UpdateCF()

          If u.ErrorCount = 0 Then
            Response.Redirect(u.BuildLink("io_detail.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey))
          Else
            GetData()
          End If
        End If
      End If
    End If

  End Sub

  ''' <summary>
  ''' Refuses when a linked task is complete and the user may not change completed tasks, which the
  ''' check reports as -1. Otherwise it deletes the order; on success it logs the deletion and adds
  ''' the close script.
  ''' </summary>
  Private Sub Delete()
    Dim iPercentCheck As Integer = f.ValidTaskPercentCompleteDeleteHeader("tPurchaseOrder", mlPurchaseOrderKey, s.UserKey)
    If iPercentCheck = -1 Then u.ErrorAdd("A task is 100% complete and you do not have the rights to change completed tasks.")
    ' Stops on any recorded error, not only the task check.
    If u.ErrorCount <> 0 Then Exit Sub
    d.RemoveParameters()
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, mlPurchaseOrderKey)
    d.ExecNonQuery("sptPurchaseOrderDelete")

    If d.ErrorCount = 0 Then
      If d.ReturnValue < 0 Then
        If d.ReturnValue = -1 Then u.ErrorAdd("This value could not be deleted")
        mbAddMode = False
      Else
        f.LogEvent(s, "Insertion Order", mlPurchaseOrderKey, "Deleted", 0, "Insertion Order " & msPurchaseOrderNumber & " was deleted", msPurchaseOrderNumber, msVendorID)
        AddCloseScript()
      End If
    End If
  End Sub

  ''' <summary>
  ''' Binds the order's lines to PageList with the current sort. Each of the six user date columns
  ''' is shown with its MediaPrint label when that label is non-empty and removed otherwise. The
  ''' detail table is hidden when no rows came back.
  ''' </summary>
  Private Sub GetList()
    d.RemoveParameters()
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, mlPurchaseOrderKey)
    PageList.DataSource = d.ExecuteDataView("sptPurchaseOrderDetailGetList")
    PageList.Sort = msSort
    PageList.s = s
    PageList.Theme = mlTheme
    If Len(s.LangS("MediaPrint1")) > 0 Then PageList.GetDataItem("UserDate1").HeaderText = s.LangS("MediaPrint1") Else PageList.RemoveItem("UserDate1")
    If Len(s.LangS("MediaPrint2")) > 0 Then PageList.GetDataItem("UserDate2").HeaderText = s.LangS("MediaPrint2") Else PageList.RemoveItem("UserDate2")
    If Len(s.LangS("MediaPrint3")) > 0 Then PageList.GetDataItem("UserDate3").HeaderText = s.LangS("MediaPrint3") Else PageList.RemoveItem("UserDate3")
    If Len(s.LangS("MediaPrint4")) > 0 Then PageList.GetDataItem("UserDate4").HeaderText = s.LangS("MediaPrint4") Else PageList.RemoveItem("UserDate4")
    If Len(s.LangS("MediaPrint5")) > 0 Then PageList.GetDataItem("UserDate5").HeaderText = s.LangS("MediaPrint5") Else PageList.RemoveItem("UserDate5")
    If Len(s.LangS("MediaPrint6")) > 0 Then PageList.GetDataItem("UserDate6").HeaderText = s.LangS("MediaPrint6") Else PageList.RemoveItem("UserDate6")

    PageList.DataBind()
    tblDetail.Visible = d.Populated
  End Sub

  ''' <summary>
  ''' Binds the spec sheets linked to this order under the entity name IO.
  ''' </summary>
  Private Sub GetSpecList()
    d.RemoveParameters()
    d.AddParameter("@EntityKey", mlPurchaseOrderKey)
    d.AddParameter("@Entity", "IO")
    SpecList.DataSource = d.ExecuteDataView("sptSpecSheetLinkGetList")

    SpecList.DataBind()
    SpecList.Dispose()
  End Sub

  ''' <summary>
  ''' Returns the users linked to the order; as a side effect it clears mbShowContact when any
  ''' exist.
  ''' </summary>
  Private Function GetContactList() As DataView
    d.RemoveParameters()
    d.AddParameter("@PurchaseOrderKey", mlPurchaseOrderKey)
    GetContactList = d.ExecuteDataView("sptPurchaseOrderUserGetList")
    If d.Populated Then
      mbShowContact = False
    End If
  End Function
  ''' <summary>
  ''' SendNotifications and UpdateContactList call it again after changing links, so the grid shows
  ''' the saved state.
  ''' </summary>
  Private Sub SetContactList()
    ContactList.DataSource = GetContactList()
    ContactList.DataBind()
    ContactList.Dispose()
  End Sub

  ''' <summary>
  ''' Emails every linked user who has an email address and no notification yet, attaching the
  ''' insertion order report built for that user, and marks them sent. Rows that are skipped get
  ''' NotificationSent set to its current value or 0, so every row carries a value when
  ''' UpdateContactList rewrites all links from this view.
  ''' </summary>
  Private Sub SendNotifications()
    Dim oContact As DataView = GetContactList()
    Dim sFilePath As String = String.Empty
    Dim m As GALTEVIO.Framework.SMTP

    For Each drContact In oContact
      If u.OverrideBlank(drContact("NotificationSent"), 0) = 0 And u.OverrideBlank(drContact("Email")).ToString.Length > 0 Then

        ' The report is run once per recipient with that user's key, and its file name is mapped
        ' under report_files.
        sFilePath = Server.MapPath("../report_files/" & GetReportFile(drContact("UserKey")))

        m = New GALTEVIO.Framework.SMTP(s)
        m.AddTo(drContact("Email"), u.OverrideBlank(drContact("Name"), drContact("Email")))
        m.Subject = "Insertion Order: " & msPurchaseOrderNumber
        m.From = u.OverrideBlank(s.Session("LoggedEmail"), s.SystemEmail("system@mailer.example"))
        m.Body = "You have been sent order " & msPurchaseOrderNumber
        m.AddAttachment(sFilePath)

        m.SendMail()
        ' Marks the row in the in-memory view only; UpdateContactList below is what stores it.
        drContact("NotificationSent") = 1

      Else
        drContact("NotificationSent") = u.OverrideBlank(drContact("NotificationSent"), 0)
      End If

    Next


    UpdateContactList(oContact)
  End Sub
  ''' <summary>
  ''' Returns True as soon as any bound contact has NotificationSent equal to 0. With no such row
  ''' the function ends without a Return and yields False, the default for Boolean.
  ''' </summary>
  Private Function AllowSendNotifications() As Boolean
    For Each oRow In ContactList.DataSource
      If oRow("NotificationSent") = 0 Then
        Return True
      End If

    Next
  End Function
  ''' <summary>
  ''' Replaces all user links for the order with the rows of recipients, keeping each row's
  ''' NotificationSent, then rebinds the grid. The delete runs first, so the stored links end up
  ''' matching the view exactly.
  ''' </summary>
  Private Sub UpdateContactList(recipients As System.Data.DataView)
    d.RemoveParameters()
    d.AddParameter("@PurchaseOrderKey", mlPurchaseOrderKey)
    d.ExecNonQuery("sptPurchaseOrderUserLinkDelete")

    For Each oContact In recipients
      d.RemoveParameters()
      d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, mlPurchaseOrderKey)
      d.AddParameter("@UserKey", SqlDbType.Int, oContact("UserKey"))
      d.AddParameter("@NotificationSent", SqlDbType.Bit, oContact("NotificationSent"))
      d.ExecNonQuery("sptPurchaseOrderUserInsert")
    Next
    SetContactList()
  End Sub

  ''' <summary>
  ''' Used after a save. It re-reads the current links, deletes them and reinserts each one, with
  ''' NotificationSent taken from the posted field named User plus the user key. Example: user 42 is
  ''' marked sent only when User42 posts a true value. The grid is rebound later in Page_Load.
  ''' </summary>
  Private Sub UpdateContactList()
    Dim oContact As DataView = GetContactList()

    d.RemoveParameters()
    d.AddParameter("@PurchaseOrderKey", mlPurchaseOrderKey)
    d.ExecNonQuery("sptPurchaseOrderUserLinkDelete")

    For Each drContact In oContact

      d.RemoveParameters()
      d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, mlPurchaseOrderKey)
      d.AddParameter("@UserKey", SqlDbType.Int, drContact("UserKey"))

      If u.DBBool(Request.Form.Item("User" & drContact("UserKey"))) Then
        d.AddParameter("@NotificationSent", SqlDbType.Bit, True)
      Else
        d.AddParameter("@NotificationSent", SqlDbType.Bit, False)
      End If

      d.ExecNonQuery("sptPurchaseOrderUserInsert")

    Next

  End Sub

  ''' <summary>
  ''' Runs the insertion order report for this order and returns the file name from its result. A
  ''' positive restrictUserKey adds RestrictUserKey to the parameters, and the call carries an
  ''' authentication token built for the current user and company.
  ''' </summary>
  Private Function GetReportFile(Optional ByVal restrictUserKey As Long = 0) As String

    Dim rpt As New GALTEVIO.Reports.StandardReports.MediaInsertionOrder
    Dim params As New Com.TheSilentGroup.Fluorine.ASObject
    Dim settings As New Com.TheSilentGroup.Fluorine.ASObject

    params.Item("PurchaseOrderKeys") = mlPurchaseOrderKey
    If restrictUserKey > 0 Then params.Item("RestrictUserKey") = restrictUserKey

    settings.Item("parameters") = params
    settings.Item("aspxCaller") = True
    settings.Item("authentication") = u.getEncryptedAuthToken(s.UserKey, s.CompanyKey, 5, "")

    Dim rpt_result As Com.TheSilentGroup.Fluorine.ASObject = rpt.run(settings)
    Return rpt_result.Item("fileName")

  End Function

  ''' <summary>
  ''' Refreshes defaults when the project changes: the billing basis comes from the project's client
  ''' IOBillAt. The project is then validated against the GL company, and its default class is
  ''' taken. The lookup uses the posted ProjectNumber, which ReadForm has also put in
  ''' msProjectNumber.
  ''' </summary>
  Private Sub GetProjectDefaults()
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", SqlDbType.Int, 16, s.CompanyKey)
    d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey)
    d.AddParameter("@ProjectNumber", SqlDbType.VarChar, 50, u.OverrideBlank(Request.Form("ProjectNumber")))
    row = d.ExecuteDataRow("sptProjectGetByNumber")

    'Client billing rules
    If d.Populated Then
      If u.OverrideNull(row("ClientKey"), 0) > 0 Then
        row = f.GetCompanyRow(row("ClientKey"))
        If Not (row Is Nothing) Then
          miBillAt = u.OverrideNull(row("IOBillAt"), 0)
        End If
      End If
    End If

    If msProjectNumber.Length > 0 Then
      mlProjectKey = f.ValidProjectGLCompany(s.CompanyKey, msProjectNumber, s.UserKey, GALTEVIO.Framework.ProjectActiveStatus.Anyone, mlGLCompanyKey)
      ' 0 means the project was not found and -1 that it belongs to a different GL company.
      If mlProjectKey = 0 Then
        u.ErrorAdd("The Project Number is not valid")
      ElseIf mlProjectKey = -1 Then
        u.ErrorAdd("The Project is invalid for the selected Company.")
      Else
        row = f.GetProjectRow(mlProjectKey)
        msClassID = f.DefaultClassID(s.CompanyKey, mlProjectKey)
      End If
    End If
  End Sub

  ''' <summary>
  ''' When the estimate changes, copies its project, task, display mode, billing basis, class and GL
  ''' company. An invalid ID stops with an error. With a blank ID the key keeps its current value (0
  ''' on postback, since ReadForm does not read it), and when no estimate row is found those fields
  ''' are cleared.
  ''' </summary>
  Private Sub GetEstimateDefaults()
    If msMediaEstimateID.Length > 0 Then
      mlMediaEstimateKey = f.ValidMediaEstimate(s.CompanyKey, msMediaEstimateID)
      If mlMediaEstimateKey = 0 Then
        u.ErrorAdd("The media estimate entered is invalid")
        Exit Sub
      End If
    End If

    'Estimate Billing rules are used
    d.RemoveParameters()
    d.AddParameter("@MediaEstimateKey", mlMediaEstimateKey)
    row = d.ExecuteDataRow("sptMediaEstimateGet")
    If d.Populated Then
      msProjectNumber = u.OverrideNull(row("ProjectNumber"), "")
      msTaskID = u.OverrideNull(row("TaskID"), "")
      miOrderDisplayMode = u.OverrideNull(row("IOOrderDisplayMode"), 1) '1=net, 2=gross
      miBillAt = u.OverrideNull(row("IOBillAt"), 0)
      msClassID = u.OverrideNull(row("ClassID"))

      ' The GL company is locked to the estimate's only when orders link to the client by
      ' estimate.
      If miIOClientLink = 2 Then
        mbLockCompany = True
      End If
      mlGLCompanyKey = u.OverrideNull(row("GLCompanyKey"), 0)
      msGLCompanyName = u.OverrideNull(row("GLCompanyName"), "")
    Else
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
  ''' A new type replaces the header and footer texts with the type's standard ones; if no type row
  ''' is found they stay as they were.
  ''' </summary>
  Private Sub GetTypeDefaults()
    d.RemoveParameters()
    d.AddParameter("@PurchaseOrderTypeKey", mlPurchaseOrderTypeKey)
    row = d.ExecuteDataRow("sptPurchaseOrderTypeGet")
    If d.Populated Then mlHeaderTextKey = u.OverrideNull(row("StandardHeaderTextKey"), 0)
    If d.Populated Then mlFooterTextKey = u.OverrideNull(row("StandardFooterTextKey"), 0)
  End Sub

  ''' <summary>
  ''' Builds a two-row warning table with the theme's error icon; the warning text is placed into
  ''' the cell as given.
  ''' </summary>
  Protected Function RenderWarning(ByVal sWarningString As String) As String
    Dim rVal As String = String.Empty
    rVal += "<table border=0 cellpadding=0 cellspacing=0 width=""100%"" >"
    rVal += "<tr>"
    rVal += "<td rowspan=2 class=""ErrorBox"" valign=top><image class=""clearpng"" src=""../images/" & mlTheme & "/error.png""></td>"
    rVal += "<td class=""ErrorHeader"" width=""100%"">Warning</td>"
    rVal += "</tr><tr>"
    rVal += "<td class=""ErrorBox"" width=""100%"">" & sWarningString & "</td>"
    rVal += "</tr></table>"
    Return rVal
  End Function
  ''' <summary>
  ''' Resolves the copy project, restricted to the selected GL company when required, and validates
  ''' the copy task against it once the project is found. -1 means the project belongs to a
  ''' different GL company.
  ''' </summary>
  Protected Sub CheckCopyProject()
    If msCopyProjectNumber.Length > 0 Then

      If s.RestrictToGLCompany Then
        mlCopyProjectKey = f.ValidProjectGLCompany(s.CompanyKey, msCopyProjectNumber, s.UserKey, GALTEVIO.Framework.ProjectActiveStatus.IfOrder, mlGLCompanyKey)
      Else
        mlCopyProjectKey = f.ValidProject(s.CompanyKey, msCopyProjectNumber, s.UserKey, GALTEVIO.Framework.ProjectActiveStatus.IfOrder)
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
  ''' Resolves the copy estimate. When orders link by estimate it also takes the copy project, task
  ''' and class from that estimate, so they follow it. The project and task IDs are blanked first,
  ''' so they stay empty when no estimate row is found.
  ''' </summary>
  Protected Sub CheckCopyChangeEstimate()
    If msCopyMediaEstimateID.Length > 0 Then
      mlCopyMediaEstimateKey = f.ValidMediaEstimate(s.CompanyKey, msCopyMediaEstimateID)
      If mlCopyMediaEstimateKey = 0 Then
        u.ErrorAdd("Copy Order:  The media estimate entered is invalid")
      Else
        If miIOClientLink = 2 Then
          d.RemoveParameters()
          d.AddParameter("@MediaEstimateKey", mlCopyMediaEstimateKey)
          row = d.ExecuteDataRow("sptMediaEstimateGet")
          msCopyProjectNumber = ""
          msCopyTaskID = ""
          If d.Populated Then
            msCopyProjectNumber = u.OverrideNull(row("ProjectNumber"), "")
            mlCopyProjectKey = f.ValidProject(s.CompanyKey, msCopyProjectNumber, s.UserKey, GALTEVIO.Framework.ProjectActiveStatus.Anyone)
            msCopyTaskID = u.OverrideNull(row("TaskID"), "")
            mlCopyTaskKey = f.ValidTask(mlCopyProjectKey, msCopyTaskID)
            msCopyClassID = u.OverrideNull(row("ClassID"))
            mlCopyClassKey = f.ValidClassID(s.CompanyKey, msCopyClassID)
          End If
        End If
      End If
    End If
  End Sub
  ''' <summary>
  ''' An invalid task ID is blanked so it is not posted back with the error.
  ''' </summary>
  Protected Sub CheckCopyTask()
    If msCopyTaskID.Length > 0 Then
      mlCopyTaskKey = f.ValidTask(mlCopyProjectKey, msCopyTaskID)
      If mlCopyTaskKey = 0 Then
        msCopyTaskID = String.Empty
        u.ErrorAdd("Copy Order:  The Task ID is invalid for this project")
      End If
    End If
  End Sub

  ''' <summary>
  ''' Checks again the right, approved status and link target that govern the Prebill action, so the
  ''' command does nothing without them. A positive return value is passed to the InvoiceOpen
  ''' script; negative values map to the reasons below.
  ''' </summary>
  Private Sub Prebill()
    If s.Right("billingeditinvoice") And miStatus = 4 And _
       ((miIOClientLink = 1 And msProjectNumber.Length > 0) Or _
       (miIOClientLink = 2 And msMediaEstimateID.Length > 0)) Then

      d.RemoveParameters()
      d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, mlPurchaseOrderKey)
      d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey)
      d.ExecNonQuery("sptPurchaseOrderPrebill")
      If d.ReturnValue < 0 Then
        Select Case d.ReturnValue
          Case -8
            u.ErrorAdd("There is no " & s.LangS("Client") & " assigned to the selected estimate on the header of the order")
          Case -7
            u.ErrorAdd("There is no estimate specified on the header of the order")
          Case -4
            u.ErrorAdd("Some of the projects to be billed have been closed")
          Case -3
            u.ErrorAdd("There is no " & s.LangS("Client") & " assigned to the selected project on the header of the order")
          Case -2
            u.ErrorAdd("There is no project number specified on the header of the order")
          Case -1
            u.ErrorAdd("All line items have either been billed or have vendor invoices applied")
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
  ''' Re-reads the stored order and approves only when its current TotalCost is within the user's
  ''' limit; the posted NetAmount is not used. A missing order or one from another company is
  ''' ignored. It sets status 4 with this user as approver, logs it, and emails the creator when
  ''' that is someone else with an email address. Example: limit 10000 and stored net 10000
  ''' approves.
  ''' </summary>
  Private Sub Approve()
    d.RemoveParameters()
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, mlPurchaseOrderKey)
    Dim drOrder As DataRow = d.ExecuteDataRow("sptPurchaseOrderGet")
    If Not d.Populated Then Exit Sub
    If drOrder("CompanyKey") <> s.CompanyKey Then Exit Sub
    mcNetAmount = u.OverrideNull(drOrder("TotalCost"), 0.0, 2)

    If mcNetAmount <= s.IOLimit Then
      d.RemoveParameters()
      d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey))
      d.AddParameter("@Status", SqlDbType.SmallInt, 16, 4)
      d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, s.UserKey)
      d.AddParameter("@ApprovalComments", SqlDbType.VarChar, 300, System.DBNull.Value)
      d.ExecNonQuery("sptPurchaseOrderUpdateStatus")
      miStatus = 4

      d.RemoveParameters()
      d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, mlPurchaseOrderKey)
      ' Read again after the status change to get CreatedByKey for the alert.
      Dim drIO As DataRow = d.ExecuteDataRow("sptPurchaseOrderGet")

      f.LogEvent(s, "Insertion Order", mlPurchaseOrderKey, "Approved", 0, "Insertion Order " & msPurchaseOrderNumber & " was approved", msPurchaseOrderNumber)

      'Create Alert
      If u.OverrideNull(drIO("CreatedByKey"), 0) > 0 And u.OverrideNull(drIO("CreatedByKey"), 0) <> s.UserKey Then
        Dim drUser As DataRow = f.GetUserRow(drIO("CreatedByKey"))
        If Not IsNothing(drUser) Then
          If u.OverrideNull(drUser("Email")).Length > 0 Then
            Dim oSMTP As New GALTEVIO.Framework.SMTP(s)
            ' Mail goes out only when the body page builds; Action=2 is the same value Reject
            ' uses.
            If oSMTP.GetBodyFromPage(s.CompanyKey, "media", u.BuildLink("email_io.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=2&PurchaseOrderKey=" & mlPurchaseOrderKey)) Then
              oSMTP.AddTo(drUser("Email"), "")
              oSMTP.Subject = "Your Insertion Order has been approved"
              oSMTP.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mailer.example"))
              oSMTP.SendMail()
            End If
          End If
        End If
      End If


    End If

  End Sub
  ''' <summary>
  ''' Sets status 3 with this user recorded, without checking the limit. The Reject action is shown
  ''' only to the named approver of an order sent for approval. The creator is notified the same way
  ''' Approve does it.
  ''' </summary>
  Private Sub Reject()
    d.RemoveParameters()
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey))
    d.AddParameter("@Status", SqlDbType.SmallInt, 16, 3)
    d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, s.UserKey)
    d.AddParameter("@ApprovalComments", SqlDbType.VarChar, 300, System.DBNull.Value)
    d.ExecNonQuery("sptPurchaseOrderUpdateStatus")

    miStatus = 3

    d.RemoveParameters()
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, mlPurchaseOrderKey)
    Dim drIO As DataRow = d.ExecuteDataRow("sptPurchaseOrderGet")

    f.LogEvent(s, "Insertion Order", mlPurchaseOrderKey, "Rejected", 0, "Insertion Order " & msPurchaseOrderNumber & " was rejected", msPurchaseOrderNumber)

    'Create Alert
    If u.OverrideNull(drIO("CreatedByKey"), 0) > 0 And u.OverrideNull(drIO("CreatedByKey"), 0) <> s.UserKey Then
      Dim drUser As DataRow = f.GetUserRow(drIO("CreatedByKey"))
      If Not IsNothing(drUser) Then
        If u.OverrideNull(drUser("Email")).Length > 0 Then
          Dim oSMTP As New GALTEVIO.Framework.SMTP(s)
          If oSMTP.GetBodyFromPage(s.CompanyKey, "media", u.BuildLink("email_io.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=2&PurchaseOrderKey=" & mlPurchaseOrderKey)) Then
            oSMTP.AddTo(drUser("Email"), "")
            oSMTP.Subject = "Your Insertion Order has been rejected"
            oSMTP.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mailer.example"))
            oSMTP.SendMail()
          End If
        End If
      End If
    End If

  End Sub
  ''' <summary>
  ''' Always false.
  ''' </summary>
  Protected Function ProjectLocked() As Boolean
    Return False
  End Function
  ''' <summary>
  ''' The GL company is locked only when the order has voucher detail.
  ''' </summary>
  Protected Function CompanyLocked() As Boolean
    Dim bLocked As Boolean = False
    If miVoucherDetail = 1 Then bLocked = True
    Return bLocked
  End Function
  ''' <summary>
  ''' Locked once the order has any lines.
  ''' </summary>
  Protected Function EstimateLocked() As Boolean
    Dim bLocked As Boolean = False
    If mlLineCount > 0 Then bLocked = True
    Return bLocked
  End Function

  ''' <summary>
  ''' Sets status 2 with no approver and emails the approvers returned for this amount and GL
  ''' company. When an approver was chosen the list is filtered to that user; with 0, every listed
  ''' approver is added to one message. Nothing is sent when the body page fails to build.
  ''' </summary>
  Private Sub SubmitForApproval()
    d.RemoveParameters()
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey))
    d.AddParameter("@Status", SqlDbType.SmallInt, 16, 2)
    d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, System.DBNull.Value)
    d.AddParameter("@ApprovalComments", SqlDbType.VarChar, 300, System.DBNull.Value)
    d.ExecNonQuery("sptPurchaseOrderUpdateStatus")
    miStatus = 2
    Dim m As New GALTEVIO.Framework.SMTP(s)

    ' Send notifications to approvers
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
    d.AddParameter("@OrderAmount", SqlDbType.Money, mcNetAmount)
    d.AddParameter("@Type", 1)
    d.AddParameter("@GLCompanyKey", mlGLCompanyKey)

    Dim drResults As DataView = d.ExecuteDataView("sptPurchaseOrderGetApproverList")
    If mlApprovedByKey > 0 Then drResults.RowFilter = "UserKey = " & mlApprovedByKey
    If m.GetBodyFromPage(s.CompanyKey, "media", u.BuildLink("email_io.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=1&PurchaseOrderKey=" & mlPurchaseOrderKey)) Then
      For Each dr As DataRowView In drResults
        m.AddTo(u.OverrideNull(dr("Email")), u.OverrideNull(dr("UserName")))
      Next
      m.Subject = "An Insertion Order has been sent to you for review"
      m.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mailer.example"))
      m.SendMail()
    End If
  End Sub
  ''' <summary>
  ''' Runs only when nothing is applied or billed. On success it returns the order to status 1 and
  ''' adds one to the revision in memory, which the Revision field carries on the next postback.
  ''' </summary>
  Private Sub Unapprove()
    If mcAppliedNet = 0 And mcAmountBilled = 0 Then
      d.RemoveParameters()
      d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey))
      d.AddParameter("@Status", SqlDbType.SmallInt, 16, 1)
      d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, System.DBNull.Value)
      d.AddParameter("@ApprovalComments", SqlDbType.VarChar, 300, System.DBNull.Value)
      d.ExecNonQuery("sptPurchaseOrderUpdateStatus")
      If d.ReturnValue < 0 Then
        Select Case d.ReturnValue
          Case -2
            u.ErrorAdd("The PO could not be unapproved because it has vendor invoices applied to it")
          Case -1
            ' Negative codes other than these add no message and do not log.
            u.ErrorAdd("The PO could not be unapproved because it has already been prebilled")
        End Select
      Else
        f.LogEvent(s, "Insertion Order", mlPurchaseOrderKey, "Unapproved", 0, "Insertion Order " & msPurchaseOrderNumber & " was unapproved", msPurchaseOrderNumber, msVendorID)
        miStatus = 1
        mlRevision += 1
      End If
    End If

  End Sub

  Private Sub Close()

    d.RemoveParameters()
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey))
    d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey)
    d.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
    d.ExecNonQuery("sptPurchaseOrderClose")

    miClosed = 1
    f.LogEvent(s, "Insertion Order", mlPurchaseOrderKey, "Closed", 0, "Insertion Order " & msPurchaseOrderNumber & " was closed", msPurchaseOrderNumber)

    Dim vk As Long = u.OverrideNull(d.GetParameterValue("@VoucherKey"), 0)
    If vk > 0 And s.Right("purch_editvoucher") Then
      AddScript("voucher_open", "VoucherOpen(" & vk & ");")
    End If

  End Sub

  ''' <summary>
  ''' Prints this order with the chosen print option through the same report class GetReportFile
  ''' uses.
  ''' </summary>
  Private Sub Print()
    AddParam("PurchaseOrderKeys", mlPurchaseOrderKey)
    AddParam("PrintOption", miPrintOption)
    RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.MediaInsertionOrder)
  End Sub

  ''' <summary>
  ''' Sends Closed 0 with the current user to reopen the order.
  ''' </summary>
  Private Sub Reopen()
    d.RemoveParameters()
    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, mlPurchaseOrderKey)
    d.AddParameter("@Closed", 0)
    d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey)
    d.ExecNonQuery("sptPurchaseOrderChangeClose")

    miClosed = 0
    f.LogEvent(s, "Insertion Order", mlPurchaseOrderKey, "Reopened", 0, "Insertion Order " & msPurchaseOrderNumber & " was reopened", msPurchaseOrderNumber)

  End Sub

  ''' <summary>
  ''' Stamps the current user as last updater, matching on both the company and the order key.
  ''' </summary>
  Private Sub SetLastUpdateBy()
    d.RemoveParameters()
    d.ExecNonQuery(CommandType.Text, "Update tPurchaseOrder Set LastUpdateBy = " & s.UserKey & " Where CompanyKey = " & s.CompanyKey & " And PurchaseOrderKey = " & mlPurchaseOrderKey)
  End Sub

  ''' <summary>
  ''' Options 0 gross, 1 net, 2 commission only, with the one matching miBillAt marked selected.
  ''' </summary>
  Protected Function BillAtDD() As String
    Return u.DDSetSelected("<option value='0'>Gross</option>" & _
            "<option value='1'>Net</option>" & _
            "<option value='2'>Commission Only</option>", miBillAt)
  End Function

  ''' <summary>
  ''' Option values match miOrderDisplayMode: 2 gross only, 1 net only, 3 gross and net.
  ''' </summary>
  Protected Function OrderDisplayModeDD() As String
    Dim rVal As String = "<option value='2'>Gross Only</option>" & _
                        "<option value='1'>Net Only</option>" & _
                        "<option value='3'>Gross and Net</option>"
    Return u.DDSetSelected(rVal, miOrderDisplayMode)
  End Function
  ''' <summary>
  ''' The current type key is passed to the list procedure along with the company, and the matching
  ''' option is then selected.
  ''' </summary>
  Protected Function PurchaseOrderTypeDD() As String
    Dim sSQL As String
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
    d.AddParameter("@PurchaseOrderTypeKey", mlPurchaseOrderTypeKey)
    sSQL = u.DDBuildDropDown(d.ExecuteDataView("sptPurchaseOrderTypeGetList"), "PurchaseOrderTypeName", "PurchaseOrderTypeKey")
    Return u.DDSetSelected(sSQL, mlPurchaseOrderTypeKey)

  End Function
  ''' <summary>
  ''' Lists standard texts of type PO Header for the company, with the current header text selected.
  ''' </summary>
  Protected Function HeaderTextDD() As String
    Dim sSQL As String
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
    d.AddParameter("@Type", SqlDbType.VarChar, 50, "PO Header")
    d.AddParameter("@StandardTextKey", mlHeaderTextKey)

    sSQL = u.DDBuildDropDown(d.ExecuteDataView("sptStandardTextGetDD"), "TextName", "StandardTextKey")
    Return u.DDSetSelected(sSQL, mlHeaderTextKey)

  End Function
  ''' <summary>
  ''' Same as HeaderTextDD, for texts of type PO Footer.
  ''' </summary>
  Protected Function FooterTextDD() As String

    Dim sSQL As String
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
    d.AddParameter("@Type", SqlDbType.VarChar, 50, "PO Footer")
    d.AddParameter("@StandardTextKey", mlFooterTextKey)

    sSQL = u.DDBuildDropDown(d.ExecuteDataView("sptStandardTextGetDD"), "TextName", "StandardTextKey")
    Return u.DDSetSelected(sSQL, mlFooterTextKey)
  End Function

  ''' <summary>
  ''' Any status other than 1 to 4 returns Nothing, the default for a String function.
  ''' </summary>
  Function StatusName() As String

    Select Case miStatus
      Case 1 : Return "Not Sent For Approval"
      Case 2 : Return "Sent for Approval"
      Case 3 : Return "Rejected"
      Case 4 : Return "Approved"
    End Select

  End Function

  ''' <summary>
  ''' Lists approvers for this amount and GL company under a first option reading Anyone approved
  ''' for this limit, with the current approver selected.
  ''' </summary>
  Function ApproverDD() As String
    Dim sSQL As String

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
    d.AddParameter("@OrderAmount", SqlDbType.Money, mcNetAmount)
    d.AddParameter("@Type", 1)
    d.AddParameter("@UserKey", mlApprovedByKey)
    d.AddParameter("@GLCompanyKey", mlGLCompanyKey)

    sSQL = u.DDBuildDropDown(d.ExecuteDataView("sptPurchaseOrderGetApproverList"), "UserName", "UserKey", "Anyone approved for this limit")
    Return u.DDSetSelected(sSQL, mlApprovedByKey)
  End Function

  Protected Function FormatLineNumber(ByVal row As DataRowView) As String
    Dim number As Integer = u.OverrideNull(row("LineNumber"), 0)
    Dim adjustmentNumber As Integer = u.OverrideNull(row("AdjustmentNumber"), 0)

    If adjustmentNumber > 0 Then
      Return number.ToString & "." & adjustmentNumber.ToString
    End If

    Return number.ToString
  End Function

  ''' <summary>
  ''' The first, empty option stands for the company's default address; the saved address key
  ''' selects among the rest.
  ''' </summary>
  Protected Function AddressDD() As String
    Dim rVal As String = String.Empty
    rVal = "<option value=''>Use Company's Default Address</option>"
    rVal += f.GetAddressDD(mlCompanyAddressKey, s.CompanyKey)

    Return rVal
  End Function

  Protected Function GLCompanyDD() As String
    Return f.GetGLCompanyDD(s, 1, , mlGLCompanyKey)
  End Function

  ''' <summary>
  ''' 1 prints all lines, 2 only open lines; read back by Print.
  ''' </summary>
  Protected Function PrintOptionDD() As String
    Dim rVal As String = "<option value='1'>All Lines</option>" & _
      "<option value='2'>Open Lines Only</option>"

    Return u.DDSetSelected(rVal, miPrintOption)
  End Function

  ''' <summary>
  ''' Chooses the custom field set. An order with a stored CustomFieldKey uses it as its object
  ''' field set; otherwise the type's HeaderFieldSetKey supplies the definitions. With neither set,
  ''' GetData runs with no key.
  ''' </summary>
  Private Sub LoadCF()
    moCF.Session = s
    If mlCustomFieldKey = 0 Then
      If mlPurchaseOrderTypeKey > 0 Then
        d.RemoveParameters()
        d.AddParameter("@PurchaseOrderTypeKey", SqlDbType.Int, mlPurchaseOrderTypeKey)
        Dim drType As DataRow = d.ExecuteDataRow("sptPurchaseOrderTypeGet")
        If Not IsNothing(drType) Then
          moCF.FieldSetKey = u.OverrideNull(drType("HeaderFieldSetKey"), 0)
        End If
      End If
    Else
      moCF.ObjectFieldSetKey = mlCustomFieldKey
    End If
    moCF.GetData()
  End Sub

  ''' <summary>
  ''' Saves posted custom field values. When the order had no key before, the new set's key is
  ''' written onto the order together with LastUpdateBy, which needs mlPurchaseOrderKey to hold the
  ''' order's key already. Failures are added to the page errors.
  ''' </summary>
  Private Sub UpdateCF()
    Dim mbNewCF As Boolean
    If mlCustomFieldKey = 0 Then
      mbNewCF = True
    End If
    If moCF.UpdateFromForm(False, True) Then
      mlCustomFieldKey = moCF.ObjectFieldSetKey
      If mbNewCF Then
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, "Update tPurchaseOrder Set CustomFieldKey = " & mlCustomFieldKey & ", LastUpdateBy = " & s.UserKey & " Where PurchaseOrderKey = " & mlPurchaseOrderKey)
      End If
    Else
      AppendError(moCF.ErrorString)
    End If

  End Sub

End Class
End Namespace
