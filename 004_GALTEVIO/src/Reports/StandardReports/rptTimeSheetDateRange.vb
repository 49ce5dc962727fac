' Builds a landscape time-sheet report with three layers. The page header shows the user, approver
' and date range, each WorkDate gets its own group of detail rows with a daily hours subtotal, and
' the report footer holds the grand total, signature lines and a project summary subreport.
' InitializeComponent fixes the sections, controls and data bindings, and the Format handlers fill
' in the computed text just before each section prints. Detail and header text come from the
' current data row, while the header dates and the footer's stored-procedure parameters come from
' the public startDate, endDate and userKey fields. The designer data source carries no connection
' string or SQL, so the rows must be supplied from outside this class.
Imports System.Math
Imports GALTEVIO.Framework
Imports System.Collections.Generic
Imports System.Text
Imports System.ComponentModel
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GALTEVIO.Data

Namespace Reports.StandardReports
''' <summary>
''' Time sheet for one user over a date range. Set startDate, endDate and userKey before running,
''' because the page header and the project summary query read them rather than the data rows.
''' </summary>
Public Class rptTimeSheetDateRange
        Inherits GALTEVIO.Reports.Framework.ActiveReportBase
    Public bViewRate As Boolean = False
    Private WithEvents Label4 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtStartTime As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtEndTime As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public showSummary As Boolean = True
    Public startDate As Date
    Public endDate As Date
    Public userKey As Long = 0
    Private WithEvents byProject As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Private WithEvents lblSummary As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Line3 As GrapeCity.ActiveReports.SectionReportModel.Line
    Private WithEvents Line4 As GrapeCity.ActiveReports.SectionReportModel.Line
    Private WithEvents txtUserSignature As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Line5 As GrapeCity.ActiveReports.SectionReportModel.Line
    Private WithEvents txtApproverName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label14 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Line1 As GrapeCity.ActiveReports.SectionReportModel.Line
    Private WithEvents Line7 As GrapeCity.ActiveReports.SectionReportModel.Line
    Private WithEvents Label3 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Line6 As GrapeCity.ActiveReports.SectionReportModel.Line
    Private WithEvents Field4 As GrapeCity.ActiveReports.SectionReportModel.TextBox

    Public Sub New()
        ' loadLanguage runs after InitializeComponent, so the controls named in its keys already
        ' exist when their text is set.
        MyBase.New()

        ' This call is required by the ActiveReports Designer.
        InitializeComponent()
        ' The keys are control names or string keys, so renaming a control here or in the designer
        ' breaks its localized text.
        Me.loadLanguage("{'Field22':{'FR':'Commentaires','stringKey':34814,'text':'Comments','ES':'Comentarios','DE':'Kommentare'},'Project':{'text':'Description','DE':'Beschreibung','stringKey':34818,'ES':'Descripción','FR':'Description'},'Field19':{'FR':'Description','stringKey':34818,'text':'Description','ES':'Descripción','DE':'Beschreibung'},'Field4':{'FR':'DépensesDate','stringKey':34813,'text':'ExpenseDate','ES':'ExpenseDate','DE':'ExpenseDate'},'TaskID':{},'txtEndDate':{'FR':'EndDate (endDate)','stringKey':34812,'text':'EndDate','ES':'Enddate','DE':'Enddate'},'S_36099':{'text':'Time Sheet','DE':'Arbeitszeittabelle','stringKey':36099,'ES':'Hoja de tiempo','FR':'Feuille de temps'},'txtActualQty':{'FR':'ActualQty (en)','stringKey':34817,'text':'ActualQty','ES':'ActualQty','DE':'ActualQty'},'txtEndTime':{},'txtUserName':{'FR':'Champ17','stringKey':34815,'text':'Field17','ES':'Campo17','DE':'Feld17'},'txtStartDate':{'FR':'Startdate','stringKey':34816,'text':'StartDate','ES':'StartDate','DE':'Startdate'},'Field20':{'text':'ActualQty','stringKey':34817},'txtStartTime':{}}")
    End Sub
    ''' <summary>
    ''' The order in which these sections are added in InitializeComponent sets the print order:
    ''' report header, page header, day group header, detail, day group footer, page footer, report
    ''' footer. The report header and page footer have zero height.
    ''' </summary>
    Public WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Public WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Private WithEvents DayHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents DayFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing

    ''' <summary>
    ''' ReportFooter_Format declares a local DataView also named ds, which shadows this field inside
    ''' that handler.
    ''' </summary>
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
    Private Shape1 As GrapeCity.ActiveReports.SectionReportModel.Shape = Nothing
    Private Label1 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label2 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private txtStartDate As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtEndDate As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtUserName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Label12 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private ProjectLabel As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private TaskIDLabel As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label13 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label8 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Project As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TaskID As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field19 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtActualQty As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field22 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field20 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Field20 sums ActualHours per DayHeader group, while TextBox2 sums it over the whole report.
    ''' For example, rows of 2.5 and 1.5 hours on one day give a day footer of 4 hours, and that day
    ''' adds 4 to the footer total.
    ''' </summary>
    Private Line2 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing


    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(rptTimeSheetDateRange))
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter
        Me.byProject = New GrapeCity.ActiveReports.SectionReportModel.SubReport
        Me.lblSummary = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Line3 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.Line4 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.txtUserSignature = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Line5 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.txtApproverName = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label14 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.Line7 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
        Me.Project = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TaskID = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field19 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtActualQty = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field22 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtStartTime = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtEndTime = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
        Me.Shape1 = New GrapeCity.ActiveReports.SectionReportModel.Shape
        Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtStartDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtEndDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtUserName = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label12 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.ProjectLabel = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.TaskIDLabel = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label13 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label8 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
        Me.DayHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Me.Field4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.DayFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        Me.Field20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Line2 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.Label3 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Line6 = New GrapeCity.ActiveReports.SectionReportModel.Line
        CType(Me.lblSummary, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUserSignature, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtApproverName, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label14, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Project, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TaskID, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field19, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActualQty, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field22, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtStartTime, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEndTime, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label1, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label2, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtStartDate, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEndDate, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUserName, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label12, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProjectLabel, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TaskIDLabel, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label13, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label8, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label4, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field4, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field20, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label3, ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, ComponentModel.ISupportInitialize).BeginInit()
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.CanShrink = True
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.byProject, Me.lblSummary, Me.Line3, Me.Line4, Me.txtUserSignature, Me.Line5, Me.txtApproverName, Me.Label14, Me.TextBox2, Me.Line1, Me.Line7})
        Me.ReportFooter.Height = 1.208333!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'byProject
        '
        Me.byProject.CloseBorder = False
        Me.byProject.Height = 0.1875!
        Me.byProject.Left = 7.989!
        Me.byProject.Name = "byProject"
        Me.byProject.Report = Nothing
        Me.byProject.Top = 0.886!
        Me.byProject.Width = 3.21875!
        '
        'lblSummary
        '
        Me.lblSummary.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblSummary.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblSummary.Height = 0.1875!
        Me.lblSummary.Left = 7.989!
        Me.lblSummary.Name = "lblSummary"
        Me.lblSummary.Style = "background-color: Black; color: White; font-size: 8pt; font-weight: bold; text-a" & _
            "lign: center; vertical-align: middle; ddo-char-set: 1"
        Me.lblSummary.Text = "Summary by Project"
        Me.lblSummary.Top = 0.637!
        Me.lblSummary.Width = 3.218998!
        '
        'Line3
        '
        Me.Line3.Height = 0.0004998446!
        Me.Line3.Left = 0.08400073!
        Me.Line3.LineWeight = 1.0!
        Me.Line3.Name = "Line3"
        Me.Line3.Top = 0.6370001!
        Me.Line3.Width = 2.125!
        Me.Line3.X1 = 0.08400073!
        Me.Line3.X2 = 2.209001!
        Me.Line3.Y1 = 0.6374999!
        Me.Line3.Y2 = 0.6370001!
        '
        'Line4
        '
        Me.Line4.Height = 5.960464E-08!
        Me.Line4.Left = 2.407001!
        Me.Line4.LineWeight = 1.0!
        Me.Line4.Name = "Line4"
        Me.Line4.Top = 0.637!
        Me.Line4.Width = 1.031!
        Me.Line4.X1 = 2.407001!
        Me.Line4.X2 = 3.438001!
        Me.Line4.Y1 = 0.6370001!
        Me.Line4.Y2 = 0.637!
        '
        'txtUserSignature
        '
        Me.txtUserSignature.Height = 0.1875!
        Me.txtUserSignature.Left = 0.08400073!
        Me.txtUserSignature.Name = "txtUserSignature"
        Me.txtUserSignature.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtUserSignature.Text = "Field16"
        Me.txtUserSignature.Top = 0.6999999!
        Me.txtUserSignature.Width = 2.125!
        '
        'Line5
        '
        Me.Line5.Height = 0.001000047!
        Me.Line5.Left = 3.888!
        Me.Line5.LineWeight = 1.0!
        Me.Line5.Name = "Line5"
        Me.Line5.Top = 0.636!
        Me.Line5.Width = 2.271002!
        Me.Line5.X1 = 3.888!
        Me.Line5.X2 = 6.159002!
        Me.Line5.Y1 = 0.637!
        Me.Line5.Y2 = 0.636!
        '
        'txtApproverName
        '
        Me.txtApproverName.Height = 0.1875!
        Me.txtApproverName.Left = 3.888!
        Me.txtApproverName.Name = "txtApproverName"
        Me.txtApproverName.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtApproverName.Text = "Field16"
        Me.txtApproverName.Top = 0.6999999!
        Me.txtApproverName.Width = 2.271001!
        '
        'Label14
        '
        Me.Label14.Height = 0.1875!
        Me.Label14.HyperLink = Nothing
        Me.Label14.Left = 5.145!
        Me.Label14.Name = "Label14"
        Me.Label14.Style = "font-size: 8pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.Label14.Text = "Totals"
        Me.Label14.Top = 0.126!
        Me.Label14.Width = 0.8125!
        '
        'TextBox2
        '
        Me.TextBox2.DataField = "ActualHours"
        Me.TextBox2.Height = 0.1875!
        Me.TextBox2.Left = 6.11325!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.OutputFormat = resources.GetString("TextBox2.OutputFormat")
        Me.TextBox2.Style = "font-size: 8pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.TextBox2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TextBox2.Text = "ActualQty"
        Me.TextBox2.Top = 0.12575!
        Me.TextBox2.Width = 0.771!
        '
        'Line1
        '
        Me.Line1.Height = 0.003999963!
        Me.Line1.Left = 0.08400059!
        Me.Line1.LineWeight = 1.0!
        Me.Line1.Name = "Line1"
        Me.Line1.Top = 0.06600004!
        Me.Line1.Width = 11.124!
        Me.Line1.X1 = 0.08400059!
        Me.Line1.X2 = 11.208!
        Me.Line1.Y1 = 0.06600004!
        Me.Line1.Y2 = 0.07!
        '
        'Line7
        '
        Me.Line7.Height = 0.0!
        Me.Line7.Left = 6.346001!
        Me.Line7.LineWeight = 1.0!
        Me.Line7.Name = "Line7"
        Me.Line7.Top = 0.637!
        Me.Line7.Width = 1.1875!
        Me.Line7.X1 = 6.346001!
        Me.Line7.X2 = 7.533501!
        Me.Line7.Y1 = 0.637!
        Me.Line7.Y2 = 0.637!
        '
        'Detail
        '
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Project, Me.TaskID, Me.Field19, Me.txtActualQty, Me.Field22, Me.txtStartTime, Me.txtEndTime, Me.Line6})
        Me.Detail.Height = 0.2347918!
        Me.Detail.KeepTogether = True
        Me.Detail.Name = "Detail"
        '
        'Project
        '
        Me.Project.Height = 0.15625!
        Me.Project.Left = 0.105!
        Me.Project.Name = "Project"
        Me.Project.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.Project.Tag = "detail"
        Me.Project.Text = "Description"
        Me.Project.Top = 0.055!
        Me.Project.Width = 2.75!
        '
        'TaskID
        '
        Me.TaskID.Height = 0.15625!
        Me.TaskID.Left = 2.85475!
        Me.TaskID.Name = "TaskID"
        Me.TaskID.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
        Me.TaskID.Tag = "detail"
        Me.TaskID.Text = Nothing
        Me.TaskID.Top = 0.055!
        Me.TaskID.Width = 1.85225!
        '
        'Field19
        '
        Me.Field19.DataField = "ServiceDescription"
        Me.Field19.Height = 0.15625!
        Me.Field19.Left = 4.70675!
        Me.Field19.Name = "Field19"
        Me.Field19.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.Field19.Tag = "detail"
        Me.Field19.Text = "Description"
        Me.Field19.Top = 0.05400007!
        Me.Field19.Width = 1.396!
        '
        'txtActualQty
        '
        Me.txtActualQty.DataField = "ActualHours"
        Me.txtActualQty.Height = 0.15625!
        Me.txtActualQty.Left = 6.103!
        Me.txtActualQty.Name = "txtActualQty"
        Me.txtActualQty.OutputFormat = resources.GetString("txtActualQty.OutputFormat")
        Me.txtActualQty.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtActualQty.Tag = "detail"
        Me.txtActualQty.Text = "ActualQty"
        Me.txtActualQty.Top = 0.05500005!
        Me.txtActualQty.Width = 0.7709999!
        '
        'Field22
        '
        Me.Field22.CanShrink = True
        Me.Field22.DataField = "Comments"
        Me.Field22.Height = 0.15625!
        Me.Field22.Left = 6.884!
        Me.Field22.Name = "Field22"
        Me.Field22.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.Field22.Tag = "detail"
        Me.Field22.Text = "Comments"
        Me.Field22.Top = 0.05500001!
        Me.Field22.Width = 3.054001!
        '
        'txtStartTime
        '
        Me.txtStartTime.DataField = "StartTime"
        Me.txtStartTime.Height = 0.15625!
        Me.txtStartTime.Left = 9.937751!
        Me.txtStartTime.Name = "txtStartTime"
        Me.txtStartTime.OutputFormat = resources.GetString("txtStartTime.OutputFormat")
        Me.txtStartTime.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.txtStartTime.Tag = "detail"
        Me.txtStartTime.Text = Nothing
        Me.txtStartTime.Top = 0.05400001!
        Me.txtStartTime.Width = 0.65025!
        '
        'txtEndTime
        '
        Me.txtEndTime.DataField = "EndTime"
        Me.txtEndTime.Height = 0.15625!
        Me.txtEndTime.Left = 10.588!
        Me.txtEndTime.Name = "txtEndTime"
        Me.txtEndTime.OutputFormat = resources.GetString("txtEndTime.OutputFormat")
        Me.txtEndTime.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.txtEndTime.Tag = "detail"
        Me.txtEndTime.Text = Nothing
        Me.txtEndTime.Top = 0.054!
        Me.txtEndTime.Width = 0.5930002!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Shape1, Me.Label1, Me.Label2, Me.txtStartDate, Me.txtEndDate, Me.txtUserName, Me.Label12, Me.ProjectLabel, Me.TaskIDLabel, Me.Label13, Me.Label8, Me.Label4, Me.Label3})
        Me.PageHeader.Height = 0.937!
        Me.PageHeader.Name = "PageHeader"
        '
        'Shape1
        '
        Me.Shape1.Height = 0.5!
        Me.Shape1.Left = 8.781!
        Me.Shape1.Name = "Shape1"
        Me.Shape1.RoundingRadius = New GrapeCity.ActiveReports.Controls.CornersRadius(New System.Nullable(Of Single)(9.999999!))
        Me.Shape1.Tag = "aboveHeadingLine"
        Me.Shape1.Top = 0.0!
        Me.Shape1.Width = 2.4375!
        '
        'Label1
        '
        Me.Label1.Height = 0.19!
        Me.Label1.HyperLink = Nothing
        Me.Label1.Left = 8.928!
        Me.Label1.Name = "Label1"
        Me.Label1.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.Label1.Tag = "aboveHeadingLine"
        Me.Label1.Text = "Starting Date"
        Me.Label1.Top = 0.075!
        Me.Label1.Width = 1.4375!
        '
        'Label2
        '
        Me.Label2.Height = 0.1875!
        Me.Label2.HyperLink = Nothing
        Me.Label2.Left = 8.928!
        Me.Label2.Name = "Label2"
        Me.Label2.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.Label2.Tag = "aboveHeadingLine"
        Me.Label2.Text = "Ending Date"
        Me.Label2.Top = 0.262!
        Me.Label2.Width = 1.4375!
        '
        'txtStartDate
        '
        Me.txtStartDate.Height = 0.1875!
        Me.txtStartDate.Left = 10.365!
        Me.txtStartDate.Name = "txtStartDate"
        Me.txtStartDate.OutputFormat = resources.GetString("txtStartDate.OutputFormat")
        Me.txtStartDate.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtStartDate.Tag = "aboveHeadingLine"
        Me.txtStartDate.Text = "StartDate"
        Me.txtStartDate.Top = 0.075!
        Me.txtStartDate.Width = 0.78125!
        '
        'txtEndDate
        '
        Me.txtEndDate.Height = 0.1875!
        Me.txtEndDate.Left = 10.365!
        Me.txtEndDate.Name = "txtEndDate"
        Me.txtEndDate.OutputFormat = resources.GetString("txtEndDate.OutputFormat")
        Me.txtEndDate.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtEndDate.Tag = "aboveHeadingLine"
        Me.txtEndDate.Text = "EndDate"
        Me.txtEndDate.Top = 0.262!
        Me.txtEndDate.Width = 0.78125!
        '
        'txtUserName
        '
        Me.txtUserName.Height = 0.1875!
        Me.txtUserName.Left = 0.75!
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.Style = "font-weight: bold; ddo-char-set: 1"
        Me.txtUserName.Tag = "aboveHeadingLine"
        Me.txtUserName.Text = "Field17"
        Me.txtUserName.Top = 0.3125!
        Me.txtUserName.Width = 3.625!
        '
        'Label12
        '
        Me.Label12.Height = 0.1875!
        Me.Label12.HyperLink = Nothing
        Me.Label12.Left = 0.0625!
        Me.Label12.Name = "Label12"
        Me.Label12.Style = "font-weight: bold; ddo-char-set: 1"
        Me.Label12.Tag = "aboveHeadingLine"
        Me.Label12.Text = "Name:"
        Me.Label12.Top = 0.3125!
        Me.Label12.Width = 0.625!
        '
        'ProjectLabel
        '
        Me.ProjectLabel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.ProjectLabel.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.ProjectLabel.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.ProjectLabel.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.ProjectLabel.Height = 0.15625!
        Me.ProjectLabel.HyperLink = Nothing
        Me.ProjectLabel.Left = 0.074!
        Me.ProjectLabel.Name = "ProjectLabel"
        Me.ProjectLabel.Style = "color: Black; font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.ProjectLabel.Tag = "heading"
        Me.ProjectLabel.Text = " Project \ Campaign"
        Me.ProjectLabel.Top = 0.5625!
        Me.ProjectLabel.Width = 2.78125!
        '
        'TaskIDLabel
        '
        Me.TaskIDLabel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TaskIDLabel.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TaskIDLabel.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TaskIDLabel.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TaskIDLabel.Height = 0.15625!
        Me.TaskIDLabel.HyperLink = Nothing
        Me.TaskIDLabel.Left = 2.855!
        Me.TaskIDLabel.Name = "TaskIDLabel"
        Me.TaskIDLabel.Style = "color: Black; font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.TaskIDLabel.Tag = "heading"
        Me.TaskIDLabel.Text = "Task"
        Me.TaskIDLabel.Top = 0.5625!
        Me.TaskIDLabel.Width = 1.85225!
        '
        'Label13
        '
        Me.Label13.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label13.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label13.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label13.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label13.Height = 0.15625!
        Me.Label13.HyperLink = Nothing
        Me.Label13.Left = 4.707!
        Me.Label13.Name = "Label13"
        Me.Label13.Style = "color: Black; font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.Label13.Tag = "heading"
        Me.Label13.Text = " Service"
        Me.Label13.Top = 0.561!
        Me.Label13.Width = 1.396!
        '
        'Label8
        '
        Me.Label8.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label8.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label8.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label8.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label8.Height = 0.15625!
        Me.Label8.HyperLink = Nothing
        Me.Label8.Left = 6.103!
        Me.Label8.Name = "Label8"
        Me.Label8.Style = "color: Black; font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.Label8.Tag = "heading"
        Me.Label8.Text = "Hours "
        Me.Label8.Top = 0.562!
        Me.Label8.Width = 0.7709999!
        '
        'Label4
        '
        Me.Label4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label4.Height = 0.15625!
        Me.Label4.HyperLink = Nothing
        Me.Label4.Left = 9.938001!
        Me.Label4.Name = "Label4"
        Me.Label4.Style = "color: Black; font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.Label4.Tag = "heading"
        Me.Label4.Text = "Times"
        Me.Label4.Top = 0.56!
        Me.Label4.Width = 1.280001!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'DayHeader
        '
        Me.DayHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field4})
        Me.DayHeader.DataField = "WorkDate"
        Me.DayHeader.Height = 0.3125!
        Me.DayHeader.KeepTogether = True
        Me.DayHeader.Name = "DayHeader"
        '
        'Field4
        '
        Me.Field4.DataField = "WorkDate"
        Me.Field4.Height = 0.15625!
        Me.Field4.Left = 0.094!
        Me.Field4.Name = "Field4"
        Me.Field4.OutputFormat = resources.GetString("Field4.OutputFormat")
        Me.Field4.Style = "font-size: 8pt; font-weight: bold; text-align: left; ddo-char-set: 1"
        Me.Field4.Tag = "detail"
        Me.Field4.Text = "ExpenseDate"
        Me.Field4.Top = 0.103!
        Me.Field4.Width = 2.761!
        '
        'DayFooter
        '
        Me.DayFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field20, Me.Line2})
        Me.DayFooter.Height = 0.4791667!
        Me.DayFooter.KeepTogether = True
        Me.DayFooter.Name = "DayFooter"
        '
        'Field20
        '
        Me.Field20.DataField = "ActualHours"
        Me.Field20.Height = 0.1875!
        Me.Field20.Left = 6.10325!
        Me.Field20.Name = "Field20"
        Me.Field20.OutputFormat = resources.GetString("Field20.OutputFormat")
        Me.Field20.Style = "font-size: 8pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.Field20.SummaryGroup = "DayHeader"
        Me.Field20.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Field20.Text = "ActualQty"
        Me.Field20.Top = 0.09375004!
        Me.Field20.Width = 0.7709999!
        '
        'Line2
        '
        Me.Line2.Height = 0.004000001!
        Me.Line2.Left = 0.094!
        Me.Line2.LineWeight = 1.0!
        Me.Line2.Name = "Line2"
        Me.Line2.Top = 0.05!
        Me.Line2.Width = 11.124!
        Me.Line2.X1 = 0.094!
        Me.Line2.X2 = 11.218!
        Me.Line2.Y1 = 0.05!
        Me.Line2.Y2 = 0.054!
        '
        'Label3
        '
        Me.Label3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label3.Height = 0.15625!
        Me.Label3.HyperLink = Nothing
        Me.Label3.Left = 6.874001!
        Me.Label3.Name = "Label3"
        Me.Label3.Style = "color: Black; font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.Label3.Tag = "heading"
        Me.Label3.Text = "Comments"
        Me.Label3.Top = 0.562!
        Me.Label3.Width = 3.064!
        '
        'Line6
        '
        Me.Line6.Height = 0.001000002!
        Me.Line6.Left = 0.062!
        Me.Line6.LineColor = System.Drawing.Color.LightGray
        Me.Line6.LineWeight = 1.0!
        Me.Line6.Name = "Line6"
        Me.Line6.Top = 0.02!
        Me.Line6.Width = 11.124!
        Me.Line6.X1 = 0.062!
        Me.Line6.X2 = 11.186!
        Me.Line6.Y1 = 0.021!
        Me.Line6.Y2 = 0.02!
        '
        'rptTimeSheetDateRange
        '
        Me.MasterReport = False
        OleDBDataSource1.ConnectionString = ""
        OleDBDataSource1.SQL = ""
        Me.DataSource = OleDBDataSource1
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 11.29133!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.DayHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.DayFooter)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-si" & _
                    "ze: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; fo" & _
                    "nt-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-si" & _
                    "ze: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.lblSummary, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUserSignature, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtApproverName, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label14, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Project, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TaskID, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field19, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActualQty, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field22, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStartTime, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEndTime, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label1, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label2, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStartDate, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEndDate, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUserName, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label12, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProjectLabel, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TaskIDLabel, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label13, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label8, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label4, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field4, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field20, ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label3, ComponentModel.ISupportInitialize).EndInit()
        CType(Me, ComponentModel.ISupportInitialize).EndInit()

    End Sub

    ''' <summary>
    ''' Runs once per data row before it prints. The Project and TaskID boxes have no DataField, so
    ''' their text exists only through this handler.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Detail.Format
        ' Builds "number - name" for the project. A campaign, when present, goes on a second,
        ' indented line under the project.
        Project.Text = Trim(OverrideNull(Me.Fields.Item("ProjectNumber").Value)) + " - " + Trim(OverrideNull(Me.Fields.Item("ProjectName").Value))
        ' An empty CampaignID leaves the project line alone, so no stray " \ " separator is
        ' printed.
        If OverrideNull(Me.Fields.Item("CampaignID").Value) <> "" Then
            ' For example, ProjectNumber "P1", ProjectName "Build", CampaignID "C7" and
            ' CampaignName "Launch" give "P1 - Build \", then a line break, then the indented "C7
            ' - Launch".
            Project.Text += " \ " & vbCrLf & "          " + Trim(OverrideNull(Me.Fields.Item("CampaignID").Value)) + " - " + Trim(OverrideNull(Me.Fields.Item("CampaignName").Value))
        End If
        ' The task has no empty check, so a row with neither TaskID nor TaskName prints " - ".
        TaskID.Text = Trim(OverrideNull(Me.Fields.Item("TaskID").Value)) + " - " + Trim(OverrideNull(Me.Fields.Item("TaskName").Value))

        ' A missing start or end time prints blank instead of being passed to the time formatter.
        If OverrideNull(Me.Fields.Item("StartTime").Value) <> "" Then
            ' The raw field value is passed to FormatTime, not the OverrideNull result used in the
            ' test above.
            txtStartTime.Text = m.FormatTime(Me.Fields.Item("StartTime").Value, culture)
        Else
            txtStartTime.Text = ""
        End If
        If OverrideNull(Me.Fields.Item("EndTime").Value) <> "" Then
            txtEndTime.Text = m.FormatTime(Me.Fields.Item("EndTime").Value, culture)
        Else
            txtEndTime.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Runs at the top of every page, so the name, approver and SystemID always reflect the row
    ''' current at that page break.
    ''' </summary>
    Private Sub PageHeader_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PageHeader.Format
        ' Reads the name from the current record. The header on each page shows whichever row is
        ' current when that page starts.
        txtUserName.Text = Me.Fields.Item("FirstName").Value & " " & Me.Fields.Item("LastName").Value
        ' The signature name is copied before the SystemID suffix is added, so the signature line
        ' never shows the SystemID.
        txtUserSignature.Text = txtUserName.Text
        ' A missing approver name gives a single space, so the approver line stays blank.
        txtApproverName.Text = OverrideBlank(Me.Fields.Item("ApprFirstName").Value, "") & " " & OverrideBlank(Me.Fields.Item("ApprLastName").Value, "")

        ' The SystemID is appended in parentheses only when it is non-empty, for example "Jane Doe
        ' ( 42 ) ".
        If Len(OverrideBlank(Me.Fields.Item("SystemID").Value, "")) > 0 Then
            ' The suffix is added only after txtUserSignature has copied the plain name.
            txtUserName.Text = txtUserName.Text & " ( " & OverrideBlank(Me.Fields.Item("SystemID").Value, "") & " ) "
        End If

        ' The header dates come from the report's fields, not the data. If they are left unset
        ' they show the default Date.
        txtStartDate.Value = startDate
        txtEndDate.Value = endDate
    End Sub


    Private Sub rptTimeSheet_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        ' ReportStart fires once before any section formats, so the localized "Time Sheet" title
        ' is applied to the layout before the first page header prints.
        Me.setLayout(Me, localize("|36099|Time Sheet|"), 1, "", 1, Nothing, "")
    End Sub

    ''' <summary>
    ''' The day subtotal comes from Field20's SummaryType and SummaryGroup settings, not from this
    ''' handler.
    ''' </summary>
    Private Sub DayFooter_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DayFooter.Format
    End Sub

    ''' <summary>
    ''' Runs when the report footer prints and issues its own stored-procedure call, independent of
    ''' the report's data source.
    ''' </summary>
    Private Sub ReportFooter_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReportFooter.Format
        Dim da As DAL = New DAL()
        Dim ds As DataView
        Dim projSummary As rptTimeSheet_ProjectSummary = New rptTimeSheet_ProjectSummary()
        da.RemoveParameters(False)
        ' No time-sheet key is sent, so the summary is requested only by user and date range,
        ' matching the rows this report covers.
        da.AddParameter("@TimeSheetKey", DBNull.Value, 0, 0)
        da.AddParameter("@UserKey", userKey, 0, 0)
        da.AddParameter("@StartDate", startDate, 0, 0)
        da.AddParameter("@EndDate", endDate, 0, 0)
        ds = da.ExecuteDataView("sptTimeSheetProjectSummary")
        ' When the query returns no data the subreport is hidden, but the "Summary by Project"
        ' heading still prints.
        If da.Populated Then
            ' The returned DataView becomes the data source of a fresh
            ' rptTimeSheet_ProjectSummary, which is then attached to the byProject subreport
            ' control.
            projSummary.DataSource = ds
            byProject.Report = projSummary
            byProject.Visible = True
        Else
            byProject.Visible = False
        End If
    End Sub
End Class
End Namespace
