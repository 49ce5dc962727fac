' Lays out a landscape section report with one row per tax, six bound columns under bordered
' headings, and a summary subreport in the report footer. The constructor builds the controls and
' then swaps in translated heading text. At ReportStart it first calls setSubReportFonts with the
' parent report. If dvSummary holds rows, it then builds rptSalesTaxAnalysisSummary2 on that view
' and attaches it; if not, it hides the subreport. Each heading shares Left and Width with the
' detail box below it, so they line up; for example, Field38 and txtPeriodAmount are both at 5.096
' with width 0.875.
Option Explicit On

Imports System.ComponentModel
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.Reports.StandardReports

Namespace Reports.StandardReports
''' <summary>
''' Landscape section with one detail row per tax. The headings sit in the report header, so they
''' print once and do not repeat on each page.
''' </summary>
Public Class rptSalesTaxAnalysisSummary
    Inherits ActiveReportBase

    ''' <summary>
    ''' Read only in ReportStart, so it must be set before the report runs. Nothing or zero rows
    ''' hides the summary subreport.
    ''' </summary>
    Public dvSummary As DataView

    ''' <summary>
    ''' Print order comes from the Sections.Add calls at the end of InitializeComponent, not from
    ''' this declaration order: report header, page header, detail, page footer, report footer.
    ''' </summary>
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    ''' <summary>
    ''' Control names do not match their data: txtPeriodAmount shows TaxCollected, txtCollectedPaid
    ''' PurchaseTaxableAmount, txtSalesTaxAmount TaxPaid and txtTaxablePlusTax VAT. Go by DataField.
    ''' </summary>
    Private txtPeriodAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' TextBox6 shows SalesTaxFullName and TextBox7 shows SalesTaxableAmount. A detail box and its
    ''' heading must move together to stay aligned.
    ''' </summary>
    Private TextBox6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSalesTaxAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtCollectedPaid As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtTaxablePlusTax As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents SubReport1 As GrapeCity.ActiveReports.SectionReportModel.SubReport
    ''' <summary>
    ''' The Text set on each heading is the English default, which loadLanguage replaces by control
    ''' name. Renaming a heading also means changing its key in the constructor's table.
    ''' </summary>
    Private WithEvents TextBox As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtClientVendor As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Field38 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Field61 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox143 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' It is Public and given no text here, so any text it shows is set from outside this class.
    ''' </summary>
    Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox

    ''' <summary>
    ''' InitializeComponent must run before loadLanguage, because the controls the table names exist
    ''' only after it.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Keys are the control names set in InitializeComponent. Empty entries mark controls with
        ' no translated text.
        loadLanguage("{'txtPeriodAmount':{},'txtSalesTaxAmount':{},'TextBox7':{},'txtClientVendor':{'FR':'Taxe','stringKey':34721,'text':'Tax','ES':'Impuestos','DE':'Steuer'},'txtTaxablePlusTax':{},'Field38':{'FR':'Impôts perçus','stringKey':34725,'text':'Tax Collected','ES':'Impuestos recaudados','DE':'Steuererhebung'},'TextBox1':{'FR':'Impôt payé','stringKey':34722,'text':'Tax Paid','ES':'Impuestos pagados','DE':'Steuerbezahlt'},'txtDatePrinted':{},'TextBox6':{},'Field61':{'FR':'Ventes w/o Taxe','stringKey':34724,'text':'Sales w/o Tax','ES':'Ventas sin impuestos','DE':'Umsatz mit Mw Steuern'},'TextBox':{'FR':'Recueilli - Payé','stringKey':34723,'text':'Collected - Paid','ES':'Cobrado - Pagado','DE':'Gesammelt - Bezahlt'},'txtCollectedPaid':{},'TextBox143':{'FR':'Achats w/o Taxe','stringKey':34726,'text':'Purchases w/o Tax','ES':'Compras sin impuestos','DE':'Käufe mit Steuern'}}")
    End Sub

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptSalesTaxAnalysisSummary))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtPeriodAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesTaxAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCollectedPaid = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTaxablePlusTax = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.TextBox = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtClientVendor = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field38 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field61 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox143 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.SubReport1 = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtPeriodAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTaxAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCollectedPaid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTaxablePlusTax, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClientVendor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field38, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field61, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox143, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPeriodAmount, Me.TextBox6, Me.TextBox7, Me.txtSalesTaxAmount, Me.txtCollectedPaid, Me.txtTaxablePlusTax})
        Me.Detail.Height = 0.1770833!
        Me.Detail.Name = "Detail"
        '
        'txtPeriodAmount
        '
        Me.txtPeriodAmount.DataField = "TaxCollected"
        Me.txtPeriodAmount.Height = 0.15625!
        Me.txtPeriodAmount.Left = 5.096!
        Me.txtPeriodAmount.Name = "txtPeriodAmount"
        Me.txtPeriodAmount.OutputFormat = resources.GetString("txtPeriodAmount.OutputFormat")
        Me.txtPeriodAmount.Style = "font-size: 8pt; text-align: right"
        Me.txtPeriodAmount.Tag = "detail"
        Me.txtPeriodAmount.Text = Nothing
        Me.txtPeriodAmount.Top = 0.0!
        Me.txtPeriodAmount.Width = 0.875!
        '
        'TextBox6
        '
        Me.TextBox6.DataField = "SalesTaxFullName"
        Me.TextBox6.Height = 0.15625!
        Me.TextBox6.Left = 1.875!
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Style = "font-size: 8pt; text-align: left; vertical-align: middle; white-space: nowrap; dd" & _
    "o-char-set: 1"
        Me.TextBox6.Tag = "detail"
        Me.TextBox6.Text = Nothing
        Me.TextBox6.Top = 0.0!
        Me.TextBox6.Width = 2.104!
        '
        'TextBox7
        '
        Me.TextBox7.DataField = "SalesTaxableAmount"
        Me.TextBox7.Height = 0.156!
        Me.TextBox7.Left = 3.979!
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.OutputFormat = resources.GetString("TextBox7.OutputFormat")
        Me.TextBox7.Style = "font-size: 8pt; text-align: right"
        Me.TextBox7.Tag = "detail"
        Me.TextBox7.Text = Nothing
        Me.TextBox7.Top = 0.0!
        Me.TextBox7.Width = 1.123!
        '
        'txtSalesTaxAmount
        '
        Me.txtSalesTaxAmount.DataField = "TaxPaid"
        Me.txtSalesTaxAmount.Height = 0.15625!
        Me.txtSalesTaxAmount.Left = 6.96!
        Me.txtSalesTaxAmount.Name = "txtSalesTaxAmount"
        Me.txtSalesTaxAmount.OutputFormat = resources.GetString("txtSalesTaxAmount.OutputFormat")
        Me.txtSalesTaxAmount.Style = "font-size: 8pt; text-align: right"
        Me.txtSalesTaxAmount.Tag = "detail"
        Me.txtSalesTaxAmount.Text = Nothing
        Me.txtSalesTaxAmount.Top = 0.0!
        Me.txtSalesTaxAmount.Width = 0.823!
        '
        'txtCollectedPaid
        '
        Me.txtCollectedPaid.DataField = "PurchaseTaxableAmount"
        Me.txtCollectedPaid.Height = 0.156!
        Me.txtCollectedPaid.Left = 5.966!
        Me.txtCollectedPaid.Name = "txtCollectedPaid"
        Me.txtCollectedPaid.OutputFormat = resources.GetString("txtCollectedPaid.OutputFormat")
        Me.txtCollectedPaid.Style = "font-size: 8pt; text-align: right"
        Me.txtCollectedPaid.Tag = "detail"
        Me.txtCollectedPaid.Text = Nothing
        Me.txtCollectedPaid.Top = 0.0!
        Me.txtCollectedPaid.Width = 1.0!
        '
        'txtTaxablePlusTax
        '
        Me.txtTaxablePlusTax.DataField = "VAT"
        Me.txtTaxablePlusTax.Height = 0.15625!
        Me.txtTaxablePlusTax.Left = 7.777!
        Me.txtTaxablePlusTax.Name = "txtTaxablePlusTax"
        Me.txtTaxablePlusTax.OutputFormat = resources.GetString("txtTaxablePlusTax.OutputFormat")
        Me.txtTaxablePlusTax.Style = "font-size: 8pt; text-align: right"
        Me.txtTaxablePlusTax.Tag = "detail"
        Me.txtTaxablePlusTax.Text = Nothing
        Me.txtTaxablePlusTax.Top = 0.0!
        Me.txtTaxablePlusTax.Width = 0.875!
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox, Me.txtClientVendor, Me.Field38, Me.TextBox1, Me.Field61, Me.TextBox143})
        Me.ReportHeader.Height = 0.2625001!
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
        Me.TextBox.Left = 7.777!
        Me.TextBox.Name = "TextBox"
        Me.TextBox.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & _
    "gn: middle; ddo-char-set: 1"
        Me.TextBox.Tag = "heading"
        Me.TextBox.Text = "Collected - Paid"
        Me.TextBox.Top = 0.062!
        Me.TextBox.Width = 0.875!
        '
        'txtClientVendor
        '
        Me.txtClientVendor.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtClientVendor.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtClientVendor.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtClientVendor.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtClientVendor.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtClientVendor.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtClientVendor.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtClientVendor.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtClientVendor.Height = 0.156!
        Me.txtClientVendor.Left = 1.875!
        Me.txtClientVendor.Name = "txtClientVendor"
        Me.txtClientVendor.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & _
    "gn: middle; ddo-char-set: 1"
        Me.txtClientVendor.Tag = "heading"
        Me.txtClientVendor.Text = "Tax"
        Me.txtClientVendor.Top = 0.062!
        Me.txtClientVendor.Width = 2.104!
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
        Me.Field38.Left = 5.096!
        Me.Field38.Name = "Field38"
        Me.Field38.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & _
    "gn: middle; ddo-char-set: 1"
        Me.Field38.Tag = "heading"
        Me.Field38.Text = "Tax Collected"
        Me.Field38.Top = 0.062!
        Me.Field38.Width = 0.875!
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
        Me.TextBox1.Left = 6.96!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & _
    "gn: middle; ddo-char-set: 1"
        Me.TextBox1.Tag = "heading"
        Me.TextBox1.Text = "Tax Paid"
        Me.TextBox1.Top = 0.062!
        Me.TextBox1.Width = 0.823!
        '
        'Field61
        '
        Me.Field61.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field61.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field61.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field61.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field61.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field61.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field61.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field61.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field61.Height = 0.156!
        Me.Field61.Left = 3.979!
        Me.Field61.Name = "Field61"
        Me.Field61.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & _
    "gn: middle; ddo-char-set: 1"
        Me.Field61.Tag = "heading"
        Me.Field61.Text = "Sales w/o Tax"
        Me.Field61.Top = 0.062!
        Me.Field61.Width = 1.123!
        '
        'TextBox143
        '
        Me.TextBox143.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox143.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox143.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox143.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox143.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox143.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox143.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox143.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox143.Height = 0.156!
        Me.TextBox143.Left = 5.966!
        Me.TextBox143.Name = "TextBox143"
        Me.TextBox143.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & _
    "gn: middle; white-space: inherit; ddo-char-set: 1; ddo-wrap-mode: inherit"
        Me.TextBox143.Tag = "heading"
        Me.TextBox143.Text = "Purchases w/o Tax"
        Me.TextBox143.Top = 0.062!
        Me.TextBox143.Width = 1.0!
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.SubReport1})
        Me.ReportFooter.Height = 0.4479166!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'SubReport1
        '
        Me.SubReport1.CloseBorder = False
        Me.SubReport1.Height = 0.177!
        Me.SubReport1.Left = 0.0!
        Me.SubReport1.Name = "SubReport1"
        Me.SubReport1.Report = Nothing
        Me.SubReport1.ReportName = "SubReport1"
        Me.SubReport1.Top = 0.14!
        Me.SubReport1.Width = 10.5!
        '
        'PageHeader
        '
        Me.PageHeader.Height = 0.0!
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
        'rptSalesTaxAnalysisSummary
        '
        Me.MasterReport = False
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.25!
        Me.PageSettings.Margins.Right = 0.25!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 10.5!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-si" & _
                    "ze: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; fo" & _
                    "nt-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-si" & _
                    "ze: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        CType(Me.txtPeriodAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTaxAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCollectedPaid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTaxablePlusTax, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClientVendor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field38, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field61, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox143, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Private Sub rptSalesTaxAnalysisSummary_ReportStart(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.ReportStart

        ' It is called on every run, before the dvSummary check.
        setSubReportFonts(Me.ParentReport)

        ' Nothing is tested first so that Count is never read on a missing view.
        If dvSummary IsNot Nothing Then
            If dvSummary.Count > 0 Then
                ' Declared As Object, so datasource and reportExportType are bound late and a
                ' misspelling fails only at run time.
                Dim rptSalesTaxAnalysisSummary2 As Object = New rptSalesTaxAnalysisSummary2
                rptSalesTaxAnalysisSummary2.datasource = dvSummary
                ' The nested report gets this report's export type, so both render for the same
                ' output.
                rptSalesTaxAnalysisSummary2.reportExportType = Me.reportExportType
                SubReport1.Report = rptSalesTaxAnalysisSummary2
            Else
                ' Report stays Nothing as set in InitializeComponent, and the control is hidden
                ' instead.
                SubReport1.Visible = False
            End If
        Else
            SubReport1.Visible = False
        End If

    End Sub

End Class
End Namespace
