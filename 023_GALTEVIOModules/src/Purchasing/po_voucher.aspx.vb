' Shows the vendor invoice list for one purchase order as a tab of the order's edit screen.
' Page_Load reads the order key from the query string and calls GetData, then GetList. GetData
' loads the order's header values into the protected fields, and GetList binds the order's voucher
' list to the grid. Both share the inherited data object d, so each clears its parameters before
' adding its own.
Imports System.Data.SqlDbType
Namespace Purchasing
Public Class po_voucher
	Inherits GALTEVIO.Framework.Page

#Region " Web Form Designer Generated Code "

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	Private designerPlaceholderDeclaration As System.Object

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		InitializeComponent()
	End Sub

#End Region

	''' <summary>
	''' Protected, so the page markup can reach these values; all of them are filled by GetData.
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
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		InitPage("purch_editpo")

		'Get Passed In
		mlPurchaseOrderKey = u.OverrideBlank(QS("PurchaseOrderKey"), 0)
		' A nonzero Long converts to True, so a missing or blank key (overridden to 0) sends the
		' user back to the order list.
		If mlPurchaseOrderKey Then

		Else
			Response.Redirect("po.aspx")
		End If

		' GetData must run before the tabs are built, because the crumb text uses
		' msPurchaseOrderNumber.
		GetData()
		GetList()

		With ctlFormTabs
			.Theme = mlTheme
			.CCSection = Framework.Controls.CCSection.Purchasing
			.AddCrumb("Edit PO (" & msPurchaseOrderNumber & ")")
			.AddTab("PO Info", u.BuildLink("po_header.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey))
			.AddTab("Address / Instructions", u.BuildLink("po_headeraddr.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey))
			.AddTab("Line Items", u.BuildLink("po_detail.aspx", "PurchaseOrderKey=" & mlPurchaseOrderKey))
			.AddSelectedTab("Vendor Invoices")
		End With
	End Sub

	Private Sub GetList()

		'Params
		d.RemoveParameters()
		d.AddParameter("@PurchaseOrderKey", Int, 16, mlPurchaseOrderKey)
		PageList.DataSource = d.ExecuteDataView("sptPurchaseOrderGetVoucherList")

		'Grid Properties
		PageList.s = s
		PageList.Theme = mlTheme

		'Finally Databind
		PageList.DataBind()

	End Sub

	Private Sub GetData()


		'Params
		d.RemoveParameters()
		d.AddParameter("@PurchaseOrderKey", Int, 16, mlPurchaseOrderKey)
		Row = d.ExecuteDataRow("sptPurchaseOrderGet")

		' When no order row comes back, the page leaves for the listing page instead of showing
		' empty values.
		If d.Populated Then
			msPurchaseOrderNumber = u.OverrideNull(Row("PurchaseOrderNumber"), "")
			miStatus = u.OverrideNull(Row("Status"), 0)
			miClosed = u.OverrideNull(Row("Closed"), 0)
			miPrinted = u.OverrideNull(Row("Printed"), 0)
			miDownloaded = u.OverrideNull(Row("Downloaded"), 0)

			mcNetAmount = u.OverrideNull(Row("TotalCost"), 0, 2)
			mcGrossAmount = u.OverrideNull(Row("BillableCost"), 0, 2)
			mcAppliedNet = u.OverrideNull(Row("AppliedCost"), 0, 2)
		Else
			Response.Redirect(msListingPage)
		End If

	End Sub

End Class
End Namespace
