' Loads a project's schedule into the shared data object: its tasks, assigned users, task-user
' assignments, predecessors and, for planning projects, retainer buckets, all read from stored
' procedures through the shared d helper. loadSchedule picks which procedures run from its flags,
' the _forAPI field and request parms. When the call comes from a notification, it passes the
' fresh rows to compareUpdateData, which diffs them against the client's origData into insert,
' update and delete lists. Every d call clears and then re-adds its parameters, so the order of
' those steps matters.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Collections.Generic


Namespace WJAPP.Modules.Projects

Partial Public Class Schedule
    Inherits TransactionEntryBase
    Implements IValidation


#Region "Load Data"

    ''' <summary>
    ''' Results go into data under fixed keys ("tasks", "users", "projectTaskUserData",
    ''' "predecessorData", ...). Only the includeTransactions path turns tasks into ASObjects and
    ''' adds the transaction, estimate and recurrence fields to them.
    ''' </summary>
    Private Sub loadSchedule(ByVal projectKey As Long, Optional ByVal newTaskMap As ASObject = Nothing, Optional ByVal includeTaskUsers As Boolean = True, Optional ByVal includePredecessors As Boolean = True, Optional ByVal includeTransactions As Boolean = False, Optional ByVal loadBucketDetail As Boolean = False, Optional ByVal isPlanningProject As Boolean = False)

        ' Read once because it drives both the row conversion below and the diff against origData
        ' at the end.
        Dim fromNotification As Boolean = OverrideBlank(parms("fromNotification"), False)

        ' A search request hands everything to taskSearch and skips all loading in the Else
        ' branch. The notification diff and the status lookup at the end still run.
        If parms("searchKeys") IsNot Nothing Then
            taskSearch(projectKey, "", parms("searchKeys"), newTaskMap)
        Else
            ' The single ProjectKey parameter set here is reused by every procedure call until the
            ' planning-project block resets it.
            d.RemoveParameters()
            d.AddParameter("ProjectKey", projectKey)

            ' API callers get the spApi variants as plain tables, with none of the per-task
            ' enrichment below.
            If Not _forAPI Then
                If includeTransactions Then
                    'old load tasks for the project
                    Dim tblTasks As DataTable

                    tblTasks = d.ExecuteDataTable("spProjectLoadTasks")
                    ' Converted before getArrayFromDataTable so the task objects already carry
                    ' local UserChangedDate values.
                    TableToLocalTime(tblTasks, "UserChangedDate", timeZoneIndex)
                    Dim tasks As Array = getArrayFromDataTable(tblTasks, fromNotification)
                    Dim transactions As Array = getArrayFromDataTable(d.ExecuteDataTable("sptTaskCheckTransactions"), False)
                    Dim estimates As Array = getArrayFromDataTable(d.ExecuteDataTable("sptTaskCheckEstimates"), False)
                    Dim recurringTasks As Array = getArrayFromDataTable(d.ExecuteDataTable("spScheduleGetRecurringTasks"), False)

                    Dim taskHasTransaction As ASObject = New ASObject
                    For Each drTran As ASObject In transactions
                        ' Maps a TaskKey string to its ErrorNumber. If a TaskKey comes back twice,
                        ' the last row wins.
                        taskHasTransaction(OverrideBlank(drTran("TaskKey"), 0, "").ToString()) = OverrideBlank(drTran("ErrorNumber"), 0, "")
                    Next

                    Dim taskHasEstimate As ASObject = New ASObject
                    For Each drEst As ASObject In estimates
                        ' Only presence matters here; the True value is never read, since tasks
                        ' are checked with ContainsKey.
                        taskHasEstimate(OverrideBlank(drEst("TaskKey"), 0, "").ToString()) = True
                    Next

                    Dim recurringTaskMap As New ASObject
                    Dim parentKey As Long
                    ' Lookup lists in data used to turn the numeric recurrence fields into display
                    ' labels through findListValue.
                    Dim weekdays As Object() = CType(data("weekList"), Object())
                    Dim daysOptions As Object() = CType(data("daysOptionList"), Object())

                    For Each dr As ASObject In recurringTasks
                        parentKey = OverrideBlank(dr("RecurringParentKey"), 0, "")
                        ' Recurring rows whose parent key is 0 or blank are dropped. The rest are
                        ' grouped by parent so each parent task can carry its occurrences.
                        If parentKey > 0 Then
                            ' The list for a parent is created the first time one of its
                            ' occurrences is seen, keyed by the parent key as a string.
                            If recurringTaskMap(parentKey.ToString()) Is Nothing Then recurringTaskMap(parentKey.ToString()) = New ArrayList

                            If taskHasTransaction.ContainsKey(OverrideBlank(dr("TaskKey"), 0, "").ToString()) Then
                                dr("HasTransactions") = 1
                                dr("TransactionErrorCode") = taskHasTransaction(OverrideBlank(dr("TaskKey"), 0, "").ToString())
                            End If

                            ' Occurrence names go through formatRecurringTaskName with False,
                            ' while parent task names below use the default argument.
                            dr("TaskName") = formatRecurringTaskName(OverrideBlank(dr("TaskName")), False)

                            recurringTaskMap(parentKey.ToString()).Add(dr)
                        End If
                    Next

                    For Each drTask As ASObject In tasks
                        drTask("TaskName") = Schedule.formatRecurringTaskName(drTask("TaskName"))

                        If taskHasTransaction.ContainsKey(OverrideBlank(drTask("TaskKey"), 0, "").ToString()) Then
                            drTask("HasTransactions") = 1
                            drTask("TransactionErrorCode") = taskHasTransaction(OverrideBlank(drTask("TaskKey"), 0, "").ToString())
                        End If

                        If taskHasEstimate.ContainsKey(OverrideBlank(drTask("TaskKey"), 0, "").ToString()) Then
                            drTask("OnEstimate") = 1
                        End If

                        'The Lock Project on the Schedule allows multiple milestones to be placed on the same task - we don't want these showing as tasks.  Set taskcolor to empty string so we can identify these items below. 
                        If OverrideBlank(drTask("TimelineSegmentKey"), 0, "") = 0 And OverrideBlank(drTask("TaskType"), 2, "") = 2 Then
                            If OverrideBlank(drTask("TaskColor"), "").Length > 0 Then
                                ' Strips the leading "#" and parses the rest as base 16. For
                                ' example, "#FF0000" becomes "16711680". Blank colours are left
                                ' untouched, so such rows can still be picked out later.
                                drTask("TaskColor") = Convert.ToInt32(OverrideBlank(drTask("TaskColor")).Replace("#", ""), 16).ToString   'Convert the hex value in the database to an integer value
                            End If
                        End If

                        If OverrideBlank(drTask("RecurringParentKey"), 0, "") > 0 Then

                            ' This is Nothing when no recurring row named this parent, which is
                            ' why the loop below is guarded.
                            drTask("recurringTasks") = recurringTaskMap(drTask("RecurringParentKey").ToString())
                            drTask("RecurringSetPosLabel") = findListValue(weekdays, OverrideBlank(drTask("RecurringSetPos"), 0, ""))
                            drTask("RecurringWeekdayLabel") = findListValue(daysOptions, OverrideBlank(drTask("RecurringWeekday"), 0, ""))

                            If drTask("recurringTasks") IsNot Nothing Then

                                For Each i As ASObject In drTask("recurringTasks")

                                    ' A parent is flagged as having transactions if any of its
                                    ' occurrences has them. Its error code is copied from an
                                    ' occurrence only while its own code is still 0.
                                    If OverrideBlank(i("HasTransactions"), 0, "") = 1 Then
                                        drTask("HasTransactions") = 1
                                        If OverrideBlank(drTask("TransactionErrorCode"), 0, "") = 0 Then drTask("TransactionErrorCode") = i("TransactionErrorCode")
                                    End If
                                Next
                            End If
                        End If
                    Next
                    ' Stored as the enriched array rather than through addTable, so the
                    ' bucket-detail call below receives these objects.
                    data("tasks") = tasks
                Else
                    Dim tblTasks As DataTable

                    tblTasks = d.ExecuteDataTable("spProjectLoadTasks")
                    TableToLocalTime(tblTasks, "UserChangedDate", timeZoneIndex)
                    addTable(tblTasks, "tasks")
                End If
            Else
                addTable(d.ExecuteDataTable("spApiProjectLoadTasks"), "tasks")
            End If


            ' Assigned users are loaded on every non-search path, whatever the flags.
            addTable(d.ExecuteDataTable("spProjectLoadAssignedUsers"), "users")

            If includeTaskUsers Then
                If Not _forAPI Then
                    If loadBucketDetail Then
                        ' Bucket detail is computed by getAssignmentsForMultipleTasks on a
                        ' separate Schedule instance, fed the raw task-user rows and the tasks
                        ' already in data. Its result replaces the plain task-user table.
                        Dim rm As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
                        With rm
                            .clearParams()
                            .addParam("projectKey", projectKey)
                            ' performRecalc is False, so bucket detail is read for display without
                            ' asking for a recalculation.
                            .addParam("performRecalc", False)
                            .addParam("application", parms("application"))
                            .addParam("tempBlockoutDays", parms("blockoutDays"))
                            'get nonhoured task user records
                            .addParam("assignments", getArrayFromDataTable(d.ExecuteDataTable("spProjectLoadTaskUsers"), fromNotification))
                            .addParam("tasks", data("tasks"))
                            Dim scheduling As New Schedule
                            Dim res As ASObject = scheduling.getAssignmentsForMultipleTasks(rm)
                            data("projectTaskUserData") = res("data")("assignments")
                        End With
                    Else
                        addTable(d.ExecuteDataTable("spProjectLoadTaskUsers"), "projectTaskUserData")
                    End If
                Else
                    addTable(d.ExecuteDataTable("spApiProjectLoadTaskUsers"), "projectTaskUserData")
                End If
            End If

            If includePredecessors Then
                addTable(d.ExecuteDataTable("spProjectLoadTaskPredecessors"), "predecessorData")
            End If

            ' This needs all three flags. Without bucket detail the retainer data is never loaded,
            ' even for a planning project.
            If includeTaskUsers And loadBucketDetail And isPlanningProject Then
                d.RemoveParameters()
                d.AddParameter("@ProjectKey", projectKey)
                ' The rollover must run before the read below so that its rows are included in the
                ' result.
                d.ExecNonQuery("sptTaskUserHourPlanningProjectRollover")   'we added this to catch anyone renamed without making a taskuserhour record
                d.RemoveParameters()
                d.AddParameter("@PlanningProjectKey", projectKey)
                ' The procedure has to return two result sets: the first holds the buckets and the
                ' second the actuals.
                Dim ds As DataSet = d.ExecuteDataset("sptTaskUserHourGetForPlanningProject")
                data("retainerBuckets") = ds.Tables(0)
                data("retainerActuals") = ds.Tables(1)
                data("previousMonday") = TaskUserHour.getPreviousMonday(Today)
            End If

            ' A new GUID is issued on each full load, so each schedule load gets its own session
            ' ID.
            data("scheduleSessionID") = Guid.NewGuid.ToString
        End If


        If fromNotification Then
            ' The diff reads the values just stored in data, so it must run after loading. On the
            ' search path these come from whatever taskSearch left in data.
            compareUpdateData(projectKey, parms("origData"), data("tasks"), data("projectTaskUserData"), data("predecessorData"))
        End If


        d.RemoveParameters()
        ' The current user serves as both the entity and the requesting user. ReturnAll is 0.
        d.AddParameter("@EntityKey", userKey)
        d.AddParameter("@Entity", "user")
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@ReturnAll", 0L)
        data("taskUserStatus") = WJAPP.Framework.LookupUtils.packageLookupList(d.ExecuteDataTable("sptTaskUserStatusLoadDefaults"), "StatusName", "TaskUserStatusKey", "", "IsDefault", "", False, False, 0L, "All", "", "", False, 0L, "Is Blank")

    End Sub

    'put in function instead of repeating code all over the place
    Private Function findListValue(arrList As Object(), key As Integer) As String
        ' Returns the "l" label of the first entry whose "d" value equals key. For example, key 3
        ' against entries with d=1 and d=3 yields the second entry's label, and no match yields
        ' "".
        Dim res As Object = Array.Find(arrList, Function(in1) OverrideBlank(in1("d"), 0) = key)

        If res IsNot Nothing Then
            Return OverrideBlank(res("l"))
        End If
        Return ""
    End Function


    ''' <summary>
    ''' Builds data("updatedData") as I/U/D lists for project, tasks, taskUsers and preds by
    ''' matching the client's origData against the freshly loaded rows. updatedData is assigned at
    ''' 236 before any diffing, and if something throws later, the exception is passed on to the
    ''' caller.
    ''' </summary>
    Private Sub compareUpdateData(projectKey As Long, origData As ASObject, tasks As Array, taskUsers As Array, dtPreds As DataTable)
        'if there are updates from the queue processing - build updateData object

        If origData Is Nothing Then Exit Sub
        ' The Catch only rethrows, so errors surface unchanged, with the stack intact.
        Try
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@ProjectKey", projectKey)

            Dim getSQL As String = "sptProjectGet2"

            ' The project row is re-read here, since the fresh load above holds only task-level
            ' tables.
            Dim newProject As ASObject = getASObjectFromDataRow(d.ExecuteDataRow(getSQL), True)

            Dim preds As Array = getArrayFromDataTable(dtPreds, True)

            Dim origProject As ASObject = origData("project")
            Dim origTasks As ASObject = New ASObject
            ' The client's rows are indexed by key so each fresh row can be matched directly. A
            ' duplicated key keeps the last row.
            For Each i As ASObject In origData("tasks")
                origTasks(i("TaskKey").ToString()) = i
            Next

            Dim origTaskUsers As ASObject = New ASObject
            For Each i As ASObject In origData("taskUsers")
                origTaskUsers(i("TaskUserKey").ToString()) = i
            Next

            Dim origPreds As ASObject = New ASObject
            For Each i As ASObject In origData("preds")
                ' Predecessors have no single key, so the task and predecessor keys are joined
                ' with "|". For example, task 12 after task 7 becomes "12|7".
                origPreds(i("TaskKey").ToString() + "|" + i("PredecessorKey").ToString()) = i
            Next

            Dim updated As ASObject
            Dim u As ASObject
            Dim o As ASObject

            Dim updates As ASObject = New ASObject
            data("updatedData") = updates

            ' These listed project fields are left out of the comparison.
            Dim ignore As ASObject = createIgnoreList("ProjectKey,ClientBExpenses,ExpenseActive,KeyPeople2Name,Duration,ScheduleLockedByName,BillingContactName,ClientALabor,GetRateFromName,FlightIntervalName,TeamName,Active,GetRateFrom,GetMarkupFrom,KeyPeople3,KeyPeople2Label,WebDavProjectName,GLCompanySourceName,TransactionsModified,ClientOpenTasks,CustomerID,KeyPeople3Name,KeyPeople1,KeyPeople1Name,KeyPeople2,CompanyName,BillingMethodName,GetMarkupFromName,TaskStatus,WebDavProjectNumber,FlightInterval,ClientAExpenses,ClientAHours,CreatedByKey,TimeActive,ClientAPO,ClientBCO,CreatedDate,KeyPeople3Label,ClientFullName,KeyPeople1Label,DateUpdated,ScheduleDirectionName,ClientBHours,ClientBLabor,TemplateIsActive,ProjectDates")
            ' Per its use here, rowHasUpdates returns Nothing when no compared field differs;
            ' otherwise it returns an object holding the changes.
            updated = rowHasUpdates(origProject, newProject, ignore)

            If updated IsNot Nothing Then updates("project") = updated

            updates("tasks") = createUpdatedDataObject()
            u = updates("tasks")
            ignore = createIgnoreList("TaskKey,ActualHours,AllocatedHours,DateUpdated,CompletedByDate,RemainingHours,TimeZoneIndex")

            'ignore date updated & completed by date and hourly actuals
            For Each i As ASObject In tasks
                Dim key As String = OverrideBlank(i("TaskKey"), 0, "").ToString()
                If origTasks(key) IsNot Nothing Then
                    o = origTasks(key)
                    ' This marks the client's own row object as matched, so the delete pass below
                    ' can find rows that no longer exist.
                    o("processed") = True
                    updated = rowHasUpdates(o, i, ignore)
                    If updated IsNot Nothing Then
                        ' The key is added back onto the change object so the client can tell
                        ' which row it updates.
                        updated("TaskKey") = OverrideBlank(key, 0, "")
                        u("U").Add(updated)
                    End If
                Else
                    ' Rows the client never had are sent whole, as inserts.
                    u("I").Add(i)
                End If
            Next

            For Each key As DictionaryEntry In origTasks
                ' Any original row left unmarked is missing from the fresh load, so only its key
                ' is listed as a delete.
                If Not OverrideBlank(key.Value("processed"), False, "") Then u("D").Add(key.Key)
            Next

            updates("taskUsers") = createUpdatedDataObject()
            u = updates("taskUsers")
            ignore = createIgnoreList("TaskUserKey,CompletedByDate,ActualHourRecalcDate,BucketCalcApplication,RecalcRequired")

            For Each i As ASObject In taskUsers
                Dim key As String = OverrideBlank(i("TaskUserKey"), 0, "").ToString()
                If origTaskUsers(key) IsNot Nothing Then
                    o = origTaskUsers(key)
                    o("processed") = True
                    updated = rowHasUpdates(o, i, ignore)
                    If updated IsNot Nothing Then
                        updated("TaskUserKey") = OverrideBlank(key, 0, "")
                        u("U").Add(updated)
                    End If
                Else
                    u("I").Add(i)
                End If
            Next

            For Each key As DictionaryEntry In origTaskUsers
                If Not OverrideBlank(key.Value("processed"), False, "") Then u("D").Add(key.Key)
            Next

            updates("preds") = createUpdatedDataObject()
            u = updates("preds")
            ignore = createIgnoreList("TaskUserKey,PredecessorKey,PredPlanComplete,PredPlanDuration,TaskFullName")

            For Each i As ASObject In preds
                ' Built in the same "task|predecessor" form as origPreds so the lookups line up. A
                ' blank key becomes 0 here.
                Dim key As String = OverrideBlank(i("TaskKey"), 0, "").ToString() + "|" + OverrideBlank(i("PredecessorKey"), 0, "").ToString()
                If origPreds(key) IsNot Nothing Then
                    o = origPreds(key)
                    o("processed") = True
                    updated = rowHasUpdates(o, i, ignore)
                    If updated IsNot Nothing Then
                        ' Both halves of the key go back on the change object, since neither alone
                        ' identifies a predecessor link.
                        updated("TaskKey") = OverrideBlank(i("TaskKey"), 0, "")
                        updated("PredecessorKey") = OverrideBlank(i("PredecessorKey"), 0, "")
                        u("U").Add(updated)
                    End If
                Else
                    u("I").Add(i)
                End If
            Next

            For Each key As DictionaryEntry In origPreds
                ' Predecessor deletes carry the joined key string, such as "12|7", and not two
                ' separate keys.
                If Not OverrideBlank(key.Value("processed"), False, "") Then u("D").Add(key.Key)
            Next

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Holds three separate lists, "I" for inserts, "U" for updates and "D" for deletes, in the
    ''' form that every section of updatedData uses.
    ''' </summary>
    Private Function createUpdatedDataObject() As ASObject
        Dim o As New ASObject

        o("I") = New ArrayList
        o("U") = New ArrayList
        o("D") = New ArrayList
        Return o
    End Function

#End Region

End Class

End Namespace
