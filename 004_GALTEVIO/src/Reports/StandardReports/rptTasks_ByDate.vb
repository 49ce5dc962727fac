' Lays out a landscape task report: column headings in the page header, a shaded heading for each
' planned completion date, and one three-line detail band per task. The detail and header boxes
' fill themselves from the data source through DataField bindings. Two Format handlers fill the
' unbound text: the group date, and the assignee initials taken from the dvUsers view the caller
' supplies. Landscape turns the 8.5 by 11 paper to 11 inches wide; after the two 0.5 margins, 10
' inches remain for the 9.96875-inch PrintWidth.
Namespace Reports.StandardReports
''' <summary>
''' Prints one row per task, grouped under a heading for each planned completion date. Grouping
''' breaks whenever PlanComplete changes, so rows must arrive sorted by that field.
''' </summary>
Public Class rptTasks_ByDate
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

#Region " ActiveReports Designer generated code "

    ''' <summary>
    ''' Assignee rows with TaskKey, FirstName, MiddleName and LastName columns. Set this before the
    ''' report runs; when it is Nothing the Assigned column stays blank.
    ''' </summary>
    Public dvUsers As DataView
    ''' <summary>
    ''' Headings sit on two levels: "Plan" and "Actual" at top 0.0625 are each 1.462 wide, which
    ''' spans two 0.73 columns, and the Start/Due and Start/Complete labels below them sit at 0.25.
    ''' </summary>
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader

    ''' <summary>
    ''' RepeatStyle.OnPage repeats the date heading at the top of each page that a group continues
    ''' onto.
    ''' </summary>
    Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    ''' <summary>
    ''' The band's three lines sit at tops 0, 0.15625 and 0.3125 (task row, Comments,
    ''' WorkDescription) inside a height of 0.5. CanShrink lets rows with empty text take less room.
    ''' </summary>
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    ''' <summary>
    ''' The footer is zero high and prints nothing; NewPage.After makes every date group end its
    ''' page.
    ''' </summary>
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter

    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter

    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource

    Private lblHeadBlank As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label2 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label3 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label4 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label7 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label8 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label20 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label21 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label27 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label28 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label29 As GrapeCity.ActiveReports.SectionReportModel.Label
    ''' <summary>
    ''' It has no DataField, so its text comes only from GroupHeader1_Format.
    ''' </summary>
    Private txtCompleteDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtProjectName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' It is bound to ActStart and placed at 7.957, under the "Actual" / "Start" headings.
    ''' </summary>
    Private txtEstHrs As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field20 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field21 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field22 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field24 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field25 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Comments1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Comments2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Title1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Title2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Although it is bound to Title, Detail_Format sets its text on every row.
    ''' </summary>
    Private txtAssigned As GrapeCity.ActiveReports.SectionReportModel.TextBox

    ''' <summary>
    ''' The language string's keys are control names such as Field22 and txtAssigned, which exist
    ''' only after InitializeComponent has run.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Entry S_36088 holds the translated title that ReportStart requests by key 36088; keep
        ' both keys in step.
        loadLanguage("{'Field22':{},'Title1':{},'txtEstHrs':{},'S_36088':{'text':'Project Tasks By Due Date','DE':'Projektaufgaben nach Fälligkeitsdatum','stringKey':36088,'ES':'Tareas del proyecto por fecha de vencimiento','FR':'Tâches de projet à la date d’échéance'},'Comments1':{},'Comments2':{},'txtProjectName':{},'Title2':{},'Field25':{},'Field24':{},'txtCompleteDate':{},'Field21':{},'Field20':{},'txtAssigned':{}}")
    End Sub

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptTasks_ByDate))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
        Me.txtProjectName = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtEstHrs = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field21 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field22 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field24 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field25 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Comments1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Comments2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Title1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Title2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtAssigned = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
        Me.lblHeadBlank = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label3 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label7 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label8 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label20 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label21 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label27 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label28 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label29 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Me.txtCompleteDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        CType(Me.txtProjectName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstHrs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field21, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field22, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field24, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field25, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Comments1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Comments2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Title1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Title2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAssigned, System.ComponentModel.ISupportInitialize).BeginInit()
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
        CType(Me.Label29, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCompleteDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtProjectName, Me.txtEstHrs, Me.Field20, Me.Field21, Me.Field22, Me.Field24, Me.Field25, Me.Comments1, Me.Comments2, Me.Title1, Me.Title2, Me.txtAssigned})
        Me.Detail.Height = 0.5!
        Me.Detail.Name = "Detail"
        '
        'txtProjectName
        '
        Me.txtProjectName.DataField = "TaskFullName"
        Me.txtProjectName.Height = 0.15625!
        Me.txtProjectName.Left = 3.5!
        Me.txtProjectName.Name = "txtProjectName"
        Me.txtProjectName.OutputFormat = resources.GetString("txtProjectName.OutputFormat")
        Me.txtProjectName.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtProjectName.Tag = "detail"
        Me.txtProjectName.Text = Nothing
        Me.txtProjectName.Top = 0.0!
        Me.txtProjectName.Width = 1.947917!
        '
        'txtEstHrs
        '
        Me.txtEstHrs.DataField = "ActStart"
        Me.txtEstHrs.Height = 0.15625!
        Me.txtEstHrs.Left = 7.957!
        Me.txtEstHrs.Name = "txtEstHrs"
        Me.txtEstHrs.OutputFormat = resources.GetString("txtEstHrs.OutputFormat")
        Me.txtEstHrs.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtEstHrs.Tag = "detail"
        Me.txtEstHrs.Text = Nothing
        Me.txtEstHrs.Top = 0.0!
        Me.txtEstHrs.Width = 0.73!
        '
        'Field20
        '
        Me.Field20.DataField = "ActComplete"
        Me.Field20.Height = 0.15625!
        Me.Field20.Left = 8.687!
        Me.Field20.Name = "Field20"
        Me.Field20.OutputFormat = resources.GetString("Field20.OutputFormat")
        Me.Field20.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Field20.Tag = "detail"
        Me.Field20.Text = Nothing
        Me.Field20.Top = 0.0!
        Me.Field20.Width = 0.73!
        '
        'Field21
        '
        Me.Field21.DataField = "PercComp"
        Me.Field21.Height = 0.15625!
        Me.Field21.Left = 9.344!
        Me.Field21.Name = "Field21"
        Me.Field21.OutputFormat = resources.GetString("Field21.OutputFormat")
        Me.Field21.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Field21.Tag = "detail"
        Me.Field21.Text = Nothing
        Me.Field21.Top = 0.0!
        Me.Field21.Width = 0.594!
        '
        'Field22
        '
        Me.Field22.CanShrink = True
        Me.Field22.DataField = "Comments"
        Me.Field22.Height = 0.15625!
        Me.Field22.Left = 3.5!
        Me.Field22.Name = "Field22"
        Me.Field22.OutputFormat = resources.GetString("Field22.OutputFormat")
        Me.Field22.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.Field22.Tag = "detail"
        Me.Field22.Text = Nothing
        Me.Field22.Top = 0.15625!
        Me.Field22.Width = 6.104166!
        '
        'Field24
        '
        Me.Field24.DataField = "PlanStart"
        Me.Field24.Height = 0.156!
        Me.Field24.Left = 6.5!
        Me.Field24.Name = "Field24"
        Me.Field24.OutputFormat = resources.GetString("Field24.OutputFormat")
        Me.Field24.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Field24.Tag = "detail"
        Me.Field24.Text = Nothing
        Me.Field24.Top = 0.0!
        Me.Field24.Width = 0.73!
        '
        'Field25
        '
        Me.Field25.DataField = "PlanComplete"
        Me.Field25.Height = 0.156!
        Me.Field25.Left = 7.232!
        Me.Field25.Name = "Field25"
        Me.Field25.OutputFormat = resources.GetString("Field25.OutputFormat")
        Me.Field25.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Field25.Tag = "detail"
        Me.Field25.Text = Nothing
        Me.Field25.Top = 0.0!
        Me.Field25.Width = 0.73!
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
        Me.Comments2.Height = 0.15625!
        Me.Comments2.Left = 3.5!
        Me.Comments2.Name = "Comments2"
        Me.Comments2.OutputFormat = resources.GetString("Comments2.OutputFormat")
        Me.Comments2.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.Comments2.Tag = "detail"
        Me.Comments2.Text = Nothing
        Me.Comments2.Top = 0.3125!
        Me.Comments2.Width = 6.114584!
        '
        'Title1
        '
        Me.Title1.DataField = "ProjectFullName"
        Me.Title1.Height = 0.15625!
        Me.Title1.Left = 0.0!
        Me.Title1.Name = "Title1"
        Me.Title1.OutputFormat = resources.GetString("Title1.OutputFormat")
        Me.Title1.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.Title1.Tag = "detail"
        Me.Title1.Text = Nothing
        Me.Title1.Top = 0.0!
        Me.Title1.Width = 1.4375!
        '
        'Title2
        '
        Me.Title2.DataField = "SummaryTaskName"
        Me.Title2.Height = 0.15625!
        Me.Title2.Left = 1.46875!
        Me.Title2.Name = "Title2"
        Me.Title2.OutputFormat = resources.GetString("Title2.OutputFormat")
        Me.Title2.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.Title2.Tag = "detail"
        Me.Title2.Text = Nothing
        Me.Title2.Top = 0.0!
        Me.Title2.Width = 2.03125!
        '
        'txtAssigned
        '
        Me.txtAssigned.DataField = "Title"
        Me.txtAssigned.Height = 0.15625!
        Me.txtAssigned.Left = 5.479167!
        Me.txtAssigned.Name = "txtAssigned"
        Me.txtAssigned.OutputFormat = resources.GetString("txtAssigned.OutputFormat")
        Me.txtAssigned.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtAssigned.Tag = "detail"
        Me.txtAssigned.Text = Nothing
        Me.txtAssigned.Top = 0.0!
        Me.txtAssigned.Width = 1.0!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblHeadBlank, Me.Label2, Me.Label3, Me.Label4, Me.Label7, Me.Label8, Me.Label20, Me.Label21, Me.Label27, Me.Label28, Me.Label29})
        Me.PageHeader.Height = 0.4583333!
        Me.PageHeader.Name = "PageHeader"
        '
        'lblHeadBlank
        '
        Me.lblHeadBlank.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblHeadBlank.Height = 0.15625!
        Me.lblHeadBlank.HyperLink = Nothing
        Me.lblHeadBlank.Left = 0.0!
        Me.lblHeadBlank.Name = "lblHeadBlank"
        Me.lblHeadBlank.Style = "color: Black; font-size: 7pt; font-weight: bold; vertical-align: middle; ddo-char" & _
            "-set: 1"
        Me.lblHeadBlank.Tag = "heading"
        Me.lblHeadBlank.Text = "Project"
        Me.lblHeadBlank.Top = 0.25!
        Me.lblHeadBlank.Width = 1.4375!
        '
        'Label2
        '
        Me.Label2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label2.Height = 0.15625!
        Me.Label2.HyperLink = Nothing
        Me.Label2.Left = 7.957!
        Me.Label2.Name = "Label2"
        Me.Label2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align" & _
            ": middle; ddo-char-set: 1"
        Me.Label2.Tag = "heading"
        Me.Label2.Text = "Start"
        Me.Label2.Top = 0.25!
        Me.Label2.Width = 0.73!
        '
        'Label3
        '
        Me.Label3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label3.Height = 0.15625!
        Me.Label3.HyperLink = Nothing
        Me.Label3.Left = 8.687!
        Me.Label3.Name = "Label3"
        Me.Label3.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align" & _
            ": middle; ddo-char-set: 1"
        Me.Label3.Tag = "heading"
        Me.Label3.Text = "Complete"
        Me.Label3.Top = 0.25!
        Me.Label3.Width = 0.73!
        '
        'Label4
        '
        Me.Label4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label4.Height = 0.15625!
        Me.Label4.HyperLink = Nothing
        Me.Label4.Left = 9.34375!
        Me.Label4.Name = "Label4"
        Me.Label4.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align" & _
            ": middle; ddo-char-set: 1"
        Me.Label4.Tag = "heading"
        Me.Label4.Text = "% Comp"
        Me.Label4.Top = 0.25!
        Me.Label4.Width = 0.59375!
        '
        'Label7
        '
        Me.Label7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label7.Height = 0.15625!
        Me.Label7.HyperLink = Nothing
        Me.Label7.Left = 6.5!
        Me.Label7.Name = "Label7"
        Me.Label7.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align" & _
            ": middle; ddo-char-set: 1"
        Me.Label7.Tag = "heading"
        Me.Label7.Text = "Start"
        Me.Label7.Top = 0.25!
        Me.Label7.Width = 0.73!
        '
        'Label8
        '
        Me.Label8.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label8.Height = 0.15625!
        Me.Label8.HyperLink = Nothing
        Me.Label8.Left = 7.232!
        Me.Label8.Name = "Label8"
        Me.Label8.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align" & _
            ": middle; ddo-char-set: 1"
        Me.Label8.Tag = "heading"
        Me.Label8.Text = "Due"
        Me.Label8.Top = 0.25!
        Me.Label8.Width = 0.73!
        '
        'Label20
        '
        Me.Label20.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label20.Height = 0.15625!
        Me.Label20.HyperLink = Nothing
        Me.Label20.Left = 6.5!
        Me.Label20.Name = "Label20"
        Me.Label20.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align" & _
            ": middle; ddo-char-set: 1"
        Me.Label20.Tag = "heading"
        Me.Label20.Text = "Plan"
        Me.Label20.Top = 0.062!
        Me.Label20.Width = 1.462!
        '
        'Label21
        '
        Me.Label21.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label21.Height = 0.15625!
        Me.Label21.HyperLink = Nothing
        Me.Label21.Left = 7.957!
        Me.Label21.Name = "Label21"
        Me.Label21.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align" & _
            ": middle; ddo-char-set: 1"
        Me.Label21.Tag = "heading"
        Me.Label21.Text = "Actual"
        Me.Label21.Top = 0.0625!
        Me.Label21.Width = 1.460001!
        '
        'Label27
        '
        Me.Label27.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label27.Height = 0.15625!
        Me.Label27.HyperLink = Nothing
        Me.Label27.Left = 1.5!
        Me.Label27.Name = "Label27"
        Me.Label27.Style = "color: Black; font-size: 7pt; font-weight: bold; vertical-align: middle; ddo-char-" & _
            "set: 1"
        Me.Label27.Tag = "heading"
        Me.Label27.Text = "Summary Task"
        Me.Label27.Top = 0.25!
        Me.Label27.Width = 2.03125!
        '
        'Label28
        '
        Me.Label28.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label28.Height = 0.15625!
        Me.Label28.HyperLink = Nothing
        Me.Label28.Left = 3.5!
        Me.Label28.Name = "Label28"
        Me.Label28.Style = "color: Black; font-size: 7pt; font-weight: bold; vertical-align: middle; ddo-char-" & _
            "set: 1"
        Me.Label28.Tag = "heading"
        Me.Label28.Text = "Task"
        Me.Label28.Top = 0.25!
        Me.Label28.Width = 1.947917!
        '
        'Label29
        '
        Me.Label29.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label29.Height = 0.15625!
        Me.Label29.HyperLink = Nothing
        Me.Label29.Left = 5.5!
        Me.Label29.Name = "Label29"
        Me.Label29.Style = "color: Black; font-size: 7pt; font-weight: bold; vertical-align: middle; ddo-char-" & _
            "set: 1"
        Me.Label29.Tag = "heading"
        Me.Label29.Text = "Assigned"
        Me.Label29.Top = 0.25!
        Me.Label29.Width = 1.0!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.01041667!
        Me.PageFooter.Name = "PageFooter"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.BackColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer))
        Me.GroupHeader1.ColumnLayout = False
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtCompleteDate})
        Me.GroupHeader1.DataField = "PlanComplete"
        Me.GroupHeader1.Height = 0.1875!
        Me.GroupHeader1.Name = "GroupHeader1"
        Me.GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
        '
        'txtCompleteDate
        '
        Me.txtCompleteDate.Height = 0.1875!
        Me.txtCompleteDate.Left = 0.0!
        Me.txtCompleteDate.Name = "txtCompleteDate"
        Me.txtCompleteDate.OutputFormat = resources.GetString("txtCompleteDate.OutputFormat")
        Me.txtCompleteDate.Style = "color: Black; font-size: 8pt; font-weight: bold; text-align: left; vertical-align" & _
            ": middle; ddo-char-set: 1"
        Me.txtCompleteDate.Text = Nothing
        Me.txtCompleteDate.Top = 0.0!
        Me.txtCompleteDate.Width = 9.0!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Height = 0.0!
        Me.GroupFooter1.Name = "GroupFooter1"
        Me.GroupFooter1.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
        '
        'rptTasks_ByDate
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
        Me.PageSettings.PaperHeight = 11!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 9.96875!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fo" & _
                    "nt-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bol" & _
                    "d; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fo" & _
                    "nt-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtProjectName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstHrs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field21, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field22, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field24, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field25, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Comments1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Comments2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Title1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Title2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAssigned, System.ComponentModel.ISupportInitialize).EndInit()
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
        CType(Me.Label29, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCompleteDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#End Region

    Private Sub GroupHeader1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader1.Format
        ' A null PlanComplete gets a blank group heading instead of a formatted date.
        If IsDBNull(Fields("PlanComplete").Value) Then
            txtCompleteDate.Text = ""
        Else
            ' LongDate follows the current culture's long date pattern, so the heading text
            ' changes with the machine's locale.
            txtCompleteDate.Text = FormatDateTime(Fields("PlanComplete").Value, DateFormat.LongDate)
        End If
    End Sub

    ''' <summary>
    ''' Builds the assignees' initials for the current task, for example "Ann Marie Lee" becomes
    ''' "AML".
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format

        ' TaskKey must not be null here, because it is converted to Long.
        Dim lTaskKey As Long = Fields("TaskKey").Value
        Dim dr As DataRowView
        Dim sInitials As String = ""
        If Not IsNothing(dvUsers) Then
            ' The filter stays on the shared view after this row, so it is reset for every row.
            dvUsers.RowFilter = "TaskKey = " & lTaskKey
            ' Each matching user adds one comma-separated entry; two users with full names give
            ' something like "AL,BK".
            For Each dr In dvUsers
                ' Users with no first name add no initials.
                If OverrideNull(dr("FirstName")).Length > 0 Then
                    ' sInitials is empty only before the first user who has a first name, so
                    ' commas go between entries and never in front.
                    If sInitials.Length > 0 Then sInitials &= ","
                    sInitials &= Left(dr("FirstName"), 1).ToUpper()
                    ' The middle initial is optional, so an entry is two or three letters long.
                    If OverrideNull(dr("MiddleName")).Length > 0 Then
                        sInitials &= Left(dr("MiddleName"), 1).ToUpper()
                    End If
                    ' A missing last name becomes a space, so the initials still end with one
                    ' character.
                    sInitials &= Left(OverrideNull(dr("LastName"), " "), 1).ToUpper()
                End If
            Next
            ' Text is set on both paths, so the box never keeps its bound Title value or the value
            ' from an earlier row.
            txtAssigned.Text = sInitials
        Else
            txtAssigned.Text = ""
        End If

    End Sub

    Private Sub rptTasks_ByDate_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        ' The title is sent as the key 36088 and its English text between pipes. setLayout
        ' receives it together with the report itself.
        Call setLayout(Me, localize("|36088|Project Tasks By Due Date|"), 1, "", 1, Nothing, "")
    End Sub

End Class
End Namespace
