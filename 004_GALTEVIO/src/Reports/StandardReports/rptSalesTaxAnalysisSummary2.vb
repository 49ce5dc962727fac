' Builds an ActiveReports section report with one detail row per record: a TotalName label
' followed by right-aligned amounts bound to the Collected, Paid and Net fields. Three bordered
' column headings sit above those amounts. The constructor lays out the controls and then applies
' the translated heading text. When the report starts, it takes its fonts from the parent report.
Imports GrapeCity.ActiveReports
Imports SharedFunctions
Imports GALTEVIO.Reports
Imports WJFramework

Namespace Reports.StandardReports

''' <summary>
''' Sub-report listing each TotalName with its collected, paid and net tax amounts under three
''' bordered headings.
''' </summary>
Public Class rptSalesTaxAnalysisSummary2
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    ''' <summary>
    ''' The headings sit in the ReportHeader, so they print once at the start of the sub-report
    ''' rather than on every page.
    ''' </summary>
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
    ''' <summary>
    ''' Each heading shares its Left and Width with the amount box below it, so moving a column
    ''' means moving both. For example, Field38 and txtPeriodAmount both start at 3.979 with width
    ''' 1.123.
    ''' </summary>
    Private Field38 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Despite the names, txtPeriodAmount shows Collected, txtSalesTaxAmount shows Paid and
    ''' txtTaxablePlusTax shows Net.
    ''' </summary>
    Private txtPeriodAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' TextBox6 starts at 1.875 and has width 2.104, so it ends at 3.979, exactly where the
    ''' Collected column begins.
    ''' </summary>
    Private TextBox6 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtSalesTaxAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTaxablePlusTax As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

    ''' <summary>
    ''' The keys in the loadLanguage text match control names, so a renamed heading control needs
    ''' its key renamed too.
    ''' </summary>
    Sub New()
        ' InitializeComponent runs before loadLanguage, so the heading controls named in its keys
        ' already exist when their text is applied.
        MyBase.New()
        'This call is required by the designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call.
        loadLanguage("{'Field38':{'FR':'Recueillies','stringKey':34729,'text':'Collected','ES':'Recogidos','DE':'Zusammengestellt'},'txtDatePrinted':{},'txtPeriodAmount':{},'TextBox1':{'FR':'Payé','stringKey':34727,'text':'Paid','ES':'Pagado','DE':'Bezahlt'},'txtSalesTaxAmount':{},'TextBox':{'FR':'Recueilli - Payé','stringKey':34728,'text':'Collected - Paid','ES':'Cobrado - Pagado','DE':'Gesammelt - Bezahlt'},'txtTaxablePlusTax':{},'TextBox6':{}}")
    End Sub

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptSalesTaxAnalysisSummary2))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtPeriodAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesTaxAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTaxablePlusTax = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.TextBox = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field38 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtPeriodAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTaxAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTaxablePlusTax, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field38, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPeriodAmount, Me.TextBox6, Me.txtSalesTaxAmount, Me.txtTaxablePlusTax})
        Me.Detail.Height = 0.2284723!
        Me.Detail.Name = "Detail"
        '
        'txtPeriodAmount
        '
        Me.txtPeriodAmount.DataField = "Collected"
        Me.txtPeriodAmount.Height = 0.15625!
        Me.txtPeriodAmount.Left = 3.979!
        Me.txtPeriodAmount.Name = "txtPeriodAmount"
        Me.txtPeriodAmount.OutputFormat = resources.GetString("txtPeriodAmount.OutputFormat")
        Me.txtPeriodAmount.Style = "font-size: 8pt; text-align: right"
        Me.txtPeriodAmount.Tag = "detail"
        Me.txtPeriodAmount.Text = Nothing
        Me.txtPeriodAmount.Top = 0.062!
        Me.txtPeriodAmount.Width = 1.123!
        '
        'TextBox6
        '
        Me.TextBox6.DataField = "TotalName"
        Me.TextBox6.Height = 0.156!
        Me.TextBox6.Left = 1.875!
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Style = "font-size: 8pt; text-align: left; vertical-align: middle; white-space: nowrap; d" &
    "do-char-set: 1"
        Me.TextBox6.Tag = "detail"
        Me.TextBox6.Text = Nothing
        Me.TextBox6.Top = 0.062!
        Me.TextBox6.Width = 2.104!
        '
        'txtSalesTaxAmount
        '
        Me.txtSalesTaxAmount.DataField = "Paid"
        Me.txtSalesTaxAmount.Height = 0.156!
        Me.txtSalesTaxAmount.Left = 5.112!
        Me.txtSalesTaxAmount.Name = "txtSalesTaxAmount"
        Me.txtSalesTaxAmount.OutputFormat = resources.GetString("txtSalesTaxAmount.OutputFormat")
        Me.txtSalesTaxAmount.Style = "font-size: 8pt; text-align: right"
        Me.txtSalesTaxAmount.Tag = "detail"
        Me.txtSalesTaxAmount.Text = Nothing
        Me.txtSalesTaxAmount.Top = 0.062!
        Me.txtSalesTaxAmount.Width = 0.875!
        '
        'txtTaxablePlusTax
        '
        Me.txtTaxablePlusTax.DataField = "Net"
        Me.txtTaxablePlusTax.Height = 0.156!
        Me.txtTaxablePlusTax.Left = 5.966!
        Me.txtTaxablePlusTax.Name = "txtTaxablePlusTax"
        Me.txtTaxablePlusTax.OutputFormat = resources.GetString("txtTaxablePlusTax.OutputFormat")
        Me.txtTaxablePlusTax.Style = "font-size: 8pt; text-align: right"
        Me.txtTaxablePlusTax.Tag = "detail"
        Me.txtTaxablePlusTax.Text = Nothing
        Me.txtTaxablePlusTax.Top = 0.062!
        Me.txtTaxablePlusTax.Width = 1.0!
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox, Me.Field38, Me.TextBox1})
        Me.ReportHeader.Height = 0.23125!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'TextBox
        '
        Me.TextBox.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox.Height = 0.156!
        Me.TextBox.Left = 5.966!
        Me.TextBox.Name = "TextBox"
        Me.TextBox.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox.Tag = "heading"
        Me.TextBox.Text = "Collected - Paid"
        Me.TextBox.Top = 0.062!
        Me.TextBox.Width = 1.0!
        '
        'Field38
        '
        Me.Field38.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field38.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field38.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field38.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field38.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field38.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field38.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field38.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field38.Height = 0.156!
        Me.Field38.Left = 3.979!
        Me.Field38.Name = "Field38"
        Me.Field38.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field38.Tag = "heading"
        Me.Field38.Text = "Collected"
        Me.Field38.Top = 0.062!
        Me.Field38.Width = 1.123!
        '
        'TextBox1
        '
        Me.TextBox1.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox1.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox1.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox1.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox1.Height = 0.156!
        Me.TextBox1.Left = 5.096!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox1.Tag = "heading"
        Me.TextBox1.Text = "Paid"
        Me.TextBox1.Top = 0.062!
        Me.TextBox1.Width = 0.875!
        '
        'ReportFooter
        '
        Me.ReportFooter.Height = 0.0!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'PageHeader
        '
        Me.PageHeader.Height = 0.01041667!
        Me.PageHeader.Name = "PageHeader"
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtDatePrinted})
        Me.PageFooter.Height = 0.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'txtDatePrinted
        '
        Me.txtDatePrinted.Height = 0.125!
        Me.txtDatePrinted.Left = 8.203125!
        Me.txtDatePrinted.Name = "txtDatePrinted"
        Me.txtDatePrinted.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtDatePrinted.Text = Nothing
        Me.txtDatePrinted.Top = 0.0625!
        Me.txtDatePrinted.Width = 2.1875!
        '
        'rptSalesTaxAnalysisSummary2
        '
        Me.MasterReport = False
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.45!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 8.96875!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-s" &
            "ize: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; f" &
            "ont-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-s" &
            "ize: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        CType(Me.txtPeriodAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTaxAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTaxablePlusTax, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field38, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Private Sub rptSalesTaxAnalysisSummary2_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
        ' Fonts come from the parent report, so this runs only as intended when hosted as a
        ' sub-report.
        setSubReportFonts(Me.ParentReport)
    End Sub

End Class

End Namespace
