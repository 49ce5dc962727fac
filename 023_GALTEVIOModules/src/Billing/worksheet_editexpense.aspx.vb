' Lets a user change the billable cost and edit comments of one expense-type item on a billing
' worksheet, from a popup window. On the first request the keys and a type code come from the
' query string, the code is mapped to an entity type name, and the current values are loaded
' through spBillingEditGet. Those values are written back as hidden fields so that a postback
' carries them. On postback, ReadForm takes them from the form, validates Amount, and Update saves
' through spBillingEditUpdate. When no error was recorded, the opener window is told to refresh
' and this window closes.
Namespace Billing

Partial Public Class worksheet_editexpense
	Inherits GALTEVIO.Framework.Page

	Protected mbShowServicesOnGrid As Boolean
	Protected mbReqProjectOnTime As Boolean
	Protected mbReqServiceOnTime As Boolean

	Protected mlExpenseKey As Long
	Protected mlUserKey As Long
	Protected msDescription As String
	Protected mlProjectKey As Long
	Protected mlTaskKey As Long
	Protected msProjectName As String
	Protected msTaskName As String
	Protected mlServiceKey As Long
	Protected mlAmountLevel As Long
	Protected mdHours As Double
	Protected mdAmount As Double
	Protected msType As String
	Protected msEditComments As String

	Protected mlBillingKey As Long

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
		InitPage("billingeditinvoice|billingedittran", "")
		If IsPostBack Then
			ReadForm()
			Update()
			' Only an error-free postback refreshes the opener and closes; otherwise the page
			' re-renders with the posted values and the recorded errors.
			If u.ErrorCount = 0 Then
				AddScript("RefreshParent", "window.opener.Submit('RefreshSelected');")
				RegisterClientScriptBlock("close", f.CloseScript("Form1"))
			End If
		Else
			' A missing BillingKey falls back to 0.
			mlBillingKey = u.OverrideBlank(Request.QueryString("BillingKey"), 0, "")
			mlExpenseKey = u.OverrideBlank(Request.QueryString("Key"))
			Dim sTaskType As String = u.OverrideBlank(Request.QueryString("Type"))
			' Maps the query-string code to the entity type name that is sent as @EntityType; any
			' other code leaves msType without a value.
			Select Case sTaskType
				Case "EXPRPT"
					msType = "tExpenseReceipt"
				Case "MISCCOST"
					msType = "tMiscCost"
				Case "VOUCHER"
					msType = "tVoucherDetail"
			End Select

			' Runs only on the first request; a postback never reloads from the database and works
			' only from the posted hidden fields.
			GetData()
		End If

		SetFocus("Amount")
		' These hidden fields carry the state across the postback, because ReadForm reads them
		' from the form instead of the query string; dropping one loses that value on save.
		AddField("ExpenseKey", mlExpenseKey)
		AddField("Type", msType)
		AddField("Description", msDescription)
		AddField("ProjectName", msProjectName)
		AddField("ProjectKey", mlProjectKey)
		AddField("TaskKey", mlTaskKey)
		AddField("TaskName", msTaskName)
		AddField("BillingKey", mlBillingKey)

		ctlFormButtons.AddButton(" Save ")

	End Sub

	Private Sub GetData()

		d.RemoveParameters(False)
		d.AddParameter("@EntityType", msType, 0, 0)
		d.AddParameter("@EntityKey", mlExpenseKey, 0, 0)
		d.AddParameter("@BillingKey", mlBillingKey, 0, 0)

		Dim r As DataRow = d.ExecuteDataRow("spBillingEditGet")
		' When the procedure returns no row, every field keeps its default and the form shows
		' empty values.
		If d.Populated Then
			msProjectName = u.OverrideNull(r("ProjectNumber")) & " - " & u.OverrideNull(r("ProjectName"))
			msDescription = u.OverrideNull(r("Description"))
			msTaskName = u.OverrideNull(r("TaskID")) & " - " & u.OverrideNull(r("TaskName"))
			mdAmount = u.OverrideNull(r("BillableCost"), 0, 2)
			mlProjectKey = u.OverrideNull(r("ProjectKey"), 0)
			mlTaskKey = u.OverrideNull(r("TaskKey"), 0)
			msEditComments = u.OverrideNull(r("EditComments"))
		End If

	End Sub

	Private Sub ReadForm()

		mlBillingKey = u.OverrideBlank(Request.Form("BillingKey"), 0, "")
		msType = u.OverrideBlank(Request.Form("Type"))
		mlExpenseKey = u.OverrideBlank(Request.Form("ExpenseKey"))
		msDescription = u.OverrideBlank(Request.Form("Description"))
		msProjectName = u.OverrideBlank(Request.Form("ProjectName"))
		msTaskName = u.OverrideBlank(Request.Form("TaskName"))

		mlProjectKey = u.OverrideBlank(Request.Form("ProjectKey"), 0, "")
		mlTaskKey = u.OverrideBlank(Request.Form("TaskKey"), 0, "")


		' A non-numeric Amount records an error and leaves mdAmount at 0; that error then makes
		' Update skip the save.
		If u.ValidateNumber(Request.Form("Amount"), "The Amount entered is not numeric") Then
			mdAmount = u.OverrideBlank(Request.Form("Amount"), 0, "", 2)
			If mdAmount < 0 Then
				u.ErrorAdd("The Amount must be non negative")
			End If
		End If

		msEditComments = u.OverrideBlank(Request.Form("EditComments"))

	End Sub

	Private Sub Update()

		' Runs only when ReadForm recorded no error, so an invalid or negative Amount is never
		' saved.
		If u.ErrorCount = 0 Then
			d.RemoveParameters(False)
			d.AddParameter("@BillingKey", mlBillingKey, 0, 0)
			d.AddParameter("@EntityType", msType, 0, 0)
			d.AddParameter("@EntityKey", mlExpenseKey, 0, 0)
			d.AddParameter("@BillableCost", mdAmount, 0, 0)
			d.AddParameter("@UserKey", s.UserKey, 0, 0)
			' Left keeps at most 2000 characters, so a 2500-character comment is stored as its
			' first 2000.
			d.AddParameter("@EditComments", Left(msEditComments, 2000), 0, 0)

			d.ExecNonQuery("spBillingEditUpdate")
		End If

	End Sub

End Class

End Namespace
