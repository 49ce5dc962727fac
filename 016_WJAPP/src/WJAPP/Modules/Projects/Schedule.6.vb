' Handles three schedule requests for a project. Each handler starts with initRequest, which
' returns the prepared response if it fails, and finishes with setResponse, sharing the parms,
' response, d, u and f members. updateScheduleDM first records the current task users. When a
' schedule batch key is given, it rebuilds tasksDM from cached batch rows. It then passes
' everything to PlatScheduleSave and, on success, returns the change lists and runs the
' recurring-task procedures. rolldownAssignments and addAuditLog each do one database step per
' request.
Imports System.Web
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports MELVOTRO.User
Imports System.Math

Namespace WJAPP.Modules.Projects
Partial Public Class Schedule
    Inherits TransactionEntryBase
    Implements GALTEVIO.Framework.IValidation

    Public Function updateScheduleDM(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim dLog As New DebugLog(userKey, "updateScheduleDM fullLogging", 45)
        Try
            Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0L)
            Dim project As ASObject = parms("project")
            Dim pm As New ASObject
            If Not checkAccess("tProject", projectKey) Then
                Return setResponseAccessDenied()
            End If
            ' Stops before any database writes when the project row can't be loaded; this same
            ' pre-save row later supplies the old status values for checkProjectStatus.
            Dim pRow As DataRow = f.GetProjectRow(projectKey)
            If pRow Is Nothing Then
                appendError("Error saving project")
                Return setResponse()
            End If
            'Save Values Before Save
            d.RemoveParameters()
            d.AddParameter("@ProjectKey", projectKey)
            ' Task users are captured before the save so the client receives both this snapshot
            ' and the post-save results in one response.
            response("oldTaskUsers") = getArrayFromDataTable(d.ExecuteDataTable("sptTaskUserGetList"))
            Dim taskChanges As PlatSaveResponse
            dLog.addDebugText("Before PlatSchedSave. ProjectKey: " & projectKey.ToString)

            'If Tasks were saved via the schedule batch, then add the entries to TasksDM
            Dim scheduleBatchKey As String = u.OverrideBlank(parms("scheduleBatchKey"))
            ' A blank batch key skips the whole block, so any tasksDM sent by the client is used
            ' unchanged.
            If scheduleBatchKey.Length > 0 Then
                Try
                    Dim deserializer As New GALTEVIO.Framework.Converters.WJsonSerializer()
                    Dim batchItem As ASObject
                    Dim batchItems As New ArrayList
                    Dim curBatchID As Long = -1
                    Dim curBatchText As String = ""

                    d.RemoveParameters()
                    d.AddParameter("@ScheduleBatchKey", SqlDbType.UniqueIdentifier, u.cGUID(scheduleBatchKey))
                    Dim dt As DataTable = d.ExecuteDataTable("sptScheduleBatchDetailGet")
                    dLog.addDebugText("Batch Count: " & dt.Rows.Count.ToString)
                    'Combine all the JSON text for each batch into a single string
                    For Each row As DataRow In dt.Rows
                        ' Reads as "BatchID differs from curBatchID", because VB evaluates (x =
                        ' curBatchID) = False. Rows must arrive grouped by BatchID, since each
                        ' change of ID flushes the text gathered so far as one JSON document. For
                        ' BatchIDs 1,1,2, the two rows of batch 1 are joined and deserialized when
                        ' the row for 2 appears. The first row flushes nothing because the text is
                        ' still empty, and a null BatchID counts as 0.
                        If u.OverrideNull(row("BatchID"), 0L) = curBatchID = False Then
                            If curBatchText.Length > 0 Then
                                batchItems.Add(deserializer.DeserializeObject(curBatchText))
                            End If
                            curBatchID = u.OverrideNull(row("BatchID"), 0L)
                            curBatchText = ""
                        End If
                        curBatchText &= u.OverrideNull(row("BatchData"))
                    Next
                    dLog.addDebugText("Batch Text Loaded")

                    'Deserialize JSON & compile a single collection of inserts, updates & deletes
                    If curBatchText.Length > 0 Then
                        ' Flushes the last group, which the loop above never reaches.
                        batchItems.Add(deserializer.DeserializeObject(curBatchText))
                    End If
                    dLog.addDebugText("Deserialize JSON Complete")
                    Dim insertedItems As New ArrayList
                    Dim updatedItems As New ArrayList
                    Dim deletedItems As New ArrayList
                    For Each ob As ASObject In batchItems
                        ' Each batch holds a type code and a data string that is itself JSON, so
                        ' it is deserialized a second time. Its "array" entries are appended to
                        ' the matching list, and type codes other than I, U and D are dropped.
                        batchItem = deserializer.DeserializeObject(CType(ob("data"), String))
                        Select Case ob("type")
                            Case "I" : insertedItems.AddRange(batchItem("array"))
                            Case "U" : updatedItems.AddRange(batchItem("array"))
                            Case "D" : deletedItems.AddRange(batchItem("array"))
                        End Select
                    Next
                    If parms("newMods") IsNot Nothing Then
                        Try
                            ' Extra updates from newMods are appended after the batch updates; any
                            ' failure while adding them is ignored and the save goes on.
                            updatedItems.AddRange(parms("newMods")("updatedItems"))
                        Catch ex As Exception
                        End Try
                    End If

                    Dim tasksDM = New ASObject
                    tasksDM("insertedItems") = insertedItems.ToArray
                    tasksDM("updatedItems") = updatedItems.ToArray
                    tasksDM("deletedItems") = deletedItems.ToArray
                    ' Replaces whatever tasksDM the request carried, so the batch cache becomes
                    ' the only source of task changes.
                    parms("tasksDM") = tasksDM
                    dLog.addDebugText("Building tasksDM")

                    'Delete the Cache Batches
                    d.RemoveParameters()
                    d.AddParameter("@ScheduleBatchKey", SqlDbType.UniqueIdentifier, u.cGUID(scheduleBatchKey))
                    ' The cache is deleted only after tasksDM is built. An exception earlier in
                    ' this block returns an error before this point, so the batch rows remain.
                    d.ExecNonQuery("sptScheduleBatchDelete")
                    dLog.addDebugText("Deleting Batch Cache")
                Catch ex As Exception
                    appendError("An error occurred while saving the schedule")
                    Return setResponse()
                End Try
            End If

            ' Each change set is wrapped in a DataManager, and tasksFromTemplate is converted with
            ' CShort before being passed to save.
            taskChanges = (New PlatScheduleSave(userKey,
                                                companyKey,
                                                projectKey,
                                                timeZoneIndex,
                                                New DataManager(parms("tasksDM")),
                                                New DataManager(parms("taskUsersDM")),
                                                New DataManager(parms("predsDM")),
                                                parms("removeProjectUsers"),
                                                pRow,
                                                project,
                                                parms("addedAssignments"),
                                                u.OverrideBlank(parms("scheduleSessionID")),
                                                dLog,
                                                parms("poUpdateList"),
                                                automationList)).save(CShort(parms("tasksFromTemplate")))
            dLog.addDebugText("After PlatSchedSave")
            d.RemoveParameters()
            d.AddParameter("@ProjectKey", SqlDbType.Int, u.OverrideBlank(parms("projectKey"), 0L))
            ' Rates are read after the save whether it succeeded or not, so the client always gets
            ' the current rates.
            response("taskUserRates") = getArrayFromDataTable(d.ExecuteDataTable("sptTaskUserGetRates"))
            If Not taskChanges.success Then
                appendError("An error occurred while saving the schedule")
                response("saveErrors") = taskChanges.errors
            Else
                ' Compares the stored status from the pre-save row with the status submitted in
                ' project; the result is returned to the client as projectStatusEmail.
                response("projectStatusEmail") = checkProjectStatus(projectKey,
                                                                        u.OverrideNull(pRow("ProjectStatusKey"), 0L),
                                                                        u.OverrideBlank(project("ProjectStatusKey"), 0L),
                                                                        u.OverrideNull(pRow("AccountManager"), 0L),
                                                                        u.OverrideNull(pRow("OfficeKey"), 0L),
                                                                        u.OverrideNull(pRow("StatusNotes")),
                                                                        True)
                With taskChanges
                    ' keyMaps goes into data rather than response, unlike the other save results.
                    data("keyMaps") = .keyMaps
                    response("taskChangeList") = .taskChangeList
                    response("oldProjectRow") = .oldProjectRow
                    response("copyToDoList") = .copyToDoList
                    response("crossProjectPred") = .crossProjectPred
                End With

                'If completing a Recurring Task, Re-open it
                If u.OverrideBlank(parms("reopenRecurringTaskKey"), 0L) > 0 Then
                    d.RemoveParameters()
                    d.AddParameter("@TaskKey", parms("reopenRecurringTaskKey"))
                    d.ExecNonQuery("sptTaskReopenRecurring")
                End If

                d.RemoveParameters()
                d.AddParameter("@ProjectKey", projectKey)
                ' Recurring-task validation runs after every successful save, not only when a task
                ' was reopened.
                d.ExecNonQuery("spScheduleValidateRecurring")
            End If

            dLog.addDebugText("Save Completed Successfully")
        Catch ex As Exception
            ' Logs the exception text and returns a generic error, so the outer catch also covers
            ' failures in PlatScheduleSave.
            dLog.addDebugText("Error saving: " & ex.Message, True)
            appendError("An error occurred while saving the schedule")
        End Try
        ' The debug text is attached on every path that reaches this line; the early returns for
        ' access denial, a missing project row and batch errors leave it out.
        response("dLog") = dLog.debugString
        Return setResponse()
    End Function

    ''' <summary>
    ''' Runs the rolldown stored procedure for the project once access is confirmed, and returns no
    ''' data beyond the standard response.
    ''' </summary>
    Public Function rolldownAssignments(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        If Not checkAccess("tProject", u.OverrideBlank(parms("projectKey"), 0L)) Then
            Return setResponseAccessDenied()
        End If
        d.RemoveParameters()
        d.AddParameter("@ProjectKey", u.OverrideBlank(parms("projectKey"), 0L))
        d.ExecNonQuery("spScheduleRolldownAssignments")
        Return setResponse()
    End Function

    ''' <summary>
    ''' Writes one event log entry per item in auditLog, taking each item's action and msg. The
    ''' project key fills both key arguments, and the project number is looked up once before the
    ''' loop.
    ''' </summary>
    Public Function addAuditLog(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0L)
        Dim projectNumber As String = f.GetProjectNumber(projectKey)
        For Each task As ASObject In parms("auditLog")
            f.LogEvent(companyKey, userKey, "Project", projectKey, CStr(task("action")), projectKey, CStr(task("msg")), projectNumber)
        Next

        Return setResponse()
    End Function
End Class
End Namespace
