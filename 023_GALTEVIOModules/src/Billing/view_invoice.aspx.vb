' Shows one invoice, chosen by the InvoiceKey query-string value, with its header values, the
' user-defined labels from its template and a tree of invoice lines, and prints it when the page
' posts back. Page_Load calls GetData first because it fills mlInvoiceTemplateKey and mlLayoutKey,
' which GetTemplateInfo and Print then read. Every query goes through the shared d object, so each
' method clears its parameters before adding its own. GetList binds the line rows to PageList, and
' FormatSubject and FormatAmount turn one line row into HTML for display.
Namespace Billing
Public Class view_invoice
	Inherits GALTEVIO.Framework.ReportPage

	''' <summary>
	''' Starts as the query-string value and is replaced by the stored key when GetData finds the
	''' invoice.
	''' </summary>
	Protected mlInvoiceKey As Long
	''' <summary>
	''' Set from the session company in Page_Load, then overwritten by the invoice row's CompanyKey
	''' when that row is found.
	''' </summary>
	Protected mlCompanyKey As Long
	Protected mlClientKey As Long
	Protected msContactName As String
	Protected mlBillingContactKey As Long
	Protected msInvoiceNumber As String
	''' <summary>
	''' Date values are kept as strings, and a null date becomes "".
	''' </summary>
	Protected mdteInvoiceDate As String
	Protected mdteDueDate As String
	Protected mdtePostingDate As String
	Protected mlTermsKey As Long
	Protected mlARAccountKey As Long
	Protected mlClassKey As Long
	Protected msClassID As String
	Protected mlProjectKey As Long
	Protected msProjectNumber As String
	Protected msProjectName As String
	''' <summary>
	''' Money values are read with a default of 0 and a third argument of 2, and are not
	''' HTML-encoded.
	''' </summary>
	Protected mcRetainerAmount As Double
	Protected mcWriteoffAmount As Double
	Protected mcDiscountAmount As Double
	Protected mcSalesTaxAmount As Double
	Protected mcTotalNonTaxAmount As Double
	Protected mcInvoiceTotalAmount As Double
	Protected mcAmountReceived As Double
	''' <summary>
	''' Turned into display text by StatusName.
	''' </summary>
	Protected miInvoiceStatus As Long
	Protected msHeaderComment As String
	Protected mlSalesTaxKey As Long
	Protected mdteApprovedDate As String
	Protected mlApprovedByKey As Long
	''' <summary>
	''' A value above 0 selects the designer report in Print, but only when mbHasNewLayoutDesign is
	''' also set.
	''' </summary>
	Protected mlLayoutKey As Long
	Protected msApprovalComments As String
	Protected miPosted As Long
	Protected miDownloaded As Short
	''' <summary>
	''' Filled by GetData and then used by GetTemplateInfo to load the label texts below.
	''' </summary>
	Protected mlInvoiceTemplateKey As Long
	Protected msUserDefined1 As String
	Protected msUserDefined2 As String
	Protected msUserDefined3 As String
	Protected msUserDefined4 As String
	Protected msUserDefined5 As String
	Protected msUserDefined6 As String
	Protected msUserDefined7 As String
	Protected msUserDefined8 As String
	Protected msUserDefined9 As String
	Protected msUserDefined10 As String
	Protected miPaid As Long
	Protected miWIPPost As Long
	Protected miAdvanceBill As Short
	Protected miPrinted As Short
	Protected miUseDetail As Short
	Protected msARAccountNumber As String
	Protected msARAccountName As String
	Protected msTerms As String
	Protected msClientName As String
	Protected msClientID As String
	Protected msClassName As String
	Protected miRecurring As Short
	Protected mlRecurringParentKey As Long
	''' <summary>
	''' Caption texts for the ten user-defined values, taken from the invoice's template; they stay
	''' unset when no template row is found.
	''' </summary>
	Protected msLabelUserDefined1 As String
	Protected msLabelUserDefined2 As String
	Protected msLabelUserDefined3 As String
	Protected msLabelUserDefined4 As String
	Protected msLabelUserDefined5 As String
	Protected msLabelUserDefined6 As String
	Protected msLabelUserDefined7 As String
	Protected msLabelUserDefined8 As String
	Protected msLabelUserDefined9 As String
	Protected msLabelUserDefined10 As String
	Protected mbCanGenerate As Boolean
	Protected Account As System.Web.UI.HtmlControls.HtmlTableRow
	Protected ClassID As System.Web.UI.HtmlControls.HtmlTableRow
	Protected mbLocked As Boolean
	Protected PageList As GALTEVIO.Framework.Controls.DataGrid
	Protected tblDetail As System.Web.UI.HtmlControls.HtmlTable
	Protected mbHasNewLayoutDesign As Boolean

#Region " Web Form Designer Generated Code "

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	''' <summary>
	''' The order of these calls matters: GetData must run before GetTemplateInfo and Print, which
	''' read keys it fills.
	''' </summary>
	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		'Put user code to initialize the page here
		InitPage("", "")
		msListingPage = "invoices.aspx"
		mlCompanyKey = s.CompanyKey
		
		mbHasNewLayoutDesign = hasLab("NewLayoutDesign")

		'Get the InvoiceKey from the querystring
		mlInvoiceKey = u.OverrideBlank(QS("InvoiceKey", False), 0, "")

		GetData()
		GetTemplateInfo()
		GetList()

		' Any postback runs Print, whatever control caused it, and it runs before the tab bar is
		' set up.
		If IsPostBack Then
			Print()
		End If

		With ctlFormTabs
			.Theme = mlTheme
			.CCSection = GALTEVIO.Framework.Controls.CCSection.Billing
			.AddCrumb("View Invoice", "")
			' The Print action posts the page back through client script, which reaches the
			' IsPostBack branch above.
			.AddAction("Print", "Submit('Print');", "#")
		End With

		AddField("InvoiceKey", mlInvoiceKey)
	End Sub

	''' <summary>
	''' When the template query returns no row, the label fields keep their previous values and no
	''' error is recorded.
	''' </summary>
	Private Sub GetTemplateInfo()
		'Set parameters for sptInvoiceTemplateGet
		d.RemoveParameters(False)
		d.AddParameter("@InvoiceTemplateKey", mlInvoiceTemplateKey, 0, 0)

		'Execute sptInvoiceTemplateGet stored procedure
		Dim row As DataRow = d.ExecuteDataRow("sptInvoiceTemplateGet")

		If d.Populated Then
			'Set variables from datarow
			msLabelUserDefined1 = u.OverrideNull(row("LabelUserDefined1"))
			msLabelUserDefined2 = u.OverrideNull(row("LabelUserDefined2"))
			msLabelUserDefined3 = u.OverrideNull(row("LabelUserDefined3"))
			msLabelUserDefined4 = u.OverrideNull(row("LabelUserDefined4"))
			msLabelUserDefined5 = u.OverrideNull(row("LabelUserDefined5"))
			msLabelUserDefined6 = u.OverrideNull(row("LabelUserDefined6"))
			msLabelUserDefined7 = u.OverrideNull(row("LabelUserDefined7"))
			msLabelUserDefined8 = u.OverrideNull(row("LabelUserDefined8"))
			msLabelUserDefined9 = u.OverrideNull(row("LabelUserDefined9"))
			msLabelUserDefined10 = u.OverrideNull(row("LabelUserDefined10"))
		End If
	End Sub
	Private Sub GetData()
		'Set parameters for sptInvoiceGet
		d.RemoveParameters(False)
		d.AddParameter("@InvoiceKey", mlInvoiceKey, 0, 0)

		'Execute sptInvoiceGet stored procedure
		row = d.ExecuteDataRow("sptInvoiceGet")

		' Each null column falls back to 0 or "" so that the numeric and string fields always get
		' a usable value.
		If d.Populated Then
			'Set variables from datarow
			mlInvoiceKey = u.OverrideNull(row("InvoiceKey"), 0)
			mlCompanyKey = u.OverrideNull(row("CompanyKey"), 0)
			mlClientKey = u.OverrideNull(row("ClientKey"), 0)
            msClientID = u.OverrideNull(row("ClientID"))
			msContactName = u.OverrideNull(row("ContactName"))
			miAdvanceBill = u.OverrideNull(row("AdvanceBill"), 0)
			' Free-text fields are trimmed and HTML-encoded before they are stored, since they are
			' written into page output; the client name is encoded without trimming.
			msInvoiceNumber = Server.HtmlEncode(Trim(u.OverrideNull(row("InvoiceNumber"))))
			mdteInvoiceDate = u.OverrideNull(row("InvoiceDate"), "")
			mdteDueDate = u.OverrideNull(row("DueDate"), "")
			mdtePostingDate = u.OverrideNull(row("PostingDate"), "")
			mlTermsKey = u.OverrideNull(row("TermsKey"), 0)
			msARAccountNumber = u.OverrideNull(row("ARAccountNumber"))
			
			msClassID = u.OverrideNull(row("ClassID"))
			msProjectNumber = u.OverrideNull(row("ProjectNumber"))
			msProjectName = u.OverrideNull(row("ProjectName"))
			mcRetainerAmount = u.OverrideNull(row("RetainerAmount"), 0, 2)
			mcWriteoffAmount = u.OverrideNull(row("WriteoffAmount"), 0, 2)
			mcDiscountAmount = u.OverrideNull(row("DiscountAmount"), 0, 2)

			mcSalesTaxAmount = u.OverrideNull(row("SalesTaxAmount"), 0, 2)
			mcTotalNonTaxAmount = u.OverrideNull(row("TotalNonTaxAmount"), 0, 2)
			mcInvoiceTotalAmount = u.OverrideNull(row("InvoiceTotalAmount"), 0, 2)
			mcAmountReceived = u.OverrideNull(row("AmountReceived"), 0, 2)
			msHeaderComment = Server.HtmlEncode(Trim(u.OverrideNull(row("HeaderComment"))))
			mlSalesTaxKey = u.OverrideNull(row("SalesTaxKey"), 0)
			miInvoiceStatus = u.OverrideNull(row("InvoiceStatus"), 0)
			mdteApprovedDate = u.OverrideNull(row("ApprovedDate"), "")
			mlApprovedByKey = u.OverrideNull(row("ApprovedByKey"), 0)
			msApprovalComments = Server.HtmlEncode(Trim(u.OverrideNull(row("ApprovalComments"))))
			miPosted = u.OverrideNull(row("Posted"), 0)
			miDownloaded = u.OverrideNull(row("Downloaded"), 0)
			miPrinted = u.OverrideNull(row("Printed"), 0)
			mlInvoiceTemplateKey = u.OverrideNull(row("InvoiceTemplateKey"), 0)
			mlLayoutKey = u.OverrideNull(row("LayoutKey"), 0)

			msUserDefined1 = Server.HtmlEncode(Trim(u.OverrideNull(row("UserDefined1"))))
			msUserDefined2 = Server.HtmlEncode(Trim(u.OverrideNull(row("UserDefined2"))))
			msUserDefined3 = Server.HtmlEncode(Trim(u.OverrideNull(row("UserDefined3"))))
			msUserDefined4 = Server.HtmlEncode(Trim(u.OverrideNull(row("UserDefined4"))))
			msUserDefined5 = Server.HtmlEncode(Trim(u.OverrideNull(row("UserDefined5"))))
			msUserDefined6 = Server.HtmlEncode(Trim(u.OverrideNull(row("UserDefined6"))))
			msUserDefined7 = Server.HtmlEncode(Trim(u.OverrideNull(row("UserDefined7"))))
			msUserDefined8 = Server.HtmlEncode(Trim(u.OverrideNull(row("UserDefined8"))))
			msUserDefined9 = Server.HtmlEncode(Trim(u.OverrideNull(row("UserDefined9"))))
			msUserDefined10 = Server.HtmlEncode(Trim(u.OverrideNull(row("UserDefined10"))))

			msClientName = Server.HtmlEncode(u.OverrideNull(row("ClientName")))
            miPaid = u.OverrideNull(row("Paid"), 0)
            miWIPPost = u.OverrideNull(row("WIPPost"), 0)
            mlRecurringParentKey = u.OverrideNull(row("RecurringParentKey"), 0)
            miUseDetail = u.OverrideNull(row("UseDetail"), 0)
        Else
			'Handle errors
			msErrors = d.ErrorsHTML()
		End If
	End Sub

	Private Sub Print()

		' Both conditions are needed: with layout key 5 and the feature on, the designer report
		' receives "invoiceKey"; with key 5 and the feature off, or with key 0, the standard
		' report receives "InvoiceKeys".
		If mlLayoutKey > 0 And mbHasNewLayoutDesign Then
			AddParam("invoiceKey", mlInvoiceKey)
			RunDORLEMEXReport(New GALTEVIO.Reports.DesignerReports.Invoice, True, Nothing)
		Else
			AddParam("InvoiceKeys", mlInvoiceKey)
			RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.BillingInvoice, True, Nothing)
		End If

    End Sub

    ''' <summary>
    ''' Maps the stored status 1 to 4 to text; any other value, including 0 when no row was found,
    ''' returns Nothing.
    ''' </summary>
    Public Function StatusName() As String
        Select Case miInvoiceStatus
            Case 1
                StatusName = "Not Sent For Approval"
            Case 2
                StatusName = "Sent for Approval"
            Case 3
                StatusName = "Rejected"
            Case 4
                StatusName = "Approved"
        End Select
    End Function
#Region " Uplink Grid "

	''' <summary>
	''' Loads the invoice lines as a parent/child tree and hides the detail table when there are
	''' none.
	''' </summary>
	Private Function GetList()
		'Set parameters for sptInvoiceLineGetTree
        d.RemoveParameters(False)
		d.AddParameter("@InvoiceKey", mlInvoiceKey, 0, 0)

		'Execute sptInvoiceLineGetTree stored procedure
		Dim oView As DataView = d.ExecuteDataView("sptInvoiceLineGetTree")

        tblDetail.Visible = d.Populated

		'Check for a populated list
		If d.Populated Then


			'Do a rollup to get values at each level
			u.RollupValues(oView, "InvoiceLineKey", "ParentLineKey", "TotalAmount", "RollupTotal")

			'Datagrid will handle the formatting
			PageList.s = s
			PageList.Theme = mlTheme

            ' Client or vendor logins do not get the item named "acct" in the grid.
            If s.ClientVendorLogin Then
                PageList.RemoveItem("acct")
            End If

			'Format grid
			PageList.DataSource = oView

			'Bind grid
			PageList.DataBind()
        End If


	End Function

    ''' <summary>
    ''' Indents 10 pixels per tree level, so LineLevel 3 gives margin-left:30px and a null level
    ''' gives 0. Rows with LineType 1 are also bold, and the subject is HTML-encoded.
    ''' </summary>
    Protected Function FormatSubject(ByVal row As DataRowView) As String
        If row("LineType") = 1 Then
            FormatSubject = "<div style=""font-weight:bold; margin-left:" & 10 * u.OverrideNull(row("LineLevel"), 0) & "px"">" & Server.HtmlEncode(u.OverrideNull(row("LineSubject"))) & "</div>"
        Else
            FormatSubject = "<div style=""margin-left:" & 10 * u.OverrideNull(row("LineLevel"), 0) & "px"">" & Server.HtmlEncode(u.OverrideNull(row("LineSubject"))) & "</div>"
        End If
    End Function


    ''' <summary>
    ''' Rows with LineType 1 show their bold rollup total, or a non-breaking space when the rollup
    ''' is 0. Every other row shows its own TotalAmount, even a total of 0, in the session culture
    ''' with 2 decimals.
    ''' </summary>
    Protected Function FormatAmount(ByVal row As DataRowView) As String
        Dim sReturn As String = ""

        If row("LineType") = 1 Then
            If row("RollupTotal") <> 0 Then
                FormatAmount = "<b>" & u.FormatCurrency(row("RollupTotal"), s.Culture, 2) & "</b>"
            Else
                FormatAmount = "&nbsp;"
            End If
        Else
			FormatAmount = u.FormatCurrency(row("TotalAmount"), s.Culture, 2)
        End If

    End Function
#End Region


End Class
End Namespace
