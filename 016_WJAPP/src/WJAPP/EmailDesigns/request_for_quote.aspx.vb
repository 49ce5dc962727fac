' Prepares a request for quote email to a vendor. It works out a due date and builds the reply
' link from the quote reply, contact and company keys and that date. It then loads the quote
' header, the items to quote with their total quantity, and the quote reply row into protected
' fields for the markup.
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.EmailDesigns
Public Class request_for_quote : Inherits EmailBase

#Region "Declarations"
  Protected quoteKey As Long
  Protected quoteReplyKey As Long
  Protected contactKey As Long
  Protected dueDate As String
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

    If Not (initRequest()) Then setResponseAccessDenied() 'user has no access to these settings

    quoteKey = key
    quoteReplyKey = u.OverrideBlank(io("quoteReplyKey"), 0)

    dueDate = u.OverrideBlank(io("dueDate"), f.getCompanyEmailExpirationDaysDefault(u.OverrideBlank(companyKey, 0)))
    contactKey = u.OverrideBlank(io("contactKey"), 0)
    ' A due date that converts to the default Date value is cleared, and any blank date is then
    ' replaced by the current UTC time plus five days.
    If CDate(dueDate) = Nothing Then dueDate = ""
    If dueDate = "" Then
      dueDate = (DateTime.Now.ToUniversalTime).AddDays(5).ToString()
    End If
    quoteLink = appLink("purchasing.requestforquote.reply", quoteReplyKey, "", contactKey, companyKey, dueDate)

    '--------- Quote details 
    d.RemoveParameters()
    d.AddParameter("@QuoteKey", SqlDbType.Int, 16, quoteKey)
    row = d.ExecuteASObject("sptQuoteGet")
    If row IsNot Nothing Then
      ' The heading and quote columns are only set when the quote exists; the Quote columns fall
      ' back to an empty string, ShowProjectNumber to 1 and MultipleQty to 0.
      emailHeading = "|36611|Quote |" & u.OverrideNull(row("QuoteNumber"), 0)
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
    ' Summing over zero rows yields DBNull, which cannot be stored in a Long, so totalQty stays 0
    ' for an empty list; quantities 2 and 3 give 5.
    If dtItemsToQuote.Rows.Count > 0 Then totalQty = dtItemsToQuote.Compute("Sum(Quantity)", "")

    'Get Quote reply data  
    d.RemoveParameters()
    d.AddParameter("@QuoteReplyKey", quoteReplyKey)
    rowQuoteReply = d.ExecuteASObject("sptQuoteReplyGet")

  End Sub

#End Region

End Class
End Namespace
