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

		mlInvoiceKey = u.OverrideBlank(QS("InvoiceKey"), 0)
		mlInvoiceLineKey = u.OverrideBlank(QS("InvoiceLineKey"), 0)
		If mlInvoiceKey = 0 Then
			Response.Redirect("invoice.aspx")
		End If
		If mlInvoiceLineKey = 0 Then
			Response.Redirect(u.BuildLink("Invoice_header.aspx", "InvoiceKey=" & mlInvoiceKey))
		End If

		' This is loaded before postback handling, because the breadcrumb needs msInvoiceNumber.
		GetLineInfo()

		If IsPostBack Then
			GetButton("Save", "CommandButton")

			msSort = u.OverrideBlank(Request.Form("_sort"))

			If msCommandButton = "Save" Then

				'validate
				d.RemoveParameters()
				d.AddParameter("@InvoiceLineKey", SqlDbType.Int, mlInvoiceLineKey)
				' The entries are read again from the database, so only time already on this line
				' is taken from the form. Posted fields for any other key are ignored.
				dv = d.ExecuteDataView("sptInvoiceLineGetLabor")

				For Each r In dv
					sBilledHours = u.OverrideBlank(Request.Form("BilledHours_" & FixKey(r("TimeKey"))))
					sBilledRate = u.OverrideBlank(Request.Form("BilledRate_" & FixKey(r("TimeKey"))))

					If IsNumeric(sBilledHours) And IsNumeric(sBilledRate) Then
						If sBilledHours < 0 And sBilledRate < 0 Then
							u.ErrorAdd("All Hours and Rates must be greater than 0")
							Exit For
						End If
					Else
						u.ErrorAdd("One of the applied amounts was not numeric")
						Exit For
					End If
				Next

				'save
				If u.ErrorCount = 0 Then

					CreateTempTable()

					' Only rows whose hours and rate are both zero or more are staged. Staging
					' stops at the first error.
					For Each r In dv
						sBilledHours = u.OverrideBlank(Request.Form("BilledHours_" & FixKey(r("TimeKey"))))
						sBilledRate = u.OverrideBlank(Request.Form("BilledRate_" & FixKey(r("TimeKey"))))

						If sBilledHours >= 0 And sBilledRate >= 0 Then
							InsertTempTable("Update", r("TimeKey"), sBilledHours, sBilledRate, u.OverrideNull(r("ProjectKey"), 0))
							If u.ErrorCount > 0 Then
								Exit For
							End If
						End If
					Next

					UpdateTimeMultiple()

					If u.ErrorCount = 0 Then
						ctlFormButtons.Updated()
					End If
				End If
			End If

			If msCommandButton = "Remove Selected" Then

				d.RemoveParameters()
				d.AddParameter("@InvoiceLineKey", SqlDbType.Int, mlInvoiceLineKey)
				dv = d.ExecuteDataView("sptInvoiceLineGetLabor")

				CreateTempTable()

				For Each r In dv
					' A checked box posts a value above 0. Deleted rows carry 0 hours and 0 rate.
					If u.OverrideBlank(Request.Form("CHK_" & FixKey(r("TimeKey"))), 0) > 0 Then
						InsertTempTable("Delete", r("TimeKey"), 0, 0, u.OverrideNull(r("ProjectKey"), 0))
						If u.ErrorCount > 0 Then
							Exit For
						End If
					End If
				Next

				UpdateTimeMultiple()
			End If
		End If

		' The keys are reloaded after any save or removal, so the grid and the Keys field show the
		' stored state.
		Dim sKeys As String = ""

		d.RemoveParameters()
		d.AddParameter("@InvoiceLineKey", SqlDbType.Int, mlInvoiceLineKey)
		dv = d.ExecuteDataView("sptInvoiceLineGetLabor")

		For Each r In dv
			sKeys &= FixKey(r("TimeKey")) & "|"
		Next

		' This drops the trailing pipe, so "a|b|" becomes "a|b". The result stays empty when there
		' are no entries.
		If sKeys.Length > 0 Then
			sKeys = Left(sKeys, sKeys.Length - 1)
		End If

		PageList.s = s
		PageList.Theme = mlTheme
		PageList.DataSource = dv
		PageList.Sort = msSort
		PageList.DataBind()

		If d.Populated Then

			ctlFormButtons.AddStandardButtons(True)
			ctlFormButtons.AddButton("Remove Selected")
			AddSecondButton()

		End If

		' Tabs
		With ctlFormTabs
			.Theme = mlTheme
			.CCSection = Framework.Controls.CCSection.Billing

			.AddCrumb("Invoices", msListingPage)
			.AddCrumb("Edit Invoice (" & msInvoiceNumber & ")", u.BuildLink("invoice_line.aspx", "InvoiceKey=" & mlInvoiceKey & "&InvoiceLineKey=" & mlInvoiceLineKey))
			.AddCrumb("Edit Line Details", "")

			.AddSelectedTab("Labor")
			.AddTab("Expenses", u.BuildLink("invoice_line_expense.aspx", "InvoiceKey=" & mlInvoiceKey & "&InvoiceLineKey=" & mlInvoiceLineKey))
		End With

		AddField("InvoiceKey", mlInvoiceKey)
		AddField("InvoiceLineKey", mlInvoiceLineKey)
		AddField("Keys", sKeys)
		' The sort is posted back in _sort so the grid order is kept across postbacks.
		AddField("_sort", msSort)

		AddScript("calc", "calc();")

	End Sub

	Private Function GetLineInfo()
		Dim r As DataRow

		d.RemoveParameters()
		d.AddParameter("@InvoiceLineKey", mlInvoiceLineKey)
		r = d.ExecuteDataRow("sptInvoiceLineGet")

		If d.Populated Then
			msSubject = r("LineSubject")
			mdLaborAmount = r("LaborAmount")
			mdExpenseAmount = r("ExpenseAmount")
			msInvoiceNumber = u.OverrideNull(r("InvoiceNumber"))
			mlProjectKey = u.OverrideNull(r("ProjectKey"), 0)

		End If

	End Function

	''' <summary>
	''' Stages the time changes in a session temp table. A #temp table lasts only as long as its
	''' connection, so AutoCloseConnection is turned off here and turned back on only at the end of
	''' UpdateTimeMultiple. Callers must run CreateTempTable, then InsertTempTable, then
	''' UpdateTimeMultiple, in that order.
	''' </summary>
	Private Sub CreateTempTable()
		Dim sSQL As String

		sSQL = "CREATE TABLE #tInvoiceLineTime ( "
		sSQL &= "Action INT NULL "
		sSQL &= ",TimeKey uniqueidentifier NULL "
		sSQL &= ",BilledHours decimal(24,4) NULL "
		sSQL &= ",BilledRate money NULL "
		sSQL &= ",ProjectKey int NULL "
		sSQL &= " )"

		d.AutoCloseConnection = False
		d.RemoveParameters()

		Try
			d.ExecNonQuery(CommandType.Text, sSQL, True)
		Catch ex As Exception

		End Try

	End Sub

	Private Sub InsertTempTable(ByVal sAction As String, ByVal TimeKey As Guid, ByVal BilledHours As Double, ByVal BilledRate As Double, ByVal ProjectKey As Long)
		Dim sSQL As String
		Dim sParam As String

		sSQL = "INSERT #tInvoiceLineTime (Action, TimeKey, BilledHours, BilledRate, ProjectKey ) "

		' The Action column stores 1 for "Update" and 0 for any other action, such as "Delete".
		If sAction = "Update" Then
			sParam = "1"
		Else
			sParam = "0"
		End If

		sSQL &= " VALUES ( " & sParam & " "
		sSQL &= " , '" & TimeKey.ToString & "' "
		sSQL &= " , " & BilledHours
		sSQL &= " , " & BilledRate
		sSQL &= " , " & ProjectKey
		sSQL &= " ) "

		d.RemoveParameters()

		Try
			d.ExecNonQuery(CommandType.Text, sSQL, True)
		Catch ex As Exception

		End Try

	End Sub

	''' <summary>
	''' Sends the staged rows for this invoice line in one call. A negative return value becomes a
	''' page error, and zero or above counts as success. This also restores AutoCloseConnection,
	''' closing the connection that held the temp table.
	''' </summary>
	Private Sub UpdateTimeMultiple()

		d.RemoveParameters()
		d.AddParameter("@InvoiceLineKey", SqlDbType.Int, mlInvoiceLineKey)
		d.ExecNonQuery("sptInvoiceLineUpdateTimeMultiple")

		If d.ReturnValue < 0 Then
			Select Case d.ReturnValue
				Case -301
					u.ErrorAdd("Modifying the lines in this manner will cause the invoice to be overpaid")
				Case -201
					u.ErrorAdd("Modifying the lines in this manner will cause an overapplied Advance Billing")
				Case -101
					u.ErrorAdd("You can not make this a positive invoice when the invoices is applied as a credit")
				Case -100
					u.ErrorAdd("Modifying the lines in this manner will cause an overapplied credit")
				Case -1
					u.ErrorAdd("There was an error updating time entries, try again")
				Case Else
					u.ErrorAdd("An unexpected error occurred, try again.")
			End Select
		End If

		d.AutoCloseConnection = True

	End Sub

	''' <summary>
	''' Form field names use the key without braces or hyphens. For example,
	''' 0f8fad5b-d9cb-469f-a165-70867728950e becomes 0f8fad5bd9cb469fa16570867728950e, so
	''' BilledHours_, BilledRate_ and CHK_ can be matched to each row.
	''' </summary>
	Protected Function FixKey(ByVal gKey As Guid) As String
		Return u.Replace(u.Replace(Replace(gKey.ToString, "{", ""), "}", ""), "-", "")
	End Function

	''' <summary>
	''' Text is HTML-encoded. Labels appear only when both comments exist, and the result is empty
	''' when neither does.
	''' </summary>
	Protected Function FormatComments(ByVal row As System.Data.DataRowView) As String
		Dim sComments As String = ""

		If u.OverrideNull(row("Comments")).Length > 0 Then
			If u.OverrideNull(row("BillingComments")).Length > 0 Then
				sComments = "<b>Comments:</b> " & System.Web.HttpUtility.HtmlEncode(u.OverrideNull(row("Comments")))
				sComments &= "<br><b>Billing Comments:</b> " & System.Web.HttpUtility.HtmlEncode(u.OverrideNull(row("BillingComments")))
			Else
				sComments = System.Web.HttpUtility.HtmlEncode(u.OverrideNull(row("Comments")))
			End If
		Else
			If u.OverrideNull(row("BillingComments")).Length > 0 Then
				sComments = System.Web.HttpUtility.HtmlEncode(u.OverrideNull(row("BillingComments")))
			End If
		End If

		Return sComments

	End Function

End Class
End Namespace
