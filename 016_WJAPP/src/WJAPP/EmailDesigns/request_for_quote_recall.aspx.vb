' Prepares the email telling a vendor that a quote was recalled. It loads the same quote header,
' item list with total quantity and quote reply row as the request email, but its reply link
' carries only the quote reply key.
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.EmailDesigns
Public Class request_for_quote_recall : Inherits EmailBase

#Region "Declarations"
  Protected quoteKey As Long
  Protected quoteReplyKey As Long
  Protected quoteLink As String
  Protected totalQty As Long
  Protected showProjectNumber As Integer
  Protected multipleQty As Integer
  Protected quote1, quote2, quote3, quote4, quote5, quote6 As String
  Protected dtItemsToQuote As DataTable
  Protected rowQuoteReply As ASObject
#End Region

#Region "Page Load"
  Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


    ' The Return sits in the same single-line If, so a denied request stops here before any key is
    ' read or any query runs.
    If Not (initRequest()) Then setResponseAccessDenied() : Return 'user has no access to these settings

    quoteKey = key
    quoteReplyKey = u.OverrideBlank(io("quoteReplyKey"), 0)
    quoteLink = appLink("purchasing.requestforquote.reply", quoteReplyKey)

    '--------- Quote details 
    d.RemoveParameters()
    d.AddParameter("@QuoteKey", SqlDbType.Int, 16, quoteKey)
    row = d.ExecuteASObject("sptQuoteGet")
    If row IsNot Nothing Then
      ' The heading is only set when the quote exists, and the quote columns fall back to an empty
      ' string, ShowProjectNumber to 1 and MultipleQty to 0.
      emailHeading = "|36622|Quote |" & u.OverrideNull(row("QuoteNumber"), 0) & "|36623| has been recalled|"
      showProjectNumber = u.OverrideNull(row("ShowProjectNumber"), 1)
      multipleQty = u.OverrideNull(row("MultipleQty"), 0)
      quote1 = u.OverrideNull(row("Quote1"), "")
      quote2 = u.OverrideNull(row("Quote2"), "")
      quote3 = u.OverrideNull(row("Quote3"), "")
      quote4 = u.OverrideNull(row("Quote4"), "")
      quote5 = u.OverrideNull(row("Quote5"), "")
      quote6 = u.OverrideNull(row("Quote6"), "")
    End If

    d.RemoveParameters()
    d.AddParameter("@QuoteKey", SqlDbType.Int, 16, quoteKey)
    dtItemsToQuote = d.ExecuteDataTable("sptQuoteDetailGetList")
    ' totalQty stays 0 for an empty list, since a sum over no rows gives DBNull rather than a
    ' number.
    If dtItemsToQuote.Rows.Count > 0 Then totalQty = dtItemsToQuote.Compute("Sum(Quantity)", "")

    'Get Quote reply data  
    d.RemoveParameters()
    d.AddParameter("@QuoteReplyKey", quoteReplyKey)
    rowQuoteReply = d.ExecuteASObject("sptQuoteReplyGet")

  End Sub
#End Region

End Class
End Namespace
