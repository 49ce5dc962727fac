' Draws a Gantt-style task timeline report in ActiveReports, grouped by up to two caller-chosen
' fields and by project, with one detail row per task. The caller sets the public zoom, slot
' count, anchor date and baseline flags before the run. ReportStart turns them into a view window
' and a per-day width, builds the timeline header columns through SetHeader, and widens the page
' to fit. FetchData fills in missing plan dates, and then Detail_Format turns each task's dates
' and percent complete into the position and width of the bar and milestone controls.
' Detail_Format calls setBars last to colour whatever it left visible.
Imports System.Drawing
Imports System.Text
Imports GrapeCity.ActiveReports
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
''' <summary>
''' Timeline geometry is shared between ReportStart, SetHeader and Detail_Format through the private
''' fields below. They are therefore only valid once ReportStart has run.
''' </summary>
Public Class rptTasks_Gantt
    Inherits ActiveReportBase

    ' local report properties
    Public mlZoom As Int32
    ''' <summary>
    ''' Number of day or week slots in the header; the year zoom ignores it and always uses twelve.
    ''' </summary>
    Public miNumSlots As Int32
    ''' <summary>
    ''' Anchor date of the view. For week zoom, ReportStart overwrites it with the Monday of its
    ''' week.
    ''' </summary>
    Public mdteCurDate As DateTime
    ''' <summary>
    ''' 1 draws a second, grey baseline bar under each task from BaseStart and BaseComplete; 0
    ''' collapses the detail row to one line.
    ''' </summary>
    Public miShowBaseLine As Int32
    ''' <summary>
    ''' Only changes the task name font: summary rows print regular instead of bold when this is 1.
    ''' </summary>
    Public miShowSummaryTasksOnly As Int32

    ' local methods properties
    Private mdteBegin As DateTime
    ''' <summary>
    ''' Inclusive last day of the view for day zoom. For week zoom it is miNumSlots whole weeks
    ''' after mdteBegin.
    ''' </summary>
    Private mdteEnd As DateTime
    ''' <summary>
    ''' Width of one calendar day in report inches for the current zoom; header slots and bar widths
    ''' are both multiples of it.
    ''' </summary>
    Private mlDayInc As Double
    ''' <summary>
    ''' Total width reached by the header slots, written by SetHeader and applied as the report
    ''' print width.
    ''' </summary>
    Private mlPrintWidth As Double

    ''' <summary>
    ''' Locale identifier of the current culture, passed to the week header formatter.
    ''' </summary>
    Private miCultureIndex As Integer

#Region " ActiveReports Designer generated code "

    ''' <summary>
    ''' The localisation table maps control names, and the S_ keys used by the localize calls below,
    ''' to captions per language.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the ActiveReports Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        loadLanguage("{'Field32':{'FR':'Commencer','stringKey':34756,'text':'Start','ES':'Empezar','DE':'Starten'},'Bar2':{},'S_36092':{'text':'GREEN','DE':'Grün','stringKey':36092,'ES':'Verde','FR':'Vert'},'txtStatus':{},'txtHeader1':{},'S_36095':{'text':'Not Assigned','DE':'Nicht zugewiesen','stringKey':36095,'ES':'No asignado','FR':'Non assigné'},'BarBaseLine':{},'Field31':{'FR':'Note stat','stringKey':34757,'text':'stat note','ES':'nota de estadística','DE':'Statistik-Hinweis'},'txtPlanComplete':{},'txtHeader2':{},'txtTask':{'FR':'Tâche','stringKey':34758,'text':'task','ES':'Tarea','DE':'Aufgabe'},'Bar1':{},'S_36093':{'text':'YELLOW','DE':'Gelb','stringKey':36093,'ES':'Amarillo','FR':'Jaune'},'S_36091':{'text':'Project Timeline','DE':'Projektzeitleiste','stringKey':36091,'ES':'Cronología del proyecto','FR':'Chronologie du projet'},'S_36094':{'text':'RED','DE':'Rot','stringKey':36094,'ES':'Rojo','FR':'Rouge'},'txtPlanStart':{},'lblTask':{'FR':'Tâche','stringKey':34760,'text':'Task','ES':'Tarea','DE':'Aufgabe'},'Field28':{'FR':'Complet','stringKey':34759,'text':'complete','ES':'íntegro','DE':'vollständig'},'txtProjectNumber':{},'Field27':{'FR':'Commencer','stringKey':34761,'text':'start','ES':'Empezar','DE':'Starten'},'lblDue':{'FR':'Due','stringKey':34762,'text':'Due','ES':'pendiente','DE':'es ist an der Zeit'},'Field30':{'FR':'Statut','stringKey':34763,'text':'status','ES':'Estado','DE':'Status'},'Field33':{'FR':'Statut','stringKey':34764,'text':'Status','ES':'Estado','DE':'Status'}}")
    End Sub

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Public WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Public WithEvents GroupHeader3 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    Public WithEvents GroupFooter3 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Public WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Public WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    ''' <summary>
    ''' Public so the caller can reach it, but InitializeComponent assigns a separate OleDB source
    ''' to DataSource and never sets this field.
    ''' </summary>
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource
    Public txtHeader1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public txtHeader2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtProjectNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field27 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field28 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field30 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field31 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblDue As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblTask As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field32 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field33 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtPlanStart As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtPlanComplete As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtTask As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtStatus As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Solid bar for the completed share of a task; setBars fills it with the segment colour.
    ''' </summary>
    Private Bar1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Bar for the remaining share; setBars gives it only a coloured border, so it prints as an
    ''' outline after Bar1.
    ''' </summary>
    Private Bar2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Baseline bar on the second line of the detail row (Top 0.125), hidden unless baseline
    ''' display is on and the task has a baseline start.
    ''' </summary>
    Private BarBaseLine As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Milestone marker for zero-duration tasks that are not 100 percent complete; MilestoneComp is
    ''' used instead when they are.
    ''' </summary>
    Private Milestone As GrapeCity.ActiveReports.SectionReportModel.Picture
    Private MilestoneComp As GrapeCity.ActiveReports.SectionReportModel.Picture
    ''' <summary>
    ''' Baseline counterpart of Milestone, drawn on the second line of the row.
    ''' </summary>
    Private MilestoneBaseLine As GrapeCity.ActiveReports.SectionReportModel.Picture

    'This procedure is required by the Microsoft Visual Basic .NET Component Designer
    'It can be modified using the Microsoft Visual Basic .NET Component Designer.
    'Do not modify it using the code editor.
    Friend WithEvents Line1 As GrapeCity.ActiveReports.SectionReportModel.Line
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptTasks_Gantt))
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
        Me.txtPlanStart = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPlanComplete = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTask = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtStatus = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Bar1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Bar2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.BarBaseLine = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Milestone = New GrapeCity.ActiveReports.SectionReportModel.Picture
        Me.MilestoneComp = New GrapeCity.ActiveReports.SectionReportModel.Picture
        Me.MilestoneBaseLine = New GrapeCity.ActiveReports.SectionReportModel.Picture
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Me.txtHeader1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Me.txtHeader2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        Me.GroupHeader3 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Me.txtProjectNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field27 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field28 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field30 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field31 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblDue = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblTask = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field32 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field33 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.GroupFooter3 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        CType(Me.txtPlanStart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPlanComplete, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTask, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Bar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Bar2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BarBaseLine, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Milestone, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MilestoneComp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MilestoneBaseLine, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProjectNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field27, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field28, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field30, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field31, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblDue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTask, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field32, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field33, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPlanStart, Me.txtPlanComplete, Me.txtTask, Me.txtStatus, Me.Bar1, Me.Bar2, Me.BarBaseLine, Me.Milestone, Me.MilestoneComp, Me.MilestoneBaseLine})
        Me.Detail.Height = 0.2847222!
        Me.Detail.Name = "Detail"
        '
        'txtPlanStart
        '
        Me.txtPlanStart.Height = 0.125!
        Me.txtPlanStart.Left = 2.962!
        Me.txtPlanStart.Name = "txtPlanStart"
        Me.txtPlanStart.OutputFormat = resources.GetString("txtPlanStart.OutputFormat")
        Me.txtPlanStart.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtPlanStart.Tag = "detail"
        Me.txtPlanStart.Text = Nothing
        Me.txtPlanStart.Top = 0!
        Me.txtPlanStart.Width = 0.6875!
        '
        'txtPlanComplete
        '
        Me.txtPlanComplete.Height = 0.125!
        Me.txtPlanComplete.Left = 3.65!
        Me.txtPlanComplete.Name = "txtPlanComplete"
        Me.txtPlanComplete.OutputFormat = resources.GetString("txtPlanComplete.OutputFormat")
        Me.txtPlanComplete.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtPlanComplete.Tag = "detail"
        Me.txtPlanComplete.Text = Nothing
        Me.txtPlanComplete.Top = 0!
        Me.txtPlanComplete.Width = 0.7104166!
        '
        'txtTask
        '
        Me.txtTask.DataField = " "
        Me.txtTask.Height = 0.125!
        Me.txtTask.Left = 0!
        Me.txtTask.Name = "txtTask"
        Me.txtTask.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtTask.Tag = "detail"
        Me.txtTask.Text = "task"
        Me.txtTask.Top = 0!
        Me.txtTask.Width = 2.42!
        '
        'txtStatus
        '
        Me.txtStatus.Height = 0.125!
        Me.txtStatus.Left = 2.42!
        Me.txtStatus.Name = "txtStatus"
        Me.txtStatus.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
        Me.txtStatus.Tag = "detail"
        Me.txtStatus.Text = Nothing
        Me.txtStatus.Top = 0!
        Me.txtStatus.Width = 0.5416667!
        '
        'Bar1
        '
        Me.Bar1.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Bar1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Bar1.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Bar1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Bar1.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Bar1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Bar1.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Bar1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Bar1.Height = 0.125!
        Me.Bar1.Left = 5.38!
        Me.Bar1.Name = "Bar1"
        Me.Bar1.Tag = "detail"
        Me.Bar1.Text = Nothing
        Me.Bar1.Top = 0!
        Me.Bar1.Width = 0.5!
        '
        'Bar2
        '
        Me.Bar2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Bar2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Bar2.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Bar2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Bar2.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Bar2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Bar2.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Bar2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Bar2.Height = 0.125!
        Me.Bar2.Left = 5.88!
        Me.Bar2.Name = "Bar2"
        Me.Bar2.Style = "background-color: rgb(0,0,0)"
        Me.Bar2.Tag = "detail"
        Me.Bar2.Text = Nothing
        Me.Bar2.Top = 0!
        Me.Bar2.Width = 0.5!
        '
        'BarBaseLine
        '
        Me.BarBaseLine.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.BarBaseLine.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.BarBaseLine.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.BarBaseLine.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.BarBaseLine.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.BarBaseLine.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.BarBaseLine.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.BarBaseLine.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.BarBaseLine.Height = 0.1245!
        Me.BarBaseLine.Left = 5.88!
        Me.BarBaseLine.Name = "BarBaseLine"
        Me.BarBaseLine.Style = "background-color: Silver"
        Me.BarBaseLine.Tag = "detail"
        Me.BarBaseLine.Text = Nothing
        Me.BarBaseLine.Top = 0.125!
        Me.BarBaseLine.Visible = False
        Me.BarBaseLine.Width = 0.5!
        '
        'Milestone
        '
        Me.Milestone.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Milestone.Height = 0.125!
        Me.Milestone.HyperLink = Nothing
        Me.Milestone.Left = 4.927083!
        Me.Milestone.LineColor = System.Drawing.Color.Black
        Me.Milestone.LineWeight = 1.0!
        Me.Milestone.Name = "Milestone"
        Me.Milestone.SizeMode = GrapeCity.ActiveReports.SectionReportModel.SizeModes.Zoom
        Me.Milestone.Tag = "detail"
        Me.Milestone.Top = 0!
        Me.Milestone.Width = 0.1388888!
        '
        'MilestoneComp
        '
        Me.MilestoneComp.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.MilestoneComp.Height = 0.125!
        Me.MilestoneComp.HyperLink = Nothing
        Me.MilestoneComp.Left = 5.15625!
        Me.MilestoneComp.LineColor = System.Drawing.Color.Black
        Me.MilestoneComp.LineWeight = 1.0!
        Me.MilestoneComp.Name = "MilestoneComp"
        Me.MilestoneComp.SizeMode = GrapeCity.ActiveReports.SectionReportModel.SizeModes.Zoom
        Me.MilestoneComp.Tag = "detail"
        Me.MilestoneComp.Top = 0!
        Me.MilestoneComp.Width = 0.1388888!
        '
        'MilestoneBaseLine
        '
        Me.MilestoneBaseLine.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.MilestoneBaseLine.Height = 0.108!
        Me.MilestoneBaseLine.HyperLink = Nothing
        Me.MilestoneBaseLine.Left = 5.156!
        Me.MilestoneBaseLine.LineColor = System.Drawing.Color.Black
        Me.MilestoneBaseLine.LineWeight = 1.0!
        Me.MilestoneBaseLine.Name = "MilestoneBaseLine"
        Me.MilestoneBaseLine.SizeMode = GrapeCity.ActiveReports.SectionReportModel.SizeModes.Zoom
        Me.MilestoneBaseLine.Tag = "detail"
        Me.MilestoneBaseLine.Top = 0.125!
        Me.MilestoneBaseLine.Visible = False
        Me.MilestoneBaseLine.Width = 0.1388889!
        '
        'PageHeader
        '
        Me.PageHeader.Height = 0.01041667!
        Me.PageHeader.Name = "PageHeader"
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0!
        Me.PageFooter.Name = "PageFooter"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader1})
        Me.GroupHeader1.Height = 0.15625!
        Me.GroupHeader1.Name = "GroupHeader1"
        Me.GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
        '
        'txtHeader1
        '
        Me.txtHeader1.Height = 0.15625!
        Me.txtHeader1.Left = 0!
        Me.txtHeader1.Name = "txtHeader1"
        Me.txtHeader1.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; dd" & _
            "o-char-set: 1"
        Me.txtHeader1.Text = Nothing
        Me.txtHeader1.Top = 0!
        Me.txtHeader1.Width = 7.469!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Height = 0!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'GroupHeader2
        '
        Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader2})
        Me.GroupHeader2.Height = 0.1451389!
        Me.GroupHeader2.Name = "GroupHeader2"
        Me.GroupHeader2.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
        '
        'txtHeader2
        '
        Me.txtHeader2.Height = 0.15625!
        Me.txtHeader2.Left = 0!
        Me.txtHeader2.Name = "txtHeader2"
        Me.txtHeader2.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; dd" & _
            "o-char-set: 1"
        Me.txtHeader2.Text = Nothing
        Me.txtHeader2.Top = 0!
        Me.txtHeader2.Width = 7.469!
        '
        'GroupFooter2
        '
        Me.GroupFooter2.Height = 0!
        Me.GroupFooter2.Name = "GroupFooter2"
        '
        'GroupHeader3
        '
        Me.GroupHeader3.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtProjectNumber, Me.Field27, Me.Field28, Me.Field30, Me.Field31, Me.lblDue, Me.lblTask, Me.Field32, Me.Field33, Me.Line1})
        Me.GroupHeader3.DataField = "ProjectNumber"
        Me.GroupHeader3.Height = 0.8541667!
        Me.GroupHeader3.Name = "GroupHeader3"
        Me.GroupHeader3.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
        '
        'txtProjectNumber
        '
        Me.txtProjectNumber.Height = 0.15625!
        Me.txtProjectNumber.Left = 0!
        Me.txtProjectNumber.Name = "txtProjectNumber"
        Me.txtProjectNumber.OutputFormat = resources.GetString("txtProjectNumber.OutputFormat")
        Me.txtProjectNumber.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; dd" & _
            "o-char-set: 1"
        Me.txtProjectNumber.Top = 0.062!
        Me.txtProjectNumber.Width = 4.36!
        '
        'Field27
        '
        Me.Field27.DataField = "ProjectStartDate"
        Me.Field27.Height = 0.15625!
        Me.Field27.Left = 4.36!
        Me.Field27.Name = "Field27"
        Me.Field27.OutputFormat = resources.GetString("Field27.OutputFormat")
        Me.Field27.Style = "font-size: 7pt; font-weight: bold; text-align: right; vertical-align: middle; dd" & _
            "o-char-set: 1"
        Me.Field27.Text = "start"
        Me.Field27.Top = 0.062!
        Me.Field27.Width = 0.76!
        '
        'Field28
        '
        Me.Field28.DataField = "ProjectCompleteDate"
        Me.Field28.Height = 0.15625!
        Me.Field28.Left = 5.12!
        Me.Field28.Name = "Field28"
        Me.Field28.OutputFormat = resources.GetString("Field28.OutputFormat")
        Me.Field28.Style = "font-size: 7pt; font-weight: bold; text-align: right; vertical-align: middle; dd" & _
            "o-char-set: 1"
        Me.Field28.Text = "complete"
        Me.Field28.Top = 0.062!
        Me.Field28.Width = 0.76!
        '
        'Field30
        '
        Me.Field30.DataField = "ProjectStatus"
        Me.Field30.Height = 0.15625!
        Me.Field30.Left = 5.88!
        Me.Field30.Name = "Field30"
        Me.Field30.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; dd" & _
            "o-char-set: 1"
        Me.Field30.Text = "status"
        Me.Field30.Top = 0.062!
        Me.Field30.Width = 1.589!
        '
        'Field31
        '
        Me.Field31.DataField = "StatusNotes"
        Me.Field31.Height = 0.15625!
        Me.Field31.Left = 7.469!
        Me.Field31.Name = "Field31"
        Me.Field31.OutputFormat = resources.GetString("Field31.OutputFormat")
        Me.Field31.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; dd" & _
            "o-char-set: 1"
        Me.Field31.Text = "stat note"
        Me.Field31.Top = 0.062!
        Me.Field31.Width = 2.458!
        '
        'lblDue
        '
        Me.lblDue.Height = 0.13!
        Me.lblDue.Left = 3.65!
        Me.lblDue.Name = "lblDue"
        Me.lblDue.Style = "background-color: rgb(255,255,255); font-size: 7pt; font-weight: bold; text-alig" & _
            "n: center; vertical-align: middle; ddo-char-set: 1"
        Me.lblDue.Text = "Due"
        Me.lblDue.Top = 0.25!
        Me.lblDue.Width = 0.7099999!
        '
        'lblTask
        '
        Me.lblTask.Height = 0.13!
        Me.lblTask.Left = 0!
        Me.lblTask.Name = "lblTask"
        Me.lblTask.Style = "background-color: rgb(255,255,255); font-size: 7pt; font-weight: bold; text-alig" & _
            "n: center; vertical-align: middle; ddo-char-set: 1"
        Me.lblTask.Text = "Task"
        Me.lblTask.Top = 0.25!
        Me.lblTask.Width = 2.42!
        '
        'Field32
        '
        Me.Field32.Height = 0.13!
        Me.Field32.Left = 2.962!
        Me.Field32.Name = "Field32"
        Me.Field32.Style = "background-color: rgb(255,255,255); font-size: 7pt; font-weight: bold; text-alig" & _
            "n: center; vertical-align: middle; ddo-char-set: 1"
        Me.Field32.Text = "Start"
        Me.Field32.Top = 0.25!
        Me.Field32.Width = 0.6870001!
        '
        'Field33
        '
        Me.Field33.Height = 0.13!
        Me.Field33.Left = 2.42!
        Me.Field33.Name = "Field33"
        Me.Field33.Style = "background-color: rgb(255,255,255); font-size: 7pt; font-weight: bold; text-alig" & _
            "n: center; vertical-align: middle; ddo-char-set: 1"
        Me.Field33.Text = "Status"
        Me.Field33.Top = 0.25!
        Me.Field33.Width = 0.5420001!
        '
        'Line1
        '
        Me.Line1.Height = 0!
        Me.Line1.Left = 0.0625!
        Me.Line1.LineWeight = 1.0!
        Me.Line1.Name = "Line1"
        Me.Line1.Top = 0.40625!
        Me.Line1.Width = 9.84375!
        Me.Line1.X1 = 0.0625!
        Me.Line1.X2 = 9.90625!
        Me.Line1.Y1 = 0.40625!
        Me.Line1.Y2 = 0.40625!
        '
        'GroupFooter3
        '
        Me.GroupFooter3.Height = 0!
        Me.GroupFooter3.Name = "GroupFooter3"
        '
        'rptTasks_Gantt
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
        Me.PrintWidth = 9.927083!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.GroupHeader2)
        Me.Sections.Add(Me.GroupHeader3)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter3)
        Me.Sections.Add(Me.GroupFooter2)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; f" & _
                    "ont-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bol" & _
                    "d; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; f" & _
                    "ont-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtPlanStart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPlanComplete, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTask, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStatus, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Bar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Bar2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BarBaseLine, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Milestone, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MilestoneComp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MilestoneBaseLine, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProjectNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field27, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field28, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field30, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field31, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblDue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTask, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field32, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field33, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
#End Region

    ''' <summary>
    ''' Must finish before any section formats, because the header slots are added here and
    ''' Detail_Format reads mdteBegin, mdteEnd and mlDayInc.
    ''' </summary>
    Private Sub rptTasks_Gantt_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart

        ' now call the standard setLayout method
        setLayout(Me, localize("|36091|Project Timeline|"), 1, "", 1, Nothing, "")

        ' Set global culture variable
        miCultureIndex = System.Globalization.CultureInfo.CurrentCulture.LCID

        ' if zoom is week then move currentdate to beginning of the week
        If mlZoom = 2 Then
            ' With Sunday as day 1, a Sunday moves forward one day to the next Monday. Any other
            ' day moves back (weekday - 2) days, so a Thursday (5) moves back 3 to Monday and a
            ' Monday (2) stays put.
            If Weekday(mdteCurDate, FirstDayOfWeek.Sunday) = 1 Then
                mdteCurDate = DateAdd("d", 1, mdteCurDate)
            Else
                ' The multiplication by -1 turns the day count into a backward shift; a Saturday
                ' (7) goes back five days.
                mdteCurDate = DateAdd("d", (Weekday(mdteCurDate, FirstDayOfWeek.Sunday) - 2) * -1, mdteCurDate)
            End If
        End If

        ' calculate the start date and end date for zoom period
        If mlZoom = 1 Then
            ' Day zoom: the view starts on the anchor date itself.
            mdteBegin = mdteCurDate
            ' mdteEnd is the last day slot itself: 14 slots give the anchor plus 13 days. The
            ' visibility tests compare start and end dates with a strict less-than against the
            ' day after it.
            mdteEnd = DateAdd("d", miNumSlots - 1, mdteCurDate)
            ' Day slots are about 0.174 inch wide, so 14 slots take 14 × 0.1736 ≈ 2.43 inches.
            mlDayInc = 0.1736111111111111
        ElseIf mlZoom = 2 Then
            mdteBegin = mdteCurDate
            ' Week zoom: the end lies miNumSlots weeks after the Monday anchor, and each week slot
            ' is 7 × 0.0833 ≈ 0.583 inch wide.
            mdteEnd = DateAdd("ww", miNumSlots, mdteCurDate)
            mlDayInc = 0.08333333333333333
        Else
            ' Year zoom covers the first to the last day of the anchor's year. Both strings are
            ' written month first and parsed with a fixed locale identifier instead of
            ' miCultureIndex.
            mdteBegin = m.ParseStringToDate("1/1/" & Year(mdteCurDate), 1033)
            mdteEnd = m.ParseStringToDate("12/31/" & Year(mdteCurDate), 1033)
            ' Months are drawn 30 days wide, so a month slot is 30 × 0.01528 ≈ 0.458 inch and
            ' twelve of them take 5.5 inches.
            mlDayInc = 0.015277777777777777
        End If

        ' setup header
        SetHeader()
        ' SetHeader left mlPrintWidth at the right edge of the last slot. A 14-day view ends near
        ' 4.374 + 2.431 ≈ 6.80 inches and is widened to the 9.9 minimum, so short views still span
        ' the page.
        If mlPrintWidth < 9.9 Then mlPrintWidth = 9.9
        MyBase.PrintWidth = mlPrintWidth

        ' adjust detail height for baseline
        If miShowBaseLine = 0 Then
            ' Without baselines the row shrinks from its designed two lines to the single task
            ' line.
            Detail.Height = txtTask.Height
            MilestoneBaseLine.Visible = False
            BarBaseLine.Visible = False
        End If


        ' Border styles are set again here so that Bar1 and Bar2 have visible edges once setBars
        ' gives them colours.
        Bar1.Border.TopStyle = BorderLineStyle.Solid
        Bar1.Border.BottomStyle = BorderLineStyle.Solid
        Bar1.Border.LeftStyle = BorderLineStyle.Solid
        Bar1.Border.RightStyle = BorderLineStyle.Solid

        Bar2.Border.TopStyle = BorderLineStyle.Solid
        Bar2.Border.BottomStyle = BorderLineStyle.Solid
        Bar2.Border.LeftStyle = BorderLineStyle.Solid
        Bar2.Border.RightStyle = BorderLineStyle.Solid


        ' make sure all bars are invisible
        Bar1.Visible = False
        ' Bars start hidden so that nothing is drawn for a row until Detail_Format decides to show
        ' it.
        Bar2.Visible = False

        ' With both bars hidden, "#0" only serves as a parseable colour; setBars makes every fill
        ' and border transparent.
        setBars("#0")

    End Sub

    ''' <summary>
    ''' Runs once per task row. Every visibility, position and width of the bar controls is set
    ''' again here, because the same control instances are reused from row to row.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        ' Activereports doesn't clear the bar when the condition appears to break.
        ' The bar colors are therefore set again for every row.
        Dim hexColor As String = 0

        Dim dteTaskStart As DateTime
        Dim dteTaskEnd As DateTime
        ' Day count taken from PlanDuration; zero marks a milestone unless the row is a summary.
        Dim lngTaskDuration As Double
        Dim lngTaskComplete As Double
        Dim lngTaskNotComplete As Double
        Dim lngInitialOffset As Double
        Dim lngEndingOffset As Double
        Dim lngDateDiff As Double
        Dim lngEndLeft As Double
        Dim bHasBase As Boolean
        ' Day zoom compares against the day after mdteEnd, so a task starting or ending on the
        ' last slot day still counts as inside the view. The other zooms compare against mdteEnd
        ' itself.
        Dim dteViewEnd As DateTime = If(mlZoom = 1, DateAdd("d", 1, mdteEnd), mdteEnd)

        ' has a valide task name and task id
        If m.OverrideNull(Fields("TaskID").Value).Length > 0 Then
            ' Rows with a task id show "id - name"; rows without one show just the trimmed name.
            txtTask.Text = Fields("TaskID").Value.ToString.Trim & " - " & _
                           m.OverrideNull(Fields("TaskName").Value).ToString.Trim
            ' has task name only
        Else
            txtTask.Text = m.OverrideNull(Fields("TaskName").Value).ToString.Trim
        End If

        ' adjust task name placement and width so we have room for offset for task level
        txtTask.Left = m.OverrideNull(Fields("TaskLevel").Value, 0) * 0.25
        ' Each task level indents the name by 0.25 inch and shrinks its width by the same amount,
        ' so the right edge stays at the Task column edge (2.42). Level 2 gives Left 0.5 and Width
        ' 1.92.
        txtTask.Width = lblTask.Width - (m.OverrideNull(Fields("TaskLevel").Value, 0) * 0.25)

        ' is task type is a summary type
        If Fields("TaskType").Value = 1 Then

            ' TaskType 1 is treated as a summary row. It is bold unless only summaries are being
            ' shown, in which case every row would be bold and regular is used instead.
            If miShowSummaryTasksOnly = 1 Then
                txtTask.Font = New System.Drawing.Font(txtTask.Font, FontStyle.Regular)
            Else
                txtTask.Font = New System.Drawing.Font(txtTask.Font, FontStyle.Bold)
            End If
            ' Summary rows carry no traffic-light status.
            txtStatus.Visible = False

            txtPlanStart.Visible = True
            txtPlanComplete.Visible = True

            ' Null plan dates have already been replaced by Now in FetchData, so these always
            ' format a value.
            txtPlanStart.Text = FormatDayDate(Fields("PlanStart").Value)
            txtPlanComplete.Text = FormatDayDate(Fields("PlanComplete").Value)

            ' is task a normal type
        Else

            txtTask.Font = New System.Drawing.Font(txtTask.Font, FontStyle.Regular)
            txtStatus.Visible = True

            txtPlanStart.Visible = True
            txtPlanComplete.Visible = True

            ' assign status icon
            Select Case Fields("TaskStatus").Value
                ' Status codes map 0 to blank, 1 to green, 2 to yellow and 3 to red; any other
                ' value prints as green.
                Case 0 'undefined
                    txtStatus.Text = ""
                Case 1 'green
                    txtStatus.Text = localize("|36092|GREEN|")
                Case 2 'yellow
                    txtStatus.Text = localize("|36093|YELLOW|")
                Case 3 'red
                    txtStatus.Text = localize("|36094|RED|")
                Case Else 'defaults to green
                    txtStatus.Text = localize("|36092|GREEN|")
            End Select

            txtPlanStart.Text = FormatDayDate(Fields("PlanStart").Value)
            txtPlanComplete.Text = FormatDayDate(Fields("PlanComplete").Value)

        End If

        ' The segment colour is an integer written out in hex, so 16711680 becomes "#FF0000". A
        ' blank value gives "#0", which setBars maps to black.
        hexColor = "#" + Hex(m.OverrideBlank(Fields("SegmentColor").Value, 0, ""))

        ' if task type is 1 = summary or 2 = milestone
        If Fields("TaskType").Value = 1 Or Fields("TaskType").Value = 2 Then

            ' get start date and complete date
            dteTaskStart = Fields("PlanStart").Value
            ' Only summary (1) and milestone (2) rows reach the plotting below; the task is
            ' plotted only if its start or end falls inside the view or it spans the whole view.
            dteTaskEnd = Fields("PlanComplete").Value

            ' get duration
            lngTaskDuration = m.OverrideNull(Fields("PlanDuration").Value, 0)

            ' if duration is zero and task type is not milestone
            If lngTaskDuration = 0 And Fields("TaskType").Value = 1 Then
                ' A summary with no duration is given one day so that it draws as a bar, never as
                ' a milestone marker.
                lngTaskDuration = 1
            End If

            ' if task start date and end date should show on current planner view
            ' FYI *=inclusive, <,>=non-inclusive
            If (dteTaskStart >= mdteBegin And dteTaskStart < dteViewEnd) Or _
               (dteTaskEnd >= mdteBegin And dteTaskEnd < dteViewEnd) Or _
               (dteTaskStart <= mdteBegin And dteTaskEnd >= mdteEnd) Then

                ' calculate initial offset (zero or negative if the task starts at or before the view start date)
                lngInitialOffset = DateDiff("d", mdteBegin, Fields("PlanStart").Value)

                ' calculate ending offset (positive if the task ends after the view end date)
                lngEndingOffset = DateDiff("d", mdteEnd, Fields("PlanComplete").Value)

                ' calculate the number of days from start to end
                lngDateDiff = DateDiff("d", dteTaskStart, dteTaskEnd) + 1

                ' calculate the left portion of the bar
                lngEndLeft = txtPlanComplete.Left + txtPlanComplete.Width + 0.013888888888888888


                ' plot the bars
                If Fields("PercComp").Value > 0 Then

                    ' Worked case, day zoom with the view starting on day 1: a task from day 3 to
                    ' day 7 that is 40% done has initial offset 2 and a date diff of 5. That gives
                    ' 2 days complete and 3 remaining, so Bar1 starts 2 × 0.1736 inch right of the
                    ' timeline start and is 0.347 inch wide.
                    lngTaskComplete = lngDateDiff * (Fields("PercComp").Value / 100)
                    lngTaskNotComplete = lngDateDiff - lngTaskComplete

                    ' if the start date is after view start date, then move the width right to position inside view
                    If lngInitialOffset > 0 Then
                        ' Only a task that starts after the view start is pushed right; otherwise
                        ' the bar begins at the timeline's left edge.
                        lngEndLeft = lngEndLeft + (mlDayInc * lngInitialOffset)
                        ' otherwise current date is before the start of the view
                    Else
                        ' cut off the part before the view start date
                        lngDateDiff = lngDateDiff + lngInitialOffset   'note: lngInitialOffset is a negative number
                        ' Clipping example: a task starting 3 days before the view, 6 days long
                        ' and 50% done, has offset -3. The date diff drops to 3 and the complete
                        ' share to 0, and the 3 remaining days still fill the clipped length.
                        lngTaskComplete = lngTaskComplete + lngInitialOffset   'note: lngInitialOffset is a negative number

                        ' when the complete section has a negative length
                        ' reduce the not complete section by the same amount
                        If lngTaskComplete < 0 Then
                            ' When clipping eats past the completed share (20% of 6 days is 1.2,
                            ' and 1.2 - 3 = -1.8), the overshoot also comes off the remaining
                            ' share: 4.8 - 1.8 = 3.
                            lngTaskNotComplete = lngTaskNotComplete + lngTaskComplete
                        End If

                    End If

                    ' cut off the part after the view end date
                    If lngEndingOffset > 0 Then
                        ' An ending offset of 2 means the task runs two days past mdteEnd, so both
                        ' the total and the remaining share lose two days.
                        lngDateDiff = lngDateDiff - lngEndingOffset
                        lngTaskNotComplete = lngTaskNotComplete - lngEndingOffset
                    End If

                    ' The gantt chart may appear not to show detail of a project.
                    ' this is because the gantt chart works off day increments while the final project data may be very accurate to minutes.
                    ' So to the eye it may appear that the project is not set out accurately.

                    If lngTaskComplete > lngDateDiff Then
                        ' Day rounding can leave the shares outside 0 to lngDateDiff, so they are
                        ' clamped to keep Bar1 + Bar2 equal to the clipped length.
                        lngTaskComplete = lngDateDiff
                        lngTaskNotComplete = 0
                    ElseIf lngTaskComplete < 0 Then
                        lngTaskComplete = 0
                        lngTaskNotComplete = lngDateDiff
                    End If

                    ' show completed section if task duration is zero (show milestone)
                    If lngTaskDuration = 0 Then
                        ' if task is completed then
                        If Fields("PercComp").Value = 100 Then
                            ' A finished milestone shows the completed marker at the task's start
                            ' position; all bars are hidden for it.
                            Bar2.Visible = False
                            Bar1.Visible = False
                            Milestone.Visible = False
                            MilestoneComp.Visible = True
                            MilestoneComp.Left = lngEndLeft
                            ' if task is not combleted then
                        Else

                            Bar2.Visible = False
                            Bar1.Visible = False
                            Milestone.Visible = True
                            MilestoneComp.Visible = False
                            Milestone.Left = lngEndLeft

                        End If
                        ' else if task have multiple days (show bar instead)
                    Else
                        ' set the bars
                        Bar1.Visible = False
                        ' Reset before deciding each section, so a section that is not needed
                        ' stays hidden.
                        Bar2.Visible = False
                        Milestone.Visible = False
                        MilestoneComp.Visible = False

                        ' show complete section (bar1) first
                        If lngTaskComplete > 0 Then
                            Bar1.Visible = True
                            Bar1.Left = lngEndLeft
                            ' Widths are days × mlDayInc, so the bar length follows the zoom.
                            Bar1.Width = lngTaskComplete * mlDayInc
                            ' else no complete section
                        Else
                            Bar1.Visible = False
                        End If

                        ' then, show not complete section (bar2)
                        If lngTaskNotComplete > 0 Then
                            Bar2.Visible = True
                            ' adjust the left of bar2
                            If Bar1.Visible Then
                                ' Bar2 butts against the end of Bar1; if nothing is complete it
                                ' starts where Bar1 would have.
                                Bar2.Left = Bar1.Left + Bar1.Width
                            Else
                                Bar2.Left = lngEndLeft
                            End If
                            Bar2.Width = lngTaskNotComplete * mlDayInc
                            ' else no not complete section
                        Else
                            Bar2.Visible = False
                        End If
                    End If
                Else

                    ' adjust start to view start/view start date occurs first
                    If lngInitialOffset > 0 Then
                        ' With no progress, the same clipping applies, but only to the total
                        ' length, which is drawn entirely as the outlined Bar2.
                        lngEndLeft = lngEndLeft + (mlDayInc * lngInitialOffset)
                    Else
                        lngDateDiff = lngDateDiff + lngInitialOffset
                    End If

                    ' adjust right view end/view end date occurs first
                    If lngEndingOffset > 0 Then
                        ' Without this cut a task running past the view end would draw beyond the
                        ' last header slot.
                        lngDateDiff = lngDateDiff - lngEndingOffset
                    End If

                    ' make sure invisible initially
                    Bar1.Visible = False
                    Bar2.Visible = False
                    Milestone.Visible = False
                    MilestoneComp.Visible = False

                    ' if the task duration is zero then show milestone
                    If lngTaskDuration = 0 Then
                        ' A zero-duration milestone with no progress shows the open milestone
                        ' marker.
                        Milestone.Visible = True
                        Milestone.Left = lngEndLeft
                        ' else show bars
                    Else

                        ' show bar 2
                        Bar2.Visible = True
                        Bar2.Left = lngEndLeft
                        ' Example: a 5-day task at week zoom is 5 × 0.0833 ≈ 0.417 inch wide.
                        Bar2.Width = lngDateDiff * mlDayInc

                    End If

                End If

            Else

                ' A task wholly outside the view shows nothing on the timeline, but its text
                ' columns still print.
                Bar1.Visible = False
                Bar2.Visible = False
                Milestone.Visible = False
                MilestoneComp.Visible = False

            End If

        End If
        ' Must run after the visibility decisions above, because setBars colours only bars that
        ' are visible and makes the others transparent.
        setBars(hexColor)

        ' deal with baseline values
        If Len(m.OverrideNull(Fields("BaseStart").Value, "")) > 0 Then bHasBase = True Else bHasBase = False

        ' if baseline is present and showing baseline enabled
        If bHasBase And miShowBaseLine = 1 Then

            ' get start date and complete date
            dteTaskStart = m.OverrideNull(Fields("BaseStart").Value, Now.ToShortDateString)
            ' A missing BaseComplete falls back to the current date, so the baseline then ends
            ' today.
            dteTaskEnd = m.OverrideNull(Fields("BaseComplete").Value, Now.ToShortDateString)

            ' get duration
            lngTaskDuration = m.OverrideNull(Fields("PlanDuration").Value, 0)

            ' if duration is zero and task type is not milestone
            If lngTaskDuration = 0 And Fields("TaskType").Value = 1 Then
                ' Same rule as the plan bar: a summary is never drawn as a baseline milestone.
                lngTaskDuration = 1
            End If

            ' if task start date and end date should show on current planner view
            If (dteTaskStart >= mdteBegin And dteTaskStart < dteViewEnd) Or _
               (dteTaskEnd >= mdteBegin And dteTaskEnd < dteViewEnd) Or _
               (dteTaskStart <= mdteBegin And dteTaskEnd >= mdteEnd) Then

                ' get initial offset
                lngInitialOffset = DateDiff("d", mdteBegin, m.OverrideNull(Fields("BaseStart").Value, Now.ToShortDateString))

                ' get ending offset
                lngEndingOffset = DateDiff("d", mdteEnd, m.OverrideNull(Fields("BaseComplete").Value, Now.ToShortDateString))

                ' calculate the number of days from start to end
                lngDateDiff = DateDiff("d", dteTaskStart, dteTaskEnd) + 1

                ' calcuate start of bar
                lngEndLeft = txtPlanComplete.Left + txtPlanComplete.Width + 0.013888888888888888

                ' adjust start to view start/view start date occurs first
                If lngInitialOffset > 0 Then
                    ' Baseline geometry repeats the unclipped plan-bar logic, measured against the
                    ' same view window and day width.
                    lngEndLeft = lngEndLeft + (mlDayInc * lngInitialOffset)
                Else
                    lngDateDiff = lngDateDiff + lngInitialOffset
                End If

                ' adjust right view end/view end date occurs first
                If lngEndingOffset > 0 Then
                    lngDateDiff = lngDateDiff - lngEndingOffset
                End If

                ' make sure invisible initially
                BarBaseLine.Visible = False
                MilestoneBaseLine.Visible = False

                ' if the task duration is zero then show milestone
                If lngTaskDuration = 0 Then
                    ' The baseline milestone sits on the second line, directly under where the
                    ' plan milestone would be.
                    MilestoneBaseLine.Visible = True
                    MilestoneBaseLine.Left = lngEndLeft
                Else
                    ' show base line bar
                    BarBaseLine.Visible = True
                    BarBaseLine.Left = lngEndLeft
                    ' BarBaseLine has a silver background from the designer and is not recoloured
                    ' by setBars.
                    BarBaseLine.Width = lngDateDiff * mlDayInc
                End If

            Else

                ' A baseline outside the view hides both baseline controls for this row.
                BarBaseLine.Visible = False
                MilestoneBaseLine.Visible = False
            End If
            ' if no base line then hide bar base line
        Else
            ' Rows without a baseline, or with baseline display off, hide both baseline controls.
            BarBaseLine.Visible = False
            MilestoneBaseLine.Visible = False
        End If

        If Not MilestoneBaseLine.Visible And _
           Not BarBaseLine.Visible Then
            ' When neither baseline control is shown on this row, the row shrinks to the single
            ' task line.
            Detail.Height = txtTask.Height
        End If

    End Sub


    ''' <summary>
    ''' Colours the two plan bars from an HTML colour string: Bar1 gets a solid fill and border,
    ''' Bar2 a border only, and any hidden bar becomes fully transparent.
    ''' </summary>
    Private Sub setBars(ByVal hexColor As Object)
        ' A zero colour comes in as "#0" because Hex adds no leading zeros, so it is widened to
        ' the six-digit black form before parsing.
        If hexColor = "#0" Then hexColor = "#000000"
        Dim barColor As Color = ColorTranslator.FromHtml(hexColor)
        ' Fore, back and border colours all match, so the completed section prints as a solid
        ' block.
        If Bar1.Visible Then
            Bar1.ForeColor = barColor
            Bar1.BackColor = barColor
            Bar1.Border.TopColor = barColor
            Bar1.Border.BottomColor = barColor
            Bar1.Border.LeftColor = barColor
            Bar1.Border.RightColor = barColor
        Else
            Bar1.ForeColor = Color.Transparent
            Bar1.BackColor = Color.Transparent
            Bar1.Border.TopColor = Color.Transparent
            Bar1.Border.BottomColor = Color.Transparent
            Bar1.Border.LeftColor = Color.Transparent
            Bar1.Border.RightColor = Color.Transparent
        End If
        ' Bar2 is never filled, which overrides the black background set in the designer; the
        ' remaining work reads as an outline.
        Bar2.ForeColor = Color.Transparent
        Bar2.BackColor = Color.Transparent
        If Bar2.Visible Then
            Bar2.Border.TopColor = barColor
            Bar2.Border.BottomColor = barColor
            Bar2.Border.LeftColor = barColor
            Bar2.Border.RightColor = barColor
        Else
            Bar2.Border.TopColor = Color.Transparent
            Bar2.Border.BottomColor = Color.Transparent
            Bar2.Border.LeftColor = Color.Transparent
            Bar2.Border.RightColor = Color.Transparent
        End If
    End Sub

    ''' <summary>
    ''' txtHeader1 has no DataField in the designer, so this group shows text only when the caller
    ''' binds it. A null group value prints the localised "Not Assigned", and any failure leaves the
    ''' text unchanged.
    ''' </summary>
    Private Sub GroupHeader1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader1.Format
        Try
            If Len(txtHeader1.DataField) > 0 Then
                If IsDBNull(Fields(txtHeader1.DataField).Value) Then
                    txtHeader1.Text = localize("|36095|Not Assigned|")
                Else
                    txtHeader1.Text = Fields(txtHeader1.DataField).Value
                End If
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Same handling as GroupHeader1, for the second caller-chosen grouping.
    ''' </summary>
    Private Sub GroupHeader2_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader2.Format
        Try
            If Len(txtHeader2.DataField) > 0 Then
                If IsDBNull(Fields(txtHeader2.DataField).Value) Then
                    txtHeader2.Text = localize("|36095|Not Assigned|")
                Else
                    txtHeader2.Text = Fields(txtHeader2.DataField).Value
                End If
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Adds one header text box per timeline slot to the project group header, starting just right
    ''' of the Due column (about 4.374 inches), and records where the last slot ends. It needs
    ''' mdteBegin and mlDayInc set first and should run once per report, since every call adds new
    ''' controls.
    ''' </summary>
    Private Sub SetHeader()
        Dim intSlots As Int32 = 0
        Dim lngInc As Double
        Dim dteCur As DateTime
        Dim sHdrStyle As String = "font-size: 7pt; ddo-char-set: 1; text-align: center; font-weight: bold; vertical-align: middle;"
        Dim sHdrStyleSat As String = "font-size: 7pt; ddo-char-set: 1; text-align: center; font-weight: bold; vertical-align: middle; background-color: rgb(192,192,192);"
        Dim textdate As DateTime
        Dim textdateEnd As DateTime
        Dim txtHdr As New GrapeCity.ActiveReports.SectionReportModel.TextBox

        ' determine left offset for header
        lngInc = lblDue.Left + lblDue.Width + 0.013888888888888888

        ' start date
        dteCur = mdteBegin

        ' set header based on zoom selection
        If mlZoom = 1 Then

            ' One slot per day; its caption is the day of the month, counted forward from the
            ' anchor date.
            For intSlots = 1 To miNumSlots

                ' instantiate slot header object
                txtHdr = New GrapeCity.ActiveReports.SectionReportModel.TextBox

                ' define width
                txtHdr.Width = mlDayInc

                ' get day of month text to display
                txtHdr.Text = Microsoft.VisualBasic.Day(DateAdd("d", intSlots - 1, mdteCurDate))

                ' set slot object locations
                txtHdr.Left = lngInc
                ' Set again below; the weekend test decides the final style.
                txtHdr.Style = sHdrStyleSat

                ' setup weekend days to render in gray
                If Weekday(DateAdd("d", intSlots - 1, mdteCurDate), FirstDayOfWeek.Sunday) = 1 Or _
                    Weekday(DateAdd("d", intSlots - 1, mdteCurDate), FirstDayOfWeek.Sunday) = 7 Then
                    ' Saturday (7) and Sunday (1) get the style string with the grey background;
                    ' weekdays get the plain one.
                    txtHdr.Style = sHdrStyleSat
                Else
                    txtHdr.Style = sHdrStyle
                End If

                ' Slots share the Due label's top and height, so they line up with the column
                ' captions row.
                txtHdr.Top = lblDue.Top
                txtHdr.Height = lblDue.Height

                ' add borders to slot object
                txtHdr.Border.LeftColor = Color.Black
                ' Left and right borders mark the slot boundaries on the timeline.
                txtHdr.Border.RightColor = Color.Black
                txtHdr.Border.LeftStyle = BorderLineStyle.Solid
                txtHdr.Border.RightStyle = BorderLineStyle.Solid

                ' set slot object colors and style
                txtHdr.BackColor = System.Drawing.Color.White

                ' The alignment properties repeat what the style string already says.
                txtHdr.Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Center
                txtHdr.VerticalAlignment = GrapeCity.ActiveReports.Document.Section.VerticalTextAlignment.Middle

                ' increment left to avoid overlap for next slot
                lngInc = lngInc + txtHdr.Width

                ' add new object to the group header
                Sections("GroupHeader3").Controls.Add(txtHdr)

            Next intSlots

            ' set global print width property
            mlPrintWidth = lngInc

        ElseIf mlZoom = 2 Then

            ' loop throught the slots (numslots) we calculated
            For intSlots = 1 To miNumSlots

                ' instantiate slot header object
                txtHdr = New GrapeCity.ActiveReports.SectionReportModel.TextBox

                ' define width
                txtHdr.Width = mlDayInc * 7

                ' get header textbox description - Begin date - End date
                ' get the textdate (beginning of the week +6 days will give the end of the week)
                textdate = DateAdd("ww", intSlots - 1, mdteCurDate)
                ' The week caption runs from the Monday to the Sunday six days later, each
                ' formatted by m.FormatMonthDay with the current culture.
                textdateEnd = DateAdd("d", 6, textdate)
                txtHdr.Text = m.FormatMonthDay(textdate, miCultureIndex) & "-" & _
                              m.FormatMonthDay(textdateEnd, miCultureIndex)
                ' set slot object locations
                txtHdr.Left = lngInc
                txtHdr.Style = sHdrStyleSat

                txtHdr.Top = lblDue.Top
                txtHdr.Height = lblDue.Height

                ' add borders to slot object
                txtHdr.Border.LeftColor = Color.Black
                txtHdr.Border.RightColor = Color.Black
                txtHdr.Border.LeftStyle = BorderLineStyle.Solid
                txtHdr.Border.RightStyle = BorderLineStyle.Solid

                ' set slot object colors and style
                txtHdr.BackColor = System.Drawing.Color.White

                txtHdr.Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Center
                txtHdr.VerticalAlignment = GrapeCity.ActiveReports.Document.Section.VerticalTextAlignment.Middle
                ' Fixed height, so a long date range caption cannot push the header taller than
                ' the other captions.
                txtHdr.CanGrow = False
                txtHdr.Visible = True


                ' increment left to avoid overlap for next slot
                lngInc = lngInc + txtHdr.Width


                ' add new object to the group header
                GroupHeader3.Controls.Add(txtHdr)

            Next intSlots

            ' set global print width property
            mlPrintWidth = lngInc

        Else

            ' loop throught the twelve months
            For intSlots = 1 To 12

                ' instantiate slot header object
                txtHdr = New GrapeCity.ActiveReports.SectionReportModel.TextBox

                ' define width
                txtHdr.Width = mlDayInc * 30

                ' get header textbox description - abbreviated month name
                txtHdr.Text = MonthName(intSlots, True)

                ' set slot object locations
                txtHdr.Left = lngInc
                ' Each month slot is a fixed 30 days wide and is captioned with the abbreviated
                ' month name; the style is not changed after this.
                txtHdr.Style = sHdrStyleSat

                txtHdr.Top = lblDue.Top
                txtHdr.Height = lblDue.Height

                ' add borders to slot object
                txtHdr.Border.LeftColor = Color.Black
                txtHdr.Border.RightColor = Color.Black
                txtHdr.Border.LeftStyle = BorderLineStyle.Solid
                txtHdr.Border.RightStyle = BorderLineStyle.Solid

                ' set slot object colors and style
                txtHdr.BackColor = System.Drawing.Color.White
                txtHdr.Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Center
                txtHdr.VerticalAlignment = GrapeCity.ActiveReports.Document.Section.VerticalTextAlignment.Middle

                ' increment left to avoid overlap for next slot
                lngInc = lngInc + txtHdr.Width

                ' add new object to the group header
                GroupHeader3.Controls.Add(txtHdr)

            Next intSlots

            ' set global print width property
            mlPrintWidth = lngInc


        End If

    End Sub

    ''' <summary>
    ''' Formats a date as short weekday name, day without a leading zero and short month name, or
    ''' returns an empty string when m.ValueExists rejects the value.
    ''' </summary>
    Public Function FormatDayDate(ByVal dte As Object) As String

        If m.ValueExists(dte) Then
            Return Microsoft.VisualBasic.Format(dte, "ddd d-MMM")
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Builds the project caption as "number - name" with both parts trimmed; any failure leaves
    ''' the previous text in place.
    ''' </summary>
    Private Sub GroupHeader3_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader3.Format
        Try
            txtProjectNumber.Text = Fields("ProjectNumber").Value.ToString.Trim & " - " & _
                                    Fields("ProjectName").Value.ToString.Trim
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Runs as each record is fetched, ahead of the Format events that read these fields.
    ''' </summary>
    Private Sub rptTasks_Gantt_FetchData(ByVal sender As Object, ByVal eArgs As GrapeCity.ActiveReports.SectionReport.FetchEventArgs) Handles MyBase.FetchData
        ' assign current date to null PlanStart if needed
        If IsDBNull(Fields("PlanStart").Value) Then
            ' A null start becomes the current date and time, so Detail_Format's date assignments
            ' and window tests always have a value; such tasks then land on today.
            Fields("PlanStart").Value = Now
        End If

        ' assign current date to null PlanComplete if needed
        If IsDBNull(Fields("PlanComplete").Value) Then
            Fields("PlanComplete").Value = Now
        End If
    End Sub

End Class
End Namespace
