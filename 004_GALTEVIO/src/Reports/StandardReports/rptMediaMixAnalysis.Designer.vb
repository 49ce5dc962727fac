Namespace Reports.StandardReports
Partial Public Class rptMediaMixAnalysis
	Inherits GALTEVIO.Reports.Framework.ActiveReportBase
#Region "ActiveReports Designer generated code"
	Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
    Private lblTopLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Public txtConditions As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Field38 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Public txtCompanyName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private TextBox19 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private TextBox22 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private TextBox23 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private TextBox24 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private txtGroupLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private TaskID As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Field19 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Field20 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Percentage As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Field33 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Total As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Field52 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private GroupTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private PeriodAmount1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private TextBox13 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private TextBox14 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private SalesTaxAmount1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private txtGroupTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Label18 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	Private Label19 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private PeriodAmount2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private TextBox16 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private TextBox17 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private TextBox18 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private SalesTaxAmount3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private SalesTaxAmount4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer Or the Layout tab.
    'It Is recommended Not To modify it using the code editor.
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptMediaMixAnalysis))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.TaskID = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field19 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Percentage = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field33 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Total = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field52 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.PeriodAmount2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox16 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox18 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.SalesTaxAmount3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.SalesTaxAmount4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.lblTopLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtConditions = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field38 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCompanyName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox19 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox22 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox23 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox24 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtGroupLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.PeriodAmount1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox14 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.SalesTaxAmount1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGroupTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.TaskID, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Percentage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field33, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Total, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field52, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GroupTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PeriodAmount2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SalesTaxAmount3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SalesTaxAmount4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field38, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox22, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox23, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox24, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGroupLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PeriodAmount1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SalesTaxAmount1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGroupTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TaskID, Me.Field19, Me.Field20, Me.Percentage, Me.Field33, Me.Total, Me.Field52, Me.GroupTotal})
        Me.Detail.Height = 0.15625!
        Me.Detail.Name = "Detail"
        '
        'TaskID
        '
        Me.TaskID.Border.BottomColor = System.Drawing.Color.Black
        Me.TaskID.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TaskID.Border.LeftColor = System.Drawing.Color.Black
        Me.TaskID.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TaskID.Border.RightColor = System.Drawing.Color.Black
        Me.TaskID.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TaskID.Border.TopColor = System.Drawing.Color.Black
        Me.TaskID.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TaskID.DataField = "ItemName"
        Me.TaskID.Height = 0.15625!
        Me.TaskID.Left = 0.25!
        Me.TaskID.Name = "TaskID"
        Me.TaskID.OutputFormat = resources.GetString("TaskID.OutputFormat")
        Me.TaskID.Style = "ddo-char-set: 1; text-align: left; font-size: 8pt; "
        Me.TaskID.Text = Nothing
        Me.TaskID.Top = 0.0!
        Me.TaskID.Width = 2.03125!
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
        Me.Field19.DataField = "Q3"
        Me.Field19.Height = 0.15625!
        Me.Field19.Left = 4.104167!
        Me.Field19.Name = "Field19"
        Me.Field19.OutputFormat = resources.GetString("Field19.OutputFormat")
        Me.Field19.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Field19.Text = Nothing
        Me.Field19.Top = 0.0!
        Me.Field19.Width = 0.90625!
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
        Me.Field20.DataField = "Q2"
        Me.Field20.Height = 0.15625!
        Me.Field20.Left = 3.197917!
        Me.Field20.Name = "Field20"
        Me.Field20.OutputFormat = resources.GetString("Field20.OutputFormat")
        Me.Field20.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Field20.Text = Nothing
        Me.Field20.Top = 0.0!
        Me.Field20.Width = 0.90625!
        '
        'Percentage
        '
        Me.Percentage.Border.BottomColor = System.Drawing.Color.Black
        Me.Percentage.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Percentage.Border.LeftColor = System.Drawing.Color.Black
        Me.Percentage.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Percentage.Border.RightColor = System.Drawing.Color.Black
        Me.Percentage.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Percentage.Border.TopColor = System.Drawing.Color.Black
        Me.Percentage.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Percentage.Height = 0.15625!
        Me.Percentage.Left = 6.822917!
        Me.Percentage.Name = "Percentage"
        Me.Percentage.OutputFormat = resources.GetString("Percentage.OutputFormat")
        Me.Percentage.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Percentage.Text = Nothing
        Me.Percentage.Top = 0.0!
        Me.Percentage.Width = 0.5520833!
        '
        'Field33
        '
        Me.Field33.Border.BottomColor = System.Drawing.Color.Black
        Me.Field33.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field33.Border.LeftColor = System.Drawing.Color.Black
        Me.Field33.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field33.Border.RightColor = System.Drawing.Color.Black
        Me.Field33.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field33.Border.TopColor = System.Drawing.Color.Black
        Me.Field33.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field33.DataField = "Q1"
        Me.Field33.Height = 0.15625!
        Me.Field33.Left = 2.291667!
        Me.Field33.Name = "Field33"
        Me.Field33.OutputFormat = resources.GetString("Field33.OutputFormat")
        Me.Field33.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Field33.Text = Nothing
        Me.Field33.Top = 0.0!
        Me.Field33.Width = 0.90625!
        '
        'Total
        '
        Me.Total.Border.BottomColor = System.Drawing.Color.Black
        Me.Total.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Total.Border.LeftColor = System.Drawing.Color.Black
        Me.Total.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Total.Border.RightColor = System.Drawing.Color.Black
        Me.Total.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Total.Border.TopColor = System.Drawing.Color.Black
        Me.Total.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Total.DataField = "Total"
        Me.Total.Height = 0.15625!
        Me.Total.Left = 5.916667!
        Me.Total.Name = "Total"
        Me.Total.OutputFormat = resources.GetString("Total.OutputFormat")
        Me.Total.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Total.Text = Nothing
        Me.Total.Top = 0.0!
        Me.Total.Width = 0.90625!
        '
        'Field52
        '
        Me.Field52.Border.BottomColor = System.Drawing.Color.Black
        Me.Field52.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field52.Border.LeftColor = System.Drawing.Color.Black
        Me.Field52.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field52.Border.RightColor = System.Drawing.Color.Black
        Me.Field52.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field52.Border.TopColor = System.Drawing.Color.Black
        Me.Field52.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field52.DataField = "Q4"
        Me.Field52.Height = 0.15625!
        Me.Field52.Left = 5.010417!
        Me.Field52.Name = "Field52"
        Me.Field52.OutputFormat = resources.GetString("Field52.OutputFormat")
        Me.Field52.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.Field52.Text = Nothing
        Me.Field52.Top = 0.0!
        Me.Field52.Width = 0.90625!
        '
        'GroupTotal
        '
        Me.GroupTotal.Border.BottomColor = System.Drawing.Color.Black
        Me.GroupTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.GroupTotal.Border.LeftColor = System.Drawing.Color.Black
        Me.GroupTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.GroupTotal.Border.RightColor = System.Drawing.Color.Black
        Me.GroupTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.GroupTotal.Border.TopColor = System.Drawing.Color.Black
        Me.GroupTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.GroupTotal.DataField = "Total"
        Me.GroupTotal.Height = 0.15625!
        Me.GroupTotal.Left = 0.01041635!
        Me.GroupTotal.Name = "GroupTotal"
        Me.GroupTotal.Style = ""
        Me.GroupTotal.SummaryGroup = "GroupHeader1"
        Me.GroupTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.GroupTotal.Text = Nothing
        Me.GroupTotal.Top = 0.0!
        Me.GroupTotal.Visible = False
        Me.GroupTotal.Width = 1.197917!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.PeriodAmount2, Me.TextBox16, Me.TextBox17, Me.TextBox18, Me.SalesTaxAmount3, Me.SalesTaxAmount4})
        Me.ReportFooter.Height = 0.3020833!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'PeriodAmount2
        '
        Me.PeriodAmount2.Border.BottomColor = System.Drawing.Color.Black
        Me.PeriodAmount2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.PeriodAmount2.Border.LeftColor = System.Drawing.Color.Black
        Me.PeriodAmount2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.PeriodAmount2.Border.RightColor = System.Drawing.Color.Black
        Me.PeriodAmount2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.PeriodAmount2.Border.TopColor = System.Drawing.Color.Black
        Me.PeriodAmount2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.PeriodAmount2.DataField = "Q1"
        Me.PeriodAmount2.Height = 0.1875!
        Me.PeriodAmount2.Left = 2.291667!
        Me.PeriodAmount2.Name = "PeriodAmount2"
        Me.PeriodAmount2.OutputFormat = resources.GetString("PeriodAmount2.OutputFormat")
        Me.PeriodAmount2.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.PeriodAmount2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.PeriodAmount2.Text = Nothing
        Me.PeriodAmount2.Top = 0.07291666!
        Me.PeriodAmount2.Width = 0.90625!
        '
        'TextBox16
        '
        Me.TextBox16.Border.BottomColor = System.Drawing.Color.Black
        Me.TextBox16.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox16.Border.LeftColor = System.Drawing.Color.Black
        Me.TextBox16.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox16.Border.RightColor = System.Drawing.Color.Black
        Me.TextBox16.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox16.Border.TopColor = System.Drawing.Color.Black
        Me.TextBox16.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox16.DataField = "Q2"
        Me.TextBox16.Height = 0.18725!
        Me.TextBox16.Left = 3.197917!
        Me.TextBox16.Name = "TextBox16"
        Me.TextBox16.OutputFormat = resources.GetString("TextBox16.OutputFormat")
        Me.TextBox16.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; white-space: nowrap; vertica" &
    "l-align: middle; "
        Me.TextBox16.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TextBox16.Text = Nothing
        Me.TextBox16.Top = 0.07291646!
        Me.TextBox16.Width = 0.90625!
        '
        'TextBox17
        '
        Me.TextBox17.Border.BottomColor = System.Drawing.Color.Black
        Me.TextBox17.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox17.Border.LeftColor = System.Drawing.Color.Black
        Me.TextBox17.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox17.Border.RightColor = System.Drawing.Color.Black
        Me.TextBox17.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox17.Border.TopColor = System.Drawing.Color.Black
        Me.TextBox17.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox17.DataField = "Q3"
        Me.TextBox17.Height = 0.18725!
        Me.TextBox17.Left = 4.104167!
        Me.TextBox17.Name = "TextBox17"
        Me.TextBox17.OutputFormat = resources.GetString("TextBox17.OutputFormat")
        Me.TextBox17.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; white-space: nowrap; vertica" &
    "l-align: middle; "
        Me.TextBox17.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TextBox17.Text = Nothing
        Me.TextBox17.Top = 0.07291646!
        Me.TextBox17.Width = 0.90625!
        '
        'TextBox18
        '
        Me.TextBox18.Border.BottomColor = System.Drawing.Color.Black
        Me.TextBox18.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox18.Border.LeftColor = System.Drawing.Color.Black
        Me.TextBox18.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox18.Border.RightColor = System.Drawing.Color.Black
        Me.TextBox18.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox18.Border.TopColor = System.Drawing.Color.Black
        Me.TextBox18.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox18.Height = 0.15625!
        Me.TextBox18.Left = 0.2395842!
        Me.TextBox18.Name = "TextBox18"
        Me.TextBox18.Style = "color: Black; ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 7" &
    "pt; vertical-align: middle; "
        Me.TextBox18.Text = "Totals"
        Me.TextBox18.Top = 0.0833334!
        Me.TextBox18.Width = 0.9583333!
        '
        'SalesTaxAmount3
        '
        Me.SalesTaxAmount3.Border.BottomColor = System.Drawing.Color.Black
        Me.SalesTaxAmount3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.SalesTaxAmount3.Border.LeftColor = System.Drawing.Color.Black
        Me.SalesTaxAmount3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.SalesTaxAmount3.Border.RightColor = System.Drawing.Color.Black
        Me.SalesTaxAmount3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.SalesTaxAmount3.Border.TopColor = System.Drawing.Color.Black
        Me.SalesTaxAmount3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.SalesTaxAmount3.DataField = "Q4"
        Me.SalesTaxAmount3.Height = 0.18725!
        Me.SalesTaxAmount3.Left = 5.010417!
        Me.SalesTaxAmount3.Name = "SalesTaxAmount3"
        Me.SalesTaxAmount3.OutputFormat = resources.GetString("SalesTaxAmount3.OutputFormat")
        Me.SalesTaxAmount3.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; white-space: nowrap; vertica" &
    "l-align: middle; "
        Me.SalesTaxAmount3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.SalesTaxAmount3.Text = Nothing
        Me.SalesTaxAmount3.Top = 0.07291646!
        Me.SalesTaxAmount3.Width = 0.90625!
        '
        'SalesTaxAmount4
        '
        Me.SalesTaxAmount4.Border.BottomColor = System.Drawing.Color.Black
        Me.SalesTaxAmount4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.SalesTaxAmount4.Border.LeftColor = System.Drawing.Color.Black
        Me.SalesTaxAmount4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.SalesTaxAmount4.Border.RightColor = System.Drawing.Color.Black
        Me.SalesTaxAmount4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.SalesTaxAmount4.Border.TopColor = System.Drawing.Color.Black
        Me.SalesTaxAmount4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.SalesTaxAmount4.DataField = "Total"
        Me.SalesTaxAmount4.Height = 0.18725!
        Me.SalesTaxAmount4.Left = 5.916667!
        Me.SalesTaxAmount4.Name = "SalesTaxAmount4"
        Me.SalesTaxAmount4.OutputFormat = resources.GetString("SalesTaxAmount4.OutputFormat")
        Me.SalesTaxAmount4.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; white-space: nowrap; vertica" &
    "l-align: middle; "
        Me.SalesTaxAmount4.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.SalesTaxAmount4.Text = Nothing
        Me.SalesTaxAmount4.Top = 0.07291646!
        Me.SalesTaxAmount4.Width = 0.90625!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblTopLabel, Me.txtConditions, Me.Field38, Me.TextBox1, Me.txtCompanyName, Me.TextBox3, Me.TextBox19, Me.TextBox22, Me.TextBox23, Me.TextBox24})
        Me.PageHeader.Height = 0.75!
        Me.PageHeader.Name = "PageHeader"
        '
        'lblTopLabel
        '
        Me.lblTopLabel.Border.BottomColor = System.Drawing.Color.Black
        Me.lblTopLabel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblTopLabel.Border.LeftColor = System.Drawing.Color.Black
        Me.lblTopLabel.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblTopLabel.Border.RightColor = System.Drawing.Color.Black
        Me.lblTopLabel.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblTopLabel.Border.TopColor = System.Drawing.Color.Black
        Me.lblTopLabel.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblTopLabel.Height = 0.21875!
        Me.lblTopLabel.Left = 0.0!
        Me.lblTopLabel.Name = "lblTopLabel"
        Me.lblTopLabel.Style = "font-weight: bold; font-size: 12pt; "
        Me.lblTopLabel.Text = "Media Mix Analysis"
        Me.lblTopLabel.Top = 0.2395833!
        Me.lblTopLabel.Width = 3.421875!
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
        Me.txtConditions.Left = 3.578125!
        Me.txtConditions.Name = "txtConditions"
        Me.txtConditions.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 7pt; "
        Me.txtConditions.Text = Nothing
        Me.txtConditions.Top = 0.2395833!
        Me.txtConditions.Width = 3.859375!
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
        Me.Field38.Left = 2.291667!
        Me.Field38.Name = "Field38"
        Me.Field38.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
        Me.Field38.Text = "1Q"
        Me.Field38.Top = 0.5520833!
        Me.Field38.Width = 0.90625!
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
        Me.TextBox1.Left = 3.197917!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
        Me.TextBox1.Text = "2Q"
        Me.TextBox1.Top = 0.5520833!
        Me.TextBox1.Width = 0.90625!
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
        Me.txtCompanyName.Left = 0.0!
        Me.txtCompanyName.Name = "txtCompanyName"
        Me.txtCompanyName.Style = "ddo-char-set: 1; font-weight: bold; font-size: 12pt; "
        Me.txtCompanyName.Text = Nothing
        Me.txtCompanyName.Top = 0.01041667!
        Me.txtCompanyName.Width = 7.458333!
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
        Me.TextBox3.Height = 0.15625!
        Me.TextBox3.Left = 0.0!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
        Me.TextBox3.Text = "Media Kind"
        Me.TextBox3.Top = 0.5520833!
        Me.TextBox3.Width = 2.25!
        '
        'TextBox19
        '
        Me.TextBox19.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox19.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox19.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox19.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox19.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox19.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox19.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox19.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox19.Height = 0.15625!
        Me.TextBox19.Left = 4.104167!
        Me.TextBox19.Name = "TextBox19"
        Me.TextBox19.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
        Me.TextBox19.Text = "3Q"
        Me.TextBox19.Top = 0.5520833!
        Me.TextBox19.Width = 0.90625!
        '
        'TextBox22
        '
        Me.TextBox22.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox22.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox22.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox22.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox22.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox22.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox22.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox22.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox22.Height = 0.15625!
        Me.TextBox22.Left = 5.010417!
        Me.TextBox22.Name = "TextBox22"
        Me.TextBox22.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
        Me.TextBox22.Text = "4Q"
        Me.TextBox22.Top = 0.5520833!
        Me.TextBox22.Width = 0.90625!
        '
        'TextBox23
        '
        Me.TextBox23.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox23.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox23.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox23.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox23.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox23.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox23.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox23.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox23.Height = 0.15625!
        Me.TextBox23.Left = 5.916667!
        Me.TextBox23.Name = "TextBox23"
        Me.TextBox23.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
        Me.TextBox23.Text = "Total"
        Me.TextBox23.Top = 0.5520833!
        Me.TextBox23.Width = 0.90625!
        '
        'TextBox24
        '
        Me.TextBox24.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox24.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox24.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox24.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox24.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox24.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox24.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox24.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox24.Height = 0.15625!
        Me.TextBox24.Left = 6.822917!
        Me.TextBox24.Name = "TextBox24"
        Me.TextBox24.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
        Me.TextBox24.Text = "%"
        Me.TextBox24.Top = 0.5520833!
        Me.TextBox24.Width = 0.5520833!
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
        Me.txtPageNumber.Left = 3.260417!
        Me.txtPageNumber.Name = "txtPageNumber"
        Me.txtPageNumber.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtPageNumber.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtPageNumber.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageNumber.Text = "#"
        Me.txtPageNumber.Top = 0.04166679!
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
        Me.txtPageCount.Left = 3.979167!
        Me.txtPageCount.Name = "txtPageCount"
        Me.txtPageCount.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
        Me.txtPageCount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageCount.Text = "m"
        Me.txtPageCount.Top = 0.04166679!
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
        Me.Label18.Left = 2.854167!
        Me.Label18.Name = "Label18"
        Me.Label18.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.Label18.Text = "Page:"
        Me.Label18.Top = 0.04166679!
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
        Me.Label19.Left = 3.729167!
        Me.Label19.Name = "Label19"
        Me.Label19.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
        Me.Label19.Text = "Of"
        Me.Label19.Top = 0.04166679!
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
        Me.txtDatePrinted.Left = 5.234375!
        Me.txtDatePrinted.Name = "txtDatePrinted"
        Me.txtDatePrinted.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtDatePrinted.Text = Nothing
        Me.txtDatePrinted.Top = 0.05208345!
        Me.txtDatePrinted.Width = 2.1875!
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGroupLabel})
        Me.GroupHeader1.DataField = "Client"
        Me.GroupHeader1.Height = 0.2291667!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'txtGroupLabel
        '
        Me.txtGroupLabel.Border.BottomColor = System.Drawing.Color.Black
        Me.txtGroupLabel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGroupLabel.Border.LeftColor = System.Drawing.Color.Black
        Me.txtGroupLabel.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGroupLabel.Border.RightColor = System.Drawing.Color.Black
        Me.txtGroupLabel.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGroupLabel.Border.TopColor = System.Drawing.Color.Black
        Me.txtGroupLabel.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGroupLabel.DataField = "Client"
        Me.txtGroupLabel.Height = 0.156!
        Me.txtGroupLabel.Left = 0.0!
        Me.txtGroupLabel.Name = "txtGroupLabel"
        Me.txtGroupLabel.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 8pt; white-spac" &
    "e: nowrap; vertical-align: middle; "
        Me.txtGroupLabel.Text = Nothing
        Me.txtGroupLabel.Top = 0.02083331!
        Me.txtGroupLabel.Width = 4.895833!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.PeriodAmount1, Me.TextBox13, Me.TextBox14, Me.SalesTaxAmount1, Me.txtGroupTotal})
        Me.GroupFooter1.Height = 0.28125!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'PeriodAmount1
        '
        Me.PeriodAmount1.Border.BottomColor = System.Drawing.Color.Black
        Me.PeriodAmount1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.PeriodAmount1.Border.LeftColor = System.Drawing.Color.Black
        Me.PeriodAmount1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.PeriodAmount1.Border.RightColor = System.Drawing.Color.Black
        Me.PeriodAmount1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.PeriodAmount1.Border.TopColor = System.Drawing.Color.Black
        Me.PeriodAmount1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.PeriodAmount1.DataField = "Q1"
        Me.PeriodAmount1.Height = 0.1979167!
        Me.PeriodAmount1.Left = 2.291667!
        Me.PeriodAmount1.Name = "PeriodAmount1"
        Me.PeriodAmount1.OutputFormat = resources.GetString("PeriodAmount1.OutputFormat")
        Me.PeriodAmount1.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
        Me.PeriodAmount1.SummaryGroup = "GroupHeader1"
        Me.PeriodAmount1.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.PeriodAmount1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.PeriodAmount1.Text = Nothing
        Me.PeriodAmount1.Top = 0.05208322!
        Me.PeriodAmount1.Width = 0.90625!
        '
        'TextBox13
        '
        Me.TextBox13.Border.BottomColor = System.Drawing.Color.Black
        Me.TextBox13.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox13.Border.LeftColor = System.Drawing.Color.Black
        Me.TextBox13.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox13.Border.RightColor = System.Drawing.Color.Black
        Me.TextBox13.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox13.Border.TopColor = System.Drawing.Color.Black
        Me.TextBox13.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox13.DataField = "Q2"
        Me.TextBox13.Height = 0.1976667!
        Me.TextBox13.Left = 3.197917!
        Me.TextBox13.Name = "TextBox13"
        Me.TextBox13.OutputFormat = resources.GetString("TextBox13.OutputFormat")
        Me.TextBox13.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; white-space: nowrap; vertica" &
    "l-align: middle; "
        Me.TextBox13.SummaryGroup = "GroupHeader1"
        Me.TextBox13.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.TextBox13.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox13.Text = Nothing
        Me.TextBox13.Top = 0.05208322!
        Me.TextBox13.Width = 0.90625!
        '
        'TextBox14
        '
        Me.TextBox14.Border.BottomColor = System.Drawing.Color.Black
        Me.TextBox14.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox14.Border.LeftColor = System.Drawing.Color.Black
        Me.TextBox14.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox14.Border.RightColor = System.Drawing.Color.Black
        Me.TextBox14.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TextBox14.Border.TopColor = System.Drawing.Color.Black
        Me.TextBox14.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox14.DataField = "Q3"
        Me.TextBox14.Height = 0.1976667!
        Me.TextBox14.Left = 4.104167!
        Me.TextBox14.Name = "TextBox14"
        Me.TextBox14.OutputFormat = resources.GetString("TextBox14.OutputFormat")
        Me.TextBox14.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; white-space: nowrap; vertica" &
    "l-align: middle; "
        Me.TextBox14.SummaryGroup = "GroupHeader1"
        Me.TextBox14.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.TextBox14.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox14.Text = Nothing
        Me.TextBox14.Top = 0.05208322!
        Me.TextBox14.Width = 0.90625!
        '
        'SalesTaxAmount1
        '
        Me.SalesTaxAmount1.Border.BottomColor = System.Drawing.Color.Black
        Me.SalesTaxAmount1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.SalesTaxAmount1.Border.LeftColor = System.Drawing.Color.Black
        Me.SalesTaxAmount1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.SalesTaxAmount1.Border.RightColor = System.Drawing.Color.Black
        Me.SalesTaxAmount1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.SalesTaxAmount1.Border.TopColor = System.Drawing.Color.Black
        Me.SalesTaxAmount1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.SalesTaxAmount1.DataField = "Q4"
        Me.SalesTaxAmount1.Height = 0.1976667!
        Me.SalesTaxAmount1.Left = 5.010417!
        Me.SalesTaxAmount1.Name = "SalesTaxAmount1"
        Me.SalesTaxAmount1.OutputFormat = resources.GetString("SalesTaxAmount1.OutputFormat")
        Me.SalesTaxAmount1.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; white-space: nowrap; vertica" &
    "l-align: middle; "
        Me.SalesTaxAmount1.SummaryGroup = "GroupHeader1"
        Me.SalesTaxAmount1.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.SalesTaxAmount1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.SalesTaxAmount1.Text = Nothing
        Me.SalesTaxAmount1.Top = 0.05208322!
        Me.SalesTaxAmount1.Width = 0.90625!
        '
        'txtGroupTotal
        '
        Me.txtGroupTotal.Border.BottomColor = System.Drawing.Color.Black
        Me.txtGroupTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGroupTotal.Border.LeftColor = System.Drawing.Color.Black
        Me.txtGroupTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGroupTotal.Border.RightColor = System.Drawing.Color.Black
        Me.txtGroupTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGroupTotal.Border.TopColor = System.Drawing.Color.Black
        Me.txtGroupTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGroupTotal.DataField = "Total"
        Me.txtGroupTotal.Height = 0.1976667!
        Me.txtGroupTotal.Left = 5.916667!
        Me.txtGroupTotal.Name = "txtGroupTotal"
        Me.txtGroupTotal.OutputFormat = resources.GetString("txtGroupTotal.OutputFormat")
        Me.txtGroupTotal.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; white-space: nowrap; vertica" &
    "l-align: middle; "
        Me.txtGroupTotal.SummaryGroup = "GroupHeader1"
        Me.txtGroupTotal.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtGroupTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGroupTotal.Text = Nothing
        Me.txtGroupTotal.Top = 0.05208322!
        Me.txtGroupTotal.Width = 0.90625!
        '
        'rptMediaMixAnalysis
        '
        Me.MasterReport = False
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.489583!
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
        CType(Me.TaskID, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Percentage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field33, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Total, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field52, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GroupTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PeriodAmount2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SalesTaxAmount3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SalesTaxAmount4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field38, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox22, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox23, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox24, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGroupLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PeriodAmount1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SalesTaxAmount1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGroupTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
#End Region
End Class
End Namespace
