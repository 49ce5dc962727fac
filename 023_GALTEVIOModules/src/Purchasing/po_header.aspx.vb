' Edits one purchase order header and runs its approval workflow. On the first request the page
' either resets every field to new-order defaults or loads the stored order through GetData. On a
' postback, ReadForm rebuilds all state from the posted form. LoadCF then attaches custom fields,
' and msCommandButton selects one action such as Save, Approve, Copy or Close. After the action,
' the detail, spec and contact lists are bound and the tabs and actions are chosen from the
' status, amounts and rights. Finally, the key state is written back out through AddField, so that
' the next postback's ReadForm can restore it.
Imports GALTEVIO.Framework

Namespace Purchasing
	''' <summary>
	''' Fields are not kept between requests. Each request refills them from the query string and
	''' the database on the first load, or from the posted form on a postback.
	''' </summary>
	Public Class po_header
		Inherits Framework.ReportPage

#Region " Web Form Designer Generated Code "

		'This call is required by the Web Form Designer.
		<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
			' OPT-2.0-03, OPT-2.0-05: Add/edit Purchase Order page
		End Sub

		Private Sub Page_Init(sender As Object, e As EventArgs) Handles MyBase.Init
			'CODEGEN: This method call is required by the Web Form Designer
			'Do not modify it using the code editor.
			InitializeComponent()
		End Sub

#End Region

#Region " Page Members "

		''' <summary>
		''' Set only by CopyOrder, from the identity output of the copy, and used just to redirect
		''' to the new order.
		''' </summary>
		Protected mlNewPurchaseOrderKey As Int64
		Protected mlPurchaseOrderKey As Int64
		Protected mlCompanyKey As Int64
		Protected miPOKind As Int32 = 0
		Protected mlPurchaseOrderTypeKey As Int64
		Protected msPurchaseOrderNumber As String = String.Empty
		Protected mlProjectKey As Int64
		Protected mlCopyProjectKey As Int64
		Protected mlTaskKey As Int64
		Protected mlCopyTaskKey As Int64
		Protected mlItemKey As Int64
		Protected mlVendorKey As Int64
		Protected msContact As String = String.Empty
		''' <summary>
		''' Dates are held as strings, and an empty string means no date. ReadForm normalises the
		''' posted dates through ToSystemDate, while GetData takes the stored values as they come.
		''' </summary>
		Protected mdteDateCreated As String = String.Empty
		Protected mdtePODate As String = String.Empty
		Protected mdteDueDate As String = String.Empty
		Protected msOrderedBy As String = String.Empty
		Protected mlRevision As Int64
		Protected mdteApprovedDate As String = String.Empty
		Protected mlApprovedByKey As Int64
		Protected msApprovalComments As String = String.Empty
		''' <summary>
		''' Workflow status as named by StatusName: 1 not sent, 2 sent for approval, 3 rejected, 4
		''' approved. Any value below 4 is treated as not yet approved throughout Page_Load.
		''' </summary>
		Protected miStatus As Int32
		''' <summary>
		''' 0 while the order is open and 1 once Close has run; Reopen sets it back to 0.
		''' </summary>
		Protected miClosed As Int32
		Protected miPrinted As Int32
		''' <summary>
		''' 1 prints all lines and 2 prints open lines only, matching the options in PrintOptionDD.
		''' </summary>
		Protected miPrintOption As Int32
		Protected miDownloaded As Int32
		Protected mdteDateAdded As String = String.Empty
		Protected mdteDateUpdated As String = String.Empty
		Protected mlLastUpdateBy As Int64
		''' <summary>
		''' 0 until a custom field set has been saved for this order. UpdateCF then stores the new
		''' key on the order row.
		''' </summary>
		Protected mlCustomFieldKey As Int64
		''' <summary>
		''' ClearForm seeds the header and footer text keys from the company preferences, and
		''' SetStandardTextDD replaces them with the type's standard text when the type changes.
		''' </summary>
		Protected mlHeaderTextKey As Int64
		Protected mlFooterTextKey As Int64
		Protected mlClassKey As Int64
		''' <summary>
		''' The copy project, task and class keys are targets for CopyOrder and are sent as 0 when
		''' nothing was chosen. The project and task keys round-trip through hidden fields.
		''' </summary>
		Protected mlCopyClassKey As Int64

		' Display Only variables 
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
		''' Net amount, loaded from TotalCost. It is compared with s.POLimit to decide whether
		''' Approve or Submit for Approval is offered.
		''' </summary>
		Protected mcNetAmount As Double
		Protected mcGrossAmount As Double
		Protected mcPurchaseOrderTotal As Double
		''' <summary>
		''' Applied and billed amounts. Any nonzero value blocks Unapprove and Prebill and turns on
		''' the partial update lock.
		''' </summary>
		Protected mcAppliedNet As Double
		Protected mcAmountBilled As Double
		Protected mcAccruedBalance As Double
		''' <summary>
		''' 1 only when the AccruedBalance column came back non-null, so that a real zero balance
		''' can be told apart from no balance.
		''' </summary>
		Protected miShowAccruedBalance As Int16
		Protected moCF As Framework.Controls.CustomFields = New Framework.Controls.CustomFields()
		Protected SpecList As Framework.Controls.DataGrid
		Protected ContactList As Framework.Controls.DataGrid
		Protected msCustomFields As String = String.Empty
		Protected PageList As Framework.Controls.DataGrid
		Protected tblDetail As System.Web.UI.HtmlControls.HtmlTable
		Protected miBilled As Int16
		Protected miBillingDetail As Int16
		Protected miBillingID As Int64
		''' <summary>
		''' Filled only by GetData, because ReadForm does not read it. On a postback it stays 0
		''' unless GetData runs, which makes CompanyLocked return False.
		''' </summary>
		Protected miVoucherDetail As Int16
		Protected WarningBox As System.Web.UI.HtmlControls.HtmlGenericControl
		''' <summary>
		''' Taken from the query string only on the first load of an existing order. When it is 1,
		''' GetList runs the over-budget check on the lines.
		''' </summary>
		Protected miCheckOverBudget As Int16 = 0
		''' <summary>
		''' Starts True and is cleared by GetContactList whenever the contact list returns rows.
		''' </summary>
		Protected mbShowContact As Boolean = True
		Protected mlSalesTaxKey As Int64
		Protected mlSalesTax2Key As Int64
		Protected mcSalesTax1Amount As Double
		Protected mcSalesTax2Amount As Double
		Protected msSalesTax1Name As String
		Protected msSalesTax2Name As String
		Protected mlGLCompanyKey As Int64
		Protected msGLCompanyName As String = String.Empty
		Protected mbLockCompany As Boolean
		Protected mlLineCount As Int64
		''' <summary>
		''' True when an approved order may only be partly edited. ValidateForm then accepts any
		''' active project instead of requiring one open to expenses.
		''' </summary>
		Protected mbSelectUpdateLock As Boolean
		''' <summary>
		''' 0 means the company's default address; that is the empty first option in AddressDD.
		''' </summary>
		Protected mlCompanyAddressKey As Int64
		Protected msCompanyAddrressName As String
		Protected msDescription As String

#End Region

#Region " Page Events "

		Private Sub Page_Load(sender As Object, e As EventArgs) Handles MyBase.Load

			UsingCalendar = True
			DualModeQS = True
			Me.InitPage("purch_editpo", "")

			moCF.Session = s
			msListingPage = "po.aspx"

			' The session company is used for the vendor and project checks and in ChangeVendor.
			mlCompanyKey = s.CompanyKey

			' A blank or missing key becomes 0, and 0 means a new order is being entered.
			mlPurchaseOrderKey = u.OverrideBlank(QS("PurchaseOrderKey", False), 0, "")

			miTaskLookupRestrict = 2

			' The first request loads or defaults the data; a postback rebuilds it from the form
			' and runs one command.
			If Not IsPostBack Then
				If mlPurchaseOrderKey = 0 Then
					ClearForm()
					' ClearForm has just taken the type from the DefaultPOType preference. The
					' custom field set of that type is loaded only when such a default exists.
					If mlPurchaseOrderTypeKey > 0 Then
						LoadCF()
					End If
					mbAddMode = True
				Else
					' The over-budget warning is requested only through the query string on the
					' first load of an existing order.
					miCheckOverBudget = u.OverrideBlank(QS("CheckOverBudget", False), 0, "")
					mbAddMode = False
					GetData()
					LoadCF()
				End If
				SetFocus("PurchaseOrderNumber")
			Else
				' ReadForm must come first because every field is rebuilt from the post. LoadCF
				' follows so that it sees the posted type and custom field key before any action
				' saves them.
				ReadForm()
				LoadCF()
				Select Case msCommandButton
					Case "Save"
						' The posted AddMode decides between insert and update. Custom fields are
						' saved only when the header save added no errors; on success Insert has
						' already redirected after saving them itself.
						If mbAddMode Then
							Insert()
						Else
							Update()
						End If
						If u.ErrorCount = 0 Then
							UpdateCF()
						End If
					Case "New"
						ClearForm()
						mbAddMode = True
					' Only the header and footer text keys change, to the new type's standard
					' text; nothing is saved until Save.
					Case "ChangeType"
						SetFocus("PurchaseOrderTypeKey")
						SetStandardTextDD()
					Case "Cancel"
						Cancel()
					Case "Delete"
						Delete()
					Case "Approve"
						' The posted edits are saved first, and approval runs only if that update
						' recorded no errors.
						Update()
						If u.ErrorCount = 0 Then
							Approve()
						End If
					Case "Reject"
						Reject()
					Case "SubmitForApproval"
						' The order and its custom fields are saved first. The status moves to
						' sent for approval only if both steps recorded no errors.
						Update()
						If u.ErrorCount = 0 Then
							UpdateCF()
						End If
						If u.ErrorCount = 0 Then
							SubmitForApproval()
						End If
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
					' Refreshing the spec or contact list only stamps the current user as the last
					' updater; the lists themselves are rebound further down.
					Case "RefreshSpecs", "RefreshContacts"
						Call SetLastUpdateBy()
					Case "ChangeVendor"
						Call ChangeVendor()
					Case "Copy"
						Call CopyOrder()
					Case "ProjectSelected"
						' The project is checked against active projects only. When it is valid,
						' its default class ID replaces the class on the form.
						If msProjectNumber.Length > 0 Then
							mlProjectKey = f.ValidProject(s.CompanyKey, msProjectNumber, s.UserKey, ProjectActiveStatus.ActiveProjects, -1, 1, 0)
							If mlProjectKey = 0 Then
								u.ErrorAdd("The Project Number is not valid")
							Else
								row = f.GetProjectRow(mlProjectKey)
								msClassID = f.DefaultClassID(s.CompanyKey, mlProjectKey)
							End If
						End If
					Case "ChangeGLCompany"
						Call ChangeGLCompany()
					Case "CopyProjectSelected"
						Call CheckCopyProject()
					Case "CopyTaskSelected"
						Call CheckCopyTask()
				End Select
			End If

			' Custom fields are rendered after any action so that the form shows what was just
			' saved or reloaded.
			msCustomFields = moCF.RenderForInput(False)

			' The lists are rebound on every request using the current key, which is still 0 for
			' an unsaved order.
			GetList()
			GetSpecList()
			GetContactList()
			'Tabs & Crumbs
			With ctlFormTabs
				.Theme = mlTheme
				.CCSection = Framework.Controls.CCSection.Purchasing
				.AddCrumb("Edit PO", "")
				.AddSelectedTab("PO Info", 80)
				' The other tabs and every action need a saved order, so add mode shows only the
				' PO Info tab.
				If Not mbAddMode Then
					.AddTab("Address / Instructions", u.BuildLink("po_headeraddr.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey, False), 80, False)
					.AddTab("Line Items", u.BuildLink("po_detail.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey, False), 80, False)
					.AddTab("Vendor Invoices", u.BuildLink("po_voucher.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey, False), 80, False)
					If miStatus < 4 Then
						' Approve is offered when the net amount is within the user's limit and
						' the user is the chosen approver. For example, with a limit of 5000 and a
						' net of 4200, Approve is shown. A net of exactly 5000 fails, because
						' GetData has already cleared ApprovedByKey for amounts at or above the
						' limit.
						If mcNetAmount <= s.POLimit And mlApprovedByKey = s.UserKey Then
							.AddAction("Approve", "Submit('Approve');", "#")
						Else
							' When the user cannot approve, submitting is offered only from not
							' sent (1) or rejected (3). An order already sent (2) gets neither
							' action here.
							If miStatus = 1 Or miStatus = 3 Then
								.AddAction("Submit for Approval", "Submit('SubmitForApproval');", "#")
							End If
						End If

						If miClosed = 1 Then
							.AddAction("Reopen", "Submit('Reopen');", "#")
						End If

						' Only the chosen approver may reject, and only while the order is waiting
						' for approval.
						If miStatus = 2 And mlApprovedByKey = s.UserKey Then
							.AddAction("Reject", "Submit('Reject');", "#")
						End If
					Else
						' Unapprove needs the accteditanytime right and nothing applied, billed or
						' prebilled. Unapprove itself rechecks only the applied and billed
						' amounts.
						If s.Right("accteditanytime") And mcAppliedNet = 0 And mcAmountBilled = 0 And miBilled = 0 And miBillingDetail = 0 Then
							.AddAction("Unapprove", "Submit('Unapprove');", "#")
						End If
						If miClosed = 0 Then
							' Close is offered only while the order is open and has no billing
							' detail.
							If miBillingDetail = 0 And miStatus = 4 Then
								.AddAction("Close", "Submit('Close');", "#")
							End If
						Else
							.AddAction("Reopen", "Submit('Reopen');", "#")
						End If
						' Prebill needs the billing right, a header project, and nothing billed,
						' prebilled or applied yet. Prebill repeats the right and project checks
						' on the server.
						If s.Right("billingeditinvoice") And msProjectNumber.Length > 0 And miBilled = 0 And miBillingDetail = 0 And mcAppliedNet = 0 Then
							.AddAction("Prebill Order", "Submit('Prebill');", "#")
						End If
					End If
					.AddAction("Print", "Submit('Print');", "#")
					If s.Right("EnableLogging") Then
						.AddAction("Log", "ShowActionLog('Purchase Order', '" & mlPurchaseOrderKey & "')", "#")
					End If
				End If
			End With

			' Buttons
			If miStatus < 4 Then
				' Orders not yet approved are fully editable, so the partial lock is always off
				' here.
				mbSelectUpdateLock = False  ' not approved & select update lock are therefore mutally exclusive
				ctlFormButtons.AddStandardButtons(mbAddMode, False)
			Else
				' OPT-2.0-05: The entire purchase order can be updated (for an approved purchase order) if the user has the accteditanytime right. However, if any
				' portion of the order has been applied or billed AND the user has the right to update this order with limited updates, the vendorid, 
				' vendor name, project number and order date are made display only. This is done in the client and on submit, a hardcoded restriction is 
				' done in the database.
				If s.Right("accteditanytime") Then
					' check to see if there is any part of the order that's applied or invoiced and if so mark it lock.
					If mcAppliedNet = 0 And mcAmountBilled = 0 And miBilled = 0 And miBillingDetail = 0 Then
						' An approved order with nothing applied or billed may still be edited
						' completely by users with accteditanytime.
						mbSelectUpdateLock = False  ' select update is here since this is a case where a user can update everything
					Else
						mbSelectUpdateLock = True
					End If
					ctlFormButtons.AddButton(" Save ")
					ctlFormButtons.AddButton("Cancel")
					ctlFormButtons.AddButton("New")
				Else
					' Without accteditanytime an approved order gets the locked buttons. The
					' project is then validated under the partial lock rules on the next save.
					mbSelectUpdateLock = True ' Partial Lock Strategy for a person with only limited updates and purchase order is approved.
					ctlFormButtons.AddLockedButtons()
				End If
			End If
			AddSecondButton()

			' AddMode and the key round-trip so that the next ReadForm knows whether Save inserts
			' or updates, and which order it updates.
			AddField("AddMode", CStr(mbAddMode))
			AddField("PurchaseOrderKey", CStr(mlPurchaseOrderKey))

			' These values are emitted as hidden fields only for saved orders, where they are
			' shown rather than edited.
			If Not mbAddMode Then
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

				' The approver is carried as a hidden value only once approved. Before that it is
				' chosen in the list built by ApproverDD.
				If miStatus = 4 Then
					AddField("ApprovedByKey", CStr(mlApprovedByKey))
				End If
			End If
			AddField("CustomFieldKey", CStr(mlCustomFieldKey))
			AddField("Billed", CStr(miBilled))
			AddField("BillingDetail", CStr(miBillingDetail))
			AddField("BillingID", CStr(miBillingID))
			AddField("Entity", "PO")
			AddField("EntityKey", CStr(mlPurchaseOrderKey))
			AddField("SalesTax1Amount", CStr(mcSalesTax1Amount))
			AddField("SalesTax2Amount", CStr(mcSalesTax2Amount))
			AddField("SalesTax1Name", msSalesTax1Name)
			AddField("SalesTax2Name", msSalesTax2Name)
			AddField("PurchaseOrderTotal", CStr(mcPurchaseOrderTotal))
			AddField("AccruedBalance", CStr(mcAccruedBalance))
			AddField("ShowAccruedBalance", CStr(miShowAccruedBalance))
			' The lock decided above is posted back so that ValidateForm applies the same project
			' rule on the next save.
			AddField("SelectUpdateLock", CStr(mbSelectUpdateLock))

			If miStatus = 4 Then
				AddField("noprompt", CStr(1))
			End If
			' When the order has vendor invoice detail, the GL company is carried as hidden values
			' and cannot be changed.
			If Me.CompanyLocked Then
				AddField("GLCompanyKey", CStr(mlGLCompanyKey))
				AddField("GLCompanyName", msGLCompanyName)
			End If
			AddField("DateCreated", mdteDateCreated)
			AddField("DateUpdated", mdteDateUpdated)
			AddField("LineCount", CStr(mlLineCount))
			AddField("CopyTaskKey", CStr(mlCopyTaskKey))
			AddField("CopyProjectKey", CStr(mlCopyProjectKey))
			AddField("LastUpdateBy", msLastUpdateBy)

		End Sub

#End Region

#Region " Page Functions "

		''' <summary>
		''' Resets every field to the defaults for a new order. The preference row supplies the
		''' default type and the standard text keys. Both dates default to today, the current user
		''' becomes the orderer and the approver, and the status becomes 1.
		''' </summary>
		Private Sub ClearForm()
			Dim oPref As DataRow = f.GetPreferenceRow(s.CompanyKey)
			mlPurchaseOrderKey = 0
			mlPurchaseOrderTypeKey = u.OverrideNull(oPref("DefaultPOType"), 0)
			' The number may stay empty for a new order, because ValidateForm requires it only
			' when editing.
			msPurchaseOrderNumber = Nothing
			msProjectNumber = ""
			msCopyProjectNumber = ""
			msTaskID = ""
			msCopyTaskID = ""
			msItemID = ""
			' The default class ID comes from the session value GL_DefaultClassID.
			msClassID = s.Session("GL_DefaultClassID")
			msVendorID = ""
			mlVendorKey = 0
			msContact = Nothing
			mdteDateCreated = ""
			mdtePODate = Now.ToShortDateString
			mdteDueDate = Now.ToShortDateString
			msOrderedBy = s.UserName
			msLastUpdateBy = ""
			mlRevision = 0
			miStatus = 1
			miClosed = 0
			miPrinted = 0
			miPrintOption = 1
			miDownloaded = 0
			mlCustomFieldKey = 0
			mlHeaderTextKey = u.OverrideNull(oPref("POHeaderStandardTextKey"), 0)
			mlFooterTextKey = u.OverrideNull(oPref("POFooterStandardTextKey"), 0)
			' The creator starts as the approver. GetData later clears this if the net amount
			' reaches the user's PO limit.
			mlApprovedByKey = s.UserKey
			SetFocus("PurchaseOrderNumber")
			mcAmountBilled = 0
			mcAppliedNet = 0
			miBilled = 0
			miBillingDetail = 0
			miBillingID = 0
			mlSalesTaxKey = 0
			mlSalesTax2Key = 0
			mcSalesTax1Amount = 0
			mcSalesTax2Amount = 0
			mcPurchaseOrderTotal = 0
			' A zero field set key makes the custom fields start empty instead of holding an
			' earlier order's values.
			moCF.ObjectFieldSetKey = 0
			' The GL company default is used only when GL companies are enabled and the preference
			' holds a key above 0; otherwise it is left empty.
			If s.UseGLCompanies Then
				Dim lCompanyKey As Int64 = u.OverrideBlank(f.GetPreference(s.CompanyKey, "DefaultGLCompanyKey"), 0, "")
				If lCompanyKey > 0 Then
					mlGLCompanyKey = lCompanyKey
					msGLCompanyName = f.GetGLCompanyName(lCompanyKey)
				Else
					mlGLCompanyKey = 0
					msGLCompanyName = Nothing
				End If
			Else
				mlGLCompanyKey = 0
				msGLCompanyName = Nothing
			End If
			mlLineCount = 0
			mlCompanyAddressKey = 0
			mcAccruedBalance = 0
			miShowAccruedBalance = 0
			msDescription = Nothing
		End Sub

		''' <summary>
		''' Copies the current order onto an optional new project, task and class, each sent as 0
		''' when not chosen. On success the browser moves to the new order, identified by the
		''' identity output. Each negative return code is turned into a message, and the page stays
		''' on the source order.
		''' </summary>
		Private Sub CopyOrder()
			If ValidateCopyOrder() Then

				d.RemoveParameters(False)
				d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, mlPurchaseOrderKey, 0, 0)
				d.AddParameter("@CreatedByKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
				d.AddParameter("@OrderedBy", SqlDbType.VarChar, 200, s.UserName, 0, 0)
				d.AddParameter("@CopyProjectKey", SqlDbType.Int, 16, u.DBValue(mlCopyProjectKey, 0), 0, 0)
				d.AddParameter("@CopyTaskKey", SqlDbType.Int, 16, u.DBValue(mlCopyTaskKey, 0), 0, 0)
				d.AddParameter("@CopyClassKey", SqlDbType.Int, 16, u.DBValue(mlCopyClassKey, 0), 0, 0)
				d.AddIdentity("@oIdentity")
				' The copy carries the current user as creator and orderer rather than the source
				' order's values.
				d.ExecNonQuery("sptPurchaseOrderCopy")

				If d.ErrorCount = 0 Then
					If d.ReturnValue >= 0 Then
						mlNewPurchaseOrderKey = d.GetIdentity("@oIdentity")
						' Response.Redirect ends the current response, so nothing after it runs on
						' success.
						Response.Redirect(u.BuildLink("../purchasing/po_header.aspx", "PurchaseOrderKey=" & mlNewPurchaseOrderKey, False))
					Else
						Select Case d.ReturnValue
							Case -1
								u.ErrorAdd("Copy Order:  This purchase order number has already been used")
							Case -2
								u.ErrorAdd("Copy Order:  The Project Status on the project does not allow Expenses to be added")
							Case -8
								u.ErrorAdd("Copy Order:  The Project's GL Company is invalid for this Vendor")
							Case Else
								u.ErrorAdd("Copy Order:  There was a problem copying the purchase order (" & d.ReturnValue & ")")
						End Select
						' The source order is still being edited, so the page must not fall back
						' into add mode.
						mbAddMode = False
					End If
				End If

			End If

		End Sub

		''' <summary>
		''' Rebuilds the whole page state from the posted form. Blank posted values fall back to the
		''' given defaults, such as 0, an empty string, status 1 or print option 1.
		''' </summary>
		Private Sub ReadForm()
			GetButton("Save", "CommandButton")

			' AddMode decides whether Save inserts or updates, so it must come back exactly as
			' emitted by Page_Load.
			mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")
			mlPurchaseOrderKey = u.OverrideBlank(Request.Form("PurchaseOrderKey"), 0, "")
			' Header info
			mlPurchaseOrderTypeKey = u.OverrideBlank(Request.Form("PurchaseOrderTypeKey"), 0, "")
			msPurchaseOrderType = u.OverrideBlank(Request.Form("PurchaseOrderType"), "")

			msPurchaseOrderNumber = u.OverrideBlank(Request.Form("PurchaseOrderNumber"), "")

			msProjectNumber = u.OverrideBlank(Request.Form("ProjectNumber"))

			msCopyProjectNumber = u.OverrideBlank(Request.Form("CopyProjectNumber"), "")
			mlCopyProjectKey = u.OverrideBlank(Request.Form("CopyProjectKey"), 0, "")

			msTaskID = u.OverrideBlank(Request.Form("TaskID"))

			msCopyTaskID = u.OverrideBlank(Request.Form("CopyTaskID"), "")
			mlCopyTaskKey = u.OverrideBlank(Request.Form("CopyTaskKey"), 0, "")

			msItemID = u.OverrideBlank(Request.Form("ItemID"))

			msClassID = u.OverrideBlank(Request.Form("ClassID"))

			msCopyClassID = u.OverrideBlank(Request.Form("CopyClassID"))

			msVendorID = u.OverrideBlank(Request.Form("VendorID"))
			msVendorName = u.OverrideBlank(Request.Form("VendorName"))
			mlVendorKey = u.OverrideBlank(Request.Form("VendorKey"), 0, "")
			msContact = u.OverrideBlank(Request.Form("Contact"), "")

			' Dates go through ToSystemDate; DateUpdated is kept as posted text.
			mdteDateCreated = u.ToSystemDate(Request.Form("DateCreated"), "", -1)
			mdteDateUpdated = u.OverrideBlank(Request.Form("DateUpdated"), "")

			mdtePODate = u.ToSystemDate(Request.Form("PODate"), "", -1)
			mdteDueDate = u.ToSystemDate(Request.Form("DueDate"), "", -1)
			msOrderedBy = u.OverrideBlank(Request.Form("OrderedBy"), "")

			msLastUpdateBy = u.OverrideBlank(Request.Form("LastUpdateBy"), "")

			mlRevision = u.OverrideBlank(Request.Form("Revision"), 0, "")

			mdteApprovedDate = u.ToSystemDate(Request.Form("ApprovedDate"), "", -1)
			' A new order's approver is always the current user, whatever the form posted.
			If mbAddMode Then
				mlApprovedByKey = s.UserKey
			Else
				mlApprovedByKey = u.OverrideBlank(Request.Form("ApprovedByKey"), 0, "")
			End If
			msApprovalComments = u.OverrideBlank(Request.Form("ApprovalComments"), "")

			' A missing status is read as 1, not sent for approval.
			miStatus = u.OverrideBlank(Request.Form("Status"), 1, "")
			miClosed = u.OverrideBlank(Request.Form("Closed"), 0, "")
			miPrinted = u.CheckBoxDBVal(Request.Form("Printed"))
			miPrintOption = u.OverrideBlank(Request.Form("PrintOption"), 1, "")
			miDownloaded = u.CheckBoxDBVal(Request.Form("Downloaded"))

			mlCustomFieldKey = u.OverrideBlank(Request.Form("CustomFieldKey"), 0, "")
			mlHeaderTextKey = u.OverrideBlank(Request.Form("HeaderTextKey"), 0, "")
			mlFooterTextKey = u.OverrideBlank(Request.Form("FooterTextKey"), 0, "")

			mcNetAmount = u.OverrideBlank(Request.Form("NetAmount"), 0.0, "", 2)
			mcGrossAmount = u.OverrideBlank(Request.Form("GrossAmount"), 0.0, "", 2)
			mcAppliedNet = u.OverrideBlank(Request.Form("AppliedNet"), 0.0, "", 2)
			mcAmountBilled = u.OverrideBlank(Request.Form("AmountBilled"), 0.0, "", 2)

			miBilled = u.OverrideBlank(Request.Form("Billed"), 0, "")
			miBillingDetail = u.OverrideBlank(Request.Form("BillingDetail"), 0, "")
			miBillingID = u.OverrideBlank(Request.Form("BillingID"), 0, "")

			mlSalesTaxKey = u.OverrideBlank(Request.Form("SalesTaxKey"), 0, "")
			mlSalesTax2Key = u.OverrideBlank(Request.Form("SalesTax2Key"), 0, "")
			mcSalesTax1Amount = u.OverrideBlank(Request.Form("SalesTax1Amount"), 0.0, "", 2)
			mcSalesTax2Amount = u.OverrideBlank(Request.Form("SalesTax2Amount"), 0.0, "", 2)
			msSalesTax1Name = u.OverrideBlank(Request.Form("SalesTax1Name"), "")
			msSalesTax2Name = u.OverrideBlank(Request.Form("SalesTax2Name"), "")
			mcPurchaseOrderTotal = u.OverrideBlank(Request.Form("PurchaseOrderTotal"), 0.0, "", 2)
			mlLineCount = u.OverrideBlank(Request.Form("LineCount"), 0, "")

			mcAccruedBalance = u.OverrideBlank(Request.Form("AccruedBalance"), 0.0, "", 2)
			miShowAccruedBalance = u.OverrideBlank(Request.Form("ShowAccruedBalance"), 0, "")

			' A locked GL company is not read from the post.
			If Not Me.CompanyLocked Then
				mlGLCompanyKey = u.OverrideBlank(Request.Form("GLCompanyKey"), 0, "")
				msGLCompanyName = u.OverrideBlank(Request.Form("GLCompanyName"), "")
			End If

			mlCompanyAddressKey = u.OverrideBlank(Request.Form("CompanyAddressKey"), 0, "")
			msDescription = u.OverrideBlank(Request.Form("Description"), "")

			' The lock flag comes from the hidden field written by Page_Load on the previous
			' request.
			mbSelectUpdateLock = u.OverrideBlank(Request.Form("SelectUpdateLock"), False, "")

		End Sub

		''' <summary>
		''' Returns True only when no error has been recorded in this request, including errors
		''' added before this call.
		''' </summary>
		Private Function ValidateCopyOrder() As Boolean
			If s.RequireTasks Then
				' A task is required only when tasks are mandatory and a copy project was entered.
				' The key checked here is the one posted from CopyTaskKey.
				If msCopyProjectNumber.Length > 0 Then
					If mlCopyTaskKey <= 0 Then
						u.ErrorAdd("Copy Order:  A Task is required")
					End If
				End If
			End If

			' Checks the copy project and, when it is valid, the copy task. This can reset
			' mlCopyTaskKey from the posted task ID.
			CheckCopyProject()

			' A copy class is optional and is validated only when an ID was entered.
			If msCopyClassID.Length > 0 Then
				mlCopyClassKey = f.ValidClassID(s.CompanyKey, msCopyClassID, -1)
				If mlCopyClassKey <= 0 Then
					u.ErrorAdd("Copy Order:  The Class ID is invalid")
				End If
			End If
			If u.ErrorCount > 0 Then Return False Else Return True

		End Function

		''' <summary>
		''' Resolves the entered IDs into keys and records an error for each failure. It returns
		''' False when any error exists, after first saving the custom field values through
		''' UpdateCF.
		''' </summary>
		Private Function ValidateForm() As Boolean

			If mbAddMode Then
				' A new order must name a valid vendor. With RestrictToGLCompany the vendor must
				' also be valid for the chosen GL company and user.
				If msVendorID.Length = 0 Then
					u.ErrorAdd("A Vendor ID is required")
				Else
					If s.RestrictToGLCompany Then
						mlVendorKey = f.ValidVendorRestrict(s.CompanyKey, msVendorID, 1, -1, mlGLCompanyKey, s.UserKey, "transactions")
					Else
						mlVendorKey = f.ValidVendor(s.CompanyKey, msVendorID, 1, -1)
					End If
					If mlVendorKey = 0 Then
						u.ErrorAdd("The Vendor ID is invalid")
					End If
				End If
			Else
				' For an existing order the vendor is checked again only under the GL company
				' restriction, so a 0 result is reported as a GL company mismatch.
				If s.RestrictToGLCompany Then
					mlVendorKey = f.ValidVendorRestrict(s.CompanyKey, msVendorID, 0, -1, mlGLCompanyKey, s.UserKey, "transactions")
					If mlVendorKey = 0 Then
						u.ErrorAdd("The GL Company is invalid for this Vendor")
					End If
				End If
			End If

			' Without a project number, mlProjectKey stays 0 and no task is checked.
			If msProjectNumber.Length > 0 Then
				If Not mbSelectUpdateLock Then
					' The normal rule requires a project open to expenses. A return of 0 means not
					' found or not assigned to the user, and -1 means a different GL company.
					mlProjectKey = f.ValidProjectGLCompany(mlCompanyKey, msProjectNumber, s.UserKey, ProjectActiveStatus.Expenses, mlGLCompanyKey, -1, 1)
					If mlProjectKey = 0 Then
						u.ErrorAdd("The project number is invalid. Verify that is active and you are assigned to the project.")
					ElseIf mlProjectKey = -1 Then
						u.ErrorAdd("The Project is invalid for the selected Company.")
					Else
						If msTaskID.Length > 0 Then
							mlTaskKey = f.ValidTask(mlProjectKey, msTaskID, 2, -1)
							If mlTaskKey = 0 Then
								u.ErrorAdd("The Task ID is invalid for this project")
							End If
						End If
					End If
				Else
					' Under the partial lock any active project passes, even one that no longer
					' accepts expenses.
					mlProjectKey = f.ValidProjectGLCompany(mlCompanyKey, msProjectNumber, s.UserKey, ProjectActiveStatus.ActiveProjects, mlGLCompanyKey, -1, 1)
					If mlProjectKey = 0 Then
						u.ErrorAdd("The project number is invalid. Verify that is active and you are assigned to the project.")
					ElseIf mlProjectKey = -1 Then
						u.ErrorAdd("The Project is invalid for the selected Company.")
					Else
						If msTaskID.Length > 0 Then
							mlTaskKey = f.ValidTask(mlProjectKey, msTaskID, 2, -1)
							If mlTaskKey = 0 Then
								u.ErrorAdd("The Task ID is invalid for this project")
							End If
						End If
					End If

				End If
			End If

			' With RequireGLCompanies set, a GL company key of 0 is rejected.
			If s.RequireGLCompanies Then
				If mlGLCompanyKey = 0 Then
					u.ErrorAdd("A Company is required")
				End If
			End If

			' Item and class are optional, but when entered they must resolve to a key.
			If msItemID.Length > 0 Then
				mlItemKey = f.ValidItemID(s.CompanyKey, msItemID, 0, -1)
				If mlItemKey = 0 Then
					u.ErrorAdd("The Item ID is invalid")
				End If
			End If

			If msClassID.Length > 0 Then
				mlClassKey = f.ValidClassID(s.CompanyKey, msClassID, -1)
				If mlClassKey = 0 Then
					u.ErrorAdd("The Class ID is invalid")
				End If
			Else
				If s.RequireClasses Then
					u.ErrorAdd("A Class is required")
				End If
			End If

			' The PO date is required and must parse; the due date is checked only when present.
			If mdtePODate.Length = 0 Then
				u.ErrorAdd("A Purchase Order Date is required")
			Else
				u.ValidateDate(mdtePODate, "The purchase order date is not a valid date format")
			End If
			If mdteDueDate.Length > 0 Then _
				u.ValidateDate(mdteDueDate, "The due date is not a valid date format")

			u.Required(msOrderedBy, "An Ordered By Name is required")

			' The PO number is required only when editing an existing order; a new order may be
			' saved without one.
			If Not mbAddMode Then u.Required(msPurchaseOrderNumber, "A purchase order number is required")

			moCF.ReadFromForm()
			moCF.Validate()
			If Not moCF.Validated Then _
				u.ErrorAdd(moCF.ErrorString)

			' UpdateCF runs before returning False, so the posted custom field values are stored
			' even though the header was not saved.
			If u.ErrorCount > 0 Then
				UpdateCF()
				Return False
			End If

			Return True

		End Function

		''' <summary>
		''' Discards the posted edits by reloading the stored order.
		''' </summary>
		Private Sub Cancel()
			GetData()
		End Sub

		''' <summary>
		''' Loads the order by key and fills every field from its row, mapping the stored cost
		''' columns onto the net, gross and applied amounts. When no row comes back, the page falls
		''' back to new-order defaults through ClearForm.
		''' </summary>
		Private Sub GetData()

			d.RemoveParameters(False)
			d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, mlPurchaseOrderKey, 0, 0)
			row = d.ExecuteDataRow("sptPurchaseOrderGet")
			If d.Populated Then
				' An order from another company sends the user back to the listing; the redirect
				' ends the response.
				If row("CompanyKey") <> s.CompanyKey Then _
					Response.Redirect("po.aspx")

				mlPurchaseOrderKey = u.OverrideNull(row("PurchaseOrderKey"), 0)
				mlPurchaseOrderTypeKey = u.OverrideNull(row("PurchaseOrderTypeKey"), 0)
				msPurchaseOrderNumber = u.OverrideNull(row("PurchaseOrderNumber"), "")
				' An order without a type name shows General.
				msPurchaseOrderType = u.OverrideNull(row("PurchaseOrderTypeName"), "General")

				msProjectNumber = u.OverrideNull(row("ProjectNumber"))
				msTaskID = u.OverrideNull(row("TaskID"))
				msItemID = u.OverrideNull(row("ItemID"))
				msClassID = u.OverrideNull(row("ClassID"))
				msVendorID = u.OverrideNull(row("VendorID"))
				msVendorName = u.OverrideNull(row("CompanyName"))
				mlVendorKey = u.OverrideNull(row("VendorKey"), 0)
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
				miPrintOption = u.OverrideNull(row("PrintOption"), 1)
				miDownloaded = u.OverrideNull(row("Downloaded"), 0)

				mdteDateAdded = u.OverrideNull(row("DateAdded"), "")
				mdteDateUpdated = u.OverrideNull(row("DateUpdated"), "")
				msLastUpdateBy = u.OverrideNull(row("LastUpdateByName"), "")
				mlLastUpdateBy = u.OverrideNull(row("LastUpdateBy"), 0)

				mlCustomFieldKey = u.OverrideNull(row("CustomFieldKey"), 0)
				mlHeaderTextKey = u.OverrideNull(row("HeaderTextKey"), 0)
				mlFooterTextKey = u.OverrideNull(row("FooterTextKey"), 0)

				mcNetAmount = u.OverrideNull(row("TotalCost"), 0.0, 2)
				mcGrossAmount = u.OverrideNull(row("BillableCost"), 0.0, 2)
				mcAppliedNet = u.OverrideNull(row("AppliedCost"), 0.0, 2)
				mcAmountBilled = u.OverrideNull(row("AmountBilled"), 0.0, 2)

				miBilled = u.OverrideNull(row("Billed"), 0)
				miBillingDetail = u.OverrideNull(row("BillingDetail"), 0)
				miBillingID = u.OverrideNull(row("BillingID"), 0)

				miVoucherDetail = u.OverrideNull(row("VoucherDetail"), 0)

				mlSalesTaxKey = u.OverrideNull(row("SalesTaxKey"), 0)
				msSalesTax1Name = u.OverrideNull(row("SalesTaxName"), "")
				mlSalesTax2Key = u.OverrideNull(row("SalesTax2Key"), 0)
				msSalesTax2Name = u.OverrideNull(row("SalesTaxName2"), "")
				mcSalesTax1Amount = u.OverrideNull(row("SalesTax1Amount"), 0.0, 2)
				mcSalesTax2Amount = u.OverrideNull(row("SalesTax2Amount"), 0.0, 2)

				mcPurchaseOrderTotal = u.OverrideNull(row("PurchaseOrderTotal"), 0.0, 2)

				mlGLCompanyKey = u.OverrideNull(row("GLCompanyKey"), 0)
				msGLCompanyName = u.OverrideNull(row("GLCompanyName"), "")
				mlLineCount = u.OverrideNull(row("LineCount"), 0)
				mlCompanyAddressKey = u.OverrideNull(row("CompanyAddressKey"), 0)

				' The accrued balance is flagged for display only when the database returned a
				' value for it.
				If IsDBNull(row("AccruedBalance")) Then
					mcAccruedBalance = 0
					miShowAccruedBalance = 0
				Else
					mcAccruedBalance = u.OverrideNull(row("AccruedBalance"), 0.0, 2)
					miShowAccruedBalance = 1
				End If

				' A user cannot stay approver of an order at or above their own limit. For
				' example, with a limit of 1000 and a net of 1500, ApprovedByKey is reset to 0
				' both here and in tPurchaseOrder, so the user must submit the order for approval.
				If mcNetAmount >= s.POLimit And mlApprovedByKey = s.UserKey Then
					mlApprovedByKey = 0
					d.RemoveParameters(False)
					d.ExecNonQuery(CommandType.Text, "Update tPurchaseOrder Set ApprovedByKey = 0 Where PurchaseOrderKey = " & mlPurchaseOrderKey, True)
				End If
				msDescription = u.OverrideNull(row("Description"), "")

			Else
				ClearForm()
			End If

		End Sub

		''' <summary>
		''' Validates the copy project the same way as the order project, restricted to the GL
		''' company when required. The copy task is checked only when the project resolved to a
		''' positive key.
		''' </summary>
		Protected Sub CheckCopyProject()
			If msCopyProjectNumber.Length > 0 Then
				If s.RestrictToGLCompany Then
					mlCopyProjectKey = f.ValidProjectGLCompany(s.CompanyKey, msCopyProjectNumber, s.UserKey, ProjectActiveStatus.Expenses, mlGLCompanyKey, -1, 1)
				Else
					mlCopyProjectKey = f.ValidProject(s.CompanyKey, msCopyProjectNumber, s.UserKey, ProjectActiveStatus.Expenses, -1, 1, 0)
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
		''' Resolves the copy task against mlCopyProjectKey. When called straight from
		''' CopyTaskSelected, that key is the posted hidden value.
		''' </summary>
		Protected Sub CheckCopyTask()
			If msCopyTaskID.Length > 0 Then
				mlCopyTaskKey = f.ValidTask(mlCopyProjectKey, msCopyTaskID, 2, -1)
				If mlCopyTaskKey = 0 Then
					' An invalid task ID is blanked so that the form shows no task.
					msCopyTaskID = String.Empty
					u.ErrorAdd("Copy Order:  The Task ID is invalid for this project")
				End If
			End If
		End Sub

		''' <summary>
		''' Always returns False.
		''' </summary>
		Protected Function ProjectLocked() As Boolean
			Return False
		End Function

		''' <summary>
		''' Applies the unlocked project rule from ValidateForm without the task check.
		''' </summary>
		Private Sub ProjectValidations()
			If msProjectNumber.Length > 0 Then
				mlProjectKey = f.ValidProjectGLCompany(mlCompanyKey, msProjectNumber, s.UserKey, ProjectActiveStatus.Expenses, mlGLCompanyKey, -1, 1)
				If mlProjectKey = 0 Then
					u.ErrorAdd("The project number is invalid. Verify that is active and you are assigned to the project.")
				ElseIf mlProjectKey = -1 Then
					u.ErrorAdd("The Project is not created for the Company selected.")
				End If
			End If

		End Sub

		''' <summary>
		''' The GL company is locked only when the order has vendor invoice detail (miVoucherDetail
		''' = 1).
		''' </summary>
		Protected Function CompanyLocked() As Boolean
			Dim bLock As Boolean = False
			If miVoucherDetail = 1 Then bLock = True
			Return bLock
		End Function

		''' <summary>
		''' Saves an existing order only after ValidateForm passes. On a non-negative return it
		''' leaves add mode and reloads the stored values, so totals and names refresh. The type key
		''' is sent only by Insert, not here.
		''' </summary>
		Private Sub Update()

			If ValidateForm() Then

				d.RemoveParameters(False)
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
				d.AddParameter("@PrintOption", SqlDbType.SmallInt, 16, u.OverrideBlank(miPrintOption, 1, ""), 0, 0)
				d.AddParameter("@Downloaded", SqlDbType.SmallInt, 16, u.DBValue(miDownloaded), 0, 0)
				d.AddParameter("@CustomFieldKey", SqlDbType.Int, 16, u.DBValue(mlCustomFieldKey), 0, 0)
				d.AddParameter("@HeaderTextKey", SqlDbType.Int, 16, u.DBValue(mlHeaderTextKey), 0, 0)
				d.AddParameter("@FooterTextKey", SqlDbType.Int, 16, u.DBValue(mlFooterTextKey), 0, 0)
				' The approver key is sent unchanged, so 0 means no approver has been chosen.
				d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, mlApprovedByKey, 0, 0)
				' The media and flight parameters always get fixed empty values or zeros from this
				' page.
				d.AddParameter("@CompanyMediaKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
				d.AddParameter("@MediaEstimateKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
				d.AddParameter("@OrderDisplayMode", SqlDbType.SmallInt, 16, 1, 0, 0)
				d.AddParameter("@BillAt", SqlDbType.SmallInt, 16, 0, 0, 0)
				d.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, u.DBValue(mlSalesTaxKey), 0, 0)
				d.AddParameter("@SalesTax2Key", SqlDbType.Int, 16, u.DBValue(mlSalesTax2Key), 0, 0)
				d.AddParameter("@FlightStartDate", SqlDbType.SmallDateTime, 16, u.DBValue(""), 0, 0)
				d.AddParameter("@FlightEndDate", SqlDbType.SmallDateTime, 16, u.DBValue(""), 0, 0)
				d.AddParameter("@FlightInterval", SqlDbType.TinyInt, u.DBValue(""))
				d.AddParameter("@PrintClientOnOrder", SqlDbType.TinyInt, u.DBValue(""))
				d.AddParameter("@PrintTraffic", SqlDbType.TinyInt, 16, 0, 0, 0)
				d.AddParameter("@GLCompanyKey", u.DBValue(mlGLCompanyKey, 0), 0, 0)
				d.AddParameter("@CompanyAddressKey", u.DBValue(mlCompanyAddressKey, 0), 0, 0)
				' Line checks are skipped when only the header is saved.
				d.AddParameter("@SkipLineValidation", 1, 0, 0)
				d.AddParameter("@LastUpdateBy", SqlDbType.Int, 16, u.DBValue(s.UserKey), 0, 0)
				d.AddParameter("@Description", u.DBValue(msDescription), 0, 0)
				d.ExecNonQuery("sptPurchaseOrderUpdate")

				If d.ReturnValue >= 0 Then
					mbAddMode = False
					ctlFormButtons.Updated()
					GetData()
				Else
					' These codes differ from Insert's: here -8 is a GL company mismatch and -4 a
					' duplicate number.
					Select Case d.ReturnValue
						Case -8
							u.ErrorAdd("The GL Company is invalid for this Vendor")
						Case -6
							u.ErrorAdd("Projects on lines belong to a different Company.")
						Case -3
							u.ErrorAdd("The Project Status on the selected project does not allow Expenses to be added")
						Case -4
							u.ErrorAdd("This purchase order number has already been used")
						Case -1
							u.ErrorAdd("Some line items of this purchase order have been invoiced")
						Case -2
							u.ErrorAdd("The Purchase Order has been closed and can not be updated")
					End Select
				End If
			End If

		End Sub

		''' <summary>
		''' Creates the order through the same update procedure, using key 0, and takes the new key
		''' from the return value. After saving custom fields it redirects to the line items. If the
		''' custom field save fails, it reloads the new order instead.
		''' </summary>
		Private Sub Insert()

			If ValidateForm() Then

				d.RemoveParameters(False)
				d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, 0, 0, 0)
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
				' A new order is always created with the current user as approver and creator.
				d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
				d.AddParameter("@CreatedByKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
				d.AddParameter("@CompanyMediaKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
				d.AddParameter("@MediaEstimateKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
				d.AddParameter("@OrderDisplayMode", SqlDbType.SmallInt, 16, 1, 0, 0)
				d.AddParameter("@BillAt", SqlDbType.SmallInt, 16, 0, 0, 0)
				d.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, u.DBValue(mlSalesTaxKey), 0, 0)
				d.AddParameter("@SalesTax2Key", SqlDbType.Int, 16, u.DBValue(mlSalesTax2Key), 0, 0)
				d.AddParameter("@FlightStartDate", SqlDbType.SmallDateTime, 16, u.DBValue(""), 0, 0)
				d.AddParameter("@FlightEndDate", SqlDbType.SmallDateTime, 16, u.DBValue(""), 0, 0)
				d.AddParameter("@FlightInterval", SqlDbType.TinyInt, u.DBValue(""))
				d.AddParameter("@PrintClientOnOrder", SqlDbType.TinyInt, u.DBValue(""))
				d.AddParameter("@PrintTraffic", SqlDbType.TinyInt, 16, 0, 0, 0)
				d.AddParameter("@PrintOption", SqlDbType.TinyInt, 16, u.OverrideBlank(miPrintOption, 1, ""), 0, 0)
				d.AddParameter("@GLCompanyKey", u.DBValue(mlGLCompanyKey, 0), 0, 0)
				d.AddParameter("@CompanyAddressKey", u.DBValue(mlCompanyAddressKey, 0), 0, 0)
				d.AddParameter("@Description", u.DBValue(msDescription), 0, 0)

				d.AddParameter("@Printed", SqlDbType.SmallInt, 16, u.DBValue(miPrinted), 0, 0)
				d.AddParameter("@Downloaded", SqlDbType.SmallInt, 16, u.DBValue(miDownloaded), 0, 0)
				d.ExecNonQuery("sptPurchaseOrderUpdate")

				' A database error adds no message here, and add mode stays as it was.
				If d.ErrorCount = 0 Then
					If d.ReturnValue >= 0 Then
						mlPurchaseOrderKey = d.ReturnValue
						UpdateCF()
						If u.ErrorCount = 0 Then
							Response.Redirect(u.BuildLink("po_detail.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey, False))
						Else
							GetData()
						End If
					Else
						Select Case d.ReturnValue
							' In this procedure -9 means the project is closed to expenses and -8
							' means a duplicate number.
							Case -9 ' WJ_ERR_PROJECT_CLOSED                  = -9
								u.ErrorAdd("The Project Status on the selected project does not allow Expenses to be added")
							Case -8
								u.ErrorAdd("This purchase order number has already been used")
							Case Else
								u.ErrorAdd("This order could not be saved. Error " & d.ReturnValue)
						End Select
						' Add mode stays on so that the next Save tries the insert again.
						mbAddMode = True
					End If
				End If
			End If

		End Sub

		''' <summary>
		''' Refuses to delete while a linked task is 100% complete and the user lacks the right to
		''' change it. Otherwise it deletes the order, logs the deletion and adds the close script.
		''' </summary>
		Private Sub Delete()

			Dim iChanged As Integer = f.ValidTaskPercentCompleteDeleteHeader("tPurchaseOrder", mlPurchaseOrderKey, s.UserKey, -1)

			' ValidTaskPercentCompleteDeleteHeader returns -1 for the completed-task case; any
			' other value lets the delete go ahead.
			If iChanged = -1 Then u.ErrorAdd("A task is 100% complete and you do not have the rights to change completed tasks.")

			If u.ErrorCount <> 0 Then Return

			d.RemoveParameters(False)
			d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, mlPurchaseOrderKey, 0, 0)
			d.ExecNonQuery("sptPurchaseOrderDelete")

			If d.ErrorCount = 0 Then
				If d.ReturnValue >= 0 Then
					f.LogEvent(s, "Purchase Order", mlPurchaseOrderKey, "Deleted", 0, "Purchase Order " & msPurchaseOrderNumber & " was deleted", msPurchaseOrderNumber, msVendorID, 0)
					AddCloseScript()
				Else
					If d.ReturnValue = -1 Then
						u.ErrorAdd("This value could not be deleted")
					End If
					mbAddMode = False
				End If
			End If

		End Sub

		''' <summary>
		''' Validates the typed vendor ID without the GL company restriction. When it is valid, the
		''' vendor's default sales taxes fill only the tax slots still at 0.
		''' </summary>
		Private Sub ChangeVendor()
			If msVendorID.Length = 0 Then
				u.ErrorAdd("A vendor id is required")
				SetFocus("VendorID")
			Else
				mlVendorKey = f.ValidVendor(mlCompanyKey, msVendorID, 1, -1)
				If mlVendorKey = 0 Then
					u.ErrorAdd("The vendor id is not valid")
					AddScript("Vendor", "VendorLookup();")
				End If
			End If

			If u.ErrorCount = 0 Then
				row = f.GetCompanyRow(mlVendorKey)
				' A tax already chosen is kept. For example, with SalesTaxKey 7 and SalesTax2Key
				' 0, only the second slot takes the vendor default.
				If mlSalesTaxKey = 0 Then
					mlSalesTaxKey = u.OverrideNull(row("VendorSalesTaxKey"), 0)
				End If
				If mlSalesTax2Key = 0 Then
					mlSalesTax2Key = u.OverrideNull(row("VendorSalesTax2Key"), 0)
				End If
				SetFocus("VendorID")
			End If
		End Sub

		''' <summary>
		''' Switches the address to the GL company's own address only when that company has one
		''' above 0; otherwise the current choice stays.
		''' </summary>
		Private Sub ChangeGLCompany()
			d.RemoveParameters(False)
			d.AddParameter("@GLCompanyKey", SqlDbType.Int, mlGLCompanyKey)
			Dim oRow As DataRow = d.ExecuteDataRow("sptGLCompanyGet")
			If d.Populated Then
				If u.OverrideNull(oRow("AddressKey"), 0) > 0 Then
					mlCompanyAddressKey = u.OverrideNull(oRow("AddressKey"), 0)
				End If
			End If
		End Sub

		''' <summary>
		''' Binds the order lines and hides the detail table when there are none. The over-budget
		''' check walks a separate copy of the table, so it does not share the grid's view.
		''' </summary>
		Private Sub GetList()
			Dim dv2 As DataView
			Dim dv1 As System.Data.DataView

			d.RemoveParameters(False)
			d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, mlPurchaseOrderKey)
			dv1 = d.ExecuteDataView("sptPurchaseOrderDetailGetList")
			dv2 = dv1.Table.Copy.DefaultView

			PageList.DataSource = dv1
			PageList.s = s
			PageList.Theme = mlTheme
			PageList.DataBind()

			tblDetail.Visible = d.Populated

			If miCheckOverBudget = 1 Then
				GetOverBudgetWarning(dv2)
			End If

		End Sub

		''' <summary>
		''' Binds the spec sheets linked to this order, which is stored under the entity code PO.
		''' </summary>
		Private Sub GetSpecList()
			d.RemoveParameters(False)
			d.AddParameter("@EntityKey", mlPurchaseOrderKey, 0, 0)
			d.AddParameter("@Entity", "PO", 0, 0)
			SpecList.DataSource = d.ExecuteDataView("sptSpecSheetLinkGetList")
			SpecList.DataBind()
			SpecList.Dispose()
		End Sub

		''' <summary>
		''' Binds the users attached to the order. Any rows turn mbShowContact off.
		''' </summary>
		Private Sub GetContactList()
			d.RemoveParameters(False)
			d.AddParameter("@PurchaseOrderKey", mlPurchaseOrderKey, 0, 0)
			ContactList.DataSource = d.ExecuteDataView("sptPurchaseOrderUserGetList")
			If d.Populated Then
				mbShowContact = False
			End If
			ContactList.DataBind()
			ContactList.Dispose()

		End Sub

		Protected Sub GetOverBudgetWarning(dv As DataView)

			Dim bOverBudget As Boolean
			Dim lProjectKey As Int64
			Dim lTaskKey As Int64
			Dim lItemKey As Int64
			Dim lPODetailKey As Int64

			For Each oRow As DataRowView In dv
				lProjectKey = u.OverrideNull(oRow("ProjectKey"), 0)
				lTaskKey = u.OverrideNull(oRow("TaskKey"), 0)
				lItemKey = u.OverrideNull(oRow("ItemKey"), 0)
				lPODetailKey = u.OverrideNull(oRow("PurchaseOrderDetailKey"), 0)

				If f.ProjectOverBudget(lProjectKey, lTaskKey, 0) < 0 Then
					bOverBudget = True
					Exit For
				End If
				If f.ProjectOverBudget(lProjectKey, 0, lItemKey) < 0 Then
					bOverBudget = True
					Exit For
				End If
			Next

			If bOverBudget Then
				WarningBox.InnerHtml = RenderWarning("This PO causes the project to go over budget <br>or there was no budget for a task or item in the PO.")
			End If
		End Sub

		''' <summary>
		''' The local variable s hides the member s inside this function, so only the HTML string is
		''' available here. The warning text is inserted as given.
		''' </summary>
		Protected Function RenderWarning(sWarningString As String) As String
			Dim s As String = String.Empty
			s = "<table border=0 cellpadding=0 cellspacing=0 width=""100%"" >"
			s &= "<tr>"
			s &= "<td rowspan=2 class=""ErrorBox"" valign=top><image class=""clearpng"" src=""../images/" & mlTheme & "/error.png""></td>"
			s &= "<td class=""ErrorHeader"" width=""100%"">Warning</td>"
			s &= "</tr><tr>"
			s &= "<td class=""ErrorBox"" width=""100%"">" & sWarningString & "</td>"
			s &= "</tr></table>"

			Return s
		End Function

		''' <summary>
		''' Creates a prebill invoice for an approved order that has a header project, and logs the
		''' event. A positive return is the invoice key and opens that invoice; 0 succeeds without
		''' opening one.
		''' </summary>
		Private Sub Prebill()

			If s.Right("billingeditinvoice") And _
				miStatus = 4 And _
				msProjectNumber.Length > 0 Then

				d.RemoveParameters(False)
				d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, mlPurchaseOrderKey, 0, 0)
				d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
				d.ExecNonQuery("sptPurchaseOrderPrebill")

				If d.ReturnValue >= 0 Then
					f.LogEvent(s, "Purchase Order", mlPurchaseOrderKey, "Prebilled", 0, "Purchase Order " & msPurchaseOrderNumber & " was prebilled", msPurchaseOrderNumber, "", 0)

					If d.ReturnValue > 0 Then
						AddScript("invoice_open", "InvoiceOpen(" & d.ReturnValue & ");")
					End If
				Else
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
				End If
			End If
		End Sub

		''' <summary>
		''' Approves only when the net amount is within the user's limit, then logs the approval and
		''' emails the creator. Approval is skipped when the creator is the approver. GetData at the
		''' end reloads the order so the page shows the stored result.
		''' </summary>
		Private Sub Approve()

			If mcNetAmount <= s.POLimit Then

				d.RemoveParameters(False)
				d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey), 0, 0)
				d.AddParameter("@Status", SqlDbType.SmallInt, 16, 4, 0, 0)
				d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
				d.AddParameter("@ApprovalComments", SqlDbType.VarChar, 300, DBNull.Value, 0, 0)
				d.ExecNonQuery("sptPurchaseOrderUpdateStatus")

				' The status is set in memory to 4 without checking the status update's return
				' value.
				miStatus = 4

				d.RemoveParameters(False)
				d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, mlPurchaseOrderKey)
				' The order is read again to get CreatedByKey, which is not among the page fields.
				Dim oOrder As DataRow = d.ExecuteDataRow("sptPurchaseOrderGet")

				' Log this transaction
				f.LogEvent(s, "Purchase Order", mlPurchaseOrderKey, "Approved", 0, "Purchase Order " & msPurchaseOrderNumber & " was approved", msPurchaseOrderNumber, "", 0)

				' Send Email to person who submitted for approval
				If u.OverrideNull(oOrder("CreatedByKey"), 0) > 0 And Not u.OverrideNull(oOrder("CreatedByKey"), 0) = s.UserKey Then
					Dim oUser As DataRow = f.GetUserRow(oOrder("CreatedByKey"))
					If Not IsNothing(oUser) Then
						If u.OverrideNull(oUser("Email")).Length > 0 Then
							Dim e As SMTP = New SMTP(s, Nothing)
							If e.GetBodyFromPage(s.CompanyKey, "purchasing", u.BuildLink("email_po.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=2&PurchaseOrderKey=" & mlPurchaseOrderKey, False), False, True) Then
								e.AddTo(oUser("Email"), "")
								e.Subject = "Your Purchase Order has been approved"
								' The sender is the user's address, or the system address when the
								' user has none.
								e.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@po-notify.example"))
								e.SendMail("", "", 0)
							End If
						End If
					End If
				End If

				GetData()

			End If

		End Sub

		''' <summary>
		''' Sets the status to 3 with the current user as approver and emails the creator unless the
		''' creator rejected it. There is no reload afterwards, so the page keeps the posted values
		''' with the new status.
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
			Dim oOrder As DataRow = d.ExecuteDataRow("sptPurchaseOrderGet")

			' Log this transaction
			f.LogEvent(s, "Purchase Order", mlPurchaseOrderKey, "Rejected", 0, "Purchase Order " & msPurchaseOrderNumber & " was rejected", msPurchaseOrderNumber, "", 0)

			' Send Email to person who submitted for approval
			If u.OverrideNull(oOrder("CreatedByKey"), 0) > 0 And Not u.OverrideNull(oOrder("CreatedByKey"), 0) = s.UserKey Then
				Dim oUser As DataRow = f.GetUserRow(oOrder("CreatedByKey"))
				If Not IsNothing(oUser) Then
					If u.OverrideNull(oUser("Email")).Length > 0 Then
						Dim e As SMTP = New SMTP(s, Nothing)
						If e.GetBodyFromPage(s.CompanyKey, "purchasing", u.BuildLink("email_po.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=3&PurchaseOrderKey=" & mlPurchaseOrderKey, False), False, True) Then
							e.AddTo(oUser("Email"), "")
							e.Subject = "Your Purchase Order has been rejected"
							e.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@po-notify.example"))
							e.SendMail("", "", 0)
						End If
					End If
				End If
			End If

		End Sub

		''' <summary>
		''' Sets the status to 2 with no stored approver, then emails the approvers whose limit
		''' covers the net amount for this GL company.
		''' </summary>
		Private Sub SubmitForApproval()

			d.RemoveParameters(False)
			d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey), 0, 0)
			d.AddParameter("@Status", SqlDbType.SmallInt, 16, 2, 0, 0)
			d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
			d.AddParameter("@ApprovalComments", SqlDbType.VarChar, 300, DBNull.Value, 0, 0)
			d.ExecNonQuery("sptPurchaseOrderUpdateStatus")

			miStatus = 2

			Dim e As SMTP = New SMTP(s, Nothing)

			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
			d.AddParameter("@OrderAmount", SqlDbType.Money, mcNetAmount)
			d.AddParameter("@Type", 0, 0, 0)
			d.AddParameter("@GLCompanyKey", mlGLCompanyKey, 0, 0)
			Dim dvApprovers As DataView = d.ExecuteDataView("sptPurchaseOrderGetApproverList")
			' The approver chosen in memory narrows the mailing to that one user. When it is 0
			' ("Anyone approved for this limit"), every listed approver is emailed.
			If mlApprovedByKey > 0 Then
				dvApprovers.RowFilter = "UserKey = " & mlApprovedByKey
			End If
			If e.GetBodyFromPage(s.CompanyKey, "purchasing", u.BuildLink("email_po.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=1&PurchaseOrderKey=" & mlPurchaseOrderKey, False), False, True) Then
				For Each oRow As DataRowView In dvApprovers
					e.AddTo(u.OverrideNull(oRow("Email")), u.OverrideNull(oRow("UserName")))
				Next
				e.Subject = "A Purchase Order has been sent to you for review"
				e.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@po-notify.example"))
				e.SendMail("", "", 0)
			End If

		End Sub

		''' <summary>
		''' Returns an approved order to status 1 only when nothing is applied or billed; the
		''' database may still refuse with -2 or -1. On success the revision in memory rises by one,
		''' for example from 2 to 3, without a reload.
		''' </summary>
		Private Sub Unapprove()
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
					f.LogEvent(s, "Purchase Order", mlPurchaseOrderKey, "Unapproved", 0, "Purchase Order " & msPurchaseOrderNumber & " was unapproved", msPurchaseOrderNumber, msVendorID, 0)
					miStatus = 1
					mlRevision += 1
				End If
			End If

		End Sub

		Private Sub Close()

			d.RemoveParameters(False)
			d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey), 0, 0)
			d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
			d.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
			d.ExecNonQuery("sptPurchaseOrderClose")

			' The order is marked closed and the event logged without checking the procedure's
			' return value.
			miClosed = 1

			f.LogEvent(s, "Purchase Order", mlPurchaseOrderKey, "Closed", 0, "Purchase Order " & msPurchaseOrderNumber & " was closed", msPurchaseOrderNumber, "", 0)

			Dim lVoucherKey As Int64 = u.OverrideNull(d.GetParameterValue("@VoucherKey"), 0)
			If lVoucherKey > 0 And s.Right("purch_editvoucher") Then
				AddScript("voucher_open", "VoucherOpen(" & lVoucherKey & ");")
			End If

		End Sub

		''' <summary>
		''' Runs the purchase order report for this one order with the chosen print option.
		''' </summary>
		Private Sub Print()
			AddParam("PurchaseOrderKeys", CStr(mlPurchaseOrderKey))
			AddParam("PrintOption", CStr(miPrintOption))
			RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.PurchasingPurchaseOrder, True, Nothing)
		End Sub

		''' <summary>
		''' Clears the closed flag through sptPurchaseOrderChangeClose and logs the reopening.
		''' </summary>
		Private Sub Reopen()

			d.RemoveParameters(False)
			d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, mlPurchaseOrderKey, 0, 0)
			d.AddParameter("@Closed", 0, 0, 0)
			d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
			d.ExecNonQuery("sptPurchaseOrderChangeClose")

			miClosed = 0
			f.LogEvent(s, "Purchase Order", mlPurchaseOrderKey, "Reopened", 0, "Purchase Order " & msPurchaseOrderNumber & " was reopened", msPurchaseOrderNumber, "", 0)

		End Sub

		''' <summary>
		''' Records the current user as the last updater of this order within the session company.
		''' </summary>
		Private Sub SetLastUpdateBy()
			d.RemoveParameters(False)
			d.ExecNonQuery(CommandType.Text, "Update tPurchaseOrder Set LastUpdateBy = " & s.UserKey & " Where CompanyKey = " & s.CompanyKey & " And PurchaseOrderKey = " & mlPurchaseOrderKey, True)
		End Sub

#End Region

#Region " Public Dropdown Functions "

		''' <summary>
		''' Builds the type list with the current type preselected.
		''' </summary>
		Protected Function PurchaseOrderTypeDD() As String
			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
			d.AddParameter("@PurchaseOrderTypeKey", mlPurchaseOrderTypeKey, 0, 0)
			Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptPurchaseOrderTypeGetList"), "PurchaseOrderTypeName", "PurchaseOrderTypeKey", "", ""), mlPurchaseOrderTypeKey)
		End Function

		''' <summary>
		''' Builds the standard text list for the given text type, with SetKey preselected.
		''' </summary>
		Protected Function StandardTextDD(ByVal sTextType As String, ByVal SetKey As Int64) As String
			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
			d.AddParameter("@Type", SqlDbType.VarChar, 50, sTextType, 0, 0)
			d.AddParameter("@StandardTextKey", SetKey, 0, 0)
			Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptStandardTextGetDD"), "TextName", "StandardTextKey", "", ""), SetKey)
		End Function

		''' <summary>
		''' Any status outside 1 to 4 leaves the result as Nothing.
		''' </summary>
		Public Function StatusName() As String
			Select Case miStatus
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

		''' <summary>
		''' Lists the approvers whose limit covers the net amount for this GL company. The empty
		''' first option posts back as 0, which means anyone approved for the limit.
		''' </summary>
		Public Function ApproverDD() As String
			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
			d.AddParameter("@OrderAmount", SqlDbType.Money, mcNetAmount)
			d.AddParameter("@Type", 0, 0, 0)
			d.AddParameter("@UserKey", mlApprovedByKey, 0, 0)
			d.AddParameter("@GLCompanyKey", mlGLCompanyKey, 0, 0)
			Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptPurchaseOrderGetApproverList"), "UserName", "UserKey", "Anyone approved for this limit", ""), mlApprovedByKey)
		End Function

		Protected Function SalesTaxDD() As String
			Return f.GetSalesTaxDD(s.CompanyKey, 1, "", mlSalesTaxKey)
		End Function

		Protected Function SalesTax2DD() As String
			Return f.GetSalesTaxDD(s.CompanyKey, 1, "", mlSalesTax2Key)
		End Function

		Protected Function GLCompanyDD() As String
			Return f.GetGLCompanyDD(s, 1, "", mlGLCompanyKey, False)
		End Function

		''' <summary>
		''' The empty first option posts back as 0, which keeps the company's default address.
		''' </summary>
		Protected Function AddressDD() As String
			Dim sList As String = String.Empty
			sList = "<option value=''>Use Company's Default Address</option>"
			sList &= f.GetAddressDD(mlCompanyAddressKey, s.CompanyKey, "", "", 0, False)
			Return sList

		End Function

		Protected Function PrintOptionDD() As String
			Return u.DDSetSelected("<option value='1'>All Lines</option><option value='2'>Open lines Only</option>", miPrintOption)
		End Function

#End Region

#Region " Custom Field Functions "

		''' <summary>
		''' A saved field set key loads the stored custom values. Without one, the field set comes
		''' from the type's HeaderFieldSetKey, and with no type no field set is chosen before
		''' GetData.
		''' </summary>
		Private Sub LoadCF()
			moCF.Session = s
			If mlCustomFieldKey = 0 Then
				If mlPurchaseOrderTypeKey > 0 Then
					d.RemoveParameters(False)
					d.AddParameter("@PurchaseOrderTypeKey", SqlDbType.Int, mlPurchaseOrderTypeKey)
					Dim oPDType As DataRow = d.ExecuteDataRow("sptPurchaseOrderTypeGet")
					moCF.FieldSetKey = u.OverrideNull(oPDType("HeaderFieldSetKey"), 0)
				End If
			Else
				moCF.ObjectFieldSetKey = mlCustomFieldKey
			End If
			moCF.GetData()
		End Sub

		''' <summary>
		''' Saves the posted custom fields. The first time a field set is created for this order,
		''' its new key and the current user are written to the order row. Failures are appended to
		''' the page errors.
		''' </summary>
		Private Sub UpdateCF()
			Dim bNewCF As Boolean
			If mlCustomFieldKey = 0 Then bNewCF = True
			If moCF.UpdateFromForm(False, True) Then
				mlCustomFieldKey = moCF.ObjectFieldSetKey
				If bNewCF Then
					d.RemoveParameters(False)
					' Runs only for a new field set; later saves reuse the key already stored on
					' the order.
					d.ExecNonQuery(CommandType.Text, "Update tPurchaseOrder Set CustomFieldKey = " & mlCustomFieldKey & ", LastUpdateBy = " & s.UserKey & " Where PurchaseOrderKey = " & mlPurchaseOrderKey, True)
				End If
			Else
				AppendError(moCF.ErrorString)
			End If
		End Sub

#End Region

#Region " Standard Text "

		''' <summary>
		''' Replaces the header and footer text keys with the new type's standard text. They stay 0
		''' unless exactly one type row comes back.
		''' </summary>
		Private Sub SetStandardTextDD()
			d.RemoveParameters(False)
			d.AddParameter("@PurchaseOrderTypeKey", mlPurchaseOrderTypeKey, 0, 0)
			Dim oView As DataView = d.ExecuteDataView("sptPurchaseOrderTypeGet")

			mlHeaderTextKey = 0
			mlFooterTextKey = 0
			If oView.Table.Rows.Count = 1 Then
				mlHeaderTextKey = u.OverrideNull(oView.Table.Rows(0)("StandardHeaderTextKey"), 0)
				mlFooterTextKey = u.OverrideNull(oView.Table.Rows(0)("StandardFooterTextKey"), 0)
			End If

		End Sub

#End Region

	End Class

End Namespace
