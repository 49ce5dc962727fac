Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls

Namespace Purchasing
Partial Class check_confimprint
	Inherits Framework.ReportPage

	Protected mlCashAccountKey As Long
	Protected mlNextCheckNumber As Long
	Protected mlCheckStyle As Long
	Protected miPostChecks As Short
	Protected msCheckKeys As String = ""
	Protected dvSelected As DataView
	Protected msSessionID As String
	Protected mlNewNextCheckNumber As Long
	Protected msFileName As String = ""
	''' <summary>
	''' This is the number of detail lines per stub page. It is replaced when the check format gives
	''' a grid height.
	''' </summary>
	Private mkMaxDetail As Integer = 17


#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	Private designerPlaceholderDeclaration As System.Object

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

		InitPage("purch_editpayment", "")

		' The value tags the rows inserted into #tPrintPayment and is passed again to
		' sptPaymentPrintConfirm.
		msSessionID = CStr(s.UserKey) & Request.ServerVariables("REMOTE_ADDR")

		mlCashAccountKey = u.OverrideBlank(Request.Form("CashAccountKey"), 0, "")
		mlCheckStyle = u.OverrideBlank(Request.Form("CheckStyle"), 0, "")
		mlNextCheckNumber = u.OverrideBlank(Request.Form("NextCheckNumber"), 0, "The next check number you entered is not a valid number")
		miPostChecks = u.OverrideBlank(Request.Form("PostChecks"), 0, "")
		' On postback, this value comes from the hidden field written below, so it holds the
		' number reserved on the first request.
		mlNewNextCheckNumber = u.OverrideBlank(Request.Form("NewNextCheckNumber"), 0, "")


		' The first request reserves the numbers and prints. The Confirm Printing postback records
		' the result.
		If IsPostBack Then
			'Redirect to Print Reports because we are done
			If ConfirmPrint() Then Response.Redirect("check_selectprint.aspx")
		Else
			'Reserve check numbers
			mlNewNextCheckNumber = ReserveChecks()

			' ReserveChecks returns -1 when a reservation fails. In that case no list, report or
			' confirm button is shown.
			If mlNewNextCheckNumber > 0 Then

				'Get the list of checks to print
				GetConfirmList()

				'Print the checks
				PrintChecks()

				ctlFormButtons.AddButton("Confirm Printing")
				AddSecondButton()

			End If

		End If

		' These hidden fields carry state to the confirm postback, because members are rebuilt on
		' every request.
		AddField("CashAccountKey", CStr(mlCashAccountKey))
		AddField("CheckStyle", CStr(mlCheckStyle))
		AddField("NewNextCheckNumber", CStr(mlNewNextCheckNumber))

		With ctlFormTabs
			.Theme = mlTheme
			.CCSection = Framework.Controls.CCSection.Purchasing
			.AddCrumb("Print Checks", "check_selectprint.aspx")
			.AddCrumb("Confirm Printing", "")
		End With


	End Sub

	''' <summary>
	''' Returns the number after the last check reserved, or -1 on the first failed reservation.
	''' </summary>
	Private Function ReserveChecks() As Long
		'This function tries to reserve the check numbers (one for each payment) before we print the checks.
		'The next check number for the result is then used to print check details
		Dim bPrintStubs As Boolean = False
		Dim sParam As String
		Dim aParams() As String = Request.Form.AllKeys
		Dim lCheckNumber As Long
		Dim lKey As Long
		Dim drFormat As DataRow
		Dim dPageHeight As Double
		Dim sSQL As String
		Dim dvChecks As DataView
		Dim drPaymentRow As DataRowView

		'Determine whether to print pay stubs
		d.RemoveParameters(False)
		d.AddParameter("@CheckFormatKey", mlCheckStyle, 0, 0)
		drFormat = d.ExecuteDataRow("sptCheckFormatGet")
		If d.Populated Then
			bPrintStubs = (u.OverrideNull(drFormat("ShowDetail1"), 0) + u.OverrideNull(drFormat("ShowDetail2"), 0)) > 0
			' For example, a grid height of 3.4 gives Floor(17) = 17 detail lines per page.
			dPageHeight = u.OverrideNull(drFormat("GridHeight"), 0.0)
			'Page Height is the height of the detail grid.  It multiplied by 5 to convert from screen rows to printer lines (1.2" by 1")
			If dPageHeight > 0 Then mkMaxDetail = CInt(Math.Floor(dPageHeight * 5))
		End If

		'First get all the payments (checks) to be printed so we can assing the numbers
		lCheckNumber = mlNextCheckNumber

		For Each sParam In aParams
			' Only keys of the form Print_<number> are collected. Any other key is skipped.
			If Left(sParam, 6) = "Print_" Then
				If Long.TryParse(Mid(sParam, 7), lKey) Then
					msCheckKeys &= lKey & ","
				End If
			End If
		Next

		If Len(msCheckKeys) = 0 Then
			Response.Redirect("check_selectprint.aspx")
		End If

		If Right(msCheckKeys, 1) = "," Then msCheckKeys = Left(msCheckKeys, Len(msCheckKeys) - 1)


		sSQL = "Select * from vPayment Where CompanyKey = " & s.CompanyKey
		sSQL &= " and PaymentKey in (" & msCheckKeys & ")"
		' Numbers are handed out in this vendor and date order.
		sSQL &= " order by VendorID, PaymentDate"

		dvChecks = d.ExecuteDataView(CommandType.Text, sSQL)

		For Each drPaymentRow In dvChecks
			' Each call returns the next free number, which becomes the start for the next
			' payment.
			lCheckNumber = ReserveCheck(drPaymentRow("PaymentKey"), lCheckNumber, bPrintStubs)
			If lCheckNumber = 0 Then
				u.ErrorAdd("The system was unable to reserve these check numbers")
				Return -1
			End If

		Next

		Return lCheckNumber

	End Function

	''' <summary>
	''' Returns the number after the last one this payment uses, or 0 when the start number is
	''' rejected.
	''' </summary>
	Private Function ReserveCheck(ByVal lKey As Long, ByVal lCheckNum As Long, ByVal bPrintStubs As Boolean) As Long
		Dim lCheckNumber As Long
		Dim lReturn As Long
		Dim dvDetails As DataView
		Dim dPages As Double
		Dim lFullPages As Integer

		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", SqlDbType.Int, 16, s.Session("LoggedCompanyKey"), 0, 0)
		d.AddParameter("@PaymentKey", SqlDbType.Int, 16, lKey, 0, 0)
		d.AddParameter("@CheckNumber", SqlDbType.BigInt, ParameterDirection.InputOutput, 64, lCheckNum)

		d.ExecNonQuery("sptPaymentTempAssignNextNumber")
		' A null output becomes 0, which still passes the test below.
		lCheckNumber = u.OverrideNull(d.Parameters("@CheckNumber").Value, 0)

		'Now get additional check numbers if the stubs take up more that one page each
		If lCheckNumber >= 0 Then
			'Determine the stub numbers and recalculate the next number if needed
			If bPrintStubs Then
				d.RemoveParameters(False)
				d.AddParameter("@PaymentKey", lKey, 0, 0)
				dvDetails = d.ExecuteDataView("sptPaymentDetailGetList")
				' With 17 lines per page, 40 lines give 40/17 = 2.35, which exceeds 2 full pages,
				' so 3 numbers are used. 34 lines use exactly 2 numbers.
				If dvDetails.Count > mkMaxDetail Then
					dPages = dvDetails.Count / mkMaxDetail
					lFullPages = CInt(dvDetails.Count \ mkMaxDetail) 'Forces an integer value to be returned
					If dPages > lFullPages Then
						Return lCheckNumber + lFullPages + 1
					Else
						Return lCheckNumber + lFullPages
					End If
				Else
					Return lCheckNumber + 1
				End If
			Else
				Return lCheckNumber + 1
			End If
		Else
			' A return code of -1 means the number already exists. Other codes add no message.
			lReturn = d.ReturnValue
			Select Case lReturn
				Case -1
					AppendError("The check number " & lCheckNum & " already exists. Please select a new starting number")
			End Select
			Return 0
		End If

	End Function

	Private Sub GetConfirmList()

		Dim sSQL As String

		' Sorting by CheckNumberTemp lists the payments in reserved number order.
		sSQL = "Select vPayment.*, 1 as Printed from vPayment Where CompanyKey = " & s.CompanyKey
		sSQL &= " and PaymentKey in (" & msCheckKeys & ")"
		sSQL &= " order by CheckNumberTemp"

		dvSelected = d.ExecuteDataView(CommandType.Text, sSQL)

		SelectList.s = s
		SelectList.Theme = mlTheme
		SelectList.DataSource = dvSelected
		SelectList.DataBind()

	End Sub

	Private Sub PrintChecks()

		If Len(msCheckKeys) > 0 Then
			AddParam("PaymentKeys", msCheckKeys)
			AddParam("CheckStyle", CStr(mlCheckStyle))
			RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.PurchasingPrintChecks, True, Nothing)
		End If

	End Sub

	Function ConfirmPrint() As Boolean
		Dim sParam As String
		Dim aParams() As String
		Dim lKey As Long
		Dim iCount As Long

		iCount = 0

		' The connection stays open because #tPrintPayment exists only for its connection. It must
		' outlive the create, the inserts and the confirm call.
		d.AutoCloseConnection = False

		Try
			CreateTempTable()

			aParams = Request.Form.AllKeys
			For Each sParam In aParams
				If Left(sParam, 8) = "Confirm_" Then
					' A non-numeric suffix throws here. The Catch below then returns False, so
					' there is no redirect.
					lKey = Mid(sParam, 9)
					AddEntry(lKey)

					iCount = iCount + 1

				End If
			Next

			' The confirm procedure runs only when at least one Confirm_ key was posted.
			If iCount > 0 Then UpdateEntries()

			Return True

		Catch ex As System.Exception
			AppendError("There was an error confirming the printed checks. Please try again")
			Return False
		End Try

	End Function

	Function UpdateEntries()

		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
		d.AddParameter("@CashAccountKey", SqlDbType.Int, mlCashAccountKey)
		d.AddParameter("@SessionID", SqlDbType.VarChar, 200, msSessionID, 0, 0)
		d.AddParameter("@PostPayment", SqlDbType.TinyInt, 16, miPostChecks, 0, 0)
		d.AddParameter("@NewNextCheckNumber", SqlDbType.BigInt, mlNewNextCheckNumber)

		d.ExecNonQuery("sptPaymentPrintConfirm")

		If d.ReturnValue < 0 Then
			Select Case d.ReturnValue
				Case -1
					AppendError("Some of the checks have no check numbers preassigned and could not be assigned. No check number have been assigned.")
				Case -2
					AppendError("Some of the checks could not be printed because they would cause duplicate check numbers. No check number have been assigned.")
				Case Else
					'we got some error. Add an error message and exit
					AppendError("There was an error assigning check numbers. Please try again")
			End Select
		End If

	End Function

	Sub AddEntry(ByVal PaymentKey As Long)

		d.RemoveParameters(False)
		d.ExecNonQuery(CommandType.Text, "insert #tPrintPayment values (" & PaymentKey & ", '" & msSessionID & "')", True)

	End Sub

	Sub CreateTempTable()

		d.RemoveParameters(False)
		d.ExecNonQuery(CommandType.Text, "create table #tPrintPayment (PaymentKey int, SessionID varchar(200))", True)
		d.ExecNonQuery(CommandType.Text, "truncate table #tPrintPayment", True)

	End Sub


End Class
End Namespace
