Namespace Reports.StandardReports
Partial Public Class rptDeposit
	Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
	Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
	Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
	Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
	Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
  Private lblTopLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Public txtConditions As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private Label41 As GrapeCity.ActiveReports.SectionReportModel.Label
  Private txtAccountNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private Label42 As GrapeCity.ActiveReports.SectionReportModel.Label
  Private TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private Label43 As GrapeCity.ActiveReports.SectionReportModel.Label
  Private TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private Label44 As GrapeCity.ActiveReports.SectionReportModel.Label
  Private TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private TextBox5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private TextBox6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private TextBox7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private TextBox8 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private TextBox9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private TextBox10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private TextBox11 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private TextBox12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private TextBox13 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private Label18 As GrapeCity.ActiveReports.SectionReportModel.Label
  Private Label19 As GrapeCity.ActiveReports.SectionReportModel.Label
  Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox

  Private Sub InitializeComponent()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptDeposit))
    Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
    Me.TextBox8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.TextBox9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.TextBox10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.TextBox11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.TextBox12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Me.lblTopLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtConditions = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label
    Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label
    Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Me.Label41 = New GrapeCity.ActiveReports.SectionReportModel.Label
    Me.txtAccountNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.Label42 = New GrapeCity.ActiveReports.SectionReportModel.Label
    Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.Label43 = New GrapeCity.ActiveReports.SectionReportModel.Label
    Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.Label44 = New GrapeCity.ActiveReports.SectionReportModel.Label
    Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.TextBox6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.TextBox7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Me.TextBox13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label41, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtAccountNumber, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label42, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label43, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Label44, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
    '
    'Detail
    '
    Me.Detail.ColumnSpacing = 0.0!
    Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox8, Me.TextBox9, Me.TextBox10, Me.TextBox11, Me.TextBox12})
    Me.Detail.Height = 0.1875!
    Me.Detail.Name = "Detail"
    '
    'TextBox8
    '
    Me.TextBox8.Border.BottomColor = System.Drawing.Color.Black
    Me.TextBox8.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.TextBox8.Border.LeftColor = System.Drawing.Color.Black
    Me.TextBox8.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.TextBox8.Border.RightColor = System.Drawing.Color.Black
    Me.TextBox8.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.TextBox8.Border.TopColor = System.Drawing.Color.Black
    Me.TextBox8.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.TextBox8.DataField = "ReferenceNumber"
    Me.TextBox8.Height = 0.171875!
    Me.TextBox8.Left = 0.0!
    Me.TextBox8.Name = "TextBox8"
    Me.TextBox8.Style = "text-align: left; font-size: 8pt; vertical-align: middle; "
    Me.TextBox8.Text = Nothing
    Me.TextBox8.Top = 0.0!
    Me.TextBox8.Width = 1.21875!
    '
    'TextBox9
    '
    Me.TextBox9.Border.BottomColor = System.Drawing.Color.Black
    Me.TextBox9.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.TextBox9.Border.LeftColor = System.Drawing.Color.Black
    Me.TextBox9.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.TextBox9.Border.RightColor = System.Drawing.Color.Black
    Me.TextBox9.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.TextBox9.Border.TopColor = System.Drawing.Color.Black
    Me.TextBox9.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.TextBox9.DataField = "CheckMethod"
    Me.TextBox9.Height = 0.171875!
    Me.TextBox9.Left = 1.21875!
    Me.TextBox9.Name = "TextBox9"
    Me.TextBox9.Style = "text-align: left; font-size: 8pt; vertical-align: middle; "
    Me.TextBox9.Text = Nothing
    Me.TextBox9.Top = 0.0!
    Me.TextBox9.Width = 1.0!
    '
    'TextBox10
    '
    Me.TextBox10.Border.BottomColor = System.Drawing.Color.Black
    Me.TextBox10.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.TextBox10.Border.LeftColor = System.Drawing.Color.Black
    Me.TextBox10.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.TextBox10.Border.RightColor = System.Drawing.Color.Black
    Me.TextBox10.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.TextBox10.Border.TopColor = System.Drawing.Color.Black
    Me.TextBox10.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.TextBox10.DataField = "CompanyName"
    Me.TextBox10.Height = 0.171875!
    Me.TextBox10.Left = 2.21875!
    Me.TextBox10.Name = "TextBox10"
    Me.TextBox10.Style = "text-align: left; font-size: 8pt; vertical-align: middle; "
    Me.TextBox10.Text = Nothing
    Me.TextBox10.Top = 0.0!
    Me.TextBox10.Width = 2.03125!
    '
    'TextBox11
    '
    Me.TextBox11.Border.BottomColor = System.Drawing.Color.Black
    Me.TextBox11.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.TextBox11.Border.LeftColor = System.Drawing.Color.Black
    Me.TextBox11.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.TextBox11.Border.RightColor = System.Drawing.Color.Black
    Me.TextBox11.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.TextBox11.Border.TopColor = System.Drawing.Color.Black
    Me.TextBox11.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.TextBox11.DataField = "Description"
    Me.TextBox11.Height = 0.171875!
    Me.TextBox11.Left = 4.25!
    Me.TextBox11.Name = "TextBox11"
    Me.TextBox11.Style = "text-align: left; font-size: 8pt; vertical-align: middle; "
    Me.TextBox11.Text = Nothing
    Me.TextBox11.Top = 0.0!
    Me.TextBox11.Width = 1.984375!
    '
    'TextBox12
    '
    Me.TextBox12.Border.BottomColor = System.Drawing.Color.Black
    Me.TextBox12.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.TextBox12.Border.LeftColor = System.Drawing.Color.Black
    Me.TextBox12.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.TextBox12.Border.RightColor = System.Drawing.Color.Black
    Me.TextBox12.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.TextBox12.Border.TopColor = System.Drawing.Color.Black
    Me.TextBox12.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.TextBox12.DataField = "CheckAmount"
    Me.TextBox12.Height = 0.171875!
    Me.TextBox12.Left = 6.234375!
    Me.TextBox12.Name = "TextBox12"
    Me.TextBox12.OutputFormat = resources.GetString("TextBox12.OutputFormat")
    Me.TextBox12.Style = "text-align: right; font-size: 8pt; vertical-align: middle; "
    Me.TextBox12.Text = Nothing
    Me.TextBox12.Top = 0.0!
    Me.TextBox12.Width = 1.21875!
    '
    'PageHeader
    '
    Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblTopLabel, Me.txtConditions})
    Me.PageHeader.Height = 0.2909722!
    Me.PageHeader.Name = "PageHeader"
    '
    'lblTopLabel
    '
    Me.lblTopLabel.Border.BottomColor = System.Drawing.Color.Black
    Me.lblTopLabel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.lblTopLabel.Border.LeftColor = System.Drawing.Color.Black
    Me.lblTopLabel.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.lblTopLabel.Border.RightColor = System.Drawing.Color.Black
    Me.lblTopLabel.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.lblTopLabel.Border.TopColor = System.Drawing.Color.Black
    Me.lblTopLabel.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.lblTopLabel.Height = 0.21875!
    Me.lblTopLabel.Left = 0.0!
    Me.lblTopLabel.Name = "lblTopLabel"
    Me.lblTopLabel.Style = "font-weight: bold; font-size: 12pt; "
    Me.lblTopLabel.Text = "Deposit Summary"
    Me.lblTopLabel.Top = 0.03125!
    Me.lblTopLabel.Width = 2.40625!
    '
    'txtConditions
    '
    Me.txtConditions.Border.BottomColor = System.Drawing.Color.Black
    Me.txtConditions.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.txtConditions.Border.LeftColor = System.Drawing.Color.Black
    Me.txtConditions.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.txtConditions.Border.RightColor = System.Drawing.Color.Black
    Me.txtConditions.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.txtConditions.Border.TopColor = System.Drawing.Color.Black
    Me.txtConditions.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.txtConditions.CanShrink = True
    Me.txtConditions.Height = 0.125!
    Me.txtConditions.Left = 4.25!
    Me.txtConditions.Name = "txtConditions"
    Me.txtConditions.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 7pt; "
    Me.txtConditions.Text = Nothing
    Me.txtConditions.Top = 0.03125!
    Me.txtConditions.Width = 3.1875!
    '
    'PageFooter
    '
    Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPageNumber, Me.txtPageCount, Me.Label18, Me.Label19, Me.txtDatePrinted})
    Me.PageFooter.Height = 0.25!
    Me.PageFooter.Name = "PageFooter"
    '
    'txtPageNumber
    '
    Me.txtPageNumber.Border.BottomColor = System.Drawing.Color.Black
    Me.txtPageNumber.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.txtPageNumber.Border.LeftColor = System.Drawing.Color.Black
    Me.txtPageNumber.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.txtPageNumber.Border.RightColor = System.Drawing.Color.Black
    Me.txtPageNumber.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.txtPageNumber.Border.TopColor = System.Drawing.Color.Black
    Me.txtPageNumber.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.txtPageNumber.Height = 0.125!
    Me.txtPageNumber.Left = 3.3125!
    Me.txtPageNumber.Name = "txtPageNumber"
    Me.txtPageNumber.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
    Me.txtPageNumber.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
    Me.txtPageNumber.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
    Me.txtPageNumber.Text = "#"
    Me.txtPageNumber.Top = 0.03125!
    Me.txtPageNumber.Width = 0.40625!
    '
    'txtPageCount
    '
    Me.txtPageCount.Border.BottomColor = System.Drawing.Color.Black
    Me.txtPageCount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.txtPageCount.Border.LeftColor = System.Drawing.Color.Black
    Me.txtPageCount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.txtPageCount.Border.RightColor = System.Drawing.Color.Black
    Me.txtPageCount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.txtPageCount.Border.TopColor = System.Drawing.Color.Black
    Me.txtPageCount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.txtPageCount.Height = 0.125!
    Me.txtPageCount.Left = 4.09375!
    Me.txtPageCount.Name = "txtPageCount"
    Me.txtPageCount.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
    Me.txtPageCount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
    Me.txtPageCount.Text = "m"
    Me.txtPageCount.Top = 0.046875!
    Me.txtPageCount.Width = 0.9375!
    '
    'Label18
    '
    Me.Label18.Border.BottomColor = System.Drawing.Color.Black
    Me.Label18.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.Label18.Border.LeftColor = System.Drawing.Color.Black
    Me.Label18.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.Label18.Border.RightColor = System.Drawing.Color.Black
    Me.Label18.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.Label18.Border.TopColor = System.Drawing.Color.Black
    Me.Label18.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.Label18.Height = 0.125!
    Me.Label18.HyperLink = Nothing
    Me.Label18.Left = 2.90625!
    Me.Label18.Name = "Label18"
    Me.Label18.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
    Me.Label18.Text = "Page:"
    Me.Label18.Top = 0.03125!
    Me.Label18.Width = 0.375!
    '
    'Label19
    '
    Me.Label19.Border.BottomColor = System.Drawing.Color.Black
    Me.Label19.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.Label19.Border.LeftColor = System.Drawing.Color.Black
    Me.Label19.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.Label19.Border.RightColor = System.Drawing.Color.Black
    Me.Label19.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.Label19.Border.TopColor = System.Drawing.Color.Black
    Me.Label19.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.Label19.Height = 0.125!
    Me.Label19.HyperLink = Nothing
    Me.Label19.Left = 3.78125!
    Me.Label19.Name = "Label19"
    Me.Label19.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
    Me.Label19.Text = "Of"
    Me.Label19.Top = 0.03125!
    Me.Label19.Width = 0.1875!
    '
    'txtDatePrinted
    '
    Me.txtDatePrinted.Border.BottomColor = System.Drawing.Color.Black
    Me.txtDatePrinted.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.txtDatePrinted.Border.LeftColor = System.Drawing.Color.Black
    Me.txtDatePrinted.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.txtDatePrinted.Border.RightColor = System.Drawing.Color.Black
    Me.txtDatePrinted.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.txtDatePrinted.Border.TopColor = System.Drawing.Color.Black
    Me.txtDatePrinted.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.txtDatePrinted.Height = 0.125!
    Me.txtDatePrinted.Left = 5.28125!
    Me.txtDatePrinted.Name = "txtDatePrinted"
    Me.txtDatePrinted.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
    Me.txtDatePrinted.Text = Nothing
    Me.txtDatePrinted.Top = 0.03125!
    Me.txtDatePrinted.Width = 2.1875!
    '
    'GroupHeader1
    '
    Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label41, Me.txtAccountNumber, Me.Label42, Me.TextBox1, Me.Label43, Me.TextBox2, Me.Label44, Me.TextBox3, Me.TextBox4, Me.TextBox5, Me.TextBox6, Me.TextBox7})
    Me.GroupHeader1.DataField = "DepositKey"
    Me.GroupHeader1.Height = 1.009722!
    Me.GroupHeader1.Name = "GroupHeader1"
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
    Me.Label41.Height = 0.15625!
    Me.Label41.HyperLink = Nothing
    Me.Label41.Left = 0.0625!
    Me.Label41.Name = "Label41"
    Me.Label41.Style = "ddo-char-set: 1; font-weight: bold; background-color: rgb(255,255,255); font-siz" & _
        "e: 8pt; "
    Me.Label41.Text = "Account"
    Me.Label41.Top = 0.03125!
    Me.Label41.Width = 0.96875!
    '
    'txtAccountNumber
    '
    Me.txtAccountNumber.Border.BottomColor = System.Drawing.Color.Black
    Me.txtAccountNumber.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.txtAccountNumber.Border.LeftColor = System.Drawing.Color.Black
    Me.txtAccountNumber.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.txtAccountNumber.Border.RightColor = System.Drawing.Color.Black
    Me.txtAccountNumber.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.txtAccountNumber.Border.TopColor = System.Drawing.Color.Black
    Me.txtAccountNumber.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.txtAccountNumber.DataField = "DepositID"
    Me.txtAccountNumber.Height = 0.15625!
    Me.txtAccountNumber.Left = 1.25!
    Me.txtAccountNumber.Name = "txtAccountNumber"
    Me.txtAccountNumber.OutputFormat = resources.GetString("txtAccountNumber.OutputFormat")
    Me.txtAccountNumber.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 8pt; "
    Me.txtAccountNumber.Text = Nothing
    Me.txtAccountNumber.Top = 0.390625!
    Me.txtAccountNumber.Width = 1.984375!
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
    Me.Label42.Height = 0.15625!
    Me.Label42.HyperLink = Nothing
    Me.Label42.Left = 0.0625!
    Me.Label42.Name = "Label42"
    Me.Label42.Style = "ddo-char-set: 1; font-weight: bold; background-color: rgb(255,255,255); font-siz" & _
        "e: 8pt; "
    Me.Label42.Text = "Account"
    Me.Label42.Top = 0.03125!
    Me.Label42.Width = 0.96875!
    '
    'TextBox1
    '
    Me.TextBox1.Border.BottomColor = System.Drawing.Color.Black
    Me.TextBox1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.TextBox1.Border.LeftColor = System.Drawing.Color.Black
    Me.TextBox1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.TextBox1.Border.RightColor = System.Drawing.Color.Black
    Me.TextBox1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.TextBox1.Border.TopColor = System.Drawing.Color.Black
    Me.TextBox1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.TextBox1.DataField = "AccountName"
    Me.TextBox1.Height = 0.15625!
    Me.TextBox1.Left = 1.25!
    Me.TextBox1.Name = "TextBox1"
    Me.TextBox1.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 8pt; "
    Me.TextBox1.Text = Nothing
    Me.TextBox1.Top = 0.03125!
    Me.TextBox1.Width = 4.578125!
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
    Me.Label43.Height = 0.15625!
    Me.Label43.HyperLink = Nothing
    Me.Label43.Left = 0.046875!
    Me.Label43.Name = "Label43"
    Me.Label43.Style = "ddo-char-set: 1; font-weight: bold; background-color: rgb(255,255,255); font-siz" & _
        "e: 8pt; "
    Me.Label43.Text = "Deposit ID"
    Me.Label43.Top = 0.390625!
    Me.Label43.Width = 0.96875!
    '
    'TextBox2
    '
    Me.TextBox2.Border.BottomColor = System.Drawing.Color.Black
    Me.TextBox2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.TextBox2.Border.LeftColor = System.Drawing.Color.Black
    Me.TextBox2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.TextBox2.Border.RightColor = System.Drawing.Color.Black
    Me.TextBox2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.TextBox2.Border.TopColor = System.Drawing.Color.Black
    Me.TextBox2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.TextBox2.DataField = "DepositDate"
    Me.TextBox2.Height = 0.15625!
    Me.TextBox2.Left = 1.25!
    Me.TextBox2.Name = "TextBox2"
    Me.TextBox2.OutputFormat = resources.GetString("TextBox2.OutputFormat")
    Me.TextBox2.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 8pt; "
    Me.TextBox2.Text = Nothing
    Me.TextBox2.Top = 0.203125!
    Me.TextBox2.Width = 1.984375!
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
    Me.Label44.Height = 0.15625!
    Me.Label44.HyperLink = Nothing
    Me.Label44.Left = 0.0625!
    Me.Label44.Name = "Label44"
    Me.Label44.Style = "ddo-char-set: 1; font-weight: bold; background-color: rgb(255,255,255); font-siz" & _
        "e: 8pt; "
    Me.Label44.Text = "Deposit Date"
    Me.Label44.Top = 0.21875!
    Me.Label44.Width = 0.96875!
    '
    'TextBox3
    '
    Me.TextBox3.Border.BottomColor = System.Drawing.Color.Black
    Me.TextBox3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox3.Border.LeftColor = System.Drawing.Color.Black
    Me.TextBox3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox3.Border.RightColor = System.Drawing.Color.Black
    Me.TextBox3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox3.Border.TopColor = System.Drawing.Color.Black
    Me.TextBox3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox3.Height = 0.171875!
    Me.TextBox3.Left = 0.0!
    Me.TextBox3.Name = "TextBox3"
    Me.TextBox3.Style = "text-align: center; font-size: 8pt; "
    Me.TextBox3.Text = "Reference"
    Me.TextBox3.Top = 0.75!
    Me.TextBox3.Width = 1.21875!
    '
    'TextBox4
    '
    Me.TextBox4.Border.BottomColor = System.Drawing.Color.Black
    Me.TextBox4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox4.Border.LeftColor = System.Drawing.Color.Black
    Me.TextBox4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox4.Border.RightColor = System.Drawing.Color.Black
    Me.TextBox4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox4.Border.TopColor = System.Drawing.Color.Black
    Me.TextBox4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox4.Height = 0.171875!
    Me.TextBox4.Left = 1.21875!
    Me.TextBox4.Name = "TextBox4"
    Me.TextBox4.Style = "text-align: center; font-size: 8pt; "
    Me.TextBox4.Text = "Pmt Method"
    Me.TextBox4.Top = 0.75!
    Me.TextBox4.Width = 1.0!
    '
    'TextBox5
    '
    Me.TextBox5.Border.BottomColor = System.Drawing.Color.Black
    Me.TextBox5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox5.Border.LeftColor = System.Drawing.Color.Black
    Me.TextBox5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox5.Border.RightColor = System.Drawing.Color.Black
    Me.TextBox5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox5.Border.TopColor = System.Drawing.Color.Black
    Me.TextBox5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox5.Height = 0.171875!
    Me.TextBox5.Left = 2.21875!
    Me.TextBox5.Name = "TextBox5"
    Me.TextBox5.Style = "text-align: center; font-size: 8pt; "
    Me.TextBox5.Text = "Rec From"
    Me.TextBox5.Top = 0.75!
    Me.TextBox5.Width = 2.03125!
    '
    'TextBox6
    '
    Me.TextBox6.Border.BottomColor = System.Drawing.Color.Black
    Me.TextBox6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox6.Border.LeftColor = System.Drawing.Color.Black
    Me.TextBox6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox6.Border.RightColor = System.Drawing.Color.Black
    Me.TextBox6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox6.Border.TopColor = System.Drawing.Color.Black
    Me.TextBox6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox6.Height = 0.171875!
    Me.TextBox6.Left = 4.25!
    Me.TextBox6.Name = "TextBox6"
    Me.TextBox6.Style = "text-align: center; font-size: 8pt; "
    Me.TextBox6.Text = "Memo"
    Me.TextBox6.Top = 0.75!
    Me.TextBox6.Width = 1.984375!
    '
    'TextBox7
    '
    Me.TextBox7.Border.BottomColor = System.Drawing.Color.Black
    Me.TextBox7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox7.Border.LeftColor = System.Drawing.Color.Black
    Me.TextBox7.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox7.Border.RightColor = System.Drawing.Color.Black
    Me.TextBox7.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox7.Border.TopColor = System.Drawing.Color.Black
    Me.TextBox7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox7.Height = 0.171875!
    Me.TextBox7.Left = 6.234375!
    Me.TextBox7.Name = "TextBox7"
    Me.TextBox7.Style = "text-align: center; font-size: 8pt; "
    Me.TextBox7.Text = "Amount"
    Me.TextBox7.Top = 0.75!
    Me.TextBox7.Width = 1.21875!
    '
    'GroupFooter1
    '
    Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox13})
    Me.GroupFooter1.Height = 0.25!
    Me.GroupFooter1.Name = "GroupFooter1"
    '
    'TextBox13
    '
    Me.TextBox13.Border.BottomColor = System.Drawing.Color.Black
    Me.TextBox13.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.TextBox13.Border.LeftColor = System.Drawing.Color.Black
    Me.TextBox13.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.TextBox13.Border.RightColor = System.Drawing.Color.Black
    Me.TextBox13.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.[None]
    Me.TextBox13.Border.TopColor = System.Drawing.Color.Black
    Me.TextBox13.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox13.DataField = "CheckAmount"
    Me.TextBox13.Height = 0.171875!
    Me.TextBox13.Left = 6.234375!
    Me.TextBox13.Name = "TextBox13"
    Me.TextBox13.OutputFormat = resources.GetString("TextBox13.OutputFormat")
    Me.TextBox13.Style = "text-align: right; font-weight: bold; font-size: 8pt; vertical-align: middle; "
    Me.TextBox13.SummaryGroup = "GroupHeader1"
    Me.TextBox13.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
    Me.TextBox13.Text = Nothing
    Me.TextBox13.Top = 0.03125!
    Me.TextBox13.Width = 1.21875!
    '
    'rptDeposit
    '
    Me.MasterReport = False
    Me.PageSettings.Margins.Bottom = 0.5!
    Me.PageSettings.Margins.Left = 0.5!
    Me.PageSettings.Margins.Right = 0.5!
    Me.PageSettings.Margins.Top = 0.5!
    Me.PageSettings.PaperHeight = 11.0!
    Me.PageSettings.PaperWidth = 8.5!
    Me.PrintWidth = 7.5!
    Me.Sections.Add(Me.PageHeader)
    Me.Sections.Add(Me.GroupHeader1)
    Me.Sections.Add(Me.Detail)
    Me.Sections.Add(Me.GroupFooter1)
    Me.Sections.Add(Me.PageFooter)
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; f" & _
            "ont-size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bol" & _
            "d; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; f" & _
            "ont-size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
    CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label41, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtAccountNumber, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label42, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label43, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Label44, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

  End Sub

End Class
End Namespace
