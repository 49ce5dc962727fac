' Lists a project's expense transactions in a grid, optionally narrowed to one task or item, in
' one of two modes. Parameters come from the posted form on postback, otherwise from the QS string
' or the plain query string, and are written back as hidden fields so every postback sees the same
' state. The legacy mode loads one procedure and filters rows in the grid. The budget mode, used
' only for Item or Task sources with FromNewBudget=1, merges inside-cost and outside-cost rows
' from two calls to one procedure. The Format functions render grid cells and build drill-down
' links that carry the mode flags forward.
Imports System.Math
Namespace Reports
	Public Class dd_expense
		Inherits GALTEVIO.Framework.Page

		Protected PageList As GALTEVIO.Framework.Controls.DataGrid

		''' <summary>
		''' Page_Load checks Project, Task, Item, AllItems and Service; the item link also sends
		''' ExpenseReceipt, which matches none of these.
		''' </summary>
		Protected msSource As String
		Protected mlProjectKey As Long
		Protected mlTaskKey As Long
		Protected mlItemKey As Long
		Protected mlServiceKey As Long
		''' <summary>
		''' Raw flag from the request; only the value 1 counts, and only together with an Item or
		''' Task source (see mbFromNewBudget).
		''' </summary>
		Protected miFromNewBudget As Short
		''' <summary>
		''' Starts False on each request and is only ever set to True in Page_Load; it picks the
		''' data path, the grid layout and the footer and link formats.
		''' </summary>
		Protected mbFromNewBudget As Boolean
		''' <summary>
		''' When 1, the budget procedure is asked for the unbilled data fields, and merged rows take
		''' BillableCost instead of AmountBilled.
		''' </summary>
		Protected miUnbilled As Short

		''' <summary>
		''' Secondary sort column; TransactionType is always put in front of it when the grid is
		''' sorted.
		''' </summary>
		Dim msSort As String = ""

		Private designerPlaceholderDeclaration As System.Object

		<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		End Sub

		Private Sub Page_Init(sender As System.Object, e As System.EventArgs) Handles MyBase.Init
			InitializeComponent()
		End Sub

		Private Sub Page_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
			Dim oView As DataView
			Dim oCostView As DataView
			Dim newRow As DataRowView
			Dim oCostRow As DataRowView

			ClientVendorAllowed = True
			InitPage("", "")

			' Client or vendor logins never see the TotalCost column.
			If s.ClientVendorLogin Then PageList.RemoveItem("TotalCost")

			' On postback the hidden fields written at the end of this method are the source of
			' truth, so links and sorting keep the same drill-down.
			If IsPostBack Then
				msSource = CStr(u.OverrideBlank(Request.Form("Source"), ""))
				mlProjectKey = u.OverrideBlank(Request.Form("ProjectKey"), 0L, "")
				mlTaskKey = u.OverrideBlank(Request.Form("TaskKey"), 0L, "")
				mlItemKey = u.OverrideBlank(Request.Form("ItemKey"), 0L, "")
				mlServiceKey = u.OverrideBlank(Request.Form("ServiceKey"), 0L, "")
				miFromNewBudget = CShort(u.OverrideBlank(Request.Form("FromNewBudget"), 0L, ""))
				miUnbilled = CShort(u.OverrideBlank(Request.Form("Unbilled"), 0L, ""))
			Else
				If Len(Request.QueryString("QS")) > 0 Then
					msSource = CStr(u.OverrideBlank(QS("Source", False), ""))
					mlProjectKey = u.OverrideBlank(QS("ProjectKey", False), 0L, "")
					mlTaskKey = u.OverrideBlank(QS("TaskKey", False), 0L, "")
					mlItemKey = u.OverrideBlank(QS("ItemKey", False), 0L, "")
					mlServiceKey = u.OverrideBlank(QS("ServiceKey", False), 0L, "")
					miFromNewBudget = CShort(u.OverrideBlank(QS("FromNewBudget", False), 0L, ""))
					miUnbilled = CShort(u.OverrideBlank(QS("Unbilled", False), 0L, ""))
				Else
					msSource = CStr(u.OverrideBlank(Request.QueryString("Source"), ""))
					mlProjectKey = u.OverrideBlank(Request.QueryString("ProjectKey"), 0L, "")
					mlTaskKey = u.OverrideBlank(Request.QueryString("TaskKey"), 0L, "")
					mlItemKey = u.OverrideBlank(Request.QueryString("ItemKey"), 0L, "")
					mlServiceKey = u.OverrideBlank(Request.QueryString("ServiceKey"), 0L, "")
					miFromNewBudget = CShort(u.OverrideBlank(Request.QueryString("FromNewBudget"), 0L, ""))
					miUnbilled = CShort(u.OverrideBlank(Request.QueryString("Unbilled"), 0L, ""))
				End If
			End If

			' For example, FromNewBudget=1 with Source=Project stays in legacy mode because only
			' Item and Task sources qualify.
			If miFromNewBudget = 1 And (msSource = "Item" Or msSource = "Task") Then mbFromNewBudget = True

			row = f.GetProjectRow(mlProjectKey)

			' An unknown project writes the close script and stops the response before any query
			' runs.
			If IsNothing(row) Then
				rw(f.CloseScript())
				Response.End()
			End If

			' Breadcrumbs and the zero-key check apply only to legacy mode; the root crumb links
			' back to the project-level view.
			If Not mbFromNewBudget Then

				ctlFormTabs.AddCrumb(CStr(row("ProjectNumber")), "dd_expense.aspx?ProjectKey=" & mlProjectKey & "&Source=Project")

				Select Case msSource
					Case "Project"
					Case "Task"
						If mlTaskKey > 0 Then
							ctlFormTabs.AddCrumb(f.GetTaskName(mlTaskKey), "")
						Else
							ctlFormTabs.AddCrumb("[No Task]", "")
						End If
					Case "Item"
						ctlFormTabs.AddCrumb(f.GetItemName(mlItemKey, "[No Item]"), "")
					Case "Service"
				End Select

				ctlFormTabs.AddCrumb("Expenses", "")
				ctlFormTabs.TabSectionWidth = 700

				If mlProjectKey = 0 Then
					rw(f.CloseScript())
					Response.End()
				End If

			End If

			' A first visit sorts by the date column of the active mode, since budget rows carry
			' ExpenseDate rather than TransactionDate.
			If IsPostBack Then
				msSort = CStr(u.OverrideBlank(Request.Form("_sort")))
			Else
				If mbFromNewBudget Then
					msSort = "ExpenseDate"
				Else
					msSort = "TransactionDate"
				End If
			End If

			' Clears any parameters left on the shared data object before this request's list is
			' built.
			d.RemoveParameters(False)

			If mbFromNewBudget Then

				' Budget rows have TaskName and ExpenseDate instead of TaskID and TransactionDate,
				' so the existing columns are rebound and their sort links pass the new names.
				PageList.GetDataItem("TaskID").DataField = "TaskName"
				PageList.GetDataItem("TaskID").HeaderURL = "javascript:SetSort('TaskName');"
				PageList.GetDataItem("TransactionDate").DataField = "ExpenseDate"
				PageList.GetDataItem("TransactionDate").HeaderURL = "javascript:SetSort('ExpenseDate');"
				PageList.RemoveItem("UserName")

				d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
				d.AddParameter("@ProjectKey", mlProjectKey, 0, 0)

				' Item drill-down passes a task key of 0 plus the item entity and key. Task
				' drill-down sends a missing task key as -1 and leaves the entity null.
				If msSource = "Item" Then
					d.AddParameter("@GroupBy", 3, 0, 0)
					d.AddParameter("@TaskKey", 0, 0, 0)
					d.AddParameter("@Entity", LIST_tItem, 0, 0)
					d.AddParameter("@EntityKey", mlItemKey, 0, 0)
				Else
					d.AddParameter("@GroupBy", 2, 0, 0)
					If mlTaskKey = 0 Then
						d.AddParameter("@TaskKey", -1, 0, 0)
					Else
						d.AddParameter("@TaskKey", mlTaskKey, 0, 0)
					End If
					d.AddParameter("@Entity", DBNull.Value, 0, 0)
					d.AddParameter("@EntityKey", DBNull.Value, 0, 0)
				End If

				d.AddParameter("@ParmStartDate", DBNull.Value, 0, 0)
				d.AddParameter("@ParmEndDate", DBNull.Value, 0, 0)

				' This first call fetches inside costs; the second call below repeats the same
				' parameters but asks for outside costs.
				If miUnbilled = 1 Then
					d.AddParameter("@DataField", "InsideCostsGrossUnbilled", 0, 0)
				Else
					d.AddParameter("@DataField", "InsideCostsGross", 0, 0)
				End If

				oView = d.ExecuteDataView("spRptProjectBudgetAnalysisDetail")

				' Without this reset the second call would also carry the first call's parameters.
				d.RemoveParameters(False)

				d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
				d.AddParameter("@ProjectKey", mlProjectKey, 0, 0)

				If msSource = "Item" Then
					d.AddParameter("@GroupBy", 3, 0, 0)
					d.AddParameter("@TaskKey", 0, 0, 0)
					d.AddParameter("@Entity", LIST_tItem, 0, 0)
					d.AddParameter("@EntityKey", mlItemKey, 0, 0)
				Else
					d.AddParameter("@GroupBy", 2, 0, 0)
					If mlTaskKey = 0 Then
						d.AddParameter("@TaskKey", -1, 0, 0)
					Else
						d.AddParameter("@TaskKey", mlTaskKey, 0, 0)
					End If
					d.AddParameter("@Entity", DBNull.Value, 0, 0)
					d.AddParameter("@EntityKey", DBNull.Value, 0, 0)
				End If

				d.AddParameter("@ParmStartDate", DBNull.Value, 0, 0)
				d.AddParameter("@ParmEndDate", DBNull.Value, 0, 0)

				If miUnbilled = 1 Then
					d.AddParameter("@DataField", "OutsideCostsGrossUnbilled", 0, 0)
				Else
					d.AddParameter("@DataField", "OutsideCostsGross", 0, 0)
				End If

				oCostView = d.ExecuteDataView("spRptProjectBudgetAnalysisDetail")

				' Outside-cost rows are appended to the inside-cost view only when the second call
				' reports data, so the grid shows one combined list.
				If d.Populated Then

					For Each oCostRow In oCostView

						newRow = oView.AddNew()
						newRow("TransactionType") = u.OverrideNull(oCostRow("TransactionType"))

						' A null or non-date value leaves ExpenseDate unset instead of failing the
						' conversion.
						If IsDate(u.OverrideNull(oCostRow("TransactionDate"))) Then newRow("ExpenseDate") = CDate(u.OverrideNull(oCostRow("TransactionDate")))

						newRow("TaskName") = u.OverrideNull(oCostRow("TaskName"), "")
						newRow("ItemName") = u.OverrideNull(oCostRow("ItemName"), "")
						newRow("Quantity") = u.OverrideNull(oCostRow("Quantity"), 0.0#, 2)

						' Both branches fill the BillableCost column: with the unbilled amount in
						' unbilled mode, otherwise with the amount already billed.
						If miUnbilled = 1 Then
							newRow("BillableCost") = u.OverrideNull(oCostRow("BillableCost"), 0.0#, 2)
						Else
							newRow("BillableCost") = u.OverrideNull(oCostRow("AmountBilled"), 0.0#, 2)
						End If

						newRow("Description") = u.OverrideNull(oCostRow("Description"), "")

						' The source column Number feeds InvoiceNumber.
						newRow("InvoiceNumber") = u.OverrideNull(oCostRow("Number"), "")
						newRow("VendorID") = u.OverrideNull(oCostRow("VendorID"), "")
						newRow("VendorInvoiceNumber") = u.OverrideNull(oCostRow("VendorInvoiceNumber"), "")
						newRow("PurchaseOrderNumber") = u.OverrideNull(oCostRow("PurchaseOrderNumber"), "")
						newRow("TotalCost") = u.OverrideNull(oCostRow("TotalCost"), 0.0#, 2)

					Next

				End If

				PageList.DataSource = oView

			Else

				' Legacy mode loads every expense of the project once and narrows it in the grid.
				' For example, Source=Task with key 12 gives the filter "TaskKey = 12". AllItems
				' filters exactly like Item.
				d.AddParameter("@ProjectKey", mlProjectKey, 0, 0)
				PageList.DataSource = d.ExecuteDataView("spRptDDExpense")

				Select Case msSource

					Case "Project"
					Case "Task"
						PageList.RowFilter = "TaskKey = " & mlTaskKey
					Case "Item"
						PageList.RowFilter = "ItemKey = " & mlItemKey
					Case "AllItems"
						PageList.RowFilter = "ItemKey = " & mlItemKey
					Case "Service"
				End Select

			End If

			' For example, a first budget-mode visit sorts by "TransactionType, ExpenseDate", so
			' rows stay grouped by type.
			PageList.Sort = "TransactionType, " & msSort
			PageList.s = s
			PageList.Theme = mlTheme
			PageList.DataBind()

			mlRecordCount = PageList.RecordCount

			' These names match the Request.Form reads above, which restores the state on the next
			' postback.
			AddField("_sort", msSort)
			AddField("Source", msSource)
			AddField("ProjectKey", mlProjectKey)
			AddField("TaskKey", mlTaskKey)
			AddField("ItemKey", mlItemKey)
			AddField("ServiceKey", mlServiceKey)
			AddField("FromNewBudget", miFromNewBudget)
			AddField("Unbilled", miUnbilled)

		End Sub

		''' <summary>
		''' Builds the text under a row. Vouchers get "Invoice N from V", then " - PO P" and " -
		''' description" when those are not empty. Legacy rows use the spelling Voucher and
		''' InvoiceNumber; budget rows use VOUCHER and VendorInvoiceNumber. Other types show only
		''' the description, and Nothing when it is empty.
		''' </summary>
		Protected Function FormatFooter(ByVal row As DataRowView) As String

			If Not mbFromNewBudget Then
				If u.OverrideNull(row("TransactionType"), "") = "Voucher" Then
					FormatFooter = "Invoice " & u.OverrideNull(row("InvoiceNumber"), "")
					FormatFooter = FormatFooter & " from " & u.OverrideNull(row("VendorID"), "")
					If u.OverrideNull(row("PurchaseOrderNumber"), "").Length > 0 Then
						FormatFooter = FormatFooter & " - PO " & u.OverrideNull(row("PurchaseOrderNumber"), "")
					End If
					If u.OverrideNull(row("Description"), "").Length > 0 Then
						FormatFooter = FormatFooter & " - " & u.OverrideNull(row("Description"), "")
					End If
				Else
					If u.OverrideNull(row("Description"), "").Length > 0 Then
						FormatFooter = u.OverrideNull(row("Description"), "")
					End If
				End If
			Else
				If u.OverrideNull(row("TransactionType"), "") = "VOUCHER" Then
					FormatFooter = "Invoice " & u.OverrideNull(row("VendorInvoiceNumber"), "")
					FormatFooter = FormatFooter & " from " & u.OverrideNull(row("VendorID"), "")
					If u.OverrideNull(row("PurchaseOrderNumber"), "").Length > 0 Then
						FormatFooter = FormatFooter & " - PO " & u.OverrideNull(row("PurchaseOrderNumber"), "")
					End If
					If u.OverrideNull(row("Description"), "").Length > 0 Then
						FormatFooter = FormatFooter & " - " & u.OverrideNull(row("Description"), "")
					End If
				Else
					If u.OverrideNull(row("Description"), "").Length > 0 Then
						FormatFooter = u.OverrideNull(row("Description"), "")
					End If
				End If
			End If

		End Function

		''' <summary>
		''' Maps both spellings of each type, Voucher and VOUCHER for example, to one group heading,
		''' so both modes show the same labels. Any other type returns Nothing.
		''' </summary>
		Protected Function FormatTransactionType(ByVal row As DataRowView) As String

			Dim sType As String = u.OverrideNull(row("TransactionType"), "")
			Select Case sType
				Case "Voucher"
					FormatTransactionType = "Vouchers"
				Case "VOUCHER"
					FormatTransactionType = "Vouchers"
				Case "MiscCost"
					FormatTransactionType = "Miscellaneous Costs"
				Case "MISC COST"
					FormatTransactionType = "Miscellaneous Costs"
				Case "ExpenseReceipt"
					FormatTransactionType = "Expense Receipts"
				Case "EXP RECEIPT"
					FormatTransactionType = "Expense Receipts"
			End Select

		End Function

		''' <summary>
		''' Item links keep Unbilled and FromNewBudget and drill in with Source=Item. Expense
		''' receipts use Source=ExpenseReceipt, which Page_Load never treats as budget mode, so they
		''' open the legacy view.
		''' </summary>
		Protected Function FormatItemNameLink(ByVal row As DataRowView) As String

			Dim sType As String = u.OverrideNull(row("TransactionType"), "")
			If sType = "ExpenseReceipt" Or sType = "EXP RECEIPT" Then
				FormatItemNameLink = "<a class='ul' href='dd_expense.aspx?Unbilled=" & miUnbilled & "&FromNewBudget=" & miFromNewBudget & "&Source=ExpenseReceipt&ProjectKey=" & u.OverrideNull(row("ProjectKey"), 0L) & "&ItemKey=" & u.OverrideNull(row("ItemKey"), 0L) & "'>" & u.OverrideNull(row("ItemName"), "") & "</a>"
			Else
				FormatItemNameLink = "<a class='ul' href='dd_expense.aspx?Unbilled=" & miUnbilled & "&FromNewBudget=" & miFromNewBudget & "&Source=Item&ProjectKey=" & u.OverrideNull(row("ProjectKey"), 0L) & "&ItemKey=" & u.OverrideNull(row("ItemKey"), 0L) & "'>" & u.OverrideNull(row("ItemName"), "") & "</a>"
			End If

		End Function

		''' <summary>
		''' In budget mode the TaskID column is bound to TaskName, so the link text follows it. Both
		''' branches send Source=Task, which keeps budget mode on the target page.
		''' </summary>
		Protected Function FormatTaskIDLink(ByVal row As DataRowView) As String

			If mbFromNewBudget Then
				FormatTaskIDLink = "<a class='ul' href='dd_expense.aspx?Unbilled=" & miUnbilled & "&FromNewBudget=" & miFromNewBudget & "&Source=Task&ProjectKey=" & u.OverrideNull(row("ProjectKey"), 0L) & "&TaskKey=" & u.OverrideNull(row("TaskKey"), 0L) & "'>" & u.OverrideNull(row("TaskName"), "") & "</a>"
			Else
				FormatTaskIDLink = "<a class='ul' href='dd_expense.aspx?Unbilled=" & miUnbilled & "&FromNewBudget=" & miFromNewBudget & "&Source=Task&ProjectKey=" & u.OverrideNull(row("ProjectKey"), 0L) & "&TaskKey=" & u.OverrideNull(row("TaskKey"), 0L) & "'>" & u.OverrideNull(row("TaskID"), "") & "</a>"
			End If

		End Function

	End Class
End Namespace
