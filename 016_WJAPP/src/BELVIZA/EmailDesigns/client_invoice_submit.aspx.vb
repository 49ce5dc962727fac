' Collects what an invoice-approval request email shows. It sets a fixed heading, builds links to
' the invoice approval list and to the invoice editor, and loads the invoice total and the invoice
' line tree. Everything is keyed by the request key.
Imports Core = MELVOTRO.MELVOTRO

Namespace WJAPP.EmailDesigns
    Public Class client_invoice_submit
        Inherits WJAPP.EmailBase

        Protected dtInvoiceDetails As DataTable
        Protected invoiceKey As Long
        Protected approvalListLink As String
        Protected reviewInvoiceLink As String
        Protected invoiceTotalAmount As Double
        Protected campaignFullName As String = ""

        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            If Not initRequest(True) Then
                setResponseAccessDenied()
            End If

            emailHeading = "|36944|This client invoice has been sent to you for approval|"

            invoiceKey = key

            approvalListLink = appLink("approvals.invoices.list", invoiceKey, "", -1, 0, "", "")

            reviewInvoiceLink = appLink("billing.invoices.edit", invoiceKey, "", -1, 0, "", "")

            d.RemoveParameters(False)
            d.AddParameter("@InvoiceKey", invoiceKey, 0, 0)
            row = d.ExecuteASObject("sptInvoiceGet")
            ' The total stays 0 when the invoice is not found, but the line details are still
            ' queried.
            If Not row Is Nothing Then
                invoiceTotalAmount = u.OverrideNull(row("InvoiceTotalAmount"), 0, 2)
            End If

            d.RemoveParameters(False)
            d.AddParameter("@InvoiceKey", invoiceKey, 0, 0)
            dtInvoiceDetails = d.ExecuteDataTable("sptInvoiceLineGetTree")

        End Sub

    End Class
End Namespace
