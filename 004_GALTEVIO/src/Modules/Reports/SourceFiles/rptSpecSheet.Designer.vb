Namespace Modules.Reports.SourceFiles
'''<summary>
'''Summary description for rptSpecSheet.
'''</summary>
Partial Public Class rptSpecSheet
    Inherits GrapeCity.ActiveReports.SectionReport
	Public Shadows WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
	Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
	Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
	Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
	Public Image1 As GrapeCity.ActiveReports.SectionReportModel.Picture = Nothing
	Public txtFormName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Dim Field1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Protected CFSubReport As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
	Dim txtProjectShortName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Dim Label2 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	Dim Field2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Dim Label3 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	Dim Field3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Dim Label4 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	Dim Field4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Dim Label5 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	Dim Line1 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
	Dim txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Dim txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Dim Label18 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	Dim Label19 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	'NOTE: The following procedure is required by the ActiveReports Designer
	'It can be modified using the ActiveReports Designer.
	'Do not modify it using the code editor.
	Private Sub InitializeComponent()
		Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptSpecSheet))
		Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
		Me.Field1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.CFSubReport = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
		Me.txtProjectShortName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Label3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.Field3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.Field4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Label5 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
		Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
		Me.Image1 = New GrapeCity.ActiveReports.SectionReportModel.Picture()
		Me.txtFormName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
		Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		CType(Me.Field1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtProjectShortName, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field2, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label3, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field3, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label4, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field4, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label5, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Image1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtFormName, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
		'
		'Detail
		'
		Me.Detail.CanShrink = True
		Me.Detail.ColumnSpacing = 0!
		Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field1, Me.CFSubReport, Me.txtProjectShortName, Me.Label2, Me.Field2, Me.Label3, Me.Field3, Me.Label4, Me.Field4, Me.Label5, Me.Line1})
		Me.Detail.Height = 1.46875!
		Me.Detail.Name = "Detail"
		Me.Detail.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
		'
		'Field1
		'
		Me.Field1.Border.BottomColor = System.Drawing.Color.Black
		Me.Field1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Field1.Border.LeftColor = System.Drawing.Color.Black
		Me.Field1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Field1.Border.RightColor = System.Drawing.Color.Black
		Me.Field1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Field1.Border.TopColor = System.Drawing.Color.Black
		Me.Field1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Field1.DataField = "FieldSetName"
		Me.Field1.Height = 0.1875!
		Me.Field1.Left = 0!
		Me.Field1.Name = "Field1"
		Me.Field1.Style = "font-weight: bold; font-size: 8pt; "
		Me.Field1.Text = Nothing
		Me.Field1.Top = 0.90625!
		Me.Field1.Width = 7.3125!
		'
		'CFSubReport
		'
		Me.CFSubReport.Border.BottomColor = System.Drawing.Color.Black
		Me.CFSubReport.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.CFSubReport.Border.LeftColor = System.Drawing.Color.Black
		Me.CFSubReport.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.CFSubReport.Border.RightColor = System.Drawing.Color.Black
		Me.CFSubReport.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.CFSubReport.Border.TopColor = System.Drawing.Color.Black
		Me.CFSubReport.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.CFSubReport.CloseBorder = False
		Me.CFSubReport.Height = 0.3125!
		Me.CFSubReport.Left = 0!
		Me.CFSubReport.Name = "CFSubReport"
		Me.CFSubReport.Report = Nothing
		Me.CFSubReport.Top = 1.125!
		Me.CFSubReport.Width = 7.4375!
		'
		'txtProjectShortName
		'
		Me.txtProjectShortName.Border.BottomColor = System.Drawing.Color.Black
		Me.txtProjectShortName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtProjectShortName.Border.LeftColor = System.Drawing.Color.Black
		Me.txtProjectShortName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtProjectShortName.Border.RightColor = System.Drawing.Color.Black
		Me.txtProjectShortName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtProjectShortName.Border.TopColor = System.Drawing.Color.Black
		Me.txtProjectShortName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtProjectShortName.DataField = "ClientName"
		Me.txtProjectShortName.Height = 0.1875!
		Me.txtProjectShortName.Left = 0.8125!
		Me.txtProjectShortName.Name = "txtProjectShortName"
		Me.txtProjectShortName.Style = "font-size: 8pt; "
		Me.txtProjectShortName.Text = Nothing
		Me.txtProjectShortName.Top = 0.0625!
		Me.txtProjectShortName.Width = 6.46875!
		'
		'Label2
		'
		Me.Label2.Border.BottomColor = System.Drawing.Color.Black
		Me.Label2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Label2.Border.LeftColor = System.Drawing.Color.Black
		Me.Label2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Label2.Border.RightColor = System.Drawing.Color.Black
		Me.Label2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Label2.Border.TopColor = System.Drawing.Color.Black
		Me.Label2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Label2.Height = 0.1875!
		Me.Label2.HyperLink = Nothing
		Me.Label2.Left = 0!
		Me.Label2.Name = "Label2"
		Me.Label2.Style = "text-align: left; font-weight: bold; font-size: 8pt; "
		Me.Label2.Text = "Client"
		Me.Label2.Top = 0.0625!
		Me.Label2.Width = 0.78125!
		'
		'Field2
		'
		Me.Field2.Border.BottomColor = System.Drawing.Color.Black
		Me.Field2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Field2.Border.LeftColor = System.Drawing.Color.Black
		Me.Field2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Field2.Border.RightColor = System.Drawing.Color.Black
		Me.Field2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Field2.Border.TopColor = System.Drawing.Color.Black
		Me.Field2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Field2.DataField = "=ProjectNumber + "" "" + ProjectName"
		Me.Field2.Height = 0.1875!
		Me.Field2.Left = 0.8125!
		Me.Field2.Name = "Field2"
		Me.Field2.Style = "font-size: 8pt; "
		Me.Field2.Text = Nothing
		Me.Field2.Top = 0.25!
		Me.Field2.Width = 6.46875!
		'
		'Label3
		'
		Me.Label3.Border.BottomColor = System.Drawing.Color.Black
		Me.Label3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Label3.Border.LeftColor = System.Drawing.Color.Black
		Me.Label3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Label3.Border.RightColor = System.Drawing.Color.Black
		Me.Label3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Label3.Border.TopColor = System.Drawing.Color.Black
		Me.Label3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Label3.Height = 0.1875!
		Me.Label3.HyperLink = Nothing
		Me.Label3.Left = 0!
		Me.Label3.Name = "Label3"
		Me.Label3.Style = "text-align: left; font-weight: bold; font-size: 8pt; "
		Me.Label3.Text = "Project:"
		Me.Label3.Top = 0.25!
		Me.Label3.Width = 0.78125!
		'
		'Field3
		'
		Me.Field3.Border.BottomColor = System.Drawing.Color.Black
		Me.Field3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Field3.Border.LeftColor = System.Drawing.Color.Black
		Me.Field3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Field3.Border.RightColor = System.Drawing.Color.Black
		Me.Field3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Field3.Border.TopColor = System.Drawing.Color.Black
		Me.Field3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Field3.DataField = "StartDate"
		Me.Field3.Height = 0.1875!
		Me.Field3.Left = 0.8125!
		Me.Field3.Name = "Field3"
		Me.Field3.OutputFormat = resources.GetString("Field3.OutputFormat")
		Me.Field3.Style = "font-size: 8pt; "
		Me.Field3.Text = Nothing
		Me.Field3.Top = 0.4375!
		Me.Field3.Width = 1.125!
		'
		'Label4
		'
		Me.Label4.Border.BottomColor = System.Drawing.Color.Black
		Me.Label4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Label4.Border.LeftColor = System.Drawing.Color.Black
		Me.Label4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Label4.Border.RightColor = System.Drawing.Color.Black
		Me.Label4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Label4.Border.TopColor = System.Drawing.Color.Black
		Me.Label4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Label4.Height = 0.1875!
		Me.Label4.HyperLink = Nothing
		Me.Label4.Left = 0!
		Me.Label4.Name = "Label4"
		Me.Label4.Style = "text-align: left; font-weight: bold; font-size: 8pt; "
		Me.Label4.Text = "Start Date:"
		Me.Label4.Top = 0.4375!
		Me.Label4.Width = 0.78125!
		'
		'Field4
		'
		Me.Field4.Border.BottomColor = System.Drawing.Color.Black
		Me.Field4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Field4.Border.LeftColor = System.Drawing.Color.Black
		Me.Field4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Field4.Border.RightColor = System.Drawing.Color.Black
		Me.Field4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Field4.Border.TopColor = System.Drawing.Color.Black
		Me.Field4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Field4.DataField = "CompleteDate"
		Me.Field4.Height = 0.1875!
		Me.Field4.Left = 0.8125!
		Me.Field4.Name = "Field4"
		Me.Field4.OutputFormat = resources.GetString("Field4.OutputFormat")
		Me.Field4.Style = "font-size: 8pt; "
		Me.Field4.Text = Nothing
		Me.Field4.Top = 0.625!
		Me.Field4.Width = 1.125!
		'
		'Label5
		'
		Me.Label5.Border.BottomColor = System.Drawing.Color.Black
		Me.Label5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Label5.Border.LeftColor = System.Drawing.Color.Black
		Me.Label5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Label5.Border.RightColor = System.Drawing.Color.Black
		Me.Label5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Label5.Border.TopColor = System.Drawing.Color.Black
		Me.Label5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Label5.Height = 0.1875!
		Me.Label5.HyperLink = Nothing
		Me.Label5.Left = 0!
		Me.Label5.Name = "Label5"
		Me.Label5.Style = "text-align: left; font-weight: bold; font-size: 8pt; "
		Me.Label5.Text = "Due Date:"
		Me.Label5.Top = 0.625!
		Me.Label5.Width = 0.78125!
		'
		'Line1
		'
		Me.Line1.Border.BottomColor = System.Drawing.Color.Black
		Me.Line1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Line1.Border.LeftColor = System.Drawing.Color.Black
		Me.Line1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Line1.Border.RightColor = System.Drawing.Color.Black
		Me.Line1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Line1.Border.TopColor = System.Drawing.Color.Black
		Me.Line1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Line1.Height = 0.0!
		Me.Line1.Left = 0.03125!
		Me.Line1.LineWeight = 1.0!
		Me.Line1.Name = "Line1"
		Me.Line1.Top = 0.84375!
		Me.Line1.Width = 7.28125!
		Me.Line1.X1 = 0.03125!
		Me.Line1.X2 = 7.3125!
		Me.Line1.Y1 = 0.84375!
		Me.Line1.Y2 = 0.84375!
		'
		'PageHeader
		'
		Me.PageHeader.CanShrink = True
		Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Image1, Me.txtFormName})
		Me.PageHeader.Height = 1.21875!
		Me.PageHeader.Name = "PageHeader"
		'
		'Image1
		'
		Me.Image1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.Image1.Border.BottomColor = System.Drawing.Color.Black
		Me.Image1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Image1.Border.LeftColor = System.Drawing.Color.Black
		Me.Image1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Image1.Border.RightColor = System.Drawing.Color.Black
		Me.Image1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Image1.Border.TopColor = System.Drawing.Color.Black
		Me.Image1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Image1.Height = 1.0!
		Me.Image1.HyperLink = Nothing
		Me.Image1.Image = Nothing
		Me.Image1.ImageData = Nothing
		Me.Image1.Left = 0!
		Me.Image1.LineColor = System.Drawing.Color.Black
		Me.Image1.LineWeight = 1.0!
		Me.Image1.Name = "Image1"
		Me.Image1.PictureAlignment = GrapeCity.ActiveReports.SectionReportModel.PictureAlignment.Center
		Me.Image1.Top = 0.0!
		Me.Image1.Width = 7.375!
		'
		'txtFormName
		'
		Me.txtFormName.Border.BottomColor = System.Drawing.Color.Black
		Me.txtFormName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtFormName.Border.LeftColor = System.Drawing.Color.Black
		Me.txtFormName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtFormName.Border.RightColor = System.Drawing.Color.Black
		Me.txtFormName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtFormName.Border.TopColor = System.Drawing.Color.Black
		Me.txtFormName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtFormName.Height = 0.1875!
		Me.txtFormName.Left = 0!
		Me.txtFormName.Name = "txtFormName"
		Me.txtFormName.Style = "color: rgb(255,255,255); font-weight: bold; background-color: rgb(0,0,0); font-siz" &
	"e: 12pt; vertical-align: middle; "
		Me.txtFormName.Text = "Project Specification Sheet"
		Me.txtFormName.Top = 1.020833!
		Me.txtFormName.Width = 7.46875!
		'
		'PageFooter
		'
		Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPageNumber, Me.txtPageCount, Me.Label18, Me.Label19, Me.txtDatePrinted})
		Me.PageFooter.Height = 0.2597222!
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
		Me.txtPageNumber.Left = 2.71875!
		Me.txtPageNumber.Name = "txtPageNumber"
		Me.txtPageNumber.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
		Me.txtPageNumber.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
		Me.txtPageNumber.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
		Me.txtPageNumber.Text = "#"
		Me.txtPageNumber.Top = 0.0625!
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
		Me.txtPageCount.Left = 3.4375!
		Me.txtPageCount.Name = "txtPageCount"
		Me.txtPageCount.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
		Me.txtPageCount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
		Me.txtPageCount.Text = "m"
		Me.txtPageCount.Top = 0.0625!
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
		Me.Label18.Left = 2.3125!
		Me.Label18.Name = "Label18"
		Me.Label18.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
		Me.Label18.Text = "Page:"
		Me.Label18.Top = 0.0625!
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
		Me.Label19.Left = 3.1875!
		Me.Label19.Name = "Label19"
		Me.Label19.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
		Me.Label19.Text = "Of"
		Me.Label19.Top = 0.0625!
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
		Me.txtDatePrinted.Left = 5.25!
		Me.txtDatePrinted.Name = "txtDatePrinted"
		Me.txtDatePrinted.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
		Me.txtDatePrinted.Text = Nothing
		Me.txtDatePrinted.Top = 0.0625!
		Me.txtDatePrinted.Width = 2.1875!
		'
		'rptSpecSheet
		'
		Me.MasterReport = False
		OleDBDataSource1.ConnectionString = ""
		OleDBDataSource1.SQL = ""
		Me.DataSource = OleDBDataSource1
		Me.PageSettings.Margins.Bottom = 0.5!
		Me.PageSettings.Margins.Left = 0.5!
		Me.PageSettings.Margins.Right = 0.5!
		Me.PageSettings.Margins.Top = 0.5!
		Me.PageSettings.PaperHeight = 11.0!
		Me.PageSettings.PaperWidth = 8.5!
		Me.PrintWidth = 7.5!
		Me.Sections.Add(Me.PageHeader)
		Me.Sections.Add(Me.Detail)
		Me.Sections.Add(Me.PageFooter)
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-siz" &
	"e: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; fo" &
	"nt-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-siz" &
	"e: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
		CType(Me.Field1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtProjectShortName, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field2, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label3, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field3, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label4, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field4, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label5, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Image1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtFormName, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

	End Sub


End Class
End Namespace
