' Lets a user pick open purchase order lines for an existing vendor invoice and apply quantities
' and amounts from them as invoice detail lines. Page_Load first loads the invoice header through
' GetInvoiceInfo, which supplies the vendor, GL company and header class used later. On Save,
' every checked row is validated first; then each row goes to Insert, which collects project keys
' in mhProjects for ProjectRollup. The order list is always re-queried and bound to PageList at
' the end. FormatPOHeaderLink and the other Format functions are Protected so the grid markup can
' call them for each row.
Option Explicit On
Imports System.Diagnostics.Debug
Imports GALTEVIO.Framework

Namespace Purchasing
Partial Public Class voucher_po
	Inherits GALTEVIO.Framework.Page

	Protected mlVoucherKey As Long
	protected mlPurchaseOrderDetailKey as long
	Protected miUsePO As Short
	Protected miBilled As Short
	Protected miPaid As Short
	Protected miWIPPost As Short
	Protected mbLocked As Boolean
	Protected mcVoucherTotal As Double
	Protected miStatus As Integer
	Protected msHeaderProjectNumber As String
	Protected msHeaderProjectName As String
	Protected mlHeaderProjectKey As Long
	Protected mlProjectKey As Long
	Protected msHeaderClassID As String
	Protected mlHeaderClassKey As Long
	Protected mlCompanyKey As Long
	Protected mlRecurringParentKey As Long
	Protected mlApprovedByKey As Long
	Protected miPosted As Integer
	Protected msInvoiceNumber As String
	Protected mlVendorKey As Long
	Protected mcExpenseTotal As Double
	Protected mcPOTotal As Double
    Private mlExpenseAccountKey As Long
    Private mlWIPExpenseAccountKey As Long
	Private mlWIPMediaAccountKey As Long
	Private mbTrackWIP As Boolean
	Private miIOClientLink As Short
	Private miBCClientLink As Short
	Protected msPurchaseOrderNumber As String
	Protected mdUnitRate As Double
	Protected msProjectNumber As String
	''' <summary>
	''' Set of distinct project keys, both key and value, taken from the rows saved on this request;
	''' it stays Nothing unless a save reaches the insert pass.
	''' </summary>
	protected mhProjects as hashtable
	Protected PageList As GALTEVIO.Framework.Controls.DataGrid
	''' <summary>
	''' Emitted as the hidden "Keys" field; it is not assigned anywhere else in this class.
	''' </summary>
	Dim msKeys As String = ""
	Protected miRestrict As Short
	Dim dv As DataView
	Dim r As DataRowView
	Protected msStartDate As String
	Protected msEndDate As String
	Protected mlGLCompanyKey As Long
	Protected mlOfficeKey As Long
	Protected mlDepartmentKey As Long
	''' <summary>
	''' Copied from the company preference; only the value 1 lets an order line's own expense
	''' account win over the vendor or company default in Insert.
	''' </summary>
	Protected miDefaultExpenseAccountFromItem As Short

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

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		miCalendarIndex = -1		'BT-376
        UsingCalendar = True		'BT-376
		'Put user code to initialize the page here
		InitPage("purch_editvoucher")

		' A missing key becomes 0, and GetInvoiceInfo then redirects away when no invoice matches.
		mlVoucherKey = OverrideBlank(QS("VoucherKey", False), 0)
		msPurchaseOrderNumber = OverrideBlank(QS("PurchaseOrderNumber", False))

		mlCompanyKey = s.CompanyKey

		' Must run before the postback handling because the Save path and the list query depend on
		' mlVendorKey and mlGLCompanyKey set here.
		GetInvoiceInfo()

		'BT-289
		msListingPage = BuildLink("voucher_po.aspx", "VoucherKey=" & mlVoucherKey)   'BT-761

		Dim rowPref As DataRow
		Dim dRequestQty As Double
		Dim dRequestUnit As Double
		Dim dRequestMarkup As Double
		Dim dRequestNet As Double
		Dim dRequestGross As Double
		Dim dRequestUnitRate As Double
		Dim iClosed As Short
		Dim lRow As Long
		Dim lRowCount As Long

		If IsPostBack Then
			GetButton("Save")

			msProjectNumber = OverrideBlank(Request.Form("ProjectNumber"), "")

			' A date that does not parse is blanked on the next lines, so it never reaches the
			' DateTime parameters of the list query.
			msStartDate = ToSystemDate(OverrideBlank(Request.Form("StartDate"), ""))	'BT-586
			msEndDate = ToSystemDate(OverrideBlank(Request.Form("EndDate"), ""))	'BT-586

			'BT-586
			If IsDate(msStartDate) = False Then msStartDate = ""
			If IsDate(msEndDate) = False Then msEndDate = ""

			Select Case msCommandButton
				'------------------------------------------------------------------------------------
				Case "Cancel"
					Response.Redirect(BuildLink("voucher_expense.aspx", "VoucherKey=" & mlVoucherKey))
					'------------------------------------------------------------------------------------
				Case "Save"
					d.RemoveParameters()
					d.AddParameter("@VendorKey", mlVendorKey)
					' The vendor's account is preferred and the company account is the fallback;
					' if no row comes back, mlExpenseAccountKey keeps its default of 0.
					row = d.ExecuteDataRow("spGetDfltExpenseGLAcct")
					If d.Populated Then mlExpenseAccountKey = OverrideNull(row("VendorAcctKey"), OverrideNull(row("CompanyAcctKey"), 0))	'Sprint 44 BT 799

					d.RemoveParameters()
                    d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
					rowPref = d.ExecuteDataRow("sptPreferenceGet")

					mbTrackWIP = DBBool(rowPref("TrackWIP"))
					miIOClientLink = OverrideNull(rowPref("IOClientLink"), 0)
					miBCClientLink = OverrideNull(rowPref("BCClientLink"), 0)
					miDefaultExpenseAccountFromItem = OverrideNull(rowPref("DefaultExpenseAccountFromItem"), 0)
					' The WIP asset accounts are kept only when the company tracks WIP; otherwise
					' both are forced to 0.
					If OverrideNull(rowPref("TrackWIP"), 0) = 1 Then
						mlWIPExpenseAccountKey = OverrideNull(rowPref("WIPExpenseAssetAccountKey"), 0)
						mlWIPMediaAccountKey = OverrideNull(rowPref("WIPMediaAssetAccountKey"), 0)
					Else
						mlWIPExpenseAccountKey = 0
						mlWIPMediaAccountKey = 0
					End If

					d.RemoveParameters()
					d.AddParameter("@VendorKey", SqlDbType.Int, mlVendorKey)
                    d.AddParameter("@PurchaseOrderNumber", SqlDbType.VarChar, 50, DBValue(msPurchaseOrderNumber))
                    d.AddParameter("@ProjectNumber", SqlDbType.VarChar, 50, DBValue(msProjectNumber))
                    d.AddParameter("@StartDate", SqlDbType.DateTime, DBValue(msStartDate))		'BT-586
                    d.AddParameter("@EndDate", SqlDbType.DateTime, DBValue(msEndDate))			'BT-586
                    d.AddParameter("@GLCompanyKey", SqlDbType.Int, DBValue(mlGLCompanyKey, 0))	'JF-7068
					' Same procedure and filters as the grid binding further down; each posted
					' field name is built from the keys of a row in this list.
					dv = d.ExecuteDataView("sptVoucherDetailGetPOList")

                    'BT-1010
					lRowCount = dv.Count - 1

                    For lRow = 0 To lRowCount
                        ' Checkbox names carry both the order key and the detail key, while the
                        ' amount fields are keyed by the detail key alone; any value above 0 means
                        ' the row was selected.
                        If OverrideBlank(Request.Form("CHK_" & dv(lRow)("PurchaseOrderKey") & "_" & dv(lRow)("PurchaseOrderDetailKey")), 0) > 0 Then
                            dRequestQty = OverrideBlank(Request.Form("QTY_" & dv(lRow)("PurchaseOrderDetailKey")), 0.0, "Some of the quantity to apply are not numeric", 3)  'Sprint 77.2 BT-1118
                            dRequestUnit = OverrideBlank(Request.Form("UNIT_" & dv(lRow)("PurchaseOrderDetailKey")), 0.0, "Some of the unit amounts to apply are not numeric", 4)		'Sprint 29 BT 485 and BT 870
                            dRequestMarkup = OverrideBlank(Request.Form("MARKUP_" & dv(lRow)("PurchaseOrderDetailKey")), 0.0, "Some of the markup amounts to apply are not numeric", 4)  'Sprint 77.2 BT-1118
                            ' The error is recorded but parsing of the row continues; the
                            ' ErrorCount check below stops the loop.
                            If dRequestMarkup > 99999 Then ErrorAdd("Some of the markup amounts are greater than 99,999.")	'Sprint 32 BT 618
                            dRequestNet = OverrideBlank(Request.Form("NET_" & dv(lRow)("PurchaseOrderDetailKey")), 0.0, "Some of the net amounts to apply are not numeric", 2)  'Sprint 77.2 BT-1118
                            dRequestGross = OverrideBlank(Request.Form("GROSS_" & dv(lRow)("PurchaseOrderDetailKey")), 0.0, "Some of the gross amounts to apply are not numeric", 2)  'Sprint 77.2 BT-1118
                            dRequestUnitRate = OverrideBlank(Request.Form("UNITRATE_" & dv(lRow)("PurchaseOrderDetailKey")), 0.0, "Some of the unit rates to apply are not numeric", 4)  'Sprint 77.2 BT-1118

                            'Sprint 44 BT-799
                            If mlExpenseAccountKey = 0 And OverrideNull(dv(lRow)("ExpenseAccountKey"), 0) = 0 And s.RequireGLAccounts Then ErrorAdd("The system was not able to determine a GL Account and GL Accounts are required")
                            'End Sprint 44 BT-799

                            If ErrorCount > 0 Then Exit For
                        End If
                    Next

                    'Sprint 40 BT-839 - validations have to be separated from insert loop.
                    If ErrorCount = 0 Then
                        ' A fresh set is built for each save, so the rollup covers only the
                        ' projects touched by this request.
                        mhProjects = New Hashtable()
                        For lRow = 0 To dv.Count - 1
                            If OverrideBlank(Request.Form("CHK_" & dv(lRow)("PurchaseOrderKey") & "_" & dv(lRow)("PurchaseOrderDetailKey")), 0) > 0 Then
                                dRequestQty = OverrideBlank(Request.Form("QTY_" & dv(lRow)("PurchaseOrderDetailKey")), 0.0, "Some of the quantity to apply are not numeric", 3)		'Sprint 29 BT 485 and BT 870
                                dRequestUnit = OverrideBlank(Request.Form("UNIT_" & dv(lRow)("PurchaseOrderDetailKey")), 0.0, "Some of the unit amounts to apply are not numeric", 4)		'Sprint 29 BT 485 and BT 870
                                dRequestMarkup = OverrideBlank(Request.Form("MARKUP_" & dv(lRow)("PurchaseOrderDetailKey")), 0.0, "Some of the markup amounts to apply are not numeric", 2)
                                dRequestNet = OverrideBlank(Request.Form("NET_" & dv(lRow)("PurchaseOrderDetailKey")), 0.0, "Some of the net amounts to apply are not numeric", 2)
                                dRequestGross = OverrideBlank(Request.Form("GROSS_" & dv(lRow)("PurchaseOrderDetailKey")), 0.0, "Some of the gross amounts to apply are not numeric", 2)
                                dRequestUnitRate = OverrideBlank(Request.Form("UNITRATE_" & dv(lRow)("PurchaseOrderDetailKey")), 0.0, "Some of the unit rates to apply are not numeric", 4)		'Sprint 29 BT 485 and BT 870
                                ' The close-line flag uses the same order/detail key pattern as
                                ' the checkbox and is passed to Insert, which sends it as
                                ' @LastVoucher.
                                iClosed = OverrideBlank(Request.Form("CloseLine_" & dv(lRow)("PurchaseOrderKey") & "_" & dv(lRow)("PurchaseOrderDetailKey")), 0)	'TFS 16668

                                ' Insert reports problems through ErrorAdd, so the loop stops at
                                ' the first row that fails; rows inserted before it stay inserted.
                                If ErrorCount = 0 Then
                                    'BT-512, BT-513, BT-507
                                    Insert(dv(lRow), dRequestQty, dRequestUnit, dRequestMarkup, dRequestUnitRate, dRequestNet, dRequestGross, iClosed)
                                    If ErrorCount > 0 Then Exit For
                                Else
                                    Exit For
                                End If
                            End If
                        Next

                        'add project rollup
                        ProjectRollup()

                        ' The redirect ends the request, so the list binding below runs only when
                        ' errors remain to be shown.
                        If ErrorCount = 0 Then Response.Redirect(BuildLink("voucher_expense.aspx", "VoucherKey=" & mlVoucherKey))
                    End If
                    'end Sprint 40 BT-839
				'------------------------------------------------------------------------------------
				Case "ProjectSelected"
					' Only validates the typed project number; the list query below then filters
					' with that number either way.
					ProjectValidations()
					'------------------------------------------------------------------------------------
			End Select
		Else
			' On first load the order list is filtered by the project on the invoice header.
			msProjectNumber = msHeaderProjectNumber
		End If


		'BT-586
		d.RemoveParameters()
		d.AddParameter("@VendorKey", SqlDbType.Int, mlVendorKey)
		d.AddParameter("@PurchaseOrderNumber", SqlDbType.VarChar, 50, DBValue(msPurchaseOrderNumber))
		d.AddParameter("@ProjectNumber", SqlDbType.VarChar, 50, DBValue(msProjectNumber))
		d.AddParameter("@StartDate", SqlDbType.DateTime, DBValue(msStartDate))			'BT-586
		d.AddParameter("@EndDate", SqlDbType.DateTime, DBValue(msEndDate))				'BT-586
        d.AddParameter("@GLCompanyKey", SqlDbType.Int, DBValue(mlGLCompanyKey, 0))		'JF-7068
		' Rebuilt on every request so the grid reflects the current filters and any amounts
		' already applied.
		PageList.DataSource = d.ExecuteDataView("sptVoucherDetailGetPOList")

		PageList.s = s
		PageList.Theme = mlTheme
		PageList.DataBind()

		' mbLocked is never set to True in this class, so the buttons are always added here.
		If mbLocked = False Then
			ctlFormButtons.AddStandardButtons(True)
			AddSecondButton()
		End If

		With ctlFormTabs
			.Theme = mlTheme
			.CCSection = GALTEVIO.Framework.Controls.CCSection.Purchasing
			.AddCrumb("Edit Invoice (" & msInvoiceNumber & ")", BuildLink("voucher_expense.aspx", "VoucherKey=" & mlVoucherKey))
			.AddCrumb("Select Orders", "")
			.AddTab("Invoice", BuildLink("voucher_header.aspx", "VoucherKey=" & mlVoucherKey), 80)
			.AddSelectedTab("Line Items", 80)
			' The Recurrence tab appears only when the invoice's UsePO flag is 0.
			If miUsePO = 0 Then .AddTab("Recurrence", BuildLink("voucher_recurring.aspx", "VoucherKey=" & mlVoucherKey), 80)
			' A negative invoice total is a credit, so the tab offers applying it to invoices
			' instead of applying credits to it.
			If mcVoucherTotal < 0 Then
				.AddTab("Apply to Invoices", BuildLink("voucher_credit.aspx", "VoucherKey=" & mlVoucherKey), 80)
			Else
				.AddTab("Apply Credits", BuildLink("voucher_credit.aspx", "VoucherKey=" & mlVoucherKey), 80)
			End If

			.AddTab("Payments", BuildLink("voucher_payment.aspx", "VoucherKey=" & mlVoucherKey), 80)
		End With

		AddField("VoucherKey", mlVoucherKey)
		AddField("GLCompanyKey", mlGLCompanyKey)
		AddField("Keys", msKeys)
		If mbLocked Then AddField("noprompt", 1)
	End Sub

	Private Sub ProjectValidations()

		' An empty project number skips validation and leaves mlProjectKey unchanged.
		If msProjectNumber.Length > 0 Then
			'verify the project number entered
			mlProjectKey = f.ValidProjectGLCompany(mlCompanyKey, msProjectNumber, s.UserKey, ProjectActiveStatus.Active, mlGLCompanyKey)
			' 0 means the project is not valid, not active, or the user is not assigned to it; -1
			' means it belongs to a different GL company than the invoice header.
			If mlProjectKey = 0 Then
				ErrorAdd("The project number is invalid. Verify that is active and you are assigned to the project.")
			ElseIf mlProjectKey = -1 Then
				ErrorAdd("The Project is not created for the Company on the header of the Invoice.")
			End If
		End If

	End Sub

	''' <summary>
	''' Adds one voucher detail line from an order row with the amounts the user typed. Failures are
	''' reported through ErrorAdd, and the caller stops its loop on them.
	''' </summary>
	Private Sub Insert(ByVal row As DataRowView, ByVal Qty As Double, ByVal Unit As Double, ByVal Markup As Double, ByVal UnitRate As Double, ByVal Net As Double, ByVal Gross As Double, ByVal CloseLine As Short) 'TFS 16668

		'Sprint 40 BT-839 - put this in a hashtable to add projet rollups
		Dim sProjectKey As String = OverrideNull(row("ProjectKey"), "")
		' A row with no project is stored under the empty-string key, so it still adds one entry
		' to the rollup list.
		If mhProjects.ContainsKey(sProjectKey) = False Then mhProjects.Add(sProjectKey, sProjectKey)

		'BT-607 validations 
		Dim lTaskKey As Long
		Dim lIsValidTask As Long
		lTaskKey = OverrideBlank(row("TaskKey"), 0)

		' The task check runs only when the row has a task; any result of 0 or below records an
		' error and returns before anything is inserted.
		If lTaskKey > 0 Then
			lIsValidTask = f.ValidTaskPercentComplete("tVoucherDetail", 0, "", lTaskKey, s.UserKey)
			If lIsValidTask <= 0 Then
				Select Case lIsValidTask
					Case GALTEVIO.Framework.ValidTaskPercentCompleteStatus.TaskInvalid : ErrorAdd("The task is invalid")
					Case GALTEVIO.Framework.ValidTaskPercentCompleteStatus.TaskIsCompleteNotRights : ErrorAdd("The task is 100% complete and you do not have the rights to charge completed tasks.")
					Case GALTEVIO.Framework.ValidTaskPercentCompleteStatus.PriorTaskIsCompleteNotRights : ErrorAdd("The previous task is 100% complete and you do not have the rights to modify completed tasks.")
					Case Else : ErrorAdd("The task is invalid")
				End Select
				Exit Sub
			End If
		End If
		'End BT-607


		'Sprint 40 BT-839 - validation moved to new Page_Load code
		'End BT-839

		'BT-512, BT-507
		d.RemoveParameters()
		'Sprint 27 BT 435
		d.AddParameter("@VoucherKey", SqlDbType.Int, 16, DBValue(mlVoucherKey))
		d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, row("PurchaseOrderDetailKey"))
		d.AddParameter("@ClientKey", SqlDbType.Int, 16, DBNull.Value)
		d.AddParameter("@ProjectKey", SqlDbType.Int, 16, DBValue(row("ProjectKey"), 0))
		d.AddParameter("@TaskKey", SqlDbType.Int, 16, DBValue(row("TaskKey"), 0))
		d.AddParameter("@ItemKey", SqlDbType.Int, 16, DBValue(row("ItemKey"), 0))
		'BT-479
		If OverrideNull(row("ClassKey"), 0) > 0 Then
			' The order line's own class wins; otherwise the invoice header's class is used.
			d.AddParameter("@ClassKey", SqlDbType.Int, 16, row("ClassKey"))
		Else
			d.AddParameter("@ClassKey", SqlDbType.Int, 16, DBValue(mlHeaderClassKey, 0))
		End If

		d.AddParameter("@ShortDescription", SqlDbType.VarChar, 500, DBValue(row("ShortDescription")))
		d.AddParameter("@Quantity", SqlDbType.Decimal, 16, Qty)
		d.AddParameter("@UnitCost", SqlDbType.Money, 16, Unit)
		d.AddParameter("@UnitDescription", SqlDbType.VarChar, 30, DBValue(row("UnitDescription")))
		d.AddParameter("@TotalCost", SqlDbType.Money, 16, Net)
		d.AddParameter("@UnitRate", SqlDbType.Money, 16, UnitRate)

		'BT-606
		If Gross <> 0 Then
			d.AddParameter("@Billable", SqlDbType.TinyInt, 16, 1)
		Else
			d.AddParameter("@Billable", SqlDbType.TinyInt, 16, OverrideNull(row("Billable"), 0))
		End If

		d.AddParameterDec("@Markup", Markup)
		d.AddParameter("@BillableCost", SqlDbType.Money, 16, Gross)
		' Both conditions must hold; for example, a row account of 57 with the preference at 0
		' still uses mlExpenseAccountKey.
		If OverrideNull(row("ExpenseAccountKey"), 0) > 0 And miDefaultExpenseAccountFromItem = 1 Then		 'Sprint 43 BT 795
			d.AddParameter("@ExpenseAccountKey", SqlDbType.Int, 16, row("ExpenseAccountKey"))
		Else
			d.AddParameter("@ExpenseAccountKey", SqlDbType.Int, 16, DBValue(mlExpenseAccountKey, 0))
		End If
		d.AddParameter("@Taxable", SqlDbType.TinyInt, 16, OverrideNull(row("Taxable"), 0))
		d.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, OverrideNull(row("Taxable2"), 0))

		d.AddParameter("@LastVoucher", SqlDbType.TinyInt, 16, CloseLine)	'TFS 16668

		d.AddParameter("@OfficeKey", SqlDbType.Int, 16, DBValue(row("OfficeKey"), 0)) 'Sprint 50 BT-1076
		d.AddParameter("@DepartmentKey", SqlDbType.Int, 16, DBValue(row("DepartmentKey"), 0)) 'Sprint 50 BT-1076

		d.AddIdentity("@oIdentity")
		d.ExecNonQuery("sptVoucherDetailInsert")

        ' Return codes are examined only when d.ErrorCount is zero after the call.
        If CDbl(d.ErrorCount) = 0 Then
            Select Case d.ReturnValue
                Case CInt(ReturnCodes.InvalidDetailAmount)

                    ErrorAdd("You can not apply more than the total amount of the invoice")
                Case CInt(ReturnCodes.ProjectStatusError)
                    ErrorAdd("The Project Status on the selected project does not allow Expenses to be added")
                Case CInt(ReturnCodes.VoucherPosted)
                    ErrorAdd("The vendor invoice has been posted and can not be modified")
                ' The named codes are matched first, so this branch catches only the other
                ' negative results.
                Case Is < 0
                    ErrorAdd("The system was not able to apply some of the amounts")
            End Select
        End If

	End Sub

	'Sprint 40 BT-839
	Private Sub ProjectRollup()
		Dim item As DictionaryEntry
		Dim sProjectKey As String = ""
		Dim sProjectKeys As String = ""

		' Nothing to roll up when no save reached the insert pass.
		If mhProjects Is Nothing Then Exit Sub

		' Joins the keys with "|"; keys "12" and "40" give "12|40" or "40|12", because Hashtable
		' order is not fixed. An empty project key adds an empty segment.
		For Each item In mhProjects
			sProjectKey = item.Value
			If Len(sProjectKeys) > 0 Then
				sProjectKeys = sProjectKeys & "|" & sProjectKey
			Else
				sProjectKeys = sProjectKey
			End If
		Next

		f.ProjectRollup(0, sProjectKeys, ProjectRollupTranType.Voucher)
	End Sub

	''' <summary>
	''' IO and BC orders link to the media pages one folder up; every other kind links to
	''' po_header.aspx in this folder.
	''' </summary>
	Protected Function FormatPOHeaderLink(ByVal PurchaseOrderKey As String, ByVal POKind As Integer) As String
		Select Case POKind
			Case POType.IO : Return BuildLink("../media/io_header.aspx", "PurchaseOrderKey=" & PurchaseOrderKey)
			Case POType.BC : Return BuildLink("../media/bc_header.aspx", "PurchaseOrderKey=" & PurchaseOrderKey)
			Case Else : Return BuildLink("po_header.aspx", "PurchaseOrderKey=" & PurchaseOrderKey)
		End Select
	End Function

	Protected Function FormatTransactionDate(ByVal row As DataRowView) As String
		Dim sDate As String = OverrideNull(row("TransactionDate"), "")

		' A value such as "a+b" is treated as a from/to pair. Each part is formatted separately
		' and they are joined with a space, and only the first part is kept if the second formats
		' to empty. Text after a second "+" is ignored.
		If InStr(sDate, "+") <> 0 Then
			Dim sDateTo As String
			Dim string_array() As String
			string_array = Split(sDate, "+")
			sDate = string_array(0)
			sDateTo = string_array(1)

			sDate = FormatDate(sDate, s.Culture)
			sDateTo = FormatDate(sDateTo, s.Culture)
			If sDateTo.Length > 0 Then sDate &= " " & sDateTo
		Else
			sDate = FormatDate(sDate, s.Culture)
		End If

		Return sDate
	End Function


	'BT-512, BT-507
	Protected Function FormatMarkup(ByVal row As DataRowView) As String
		Dim iKind As Integer = OverrideNull(row("POKind"), 0)
		Dim dTotal As Double = 0
		' Kind 0 returns the stored Markup column. Other kinds derive a percentage from gross over
		' net: TotalCost 200 and BillableCost 250 give (250-200)*100/200 = 25. A zero TotalCost
		' gives 0.
		If iKind = 0 Then
			Return OverrideNull(row("Markup"), 0.0, 3)
		Else
			If OverrideNull(row("TotalCost"), 0.0, 2) <> 0 Then
				dTotal = OverrideNull(row("BillableCost"), 0.0, 2) - OverrideNull(row("TotalCost"), 0.0, 2)
				dTotal = dTotal * 100 / OverrideNull(row("TotalCost"), 0.0, 2)
			End If
			Return Math.Round(dTotal, 3)
		End If
	End Function


	'TFS 17954 Open Gross
	Protected Function FormatOpenGross(ByVal row As DataRowView) As String
		Dim dOpenGross As Double
		Dim sOpenGross As String = "0"
		Dim Closed As Boolean = False

		' With nothing billed yet, the open gross is the open net grossed up by the markup. For
		' example, OpenNet 100 with markup 25 gives 100*(125)/100 = 125.
		If OverrideNull(row("AmountBilled"), 0.0, 2) = 0 Then
			Dim dMarkup As Double
			Try
				' FormatMarkup returns a string; if turning it back into a number throws, the
				' stored Markup column is used instead.
				dMarkup = FormatMarkup(row)
			Catch ex As Exception
				dMarkup = OverrideNull(row("Markup"), 0.0, 2)
			End Try

			If OverrideNull(row("Billable"), 0) = 0 Then
				sOpenGross = "0"
			Else
				dOpenGross = OverrideNull(row("OpenNet"), 0.0, 2) * (100 + dMarkup)
				dOpenGross = dOpenGross / 100
				sOpenGross = Math.Round(dOpenGross, 2)
			End If
		Else

			' Once some amount has been billed, the line counts as closed if flagged Closed or if
			' more cost was applied than ordered, compared by absolute value. An open line with
			' billing keeps "0".
			If OverrideNull(row("Closed"), 0) = 1 Then Closed = True
			If Math.Abs(OverrideNull(row("AppliedCost"), 0.0, 2)) - Math.Abs(OverrideNull(row("TotalCost"), 0.0, 2)) > 0 Then Closed = True

			If Closed Then
				' For example, AppliedBillableCost 300 with AmountBilled 120 leaves 180 open.
				dOpenGross = OverrideNull(row("AppliedBillableCost"), 0.0, 2) - OverrideNull(row("AmountBilled"), 0.0, 2)
				sOpenGross = Math.Round(dOpenGross, 2)
			End If
		End If

		Return sOpenGross

	End Function
	'END TFS 17954 Open Gross

	Private Sub GetInvoiceInfo()
		d.RemoveParameters()
		d.AddParameter("@VoucherKey", SqlDbType.Int, 16, mlVoucherKey)
		' Loads the invoice header into the page fields that drive the Save path, tabs and crumbs;
		' an unknown key sends the user back to voucher.aspx.
		row = d.ExecuteDataRow("sptVoucherGet")

		If d.Populated Then
			mlVoucherKey = OverrideNull(row("VoucherKey"), 0)
			msInvoiceNumber = OverrideNull(row("InvoiceNumber"), "")
			mlRecurringParentKey = OverrideNull(row("RecurringParentKey"), 0)
			msHeaderClassID = OverrideNull(row("ClassID"))
			mlHeaderClassKey = OverrideNull(row("ClassKey"), 0)
			msHeaderProjectNumber = OverrideNull(row("ProjectNumber"))
			msHeaderProjectName = OverrideNull(row("ProjectName"))
			mlHeaderProjectKey = OverrideNull(row("ProjectKey"), 0)
			mcVoucherTotal = OverrideNull(row("VoucherTotal"), 0)
			mlApprovedByKey = OverrideNull(row("ApprovedByKey"), 0)
			miStatus = OverrideNull(row("Status"), VoucherStatus.Active)
			miPosted = OverrideNull(row("Posted"), 0)
			miUsePO = OverrideNull(row("UsePO"), 0)
			miBilled = OverrideNull(row("Billed"), 0)
			miWIPPost = OverrideNull(row("WIPPost"), 0)
			miPaid = OverrideNull(row("Paid"), 0)
			mlVendorKey = OverrideNull(row("VendorKey"), 0)
			mcPOTotal = OverrideNull(row("POTotal"), 0.0, 2)
			mcExpenseTotal = OverrideNull(row("ExpenseTotal"), 0.0, 2)		'BT-876
			' This GL company key filters the order list and is checked against the project in
			' ProjectValidations.
			mlGLCompanyKey = OverrideNull(row("GLCompanyKey"), 0)		'BT-841
		Else
			Response.Redirect("voucher.aspx")
		End If

	End Sub


	Private Sub Post()
		d.RemoveParameters()
		d.AddParameter("@CompanyKey", SqlDbType.Int, mlCompanyKey)
		d.AddParameter("@VoucherKey", SqlDbType.Int, mlVoucherKey)

		d.ExecNonQuery("spGLPostVoucher")

		' A negative result is turned into a message that also uses the GL closed date held in
		' session; only success marks the invoice as posted.
		If d.ReturnValue < 0 Then  'Sprint 8 BT 279
			'Sprint 9 BT-140 post message
			AppendError(f.GetPostingErrorMessage("VOUCHER", d.ReturnValue, s.Session("GL_GLClosedDate")))
		Else	  'Sprint 8 BT 279
			miPosted = 1
		End If

	End Sub

	Private Sub UnPost()
		d.RemoveParameters()
		d.AddParameter("@VoucherKey", SqlDbType.Int, mlVoucherKey)
		d.AddParameter("@UserKey", s.UserKey)
		d.ExecNonQuery("spGLUnPostVoucher")

		If d.ReturnValue < 0 Then  'Sprint 8 BT 271
			Select Case d.ReturnValue  'Sprint 8 BT 271
				' The return value is compared with the negated codes; any other negative value
				' adds no message and leaves miPosted unchanged.
				Case -ReturnCodes.HasCleared
					AppendError("This vendor invoice can not be unposted because a GL transaction has been cleared")
				Case -ReturnCodes.InvalidDate
					AppendError("This vendor invoice can not be unposted prior to the GL closing date of " & s.Session("GL_GLClosedDate"))
			End Select
		Else	  'Sprint 8 BT 271
			miPosted = 0
		End If

	End Sub

    Private Sub Approve()
        d.RemoveParameters()
        d.AddParameter("@VoucherKey", SqlDbType.Int, mlVoucherKey)
        d.AddParameter("@Status", SqlDbType.SmallInt, VoucherStatus.Approved)
        d.AddParameter("@ApprovedDate", DBNull.Value)
        d.AddParameter("@ApprovalComments", DBNull.Value)
        ' The approval date and comments are sent as nulls, and miStatus is set to Approved
        ' without checking the return value.
        d.ExecNonQuery("sptVoucherUpdateStatus")

        miStatus = VoucherStatus.Approved
    End Sub

    Private Sub Unapprove()
        d.RemoveParameters()
        d.AddParameter("@VoucherKey", SqlDbType.Int, mlVoucherKey)
        d.ExecNonQuery("sptVoucherUnApprove")  'BT-819
        ' Only the paid and posted codes produce a message; any other negative result is silent
        ' and the status stays unchanged.
        If d.ReturnValue < 0 Then	'BT-819
            Select Case d.ReturnValue
                Case CInt(ReturnCodes.InvoicePaid)
                    AppendError("Payments have been applied against the invoice and it can not be unapproved")
                Case CInt(ReturnCodes.InvoicePosted)
                    AppendError("The Invoice has been posted and can not be unapproved")
            End Select
        Else
            miStatus = VoucherStatus.Active	'BT-819
        End If
    End Sub

    Private Sub SubmitForApproval()
        d.RemoveParameters()
        d.AddParameter("@VoucherKey", SqlDbType.Int, mlVoucherKey)
        d.AddParameter("@Status", SqlDbType.SmallInt, VoucherStatus.AwaitingApproval)   'BT-818
        d.AddParameter("@ApprovedDate", DBNull.Value)
        d.AddParameter("@ApprovalComments", DBNull.Value)
        ' Like Approve, the local status is set to AwaitingApproval without checking the result of
        ' the update.
        d.ExecNonQuery("sptVoucherUpdateStatus")
        miStatus = VoucherStatus.AwaitingApproval  'BT-818
    End Sub

End Class
End Namespace
