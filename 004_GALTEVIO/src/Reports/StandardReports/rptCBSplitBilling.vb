' Lays out a portrait invoice for each company. Rows are grouped by CompanyKey and then by
' ProjectTypeKey, with one project name per detail row and TotalAmount subtotals at both levels.
' At report start the numeric handlers are attached. Only when InvoiceTemplateKey is above 0 is
' the template row read and then applied, which zeroes the margins, may draw a background image
' and fills the two footer lines. GroupHeader1_Format builds the billing address text for each
' company, and GroupFooter1_Format adds the tax subtotal to the invoice subtotal.
' InvoiceTemplateKey has to be set before the report runs, because ReportStart reads it once.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section

Namespace Reports.StandardReports
Public Class rptCBSplitBilling
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    ''' <summary>
    ''' Holds the key given through InvoiceTemplateKey. GetTemplateSettings may replace it with the
    ''' key read back from the template row, and CustomizeInvoice puts it into the background file
    ''' name.
    ''' </summary>
    Dim mlInvoiceTemplateKey As Long = 0
    ''' <summary>
    ''' Footer text from the template row. It stays Nothing when no template is loaded or no row is
    ''' found.
    ''' </summary>
    Private msFooterMessage As String
    ''' <summary>
    ''' Last row returned by the template lookup, read only inside GetTemplateSettings.
    ''' </summary>
    Private row As System.Data.DataRow
    Private d As GALTEVIO.Framework.DAL = New GALTEVIO.Framework.DAL
    Private f As New GALTEVIO.Framework.Functions
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    ''' <summary>
    ''' Groups by CompanyKey, keeps each group together and repeats on every page, so each page of a
    ''' company's invoice carries its header.
    ''' </summary>
    Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Public WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    ''' <summary>
    ''' Starts a new page after each company's totals, so the next company's invoice begins on a
    ''' fresh sheet.
    ''' </summary>
    Public WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Public WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
    Private txtProjectName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Subtotal of TotalAmount over the current company group, read back in GroupFooter1_Format.
    ''' </summary>
    Private InvoiceSubTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        loadLanguage("{'txtGF2TotalHours':{},'Field3':{},'txtFooterComment2':{},'txtHeader2':{},'txtProjectName':{},'txtTotalAmount':{},'txtFooterComment':{},'Field2':{},'SalesTaxAmount':{},'Field5':{},'Revision2':{},'txtBillingAddress':{},'InvoiceSubTotal':{},'lblInvoiceHeading':{}}")
    End Sub

    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptCBSplitBilling))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtProjectName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.txtFooterComment = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line2 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.txtFooterComment2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label32 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Revision2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Field3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label9 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Field5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtBillingAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.InvoiceSubTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.SalesTaxAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label5 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF2TotalHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        CType(Me.txtProjectName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFooterComment, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFooterComment2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label32, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Revision2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBillingAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InvoiceSubTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SalesTaxAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2TotalHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtProjectName})
        Me.Detail.Height = 0.125!
        Me.Detail.Name = "Detail"
        '
        'txtProjectName
        '
        Me.txtProjectName.Border.BottomColor = System.Drawing.Color.Black
        Me.txtProjectName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtProjectName.Border.LeftColor = System.Drawing.Color.Black
        Me.txtProjectName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtProjectName.Border.RightColor = System.Drawing.Color.Black
        Me.txtProjectName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtProjectName.Border.TopColor = System.Drawing.Color.Black
        Me.txtProjectName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtProjectName.DataField = "ProjectName"
        Me.txtProjectName.Height = 0.125!
        Me.txtProjectName.Left = 0.56!
        Me.txtProjectName.Name = "txtProjectName"
        Me.txtProjectName.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
        Me.txtProjectName.Tag = "detail"
        Me.txtProjectName.Text = Nothing
        Me.txtProjectName.Top = 0.0!
        Me.txtProjectName.Width = 5.9375!
        '
        'ReportHeader
        '
        Me.ReportHeader.CanShrink = True
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Height = 0.0!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'PageHeader
        '
        Me.PageHeader.Height = 0.0!
        Me.PageHeader.Name = "PageHeader"
        '
        'PageFooter
        '
        Me.PageFooter.CanShrink = True
        Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtFooterComment, Me.Line2, Me.txtFooterComment2})
        Me.PageFooter.Height = 0.7604167!
        Me.PageFooter.Name = "PageFooter"
        '
        'txtFooterComment
        '
        Me.txtFooterComment.Border.BottomColor = System.Drawing.Color.Black
        Me.txtFooterComment.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtFooterComment.Border.LeftColor = System.Drawing.Color.Black
        Me.txtFooterComment.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtFooterComment.Border.RightColor = System.Drawing.Color.Black
        Me.txtFooterComment.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtFooterComment.Border.TopColor = System.Drawing.Color.Black
        Me.txtFooterComment.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtFooterComment.CanShrink = True
        Me.txtFooterComment.ClassName = "Footer"
        Me.txtFooterComment.Height = 0.1875!
        Me.txtFooterComment.Left = 0.5625!
        Me.txtFooterComment.Name = "txtFooterComment"
        Me.txtFooterComment.Style = "color: Black; text-align: center; "
        Me.txtFooterComment.Text = Nothing
        Me.txtFooterComment.Top = 0.0625!
        Me.txtFooterComment.Width = 6.359375!
        '
        'Line2
        '
        Me.Line2.Border.BottomColor = System.Drawing.Color.Black
        Me.Line2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line2.Border.LeftColor = System.Drawing.Color.Black
        Me.Line2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line2.Border.RightColor = System.Drawing.Color.Black
        Me.Line2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line2.Border.TopColor = System.Drawing.Color.Black
        Me.Line2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line2.Height = 0.0!
        Me.Line2.Left = 0.5625!
        Me.Line2.LineStyle = GrapeCity.ActiveReports.SectionReportModel.LineStyle.Dot
        Me.Line2.LineWeight = 1.0!
        Me.Line2.Name = "Line2"
        Me.Line2.Top = 0.3125!
        Me.Line2.Width = 6.375!
        Me.Line2.X1 = 0.5625!
        Me.Line2.X2 = 6.9375!
        Me.Line2.Y1 = 0.3125!
        Me.Line2.Y2 = 0.3125!
        '
        'txtFooterComment2
        '
        Me.txtFooterComment2.Border.BottomColor = System.Drawing.Color.Black
        Me.txtFooterComment2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtFooterComment2.Border.LeftColor = System.Drawing.Color.Black
        Me.txtFooterComment2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtFooterComment2.Border.RightColor = System.Drawing.Color.Black
        Me.txtFooterComment2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtFooterComment2.Border.TopColor = System.Drawing.Color.Black
        Me.txtFooterComment2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtFooterComment2.CanShrink = True
        Me.txtFooterComment2.ClassName = "Footer"
        Me.txtFooterComment2.Height = 0.1875!
        Me.txtFooterComment2.Left = 0.5625!
        Me.txtFooterComment2.Name = "txtFooterComment2"
        Me.txtFooterComment2.Style = "color: Teal; text-align: center; "
        Me.txtFooterComment2.Text = Nothing
        Me.txtFooterComment2.Top = 0.3541667!
        Me.txtFooterComment2.Width = 6.359375!
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label1, Me.Field2, Me.Label32, Me.Revision2, Me.Label2, Me.Field3, Me.Label9, Me.Field5, Me.txtBillingAddress, Me.Line1})
        Me.GroupHeader1.DataField = "CompanyKey"
        Me.GroupHeader1.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.All
        Me.GroupHeader1.Height = 1.229167!
        Me.GroupHeader1.Name = "GroupHeader1"
        Me.GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.All
        '
        'Label1
        '
        Me.Label1.Border.BottomColor = System.Drawing.Color.Black
        Me.Label1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label1.Border.LeftColor = System.Drawing.Color.Black
        Me.Label1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label1.Border.RightColor = System.Drawing.Color.Black
        Me.Label1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label1.Border.TopColor = System.Drawing.Color.Black
        Me.Label1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label1.Height = 0.1875!
        Me.Label1.HyperLink = Nothing
        Me.Label1.Left = 5.6875!
        Me.Label1.Name = "Label1"
        Me.Label1.Style = "ddo-char-set: 0; text-align: right; font-weight: normal; font-size: 8.25pt; "
        Me.Label1.Text = "Invoice # : "
        Me.Label1.Top = 0.1875!
        Me.Label1.Width = 0.9375!
        '
        'Field2
        '
        Me.Field2.Border.BottomColor = System.Drawing.Color.Black
        Me.Field2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field2.Border.LeftColor = System.Drawing.Color.Black
        Me.Field2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field2.Border.RightColor = System.Drawing.Color.Black
        Me.Field2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field2.Border.TopColor = System.Drawing.Color.Black
        Me.Field2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field2.DataField = "InvoiceNumber"
        Me.Field2.Height = 0.1875!
        Me.Field2.Left = 6.625!
        Me.Field2.Name = "Field2"
        Me.Field2.Style = "ddo-char-set: 0; font-weight: normal; font-size: 8.25pt; "
        Me.Field2.Text = Nothing
        Me.Field2.Top = 0.1875!
        Me.Field2.Width = 1.25!
        '
        'Label32
        '
        Me.Label32.Border.BottomColor = System.Drawing.Color.Black
        Me.Label32.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label32.Border.LeftColor = System.Drawing.Color.Black
        Me.Label32.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label32.Border.RightColor = System.Drawing.Color.Black
        Me.Label32.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label32.Border.TopColor = System.Drawing.Color.Black
        Me.Label32.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label32.Height = 0.1875!
        Me.Label32.HyperLink = Nothing
        Me.Label32.Left = 5.6875!
        Me.Label32.Name = "Label32"
        Me.Label32.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Label32.Text = "Invoice Date : "
        Me.Label32.Top = 0.375!
        Me.Label32.Width = 0.9375!
        '
        'Revision2
        '
        Me.Revision2.Border.BottomColor = System.Drawing.Color.Black
        Me.Revision2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Revision2.Border.LeftColor = System.Drawing.Color.Black
        Me.Revision2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Revision2.Border.RightColor = System.Drawing.Color.Black
        Me.Revision2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Revision2.Border.TopColor = System.Drawing.Color.Black
        Me.Revision2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Revision2.DataField = "InvoiceDate"
        Me.Revision2.Height = 0.1875!
        Me.Revision2.Left = 6.625!
        Me.Revision2.Name = "Revision2"
        Me.Revision2.OutputFormat = resources.GetString("Revision2.OutputFormat")
        Me.Revision2.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.Revision2.Text = Nothing
        Me.Revision2.Top = 0.375!
        Me.Revision2.Width = 1.25!
        '
        'Label2
        '
        Me.Label2.Border.BottomColor = System.Drawing.Color.Black
        Me.Label2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label2.Border.LeftColor = System.Drawing.Color.Black
        Me.Label2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label2.Border.RightColor = System.Drawing.Color.Black
        Me.Label2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label2.Border.TopColor = System.Drawing.Color.Black
        Me.Label2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label2.Height = 0.1875!
        Me.Label2.HyperLink = Nothing
        Me.Label2.Left = 5.6875!
        Me.Label2.Name = "Label2"
        Me.Label2.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Label2.Text = "Due Date : "
        Me.Label2.Top = 0.5625!
        Me.Label2.Width = 0.9375!
        '
        'Field3
        '
        Me.Field3.Border.BottomColor = System.Drawing.Color.Black
        Me.Field3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field3.Border.LeftColor = System.Drawing.Color.Black
        Me.Field3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field3.Border.RightColor = System.Drawing.Color.Black
        Me.Field3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field3.Border.TopColor = System.Drawing.Color.Black
        Me.Field3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field3.DataField = "DueDate"
        Me.Field3.Height = 0.1875!
        Me.Field3.Left = 6.625!
        Me.Field3.Name = "Field3"
        Me.Field3.OutputFormat = resources.GetString("Field3.OutputFormat")
        Me.Field3.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.Field3.Text = Nothing
        Me.Field3.Top = 0.5625!
        Me.Field3.Width = 1.25!
        '
        'Label9
        '
        Me.Label9.Border.BottomColor = System.Drawing.Color.Black
        Me.Label9.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label9.Border.LeftColor = System.Drawing.Color.Black
        Me.Label9.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label9.Border.RightColor = System.Drawing.Color.Black
        Me.Label9.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label9.Border.TopColor = System.Drawing.Color.Black
        Me.Label9.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label9.Height = 0.1875!
        Me.Label9.HyperLink = Nothing
        Me.Label9.Left = 5.6875!
        Me.Label9.Name = "Label9"
        Me.Label9.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Label9.Text = "Terms : "
        Me.Label9.Top = 0.75!
        Me.Label9.Width = 0.9375!
        '
        'Field5
        '
        Me.Field5.Border.BottomColor = System.Drawing.Color.Black
        Me.Field5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field5.Border.LeftColor = System.Drawing.Color.Black
        Me.Field5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field5.Border.RightColor = System.Drawing.Color.Black
        Me.Field5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field5.Border.TopColor = System.Drawing.Color.Black
        Me.Field5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field5.DataField = "TermsDescription"
        Me.Field5.Height = 0.1875!
        Me.Field5.Left = 6.625!
        Me.Field5.Name = "Field5"
        Me.Field5.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.Field5.Text = Nothing
        Me.Field5.Top = 0.75!
        Me.Field5.Width = 1.25!
        '
        'txtBillingAddress
        '
        Me.txtBillingAddress.Border.BottomColor = System.Drawing.Color.Black
        Me.txtBillingAddress.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtBillingAddress.Border.LeftColor = System.Drawing.Color.Black
        Me.txtBillingAddress.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtBillingAddress.Border.RightColor = System.Drawing.Color.Black
        Me.txtBillingAddress.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtBillingAddress.Border.TopColor = System.Drawing.Color.Black
        Me.txtBillingAddress.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtBillingAddress.CanShrink = True
        Me.txtBillingAddress.ClassName = "Address"
        Me.txtBillingAddress.Height = 0.875!
        Me.txtBillingAddress.Left = 0.56!
        Me.txtBillingAddress.Name = "txtBillingAddress"
        Me.txtBillingAddress.Style = ""
        Me.txtBillingAddress.Text = Nothing
        Me.txtBillingAddress.Top = 0.125!
        Me.txtBillingAddress.Width = 2.5!
        '
        'Line1
        '
        Me.Line1.Border.BottomColor = System.Drawing.Color.Black
        Me.Line1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line1.Border.LeftColor = System.Drawing.Color.Black
        Me.Line1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line1.Border.RightColor = System.Drawing.Color.Black
        Me.Line1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line1.Border.TopColor = System.Drawing.Color.Black
        Me.Line1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line1.Height = 0.0!
        Me.Line1.Left = 0.5!
        Me.Line1.LineWeight = 1.0!
        Me.Line1.Name = "Line1"
        Me.Line1.Top = 1.125!
        Me.Line1.Width = 7.5!
        Me.Line1.X1 = 0.5!
        Me.Line1.X2 = 8.0!
        Me.Line1.Y1 = 1.125!
        Me.Line1.Y2 = 1.125!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.InvoiceSubTotal, Me.Label3, Me.Label4, Me.SalesTaxAmount, Me.txtTotalAmount, Me.Label5})
        Me.GroupFooter1.Height = 0.6666667!
        Me.GroupFooter1.Name = "GroupFooter1"
        Me.GroupFooter1.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
        '
        'InvoiceSubTotal
        '
        Me.InvoiceSubTotal.Border.BottomColor = System.Drawing.Color.Black
        Me.InvoiceSubTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.InvoiceSubTotal.Border.LeftColor = System.Drawing.Color.Black
        Me.InvoiceSubTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.InvoiceSubTotal.Border.RightColor = System.Drawing.Color.Black
        Me.InvoiceSubTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.InvoiceSubTotal.Border.TopColor = System.Drawing.Color.Black
        Me.InvoiceSubTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.InvoiceSubTotal.DataField = "TotalAmount"
        Me.InvoiceSubTotal.Height = 0.125!
        Me.InvoiceSubTotal.Left = 7.0!
        Me.InvoiceSubTotal.Name = "InvoiceSubTotal"
        Me.InvoiceSubTotal.OutputFormat = resources.GetString("InvoiceSubTotal.OutputFormat")
        Me.InvoiceSubTotal.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.InvoiceSubTotal.SummaryGroup = "GroupHeader1"
        Me.InvoiceSubTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.InvoiceSubTotal.Text = Nothing
        Me.InvoiceSubTotal.Top = 0.0!
        Me.InvoiceSubTotal.Width = 0.875!
        '
        'Label3
        '
        Me.Label3.Border.BottomColor = System.Drawing.Color.Black
        Me.Label3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label3.Border.LeftColor = System.Drawing.Color.Black
        Me.Label3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label3.Border.RightColor = System.Drawing.Color.Black
        Me.Label3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label3.Border.TopColor = System.Drawing.Color.Black
        Me.Label3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label3.Height = 0.1875!
        Me.Label3.HyperLink = Nothing
        Me.Label3.Left = 6.0!
        Me.Label3.Name = "Label3"
        Me.Label3.Style = "ddo-char-set: 0; text-align: right; font-weight: normal; font-size: 8.25pt; "
        Me.Label3.Text = "Invoice Subtotal"
        Me.Label3.Top = 0.0!
        Me.Label3.Width = 0.9375!
        '
        'Label4
        '
        Me.Label4.Border.BottomColor = System.Drawing.Color.Black
        Me.Label4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label4.Border.LeftColor = System.Drawing.Color.Black
        Me.Label4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label4.Border.RightColor = System.Drawing.Color.Black
        Me.Label4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label4.Border.TopColor = System.Drawing.Color.Black
        Me.Label4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label4.Height = 0.1875!
        Me.Label4.HyperLink = Nothing
        Me.Label4.Left = 5.8125!
        Me.Label4.Name = "Label4"
        Me.Label4.Style = "ddo-char-set: 0; text-align: right; font-weight: normal; font-size: 8.25pt; "
        Me.Label4.Text = "Administrative Fees"
        Me.Label4.Top = 0.1875!
        Me.Label4.Width = 1.125!
        '
        'SalesTaxAmount
        '
        Me.SalesTaxAmount.Border.BottomColor = System.Drawing.Color.Black
        Me.SalesTaxAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.SalesTaxAmount.Border.LeftColor = System.Drawing.Color.Black
        Me.SalesTaxAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.SalesTaxAmount.Border.RightColor = System.Drawing.Color.Black
        Me.SalesTaxAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.SalesTaxAmount.Border.TopColor = System.Drawing.Color.Black
        Me.SalesTaxAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.SalesTaxAmount.DataField = "SalesTaxAmount"
        Me.SalesTaxAmount.Height = 0.125!
        Me.SalesTaxAmount.Left = 7.0!
        Me.SalesTaxAmount.Name = "SalesTaxAmount"
        Me.SalesTaxAmount.OutputFormat = resources.GetString("SalesTaxAmount.OutputFormat")
        Me.SalesTaxAmount.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.SalesTaxAmount.SummaryGroup = "GroupHeader1"
        Me.SalesTaxAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.SalesTaxAmount.Text = Nothing
        Me.SalesTaxAmount.Top = 0.1875!
        Me.SalesTaxAmount.Width = 0.875!
        '
        'txtTotalAmount
        '
        Me.txtTotalAmount.Border.BottomColor = System.Drawing.Color.Black
        Me.txtTotalAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalAmount.Border.LeftColor = System.Drawing.Color.Black
        Me.txtTotalAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalAmount.Border.RightColor = System.Drawing.Color.Black
        Me.txtTotalAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalAmount.Border.TopColor = System.Drawing.Color.Black
        Me.txtTotalAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalAmount.Height = 0.125!
        Me.txtTotalAmount.Left = 7.0!
        Me.txtTotalAmount.Name = "txtTotalAmount"
        Me.txtTotalAmount.OutputFormat = resources.GetString("txtTotalAmount.OutputFormat")
        Me.txtTotalAmount.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtTotalAmount.SummaryGroup = "GroupHeader1"
        Me.txtTotalAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotalAmount.Text = Nothing
        Me.txtTotalAmount.Top = 0.375!
        Me.txtTotalAmount.Width = 0.875!
        '
        'Label5
        '
        Me.Label5.Border.BottomColor = System.Drawing.Color.Black
        Me.Label5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label5.Border.LeftColor = System.Drawing.Color.Black
        Me.Label5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label5.Border.RightColor = System.Drawing.Color.Black
        Me.Label5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label5.Border.TopColor = System.Drawing.Color.Black
        Me.Label5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label5.Height = 0.1875!
        Me.Label5.HyperLink = Nothing
        Me.Label5.Left = 5.8125!
        Me.Label5.Name = "Label5"
        Me.Label5.Style = "ddo-char-set: 0; text-align: right; font-weight: normal; font-size: 8.25pt; "
        Me.Label5.Text = "Invoice Total"
        Me.Label5.Top = 0.375!
        Me.Label5.Width = 1.125!
        '
        'GroupHeader2
        '
        Me.GroupHeader2.CanShrink = True
        Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader2, Me.txtGF2TotalHours})
        Me.GroupHeader2.DataField = "ProjectTypeKey"
        Me.GroupHeader2.Height = 0.1979167!
        Me.GroupHeader2.Name = "GroupHeader2"
        Me.GroupHeader2.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
        '
        'txtHeader2
        '
        Me.txtHeader2.Border.BottomColor = System.Drawing.Color.Black
        Me.txtHeader2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHeader2.Border.LeftColor = System.Drawing.Color.Black
        Me.txtHeader2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHeader2.Border.RightColor = System.Drawing.Color.Black
        Me.txtHeader2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHeader2.Border.TopColor = System.Drawing.Color.Black
        Me.txtHeader2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHeader2.DataField = "ProjectTypeName"
        Me.txtHeader2.Height = 0.125!
        Me.txtHeader2.Left = 0.5!
        Me.txtHeader2.Name = "txtHeader2"
        Me.txtHeader2.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 7pt; vertical-al" &
    "ign: middle; "
        Me.txtHeader2.Text = Nothing
        Me.txtHeader2.Top = 0.0!
        Me.txtHeader2.Width = 6.0!
        '
        'txtGF2TotalHours
        '
        Me.txtGF2TotalHours.Border.BottomColor = System.Drawing.Color.Black
        Me.txtGF2TotalHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGF2TotalHours.Border.LeftColor = System.Drawing.Color.Black
        Me.txtGF2TotalHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGF2TotalHours.Border.RightColor = System.Drawing.Color.Black
        Me.txtGF2TotalHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGF2TotalHours.Border.TopColor = System.Drawing.Color.Black
        Me.txtGF2TotalHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGF2TotalHours.DataField = "TotalAmount"
        Me.txtGF2TotalHours.Height = 0.125!
        Me.txtGF2TotalHours.Left = 7.0!
        Me.txtGF2TotalHours.Name = "txtGF2TotalHours"
        Me.txtGF2TotalHours.OutputFormat = resources.GetString("txtGF2TotalHours.OutputFormat")
        Me.txtGF2TotalHours.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtGF2TotalHours.SummaryGroup = "GroupHeader2"
        Me.txtGF2TotalHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF2TotalHours.Text = Nothing
        Me.txtGF2TotalHours.Top = 0.0!
        Me.txtGF2TotalHours.Width = 0.875!
        '
        'GroupFooter2
        '
        Me.GroupFooter2.Height = 0.1875!
        Me.GroupFooter2.Name = "GroupFooter2"
        '
        'rptCBSplitBilling
        '
        Me.MasterReport = False
        OleDBDataSource1.ConnectionString = ""
        OleDBDataSource1.SQL = ""
        Me.DataSource = OleDBDataSource1
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Portrait
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 8.0!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.GroupHeader2)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter2)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fo" &
            "nt-size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bo" &
            "ld; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fo" &
            "nt-size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        Me.WatermarkAlignment = GrapeCity.ActiveReports.SectionReportModel.PictureAlignment.TopLeft
        CType(Me.txtProjectName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFooterComment, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFooterComment2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label32, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Revision2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBillingAddress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InvoiceSubTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SalesTaxAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2TotalHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

	Private WithEvents Label1 As GrapeCity.ActiveReports.SectionReportModel.Label
	Private WithEvents Field2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents Label32 As GrapeCity.ActiveReports.SectionReportModel.Label
	Private WithEvents Revision2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents Label2 As GrapeCity.ActiveReports.SectionReportModel.Label
	Private WithEvents Field3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents Label9 As GrapeCity.ActiveReports.SectionReportModel.Label
	Private WithEvents txtBillingAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox
	''' <summary>
	''' Groups by ProjectTypeKey within a company and repeats on each page. Its header shows the
	''' type name and the TotalAmount subtotal for that type.
	''' </summary>
	Public WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
	Public WithEvents txtHeader2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Public WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
	Private WithEvents txtGF2TotalHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Friend WithEvents Line1 As GrapeCity.ActiveReports.SectionReportModel.Line
	Private WithEvents Label3 As GrapeCity.ActiveReports.SectionReportModel.Label
	Private WithEvents Label4 As GrapeCity.ActiveReports.SectionReportModel.Label
	''' <summary>
	''' Subtotal of SalesTaxAmount over the company group, printed beside the Administrative Fees
	''' label.
	''' </summary>
	Private WithEvents SalesTaxAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtTotalAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents Label5 As GrapeCity.ActiveReports.SectionReportModel.Label
	Private WithEvents Field5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Public WithEvents Image1 As GrapeCity.ActiveReports.SectionReportModel.Picture
	Private WithEvents lblInvoiceHeading As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtFooterComment As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Friend WithEvents Line2 As GrapeCity.ActiveReports.SectionReportModel.Line
	Private WithEvents txtFooterComment2 As GrapeCity.ActiveReports.SectionReportModel.TextBox

    Public Property InvoiceTemplateKey() As Long
        Get
            Return mlInvoiceTemplateKey
        End Get
        Set(value As Long)
            mlInvoiceTemplateKey = value
        End Set
    End Property

    Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format

    End Sub

    Private Sub rptCBSplitBilling_ReportStart(sender As Object, e As EventArgs) Handles MyBase.ReportStart
        Call addNumericControlEventHandlers(Me)

        ' Key 0 keeps the plain layout with 0.5 in margins.
        If mlInvoiceTemplateKey > 0 Then
            ' GetTemplateSettings must run first, because CustomizeInvoice splits the footer text
            ' it loads and builds the image name from the key it may rewrite.
            Call GetTemplateSettings()
            Call CustomizeInvoice()
        End If
    End Sub

    ''' <summary>
    ''' Runs for each company group, including its repeats on later pages. For example, a company
    ''' name, an address block and bill box 12 give the name line, the formatted address, a blank
    ''' line, then Billbox: 12.
    ''' </summary>
    Private Sub GroupHeader1_Format(sender As Object, e As EventArgs) Handles GroupHeader1.Format
        Dim sAddress As String = ""

        ' Any exception is swallowed, which leaves txtBillingAddress with whatever text it held
        ' before this call.
        Try
            ' The company line is added only when the name is non-empty after null handling.
            If Len(GALTEVIO.OverrideNull(Fields("CompanyName").Value)) > 0 Then
                sAddress = Fields("CompanyName").Value & vbNewLine

            End If

            sAddress = sAddress & formatAddress(Fields("Address1").Value, Fields("Address2").Value,
                                    Fields("Address3").Value, Fields("City").Value, Fields("State").Value,
                                    Fields("PostalCode").Value, Fields("Country").Value)

            ' The blank line separates the bill box from the address. Trim then removes any
            ' leading or trailing line breaks.
            sAddress = sAddress & vbNewLine & vbNewLine & "Billbox: " & Fields("BillBox").Value
            txtBillingAddress.Text = sAddress.ToString.Trim

        Catch ex As Exception
            'do nothing
        End Try
    End Sub

    Private Sub GroupFooter1_Format(sender As Object, e As EventArgs) Handles GroupFooter1.Format
        ' This total is built here because txtTotalAmount has no DataField, so its own subtotal
        ' would be empty. Nulls count as 0, so 1250.00 + 35.50 gives 1285.50.
        txtTotalAmount.Value = OverrideNull(InvoiceSubTotal.Value, 0.0, 2) + OverrideNull(SalesTaxAmount.Value, 0.0, 2)
    End Sub

    ''' <summary>
    ''' Reads one template row through the stored procedure sptInvoiceTemplateGet, using its own
    ''' local DAL rather than the field d.
    ''' </summary>
    Private Sub GetTemplateSettings()
        Dim d As New GALTEVIO.Framework.DAL

        d.AddParameter("@InvoiceTemplateKey", mlInvoiceTemplateKey, 0, 0)
        row = d.ExecuteDataRow("sptInvoiceTemplateGet")

        If d.Populated Then
            ' If no template row is found, the key keeps its value and msFooterMessage stays
            ' Nothing.
            mlInvoiceTemplateKey = OverrideNull(row("InvoiceTemplateKey"), 0L)
            msFooterMessage = OverrideNull(row("FooterMessage"), "")

        End If

    End Sub

    ''' <summary>
    ''' Called from ReportStart only after GetTemplateSettings, before any section is formatted.
    ''' </summary>
    Private Sub CustomizeInvoice()
        Dim sLogoPath As String
        Dim FooterMessages() As String

        ' Zero margins let the background image cover the whole sheet. The printed controls keep
        ' their own left offsets of about 0.5 in.
        With Me.PageSettings.Margins
            .Left = 0
            .Right = 0
            .Top = 0
            .Bottom = 0
        End With

        ' The file name is appended straight onto this path, so the path must already end with a
        ' directory separator.
        sLogoPath = Helper.LogoPath(rootPath, "", Nothing)

        ' The image file has no extension, for example "invoice7" for key 7. If the file is
        ' missing, no background is drawn and the page header stays at height 0.
        If Helper.FileExists(sLogoPath & "invoice" & mlInvoiceTemplateKey) Then

            ' The whole file is read into memory and wrapped in a stream, rather than the image
            ' being loaded from the file path.
            Dim aByte As Byte() = IO.File.ReadAllBytes(sLogoPath & "invoice" & mlInvoiceTemplateKey)

            Dim ms As New IO.MemoryStream(aByte)

            ' The memory stream stays open because Image.FromStream needs it for as long as the
            ' image is used.
            Me.Watermark = System.Drawing.Image.FromStream(ms)

            ' Reserves header space equal to the image height in inches plus a 0.025 in gap, so
            ' group content starts below the background. For example, 300 px at 150 dpi gives 2.0
            ' + 0.025 = 2.025 in.
            PageHeader.Height = CSng(Me.Watermark.Height / Me.Watermark.VerticalResolution + 0.025)

        End If

        ' add the footer
        FooterMessages = Split(msFooterMessage, "*")
        ' Text before the first "*" prints in black and text after it in teal. Anything after a
        ' second "*" is dropped.
        Me.txtFooterComment.Text = FooterMessages(0)
        ' The first part is always present, because a Nothing or empty message splits into one
        ' empty element, so FooterMessages(0) exists and the black line is then blank.
        Me.txtFooterComment.Visible = True
        ' find the * to separate the footer for different color sizes

        If FooterMessages.Length > 1 Then
            ' For example, Thank you*Please pay by the due date gives a black first line and a
            ' teal second line below the dotted rule.
            Me.txtFooterComment2.Text = FooterMessages(1)
            Me.txtFooterComment2.Visible = True

        End If


    End Sub

End Class
End Namespace
