Namespace Billing

	Partial Public Class worksheet_masschange_master_pu
		Inherits GALTEVIO.Framework.Page

		''' <summary>
		''' Master worksheet key. It comes from the query string on first load and from the hidden
		''' field after that.
		''' </summary>
		Protected mlBillingKey As Long
		Protected PageList As GALTEVIO.Framework.Controls.DataGrid
		
		''' <summary>
		''' Comma-separated keys of lines with nonzero labor. They go out as a hidden field and come
		''' back on postback.
		''' </summary>
		Protected msChildBillingKeys As String = ""
		Protected mdLaborGrandTotal As Double
		
		''' <summary>
		''' Same as above for lines with nonzero expense.
		''' </summary>
		Protected msChildExpBillingKeys As String = ""
		Protected mdExpenseGrandTotal As Double
			
		#Region " Web Form Designer Generated Code "

		'This call is required by the Web Form Designer.
		<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

		End Sub

		'NOTE: The following placeholder declaration is required by the Web Form Designer.
		'Do not delete or move it.
		Private designerPlaceholderDeclaration As System.Object

		Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
			'CODEGEN: This method call is required by the Web Form Designer
			'Do not modify it using the code editor.
			InitializeComponent()
		End Sub

		#End Region

		Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

			UsingCalendar = True
			InitPage()
			
			' Need to set this to true so that we can fill the
			' dual mode fields.
			DualModeQS = True

			If IsPostBack Then
				' Read the information
				ReadForm()

				' True only when no error has been recorded so far.
				If ValidateForm() Then			
					' Run the calculations and have the billing info updated
					MasterMassChange()

					'  Add the ReturnToDetail JavaScript to the page
					AddScript("ReturnToDetail", "ReturnToDetail();")
				End If
			
			Else
				mlBillingKey = u.OverrideBlank(QS("BillingKey", False), "")
			End If
			
			' Build the List of Transactions
			GetList()
			
			AddSecondButton()
			With ctlFormButtons
				.AddButton("Perform Mass Change")
			End With

					
			AddField("BillingKey", CStr(mlBillingKey))
			AddField("ChildBillingKeys", msChildBillingKeys)
			AddField("ChildExpBillingKeys", msChildExpBillingKeys)
		
		End Sub


		Protected Sub GetList()
			
			Dim rsList As DataView
			Dim drv As DataRowView

			d.RemoveParameters()

			d.AddParameter("@BillingKey", mlBillingKey)

			rsList = d.ExecuteDataView("sptBillingGetList")
			
			' Labor and expense keys are filtered separately. A line with labor 100 and expense 0
			' is listed for labor only.
			rsList.RowFilter = "LaborTotal <> 0"
			
			' These Have to be done seperatly.  If only want to change one, but not effect the other
			
			For Each drv In rsList
				If msChildBillingKeys.Length = 0 Then
					msChildBillingKeys =  u.OverrideNull(drv("BillingKey"), 0).ToString 
				Else
					msChildBillingKeys &= "," & u.OverrideNull(drv("BillingKey"), 0).ToString 
				End If
				
				mdLaborGrandTotal += u.OverrideNull(drv("LaborTotal"), 0, 2)
				
			Next


			rsList.RowFilter = "ExpenseTotal <> 0"
						
			For Each drv In rsList
				If msChildExpBillingKeys.Length = 0 Then
					msChildExpBillingKeys = u.OverrideNull(drv("BillingKey"), 0).ToString 
				Else
					msChildExpBillingKeys &= "," & u.OverrideNull(drv("BillingKey"),0).ToString 
				End If
				
				mdExpenseGrandTotal += u.OverrideNull(drv("ExpenseTotal"), 0, 2)
				
			Next
			
			' The grid shows lines with either amount.
			rsList.RowFilter = "LaborTotal <> 0 Or ExpenseTotal <> 0"
			
			PageList.DataSource = rsList
			PageList.Sort =  "DisplayOrder"
			
			PageList.DataBind()
		End Sub
		
		
		
		Private Sub ReadForm()
			
			GetButton("Save","CommandButton")
			mlBillingKey = u.OverrideBlank(Request.Form("BillingKey"), 0)
			msChildBillingKeys = u.OverrideBlank(Request.Form("ChildBillingKeys"), "")
			msChildExpBillingKeys = u.OverrideBlank(Request.Form("ChildExpBillingKeys"), "")
			
		End Sub
		
		Function ValidateForm() As Boolean
						
			' The user has come from the Master Mass Change and has NOT selected to Retain the
			' billing amounts and will now go back to the Detail for the Master Mass Change
			If u.ErrorCount = 0 Then
				Return True
			Else
				Return False
			End If
			
		End Function
		
		
		Sub MasterMassChange()
			
			' Expense runs second and fetches the lines again, so its labor figure is read after
			' the labor changes were sent.
			MasterMassChangeLabor()
			MasterMassChangeExpense()
			
			
		End Sub
		
		
		''' <summary>
		''' The stored procedure takes a line's full new total. For example, labor changed from 100
		''' to 80 with expense 30 sends 110 with the labor-only flag.
		''' </summary>
		Sub MasterMassChangeLabor()
			
			Dim asKeys() As String
			Dim lBilling As Long
			Dim dOriginalTotal, dNewLaborTotal, dExpenseTotal, dLaborTotal As Double
			Dim rsList As DataView
			
			Dim l, lLast As Long
			
			If msChildBillingKeys.Length = 0 Then
				Exit Sub
			End If
			
            Dim chars() As Char = {","c}
            asKeys = msChildBillingKeys.Split(chars)
			
			d.RemoveParameters()

			d.AddParameter("@BillingKey", mlBillingKey)

			rsList = d.ExecuteDataView("sptBillingGetList")
			
			' Need to work each session 
			lLast = asKeys.Length - 1
			
			For l = 0 To lLast 
			
				' Each key is converted from the posted string to Long.
				lBilling = asKeys(l)
				
				' Only lines of this worksheet can be changed
				rsList.RowFilter = "BillingKey = " & lBilling
				If rsList.Count = 0 Then
					Continue For
				End If
				
				' Get the information needed for updating the Billing
                dNewLaborTotal = u.OverrideBlank(Request.Form("ChangeToLabor_" & lBilling), 0, "One of the amounts is not a valid number", 2)
                dOriginalTotal = u.OverrideBlank(Request.Form("OriginalLabor_" & lBilling), 0, "One of the amounts is not a valid number", 2)
                dExpenseTotal = u.OverrideBlank(Request.Form("ExpenseTotal_" & lBilling), 0, "One of the amounts is not a valid number", 2)
				
				' Lines whose original labor is 0 or unchanged are skipped. A blank new value
				' counts as 0, so the line is set to its expense total alone.
				If Not dOriginalTotal = 0 And Not dOriginalTotal = dNewLaborTotal Then
					' Calculate the Grand Total to be passed in
					dLaborTotal = dExpenseTotal + dNewLaborTotal
					
					' Make the CALL to the SP to change the Billing Level
					MassChange(lBilling, dLaborTotal, True)
				End If
			Next l
			
		End Sub
		
		Sub MasterMassChangeExpense()
			
			Dim asKeys() As String
			Dim lBilling As Long
			Dim dOriginalTotal, dNewExpenseTotal, dExpenseTotal, dLaborTotal As Double
			Dim rsList As DataView
			
			Dim l, lLast As Long
			
			If msChildExpBillingKeys.Length = 0 Then
				Exit Sub
			End If
			
            Dim chars() As Char = {","c}
            asKeys = msChildExpBillingKeys.Split(chars)
			
			d.RemoveParameters()

			d.AddParameter("@BillingKey", mlBillingKey)

			rsList = d.ExecuteDataView("sptBillingGetList")
			
			' Need to work each session 
			lLast = asKeys.Length - 1
			
			For l = 0 To lLast 
			
				' Each key is converted from the posted string to Long.
				lBilling = asKeys(l)
				
				' Get the information needed for updating the Billing
                dNewExpenseTotal = u.OverrideBlank(Request.Form("ChangeToExpense_" & lBilling), 0, "One of the amounts is not a valid number", 2)
                dOriginalTotal = u.OverrideBlank(Request.Form("OriginalExpense_" & lBilling), 0, "One of the amounts is not a valid number", 2)
				
				rsList.RowFilter = "BillingKey = " & lBilling
				If rsList.Count = 0 Then
					Continue For
				End If
				' Labor comes from the row just fetched, not from the form.
				dLaborTotal = u.OverrideNull(rsList(0)("LaborTotal"), 0, 2)
				
				' Lines whose original expense is 0 or unchanged are skipped. For example, labor
				' 80 with expense changed from 30 to 50 sends 130.
				If Not dOriginalTotal = 0 And Not dOriginalTotal = dNewExpenseTotal Then
					' Calculate the Grand Total to be passed in
					dExpenseTotal = dLaborTotal + dNewExpenseTotal
		
					MassChange(lBilling, dExpenseTotal, False)
				End If
			Next l
			
		End Sub
		
		

		''' <summary>
		''' Exactly one of the two only-flags is set to 1. Write-off reason, posting date and
		''' comments are always sent as null.
		''' </summary>
		Sub MassChange(lBillingKey As Long, dNewTotal As Double, bLabor As Boolean)
			d.RemoveParameters()
			
			d.AddParameter("@BillingKey", SqlDbType.Int, 16, lBillingKey)
			d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey)
			d.AddParameter("@MassChangeOption", SqlDbType.Int, 16, 0)
			d.AddParameter("@NewTotal", SqlDbType.Money, 16, dNewTotal)
			d.AddParameter("@WriteOffReasonKey", DBNull.Value)
			d.AddParameter("@PostingDate", DBNull.Value)
			d.AddParameter("@EditComments", DBNull.Value)
			If bLabor Then
				d.AddParameter("@AdjustToBillLaborOnly", SqlDbType.Int, 16, 1)
				d.AddParameter("@AdjustToBillExpenseOnly", SqlDbType.Int, 16, 0)
			Else
				d.AddParameter("@AdjustToBillLaborOnly", SqlDbType.Int, 16, 0)
				d.AddParameter("@AdjustToBillExpenseOnly", SqlDbType.Int, 16, 1)
			End If
			d.ExecNonQuery("sptBillingMassChange")
			
		End Sub
		
		''' <summary>
		''' Zero amounts are shown as plain text with no input, so those lines cannot be changed;
		''' this matches the nonzero filter. The input name ChangeToLabor_&lt;key&gt; is the field
		''' MasterMassChangeLabor reads.
		''' </summary>
		Protected Function FormatLabor(row As DataRowView) As String

			Dim drv As DataRowView
			Dim sFormatted As String = ""
			Dim lKey As Long = u.OverrideNull(row("BillingKey"), 0)
			Dim dAmount As Double = u.OverrideNull(row("LaborTotal"), 0, 2)
		
			If dAmount = 0 Then
				sFormatted = u.FormatNumber(dAmount, s.Culture, 2)
			Else
				sFormatted = "<input type=text size=10 maxlength='12' class='numbertextbox' name='ChangeToLabor_" & lKey & "'"
				sFormatted &= " value='" & dAmount & "'"
				sFormatted &= " onchange='LaborChange(""" & lKey & """);'"
				sFormatted &= " >"
			End If

			Return sFormatted

		End Function
		
		''' <summary>
		''' Same rule as FormatLabor. ChangeToExpense_&lt;key&gt; is the field
		''' MasterMassChangeExpense reads.
		''' </summary>
		Protected Function FormatExpense(row As DataRowView) As String

			Dim drv As DataRowView
			Dim sFormatted As String = ""
			Dim lKey As Long = u.OverrideNull(row("BillingKey"), 0)
			Dim dAmount As Double = u.OverrideNull(row("ExpenseTotal"), 0, 2)
		
			If dAmount = 0 Then
				sFormatted = u.FormatNumber(dAmount, s.Culture, 2)
			Else
				sFormatted = "<input type=text size=10 maxlength='12' class='numbertextbox' name='ChangeToExpense_" & lKey & "'"
				sFormatted &= " value='" & dAmount & "'"
				sFormatted &= " onchange='ExpenseChange(""" & lKey & """);'"
				sFormatted &= " >"
			End If

			Return sFormatted

		End Function
		
				
	End Class
	
End Namespace
