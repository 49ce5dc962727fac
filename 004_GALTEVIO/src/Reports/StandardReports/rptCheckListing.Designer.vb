Namespace Reports.StandardReports
Partial Class rptCheckListing
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    'NOTE: The following procedure is required by the Active Reports Designer
    'It can be modified using the Active Reports Designer.
    'Do not modify it using the code editor.
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents CheckHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    Private WithEvents CheckFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter

    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptCheckListing))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtPaymentDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field19 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCheckNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPayee = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field59 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.Amount1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label20 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Field36 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field38 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field39 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field40 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field41 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field58 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.CheckHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.CheckFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.Line3 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.Field56 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtPaymentDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCheckNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPayee, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field59, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Amount1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field36, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field38, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field39, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field40, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field41, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field58, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field56, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPaymentDate, Me.Field19, Me.Field20, Me.txtCheckNumber, Me.txtPayee, Me.Field59})
        Me.Detail.Height = 0.15625!
        Me.Detail.Name = "Detail"
        '
        'txtPaymentDate
        '
        Me.txtPaymentDate.Border.BottomColor = System.Drawing.Color.Black
        Me.txtPaymentDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPaymentDate.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPaymentDate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPaymentDate.Border.RightColor = System.Drawing.Color.Black
        Me.txtPaymentDate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPaymentDate.Border.TopColor = System.Drawing.Color.Black
        Me.txtPaymentDate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPaymentDate.DataField = "PaymentDate"
        Me.txtPaymentDate.Height = 0.15625!
        Me.txtPaymentDate.Left = 0.90625!
        Me.txtPaymentDate.Name = "txtPaymentDate"
        Me.txtPaymentDate.OutputFormat = resources.GetString("txtPaymentDate.OutputFormat")
        Me.txtPaymentDate.Style = "ddo-char-set: 1; text-align: center; font-size: 8pt; "
        Me.txtPaymentDate.Tag = "detail"
        Me.txtPaymentDate.Text = Nothing
        Me.txtPaymentDate.Top = 0.0!
        Me.txtPaymentDate.Width = 0.71875!
        '
        'Field19
        '
        Me.Field19.Border.BottomColor = System.Drawing.Color.Black
        Me.Field19.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field19.Border.LeftColor = System.Drawing.Color.Black
        Me.Field19.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field19.Border.RightColor = System.Drawing.Color.Black
        Me.Field19.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field19.Border.TopColor = System.Drawing.Color.Black
        Me.Field19.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field19.DataField = "Amount"
        Me.Field19.Height = 0.15625!
        Me.Field19.Left = 6.4375!
        Me.Field19.Name = "Field19"
        Me.Field19.OutputFormat = resources.GetString("Field19.OutputFormat")
        Me.Field19.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Field19.Tag = "detail"
        Me.Field19.Text = Nothing
        Me.Field19.Top = 0.0!
        Me.Field19.Width = 0.96875!
        '
        'Field20
        '
        Me.Field20.Border.BottomColor = System.Drawing.Color.Black
        Me.Field20.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field20.Border.LeftColor = System.Drawing.Color.Black
        Me.Field20.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field20.Border.RightColor = System.Drawing.Color.Black
        Me.Field20.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field20.Border.TopColor = System.Drawing.Color.Black
        Me.Field20.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field20.DataField = "InvoiceNumber"
        Me.Field20.Height = 0.15625!
        Me.Field20.Left = 3.65625!
        Me.Field20.Name = "Field20"
        Me.Field20.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Field20.Tag = "detail"
        Me.Field20.Text = Nothing
        Me.Field20.Top = 0.0!
        Me.Field20.Width = 0.96875!
        '
        'txtCheckNumber
        '
        Me.txtCheckNumber.Border.BottomColor = System.Drawing.Color.Black
        Me.txtCheckNumber.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtCheckNumber.Border.LeftColor = System.Drawing.Color.Black
        Me.txtCheckNumber.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtCheckNumber.Border.RightColor = System.Drawing.Color.Black
        Me.txtCheckNumber.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtCheckNumber.Border.TopColor = System.Drawing.Color.Black
        Me.txtCheckNumber.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtCheckNumber.DataField = "CheckNumber"
        Me.txtCheckNumber.Height = 0.15625!
        Me.txtCheckNumber.Left = 0.0!
        Me.txtCheckNumber.Name = "txtCheckNumber"
        Me.txtCheckNumber.Style = "ddo-char-set: 1; text-align: center; font-size: 8pt; "
        Me.txtCheckNumber.Tag = "detail"
        Me.txtCheckNumber.Text = Nothing
        Me.txtCheckNumber.Top = 0.0!
        Me.txtCheckNumber.Width = 0.90625!
        '
        'txtPayee
        '
        Me.txtPayee.Border.BottomColor = System.Drawing.Color.Black
        Me.txtPayee.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPayee.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPayee.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPayee.Border.RightColor = System.Drawing.Color.Black
        Me.txtPayee.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPayee.Border.TopColor = System.Drawing.Color.Black
        Me.txtPayee.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPayee.DataField = "PayToName"
        Me.txtPayee.Height = 0.15625!
        Me.txtPayee.Left = 1.625!
        Me.txtPayee.Name = "txtPayee"
        Me.txtPayee.Style = "ddo-char-set: 1; text-align: left; font-size: 8pt; "
        Me.txtPayee.Tag = "detail"
        Me.txtPayee.Text = Nothing
        Me.txtPayee.Top = 0.0!
        Me.txtPayee.Width = 2.03125!
        '
        'Field59
        '
        Me.Field59.Border.BottomColor = System.Drawing.Color.Black
        Me.Field59.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field59.Border.LeftColor = System.Drawing.Color.Black
        Me.Field59.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field59.Border.RightColor = System.Drawing.Color.Black
        Me.Field59.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field59.Border.TopColor = System.Drawing.Color.Black
        Me.Field59.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field59.DataField = "AccountName"
        Me.Field59.Height = 0.15625!
        Me.Field59.Left = 4.625!
        Me.Field59.Name = "Field59"
        Me.Field59.Style = "ddo-char-set: 1; text-align: left; font-size: 8pt; "
        Me.Field59.Tag = "detail"
        Me.Field59.Text = Nothing
        Me.Field59.Top = 0.0!
        Me.Field59.Width = 1.8125!
        '
        'ReportHeader
        '
        Me.ReportHeader.CanShrink = True
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Amount1, Me.Label20})
        Me.ReportFooter.Height = 0.34375!
        Me.ReportFooter.KeepTogether = True
        Me.ReportFooter.Name = "ReportFooter"
        '
        'Amount1
        '
        Me.Amount1.Border.BottomColor = System.Drawing.Color.Black
        Me.Amount1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.Amount1.Border.LeftColor = System.Drawing.Color.Black
        Me.Amount1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Amount1.Border.RightColor = System.Drawing.Color.Black
        Me.Amount1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Amount1.Border.TopColor = System.Drawing.Color.Black
        Me.Amount1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Amount1.DataField = "Amount"
        Me.Amount1.Height = 0.15625!
        Me.Amount1.Left = 6.4375!
        Me.Amount1.Name = "Amount1"
        Me.Amount1.OutputFormat = resources.GetString("Amount1.OutputFormat")
        Me.Amount1.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Amount1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.Amount1.Text = Nothing
        Me.Amount1.Top = 0.1041667!
        Me.Amount1.Width = 0.96875!
        '
        'Label20
        '
        Me.Label20.Border.BottomColor = System.Drawing.Color.Black
        Me.Label20.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.Label20.Border.LeftColor = System.Drawing.Color.Black
        Me.Label20.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label20.Border.RightColor = System.Drawing.Color.Black
        Me.Label20.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label20.Border.TopColor = System.Drawing.Color.Black
        Me.Label20.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label20.Height = 0.1666667!
        Me.Label20.HyperLink = Nothing
        Me.Label20.Left = 5.614583!
        Me.Label20.Name = "Label20"
        Me.Label20.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Label20.Text = "Grand Total"
        Me.Label20.Top = 0.09375!
        Me.Label20.Width = 0.7291667!
        '
        'PageHeader
        '
        Me.PageHeader.CanShrink = True
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field36, Me.Field38, Me.Field39, Me.Field40, Me.Field41, Me.Field58})
        Me.PageHeader.Height = 0.1770833!
        Me.PageHeader.Name = "PageHeader"
        '
        'Field36
        '
        Me.Field36.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field36.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field36.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field36.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field36.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field36.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field36.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field36.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field36.Height = 0.15625!
        Me.Field36.Left = 0.0!
        Me.Field36.Name = "Field36"
        Me.Field36.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
        Me.Field36.Tag = "heading"
        Me.Field36.Text = "Check Number"
        Me.Field36.Top = 0.0!
        Me.Field36.Width = 0.90625!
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
        Me.Field38.Height = 0.15625!
        Me.Field38.Left = 0.875!
        Me.Field38.Name = "Field38"
        Me.Field38.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
        Me.Field38.Tag = "heading"
        Me.Field38.Text = "Date"
        Me.Field38.Top = 0.0!
        Me.Field38.Width = 0.71875!
        '
        'Field39
        '
        Me.Field39.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field39.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field39.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field39.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field39.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field39.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field39.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field39.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field39.Height = 0.15625!
        Me.Field39.Left = 1.625!
        Me.Field39.Name = "Field39"
        Me.Field39.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
        Me.Field39.Tag = "heading"
        Me.Field39.Text = "Payee"
        Me.Field39.Top = 0.0!
        Me.Field39.Width = 2.03125!
        '
        'Field40
        '
        Me.Field40.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field40.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field40.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field40.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field40.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field40.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field40.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field40.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field40.Height = 0.15625!
        Me.Field40.Left = 3.625!
        Me.Field40.Name = "Field40"
        Me.Field40.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
        Me.Field40.Tag = "heading"
        Me.Field40.Text = "Invoice"
        Me.Field40.Top = 0.0!
        Me.Field40.Width = 0.96875!
        '
        'Field41
        '
        Me.Field41.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field41.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field41.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field41.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field41.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field41.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field41.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field41.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field41.Height = 0.15625!
        Me.Field41.Left = 6.4375!
        Me.Field41.Name = "Field41"
        Me.Field41.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
        Me.Field41.Tag = "heading"
        Me.Field41.Text = "Amount"
        Me.Field41.Top = 0.0!
        Me.Field41.Width = 0.96875!
        '
        'Field58
        '
        Me.Field58.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field58.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field58.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field58.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field58.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field58.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field58.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field58.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field58.Height = 0.15625!
        Me.Field58.Left = 4.625!
        Me.Field58.MultiLine = False
        Me.Field58.Name = "Field58"
        Me.Field58.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; white-space: nowrap; vertical-align: middle; "
        Me.Field58.Tag = "heading"
        Me.Field58.Text = "Account"
        Me.Field58.Top = 0.0!
        Me.Field58.Width = 1.8125!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'CheckHeader
        '
        Me.CheckHeader.DataField = "PaymentKey"
        Me.CheckHeader.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.All
        Me.CheckHeader.Height = 0.0!
        Me.CheckHeader.Name = "CheckHeader"
        Me.CheckHeader.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.All
        '
        'CheckFooter
        '
        Me.CheckFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Line3, Me.Field56})
        Me.CheckFooter.Height = 0.375!
        Me.CheckFooter.Name = "CheckFooter"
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
        Me.Line3.Left = 6.4375!
        Me.Line3.LineWeight = 1.0!
        Me.Line3.Name = "Line3"
        Me.Line3.Top = 0.03125!
        Me.Line3.Width = 0.96875!
        Me.Line3.X1 = 6.4375!
        Me.Line3.X2 = 7.40625!
        Me.Line3.Y1 = 0.03125!
        Me.Line3.Y2 = 0.03125!
        '
        'Field56
        '
        Me.Field56.Border.BottomColor = System.Drawing.Color.Black
        Me.Field56.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field56.Border.LeftColor = System.Drawing.Color.Black
        Me.Field56.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field56.Border.RightColor = System.Drawing.Color.Black
        Me.Field56.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field56.Border.TopColor = System.Drawing.Color.Black
        Me.Field56.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field56.DataField = "Amount"
        Me.Field56.Height = 0.15625!
        Me.Field56.Left = 6.4375!
        Me.Field56.Name = "Field56"
        Me.Field56.OutputFormat = resources.GetString("Field56.OutputFormat")
        Me.Field56.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Field56.SummaryGroup = "CheckHeader"
        Me.Field56.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.Field56.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Field56.Text = Nothing
        Me.Field56.Top = 0.0625!
        Me.Field56.Width = 0.96875!
        '
        'rptCheckListing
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
        Me.Sections.Add(Me.CheckHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.CheckFooter)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" &
            "size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; f" &
            "ont-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" &
            "size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtPaymentDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCheckNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPayee, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field59, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Amount1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field36, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field38, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field39, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field40, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field41, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field58, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field56, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource
    Private Field36 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field38 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field39 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field40 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field41 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field58 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtPaymentDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field19 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field20 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtCheckNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtPayee As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field59 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Line3 As GrapeCity.ActiveReports.SectionReportModel.Line
    Private Field56 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Amount1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label20 As GrapeCity.ActiveReports.SectionReportModel.Label
End Class
End Namespace
