' Prints request-for-quote pages, one QuoteReplyKey group per request, with a line-number column,
' a description column and up to six quote columns whose headings come from the Quote1 to Quote6
' fields. ReportStart and POHeader_Format each run GetQuoteOptions, SetVisibility and CalcWidths
' in that order, because the last two read the miNumQuotes and miQuoteOption values that the first
' one fills. PONumberHeader_Format stores the request's row in moPrevFields and fills the two
' address blocks. POFooter_Format later reads QuoteKey from that stored row to load the spec sheet
' subreport. The mbFooterInProcess flag is set in POFooter_Format and cleared in
' PONumberFooter_AfterPrint, and in between it stops the header from overwriting that row.
' Detail_Format and POHeader_Format fill the custom field subreports through GetCF, and
' CalcHeights evens out the column header row before it prints.
Namespace Modules.Reports.SourceFiles
''' <summary>
''' Sections print in the order InitializeComponent adds them. The three group headers are all keyed
''' on QuoteReplyKey, so each request opens with the page banner, then its instructions and header
''' custom fields, then the column header row.
''' </summary>
Public Class rptQuoteMultiple

  Inherits GrapeCity.ActiveReports.SectionReport
  ''' <summary>
  ''' Its OverrideNull calls turn null field values into the given default, either "" or 0, before
  ''' they are tested.
  ''' </summary>
  Private u As New GALTEVIO.Framework.Utilities


  Protected msQuote1 As String
  Protected msQuote2 As String
  Protected msQuote3 As String
  Protected msQuote4 As String
  Protected msQuote5 As String
  Protected msQuote6 As String
  ''' <summary>
  ''' This counts the non-empty quote labels of the current row, from 0 to 6. SetVisibility and
  ''' CalcWidths use it as their loop bound.
  ''' </summary>
  Protected miNumQuotes As Integer
  ''' <summary>
  ''' Both arrays are sized 0 to 6, but GetQuoteOptions fills at most indexes 0 to 5.
  ''' </summary>
  Private msQuoteLabel(6) As String
  ''' <summary>
  ''' Each entry holds the option number, 1 to 6, of the label at the same index in msQuoteLabel. It
  ''' tells the later Select Case blocks which lblQuoteN, LineN and LineTN to use.
  ''' </summary>
  Private miQuoteOption(6) As Integer
  ''' <summary>
  ''' This holds the row saved at the last request header, for use by that request's footer.
  ''' </summary>
  Private moPrevFields As PrevReportFields
  ''' <summary>
  ''' This is true from POFooter_Format until PONumberFooter_AfterPrint.
  ''' </summary>
  Private mbFooterInProcess As Boolean
#Region "ActiveReports Designer generated code"
  Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
  Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
  ''' <summary>
  ''' This group repeats on every page of a request, including pages with no detail rows, so the
  ''' banner and addresses head each page.
  ''' </summary>
  Private WithEvents PONumberHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
  Private WithEvents POHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
  ''' <summary>
  ''' This repeats on each page, so the quote column headings reappear above continued detail rows.
  ''' </summary>
  Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
  Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
  Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
  Private WithEvents POFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
  ''' <summary>
  ''' This section has zero height and prints at the bottom. Its AfterPrint event marks the end of a
  ''' request's footers.
  ''' </summary>
  Private WithEvents PONumberFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
  Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
  Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
  Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
  Private txtCompanyName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Public Image1 As GrapeCity.ActiveReports.SectionReportModel.Picture = Nothing
  Private lblTopLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private Label20 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
  Private Shape1 As GrapeCity.ActiveReports.SectionReportModel.Shape = Nothing
  Private txtPOAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private Field16 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private Field2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private Field3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private Field4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private Field5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private Label1 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
  Private Label2 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
  Private Label8 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
  Private Label9 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
  Private Label26 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
  Private txtSpecialInstructions As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  ''' <summary>
  ''' POHeader_Format gives this a new custom field report for each request.
  ''' </summary>
  Private CFHeaderReport As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
  Private Field28 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Public lblQuote2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Public lblQuote1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Public lblQuote3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Public lblQuote4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Public lblQuote5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Public lblQuote6 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Public lblQuote As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Public lblLineNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtComments As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtDescription As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtLineNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  ''' <summary>
  ''' Detail_Format gives this a new custom field report for each detail row.
  ''' </summary>
  Private CFDetailReport As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
  ''' <summary>
  ''' These rules sit under the quote cells of each detail row. They show only for quote options in
  ''' use, and CalcWidths positions them.
  ''' </summary>
  Private Line1 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
  Private Line2 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
  Private Line3 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
  Private Line4 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
  Private Line5 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
  Private Line6 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
  ''' <summary>
  ''' These footer rules copy the left edge and width of the matching LineN, so the total rules line
  ''' up under the detail rules.
  ''' </summary>
  Private LineT1 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
  Private LineT2 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
  Private LineT3 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
  Private LineT4 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
  Private LineT5 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
  Private LineT6 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
  Private lblTotal As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
  Private Field29 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  ''' <summary>
  ''' POFooter_Format loads the spec sheet list for the request into this subreport.
  ''' </summary>
  Private srSpec As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
  ''' <summary>
  ''' Page numbers count per QuoteReplyKey group. lblPage2 runs within the group and lblPage4 holds
  ''' the group's page total, giving "Page # Of m" for each request.
  ''' </summary>
  Private lblPage2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private lblPage4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private lblPage1 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
  Private lblPage3 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing

  ''' <summary>
  ''' InitializeComponent builds every section and control. Event handlers below rely on those
  ''' controls already existing.
  ''' </summary>
  Public Sub New()
    MyBase.New()
    InitializeComponent()
  End Sub

  'NOTE: The following procedure is required by the ActiveReports Designer
  'It can be modified using the ActiveReports Designer.
  Private Sub InitializeComponent()
    Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptQuoteMultiple))
    Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
    Me.txtComments = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtDescription = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtLineNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.CFDetailReport = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
    Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
    Me.Line2 = New GrapeCity.ActiveReports.SectionReportModel.Line()
    Me.Line3 = New GrapeCity.ActiveReports.SectionReportModel.Line()
    Me.Line4 = New GrapeCity.ActiveReports.SectionReportModel.Line()
    Me.Line5 = New GrapeCity.ActiveReports.SectionReportModel.Line()
    Me.Line6 = New GrapeCity.ActiveReports.SectionReportModel.Line()
    Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
    Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
    Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
    Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
    Me.lblPage2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.lblPage4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.lblPage1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
    Me.lblPage3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
    Me.PONumberHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
    Me.txtCompanyName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.Image1 = New GrapeCity.ActiveReports.SectionReportModel.Picture()
    Me.lblTopLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.Label20 = New GrapeCity.ActiveReports.SectionReportModel.Label()
    Me.Shape1 = New GrapeCity.ActiveReports.SectionReportModel.Shape()
    Me.txtPOAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.Field16 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.Field3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.Field4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.Field5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
    Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
    Me.Label8 = New GrapeCity.ActiveReports.SectionReportModel.Label()
    Me.Label9 = New GrapeCity.ActiveReports.SectionReportModel.Label()
    Me.Label26 = New GrapeCity.ActiveReports.SectionReportModel.Label()
    Me.PONumberFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
    Me.POHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
    Me.txtSpecialInstructions = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.CFHeaderReport = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
    Me.Field28 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.POFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
    Me.LineT1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
    Me.LineT2 = New GrapeCity.ActiveReports.SectionReportModel.Line()
    Me.LineT3 = New GrapeCity.ActiveReports.SectionReportModel.Line()
    Me.LineT4 = New GrapeCity.ActiveReports.SectionReportModel.Line()
    Me.LineT5 = New GrapeCity.ActiveReports.SectionReportModel.Line()
    Me.LineT6 = New GrapeCity.ActiveReports.SectionReportModel.Line()
    Me.lblTotal = New GrapeCity.ActiveReports.SectionReportModel.Label()
    Me.Field29 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.srSpec = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
    Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
    Me.lblQuote2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.lblQuote1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.lblQuote3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.lblQuote4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.lblQuote5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.lblQuote6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.lblQuote = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.lblLineNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
    CType(Me.txtComments, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtDescription, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtLineNumber, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.lblPage2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.lblPage4, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.lblPage1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.lblPage3, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtAddress, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Image1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label20, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtPOAddress, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field16, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field3, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field4, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field5, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label8, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label9, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label26, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtSpecialInstructions, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field28, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.lblTotal, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field29, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.lblQuote2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.lblQuote1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.lblQuote3, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.lblQuote4, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.lblQuote5, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.lblQuote6, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.lblQuote, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.lblLineNumber, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
    '
    'Detail
    '
    Me.Detail.CanShrink = True
    Me.Detail.ColumnSpacing = 0!
    Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtComments, Me.txtDescription, Me.txtLineNumber, Me.CFDetailReport, Me.Line1, Me.Line2, Me.Line3, Me.Line4, Me.Line5, Me.Line6})
    Me.Detail.Height = 0.65625!
    Me.Detail.Name = "Detail"
    '
    'txtComments
    '
    Me.txtComments.Border.BottomColor = System.Drawing.Color.Black
    Me.txtComments.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtComments.Border.LeftColor = System.Drawing.Color.Black
    Me.txtComments.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtComments.Border.RightColor = System.Drawing.Color.Black
    Me.txtComments.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtComments.Border.TopColor = System.Drawing.Color.Black
    Me.txtComments.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtComments.CanShrink = True
    Me.txtComments.DataField = "LongDescription"
    Me.txtComments.Height = 0.15625!
    Me.txtComments.Left = 0.59375!
    Me.txtComments.Name = "txtComments"
    Me.txtComments.Style = "ddo-char-set: 1; font-size: 8pt; "
    Me.txtComments.Text = Nothing
    Me.txtComments.Top = 0.3125!
    Me.txtComments.Width = 6.78125!
    '
    'txtDescription
    '
    Me.txtDescription.Border.BottomColor = System.Drawing.Color.Black
    Me.txtDescription.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtDescription.Border.LeftColor = System.Drawing.Color.Black
    Me.txtDescription.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtDescription.Border.RightColor = System.Drawing.Color.Black
    Me.txtDescription.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtDescription.Border.TopColor = System.Drawing.Color.Black
    Me.txtDescription.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtDescription.DataField = "ShortDescription"
    Me.txtDescription.Height = 0.15625!
    Me.txtDescription.Left = 0.59375!
    Me.txtDescription.Name = "txtDescription"
    Me.txtDescription.OutputFormat = resources.GetString("txtDescription.OutputFormat")
    Me.txtDescription.Style = "ddo-char-set: 1; text-align: left; font-size: 8pt; "
    Me.txtDescription.Text = Nothing
    Me.txtDescription.Top = 0.0625!
    Me.txtDescription.Width = 3.03125!
    '
    'txtLineNumber
    '
    Me.txtLineNumber.Border.BottomColor = System.Drawing.Color.Black
    Me.txtLineNumber.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtLineNumber.Border.LeftColor = System.Drawing.Color.Black
    Me.txtLineNumber.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtLineNumber.Border.RightColor = System.Drawing.Color.Black
    Me.txtLineNumber.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtLineNumber.Border.TopColor = System.Drawing.Color.Black
    Me.txtLineNumber.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtLineNumber.DataField = "LineNumber"
    Me.txtLineNumber.Height = 0.15625!
    Me.txtLineNumber.Left = 0.0!
    Me.txtLineNumber.Name = "txtLineNumber"
    Me.txtLineNumber.Style = "ddo-char-set: 1; text-align: center; font-size: 8pt; "
    Me.txtLineNumber.Text = Nothing
    Me.txtLineNumber.Top = 0.0625!
    Me.txtLineNumber.Width = 0.5625!
    '
    'CFDetailReport
    '
    Me.CFDetailReport.Border.BottomColor = System.Drawing.Color.Black
    Me.CFDetailReport.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.CFDetailReport.Border.LeftColor = System.Drawing.Color.Black
    Me.CFDetailReport.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.CFDetailReport.Border.RightColor = System.Drawing.Color.Black
    Me.CFDetailReport.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.CFDetailReport.Border.TopColor = System.Drawing.Color.Black
    Me.CFDetailReport.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.CFDetailReport.CloseBorder = False
    Me.CFDetailReport.Height = 0.1875!
    Me.CFDetailReport.Left = 0.59375!
    Me.CFDetailReport.Name = "CFDetailReport"
    Me.CFDetailReport.Report = Nothing
    Me.CFDetailReport.Top = 0.46875!
    Me.CFDetailReport.Width = 6.8125!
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
    Me.Line1.Left = 3.8125!
    Me.Line1.LineWeight = 1.0!
    Me.Line1.Name = "Line1"
    Me.Line1.Top = 0.28125!
    Me.Line1.Width = 0.375!
    Me.Line1.X1 = 3.8125!
    Me.Line1.X2 = 4.1875!
    Me.Line1.Y1 = 0.28125!
    Me.Line1.Y2 = 0.28125!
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
    Me.Line2.Left = 6.15625!
    Me.Line2.LineWeight = 1.0!
    Me.Line2.Name = "Line2"
    Me.Line2.Top = 0.28125!
    Me.Line2.Width = 1.28125!
    Me.Line2.X1 = 6.15625!
    Me.Line2.X2 = 7.4375!
    Me.Line2.Y1 = 0.28125!
    Me.Line2.Y2 = 0.28125!
    '
    'Line3
    '
    Me.Line3.Border.BottomColor = System.Drawing.Color.Black
    Me.Line3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Line3.Border.LeftColor = System.Drawing.Color.Black
    Me.Line3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Line3.Border.RightColor = System.Drawing.Color.Black
    Me.Line3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Line3.Border.TopColor = System.Drawing.Color.Black
    Me.Line3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Line3.Height = 0.0!
    Me.Line3.Left = 6.15625!
    Me.Line3.LineWeight = 1.0!
    Me.Line3.Name = "Line3"
    Me.Line3.Top = 0.28125!
    Me.Line3.Width = 1.28125!
    Me.Line3.X1 = 6.15625!
    Me.Line3.X2 = 7.4375!
    Me.Line3.Y1 = 0.28125!
    Me.Line3.Y2 = 0.28125!
    '
    'Line4
    '
    Me.Line4.Border.BottomColor = System.Drawing.Color.Black
    Me.Line4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Line4.Border.LeftColor = System.Drawing.Color.Black
    Me.Line4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Line4.Border.RightColor = System.Drawing.Color.Black
    Me.Line4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Line4.Border.TopColor = System.Drawing.Color.Black
    Me.Line4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Line4.Height = 0.0!
    Me.Line4.Left = 6.15625!
    Me.Line4.LineWeight = 1.0!
    Me.Line4.Name = "Line4"
    Me.Line4.Top = 0.28125!
    Me.Line4.Width = 1.28125!
    Me.Line4.X1 = 6.15625!
    Me.Line4.X2 = 7.4375!
    Me.Line4.Y1 = 0.28125!
    Me.Line4.Y2 = 0.28125!
    '
    'Line5
    '
    Me.Line5.Border.BottomColor = System.Drawing.Color.Black
    Me.Line5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Line5.Border.LeftColor = System.Drawing.Color.Black
    Me.Line5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Line5.Border.RightColor = System.Drawing.Color.Black
    Me.Line5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Line5.Border.TopColor = System.Drawing.Color.Black
    Me.Line5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Line5.Height = 0.0!
    Me.Line5.Left = 5.270833!
    Me.Line5.LineWeight = 1.0!
    Me.Line5.Name = "Line5"
    Me.Line5.Top = 0.28125!
    Me.Line5.Width = 1.28125!
    Me.Line5.X1 = 5.270833!
    Me.Line5.X2 = 6.552083!
    Me.Line5.Y1 = 0.28125!
    Me.Line5.Y2 = 0.28125!
    '
    'Line6
    '
    Me.Line6.Border.BottomColor = System.Drawing.Color.Black
    Me.Line6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Line6.Border.LeftColor = System.Drawing.Color.Black
    Me.Line6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Line6.Border.RightColor = System.Drawing.Color.Black
    Me.Line6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Line6.Border.TopColor = System.Drawing.Color.Black
    Me.Line6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Line6.Height = 0.0!
    Me.Line6.Left = 4.166667!
    Me.Line6.LineWeight = 1.0!
    Me.Line6.Name = "Line6"
    Me.Line6.Top = 0.28125!
    Me.Line6.Width = 1.28125!
    Me.Line6.X1 = 4.166667!
    Me.Line6.X2 = 5.447917!
    Me.Line6.Y1 = 0.28125!
    Me.Line6.Y2 = 0.28125!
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
    Me.ReportFooter.KeepTogether = True
    Me.ReportFooter.Name = "ReportFooter"
    '
    'PageHeader
    '
    Me.PageHeader.Height = 0.0!
    Me.PageHeader.Name = "PageHeader"
    '
    'PageFooter
    '
    Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblPage2, Me.lblPage4, Me.lblPage1, Me.lblPage3})
    Me.PageFooter.Height = 0.2388889!
    Me.PageFooter.Name = "PageFooter"
    '
    'lblPage2
    '
    Me.lblPage2.Border.BottomColor = System.Drawing.Color.Black
    Me.lblPage2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.lblPage2.Border.LeftColor = System.Drawing.Color.Black
    Me.lblPage2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.lblPage2.Border.RightColor = System.Drawing.Color.Black
    Me.lblPage2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.lblPage2.Border.TopColor = System.Drawing.Color.Black
    Me.lblPage2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.lblPage2.Height = 0.125!
    Me.lblPage2.Left = 5.5!
    Me.lblPage2.Name = "lblPage2"
    Me.lblPage2.Style = "text-align: right; font-size: 8pt; vertical-align: middle; "
    Me.lblPage2.SummaryGroup = "PONumberHeader"
    Me.lblPage2.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
    Me.lblPage2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
    Me.lblPage2.Text = "#"
    Me.lblPage2.Top = 0.063!
    Me.lblPage2.Width = 0.6875!
    '
    'lblPage4
    '
    Me.lblPage4.Border.BottomColor = System.Drawing.Color.Black
    Me.lblPage4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.lblPage4.Border.LeftColor = System.Drawing.Color.Black
    Me.lblPage4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.lblPage4.Border.RightColor = System.Drawing.Color.Black
    Me.lblPage4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.lblPage4.Border.TopColor = System.Drawing.Color.Black
    Me.lblPage4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.lblPage4.Height = 0.125!
    Me.lblPage4.Left = 6.5!
    Me.lblPage4.Name = "lblPage4"
    Me.lblPage4.Style = "font-size: 8pt; vertical-align: middle; "
    Me.lblPage4.SummaryGroup = "PONumberHeader"
    Me.lblPage4.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
    Me.lblPage4.Text = "m"
    Me.lblPage4.Top = 0.063!
    Me.lblPage4.Width = 0.9375!
    '
    'lblPage1
    '
    Me.lblPage1.Border.BottomColor = System.Drawing.Color.Black
    Me.lblPage1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.lblPage1.Border.LeftColor = System.Drawing.Color.Black
    Me.lblPage1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.lblPage1.Border.RightColor = System.Drawing.Color.Black
    Me.lblPage1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.lblPage1.Border.TopColor = System.Drawing.Color.Black
    Me.lblPage1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.lblPage1.Height = 0.125!
    Me.lblPage1.HyperLink = Nothing
    Me.lblPage1.Left = 5.125!
    Me.lblPage1.Name = "lblPage1"
    Me.lblPage1.Style = "text-align: right; font-size: 8pt; vertical-align: middle; "
    Me.lblPage1.Text = "Page:"
    Me.lblPage1.Top = 0.078!
    Me.lblPage1.Width = 0.375!
    '
    'lblPage3
    '
    Me.lblPage3.Border.BottomColor = System.Drawing.Color.Black
    Me.lblPage3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.lblPage3.Border.LeftColor = System.Drawing.Color.Black
    Me.lblPage3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.lblPage3.Border.RightColor = System.Drawing.Color.Black
    Me.lblPage3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.lblPage3.Border.TopColor = System.Drawing.Color.Black
    Me.lblPage3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.lblPage3.Height = 0.125!
    Me.lblPage3.HyperLink = Nothing
    Me.lblPage3.Left = 6.25!
    Me.lblPage3.Name = "lblPage3"
    Me.lblPage3.Style = "font-size: 8pt; vertical-align: middle; "
    Me.lblPage3.Text = "Of"
    Me.lblPage3.Top = 0.078!
    Me.lblPage3.Width = 0.1875!
    '
    'PONumberHeader
    '
    Me.PONumberHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtCompanyName, Me.txtAddress, Me.Image1, Me.lblTopLabel, Me.Label20, Me.Shape1, Me.txtPOAddress, Me.Field16, Me.Field2, Me.Field3, Me.Field4, Me.Field5, Me.Label1, Me.Label2, Me.Label8, Me.Label9, Me.Label26})
    Me.PONumberHeader.DataField = "QuoteReplyKey"
    Me.PONumberHeader.Height = 1.822222!
    Me.PONumberHeader.Name = "PONumberHeader"
    Me.PONumberHeader.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPageIncludeNoDetail
    '
    'txtCompanyName
    '
    Me.txtCompanyName.Border.BottomColor = System.Drawing.Color.Black
    Me.txtCompanyName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtCompanyName.Border.LeftColor = System.Drawing.Color.Black
    Me.txtCompanyName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtCompanyName.Border.RightColor = System.Drawing.Color.Black
    Me.txtCompanyName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtCompanyName.Border.TopColor = System.Drawing.Color.Black
    Me.txtCompanyName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtCompanyName.DataField = "CompanyName"
    Me.txtCompanyName.Height = 0.1875!
    Me.txtCompanyName.Left = 4.9375!
    Me.txtCompanyName.Name = "txtCompanyName"
    Me.txtCompanyName.Style = "ddo-char-set: 1; font-size: 8pt; "
    Me.txtCompanyName.Text = Nothing
    Me.txtCompanyName.Top = 0.34375!
    Me.txtCompanyName.Width = 2.5!
    '
    'txtAddress
    '
    Me.txtAddress.Border.BottomColor = System.Drawing.Color.Black
    Me.txtAddress.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtAddress.Border.LeftColor = System.Drawing.Color.Black
    Me.txtAddress.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtAddress.Border.RightColor = System.Drawing.Color.Black
    Me.txtAddress.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtAddress.Border.TopColor = System.Drawing.Color.Black
    Me.txtAddress.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtAddress.CanShrink = True
    Me.txtAddress.Height = 0.3125!
    Me.txtAddress.Left = 4.9375!
    Me.txtAddress.Name = "txtAddress"
    Me.txtAddress.Style = "ddo-char-set: 1; font-size: 8pt; "
    Me.txtAddress.Text = Nothing
    Me.txtAddress.Top = 0.53125!
    Me.txtAddress.Width = 2.5!
    '
    'Image1
    '
    Me.Image1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.Image1.Border.BottomColor = System.Drawing.Color.Black
    Me.Image1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Image1.Border.LeftColor = System.Drawing.Color.Black
    Me.Image1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Image1.Border.RightColor = System.Drawing.Color.Black
    Me.Image1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Image1.Border.TopColor = System.Drawing.Color.Black
    Me.Image1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Image1.Height = 0.875!
    Me.Image1.HyperLink = Nothing
    Me.Image1.Image = Nothing
    Me.Image1.ImageData = Nothing
    Me.Image1.Left = 0.0!
    Me.Image1.LineColor = System.Drawing.Color.Black
    Me.Image1.LineWeight = 1.0!
    Me.Image1.Name = "Image1"
    Me.Image1.PictureAlignment = GrapeCity.ActiveReports.SectionReportModel.PictureAlignment.TopLeft
    Me.Image1.SizeMode = GrapeCity.ActiveReports.SectionReportModel.SizeModes.Zoom
    Me.Image1.Top = 0.0!
    Me.Image1.Width = 4.4375!
    '
    'lblTopLabel
    '
    Me.lblTopLabel.Border.BottomColor = System.Drawing.Color.Black
    Me.lblTopLabel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.lblTopLabel.Border.LeftColor = System.Drawing.Color.Black
    Me.lblTopLabel.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.lblTopLabel.Border.RightColor = System.Drawing.Color.Black
    Me.lblTopLabel.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.lblTopLabel.Border.TopColor = System.Drawing.Color.Black
    Me.lblTopLabel.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.lblTopLabel.Height = 0.3125!
    Me.lblTopLabel.Left = 5.0!
    Me.lblTopLabel.Name = "lblTopLabel"
    Me.lblTopLabel.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; background-color: rgb(255," & _
    "255,255); font-size: 18pt; "
    Me.lblTopLabel.Text = "Request for Quote"
    Me.lblTopLabel.Top = 0.0!
    Me.lblTopLabel.Width = 2.4375!
    '
    'Label20
    '
    Me.Label20.Border.BottomColor = System.Drawing.Color.Black
    Me.Label20.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Label20.Border.LeftColor = System.Drawing.Color.Black
    Me.Label20.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Label20.Border.RightColor = System.Drawing.Color.Black
    Me.Label20.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Label20.Border.TopColor = System.Drawing.Color.Black
    Me.Label20.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Label20.Height = 0.1875!
    Me.Label20.HyperLink = Nothing
    Me.Label20.Left = 4.53125!
    Me.Label20.Name = "Label20"
    Me.Label20.Style = "ddo-char-set: 1; font-weight: bold; font-size: 8pt; "
    Me.Label20.Text = "From"
    Me.Label20.Top = 0.34375!
    Me.Label20.Width = 0.375!
    '
    'Shape1
    '
    Me.Shape1.Border.BottomColor = System.Drawing.Color.Black
    Me.Shape1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Shape1.Border.LeftColor = System.Drawing.Color.Black
    Me.Shape1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Shape1.Border.RightColor = System.Drawing.Color.Black
    Me.Shape1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Shape1.Border.TopColor = System.Drawing.Color.Black
    Me.Shape1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Shape1.Height = 0.84375!
    Me.Shape1.Left = 4.4375!
    Me.Shape1.Name = "Shape1"
    Me.Shape1.RoundingRadius = New GrapeCity.ActiveReports.Controls.CornersRadius(CType(9.999999!, Single))
    Me.Shape1.Top = 0.90625!
    Me.Shape1.Width = 2.96875!
    '
    'txtPOAddress
    '
    Me.txtPOAddress.Border.BottomColor = System.Drawing.Color.Black
    Me.txtPOAddress.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtPOAddress.Border.LeftColor = System.Drawing.Color.Black
    Me.txtPOAddress.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtPOAddress.Border.RightColor = System.Drawing.Color.Black
    Me.txtPOAddress.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtPOAddress.Border.TopColor = System.Drawing.Color.Black
    Me.txtPOAddress.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtPOAddress.CanShrink = True
    Me.txtPOAddress.Height = 0.5625!
    Me.txtPOAddress.Left = 0.34375!
    Me.txtPOAddress.Name = "txtPOAddress"
    Me.txtPOAddress.Style = "ddo-char-set: 1; font-size: 8pt; "
    Me.txtPOAddress.Text = Nothing
    Me.txtPOAddress.Top = 1.125!
    Me.txtPOAddress.Width = 3.3125!
    '
    'Field16
    '
    Me.Field16.Border.BottomColor = System.Drawing.Color.Black
    Me.Field16.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Field16.Border.LeftColor = System.Drawing.Color.Black
    Me.Field16.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Field16.Border.RightColor = System.Drawing.Color.Black
    Me.Field16.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Field16.Border.TopColor = System.Drawing.Color.Black
    Me.Field16.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Field16.CanShrink = True
    Me.Field16.DataField = "vCompanyName"
    Me.Field16.Height = 0.1875!
    Me.Field16.Left = 0.34375!
    Me.Field16.Name = "Field16"
    Me.Field16.Style = "ddo-char-set: 1; font-size: 8pt; "
    Me.Field16.Text = Nothing
    Me.Field16.Top = 0.9375!
    Me.Field16.Width = 3.3125!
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
    Me.Field2.DataField = "ProjectNameNumber"
    Me.Field2.Height = 0.1875!
    Me.Field2.Left = 5.5625!
    Me.Field2.Name = "Field2"
    Me.Field2.Style = "ddo-char-set: 1; font-weight: bold; font-size: 8pt; "
    Me.Field2.Text = Nothing
    Me.Field2.Top = 0.96875!
    Me.Field2.Width = 1.8125!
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
    Me.Field3.DataField = "QuoteNumber"
    Me.Field3.Height = 0.1875!
    Me.Field3.Left = 5.5625!
    Me.Field3.Name = "Field3"
    Me.Field3.Style = "ddo-char-set: 1; font-size: 8pt; "
    Me.Field3.Text = Nothing
    Me.Field3.Top = 1.15625!
    Me.Field3.Width = 1.8125!
    '
    'Field4
    '
    Me.Field4.Border.BottomColor = System.Drawing.Color.Black
    Me.Field4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Field4.Border.LeftColor = System.Drawing.Color.Black
    Me.Field4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Field4.Border.RightColor = System.Drawing.Color.Black
    Me.Field4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Field4.Border.TopColor = System.Drawing.Color.Black
    Me.Field4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Field4.DataField = "DueDate"
    Me.Field4.Height = 0.1875!
    Me.Field4.Left = 5.5625!
    Me.Field4.Name = "Field4"
    Me.Field4.OutputFormat = resources.GetString("Field4.OutputFormat")
    Me.Field4.Style = "ddo-char-set: 1; font-size: 8pt; "
    Me.Field4.Text = Nothing
    Me.Field4.Top = 1.34375!
    Me.Field4.Width = 1.8125!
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
    Me.Field5.DataField = "QuoteDate"
    Me.Field5.Height = 0.1875!
    Me.Field5.Left = 5.5625!
    Me.Field5.Name = "Field5"
    Me.Field5.OutputFormat = resources.GetString("Field5.OutputFormat")
    Me.Field5.Style = "ddo-char-set: 1; font-size: 8pt; "
    Me.Field5.Text = Nothing
    Me.Field5.Top = 1.53125!
    Me.Field5.Width = 1.8125!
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
    Me.Label1.Left = 4.53125!
    Me.Label1.Name = "Label1"
    Me.Label1.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
    Me.Label1.Text = "Project"
    Me.Label1.Top = 0.96875!
    Me.Label1.Width = 0.96875!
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
    Me.Label2.Left = 4.53125!
    Me.Label2.Name = "Label2"
    Me.Label2.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
    Me.Label2.Text = "Request Number"
    Me.Label2.Top = 1.15625!
    Me.Label2.Width = 0.96875!
    '
    'Label8
    '
    Me.Label8.Border.BottomColor = System.Drawing.Color.Black
    Me.Label8.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Label8.Border.LeftColor = System.Drawing.Color.Black
    Me.Label8.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Label8.Border.RightColor = System.Drawing.Color.Black
    Me.Label8.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Label8.Border.TopColor = System.Drawing.Color.Black
    Me.Label8.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Label8.Height = 0.1875!
    Me.Label8.HyperLink = Nothing
    Me.Label8.Left = 4.53125!
    Me.Label8.Name = "Label8"
    Me.Label8.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
    Me.Label8.Text = "Due Date"
    Me.Label8.Top = 1.34375!
    Me.Label8.Width = 0.96875!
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
    Me.Label9.Left = 4.53125!
    Me.Label9.Name = "Label9"
    Me.Label9.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
    Me.Label9.Text = "Quote Date"
    Me.Label9.Top = 1.53125!
    Me.Label9.Width = 0.96875!
    '
    'Label26
    '
    Me.Label26.Border.BottomColor = System.Drawing.Color.Black
    Me.Label26.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Label26.Border.LeftColor = System.Drawing.Color.Black
    Me.Label26.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Label26.Border.RightColor = System.Drawing.Color.Black
    Me.Label26.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Label26.Border.TopColor = System.Drawing.Color.Black
    Me.Label26.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Label26.Height = 0.1875!
    Me.Label26.HyperLink = Nothing
    Me.Label26.Left = 0.0!
    Me.Label26.Name = "Label26"
    Me.Label26.Style = "ddo-char-set: 1; font-weight: bold; font-size: 8pt; "
    Me.Label26.Text = "To:"
    Me.Label26.Top = 0.9375!
    Me.Label26.Width = 0.3125!
    '
    'PONumberFooter
    '
    Me.PONumberFooter.Height = 0.0!
    Me.PONumberFooter.Name = "PONumberFooter"
    Me.PONumberFooter.PrintAtBottom = True
    '
    'POHeader
    '
    Me.POHeader.CanShrink = True
    Me.POHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtSpecialInstructions, Me.CFHeaderReport, Me.Field28})
    Me.POHeader.DataField = "QuoteReplyKey"
    Me.POHeader.Height = 0.25!
    Me.POHeader.KeepTogether = True
    Me.POHeader.Name = "POHeader"
    '
    'txtSpecialInstructions
    '
    Me.txtSpecialInstructions.Border.BottomColor = System.Drawing.Color.Black
    Me.txtSpecialInstructions.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtSpecialInstructions.Border.LeftColor = System.Drawing.Color.Black
    Me.txtSpecialInstructions.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtSpecialInstructions.Border.RightColor = System.Drawing.Color.Black
    Me.txtSpecialInstructions.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtSpecialInstructions.Border.TopColor = System.Drawing.Color.Black
    Me.txtSpecialInstructions.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.txtSpecialInstructions.CanShrink = True
    Me.txtSpecialInstructions.DataField = "Description"
    Me.txtSpecialInstructions.Height = 0.0625!
    Me.txtSpecialInstructions.Left = 0.0625!
    Me.txtSpecialInstructions.Name = "txtSpecialInstructions"
    Me.txtSpecialInstructions.Style = "ddo-char-set: 1; font-size: 8pt; "
    Me.txtSpecialInstructions.Text = Nothing
    Me.txtSpecialInstructions.Top = 0.0!
    Me.txtSpecialInstructions.Width = 7.40625!
    '
    'CFHeaderReport
    '
    Me.CFHeaderReport.Border.BottomColor = System.Drawing.Color.Black
    Me.CFHeaderReport.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.CFHeaderReport.Border.LeftColor = System.Drawing.Color.Black
    Me.CFHeaderReport.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.CFHeaderReport.Border.RightColor = System.Drawing.Color.Black
    Me.CFHeaderReport.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.CFHeaderReport.Border.TopColor = System.Drawing.Color.Black
    Me.CFHeaderReport.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.CFHeaderReport.CloseBorder = False
    Me.CFHeaderReport.Height = 0.0625!
    Me.CFHeaderReport.Left = 0.0625!
    Me.CFHeaderReport.Name = "CFHeaderReport"
    Me.CFHeaderReport.Report = Nothing
    Me.CFHeaderReport.Top = 0.09375!
    Me.CFHeaderReport.Width = 7.0625!
    '
    'Field28
    '
    Me.Field28.Border.BottomColor = System.Drawing.Color.Black
    Me.Field28.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Field28.Border.LeftColor = System.Drawing.Color.Black
    Me.Field28.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Field28.Border.RightColor = System.Drawing.Color.Black
    Me.Field28.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Field28.Border.TopColor = System.Drawing.Color.Black
    Me.Field28.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Field28.CanShrink = True
    Me.Field28.DataField = "HeaderText"
    Me.Field28.Height = 0.0625!
    Me.Field28.Left = 0.0625!
    Me.Field28.Name = "Field28"
    Me.Field28.Style = "ddo-char-set: 1; font-size: 8pt; "
    Me.Field28.Text = Nothing
    Me.Field28.Top = 0.1875!
    Me.Field28.Width = 7.40625!
    '
    'POFooter
    '
    Me.POFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.LineT1, Me.LineT2, Me.LineT3, Me.LineT4, Me.LineT5, Me.LineT6, Me.lblTotal, Me.Field29, Me.srSpec})
    Me.POFooter.Height = 0.7388889!
    Me.POFooter.Name = "POFooter"
    '
    'LineT1
    '
    Me.LineT1.Border.BottomColor = System.Drawing.Color.Black
    Me.LineT1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.LineT1.Border.LeftColor = System.Drawing.Color.Black
    Me.LineT1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.LineT1.Border.RightColor = System.Drawing.Color.Black
    Me.LineT1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.LineT1.Border.TopColor = System.Drawing.Color.Black
    Me.LineT1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.LineT1.Height = 0.0!
    Me.LineT1.Left = 5.5!
    Me.LineT1.LineWeight = 1.0!
    Me.LineT1.Name = "LineT1"
    Me.LineT1.Top = 0.34375!
    Me.LineT1.Width = 1.9375!
    Me.LineT1.X1 = 5.5!
    Me.LineT1.X2 = 7.4375!
    Me.LineT1.Y1 = 0.34375!
    Me.LineT1.Y2 = 0.34375!
    '
    'LineT2
    '
    Me.LineT2.Border.BottomColor = System.Drawing.Color.Black
    Me.LineT2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.LineT2.Border.LeftColor = System.Drawing.Color.Black
    Me.LineT2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.LineT2.Border.RightColor = System.Drawing.Color.Black
    Me.LineT2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.LineT2.Border.TopColor = System.Drawing.Color.Black
    Me.LineT2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.LineT2.Height = 0.0!
    Me.LineT2.Left = 5.5!
    Me.LineT2.LineWeight = 1.0!
    Me.LineT2.Name = "LineT2"
    Me.LineT2.Top = 0.34375!
    Me.LineT2.Width = 1.9375!
    Me.LineT2.X1 = 5.5!
    Me.LineT2.X2 = 7.4375!
    Me.LineT2.Y1 = 0.34375!
    Me.LineT2.Y2 = 0.34375!
    '
    'LineT3
    '
    Me.LineT3.Border.BottomColor = System.Drawing.Color.Black
    Me.LineT3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.LineT3.Border.LeftColor = System.Drawing.Color.Black
    Me.LineT3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.LineT3.Border.RightColor = System.Drawing.Color.Black
    Me.LineT3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.LineT3.Border.TopColor = System.Drawing.Color.Black
    Me.LineT3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.LineT3.Height = 0.0!
    Me.LineT3.Left = 5.5!
    Me.LineT3.LineWeight = 1.0!
    Me.LineT3.Name = "LineT3"
    Me.LineT3.Top = 0.34375!
    Me.LineT3.Width = 1.9375!
    Me.LineT3.X1 = 5.5!
    Me.LineT3.X2 = 7.4375!
    Me.LineT3.Y1 = 0.34375!
    Me.LineT3.Y2 = 0.34375!
    '
    'LineT4
    '
    Me.LineT4.Border.BottomColor = System.Drawing.Color.Black
    Me.LineT4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.LineT4.Border.LeftColor = System.Drawing.Color.Black
    Me.LineT4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.LineT4.Border.RightColor = System.Drawing.Color.Black
    Me.LineT4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.LineT4.Border.TopColor = System.Drawing.Color.Black
    Me.LineT4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.LineT4.Height = 0.0!
    Me.LineT4.Left = 5.5!
    Me.LineT4.LineWeight = 1.0!
    Me.LineT4.Name = "LineT4"
    Me.LineT4.Top = 0.34375!
    Me.LineT4.Width = 1.9375!
    Me.LineT4.X1 = 5.5!
    Me.LineT4.X2 = 7.4375!
    Me.LineT4.Y1 = 0.34375!
    Me.LineT4.Y2 = 0.34375!
    '
    'LineT5
    '
    Me.LineT5.Border.BottomColor = System.Drawing.Color.Black
    Me.LineT5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.LineT5.Border.LeftColor = System.Drawing.Color.Black
    Me.LineT5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.LineT5.Border.RightColor = System.Drawing.Color.Black
    Me.LineT5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.LineT5.Border.TopColor = System.Drawing.Color.Black
    Me.LineT5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.LineT5.Height = 0.0!
    Me.LineT5.Left = 5.5!
    Me.LineT5.LineWeight = 1.0!
    Me.LineT5.Name = "LineT5"
    Me.LineT5.Top = 0.34375!
    Me.LineT5.Width = 1.9375!
    Me.LineT5.X1 = 5.5!
    Me.LineT5.X2 = 7.4375!
    Me.LineT5.Y1 = 0.34375!
    Me.LineT5.Y2 = 0.34375!
    '
    'LineT6
    '
    Me.LineT6.Border.BottomColor = System.Drawing.Color.Black
    Me.LineT6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.LineT6.Border.LeftColor = System.Drawing.Color.Black
    Me.LineT6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.LineT6.Border.RightColor = System.Drawing.Color.Black
    Me.LineT6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.LineT6.Border.TopColor = System.Drawing.Color.Black
    Me.LineT6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.LineT6.Height = 0.0!
    Me.LineT6.Left = 5.5!
    Me.LineT6.LineWeight = 1.0!
    Me.LineT6.Name = "LineT6"
    Me.LineT6.Top = 0.34375!
    Me.LineT6.Width = 1.9375!
    Me.LineT6.X1 = 5.5!
    Me.LineT6.X2 = 7.4375!
    Me.LineT6.Y1 = 0.34375!
    Me.LineT6.Y2 = 0.34375!
    '
    'lblTotal
    '
    Me.lblTotal.Border.BottomColor = System.Drawing.Color.Black
    Me.lblTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.lblTotal.Border.LeftColor = System.Drawing.Color.Black
    Me.lblTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.lblTotal.Border.RightColor = System.Drawing.Color.Black
    Me.lblTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.lblTotal.Border.TopColor = System.Drawing.Color.Black
    Me.lblTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.lblTotal.Height = 0.1875!
    Me.lblTotal.HyperLink = Nothing
    Me.lblTotal.Left = 1.395833!
    Me.lblTotal.Name = "lblTotal"
    Me.lblTotal.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
    Me.lblTotal.Text = "Total :"
    Me.lblTotal.Top = 0.1666667!
    Me.lblTotal.Width = 1.03125!
    '
    'Field29
    '
    Me.Field29.Border.BottomColor = System.Drawing.Color.Black
    Me.Field29.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Field29.Border.LeftColor = System.Drawing.Color.Black
    Me.Field29.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Field29.Border.RightColor = System.Drawing.Color.Black
    Me.Field29.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Field29.Border.TopColor = System.Drawing.Color.Black
    Me.Field29.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Field29.CanShrink = True
    Me.Field29.DataField = "FooterText"
    Me.Field29.Height = 0.0625!
    Me.Field29.Left = 0.04166667!
    Me.Field29.Name = "Field29"
    Me.Field29.Style = "ddo-char-set: 1; font-size: 8pt; "
    Me.Field29.Text = Nothing
    Me.Field29.Top = 0.40625!
    Me.Field29.Width = 7.40625!
    '
    'srSpec
    '
    Me.srSpec.Border.BottomColor = System.Drawing.Color.Black
    Me.srSpec.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.srSpec.Border.LeftColor = System.Drawing.Color.Black
    Me.srSpec.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.srSpec.Border.RightColor = System.Drawing.Color.Black
    Me.srSpec.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.srSpec.Border.TopColor = System.Drawing.Color.Black
    Me.srSpec.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.srSpec.CloseBorder = False
    Me.srSpec.Height = 0.08333334!
    Me.srSpec.Left = 0.0!
    Me.srSpec.Name = "srSpec"
    Me.srSpec.Report = Nothing
    Me.srSpec.Top = 0.59!
    Me.srSpec.Width = 7.427083!
    '
    'GroupHeader1
    '
    Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblQuote2, Me.lblQuote1, Me.lblQuote3, Me.lblQuote4, Me.lblQuote5, Me.lblQuote6, Me.lblQuote, Me.lblLineNumber})
    Me.GroupHeader1.DataField = "QuoteReplyKey"
    Me.GroupHeader1.Height = 0.1763889!
    Me.GroupHeader1.Name = "GroupHeader1"
    Me.GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
    '
    'lblQuote2
    '
    Me.lblQuote2.Border.BottomColor = System.Drawing.Color.Black
    Me.lblQuote2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblQuote2.Border.LeftColor = System.Drawing.Color.Black
    Me.lblQuote2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblQuote2.Border.RightColor = System.Drawing.Color.Black
    Me.lblQuote2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblQuote2.Border.TopColor = System.Drawing.Color.Black
    Me.lblQuote2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblQuote2.Height = 0.188!
    Me.lblQuote2.Left = 4.354167!
    Me.lblQuote2.Name = "lblQuote2"
    Me.lblQuote2.OutputFormat = resources.GetString("lblQuote2.OutputFormat")
    Me.lblQuote2.Style = "text-align: center; "
    Me.lblQuote2.Text = "Quote2"
    Me.lblQuote2.Top = 0.0!
    Me.lblQuote2.Width = 0.4375!
    '
    'lblQuote1
    '
    Me.lblQuote1.Border.BottomColor = System.Drawing.Color.Black
    Me.lblQuote1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblQuote1.Border.LeftColor = System.Drawing.Color.Black
    Me.lblQuote1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblQuote1.Border.RightColor = System.Drawing.Color.Black
    Me.lblQuote1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblQuote1.Border.TopColor = System.Drawing.Color.Black
    Me.lblQuote1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblQuote1.Height = 0.188!
    Me.lblQuote1.Left = 3.65625!
    Me.lblQuote1.Name = "lblQuote1"
    Me.lblQuote1.OutputFormat = resources.GetString("lblQuote1.OutputFormat")
    Me.lblQuote1.Style = "text-align: center; "
    Me.lblQuote1.Text = "Quote2"
    Me.lblQuote1.Top = 0.0!
    Me.lblQuote1.Width = 0.4375!
    '
    'lblQuote3
    '
    Me.lblQuote3.Border.BottomColor = System.Drawing.Color.Black
    Me.lblQuote3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblQuote3.Border.LeftColor = System.Drawing.Color.Black
    Me.lblQuote3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblQuote3.Border.RightColor = System.Drawing.Color.Black
    Me.lblQuote3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblQuote3.Border.TopColor = System.Drawing.Color.Black
    Me.lblQuote3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblQuote3.Height = 0.188!
    Me.lblQuote3.Left = 4.979167!
    Me.lblQuote3.Name = "lblQuote3"
    Me.lblQuote3.OutputFormat = resources.GetString("lblQuote3.OutputFormat")
    Me.lblQuote3.Style = "text-align: center; "
    Me.lblQuote3.Text = "Quote3"
    Me.lblQuote3.Top = 0.0!
    Me.lblQuote3.Width = 0.4375!
    '
    'lblQuote4
    '
    Me.lblQuote4.Border.BottomColor = System.Drawing.Color.Black
    Me.lblQuote4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblQuote4.Border.LeftColor = System.Drawing.Color.Black
    Me.lblQuote4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblQuote4.Border.RightColor = System.Drawing.Color.Black
    Me.lblQuote4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblQuote4.Border.TopColor = System.Drawing.Color.Black
    Me.lblQuote4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblQuote4.Height = 0.188!
    Me.lblQuote4.Left = 5.59375!
    Me.lblQuote4.Name = "lblQuote4"
    Me.lblQuote4.OutputFormat = resources.GetString("lblQuote4.OutputFormat")
    Me.lblQuote4.Style = "text-align: center; "
    Me.lblQuote4.Text = "Quote4"
    Me.lblQuote4.Top = 0.0!
    Me.lblQuote4.Width = 0.4375!
    '
    'lblQuote5
    '
    Me.lblQuote5.Border.BottomColor = System.Drawing.Color.Black
    Me.lblQuote5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblQuote5.Border.LeftColor = System.Drawing.Color.Black
    Me.lblQuote5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblQuote5.Border.RightColor = System.Drawing.Color.Black
    Me.lblQuote5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblQuote5.Border.TopColor = System.Drawing.Color.Black
    Me.lblQuote5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblQuote5.Height = 0.188!
    Me.lblQuote5.Left = 6.177083!
    Me.lblQuote5.Name = "lblQuote5"
    Me.lblQuote5.OutputFormat = resources.GetString("lblQuote5.OutputFormat")
    Me.lblQuote5.Style = "text-align: center; "
    Me.lblQuote5.Text = "Quote5"
    Me.lblQuote5.Top = 0.0!
    Me.lblQuote5.Width = 0.4375!
    '
    'lblQuote6
    '
    Me.lblQuote6.Border.BottomColor = System.Drawing.Color.Black
    Me.lblQuote6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblQuote6.Border.LeftColor = System.Drawing.Color.Black
    Me.lblQuote6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblQuote6.Border.RightColor = System.Drawing.Color.Black
    Me.lblQuote6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblQuote6.Border.TopColor = System.Drawing.Color.Black
    Me.lblQuote6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblQuote6.Height = 0.188!
    Me.lblQuote6.Left = 6.791667!
    Me.lblQuote6.Name = "lblQuote6"
    Me.lblQuote6.OutputFormat = resources.GetString("lblQuote6.OutputFormat")
    Me.lblQuote6.Style = "text-align: center; "
    Me.lblQuote6.Text = "Quote6"
    Me.lblQuote6.Top = 0.0!
    Me.lblQuote6.Width = 0.4375!
    '
    'lblQuote
    '
    Me.lblQuote.Border.BottomColor = System.Drawing.Color.Black
    Me.lblQuote.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblQuote.Border.LeftColor = System.Drawing.Color.Black
    Me.lblQuote.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblQuote.Border.RightColor = System.Drawing.Color.Black
    Me.lblQuote.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblQuote.Border.TopColor = System.Drawing.Color.Black
    Me.lblQuote.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblQuote.Height = 0.188!
    Me.lblQuote.Left = 0.5937501!
    Me.lblQuote.Name = "lblQuote"
    Me.lblQuote.OutputFormat = resources.GetString("lblQuote.OutputFormat")
    Me.lblQuote.Style = "text-align: center; "
    Me.lblQuote.Text = "Description"
    Me.lblQuote.Top = 0.0!
    Me.lblQuote.Width = 2.375!
    '
    'lblLineNumber
    '
    Me.lblLineNumber.Border.BottomColor = System.Drawing.Color.Black
    Me.lblLineNumber.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblLineNumber.Border.LeftColor = System.Drawing.Color.Black
    Me.lblLineNumber.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblLineNumber.Border.RightColor = System.Drawing.Color.Black
    Me.lblLineNumber.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblLineNumber.Border.TopColor = System.Drawing.Color.Black
    Me.lblLineNumber.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblLineNumber.Height = 0.188!
    Me.lblLineNumber.Left = 0.0!
    Me.lblLineNumber.Name = "lblLineNumber"
    Me.lblLineNumber.OutputFormat = resources.GetString("lblLineNumber.OutputFormat")
    Me.lblLineNumber.Style = "text-align: center; "
    Me.lblLineNumber.Text = "Line"
    Me.lblLineNumber.Top = 0.0!
    Me.lblLineNumber.Width = 0.5833333!
    '
    'GroupFooter1
    '
    Me.GroupFooter1.Height = 0.0!
    Me.GroupFooter1.Name = "GroupFooter1"
    '
    'rptQuoteMultiple
    '
    Me.MasterReport = False
    OleDBDataSource1.ConnectionString = ""
    OleDBDataSource1.SQL = ""
    Me.DataSource = OleDBDataSource1
    Me.PageSettings.Margins.Bottom = 0.5!
    Me.PageSettings.Margins.Left = 0.5!
    Me.PageSettings.Margins.Right = 0.5!
    Me.PageSettings.Margins.Top = 0.5!
    Me.PageSettings.PaperHeight = 11.0!
    Me.PageSettings.PaperWidth = 8.5!
    Me.PrintWidth = 7.46875!
    Me.Sections.Add(Me.ReportHeader)
    Me.Sections.Add(Me.PageHeader)
    Me.Sections.Add(Me.PONumberHeader)
    Me.Sections.Add(Me.POHeader)
    Me.Sections.Add(Me.GroupHeader1)
    Me.Sections.Add(Me.Detail)
    Me.Sections.Add(Me.GroupFooter1)
    Me.Sections.Add(Me.POFooter)
    Me.Sections.Add(Me.PONumberFooter)
    Me.Sections.Add(Me.PageFooter)
    Me.Sections.Add(Me.ReportFooter)
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fon" & _
                "t-size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold;" & _
                " font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fon" & _
                "t-size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
    CType(Me.txtComments, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtDescription, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtLineNumber, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.lblPage2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.lblPage4, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.lblPage1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.lblPage3, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtAddress, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Image1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label20, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtPOAddress, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field16, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field3, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field4, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field5, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label8, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label9, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label26, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtSpecialInstructions, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field28, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.lblTotal, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field29, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.lblQuote2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.lblQuote1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.lblQuote3, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.lblQuote4, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.lblQuote5, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.lblQuote6, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.lblQuote, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.lblLineNumber, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

  End Sub

#End Region

  ''' <summary>
  ''' The quote columns are read and laid out here, and again in POHeader_Format for each request,
  ''' since each request may have its own labels.
  ''' </summary>
  Private Sub rptQuoteMultiple_ReportStart(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.ReportStart
    ' This has to run first, because SetVisibility and CalcWidths both read the arrays and the
    ' count that it fills.
    GetQuoteOptions()
    SetVisibility()
    CalcWidths()
    ' This must exist before the first PONumberHeader_Format, which saves rows into it.
    moPrevFields = New PrevReportFields


  End Sub

  Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
    Dim oCF As rptDetailCF
    Dim rsCF As DataView

    ' A new subreport is made for each detail row, so no row reuses another row's data source.
    oCF = New rptDetailCF

    ' A null key becomes 0, so only a positive key loads custom fields. Otherwise the subreport is
    ' hidden.
    If u.OverrideNull(Fields("DetailCustomFieldKey").Value, 0L) > 0L Then
      ' The key becomes the @ObjectFieldSetKey parameter of the custom field lookup.
      rsCF = GetCF(Fields("DetailCustomFieldKey").Value)
      oCF.DataSource = rsCF
      CFDetailReport.Report = oCF
      CFDetailReport.Visible = True
    Else
      CFDetailReport.Visible = False
    End If


  End Sub

  ''' <summary>
  ''' This packs the non-empty Quote1..Quote6 labels into the front of the arrays, keeping each
  ''' one's option number. For example, if Quote2 is "A", Quote4 is "B" and the rest are empty,
  ''' msQuoteLabel = {"A","B"}, miQuoteOption = {2,4} and miNumQuotes = 2.
  ''' </summary>
  Private Sub GetQuoteOptions()
    Dim x As Integer
    Dim sLabel As String

    ' x is the next free slot. Each non-empty label goes there, so the labels end up packed with
    ' no gaps.
    x = 0

    ' A null label becomes "", so its Length is 0 and the option is skipped.
    sLabel = u.OverrideNull(Fields("Quote1").Value, "")
    If sLabel.Length > 0 Then
      msQuoteLabel(x) = sLabel
      miQuoteOption(x) = 1
      x += 1
    End If

    sLabel = u.OverrideNull(Fields("Quote2").Value, "")
    If sLabel.Length > 0 Then
      msQuoteLabel(x) = sLabel
      miQuoteOption(x) = 2
      x += 1
    End If

    sLabel = u.OverrideNull(Fields("Quote3").Value, "")
    If sLabel.Length > 0 Then
      msQuoteLabel(x) = sLabel
      miQuoteOption(x) = 3
      x += 1
    End If

    sLabel = u.OverrideNull(Fields("Quote4").Value, "")
    If sLabel.Length > 0 Then
      msQuoteLabel(x) = sLabel
      miQuoteOption(x) = 4
      x += 1
    End If

    sLabel = u.OverrideNull(Fields("Quote5").Value, "")
    If sLabel.Length > 0 Then
      msQuoteLabel(x) = sLabel
      miQuoteOption(x) = 5
      x += 1
    End If

    sLabel = u.OverrideNull(Fields("Quote6").Value, "")
    If sLabel.Length > 0 Then
      msQuoteLabel(x) = sLabel
      miQuoteOption(x) = 6
      x += 1
    End If

    ' This ranges from 0 to 6. Every later loop runs only over indexes 0 to miNumQuotes - 1.
    miNumQuotes = x

  End Sub


  ''' <summary>
  ''' Everything is hidden first. Only the options listed in miQuoteOption are shown, so with no
  ''' quotes all columns and rules stay hidden.
  ''' </summary>
  Protected Sub SetVisibility()
    Dim x As Integer = 0

    ' All columns are hidden first because this also runs for each request from POHeader_Format.
    ' Without the reset, a column shown for an earlier request would stay visible for a later one
    ' with fewer quotes.
    lblQuote1.Visible = False
    lblQuote2.Visible = False
    lblQuote3.Visible = False
    lblQuote4.Visible = False
    lblQuote5.Visible = False
    lblQuote6.Visible = False

    Line1.Visible = False
    Line2.Visible = False
    Line3.Visible = False
    Line4.Visible = False
    Line5.Visible = False
    Line6.Visible = False

    LineT1.Visible = False
    LineT2.Visible = False
    LineT3.Visible = False
    LineT4.Visible = False
    LineT5.Visible = False
    LineT6.Visible = False

    ' When miNumQuotes is 0 this loop does not run.
    For x = 0 To miNumQuotes - 1
      ' The case is chosen by the option number, not by the packed index. For example, option 4
      ' stored at index 1 still fills lblQuote4 and its rules.
      Select Case miQuoteOption(x)
        Case 1
          lblQuote1.Visible = True
          lblQuote1.Text = msQuoteLabel(x)
          Line1.Visible = True
          LineT1.Visible = True
        Case 2
          lblQuote2.Visible = True
          lblQuote2.Text = msQuoteLabel(x)
          Line2.Visible = True
          LineT2.Visible = True
        Case 3
          lblQuote3.Visible = True
          lblQuote3.Text = msQuoteLabel(x)
          Line3.Visible = True
          LineT3.Visible = True
        Case 4
          lblQuote4.Visible = True
          lblQuote4.Text = msQuoteLabel(x)
          Line4.Visible = True
          LineT4.Visible = True
        Case 5
          lblQuote5.Visible = True
          lblQuote5.Text = msQuoteLabel(x)
          Line5.Visible = True
          LineT5.Visible = True
        Case 6
          lblQuote6.Visible = True
          lblQuote6.Text = msQuoteLabel(x)
          Line6.Visible = True
          LineT6.Visible = True
      End Select
    Next

  End Sub

  ''' <summary>
  ''' This lays the quote columns out from the right edge leftward, one dMarginBetween-wide column
  ''' per quote. For 3 quotes at 1.1 the columns start at 6.296, 5.196 and 4.096. The description
  ''' column then gets 4.096 - 0.5833333 = 3.5126667 and starts at 0.5833333.
  ''' </summary>
  Protected Sub CalcWidths()
    Dim dPageWidth As Double
    Dim dMarginBetween As Double
    Dim dMarginEnds As Double
    Const RULE_MARGIN As Double = 0.02

    ' Columns are placed leftward from this right edge, and each placed column lowers it.
    dPageWidth = 7.396
    ' With dMarginEnds at 0, its terms in the width and position formulas below add nothing.
    dMarginEnds = 0
    dMarginBetween = 0

    ' Compute margin widths
    Select Case miNumQuotes
      Case 1
        dMarginBetween = 1.25
      Case 2
        dMarginBetween = 1.25
      Case 3
        dMarginBetween = 1.1
      Case 4
        dMarginBetween = 1
      Case 5
        dMarginBetween = 0.75
      Case 6
        dMarginBetween = (0.75)
    End Select

    ' Set control widths and positions
    For x As Integer = miNumQuotes - 1 To 0 Step -1
      Select Case miQuoteOption(x)
        Case 1
          ' Each column is exactly dMarginBetween wide and starts where the previous one began, so
          ' the columns touch edge to edge.
          lblQuote1.Left = dPageWidth - dMarginBetween
          lblQuote1.Width = dMarginBetween - dMarginEnds
          Line1.Left = lblQuote1.Left + RULE_MARGIN
          ' This insets the rule by 0.02 on each side, so a 1.1 column gets a 1.06 rule.
          Line1.Width = lblQuote1.Width - 2 * RULE_MARGIN
          ' The footer total rule takes the detail rule's position, so the two stay aligned in
          ' each column.
          LineT1.Left = Line1.Left
          LineT1.Width = Line1.Width
          ' dPageWidth is left at the left edge of the last placed column. The description column
          ' below sizes itself from that value.
          dPageWidth = dPageWidth - dMarginBetween
        Case 2
          lblQuote2.Left = dPageWidth - dMarginBetween
          lblQuote2.Width = dMarginBetween - dMarginEnds
          Line2.Left = lblQuote2.Left + RULE_MARGIN
          Line2.Width = lblQuote2.Width - 2 * RULE_MARGIN
          LineT2.Left = Line2.Left
          LineT2.Width = Line2.Width
          dPageWidth = dPageWidth - dMarginBetween
        Case 3
          lblQuote3.Left = dPageWidth - dMarginBetween
          lblQuote3.Width = dMarginBetween - dMarginEnds
          Line3.Left = lblQuote3.Left + RULE_MARGIN
          Line3.Width = lblQuote3.Width - 2 * RULE_MARGIN
          LineT3.Left = Line3.Left
          LineT3.Width = Line3.Width
          dPageWidth = dPageWidth - dMarginBetween
        Case 4
          lblQuote4.Left = dPageWidth - dMarginBetween
          lblQuote4.Width = dMarginBetween - dMarginEnds
          Line4.Left = lblQuote4.Left + RULE_MARGIN
          Line4.Width = lblQuote4.Width - 2 * RULE_MARGIN
          LineT4.Left = Line4.Left
          LineT4.Width = Line4.Width
          dPageWidth = dPageWidth - dMarginBetween
        Case 5
          lblQuote5.Left = dPageWidth - dMarginBetween
          lblQuote5.Width = dMarginBetween - dMarginEnds
          Line5.Left = lblQuote5.Left + RULE_MARGIN
          Line5.Width = lblQuote5.Width - 2 * RULE_MARGIN
          LineT5.Left = Line5.Left
          LineT5.Width = Line5.Width
          dPageWidth = dPageWidth - dMarginBetween
        Case 6
          lblQuote6.Left = dPageWidth - dMarginBetween
          lblQuote6.Width = dMarginBetween - dMarginEnds
          Line6.Left = lblQuote6.Left + RULE_MARGIN
          Line6.Width = lblQuote6.Width - 2 * RULE_MARGIN
          LineT6.Left = Line6.Left
          LineT6.Width = Line6.Width
          dPageWidth = dPageWidth - dMarginBetween
      End Select
    Next
    ' lblQuote
    lblQuote.Width = dPageWidth - lblLineNumber.Width - (2 * dMarginEnds)
    ' This works out to lblLineNumber.Width, so the description starts where the line-number
    ' column ends.
    lblQuote.Left = dPageWidth - lblQuote.Width - dMarginEnds
    '  Line
    txtDescription.Width = lblQuote.Width
    txtDescription.Left = lblQuote.Left
    ' LineNumber
    lblLineNumber.Width = lblQuote.Left - dMarginEnds
    txtLineNumber.Width = lblQuote.Left - dMarginEnds
    ' This right-aligns the Total label with the right edge of the description column.
    lblTotal.Left = lblQuote.Left + lblQuote.Width - lblTotal.Width

  End Sub

  ''' <summary>
  ''' This gives every header cell the height of the tallest, so their solid borders form one even
  ''' row.
  ''' </summary>
  Protected Sub CalcHeights()
    Dim dMaxHeight As Single

    ' Starting at 0 works because any real control height is larger.
    dMaxHeight = 0
    If lblQuote.Height > dMaxHeight Then dMaxHeight = lblQuote.Height
    If lblQuote1.Height > dMaxHeight Then dMaxHeight = lblQuote1.Height
    If lblQuote2.Height > dMaxHeight Then dMaxHeight = lblQuote2.Height
    If lblQuote3.Height > dMaxHeight Then dMaxHeight = lblQuote3.Height
    If lblQuote4.Height > dMaxHeight Then dMaxHeight = lblQuote4.Height
    If lblQuote5.Height > dMaxHeight Then dMaxHeight = lblQuote5.Height
    If lblQuote6.Height > dMaxHeight Then dMaxHeight = lblQuote6.Height

    ' lblLineNumber is not part of the maximum but still gets the shared height, so it lines up
    ' with the other cells.
    lblLineNumber.Height = dMaxHeight
    lblQuote.Height = dMaxHeight
    lblQuote1.Height = dMaxHeight
    lblQuote2.Height = dMaxHeight
    lblQuote3.Height = dMaxHeight
    lblQuote4.Height = dMaxHeight
    lblQuote5.Height = dMaxHeight
    lblQuote6.Height = dMaxHeight
    lblQuote.Height = dMaxHeight
  End Sub

  ''' <summary>
  ''' The handler name says POFooter, but it handles GroupHeader1.BeforePrint. The heights are
  ''' equalized just before the column header row prints.
  ''' </summary>
  Private Sub POFooter_BeforePrint(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupHeader1.BeforePrint
    CalcHeights()
  End Sub

  Private Sub PONumberHeader_Format(ByVal sender As Object, ByVal e As EventArgs) Handles PONumberHeader.Format
    ' This skips the work while the current request's footers are being formatted, so they still
    ' see the saved row and addresses of that request.
    If mbFooterInProcess Then Exit Sub

    ' Any error here is rethrown unchanged, so a bad address field stops the report rather than
    ' being hidden.
    Try

      ' This saves the row that POFooter_Format later reads QuoteKey from.
      moPrevFields.SaveRow(Fields)

      ' The unprefixed address fields fill the From block beside CompanyName. The v-prefixed ones
      ' fill the To block under vCompanyName.
      txtAddress.Text = GALTEVIO.Modules.Reports.SourceFiles.Common.FormatAddress(Fields("Address1").Value, Fields("Address2").Value, Fields("Address3").Value,
    Fields("City").Value, Fields("State").Value, Fields("PostalCode").Value, "")
      txtPOAddress.Text = GALTEVIO.Modules.Reports.SourceFiles.Common.FormatAddress(Fields("vAddress1").Value, Fields("vAddress2").Value, Fields("vAddress3").Value,
    Fields("vCity").Value, Fields("vState").Value, Fields("vPostalCode").Value, "")
    Catch
      Throw
    End Try
  End Sub


  Private Sub POHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles POHeader.Format
    Dim oCF As rptDetailCF
    Dim rsCF As DataView

    ' A new subreport is made for each request, as in Detail_Format.
    oCF = New rptDetailCF
    ' The column layout is rebuilt from the current request's Quote1 to Quote6, so each request
    ' can have different quote columns.
    GetQuoteOptions()
    SetVisibility()
    CalcWidths()
    Try
      ' Header custom fields follow the same rule: a null or non-positive CustomFieldKey hides the
      ' subreport.
      If u.OverrideNull(Fields("CustomFieldKey").Value, 0L) > 0L Then
        rsCF = GetCF(Fields("CustomFieldKey").Value)
        oCF.DataSource = rsCF
        CFHeaderReport.Report = oCF
        CFHeaderReport.Visible = True
      Else
        CFHeaderReport.Visible = False
      End If
    Catch
      CFHeaderReport.Visible = False
    End Try
  End Sub

  Private Function GetCF(lCustomFieldKey As Long) As DataView
    ' Each call makes its own DAL object, so parameters from one lookup never carry over to
    ' another.
    Dim daoCF As New GALTEVIO.Framework.DAL

    daoCF.AddParameter("@ObjectFieldSetKey", lCustomFieldKey, 0, 0)
    daoCF.AddParameter("@PrintMode", 1L, 0, 0)

    ' The stored procedure's result is returned as a DataView, which the callers use directly as
    ' the subreport's data source.
    Return daoCF.ExecuteDataView("spCF_GetFieldData")
  End Function

  Private Sub PONumberFooter_AfterPrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles PONumberFooter.AfterPrint
    ' Clearing the flag lets the next request's PONumberHeader_Format save its row and addresses
    ' again.
    mbFooterInProcess = False
  End Sub

  Private Sub POFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles POFooter.Format
    Dim oSpec As GALTEVIO.Modules.Reports.SourceFiles.rptSpecSheetSub
    Dim daoSpec As New GALTEVIO.Framework.DAL
    Dim rsSpec As DataView

    oSpec = New GALTEVIO.Modules.Reports.SourceFiles.rptSpecSheetSub
    ' While this flag is set, PONumberHeader_Format returns at once, so neither moPrevFields nor
    ' the address boxes are rewritten. It is cleared only in PONumberFooter_AfterPrint, once the
    ' request's closing footer has printed.
    mbFooterInProcess = True
    Try
      ' Any parameters already on this DAL object are removed before the two below are added.
      daoSpec.RemoveParameters(False)
      ' QuoteKey comes from the row saved when the header printed, not from Fields. A null key is
      ' sent as 0.
      daoSpec.AddParameter("@EntityKey", u.OverrideNull(moPrevFields("QuoteKey"), 0L), 0, 0)
      daoSpec.AddParameter("@Entity", "Est", 0, 0)
      rsSpec = daoSpec.ExecuteDataView("spRptSpecSheetLinkList")
      ' When the lookup returns no rows, the spec sheet subreport is hidden rather than left
      ' empty.
      If daoSpec.Populated Then
        ' The old report is detached before the new spec report is given its data and attached.
        srSpec.Report = Nothing
        oSpec.DataSource = rsSpec
        srSpec.Report = oSpec
        srSpec.Visible = True
      Else
        srSpec.Visible = False
      End If
    Catch ex As Exception
      ' Any error in the spec lookup only hides the subreport, so the request's footer still
      ' prints.
      srSpec.Visible = False
    End Try

  End Sub

End Class
End Namespace
