' Lays out and fills a cash projection section report. InitializeComponent places the column
' headings in the page header and the starting-figure row in a group header that breaks on "Type".
' It binds the detail rows to StartDate, AR, AP, Bank, Net and Balance, and adds a footer of
' subtotals per group and a report footer for the ending figures. The caller sets the public md*
' fields and miGroupBy before the run. ReportStart then copies the md* values into their text
' boxes once, and Detail_Format rewrites each row's period label.
Imports System.ComponentModel
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
  ''' <summary>
  ''' Cash projection report. Detail rows are grouped by the "Type" field and subtotalled per group.
  ''' The beginning and ending balances come from the public md* fields, not from the data source.
  ''' </summary>
  Public Class rptCashProjection
    Inherits ActiveReportBase


    ''' <summary>
    ''' Has zero height and no controls, so it takes no room on the page.
    ''' </summary>
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    ''' <summary>
    ''' The subtotal boxes find this section by the string "GroupHeader1", so renaming it breaks
    ''' their SummaryGroup link.
    ''' </summary>
    Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    ''' <summary>
    ''' Subtotals cover AR, AP, Bank and Net only, so the Proj Balance column stays blank on
    ''' subtotal rows.
    ''' </summary>
    Public WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    ''' <summary>
    ''' Text starts as Nothing and no code here sets it, so it prints blank unless set from outside.
    ''' </summary>
    Public txtCompanyName As TextBox
    Private Label6 As Label
    Public txtConditions As TextBox
    Private Field12 As TextBox
    Private Field13 As TextBox
    Private Field14 As TextBox
    Private TextBox1 As TextBox
    Private TextBox5 As TextBox
    Public txtBeginPeriod As TextBox
    ''' <summary>
    ''' The group header holds these starting boxes, so they print again at the top of every Type
    ''' group.
    ''' </summary>
    Private dBalanceBeginPeriod As TextBox
    Private dARBeginPeriod As TextBox
    Private dAPBeginPeriod As TextBox
    Private dBankBeginPeriod As TextBox
    Private Line4 As Line
    Private dBalance As TextBox
    ''' <summary>
    ''' Bound to StartDate, but Detail_Format replaces its text when miGroupBy is 1, 2 or 3.
    ''' </summary>
    Private txtPeriod As TextBox
    Private dAR As TextBox
    Private dAP As TextBox
    Private dBank As TextBox
    Private dNet As TextBox
    Private Line1 As Line
    Public txtPeriodSubtotal As TextBox
    Private dARSubtotal As TextBox
    Private dAPSubtotal As TextBox
    Private dBankSubtotal As TextBox
    Private dNetSubtotal As TextBox
    Private Line3 As Line
    ''' <summary>
    ''' SummaryRunning All with PageCount gives the current page number, while txtPageCount, without
    ''' a running setting, gives the total, as in "Page: 2 Of 5".
    ''' </summary>
    Private txtPageNumber As TextBox
    Private txtPageCount As TextBox
    Private Label18 As Label
    Private Label19 As Label
    Public txtDatePrinted As TextBox
    Public txtEndPeriod As TextBox
    ''' <summary>
    ''' The report footer holds these ending boxes, so they print once, after the last group.
    ''' </summary>
    Private dBalanceEndPeriod As TextBox
    Private dAREndPeriod As TextBox
    Private dAPEndPeriod As TextBox
    Private dBankEndPeriod As TextBox
    Private Line5 As Line
    ''' <summary>
    ''' This only affects the period label in Detail_Format. Values 1 to 3 are handled; any other
    ''' value leaves txtPeriod showing its bound StartDate unformatted.
    ''' </summary>
    Public miGroupBy As Integer

    ''' <summary>
    ''' These are read once in ReportStart, so set them before the report runs. Unset values print
    ''' as 0.
    ''' </summary>
    Public mdARBeginPeriod As Double
    Public mdAPBeginPeriod As Double
    Public mdBankBeginPeriod As Double
    Public mdBalanceBeginPeriod As Double

    Public mdAREndPeriod As Double
    Public mdAPEndPeriod As Double
    Public mdBankEndPeriod As Double
    Public mdBalanceEndPeriod As Double

    ''' <summary>
    ''' The controls are created before the translation table below is applied to them by name.
    ''' </summary>
    Public Sub New()
      MyBase.New()
      InitializeComponent()
      ' The keys are the control names in this class. Renaming a control without renaming its key
      ' here drops its translated heading.
      loadLanguage("{'txtPageCount':{'FR':'M','stringKey':33930,'text':'m','ES':'M','DE':'M'},'dBankBeginPeriod':{},'dBankEndPeriod':{},'txtPeriod':{},'dARBeginPeriod':{},'dBankSubtotal':{},'dAPSubtotal':{},'TextBox1':{'FR':'Accts de banque','stringKey':33931,'text':'Bank Accts','ES':'Cuentas bancarias','DE':'Bank Accts'},'txtPeriodSubtotal':{'FR':'Sous-total','stringKey':33932,'text':'Subtotal','ES':'Subtotal','DE':'Teilsumme'},'dBank':{},'txtConditions':{},'txtDatePrinted':{},'dBalanceEndPeriod':{},'dNetSubtotal':{},'txtCompanyName':{},'txtPageNumber':{'FR':'#','stringKey':33933,'text':'#','ES':'#','DE':'#'},'txtBeginPeriod':{'FR':'Équilibre de début','stringKey':33934,'text':'Beginning Balance','ES':'Saldo inicial','DE':'Anfangssaldo'},'dNet':{},'dBalanceBeginPeriod':{},'Field14':{'FR':'Ap','stringKey':33935,'text':'AP','ES':'Ap','DE':'Ld'},'TextBox5':{'FR':'Entrées nettes','stringKey':33936,'text':'Net Inflows','ES':'Entradas netas','DE':'Nettozuflüsse'},'txtEndPeriod':{'FR':'Équilibrer fin','stringKey':33937,'text':'Ending Balance','ES':'Saldo final','DE':'Ending Balance'},'dARSubtotal':{},'dBalance':{},'dAR':{},'dAP':{},'Field13':{'FR':'Ar','stringKey':33938,'text':'AR','ES':'Ar','DE':'Ar'},'Field12':{'FR':'Équilibre Proj','stringKey':33939,'text':'Proj Balance','ES':'Proj Balance','DE':'Proj Balance'},'dAREndPeriod':{},'dAPEndPeriod':{},'dAPBeginPeriod':{}}")
    End Sub

    Private Sub InitializeComponent()
            Dim resources As ComponentResourceManager = New ComponentResourceManager(GetType(rptCashProjection))
            Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
            Me.dBalance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtPeriod = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.dAR = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.dAP = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.dBank = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.dNet = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
            Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
            Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
            Me.txtEndPeriod = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.dBalanceEndPeriod = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.dAREndPeriod = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.dAPEndPeriod = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.dBankEndPeriod = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Line5 = New GrapeCity.ActiveReports.SectionReportModel.Line()
            Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
            Me.txtCompanyName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.txtConditions = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Field12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Field13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Field14 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
            Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
            Me.txtBeginPeriod = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.dBalanceBeginPeriod = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.dARBeginPeriod = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.dAPBeginPeriod = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.dBankBeginPeriod = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Line4 = New GrapeCity.ActiveReports.SectionReportModel.Line()
            Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
            Me.txtPeriodSubtotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.dARSubtotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.dAPSubtotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.dBankSubtotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.dNetSubtotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Line3 = New GrapeCity.ActiveReports.SectionReportModel.Line()
            CType(Me.dBalance, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.dAR, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.dAP, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.dBank, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.dNet, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtEndPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.dBalanceEndPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.dAREndPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.dAPEndPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.dBankEndPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label6, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field12, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field13, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field14, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtBeginPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.dBalanceBeginPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.dARBeginPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.dAPBeginPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.dBankBeginPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtPeriodSubtotal, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.dARSubtotal, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.dAPSubtotal, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.dBankSubtotal, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.dNetSubtotal, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'Detail
            '
            Me.Detail.ColumnSpacing = 0!
            Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.dBalance, Me.txtPeriod, Me.dAR, Me.dAP, Me.dBank, Me.dNet, Me.Line1})
            Me.Detail.Height = 0.2076389!
            Me.Detail.Name = "Detail"
            '
            'dBalance
            '
            Me.dBalance.Border.BottomColor = System.Drawing.Color.Black
            Me.dBalance.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dBalance.Border.LeftColor = System.Drawing.Color.Black
            Me.dBalance.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dBalance.Border.RightColor = System.Drawing.Color.Black
            Me.dBalance.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dBalance.Border.TopColor = System.Drawing.Color.Black
            Me.dBalance.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dBalance.DataField = "Balance"
            Me.dBalance.Height = 0.15625!
            Me.dBalance.Left = 6.409583!
            Me.dBalance.Name = "dBalance"
            Me.dBalance.OutputFormat = resources.GetString("dBalance.OutputFormat")
            Me.dBalance.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; vertical-align: middle; "
            Me.dBalance.Text = Nothing
            Me.dBalance.Top = 0!
            Me.dBalance.Width = 1.0!
            '
            'txtPeriod
            '
            Me.txtPeriod.Border.BottomColor = System.Drawing.Color.Black
            Me.txtPeriod.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtPeriod.Border.LeftColor = System.Drawing.Color.Black
            Me.txtPeriod.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtPeriod.Border.RightColor = System.Drawing.Color.Black
            Me.txtPeriod.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtPeriod.Border.TopColor = System.Drawing.Color.Black
            Me.txtPeriod.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtPeriod.DataField = "StartDate"
            Me.txtPeriod.Height = 0.15625!
            Me.txtPeriod.Left = 0.40625!
            Me.txtPeriod.Name = "txtPeriod"
            Me.txtPeriod.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; vertical-align: middle; "
            Me.txtPeriod.Text = Nothing
            Me.txtPeriod.Top = 0!
            Me.txtPeriod.Width = 1.98!
            '
            'dAR
            '
            Me.dAR.Border.BottomColor = System.Drawing.Color.Black
            Me.dAR.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dAR.Border.LeftColor = System.Drawing.Color.Black
            Me.dAR.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dAR.Border.RightColor = System.Drawing.Color.Black
            Me.dAR.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dAR.Border.TopColor = System.Drawing.Color.Black
            Me.dAR.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dAR.DataField = "AR"
            Me.dAR.Height = 0.15625!
            Me.dAR.Left = 2.409583!
            Me.dAR.Name = "dAR"
            Me.dAR.OutputFormat = resources.GetString("dAR.OutputFormat")
            Me.dAR.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; vertical-align: middle; "
            Me.dAR.Text = Nothing
            Me.dAR.Top = 0!
            Me.dAR.Width = 1.0!
            '
            'dAP
            '
            Me.dAP.Border.BottomColor = System.Drawing.Color.Black
            Me.dAP.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dAP.Border.LeftColor = System.Drawing.Color.Black
            Me.dAP.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dAP.Border.RightColor = System.Drawing.Color.Black
            Me.dAP.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dAP.Border.TopColor = System.Drawing.Color.Black
            Me.dAP.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dAP.DataField = "AP"
            Me.dAP.Height = 0.15625!
            Me.dAP.Left = 3.409583!
            Me.dAP.Name = "dAP"
            Me.dAP.OutputFormat = resources.GetString("dAP.OutputFormat")
            Me.dAP.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; vertical-align: middle; "
            Me.dAP.Text = Nothing
            Me.dAP.Top = 0!
            Me.dAP.Width = 1.0!
            '
            'dBank
            '
            Me.dBank.Border.BottomColor = System.Drawing.Color.Black
            Me.dBank.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dBank.Border.LeftColor = System.Drawing.Color.Black
            Me.dBank.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dBank.Border.RightColor = System.Drawing.Color.Black
            Me.dBank.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dBank.Border.TopColor = System.Drawing.Color.Black
            Me.dBank.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dBank.DataField = "Bank"
            Me.dBank.Height = 0.15625!
            Me.dBank.Left = 4.409583!
            Me.dBank.Name = "dBank"
            Me.dBank.OutputFormat = resources.GetString("dBank.OutputFormat")
            Me.dBank.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; vertical-align: middle; "
            Me.dBank.Text = Nothing
            Me.dBank.Top = 0!
            Me.dBank.Width = 1.0!
            '
            'dNet
            '
            Me.dNet.Border.BottomColor = System.Drawing.Color.Black
            Me.dNet.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dNet.Border.LeftColor = System.Drawing.Color.Black
            Me.dNet.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dNet.Border.RightColor = System.Drawing.Color.Black
            Me.dNet.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dNet.Border.TopColor = System.Drawing.Color.Black
            Me.dNet.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dNet.DataField = "Net"
            Me.dNet.Height = 0.15625!
            Me.dNet.Left = 5.409583!
            Me.dNet.Name = "dNet"
            Me.dNet.OutputFormat = resources.GetString("dNet.OutputFormat")
            Me.dNet.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; vertical-align: middle; "
            Me.dNet.Text = Nothing
            Me.dNet.Top = 0!
            Me.dNet.Width = 1.0!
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
            Me.Line1.Left = 0.3854167!
            Me.Line1.LineColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer))
            Me.Line1.LineWeight = 1.0!
            Me.Line1.Name = "Line1"
            Me.Line1.Top = 0.1875!
            Me.Line1.Width = 9.53125!
            Me.Line1.X1 = 0.3854167!
            Me.Line1.X2 = 9.916667!
            Me.Line1.Y1 = 0.1875!
            Me.Line1.Y2 = 0.1875!
            '
            'ReportHeader
            '
            Me.ReportHeader.Height = 0.0!
            Me.ReportHeader.Name = "ReportHeader"
            '
            'ReportFooter
            '
            Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtEndPeriod, Me.dBalanceEndPeriod, Me.dAREndPeriod, Me.dAPEndPeriod, Me.dBankEndPeriod, Me.Line5})
            Me.ReportFooter.Height = 0.2291667!
            Me.ReportFooter.Name = "ReportFooter"
            '
            'txtEndPeriod
            '
            Me.txtEndPeriod.Border.BottomColor = System.Drawing.Color.Black
            Me.txtEndPeriod.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtEndPeriod.Border.LeftColor = System.Drawing.Color.Black
            Me.txtEndPeriod.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtEndPeriod.Border.RightColor = System.Drawing.Color.Black
            Me.txtEndPeriod.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtEndPeriod.Border.TopColor = System.Drawing.Color.Black
            Me.txtEndPeriod.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtEndPeriod.Height = 0.15625!
            Me.txtEndPeriod.Left = 0!
            Me.txtEndPeriod.Name = "txtEndPeriod"
            Me.txtEndPeriod.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 7pt; vertical-a" & "lign: middle; "
            Me.txtEndPeriod.Text = "Ending Balance"
            Me.txtEndPeriod.Top = 0.01041669!
            Me.txtEndPeriod.Width = 2.350694!
            '
            'dBalanceEndPeriod
            '
            Me.dBalanceEndPeriod.Border.BottomColor = System.Drawing.Color.Black
            Me.dBalanceEndPeriod.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dBalanceEndPeriod.Border.LeftColor = System.Drawing.Color.Black
            Me.dBalanceEndPeriod.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dBalanceEndPeriod.Border.RightColor = System.Drawing.Color.Black
            Me.dBalanceEndPeriod.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dBalanceEndPeriod.Border.TopColor = System.Drawing.Color.Black
            Me.dBalanceEndPeriod.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dBalanceEndPeriod.Height = 0.15625!
            Me.dBalanceEndPeriod.Left = 6.409583!
            Me.dBalanceEndPeriod.Name = "dBalanceEndPeriod"
            Me.dBalanceEndPeriod.OutputFormat = resources.GetString("dBalanceEndPeriod.OutputFormat")
            Me.dBalanceEndPeriod.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 7pt; "
            Me.dBalanceEndPeriod.Text = Nothing
            Me.dBalanceEndPeriod.Top = 0!
            Me.dBalanceEndPeriod.Width = 1.0!
            '
            'dAREndPeriod
            '
            Me.dAREndPeriod.Border.BottomColor = System.Drawing.Color.Black
            Me.dAREndPeriod.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dAREndPeriod.Border.LeftColor = System.Drawing.Color.Black
            Me.dAREndPeriod.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dAREndPeriod.Border.RightColor = System.Drawing.Color.Black
            Me.dAREndPeriod.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dAREndPeriod.Border.TopColor = System.Drawing.Color.Black
            Me.dAREndPeriod.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dAREndPeriod.Height = 0.15625!
            Me.dAREndPeriod.Left = 2.409583!
            Me.dAREndPeriod.Name = "dAREndPeriod"
            Me.dAREndPeriod.OutputFormat = resources.GetString("dAREndPeriod.OutputFormat")
            Me.dAREndPeriod.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 7pt; "
            Me.dAREndPeriod.Text = Nothing
            Me.dAREndPeriod.Top = 0!
            Me.dAREndPeriod.Width = 1.0!
            '
            'dAPEndPeriod
            '
            Me.dAPEndPeriod.Border.BottomColor = System.Drawing.Color.Black
            Me.dAPEndPeriod.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dAPEndPeriod.Border.LeftColor = System.Drawing.Color.Black
            Me.dAPEndPeriod.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dAPEndPeriod.Border.RightColor = System.Drawing.Color.Black
            Me.dAPEndPeriod.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dAPEndPeriod.Border.TopColor = System.Drawing.Color.Black
            Me.dAPEndPeriod.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dAPEndPeriod.Height = 0.15625!
            Me.dAPEndPeriod.Left = 3.409583!
            Me.dAPEndPeriod.Name = "dAPEndPeriod"
            Me.dAPEndPeriod.OutputFormat = resources.GetString("dAPEndPeriod.OutputFormat")
            Me.dAPEndPeriod.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 7pt; "
            Me.dAPEndPeriod.Text = Nothing
            Me.dAPEndPeriod.Top = 0!
            Me.dAPEndPeriod.Width = 1.0!
            '
            'dBankEndPeriod
            '
            Me.dBankEndPeriod.Border.BottomColor = System.Drawing.Color.Black
            Me.dBankEndPeriod.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dBankEndPeriod.Border.LeftColor = System.Drawing.Color.Black
            Me.dBankEndPeriod.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dBankEndPeriod.Border.RightColor = System.Drawing.Color.Black
            Me.dBankEndPeriod.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dBankEndPeriod.Border.TopColor = System.Drawing.Color.Black
            Me.dBankEndPeriod.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dBankEndPeriod.Height = 0.15625!
            Me.dBankEndPeriod.Left = 4.409583!
            Me.dBankEndPeriod.Name = "dBankEndPeriod"
            Me.dBankEndPeriod.OutputFormat = resources.GetString("dBankEndPeriod.OutputFormat")
            Me.dBankEndPeriod.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 7pt; "
            Me.dBankEndPeriod.Text = Nothing
            Me.dBankEndPeriod.Top = 0!
            Me.dBankEndPeriod.Width = 1.0!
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
            Me.Line5.Left = 0.0!
            Me.Line5.LineColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer))
            Me.Line5.LineWeight = 1.0!
            Me.Line5.Name = "Line5"
            Me.Line5.Top = 0.19375!
            Me.Line5.Width = 9.9125!
            Me.Line5.X1 = 0.0!
            Me.Line5.X2 = 9.9125!
            Me.Line5.Y1 = 0.19375!
            Me.Line5.Y2 = 0.19375!
            '
            'PageHeader
            '
            Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtCompanyName, Me.Label6, Me.txtConditions, Me.Field12, Me.Field13, Me.Field14, Me.TextBox1, Me.TextBox5})
            Me.PageHeader.Height = 0.8631945!
            Me.PageHeader.Name = "PageHeader"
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
            Me.txtCompanyName.Height = 0.2!
            Me.txtCompanyName.Left = 0!
            Me.txtCompanyName.Name = "txtCompanyName"
            Me.txtCompanyName.Style = "ddo-char-set: 1; font-weight: bold; font-size: 12pt; "
            Me.txtCompanyName.Text = Nothing
            Me.txtCompanyName.Top = 2.980232E-08!
            Me.txtCompanyName.Width = 7.5!
            '
            'Label6
            '
            Me.Label6.Border.BottomColor = System.Drawing.Color.Black
            Me.Label6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label6.Border.LeftColor = System.Drawing.Color.Black
            Me.Label6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label6.Border.RightColor = System.Drawing.Color.Black
            Me.Label6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label6.Border.TopColor = System.Drawing.Color.Black
            Me.Label6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label6.Height = 0.21875!
            Me.Label6.HyperLink = Nothing
            Me.Label6.Left = 0.0!
            Me.Label6.Name = "Label6"
            Me.Label6.Style = "font-weight: bold; font-size: 12pt; "
            Me.Label6.Text = "Cash Projection"
            Me.Label6.Top = 0.2916667!
            Me.Label6.Width = 2.46875!
            '
            'txtConditions
            '
            Me.txtConditions.Border.BottomColor = System.Drawing.Color.Black
            Me.txtConditions.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtConditions.Border.LeftColor = System.Drawing.Color.Black
            Me.txtConditions.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtConditions.Border.RightColor = System.Drawing.Color.Black
            Me.txtConditions.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtConditions.Border.TopColor = System.Drawing.Color.Black
            Me.txtConditions.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtConditions.CanShrink = True
            Me.txtConditions.Height = 0.125!
            Me.txtConditions.Left = 2.65625!
            Me.txtConditions.Name = "txtConditions"
            Me.txtConditions.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 7pt; "
            Me.txtConditions.Text = Nothing
            Me.txtConditions.Top = 0.2916667!
            Me.txtConditions.Width = 4.822917!
            '
            'Field12
            '
            Me.Field12.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.Field12.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Field12.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.Field12.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Field12.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.Field12.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Field12.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.Field12.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Field12.Height = 0.15625!
            Me.Field12.Left = 6.409583!
            Me.Field12.Name = "Field12"
            Me.Field12.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
            Me.Field12.Text = "Proj Balance"
            Me.Field12.Top = 0.6874999!
            Me.Field12.Width = 1.0!
            '
            'Field13
            '
            Me.Field13.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.Field13.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Field13.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.Field13.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Field13.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.Field13.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Field13.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.Field13.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Field13.Height = 0.15625!
            Me.Field13.Left = 2.409583!
            Me.Field13.Name = "Field13"
            Me.Field13.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
            Me.Field13.Text = "AR"
            Me.Field13.Top = 0.6874999!
            Me.Field13.Width = 1.0!
            '
            'Field14
            '
            Me.Field14.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.Field14.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Field14.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.Field14.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Field14.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.Field14.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Field14.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.Field14.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Field14.Height = 0.15625!
            Me.Field14.Left = 3.409583!
            Me.Field14.Name = "Field14"
            Me.Field14.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
            Me.Field14.Text = "AP"
            Me.Field14.Top = 0.6874999!
            Me.Field14.Width = 1.0!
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
            Me.TextBox1.Height = 0.15625!
            Me.TextBox1.Left = 4.409583!
            Me.TextBox1.Name = "TextBox1"
            Me.TextBox1.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
            Me.TextBox1.Text = "Bank Accts"
            Me.TextBox1.Top = 0.6874999!
            Me.TextBox1.Width = 1.0!
            '
            'TextBox5
            '
            Me.TextBox5.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.TextBox5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox5.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.TextBox5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox5.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.TextBox5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox5.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.TextBox5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox5.Height = 0.15625!
            Me.TextBox5.Left = 5.409583!
            Me.TextBox5.Name = "TextBox5"
            Me.TextBox5.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
            Me.TextBox5.Text = "Net Inflows"
            Me.TextBox5.Top = 0.6874999!
            Me.TextBox5.Width = 1.0!
            '
            'PageFooter
            '
            Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPageNumber, Me.txtPageCount, Me.Label18, Me.Label19, Me.txtDatePrinted})
            Me.PageFooter.Height = 0.2291667!
            Me.PageFooter.Name = "PageFooter"
            '
            'txtPageNumber
            '
            Me.txtPageNumber.Border.BottomColor = System.Drawing.Color.Black
            Me.txtPageNumber.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtPageNumber.Border.LeftColor = System.Drawing.Color.Black
            Me.txtPageNumber.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtPageNumber.Border.RightColor = System.Drawing.Color.Black
            Me.txtPageNumber.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtPageNumber.Border.TopColor = System.Drawing.Color.Black
            Me.txtPageNumber.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtPageNumber.Height = 0.125!
            Me.txtPageNumber.Left = 2.96875!
            Me.txtPageNumber.Name = "txtPageNumber"
            Me.txtPageNumber.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
            Me.txtPageNumber.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
            Me.txtPageNumber.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
            Me.txtPageNumber.Text = "#"
            Me.txtPageNumber.Top = 0.0625!
            Me.txtPageNumber.Width = 0.40625!
            '
            'txtPageCount
            '
            Me.txtPageCount.Border.BottomColor = System.Drawing.Color.Black
            Me.txtPageCount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtPageCount.Border.LeftColor = System.Drawing.Color.Black
            Me.txtPageCount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtPageCount.Border.RightColor = System.Drawing.Color.Black
            Me.txtPageCount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtPageCount.Border.TopColor = System.Drawing.Color.Black
            Me.txtPageCount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtPageCount.Height = 0.125!
            Me.txtPageCount.Left = 3.6875!
            Me.txtPageCount.Name = "txtPageCount"
            Me.txtPageCount.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
            Me.txtPageCount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
            Me.txtPageCount.Text = "m"
            Me.txtPageCount.Top = 0.0625!
            Me.txtPageCount.Width = 0.9375!
            '
            'Label18
            '
            Me.Label18.Border.BottomColor = System.Drawing.Color.Black
            Me.Label18.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label18.Border.LeftColor = System.Drawing.Color.Black
            Me.Label18.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label18.Border.RightColor = System.Drawing.Color.Black
            Me.Label18.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label18.Border.TopColor = System.Drawing.Color.Black
            Me.Label18.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label18.Height = 0.125!
            Me.Label18.HyperLink = Nothing
            Me.Label18.Left = 2.5625!
            Me.Label18.Name = "Label18"
            Me.Label18.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
            Me.Label18.Text = "Page:"
            Me.Label18.Top = 0.0625!
            Me.Label18.Width = 0.375!
            '
            'Label19
            '
            Me.Label19.Border.BottomColor = System.Drawing.Color.Black
            Me.Label19.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label19.Border.LeftColor = System.Drawing.Color.Black
            Me.Label19.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label19.Border.RightColor = System.Drawing.Color.Black
            Me.Label19.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label19.Border.TopColor = System.Drawing.Color.Black
            Me.Label19.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label19.Height = 0.125!
            Me.Label19.HyperLink = Nothing
            Me.Label19.Left = 3.4375!
            Me.Label19.Name = "Label19"
            Me.Label19.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
            Me.Label19.Text = "Of"
            Me.Label19.Top = 0.0625!
            Me.Label19.Width = 0.1875!
            '
            'txtDatePrinted
            '
            Me.txtDatePrinted.Border.BottomColor = System.Drawing.Color.Black
            Me.txtDatePrinted.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtDatePrinted.Border.LeftColor = System.Drawing.Color.Black
            Me.txtDatePrinted.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtDatePrinted.Border.RightColor = System.Drawing.Color.Black
            Me.txtDatePrinted.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtDatePrinted.Border.TopColor = System.Drawing.Color.Black
            Me.txtDatePrinted.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtDatePrinted.Height = 0.125!
            Me.txtDatePrinted.Left = 5.010417!
            Me.txtDatePrinted.Name = "txtDatePrinted"
            Me.txtDatePrinted.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
            Me.txtDatePrinted.Text = Nothing
            Me.txtDatePrinted.Top = 0.05208333!
            Me.txtDatePrinted.Width = 2.1875!
            '
            'GroupHeader1
            '
            Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtBeginPeriod, Me.dBalanceBeginPeriod, Me.dARBeginPeriod, Me.dAPBeginPeriod, Me.dBankBeginPeriod, Me.Line4})
            Me.GroupHeader1.DataField = "Type"
            Me.GroupHeader1.Height = 0.2076389!
            Me.GroupHeader1.Name = "GroupHeader1"
            '
            'txtBeginPeriod
            '
            Me.txtBeginPeriod.Border.BottomColor = System.Drawing.Color.Black
            Me.txtBeginPeriod.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtBeginPeriod.Border.LeftColor = System.Drawing.Color.Black
            Me.txtBeginPeriod.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtBeginPeriod.Border.RightColor = System.Drawing.Color.Black
            Me.txtBeginPeriod.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtBeginPeriod.Border.TopColor = System.Drawing.Color.Black
            Me.txtBeginPeriod.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtBeginPeriod.Height = 0.15625!
            Me.txtBeginPeriod.Left = 0!
            Me.txtBeginPeriod.Name = "txtBeginPeriod"
            Me.txtBeginPeriod.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 7pt; vertical-a" &
    "lign: middle; "
            Me.txtBeginPeriod.Text = "Beginning Balance"
            Me.txtBeginPeriod.Top = 2.04891E-08!
            Me.txtBeginPeriod.Width = 2.361111!
            '
            'dBalanceBeginPeriod
            '
            Me.dBalanceBeginPeriod.Border.BottomColor = System.Drawing.Color.Black
            Me.dBalanceBeginPeriod.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dBalanceBeginPeriod.Border.LeftColor = System.Drawing.Color.Black
            Me.dBalanceBeginPeriod.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dBalanceBeginPeriod.Border.RightColor = System.Drawing.Color.Black
            Me.dBalanceBeginPeriod.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dBalanceBeginPeriod.Border.TopColor = System.Drawing.Color.Black
            Me.dBalanceBeginPeriod.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dBalanceBeginPeriod.Height = 0.15625!
            Me.dBalanceBeginPeriod.Left = 6.409583!
            Me.dBalanceBeginPeriod.Name = "dBalanceBeginPeriod"
            Me.dBalanceBeginPeriod.OutputFormat = resources.GetString("dBalanceBeginPeriod.OutputFormat")
            Me.dBalanceBeginPeriod.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 7pt; "
            Me.dBalanceBeginPeriod.Text = Nothing
            Me.dBalanceBeginPeriod.Top = 0!
            Me.dBalanceBeginPeriod.Width = 1.0!
            '
            'dARBeginPeriod
            '
            Me.dARBeginPeriod.Border.BottomColor = System.Drawing.Color.Black
            Me.dARBeginPeriod.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dARBeginPeriod.Border.LeftColor = System.Drawing.Color.Black
            Me.dARBeginPeriod.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dARBeginPeriod.Border.RightColor = System.Drawing.Color.Black
            Me.dARBeginPeriod.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dARBeginPeriod.Border.TopColor = System.Drawing.Color.Black
            Me.dARBeginPeriod.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dARBeginPeriod.Height = 0.15625!
            Me.dARBeginPeriod.Left = 2.409583!
            Me.dARBeginPeriod.Name = "dARBeginPeriod"
            Me.dARBeginPeriod.OutputFormat = resources.GetString("dARBeginPeriod.OutputFormat")
            Me.dARBeginPeriod.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 7pt; "
            Me.dARBeginPeriod.Text = Nothing
            Me.dARBeginPeriod.Top = 0!
            Me.dARBeginPeriod.Width = 1.0!
            '
            'dAPBeginPeriod
            '
            Me.dAPBeginPeriod.Border.BottomColor = System.Drawing.Color.Black
            Me.dAPBeginPeriod.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dAPBeginPeriod.Border.LeftColor = System.Drawing.Color.Black
            Me.dAPBeginPeriod.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dAPBeginPeriod.Border.RightColor = System.Drawing.Color.Black
            Me.dAPBeginPeriod.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dAPBeginPeriod.Border.TopColor = System.Drawing.Color.Black
            Me.dAPBeginPeriod.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dAPBeginPeriod.Height = 0.15625!
            Me.dAPBeginPeriod.Left = 3.409583!
            Me.dAPBeginPeriod.Name = "dAPBeginPeriod"
            Me.dAPBeginPeriod.OutputFormat = resources.GetString("dAPBeginPeriod.OutputFormat")
            Me.dAPBeginPeriod.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 7pt; "
            Me.dAPBeginPeriod.Text = Nothing
            Me.dAPBeginPeriod.Top = 0!
            Me.dAPBeginPeriod.Width = 1.0!
            '
            'dBankBeginPeriod
            '
            Me.dBankBeginPeriod.Border.BottomColor = System.Drawing.Color.Black
            Me.dBankBeginPeriod.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dBankBeginPeriod.Border.LeftColor = System.Drawing.Color.Black
            Me.dBankBeginPeriod.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dBankBeginPeriod.Border.RightColor = System.Drawing.Color.Black
            Me.dBankBeginPeriod.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dBankBeginPeriod.Border.TopColor = System.Drawing.Color.Black
            Me.dBankBeginPeriod.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dBankBeginPeriod.Height = 0.15625!
            Me.dBankBeginPeriod.Left = 4.409583!
            Me.dBankBeginPeriod.Name = "dBankBeginPeriod"
            Me.dBankBeginPeriod.OutputFormat = resources.GetString("dBankBeginPeriod.OutputFormat")
            Me.dBankBeginPeriod.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 7pt; "
            Me.dBankBeginPeriod.Text = Nothing
            Me.dBankBeginPeriod.Top = 0!
            Me.dBankBeginPeriod.Width = 1.0!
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
            Me.Line4.Height = 0.0104167!
            Me.Line4.Left = 0.0!
            Me.Line4.LineColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer))
            Me.Line4.LineWeight = 1.0!
            Me.Line4.Name = "Line4"
            Me.Line4.Top = 0.1833333!
            Me.Line4.Width = 9.9125!
            Me.Line4.X1 = 0.0!
            Me.Line4.X2 = 9.9125!
            Me.Line4.Y1 = 0.1833333!
            Me.Line4.Y2 = 0.19375!
            '
            'GroupFooter1
            '
            Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPeriodSubtotal, Me.dARSubtotal, Me.dAPSubtotal, Me.dBankSubtotal, Me.dNetSubtotal, Me.Line3})
            Me.GroupFooter1.Height = 0.2291667!
            Me.GroupFooter1.Name = "GroupFooter1"
            '
            'txtPeriodSubtotal
            '
            Me.txtPeriodSubtotal.Border.BottomColor = System.Drawing.Color.Black
            Me.txtPeriodSubtotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtPeriodSubtotal.Border.LeftColor = System.Drawing.Color.Black
            Me.txtPeriodSubtotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtPeriodSubtotal.Border.RightColor = System.Drawing.Color.Black
            Me.txtPeriodSubtotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtPeriodSubtotal.Border.TopColor = System.Drawing.Color.Black
            Me.txtPeriodSubtotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtPeriodSubtotal.Height = 0.15625!
            Me.txtPeriodSubtotal.Left = 0.1666667!
            Me.txtPeriodSubtotal.Name = "txtPeriodSubtotal"
            Me.txtPeriodSubtotal.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 7pt; vertical-a" &
    "lign: middle; "
            Me.txtPeriodSubtotal.Text = "Subtotal"
            Me.txtPeriodSubtotal.Top = 0.01041669!
            Me.txtPeriodSubtotal.Width = 2.236111!
            '
            'dARSubtotal
            '
            Me.dARSubtotal.Border.BottomColor = System.Drawing.Color.Black
            Me.dARSubtotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dARSubtotal.Border.LeftColor = System.Drawing.Color.Black
            Me.dARSubtotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dARSubtotal.Border.RightColor = System.Drawing.Color.Black
            Me.dARSubtotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dARSubtotal.Border.TopColor = System.Drawing.Color.Black
            Me.dARSubtotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dARSubtotal.DataField = "AR"
            Me.dARSubtotal.Height = 0.1666667!
            Me.dARSubtotal.Left = 2.409583!
            Me.dARSubtotal.Name = "dARSubtotal"
            Me.dARSubtotal.OutputFormat = resources.GetString("dARSubtotal.OutputFormat")
            Me.dARSubtotal.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 7pt; "
            Me.dARSubtotal.SummaryGroup = "GroupHeader1"
            Me.dARSubtotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.dARSubtotal.Text = Nothing
            Me.dARSubtotal.Top = 0!
            Me.dARSubtotal.Width = 1.0!
            '
            'dAPSubtotal
            '
            Me.dAPSubtotal.Border.BottomColor = System.Drawing.Color.Black
            Me.dAPSubtotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dAPSubtotal.Border.LeftColor = System.Drawing.Color.Black
            Me.dAPSubtotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dAPSubtotal.Border.RightColor = System.Drawing.Color.Black
            Me.dAPSubtotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dAPSubtotal.Border.TopColor = System.Drawing.Color.Black
            Me.dAPSubtotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dAPSubtotal.DataField = "AP"
            Me.dAPSubtotal.Height = 0.1666667!
            Me.dAPSubtotal.Left = 3.409583!
            Me.dAPSubtotal.Name = "dAPSubtotal"
            Me.dAPSubtotal.OutputFormat = resources.GetString("dAPSubtotal.OutputFormat")
            Me.dAPSubtotal.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 7pt; "
            Me.dAPSubtotal.SummaryGroup = "GroupHeader1"
            Me.dAPSubtotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.dAPSubtotal.Text = Nothing
            Me.dAPSubtotal.Top = 0!
            Me.dAPSubtotal.Width = 1.0!
            '
            'dBankSubtotal
            '
            Me.dBankSubtotal.Border.BottomColor = System.Drawing.Color.Black
            Me.dBankSubtotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dBankSubtotal.Border.LeftColor = System.Drawing.Color.Black
            Me.dBankSubtotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dBankSubtotal.Border.RightColor = System.Drawing.Color.Black
            Me.dBankSubtotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dBankSubtotal.Border.TopColor = System.Drawing.Color.Black
            Me.dBankSubtotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dBankSubtotal.DataField = "Bank"
            Me.dBankSubtotal.Height = 0.1666667!
            Me.dBankSubtotal.Left = 4.409583!
            Me.dBankSubtotal.Name = "dBankSubtotal"
            Me.dBankSubtotal.OutputFormat = resources.GetString("dBankSubtotal.OutputFormat")
            Me.dBankSubtotal.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 7pt; "
            Me.dBankSubtotal.SummaryGroup = "GroupHeader1"
            Me.dBankSubtotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.dBankSubtotal.Text = Nothing
            Me.dBankSubtotal.Top = 0!
            Me.dBankSubtotal.Width = 1.0!
            '
            'dNetSubtotal
            '
            Me.dNetSubtotal.Border.BottomColor = System.Drawing.Color.Black
            Me.dNetSubtotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dNetSubtotal.Border.LeftColor = System.Drawing.Color.Black
            Me.dNetSubtotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dNetSubtotal.Border.RightColor = System.Drawing.Color.Black
            Me.dNetSubtotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dNetSubtotal.Border.TopColor = System.Drawing.Color.Black
            Me.dNetSubtotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.dNetSubtotal.DataField = "Net"
            Me.dNetSubtotal.Height = 0.1666667!
            Me.dNetSubtotal.Left = 5.409583!
            Me.dNetSubtotal.Name = "dNetSubtotal"
            Me.dNetSubtotal.OutputFormat = resources.GetString("dNetSubtotal.OutputFormat")
            Me.dNetSubtotal.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 7pt; "
            Me.dNetSubtotal.SummaryGroup = "GroupHeader1"
            Me.dNetSubtotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.dNetSubtotal.Text = Nothing
            Me.dNetSubtotal.Top = 0!
            Me.dNetSubtotal.Width = 1.0!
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
            Me.Line3.Left = 0.1729166!
            Me.Line3.LineColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer))
            Me.Line3.LineWeight = 1.0!
            Me.Line3.Name = "Line3"
            Me.Line3.Top = 0.2041667!
            Me.Line3.Width = 9.770834!
            Me.Line3.X1 = 0.1729166!
            Me.Line3.X2 = 9.94375!
            Me.Line3.Y1 = 0.2041667!
            Me.Line3.Y2 = 0.2041667!
            '
            'rptCashProjection
            '
            Me.MasterReport = False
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
            Me.Sections.Add(Me.GroupHeader1)
            Me.Sections.Add(Me.Detail)
            Me.Sections.Add(Me.GroupFooter1)
            Me.Sections.Add(Me.PageFooter)
            Me.Sections.Add(Me.ReportFooter)
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font" &
            "-size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold" &
            "; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font" &
            "-size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
            CType(Me.dBalance, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtPeriod, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dAR, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dAP, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dBank, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dNet, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtEndPeriod, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dBalanceEndPeriod, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dAREndPeriod, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dAPEndPeriod, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dBankEndPeriod, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label6, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field12, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field13, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field14, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtBeginPeriod, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dBalanceBeginPeriod, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dARBeginPeriod, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dAPBeginPeriod, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dBankBeginPeriod, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtPeriodSubtotal, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dARSubtotal, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dAPSubtotal, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dBankSubtotal, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.dNetSubtotal, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    ''' <summary>
    ''' The begin and end rows are formatted once here with 2 decimals, because no data field feeds
    ''' them.
    ''' </summary>
    Private Sub rptCashProjection_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart
      ' These boxes have no DataField, so the text set here is the only value they show, and every
      ' group header repeats the same four figures.
      dARBeginPeriod.Text = m.FormatNumber(mdARBeginPeriod, culture, 2)
      dAPBeginPeriod.Text = m.FormatNumber(mdAPBeginPeriod, culture, 2)
      dBankBeginPeriod.Text = m.FormatNumber(mdBankBeginPeriod, culture, 2)
      dBalanceBeginPeriod.Text = m.FormatNumber(mdBalanceBeginPeriod, culture, 2)

      ' These fill the report footer boxes, which print once at the end of the report.
      dAREndPeriod.Text = m.FormatNumber(mdAREndPeriod, culture, 2)
      dAPEndPeriod.Text = m.FormatNumber(mdAPEndPeriod, culture, 2)
      dBankEndPeriod.Text = m.FormatNumber(mdBankEndPeriod, culture, 2)
      dBalanceEndPeriod.Text = m.FormatNumber(mdBalanceEndPeriod, culture, 2)
    End Sub

    ''' <summary>
    ''' Runs for each detail row before it prints and reads that row's fields.
    ''' </summary>
    Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format
      ' For example, miGroupBy 1 shows only the start date, while 2 or 3 shows "start - end" built
      ' from StartDate and EndDate.
      Select Case miGroupBy
        Case 1
          ' A null StartDate prints as the current date, not blank.
          txtPeriod.Text = m.FormatDate(m.OverrideNull(Me.Fields("StartDate").Value, Now), culture, 0)
        Case 2
          ' Cases 2 and 3 produce the same range text; a null EndDate also becomes the current
          ' date.
          txtPeriod.Text = m.FormatDate(m.OverrideNull(Me.Fields("StartDate").Value, Now), culture, 0) & " - " & m.FormatDate(m.OverrideNull(Me.Fields("EndDate").Value, Now), culture, 0)
        Case 3
          txtPeriod.Text = m.FormatDate(m.OverrideNull(Me.Fields("StartDate").Value, Now), culture, 0) & " - " & m.FormatDate(m.OverrideNull(Me.Fields("EndDate").Value, Now), culture, 0)
      End Select
    End Sub

  End Class
End Namespace
