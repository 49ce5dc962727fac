Namespace Reports.StandardReports
Partial Public Class rptGLTrailBalance
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

#Region "ActiveReports Designer generated code"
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
    Private txtDetail As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtDebit As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtCredit As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field56 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTotalDebit As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTotalCredit As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field55 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptGLTrailBalance))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
        Me.txtDetail = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtDebit = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCredit = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field56 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter
        Me.txtTotalDebit = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTotalCredit = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field55 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
        Me.Field13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field16 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
        Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        CType(Me.txtDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDebit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCredit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field56, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalDebit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalCredit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field55, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.ColumnSpacing = 0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtDetail, Me.txtDebit, Me.txtCredit, Me.Field56})
        Me.Detail.Height = 0.3229167!
        Me.Detail.Name = "Detail"
        '
        'txtDetail
        '
        Me.txtDetail.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDetail.DataField = "AccountNumber"
        Me.txtDetail.Height = 0.25!
        Me.txtDetail.Left = 0.0625!
        Me.txtDetail.Name = "txtDetail"
        Me.txtDetail.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtDetail.Text = Nothing
        Me.txtDetail.Top = 0.0!
        Me.txtDetail.Width = 1.1875!
        '
        'txtDebit
        '
        Me.txtDebit.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDebit.Height = 0.25!
        Me.txtDebit.Left = 5.0!
        Me.txtDebit.Name = "txtDebit"
        Me.txtDebit.OutputFormat = resources.GetString("txtDebit.OutputFormat")
        Me.txtDebit.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtDebit.Text = Nothing
        Me.txtDebit.Top = 0.0!
        Me.txtDebit.Width = 1.1875!
        '
        'txtCredit
        '
        Me.txtCredit.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtCredit.Height = 0.25!
        Me.txtCredit.Left = 6.1875!
        Me.txtCredit.Name = "txtCredit"
        Me.txtCredit.OutputFormat = resources.GetString("txtCredit.OutputFormat")
        Me.txtCredit.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtCredit.Text = Nothing
        Me.txtCredit.Top = 0.0!
        Me.txtCredit.Width = 1.1875!
        '
        'Field56
        '
        Me.Field56.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field56.DataField = "AccountName"
        Me.Field56.Height = 0.25!
        Me.Field56.Left = 1.25!
        Me.Field56.Name = "Field56"
        Me.Field56.OutputFormat = resources.GetString("Field56.OutputFormat")
        Me.Field56.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.Field56.Text = Nothing
        Me.Field56.Top = 0.0!
        Me.Field56.Width = 3.75!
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
        Me.txtTotalDebit.Left = 5.0!
        Me.txtTotalDebit.Name = "txtTotalDebit"
        Me.txtTotalDebit.OutputFormat = resources.GetString("txtTotalDebit.OutputFormat")
        Me.txtTotalDebit.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtTotalDebit.Text = Nothing
        Me.txtTotalDebit.Top = 0.0!
        Me.txtTotalDebit.Width = 1.1875!
        '
        'txtTotalCredit
        '
        Me.txtTotalCredit.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtTotalCredit.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtTotalCredit.Height = 0.1875!
        Me.txtTotalCredit.Left = 6.1875!
        Me.txtTotalCredit.Name = "txtTotalCredit"
        Me.txtTotalCredit.OutputFormat = resources.GetString("txtTotalCredit.OutputFormat")
        Me.txtTotalCredit.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtTotalCredit.Text = Nothing
        Me.txtTotalCredit.Top = 0.0!
        Me.txtTotalCredit.Width = 1.1875!
        '
        'Field55
        '
        Me.Field55.Height = 0.1875!
        Me.Field55.Left = 1.25!
        Me.Field55.Name = "Field55"
        Me.Field55.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Field55.Text = "Grand Totals   "
        Me.Field55.Top = 0.0!
        Me.Field55.Width = 3.75!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field13, Me.Field16, Me.Field10, Me.Field12})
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
        Me.Field13.Height = 0.1875!
        Me.Field13.Left = 0.0625!
        Me.Field13.Name = "Field13"
        Me.Field13.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field13.Tag = "Heading"
        Me.Field13.Text = "Account #"
        Me.Field13.Top = 0.0625!
        Me.Field13.Width = 1.1875!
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
        Me.Field16.Height = 0.1875!
        Me.Field16.Left = 1.25!
        Me.Field16.Name = "Field16"
        Me.Field16.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field16.Tag = "Heading"
        Me.Field16.Text = "Account Name"
        Me.Field16.Top = 0.0625!
        Me.Field16.Width = 3.75!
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
        Me.Field10.Height = 0.1875!
        Me.Field10.Left = 6.1875!
        Me.Field10.Name = "Field10"
        Me.Field10.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field10.Tag = "Heading"
        Me.Field10.Text = "Credit"
        Me.Field10.Top = 0.0625!
        Me.Field10.Width = 1.1875!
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
        Me.Field12.Height = 0.1875!
        Me.Field12.Left = 5.0!
        Me.Field12.Name = "Field12"
        Me.Field12.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field12.Tag = "Heading"
        Me.Field12.Text = "Debit"
        Me.Field12.Top = 0.0625!
        Me.Field12.Width = 1.1875!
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
        'rptGLTrailBalance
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
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weig" &
            "ht: bold; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "He" &
            "ading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-we" &
            "ight: bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "" &
            "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: b" &
            "old; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading" &
            "3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtDetail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDebit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCredit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field56, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalDebit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalCredit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field55, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
#End Region
End Class
End Namespace
