' Prints each form record on its own page from a section report whose layout is built in
' InitializeComponent, with bound text boxes for subject, project, author, task, assignee, contact
' company and dates. For each detail record, the Format handler first restores the designer layout
' through ResetLayout. It then writes the priority text and hides or moves rows by WorkingLevel
' and FormType. Last, it calls GetCF, which either binds a stored-procedure result to a new
' rptFormDetailCF sub-report or hides that sub-report. The page header builds the form title from
' record fields, and the footer prints the page number and the page total.
Imports System.ComponentModel
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
    Partial Public Class rptFormDetail
        Inherits ActiveReportBase

        Private u As New GALTEVIO.Framework.Utilities

        Public Sub New()

            MyBase.New()

            'This call is required by the Windows Form Designer.
            InitializeComponent()
            ' Runs after InitializeComponent so the named controls exist. The S_35895 to S_35897
            ' entries carry the High, Medium and Low texts that the priority lookup in ReportStart
            ' asks for by the same keys.
            loadLanguage("{'DueDate':{},'Field1':{},'txtPageCount':{'FR':'M','stringKey':34129,'text':'m','ES':'M','DE':'M'},'txtPageNumber':{'FR':'#','stringKey':34130,'text':'#','ES':'#','DE':'#'},'txtAuthor':{},'S_35897':{'text':'Low','DE':'Niedrig','stringKey':35897,'ES':'Bajo','FR':'Faible'},'S_35895':{'text':'High','DE':'Hoch','stringKey':35895,'ES':'Alto','FR':'Haute'},'Field6':{},'txtFormName':{'FR':'Champ1','stringKey':34131,'text':'Field1','ES':'Campo 1','DE':'Feld1'},'TextBox1':{},'txtDatePrinted':{},'txtPriority':{},'Field2':{},'S_35896':{'text':'Medium','DE':'Mittel','stringKey':35896,'ES':'Medio','FR':'Douleur moyenne'},'txtAssignedTo':{},'Field5':{},'txtContactCompanyName':{}}")
        End Sub

        Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
        ''' <summary>
        ''' WithEvents lets the Format handler below attach to this section, and NewPage.After in
        ''' InitializeComponent starts a new page after every record, so forms never share a page.
        ''' </summary>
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
        ''' <summary>
        ''' Has no DataField, so its text comes only from the Priority lookup in the Format handler.
        ''' </summary>
        Private txtPriority As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Report is Nothing in the designer; GetCF either gives it a fresh report for each record
        ''' or hides it.
        ''' </summary>
        Private CFSubReport As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
        Private DueDate As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Label20 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Set up as a running page count, so it prints the current page, while txtPageCount uses
        ''' the plain page count and prints the total.
        ''' </summary>
        Private txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Label18 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private Label19 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        ''' <summary>
        ''' This is the Contact Company caption; the Format handler reads its Top before moving it,
        ''' to place the date row.
        ''' </summary>
        Private Label As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private txtContactCompanyName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

        ''' <summary>
        ''' The Task row, bound to TaskName, stays visible only for WorkingLevel 2.
        ''' </summary>
        Friend WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents Label8 As GrapeCity.ActiveReports.SectionReportModel.Label

        'NOTE: The following procedure is required by the Windows Form Designer
        'It can be modified using the Windows Form Designer.  
        'Do not modify it using the code editor.
        Private Sub InitializeComponent()
            Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
            Dim resources As ComponentResourceManager = New ComponentResourceManager(GetType(rptFormDetail))
            Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
            Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.Label3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.Label5 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.Label7 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.Field1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtAuthor = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtAssignedTo = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Field5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Field6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtPriority = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.CFSubReport = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
            Me.DueDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Label20 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.Label = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.txtContactCompanyName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Label8 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
            Me.Image1 = New GrapeCity.ActiveReports.SectionReportModel.Picture()
            Me.txtFormName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
            Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label()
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
            Me.Detail.ColumnSpacing = 0!
            Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label1, Me.Label2, Me.Label3, Me.Label4, Me.Label5, Me.Label6, Me.Label7, Me.Field1, Me.Field2, Me.txtAuthor, Me.txtAssignedTo, Me.Field5, Me.Field6, Me.txtPriority, Me.CFSubReport, Me.DueDate, Me.Label20, Me.Label, Me.txtContactCompanyName, Me.TextBox1, Me.Label8})
            Me.Detail.Height = 2.114583!
            Me.Detail.Name = "Detail"
            Me.Detail.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
            '
            'Label1
            '
            Me.Label1.Height = 0.1875!
            Me.Label1.HyperLink = Nothing
            Me.Label1.Left = 0!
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
            Me.Label2.Left = 0!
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
            Me.Label3.Left = 0!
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
            Me.Label4.Left = 0!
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
            Me.Label5.Left = 0!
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
            Me.CFSubReport.Left = 0!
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
            Me.Label.Left = 0!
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
            Me.Label8.Left = 0!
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
            Me.Image1.Left = 0!
            Me.Image1.LineColor = System.Drawing.Color.Black
            Me.Image1.LineWeight = 1.0!
            Me.Image1.Name = "Image1"
            Me.Image1.Top = 0!
            Me.Image1.Width = 7.375!
            '
            'txtFormName
            '
            Me.txtFormName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtFormName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtFormName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtFormName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtFormName.Height = 0.25!
            Me.txtFormName.Left = 0!
            Me.txtFormName.Name = "txtFormName"
            Me.txtFormName.Style = "background-color: White; color: Black; font-size: 14pt; font-weight: bold; vertic" &
    "al-align: middle"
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
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-s" &
            "ize: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; " &
            "font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-s" &
            "ize: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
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

        ''' <summary>
        ''' Detail Format fires once per form, so the priority text and row positions are reset and
        ''' set here for each form separately.
        ''' </summary>
        Private Sub rptFormDetail_ReportStart(sender As Object, e As System.EventArgs) Handles Detail.Format

            ' This must come first, because the branches below read Label2, Field2, Label4 and
            ' Label positions as their source rows. If the previous form's moved values were still
            ' in place, those rows would drift further on every record.
            ResetLayout()

            ' Both values go through CInt, so each record must carry a WorkingLevel and a FormType
            ' that convert to Integer.
            Dim lWorkingForms As Integer = CInt(Fields.Item("WorkingLevel").Value)
            Dim lFormType As Integer = CInt(Fields.Item("FormType").Value)
            ' Priority values other than 1, 2 or 3, including null, leave txtPriority blank.
            Select Case Fields.Item("Priority").Value
                Case 1
                    txtPriority.Text = localize("|35895|High|")
                Case 2
                    txtPriority.Text = localize("|35896|Medium|")
                Case 3
                    txtPriority.Text = localize("|35897|Low|")
                Case Else
                    txtPriority.Text = Nothing
            End Select

            ' Only WorkingLevel 2 keeps the Project and Task rows; every other level hides them
            ' and moves the rows below upward.
            If lWorkingForms = 2 Then
                If lFormType = 2 Then
                    ' notification review
                    Label4.Visible = False
                    txtAssignedTo.Visible = False
                    ' Project drops into the hidden Assigned To row at 0.875. Author at 0.5 and
                    ' Task at 0.6875 are not moved, and neither are the rows below.
                    Label2.Top = Label4.Top
                    Field2.Top = Label4.Top
                End If
            Else
                Label2.Visible = False
                Field2.Visible = False
                ' Subject moves down into the freed Project row, at 0.3229.
                Label1.Top = Label2.Top
                Field1.Top = Field2.Top
                Label8.Visible = False
                TextBox1.Visible = False
                ' Keep Assigned To's old row (0.875) before it moves up into the Task row
                ' (0.6875), so Contact Company can take that old row.
                Dim lTop As Single = Label4.Top
                Label4.Top = Label8.Top
                txtAssignedTo.Top = Label8.Top
                ' This is one row below Contact Company: 1.0625 + 0.19 = 1.2525.
                Dim lTop2 As Single = Label.Top + 0.19
                If lFormType = 2 Then
                    ' notification review
                    Label4.Visible = False
                    txtAssignedTo.Visible = False
                    ' Label4 now sits at the Task row, so Contact Company moves to 0.6875 and the
                    ' date row moves to 1.0625.
                    lTop = Label4.Top
                    lTop2 = Label.Top
                End If
                ' Without FormType 2, Contact Company takes the saved 0.875 row; with it, Contact
                ' Company takes the 0.6875 row.
                Label.Top = lTop
                txtContactCompanyName.Top = lTop
                ' All eight date and priority controls share lTop2, so they stay on one line
                ' wherever that line lands.
                Label5.Top = lTop2
                Field5.Top = lTop2
                Label20.Top = lTop2
                DueDate.Top = lTop2
                Label6.Top = lTop2
                Field6.Top = lTop2 'Field6
                Label7.Top = lTop2 'Label7 
                txtPriority.Top = lTop2 'txtPriority
                ' The custom fields start just below the 0.1875-high date row, for example 1.2525 +
                ' 0.1875 = 1.44.
                CFSubReport.Top = lTop2 + 0.1875
            End If

            ' A null key becomes 0, which hides the custom field sub-report.
            GetCF(u.OverrideNull(Fields("CustomFieldKey").Value, 0L))

        End Sub


        ''' <summary>
        ''' Every control that the Format handler or GetCF moves or hides is set back here. These
        ''' numbers must match the designer values in InitializeComponent, so a layout change in the
        ''' designer needs the same change here.
        ''' </summary>
        Private Sub ResetLayout()
            ' Restores the designer rows and visibility before each form is laid out.
            Label1.Top = 0.1354167!
            Field1.Top = 0.1354167!
            Label2.Visible = True
            Field2.Visible = True
            Label2.Top = 0.3229167!
            Field2.Top = 0.3229167!
            Label8.Visible = True
            TextBox1.Visible = True
            Label4.Visible = True
            txtAssignedTo.Visible = True
            Label4.Top = 0.875!
            txtAssignedTo.Top = 0.875!
            Label.Top = 1.0625!
            txtContactCompanyName.Top = 1.0625!
            Label5.Top = 1.5!
            Field5.Top = 1.5!
            Label20.Top = 1.5!
            DueDate.Top = 1.5!
            Label6.Top = 1.5!
            Field6.Top = 1.5!
            Label7.Top = 1.5!
            txtPriority.Top = 1.5!
            CFSubReport.Top = 1.687!
            ' GetCF may have hidden the sub-report for the previous record, so it is shown again
            ' before this record's key is checked.
            CFSubReport.Visible = True
        End Sub

        Private Sub GetCF(ByVal lCustomFieldKey As Long)
            ' Keys of zero or less skip the query and hide the sub-report.
            If lCustomFieldKey > 0 Then
                ' A new DAL is created for each call, so the parameters added here belong to this
                ' record's query alone.
                With New GALTEVIO.Framework.DAL
                    .AddParameter("@ObjectFieldSetKey", lCustomFieldKey)
                    .AddParameter("@PrintMode", 1)
                    Dim dv As DataView = .ExecuteDataView("spCF_GetFieldData")
                    ' Each record gets a new rptFormDetailCF bound to its own DataView, so one
                    ' form's custom fields never carry over to the next form.
                    CFSubReport.Report = New rptFormDetailCF
                    CFSubReport.Report.DataSource = dv
                End With
            Else
                CFSubReport.Visible = False
            End If
        End Sub

        ''' <summary>
        ''' Overwrites whatever text txtFormName got from the designer or from loadLanguage in the
        ''' constructor.
        ''' </summary>
        Private Sub PageHeader_Format(sender As Object, e As System.EventArgs) Handles PageHeader.Format
            ' This is built again on each page from the current record, for example "Name PRE-12".
            txtFormName.Text = Fields("FormName").Value & " " & Fields("FormPrefix").Value & "-" & Fields("FormNumber").Value

        End Sub

    End Class
End Namespace
