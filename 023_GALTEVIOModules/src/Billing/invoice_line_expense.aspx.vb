' Lets a user edit the expense-type costs tied to one invoice line. Page_Load reads the invoice
' and line keys from the query string, loads the line header, and on postback either saves typed
' billed amounts or removes checked rows. Both actions queue rows into the temp table
' #tInvoiceLineExpense on a connection kept open, and then one stored procedure call applies the
' whole batch. Afterwards the cost list is queried again, bound to the grid, and its row keys are
' handed to the client-side calc script.
Namespace Billing
Partial Class invoice_line_expense
	Inherits GALTEVIO.Framework.Page

	Protected mlInvoiceKey As Long
	Protected mlInvoiceLineKey As Long
	Protected mbHasSelected As Boolean
	Protected msSubject As String
	Protected mdLaborAmount As Double
	Protected mdExpenseAmount As Double
	Protected msInvoiceNumber As String
	Protected mlTaskKey As Long
	Protected mlProjectKey As Long
	''' <summary>
	''' dv and r are shared by every loop in Page_Load. msSort starts as TransactionDate and, on
	''' postback, takes the value posted back through the _sort hidden field.
	''' </summary>
	Dim dv As DataView
	Dim r As DataRowView
	Dim msSort As String = "TransactionDate"
	
	
	Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub
	
#Region " Web Form Designer Generated Code "
	
	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		
	End Sub
	
#End Region
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		
		Dim sID As String
		Dim sKeys As String

		InitPage("billingeditinvoice", "")
		' A missing or blank key becomes 0, which sends the request to the redirects below.
		mlInvoiceKey = u.OverrideBlank(QS("InvoiceKey", False), 0, "")
		mlInvoiceLineKey = u.OverrideBlank(QS("InvoiceLineKey", False), 0, "")
		If mlInvoiceKey = 0 Then
			Response.Redirect("invoice.aspx")
		End If
		If mlInvoiceLineKey = 0 Then
			Response.Redirect(u.BuildLink("Invoice_header.aspx", "InvoiceKey=" & mlInvoiceKey, False))
		End If
		' Runs before postback handling so msInvoiceNumber is ready for the breadcrumb.
		GetLineInfo()
		
		If IsPostBack Then
			GetButton("Save", "CommandButton")
			msSort = u.OverrideBlank(Request.Form("_sort"))
			If msCommandButton = "Save" Then
				
				' Do validation before saving at all - or some data may get saved when other lines are in error.
				d.RemoveParameters(False)
				d.AddParameter("@InvoiceLineKey", SqlDbType.Int, mlInvoiceLineKey)
				dv = d.ExecuteDataView("sptInvoiceLineGetCosts")
				' This first pass only validates. Field names join Type and KeyFld, so Type ER
				' with KeyFld 15 reads Billed_ER15. A blank box is skipped and leaves that row out
				' of the change.
				For Each r In dv
					sID = u.OverrideBlank(Request.Form.Item("Billed_" & r("Type") & r("KeyFld")))
					If sID.Length > 0 Then
						If Not IsNumeric(sID) Then
							u.ErrorAdd("One of the applied amounts was not numeric")
							Exit For
						End If
					End If
				Next
				
				If u.ErrorCount = 0 Then
					' The temp table must exist, on a connection left open, before any rows are
					' inserted.
					CreateTempTable()
					For Each r In dv
						sID = u.OverrideBlank(Request.Form.Item("Billed_" & r("Type") & r("KeyFld")))
						If sID.Length > 0 Then
							If IsNumeric(sID) Then
								' The posted text is passed where a Double is expected. It is
								' queued with action Update, which InsertTempTable stores as 1.
								InsertTempTable("Update", r("Type"), r("KeyFld"), sID, u.OverrideNull(r("ProjectKey"), 0))
								If u.ErrorCount > 0 Then Exit For
							Else
								u.ErrorAdd("One of the applied amounts was not numeric")
								Exit For
							End If
						End If
					Next
					' Nothing is applied when a row could not be queued.
					UpdateExpensesMultiple()
					' The buttons control is told of a successful update only when neither the
					' queueing nor the procedure reported an error.
					If u.ErrorCount = 0 Then
						ctlFormButtons.Updated()
					End If
				End If
				
			End If
			If msCommandButton = "Remove Selected" Then
				d.RemoveParameters(False)
				d.AddParameter("@InvoiceLineKey", SqlDbType.Int, mlInvoiceLineKey)
				dv = d.ExecuteDataView("sptInvoiceLineGetCosts")
				CreateTempTable()
				For Each r In dv
					' An unchecked box reads as 0 and is ignored. Checked rows are queued as
					' deletes with amount 0.
					If u.OverrideBlank(Request.Form.Item("CHK_" & r("Type") & r("KeyFld")), 0, "") > 0 Then
						InsertTempTable("Delete", r("Type"), r("KeyFld"), 0, u.OverrideNull(r("ProjectKey"), 0))
						If u.ErrorCount > 0 Then Exit For
					End If
				Next
				' This path does not check ErrorCount itself; UpdateExpensesMultiple skips the
				' procedure when any insert failed.
				UpdateExpensesMultiple()
			End If
		End If
		
		'sKeys contains all available keys
		sKeys = ""
		' The costs are queried again after a save or removal, so the grid and keys show the
		' stored state.
		d.RemoveParameters(False)
		d.AddParameter("@InvoiceLineKey", SqlDbType.Int, mlInvoiceLineKey)
		dv = d.ExecuteDataView("sptInvoiceLineGetCosts")
		For Each r In dv
			' Rows ER15 and MC7 build "ER15|MC7|", which the next line trims to "ER15|MC7". An
			' empty list leaves "".
			sKeys = sKeys & r("Type") & r("KeyFld") & "|"

		Next
		If sKeys.Length > 0 Then sKeys = Left(sKeys, sKeys.Length - 1)
		
		PageList.s = s
		PageList.Theme = mlTheme
		PageList.DataSource = dv

		PageList.Sort = msSort
		PageList.DataBind()
		
		' Populated refers to the cost query just run, so the action buttons appear only when the
		' line has cost rows.
		If d.Populated Then
			ctlFormButtons.AddStandardButtons(True, False)
			ctlFormButtons.AddButton("Remove Selected")
			AddSecondButton()
		End If
		
		With ctlFormTabs
			.Theme = mlTheme
			.CCSection = Framework.Controls.CCSection.Billing
			.AddCrumb("Edit Invoice (" & msInvoiceNumber & ")", u.BuildLink("invoice_line.aspx", "InvoiceKey=" & CStr(mlInvoiceKey) & "&InvoiceLineKey=" & CStr(mlInvoiceLineKey), False))
			.AddCrumb("Edit Line Details", "")
			.AddTab("Labor", u.BuildLink("invoice_line_labor.aspx", "InvoiceKey=" & CStr(mlInvoiceKey) & "&InvoiceLineKey=" & CStr(mlInvoiceLineKey), False), 80, False)
			.AddSelectedTab("Expenses", 80)
		End With
		
		AddField("InvoiceKey", CStr(mlInvoiceKey))
		AddField("InvoiceLineKey", CStr(mlInvoiceLineKey))
		AddField("Keys", sKeys)
		AddField("_sort", msSort)
		
		AddScript("calc", "calc();")
		
	End Sub
	
	''' <summary>
	''' AutoCloseConnection is turned off so the session-scoped temp table survives the inserts and
	''' the procedure call. UpdateExpensesMultiple turns it back on, so the two must be called as a
	''' pair.
	''' </summary>
	Private Sub CreateTempTable()
		' --If the table already exists (!HappensOften!), then the error is ignored
		Dim sCreate As String
		
		sCreate = "CREATE TABLE #tInvoiceLineExpense ( "
		sCreate = sCreate & "Action INT NULL "
		sCreate = sCreate & ",Entity VARCHAR(10) NULL"
		sCreate = sCreate & ",EntityKey INT NULL "
		sCreate = sCreate & ",AmountBilled money NULL "
		sCreate = sCreate & ",ProjectKey int NULL "
		sCreate = sCreate & ",POHasVoucher INT NULL "
		sCreate = sCreate & " )"
		
		d.AutoCloseConnection = False
		d.RemoveParameters(False)
		Try
			d.ExecNonQuery(CommandType.Text, sCreate, True)
		Catch ex As Exception
		End Try
		
	End Sub
	
	''' <summary>
	''' Builds literal SQL for one queued row. Single quotes in Entity are doubled. The amount is
	''' written with the invariant culture, so 12.5 becomes "12.5" and not "12,5" on a server whose
	''' culture uses a decimal comma.
	''' </summary>
	Private Sub InsertTempTable(ByVal sAction As String, ByVal Entity As String, ByVal EntityKey As Long, ByVal AmountBilled As Double, ByVal ProjectKey As Long)
		Dim sInsert As String
		Dim sActionN As String
		
		sInsert = "INSERT #tInvoiceLineExpense (Action, Entity, EntityKey, AmountBilled, ProjectKey, POHasVoucher ) "
		' Any action other than "Update" is stored as 0, the delete marker.
		If sAction = "Update" Then
			sActionN = "1"
		Else
			sActionN = "0"
		End If
		sInsert = sInsert & " VALUES (" & sActionN
		sInsert = sInsert & " , '" & Replace(Entity, "'", "''") & "' "
		sInsert = sInsert & " , " & EntityKey & " "
		sInsert = sInsert & " , " & AmountBilled.ToString(System.Globalization.CultureInfo.InvariantCulture)
		sInsert = sInsert & " , " & ProjectKey
		sInsert = sInsert & " , 0 " ' must pass something for POHasVoucher to get 0 default to work.
		sInsert = sInsert & " ) "
		
		d.RemoveParameters(False)
		Try
			d.ExecNonQuery(CommandType.Text, sInsert, True)
		Catch ex As Exception
			' A failed insert only records an error. The callers then stop their loops, and the
			' batch is later skipped.
			u.ErrorAdd("There was an error updating expense entries, try again")
		End Try
		
	End Sub
	
	Private Sub UpdateExpensesMultiple()
		' A row that could not be queued stops the whole change, so no part of it is applied.
		If u.ErrorCount > 0 Then
			' Auto-close is restored even on this early exit, so the connection is not left open.
			d.AutoCloseConnection = True
			Exit Sub
		End If
		d.RemoveParameters(False)
		d.AddParameter("@InvoiceLineKey", SqlDbType.Int, mlInvoiceLineKey)
		d.ExecNonQuery("sptInvoiceLineUpdateExpensesMultiple")
		' Zero or positive means success. Each known negative code maps to a message, and any
		' other negative code gets a generic one.
		If d.ReturnValue < 0 Then
			Select Case d.ReturnValue
				Case -100
					u.ErrorAdd("Modifying the lines in this manner will cause an overapplied credit")
				Case -101
					u.ErrorAdd("You can not make this a positive invoice when the invoices is applied as a credit")
				Case -201
					u.ErrorAdd("Modifying the lines in this manner will cause an overapplied Advance Billing")
				Case -301
					u.ErrorAdd("Modifying the lines in this manner will cause the invoice to be overpaid")
				Case -2
					u.ErrorAdd("There was an error updating expense entries, try again")
				Case -1
					u.ErrorAdd("A PO could not be added since it has a vendor invoice applied to it")
				Case Else
					u.ErrorAdd("An unexpected error occurred, try again.")
			End Select
		End If
		d.AutoCloseConnection = True
	End Sub
	
	''' <summary>
	''' Applies one billed amount to one cost row through the procedure matching its type code. An
	''' unrecognised code does nothing.
	''' </summary>
	Private Sub Update(ByVal sType As String, ByVal lKey As Long, ByVal Value As Double)
		d.RemoveParameters(False)
		Select Case sType
			Case "ER"
				d.AddParameter("@ExpenseReceiptKey", lKey, 0, 0)
				d.AddParameter("@AmountBilled", Value, 0, 0)
				d.AddParameter("@InvoiceLineKey", mlInvoiceLineKey, 0, 0)
				d.ExecNonQuery("sptInvoiceLineUpdateER")
			Case "MC"
				d.AddParameter("@MiscCostKey", lKey, 0, 0)
				d.AddParameter("@AmountBilled", Value, 0, 0)
				d.AddParameter("@InvoiceLineKey", mlInvoiceLineKey, 0, 0)
				d.ExecNonQuery("sptInvoiceLineUpdateMC")
			Case "VO"
				d.AddParameter("@VoucherDetailKey", lKey, 0, 0)
				d.AddParameter("@AmountBilled", Value, 0, 0)
				d.AddParameter("@InvoiceLineKey", mlInvoiceLineKey, 0, 0)
				d.ExecNonQuery("sptInvoiceLineUpdateVO")
			Case "PO"
				d.AddParameter("@PurchaseOrderDetailKey", lKey, 0, 0)
				d.AddParameter("@AmountBilled", Value, 0, 0)
				d.AddParameter("@InvoiceLineKey", mlInvoiceLineKey, 0, 0)
				d.ExecNonQuery("sptInvoiceLineUpdatePO")
		End Select
	End Sub
	
	''' <summary>
	''' Detaches one cost row by sending amount 0 and a null line key. Only the PO branch checks the
	''' return value.
	''' </summary>
	Private Sub Delete(ByVal sType As String, ByVal lKey As Long)
		d.RemoveParameters(False)
		Select Case sType
			Case "ER"
				d.AddParameter("@ExpenseReceiptKey", lKey, 0, 0)
				d.AddParameter("@AmountBilled", 0, 0, 0)
				d.AddParameter("@InvoiceLineKey", DBNull.Value, 0, 0)
				d.ExecNonQuery("sptInvoiceLineUpdateER")
			Case "MC"
				d.AddParameter("@MiscCostKey", lKey, 0, 0)
				d.AddParameter("@AmountBilled", 0, 0, 0)
				d.AddParameter("@InvoiceLineKey", DBNull.Value, 0, 0)
				d.ExecNonQuery("sptInvoiceLineUpdateMC")
			Case "VO"
				d.AddParameter("@VoucherDetailKey", lKey, 0, 0)
				d.AddParameter("@AmountBilled", 0, 0, 0)
				d.AddParameter("@InvoiceLineKey", DBNull.Value, 0, 0)
				d.ExecNonQuery("sptInvoiceLineUpdateVO")
			Case "PO"
				d.AddParameter("@PurchaseOrderDetailKey", lKey, 0, 0)
				d.AddParameter("@AmountBilled", 0, 0, 0)
				d.AddParameter("@InvoiceLineKey", DBNull.Value, 0, 0)
				d.ExecNonQuery("sptInvoiceLineUpdatePO")
				If d.ReturnValue < 0 Then u.ErrorAdd("You can not delete an invoice line with prebilled orders when those orders have Vendor Invoices applied<br>This would cause a possible accrual problem.")
		End Select
		
	End Sub
	
	''' <summary>
	''' Loads the line header into the page fields. When no row comes back, those fields keep their
	''' defaults.
	''' </summary>
	Private Function GetLineInfo()
		Dim dr As DataRow
		
		d.RemoveParameters(False)
		d.AddParameter("@InvoiceLineKey", mlInvoiceLineKey, 0, 0)
		dr = d.ExecuteDataRow("sptInvoiceLineGet")
		If d.Populated Then
			msSubject = dr("LineSubject")
			mdLaborAmount = dr("LaborAmount")
			mdExpenseAmount = dr("ExpenseAmount")
			' InvoiceNumber and the keys go through OverrideNull, while LineSubject and the
			' amounts are read directly.
			msInvoiceNumber = u.OverrideNull(dr("InvoiceNumber"))
			mlTaskKey = u.OverrideNull(dr("TaskKey"), 0)
			mlProjectKey = u.OverrideNull(dr("ProjectKey"), 0)
		End If
		
	End Function
	
End Class
End Namespace
