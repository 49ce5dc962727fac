' Runs the project screen for entering miscellaneous expense rows. Each request loads the project
' row first, because the markup mode and default values read from it are needed by the later
' steps. A first visit either opens a blank add form or loads the row named in the query string. A
' postback rebuilds the field values from the posted form and then dispatches the clicked command
' to Insert, Update, Delete, Cancel, or a task or item lookup. Every request ends by rebinding the
' project's expense list and writing the add mode, key and lock flag into hidden fields, which the
' next postback reads back.
Option Strict Off
Imports System.Data.SqlClient
Imports GALTEVIO.Framework.Controls
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports GALTEVIO.Framework

Namespace Purchasing
Public Class misccost_OLD
    Inherits GALTEVIO.Framework.Page

	''' <summary>
	''' Zero means no saved row is open; ClearForm resets it to zero and Insert sets it from the new
	''' identity.
	''' </summary>
	Protected mlMiscCostKey As Long
	Protected mlTaskKey As Long
	Protected mdteExpenseDate, msShortDescription, msLongDescription, msItemID As String
	Protected mlItemKey As Long
	Protected msClassID As String
	Protected mlClassKey As Long
	Protected mdQuantity, mcUnitCost As Double
	Protected msUnitDescription As String
	Protected mcTotalCost, mcUnitRate, mdMarkup As Double
	Protected miBillable As Integer
	Protected mcBillableCost, mcAmountBilled As Double
	Protected mlEnteredByKey As Long
	Protected mdteDateEntered As String
	''' <summary>
	''' Starts at -1 because GetData's lock test treats any value of zero or more as an invoiced
	''' row.
	''' </summary>
	Protected mlInvoiceLineKey As Long = -1
	Protected miWriteOff As Integer
	Protected mlWIPPostingInKey, mlWIPPostingOutKey As Long
	Protected miBillingDetail As Integer
	Protected msTransferComment As String
	Protected mlWriteOffReasonKey As Long
	''' <summary>
	''' Set by GetData from the posting fields and echoed through the Locked hidden field, so a
	''' locked row gets locked buttons on every later postback.
	''' </summary>
	Protected mbLocked As Boolean
	Protected mlDepartmentKey As Long
	''' <summary>
	''' Taken from the project's GetMarkupFrom column. ClearForm uses modes 1 and 2, GetItemInfo
	''' uses 3 and 4, and ChangeTask uses 5.
	''' </summary>
	Protected miMarkupMode As Short
	''' <summary>
	''' Rate sheet key passed to sptItemRateSheetDetailGetRate in markup mode 4; it is zero when the
	''' project has none.
	''' </summary>
	Protected mlItemRateSheet As Long
	Protected msTaskID As String
    ''' <summary>
    ''' Reloaded on each request in Page_Load and read later by ClearForm for the default class and
    ''' markups.
    ''' </summary>
    Private proj As DataRow


#Region "Windows Form Designer generated code"
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		DualModeQS = True
		UsingCalendar = True
		InitPage("prjMiscExpense")

		miTaskLookupRestrict = GALTEVIO.Framework.TaskRestriction.OpenTasks
		SetProject("", True)
		LoadProjectHeader("me", False, "pages/purchasing/Project_misc_expenses.htm")

        ' Must come before the IsPostBack branch, because ClearForm and GetItemInfo both depend on
        ' proj and miMarkupMode.
        proj = f.GetProjectRow(glProjectKey)
		miMarkupMode = proj.Item("GetMarkupFrom")
		mlItemRateSheet = u.OverrideNull(proj.Item("ItemRateSheetKey"), 0)

		' Cancel and a successful Delete send the user back through this link.
		msListingPage = u.BuildLink("misccost.aspx", "MiscCostKey=" & mlMiscCostKey & "&ProjectKey=" & glProjectKey)

		If Not IsPostBack Then
			' With no MiscCostKey in the query string the page opens in add mode. A TaskKey passed
			' along only prefills the task ID.
			mlMiscCostKey = u.OverrideBlank(QS("MiscCostKey"), 0)
			mlTaskKey = u.OverrideBlank(QS("TaskKey"), 0)
			If mlMiscCostKey = 0 Then
				ClearForm()
				If mlTaskKey > 0 Then
					GetTask()
				End If
				mbAddMode = True
			Else
				GetData()
				mbAddMode = False
			End If
		Else
			' ReadForm restores the key, add mode and lock flag from hidden fields before the
			' command runs, so Insert and Update know which row they act on.
			ReadForm()
			Select Case msCommandButton

				Case "Save"
					If mbAddMode Then
						Insert()
					Else
						Update()
					End If
					' After a save with no errors the page returns to a blank add form, even
					' though Insert or Update has just reloaded the saved row with GetData.
					If u.ErrorCount = 0 Then
						mbAddMode = True
						ClearForm()
					End If

				Case "New"
					ClearForm()
					mbAddMode = True

				Case "Cancel"
					Cancel()

				Case "Delete"
					Delete()

				Case "GO"

				Case "ChangeTask"
					SetFocus("TaskID")
					' An empty task ID does nothing here. An unknown ID opens the client-side task
					' lookup, and a known ID in markup mode 5 pulls the markup from the task row.
					If msTaskID.Length > 0 Then
						mlTaskKey = f.ValidTask(glProjectKey, msTaskID, miTaskLookupRestrict)
						If mlTaskKey = 0 Then
							AddScript("Task", "TaskLookup();")
						Else
							If miMarkupMode = 5 Then
								Dim rowTask As DataRow
								d.RemoveParameters()
								d.AddParameter("@TaskKey", mlTaskKey)
								rowTask = d.ExecuteDataRow("sptTaskGet")
								mdMarkup = u.OverrideNull(rowTask.Item("Markup"), 0, 4)
							End If
						End If
					End If
				Case "ChangeItem"
					SetFocus("ItemID")
					' Refills description, unit, cost, rate, markup and total from the item,
					' keeping the quantity already posted.
					GetItemInfo()
			End Select
		End If

		' Runs after the command is handled, so the list shows any insert or delete and highlights
		' the current row.
		GetList()

		With ctlFormTabs
			.AddCrumb("Miscellaneous Expenses")
		End With
		If Not mbLocked Then
			ctlFormButtons.AddStandardButtons(mbAddMode)
		Else
			ctlFormButtons.AddLockedButtons()
		End If
		AddSecondButton()
		' These hidden fields are the page's only state across postbacks; ReadForm reads AddMode,
		' MiscCostKey and Locked back.
		AddField("AddMode", mbAddMode)
		AddField("MiscCostKey", mlMiscCostKey)
		AddField("ProjectKey", glProjectKey)
		AddField("Locked", mbLocked)

    End Sub
	''' <summary>
	''' Resets every field for a new entry. Today's date becomes the expense date, quantities and
	''' amounts become zero, billable becomes 1 and the unit becomes "Each".
	''' </summary>
	Private Sub ClearForm()

		mlMiscCostKey = 0
		mdteExpenseDate = DateAndTime.Today().ToShortDateString
		msShortDescription = Nothing
		msLongDescription = Nothing
		msItemID = ""
		' Uses the project's class ID, falling back to the session default class.
		msClassID = u.OverrideBlank(proj.Item("ClassID"), s.Session("GL_DefaultClassID"))
		mdQuantity = 0
		mcUnitCost = 0
		msUnitDescription = "Each"
		mcTotalCost = 0
		mcUnitRate = 0
		mdMarkup = 0
		miBillable = 1
		mcBillableCost = 0
		mcAmountBilled = 0
		msTaskID = ""
		mdteDateEntered = ""

		SetFocus("ExpenseDate")

		mbLocked = False
		' Only modes 1 and 2 seed a default markup from the project row. Modes 3 to 5 leave it at
		' zero until an item or task is chosen.
		Select Case miMarkupMode

			Case 1
				mdMarkup = u.OverrideNull(proj.Item("ClientItemMarkup"), 0, 2)

			Case 2
				mdMarkup = u.OverrideNull(proj.Item("ItemMarkup"), 0, 2)

			Case 3

			Case 4

			Case 5

		End Select

	End Sub
	''' <summary>
	''' Only the ID values are read here; ItemKey, ClassKey and TaskKey are worked out again from
	''' them in ValidateForm.
	''' </summary>
	Private Sub ReadForm()

		GetButton("Save")

		mlMiscCostKey = u.OverrideBlank(Request.Form("MiscCostKey"), 0)
		mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False)
		msTaskID = u.OverrideBlank(Request.Form("TaskID"))
		mdteExpenseDate = u.ToSystemDate(Request.Form("ExpenseDate"))
		msShortDescription = u.OverrideBlank(Request.Form("ShortDescription"), "")
		msLongDescription = u.OverrideBlank(Request.Form("LongDescription"), "")
		msItemID = u.OverrideBlank(Request.Form("ItemID"))

		'Allow the user to set the Class ID or use the default
		msClassID = u.OverrideBlank(Request.Form("ClassID"))

		' Each numeric field gets its own error text, so a bad number shows up in the error count
		' that ValidateForm checks later.
		mdQuantity = u.OverrideBlank(Request.Form("Quantity"), 0, "The quantity is not a valid number", 2)
		mcUnitCost = u.OverrideBlank(Request.Form("UnitCost"), 0, "The unit cost is not a valid number", 4)
		msUnitDescription = u.OverrideBlank(Request.Form("UnitDescription"), "")
		mcTotalCost = u.OverrideBlank(Request.Form("TotalCost"), 0, "The net amount is not a valid number", 2)
		mcUnitRate = u.OverrideBlank(Request.Form("UnitRate"), 0, "The unit rate is not a valid number", 4)
		mdMarkup = u.OverrideBlank(Request.Form("Markup"), 0, "The markup is not a valid number", 2)
		miBillable = u.OverrideBlank(Request.Form("Billable"), 0, "")
		mcBillableCost = u.OverrideBlank(Request.Form("BillableCost"), 0, "The gross amount is not a valid number", 2)
		mbLocked = u.OverrideBlank(Request.Form("Locked"), False, "")
		mlDepartmentKey = u.OverrideBlank(Request.Form("DepartmentKey"), 0, "")

	End Sub
	''' <summary>
	''' Collects every problem before returning rather than stopping at the first one, and sets
	''' mlTaskKey, mlItemKey and mlClassKey as a side effect. The result is False whenever any error
	''' is recorded, including errors added earlier by ReadForm.
	''' </summary>
	Private Function ValidateForm() As Boolean

		If msTaskID.Length > 0 Then
			mlTaskKey = f.ValidTaskIDPercentComplete("tMiscCost", mlMiscCostKey, "", glProjectKey, msTaskID, s.UserKey)
			If mlTaskKey <= 0 Then
				' A result of zero or below is a rejection: -3 is a bad ID, -2 a completed task
				' without rights, -1 a completed previous task. Any other value gets the generic
				' message, and the key is then cleared to zero.
				Select Case mlTaskKey
					Case -3
						u.ErrorAdd("The Task ID is invalid")
					Case -2
						u.ErrorAdd("The task is 100% complete and you do not have the rights to charge completed tasks.")
					Case -1
						u.ErrorAdd("The previous task is 100% complete and you do not have the rights to modify completed tasks.")
					Case Else
						u.ErrorAdd("The Task ID is invalid")
				End Select
				mlTaskKey = 0
			End If
		Else                                'Changed from Task required to Task Dependent
			mlTaskKey = 0
			' A blank task is allowed unless the session setting requires tasks.
			If s.RequireTasks Then u.ErrorAdd("A Task ID is required")
		End If

		u.Required(msShortDescription, "A description is required")
		u.ValidLength(msLongDescription, 1000, "The comments exceeds the maximum length of 1000 characters")
		If Len(mdteExpenseDate) > 0 Then
			u.ValidateDate(mdteExpenseDate, "The Expense Date is Invalid")
		Else
			u.ErrorAdd("An Expense Date is required")
		End If

		' These used to be validated at the table level and are now validated in the front-end by need in the list
		If mdMarkup > 999999.999 Then
			u.ErrorAdd("The Markup must be between 999,999.99 and -999,999.99")
		End If

		' Only the upper bound is checked for the amounts.
		If mcTotalCost > 999999999999.99 Then
			u.ErrorAdd("The total cost must be between 999,999,999,999.99 and -999,999,999,999.99")
		End If

		If mcBillableCost > 999999999999.99 Then
			u.ErrorAdd("The billable amount must be between 999,999,999,999.99 and -999,999,999,999.99")
		End If

		' Item and class follow the same pattern: a non-empty ID must resolve to a nonzero key,
		' and a blank ID is an error only when the matching setting requires it.
		If msItemID.Length > 0 Then
			mlItemKey = f.ValidItemID(s.CompanyKey, msItemID)
			If mlItemKey = 0 Then u.ErrorAdd("The Item ID is invalid")
		Else
			If s.RequireItems Then u.ErrorAdd("An Item ID is required")
		End If

		If msClassID.Length > 0 Then
			mlClassKey = f.ValidClassID(s.CompanyKey, msClassID)
			If mlClassKey = 0 Then u.ErrorAdd("The selected class ID is invalid")
		Else
			If s.RequireClasses Then u.ErrorAdd("A Class is required")
		End If


		' The decision rests on the shared error count, not on the checks above alone.
		If u.ErrorCount > 0 Then

			Return False
		Else
			Return True
		End If

	End Function
	Private Sub Cancel()
		' Go back to calling page
		Response.Redirect(msListingPage)
	End Sub
	''' <summary>
	''' Loads one expense row into the fields, with nulls defaulting to zero, empty or -1. A missing
	''' row clears the form and shows the errors from the data call.
	''' </summary>
	Private Sub GetData()

		d.RemoveParameters()
		d.AddParameter("@MiscCostKey", SqlDbType.Int, 16, mlMiscCostKey)
		row = d.ExecuteDataRow("sptMiscCostGet")
		If d.Populated Then
			mlMiscCostKey = u.OverrideNull(row.Item("MiscCostKey"), 0)
			msTaskID = u.OverrideNull(row.Item("TaskID"))
			mdteExpenseDate = u.OverrideNull(row.Item("ExpenseDate"))
			msShortDescription = u.OverrideNull(row.Item("ShortDescription"), "")
			msLongDescription = u.OverrideNull(row.Item("LongDescription"), "")
			msItemID = u.OverrideNull(row.Item("ItemID"))
			msClassID = u.OverrideNull(row.Item("ClassID"))
			mdQuantity = u.OverrideNull(row.Item("Quantity"), 0, 2)
			mcUnitCost = u.OverrideNull(row.Item("UnitCost"), 0, 4)
			msUnitDescription = u.OverrideNull(row.Item("UnitDescription"), "")
			mcTotalCost = u.OverrideNull(row.Item("TotalCost"), 0, 2)
			mcUnitRate = u.OverrideNull(row.Item("UnitRate"), 0, 4)
			mdMarkup = u.OverrideNull(row.Item("Markup"), 0, 2)
			miBillable = u.OverrideNull(row.Item("Billable"), 0)
			mcBillableCost = u.OverrideNull(row.Item("BillableCost"), 0, 2)
			mcAmountBilled = u.OverrideNull(row.Item("AmountBilled"), 0, 2)
			mlDepartmentKey = u.OverrideNull(row.Item("DepartmentKey"), 0)
			mlInvoiceLineKey = u.OverrideNull(row.Item("InvoiceLineKey"), -1)
			miWriteOff = u.OverrideNull(row.Item("WriteOff"), 0)
			mlWIPPostingInKey = u.OverrideNull(row.Item("WIPPostingInKey"), 0)
			mlWIPPostingOutKey = u.OverrideNull(row.Item("WIPPostingOutKey"), 0)
			miBillingDetail = u.OverrideNull(row.Item("BillingDetail"), 0)

			' The row stays editable only when nothing downstream references it. For example,
			' InvoiceLineKey 0 with everything else zero still locks it, because only a negative
			' invoice line key counts as not invoiced.
			If mlInvoiceLineKey < 0 And miWriteOff = 0 And mlWIPPostingInKey = 0 And mlWIPPostingOutKey = 0 And miBillingDetail = 0 Then
				mbLocked = False
			Else
				mbLocked = True
			End If
		Else
			ClearForm()
			msErrors = d.ErrorsHTML
		End If

	End Sub
	''' <summary>
	''' Skips the database call when validation fails. On success it leaves add mode, reloads the
	''' row and raises the purchasingMiscCost client event.
	''' </summary>
	Private Sub Update()

		If ValidateForm() Then

			d.RemoveParameters()
			d.AddParameter("@MiscCostKey", SqlDbType.Int, 16, u.DBValue(mlMiscCostKey))
			d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(glProjectKey))
			d.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(mlTaskKey, 0))
			d.AddParameter("@ExpenseDate", SqlDbType.SmallDateTime, 16, u.DBValue(mdteExpenseDate))
			d.AddParameter("@ShortDescription", SqlDbType.VarChar, 200, u.DBValue(msShortDescription))
			d.AddParameter("@LongDescription", SqlDbType.VarChar, 1000, u.DBValue(msLongDescription))
			d.AddParameter("@ItemKey", SqlDbType.Int, 16, u.DBValue(mlItemKey, 0))
			d.AddParameter("@DepartmentKey", SqlDbType.Int, 16, u.DBValue(mlDepartmentKey, 0))
			d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(mlClassKey, 0))
			d.AddParameterDec("@Quantity", u.DBValue(mdQuantity))
			d.AddParameter("@UnitCost", SqlDbType.Money, 16, u.DBValue(mcUnitCost))
			d.AddParameter("@UnitDescription", SqlDbType.VarChar, 30, u.DBValue(msUnitDescription))
			d.AddParameter("@TotalCost", SqlDbType.Money, 16, u.DBValue(mcTotalCost))
			d.AddParameter("@UnitRate", SqlDbType.Money, 16, u.DBValue(mcUnitRate))
			d.AddParameterDec("@Markup", u.DBValue(mdMarkup))
			d.AddParameter("@Billable", SqlDbType.TinyInt, 16, miBillable)
			d.AddParameter("@BillableCost", SqlDbType.Money, 16, u.DBValue(mcBillableCost))
			d.AddParameter("@EnteredByKey", SqlDbType.Int, 16, s.UserKey)
			d.ExecNonQuery("sptMiscCostUpdate")
			' A return of -1 means the project is closed; other negative values add no message.
			If d.ReturnValue < 0 Then
				If d.ReturnValue = -1 Then
					u.ErrorAdd("This project is closed and can not have transactions edited")
				End If
			Else
				mbAddMode = False
				ctlFormButtons.Updated()
				GetData()
				AddRaiseEventScript("purchasingMiscCost")
			End If


		End If

	End Sub
	''' <summary>
	''' Like Update, but without a key parameter, with an identity output parameter instead. It
	''' stays in add mode when the procedure rejects the row.
	''' </summary>
	Private Sub Insert()

		If ValidateForm() Then
			d.RemoveParameters()
			d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(glProjectKey))
			d.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(mlTaskKey, 0))
			d.AddParameter("@ExpenseDate", SqlDbType.SmallDateTime, 16, u.DBValue(mdteExpenseDate))
			d.AddParameter("@ShortDescription", SqlDbType.VarChar, 200, u.DBValue(msShortDescription))
			d.AddParameter("@LongDescription", SqlDbType.VarChar, 1000, u.DBValue(msLongDescription))
			d.AddParameter("@ItemKey", SqlDbType.Int, 16, u.DBValue(mlItemKey, 0))
			d.AddParameter("@DepartmentKey", SqlDbType.Int, 16, u.DBValue(mlDepartmentKey, 0))
			d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(mlClassKey, 0))
			d.AddParameterDec("@Quantity", u.DBValue(mdQuantity))
			d.AddParameter("@UnitCost", SqlDbType.Money, 16, u.DBValue(mcUnitCost))
			d.AddParameter("@UnitDescription", SqlDbType.VarChar, 30, u.DBValue(msUnitDescription))
			d.AddParameter("@TotalCost", SqlDbType.Money, 16, u.DBValue(mcTotalCost))
			d.AddParameter("@UnitRate", SqlDbType.Money, 16, u.DBValue(mcUnitRate))
			d.AddParameterDec("@Markup", u.DBValue(mdMarkup))
			d.AddParameter("@Billable", SqlDbType.TinyInt, 16, u.DBValue(miBillable))
			d.AddParameter("@BillableCost", SqlDbType.Money, 16, u.DBValue(mcBillableCost))
			d.AddParameter("@EnteredByKey", SqlDbType.Int, 16, s.UserKey)
			d.AddIdentity("@oIdentity")
			d.ExecNonQuery("sptMiscCostInsert")
			If d.ReturnValue < 0 Then
				If d.ReturnValue = -1 Then
					u.ErrorAdd("This project is closed and can not have transactions edited")
				ElseIf d.ReturnValue = -2 Then
					' -2 rejects new costs because of the project status, a case that Update does
					' not check for.
					u.ErrorAdd("The project is in a status that does not allow new cost transactions")
				End If
				mbAddMode = True
			Else
				' The new key is stored before GetData so the reload and the list selection point
				' at the inserted row.
				mlMiscCostKey = d.GetIdentity("@oIdentity")
				mbAddMode = False
				ctlFormButtons.Added()
				GetData()
				AddRaiseEventScript("purchasingMiscCost")
			End If

		End If

	End Sub
	''' <summary>
	''' Refuses deletion when the task check returns -1. Any error already recorded, including one
	''' from ReadForm, also stops the delete.
	''' </summary>
	Private Sub Delete()

		Dim lResult As Integer                          'Prevent the deletion of
		lResult = f.ValidTaskPercentCompleteDelete("tMiscCost", mlMiscCostKey, "", s.UserKey)   'costs with 100% completed Tasks.
		If lResult = -1 Then u.ErrorAdd("The task is 100% complete and you do not have the rights to charge completed tasks.")
		If u.ErrorCount <> 0 Then Exit Sub

		d.RemoveParameters()
		d.AddParameter("@MiscCostKey", SqlDbType.Int, 16, mlMiscCostKey)
		d.ExecNonQuery("sptMiscCostDelete")
		' Return values are checked only when the data call itself reported no errors. A negative
		' return keeps the user on the page; otherwise the page goes back to the listing.
		If d.ErrorCount = 0 Then
			If d.ReturnValue < 0 Then
				If d.ReturnValue = -1 Then u.ErrorAdd("This value could not be deleted")
				mbAddMode = False
			Else
				AddRaiseEventScript("purchasingMiscCost")
				Response.Redirect(msListingPage)
			End If
		End If

	End Sub
	''' <summary>
	''' The grid selects the row matching mlMiscCostKey, and the items table is hidden when the
	''' project has no expenses.
	''' </summary>
	Private Sub GetList()
		' Get the list of existing miscellaneous expenses
		d.RemoveParameters()
		d.AddParameter("@ProjectKey", glProjectKey)
		PageList.Theme = mlTheme                            'To fix the lack of style on this datagrid.
		PageList.DataSource = d.ExecuteDataView("sptMiscCostGetList")
		PageList.SelectedField = "MiscCostKey"
		PageList.SelectedValue = mlMiscCostKey
		PageList.DataBind()
		tblItems.Visible = d.Populated

	End Sub
	''' <summary>
	''' Does nothing for a blank item ID. An unknown ID zeroes the cost amounts and records an
	''' error.
	''' </summary>
	Private Sub GetItemInfo()

		If msItemID.Length > 0 Then
			Dim row As DataRow
			row = f.GetItem(s.CompanyKey, msItemID)
			If IsNothing(row) Then
				u.ErrorAdd("The Item ID specified is invalid")
				mcUnitCost = 0
				mcTotalCost = 0
				mcBillableCost = 0
			Else
				mlItemKey = row.Item("ItemKey")
				mlDepartmentKey = u.OverrideNull(row.Item("DepartmentKey"), 0)
				msShortDescription = u.OverrideNull(row.Item("ItemName"))
				If (u.OverrideNull(row.Item("StandardDescription"))).Length > 0 Then
					msLongDescription = u.OverrideNull(row.Item("StandardDescription"))
				Else
					msLongDescription = ""
				End If
				msUnitDescription = u.OverrideNull(row.Item("UnitDescription"), "Each")
				' The item's unit cost replaces the posted cost only when it is nonzero, so a cost
				' typed by the user survives for items with no stored cost.
				If u.OverrideNull(row.Item("UnitCost"), 0, 2) <> 0 Then                                             'Updated for Item Price defect 148787484
					mcUnitCost = u.OverrideNull(row.Item("UnitCost"), 0, 4)
				End If
				'Added Item-Level Rates
				Dim iUseItemRate As Short
				iUseItemRate = u.OverrideNull(row.Item("UseUnitRate"), 0)

				Dim rowRateSheet As DataRow
				' Items flagged UseUnitRate take a fixed rate and derive the markup from it. Other
				' items take a markup and derive the rate from it.
				If iUseItemRate = 1 Then
					If miMarkupMode = 4 Then
						d.RemoveParameters()
						d.AddParameter("@ItemRateSheetKey", SqlDbType.Int, mlItemRateSheet)
						d.AddParameter("@ItemKey", SqlDbType.Int, mlItemKey)
						rowRateSheet = d.ExecuteDataRow("sptItemRateSheetDetailGetRate")
						If IsNothing(rowRateSheet) Then mcUnitRate = 0 Else mcUnitRate = u.OverrideNull(rowRateSheet.Item("UnitRate"), 0, 4)
						If mcUnitRate <> 0 And mcUnitCost <> 0 Then
							' Markup is the percentage the rate exceeds the cost: rate 12.5 and
							' cost 10 give (12.5 - 10) / 10 * 100 = 25. It is left unchanged when
							' either value is zero, which also avoids dividing by zero.
							mdMarkup = ((mcUnitRate - mcUnitCost) / mcUnitCost) * 100
						End If
					Else
						mcUnitRate = u.OverrideNull(row.Item("UnitRate"), 0, 2)
						If mcUnitRate <> 0 And mcUnitCost <> 0 Then
							mdMarkup = ((mcUnitRate - mcUnitCost) / mcUnitCost) * 100
						End If
					End If
				Else
					' Mode 3 takes the markup from the item and mode 4 from the rate sheet (zero
					' when no sheet row exists). Cost 10 with markup 25 gives a rate of 10 * 1.25
					' = 12.5; modes 1, 2 and 5 keep the current markup and rate.
					If miMarkupMode = 3 Then
						mdMarkup = u.OverrideNull(row.Item("Markup"), 0, 4)
						mcUnitRate = mcUnitCost * (1 + (mdMarkup / 100))
					End If
					If miMarkupMode = 4 Then
						d.RemoveParameters()
						d.AddParameter("@ItemRateSheetKey", SqlDbType.Int, mlItemRateSheet)
						d.AddParameter("@ItemKey", SqlDbType.Int, mlItemKey)
						rowRateSheet = d.ExecuteDataRow("sptItemRateSheetDetailGetRate")
						If IsNothing(rowRateSheet) Then mdMarkup = 0 Else mdMarkup = u.OverrideNull(rowRateSheet.Item("Markup"), 0, 4)
						mcUnitRate = mcUnitCost * (1 + (mdMarkup / 100))
					End If
				End If

				' A zero quantity is treated as one unit, so cost 10 with quantity 0 gives 10 and
				' with quantity 3 gives 30.
				If mdQuantity = 0 Then
					mcTotalCost = mcUnitCost
				Else
					mcTotalCost = mcUnitCost * mdQuantity
				End If
			End If
		End If

	End Sub
	''' <summary>
	''' Reads the item ID directly from the posted form and updates cost, rate, totals and markup
	''' from the item row.
	''' </summary>
	Private Sub GetItemRate()

		msItemID = u.OverrideBlank(Request.Form("ItemID"))
		If msItemID.Length > 0 Then
			row = f.GetItem(s.CompanyKey, msItemID)
			If IsNothing(row) Then
				u.ErrorAdd("The Item ID specified is invalid")
				mcUnitCost = 0
				mcBillableCost = 0
				mcTotalCost = 0
			Else
				' Cost and rate are replaced only by nonzero item values, keeping what was already
				' there otherwise.
				If u.OverrideNull(row.Item("UnitCost"), 0, 2) <> 0 Then                                             'Updated for Item Price defect 148787484
					mcUnitCost = u.OverrideNull(row.Item("UnitCost"), 0, 2)
				End If
				If u.OverrideNull(row.Item("UnitRate"), 0, 2) <> 0 Then                                             'Updated for Item Price defect 148787484
					mcUnitRate = u.OverrideNull(row.Item("UnitRate"), 0, 2)
				End If
				mcTotalCost = mcUnitCost * mdQuantity
				' Uses the markup held before it is recomputed just below: cost 10, quantity 3 and
				' markup 25 give 10 * 3 * 0.25 = 7.5.
				mcBillableCost = mcUnitCost * mdQuantity * (mdMarkup / 100)
				If mcUnitRate <> 0 And mcUnitCost <> 0 Then
					mdMarkup = ((mcUnitRate - mcUnitCost) / mcUnitCost) * 100
				End If
			End If
		End If

	End Sub
	''' <summary>
	''' Fills only the task ID; the key was already taken from the query string.
	''' </summary>
	Private Sub GetTask()
		d.RemoveParameters()
		d.AddParameter("@TaskKey", mlTaskKey)
		row = d.ExecuteDataRow("sptTaskGetInfo")
		If d.Populated Then
			msTaskID = u.OverrideBlank(row("TaskID"))
		End If
	End Sub
	Protected Function ItemDD() As String
		d.RemoveParameters()
		d.AddParameter("@CompanyKey", s.CompanyKey)
		d.AddParameter("@ItemType", 0)
		d.AddParameter("@ItemKey", mlItemKey)
		' The list is filtered by company, item type 0 and the current item key, which is also the
		' value marked as selected.
		Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptItemGetActiveList"), "ItemName", "ItemKey", ""), mlItemKey)
	End Function
	Protected Function DepartmentDD() As String
		' The current department key is passed so it can be preselected in the list.
		Return f.GetDepartmentDD(s.CompanyKey, 1, "", mlDepartmentKey)
	End Function
End Class
End Namespace
