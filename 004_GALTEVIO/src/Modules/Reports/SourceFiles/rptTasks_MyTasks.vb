' A landscape ActiveReports section report that lists tasks, grouped by UserName, with one user
' per page. InitializeComponent adds the sections in print order: the page header with column
' headings, the user group header, the task detail, a zero-height group footer, and a page footer
' showing "Page x Of y". Detail_Format runs for each row and fills the two unbound detail fields
' from the row's fields. Each data column sits under its heading because the two controls share
' the same Left value.
Imports System.ComponentModel
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section

Namespace Modules.Reports.SourceFiles
    ''' <summary>
    ''' Landscape swaps the 8.5 by 11 paper, so the usable width is 11 - 0.5 - 0.5 = 10 inches, and
    ''' PrintWidth 9.96875 must stay within that. The data source is built with an empty connection
    ''' string and SQL, so the caller must supply both before the report runs.
    ''' </summary>
    Public Class rptTasks_MyTasks
        Inherits GrapeCity.ActiveReports.SectionReport

        ''' <summary>
        ''' Created once per report instance and reused by Detail_Format for every row.
        ''' </summary>
        Dim u As New GALTEVIO.Framework.Utilities

        Public Sub New()
            ' InitializeComponent must run after the base constructor because it sets DataSource,
            ' PageSettings and Sections on the base report.
            MyBase.New()
            InitializeComponent()
        End Sub

#Region "Designer Code"
        ''' <summary>
        ''' Holds a two-row heading: "Plan" spans Start and Due, and "Actual" spans Start and
        ''' Complete.
        ''' </summary>
        Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
        ''' <summary>
        ''' Groups on UserName and repeats on every page. Rows must arrive sorted by user, because a
        ''' new group starts whenever the value changes.
        ''' </summary>
        Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
        ''' <summary>
        ''' The detail is 0.5 inches tall: the task line at 0, Comments at 0.1875, WorkDescription
        ''' at 0.34375, and a grey rule at 0.5.
        ''' </summary>
        Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
        ''' <summary>
        ''' The footer has zero height and exists only for NewPage.After, which starts each user on
        ''' a fresh page.
        ''' </summary>
        Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
        ''' <summary>
        ''' Holds the page numbers and txtDatePrinted.
        ''' </summary>
        Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
        ''' <summary>
        ''' The report's DataSource is the local OleDBDataSource1 built in InitializeComponent, not
        ''' this field.
        ''' </summary>
        Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
        Private Label6 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        ''' <summary>
        ''' Nothing here sets its text, so it prints blank unless set from outside the class.
        ''' </summary>
        Public txtConditions As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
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
        Private txtAssignedName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtProjectName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Shows ActStartUser under the Actual Start heading, whatever its name suggests.
        ''' </summary>
        Private txtEstHrs As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Shows ActCompleteUser under the Actual Complete heading.
        ''' </summary>
        Private Field20 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Shows PercCompUser under "% Comp".
        ''' </summary>
        Private Field21 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' The visible Comments line spans the full width and can shrink. Comments1 is bound to the
        ''' same field at the same spot but is hidden.
        ''' </summary>
        Private Field22 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' PlanStart and PlanComplete, the next field, fill the Plan Start and Due columns.
        ''' </summary>
        Private Field24 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field25 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Comments1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' WorkDescription goes on the third line and shrinks when it is short.
        ''' </summary>
        Private Comments2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Title1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Shows TaskID under "Task ID".
        ''' </summary>
        Private Title2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' SummaryRunning.All turns the page count into a running count, which is the current page
        ''' number. txtPageCount below shows the total.
        ''' </summary>
        Private txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Has no SummaryRunning setting, so its PageCount is the report's total page count.
        ''' </summary>
        Private txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Label18 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private Label19 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        ''' <summary>
        ''' Nothing here sets its text; it prints right-aligned at the page footer's right edge.
        ''' </summary>
        Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' This field has no DataField. Its text is set for each row in Detail_Format.
        ''' </summary>
        Public txtStatus As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' This field has no DataField. Its text is built for each row in Detail_Format.
        ''' </summary>
        Public txtProjectFullName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Label1 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private txtTaskName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' A light grey rule at the bottom of each detail row that separates tasks.
        ''' </summary>
        Private Line As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
        Private Sub InitializeComponent()
            Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptTasks_MyTasks))
            Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
            Me.txtTaskName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtEstHrs = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Field20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Field21 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Field22 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Field24 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Field25 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Comments1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Comments2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtProjectFullName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Title2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Line = New GrapeCity.ActiveReports.SectionReportModel.Line()
            Me.txtStatus = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
            Me.Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.txtConditions = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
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
            Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
            Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
            Me.txtAssignedName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
            CType(Me.txtTaskName, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtEstHrs, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field20, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field21, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field22, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field24, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field25, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Comments1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Comments2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtProjectFullName, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Title2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtStatus, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label6, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).BeginInit()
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
            CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtAssignedName, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'Detail
            '
            Me.Detail.CanShrink = True
            Me.Detail.ColumnSpacing = 0!
            Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtTaskName, Me.txtEstHrs, Me.Field20, Me.Field21, Me.Field22, Me.Field24, Me.Field25, Me.Comments1, Me.Comments2, Me.txtProjectFullName, Me.Title2, Me.Line, Me.txtStatus})
            Me.Detail.Height = 0.5!
            Me.Detail.Name = "Detail"
            '
            'txtTaskName
            '
            Me.txtTaskName.Border.BottomColor = System.Drawing.Color.Black
            Me.txtTaskName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtTaskName.Border.LeftColor = System.Drawing.Color.Black
            Me.txtTaskName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtTaskName.Border.RightColor = System.Drawing.Color.Black
            Me.txtTaskName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtTaskName.Border.TopColor = System.Drawing.Color.Black
            Me.txtTaskName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtTaskName.DataField = "TaskName"
            Me.txtTaskName.Height = 0.15625!
            Me.txtTaskName.Left = 1.5!
            Me.txtTaskName.Name = "txtTaskName"
            Me.txtTaskName.OutputFormat = resources.GetString("txtTaskName.OutputFormat")
            Me.txtTaskName.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
            Me.txtTaskName.Text = Nothing
            Me.txtTaskName.Top = 0!
            Me.txtTaskName.Width = 2.125!
            '
            'txtEstHrs
            '
            Me.txtEstHrs.Border.BottomColor = System.Drawing.Color.Black
            Me.txtEstHrs.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtEstHrs.Border.LeftColor = System.Drawing.Color.Black
            Me.txtEstHrs.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtEstHrs.Border.RightColor = System.Drawing.Color.Black
            Me.txtEstHrs.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtEstHrs.Border.TopColor = System.Drawing.Color.Black
            Me.txtEstHrs.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtEstHrs.DataField = "ActStartUser"
            Me.txtEstHrs.Height = 0.15625!
            Me.txtEstHrs.Left = 7.989583!
            Me.txtEstHrs.Name = "txtEstHrs"
            Me.txtEstHrs.OutputFormat = resources.GetString("txtEstHrs.OutputFormat")
            Me.txtEstHrs.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
            Me.txtEstHrs.Text = Nothing
            Me.txtEstHrs.Top = 0!
            Me.txtEstHrs.Width = 0.6458333!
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
            Me.Field20.DataField = "ActCompleteUser"
            Me.Field20.Height = 0.15625!
            Me.Field20.Left = 8.635417!
            Me.Field20.Name = "Field20"
            Me.Field20.OutputFormat = resources.GetString("Field20.OutputFormat")
            Me.Field20.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
            Me.Field20.Text = Nothing
            Me.Field20.Top = 0!
            Me.Field20.Width = 0.6458333!
            '
            'Field21
            '
            Me.Field21.Border.BottomColor = System.Drawing.Color.Black
            Me.Field21.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Field21.Border.LeftColor = System.Drawing.Color.Black
            Me.Field21.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Field21.Border.RightColor = System.Drawing.Color.Black
            Me.Field21.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Field21.Border.TopColor = System.Drawing.Color.Black
            Me.Field21.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Field21.DataField = "PercCompUser"
            Me.Field21.Height = 0.15625!
            Me.Field21.Left = 9.28125!
            Me.Field21.Name = "Field21"
            Me.Field21.OutputFormat = resources.GetString("Field21.OutputFormat")
            Me.Field21.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
            Me.Field21.Text = Nothing
            Me.Field21.Top = 0!
            Me.Field21.Width = 0.6145833!
            '
            'Field22
            '
            Me.Field22.Border.BottomColor = System.Drawing.Color.Black
            Me.Field22.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Field22.Border.LeftColor = System.Drawing.Color.Black
            Me.Field22.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Field22.Border.RightColor = System.Drawing.Color.Black
            Me.Field22.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Field22.Border.TopColor = System.Drawing.Color.Black
            Me.Field22.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Field22.CanShrink = True
            Me.Field22.DataField = "Comments"
            Me.Field22.Height = 0.15625!
            Me.Field22.Left = 0.0625!
            Me.Field22.Name = "Field22"
            Me.Field22.OutputFormat = resources.GetString("Field22.OutputFormat")
            Me.Field22.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
            Me.Field22.Text = Nothing
            Me.Field22.Top = 0.1875!
            Me.Field22.Width = 9.8125!
            '
            'Field24
            '
            Me.Field24.Border.BottomColor = System.Drawing.Color.Black
            Me.Field24.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Field24.Border.LeftColor = System.Drawing.Color.Black
            Me.Field24.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Field24.Border.RightColor = System.Drawing.Color.Black
            Me.Field24.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Field24.Border.TopColor = System.Drawing.Color.Black
            Me.Field24.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Field24.DataField = "PlanStart"
            Me.Field24.Height = 0.15625!
            Me.Field24.Left = 6.697916!
            Me.Field24.Name = "Field24"
            Me.Field24.OutputFormat = resources.GetString("Field24.OutputFormat")
            Me.Field24.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
            Me.Field24.Text = Nothing
            Me.Field24.Top = 0!
            Me.Field24.Width = 0.6458333!
            '
            'Field25
            '
            Me.Field25.Border.BottomColor = System.Drawing.Color.Black
            Me.Field25.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Field25.Border.LeftColor = System.Drawing.Color.Black
            Me.Field25.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Field25.Border.RightColor = System.Drawing.Color.Black
            Me.Field25.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Field25.Border.TopColor = System.Drawing.Color.Black
            Me.Field25.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Field25.DataField = "PlanComplete"
            Me.Field25.Height = 0.15625!
            Me.Field25.Left = 7.34375!
            Me.Field25.Name = "Field25"
            Me.Field25.OutputFormat = resources.GetString("Field25.OutputFormat")
            Me.Field25.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
            Me.Field25.Text = Nothing
            Me.Field25.Top = 0!
            Me.Field25.Width = 0.6458333!
            '
            'Comments1
            '
            Me.Comments1.Border.BottomColor = System.Drawing.Color.Black
            Me.Comments1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Comments1.Border.LeftColor = System.Drawing.Color.Black
            Me.Comments1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Comments1.Border.RightColor = System.Drawing.Color.Black
            Me.Comments1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Comments1.Border.TopColor = System.Drawing.Color.Black
            Me.Comments1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Comments1.DataField = "Comments"
            Me.Comments1.Height = 0.15625!
            Me.Comments1.Left = 0.0625!
            Me.Comments1.Name = "Comments1"
            Me.Comments1.OutputFormat = resources.GetString("Comments1.OutputFormat")
            Me.Comments1.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
            Me.Comments1.Text = Nothing
            Me.Comments1.Top = 0.1875!
            Me.Comments1.Visible = False
            Me.Comments1.Width = 2.5625!
            '
            'Comments2
            '
            Me.Comments2.Border.BottomColor = System.Drawing.Color.Black
            Me.Comments2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Comments2.Border.LeftColor = System.Drawing.Color.Black
            Me.Comments2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Comments2.Border.RightColor = System.Drawing.Color.Black
            Me.Comments2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Comments2.Border.TopColor = System.Drawing.Color.Black
            Me.Comments2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Comments2.CanShrink = True
            Me.Comments2.DataField = "WorkDescription"
            Me.Comments2.Height = 0.15625!
            Me.Comments2.Left = 0.0625!
            Me.Comments2.Name = "Comments2"
            Me.Comments2.OutputFormat = resources.GetString("Comments2.OutputFormat")
            Me.Comments2.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
            Me.Comments2.Text = Nothing
            Me.Comments2.Top = 0.34375!
            Me.Comments2.Width = 9.833333!
            '
            'txtProjectFullName
            '
            Me.txtProjectFullName.Border.BottomColor = System.Drawing.Color.Black
            Me.txtProjectFullName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtProjectFullName.Border.LeftColor = System.Drawing.Color.Black
            Me.txtProjectFullName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtProjectFullName.Border.RightColor = System.Drawing.Color.Black
            Me.txtProjectFullName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtProjectFullName.Border.TopColor = System.Drawing.Color.Black
            Me.txtProjectFullName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtProjectFullName.Height = 0.15625!
            Me.txtProjectFullName.Left = 3.75!
            Me.txtProjectFullName.Name = "txtProjectFullName"
            Me.txtProjectFullName.OutputFormat = resources.GetString("txtProjectFullName.OutputFormat")
            Me.txtProjectFullName.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
            Me.txtProjectFullName.Text = Nothing
            Me.txtProjectFullName.Top = 0!
            Me.txtProjectFullName.Width = 2.875!
            '
            'Title2
            '
            Me.Title2.Border.BottomColor = System.Drawing.Color.Black
            Me.Title2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Title2.Border.LeftColor = System.Drawing.Color.Black
            Me.Title2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Title2.Border.RightColor = System.Drawing.Color.Black
            Me.Title2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Title2.Border.TopColor = System.Drawing.Color.Black
            Me.Title2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Title2.DataField = "TaskID"
            Me.Title2.Height = 0.15625!
            Me.Title2.Left = 0.625!
            Me.Title2.Name = "Title2"
            Me.Title2.OutputFormat = resources.GetString("Title2.OutputFormat")
            Me.Title2.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
            Me.Title2.Text = Nothing
            Me.Title2.Top = 0!
            Me.Title2.Width = 0.8125!
            '
            'Line
            '
            Me.Line.Border.BottomColor = System.Drawing.Color.Black
            Me.Line.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Line.Border.LeftColor = System.Drawing.Color.Black
            Me.Line.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Line.Border.RightColor = System.Drawing.Color.Black
            Me.Line.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Line.Border.TopColor = System.Drawing.Color.Black
            Me.Line.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Line.Height = 0!
            Me.Line.Left = 0.0625!
            Me.Line.LineColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(211, Byte), Integer), CType(CType(211, Byte), Integer))
            Me.Line.LineWeight = 1!
            Me.Line.Name = "Line"
            Me.Line.Top = 0.5!
            Me.Line.Width = 9.8125!
            Me.Line.X1 = 0.0625!
            Me.Line.X2 = 9.875!
            Me.Line.Y1 = 0.5!
            Me.Line.Y2 = 0.5!
            '
            'txtStatus
            '
            Me.txtStatus.Border.BottomColor = System.Drawing.Color.Black
            Me.txtStatus.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtStatus.Border.LeftColor = System.Drawing.Color.Black
            Me.txtStatus.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtStatus.Border.RightColor = System.Drawing.Color.Black
            Me.txtStatus.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtStatus.Border.TopColor = System.Drawing.Color.Black
            Me.txtStatus.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtStatus.Height = 0.15625!
            Me.txtStatus.Left = 0!
            Me.txtStatus.Name = "txtStatus"
            Me.txtStatus.OutputFormat = resources.GetString("txtStatus.OutputFormat")
            Me.txtStatus.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
            Me.txtStatus.Text = Nothing
            Me.txtStatus.Top = 0!
            Me.txtStatus.Width = 0.625!
            '
            'PageHeader
            '
            Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label6, Me.txtConditions, Me.lblHeadBlank, Me.Label2, Me.Label3, Me.Label4, Me.Label7, Me.Label8, Me.Label20, Me.Label21, Me.Label27, Me.Label28, Me.Label1})
            Me.PageHeader.Height = 0.7381945!
            Me.PageHeader.Name = "PageHeader"
            '
            'Label6
            '
            Me.Label6.Border.BottomColor = System.Drawing.Color.Black
            Me.Label6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label6.Border.LeftColor = System.Drawing.Color.Black
            Me.Label6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label6.Border.RightColor = System.Drawing.Color.Black
            Me.Label6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label6.Border.TopColor = System.Drawing.Color.Black
            Me.Label6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label6.Height = 0.25!
            Me.Label6.HyperLink = Nothing
            Me.Label6.Left = 0.01041667!
            Me.Label6.Name = "Label6"
            Me.Label6.Style = "font-weight: bold; font-size: 12pt; "
            Me.Label6.Text = "My Tasks"
            Me.Label6.Top = 0.03125!
            Me.Label6.Width = 5.03125!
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
            Me.txtConditions.Left = 5.09375!
            Me.txtConditions.Name = "txtConditions"
            Me.txtConditions.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 7pt; "
            Me.txtConditions.Text = Nothing
            Me.txtConditions.Top = 0.03125!
            Me.txtConditions.Width = 4.8125!
            '
            'lblHeadBlank
            '
            Me.lblHeadBlank.Border.BottomColor = System.Drawing.Color.Black
            Me.lblHeadBlank.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblHeadBlank.Border.LeftColor = System.Drawing.Color.Black
            Me.lblHeadBlank.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblHeadBlank.Border.RightColor = System.Drawing.Color.Black
            Me.lblHeadBlank.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblHeadBlank.Border.TopColor = System.Drawing.Color.Black
            Me.lblHeadBlank.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.lblHeadBlank.Height = 0.15625!
            Me.lblHeadBlank.HyperLink = Nothing
            Me.lblHeadBlank.Left = 3.75!
            Me.lblHeadBlank.Name = "lblHeadBlank"
            Me.lblHeadBlank.Style = "color: Black; ddo-char-set: 1; font-weight: bold; font-size: 7pt; vertical-align:" &
    " middle; "
            Me.lblHeadBlank.Text = "Project"
            Me.lblHeadBlank.Top = 0.5625!
            Me.lblHeadBlank.Width = 2.875!
            '
            'Label2
            '
            Me.Label2.Border.BottomColor = System.Drawing.Color.Black
            Me.Label2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label2.Border.LeftColor = System.Drawing.Color.Black
            Me.Label2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label2.Border.RightColor = System.Drawing.Color.Black
            Me.Label2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label2.Border.TopColor = System.Drawing.Color.Black
            Me.Label2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label2.Height = 0.15625!
            Me.Label2.HyperLink = Nothing
            Me.Label2.Left = 7.989583!
            Me.Label2.Name = "Label2"
            Me.Label2.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
            Me.Label2.Text = "Start"
            Me.Label2.Top = 0.5625!
            Me.Label2.Width = 0.625!
            '
            'Label3
            '
            Me.Label3.Border.BottomColor = System.Drawing.Color.Black
            Me.Label3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label3.Border.LeftColor = System.Drawing.Color.Black
            Me.Label3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label3.Border.RightColor = System.Drawing.Color.Black
            Me.Label3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label3.Border.TopColor = System.Drawing.Color.Black
            Me.Label3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label3.Height = 0.15625!
            Me.Label3.HyperLink = Nothing
            Me.Label3.Left = 8.635417!
            Me.Label3.Name = "Label3"
            Me.Label3.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
            Me.Label3.Text = "Complete"
            Me.Label3.Top = 0.5625!
            Me.Label3.Width = 0.625!
            '
            'Label4
            '
            Me.Label4.Border.BottomColor = System.Drawing.Color.Black
            Me.Label4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label4.Border.LeftColor = System.Drawing.Color.Black
            Me.Label4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label4.Border.RightColor = System.Drawing.Color.Black
            Me.Label4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label4.Border.TopColor = System.Drawing.Color.Black
            Me.Label4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label4.Height = 0.15625!
            Me.Label4.HyperLink = Nothing
            Me.Label4.Left = 9.28125!
            Me.Label4.Name = "Label4"
            Me.Label4.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
            Me.Label4.Text = "% Comp"
            Me.Label4.Top = 0.5625!
            Me.Label4.Width = 0.59375!
            '
            'Label7
            '
            Me.Label7.Border.BottomColor = System.Drawing.Color.Black
            Me.Label7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label7.Border.LeftColor = System.Drawing.Color.Black
            Me.Label7.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label7.Border.RightColor = System.Drawing.Color.Black
            Me.Label7.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label7.Border.TopColor = System.Drawing.Color.Black
            Me.Label7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label7.Height = 0.15625!
            Me.Label7.HyperLink = Nothing
            Me.Label7.Left = 6.697916!
            Me.Label7.Name = "Label7"
            Me.Label7.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
            Me.Label7.Text = "Start"
            Me.Label7.Top = 0.5625!
            Me.Label7.Width = 0.625!
            '
            'Label8
            '
            Me.Label8.Border.BottomColor = System.Drawing.Color.Black
            Me.Label8.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label8.Border.LeftColor = System.Drawing.Color.Black
            Me.Label8.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label8.Border.RightColor = System.Drawing.Color.Black
            Me.Label8.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label8.Border.TopColor = System.Drawing.Color.Black
            Me.Label8.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label8.Height = 0.15625!
            Me.Label8.HyperLink = Nothing
            Me.Label8.Left = 7.34375!
            Me.Label8.Name = "Label8"
            Me.Label8.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
            Me.Label8.Text = "Due"
            Me.Label8.Top = 0.5625!
            Me.Label8.Width = 0.625!
            '
            'Label20
            '
            Me.Label20.Border.BottomColor = System.Drawing.Color.Black
            Me.Label20.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label20.Border.LeftColor = System.Drawing.Color.Black
            Me.Label20.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label20.Border.RightColor = System.Drawing.Color.Black
            Me.Label20.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label20.Border.TopColor = System.Drawing.Color.Black
            Me.Label20.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label20.Height = 0.15625!
            Me.Label20.HyperLink = Nothing
            Me.Label20.Left = 6.708333!
            Me.Label20.Name = "Label20"
            Me.Label20.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
            Me.Label20.Text = "Plan"
            Me.Label20.Top = 0.3749999!
            Me.Label20.Width = 1.25!
            '
            'Label21
            '
            Me.Label21.Border.BottomColor = System.Drawing.Color.Black
            Me.Label21.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label21.Border.LeftColor = System.Drawing.Color.Black
            Me.Label21.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label21.Border.RightColor = System.Drawing.Color.Black
            Me.Label21.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label21.Border.TopColor = System.Drawing.Color.Black
            Me.Label21.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label21.Height = 0.15625!
            Me.Label21.HyperLink = Nothing
            Me.Label21.Left = 7.989583!
            Me.Label21.Name = "Label21"
            Me.Label21.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
            Me.Label21.Text = "Actual"
            Me.Label21.Top = 0.3749999!
            Me.Label21.Width = 1.28125!
            '
            'Label27
            '
            Me.Label27.Border.BottomColor = System.Drawing.Color.Black
            Me.Label27.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label27.Border.LeftColor = System.Drawing.Color.Black
            Me.Label27.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label27.Border.RightColor = System.Drawing.Color.Black
            Me.Label27.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label27.Border.TopColor = System.Drawing.Color.Black
            Me.Label27.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label27.Height = 0.15625!
            Me.Label27.HyperLink = Nothing
            Me.Label27.Left = 0.625!
            Me.Label27.Name = "Label27"
            Me.Label27.Style = "color: Black; ddo-char-set: 1; font-weight: bold; font-size: 7pt; vertical-align:" &
    " middle; "
            Me.Label27.Text = "Task ID"
            Me.Label27.Top = 0.5625!
            Me.Label27.Width = 0.8125!
            '
            'Label28
            '
            Me.Label28.Border.BottomColor = System.Drawing.Color.Black
            Me.Label28.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label28.Border.LeftColor = System.Drawing.Color.Black
            Me.Label28.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label28.Border.RightColor = System.Drawing.Color.Black
            Me.Label28.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label28.Border.TopColor = System.Drawing.Color.Black
            Me.Label28.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label28.Height = 0.15625!
            Me.Label28.HyperLink = Nothing
            Me.Label28.Left = 1.5!
            Me.Label28.Name = "Label28"
            Me.Label28.Style = "color: Black; ddo-char-set: 1; font-weight: bold; font-size: 7pt; vertical-align:" &
    " middle; "
            Me.Label28.Text = "Task Name"
            Me.Label28.Top = 0.5625!
            Me.Label28.Width = 2.125!
            '
            'Label1
            '
            Me.Label1.Border.BottomColor = System.Drawing.Color.Black
            Me.Label1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label1.Border.LeftColor = System.Drawing.Color.Black
            Me.Label1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label1.Border.RightColor = System.Drawing.Color.Black
            Me.Label1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label1.Border.TopColor = System.Drawing.Color.Black
            Me.Label1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.Label1.Height = 0.15625!
            Me.Label1.HyperLink = Nothing
            Me.Label1.Left = 0!
            Me.Label1.Name = "Label1"
            Me.Label1.Style = "color: Black; ddo-char-set: 1; font-weight: bold; font-size: 7pt; vertical-align:" &
    " middle; "
            Me.Label1.Text = "Status"
            Me.Label1.Top = 0.5625!
            Me.Label1.Width = 0.5625!
            '
            'PageFooter
            '
            Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPageNumber, Me.txtPageCount, Me.Label18, Me.Label19, Me.txtDatePrinted})
            Me.PageFooter.Height = 0.25!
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
            Me.txtPageNumber.Left = 4.1875!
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
            Me.txtPageCount.Left = 4.90625!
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
            Me.Label18.Left = 3.78125!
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
            Me.Label19.Left = 4.65625!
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
            Me.txtDatePrinted.Left = 7.65625!
            Me.txtDatePrinted.Name = "txtDatePrinted"
            Me.txtDatePrinted.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
            Me.txtDatePrinted.Text = Nothing
            Me.txtDatePrinted.Top = 0.0625!
            Me.txtDatePrinted.Width = 2.1875!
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
            Me.txtAssignedName.Border.BottomColor = System.Drawing.Color.Black
            Me.txtAssignedName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtAssignedName.Border.LeftColor = System.Drawing.Color.Black
            Me.txtAssignedName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtAssignedName.Border.RightColor = System.Drawing.Color.Black
            Me.txtAssignedName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtAssignedName.Border.TopColor = System.Drawing.Color.Black
            Me.txtAssignedName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtAssignedName.DataField = "UserName"
            Me.txtAssignedName.Height = 0.1875!
            Me.txtAssignedName.Left = 0!
            Me.txtAssignedName.Name = "txtAssignedName"
            Me.txtAssignedName.OutputFormat = resources.GetString("txtAssignedName.OutputFormat")
            Me.txtAssignedName.Style = "color: Black; ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 8p" &
    "t; vertical-align: middle; "
            Me.txtAssignedName.Text = Nothing
            Me.txtAssignedName.Top = 0!
            Me.txtAssignedName.Width = 9.0!
            '
            'GroupFooter1
            '
            Me.GroupFooter1.Height = 0!
            Me.GroupFooter1.Name = "GroupFooter1"
            Me.GroupFooter1.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
            '
            'rptTasks_MyTasks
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
            Me.PrintWidth = 9.96875!
            Me.Sections.Add(Me.PageHeader)
            Me.Sections.Add(Me.GroupHeader1)
            Me.Sections.Add(Me.Detail)
            Me.Sections.Add(Me.GroupFooter1)
            Me.Sections.Add(Me.PageFooter)
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-s" &
            "ize: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold;" &
            " font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-s" &
            "ize: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
            CType(Me.txtTaskName, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtEstHrs, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field20, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field21, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field22, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field24, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field25, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Comments1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Comments2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtProjectFullName, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Title2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtStatus, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label6, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).EndInit()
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
            CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtAssignedName, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

        End Sub


#End Region

        ''' <summary>
        ''' This runs once per row, before the row is laid out. For example, project number P100 and
        ''' name Pump give "P100 - Pump", and the " - " is printed even when both are blank.
        ''' </summary>
        Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format
            ' Change the text in Status column based on the TaskStatus number
            Select Case CInt(u.OverrideBlank(Me.Fields("TaskStatus").Value, 1, ""))
                ' Only TaskStatus values 1, 2 and 3 are mapped. Any other value leaves
                ' txtStatus.Text as it already was.
                Case 1
                    txtStatus.Text = "GREEN"
                Case 2
                    txtStatus.Text = "YELLOW"
                Case 3
                    txtStatus.Text = "RED"
            End Select

            ' Add Project Number and Project Name while ignoring any blank cells
            txtProjectFullName.Text = u.OverrideBlank(Me.Fields("ProjectNumber").Value, "") & " - " & u.OverrideBlank(Me.Fields("ProjectName").Value, "")
        End Sub
    End Class
End Namespace
