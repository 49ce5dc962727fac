' Edits the actual progress of one scheduled task in a popup and, when saved, also updates the
' owning project's status. Page_Load loads the task by its query-string key, which supplies
' glProjectKey for the project lookup. On postback it then lays the posted actual dates, percent
' complete, status and comments over those loaded values. Save runs ValidateForm, the project
' status update, the task quick update and an optional comments update. Only when no errors were
' recorded does it reschedule the project, email the configured recipients and flag the buttons as
' updated.
Namespace Project
Public Class traffic_projects_task_pu
    Inherits GALTEVIO.Framework.Page

    ''' <summary>
    ''' Task values loaded by GetTaskInfo. On postback ReadForm replaces the key, actual dates,
    ''' percent and comments, while plan dates and duration keep their loaded values and are written
    ''' back unchanged.
    ''' </summary>
    Protected mlTaskKey As Long
    Protected mdteActStart As String
    Protected mdteActComplete As String
    Protected mdtePlanStart As String
    Protected mdtePlanComplete As String
    Protected mlPercComp As Long
    Protected msTaskID As String
    Protected msTaskName As String
    Protected mlPlanDuration As Long
    Protected msComments As String
    Protected miTaskType As Integer
    Protected miScheduleTask As Integer
    Protected miTaskConstraint As Integer
    Protected msProjectNumber As String
    Protected msProjectName As String
    ''' <summary>
    ''' Loaded from the project row, then replaced by the posted dropdown value, so ProjectStatusDD
    ''' shows the user's choice after a postback.
    ''' </summary>
    Protected mlProjectStatusKey As Long

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UsingCalendar = True
        DualModeQS = True

        ' GetTaskInfo must run before GetProjectInfo because it is what sets glProjectKey from the
        ' task row. A key of 0 or an unknown key leaves the task fields at their defaults.
        mlTaskKey = u.OverrideBlank(QS("TaskKey", False), 0L, "")
        GetTaskInfo()
        GetProjectInfo()

        InitPage("", "")
        If IsPostBack Then
            ' ReadForm runs after both database loads, so for the fields it reads the posted
            ' values win over the stored ones.
            ReadForm()
            Select Case msCommandButton
                Case "Save"
                    Update()
                    If u.ErrorCount = 0 Then
                        ' Rescheduling and notification only follow a save that recorded no
                        ' errors, so a rejected save leaves the schedule alone and sends no mail.
                        RescheduleTaskAndProject()
                        SendNotification()
                        ctlFormButtons.Updated()
                    End If
                Case "Cancel"
                    AddScript("CancelWindow", "window.close();")
            End Select
        End If

        With ctlFormTabs
            .Theme = mlTheme
            .CCSection = Framework.Controls.CCSection.Project
            .AddCrumb("Edit Task", "")
        End With

        With ctlFormButtons
            ' Save is offered under the same type 2 and schedule 1 condition that ValidateForm
            ' checks; any other task can only be viewed and cancelled.
            If miTaskType = 2 And miScheduleTask = 1 Then
                .AddButton(" Save ")
            End If
            .AddButton(" Cancel ")
        End With
        AddSecondButton()

        ' These hidden fields carry the keys back so ReadForm can pick up TaskKey on the next
        ' postback.
        AddField("ProjectKey", glProjectKey)
        AddField("TaskKey", mlTaskKey)

    End Sub

    Private Sub ReadForm()
        GetButton("Save", "CommandButton")
        mlTaskKey = u.OverrideBlank(Request.Form("TaskKey"), 0L, "")
        mlProjectStatusKey = u.OverrideBlank(Request.Form("ProjectStatusKey"), 0L, "")
        mdteActStart = u.ToSystemDate(Request.Form("ActStart"), "", -1)
        mdteActComplete = u.ToSystemDate(Request.Form("ActComplete"), "", -1)
        mlPercComp = u.OverrideBlank(Request.Form("PercComp"), 0L, "")
        msComments = u.OverrideBlank(Request.Form("Comments"))
    End Sub

    ''' <summary>
    ''' Writes the chosen project status through sptProjectUpdateStatus. A return of -1 means the
    ''' status no longer exists and is recorded as an error, which makes Update stop before the task
    ''' write.
    ''' </summary>
    Private Sub UpdateProject()

        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", glProjectKey, 0S, 0S)
        d.AddParameter("@ProjectStatusKey", mlProjectStatusKey, 0S, 0S)
        d.ExecNonQuery("sptProjectUpdateStatus")
        Select Case d.ReturnValue
            Case -1
                AppendError("The status you have selected has been removed from the system")
            Case Else
        End Select

    End Sub

    Private Sub Update()
        If ValidateForm() Then
            UpdateProject()
            ' A failed status change stops here, before any task data is written.
            If u.ErrorCount > 0 Then Exit Sub
            d.RemoveParameters(False)
            ' Plan duration and plan dates come from the stored task rather than the form, so in
            ' effect only the actual dates and the percent change.
            d.AddParameter("@TaskKey", SqlDbType.Int, mlTaskKey)
            d.AddParameter("@PlanDuration", SqlDbType.Int, u.DBValue(mlPlanDuration))
            d.AddParameter("@PlanStart", SqlDbType.SmallDateTime, u.DBValue(mdtePlanStart))
            d.AddParameter("@PlanComplete", SqlDbType.SmallDateTime, u.DBValue(mdtePlanComplete))
            d.AddParameter("@ActStart", SqlDbType.SmallDateTime, u.DBValue(mdteActStart))
            d.AddParameter("@ActComplete", SqlDbType.SmallDateTime, u.DBValue(mdteActComplete))
            d.AddParameter("@PercComp", SqlDbType.Int, mlPercComp)
            d.ExecNonQuery("sptTaskQuickUpdate")

            ' Comments are written only when the field was posted at all. A posted empty box
            ' clears them, while a form without the field leaves them as stored.
            If Not Request.Form("Comments") Is Nothing Then
                Dim sSQL As String
                sSQL = "UPDATE tTask SET Comments = @Comments "
                sSQL = sSQL & " WHERE TaskKey = @TaskKey"

                d.RemoveParameters(False)
                d.AddParameter("@Comments", SqlDbType.VarChar, msComments)
                d.AddParameter("@TaskKey", SqlDbType.Int, mlTaskKey)
                d.ExecNonQuery(CommandType.Text, sSQL, True)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Checks the progress rules only for type 2, schedule 1 tasks; for any other task it passes
    ''' unless errors were already recorded.
    ''' </summary>
    Private Function ValidateForm() As Boolean
        Dim dteActStart As Date
        Dim dteActComplete As Date

        If miTaskType = 2 And miScheduleTask = 1 Then
            'Percent comp
            If mlPercComp < 0 Then
                AppendError("The percentage complete can not be less than 0")
            ElseIf mlPercComp > 100 Then
                AppendError("The percentage complete can not be greater than 100")
            End If
            If mlPercComp > 0 And Len(u.OverrideBlank(Request.Form("ActStart"))) = 0 Then
                AppendError("You must enter an actual start if the percentage complete is greater than 0")
                ' Today's date is placed in the field so the redisplayed form offers a default.
                ' Nothing is saved, because validation fails.
                mdteActStart = Date.Now.ToShortDateString
            End If
            If mlPercComp = 100 And Len(u.OverrideBlank(Request.Form("ActComplete"))) = 0 Then
                AppendError("You must enter an actual completion date if the percentage complete is = 100")
                mdteActComplete = Date.Now.ToShortDateString
            End If

            'Make sure dates are good...
            If Len(mdteActStart) > 0 Then
                If u.ValidateDate(mdteActStart, "The actual start date is not a valid date format") Then
                    dteActStart = CDate(mdteActStart)
                End If
            End If
            If Len(mdteActComplete) > 0 Then
                If u.ValidateDate(mdteActComplete, "The Actual Completion date is not a valid date format") Then
                    dteActComplete = CDate(mdteActComplete)
                    If Len(mdteActStart) = 0 Then AppendError("You must enter an actual start date with a completion date")
                    If dteActStart > dteActComplete Then AppendError("The actual start date is after the completion date")
                    ' Any valid completion date forces 100 percent; for example, 40 percent with a
                    ' start of 3/1 and a completion of 3/9 is saved as 100.
                    mlPercComp = 100
                End If
            End If
        End If

        If u.ErrorCount > 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub RescheduleTaskAndProject()
        ' Called only after a clean save, passing the session and two False flags to the shared
        ' project rescheduler.
        f.RescheduleProject(glProjectKey, s, False, False)
    End Sub

    Private Sub GetTaskInfo()
        d.RemoveParameters(False)
        d.AddParameter("@TaskKey", SqlDbType.Int, mlTaskKey)
        Dim dtr As DataRow = d.ExecuteDataRow("sptTaskGetInfo")
        If Not dtr Is Nothing Then
            msTaskID = u.OverrideNull(dtr("TaskID"), "")
            msTaskName = u.OverrideNull(dtr("TaskName"), "")
            ' The project key comes from the task row and overwrites glProjectKey; when no row is
            ' returned, glProjectKey keeps its earlier value.
            glProjectKey = CLng(dtr("ProjectKey"))
            mdtePlanStart = u.OverrideNull(dtr("PlanStart"), "")
            mdtePlanComplete = u.OverrideNull(dtr("PlanComplete"), "")
            mdteActStart = u.OverrideNull(dtr("ActStart"), "")
            mdteActComplete = u.OverrideNull(dtr("ActComplete"), "")
            mlPercComp = u.OverrideNull(dtr("PercComp"), 0L)
            msComments = u.OverrideNull(dtr("Comments"), "")
            miTaskType = u.OverrideNull(dtr("TaskType"), 0L)
            miScheduleTask = u.OverrideNull(dtr("ScheduleTask"), 0L)
            miTaskConstraint = u.OverrideNull(dtr("TaskConstraint"), 0L)
            mlPlanDuration = u.OverrideNull(dtr("PlanDuration"), 0L)
            mdtePlanStart = u.OverrideNull(dtr("PlanStart"), "")
            mdtePlanComplete = u.OverrideNull(dtr("PlanComplete"), "")
        End If
    End Sub

    Private Sub GetProjectInfo()
        Dim dtr As DataRow = f.GetProjectRow(glProjectKey)
        If Not dtr Is Nothing Then
            msProjectNumber = u.OverrideNull(dtr("ProjectNumber"), "")
            msProjectName = u.OverrideNull(dtr("ProjectName"), "")
            mlProjectStatusKey = u.OverrideNull(dtr("ProjectStatusKey"), 0L)
        End If
    End Sub

    ''' <summary>
    ''' Mails a task summary to the recipients chosen by the TASKUPDATE notification settings for
    ''' the company and project. It exits when the task details return no row, and it sends nothing
    ''' if no rule matched.
    ''' </summary>
    Private Sub SendNotification()

        Dim dtrNotify As DataRow
        d.RemoveParameters(False)
        d.AddParameter("@TaskKey", SqlDbType.Int, mlTaskKey)
        dtrNotify = d.ExecuteDataRow("spNotifyTaskDetails")
        If Not d.Populated Then Exit Sub

        'Send email
        Dim msBody As String
        Dim smtp As Framework.SMTP
        msBody = "The following task was updated by " & s.UserName & " on " & u.ToLocalDate(Date.Now.ToShortDateString, -1) & vbCrLf
        msBody = msBody & "Project              : " & dtrNotify("ProjectNumber") & " - " & dtrNotify("ProjectName") & vbCrLf
        msBody = msBody & "Task                 : " & dtrNotify("TaskID") & " - " & dtrNotify("TaskName") & vbCrLf
        msBody = msBody & "Plan Start Date      : " & u.ToLocalDate(dtrNotify("PlanStart"), -1) & vbCrLf
        msBody = msBody & "Plan Complete Date   : " & u.ToLocalDate(dtrNotify("PlanComplete"), -1) & vbCrLf
        msBody = msBody & "Actual Start Date    : " & u.ToLocalDate(dtrNotify("ActStart"), -1) & vbCrLf
        msBody = msBody & "Actual Complete Date : " & u.ToLocalDate(dtrNotify("ActComplete"), -1) & vbCrLf
        msBody = msBody & "% Complete           : " & CStr(u.OverrideNull(dtrNotify("PercComp"), 0L)) & "%" & vbCrLf
        msBody = msBody & "Sent From: Traffic Project Task Update 1" & vbCrLf
        msBody = msBody & vbCrLf & u.OverrideNull(dtrNotify("Comments")) & vbCrLf

        d.RemoveParameters(False)
        d.AddParameter("@NotificationID", SqlDbType.VarChar, 20, "TASKUPDATE", 0S, 0S)
        d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
        d.AddParameter("@ProjectKey", SqlDbType.Int, glProjectKey)
        Dim dtMatch As DataTable = d.ExecuteDataTable("sptNotificationIDCompanyList")

        smtp = New Framework.SMTP(s, Nothing)
        If d.Populated Then
            For Each dtr As DataRow In dtMatch.Rows
                ' Value picks the rule for each row. 1 adds users assigned to the project, 2 adds
                ' the user who is the account manager, and 3 adds users whose positive office key
                ' equals the task's office.
                Select Case u.OverrideNull(dtr("Value"), 0L)
                    Case 1
                        'Assigned to Task
                        If dtr("AssignedToProject") = 1 Then
                            smtp.AddTo(u.OverrideNull(dtr("Email")), "")
                        End If
                    Case 2
                        'Project Manager
                        If u.OverrideNull(dtr("UserKey"), -1L) = u.OverrideNull(dtrNotify("AccountManager"), 0L) Then
                            smtp.AddTo(u.OverrideNull(dtr("Email")), "")
                        End If
                    Case 3
                        'Office
                        If u.OverrideNull(dtr("OfficeKey"), -1L) = u.OverrideNull(dtrNotify("OfficeKey"), 0L) And u.OverrideNull(dtr("OfficeKey"), 0L) > 0 Then
                            smtp.AddTo(u.OverrideNull(dtr("Email")), "")
                        End If

                End Select
            Next
        End If

        If smtp.Recipients.Count > 0 Then
            With smtp
                .Subject = "Task Update"
                .Body = msBody
                ' The sender is the current user's email, falling back to the system address when
                ' the user has none.
                .From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mailer.example"))
                .SendMail("", "", 0L)
            End With
        End If

    End Sub

    ''' <summary>
    ''' Builds the project status dropdown HTML for the company and marks mlProjectStatusKey as the
    ''' selected entry.
    ''' </summary>
    Public Function ProjectStatusDD() As String
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
        Dim dv As DataView = d.ExecuteDataView("sptProjectStatusGetList")
        Dim sDD As String = u.DDBuildDropDown(dv, "ProjectStatus", "ProjectStatusKey", True)
        Return u.DDSetSelected(sDD, mlProjectStatusKey)
    End Function
End Class
End Namespace
