' Edits the line items of one purchase order and drives the order's approval, closing, prebilling
' and printing from the same page. Page_Load always runs GetPOData first, because ClearForm, the
' button rules and the approval checks all read the header fields it fills. On a postback,
' ReadForm copies the posted values into the shared m-prefixed fields, and then the posted command
' picks one action. Insert and Update validate through ValidateForm and ProjectValidations, write
' the line, save its sales taxes and reload it with GetData. Hidden fields written at the end of
' Page_Load carry the add mode, keys, markup mode and tax keys to the next postback, where
' ReadForm reads them back.
#Region " Imports "

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports GALTEVIO.Framework

#End Region

Namespace Purchasing

	''' <summary>
	''' Holds one order line, its order's header values and the sales-tax state in fields that
	''' nearly every method reads and overwrites, so the order in which Page_Load calls them decides
	''' which values end up on the form.
	''' </summary>
	Public Class po_detail
		Inherits GALTEVIO.Framework.ReportPage

#Region " Web Form Designer Generated Code "

		'This call is required by the Web Form Designer.
		<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

		End Sub 'InitializeComponent

		'NOTE: The following procedure is required by the Web Form Designer
		'It can be modified using the Web Form Designer.  
		'Do not modify it using the code editor.
		Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
			'CODEGEN: This method call is required by the Web Form Designer
			'Do not modify it using the code editor.
			InitializeComponent()
		End Sub

#End Region

#Region " Declarations "

		'--- PurchaseOrderDetail Table
		Protected mlPurchaseOrderDetailKey As Long
		''' <summary>
		''' Comes from the query string; when it is zero, Page_Load redirects to po.aspx before any
		''' data is read.
		''' </summary>
		Protected mlPurchaseOrderKey As Long
		Protected mlLineNumber As Long
		Protected msLinkID As String
		Protected mlProjectKey As Long
		Protected mlTaskKey As Long
		Protected mlClassKey As Long
		Protected msShortDescription As String
		Protected msLongDescription As String
		Protected mlItemKey As Long
		Protected mdQuantity As Double
		Protected mcUnitCost As Double
		Protected msUnitDescription As String
		Protected mcTotalCost As Double
		Protected mdUnitRate As Double
		Protected miBillable As Integer
		Protected mdMarkup As Double
		Protected mcBillableCost As Double
		Protected mcAppliedCost As Double
		Protected mcOriginalCost As Double
		Protected mlMakeGoodDetailKey As Long
		Protected mlSpecSheetKey As Long
		Protected mlCustomFieldKey As Long
		Protected mlQuoteReplyDetailKey As Long
		Protected mlInvoiceLineKey As Long
		Protected mdteApprovedDate As String
		Protected mlApprovedByKey As Long
		Protected msApprovalComments As String
		''' <summary>
		''' Header status filled by GetPOData. Approve sets it to 4, SubmitForApproval to 2 and
		''' Unapprove to 1. Below 4, the page shows the standard edit buttons; at 4, buttons depend
		''' on rights and on applied or billed amounts.
		''' </summary>
		Protected miStatus As Integer
		Protected miClosed As Integer

		'--- Supporting Lookup Fields
		Protected msProjectNumber As String
		Protected msTaskID As String
		Protected msItemID As String
		Protected msClassID As String
		Protected mlLineCount As Long
		Protected mlPurchaseOrderTypeKey As Long
		Protected mlFieldSetKey As Long
		Protected msFieldSetName As String

		'--- Supporting Header Fields
		Protected msPurchaseOrderNumber As String
		Protected miHeaderStatus As Integer
		Protected miHeaderClosed As Integer
		Protected miPrinted As Integer
		Protected miPrintOption As Integer
		Protected miDownloaded As Integer
		Protected mcNetAmount As Double
		Protected mcGrossAmount As Double
		Protected mcAppliedNet As Double
		Protected mcAmountBilled As Double
		''' <summary>
		''' Line-level applied cost and amount billed, filled by GetData; both must be zero for Save
		''' and Delete to be offered on an approved order.
		''' </summary>
		Protected mcLineAppliedNet As Double
		Protected mcLineAmountBilled As Double
		''' <summary>
		''' ClearForm copies it from the header's GetMarkupFrom. A value of 2 takes the header
		''' markup. A value of 4 on a unit-rate item derives the markup from the rate instead of the
		''' rate from the markup.
		''' </summary>
		Protected miMarkupMode As Short
		Protected msInvoiceNumber As String
		Protected mlInvoiceKey As Long
		Protected mlHeaderProjectKey As Long
		Protected mlCompanyKey As Long
		''' <summary>
		''' Defaults to 2 when the header value is null, which makes ClearForm use mdHeaderMarkup.
		''' </summary>
		Protected miHeaderGetMarkupFrom As Short
		Protected mdHeaderMarkup As Double

		Protected PageList As GALTEVIO.Framework.Controls.DataGrid
		Protected moCF As New GALTEVIO.Framework.Controls.CustomFields
		Protected msCustomFields As String
		Protected miBilled As Short
		''' <summary>
		''' The first field is read from the order header and the second from the current line; the
		''' zero checks on them gate the Close PO, Prebill, Close Line and Unapprove actions.
		''' </summary>
		Protected miBillingDetailPO As Short
		Protected miBillingDetailPOD As Short
		Protected miBillingID As Long
		Protected miLineClosed As Short
		Protected WarningBox As System.Web.UI.HtmlControls.HtmlGenericControl
		Protected miTaxable, miTaxable2 As Integer
		Protected mlOfficeKey As Long
		Protected msOfficeName As String
		Protected mbLockOffice As Boolean
		Protected mbSelectUpdateLock As Boolean

		Protected mlDepartmentKey As Long
		Protected msDepartmentName As String
		Protected ProjectRow As System.Data.DataRow
		Protected PreferenceRow As System.Data.DataRow
		Protected miIOClientLink As Integer
		Protected miBCClientLink As Integer
		Protected mlHeaderGLCompanyKey As Long

		Protected ItemRow As System.Data.DataRow
		''' <summary>
		''' Set only by GetItemDefaults from the item row, so GetMarkup sees 1 only when
		''' GetItemDefaults ran earlier in the same request, as in the GetMarkupI command.
		''' </summary>
		Protected miUseUnitRate As Short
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
		''' Pipe-separated list of extra sales tax keys for the line, for example "5|9"; it is
		''' rebuilt from the database by GetOtherSalesTaxes and posted back as SalesTaxKeys.
		''' </summary>
		Protected msSalesTaxKeys As String = ""
		Protected mdvSalesTax As DataView
		Protected rSalesTax As DataRowView

#End Region

		Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
			' The page keys come from the query string; a missing key falls back to 0, and a zero
			' PurchaseOrderKey redirects before GetPOData runs.
			DualModeQS = True
			InitPage("purch_editpo")

			miTaskLookupRestrict = GALTEVIO.Framework.TaskRestriction.Active

			moCF.Session = s
			mlPurchaseOrderDetailKey = u.OverrideBlank(QS("PurchaseOrderDetailKey"), 0)
			mlPurchaseOrderKey = u.OverrideBlank(QS("PurchaseOrderKey"), 0)
			mlCompanyKey = s.CompanyKey

			PreferenceRow = f.GetPreferenceRow(s.CompanyKey)
			miIOClientLink = u.OverrideNull(PreferenceRow("IOClientLink"), 0)
			miBCClientLink = u.OverrideNull(PreferenceRow("BCClientLink"), 0)

			' The listing link points back to this page for the same order, so Cancel and a
			' successful Delete return to the order's line list rather than to another page.
			msListingPage = u.BuildLink("po_detail.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey)
			If mlPurchaseOrderKey = 0 Then Response.Redirect("po.aspx")
			' Must run before the branch below: ClearForm needs the line count, header project and
			' markup source, and GetPOData also seeds the project, task, item, class and
			' description that a new line starts with.
			GetPOData()

			If IsPostBack = False Then

				If mlPurchaseOrderDetailKey = 0 Then
					ClearForm()
					mbAddMode = True
					' On first load of a new line, the item ID comes from the header seeded by
					' GetPOData, so the item's cost, unit and tax defaults fill the blank line.
					If msItemID.Length > 0 Then GetItemDefaults()
				Else
					GetData()
					LoadCF()
					If ProjectLocked() = False Then SetFocus("ProjectNumber")
					mbAddMode = False
				End If

			Else

				' ReadForm replaces the header-seeded project, task and item values with what was
				' posted, so every command below works on the user's input.
				ReadForm()
				LoadCF()

				Select Case msCommandButton
					Case "Save"
						' The project rollup follows only an insert; Update does not trigger it.
						If mbAddMode Then
							Insert()
							ProjectRollup()
						Else
							Update()
						End If
						' Custom fields are saved only after the line itself saved cleanly,
						' because UpdateCF may need the new line key that Insert just set.
						If u.ErrorCount = 0 Then UpdateCF()
						' After a successful save, the form resets to add the next line, and the
						' header is re-read so LineCount, and with it the next line number,
						' includes the saved line.
						If u.ErrorCount = 0 Then
							ClearForm()
							mbAddMode = True
							GetPOData()
						End If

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

					' "P" makes ProjectValidations copy the office, class and billable flag from
					' the chosen project; the task and item variants keep the values already on
					' the form.
					Case "GetMarkupP"
						GetMarkup("P")
						' The injected script recomputes the client-side taxes from the new
						' TotalCost after the server changed the markup or the cost.
						AddScript("GetOtherSalesTaxes", "RefreshTaxes(document.forms[0].TotalCost.value,0);")
						If ProjectLocked() = False Then SetFocus("ProjectNumber")
					Case "GetMarkupT"
						GetMarkup()
						AddScript("GetOtherSalesTaxes", "RefreshTaxes(document.forms[0].TotalCost.value,0);")
						SetFocus("TaskID")
					' GetItemDefaults runs first so that the item's unit cost and UseUnitRate flag
					' are set before GetMarkup chooses between rate-driven and markup-driven
					' pricing.
					Case "GetMarkupI"
						GetItemDefaults()
						GetMarkup()
						AddScript("GetOtherSalesTaxes", "RefreshTaxes(document.forms[0].TotalCost.value,0);")
						SetFocus("ItemID")

					Case "Approve"
						Approve()

					Case "SubmitForApproval"
						SubmitForApproval()

					' After reopening or closing, the form clears into add mode, so the status
					' change shows in the grid and not on the form.
					Case "Open Line"
						Reopen()
						mbAddMode = True
						ClearForm()

					Case "Close Line"
						CloseLine()
						mbAddMode = True
						ClearForm()

					Case "Prebill"
						Prebill()

					Case "PrebillLine"
						PrebillLine()

					Case "Close"
						Close()

					Case "Unapprove"
						Unapprove()

					Case "Print"
						Print()

					Case "Copy Line"
						' The copy returns 0 when no new key came back; only a positive key
						' triggers the header stamp and the redirect that opens the copied line.
						Dim lPurchaseOrderDetailKeyTemp As Long = CopyLine()
						If lPurchaseOrderDetailKeyTemp > 0 Then
							SetLastUpdateBy()
							Response.Redirect(u.BuildLink("po_detail.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey & "&PurchaseOrderDetailKey=" & lPurchaseOrderDetailKeyTemp))
						End If

					Case "GetOtherSalesTaxes"
						' Passing 1 filters the tax list to the keys the popup posted in
						' SalesTaxKeys instead of rebuilding the keys from the saved rows.
						GetOtherSalesTaxes(1)
						AddScript("GetOtherSalesTaxes", "RefreshTaxes(document.forms[0].TotalCost.value,0);")
				End Select

			End If

			' Runs after the command so the grid reflects any insert, delete or close done in this
			' request.
			GetList()
			msCustomFields = moCF.RenderForInput()

			'---- FORM TABS ------------------------------------------------------------

			With ctlFormTabs
				.Theme = mlTheme
				.CCSection = GALTEVIO.Framework.Controls.CCSection.Purchasing
				.AddCrumb("Edit PO (" & msPurchaseOrderNumber & ")")
				.AddTab("PO Info", u.BuildLink("po_header.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey), 80, False)
				.AddTab("Address / Instructions", u.BuildLink("po_headeraddr.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey), 80, False)
				.AddSelectedTab("Line Items", 80)
				.AddTab("Vendor Invoices", u.BuildLink("po_voucher.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey), 80, False)
				' Unapproved orders (status below 4) offer Approve or Submit; approved orders
				' offer Unapprove, Close, Prebill and Prebill Line, each only while nothing has
				' been billed or applied.
				If miStatus < 4 Then
					' Approve is offered only when the order total fits the user's purchase limit
					' and the user is already recorded as the approver; otherwise, statuses 1 and
					' 3 can be submitted.
					If mcNetAmount <= s.POLimit And mlApprovedByKey = s.UserKey Then
						.AddAction("Approve", "Submit('Approve');")
					Else
						If miStatus = 1 Or miStatus = 3 Then .AddAction("Submit for Approval", "Submit('SubmitForApproval');")
					End If
				Else
					If s.Right("accteditanytime") And mcAppliedNet = 0 And mcAmountBilled = 0 And miBilled = 0 And miBillingDetailPO = 0 Then
						.AddAction("Unapprove", "Submit('Unapprove');")
					End If
					If miClosed = 0 And miBillingDetailPO = 0 And miStatus = 4 Then
						.AddAction("Close PO", "Submit('Close');")
					End If
					If s.Right("billingeditinvoice") And mlHeaderProjectKey > 0 And miBilled = 0 And miBillingDetailPO = 0 And mcAppliedNet = 0 Then
						.AddAction("Prebill Order", "Submit('Prebill');")
					End If
					' Prebill Line is a form button, not a menu action, and needs a saved line
					' that has no invoice line, no applied cost and no billing detail.
					If s.Right("billingeditinvoice") And mlPurchaseOrderDetailKey > 0 And mlInvoiceLineKey = 0 And mcAppliedNet = 0 And miBillingDetailPOD = 0 Then
						ctlFormButtons.AddButton("Prebill Line", "Button", "Button", "Submit('PrebillLine');")
					End If
				End If
				.AddAction("Print", "Submit('Print');")
			End With

			'---------------------------------------------------------------------------

			If mlProjectKey > 0 Or msProjectNumber <> "" Then mbLockOffice = True

			' Below status 4, the standard buttons apply. On an approved order with a line
			' selected, the line's closed flag, the accteditanytime right and its applied or
			' billed amounts decide which buttons appear and whether mbSelectUpdateLock is set.
			If miStatus < 4 Then
				ctlFormButtons.AddStandardButtons(mbAddMode)
				If mbAddMode = False Then
					ctlFormButtons.AddButton("Copy Line")
				End If
			Else
				If mlPurchaseOrderDetailKey > 0 Then
					' On an open line, full editing with the lock off needs the right plus zero
					' applied and billed amounts; otherwise, the line is locked and only New or
					' Close Line remain.
					If miLineClosed = 0 Then
						If s.Right("accteditanytime") Then
							If mcLineAppliedNet = 0 And mcLineAmountBilled = 0 Then
								mbSelectUpdateLock = False
								ctlFormButtons.AddButton(" Save ")
								ctlFormButtons.AddButton("Cancel")
								ctlFormButtons.AddButton("New")
								ctlFormButtons.AddButton("Delete")
								If miBillingDetailPOD = 0 Then ctlFormButtons.AddButton("Close Line")
							Else
								mbSelectUpdateLock = True
								ctlFormButtons.AddButton("New")
								If miBillingDetailPOD = 0 Then ctlFormButtons.AddButton("Close Line")
							End If
						Else
							mbSelectUpdateLock = True
							If miBillingDetailPOD = 0 Then ctlFormButtons.AddButton("Close Line")
						End If
					Else
						' A closed line can still be saved by a user with the right, but the lock
						' stays on when amounts are applied or billed, and Open Line is always
						' offered.
						If s.Right("accteditanytime") Then
							If mcLineAppliedNet = 0 And mcLineAmountBilled = 0 Then
								ctlFormButtons.AddButton(" Save ")
								ctlFormButtons.AddButton("Cancel")
								mbSelectUpdateLock = False
								ctlFormButtons.AddButton("New")
								ctlFormButtons.AddButton("Delete")
								ctlFormButtons.AddButton("Open Line")
							Else
								ctlFormButtons.AddButton(" Save ")
								ctlFormButtons.AddButton("Cancel")
								mbSelectUpdateLock = True
								ctlFormButtons.AddButton("Open Line")
							End If
						Else
							mbSelectUpdateLock = True
							ctlFormButtons.AddButton("Open Line")
						End If
					End If
				Else
					' With no line selected on an approved order, new lines can be added only by
					' users with the right and only while the order is not closed.
					If s.Right("accteditanytime") Then
						If miClosed = 0 Then
							ctlFormButtons.AddStandardButtons(mbAddMode)
							If mbAddMode = False Then
								ctlFormButtons.AddButton("Copy Line")
							End If
						End If
					End If
					mbSelectUpdateLock = False
				End If
			End If

			AddSecondButton()

			' These hidden fields are the page's state across postbacks; ReadForm reads AddMode,
			' SelectUpdateLock, LineNumber, CustomFieldKey, MarkupMode, the billing values and
			' SalesTaxKeys back from them.
			AddField("AddMode", mbAddMode)
			AddField("PurchaseOrderDetailKey", mlPurchaseOrderDetailKey)
			AddField("PurchaseOrderKey", mlPurchaseOrderKey)
			AddField("LineNumber", mlLineNumber)
			AddField("CustomFieldKey", mlCustomFieldKey)

			'--- Values (not part of the table)
			AddField("MarkupMode", miMarkupMode)
			AddField("BillingDetailPO", miBillingDetailPO)
			AddField("BillingDetailPOD", miBillingDetailPOD)
			AddField("BillingID", miBillingID)
			AddField("SelectUpdateLock", mbSelectUpdateLock)
			'--------------------

			If mbAddMode = False Then
				AddField("FieldSetKey", mlFieldSetKey)
				AddField("FieldSetName", msFieldSetName)
			End If
			' The office goes out as hidden fields only when it is locked to a project.
			If (mbLockOffice) Then
				AddField("OfficeKey", mlOfficeKey)
				AddField("OfficeName", msOfficeName)
			End If

			' Added only for approved orders (status 4).
			If miStatus = 4 Then AddField("noprompt", 1)
			AddField("SalesTaxKey", mlSalesTaxKey)
			AddField("SalesTax2Key", mlSalesTax2Key)
			AddField("SalesTaxKeys", msSalesTaxKeys)
			AddField("GLCompanyKey", mlHeaderGLCompanyKey)
		End Sub

		Protected Function OfficeDD() As String
			Return f.GetOfficeDD(s, 1, "", mlOfficeKey, mlHeaderGLCompanyKey, "transactions")
		End Function
		Protected Function DepartmentDD() As String
			Return f.GetDepartmentDD(s.CompanyKey, 1, "", mlDepartmentKey)
		End Function

		''' <summary>
		''' Resets the line fields for a new entry. It depends on header values already loaded by
		''' GetPOData and keeps the header-seeded project, task, item, class and description.
		''' </summary>
		Private Sub ClearForm()

			mlPurchaseOrderDetailKey = 0
			mlLineNumber = (mlLineCount + 1)

			msLinkID = Nothing
			msLongDescription = Nothing
			mdQuantity = 0
			mcUnitCost = 0
			mdUnitRate = 0
			msUnitDescription = "Each"
			mcTotalCost = 0
			miBillable = 0
			' The billable flag starts as 1 only when the header project exists and is not marked
			' NonBillable; with no header project, it stays 0.
			If mlHeaderProjectKey > 0 Then
				mbLockOffice = True
				row = f.GetProjectRow(mlHeaderProjectKey)
				If row Is Nothing = False Then
					If u.OverrideNull(row("NonBillable"), 0) = 0 Then miBillable = 1
				End If
			End If
			mdMarkup = 0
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

			SetDefaultFS()
			msFieldSetName = ""
			miLineClosed = 0

			' The department is kept when a header item ID is present, so a department set from
			' that item by GetItemDefaults survives the reset.
			If msItemID.Length = 0 Then mlDepartmentKey = 0

			' Mode 2 copies the header markup directly; any other mode looks up a markup for the
			' header project, task and item.
			miMarkupMode = miHeaderGetMarkupFrom
			If miMarkupMode <> 2 Then
				mdMarkup = f.GetPurchaseMarkup(mlCompanyKey, mlHeaderProjectKey, msTaskID, msItemID, 0)
			Else
				mdMarkup = mdHeaderMarkup
			End If

			' A zero object key, combined with mlCustomFieldKey reset to 0 above, makes LoadCF
			' load an empty field set for a new line.
			moCF.ObjectFieldSetKey = 0
			LoadCF()

			SetFocus("FieldSetKey")

			miTaxable = 0
			miTaxable2 = 0
			mcSalesTax1Amount = 0
			mcSalesTax2Amount = 0
			msSalesTaxKeys = ""
			mdvSalesTax = Nothing
			miBillingDetailPOD = 0
			miBillingID = 0

		End Sub

		''' <summary>
		''' Copies every posted input into the fields. Numeric inputs carry an error message and a
		''' precision of 3, 4 or 2, matching the precision GetData uses when loading.
		''' </summary>
		Private Sub ReadForm()

			GetButton("Save")

			'--- General
			mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False)
			mbSelectUpdateLock = u.OverrideBlank(Request.Form("SelectUpdateLock"), False)
			' The office is read from the form only while mbLockOffice is False; otherwise, the
			' project office loaded by GetPOData stays.
			If mbLockOffice = False Then
				mlOfficeKey = u.OverrideBlank(Request.Form("OfficeKey"), 0)
				msOfficeName = u.OverrideBlank(Request.Form("OfficeName"), "")
			End If
			mlDepartmentKey = u.OverrideBlank(Request.Form("DepartmentKey"), 0)
			mlLineNumber = u.OverrideBlank(Request.Form("LineNumber"), 0)
			msProjectNumber = u.OverrideBlank(Request.Form("ProjectNumber"))
			msTaskID = u.OverrideBlank(Request.Form("TaskID"))
			msItemID = u.OverrideBlank(Request.Form("ItemID"))
			msClassID = u.OverrideBlank(Request.Form("ClassID"))
			msShortDescription = u.OverrideBlank(Request.Form("ShortDescription"), "")
			msLongDescription = u.OverrideBlank(Request.Form("LongDescription"), "")
			mdQuantity = u.OverrideBlank(Request.Form("Quantity"), 0, "The Quantity is not a valid number", 3)
			mcUnitCost = u.OverrideBlank(Request.Form("UnitCost"), 0, "The Unit Cost is not a valid number", 4)
			msUnitDescription = u.OverrideBlank(Request.Form("UnitDescription"), "")
			mcTotalCost = u.OverrideBlank(Request.Form("TotalCost"), 0, "The Net Cost is not a valid number", 2)
			mdUnitRate = u.OverrideBlank(Request.Form("UnitRate"), 0, "The Unit Rate is not a valid number", 4)
			miBillable = u.CheckBoxDBVal(Request.Form("Billable"))
			mdMarkup = u.OverrideBlank(Request.Form("Markup"), 0, "The Markup is not a valid number", 4)
			mcBillableCost = u.OverrideBlank(Request.Form("BillableCost"), 0, "The Gross Amount is not a valid number", 2)

			mlCustomFieldKey = u.OverrideBlank(Request.Form("CustomFieldKey"), 0)
			mlFieldSetKey = u.OverrideBlank(Request.Form("FieldSetKey"), 0)
			msFieldSetName = u.OverrideBlank(Request.Form("FieldSetName"))
			' A missing MarkupMode falls back to 2, the same default GetPOData uses for the header
			' markup source.
			miMarkupMode = u.OverrideBlank(Request.Form("MarkupMode"), 2)

			miTaxable = u.OverrideBlank(Request.Form("Taxable"), 0)
			miTaxable2 = u.OverrideBlank(Request.Form("Taxable2"), 0)
			miBillingDetailPO = u.OverrideBlank(Request.Form("BillingDetailPO"), 0)
			miBillingDetailPOD = u.OverrideBlank(Request.Form("BillingDetailPOD"), 0)
			miBillingID = u.OverrideBlank(Request.Form("BillingID"), 0)
			' A tax amount counts only when its taxable flag is 1; otherwise, it is forced to 0,
			' so SaveAllSalesTaxes adds nothing for that tax.
			If miTaxable = 1 Then
				mcSalesTax1Amount = u.OverrideBlank(Request.Form("SalesTax1Amount"), 0, msSalesTax1Name & " is not a valid number", 2)
			Else
				mcSalesTax1Amount = 0
			End If
			If miTaxable2 = 1 Then
				mcSalesTax2Amount = u.OverrideBlank(Request.Form("SalesTax2Amount"), 0, msSalesTax2Name & " is not a valid number", 2)
			Else
				mcSalesTax2Amount = 0
			End If
			msSalesTaxKeys = u.OverrideBlank(Request.Form("SalesTaxKeys"), "")
			mbSelectUpdateLock = u.OverrideBlank(Request.Form("SelectUpdateLock"), False)

		End Sub

		''' <summary>
		''' Checks the posted line and resolves the project, task, item and class keys. Insert and
		''' Update rely on those keys, so they write only when this returns True.
		''' </summary>
		Private Function ValidateForm() As Boolean

			' Runs first because the task check below needs mlProjectKey; it also adds its own
			' errors for an invalid project.
			ProjectValidations()


			''-----
			If msProjectNumber.Length > 0 Then
				' With a project but no task, the task key is cleared, and a task is demanded only
				' when the company both uses and requires tasks.
				If msTaskID.Length = 0 Then
					mlTaskKey = 0
					If s.UseTasks And s.RequireTasks Then
						u.ErrorAdd("A Task ID is required with a Project Number")
					End If
				Else
					If mbSelectUpdateLock = False Then
						' Unlocked lines use the percent-complete check, which returns a negative
						' code per failure: -1 invalid, -2 charging a completed task, -3 changing
						' a line on a completed task. Every failure resets the key to 0.
						mlTaskKey = f.ValidTaskIDPercentComplete("tPurchaseOrderDetail", mlPurchaseOrderDetailKey, "", mlProjectKey, msTaskID, s.UserKey)
						If mlTaskKey <= 0 Then
							Select Case mlTaskKey
								Case -1
									u.ErrorAdd("The Task ID is invalid")
								Case -2
									u.ErrorAdd("The task is 100% complete and you do not have the rights to charge completed tasks.")
								Case -3
									u.ErrorAdd("The previous task is 100% complete and you do not have the rights to modify completed tasks.")
								Case Else
									u.ErrorAdd("The Task ID is invalid")
							End Select
							mlTaskKey = 0
						End If
					Else
						' Locked lines only check that the task belongs to the project and is
						' active.
						mlTaskKey = f.ValidTask(mlProjectKey, msTaskID, GALTEVIO.Framework.TaskRestriction.Active)
						If mlTaskKey = 0 Then u.ErrorAdd("The Task ID is invalid for this project")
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

			If msItemID.Length > 0 Then
				mlItemKey = f.ValidItemID(s.CompanyKey, msItemID, GALTEVIO.Framework.ItemType.Billing)
				If mlItemKey = 0 Then u.ErrorAdd("The Item ID is invalid")
			Else
				If s.RequireItems Then u.ErrorAdd("An Item ID is required")
			End If

			If msClassID.Length > 0 Then
				mlClassKey = f.ValidClassID(s.CompanyKey, msClassID)
				If mlClassKey = 0 Then u.ErrorAdd("The Class ID is invalid")
			Else
				If s.RequireClasses Then u.ErrorAdd("A Class is required")
			End If

			u.Required(msShortDescription, "A Description is required")

			' On failure, the custom-field input is still saved through UpdateCF so it is not
			' lost, and the caller skips the database write.
			If u.ErrorCount > 0 Then
				UpdateCF()
				Return False
			Else
				Return True
			End If

		End Function

		Private Sub Cancel()
			Response.Redirect(msListingPage)
		End Sub

		''' <summary>
		''' Loads one line by key into the fields, including its applied and billed amounts and its
		''' tax amounts; when no row is found, the form is cleared instead.
		''' </summary>
		Private Sub GetData()

			d.RemoveParameters()
			d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, mlPurchaseOrderDetailKey)
			row = d.ExecuteDataRow("sptPurchaseOrderDetailGet")

			If d.Populated Then

				mlPurchaseOrderDetailKey = u.OverrideNull(row("PurchaseOrderDetailKey"), 0)
				mlPurchaseOrderKey = u.OverrideNull(row("PurchaseOrderKey"), 0)
				mlLineNumber = u.OverrideNull(row("LineNumber"), 0)
				msLinkID = u.OverrideNull(row("LinkID"), "")
				msProjectNumber = u.OverrideNull(row("ProjectNumber"))
				msTaskID = u.OverrideNull(row("TaskID"))
				msItemID = u.OverrideNull(row("ItemID"))
				msClassID = u.OverrideNull(row("ClassID"))
				msShortDescription = u.OverrideNull(row("ShortDescription"), "")
				msLongDescription = u.OverrideNull(row("LongDescription"), "")
				mdQuantity = u.OverrideNull(row("Quantity"), 0, 3)
				mcUnitCost = u.OverrideNull(row("UnitCost"), 0, 4)
				msUnitDescription = u.OverrideNull(row("UnitDescription"), "")
				mcTotalCost = u.OverrideNull(row("TotalCost"), 0, 2)
				mdUnitRate = u.OverrideNull(row("UnitRate"), 0, 4)
				miBillable = u.OverrideNull(row("Billable"), 0)
				mdMarkup = u.OverrideNull(row("Markup"), 0, 4)
				mcBillableCost = u.OverrideNull(row("BillableCost"), 0, 2)
				mlCustomFieldKey = u.OverrideNull(row("CustomFieldKey"), 0)
				mlQuoteReplyDetailKey = u.OverrideNull(row("QuoteReplyDetailKey"), 0)
				mlInvoiceLineKey = u.OverrideNull(row("InvoiceLineKey"), 0)
				' The line's AppliedCost feeds mcLineAppliedNet, which the button rules use,
				' rather than mcAppliedCost.
				mcLineAppliedNet = u.OverrideNull(row("AppliedCost"), 0, 2)
				mcLineAmountBilled = u.OverrideNull(row("AmountBilled"), 0, 2)
				msInvoiceNumber = u.OverrideNull(row("InvoiceNumber"))
				mlInvoiceKey = u.OverrideNull(row("InvoiceKey"), 0)
				' A null field set name becomes "General", which LoadCF treats as having no
				' order-type field set.
				msFieldSetName = u.OverrideNull(row("FieldSetName"), "General")
				miLineClosed = u.OverrideNull(row("Closed"), 0)
				miTaxable = u.OverrideNull(row("Taxable"), 0)
				miTaxable2 = u.OverrideNull(row("Taxable2"), 0)
				miBillingDetailPOD = u.OverrideNull(row("BillingDetail"), 0)
				mlOfficeKey = u.OverrideNull(row("OfficeKey"), 0)
				msOfficeName = u.OverrideNull(row("OfficeName"), "")
				mlDepartmentKey = u.OverrideNull(row("DepartmentKey"), 0)
				mcSalesTax1Amount = u.OverrideNull(row("SalesTax1Amount"), 0, 2)
				mcSalesTax2Amount = u.OverrideNull(row("SalesTax2Amount"), 0, 2)
				' Rebuilds msSalesTaxKeys and mdvSalesTax from the line's saved tax rows.
				GetOtherSalesTaxes()
			Else
				ClearForm()
			End If

		End Sub

		Private Sub Update()

			' Writes nothing unless ValidateForm passes. The date, order-day and order-time
			' parameters are always sent as null from this page.
			If ValidateForm() Then

				d.RemoveParameters()
				d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderDetailKey))
				d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey))
				d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(mlProjectKey, 0))
				d.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(mlTaskKey, 0))
				d.AddParameter("@ItemKey", SqlDbType.Int, 16, u.DBValue(mlItemKey, 0))
				d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(mlClassKey, 0))
				d.AddParameter("@ShortDescription", u.DBValue(msShortDescription))
				d.AddParameter("@Quantity", SqlDbType.Decimal, 16, u.DBValue(mdQuantity))
				d.AddParameter("@UnitCost", SqlDbType.Money, 16, u.DBValue(mcUnitCost))
				d.AddParameter("@UnitDescription", SqlDbType.VarChar, 30, u.DBValue(msUnitDescription))
				d.AddParameter("@TotalCost", SqlDbType.Money, 16, u.DBValue(mcTotalCost))
				d.AddParameter("@UnitRate", SqlDbType.Money, 16, u.DBValue(mdUnitRate))
				d.AddParameter("@Billable", SqlDbType.TinyInt, 16, u.DBValue(miBillable))
				d.AddParameter("@Markup", SqlDbType.Decimal, 16, u.DBValue(mdMarkup))
				d.AddParameter("@BillableCost", SqlDbType.Money, 16, u.DBValue(mcBillableCost))
				d.AddParameter("@LongDescription", u.DBValue(msLongDescription))
				d.AddParameter("@CustomFieldKey", SqlDbType.Int, 16, u.DBValue(mlCustomFieldKey))
				d.AddParameter("@DetailOrderDate", SqlDbType.SmallDateTime, 16, DBNull.Value)
				d.AddParameter("@DetailOrderEndDate", SqlDbType.SmallDateTime, 16, DBNull.Value)
				d.AddParameter("@UserDate1", SqlDbType.SmallDateTime, 16, DBNull.Value)
				d.AddParameter("@UserDate2", SqlDbType.SmallDateTime, 16, DBNull.Value)
				d.AddParameter("@UserDate3", SqlDbType.SmallDateTime, 16, DBNull.Value)
				d.AddParameter("@UserDate4", SqlDbType.SmallDateTime, 16, DBNull.Value)
				d.AddParameter("@UserDate5", SqlDbType.SmallDateTime, 16, DBNull.Value)
				d.AddParameter("@UserDate6", SqlDbType.SmallDateTime, 16, DBNull.Value)
				d.AddParameter("@OrderDays", SqlDbType.VarChar, 50, DBNull.Value)
				d.AddParameter("@OrderTime", SqlDbType.VarChar, 50, DBNull.Value)
				d.AddParameter("@OrderLength", SqlDbType.VarChar, 50, DBNull.Value)
				d.AddParameter("@Taxable", SqlDbType.TinyInt, 16, u.DBValue(miTaxable))
				d.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, u.DBValue(miTaxable2))
				d.AddParameter("@OfficeKey", u.DBValue(mlOfficeKey, 0))
				d.AddParameter("@DepartmentKey", u.DBValue(mlDepartmentKey, 0))
				d.AddParameter("@SelectUpdate", SqlDbType.TinyInt, 16, u.DBBoolValue(mbSelectUpdateLock))

				d.ExecNonQuery("sptPurchaseOrderDetailUpdate")

				' Negative return codes map to messages: -1 not updated, -2 order closed, -3
				' project status blocks expenses; any other negative value adds no message.
				If d.ReturnValue < 0 Then
					If d.ReturnValue = -1 Then
						u.ErrorAdd("This value could not be updated")
					ElseIf d.ReturnValue = -2 Then
						u.ErrorAdd("The Purchase Order has been closed and can not be updated")
					ElseIf d.ReturnValue = -3 Then
						u.ErrorAdd("The Project Status on the selected project does not allow Expenses to be added")
					End If
				Else
					' On success, the taxes are saved with the existing line key, the header is
					' stamped, and the line is reloaded so the form shows the stored values before
					' the budget warning.
					SaveAllSalesTaxes()
					SetLastUpdateBy()
					mbAddMode = False
					ctlFormButtons.Updated()
					GetData()
					GetOverBudgetWarning(mlProjectKey, mlTaskKey, mlItemKey)
				End If

			End If

		End Sub

		Private Sub Insert()

			If ValidateForm() Then

				d.RemoveParameters()
				d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey))
				' Line number 0 is always sent; the posted LineNumber is not passed on insert.
				d.AddParameter("@LineNumber", SqlDbType.Int, 16, 0)
				d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(mlProjectKey, 0))
				d.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(mlTaskKey, 0))
				d.AddParameter("@ItemKey", SqlDbType.Int, 16, u.DBValue(mlItemKey, 0))
				d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(mlClassKey, 0))
				d.AddParameter("@ShortDescription", u.DBValue(msShortDescription))
				d.AddParameter("@Quantity", SqlDbType.Decimal, 16, u.DBValue(mdQuantity))
				d.AddParameter("@UnitCost", SqlDbType.Money, 16, u.DBValue(mcUnitCost))
				d.AddParameter("@UnitDescription", SqlDbType.VarChar, 30, u.DBValue(msUnitDescription))
				d.AddParameter("@TotalCost", SqlDbType.Money, 16, u.DBValue(mcTotalCost))
				d.AddParameter("@UnitRate", SqlDbType.Money, 16, u.DBValue(mdUnitRate))
				d.AddParameter("@Billable", SqlDbType.TinyInt, 16, u.DBValue(miBillable))
				d.AddParameter("@Markup", SqlDbType.Decimal, 16, u.DBValue(mdMarkup))
				d.AddParameter("@BillableCost", SqlDbType.Money, 16, u.DBValue(mcBillableCost))
				d.AddParameter("@LongDescription", u.DBValue(msLongDescription))
				d.AddParameter("@CustomFieldKey", SqlDbType.Int, 16, u.DBValue(mlCustomFieldKey))
				d.AddParameter("@DetailOrderDate", SqlDbType.SmallDateTime, 16, DBNull.Value)
				d.AddParameter("@DetailOrderEndDate", SqlDbType.SmallDateTime, 16, DBNull.Value)
				d.AddParameter("@UserDate1", SqlDbType.SmallDateTime, 16, DBNull.Value)
				d.AddParameter("@UserDate2", SqlDbType.SmallDateTime, 16, DBNull.Value)
				d.AddParameter("@UserDate3", SqlDbType.SmallDateTime, 16, DBNull.Value)
				d.AddParameter("@UserDate4", SqlDbType.SmallDateTime, 16, DBNull.Value)
				d.AddParameter("@UserDate5", SqlDbType.SmallDateTime, 16, DBNull.Value)
				d.AddParameter("@UserDate6", SqlDbType.SmallDateTime, 16, DBNull.Value)
				d.AddParameter("@OrderDays", SqlDbType.VarChar, 50, DBNull.Value)
				d.AddParameter("@OrderTime", SqlDbType.VarChar, 50, DBNull.Value)
				d.AddParameter("@OrderLength", SqlDbType.VarChar, 50, DBNull.Value)
				d.AddParameter("@Taxable", SqlDbType.TinyInt, 16, u.DBValue(miTaxable))
				d.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, u.DBValue(miTaxable2))
				d.AddParameter("@OfficeKey", u.DBValue(mlOfficeKey, 0))
				d.AddParameter("@DepartmentKey", u.DBValue(mlDepartmentKey, 0))
				' The new line key comes back through @oIdentity after the call.
				d.AddIdentity("@oIdentity")

				d.ExecNonQuery("sptPurchaseOrderDetailInsert")

				' Return codes are examined only when the call reported no errors. A negative code
				' keeps add mode on, so the user can correct the line and save again.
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
						' The new key must be set before SaveAllSalesTaxes and GetData, since both
						' work on mlPurchaseOrderDetailKey.
						mlPurchaseOrderDetailKey = d.GetIdentity("@oIdentity")
						SaveAllSalesTaxes()
						SetLastUpdateBy()
						mbAddMode = False
						ctlFormButtons.Added()
						GetData()
						GetOverBudgetWarning(mlProjectKey, mlTaskKey, mlItemKey)
					End If
				End If

			End If

		End Sub

		Private Sub Delete()
			' Deletion is blocked first when the line's task is 100% complete and the user lacks
			' the right, before the delete runs.
			Dim iResult As Integer = f.ValidTaskPercentCompleteDelete("tPurchaseOrderDetail", mlPurchaseOrderDetailKey, "", s.UserKey)
			If iResult = -1 Then u.ErrorAdd("The task is 100% complete and you do not have the rights to charge completed tasks.")
			If u.ErrorCount <> 0 Then Return

			d.RemoveParameters()
			d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, mlPurchaseOrderDetailKey)
			d.ExecNonQuery("sptPurchaseOrderDetailDelete")

			If d.ErrorCount = 0 Then

				' Codes -1 to -3 refuse the delete: vendor invoice applied, order closed, or line
				' prebilled. The form stays on the line in edit mode.
				If d.ReturnValue < 0 Then
					Select Case d.ReturnValue
						Case -1
							u.ErrorAdd("You can not modify a purchase order line that has a vendor invoice applied")
						Case -2
							u.ErrorAdd("You can not modify a purchase order that has been closed")
						Case -3
							AppendError("You can not delete an order line that has been prebilled")
					End Select
					mbAddMode = False

				Else

					' Only after a successful delete are the line's custom fields removed, the
					' header stamped and the user sent back to the list.
					moCF.Delete(mlCustomFieldKey)
					SetLastUpdateBy()
					Response.Redirect(msListingPage)

				End If

			End If

		End Sub

		''' <summary>
		''' Loads the order header into the header fields; when the order is not found, it redirects
		''' to po.aspx, so later code can assume a header exists.
		''' </summary>
		Private Sub GetPOData()

			d.RemoveParameters()
			d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, mlPurchaseOrderKey)
			row = d.ExecuteDataRow("sptPurchaseOrderGet")

			If d.Populated Then

				msPurchaseOrderNumber = u.OverrideNull(row("PurchaseOrderNumber"), "")
				miStatus = u.OverrideNull(row("Status"), 0)
				miClosed = u.OverrideNull(row("Closed"), 0)
				miPrinted = u.OverrideNull(row("Printed"), 0)
				miPrintOption = u.OverrideNull(row("PrintOption"), 1)
				mlLineCount = u.OverrideNull(row("LineCount"), 0)
				mlPurchaseOrderTypeKey = u.OverrideNull(row("PurchaseOrderTypeKey"), 0)
				miDownloaded = u.OverrideNull(row("Downloaded"), 0)
				mcNetAmount = u.OverrideNull(row("TotalCost"), 0, 2)
				mcGrossAmount = u.OverrideNull(row("BillableCost"), 0, 2)
				mlApprovedByKey = u.OverrideNull(row("ApprovedByKey"), 0)
				' The header's project, task, item, class and item name fill the line fields,
				' which new lines inherit and which ReadForm overwrites on postbacks.
				msProjectNumber = u.OverrideNull(row("ProjectNumber"))
				msTaskID = u.OverrideNull(row("TaskID"))
				msItemID = u.OverrideNull(row("ItemID"))
				msShortDescription = u.OverrideNull(row("ItemName"))
				msClassID = u.OverrideNull(row("ClassID"))
				mlHeaderProjectKey = u.OverrideNull(row("ProjectKey"), 0)
				' GetMarkupFrom defaults to 2 and ItemMarkup to 0; ClearForm uses both to pick the
				' starting markup.
				miHeaderGetMarkupFrom = u.OverrideNull(row("GetMarkupFrom"), 2)
				mdHeaderMarkup = u.OverrideNull(row("ItemMarkup"), 0, 2)
				mcAppliedNet = u.OverrideNull(row("AppliedCost"), 0, 2)
				mcAmountBilled = u.OverrideNull(row("AmountBilled"), 0, 2)
				miBilled = u.OverrideNull(row("Billed"), 0)
				miBillingDetailPO = u.OverrideNull(row("BillingDetail"), 0)
				miBillingID = u.OverrideNull(row("BIllingID"), 0)
				mlHeaderGLCompanyKey = u.OverrideNull(row("GLCompanyKey"), 0)

				' With a header project, its office becomes the line's office, and ClearForm then
				' locks the office.
				If mlHeaderProjectKey > 0 Then
					ProjectRow = f.GetProjectRow(mlHeaderProjectKey)
					msOfficeName = u.OverrideNull(ProjectRow("OfficeName"))
					mlOfficeKey = u.OverrideNull(ProjectRow("OfficeKey"), 0)
				End If
				mlSalesTaxKey = u.OverrideNull(row("SalesTaxKey"), 0)
				' Default tax names stand in when no tax is chosen and are used in ReadForm's
				' invalid-number messages.
				msSalesTax1Name = u.OverrideNull(row("SalesTax1Name"), "Tax 1 (Not Selected)")
				mdTax1Rate = u.OverrideNull(row("Tax1Rate"), 0, 4)
				miPiggyBackTax1 = u.OverrideNull(row("PiggyBackTax1"), 0)

				mlSalesTax2Key = u.OverrideNull(row("SalesTax2Key"), 0)
				msSalesTax2Name = u.OverrideNull(row("SalesTax2Name"), "Tax 2 (Not Selected)")
				mdTax2Rate = u.OverrideNull(row("Tax2Rate"), 0, 4)
				miPiggyBackTax2 = u.OverrideNull(row("PiggyBackTax2"), 0)

			Else
				Response.Redirect("po.aspx")
			End If

		End Sub

#Region " Import Data "
		''' <summary>
		''' Resolves msProjectNumber to mlProjectKey. A return of 0 means invalid or not assigned,
		''' and -1 means the project belongs to a different company than the header's GL company.
		''' </summary>
		Private Sub ProjectValidations(Optional ByVal sSource As String = "")

			' The two branches differ only in the active-status argument passed to the project
			' check; locked lines pass none.
			If mbSelectUpdateLock = False Then
				If msProjectNumber.Length > 0 Then
					mbLockOffice = True
					mlProjectKey = f.ValidProjectGLCompany(mlCompanyKey, msProjectNumber, s.UserKey, GALTEVIO.Framework.ProjectActiveStatus.Always, mlHeaderGLCompanyKey)
					If mlProjectKey = 0 Then
						u.ErrorAdd("The project number is invalid. Verify that is active and you are assigned to the project.")
					ElseIf mlProjectKey = -1 Then
						u.ErrorAdd("The Project is not created for the Company on the header of the PO.")
					Else
						' Only the "P" source copies the project's office, its class (when set)
						' and its billable flag: NonBillable 1 gives Billable 0, anything else
						' gives 1.
						If sSource = "P" Then
							row = f.GetProjectRow(mlProjectKey)
							mlOfficeKey = u.OverrideNull(row("OfficeKey"), 0)
							msOfficeName = u.OverrideNull(row("OfficeName"), "")
							If Len(u.OverrideNull(row("ClassID"), "")) > 0 Then msClassID = u.OverrideNull(row("ClassID"), "")
							If u.OverrideNull(row("NonBillable"), 0) = 1 Then
								miBillable = 0
							Else
								miBillable = 1
							End If
						End If
					End If
				Else
					' A blank project unlocks the office and clears the key; with source "P", it
					' also blanks the office name and unticks billable.
					mbLockOffice = False
					mlProjectKey = 0
					If sSource = "P" Then msOfficeName = "" : miBillable = 0
				End If
			Else
				If msProjectNumber.Length > 0 Then
					mbLockOffice = True
					mlProjectKey = f.ValidProjectGLCompany(mlCompanyKey, msProjectNumber, s.UserKey, , mlHeaderGLCompanyKey)
					If mlProjectKey = 0 Then
						u.ErrorAdd("The project number is invalid. Verify that is active and you are assigned to the project.")
					ElseIf mlProjectKey = -1 Then
						u.ErrorAdd("The Project is not created for the Company on the header of the PO.")
					Else
						If sSource = "P" Then
							row = f.GetProjectRow(mlProjectKey)
							mlOfficeKey = u.OverrideNull(row("OfficeKey"), 0)
							msOfficeName = u.OverrideNull(row("OfficeName"), "")
							If Len(u.OverrideNull(row("ClassID"), "")) > 0 Then msClassID = u.OverrideNull(row("ClassID"), "")
							If u.OverrideNull(row("NonBillable"), 0) = 1 Then
								miBillable = 0
							Else
								miBillable = 1
							End If
						End If
					End If
				Else
					mbLockOffice = False
					mlProjectKey = 0
					If sSource = "P" Then msOfficeName = "" : miBillable = 0
				End If
			End If

		End Sub
#End Region

		''' <summary>
		''' Binds every line of the order to the grid and highlights the current line by its key.
		''' </summary>
		Private Sub GetList()

			d.RemoveParameters()
			d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, mlPurchaseOrderKey)

			PageList.DataSource = d.ExecuteDataView("sptPurchaseOrderDetailGetList")
			PageList.s = s
			PageList.Theme = mlTheme
			PageList.SelectedField = "PurchaseOrderDetailKey"
			PageList.SelectedValue = mlPurchaseOrderDetailKey
			PageList.DataBind()

		End Sub

		''' <summary>
		''' Recomputes the markup and unit rate after the project, task or item changes. It re-reads
		''' those three values from the form, then validates the project with the given source.
		''' </summary>
		Private Sub GetMarkup(Optional ByVal sSource As String = "")

			msProjectNumber = u.OverrideBlank(Request.Form("ProjectNumber"))
			msTaskID = u.OverrideBlank(Request.Form("TaskID"))
			msItemID = u.OverrideBlank(Request.Form("ItemID"))
			If mlHeaderProjectKey > 0 Then
				mlProjectKey = mlHeaderProjectKey
			End If

			ProjectValidations(sSource)

			If u.ErrorCount = 0 Then
				' Unit-rate items in mode 4 take the looked-up value as a unit rate and derive the
				' markup: rate 12 and cost 10 give ((12-10)/10)*100 = 20.
				If miUseUnitRate = 1 And miMarkupMode = 4 Then
					mdUnitRate = f.GetPurchaseMarkup(mlCompanyKey, mlProjectKey, msTaskID, msItemID, 0)
					If mdUnitRate <> 0 And mcUnitCost <> 0 Then
						mdMarkup = ((mdUnitRate - mcUnitCost) / mcUnitCost) * 100
					End If
				Else
					' Otherwise, the lookup is a markup, and the rate follows from it: cost 10 and
					' markup 20 give rate 10*(1+0.2) = 12. A zero markup leaves the rate
					' unchanged.
					mdMarkup = f.GetPurchaseMarkup(mlCompanyKey, mlProjectKey, msTaskID, msItemID, 0)
					If mdMarkup <> 0 Then
						mdUnitRate = mcUnitCost * (1 + (mdMarkup / 100))
					End If
				End If
				' The mode is read from f.MarkupMode after the lookups, so it replaces the posted
				' MarkupMode for the rest of the request and for the hidden field.
				miMarkupMode = f.MarkupMode
				' The gross amount holds only the markup portion: cost 10, quantity 5 and markup
				' 20 give (10*5)*0.2 = 10.
				mcGrossAmount = (mcUnitCost * mdQuantity) * (mdMarkup / 100)

				' Unit-rate items outside mode 4 also pull the item's own cost and rate, which can
				' change the markup computed above.
				If miUseUnitRate = 1 Then
					If miMarkupMode <> 4 Then
						GetItemRate()
					Else
						' do nothing
					End If
				End If

			End If

		End Sub

		''' <summary>
		''' Reads the item again from the form; the item's cost and rate replace the current values
		''' only when they are non-zero.
		''' </summary>
		Private Sub GetItemRate()

			msItemID = u.OverrideBlank(Request.Form("ItemID"))
			If msItemID.Length > 0 Then
				row = f.GetItem(s.CompanyKey, msItemID)
				If IsNothing(row) Then
					u.ErrorAdd("The Item ID specified is invalid")
					mcUnitCost = 0
					mcGrossAmount = 0
					mcNetAmount = 0
				Else
					If u.OverrideNull(row("UnitCost"), 0, 2) <> 0 Then
						mcUnitCost = u.OverrideNull(row("UnitCost"), 0, 2)
					End If

					If u.OverrideNull(row("UnitRate"), 0, 2) <> 0 Then
						mdUnitRate = u.OverrideNull(row("UnitRate"), 0, 2)
					End If
					' The net amount is cost times quantity, for example 10*5 = 50, and the gross
					' is the markup share of it, 10 at 20%.
					mcNetAmount = (mcUnitCost * mdQuantity)
					mcGrossAmount = (mcUnitCost * mdQuantity) * (mdMarkup / 100)

					' The markup is then recomputed from the item's rate: rate 15 and cost 10 give
					' ((15-10)/10)*100 = 50. This runs after the gross amount was computed with
					' the previous markup.
					If mdUnitRate <> 0 And mcUnitCost <> 0 Then mdMarkup = ((mdUnitRate - mcUnitCost) / mcUnitCost) * 100
				End If
			End If

		End Sub

		''' <summary>
		''' GetItemDefaults()
		''' We need to get Item defaults, after we choose the Item ID.
		''' </summary>
		''' <remarks></remarks>
		Private Sub GetItemDefaults()

			' The form is read only when the field is empty, so on first load the header item from
			' GetPOData is used.
			If msItemID = "" Then msItemID = u.OverrideBlank(Request.Form("ItemID"))
			If msItemID.Length > 0 Then
				ItemRow = f.GetItem(s.CompanyKey, msItemID)
				If IsNothing(ItemRow) Then
					u.ErrorAdd("The Item ID specified is invalid")
					mcUnitCost = 0
					mcTotalCost = 0
					mcBillableCost = 0
				Else
					mlDepartmentKey = u.OverrideNull(ItemRow("DepartmentKey"), 0)
					msShortDescription = u.OverrideNull(ItemRow("ItemName"))
					If u.OverrideNull(ItemRow("StandardDescription")).Length > 0 Then
						msLongDescription = u.OverrideNull(ItemRow("StandardDescription"))
					Else
						msLongDescription = ""
					End If
					msUnitDescription = u.OverrideNull(ItemRow("UnitDescription"), "Each")
					miTaxable = u.OverrideNull(ItemRow("Taxable"), 0)
					miTaxable2 = u.OverrideNull(ItemRow("Taxable2"), 0)
					' The item's unit cost replaces the current cost only when it is non-zero.
					If u.OverrideNull(ItemRow("UnitCost"), 0, 2) <> 0 Then
						mcUnitCost = u.OverrideNull(ItemRow("UnitCost"), 0, 2)
					End If

					miUseUnitRate = u.OverrideNull(ItemRow("UseUnitRate"), 0)
					' Unit-rate items outside mode 4 take the rate and cost from GetItemRate;
					' other items derive the rate from the current markup: cost 10 and markup 25
					' give 12.5.
					If miUseUnitRate = 1 Then
						If miMarkupMode <> 4 Then
							GetItemRate()
						Else
							' do nothing
						End If
					Else
						mdUnitRate = mcUnitCost * (1 + (mdMarkup / 100))
					End If
					' With no quantity, the total equals one unit's cost; with quantity 3 and cost
					' 10, it is 30.
					If mdQuantity = 0 Then
						mcTotalCost = mcUnitCost
					Else
						mcTotalCost = mcUnitCost * mdQuantity
					End If
				End If

			End If

		End Sub

		''' <summary>
		''' Always returns False, so callers always move focus to the project field.
		''' </summary>
		Protected Function ProjectLocked() As Boolean

			Return False

		End Function

		''' <summary>
		''' Runs two budget checks, one for the task alone and one for the item alone. Each returns
		''' 1 (within budget), -1 (no budget) or -2 (over budget), and the pair selects one combined
		''' message.
		''' </summary>
		Protected Sub GetOverBudgetWarning(ByVal lProjectKey As Long, ByVal lTaskKey As Long, ByVal lItemKey As Long)

			Dim iTask As Integer = f.ProjectOverBudget(lProjectKey, lTaskKey, 0)
			Dim iItem As Integer = f.ProjectOverBudget(lProjectKey, 0, lItemKey)
			Dim sWarning As String

			Select Case iTask
				Case 1
					Select Case iItem
						Case 1
							sWarning = ""
						Case -1
							sWarning = "There is no budget for this item"
						Case -2
							sWarning = "This entry will cause the project to go over budget for this item."
					End Select
				Case -1
					Select Case iItem
						Case 1
							sWarning = "There is no budget for this task"
						Case -1
							sWarning = "There is no budget for this task and item"
						Case -2
							sWarning = "There is no budget for this task <br>This entry will cause the project to go over budget for this item."
					End Select
				Case -2
					Select Case iItem
						Case 1
							sWarning = "This entry will cause the project to go over budget for this task."
						Case -1
							sWarning = "There is no budget for this item <br>This entry will cause the project to go over budget for this task."
						Case -2
							sWarning = "This entry will cause the project to go over budget for this task and item."
					End Select

			End Select

			' An empty message, the within-budget case for both checks, leaves the warning box
			' untouched.
			If sWarning.Length > 0 Then WarningBox.InnerHtml = RenderWarning(sWarning)

		End Sub

		''' <summary>
		''' Wraps the message in a two-row table with the theme's error icon; the message is
		''' inserted as HTML, which lets callers embed the &lt;br&gt; breaks.
		''' </summary>
		Protected Function RenderWarning(ByVal sWarningString As String) As String

			Dim sReturnValue As String = "<table border=0 cellpadding=0 cellspacing=0 width=""100%"" >"
			sReturnValue &= "<tr>"

			sReturnValue &= "<td rowspan=2 class=""ErrorBox"" valign=top><image class=""clearpng"" src=""../images/" & mlTheme & "/error.png""></td>"
			sReturnValue &= "<td class=""ErrorHeader"" width=""100%"">Warning</td>"

			sReturnValue &= "</tr><tr>"

			sReturnValue &= "<td class=""ErrorBox"" width=""100%"">" & sWarningString & "</td>"

			sReturnValue &= "</tr></table>"

			Return sReturnValue

		End Function

		''' <summary>
		''' Does nothing without a line project; otherwise, it rolls up all transaction types for
		''' that project.
		''' </summary>
		Private Sub ProjectRollup()
			If mlProjectKey = 0 Then Exit Sub
			f.ProjectRollup(0, mlProjectKey, Framework.ProjectRollupTranType.All, 1, 1, 1, 1, 1, 0)
		End Sub

		''' <summary>
		''' Approves only when the order total is within the user's purchase limit. It sets status 4
		''' with the current user as approver, re-reads the header to find the creator, logs the
		''' event and emails the creator when that is someone else.
		''' </summary>
		Private Sub Approve()

			If mcNetAmount <= s.POLimit Then

				d.RemoveParameters()
				d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey))
				d.AddParameter("@Status", SqlDbType.SmallInt, 16, 4)
				d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, s.UserKey)
				d.AddParameter("@ApprovalComments", SqlDbType.VarChar, 300, DBNull.Value)
				d.ExecNonQuery("sptPurchaseOrderUpdateStatus")
				miStatus = 4
				Dim PODetailRow As DataRow

				'---- Re-get PODetail data
				d.RemoveParameters()
				d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, mlPurchaseOrderKey)
				' The header is fetched again because CreatedByKey is not among the fields
				' GetPOData keeps.
				PODetailRow = d.ExecuteDataRow("sptPurchaseOrderGet")
				'----

				f.LogEvent(s, "Purchase Order", mlPurchaseOrderKey, "Approved", 0, "Purchase Order " & msPurchaseOrderNumber & " was approved", msPurchaseOrderNumber, "", 0)

				'----- Add email functionality
				If u.OverrideNull(PODetailRow("CreatedByKey"), 0) > 0 And u.OverrideNull(PODetailRow("CreatedByKey"), 0) <> s.UserKey Then
					' Mail goes only when the creator has an email address and the body page built
					' successfully; the sender falls back to the system address when the user has
					' none.
					Dim m_UserRow As DataRow = f.GetUserRow(PODetailRow("CreatedByKey"))
					If IsNothing(m_UserRow) = False Then
						If u.OverrideNull(m_UserRow("Email")).Length > 0 Then
							Dim m_SMTP As New GALTEVIO.Framework.SMTP(s)
							If m_SMTP.GetBodyFromPage(s.CompanyKey, "purchasing", u.BuildLink("email_po.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=2&PurchaseOrderKey=" & mlPurchaseOrderKey)) Then
								m_SMTP.AddTo(m_UserRow("Email"))
								m_SMTP.Subject = "Your Purchase Order has been approved"
								m_SMTP.From = u.OverrideBlank(s.UserEmail, s.SystemEmail)
								m_SMTP.SendMail()
							End If
						End If
					End If
				End If
				'-----

			End If

		End Sub

		''' <summary>
		''' Sets status 2 with no approver, then mails the approvers who qualify for this order
		''' amount and GL company.
		''' </summary>
		Private Sub SubmitForApproval()

			d.RemoveParameters()
			d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey))
			d.AddParameter("@Status", SqlDbType.SmallInt, 16, 2)
			d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, DBNull.Value)
			d.AddParameter("@ApprovalComments", SqlDbType.VarChar, 300, DBNull.Value)
			d.ExecNonQuery("sptPurchaseOrderUpdateStatus")

			miStatus = 2

			'----- Add Email Functionality here
			Dim m_SMTP As New GALTEVIO.Framework.SMTP(s)
			Dim rs As DataView
			Dim dr As DataRowView

			d.RemoveParameters()
			d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
			d.AddParameter("@OrderAmount", SqlDbType.Money, mcNetAmount)
			d.AddParameter("@Type", 0)
			d.AddParameter("@GLCompanyKey", mlHeaderGLCompanyKey)
			rs = d.ExecuteDataView("sptPurchaseOrderGetApproverList")
			' When an approver is already recorded, the list narrows to that single user.
			If mlApprovedByKey > 0 Then rs.RowFilter = "UserKey = " & mlApprovedByKey

			' Recipients are added and the mail is sent only when the body page was built.
			If m_SMTP.GetBodyFromPage(s.CompanyKey, "purchasing", u.BuildLink("email_po.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=1&PurchaseOrderKey=" & mlPurchaseOrderKey)) Then
				For Each dr In rs
					m_SMTP.AddTo(u.OverrideNull(dr("Email")), u.OverrideNull(dr("UserName")))
				Next
				m_SMTP.Subject = "A Purchase Order has been sent to you for review"
				m_SMTP.From = u.OverrideBlank(s.UserEmail, s.SystemEmail)
				m_SMTP.SendMail()
			End If
			'-----

		End Sub

		Private Sub Prebill()

			' Re-checks the right, status 4, the header project and the not-billed flag on the
			' server, independently of the button being shown.
			If s.Right("billingeditinvoice") And miStatus = 4 And mlHeaderProjectKey > 0 And miBilled = 0 Then

				d.RemoveParameters()
				d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, mlPurchaseOrderKey)
				d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey)
				d.ExecNonQuery("sptPurchaseOrderPrebill")

				' Codes -1 to -4 explain why no invoice was made; other negative codes are shown
				' raw. A positive return is an invoice key that the injected script opens.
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
					f.LogEvent(s, "Purchase Order", mlPurchaseOrderKey, "Prebilled", 0, "Purchase Order " & msPurchaseOrderNumber & " was prebilled", msPurchaseOrderNumber, "", 0)
					If d.ReturnValue > 0 Then AddScript("invoice_open", "InvoiceOpen(" & d.ReturnValue & ");")
				End If

			End If

		End Sub

		Private Sub PrebillLine()

			' Works like Prebill but for the current line and without the billed check; the line
			' must be saved and the order approved.
			If s.Right("billingeditinvoice") And miStatus = 4 And mlPurchaseOrderDetailKey > 0 Then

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
					f.LogEvent(s, "Purchase Order", mlPurchaseOrderKey, "Prebilled Line", 0, "Purchase Order " & msPurchaseOrderNumber & " line " & mlLineNumber & " was prebilled", msPurchaseOrderNumber, "", 0)
					If d.ReturnValue > 0 Then AddScript("invoice_open", "InvoiceOpen(" & d.ReturnValue & ");")
				End If

			End If

		End Sub

		Private Sub Unapprove()
			' Returns the order to status 1 only when nothing is applied or billed; codes -2 and
			' -1 report vendor invoices or prebilling, and on success, the local status follows.
			If mcAppliedNet = 0 And mcAmountBilled = 0 Then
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
					End Select
				Else
					f.LogEvent(s, "Purchase Order", mlPurchaseOrderKey, "Unapproved", 0, "Purchase Order " & msPurchaseOrderNumber & " was unapproved", msPurchaseOrderNumber, "", 0)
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

			f.LogEvent(s, "Purchase Order", mlPurchaseOrderKey, "Line Reopened", 0, "Purchase Order " & msPurchaseOrderNumber & " line " & mlLineNumber & " was reopened.", msPurchaseOrderNumber, "", 0)

		End Sub

		Private Sub CloseLine()

			d.RemoveParameters()
			d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, mlPurchaseOrderDetailKey)
			d.AddParameter("@Closed", 1)
			d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey)
			d.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
			d.ExecNonQuery("sptPurchaseOrderDetailChangeClose")
			miLineClosed = 1

			f.LogEvent(s, "Purchase Order", mlPurchaseOrderKey, "Line Closed", 0, "Purchase Order " & msPurchaseOrderNumber & " line " & mlLineNumber & " was closed.", msPurchaseOrderNumber, "", 0)

			Dim lVoucherKey As Long = u.OverrideNull(d.GetParameterValue("@VoucherKey"), 0)
			If lVoucherKey > 0 And s.Right("purch_editvoucher") Then AddScript("voucher_open", "VoucherOpen(" & lVoucherKey & ");")

		End Sub

		''' <summary>
		''' Closes the whole order the same way and opens the returned voucher under the same
		''' conditions as CloseLine.
		''' </summary>
		Private Sub Close()

			d.RemoveParameters()
			d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey))
			d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey)
			d.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
			d.ExecNonQuery("sptPurchaseOrderClose")
			miClosed = 1

			f.LogEvent(s, "Purchase Order", mlPurchaseOrderKey, "Closed", 0, "Purchase Order " & msPurchaseOrderNumber & " was closed", msPurchaseOrderNumber, "", 0)

			Dim lVoucherKey As Long = u.OverrideNull(d.GetParameterValue("@VoucherKey"), 0)
			If lVoucherKey > 0 And s.Right("purch_editvoucher") Then AddScript("voucher_open", "VoucherOpen(" & lVoucherKey & ");")

		End Sub

		Private Sub Print()

			' Prints this single order with the header's print option, which defaults to 1.
			AddParam("PurchaseOrderKeys", mlPurchaseOrderKey)
			AddParam("PrintOption", miPrintOption)
			RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.PurchasingPurchaseOrder)

		End Sub

		''' <summary>
		''' Copies the current line and returns the new line's key, or 0 when none came back.
		''' </summary>
		Private Function CopyLine() As Long

			d.RemoveParameters()
			d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, mlPurchaseOrderDetailKey)
			d.AddIdentity("@oIdentity")
			d.ExecNonQuery("sptPurchaseOrderDetailCopyLine")

			Return u.OverrideNull(d.GetIdentity("@oIdentity"), 0)

		End Function

		''' <summary>
		''' Stamps the current user as the header's last updater after any line change, scoped to
		''' the session company.
		''' </summary>
		Private Sub SetLastUpdateBy()

			d.RemoveParameters()
			d.ExecNonQuery(CommandType.Text, "Update tPurchaseOrder Set LastUpdateBy = " & s.UserKey & " Where CompanyKey = " & s.CompanyKey & " And PurchaseOrderKey = " & mlPurchaseOrderKey, True)

		End Sub

		''' <summary>
		''' Builds the field-set dropdown for "PO_Detail" with a "General" entry and selects
		''' mlFieldSetKey.
		''' </summary>
		Protected Function LineTypeDD() As String

			Dim dv As DataView
			Dim sReturn As String

			d.RemoveParameters()
			d.AddParameter("@OwnerEntityKey", SqlDbType.Int, s.CompanyKey)
			d.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, "PO_Detail")
			dv = d.ExecuteDataView("spCF_tFieldSetGetList")
			sReturn = u.DDBuildDropDown(dv, "FieldSetName", "FieldSetKey", "General")

			Return u.DDSetSelected(sReturn, mlFieldSetKey)

		End Function

		''' <summary>
		''' With an order type, the line's field set defaults to the type's detail field set, and a
		''' missing type row keeps the previous value; without a type, it is 0.
		''' </summary>
		Private Sub SetDefaultFS()
			If mlPurchaseOrderTypeKey > 0 Then
				Dim POTypeRow As DataRow
				d.RemoveParameters()
				d.AddParameter("@PurchaseOrderTypeKey", SqlDbType.Int, mlPurchaseOrderTypeKey)
				POTypeRow = d.ExecuteDataRow("sptPurchaseOrderTypeGet")
				If d.Populated Then
					mlFieldSetKey = u.OverrideNull(POTypeRow("DetailFieldSetKey"), 0)
				End If
			Else
				mlFieldSetKey = 0
			End If
		End Sub

		''' <summary>
		''' Chooses which custom fields to load. A saved line loads its own record by
		''' mlCustomFieldKey. A new line on first load uses the order type's detail field set unless
		''' the name is "General". On a postback, it uses the posted FieldSetKey.
		''' </summary>
		Private Sub LoadCF()

			moCF.Session = s

			If mlCustomFieldKey = 0 Then

				If IsPostBack = False Then

					If mlPurchaseOrderTypeKey > 0 And msFieldSetName <> "General" Then
						d.RemoveParameters()
						d.AddParameter("@PurchaseOrderTypeKey", SqlDbType.Int, mlPurchaseOrderTypeKey)
						Dim POTypeRow As DataRow = d.ExecuteDataRow("sptPurchaseOrderTypeGet")
						If d.Populated Then
							mlFieldSetKey = u.OverrideNull(POTypeRow("DetailFieldSetKey"), 0)
							moCF.FieldSetKey = u.OverrideNull(POTypeRow("DetailFieldSetKey"), 0)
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

		Private Sub UpdateCF()

			Dim bNew As Boolean

			' A line with no custom-field record yet is treated as new, so its key is written to
			' the line after the first successful save.
			If mlCustomFieldKey = 0 Then

				bNew = True

			End If

			' Save failures are passed to AppendError and shown with the page errors.
			If moCF.UpdateFromForm() Then

				mlCustomFieldKey = moCF.ObjectFieldSetKey
				If bNew Then
					d.RemoveParameters()
					d.ExecNonQuery(CommandType.Text, "Update tPurchaseOrderDetail Set CustomFieldKey = " & mlCustomFieldKey & " Where PurchaseOrderDetailKey = " & mlPurchaseOrderDetailKey, True)
				End If

			Else

				AppendError(moCF.ErrorString)

			End If

		End Sub

		''' <summary>
		''' Fills mdvSalesTax with the line's extra taxes. With 1, posted keys "5|9" become the
		''' filter "SalesTaxKey IN (5,9)", and an empty list becomes "IN (0)". Otherwise,
		''' msSalesTaxKeys is rebuilt from the saved rows, for example "5|9".
		''' </summary>
		Public Sub GetOtherSalesTaxes(Optional ByVal fromOtherSalesTaxPopup As Integer = 0)
			Dim dr As DataRowView, sFilter As String = ""

			'-----
			sFilter = u.Replace(msSalesTaxKeys, "|", ",")
			'-----

			If fromOtherSalesTaxPopup = 1 Then
				d.RemoveParameters()
				d.AddParameter("@PurchaseOrderDetailKey", mlPurchaseOrderDetailKey)
				d.AddParameter("@CompanyKey", s.CompanyKey)
				d.AddParameter("@FromSalesTaxTable", 1)
				mdvSalesTax = d.ExecuteDataView("sptPurchaseOrderDetailTaxGetList")
				If Len(sFilter) = 0 Then sFilter = "0"
				mdvSalesTax.RowFilter = "SalesTaxKey IN (" & sFilter & ")"
			Else
				d.RemoveParameters()
				d.AddParameter("@PurchaseOrderDetailKey", mlPurchaseOrderDetailKey)
				d.AddParameter("@CompanyKey", s.CompanyKey)
				mdvSalesTax = d.ExecuteDataView("sptPurchaseOrderDetailTaxGetList")
				msSalesTaxKeys = ""
				For Each dr In mdvSalesTax
					If Len(msSalesTaxKeys) = 0 Then
						msSalesTaxKeys = u.OverrideNull(dr("SalesTaxKey"), 0)
					Else
						msSalesTaxKeys &= "|" & u.OverrideNull(dr("SalesTaxKey"), 0)
					End If
				Next
			End If
		End Sub

		''' <summary>
		''' Stores one amount per key in msSalesTaxKeys from its SalesTaxAmount_&lt;key&gt; form
		''' field, then deletes the line's tax rows for any other key. Keys "5|9" give the list
		''' "0,5,9", and an empty list gives "0".
		''' </summary>
		Public Sub SaveAllSalesTaxes()
			Dim myArr() As String
			Dim sSalesTaxKeys As String = "0"
			Dim sFilter As String = ""
			Dim iCount As Short
			Dim cSalesTaxAmount As Double = 0
			Dim cTotalSalesTaxAmount As Double = 0
			If msSalesTaxKeys.Length > 0 Then
				myArr = Split(msSalesTaxKeys, "|")
				For iCount = 0 To UBound(myArr)
					sSalesTaxKeys = sSalesTaxKeys & "," & CLng(myArr(iCount))
					cSalesTaxAmount = u.OverrideBlank(Request.Form("SalesTaxAmount_" & myArr(iCount)), 0, "", 2)

					d.RemoveParameters()
					d.AddParameter("@PurchaseOrderDetailKey", mlPurchaseOrderDetailKey)
					d.AddParameter("@SalesTaxKey", CLng(myArr(iCount)))
					d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, cSalesTaxAmount)
					d.ExecNonQuery("sptPurchaseOrderDetailTaxInsert")
					cTotalSalesTaxAmount = cTotalSalesTaxAmount + cSalesTaxAmount
				Next
			End If

			d.RemoveParameters()
			sFilter = "Delete tPurchaseOrderDetailTax Where PurchaseOrderDetailKey = " & mlPurchaseOrderDetailKey & " and SalesTaxKey not in (" & sSalesTaxKeys & ")"
			d.ExecNonQuery(CommandType.Text, sFilter, True)

			' The line total is the sum of the extra tax amounts plus the two header taxes: 3 + 2
			' + 5 + 1 = 11.
			cTotalSalesTaxAmount = cTotalSalesTaxAmount + mcSalesTax1Amount + mcSalesTax2Amount

			d.RemoveParameters()
			d.AddParameter("@PurchaseOrderDetailKey", mlPurchaseOrderDetailKey)
			d.AddParameter("@PurchaseOrderKey", mlPurchaseOrderKey)
			d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, cTotalSalesTaxAmount)
			d.AddParameter("@SalesTax1Amount", SqlDbType.Money, 16, mcSalesTax1Amount)
			d.AddParameter("@SalesTax2Amount", SqlDbType.Money, 16, mcSalesTax2Amount)
			d.ExecNonQuery("sptPurchaseOrderDetailUpdateTaxes")
		End Sub

		''' <summary>
		''' Loads the tax rows filtered to the posted keys, as GetOtherSalesTaxes does with 1, and
		''' writes each row's posted SalesTaxAmount_&lt;key&gt; value into the view so the form
		''' redisplays what was entered.
		''' </summary>
		Public Sub ReadOtherSalesTaxes()
			Dim dr As DataRowView, sFilter As String = ""
			Dim cAmount As Double
			Dim lSalesTaxKey As Long

			'-----
			sFilter = u.Replace(msSalesTaxKeys, "|", ",")
			'-----

			d.RemoveParameters()
			d.AddParameter("@VoucherDetailKey", mlPurchaseOrderDetailKey)
			d.AddParameter("@CompanyKey", s.CompanyKey)
			d.AddParameter("@FromSalesTaxTable", 1)
			mdvSalesTax = d.ExecuteDataView("sptPurchaseOrderDetailTaxGetList")
			If Len(sFilter) = 0 Then sFilter = "0"
			mdvSalesTax.RowFilter = "SalesTaxKey IN (" & sFilter & ")"
			For Each dr In mdvSalesTax
				lSalesTaxKey = u.OverrideNull(dr("SalesTaxKey"), 0)
				cAmount = u.OverrideBlank(Request.Form("SalesTaxAmount_" & lSalesTaxKey), 0, "", 2)
				dr("SalesTaxAmount") = cAmount
			Next
		End Sub

	End Class

End Namespace
