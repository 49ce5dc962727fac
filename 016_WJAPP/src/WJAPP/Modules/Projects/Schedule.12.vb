' Handles task-assignment requests from the client: adding users to a task, creating or editing a
' single assignment, and moving a user's assignments on selected tasks to another user. Each
' public method first calls initRequest, reads its inputs from parms, and runs stored procedures
' through the shared Master helper, clearing its parameters before each call. After writing, the
' methods log events, queue automation events or send assignment emails. They then reschedule the
' project or call scheduleUpdatedRTN, which is skipped when _forAPI is set. setResponse, or the
' response object itself, goes back to the caller.
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.HttpContext
Imports com.TheSilentGroup.Fluorine
Imports WJFramework
Imports WJAPP.Business
Imports WJAPP.Framework
Imports GALTEVIO.Framework
Imports WJAPP.CustomTypes

Namespace WJAPP.Modules.Projects
    Partial Public Class Schedule
        Inherits TransactionEntryBase
        Implements GALTEVIO.Framework.IValidation

#Region " Declarations "

#End Region

#Region " Assignments "

        ''' <summary>
        ''' Inserts one assignment row per user in parms("users") for the task in parms("task"),
        ''' then emails each user if the task's sendNotifications value is positive. An empty user
        ''' list writes nothing, sends nothing and returns the plain response.
        ''' </summary>
        Public Function sendNotification(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True) Then
                Return response
            End If

            ' These casts run outside the Try, so a missing or wrongly typed task, users or
            ' ProjectKey value is not turned into the -13 error below.
            Dim assignment As ASObject = CType(parms("task"), ASObject)
            Dim userList As Array = CType(parms("users"), Array)
            Dim projectKey As Long = CType(assignment("ProjectKey"), Long)

            Try

                If userList.Length > 0 Then

                    'For each user being assigned
                    For userCount As Long = 0 To userList.Length - 1

                        Dim user As ASObject = CType(userList(userCount), ASObject)

                        ' New rows start at 0 percent complete, with no actual dates and not
                        ' reviewed; only the user, task and hours come from the request.
                        Master.RemoveParameters()
                        Master.AddParameter("@UserKey", SqlDbType.Int, 16, user("UserKey"))
                        Master.AddParameter("@TaskKey", SqlDbType.Int, 16, u.OverrideBlank(assignment("TaskKey"), 0, ""))
                        Master.AddParameterDec("@Hours", u.OverrideNull(user("Hours"), 0.0, 3))
                        Master.AddParameter("@PercComp", SqlDbType.Int, 16, 0)
                        Master.AddParameter("@ActStart", SqlDbType.SmallDateTime, 16, DBNull.Value)
                        Master.AddParameter("@ActComplete", SqlDbType.SmallDateTime, 16, DBNull.Value)
                        Master.AddParameter("@ReviewedByTraffic", SqlDbType.SmallInt, 16, 0)
                        Master.AddParameter("@LoggedUserKey", SqlDbType.Int, 16, Me.userKey)
                        Master.ExecNonQuery("sptTaskUserInsert")

                    Next

                    ' All inserts finish before any email goes out, so an exception during the
                    ' inserts skips every notification and the schedule refresh.
                    If u.OverrideBlank(assignment("sendNotifications"), 0, "") > 0 Then
                        For userCount As Long = 0 To userList.Length - 1
                            Dim user As ASObject = CType(userList(userCount), ASObject)
                            ' The notification call takes an array of task keys, so the single
                            ' TaskKey is wrapped in a one-element Long array for each user.
                            Dim ids As New ArrayList
                            ids.Add(u.OverrideBlank(assignment("TaskKey"), 0, ""))
                            Dim taskKeys As Long() = CType(ids.ToArray(GetType(System.Int64)), Long())
                            CommonObjects.Notifications.sendAssignmentNotification(projectKey, CType(user("UserKey"), Long), userKey, userEmail, culture, companyKey, taskKeys)
                        Next
                    End If

                    If Not _forAPI Then
                        scheduleUpdatedRTN(companyKey, userKey, projectKey, "")
                    End If

                End If

            Catch ex As Exception

                ' Any failure in the inserts, notifications or refresh is reported as the same -13
                ' row error; rows already inserted stay in place.
                appendError("-13", "row")

            End Try

            Return setResponse()

        End Function

        ''' <summary>
        ''' Creates or updates a single assignment via sptTaskUserUpdate, then runs the follow-up
        ''' steps that depend on whether the row was new. It records completion status, rolls up
        ''' names and values, logs the change, queues automation, returns a key map, and reschedules
        ''' or refreshes the project.
        ''' </summary>
        Public Function updateAssignment(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True) Then
                Return response
            End If

            Dim assignedUser As ASObject = CType(parms("assignedUser"), ASObject)
            Dim taskKey As Long = u.OverrideBlank(parms("taskKey"), 0, "")
            Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0, "")
            Dim percCompSeparate As Integer = u.OverrideBlank(parms("percCompSeparate"), 0, "")
            Dim hours As Double = u.OverrideNull(assignedUser("Hours"), 0.0, 3)
            Dim taskUserKey As Long = u.OverrideBlank(assignedUser("TaskUserKey"), 0, "")
            ' Holds the incoming TaskUserKey, not a user key; it is positive only when an existing
            ' row is being edited.
            Dim previousUserKey As Long = u.OverrideBlank(assignedUser("TaskUserKey"), 0, "")
            ' returnTaskRow defaults to off and scheduleProject defaults to on when the client
            ' leaves them blank.
            Dim returnTaskRowFlag As Boolean = u.OverrideBlank(parms("returnTaskRow"), False, "")
            Dim scheduleProjectFlag As Boolean = u.OverrideBlank(parms("scheduleProject"), True, "")

            Dim prevAssignedName As String = String.Empty

            'Flag used to send notification email for new assignment
            Dim sendNotificationsFlag As Boolean = u.OverrideBlank(parms("sendNotifications"), False, "")

            'Flag used to skip logging event of new assignment
            Dim logTaskAssignedFlag As Boolean = u.OverrideBlank(parms("logTaskAssigned"), True, "")

            Dim prevADescription As String = String.Empty
            Dim keyMaps As ArrayList

            ' The task row is read before the update, so log messages use the task's ID, name and
            ' project as they were at request time.
            Dim Task As DataRow = f.GetTaskRow(taskKey)

            ' Pipe-separated weekly hours replace the Hours value. For example, "2|3|4.5" sets
            ' Offset_0=2, Offset_1=3 and Offset_2=4.5, gives hours=9.5, and marks the row as
            ' manually adjusted.
            If u.OverrideBlank(assignedUser("WeeklyHours")).Length > 0 Then
                hours = 0
                Dim weekHours As String() = CType(assignedUser("WeeklyHours").Split("|"), String())
                For c As Long = 0 To weekHours.Length - 1
                    Dim thisHours As Double = u.OverrideBlank(weekHours(c), 0, "", 3)
                    assignedUser("Offset_" & c.ToString) = thisHours
                    hours += thisHours
                Next
                assignedUser("ManualAdjustment") = 1
            End If

            keyMaps = New ArrayList

            Dim prevUserKey As Long
            Dim prevServiceKey As Long
            Dim prevHours As Double
            Dim prevPercComp As Long

            'New assignments are sent TaskUserKey of 0 or less. New assignment rows also don't have previous hours, previous user full name, and
            'previous user _description.
            If taskUserKey > 0 Then

                ' The stored values read here are compared later against the request to choose the
                ' log message, the automation event and the completion handling; for new rows they
                ' stay at their defaults.
                Dim ExistingTaskUser As DataRow = f.GetTaskUser(taskUserKey)
                prevAssignedName = u.OverrideBlank(ExistingTaskUser("UserFullName"))
                prevADescription = u.OverrideBlank(ExistingTaskUser("ADescription"))

                prevUserKey = u.OverrideBlank(ExistingTaskUser("UserKey"), 0, "")
                prevServiceKey = u.OverrideBlank(ExistingTaskUser("ServiceKey"), 0, "")
                prevHours = u.OverrideBlank(ExistingTaskUser("Hours"), 0, "", 2)
                prevPercComp = u.OverrideBlank(ExistingTaskUser("PercComp"), 0, "")

            End If

            Master.RemoveParameters()
            Master.AddParameter("@TaskUserKey", SqlDbType.Int, 16, u.OverrideBlank(assignedUser("TaskUserKey"), 0, ""))
            Master.AddParameter("@TaskKey", SqlDbType.Int, 16, taskKey)
            Master.AddParameter("@UserKey", SqlDbType.Int, 16, u.DBValue(assignedUser("UserKey")))
            Master.AddParameter("@ServiceKey", SqlDbType.Int, 16, u.DBValue(assignedUser("ServiceKey")))
            Master.AddParameterDec("@Hours", CType(hours, Object))
            Master.AddParameter("@PercComp", SqlDbType.Int, 16, u.OverrideBlank(assignedUser("PercComp"), 0, ""))
            Master.AddParameter("@ActStart", SqlDbType.SmallDateTime, 16, u.DBValue(assignedUser("ActStart")))
            Master.AddParameter("@ActComplete", SqlDbType.SmallDateTime, 16, u.DBValue(assignedUser("ActComplete")))
            Master.AddParameter("@ReviewedByTraffic", SqlDbType.SmallInt, 16, u.OverrideBlank(assignedUser("ReviewedByTraffic"), 0, ""))
            Master.AddParameter("@LoggedUserKey", SqlDbType.Int, 16, userKey)
            Master.AddParameter("@APlanStart", u.DBDateValue(assignedUser("APlanStart"), False))
            Master.AddParameter("@APlanComplete", u.DBDateValue(assignedUser("APlanComplete"), False))
            Master.AddParameter("@Comments", u.DBValue(assignedUser("Comments")))
            ' A value that is not a date sends a force-null flag of 1, so the procedure can clear
            ' a planned date rather than keep the old one.
            Master.AddParameter("@ForceAPlanStartNull", IIf(Not IsDate(assignedUser.Item("APlanStart")), 1, 0))
            Master.AddParameter("@ForceAPlanCompleteNull", IIf(Not IsDate(assignedUser.Item("APlanComplete")), 1, 0))
            Master.AddParameter("@ManualAdjustment", u.OverrideBlank(assignedUser.Item("ManualAdjustment"), 0, ""))
            Master.ExecNonQuery("sptTaskUserUpdate")

            ' A return value of -1 is reported as a row error, other negative values end the
            ' method without an error, and zero or above is taken as the saved row's key.
            Select Case Master.ReturnValue
                Case -1
                    appendError("-1", "row")
                Case Is < 0
                Case Else

                    'Task User row has been updated above. Records an alert for what just happened.
                    taskUserKey = Master.ReturnValue

                    ' Only a change into 100 percent, from any other stored value, triggers the
                    ' completed-assignment status; saving a row that was already at 100 does not.
                    If prevPercComp <> 100 AndAlso u.OverrideBlank(assignedUser.Item("PercComp"), 0, "") = 100 Then
                        Dim newTask As New CommonObjects.Task
                        newTask.SetDefaultStatusForCompletedTaskUser(taskUserKey)
                    End If

                    ' The description is written by a separate procedure, and only for existing
                    ' rows whose description actually changed.
                    If previousUserKey > 0 Then
                        'This chunk of code runs only on a SR update (not insert/assign)
                        If prevADescription <> u.OverrideBlank(assignedUser.Item("ADescription")) Then
                            Master.RemoveParameters()
                            Master.AddParameter("@TaskUserKey", taskUserKey)
                            Master.AddParameter("@ADescription", u.DBValue(assignedUser.Item("ADescription")))
                            Master.ExecNonQuery("sptTaskUserUpdateADescription")
                        End If
                    End If

                    ' Names are rolled up after the row is saved so the task row reflects the new
                    ' assignee.
                    rollupAssignedNames(taskKey)

                    data.Add("TaskUserKey", taskUserKey)

                    Dim newAssignedName As String = ""
                    ' An unknown or zero user leaves the new name empty; that empty name is used
                    ' in log text and in the reassignment comparison below.
                    Dim userRow As DataRow = f.GetUserRow(u.OverrideBlank(assignedUser.Item("UserKey"), 0, ""))
                    If Not userRow Is Nothing Then
                        newAssignedName = CType(userRow.Item("UserName"), String)
                    End If

                    Dim taskKeys As Long() = {taskKey}

                    ' Tests the key sent by the client, not the saved key, to decide whether this
                    ' was a new assignment.
                    If u.OverrideBlank(assignedUser("TaskUserKey"), 0, "") < 1 Then
                        ' New rows are logged and emailed only when a user is set and the row is
                        ' not already complete; the email also needs the sendNotifications flag.
                        If u.OverrideBlank(assignedUser("UserKey"), 0, "") > 0 And u.OverrideBlank(assignedUser("PercComp"), 0, "") < 100 Then
                            If sendNotificationsFlag Then
                                CommonObjects.Notifications.sendAssignmentNotification(projectKey, CType(assignedUser("UserKey"), Long), userKey, userEmail, culture, companyKey, taskKeys)
                            End If
                            f.LogEvent(companyKey, userKey, "Task", taskKey, "Task Assigned", u.OverrideBlank(Task.Item("ProjectKey"), 0, ""), "Task " & Task.Item("TaskID") & " - " & Task.Item("TaskName") & " was assigned to " & newAssignedName & " for (" & CType(hours, Object) & " hours)", u.OverrideBlank(Task.Item("ProjectNumber")))
                        End If
                        ' Every new row queues a userAdded event with taskUserKey 0, even when no
                        ' user or a completed row skipped the log above.
                        Dim eventData As New ASObject
                        eventData.Item("taskUserKey") = 0
                        eventData.Item("userEvent") = "userAdded"
                        addAutomationEvent("task", "assignments", taskKey, "", u.OverrideBlank(assignedUser("UserKey"), 0, ""), eventData)
                    Else
                        ' A name change logs a reassignment from the old name to the new one; an
                        ' unchanged name logs an assignment only when logTaskAssigned is not
                        ' turned off.
                        If Not prevAssignedName = newAssignedName Then
                            f.LogEvent(companyKey, userKey, "Task", taskKey, "Task Assigned", u.OverrideBlank(Task.Item("ProjectKey"), 0, ""), "Task " & Task.Item("TaskID") & " - " & Task.Item("TaskName") & " was reassigned to " & newAssignedName & " from " & prevAssignedName & " for (" & CType(hours, Object) & " hours)", u.OverrideBlank(Task.Item("ProjectNumber")))
                        Else
                            If logTaskAssignedFlag Then
                                f.LogEvent(companyKey, userKey, "Task", taskKey, "Task Assigned", u.OverrideBlank(Task.Item("ProjectKey"), 0, ""), "Task " & Task.Item("TaskID") & " - " & Task.Item("TaskName") & " was assigned to " & newAssignedName & " for (" & CType(hours, Object) & " hours)", u.OverrideBlank(Task.Item("ProjectNumber")))
                            End If
                        End If

                        Dim eventData As New ASObject
                        eventData.Item("taskUserKey") = u.OverrideBlank(assignedUser.Item("TaskUserKey"), 0, "")

                        ' Each later matching check overwrites the event type, so the last change
                        ' in this order wins. For example, a user change plus an hours change ends
                        ' as hoursUpdate. A user-key change also matches the userUpdated check, so
                        ' userAdded and userRemoved are replaced by it.
                        If u.OverrideBlank(assignedUser.Item("UserKey"), 0, "") > 0 And prevUserKey = 0 Then eventData.Item("userEvent") = "userAdded"
                        If u.OverrideBlank(assignedUser.Item("UserKey"), 0, "") = 0 And prevUserKey > 0 Then eventData.Item("userEvent") = "userRemoved"
                        If u.OverrideBlank(assignedUser.Item("UserKey"), 0, "") <> prevUserKey Then eventData.Item("userEvent") = "userUpdated"
                        If u.OverrideBlank(assignedUser.Item("ServiceKey"), 0, "") <> prevServiceKey Then eventData.Item("userEvent") = "serviceUpdate"
                        If u.OverrideBlank(assignedUser.Item("Hours"), 0, "", 2) <> prevHours Then eventData.Item("userEvent") = "hoursUpdate"
                        If u.OverrideBlank(assignedUser.Item("PercComp"), 0, "") <> prevPercComp Then eventData.Item("userEvent") = "percCompUpdated"

                        ' If nothing compared has changed, no automation event is queued.
                        If eventData.Item("userEvent") IsNot Nothing Then
                            addAutomationEvent("task", "assignments", taskKey, "", u.OverrideBlank(assignedUser.Item("UserKey"), 0, ""), eventData)
                        End If

                    End If

                    'Get Rolled up fields
                    If percCompSeparate = 1 Then
                        ' percCompSeparate=1 rolls assignment values up into the task; any other
                        ' value pushes task values down into its assignments.
                        Master.RemoveParameters()
                        Master.AddParameter("@TaskKey", taskKey)
                        Master.ExecNonQuery("sptTaskUserRollup")
                    Else
                        Master.RemoveParameters()
                        Master.AddParameter("@TaskKey", taskKey)
                        Master.ExecNonQuery("sptTaskUserRolldown")
                    End If


                    ' A non-empty comment in LogManualFlagOffComment is written to the task log
                    ' as-is under "Manual Buckets cleared".
                    If u.OverrideBlank(assignedUser("LogManualFlagOffComment")).Length > 0 Then
                        f.LogEvent(companyKey, userKey, "Task", taskKey, "Manual Buckets cleared", u.OverrideBlank(Task.Item("ProjectKey"), 0, ""), assignedUser("LogManualFlagOffComment"), u.OverrideBlank(Task.Item("ProjectNumber")))
                    End If

                    ' Maps the client's original TaskUserKey to the saved key so the client can
                    ' replace a temporary key on a new row.
                    keyMaps.Add(createMapItem(u.OverrideBlank(assignedUser("TaskUserKey")), taskUserKey))
                    response("keyMap") = keyMaps.ToArray

                    ' A full project reschedule runs by default; when the client sets
                    ' scheduleProject to false, only the update notice is sent, and only outside
                    ' API use.
                    If scheduleProjectFlag Then
                        runProjectReschedule(projectKey, 0L)
                    Else
                        If Not _forAPI Then
                            scheduleUpdatedRTN(companyKey, userKey, projectKey, "")
                        End If
                    End If

                    ' The task row is read again here, after the rollups and any reschedule, so it
                    ' carries the updated values.
                    If returnTaskRowFlag Then
                        response("task") = getASObjectFromDataRow(f.GetTaskRow(taskKey), False)
                    End If

            End Select

            Return setResponse()

        End Function

        ''' <summary>
        ''' Runs sptTaskRollupAssignedNames for the task; it uses and clears Master's shared
        ''' parameter list.
        ''' </summary>
        Private Sub rollupAssignedNames(ByVal taskKey As Long)
            Master.RemoveParameters()
            Master.AddParameter("@TaskKey", taskKey)
            Master.ExecNonQuery("sptTaskRollupAssignedNames")
        End Sub

        ''' <summary>
        ''' The OldKey and NewKey arguments are strings, so numeric keys passed in are converted to
        ''' text; the table name is always "lines".
        ''' </summary>
        Private Function createMapItem(ByVal oldKey As String, ByVal newKey As String) As ASObject
            Dim mapItem As New ASObject
            mapItem.Item("table") = "lines"
            mapItem.Item("NewKey") = newKey
            mapItem.Item("OldKey") = oldKey
            Return mapItem
        End Function

        ''' <summary>
        ''' Moves assignments on a comma-separated list of tasks from one user to another, then
        ''' notifies and refreshes each affected project. It returns the response without calling
        ''' setResponse.
        ''' </summary>
        Public Function reassignTaskUser(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True) Then
                Return response
            End If

            Dim FromUserKey As Long = u.OverrideBlank(parms.Item("FromUserKey"), 0, "")
            Dim ToUserKey As Long = u.OverrideBlank(parms.Item("ToUserKey"), 0, "")
            Dim SendEmail As Integer = u.OverrideBlank(parms.Item("SendEmail"), 0, "")
            Dim RemoveUser As Integer = u.OverrideBlank(parms.Item("RemoveUser"), 0, "")
            ' Expected as comma-separated task keys; an empty value ends the request before any
            ' database call.
            Dim taskKeys As String = u.OverrideBlank(parms.Item("taskKey"), "")
            Dim projectKey As Long

            'No tasks selected. Just quit
            If taskKeys.Length = 0 Then
                Return response
            End If

            'user is being reassign to another user
            If FromUserKey <> 0 And ToUserKey <> 0 Then

                ' The raw key list goes to the procedure as one parameter; nothing happens unless
                ' both the from-user and to-user keys are non-zero.
                Master.RemoveParameters()
                Master.AddParameter("@TaskKey", taskKeys)
                Master.AddParameter("@OldUserKey", FromUserKey)
                Master.AddParameter("@NewUserKey", ToUserKey)
                Master.AddParameter("@RemoveFromProject", RemoveUser)
                Master.ExecNonQuery("sptTaskUserReassign")

                'Only numeric task keys go into the query text
                Dim safeTaskKeys As New List(Of String)
                ' Keeps only parts that parse as Long. For example, "12, 15,abc" becomes "12,15".
                For Each keyText As String In taskKeys.Split(","c)
                    Dim parsedKey As Long
                    If Long.TryParse(keyText.Trim(), parsedKey) Then
                        safeTaskKeys.Add(parsedKey.ToString())
                    End If
                Next

                Dim Sql As String
                ' When no key parses, IN (0) is used so the statement stays valid and matches no
                ' rows.
                Sql = "SELECT DISTINCT ProjectKey FROM tTask (NOLOCK) WHERE TaskKey IN (" & If(safeTaskKeys.Count > 0, String.Join(",", safeTaskKeys), "0") & ") "

                Master.RemoveParameters()
                Dim projects As DataView = Master.ExecuteDataView(CommandType.Text, Sql)

                ' Each distinct project of the selected tasks is handled once, so several tasks in
                ' one project trigger one email and one refresh.
                For Each drv As DataRowView In projects

                    projectKey = u.OverrideNull(drv("ProjectKey"), 0)

                    'Send notification of assignment if send email is checked
                    If SendEmail = 1 Then
                        ' Notifies the receiving user only; the user who lost the tasks is not
                        ' emailed.
                        sendAssignmentNotification(projectKey, ToUserKey)
                    End If

                    If Not _forAPI Then
                        scheduleUpdatedRTN(companyKey, userKey, projectKey, "")
                    End If

                Next

            End If

            ' Reached whether or not the reassignment ran, so requests missing a user key still
            ' return normally without changes.
            MyBase.setEndTime()

            Return response

        End Function

#End Region

    End Class
End Namespace
