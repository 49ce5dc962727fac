' Edits the expense (general ledger) distribution lines of one vendor payment and runs the
' payment's post, unpost and void actions. Page_Load reads the payment and detail keys and loads
' the payment header through GetCheckInfo. On a first request it loads either defaults (ClearForm)
' or the stored line (GetData). On a postback it reads the submitted form (ReadForm) and
' dispatches on the command button to Insert, Update, Delete, Post, Unpost or Void. It then
' rebinds the detail grid and builds tabs, actions and buttons from the header state. All methods
' share the page's module fields; ClearForm and Exclude1099Only depend on GetCheckInfo having
' filled the header totals and posted flag first.
Namespace Purchasing
Partial Public Class check_expense
	Inherits GALTEVIO.Framework.Page

	''' <summary>
	''' Detail line being edited; zero means a new line, and Page_Load chooses add mode from that.
	''' </summary>
	Protected mlPaymentDetailKey As Long
	Protected mlPaymentKey As Long
	Protected mlGLAccountKey As Long
	Protected mlClassKey As Long
	Protected mlVoucherKey As Long
	Protected msDescription As String
	Protected mdQuantity As Double
	Protected mcUnitAmount As Double
	Protected mcDiscAmount As Double
	Protected mcAmount As Double
	''' <summary>
	''' Portion of mcAmount excluded from 1099 reporting; ValidateForm keeps it between zero and
	''' mcAmount on the same sign side.
	''' </summary>
	Protected mcExclude1099 As Double
	Protected mlSalesTaxKey As Long
	''' <summary>
	''' Header values filled by GetCheckInfo; ClearForm derives the default amount of a new line
	''' from these three totals.
	''' </summary>
	Protected mcPaymentAmount As Double
	''' <summary>
	''' 1 when the payment is posted; it selects the Post or Unpost action and, with
	''' Exclude1099Only, limits editing to the 1099 exclusion.
	''' </summary>
	Protected miPosted As Short
	Protected mcVoucherTotal As Double
	Protected mcGLTotal As Double
	Protected msClassID As String
	Protected msHeaderClassID As String
	Protected msExpenseAccountNumber As String
	''' <summary>
	''' Nonzero once the payment has been voided; it hides the Void action and the standard edit
	''' buttons.
	''' </summary>
	Protected mlVoidPaymentKey As Long
	Protected msCheckNumber As String
	Protected mlVendorKey As Long
	Protected msVendorID As String
	Protected mlOfficeKey As Long
	Protected mlDepartmentKey As Long

	Protected PageList As GALTEVIO.Framework.Controls.DataGrid
	Protected tblDetail As System.Web.UI.HtmlControls.HtmlTable
	Protected msOfficeName As String
	Protected msDepartmentName As String

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	'NOTE: The following procedure is required by the Web Form Designer
	'It can be modified using the Web Form Designer.
	'Do not modify it using the code editor.
	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		InitPage("purch_editpayment")

		' Get the current check
		mlPaymentKey = u.OverrideBlank(QS("PaymentKey"), 0)
		mlPaymentDetailKey = u.OverrideBlank(QS("PaymentDetailKey"), 0)
		' Points back to this page for the same payment without a detail key, so Cancel reopens it
		' in add mode.
		msListingPage = u.BuildLink("check_expense.aspx", "PaymentKey=" & mlPaymentKey)
		' Must run before ClearForm and Exclude1099Only, which read the header totals, header
		' class and posted flag it sets.
		GetCheckInfo()

		' Handle Events
		If IsPostBack = False Then
			If mlPaymentDetailKey = 0 Then
				' Load controls with default database values for an "add" operation
				ClearForm()
				mbAddMode = True
			Else
				' Load the controls with database values
				GetData()
				mbAddMode = False
			End If
		Else
			' Restores the keys and AddMode from the hidden fields written at the end of the
			' previous request, so the mode survives the postback.
			ReadForm()

			Select Case msCommandButton

				Case "Save"
					If mbAddMode Then
						Insert()
					Else
						Update()
					End If

					' refreshing amount on new screen
					GetCheckInfo()

					' GetCheckInfo is re-run first so the cleared form's default amount reflects
					' the line just saved; for example, payment 1000, vouchers 600 and GL lines
					' now 300 default the next line to 100.
					If u.ErrorCount = 0 Then ClearForm() : mbAddMode = True

				Case "New"
					ClearForm()
					mbAddMode = True

				Case "Cancel"
					Cancel()

				Case "Delete"
					' Refresh the check info (since we delete values this will update the prepayment number and 
					' available values.
					Delete()
					' Re-reading the header after the delete raises the remaining balance that
					' ClearForm offers for the next line.
					GetCheckInfo()

					If u.ErrorCount = 0 Then ClearForm() : mbAddMode = True

				Case "Post"
					' The permission is checked here as well as when the Post action is shown,
					' because a posted command value does not depend on the action being visible.
					If u.ErrorCount = 0 And s.Right("gl_postpayment") = True Then Post()

				Case "Unpost"
					If s.Right("gl_postpayment") = True Then Unpost()

				Case "Void"
					If u.ErrorCount = 0 Then [Void]()
				' Any other command value is treated as a save of the existing line, followed by
				' the same header refresh as Save.
				Case Else
					Update()

					' refreshing amount on new screen
					GetCheckInfo()

			End Select
		End If

		' Focus goes to the account field only when the line is fully editable, not in the posted
		' 1099-only case.
		If Exclude1099Only() = 0 Then
			SetFocus("ExpenseAccountNumber")
		End If

		' Fill the grid
		d.RemoveParameters()
		d.AddParameter("@PaymentKey", SqlDbType.Int, mlPaymentKey)
		PageList.DataSource = d.ExecuteDataView("sptPaymentDetailGetGLList")
		PageList.s = s
		PageList.Theme = mlTheme
		' The detail table is hidden when the grid query returns no rows.
		tblDetail.Visible = d.Populated

		PageList.DataBind()

		' Set DropDowns
		With ctlFormTabs
			.Theme = CShort(mlTheme)
			.CCSection = GALTEVIO.Framework.Controls.CCSection.Purchasing
			.AddCrumb("Edit Payment", "")
			.AddTab("Check Info", u.BuildLink("check_header.aspx", "PaymentKey=" & mlPaymentKey), 80)
			.AddTab("Apply to Invoices", u.BuildLink("check_voucher.aspx", "PaymentKey=" & mlPaymentKey), 80)
			.AddSelectedTab("Apply to Expenses", 80)
			' The action offered follows miPosted after any Post or Unpost earlier in this
			' request, since both of those set it.
			If s.Right("gl_postpayment") = True Then
				If miPosted = 1 Then
					.AddAction("Unpost", "Submit('Unpost');", "#")
				Else
					.AddAction("Post", "Submit('Post');", "#")
				End If
			End If
			If mlVoidPaymentKey = 0 Then
				.AddAction("Void", "Submit('Void');", "#")
			End If
		End With

		' Unposted, unvoided payments get the normal buttons for the current mode. Otherwise
		' buttons appear only in the 1099-only case; for example, a voided but unposted payment
		' gets none.
		If miPosted = 0 And mlVoidPaymentKey = 0 Then
			ctlFormButtons.AddStandardButtons(mbAddMode)
			AddSecondButton()
		Else
			If Exclude1099Only() = 1 Then
				ctlFormButtons.AddStandardButtons(True)
				AddSecondButton()
			End If
		End If

		' Create hidden input 
		AddField("AddMode", mbAddMode)
		AddField("PaymentDetailKey", mlPaymentDetailKey)
		AddField("PaymentKey", mlPaymentKey)

	End Sub

	''' <summary>
	''' Returns 1 only when the payment is posted, the user holds the purch_editpayment right and an
	''' existing line is being edited. In that case ValidateForm skips the account, class, office
	''' and department checks and Update writes only the exclusion amount.
	''' </summary>
	Protected Function Exclude1099Only() As Integer
		Exclude1099Only = 0

		'[Only visible when posted...]
		If miPosted = 1 Then
			'...[and the user's security profile allows editing of Posted checks...]
			If s.Right("purch_editpayment") Then
				'...[and in an Edit Transaction, not Add New Transaction]
				If mbAddMode = False Then
					Exclude1099Only = 1
				End If
			End If
		End If
	End Function

	''' <summary>
	''' Changes only the Exclude1099 column of one detail row with a parameterized text command,
	''' leaving the posted amounts untouched.
	''' </summary>
	Private Sub UpdateExclude1099(ByVal PaymentDetailKey As Long, ByVal Exclude1099Amount As Double)
		d.RemoveParameters()
		d.AddParameter("@Exclude1099", SqlDbType.Money, 16, Exclude1099Amount)
		d.AddParameter("@PaymentDetailKey", SqlDbType.Int, 16, PaymentDetailKey)
		Dim sSQL As String = "Update tPaymentDetail " _
		  & "Set Exclude1099 = @Exclude1099" _
		  & " where PaymentDetailKey = @PaymentDetailKey"
		d.ExecNonQuery(CommandType.Text, sSQL, True)
	End Sub

#Region " Form Functions "

	Private Sub ClearForm()
		' Set local fields to default values
		mlOfficeKey = 0
		mlDepartmentKey = 0

		mlPaymentDetailKey = 0
		' New lines start with the vendor's default payable account and the header's class.
		msExpenseAccountNumber = f.DefaultAccountNumber(s.CompanyKey, GALTEVIO.Framework.DefaultAccountType.AccountPayable, mlVendorKey, 0)
		msClassID = msHeaderClassID
		mlVoucherKey = 0
		msDescription = Nothing
		mdQuantity = 0
		mcUnitAmount = 0
		mcDiscAmount = 0
		' Defaults the new line to the unapplied remainder of the payment, so accepting it fully
		' applies the check; the result is negative when the payment is already overapplied.
		mcAmount = mcPaymentAmount - mcGLTotal - mcVoucherTotal
		mcExclude1099 = 0
		mlSalesTaxKey = 0
		msOfficeName = ""
		msDepartmentName = ""
	End Sub

	Private Sub ReadForm()
		' Read submitted values into local fields
		GetButton("Save", "CommandButton")
		mlOfficeKey = u.OverrideBlank(Request.Form("OfficeKey"), 0)
		mlDepartmentKey = u.OverrideBlank(Request.Form("DepartmentKey"), 0)
		msOfficeName = u.OverrideBlank(Request.Form("OfficeName"), "")
		msDepartmentName = u.OverrideBlank(Request.Form("DepartmentName"), "")
		' Mode comes from the hidden field, not from the detail key, so a failed insert stays in
		' add mode.
		mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False)
		mlPaymentDetailKey = u.OverrideBlank(Request.Form("PaymentDetailKey"), 0)
		mlPaymentKey = u.OverrideBlank(Request.Form("PaymentKey"), 0)
		msExpenseAccountNumber = u.OverrideBlank(Request.Form("ExpenseAccountNumber"))
		msClassID = u.OverrideBlank(Request.Form("ClassID"))
		msDescription = u.OverrideBlank(Request.Form("Description"), "")
		mdQuantity = u.OverrideBlank(Request.Form("Quantity"), 0.0, "The quantity is not a valid number", 2)
		mcUnitAmount = u.OverrideBlank(Request.Form("UnitAmount"), 0.0, "The unit amount is not a valid number", 2)
		mcDiscAmount = u.OverrideBlank(Request.Form("DiscAmount"), 0.0, "The discount amount is not a valid number", 2)
		mcAmount = u.OverrideBlank(Request.Form("Amount"), 0.0, "The amount to pay is not a valid number", 2)
		mcExclude1099 = u.OverrideBlank(Request.Form("Exclude1099"), 0.0, "The amount to exclude is not a valid number", 2)
		mlSalesTaxKey = u.OverrideBlank(Request.Form("SalesTaxKey"), 0)
	End Sub

	Private Function ValidateForm() As [Boolean]
		' Validates form data. If ok, returns true. If errors, adds messages to ErrorMessage and returns false
		' Important: If you want development environment to catch errors, don't call appenderror() within a Try block

		If Exclude1099Only() = 0 Then
			' Check for values and add errors for required fields
			If s.RequireOffices = True Then
				If mlOfficeKey = 0 Then u.ErrorAdd("An Office is required")
			End If
			If s.RequireDepartments = True Then
				If mlDepartmentKey = 0 Then u.ErrorAdd("A Department is required")
			End If
			' A blank account is an error only when the company requires accounts. A given account
			' must resolve to a nonzero key, which Insert and Update then send.
			If msExpenseAccountNumber.Length = 0 Then
				If s.RequireGLAccounts = True Then u.ErrorAdd("An expense account number is required")
			Else
				mlGLAccountKey = f.ValidGLAccount(s.CompanyKey, msExpenseAccountNumber, 0)
				If mlGLAccountKey = 0 Then u.ErrorAdd("The expense account specified is invalid")
			End If
			' Class is checked the same way as the account: resolved when given, required only by
			' setting.
			If msClassID.Length > 0 Then
				mlClassKey = f.ValidClassID(s.CompanyKey, msClassID)
				If mlClassKey = 0 Then u.ErrorAdd("The class ID is invalid")
			Else
				If s.RequireClasses = True Then u.ErrorAdd("A Class is required")
			End If
		End If

		' Runs even in the 1099-only case, so the exclusion is always checked against the line
		' amount.
		If mcExclude1099 <> 0 Then
			' For a positive amount the exclusion must lie in 0..amount; for zero or negative, in
			' amount..0. With amount 500, 200 passes and 600 or -10 fails; with amount -300, -100
			' passes and -400 or 50 fails.
			If ((mcAmount > 0 And (mcExclude1099 < 0 Or mcExclude1099 > mcAmount)) Or (mcAmount <= 0 And (mcExclude1099 > 0 Or mcExclude1099 < mcAmount))) Then
				u.ErrorAdd("The amount excluded from the 1099 is invalid")
			End If
		End If

		' Counts every error on the page, including number-format errors raised while ReadForm
		' parsed the amounts.
		If u.ErrorCount > 0 Then
			ValidateForm = False
		Else
			ValidateForm = True
		End If

	End Function

	Private Sub Cancel()
		' Go back to the Listing without updating or inserting
		Response.Redirect(msListingPage)
	End Sub

	Private Sub GetData()
		' Fill in local fields with database values for the record
		d.RemoveParameters()
		d.AddParameter("@PaymentDetailKey", SqlDbType.Int, 16, mlPaymentDetailKey)
		' When no row is found the form falls back to ClearForm defaults, keeping the key
		' requested.
		row = d.ExecuteDataRow("sptPaymentDetailGet")

		If d.Populated = True Then
			mlPaymentDetailKey = u.OverrideNull(row("PaymentDetailKey"), 0)
			mlPaymentKey = u.OverrideNull(row("PaymentKey"), 0)
			msExpenseAccountNumber = u.OverrideNull(row("AccountNumber"))
			msClassID = u.OverrideNull(row("ClassID"))
			msDescription = u.OverrideNull(row("Description"), "")
			mdQuantity = u.OverrideNull(row("Quantity"), 0.0, 2)
			mcUnitAmount = u.OverrideNull(row("UnitAmount"), 0.0, 2)
			mcDiscAmount = u.OverrideNull(row("DiscAmount"), 0.0, 2)
			mcAmount = u.OverrideNull(row("Amount"), 0.0, 2)
			mcExclude1099 = u.OverrideNull(row("Exclude1099"), 0.0, 2)
			mlOfficeKey = u.OverrideNull(row("OfficeKey"), 0)
			mlDepartmentKey = u.OverrideNull(row("DepartmentKey"), 0)
			mlSalesTaxKey = u.OverrideNull(row("SalesTaxKey"), 0)
			msOfficeName = u.OverrideNull(row("OfficeName"), "")
			msDepartmentName = u.OverrideNull(row("DepartmentName"), "")
		Else
			' Not found; set default values
			ClearForm()
		End If
	End Sub

	Protected Function OfficeDD() As String
		Return f.GetOfficeDD(s.CompanyKey, 1, "", mlOfficeKey)
	End Function

	Protected Function DepartmentDD() As String
		Return f.GetDepartmentDD(s.CompanyKey, 1, "", mlDepartmentKey)
	End Function

	Protected Function SalesTaxDD() As String
		Return f.GetSalesTaxDD(s.CompanyKey, 1, "", mlSalesTaxKey)
	End Function

	Private Sub Update()
		' Validate and Update database record
		If ValidateForm() = False Then Exit Sub

		' A posted line bypasses the update procedure entirely; only the exclusion is saved, and
		' no Updated notice is given.
		If Exclude1099Only() = 1 Then
			UpdateExclude1099(mlPaymentDetailKey, mcExclude1099)

		Else
			d.RemoveParameters()
			d.AddParameter("@PaymentDetailKey", SqlDbType.Int, 16, u.DBValue(mlPaymentDetailKey))
			d.AddParameter("@PaymentKey", SqlDbType.Int, 16, u.DBValue(mlPaymentKey))
			d.AddParameter("@GLAccountKey", SqlDbType.Int, 16, u.DBValue(mlGLAccountKey))
			d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(mlClassKey, 0))
			' Expense lines are sent with no voucher on both update and insert.
			d.AddParameter("@VoucherKey", SqlDbType.Int, 16, DBNull.Value)
			d.AddParameter("@Description", SqlDbType.VarChar, 500, u.DBValue(msDescription))
			d.AddParameter("@Quantity", SqlDbType.Decimal, 16, u.DBValue(mdQuantity))
			d.AddParameter("@UnitAmount", SqlDbType.Money, 16, u.DBValue(mcUnitAmount))
			d.AddParameter("@DiscAmount", SqlDbType.Money, 16, u.DBValue(mcDiscAmount))
			d.AddParameter("@Amount", SqlDbType.Money, 16, u.DBValue(mcAmount))
			d.AddParameter("@Exclude1099", SqlDbType.Money, 16, u.DBValue(mcExclude1099))
			d.AddParameter("@OfficeKey", u.DBValue(mlOfficeKey, 0))
			d.AddParameter("@DepartmentKey", u.DBValue(mlDepartmentKey, 0))
			d.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, u.DBValue(mlSalesTaxKey))

			d.ExecNonQuery("sptPaymentDetailUpdate")

			' Non-negative means success; -2 and -1 are the two overapplication refusals. Other
			' negative codes add no message.
			Select Case d.ReturnValue
				Case Is >= 0
					ctlFormButtons.Updated()
				Case -2
					u.ErrorAdd("This item will overapply the payment")
				Case -1
					u.ErrorAdd("You can not apply more than the total amount of the invoice")
			End Select
		End If
	End Sub

	Private Sub Insert()
		' Validate and insert a new database record

		If ValidateForm() = False Then Exit Sub

		d.RemoveParameters()
		d.AddParameter("@PaymentKey", SqlDbType.Int, 16, u.DBValue(mlPaymentKey))
		d.AddParameter("@GLAccountKey", SqlDbType.Int, 16, u.DBValue(mlGLAccountKey))
		d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(mlClassKey, 0))
		d.AddParameter("@VoucherKey", SqlDbType.Int, 16, DBNull.Value)
		d.AddParameter("@Description", SqlDbType.VarChar, 500, u.DBValue(msDescription))
		d.AddParameter("@Quantity", SqlDbType.Decimal, 16, u.DBValue(mdQuantity))
		d.AddParameter("@UnitAmount", SqlDbType.Money, 16, u.DBValue(mcUnitAmount))
		d.AddParameter("@DiscAmount", SqlDbType.Money, 16, u.DBValue(mcDiscAmount))
		d.AddParameter("@Amount", SqlDbType.Money, 16, u.DBValue(mcAmount))
		d.AddParameter("@Exclude1099", SqlDbType.Money, 16, u.DBValue(mcExclude1099))
		' Marks the line as a regular expense, not a prepayment, and leaves the overapply check
		' enabled.
		d.AddParameter("@Prepay", SqlDbType.TinyInt, 16, 0)
		d.AddParameter("@NoOverApplyCheck", 0)
		d.AddParameter("@OfficeKey", u.DBValue(mlOfficeKey, 0))
		d.AddParameter("@DepartmentKey", u.DBValue(mlDepartmentKey, 0))
		d.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, u.DBValue(mlSalesTaxKey))
		d.AddIdentity("@oIdentity")
		d.ExecNonQuery("sptPaymentDetailInsert")

		' The return code is read only when the call itself raised no errors.
		If d.ErrorCount = 0 Then
			Select Case d.ReturnValue
				Case Is >= 0
					ctlFormButtons.Added()
				Case -2
					u.ErrorAdd("This item will overapply the payment")
				Case -1
					u.ErrorAdd("You can not apply more than the total amount of the invoice")
				Case Else
					u.ErrorAdd("The system was not able to apply some of the amounts")
			End Select
		End If
	End Sub

	Private Sub Delete()
		' Delete the database record
		d.RemoveParameters()
		d.AddParameter("@PaymentDetailKey", SqlDbType.Int, 16, mlPaymentDetailKey)
		d.ExecNonQuery("sptPaymentDetailDelete")

		' Any negative return reports a single generic message; the key is not cleared here, but
		' Page_Load resets the form only if no error was recorded.
		If d.ReturnValue < 0 Then u.ErrorAdd("Some of the values could not be unapplied")
	End Sub

#End Region

#Region " Check Utility Functions "

	Private Sub GetCheckInfo()
		d.RemoveParameters()
		d.AddParameter("@PaymentKey", SqlDbType.Int, 16, mlPaymentKey)
		row = d.ExecuteDataRow("sptPaymentGet")

		' If the payment row is missing, every header field keeps its default of zero or Nothing
		' for this request.
		If d.Populated = True Then
			mcPaymentAmount = u.OverrideNull(row("PaymentAmount"), 0.0, 2)
			miPosted = CShort(u.OverrideNull(row("Posted"), 0))
			mlVoidPaymentKey = u.OverrideNull(row("VoidPaymentKey"), 0)
			mcVoucherTotal = u.OverrideNull(row("VoucherTotal"), 0.0, 2)
			mcGLTotal = u.OverrideNull(row("GLTotal"), 0.0, 2)
			msHeaderClassID = u.OverrideNull(row("ClassID"))
			msCheckNumber = u.OverrideNull(row("CheckNumber"))
			msVendorID = u.OverrideNull(row("VendorID"))
			mlVendorKey = u.OverrideNull(row("VendorKey"), 0)
		End If
	End Sub

	Private Sub Post()
		d.RemoveParameters()
		d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
		d.AddParameter("@PaymentKey", SqlDbType.Int, mlPaymentKey)
		d.ExecNonQuery("spGLPostPayment")

		' -1000 sends the user to the payment header page. Any other negative code is turned into
		' a message using the GL closed date from session.
		If d.ReturnValue < 0 Then
			Select Case d.ReturnValue
				Case -1000
					Response.Redirect(u.BuildLink("check_header.aspx", "PaymentKey=" & mlPaymentKey))
				Case Else
					AppendError(f.GetPostingErrorMessage("PAYMENT", CInt(d.ReturnValue), s.Session("GL_GLClosedDate")))
			End Select
		Else
			' Setting the flag now makes the same request show Unpost and hide the edit buttons.
			miPosted = 1
		End If
	End Sub

	Private Sub Unpost()
		d.RemoveParameters()
		d.AddParameter("@PaymentKey", SqlDbType.Int, mlPaymentKey)
		d.AddParameter("@UserKey", s.UserKey)
		d.ExecNonQuery("spGLUnPostPayment")

		' Each known negative code gets its own message; an unlisted negative code adds none and
		' leaves the payment posted.
		If d.ReturnValue < 0 Then
			Select Case d.ReturnValue
				Case -1
					AppendError("This payment can not be unposted because its payment date is before the GL closing date of " & s.Session("GL_GLClosedDate"))
				Case -2
					AppendError("You must first delete the voided transaction before unposting this payment")
				Case -3
					AppendError("This payment has already been cleared in the ledger. You must open the reconciliation before unposting it")
				Case -4
					AppendError("This payment cannot be unposted because it has been applied as a prepayment")
			End Select
		Else
			' Only a successful unpost is logged, with the check number and vendor ID read by
			' GetCheckInfo.
			f.LogEvent(s, "Payment", mlPaymentKey, "Unposted", 0, "Payment " & msCheckNumber & " was unposted", msCheckNumber, msVendorID, 0)
			miPosted = 0
		End If
	End Sub

	Private Sub [Void]()
		d.RemoveParameters()
		d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
		d.AddParameter("@PaymentKey", SqlDbType.Int, mlPaymentKey)
		' The void is dated today, sent as a short date string.
		d.AddParameter("@VoidDate", SqlDbType.SmallDateTime, Now.ToShortDateString())
		d.ExecNonQuery("sptPaymentVoid")

		If d.ReturnValue < 0 Then
			Select Case d.ReturnValue
				Case -1
					AppendError("This payment can not be voided because the void date (today) is before the GL closing date of " & s.Session("GL_GLClosedDate"))
				Case -2
					AppendError("This vendor invoice can not be voided because a payment already exists with the ID of " & msCheckNumber & " VOID")
				Case -99
					AppendError("The payment could not be voided")
			End Select
		Else
			f.LogEvent(s, "Payment", mlPaymentKey, "Void", 0, "Payment " & msCheckNumber & " was voided", msCheckNumber, msVendorID, 0)
			' A non-negative return is used as the payment key for the redirect to the header page
			' after voiding.
			mlPaymentKey = d.ReturnValue
			Response.Redirect(u.BuildLink("check_header.aspx", "PaymentKey=" & mlPaymentKey))
		End If
	End Sub

#End Region

End Class
End Namespace
