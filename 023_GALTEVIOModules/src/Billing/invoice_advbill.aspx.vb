' Lets a user link advance-bill invoices with regular invoices and drive the invoice's workflow
' from one tab. GetInvoiceInfo runs first and fills the protected fields. Page_Load then picks a
' mode from the invoice's AdvanceBill flag. An advance bill lists the invoices it can be applied
' to, and a regular invoice lists the advance bills applied to it. On postback the pressed command
' is dispatched to the workflow actions, and Save reconciles the posted CHK_/AMT_ form fields with
' the apply list through Insert, Update and Delete. Every invoice key touched by Save is collected
' in a hashtable so ProjectRollup can recalculate each one, and then the list, lock state, tabs
' and actions are rebuilt from the refreshed fields.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework

Namespace Billing
Partial Class invoice_advbill
	Inherits ReportPage

	protected msClientName as string
	protected msInvoiceNumber as string
	protected mlInvoiceKey as long
	protected mbHasRecurring as boolean
	protected miRecurringInterval as short
	protected mlRecurringCount as long
	protected miAppliedOnly as long
	protected mcInvoiceTotalAmount as double
	''' <summary>
	''' Open amount worked out in GetInvoiceInfo as the total minus retainer, receipts, write-offs
	''' and discounts, with prepayments added back.
	''' </summary>
	protected mcAppliedAmount as double
	protected mcAdvanceApplied as double
	protected mcRetainerAmount as double
	protected miInvoiceStatus as long
	protected mlApprovedByKey as long
	protected miPosted as long
	protected miPaid as long
	protected miWIPPost as long
	protected miAdvanceBill as long 
	''' <summary>
	''' Set in GetInvoiceInfo and then worked out again in Page_Load, whose version also locks when
	''' the edit-anytime right is missing.
	''' </summary>
	protected mbLocked as boolean
	protected miUseDetail as short
	protected miRestrict as short
	protected mcWriteoffAmount as double
	protected mcAmountReceived as double
	protected miParentInvoice as short
	protected mlParentInvoiceKey as long
	protected msClientID as string
	''' <summary>
	''' Keys and values are the same invoice key string, so each invoice is added once and rolled up
	''' once by ProjectRollup.
	''' </summary>
	protected mhAdvanceBillInvoiceKeys as new HashTable
	Protected mcAdvBillAmount As Double
	''' <summary>
	''' Compared with 0 when deciding whether to offer Create Credit.
	''' </summary>
	Protected miAdvBillAppliedToItself As Integer
	protected mbHasNewLayoutDesign as boolean

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	'The following placeholder declaration is required by the Web Form Designer.
	'Do not delete or move it.
	Private designerPlaceholderDeclaration As System.Object
	
	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region


	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		' The "billingeditinvoice" key passed here is used as it stands.
		InitPage("billingeditinvoice")

		' A missing or blank InvoiceKey becomes 0, which GetInvoiceInfo then fails to find, so the
		' page adds its close script.
		mlInvoiceKey = u.OverrideBlank(QS("InvoiceKey"), 0) 
		' Must run before the mode checks below, because miAdvanceBill, miPosted and the status
		' fields all come from it.
		GetInvoiceInfo

		mbHasNewLayoutDesign = hasLab("NewLayoutDesign")

		' Advance bills always get the full list (0), and a posted regular invoice sees only what
		' is already applied (1). For example, AdvanceBill=0 with Posted=1 gives miAppliedOnly=1.
		If miAdvanceBill = 1 Then
			miAppliedOnly=0
		Else
			If miPosted = 1 Then
				miAppliedOnly = 1
			Else
				miAppliedOnly = 0
			End If
		End If
		
		Dim dv as DataView
		Dim drv As DataRowView

		Dim sAmount As String
		' Both branches dispatch the same workflow commands. They differ in how Save maps rows to
		' Insert arguments and in which grid is shown.
		If miAdvanceBill = 1 Then	
			If isPostBack Then
				GetButton("Save")
				' msCommandButton is read right after GetButton and selects the action. Post
				' changes miPosted itself without reloading, while the other actions reload the
				' fields only where shown.
				Select Case msCommandButton
				Case "Post"
					Post
				Case "Unpost"
					If UnPost() Then
						GetInvoiceInfo()
					End If
				Case "WriteOff"
					If WriteOff(1) Then
						GetInvoiceInfo()
					End If
				Case "Close"
					If WriteOff(0) Then
						GetInvoiceInfo()
					End If
				Case "SubmitForApproval"
					SubmitForApproval
				Case "Approve"
					Approve
					GetInvoiceInfo
				Case "Unapprove"
					UnApprove
					GetInvoiceInfo
				Case "Reject"
					Reject
					GetInvoiceInfo
				Case "Print"
					Print
				Case "CreateCredit"
					CreateCredit
					GetInvoiceInfo
				Case "Save"

					' The apply list is read again so each form field can be matched to its row
					' and to that row's current Applied flag.
					d.RemoveParameters()
					d.AddParameter("@InvoiceKey",SqlDbType.Int, mlInvoiceKey)
					d.AddParameter("@AdvanceBill",SqlDbType.TinyInt, miAdvanceBill)
					d.AddParameter("@AppliedOnly",SqlDbType.TinyInt, miAppliedOnly)
					dv=d.ExecuteDataView("sptInvoiceAdvanceBillGetApplyList")
				
					For Each drv In dv
						' Rows whose invoice is already posted are left untouched, whatever the
						' form sent for them.
						If drv("Posted") = 0 Then
							' A checked row posts CHK_<InvoiceKey> with a value above 0. A blank
							' field counts as 0, meaning unchecked.
							If u.OverrideBlank(Request.Form("CHK_" & drv("InvoiceKey")),0) >0 Then
								'this is the selected invoice to be updated
								If not mhAdvanceBillInvoiceKeys.ContainsKey(cstr(drv("InvoiceKey"))) Then
									mhAdvanceBillInvoiceKeys.Add(cstr(drv("InvoiceKey")),cstr(drv("InvoiceKey")))
								End If
								' A blank amount skips the row without error, so the relation
								' stays as it was.
								sAmount = u.OverrideBlank(Request.Form("AMT_" & drv("InvoiceKey")))
								If sAmount.Length > 0 Then
									If IsNumeric(sAmount) Then
										' A zero amount is skipped here. Checking a row with
										' amount 0 therefore neither inserts nor changes it.
										If Not CDbl(sAmount) = 0 Then
											' Applied=1 means a relation row already exists and is
											' changed by its InvoiceAdvanceBillKey. Otherwise a
											' new relation is inserted.
											If drv("Applied") = 1 Then
												' The first failure rolls back and stops the loop,
												' so later rows are not processed. ProjectRollup
												' still runs afterwards.
												If Not Update(CLng(drv("InvoiceAdvanceBillKey")),CDbl(sAmount)) Then
													d.RollbackTransaction
													Exit For
												End If
											Else
												' In this mode the row is the real invoice and this
												' page's invoice is the advance bill, hence (row
												' key, mlInvoiceKey).
												If Not Insert(CLng(drv("InvoiceKey")),mlInvoiceKey,CDbl(sAmount)) Then
													d.RollbackTransaction
													Exit For
												End If
											End If
										End If
									Else
										u.ErrorAdd("One of the applied amounts was not numeric")
										d.RollbackTransaction
										exit For
									End If
								End If
							Else
								' An unchecked row that is still applied is removed and the
								' removal is logged against this invoice.
								If drv("Applied") = 1 Then
									Delete(CLng(drv("InvoiceKey")),CLng(drv("InvoiceAdvanceBillKey")))
									f.LogEvent(s,"Client Invoice",mlInvoiceKey, "Unapplied", 0, "Invoice " & msInvoiceNumber & " was unapplied as an advance bill against invoice " & drv("InvoiceNumber"), msInvoiceNumber, msClientID, 0)
									' The loop stops at the first error recorded by u, including
									' one left by an earlier step in this request.
									If u.ErrorCount > 0 Then
										d.RollbackTransaction
										exit For
									End If
								End If
							End If
						End If
					Next
					' Runs after the loop even when it ended early, and always includes this
					' invoice's own key.
					ProjectRollup
				End Select
			End If
			tblApply.Visible = True
			tblApplied.Visible = False


			' The list is read again after the actions above so the grid shows the saved state.
			d.RemoveParameters()
			d.AddParameter("@InvoiceKey",SqlDbType.Int, mlInvoiceKey)
			d.AddParameter("@AdvanceBill",SqlDbType.TinyInt, miAdvanceBill)
			d.AddParameter("@AppliedOnly",SqlDbType.TinyInt, miAppliedOnly)
			dv=d.ExecuteDataView("sptInvoiceAdvanceBillGetApplyList")

			ApplyList.s = s
			ApplyList.Theme = mlTheme
			ApplyList.DataSource = dv
			ApplyList.DataBind
			If u.ErrorCount > 0 Then
				' Errors gathered by u anywhere in this request are shown above the apply grid.
				ApplyErrorBox.AddError(u.ErrorGetHTML)
			End If

		Else
			If isPostBack Then
				GetButton("Save")
				Select Case msCommandButton
				Case "Post"
					Post
				Case "Unpost"
					If UnPost() Then
						GetInvoiceInfo()
					End If
				Case "WriteOff"
					If WriteOff(1) Then
						GetInvoiceInfo()
					End If
				Case "Close"
					If WriteOff(0) Then
						GetInvoiceInfo()
					End If
				Case "SubmitForApproval"
					SubmitForApproval
				Case "Approve"
					Approve
					GetInvoiceInfo
				Case "Unapprove"
					UnApprove
					GetInvoiceInfo
				Case "Reject"
					Reject
					GetInvoiceInfo
				Case "Print"
					Print
				Case "Save"
					If miPosted = 0 Then	' only if not posted, otherwise nothing could be updated on the datagrid.
						d.RemoveParameters()
						d.AddParameter("@InvoiceKey",SqlDbType.Int, mlInvoiceKey)
						d.AddParameter("@AdvanceBill",SqlDbType.TinyInt, miAdvanceBill)
						d.AddParameter("@AppliedOnly",SqlDbType.TinyInt, miAppliedOnly)
						dv = d.ExecuteDataView("sptInvoiceAdvanceBillGetApplyList")
				  
						' Unlike the advance-bill branch, rows are not filtered on Posted and zero
						' amounts are not skipped.
						For Each drv In dv
							If u.OverrideBlank(Request.Form("CHK_" & drv("InvoiceKey")),0) >0 Then
								'this is the selected row to be updated
								If not mhAdvanceBillInvoiceKeys.ContainsKey(cstr(drv("InvoiceKey"))) Then
									mhAdvanceBillInvoiceKeys.Add(cstr(drv("InvoiceKey")),cstr(drv("InvoiceKey")))	
								End If

								sAmount = u.OverrideBlank(Request.Form("AMT_" & drv("InvoiceKey")))
								If sAmount.Length > 0 Then
									If IsNumeric(sAmount) Then
										If drv("Applied") = 1 Then
											If Not Update(CLng(drv("InvoiceAdvanceBillKey")),CDbl(sAmount)) Then
												d.RollbackTransaction
												Exit For
											End If
										Else
											' Here this page's invoice is the real invoice and the
											' row is the advance bill, so the argument order is
											' the reverse of the other branch.
											If Not Insert(mlInvoiceKey,CLng(drv("InvoiceKey")),CDbl(sAmount)) Then
												d.RollbackTransaction
												Exit For
											End If
										End If
									Else
										u.ErrorAdd("One of the applied amounts was not numeric")
										d.RollbackTransaction
										exit For
									End If
								End If
							Else
								If drv("Applied") = 1 Then
									' The real invoice is this one, so mlInvoiceKey is passed with
									' the row's relation key.
									Delete(mlInvoiceKey,CLng(drv("InvoiceAdvanceBillKey")))
									f.LogEvent(s,"Client Invoice",mlInvoiceKey, "Unapplied", 0, "Invoice " & drv("InvoiceNumber") & " was unapplied as an advance bill against invoice " & msInvoiceNumber, msInvoiceNumber, msClientID, 0)
									If u.ErrorCount > 0 Then
										d.RollbackTransaction
										exit For
									End If
								End If
							End If
						Next
					End If	'miPosted = 0
					' Also runs when the invoice is posted, and then the hashtable holds only this
					' invoice.
					ProjectRollup
				End Select
			End If		' end if PostBack				


			tblApply.Visible = False
			tblApplied.Visible = True

			
			d.RemoveParameters()
			d.AddParameter("@InvoiceKey",SqlDbType.Int, mlInvoiceKey)
			d.AddParameter("@AdvanceBill",SqlDbType.TinyInt, miAdvanceBill)
			d.AddParameter("@AppliedOnly",SqlDbType.TinyInt, miAppliedOnly)
			dv=d.ExecuteDataView("sptInvoiceAdvanceBillGetApplyList")
		
			AppliedList.s = s
			AppliedList.Theme = mlTheme
			AppliedList.DataSource = dv
			AppliedList.DataBind
			If u.ErrorCount > 0 Then
				AppliedErrorBox.AddError(u.ErrorGetHTML)
			End If
		End If		
			
		' Built from the final list of whichever branch ran. For example, keys 12 and 15 give
		' "12|15", and an empty list gives "".
		Dim sKeyList As String = ""
		For Each drv In dv
			sKeyList &= drv("InvoiceKey") & "|"
		Next
		If sKeyList.Length > 0 Then sKeyList = Left(sKeyList, sKeyList.Length - 1)

		' New or rejected invoices and add mode are never locked. Otherwise the invoice is locked
		' if it is paid, WIP-posted or posted, or if the user lacks accteditanytime.
		If miInvoiceStatus = icTRANSACTION_NEW Or miInvoiceStatus = icTRANSACTION_REJECTED Or mbAddMode = True Then
			mbLocked = False
		Else
			If miPaid = 1 Or miWIPPost = 1 Or miPosted = 1 Then
				mbLocked = True
			ElseIf s.Right("accteditanytime") Then
				mbLocked = False
			Else
				mbLocked = True
			End If
		End If


		With ctlFormTabs
			.Theme = mlTheme
			.CCSection = GALTEVIO.Framework.Controls.CCSection.Billing
			.AddCrumb("Edit Invoice (" & msInvoiceNumber & ")", "")
			
			.AddTab("Invoice", u.BuildLink("invoice_header.aspx","InvoiceKey=" & mlInvoiceKey))
			If miParentInvoice = 1 Then
				.AddTab("Splits", u.BuildLink("invoice_split.aspx","ParentInvoiceKey=" & mlInvoiceKey))
			End If
			' Line Items is offered only for an unlocked invoice that is not a split child.
			If mbLocked = False And mlParentInvoiceKey = 0 Then .AddTab("Line Items", u.BuildLink("invoice_line.aspx","InvoiceKey=" & mlInvoiceKey))
			' A negative total is a credit, so the tab label is singular.
			If mcInvoiceTotalAmount < 0 Then
				.AddTab("Apply Credit", u.BuildLink("invoice_credit.aspx","InvoiceKey=" & mlInvoiceKey))
			Else
				.AddTab("Apply Credits", u.BuildLink("invoice_credit.aspx","InvoiceKey=" & mlInvoiceKey))
			End If
			
			If miAdvanceBill = 1 Then
				.AddSelectedTab("Apply to Invoices")
			Else
				.AddSelectedTab("Apply Advance Billings")
			End If
			
			' Recurrence is offered only for a header-only invoice with no parent and no children.
			If miUseDetail = 0 And mlParentInvoiceKey = 0 And miParentInvoice = 0 Then .AddTab("Recurrance", u.BuildLink("invoice_recurring.aspx","InvoiceKey=" & mlInvoiceKey))		
			.AddTab("Receipts", u.BuildLink("invoice_payment.aspx","InvoiceKey=" & mlInvoiceKey))
			If miPosted = 0 Then
				If miInvoiceStatus = icTRANSACTION_NEW Or miInvoiceStatus = icTRANSACTION_REJECTED Then
					' The designated approver may approve directly, and anyone else may only
					' submit.
					If mlApprovedByKey = s.UserKey Then
						.AddAction("Approve","Submit('Approve');","#")
					Else
						.AddAction("Submit for Approval","Submit('SubmitForApproval');","#")
					End If
				End If
		
				If miInvoiceStatus = 4 And mbLocked = False Then	'approved but not posted
					.AddAction("Unapprove","Submit('Unapprove');","#")
				End If
		
			'added for Reject
			    If miInvoiceStatus = 2 And mbLocked = False And mlApprovedByKey=s.UserKey Then
					.AddAction("Approve","Submit('Approve');","#")
					.AddAction("Reject","Submit('Reject');","#")
				End If

				If s.Right("gl_postclientinvoice") And miInvoiceStatus = 4 Then
					.AddAction("Post","Submit('Post');","#")
				End If
			Else
				If s.Right("gl_unpost") Then
					.AddAction("Unpost","Submit('Unpost');","#")
				End If
         ' posted
				If mcWriteoffAmount = 0 And mcInvoiceTotalAmount >= 0 And mcInvoiceTotalAmount - mcAmountReceived > 0 Then .AddAction("Write Off","Submit('WriteOff');","#")
				' Close is offered while part of the advance bill is not yet applied, for example
				' a total of 1000 with 600 applied.
				If miAdvanceBill = 1 And mcInvoiceTotalAmount - mcAdvanceApplied > 0 Then .AddAction("Close","Submit('Close');","#")
			End If	'not posted

			.AddAction("Print","Submit('Print');","#")
				
			' Create Credit needs an advance bill with an amount left over and none of it applied
			' to itself.
			If miAdvanceBill = 1 And mcInvoiceTotalAmount - mcAdvBillAmount > 0 And miAdvBillAppliedToItself = 0 Then .AddAction("Create Credit","Submit('CreateCredit');","#")
		End With

		' Save buttons are hidden only for a posted regular invoice, whose grid cannot be edited.
		If ((miAdvanceBill = 0 And miPosted = 0)  Or (miAdvanceBill = 1)) Then
			ctlFormButtons.AddStandardButtons(True)
			AddSecondButton()
		End If
		AddScript("calc","calc();")

		AddField("InvoiceKey",mlInvoiceKey)
		' The pipe-separated keys of the shown rows are passed as a hidden field for the page's
		' script.
		AddField("Keys",sKeyList)
		' noprompt is added only when the invoice is locked.
		If mbLocked Then AddField("noprompt",1)

	End Sub

	
	
	'Only retrieve fields used on this page
	Private Function GetInvoiceInfo()
		d.RemoveParameters()
		d.AddParameter("@InvoiceKey",SqlDbType.Int, 16, u.DBValue(mlInvoiceKey), 0, 0)	' Fix cast issue with Postgres
		Dim dr as DataRow = d.ExecuteDataRow("sptInvoiceGetFull")
		' With no row, the close script is added and every field keeps its earlier value.
		If d.Populated = False Then
			AddCloseScript
			Exit Function
		End If
		msClientName = u.OverrideNull(dr("ClientName"))
		msInvoiceNumber = u.OverrideNull(dr("InvoiceNumber"))
		msClientID = u.OverrideNull(dr("ClientID"))
		miAdvanceBill = CLng(u.OverrideNull(dr("AdvanceBill"),0))
		mcInvoiceTotalAmount = CDbl(u.OverrideNull(dr("InvoiceTotalAmount"),0,2))
		' For example, a total of 1000, retainer 100, received 200, prepay 50 and no write-off or
		' discount gives 100+200-50 = 250. The next line turns that into 1000-250 = 750.
		mcAppliedAmount =  CDbl(u.OverrideNull(dr("RetainerAmount"),0,2)) + CDbl(u.OverrideNull(dr("AmountReceived"),0,2)) - CDbl(u.OverrideNull(dr("PrepayAmount"),0,2)) + CDbl(u.OverrideNull(dr("WriteOffAmount"),0,2)) + CDbl(u.OverrideNull(dr("DiscountAmount"),0,2))
		mcAppliedAmount = mcInvoiceTotalAmount - mcAppliedAmount
		
		mcAdvanceApplied = CDbl(u.OverrideNull(dr("AdvanceApplied"),0,2))
		' A missing status defaults to 1.
		miInvoiceStatus = CLng(u.OverrideNull(dr("InvoiceStatus"), 1))
		miPosted = CLng(u.OverrideNull(dr("Posted"),0))
		miPaid = CLng(u.OverrideNull(dr("Paid"),0))
		miAdvanceBill = CLng(u.OverrideNull(dr("AdvanceBill"),0))
		msInvoiceNumber = u.OverrideNull(dr("InvoiceNumber"))
		miWIPPost = CLng(u.OverrideNull(dr("WIPPost"),0))
		mcInvoiceTotalAmount = CDbl(u.OverrideNull(dr("InvoiceTotalAmount"),0,2))
		mcAmountReceived = CDbl(u.OverrideNull(dr("AmountReceived"),0,2))
		mlApprovedByKey = CLng(u.OverrideNull(dr("ApprovedByKey"),0))
		mcWriteoffAmount = CDbl(u.OverrideNull(dr("WriteoffAmount"),0,2))
		miUseDetail = CLng(u.OverrideNull(dr("UseDetail"),0))
		miParentInvoice = CLng(u.OverrideNull(dr("ParentInvoice"),0))
		mlParentInvoiceKey = CLng(u.OverrideNull(dr("ParentInvoiceKey"),0))
		mcAdvBillAmount = CDbl(u.OverrideNull(dr("AdvBillAmount"),0,2))
		miAdvBillAppliedToItself = CLng(u.OverrideNull(dr("AdvBillAppliedToItself"),0))

		' Unlike Page_Load there is no final Else, so without accteditanytime mbLocked keeps
		' whatever value it already had.
		If miInvoiceStatus = icTRANSACTION_NEW Or miInvoiceStatus = icTRANSACTION_REJECTED Or mbAddMode = True Then
			mbLocked = False
		Else
			If miPaid = 1 Or miWIPPost = 1 Or miPosted = 1 Then
				mbLocked = True
			ElseIf s.Right("accteditanytime") Then
				mbLocked = False
			End If
		End If	
	End Function

	
	''' <summary>
	''' Any return value of 0 or above counts as success. Codes -1 to -4 add a message and return
	''' False, and any other negative code returns True without a message.
	''' </summary>
	Protected Function Insert(ByVal InvoiceKey As Long, ByVal AdvBillInvoiceKey As Long, ByVal Amount As Double) As Boolean
		'insert on advance bill relation and copy sales tax to underlying tables
		Dim success As Boolean=True
		d.RemoveParameters()
		d.AddParameter("@InvoiceKey",SqlDbType.Int, InvoiceKey)
		d.AddParameter("@AdvBillInvoiceKey",SqlDbType.Int, AdvBillInvoiceKey)
		d.AddParameter("@Amount",SqlDbType.Money, Amount)
		d.ExecNonQuery("sptInvoiceAdvanceBillInsert")
		If d.ReturnValue < 0 Then
			Select Case d.ReturnValue
				Case -1
					success= False
					u.ErrorAdd("You cannot apply more than the open amount on the real invoice")
				Case -2
					success= False
					u.ErrorAdd("You cannot apply more than the total amount of the advance billing")
				Case -3
					success= False
					u.ErrorAdd("The real invoice is posted")
				Case -4
					success= False
					u.ErrorAdd("You cannot apply more than the total SALES amount of the advance billing. <br>Reduce the applied amount, save and click on the right pencil icon to adjust/increase amounts")
			End Select
		End if
		Return(success) 
	End Function

	
	''' <summary>
	''' Callers pass the relation row's InvoiceAdvanceBillKey as the second argument. The
	''' procedure's return value is not checked here.
	''' </summary>
	Protected Sub Delete(ByVal InvoiceKey As Long, ByVal AdvBillInvoiceKey As Long)
		d.RemoveParameters()
		d.addParameter("@InvoiceKey",InvoiceKey)
		d.addParameter("@InvoiceAdvanceBillKey",AdvBillInvoiceKey)
		d.ExecNonQuery("sptInvoiceAdvanceBillDelete")
	End Sub
	
	
	''' <summary>
	''' Maps the same -1 to -4 codes as Insert. The -4 message here leaves out the advice about the
	''' pencil icon.
	''' </summary>
	Protected Function Update(ByVal AdvBillInvoiceKey As Long, ByVal Amount As Double) As Boolean

		'update on advance bill relation and copy sales tax to underlying tables
		Dim success As Boolean=True
		d.RemoveParameters()
		d.addParameter("@InvoiceAdvanceBillKey",AdvBillInvoiceKey)
		d.addParameter("@Amount",Amount)
		d.ExecNonQuery("sptInvoiceAdvanceBillUpdate")
		If d.ReturnValue < 0 Then
			Select Case d.ReturnValue
				Case -1
					success= False
					u.ErrorAdd("You cannot apply more than the open amount on the real invoice")
				Case -2
					success= False
					u.ErrorAdd("You cannot apply more than the total amount of the advance billing")
				Case -3
					success= False
					u.ErrorAdd("The real invoice is posted")
				Case -4
					success= False
					u.ErrorAdd("You cannot apply more than the total SALES amount of the advance billing")
			End Select
		End if	
		Return(success)		
	End Function

	''' <summary>
	''' Only the designated approver can reject. The status field is set without checking the
	''' procedure's return value.
	''' </summary>
	Private Sub Reject()
		If mlApprovedByKey <> s.UserKey Then Exit Sub
		d.RemoveParameters()
		d.AddParameter("@InvoiceKey", mlInvoiceKey)
		d.AddParameter("@Status", icTRANSACTION_REJECTED)
		d.ExecNonQuery("sptInvoiceChangeStatus")
		miInvoiceStatus = icTRANSACTION_REJECTED
	End Sub

	''' <summary>
	''' Adds this invoice's key first, then calls the rollup procedure once per collected key in
	''' hashtable order.
	''' </summary>
	Protected Sub ProjectRollup()
		If not mhAdvanceBillInvoiceKeys.ContainsKey(cstr(mlInvoiceKey)) Then
			mhAdvanceBillInvoiceKeys.Add(cstr(mlInvoiceKey),cstr(mlInvoiceKey))	
		End If			
		Dim ide As IDictionaryEnumerator=mhAdvanceBillInvoiceKeys.GetEnumerator()
		Dim ibillingkey as string=""
		do while ide.MoveNext
			ibillingkey=cstr(ide.value)
			d.RemoveParameters()
			d.AddParameter("@Entity","tInvoice")
			d.AddParameter("@EntityKey",ibillingkey)
			d.ExecNonQuery("sptProjectRollupUpdateEntity")				
		Loop
	End Sub

	''' <summary>
	''' Applied rows get a link that opens the tax popup for their relation row and shows the
	''' applied tax as currency. Other rows get a non-breaking space so the cell is not empty.
	''' </summary>
	Protected Function FormatTaxPopup(ByVal row as DataRowView) as String
		Dim IsApplied As Long
		Dim AppliedSalesTax As Double
		Dim sAppliedSalesTax As String
	
		IsApplied = CLng(u.OverrideNull(row("Applied"), 0))
		AppliedSalesTax = CDbl(u.OverrideNull(row("AppliedSalesTax"),0,2))
		If IsApplied = 1 Then
			sAppliedSalesTax = u.FormatCurrency(AppliedSalesTax, s.Culture, 2)
			Return "<a class=""ul"" href='javascript:TaxPopup(" & row("InvoiceAdvanceBillKey") & ");'>" & sAppliedSalesTax & "</a>"
		Else
			Return "&nbsp;"
		End If
	End Function
	
	''' <summary>
	''' Same rule as FormatTaxPopup, but the link shows the themed edit icon instead of the amount.
	''' </summary>
	Protected Function FormatTaxPopupIcon(ByVal row as DataRowView) as String
		Dim IsApplied As Long
		Dim AppliedSalesTax As Double
		Dim sAppliedSalesTax As String
	
		IsApplied = CLng(u.OverrideNull(row("Applied"), 0))
		AppliedSalesTax = CDbl(u.OverrideNull(row("AppliedSalesTax"),0,2))
		If IsApplied = 1 Then
			sAppliedSalesTax = u.FormatCurrency(AppliedSalesTax, s.Culture, 2)
			Return "<a class=""ul"" href='javascript:TaxPopup(" & row("InvoiceAdvanceBillKey") & ");'><img border=0 src='../images/" & mlTheme & "/icon_edit.gif'></a>"
		Else
			Return "&nbsp;"
		End If
	End Function

	''' <summary>
	''' Returns False without a message when the user lacks the posting right. Posting errors are
	''' worded by f from the return code and the GL closed date.
	''' </summary>
	private function Post() as boolean

		If Not s.Right("gl_postclientinvoice") Then
			Return False
		End If

		d.RemoveParameters()
		d.AddParameter("@CompanyKey", s.CompanyKey)
		d.AddParameter("@InvoiceKey", mlInvoiceKey)
		d.ExecNonQuery("spGLPostInvoice")
		
		If d.ReturnValue < 0 Then
			u.ErrorAdd(f.GetPostingErrorMessage("INVOICE", d.ReturnValue, s.Session("GL_GLClosedDate")))
			Return false
		Else
			miPosted = 1
			return true
		End If
	End Function
	
	
	''' <summary>
	''' Codes -2, -3 and -4 have their own messages, and any other negative code reports the raw
	''' value. Only a successful unpost is logged and clears miPosted.
	''' </summary>
	private function UnPost() as boolean

		If Not s.Right("gl_unpost") Then Return False
		d.RemoveParameters()
		d.AddParameter("@InvoiceKey", mlInvoiceKey)
		d.AddParameter("@UserKey", s.UserKey)
		d.ExecNonQuery("spGLUnPostInvoice")
		
		If d.ReturnValue < 0 Then
			Select Case d.ReturnValue
				Case -2
					u.ErrorAdd("You can not unpost an invoice prior to the GL Close Date of " & s.Session("GL_GLClosedDate"))
					return False
				Case -3
					u.ErrorAdd("This invoice has transactions that have been marked as cleared in the General Ledger and can not be unposted")
					return False
				Case -4
					u.ErrorAdd("This invoice has prebilled orders on it with posted vendor invoices and can not be unposted")
					return False
				Case else
					u.ErrorAdd("There was an error unposting the transaction " & d.ReturnValue)
					return False	
			End Select
		Else
			f.LogEvent(s,"Client Invoice",mlInvoiceKey, "Unposted", 0, "Invoice " & msInvoiceNumber & " was unposted", msInvoiceNumber, msClientID, 0)
			miPosted = 0
			return true
		End If
	End Function

	
	''' <summary>
	''' DoWriteOff=1 writes off the open balance, and 0 closes the invoice. Codes -1 to -4 add a
	''' message and return False. Any other return value is taken as an invoice key, and the
	''' response is redirected to that invoice's header page.
	''' </summary>
	private function WriteOff(ByVal DoWriteOff As short) As boolean

		d.RemoveParameters()
		d.AddParameter("@InvoiceKey", mlInvoiceKey)
		d.AddParameter("@DoWriteOff", DoWriteOff)
		d.ExecNonQuery("sptInvoiceWriteOff")
				
		Select Case d.ReturnValue
			Case -1
				If DoWriteOff = 1 Then
					u.ErrorAdd("There is no writeoff account specified in the system preferences")
				Else
					u.ErrorAdd("There is no default sales account specified in the system preferences")
				End If
				Return False
			Case -2
				u.ErrorAdd("There is no AR account on the invoice")
				Return False
			Case -3
				u.ErrorAdd("There was no amount to write off")
				Return False
			Case -4
				u.ErrorAdd("There was a problem creating the writeoff transaction")
				Return False
			Case Else
				Response.Redirect(u.BuildLink("invoice_header.aspx","InvoiceKey=" & d.ReturnValue))
		End Select
	End Function
	
    ''' <summary>
    ''' Sets the unapproved status without any rights check or return-code check.
    ''' </summary>
    private sub SubmitForApproval() 

		d.RemoveParameters()
		d.AddParameter("@InvoiceKey", mlInvoiceKey)
		d.AddParameter("@Status", icTRANSACTION_UNAPPROVED)
		d.ExecNonQuery("sptInvoiceChangeStatus")

		miInvoiceStatus = icTRANSACTION_UNAPPROVED
				
	End Sub
	
	
	private sub Approve() 

		' Only the user recorded as approver can approve, and anyone else returns silently.
		If mlApprovedByKey <> s.UserKey Then Exit Sub
		d.RemoveParameters()
		d.AddParameter("@InvoiceKey", mlInvoiceKey)
		d.AddParameter("@Status", icTRANSACTION_APPROVED)
		d.ExecNonQuery("sptInvoiceChangeStatus")

		miInvoiceStatus = icTRANSACTION_APPROVED
				
	End Sub
	
	
	private sub UnApprove() 

		d.RemoveParameters()
		d.AddParameter("@InvoiceKey", mlInvoiceKey)
		d.AddParameter("@Status", icTRANSACTION_NEW)
		d.ExecNonQuery("sptInvoiceChangeStatus")

		' Each negative code means the invoice is still referenced elsewhere, and the status field
		' is left unchanged. Only success is logged and resets the field to new.
		If d.ReturnValue < 0 Then
			Select Case d.ReturnValue
				Case -1
					u.ErrorAdd("You can not unapprove an invoice that has been applied as an advance billing to other invoices")
				Case -2
					u.ErrorAdd("You can not unapprove an invoice that has been applied as a credit to other invoices")
				Case -3
					u.ErrorAdd("You can not unapprove an invoice that has approved child invoices.")
				Case -4
					u.ErrorAdd("You can not unapprove an invoice with applied payments.")
			End Select
		Else
			f.LogEvent(s,"Client Invoice",mlInvoiceKey, "Unapproved", 0, "Invoice " & msInvoiceNumber & " was unapproved", msInvoiceNumber, msClientID, 0)
			miInvoiceStatus = icTRANSACTION_NEW
		End If
		
	End Sub


	Private Sub Print() 

		' The invoice key is added as a report parameter before the standard invoice report is
		' run.
		AddParam("InvoiceKeys", mlInvoiceKey)
		RunDORLEMEXReport(new GALTEVIO.Reports.StandardReports.BillingInvoice)
	End Sub
	

	Private sub CreateCredit() 
	
		d.RemoveParameters()
		d.AddParameter("@AdvBillInvoiceKey", mlInvoiceKey)      
		' Both keys come back as output parameters and are read only when the return value is not
		' negative.
		d.AddParameter("@oCreditInvoiceKey", SqlDbType.Int, ParameterDirection.Output)
		d.AddParameter("@oNewInvoiceKey", SqlDbType.Int, ParameterDirection.Output)     
	
		d.ExecNonQuery("sptInvoiceCreditInsertFromAdvanceBill")
		Dim CreditInvoiceKey As Long
		Dim NewInvoiceKey As Long 	
				
		If d.ReturnValue < 0 Then
			Select Case d.ReturnValue
			Case -1
				u.ErrorAdd("The invoice is already posted")
			Case -2
				u.ErrorAdd("You can not apply more than the total amount of the advance billing")
			Case -3
				u.ErrorAdd("The AR GL account is not valid")
			Case -4
				u.ErrorAdd("The default Sales GL account on the client or the company is missing or invalid")
			Case -5
				u.ErrorAdd("There was an error creating the credit invoice")
			Case -6
				u.ErrorAdd("There was an error creating the credit invoice line")
			Case -7
				u.ErrorAdd("There was an error creating the advance bill record")
			Case Else	
				u.ErrorAdd("There was an error creating the credit")
			End Select
		Else
			' A null output becomes 0 before both keys are passed to the client-side InvoicePopup
			' script.
			CreditInvoiceKey = u.OverrideNull(d.GetParameterValue("@oCreditInvoiceKey"), 0)
			NewInvoiceKey = u.OverrideNull(d.GetParameterValue("@oNewInvoiceKey"), 0)

			AddScript("invoicepopup", "InvoicePopup(" & CreditInvoiceKey & "," & NewInvoiceKey & ");")
		End If
	End Sub


End Class
End Namespace
