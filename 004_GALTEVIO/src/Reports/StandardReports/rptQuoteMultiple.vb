' Builds a request-for-quote report that sets up to six quote-price columns per quote reply and
' attaches custom-field and spec-sheet subreports. The three group headers all break on
' QuoteReplyKey. At report start and on each POHeader format, GetQuoteOptions, SetVisibility and
' CalcWidths run in that order and share msQuoteLabel, miQuoteOption and miNumQuotes to decide
' which columns show and where they sit. GroupHeader1's BeforePrint then evens out the heading
' cell heights. PONumberHeader saves its row in moPrevFields for POFooter's spec-sheet query, and
' mbFooterInProcess stops the repeating header from overwriting that row until PONumberFooter has
' printed.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GrapeCity.ActiveReports.Controls
Imports GALTEVIO.Utils
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
    ''' <summary>
    ''' Section report whose layout is built in InitializeComponent and then adjusted at run time by
    ''' the event handlers below, so design-time positions of the quote cells and lines are only
    ''' starting values.
    ''' </summary>
    Public Class rptQuoteMultiple
        Inherits ActiveReportBase

        'report specific user settings
        Protected msQuote1 As String
        Protected msQuote2 As String
        Protected msQuote3 As String
        Protected msQuote4 As String
        Protected msQuote5 As String
        Protected msQuote6 As String

        'report layout data
        Protected miNumQuotes As Integer 'number of quotes to display
        ''' <summary>
        ''' Declared with upper bound 6, so each array has seven elements; at most slots 0 to 5 are
        ''' filled.
        ''' </summary>
        Private msQuoteLabel(6) As String
        ''' <summary>
        ''' Holds the column number (1 to 6) for each packed slot, parallel to msQuoteLabel; only
        ''' slots below miNumQuotes are read.
        ''' </summary>
        Private miQuoteOption(6) As Integer

        ''' <summary>
        ''' Holds the group's row as of the last header format. The footer reads QuoteKey from here,
        ''' not from the live Fields.
        ''' </summary>
        Private moPrevFields As PrevReportFields
        ''' <summary>
        ''' True from the start of POFooter formatting until PONumberFooter prints. While it is set,
        ''' the repeating PONumberHeader does not re-save the row or rebuild addresses.
        ''' </summary>
        Private mbFooterInProcess As Boolean

        Private WithEvents Label1 As GrapeCity.ActiveReports.SectionReportModel.Label
        Public showProjectNumber As Boolean = True
        ''' <summary>
        ''' Copied onto each rptSpecSheetSub in POFooter_Format, so a caller can change it any time
        ''' before the footer formats.
        ''' </summary>
        Public specPageBreak As Boolean = False
        ''' <summary>
        ''' Passed through to the spec-sheet subreport with specPageBreak in POFooter_Format.
        ''' </summary>
        Public printFormat As Boolean = True
        ''' <summary>
        ''' InitializeComponent runs before loadLanguage because the keys in the language string are
        ''' names of controls that InitializeComponent creates.
        ''' </summary>
        Public Sub New()
            'This call is required by the Windows Form Designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call.
            loadLanguage("{'lblPage2':{'FR':'#','stringKey':34678,'text':'#','ES':'#','DE':'#'},'txtAddress':{},'txtPOAddress':{},'lblPage4':{'FR':'M','stringKey':34685,'text':'m','ES':'M','DE':'M'},'Field4':{},'lblQuote':{'FR':'Description','stringKey':34679,'text':'Description','ES':'Descripción','DE':'Beschreibung'},'Field3':{},'Field28':{},'Field16':{},'txtCompanyName':{},'txtSpecialInstructions':{},'txtLineNumber':{},'lblQuote3':{'FR':'Citation3','stringKey':34684,'text':'Quote3','ES':'Cita3','DE':'Zitat3'},'lblLineNumber':{'FR':'Ligne','stringKey':34682,'text':'Line','ES':'Línea','DE':'Linie'},'lblTopLabel':{'FR':'Demande de citation','stringKey':34683,'text':'Request for Quote','ES':'Solicitud de cotización','DE':'Angebotsanfrage'},'Field29':{},'Field2':{},'txtComments':{},'txtDescription':{},'lblQuote2':{'stringKey':34680,'DE':'Zitat2','ES':'Cotización2','text':'Quote2','FR':'Citation2'},'lblQuote1':{'FR':'Citation2','stringKey':34680,'text':'Quote2','ES':'Cotización2','DE':'Zitat2'},'Field5':{},'lblQuote6':{'FR':'Citation6','stringKey':34686,'text':'Quote6','ES':'Cotización6','DE':'Zitat6'},'lblQuote5':{'FR':'Citation5','stringKey':34687,'text':'Quote5','ES':'Cita5','DE':'Zitat5'},'lblQuote4':{'FR':'Citation4','stringKey':34681,'text':'Quote4','ES':'Cotización4','DE':'Zitat4'}}")
        End Sub

        ''' <summary>
        ''' InitializeComponent adds these eleven sections in nesting order, so PONumberHeader pairs
        ''' with PONumberFooter, POHeader with POFooter and GroupHeader1 with GroupFooter1, with
        ''' Detail innermost.
        ''' </summary>
        Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
        Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
        ''' <summary>
        ''' Outermost group, repeated on every page even when no detail prints; the page-number
        ''' boxes in the page footer count pages within this group.
        ''' </summary>
        Private WithEvents PONumberHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
        Private WithEvents POHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
        ''' <summary>
        ''' Repeats on each page so the column headings and project line appear above every page of
        ''' detail rows.
        ''' </summary>
        Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
        Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
        Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
        ''' <summary>
        ''' Holds the total lines LineT1 to LineT6 and the spec-sheet subreport, and its Format
        ''' starts the footer-in-process window.
        ''' </summary>
        Private WithEvents POFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
        Private WithEvents PONumberFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
        Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
        Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
        Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
        Private txtCompanyName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Public, and InitializeComponent leaves ImageData as Nothing, so any logo comes from code
        ''' outside this class that sets it.
        ''' </summary>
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
        Private Label2 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private Label8 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private Label9 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private Label26 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private txtSpecialInstructions As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Report stays Nothing until POHeader_Format binds a custom-field subreport for the group.
        ''' </summary>
        Private CFHeaderReport As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
        Private Field28 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Public heading cells for the six quote columns; SetVisibility replaces the text of the
        ''' visible ones and CalcWidths overwrites their Left and Width.
        ''' </summary>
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
        ''' Filled per detail row by Detail_Format and hidden when the row has no custom-field key.
        ''' </summary>
        Private CFDetailReport As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
        ''' <summary>
        ''' Line1 to Line6 sit in Detail under each quote column; CalcWidths moves and sizes them to
        ''' match their heading cell.
        ''' </summary>
        Private Line1 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
        Private Line2 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
        Private Line3 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
        Private Line4 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
        Private Line5 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
        Private Line6 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
        ''' <summary>
        ''' LineT1 to LineT6 are the matching lines in POFooter, given the same Left and Width as
        ''' Line1 to Line6.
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
        ''' Spec-sheet subreport; POFooter_Format gives it a new rptSpecSheetSub for each group or
        ''' hides it.
        ''' </summary>
        Private srSpec As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
        ''' <summary>
        ''' Running page count within PONumberHeader, so it gives the page number inside the current
        ''' quote reply; lblPage4, without the running setting, gives that group's page total.
        ''' </summary>
        Private lblPage2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private lblPage4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private lblPage1 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private lblPage3 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing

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
            Me.Field3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Field4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Field5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.Label8 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.Label9 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.Label26 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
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
            Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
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
            CType(Me.Field3, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field4, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field5, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label8, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label9, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label26, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field2, System.ComponentModel.ISupportInitialize).BeginInit()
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
            CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'Detail
            '
            Me.Detail.CanShrink = True
            Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtComments, Me.txtDescription, Me.txtLineNumber, Me.CFDetailReport, Me.Line1, Me.Line2, Me.Line3, Me.Line4, Me.Line5, Me.Line6})
            Me.Detail.Height = 0.65625!
            Me.Detail.Name = "Detail"
            '
            'txtComments
            '
            Me.txtComments.CanShrink = True
            Me.txtComments.DataField = "LongDescription"
            Me.txtComments.Height = 0.15625!
            Me.txtComments.Left = 0.59375!
            Me.txtComments.Name = "txtComments"
            Me.txtComments.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.txtComments.Text = Nothing
            Me.txtComments.Top = 0.3125!
            Me.txtComments.Width = 6.78125!
            '
            'txtDescription
            '
            Me.txtDescription.DataField = "ShortDescription"
            Me.txtDescription.Height = 0.15625!
            Me.txtDescription.Left = 0.59375!
            Me.txtDescription.Name = "txtDescription"
            Me.txtDescription.OutputFormat = resources.GetString("txtDescription.OutputFormat")
            Me.txtDescription.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
            Me.txtDescription.Text = Nothing
            Me.txtDescription.Top = 0.0625!
            Me.txtDescription.Width = 3.03125!
            '
            'txtLineNumber
            '
            Me.txtLineNumber.DataField = "LineNumber"
            Me.txtLineNumber.Height = 0.15625!
            Me.txtLineNumber.Left = 0!
            Me.txtLineNumber.Name = "txtLineNumber"
            Me.txtLineNumber.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
            Me.txtLineNumber.Text = Nothing
            Me.txtLineNumber.Top = 0.0625!
            Me.txtLineNumber.Width = 0.5625!
            '
            'CFDetailReport
            '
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
            Me.lblPage2.Height = 0.125!
            Me.lblPage2.Left = 5.5!
            Me.lblPage2.Name = "lblPage2"
            Me.lblPage2.Style = "font-size: 8pt; text-align: right; vertical-align: middle"
            Me.lblPage2.SummaryGroup = "PONumberHeader"
            Me.lblPage2.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
            Me.lblPage2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
            Me.lblPage2.Text = "#"
            Me.lblPage2.Top = 0.063!
            Me.lblPage2.Width = 0.6875!
            '
            'lblPage4
            '
            Me.lblPage4.Height = 0.125!
            Me.lblPage4.Left = 6.5!
            Me.lblPage4.Name = "lblPage4"
            Me.lblPage4.Style = "font-size: 8pt; vertical-align: middle"
            Me.lblPage4.SummaryGroup = "PONumberHeader"
            Me.lblPage4.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
            Me.lblPage4.Text = "m"
            Me.lblPage4.Top = 0.063!
            Me.lblPage4.Width = 0.9375!
            '
            'lblPage1
            '
            Me.lblPage1.Height = 0.125!
            Me.lblPage1.HyperLink = Nothing
            Me.lblPage1.Left = 5.125!
            Me.lblPage1.Name = "lblPage1"
            Me.lblPage1.Style = "font-size: 8pt; text-align: right; vertical-align: middle"
            Me.lblPage1.Text = "Page:"
            Me.lblPage1.Top = 0.078!
            Me.lblPage1.Width = 0.375!
            '
            'lblPage3
            '
            Me.lblPage3.Height = 0.125!
            Me.lblPage3.HyperLink = Nothing
            Me.lblPage3.Left = 6.25!
            Me.lblPage3.Name = "lblPage3"
            Me.lblPage3.Style = "font-size: 8pt; vertical-align: middle"
            Me.lblPage3.Text = "Of"
            Me.lblPage3.Top = 0.078!
            Me.lblPage3.Width = 0.1875!
            '
            'PONumberHeader
            '
            Me.PONumberHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtCompanyName, Me.txtAddress, Me.Image1, Me.lblTopLabel, Me.Label20, Me.Shape1, Me.txtPOAddress, Me.Field16, Me.Field3, Me.Field4, Me.Field5, Me.Label2, Me.Label8, Me.Label9, Me.Label26})
            Me.PONumberHeader.DataField = "QuoteReplyKey"
            Me.PONumberHeader.Height = 1.822222!
            Me.PONumberHeader.Name = "PONumberHeader"
            Me.PONumberHeader.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPageIncludeNoDetail
            '
            'txtCompanyName
            '
            Me.txtCompanyName.DataField = "CompanyName"
            Me.txtCompanyName.Height = 0.1875!
            Me.txtCompanyName.Left = 4.9375!
            Me.txtCompanyName.Name = "txtCompanyName"
            Me.txtCompanyName.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.txtCompanyName.Text = Nothing
            Me.txtCompanyName.Top = 0.34375!
            Me.txtCompanyName.Width = 2.5!
            '
            'txtAddress
            '
            Me.txtAddress.CanShrink = True
            Me.txtAddress.Height = 0.3125!
            Me.txtAddress.Left = 4.9375!
            Me.txtAddress.Name = "txtAddress"
            Me.txtAddress.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.txtAddress.Text = Nothing
            Me.txtAddress.Top = 0.53125!
            Me.txtAddress.Width = 2.5!
            '
            'Image1
            '
            Me.Image1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
            Me.Image1.Height = 0.875!
            Me.Image1.HyperLink = Nothing
            Me.Image1.ImageData = Nothing
            Me.Image1.Left = 0!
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
            Me.lblTopLabel.Height = 0.3125!
            Me.lblTopLabel.Left = 5.0!
            Me.lblTopLabel.Name = "lblTopLabel"
            Me.lblTopLabel.Style = "background-color: rgb(255,255,255); font-size: 18pt; font-weight: bold; text-alig" &
    "n: right; ddo-char-set: 1"
            Me.lblTopLabel.Text = "Request for Quote"
            Me.lblTopLabel.Top = 0.0!
            Me.lblTopLabel.Width = 2.4375!
            '
            'Label20
            '
            Me.Label20.Height = 0.1875!
            Me.Label20.HyperLink = Nothing
            Me.Label20.Left = 4.53125!
            Me.Label20.Name = "Label20"
            Me.Label20.Style = "font-size: 8pt; font-weight: bold; ddo-char-set: 1"
            Me.Label20.Text = "From"
            Me.Label20.Top = 0.34375!
            Me.Label20.Width = 0.375!
            '
            'Shape1
            '
            Me.Shape1.Height = 0.6877501!
            Me.Shape1.Left = 4.4375!
            Me.Shape1.Name = "Shape1"
            Me.Shape1.RoundingRadius = New GrapeCity.ActiveReports.Controls.CornersRadius(9.999999!, Nothing, Nothing, Nothing, Nothing)
            Me.Shape1.Top = 0.90625!
            Me.Shape1.Width = 2.96875!
            '
            'txtPOAddress
            '
            Me.txtPOAddress.CanShrink = True
            Me.txtPOAddress.Height = 0.5625!
            Me.txtPOAddress.Left = 0.34375!
            Me.txtPOAddress.Name = "txtPOAddress"
            Me.txtPOAddress.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.txtPOAddress.Text = Nothing
            Me.txtPOAddress.Top = 1.125!
            Me.txtPOAddress.Width = 3.3125!
            '
            'Field16
            '
            Me.Field16.CanShrink = True
            Me.Field16.DataField = "vCompanyName"
            Me.Field16.Height = 0.1875!
            Me.Field16.Left = 0.34375!
            Me.Field16.Name = "Field16"
            Me.Field16.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.Field16.Text = Nothing
            Me.Field16.Top = 0.9375!
            Me.Field16.Width = 3.3125!
            '
            'Field3
            '
            Me.Field3.DataField = "QuoteNumber"
            Me.Field3.Height = 0.1875!
            Me.Field3.Left = 5.56225!
            Me.Field3.Name = "Field3"
            Me.Field3.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.Field3.Text = Nothing
            Me.Field3.Top = 0.937!
            Me.Field3.Width = 1.8125!
            '
            'Field4
            '
            Me.Field4.DataField = "DueDate"
            Me.Field4.Height = 0.1875!
            Me.Field4.Left = 5.56225!
            Me.Field4.Name = "Field4"
            Me.Field4.OutputFormat = resources.GetString("Field4.OutputFormat")
            Me.Field4.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.Field4.Text = Nothing
            Me.Field4.Top = 1.1245!
            Me.Field4.Width = 1.8125!
            '
            'Field5
            '
            Me.Field5.DataField = "QuoteDate"
            Me.Field5.Height = 0.1875!
            Me.Field5.Left = 5.56225!
            Me.Field5.Name = "Field5"
            Me.Field5.OutputFormat = resources.GetString("Field5.OutputFormat")
            Me.Field5.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.Field5.Text = Nothing
            Me.Field5.Top = 1.312!
            Me.Field5.Width = 1.8125!
            '
            'Label2
            '
            Me.Label2.Height = 0.1875!
            Me.Label2.HyperLink = Nothing
            Me.Label2.Left = 4.531!
            Me.Label2.Name = "Label2"
            Me.Label2.Style = "font-size: 8pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.Label2.Text = "Request Number"
            Me.Label2.Top = 0.937!
            Me.Label2.Width = 0.96875!
            '
            'Label8
            '
            Me.Label8.Height = 0.1875!
            Me.Label8.HyperLink = Nothing
            Me.Label8.Left = 4.531!
            Me.Label8.Name = "Label8"
            Me.Label8.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.Label8.Text = "Due Date"
            Me.Label8.Top = 1.1245!
            Me.Label8.Width = 0.96875!
            '
            'Label9
            '
            Me.Label9.Height = 0.1875!
            Me.Label9.HyperLink = Nothing
            Me.Label9.Left = 4.531!
            Me.Label9.Name = "Label9"
            Me.Label9.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.Label9.Text = "Quote Date"
            Me.Label9.Top = 1.312!
            Me.Label9.Width = 0.96875!
            '
            'Label26
            '
            Me.Label26.Height = 0.1875!
            Me.Label26.HyperLink = Nothing
            Me.Label26.Left = 0!
            Me.Label26.Name = "Label26"
            Me.Label26.Style = "font-size: 8pt; font-weight: bold; ddo-char-set: 1"
            Me.Label26.Text = "To:"
            Me.Label26.Top = 0.9375!
            Me.Label26.Width = 0.3125!
            '
            'Field2
            '
            Me.Field2.DataField = "ProjectNameNumber"
            Me.Field2.Height = 0.188!
            Me.Field2.Left = 0.511!
            Me.Field2.Name = "Field2"
            Me.Field2.Style = "font-size: 9pt; ddo-char-set: 1"
            Me.Field2.Text = Nothing
            Me.Field2.Top = 0.0!
            Me.Field2.Width = 6.853!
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
            Me.POHeader.KeepTogether = True
            Me.POHeader.Name = "POHeader"
            '
            'txtSpecialInstructions
            '
            Me.txtSpecialInstructions.CanShrink = True
            Me.txtSpecialInstructions.DataField = "Description"
            Me.txtSpecialInstructions.Height = 0.0625!
            Me.txtSpecialInstructions.Left = 0.0625!
            Me.txtSpecialInstructions.Name = "txtSpecialInstructions"
            Me.txtSpecialInstructions.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.txtSpecialInstructions.Text = Nothing
            Me.txtSpecialInstructions.Top = 0.0!
            Me.txtSpecialInstructions.Width = 7.40625!
            '
            'CFHeaderReport
            '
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
            Me.Field28.CanShrink = True
            Me.Field28.DataField = "HeaderText"
            Me.Field28.Height = 0.0625!
            Me.Field28.Left = 0.0625!
            Me.Field28.Name = "Field28"
            Me.Field28.Style = "font-size: 8pt; ddo-char-set: 1"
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
            Me.lblTotal.Height = 0.1875!
            Me.lblTotal.HyperLink = Nothing
            Me.lblTotal.Left = 1.395833!
            Me.lblTotal.Name = "lblTotal"
            Me.lblTotal.Style = "font-size: 8pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.lblTotal.Text = "Total :"
            Me.lblTotal.Top = 0.1666667!
            Me.lblTotal.Width = 1.03125!
            '
            'Field29
            '
            Me.Field29.CanShrink = True
            Me.Field29.DataField = "FooterText"
            Me.Field29.Height = 0.0625!
            Me.Field29.Left = 0.04166667!
            Me.Field29.Name = "Field29"
            Me.Field29.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.Field29.Text = Nothing
            Me.Field29.Top = 0.40625!
            Me.Field29.Width = 7.40625!
            '
            'srSpec
            '
            Me.srSpec.CloseBorder = False
            Me.srSpec.Height = 0.08333334!
            Me.srSpec.Left = 0!
            Me.srSpec.Name = "srSpec"
            Me.srSpec.Report = Nothing
            Me.srSpec.Top = 0.59!
            Me.srSpec.Width = 7.427083!
            '
            'GroupHeader1
            '
            Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblQuote2, Me.lblQuote1, Me.lblQuote3, Me.lblQuote4, Me.lblQuote5, Me.lblQuote6, Me.lblQuote, Me.lblLineNumber, Me.Label1, Me.Field2})
            Me.GroupHeader1.DataField = "QuoteReplyKey"
            Me.GroupHeader1.Height = 0.458!
            Me.GroupHeader1.Name = "GroupHeader1"
            Me.GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
            '
            'lblQuote2
            '
            Me.lblQuote2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblQuote2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblQuote2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblQuote2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblQuote2.Height = 0.188!
            Me.lblQuote2.Left = 4.354167!
            Me.lblQuote2.Name = "lblQuote2"
            Me.lblQuote2.OutputFormat = resources.GetString("lblQuote2.OutputFormat")
            Me.lblQuote2.Style = "text-align: center"
            Me.lblQuote2.Text = "Quote2"
            Me.lblQuote2.Top = 0.27!
            Me.lblQuote2.Width = 0.4375!
            '
            'lblQuote1
            '
            Me.lblQuote1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblQuote1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblQuote1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblQuote1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblQuote1.Height = 0.188!
            Me.lblQuote1.Left = 3.65625!
            Me.lblQuote1.Name = "lblQuote1"
            Me.lblQuote1.OutputFormat = resources.GetString("lblQuote1.OutputFormat")
            Me.lblQuote1.Style = "text-align: center"
            Me.lblQuote1.Text = "Quote2"
            Me.lblQuote1.Top = 0.27!
            Me.lblQuote1.Width = 0.4375!
            '
            'lblQuote3
            '
            Me.lblQuote3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblQuote3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblQuote3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblQuote3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblQuote3.Height = 0.188!
            Me.lblQuote3.Left = 4.979167!
            Me.lblQuote3.Name = "lblQuote3"
            Me.lblQuote3.OutputFormat = resources.GetString("lblQuote3.OutputFormat")
            Me.lblQuote3.Style = "text-align: center"
            Me.lblQuote3.Text = "Quote3"
            Me.lblQuote3.Top = 0.27!
            Me.lblQuote3.Width = 0.4375!
            '
            'lblQuote4
            '
            Me.lblQuote4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblQuote4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblQuote4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblQuote4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblQuote4.Height = 0.188!
            Me.lblQuote4.Left = 5.59375!
            Me.lblQuote4.Name = "lblQuote4"
            Me.lblQuote4.OutputFormat = resources.GetString("lblQuote4.OutputFormat")
            Me.lblQuote4.Style = "text-align: center"
            Me.lblQuote4.Text = "Quote4"
            Me.lblQuote4.Top = 0.27!
            Me.lblQuote4.Width = 0.4375!
            '
            'lblQuote5
            '
            Me.lblQuote5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblQuote5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblQuote5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblQuote5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblQuote5.Height = 0.188!
            Me.lblQuote5.Left = 6.177083!
            Me.lblQuote5.Name = "lblQuote5"
            Me.lblQuote5.OutputFormat = resources.GetString("lblQuote5.OutputFormat")
            Me.lblQuote5.Style = "text-align: center"
            Me.lblQuote5.Text = "Quote5"
            Me.lblQuote5.Top = 0.27!
            Me.lblQuote5.Width = 0.4375!
            '
            'lblQuote6
            '
            Me.lblQuote6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblQuote6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblQuote6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblQuote6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblQuote6.Height = 0.188!
            Me.lblQuote6.Left = 6.791667!
            Me.lblQuote6.Name = "lblQuote6"
            Me.lblQuote6.OutputFormat = resources.GetString("lblQuote6.OutputFormat")
            Me.lblQuote6.Style = "text-align: center"
            Me.lblQuote6.Text = "Quote6"
            Me.lblQuote6.Top = 0.27!
            Me.lblQuote6.Width = 0.4375!
            '
            'lblQuote
            '
            Me.lblQuote.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblQuote.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblQuote.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblQuote.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblQuote.Height = 0.188!
            Me.lblQuote.Left = 0.5937501!
            Me.lblQuote.Name = "lblQuote"
            Me.lblQuote.OutputFormat = resources.GetString("lblQuote.OutputFormat")
            Me.lblQuote.Style = "text-align: center"
            Me.lblQuote.Text = "Description"
            Me.lblQuote.Top = 0.27!
            Me.lblQuote.Width = 2.375!
            '
            'lblLineNumber
            '
            Me.lblLineNumber.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblLineNumber.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblLineNumber.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblLineNumber.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblLineNumber.Height = 0.188!
            Me.lblLineNumber.Left = 0.0!
            Me.lblLineNumber.Name = "lblLineNumber"
            Me.lblLineNumber.OutputFormat = resources.GetString("lblLineNumber.OutputFormat")
            Me.lblLineNumber.Style = "text-align: center"
            Me.lblLineNumber.Text = "Line"
            Me.lblLineNumber.Top = 0.27!
            Me.lblLineNumber.Width = 0.5833333!
            '
            'Label1
            '
            Me.Label1.DataField = ""
            Me.Label1.Height = 0.188!
            Me.Label1.HyperLink = Nothing
            Me.Label1.Left = 0.0!
            Me.Label1.Name = "Label1"
            Me.Label1.Style = "font-size: 9pt; font-weight: bold; ddo-char-set: 1"
            Me.Label1.Text = "Project:"
            Me.Label1.Top = 0.0!
            Me.Label1.Width = 0.511!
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
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fo" &
            "nt-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bo" &
            "ld; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fo" &
            "nt-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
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
            CType(Me.Field3, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field4, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field5, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label8, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label9, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label26, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field2, System.ComponentModel.ISupportInitialize).EndInit()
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
            CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

        End Sub

        ''' <summary>
        ''' GetQuoteOptions must run first, because SetVisibility and CalcWidths read miNumQuotes
        ''' and miQuoteOption.
        ''' </summary>
        Private Sub rptQuoteMultiple_ReportStart(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ReportStart
            GetQuoteOptions()
            SetVisibility()
            CalcWidths()
            ' Created before any PONumberHeader format, because that handler calls SaveRow on it
            ' and POFooter_Format reads from it.
            moPrevFields = New PrevReportFields
        End Sub

        ''' <summary>
        ''' Runs once per detail row, and a new rptDetailCF is built on each run even when the
        ''' subreport ends up hidden.
        ''' </summary>
        Private Sub Detail_Format(ByVal sender As Object, ByVal e As EventArgs) Handles Detail.Format
            Dim rptDetailCF As New rptDetailCF
            Dim dv As DataView

            ' A null key becomes 0, which hides the line's custom-field subreport. Any positive
            ' key gets a new rptDetailCF bound to that key's data.
            If m.OverrideNull(Fields("DetailCustomFieldKey").Value, CLng(0)) > 0 Then
                ' The key goes to GetCF, which runs the stored procedure, and the returned view
                ' becomes the data source of this row's subreport.
                dv = GetCF(Fields("DetailCustomFieldKey").Value)
                rptDetailCF.DataSource = dv
                CFDetailReport.Report = rptDetailCF
                CFDetailReport.Visible = True
            Else
                CFDetailReport.Visible = False
            End If
        End Sub

        ''' <summary>
        ''' Reads the six quote names from the current row when the report starts, packing only
        ''' non-blank ones into slots 0..n-1 in Quote1..Quote6 order. Example: Quote1 "A", Quote2
        ''' blank, Quote3 "C" gives labels {"A","C"}, options {1,3} and miNumQuotes 2.
        ''' </summary>
        Private Sub GetQuoteOptions()
            ' Counts filled slots and also serves as the next free slot index.
            Dim iQuoteCtr As Integer = 0
            Dim sTempQuote As String

            '-----------------------------------------------------
            'set up the quote columns
            '-----------------------------------------------------
            sTempQuote = m.OverrideNull(Fields("Quote1").Value, "")
            ' A null or empty name gets no slot, so later quotes move down one slot and the slot
            ' index is display order, not column number.
            If sTempQuote.Length > 0 Then
                msQuoteLabel(iQuoteCtr) = sTempQuote
                ' This number links the slot back to lblQuoteN, LineN and LineTN in SetVisibility
                ' and CalcWidths.
                miQuoteOption(iQuoteCtr) = 1
                iQuoteCtr += 1
            End If

            sTempQuote = m.OverrideNull(Fields("Quote2").Value, "")
            If sTempQuote.Length > 0 Then
                msQuoteLabel(iQuoteCtr) = sTempQuote
                miQuoteOption(iQuoteCtr) = 2
                iQuoteCtr += 1
            End If
            sTempQuote = m.OverrideNull(Fields("Quote3").Value, "")
            If sTempQuote.Length > 0 Then
                msQuoteLabel(iQuoteCtr) = sTempQuote
                miQuoteOption(iQuoteCtr) = 3
                iQuoteCtr += 1
            End If
            sTempQuote = m.OverrideNull(Fields("Quote4").Value, "")
            If sTempQuote.Length > 0 Then
                msQuoteLabel(iQuoteCtr) = sTempQuote
                miQuoteOption(iQuoteCtr) = 4
                iQuoteCtr += 1
            End If
            sTempQuote = m.OverrideNull(Fields("Quote5").Value, "")
            If sTempQuote.Length > 0 Then
                msQuoteLabel(iQuoteCtr) = sTempQuote
                miQuoteOption(iQuoteCtr) = 5
                iQuoteCtr += 1
            End If
            sTempQuote = m.OverrideNull(Fields("Quote6").Value, "")
            If sTempQuote.Length > 0 Then
                msQuoteLabel(iQuoteCtr) = sTempQuote
                miQuoteOption(iQuoteCtr) = 6
                iQuoteCtr += 1
            End If
            ' Six checks at most, so the count is 0 to 6 and slot indexes stay within 0 to 5.
            ' Slots past the new count may keep names from an earlier call, but every loop stops
            ' at miNumQuotes - 1.
            miNumQuotes = iQuoteCtr
        End Sub

        ''' <summary>
        ''' Turns the packed slots into visible controls by column number. With options {1,3},
        ''' lblQuote1, Line1, LineT1 and the three column-3 controls show, and column 2 stays
        ''' hidden.
        ''' </summary>
        Protected Sub SetVisibility()

            Dim iCtr As Integer

            ' Every quote label and line starts hidden, so only the columns packed by
            ' GetQuoteOptions appear; with zero quotes none do.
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

            ' With miNumQuotes 0 the loop body never runs, so every quote control stays hidden.
            For iCtr = 0 To miNumQuotes - 1
                Select Case miQuoteOption(iCtr)
                    Case 1
                        lblQuote1.Visible = True
                        lblQuote1.Text = msQuoteLabel(iCtr)
                        Line1.Visible = True
                        LineT1.Visible = True
                    Case 2
                        lblQuote2.Visible = True
                        lblQuote2.Text = msQuoteLabel(iCtr)
                        Line2.Visible = True
                        LineT2.Visible = True
                    Case 3
                        lblQuote3.Visible = True
                        lblQuote3.Text = msQuoteLabel(iCtr)
                        Line3.Visible = True
                        LineT3.Visible = True
                    Case 4
                        lblQuote4.Visible = True
                        lblQuote4.Text = msQuoteLabel(iCtr)
                        Line4.Visible = True
                        LineT4.Visible = True
                    Case 5
                        lblQuote5.Visible = True
                        lblQuote5.Text = msQuoteLabel(iCtr)
                        Line5.Visible = True
                        LineT5.Visible = True
                    Case 6
                        lblQuote6.Visible = True
                        lblQuote6.Text = msQuoteLabel(iCtr)
                        Line6.Visible = True
                        LineT6.Visible = True
                End Select
            Next iCtr
            ' showProjectNumber is public and is read here at report start, so it must be set
            ' before the report runs.
            If showProjectNumber Then
                Label1.Visible = True
                Field2.Visible = True
            Else
                Label1.Visible = False
                Field2.Visible = False
            End If
        End Sub

        ''' <summary>
        ''' Calc boxes widths/lfts
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub CalcWidths()

            ' Starts at the right edge and, after the loop, holds the left edge of the leftmost
            ' quote box.
            Dim dPos As Double
            Dim dQuoteBoxWidth As Double
            Dim dLineWidth As Double
            Dim dBorderWidth As Double
            Dim iCtr As Integer

            ' Columns are placed leftward from this right edge, each box taking dQuoteBoxWidth.
            dPos = 7.396 'position of the first quote box
            ' With 0 here, the border subtractions below do not change any value.
            dBorderWidth = 0 'width of borders
            ' Inset on each side of a quote box for its detail and total lines.
            dLineWidth = 0.02 'width of lines
            ' More quotes get narrower boxes. There is no Case Else, so with zero quotes the width
            ' stays 0 and the description column fills up to dPos.
            Select Case miNumQuotes
                ' One and two quotes share the same 1.25 width. Six quotes at 0.75 take 4.5,
                ' leaving dPos at 2.896 and a description width of about 2.3127.
                Case 1
                    dQuoteBoxWidth = 1.25
                Case 2
                    dQuoteBoxWidth = 1.25
                Case 3
                    dQuoteBoxWidth = 1.1
                Case 4
                    dQuoteBoxWidth = 1.0
                Case 5
                    dQuoteBoxWidth = 0.75
                Case 6
                    dQuoteBoxWidth = 0.75
            End Select

            ' Walking the slots from last to first puts the last quote at the right edge while
            ' keeping left-to-right order. Example with 3 quotes at 1.1: the third quote's box
            ' starts at 6.296, the second at 5.196, the first at 4.096, and dPos ends at 4.096.
            For iCtr = miNumQuotes - 1 To 0 Step -1
                ' The case chosen is the slot's column number, not the slot index, so packed slots
                ' map back to their fixed controls.
                Select Case miQuoteOption(iCtr)
                    Case 1
                        lblQuote1.Left = dPos - dQuoteBoxWidth
                        lblQuote1.Width = dQuoteBoxWidth - dBorderWidth
                        ' Each detail line and total line is inset dLineWidth on both sides of its
                        ' box. A 1.1 box gets a 1.06 line starting 0.02 inside it.
                        Line1.Left = lblQuote1.Left + dLineWidth
                        Line1.Width = lblQuote1.Width - (2 * dLineWidth)
                        LineT1.Left = Line1.Left
                        LineT1.Width = Line1.Width
                        dPos -= dQuoteBoxWidth
                    Case 2
                        lblQuote2.Left = dPos - dQuoteBoxWidth
                        lblQuote2.Width = dQuoteBoxWidth - dBorderWidth
                        Line2.Left = lblQuote2.Left + dLineWidth
                        Line2.Width = lblQuote2.Width - (2 * dLineWidth)
                        LineT2.Left = Line2.Left
                        LineT2.Width = Line2.Width
                        dPos -= dQuoteBoxWidth
                    Case 3
                        lblQuote3.Left = dPos - dQuoteBoxWidth
                        lblQuote3.Width = dQuoteBoxWidth - dBorderWidth
                        Line3.Left = lblQuote3.Left + dLineWidth
                        Line3.Width = lblQuote3.Width - (2 * dLineWidth)
                        LineT3.Left = Line3.Left
                        LineT3.Width = Line3.Width
                        dPos -= dQuoteBoxWidth
                    Case 4
                        lblQuote4.Left = dPos - dQuoteBoxWidth
                        lblQuote4.Width = dQuoteBoxWidth - dBorderWidth
                        Line4.Left = lblQuote4.Left + dLineWidth
                        Line4.Width = lblQuote4.Width - (2 * dLineWidth)
                        LineT4.Left = Line4.Left
                        LineT4.Width = Line4.Width
                        dPos -= dQuoteBoxWidth
                    Case 5
                        lblQuote5.Left = dPos - dQuoteBoxWidth
                        lblQuote5.Width = dQuoteBoxWidth - dBorderWidth
                        Line5.Left = lblQuote5.Left + dLineWidth
                        Line5.Width = lblQuote5.Width - (2 * dLineWidth)
                        LineT5.Left = Line5.Left
                        LineT5.Width = Line5.Width
                        dPos -= dQuoteBoxWidth
                    Case 6
                        lblQuote6.Left = dPos - dQuoteBoxWidth
                        lblQuote6.Width = dQuoteBoxWidth - dBorderWidth
                        Line6.Left = lblQuote6.Left + dLineWidth
                        Line6.Width = lblQuote6.Width - (2 * dLineWidth)
                        LineT6.Left = Line6.Left
                        LineT6.Width = Line6.Width
                        dPos -= dQuoteBoxWidth
                End Select
            Next iCtr

            'calc the product #, description, and width for any sub report
            lblQuote.Width = dPos - lblLineNumber.Width - (2 * dBorderWidth)
            ' The description box takes whatever space is left between the line-number column and
            ' the first quote box. From the 3-quote example: width 4.096 - 0.5833333 = 3.5126667,
            ' left 0.5833333.
            lblQuote.Left = dPos - lblQuote.Width - dBorderWidth

            ' The detail description text follows its heading cell so the detail column lines up
            ' with the header.
            txtDescription.Width = lblQuote.Width
            txtDescription.Left = lblQuote.Left

            ' lblQuote.Left equals the line-number width used above, so this keeps the line-number
            ' column at that width, ending where the description begins.
            lblLineNumber.Width = lblQuote.Left - dBorderWidth
            ' Detail line numbers take the same width as their heading cell.
            txtLineNumber.Width = lblQuote.Left - dBorderWidth

            ' Right-aligns the total label with the right edge of the description column, just
            ' left of the quote totals.
            lblTotal.Left = lblQuote.Left + lblQuote.Width - lblTotal.Width

        End Sub

        ''' <summary>
        ''' Gives the description, line-number and quote header cells one shared height, the tallest
        ''' of them, so their borders line up.
        ''' </summary>
        Protected Sub CalcHeights()
            ' Single, to match the control Height type it is compared with and assigned to.
            Dim dHeight As Single = 0

            ' Starts from 0, so the result is the largest current height among the description and
            ' quote headers.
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

            ' lblLineNumber is not part of the maximum above but still gets the shared height, so
            ' the whole heading row has one height.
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
        ''' Runs each time GroupHeader1 prints, after the header cells have their text.
        ''' </summary>
        Private Sub POFooter_BeforePrint(ByVal sender As Object, ByVal e As EventArgs) Handles GroupHeader1.BeforePrint
            'install smarts to handle the different sizes of words
            'and isert options.
            CalcHeights()
        End Sub

        ''' <summary>
        ''' Handles the outer header; it fills the two address blocks and keeps the row that the
        ''' matching footer needs later.
        ''' </summary>
        Private Sub PONumberHeader_Format(ByVal sender As Object, ByVal e As EventArgs) Handles PONumberHeader.Format
            ' PONumberHeader repeats on each page, including pages with no detail. When it formats
            ' during a footer, this keeps the saved row and addresses from being replaced.
            If mbFooterInProcess Then Return

            Try
                ' Saving the row here is what lets POFooter_Format find this group's QuoteKey.
                moPrevFields.SaveRow(Fields)

                ' The buyer's address goes in the top-right block and the vendor address ("v"
                ' fields) in the To block.
                txtAddress.Text = formatAddress(Fields("Address1").Value,
                  Fields("Address2").Value,
                  Fields("Address3").Value,
                  Fields("City").Value,
                  Fields("State").Value,
                  Fields("PostalCode").Value, "")

                ' Vendor address built from the "v" fields with the same formatAddress call as the
                ' buyer's address.
                txtPOAddress.Text = formatAddress(Fields("vAddress1").Value,
                 Fields("vAddress2").Value,
                 Fields("vAddress3").Value,
                 Fields("vCity").Value,
                 Fields("vState").Value,
                 Fields("vPostalCode").Value, "")

            Catch
                ' Any failure in saving the row or building the addresses goes on to the report
                ' engine unchanged.
                Throw
            End Try
        End Sub
        ''' <summary>
        ''' Runs for each quote reply, so every group rebuilds its quote columns from its own row
        ''' instead of keeping the layout from report start.
        ''' </summary>
        Private Sub POHeader_Format(ByVal sender As Object, ByVal e As EventArgs) Handles POHeader.Format

            ' A new subreport instance for each group, so one group's custom-field data is never
            ' reused for the next.
            Dim rptHeaderCF As New rptDetailCF
            GetQuoteOptions()
            SetVisibility()
            CalcWidths()

            ' Unlike Detail_Format, a failure here is caught and only hides the header subreport.
            Try
                ' Uses the same rule for header custom fields: a null or non-positive key hides
                ' the subreport.
                If m.OverrideNull(Fields("CustomFieldKey").Value, CLng(0)) > 0 Then
                    Dim dv As DataView = GetCF(Fields("CustomFieldKey").Value)
                    rptHeaderCF.DataSource = dv

                    CFHeaderReport.Report = rptHeaderCF
                    CFHeaderReport.Visible = True
                Else
                    CFHeaderReport.Visible = False
                End If
            Catch
                CFHeaderReport.Visible = False
            End Try

        End Sub

        ''' <summary>
        ''' Creates a new data access object on each call, so parameters from one lookup never reach
        ''' another.
        ''' </summary>
        Private Function GetCF(ByVal lCustomFieldKey As Long) As DataView
            Dim dao As New GALTEVIO.Framework.DAL

            ' Fetches the custom-field rows for one field set with @PrintMode 1. The returned view
            ' is bound as the subreport's data source.
            dao.AddParameter("@ObjectFieldSetKey", lCustomFieldKey, 0, 0)
            ' The L suffix sends the print-mode value as a Long.
            dao.AddParameter("@PrintMode", 1L, 0, 0)
            Return dao.ExecuteDataView("spCF_GetFieldData")
        End Function

        ''' <summary>
        ''' Clearing the flag only after the outer footer prints lets the next group's header format
        ''' normally.
        ''' </summary>
        Private Sub PONumberFooter_AfterPrint(ByVal sender As Object, ByVal e As EventArgs) Handles PONumberFooter.AfterPrint
            mbFooterInProcess = False
        End Sub

        ''' <summary>
        ''' Prepares the spec-sheet subreport for the group that is ending. The query uses the
        ''' QuoteKey that PONumberHeader saved, since the live Fields may already be on another row.
        ''' </summary>
        Private Sub POFooter_Format(ByVal sender As Object, ByVal e As EventArgs) Handles POFooter.Format
            Dim srpt As New rptSpecSheetSub()
            Dim dao As New GALTEVIO.Framework.DAL

            ' Set before any query so a header repeated while the spec subreport spans pages skips
            ' its work.
            mbFooterInProcess = True
            Try
                ' Clears the parameter list before the two below are added.
                dao.RemoveParameters(False)

                ' Uses the saved row's QuoteKey; a null key is sent as 0.
                dao.AddParameter("@EntityKey", m.OverrideNull(moPrevFields("QuoteKey"), CLng(0)), 0, 0)
                ' The entity code goes to the stored procedure as a fixed literal; only the key
                ' changes per group.
                dao.AddParameter("@Entity", "Est", 0, 0)

                ' The Populated check below decides whether the subreport is used.
                Dim dv As DataView = dao.ExecuteDataView("spRptSpecSheetLinkList")
                ' With no linked spec sheets, the subreport is hidden, so nothing is added after
                ' the quote.
                If dao.Populated Then
                    ' The old subreport is detached before the new instance is assigned. Each
                    ' group gets its own rptSpecSheetSub.
                    srSpec.Report = Nothing
                    ' The rows from the link-list query become the subreport's data.
                    srpt.DataSource = dv
                    ' Passes this report's public page-break and format flags through to the spec
                    ' sheet subreport.
                    srpt.specPageBreak = specPageBreak
                    srpt.printFormat = printFormat
                    srSpec.Report = srpt
                    srSpec.Visible = True
                Else
                    srSpec.Visible = False
                End If
            Catch ex As Exception
                ' A failure anywhere in the query or binding only hides the subreport.
                ' mbFooterInProcess stays True until PONumberFooter's AfterPrint clears it.
                srSpec.Visible = False
            End Try
        End Sub

    End Class
End Namespace
