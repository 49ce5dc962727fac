Namespace Reports.StandardReports
Partial Public Class rptGLAccountRec
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

	Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
	Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
	Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
	Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
	Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource
    Private Label41 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtAccountNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label42 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Field54 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label43 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Field58 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label44 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtBeginningBal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label46 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtSelectedTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label47 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtSelectedBalance As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label48 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtDifference As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private subIncreases As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Private subDecreases As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Private Label45 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label49 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtStatementBal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private StatusText As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtOtherIncrease As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtOtherDecrease As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label60 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label61 As GrapeCity.ActiveReports.SectionReportModel.Label

    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptGLAccountRec))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.Label41 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtAccountNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label42 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Field54 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label43 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Field58 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label44 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtBeginningBal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label46 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtSelectedTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label47 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtSelectedBalance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label48 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtDifference = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.subIncreases = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.subDecreases = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.Label45 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label49 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtStatementBal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.StatusText = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtOtherIncrease = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtOtherDecrease = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label60 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label61 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        CType(Me.Label41, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAccountNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label42, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field54, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label43, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field58, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label44, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBeginningBal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label46, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSelectedTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label47, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSelectedBalance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label48, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDifference, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label45, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label49, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtStatementBal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusText, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOtherIncrease, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOtherDecrease, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label60, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label61, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label41, Me.txtAccountNumber, Me.Label42, Me.Field54, Me.Label43, Me.Field58, Me.Label44, Me.txtBeginningBal, Me.Label46, Me.txtSelectedTotal, Me.Label47, Me.txtSelectedBalance, Me.Label48, Me.txtDifference, Me.subIncreases, Me.subDecreases, Me.Label45, Me.Label49, Me.txtStatementBal, Me.StatusText, Me.txtOtherIncrease, Me.txtOtherDecrease, Me.Label60, Me.Label61})
        Me.Detail.Height = 2.738889!
        Me.Detail.Name = "Detail"
        '
        'Label41
        '
        Me.Label41.Border.BottomColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label41.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label41.Border.LeftColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label41.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label41.Border.RightColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label41.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label41.Border.TopColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label41.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label41.Height = 0.15625!
        Me.Label41.HyperLink = Nothing
        Me.Label41.Left = 0.0625!
        Me.Label41.Name = "Label41"
        Me.Label41.Style = "ddo-char-set: 1; font-weight: bold; background-color: rgb(255,255,255); font-size: 8pt; "
        Me.Label41.Tag = "detail"
        Me.Label41.Text = "Account"
        Me.Label41.Top = 0.03125!
        Me.Label41.Width = 0.96875!
        '
        'txtAccountNumber
        '
        Me.txtAccountNumber.Border.BottomColor = System.Drawing.Color.Black
        Me.txtAccountNumber.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAccountNumber.Border.LeftColor = System.Drawing.Color.Black
        Me.txtAccountNumber.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAccountNumber.Border.RightColor = System.Drawing.Color.Black
        Me.txtAccountNumber.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAccountNumber.Border.TopColor = System.Drawing.Color.Black
        Me.txtAccountNumber.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtAccountNumber.Height = 0.15625!
        Me.txtAccountNumber.Left = 1.25!
        Me.txtAccountNumber.Name = "txtAccountNumber"
        Me.txtAccountNumber.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 8pt; "
        Me.txtAccountNumber.Tag = "detail"
        Me.txtAccountNumber.Text = Nothing
        Me.txtAccountNumber.Top = 0.03125!
        Me.txtAccountNumber.Width = 3.0625!
        '
        'Label42
        '
        Me.Label42.Border.BottomColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label42.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label42.Border.LeftColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label42.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label42.Border.RightColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label42.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label42.Border.TopColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label42.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label42.Height = 0.15625!
        Me.Label42.HyperLink = Nothing
        Me.Label42.Left = 0.0625!
        Me.Label42.Name = "Label42"
        Me.Label42.Style = "ddo-char-set: 1; font-weight: bold; background-color: rgb(255,255,255); font-size: 8pt; "
        Me.Label42.Tag = "detail"
        Me.Label42.Text = "Starting Date"
        Me.Label42.Top = 0.21875!
        Me.Label42.Width = 1.15625!
        '
        'Field54
        '
        Me.Field54.Border.BottomColor = System.Drawing.Color.Black
        Me.Field54.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field54.Border.LeftColor = System.Drawing.Color.Black
        Me.Field54.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field54.Border.RightColor = System.Drawing.Color.Black
        Me.Field54.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field54.Border.TopColor = System.Drawing.Color.Black
        Me.Field54.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field54.DataField = "StartDate"
        Me.Field54.Height = 0.15625!
        Me.Field54.Left = 1.25!
        Me.Field54.Name = "Field54"
        Me.Field54.OutputFormat = resources.GetString("Field54.OutputFormat")
        Me.Field54.Style = "ddo-char-set: 1; text-align: left; font-size: 8pt; "
        Me.Field54.Tag = "detail"
        Me.Field54.Text = Nothing
        Me.Field54.Top = 0.21875!
        Me.Field54.Width = 2.3125!
        '
        'Label43
        '
        Me.Label43.Border.BottomColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label43.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label43.Border.LeftColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label43.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label43.Border.RightColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label43.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label43.Border.TopColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label43.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label43.Height = 0.15625!
        Me.Label43.HyperLink = Nothing
        Me.Label43.Left = 0.0625!
        Me.Label43.Name = "Label43"
        Me.Label43.Style = "ddo-char-set: 1; font-weight: bold; background-color: rgb(255,255,255); font-size: 8pt; "
        Me.Label43.Tag = "detail"
        Me.Label43.Text = "Ending Date"
        Me.Label43.Top = 0.40625!
        Me.Label43.Width = 1.140625!
        '
        'Field58
        '
        Me.Field58.Border.BottomColor = System.Drawing.Color.Black
        Me.Field58.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field58.Border.LeftColor = System.Drawing.Color.Black
        Me.Field58.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field58.Border.RightColor = System.Drawing.Color.Black
        Me.Field58.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field58.Border.TopColor = System.Drawing.Color.Black
        Me.Field58.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field58.DataField = "EndDate"
        Me.Field58.Height = 0.15625!
        Me.Field58.Left = 1.25!
        Me.Field58.Name = "Field58"
        Me.Field58.OutputFormat = resources.GetString("Field58.OutputFormat")
        Me.Field58.Style = "ddo-char-set: 1; text-align: left; font-size: 8pt; "
        Me.Field58.Tag = "detail"
        Me.Field58.Text = Nothing
        Me.Field58.Top = 0.40625!
        Me.Field58.Width = 2.3125!
        '
        'Label44
        '
        Me.Label44.Border.BottomColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label44.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label44.Border.LeftColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label44.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label44.Border.RightColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label44.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label44.Border.TopColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label44.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label44.Height = 0.15625!
        Me.Label44.HyperLink = Nothing
        Me.Label44.Left = 0.0625!
        Me.Label44.Name = "Label44"
        Me.Label44.Style = "ddo-char-set: 1; font-weight: bold; background-color: rgb(255,255,255); font-size: 8pt; "
        Me.Label44.Tag = "detail"
        Me.Label44.Text = "Beginning Balance"
        Me.Label44.Top = 0.59375!
        Me.Label44.Width = 1.15625!
        '
        'txtBeginningBal
        '
        Me.txtBeginningBal.Border.BottomColor = System.Drawing.Color.Black
        Me.txtBeginningBal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtBeginningBal.Border.LeftColor = System.Drawing.Color.Black
        Me.txtBeginningBal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtBeginningBal.Border.RightColor = System.Drawing.Color.Black
        Me.txtBeginningBal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtBeginningBal.Border.TopColor = System.Drawing.Color.Black
        Me.txtBeginningBal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtBeginningBal.DataField = "StartBalance"
        Me.txtBeginningBal.Height = 0.15625!
        Me.txtBeginningBal.Left = 1.25!
        Me.txtBeginningBal.Name = "txtBeginningBal"
        Me.txtBeginningBal.OutputFormat = resources.GetString("txtBeginningBal.OutputFormat")
        Me.txtBeginningBal.Style = "ddo-char-set: 1; text-align: left; font-size: 8pt; "
        Me.txtBeginningBal.Tag = "detail"
        Me.txtBeginningBal.Text = Nothing
        Me.txtBeginningBal.Top = 0.59375!
        Me.txtBeginningBal.Width = 2.3125!
        '
        'Label46
        '
        Me.Label46.Border.BottomColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label46.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label46.Border.LeftColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label46.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label46.Border.RightColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label46.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label46.Border.TopColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label46.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label46.Height = 0.15625!
        Me.Label46.HyperLink = Nothing
        Me.Label46.Left = 0.0625!
        Me.Label46.Name = "Label46"
        Me.Label46.Style = "ddo-char-set: 1; font-weight: bold; background-color: rgb(255,255,255); font-size: 8pt; "
        Me.Label46.Tag = "detail"
        Me.Label46.Text = "Selected Total"
        Me.Label46.Top = 2.072917!
        Me.Label46.Width = 1.15625!
        '
        'txtSelectedTotal
        '
        Me.txtSelectedTotal.Border.BottomColor = System.Drawing.Color.Black
        Me.txtSelectedTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSelectedTotal.Border.LeftColor = System.Drawing.Color.Black
        Me.txtSelectedTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSelectedTotal.Border.RightColor = System.Drawing.Color.Black
        Me.txtSelectedTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSelectedTotal.Border.TopColor = System.Drawing.Color.Black
        Me.txtSelectedTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSelectedTotal.Height = 0.15625!
        Me.txtSelectedTotal.Left = 1.25!
        Me.txtSelectedTotal.Name = "txtSelectedTotal"
        Me.txtSelectedTotal.OutputFormat = resources.GetString("txtSelectedTotal.OutputFormat")
        Me.txtSelectedTotal.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtSelectedTotal.Tag = "detail"
        Me.txtSelectedTotal.Text = Nothing
        Me.txtSelectedTotal.Top = 2.072917!
        Me.txtSelectedTotal.Width = 1.375!
        '
        'Label47
        '
        Me.Label47.Border.BottomColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label47.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label47.Border.LeftColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label47.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label47.Border.RightColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label47.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label47.Border.TopColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label47.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label47.Height = 0.15625!
        Me.Label47.HyperLink = Nothing
        Me.Label47.Left = 0.0625!
        Me.Label47.Name = "Label47"
        Me.Label47.Style = "ddo-char-set: 1; font-weight: bold; background-color: rgb(255,255,255); font-size: 8pt; "
        Me.Label47.Tag = "detail"
        Me.Label47.Text = "Selected Balance"
        Me.Label47.Top = 2.260417!
        Me.Label47.Width = 1.15625!
        '
        'txtSelectedBalance
        '
        Me.txtSelectedBalance.Border.BottomColor = System.Drawing.Color.Black
        Me.txtSelectedBalance.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSelectedBalance.Border.LeftColor = System.Drawing.Color.Black
        Me.txtSelectedBalance.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSelectedBalance.Border.RightColor = System.Drawing.Color.Black
        Me.txtSelectedBalance.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSelectedBalance.Border.TopColor = System.Drawing.Color.Black
        Me.txtSelectedBalance.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtSelectedBalance.Height = 0.15625!
        Me.txtSelectedBalance.Left = 1.25!
        Me.txtSelectedBalance.Name = "txtSelectedBalance"
        Me.txtSelectedBalance.OutputFormat = resources.GetString("txtSelectedBalance.OutputFormat")
        Me.txtSelectedBalance.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtSelectedBalance.Tag = "detail"
        Me.txtSelectedBalance.Text = Nothing
        Me.txtSelectedBalance.Top = 2.260417!
        Me.txtSelectedBalance.Width = 1.375!
        '
        'Label48
        '
        Me.Label48.Border.BottomColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label48.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label48.Border.LeftColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label48.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label48.Border.RightColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label48.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label48.Border.TopColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label48.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label48.Height = 0.15625!
        Me.Label48.HyperLink = Nothing
        Me.Label48.Left = 0.0625!
        Me.Label48.Name = "Label48"
        Me.Label48.Style = "ddo-char-set: 1; font-weight: bold; background-color: rgb(255,255,255); font-size: 8pt; "
        Me.Label48.Tag = "detail"
        Me.Label48.Text = "Difference"
        Me.Label48.Top = 2.447917!
        Me.Label48.Width = 1.15625!
        '
        'txtDifference
        '
        Me.txtDifference.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDifference.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDifference.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDifference.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDifference.Border.RightColor = System.Drawing.Color.Black
        Me.txtDifference.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDifference.Border.TopColor = System.Drawing.Color.Black
        Me.txtDifference.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDifference.Height = 0.15625!
        Me.txtDifference.Left = 1.25!
        Me.txtDifference.Name = "txtDifference"
        Me.txtDifference.OutputFormat = resources.GetString("txtDifference.OutputFormat")
        Me.txtDifference.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtDifference.Tag = "detail"
        Me.txtDifference.Text = Nothing
        Me.txtDifference.Top = 2.447917!
        Me.txtDifference.Width = 1.375!
        '
        'subIncreases
        '
        Me.subIncreases.Border.BottomColor = System.Drawing.Color.Black
        Me.subIncreases.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.subIncreases.Border.LeftColor = System.Drawing.Color.Black
        Me.subIncreases.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.subIncreases.Border.RightColor = System.Drawing.Color.Black
        Me.subIncreases.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.subIncreases.Border.TopColor = System.Drawing.Color.Black
        Me.subIncreases.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.subIncreases.CloseBorder = False
        Me.subIncreases.Height = 0.0625!
        Me.subIncreases.Left = 0.015625!
        Me.subIncreases.Name = "subIncreases"
        Me.subIncreases.Report = Nothing
        Me.subIncreases.Tag = "detail"
        Me.subIncreases.Top = 1.3125!
        Me.subIncreases.Width = 7.453125!
        '
        'subDecreases
        '
        Me.subDecreases.Border.BottomColor = System.Drawing.Color.Black
        Me.subDecreases.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.subDecreases.Border.LeftColor = System.Drawing.Color.Black
        Me.subDecreases.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.subDecreases.Border.RightColor = System.Drawing.Color.Black
        Me.subDecreases.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.subDecreases.Border.TopColor = System.Drawing.Color.Black
        Me.subDecreases.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.subDecreases.CloseBorder = False
        Me.subDecreases.Height = 0.0625!
        Me.subDecreases.Left = 0.015625!
        Me.subDecreases.Name = "subDecreases"
        Me.subDecreases.Report = Nothing
        Me.subDecreases.Tag = "detail"
        Me.subDecreases.Top = 1.453125!
        Me.subDecreases.Width = 7.453125!
        '
        'Label45
        '
        Me.Label45.Border.BottomColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label45.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label45.Border.LeftColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label45.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label45.Border.RightColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label45.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label45.Border.TopColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label45.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label45.Height = 0.15625!
        Me.Label45.HyperLink = Nothing
        Me.Label45.Left = 0.0625!
        Me.Label45.Name = "Label45"
        Me.Label45.Style = "ddo-char-set: 1; font-weight: bold; background-color: rgb(255,255,255); font-size: 8pt; "
        Me.Label45.Tag = "detail"
        Me.Label45.Text = "Ending Balance"
        Me.Label45.Top = 0.78125!
        Me.Label45.Width = 1.15625!
        '
        'Label49
        '
        Me.Label49.Border.BottomColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label49.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label49.Border.LeftColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label49.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label49.Border.RightColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label49.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label49.Border.TopColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label49.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label49.Height = 0.15625!
        Me.Label49.HyperLink = Nothing
        Me.Label49.Left = 0.0625!
        Me.Label49.Name = "Label49"
        Me.Label49.Style = "ddo-char-set: 1; font-weight: bold; background-color: rgb(255,255,255); font-size: 8pt; "
        Me.Label49.Tag = "detail"
        Me.Label49.Text = "Status"
        Me.Label49.Top = 0.96875!
        Me.Label49.Width = 1.15625!
        '
        'txtStatementBal
        '
        Me.txtStatementBal.Border.BottomColor = System.Drawing.Color.Black
        Me.txtStatementBal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtStatementBal.Border.LeftColor = System.Drawing.Color.Black
        Me.txtStatementBal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtStatementBal.Border.RightColor = System.Drawing.Color.Black
        Me.txtStatementBal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtStatementBal.Border.TopColor = System.Drawing.Color.Black
        Me.txtStatementBal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtStatementBal.DataField = "EndBalance"
        Me.txtStatementBal.Height = 0.15625!
        Me.txtStatementBal.Left = 1.25!
        Me.txtStatementBal.Name = "txtStatementBal"
        Me.txtStatementBal.OutputFormat = resources.GetString("txtStatementBal.OutputFormat")
        Me.txtStatementBal.Style = "ddo-char-set: 1; text-align: left; font-size: 8pt; "
        Me.txtStatementBal.Tag = "detail"
        Me.txtStatementBal.Text = Nothing
        Me.txtStatementBal.Top = 0.78125!
        Me.txtStatementBal.Width = 2.3125!
        '
        'StatusText
        '
        Me.StatusText.Border.BottomColor = System.Drawing.Color.Black
        Me.StatusText.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.StatusText.Border.LeftColor = System.Drawing.Color.Black
        Me.StatusText.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.StatusText.Border.RightColor = System.Drawing.Color.Black
        Me.StatusText.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.StatusText.Border.TopColor = System.Drawing.Color.Black
        Me.StatusText.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.StatusText.DataField = "CompletedText"
        Me.StatusText.Height = 0.15625!
        Me.StatusText.Left = 1.25!
        Me.StatusText.Name = "StatusText"
        Me.StatusText.OutputFormat = resources.GetString("StatusText.OutputFormat")
        Me.StatusText.Style = "ddo-char-set: 1; text-align: left; font-size: 8pt; "
        Me.StatusText.Tag = "detail"
        Me.StatusText.Text = Nothing
        Me.StatusText.Top = 0.953125!
        Me.StatusText.Width = 2.3125!
        '
        'txtOtherIncrease
        '
        Me.txtOtherIncrease.Border.BottomColor = System.Drawing.Color.Black
        Me.txtOtherIncrease.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtOtherIncrease.Border.LeftColor = System.Drawing.Color.Black
        Me.txtOtherIncrease.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtOtherIncrease.Border.RightColor = System.Drawing.Color.Black
        Me.txtOtherIncrease.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtOtherIncrease.Border.TopColor = System.Drawing.Color.Black
        Me.txtOtherIncrease.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtOtherIncrease.DataField = "OtherIncrease"
        Me.txtOtherIncrease.Height = 0.15625!
        Me.txtOtherIncrease.Left = 1.25!
        Me.txtOtherIncrease.Name = "txtOtherIncrease"
        Me.txtOtherIncrease.OutputFormat = resources.GetString("txtOtherIncrease.OutputFormat")
        Me.txtOtherIncrease.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtOtherIncrease.Tag = "detail"
        Me.txtOtherIncrease.Text = Nothing
        Me.txtOtherIncrease.Top = 1.697917!
        Me.txtOtherIncrease.Width = 1.375!
        '
        'txtOtherDecrease
        '
        Me.txtOtherDecrease.Border.BottomColor = System.Drawing.Color.Black
        Me.txtOtherDecrease.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtOtherDecrease.Border.LeftColor = System.Drawing.Color.Black
        Me.txtOtherDecrease.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtOtherDecrease.Border.RightColor = System.Drawing.Color.Black
        Me.txtOtherDecrease.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtOtherDecrease.Border.TopColor = System.Drawing.Color.Black
        Me.txtOtherDecrease.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtOtherDecrease.DataField = "OtherDecrease"
        Me.txtOtherDecrease.Height = 0.15625!
        Me.txtOtherDecrease.Left = 1.25!
        Me.txtOtherDecrease.Name = "txtOtherDecrease"
        Me.txtOtherDecrease.OutputFormat = resources.GetString("txtOtherDecrease.OutputFormat")
        Me.txtOtherDecrease.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.txtOtherDecrease.Tag = "detail"
        Me.txtOtherDecrease.Text = Nothing
        Me.txtOtherDecrease.Top = 1.885417!
        Me.txtOtherDecrease.Width = 1.375!
        '
        'Label60
        '
        Me.Label60.Border.BottomColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label60.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label60.Border.LeftColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label60.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label60.Border.RightColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label60.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label60.Border.TopColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label60.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label60.Height = 0.15625!
        Me.Label60.HyperLink = Nothing
        Me.Label60.Left = 0.0625!
        Me.Label60.Name = "Label60"
        Me.Label60.Style = "ddo-char-set: 1; font-weight: bold; background-color: rgb(255,255,255); font-size: 8pt; "
        Me.Label60.Tag = "detail"
        Me.Label60.Text = "Other Increases"
        Me.Label60.Top = 1.697917!
        Me.Label60.Width = 0.9791667!
        '
        'Label61
        '
        Me.Label61.Border.BottomColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label61.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label61.Border.LeftColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label61.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label61.Border.RightColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label61.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label61.Border.TopColor = System.Drawing.Color.FromArgb(255, 255, 255)
        Me.Label61.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label61.Height = 0.15625!
        Me.Label61.HyperLink = Nothing
        Me.Label61.Left = 0.0625!
        Me.Label61.Name = "Label61"
        Me.Label61.Style = "ddo-char-set: 1; font-weight: bold; background-color: rgb(255,255,255); font-size: 8pt; "
        Me.Label61.Tag = "detail"
        Me.Label61.Text = "Other Decreases"
        Me.Label61.Top = 1.885417!
        Me.Label61.Width = 1.0!
        '
        'ReportHeader
        '
        Me.ReportHeader.CanShrink = True
        Me.ReportHeader.Height = 0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Height = 0!
        Me.ReportFooter.KeepTogether = True
        Me.ReportFooter.Name = "ReportFooter"
        '
        'PageHeader
        '
        Me.PageHeader.CanShrink = True
        Me.PageHeader.Height = 0!
        Me.PageHeader.Name = "PageHeader"
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0!
        Me.PageFooter.Name = "PageFooter"
        '
        'rptGLAccountRec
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
        Me.PrintWidth = 7.489583!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.Label41, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAccountNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label42, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field54, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label43, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field58, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label44, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBeginningBal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label46, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSelectedTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label47, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSelectedBalance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label48, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDifference, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label45, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label49, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStatementBal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusText, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOtherIncrease, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOtherDecrease, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label60, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label61, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
    End Sub
End Class
End Namespace
