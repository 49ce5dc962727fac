' Prints time sheets as a landscape section report, one per TimeSheetKey. Each sheet has a page
' header with the person's name, date range and column headings, one detail row per time entry
' with a comment line beneath it, and a group footer with totals, signature lines and two summary
' subreports. The caller sets bViewRate and showSummary before the run, and the Format handlers
' read them to hide the rate and amount columns or the summary band. For each group, the header
' handler fills in the names, the detail handler builds the project, task and time texts, and the
' footer handler runs two summary queries keyed by the current TimeSheetKey and attaches new
' subreport instances. The OleDB data source created in InitializeComponent has an empty
' connection string and empty SQL.
Imports GrapeCity.ActiveReports
Imports System.ComponentModel
Namespace Reports.StandardReports
Partial Public Class rptTimeSheet
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase
    ''' <summary>
    ''' Caller sets this before the report runs. When False, the rate and total columns, their
    ''' headings and the amount total are hidden.
    ''' </summary>
    Public bViewRate As Boolean = False
    ''' <summary>
    ''' When False, the footer hides the summary band and runs neither summary query.
    ''' </summary>
    Public showSummary As Boolean = True

    ''' <summary>
    ''' Sections are declared WithEvents so that the Handles clauses below can bind to each
    ''' section's Format event.
    ''' </summary>
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Private WithEvents TimeSheetKeyHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents TimeSheetKeyFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
    Private Shape1 As GrapeCity.ActiveReports.SectionReportModel.Shape = Nothing
    Private Label1 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label2 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Field2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Sits in the page header but is filled in by TimeSheetKeyHeader_Format, which adds the
    ''' SystemID when one is present.
    ''' </summary>
    Private txtUserName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Label12 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label3 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private ProjectLabel As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private TaskIDLabel As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label13 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label8 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label9 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label10 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label20 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private WithEvents Label4 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Field4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Neither Project nor TaskID has a DataField. Their text is built in Detail_Format from
    ''' several fields.
    ''' </summary>
    Private Project As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TaskID As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field19 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Hours for the entry. Field20 in the footer sums the same ActualHours field for the whole
    ''' group.
    ''' </summary>
    Private txtActualQty As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Field10 (ActualRate) and Field11 (TotalAmount) are the two detail columns that bViewRate
    ''' hides.
    ''' </summary>
    Private Field10 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field11 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Bound to Comments. It sits on a second line (Top 0.2) across almost the full width, and
    ''' CanShrink lets the row close up when a row has no comment.
    ''' </summary>
    Private Field22 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field23 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' The grouping key is bound here but never shown. It sits under the hours column at Top
    ''' 0.15625.
    ''' </summary>
    Private TimeSheetKey As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Both controls are bound to StartTime and EndTime, but Detail_Format overwrites their Text on
    ''' every row with a culture-formatted time or a blank.
    ''' </summary>
    Private WithEvents txtStartTime As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtEndTime As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Both totals are subtotals over the TimeSheetKeyHeader group, so they restart with each time
    ''' sheet.
    ''' </summary>
    Private Field20 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field21 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Line2 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
    Private Line3 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
    Private Line4 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
    ''' <summary>
    ''' Holds the person's name without the SystemID. txtApproverName holds the approver's name.
    ''' Both print under the signature lines.
    ''' </summary>
    Private txtUserSignature As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Label14 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Line5 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
    Private Line6 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
    Private txtApproverName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Report stays Nothing until the footer handler attaches a new summary report for the current
    ''' time sheet.
    ''' </summary>
    Private ByDay As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
    Private ByProject As GrapeCity.ActiveReports.SectionReportModel.SubReport = Nothing
    ''' <summary>
    ''' The dark heading band above the ByDay and ByProject subreports. It is hidden together with
    ''' them when showSummary is False.
    ''' </summary>
    Private lblSummary As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

    ''' <summary>
    ''' InitializeComponent creates and names every control before loadLanguage receives the table
    ''' keyed by those names.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Each entry is keyed by control name and gives a string key and translations. Renaming a
        ' control breaks its entry. S_36098 is the title key that ReportStart looks up.
        loadLanguage("{'Field22':{'FR':'Commentaires','stringKey':34800,'text':'Comments','ES':'Comentarios','DE':'Kommentare'},'Field23':{'FR':'ActualQty (en)','stringKey':34801,'text':'ActualQty','ES':'ActualQty','DE':'ActualQty'},'Project':{'FR':'Description','stringKey':34802,'text':'Description','ES':'Descripción','DE':'Beschreibung'},'Field19':{'text':'Description','stringKey':34802},'Field4':{'FR':'DépensesDate','stringKey':34804,'text':'ExpenseDate','ES':'ExpenseDate','DE':'ExpenseDate'},'TaskID':{},'S_36098':{'text':'Time Sheet','DE':'Arbeitszeittabelle','stringKey':36098,'ES':'Hoja de tiempo','FR':'Feuille de temps'},'Field11':{'FR':'ActualCost (en)','stringKey':34805,'text':'ActualCost','ES':'ActualCost','DE':'ActualCost'},'Field10':{'FR':'UnitCost (en)','stringKey':34806,'text':'UnitCost','ES':'UnitCost','DE':'UnitCost'},'txtApproverName':{'FR':'Champ16','stringKey':34807,'text':'Field16','ES':'Campo16','DE':'Feld16'},'txtActualQty':{'FR':'ActualQty (en)','stringKey':34801,'text':'ActualQty','ES':'ActualQty','DE':'ActualQty'},'txtUserSignature':{'text':'Field16','stringKey':34807},'txtEndTime':{},'txtUserName':{'FR':'Champ17','stringKey':34808,'text':'Field17','ES':'Campo17','DE':'Feld17'},'Field2':{'FR':'Startdate','stringKey':34809,'text':'StartDate','ES':'StartDate','DE':'Startdate'},'lblSummary':{'FR':'Résumé du temps','stringKey':34803,'text':'Time Summary','ES':'Resumen de tiempo','DE':'Zeitzusammenfassung'},'Field3':{'FR':'EndDate (endDate)','stringKey':34810,'text':'EndDate','ES':'Enddate','DE':'Enddate'},'TimeSheetKey':{'FR':'TimeSheetKey (en)','stringKey':34811,'text':'TimeSheetKey','ES':'TimeSheetKey','DE':'TimeSheetKey'},'Field21':{'text':'ActualCost','stringKey':34805},'Field20':{'text':'ActualQty','stringKey':34801},'txtStartTime':{}}")
    End Sub

    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptTimeSheet))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.Field4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Project = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TaskID = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field19 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtActualQty = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field22 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field23 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TimeSheetKey = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtStartTime = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEndTime = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Shape1 = New GrapeCity.ActiveReports.SectionReportModel.Shape()
        Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUserName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label12 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.ProjectLabel = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.TaskIDLabel = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label13 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label8 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label9 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label10 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label20 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.TimeSheetKeyHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.TimeSheetKeyFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.Field20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field21 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line2 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.Line3 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.Line4 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.txtUserSignature = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label14 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Line5 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.Line6 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.txtApproverName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ByDay = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.ByProject = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.lblSummary = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.Field4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Project, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TaskID, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActualQty, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field22, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field23, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TimeSheetKey, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtStartTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEndTime, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUserName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProjectLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TaskIDLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field21, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUserSignature, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtApproverName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field4, Me.Project, Me.TaskID, Me.Field19, Me.txtActualQty, Me.Field10, Me.Field11, Me.Field22, Me.Field23, Me.TimeSheetKey, Me.txtStartTime, Me.txtEndTime})
        Me.Detail.Height = 0.39625!
        Me.Detail.KeepTogether = True
        Me.Detail.Name = "Detail"
        '
        'Field4
        '
        Me.Field4.DataField = "WorkDate"
        Me.Field4.Height = 0.15625!
        Me.Field4.Left = 0!
        Me.Field4.Name = "Field4"
        Me.Field4.OutputFormat = resources.GetString("Field4.OutputFormat")
        Me.Field4.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.Field4.Tag = "detail"
        Me.Field4.Text = "ExpenseDate"
        Me.Field4.Top = 0!
        Me.Field4.Width = 0.875!
        '
        'Project
        '
        Me.Project.Height = 0.15625!
        Me.Project.Left = 0.90625!
        Me.Project.Name = "Project"
        Me.Project.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.Project.Tag = "detail"
        Me.Project.Text = "Description"
        Me.Project.Top = 0!
        Me.Project.Width = 2.75!
        '
        'TaskID
        '
        Me.TaskID.Height = 0.15625!
        Me.TaskID.Left = 3.71875!
        Me.TaskID.Name = "TaskID"
        Me.TaskID.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
        Me.TaskID.Tag = "detail"
        Me.TaskID.Text = Nothing
        Me.TaskID.Top = 0!
        Me.TaskID.Width = 1.78125!
        '
        'Field19
        '
        Me.Field19.DataField = "ServiceDescription"
        Me.Field19.Height = 0.15625!
        Me.Field19.Left = 5.53125!
        Me.Field19.Name = "Field19"
        Me.Field19.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.Field19.Tag = "detail"
        Me.Field19.Text = "Description"
        Me.Field19.Top = 0!
        Me.Field19.Width = 1.625!
        '
        'txtActualQty
        '
        Me.txtActualQty.DataField = "ActualHours"
        Me.txtActualQty.Height = 0.15625!
        Me.txtActualQty.Left = 7.65625!
        Me.txtActualQty.Name = "txtActualQty"
        Me.txtActualQty.OutputFormat = resources.GetString("txtActualQty.OutputFormat")
        Me.txtActualQty.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtActualQty.Tag = "detail"
        Me.txtActualQty.Text = "ActualQty"
        Me.txtActualQty.Top = 0!
        Me.txtActualQty.Width = 0.625!
        '
        'Field10
        '
        Me.Field10.DataField = "ActualRate"
        Me.Field10.Height = 0.15625!
        Me.Field10.Left = 9.530001!
        Me.Field10.Name = "Field10"
        Me.Field10.OutputFormat = resources.GetString("Field10.OutputFormat")
        Me.Field10.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.Field10.Tag = "detail"
        Me.Field10.Text = "UnitCost"
        Me.Field10.Top = 0!
        Me.Field10.Width = 0.8125!
        '
        'Field11
        '
        Me.Field11.DataField = "TotalAmount"
        Me.Field11.Height = 0.15625!
        Me.Field11.Left = 10.343!
        Me.Field11.Name = "Field11"
        Me.Field11.OutputFormat = resources.GetString("Field11.OutputFormat")
        Me.Field11.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.Field11.Tag = "detail"
        Me.Field11.Text = "ActualCost"
        Me.Field11.Top = 0!
        Me.Field11.Width = 0.875!
        '
        'Field22
        '
        Me.Field22.CanShrink = True
        Me.Field22.DataField = "Comments"
        Me.Field22.Height = 0.15625!
        Me.Field22.Left = 1.157!
        Me.Field22.Name = "Field22"
        Me.Field22.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.Field22.Tag = "detail"
        Me.Field22.Text = "Comments"
        Me.Field22.Top = 0.2!
        Me.Field22.Width = 10.061!
        '
        'Field23
        '
        Me.Field23.DataField = "RateLevel"
        Me.Field23.Height = 0.15625!
        Me.Field23.Left = 7.1875!
        Me.Field23.Name = "Field23"
        Me.Field23.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.Field23.Tag = "detail"
        Me.Field23.Text = "ActualQty"
        Me.Field23.Top = 0!
        Me.Field23.Width = 0.4375!
        '
        'TimeSheetKey
        '
        Me.TimeSheetKey.DataField = "TimeSheetKey"
        Me.TimeSheetKey.Height = 0.15625!
        Me.TimeSheetKey.Left = 7.65625!
        Me.TimeSheetKey.Name = "TimeSheetKey"
        Me.TimeSheetKey.OutputFormat = resources.GetString("TimeSheetKey.OutputFormat")
        Me.TimeSheetKey.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.TimeSheetKey.Tag = "detail"
        Me.TimeSheetKey.Text = "TimeSheetKey"
        Me.TimeSheetKey.Top = 0.15625!
        Me.TimeSheetKey.Visible = False
        Me.TimeSheetKey.Width = 0.625!
        '
        'txtStartTime
        '
        Me.txtStartTime.DataField = "StartTime"
        Me.txtStartTime.Height = 0.15625!
        Me.txtStartTime.Left = 8.281!
        Me.txtStartTime.Name = "txtStartTime"
        Me.txtStartTime.OutputFormat = resources.GetString("txtStartTime.OutputFormat")
        Me.txtStartTime.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.txtStartTime.Tag = "detail"
        Me.txtStartTime.Text = Nothing
        Me.txtStartTime.Top = 0!
        Me.txtStartTime.Width = 0.6470001!
        '
        'txtEndTime
        '
        Me.txtEndTime.DataField = "EndTime"
        Me.txtEndTime.Height = 0.15625!
        Me.txtEndTime.Left = 8.928!
        Me.txtEndTime.Name = "txtEndTime"
        Me.txtEndTime.OutputFormat = resources.GetString("txtEndTime.OutputFormat")
        Me.txtEndTime.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.txtEndTime.Tag = "detail"
        Me.txtEndTime.Text = Nothing
        Me.txtEndTime.Top = 0!
        Me.txtEndTime.Width = 0.5930002!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Shape1, Me.Label1, Me.Label2, Me.Field2, Me.Field3, Me.txtUserName, Me.Label12, Me.Label3, Me.ProjectLabel, Me.TaskIDLabel, Me.Label13, Me.Label8, Me.Label9, Me.Label10, Me.Label20, Me.Label4})
        Me.PageHeader.Height = 0.7708333!
        Me.PageHeader.Name = "PageHeader"
        '
        'Shape1
        '
        Me.Shape1.Height = 0.5!
        Me.Shape1.Left = 8.781!
        Me.Shape1.Name = "Shape1"
        Me.Shape1.RoundingRadius = New GrapeCity.ActiveReports.Controls.CornersRadius(CType(9.999999!, Single))
        Me.Shape1.Tag = "aboveHeadingLine"
        Me.Shape1.Top = 0!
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
        'Field2
        '
        Me.Field2.DataField = "StartDate"
        Me.Field2.Height = 0.1875!
        Me.Field2.Left = 10.365!
        Me.Field2.Name = "Field2"
        Me.Field2.OutputFormat = resources.GetString("Field2.OutputFormat")
        Me.Field2.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.Field2.Tag = "aboveHeadingLine"
        Me.Field2.Text = "StartDate"
        Me.Field2.Top = 0.075!
        Me.Field2.Width = 0.78125!
        '
        'Field3
        '
        Me.Field3.DataField = "EndDate"
        Me.Field3.Height = 0.1875!
        Me.Field3.Left = 10.365!
        Me.Field3.Name = "Field3"
        Me.Field3.OutputFormat = resources.GetString("Field3.OutputFormat")
        Me.Field3.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.Field3.Tag = "aboveHeadingLine"
        Me.Field3.Text = "EndDate"
        Me.Field3.Top = 0.262!
        Me.Field3.Width = 0.78125!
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
        'Label3
        '
        Me.Label3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label3.Height = 0.15625!
        Me.Label3.HyperLink = Nothing
        Me.Label3.Left = 0.0625!
        Me.Label3.Name = "Label3"
        Me.Label3.Style = "color: Black; font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.Label3.Tag = "heading"
        Me.Label3.Text = "Work Date"
        Me.Label3.Top = 0.5625!
        Me.Label3.Width = 0.78125!
        '
        'ProjectLabel
        '
        Me.ProjectLabel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.ProjectLabel.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.ProjectLabel.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.ProjectLabel.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.ProjectLabel.Height = 0.15625!
        Me.ProjectLabel.HyperLink = Nothing
        Me.ProjectLabel.Left = 0.875!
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
        Me.TaskIDLabel.Left = 3.6875!
        Me.TaskIDLabel.Name = "TaskIDLabel"
        Me.TaskIDLabel.Style = "color: Black; font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.TaskIDLabel.Tag = "heading"
        Me.TaskIDLabel.Text = "Task"
        Me.TaskIDLabel.Top = 0.5625!
        Me.TaskIDLabel.Width = 1.8125!
        '
        'Label13
        '
        Me.Label13.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label13.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label13.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label13.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label13.Height = 0.15625!
        Me.Label13.HyperLink = Nothing
        Me.Label13.Left = 5.53125!
        Me.Label13.Name = "Label13"
        Me.Label13.Style = "color: Black; font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.Label13.Tag = "heading"
        Me.Label13.Text = " Service"
        Me.Label13.Top = 0.5625!
        Me.Label13.Width = 1.625!
        '
        'Label8
        '
        Me.Label8.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label8.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label8.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label8.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label8.Height = 0.15625!
        Me.Label8.HyperLink = Nothing
        Me.Label8.Left = 7.625!
        Me.Label8.Name = "Label8"
        Me.Label8.Style = "color: Black; font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.Label8.Tag = "heading"
        Me.Label8.Text = "Hours "
        Me.Label8.Top = 0.5625!
        Me.Label8.Width = 0.625!
        '
        'Label9
        '
        Me.Label9.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label9.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label9.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label9.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label9.Height = 0.15625!
        Me.Label9.HyperLink = Nothing
        Me.Label9.Left = 9.530001!
        Me.Label9.Name = "Label9"
        Me.Label9.Style = "color: Black; font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.Label9.Tag = "heading"
        Me.Label9.Text = "Rate "
        Me.Label9.Top = 0.562!
        Me.Label9.Width = 0.8125!
        '
        'Label10
        '
        Me.Label10.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label10.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label10.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label10.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label10.Height = 0.15625!
        Me.Label10.HyperLink = Nothing
        Me.Label10.Left = 10.343!
        Me.Label10.Name = "Label10"
        Me.Label10.Style = "color: Black; font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.Label10.Tag = "heading"
        Me.Label10.Text = "Total "
        Me.Label10.Top = 0.562!
        Me.Label10.Width = 0.875!
        '
        'Label20
        '
        Me.Label20.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label20.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label20.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label20.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label20.Height = 0.15625!
        Me.Label20.HyperLink = Nothing
        Me.Label20.Left = 7.1875!
        Me.Label20.Name = "Label20"
        Me.Label20.Style = "color: Black; font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.Label20.Tag = "heading"
        Me.Label20.Text = "Level"
        Me.Label20.Top = 0.5625!
        Me.Label20.Width = 0.46875!
        '
        'Label4
        '
        Me.Label4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label4.Height = 0.15625!
        Me.Label4.HyperLink = Nothing
        Me.Label4.Left = 8.25!
        Me.Label4.Name = "Label4"
        Me.Label4.Style = "color: Black; font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.Label4.Tag = "heading"
        Me.Label4.Text = "Times"
        Me.Label4.Top = 0.562!
        Me.Label4.Width = 1.280001!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.01041667!
        Me.PageFooter.Name = "PageFooter"
        '
        'TimeSheetKeyHeader
        '
        Me.TimeSheetKeyHeader.DataField = "TimeSheetKey"
        Me.TimeSheetKeyHeader.Height = 0.0!
        Me.TimeSheetKeyHeader.KeepTogether = True
        Me.TimeSheetKeyHeader.Name = "TimeSheetKeyHeader"
        '
        'TimeSheetKeyFooter
        '
        Me.TimeSheetKeyFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field20, Me.Field21, Me.Line2, Me.Line3, Me.Line4, Me.txtUserSignature, Me.Label14, Me.Line5, Me.Line6, Me.txtApproverName, Me.ByDay, Me.ByProject, Me.lblSummary})
        Me.TimeSheetKeyFooter.Height = 1.34375!
        Me.TimeSheetKeyFooter.KeepTogether = True
        Me.TimeSheetKeyFooter.Name = "TimeSheetKeyFooter"
        Me.TimeSheetKeyFooter.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
        '
        'Field20
        '
        Me.Field20.DataField = "ActualHours"
        Me.Field20.Height = 0.1875!
        Me.Field20.Left = 7.53125!
        Me.Field20.Name = "Field20"
        Me.Field20.OutputFormat = resources.GetString("Field20.OutputFormat")
        Me.Field20.Style = "font-size: 8pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.Field20.SummaryGroup = "TimeSheetKeyHeader"
        Me.Field20.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Field20.Text = "ActualQty"
        Me.Field20.Top = 0.09375!
        Me.Field20.Width = 0.75!
        '
        'Field21
        '
        Me.Field21.DataField = "TotalAmount"
        Me.Field21.Height = 0.1875!
        Me.Field21.Left = 10.031!
        Me.Field21.Name = "Field21"
        Me.Field21.OutputFormat = resources.GetString("Field21.OutputFormat")
        Me.Field21.Style = "font-size: 8pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.Field21.SummaryGroup = "TimeSheetKeyHeader"
        Me.Field21.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Field21.Text = "ActualCost"
        Me.Field21.Top = 0.094!
        Me.Field21.Width = 1.1875!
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
        'Line3
        '
        Me.Line3.Height = 0.0!
        Me.Line3.Left = 0.09375!
        Me.Line3.LineWeight = 1.0!
        Me.Line3.Name = "Line3"
        Me.Line3.Top = 1.03125!
        Me.Line3.Width = 3.0!
        Me.Line3.X1 = 0.09375!
        Me.Line3.X2 = 3.09375!
        Me.Line3.Y1 = 1.03125!
        Me.Line3.Y2 = 1.03125!
        '
        'Line4
        '
        Me.Line4.Height = 0.0!
        Me.Line4.Left = 3.28125!
        Me.Line4.LineWeight = 1.0!
        Me.Line4.Name = "Line4"
        Me.Line4.Top = 1.03125!
        Me.Line4.Width = 1.1875!
        Me.Line4.X1 = 3.28125!
        Me.Line4.X2 = 4.46875!
        Me.Line4.Y1 = 1.03125!
        Me.Line4.Y2 = 1.03125!
        '
        'txtUserSignature
        '
        Me.txtUserSignature.Height = 0.1875!
        Me.txtUserSignature.Left = 0.09375!
        Me.txtUserSignature.Name = "txtUserSignature"
        Me.txtUserSignature.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtUserSignature.Text = "Field16"
        Me.txtUserSignature.Top = 1.09375!
        Me.txtUserSignature.Width = 3.0!
        '
        'Label14
        '
        Me.Label14.Height = 0.1875!
        Me.Label14.HyperLink = Nothing
        Me.Label14.Left = 6.6875!
        Me.Label14.Name = "Label14"
        Me.Label14.Style = "font-size: 8pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.Label14.Text = "Totals"
        Me.Label14.Top = 0.09375!
        Me.Label14.Width = 0.8125!
        '
        'Line5
        '
        Me.Line5.Height = 0.0!
        Me.Line5.Left = 4.75!
        Me.Line5.LineWeight = 1.0!
        Me.Line5.Name = "Line5"
        Me.Line5.Top = 1.03125!
        Me.Line5.Width = 3.0!
        Me.Line5.X1 = 4.75!
        Me.Line5.X2 = 7.75!
        Me.Line5.Y1 = 1.03125!
        Me.Line5.Y2 = 1.03125!
        '
        'Line6
        '
        Me.Line6.Height = 0.0!
        Me.Line6.Left = 7.9375!
        Me.Line6.LineWeight = 1.0!
        Me.Line6.Name = "Line6"
        Me.Line6.Top = 1.03125!
        Me.Line6.Width = 1.1875!
        Me.Line6.X1 = 7.9375!
        Me.Line6.X2 = 9.125!
        Me.Line6.Y1 = 1.03125!
        Me.Line6.Y2 = 1.03125!
        '
        'txtApproverName
        '
        Me.txtApproverName.Height = 0.1875!
        Me.txtApproverName.Left = 4.75!
        Me.txtApproverName.Name = "txtApproverName"
        Me.txtApproverName.Style = "font-size: 8pt; ddo-char-set: 1"
        Me.txtApproverName.Text = "Field16"
        Me.txtApproverName.Top = 1.09375!
        Me.txtApproverName.Width = 3.0!
        '
        'ByDay
        '
        Me.ByDay.CloseBorder = False
        Me.ByDay.Height = 0.1875!
        Me.ByDay.Left = 0.03125!
        Me.ByDay.Name = "ByDay"
        Me.ByDay.Report = Nothing
        Me.ByDay.Top = 0.46875!
        Me.ByDay.Width = 1.5625!
        '
        'ByProject
        '
        Me.ByProject.CloseBorder = False
        Me.ByProject.Height = 0.1875!
        Me.ByProject.Left = 1.65625!
        Me.ByProject.Name = "ByProject"
        Me.ByProject.Report = Nothing
        Me.ByProject.Top = 0.46875!
        Me.ByProject.Width = 3.21875!
        '
        'lblSummary
        '
        Me.lblSummary.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblSummary.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblSummary.Height = 0.1875!
        Me.lblSummary.Left = 0.03125!
        Me.lblSummary.Name = "lblSummary"
        Me.lblSummary.Style = "background-color: Black; color: White; font-size: 8pt; font-weight: bold; text-a" &
    "lign: center; vertical-align: middle; ddo-char-set: 1"
        Me.lblSummary.Text = "Time Summary"
        Me.lblSummary.Top = 0.25!
        Me.lblSummary.Width = 4.84375!
        '
        'rptTimeSheet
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
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.TimeSheetKeyHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.TimeSheetKeyFooter)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fon" &
            "t-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bo" &
            "ld; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fon" &
            "t-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.Field4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Project, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TaskID, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActualQty, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field22, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field23, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TimeSheetKey, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStartTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEndTime, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUserName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProjectLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TaskIDLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field21, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUserSignature, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtApproverName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    ''' <summary>
    ''' Runs once per detail row on the same controls, so every text set here is reassigned on each
    ''' row.
    ''' </summary>
    Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format
        ' Hidden columns are never made visible again here, so bViewRate must not change during a
        ' run.
        If Not bViewRate Then
            ' Only the detail cells are hidden here. The headings are hidden in PageHeader_Format
            ' and the amount subtotal in the footer handler.
            Field10.Visible = False
            Field11.Visible = False
        End If
        ' Produces "number - name". When CampaignID is non-blank, the campaign is added on an
        ' indented second line after a backslash.
        Project.Text = Trim(m.OverrideNull(Fields("ProjectNumber").Value)) + " - " + Trim(m.OverrideNull(Fields("ProjectName").Value))
        If m.OverrideNull(Fields("CampaignID").Value) <> "" Then
            ' Worked example: ProjectNumber P1, ProjectName Alpha, CampaignID C2 and CampaignName
            ' Spring give "P1 - Alpha \ ", then a line break, then ten spaces and "C2 - Spring".
            Project.Text += " \ " + vbCrLf + "          " + Trim(m.OverrideNull(Fields("CampaignID").Value)) + " - " + Trim(m.OverrideNull(Fields("CampaignName").Value))
        End If
        ' The " - " separator is always added, so a row with no task data still shows the dash.
        TaskID.Text = Trim(m.OverrideNull(Fields("TaskID").Value)) + " - " + Trim(m.OverrideNull(Fields("TaskName").Value))
        ' A blank time is written as "" rather than skipped, so the previous row's formatted time
        ' does not carry over.
        If m.OverrideNull(Fields("StartTime").Value) <> "" Then
            ' The time is formatted with the report's culture rather than the bound OutputFormat.
            txtStartTime.Text = m.FormatTime(Fields("StartTime").Value, culture)
        Else
            txtStartTime.Text = ""
        End If

        If m.OverrideNull(Fields("EndTime").Value) <> "" Then
            txtEndTime.Text = m.FormatTime(Fields("EndTime").Value, culture)
        Else
            txtEndTime.Text = ""

        End If

    End Sub

    ''' <summary>
    ''' Runs once per time sheet group. The footer forces a new page after each time sheet.
    ''' </summary>
    Private Sub TimeSheetKeyFooter_Format(sender As Object, e As EventArgs) Handles TimeSheetKeyFooter.Format
        ' Only the amount subtotal is hidden here. The hours subtotal in Field20 always prints.
        If Not bViewRate Then
            Field21.Visible = False
        End If
        If Not showSummary Then
            lblSummary.Visible = False
            ByDay.Visible = False
            ByProject.Visible = False
        Else
            ' Both summary queries use the current row's TimeSheetKey, so they run once per time
            ' sheet.
            SetTimeByDay()
            SetTimeByProject()
        End If

    End Sub

    ''' <summary>
    ''' Builds a fresh day summary subreport and passes on the report culture. The subreport is
    ''' hidden when the query returns nothing.
    ''' </summary>
    Private Sub SetTimeByDay()
        'Time by day
        'Add sub report days, and project 

        Dim dal As New GALTEVIO.Framework.DAL
        Dim dvTimeByDay As DataView
        ' Each call creates its own DAL and subreport, so nothing from the previous time sheet's
        ' query is reused.
        Dim sub1 As New GALTEVIO.Reports.StandardReports.rptTimeSheet_DaySummary


        dal.AddParameter("@TimeSheetKey", Fields("TimeSheetKey").Value, 0, 0)
        dvTimeByDay = dal.ExecuteDataView("sptTimeSheetDaySummary")
        ' An empty result hides the subreport instead of leaving an empty frame below the summary
        ' label.
        If dal.Populated Then
            sub1.culture = culture
            sub1.DataSource = dvTimeByDay
            ' Replacing Report for each group swaps in this sheet's summary in place of the one
            ' attached for the previous sheet.
            ByDay.Report = sub1
            ' The control is set visible again explicitly because the same ByDay control is reused
            ' for every group, and an earlier group may have hidden it.
            ByDay.Visible = True
        Else
            ByDay.Visible = False
        End If

    End Sub
    ''' <summary>
    ''' Same pattern as SetTimeByDay, but no culture is assigned to this subreport.
    ''' </summary>
    Private Sub SetTimeByProject()
        'Add sub report days, and project 

        Dim dal As New GALTEVIO.Framework.DAL
        Dim dvTimeByProject As DataView
        ' This subreport gets only the DataView. Any formatting it does relies on its own
        ' defaults.
        Dim sub2 As New GALTEVIO.Reports.StandardReports.rptTimeSheet_ProjectSummary

        dal.AddParameter("@TimeSheetKey", Fields("TimeSheetKey").Value, 0, 0)
        dvTimeByProject = dal.ExecuteDataView("sptTimeSheetProjectSummary")
        If dal.Populated Then
            sub2.DataSource = dvTimeByProject
            ByProject.Report = sub2
            ' The control is made visible again for the same reason as ByDay, since a previous
            ' time sheet may have hidden it.
            ByProject.Visible = True
        Else
            ByProject.Visible = False
        End If

    End Sub

    Private Sub TimeSheetKeyHeader_Format(sender As Object, e As EventArgs) Handles TimeSheetKeyHeader.Format
        ' Sets the header name and the signature name from the first row of each time sheet.
        txtUserName.Text = Fields("FirstName").Value & " " & Fields("LastName").Value

        ' Copied before SystemID is appended, so the signature line shows only the person's name.
        txtUserSignature.Text = txtUserName.Text
        ' The approver's first and last names are joined with a single space even when one of them
        ' is blank.
        txtApproverName.Text = m.OverrideBlank(Fields("ApprFirstName").Value, "") + " " + m.OverrideBlank(Fields("ApprLastName").Value, "")

        ' With a SystemID the header reads "First Last ( ID ) ". Without one it stays "First
        ' Last".
        If Len(m.OverrideBlank(Fields("SystemID").Value, "")) > 0 Then
            ' Worked example: FirstName Jo, LastName Lee and SystemID 42 give "Jo Lee ( 42 ) ",
            ' including the trailing space.
            txtUserName.Text = txtUserName.Text + " ( " + m.OverrideBlank(Fields("SystemID").Value, "") + " ) "
        End If
    End Sub

    Private Sub PageHeader_Format(sender As Object, e As EventArgs) Handles PageHeader.Format
        ' Matches the hidden Field10 and Field11 columns so the headings line up with the detail
        ' rows.
        If Not bViewRate Then
            ' Label9 and Label10 head the rate and total columns. The hours, level and times
            ' headings stay visible.
            Label9.Visible = False
            Label10.Visible = False
        End If
    End Sub


    ''' <summary>
    ''' setLayout runs once when the report starts, before any section is formatted.
    ''' </summary>
    Private Sub rptTimeSheet_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart
        ' The title key 36098 must match the S_36098 entry loaded in the constructor.
        setLayout(Me, localize("|36098|Time Sheet|"), 1, "", 1, Nothing, "")
    End Sub
End Class
End Namespace
