' Prints vendor quote replies as a side-by-side comparison: one group per QuoteReplyKey, each
' starting a new page, with a header of company and vendor details, one detail row per line item
' and a footer of per-column subtotals. Up to six quote columns can appear. At report start their
' names are read from the Quote1 to Quote6 fields and empty ones are dropped. The remaining
' columns are then shown, labelled and placed right to left, with a width that depends on how many
' there are. As each header and detail row formats, addresses are built and custom-field
' subreports are filled through GetCF, and any failure there only hides that subreport. Just
' before the header prints, its heading cells are given one common height.
Imports GALTEVIO.Framework
Imports GrapeCity.ActiveReports
Imports System.ComponentModel
Imports GrapeCity.ActiveReports.Controls


Namespace Modules.Reports.SourceFiles
''' <summary>
''' The layout is built by InitializeComponent and then changed at run time by the handlers below.
''' The slot arrays and miNumQuotes are the state passed from GetQuoteOptions to SetVisibility and
''' CalcWidths.
''' </summary>
Public Class rptQuoteReplyMultiple
    Inherits GrapeCity.ActiveReports.SectionReport

    Protected msQuote1 As String
    Protected msQuote2 As String
    Protected msQuote3 As String
    Protected msQuote4 As String
    Protected msQuote5 As String
    Protected msQuote6 As String
    ''' <summary>
    ''' Count of non-empty quote names, from 0 to 6. It sets the loop bounds and the column width.
    ''' </summary>
    Protected miNumQuotes As Integer
    ''' <summary>
    ''' Upper bound 6 gives seven slots. Only indexes 0 to miNumQuotes - 1 hold meaningful values.
    ''' </summary>
    Private msQuoteLabel(6) As String
    ''' <summary>
    ''' Holds the quote column number, 1 to 6, for each packed slot.
    ''' </summary>
    Private miQuoteOption(6) As Integer
    ''' <summary>
    ''' A helper used through OverrideNull, which is called with a fallback of an empty string for
    ''' quote names and 0L for the detail custom-field key, so null fields turn into usable values.
    ''' </summary>
    Private u As Utilities = New Utilities

#Region  " ActiveReports Designer generated code "

    ''' <summary>
    ''' InitializeComponent has to run first, because every control field below starts as Nothing
    ''' and is only created there.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The report and page headers and footers are all zero height and hold no controls, so
    ''' everything printed comes from the two group sections and the detail.
    ''' </summary>
    Dim WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Dim WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    ''' <summary>
    ''' Both this header and POHeader group on QuoteReplyKey, so each quote reply forms one group.
    ''' </summary>
    Dim WithEvents PONumberHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    ''' <summary>
    ''' Holds the logo, the company and vendor blocks, the project and date block, the header
    ''' subreport and the column headings. RepeatStyle.OnPage reprints it on each page of a reply,
    ''' and KeepTogether keeps its 2.64-inch block on one page.
    ''' </summary>
    Dim WithEvents POHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    ''' <summary>
    ''' One row per line item. CanShrink lets the row lose the space of an empty comment or a hidden
    ''' subreport.
    ''' </summary>
    Dim WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    ''' <summary>
    ''' This footer starts a new page after each reply. Its subtotals are summed per POHeader group,
    ''' so they reset for every reply.
    ''' </summary>
    Dim WithEvents POFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    ''' <summary>
    ''' Zero height with PrintAtBottom set, so it prints nothing and only closes the QuoteReplyKey
    ''' group.
    ''' </summary>
    Dim WithEvents PONumberFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Dim WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Dim WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing

    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptQuoteReplyMultiple))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtComments = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDescription = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtQuote1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtQuote2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtLineNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.CFDetailReport = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.txtQuote3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtQuote4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtQuote5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtQuote6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.PONumberHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.PONumberFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.POHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.Shape1 = New GrapeCity.ActiveReports.SectionReportModel.Shape()
        Me.txtCompanyName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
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
        Me.Image1 = New GrapeCity.ActiveReports.SectionReportModel.Picture()
        Me.lblTopLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSpecialInstructions = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label26 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.CFHeaderReport = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.lblQuote2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblQuote1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblQuote3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblQuote4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblQuote5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblQuote6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblQuote = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblLineNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.POFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.lblTotal = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtQuoteT1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtQuoteT2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtQuoteT3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtQuoteT4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtQuoteT5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtQuoteT6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtComments, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtQuote1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtQuote2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLineNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtQuote3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtQuote4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtQuote5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtQuote6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAddress, System.ComponentModel.ISupportInitialize).BeginInit()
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
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSpecialInstructions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label26, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblQuote2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblQuote1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblQuote3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblQuote4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblQuote5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblQuote6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblQuote, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblLineNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtQuoteT1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtQuoteT2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtQuoteT3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtQuoteT4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtQuoteT5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtQuoteT6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtComments, Me.txtDescription, Me.txtQuote1, Me.txtQuote2, Me.txtLineNumber, Me.CFDetailReport, Me.txtQuote3, Me.txtQuote4, Me.txtQuote5, Me.txtQuote6})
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
        Me.txtComments.DataField = "Comments"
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
        'txtQuote1
        '
        Me.txtQuote1.Border.BottomColor = System.Drawing.Color.Black
        Me.txtQuote1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuote1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtQuote1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuote1.Border.RightColor = System.Drawing.Color.Black
        Me.txtQuote1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuote1.Border.TopColor = System.Drawing.Color.Black
        Me.txtQuote1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuote1.DataField = "TotalCost"
        Me.txtQuote1.Height = 0.15625!
        Me.txtQuote1.Left = 3.65625!
        Me.txtQuote1.Name = "txtQuote1"
        Me.txtQuote1.OutputFormat = resources.GetString("txtQuote1.OutputFormat")
        Me.txtQuote1.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtQuote1.Text = Nothing
        Me.txtQuote1.Top = 0.0625!
        Me.txtQuote1.Width = 0.625!
        '
        'txtQuote2
        '
        Me.txtQuote2.Border.BottomColor = System.Drawing.Color.Black
        Me.txtQuote2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuote2.Border.LeftColor = System.Drawing.Color.Black
        Me.txtQuote2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuote2.Border.RightColor = System.Drawing.Color.Black
        Me.txtQuote2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuote2.Border.TopColor = System.Drawing.Color.Black
        Me.txtQuote2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuote2.DataField = "TotalCost2"
        Me.txtQuote2.Height = 0.15625!
        Me.txtQuote2.Left = 4.3125!
        Me.txtQuote2.Name = "txtQuote2"
        Me.txtQuote2.OutputFormat = resources.GetString("txtQuote2.OutputFormat")
        Me.txtQuote2.Style = "ddo-char-set: 1; text-align: center; font-size: 8pt; "
        Me.txtQuote2.Text = Nothing
        Me.txtQuote2.Top = 0.0625!
        Me.txtQuote2.Width = 0.71875!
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
        Me.txtLineNumber.Left = 0!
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
        'txtQuote3
        '
        Me.txtQuote3.Border.BottomColor = System.Drawing.Color.Black
        Me.txtQuote3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuote3.Border.LeftColor = System.Drawing.Color.Black
        Me.txtQuote3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuote3.Border.RightColor = System.Drawing.Color.Black
        Me.txtQuote3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuote3.Border.TopColor = System.Drawing.Color.Black
        Me.txtQuote3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuote3.DataField = "TotalCost3"
        Me.txtQuote3.Height = 0.15625!
        Me.txtQuote3.Left = 5.0625!
        Me.txtQuote3.Name = "txtQuote3"
        Me.txtQuote3.OutputFormat = resources.GetString("txtQuote3.OutputFormat")
        Me.txtQuote3.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtQuote3.Text = Nothing
        Me.txtQuote3.Top = 0.0625!
        Me.txtQuote3.Width = 1.03125!
        '
        'txtQuote4
        '
        Me.txtQuote4.Border.BottomColor = System.Drawing.Color.Black
        Me.txtQuote4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuote4.Border.LeftColor = System.Drawing.Color.Black
        Me.txtQuote4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuote4.Border.RightColor = System.Drawing.Color.Black
        Me.txtQuote4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuote4.Border.TopColor = System.Drawing.Color.Black
        Me.txtQuote4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuote4.DataField = "TotalCost4"
        Me.txtQuote4.Height = 0.15625!
        Me.txtQuote4.Left = 6.125!
        Me.txtQuote4.Name = "txtQuote4"
        Me.txtQuote4.OutputFormat = resources.GetString("txtQuote4.OutputFormat")
        Me.txtQuote4.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtQuote4.Text = Nothing
        Me.txtQuote4.Top = 0.0625!
        Me.txtQuote4.Width = 1.34375!
        '
        'txtQuote5
        '
        Me.txtQuote5.Border.BottomColor = System.Drawing.Color.Black
        Me.txtQuote5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuote5.Border.LeftColor = System.Drawing.Color.Black
        Me.txtQuote5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuote5.Border.RightColor = System.Drawing.Color.Black
        Me.txtQuote5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuote5.Border.TopColor = System.Drawing.Color.Black
        Me.txtQuote5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuote5.DataField = "TotalCost5"
        Me.txtQuote5.Height = 0.15625!
        Me.txtQuote5.Left = 6.125!
        Me.txtQuote5.Name = "txtQuote5"
        Me.txtQuote5.OutputFormat = resources.GetString("txtQuote5.OutputFormat")
        Me.txtQuote5.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtQuote5.Text = Nothing
        Me.txtQuote5.Top = 0.0625!
        Me.txtQuote5.Width = 1.34375!
        '
        'txtQuote6
        '
        Me.txtQuote6.Border.BottomColor = System.Drawing.Color.Black
        Me.txtQuote6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuote6.Border.LeftColor = System.Drawing.Color.Black
        Me.txtQuote6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuote6.Border.RightColor = System.Drawing.Color.Black
        Me.txtQuote6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuote6.Border.TopColor = System.Drawing.Color.Black
        Me.txtQuote6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuote6.DataField = "TotalCost6"
        Me.txtQuote6.Height = 0.15625!
        Me.txtQuote6.Left = 6.125!
        Me.txtQuote6.Name = "txtQuote6"
        Me.txtQuote6.OutputFormat = resources.GetString("txtQuote6.OutputFormat")
        Me.txtQuote6.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtQuote6.Text = Nothing
        Me.txtQuote6.Top = 0.0625!
        Me.txtQuote6.Width = 1.34375!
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
        Me.PageFooter.Height = 0.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'PONumberHeader
        '
        Me.PONumberHeader.DataField = "QuoteReplyKey"
        Me.PONumberHeader.Height = 0.0!
        Me.PONumberHeader.Name = "PONumberHeader"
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
        Me.POHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Shape1, Me.txtCompanyName, Me.txtAddress, Me.txtPOAddress, Me.Field16, Me.Field2, Me.Field3, Me.Field4, Me.Field5, Me.Label1, Me.Label2, Me.Label8, Me.Label9, Me.Image1, Me.lblTopLabel, Me.txtSpecialInstructions, Me.Label26, Me.CFHeaderReport, Me.lblQuote2, Me.lblQuote1, Me.lblQuote3, Me.lblQuote4, Me.lblQuote5, Me.lblQuote6, Me.lblQuote, Me.lblLineNumber})
        Me.POHeader.DataField = "QuoteReplyKey"
        Me.POHeader.Height = 2.635417!
        Me.POHeader.KeepTogether = True
        Me.POHeader.Name = "POHeader"
        Me.POHeader.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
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
        Me.Shape1.Left = 4.875!
        Me.Shape1.Name = "Shape1"
        Me.Shape1.RoundingRadius = New GrapeCity.ActiveReports.Controls.CornersRadius(New System.Nullable(Of Single)(9.999999!))
        Me.Shape1.Top = 1.375!
        Me.Shape1.Width = 2.5625!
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
        Me.txtAddress.Height = 0.75!
        Me.txtAddress.Left = 4.9375!
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.txtAddress.Text = Nothing
        Me.txtAddress.Top = 0.53125!
        Me.txtAddress.Width = 2.5!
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
        Me.txtPOAddress.Left = 0.0625!
        Me.txtPOAddress.Name = "txtPOAddress"
        Me.txtPOAddress.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.txtPOAddress.Text = Nothing
        Me.txtPOAddress.Top = 1.65625!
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
        Me.Field16.Left = 0.0625!
        Me.Field16.Name = "Field16"
        Me.Field16.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.Field16.Text = Nothing
        Me.Field16.Top = 1.46875!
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
        Me.Field2.DataField = "ProjectNumber"
        Me.Field2.Height = 0.1875!
        Me.Field2.Left = 6.03125!
        Me.Field2.Name = "Field2"
        Me.Field2.Style = "ddo-char-set: 1; font-weight: bold; font-size: 8pt; "
        Me.Field2.Text = Nothing
        Me.Field2.Top = 1.4375!
        Me.Field2.Width = 1.34375!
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
        Me.Field3.Left = 6.03125!
        Me.Field3.Name = "Field3"
        Me.Field3.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.Field3.Text = Nothing
        Me.Field3.Top = 1.625!
        Me.Field3.Width = 1.34375!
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
        Me.Field4.Left = 6.03125!
        Me.Field4.Name = "Field4"
        Me.Field4.OutputFormat = resources.GetString("Field4.OutputFormat")
        Me.Field4.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.Field4.Text = Nothing
        Me.Field4.Top = 1.8125!
        Me.Field4.Width = 1.34375!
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
        Me.Field5.Left = 6.03125!
        Me.Field5.Name = "Field5"
        Me.Field5.OutputFormat = resources.GetString("Field5.OutputFormat")
        Me.Field5.Style = "ddo-char-set: 1; font-size: 8pt; "
        Me.Field5.Text = Nothing
        Me.Field5.Top = 2.0!
        Me.Field5.Width = 1.34375!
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
        Me.Label1.Left = 4.9375!
        Me.Label1.Name = "Label1"
        Me.Label1.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
        Me.Label1.Text = "Project Number"
        Me.Label1.Top = 1.4375!
        Me.Label1.Width = 1.0625!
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
        Me.Label2.Left = 4.9375!
        Me.Label2.Name = "Label2"
        Me.Label2.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
        Me.Label2.Text = "Request Number"
        Me.Label2.Top = 1.625!
        Me.Label2.Width = 1.0625!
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
        Me.Label8.Left = 4.9375!
        Me.Label8.Name = "Label8"
        Me.Label8.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Label8.Text = "Due Date"
        Me.Label8.Top = 1.8125!
        Me.Label8.Width = 1.0625!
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
        Me.Label9.Left = 4.9375!
        Me.Label9.Name = "Label9"
        Me.Label9.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Label9.Text = "Quote Date"
        Me.Label9.Top = 2.0!
        Me.Label9.Width = 1.0625!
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
        Me.lblTopLabel.Left = 5.65625!
        Me.lblTopLabel.Name = "lblTopLabel"
        Me.lblTopLabel.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; background-color: rgb(255" &
    ",255,255); font-size: 18pt; "
        Me.lblTopLabel.Text = "Vendor Quote"
        Me.lblTopLabel.Top = 0.0!
        Me.lblTopLabel.Width = 1.78125!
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
        Me.txtSpecialInstructions.Top = 2.25!
        Me.txtSpecialInstructions.Width = 7.40625!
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
        Me.Label26.Left = 0.0625!
        Me.Label26.Name = "Label26"
        Me.Label26.Style = "ddo-char-set: 1; font-weight: bold; font-size: 8pt; "
        Me.Label26.Text = "Vendor:"
        Me.Label26.Top = 1.28125!
        Me.Label26.Width = 1.03125!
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
        Me.CFHeaderReport.Top = 2.34375!
        Me.CFHeaderReport.Width = 7.0625!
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
        Me.lblQuote2.Left = 3.416667!
        Me.lblQuote2.Name = "lblQuote2"
        Me.lblQuote2.OutputFormat = resources.GetString("lblQuote2.OutputFormat")
        Me.lblQuote2.Style = "text-align: center; "
        Me.lblQuote2.Text = "Quote2"
        Me.lblQuote2.Top = 2.447917!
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
        Me.lblQuote1.Left = 2.96875!
        Me.lblQuote1.Name = "lblQuote1"
        Me.lblQuote1.OutputFormat = resources.GetString("lblQuote1.OutputFormat")
        Me.lblQuote1.Style = "text-align: center; "
        Me.lblQuote1.Text = "Quote2"
        Me.lblQuote1.Top = 2.447917!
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
        Me.lblQuote3.Left = 3.854167!
        Me.lblQuote3.Name = "lblQuote3"
        Me.lblQuote3.OutputFormat = resources.GetString("lblQuote3.OutputFormat")
        Me.lblQuote3.Style = "text-align: center; "
        Me.lblQuote3.Text = "Quote3"
        Me.lblQuote3.Top = 2.447917!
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
        Me.lblQuote4.Left = 4.291667!
        Me.lblQuote4.Name = "lblQuote4"
        Me.lblQuote4.OutputFormat = resources.GetString("lblQuote4.OutputFormat")
        Me.lblQuote4.Style = "text-align: center; "
        Me.lblQuote4.Text = "Quote4"
        Me.lblQuote4.Top = 2.447917!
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
        Me.lblQuote5.Left = 4.729167!
        Me.lblQuote5.Name = "lblQuote5"
        Me.lblQuote5.OutputFormat = resources.GetString("lblQuote5.OutputFormat")
        Me.lblQuote5.Style = "text-align: center; "
        Me.lblQuote5.Text = "Quote5"
        Me.lblQuote5.Top = 2.4375!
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
        Me.lblQuote6.Left = 5.166667!
        Me.lblQuote6.Name = "lblQuote6"
        Me.lblQuote6.OutputFormat = resources.GetString("lblQuote6.OutputFormat")
        Me.lblQuote6.Style = "text-align: center; "
        Me.lblQuote6.Text = "Quote6"
        Me.lblQuote6.Top = 2.4375!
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
        Me.lblQuote.Top = 2.447917!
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
        Me.lblLineNumber.Top = 2.447917!
        Me.lblLineNumber.Width = 0.5833333!
        '
        'POFooter
        '
        Me.POFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblTotal, Me.txtQuoteT1, Me.txtQuoteT2, Me.txtQuoteT3, Me.txtQuoteT4, Me.txtQuoteT5, Me.txtQuoteT6})
        Me.POFooter.Height = 0.4375!
        Me.POFooter.KeepTogether = True
        Me.POFooter.Name = "POFooter"
        Me.POFooter.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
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
        Me.lblTotal.Left = 1.364583!
        Me.lblTotal.Name = "lblTotal"
        Me.lblTotal.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 8pt; "
        Me.lblTotal.Text = "Total :"
        Me.lblTotal.Top = 0.1041667!
        Me.lblTotal.Width = 1.03125!
        '
        'txtQuoteT1
        '
        Me.txtQuoteT1.Border.BottomColor = System.Drawing.Color.Black
        Me.txtQuoteT1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuoteT1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtQuoteT1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuoteT1.Border.RightColor = System.Drawing.Color.Black
        Me.txtQuoteT1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuoteT1.Border.TopColor = System.Drawing.Color.Black
        Me.txtQuoteT1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtQuoteT1.DataField = "TotalCost"
        Me.txtQuoteT1.Height = 0.15625!
        Me.txtQuoteT1.Left = 5.458333!
        Me.txtQuoteT1.Name = "txtQuoteT1"
        Me.txtQuoteT1.OutputFormat = resources.GetString("txtQuoteT1.OutputFormat")
        Me.txtQuoteT1.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtQuoteT1.SummaryGroup = "POHeader"
        Me.txtQuoteT1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtQuoteT1.Text = Nothing
        Me.txtQuoteT1.Top = 0.1041667!
        Me.txtQuoteT1.Width = 0.5520834!
        '
        'txtQuoteT2
        '
        Me.txtQuoteT2.Border.BottomColor = System.Drawing.Color.Black
        Me.txtQuoteT2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuoteT2.Border.LeftColor = System.Drawing.Color.Black
        Me.txtQuoteT2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuoteT2.Border.RightColor = System.Drawing.Color.Black
        Me.txtQuoteT2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuoteT2.Border.TopColor = System.Drawing.Color.Black
        Me.txtQuoteT2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtQuoteT2.DataField = "TotalCost2"
        Me.txtQuoteT2.Height = 0.15625!
        Me.txtQuoteT2.Left = 4.864583!
        Me.txtQuoteT2.Name = "txtQuoteT2"
        Me.txtQuoteT2.OutputFormat = resources.GetString("txtQuoteT2.OutputFormat")
        Me.txtQuoteT2.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtQuoteT2.SummaryGroup = "POHeader"
        Me.txtQuoteT2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtQuoteT2.Text = Nothing
        Me.txtQuoteT2.Top = 0.09375!
        Me.txtQuoteT2.Width = 0.3125!
        '
        'txtQuoteT3
        '
        Me.txtQuoteT3.Border.BottomColor = System.Drawing.Color.Black
        Me.txtQuoteT3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuoteT3.Border.LeftColor = System.Drawing.Color.Black
        Me.txtQuoteT3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuoteT3.Border.RightColor = System.Drawing.Color.Black
        Me.txtQuoteT3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuoteT3.Border.TopColor = System.Drawing.Color.Black
        Me.txtQuoteT3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtQuoteT3.DataField = "TotalCost3"
        Me.txtQuoteT3.Height = 0.15625!
        Me.txtQuoteT3.Left = 4.364583!
        Me.txtQuoteT3.Name = "txtQuoteT3"
        Me.txtQuoteT3.OutputFormat = resources.GetString("txtQuoteT3.OutputFormat")
        Me.txtQuoteT3.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtQuoteT3.SummaryGroup = "POHeader"
        Me.txtQuoteT3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtQuoteT3.Text = Nothing
        Me.txtQuoteT3.Top = 0.1145833!
        Me.txtQuoteT3.Width = 0.3333334!
        '
        'txtQuoteT4
        '
        Me.txtQuoteT4.Border.BottomColor = System.Drawing.Color.Black
        Me.txtQuoteT4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuoteT4.Border.LeftColor = System.Drawing.Color.Black
        Me.txtQuoteT4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuoteT4.Border.RightColor = System.Drawing.Color.Black
        Me.txtQuoteT4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuoteT4.Border.TopColor = System.Drawing.Color.Black
        Me.txtQuoteT4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtQuoteT4.DataField = "TotalCost4"
        Me.txtQuoteT4.Height = 0.15625!
        Me.txtQuoteT4.Left = 3.875!
        Me.txtQuoteT4.Name = "txtQuoteT4"
        Me.txtQuoteT4.OutputFormat = resources.GetString("txtQuoteT4.OutputFormat")
        Me.txtQuoteT4.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtQuoteT4.SummaryGroup = "POHeader"
        Me.txtQuoteT4.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtQuoteT4.Text = Nothing
        Me.txtQuoteT4.Top = 0.1041667!
        Me.txtQuoteT4.Width = 0.3541667!
        '
        'txtQuoteT5
        '
        Me.txtQuoteT5.Border.BottomColor = System.Drawing.Color.Black
        Me.txtQuoteT5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuoteT5.Border.LeftColor = System.Drawing.Color.Black
        Me.txtQuoteT5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuoteT5.Border.RightColor = System.Drawing.Color.Black
        Me.txtQuoteT5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuoteT5.Border.TopColor = System.Drawing.Color.Black
        Me.txtQuoteT5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtQuoteT5.DataField = "TotalCost5"
        Me.txtQuoteT5.Height = 0.15625!
        Me.txtQuoteT5.Left = 3.3125!
        Me.txtQuoteT5.Name = "txtQuoteT5"
        Me.txtQuoteT5.OutputFormat = resources.GetString("txtQuoteT5.OutputFormat")
        Me.txtQuoteT5.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtQuoteT5.SummaryGroup = "POHeader"
        Me.txtQuoteT5.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtQuoteT5.Text = Nothing
        Me.txtQuoteT5.Top = 0.1041667!
        Me.txtQuoteT5.Width = 0.3854167!
        '
        'txtQuoteT6
        '
        Me.txtQuoteT6.Border.BottomColor = System.Drawing.Color.Black
        Me.txtQuoteT6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuoteT6.Border.LeftColor = System.Drawing.Color.Black
        Me.txtQuoteT6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuoteT6.Border.RightColor = System.Drawing.Color.Black
        Me.txtQuoteT6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtQuoteT6.Border.TopColor = System.Drawing.Color.Black
        Me.txtQuoteT6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtQuoteT6.DataField = "TotalCost6"
        Me.txtQuoteT6.Height = 0.15625!
        Me.txtQuoteT6.Left = 2.708333!
        Me.txtQuoteT6.Name = "txtQuoteT6"
        Me.txtQuoteT6.OutputFormat = resources.GetString("txtQuoteT6.OutputFormat")
        Me.txtQuoteT6.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtQuoteT6.SummaryGroup = "POHeader"
        Me.txtQuoteT6.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtQuoteT6.Text = Nothing
        Me.txtQuoteT6.Top = 0.1041667!
        Me.txtQuoteT6.Width = 0.4166667!
        '
        'rptQuoteReplyMultiple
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
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.POFooter)
        Me.Sections.Add(Me.PONumberFooter)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fo" &
            "nt-size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bol" &
            "d; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fo" &
            "nt-size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtComments, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDescription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtQuote1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtQuote2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLineNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtQuote3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtQuote4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtQuote5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtQuote6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAddress, System.ComponentModel.ISupportInitialize).EndInit()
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
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSpecialInstructions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label26, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblQuote2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblQuote1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblQuote3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblQuote4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblQuote5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblQuote6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblQuote, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblLineNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtQuoteT1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtQuoteT2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtQuoteT3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtQuoteT4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtQuoteT5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtQuoteT6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#End Region

    ''' <summary>
    ''' A rounded box at the right of the header, drawn behind the project, request and date fields
    ''' and their captions.
    ''' </summary>
    Private Shape1 As GrapeCity.ActiveReports.SectionReportModel.Shape = Nothing
    Private txtCompanyName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPOAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Bound to vCompanyName and placed under the "Vendor:" caption, just above txtPOAddress.
    ''' </summary>
    Private Field16 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Field2 to Field5 are bound to ProjectNumber, QuoteNumber, DueDate and QuoteDate. Label1,
    ''' Label2, Label8 and Label9 are their captions on the same rows.
    ''' </summary>
    Private Field2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Label1 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label2 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label8 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label9 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    ''' <summary>
    ''' The designer leaves Image and ImageData as Nothing. Because the field is Public, a picture
    ''' can be assigned from outside the class before the report runs.
    ''' </summary>
    Public Image1 As GrapeCity.ActiveReports.SectionReportModel.Picture = Nothing
    Private lblTopLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtSpecialInstructions As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Label26 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    ''' <summary>
    ''' Header-level custom-field subreport. POHeader_Format gives it a new report instance, or
    ''' hides it, for each reply.
    ''' </summary>
    Private CFHeaderReport As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
    ''' <summary>
    ''' The heading cells are Public. For columns in use, SetVisibility replaces their designer text
    ''' with the quote names, and CalcWidths and CalcHeights reset their position and size.
    ''' </summary>
    Public lblQuote2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Public lblQuote1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Public lblQuote3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Public lblQuote4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Public lblQuote5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Public lblQuote6 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Public lblQuote As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Public lblLineNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Bound to Comments with CanShrink set. CalcWidths does not touch it, so it keeps its designer
    ''' left and width under the description.
    ''' </summary>
    Private txtComments As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtDescription As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Column 1 binds to TotalCost rather than TotalCost1, and its subtotal uses the same field.
    ''' </summary>
    Private txtQuote1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtQuote2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Stays at its designer position. CalcWidths uses lblLineNumber's width as the left boundary
    ''' of the description column.
    ''' </summary>
    Private txtLineNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Detail-level custom-field subreport. Detail_Format gives it a fresh report instance for each
    ''' row.
    ''' </summary>
    Private CFDetailReport As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
    Private txtQuote3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtQuote4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtQuote5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtQuote6 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblTotal As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    ''' <summary>
    ''' txtQuoteT1 to txtQuoteT6 are SubTotal summaries over the POHeader group, each bound to the
    ''' same field as its detail column. They are hidden or shown together with that column.
    ''' </summary>
    Private txtQuoteT1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtQuoteT2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtQuoteT3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtQuoteT4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtQuoteT5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtQuoteT6 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Sub rptQuoteReplyMultiple_ReportStart(sender As Object, e As EventArgs) Handles MyBase.ReportStart
        ' The order matters: SetVisibility and CalcWidths both read miNumQuotes and the slot
        ' arrays that GetQuoteOptions fills. The quote names are read once here, so the same
        ' columns and labels apply to every request in the report.
        GetQuoteOptions()
        SetVisibility()
        CalcWidths()
    End Sub

    ''' <summary>
    ''' lCount can rise at most once for each of the six Quote fields, so it ends between 0 and 6.
    ''' The highest index written is 5, which stays inside both arrays.
    ''' </summary>
    Private Sub GetQuoteOptions()
        Dim lCount As Integer = 0
        Dim sQuote As String

        ' Empty or null quote names are skipped, and the used ones are packed into the lowest
        ' slots. For example, if only Quote2 and Quote5 are set, slot 0 holds 2 and slot 1 holds
        ' 5. miQuoteOption keeps the original column number so each slot drives the right
        ' controls.
        sQuote = u.OverrideNull(Me.Fields("Quote1").Value, "")
        ' Only length is tested, so a name made only of spaces still counts as a used column and
        ' gets a heading.
        If sQuote.Length > 0 Then
            msQuoteLabel(lCount) = sQuote
            miQuoteOption(lCount) = 1
            lCount += 1
        End If

        sQuote = u.OverrideNull(Me.Fields("Quote2").Value, "")
        If sQuote.Length > 0 Then
            msQuoteLabel(lCount) = sQuote
            miQuoteOption(lCount) = 2
            lCount += 1
        End If

        sQuote = u.OverrideNull(Me.Fields("Quote3").Value, "")
        If sQuote.Length > 0 Then
            msQuoteLabel(lCount) = sQuote
            miQuoteOption(lCount) = 3
            lCount += 1
        End If

        sQuote = u.OverrideNull(Me.Fields("Quote4").Value, "")
        If sQuote.Length > 0 Then
            msQuoteLabel(lCount) = sQuote
            miQuoteOption(lCount) = 4
            lCount += 1
        End If

        sQuote = u.OverrideNull(Me.Fields("Quote5").Value, "")
        If sQuote.Length > 0 Then
            msQuoteLabel(lCount) = sQuote
            miQuoteOption(lCount) = 5
            lCount += 1
        End If

        sQuote = u.OverrideNull(Me.Fields("Quote6").Value, "")
        If sQuote.Length > 0 Then
            msQuoteLabel(lCount) = sQuote
            miQuoteOption(lCount) = 6
            lCount += 1
        End If

        ' The count is set only after all six fields have been checked. The later methods read no
        ' slot at or beyond this count, so leftover values in those slots are ignored.
        miNumQuotes = lCount

    End Sub

    ''' <summary>
    ''' The packed slots are mapped back to their fixed controls through miQuoteOption. Slot order
    ''' only decides which column is handled first; it never changes which controls a quote number
    ''' uses.
    ''' </summary>
    Protected Sub SetVisibility()

        ' Everything is hidden first, so a column whose quote name is empty never prints, not even
        ' its subtotal.
        Me.lblQuote1.Visible = False
        Me.lblQuote2.Visible = False
        Me.lblQuote3.Visible = False
        Me.lblQuote4.Visible = False
        Me.lblQuote5.Visible = False
        Me.lblQuote6.Visible = False
        Me.txtQuote1.Visible = False
        Me.txtQuote2.Visible = False
        Me.txtQuote3.Visible = False
        Me.txtQuote4.Visible = False
        Me.txtQuote5.Visible = False
        Me.txtQuote6.Visible = False

        Me.txtQuoteT1.Visible = False
        Me.txtQuoteT2.Visible = False
        Me.txtQuoteT3.Visible = False
        Me.txtQuoteT4.Visible = False
        Me.txtQuoteT5.Visible = False
        Me.txtQuoteT6.Visible = False

        Dim lCount As Integer

        ' With miNumQuotes at 0 the loop runs from 0 to -1 and never executes, so every quote
        ' control stays hidden.
        For lCount = 0 To miNumQuotes - 1
            Select Case miQuoteOption(lCount)
                Case 1
                    lblQuote1.Visible = True
                    lblQuote1.Text = msQuoteLabel(lCount)
                    txtQuote1.Visible = True
                    Me.txtQuoteT1.Visible = True

                Case 2
                    lblQuote2.Visible = True
                    lblQuote2.Text = msQuoteLabel(lCount)
                    txtQuote2.Visible = True
                    Me.txtQuoteT2.Visible = True

                Case 3
                    lblQuote3.Visible = True
                    lblQuote3.Text = msQuoteLabel(lCount)
                    txtQuote3.Visible = True
                    Me.txtQuoteT3.Visible = True
                Case 4
                    lblQuote4.Visible = True
                    lblQuote4.Text = msQuoteLabel(lCount)
                    txtQuote4.Visible = True
                    Me.txtQuoteT4.Visible = True
                Case 5
                    lblQuote5.Visible = True
                    lblQuote5.Text = msQuoteLabel(lCount)
                    txtQuote5.Visible = True
                    Me.txtQuoteT5.Visible = True
                Case 6
                    lblQuote6.Visible = True
                    lblQuote6.Text = msQuoteLabel(lCount)
                    txtQuote6.Visible = True
                    Me.txtQuoteT6.Visible = True
            End Select

        Next

    End Sub

    ''' <summary>
    ''' Lays out the heading, detail and subtotal cells of the used columns from the right, then
    ''' gives the description all the space left over. Hidden columns keep their designer positions.
    ''' </summary>
    Protected Sub CalcWidths()

        ' Positions are in inches. This right edge lies just inside the report's print width of
        ' 7.46875.
        Dim dStart As Double = 7.396
        Dim dWidth As Double
        ' dRemainder is never changed from 0, so every width and left below that subtracts it is
        ' unaffected by it.
        Dim dRemainder As Double = 0
        'should start at 7.396

        Dim dPadding As Double = 0.02

        ' With no quotes in use no case matches and dWidth keeps its default of 0. The loop below
        ' then never runs, and the description spans the whole width up to 7.396.
        Select Case Me.miNumQuotes
            ' Total quote span by count: one takes 1.25, two take 2.5, three 3.3, four 4.0, five
            ' 3.75 and six 4.5. So six columns still leave 7.396 - 4.5 - 0.5833 = 2.31 inches for
            ' the description.
            Case 1
                dWidth = 1.25
            Case 2
                dWidth = 1.25
            Case 3
                dWidth = 1.1
            Case 4
                dWidth = 1
            Case 5
                dWidth = 0.75
            Case 6
                dWidth = 0.75
        End Select

        Dim lCount As Integer

        ' Columns are placed right to left, from the last used quote back to the first, so the
        ' highest-numbered quote in use always ends at the right edge. Each column takes its slot
        ' and then moves dStart left by dWidth. For example, with three quotes at 1.1 the label
        ' lefts are 6.296, 5.196 and 4.096, and dStart ends at 4.096.
        For lCount = miNumQuotes - 1 To 0 Step -1
            ' Example with only Quote2 and Quote5 in use at width 1.25. Slot 1 (option 5) is
            ' placed first: lblQuote5.Left = 6.146, and dStart becomes 6.146. Then option 2 gets
            ' lblQuote2.Left = 4.896, and dStart ends at 4.896.
            Select Case miQuoteOption(lCount)
                Case 1
                    lblQuote1.Left = dStart - dWidth
                    lblQuote1.Width = dWidth - dRemainder
                    ' Each data cell is inset by dPadding on both sides inside its header box. The
                    ' footer total reuses the same left and width so it lines up under its column.
                    txtQuote1.Left = lblQuote1.Left + dPadding
                    ' The subtraction uses the header's width, so each data cell is 0.04 narrower
                    ' than its heading. At six columns that is 0.75 - 0.04 = 0.71.
                    txtQuote1.Width = lblQuote1.Width - (2 * dPadding)
                    txtQuoteT1.Left = txtQuote1.Left
                    txtQuoteT1.Width = txtQuote1.Width
                    dStart = dStart - dWidth
                Case 2
                    lblQuote2.Left = dStart - dWidth
                    lblQuote2.Width = dWidth - dRemainder
                    txtQuote2.Left = lblQuote2.Left + dPadding
                    txtQuote2.Width = lblQuote2.Width - (2 * dPadding)
                    txtQuoteT2.Left = txtQuote2.Left
                    txtQuoteT2.Width = txtQuote2.Width
                    dStart = dStart - dWidth
                Case 3
                    lblQuote3.Left = dStart - dWidth
                    lblQuote3.Width = dWidth - dRemainder
                    txtQuote3.Left = lblQuote3.Left + dPadding
                    txtQuote3.Width = lblQuote3.Width - (2 * dPadding)
                    txtQuoteT3.Left = txtQuote3.Left
                    txtQuoteT3.Width = txtQuote3.Width
                    dStart = dStart - dWidth
                Case 4
                    lblQuote4.Left = dStart - dWidth
                    lblQuote4.Width = dWidth - dRemainder
                    txtQuote4.Left = lblQuote4.Left + dPadding
                    txtQuote4.Width = lblQuote4.Width - (2 * dPadding)
                    txtQuoteT4.Left = txtQuote4.Left
                    txtQuoteT4.Width = txtQuote4.Width
                    dStart = dStart - dWidth
                Case 5
                    lblQuote5.Left = dStart - dWidth
                    lblQuote5.Width = dWidth - dRemainder
                    txtQuote5.Left = lblQuote5.Left + dPadding
                    txtQuote5.Width = lblQuote5.Width - (2 * dPadding)
                    txtQuoteT5.Left = txtQuote5.Left
                    txtQuoteT5.Width = txtQuote5.Width
                    dStart = dStart - dWidth
                Case 6
                    lblQuote6.Left = dStart - dWidth
                    lblQuote6.Width = dWidth - dRemainder
                    txtQuote6.Left = lblQuote6.Left + dPadding
                    txtQuote6.Width = lblQuote6.Width - (2 * dPadding)
                    txtQuoteT6.Left = txtQuote6.Left
                    txtQuoteT6.Width = txtQuote6.Width
                    dStart = dStart - dWidth
            End Select

        Next

        ' The description column fills whatever is left between the line-number column and the
        ' first quote column. Continuing the three-quote example: width = 4.096 - 0.5833333 =
        ' 3.5127, and left = 4.096 - 3.5127 = 0.5833, which sits flush against the line number.
        Me.lblQuote.Width = dStart - Me.lblLineNumber.Width - (2 * dRemainder)
        Me.lblQuote.Left = dStart - Me.lblQuote.Width - dRemainder

        ' The detail description is placed exactly over its heading, so it widens or narrows with
        ' the number of quote columns.
        Me.txtDescription.Width = Me.lblQuote.Width
        Me.txtDescription.Left = Me.lblQuote.Left

        ' The "Total :" label is right-aligned to the description's right edge, so it sits just
        ' left of the first quote subtotal whatever the column count.
        Me.lblTotal.Left = Me.lblQuote.Left + Me.lblQuote.Width - Me.lblTotal.Width
        ' The subtotals share one top, so the row stays level after the columns move.
        Me.txtQuoteT1.Top = Me.lblTotal.Top
        Me.txtQuoteT2.Top = Me.lblTotal.Top
        Me.txtQuoteT3.Top = Me.lblTotal.Top
        Me.txtQuoteT4.Top = Me.lblTotal.Top
        Me.txtQuoteT5.Top = Me.lblTotal.Top
        Me.txtQuoteT6.Top = Me.lblTotal.Top

        ' The designer puts lblQuote5 and lblQuote6 at 2.4375 and the rest at 2.447917. These
        ' assignments put every heading on the line-number row.
        Me.lblQuote.Top = Me.lblLineNumber.Top
        Me.lblQuote1.Top = Me.lblLineNumber.Top
        Me.lblQuote2.Top = Me.lblLineNumber.Top
        Me.lblQuote3.Top = Me.lblLineNumber.Top
        Me.lblQuote4.Top = Me.lblLineNumber.Top
        Me.lblQuote5.Top = Me.lblLineNumber.Top
        Me.lblQuote6.Top = Me.lblLineNumber.Top

    End Sub

    ''' <summary>
    ''' Takes the largest height of the description heading and the six quote headings, including
    ''' hidden ones, and gives it to every heading cell. lblLineNumber gets the result but is not
    ''' part of the comparison.
    ''' </summary>
    Protected Sub CalcHeights()

        Dim dHeight As Single = 0

        ' dHeight starts at 0, so the first comparison always takes the description heading's
        ' height. For example, if lblQuote3 were 0.3 and the rest 0.188, every heading becomes
        ' 0.3.
        If Me.lblQuote.Height > dHeight Then
            dHeight = Me.lblQuote.Height
        End If

        If Me.lblQuote1.Height > dHeight Then
            dHeight = Me.lblQuote1.Height
        End If

        If Me.lblQuote2.Height > dHeight Then
            dHeight = Me.lblQuote2.Height
        End If
        If Me.lblQuote3.Height > dHeight Then
            dHeight = Me.lblQuote3.Height
        End If
        If Me.lblQuote4.Height > dHeight Then
            dHeight = Me.lblQuote4.Height
        End If
        If Me.lblQuote5.Height > dHeight Then
            dHeight = Me.lblQuote5.Height
        End If
        If Me.lblQuote6.Height > dHeight Then
            dHeight = Me.lblQuote6.Height
        End If

        Me.lblLineNumber.Height = dHeight
        Me.lblQuote.Height = dHeight
        Me.lblQuote1.Height = dHeight
        Me.lblQuote2.Height = dHeight
        Me.lblQuote3.Height = dHeight
        Me.lblQuote4.Height = dHeight
        Me.lblQuote5.Height = dHeight
        Me.lblQuote6.Height = dHeight
        Me.lblQuote.Height = dHeight

    End Sub

    ''' <summary>
    ''' Runs after the header has been formatted, so every header cell gets the tallest cell's
    ''' height and their borders line up.
    ''' </summary>
    Private Sub POHeader_BeforePrint(sender As Object, e As EventArgs) Handles POHeader.BeforePrint
        CalcHeights()
    End Sub

    ''' <summary>
    ''' When the row's DetailCustomFieldKey is positive, its custom fields are shown under the
    ''' comments. Otherwise the subreport is hidden so the shrinkable row can close up.
    ''' </summary>
    Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format
        ' A new subreport instance is built for every detail row, so rows do not share one data
        ' source.
        Dim rptCF As rptDetailCF = New rptDetailCF()
        Dim dv As DataView

        Try
            'Get da custom fields!

            If u.OverrideNull(Me.Fields("DetailCustomFieldKey").Value, 0L) > 0L Then
                dv = GetCF(u.OverrideNull(Me.Fields("DetailCustomFieldKey").Value, 0L))

                rptCF.DataSource = dv

                ' The subreport is assigned only after its DataSource is set, so it renders the
                ' DataView for this row.
                CFDetailReport.Report = rptCF
                CFDetailReport.Visible = True
            Else
                CFDetailReport.Visible = False
            End If
        Catch ex As Exception
            ' Any exception from GetCF or from binding hides this row's subreport and lets the
            ' rest of the report continue.
            CFDetailReport.Visible = False
        End Try
    End Sub

    ''' <summary>
    ''' Runs each time QuoteReplyKey changes. PONumberHeader sits before POHeader in the section
    ''' order, so both address boxes in POHeader already have their text when that header renders.
    ''' Neither box has a DataField, so this handler is their only source.
    ''' </summary>
    Private Sub PONumberHeader_Format(sender As Object, e As EventArgs) Handles PONumberHeader.Format
        Dim sAddress As String

        ' The plain address fields fill txtAddress beside CompanyName. The v-prefixed fields fill
        ' txtPOAddress under the vendor name.
        sAddress = Common.FormatAddress(Me.Fields("Address1").Value, Me.Fields("Address2").Value, _
                                        Me.Fields("Address3").Value, Me.Fields("City").Value, _
                                        Me.Fields("State").Value, Me.Fields("PostalCode").Value, _
                                        "")

        txtAddress.Text = sAddress

        sAddress = Common.FormatAddress(Me.Fields("vAddress1").Value, Me.Fields("vAddress2").Value, _
                                Me.Fields("vAddress3").Value, Me.Fields("vCity").Value, _
                                Me.Fields("vState").Value, Me.Fields("vPostalCode").Value, _
                                "")

        txtPOAddress.Text = sAddress


    End Sub

    ''' <summary>
    ''' Shows the reply's header-level custom fields below the special instructions, or hides the
    ''' subreport when there is no positive CustomFieldKey.
    ''' </summary>
    Private Sub POHeader_Format(sender As Object, e As EventArgs) Handles POHeader.Format
        Dim rptCF As rptDetailCF = New rptDetailCF()
        Dim rpt As GrapeCity.ActiveReports.SectionReport
        Dim dv As DataView

        Try
            ' Unlike the detail handler, the raw field value is compared here without
            ' OverrideNull. Any exception from reading, comparing or converting the key ends in
            ' the Catch and hides the subreport.
            If Me.Fields("CustomFieldKey").Value > 0 Then

                dv = GetCF(CLng(Me.Fields("CustomFieldKey").Value))
                rptCF.DataSource = dv

                CFHeaderReport.Report = rptCF
                CFHeaderReport.Visible = True
            Else
                CFHeaderReport.Visible = False
            End If
        Catch ex As Exception
            CFHeaderReport.Visible = False
        End Try
    End Sub

    ''' <summary>
    ''' Called at most once per reply header and once per detail row with a positive key. Each call
    ''' builds a new DAL inside the With block, so every query's parameters are added to a fresh
    ''' object.
    ''' </summary>
    Private Function GetCF(lCustomFieldKey As Long) As DataView

        Dim dv As DataView

        With New GALTEVIO.Framework.DAL
            ' Header and detail custom fields both come from this one stored procedure, keyed by
            ' the field-set key, with PrintMode fixed at 1.
            .AddParameter("@ObjectFieldSetKey", lCustomFieldKey)
            .AddParameter("@PrintMode", 1)
            dv = .ExecuteDataView("spCF_GetFieldData")
        End With

        ' The DataView is returned directly and becomes the DataSource of a new rptDetailCF
        ' instance in both callers.
        Return dv
    End Function
End Class
End Namespace
