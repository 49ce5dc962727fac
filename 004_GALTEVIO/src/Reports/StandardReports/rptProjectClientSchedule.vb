' Prints a schedule report with a client, project and optional team heading, followed by one row
' per task. The caller sets the public fields and flags before the report starts, because
' ReportStart reads them once to fill the heading and to hide, move or widen columns. After that,
' Detail1_Format styles the task name separately for each row.
Namespace Reports.StandardReports
Partial Public Class rptProjectClientSchedule
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    ''' <summary>
    ''' These strings are copied into the heading controls only at ReportStart, so changes made
    ''' after the report starts are not shown.
    ''' </summary>
    Public clientLabel As String = ""
    Public clientFullName As String = ""
    Public projectFullName As String = ""
    Public teamName As String = ""

    ''' <summary>
    ''' These flags default to False, so any column the caller does not switch on is hidden.
    ''' </summary>
    Public includeDueComment As Boolean
    Public includeAssignedUsers As Boolean
    Public includePlanStartDate As Boolean

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' The text maps each control name to its captions in several languages, and the value
        ' boxes have empty entries.
        loadLanguage("{'txtDueDate':{'FR':'Date d’échéance','stringKey':34533,'text':'Due Date','ES':'Fecha de vencimiento','DE':'Fälligkeitsdatum'},'txtProjectLabel':{'FR':'Projet:','stringKey':34534,'text':'Project:','ES':'Proyecto:','DE':'Projekt:'},'txtDueBy':{},'txtTeam':{},'TextBox4':{},'txtTeamLabel':{'FR':'Équipe:','stringKey':34535,'text':'Team:','ES':'Equipo:','DE':'Team:'},'txtUsersHeading':{'FR':'Assignés','stringKey':34536,'text':'Assigned','ES':'Asignado','DE':'Zugewiesen'},'txtTask':{'FR':'Tâche','stringKey':34537,'text':'Task','ES':'Tarea','DE':'Aufgabe'},'txtClientLabel':{},'txtTaskName':{},'txtProject':{},'txtDueByHeading':{'FR':'Commentaire','stringKey':34539,'text':'Comment','ES':'Comentario','DE':'Kommentar'},'txtStartDate':{'FR':'Date de début','stringKey':34538,'text':'Start Date','ES':'Fecha de inicio','DE':'Startdatum'},'txtClient':{},'txtDueDateValue':{},'txtUsers':{},'txtStartDateValue':{}}")
    End Sub

    Private Sub rptProjectClientSchedule_ReportStart(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        setLayout("")

        ' A colon is always appended, so an empty clientLabel prints only ":".
        Me.txtClientLabel.Text = Me.clientLabel & ":"
        Me.txtClient.Text = Me.clientFullName
        Me.txtProject.Text = Me.projectFullName

        ' With no team, the team row is hidden and the client and project rows move down by 0.19.
        If Me.teamName = "" Then
            Me.txtTeamLabel.Visible = False
            Me.txtTeam.Visible = False
            Me.txtClientLabel.Top = Me.txtClientLabel.Top + 0.19
            Me.txtClient.Top = Me.txtClient.Top + 0.19
            Me.txtProjectLabel.Top = Me.txtProjectLabel.Top + 0.19
            Me.txtProject.Top = Me.txtProject.Top + 0.19
        Else
            Me.txtTeam.Text = Me.teamName
        End If

        ' If users are hidden but comments are shown, the comment column moves to Left 4.25 and
        ' widens to 3.06, taking over the users' space.
        If Me.includeAssignedUsers = False Then
            Me.txtUsersHeading.Visible = False
            Me.txtUsers.Visible = False
            If Me.includeDueComment = True Then
                Me.txtDueByHeading.Left = 4.25
                Me.txtDueByHeading.Width = 3.06
                Me.txtDueBy.Left = 4.25
                Me.txtDueBy.Width = 3.06
            End If
        End If

        ' If comments are hidden but users are shown, the users column widens to 3.06. If both are
        ' off, both are hidden and nothing is resized.
        If Me.includeDueComment = False Then
            Me.txtDueByHeading.Visible = False
            Me.txtDueBy.Visible = False

            If Me.includeAssignedUsers = True Then
                Me.txtUsersHeading.Width = 3.06
                Me.txtUsers.Width = 3.06
            End If
        End If

        ' Without a start date, the task column widens to 3.5.
        If Me.includePlanStartDate = False Then
            Me.txtTask.Width = 3.5
            Me.txtTaskName.Width = 3.5
            Me.txtStartDate.Visible = False
            Me.txtStartDateValue.Visible = False
        End If
    End Sub

    Private Sub Detail1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail1.Format
        ' The weight is set on every row, bold or cleared, so a bold row's style does not carry
        ' over to the next row.
        If m.OverrideNull(Me.Fields("TaskType").Value, 1) = 1 Then
            addControlStyle(Me.txtTaskName, "font-weight", "bold")
        Else
            addControlStyle(Me.txtTaskName, "font-weight", "")
        End If

        ' For example, a detailFontSize of 9 gives "9pt".
        addControlStyle(Me.txtTaskName, "font-size", Me.detailFontSize.ToString + "pt")
    End Sub
End Class
End Namespace
