' Builds a printed task list for one project, one row per task. On ReportStart the project's task
' assignments are loaded once into a shared DataView. Each detail row then filters that view to
' show the task's assignee initials. Callers must set mlProjectKey and s before the report runs,
' because both are read when it starts.
Namespace Reports.StandardReports
Public Class rptJobJacketTasks
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Private vAssigned As DataView
    Public mlProjectKey As Long
    ''' <summary>
    ''' Session used only to check the "client_hours" right and whether the login is a client or
    ''' vendor login.
    ''' </summary>
    Public s As GALTEVIO.Framework.DBSession
    ''' <summary>
    ''' Defaults to 1, which hides the Assigned To heading.
    ''' </summary>
    Public miShowSummaryTasksOnly As Integer = 1

    Public Sub New()
        InitializeComponent()
        loadLanguage("{'txtEstHrs':{},'txtStatus':{},'lblPlanComplete':{'FR':'Date d’échéance','stringKey':34275,'text':'Due Date','ES':'Fecha de vencimiento','DE':'Fälligkeitsdatum'},'txtPlanComplete':{},'txtTask':{'FR':'Tâche','stringKey':34276,'text':'task','ES':'Tarea','DE':'Aufgabe'},'lblPlanStart':{'FR':'Date de début','stringKey':34277,'text':'Start Date','ES':'Fecha de inicio','DE':'Startdatum'},'TextBox1':{'FR':'Horaire','stringKey':34278,'text':'Schedule','ES':'Horario','DE':'Zeitplan'},'txtPlanStart':{},'lblAssignedTo':{'FR':'Affecté à','stringKey':34279,'text':'Assigned To','ES':'Asignado a','DE':'Zugeordnet zu'},'lblTask':{'FR':'  Tâche','stringKey':34280,'text':'  Task','ES':'  Tarea','DE':'  Aufgabe'},'txtAssignedTo':{},'Field34':{'FR':'% Comp','stringKey':34281,'text':'% Comp','ES':'% Comp','DE':'% Comp'},'lblEstHours':{'FR':'Heures Est','stringKey':34282,'text':'Est Hours','ES':'Est Horas','DE':'Est Hours'}}")
    End Sub

    Private Sub rptJobJacketTasks_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart

        ' Runs before any detail row is formatted, so vAssigned is filled before
        ' GetAssignedInitals reads it.
        GetAssigned(mlProjectKey)

        ' In VB, Not binds tighter than And, so estimated hours are hidden only for client or
        ' vendor logins that lack the right.
        If Not s.Right("client_hours") And s.ClientVendorLogin Then
            Me.lblEstHours.Visible = False
            Me.txtEstHrs.Visible = False
        End If

        If miShowSummaryTasksOnly = 1 Then
            Me.lblAssignedTo.Visible = False
        End If

    End Sub

    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format

        ' A task with a non-empty TaskID gets it as a prefix, for example "3.1 - Design";
        ' otherwise only the name is shown.
        If m.OverrideNull(Fields("TaskID").Value.ToString).Length > 0 Then
            Me.txtTask.Text = Fields("TaskID").Value.ToString & " - " & Fields("TaskName").Value.ToString
        Else
            Me.txtTask.Text = Fields("TaskName").Value.ToString
        End If

        ' Indents 0.25 per level and narrows the width by the same amount, so level 2 starts at
        ' 0.5 and still ends at the same point.
        Me.txtTask.Left = m.OverrideNull(Fields("TaskLevel").Value, 0) * 0.25
        Me.txtTask.Width = lblTask.Width - (m.OverrideNull(Fields("TaskLevel").Value, 0)) * 0.25

        ' Rows whose TaskType resolves to 1 are shown in bold with the assignee column hidden; all
        ' other rows show initials.
        If m.OverrideBlank(Fields("TaskType").Value, 1, "") = 1 Then
            Me.txtTask.Font = New System.Drawing.Font(Me.txtTask.Font, System.Drawing.FontStyle.Bold)
            Me.txtStatus.Visible = True
            Me.txtEstHrs.Visible = True
            Me.txtPlanStart.Visible = True
            Me.txtPlanComplete.Visible = True
            Me.txtAssignedTo.Visible = False
            Me.txtPlanStart.Value = Modules.Reports.SourceFiles.Common.FormatDayMonthDate(Fields("PlanStart").Value)
            Me.txtPlanComplete.Value = Modules.Reports.SourceFiles.Common.FormatDayMonthDate(Fields("PlanComplete").Value)
        Else
            Me.txtTask.Font = New System.Drawing.Font(Me.txtTask.Font, System.Drawing.FontStyle.Regular)
            Me.txtEstHrs.Visible = True
            Me.txtStatus.Visible = True
            Me.txtPlanStart.Visible = True
            Me.txtPlanComplete.Visible = True
            Me.txtAssignedTo.Visible = True
            Me.txtAssignedTo.Text = GetAssignedInitals(Fields("TaskKey").Value)
            Me.txtPlanStart.Value = Modules.Reports.SourceFiles.Common.FormatDayMonthDate(Fields("PlanStart").Value)
            Me.txtPlanComplete.Value = Modules.Reports.SourceFiles.Common.FormatDayMonthDate(Fields("PlanComplete").Value)
        End If

    End Sub
    Private Function GetAssignedInitals(ByVal lTaskKey As Long) As String
        Dim sAssigned As String = ""
        ' Replacing the filter on each call reuses one preloaded view instead of querying once per
        ' row.
        vAssigned.RowFilter = "TaskKey = " & lTaskKey
        For Each oRow As DataRowView In vAssigned
            sAssigned = sAssigned & (oRow("Initials") & ",")
        Next
        ' Rows "AB" and "CD" build "AB,CD,"; the trailing comma is cut to give "AB,CD". No rows
        ' give an empty string.
        If Len(sAssigned) > 0 Then
            Return Left(sAssigned, Len(sAssigned) - 1)
        Else
            Return ""
        End If

    End Function
    Private Sub GetAssigned(ByVal lProjectKey As Long)
        Dim oData As New GALTEVIO.Framework.DAL
        oData.AddParameter("@ProjectKey", lProjectKey, 0, 0)
        ' Loads every assignment for the project through the stored procedure.
        vAssigned = oData.ExecuteDataView("sptTaskGetProjectAssignedList")
    End Sub

End Class
End Namespace
