' Copies, moves and reorders tasks in a project schedule, as remote calls that take an ASObject
' request. dropTemplate and duplicateTask pass a task tree to the recursive copyTask. copyTask
' creates each new task through the Schedule held in a shared CopyRequestObjects and records
' source-to-new task keys in its taskMap. Predecessor links are then rebuilt from that map.
' dragDropTask and moveTaskInOut hand the work to a ScheduleMgr instead. Once past the request and
' access checks, each public method renumbers tasks with setTaskOrder and reloads the schedule in
' Finally blocks, so the client gets a fresh schedule even after an error.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.DateTimeExtensions
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Projects
Partial Public Class Schedule
    Inherits TransactionEntryBase

    ''' <summary>
    ''' Copies a dragged template task and its children into the project given by the projectKey
    ''' parameter, then rebuilds predecessors and to-dos on the server from a temporary key map.
    ''' </summary>
    Public Function dropTemplate(ByVal request As ASObject) As ASObject
        If Not Me.initRequest(request) Then Return response
        Dim application As String = u.OverrideBlank(parms("application"))
        If application.Length = 0 Then Throw New Exception("Application parameter not set")

        Dim dragTask As ASObject = parms("dragTask")
        Dim dropTask As ASObject = parms("dropTask")
        Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0, "")
        Dim parentTask As ASObject = Nothing
        Dim nextOrder As Long = 0
        ' With a drop target, the copy goes under the target's summary task at the displayOrder
        ' parameter; without one, a stub parent with TaskKey 0 puts it at the top level.
        If Not dropTask Is Nothing Then
            parentTask = getASObjectFromDataRow(f.GetTaskRow(u.OverrideBlank(dropTask("SummaryTaskKey"), 0, "")))
            nextOrder = u.OverrideBlank(parms("displayOrder"), 0, "")
        Else
            parentTask = New ASObject
            parentTask("TaskKey") = 0
        End If

        dragTask("ProjectKey") = projectKey

        ' One request object is shared by every recursive copyTask call, so taskMap ends up
        ' holding an entry for each task copied.
        Dim req As New CopyRequestObjects(companyKey, userKey, projectKey, timeZoneIndex)

        Try

            ' A failed copy only records an error; the key map is still built from whatever tasks
            ' were created before the failure.
            If Not copyTask(req, dragTask, parentTask, nextOrder, application) Then
                appendError("-12", "row")
            End If

            ' Keeping the connection open lets the #KeyMap temporary table, which lives only for
            ' its session, still exist when the stored procedures below run.
            oDB.AutoCloseConnection = False
            oDB.RemoveParameters()
            Dim sql As String = "CREATE TABLE #KeyMap (OldKey int NULL, NewKey int NULL)"
            oDB.ExecNonQuery(CommandType.Text, sql)

            Dim r As New ASObject
            Dim e As System.Collections.IDictionaryEnumerator = req.taskMap.GetEnumerator
            While e.MoveNext
                Dim i As DictionaryEntry = e.Current

                ' Each taskMap key is a source task key and each value holds its newTaskKey, so
                ' each row pairs old and new keys; a missing new key is written as 0.
                sql = "INSERT #KeyMap VALUES (" & i.Key & "," & u.OverrideBlank(i.Value("newTaskKey"), 0, "").ToString & ")"
                oDB.ExecNonQuery(CommandType.Text, sql)

            End While

            ' Called with no parameters while #KeyMap is still on the open connection.
            oDB.ExecNonQuery("sptTaskCopyTemplatePredecessors")
            oDB.RemoveParameters()
            oDB.AddParameter("@UserKey", userKey)
            oDB.ExecNonQuery("sptActivityCopyTemplateToDos")

            oDB.AutoCloseConnection = True


        Catch ex As Exception
            appendError("-12", "row")
        Finally
            ' Reset here as well, so an exception thrown before the earlier reset doesn't leave
            ' auto-close turned off.
            oDB.AutoCloseConnection = True
            ' Order matters: the schedule manager is saved before tasks are renumbered,
            ' rescheduled and reloaded.
            req.saveScheduleMgr()
            setTaskOrder(projectKey)
            runProjectReschedule(projectKey)

            loadSchedule(projectKey, req.taskMap)
        End Try

        Return setResponse()

    End Function

    ''' <summary>
    ''' Duplicates a task tree inside its own project, then recreates the predecessor links of every
    ''' copy.
    ''' </summary>
    Public Function duplicateTask(ByVal request As ASObject) As ASObject
        If Not Me.initRequest(request) Then Return response
        Dim application As String = u.OverrideBlank(parms("application"))
        If application.Length = 0 Then Throw New Exception("Application parameter not set")

        Dim copyTask As ASObject = parms("copyTask")
        Dim dropTask As ASObject = parms("dropTask")
        Dim parentTask As ASObject = Nothing
        ' -1 tells copyTask to place the copy right after its source; a source with DisplayOrder 3
        ' gives a copy with 4.
        Dim nextOrder As Long = -1
        Dim projectKey As Long = u.OverrideBlank(copyTask("ProjectKey"), 0, "")
        ' Without a drop target, parentTask stays Nothing and each copy keeps its source's summary
        ' task.
        If Not dropTask Is Nothing Then
            parentTask = getASObjectFromDataRow(f.GetTaskRow(u.OverrideBlank(dropTask("SummaryTaskKey"), 0, "")))
            nextOrder = u.OverrideBlank(dropTask("DisplayOrder"), 0, "")
        End If


        Dim req As New CopyRequestObjects(companyKey, userKey, projectKey, timeZoneIndex)

        Try

            If Not Me.copyTask(req, copyTask, parentTask, nextOrder, application) Then
                appendError("-10", "row")
            End If

        Catch ex As Exception
            appendError("-10", "row")
        Finally
            ' Saving and renumbering happen before predecessors are inserted, whether or not the
            ' copy succeeded.
            req.saveScheduleMgr()
            setTaskOrder(projectKey)
        End Try

        Try

            Dim en As System.Collections.IDictionaryEnumerator = req.taskMap.GetEnumerator
            While en.MoveNext

                Dim e As DictionaryEntry = en.Current
                Dim t As ASObject = e.Value
                Dim newTaskKey As Long = u.OverrideBlank(t("newTaskKey"), 0, "")

                If Not t("pred") Is Nothing Then
                    For Each p As ASObject In t("pred")

                        Dim predTaskKey As Long = u.OverrideBlank(p("PredecessorKey"), 0, "")
                        Dim newPredKey As Long

                        ' A predecessor that was also copied is remapped to its copy; any other
                        ' predecessor keeps its original key. If tasks 10 and 11 are copied to 50
                        ' and 51 and 11 follows 10, then 51 follows 50, while a predecessor 5
                        ' outside the copy stays 5.
                        If req.taskMap.Contains(predTaskKey.ToString) Then
                            newPredKey = u.OverrideBlank(req.taskMap(predTaskKey.ToString)("newTaskKey"), 0, "")
                        Else
                            newPredKey = predTaskKey
                        End If

                        oDB.RemoveParameters()
                        oDB.AddParameter("@TaskKey", newTaskKey)
                        oDB.AddParameter("@PredecessorKey", newPredKey)
                        oDB.AddParameter("@Type", u.OverrideBlank(p("Type")))
                        oDB.AddParameter("@Lag", u.OverrideBlank(p("Lag"), 0, ""))
                        oDB.AddIdentity("@oIdentity")


                        oDB.ExecNonQuery("sptTaskPredecessorInsert")

                    Next


                End If

            End While

        Catch ex As Exception
            appendError("-10", "row")
        Finally
            runProjectReschedule(projectKey)

            loadSchedule(projectKey, req.taskMap)

            ' Lets the client find the first copied task in project order.
            response("topTaskKey") = getTopTaskKey(req)
        End Try


        Return setResponse()

    End Function

    ''' <summary>
    ''' Returns the project's AutoIDTask flag, reading null as 0, and False when the project row
    ''' isn't found.
    ''' </summary>
    Private Function getAutoIDTask(ByVal projectKey As Long) As Boolean

        Dim projectRow As DataRow = f.GetProjectRow(projectKey)
        If Not projectRow Is Nothing Then
            Return u.DBBool(u.OverrideNull(projectRow("AutoIDTask"), 0))
        End If

        Return False

    End Function

    ''' <summary>
    ''' Returns the new task key that comes first by ProjectOrder, or 0 when nothing was copied or
    ''' no matching row is found.
    ''' </summary>
    Private Function getTopTaskKey(ByVal req As CopyRequestObjects) As Long

        Dim ls As New ArrayList
        Dim en As System.Collections.IDictionaryEnumerator = req.taskMap.GetEnumerator
        While en.MoveNext
            Dim e As DictionaryEntry = en.Current
            Dim t As ASObject = e.Value
            ls.Add(u.OverrideBlank(t("newTaskKey"), 0, ""))
        End While

        ' Stops before the IN list is built, since an empty list would produce invalid SQL.
        If ls.Count = 0 Then Return 0

        oDB.RemoveParameters()
        Dim topTasks As Array = getArrayFromDataTable(oDB.ExecuteDataTable(CommandType.Text, "SELECT TaskKey FROM tTask (nolock) WHERE TaskKey IN (" & Join(ls.ToArray, ",") & ") ORDER BY ProjectOrder"))
        If topTasks.Length > 0 Then Return u.OverrideBlank(topTasks(0)("TaskKey"), 0, "")

        Return 0

    End Function

    ''' <summary>
    ''' With the defaults, renumbering starts at the top level of the project with order 0 and level
    ''' 0.
    ''' </summary>
    Private Sub setTaskOrder(ByVal projectKey As Long, Optional ByVal parentTaskKey As Long = 0, Optional ByVal currentOrder As Long = 0, Optional ByVal taskLevel As Long = 0, Optional ByVal autoIDTask As TriState = TriState.UseDefault)

        ' When no flag is passed, the Boolean project setting converts to TriState.True or
        ' TriState.False.
        If autoIDTask = TriState.UseDefault Then autoIDTask = getAutoIDTask(projectKey)
        oDB.RemoveParameters()
        oDB.AddParameter("@ProjectKey", projectKey)
        oDB.AddParameter("@ParentTaskKey", parentTaskKey)
        oDB.AddParameter("@CurrentOrder", currentOrder)
        oDB.AddParameter("@TaskLevel", taskLevel)
        oDB.AddParameter("@AutoIDTask", u.DBBoolValue(autoIDTask))
        oDB.ExecNonQuery("sptTaskOrder")

        ' Recurring tasks are validated after each reorder.
        oDB.RemoveParameters()
        oDB.AddParameter("@ProjectKey", projectKey)
        oDB.ExecNonQuery("spScheduleValidateRecurring")

    End Sub

    ''' <summary>
    ''' Recursively copies one task and its children under parentNode, records the key mapping in
    ''' req.taskMap, and returns False at the first failure. Tasks copied before that failure are
    ''' kept.
    ''' </summary>
    Private Function copyTask(ByVal req As CopyRequestObjects, ByVal task As ASObject, ByVal parentNode As ASObject, ByVal displayOrder As Long, ByVal application As String, Optional ByVal trackBudget As TriState = TriState.UseDefault, Optional ByVal copyUsers As Boolean = True) As Boolean

        Dim bag As RemoteObjectRequest = req.ro
        Dim sched As Schedule = req.sched

        Dim taskData As New ASObject
        u.mergeASObjects(task, taskData)
        ' Key -1 makes updateTask create a new task. Project order, progress and actual dates are
        ' cleared so the copy starts unscheduled and not started.
        taskData("TaskKey") = -1
        ' displayOrder -1 keeps the source's order plus one; any other value is used plus one.
        ' Children passed 1, 2 and 3 get orders 2, 3 and 4.
        taskData("DisplayOrder") = IIf(displayOrder = -1, u.OverrideBlank(taskData("DisplayOrder"), 0, "") + 1, displayOrder + 1)
        taskData("ProjectOrder") = Nothing
        taskData("PercComp") = 0
        taskData("ActStart") = Nothing
        taskData("ActComplete") = Nothing
        taskData("ScheduleTask") = task("ScheduleTask")
        If parentNode Is Nothing Then
            taskData("SummaryTaskKey") = task("SummaryTaskKey")
        Else
            taskData("SummaryTaskKey") = parentNode("TaskKey")
        End If


        Dim taskID As String = u.OverrideBlank(taskData("TaskID"))
        Dim cnt As Integer = 0
        ' Appends underscores while ValidTaskID returns a positive count for the target project,
        ' so "A1" becomes "A1_" and so on. After 20 tries the ID is kept as it stands.
        Do While f.ValidTaskID(req.projectKey, taskID) > 0 And cnt < 20
            taskID &= "_"
            cnt += 1
        Loop
        taskData("TaskID") = taskID
        taskData("ProjectKey") = req.projectKey

        Dim trackBudgetFlag As Integer

        ' UseDefault takes the budget flag from the source task.
        If trackBudget = TriState.UseDefault Then
            trackBudgetFlag = u.OverrideBlank(task("TrackBudget"), 0, "")
        Else
            trackBudgetFlag = u.DBBoolValue(trackBudget)
        End If

        Dim sourceTaskKey As Long = u.OverrideBlank(task("TaskKey"), 0, "")
        bag.clearParams()
        bag.addParam("task", taskData)
        bag.addParam("updatedTasks", (New ArrayList).ToArray)
        bag.addParam("timeZoneIndex", req.timeZoneIndex)
        bag.addParam("application", application)

        ' An error in the result or a zero task key ends the copy with False.
        Dim result As ASObject = sched.updateTask(bag)
        If responseErrorsExist(result) Then Return False

        Dim taskKey As Long = u.OverrideBlank(result("TaskKey"), 0, "")
        If taskKey = 0 Then Return False

        With req.oScheduleMgr
            .addTask(taskKey)
            ' The display orders of every sibling under the same summary task are reloaded into
            ' the manager.
            .setTaskDisplayOrders(getArrayFromDataTable(oDB.ExecuteDataTable(CommandType.Text, "SELECT TaskKey, DisplayOrder FROM tTask (nolock) WHERE SummaryTaskKey = " & u.OverrideBlank(taskData("SummaryTaskKey"), 0, "").ToString)))
            ' If the requested budget flag can't be applied, the task is given the opposite flag.
            If Not .SetTrackBudget(req.projectKey, taskKey, trackBudgetFlag, u.OverrideBlank(task("ScheduleTask"), 1, "")) Then
                .setTaskTrackBudgetFlag(taskKey, IIf(trackBudgetFlag = 1, 0, 1))
            End If

            req.saveScheduleMgr()
        End With

        Dim oTaskASO As New ASObject
        oTaskASO("newTaskKey") = taskKey
        oTaskASO("pred") = task("predecessors")

        ' The map is keyed by the source key as a string, and pred keeps the source's predecessors
        ' so callers can remap them.
        req.taskMap(sourceTaskKey.ToString) = oTaskASO

        If copyUsers Then

            oDB.RemoveParameters()
            oDB.AddParameter("@TaskKey", sourceTaskKey)
            ' Each assignment of the source task is copied with the same user, service and hours,
            ' but with progress and actual dates reset.
            Dim users As Array = getArrayFromDataTable(oDB.ExecuteDataTable("sptTaskUserGetListForTask"))
            Dim targetTasks() As Long = {taskKey}
            Dim x As Long = 0
            For Each usr As ASObject In users
                x += 1
                oDB.RemoveParameters()
                oDB.AddParameter("@TaskUserKey", 0)
                oDB.AddParameter("@TaskKey", taskKey)
                oDB.AddParameter("@UserKey", u.OverrideBlank(usr("UserKey"), 0, ""))
                oDB.AddParameter("@ServiceKey", u.OverrideBlank(usr("ServiceKey"), 0, ""))
                oDB.AddParameterDec("@Hours", u.OverrideNull(usr("Hours"), System.Convert.ToDecimal(0), 2))
                oDB.AddParameter("@PercComp", 0)
                oDB.AddParameter("@ActStart", DBNull.Value)
                oDB.AddParameter("@ActComplete", DBNull.Value)
                oDB.AddParameter("@ReviewedByTraffic", 0)
                oDB.AddParameter("@LoggedUserKey", userKey)
                If hasCustomization("fusionPastBucket") Then
                    oDB.AddParameter("@ManualAdjustment", 1)
                End If
                oDB.ExecNonQuery("sptTaskUserUpdate")

            Next

        End If

        ' taskData now carries the new key and serves as the parent node for the children.
        If Not task("children") Is Nothing Then
            taskData("TaskKey") = taskKey
            Dim children As Array = task("children")
            Dim cnt2 As Long = 1
            For Each t As ASObject In children
                If Not copyTask(req, t, taskData, cnt2, application, trackBudget, copyUsers) Then
                    Return False
                End If
                cnt2 += 1
            Next
        End If

        Return True

    End Function

    ''' <summary>
    ''' Moves a task under another task, or to the top level when no drop task is given. It requires
    ''' task-edit access to the project.
    ''' </summary>
    Public Function dragDropTask(ByVal request As ASObject) As ASObject
        If Not Me.initRequest(request) Then Return response
        Dim dragTask As ASObject = parms("dragTask")
        Dim projectKey As Long = u.OverrideBlank(dragTask("ProjectKey"), 0, "")
        If Not checkAccess("tProject", projectKey, "prjEditTasks", True) Then Return setResponseAccessDenied()

        Dim lNewParentTask As Long = 0
        If Not parms("dropTask") Is Nothing Then
            lNewParentTask = u.OverrideBlank(parms("dropTask")("TaskKey"), 0, "")
        End If

        Try
            Dim oScheduleMgr As New ScheduleMgr
            ' On failure, the manager's error string is returned to the client as the error.
            If Not oScheduleMgr.MoveTask(projectKey, u.OverrideBlank(dragTask("TaskKey"), 0, ""), lNewParentTask, u.OverrideBlank(dragTask("TrackBudget"), 0, ""), u.OverrideBlank(dragTask("ScheduleTask"), 0, "")) Then
                appendError(oScheduleMgr.ErrorString, "row")
            End If

        Catch ex As Exception
            appendError("-16", "row")
        Finally
            setTaskOrder(projectKey)
            runProjectReschedule(projectKey)

            loadSchedule(projectKey)
        End Try

        Return setResponse()

    End Function

    ''' <summary>
    ''' Moves a task out of, or into, a summary level, depending on the moveOut parameter; the error
    ''' code is -15 for out and -14 for in.
    ''' </summary>
    Public Function moveTaskInOut(ByVal request As ASObject) As ASObject
        If Not Me.initRequest(request) Then Return response

        Dim task As ASObject = parms("moveTask")
        Dim projectKey As Long = u.OverrideBlank(task("ProjectKey"), 0, "")
        If Not Me.checkAccess("tProject", projectKey) Then Return setResponseAccessDenied()

        Dim moveOut As Boolean = u.OverrideBlank(parms("moveOut"), False, "")

        Try

            Dim oScheduleMgr As New ScheduleMgr
            If moveOut Then
                If Not oScheduleMgr.MoveTaskOut(projectKey, u.OverrideBlank(task("TaskKey"), 0, ""), True) Then
                    appendError(oScheduleMgr.ErrorString, "row")
                End If

            Else
                If Not oScheduleMgr.MoveTaskIn(projectKey, u.OverrideBlank(task("TaskKey"), 0, ""), True, True) Then
                    appendError(oScheduleMgr.ErrorString, "row")
                End If

            End If

        Catch ex As Exception
            appendError(IIf(moveOut, "-15", "-14"), "row")
        Finally
            setTaskOrder(projectKey)
            loadSchedule(projectKey)

        End Try

        Return setResponse()

    End Function

End Class
End Namespace
