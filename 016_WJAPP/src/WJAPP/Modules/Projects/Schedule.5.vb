' Adds one task to a project schedule in a single call, and stores a large schedule payload in
' ordered text chunks. quickTaskAdd picks a predecessor (the one given, or the last top-level
' task), copies the new task through CopyRequestObjects, and saves the schedule and task order. It
' then links each created task to that predecessor, assigns users, optionally notifies them, and
' finally reschedules and reloads the project, recording step timings. scheduleBatchInsert creates
' or reuses a batch key, splits the JSON of batchData into 3900-character rows, and moves them
' through a session temp table into tScheduleBatchDetail.
Imports System.Web.HttpContext
Imports WJAPP.Framework
Imports GALTEVIO.Framework.Converters
Imports System.Math
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports WJAPP.Framework.CommonObjects
Imports GALTEVIO.Framework
Imports System.Data
Imports WJAPP.Framework.CommonObjects.Notifications

Namespace WJAPP.Modules.Projects
    Partial Public Class Schedule : Inherits TransactionEntryBase : Implements IValidation

        ''' <summary>
        ''' Each stage adds its elapsed seconds to response("timings"). Errors during copying or
        ''' linking are recorded as "-13" and do not stop the later stages.
        ''' </summary>
        Public Function quickTaskAdd(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            Dim timeStart As Date = Now
            response("timings") = New ASObject
            Dim application As String = OverrideBlank(parms("application"))
            If application.Length = 0 Then Throw New Exception("Application parameter not set")
            Dim fun As New Functions
            Dim Task As ASObject = parms("task")
            ' When Details is 1 the client's start, duration, constraint and constraint date are
            ' used. Otherwise start and constraint date default to PlanComplete, duration to 1 and
            ' constraint to 2.
            Dim isComplete As Boolean = (OverrideBlank(Task("Details"), 0) = 1) ' at its most basic level
            Dim users As Array = parms("users")
            Dim projectKey As Long = Task("ProjectKey")
            If Not checkAccess("tProject", projectKey, "") Then Return setResponseAccessDenied()
            Dim hasPredessor As Boolean = False
            Dim PlanComplete As Date = CDate(Task("PlanComplete"))
            Dim PlanStart As Date = IIf(isComplete, Task("PlanStart"), PlanComplete)
            Dim PredTaskKey As Long = OverrideBlank(Task("PredTaskKey"), 0)
            Dim PredTask As ASObject
            Dim ShowOnCalendar As Short = OverrideBlank(Task("ShowOnCalendar"), 0)
            Dim PlanDuration As Short = IIf(isComplete, OverrideBlank(Task("PlanDuration"), 1), 1)
            Dim PlanCriticalPath As Long = 0
            Dim taskConstraint As Short = IIf(isComplete, OverrideBlank(Task("TaskConstraint"), 2), 2)
            Dim constraintDate As Date = IIf(isComplete, Task("ConstraintDate"), PlanComplete)
            Dim orderAddKey As Long = OverrideBlank(Task("TaskKey"), 0)
            Dim constrainedByOrdered As Boolean = False
            Dim returnTaskRow As Boolean = OverrideBlank(parms("returnTaskRow"), True)

            ' With an explicit predecessor, the order-add key becomes that task's summary task, or
            ' the predecessor itself when it has none.
            If PredTaskKey > 0 Then
                PredTask = u.getASObjectFromDataRow(fun.GetTaskRow(PredTaskKey))
                If PredTask("taskConstraint") = 7 Then constrainedByOrdered = True
                If OverrideBlank(PredTask("SummaryTaskKey"), 0) > 0 Then
                    orderAddKey = PredTask("SummaryTaskKey")
                Else
                    orderAddKey = PredTaskKey
                End If

            Else  'order add at the end of last parent task.....
                dba.RemoveParameters()
                ' Without a predecessor, the top-level task with the highest DisplayOrder in the
                ' project is used. Its key becomes PrevKey, or 0 when blank.
                PredTask = getASObjectFromDataRow(dba.ExecuteDataRow(CommandType.Text, "SELECT * FROM tTask (nolock) WHERE ProjectKey = " & projectKey & " AND ISNULL(SummaryTaskKey, 0) = 0 AND DisplayOrder = (SELECT MAX(DisplayOrder) FROM tTask (nolock) WHERE ProjectKey = " & projectKey & " AND ISNULL(SummaryTaskKey, 0) = 0)"))
                Task("PrevKey") = OverrideBlank(PredTask("TaskKey"), 0)
            End If
            Dim c As New CopyRequestObjects(companyKey, userKey, projectKey, timeZoneIndex)

            Try
                'Copy the task first... 
                Dim parentKEy As Long = OverrideBlank(PredTask("SummaryTaskKey"), 0)
                ' The new task is copied under the predecessor's parent (summary task key 0 for
                ' top level), at the predecessor's DisplayOrder.
                Dim ParentTask As ASObject = getASObjectFromDataRow(fun.GetTaskRow(OverrideBlank(PredTask("SummaryTaskKey"), 0)))
                If Not copyTask(c, Task, ParentTask, OverrideBlank(PredTask("DisplayOrder"), 0), application) Then appendError("-13", "row")
            Catch ex As Exception
                appendError("-13", "row")
            Finally

                ' Runs even if the copy failed, so the schedule manager is saved and task order is
                ' recalculated before taskMap is read below.
                c.saveScheduleMgr()
                setTaskOrder(projectKey)
            End Try
            ' Ticks are 100-nanosecond units, so dividing by 10,000,000 gives seconds; for
            ' example, 25,000,000 ticks is recorded as 2.5.
            response("timings")("1 presave") = (Now.Ticks - timeStart.Ticks) / 10000000
            timeStart = Now
            Try
                'Start Predecessor stuff...
                If OverrideBlank(Task("TaskConstraint")) <> 7 Then
                    If Not c.taskMap Is Nothing Then
                        ' Every non-empty entry in c.taskMap is a task created by the copy,
                        ' identified by its newTaskKey.
                        For Each de As DictionaryEntry In c.taskMap
                            Dim newTask As ASObject = de.Value
                            If Not newTask Is Nothing Then
                                dba.RemoveParameters()
                                dba.AddParameter("@TaskKey", OverrideBlank(newTask("newTaskKey"), 0))
                                ' Links the new task finish-to-start with zero lag to PredTask,
                                ' which is the given predecessor or the last top-level task found
                                ' above.
                                dba.AddParameter("@PredecessorKey", OverrideBlank(PredTask("TaskKey"), 0))
                                dba.AddParameter("@Type", "FS")
                                dba.AddParameter("@Lag", 0)
                                dba.AddIdentity("@oIdentity")
                                dba.ExecNonQuery("sptTaskPredecessorInsert")
                                ' hasPredessor stays False here, so assignments depend only on
                                ' whether any users were sent.
                                If hasPredessor = False And users.Length > 0 Then
                                    For i As Long = 0 To users.Length - 1
                                        Dim user As ASObject = users(i)
                                        Dim taskUserKey As Long = OverrideBlank(user("UserKey"), 0)
                                        Dim ServiceKey As Long = OverrideBlank(user("ServiceKey"), 0)
                                        ' A user given without a service falls back to that user's
                                        ' DefaultServiceKey.
                                        If taskUserKey > 0 And ServiceKey = 0 Then
                                            Dim userASO As ASObject = u.getASObjectFromDataRow(fun.GetUserRow(user("UserKey")))
                                            ServiceKey = OverrideBlank(userASO("DefaultServiceKey"), 0)
                                        End If
                                        dba.RemoveParameters()
                                        ' A user key of 0 goes through DBValue with 0 as the
                                        ' second argument, as does the service key below.
                                        dba.AddParameter("@UserKey", SqlDbType.Int, 16, DBValue(taskUserKey, 0))
                                        dba.AddParameter("@TaskKey", SqlDbType.Int, 16, OverrideBlank(newTask("newTaskKey"), 0))
                                        dba.AddParameterDec("@Hours", OverrideNull(user("Hours")))
                                        dba.AddParameter("@PercComp", SqlDbType.Int, 16, 0)
                                        dba.AddParameter("@ActStart", SqlDbType.SmallDateTime, 16, DBNull.Value)
                                        dba.AddParameter("@ActComplete", SqlDbType.SmallDateTime, 16, DBNull.Value)
                                        dba.AddParameter("@ReviewedByTraffic", SqlDbType.SmallInt, 16, 0)
                                        dba.AddParameter("@LoggedUserKey", SqlDbType.Int, 16, userKey)
                                        dba.AddParameter("@ServiceKey", SqlDbType.Int, 16, DBValue(ServiceKey, 0))
                                        ' The extra parameter is sent only for companies with the
                                        ' fusionPastBucket customization.
                                        If hasCustomization("fusionPastBucket") Then
                                            dba.AddParameter("@DefaultManualAdjustment", 1)
                                        End If
                                        dba.ExecNonQuery("sptTaskUserInsert")
                                    Next
                                    'Send notifications to assigned users
                                    If OverrideBlank(Task("sendNotifications"), 0) > 0 Then
                                        For i As Long = 0 To users.Length - 1
                                            Dim user As ASObject = users(i)
                                            Dim alTasks As New ArrayList
                                            alTasks.Add(OverrideBlank(newTask("newTaskKey"), 0))
                                            Dim taskList As Long() = alTasks.ToArray(GetType(Long))
                                            CommonObjects.Notifications.sendAssignmentNotification(projectKey, user("UserKey"), userKey, userEmail, culture, companyKey, taskList, True) 'can add a reference ID if wanted.
                                        Next
                                    End If
                                End If
                            End If
                            ' If taskMap holds several entries, each iteration overwrites
                            ' response("task"), so the last one remains.
                            If returnTaskRow Then
                                response("task") = getASObjectFromDataRow(fun.GetTaskRow(newTask("newTaskKey")))
                            End If
                            addAutomationEvent("task", "taskAdded", OverrideBlank(newTask("newTaskKey"), 0))
                        Next
                    End If
                End If
                response("timings")("2 inserttask") = (Now.Ticks - timeStart.Ticks) / 10000000
                timeStart = Now
            Catch ex As Exception
                appendError("-13", "row")
            Finally
                ' Reschedule and reload run whether or not the linking stage failed, so the
                ' response always carries the reloaded schedule.
                runProjectReschedule(projectKey)
                response("timings")("3 reschedule") = (Now.Ticks - timeStart.Ticks) / 10000000
                timeStart = Now
                loadSchedule(projectKey, Nothing)
                response("timings")("4 reloadtasks") = (Now.Ticks - timeStart.Ticks) / 10000000
                timeStart = Now
            End Try
            Return setResponse()
        End Function
        ''' <summary>
        ''' Called repeatedly to build one schedule batch. Each call appends one group of chunk rows
        ''' under the batch key.
        ''' </summary>
        Public Function scheduleBatchInsert(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            Dim projectKey As Long = OverrideBlank(parms("projectKey"), 0)
            If Not checkAccess("tProject", projectKey, "") Then Return setResponseAccessDenied()
            Dim batchKey As String = ""
            ' The first call has no key. A header row is created, and its GUID output is returned
            ' so later calls can pass it back and append.
            If parms("scheduleBatchKey") Is Nothing Then
                'Create batch header record
                dba.RemoveParameters()
                dba.AddParameter("@ProjectKey", projectKey)
                dba.AddParameter("@UserKey", userKey)
                dba.AddParameter("@ScheduleBatchKey", SqlDbType.UniqueIdentifier, direction:=ParameterDirection.Output)
                dba.ExecNonQuery("sptScheduleBatchInsert")
                batchKey = OverrideBlank(dba.GetParameterValue("@ScheduleBatchKey"))
                response("scheduleBatchKey") = batchKey
            Else
                batchKey = OverrideBlank(parms("scheduleBatchKey"))
            End If

            Dim jsonser As New WJsonSerializer()
            ' Dates are serialized without a time zone suffix before the text is chunked.
            Dim jBatch As String = OverrideBlank(jsonser.SerializeASObject(parms("batchData"), "yyyy'-'MM'-'dd'T'HH':'mm':'ss"))
            Dim pos As Long = 0
            Dim alRows As New ArrayList
            Dim sortOrder As Long
            Dim batchID As Long
            ' The connection must stay open so that #BatchDetail, which exists only for this
            ' connection's session, survives across the following commands.
            dba.AutoCloseConnection = False
            dba.RemoveParameters()
            dba.AddParameter("@ScheduleBatchKey", batchKey)
            ' Numbering continues from existing rows. For example, with max SortOrder 5 and max
            ' BatchID 2, this call writes SortOrder 6, 7, … and BatchID 3.
            Dim dr As DataRow = dba.ExecuteDataRow(CommandType.Text, "SELECT ISNULL(MAX(SortOrder), 0) AS SortOrder, ISNULL(MAX(BatchID), 0) AS BatchID FROM tScheduleBatchDetail (nolock) WHERE ScheduleBatchKey = @ScheduleBatchKey")
            If Not dr Is Nothing Then
                sortOrder = OverrideNull(dr("SortOrder"), 0)
                batchID = OverrideNull(dr("BatchID"), 0)
            End If
            batchID += 1
            dba.RemoveParameters()
            ' The false predicate clones the detail table's columns into the temp table with no
            ' rows.
            dba.ExecNonQuery(CommandType.Text, "SELECT * INTO #BatchDetail FROM tScheduleBatchDetail (nolock) WHERE 1 = 2", True)
            While pos < jBatch.Length
                sortOrder += 1
                Dim l As Long
                ' Chunks are at most 3900 characters. For an 8000-character string, the rows hold
                ' 3900, 3900 and 200 characters, and empty JSON produces no rows.
                If pos + 3900 < jBatch.Length Then
                    l = 3900
                Else
                    l = jBatch.Length - pos
                End If
                Dim rec As New ASObject
                rec("ScheduleBatchKey") = batchKey
                rec("BatchData") = OverrideBlank(jBatch.Substring(pos, l))
                rec("SortOrder") = sortOrder
                rec("BatchID") = batchID
                alRows.Add(rec)
                pos += 3900
            End While
            ' On bulk copy failure, the database error HTML is returned and nothing reaches the
            ' permanent table.
            If Not dba.bulkCopyFromArray(alRows.ToArray(), "#BatchDetail") Then
                appendError(dba.ErrorsHTML, "row", "", "")
                Return setResponse()
            Else
                ' SELECT * works because the temp table was cloned from tScheduleBatchDetail, so
                ' the columns line up.
                dba.ExecNonQuery(CommandType.Text, "INSERT tScheduleBatchDetail SELECT * FROM #BatchDetail", True)
            End If
            ' Restored only on the success path, after the temp table has been used.
            dba.AutoCloseConnection = True
            Return setResponse()
        End Function
    End Class
End Namespace
