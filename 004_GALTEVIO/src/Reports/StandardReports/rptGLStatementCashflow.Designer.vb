Namespace Reports.StandardReports
Partial Class rptGLStatementCashflow
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents MajorGroupHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    Private WithEvents MajorGroupFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Public conditions As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private lblAccount As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private lblAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private lblNetIncome As GrapeCity.ActiveReports.SectionReportModel.Label
  Public txtMajorHeaderLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Public txtNetIncome As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private lblAdjustments As GrapeCity.ActiveReports.SectionReportModel.Label
  Private txtAccountName As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private txtPeriodAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private txtMajorPeriodAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private lblMajorGroupFooter As GrapeCity.ActiveReports.SectionReportModel.Label
  Private Label18 As GrapeCity.ActiveReports.SectionReportModel.Label
  Private txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private Label19 As GrapeCity.ActiveReports.SectionReportModel.Label
  Private lblCashBegin As GrapeCity.ActiveReports.SectionReportModel.Label
  Private lblCashEnd As GrapeCity.ActiveReports.SectionReportModel.Label
  Public txtCashBegin As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Public txtCashEnd As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private lblNetCash As GrapeCity.ActiveReports.SectionReportModel.Label
  Private TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private txtNetCash As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptGLStatementCashflow))
    Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
    Me.txtAccountName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtPeriodAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
    Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
    Me.lblCashBegin = New GrapeCity.ActiveReports.SectionReportModel.Label()
    Me.lblCashEnd = New GrapeCity.ActiveReports.SectionReportModel.Label()
    Me.txtCashBegin = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtCashEnd = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.lblNetCash = New GrapeCity.ActiveReports.SectionReportModel.Label()
    Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtNetCash = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
    Me.conditions = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.lblAccount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.lblAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
    Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label()
    Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label()
    Me.MajorGroupHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
    Me.lblNetIncome = New GrapeCity.ActiveReports.SectionReportModel.Label()
    Me.txtMajorHeaderLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtNetIncome = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.lblAdjustments = New GrapeCity.ActiveReports.SectionReportModel.Label()
    Me.MajorGroupFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
    Me.txtMajorPeriodAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.lblMajorGroupFooter = New GrapeCity.ActiveReports.SectionReportModel.Label()
    CType(Me.txtAccountName, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtPeriodAmount, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.lblCashBegin, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.lblCashEnd, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtCashBegin, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtCashEnd, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.lblNetCash, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtNetCash, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.conditions, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.lblAccount, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.lblAmount, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.lblNetIncome, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtMajorHeaderLabel, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtNetIncome, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.lblAdjustments, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtMajorPeriodAmount, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.lblMajorGroupFooter, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
    '
    'Detail
    '
    Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtAccountName, Me.txtPeriodAmount})
    Me.Detail.Height = 0.15625!
    Me.Detail.Name = "Detail"
    '
    'txtAccountName
    '
    Me.txtAccountName.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
    Me.txtAccountName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtAccountName.Height = 0.125!
    Me.txtAccountName.Left = 0.125!
    Me.txtAccountName.Name = "txtAccountName"
    Me.txtAccountName.Style = "font-size: 7pt; text-align: left; vertical-align: middle; white-space: nowrap; dd" &
    "o-char-set: 1"
    Me.txtAccountName.Text = Nothing
    Me.txtAccountName.Top = 0.0!
    Me.txtAccountName.Width = 5.25!
    '
    'txtPeriodAmount
    '
    Me.txtPeriodAmount.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
    Me.txtPeriodAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtPeriodAmount.DataField = "PeriodAmount"
    Me.txtPeriodAmount.Height = 0.125!
    Me.txtPeriodAmount.Left = 5.8125!
    Me.txtPeriodAmount.Name = "txtPeriodAmount"
    Me.txtPeriodAmount.OutputFormat = resources.GetString("txtPeriodAmount.OutputFormat")
    Me.txtPeriodAmount.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.txtPeriodAmount.Text = Nothing
    Me.txtPeriodAmount.Top = 0.0!
    Me.txtPeriodAmount.Width = 1.21875!
    '
    'ReportHeader
    '
    Me.ReportHeader.Height = 0.0!
    Me.ReportHeader.Name = "ReportHeader"
    '
    'ReportFooter
    '
    Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblCashBegin, Me.lblCashEnd, Me.txtCashBegin, Me.txtCashEnd, Me.lblNetCash, Me.TextBox1, Me.txtNetCash})
    Me.ReportFooter.Height = 1.072222!
    Me.ReportFooter.Name = "ReportFooter"
    '
    'lblCashBegin
    '
    Me.lblCashBegin.Height = 0.1875!
    Me.lblCashBegin.HyperLink = Nothing
    Me.lblCashBegin.Left = 0.0!
    Me.lblCashBegin.Name = "lblCashBegin"
    Me.lblCashBegin.Style = "font-size: 8.25pt; font-weight: bold"
    Me.lblCashBegin.Text = "Cash at beginning of period"
    Me.lblCashBegin.Top = 0.375!
    Me.lblCashBegin.Width = 1.75!
    '
    'lblCashEnd
    '
    Me.lblCashEnd.Height = 0.2!
    Me.lblCashEnd.HyperLink = Nothing
    Me.lblCashEnd.Left = 0.0!
    Me.lblCashEnd.Name = "lblCashEnd"
    Me.lblCashEnd.Style = "font-size: 8.25pt; font-weight: bold"
    Me.lblCashEnd.Text = "Cash at end of period"
    Me.lblCashEnd.Top = 0.6145833!
    Me.lblCashEnd.Width = 1.75!
    '
    'txtCashBegin
    '
    Me.txtCashBegin.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
    Me.txtCashBegin.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtCashBegin.Height = 0.125!
    Me.txtCashBegin.Left = 5.813001!
    Me.txtCashBegin.Name = "txtCashBegin"
    Me.txtCashBegin.OutputFormat = resources.GetString("txtCashBegin.OutputFormat")
    Me.txtCashBegin.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.txtCashBegin.Text = Nothing
    Me.txtCashBegin.Top = 0.375!
    Me.txtCashBegin.Width = 1.219!
    '
    'txtCashEnd
    '
    Me.txtCashEnd.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
    Me.txtCashEnd.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtCashEnd.Height = 0.125!
    Me.txtCashEnd.Left = 5.813001!
    Me.txtCashEnd.Name = "txtCashEnd"
    Me.txtCashEnd.OutputFormat = resources.GetString("txtCashEnd.OutputFormat")
    Me.txtCashEnd.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
    Me.txtCashEnd.Text = Nothing
    Me.txtCashEnd.Top = 0.625!
    Me.txtCashEnd.Width = 1.219!
    '
    'lblNetCash
    '
    Me.lblNetCash.Height = 0.2!
    Me.lblNetCash.HyperLink = Nothing
    Me.lblNetCash.Left = 0.0!
    Me.lblNetCash.Name = "lblNetCash"
    Me.lblNetCash.Style = "font-size: 8.25pt; font-weight: bold"
    Me.lblNetCash.Text = "Net cash increase or decrease for period"
    Me.lblNetCash.Top = 0.1458333!
    Me.lblNetCash.Width = 2.375!
    '
    'TextBox1
    '
    Me.TextBox1.Height = 0.2!
    Me.TextBox1.Left = 9.3125!
    Me.TextBox1.Name = "TextBox1"
    Me.TextBox1.OutputFormat = resources.GetString("TextBox1.OutputFormat")
    Me.TextBox1.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
    Me.TextBox1.Text = "TextBox1"
    Me.TextBox1.Top = 3.802083!
    Me.TextBox1.Visible = False
    Me.TextBox1.Width = 1.25!
    '
    'txtNetCash
    '
    Me.txtNetCash.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
    Me.txtNetCash.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtNetCash.Height = 0.125!
    Me.txtNetCash.Left = 5.813001!
    Me.txtNetCash.Name = "txtNetCash"
    Me.txtNetCash.OutputFormat = resources.GetString("txtNetCash.OutputFormat")
    Me.txtNetCash.Style = "font-size: 7pt; font-weight: normal; text-align: right; ddo-char-set: 1"
    Me.txtNetCash.Text = Nothing
    Me.txtNetCash.Top = 0.1875!
    Me.txtNetCash.Width = 1.219!
    '
    'PageHeader
    '
    Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.conditions, Me.lblAccount, Me.lblAmount})
    Me.PageHeader.Height = 0.4083337!
    Me.PageHeader.Name = "PageHeader"
    '
    'conditions
    '
    Me.conditions.CanShrink = True
    Me.conditions.Height = 0.125!
    Me.conditions.Left = 0.016!
    Me.conditions.Name = "conditions"
    Me.conditions.Style = "font-size: 7pt; font-weight: bold; text-align: left; ddo-char-set: 1"
    Me.conditions.Tag = "heading"
    Me.conditions.Text = Nothing
    Me.conditions.Top = 0.0!
    Me.conditions.Width = 7.484375!
    '
    'lblAccount
    '
    Me.lblAccount.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.lblAccount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblAccount.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.lblAccount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblAccount.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.lblAccount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblAccount.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.lblAccount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblAccount.Height = 0.15625!
    Me.lblAccount.Left = 0.0!
    Me.lblAccount.Name = "lblAccount"
    Me.lblAccount.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
    Me.lblAccount.Tag = "heading"
    Me.lblAccount.Text = "Account"
    Me.lblAccount.Top = 0.221!
    Me.lblAccount.Width = 5.375!
    '
    'lblAmount
    '
    Me.lblAmount.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.lblAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblAmount.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.lblAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblAmount.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.lblAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblAmount.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.lblAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.lblAmount.Height = 0.15625!
    Me.lblAmount.Left = 5.8125!
    Me.lblAmount.Name = "lblAmount"
    Me.lblAmount.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
    Me.lblAmount.Tag = "heading"
    Me.lblAmount.Text = "Amount"
    Me.lblAmount.Top = 0.221!
    Me.lblAmount.Width = 1.21875!
    '
    'PageFooter
    '
    Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label18, Me.txtPageNumber, Me.txtPageCount, Me.txtDatePrinted, Me.Label19})
    Me.PageFooter.Height = 0.2388889!
    Me.PageFooter.Name = "PageFooter"
    '
    'Label18
    '
    Me.Label18.Height = 0.125!
    Me.Label18.HyperLink = Nothing
    Me.Label18.Left = 2.875!
    Me.Label18.Name = "Label18"
    Me.Label18.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.Label18.Text = "Page:"
    Me.Label18.Top = 0.0!
    Me.Label18.Width = 0.375!
    '
    'txtPageNumber
    '
    Me.txtPageNumber.Height = 0.125!
    Me.txtPageNumber.Left = 3.28125!
    Me.txtPageNumber.Name = "txtPageNumber"
    Me.txtPageNumber.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.txtPageNumber.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
    Me.txtPageNumber.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
    Me.txtPageNumber.Text = "#"
    Me.txtPageNumber.Top = 0.0!
    Me.txtPageNumber.Width = 0.40625!
    '
    'txtPageCount
    '
    Me.txtPageCount.Height = 0.125!
    Me.txtPageCount.Left = 4.0!
    Me.txtPageCount.Name = "txtPageCount"
    Me.txtPageCount.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
    Me.txtPageCount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
    Me.txtPageCount.Text = "m"
    Me.txtPageCount.Top = 0.0!
    Me.txtPageCount.Width = 0.9375!
    '
    'txtDatePrinted
    '
    Me.txtDatePrinted.Height = 0.125!
    Me.txtDatePrinted.Left = 5.0!
    Me.txtDatePrinted.Name = "txtDatePrinted"
    Me.txtDatePrinted.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.txtDatePrinted.Text = Nothing
    Me.txtDatePrinted.Top = 0.0!
    Me.txtDatePrinted.Width = 2.1875!
    '
    'Label19
    '
    Me.Label19.Height = 0.125!
    Me.Label19.HyperLink = Nothing
    Me.Label19.Left = 3.75!
    Me.Label19.Name = "Label19"
    Me.Label19.Style = "font-size: 7pt; ddo-char-set: 1"
    Me.Label19.Text = "Of"
    Me.Label19.Top = 0.0!
    Me.Label19.Width = 0.1875!
    '
    'MajorGroupHeader
    '
    Me.MajorGroupHeader.CanShrink = True
    Me.MajorGroupHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblNetIncome, Me.txtMajorHeaderLabel, Me.txtNetIncome, Me.lblAdjustments})
    Me.MajorGroupHeader.DataField = "MajorGroup"
    Me.MajorGroupHeader.Height = 0.7069445!
    Me.MajorGroupHeader.Name = "MajorGroupHeader"
    '
    'lblNetIncome
    '
    Me.lblNetIncome.Height = 0.2!
    Me.lblNetIncome.HyperLink = Nothing
    Me.lblNetIncome.Left = 0.0!
    Me.lblNetIncome.Name = "lblNetIncome"
    Me.lblNetIncome.Style = "font-size: 8.25pt; font-weight: bold"
    Me.lblNetIncome.Text = "Net Income"
    Me.lblNetIncome.Top = 0.1875!
    Me.lblNetIncome.Width = 5.1875!
    '
    'txtMajorHeaderLabel
    '
    Me.txtMajorHeaderLabel.Height = 0.15625!
    Me.txtMajorHeaderLabel.Left = 0.0!
    Me.txtMajorHeaderLabel.Name = "txtMajorHeaderLabel"
    Me.txtMajorHeaderLabel.Style = "font-weight: bold"
    Me.txtMajorHeaderLabel.Text = Nothing
    Me.txtMajorHeaderLabel.Top = 0.0!
    Me.txtMajorHeaderLabel.Width = 3.578125!
    '
    'txtNetIncome
    '
    Me.txtNetIncome.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
    Me.txtNetIncome.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtNetIncome.Height = 0.125!
    Me.txtNetIncome.Left = 5.8125!
    Me.txtNetIncome.Name = "txtNetIncome"
    Me.txtNetIncome.OutputFormat = resources.GetString("txtNetIncome.OutputFormat")
    Me.txtNetIncome.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.txtNetIncome.Text = Nothing
    Me.txtNetIncome.Top = 0.1875!
    Me.txtNetIncome.Width = 1.219!
    '
    'lblAdjustments
    '
    Me.lblAdjustments.Height = 0.2!
    Me.lblAdjustments.HyperLink = Nothing
    Me.lblAdjustments.Left = 0.0!
    Me.lblAdjustments.Name = "lblAdjustments"
    Me.lblAdjustments.Style = "font-size: 8.25pt; font-weight: bold"
    Me.lblAdjustments.Text = "Adjustments to reconcile Net Income to cash provided by operations:"
    Me.lblAdjustments.Top = 0.4375!
    Me.lblAdjustments.Width = 5.1875!
    '
    'MajorGroupFooter
    '
    Me.MajorGroupFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtMajorPeriodAmount, Me.lblMajorGroupFooter})
    Me.MajorGroupFooter.Height = 0.2597222!
    Me.MajorGroupFooter.Name = "MajorGroupFooter"
    '
    'txtMajorPeriodAmount
    '
    Me.txtMajorPeriodAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtMajorPeriodAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtMajorPeriodAmount.Height = 0.15625!
    Me.txtMajorPeriodAmount.Left = 5.8125!
    Me.txtMajorPeriodAmount.Name = "txtMajorPeriodAmount"
    Me.txtMajorPeriodAmount.OutputFormat = resources.GetString("txtMajorPeriodAmount.OutputFormat")
    Me.txtMajorPeriodAmount.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
    Me.txtMajorPeriodAmount.Text = Nothing
    Me.txtMajorPeriodAmount.Top = 0.0625!
    Me.txtMajorPeriodAmount.Width = 1.21875!
    '
    'lblMajorGroupFooter
    '
    Me.lblMajorGroupFooter.Height = 0.2!
    Me.lblMajorGroupFooter.HyperLink = Nothing
    Me.lblMajorGroupFooter.Left = 0.0!
    Me.lblMajorGroupFooter.Name = "lblMajorGroupFooter"
    Me.lblMajorGroupFooter.Style = "font-size: 8.25pt; font-weight: bold"
    Me.lblMajorGroupFooter.Text = ""
    Me.lblMajorGroupFooter.Top = 0.0625!
    Me.lblMajorGroupFooter.Width = 5.375!
    '
    'rptGLStatementCashflow
    '
    Me.MasterReport = False
    Me.PageSettings.Margins.Bottom = 0.5!
    Me.PageSettings.Margins.Left = 0.5!
    Me.PageSettings.Margins.Right = 0.5!
    Me.PageSettings.Margins.Top = 0.5!
    Me.PageSettings.PaperHeight = 11.0!
    Me.PageSettings.PaperWidth = 8.5!
    Me.PrintWidth = 7.500375!
    Me.Sections.Add(Me.ReportHeader)
    Me.Sections.Add(Me.PageHeader)
    Me.Sections.Add(Me.MajorGroupHeader)
    Me.Sections.Add(Me.Detail)
    Me.Sections.Add(Me.MajorGroupFooter)
    Me.Sections.Add(Me.PageFooter)
    Me.Sections.Add(Me.ReportFooter)
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" &
                "size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; " &
                "font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" &
                "size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
    CType(Me.txtAccountName, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtPeriodAmount, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.lblCashBegin, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.lblCashEnd, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtCashBegin, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtCashEnd, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.lblNetCash, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtNetCash, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.conditions, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.lblAccount, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.lblAmount, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.lblNetIncome, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtMajorHeaderLabel, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtNetIncome, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.lblAdjustments, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtMajorPeriodAmount, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.lblMajorGroupFooter, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

  End Sub
End Class
End Namespace
