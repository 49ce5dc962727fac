' Shows the vendor invoices for one purchase order as a tab of the order editor. Page_Load reads
' the order key from the query string, GetData loads the order header into the protected fields,
' and GetList binds the result of sptPurchaseOrderGetVoucherList to PageList. The tab strip then
' links the sibling tabs with the same key and marks this one selected. The call order matters:
' the crumb uses msPurchaseOrderNumber, which only GetData fills.
Imports System.Data.SqlClient

Namespace Media

Public Class io_voucher
	Inherits Framework.Page

	Private designerPlaceholderDeclaration As System.Object

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub
	
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		InitPage("media_editio")
		
		mlPurchaseOrderKey = OverrideBlank(QS("PurchaseOrderKey"), 0)

		' A blank or zero key returns to the order list; the redirect ends the response by
		' default, so no lookup runs with key 0.
		If mlPurchaseOrderKey = 0 Then me.Response.Redirect("io.aspx")

		GetData
		GetList

		With ctlFormTabs
			.Theme = mlTheme
			.CCSection = Framework.Controls.CCSection.Media
			.AddCrumb("Edit Order (" & msPurchaseOrderNumber & ")")
			.AddTab("Order Info", BuildLink("io_header.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey), 80)
			.AddTab("Address / Instructions", BuildLink("io_headeraddr.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey), 80)
			.AddTab("Line Items", BuildLink("io_detail.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey), 80)
			.AddSelectedTab("Vendor Invoices", 80)
			.AddTab("Client Invoices", BuildLink("io_invoice.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey), 80)
		end with
    End Sub

    ''' <summary>
    ''' Protected so the .aspx markup, which derives from this class, can show them; GetData is the
    ''' only code here that writes them.
    ''' </summary>
    Protected mlPurchaseOrderKey As Long
    Protected msPurchaseOrderNumber As String
    Protected miStatus As Integer
	Protected miClosed As Integer
	Protected miPrinted As Integer
	Protected miDownloaded As Integer
	Protected mcNetAmount As Double
	Protected mcGrossAmount As Double
	Protected mcAppliedNet As Double
	
	Protected PageList As Framework.Controls.DataGrid
	
	Private Sub GetList()
		d.RemoveParameters
		d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, mlPurchaseOrderKey)
		
		PageList.DataSource = d.ExecuteDataView("sptPurchaseOrderGetVoucherList")
		PageList.s = s
		PageList.Theme = mlTheme
		PageList.DataBind()
	End Sub
	
	Private Sub GetData()
		d.RemoveParameters
		d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, mlPurchaseOrderKey)
		row = d.ExecuteDataRow("sptPurchaseOrderGet")	
	
		' When no order row comes back, the page redirects to msListingPage rather than rendering
		' an empty editor.
		If d.Populated Then
			msPurchaseOrderNumber = OverrideNull(row("PurchaseOrderNumber"), "")
			miStatus = OverrideNull(row("Status"), 0)
			miClosed = OverrideNull(row("Closed"), 0)
			miPrinted = OverrideNull(row("Printed"), 0)
			miDownloaded = OverrideNull(row("Downloaded"), 0)
			mcNetAmount = OverrideNull(row("TotalCost"), 0, 2)
			mcGrossAmount = OverrideNull(row("BillableCost"), 0, 2)
			mcAppliedNet = OverrideNull(row("AppliedCost"), 0, 2)
		Else 
			me.Response.Redirect(msListingPage)
		End If
	End Sub

End Class
End Namespace
