' Lays out a printed request for quote from a data source, one group per QuoteReplyKey: a
' letterhead and address block that repeats on every page, column headings, line items, and a
' footer with a total label, free text and linked spec sheets. ReportStart creates the row
' snapshot, and PONumberHeader_Format fills it and builds the From and To blocks. POHeader_Format
' and Detail_Format attach custom-field subreports through GetCF, and GroupHeader1_Format shows
' the project line according to a company preference. POFooter_Format raises mbFooterInProcess and
' reads QuoteKey from the snapshot to attach spec sheets, and PONumberFooter_AfterPrint lowers the
' flag again.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Namespace Reports.StandardReports
''' <summary>
''' Summary description for rptQuote.
''' </summary>
Public Class rptQuote
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase
    ''' <summary>
    ''' Row snapshot written by PONumberHeader_Format and read by POFooter_Format. It is created
    ''' anew in ReportStart.
    ''' </summary>
    Dim moPrevFields As GALTEVIO.Reports.Framework.PrevReportFields
    ''' <summary>
    ''' Set while a request's footer is being laid out and cleared only after PONumberFooter prints.
    ''' While it is set, the repeating page header skips its refresh, so the saved row and the
    ''' address blocks stay those of the request still printing.
    ''' </summary>
    Dim mbFooterInProcess As Boolean
    ''' <summary>
    ''' Bound to ProjectNameNumber. GroupHeader1_Format shows or hides it together with Label1.
    ''' </summary>
    Private WithEvents Field2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public showProjectNumber As Boolean = True
    ''' <summary>
    ''' Copied onto each spec-sheet subreport in POFooter_Format.
    ''' </summary>
    Public specPageBreak As Boolean = False 'set to true to put spec sheets each on a separate page
    ''' <summary>
    ''' Also copied onto each spec-sheet subreport in POFooter_Format.
    ''' </summary>
    Public printFormat As Boolean = True 'set to true to print spec sheets in the default format
    Private WithEvents Label1 As GrapeCity.ActiveReports.SectionReportModel.Label
    ''' <summary>
    ''' Set only by the CompanyKey constructor; the parameterless constructor leaves it 0.
    ''' GroupHeader1_Format passes it to the preference lookup.
    ''' </summary>
    Private mlCompanyKey As Long

    ''' <summary>
    ''' Builds the layout, then passes the localization table for the named controls. Use this form
    ''' only where the company key may stay 0.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()
        ' Localization
        loadLanguage("{'lblPage2':{'FR':'#','stringKey':34676,'text':'#','ES':'#','DE':'#'},'txtPOAddress':{},'Field19':{},'Field18':{},'lblPage4':{'FR':'M','stringKey':34675,'text':'m','ES':'M','DE':'M'},'txtAddress':{},'Field3':{},'Field17':{},'Field16':{},'S_37330':{'text':'Project:','DE':'Projekt:','stringKey':37330,'ES':'Proyecto:','FR':'Projet:'},'txtSpecialInstructions':{},'Field2':{},'Field29':{},'lblTopLabel':{'FR':'Demande de citation','stringKey':34677,'text':'Request for Quote','ES':'Solicitud de cotización','DE':'Angebotsanfrage'},'Field4':{},'Field28':{},'txtComments':{},'Field5':{},'Field27':{},'txtCompanyName':{}}")

    End Sub

    ''' <summary>
    ''' Same steps as the parameterless constructor, but it also records the company whose
    ''' preferences decide whether the project line prints.
    ''' </summary>
    Public Sub New(ByVal CompanyKey As Long)
        MyBase.New()
        InitializeComponent()
        mlCompanyKey = CompanyKey
        ' Localization
        loadLanguage("{'lblPage2':{'FR':'#','stringKey':34676,'text':'#','ES':'#','DE':'#'},'txtPOAddress':{},'Field19':{},'Field18':{},'lblPage4':{'FR':'M','stringKey':34675,'text':'m','ES':'M','DE':'M'},'txtAddress':{},'Field3':{},'Field17':{},'Field16':{},'S_37330':{'text':'Project:','DE':'Projekt:','stringKey':37330,'ES':'Proyecto:','FR':'Projet:'},'txtSpecialInstructions':{},'Field2':{},'Field29':{},'lblTopLabel':{'FR':'Demande de citation','stringKey':34677,'text':'Request for Quote','ES':'Solicitud de cotización','DE':'Angebotsanfrage'},'Field4':{},'Field28':{},'txtComments':{},'Field5':{},'Field27':{},'txtCompanyName':{}}")

    End Sub

#Region " ActiveReports Designer generated code "

    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    ''' <summary>
    ''' Groups on QuoteReplyKey and repeats on every page, even pages without detail rows. Because
    ''' of this it can format again while a footer is being laid out.
    ''' </summary>
    Private WithEvents PONumberHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    ''' <summary>
    ''' Breaks on the same QuoteReplyKey and is kept together. It carries the special instructions,
    ''' the header custom fields and the header text.
    ''' </summary>
    Private WithEvents POHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    ''' <summary>
    ''' Column headings plus the project line; repeats on each page of a request.
    ''' </summary>
    Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    ''' <summary>
    ''' Holds the total label, the footer text and the spec-sheet subreport that POFooter_Format
    ''' fills.
    ''' </summary>
    Private WithEvents POFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    ''' <summary>
    ''' Zero height and printed at the bottom. It exists so that its AfterPrint marks the end of a
    ''' request's footer phase.
    ''' </summary>
    Private WithEvents PONumberFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
    Private txtCompanyName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Public, and left without image data by InitializeComponent. Zoom sizing fits whatever is
    ''' assigned into the 4 by 1 inch box.
    ''' </summary>
    Public Image1 As GrapeCity.ActiveReports.SectionReportModel.Picture = Nothing
    Private lblTopLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Label20 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Shape1 As GrapeCity.ActiveReports.SectionReportModel.Shape = Nothing
    Private txtPOAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field16 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Label2 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label8 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label9 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label26 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private txtSpecialInstructions As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Left without a report here; POHeader_Format assigns one per request or hides it.
    ''' </summary>
    Private CFHeaderReport As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
    Private Field28 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblHeadBlank As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label7 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label22 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label23 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label24 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label27 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private txtComments As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field17 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field18 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field19 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field27 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Left without a report here; Detail_Format assigns one per line or hides it.
    ''' </summary>
    Private CFDetailReport As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
    Private Line2 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
    Private Line3 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
    Private Line5 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
    Private Label30 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Field29 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Left without a report here; POFooter_Format assigns the spec-sheet report or hides it.
    ''' </summary>
    Private srSpec As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
    ''' <summary>
    ''' A page count kept running within the PONumberHeader group, so it gives the page number
    ''' inside the current request and restarts at each new request.
    ''' </summary>
    Private lblPage2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' A page count for the PONumberHeader group without a running mode, which gives the request's
    ''' total pages for the "Page x Of y" footer.
    ''' </summary>
    Private lblPage4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblPage1 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private lblPage3 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing

    ' NOTE: The following procedure is required by the ActiveReports Designer
    ' It can be modified using the ActiveReports Designer. 
    ' Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptQuote))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtComments = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field18 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field19 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field27 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.CFDetailReport = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.Line2 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.Line3 = New GrapeCity.ActiveReports.SectionReportModel.Line()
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
        Me.PONumberFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.POHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtSpecialInstructions = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.CFHeaderReport = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.Field28 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.POFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.Line5 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.Label30 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Field29 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.srSpec = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.lblHeadBlank = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label7 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label22 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label23 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label24 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label27 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        CType(Me.txtComments,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Field17,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Field18,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Field19,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Field27,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.lblPage2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.lblPage4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.lblPage1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.lblPage3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtCompanyName,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtAddress,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Image1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.lblTopLabel,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Label20,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtPOAddress,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Field16,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Field3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Field4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Field5,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Label2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Label8,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Label9,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Label26,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtSpecialInstructions,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Field28,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Label30,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Field29,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.lblHeadBlank,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Label7,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Label22,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Label23,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Label24,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Label27,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Field2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Label1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me,System.ComponentModel.ISupportInitialize).BeginInit
        '
        'Detail
        '
        Me.Detail.CanShrink = true
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtComments, Me.Field17, Me.Field18, Me.Field19, Me.Field27, Me.CFDetailReport, Me.Line2, Me.Line3})
        Me.Detail.Height = 0.9791667!
        Me.Detail.Name = "Detail"
        '
        'txtComments
        '
        Me.txtComments.CanShrink = true
        Me.txtComments.DataField = "LongDescription"
        Me.txtComments.Height = 0.15625!
        Me.txtComments.Left = 0.59375!
        Me.txtComments.Name = "txtComments"
        Me.txtComments.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtComments.Text = Nothing
        Me.txtComments.Top = 0.3125!
        Me.txtComments.Width = 6.78125!
        '
        'Field17
        '
        Me.Field17.DataField = "ShortDescription"
        Me.Field17.Height = 0.15625!
        Me.Field17.Left = 0.59375!
        Me.Field17.Name = "Field17"
        Me.Field17.OutputFormat = resources.GetString("Field17.OutputFormat")
        Me.Field17.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
        Me.Field17.Text = Nothing
        Me.Field17.Top = 0.0625!
        Me.Field17.Width = 3.03125!
        '
        'Field18
        '
        Me.Field18.DataField = "Quantity"
        Me.Field18.Height = 0.15625!
        Me.Field18.Left = 3.65625!
        Me.Field18.Name = "Field18"
        Me.Field18.OutputFormat = resources.GetString("Field18.OutputFormat")
        Me.Field18.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.Field18.Text = Nothing
        Me.Field18.Top = 0.0625!
        Me.Field18.Width = 0.625!
        '
        'Field19
        '
        Me.Field19.DataField = "UnitDescription"
        Me.Field19.Height = 0.15625!
        Me.Field19.Left = 4.3125!
        Me.Field19.Name = "Field19"
        Me.Field19.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.Field19.Text = Nothing
        Me.Field19.Top = 0.0625!
        Me.Field19.Width = 0.71875!
        '
        'Field27
        '
        Me.Field27.DataField = "LineNumber"
        Me.Field27.Height = 0.15625!
        Me.Field27.Left = 0!
        Me.Field27.Name = "Field27"
        Me.Field27.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.Field27.Text = Nothing
        Me.Field27.Top = 0.0625!
        Me.Field27.Width = 0.5625!
        '
        'CFDetailReport
        '
        Me.CFDetailReport.CloseBorder = false
        Me.CFDetailReport.Height = 0.1875!
        Me.CFDetailReport.Left = 0.59375!
        Me.CFDetailReport.Name = "CFDetailReport"
        Me.CFDetailReport.Report = Nothing
        Me.CFDetailReport.Top = 0.46875!
        Me.CFDetailReport.Width = 6.8125!
        '
        'Line2
        '
        Me.Line2.Height = 0!
        Me.Line2.Left = 5.0625!
        Me.Line2.LineWeight = 1!
        Me.Line2.Name = "Line2"
        Me.Line2.Top = 0.28125!
        Me.Line2.Width = 1.03125!
        Me.Line2.X1 = 5.0625!
        Me.Line2.X2 = 6.09375!
        Me.Line2.Y1 = 0.28125!
        Me.Line2.Y2 = 0.28125!
        '
        'Line3
        '
        Me.Line3.Height = 0!
        Me.Line3.Left = 6.15625!
        Me.Line3.LineWeight = 1!
        Me.Line3.Name = "Line3"
        Me.Line3.Top = 0.28125!
        Me.Line3.Width = 1.28125!
        Me.Line3.X1 = 6.15625!
        Me.Line3.X2 = 7.4375!
        Me.Line3.Y1 = 0.28125!
        Me.Line3.Y2 = 0.28125!
        '
        'ReportHeader
        '
        Me.ReportHeader.CanShrink = true
        Me.ReportHeader.Height = 0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Height = 0!
        Me.ReportFooter.KeepTogether = true
        Me.ReportFooter.Name = "ReportFooter"
        '
        'PageHeader
        '
        Me.PageHeader.Height = 0!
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
        Me.PONumberHeader.Height = 1.957639!
        Me.PONumberHeader.Name = "PONumberHeader"
        Me.PONumberHeader.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPageIncludeNoDetail
        '
        'txtCompanyName
        '
        Me.txtCompanyName.DataField = "CompanyName"
        Me.txtCompanyName.Height = 0.1875!
        Me.txtCompanyName.Left = 4.656!
        Me.txtCompanyName.Name = "txtCompanyName"
        Me.txtCompanyName.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtCompanyName.Text = Nothing
        Me.txtCompanyName.Top = 0.34375!
        Me.txtCompanyName.Width = 2.7815!
        '
        'txtAddress
        '
        Me.txtAddress.CanShrink = true
        Me.txtAddress.Height = 0.3125!
        Me.txtAddress.Left = 4.656!
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtAddress.Text = Nothing
        Me.txtAddress.Top = 0.53125!
        Me.txtAddress.Width = 2.7815!
        '
        'Image1
        '
        Me.Image1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(255,Byte),Integer))
        Me.Image1.Height = 1!
        Me.Image1.HyperLink = Nothing
        Me.Image1.ImageData = Nothing
        Me.Image1.Left = 0!
        Me.Image1.LineColor = System.Drawing.Color.Black
        Me.Image1.LineWeight = 1!
        Me.Image1.Name = "Image1"
        Me.Image1.PictureAlignment = GrapeCity.ActiveReports.SectionReportModel.PictureAlignment.TopLeft
        Me.Image1.SizeMode = GrapeCity.ActiveReports.SectionReportModel.SizeModes.Zoom
        Me.Image1.Top = 0!
        Me.Image1.Width = 4!
        '
        'lblTopLabel
        '
        Me.lblTopLabel.Height = 0.3125!
        Me.lblTopLabel.Left = 4.656!
        Me.lblTopLabel.Name = "lblTopLabel"
        Me.lblTopLabel.Style = "background-color: rgb(255,255,255); font-size: 18pt; font-weight: bold; text-ali"& _ 
    "gn: right; ddo-char-set: 1"
        Me.lblTopLabel.Text = "Request for Quote"
        Me.lblTopLabel.Top = 0!
        Me.lblTopLabel.Width = 2.7815!
        '
        'Label20
        '
        Me.Label20.Height = 0.1875!
        Me.Label20.HyperLink = Nothing
        Me.Label20.Left = 4.281!
        Me.Label20.Name = "Label20"
        Me.Label20.Style = "font-size: 8pt; font-weight: bold; ddo-char-set: 1"
        Me.Label20.Text = "From"
        Me.Label20.Top = 0.344!
        Me.Label20.Width = 0.375!
        '
        'Shape1
        '
        Me.Shape1.Height = 0.75!
        Me.Shape1.Left = 4.198!
        Me.Shape1.Name = "Shape1"
        Me.Shape1.RoundingRadius = New GrapeCity.ActiveReports.Controls.CornersRadius(CType(9.999999!,System.Nullable(Of Single)), Nothing, Nothing, Nothing, Nothing)
        Me.Shape1.Top = 1.063!
        Me.Shape1.Width = 3.22875!
        '
        'txtPOAddress
        '
        Me.txtPOAddress.CanShrink = true
        Me.txtPOAddress.Height = 0.5625!
        Me.txtPOAddress.Left = 0.344!
        Me.txtPOAddress.Name = "txtPOAddress"
        Me.txtPOAddress.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtPOAddress.Text = Nothing
        Me.txtPOAddress.Top = 1.251!
        Me.txtPOAddress.Width = 3.3125!
        '
        'Field16
        '
        Me.Field16.CanShrink = true
        Me.Field16.DataField = "vCompanyName"
        Me.Field16.Height = 0.1875!
        Me.Field16.Left = 0.344!
        Me.Field16.Name = "Field16"
        Me.Field16.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.Field16.Text = Nothing
        Me.Field16.Top = 1.063!
        Me.Field16.Width = 3.3125!
        '
        'Field3
        '
        Me.Field3.DataField = "QuoteNumber"
        Me.Field3.Height = 0.1875!
        Me.Field3.Left = 5.25!
        Me.Field3.Name = "Field3"
        Me.Field3.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.Field3.Text = Nothing
        Me.Field3.Top = 1.147!
        Me.Field3.Width = 2.125!
        '
        'Field4
        '
        Me.Field4.DataField = "DueDate"
        Me.Field4.Height = 0.1875!
        Me.Field4.Left = 5.25!
        Me.Field4.Name = "Field4"
        Me.Field4.OutputFormat = resources.GetString("Field4.OutputFormat")
        Me.Field4.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.Field4.Text = Nothing
        Me.Field4.Top = 1.334!
        Me.Field4.Width = 2.125!
        '
        'Field5
        '
        Me.Field5.DataField = "QuoteDate"
        Me.Field5.Height = 0.1875!
        Me.Field5.Left = 5.25!
        Me.Field5.Name = "Field5"
        Me.Field5.OutputFormat = resources.GetString("Field5.OutputFormat")
        Me.Field5.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.Field5.Text = Nothing
        Me.Field5.Top = 1.522!
        Me.Field5.Width = 2.125!
        '
        'Label2
        '
        Me.Label2.Height = 0.1875!
        Me.Label2.HyperLink = Nothing
        Me.Label2.Left = 4.281001!
        Me.Label2.Name = "Label2"
        Me.Label2.Style = "font-size: 8pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.Label2.Text = "Request Number"
        Me.Label2.Top = 1.147!
        Me.Label2.Width = 0.96875!
        '
        'Label8
        '
        Me.Label8.Height = 0.1875!
        Me.Label8.HyperLink = Nothing
        Me.Label8.Left = 4.281001!
        Me.Label8.Name = "Label8"
        Me.Label8.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.Label8.Text = "Due Date"
        Me.Label8.Top = 1.334!
        Me.Label8.Width = 0.96875!
        '
        'Label9
        '
        Me.Label9.Height = 0.1875!
        Me.Label9.HyperLink = Nothing
        Me.Label9.Left = 4.281001!
        Me.Label9.Name = "Label9"
        Me.Label9.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.Label9.Text = "Quote Date"
        Me.Label9.Top = 1.522!
        Me.Label9.Width = 0.96875!
        '
        'Label26
        '
        Me.Label26.Height = 0.1875!
        Me.Label26.HyperLink = Nothing
        Me.Label26.Left = 0.032!
        Me.Label26.Name = "Label26"
        Me.Label26.Style = "font-size: 8pt; font-weight: bold; ddo-char-set: 1"
        Me.Label26.Text = "To:"
        Me.Label26.Top = 1.063!
        Me.Label26.Width = 0.3125!
        '
        'PONumberFooter
        '
        Me.PONumberFooter.Height = 0!
        Me.PONumberFooter.Name = "PONumberFooter"
        Me.PONumberFooter.PrintAtBottom = true
        '
        'POHeader
        '
        Me.POHeader.CanShrink = true
        Me.POHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtSpecialInstructions, Me.CFHeaderReport, Me.Field28})
        Me.POHeader.DataField = "QuoteReplyKey"
        Me.POHeader.KeepTogether = true
        Me.POHeader.Name = "POHeader"
        '
        'txtSpecialInstructions
        '
        Me.txtSpecialInstructions.CanShrink = true
        Me.txtSpecialInstructions.DataField = "Description"
        Me.txtSpecialInstructions.Height = 0.0625!
        Me.txtSpecialInstructions.Left = 0.0625!
        Me.txtSpecialInstructions.Name = "txtSpecialInstructions"
        Me.txtSpecialInstructions.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtSpecialInstructions.Text = Nothing
        Me.txtSpecialInstructions.Top = 0!
        Me.txtSpecialInstructions.Width = 7.40625!
        '
        'CFHeaderReport
        '
        Me.CFHeaderReport.CloseBorder = false
        Me.CFHeaderReport.Height = 0.0625!
        Me.CFHeaderReport.Left = 0.0625!
        Me.CFHeaderReport.Name = "CFHeaderReport"
        Me.CFHeaderReport.Report = Nothing
        Me.CFHeaderReport.Top = 0.09375!
        Me.CFHeaderReport.Width = 7.0625!
        '
        'Field28
        '
        Me.Field28.CanShrink = true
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
        Me.POFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Line5, Me.Label30, Me.Field29, Me.srSpec})
        Me.POFooter.Height = 0.7381945!
        Me.POFooter.Name = "POFooter"
        '
        'Line5
        '
        Me.Line5.Height = 0!
        Me.Line5.Left = 5.5!
        Me.Line5.LineWeight = 1!
        Me.Line5.Name = "Line5"
        Me.Line5.Top = 0.34375!
        Me.Line5.Width = 1.9375!
        Me.Line5.X1 = 5.5!
        Me.Line5.X2 = 7.4375!
        Me.Line5.Y1 = 0.34375!
        Me.Line5.Y2 = 0.34375!
        '
        'Label30
        '
        Me.Label30.Height = 0.1875!
        Me.Label30.HyperLink = Nothing
        Me.Label30.Left = 4.40625!
        Me.Label30.Name = "Label30"
        Me.Label30.Style = "font-size: 8pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.Label30.Text = "Total :"
        Me.Label30.Top = 0.15625!
        Me.Label30.Width = 1.03125!
        '
        'Field29
        '
        Me.Field29.CanShrink = true
        Me.Field29.DataField = "FooterText"
        Me.Field29.Height = 0.0625!
        Me.Field29.Left = 0.03125!
        Me.Field29.Name = "Field29"
        Me.Field29.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.Field29.Text = Nothing
        Me.Field29.Top = 0.40625!
        Me.Field29.Width = 7.40625!
        '
        'srSpec
        '
        Me.srSpec.CloseBorder = false
        Me.srSpec.Height = 0.08333334!
        Me.srSpec.Left = 0!
        Me.srSpec.Name = "srSpec"
        Me.srSpec.Report = Nothing
        Me.srSpec.Top = 0.5895833!
        Me.srSpec.Width = 7.427083!
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblHeadBlank, Me.Label7, Me.Label22, Me.Label23, Me.Label24, Me.Label27, Me.Field2, Me.Label1})
        Me.GroupHeader1.DataField = "QuoteReplyKey"
        Me.GroupHeader1.Height = 0.43725!
        Me.GroupHeader1.Name = "GroupHeader1"
        Me.GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
        '
        'lblHeadBlank
        '
        Me.lblHeadBlank.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblHeadBlank.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblHeadBlank.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblHeadBlank.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblHeadBlank.Height = 0.15625!
        Me.lblHeadBlank.HyperLink = Nothing
        Me.lblHeadBlank.Left = 0.594!
        Me.lblHeadBlank.Name = "lblHeadBlank"
        Me.lblHeadBlank.Style = "background-color: White; color: Black; font-size: 8pt; text-align: center; ddo-ch"& _ 
    "ar-set: 1"
        Me.lblHeadBlank.Text = " Description"
        Me.lblHeadBlank.Top = 0.281!
        Me.lblHeadBlank.Width = 3.09375!
        '
        'Label7
        '
        Me.Label7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label7.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label7.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label7.Height = 0.15625!
        Me.Label7.HyperLink = Nothing
        Me.Label7.Left = 6.12525!
        Me.Label7.Name = "Label7"
        Me.Label7.Style = "background-color: White; color: Black; font-size: 8pt; text-align: center; ddo-ch"& _ 
    "ar-set: 1"
        Me.Label7.Text = " Amount"
        Me.Label7.Top = 0.281!
        Me.Label7.Width = 1.34375!
        '
        'Label22
        '
        Me.Label22.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label22.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label22.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label22.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label22.Height = 0.15625!
        Me.Label22.HyperLink = Nothing
        Me.Label22.Left = 3.6565!
        Me.Label22.Name = "Label22"
        Me.Label22.Style = "background-color: White; color: Black; font-size: 8pt; text-align: center; ddo-ch"& _ 
    "ar-set: 1"
        Me.Label22.Text = "Quantity"
        Me.Label22.Top = 0.281!
        Me.Label22.Width = 0.65625!
        '
        'Label23
        '
        Me.Label23.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label23.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label23.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label23.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label23.Height = 0.15625!
        Me.Label23.HyperLink = Nothing
        Me.Label23.Left = 4.31275!
        Me.Label23.Name = "Label23"
        Me.Label23.Style = "background-color: White; color: Black; font-size: 8pt; text-align: center; ddo-ch"& _ 
    "ar-set: 1"
        Me.Label23.Text = Nothing
        Me.Label23.Top = 0.281!
        Me.Label23.Width = 0.75!
        '
        'Label24
        '
        Me.Label24.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label24.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label24.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label24.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label24.Height = 0.15625!
        Me.Label24.HyperLink = Nothing
        Me.Label24.Left = 5.06275!
        Me.Label24.Name = "Label24"
        Me.Label24.Style = "background-color: White; color: Black; font-size: 8pt; text-align: center; ddo-ch"& _ 
    "ar-set: 1"
        Me.Label24.Text = "Unit Cost"
        Me.Label24.Top = 0.281!
        Me.Label24.Width = 1.0625!
        '
        'Label27
        '
        Me.Label27.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label27.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label27.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label27.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label27.Height = 0.15625!
        Me.Label27.HyperLink = Nothing
        Me.Label27.Left = 0.0002500415!
        Me.Label27.Name = "Label27"
        Me.Label27.Style = "background-color: White; color: Black; font-size: 8pt; text-align: center; ddo-ch"& _ 
    "ar-set: 1"
        Me.Label27.Text = "Line"
        Me.Label27.Top = 0.281!
        Me.Label27.Width = 0.625!
        '
        'Field2
        '
        Me.Field2.DataField = "ProjectNameNumber"
        Me.Field2.Height = 0.1875!
        Me.Field2.Left = 0.562!
        Me.Field2.Name = "Field2"
        Me.Field2.Style = "font-size: 9pt; ddo-char-set: 1"
        Me.Field2.Text = Nothing
        Me.Field2.Top = 0!
        Me.Field2.Width = 6.781!
        '
        'Label1
        '
        Me.Label1.DataField = ""
        Me.Label1.Height = 0.188!
        Me.Label1.HyperLink = Nothing
        Me.Label1.Left = 0.0002500415!
        Me.Label1.Name = "Label1"
        Me.Label1.Style = "font-size: 9pt; font-weight: bold; ddo-char-set: 1"
        Me.Label1.Text = "Project:"
        Me.Label1.Top = 0!
        Me.Label1.Width = 0.625!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Height = 0!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'rptQuote
        '
        Me.MasterReport = false
        OleDBDataSource1.ConnectionString = ""
        OleDBDataSource1.SQL = ""
        Me.DataSource = OleDBDataSource1
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.PaperHeight = 11!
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
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fo"& _ 
                    "nt-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight:"& _ 
                    " bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Hea"& _ 
                    "ding2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fo"& _ 
                    "nt-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtComments,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Field17,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Field18,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Field19,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Field27,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.lblPage2,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.lblPage4,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.lblPage1,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.lblPage3,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtCompanyName,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtAddress,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Image1,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.lblTopLabel,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Label20,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtPOAddress,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Field16,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Field3,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Field4,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Field5,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Label2,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Label8,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Label9,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Label26,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtSpecialInstructions,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Field28,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Label30,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Field29,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.lblHeadBlank,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Label7,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Label22,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Label23,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Label24,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Label27,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Field2,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Label1,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me,System.ComponentModel.ISupportInitialize).EndInit

End Sub

#End Region

    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        ' A new subreport instance is made for each line and bound to that line's own field data.
        Dim rptCF As New rptDetailCF
        ' Stays unset when the line has no custom-field key.
        Dim dvs As DataView

        '''' to print custom field information in Detail Section Of Quote
        If m.OverrideNull(Fields("DetailCustomFieldKey").Value, CLng(0)) > 0 Then
            ' The key is passed on unchanged, so GetCF returns the field data for this line's own
            ' field set.
            dvs = GetCF(Fields("DetailCustomFieldKey").Value)
            rptCF.DataSource = dvs
            CFDetailReport.Report = rptCF
            CFDetailReport.Visible = True
        Else
            ' Hidden rather than cleared, so Detail.CanShrink can close up the space it takes.
            CFDetailReport.Visible = False
        End If

    End Sub
    ''' <summary>
    ''' Runs once per request and again on each repeated page. It snapshots the row and builds the
    ''' From block (the buyer's address with phone and fax) and the To block from the v-prefixed
    ''' vendor fields.
    ''' </summary>
    Private Sub PONumberHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles PONumberHeader.Format
        ' A header repeated during footer layout must not resave the row or rebuild the addresses.
        If mbFooterInProcess Then Exit Sub
        ' The empty Catch swallows any failure, so the address boxes keep whatever text they
        ' already held.
        Try
            ' This snapshot is the only source of QuoteKey for POFooter_Format.
            moPrevFields.SaveRow(Fields)
            txtAddress.Text = formatAddress(Fields("Address1").Value, Fields("Address2").Value, Fields("Address3").Value, _
                Fields("City").Value, Fields("State").Value, Fields("PostalCode").Value, "")
            ' Phone and fax go on after the street address so they print at the end of the buyer's
            ' block.
            txtAddress.Text = FormatPhoneFax(txtAddress.Text, m.OverrideNull(Fields("CPhone").Value), m.OverrideNull(Fields("CFax").Value))

            ' The To block uses the vendor's address fields; the vendor's name prints separately
            ' in Field16.
            txtPOAddress.Text = formatAddress(Fields("vAddress1").Value, Fields("vAddress2").Value, Fields("vAddress3").Value, _
            Fields("vCity").Value, Fields("vState").Value, Fields("vPostalCode").Value, "")
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' GroupHeader1 repeats on each page, so the preference is looked up again for every page of a
    ''' request.
    ''' </summary>
    Private Sub GroupHeader1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader1.Format
        ' A new Functions instance is made on each format call.
        Dim moFunctions As New GALTEVIO.Framework.Functions()
        Dim rfqPrint As Boolean
        ' A blank or missing preference counts as False, which hides the project line.
        rfqPrint = m.OverrideBlank(moFunctions.GetPreference(mlCompanyKey, "RFQShowProjectNumber"), False, "")

        If rfqPrint = False Then
            Label1.Visible = False
            Field2.Visible = False
        Else
            ' Text shorter than 4 characters, e.g. "P1", is treated as no project, so neither the
            ' label nor the value shows.
            If Len(Field2.Text) < 4 Then
                'the reason for this is so no value is posted to the user.
                'The Field shrink property will cause this Label to print
                'although, we don't want to see it in the view of the user.
                Label1.Visible = False
                ' Both controls are hidden together, so a label never prints without its value.
                Field2.Visible = False
            Else
                Label1.Visible = True
                Field2.Visible = True
                ' Key 37330 matches the S_37330 entry in the constructor's localization table,
                ' with "Project:" as the fallback.
                Label1.Text = localize("|37330|Project:|")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Appends each non-empty number on its own line. For example, phone "555-0100" and empty fax
    ''' add only a "Ph: 555-0100" line. Neither argument may be Nothing, since .Length is read
    ''' directly.
    ''' </summary>
    Private Function FormatPhoneFax(ByVal addrBlock As String, ByVal phone As String, ByVal fax As String) As String
        If phone.Length > 0 Then
            addrBlock &= vbCrLf & "Ph: " & phone
        End If
        ' The fax line goes after the phone line; when the phone is empty, the fax follows the
        ' address directly.
        If fax.Length > 0 Then
            addrBlock &= vbCrLf & "Fax: " & fax
        End If
        Return addrBlock
    End Function

    ''' <summary>
    ''' Runs once for each QuoteReplyKey group. It attaches the request-level custom fields below
    ''' the special instructions.
    ''' </summary>
    Private Sub POHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles POHeader.Format
        ' A new subreport instance is made for each request, so one request's data never ends up
        ' in another's header.
        Dim oCFReport As New rptDetailCF
        Dim DvCF As DataView

        ' Same rule as for line items: a null or non-positive key hides the header custom fields.
        If m.OverrideNull(Fields("CustomFieldKey").Value, CLng(0)) > 0 Then
            ' Same lookup as Detail_Format, but keyed by the request's CustomFieldKey rather than
            ' the line's DetailCustomFieldKey.
            DvCF = GetCF(Fields("CustomFieldKey").Value)
            oCFReport.DataSource = DvCF
            CFHeaderReport.Report = oCFReport
            CFHeaderReport.Visible = True
        Else
            CFHeaderReport.Visible = False
        End If
     End Sub
    ''' <summary>
    ''' Returns the custom-field values for one field set. PrintMode is always 1 here, for both the
    ''' request header and the line items.
    ''' </summary>
    Private Function GetCF(ByVal lCustomFieldKey As Long) As DataView
        ' Each call builds its own DAL and adds exactly these two parameters before running the
        ' stored procedure.
        Dim moDAL As New GALTEVIO.Framework.DAL
        moDAL.AddParameter("@ObjectFieldSetKey", lCustomFieldKey, 0, 0)
        moDAL.AddParameter("@PrintMode", 1L, 0, 0)
        Return moDAL.ExecuteDataView("spCF_GetFieldData")
    End Function

    ''' <summary>
    ''' Runs once before any section formats.
    ''' </summary>
    Private Sub rptQuote_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
        ' Must exist before the first header formats, since PONumberHeader_Format saves into it.
        moPrevFields = New GALTEVIO.Reports.Framework.PrevReportFields

    End Sub

    ''' <summary>
    ''' Runs once per request after its last line. It links that request's spec sheets under the
    ''' footer text.
    ''' </summary>
    Private Sub POFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles POFooter.Format
        ' A new spec-sheet report is created on every call, so each request gets its own instance.
        Dim oSpecSheetRptStd As New rptSpecSheetSub
        Dim DvCF As DataView
        Dim moDAL As New GALTEVIO.Framework.DAL

        ' Raised before the spec sheets are fetched and added, so any header repeat triggered on
        ' the pages they fill leaves moPrevFields untouched.
        mbFooterInProcess = True
        Try
            moDAL.RemoveParameters(False)
            ' QuoteKey comes from the row saved by the header, not from Fields, so the spec sheets
            ' belong to the request whose footer this is. A missing key becomes 0.
            moDAL.AddParameter("@EntityKey", m.OverrideNull(moPrevFields.Item("QuoteKey"), 0L), 0, 0)
            ' The entity code is passed as a literal, together with the quote key above.
            moDAL.AddParameter("@Entity", "Est", 0, 0)
            DvCF = moDAL.ExecuteDataView("spRptSpecSheetLinkList")
            ' When the request has no linked sheets, the subreport is hidden, so nothing is
            ' printed under the total.
            If moDAL.Populated Then
                ' The previous request's subreport is detached before the new one is configured.
                srSpec.Report = Nothing
                oSpecSheetRptStd.DataSource = DvCF
                ' Both layout options are copied onto the new subreport before it is attached, so
                ' it uses this report's settings.
                oSpecSheetRptStd.specPageBreak = Me.specPageBreak
                oSpecSheetRptStd.printFormat = Me.printFormat
                srSpec.Report = oSpecSheetRptStd
                srSpec.Visible = True
            Else
                srSpec.Visible = False
            End If
        Catch ex As Exception
            ' Any failure in the lookup or setup hides the spec sheets. The flag set above stays
            ' raised until PONumberFooter prints.
            srSpec.Visible = False
        End Try
    End Sub

    ''' <summary>
    ''' PONumberFooter prints at the bottom of the last page of a request, after POFooter and any
    ''' spec-sheet pages.
    ''' </summary>
    Private Sub PONumberFooter_AfterPrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles PONumberFooter.AfterPrint
        ' Cleared only here, once the whole request group has printed, so the next request's
        ' header can save its row again.
        mbFooterInProcess = False
    End Sub
End Class
End Namespace
