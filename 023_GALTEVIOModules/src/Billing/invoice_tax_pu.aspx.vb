' Shows the sales tax rows of one invoice as editable amount boxes and saves the edited amounts
' back. Page_Load reads the invoice key, and on a Save postback calls GetList and then Update.
' Update stages every row's posted amount in a #tax temporary table and hands the whole set to
' sptInvoiceTaxInsertMultiple. After a save with no errors, the opener window is asked to refresh
' its taxes, and the list is then reloaded and bound so the grid shows the stored amounts.
Option Strict Off
Imports System
Imports System.Exception
Imports System.Math
Imports System.Data
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Forms
Imports GALTEVIO.Framework.Lists
Imports GALTEVIO.Framework.Controls
Imports GALTEVIO.Framework.Business

Namespace Billing

Public Class invoice_tax_pu

	Inherits GALTEVIO.Framework.Page

	Protected mlInvoiceKey As Long

	Protected PageList As DataGrid
	Protected mdv As DataView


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

		DualModeQS = True

		' A blank or missing InvoiceKey becomes 0; AddField writes it into the form so postbacks
		' still carry it.
		mlInvoiceKey = OverrideBlank(QS("InvoiceKey", False), 0L, "")
		AddField("InvoiceKey", mlInvoiceKey)

		InitPage("", "")

		If IsPostBack Then

			GetButton("Save", "CommandButton")

			Select Case msCommandButton
				Case "Save"
					' The list is loaded before Update so that mdv holds the same rows, and the
					' same ManufacturedKey input names, that were rendered and posted back.
					GetList()
					Update()
					If u.ErrorCount = 0 Then
						ctlFormButtons.Updated()
						AddScript("RefreshParent", "window.opener.Submit('RefreshTaxes');")

					End If
			End Select
		End If

		GetList()
		BindList()

		With ctlFormButtons
			.AddButton("Save")
		End With

		AddSecondButton()

	End Sub


#Region " Functions "


	Private Sub GetList()
		' On Save this method runs twice in one request, so the earlier view is disposed before it
		' is replaced.
		If Not mdv Is Nothing Then
			mdv.Dispose()
		End If

		d.RemoveParameters(False)
		d.AddParameter("@InvoiceKey", mlInvoiceKey, 0, 0)
		mdv = d.ExecuteDataView("sptInvoiceTaxGetList")

	End Sub

	Private Sub BindList()

		PageList.DataSource = mdv
		PageList.s = s
		PageList.Theme = mlTheme
		PageList.DataBind()

	End Sub

	Private Function Update() As Boolean

		Dim row As DataRowView
		Dim lInvoiceLineKey As Long
		Dim sSQL As String
		Dim lSalesTaxKey As Long
		Dim dSalesTaxAmount As Double
		Dim sManufacturedKey As String

		' The connection is held open so that the #tax temporary table, which lives only in its
		' connection's session, survives from CREATE through the inserts to the stored procedure;
		' automatic closing is switched back on at the end.
		d.AutoCloseConnection = False

		d.RemoveParameters(False)

		Try
			' A failure here, such as the table already existing on that session, is ignored, and
			' the TRUNCATE that follows clears any leftover rows.
			d.ExecNonQuery(CommandType.Text, "CREATE TABLE #tax (InvoiceLineKey int null, SalesTaxKey int null, SalesTaxAmount money null, Type int null)", True)
		Catch
		End Try

		Try
			d.ExecNonQuery(CommandType.Text, "TRUNCATE TABLE #tax", True)
		Catch
		End Try


		For Each row In mdv
			sManufacturedKey = OverrideNull(row("ManufacturedKey"), "")
			lInvoiceLineKey = OverrideNull(row("InvoiceLineKey"), 0L)
			lSalesTaxKey = OverrideNull(row("SalesTaxKey"), 0L)
			' Each amount is read from the posted textbox whose name is the row's ManufacturedKey;
			' a blank box counts as 0.0.
			dSalesTaxAmount = OverrideBlank(Request.Form(sManufacturedKey), 0.0, "", 2)
			d.RemoveParameters(False)

			sSQL = "INSERT #tax (InvoiceLineKey, SalesTaxKey, SalesTaxAmount) VALUES (" & lInvoiceLineKey & ", " & lSalesTaxKey & ", " & dSalesTaxAmount & ")"
			d.ExecNonQuery(CommandType.Text, sSQL, True)
		Next

		d.RemoveParameters(False)
		d.AddParameter("@InvoiceKey", mlInvoiceKey, 0, 0)
		' Only the invoice key is passed; the procedure takes the line and tax amounts from #tax.
		d.ExecNonQuery("sptInvoiceTaxInsertMultiple")

		d.AutoCloseConnection = True

		' Page_Load ignores this return value and checks u.ErrorCount directly.
		If u.ErrorCount > 0 Then
			Return False
		Else
			Return True
		End If

	End Function

#End Region

#Region " InLine Code "

	''' <summary>
	''' The input is named after ManufacturedKey so that Update can find its posted value by that
	''' same key.
	''' </summary>
	Protected Function FormatSalesTaxAmount(ByVal row As DataRowView) As String
		Dim sAmount As String

		sAmount = OverrideNull(row("SalesTaxAmount"), 0.0, 2)

		Return "<INPUT type='text' size=12 class='textbox' name=" & row("ManufacturedKey") & " value=""" & sAmount & """>"

	End Function

#End Region


End Class

End Namespace
