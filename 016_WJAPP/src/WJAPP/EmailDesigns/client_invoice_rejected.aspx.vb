' Gathers the data for a rejected client invoice email: the invoice total from one stored
' procedure and the invoice lines as a tree from another. Both are keyed by the request key, and
' the results go into protected fields for the markup.
Namespace WJAPP.EmailDesigns
Public Class client_invoice_rejected
  Inherits EmailBase

  Protected dtInvoiceDetails As DataTable
  Protected invoiceKey As Long
  Protected invoiceTotalAmount As Double
  Protected campaignFullName As String = ""

  Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    If Not (initRequest()) Then setResponseAccessDenied() 'user has no access to these settings

    emailHeading = "|36937|This client invoice has been rejected|"

    invoiceKey = key

    d.RemoveParameters()
    d.AddParameter("@InvoiceKey", invoiceKey)

    row = d.ExecuteASObject("sptInvoiceGet")
    If row IsNot Nothing Then
      ' invoiceTotalAmount keeps 0 when the invoice query returns no row.
      invoiceTotalAmount = u.OverrideNull(row("InvoiceTotalAmount"), 0.0, 2)
    End If

    d.RemoveParameters()
    d.AddParameter("@InvoiceKey", invoiceKey)
    dtInvoiceDetails = d.ExecuteDataTable("sptInvoiceLineGetTree")

  End Sub
End Class
End Namespace
