' Lets a user change the billable cost of one work-in-progress entry, identified by an entity type
' and key. On the first request, the key and type come from the query string, and GetData loads
' the entry through spProcessWIPEditGet. Every request passes the values to AddField under the
' same names that ReadForm reads back on postback, so they survive the round trip. On postback,
' ReadForm runs before Update. A save with no errors then triggers a project rollup and closes the
' form.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework

Namespace ProjectEstimate
Public Class transactions_editexpense
	Inherits GALTEVIO.Framework.Page

	Protected mbShowServicesOnGrid As Boolean
	Protected mbReqProjectOnTime As Boolean
	Protected mbReqServiceOnTime As Boolean

	'declare vars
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

	Private Sub Page_Init(sender As Object, e As System.EventArgs) Handles MyBase.Init
		'
		' CODEGEN: This method call is required by the Web Form Designer
		' Do not modify it using the code editor.
		'
		InitializeComponent()
	End Sub

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		InitPage("billingedittran", "")

		' On postback, state is rebuilt from the posted form rather than the database, so ReadForm
		' must fill the fields before Update uses them.
		If IsPostBack Then
			ReadForm()
			Update()

			' The rollup and close run only when neither validation nor the update recorded an
			' error.
			If u.ErrorCount = 0 Then
				'update the rollups
				ProjectRollup()

				RegisterClientScriptBlock("close", f.CloseScript("Form1"))
			Else
				' On error the page is redrawn from the posted values, so the user's input stays
				' in place.
				msErrors = u.ErrorGetHTML(False)
			End If
		Else
			' The query string is read only on the first request, and postbacks rely on the
			' ExpenseKey and Type fields.
			mlExpenseKey = u.OverrideBlank(Request.QueryString("Key"))
			msType = u.OverrideBlank(Request.QueryString("Type"))

			'load data needed for the form
			GetData()
		End If

		SetFocus("Amount")
		' ProjectKey must be written back here, because ProjectRollup uses the value ReadForm
		' reads after postback.
		AddField("ExpenseKey", mlExpenseKey)
		AddField("Type", msType)
		AddField("Description", msDescription)
		AddField("ProjectName", msProjectName)
		AddField("ProjectKey", mlProjectKey)
		AddField("TaskKey", mlTaskKey)
		AddField("TaskName", msTaskName)

		ctlFormButtons.AddButton(" Save ")
	End Sub

	Private Sub GetData()
		Dim drItem As DataRow

		d.RemoveParameters(False)
		d.AddParameter("@EntityType", msType, 0, 0)
		d.AddParameter("@EntityKey", mlExpenseKey, 0, 0)
		drItem = d.ExecuteDataRow("spProcessWIPEditGet")
		' When no row comes back, the fields keep their defaults, such as an amount of 0.
		If d.Populated Then
			msProjectName = u.OverrideNull(drItem("ProjectNumber")) & " - " & u.OverrideNull(drItem("ProjectName"))
			msDescription = u.OverrideNull(drItem("Description"))
			msTaskName = u.OverrideNull(drItem("TaskID")) & " - " & u.OverrideNull(drItem("TaskName"))
			mdAmount = u.OverrideNull(drItem("BillableCost"), 0, 2)
			mlProjectKey = u.OverrideNull(drItem("ProjectKey"), 0)
			mlTaskKey = u.OverrideNull(drItem("TaskKey"), 0)
		End If
	End Sub

	Private Sub ReadForm()
		msType = u.OverrideBlank(Request.Form("Type"))
		mlExpenseKey = u.OverrideBlank(Request.Form("ExpenseKey"))
		msDescription = u.OverrideBlank(Request.Form("Description"))
		msProjectName = u.OverrideBlank(Request.Form("ProjectName"))
		msTaskName = u.OverrideBlank(Request.Form("TaskName"))
		mlProjectKey = u.OverrideBlank(Request.Form("ProjectKey"), 0, "")
		mlTaskKey = u.OverrideBlank(Request.Form("TaskKey"), 0, "")
		' When the amount is not numeric, mdAmount stays at its default 0 instead of being parsed.
		If u.ValidateNumber(Request.Form("Amount"), "The Amount entered is not numeric") Then
			mdAmount = u.OverrideBlank(Request.Form("Amount"), 0, "", 2)
		End If
	End Sub

	Private Sub Update()
		' Skips the write whenever ReadForm already recorded an error.
		If u.ErrorCount = 0 Then
			'update the amount
			d.RemoveParameters(False)
			d.AddParameter("@EntityType", msType, 0, 0)
			d.AddParameter("@EntityKey", mlExpenseKey, 0, 0)
			d.AddParameter("@BillableCost", mdAmount, 0, 0)
			d.ExecNonQuery("spProcessWIPEditUpdate")
		End If
	End Sub

	Private Sub ProjectRollup()
		' Rolls up only the project that was read from the posted form.
		f.ProjectRollup(0, mlProjectKey, ProjectRollupTranType.All, 1, 1, 1, 1, 1, 0)
	End Sub

End Class
End Namespace
