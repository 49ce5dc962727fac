' Lays out an accounts payable aging summary with one row per record, showing VendorFullName,
' NetAmount and four aging amounts, Period0 to Period3. The report footer sums the same five
' fields as grand totals. Each heading, detail cell and footer total sits at the same left
' position and width, so the columns line up. At ReportStart the title goes to setLayout and the
' four bracket headings are written from Days1 to Days3; after that, Detail_Format runs for each
' row and sets wrapping and number format from notToWrap. The built-in OleDB source has an empty
' connection string and empty SQL, so the report has no rows of its own until the caller gives it
' data.
Option Strict Off
Option Explicit On
Imports System.Data
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section

Namespace Reports.StandardReports
''' <summary>
''' Summary description for rptAPAgingSummary.
''' </summary>
Public Class rptAPAgingSummary
    Inherits Framework.ActiveReportBase
    Private sVendorName As String
    Public iAgingOption As Integer
    Public AEView As Boolean = False
    Public AEViewPageBreak As Boolean = False
    Public UseOffice As Boolean = False
    Public GroupByOffice As Boolean = True
    Public dvProjects As DataView
    ''' <summary>
    ''' Bracket limits in days. In this class they are used only for the heading text.
    ''' </summary>
    Public Days1, Days2, Days3 As Integer
    ''' <summary>
    ''' Read again for every detail row in Detail_Format, so it must be set before the report runs.
    ''' </summary>
    Public notToWrap As Boolean
    Public AutoNbrVisible As Boolean
    ''' <summary>
    ''' Passed to setLayout at report start, so it must be assigned before running to take effect.
    ''' </summary>
    Public msGLCompanyLogo As String = ""

    Public Sub New()
        ' InitializeComponent runs before loadLanguage, so every control named by a key already
        ' exists when loadLanguage is called.
        MyBase.New()
        InitializeComponent()
        ' Keys are control names plus the S_ entries that match the localize keys used at report
        ' start. Renaming a control means renaming its key here.
        loadLanguage("{'txtFourthPeriod':{},'txtSecondPeriod':{},'TextBox7':{},'txtUnbilledExpensesCostGT':{},'txtTotalCost':{},'txtTotalCostGT':{},'txtUnbilledExpenses':{},'txtFirstPeriod':{},'TextBox4':{'FR':'Montant ouvert','stringKey':33642,'text':'Amount Open','ES':'Importe abierto','DE':'Betrag offen'},'Field55':{'FR':'Grands Totaux','stringKey':33643,'text':'Grand Totals','ES':'Grand Totals','DE':'Grand Totals'},'txtVendor':{'FR':'Fournisseur','stringKey':33644,'text':'Vendor','ES':'Proveedor','DE':'Anbieter'},'txtTotalGrossGT':{},'txtUnbilledExpensesCost':{},'txtThirdPeriod':{},'TextBox5':{},'txtTotalGross':{},'S_35806':{'text':'Accounts Payable Aging','DE':'Konten Zahlbarende Alterung','stringKey':35806,'ES':'Envejecimiento de cuentas por pagar','FR':'Comptes à payer Vieillissement'},'TextBox2':{},'S_35807':{'text':'Days','DE':'Tage','stringKey':35807,'ES':'Días','FR':'Jours'},'txtUnbilledExpensesGT':{}}")
    End Sub

    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptAPAgingSummary))
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtUnbilledExpensesCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUnbilledExpenses = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalGross = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.txtUnbilledExpensesGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUnbilledExpensesCostGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalCostGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalGrossGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field55 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.txtSecondPeriod = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtFirstPeriod = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtFourthPeriod = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtThirdPeriod = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtVendor = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        CType(Me.txtUnbilledExpensesCost, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnbilledExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalCost, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalGross, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnbilledExpensesGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnbilledExpensesCostGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalCostGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalGrossGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field55, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSecondPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFirstPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFourthPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtThirdPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtVendor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtUnbilledExpensesCost, Me.txtUnbilledExpenses, Me.txtTotalCost, Me.txtTotalGross, Me.TextBox2, Me.TextBox5})
        Me.Detail.Height = 0.1145833!
        Me.Detail.Name = "Detail"
        '
        'txtUnbilledExpensesCost
        '
        Me.txtUnbilledExpensesCost.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtUnbilledExpensesCost.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUnbilledExpensesCost.DataField = "NetAmount"
        Me.txtUnbilledExpensesCost.Height = 0.13!
        Me.txtUnbilledExpensesCost.Left = 4.87375!
        Me.txtUnbilledExpensesCost.Name = "txtUnbilledExpensesCost"
        Me.txtUnbilledExpensesCost.OutputFormat = resources.GetString("txtUnbilledExpensesCost.OutputFormat")
        Me.txtUnbilledExpensesCost.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtUnbilledExpensesCost.Tag = "detail"
        Me.txtUnbilledExpensesCost.Text = Nothing
        Me.txtUnbilledExpensesCost.Top = 0.0!
        Me.txtUnbilledExpensesCost.Width = 0.72!
        '
        'txtUnbilledExpenses
        '
        Me.txtUnbilledExpenses.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtUnbilledExpenses.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUnbilledExpenses.DataField = "Period1"
        Me.txtUnbilledExpenses.Height = 0.125!
        Me.txtUnbilledExpenses.Left = 6.31!
        Me.txtUnbilledExpenses.Name = "txtUnbilledExpenses"
        Me.txtUnbilledExpenses.OutputFormat = resources.GetString("txtUnbilledExpenses.OutputFormat")
        Me.txtUnbilledExpenses.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtUnbilledExpenses.Tag = "detail"
        Me.txtUnbilledExpenses.Text = Nothing
        Me.txtUnbilledExpenses.Top = 0.0!
        Me.txtUnbilledExpenses.Width = 0.7!
        '
        'txtTotalCost
        '
        Me.txtTotalCost.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtTotalCost.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalCost.DataField = "Period2"
        Me.txtTotalCost.Height = 0.125!
        Me.txtTotalCost.Left = 7.03!
        Me.txtTotalCost.Name = "txtTotalCost"
        Me.txtTotalCost.OutputFormat = resources.GetString("txtTotalCost.OutputFormat")
        Me.txtTotalCost.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtTotalCost.Tag = "detail"
        Me.txtTotalCost.Text = Nothing
        Me.txtTotalCost.Top = 0.0!
        Me.txtTotalCost.Width = 0.7!
        '
        'txtTotalGross
        '
        Me.txtTotalGross.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtTotalGross.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalGross.DataField = "Period3"
        Me.txtTotalGross.Height = 0.125!
        Me.txtTotalGross.Left = 7.75!
        Me.txtTotalGross.Name = "txtTotalGross"
        Me.txtTotalGross.OutputFormat = resources.GetString("txtTotalGross.OutputFormat")
        Me.txtTotalGross.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtTotalGross.Tag = "detail"
        Me.txtTotalGross.Text = Nothing
        Me.txtTotalGross.Top = 0.0!
        Me.txtTotalGross.Width = 0.7!
        '
        'TextBox2
        '
        Me.TextBox2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.TextBox2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.DataField = "VendorFullName"
        Me.TextBox2.Height = 0.125!
        Me.TextBox2.Left = 0.0!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox2.Tag = "detail"
        Me.TextBox2.Text = Nothing
        Me.TextBox2.Top = 0.0!
        Me.TextBox2.Width = 4.875!
        '
        'TextBox5
        '
        Me.TextBox5.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TextBox5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.DataField = "Period0"
        Me.TextBox5.Height = 0.125!
        Me.TextBox5.Left = 5.59!
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.OutputFormat = resources.GetString("TextBox5.OutputFormat")
        Me.TextBox5.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox5.Tag = "detail"
        Me.TextBox5.Text = Nothing
        Me.TextBox5.Top = 0.0!
        Me.TextBox5.Width = 0.71875!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtUnbilledExpensesGT, Me.txtUnbilledExpensesCostGT, Me.txtTotalCostGT, Me.txtTotalGrossGT, Me.Field55, Me.TextBox7})
        Me.ReportFooter.Height = 0.25!
        Me.ReportFooter.Name = "ReportFooter"
        Me.ReportFooter.Tag = "grandtotal"
        '
        'txtUnbilledExpensesGT
        '
        Me.txtUnbilledExpensesGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtUnbilledExpensesGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUnbilledExpensesGT.DataField = "Period1"
        Me.txtUnbilledExpensesGT.Height = 0.125!
        Me.txtUnbilledExpensesGT.Left = 6.3125!
        Me.txtUnbilledExpensesGT.Name = "txtUnbilledExpensesGT"
        Me.txtUnbilledExpensesGT.OutputFormat = resources.GetString("txtUnbilledExpensesGT.OutputFormat")
        Me.txtUnbilledExpensesGT.Style = "font-size: 7pt; font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtUnbilledExpensesGT.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtUnbilledExpensesGT.Tag = ""
        Me.txtUnbilledExpensesGT.Text = Nothing
        Me.txtUnbilledExpensesGT.Top = 0.0!
        Me.txtUnbilledExpensesGT.Width = 0.71875!
        '
        'txtUnbilledExpensesCostGT
        '
        Me.txtUnbilledExpensesCostGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtUnbilledExpensesCostGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUnbilledExpensesCostGT.DataField = "NetAmount"
        Me.txtUnbilledExpensesCostGT.Height = 0.125!
        Me.txtUnbilledExpensesCostGT.Left = 4.87375!
        Me.txtUnbilledExpensesCostGT.Name = "txtUnbilledExpensesCostGT"
        Me.txtUnbilledExpensesCostGT.OutputFormat = resources.GetString("txtUnbilledExpensesCostGT.OutputFormat")
        Me.txtUnbilledExpensesCostGT.Style = "font-size: 7pt; font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtUnbilledExpensesCostGT.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtUnbilledExpensesCostGT.Tag = ""
        Me.txtUnbilledExpensesCostGT.Text = Nothing
        Me.txtUnbilledExpensesCostGT.Top = 0.0!
        Me.txtUnbilledExpensesCostGT.Width = 0.72!
        '
        'txtTotalCostGT
        '
        Me.txtTotalCostGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtTotalCostGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalCostGT.DataField = "Period2"
        Me.txtTotalCostGT.Height = 0.125!
        Me.txtTotalCostGT.Left = 7.03!
        Me.txtTotalCostGT.Name = "txtTotalCostGT"
        Me.txtTotalCostGT.OutputFormat = resources.GetString("txtTotalCostGT.OutputFormat")
        Me.txtTotalCostGT.Style = "font-size: 7pt; font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtTotalCostGT.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtTotalCostGT.Tag = ""
        Me.txtTotalCostGT.Text = Nothing
        Me.txtTotalCostGT.Top = 0.0!
        Me.txtTotalCostGT.Width = 0.7!
        '
        'txtTotalGrossGT
        '
        Me.txtTotalGrossGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtTotalGrossGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalGrossGT.DataField = "Period3"
        Me.txtTotalGrossGT.Height = 0.125!
        Me.txtTotalGrossGT.Left = 7.75!
        Me.txtTotalGrossGT.Name = "txtTotalGrossGT"
        Me.txtTotalGrossGT.OutputFormat = resources.GetString("txtTotalGrossGT.OutputFormat")
        Me.txtTotalGrossGT.Style = "font-size: 7pt; font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtTotalGrossGT.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtTotalGrossGT.Tag = ""
        Me.txtTotalGrossGT.Text = Nothing
        Me.txtTotalGrossGT.Top = 0.0!
        Me.txtTotalGrossGT.Width = 0.71875!
        '
        'Field55
        '
        Me.Field55.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Field55.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field55.Height = 0.125!
        Me.Field55.Left = 0.0!
        Me.Field55.Name = "Field55"
        Me.Field55.Style = "font-size: 7pt; font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.Field55.Tag = ""
        Me.Field55.Text = "Grand Totals"
        Me.Field55.Top = 0.0!
        Me.Field55.Width = 4.75!
        '
        'TextBox7
        '
        Me.TextBox7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.TextBox7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox7.DataField = "Period0"
        Me.TextBox7.Height = 0.125!
        Me.TextBox7.Left = 5.59375!
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.OutputFormat = resources.GetString("TextBox7.OutputFormat")
        Me.TextBox7.Style = "font-size: 7pt; font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.TextBox7.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TextBox7.Tag = ""
        Me.TextBox7.Text = Nothing
        Me.TextBox7.Top = 0.0!
        Me.TextBox7.Width = 0.71875!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtSecondPeriod, Me.txtFirstPeriod, Me.txtFourthPeriod, Me.txtThirdPeriod, Me.txtVendor, Me.TextBox4})
        Me.PageHeader.Height = 0.15625!
        Me.PageHeader.Name = "PageHeader"
        '
        'txtSecondPeriod
        '
        Me.txtSecondPeriod.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtSecondPeriod.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtSecondPeriod.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtSecondPeriod.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtSecondPeriod.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtSecondPeriod.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtSecondPeriod.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtSecondPeriod.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtSecondPeriod.Height = 0.15625!
        Me.txtSecondPeriod.Left = 6.312!
        Me.txtSecondPeriod.Name = "txtSecondPeriod"
        Me.txtSecondPeriod.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtSecondPeriod.Tag = "Heading"
        Me.txtSecondPeriod.Top = 0.0!
        Me.txtSecondPeriod.Width = 0.71875!
        '
        'txtFirstPeriod
        '
        Me.txtFirstPeriod.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtFirstPeriod.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtFirstPeriod.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtFirstPeriod.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtFirstPeriod.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtFirstPeriod.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtFirstPeriod.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtFirstPeriod.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtFirstPeriod.Height = 0.15625!
        Me.txtFirstPeriod.Left = 5.59375!
        Me.txtFirstPeriod.Name = "txtFirstPeriod"
        Me.txtFirstPeriod.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtFirstPeriod.Tag = "Heading"
        Me.txtFirstPeriod.Top = 0.0!
        Me.txtFirstPeriod.Width = 0.71875!
        '
        'txtFourthPeriod
        '
        Me.txtFourthPeriod.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtFourthPeriod.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtFourthPeriod.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtFourthPeriod.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtFourthPeriod.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtFourthPeriod.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtFourthPeriod.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtFourthPeriod.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtFourthPeriod.Height = 0.15625!
        Me.txtFourthPeriod.Left = 7.75!
        Me.txtFourthPeriod.Name = "txtFourthPeriod"
        Me.txtFourthPeriod.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtFourthPeriod.Tag = "Heading"
        Me.txtFourthPeriod.Top = 0.0!
        Me.txtFourthPeriod.Width = 0.71875!
        '
        'txtThirdPeriod
        '
        Me.txtThirdPeriod.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtThirdPeriod.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtThirdPeriod.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtThirdPeriod.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtThirdPeriod.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtThirdPeriod.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtThirdPeriod.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtThirdPeriod.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtThirdPeriod.Height = 0.15625!
        Me.txtThirdPeriod.Left = 7.031!
        Me.txtThirdPeriod.Name = "txtThirdPeriod"
        Me.txtThirdPeriod.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtThirdPeriod.Tag = "Heading"
        Me.txtThirdPeriod.Top = 0.0!
        Me.txtThirdPeriod.Width = 0.71875!
        '
        'txtVendor
        '
        Me.txtVendor.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtVendor.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtVendor.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtVendor.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtVendor.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtVendor.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtVendor.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtVendor.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtVendor.Height = 0.16!
        Me.txtVendor.Left = 0.0!
        Me.txtVendor.Name = "txtVendor"
        Me.txtVendor.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtVendor.Tag = "Heading"
        Me.txtVendor.Text = "Vendor"
        Me.txtVendor.Top = 0.0!
        Me.txtVendor.Width = 4.875!
        '
        'TextBox4
        '
        Me.TextBox4.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Height = 0.16!
        Me.TextBox4.Left = 4.87375!
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox4.Tag = "Heading"
        Me.TextBox4.Text = "Amount Open"
        Me.TextBox4.Top = 0.0!
        Me.TextBox4.Width = 0.72!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.01041667!
        Me.PageFooter.Name = "PageFooter"
        '
        'rptAPAgingSummary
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
        Me.PrintWidth = 8.5!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal; fo" &
            "nt-size: 10pt; color: Black", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: italic", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
        CType(Me.txtUnbilledExpensesCost, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnbilledExpenses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalCost, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalGross, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnbilledExpensesGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnbilledExpensesCostGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalCostGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalGrossGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field55, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSecondPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFirstPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFourthPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtThirdPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtVendor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    Private Sub rptAPAgingSummary_ReportStart(sender As Object, e As EventArgs) Handles MyBase.ReportStart
        ' The title goes through localize with key 35806, the same key as the S_35806 entry loaded
        ' in the constructor.
        setLayout(Me, localize("|35806|Accounts Payable Aging|"), 1, "", 1, Nothing, msGLCompanyLogo)
        ' Headings are built from Days1 to Days3 as they stand at report start, so the caller must
        ' set them before running. For example, 30, 60 and 90 give "< 30", "30 to 60", "60 to 90"
        ' and "Over 90", each followed by the localized word for days.
        txtFirstPeriod.Text = "< " & Days1 & " " & localize("|35807|Days|")
        ' Each bound appears in two headings: Days1 closes the first bracket and opens the second,
        ' so with 30 and 60 the headings read "< 30" and "30 to 60".
        txtSecondPeriod.Text = Days1 & " to " & Days2 & " " & localize("|35807|Days|")
        txtThirdPeriod.Text = Days2 & " to " & Days3 & " " & localize("|35807|Days|")
        txtFourthPeriod.Text = "Over " & Days3 & " " & localize("|35807|Days|")
    End Sub
    ''' <summary>
    ''' Runs for every detail row. With notToWrap the five amount cells stay on one line and show
    ''' negatives in parentheses, so -1234.5 prints as (1,234.50). Otherwise they wrap and keep the
    ''' format loaded from resources.
    ''' </summary>
    Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format
        If notToWrap Then
            Me.txtUnbilledExpensesCost.WrapMode = WrapMode.NoWrap
            Me.txtUnbilledExpensesCost.OutputFormat = "#,##0.00;(#,##0.00)"
            Me.TextBox5.WrapMode = WrapMode.NoWrap
            Me.TextBox5.OutputFormat = "#,##0.00;(#,##0.00)"
            Me.txtUnbilledExpenses.WrapMode = WrapMode.NoWrap
            Me.txtUnbilledExpenses.OutputFormat = "#,##0.00;(#,##0.00)"
            Me.txtTotalCost.WrapMode = WrapMode.NoWrap
            Me.txtTotalCost.OutputFormat = "#,##0.00;(#,##0.00)"
            Me.txtTotalGross.WrapMode = WrapMode.NoWrap
            Me.txtTotalGross.OutputFormat = "#,##0.00;(#,##0.00)"
        Else
            ' Only WrapMode changes here, so OutputFormat keeps whatever value the control already
            ' holds.
            Me.txtUnbilledExpensesCost.WrapMode = WrapMode.WordWrap
            Me.TextBox5.WrapMode = WrapMode.WordWrap
            Me.txtUnbilledExpenses.WrapMode = WrapMode.WordWrap
            Me.txtTotalCost.WrapMode = WrapMode.WordWrap
            Me.txtTotalGross.WrapMode = WrapMode.WordWrap
        End If
    End Sub
    ''' <summary>
    ''' Created in InitializeComponent and added to Sections in the order report header, page
    ''' header, detail, page footer, report footer.
    ''' </summary>
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    ''' <summary>
    ''' Must stay WithEvents, since Detail_Format attaches to its Format event through a Handles
    ''' clause.
    ''' </summary>
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
    ''' <summary>
    ''' These headings have no design-time text; ReportStart fills them from Days1 to Days3.
    ''' </summary>
    Private txtSecondPeriod As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtFirstPeriod As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtFourthPeriod As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtThirdPeriod As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Heading above the NetAmount column, at the same left and width as that column's cells.
    ''' </summary>
    Private TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Names here don't follow the data: txtUnbilledExpensesCost shows NetAmount, TextBox5 Period0,
    ''' txtUnbilledExpenses Period1, txtTotalCost Period2 and txtTotalGross Period3.
    ''' </summary>
    Private txtUnbilledExpensesCost As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtUnbilledExpenses As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTotalCost As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTotalGross As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Shows VendorFullName across the full width of the Vendor heading.
    ''' </summary>
    Private TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Each footer box uses GrandTotal to sum the same field as the detail cell in its column over
    ''' all rows. Detail_Format never touches them, so notToWrap doesn't change their format.
    ''' </summary>
    Private txtUnbilledExpensesGT As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtUnbilledExpensesCostGT As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTotalCostGT As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTotalGrossGT As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Static "Grand Totals" label, translated through its loadLanguage key.
    ''' </summary>
    Private Field55 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox7 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Heading over the vendor name column, with the design-time text "Vendor".
    ''' </summary>
    Public WithEvents txtVendor As GrapeCity.ActiveReports.SectionReportModel.TextBox
End Class
End Namespace
