' Prints one page per form record: a header with a picture and the form's title, a detail block of
' labelled fields, and a footer with print date and "Page n Of m". Each time a detail record is
' formatted, the layout is first restored to its design positions. Rows are then hidden and
' shifted up according to WorkingLevel and FormType, and a custom-fields subreport is bound when
' the record's CustomFieldKey is above zero. The header title is built from the same record's
' fields. Image1 and txtDatePrinted are public and get no image or text here.
#Region " Imports "

Imports GALTEVIO.Framework
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section

#End Region

Namespace Modules.Reports.SourceFiles
Public Class rptFormDetail
	Inherits GrapeCity.ActiveReports.SectionReport

#Region " Windows Form Designer generated code "

	Private u As New Utilities
	''' <summary>
	''' Holds the design-time Top of each Detail control, keyed by control name and filled on the
	''' first Format. ResetDetailLayout uses it to undo the previous record's moves.
	''' </summary>
	Private mDesignTops As New Dictionary(Of String, Single)
	Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
	Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
	Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
	Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
	Public Image1 As GrapeCity.ActiveReports.SectionReportModel.Picture = Nothing
	Private txtFormName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Label1 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	Private Label2 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	Private Label3 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	Private Label4 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	Private Label5 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	Private Label6 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	Private Label7 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	Private Field1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Field2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private txtAuthor As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private txtAssignedTo As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Field5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Field6 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private txtPriority As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private CFSubReport As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
	Private DueDate As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Label20 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	''' <summary>
	''' A running page count gives the current page; txtPageCount without running gives the total.
	''' </summary>
	Private txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Label18 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	Private Label19 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	Private Label As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
	Friend WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Friend WithEvents Label8 As GrapeCity.ActiveReports.SectionReportModel.Label
	Private txtContactCompanyName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

	Public Sub New()
		InitializeComponent()
	End Sub

#End Region


#Region "	Methods: Reports Designer generated	"
	'NOTE: The following procedure is required by the ActiveReports Designer
	'It can be modified using the ActiveReports Designer.
	'Do not modify it using the code editor.
	Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptFormDetail))
		Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource
		Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
		Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label
		Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label
		Me.Label3 = New GrapeCity.ActiveReports.SectionReportModel.Label
		Me.Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label
		Me.Label5 = New GrapeCity.ActiveReports.SectionReportModel.Label
		Me.Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label
		Me.Label7 = New GrapeCity.ActiveReports.SectionReportModel.Label
		Me.Field1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
		Me.Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
		Me.txtAuthor = New GrapeCity.ActiveReports.SectionReportModel.TextBox
		Me.txtAssignedTo = New GrapeCity.ActiveReports.SectionReportModel.TextBox
		Me.Field5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
		Me.Field6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
		Me.txtPriority = New GrapeCity.ActiveReports.SectionReportModel.TextBox
		Me.CFSubReport = New GrapeCity.ActiveReports.SectionReportModel.SubReport
		Me.DueDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox
		Me.Label20 = New GrapeCity.ActiveReports.SectionReportModel.Label
		Me.Label = New GrapeCity.ActiveReports.SectionReportModel.Label
		Me.txtContactCompanyName = New GrapeCity.ActiveReports.SectionReportModel.TextBox
		Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
		Me.Label8 = New GrapeCity.ActiveReports.SectionReportModel.Label
		Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
		Me.Image1 = New GrapeCity.ActiveReports.SectionReportModel.Picture
		Me.txtFormName = New GrapeCity.ActiveReports.SectionReportModel.TextBox
		Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
		Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox
		Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox
		Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
		Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label
		Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label
		CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label3, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label4, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label5, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label6, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label7, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field2, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtAuthor, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtAssignedTo, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field5, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field6, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtPriority, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.DueDate, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label20, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtContactCompanyName, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label8, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Image1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtFormName, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
		'
		'Detail
		'
		Me.Detail.CanShrink = True
		Me.Detail.ColumnSpacing = 0.0!
		Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label1, Me.Label2, Me.Label3, Me.Label4, Me.Label5, Me.Label6, Me.Label7, Me.Field1, Me.Field2, Me.txtAuthor, Me.txtAssignedTo, Me.Field5, Me.Field6, Me.txtPriority, Me.CFSubReport, Me.DueDate, Me.Label20, Me.Label, Me.txtContactCompanyName, Me.TextBox1, Me.Label8})
		Me.Detail.Height = 2.114583!
		Me.Detail.Name = "Detail"
		Me.Detail.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
		'
		'Label1
		'
		Me.Label1.Height = 0.1875!
		Me.Label1.HyperLink = Nothing
		Me.Label1.Left = 0.0!
		Me.Label1.Name = "Label1"
		Me.Label1.Style = "font-size: 8pt; font-weight: bold"
		Me.Label1.Text = "Subject"
		Me.Label1.Top = 0.1354167!
		Me.Label1.Width = 1.0625!
		'
		'Label2
		'
		Me.Label2.Height = 0.1875!
		Me.Label2.HyperLink = Nothing
		Me.Label2.Left = 0.0!
		Me.Label2.Name = "Label2"
		Me.Label2.Style = "font-size: 8pt; font-weight: bold"
		Me.Label2.Text = "Project"
		Me.Label2.Top = 0.3229167!
		Me.Label2.Width = 1.0625!
		'
		'Label3
		'
		Me.Label3.Height = 0.1875!
		Me.Label3.HyperLink = Nothing
		Me.Label3.Left = 0.0!
		Me.Label3.Name = "Label3"
		Me.Label3.Style = "font-size: 8pt; font-weight: bold"
		Me.Label3.Text = "Author"
		Me.Label3.Top = 0.5!
		Me.Label3.Width = 1.0625!
		'
		'Label4
		'
		Me.Label4.Height = 0.1875!
		Me.Label4.HyperLink = Nothing
		Me.Label4.Left = 0.0!
		Me.Label4.Name = "Label4"
		Me.Label4.Style = "font-size: 8pt; font-weight: bold"
		Me.Label4.Text = "Assigned To"
		Me.Label4.Top = 0.875!
		Me.Label4.Width = 1.0625!
		'
		'Label5
		'
		Me.Label5.Height = 0.1875!
		Me.Label5.HyperLink = Nothing
		Me.Label5.Left = 0.0!
		Me.Label5.Name = "Label5"
		Me.Label5.Style = "font-size: 8pt; font-weight: bold"
		Me.Label5.Text = "Date Created"
		Me.Label5.Top = 1.5!
		Me.Label5.Width = 0.75!
		'
		'Label6
		'
		Me.Label6.Height = 0.1875!
		Me.Label6.HyperLink = Nothing
		Me.Label6.Left = 3.375!
		Me.Label6.Name = "Label6"
		Me.Label6.Style = "font-size: 8pt; font-weight: bold"
		Me.Label6.Text = "Date Closed"
		Me.Label6.Top = 1.5!
		Me.Label6.Width = 0.75!
		'
		'Label7
		'
		Me.Label7.Height = 0.1875!
		Me.Label7.HyperLink = Nothing
		Me.Label7.Left = 5.125!
		Me.Label7.Name = "Label7"
		Me.Label7.Style = "font-size: 8pt; font-weight: bold"
		Me.Label7.Text = "Priority"
		Me.Label7.Top = 1.5!
		Me.Label7.Width = 0.5!
		'
		'Field1
		'
		Me.Field1.DataField = "Subject"
		Me.Field1.Height = 0.1875!
		Me.Field1.Left = 1.125!
		Me.Field1.Name = "Field1"
		Me.Field1.Style = "font-size: 8pt"
		Me.Field1.Text = Nothing
		Me.Field1.Top = 0.1354167!
		Me.Field1.Width = 6.3125!
		'
		'Field2
		'
		Me.Field2.DataField = "ClientProject"
		Me.Field2.Height = 0.1875!
		Me.Field2.Left = 1.125!
		Me.Field2.Name = "Field2"
		Me.Field2.Style = "font-size: 8pt"
		Me.Field2.Text = Nothing
		Me.Field2.Top = 0.3229167!
		Me.Field2.Width = 6.3125!
		'
		'txtAuthor
		'
		Me.txtAuthor.DataField = "AuthorName"
		Me.txtAuthor.Height = 0.1875!
		Me.txtAuthor.Left = 1.125!
		Me.txtAuthor.Name = "txtAuthor"
		Me.txtAuthor.Style = "font-size: 8pt"
		Me.txtAuthor.Text = Nothing
		Me.txtAuthor.Top = 0.5!
		Me.txtAuthor.Width = 6.3125!
		'
		'txtAssignedTo
		'
		Me.txtAssignedTo.DataField = "AssignedUserName"
		Me.txtAssignedTo.Height = 0.1875!
		Me.txtAssignedTo.Left = 1.125!
		Me.txtAssignedTo.Name = "txtAssignedTo"
		Me.txtAssignedTo.Style = "font-size: 8pt"
		Me.txtAssignedTo.Text = Nothing
		Me.txtAssignedTo.Top = 0.875!
		Me.txtAssignedTo.Width = 6.3125!
		'
		'Field5
		'
		Me.Field5.DataField = "DateCreated"
		Me.Field5.Height = 0.1875!
		Me.Field5.Left = 0.7500001!
		Me.Field5.Name = "Field5"
		Me.Field5.OutputFormat = resources.GetString("Field5.OutputFormat")
		Me.Field5.Style = "font-size: 8pt"
		Me.Field5.Text = Nothing
		Me.Field5.Top = 1.5!
		Me.Field5.Width = 0.875!
		'
		'Field6
		'
		Me.Field6.DataField = "DateClosed"
		Me.Field6.Height = 0.1875!
		Me.Field6.Left = 4.125!
		Me.Field6.Name = "Field6"
		Me.Field6.OutputFormat = resources.GetString("Field6.OutputFormat")
		Me.Field6.Style = "font-size: 8pt"
		Me.Field6.Text = Nothing
		Me.Field6.Top = 1.5!
		Me.Field6.Width = 0.8125!
		'
		'txtPriority
		'
		Me.txtPriority.Height = 0.1875!
		Me.txtPriority.Left = 5.625!
		Me.txtPriority.Name = "txtPriority"
		Me.txtPriority.Style = "font-size: 8pt"
		Me.txtPriority.Text = Nothing
		Me.txtPriority.Top = 1.5!
		Me.txtPriority.Width = 1.8125!
		'
		'CFSubReport
		'
		Me.CFSubReport.CloseBorder = False
		Me.CFSubReport.Height = 0.3125!
		Me.CFSubReport.Left = 0.0!
		Me.CFSubReport.Name = "CFSubReport"
		Me.CFSubReport.Report = Nothing
		Me.CFSubReport.Top = 1.687!
		Me.CFSubReport.Width = 7.4375!
		'
		'DueDate
		'
		Me.DueDate.DataField = "DueDate"
		Me.DueDate.Height = 0.1875!
		Me.DueDate.Left = 2.5!
		Me.DueDate.Name = "DueDate"
		Me.DueDate.OutputFormat = resources.GetString("DueDate.OutputFormat")
		Me.DueDate.Style = "font-size: 8pt"
		Me.DueDate.Text = Nothing
		Me.DueDate.Top = 1.5!
		Me.DueDate.Width = 0.8125!
		'
		'Label20
		'
		Me.Label20.Height = 0.1875!
		Me.Label20.HyperLink = Nothing
		Me.Label20.Left = 1.75!
		Me.Label20.Name = "Label20"
		Me.Label20.Style = "font-size: 8pt; font-weight: bold"
		Me.Label20.Text = "Due Date"
		Me.Label20.Top = 1.5!
		Me.Label20.Width = 0.75!
		'
		'Label
		'
		Me.Label.Height = 0.1875!
		Me.Label.HyperLink = Nothing
		Me.Label.Left = 0.0!
		Me.Label.Name = "Label"
		Me.Label.Style = "font-size: 8pt; font-weight: bold"
		Me.Label.Text = "Contact Company"
		Me.Label.Top = 1.0625!
		Me.Label.Width = 1.0625!
		'
		'txtContactCompanyName
		'
		Me.txtContactCompanyName.DataField = "ContactCompanyName"
		Me.txtContactCompanyName.Height = 0.1875!
		Me.txtContactCompanyName.Left = 1.125!
		Me.txtContactCompanyName.Name = "txtContactCompanyName"
		Me.txtContactCompanyName.Style = "font-size: 8pt"
		Me.txtContactCompanyName.Text = Nothing
		Me.txtContactCompanyName.Top = 1.0625!
		Me.txtContactCompanyName.Width = 6.3125!
		'
		'TextBox1
		'
		Me.TextBox1.DataField = "TaskName"
		Me.TextBox1.Height = 0.1875!
		Me.TextBox1.Left = 1.125!
		Me.TextBox1.Name = "TextBox1"
		Me.TextBox1.Style = "font-size: 8pt; ddo-char-set: 1"
		Me.TextBox1.Text = Nothing
		Me.TextBox1.Top = 0.6875!
		Me.TextBox1.Width = 6.3125!
		'
		'Label8
		'
		Me.Label8.Height = 0.1875!
		Me.Label8.HyperLink = Nothing
		Me.Label8.Left = 0.0!
		Me.Label8.Name = "Label8"
		Me.Label8.Style = "font-size: 8pt; font-weight: bold; ddo-char-set: 1"
		Me.Label8.Text = "Task"
		Me.Label8.Top = 0.6875!
		Me.Label8.Width = 1.0625!
		'
		'PageHeader
		'
		Me.PageHeader.CanShrink = True
		Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Image1, Me.txtFormName})
		Me.PageHeader.Height = 1.375!
		Me.PageHeader.Name = "PageHeader"
		'
		'Image1
		'
		Me.Image1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.Image1.Height = 1.055!
		Me.Image1.HyperLink = Nothing
		Me.Image1.ImageData = Nothing
		Me.Image1.Left = 0.0!
		Me.Image1.LineColor = System.Drawing.Color.Black
		Me.Image1.LineWeight = 1.0!
		Me.Image1.Name = "Image1"
		Me.Image1.Top = 0.0!
		Me.Image1.Width = 7.375!
		'
		'txtFormName
		'
		Me.txtFormName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.txtFormName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.txtFormName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.txtFormName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.txtFormName.Height = 0.25!
		Me.txtFormName.Left = 0.0!
		Me.txtFormName.Name = "txtFormName"
		Me.txtFormName.Style = "background-color: White; color: Black; font-size: 14pt; font-weight: bold; verti" & _
			"cal-align: middle"
		Me.txtFormName.Text = "Field1"
		Me.txtFormName.Top = 1.097!
		Me.txtFormName.Width = 7.46875!
		'
		'PageFooter
		'
		Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtDatePrinted, Me.txtPageNumber, Me.txtPageCount, Me.Label18, Me.Label19})
		Me.PageFooter.Height = 0.25!
		Me.PageFooter.Name = "PageFooter"
		'
		'txtDatePrinted
		'
		Me.txtDatePrinted.Height = 0.125!
		Me.txtDatePrinted.Left = 5.1875!
		Me.txtDatePrinted.Name = "txtDatePrinted"
		Me.txtDatePrinted.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
		Me.txtDatePrinted.Text = Nothing
		Me.txtDatePrinted.Top = 0.0625!
		Me.txtDatePrinted.Width = 2.1875!
		'
		'txtPageNumber
		'
		Me.txtPageNumber.Height = 0.125!
		Me.txtPageNumber.Left = 2.71875!
		Me.txtPageNumber.Name = "txtPageNumber"
		Me.txtPageNumber.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
		Me.txtPageNumber.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
		Me.txtPageNumber.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
		Me.txtPageNumber.Text = "#"
		Me.txtPageNumber.Top = 0.0625!
		Me.txtPageNumber.Width = 0.40625!
		'
		'txtPageCount
		'
		Me.txtPageCount.Height = 0.125!
		Me.txtPageCount.Left = 3.4375!
		Me.txtPageCount.Name = "txtPageCount"
		Me.txtPageCount.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
		Me.txtPageCount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
		Me.txtPageCount.Text = "m"
		Me.txtPageCount.Top = 0.0625!
		Me.txtPageCount.Width = 0.9375!
		'
		'Label18
		'
		Me.Label18.Height = 0.125!
		Me.Label18.HyperLink = Nothing
		Me.Label18.Left = 2.3125!
		Me.Label18.Name = "Label18"
		Me.Label18.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
		Me.Label18.Text = "Page:"
		Me.Label18.Top = 0.0625!
		Me.Label18.Width = 0.375!
		'
		'Label19
		'
		Me.Label19.Height = 0.125!
		Me.Label19.HyperLink = Nothing
		Me.Label19.Left = 3.1875!
		Me.Label19.Name = "Label19"
		Me.Label19.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
		Me.Label19.Text = "Of"
		Me.Label19.Top = 0.0625!
		Me.Label19.Width = 0.1875!
		'
		'rptFormDetail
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
		Me.PrintWidth = 7.479167!
		Me.Sections.Add(Me.PageHeader)
		Me.Sections.Add(Me.Detail)
		Me.Sections.Add(Me.PageFooter)
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fo" & _
					"nt-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold;" & _
					" font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fo" & _
					"nt-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
		CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label3, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label4, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label5, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label6, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label7, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field2, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtAuthor, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtAssignedTo, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field5, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field6, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtPriority, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.DueDate, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label20, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtContactCompanyName, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label8, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Image1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtFormName, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

	End Sub

#End Region


	''' <summary>
	''' The design tops are 0.1354 for Subject, 0.3229 for Project, 0.5 for Author, 0.6875 for Task,
	''' 0.875 for Assigned To, 1.0625 for Contact Company and 1.5 for dates and priority. The
	''' branches below hide rows and move later rows into the gaps.
	''' </summary>
	Private Sub rptFormDetail_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format

		' Runs for each record, so the rows are set from that record's values.
		ResetDetailLayout()
		' Both values go straight through CInt, so these fields must hold numbers.
		Dim lWorkingLevel As Integer = CInt(Me.Fields("WorkingLevel").Value)
		Dim lFormType As Integer = CInt(Me.Fields("FormType").Value)

		'*** SETUP PRIORITY STRING
		Select Case Me.Fields("Priority").Value
			' Priority is compared with 1, 2 or 3; any other value leaves the box empty.
			Case 1
				txtPriority.Text = "High"
			Case 2
				txtPriority.Text = "Medium"
			Case 3
				txtPriority.Text = "Low"
			Case Else
				txtPriority.Text = Nothing
		End Select

		' Project-level forms keep Subject, Project, Author and Task at their design tops. A
		' contact form (FormType 2) hides Assigned To and drops Project into that row at 0.875.
		If lWorkingLevel = 2 Then	'* PROJECT-LEVEL FORM
			If lFormType = 2 Then '*Contact Form
				'*** HIDE ASSIGNED TO FIELD
				Label4.Visible = False
				txtAssignedTo.Visible = False

				'*** MOVE PROJECT FIELDS TO TOP OF BLANK FILED
				Label2.Top = Label4.Top
				Field2.Top = Label4.Top
			End If

		Else	'*NOT A PROJECT-LEVEL FORM
			'*** HIDE PROJECT FIELDS
			Label2.Visible = False
			' For any other level, Project and Task are hidden, Subject moves up to 0.3229 and
			' Assigned To to 0.6875.
			Field2.Visible = False

			'* MOVE SUBJECT FIELDS TO THE PROJECT ROW
			Label1.Top = Label2.Top
			Field1.Top = Field2.Top

			'*** HIDE TASK FIELDS
			Label8.Visible = False
			TextBox1.Visible = False

			'*** ADJUST ASSIGNED TO FIELDS UP ONE SPACE
			Dim lRow5Top As Single = Label4.Top

			' lRow5Top has already saved Assigned To's old top of 0.875, so Contact Company can
			' take that slot.
			Label4.Top = Label8.Top
			txtAssignedTo.Top = Label8.Top

			'*** ADJUST CONTACT COMPANY FIELDS UP TWO SPACES
			Dim lRow4Top As Single = Label.Top + 0.19

			' Without a contact form, Contact Company goes to 0.875 and the dates to 1.0625 + 0.19
			' = 1.2525. A contact form also hides Assigned To, so each later row climbs one more
			' step.
			If lFormType = 2 Then '*Contact Form
				'*** HIDE ASSIGNED TO FIELD
				Label4.Visible = False
				txtAssignedTo.Visible = False

				lRow5Top = Label4.Top
				' Label.Top must be read here, before it moves below. Label4 has already moved, so
				' a contact form gets company at 0.6875 and dates at 1.0625.
				lRow4Top = Label.Top
			End If

			Label.Top = lRow5Top
			txtContactCompanyName.Top = lRow5Top

			'*** NOW FIND ROW 5 AND MOVE UP ONE ****
			Label5.Top = lRow4Top
			Field5.Top = lRow4Top
			Label20.Top = lRow4Top
			DueDate.Top = lRow4Top
			Label6.Top = lRow4Top
			Field6.Top = lRow4Top
			Label7.Top = lRow4Top
			txtPriority.Top = lRow4Top

			' The subreport sits just below the moved date row, e.g. 1.2525 + 0.1875 = 1.44.
			CFSubReport.Top = lRow4Top + 0.1875
		End If

		'*** EXECUTE CUSTOM FIELDS SUBREPORT TO SET SUBREPORT
		GetCF(u.OverrideNull(Me.Fields("CustomFieldKey").Value, 0L))

	End Sub

	''' <summary>
	''' On first sight of a control its Top is recorded; after that it is restored, and every
	''' control is made visible again. Without this, a row hidden or moved for one record would stay
	''' that way for the next, and a hidden subreport would not come back.
	''' </summary>
	Private Sub ResetDetailLayout()
		For Each c As GrapeCity.ActiveReports.SectionReportModel.ARControl In Me.Detail.Controls
			If mDesignTops.ContainsKey(c.Name) Then
				c.Top = mDesignTops(c.Name)
			Else
				mDesignTops(c.Name) = c.Top
			End If
			c.Visible = True
		Next
	End Sub

	Private Sub GetCF(ByVal lCustomFieldKey As Long)

		' A null key becomes 0 and hides the subreport.
		If lCustomFieldKey > 0 Then
			Dim dalCF As New DAL()
			dalCF.AddParameter("@ObjectFieldSetKey", lCustomFieldKey, 0, 0)
			dalCF.AddParameter("@PrintMode", 1L, 0, 0)
			Dim dvCF As DataView = dalCF.ExecuteDataView("spCF_GetFieldData")

			Me.CFSubReport.Report = New rptFormDetailCF()
			Me.CFSubReport.Report.DataSource = dvCF
		Else
			' The hiding lasts only for this record, since ResetDetailLayout makes the subreport
			' visible again on the next Format.
			Me.CFSubReport.Visible = False
		End If

	End Sub

	''' <summary>
	''' The title reads "FormName FormPrefix-FormNumber"; for example, Request, RFI and 12 give
	''' "Request RFI-12". Detail starts a new page after each record, so every record opens a fresh
	''' page with this header.
	''' </summary>
	Private Sub PageHeader_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PageHeader.Format
		Me.txtFormName.Text = Fields("FormName").Value & " " & Fields("FormPrefix").Value & "-" & Fields("FormNumber").Value
	End Sub
End Class
End Namespace
