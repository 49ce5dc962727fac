' Serves remote requests that read and change task assignments: loading an assignment with its
' to-dos, diary and attachments, saving edits or handoffs of an assignment to another user,
' logging time and percent complete from a grid, and saving task status comments. Each public
' request method starts with initRequest, reads its input from parms, runs stored procedures and
' builds its reply in data before setResponse. Saves that change completion share a common tail:
' rollup or rolldown of percent complete, SetDefaultStatusForCompletedTaskUser at 100 percent,
' event logging, automation events gathered in automationList, project rescheduling and
' notification emails. SetDefaultStatusForCompletedTaskUser also moves the completed assignment to
' display order 1 among the assignee's completed assignments for the current week.
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Framework.CommonObjects

''' <summary>
''' companyKey, userKey, parms, data, response and automationList are inherited members that are not
''' declared here. Every request method calls initRequest first and returns its response at once
''' when that call fails.
''' </summary>
Public Class Task
    Inherits GALTEVIO.Framework.RemoteObjectHandler

    ''' <summary>
    ''' Passes an assignment key to the schedule module together with the company and the acting
    ''' user. A call with one Long argument binds here, not to the overload with an optional
    ''' parameter, because VB prefers the candidate that leaves no optional argument omitted.
    ''' </summary>
    Private Sub assignmentUpdatedRTN(ByVal taskUserKey As Long)

        WJAPP.Modules.Projects.Schedule.assignmentUpdatedRTN(companyKey, userKey, taskUserKey)

        Return

    End Sub

    ''' <summary>
    ''' The parameter userKey shadows the inherited field, so Me.userKey supplies the acting user
    ''' and the parameter, 0 by default, is forwarded separately. Callers pass both arguments
    ''' explicitly to reach this overload, as the handoff path does with (taskKey, 0).
    ''' </summary>
    Private Sub assignmentUpdatedRTN(ByVal taskKey As Long, Optional ByVal userKey As Long = 0)

        WJAPP.Modules.Projects.Schedule.assignmentUpdatedRTN(companyKey, Me.userKey, taskKey, userKey)

        Return

    End Sub

    ''' <summary>
    ''' Forwards a project key, with an empty string as the last argument, after a task's percent
    ''' complete changes on the path that has no assignment row.
    ''' </summary>
    Private Sub scheduleUpdatedRTN(ByVal projectKey As Long)

        WJAPP.Modules.Projects.Schedule.scheduleUpdatedRTN(companyKey, userKey, projectKey, "")

        Return

    End Sub

    ''' <summary>
    ''' Builds the first-load package for an assignment: packageSetup with the listed rights and
    ''' time-entry preferences, the user's default service key and name taken from permissions, and
    ''' the Type 1 result of sptTaskUserGetDetail returned under "table".
    ''' </summary>
    Public Function loadAssignment(ByVal request As ASObject) As ASObject

        If initRequest(request) = False Then Return response

        Call packageSetup(data, "", "useTime,billingusetimesheet", "RequireCommentsOnTime,RequireTimeDetails,UseMilitaryTime,TimerInterval,TimerRounding,ReqProjectOnTime,ReqServiceOnTime,ShowServicesOnGrid")

        data("defaultServiceKey") = permissions.user.Item("ServiceKey")
        data("defaultServiceName") = permissions.user.Item("ServiceDescription")

        d.RemoveParameters()
        d.AddParameter("@TaskUserKey", parms.Item("TaskUserKey"))
        d.AddParameter("@Type", 1)
        addTable(d.ExecuteDataTable("sptTaskUserGetDetail"), "table")

        Return setResponse()

    End Function

    Public Function loadAssignmentDetail(ByVal request As ASObject) As ASObject

        If initRequest(request) = False Then Return response

        d.RemoveParameters()
        d.AddParameter("@TaskUserKey", parms.Item("TaskUserKey"))
        d.AddParameter("@Type", parms.Item("Type"))

        Dim ds As DataSet = d.ExecuteDataset("sptTaskUserGetDetail")

        If parms.Item("Type") = 2 Then

            data.Item("todos") = ds.Tables(0)
            data.Item("attachments") = ds.Tables(1)

        End If

        If parms.Item("Type") = 3 Then

            data.Item("diary") = ds.Tables(0)
            data.Item("diaryAttachments") = ds.Tables(1)
            data.Item("TaskAttachments") = ds.Tables(2)

        End If

        Return setResponse()

    End Function

    ''' <summary>
    ''' Saves an edited assignment from the Task object in parms. There are three paths. When no
    ''' assignment row is found, only the task's own percent complete is updated. A handoff either
    ''' moves the whole assignment to a new user or splits off a new assignment for the handed-off
    ''' hours. A plain edit writes the client's fields. The handoff and edit paths then share
    ''' rollup, completion handling, logging, rescheduling and notifications.
    ''' </summary>
    Public Function updateTaskAssignment(ByVal request As ASObject) As ASObject

        If initRequest(request, , True) = False Then Return response

        'setup parms
        Dim task As ASObject = parms.Item("Task")
        Dim taskUserKey As Long = u.OverrideNull(task.Item("TaskUserKey"), 0)
        Dim taskKey As Long = u.OverrideNull(task.Item("TaskKey"), 0)
        Dim projectKey As Long = u.OverrideNull(task.Item("ProjectKey"), 0)
        Dim handoff As Boolean = u.OverrideNull(task.Item("Handoff"), False)
        Dim percCompUpdated As Boolean = u.OverrideNull(task.Item("percCompUpdated"), False)
        Dim hasActualHours As Boolean = u.OverrideNull(task.Item("HasActualHours"), False)

        ' Echoes the client's flag back in the reply.
        data.Item("percCompUpdated") = percCompUpdated

        If checkAccess("tTaskUser", taskUserKey) = False Then Return setResponseAccessDenied()

        ' All three keys are required. A 0 in any of them returns error -6 for the row before
        ' anything is written.
        If (taskUserKey = 0) Or (taskKey = 0) Or (projectKey = 0) Then
            appendError("-6", "row")
            Return response
        End If

        Dim ds As DataTable
        Dim dr As DataRow
        Dim taskPercComp As Short, i As Long, origPercComp As Integer
        Dim assignedHours As Decimal, remainingHours As Decimal
        Dim f As New GALTEVIO.Framework.Functions

        d.RemoveParameters()
        ' Loads the assignment joined to its task and project. Every later branch takes the
        ' original hours, user, service, dates and percent complete from the row dr read here.
        ds = d.ExecuteDataTable(CommandType.Text, "Select tu.*, t.PercCompSeparate, t.TaskID, t.TaskName, p.ProjectKey, p.ProjectNumber, p.ProjectName from tTaskUser tu (nolock) inner join tTask t (nolock) on tu.TaskKey = t.TaskKey inner join tProject p on t.ProjectKey = p.ProjectKey Where tu.TaskUserKey = " & taskUserKey)
        ' No assignment row for this key: the task's own percent complete is updated through
        ' sptTaskUpdatePercComp2, compared against the task's stored PercComp to decide what to
        ' log, and the method stops here.
        If d.Populated = False Then
            d.RemoveParameters()
            d.AddParameter("@TaskKey", taskKey)
            Dim drTask As DataRow = d.ExecuteDataRow("sptTaskGet")
            If d.Populated Then
                origPercComp = u.OverrideNull(drTask.Item("PercComp"), 0)
            End If
            ' taskPercComp holds the client's value here. origPercComp stays 0 when sptTaskGet
            ' returns no row, so any nonzero value then counts as a change.
            taskPercComp = u.OverrideBlank(task.Item("PercComp"), 0)
            d.RemoveParameters()
            d.AddParameter("@TaskKey", taskKey)
            d.AddParameter("@PercComp", taskPercComp)
            d.AddParameter("@UserKey", userKey)
            d.ExecNonQuery("sptTaskUpdatePercComp2")

            If drTask IsNot Nothing Then
                Call scheduleUpdatedRTN(u.OverrideBlank(drTask.Item("ProjectKey"), 0))
            End If

            'percComp Updated: determine how to rollup
            If u.OverrideBlank(task.Item("PercComp"), 0) = 100 Then
                If drTask IsNot Nothing Then
                    GALTEVIO.Framework.ActivityBase.copyRecurringTaskToDos(userKey, u.OverrideBlank(drTask.Item("ProjectKey"), 0), taskKey)
                    f.LogEvent(companyKey, userKey, "Project", u.OverrideBlank(drTask.Item("ProjectKey"), 0), "Task Completed", u.OverrideBlank(drTask.Item("ProjectKey"), 0), "Task " & drTask.Item("TaskID") & "-" & drTask.Item("TaskName") & " was marked completed", u.OverrideBlank(drTask.Item("ProjectNumber")))
                End If
            Else
                If u.OverrideBlank(task.Item("PercComp"), 0) <> origPercComp Then
                    If drTask IsNot Nothing Then
                        f.LogEvent(companyKey, userKey, "Project", u.OverrideBlank(drTask.Item("ProjectKey"), 0), "Task Percent Updated", u.OverrideBlank(drTask.Item("ProjectKey"), 0), "Task " & drTask.Item("TaskID") & "-" & drTask.Item("TaskName") & " percent complete was updated to " & u.OverrideBlank(task.Item("PercComp"), 0) & " from " & origPercComp, u.OverrideBlank(drTask.Item("ProjectNumber")))
                    End If
                End If
            End If

            ' On this path the automation event carries only userEvent, with no taskUserKey,
            ' because no assignment row exists.
            If origPercComp <> taskPercComp Then
                Dim oEvent As New ASObject
                oEvent.Item("userEvent") = "percCompUpdated"
                addAutomationEvent("task", "assignments", taskKey, "", userKey, oEvent)
            End If

            ' Returns a new empty ASObject rather than the setResponse() result, so nothing placed
            ' in data reaches the caller on this path.
            Return New ASObject
        End If

        dr = ds.Rows(0)

        ' Captured before any write, so every later comparison uses the assignment's stored
        ' percent complete.
        origPercComp = u.OverrideNull(dr.Item("PercComp"), 0)

        Dim oAF As New WJAPP.Framework.Utility.AppFavorite

        ' When a client sends AssignedHours and RemainingHours, they are copied into Hours and
        ' HoursRemaining, the names that the handoff arithmetic reads.
        If task.ContainsKey("AssignedHours") Then

            task.Item("Hours") = u.OverrideNull(task.Item("AssignedHours"), 0, 2)
            task.Item("HoursRemaining") = u.OverrideNull(task.Item("RemainingHours"), 0, 2)

        End If

        Dim blnPartial As Boolean = False

        If handoff = True Then

            ' The client's PercCompSeparate decides the fate of the original assignment. When it
            ' is 1, a split by remaining hours sets the original to 100. With any other value, the
            ' original keeps its stored PercComp.
            If u.OverrideBlank(task.Item("PercCompSeparate"), 0) = 1 Then

                ' PartialHandoff moves HoursReassign hours. With Hours 8 and HoursReassign 3, the
                ' new assignment gets 3 hours and the original keeps 5 at its current percent
                ' complete.
                If u.OverrideBlank(task.Item("PartialHandoff"), 0) = 1 Then

                    'Please note that this is an edge case scenario
                    'original script was only adding Partial Handoff for partial hours
                    'if original user action was with full hours remaining
                    blnPartial = True
                    taskPercComp = u.OverrideNull(dr.Item("PercComp"), 0)
                    assignedHours = u.OverrideNull(dr.Item("Hours"), 0, 2) - u.OverrideNull(task.Item("HoursReassign"), 0, 2)
                    remainingHours = u.OverrideNull(task.Item("HoursReassign"), 0, 2)

                Else

                    ' Full handoff when no hours stay behind. Hours 10 and HoursRemaining 10 give
                    ' 0, so the existing row's UserKey becomes NewAssignedUserKey and no new
                    ' assignment is created.
                    If u.OverrideNull(dr.Item("Hours"), 0, 2) - u.OverrideNull(task.Item("HoursRemaining"), 0, 2) = 0 Then

                        blnPartial = False
                        dr.Item("UserKey") = u.OverrideNull(task.Item("NewAssignedUserKey"), 0)
                        dr.Item("Hours") = u.OverrideNull(task.Item("HoursRemaining"), 0, 2)

                    Else

                        ' Split. With Hours 10 and HoursRemaining 4, the new assignee gets 4 hours
                        ' and the original keeps 6 and is set to 100 percent.
                        blnPartial = True
                        taskPercComp = 100
                        assignedHours = u.OverrideNull(dr.Item("Hours"), 0, 2) - u.OverrideNull(task.Item("HoursRemaining"), 0, 2)
                        remainingHours = u.OverrideNull(task.Item("HoursRemaining"), 0, 2)

                    End If

                End If

            Else

                ' Same PartialHandoff split as above, used when PercCompSeparate is not 1.
                If u.OverrideBlank(task.Item("PartialHandoff"), 0) = 1 Then

                    blnPartial = True
                    taskPercComp = u.OverrideNull(dr.Item("PercComp"), 0)
                    assignedHours = u.OverrideNull(dr.Item("Hours"), 0, 2) - u.OverrideNull(task.Item("HoursReassign"), 0, 2)
                    remainingHours = u.OverrideNull(task.Item("HoursReassign"), 0, 2)

                Else

                    If u.OverrideNull(dr.Item("Hours"), 0, 2) - u.OverrideNull(task.Item("HoursRemaining"), 0, 2) = 0 Then

                        blnPartial = False
                        dr.Item("UserKey") = u.OverrideNull(task.Item("NewAssignedUserKey"), 0)
                        dr.Item("Hours") = u.OverrideNull(task.Item("HoursRemaining"), 0, 2)

                    Else

                        ' Split without completing the original. Hours 10 and HoursRemaining 4
                        ' leave 6 hours on the original at its stored percent and put 4 on the new
                        ' assignment.
                        blnPartial = True
                        taskPercComp = u.OverrideNull(dr.Item("PercComp"), 0)
                        assignedHours = u.OverrideNull(dr.Item("Hours"), 0, 2) - u.OverrideNull(task.Item("HoursRemaining"), 0, 2)
                        remainingHours = u.OverrideNull(task.Item("HoursRemaining"), 0, 2)

                    End If

                End If

            End If

            ' A partial handoff writes twice. The first sptTaskUserUpdate call, with TaskUserKey 0
            ' and PercComp 0, creates the new assignee's row. The second writes the original row
            ' with its reduced hours. The new row's service is NewServiceKey when one is sent,
            ' otherwise the original's service.
            If blnPartial = True Then

                d.RemoveParameters()
                d.AddParameter("@TaskUserKey", 0)
                d.AddParameter("@UserKey", u.DBValue(u.OverrideBlank(task.Item("NewAssignedUserKey"), 0), 0))
                d.AddParameter("@TaskKey", dr.Item("TaskKey"))
                d.AddParameter("@ServiceKey", u.DBValue(u.OverrideNull(task.Item("NewServiceKey"), u.OverrideNull(dr.Item("ServiceKey"), 0)), 0))
                d.AddParameter("@Hours", remainingHours)
                d.AddParameter("@PercComp", 0)
                d.AddParameter("@ActStart", DBNull.Value)
                d.AddParameter("@ActComplete", DBNull.Value)
                d.AddParameter("@ReviewedByTraffic", 0)
                d.AddParameter("@LoggedUserKey", userKey)
                d.AddParameter("@Comments", u.DBValue(u.OverrideBlank(task.Item("NotifyComments"))))
                d.AddParameter("@ADescription", u.OverrideNull(dr.Item("ADescription")))
                d.AddParameter("@UseTaskUserService", u.OverrideBlank(task.Item("UseTaskUserService"), 0), 0, 0)
                d.ExecNonQuery("sptTaskUserUpdate")

                ' The value returned by the insert call is kept in i. Below, it serves as the new
                ' assignment's key for the userAdded event, the status update and the handoff
                ' emails.
                i = d.ReturnValue

                'now update the existing user
                d.RemoveParameters()
                d.AddParameter("TaskUserKey", dr.Item("TaskUserKey"))
                d.AddParameter("UserKey", u.DBValue(dr.Item("UserKey"), 0))
                d.AddParameter("TaskKey", dr.Item("TaskKey"))
                d.AddParameter("ServiceKey", u.DBValue(dr.Item("ServiceKey")))
                d.AddParameter("Hours", assignedHours)
                d.AddParameter("PercComp", taskPercComp)

                ' When the original is closed at 100, missing actual start and completion dates
                ' default to Today, and existing dates are kept.
                If taskPercComp = 100 Then

                    d.AddParameter("ActStart", u.OverrideNull(dr.Item("ActStart"), Today))
                    d.AddParameter("ActComplete", u.OverrideNull(dr.Item("ActComplete"), Today))

                Else

                    d.AddParameter("ActStart", dr.Item("ActStart"))
                    d.AddParameter("ActComplete", dr.Item("ActComplete"))

                End If

                d.AddParameter("ReviewedByTraffic", dr.Item("ReviewedByTraffic"))
                d.AddParameter("LoggedUserKey", userKey)
                d.ExecNonQuery("sptTaskUserUpdate")

                'automationEvent(userAdded)
                Dim oEvent As New ASObject
                oEvent.Item("taskUserKey") = i
                oEvent.Item("userEvent") = "userAdded"
                addAutomationEvent("task", "assignments", taskKey, "", userKey, oEvent)

                ' A completed original assignment is removed from the acting user's
                ' today.creative.myTasks favorites and given the completed status.
                If taskPercComp = 100 Then
                    oAF.remove(userKey, "today.creative.myTasks", dr.Item("TaskUserKey"))

                    '2020.11.21
                    'setting default status to "Completed"
                    SetDefaultStatusForCompletedTaskUser(dr("TaskUserKey"))
                End If

                ' The optional new status is applied to the new assignment i, not to the original.
                If u.OverrideBlank(task.Item("NewTaskUserStatusKey"), 0) > 0 Then

                    d.RemoveParameters()
                    d.AddParameter("@TaskUserKey", i)
                    d.AddParameter("@TaskUserStatusKey", task.Item("NewTaskUserStatusKey"))
                    d.AddParameter("@UserKey", userKey)
                    d.ExecNonQuery("sptTaskUserUpdateStatus")

                End If

            Else

                ' Full handoff: dr, whose UserKey and Hours were changed above, is written back,
                ' so the same assignment row now belongs to the new user. Here i is that same key.
                d.RemoveParameters()
                d.AddParameter("TaskUserKey", dr.Item("TaskUserKey"))
                d.AddParameter("UserKey", u.DBValue(dr.Item("UserKey"), 0))
                d.AddParameter("TaskKey", dr.Item("TaskKey"))
                d.AddParameter("ServiceKey", u.DBValue(dr.Item("ServiceKey")))
                d.AddParameter("Hours", dr.Item("Hours"))
                d.AddParameter("PercComp", dr.Item("PercComp"))
                d.AddParameter("ActStart", dr.Item("ActStart"))
                d.AddParameter("ActComplete", dr.Item("ActComplete"))
                d.AddParameter("ReviewedByTraffic", dr.Item("ReviewedByTraffic"))
                d.AddParameter("LoggedUserKey", userKey)
                d.AddParameter("@Comments", u.DBValue(u.OverrideBlank(task.Item("NotifyComments"))))
                d.AddParameter("@UseTaskUserService", u.OverrideBlank(task.Item("UseTaskUserService"), 0), 0, 0)
                d.ExecNonQuery("sptTaskUserUpdate")

                i = dr.Item("TaskUserKey")

                If u.OverrideBlank(dr.Item("PercComp"), 0) = 100 Then

                    oAF.remove(userKey, "today.creative.myTasks", dr.Item("TaskUserKey"))

                    '2020.11.21
                    'setting default status to "Completed"
                    SetDefaultStatusForCompletedTaskUser(dr("TaskUserKey"))

                End If

                ' In the full handoff the new status goes to the reassigned row itself.
                If u.OverrideBlank(task.Item("NewTaskUserStatusKey"), 0) > 0 Then

                    d.RemoveParameters()
                    d.AddParameter("@TaskUserKey", dr.Item("TaskUserKey"))
                    d.AddParameter("@TaskUserStatusKey", task.Item("NewTaskUserStatusKey"))
                    d.AddParameter("@UserKey", userKey)
                    d.ExecNonQuery("sptTaskUserUpdateStatus")

                End If

            End If

            ' The handoff is logged only when the new assignee's full name differs from the
            ' current one, so reassigning to the same user writes no Task Assigned event.
            If handoff = True And u.OverrideNull(task.Item("NewAssignedUserFullName")) <> u.OverrideNull(task.Item("UserFullname")) Then

                f.LogEvent(companyKey, userKey, "Task", taskKey, "Task Assigned", u.OverrideBlank(dr.Item("ProjectKey"), 0), "Task " & dr("TaskID") & " - " & dr("TaskName") & " was handed off to " & task.Item("NewAssignedUserFullName") & " from " & task.Item("UserFullName"), u.OverrideBlank(dr.Item("ProjectNumber")))

            End If

            'update comments
            If task.Item("UpdateStatusComment") = 1 Then

                ' Task status comments are saved only when UpdateStatusComment is 1.
                d.RemoveParameters()
                d.AddParameter("TaskKey", dr.Item("TaskKey"))
                d.AddParameter("TaskStatusComments", u.DBValue(u.OverrideBlank(task.Item("TaskStatusComments"))))
                d.ExecNonQuery("sptTaskUpdateComment")

            End If

            ' The explicit 0 second argument selects the task-key overload.
            assignmentUpdatedRTN(taskKey, 0)


            ' Either flag sends the handoff email, once to the new assignee and once to
            ' NotifyHandoffUserKey. Each email goes out only when its key is above 0, the user row
            ' has a non-empty Email, and processEmailPage returns a positive value. Both emails
            ' carry i, so a partial handoff links the new assignment and a full handoff links the
            ' reassigned row.
            If task.item("SendEmailHandoff") Or task.item("NotifyHandoffEmail") Then

                If u.OverrideBlank(task.item("NewAssignedUserKey"), 0) > 0 Then

                    Dim assignDR As DataRow = f.GetUserRow(u.OverrideBlank(task.item("NewAssignedUserKey"), 0))

                    If u.OverrideBlank(assignDR.Item("Email")).Length > 0 Then

                        Dim email As New GALTEVIO.Framework.EmailV2(companyKey, userKey)

                        Dim info As New ASObject
                        info.Item("taskUserKey") = i
                        info.Item("projectKey") = projectKey

                        With email

                            If .processEmailPage(GALTEVIO.Framework.EmailV2.EmailType.projectAssignmentHandoffForExistingAssignee, assignDR.Item("UserKey"), info) > 0 Then

                                .subject = .localizeSubject("|0|Assignment Handoff for " & u.OverrideBlank(task("FullProjectName"), "Project"), GALTEVIO.Framework.EmailV2.EmailType.projectAssignmentHandoffForExistingAssignee)
                                .addTo(assignDR.Item("Email"))
                                .from = permissions.Email
                                .sendMail()

                            End If

                        End With

                    End If

                End If

                If u.OverrideBlank(task.item("NotifyHandoffUserKey"), 0) > 0 Then

                    Dim notifyDR As DataRow = f.GetUserRow(u.OverrideBlank(task.item("NotifyHandoffUserKey"), 0))

                    If u.OverrideBlank(notifyDR.Item("Email")).Length > 0 Then

                        Dim email As New GALTEVIO.Framework.EmailV2(companyKey, userKey)

                        Dim info As New ASObject
                        info.Item("taskUserKey") = i
                        info.Item("projectKey") = projectKey

                        With email

                            If .processEmailPage(GALTEVIO.Framework.EmailV2.EmailType.projectAssignmentHandoffForExistingAssignee, notifyDR.Item("UserKey"), info) > 0 Then

                                .subject = .localizeSubject("|0|Assignment Handoff for |" & u.OverrideBlank(task("FullProjectName"), "Project"), GALTEVIO.Framework.EmailV2.EmailType.projectAssignmentHandoffForExistingAssignee)
                                .addTo(notifyDR.Item("Email"))
                                .from = permissions.Email
                                .sendMail()

                            End If

                        End With

                    End If

                End If

            End If

        Else    'non-handoff

            ' Plain edit: a percent complete below 100 clears ActComplete before the write, so
            ' reopening an assignment drops its completion date. The edited fields come from the
            ' client's Task object, but ServiceKey is kept from the stored row.
            taskPercComp = u.OverrideBlank(task.Item("PercComp"), 0)

            If taskPercComp < 100 Then
                task.Item("ActComplete") = Nothing
            End If

            d.AddParameter("TaskUserKey", task.Item("TaskUserKey"))
            d.AddParameter("UserKey", u.DBValue(task.Item("UserKey"), 0))
            d.AddParameter("TaskKey", task.Item("TaskKey"))
            d.AddParameter("ServiceKey", u.DBValue(dr.Item("ServiceKey")))
            d.AddParameter("Hours", u.OverrideBlank(task.Item("Hours"), 0, "", 2))
            d.AddParameter("PercComp", u.OverrideBlank(task.Item("PercComp"), 0))
            d.AddParameter("ActStart", u.DBValue(task.Item("ActStart")))
            d.AddParameter("ActComplete", u.DBValue(task.Item("ActComplete")))
            d.AddParameter("ReviewedByTraffic", u.OverrideBlank(task.Item("ReviewedByTraffic"), 0))
            d.AddParameter("LoggedUserKey", userKey)
            d.ExecNonQuery("sptTaskUserUpdate")

            'milestone
            assignmentUpdatedRTN(CLng(task.Item("TaskUserKey")))

            'update comments
            If task.Item("UpdateStatusComment") = 1 Then

                d.RemoveParameters()
                d.AddParameter("TaskKey", dr.Item("TaskKey"))
                d.AddParameter("TaskStatusComments", u.DBValue(u.OverrideBlank(task.Item("TaskStatusComments"))))
                d.ExecNonQuery("sptTaskUpdateComment")

            End If

        End If

        ' The stored PercCompSeparate decides how percent complete propagates: 0 runs
        ' sptTaskUserRolldown, 1 runs sptTaskUserRollup, and any other value runs neither.
        If dr.Item("PercCompSeparate") = 0 Then
            d.RemoveParameters()
            d.AddParameter("TaskKey", dr.Item("TaskKey"))
            d.ExecNonQuery("sptTaskUserRolldown")
        ElseIf dr.Item("PercCompSeparate") = 1 Then
            d.RemoveParameters()
            d.AddParameter("TaskKey", dr.Item("TaskKey"))
            d.ExecNonQuery("sptTaskUserRollup")
        End If

        'percComp Updated: determine how to rollup
        If u.OverrideBlank(task.Item("PercComp"), 0) = 100 Then

            ' Completion handling reads the client's PercComp, not the saved row, so it also runs
            ' after a handoff whenever the value sent is 100. Recurring to-dos are copied for the
            ' task in dr.
            oAF.remove(userKey, "today.creative.myTasks", taskUserKey)

            '2020.11.21
            'setting default status to "Completed"
            SetDefaultStatusForCompletedTaskUser(taskUserKey)

            GALTEVIO.Framework.ActivityBase.copyRecurringTaskToDos(userKey, u.OverrideBlank(dr.Item("ProjectKey"), 0), u.OverrideBlank(dr.Item("TaskKey"), 0))
            f.LogEvent(companyKey, userKey, "Project", u.OverrideBlank(dr.Item("ProjectKey"), 0), "Task Completed", u.OverrideBlank(dr.Item("ProjectKey"), 0), "Task " & dr.Item("TaskID") & "-" & dr.Item("TaskName") & " was marked completed", u.OverrideBlank(dr.Item("ProjectNumber")))

        Else

            ' Below 100, only an actual change from the stored origPercComp is logged.
            If u.OverrideBlank(task.Item("PercComp"), 0) <> origPercComp Then
                f.LogEvent(companyKey, userKey, "Project", u.OverrideBlank(dr.Item("ProjectKey"), 0), "Task Percent Updated", u.OverrideBlank(dr.Item("ProjectKey"), 0), "Task " & dr.Item("TaskID") & "-" & dr.Item("TaskName") & " percent complete was updated to " & u.OverrideBlank(task.Item("PercComp"), 0) & " from " & origPercComp, u.OverrideBlank(dr.Item("ProjectNumber")))
            End If

        End If

        ' The automation event sits inside a Try with an empty Catch, so a failure there does not
        ' stop rescheduling and notifications.
        If u.OverrideBlank(task.Item("PercComp"), 0) <> origPercComp Then

            'automationEvent percCompUpdated
            Try
                Dim oEvent As New ASObject
                oEvent.Item("taskUserKey") = u.OverrideBlank(task.Item("TaskUserKey"), 0)
                oEvent.Item("userEvent") = "percCompUpdated"
                addAutomationEvent("task", "assignments", taskKey, "", userKey, oEvent)
            Catch ex As Exception

            End Try

        End If

        ' Rescheduling runs after all writes, with the events gathered in automationList.
        ' SendTaskChangeNotifications then reads the task again to decide on completion emails.
        f.RescheduleProject(projectKey, userKey, automationList)

        SendTaskChangeNotifications(taskKey, companyKey, userKey)

        Return setResponse()

    End Function


    ''' <summary>
    ''' Logs time and percent complete from a grid row in the parms item assignmentData. Time goes
    ''' to the timesheet found for the work date. The insert procedure's negative return codes map
    ''' to messages. A successful save triggers completion handling, rescheduling and notifications,
    ''' and, when the task is at 100 and has a completion project status, a project status change.
    ''' After setEndTime the method returns response without calling setResponse.
    ''' </summary>
    Public Function updateTaskAssignmentGrid(ByVal request As ASObject) As ASObject

        If initRequest(request) = False Then Return response

        Dim billingInfo As ASObject = parms.Item("assignmentData")
        Dim f As New GALTEVIO.Framework.Functions
        Dim userSession As New GALTEVIO.Framework.DBSession
        Dim timesheetKey As Long
        userSession.Load("user", userKey)

        Dim urow As DataRow = f.GetUserRow(userKey)
        Dim completedAssignment As Boolean = False
        Dim TaskPercCompChangeCheck As Boolean = False
        Dim logTime As Boolean = False

        ' Time is logged when the hours are nonzero or billing comments are present, so a 0-hour
        ' row with a comment still needs a timesheet.
        If u.OverrideBlank(billingInfo.Item("hours"), 0, "", 3) <> 0 _
            Or Not u.OverrideBlank(billingInfo.Item("BillingComments")) = "" Then

            logTime = True

        End If

        ' The work date falls back from the row's WorkDate to the request's workDate, then to
        ' today's short date string.
        Dim idate As String = u.OverrideBlank(u.OverrideBlank(billingInfo.Item("WorkDate"), parms.Item("workDate")), Now.ToShortDateString())

        If logTime = True Then

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@Date", SqlDbType.SmallDateTime, 16, idate)
            d.AddParameter("@TimeSheetKey", SqlDbType.Int, ParameterDirection.Output)
            d.ExecNonQuery("sptTimeSheetGetByDate")

            ' A negative return from sptTimeSheetGetByDate stops the request with the
            ' overlapping-timesheet message. Otherwise the output parameter supplies the timesheet
            ' key, which is checked for a value above 0 below.
            If d.ReturnValue < 0 Then

                appendError("A submitted or approved timesheet already exists for today's date and your time sheet options don't allow overlapping.")
                Return response

            End If

            timesheetKey = d.GetParameterValue("@TimeSheetKey")

        End If

        ' The rate level defaults to 1 and is forced to 1 when it falls outside 1 to 5; for
        ' example, a stored 7 or 0 becomes 1.
        Dim rateLevel As Long = 1

        If urow IsNot Nothing Then

            rateLevel = u.OverrideNull(urow.Item("RateLevel"), 1)

        End If

        If rateLevel < 1 Or rateLevel > 5 Then

            rateLevel = 1

        End If

        Dim projectKey As Long = u.OverrideBlank(billingInfo.Item("ProjectKey"), 0)
        Dim taskKey As Long = u.OverrideBlank(billingInfo.Item("TaskKey"), 0)
        Dim taskPercComp As Long = u.OverrideBlank(billingInfo.Item("PercComp"), 0)

        'limited project services
        Dim LimitProjectServices As Short = CShort(u.OverrideBlank(billingInfo.Item("LimitProjectServices"), 0))
        Dim validService As Boolean = True
        ' TaskUserKey is echoed back whether or not the save succeeds.
        data.Add("TaskUserKey", u.OverrideBlank(billingInfo.item("TaskUserKey"), 0))

        'validating if project services is limited and task services is not existing within project services
        If hasCustomization("limitedprojectserviceswd") = True And LimitProjectServices = 1 Then

            ' The service is checked against the project's list only when the
            ' limitedprojectserviceswd customization is on and LimitProjectServices is 1. A result
            ' of 0 or less blocks the save with an error.
            Dim ProjectService As Long = f.validProjectService(projectKey, u.OverrideBlank(billingInfo.Item("ServiceKey"), 0))

            If ProjectService <= 0 Then

                Call appendError("Project has limited services selected and the current services is not on that list")
                validService = False

            End If
        End If


        If validService = True Then
            ' The save proceeds when a timesheet was found or nothing is being logged. Logging
            ' time without a timesheet key leads to the open-timesheet error below. A taskKey of 0
            ' skips all the work.
            If timesheetKey > 0 Or logTime = False Then

                If taskKey > 0 Then

                    Dim aRow As DataRow = f.GetTaskUser(u.OverrideBlank(billingInfo.Item("TaskUserKey"), 0))
                    Dim tRow As DataRow = f.GetTaskRow(taskKey)

                    'insert new
                    d.RemoveParameters()
                    d.AddParameter("@TaskUserKey", u.OverrideBlank(billingInfo.Item("TaskUserKey"), 0))
                    d.AddParameter("@UserKey", userKey)
                    d.AddParameter("@TaskKey", u.DBValue(taskKey, 0))
                    d.AddParameter("@TimeSheetKey", u.DBValue(timesheetKey, 0))
                    d.AddParameter("@WorkDate", idate)
                    d.AddParameterDec("@ActualHours", u.OverrideBlank(billingInfo.Item("hours"), 0, "", 3))
                    d.AddParameter("@ServiceKey", u.OverrideBlank(billingInfo.Item("ServiceKey"), 0))
                    d.AddParameter("@RateLevel", rateLevel)
                    d.AddParameter("@PercComp", taskPercComp)
                    d.AddParameter("@StartTime", u.DBValue(billingInfo.Item("StartTime")))
                    d.AddParameter("@EndTime", u.DBValue(billingInfo.Item("EndTime")))
                    d.AddParameter("@BillingComments", u.DBValue(billingInfo.Item("BillingComments")))
                    d.AddParameter("@Comments", u.DBValue(tRow.Item("Comments")))
                    d.AddParameter("@PauseHours", u.OverrideBlank(billingInfo.Item("pauseHours"), 0, "", 3))
                    d.AddParameter("@TaskUpdated", SqlDbType.Int, ParameterDirection.Output)
                    d.AddParameter("@ActStart", SqlDbType.SmallDateTime, ParameterDirection.Output)
                    d.AddParameter("@ActComplete", SqlDbType.SmallDateTime, ParameterDirection.Output)
                    ' sptTimeInsertFromWidget saves the time entry together with the percent
                    ' complete. Its negative return codes map to the messages below, and any
                    ' unlisted code is shown with its number.
                    d.ExecNonQuery("sptTimeInsertFromWidget")

                    If d.ReturnValue < 0 Then

                        Select Case d.ReturnValue

                            Case -10
                                appendError("Cannot save hours, today's date is outside the range of the timesheet.")
                            Case -200, -201
                                appendError("You are required to add a start and end time.")
                            Case -202
                                appendError("Your company preferences require comments.")
                            Case -625
                                appendError("You cannot charge time to this task.")
                            Case Else
                                appendError("Cannot save hours, the system was not able to correctly identify a rate, please check the project and services setup" & " (" & d.ReturnValue & ")")

                        End Select

                    Else

                        'check if assignment was completed
                        If (u.OverrideBlank(tRow.Item("PercComp"), 0)) <> taskPercComp Then

                            ' The change is detected against the task row read before the insert;
                            ' for example, a task at 50 and a sent 80 count as a change.
                            TaskPercCompChangeCheck = True

                        End If

                        If taskKey > 0 And TaskPercCompChangeCheck = True Then

                            Dim oEvent As New ASObject
                            oEvent.Item("taskUserKey") = u.OverrideBlank(billingInfo.Item("TaskUserKey"), 0)
                            oEvent.Item("userEvent") = "percCompUpdated"
                            addAutomationEvent("task", "assignments", taskKey, "", u.OverrideBlank(billingInfo.Item("UserKey"), 0), oEvent)

                            ' Both branches do the same completion work and differ only in the
                            ' "from" value they log: the assignment's PercComp when
                            ' PercCompSeparate is 1, the task's PercComp otherwise. The automation
                            ' event names the user key sent in the row, not the acting user.
                            If tRow.Item("PercCompSeparate") = 1 Then

                                If u.OverrideBlank(billingInfo.Item("PercComp"), 0) = 100 Then

                                    ' completedAssignment stops the recurring to-dos from being
                                    ' copied a second time below and is returned to the caller as
                                    ' CompletedAssignment.
                                    completedAssignment = True ' marks that assignment was completed
                                    SetDefaultStatusForCompletedTaskUser(u.OverrideBlank(billingInfo.Item("TaskUserKey"), 0))

                                    GALTEVIO.Framework.ActivityBase.copyRecurringTaskToDos(userKey, projectKey, taskKey)
                                    f.LogEvent(companyKey, userKey, "Project", projectKey, "Task Completed", projectKey, "Task " & billingInfo("TaskID") & "-" & billingInfo("TaskName") & " was marked completed", u.OverrideBlank(billingInfo.Item("ProjectNumber")))

                                Else

                                    f.LogEvent(companyKey, userKey, "Project", projectKey, "Task Percent Updated", projectKey, "Task " & billingInfo("TaskID") & "-" & billingInfo("TaskName") & " percent complete was updated to " & u.OverrideBlank(billingInfo.Item("PercComp"), 0) & " from " & u.OverrideBlank(aRow.Item("PercComp"), 0), u.OverrideBlank(billingInfo.Item("ProjectNumber")))

                                End If

                            Else

                                If u.OverrideBlank(billingInfo.Item("PercComp"), 0) = 100 Then

                                    completedAssignment = True ' marks that assignment was completed
                                    SetDefaultStatusForCompletedTaskUser(u.OverrideBlank(billingInfo.Item("TaskUserKey"), 0))

                                    GALTEVIO.Framework.ActivityBase.copyRecurringTaskToDos(userKey, projectKey, taskKey)
                                    f.LogEvent(companyKey, userKey, "Project", projectKey, "Task Completed", projectKey, "Task " & billingInfo("TaskID") & "-" & billingInfo("TaskName") & " was marked completed", u.OverrideBlank(billingInfo.Item("ProjectNumber")))

                                Else

                                    f.LogEvent(companyKey, userKey, "Project", projectKey, "Task Percent Updated", projectKey, "Task " & billingInfo("TaskID") & "-" & billingInfo("TaskName") & " percent complete was updated to " & u.OverrideBlank(billingInfo.Item("PercComp"), 0) & " from " & u.OverrideBlank(tRow.Item("PercComp"), 0), u.OverrideBlank(billingInfo.Item("ProjectNumber")))

                                End If

                            End If

                        End If

                        f.RescheduleProject(projectKey, userKey, automationList)

                        Dim prefRow As DataRow = f.GetPreferenceRow(companyKey)
                        ' Any save at 100 sends the completion email when SendAssignmentEmail is 1
                        ' and raises taskCompleted, even when percent complete was already 100.
                        If taskPercComp = 100 Then

                            'completeNotifyRTN()
                            If u.OverrideNull(prefRow.Item("SendAssignmentEmail"), 0) = 1 Then

                                Call Notifications.sendAssignmentNotificationComplete(projectKey, taskKey, userKey, u.OverrideBlank(urow.Item("Email")), companyKey, automationList)

                            End If

                            If Not completedAssignment Then
                                GALTEVIO.Framework.ActivityBase.copyRecurringTaskToDos(userKey, projectKey, taskKey)
                            End If
                            addAutomationEvent("task", "taskCompleted", taskKey)

                        End If

                        ' The change notification goes out only when the acting user's row has a
                        ' valid email address.
                        If u.ValidateEMail(u.OverrideNull(urow.Item("Email")), "") Then
                            Call Notifications.sendTaskChangeNotification(projectKey, taskKey, urow.Item("Email"), urow.Item("UserName"), companyKey, userKey)
                        End If

                        ' This will mark if assignment completion
                        data.Add("CompletedAssignment", completedAssignment)

                        ' here we will check if task was completed
                        Dim tseoRow As DataRow = d.ExecuteDataRow(CommandType.Text, "Select * from tTask (nolock) Where TaskKey = " & taskKey)

                        ' here we will check if assignment completed, task 100% and have status
                        If tseoRow.Item("PercComp") = 100 Then

                            ' The task row is read again after the insert and tested for 100,
                            ' rather than the value sent. The project status changes only when
                            ' that row also has a TCProjectStatusKey above 0 and projectKey is
                            ' above 0.
                            If u.OverrideBlank(tseoRow.Item("TCProjectStatusKey"), 0) > 0 Then

                                ' this will check if reference to a project exists to process if not exiting
                                If projectKey > 0 Then

                                    ' The project row is read before and after
                                    ' sptProjectUpdateStatus, so the automation event and
                                    ' notifyProjectStatusUsers receive both the old and the new
                                    ' status keys.
                                    Dim originalProjectRow As DataRow = f.GetProjectRow(projectKey)

                                    d.RemoveParameters()
                                    d.AddParameter("@UserKey", userKey)
                                    d.AddParameter("@ProjectKey", u.OverrideBlank(projectKey, 0))
                                    d.AddParameter("@ProjectStatusKey", u.OverrideBlank(tseoRow.Item("TCProjectStatusKey"), 0))
                                    d.ExecNonQuery("sptProjectUpdateStatus")

                                    Dim updatedProjectRow As DataRow = f.GetProjectRow(projectKey)

                                    Dim originalProjectStatusKey As Long = u.OverrideNull(originalProjectRow.Item("ProjectStatusKey"), 0)
                                    Dim updatedProjectStatusKey As Long = u.OverrideNull(updatedProjectRow.Item("ProjectStatusKey"), 0)

                                    addAutomationEvent("project", "status", projectKey, originalProjectStatusKey, updatedProjectStatusKey)
                                    WJAPP.Modules.Projects.Setup.notifyProjectStatusUsers(projectKey, originalProjectStatusKey, updatedProjectStatusKey, companyKey, userKey, userEmail)

                                End If

                            End If

                        End If

                    End If

                End If

            Else

                ' Reached only when time is being logged and no timesheet key above 0 was found.
                appendError("You do not have a current open timesheet. Please create one and then enter your hours.", "row")

            End If
        End If

        Call setEndTime()

        Return response

    End Function

    ''' <summary>
    ''' Saves task status comments after two checks: access to the assignment, and that the
    ''' assignment row exists and belongs to the TaskKey sent. A mismatch answers with access denied
    ''' rather than an error.
    ''' </summary>
    Public Function updateTaskComments(ByVal request As ASObject) As ASObject

        If initRequest(request) = False Then Return response

        Dim taskUserKey As Long = u.OverrideBlank(parms.Item("TaskUserKey"), 0)
        Dim taskKey As Long = u.OverrideBlank(parms.Item("TaskKey"), 0)

        If checkAccess("tTaskUser", taskUserKey) = False Then Return setResponseAccessDenied()

        Dim tuRow As DataRow = New GALTEVIO.Framework.Functions().GetTaskUser(taskUserKey)
        If IsNothing(tuRow) OrElse u.OverrideBlank(tuRow.Item("TaskKey"), 0) <> taskKey Then Return setResponseAccessDenied()

        If (taskKey = 0) Then
            appendError("-6", "row")
            Return response
        End If

        d.RemoveParameters()
        d.AddParameter("TaskKey", taskKey)
        d.AddParameter("TaskStatusComments", u.DBValue(u.OverrideBlank(parms.Item("Comments"))))
        d.ExecNonQuery("sptTaskUpdateComment")

        Return setResponse()

    End Function

    ''' <summary>
    ''' Reads the task again. When it is at 100, sends the completion email if SendAssignmentEmail
    ''' is 1, copies recurring to-dos, raises taskCompleted, sends the service notification, and
    ''' applies the task's TCProjectStatusKey to the project. The change notification is sent
    ''' whenever the task exists. Sender details come from a Rights object for currentUserKey.
    ''' </summary>
    Public Sub SendTaskChangeNotifications(taskKey As Long, lCompanyKey As Long, currentUserKey As Long)

        Dim f As New GALTEVIO.Framework.Functions
        Dim prefRow As DataRow = f.GetPreferenceRow(lCompanyKey)
        Dim userRights As New GALTEVIO.Framework.Rights(currentUserKey)
        d.RemoveParameters()
        Dim taskRow As DataRow = d.ExecuteDataRow(CommandType.Text, "Select * from tTask (nolock) Where TaskKey = " & taskKey)

        ' No task row, so nothing is sent.
        If d.Populated = False Then
            Exit Sub
        End If

        Dim projectKey As Long = taskRow.Item("ProjectKey")
        ' Read before the status update, so its ProjectStatusKey serves as the original status.
        Dim projectRow As DataRow = f.GetProjectRow(projectKey)

        'complete notification checks
        If taskRow.Item("PercComp") = 100 Then

            If u.OverrideBlank(prefRow.Item("SendAssignmentEmail"), 0) = 1 Then

                Call Notifications.sendAssignmentNotificationComplete(projectKey, taskKey, currentUserKey, u.OverrideBlank(userRights.Email, ""), companyKey, automationList)

            End If

            GALTEVIO.Framework.ActivityBase.copyRecurringTaskToDos(userKey, projectKey, taskKey)
            addAutomationEvent("task", "taskCompleted", taskKey)
            Call Notifications.sendAssignmentNotificationService(projectKey, taskKey, currentUserKey, u.OverrideBlank(userRights.Email, ""), companyKey)

            If u.OverrideBlank(taskRow.Item("TCProjectStatusKey"), 0) > 0 Then

                d.RemoveParameters()
                d.AddParameter("@UserKey", userKey)
                d.AddParameter("@ProjectKey", u.OverrideBlank(projectKey, 0))
                d.AddParameter("@ProjectStatusKey", u.OverrideBlank(taskRow.Item("TCProjectStatusKey"), 0))
                d.ExecNonQuery("sptProjectUpdateStatus")

                Dim updatedProjectRow As DataRow = f.GetProjectRow(projectKey)

                Dim originalProjectStatusKey As Long = u.OverrideNull(projectRow.Item("ProjectStatusKey"), 0)
                Dim updatedProjectStatusKey As Long = u.OverrideNull(updatedProjectRow.Item("ProjectStatusKey"), 0)

                addAutomationEvent("project", "status", projectKey, originalProjectStatusKey, updatedProjectStatusKey)
                WJAPP.Modules.Projects.Setup.notifyProjectStatusUsers(projectKey, originalProjectStatusKey, updatedProjectStatusKey, companyKey, userKey, userEmail)

            End If

        End If

        'email notifications
        Call Notifications.sendTaskChangeNotification(projectKey, taskKey, userRights.Email, userRights.FullName, companyKey, userKey)

    End Sub

    ''' <summary>
    ''' Gives an assignment its assignee's completed status and moves it to the top of that
    ''' assignee's completed list for the current week. It stops early for a key of 0 or less, an
    ''' assignment with no user, a negative status lookup, a current status that cannot be found, or
    ''' a current status whose DefaultPercentComp is already 100.
    ''' </summary>
    Public Sub SetDefaultStatusForCompletedTaskUser(taskUserKey As Long)

        'sets default status as completed for task user by task key
        'and select userkey

        'this will set status after the percCOmp of the assignments is changed to 100
        'will look for the "Completed" status key and set it as current status

        Dim f As New GALTEVIO.Framework.Functions

        If u.OverrideBlank(taskUserKey, 0) <= 0 Then Exit Sub

        Dim taskUserRow As DataRow = f.GetTaskUser(taskUserKey)
        ' This local userKey shadows the inherited field. It holds the assignee and drives the
        ' status lookup and the weekly query, while Me.userKey records who made the change.
        Dim userKey As Long = u.OverrideBlank(taskUserRow.Item("UserKey"), 0)

        If userKey = 0 Then Exit Sub

        Dim completeStatus As Long = f.GetTaskUserStatusDefaultPercComp(userKey, 100)

        If completeStatus < 0 Then Exit Sub
        'if status in assignment is something other than completed
        'we need to fetch the completed status KEY of the select user and update it to assignment

        If u.OverrideBlank(taskUserRow.Item("TaskUserStatusKey"), 0) > 0 Then

            Dim taskUserStatuRow As DataRow = f.GetTaskUserStatus(taskUserRow.Item("TaskUserStatusKey"))

            If IsNothing(taskUserStatuRow) Then Exit Sub

            If u.OverrideBlank(taskUserStatuRow.Item("DefaultPercentComp"), 0) = 100 Then
                'if the current status is 100% we will EXIT the sub 
                Exit Sub
            End If

            ' Both branches write the same status update. An assignment with no status skips only
            ' the DefaultPercentComp check.
            d.RemoveParameters()
            d.AddParameter("@TaskUserKey", taskUserKey)
            d.AddParameter("@TaskUserStatusKey", completeStatus)
            d.AddParameter("@UserKey", Me.userKey)
            d.ExecNonQuery("sptTaskUserUpdateStatus")

        Else

            d.RemoveParameters()
            d.AddParameter("@TaskUserKey", taskUserKey)
            d.AddParameter("@TaskUserStatusKey", completeStatus)
            d.AddParameter("@UserKey", Me.userKey)
            d.ExecNonQuery("sptTaskUserUpdateStatus")

        End If

        'getting current week dates
        Dim currentDate = Me.Today
        ' Counts the days back to Monday. DayOfWeek numbers Sunday as 0, so Wednesday gives (3 +
        ' 6) Mod 7 = 2 and Sunday gives 6. The range runs from that Monday to the following
        ' Monday.
        Dim daysSinceWeekStart As Integer = (CInt(currentDate.DayOfWeek) + 6) Mod 7
        Dim weekStart = currentDate.AddDays(-daysSinceWeekStart)


        Dim startDate As String = weekStart.ToShortDateString()
        Dim endDate As String = weekStart.AddDays(7).ToShortDateString()
        Dim completeStatusIsTop As Boolean = False
        'removing parameters from the procedure
        d.RemoveParameters()
        'adding new set of parameters
        d.AddParameter("@StartDate", SqlDbType.DateTime, startDate)
        d.AddParameter("@EndDate", SqlDbType.DateTime, endDate)
        d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
        d.AddParameter("@TaskUserStatusKey", SqlDbType.Int, 16, completeStatus)
        'executing the procedure
        Dim statusDT As DataTable = d.ExecuteDataTable("sptTaskUserGetAllStatusCompleted")

        ' Rows are walked in DisplayOrder. The completed assignment gets 1 and every other row
        ' gets the next number from 2 upward. For example, A at 1, B at 2 and the target at 3
        ' become target 1, A 2 and B 3.
        If d.Populated Then

            Dim dv As DataView = statusDT.DefaultView

            dv.Sort = "DisplayOrder"

            Dim displayIncrement = 1

            ' now we need to set display order for all the other users
            For Each dr In dv

                Dim tuKey As Long = u.OverrideNull(dr("TaskUserKey"), 0)

                'if user assignment is not STATUS UPDATED -
                'then CHANGE display order to Next available
                If Not tuKey = taskUserKey Then

                    displayIncrement = displayIncrement + 1

                    d.RemoveParameters()
                    d.AddParameter("@TaskUserKey", tuKey)
                    d.AddParameter("@DisplayOrder", displayIncrement)
                    d.ExecNonQuery("sptTaskUserUpdateDisplayOrder")

                Else

                    completeStatusIsTop = True

                    d.RemoveParameters()
                    d.AddParameter("@TaskUserKey", taskUserKey)
                    d.AddParameter("@DisplayOrder", 1)
                    d.ExecNonQuery("sptTaskUserUpdateDisplayOrder")

                End If


            Next

        Else

            ' No completed assignments were found for the week, so the target alone gets order 1.
            completeStatusIsTop = True

            d.RemoveParameters()
            d.AddParameter("@TaskUserKey", taskUserKey)
            d.AddParameter("@DisplayOrder", 1)
            d.ExecNonQuery("sptTaskUserUpdateDisplayOrder")

        End If

        ' Covers rows being returned that do not include this assignment: it still ends at order
        ' 1, while the others were renumbered from 2.
        If Not completeStatusIsTop Then

            d.RemoveParameters()
            d.AddParameter("@TaskUserKey", taskUserKey)
            d.AddParameter("@DisplayOrder", 1)
            d.ExecNonQuery("sptTaskUserUpdateDisplayOrder")

        End If


    End Sub

    ''' <summary>
    ''' Runs SetDefaultStatusForCompletedTaskUser for each row that sptTaskUserGetCompleted returns
    ''' for the task and user. Each call sets its own assignment to display order 1, so the last
    ''' assignment processed is left at 1. A task or user key of 0 does nothing.
    ''' </summary>
    Public Sub SetDefaultStatusForCompletedTaskUserByTaskKey(taskKey As Long, selectedUserKey As Long)

        Dim f As New GALTEVIO.Framework.Functions

        If u.OverrideBlank(taskKey, 0) = 0 Or u.OverrideBlank(selectedUserKey, 0) = 0 Then Exit Sub

        d.RemoveParameters()
        d.AddParameter("@TaskKey", SqlDbType.Int, 16, taskKey)
        d.AddParameter("@UserKey", SqlDbType.Int, 16, selectedUserKey)
        Dim taskUserDT As DataTable = d.ExecuteDataTable("sptTaskUserGetCompleted")

        If d.Populated Then

            Dim dv As DataView = taskUserDT.DefaultView

            Dim increment = 1

            For Each dr In dv

                SetDefaultStatusForCompletedTaskUser(u.OverrideBlank(dr("TaskUserKey"), 0))

            Next


        End If

    End Sub

End Class

End Namespace
