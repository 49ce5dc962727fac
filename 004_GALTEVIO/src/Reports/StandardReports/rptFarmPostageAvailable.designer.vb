Namespace Reports.StandardReports
Partial Public Class rptFarmPostageAvailable
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase
    
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
    
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
    
    Private Field36 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    
    Private Field38 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    
    Private Field39 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    
    Private Field40 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    
    Private Field41 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    
    Private Field58 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    
    Private txtClientFullName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    
    Private txtAmountPaid As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    
    Private txtDueDate As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    
    Private txtClientID As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    
    Private txtProjectFullName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    
    Private txtAdvanceBill As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    
    Private WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    
    Private WithEvents TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    
    Private WithEvents txtOutsideCosts As GrapeCity.ActiveReports.SectionReportModel.TextBox
    
    Private WithEvents TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    
    Private WithEvents TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    
    Private WithEvents TextBox5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    
    Private WithEvents TextBox6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    
    Private WithEvents txtAmountOpen As GrapeCity.ActiveReports.SectionReportModel.TextBox
    
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptFarmPostageAvailable))
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtClientFullName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAmountPaid = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDueDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtClientID = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtProjectFullName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAdvanceBill = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtOutsideCosts = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAmountOpen = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Field36 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field38 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field39 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field40 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field41 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field58 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        CType(Me.txtClientFullName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAmountPaid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDueDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClientID, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProjectFullName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAdvanceBill, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOutsideCosts, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAmountOpen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field36, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field38, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field39, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field40, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field41, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field58, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtClientFullName, Me.txtAmountPaid, Me.txtDueDate, Me.txtClientID, Me.txtProjectFullName, Me.txtAdvanceBill, Me.txtOutsideCosts, Me.txtAmountOpen})
        Me.Detail.Height = 0.15625!
        Me.Detail.Name = "Detail"
        '
        'txtClientFullName
        '
        Me.txtClientFullName.DataField = "ClientFullName"
        Me.txtClientFullName.Height = 0.15625!
        Me.txtClientFullName.Left = 0.6530001!
        Me.txtClientFullName.Name = "txtClientFullName"
        Me.txtClientFullName.Style = "color: Black; font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.txtClientFullName.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtClientFullName.Tag = "detail"
        Me.txtClientFullName.Text = Nothing
        Me.txtClientFullName.Top = 0.0!
        Me.txtClientFullName.Width = 0.831!
        '
        'txtAmountPaid
        '
        Me.txtAmountPaid.DataField = "AmountPaid"
        Me.txtAmountPaid.Height = 0.15625!
        Me.txtAmountPaid.Left = 4.493!
        Me.txtAmountPaid.Name = "txtAmountPaid"
        Me.txtAmountPaid.OutputFormat = resources.GetString("txtAmountPaid.OutputFormat")
        Me.txtAmountPaid.Style = "color: Black; font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtAmountPaid.Tag = "detail"
        Me.txtAmountPaid.Text = Nothing
        Me.txtAmountPaid.Top = 0.0!
        Me.txtAmountPaid.Width = 0.96875!
        '
        'txtDueDate
        '
        Me.txtDueDate.DataField = "DueDate"
        Me.txtDueDate.Height = 0.15625!
        Me.txtDueDate.Left = 2.364!
        Me.txtDueDate.Name = "txtDueDate"
        Me.txtDueDate.OutputFormat = resources.GetString("txtDueDate.OutputFormat")
        Me.txtDueDate.Style = "color: Black; font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtDueDate.Tag = "detail"
        Me.txtDueDate.Text = Nothing
        Me.txtDueDate.Top = 0.0!
        Me.txtDueDate.Width = 0.96875!
        '
        'txtClientID
        '
        Me.txtClientID.DataField = "ClientID"
        Me.txtClientID.Height = 0.15625!
        Me.txtClientID.Left = 0.0!
        Me.txtClientID.Name = "txtClientID"
        Me.txtClientID.Style = "color: Black; font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.txtClientID.Tag = "detail"
        Me.txtClientID.Text = Nothing
        Me.txtClientID.Top = 0.0!
        Me.txtClientID.Width = 0.6530001!
        '
        'txtProjectFullName
        '
        Me.txtProjectFullName.DataField = "ProjectFullName"
        Me.txtProjectFullName.Height = 0.15625!
        Me.txtProjectFullName.Left = 1.492!
        Me.txtProjectFullName.Name = "txtProjectFullName"
        Me.txtProjectFullName.Style = "color: Black; font-size: 8pt; text-align: left; ddo-char-set: 1"
        Me.txtProjectFullName.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtProjectFullName.Tag = "detail"
        Me.txtProjectFullName.Text = Nothing
        Me.txtProjectFullName.Top = 0.0!
        Me.txtProjectFullName.Width = 0.872!
        '
        'txtAdvanceBill
        '
        Me.txtAdvanceBill.DataField = "InvoiceTotalAmount"
        Me.txtAdvanceBill.Height = 0.15625!
        Me.txtAdvanceBill.Left = 3.325!
        Me.txtAdvanceBill.Name = "txtAdvanceBill"
        Me.txtAdvanceBill.OutputFormat = resources.GetString("txtAdvanceBill.OutputFormat")
        Me.txtAdvanceBill.Style = "color: Black; font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtAdvanceBill.Tag = "detail"
        Me.txtAdvanceBill.Text = Nothing
        Me.txtAdvanceBill.Top = 0.0!
        Me.txtAdvanceBill.Width = 1.161!
        '
        'txtOutsideCosts
        '
        Me.txtOutsideCosts.DataField = "OutsideCosts"
        Me.txtOutsideCosts.Height = 0.15625!
        Me.txtOutsideCosts.Left = 5.454!
        Me.txtOutsideCosts.Name = "txtOutsideCosts"
        Me.txtOutsideCosts.OutputFormat = resources.GetString("txtOutsideCosts.OutputFormat")
        Me.txtOutsideCosts.Style = "color: Black; font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtOutsideCosts.Tag = "detail"
        Me.txtOutsideCosts.Text = Nothing
        Me.txtOutsideCosts.Top = 0.0!
        Me.txtOutsideCosts.Width = 0.96875!
        '
        'txtAmountOpen
        '
        Me.txtAmountOpen.DataField = "AmountOpen"
        Me.txtAmountOpen.Height = 0.15625!
        Me.txtAmountOpen.Left = 6.438!
        Me.txtAmountOpen.Name = "txtAmountOpen"
        Me.txtAmountOpen.OutputFormat = resources.GetString("txtAmountOpen.OutputFormat")
        Me.txtAmountOpen.Style = "color: Black; font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtAmountOpen.Tag = "detail"
        Me.txtAmountOpen.Text = Nothing
        Me.txtAmountOpen.Top = 0.0!
        Me.txtAmountOpen.Width = 0.96875!
        '
        'ReportHeader
        '
        Me.ReportHeader.CanShrink = True
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox3, Me.TextBox4, Me.TextBox5, Me.TextBox6})
        Me.ReportFooter.Height = 0.2083333!
        Me.ReportFooter.KeepTogether = True
        Me.ReportFooter.Name = "ReportFooter"
        '
        'TextBox3
        '
        Me.TextBox3.DataField = "InvoiceTotalAmount"
        Me.TextBox3.Height = 0.15625!
        Me.TextBox3.Left = 3.333!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.OutputFormat = resources.GetString("TextBox3.OutputFormat")
        Me.TextBox3.Style = "color: Black; font-size: 8pt; text-align: left; ddo-char-set: 1"
        Me.TextBox3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TextBox3.Tag = ""
        Me.TextBox3.Text = Nothing
        Me.TextBox3.Top = 0.0!
        Me.TextBox3.Width = 1.161!
        '
        'TextBox4
        '
        Me.TextBox4.DataField = "AmountPaid"
        Me.TextBox4.Height = 0.15625!
        Me.TextBox4.Left = 4.494!
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.OutputFormat = resources.GetString("TextBox4.OutputFormat")
        Me.TextBox4.Style = "color: Black; font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.TextBox4.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TextBox4.Tag = ""
        Me.TextBox4.Text = Nothing
        Me.TextBox4.Top = 0.0!
        Me.TextBox4.Width = 0.96875!
        '
        'TextBox5
        '
        Me.TextBox5.DataField = "OutsideCosts"
        Me.TextBox5.Height = 0.15625!
        Me.TextBox5.Left = 5.462!
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.OutputFormat = resources.GetString("TextBox5.OutputFormat")
        Me.TextBox5.Style = "color: Black; font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.TextBox5.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TextBox5.Tag = ""
        Me.TextBox5.Text = Nothing
        Me.TextBox5.Top = 0.0!
        Me.TextBox5.Width = 0.96875!
        '
        'TextBox6
        '
        Me.TextBox6.DataField = "AmountOpen"
        Me.TextBox6.Height = 0.15625!
        Me.TextBox6.Left = 6.423!
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.OutputFormat = resources.GetString("TextBox6.OutputFormat")
        Me.TextBox6.Style = "color: Black; font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.TextBox6.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TextBox6.Tag = ""
        Me.TextBox6.Text = Nothing
        Me.TextBox6.Top = 0.0!
        Me.TextBox6.Width = 0.96875!
        '
        'PageHeader
        '
        Me.PageHeader.CanShrink = True
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field36, Me.Field38, Me.Field39, Me.Field40, Me.Field41, Me.Field58, Me.TextBox1, Me.TextBox2})
        Me.PageHeader.Height = 0.21875!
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
        Me.Field36.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field36.Tag = "heading"
        Me.Field36.Text = "Client ID"
        Me.Field36.Top = 0.021!
        Me.Field36.Width = 0.646!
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
        Me.Field38.Left = 0.661!
        Me.Field38.Name = "Field38"
        Me.Field38.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field38.Tag = "heading"
        Me.Field38.Text = "Client Full Name"
        Me.Field38.Top = 0.021!
        Me.Field38.Width = 0.8230001!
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
        Me.Field39.Left = 1.483786!
        Me.Field39.Name = "Field39"
        Me.Field39.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field39.Tag = "heading"
        Me.Field39.Text = "Project"
        Me.Field39.Top = 0.021!
        Me.Field39.Width = 0.8649999!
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
        Me.Field40.Left = 2.356179!
        Me.Field40.Name = "Field40"
        Me.Field40.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field40.Tag = "heading"
        Me.Field40.Text = "Due Date"
        Me.Field40.Top = 0.021!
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
        Me.Field41.Left = 4.485714!
        Me.Field41.Name = "Field41"
        Me.Field41.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field41.Tag = "heading"
        Me.Field41.Text = "Amount Paid"
        Me.Field41.Top = 0.021!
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
        Me.Field58.Left = 3.332322!
        Me.Field58.MultiLine = False
        Me.Field58.Name = "Field58"
        Me.Field58.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; white-space: nowrap; ddo-char-set: 1"
        Me.Field58.Tag = "heading"
        Me.Field58.Text = "Advanced Billing Invoice"
        Me.Field58.Top = 0.021!
        Me.Field58.Width = 1.146!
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
        Me.TextBox1.Left = 5.461857!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox1.Tag = "heading"
        Me.TextBox1.Text = "Outside Costs"
        Me.TextBox1.Top = 0.021!
        Me.TextBox1.Width = 0.96875!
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
        Me.TextBox2.Height = 0.15625!
        Me.TextBox2.Left = 6.438!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox2.Tag = "heading"
        Me.TextBox2.Text = "Amount Open"
        Me.TextBox2.Top = 0.021!
        Me.TextBox2.Width = 0.96875!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'rptFarmPostageAvailable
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
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-si" &
            "ze: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; f" &
            "ont-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-si" &
            "ze: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtClientFullName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAmountPaid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDueDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClientID, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProjectFullName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAdvanceBill, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOutsideCosts, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAmountOpen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field36, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field38, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field39, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field40, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field41, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field58, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
End Class
End Namespace
