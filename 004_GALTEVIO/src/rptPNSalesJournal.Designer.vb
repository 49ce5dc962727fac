Partial Public Class rptPNSalesJournal
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Friend WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox8 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox11 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Public WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
    Private Label6 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Public txtConditions As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Public WithEvents lblProjectName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public WithEvents lblInvoiceDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public WithEvents lblInvoiceNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public WithEvents lblProjectNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox37 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Public WithEvents lblClient As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtMonth2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth6 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth7 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth8 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtMonth9 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Public WithEvents lblParentClient As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox26 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox27 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Line As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
    Private txtGH1Label As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Public WithEvents txtProjectNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Public WithEvents txtProjectName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public WithEvents txtInvoiceNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public WithEvents txtInvoiceDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public WithEvents txtClient As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox13 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox14 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox15 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox16 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox17 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox18 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox20 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox21 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Public WithEvents txtParentClient As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Month42 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Month52 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Month72 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Month82 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Month92 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Month102 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Pieces2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtGF1Label As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Label18 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label19 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptPNSalesJournal))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtProjectNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtProjectName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtInvoiceNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtInvoiceDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtClient = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox14 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox15 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox16 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox18 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox21 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtParentClient = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.txtMonth3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblProjectName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtConditions = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblInvoiceDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblInvoiceNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblProjectNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox37 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblClient = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblParentClient = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox26 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox27 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtGH1Label = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.Month42 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Month52 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Month72 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Month82 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Month92 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Month102 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Pieces2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF1Label = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtProjectNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProjectName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInvoiceNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInvoiceDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClient, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox21, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtParentClient, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblProjectName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblInvoiceDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblInvoiceNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblProjectNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox37, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblClient, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblParentClient, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox26, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox27, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGH1Label, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Month42, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Month52, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Month72, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Month82, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Month92, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Month102, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Pieces2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1Label, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.ColumnSpacing = 0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtProjectNumber, Me.TextBox3, Me.TextBox5, Me.txtProjectName, Me.txtInvoiceNumber, Me.txtInvoiceDate, Me.txtClient, Me.TextBox13, Me.TextBox14, Me.TextBox15, Me.TextBox16, Me.TextBox17, Me.TextBox18, Me.TextBox20, Me.TextBox21, Me.txtParentClient, Me.TextBox1})
        Me.Detail.Height = 0.1458334!
        Me.Detail.Name = "Detail"
        '
        'txtProjectNumber
        '
        Me.txtProjectNumber.DataField = "ProjectNumber"
        Me.txtProjectNumber.Height = 0.125!
        Me.txtProjectNumber.Left = 2.6875!
        Me.txtProjectNumber.Name = "txtProjectNumber"
        Me.txtProjectNumber.OutputFormat = resources.GetString("txtProjectNumber.OutputFormat")
        Me.txtProjectNumber.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtProjectNumber.Text = Nothing
        Me.txtProjectNumber.Top = 0.0!
        Me.txtProjectNumber.Width = 0.8125!
        '
        'TextBox3
        '
        Me.TextBox3.DataField = "InvoiceTotalAmount"
        Me.TextBox3.Height = 0.125!
        Me.TextBox3.Left = 7.749001!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.OutputFormat = resources.GetString("TextBox3.OutputFormat")
        Me.TextBox3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox3.Text = Nothing
        Me.TextBox3.Top = 0.0!
        Me.TextBox3.Width = 0.8125!
        '
        'TextBox5
        '
        Me.TextBox5.DataField = "ClientDivisionName"
        Me.TextBox5.Height = 0.125!
        Me.TextBox5.Left = 5.311!
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.OutputFormat = resources.GetString("TextBox5.OutputFormat")
        Me.TextBox5.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox5.Text = Nothing
        Me.TextBox5.Top = 0.0!
        Me.TextBox5.Width = 1.0625!
        '
        'txtProjectName
        '
        Me.txtProjectName.DataField = "ProjectName"
        Me.txtProjectName.Height = 0.125!
        Me.txtProjectName.Left = 3.5!
        Me.txtProjectName.Name = "txtProjectName"
        Me.txtProjectName.OutputFormat = resources.GetString("txtProjectName.OutputFormat")
        Me.txtProjectName.Style = "font-size: 7pt; text-align: left; white-space: nowrap; ddo-char-set: 1"
        Me.txtProjectName.Text = Nothing
        Me.txtProjectName.Top = 0.0!
        Me.txtProjectName.Width = 1.811!
        '
        'txtInvoiceNumber
        '
        Me.txtInvoiceNumber.DataField = "InvoiceNumber"
        Me.txtInvoiceNumber.Height = 0.125!
        Me.txtInvoiceNumber.Left = 2.125!
        Me.txtInvoiceNumber.Name = "txtInvoiceNumber"
        Me.txtInvoiceNumber.OutputFormat = resources.GetString("txtInvoiceNumber.OutputFormat")
        Me.txtInvoiceNumber.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtInvoiceNumber.Text = Nothing
        Me.txtInvoiceNumber.Top = 0.0!
        Me.txtInvoiceNumber.Width = 0.5625!
        '
        'txtInvoiceDate
        '
        Me.txtInvoiceDate.DataField = "InvoiceDate"
        Me.txtInvoiceDate.Height = 0.125!
        Me.txtInvoiceDate.Left = 1.5!
        Me.txtInvoiceDate.Name = "txtInvoiceDate"
        Me.txtInvoiceDate.OutputFormat = resources.GetString("txtInvoiceDate.OutputFormat")
        Me.txtInvoiceDate.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtInvoiceDate.Text = Nothing
        Me.txtInvoiceDate.Top = 0.0!
        Me.txtInvoiceDate.Width = 0.625!
        '
        'txtClient
        '
        Me.txtClient.DataField = "ClientFullName"
        Me.txtClient.Height = 0.125!
        Me.txtClient.Left = 0.01041669!
        Me.txtClient.Name = "txtClient"
        Me.txtClient.OutputFormat = resources.GetString("txtClient.OutputFormat")
        Me.txtClient.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtClient.Text = Nothing
        Me.txtClient.Top = 0.0!
        Me.txtClient.Width = 1.5!
        '
        'TextBox13
        '
        Me.TextBox13.DataField = "ClientProjectNumber"
        Me.TextBox13.Height = 0.125!
        Me.TextBox13.Left = 8.562!
        Me.TextBox13.Name = "TextBox13"
        Me.TextBox13.OutputFormat = resources.GetString("TextBox13.OutputFormat")
        Me.TextBox13.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox13.Text = Nothing
        Me.TextBox13.Top = 0.0!
        Me.TextBox13.Width = 0.9375!
        '
        'TextBox14
        '
        Me.TextBox14.DataField = "Amount345"
        Me.TextBox14.Height = 0.125!
        Me.TextBox14.Left = 9.499001!
        Me.TextBox14.Name = "TextBox14"
        Me.TextBox14.OutputFormat = resources.GetString("TextBox14.OutputFormat")
        Me.TextBox14.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox14.Text = Nothing
        Me.TextBox14.Top = 0.0!
        Me.TextBox14.Width = 0.625!
        '
        'TextBox15
        '
        Me.TextBox15.DataField = "Amount510"
        Me.TextBox15.Height = 0.125!
        Me.TextBox15.Left = 10.124!
        Me.TextBox15.Name = "TextBox15"
        Me.TextBox15.OutputFormat = resources.GetString("TextBox15.OutputFormat")
        Me.TextBox15.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox15.Text = Nothing
        Me.TextBox15.Top = 0.0!
        Me.TextBox15.Width = 0.625!
        '
        'TextBox16
        '
        Me.TextBox16.DataField = "Amount517"
        Me.TextBox16.Height = 0.125!
        Me.TextBox16.Left = 10.749!
        Me.TextBox16.Name = "TextBox16"
        Me.TextBox16.OutputFormat = resources.GetString("TextBox16.OutputFormat")
        Me.TextBox16.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox16.Text = Nothing
        Me.TextBox16.Top = 0.0!
        Me.TextBox16.Width = 0.625!
        '
        'TextBox17
        '
        Me.TextBox17.DataField = "NetAmount511"
        Me.TextBox17.Height = 0.125!
        Me.TextBox17.Left = 11.374!
        Me.TextBox17.Name = "TextBox17"
        Me.TextBox17.OutputFormat = resources.GetString("TextBox17.OutputFormat")
        Me.TextBox17.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox17.Text = Nothing
        Me.TextBox17.Top = 0.0!
        Me.TextBox17.Width = 0.625!
        '
        'TextBox18
        '
        Me.TextBox18.DataField = "MUAmount511"
        Me.TextBox18.Height = 0.125!
        Me.TextBox18.Left = 11.999!
        Me.TextBox18.Name = "TextBox18"
        Me.TextBox18.OutputFormat = resources.GetString("TextBox18.OutputFormat")
        Me.TextBox18.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox18.Text = Nothing
        Me.TextBox18.Top = 0.0!
        Me.TextBox18.Width = 0.625!
        '
        'TextBox20
        '
        Me.TextBox20.DataField = "ClassName"
        Me.TextBox20.Height = 0.125!
        Me.TextBox20.Left = 13.249!
        Me.TextBox20.Name = "TextBox20"
        Me.TextBox20.OutputFormat = resources.GetString("TextBox20.OutputFormat")
        Me.TextBox20.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox20.Text = Nothing
        Me.TextBox20.Top = 0.0!
        Me.TextBox20.Width = 0.5629993!
        '
        'TextBox21
        '
        Me.TextBox21.DataField = "Amount346"
        Me.TextBox21.Height = 0.125!
        Me.TextBox21.Left = 12.624!
        Me.TextBox21.Name = "TextBox21"
        Me.TextBox21.OutputFormat = resources.GetString("TextBox21.OutputFormat")
        Me.TextBox21.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox21.Text = Nothing
        Me.TextBox21.Top = 0.0!
        Me.TextBox21.Width = 0.625!
        '
        'txtParentClient
        '
        Me.txtParentClient.DataField = "ParentClientFullName"
        Me.txtParentClient.Height = 0.125!
        Me.txtParentClient.Left = 13.812!
        Me.txtParentClient.Name = "txtParentClient"
        Me.txtParentClient.OutputFormat = resources.GetString("txtParentClient.OutputFormat")
        Me.txtParentClient.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtParentClient.Text = Nothing
        Me.txtParentClient.Top = 0.0!
        Me.txtParentClient.Width = 1.062001!
        '
        'TextBox1
        '
        Me.TextBox1.DataField = "ClientProductName"
        Me.TextBox1.Height = 0.125!
        Me.TextBox1.Left = 6.374!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.OutputFormat = resources.GetString("TextBox1.OutputFormat")
        Me.TextBox1.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox1.Text = Nothing
        Me.TextBox1.Top = 0.0!
        Me.TextBox1.Width = 1.375!
        '
        'ReportHeader
        '
        Me.ReportHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtMonth3, Me.lblProjectName, Me.Label6, Me.txtConditions, Me.lblInvoiceDate, Me.lblInvoiceNumber, Me.lblProjectNumber, Me.TextBox37, Me.lblClient, Me.txtMonth2, Me.txtMonth4, Me.txtMonth5, Me.txtMonth6, Me.txtMonth7, Me.txtMonth8, Me.txtMonth9, Me.lblParentClient, Me.TextBox26, Me.TextBox27, Me.Line})
        Me.ReportHeader.Height = 0.6670001!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'txtMonth3
        '
        Me.txtMonth3.Height = 0.375!
        Me.txtMonth3.Left = 9.499001!
        Me.txtMonth3.Name = "txtMonth3"
        Me.txtMonth3.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: bottom; ddo-char-set: 1"
        Me.txtMonth3.Text = "GL 345 Sales Tax"
        Me.txtMonth3.Top = 0.25!
        Me.txtMonth3.Width = 0.625!
        '
        'lblProjectName
        '
        Me.lblProjectName.Height = 0.375!
        Me.lblProjectName.Left = 3.5!
        Me.lblProjectName.Name = "lblProjectName"
        Me.lblProjectName.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: bottom; ddo-char-set: 1"
        Me.lblProjectName.Text = "Project Name"
        Me.lblProjectName.Top = 0.25!
        Me.lblProjectName.Width = 1.811!
        '
        'Label6
        '
        Me.Label6.Height = 0.25!
        Me.Label6.HyperLink = Nothing
        Me.Label6.Left = 0.0!
        Me.Label6.Name = "Label6"
        Me.Label6.Style = "font-size: 12pt; font-weight: bold"
        Me.Label6.Text = "Custom Sales Journal"
        Me.Label6.Top = 0.0!
        Me.Label6.Width = 2.6875!
        '
        'txtConditions
        '
        Me.txtConditions.CanShrink = True
        Me.txtConditions.Height = 0.25!
        Me.txtConditions.Left = 6.374!
        Me.txtConditions.Name = "txtConditions"
        Me.txtConditions.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.txtConditions.Text = Nothing
        Me.txtConditions.Top = 0.0!
        Me.txtConditions.Width = 7.437!
        '
        'lblInvoiceDate
        '
        Me.lblInvoiceDate.Height = 0.375!
        Me.lblInvoiceDate.Left = 1.5!
        Me.lblInvoiceDate.Name = "lblInvoiceDate"
        Me.lblInvoiceDate.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: bottom; ddo-char-set: 1"
        Me.lblInvoiceDate.Text = "Date"
        Me.lblInvoiceDate.Top = 0.25!
        Me.lblInvoiceDate.Width = 0.625!
        '
        'lblInvoiceNumber
        '
        Me.lblInvoiceNumber.Height = 0.375!
        Me.lblInvoiceNumber.Left = 2.125!
        Me.lblInvoiceNumber.Name = "lblInvoiceNumber"
        Me.lblInvoiceNumber.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: bottom; ddo-char-set: 1"
        Me.lblInvoiceNumber.Text = "Invoice #"
        Me.lblInvoiceNumber.Top = 0.25!
        Me.lblInvoiceNumber.Width = 0.5625!
        '
        'lblProjectNumber
        '
        Me.lblProjectNumber.Height = 0.375!
        Me.lblProjectNumber.Left = 2.6875!
        Me.lblProjectNumber.Name = "lblProjectNumber"
        Me.lblProjectNumber.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: bottom; ddo-char-set: 1"
        Me.lblProjectNumber.Text = "Project #"
        Me.lblProjectNumber.Top = 0.25!
        Me.lblProjectNumber.Width = 0.8125!
        '
        'TextBox37
        '
        Me.TextBox37.Height = 0.375!
        Me.TextBox37.Left = 6.374!
        Me.TextBox37.Name = "TextBox37"
        Me.TextBox37.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align" &
    ": bottom; ddo-char-set: 1"
        Me.TextBox37.Text = "Product"
        Me.TextBox37.Top = 0.25!
        Me.TextBox37.Width = 1.375!
        '
        'lblClient
        '
        Me.lblClient.Height = 0.375!
        Me.lblClient.Left = 0.0!
        Me.lblClient.Name = "lblClient"
        Me.lblClient.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align" &
    ": bottom; ddo-char-set: 1"
        Me.lblClient.Text = "Client"
        Me.lblClient.Top = 0.25!
        Me.lblClient.Width = 1.5!
        '
        'txtMonth2
        '
        Me.txtMonth2.Height = 0.375!
        Me.txtMonth2.Left = 8.562!
        Me.txtMonth2.Name = "txtMonth2"
        Me.txtMonth2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align" &
    ": bottom; ddo-char-set: 1"
        Me.txtMonth2.Text = "Client Project #"
        Me.txtMonth2.Top = 0.25!
        Me.txtMonth2.Width = 0.9375!
        '
        'txtMonth4
        '
        Me.txtMonth4.Height = 0.375!
        Me.txtMonth4.Left = 10.124!
        Me.txtMonth4.Name = "txtMonth4"
        Me.txtMonth4.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: bottom; ddo-char-set: 1"
        Me.txtMonth4.Text = "GL 510 Retainer"
        Me.txtMonth4.Top = 0.25!
        Me.txtMonth4.Width = 0.625!
        '
        'txtMonth5
        '
        Me.txtMonth5.Height = 0.375!
        Me.txtMonth5.Left = 10.749!
        Me.txtMonth5.Name = "txtMonth5"
        Me.txtMonth5.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: bottom; ddo-char-set: 1"
        Me.txtMonth5.Text = "GL 517 Agency Time"
        Me.txtMonth5.Top = 0.25!
        Me.txtMonth5.Width = 0.625!
        '
        'txtMonth6
        '
        Me.txtMonth6.Height = 0.375!
        Me.txtMonth6.Left = 11.374!
        Me.txtMonth6.Name = "txtMonth6"
        Me.txtMonth6.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: bottom; ddo-char-set: 1"
        Me.txtMonth6.Text = "GL 511 Expense Net"
        Me.txtMonth6.Top = 0.25!
        Me.txtMonth6.Width = 0.625!
        '
        'txtMonth7
        '
        Me.txtMonth7.Height = 0.375!
        Me.txtMonth7.Left = 11.999!
        Me.txtMonth7.Name = "txtMonth7"
        Me.txtMonth7.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: bottom; ddo-char-set: 1"
        Me.txtMonth7.Text = "GL 511 Markup"
        Me.txtMonth7.Top = 0.25!
        Me.txtMonth7.Width = 0.625!
        '
        'txtMonth8
        '
        Me.txtMonth8.Height = 0.375!
        Me.txtMonth8.Left = 12.624!
        Me.txtMonth8.Name = "txtMonth8"
        Me.txtMonth8.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: bottom; ddo-char-set: 1"
        Me.txtMonth8.Text = "GL 346 Advance"
        Me.txtMonth8.Top = 0.25!
        Me.txtMonth8.Width = 0.625!
        '
        'txtMonth9
        '
        Me.txtMonth9.Height = 0.375!
        Me.txtMonth9.Left = 13.249!
        Me.txtMonth9.Name = "txtMonth9"
        Me.txtMonth9.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align" &
    ": bottom; ddo-char-set: 1"
        Me.txtMonth9.Text = "Class"
        Me.txtMonth9.Top = 0.25!
        Me.txtMonth9.Width = 0.5625!
        '
        'lblParentClient
        '
        Me.lblParentClient.Height = 0.375!
        Me.lblParentClient.Left = 13.812!
        Me.lblParentClient.Name = "lblParentClient"
        Me.lblParentClient.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: bottom; ddo-char-set: 1"
        Me.lblParentClient.Text = "Parent Company"
        Me.lblParentClient.Top = 0.25!
        Me.lblParentClient.Width = 1.0625!
        '
        'TextBox26
        '
        Me.TextBox26.Height = 0.375!
        Me.TextBox26.Left = 5.311!
        Me.TextBox26.Name = "TextBox26"
        Me.TextBox26.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align" &
    ": bottom; ddo-char-set: 1"
        Me.TextBox26.Text = "Division"
        Me.TextBox26.Top = 0.25!
        Me.TextBox26.Width = 1.0625!
        '
        'TextBox27
        '
        Me.TextBox27.Height = 0.375!
        Me.TextBox27.Left = 7.749001!
        Me.TextBox27.Name = "TextBox27"
        Me.TextBox27.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: bottom; ddo-char-set: 1"
        Me.TextBox27.Text = "Invoice Total"
        Me.TextBox27.Top = 0.25!
        Me.TextBox27.Width = 0.8125!
        '
        'Line
        '
        Me.Line.Height = 0.0!
        Me.Line.Left = 0.0!
        Me.Line.LineWeight = 1.0!
        Me.Line.Name = "Line"
        Me.Line.Top = 0.625!
        Me.Line.Width = 13.3125!
        Me.Line.X1 = 0.0!
        Me.Line.X2 = 13.3125!
        Me.Line.Y1 = 0.625!
        Me.Line.Y2 = 0.625!
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox4, Me.TextBox6, Me.TextBox7, Me.TextBox8, Me.TextBox9, Me.TextBox10, Me.TextBox11, Me.TextBox12})
        Me.ReportFooter.Height = 0.25!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'TextBox4
        '
        Me.TextBox4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.DataField = "InvoiceTotalAmount"
        Me.TextBox4.Height = 0.125!
        Me.TextBox4.Left = 7.749001!
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.OutputFormat = resources.GetString("TextBox4.OutputFormat")
        Me.TextBox4.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox4.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.TextBox4.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TextBox4.Text = Nothing
        Me.TextBox4.Top = 0.063!
        Me.TextBox4.Width = 0.8125!
        '
        'TextBox6
        '
        Me.TextBox6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox6.DataField = "Amount345"
        Me.TextBox6.Height = 0.125!
        Me.TextBox6.Left = 9.499001!
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.OutputFormat = resources.GetString("TextBox6.OutputFormat")
        Me.TextBox6.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox6.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.TextBox6.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TextBox6.Text = Nothing
        Me.TextBox6.Top = 0.063!
        Me.TextBox6.Width = 0.625!
        '
        'TextBox7
        '
        Me.TextBox7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox7.DataField = "Amount510"
        Me.TextBox7.Height = 0.125!
        Me.TextBox7.Left = 10.124!
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.OutputFormat = resources.GetString("TextBox7.OutputFormat")
        Me.TextBox7.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox7.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.TextBox7.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TextBox7.Text = Nothing
        Me.TextBox7.Top = 0.062!
        Me.TextBox7.Width = 0.625!
        '
        'TextBox8
        '
        Me.TextBox8.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox8.DataField = "Amount517"
        Me.TextBox8.Height = 0.125!
        Me.TextBox8.Left = 10.749!
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.OutputFormat = resources.GetString("TextBox8.OutputFormat")
        Me.TextBox8.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox8.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.TextBox8.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TextBox8.Text = Nothing
        Me.TextBox8.Top = 0.062!
        Me.TextBox8.Width = 0.625!
        '
        'TextBox9
        '
        Me.TextBox9.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox9.DataField = "NetAmount511"
        Me.TextBox9.Height = 0.125!
        Me.TextBox9.Left = 11.374!
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.OutputFormat = resources.GetString("TextBox9.OutputFormat")
        Me.TextBox9.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox9.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.TextBox9.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TextBox9.Text = Nothing
        Me.TextBox9.Top = 0.062!
        Me.TextBox9.Width = 0.625!
        '
        'TextBox10
        '
        Me.TextBox10.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox10.DataField = "MUAmount511"
        Me.TextBox10.Height = 0.125!
        Me.TextBox10.Left = 11.999!
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.OutputFormat = resources.GetString("TextBox10.OutputFormat")
        Me.TextBox10.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox10.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.TextBox10.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TextBox10.Text = Nothing
        Me.TextBox10.Top = 0.062!
        Me.TextBox10.Width = 0.625!
        '
        'TextBox11
        '
        Me.TextBox11.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox11.DataField = "Amount346"
        Me.TextBox11.Height = 0.125!
        Me.TextBox11.Left = 12.624!
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.OutputFormat = resources.GetString("TextBox11.OutputFormat")
        Me.TextBox11.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox11.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.TextBox11.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TextBox11.Text = Nothing
        Me.TextBox11.Top = 0.062!
        Me.TextBox11.Width = 0.625!
        '
        'TextBox12
        '
        Me.TextBox12.Height = 0.125!
        Me.TextBox12.Left = 5.311!
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.OutputFormat = resources.GetString("TextBox12.OutputFormat")
        Me.TextBox12.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.TextBox12.Text = "Grand Total"
        Me.TextBox12.Top = 0.063!
        Me.TextBox12.Width = 1.0625!
        '
        'PageHeader
        '
        Me.PageHeader.Height = 0.15625!
        Me.PageHeader.Name = "PageHeader"
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPageNumber, Me.txtPageCount, Me.Label18, Me.Label19, Me.txtDatePrinted})
        Me.PageFooter.Height = 0.25!
        Me.PageFooter.Name = "PageFooter"
        '
        'txtPageNumber
        '
        Me.txtPageNumber.Height = 0.125!
        Me.txtPageNumber.Left = 8.562!
        Me.txtPageNumber.Name = "txtPageNumber"
        Me.txtPageNumber.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtPageNumber.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtPageNumber.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageNumber.Text = "#"
        Me.txtPageNumber.Top = 0.062!
        Me.txtPageNumber.Width = 0.9370003!
        '
        'txtPageCount
        '
        Me.txtPageCount.Height = 0.125!
        Me.txtPageCount.Left = 10.124!
        Me.txtPageCount.Name = "txtPageCount"
        Me.txtPageCount.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtPageCount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageCount.Text = "m"
        Me.txtPageCount.Top = 0.063!
        Me.txtPageCount.Width = 0.625!
        '
        'Label18
        '
        Me.Label18.Height = 0.125!
        Me.Label18.HyperLink = Nothing
        Me.Label18.Left = 7.749001!
        Me.Label18.Name = "Label18"
        Me.Label18.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Label18.Text = "Page:"
        Me.Label18.Top = 0.062!
        Me.Label18.Width = 0.8129997!
        '
        'Label19
        '
        Me.Label19.Height = 0.125!
        Me.Label19.HyperLink = Nothing
        Me.Label19.Left = 9.499001!
        Me.Label19.Name = "Label19"
        Me.Label19.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
        Me.Label19.Text = "Of"
        Me.Label19.Top = 0.062!
        Me.Label19.Width = 0.625!
        '
        'txtDatePrinted
        '
        Me.txtDatePrinted.Height = 0.125!
        Me.txtDatePrinted.Left = 10.749!
        Me.txtDatePrinted.Name = "txtDatePrinted"
        Me.txtDatePrinted.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtDatePrinted.Text = Nothing
        Me.txtDatePrinted.Top = 0.062!
        Me.txtDatePrinted.Width = 2.5!
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGH1Label})
        Me.GroupHeader1.DataField = "ClientFullName"
        Me.GroupHeader1.Height = 0.1875!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'txtGH1Label
        '
        Me.txtGH1Label.DataField = "ClientFullName"
        Me.txtGH1Label.Height = 0.125!
        Me.txtGH1Label.Left = 0.072!
        Me.txtGH1Label.Name = "txtGH1Label"
        Me.txtGH1Label.OutputFormat = resources.GetString("txtGH1Label.OutputFormat")
        Me.txtGH1Label.Style = "font-size: 7pt; font-weight: bold; text-align: left; ddo-char-set: 1"
        Me.txtGH1Label.Text = Nothing
        Me.txtGH1Label.Top = 0.062!
        Me.txtGH1Label.Width = 14.802!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Month42, Me.Month52, Me.Month72, Me.Month82, Me.Month92, Me.Month102, Me.Pieces2, Me.txtGF1Label, Me.TextBox2})
        Me.GroupFooter1.Height = 0.2395834!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'Month42
        '
        Me.Month42.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Month42.DataField = "Amount345"
        Me.Month42.Height = 0.125!
        Me.Month42.Left = 9.499001!
        Me.Month42.Name = "Month42"
        Me.Month42.OutputFormat = resources.GetString("Month42.OutputFormat")
        Me.Month42.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Month42.SummaryGroup = "GroupHeader1"
        Me.Month42.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.[Group]
        Me.Month42.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Month42.Text = Nothing
        Me.Month42.Top = 0.062!
        Me.Month42.Width = 0.625!
        '
        'Month52
        '
        Me.Month52.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Month52.DataField = "Amount510"
        Me.Month52.Height = 0.125!
        Me.Month52.Left = 10.124!
        Me.Month52.Name = "Month52"
        Me.Month52.OutputFormat = resources.GetString("Month52.OutputFormat")
        Me.Month52.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Month52.SummaryGroup = "GroupHeader1"
        Me.Month52.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.[Group]
        Me.Month52.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Month52.Text = Nothing
        Me.Month52.Top = 0.062!
        Me.Month52.Width = 0.625!
        '
        'Month72
        '
        Me.Month72.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Month72.DataField = "Amount517"
        Me.Month72.Height = 0.125!
        Me.Month72.Left = 10.749!
        Me.Month72.Name = "Month72"
        Me.Month72.OutputFormat = resources.GetString("Month72.OutputFormat")
        Me.Month72.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Month72.SummaryGroup = "GroupHeader1"
        Me.Month72.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.[Group]
        Me.Month72.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Month72.Text = Nothing
        Me.Month72.Top = 0.062!
        Me.Month72.Width = 0.625!
        '
        'Month82
        '
        Me.Month82.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Month82.DataField = "NetAmount511"
        Me.Month82.Height = 0.125!
        Me.Month82.Left = 11.374!
        Me.Month82.Name = "Month82"
        Me.Month82.OutputFormat = resources.GetString("Month82.OutputFormat")
        Me.Month82.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Month82.SummaryGroup = "GroupHeader1"
        Me.Month82.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.[Group]
        Me.Month82.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Month82.Text = Nothing
        Me.Month82.Top = 0.062!
        Me.Month82.Width = 0.625!
        '
        'Month92
        '
        Me.Month92.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Month92.DataField = "MUAmount511"
        Me.Month92.Height = 0.125!
        Me.Month92.Left = 11.999!
        Me.Month92.Name = "Month92"
        Me.Month92.OutputFormat = resources.GetString("Month92.OutputFormat")
        Me.Month92.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Month92.SummaryGroup = "GroupHeader1"
        Me.Month92.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.[Group]
        Me.Month92.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Month92.Text = Nothing
        Me.Month92.Top = 0.062!
        Me.Month92.Width = 0.625!
        '
        'Month102
        '
        Me.Month102.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Month102.DataField = "Amount346"
        Me.Month102.Height = 0.125!
        Me.Month102.Left = 12.624!
        Me.Month102.Name = "Month102"
        Me.Month102.OutputFormat = resources.GetString("Month102.OutputFormat")
        Me.Month102.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Month102.SummaryGroup = "GroupHeader1"
        Me.Month102.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.[Group]
        Me.Month102.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Month102.Text = Nothing
        Me.Month102.Top = 0.062!
        Me.Month102.Width = 0.625!
        '
        'Pieces2
        '
        Me.Pieces2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Pieces2.DataField = "InvoiceTotalAmount"
        Me.Pieces2.Height = 0.125!
        Me.Pieces2.Left = 7.749001!
        Me.Pieces2.Name = "Pieces2"
        Me.Pieces2.OutputFormat = resources.GetString("Pieces2.OutputFormat")
        Me.Pieces2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Pieces2.SummaryGroup = "GroupHeader1"
        Me.Pieces2.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.[Group]
        Me.Pieces2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Pieces2.Text = Nothing
        Me.Pieces2.Top = 0.062!
        Me.Pieces2.Width = 0.8125!
        '
        'txtGF1Label
        '
        Me.txtGF1Label.DataField = "ClientFullName"
        Me.txtGF1Label.Height = 0.125!
        Me.txtGF1Label.Left = 2.6875!
        Me.txtGF1Label.Name = "txtGF1Label"
        Me.txtGF1Label.OutputFormat = resources.GetString("txtGF1Label.OutputFormat")
        Me.txtGF1Label.Style = "font-size: 7pt; font-weight: bold; text-align: left; ddo-char-set: 1"
        Me.txtGF1Label.Text = Nothing
        Me.txtGF1Label.Top = 0.0625!
        Me.txtGF1Label.Width = 3.6865!
        '
        'TextBox2
        '
        Me.TextBox2.Height = 0.125!
        Me.TextBox2.Left = 1.5!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.OutputFormat = resources.GetString("TextBox2.OutputFormat")
        Me.TextBox2.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.TextBox2.Text = "Subtotal for"
        Me.TextBox2.Top = 0.0625!
        Me.TextBox2.Width = 1.0!
        '
        'rptPNSalesJournal
        '
        Me.MasterReport = False
        Me.PageSettings.DefaultPaperSize = False
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 14.0!
        Me.PageSettings.PaperKind = System.Drawing.Printing.PaperKind.Legal
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 14.938!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bo" &
            "ld; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight:" &
            " bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bo" &
            "ld; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        CType(Me.txtProjectNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProjectName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtInvoiceNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtInvoiceDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClient, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox21, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtParentClient, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblProjectName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblInvoiceDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblInvoiceNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblProjectNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox37, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblClient, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblParentClient, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox26, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox27, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGH1Label, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Month42, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Month52, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Month72, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Month82, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Month92, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Month102, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Pieces2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1Label, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

End Class
