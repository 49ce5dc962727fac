' Renders a project's task schedule as a section report: a group header with a "Schedule" banner
' and column labels, then one detail row per task. ReportStart loads every assignment of the
' project into a DataView once and hides columns based on the session's rights and a flag.
' Detail_Format then builds each row's task text, indent, bold style, dates and assignee initials,
' filtering that view per task. Callers must set s and mlProjectKey before running, since
' ReportStart reads both.
Namespace Reports.StandardReports
Partial Public Class rptLGJobJacketTasks

    Inherits GALTEVIO.Reports.Framework.ActiveReportBase


    ''' <summary>
    ''' Holds all assignment rows for the project. GetAssigned fills it once, and GetAssignedInitals
    ''' narrows it again for each task.
    ''' </summary>
    Private vAssigned As DataView
    ''' <summary>
    ''' Project whose assignments GetAssigned loads. It must be set before ReportStart fires.
    ''' </summary>
    Public mlProjectKey As Long
    ''' <summary>
    ''' Must be set before the report runs; ReportStart reads its rights and login type.
    ''' </summary>
    Public s As GALTEVIO.Framework.DBSession
    ''' <summary>
    ''' Only ReportStart reads this, and only the heading label depends on it. The detail cell for
    ''' assignees follows TaskType instead.
    ''' </summary>
    Public miShowSummaryTasksOnly As Integer = 1


#Region " ActiveReports Designer generated code "

    ''' <summary>
    ''' Sections are added as page header, group header, detail, group footer, page footer. Both
    ''' page sections and the group footer have zero height, so only the group header and detail
    ''' rows print.
    ''' </summary>
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Private lblTask As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblEstHours As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblPlanStart As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblPlanComplete As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblAssignedTo As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Field34 is the % Comp heading above txtStatus, which is bound to PercComp. TextBox1 is the
    ''' black Schedule banner spanning the full print width.
    ''' </summary>
    Private Field34 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' txtPlanStart, txtPlanComplete, txtAssignedTo and txtTask get their content in Detail_Format.
    ''' txtEstHrs and txtStatus are filled by their DataField bindings.
    ''' </summary>
    Private txtPlanStart As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPlanComplete As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtAssignedTo As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTask As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtEstHrs As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtStatus As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' The map is keyed by the control names created in InitializeComponent, each with default
        ' text and FR, ES and DE variants, so it runs after that call.
        loadLanguage("{'txtEstHrs':{},'txtStatus':{},'lblPlanComplete':{'FR':'Date d’échéance','stringKey':34358,'text':'Due Date','ES':'Fecha de vencimiento','DE':'Fälligkeitsdatum'},'txtPlanComplete':{},'txtTask':{'FR':'Tâche','stringKey':34359,'text':'task','ES':'Tarea','DE':'Aufgabe'},'lblPlanStart':{'FR':'Date de début','stringKey':34360,'text':'Start Date','ES':'Fecha de inicio','DE':'Startdatum'},'TextBox1':{'FR':'Horaire','stringKey':34361,'text':'Schedule','ES':'Horario','DE':'Zeitplan'},'txtPlanStart':{},'lblAssignedTo':{'FR':'Affecté à','stringKey':34362,'text':'Assigned To','ES':'Asignado a','DE':'Zugeordnet zu'},'lblTask':{'FR':'  Tâche','stringKey':34363,'text':'  Task','ES':'  Tarea','DE':'  Aufgabe'},'txtAssignedTo':{},'Field34':{'FR':'% Comp','stringKey':34364,'text':'% Comp','ES':'% Comp','DE':'% Comp'},'lblEstHours':{'FR':'Heures Est','stringKey':34365,'text':'Est Hours','ES':'Est Horas','DE':'Est Hours'}}")
    End Sub

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptLGJobJacketTasks))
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
        Me.Detail.Height = 0.1770833!
        Me.Detail.Name = "Detail"
        '
        'txtPlanStart
        '
        Me.txtPlanStart.Height = 0.125!
        Me.txtPlanStart.Left = 4.337!
        Me.txtPlanStart.Name = "txtPlanStart"
        Me.txtPlanStart.OutputFormat = resources.GetString("txtPlanStart.OutputFormat")
        Me.txtPlanStart.Style = "color: Black; font-family: Arial; font-size: 9pt; text-align: right; ddo-char-se" &
    "t: 1"
        Me.txtPlanStart.Text = Nothing
        Me.txtPlanStart.Top = 0!
        Me.txtPlanStart.Width = 1.14!
        '
        'txtPlanComplete
        '
        Me.txtPlanComplete.Height = 0.125!
        Me.txtPlanComplete.Left = 5.477!
        Me.txtPlanComplete.Name = "txtPlanComplete"
        Me.txtPlanComplete.OutputFormat = resources.GetString("txtPlanComplete.OutputFormat")
        Me.txtPlanComplete.Style = "color: Black; font-family: Arial; font-size: 9pt; text-align: right; ddo-char-se" &
    "t: 1"
        Me.txtPlanComplete.Top = 0!
        Me.txtPlanComplete.Width = 1.14!
        '
        'txtAssignedTo
        '
        Me.txtAssignedTo.Height = 0.125!
        Me.txtAssignedTo.Left = 6.617!
        Me.txtAssignedTo.Name = "txtAssignedTo"
        Me.txtAssignedTo.Style = "color: Black; font-family: Arial; font-size: 9pt; text-align: center; ddo-char-s" &
    "et: 1"
        Me.txtAssignedTo.Text = Nothing
        Me.txtAssignedTo.Top = 0!
        Me.txtAssignedTo.Width = 0.7580004!
        '
        'txtTask
        '
        Me.txtTask.Height = 0.125!
        Me.txtTask.Left = 0.02083335!
        Me.txtTask.Name = "txtTask"
        Me.txtTask.OutputFormat = resources.GetString("txtTask.OutputFormat")
        Me.txtTask.Style = "color: Black; font-family: Arial; font-size: 9pt; text-align: left; ddo-char-set:" &
    " 1"
        Me.txtTask.Text = "task"
        Me.txtTask.Top = 0!
        Me.txtTask.Width = 3.126167!
        '
        'txtEstHrs
        '
        Me.txtEstHrs.DataField = "EstHours"
        Me.txtEstHrs.Height = 0.125!
        Me.txtEstHrs.Left = 3.697!
        Me.txtEstHrs.Name = "txtEstHrs"
        Me.txtEstHrs.OutputFormat = resources.GetString("txtEstHrs.OutputFormat")
        Me.txtEstHrs.Style = "color: Black; font-family: Arial; font-size: 9pt; text-align: center; ddo-char-s" &
    "et: 1"
        Me.txtEstHrs.Text = Nothing
        Me.txtEstHrs.Top = 0!
        Me.txtEstHrs.Width = 0.64!
        '
        'txtStatus
        '
        Me.txtStatus.DataField = "PercComp"
        Me.txtStatus.Height = 0.125!
        Me.txtStatus.Left = 3.147!
        Me.txtStatus.Name = "txtStatus"
        Me.txtStatus.Style = "color: Black; font-family: Arial; font-size: 9pt; text-align: center; ddo-char-s" &
    "et: 1"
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
        Me.lblTask.Style = "background-color: rgb(255,255,255); color: Black; font-family: Arial; font-size: " &
    "9pt; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.lblTask.Text = "  Task"
        Me.lblTask.Top = 0.1770833!
        Me.lblTask.Width = 3.126167!
        '
        'lblEstHours
        '
        Me.lblEstHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblEstHours.Height = 0.15625!
        Me.lblEstHours.Left = 3.697!
        Me.lblEstHours.Name = "lblEstHours"
        Me.lblEstHours.Style = "background-color: rgb(255,255,255); color: Black; font-family: Arial; font-size: " &
    "9pt; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.lblEstHours.Text = "Est Hours"
        Me.lblEstHours.Top = 0.177!
        Me.lblEstHours.Width = 0.64!
        '
        'lblPlanStart
        '
        Me.lblPlanStart.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblPlanStart.Height = 0.15625!
        Me.lblPlanStart.Left = 4.337!
        Me.lblPlanStart.Name = "lblPlanStart"
        Me.lblPlanStart.Style = "background-color: rgb(255,255,255); color: Black; font-family: Arial; font-size: " &
    "9pt; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.lblPlanStart.Text = "Start Date"
        Me.lblPlanStart.Top = 0.177!
        Me.lblPlanStart.Width = 1.14!
        '
        'lblPlanComplete
        '
        Me.lblPlanComplete.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblPlanComplete.Height = 0.15625!
        Me.lblPlanComplete.Left = 5.477!
        Me.lblPlanComplete.Name = "lblPlanComplete"
        Me.lblPlanComplete.Style = "background-color: rgb(255,255,255); color: Black; font-family: Arial; font-size: " &
    "9pt; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.lblPlanComplete.Text = "Due Date"
        Me.lblPlanComplete.Top = 0.177!
        Me.lblPlanComplete.Width = 1.14!
        '
        'lblAssignedTo
        '
        Me.lblAssignedTo.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblAssignedTo.Height = 0.15625!
        Me.lblAssignedTo.Left = 6.617!
        Me.lblAssignedTo.Name = "lblAssignedTo"
        Me.lblAssignedTo.Style = "background-color: rgb(255,255,255); color: Black; font-family: Arial; font-size: " &
    "9pt; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.lblAssignedTo.Text = "Assigned To"
        Me.lblAssignedTo.Top = 0.177!
        Me.lblAssignedTo.Width = 0.7580004!
        '
        'Field34
        '
        Me.Field34.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field34.DataField = "%"
        Me.Field34.Height = 0.15625!
        Me.Field34.Left = 3.147!
        Me.Field34.Name = "Field34"
        Me.Field34.Style = "background-color: rgb(255,255,255); color: Black; font-family: Arial; font-size: " &
    "9pt; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.Field34.Text = "% Comp"
        Me.Field34.Top = 0.177!
        Me.Field34.Width = 0.5500003!
        '
        'TextBox1
        '
        Me.TextBox1.Height = 0.1875!
        Me.TextBox1.Left = 0.021!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "background-color: Black; color: White; font-family: Arial; font-size: 10pt; font" &
    "-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox1.Text = "Schedule"
        Me.TextBox1.Top = 0!
        Me.TextBox1.Width = 7.354167!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Height = 0!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'rptLGJobJacketTasks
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
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-" &
                    "weight: bold; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit;" &
                    " font-weight: bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: in" &
                    "herit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-" &
                    "weight: bold; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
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

#End Region

    ''' <summary>
    ''' The assignment list is loaded first because every detail row reads it.
    ''' </summary>
    Private Sub rptLGJobJacketTasks_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart

        'OnProject key 
        GetAssigned(mlProjectKey)
        ' Both conditions must hold. A login that is not a client or vendor keeps the hours column
        ' even without the right.
        If s.Right("client_hours") = False And s.ClientVendorLogin = True Then
            ' Label and detail cell are hidden together. Because every Left is fixed, the column's
            ' space stays blank rather than closing up.
            Me.lblEstHours.Visible = False
            Me.txtEstHrs.Visible = False
        End If

        ' The default of 1 hides the Assigned To heading.
        If Me.miShowSummaryTasksOnly = 1 Then

            Me.lblAssignedTo.Visible = False

        End If

    End Sub

    ''' <summary>
    ''' Runs for each detail row before it prints. Both branches set every visibility flag, because
    ''' the same controls serve all rows and a value left from one row would carry into the next.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        ' A TaskID is shown as a prefix, as in "ID - Name".
        If m.OverrideNull(Me.Fields("TaskID").Value.ToString).Length > 0 Then
            Me.txtTask.Text = Fields("TaskID").Value.ToString + " - " + Fields("TaskName").Value.ToString
        Else
            Me.txtTask.Text = Fields("TaskName").Value.ToString
        End If
        ' Indents the task text 0.25 inch per TaskLevel. For example, level 2 starts at 0.5.
        Me.txtTask.Left = m.OverrideNull(Fields("TaskLevel").Value, 0L) * 0.25

        ' Shrinks the width by the same indent so the right edge stays at the Task column's edge.
        ' At level 2 this gives 3.126 - 0.5 = 2.626.
        Me.txtTask.Width = Me.lblTask.Width - m.OverrideNull(Fields("TaskLevel").Value, 0L) * 0.25
        ' TaskType 1 rows are shown in bold, and their assignee initials are hidden.
        If m.OverrideBlank(Fields("TaskType").Value, 1L, "") = 1 Then
            ' The same text box is reused for every row, so the font is set in both branches.
            ' Otherwise bold would carry into the rows that follow a summary task.
            Me.txtTask.Font = New Font(Me.txtTask.Font, FontStyle.Bold)
            Me.txtStatus.Visible = True
            Me.txtEstHrs.Visible = True
            Me.txtPlanStart.Visible = True
            Me.txtPlanComplete.Visible = True
            Me.txtAssignedTo.Visible = False
            ' Dates are formatted in code and assigned to Value, so the text comes from
            ' FormatDayMonthDate.
            txtPlanStart.Value = GALTEVIO.Modules.Reports.SourceFiles.Common.FormatDayMonthDate(Fields("PlanStart").Value)
            txtPlanComplete.Value = GALTEVIO.Modules.Reports.SourceFiles.Common.FormatDayMonthDate(Fields("PlanComplete").Value)
        Else
            Me.txtTask.Font = New Font(Me.txtTask.Font, FontStyle.Regular)
            Me.txtEstHrs.Visible = True
            Me.txtStatus.Visible = True
            Me.txtPlanStart.Visible = True
            Me.txtPlanComplete.Visible = True
            Me.txtAssignedTo.Visible = True

            ' CLng fails if TaskKey is null, so every non-summary row needs a key.
            Me.txtAssignedTo.Text = GetAssignedInitals(CLng(Fields("TaskKey").Value))
            Me.txtPlanStart.Value = GALTEVIO.Modules.Reports.SourceFiles.Common.FormatDayMonthDate(Fields("PlanStart").Value)
            Me.txtPlanComplete.Value = GALTEVIO.Modules.Reports.SourceFiles.Common.FormatDayMonthDate(Fields("PlanComplete").Value)
        End If
    End Sub
    ''' <summary>
    ''' Joins the Initials of each assignment row for one task into a comma-separated list, in the
    ''' order the view returns them.
    ''' </summary>
    Private Function GetAssignedInitals(ByVal lTaskKey As Long) As String

        Dim rowView As DataRowView

        GetAssignedInitals = ""

        ' The view holds every assignment for the project, so the filter is replaced for each
        ' task. Detail_Format only calls here after ReportStart has loaded the view.
        vAssigned.RowFilter = "TaskKey = " & lTaskKey
        For Each rowView In vAssigned
            GetAssignedInitals = GetAssignedInitals & rowView("Initials") & ","
        Next
        ' Strips the trailing comma. For example, "AB,CD," becomes "AB,CD". A task with no
        ' assignees returns an empty string.
        If Len(GetAssignedInitals) > 0 Then
            GetAssignedInitals = Left(GetAssignedInitals, Len(GetAssignedInitals) - 1)
        Else
            GetAssignedInitals = ""
        End If


    End Function

    Private Sub GetAssigned(ByVal lProjectKey As Long)
        Dim oData As New GALTEVIO.Framework.DAL 'Data Access Layer
        oData.AddParameter("@ProjectKey", lProjectKey, 0, 0)
        vAssigned = oData.ExecuteDataView("sptTaskGetProjectAssignedList")
    End Sub

End Class
End Namespace
