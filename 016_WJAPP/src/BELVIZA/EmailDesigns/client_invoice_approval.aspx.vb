' Prepares an invoice-approved email for the invoice whose key arrives as the page key. One stored
' procedure supplies the invoice header total and a second supplies its line tree as a DataTable.
Namespace WJAPP.EmailDesigns
Public Class client_invoice_approval
	Inherits EmailBase


#Region "Variable Declarations"

#End Region

#Region "Page Attributes"
	Protected dtInvoiceDetails As DataTable
	Protected invoiceKey As Long
	Protected invoiceTotalAmount As Double
	Protected campaignFullName As String = ""
#End Region

#Region "Page Events"

	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		If Not initRequest() Then setResponseAccessDenied()

		emailHeading = "|36521|This client invoice has been approved.|"

		invoiceKey = key
		d.RemoveParameters()
		d.AddParameter("@InvoiceKey", invoiceKey)
		row = d.ExecuteASObject("sptInvoiceGet")
		If Not row Is Nothing Then
			' When sptInvoiceGet returns no row, invoiceTotalAmount keeps its default of 0.
			invoiceTotalAmount = u.OverrideNull(row("InvoiceTotalAmount"), 0, 2)
		End If

		' The shared data object d still holds the previous call's parameters, so they are cleared
		' before being added again.
		d.RemoveParameters()
		d.AddParameter("@InvoiceKey", invoiceKey)
		dtInvoiceDetails = d.ExecuteDataTable("sptInvoiceLineGetTree")

	End Sub

#End Region


End Class
End Namespace
