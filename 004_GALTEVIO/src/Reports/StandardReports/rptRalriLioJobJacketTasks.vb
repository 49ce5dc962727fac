' Prints a project's task schedule as a section report: a group header with a black title bar and
' column captions, then one detail row per task from the report's data source. ReportStart runs
' first: it loads every assignment for mlProjectKey into the shared view vAssigned and hides
' columns based on the session in s. Detail_Format then builds each row's task text, indent, style
' and dates. For rows that are not type 1, it calls GetAssignedInitals, which re-filters vAssigned
' for that task. The caller must set mlProjectKey and s before running the report.
Imports GALTEVIO.Modules.Reports.SourceFiles
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.SectionReportModel


Namespace Reports.StandardReports
Partial Public Class rptRalriLioJobJacketTasks
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    'Data Object for Tasks Assigned
    Private vAssigned As DataView

    'Properties set by Calling Program
    Public mlProjectKey As Long
    ''' <summary>
    ''' Must be set before the report runs, because ReportStart reads its rights and login type.
    ''' </summary>
    Public s As GALTEVIO.Framework.DBSession
    ''' <summary>
    ''' When this is 1 (the default), ReportStart hides the Assigned To caption; any other value
    ''' leaves it shown.
    ''' </summary>
    Public miShowSummaryTasksOnly As Integer = 1

    ''' <summary>
    ''' These sections are declared WithEvents so Detail_Format can handle Detail.Format by name.
    ''' </summary>
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    ''' <summary>
    ''' Each lbl control is a caption in GroupHeader1 with the same Left and Width as its detail
    ''' column. Field34 captions the PercComp column, and TextBox1 is the full-width title bar above
    ''' them.
    ''' </summary>
    Private lblTask As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblEstHours As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblPlanStart As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblPlanComplete As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblAssignedTo As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field34 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPlanStart As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPlanComplete As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtAssignedTo As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTask As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtEstHrs As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtStatus As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Keys are the control names declared above, each with per-language text and a string key.
        ' Empty objects belong to controls whose text comes from data or from Detail_Format, so
        ' they carry no caption.
        loadLanguage("{'txtEstHrs':{},'txtStatus':{},'lblPlanComplete':{'FR':'Date d’échéance','stringKey':34386,'text':'Due Date','ES':'Fecha de vencimiento','DE':'Fälligkeitsdatum'},'txtPlanComplete':{},'txtTask':{'FR':'Tâche','stringKey':34387,'text':'task','ES':'Tarea','DE':'Aufgabe'},'lblPlanStart':{'FR':'Date de début','stringKey':34388,'text':'Start Date','ES':'Fecha de inicio','DE':'Startdatum'},'TextBox1':{'FR':'Horaire','stringKey':34389,'text':'Schedule','ES':'Horario','DE':'Zeitplan'},'txtPlanStart':{},'lblAssignedTo':{'FR':'Affecté à','stringKey':34390,'text':'Assigned To','ES':'Asignado a','DE':'Zugeordnet zu'},'lblTask':{'FR':'  Tâche','stringKey':34391,'text':'  Task','ES':'  Tarea','DE':'  Aufgabe'},'txtAssignedTo':{},'Field34':{'FR':'% Comp','stringKey':34392,'text':'% Comp','ES':'% Comp','DE':'% Comp'},'lblEstHours':{'FR':'Heures Est','stringKey':34393,'text':'Est Hours','ES':'Est Horas','DE':'Est Hours'}}")
    End Sub

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptRalriLioJobJacketTasks))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtPlanStart = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPlanComplete = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAssignedTo = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTask = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstHrs = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtStatus = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.lblTask = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblEstHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblPlanStart = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblPlanComplete = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblAssignedTo = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field34 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        CType(Me.txtPlanStart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPlanComplete, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAssignedTo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTask, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstHrs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTask, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblEstHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPlanStart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPlanComplete, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblAssignedTo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field34, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.ColumnSpacing = 0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPlanStart, Me.txtPlanComplete, Me.txtAssignedTo, Me.txtTask, Me.txtEstHrs, Me.txtStatus})
        Me.Detail.Height = 0.15625!
        Me.Detail.Name = "Detail"
        '
        'txtPlanStart
        '
        Me.txtPlanStart.Height = 0.125!
        Me.txtPlanStart.Left = 4.648!
        Me.txtPlanStart.Name = "txtPlanStart"
        Me.txtPlanStart.OutputFormat = resources.GetString("txtPlanStart.OutputFormat")
        Me.txtPlanStart.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtPlanStart.Text = Nothing
        Me.txtPlanStart.Top = 0!
        Me.txtPlanStart.Width = 0.88!
        '
        'txtPlanComplete
        '
        Me.txtPlanComplete.Height = 0.125!
        Me.txtPlanComplete.Left = 5.528!
        Me.txtPlanComplete.Name = "txtPlanComplete"
        Me.txtPlanComplete.OutputFormat = resources.GetString("txtPlanComplete.OutputFormat")
        Me.txtPlanComplete.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtPlanComplete.Text = Nothing
        Me.txtPlanComplete.Top = 0!
        Me.txtPlanComplete.Width = 0.88!
        '
        'txtAssignedTo
        '
        Me.txtAssignedTo.Height = 0.125!
        Me.txtAssignedTo.Left = 6.408!
        Me.txtAssignedTo.Name = "txtAssignedTo"
        Me.txtAssignedTo.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
        Me.txtAssignedTo.Text = Nothing
        Me.txtAssignedTo.Top = 0!
        Me.txtAssignedTo.Width = 0.967!
        '
        'txtTask
        '
        Me.txtTask.Height = 0.125!
        Me.txtTask.Left = 0.02083335!
        Me.txtTask.Name = "txtTask"
        Me.txtTask.OutputFormat = resources.GetString("txtTask.OutputFormat")
        Me.txtTask.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtTask.Text = "task"
        Me.txtTask.Top = 0!
        Me.txtTask.Width = 3.377167!
        '
        'txtEstHrs
        '
        Me.txtEstHrs.DataField = "EstHours"
        Me.txtEstHrs.Height = 0.125!
        Me.txtEstHrs.Left = 3.948!
        Me.txtEstHrs.Name = "txtEstHrs"
        Me.txtEstHrs.OutputFormat = resources.GetString("txtEstHrs.OutputFormat")
        Me.txtEstHrs.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
        Me.txtEstHrs.Text = Nothing
        Me.txtEstHrs.Top = 0!
        Me.txtEstHrs.Width = 0.7!
        '
        'txtStatus
        '
        Me.txtStatus.DataField = "PercComp"
        Me.txtStatus.Height = 0.125!
        Me.txtStatus.Left = 3.398!
        Me.txtStatus.Name = "txtStatus"
        Me.txtStatus.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
        Me.txtStatus.Text = Nothing
        Me.txtStatus.Top = 0!
        Me.txtStatus.Width = 0.55!
        '
        'PageHeader
        '
        Me.PageHeader.Height = 0!
        Me.PageHeader.Name = "PageHeader"
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0!
        Me.PageFooter.Name = "PageFooter"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblTask, Me.lblEstHours, Me.lblPlanStart, Me.lblPlanComplete, Me.lblAssignedTo, Me.Field34, Me.TextBox1})
        Me.GroupHeader1.Height = 0.3645833!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'lblTask
        '
        Me.lblTask.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTask.Height = 0.15625!
        Me.lblTask.Left = 0.02083335!
        Me.lblTask.Name = "lblTask"
        Me.lblTask.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: left; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.lblTask.Text = "  Task"
        Me.lblTask.Top = 0.1770833!
        Me.lblTask.Width = 3.377167!
        '
        'lblEstHours
        '
        Me.lblEstHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstHours.Height = 0.15625!
        Me.lblEstHours.Left = 3.948!
        Me.lblEstHours.Name = "lblEstHours"
        Me.lblEstHours.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: center; vertical-" &
    "align: middle; ddo-char-set: 1"
        Me.lblEstHours.Text = "Est Hours"
        Me.lblEstHours.Top = 0.177!
        Me.lblEstHours.Width = 0.7!
        '
        'lblPlanStart
        '
        Me.lblPlanStart.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblPlanStart.Height = 0.15625!
        Me.lblPlanStart.Left = 4.648!
        Me.lblPlanStart.Name = "lblPlanStart"
        Me.lblPlanStart.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: center; vertical-" &
    "align: middle; ddo-char-set: 1"
        Me.lblPlanStart.Text = "Start Date"
        Me.lblPlanStart.Top = 0.177!
        Me.lblPlanStart.Width = 0.88!
        '
        'lblPlanComplete
        '
        Me.lblPlanComplete.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblPlanComplete.Height = 0.15625!
        Me.lblPlanComplete.Left = 5.528!
        Me.lblPlanComplete.Name = "lblPlanComplete"
        Me.lblPlanComplete.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: center; vertical-" &
    "align: middle; ddo-char-set: 1"
        Me.lblPlanComplete.Text = "Due Date"
        Me.lblPlanComplete.Top = 0.177!
        Me.lblPlanComplete.Width = 0.88!
        '
        'lblAssignedTo
        '
        Me.lblAssignedTo.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblAssignedTo.Height = 0.15625!
        Me.lblAssignedTo.Left = 6.408!
        Me.lblAssignedTo.Name = "lblAssignedTo"
        Me.lblAssignedTo.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: center; vertical-" &
    "align: middle; ddo-char-set: 1"
        Me.lblAssignedTo.Text = "Assigned To"
        Me.lblAssignedTo.Top = 0.177!
        Me.lblAssignedTo.Width = 0.967!
        '
        'Field34
        '
        Me.Field34.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field34.DataField = "%"
        Me.Field34.Height = 0.15625!
        Me.Field34.Left = 3.398!
        Me.Field34.Name = "Field34"
        Me.Field34.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: center; vertical-" &
    "align: middle; ddo-char-set: 1"
        Me.Field34.Text = "% Comp"
        Me.Field34.Top = 0.177!
        Me.Field34.Width = 0.55!
        '
        'TextBox1
        '
        Me.TextBox1.Height = 0.1875!
        Me.TextBox1.Left = 0.021!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "background-color: Black; color: White; font-size: 8pt; font-weight: bold; text-a" &
    "lign: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox1.Text = "Schedule"
        Me.TextBox1.Top = 0!
        Me.TextBox1.Width = 7.354167!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Height = 0!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'rptRalriLioJobJacketTasks
        '
        Me.MasterReport = False
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.4375!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" &
            "size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; " &
            "font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" &
            "size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        CType(Me.txtPlanStart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPlanComplete, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAssignedTo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTask, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstHrs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStatus, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTask, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblEstHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPlanStart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPlanComplete, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblAssignedTo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field34, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#Region "Load Language Labels"

    ''' <summary>
    ''' Raised once through Handles MyBase.ReportStart, before any section formats.
    ''' </summary>
    Private Sub rptJobJacketTasks_ReportStart(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
        ' Must run before any detail row formats, because GetAssignedInitals filters vAssigned and
        ' it is Nothing until this call.
        GetAssigned((mlProjectKey))

        ' Hides the hours only when both hold: the login is a client or vendor and it lacks the
        ' "client_hours" right. Not binds tighter than And here.
        If Not s.Right("client_hours") And s.ClientVendorLogin Then
            lblEstHours.Visible = False
            txtEstHrs.Visible = False
        End If
        ' Only the header label is hidden here. Row visibility is set per row in Detail_Format.
        If miShowSummaryTasksOnly = 1 Then
            lblAssignedTo.Visible = False
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Runs once per data row. txtEstHrs and txtStatus fill themselves through their DataField
    ''' bindings; this handler sets the task text, geometry and dates.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As EventArgs) Handles Detail.Format
        ' A non-empty ID is joined to the name, so ID "3.1" and name "Design" give "3.1 - Design".
        ' Otherwise only the name prints.
        If m.OverrideNull(Fields("TaskID").Value.ToString()).Length > 0 Then
            txtTask.Text = Fields("TaskID").Value.ToString & " - " & Fields("TaskName").Value.ToString
        Else
            txtTask.Text = Fields("TaskName").Value.ToString
        End If
        ' Indents a quarter inch per task level, with a null level treated as 0. Level 2 gives
        ' Left 0.5.
        txtTask.Left = CSng((m.OverrideNull(Fields("TaskLevel").Value, 0)) * 0.25)
        ' Shrinks the width by the same indent so the right edge stays at the header label's right
        ' edge. Level 2 gives 3.377 - 0.5 = 2.877.
        txtTask.Width = CSng(CSng(lblTask.Width) - (m.OverrideNull(Fields("TaskLevel").Value, 0)) * 0.25)

        ' Rows whose TaskType is 1 print bold with the assignee column hidden. Every other type
        ' prints regular with initials.
        If m.OverrideBlank(Fields("TaskType").Value, 1, "") = 1 Then ' Milestone
            txtTask.Font = New Drawing.Font(txtTask.Font, Drawing.FontStyle.Bold)
            txtStatus.Visible = True
            txtEstHrs.Visible = True
            txtPlanStart.Visible = True
            txtPlanComplete.Visible = True
            txtAssignedTo.Visible = False

            ' Dates are set through Value after formatting by Common.FormatDayMonthDate, not
            ' through a DataField binding.
            txtPlanStart.Value = Common.FormatDayMonthDate(Fields("PlanStart").Value)
            txtPlanComplete.Value = Common.FormatDayMonthDate(Fields("PlanComplete").Value)
        Else
            ' Font and visibility are set in both branches because control settings carry over
            ' from the previous detail row.
            txtTask.Font = New Drawing.Font(txtTask.Font, Drawing.FontStyle.Regular)
            txtEstHrs.Visible = True
            txtStatus.Visible = True
            txtPlanStart.Visible = True
            txtPlanComplete.Visible = True
            txtAssignedTo.Visible = True

            ' Each non-type-1 row costs one filter pass over the project-wide view loaded in
            ' ReportStart.
            txtAssignedTo.Text = GetAssignedInitals(Fields("TaskKey").Value)
            txtPlanStart.Value = Common.FormatDayMonthDate(Fields("PlanStart").Value)
            txtPlanComplete.Value = Common.FormatDayMonthDate(Fields("PlanComplete").Value)
        End If

    End Sub

    ''' <summary>
    ''' Returns the Initials of every assignment row for one task, joined by commas in the view's
    ''' row order.
    ''' </summary>
    Private Function GetAssignedInitals(ByVal lTaskKey As Long) As String
        Dim sInitials As String = ""
        Dim r As DataRowView

        ' The one shared view is re-filtered for each task, so the rows it holds belong only to
        ' the current task.
        vAssigned.RowFilter = "TaskKey = " & lTaskKey
        For Each r In vAssigned
            sInitials &= r("Initials") & ","
        Next

        ' Drops the trailing comma, so "AB,CD," becomes "AB,CD". A task with no assignees gives
        ' "".
        If Len(sInitials) > 0 Then
            GetAssignedInitals = Left$(sInitials, Len(sInitials) - 1)
        Else
            GetAssignedInitals = ""
        End If

    End Function

    ''' <summary>
    ''' Fetches all assignments for the project in one stored-procedure call and replaces vAssigned.
    ''' Per-task lookups then filter that view instead of querying the database again.
    ''' </summary>
    Private Sub GetAssigned(ByVal lProjectKey As Long)

        Dim d As GALTEVIO.Framework.DAL = New GALTEVIO.Framework.DAL
        d.AddParameter("@ProjectKey", lProjectKey, 0, 0)
        vAssigned = d.ExecuteDataView("sptTaskGetProjectAssignedList")

    End Sub

End Class
End Namespace
