' Builds a section report that lists payments grouped by vendor. Each vendor gets a header block
' with name, address, EIN/SSN, DBA and 1099 type. Under it, one detail row per payment shows check
' number, date, memo, amount and a running balance, and a grand total closes the report.
' InitializeComponent sets layout and bindings, and the constructor then applies a localization
' table. The vendor block is filled in code rather than bound: ReportStart creates prevFields, the
' first VendorHeader format saves the current row into it, and each VendorFooter format saves the
' row the following header will show.
Imports System
Imports GrapeCity.ActiveReports
Imports System.Windows.Forms
Imports GrapeCity.ActiveReports.Export

Namespace Reports.StandardReports
''' <summary>
''' Sections print in the order they are added at the end of InitializeComponent: report header,
''' page header, vendor header, detail, vendor footer, page footer, report footer.
''' </summary>
Public Class rpt1099Detail
  Inherits GALTEVIO.Reports.Framework.ActiveReportBase
  Private f As New GALTEVIO.Framework.Functions
  Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource
  ''' <summary>
  ''' Holds one saved data row, read by column name such as prevFields("VendorID"); the vendor block
  ''' shows this saved row rather than the live Fields.
  ''' </summary>
  Dim prevFields As GALTEVIO.Reports.Framework.PrevReportFields
  ''' <summary>
  ''' Stays True until the first vendor header has saved a row into prevFields.
  ''' </summary>
  Dim firstRecord As Boolean = True
  Private WithEvents TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  ''' <summary>
  ''' Shows the vendor's DBA beside the bold "DBA" caption in TextBox2; it has no DataField, so
  ''' VendorHeader_Format is its only source of text.
  ''' </summary>
  Private WithEvents TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox

  Private Sub InitializeComponent()
    Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource
    Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
    Me.TaskID = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.Field19 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.Field20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.Field26 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.Field33 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label
    Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line
    Me.Line4 = New GrapeCity.ActiveReports.SectionReportModel.Line
    Me.Line5 = New GrapeCity.ActiveReports.SectionReportModel.Line
    Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label
    Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label
    Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.VendorHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Me.Label41 = New GrapeCity.ActiveReports.SectionReportModel.Label
    Me.txtVendorName = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.Label42 = New GrapeCity.ActiveReports.SectionReportModel.Label
    Me.txtEINNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.Label43 = New GrapeCity.ActiveReports.SectionReportModel.Label
    Me.txtAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.Label44 = New GrapeCity.ActiveReports.SectionReportModel.Label
    Me.txt1099Type = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.Field36 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.Field38 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.Field39 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.Field40 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.Field41 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.VendorFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Me.Line3 = New GrapeCity.ActiveReports.SectionReportModel.Line
    Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    CType(Me.TaskID, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field19, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field20, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field26, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field33, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label41, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtVendorName, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label42, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtEINNumber, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label43, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtAddress, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label44, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txt1099Type, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field36, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field38, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field39, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field40, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field41, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
    '
    'Detail
    '
    Me.Detail.CanShrink = True
    Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TaskID, Me.Field19, Me.Field20, Me.Field26, Me.Field33})
    Me.Detail.Height = 0.15625!
    Me.Detail.Name = "Detail"
    '
    'TaskID
    '
    Me.TaskID.DataField = "PaymentDate"
    Me.TaskID.Height = 0.15625!
    Me.TaskID.Left = 1.0625!
    Me.TaskID.Name = "TaskID"
    Me.TaskID.OutputFormat = "d"
    Me.TaskID.Style = "color: Black; font-size: 8pt; text-align: center; ddo-char-set: 1"
    Me.TaskID.Text = Nothing
    Me.TaskID.Top = 0.0!
    Me.TaskID.Width = 0.9375!
    '
    'Field19
    '
    Me.Field19.DataField = "PaymentAmount"
    Me.Field19.Height = 0.15625!
    Me.Field19.Left = 5.6875!
    Me.Field19.Name = "Field19"
    Me.Field19.OutputFormat = "c"
    Me.Field19.Style = "color: Black; font-size: 8pt; text-align: right; ddo-char-set: 1"
    Me.Field19.SummaryGroup = "VendorHeader"
    Me.Field19.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
    Me.Field19.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
    Me.Field19.Text = Nothing
    Me.Field19.Top = 0.0!
    Me.Field19.Width = 0.96875!
    '
    'Field20
    '
    Me.Field20.DataField = "PaymentAmount"
    Me.Field20.Height = 0.15625!
    Me.Field20.Left = 4.71875!
    Me.Field20.Name = "Field20"
    Me.Field20.OutputFormat = "c"
    Me.Field20.Style = "color: Black; font-size: 8pt; text-align: right; ddo-char-set: 1"
    Me.Field20.Text = Nothing
    Me.Field20.Top = 0.0!
    Me.Field20.Width = 0.96875!
    '
    'Field26
    '
    Me.Field26.DataField = "CheckNumber"
    Me.Field26.Height = 0.15625!
    Me.Field26.Left = 0.0!
    Me.Field26.Name = "Field26"
    Me.Field26.Style = "color: Black; font-size: 8pt; text-align: center; ddo-char-set: 1"
    Me.Field26.Text = Nothing
    Me.Field26.Top = 0.0!
    Me.Field26.Width = 1.0625!
    '
    'Field33
    '
    Me.Field33.DataField = "Memo"
    Me.Field33.Height = 0.15625!
    Me.Field33.Left = 2.0!
    Me.Field33.Name = "Field33"
    Me.Field33.Style = "color: Black; font-size: 8pt; text-align: center; ddo-char-set: 1"
    Me.Field33.Text = Nothing
    Me.Field33.Top = 0.0!
    Me.Field33.Width = 2.71875!
    '
    'ReportHeader
    '
    Me.ReportHeader.CanShrink = True
    Me.ReportHeader.Height = 0.0!
    Me.ReportHeader.Name = "ReportHeader"
    '
    'ReportFooter
    '
    Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox1, Me.Label1, Me.Line1, Me.Line4, Me.Line5})
    Me.ReportFooter.Height = 0.3333333!
    Me.ReportFooter.KeepTogether = True
    Me.ReportFooter.Name = "ReportFooter"
    '
    'TextBox1
    '
    Me.TextBox1.DataField = "PaymentAmount"
    Me.TextBox1.Height = 0.16!
    Me.TextBox1.Left = 4.72!
    Me.TextBox1.Name = "TextBox1"
    Me.TextBox1.Style = "color: Black; font-size: 8pt; text-align: right; ddo-char-set: 1"
    Me.TextBox1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
    Me.TextBox1.Text = Nothing
    Me.TextBox1.Top = 0.1041667!
    Me.TextBox1.Width = 0.97!
    '
    'Label1
    '
    Me.Label1.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.Label1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label1.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.Label1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label1.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.Label1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label1.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.Label1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label1.Height = 0.15625!
    Me.Label1.HyperLink = Nothing
    Me.Label1.Left = 3.625!
    Me.Label1.Name = "Label1"
    Me.Label1.Style = "background-color: rgb(255,255,255); color: Black; font-size: 8pt; font-weight: bo" &
    "ld; text-align: right; ddo-char-set: 1"
    Me.Label1.Text = "Grand Total"
    Me.Label1.Top = 0.1041667!
    Me.Label1.Width = 0.96875!
    '
    'Line1
    '
    Me.Line1.Height = 0.0!
    Me.Line1.Left = 3.625!
    Me.Line1.LineWeight = 1.0!
    Me.Line1.Name = "Line1"
    Me.Line1.Top = 0.0625!
    Me.Line1.Width = 2.1875!
    Me.Line1.X1 = 5.8125!
    Me.Line1.X2 = 3.625!
    Me.Line1.Y1 = 0.0625!
    Me.Line1.Y2 = 0.0625!
    '
    'Line4
    '
    Me.Line4.Height = 0.0!
    Me.Line4.Left = 3.625!
    Me.Line4.LineWeight = 1.0!
    Me.Line4.Name = "Line4"
    Me.Line4.Top = 0.3125!
    Me.Line4.Width = 2.1875!
    Me.Line4.X1 = 5.8125!
    Me.Line4.X2 = 3.625!
    Me.Line4.Y1 = 0.3125!
    Me.Line4.Y2 = 0.3125!
    '
    'Line5
    '
    Me.Line5.Height = 0.0!
    Me.Line5.Left = 3.625!
    Me.Line5.LineWeight = 1.0!
    Me.Line5.Name = "Line5"
    Me.Line5.Top = 0.29!
    Me.Line5.Width = 2.1875!
    Me.Line5.X1 = 5.8125!
    Me.Line5.X2 = 3.625!
    Me.Line5.Y1 = 0.29!
    Me.Line5.Y2 = 0.29!
    '
    'PageHeader
    '
    Me.PageHeader.CanShrink = True
    Me.PageHeader.Height = 0.03125!
    Me.PageHeader.Name = "PageHeader"
    '
    'PageFooter
    '
    Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPageNumber, Me.txtPageCount, Me.Label18, Me.Label19, Me.txtDatePrinted})
    Me.PageFooter.Name = "PageFooter"
    '
    'txtPageNumber
    '
    Me.txtPageNumber.Height = 0.125!
    Me.txtPageNumber.Left = 2.8125!
    Me.txtPageNumber.Name = "txtPageNumber"
    Me.txtPageNumber.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.txtPageNumber.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
    Me.txtPageNumber.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
    Me.txtPageNumber.Text = "#"
    Me.txtPageNumber.Top = 0.03125!
    Me.txtPageNumber.Width = 0.40625!
    '
    'txtPageCount
    '
    Me.txtPageCount.Height = 0.125!
    Me.txtPageCount.Left = 3.53125!
    Me.txtPageCount.Name = "txtPageCount"
    Me.txtPageCount.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
    Me.txtPageCount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
    Me.txtPageCount.Text = "m"
    Me.txtPageCount.Top = 0.03125!
    Me.txtPageCount.Width = 0.9375!
    '
    'Label18
    '
    Me.Label18.Height = 0.125!
    Me.Label18.HyperLink = Nothing
    Me.Label18.Left = 2.40625!
    Me.Label18.Name = "Label18"
    Me.Label18.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.Label18.Text = "Page:"
    Me.Label18.Top = 0.03125!
    Me.Label18.Width = 0.375!
    '
    'Label19
    '
    Me.Label19.Height = 0.125!
    Me.Label19.HyperLink = Nothing
    Me.Label19.Left = 3.28125!
    Me.Label19.Name = "Label19"
    Me.Label19.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
    Me.Label19.Text = "Of"
    Me.Label19.Top = 0.03125!
    Me.Label19.Width = 0.1875!
    '
    'txtDatePrinted
    '
    Me.txtDatePrinted.Height = 0.125!
    Me.txtDatePrinted.Left = 4.9375!
    Me.txtDatePrinted.Name = "txtDatePrinted"
    Me.txtDatePrinted.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.txtDatePrinted.Text = Nothing
    Me.txtDatePrinted.Top = 0.03125!
    Me.txtDatePrinted.Width = 2.53125!
    '
    'VendorHeader
    '
    Me.VendorHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label41, Me.txtVendorName, Me.Label42, Me.txtEINNumber, Me.Label43, Me.txtAddress, Me.Label44, Me.txt1099Type, Me.Field36, Me.Field38, Me.Field39, Me.Field40, Me.Field41, Me.TextBox2, Me.TextBox3})
    Me.VendorHeader.DataField = "VendorID"
    Me.VendorHeader.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.FirstDetail
    Me.VendorHeader.Height = 1.28125!
    Me.VendorHeader.Name = "VendorHeader"
    Me.VendorHeader.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.All
    '
    'Label41
    '
    Me.Label41.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.Label41.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label41.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.Label41.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label41.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.Label41.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label41.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.Label41.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label41.Height = 0.1875!
    Me.Label41.HyperLink = Nothing
    Me.Label41.Left = 0.0625!
    Me.Label41.Name = "Label41"
    Me.Label41.Style = "background-color: rgb(255,255,255); color: Black; font-size: 8pt; font-weight: bo" &
    "ld; ddo-char-set: 1"
    Me.Label41.Text = "Vendor"
    Me.Label41.Top = 0.03125!
    Me.Label41.Width = 0.96875!
    '
    'txtVendorName
    '
    Me.txtVendorName.Height = 0.3125!
    Me.txtVendorName.Left = 1.0625!
    Me.txtVendorName.Name = "txtVendorName"
    Me.txtVendorName.Style = "color: Black; font-size: 8pt; ddo-char-set: 1"
    Me.txtVendorName.Text = Nothing
    Me.txtVendorName.Top = 0.03125!
    Me.txtVendorName.Width = 2.3125!
    '
    'Label42
    '
    Me.Label42.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.Label42.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label42.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.Label42.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label42.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.Label42.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label42.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.Label42.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label42.Height = 0.1875!
    Me.Label42.HyperLink = Nothing
    Me.Label42.Left = 0.062!
    Me.Label42.Name = "Label42"
    Me.Label42.Style = "background-color: rgb(255,255,255); color: Black; font-size: 8pt; font-weight: bo" &
    "ld; ddo-char-set: 1"
    Me.Label42.Text = "EIN / SSN"
    Me.Label42.Top = 0.65625!
    Me.Label42.Width = 0.96875!
    '
    'txtEINNumber
    '
    Me.txtEINNumber.Height = 0.1875!
    Me.txtEINNumber.Left = 1.062!
    Me.txtEINNumber.Name = "txtEINNumber"
    Me.txtEINNumber.Style = "color: Black; font-size: 8pt; ddo-char-set: 1"
    Me.txtEINNumber.Text = Nothing
    Me.txtEINNumber.Top = 0.65625!
    Me.txtEINNumber.Width = 2.3125!
    '
    'Label43
    '
    Me.Label43.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.Label43.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label43.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.Label43.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label43.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.Label43.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label43.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.Label43.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label43.Height = 0.1875!
    Me.Label43.HyperLink = Nothing
    Me.Label43.Left = 3.59375!
    Me.Label43.Name = "Label43"
    Me.Label43.Style = "background-color: rgb(255,255,255); color: Black; font-size: 8pt; font-weight: bo" &
    "ld; ddo-char-set: 1"
    Me.Label43.Text = "Address"
    Me.Label43.Top = 0.03125!
    Me.Label43.Width = 0.96875!
    '
    'txtAddress
    '
    Me.txtAddress.Height = 0.1875!
    Me.txtAddress.Left = 4.59375!
    Me.txtAddress.Name = "txtAddress"
    Me.txtAddress.Style = "color: Black; font-size: 8pt; ddo-char-set: 1"
    Me.txtAddress.Text = Nothing
    Me.txtAddress.Top = 0.03125!
    Me.txtAddress.Width = 2.71875!
    '
    'Label44
    '
    Me.Label44.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.Label44.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label44.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.Label44.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label44.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.Label44.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label44.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.Label44.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Label44.Height = 0.1875!
    Me.Label44.HyperLink = Nothing
    Me.Label44.Left = 0.062!
    Me.Label44.Name = "Label44"
    Me.Label44.Style = "background-color: rgb(255,255,255); color: Black; font-size: 8pt; font-weight: bo" &
    "ld; ddo-char-set: 1"
    Me.Label44.Text = "1099 Type"
    Me.Label44.Top = 0.84375!
    Me.Label44.Width = 0.96875!
    '
    'txt1099Type
    '
    Me.txt1099Type.Height = 0.1875!
    Me.txt1099Type.Left = 1.062!
    Me.txt1099Type.Name = "txt1099Type"
    Me.txt1099Type.Style = "color: Black; font-size: 8pt; ddo-char-set: 1"
    Me.txt1099Type.Text = Nothing
    Me.txt1099Type.Top = 0.84375!
    Me.txt1099Type.Width = 2.3125!
    '
    'Field36
    '
    Me.Field36.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Field36.Height = 0.15625!
    Me.Field36.Left = 0.0!
    Me.Field36.Name = "Field36"
    Me.Field36.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
    Me.Field36.Text = "Check Number"
    Me.Field36.Top = 1.125!
    Me.Field36.Width = 1.0625!
    '
    'Field38
    '
    Me.Field38.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Field38.Height = 0.15625!
    Me.Field38.Left = 1.0625!
    Me.Field38.Name = "Field38"
    Me.Field38.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
    Me.Field38.Text = "Date"
    Me.Field38.Top = 1.125!
    Me.Field38.Width = 0.9375!
    '
    'Field39
    '
    Me.Field39.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Field39.Height = 0.15625!
    Me.Field39.Left = 2.0!
    Me.Field39.Name = "Field39"
    Me.Field39.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
    Me.Field39.Text = "Memo"
    Me.Field39.Top = 1.125!
    Me.Field39.Width = 2.71875!
    '
    'Field40
    '
    Me.Field40.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Field40.Height = 0.15625!
    Me.Field40.Left = 4.719!
    Me.Field40.Name = "Field40"
    Me.Field40.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
    Me.Field40.Text = "Amount"
    Me.Field40.Top = 1.125!
    Me.Field40.Width = 0.96875!
    '
    'Field41
    '
    Me.Field41.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Field41.Height = 0.15625!
    Me.Field41.Left = 5.69!
    Me.Field41.Name = "Field41"
    Me.Field41.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
    Me.Field41.Text = "Balance"
    Me.Field41.Top = 1.125!
    Me.Field41.Width = 0.96875!
    '
    'VendorFooter
    '
    Me.VendorFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Line3})
    Me.VendorFooter.Height = 0.1763889!
    Me.VendorFooter.Name = "VendorFooter"
    '
    'Line3
    '
    Me.Line3.Height = 0.0!
    Me.Line3.Left = 0.03125!
    Me.Line3.LineWeight = 1.0!
    Me.Line3.Name = "Line3"
    Me.Line3.Top = 0.03125!
    Me.Line3.Width = 7.40625!
    Me.Line3.X1 = 0.03125!
    Me.Line3.X2 = 7.4375!
    Me.Line3.Y1 = 0.03125!
    Me.Line3.Y2 = 0.03125!
    '
    'TextBox2
    '
    Me.TextBox2.CanGrow = False
    Me.TextBox2.Height = 0.3125!
    Me.TextBox2.Left = 0.062!
    Me.TextBox2.Name = "TextBox2"
    Me.TextBox2.Style = "background-color: #FFFFFF; color: Black; font-size: 8pt; font-weight: bold; ddo-c" &
    "har-set: 0"
    Me.TextBox2.Text = "DBA"
    Me.TextBox2.Top = 0.34375!
    Me.TextBox2.Width = 0.969!
    '
    'TextBox3
    '
    Me.TextBox3.Height = 0.3125!
    Me.TextBox3.Left = 1.062!
    Me.TextBox3.Name = "TextBox3"
    Me.TextBox3.Style = "color: Black; font-size: 8pt; ddo-char-set: 0"
    Me.TextBox3.Top = 0.34375!
    Me.TextBox3.Width = 2.313!
    '
    'OleDBDataSource1
    '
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
    Me.Sections.Add(Me.VendorHeader)
    Me.Sections.Add(Me.Detail)
    Me.Sections.Add(Me.VendorFooter)
    Me.Sections.Add(Me.PageFooter)
    Me.Sections.Add(Me.ReportFooter)
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" &
            "size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; f" &
            "ont-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" &
            "size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
    CType(Me.TaskID, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field19, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field20, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field26, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field33, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label41, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtVendorName, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label42, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtEINNumber, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label43, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtAddress, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label44, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txt1099Type, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field36, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field38, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field39, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field40, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field41, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

  End Sub

  Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
  Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
  ''' <summary>
  ''' The group breaks on VendorID, so rows must reach the report already ordered by vendor.
  ''' </summary>
  Private WithEvents VendorHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
  ''' <summary>
  ''' One row per payment; with CanShrink it may print shorter than its 0.15625-inch design height.
  ''' </summary>
  Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
  ''' <summary>
  ''' Prints a full-width rule under each vendor, and its Format event is what advances prevFields
  ''' to the next vendor's row.
  ''' </summary>
  Private WithEvents VendorFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
  Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
  ''' <summary>
  ''' KeepTogether keeps the grand total and its rules on one page; Line1 sits above the total,
  ''' while Line4 and Line5, at 0.3125 and 0.29, form a double rule under it.
  ''' </summary>
  Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
  Private Label41 As GrapeCity.ActiveReports.SectionReportModel.Label
  Private txtVendorName As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private Label42 As GrapeCity.ActiveReports.SectionReportModel.Label
  Private txtEINNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private Label43 As GrapeCity.ActiveReports.SectionReportModel.Label
  Private txtAddress As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private Label44 As GrapeCity.ActiveReports.SectionReportModel.Label
  Private txt1099Type As GrapeCity.ActiveReports.SectionReportModel.TextBox
  ''' <summary>
  ''' Field36 to Field41 are column captions at the foot of the vendor block, lined up with the
  ''' detail columns below: Check Number over Field26 at 0, Date over TaskID at 1.0625, Memo over
  ''' Field33 at 2.0, Amount over Field20 near 4.72, and Balance over Field19 near 5.69.
  ''' </summary>
  Private Field36 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private Field38 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private Field39 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private Field40 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private Field41 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  ''' <summary>
  ''' Despite its name, this box is bound to PaymentDate and printed in short date format "d".
  ''' </summary>
  Private TaskID As GrapeCity.ActiveReports.SectionReportModel.TextBox
  ''' <summary>
  ''' Field19 shows the per-vendor running balance; it restarts at each VendorHeader group. For
  ''' payments of 100 and 50 it shows 100, then 150, while Field20 shows each amount alone.
  ''' </summary>
  Private Field19 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private Field20 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private Field26 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private Field33 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private Line3 As GrapeCity.ActiveReports.SectionReportModel.Line
  ''' <summary>
  ''' Both page boxes use SummaryType.PageCount; the running summary over All makes this one show
  ''' the current page, while txtPageCount, without it, shows the total for "Page # Of #".
  ''' </summary>
  Private txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private Label18 As GrapeCity.ActiveReports.SectionReportModel.Label
  Private Label19 As GrapeCity.ActiveReports.SectionReportModel.Label
  ''' <summary>
  ''' Sums PaymentAmount over every vendor in the report footer, beside the "Grand Total" label;
  ''' unlike Field19 it never resets per group.
  ''' </summary>
  Friend WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents Label1 As GrapeCity.ActiveReports.SectionReportModel.Label
  Friend WithEvents Line1 As GrapeCity.ActiveReports.SectionReportModel.Line
  Friend WithEvents Line4 As GrapeCity.ActiveReports.SectionReportModel.Line
  Friend WithEvents Line5 As GrapeCity.ActiveReports.SectionReportModel.Line
  Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox

  ''' <summary>
  ''' InitializeComponent replaces each of these Nothing values with a new control, and loadLanguage
  ''' must come after it because its table is keyed by control name.
  ''' </summary>
  Public Sub New()
    ReportHeader = Nothing
    PageHeader = Nothing
    VendorHeader = Nothing
    Detail = Nothing
    VendorFooter = Nothing
    PageFooter = Nothing
    ReportFooter = Nothing
    ds = Nothing
    Label41 = Nothing
    txtVendorName = Nothing
    Label42 = Nothing
    txtEINNumber = Nothing
    Label43 = Nothing
    txtAddress = Nothing
    Label44 = Nothing
    txt1099Type = Nothing
    Field36 = Nothing
    Field38 = Nothing
    Field39 = Nothing
    Field40 = Nothing
    Field41 = Nothing
    TaskID = Nothing
    Field19 = Nothing
    Field20 = Nothing
    Field26 = Nothing
    Field33 = Nothing
    Line3 = Nothing
    txtPageNumber = Nothing
    txtPageCount = Nothing
    Label18 = Nothing
    Label19 = Nothing
    txtDatePrinted = Nothing

    ' This call is required by the Windows Form Designer.
    InitializeComponent()
    ' The table is keyed by control name, plus S_ entries for the localize calls. The number
    ' inside "|36788|Misc|" matches that entry's stringKey. Controls with {} keep their designer
    ' text.
    loadLanguage("{'txtPageCount':{'FR':'M','stringKey':33599,'text':'m','ES':'M','DE':'M'}," &
            "'txtDatePrinted':{},'S_35798':{'FR':'Int','stringKey':35798,'text':'Int','ES':'I" &
            "nt','DE':'Int'},'Field19':{},'txtPageNumber':{'FR':'#','stringKey':33600,'text':'" &
            "#','ES':'#','DE':'#'},'txtAddress':{},'S_35797':{'FR':'Nec','stringKey':35797,'te" &
            "xt':'NEC','ES':'Nec','DE':'Nec'},'S_35799':{'FR':'Détail du fournisseur 1099','st" &
            "ringKey':35799,'text':'Vendor 1099 Detail','ES':'Detalle del proveedor 1099','DE'" &
            ":'Lieferant 1099 Detail'},'S_36788':{'FR':'Misc (Misc)','stringKey':36788,'text':" &
            "'Misc','ES':'Misc','DE':'Misc'},'TaskID':{},'TextBox1':{},'Field41':{'FR':'Ballan" &
            "ce','stringKey':33601,'text':'Balance','ES':'equilibrar','DE':'Gleichgewicht'},'F" &
            "ield40':{'FR':'Montant','stringKey':33602,'text':'Amount','ES':'Cantidad','DE':'M" &
            "enge'},'txtVendorName':{},'txt1099Type':{},'Field39':{'FR':'Mémo','stringKey':336" &
            "03,'text':'Memo','ES':'memorándum','DE':'Memo'},'Field38':{'FR':'Date','stringKey" &
            "':33604,'text':'Date','ES':'Fecha','DE':'Datum'},'txtEINNumber':{},'Field26':{},'" &
            "Field36':{'FR':'Numéro de vérification','stringKey':33605,'text':'Check Number'," &
            "'ES':'Verificar número','DE':'Prüfnummer'},'Field20':{},'Field33':{}}")
  End Sub

  ''' <summary>
  ''' Fills the vendor block from prevFields, not Me.Fields. The first header saves the current row
  ''' itself. After that, the row is saved only by VendorFooter_Format, so a header repeated on a
  ''' later page shows the same vendor again.
  ''' </summary>
  Private Sub VendorHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles VendorHeader.Format
    ' An exception in any lookup ends the fill early; boxes set before it keep their text and the
    ' report goes on formatting.
    Try
      If firstRecord = True Then
        prevFields.SaveRow(Me.Fields)
        firstRecord = False
      End If
      ' Both parts are trimmed, so a VendorID of "17 " prints as "17 - " followed by the trimmed
      ' company name.
      txtVendorName.Text = prevFields("VendorID").ToString.Trim & " - " & prevFields("CompanyName").ToString.Trim
      txtAddress.Text = formatAddress(prevFields("Address1"), prevFields("Address2"), prevFields("Address3"),
                                      prevFields("City"), prevFields("State"), prevFields("PostalCode"), "")
      txtEINNumber.Text = prevFields("EINNumber").ToString
      TextBox3.Text = prevFields("DBA").ToString
      ' Type1099 values 1, 2 and 3 map to Misc, Int and NEC. Any other value, including an empty
      ' one, leaves the type blank.
      Select Case If(IsDBNull(prevFields("Type1099")), 0, prevFields("Type1099"))
        Case 1
          txt1099Type.Text = localize("|36788|Misc|")
        Case 2
          txt1099Type.Text = localize("|35798|Int|")
        Case 3
          txt1099Type.Text = localize("|35797|NEC|")
        Case Else
          txt1099Type.Text = ""
      End Select
    Catch ex As Exception
    End Try
  End Sub

  Private Sub rpt1099Detail_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
    ' Runs before any section formats, so the title is localized once per run.
    setLayout(Me, localize("|35799|Vendor 1099 Detail|"), 1, "", 1, Nothing, "")
    ' Created here, before any section formats, because both format handlers read or write it.
    prevFields = New GALTEVIO.Reports.Framework.PrevReportFields
  End Sub

  ''' <summary>
  ''' Saves the row the next vendor header will read. Without this, every later header would repeat
  ''' the first vendor.
  ''' </summary>
  Private Sub VendorFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles VendorFooter.Format
    ' For vendors A then B: the first header saves A's row, and A's footer then saves the row that
    ' B's header reads.
    prevFields.SaveRow(Me.Fields)
  End Sub
End Class
End Namespace
