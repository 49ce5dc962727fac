' Builds the split-billing invoice report in one of two modes chosen by the request. With no
' InvoiceNumber, invoices are selected by invoice date range, invoice date, client and payment
' terms through spRptCBSplitBillingUpdate. Otherwise the single invoice is fetched by number
' through spRptCBSplitBillingGetInvoice. Either way the rows are sorted by InvoiceNumber and given
' to rptCBSplitBilling along with the requested invoice template.
Imports GALTEVIO.Framework
Imports GALTEVIO.Common
Imports com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports
  Public Class CBSplitBilling : Inherits Framework.StandardReportBase

#Region " Public Methods "

    Public Sub New()
      MyBase.New()
    End Sub

    Public Overrides Function run(ByVal request As ASObject) As ASObject
      If Not initReport(request) Then Return response

      reportName = "CBSplitBilling"

      rpt = New rptCBSplitBilling

      ' When OverrideBlank yields an empty string for InvoiceNumber, the range mode runs; any
      ' other value ignores the date, client and payment-terms filters entirely.
      If u.OverrideBlank(parms("InvoiceNumber"), "") = "" Then
        d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        d.AddParameter("@StartingInvoiceDate", SqlDbType.DateTime, u.DBDateValue(parms("StartingInvoiceDate"), False))
        d.AddParameter("@ThroughInvoiceDate", SqlDbType.DateTime, u.DBDateValue(parms("ThroughInvoiceDate"), False))
        d.AddParameter("@InvoiceDate", SqlDbType.DateTime, u.DBDateValue(parms("InvoiceDate"), False))
        d.AddParameter("@ClientKey", SqlDbType.Int, u.DBValue(parms("ClientKey")))
        d.AddParameter("@PaymentTermsKey", SqlDbType.Int, u.DBValue(parms("PaymentTermsKey")))
        dv = d.ExecuteDataView("spRptCBSplitBillingUpdate")
      Else
        d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        d.AddParameter("@InvoiceNumber", SqlDbType.VarChar, 50, u.DBValue(parms("InvoiceNumber")))
        dv = d.ExecuteDataView("spRptCBSplitBillingGetInvoice")
      End If

      dv.Sort = "InvoiceNumber"

      If d.Populated Then
        ' InvoiceTemplateKey is copied from the request as is, and is set only when there is data
        ' to render.
        rpt.InvoiceTemplateKey = parms("InvoiceTemplateKey")
        rpt.DataSource = dv
      Else
        appendError("No Data Found")
      End If

      If Not errorsExist Then runReport()

      setEndTime()

      Return response
    End Function

#End Region

  End Class
End Namespace
