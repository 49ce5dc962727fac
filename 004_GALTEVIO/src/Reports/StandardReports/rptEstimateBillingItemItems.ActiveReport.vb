' Prints a sub-report of estimate billing items, grouped by Entity and then by work type, with a
' subtotal line under each work type. It has two column layouts: plain hours, rate and total, or
' original and revised hours and totals side by side. The constructor builds the controls and
' loads translated captions. ReportStart then copies fonts from the parent report, sets the header
' borders, and chooses the visible columns from the public flags, and the data boxes copy the
' header labels' choices. For each Entity group, GroupHeader1_Format hides the hours and rate
' boxes of one entity, and for each row Detail_Format toggles the taxable marker.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section

Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
''' <summary>
''' A sub-report listing estimate billing items by work type, with a subtotal footer per work type.
''' It can show current figures or original and revised figures side by side.
''' </summary>
Public Class rptEstimateBillingItemItems
    Inherits ActiveReportBase

    ''' <summary>
    ''' These public flags are read once in ReportStart, so they must be set before the report runs.
    ''' The default of 3 draws a full box around each header label.
    ''' </summary>
    Public miHeaderBorderStyle As Int16 = 3
    ''' <summary>
    ''' Hours columns follow this flag in both layouts. In compare mode it also decides whether the
    ''' Original and Revision spanning headers print, or whether the total labels carry the full
    ''' captions instead.
    ''' </summary>
    Public mbShowQuantity As Boolean = False
    ''' <summary>
    ''' ReportStart sets this to False whenever mbCompareToOriginal is True, so after a compare run
    ''' it no longer holds the caller's value.
    ''' </summary>
    Public mbShowRate As Boolean = False
    ''' <summary>
    ''' Chooses the layout: False gives the plain hours, rate and total columns, and True gives the
    ''' paired original and revision columns with the rate dropped.
    ''' </summary>
    Public mbCompareToOriginal As Boolean = False

    ''' <summary>
    ''' lblRate's border is the template for every header label in ReportStart, and lblRate's Left
    ''' (5.536) is where hours moves when rate is hidden.
    ''' </summary>
    Private WithEvents lblHours As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblRate As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblTotal As GrapeCity.ActiveReports.SectionReportModel.Label
    ''' <summary>
    ''' GroupHeader2 breaks on WorkTypeName, and TextBox3 prints that name across the full print
    ''' width above the rows of each work type.
    ''' </summary>
    Private WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Every footer sum names GroupHeader2 as its SummaryGroup, so the subtotals reset for each
    ''' work type rather than for each Entity.
    ''' </summary>
    Private WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    ''' <summary>
    ''' Plain-layout subtotals of Quantity and Gross; they sit under txtHours and txtTotal, and
    ''' txtFooterHours moves with txtHours.
    ''' </summary>
    Private WithEvents txtFooterHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtFooterTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' TextBox1 repeats WorkTypeName right-aligned and ends at 3.666, where TextBox4 starts. This
    ''' makes the footer read as the work type name followed by " Subtotal".
    ''' </summary>
    Private WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Each spanning header is 1.5 wide, exactly two 0.75 columns, which is why the hours and total
    ''' labels fit side by side beneath it.
    ''' </summary>
    Private WithEvents lblOriginal As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblRevision As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblOrigTotal As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblOrigHours As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblRevHours As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents lblRevTotal As GrapeCity.ActiveReports.SectionReportModel.Label
    ''' <summary>
    ''' The original detail columns read OrigQuantity and OrigGross and start at Left 0 and 0.75 in
    ''' the designer; ReportStart moves them under lblOriginal.
    ''' </summary>
    Private WithEvents txtOrigHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtOrigTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' The revised columns bind to the same fields as the plain hours and total columns (Quantity,
    ''' Gross). Only the original columns read OrigQuantity and OrigGross.
    ''' </summary>
    Private WithEvents txtRevHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Revised total, bound to Gross like txtTotal; its left edge is reset from lblRevTotal in
    ''' ReportStart.
    ''' </summary>
    Private WithEvents txtRevTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Original and revised subtotals, reset per work type like the other footer sums; ReportStart
    ''' gives them the same Left and visibility as their header labels.
    ''' </summary>
    Private WithEvents txtFooterOrigHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtFooterOrigTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtFooterRevHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtFooterRevTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' A "*" just right of the total column (Left 7.349); Detail_Format sets its visibility row by
    ''' row.
    ''' </summary>
    Private WithEvents lblTaxable As GrapeCity.ActiveReports.SectionReportModel.Label

    ''' <summary>
    ''' When True, ReportStart passes the whole report to removeCurrencyFormats after the layout is
    ''' set.
    ''' </summary>
    Public mbRemoveCurrencyFormats As Boolean


    ''' <summary>
    ''' Holds every column header label, so the headers print once at the top of the sub-report, not
    ''' once per group.
    ''' </summary>
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    ''' <summary>
    ''' GroupHeader1 is the outer group on Entity, and GroupHeader2 is the inner group on
    ''' WorkTypeName. Rows must arrive ordered by Entity and then WorkTypeName, or a group breaks
    ''' and repeats each time the value changes.
    ''' </summary>
    Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    ''' <summary>
    ''' CanShrink lets the row shrink when hidden boxes leave it empty.
    ''' </summary>
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    ''' <summary>
    ''' Zero height, so the Entity group adds no visible footer.
    ''' </summary>
    Public WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    ''' <summary>
    ''' Zero height with PrintAtBottom, so it prints nothing.
    ''' </summary>
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing

    ''' <summary>
    ''' Item name, indented 0.271 so it sits inside the work type heading printed by TextBox3 at
    ''' Left 0.
    ''' </summary>
    Private txtTaskTitle As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' These plain-layout data boxes are not declared WithEvents; ReportStart and
    ''' GroupHeader1_Format still change their Visible and Left.
    ''' </summary>
    Private txtTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtRate As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtHours As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

    ''' <summary>
    ''' InitializeComponent runs first, so every control named as a key in the language data already
    ''' exists when loadLanguage runs.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Each key maps a control name to its translated text. S_35877 and S_35878 supply the
        ' strings requested through localize in ReportStart.
        loadLanguage("{'txtOrigHours':{},'txtHours':{},'txtRevTotal':{},'txtTotal':{},'txtOrigTotal':{},'TextBox4':{'FR':' Sous-total','stringKey':34096,'text':' Subtotal','ES':' Subtotal','DE':' Teilsumme'},'TextBox3':{},'txtFooterTotal':{},'txtFooterRevHours':{},'S_35877':{'text':'Original Total','DE':'Original Total','stringKey':35877,'ES':'Original Total','FR':'Original Total'},'S_35878':{'text':'Revision Total','DE':'Revision insgesamt','stringKey':35878,'ES':'Revisión Total','FR':'Total de révision'},'TextBox1':{},'txtTaskTitle':{},'txtFooterHours':{},'txtFooterOrigTotal':{},'txtFooterOrigHours':{},'txtFooterRevTotal':{},'txtRate':{},'txtRevHours':{}}")

    End Sub

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptEstimateBillingItemItems))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtTaskTitle = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtRate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtOrigHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtOrigTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtRevHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtRevTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblTaxable = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.lblHours = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblRate = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblTotal = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblOriginal = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblRevision = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblOrigTotal = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblOrigHours = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblRevHours = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblRevTotal = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtFooterHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtFooterTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtFooterOrigHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtFooterOrigTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtFooterRevHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtFooterRevTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtTaskTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOrigHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOrigTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRevHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRevTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTaxable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblOriginal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblRevision, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblOrigTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblOrigHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblRevHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblRevTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFooterHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFooterTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFooterOrigHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFooterOrigTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFooterRevHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFooterRevTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtTaskTitle, Me.txtTotal, Me.txtRate, Me.txtHours, Me.txtOrigHours, Me.txtOrigTotal, Me.txtRevHours, Me.txtRevTotal, Me.lblTaxable})
        Me.Detail.Height = 0.1875!
        Me.Detail.Name = "Detail"
        '
        'txtTaskTitle
        '
        Me.txtTaskTitle.ClassName = "DetailBody"
        Me.txtTaskTitle.DataField = "ItemName"
        Me.txtTaskTitle.Height = 0.1875!
        Me.txtTaskTitle.Left = 0.271!
        Me.txtTaskTitle.Name = "txtTaskTitle"
        Me.txtTaskTitle.Text = Nothing
        Me.txtTaskTitle.Top = 0!
        Me.txtTaskTitle.Width = 4.098001!
        '
        'txtTotal
        '
        Me.txtTotal.ClassName = "DetailBody"
        Me.txtTotal.DataField = "Gross"
        Me.txtTotal.Height = 0.1875!
        Me.txtTotal.Left = 6.38!
        Me.txtTotal.Name = "txtTotal"
        Me.txtTotal.OutputFormat = resources.GetString("txtTotal.OutputFormat")
        Me.txtTotal.Style = "text-align: right"
        Me.txtTotal.Text = Nothing
        Me.txtTotal.Top = 0!
        Me.txtTotal.Width = 0.984375!
        '
        'txtRate
        '
        Me.txtRate.ClassName = "DetailBody"
        Me.txtRate.DataField = "Rate"
        Me.txtRate.Height = 0.1875!
        Me.txtRate.Left = 5.515625!
        Me.txtRate.Name = "txtRate"
        Me.txtRate.OutputFormat = resources.GetString("txtRate.OutputFormat")
        Me.txtRate.Style = "text-align: right"
        Me.txtRate.Text = Nothing
        Me.txtRate.Top = 0!
        Me.txtRate.Width = 0.8489583!
        '
        'txtHours
        '
        Me.txtHours.ClassName = "DetailBody"
        Me.txtHours.DataField = "Quantity"
        Me.txtHours.Height = 0.1875!
        Me.txtHours.Left = 4.667!
        Me.txtHours.Name = "txtHours"
        Me.txtHours.OutputFormat = resources.GetString("txtHours.OutputFormat")
        Me.txtHours.Style = "text-align: right"
        Me.txtHours.Text = Nothing
        Me.txtHours.Top = 0!
        Me.txtHours.Width = 0.8489583!
        '
        'txtOrigHours
        '
        Me.txtOrigHours.ClassName = "DetailBody"
        Me.txtOrigHours.DataField = "OrigQuantity"
        Me.txtOrigHours.Height = 0.1875!
        Me.txtOrigHours.Left = 0!
        Me.txtOrigHours.Name = "txtOrigHours"
        Me.txtOrigHours.OutputFormat = resources.GetString("txtOrigHours.OutputFormat")
        Me.txtOrigHours.Style = "text-align: right"
        Me.txtOrigHours.Text = Nothing
        Me.txtOrigHours.Top = 0!
        Me.txtOrigHours.Width = 0.75!
        '
        'txtOrigTotal
        '
        Me.txtOrigTotal.ClassName = "DetailBody"
        Me.txtOrigTotal.DataField = "OrigGross"
        Me.txtOrigTotal.Height = 0.1875!
        Me.txtOrigTotal.Left = 0.7500001!
        Me.txtOrigTotal.Name = "txtOrigTotal"
        Me.txtOrigTotal.OutputFormat = resources.GetString("txtOrigTotal.OutputFormat")
        Me.txtOrigTotal.Style = "text-align: right"
        Me.txtOrigTotal.Text = Nothing
        Me.txtOrigTotal.Top = 0!
        Me.txtOrigTotal.Width = 0.75!
        '
        'txtRevHours
        '
        Me.txtRevHours.ClassName = "DetailBody"
        Me.txtRevHours.DataField = "Quantity"
        Me.txtRevHours.Height = 0.1875!
        Me.txtRevHours.Left = 1.5!
        Me.txtRevHours.Name = "txtRevHours"
        Me.txtRevHours.OutputFormat = resources.GetString("txtRevHours.OutputFormat")
        Me.txtRevHours.Style = "text-align: right"
        Me.txtRevHours.Text = Nothing
        Me.txtRevHours.Top = 0!
        Me.txtRevHours.Width = 0.75!
        '
        'txtRevTotal
        '
        Me.txtRevTotal.ClassName = "DetailBody"
        Me.txtRevTotal.DataField = "Gross"
        Me.txtRevTotal.Height = 0.1875!
        Me.txtRevTotal.Left = 2.25!
        Me.txtRevTotal.Name = "txtRevTotal"
        Me.txtRevTotal.OutputFormat = resources.GetString("txtRevTotal.OutputFormat")
        Me.txtRevTotal.Style = "text-align: right"
        Me.txtRevTotal.Text = Nothing
        Me.txtRevTotal.Top = 0!
        Me.txtRevTotal.Width = 0.75!
        '
        'lblTaxable
        '
        Me.lblTaxable.Height = 0.1875!
        Me.lblTaxable.HyperLink = Nothing
        Me.lblTaxable.Left = 7.349!
        Me.lblTaxable.Name = "lblTaxable"
        Me.lblTaxable.Style = "font-size: 10pt; text-align: center; ddo-char-set: 1"
        Me.lblTaxable.Text = "*"
        Me.lblTaxable.Top = 0!
        Me.lblTaxable.Width = 0.09375!
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblHours, Me.lblRate, Me.lblTotal, Me.lblOriginal, Me.lblRevision, Me.lblOrigTotal, Me.lblOrigHours, Me.lblRevHours, Me.lblRevTotal})
        Me.ReportHeader.Height = 0.3869167!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'lblHours
        '
        Me.lblHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblHours.ClassName = "DetailHeader"
        Me.lblHours.Height = 0.1875!
        Me.lblHours.HyperLink = Nothing
        Me.lblHours.Left = 4.687!
        Me.lblHours.Name = "lblHours"
        Me.lblHours.Style = "text-align: center"
        Me.lblHours.Text = "Hours"
        Me.lblHours.Top = 0.189!
        Me.lblHours.Width = 0.84375!
        '
        'lblRate
        '
        Me.lblRate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblRate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblRate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblRate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblRate.ClassName = "DetailHeader"
        Me.lblRate.Height = 0.1875!
        Me.lblRate.HyperLink = Nothing
        Me.lblRate.Left = 5.536!
        Me.lblRate.Name = "lblRate"
        Me.lblRate.Style = "text-align: center"
        Me.lblRate.Text = "Rate"
        Me.lblRate.Top = 0.187!
        Me.lblRate.Width = 0.84375!
        '
        'lblTotal
        '
        Me.lblTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTotal.ClassName = "DetailHeader"
        Me.lblTotal.Height = 0.1875!
        Me.lblTotal.HyperLink = Nothing
        Me.lblTotal.Left = 6.38!
        Me.lblTotal.Name = "lblTotal"
        Me.lblTotal.Style = "text-align: center"
        Me.lblTotal.Text = "Total"
        Me.lblTotal.Top = 0.189!
        Me.lblTotal.Width = 0.984375!
        '
        'lblOriginal
        '
        Me.lblOriginal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblOriginal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblOriginal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblOriginal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblOriginal.ClassName = "DetailHeader"
        Me.lblOriginal.Height = 0.1875!
        Me.lblOriginal.HyperLink = Nothing
        Me.lblOriginal.Left = 4.369!
        Me.lblOriginal.Name = "lblOriginal"
        Me.lblOriginal.Style = "text-align: center"
        Me.lblOriginal.Text = "Original"
        Me.lblOriginal.Top = 0!
        Me.lblOriginal.Width = 1.5!
        '
        'lblRevision
        '
        Me.lblRevision.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblRevision.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblRevision.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblRevision.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblRevision.ClassName = "DetailHeader"
        Me.lblRevision.Height = 0.1875!
        Me.lblRevision.HyperLink = Nothing
        Me.lblRevision.Left = 5.864!
        Me.lblRevision.Name = "lblRevision"
        Me.lblRevision.Style = "text-align: center"
        Me.lblRevision.Text = "Revision"
        Me.lblRevision.Top = 0.002!
        Me.lblRevision.Width = 1.5!
        '
        'lblOrigTotal
        '
        Me.lblOrigTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblOrigTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblOrigTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblOrigTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblOrigTotal.ClassName = "DetailHeader"
        Me.lblOrigTotal.Height = 0.1885!
        Me.lblOrigTotal.HyperLink = Nothing
        Me.lblOrigTotal.Left = 0.7500001!
        Me.lblOrigTotal.Name = "lblOrigTotal"
        Me.lblOrigTotal.Style = "text-align: center"
        Me.lblOrigTotal.Text = "Total"
        Me.lblOrigTotal.Top = 0.189!
        Me.lblOrigTotal.Width = 0.7499999!
        '
        'lblOrigHours
        '
        Me.lblOrigHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblOrigHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblOrigHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblOrigHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblOrigHours.ClassName = "DetailHeader"
        Me.lblOrigHours.Height = 0.1875!
        Me.lblOrigHours.HyperLink = Nothing
        Me.lblOrigHours.Left = 0!
        Me.lblOrigHours.Name = "lblOrigHours"
        Me.lblOrigHours.Style = "text-align: center"
        Me.lblOrigHours.Text = "Hours"
        Me.lblOrigHours.Top = 0.187!
        Me.lblOrigHours.Width = 0.75!
        '
        'lblRevHours
        '
        Me.lblRevHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblRevHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblRevHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblRevHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblRevHours.ClassName = "DetailHeader"
        Me.lblRevHours.Height = 0.1875!
        Me.lblRevHours.HyperLink = Nothing
        Me.lblRevHours.Left = 1.5!
        Me.lblRevHours.Name = "lblRevHours"
        Me.lblRevHours.Style = "text-align: center"
        Me.lblRevHours.Text = "Hours"
        Me.lblRevHours.Top = 0.189!
        Me.lblRevHours.Width = 0.75!
        '
        'lblRevTotal
        '
        Me.lblRevTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblRevTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblRevTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblRevTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblRevTotal.ClassName = "DetailHeader"
        Me.lblRevTotal.Height = 0.19!
        Me.lblRevTotal.HyperLink = Nothing
        Me.lblRevTotal.Left = 2.25!
        Me.lblRevTotal.Name = "lblRevTotal"
        Me.lblRevTotal.Style = "text-align: center"
        Me.lblRevTotal.Text = "Total"
        Me.lblRevTotal.Top = 0.189!
        Me.lblRevTotal.Width = 0.75!
        '
        'ReportFooter
        '
        Me.ReportFooter.Height = 0.0!
        Me.ReportFooter.Name = "ReportFooter"
        Me.ReportFooter.PrintAtBottom = True
        '
        'GroupHeader1
        '
        Me.GroupHeader1.CanShrink = True
        Me.GroupHeader1.DataField = "Entity"
        Me.GroupHeader1.Height = 0.0!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Height = 0.0!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'GroupHeader2
        '
        Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox3})
        Me.GroupHeader2.DataField = "WorkTypeName"
        Me.GroupHeader2.Height = 0.21875!
        Me.GroupHeader2.Name = "GroupHeader2"
        '
        'TextBox3
        '
        Me.TextBox3.ClassName = "DetailBody"
        Me.TextBox3.DataField = "WorkTypeName"
        Me.TextBox3.Height = 0.2!
        Me.TextBox3.Left = -3.72529E-09!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Text = Nothing
        Me.TextBox3.Top = 0!
        Me.TextBox3.Width = 7.359!
        '
        'GroupFooter2
        '
        Me.GroupFooter2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtFooterHours, Me.txtFooterTotal, Me.TextBox1, Me.TextBox4, Me.txtFooterOrigHours, Me.txtFooterOrigTotal, Me.txtFooterRevHours, Me.txtFooterRevTotal})
        Me.GroupFooter2.Height = 0.187625!
        Me.GroupFooter2.Name = "GroupFooter2"
        '
        'txtFooterHours
        '
        Me.txtFooterHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtFooterHours.ClassName = "DetailBody"
        Me.txtFooterHours.DataField = "Quantity"
        Me.txtFooterHours.Height = 0.203125!
        Me.txtFooterHours.Left = 4.687!
        Me.txtFooterHours.Name = "txtFooterHours"
        Me.txtFooterHours.OutputFormat = resources.GetString("txtFooterHours.OutputFormat")
        Me.txtFooterHours.Style = "text-align: right"
        Me.txtFooterHours.SummaryGroup = "GroupHeader2"
        Me.txtFooterHours.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtFooterHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtFooterHours.Text = Nothing
        Me.txtFooterHours.Top = 0!
        Me.txtFooterHours.Width = 0.849!
        '
        'txtFooterTotal
        '
        Me.txtFooterTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtFooterTotal.ClassName = "DetailBody"
        Me.txtFooterTotal.DataField = "Gross"
        Me.txtFooterTotal.Height = 0.203125!
        Me.txtFooterTotal.Left = 6.365!
        Me.txtFooterTotal.Name = "txtFooterTotal"
        Me.txtFooterTotal.OutputFormat = resources.GetString("txtFooterTotal.OutputFormat")
        Me.txtFooterTotal.Style = "text-align: right"
        Me.txtFooterTotal.SummaryGroup = "GroupHeader2"
        Me.txtFooterTotal.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtFooterTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtFooterTotal.Text = Nothing
        Me.txtFooterTotal.Top = 0!
        Me.txtFooterTotal.Width = 0.984375!
        '
        'TextBox1
        '
        Me.TextBox1.ClassName = "DetailBody"
        Me.TextBox1.DataField = "WorkTypeName"
        Me.TextBox1.Height = 0.2!
        Me.TextBox1.Left = 0!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "text-align: right"
        Me.TextBox1.Text = Nothing
        Me.TextBox1.Top = 0!
        Me.TextBox1.Width = 3.666!
        '
        'TextBox4
        '
        Me.TextBox4.ClassName = "DetailBody"
        Me.TextBox4.Height = 0.2!
        Me.TextBox4.Left = 3.666!
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Text = " Subtotal"
        Me.TextBox4.Top = 0!
        Me.TextBox4.Width = 0.7030003!
        '
        'txtFooterOrigHours
        '
        Me.txtFooterOrigHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtFooterOrigHours.ClassName = "DetailBody"
        Me.txtFooterOrigHours.DataField = "OrigQuantity"
        Me.txtFooterOrigHours.Height = 0.203125!
        Me.txtFooterOrigHours.Left = 0!
        Me.txtFooterOrigHours.Name = "txtFooterOrigHours"
        Me.txtFooterOrigHours.OutputFormat = resources.GetString("txtFooterOrigHours.OutputFormat")
        Me.txtFooterOrigHours.Style = "text-align: right"
        Me.txtFooterOrigHours.SummaryGroup = "GroupHeader2"
        Me.txtFooterOrigHours.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtFooterOrigHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtFooterOrigHours.Text = Nothing
        Me.txtFooterOrigHours.Top = 0!
        Me.txtFooterOrigHours.Width = 0.75!
        '
        'txtFooterOrigTotal
        '
        Me.txtFooterOrigTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtFooterOrigTotal.ClassName = "DetailBody"
        Me.txtFooterOrigTotal.DataField = "OrigGross"
        Me.txtFooterOrigTotal.Height = 0.203125!
        Me.txtFooterOrigTotal.Left = 0.7500001!
        Me.txtFooterOrigTotal.Name = "txtFooterOrigTotal"
        Me.txtFooterOrigTotal.OutputFormat = resources.GetString("txtFooterOrigTotal.OutputFormat")
        Me.txtFooterOrigTotal.Style = "text-align: right"
        Me.txtFooterOrigTotal.SummaryGroup = "GroupHeader2"
        Me.txtFooterOrigTotal.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtFooterOrigTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtFooterOrigTotal.Text = Nothing
        Me.txtFooterOrigTotal.Top = 0!
        Me.txtFooterOrigTotal.Width = 0.75!
        '
        'txtFooterRevHours
        '
        Me.txtFooterRevHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtFooterRevHours.ClassName = "DetailBody"
        Me.txtFooterRevHours.DataField = "Quantity"
        Me.txtFooterRevHours.Height = 0.203125!
        Me.txtFooterRevHours.Left = 1.5!
        Me.txtFooterRevHours.Name = "txtFooterRevHours"
        Me.txtFooterRevHours.OutputFormat = resources.GetString("txtFooterRevHours.OutputFormat")
        Me.txtFooterRevHours.Style = "text-align: right"
        Me.txtFooterRevHours.SummaryGroup = "GroupHeader2"
        Me.txtFooterRevHours.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtFooterRevHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtFooterRevHours.Text = Nothing
        Me.txtFooterRevHours.Top = 0!
        Me.txtFooterRevHours.Width = 0.75!
        '
        'txtFooterRevTotal
        '
        Me.txtFooterRevTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtFooterRevTotal.ClassName = "DetailBody"
        Me.txtFooterRevTotal.DataField = "Gross"
        Me.txtFooterRevTotal.Height = 0.203125!
        Me.txtFooterRevTotal.Left = 2.25!
        Me.txtFooterRevTotal.Name = "txtFooterRevTotal"
        Me.txtFooterRevTotal.OutputFormat = resources.GetString("txtFooterRevTotal.OutputFormat")
        Me.txtFooterRevTotal.Style = "text-align: right"
        Me.txtFooterRevTotal.SummaryGroup = "GroupHeader2"
        Me.txtFooterRevTotal.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtFooterRevTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtFooterRevTotal.Text = Nothing
        Me.txtFooterRevTotal.Top = 0!
        Me.txtFooterRevTotal.Width = 0.75!
        '
        'rptEstimateBillingItemItems
        '
        Me.MasterReport = False
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.479542!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.GroupHeader2)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter2)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: " &
                    "bold; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading" &
                    "1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-we" &
                    "ight: bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading" &
                    "2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: " &
                    "bold; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading" &
                    "3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Address", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Header", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "SummarySubject", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "SummaryDescription", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "TrackingSubject", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "TrackingDescription", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "DetailHeader", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "DetailBody", "Normal"))
        CType(Me.txtTaskTitle, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOrigHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOrigTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRevHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRevTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTaxable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblOriginal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblRevision, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblOrigTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblOrigHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblRevHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblRevTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFooterHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFooterTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFooterOrigHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFooterOrigTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFooterRevHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFooterRevTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#Region "Event Handlers"

    Private Sub rptEstimateBillingItemItems_ReportStart(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ReportStart
        '******************************************************************
        '*  Procedure   : rptEstimateBillingItemItems_ReportStart
        '*  Parameters  : ByVal sender As Object, ByVal e As EventArgs
        '*  Date        : 1/16/2006
        '*  Purpose     : Runs at the report's start and will conditionally display section
        '*                pieces based on the flags set by the user.
        '******************************************************************
        StyleSheet.Item("DetailHeader").FontName = ParentReport.StyleSheet.Item("DetailHeader").FontName
        ' Font name, size, bold and italic come from the parent report's rules of the same names,
        ' so this sub-report must run under a parent whose style sheet defines DetailHeader and
        ' DetailBody.
        StyleSheet.Item("DetailHeader").FontSize = ParentReport.StyleSheet.Item("DetailHeader").FontSize
        StyleSheet.Item("DetailHeader").FontBold = ParentReport.StyleSheet.Item("DetailHeader").FontBold
        StyleSheet.Item("DetailHeader").FontItalic = ParentReport.StyleSheet.Item("DetailHeader").FontItalic

        ' DetailBody is the class of every data box, the work type heading and the subtotal
        ' captions, so all of them take the parent's body font.
        StyleSheet.Item("DetailBody").FontName = ParentReport.StyleSheet.Item("DetailBody").FontName
        StyleSheet.Item("DetailBody").FontSize = ParentReport.StyleSheet.Item("DetailBody").FontSize
        StyleSheet.Item("DetailBody").FontBold = ParentReport.StyleSheet.Item("DetailBody").FontBold
        StyleSheet.Item("DetailBody").FontItalic = ParentReport.StyleSheet.Item("DetailBody").FontItalic

        ' lblRate acts as the template header border. 1 means no border, 2 means a bottom rule
        ' only, and 3 means a full box. Any other value leaves the designer borders as they are.
        ' Every other header label copies lblRate below, so lblRate must be set first.
        Select Case miHeaderBorderStyle
            ' No border: all four sides set to None and made Transparent.
            Case 1
                With lblRate.Border
                    .TopColor = System.Drawing.Color.Transparent
                    .TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None

                    .LeftColor = System.Drawing.Color.Transparent
                    .LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None

                    .RightColor = System.Drawing.Color.Transparent
                    .RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None

                    .BottomColor = System.Drawing.Color.Transparent
                    .BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                End With

            ' Only the bottom side is kept, solid black, giving an underline under each header.
            Case 2
                With lblRate.Border
                    .TopColor = System.Drawing.Color.Transparent
                    .TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None

                    .LeftColor = System.Drawing.Color.Transparent
                    .LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None

                    .RightColor = System.Drawing.Color.Transparent
                    .RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None

                    .BottomColor = System.Drawing.Color.Black
                    .BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                End With

            ' A solid black box on all four sides, the same as the borders set in the designer.
            Case 3
                With lblRate.Border
                    .TopColor = System.Drawing.Color.Black
                    .TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid

                    .LeftColor = System.Drawing.Color.Black
                    .LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid

                    .RightColor = System.Drawing.Color.Black
                    .RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid

                    .BottomColor = System.Drawing.Color.Black
                    .BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid

                End With
        End Select

        ' Copies all four sides, colour and style, from lblRate. The same block repeats for each
        ' header label, including the hidden ones, so a label that becomes visible later already
        ' matches.
        With lblHours.Border
            .TopColor = lblRate.Border.TopColor
            .TopStyle = lblRate.Border.TopStyle

            .LeftColor = lblRate.Border.LeftColor
            .LeftStyle = lblRate.Border.LeftStyle

            .RightColor = lblRate.Border.RightColor
            .RightStyle = lblRate.Border.RightStyle

            .BottomColor = lblRate.Border.BottomColor
            .BottomStyle = lblRate.Border.BottomStyle
        End With

        With lblTotal.Border
            .TopColor = lblRate.Border.TopColor
            .TopStyle = lblRate.Border.TopStyle

            .LeftColor = lblRate.Border.LeftColor
            .LeftStyle = lblRate.Border.LeftStyle

            .RightColor = lblRate.Border.RightColor
            .RightStyle = lblRate.Border.RightStyle

            .BottomColor = lblRate.Border.BottomColor
            .BottomStyle = lblRate.Border.BottomStyle
        End With

        With lblOrigHours.Border
            .TopColor = lblRate.Border.TopColor
            .TopStyle = lblRate.Border.TopStyle

            .LeftColor = lblRate.Border.LeftColor
            .LeftStyle = lblRate.Border.LeftStyle

            .RightColor = lblRate.Border.RightColor
            .RightStyle = lblRate.Border.RightStyle

            .BottomColor = lblRate.Border.BottomColor
            .BottomStyle = lblRate.Border.BottomStyle
        End With

        With lblOrigTotal.Border
            .TopColor = lblRate.Border.TopColor
            .TopStyle = lblRate.Border.TopStyle

            .LeftColor = lblRate.Border.LeftColor
            .LeftStyle = lblRate.Border.LeftStyle

            .RightColor = lblRate.Border.RightColor
            .RightStyle = lblRate.Border.RightStyle

            .BottomColor = lblRate.Border.BottomColor
            .BottomStyle = lblRate.Border.BottomStyle
        End With

        With lblRevHours.Border
            .TopColor = lblRate.Border.TopColor
            .TopStyle = lblRate.Border.TopStyle

            .LeftColor = lblRate.Border.LeftColor
            .LeftStyle = lblRate.Border.LeftStyle

            .RightColor = lblRate.Border.RightColor
            .RightStyle = lblRate.Border.RightStyle

            .BottomColor = lblRate.Border.BottomColor
            .BottomStyle = lblRate.Border.BottomStyle
        End With

        With lblRevTotal.Border
            .TopColor = lblRate.Border.TopColor
            .TopStyle = lblRate.Border.TopStyle

            .LeftColor = lblRate.Border.LeftColor
            .LeftStyle = lblRate.Border.LeftStyle

            .RightColor = lblRate.Border.RightColor
            .RightStyle = lblRate.Border.RightStyle

            .BottomColor = lblRate.Border.BottomColor
            .BottomStyle = lblRate.Border.BottomStyle
        End With

        ' The spanning headers copy the template too, so in compare mode the upper row and the
        ' lower row share one border style.
        With lblOriginal.Border
            .TopColor = lblRate.Border.TopColor
            .TopStyle = lblRate.Border.TopStyle

            .LeftColor = lblRate.Border.LeftColor
            .LeftStyle = lblRate.Border.LeftStyle

            .RightColor = lblRate.Border.RightColor
            .RightStyle = lblRate.Border.RightStyle

            .BottomColor = lblRate.Border.BottomColor
            .BottomStyle = lblRate.Border.BottomStyle
        End With

        With lblRevision.Border
            .TopColor = lblRate.Border.TopColor
            .TopStyle = lblRate.Border.TopStyle

            .LeftColor = lblRate.Border.LeftColor
            .LeftStyle = lblRate.Border.LeftStyle

            .RightColor = lblRate.Border.RightColor
            .RightStyle = lblRate.Border.RightStyle

            .BottomColor = lblRate.Border.BottomColor
            .BottomStyle = lblRate.Border.BottomStyle
        End With

        ' Compare mode always drops the rate column by clearing mbShowRate. Only hours and totals
        ' appear there, and the hours columns follow mbShowQuantity.
        If mbCompareToOriginal = True Then
            ' The plain column labels are hidden here, and the block after this branch hides
            ' txtHours, txtRate and txtTotal and their footer boxes from them.
            mbShowRate = False
            lblOrigHours.Visible = mbShowQuantity
            lblRevHours.Visible = mbShowQuantity
            lblHours.Visible = False
            lblRate.Visible = False
            lblTotal.Visible = False

            ' Each pair is packed under its spanning header. For example, lblOriginal.Left 4.369
            ' gives Hours at 4.369 and Total at 4.369 + 0.75 = 5.119. lblRevision.Left 5.864 gives
            ' Hours at 5.864 and Total at 6.614.
            lblOrigHours.Left = lblOriginal.Left
            lblOrigTotal.Left = lblOrigHours.Left + lblOrigHours.Width
            lblRevHours.Left = lblRevision.Left
            lblRevTotal.Left = lblRevHours.Left + lblRevHours.Width

            ' The designer tops differ slightly (0.187 and 0.189), so the row is snapped to
            ' lblRevTotal.Top to print as one even line.
            lblRevHours.Top = lblRevTotal.Top
            lblOrigTotal.Top = lblRevTotal.Top
            lblOrigHours.Top = lblRevTotal.Top

            ' Without hours the spanning headers would sit over a single column, so they are
            ' hidden and the total labels carry the full captions instead.
            If mbShowQuantity = False Then
                ' Example: with mbShowQuantity False the row shows only two total columns, at
                ' 5.119 and 6.614, captioned with the localized "Original Total" and "Revision
                ' Total".
                lblOriginal.Visible = False
                lblRevision.Visible = False
                lblOrigTotal.Text = localize("|35877|Original Total|")
                lblRevTotal.Text = localize("|35878|Revision Total|")
            End If
        Else
            ' In the plain layout lblTotal stays visible here, and every original and revision
            ' label is hidden, so the copy block below hides their data boxes as well.
            lblHours.Visible = mbShowQuantity
            lblRate.Visible = mbShowRate
            lblOriginal.Visible = False
            lblRevision.Visible = False
            lblOrigHours.Visible = False
            lblOrigTotal.Visible = False
            lblRevHours.Visible = False
            lblRevTotal.Visible = False

            ' lblRate's designer Top is 0.187 and lblTotal's is 0.189, so both are snapped to
            ' lblTotal, leaving the upper header row empty.
            lblRate.Top = lblTotal.Top
            lblHours.Top = lblTotal.Top

            ' With rate hidden, hours moves into the rate slot (5.536) so no gap is left beside
            ' the total column. The label, detail box and footer box are moved together to stay
            ' aligned.
            If mbShowRate = False Then
                ' Example: lblRate.Left is 5.536, so txtHours moves from 4.667 and txtFooterHours
                ' from 4.687 to 5.536, directly beside the total column at 6.38.
                lblHours.Left = lblRate.Left
                txtHours.Left = lblRate.Left
                txtFooterHours.Left = lblRate.Left
            End If
        End If

        ' The labels decide the layout, and the text boxes copy their visibility and position.
        ' This block must stay after the branch above, or the data columns would not match their
        ' headers.
        txtHours.Visible = lblHours.Visible
        txtFooterHours.Visible = lblHours.Visible
        txtRate.Visible = lblRate.Visible
        txtTotal.Visible = lblTotal.Visible
        txtFooterTotal.Visible = lblTotal.Visible

        ' In the plain layout all of these become False, because their labels were hidden in the
        ' branch above.
        txtOrigHours.Visible = lblOrigHours.Visible
        txtFooterOrigHours.Visible = lblOrigHours.Visible
        txtOrigTotal.Visible = lblOrigTotal.Visible
        txtFooterOrigTotal.Visible = lblOrigTotal.Visible
        txtRevHours.Visible = lblRevHours.Visible
        txtFooterRevHours.Visible = lblRevHours.Visible
        txtRevTotal.Visible = lblRevTotal.Visible
        txtFooterRevTotal.Visible = lblRevTotal.Visible

        ' Only the paired columns take their Left from the labels. The plain columns keep their
        ' designer positions, except hours, which may have moved above.
        txtOrigHours.Left = lblOrigHours.Left
        txtFooterOrigHours.Left = lblOrigHours.Left
        txtOrigTotal.Left = lblOrigTotal.Left
        txtFooterOrigTotal.Left = lblOrigTotal.Left
        txtRevHours.Left = lblRevHours.Left
        txtFooterRevHours.Left = lblRevHours.Left
        txtRevTotal.Left = lblRevTotal.Left
        txtFooterRevTotal.Left = lblRevTotal.Left

        ' This runs after the copies above, so only the header label is hidden. txtTotal and
        ' txtFooterTotal keep the visibility they already took from lblTotal.
        If (mbShowQuantity = False) And (mbShowRate = False) Then
            ' Example: plain layout with mbShowQuantity and mbShowRate both False prints the total
            ' figures and their subtotal, but with no header label above them.
            lblTotal.Visible = False
        End If

        ' This runs last, after the visibility and position of every column is settled.
        If mbRemoveCurrencyFormats = True Then
            removeCurrencyFormats(Me)
        End If

    End Sub

    ''' <summary>
    ''' This runs for every row, and a control keeps its state between rows, so both branches must
    ''' set Visible. The marker shows when either Taxable or Taxable2 equals 1. A null counts as 0.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As EventArgs) Handles Detail.Format
        '******************************************************************
        '*  Procedure   : Detail_Format
        '*  Parameters  : ByVal sender As Object, ByVal e As EventArgs
        '*  Date        : 1/16/2006
        '*  Purpose     : Shows the taxable marker when the row is taxable.
        '******************************************************************

        If OverrideNull(Fields("Taxable").Value, 0L) = 1L Or _
           OverrideNull(Fields("Taxable2").Value, 0L) = 1L Then
            ' Both sides of Or are evaluated on every row. Example: Taxable null (0) and Taxable2
            ' = 1 shows the marker.
            lblTaxable.Visible = True
        Else
            lblTaxable.Visible = False
        End If

    End Sub

    Private Sub GroupFooter1_Format(ByVal sender As Object, ByVal e As EventArgs) Handles GroupFooter1.Format

    End Sub

    ''' <summary>
    ''' Runs at the start of each Entity group. The visibility set here stays in force for that
    ''' group's detail and footer rows, until the next Entity group starts.
    ''' </summary>
    Private Sub GroupHeader1_Format(ByVal sender As Object, ByVal e As EventArgs) Handles GroupHeader1.Format
        '******************************************************************
        '*  Procedure   : GroupHeader1_Format
        '*  Parameters  : ByVal sender As Object, ByVal e As EventArgs
        '*  Date        : 4/2/2008
        '******************************************************************
        Dim sEntity As String

        ' A null Entity becomes an empty string, so it never matches "tItem".
        sEntity = OverrideNull(Fields("Entity").Value, "")
        ' For the "tItem" entity only the total columns print. Only the text boxes are hidden
        ' here; the header labels set in ReportStart are left as they are.
        If sEntity = "tItem" Then
            ' The total boxes (txtTotal, txtOrigTotal, txtRevTotal and their footers) are not
            ' touched, so totals still print for this entity.
            txtRate.Visible = False
            txtHours.Visible = False
            txtRevHours.Visible = False
            txtOrigHours.Visible = False
            txtFooterHours.Visible = False
            txtFooterOrigHours.Visible = False
            txtFooterRevHours.Visible = False
        Else
            ' Restores what ReportStart chose by reading the labels again. Without this branch,
            ' boxes hidden for a "tItem" group would stay hidden for every later entity. Positions
            ' are not changed here.
            txtRate.Visible = lblRate.Visible
            txtHours.Visible = lblHours.Visible
            txtRevHours.Visible = lblRevHours.Visible
            txtOrigHours.Visible = lblOrigHours.Visible
            txtFooterHours.Visible = lblHours.Visible
            txtFooterOrigHours.Visible = lblOrigHours.Visible
            txtFooterRevHours.Visible = lblRevHours.Visible
        End If

    End Sub

#End Region

End Class
End Namespace
