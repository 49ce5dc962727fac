' Lays out an accounts-receivable aging summary: a page header of six headings, one detail row per
' record with the client name, the open amount and four aging brackets, and a report footer of
' grand totals over the same fields. The constructor builds the sections and controls, then loads
' the translated texts. ReportStart fills the four bracket headings from the three day thresholds
' and passes the title and logo to setLayout. Detail_Format then sets wrapping, and optionally
' number format, on the five amount boxes of each row. The OleDB data source is created with an
' empty connection string and query.
Imports WJFramework
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports

    Public Class rptARAgingSummary
        Inherits ActiveReportBase

        ''' <summary>
        ''' The three day thresholds split the open amount into four brackets. ReportStart reads
        ''' them, so set them before the report runs, or the headings show 0.
        ''' </summary>
        Public Days1 As Integer
        ''' <summary>
        ''' Should lie between Days1 and Days3 for the headings to read in ascending order; nothing
        ''' here checks that.
        ''' </summary>
        Public Days2 As Integer
        Public Days3 As Integer
        ''' <summary>
        ''' Detail_Format reads this for every detail row. When set, it applies no-wrap and a fixed
        ''' number format to the five amount columns.
        ''' </summary>
        Public notToWrap As Boolean
        ''' <summary>
        ''' Handed unchanged to setLayout in ReportStart; stays empty unless set before the run.
        ''' </summary>
        Public msGLCompanyLogo As String = ""

        ''' <summary>
        ''' Created in InitializeComponent and added to Sections in this order: report header, page
        ''' header, detail, page footer, report footer.
        ''' </summary>
        Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
        Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
        Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
        Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
        Public WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
        Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
        ''' <summary>
        ''' Each heading sits above the detail box with the same Left: first above Period0, second
        ''' above Period1, third above Period2 and fourth above Period3.
        ''' </summary>
        Private txtSecondPeriod As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtFirstPeriod As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtFourthPeriod As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtThirdPeriod As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Public TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Go by DataField, not by name: this box shows NetAmount, and the next three show Period1
        ''' to Period3. TextBox5 shows Period0. The footer boxes ending in GT, plus TextBox7, add up
        ''' the same fields as grand totals.
        ''' </summary>
        Private txtUnbilledExpensesCost As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtUnbilledExpenses As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtTotalCost As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtTotalGross As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Shows ClientFullName and is the only detail box without an output format.
        ''' </summary>
        Private TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Each footer total adds up its DataField over every detail row because its SummaryType is
        ''' GrandTotal. Detail_Format never touches these boxes, so they keep their resource formats
        ''' even when notToWrap changes the detail rows.
        ''' </summary>
        Private txtUnbilledExpensesGT As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtUnbilledExpensesCostGT As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtTotalCostGT As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtTotalGrossGT As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Fixed footer label; its translated text comes from the loadLanguage entry with stringKey
        ''' 33681.
        ''' </summary>
        Private Field55 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox7 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Public WithEvents txtClient As GrapeCity.ActiveReports.SectionReportModel.TextBox

        ''' <summary>
        ''' Controls are created before loadLanguage runs, so its entries, keyed by control name,
        ''' have controls to match.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            '
            'Needed for Designer support
            '
            InitializeComponent()
            ' Entries are keyed by control name. The S_ keys share their stringKey with the
            ' localize calls in ReportStart. The period headings have empty entries because
            ' ReportStart sets their text.
            loadLanguage("{'txtFourthPeriod':{},'txtSecondPeriod':{},'TextBox7':{},'txtUnbilledExpensesCostGT':{},'txtTotalCost':{},'txtTotalCostGT':{},'txtUnbilledExpenses':{},'txtFirstPeriod':{},'TextBox4':{'FR':'Montant ouvert','stringKey':33680,'text':'Amount Open','ES':'Importe abierto','DE':'Betrag offen'},'Field55':{'FR':'Grands Totaux','stringKey':33681,'text':'Grand Totals','ES':'Grand Totals','DE':'Grand Totals'},'S_35825':{'text':'Over ','DE':'Über ','stringKey':35825,'ES':'Sobre ','FR':'Sur '},'S_35822':{'text':'AR Aging','DE':'AR Alterung','stringKey':35822,'ES':'Envejecimiento AR','FR':'AR Vieillissement'},'txtTotalGrossGT':{},'txtUnbilledExpensesCost':{},'txtThirdPeriod':{},'TextBox5':{},'txtTotalGross':{},'txtClient':{'FR':'Client','stringKey':33682,'text':'Client','ES':'Cliente','DE':'Kunde'},'TextBox2':{},'S_35824':{'text':'to','DE':'An','stringKey':35824,'ES':'Para','FR':'À'},'txtUnbilledExpensesGT':{},'S_35823':{'text':'Days','DE':'Tage','stringKey':35823,'ES':'Días','FR':'Jours'}}")
        End Sub

        Private Sub InitializeComponent()
            Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptARAgingSummary))
            Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource
            Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
            Me.txtUnbilledExpensesCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtUnbilledExpenses = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtTotalCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtTotalGross = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader
            Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter
            Me.txtUnbilledExpensesGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtUnbilledExpensesCostGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtTotalCostGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtTotalGrossGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Field55 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.TextBox7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
            Me.txtSecondPeriod = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtFirstPeriod = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtFourthPeriod = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtThirdPeriod = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtClient = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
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
            CType(Me.txtClient, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'Detail
            '
            Me.Detail.CanShrink = True
            Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtUnbilledExpensesCost, Me.txtUnbilledExpenses, Me.txtTotalCost, Me.txtTotalGross, Me.TextBox2, Me.TextBox5})
            Me.Detail.Height = 0.125!
            Me.Detail.Name = "Detail"
            '
            'txtUnbilledExpensesCost
            '
            Me.txtUnbilledExpensesCost.DataField = "NetAmount"
            Me.txtUnbilledExpensesCost.Height = 0.125!
            Me.txtUnbilledExpensesCost.Left = 3.760001!
            Me.txtUnbilledExpensesCost.Name = "txtUnbilledExpensesCost"
            Me.txtUnbilledExpensesCost.OutputFormat = resources.GetString("txtUnbilledExpensesCost.OutputFormat")
            Me.txtUnbilledExpensesCost.Style = "color: Black; font-family: Arial; font-size: 6.75pt; text-align: right; text-dec" & _
                "oration: none; ddo-char-set: 0"
            Me.txtUnbilledExpensesCost.Tag = "detail"
            Me.txtUnbilledExpensesCost.Text = Nothing
            Me.txtUnbilledExpensesCost.Top = 0!
            Me.txtUnbilledExpensesCost.Width = 0.9010417!
            '
            'txtUnbilledExpenses
            '
            Me.txtUnbilledExpenses.DataField = "Period1"
            Me.txtUnbilledExpenses.Height = 0.125!
            Me.txtUnbilledExpenses.Left = 5.350001!
            Me.txtUnbilledExpenses.Name = "txtUnbilledExpenses"
            Me.txtUnbilledExpenses.OutputFormat = resources.GetString("txtUnbilledExpenses.OutputFormat")
            Me.txtUnbilledExpenses.Style = "color: Black; font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.txtUnbilledExpenses.Tag = "detail"
            Me.txtUnbilledExpenses.Text = Nothing
            Me.txtUnbilledExpenses.Top = 0!
            Me.txtUnbilledExpenses.Width = 0.71875!
            '
            'txtTotalCost
            '
            Me.txtTotalCost.DataField = "Period2"
            Me.txtTotalCost.Height = 0.125!
            Me.txtTotalCost.Left = 6.069001!
            Me.txtTotalCost.Name = "txtTotalCost"
            Me.txtTotalCost.OutputFormat = resources.GetString("txtTotalCost.OutputFormat")
            Me.txtTotalCost.Style = "color: Black; font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.txtTotalCost.Tag = "detail"
            Me.txtTotalCost.Text = Nothing
            Me.txtTotalCost.Top = 0!
            Me.txtTotalCost.Width = 0.71875!
            '
            'txtTotalGross
            '
            Me.txtTotalGross.DataField = "Period3"
            Me.txtTotalGross.Height = 0.125!
            Me.txtTotalGross.Left = 6.787751!
            Me.txtTotalGross.Name = "txtTotalGross"
            Me.txtTotalGross.OutputFormat = resources.GetString("txtTotalGross.OutputFormat")
            Me.txtTotalGross.Style = "color: Black; font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.txtTotalGross.Tag = "detail"
            Me.txtTotalGross.Text = Nothing
            Me.txtTotalGross.Top = 0!
            Me.txtTotalGross.Width = 0.71875!
            '
            'TextBox2
            '
            Me.TextBox2.DataField = "ClientFullName"
            Me.TextBox2.Height = 0.125!
            Me.TextBox2.Left = 0!
            Me.TextBox2.Name = "TextBox2"
            Me.TextBox2.Style = "color: Black; font-family: Arial; font-size: 7pt; text-align: left; ddo-char-set:" & _
                " 0"
            Me.TextBox2.Tag = "detail"
            Me.TextBox2.Text = Nothing
            Me.TextBox2.Top = 0!
            Me.TextBox2.Width = 3.729!
            '
            'TextBox5
            '
            Me.TextBox5.DataField = "Period0"
            Me.TextBox5.Height = 0.125!
            Me.TextBox5.Left = 4.660001!
            Me.TextBox5.Name = "TextBox5"
            Me.TextBox5.OutputFormat = resources.GetString("TextBox5.OutputFormat")
            Me.TextBox5.Style = "color: Black; font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.TextBox5.Tag = "detail"
            Me.TextBox5.Text = Nothing
            Me.TextBox5.Top = 0!
            Me.TextBox5.Width = 0.69!
            '
            'ReportHeader
            '
            Me.ReportHeader.Height = 0.0!
            Me.ReportHeader.Name = "ReportHeader"
            '
            'ReportFooter
            '
            Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtUnbilledExpensesGT, Me.txtUnbilledExpensesCostGT, Me.txtTotalCostGT, Me.txtTotalGrossGT, Me.Field55, Me.TextBox7})
            Me.ReportFooter.Name = "ReportFooter"
            '
            'txtUnbilledExpensesGT
            '
            Me.txtUnbilledExpensesGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
            Me.txtUnbilledExpensesGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtUnbilledExpensesGT.DataField = "Period1"
            Me.txtUnbilledExpensesGT.Height = 0.125!
            Me.txtUnbilledExpensesGT.Left = 5.351!
            Me.txtUnbilledExpensesGT.Name = "txtUnbilledExpensesGT"
            Me.txtUnbilledExpensesGT.OutputFormat = resources.GetString("txtUnbilledExpensesGT.OutputFormat")
            Me.txtUnbilledExpensesGT.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set:" & _
                " 1"
            Me.txtUnbilledExpensesGT.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
            Me.txtUnbilledExpensesGT.Text = Nothing
            Me.txtUnbilledExpensesGT.Top = 0!
            Me.txtUnbilledExpensesGT.Width = 0.71875!
            '
            'txtUnbilledExpensesCostGT
            '
            Me.txtUnbilledExpensesCostGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
            Me.txtUnbilledExpensesCostGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtUnbilledExpensesCostGT.DataField = "NetAmount"
            Me.txtUnbilledExpensesCostGT.Height = 0.125!
            Me.txtUnbilledExpensesCostGT.Left = 3.761!
            Me.txtUnbilledExpensesCostGT.Name = "txtUnbilledExpensesCostGT"
            Me.txtUnbilledExpensesCostGT.OutputFormat = resources.GetString("txtUnbilledExpensesCostGT.OutputFormat")
            Me.txtUnbilledExpensesCostGT.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set:" & _
                " 1"
            Me.txtUnbilledExpensesCostGT.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
            Me.txtUnbilledExpensesCostGT.Text = Nothing
            Me.txtUnbilledExpensesCostGT.Top = 0!
            Me.txtUnbilledExpensesCostGT.Width = 0.9!
            '
            'txtTotalCostGT
            '
            Me.txtTotalCostGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
            Me.txtTotalCostGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtTotalCostGT.DataField = "Period2"
            Me.txtTotalCostGT.Height = 0.125!
            Me.txtTotalCostGT.Left = 6.07!
            Me.txtTotalCostGT.Name = "txtTotalCostGT"
            Me.txtTotalCostGT.OutputFormat = resources.GetString("txtTotalCostGT.OutputFormat")
            Me.txtTotalCostGT.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set:" & _
                " 1"
            Me.txtTotalCostGT.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
            Me.txtTotalCostGT.Text = Nothing
            Me.txtTotalCostGT.Top = 0!
            Me.txtTotalCostGT.Width = 0.71875!
            '
            'txtTotalGrossGT
            '
            Me.txtTotalGrossGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
            Me.txtTotalGrossGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtTotalGrossGT.DataField = "Period3"
            Me.txtTotalGrossGT.Height = 0.125!
            Me.txtTotalGrossGT.Left = 6.78875!
            Me.txtTotalGrossGT.Name = "txtTotalGrossGT"
            Me.txtTotalGrossGT.OutputFormat = resources.GetString("txtTotalGrossGT.OutputFormat")
            Me.txtTotalGrossGT.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set:" & _
                " 1"
            Me.txtTotalGrossGT.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
            Me.txtTotalGrossGT.Text = Nothing
            Me.txtTotalGrossGT.Top = 0!
            Me.txtTotalGrossGT.Width = 0.71875!
            '
            'Field55
            '
            Me.Field55.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
            Me.Field55.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Field55.Height = 0.125!
            Me.Field55.Left = 0!
            Me.Field55.Name = "Field55"
            Me.Field55.Style = "color: Black; font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.Field55.Text = "Grand Totals"
            Me.Field55.Top = 0!
            Me.Field55.Width = 3.729!
            '
            'TextBox7
            '
            Me.TextBox7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
            Me.TextBox7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox7.DataField = "Period0"
            Me.TextBox7.Height = 0.125!
            Me.TextBox7.Left = 4.661!
            Me.TextBox7.Name = "TextBox7"
            Me.TextBox7.OutputFormat = resources.GetString("TextBox7.OutputFormat")
            Me.TextBox7.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: " & _
                "1"
            Me.TextBox7.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
            Me.TextBox7.Text = Nothing
            Me.TextBox7.Top = 0!
            Me.TextBox7.Width = 0.69!
            '
            'PageHeader
            '
            Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtSecondPeriod, Me.txtFirstPeriod, Me.txtFourthPeriod, Me.txtThirdPeriod, Me.txtClient, Me.TextBox4})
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
            Me.txtSecondPeriod.Left = 5.351!
            Me.txtSecondPeriod.Name = "txtSecondPeriod"
            Me.txtSecondPeriod.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & _
                "gn: middle; ddo-char-set: 1"
            Me.txtSecondPeriod.Tag = "heading"
            Me.txtSecondPeriod.Text = Nothing
            Me.txtSecondPeriod.Top = 0!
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
            Me.txtFirstPeriod.Height = 0.156!
            Me.txtFirstPeriod.Left = 4.663!
            Me.txtFirstPeriod.Name = "txtFirstPeriod"
            Me.txtFirstPeriod.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & _
                "gn: middle; ddo-char-set: 1"
            Me.txtFirstPeriod.Tag = "heading"
            Me.txtFirstPeriod.Text = Nothing
            Me.txtFirstPeriod.Top = 0!
            Me.txtFirstPeriod.Width = 0.688!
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
            Me.txtFourthPeriod.Left = 6.789001!
            Me.txtFourthPeriod.Name = "txtFourthPeriod"
            Me.txtFourthPeriod.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & _
                "gn: middle; ddo-char-set: 1"
            Me.txtFourthPeriod.Tag = "heading"
            Me.txtFourthPeriod.Text = Nothing
            Me.txtFourthPeriod.Top = 0!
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
            Me.txtThirdPeriod.Left = 6.07!
            Me.txtThirdPeriod.Name = "txtThirdPeriod"
            Me.txtThirdPeriod.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & _
                "gn: middle; ddo-char-set: 1"
            Me.txtThirdPeriod.Tag = "heading"
            Me.txtThirdPeriod.Text = Nothing
            Me.txtThirdPeriod.Top = 0!
            Me.txtThirdPeriod.Width = 0.71875!
            '
            'txtClient
            '
            Me.txtClient.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.txtClient.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtClient.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.txtClient.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtClient.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.txtClient.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtClient.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.txtClient.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtClient.Height = 0.156!
            Me.txtClient.Left = 0!
            Me.txtClient.Name = "txtClient"
            Me.txtClient.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & _
                "gn: middle; ddo-char-set: 1"
            Me.txtClient.Tag = "heading"
            Me.txtClient.Text = "Client"
            Me.txtClient.Top = 0!
            Me.txtClient.Width = 3.729!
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
            Me.TextBox4.Height = 0.156!
            Me.TextBox4.Left = 3.763!
            Me.TextBox4.Name = "TextBox4"
            Me.TextBox4.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & _
                "gn: middle; ddo-char-set: 1"
            Me.TextBox4.Tag = "heading"
            Me.TextBox4.Text = "Amount Open"
            Me.TextBox4.Top = 0!
            Me.TextBox4.Width = 0.9!
            '
            'PageFooter
            '
            Me.PageFooter.Height = 0.02083333!
            Me.PageFooter.Name = "PageFooter"
            '
            'rptARAgingSummary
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
            Me.PrintWidth = 7.5!
            Me.Sections.Add(Me.ReportHeader)
            Me.Sections.Add(Me.PageHeader)
            Me.Sections.Add(Me.Detail)
            Me.Sections.Add(Me.PageFooter)
            Me.Sections.Add(Me.ReportFooter)
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bo" & _
                        "ld; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-we" & _
                        "ight: bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bo" & _
                        "ld; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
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
            CType(Me.txtClient, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

        End Sub

        ''' <summary>
        ''' Heading texts are set once here, before any detail row, so changing Days1 to Days3 after
        ''' this point does not reach the headings.
        ''' </summary>
        Private Sub rptARAgingSummary_ReportStart(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.ReportStart
            ' The title and the company logo are passed on to the shared page layout.
            setLayout(Me, localize("|35822|AR Aging|"), 1, "", 1, Nothing, msGLCompanyLogo)
            ' With Days1=30, Days2=60 and Days3=90, the untranslated headings read "< 30 Days",
            ' "30 to 60 Days", "60 to 90 Days" and "Over 90 Days".
            Me.txtFirstPeriod.Text = "< " & Days1 & " " & localize("|35823|Days|")
            ' Neighbouring headings share a bound: with 30, 60 and 90 the value 30 appears in both
            ' "< 30 Days" and "30 to 60 Days". Which bracket an amount falls in comes from Period0
            ' to Period3 in the data, not from this text.
            Me.txtSecondPeriod.Text = Days1 & " " & localize("|35824|to|") & " " & Days2 & " " & localize("|35823|Days|")
            Me.txtThirdPeriod.Text = Days2 & " " & localize("|35824|to|") & " " & Days3 & " " & localize("|35823|Days|")
            ' The "Over " entry keeps its trailing space in every language, so no space is added
            ' before Days3.
            Me.txtFourthPeriod.Text = localize("|35825|Over |") & Days3 & " " & localize("|35823|Days|")
        End Sub

        ''' <summary>
        ''' Runs for each detail row, but notToWrap is a field, so every row gets the same settings.
        ''' Only the five amount boxes change; the client name box keeps its designer wrapping.
        ''' </summary>
        Private Sub Detail_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Detail.Format
            If notToWrap Then
                Me.txtUnbilledExpensesCost.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                ' Negative values print in parentheses, so -1234.5 shows as (1,234.50).
                Me.txtUnbilledExpensesCost.OutputFormat = "#,##0.00;(#,##0.00)"
                Me.TextBox5.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                Me.TextBox5.OutputFormat = "#,##0.00;(#,##0.00)"
                Me.txtUnbilledExpenses.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                Me.txtUnbilledExpenses.OutputFormat = "#,##0.00;(#,##0.00)"
                Me.txtTotalCost.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                Me.txtTotalCost.OutputFormat = "#,##0.00;(#,##0.00)"
                Me.txtTotalGross.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                Me.txtTotalGross.OutputFormat = "#,##0.00;(#,##0.00)"
            Else
                ' This branch sets only wrapping. The output formats stay as loaded from
                ' resources, unless an earlier run of the other branch changed them.
                Me.txtUnbilledExpensesCost.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.WordWrap
                ' With word wrap, a value wider than its box can grow the row, because Detail has
                ' CanShrink set and a base height of 0.125.
                Me.TextBox5.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.WordWrap
                Me.txtUnbilledExpenses.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.WordWrap
                Me.txtTotalCost.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.WordWrap
                Me.txtTotalGross.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.WordWrap
            End If
        End Sub
    End Class
End Namespace
