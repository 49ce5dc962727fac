Imports System
Imports System.Data
Imports System.Web
Imports System.Web.UI.WebControls

Namespace Purchasing
Partial Class accrued_balance_pu
	Inherits Framework.Page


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

	Protected mlPurchaseOrderKey As Long
	Protected msPurchaseOrderNumber As String = ""
	Protected mdv As DataView


	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		DualModeQS = True
		InitPage("", "")

		' A blank PurchaseOrderKey falls back to 0, and the accrual query still runs with that
		' key.
		mlPurchaseOrderKey = u.OverrideBlank(QS("PurchaseOrderKey", False), 0, "")

		d.RemoveParameters(False)
		d.AddParameter("@PurchaseOrderKey", mlPurchaseOrderKey, 0, 0)
		mdv = d.ExecuteDataView("sptTransactionOrderAccrualGet")
		' The order number is taken from the first row only. When the call reports no rows, it
		' stays empty.
		If d.Populated Then
			msPurchaseOrderNumber = u.OverrideNull(mdv(0)("PurchaseOrderNumber"), "")
		End If
		PageList.DataSource = mdv
		PageList.s = s
		PageList.Theme = mlTheme
		' Sorting by order detail and then voucher detail keeps all vouchers for one order line
		' together.
		PageList.Sort = "PurchaseOrderDetailKey, VoucherDetailKey"
		PageList.DataBind()

	End Sub

	''' <summary>
	''' Only an Entity of exactly "INVOICE" links to the client invoice. Every other entity is
	''' treated as a vendor voucher, with EntityKey used as the VoucherKey.
	''' </summary>
	Protected Function FormatLink(ByVal row As System.Data.DataRowView) As String
		Dim sLink As String
		Dim sEntity As String = u.OverrideNull(row("Entity"), "")
		Dim lEntityKey As Long = u.OverrideNull(row("EntityKey"), 0)
		Dim lVoucherDetailKey As Long = u.OverrideNull(row("VoucherDetailKey"), 0)

		If sEntity = "INVOICE" Then
			sLink = "<a href=""" & u.BuildLink("../billing/invoice_header.aspx", "InvoiceKey=" & lEntityKey, False) & """><img src=""../images/" & mlTheme & "/icon_edit.gif"" alt=""Edit Client Invoice"" align=absmiddle border=0></a>"
		Else
			sLink = "<a href=""" & u.BuildLink("../purchasing/voucher_expense.aspx", "VoucherKey=" & lEntityKey & "&VoucherDetailKey=" & lVoucherDetailKey, False) & """><img src=""../images/" & mlTheme & "/icon_edit.gif"" alt=""Edit Vendor Invoice"" align=absmiddle border=0></a>"
		End If

		Return sLink

	End Function

End Class
End Namespace
