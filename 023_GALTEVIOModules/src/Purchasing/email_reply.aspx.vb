' Builds a page, on first request only, showing one vendor's reply to a purchasing quote, with
' quote header values, custom fields and the options the vendor priced per detail line. Page_Load
' checks the user, company and quote keys, then runs GetQuoteInfo, GetData, LoadCF and
' GetDetailList in that order, each filling page fields the next step reads. The data helper d is
' shared, so each query clears its parameters first, and the moCF custom-field control is reused
' by the footer builders. When the quote uses multiple quantities, the bound detail list is
' skipped and RenderMultipleQuotes builds the option tables as HTML text.
Imports GALTEVIO.Framework

Namespace Purchasing
Partial Class email_reply
    Inherits GALTEVIO.Framework.ReportPage
    Private msSort As String = ""
    ''' <summary>
    ''' Keys and status for the quote and reply; GetQuoteInfo and GetData may reset mlQuoteKey or
    ''' mlQuoteReplyKey to 0 when a loaded row fails its ownership check.
    ''' </summary>
    Protected mlQuoteKey, mlQuoteNumber As Long, miQuoteStatus As Integer, mlUserKey, mlCompanyKey, mlQuoteReplyKey, mlQuoteReplyNumber As Long
    ''' <summary>
    ''' Dates are kept as text exactly as read from the reply row, with an empty string when the
    ''' column is null.
    ''' </summary>
    Protected msSubject, mdteQuoteDate, mdteDueDate, msDescription, msSpecialComments As String
    Protected mlQuoteReplyStatus As Long
    Protected msStatusName, msVendorName, msEmail As String
    Protected mbHasDetail As Boolean = False
    Protected msCustomFields As String
    ''' <summary>
    ''' One control instance serves both LoadCF and the footer builders, so each footer call
    ''' overwrites the field set key that LoadCF chose.
    ''' </summary>
    Private moCF As New GALTEVIO.Framework.Controls.CustomFields
    Protected mlCustomFieldKey As Long
    Protected mlPurchaseOrderTypeKey As Long
    ''' <summary>
    ''' Set only when the reply row's QuoteKey matches, and only from the reply detail row, not the
    ''' quote row.
    ''' </summary>
    Protected mRowQuote As DataRow
    Protected msEditLink As String
    Protected miMultipleQty As Integer
    Protected msListClass As String
    Protected mlApprovedQty As Integer
    ''' <summary>
    ''' Option labels for up to six priced variants; FormatCostMultiple shows an option's row only
    ''' when that row's own label column is non-empty.
    ''' </summary>
    Protected msQuote1, msQuote2, msQuote3, msQuote4, msQuote5, msQuote6 As String

#Region " Web Form Designer Generated Code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The server renders this e-mail body from the link BuildLink encrypts (SMTP.GetBodyFromPage): the
        ' keys are read from that link alone, never from a plain query string or a post.
        If IsPostBack Then Exit Sub
        DualModeQS = False
        ' A missing or blank key becomes 0, which the check below treats as nothing to render.
        mlUserKey = u.OverrideBlank(QS("UserKey", False), 0, "")
        mlCompanyKey = u.OverrideBlank(QS("CompanyKey", False), 0, "")
        mlQuoteReplyKey = u.OverrideBlank(QS("QuoteReplyKey", False), 0, "")
        mlQuoteKey = u.OverrideBlank(QS("QuoteKey", False), 0, "")

        If mlUserKey = 0 Or mlCompanyKey = 0 Or mlQuoteKey = 0 Then Exit Sub

        ' Loads the session for the given user so its company can be compared with the requested
        ' company before anything is read.
        s.Load("user", mlUserKey, False)
        If mlCompanyKey <> s.CompanyKey Then Exit Sub

        mlTheme = s.Theme
        ' The stylesheet link carries the company key, for example CompanyKey 12 gives
        ' "../styles.aspx?CK=12".
        msStyle = "../styles.aspx?CK=" & mlCompanyKey

        ' Runs first because it may zero mlQuoteKey and sets the custom-field and
        ' multiple-quantity values that later steps read.
        GetQuoteInfo()

        ' Both links use the key values as they stand before GetData runs its own check on the
        ' reply key.
        msListingPage = u.BuildLink("quote_replies.aspx", "QuoteKey=" & mlQuoteKey, False)
        msEditLink = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "mobile/content_portal.aspx", "ContentSource=../purchasing/quote_replies.aspx&QuoteKey=" & mlQuoteKey & "&QuoteReplyKey=" & mlQuoteReplyKey, False)

        GetData()

        mbAddMode = False

        ' Needs mlCustomFieldKey and mlPurchaseOrderTypeKey from GetQuoteInfo, so it must follow
        ' it.
        LoadCF()

        GetDetailList()

        ' Runs after GetData, so a reply key that failed its quote check is passed on as 0.
        AddField("AddMode", mbAddMode)
        AddField("QuoteReplyKey", mlQuoteReplyKey)
        AddField("QuoteKey", mlQuoteKey)
        AddField("QuoteReplyNumber", mlQuoteReplyNumber)

    End Sub

    Private Sub Cancel()
        ' Depends on msListingPage, which Page_Load sets only after the key and company checks
        ' pass.
        Response.Redirect(msListingPage)
    End Sub

    Private Sub GetData()

        d.RemoveParameters(False)
        ' Clears parameters left by the previous query on the shared helper before adding this
        ' one.
        d.AddParameter("@QuoteReplyKey", SqlDbType.Int, 16, mlQuoteReplyKey, 0, 0)
        row = d.ExecuteDataRow("sptQuoteReplyGetDetail")

        ' A reply that belongs to another quote is dropped: for example, if GetQuoteInfo zeroed
        ' mlQuoteKey after a company mismatch, a reply row with QuoteKey 40 no longer matches 0,
        ' so the reply key becomes 0.
        If d.Populated AndAlso u.OverrideNull(row("QuoteKey"), 0) <> mlQuoteKey Then
            mlQuoteReplyKey = 0
            Exit Sub
        End If

        'Quote
        mRowQuote = row

        If d.Populated Then
            mlQuoteReplyNumber = u.OverrideNull(row("QuoteReplyNumber"), 0)
            mlQuoteReplyStatus = u.OverrideNull(row("QuoteReplyStatus"), 0)
            ' Needs mlQuoteReplyStatus assigned on the line above.
            msStatusName = GetStatusString()
            msSubject = u.OverrideNull(row("Subject"), "")
            mdteQuoteDate = u.OverrideNull(row("QuoteDate"), "")
            mdteDueDate = u.OverrideNull(row("DueDate"), "")
            msDescription = u.OverrideNull(row("Description"), "")
            msSpecialComments = u.OverrideNull(row("SpecialComments"), "")
            msVendorName = u.OverrideNull(row("VendorName"), "")
            msEmail = u.OverrideNull(row("Email"), "")


        End If

    End Sub

    Private Sub GetQuoteInfo()

        d.RemoveParameters(False)
        d.AddParameter("@QuoteKey", mlQuoteKey, 0, 0)
        row = d.ExecuteDataRow("sptQuoteGet")

        If d.Populated Then
            ' A quote from another company zeroes mlQuoteKey and leaves every other quote field at
            ' its default.
            If row("CompanyKey") <> s.CompanyKey Then
                mlQuoteKey = 0
                Exit Sub
            End If
            mlQuoteNumber = u.OverrideNull(row("QuoteNumber"), 0)
            miQuoteStatus = CInt(u.OverrideNull(row("Status"), 0))
            mlCustomFieldKey = u.OverrideNull(row("CustomFieldKey"), 0)
            mlPurchaseOrderTypeKey = u.OverrideNull(row("PurchaseOrderTypeKey"), 0)
            ' A value above 0 switches the page from the bound detail list to the HTML built by
            ' RenderMultipleQuotes.
            miMultipleQty = CInt(u.OverrideNull(row("MultipleQty"), 0))

            msQuote1 = u.OverrideNull(row("Quote1"), "")
            msQuote2 = u.OverrideNull(row("Quote2"), "")
            msQuote3 = u.OverrideNull(row("Quote3"), "")
            msQuote4 = u.OverrideNull(row("Quote4"), "")
            msQuote5 = u.OverrideNull(row("Quote5"), "")
            msQuote6 = u.OverrideNull(row("Quote6"), "")

            ' Marks detail present from the stored count; GetDetailDV can also set this flag
            ' later.
            If u.OverrideNull(row("DetailCount"), 0) > 0 Then
                mbHasDetail = True
            End If

        End If

    End Sub

    Private Sub GetDetailList()
        ' With multiple quantities the list is not bound, so its query does not run here.
        If miMultipleQty > 0 Then
            Exit Sub
        End If
        DtlList.s = s
        DtlList.Theme = mlTheme
        ' Runs after the list's session and theme are set, since binding happens on the next line.
        DtlList.DataSource = GetDetailDV()
        DtlList.DataBind()
    End Sub

    Private Function GetDetailDV() As DataView

        d.RemoveParameters(False)
        ' Uses both keys, so a reply key reset to 0 by GetData queries with 0.
        d.AddParameter("@QuoteKey", mlQuoteKey, 0, 0)
        d.AddParameter("@QuoteReplyKey", mlQuoteReplyKey, 0, 0)
        Dim dv As DataView = d.ExecuteDataView("sptQuoteVendorReplyGet")

        ' Sets the flag to true when rows come back, and never clears it.
        If d.Populated Then
            mbHasDetail = True
        End If

        Return dv

    End Function

    Protected Function RenderMultipleQuotes() As String
        ' Starts at "list2" so the first toggle in FormatCostMultiple gives "list1"; three rows
        ' come out as list1, list2, list1.
        msListClass = "list2"
        Dim dv As DataView = GetDetailDV()
        ' With no rows the function returns Nothing, because the implicit return value is never
        ' assigned.
        If dv.Count > 0 Then
            Dim rowView As DataRowView
            For Each rowView In dv
                ' Concatenating onto the unassigned return value treats it as an empty string on
                ' the first pass.
                RenderMultipleQuotes = RenderMultipleQuotes & FormatCostMultiple(rowView)
            Next
        End If
    End Function

    Private Function GetStatusString() As String

        ' Any status other than 1, 2 or 3 leaves the result as Nothing.
        Select Case mlQuoteReplyStatus
            Case 1
                GetStatusString = "No Reply"
            Case 2
                GetStatusString = "Reply Not Finalized"
            Case 3
                GetStatusString = "Reply Completed"
        End Select

    End Function

    Private Sub LoadCF()

        moCF.Session = s
        ' A quote with its own custom-field key shows that object's values. Otherwise the header
        ' field set of its purchase order type is used, and GetAEFieldSet returns 0 when no type
        ' or type row is found.
        If mlCustomFieldKey = 0 Then
            moCF.FieldSetKey = GetAEFieldSet()
        Else
            moCF.ObjectFieldSetKey = mlCustomFieldKey
        End If
        moCF.GetData()

    End Sub

    Private Function GetAEFieldSet() As Long

        ' Without a purchase order type no query runs, and the result is 0.
        If mlPurchaseOrderTypeKey > 0 Then
            d.RemoveParameters(False)
            d.AddParameter("@PurchaseOrderTypeKey", mlPurchaseOrderTypeKey, 0, 0)
            row = d.ExecuteDataRow("sptPurchaseOrderTypeGet")
            If d.Populated Then
                Return u.OverrideNull(row("HeaderFieldSetKey"), 0)
            End If
        End If

        Return 0

    End Function

    Protected Function FormatFooter(ByVal row As DataRowView) As String

        ' Each detail row may carry its own custom-field key, which replaces the key moCF held
        ' from LoadCF.
        Dim lCF As Long = u.OverrideNull(row("CustomFieldKey"), 0)
        If lCF > 0 Then
            With moCF
                .ObjectFieldSetKey = lCF
                .GetData()
                FormatFooter = "<table border='0' cellspacing='0' cellpadding='0'>" & .RenderForDisplay(s, False) & "</table>"
            End With
        End If
        Dim sDesc As String = u.OverrideNull(row("LongDescription"), "")
        If sDesc.Length > 0 Then
            ' Line breaks in the long description become HTML breaks; the text is inserted without
            ' encoding, while comments are HTML-encoded below.
            FormatFooter = FormatFooter & Replace(row("LongDescription"), vbCrLf, "<br>", , , CompareMethod.Binary) & "<br>"
        End If
        ' If the row has no custom fields and no description, the result is just the encoded
        ' comments.
        FormatFooter = FormatFooter & Server.HtmlEncode(u.OverrideNull(row("Comments"), ""))

    End Function

    Protected Function FormatFooterMultiple(ByVal row As DataRowView) As String

        Dim lCF As Long = u.OverrideNull(row("CustomFieldKey"), 0)
        If lCF > 0 Then
            With moCF
                .ObjectFieldSetKey = lCF
                .GetData()
                ' Same field-set swap as FormatFooter, so moCF keeps the last detail row's key
                ' after rendering.
                FormatFooterMultiple = "<table border='0' cellspacing='0' cellpadding='0'>" & .RenderForDisplay(s, False) & "</table>"
            End With
        End If
        Dim sShortDesc As String = u.OverrideNull(row("ShortDescription"), "")
        If sShortDesc.Length > 0 Then
            FormatFooterMultiple = FormatFooterMultiple & Replace(row("ShortDescription"), vbCrLf, "<br>", , , CompareMethod.Binary) & "<br>"
        End If
        Dim sLongDesc As String = u.OverrideNull(row("LongDescription"), "")
        If sLongDesc.Length > 0 Then
            FormatFooterMultiple = FormatFooterMultiple & Replace(row("LongDescription"), vbCrLf, "<br>", , , CompareMethod.Binary) & "<br>"
        End If
        ' The textarea name joins the detail key with a suffix, for example QuoteDetailKey 57
        ' gives "57_Comments", so one comment box can exist for each detail line.
        FormatFooterMultiple = FormatFooterMultiple & "<br>Comments:<br><textarea rows=3 cols=60 name='" & row("QuoteDetailKey") & "_Comments' class='textbox'>" & Server.HtmlEncode(u.OverrideNull(row("Comments"), "")) & "</textarea>"

    End Function

	Protected Function FormatCostMultiple(ByVal row As DataRowView) As String

        Dim sb As New System.Text.StringBuilder

        ' Toggling here, once per call, gives every row of one detail table the same class, and
        ' alternates the class between consecutive detail tables.
        If msListClass = "list2" Then
            msListClass = "list1"
        Else
            msListClass = "list2"
        End If

        Dim lQuoteDetailKey As Long = u.OverrideNull(row("QuoteDetailKey"), 0)
        Dim sQty As String

		sb.Append("<table cellpadding='0' cellspacing='0' border='0'>")
		sb.Append("<tr>")
		sb.Append("<td class='listheader'>&nbsp;</td><td class='listheader'>Option</td><td class='listheader'>Qty</td><td class='listheader'>Units</td><td class='listheader'>Unit Cost</td><td class='listheader'>Total Cost</td>")
		sb.Append("</tr>")
		' Option 1 reads the unsuffixed columns (Quantity, UnitDescription, UnitCost, TotalCost);
		' options 2 to 6 read the same names with the matching digit suffix.
		If Len(u.OverrideNull(row("Quote1"), "")) > 0 Then
            ' Quantity is formatted to three decimals in the session culture, while costs below
            ' are rounded to two, for example 4.567 shows as 4.57.
            sQty = u.FormatNumber(row("Quantity"), s.Culture, 3)
            sb.Append("<tr><td width='1' class='" & msListClass & "'>&nbsp;</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>" & Server.HtmlEncode(u.OverrideNull(row("Quote1"), "")) & "</td>")
            sb.Append("<td class='" & msListClass & "' width='70'>" & sQty & "</td>")
            sb.Append("<td class='" & msListClass & "' width='70'>" & HtmlOrSpace(row("UnitDescription")) & "</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>" & Math.Round(u.OverrideNull(row("UnitCost"), 0.0, 2), 2) & "</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>" & Math.Round(u.OverrideNull(row("TotalCost"), 0.0, 2), 2) & "</td>")
            sb.Append("</tr>")
        End If
        If Len(u.OverrideNull(row("Quote2"), "")) > 0 Then
            sQty = u.FormatNumber(row("Quantity2"), s.Culture, 3)
            sb.Append("<tr><td width='1' class='" & msListClass & "'>&nbsp;</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>" & Server.HtmlEncode(u.OverrideNull(row("Quote2"), "")) & "</td>")
            sb.Append("<td class='" & msListClass & "' width='70'>" & sQty & "</td>")
            sb.Append("<td class='" & msListClass & "' width='70'>" & HtmlOrSpace(row("UnitDescription2")) & "</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>" & Math.Round(u.OverrideNull(row("UnitCost2"), 0.0, 2), 2) & "</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>" & Math.Round(u.OverrideNull(row("TotalCost2"), 0.0, 2), 2) & "</td>")
            sb.Append("</tr>")
        End If
        If Len(u.OverrideNull(row("Quote3"), "")) > 0 Then
            sQty = u.FormatNumber(row("Quantity3"), s.Culture, 3)
            sb.Append("<tr><td width='1' class='" & msListClass & "'>&nbsp;</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>" & Server.HtmlEncode(u.OverrideNull(row("Quote3"), "")) & "</td>")
            sb.Append("<td class='" & msListClass & "' width='70'>" & sQty & "</td>")
            sb.Append("<td class='" & msListClass & "' width='70'>" & HtmlOrSpace(row("UnitDescription3")) & "</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>" & Math.Round(u.OverrideNull(row("UnitCost3"), 0.0, 2), 2) & "</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>" & Math.Round(u.OverrideNull(row("TotalCost3"), 0.0, 2), 2) & "</td>")
            sb.Append("</tr>")
        End If
        If Len(u.OverrideNull(row("Quote4"), "")) > 0 Then
            sQty = u.FormatNumber(row("Quantity4"), s.Culture, 3)
            sb.Append("<tr><td width='1' class='" & msListClass & "'>&nbsp;</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>" & Server.HtmlEncode(u.OverrideNull(row("Quote4"), "")) & "</td>")
            sb.Append("<td class='" & msListClass & "' width='70'>" & sQty & "</td>")
            sb.Append("<td class='" & msListClass & "' width='70'>" & HtmlOrSpace(row("UnitDescription4")) & "</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>" & Math.Round(u.OverrideNull(row("UnitCost4"), 0.0, 2), 2) & "</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>" & Math.Round(u.OverrideNull(row("TotalCost4"), 0.0, 2), 2) & "</td>")
            sb.Append("</tr>")
        End If
        If Len(u.OverrideNull(row("Quote5"), "")) > 0 Then
            sQty = u.FormatNumber(row("Quantity5"), s.Culture, 3)
            sb.Append("<tr><td width='1' class='" & msListClass & "'>&nbsp;</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>" & Server.HtmlEncode(u.OverrideNull(row("Quote5"), "")) & "</td>")
            sb.Append("<td class='" & msListClass & "' width='70'>" & sQty & "</td>")
            sb.Append("<td class='" & msListClass & "' width='70'>" & HtmlOrSpace(row("UnitDescription5")) & "</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>" & Math.Round(u.OverrideNull(row("UnitCost5"), 0.0, 2), 2) & "</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>" & Math.Round(u.OverrideNull(row("TotalCost5"), 0.0, 2), 2) & "</td>")
            sb.Append("</tr>")
        End If
        If Len(u.OverrideNull(row("Quote6"), "")) > 0 Then
            sQty = u.FormatNumber(row("Quantity6"), s.Culture, 3)
            sb.Append("<tr><td width='1' class='" & msListClass & "'>&nbsp;</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>" & Server.HtmlEncode(u.OverrideNull(row("Quote6"), "")) & "</td>")
            sb.Append("<td class='" & msListClass & "' width='70'>" & sQty & "</td>")
            sb.Append("<td class='" & msListClass & "' width='70'>" & HtmlOrSpace(row("UnitDescription6")) & "</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>" & Math.Round(u.OverrideNull(row("UnitCost6"), 0.0, 2), 2) & "</td>")
            sb.Append("<td class='" & msListClass & "' width='100'>" & Math.Round(u.OverrideNull(row("TotalCost6"), 0.0, 2), 2) & "</td>")
            sb.Append("</tr>")
        End If


        ' The footer cell spans the five columns after the blank first column and holds custom
        ' fields, descriptions and the comments box.
        sb.Append("<tr><td class='" & msListClass & "'>&nbsp;</td><td class='" & msListClass & "' colspan=5>")
        sb.Append(FormatFooterMultiple(row))
        sb.Append("</td>")
        sb.Append("</tr>")

        sb.Append("</table>")

        Return sb.ToString

    End Function

End Class
End Namespace
