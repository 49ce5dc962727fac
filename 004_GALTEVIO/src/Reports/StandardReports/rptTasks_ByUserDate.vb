' Builds a landscape report of tasks, with one block per user and a subheading for each
' planned-completion date, and one row per task showing project, summary task, task name, plan and
' actual dates, percent complete, comments and work description. The constructor runs
' InitializeComponent, which creates and places every control, and then loads per-control language
' entries. ReportStart passes the localized title to setLayout. GroupHeader2_Format writes each
' date subheading by hand because that textbox is not bound to a field. Sections print in the
' order they are added, with the group footers nested inside out.
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
''' <summary>
''' Section report of tasks grouped by UserName, then by PlanComplete. Rows must arrive sorted in
''' that order, because a group breaks whenever the value changes between consecutive rows.
''' </summary>
Public Class rptTasks_ByUserDate
    Inherits ActiveReportBase
    ''' <summary>
    ''' Control names in the loadLanguage string must match the Name values set in
    ''' InitializeComponent, so renaming a control also means renaming its key.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Keys are control names. The S_36090 entry holds the title translations, looked up by
        ' string key 36090 in ReportStart.
        Me.loadLanguage("{'Field22':{},'Title1':{},'txtPlanComplete':{},'Comments1':{},'Comments2':{},'txtProjectName':{},'Title2':{},'S_36090':{'text':'Project Tasks By Person and Due Date','DE':'Projektaufgaben nach Person und Fälligkeitsdatum','stringKey':36090,'ES':'Tareas del proyecto por persona y fecha de vencimiento','FR':'Tâches de projet par personne et date d’échéance'},'Field25':{},'Field24':{},'txtAssignedName':{},'ActStart':{},'Field21':{},'Field20':{}}")

    End Sub
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    ''' <summary>
    ''' WithEvents must stay on this field, because GroupHeader2_Format attaches to it through its
    ''' Handles clause.
    ''' </summary>
    Private WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    ''' <summary>
    ''' NewPage.After starts each person on a new page, and GroupHeader1 repeats on every page that
    ''' person spans.
    ''' </summary>
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
    Private lblHeadBlank As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label2 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label3 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label4 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label7 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label8 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label20 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label21 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label27 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label28 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    ''' <summary>
    ''' Bound to UserName, the same field GroupHeader1 breaks on, so each person's block is headed
    ''' with their name.
    ''' </summary>
    Private txtAssignedName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Has no DataField, so its text comes only from GroupHeader2_Format.
    ''' </summary>
    Private txtPlanComplete As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtProjectName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' The four date columns sit side by side, each 0.75 wide, starting at 6.407: PlanStart, then
    ''' PlanComplete at 7.157, ActStart at 7.907 and ActComplete at 8.657. The 1.5-wide Plan and
    ''' Actual labels each span one pair of columns.
    ''' </summary>
    Private ActStart As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field20 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field21 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Sits on the second line of the row (Top 0.18), and Comments2 sits on the third (0.36).
    ''' CanShrink on these and on Detail lets the row close up when the text is empty.
    ''' </summary>
    Private Field22 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field24 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field25 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Comments1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Comments2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Title1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Title2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptTasks_ByUserDate))
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtProjectName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ActStart = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field21 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field22 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field24 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field25 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Comments1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Comments2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Title1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Title2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.lblHeadBlank = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label7 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label8 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label20 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label21 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label27 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label28 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtAssignedName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtPlanComplete = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        CType(Me.txtProjectName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ActStart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field21, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field22, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field24, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field25, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Comments1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Comments2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Title1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Title2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblHeadBlank, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label21, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label27, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label28, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAssignedName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPlanComplete, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtProjectName, Me.ActStart, Me.Field20, Me.Field21, Me.Field22, Me.Field24, Me.Field25, Me.Comments1, Me.Comments2, Me.Title1, Me.Title2})
        Me.Detail.Height = 0.75025!
        Me.Detail.Name = "Detail"
        '
        'txtProjectName
        '
        Me.txtProjectName.DataField = "TaskFullName"
        Me.txtProjectName.Height = 0.18!
        Me.txtProjectName.Left = 3.688!
        Me.txtProjectName.Name = "txtProjectName"
        Me.txtProjectName.OutputFormat = resources.GetString("txtProjectName.OutputFormat")
        Me.txtProjectName.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtProjectName.Tag = "detail"
        Me.txtProjectName.Text = Nothing
        Me.txtProjectName.Top = 0!
        Me.txtProjectName.Width = 2.719!
        '
        'ActStart
        '
        Me.ActStart.DataField = "ActStart"
        Me.ActStart.Height = 0.18!
        Me.ActStart.Left = 7.907001!
        Me.ActStart.Name = "ActStart"
        Me.ActStart.OutputFormat = resources.GetString("ActStart.OutputFormat")
        Me.ActStart.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.ActStart.Tag = "detail"
        Me.ActStart.Text = Nothing
        Me.ActStart.Top = 0!
        Me.ActStart.Width = 0.7500003!
        '
        'Field20
        '
        Me.Field20.DataField = "ActComplete"
        Me.Field20.Height = 0.18!
        Me.Field20.Left = 8.657001!
        Me.Field20.Name = "Field20"
        Me.Field20.OutputFormat = resources.GetString("Field20.OutputFormat")
        Me.Field20.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Field20.Tag = "detail"
        Me.Field20.Text = Nothing
        Me.Field20.Top = 0!
        Me.Field20.Width = 0.7500003!
        '
        'Field21
        '
        Me.Field21.DataField = "PercComp"
        Me.Field21.Height = 0.18!
        Me.Field21.Left = 9.407001!
        Me.Field21.Name = "Field21"
        Me.Field21.OutputFormat = resources.GetString("Field21.OutputFormat")
        Me.Field21.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Field21.Tag = "detail"
        Me.Field21.Text = Nothing
        Me.Field21.Top = 0!
        Me.Field21.Width = 0.6600001!
        '
        'Field22
        '
        Me.Field22.CanShrink = True
        Me.Field22.DataField = "Comments"
        Me.Field22.Height = 0.18!
        Me.Field22.Left = 3.688!
        Me.Field22.Name = "Field22"
        Me.Field22.OutputFormat = resources.GetString("Field22.OutputFormat")
        Me.Field22.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.Field22.Tag = "detail"
        Me.Field22.Text = Nothing
        Me.Field22.Top = 0.18!
        Me.Field22.Width = 6.379001!
        '
        'Field24
        '
        Me.Field24.DataField = "PlanStart"
        Me.Field24.Height = 0.18!
        Me.Field24.Left = 6.407001!
        Me.Field24.Name = "Field24"
        Me.Field24.OutputFormat = resources.GetString("Field24.OutputFormat")
        Me.Field24.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Field24.Tag = "detail"
        Me.Field24.Text = Nothing
        Me.Field24.Top = 0!
        Me.Field24.Width = 0.7499998!
        '
        'Field25
        '
        Me.Field25.DataField = "PlanComplete"
        Me.Field25.Height = 0.18!
        Me.Field25.Left = 7.157001!
        Me.Field25.Name = "Field25"
        Me.Field25.OutputFormat = resources.GetString("Field25.OutputFormat")
        Me.Field25.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Field25.Tag = "detail"
        Me.Field25.Text = Nothing
        Me.Field25.Top = 0!
        Me.Field25.Width = 0.7499998!
        '
        'Comments1
        '
        Me.Comments1.DataField = "Comments"
        Me.Comments1.Height = 0.15625!
        Me.Comments1.Left = 10.5625!
        Me.Comments1.Name = "Comments1"
        Me.Comments1.OutputFormat = resources.GetString("Comments1.OutputFormat")
        Me.Comments1.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.Comments1.Text = Nothing
        Me.Comments1.Top = 3.25!
        Me.Comments1.Visible = False
        Me.Comments1.Width = 2.5625!
        '
        'Comments2
        '
        Me.Comments2.CanShrink = True
        Me.Comments2.DataField = "WorkDescription"
        Me.Comments2.Height = 0.18!
        Me.Comments2.Left = 3.688!
        Me.Comments2.Name = "Comments2"
        Me.Comments2.OutputFormat = resources.GetString("Comments2.OutputFormat")
        Me.Comments2.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.Comments2.Tag = "detail"
        Me.Comments2.Text = Nothing
        Me.Comments2.Top = 0.36!
        Me.Comments2.Width = 6.379!
        '
        'Title1
        '
        Me.Title1.DataField = "ProjectFullName"
        Me.Title1.Height = 0.18!
        Me.Title1.Left = 0!
        Me.Title1.Name = "Title1"
        Me.Title1.OutputFormat = resources.GetString("Title1.OutputFormat")
        Me.Title1.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.Title1.Tag = "detail"
        Me.Title1.Text = Nothing
        Me.Title1.Top = 0!
        Me.Title1.Width = 1.572917!
        '
        'Title2
        '
        Me.Title2.DataField = "SummaryTaskName"
        Me.Title2.Height = 0.18!
        Me.Title2.Left = 1.573!
        Me.Title2.Name = "Title2"
        Me.Title2.OutputFormat = resources.GetString("Title2.OutputFormat")
        Me.Title2.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.Title2.Tag = "detail"
        Me.Title2.Text = Nothing
        Me.Title2.Top = 0!
        Me.Title2.Width = 2.115!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblHeadBlank, Me.Label2, Me.Label3, Me.Label4, Me.Label7, Me.Label8, Me.Label20, Me.Label21, Me.Label27, Me.Label28})
        Me.PageHeader.Height = 0.437!
        Me.PageHeader.Name = "PageHeader"
        '
        'lblHeadBlank
        '
        Me.lblHeadBlank.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblHeadBlank.Height = 0.18!
        Me.lblHeadBlank.HyperLink = Nothing
        Me.lblHeadBlank.Left = 0.0!
        Me.lblHeadBlank.Name = "lblHeadBlank"
        Me.lblHeadBlank.Style = "color: Black; font-size: 7pt; font-weight: bold; vertical-align: middle; ddo-cha" &
    "r-set: 1"
        Me.lblHeadBlank.Tag = "heading"
        Me.lblHeadBlank.Text = "Project"
        Me.lblHeadBlank.Top = 0.26!
        Me.lblHeadBlank.Width = 1.572917!
        '
        'Label2
        '
        Me.Label2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label2.Height = 0.18!
        Me.Label2.HyperLink = Nothing
        Me.Label2.Left = 7.907001!
        Me.Label2.Name = "Label2"
        Me.Label2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Label2.Tag = "heading"
        Me.Label2.Text = "Start"
        Me.Label2.Top = 0.26!
        Me.Label2.Width = 0.75!
        '
        'Label3
        '
        Me.Label3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label3.Height = 0.18!
        Me.Label3.HyperLink = Nothing
        Me.Label3.Left = 8.657001!
        Me.Label3.Name = "Label3"
        Me.Label3.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Label3.Tag = "heading"
        Me.Label3.Text = "Complete"
        Me.Label3.Top = 0.26!
        Me.Label3.Width = 0.75!
        '
        'Label4
        '
        Me.Label4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label4.Height = 0.18!
        Me.Label4.HyperLink = Nothing
        Me.Label4.Left = 9.407001!
        Me.Label4.Name = "Label4"
        Me.Label4.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Label4.Tag = "heading"
        Me.Label4.Text = "% Comp"
        Me.Label4.Top = 0.26!
        Me.Label4.Width = 0.66!
        '
        'Label7
        '
        Me.Label7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label7.Height = 0.18!
        Me.Label7.HyperLink = Nothing
        Me.Label7.Left = 6.407001!
        Me.Label7.Name = "Label7"
        Me.Label7.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Label7.Tag = "heading"
        Me.Label7.Text = "Start"
        Me.Label7.Top = 0.26!
        Me.Label7.Width = 0.75!
        '
        'Label8
        '
        Me.Label8.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label8.Height = 0.18!
        Me.Label8.HyperLink = Nothing
        Me.Label8.Left = 7.157001!
        Me.Label8.Name = "Label8"
        Me.Label8.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Label8.Tag = "heading"
        Me.Label8.Text = "Due"
        Me.Label8.Top = 0.26!
        Me.Label8.Width = 0.75!
        '
        'Label20
        '
        Me.Label20.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label20.Height = 0.18!
        Me.Label20.HyperLink = Nothing
        Me.Label20.Left = 6.407001!
        Me.Label20.Name = "Label20"
        Me.Label20.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Label20.Tag = "heading"
        Me.Label20.Text = "Plan"
        Me.Label20.Top = 0!
        Me.Label20.Width = 1.5!
        '
        'Label21
        '
        Me.Label21.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label21.Height = 0.18!
        Me.Label21.HyperLink = Nothing
        Me.Label21.Left = 7.907001!
        Me.Label21.Name = "Label21"
        Me.Label21.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Label21.Tag = "heading"
        Me.Label21.Text = "Actual"
        Me.Label21.Top = 0!
        Me.Label21.Width = 1.5!
        '
        'Label27
        '
        Me.Label27.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label27.Height = 0.18!
        Me.Label27.HyperLink = Nothing
        Me.Label27.Left = 1.573!
        Me.Label27.Name = "Label27"
        Me.Label27.Style = "color: Black; font-size: 7pt; font-weight: bold; vertical-align: middle; ddo-char" &
    "-set: 1"
        Me.Label27.Tag = "heading"
        Me.Label27.Text = "Summary Task"
        Me.Label27.Top = 0.26!
        Me.Label27.Width = 2.115!
        '
        'Label28
        '
        Me.Label28.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label28.Height = 0.18!
        Me.Label28.HyperLink = Nothing
        Me.Label28.Left = 3.688!
        Me.Label28.Name = "Label28"
        Me.Label28.Style = "color: Black; font-size: 7pt; font-weight: bold; vertical-align: middle; ddo-char" &
    "-set: 1"
        Me.Label28.Tag = "heading"
        Me.Label28.Text = "Task"
        Me.Label28.Top = 0.26!
        Me.Label28.Width = 2.719!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0!
        Me.PageFooter.Name = "PageFooter"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.BackColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer))
        Me.GroupHeader1.ColumnLayout = False
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtAssignedName})
        Me.GroupHeader1.DataField = "UserName"
        Me.GroupHeader1.Height = 0.1875!
        Me.GroupHeader1.Name = "GroupHeader1"
        Me.GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
        '
        'txtAssignedName
        '
        Me.txtAssignedName.DataField = "UserName"
        Me.txtAssignedName.Height = 0.1875!
        Me.txtAssignedName.Left = 0!
        Me.txtAssignedName.Name = "txtAssignedName"
        Me.txtAssignedName.OutputFormat = resources.GetString("txtAssignedName.OutputFormat")
        Me.txtAssignedName.Style = "color: Black; font-size: 8pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.txtAssignedName.Text = Nothing
        Me.txtAssignedName.Top = 0!
        Me.txtAssignedName.Width = 9.407001!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Height = 0!
        Me.GroupFooter1.Name = "GroupFooter1"
        Me.GroupFooter1.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
        '
        'GroupHeader2
        '
        Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPlanComplete})
        Me.GroupHeader2.DataField = "PlanComplete"
        Me.GroupHeader2.Height = 0.1875!
        Me.GroupHeader2.Name = "GroupHeader2"
        '
        'txtPlanComplete
        '
        Me.txtPlanComplete.Height = 0.1875!
        Me.txtPlanComplete.Left = 0!
        Me.txtPlanComplete.Name = "txtPlanComplete"
        Me.txtPlanComplete.OutputFormat = resources.GetString("txtPlanComplete.OutputFormat")
        Me.txtPlanComplete.Style = "color: Black; font-size: 8pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.txtPlanComplete.Text = Nothing
        Me.txtPlanComplete.Top = 0!
        Me.txtPlanComplete.Width = 9.407001!
        '
        'GroupFooter2
        '
        Me.GroupFooter2.Height = 0.25!
        Me.GroupFooter2.Name = "GroupFooter2"
        '
        'rptTasks_ByUserDate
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
        Me.PrintWidth = 10.0625!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.GroupHeader2)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter2)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" &
                    "size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; " &
                    "font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" &
                    "size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtProjectName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ActStart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field21, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field22, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field24, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field25, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Comments1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Comments2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Title1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Title2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblHeadBlank, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label21, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label27, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label28, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAssignedName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPlanComplete, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Private Sub GroupHeader2_Format(sender As Object, e As EventArgs) Handles GroupHeader2.Format
        ' The same textbox is reused for every group, so clearing it first stops a group with a
        ' null date from showing the previous group's date.
        txtPlanComplete.Text = ""
        ' CDate cannot convert DBNull, so rows without a planned finish skip the assignment.
        If Not IsDBNull(Fields("PlanComplete").Value) Then
            ' txtPlanComplete has no DataField, so this is its only source of text.
            txtPlanComplete.Text = FormatDateTime(CDate(Fields("PlanComplete").Value), DateFormat.LongDate)
        End If
    End Sub

    ''' <summary>
    ''' ReportStart runs before any section formats, so setLayout receives the localized title
    ''' before the first page is laid out.
    ''' </summary>
    Private Sub rptTasks_ByUserDate_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart
        ' The 36090 key and fallback text must match the S_36090 entry loaded in the constructor.
        Me.setLayout(Me, localize("|36090|Project Tasks By Person and Due Date|"), CType(1, Short), "", CType(1, Short), Nothing, "")

    End Sub

End Class
End Namespace
