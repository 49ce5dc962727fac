' Drives the edit screen for the line items of a broadcast order, where each line holds a grid of
' spot quantities spread over the order's flight periods. Page_Load loads the order header
' (GetPOData) and company preferences first. It then either loads one line and its spots (GetData,
' GetSpotData) or, on a postback, turns the posted form into fields and a spot DataTable
' (ReadForm) and dispatches on msCommandButton to Insert, Update, Delete or an order-level action.
' RenderSpots writes the spot grid with field names suffixed by SpotGridLineNbr, which ReadForm
' reads back with suffixes 1 through NbrOfSpots. Hidden fields written at the end of Page_Load
' carry mode, keys and totals into the next postback.
Imports System.Web.UI.WebControls
Namespace Media
	Partial Public Class bc_detail
		Inherits GALTEVIO.Framework.ReportPage


		'*******************************************************************************
		' Page:          bc_detail.aspx
		'
		' Description:   Broadcast Order detail
		'
		'*******************************************************************************

		Protected mlPurchaseOrderDetailKey As Long
		Protected mlPurchaseOrderKey As Long

		''' <summary>
		''' Line number shared by every spot row of this line; Update and LogChanges sum Quantity
		''' over rows matching PurchaseOrderKey and this number, and UpdateCF stamps the custom
		''' field key on all of them.
		''' </summary>
		Protected mlLineNumber As Long
		Protected mlAdjustmentNumber As Long
		Protected mlMediaRevisionReasonKey As Long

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
		Protected mcTotalBilledCost As Double
		Protected miBillable As Integer
		Protected mdMarkup As Double
		Protected mcBillableCost As Double
		Protected mcBillableBilledCost As Double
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
		Protected miStatus As Integer
		Protected miClosed As Integer
		Protected msProjectNumber As String

		Protected msTaskID As String
		Protected msItemID As String
		Protected msClassID As String = ""

		''' <summary>
		''' Taken from the header's MaxLine; ClearForm and FormatLineNumberTitle show MaxLine plus
		''' one as the number of a new line.
		''' </summary>
		Protected mlLineCount As Long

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
		''' Header net total, compared against the user's PO limit in Page_Load and Approve to
		''' decide whether the current user may approve directly.
		''' </summary>
		Protected mcNetAmount As Double	'Project Header Amounts
		Protected mcGrossAmount As Double	'Project Header Amounts
		Protected mcAppliedNet As Double	'Project Header Amounts
		Protected mcAmountBilled As Double	'Project Header Amounts
		Protected mcBCAmountBilled As Double	'Project Header Amounts
		Protected mcLineAppliedNet As Double	'Line Totals
		Protected mcLineAmountBilled As Double	'Line Totals
		''' <summary>
		''' Copied from the header's GetMarkupFrom by ClearForm; the value 2 makes ClearForm use the
		''' header commission instead of looking one up.
		''' </summary>
		Protected miMarkupMode As Short
		Protected msInvoiceNumber As String
		Protected mlInvoiceKey As Long
		Protected mlHeaderProjectKey As Long
		Protected mlHeaderTaskKey As Long
		Protected mlCompanyKey As Long
		Protected miHeaderGetMarkupFrom As Short
		Protected mdHeaderMarkup As Double

		Protected PageList As GALTEVIO.Framework.Controls.DataGrid
		Protected PageListBilled As GALTEVIO.Framework.Controls.DataGrid
		Protected PageListApplied As GALTEVIO.Framework.Controls.DataGrid

		Protected moCF As New GALTEVIO.Framework.Controls.CustomFields
		Protected msCustomFields As String

		Protected msDetailOrderDate As String
		Protected msDetailOrderEndDate As String
		Protected msFlightStartDate As String
		Protected msFlightEndDate As String
		''' <summary>
		''' The header's flight interval. RenderSpots labels groups "Week" for 1, "Month" for 2 and
		''' "Summary" for 3. Only with 3 does the page read, validate and store line-level start and
		''' end dates.
		''' </summary>
		Protected mlFlightInterval As Long
		Protected msUserDate1 As String
		Protected msUserDate2 As String
		Protected msUserDate3 As String
		Protected msUserDate4 As String
		Protected msUserDate5 As String
		Protected msUserDate6 As String
		Protected mlUserDate1Days As Integer
		Protected mlUserDate2Days As Integer
		Protected mlUserDate3Days As Integer
		Protected mlUserDate4Days As Integer
		Protected mlUserDate5Days As Integer
		Protected mlUserDate6Days As Integer
		Protected miBilled As Short
		Protected msOrderDays As String
		Protected msOrderTime As String
		Protected msOrderLength As String
		''' <summary>
		''' Read from the preference row, with 1 when null, and then from the posted form. With 1 a
		''' project is required and the office follows the project; with 2 GetPOData applies media
		''' estimate defaults.
		''' </summary>
		Protected miBCClientLink As Short
		''' <summary>
		''' Holds LinesClosed from the saved line. It chooses between the "Close All Spots" and
		''' "Open All Spots" buttons and is one input to the Save-lock decision.
		''' </summary>
		Protected miLineClosed As Short

		Protected WarningBox As System.Web.UI.HtmlControls.HtmlGenericControl

		''' <summary>
		''' Starts at 1, or at the posted FlightGridColSpan on a postback. GetSpotData adds to its
		''' current value rather than resetting it, and RenderSpots uses it as the colspan of group
		''' and filler rows.
		''' </summary>
		Protected miFlightGridColSpan As Integer = 1
		''' <summary>
		''' Filled from the database by GetSpotData or rebuilt from the posted grid by ReadForm.
		''' RenderSpots, Insert and Update all walk its rows.
		''' </summary>
		Protected mdtSpots As DataTable

		Protected mvBilledSpots As DataView
		''' <summary>
		''' Declared without a type, so it is an Object holding 350 at the start. RenderSpots adds
		''' 80 for every user-date cell it writes, and the result is posted back as FlightGridWidth.
		''' </summary>
		Protected miFlightGridWidth = 350
		Protected miNbrOfSpots As Integer
		Protected miBilledSpotCnt As Integer
		Protected miAppliedSpotCnt As Integer
		''' <summary>
		''' Set only by GetMarkup. It makes RenderSpots recompute each editable spot's net from its
		''' gross and the new markup instead of showing the stored net.
		''' </summary>
		Protected bmUseNewMarkup As Boolean
		''' <summary>
		''' Set by ReadForm when the absolute spot quantities add up to something other than zero.
		''' ValidateForm requires it in add mode.
		''' </summary>
		Protected mbSpotsEntered As Boolean
		Protected mbSelectUpdateLock As Boolean
		Protected mdtDetailBilledSpots As DataTable
		Protected mvDetailBilledSpots As DataView
		Protected mdtDetailAppliedSpots As DataTable
		Protected mvDetailAppliedSpots As DataView

		''' <summary>
		''' When 1, spots tied to a client invoice stay editable in ReadForm, RenderSpots and
		''' Update. When 0, their posted billed quantity is kept and their dates are not read.
		''' </summary>
		Protected miAllowChangesAfterClientInvoice As Short = 0
		''' <summary>
		''' Passed to the client AddAdjustment script by the "Add Revision" button. The default of 1
		''' is overwritten by GetPreferences when the preference row exists.
		''' </summary>
		Protected miShowAdjustmentsAsSingleLine As Short = 1

		Protected miBillingDetailPO As Short = 0	 'This is being passed through to the purchase order header and identifies PO's used for billing extras
		Protected miBillingDetailPOD As Short = 0   'Identifies whether line is used for billing extarct
		Protected miBillingID As Long

		Protected mlNewPurchaseOrderKey As Long

		Protected mlOfficeKey As Long
		Protected msOfficeName As String
		''' <summary>
		''' When True together with an unlocked update, Page_Load writes the office as hidden
		''' fields. It is set by ClearForm, ProjectValidations and the client-link check in
		''' Page_Load.
		''' </summary>
		Protected mbLockOffice As Boolean
		Protected mlDepartmentKey As Long
		Protected msDepartmentName As String

		Protected ProjectRow As DataRow
		Protected mlHeaderGLCompanyKey As Long

		Protected ItemRow As DataRow
		''' <summary>
		''' Set by GetEstimateDefaults from the header's EstimateID. When the client link is not 1,
		''' a nonzero key locks the office.
		''' </summary>
		Protected mlMediaEstimateKey As Long
		Protected msMediaEstimateID As String

		Private Property mvDetailedBilledSpots As Object


#Region " Web Form Designer Generated Code "

		'This call is required by the Web Form Designer.
		<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

		End Sub

		''' <summary>
		''' Runs InitializeComponent on Init, before Page_Load.
		''' </summary>
		Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
			'CODEGEN: This method call is required by the Web Form Designer
			'Do not modify it using the code editor.
			InitializeComponent()
		End Sub

#End Region

		Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

			'-------------------------------------------------------------------------------------------------
			UsingCalendar = True
			' Page setup must come before anything that reads the session object s or the query
			' string through QS, since both are used immediately after.
			DualModeQS = True
			InitPage("media_editbc")
			miTaskLookupRestrict = GALTEVIO.Framework.TaskRestriction.PurchaseOrder
			moCF.Session = s

			'Populate page variables
			mlPurchaseOrderDetailKey = u.OverrideBlank(QS("PurchaseOrderDetailKey"), 0)
			mlPurchaseOrderKey = u.OverrideBlank(QS("PurchaseOrderKey"), 0)
			If mlPurchaseOrderKey = 0 Then Response.Redirect("bc.aspx")
			mlCompanyKey = s.CompanyKey
			' Cancel and a successful Delete return here, to the same order with no line selected.
			msListingPage = u.BuildLink("bc_detail.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey)

			' BCClientLink must be known before GetPOData, which branches on it to take office
			' data from the project or from the media estimate.
			Dim dr As DataRow = f.GetPreferenceRow(s.CompanyKey)
			miBCClientLink = u.OverrideNull(dr("BCClientLink"), 1)

			' GetPOData must run before ClearForm, GetData and ReadForm. They depend on header
			' values it sets: mlFlightInterval, mlLineCount, mlHeaderProjectKey, the header markup
			' and the user-date day counts.
			GetPOData()
			GetPreferences()
			'-------------------------------------------------------------------------------------------------
			If Not IsPostBack Then
				'Get the data
				If mlPurchaseOrderDetailKey = 0 Then
					' New line: the form is cleared, and when the header carries an item ID, its
					' name, description and department become the line's defaults.
					ClearForm()
					mbAddMode = True
					If msItemID.Length > 0 Then GetItemDefaults()
				Else
					mbAddMode = False
					' GetData runs before GetSpotData because the spot query needs the loaded
					' detail key and the flight interval.
					GetData()
					GetSpotData()
					LoadCF()
					If Not ProjectLocked() Then SetFocus("ProjectNumber")
				End If
			Else
				'Read the data submitted from the form
				ReadForm()
				LoadCF()
				'Set mbAddMode to the value returned from the page
				Select Case msCommandButton
					Case "Save"
						If mbAddMode Then
							' ProjectRollup returns at once when no project key was resolved, so
							' it does nothing for lines without a project.
							Insert()
							ProjectRollup()
						Else
							Update()
							ProjectRollup()
						End If
						' UpdateCF runs only after a clean save. ValidateForm has already called
						' it on a failed validation.
						If u.ErrorCount = 0 Then UpdateCF()
						' After a successful save the form resets to a blank new line. GetPOData
						' is called again so that MaxLine, and with it the next line number,
						' reflects the line just added.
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
					Case "ChangeType"
						SetFocus("FieldSetKey")
					' The three markup commands differ only in what they refresh and where the
					' cursor lands. The item variant reloads item defaults first so the
					' description matches the newly entered item.
					Case "GetMarkupP"
						GetMarkup()
						If Not ProjectLocked() Then SetFocus("ProjectNumber")
					Case "GetMarkupT"
						GetMarkup()
						SetFocus("TaskID")
					Case "GetMarkupI"
						GetItemDefaults()
						GetMarkup()
						SetFocus("ItemID")

					Case "Approve"
						Approve()
					Case "SubmitForApproval"
						SubmitForApproval()
					' ReopenLine and CloseLine use the current detail key, so ClearForm, which
					' zeroes that key, must run after them.
					Case "Open All Spots"
						ReopenLine()
						mbAddMode = True
						ClearForm()
					Case "Close All Spots"
						CloseLine()
						mbAddMode = True
						ClearForm()
					Case "Prebill"
						Prebill()
					Case "Close"
						Close()
					Case "Unapprove"
						Unapprove()
					Case "Copy"
						CopyPO()
					Case "Print"
						Print()
					Case "PrintTraffic"
						PrintTraffic()
					Case "Copy Line"
						' CopyLine returns 0 when no new key comes back, and then the page stays
						' on the current line instead of redirecting.
						Dim plNewPODetailKey As Long = CopyLine()
						If plNewPODetailKey > 0 Then
							SetLastUpdateBy()
							Response.Redirect(u.BuildLink("bc_detail.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey & "&PurchaseOrderDetailKey=" & plNewPODetailKey))
						End If
					Case "CloseSpot"
						' Both spot toggles act on the key posted in the hidden spotPODKey field,
						' not on mlPurchaseOrderDetailKey.
						CloseSpot()
					Case "OpenSpot"
						OpenSpot()
				End Select
			End If
			'-------------------------------------------------------------------------------------------------
			GetList()
			msCustomFields = moCF.RenderForInput(False)

			'-------------------------------------------------------------------------------------------------
			With ctlFormTabs
				.Theme = mlTheme
				.CCSection = GALTEVIO.Framework.Controls.CCSection.Media
				.AddCrumb("Edit Order" & " (" & msPurchaseOrderNumber & ")")
				.AddTab("Order Info", u.BuildLink("bc_header.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey), 80)
				.AddTab("Address / Instructions", u.BuildLink("bc_headeraddr.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey), 80)
				.AddSelectedTab("Line Items", 80)
				.AddTab("Traffic", u.BuildLink("bc_traffic.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey), 80)
				.AddTab("Vendor Invoices", u.BuildLink("bc_voucher.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey), 80)
				.AddTab("Client Invoices", u.BuildLink("bc_invoice.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey), 80)

				' Status 4 is the value Approve writes. Below it, direct approval is offered only
				' when the net is within the user's PO limit and the header names this user as
				' approver; otherwise, for status 1 or 3, the order can be submitted for approval.
				If miStatus < 4 Then
					If mcNetAmount <= s.POLimit And mlApprovedByKey = s.UserKey Then
						.AddAction("Approve", "Submit('Approve');", "#")
					Else
						If miStatus = 1 Or miStatus = 3 Then
							.AddAction("Submit for Approval", "Submit('SubmitForApproval');", "#")
						End If
					End If
				Else
					' Unapprove needs the right, no vendor-applied net, no billing and a header
					' that is not a billing-detail order. Prebill additionally needs a header
					' project.
					If s.Right("accteditanytime") And mcAppliedNet = 0 And miBilled = 0 And miBillingDetailPO = 0 Then .AddAction("Unapprove", "Submit('Unapprove');", "#")
					If miClosed = 0 And miBillingDetailPO = 0 And miStatus = 4 Then .AddAction("Close PO", "Submit('Close');", "#")
					If s.Right("billingeditinvoice") And mlHeaderProjectKey > 0 And miBilled = 0 And miBillingDetailPO = 0 Then .AddAction("Prebill Order", "Submit('Prebill');", "#")
				End If

				.AddAction("Print", "Submit('Print');", "#")
				.AddAction("Print Traffic", "Submit('PrintTraffic');", "#")
			End With
			'-------------------------------------------------------------------------------------------------

			'Lock office if client link code is set or project number is entered
			If miBCClientLink = 1 Then
				If mlProjectKey > 0 Or msProjectNumber <> "" Then mbLockOffice = True
			Else
				If mlMediaEstimateKey > 0 Then mbLockOffice = True
			End If

			'Undo changes after invoicing option to still update is on and there are spots not invoiced.
			If miLineClosed = 0 And (miNbrOfSpots > miBilledSpotCnt Or miAllowChangesAfterClientInvoice = 1) And miBillingDetailPOD = 0 And miClosed = 0 Then
				mbSelectUpdateLock = False
				ctlFormButtons.AddButton(" Save ")
			Else
				' For an existing line that fails those tests, Save is still shown but with the
				' update lock set. A new line in that state gets no Save button.
				If mlPurchaseOrderDetailKey > 0 Then
					mbSelectUpdateLock = True
					ctlFormButtons.AddButton(" Save ")
				End If
			End If

			ctlFormButtons.AddButton("Cancel")
			If Not mbAddMode Then
				ctlFormButtons.AddButton(" New ")
				' Delete appears only when nothing has been applied, nothing billed and the line
				' is not a billing-detail line. The stored procedure in Delete checks again and
				' returns codes for these cases.
				If mcLineAppliedNet = 0 And mcAmountBilled = 0 And miBillingDetailPOD = 0 Then ctlFormButtons.AddButton("Delete")
			End If
			If mlPurchaseOrderDetailKey > 0 Then
				' Revisions and spot open/close apply only to saved lines. Billing-detail lines
				' cannot be closed in bulk from here.
				ctlFormButtons.AddButton("Add Revision", "javascript:AddAdjustment(" & miShowAdjustmentsAsSingleLine & ");")
				If miLineClosed = 0 Then
					If miBillingDetailPOD = 0 Then ctlFormButtons.AddButton("Close All Spots")
				Else
					ctlFormButtons.AddButton("Open All Spots")
				End If
			End If
			If Not mbAddMode Then ctlFormButtons.AddButton("Copy Line")

			AddSecondButton()

			' These hidden fields carry state to the next postback. ReadForm reads AddMode,
			' SelectUpdateLock, the grid size values, keys, totals and billing flags back from
			' them instead of recomputing them.
			AddField("AddMode", CStr(mbAddMode))
			AddField("FlightGridColSpan", CStr(miFlightGridColSpan))
			AddField("FlightGridWidth", CStr(miFlightGridWidth))
			AddField("PurchaseOrderDetailKey", CStr(mlPurchaseOrderDetailKey))
			AddField("PurchaseOrderKey", CStr(mlPurchaseOrderKey))
			AddField("LineNumber", CStr(mlLineNumber))
			AddField("AdjustmentNumber", CStr(mlAdjustmentNumber))
			AddField("MediaRevisionReasonKey", CStr(mlMediaRevisionReasonKey))
			AddField("CustomFieldKey", CStr(mlCustomFieldKey))
			AddField("MarkupMode", CStr(miMarkupMode))
			AddField("LineAppliedNet", CStr(mcLineAppliedNet))
			AddField("AmountBilled", CStr(mcAmountBilled))
			AddField("BCAmountBilled", CStr(mcBCAmountBilled))
			AddField("UserDate1Days", CStr(mlUserDate1Days))
			AddField("UserDate2Days", CStr(mlUserDate2Days))
			AddField("UserDate3Days", CStr(mlUserDate3Days))
			AddField("UserDate4Days", CStr(mlUserDate4Days))
			AddField("UserDate5Days", CStr(mlUserDate5Days))
			AddField("UserDate6Days", CStr(mlUserDate6Days))
			AddField("NbrOfSpots", CStr(miNbrOfSpots))
			AddField("BCClientLink", CStr(miBCClientLink))

			AddField("BillingDetailPO", CStr(miBillingDetailPO))
			AddField("BillingDetailPOD", CStr(miBillingDetailPOD))
			AddField("BillingID", CStr(miBillingID))

			AddField("LinkID", msLinkID)
			' Written empty. CloseSpot and OpenSpot read the spot's detail key from this field,
			' and the links in RenderSpots pass that key to SetSpotStatus.
			AddField("spotPODKey", "")
			AddField("SelectUpdateLock", CStr(mbSelectUpdateLock))

			' The field set is written as hidden values only for existing lines; ReadForm reads
			' FieldSetKey and FieldSetName from the form in both modes.
			If Not mbAddMode Then
				AddField("FieldSetKey", CStr(mlFieldSetKey))
				AddField("FieldSetName", msFieldSetName)
			End If

			' On a postback mbLockOffice is still False when ReadForm runs, because nothing before
			' it sets the flag. The office written here is therefore always read back.
			If mbLockOffice And Not mbSelectUpdateLock Then
				AddField("OfficeKey", CStr(mlOfficeKey))
				AddField("OfficeName", msOfficeName)
			End If

		End Sub

		''' <summary>
		''' On success the new order's identity comes back and the user is redirected to its header
		''' page, which ends this request. A return value of -1 adds an error and keeps the current
		''' page.
		''' </summary>
		Private Sub CopyPO()
			'-------------------------------------------------------------------------------------------------
			' Procedure:	CopyPO
			' Purpose:		Copies the current PO to a new PO
			'-------------------------------------------------------------------------------------------------
			d.RemoveParameters()
			d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, CObj(mlPurchaseOrderKey))
			d.AddParameter("@CreatedByKey", SqlDbType.Int, 16, CObj(s.UserKey))
			d.AddParameter("@OrderedBy", SqlDbType.VarChar, 200, CObj(s.UserName))
			d.AddIdentity("@oIdentity")
			d.ExecNonQuery("sptPurchaseOrderCopy")

			If d.ErrorCount = 0 Then
				If d.ReturnValue < 0 Then
					Select Case d.ReturnValue
						Case -1
							u.ErrorAdd("This PO did not copy, there may be a problenm with the data")
					End Select
					mbAddMode = False
				Else
					mlNewPurchaseOrderKey = d.GetIdentity("@oIdentity")
					Response.Redirect(u.BuildLink("../media/bc_header.aspx", "PurchaseOrderKey=" & mlNewPurchaseOrderKey))
				End If
			End If
		End Sub

		''' <summary>
		''' Builds the office drop-down for the markup, selecting mlOfficeKey and passing the
		''' header's GL company key.
		''' </summary>
		Protected Function OfficeDD() As String
			'-------------------------------------------------------------------------------------------------
			Return f.GetOfficeDD(s, 1, "", mlOfficeKey, mlHeaderGLCompanyKey, "transactions")
			'-------------------------------------------------------------------------------------------------
		End Function

		''' <summary>
		''' Builds the department drop-down for the markup with mlDepartmentKey selected.
		''' </summary>
		Protected Function DepartmentDD() As String
			'-------------------------------------------------------------------------------------------------
			Return f.GetDepartmentDD(s.CompanyKey, 1, "", mlDepartmentKey)
			'-------------------------------------------------------------------------------------------------
		End Function

		''' <summary>
		''' Resets the line fields to a new-line state while keeping the header values loaded by
		''' GetPOData. The order of its steps matters because the class and markup defaults depend
		''' on those header values.
		''' </summary>
		Private Sub ClearForm()
			'-------------------------------------------------------------------------------------------------
			' Procedure:	ClearForm
			' Purpose:		Clears all of the form variables
			'-------------------------------------------------------------------------------------------------
			mlPurchaseOrderDetailKey = 0
			' The next line number comes from the header's MaxLine. For example, a MaxLine of 3
			' gives a new line number of 4.
			mlLineNumber = mlLineCount + 1
			mlAdjustmentNumber = 0
			mlMediaRevisionReasonKey = 0
			msLinkID = Nothing
			msShortDescription = Nothing
			msLongDescription = Nothing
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
			' Picks the detail field set tied to the order's type, or 0 when the order has no
			' type.
			SetDefaultFS()
			msFieldSetName = ""
			miLineClosed = 0
			msOrderDays = ""
			msOrderTime = ""
			msOrderLength = ""
			miNbrOfSpots = 0
			msDetailOrderDate = ""
			msDetailOrderEndDate = ""
			mlInvoiceKey = 0

			' Under a header project the office is locked and the class default comes from that
			' project. Otherwise the session's default class is used.
			If mlHeaderProjectKey > 0 Then
				mbLockOffice = True
				msClassID = f.DefaultClassID(s.CompanyKey, mlHeaderProjectKey)
			Else
				msClassID = s.Session("GL_DefaultClassID")
			End If

			' The department is cleared only when there is no item, since GetItemDefaults may have
			' set it from the item.
			If msItemID.Length = 0 Then mlDepartmentKey = 0

			' Reloads the spot grid for detail key zero, which also resets miNbrOfSpots, the
			' billed and applied counts and both invoice grids for the blank line.
			GetSpotData()

			' Markup mode 2 uses the header commission directly. Any other mode looks up a
			' broadcast commission from the header project, task and item.
			miMarkupMode = miHeaderGetMarkupFrom
			If miMarkupMode <> 2 Then
				mdMarkup = f.GetBroadcastCommission(mlCompanyKey, mlHeaderProjectKey, msTaskID, msItemID)
			Else
				mdMarkup = mdHeaderMarkup
			End If

			' Clearing ObjectFieldSetKey before LoadCF keeps the previous line's custom field
			' record from loading for the new line.
			moCF.ObjectFieldSetKey = 0
			LoadCF()

			SetFocus("FieldSetKey")
			' A second fallback in case the project returned no default class.
			If msClassID.Length = 0 Then msClassID = s.Session("GL_DefaultClassID")
			miBillingDetailPOD = 0
			miBillingID = 0
			'-------------------------------------------------------------------------------------------------
		End Sub


		''' <summary>
		''' Rebuilds all line fields and a fresh spot DataTable from the posted form. Hidden fields
		''' written by Page_Load and RenderSpots are read back here and stand in for values the page
		''' does not reload on a postback.
		''' </summary>
		Private Sub ReadForm()
			'-------------------------------------------------------------------------------------------------
			' Procedure:	ReadForm
			' Purpose:		Reads all data from the form
			'-------------------------------------------------------------------------------------------------
			Dim iSpotTotal As Integer = 0

			'Get the command button clicked
			GetButton("Save")
			'Basic Information
			mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False)
			' These carry the lock flag and grid sizing from the previous render. The second
			' argument of each call is the value used when the field is blank.
			mbSelectUpdateLock = u.OverrideBlank(Request.Form("SelectUpdateLock"), False)
			miFlightGridColSpan = u.OverrideBlank(Request.Form("FlightGridColSpan"), 1)
			miFlightGridWidth = u.OverrideBlank(Request.Form("FlightGridWidth"), 350)

			mlAdjustmentNumber = u.OverrideBlank(Request.Form("AdjustmentNumber"), 0)
			mlMediaRevisionReasonKey = u.OverrideBlank(Request.Form("MediaRevisionReasonKey"), 0)

			' This guard never skips on a postback, because mbLockOffice is False at this point;
			' see the note at the office hidden fields in Page_Load.
			If Not mbLockOffice Then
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

			' The trailing numbers are the decimal places kept: 4 for unit rate and commission, 2
			' for money amounts. The message is the error text used for non-numeric input.
			mcUnitCost = u.OverrideBlank(Request.Form("UnitCost"), 0, "The Unit Rate is not a valid number", 4)
			msLinkID = u.OverrideBlank(Request.Form("LinkID"))
			msUnitDescription = u.OverrideBlank(Request.Form("UnitDescription"), "")
			mcTotalCost = u.OverrideBlank(Request.Form("TotalCost"), 0, "The Net amount is not a valid number", 2)
			miBillable = 1
			mdMarkup = u.OverrideBlank(Request.Form("Markup"), 0, "The commission is not a valid number", 4)
			mcBillableCost = u.OverrideBlank(Request.Form("BillableCost"), 0, "The Gross Amount is not a valid number", 2)
			mlCustomFieldKey = u.OverrideBlank(Request.Form("CustomFieldKey"), 0)
			mlFieldSetKey = u.OverrideBlank(Request.Form("FieldSetKey"), 0)
			msFieldSetName = u.OverrideBlank(Request.Form("FieldSetName"))

			' With no posted value the mode defaults to 2, the header-commission mode.
			miMarkupMode = u.OverrideBlank(Request.Form("MarkupMode"), 2)
			msOrderDays = u.OverrideBlank(Request.Form("OrderDays"))
			msOrderTime = u.OverrideBlank(Request.Form("OrderTime"))
			msOrderLength = u.OverrideBlank(Request.Form("OrderLength"))
			mcLineAppliedNet = u.OverrideBlank(Request.Form("LineAppliedNet"), 0, "", 2)
			mcAmountBilled = u.OverrideBlank(Request.Form("AmountBilled"), 0, "", 2)
			mcBCAmountBilled = u.OverrideBlank(Request.Form("BCAmountBilled"), 0, "", 2)
			miNbrOfSpots = u.OverrideBlank(Request.Form("NbrOfSpots"), 0)
			miBCClientLink = u.OverrideBlank(Request.Form("BCClientLink"), 1)
			' Line-level dates are posted only for the summary interval (3). Other intervals blank
			' them here, and in add mode they may be filled from the first spot with a quantity.
			If mlFlightInterval = 3 Then
				msDetailOrderDate = u.ToSystemDate(Request.Form("DetailOrderDate"))
				msDetailOrderEndDate = u.ToSystemDate(Request.Form("DetailOrderEndDate"))
			Else
				msDetailOrderDate = ""
				msDetailOrderEndDate = ""
			End If


			miBillingDetailPO = u.OverrideBlank(Request.Form("BillingDetailPO"), 0)
			miBillingDetailPOD = u.OverrideBlank(Request.Form("BillingDetailPOD"), 0)
			miBillingID = u.OverrideBlank(Request.Form("BillingID"), 0)

			' The schema mirrors the columns that Insert and Update read from each row. Dates are
			' typed DateTime, so blank values must reach the row as the value that u.DBValue or
			' u.ToSystemDate returns for them.
			mdtSpots = New DataTable
			mdtSpots.Columns.Add("PurchaseOrderDetailKey", Type.GetType("System.Int32"))
			mdtSpots.Columns.Add("SpotGridLineNbr", Type.GetType("System.Int32"))
			mdtSpots.Columns.Add("DetailOrderDate", Type.GetType("System.DateTime"))
			mdtSpots.Columns.Add("DetailOrderEndDate", Type.GetType("System.DateTime"))
			mdtSpots.Columns.Add("IntervalGroup", Type.GetType("System.Int32"))
			mdtSpots.Columns.Add("Quantity", Type.GetType("System.Double"))
			mdtSpots.Columns.Add("BillableCost", Type.GetType("System.Double"))
			mdtSpots.Columns.Add("TotalCost", Type.GetType("System.Double"))
			mdtSpots.Columns.Add("PreBilled", Type.GetType("System.Int32"))
			mdtSpots.Columns.Add("UserDate1", Type.GetType("System.DateTime"))
			mdtSpots.Columns.Add("UserDate2", Type.GetType("System.DateTime"))
			mdtSpots.Columns.Add("UserDate3", Type.GetType("System.DateTime"))
			mdtSpots.Columns.Add("UserDate4", Type.GetType("System.DateTime"))
			mdtSpots.Columns.Add("UserDate5", Type.GetType("System.DateTime"))
			mdtSpots.Columns.Add("UserDate6", Type.GetType("System.DateTime"))
			mdtSpots.Columns.Add("InvoiceLineKey", Type.GetType("System.Int32"))
			mdtSpots.Columns.Add("Closed", Type.GetType("System.Int32"))

			Dim i As Integer
			Dim oDataRow As DataRow
			Dim sQuantity As String
			Dim sDate As String
			Dim lInvoiceLineKey As Long
			Dim bUpdateQty As Boolean

			' The loop reads suffixes 1 through NbrOfSpots, matching the SpotGridLineNbr suffixes
			' RenderSpots wrote. If NbrOfSpots is 0 the table stays empty and no spots are
			' entered.
			For i = 1 To miNbrOfSpots
				oDataRow = mdtSpots.NewRow

				oDataRow("PurchaseOrderDetailKey") = u.DBValue(Request.Form("PurchaseOrderDetailKey_" & i))
				oDataRow("SpotGridLineNbr") = u.DBValue(Request.Form("SpotGridLineNbr_" & i))
				oDataRow("DetailOrderDate") = u.ToSystemDate(Request.Form("DetailOrderDate_" & i))
				oDataRow("DetailOrderEndDate") = u.ToSystemDate(Request.Form("DetailOrderEndDate_" & i))
				oDataRow("IntervalGroup") = u.DBValue(Request.Form("IntervalGroup_" & i))
				oDataRow("BillableCost") = u.DBValue(Request.Form("BillableCost_" & i))
				oDataRow("TotalCost") = u.DBValue(Request.Form("TotalCost_" & i))
				oDataRow("PreBilled") = u.DBValue(Request.Form("PreBilled_" & i))
				lInvoiceLineKey = CLng(u.DBValue(Request.Form("InvoiceLineKey_" & i)))

				' A spot tied to a client invoice, when edits after invoicing are not allowed,
				' takes its quantity from the hidden BilledQuantity that RenderSpots writes for
				' billed rows. Its quantity is not validated and its user dates are not read.
				If lInvoiceLineKey > 0 And miAllowChangesAfterClientInvoice = 0 Then
					bUpdateQty = False
					sQuantity = Request.Form("BilledQuantity_" & i)
				Else
					bUpdateQty = True
					sQuantity = Request.Form("Quantity_" & i)
				End If
				oDataRow("InvoiceLineKey") = lInvoiceLineKey
				oDataRow("Closed") = u.DBValue(Request.Form("Closed_" & i))
				If bUpdateQty Then
					' An invalid quantity adds the error and stores 0, so the rest of the form is
					' still read and every error is reported together.
					If u.ValidateNumber(sQuantity, "The quantity '" & sQuantity & "' for " & Request.Form("DetailOrderDate_" & i) & " is not a valid number") Then
						oDataRow("Quantity") = u.DBValue(sQuantity)
					Else
						oDataRow("Quantity") = 0
					End If
					' Absolute values are summed so that negative spots also count as entered. For
					' example, quantities -2 and 2 give a total of 4, not 0, and mbSpotsEntered
					' becomes True.
					iSpotTotal = iSpotTotal + Math.Abs(oDataRow("Quantity"))
					' In add mode the first period with a nonzero quantity supplies the line's
					' start and end dates, unless the summary interval already posted them.
					If mbAddMode And Math.Abs(oDataRow("Quantity")) <> 0 And msDetailOrderDate.Length = 0 Then
						msDetailOrderDate = CType(oDataRow("DetailOrderDate"), String)
						msDetailOrderEndDate = CType(oDataRow("DetailOrderEndDate"), String)
					End If
				Else
					oDataRow("Quantity") = u.DBValue(sQuantity)
					iSpotTotal = iSpotTotal + Math.Abs(oDataRow("Quantity"))
				End If

				' The same pattern repeats for all six user dates. A date is read only when the
				' matching MediaBroadcast caption is not blank, which is also when RenderSpots
				' shows its column; an invalid date adds an error and stores a blank value.
				If bUpdateQty Then
					If Len(s.LangS("MediaBroadcast1")) > 0 Then
						sDate = u.ToSystemDate(Request.Form("UserDate1_" & i))
						If u.ValidateDate(sDate, "The " & s.LangS("MediaBroadcast1") & " '" & sDate & "' for " & Request.Form("DetailOrderDate_" & i) & " is not a valid date") Then
							oDataRow("UserDate1") = u.DBValue(sDate)
						Else
							oDataRow("UserDate1") = u.DBValue("")
						End If
					Else
						oDataRow("UserDate1") = u.DBValue("")
					End If
				Else
					oDataRow("UserDate1") = u.DBValue("")
				End If
				If bUpdateQty Then
					If Len(s.LangS("MediaBroadcast2")) > 0 Then
						sDate = u.ToSystemDate(Request.Form("UserDate2_" & i))
						If u.ValidateDate(sDate, "The " & s.LangS("MediaBroadcast2") & " '" & sDate & "' for " & Request.Form("DetailOrderDate_" & i) & " is not a valid date") Then
							oDataRow("UserDate2") = u.DBValue(sDate)
						Else
							oDataRow("UserDate2") = u.DBValue("")
						End If
					Else
						oDataRow("UserDate2") = u.DBValue("")
					End If
				Else
					oDataRow("UserDate2") = u.DBValue("")
				End If
				If bUpdateQty Then
					If Len(s.LangS("MediaBroadcast3")) > 0 Then
						sDate = u.ToSystemDate(Request.Form("UserDate3_" & i))
						If u.ValidateDate(sDate, "The " & s.LangS("MediaBroadcast3") & " '" & sDate & "' for " & Request.Form("DetailOrderDate_" & i) & " is not a valid date") Then
							oDataRow("UserDate3") = u.DBValue(sDate)
						Else
							oDataRow("UserDate3") = u.DBValue("")
						End If
					Else
						oDataRow("UserDate3") = u.DBValue("")
					End If
				Else
					oDataRow("UserDate3") = u.DBValue("")
				End If
				If bUpdateQty Then
					If Len(s.LangS("MediaBroadcast4")) > 0 Then
						sDate = u.ToSystemDate(Request.Form("UserDate4_" & i))
						If u.ValidateDate(sDate, "The " & s.LangS("MediaBroadcast4") & " '" & sDate & "' for " & Request.Form("DetailOrderDate_" & i) & " is not a valid date") Then
							oDataRow("UserDate4") = u.DBValue(sDate)
						Else
							oDataRow("UserDate4") = u.DBValue("")
						End If
					Else
						oDataRow("UserDate4") = u.DBValue("")
					End If
				Else
					oDataRow("UserDate4") = u.DBValue("")
				End If
				If bUpdateQty Then
					If Len(s.LangS("MediaBroadcast5")) > 0 Then
						sDate = u.ToSystemDate(Request.Form("UserDate5_" & i))
						If u.ValidateDate(sDate, "The " & s.LangS("MediaBroadcast5") & " '" & sDate & "' for " & Request.Form("DetailOrderDate_" & i) & " is not a valid date") Then
							oDataRow("UserDate5") = u.DBValue(sDate)
						Else
							oDataRow("UserDate5") = u.DBValue("")
						End If
					Else
						oDataRow("UserDate5") = u.DBValue("")
					End If
				Else
					oDataRow("UserDate5") = u.DBValue("")
				End If
				If bUpdateQty Then
					If Len(s.LangS("MediaBroadcast6")) > 0 Then
						sDate = u.ToSystemDate(Request.Form("UserDate6_" & i))
						If u.ValidateDate(sDate, "The " & s.LangS("MediaBroadcast6") & " '" & sDate & "' for " & Request.Form("DetailOrderDate_" & i) & " is not a valid date") Then
							oDataRow("UserDate6") = u.DBValue(sDate)
						Else
							oDataRow("UserDate6") = u.DBValue("")
						End If
					Else
						oDataRow("UserDate6") = u.DBValue("")
					End If
				Else
					oDataRow("UserDate6") = u.DBValue("")
				End If
				mdtSpots.Rows.Add(oDataRow)
			Next

			' Only the sum matters here. With no spots posted the total stays 0 and mbSpotsEntered
			' is False.
			If iSpotTotal <> 0 Then
				mbSpotsEntered = True
			Else
				mbSpotsEntered = False
			End If

			'-------------------------------------------------------------------------------------------------
		End Sub

		''' <summary>
		''' Resolves the posted IDs to keys and records errors for each failed rule. It returns True
		''' only when no errors exist, so Insert and Update write nothing on failure.
		''' </summary>
		Private Function ValidateForm() As Boolean
			'-------------------------------------------------------------------------------------------------

			ProjectValidations()

			'Validate Task ID
			If msProjectNumber.Length > 0 Then
				If msTaskID.Length = 0 Then
					mlTaskKey = 0
					If s.RequireTasks Then u.ErrorAdd("A Task ID is required with a Project Number")
				Else
					' Returns the task key when valid, or a code of 0 or less. Code -2 blocks
					' charging a completed task and -3 blocks changing a line whose previous task
					' is complete, each subject to the user's rights.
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
						' The key is zeroed after any failure so that a negative code never
						' reaches the database.
						mlTaskKey = 0
					End If
				End If
			End If

			' The Office, Department, Item and Class requirements each come from a company setting
			' on the session; a blank value is an error only when its setting is on.
			If s.RequireOffices Then If mlOfficeKey = 0 Then u.ErrorAdd("An Office is required")
			If s.RequireDepartments Then If mlDepartmentKey = 0 Then u.ErrorAdd("A Department is required")

			' With client link 1 the order must have a project. Note that an invalid project
			' number also leaves mlProjectKey at 0 here, so both messages can appear together.
			If miBCClientLink = 1 Then If mlProjectKey = 0 Then u.ErrorAdd("A project is required to link this order to a client")
			If msItemID.Length > 0 Then
				' The item must resolve as a service item; 0 means no match.
				mlItemKey = f.ValidItemID(s.CompanyKey, msItemID, GALTEVIO.Framework.ItemType.Service)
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

			' For the summary interval the line dates must exist, parse and fall inside the header
			' flight. DateDiff counts days from flight date to line date, so a start one day
			' before the flight start gives -1 and fails.
			If mlFlightInterval = 3 Then
				If msDetailOrderDate.Length > 0 Then
					If u.ValidateDate(msDetailOrderDate, "The start date is not a valid date format") Then
						If msFlightStartDate.Length > 0 Then If DateDiff(DateInterval.Day, Convert.ToDateTime(msFlightStartDate), Convert.ToDateTime(msDetailOrderDate)) < 0 Then u.ErrorAdd("The start date cannot be before the flight start date")
						If msFlightEndDate.Length > 0 Then If DateDiff(DateInterval.Day, Convert.ToDateTime(msFlightEndDate), Convert.ToDateTime(msDetailOrderDate)) > 0 Then u.ErrorAdd("The start date cannot be after the flight end date")
					End If
				Else
					u.ErrorAdd("A start date is required")
				End If
				If msDetailOrderEndDate.Length > 0 Then
					If u.ValidateDate(msDetailOrderEndDate, "The end date is not a valid date format") Then
						If msFlightEndDate.Length > 0 Then If DateDiff(DateInterval.Day, Convert.ToDateTime(msFlightEndDate), Convert.ToDateTime(msDetailOrderEndDate)) > 0 Then u.ErrorAdd("The end date cannot be after the flight end date")
						If msFlightStartDate.Length > 0 Then If DateDiff(DateInterval.Day, Convert.ToDateTime(msFlightStartDate), Convert.ToDateTime(msDetailOrderEndDate)) < 0 Then u.ErrorAdd("The end date cannot be before the flight start date")
					End If
				Else
					u.ErrorAdd("An end date is required")
				End If
			End If

			' Only a new line must have spots; an existing line may be saved with every quantity
			' at zero.
			If mbAddMode Then
				If Not mbSpotsEntered Then
					u.ErrorAdd("At least one period must have spots entered")
				End If
			End If

			If u.ErrorCount > 0 Then
				' Custom fields are still written on a validation failure, so the values entered
				' are kept in the custom field record.
				UpdateCF()
				Return False
			Else
				Return True
			End If

			'-------------------------------------------------------------------------------------------------
		End Function

		Private Sub Cancel()
			'-------------------------------------------------------------------------------------------------
			Response.Redirect(msListingPage)
			'-------------------------------------------------------------------------------------------------
		End Sub

		''' <summary>
		''' Loads the two broadcast preferences used for invoiced spots and revision display,
		''' keeping the field defaults when no preference row exists.
		''' </summary>
		Private Sub GetPreferences()
			'------------------------------------------------------------------------------------------------
			' Procedure:	GetPreferences
			' Purpose:		Reads the company preference information
			'-------------------------------------------------------------------------------------------------
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, CObj(s.CompanyKey))
			row = d.ExecuteDataRow("sptPreferenceGet")
			If d.Populated Then
				' Null preference values fall back to 0 (invoiced spots locked) and 1 (revisions
				' shown as a single line).
				miAllowChangesAfterClientInvoice = u.OverrideNull(row("BCAllowChangesAfterClientInvoice"), CInt(0))
				miShowAdjustmentsAsSingleLine = u.OverrideNull(row("BCShowAdjustmentsAsSingleLine"), CInt(1))
			End If
			'-------------------------------------------------------------------------------------------------
		End Sub

		''' <summary>
		''' Copies the saved line into the page fields. If the key finds no row the form is cleared
		''' to a new line instead.
		''' </summary>
		Private Sub GetData()
			'-------------------------------------------------------------------------------------------------
			' Procedure:	GetData
			' Purpose:		Sets the form values from the database
			'-------------------------------------------------------------------------------------------------
			d.RemoveParameters()
			d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, CObj(mlPurchaseOrderDetailKey))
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
				mcUnitCost = u.OverrideNull(row("UnitCost"), 0, 4)
				msUnitDescription = u.OverrideNull(row("UnitDescription"), "")
				mcTotalCost = u.OverrideNull(row("TotalCost"), 0, 2)
				miBillable = u.OverrideNull(row("Billable"), 0)
				mdMarkup = u.OverrideNull(row("Markup"), 0, 4)
				mcBillableCost = u.OverrideNull(row("BillableCost"), 0, 2)
				mlCustomFieldKey = u.OverrideNull(row("CustomFieldKey"), 0)
				mlQuoteReplyDetailKey = u.OverrideNull(row("QuoteReplyDetailKey"), 0)
				mlInvoiceLineKey = u.OverrideNull(row("InvoiceLineKey"), 0)
				' TotalAppliedCost feeds the Delete-button test in Page_Load and is posted back as
				' LineAppliedNet.
				mcLineAppliedNet = u.OverrideNull(row("TotalAppliedCost"), 0, 2)
				' AmountBilled is read into both the line field and mcAmountBilled; the latter is
				' also part of the Delete-button test in Page_Load.
				mcLineAmountBilled = u.OverrideNull(row("AmountBilled"), 0, 2)
				msInvoiceNumber = u.OverrideNull(row("InvoiceNumber"))
				mlInvoiceKey = u.OverrideNull(row("InvoiceKey"), 0)
				' A null field set name is shown as "General", the same label LineTypeDD uses.
				msFieldSetName = u.OverrideNull(row("FieldSetName"), "General")
				miLineClosed = u.OverrideNull(row("LinesClosed"), 0)
				mcAmountBilled = u.OverrideNull(row("AmountBilled"), 0, 2)
				mcBCAmountBilled = u.OverrideNull(row("BCAmountBilled"), 0, 2)

				msOrderDays = u.OverrideNull(row("OrderDays"))
				msOrderTime = u.OverrideNull(row("OrderTime"))
				msOrderLength = u.OverrideNull(row("OrderLength"))
				' As in ReadForm, line dates are kept only for the summary interval (3).
				If mlFlightInterval = 3 Then
					msDetailOrderDate = u.OverrideNull(row("DetailOrderDate"))
					msDetailOrderEndDate = u.OverrideNull(row("DetailOrderEndDate"))
				Else
					msDetailOrderDate = ""
					msDetailOrderEndDate = ""
				End If
				' Line-level billing-detail flag. A nonzero value hides Delete and "Close All
				' Spots" and forces the locked Save branch in Page_Load.
				miBillingDetailPOD = u.OverrideNull(row("BillingDetail"), 0)

				mlOfficeKey = u.OverrideNull(row("OfficeKey"), 0)
				msOfficeName = u.OverrideNull(row("OfficeName"), "")
				mlDepartmentKey = u.OverrideNull(row("DepartmentKey"), 0)

			Else
				ClearForm()
			End If
			'-------------------------------------------------------------------------------------------------
		End Sub

		''' <summary>
		''' Loads the spot grid for the current line, the billed and applied invoice grids, and the
		''' user-date column count. GetData or ClearForm must set the detail key and GetPOData the
		''' flight interval before it runs.
		''' </summary>
		Private Sub GetSpotData()
			'-------------------------------------------------------------------------------------------------
			d.RemoveParameters()
			d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, CType(mlPurchaseOrderKey, Object))
			d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, CType(mlPurchaseOrderDetailKey, Object))
			d.AddParameter("@Interval", SqlDbType.Int, 16, CType(mlFlightInterval, Object))
			mdtSpots = d.ExecuteDataTable("sptPurchaseOrderDetailBCGet")
			' NbrOfSpots is posted back and bounds ReadForm's loop, so it must equal the number of
			' grid rows RenderSpots writes.
			miNbrOfSpots = mdtSpots.Rows.Count

			'Populate Grid with billed / mailed spots
			d.RemoveParameters()
			d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, CType(mlPurchaseOrderKey, Object))
			d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, CType(mlPurchaseOrderDetailKey, Object))
			mdtDetailBilledSpots = d.ExecuteDataTable("sptPurchaseOrderDetailBCGetBilledSpots")
			' The filter is applied to a copy's view, so mdtDetailBilledSpots itself stays
			' unfiltered. For example, 6 spots with 4 invoiced give a billed count of 4, which
			' Page_Load compares with miNbrOfSpots.
			mvDetailBilledSpots = mdtDetailBilledSpots.Copy.DefaultView
			mvDetailBilledSpots.RowFilter = "InvoiceLineKey <> 0"
			miBilledSpotCnt = mvDetailBilledSpots.Count
			PageListBilled.DataSource = mvDetailBilledSpots
			PageListBilled.s = s
			PageListBilled.Theme = mlTheme
			PageListBilled.DataBind()

			' No parameters are cleared before this call, so the applied-spots query reuses the
			' order key and detail key set for the billed query above.
			mvDetailAppliedSpots = d.ExecuteDataView("sptPurchaseOrderDetailBCGetAppliedSpots")
			miAppliedSpotCnt = mvDetailAppliedSpots.Count
			PageListApplied.DataSource = mvDetailAppliedSpots
			PageListApplied.s = s
			PageListApplied.Theme = mlTheme
			PageListApplied.DataBind()

			' One column is added for each user date whose caption is not blank, then one for the
			' action column. Starting from 1 with two captions set, the span becomes 1 + 2 + 1 =
			' 4.
			If Len(s.LangS("MediaBroadcast1")) > 0 Then miFlightGridColSpan = miFlightGridColSpan + 1
			If Len(s.LangS("MediaBroadcast2")) > 0 Then miFlightGridColSpan = miFlightGridColSpan + 1
			If Len(s.LangS("MediaBroadcast3")) > 0 Then miFlightGridColSpan = miFlightGridColSpan + 1
			If Len(s.LangS("MediaBroadcast4")) > 0 Then miFlightGridColSpan = miFlightGridColSpan + 1
			If Len(s.LangS("MediaBroadcast5")) > 0 Then miFlightGridColSpan = miFlightGridColSpan + 1
			If Len(s.LangS("MediaBroadcast6")) > 0 Then miFlightGridColSpan = miFlightGridColSpan + 1
			miFlightGridColSpan = miFlightGridColSpan + 1

		End Sub

		''' <summary>
		''' Saves an existing line in three stages. It records the old values, updates the line
		''' header row, then inserts, updates or deletes spot rows from mdtSpots. On success it logs
		''' the changes and reloads the page data from the database.
		''' </summary>
		Private Sub Update()
			'-------------------------------------------------------------------------------------------------
			' Procedure:	Update
			' Purpose:		Updates the current record in the database
			'-------------------------------------------------------------------------------------------------
			Dim iQuantity As Integer
			Dim drow As DataRow

			If ValidateForm() Then
				' Old unit cost, markup, line number and total quantity are captured before any
				' write, so LogChanges can compare them with the saved values afterwards.
				Dim htOriginalPO As New Hashtable

				d.RemoveParameters()
				d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, CObj(mlPurchaseOrderDetailKey))
				row = d.ExecuteDataRow("sptPurchaseOrderDetailGet")
				If d.Populated Then
					htOriginalPO.Clear()
					htOriginalPO.Add("UnitCost", u.OverrideNull(row("UnitCost"), 0, 4))
					htOriginalPO.Add("Markup", u.OverrideNull(row("Markup"), 0, 4))
					htOriginalPO.Add("LineNumber", u.OverrideNull(row("LineNumber"), 0, 4))
				End If
				d.RemoveParameters()
				' The original quantity is the sum over every row sharing this order key and line
				' number, which covers all spot rows of the line.
				row = d.ExecuteDataRow(CommandType.Text, "Select SUM(Quantity) as 'Quantity' from tPurchaseOrderDetail Where PurchaseOrderKey = " & mlPurchaseOrderKey & " and LineNumber = " & mlLineNumber)
				If d.Populated Then
					htOriginalPO.Add("Quantity", u.OverrideNull(row("Quantity"), 0))
				End If

				d.RemoveParameters()
				d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderDetailKey))
				d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey))
				d.AddParameter("@ProjectKey", SqlDbType.Int, 16, CObj(mlProjectKey))
				d.AddParameter("@TaskKey", SqlDbType.Int, 16, CObj(mlTaskKey))
				d.AddParameter("@ItemKey", SqlDbType.Int, 16, u.DBValue(mlItemKey, 0))
				d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(mlClassKey, 0))
				d.AddParameter("@ShortDescription", u.DBValue(msShortDescription))
				' The header row gets no quantity or user dates of its own; those live on the spot
				' rows. Net and gross come from the posted TotalTotalCost and TotalBillableCost,
				' which RenderSpots fills with the unbilled and billed amounts added together.
				d.AddParameter("@Quantity", SqlDbType.Decimal, 16, u.DBValue(""))
				d.AddParameter("@UnitCost", SqlDbType.Money, 16, u.DBValue(mcUnitCost))
				d.AddParameter("@UnitDescription", SqlDbType.VarChar, 30, u.DBValue(msUnitDescription))
				d.AddParameter("@TotalCost", SqlDbType.Money, 16, u.DBValue(Request.Form("TotalTotalCost")))
				d.AddParameter("@UnitRate", SqlDbType.Money, 16, DBNull.Value)
				d.AddParameter("@Billable", SqlDbType.TinyInt, 16, u.DBValue(miBillable))
				d.AddParameter("@Markup", SqlDbType.Decimal, 16, u.DBValue(mdMarkup))
				d.AddParameter("@BillableCost", SqlDbType.Money, 16, u.DBValue(Request.Form("TotalBillableCost")))
				d.AddParameter("@LongDescription", u.DBValue(msLongDescription))
				d.AddParameter("@CustomFieldKey", SqlDbType.Int, 16, u.DBValue(mlCustomFieldKey))
				d.AddParameter("@DetailOrderDate", SqlDbType.SmallDateTime, 16, u.DBValue(msDetailOrderDate))
				d.AddParameter("@DetailOrderEndDate", SqlDbType.SmallDateTime, 16, u.DBValue(msDetailOrderEndDate))
				d.AddParameter("@UserDate1", SqlDbType.SmallDateTime, 16, u.DBValue(""))
				d.AddParameter("@UserDate2", SqlDbType.SmallDateTime, 16, u.DBValue(""))
				d.AddParameter("@UserDate3", SqlDbType.SmallDateTime, 16, u.DBValue(""))
				d.AddParameter("@UserDate4", SqlDbType.SmallDateTime, 16, u.DBValue(""))
				d.AddParameter("@UserDate5", SqlDbType.SmallDateTime, 16, u.DBValue(""))
				d.AddParameter("@UserDate6", SqlDbType.SmallDateTime, 16, u.DBValue(""))
				d.AddParameter("@OrderDays", SqlDbType.VarChar, 50, u.DBValue(msOrderDays))
				d.AddParameter("@OrderTime", SqlDbType.VarChar, 50, u.DBValue(msOrderTime))
				d.AddParameter("@OrderLength", SqlDbType.VarChar, 50, u.DBValue(msOrderLength))
				d.AddParameter("@Taxable", SqlDbType.TinyInt, 16, 0, 0, 0)
				d.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, 0, 0, 0)
				d.AddParameter("@OfficeKey", u.DBValue(mlOfficeKey, 0))
				d.AddParameter("@DepartmentKey", u.DBValue(mlDepartmentKey, 0))
				d.AddParameter("@SelectUpdate", SqlDbType.TinyInt, 16, CObj(u.DBBoolValue(mbSelectUpdateLock)))
				d.ExecNonQuery("sptPurchaseOrderDetailUpdate")

				' Each negative code maps to a fixed message. On any of them no spot is touched
				' and the page is not reloaded.
				If d.ReturnValue < 0 Then
					If d.ReturnValue = -1 Then
						u.ErrorAdd("You can not modify a purchase order line that has spots tied to vendor invoices")
					ElseIf d.ReturnValue = -2 Then
						u.ErrorAdd("The Purchase Order has been closed and can not be updated")
					ElseIf d.ReturnValue = -3 Then
						u.ErrorAdd("The Project Status on the selected project does not allow Expenses to be added")
					ElseIf d.ReturnValue = -4 Then
						u.ErrorAdd("You can not modify a purchase order line that has spots tied to client invoices")
					End If

				Else
					Dim lDetailKey As Long

					' Two passes are needed. New spots (detail key 0) are inserted first, then
					' existing spots are updated or deleted.
					If mdtSpots.Rows.Count > 0 Then
						For Each drow In mdtSpots.Rows
							lDetailKey = CLng(drow("PurchaseOrderDetailKey"))
							' A quantity is taken from a row only when the spot is not tied to a
							' client invoice or the preference allows changes after invoicing.
							If u.DBValue(drow("InvoiceLineKey")) = 0 Or miAllowChangesAfterClientInvoice = 1 Then iQuantity = CInt(drow("Quantity"))
							If lDetailKey = 0 Then
								' Insert new entries to po detail table
								If iQuantity <> 0 Then
									d.RemoveParameters()
									d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey))
									d.AddParameter("@LineNumber", SqlDbType.Int, 16, u.DBValue(mlLineNumber))
									d.AddParameter("@AdjustmentNumber", SqlDbType.Int, 16, u.DBValue(mlAdjustmentNumber))
									d.AddParameter("@Quantity", SqlDbType.Decimal, 16, u.DBValue(CType(drow("Quantity"), Object)))
									d.AddParameter("@DetailOrderDate", SqlDbType.SmallDateTime, 16, u.DBValue(CType(drow("DetailOrderDate"), Object)))
									d.AddParameter("@DetailOrderEndDate", SqlDbType.SmallDateTime, 16, u.DBValue(CType(drow("DetailOrderEndDate"), Object)))
									d.AddParameter("@UserDate1", SqlDbType.SmallDateTime, 16, u.DBValue(CType(drow("UserDate1"), Object)))
									d.AddParameter("@UserDate2", SqlDbType.SmallDateTime, 16, u.DBValue(CType(drow("UserDate2"), Object)))
									d.AddParameter("@UserDate3", SqlDbType.SmallDateTime, 16, u.DBValue(CType(drow("UserDate3"), Object)))
									d.AddParameter("@UserDate4", SqlDbType.SmallDateTime, 16, u.DBValue(CType(drow("UserDate4"), Object)))
									d.AddParameter("@UserDate5", SqlDbType.SmallDateTime, 16, u.DBValue(CType(drow("UserDate5"), Object)))
									d.AddParameter("@UserDate6", SqlDbType.SmallDateTime, 16, u.DBValue(CType(drow("UserDate6"), Object)))
									d.ExecNonQuery("sptPurchaseOrderDetailInsertSpot")

								End If
							End If
						Next

						'Loop through spots grid and update existing spot records
						For Each drow In mdtSpots.Rows
							lDetailKey = CLng(drow("PurchaseOrderDetailKey"))

							If u.DBValue(drow("InvoiceLineKey")) = 0 Or miAllowChangesAfterClientInvoice = 1 Then iQuantity = CInt(drow("Quantity"))
							If lDetailKey > 0 Then
								'existing spot, delete the spot if the quantity of the spot is 0
								If iQuantity = 0 And u.DBValue(drow("InvoiceLineKey")) = 0 Then
									d.RemoveParameters()
									d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, u.DBValue(CType(drow("PurchaseOrderDetailKey"), Object)))
									d.ExecNonQuery("sptPurchaseOrderDetailDeleteSpot")
									If d.ErrorCount = 0 Then
										If d.ReturnValue < 0 Then
											If d.ReturnValue = -2 Then
												u.ErrorAdd("You can not modify a purchase order that has been closed")
											ElseIf d.ReturnValue = -1 Then
												u.ErrorAdd("You can not modify a purchase order line that has a vendor invoice applied")
											End If
										End If
									End If
								Else
									' update spots without vendor invoice attached
									If u.DBValue(drow("InvoiceLineKey")) = 0 Or miAllowChangesAfterClientInvoice = 1 Then
										d.RemoveParameters()
										d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, u.DBValue(CType(drow("PurchaseOrderDetailKey"), Object)))
										d.AddParameter("@Quantity", SqlDbType.Decimal, 16, u.DBValue(CType(drow("Quantity"), Object)))
										d.AddParameter("@DetailOrderDate", SqlDbType.SmallDateTime, 16, u.DBValue(CType(drow("DetailOrderDate"), Object)))
										d.AddParameter("@DetailOrderEndDate", SqlDbType.SmallDateTime, 16, u.DBValue(CType(drow("DetailOrderEndDate"), Object)))
										d.AddParameter("@UserDate1", SqlDbType.SmallDateTime, 16, u.DBValue(CType(drow("UserDate1"), Object)))
										d.AddParameter("@UserDate2", SqlDbType.SmallDateTime, 16, u.DBValue(CType(drow("UserDate2"), Object)))
										d.AddParameter("@UserDate3", SqlDbType.SmallDateTime, 16, u.DBValue(CType(drow("UserDate3"), Object)))
										d.AddParameter("@UserDate4", SqlDbType.SmallDateTime, 16, u.DBValue(CType(drow("UserDate4"), Object)))
										d.AddParameter("@UserDate5", SqlDbType.SmallDateTime, 16, u.DBValue(CType(drow("UserDate5"), Object)))
										d.AddParameter("@UserDate6", SqlDbType.SmallDateTime, 16, u.DBValue(CType(drow("UserDate6"), Object)))
										d.ExecNonQuery("sptPurchaseOrderDetailUpdateSpot")
										If d.ErrorCount = 0 Then
											If d.ReturnValue < 0 Then
												If d.ReturnValue = -1 Then
													u.ErrorAdd("This value could not be updated")
												ElseIf d.ReturnValue = -2 Then
													u.ErrorAdd("The Purchase Order has been closed and can not be updated")
												ElseIf d.ReturnValue = -3 Then
													u.ErrorAdd("The Project Status on the selected project does not allow Expenses to be added")
												End If

											End If
										End If
									End If
								End If
							End If
						Next
					End If
					' Logging uses the values captured before the update. The reloads then refresh
					' fields and the spot grid so the page shows the saved state.
					LogChanges(htOriginalPO)
					SetLastUpdateBy()
					mbAddMode = False
					ctlFormButtons.Updated()
					GetData()
					GetSpotData()
					GetOverBudgetWarning(mlProjectKey, mlTaskKey, mlItemKey)
				End If
			End If
			'-------------------------------------------------------------------------------------------------
		End Sub

		''' <summary>
		''' Creates a new line and then its spot rows. Spots are inserted only after the line
		''' succeeds, because they need the line number assigned to it.
		''' </summary>
		Private Sub Insert()
			'-------------------------------------------------------------------------------------------------
			' Procedure:	Insert
			' Purpose:		Inserts a new record into the database
			'-------------------------------------------------------------------------------------------------
			Dim drow As DataRow
			Dim iQuantity As Integer
			If ValidateForm() Then

				d.RemoveParameters()
				d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey))
				' Line number 0 is sent; GetData afterwards loads the stored line number, which
				' the spot inserts below then use.
				d.AddParameter("@LineNumber", SqlDbType.Int, 16, 0)
				d.AddParameter("@ProjectKey", SqlDbType.Int, 16, CObj(mlProjectKey))
				d.AddParameter("@TaskKey", SqlDbType.Int, 16, CObj(mlTaskKey))
				d.AddParameter("@ItemKey", SqlDbType.Int, 16, u.DBValue(mlItemKey, 0))
				d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(mlClassKey, 0))
				d.AddParameter("@ShortDescription", u.DBValue(msShortDescription))
				d.AddParameter("@Quantity", SqlDbType.Decimal, 16, u.DBValue(mdQuantity))
				d.AddParameter("@UnitCost", SqlDbType.Money, 16, u.DBValue(mcUnitCost))
				d.AddParameter("@UnitDescription", SqlDbType.VarChar, 30, u.DBValue(msUnitDescription))
				d.AddParameter("@TotalCost", SqlDbType.Money, 16, u.DBValue(mcTotalCost))
				d.AddParameter("@UnitRate", SqlDbType.Money, 16, DBNull.Value)
				d.AddParameter("@BillableCost", SqlDbType.Money, 16, u.DBValue(mcBillableCost))
				d.AddParameter("@Billable", SqlDbType.TinyInt, 16, u.DBValue(miBillable))
				d.AddParameter("@Markup", SqlDbType.Decimal, 16, u.DBValue(mdMarkup))
				d.AddParameter("@LongDescription", u.DBValue(msLongDescription))
				d.AddParameter("@CustomFieldKey", SqlDbType.Int, 16, u.DBValue(mlCustomFieldKey))
				d.AddParameter("@DetailOrderDate", SqlDbType.SmallDateTime, 16, u.DBValue(msDetailOrderDate))
				d.AddParameter("@DetailOrderEndDate", SqlDbType.SmallDateTime, 16, u.DBValue(msDetailOrderEndDate))
				d.AddParameter("@UserDate1", SqlDbType.SmallDateTime, 16, u.DBValue(msUserDate1))
				d.AddParameter("@UserDate2", SqlDbType.SmallDateTime, 16, u.DBValue(msUserDate2))
				d.AddParameter("@UserDate3", SqlDbType.SmallDateTime, 16, u.DBValue(msUserDate3))
				d.AddParameter("@UserDate4", SqlDbType.SmallDateTime, 16, u.DBValue(msUserDate4))
				d.AddParameter("@UserDate5", SqlDbType.SmallDateTime, 16, u.DBValue(msUserDate5))
				d.AddParameter("@UserDate6", SqlDbType.SmallDateTime, 16, u.DBValue(msUserDate6))
				d.AddParameter("@OrderDays", SqlDbType.VarChar, 50, u.DBValue(msOrderDays))
				d.AddParameter("@OrderTime", SqlDbType.VarChar, 50, u.DBValue(msOrderTime))
				d.AddParameter("@OrderLength", SqlDbType.VarChar, 50, u.DBValue(msOrderLength))
				d.AddParameter("@Taxable", SqlDbType.TinyInt, 16, 0, 0, 0)
				d.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, 0, 0, 0)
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

						' On any negative return the page stays in add mode with the posted
						' values, so the user can correct them and save again.
						mbAddMode = True
					Else
						mlPurchaseOrderDetailKey = d.GetIdentity("@oIdentity")
						SetLastUpdateBy()
						mbAddMode = False
						ctlFormButtons.Added()
						' GetData must run before the spot loop so that mlLineNumber holds the
						' saved line's number rather than the posted one.
						GetData()
						GetOverBudgetWarning(mlProjectKey, mlTaskKey, mlItemKey)
						'Insert spots. 
						If mdtSpots.Rows.Count > 0 Then
							For Each drow In mdtSpots.Rows
								' Only periods with a nonzero quantity become spot rows.
								iQuantity = u.OverrideNull(drow("Quantity"), CInt(0))
								If iQuantity <> 0 Then
									d.RemoveParameters()
									d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(mlPurchaseOrderKey))
									d.AddParameter("@LineNumber", SqlDbType.Int, 16, u.DBValue(mlLineNumber))
									d.AddParameter("@AdjustmentNumber", SqlDbType.Int, 16, u.DBValue(mlAdjustmentNumber))
									d.AddParameter("@Quantity", SqlDbType.Decimal, 16, u.DBValue(CType(drow("Quantity"), Object)))
									'If Round billing is on populate the interval spot date field with the paramter values. 
									If mlFlightInterval = 3 Then
										d.AddParameter("@DetailOrderDate", SqlDbType.SmallDateTime, 16, u.DBValue(msDetailOrderDate))
										d.AddParameter("@DetailOrderEndDate", SqlDbType.SmallDateTime, 16, u.DBValue(msDetailOrderEndDate))
									Else
										d.AddParameter("@DetailOrderDate", SqlDbType.SmallDateTime, 16, u.DBValue(CType(drow("DetailOrderDate"), Object)))
										d.AddParameter("@DetailOrderEndDate", SqlDbType.SmallDateTime, 16, u.DBValue(CType(drow("DetailOrderEndDate"), Object)))
									End If
									d.AddParameter("@UserDate1", SqlDbType.SmallDateTime, 16, u.DBValue(CType(drow("UserDate1"), Object)))
									d.AddParameter("@UserDate2", SqlDbType.SmallDateTime, 16, u.DBValue(CType(drow("UserDate2"), Object)))
									d.AddParameter("@UserDate3", SqlDbType.SmallDateTime, 16, u.DBValue(CType(drow("UserDate3"), Object)))
									d.AddParameter("@UserDate4", SqlDbType.SmallDateTime, 16, u.DBValue(CType(drow("UserDate4"), Object)))
									d.AddParameter("@UserDate5", SqlDbType.SmallDateTime, 16, u.DBValue(CType(drow("UserDate5"), Object)))
									d.AddParameter("@UserDate6", SqlDbType.SmallDateTime, 16, u.DBValue(CType(drow("UserDate6"), Object)))
									d.ExecNonQuery("sptPurchaseOrderDetailInsertSpot")

								End If
							Next
						End If
						GetSpotData()
					End If
				End If
			End If
			'-------------------------------------------------------------------------------------------------
		End Sub

		''' <summary>
		''' Deletes the current line after a task completion check. On success it also deletes the
		''' custom field record and returns to the listing page.
		''' </summary>
		Private Sub Delete()
			'-------------------------------------------------------------------------------------------------
			' Procedure:	Delete
			' Purpose:		Deletes the current record
			'-------------------------------------------------------------------------------------------------
			Dim iValidateTaskFlag As Integer = f.ValidTaskPercentCompleteDelete("tPurchaseOrderDetail", mlPurchaseOrderDetailKey, "", s.UserKey)
			' A -1 from the task check blocks the delete before the database is touched.
			If iValidateTaskFlag = -1 Then u.ErrorAdd("The task is 100% complete and you do not have the rights to charge completed tasks.")
			If u.ErrorCount <> 0 Then Return

			d.RemoveParameters()
			d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, CObj(mlPurchaseOrderDetailKey))
			d.ExecNonQuery("sptPurchaseOrderDetailDelete")
			If d.ErrorCount = 0 Then
				If d.ReturnValue < 0 Then
					Select Case d.ReturnValue
						Case -1
							u.ErrorAdd("You can not modify a purchase order line that has a vendor invoice applied")
						Case -2
							u.ErrorAdd("You can not modify a purchase order that has been closed")
						Case -3
							' The prebilled case goes through AppendError rather than u.ErrorAdd.
							' In every failure case the page falls back to add mode.
							AppendError("You can not delete an order line that has been prebilled")
					End Select
					mbAddMode = True
				Else
					moCF.Delete(mlCustomFieldKey)
					SetLastUpdateBy()
					' The redirect ends the request, so nothing after the delete is rendered.
					Response.Redirect(msListingPage)
				End If
			End If
			'-------------------------------------------------------------------------------------------------
		End Sub

		''' <summary>
		''' Loads the order header into page fields. Most later steps depend on these values, and a
		''' missing header sends the user to po.aspx.
		''' </summary>
		Private Sub GetPOData()
			'-------------------------------------------------------------------------------------------------
			d.RemoveParameters()
			d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, CObj(mlPurchaseOrderKey))
			row = d.ExecuteDataRow("sptPurchaseOrderGet")
			If d.Populated Then
				msPurchaseOrderNumber = u.OverrideNull(row("PurchaseOrderNumber"), "")
				miStatus = u.OverrideNull(row("Status"), 0)
				miClosed = u.OverrideNull(row("Closed"), CInt(0))
				miPrinted = u.OverrideNull(row("Printed"), CInt(0))
				miPrintOption = u.OverrideNull(row("PrintOption"), CInt(1))
				' MaxLine drives the next line number in ClearForm and FormatLineNumberTitle; a
				' null gives 0, so the first line becomes 1.
				mlLineCount = u.OverrideNull(row("MaxLine"), CLng(0))
				mlPurchaseOrderTypeKey = u.OverrideNull(row("PurchaseOrderTypeKey"), 0)
				miDownloaded = u.OverrideNull(row("Downloaded"), 0)
				mcNetAmount = u.OverrideNull(row("TotalCost"), 0, 2)
				mcGrossAmount = u.OverrideNull(row("BillableCost"), 0, 2)
				mlApprovedByKey = u.OverrideNull(row("ApprovedByKey"), 0)
				msProjectNumber = u.OverrideNull(row("ProjectNumber"))
				msTaskID = u.OverrideNull(row("TaskID"))
				msItemID = u.OverrideNull(row("ItemID"))
				msClassID = u.OverrideNull(row("ClassID"))
				mlHeaderProjectKey = u.OverrideNull(row("ProjectKey"), 0)
				mlHeaderTaskKey = u.OverrideNull(row("TaskKey"), 0)
				' A null GetMarkupFrom defaults to 2, the mode that uses the header commission; a
				' null FlightInterval below defaults to 3, the summary interval.
				miHeaderGetMarkupFrom = u.OverrideNull(row("GetMarkupFrom"), 2)
				mdHeaderMarkup = u.OverrideNull(row("BCCommission"), 0, 2)
				mcAppliedNet = u.OverrideNull(row("AppliedCost"), 0, 2)
				miBilled = u.OverrideNull(row("Billed"), 0)
				msFlightStartDate = u.OverrideNull(row("FlightStartDate"), "")
				msFlightEndDate = u.OverrideNull(row("FlightEndDate"), "")
				mlFlightInterval = u.OverrideNull(row("FlightInterval"), 3)
				mlHeaderGLCompanyKey = u.OverrideNull(row("GLCompanyKey"), 0)
				msMediaEstimateID = u.OverrideNull(row("EstimateID"))
				mlUserDate1Days = u.OverrideNull(row("Date1Days"), 0)
				mlUserDate2Days = u.OverrideNull(row("Date2Days"), 0)
				mlUserDate3Days = u.OverrideNull(row("Date3Days"), 0)
				mlUserDate4Days = u.OverrideNull(row("Date4Days"), 0)
				mlUserDate5Days = u.OverrideNull(row("Date5Days"), 0)
				mlUserDate6Days = u.OverrideNull(row("Date6Days"), 0)
				miBillingDetailPO = u.OverrideNull(row("BillingDetail"), 0)
				miBillingID = u.OverrideNull(row("BillingID"), 0)

				' With client link 1 and a header project the office name comes from that project.
				' With link 2 the class and office come from the media estimate instead.
				If mlHeaderProjectKey > 0 And miBCClientLink = 1 Then
					ProjectRow = f.GetProjectRow(mlHeaderProjectKey)
					msOfficeName = u.OverrideNull(ProjectRow("OfficeName"))
				ElseIf miBCClientLink = 2 Then
					GetEstimateDefaults()
				End If

			Else
				Response.Redirect("po.aspx")
			End If
			'-------------------------------------------------------------------------------------------------
		End Sub

		''' <summary>
		''' Resolves the posted project number against the header's GL company, and with client link
		''' 1 takes the office from the project. A blank number clears the lock and the office name.
		''' </summary>
		Private Sub ProjectValidations()
			'-------------------------------------------------------------------------------------------------
			' Procedure:	ProjectValidations
			' Purpose:		Validates the current valid project number and returns the corresponding projectkey
			'-------------------------------------------------------------------------------------------------
			If msProjectNumber.Length > 0 Then
				mbLockOffice = True

				' A result of 0 means no usable project for this user, and -1 means the project
				' belongs to a different company than the order header.
				mlProjectKey = f.ValidProjectGLCompany(mlCompanyKey, msProjectNumber, s.UserKey, GALTEVIO.Framework.ProjectActiveStatus.All, mlHeaderGLCompanyKey)
				If mlProjectKey = 0 Then
					u.ErrorAdd("The project number is invalid. Verify that is active and you are assigned to the project.")
				ElseIf mlProjectKey = -1 Then
					u.ErrorAdd("The Project is not created for the Company on the header of the Order.")
				Else
					row = f.GetProjectRow(mlProjectKey)
					If miBCClientLink = 1 Then
						mlOfficeKey = u.OverrideNull(row("OfficeKey"), CLng(0))
						msOfficeName = u.OverrideNull(row("OfficeName"))
					End If
				End If
			Else
				' Without a project the office is unlocked; only the name is cleared, and
				' mlOfficeKey keeps its value.
				mbLockOffice = False
				msOfficeName = ""
			End If
		End Sub

		''' <summary>
		''' Fills class and office defaults from the header's media estimate. An estimate ID that
		''' does not resolve adds an error and leaves the defaults untouched.
		''' </summary>
		Private Sub GetEstimateDefaults()
			'------------------------------------------------------------------------
			If msMediaEstimateID.Length > 0 Then
				mlMediaEstimateKey = f.ValidMediaEstimate(s.CompanyKey, msMediaEstimateID)
				If mlMediaEstimateKey = 0 Then
					u.ErrorAdd("The media estimate entered is invalid")
					Return
				End If
			End If
			' When the estimate ID is blank the lookup still runs with the current
			' mlMediaEstimateKey. If it returns no row, class and office are cleared.
			d.RemoveParameters()
			d.AddParameter("@MediaEstimateKey", CType(mlMediaEstimateKey, Object))
			row = d.ExecuteDataRow("sptMediaEstimateGet")
			If d.Populated Then
				msClassID = u.OverrideNull(row("ClassID"))
				mlOfficeKey = u.OverrideNull(row("OfficeKey"), CLng(0))
				msOfficeName = u.OverrideNull(row("OfficeName"), "")
			Else
				msClassID = ""
				mlOfficeKey = 0
				msOfficeName = ""
			End If
		End Sub


		''' <summary>
		''' Fills the list of this order's lines and marks the current line as selected by matching
		''' PurchaseOrderDetailKey.
		''' </summary>
		Private Sub GetList()
			'-------------------------------------------------------------------------------------------------
			' Procedure:	GetList
			' Purpose:		Populates the list on the left
			'-------------------------------------------------------------------------------------------------
			d.RemoveParameters()
			d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, CObj(mlPurchaseOrderKey))
			PageList.DataSource = d.ExecuteDataView("sptPurchaseOrderDetailGetBCList")
			PageList.s = s
			PageList.Theme = mlTheme
			PageList.SelectedField = "PurchaseOrderDetailKey"
			PageList.SelectedValue = CStr(mlPurchaseOrderDetailKey)
			PageList.DataBind()
			'-------------------------------------------------------------------------------------------------
		End Sub

		''' <summary>
		''' Recalculates the commission after project, task or item changes. It reads those three
		''' IDs straight from the form because ReadForm's values may be replaced here.
		''' </summary>
		Private Sub GetMarkup()
			'------------------------------------------------------------------------------------------------
			' Procedure:	GetMarkup
			' Purpose:		Calculated the commission and returns total cost based on the billable cost
			'-------------------------------------------------------------------------------------------------
			msProjectNumber = u.OverrideBlank(Request.Form("ProjectNumber"))
			msTaskID = u.OverrideBlank(Request.Form("TaskID"))
			msItemID = u.OverrideBlank(Request.Form("ItemID"))

			' A header project takes precedence; ProjectValidations then resolves the posted
			' project number and sets mlProjectKey again.
			If mlHeaderProjectKey > 0 Then mlProjectKey = mlHeaderProjectKey

			ProjectValidations()

			If u.ErrorCount = 0 Then	'No project validation errors

				Dim dMarkup As Double = f.GetBroadcastCommission(mlCompanyKey, mlProjectKey, msTaskID, msItemID)
				' The lookup result replaces the current markup only when it is nonzero; a 0 keeps
				' the markup the user already had.
				If dMarkup Then mdMarkup = dMarkup

				miMarkupMode = f.MarkupMode

				' Net is gross less the commission percentage. For example, gross 1000 with markup
				' 15 gives 1000 - 150 = 850.
				mcNetAmount = mcGrossAmount - (mcGrossAmount * (mdMarkup / 100))
				' Tells RenderSpots to recompute each editable spot's net with the new markup.
				bmUseNewMarkup = True
			End If

			'-------------------------------------------------------------------------------------------------
		End Sub

		''' <summary>
		''' Fills department and descriptions from the item. It is used both for a new line with a
		''' header item and for the item-change command.
		''' </summary>
		Private Sub GetItemDefaults()
			'------------------------------------------------------------------------------------------------
			' Procedure:	GetItemDefaults
			' Purpose:		Calculated the commission and returns total cost based on the billable cost
			'-------------------------------------------------------------------------------------------------
			If msItemID = "" Then
				msItemID = u.OverrideBlank(Request.Form("ItemID"))
			End If

			If msItemID.Length > 0 Then
				ItemRow = f.GetItem(s.CompanyKey, msItemID)
				' An unknown item adds an error and zeroes net and gross; the descriptions keep
				' their current text.
				If IsNothing(ItemRow) Then
					u.ErrorAdd("The Item ID specified is invalid")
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
				End If
			Else
				mlDepartmentKey = 0
				msShortDescription = ""
				msLongDescription = ""
			End If
			'-------------------------------------------------------------------------------------------------
		End Sub

		''' <summary>
		''' Returns an edit icon link that opens the invoice or voucher for a grid row when the user
		''' holds the matching right, and a non-breaking space otherwise.
		''' </summary>
		Protected Function FormatEditLink(ByVal row As DataRowView, ByVal sType As String) As String
			'------------------------------------------------------------------------------------------------
			' Procedure:	FormatEditLink
			' Purpose:		
			'-------------------------------------------------------------------------------------------------
			Dim sTarget As String = ""
			Select Case sType
				Case "Invoice"
					If s.Right("billingeditinvoice") Then sTarget = "javascript:InvoiceOpen( " & u.OverrideNull(row("InvoiceKey"), 0) & ")"
				Case "Voucher"
					If s.Right("purch_editvoucher") Then sTarget = "javascript:VoucherOpen( " & u.OverrideNull(row("VoucherKey"), 0) & ")"
			End Select
			If sTarget.Length > 0 Then
				Return "<a href=""" & sTarget & """ ><img src=""../images/" & mlTheme & "/icon_edit.gif"" border=""0"" align=absmiddle></a>"
			Else
				Return "&nbsp;"
			End If
		End Function

		''' <summary>
		''' Always returns False, so every "Not ProjectLocked()" test in Page_Load passes and the
		''' focus moves to the project number.
		''' </summary>
		Protected Function ProjectLocked() As Boolean
			'-------------------------------------------------------------------------------------------------
			Return False
			'-------------------------------------------------------------------------------------------------
		End Function

		''' <summary>
		''' Turns the two budget checks into one warning. Each check returns 1 when within budget,
		''' -1 when there is no budget and -2 when this entry goes over. For example, a task result
		''' of -2 with an item result of 1 warns about the task only.
		''' </summary>
		Protected Sub GetOverBudgetWarning(ByVal lProjectKey As Long, ByVal lTaskKey As Long, ByVal lItemKey As Long)
			'------------------------------------------------------------------------------------------------
			' Procedure:	GetOverBudgetWarning
			' Purpose:		
			'-------------------------------------------------------------------------------------------------
			Dim iTaskHasBudget As Integer = f.ProjectOverBudget(lProjectKey, lTaskKey)
			Dim iItemHasBudget As Integer = f.ProjectOverBudget(lProjectKey, 0, lItemKey)

			Dim sMessage As String

			Select Case iTaskHasBudget
				Case 1
					Select Case iItemHasBudget
						Case 1
							sMessage = ""
						Case -1
							sMessage = "There is no budget for this item"
						Case -2
							sMessage = "This entry will cause the project to go over budget for this item."
					End Select
				Case -1
					Select Case iItemHasBudget
						Case 1
							sMessage = "There is no budget for this task"
						Case -1
							sMessage = "There is no budget for this task and item"
						Case -2
							sMessage = "There is no budget for this task <br>This entry will cause the project to go over budget for this item."
					End Select
				Case -2
					Select Case iItemHasBudget
						Case 1
							sMessage = "This entry will cause the project to go over budget for this task."
						Case -1
							sMessage = "There is no budget for this item <br>This entry will cause the project to go over budget for this task."
						Case -2
							sMessage = "This entry will cause the project to go over budget for this task and item."
					End Select
			End Select

			' The warning box is filled only when there is a message; both results 1 give an empty
			' string.
			If sMessage.Length > 0 Then WarningBox.InnerHtml = RenderWarning(sMessage)
			'-------------------------------------------------------------------------------------------------
		End Sub

		''' <summary>
		''' Wraps the message in the themed warning table; the text is inserted as HTML, which lets
		''' the combined messages use a line break.
		''' </summary>
		Protected Function RenderWarning(ByVal sWarningString As String) As String
			'------------------------------------------------------------------------------------------------
			' Procedure:	RenderWarning
			' Purpose:		
			'-------------------------------------------------------------------------------------------------
			Dim sBox As String

			sBox = "<table border=0 cellpadding=0 cellspacing=0 width=""100%"" >"
			sBox &= "<tr>"
			sBox &= "<td rowspan=2 class=""ErrorBox"" valign=top><image class=""clearpng"" src=""../images/" & mlTheme & "/error.png""></td>"
			sBox &= "<td class=""ErrorHeader"" width=""100%"">Warning</td>"
			sBox &= "</tr><tr>"
			sBox &= "<td class=""ErrorBox"" width=""100%"">" & sWarningString & "</td>"
			sBox &= "</tr></table>"

			Return sBox
			'-------------------------------------------------------------------------------------------------
		End Function

		''' <summary>
		''' Builds the spot grid HTML from mdtSpots and, while doing so, recomputes the unbilled and
		''' billed gross and net totals. Every row writes hidden inputs suffixed with its
		''' SpotGridLineNbr so that ReadForm can rebuild the grid on postback.
		''' </summary>
		Protected Function RenderSpots() As String
			'-------------------------------------------------------------------------------------------------
			' Procedure:	RenderSpots
			' Purpose:		
			'-------------------------------------------------------------------------------------------------
			Dim btemp As New System.Text.StringBuilder("<tr><td class='formlabel' height='20'>&nbsp;</td>")
			btemp.Append("<td class='formedit' colspan='" & miFlightGridColSpan & "'>&nbsp;</td></tr>")
			Dim iBillableSpotCnt As Integer		'Billable spots that will be included in the invoice
			Dim iBilledSpotCnt As Integer		'Billed or Mailed Spots
			Dim dDetailBillableCost As Double
			Dim sCommandButton As String = String.Empty

			If Not mdtSpots Is Nothing Then
				If mdtSpots.Rows.Count > 0 Then

					Dim drRow As DataRow
					Dim lDetailKey As Long
					Dim lDetailIntervalGrpCurrent As String = ""

					btemp = New System.Text.StringBuilder("")
					btemp.Append("<tr>")
					btemp.Append("<td class='formsubsectionheader' height='20' width='100'>Date</td>")
					btemp.Append("<td class='formsubsectionheader' height='20' width='80'>Spots</td>")
					If Len(s.LangS("MediaBroadcast1")) > 0 Then btemp.Append("<td class='formsubsectionheader' height='20' width='80'>" & s.LangS("MediaBroadcast1") & "</td>")
					If Len(s.LangS("MediaBroadcast2")) > 0 Then btemp.Append("<td class='formsubsectionheader' height='20' width='80'>" & s.LangS("MediaBroadcast2") & "</td>")
					If Len(s.LangS("MediaBroadcast3")) > 0 Then btemp.Append("<td class='formsubsectionheader' height='20' width='80'>" & s.LangS("MediaBroadcast3") & "</td>")
					If Len(s.LangS("MediaBroadcast4")) > 0 Then btemp.Append("<td class='formsubsectionheader' height='20' width='80'>" & s.LangS("MediaBroadcast4") & "</td>")
					If Len(s.LangS("MediaBroadcast5")) > 0 Then btemp.Append("<td class='formsubsectionheader' height='20' width='80'>" & s.LangS("MediaBroadcast5") & "</td>")
					If Len(s.LangS("MediaBroadcast6")) > 0 Then btemp.Append("<td class='formsubsectionheader' height='20' width='80'>" & s.LangS("MediaBroadcast6") & "</td>")
					btemp.Append("<td class='formsubsectionheader' height='20' width='80'></td>")
					btemp.Append("</tr>")

					' The four money fields are reset and then re-added from the grid, so after
					' rendering they reflect the spot rows rather than the values loaded or posted
					' earlier.
					mcBillableCost = 0
					mcBillableBilledCost = 0
					mcTotalCost = 0
					mcTotalBilledCost = 0
					For Each drRow In mdtSpots.Rows
						' The grid line number becomes the suffix of every input in the row;
						' ReadForm reads suffixes 1 through NbrOfSpots.
						lDetailKey = u.OverrideNull(drRow("SpotGridLineNbr"), 0)
						Dim sDetailOrderDate As String
						' A group header row is written each time IntervalGroup changes, so rows
						' of one week or month must arrive next to each other.
						If lDetailIntervalGrpCurrent <> u.OverrideNull(drRow("IntervalGroup"), "") Then
							lDetailIntervalGrpCurrent = u.OverrideNull(drRow("IntervalGroup"), "")
							btemp.Append("<tr>")
							Select Case mlFlightInterval
								Case 1
									btemp.Append("<td class='formlabel' height='20'>Week " & lDetailIntervalGrpCurrent & "</td>")
								Case 2
									btemp.Append("<td class='formlabel' height='20'>Month " & lDetailIntervalGrpCurrent & "</td>")
								Case 3
									btemp.Append("<td class='formlabel' height='20'>Summary </td>")
								Case Else
									btemp.Append("<td class='formlabel' height='20'>Summary </td>")
							End Select
							btemp.Append("<td class='formedit' height='20' colspan='" & CStr(miFlightGridColSpan) & "'>&nbsp;</td>")
							btemp.Append("</tr>")
						End If
						btemp.Append("<tr>")

						Dim dateObject As DateTime = u.OverrideNull(drRow("DetailOrderDate"), "")
						Dim iOrderMonth As Integer = DatePart(DateInterval.Month, dateObject)
						Dim iOrderDate As Integer = DatePart(DateInterval.Day, dateObject)
						sDetailOrderDate = u.FormatMonthDay(dateObject, s.Culture)
						If mlFlightInterval = 3 Then
							btemp.Append("<td class='formlabel' height='20'>&nbsp;&nbsp;")
						Else
							btemp.Append("<td class='formlabel' height='20'>&nbsp;&nbsp;" & sDetailOrderDate)
						End If
						btemp.Append("<input type='hidden' name='PurchaseOrderDetailKey_" & lDetailKey & "' value='" & u.OverrideNull(drRow("PurchaseOrderDetailKey"), 0) & "'>")
						btemp.Append("<input type='hidden' name='SpotGridLineNbr_" & lDetailKey & "' value='" & u.OverrideNull(drRow("SpotGridLineNbr"), 0) & "'>")
						btemp.Append("<input type='hidden' name='DetailOrderDate_" & lDetailKey & "' value='" & u.FormatDate(u.OverrideNull(drRow("DetailOrderDate"), ""), s.Culture, 0) & "'>")
						btemp.Append("<input type='hidden' name='DetailOrderEndDate_" & lDetailKey & "' value='" & u.FormatDate(u.OverrideNull(drRow("DetailOrderEndDate"), ""), s.Culture, 0) & "'>")

						btemp.Append("<input type='hidden' name='IntervalGroup_" & lDetailKey & "' value='" & u.OverrideNull(drRow("IntervalGroup"), 0) & "'>")
						btemp.Append("<input type='hidden' name='OriginalQty_" & lDetailKey & "' value='" & u.OverrideNull(drRow("Quantity"), 0) & "'>")
						btemp.Append("<input type='hidden' name='BillableCost_" & lDetailKey & "' value='" & u.OverrideNull(drRow("BillableCost"), CType(0, Double), 2) & "'>")
						btemp.Append("<input type='hidden' name='TotalCost_" & lDetailKey & "' value='" & u.OverrideNull(drRow("TotalCost"), CType(0, Double), 2) & "'>")
						btemp.Append("<input type='hidden' name='InvoiceLineKey_" & lDetailKey & "' value='" & u.OverrideNull(drRow("InvoiceLineKey"), 0) & "'></td>")
						' Editable spots, meaning uninvoiced ones or any spot when edits after
						' invoicing are allowed, add to the unbilled totals and get input fields.
						' Invoiced spots otherwise fall to the billed branch.
						If u.OverrideNull(drRow("InvoiceLineKey"), 0) = 0 Or miAllowChangesAfterClientInvoice = 1 Then
							' If the spot hasn't been billed then it shows billable rows
							dDetailBillableCost = u.OverrideNull(drRow("BillableCost"), CType(0, Double), 2)
							mcBillableCost += dDetailBillableCost
							If bmUseNewMarkup Then
								' After GetMarkup, net is gross less the new commission. For
								' example, gross 200 with markup 15 gives 170 for that spot.
								mcTotalCost += dDetailBillableCost - (dDetailBillableCost * (mdMarkup / 100))
							Else
								mcTotalCost += u.OverrideNull(drRow("TotalCost"), CType(0, Double), 2)
							End If
							iBillableSpotCnt = iBillableSpotCnt + u.OverrideNull(drRow("Quantity"), 0)
							' Closed spots show their values as text but still post them in hidden
							' inputs, so ReadForm finds a quantity and dates for every row.
							If u.OverrideNull(drRow("Closed"), 0) = 1 Then
								btemp.Append("<td class='formedit' height='20'>" & u.OverrideNull(drRow("Quantity"), CInt(0)) & "<input type='hidden' name='Quantity_" & lDetailKey & "' value='" & u.OverrideNull(drRow("Quantity"), 0) & "'></td>")
								If Len(s.LangS("MediaBroadcast1")) > 0 Then
									btemp.Append("<td class='formedit' height='20'>" & u.FormatDate(u.OverrideNull(drRow("UserDate1"), ""), s.Culture, 0) & "<input type='hidden' name='UserDate1_" & lDetailKey & "' value='" & u.FormatDate(u.OverrideNull(drRow("UserDate1"), ""), s.Culture, 0) & "' ></td>")
									miFlightGridWidth = miFlightGridWidth + 80
								End If
								If Len(s.LangS("MediaBroadcast2")) > 0 Then
									btemp.Append("<td class='formedit' height='20'>" & u.FormatDate(u.OverrideNull(drRow("UserDate2"), ""), s.Culture, 0) & "<input type='hidden' name='UserDate2_" & lDetailKey & "' value='" & u.FormatDate(u.OverrideNull(drRow("UserDate2"), ""), s.Culture, 0) & "' ></td>")
									miFlightGridWidth = miFlightGridWidth + 80
								End If
								If Len(s.LangS("MediaBroadcast3")) > 0 Then
									btemp.Append("<td class='formedit' height='20'>" & u.FormatDate(u.OverrideNull(drRow("UserDate3"), ""), s.Culture, 0) & "<input type='hidden' name='UserDate3_" & lDetailKey & "' value='" & u.FormatDate(u.OverrideNull(drRow("UserDate3"), ""), s.Culture, 0) & "' ></td>")
									miFlightGridWidth = miFlightGridWidth + 80
								End If
								If Len(s.LangS("MediaBroadcast4")) > 0 Then
									btemp.Append("<td class='formedit' height='20'>" & u.FormatDate(u.OverrideNull(drRow("UserDate4"), ""), s.Culture, 0) & "<input type='hidden' name='UserDate4_" & lDetailKey & "' value='" & u.FormatDate(u.OverrideNull(drRow("UserDate4"), ""), s.Culture, 0) & "' ></td>")
									miFlightGridWidth = miFlightGridWidth + 80
								End If
								If Len(s.LangS("MediaBroadcast5")) > 0 Then
									btemp.Append("<td class='formedit' height='20'>" & u.FormatDate(u.OverrideNull(drRow("UserDate5"), ""), s.Culture, 0) & "<input type='hidden' name='UserDate5_" & lDetailKey & "' value='" & u.FormatDate(u.OverrideNull(drRow("UserDate5"), ""), s.Culture, 0) & "' ></td>")
									miFlightGridWidth = miFlightGridWidth + 80
								End If
								If Len(s.LangS("MediaBroadcast6")) > 0 Then
									btemp.Append("<td class='formedit' height='20'>" & u.FormatDate(u.OverrideNull(drRow("UserDate6"), ""), s.Culture, 0) & "<input type='hidden' name='UserDate6_" & lDetailKey & "' value='" & u.FormatDate(u.OverrideNull(drRow("UserDate6"), ""), s.Culture, 0) & "' ></td>")
									miFlightGridWidth = miFlightGridWidth + 80
								End If
							Else
								' The summary interval calls ChangeDatesSummary; the other
								' intervals call ChangeDates with this row's suffix.
								If mlFlightInterval = 3 Then
									btemp.Append("<td class='formedit' height='20'><input type='text' class='numbertextbox' name='Quantity_" & lDetailKey & "' size='12' value='" & u.OverrideNull(drRow("Quantity"), 0) & "' onchange=""SetDirty();CalcTotals(1);ChangeDatesSummary();""></td>")
								Else
									btemp.Append("<td class='formedit' height='20'><input type='text' class='numbertextbox' name='Quantity_" & lDetailKey & "' size='12' value='" & u.OverrideNull(drRow("Quantity"), 0) & "' onchange=""SetDirty();CalcTotals(1);ChangeDates(" & lDetailKey & ");""></td>")
								End If
								If Len(s.LangS("MediaBroadcast1")) > 0 Then
									btemp.Append("<td class='formedit' height='20'><input type='text' class='numbertextbox' name='UserDate1_" & lDetailKey & "' size='12' value='" & u.FormatDate(u.OverrideNull(drRow("UserDate1"), ""), s.Culture, 0) & "' onchange='SetDirty();'></td>")
									miFlightGridWidth = miFlightGridWidth + 80
								End If
								If Len(s.LangS("MediaBroadcast2")) > 0 Then
									btemp.Append("<td class='formedit' height='20'><input type='text' class='numbertextbox' name='UserDate2_" & lDetailKey & "' size='12' value='" & u.FormatDate(u.OverrideNull(drRow("UserDate2"), ""), s.Culture, 0) & "' onchange='SetDirty();'></td>")
									miFlightGridWidth = miFlightGridWidth + 80
								End If
								If Len(s.LangS("MediaBroadcast3")) > 0 Then
									btemp.Append("<td class='formedit' height='20'><input type='text' class='numbertextbox' name='UserDate3_" & lDetailKey & "' size='12' value='" & u.FormatDate(u.OverrideNull(drRow("UserDate3"), ""), s.Culture, 0) & "' onchange='SetDirty();'></td>")
									miFlightGridWidth = miFlightGridWidth + 80
								End If
								If Len(s.LangS("MediaBroadcast4")) > 0 Then
									btemp.Append("<td class='formedit' height='20'><input type='text' class='numbertextbox' name='UserDate4_" & lDetailKey & "' size='12' value='" & u.FormatDate(u.OverrideNull(drRow("UserDate4"), ""), s.Culture, 0) & "' onchange='SetDirty();'></td>")
									miFlightGridWidth = miFlightGridWidth + 80
								End If
								If Len(s.LangS("MediaBroadcast5")) > 0 Then
									btemp.Append("<td class='formedit' height='20'><input type='text' class='numbertextbox' name='UserDate5_" & lDetailKey & "' size='12' value='" & u.FormatDate(u.OverrideNull(drRow("UserDate5"), ""), s.Culture, 0) & "' onchange='SetDirty();'></td>")
									miFlightGridWidth = miFlightGridWidth + 80
								End If
								If Len(s.LangS("MediaBroadcast6")) > 0 Then
									btemp.Append("<td class='formedit' height='20'><input type='text' class='numbertextbox' name='UserDate6_" & lDetailKey & "' size='12' value='" & u.FormatDate(u.OverrideNull(drRow("UserDate6"), ""), s.Culture, 0) & "' onchange='SetDirty();'></td>")
									miFlightGridWidth = miFlightGridWidth + 80
								End If
							End If
							' The Open or Close link appears only when the running unbilled spot
							' count and this row's quantity are both nonzero. Either way a hidden
							' Closed value is written for ReadForm.
							If iBillableSpotCnt <> 0 And u.OverrideNull(drRow("Quantity"), 0) <> 0 Then
								If u.OverrideNull(drRow("Closed"), 0) = 1 Then
									btemp.Append("<td class='formedit' height='20'>")
									btemp.Append("<a class=ul href=" & Chr(34) & "javascript:SetSpotStatus('" & u.OverrideNull(drRow("PurchaseOrderDetailKey"), 0) & "','0','" & lDetailKey & "');" & Chr(34) & ">Open Spot</a>")
									btemp.Append("<input type='hidden' name='Closed_" & lDetailKey & "' value='" & u.OverrideNull(drRow("Closed"), 0) & "'></td>")
								Else
									btemp.Append("<td class='formedit' height='20'>")
									btemp.Append("<a class=ul href=" & Chr(34) & "javascript:SetSpotStatus('" & u.OverrideNull(drRow("PurchaseOrderDetailKey"), 0) & "','1','" & lDetailKey & "');" & Chr(34) & ">Close Spot</a>")
									btemp.Append("<input type='hidden' name='Closed_" & lDetailKey & "' value='" & u.OverrideNull(drRow("Closed"), 0) & "'></td>")
								End If
							Else
								btemp.Append("<td class='formedit' height='20'><input type='hidden' name='Closed_" & lDetailKey & "' value='" & u.OverrideNull(drRow("Closed"), 0) & "'></td>")
							End If
						Else
							' Billed spots add to the billed totals only and post their quantity
							' as BilledQuantity, the name ReadForm uses for locked invoiced spots.
							mcBillableBilledCost += u.OverrideNull(drRow("BillableCost"), CType(0, Double), 2)
							mcTotalBilledCost += u.OverrideNull(drRow("TotalCost"), CType(0, Double), 2)
							iBilledSpotCnt = iBilledSpotCnt + u.OverrideNull(drRow("Quantity"), 0, 2)
							sCommandButton = "Billed"
							If u.OverrideNull(drRow("PreBilled"), 0) = 1 Then sCommandButton = "Prebilled"
							btemp.Append("<td class='formedit' height='20' colspan='" & miFlightGridColSpan & "'>&nbsp;" & sCommandButton)
							btemp.Append("<input type='hidden' name='PreBilled_" & lDetailKey & "' value='" & u.OverrideNull(drRow("PreBilled"), 0) & "'>")
							btemp.Append("<input type='hidden' name='BilledQuantity_" & lDetailKey & "' value='" & u.OverrideNull(drRow("Quantity"), 0) & "'>")
							btemp.Append("<input type='hidden' name='Closed_" & lDetailKey & "' value='" & u.OverrideNull(drRow("Closed"), 0) & "'></td>")
						End If
						btemp.Append("</tr>")

					Next
					' Both totals are rounded to 2 decimal places; multiplying and dividing by 100
					' leaves the value as it was.
					mcBillableCost = Math.Round(mcBillableCost * 100.0 / 100.0, 2)
					mcTotalCost = Math.Round(mcTotalCost * 100.0 / 100.0, 2)
					btemp.Append("<tr>")
					btemp.Append("<td class='formlabel' height='10'>&nbsp;</td>")
					btemp.Append("<td class='formedit' height='10' colspan='" & miFlightGridColSpan & "'>&nbsp;</td>")
					btemp.Append("</tr>")

					btemp.Append("<tr>")
					' The summary table shows spots, gross and net as unbilled, billed and total
					' columns. Update saves the line's net and gross from the TotalTotalCost and
					' TotalBillableCost fields written here.
					btemp.Append("<td colspan='" & miFlightGridColSpan + 1 & "'>")
					btemp.Append("<table cellspacing='0' cellpadding='0' border='0' width='100%'>")
					btemp.Append("<tr>")
					btemp.Append("<td class='formsubsectionheader' height='10' width='120'>&nbsp;</td>")
					btemp.Append("<td class='formsubsectionheader' height='20' width='80'>Unbilled</td>")
					btemp.Append("<td class='formsubsectionheader' height='20' width='80'>Billed</td>")
					btemp.Append("<td class='formsubsectionheader' height='20' width='80'>Total</td>")
					btemp.Append("<td class='formsubsectionheader' </td>")
					btemp.Append("</tr>")

					btemp.Append("<tr>")
					btemp.Append("<td class='formlabel' height='20'>Spots</td>")
					btemp.Append("<td class='formedit' height='20'><input type='text' class='numbertextbox' name='UnbilledSpotTotal' size='12' value='" & iBillableSpotCnt & "' onFocus='BillableCost.focus();'>")
					btemp.Append("<input type='hidden' name='FlightRowCount' value='" & mdtSpots.Rows.Count & "'></td>")
					btemp.Append("<td class='formedit' height='20'><input type='text' class='numbertextbox' name='BilledSpotTotal' size='12' value='" & iBilledSpotCnt & "' onFocus='this.blur();'></td>")
					btemp.Append("<td class='formedit' height='20'><input type='text' class='numbertextbox' name='TotalSpots' size='12' value='" & iBillableSpotCnt + iBilledSpotCnt & "' onFocus='this.blur();'></td>")
					btemp.Append("<td class='formedit' height='20'></td>")
					btemp.Append("</tr>")
					btemp.Append("<tr>")
					btemp.Append("<td class='formlabel' height='20'>Gross</td>")
					btemp.Append("<td class='formedit' height='20'><input type='text' class='numbertextbox' name='BillableCost' size='12' value='" & mcBillableCost & "' onchange='SetDirty();CalcTotals(2);'></td>")
					btemp.Append("<td class='formedit' height='20'><input type='text' class='numbertextbox' name='BilledBillableCost' size='12' value='" & mcBillableBilledCost & "' onFocus='TotalCost.focus();'></td>")
					btemp.Append("<td class='formedit' height='20'><input type='text' class='numbertextbox' name='TotalBillableCost' size='12' value='" & mcBillableCost + mcBillableBilledCost & "' onFocus='this.blur();'></td>")
					btemp.Append("<td class='formedit' height='20'></td>")
					btemp.Append("</tr>")
					btemp.Append("<tr>")
					btemp.Append("<td class='formlabel' height='20'>Net</td>")
					btemp.Append("<td class='formedit' height='20'><input type='text' class='numbertextbox' name='TotalCost' size='12' value='" & mcTotalCost & "' onchange='SetDirty();CalcTotals(3);'></td>")
					btemp.Append("<td class='formedit' height='20'><input type='text' class='numbertextbox' name='BilledTotalCost' size='12' value='" & mcTotalBilledCost & "' onFocus='this.blur();'></td>")
					btemp.Append("<td class='formedit' height='20'><input type='text' class='numbertextbox' name='TotalTotalCost' size='12' value='" & mcTotalCost + mcTotalBilledCost & "' onFocus='this.blur();'></td>")
					btemp.Append("<td class='formedit' height='20'></td>")
					btemp.Append("</tr>")
					btemp.Append("</table>")
					btemp.Append("</td>")
					btemp.Append("</tr>")

				End If

			End If

			Return btemp.ToString

		End Function

		''' <summary>
		''' Recalculates the project totals for broadcast orders; lines without a project are
		''' skipped.
		''' </summary>
		Private Sub ProjectRollup()
			'Rollup Header
			If mlProjectKey = 0 Then Return
			f.ProjectRollup(0, mlProjectKey, GALTEVIO.Framework.ProjectRollupTranType.BroadcastOrder, 1, 1, 1, 1, 1, 0)

		End Sub

		''' <summary>
		''' Sets the order to status 4 when the net is within the user's PO limit, logs the event,
		''' and emails the order's creator when that is a different user with an email address.
		''' </summary>
		Private Sub Approve()
			'------------------------------------------------------------------------------------------------
			' Procedure:    Approve
			' Purpose:      Approves the order
			'-------------------------------------------------------------------------------------------------
			If mcNetAmount <= s.POLimit Then

				d.RemoveParameters()
				d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(CObj(mlPurchaseOrderKey)), 0, 0)
				d.AddParameter("@Status", SqlDbType.SmallInt, 16, CObj(4), 0, 0)
				d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, CObj(s.UserKey), 0, 0)
				d.AddParameter("@ApprovalComments", SqlDbType.VarChar, 300, DBNull.Value, 0, 0)
				d.ExecNonQuery("sptPurchaseOrderUpdateStatus")
				miStatus = 4
				' The header is read again to get CreatedByKey, which GetPOData does not keep.
				d.RemoveParameters()
				d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, CObj(mlPurchaseOrderKey))
				Dim drow As DataRow = d.ExecuteDataRow("sptPurchaseOrderGet")
				f.LogEvent(s, "Broadcast Order", mlPurchaseOrderKey, "Approved", 0, "Broadcast Order " & msPurchaseOrderNumber & " was approved", msPurchaseOrderNumber, "", 0)
				If u.OverrideNull(drow("CreatedByKey"), 0) > 0 And u.OverrideNull(drow("CreatedByKey"), 0) <> s.UserKey Then
					Dim drUser As DataRow = f.GetUserRow(CLng(drow("CreatedByKey")))
					If Not IsNothing(drUser) Then
						If u.OverrideNull(drUser("Email")).Length > 0 Then
							Dim sm As New GALTEVIO.Framework.SMTP(s, Nothing)
							' The email body is built from the email_bc page with Action=2; mail
							' is sent only when that body was built.
							If sm.GetBodyFromPage(s.CompanyKey, "media", u.BuildLink("email_bc.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=2" & "&PurchaseOrderKey=" & mlPurchaseOrderKey)) Then
								sm.AddTo(CStr(drUser("Email")))
								sm.Subject = "Your Broadcast Order has been approved"
								sm.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mailhost.example"))
								sm.SendMail()
							End If
						End If
					End If

				End If


			End If
		End Sub

		''' <summary>
		''' Sets the order to status 2, then emails the approvers who qualify for this net amount
		''' and GL company, narrowed to the header's named approver when there is one.
		''' </summary>
		Private Sub SubmitForApproval()
			'------------------------------------------------------------------------------------------------
			' Procedure:    SubmitForApproval
			' Purpose:      Submits the PO for approval
			'-------------------------------------------------------------------------------------------------
			Dim spF As GALTEVIO.Framework.SMTP
			Dim dvUserList As DataView
			Dim drv As DataRowView

			d.RemoveParameters()
			d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(CObj(mlPurchaseOrderKey)), 0, 0)
			d.AddParameter("@Status", SqlDbType.SmallInt, 16, CObj(2), 0, 0)
			d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
			d.AddParameter("@ApprovalComments", SqlDbType.VarChar, 300, DBNull.Value, 0, 0)
			d.ExecNonQuery("sptPurchaseOrderUpdateStatus")
			miStatus = 2

			spF = New GALTEVIO.Framework.SMTP(s, Nothing)
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", SqlDbType.Int, CObj(s.CompanyKey))
			d.AddParameter("@OrderAmount", SqlDbType.Money, CObj(mcNetAmount))
			d.AddParameter("@Type", CObj(2), 0, 0)
			d.AddParameter("@GLCompanyKey", CObj(mlHeaderGLCompanyKey), 0, 0)

			dvUserList = d.ExecuteDataView("sptPurchaseOrderGetApproverList")

			' With a named approver only that user's row remains in the list; if the approver does
			' not qualify, no recipient is left.
			If mlApprovedByKey > 0 Then dvUserList.RowFilter = "UserKey = " & mlApprovedByKey

			If spF.GetBodyFromPage(s.CompanyKey, "media", u.BuildLink("email_bc.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=1" & "&PurchaseOrderKey=" & mlPurchaseOrderKey)) Then
				For Each drv In dvUserList
					spF.AddTo(u.OverrideNull(drv("Email")), u.OverrideNull(drv("UserName")))
				Next
				spF.Subject = "A Broadcast Order has been sent to you for review"
				spF.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mailhost.example"))
				spF.SendMail()
			End If
		End Sub

		''' <summary>
		''' Repeats the action-menu conditions and also requires status 4. A positive return is
		''' treated as the new invoice key and opened with a client script.
		''' </summary>
		Private Sub Prebill()
			'------------------------------------------------------------------------------------------------
			' Procedure:    Prebill
			' Purpose:      Prebills the order
			'-------------------------------------------------------------------------------------------------
			If s.Right("billingeditinvoice") And miStatus = 4 And mlHeaderProjectKey > 0 And miBilled = 0 Then
				d.RemoveParameters()
				d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, CObj(mlPurchaseOrderKey), 0, 0)
				d.AddParameter("@UserKey", SqlDbType.Int, 16, CObj(s.UserKey), 0, 0)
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
					f.LogEvent(s, "Broadcast Order", mlPurchaseOrderKey, "Prebilled", 0, "Broadcast Order " & msPurchaseOrderNumber & " was prebilled", msPurchaseOrderNumber, "", 0)
					If d.ReturnValue > 0 Then
						AddScript("invoice_open", "InvoiceOpen(" & d.ReturnValue & ");")
					End If
				End If

			End If
		End Sub

		''' <summary>
		''' Returns the order to status 1 when no vendor amount is applied. The stored procedure
		''' refuses with -2 for applied vendor invoices and -1 for prebilled orders.
		''' </summary>
		Private Sub Unapprove()
			'------------------------------------------------------------------------------------------------
			' Procedure:    Unapprove
			' Purpose:      Unapproves the order
			'-------------------------------------------------------------------------------------------------
			If mcAppliedNet = 0 Then

				d.RemoveParameters()
				d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(CObj(mlPurchaseOrderKey)), 0, 0)
				d.AddParameter("@Status", SqlDbType.SmallInt, 16, CObj(1), 0, 0)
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
					f.LogEvent(s, "Broadcast Order", mlPurchaseOrderKey, "Unapproved", 0, "Broadcast Order " & msPurchaseOrderNumber & " was unapproved", msPurchaseOrderNumber, "", 0)
					miStatus = 1
				End If

			End If
		End Sub

		''' <summary>
		''' Marks the whole line open (Closed 0) and logs it by order number and line number.
		''' </summary>
		Private Sub ReopenLine()
			'------------------------------------------------------------------------------------------------
			' Procedure:	ReopenLine
			' Purpose:		Reopens the line and
			'-------------------------------------------------------------------------------------------------
			d.RemoveParameters()
			d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, CObj(mlPurchaseOrderDetailKey), 0, 0)
			d.AddParameter("@Closed", 0, 0, 0)
			d.AddParameter("@UserKey", SqlDbType.Int, 16, CObj(s.UserKey), 0, 0)
			d.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
			d.ExecNonQuery("sptPurchaseOrderDetailChangeClose")

			miLineClosed = 0
			f.LogEvent(s, "Broadcast Order", mlPurchaseOrderKey, "Line Reopened", 0, "Broadcast Order " & msPurchaseOrderNumber & " line " & CStr(mlLineNumber) & " was reopened.", msPurchaseOrderNumber, "", 0)

		End Sub

		Private Sub CloseLine()
			'------------------------------------------------------------------------------------------------
			' Procedure:	CloseLine
			' Purpose:		Closes the line and
			'-------------------------------------------------------------------------------------------------
			d.RemoveParameters()
			d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, CObj(mlPurchaseOrderDetailKey), 0, 0)
			d.AddParameter("@Closed", 1, 0, 0)
			d.AddParameter("@UserKey", SqlDbType.Int, 16, CObj(s.UserKey), 0, 0)
			d.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
			d.ExecNonQuery("sptPurchaseOrderDetailChangeClose")

			miLineClosed = 1
			f.LogEvent(s, "Broadcast Order", mlPurchaseOrderKey, "Line Closed", 0, "Broadcast Order " & msPurchaseOrderNumber & " line " & CStr(mlLineNumber) & " was closed.", msPurchaseOrderNumber, "", 0)
			Dim iVoucherKey As Long = CLng(u.OverrideNull(d.GetParameterValue("@VoucherKey"), 0))	'New credit voucher
			If iVoucherKey > 0 And s.Right("purch_editvoucher") Then AddScript("voucher_open", "VoucherOpen(" & iVoucherKey & ");")
		End Sub

		''' <summary>
		''' Closes one spot by its posted key, then completes its accrual, which may create a credit
		''' voucher. The header key is sent as null so the accrual targets only this spot.
		''' </summary>
		Private Sub CloseSpot()
			'------------------------------------------------------------------------------------------------
			' Procedure:	CloseSpot
			' Purpose:		Closes the spot
			'-------------------------------------------------------------------------------------------------
			Dim iVoucherKey As Long
			d.RemoveParameters()
			d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, u.OverrideBlank(Request.Form("spotPODKey"), CLng(0), ""), 0, 0)
			d.AddParameter("@Closed", CObj(1), 0, 0)
			d.ExecNonQuery("sptPurchaseOrderSpotChangeClose")
			d.RemoveParameters()
			d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
			d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, u.OverrideBlank(Request.Form("spotPODKey"), CLng(0), ""), 0, 0)
			d.AddParameter("@UserKey", SqlDbType.Int, 16, CObj(s.UserKey), 0, 0)
			d.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
			d.ExecNonQuery("sptPurchaseOrderCompleteAccrual")
			miLineClosed = 1
			iVoucherKey = CLng(u.OverrideNull(d.GetParameterValue("@VoucherKey"), 0))	'New credit voucher
			If iVoucherKey > 0 And s.Right("purch_editvoucher") Then AddScript("voucher_open", "VoucherOpen(" & iVoucherKey & ");")
		End Sub

		''' <summary>
		''' Reopens one spot by its posted key; no accrual step or voucher follows.
		''' </summary>
		Private Sub OpenSpot()
			'------------------------------------------------------------------------------------------------
			' Procedure:	OpenSpot
			' Purpose:		Reopens the spot
			'-------------------------------------------------------------------------------------------------
			d.RemoveParameters()
			d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, u.OverrideBlank(Request.Form("spotPODKey"), CLng(0), ""), 0, 0)
			d.AddParameter("@Closed", CObj(0), 0, 0)
			d.ExecNonQuery("sptPurchaseOrderSpotChangeClose")
		End Sub

		''' <summary>
		''' Closes the whole order and opens any credit voucher it creates. miClosed is set to 1
		''' right away without checking a return value.
		''' </summary>
		Private Sub Close()
			'------------------------------------------------------------------------------------------------
			' Procedure:    Close
			' Purpose:      Closes the po
			'-------------------------------------------------------------------------------------------------
			Dim iVoucherKey As Long	'Used if credit invoice is created
			d.RemoveParameters()
			d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(CObj(mlPurchaseOrderKey)), 0, 0)
			d.AddParameter("@UserKey", SqlDbType.Int, 16, CObj(s.UserKey), 0, 0)
			d.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
			d.ExecNonQuery("sptPurchaseOrderClose")
			miClosed = 1
			iVoucherKey = CLng(u.OverrideNull(d.GetParameterValue("@VoucherKey"), 0))	'New credit voucher
			If iVoucherKey > 0 And s.Right("purch_editvoucher") Then AddScript("voucher_open", "VoucherOpen(" & iVoucherKey & ");")

			f.LogEvent(s, "Broadcast Order", mlPurchaseOrderKey, "Closed", 0, "Broadcast Order " & msPurchaseOrderNumber & " was closed", msPurchaseOrderNumber, "", 0)
		End Sub

		''' <summary>
		''' Sends the order key and its print option to the broadcast order report.
		''' </summary>
		Private Sub Print()
			'-------------------------------------------------------------------------------------------------
			' Procedure:	Print
			' Purpose:		Prints the current purchase order
			'-------------------------------------------------------------------------------------------------
			AddParam("PurchaseOrderKeys", CStr(mlPurchaseOrderKey))
			AddParam("PrintOption", CStr(miPrintOption))
			RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.MediaBroadcastOrder)
		End Sub

		''' <summary>
		''' Runs the traffic report for this order.
		''' </summary>
		Private Sub PrintTraffic()
			'-------------------------------------------------------------------------------------------------
			' Procedure:	PrintTraffic
			' Purpose:		Prints the traffic report
			'-------------------------------------------------------------------------------------------------
			AddParam("PurchaseOrderKey", CStr(mlPurchaseOrderKey))
			RunReport("rptBOTraffic")

		End Sub

		''' <summary>
		''' Copies the current line and returns the new detail key, or 0 when no identity comes
		''' back.
		''' </summary>
		Private Function CopyLine() As Long
			'-------------------------------------------------------------------------------------------------
			' Procedure:	CopyLine
			' Purpose:		Copies the current line
			'-------------------------------------------------------------------------------------------------
			d.RemoveParameters()
			d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, CObj(mlPurchaseOrderDetailKey), 0, 0)
			d.AddIdentity("@oIdentity")
			d.ExecNonQuery("sptPurchaseOrderDetailCopyLine")
			Return CLng(u.OverrideNull(d.GetIdentity("@oIdentity"), 0))

		End Function

		''' <summary>
		''' Stamps the current user as last updater on the order header, limited to the session
		''' company.
		''' </summary>
		Private Sub SetLastUpdateBy()
			'-------------------------------------------------------------------------------------------------
			' Procedure:	SetLastUpdateBy
			' Purpose:		Updates Last update by
			'-------------------------------------------------------------------------------------------------
			d.RemoveParameters()
			d.ExecNonQuery(CommandType.Text, "Update tPurchaseOrder Set LastUpdateBy = " & s.UserKey & " Where CompanyKey = " & s.CompanyKey & " And PurchaseOrderKey = " & mlPurchaseOrderKey, True)
		End Sub

		''' <summary>
		''' Compares the values captured before Update with the line as saved now and writes one log
		''' event for each change in unit cost, commission or total quantity. dNewValue receives the
		''' saved UnitCost and dOldValue the saved Markup.
		''' </summary>
		Private Sub LogChanges(ByVal ht As Hashtable)
			Dim dNewValue As Double
			Dim dOldValue As Double
			Dim iNewValue As Integer

			Dim sLog As String
			Dim sGroupHeader As String

			d.RemoveParameters()
			d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, CObj(mlPurchaseOrderDetailKey))
			row = d.ExecuteDataRow("sptPurchaseOrderDetailGet")
			If d.Populated Then
				dNewValue = u.OverrideNull(row("UnitCost"), 0, 4)
				dOldValue = u.OverrideNull(row("Markup"), 0, 4)
			End If
			d.RemoveParameters()
			' The quantity total uses the line number stored in the hashtable and sums every spot
			' row of the line.
			row = d.ExecuteDataRow(CommandType.Text, "Select SUM(Quantity) as 'Quantity' from tPurchaseOrderDetail Where PurchaseOrderKey = " & mlPurchaseOrderKey & " and LineNumber = " & ht("LineNumber"))
			If d.Populated Then iNewValue = u.OverrideNull(row("Quantity"), 0)

			' Every log message starts with order number and line, for example "PO123 - Line:4: ".
			sGroupHeader = msPurchaseOrderNumber & " - Line:" & CStr(mlLineNumber) & ": "

			If ht("UnitCost") <> dNewValue Then
				sLog = sGroupHeader & "UnitCost changed from " & ht("UnitCost") & " to " & dNewValue & " "
				f.LogEvent(mlCompanyKey, s.UserKey, "Broadcast Order", mlPurchaseOrderKey, "Update to Sync", mlProjectKey, sLog)
			End If
			If ht("Markup") <> dOldValue Then
				sLog = sGroupHeader & "Commission changed from " & ht("Markup") & " to " & dOldValue & " "
				f.LogEvent(mlCompanyKey, s.UserKey, "Broadcast Order", mlPurchaseOrderKey, "Update to Sync", mlProjectKey, sLog)
			End If
			If ht("Quantity") <> iNewValue Then
				sLog = sGroupHeader & "Quantity changed from " & ht("Quantity") & " to " & iNewValue & " "
				f.LogEvent(mlCompanyKey, s.UserKey, "Broadcast Order", mlPurchaseOrderKey, "Update to Sync", mlProjectKey, sLog)
			End If

		End Sub

		''' <summary>
		''' Lists the company's field sets for detail lines, with "General" as the label of the
		''' blank entry, and selects the current field set key.
		''' </summary>
		Protected Function LineTypeDD() As String
			d.RemoveParameters()
			d.AddParameter("@OwnerEntityKey", SqlDbType.Int, CObj(s.CompanyKey))
			d.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, CObj("PO_Detail"), 0, 0)
			Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("spCF_tFieldSetGetList"), "FieldSetName", "FieldSetKey", "General"), CStr(mlFieldSetKey))
		End Function

		''' <summary>
		''' Formats a list row's number as "line.adjustment" when there is an adjustment, for
		''' example 5 and 1 give "5.1"; otherwise only the line number.
		''' </summary>
		Protected Function FormatLineNumber(ByVal row As DataRowView) As String
			Dim iLineNumber As Integer = CInt(u.OverrideNull(row("LineNumber"), CInt(0)))
			Dim iAdjNumber As Integer = CInt(u.OverrideNull(row("AdjustmentNumber"), CInt(0)))

			If iAdjNumber > 0 Then
				Return iLineNumber.ToString & "." & iAdjNumber.ToString
			Else
				Return iLineNumber.ToString
			End If
		End Function

		''' <summary>
		''' A saved line shows its own number; a new line shows MaxLine plus one, the same number
		''' ClearForm assigns.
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
		''' Uses the detail field set of the order's type. Without a type the key is 0, and if the
		''' type row is missing the key keeps its current value.
		''' </summary>
		Private Sub SetDefaultFS()
			'-------------------------------------------------------------------------------------------------
			' Procedure:    SetDefaultFS
			' Purpose:      Gets the fieldset key based on the media type
			'-------------------------------------------------------------------------------------------------
			Dim drFS As DataRow
			If mlPurchaseOrderTypeKey > 0 Then
				d.RemoveParameters()
				d.AddParameter("@PurchaseOrderTypeKey", SqlDbType.Int, CObj(mlPurchaseOrderTypeKey))
				drFS = d.ExecuteDataRow("sptPurchaseOrderTypeGet")
				If d.Populated Then
					mlFieldSetKey = u.OverrideNull(drFS("DetailFieldSetKey"), CLng(0))
				End If
			Else
				mlFieldSetKey = 0
			End If
			'-------------------------------------------------------------------------------------------------
		End Sub


#Region " Custom Field Functions "

		''' <summary>
		''' Chooses which custom field record to load. A saved record key wins; a new line takes the
		''' type's field set on the first load or the posted field set on a postback.
		''' </summary>
		Private Sub LoadCF()
			'-------------------------------------------------------------------------------------------------
			' Procedure:    LoadCF
			' Purpose:
			'-------------------------------------------------------------------------------------------------
			Dim drFS As DataRow

			moCF.Session = s

			If mlCustomFieldKey = 0 Then
				If Not IsPostBack Then
					If mlPurchaseOrderTypeKey > 0 Then
						d.RemoveParameters()
						d.AddParameter("@PurchaseOrderTypeKey", SqlDbType.Int, CObj(mlPurchaseOrderTypeKey))
						drFS = d.ExecuteDataRow("sptPurchaseOrderTypeGet")
						If d.Populated Then
							mlFieldSetKey = u.OverrideNull(drFS("DetailFieldSetKey"), CLng(0))
							moCF.FieldSetKey = u.OverrideNull(drFS("DetailFieldSetKey"), CLng(0))
						End If
					Else
						mlFieldSetKey = 0
					End If
				Else
					' On a postback the posted FieldSetKey is used, so a line type changed on the
					' form carries over into the custom fields.
					moCF.FieldSetKey = mlFieldSetKey
				End If
			Else
				moCF.ObjectFieldSetKey = mlCustomFieldKey
			End If
			'Now Get the CF record

			moCF.GetData()
			'-------------------------------------------------------------------------------------------------
		End Sub

		''' <summary>
		''' Saves the custom fields from the form. When the line had no custom field record yet, the
		''' new key is written onto every row of this line.
		''' </summary>
		Private Sub UpdateCF()
			'-------------------------------------------------------------------------------------------------
			' Procedure:    UpdateCF
			' Purpose:      Updates the custom fields based on the form
			'-------------------------------------------------------------------------------------------------
			Dim bCFKeyBlank As Boolean

			' The blank test must come before UpdateFromForm, which can replace ObjectFieldSetKey
			' with a new key.
			If mlCustomFieldKey = 0 Then bCFKeyBlank = True

			If moCF.UpdateFromForm(False, True) Then
				mlCustomFieldKey = moCF.ObjectFieldSetKey
				If bCFKeyBlank Then
					d.RemoveParameters()
					' All rows with this order key and line number get the key, so the spot rows
					' share the line's custom field record.
					d.ExecNonQuery(CommandType.Text, "Update tPurchaseOrderDetail Set CustomFieldKey = " & mlCustomFieldKey & " Where PurchaseOrderKey = " & mlPurchaseOrderKey & " and LineNumber = " & mlLineNumber, True)
				End If
			Else
				' A failed custom field save is reported through AppendError with the control's
				' own message.
				AppendError(moCF.ErrorString)
			End If

			'-------------------------------------------------------------------------------------------------
		End Sub

#End Region


	End Class
End Namespace
