' Edits the labor time entries of one invoice line. On a postback it either saves the billed hours
' and rates that were edited or removes the checked entries, and then it lists the line's labor
' rows again. Each change is staged in a #tInvoiceLineTime temp table, one row per entry, and then
' applied by a single stored procedure. The calls must run in order: CreateTempTable, then
' InsertTempTable for each row, then UpdateTimeMultiple. CreateTempTable leaves the connection
' open so the temp table survives until UpdateTimeMultiple, which closes it again on every path.
Namespace Billing
Public Class invoice_line_labor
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

	Dim dv As DataView
	Dim r As DataRowView
	''' <summary>
	''' Default list order, replaced on postback by the hidden _sort field and written back out at
	''' the end of Page_Load so the order persists.
	''' </summary>
	Dim msSort As String = "WorkDate"

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

	Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim sBilledHours As String
		Dim sBilledRate As String

		InitPage("billingeditinvoice", "")

		' A missing key becomes 0. With no invoice the user goes to the invoice list, and with no
		' line the user goes to the invoice header.
		mlInvoiceKey = Util.OverrideBlank(QS("InvoiceKey"), 0)
		mlInvoiceLineKey = Util.OverrideBlank(QS("InvoiceLineKey"), 0)
		If mlInvoiceKey = 0 Then
			Response.Redirect("invoice.aspx")
		End If
		If mlInvoiceLineKey = 0 Then
			Response.Redirect(Util.BuildLink("Invoice_header.aspx", "InvoiceKey=" & mlInvoiceKey))
		End If

		' Runs before the postback handling so that msInvoiceNumber is filled for the breadcrumb
		' even when a save fails.
		GetLineInfo()

		If IsPostBack Then
			GetButton("Save", "CommandButton")

			msSort = Util.OverrideBlank(Request.Form("_sort"))

			If msCommandButton = "Save" Then

				'validate
				db.RemoveParameters()
				db.AddParameter("@InvoiceLineKey", SqlDbType.Int, mlInvoiceLineKey)
				' The labor rows are read again so that form field names are built from the same
				' TimeKeys that were rendered.
				dv = db.ExecuteDataView("sptInvoiceLineGetLabor")

				' The validation pass stops at the first bad row with a single error, so nothing
				' is staged. Only negative values are rejected, so 0 passes.
				For Each r In dv
					' Field names carry the key without braces or dashes. For example,
					' 00112233-4455-6677-8899-aabbccddeeff becomes
					' BilledHours_00112233445566778899aabbccddeeff.
					sBilledHours = Util.OverrideBlank(Request.Form("BilledHours_" & FixKey(r("TimeKey"))))
					sBilledRate = Util.OverrideBlank(Request.Form("BilledRate_" & FixKey(r("TimeKey"))))

					If IsNumeric(sBilledHours) And IsNumeric(sBilledRate) Then
						If sBilledHours < 0 Or sBilledRate < 0 Then
							Util.ErrorAdd("All Hours and Rates must be greater than 0")
							Exit For
						End If
					Else
						Util.ErrorAdd("One of the applied amounts was not numeric")
						Exit For
					End If
				Next

				'save
				If Util.ErrorCount = 0 Then

					CreateTempTable()

					' The staging pass stops as soon as InsertTempTable reports a failed insert.
					For Each r In dv
						sBilledHours = Util.OverrideBlank(Request.Form("BilledHours_" & FixKey(r("TimeKey"))))
						sBilledRate = Util.OverrideBlank(Request.Form("BilledRate_" & FixKey(r("TimeKey"))))

						If sBilledHours >= 0 And sBilledRate >= 0 Then
							InsertTempTable("Update", r("TimeKey"), sBilledHours, sBilledRate, Util.OverrideNull(r("ProjectKey"), 0))
							If Util.ErrorCount > 0 Then
								Exit For
							End If
						End If
					Next

					' Called even after a staging error, because it must reset
					' AutoCloseConnection. It applies nothing when errors exist.
					UpdateTimeMultiple()

					If Util.ErrorCount = 0 Then
						ctlFormButtons.Updated()
					End If
				End If
			End If

			If msCommandButton = "Remove Selected" Then

				db.RemoveParameters()
				db.AddParameter("@InvoiceLineKey", SqlDbType.Int, mlInvoiceLineKey)
				dv = db.ExecuteDataView("sptInvoiceLineGetLabor")

				CreateTempTable()

				For Each r In dv
					' A checked box CHK_<key> with a value above 0 stages a Delete row with zero
					' hours and rate.
					If Util.OverrideBlank(Request.Form("CHK_" & FixKey(r("TimeKey"))), 0) > 0 Then
						InsertTempTable("Delete", r("TimeKey"), 0, 0, Util.OverrideNull(r("ProjectKey"), 0))
						If Util.ErrorCount > 0 Then
							Exit For
						End If
					End If
				Next

				UpdateTimeMultiple()
			End If
		End If

		Dim sKeys As String = ""

		db.RemoveParameters()
		db.AddParameter("@InvoiceLineKey", SqlDbType.Int, mlInvoiceLineKey)
		' Reloaded after any change so the list shows what was actually applied.
		dv = db.ExecuteDataView("sptInvoiceLineGetLabor")

		For Each r In dv
			' Builds a pipe-separated key list for the page's script, and the trailing pipe is
			' trimmed. Two rows give "a|b", and no rows give "".
			sKeys &= FixKey(r("TimeKey")) & "|"
		Next

		If sKeys.Length > 0 Then
			sKeys = Left(sKeys, sKeys.Length - 1)
		End If

		PageList.s = s
		PageList.Theme = mlTheme
		PageList.DataSource = dv
		PageList.Sort = msSort
		PageList.DataBind()

		' Populated reflects the labor query just run, so buttons appear only when the line has
		' labor rows.
		If db.Populated Then

			ctlFormButtons.AddStandardButtons(True)
			ctlFormButtons.AddButton("Remove Selected")
			AddSecondButton()

		End If

		' Tabs
		With ctlFormTabs
			.Theme = mlTheme
			.CCSection = Framework.Controls.CCSection.Billing

			.AddCrumb("Invoices", msListingPage)
			.AddCrumb("Edit Invoice (" & msInvoiceNumber & ")", Util.BuildLink("invoice_line.aspx", "InvoiceKey=" & mlInvoiceKey & "&InvoiceLineKey=" & mlInvoiceLineKey))
			.AddCrumb("Edit Line Details", "")

			.AddSelectedTab("Labor")
			.AddTab("Expenses", Util.BuildLink("invoice_line_expense.aspx", "InvoiceKey=" & mlInvoiceKey & "&InvoiceLineKey=" & mlInvoiceLineKey))
		End With

		AddField("InvoiceKey", mlInvoiceKey)
		AddField("InvoiceLineKey", mlInvoiceLineKey)
		AddField("Keys", sKeys)
		AddField("_sort", msSort)

		AddScript("calc", "calc();")

	End Sub

	Private Function GetLineInfo()
		Dim r As DataRow

		db.RemoveParameters()
		' If no row comes back, the line fields keep their defaults.
		db.AddParameter("@InvoiceLineKey", mlInvoiceLineKey)
		r = db.ExecuteDataRow("sptInvoiceLineGet")

		If db.Populated Then
			msSubject = r("LineSubject")
			mdLaborAmount = r("LaborAmount")
			mdExpenseAmount = r("ExpenseAmount")
			msInvoiceNumber = Util.OverrideNull(r("InvoiceNumber"))
			mlProjectKey = Util.OverrideNull(r("ProjectKey"), 0)

		End If

	End Function

	Private Sub CreateTempTable()
		Dim sSQL As String

		sSQL = "CREATE TABLE #tInvoiceLineTime ( "
		sSQL &= "Action INT NULL "
		sSQL &= ",TimeKey uniqueidentifier NULL "
		sSQL &= ",BilledHours decimal(24,4) NULL "
		sSQL &= ",BilledRate money NULL "
		sSQL &= ",ProjectKey int NULL "
		sSQL &= " )"

		' The temp table exists only on this connection, so the connection must stay open for the
		' inserts and the stored procedure. A failure to create the table is ignored without
		' adding an error.
		db.AutoCloseConnection = False
		db.RemoveParameters()

		Try
			db.ExecNonQuery(CommandType.Text, sSQL, True)
		Catch ex As Exception

		End Try

	End Sub

	Private Sub InsertTempTable(ByVal sAction As String, ByVal TimeKey As Guid, ByVal BilledHours As Double, ByVal BilledRate As Double, ByVal ProjectKey As Long)
		Dim sSQL As String
		Dim sParam As String

		sSQL = "INSERT #tInvoiceLineTime (Action, TimeKey, BilledHours, BilledRate, ProjectKey ) "

		' Action is 1 for "Update" and 0 for any other value.
		If sAction = "Update" Then
			sParam = "1"
		Else
			sParam = "0"
		End If

		sSQL &= " VALUES ( " & sParam & " "
		sSQL &= " , '" & TimeKey.ToString & "' "
		' Invariant culture keeps a period as the decimal separator in the SQL text, so 7.5 is
		' written as 7.5 and not 7,5 under a comma culture.
		sSQL &= " , " & BilledHours.ToString(System.Globalization.CultureInfo.InvariantCulture)
		sSQL &= " , " & BilledRate.ToString(System.Globalization.CultureInfo.InvariantCulture)
		sSQL &= " , " & ProjectKey
		sSQL &= " ) "

		db.RemoveParameters()

		Try
			db.ExecNonQuery(CommandType.Text, sSQL, True)
		Catch ex As Exception
			Util.ErrorAdd("There was an error updating time entries, try again")
		End Try

	End Sub

	Private Sub UpdateTimeMultiple()

		' A row that could not be staged stops the whole change, so no part of it is applied.
		If Util.ErrorCount > 0 Then
			db.AutoCloseConnection = True
			Exit Sub
		End If

		db.RemoveParameters()
		db.AddParameter("@InvoiceLineKey", SqlDbType.Int, mlInvoiceLineKey)
		db.ExecNonQuery("sptInvoiceLineUpdateTimeMultiple")

		' Each known negative return code maps to its own message, and any other negative code
		' gets a generic one. A return of zero or more counts as success.
		If db.ReturnValue < 0 Then
			Select Case db.ReturnValue
				Case -301
					Util.ErrorAdd("Modifying the lines in this manner will cause the invoice to be overpaid")
				Case -201
					Util.ErrorAdd("Modifying the lines in this manner will cause an overapplied Advance Billing")
				Case -101
					Util.ErrorAdd("You can not make this a positive invoice when the invoices is applied as a credit")
				Case -100
					Util.ErrorAdd("Modifying the lines in this manner will cause an overapplied credit")
				Case -1
					Util.ErrorAdd("There was an error updating time entries, try again")
				Case Else
					Util.ErrorAdd("An unexpected error occurred, try again.")
			End Select
		End If

		db.AutoCloseConnection = True

	End Sub

	Protected Function FixKey(ByVal gKey As Guid) As String
		Return Util.Replace(Util.Replace(Replace(gKey.ToString, "{", ""), "}", ""), "-", "")
	End Function

	''' <summary>
	''' Both fields present give two bold-labelled lines. One field alone is shown unlabelled, and
	''' neither gives "". All text is HTML-encoded.
	''' </summary>
	Protected Function FormatComments(ByVal row As System.Data.DataRowView) As String
		Dim sComments As String = ""

		If Util.OverrideNull(row("Comments")).Length > 0 Then
			If Util.OverrideNull(row("BillingComments")).Length > 0 Then
				sComments = "<b>Comments:</b> " & System.Web.HttpUtility.HtmlEncode(Util.OverrideNull(row("Comments")))
				sComments &= "<br><b>Billing Comments:</b> " & System.Web.HttpUtility.HtmlEncode(Util.OverrideNull(row("BillingComments")))
			Else
				sComments = System.Web.HttpUtility.HtmlEncode(Util.OverrideNull(row("Comments")))
			End If
		Else
			If Util.OverrideNull(row("BillingComments")).Length > 0 Then
				sComments = System.Web.HttpUtility.HtmlEncode(Util.OverrideNull(row("BillingComments")))
			End If
		End If

		Return sComments

	End Function

End Class
End Namespace
