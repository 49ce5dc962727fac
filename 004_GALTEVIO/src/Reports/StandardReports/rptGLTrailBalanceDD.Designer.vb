Namespace Reports.StandardReports
Partial Public Class rptGLTrailBalanceDD
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Private WithEvents txtDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMemo As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Line1 As GrapeCity.ActiveReports.SectionReportModel.Line
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
    Private Field13 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field16 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field10 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field12 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtType As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtDebit As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtCredit As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtReference As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTotalDebit As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTotalCredit As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field55 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptGLTrailBalanceDD))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtType = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDebit = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCredit = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtReference = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMemo = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.txtTotalDebit = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalCredit = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field55 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Field13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field16 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDebit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCredit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtReference, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMemo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalDebit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalCredit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field55, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtType, Me.txtDebit, Me.txtCredit, Me.txtReference, Me.txtDate, Me.txtMemo, Me.txtName, Me.Line1})
        Me.Detail.Height = 0.3229167!
        Me.Detail.Name = "Detail"
        '
        'txtType
        '
        Me.txtType.DataField = "Entity"
        Me.txtType.Height = 0.25!
        Me.txtType.Left = 0.0625!
        Me.txtType.Name = "txtType"
        Me.txtType.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtType.Text = Nothing
        Me.txtType.Top = 0.0!
        Me.txtType.Width = 0.75!
        '
        'txtDebit
        '
        Me.txtDebit.Height = 0.25!
        Me.txtDebit.Left = 5.76!
        Me.txtDebit.Name = "txtDebit"
        Me.txtDebit.OutputFormat = resources.GetString("txtDebit.OutputFormat")
        Me.txtDebit.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtDebit.Text = Nothing
        Me.txtDebit.Top = 0.0!
        Me.txtDebit.Width = 0.75!
        '
        'txtCredit
        '
        Me.txtCredit.Height = 0.25!
        Me.txtCredit.Left = 6.51!
        Me.txtCredit.Name = "txtCredit"
        Me.txtCredit.OutputFormat = resources.GetString("txtCredit.OutputFormat")
        Me.txtCredit.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtCredit.Text = Nothing
        Me.txtCredit.Top = 0.0!
        Me.txtCredit.Width = 0.75!
        '
        'txtReference
        '
        Me.txtReference.DataField = "Reference"
        Me.txtReference.Height = 0.25!
        Me.txtReference.Left = 1.56!
        Me.txtReference.Name = "txtReference"
        Me.txtReference.OutputFormat = resources.GetString("txtReference.OutputFormat")
        Me.txtReference.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtReference.Text = Nothing
        Me.txtReference.Top = 0.0!
        Me.txtReference.Width = 1.4!
        '
        'txtDate
        '
        Me.txtDate.DataField = "TransactionDate"
        Me.txtDate.Height = 0.25!
        Me.txtDate.Left = 0.8100001!
        Me.txtDate.Name = "txtDate"
        Me.txtDate.OutputFormat = resources.GetString("txtDate.OutputFormat")
        Me.txtDate.Style = "font-size: 7pt; text-align: left; text-justify: auto; ddo-char-set: 1"
        Me.txtDate.Text = Nothing
        Me.txtDate.Top = 0.0!
        Me.txtDate.Width = 0.75!
        '
        'txtMemo
        '
        Me.txtMemo.DataField = "Memo"
        Me.txtMemo.Height = 0.25!
        Me.txtMemo.Left = 2.96!
        Me.txtMemo.Name = "txtMemo"
        Me.txtMemo.OutputFormat = resources.GetString("txtMemo.OutputFormat")
        Me.txtMemo.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtMemo.Text = Nothing
        Me.txtMemo.Top = 0.0!
        Me.txtMemo.Width = 1.6!
        '
        'txtName
        '
        Me.txtName.DataField = "CompanyName"
        Me.txtName.Height = 0.25!
        Me.txtName.Left = 4.56!
        Me.txtName.Name = "txtName"
        Me.txtName.OutputFormat = resources.GetString("txtName.OutputFormat")
        Me.txtName.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtName.Text = Nothing
        Me.txtName.Top = 0.0!
        Me.txtName.Width = 1.2!
        '
        'Line1
        '
        Me.Line1.Height = 0.0!
        Me.Line1.Left = 0.0625!
        Me.Line1.LineWeight = 1.0!
        Me.Line1.Name = "Line1"
        Me.Line1.Top = 0.25!
        Me.Line1.Width = 7.1875!
        Me.Line1.X1 = 7.25!
        Me.Line1.X2 = 0.0625!
        Me.Line1.Y1 = 0.25!
        Me.Line1.Y2 = 0.25!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtTotalDebit, Me.txtTotalCredit, Me.Field55})
        Me.ReportFooter.Height = 0.3222222!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'txtTotalDebit
        '
        Me.txtTotalDebit.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtTotalDebit.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtTotalDebit.Height = 0.1875!
        Me.txtTotalDebit.Left = 5.76!
        Me.txtTotalDebit.Name = "txtTotalDebit"
        Me.txtTotalDebit.OutputFormat = resources.GetString("txtTotalDebit.OutputFormat")
        Me.txtTotalDebit.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtTotalDebit.Text = Nothing
        Me.txtTotalDebit.Top = 0.0!
        Me.txtTotalDebit.Width = 0.75!
        '
        'txtTotalCredit
        '
        Me.txtTotalCredit.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtTotalCredit.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtTotalCredit.Height = 0.1875!
        Me.txtTotalCredit.Left = 6.508!
        Me.txtTotalCredit.Name = "txtTotalCredit"
        Me.txtTotalCredit.OutputFormat = resources.GetString("txtTotalCredit.OutputFormat")
        Me.txtTotalCredit.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtTotalCredit.Text = Nothing
        Me.txtTotalCredit.Top = 0.0!
        Me.txtTotalCredit.Width = 0.75!
        '
        'Field55
        '
        Me.Field55.Height = 0.1875!
        Me.Field55.Left = 1.875!
        Me.Field55.Name = "Field55"
        Me.Field55.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Field55.Text = "Grand Totals   "
        Me.Field55.Top = 0.0!
        Me.Field55.Width = 3.75!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field13, Me.Field16, Me.Field10, Me.Field12, Me.TextBox1, Me.TextBox2, Me.TextBox3})
        Me.PageHeader.Height = 0.2708333!
        Me.PageHeader.Name = "PageHeader"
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
        Me.Field13.Height = 0.2!
        Me.Field13.Left = 0.0625!
        Me.Field13.Name = "Field13"
        Me.Field13.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & _
    "gn: middle; ddo-char-set: 1"
        Me.Field13.Tag = "Heading"
        Me.Field13.Text = "Type"
        Me.Field13.Top = 0.0625!
        Me.Field13.Width = 0.75!
        '
        'Field16
        '
        Me.Field16.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field16.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field16.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field16.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field16.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field16.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field16.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field16.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field16.Height = 0.2!
        Me.Field16.Left = 1.56!
        Me.Field16.Name = "Field16"
        Me.Field16.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & _
    "gn: middle; ddo-char-set: 1"
        Me.Field16.Tag = "Heading"
        Me.Field16.Text = "Reference"
        Me.Field16.Top = 0.0625!
        Me.Field16.Width = 1.4!
        '
        'Field10
        '
        Me.Field10.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field10.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field10.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field10.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field10.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field10.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field10.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field10.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field10.Height = 0.2!
        Me.Field10.Left = 6.508!
        Me.Field10.Name = "Field10"
        Me.Field10.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & _
    "gn: middle; ddo-char-set: 1"
        Me.Field10.Tag = "Heading"
        Me.Field10.Text = "Credit"
        Me.Field10.Top = 0.0625!
        Me.Field10.Width = 0.75!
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
        Me.Field12.Height = 0.2!
        Me.Field12.Left = 5.758!
        Me.Field12.Name = "Field12"
        Me.Field12.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & _
    "gn: middle; ddo-char-set: 1"
        Me.Field12.Tag = "Heading"
        Me.Field12.Text = "Debit"
        Me.Field12.Top = 0.0625!
        Me.Field12.Width = 0.75!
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
        Me.TextBox1.Height = 0.2!
        Me.TextBox1.Left = 0.8100001!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & _
    "gn: middle; ddo-char-set: 1"
        Me.TextBox1.Tag = "Heading"
        Me.TextBox1.Text = "Date"
        Me.TextBox1.Top = 0.0625!
        Me.TextBox1.Width = 0.75!
        '
        'TextBox2
        '
        Me.TextBox2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Height = 0.2!
        Me.TextBox2.Left = 2.96!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & _
    "gn: middle; ddo-char-set: 1"
        Me.TextBox2.Tag = "Heading"
        Me.TextBox2.Text = "Memo"
        Me.TextBox2.Top = 0.062!
        Me.TextBox2.Width = 1.6!
        '
        'TextBox3
        '
        Me.TextBox3.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox3.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox3.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox3.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox3.Height = 0.2!
        Me.TextBox3.Left = 4.56!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & _
    "gn: middle; ddo-char-set: 1"
        Me.TextBox3.Tag = "Heading"
        Me.TextBox3.Text = "Name"
        Me.TextBox3.Top = 0.0625!
        Me.TextBox3.Width = 1.2!
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtDatePrinted})
        Me.PageFooter.Height = 0.2291667!
        Me.PageFooter.Name = "PageFooter"
        '
        'txtDatePrinted
        '
        Me.txtDatePrinted.Height = 0.1875!
        Me.txtDatePrinted.Left = 5.0!
        Me.txtDatePrinted.Name = "txtDatePrinted"
        Me.txtDatePrinted.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtDatePrinted.Text = Nothing
        Me.txtDatePrinted.Top = 0.0!
        Me.txtDatePrinted.Width = 2.375!
        '
        'rptGLTrailBalanceDD
        '
        Me.MasterReport = False
        Dim ds1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        ds1.ConnectionString = ""
        ds1.SQL = ""
        Me.DataSource = ds1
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
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: " & _
                "bold; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-w" & _
                "eight: bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: " & _
                "bold; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDebit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCredit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtReference, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMemo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalDebit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalCredit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field55, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

End Class
End Namespace
