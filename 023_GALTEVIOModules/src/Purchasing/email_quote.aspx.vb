' Builds the body of an e-mail about a quote request. Page_Load reads the user, company, contact,
' vendor, quote and quote reply keys from the link, loads the user into s and stops unless the
' company matches. GetData then fills the quote fields, and it clears mlQuoteKey when the quote
' belongs to another company, which ends the load. Next LoadCF runs, the action code picks the
' message and link, and the detail lines go to PageList or PageList2 according to the MultipleQty
' flag that GetData read. The FormatQuantity functions take a detail row and show N/A for any
' quote column whose label is empty.
Imports System.Web
Imports System.Web.Services
Imports Microsoft.VisualBasic
Imports VB = Microsoft.VisualBasic
Imports GALTEVIO
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls

Namespace Purchasing
''' <summary>
''' Fields are set only on the first request; a postback exits Page_Load and leaves them at their
''' defaults.
''' </summary>
Public Class email_quote
    Inherits GALTEVIO.Framework.Page


    ''' <summary>
    ''' Quote header fields filled by GetData from the sptQuoteGet row.
    ''' </summary>
    Protected mlQuoteKey As Long
    Protected mlQuoteNumber As Long
    Protected mlQuoteReplyKey As Long
    Protected mlPurchaseOrderTypeKey As Long
    Protected mlProjectKey As Long
    Protected msSubject As String
    Protected mdteQuoteDate As String
    Protected mdteDueDate As String
    Protected msDescription As String
    Protected mlApprovedReplyKey As Long
    Protected miStatus As Integer
    Protected mlCustomFieldKey As Long
    Protected mlAttachmentKey As Long
    Protected mlSendRepliesTo As Long
    Protected mlHeaderTextKey As Long
    Protected mlFooterTextKey As Long

    Protected msPurchaseOrderTypeName As String
    Protected msProjectNumber As String
    Protected msTaskID As String
    Protected msItemID As String
    Protected mlTaskKey As Long
    Protected mlItemKey As Long
    Protected msSendRepliesToName As String
    ''' <summary>
    ''' Comes from the quote reply row, which is read separately by mlQuoteReplyKey.
    ''' </summary>
    Protected msSpecialComments As String

    Protected mlUserKey As Long
    Protected mlCompanyKey As Long
    Protected miAction As Integer
    Protected msMessage As String
    Protected msEditLink As String
    Protected mlVendorKey As Long

    Protected msCustomFields As String
    Private moCF As New Controls.CustomFields
    Protected WithEvents PageList As DataGrid
    Protected WithEvents PageList2 As DataGrid
    ''' <summary>
    ''' Zero sends the detail lines to PageList; any other value sends them to PageList2.
    ''' </summary>
    Protected miMultipleQty As Integer
    Protected msListClass As String

    Protected mlApprovedQty As Integer
    ''' <summary>
    ''' Labels for up to six quantity columns; an empty label makes the matching FormatQuantity
    ''' function return N/A.
    ''' </summary>
    Protected msQuote1 As String
    Protected msQuote2 As String
    Protected msQuote3 As String
    Protected msQuote4 As String
    Protected msQuote5 As String
    Protected msQuote6 As String


Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
    'CODEGEN: This method call is required by the Web Form Designer
    'Do not modify it using the code editor.
    InitializeComponent()
End Sub

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

#End Region

Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' Put user code to initialize the page here
    Dim lsContactKey As String

    ' The server renders this e-mail body from the link BuildLink encrypts (SMTP.GetBodyFromPage): the
    ' keys are read from that link alone, never from a plain query string or a post.
    If IsPostBack Then Exit Sub
    DualModeQS = False
    ' Kept as text because only action 1 uses it, converting it to Long for the token appended to
    ' the link.
    lsContactKey = u.OverrideBlank(QS("ContactKey", False))
    mlUserKey = CType(u.OverrideBlank(QS("UserKey", False), 0, ""), Long)
    mlCompanyKey = CType(u.OverrideBlank(QS("CompanyKey", False), 0, ""), Long)
    miAction = CType(u.OverrideBlank(QS("Action", False), 0, ""), Int32)

    mlVendorKey = CType(u.OverrideBlank(QS("VendorKey", False), 0, ""), Long)
    
    mlQuoteKey = CType(u.OverrideBlank(QS("QuoteKey", False), 0, ""), Long)
    mlQuoteReplyKey = CType(u.OverrideBlank(QS("QuoteReplyKey", False), 0, ""), Long)

    ' Stops unless the user, company and quote keys are all non-zero; the vendor and reply keys
    ' may be zero.
    If mlUserKey = 0 Or mlCompanyKey = 0 Or mlQuoteKey = 0 Then
        Exit Sub
    End If
    s.Load("user", mlUserKey, False)
    If Not (mlCompanyKey = s.CompanyKey) Then
        Exit Sub
    End If
    If mlQuoteKey = Nothing Then
        Exit Sub
    Else
        GetData()
        ' GetData zeroes the key when the quote's company differs from the link's, so the load
        ' stops before custom fields or links are built for another company's quote.
        If mlQuoteKey = 0 Then
            Exit Sub
        End If
        LoadCF()

        If miAction = 1 Then   'pending notice
            msMessage = "A quote has been requested from you."
            ' Gives the contact a link to the reply page. For example, QuoteKey 7 and
            ' QuoteReplyKey 3 give
            ' ContentSource=../approval/approve_quotereply.aspx&QuoteKey=7&QuoteReplyKey=3 for
            ' BuildLink. The token built from the contact key, the company key and 5 is appended
            ' as &a= after BuildLink's output, so it is not part of the built link.
            msEditLink = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "mobile/content_portal.aspx", "ContentSource=../approval/approve_quotereply.aspx&QuoteKey=" _
                 & mlQuoteKey & "&QuoteReplyKey=" & mlQuoteReplyKey _
            , False) & "&a=" & u.getEncryptedAuthToken(CType(lsContactKey, Long), mlCompanyKey, 5, "")

        ElseIf miAction = 2 Then 'recall notice
            msMessage = "This quote request has been recalled"
            msEditLink = ""
        ElseIf miAction = 3 Then  'complete notice
            msMessage = "The quote you requested has been completed"
            ' Completion links to the quote replies page instead, with no contact token.
            msEditLink = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "mobile/content_portal.aspx", "ContentSource=../purchasing/quote_replies.aspx&QuoteKey=" _
                 & mlQuoteKey & "&QuoteReplyKey=" & mlQuoteReplyKey _
        , False)
        End If
    End If

        ' Set before the grids are bound, because each grid's Theme is taken from mlTheme.
        mlTheme = s.Theme
        msStyle = "../styles.aspx?CK=" & mlCompanyKey

    ' Both branches run sptQuoteDetailGetList for the same key; only the grid that receives the
    ' rows differs.
    If miMultipleQty = 0 Then

            d.RemoveParameters(False)
            d.AddParameter("@QuoteKey", mlQuoteKey, 0, 0)
            PageList.s = s
            PageList.Theme = mlTheme

            PageList.DataSource = d.ExecuteDataView("sptQuoteDetailGetList")

            PageList.DataBind()

        Else

            d.RemoveParameters(False)
            d.AddParameter("@QuoteKey", mlQuoteKey, 0, 0)

            PageList2.DataSource = d.ExecuteDataView("sptQuoteDetailGetList")
            PageList2.s = s
            PageList2.Theme = mlTheme
            PageList2.DataBind()
        End If

        ' LoadCF has already loaded the field set, so only the rendering happens here.
        msCustomFields = moCF.RenderForDisplay(s, False)

    End Sub

    Private Sub GetData()

        ' Execute Get Procedure
        d.RemoveParameters(False)
        d.AddParameter("@QuoteKey", mlQuoteKey, 0, 0)
        row = d.ExecuteDataRow("sptQuoteGet")

        ' With no quote row the fields keep their defaults and mlQuoteKey stays as given, so
        ' Page_Load carries on and the reply is still read.
        If d.Populated Then


            ' A company mismatch clears mlQuoteKey, the signal Page_Load checks, and exits before
            ' the reply row is read.
            If CType(u.OverrideNull(row("CompanyKey"), 0), Long) <> mlCompanyKey Then
                mlQuoteKey = 0
                Exit Sub
            End If

            mlQuoteKey = u.OverrideNull(row("QuoteKey"), 0)
            mlQuoteNumber = u.OverrideNull(row("QuoteNumber"), 0)
            mlPurchaseOrderTypeKey = u.OverrideNull(row("PurchaseOrderTypeKey"), 0)
            mlProjectKey = u.OverrideNull(row("ProjectKey"), 0)
            msSubject = u.OverrideNull(row("Subject"), "")
            mdteQuoteDate = u.OverrideNull(row("QuoteDate"), "")
            mdteDueDate = u.OverrideNull(row("DueDate"), "")
            msDescription = u.OverrideNull(row("Description"), "")
            mlApprovedReplyKey = u.OverrideNull(row("ApprovedReplyKey"), 0)
            miStatus = u.OverrideNull(row("Status"), 0)
            mlCustomFieldKey = u.OverrideNull(row("CustomFieldKey"), 0)
            mlSendRepliesTo = u.OverrideNull(row("SendRepliesTo"), 0)
            mlHeaderTextKey = u.OverrideNull(row("HeaderTextKey"), 0)
            mlFooterTextKey = u.OverrideNull(row("FooterTextKey"), 0)

            msProjectNumber = u.OverrideNull(row("ProjectNumber"), "")
            msTaskID = u.OverrideNull(row("TaskID"), "")
            msItemID = u.OverrideNull(row("ItemID"), "")
            msSendRepliesToName = u.OverrideNull(row("SendRepliesToName"), "")
            msPurchaseOrderTypeName = u.OverrideNull(row("PurchaseOrderTypeName"), "")

            ' An empty type name from the row is shown as General.
            If msPurchaseOrderTypeName = "" Then
                msPurchaseOrderTypeName = "General"
            End If

            miMultipleQty = u.OverrideNull(row("MultipleQty"), 0)
            msQuote1 = u.OverrideNull(row("Quote1"), "")
            msQuote2 = u.OverrideNull(row("Quote2"), "")
            msQuote3 = u.OverrideNull(row("Quote3"), "")
            msQuote4 = u.OverrideNull(row("Quote4"), "")
            msQuote5 = u.OverrideNull(row("Quote5"), "")
            msQuote6 = u.OverrideNull(row("Quote6"), "")


        Else
            ' no record
        End If
        ' The reply is read by its own key from the link, which may be 0; with no row,
        ' msSpecialComments stays Nothing.
        d.RemoveParameters(False)
        d.AddParameter("@QuoteReplyKey", mlQuoteReplyKey, 0, 0)
        row = d.ExecuteDataRow("sptQuoteReplyGet")
        If d.Populated Then
            msSpecialComments = u.OverrideNull(row("SpecialComments"), "")
        Else
            ' no record
        End If
    End Sub

    ''' <summary>
    ''' Only the exact text PO Header selects the header key; any other value selects the footer.
    ''' With no text row the function returns Nothing.
    ''' </summary>
    Protected Function GetText(ByVal TextType As String) As String
        Dim lKey As Long
        If TextType = "PO Header" Then
            lKey = mlHeaderTextKey
        Else
            lKey = mlFooterTextKey
        End If

        d.RemoveParameters(False)
        d.AddParameter("@StandardTextKey", lKey, 0, 0)
        row = d.ExecuteDataRow("sptStandardTextGet")
        If d.Populated Then
            Return u.OverrideNull(row("StandardText"))
        Else
            ' no record
        End If
    End Function

    Private Sub LoadCF()
        moCF.Session = s
        If mlCustomFieldKey = 0 Then
            moCF.FieldSetKey = GetAEFieldSet()
        Else
            moCF.ObjectFieldSetKey = mlCustomFieldKey
        End If
        moCF.GetData()

    End Sub
    ''' <summary>
    ''' Returns the header field set of the quote's order type; with no type key or no type row it
    ''' returns 0, the default for Long.
    ''' </summary>
    Private Function GetAEFieldSet() As Long

    If mlPurchaseOrderTypeKey > 0 Then
        d.RemoveParameters(False)
        d.AddParameter("@PurchaseOrderTypeKey", mlPurchaseOrderTypeKey, 0, 0)
        row = d.ExecuteDataRow("sptPurchaseOrderTypeGet")
        If d.Populated Then
            Return u.OverrideNull(row("HeaderFieldSetKey"), 0)
        End If
    End If

End Function


''' <summary>
''' Builds an HTML anchor to quote_detail.aspx. It carries the quote key, the row's AttachmentKey
''' and PostAction=Remove, with Chr(34) quoting the href.
''' </summary>
Protected Function FormatRemove(ByVal row As DataRowView) As String

    FormatRemove = "<a href=" & Chr(34) & u.BuildLink("quote_detail.aspx", "QuoteKey=" & mlQuoteKey & "&AttachmentKey=" & row("AttachmentKey") & "&PostAction=Remove", False) & Chr(34) & ">Remove</a>"

End Function

''' <summary>
''' Formats the row's Quantity with s.Culture and 3 as the last argument. When msQuote1 is empty,
''' every row shows N/A instead, even if it holds a quantity.
''' </summary>
Protected Function FormatQuantity(ByVal row As DataRowView) As String

    If Len(msQuote1) = 0 Then
        Return "N/A"
    Else
        Return u.FormatNumber(u.OverrideNull(row("Quantity"), 0.0, 2), s.Culture, 3).ToString()
    End If

End Function
''' <summary>
''' Same rule as FormatQuantity, applied to Quantity2 and msQuote2.
''' </summary>
Protected Function FormatQuantity2(ByVal row As DataRowView) As String

    If Len(msQuote2) = 0 Then
        Return "N/A"
    Else
        Return u.FormatNumber(u.OverrideNull(row("Quantity2"), 0.0, 2), s.Culture, 3).ToString()
    End If

End Function
''' <summary>
''' Same rule applied to Quantity3 and msQuote3.
''' </summary>
Protected Function FormatQuantity3(ByVal row As DataRowView) As String

    If Len(msQuote3) = 0 Then
        Return "N/A"
    Else
        Return u.FormatNumber(u.OverrideNull(row("Quantity3"), 0.0, 2), s.Culture, 3).ToString()

    End If

End Function
''' <summary>
''' Same rule applied to Quantity4 and msQuote4.
''' </summary>
Protected Function FormatQuantity4(ByVal row As DataRowView) As String

    If Len(msQuote4) = 0 Then
        Return "N/A"
    Else
        Return u.FormatNumber(u.OverrideNull(row("Quantity4"), 0.0, 2), s.Culture, 3).ToString()
    End If

End Function
''' <summary>
''' Same rule applied to Quantity5 and msQuote5.
''' </summary>
Protected Function FormatQuantity5(ByVal row As DataRowView) As String

    If Len(msQuote5) = 0 Then
        Return "N/A"
    Else
        Return u.FormatNumber(u.OverrideNull(row("Quantity5"), 0.0, 2), s.Culture, 3).ToString()
    End If

End Function
''' <summary>
''' Same rule applied to Quantity6 and msQuote6.
''' </summary>
Protected Function FormatQuantity6(ByVal row As DataRowView) As String

    If Len(msQuote6) = 0 Then
        Return "N/A"
    Else
        Return u.FormatNumber(u.OverrideNull(row("Quantity6"), 0.0, 2), s.Culture, 3).ToString()
    End If

End Function

End Class
End Namespace
