' Prepares the email telling the quote's owner that a vendor has completed a quote. The link opens
' the quote for editing, and the quote header and the vendor's reply lines are loaded. Each of the
' six total cost columns of those lines is summed for the totals.
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.EmailDesigns
Public Class request_for_quote_reply : Inherits EmailBase

#Region "Declarations"
  Protected quoteKey As Long
  Protected quoteReplyKey As Long
  Protected quoteLink As String
  Protected totalQty As Long
  Protected showProjectNumber As Integer
  Protected multipleQty As Integer
  Protected quote1, quote2, quote3, quote4, quote5, quote6 As String
  Protected totalCost As Double
  Protected totalCost2, totalCost3, totalCost4, totalCost5, totalCost6 As Decimal
  Protected dtQuoteReplyDetails As DataTable
  Protected rowQuoteReply As ASObject
#End Region

#Region "Page Load"
  Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


    If Not (initRequest()) Then setResponseAccessDenied() 'user has no access to these settings

    quoteKey = key
    quoteReplyKey = u.OverrideBlank(io("quoteReplyKey"), 0)
    quoteLink = appLink("purchasing.requestforquote.edit", quoteKey)

    d.RemoveParameters()
    d.AddParameter("@QuoteKey", SqlDbType.Int, 16, quoteKey)
    row = d.ExecuteASObject("sptQuoteGet")
    If row IsNot Nothing Then
      emailHeading = "|36641|Quote " & u.OverrideNull(row("QuoteNumber"), 0) & " has been completed|"
      showProjectNumber = u.OverrideNull(row("ShowProjectNumber"), 1)
      multipleQty = u.OverrideNull(row("MultipleQty"), 0)
      quote1 = u.OverrideNull(row("Quote1"), "")
      quote2 = u.OverrideNull(row("Quote2"), "")
      quote3 = u.OverrideNull(row("Quote3"), "")
      quote4 = u.OverrideNull(row("Quote4"), "")
      quote5 = u.OverrideNull(row("Quote5"), "")
      quote6 = u.OverrideNull(row("Quote6"), "")
    End If

    '--------- Quote Reply details
    d.RemoveParameters()
    d.AddParameter("@QuoteReplyKey", quoteReplyKey)
    d.AddParameter("@QuoteKey", SqlDbType.Int, 16, quoteKey)
    ' Both the reply key and the quote key are passed here, while the later sptQuoteReplyGet call
    ' gets only the reply key.
    dtQuoteReplyDetails = d.ExecuteDataTable("sptQuoteVendorReplyGet")
    ' The sums run only when lines exist, otherwise all six totals keep 0. TotalCost goes into a
    ' Double and the other five into Decimal fields.
    If dtQuoteReplyDetails.Rows.Count > 0 Then
      ' Lines costing 10.5 and 4.25 give a TotalCost of 14.75; TotalCost2 to TotalCost6 are summed
      ' the same way.
      totalCost = u.OverrideNull(dtQuoteReplyDetails.Compute("Sum(TotalCost)", ""), 0.0, 2)
      totalCost2 = u.OverrideNull(dtQuoteReplyDetails.Compute("Sum(TotalCost2)", ""), 0.0, 2)
      totalCost3 = u.OverrideNull(dtQuoteReplyDetails.Compute("Sum(TotalCost3)", ""), 0.0, 2)
      totalCost4 = u.OverrideNull(dtQuoteReplyDetails.Compute("Sum(TotalCost4)", ""), 0.0, 2)
      totalCost5 = u.OverrideNull(dtQuoteReplyDetails.Compute("Sum(TotalCost5)", ""), 0.0, 2)
      totalCost6 = u.OverrideNull(dtQuoteReplyDetails.Compute("Sum(TotalCost6)", ""), 0.0, 2)
    End If

    'Get Quote reply data  
    d.RemoveParameters()
    d.AddParameter("@QuoteReplyKey", quoteReplyKey)
    rowQuoteReply = d.ExecuteASObject("sptQuoteReplyGet")

  End Sub
#End Region

End Class
End Namespace
