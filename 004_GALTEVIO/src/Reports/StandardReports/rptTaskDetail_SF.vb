' Lays out the task detail subreport, one row per task, with optional hour columns. ReportStart
' runs first: it can hide the estimated and actual hour columns and give their width to the date
' columns, then it loads the project's assignment list once into vInitials. Each Detail_Format
' call reads the current task's fields and indents the task name by its level. For TaskType 1 rows
' it hides the status, date, percent, comment and assignee columns. For other rows it fills those
' columns, building the initials by filtering the cached view.
Namespace Reports.StandardReports
Partial Public Class rptTaskDetail_SF
	''' <summary>
	''' Holds every assignment row for the project, loaded in ReportStart. Detail_Format depends on
	''' it being filled before the first detail row formats.
	''' </summary>
	Private vInitials As DataView
	''' <summary>
	''' Must be set by the caller before the report starts. ReportStart reads it for the layout, and
	''' Detail_Format reads it for each row's hour fields.
	''' </summary>
	Public bHideHours As Boolean

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        loadLanguage("{'txtComments':{},'txtEstHrs':{},'txtPlanStart':{},'txtStatus':{},'lblPlanComplete':{'FR':'Due','stringKey':34731,'text':'Due','ES':'pendiente','DE':'es ist an der Zeit'},'lblActHours':{'FR':'Loi Hrs','stringKey':34732,'text':'Act Hrs','ES':'Act Hrs','DE':'Act Hrs'},'S_36079':{'text':'GREEN','DE':'Grün','stringKey':36079,'ES':'Verde','FR':'Vert'},'txtPlanComplete':{},'Field45':{'FR':'Commentaires','stringKey':34733,'text':'Comments','ES':'Comentarios','DE':'Kommentare'},'txtTask':{'FR':'Tâche','stringKey':34730,'text':'task','ES':'Tarea','DE':'Aufgabe'},'S_36080':{'text':'YELLOW','DE':'Gelb','stringKey':36080,'ES':'Amarillo','FR':'Jaune'},'S_36081':{'text':'RED','DE':'Rot','stringKey':36081,'ES':'Rojo','FR':'Rouge'},'Field43':{'FR':'% Comp','stringKey':34735,'text':'% Comp','ES':'% Comp','DE':'% Comp'},'lblPlanStart':{'FR':'Commencer','stringKey':34736,'text':'Start','ES':'Empezar','DE':'Starten'},'txtActHours':{},'lblTask':{'FR':'Tâche','stringKey':34737,'text':'Task','ES':'Tarea','DE':'Aufgabe'},'txtAssignedTo':{},'Field44':{'FR':'Affecté à','stringKey':34734,'text':'Assigned To','ES':'Asignado a','DE':'Zugeordnet zu'},'Field34':{'FR':'Statut','stringKey':34738,'text':'Status','ES':'Estado','DE':'Status'},'txtPerc':{},'lblEstHours':{'FR':'Heures Est','stringKey':34739,'text':'Est Hours','ES':'Est Horas','DE':'Est Hours'}}")
    End Sub


	Private Sub rptTaskDetail_SF_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart

        setLayout(Me, "", 1, "", 1, Nothing, "")
		If bHideHours Then
            lblEstHours.Visible = False
            ' The start column moves into the freed slot and takes half of the estimate column's
            ' width; the due column takes the other half. For example, with an estimate width of
            ' 1.0 and a start width of 0.8, start becomes 1.3 wide at the estimate's old left.
            lblPlanStart.Left = lblEstHours.Left
            lblPlanStart.Width = lblPlanStart.Width + lblEstHours.Width / 2
            ' The due label is placed right after the widened start label, so the two stay
            ' adjacent.
            lblPlanComplete.Left = lblPlanStart.Left + lblPlanStart.Width
            lblPlanComplete.Width = lblPlanComplete.Width + lblEstHours.Width / 2

            lblActHours.Visible = False
            txtEstHrs.Visible = False
            ' Text boxes copy the already adjusted label geometry, so the labels must be moved
            ' first.
            txtPlanStart.Left = lblPlanStart.Left
            txtPlanStart.Width = lblPlanStart.Width
            txtPlanComplete.Left = lblPlanComplete.Left
            txtPlanComplete.Width = lblPlanComplete.Width
            txtActHours.Visible = False
        End If

        ' Runs once per report run, so each row can look up its initials in memory instead of
        ' querying.
        GetAssigned(CLng(Me.Fields("ProjectKey").Value))


    End Sub


    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        If OverrideNull(Me.Fields("TaskID").Value).Length > 0 Then
            Me.txtTask.Text = OverrideNull(Me.Fields("TaskID").Value) + " - " + OverrideNull(Me.Fields("TaskName").Value)
        Else
            Me.txtTask.Text = OverrideNull(Me.Fields("TaskName").Value)
        End If
        ' Each level indents by 0.2 and narrows by the same amount, so the right edge stays fixed.
        ' At TaskLevel 2 the box starts 0.4 to the right and is 0.4 narrower.
        Me.txtTask.Left = Me.lblTask.Left + Me.Fields("TaskLevel").Value * 0.2
        Me.txtTask.Width = Me.lblTask.Width - Me.Fields("TaskLevel").Value * 0.2

        If Me.Fields("TaskType").Value = 1 Then
            Me.txtTask.Font = New System.Drawing.Font(Me.txtTask.Font, System.Drawing.FontStyle.Bold)
            Me.txtStatus.Visible = False
            Me.txtPlanStart.Visible = False
            Me.txtPlanComplete.Visible = False
            ' Hours show only when TrackBudget is 1 and bHideHours is off; a null TrackBudget
            ' counts as 0.
            If OverrideNull(Me.Fields("TrackBudget").Value, 0) = 1 Then
                Me.txtEstHrs.Visible = Not bHideHours
                Me.txtActHours.Visible = Not bHideHours
            Else
                Me.txtEstHrs.Visible = False
                Me.txtActHours.Visible = False
            End If
            Me.txtPerc.Visible = False
            Me.txtComments.Visible = False
            Me.txtAssignedTo.Visible = False

        Else
            Me.txtTask.Font = New System.Drawing.Font(Me.txtTask.Font, System.Drawing.FontStyle.Regular)
            Me.txtStatus.Visible = True
            Me.txtPlanStart.Visible = True
            Me.txtPlanComplete.Visible = True
            If OverrideNull(Me.Fields("TrackBudget").Value, 0) = 1 Then
                Me.txtEstHrs.Visible = Not bHideHours
                Me.txtActHours.Visible = Not bHideHours
            Else
                Me.txtEstHrs.Visible = False
                Me.txtActHours.Visible = False
            End If
            Me.txtPerc.Visible = True
            Me.txtComments.Visible = True
            Me.txtAssignedTo.Visible = True
            ' Any status other than 1, 2 or 3 falls back to the green text.
            Select Case Me.Fields("TaskStatus").Value
                Case 1
                    Me.txtStatus.Text = localize("|36079|GREEN|")
                Case 2
                    Me.txtStatus.Text = localize("|36080|YELLOW|")
                Case 3
                    Me.txtStatus.Text = localize("|36081|RED|")
                Case Else
                    Me.txtStatus.Text = localize("|36079|GREEN|")
            End Select

            Me.txtAssignedTo.Text = GetAssignedInitals(Me.Fields("TaskKey").Value)

            Me.txtPlanStart.Text = FormatDayDate(Me.Fields("PlanStart").Value)
            Me.txtPlanComplete.Text = FormatDayDate(Me.Fields("PlanComplete").Value)

        End If

    End Sub

    Private Sub GetAssigned(ByVal lProjectKey As Long)
        Dim oData As New GALTEVIO.Framework.DAL()
        oData.AddParameter("@ProjectKey", SqlDbType.Int, lProjectKey)
        vInitials = oData.ExecuteDataView("sptTaskGetProjectAssignedList")

    End Sub

    Private Function GetAssignedInitals(ByVal lTaskKey As Long) As String
        Dim sAssigned As String = ""
        Dim drv As DataRowView
        ' Reapplying the filter for each task narrows the shared view to that task's rows only.
        vInitials.RowFilter = "TaskKey = " & lTaskKey

        For Each drv In vInitials
            sAssigned &= drv("Initials") & ","
        Next

        ' Removes the trailing comma, so "AB,CD," becomes "AB,CD"; a task with no assignees yields
        ' an empty string.
        If Len(sAssigned) > 0 Then
            Return Left(sAssigned, Len(sAssigned) - 1)
        Else
            Return ""
        End If
    End Function


    Public Function FormatDayDate(ByVal dte As Object) As String
        If ValueExists(dte) Then
            ' Produces short weekday, day and month text, for example "Mon 3-Mar"; a value that
            ' fails ValueExists gives an empty string.
            Return Format(dte, "ddd d-MMM")
        Else
            Return ""
        End If
    End Function
End Class
End Namespace
