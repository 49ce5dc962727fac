' Saves one schedule task, or a batch of tasks, from a client request and builds the reply. With a
' non-empty updatedTasks array, the batch path checks access, saves every task at once and can
' reload the schedule. Otherwise a single task is checked, saved through spScheduleTask Update,
' and then its assignments, hour buckets, predecessors, audit log, automation events, reschedule
' and notifications are handled. A recurring template is expanded into child tasks, and each child
' is saved by calling updateTask again on a fresh Schedule. The steps share this instance's parms,
' response, data, automationList and inherited parameter list, and they record elapsed seconds per
' stage under response "timings".
Imports GALTEVIO.Framework.Workflows
Imports GALTEVIO.Framework.Work_Orders
Imports GALTEVIO.Framework.Converters
Imports GALTEVIO.Framework.Notifications
Imports WorkTypes = WJAPP.Framework.CommonObjects.ENums.WorkTypes
Imports TaskType = WJAPP.Framework.CommonObjects.ENums.TaskType
Imports ProjectStatus = WJAPP.Framework.CommonObjects.ENums.ProjectStatus
Imports Ionic.Zip
Imports GALTEVIO.Framework.Utilities
Imports Permission = MelvoTro.Framework.Security.Permission
Imports GALTEVIO.Framework.Calendar
Imports WJAPP.Framework.CommonObjects


Namespace WJAPP.Modules.Projects
Partial Public Class Schedule
    Inherits GALTEVIO.Framework.TransactionEntryBase
    Implements GALTEVIO.Framework.IValidation

    ''' <summary>
    ''' Takes the request parameters and returns the response object. Each database step clears the
    ''' shared parameter list and then adds its own parameters, so these steps must stay strictly
    ''' sequential.
    ''' </summary>
    Public Function updateTask(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        ' When initRequest fails, the current response is returned as it stands and no other step
        ' runs.
        If Not initRequest(request) Then Return response

        ' timeStart is reset after each stage, so each timing entry measures only its own stage.
        Dim timeStart As Date = Now


        ' The timings object must exist before any stage writes its numbered label into it.
        response.Item("timings") = New com.TheSilentGroup.Fluorine.ASObject

        ' A non-empty updatedTasks array selects the batch path, and the single-task path below is
        ' then never reached.
        Dim updatedTasks As Array = parms("updatedTasks")



        If updatedTasks.Length > 0 Then

            ' The first task's project key is the reference project; a blank key becomes 0.
            Dim projectKey As Long = OverrideBlank(updatedTasks(0)("ProjectKey"), 0)

            ' Editing tasks needs the prjEditTasks permission on the reference project.
            If Not checkAccess("tProject", projectKey, "prjEditTasks") Then Return setResponseAccessDenied()

            ' Each task whose project differs from the reference is checked as well, and one
            ' denial rejects the whole batch before anything is saved.
            For Each updatedTask As Object In updatedTasks
                Dim updatedProjectKey As Long = OverrideBlank(updatedTask("ProjectKey"), 0)
                If updatedProjectKey <> projectKey Then
                    If Not checkAccess("tProject", updatedProjectKey, "prjEditTasks") Then Return setResponseAccessDenied()
                End If
            Next

            ' All tasks are written in a single call, and only after every access check has
            ' passed.
            updateMultipleScheduleTasks(updatedTasks)

            ' Only the reference project is reordered, rescheduled and reloaded. Ordering runs
            ' before rescheduling and loading so that the loaded schedule shows the new order and
            ' dates.
            If OverrideBlank(parms("returnSchedule"), False) Then
                setTaskOrder(projectKey)
                runProjectReschedule(projectKey)
                loadSchedule(projectKey)
            End If

            ' Ticks are 100-nanosecond units, so dividing by 10,000,000 gives seconds; for
            ' example, 15,000,000 elapsed ticks are stored as 1.5.
            response.Item("timings")("1 update task") = (Now.Ticks - timeStart.Ticks) / 10000000.0

            timeStart = Now

            ' API callers skip the schedule-updated notification; the same rule applies on the
            ' single-task path.
            If _forAPI = False Then
                scheduleUpdatedRTN(companyKey, userKey, projectKey)
            End If

            Return setResponse()
        End If

        ' Single-task path: the task record and the optional lists that accompany it.
        Dim task As com.TheSilentGroup.Fluorine.ASObject = parms("task")
        Dim taskKey As Long = task("TaskKey")
        Dim taskUsers As Array = parms("taskUsers")
        Dim taskProjectKey As Long = task("ProjectKey")
        ' This flag can also be switched on later by any assignment that asks for a reschedule.
        Dim updateSchedule As Boolean = OverrideBlank(task("UpdateSchedule"), False)
        ' A non-blank source name makes an existing task run sptTaskUserUpdateActuals with that
        ' source.
        Dim updateActuals As String = OverrideBlank(task("UpdateActuals"))
        Dim updateComplete As Boolean = False
        Dim newTask As Boolean = False
        Dim newTaskKey As Long = 0
        Dim oldTaskData As Data.DataRow = Nothing
        ' The value -1 stands for "not supplied" and is replaced by the instance's own
        ' timeZoneIndex below.
        Dim initialTimeZoneIndex As Long = OverrideBlank(parms("timeZoneIndex"), -1)
        Dim ReturnTaskRow As Boolean = OverrideBlank(parms("returnTaskRow"), False)
        Dim hasError As Boolean = False
        ' This flag defaults to true and is passed to every assignment update.
        Dim logTaskAssigned As Boolean = OverrideBlank(parms("logTaskAssigned"), True)

        ' Only a negative key marks an unsaved task. Such tasks skip the old-row lookup and get
        ' the new-task handling after the save.
        If taskKey < 0 Then
            newTask = True
        End If

        ' These lists are used only by updatePredecessors: for an existing task when updatePreds
        ' is set, and the added list on the API path.
        Dim predecessorList As Array = parms("predecessors")
        Dim deletedPredecessorList As Array = parms("deletedPredecessors")
        Dim addedPredecessorList As Array = parms("addedPredecessors")
        Dim updatePreds As Boolean = OverrideBlank(parms("updatePreds"), False)

        If initialTimeZoneIndex = -1 Then initialTimeZoneIndex = timeZoneIndex

        Dim showOnCalendar As Integer = OverrideBlank(task("ShowOnCalendar"), 0)

        ' Blank dates stay empty strings, which become database nulls through DBValue. Non-blank
        ' plan dates are reduced to short dates before saving.
        Dim PlanStart As String = OverrideBlank(task("PlanStart"), "")
        Dim PlanComplete As String = OverrideBlank(task("PlanComplete"), "")
        Dim EventStart As String = OverrideBlank(task("EventStart"), "")
        Dim EventEnd As String = OverrideBlank(task("EventEnd"), "")

        If PlanStart.Length > 0 Then
            PlanStart = ShortDate(PlanStart)
        End If

        If PlanComplete.Length > 0 Then
            PlanComplete = ShortDate(PlanComplete)
        End If

        ' A calendar event needs both a start and an end. If EventStart is set but EventEnd is
        ' empty, both are cleared and the flag drops to 0, so both event parameters are saved as
        ' null.
        If showOnCalendar = 1 Then
            If Len(EventStart) = 0 Or Len(EventEnd) = 0 Then
                EventStart = ""
                EventEnd = ""
                showOnCalendar = 0
            End If
        End If

        ' This general project access check uses no specific permission name and applies to the
        ' task's own project.
        If Not checkAccess("tProject", taskProjectKey) Then Return setResponseAccessDenied()

        ' Constraint 7 is validated three ways and the errors add up, so -8, -9 and -7 can all be
        ' reported together. The early return waits until the old row has been read.
        If OverrideBlank(task("TaskConstraint"), 0) = 7 Then
            If OverrideBlank(task("TaskType"), 2) = 1 Then
                appendError("-8")
                hasError = True
            End If

            ' ValidTaskConstraint is passed the client's task key, which is negative for a task
            ' not yet saved.
            If Not ValidTaskConstraint(taskKey, False) Then
                appendError("-9")
                hasError = True
            End If

            ' Unless the sampleClientDuration customization is present, a constraint-7 task may
            ' not sit under a summary task.
            If Not hasCustomization("sampleClientDuration") Then
                If OverrideBlank(task("SummaryTaskKey"), 0) > 0 Then
                    appendError("-7")
                    hasError = True
                End If
            End If
        End If

        ' The previous row is read before the save so that the later checks on TrackBudget,
        ' PercComp, PlanDuration and the plan dates compare against the stored values.
        If Not newTask Then oldTaskData = GetTaskRow(taskKey)

        response.Item("timings")("1 presave") = (Now.Ticks - timeStart.Ticks) / 10000000.0
        timeStart = Now

        ' A validation failure returns with updateProjectStatus false and writes nothing.
        If hasError Then
            response.Item("updateProjectStatus") = updateComplete
            Return setResponse()
        End If

        ' Only an unsaved task with a recurrence frequency is expanded. Each child request sets
        ' skipRecurringGeneration, so the recursion stops after one level.
        If OverrideBlank(task("TaskKey"), 0) <= 0 And OverrideBlank(task("RecurringFreq"), 0) > 0 And Not OverrideBlank(parms("skipRecurringGeneration"), False) Then
            'recurring task 
            Dim recurringRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            ' A separate Schedule instance handles the child saves, so this instance's parms and
            ' response are not overwritten by them.
            Dim sch As New Schedule()
            Dim recurringApplication As String = OverrideBlank(parms("application"))
            Dim projectWorkDays As com.TheSilentGroup.Fluorine.ASObject = getProjectWorkDays(taskProjectKey)
            Dim blockoutDays As com.TheSilentGroup.Fluorine.ASObject = GALTEVIO.Framework.TaskUserHour.getBlockoutDays(companyKey, userKey)
            Dim serializer As New GALTEVIO.Framework.Converters.WJsonSerializer
            Dim initialResponse As com.TheSilentGroup.Fluorine.ASObject
            Dim newObject As com.TheSilentGroup.Fluorine.ASObject
            Dim parentTaskKey As Long = OverrideBlank(task("TaskKey"), 0)
            ' validateRecurringTasks supplies the first key for the children. The children then
            ' get that key, then one less, and so on; for example, -5, -6 and -7 for three
            ' occurrences.
            Dim newTaskKeyOffset As Long = 0 'don't like this but need a key that is not already created 
            newTaskKeyOffset = validateRecurringTasks(task, projectWorkDays, blockoutDays)
            ' The template is serialized once and deserialized again for each child, so every
            ' child starts as an independent copy of the template.
            Dim originalRecurringTaskJson As String = serializer.SerializeASObject(task, "yyyy'-'MM'-'dd'T'HH':'mm':'ss")

            If task("recurringTasks") IsNot Nothing Then
                For Each recurringTask As com.TheSilentGroup.Fluorine.ASObject In task("recurringTasks")
                    newObject = serializer.DeserializeObject(originalRecurringTaskJson)
                    Dim recurringOrder As Integer = OverrideBlank(recurringTask("RecurringOrder"), 1)
                    newObject("TaskKey") = newTaskKeyOffset
                    newTaskKeyOffset -= 1
                    ' For a new series parentTaskKey starts at 0 or below, so the first child has
                    ' no parent link. After it is saved, the first child's key becomes the parent
                    ' of every later child.
                    If parentTaskKey > 0 Then
                        newObject("RecurringParentKey") = parentTaskKey
                    End If

                    newObject("PlanStart") = recurringTask("PlanStart")
                    ' An occurrence without a valid completion date ends on its start date. The
                    ' constraint date is always pinned to that occurrence's start.
                    If IsDate(recurringTask("PlanComplete")) Then
                        newObject("PlanComplete") = recurringTask("PlanComplete")
                    Else
                        newObject("PlanComplete") = recurringTask("PlanStart")
                    End If

                    newObject("ConstraintDate") = recurringTask("PlanStart")

                    newObject("RecurringOrder") = recurringOrder
                    newObject("OrigRecurringStart") = DBValue(OverrideBlank(recurringTask("OrigRecurringStart")))

                    ' Occurrences later in the order than the template start with no progress.
                    ' Earlier or equal occurrences keep the template's PercComp and ActComplete.
                    If newObject("RecurringOrder") > task("RecurringOrder") Then
                        newObject("PercComp") = 0
                        newObject("ActComplete") = Nothing

                    End If

                    ' The empty updatedTasks array sends the child down the single-task path.
                    ' skipRecurringGeneration stops it from expanding again and from rescheduling.
                    recurringRequest.clearParams()
                    recurringRequest.addParam("task", newObject)
                    recurringRequest.addParam("taskUsers", taskUsers)
                    recurringRequest.addParam("updatedTasks", New ArrayList().ToArray())
                    recurringRequest.addParam("returnTaskRow", ReturnTaskRow)
                    recurringRequest.addParam("application", recurringApplication)
                    recurringRequest.addParam("skipRecurringGeneration", True)

                    ' Each child goes through this same method, including its assignments,
                    ' predecessors and notifications.
                    Dim initialResp As com.TheSilentGroup.Fluorine.ASObject = sch.updateTask(recurringRequest)

                    ' The first failing child ends the loop with its error message, and the
                    ' children already saved stay in the database.
                    If responseErrorsExist(initialResp) Then
                        appendError(getResponseErrorMessage(initialResp))
                        Return setResponse()
                    End If

                    ' Only the first child's response is kept, and its key becomes the parent for
                    ' the rest.
                    If initialResponse Is Nothing Then
                        initialResponse = initialResp
                        parentTaskKey = OverrideBlank(initialResp("TaskKey"), 0)
                    End If
                Next

                'this is needed at least for when we render out the pdf
                response("task") = initialResponse("task")
                ' The reply carries the first child's task and data in place of the template's.
                response("data") = initialResponse("data")

                ' The children skipped rescheduling, so the project is rescheduled once here after
                ' all of them are saved.
                runProjectReschedule(taskProjectKey)

                ' The template itself is not saved when its occurrences are generated. If
                ' recurringTasks is absent, execution continues and the template is saved as an
                ' ordinary task.
                Return setResponse()
            End If
        End If


        ' The shared parameter list is cleared so that nothing left from earlier calls reaches the
        ' save procedure.
        RemoveParameters()
        AddParameter("@TaskKey", OverrideBlank(task("TaskKey"), 0))
        AddParameter("@ProjectKey", OverrideBlank(task("ProjectKey"), 0))
        AddParameter("@TaskID", DBValue(OverrideBlank(task("TaskID"), "").Trim))
        AddParameter("@TaskName", OverrideBlank(task("TaskName"), ""))
        AddParameter("@Description", DBValue(OverrideBlank(task("Description"), "")))
        AddParameter("@TaskType", OverrideBlank(task("TaskType"), 2))
        AddParameter("@SummaryTaskKey", OverrideBlank(task("SummaryTaskKey"), 0))
        AddParameter("@BudgetTaskKey", OverrideBlank(task("BudgetTaskKey"), 0))
        AddParameter("@HourlyRate", OverrideBlank(task("HourlyRate"), 0.0, "", 2))
        AddParameter("@Markup", OverrideBlank(task("Markup"), 0.0, "", 2))
        AddParameter("@IOCommission", OverrideBlank(task("IOCommission"), 0.0, "", 2))
        AddParameter("@BCCommission", OverrideBlank(task("BCCommission"), 0.0, "", 2))
        AddParameter("@ShowDescOnEst", OverrideBlank(task("ShowDescOnEst"), 0))
        AddParameter("@ServiceKey", DBValue(task("ServiceKey"), 0))
        AddParameter("@Taxable", OverrideBlank(task("Taxable"), 0))
        AddParameter("@Taxable2", OverrideBlank(task("Taxable2"), 0))
        AddParameter("@WorkTypeKey", DBValue(task("WorkTypeKey"), 0))
        AddParameter("@BaseStart", DBValue(OverrideBlank(task("BaseStart"), "")))
        AddParameter("@BaseComplete", DBValue(OverrideBlank(task("BaseComplete"), "")))
        ' These are the normalized short-date values, not the raw task fields.
        AddParameter("@PlanStart", DBValue(PlanStart))
        AddParameter("@PlanComplete", DBValue(PlanComplete))
        AddParameter("@PlanDuration", OverrideBlank(task("PlanDuration"), 0))
        AddParameter("@ActStart", DBValue(OverrideBlank(task("ActStart"), "")))
        AddParameter("@ActComplete", DBValue(OverrideBlank(task("ActComplete"), "")))
        AddParameter("@PercComp", OverrideBlank(task("PercComp"), 0))
        AddParameter("@TaskConstraint", OverrideBlank(task("TaskConstraint"), 0))
        AddParameter("@Comments", DBValue(OverrideBlank(task("Comments"), "")))
        AddParameter("@ScheduleTask", OverrideBlank(task("ScheduleTask"), 1))
        AddParameter("@TrackBudget", OverrideBlank(task("TrackBudget"), 0))
        AddParameter("@MoneyTask", OverrideBlank(task("MoneyTask"), 0))
        AddParameter("@HideFromClient", OverrideBlank(task("HideFromClient"), 0))
        AddParameter("@AllowAnyone", OverrideBlank(task("AllowAnyone"), 0))
        AddParameter("@MasterTaskKey", DBValue(OverrideBlank(task("MasterTaskKey"), 0)))
        AddParameter("@ConstraintDate", DBValue(OverrideBlank(task("ConstraintDate"), "")))
        AddParameter("@WorkAnyDay", DBBoolValue(task("WorkAnyDay")))
        AddParameter("@PercCompSeparate", OverrideBlank(task("PercCompSeparate"), 0))
        AddParameter("@ProjectOrder", OverrideBlank(task("ProjectOrder"), 0))
        AddParameter("@DisplayOrder", OverrideBlank(task("DisplayOrder"), 0))
        AddParameter("@TaskLevel", OverrideBlank(task("TaskLevel"), 0))
        AddParameter("@TaskAssignmentTypeKey", DBValue(OverrideBlank(task("TaskAssignmentTypeKey"), 0)))
        AddParameter("@TaskPriorityKey", OverrideBlank(task("TaskPriorityKey"), 0))
        AddParameter("@ShowOnCalendar", showOnCalendar)

        ' The event times are sent as SmallDateTime, and as nulls whenever the task is not shown
        ' on the calendar.
        If showOnCalendar = 1 Then
            AddParameter("@EventStart", SqlDbType.SmallDateTime, 16, DBValue(EventStart))
            AddParameter("@EventEnd", SqlDbType.SmallDateTime, 16, DBValue(EventEnd))
        Else
            AddParameter("@EventStart", SqlDbType.SmallDateTime, 16, DBNull.Value)
            AddParameter("@EventEnd", SqlDbType.SmallDateTime, 16, DBNull.Value)
        End If

        ' This is the resolved time zone: the request's value or, failing that, the instance's
        ' own.
        AddParameter("@TimeZoneIndex", SqlDbType.Int, 16, initialTimeZoneIndex)
        AddParameter("@DueBy", DBValue(OverrideBlank(task("DueBy"), "")))
        AddParameter("@ReviewedByTraffic", OverrideBlank(task("ReviewedByTraffic"), 0))
        AddParameter("@UserKey", userKey)
        AddParameter("@PredecessorsComplete", OverrideBlank(task("PredecessorsComplete"), 0))
        AddParameter("@TaskStatus", OverrideBlank(task("TaskStatus"), 1))
        AddParameter("@ScheduleNote", OverrideBlank(task("ScheduleNote"), ""))
        AddParameter("@FromTaskKey", OverrideBlank(task("FromTaskKey"), 0))
        AddParameter("@TimelineSegmentKey", OverrideBlank(task("TimelineSegmentKey"), 0))
        AddParameter("@ConstraintDayOfTheWeek", OverrideBlank(task("ConstraintDayOfTheWeek"), 0))
        AddParameter("@ExcludeFromStatus", OverrideBlank(task("ExcludeFromStatus"), 0))
        AddParameter("@TimelineSegmentDisplayName", DBValue(OverrideBlank(task("TimelineSegmentDisplayName"), "")))
        AddParameter("@AllowAllocatedHours", DBBoolValue(task("AllowAllocatedHours")))
        AddParameter("@TCProjectStatusKey", OverrideBlank(task("TCProjectStatusKey"), 0))
        AddParameter("@HideFromDeliverable", OverrideBlank(task("HideFromDeliverable"), 0))
        AddParameter("@MustFinishOnPredComplete", OverrideBlank(task("MustFinishOnPredComplete"), 0))
        AddParameter("@RecurringFreq", DBValue(OverrideBlank(task("RecurringFreq"), 0L), 0))
        AddParameter("@RecurringMax", DBValue(OverrideBlank(task("RecurringMax"), 0L), 0))
        AddParameter("@RecurringParentKey", DBValue(OverrideBlank(task("RecurringParentKey"), 0L), 0))
        AddParameter("@RecurringOrder", DBValue(OverrideBlank(task("RecurringOrder"), 0L), 0))

        ' ReturnValue then holds the saved task's key, or a negative error code.
        ExecNonQuery("spScheduleTaskUpdate")

        response.Item("timings")("2 after update") = (Now.Ticks - timeStart.Ticks) / 10000000.0
        timeStart = Now

        ' A negative return code is reported as the error, and none of the later steps run.
        If ReturnValue < 0 Then
            appendError(ReturnValue)
            Return setResponse()
        End If

        ' From here on, the database key is used everywhere instead of the client's key, which may
        ' be negative for a new task.
        newTaskKey = ReturnValue

        'set this property for the return method so that we can verify task assignment actions like connecting to a computer 
        'for the work group module, we only want to mark the task started when the computer was connected 
        Dim application As String = OverrideBlank(parms("application"))

        ' The application name is required by the hour-bucket code below. Its absence throws an
        ' exception after the task row has already been saved.
        If application.Length = 0 Then
            Throw New Exception("Application parameter not set")
        End If

        ' This request object is reused for every later helper call and is cleared before each
        ' use.
        Dim rm As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        Dim dm As GALTEVIO.Framework.DataManager = Nothing

        ' When assignments are present, DataManager splits them into inserted, updated and deleted
        ' items.
        If parms("assignments") IsNot Nothing Then
            Dim sm As New Schedule
            ' The helper shares this request's automationList, so events it raises are collected
            ' in the same list.
            sm.automationList = automationList

            dm = New GALTEVIO.Framework.DataManager(parms("assignments"))
            Dim percCompSeparate As Integer = OverrideBlank(task("PercCompSeparate"), 0)
            Dim keyMap As New ArrayList

            ' Inserted and updated assignments are handled the same way in one pass.
            Dim itemsToUpdate As New ArrayList(dm.insertedItems)
            itemsToUpdate.AddRange(dm.updatedItems)

            For Each assignedUser As com.TheSilentGroup.Fluorine.ASObject In itemsToUpdate

                ' An assignment marked AssignmentsExist = false is skipped; when the flag is
                ' missing, it counts as true.
                If OverrideBlank(assignedUser("AssignmentsExist"), True) Then
                    ' A completed assignment is forced to 100 percent before it is saved.
                    If OverrideBlank(assignedUser("TaskComplete"), 0) = 1 Then
                        assignedUser("PercComplete") = 100
                    End If

                    If OverrideBlank(assignedUser("UpdateSchedule"), False) Then updateSchedule = True

                    rm.clearParams()
                    rm.addParam("assignedUser", assignedUser)
                    rm.addParam("taskKey", newTaskKey)
                    rm.addParam("projectKey", taskProjectKey)
                    rm.addParam("percCompSeparate", percCompSeparate)
                    rm.addParam("scheduleProject", updateSchedule)
                    rm.addParam("logTaskAssigned", logTaskAssigned)

                    ' Inside this block, the local response hides the instance response, so keyMap
                    ' here comes from the assignment result.
                    Dim response As com.TheSilentGroup.Fluorine.ASObject = sm.updateAssignment(rm)
                    ' The key mappings from every assignment are collected for the outgoing
                    ' response and for the hour-bucket save below.
                    keyMap.AddRange(response("keyMap"))

                    ' A key of 0 or below marks a new assignment, so the user gets a popup
                    ' notification and an API notification.
                    If OverrideBlank(assignedUser("TaskUserKey"), 0) <= 0 Then
                        ' this will assign user 

                        notificationGrowlOnly(companyKey, userKey, NotificationType.Assignment, newTaskKey, OverrideBlank(assignedUser("UserKey"), 0), False)
                        publishAPINotification(companyKey, userKey, NotificationType.Assignment, newTaskKey, OverrideBlank(assignedUser("UserKey"), 0))

                    End If
                End If
            Next

            response.Item("keyMap") = keyMap.ToArray

            ' Deleted assignments are removed after the inserts and updates have run.
            For Each deletedUser As com.TheSilentGroup.Fluorine.ASObject In dm.deletedItems
                rm.clearParams()
                rm.addParam("TaskUserKey", OverrideBlank(deletedUser("TaskUserKey"), 0))
                rm.addParam("ProjectKey", taskProjectKey)
                rm.addParam("percCompSeparate", percCompSeparate)
                rm.addParam("TaskKey", newTaskKey)
                sm.deleteAssignment(rm)
            Next

            'this needs to be updated so the tuh records updated in task assignment are the same that are updated here 
            Dim taskHours As New GALTEVIO.Framework.TaskUserHour(application, itemsToUpdate.ToArray, companyKey, userKey)
            ' The hour records are built from the same items and key map, so the hours attach to
            ' the keys created in the loop above.
            taskHours.save(keyMap.ToArray())
        Else
            ' With no assignment changes, the hour buckets are still recalculated for the saved
            ' task.
            Dim tuh As New GALTEVIO.Framework.TaskUserHour(application, companyKey, userKey)

            tuh.recalcBuckets(newTaskKey)
        End If

        RemoveParameters()
        AddParameter("@ProjectKey", taskProjectKey)
        ' Bucket counts are checked for the whole project on both branches.
        ExecNonQuery("sptTaskUserVerifyBucketCount")

        response.Item("timings")("3 update assignments") = (Now.Ticks - timeStart.Ticks) / 10000000.0
        timeStart = Now

        ' A new task with a previous task is made that task's successor, unless it has constraint
        ' 7 or recurs. The link does not reschedule, because the reschedule happens later in this
        ' method.
        If newTask Then
            Dim prevKey As Long = OverrideBlank(task("PrevKey"), 0)
            If prevKey > 0 And (Not OverrideBlank(task("TaskConstraint"), 0) = 7) And OverrideBlank(task("RecurringFreq"), 0) = 0 Then
                Dim predList As New ArrayList
                Dim predRow As New com.TheSilentGroup.Fluorine.ASObject
                predRow.Item("TaskKey") = prevKey
                predList.Add(predRow)
                rm.clearParams()
                rm.addParam("taskKey", newTaskKey)
                rm.addParam("predecessors", New ArrayList().ToArray)
                rm.addParam("deletedPredecessors", New ArrayList().ToArray)
                rm.addParam("addedPredecessors", predList.ToArray())
                rm.addParam("rescheduleProject", False)

                Dim s As New Schedule
                ' The predecessor result is not inspected.
                Dim response As com.TheSilentGroup.Fluorine.ASObject = s.updatePredecessors(rm)
            End If
            addAutomationEvent("task", "taskAdded", newTaskKey)
        Else
            Dim projectNumber As String = GetProjectNumber(taskProjectKey)

            ' When SetTrackBudget fails, the column is set back to its old value, so the row
            ' agrees with the unchanged budget data.
            If OverrideBlank(oldTaskData("TrackBudget"), 0) <> OverrideBlank(task("TrackBudget"), 0) Then
                Dim mgr As New GALTEVIO.Framework.ScheduleMgr
                With mgr
                    If Not .SetTrackBudget(taskProjectKey, taskKey, OverrideBlank(task("TrackBudget"), 0), OverrideBlank(task("ScheduleTask"), 0)) Then
                        RemoveParameters()
                        ExecNonQuery(CommandType.Text, "UPDATE tTask SET TrackBudget = " & OverrideBlank(oldTaskData("TrackBudget"), 0).ToString + " WHERE TaskKey = " + taskKey.ToString, True)
                    End If
                End With
            End If

            ' A change in percent complete is logged. Reaching 100 also copies the recurring
            ' to-dos and logs the task as completed.
            If OverrideBlank(oldTaskData("PercComp"), 0) <> OverrideBlank(task("PercComp"), 0) Then
                If OverrideBlank(task("PercComp"), 0) = 100 Then
                    GALTEVIO.Framework.ActivityBase.copyRecurringTaskToDos(userKey, taskProjectKey, taskKey)
                    LogEvent(companyKey, userKey, "Project", taskProjectKey, "Task Completed", taskProjectKey, "Task " & task("TaskID") & "-" & task("TaskName") & " was marked completed", projectNumber, "", 0)

                Else
                    LogEvent(companyKey, userKey, "Project", taskProjectKey, "Task Percent Updated", taskProjectKey, "Task " & task("TaskID") & "-" & task("TaskName") & " percent complete was updated to " & OverrideBlank(task("PercComp"), 0) & " from " & OverrideBlank(oldTaskData("PercComp"), 0), projectNumber, "", 0)

                End If
            End If

            ' Actuals are refreshed from the named source, followed by a percCompUpdated
            ' assignments event.
            If updateActuals.Length > 0 Then
                RemoveParameters()
                AddParameter("@TaskKey", taskKey)
                AddParameter("@Source", updateActuals)
                ExecNonQuery("sptTaskUserUpdateActuals")

                Dim eventData As New com.TheSilentGroup.Fluorine.ASObject()
                eventData.Item("userEvent") = "percCompUpdated"
                addAutomationEvent("task", "assignments", taskKey, "", "", eventData)
            End If


            ' A change of duration is logged, with a suffix such as " (TaskID 3.1)" when the task
            ' has an ID.
            If OverrideBlank(oldTaskData("PlanDuration"), 0) <> OverrideBlank(task("PlanDuration"), 0) Then
                Dim taskID As String = ""
                If OverrideBlank(task("TaskID"), "") <> "" Then
                    taskID = " (TaskID " & task("TaskID") & ")"
                End If

                LogEvent(companyKey, userKey, "Project", taskProjectKey, "Project Schedule Change", taskProjectKey, "Plan Duration changed from " & oldTaskData("PlanDuration") & " to " & task("PlanDuration") & " on Task '" & task("TaskName") & "'" & taskID, projectNumber, "", 0)

            End If

            ' When no start was stored before, a non-blank new start counts as a change; otherwise
            ' the stored value is compared with the raw task field. For example, a null old start
            ' and an empty new one raise no event.
            If CBool(If(IsDBNull(oldTaskData("PlanStart")), PlanStart.Length > 0, oldTaskData("PlanStart") <> task("PlanStart"))) Then
                addAutomationEvent("task", "planStart", taskKey, FormatDate(oldTaskData("PlanStart")), FormatDate(task("PlanStart")))
            End If

            If CBool(If(IsDBNull(oldTaskData("PlanComplete")), PlanComplete.Length > 0, oldTaskData("PlanComplete") <> task("PlanComplete"))) Then
                addAutomationEvent("task", "planComplete", taskKey, FormatDate(oldTaskData("PlanComplete")), FormatDate(task("PlanComplete")))
            End If

            ' Predecessor edits for an existing task are applied only on request, without a
            ' reschedule.
            If updatePreds Then
                rm.clearParams()
                rm.addParam("taskKey", taskKey)
                rm.addParam("predecessors", predecessorList)
                rm.addParam("deletedPredecessors", deletedPredecessorList)
                rm.addParam("addedPredecessors", addedPredecessorList)
                rm.addParam("rescheduleProject", False)
                Dim s As New Schedule
                Dim response As com.TheSilentGroup.Fluorine.ASObject = s.updatePredecessors(rm)
            End If
        End If

        response.Item("timings")("4 Update Preds") = (Now.Ticks - timeStart.Ticks) / 10000000.0
        timeStart = Now

        ' The saved key is returned both in the response and in data.
        response.Item("TaskKey") = newTaskKey
        data.Add("TaskKey", newTaskKey)
        response.Item("isNewTask") = newTask

        ' API callers add their predecessors now and reschedule right away, because the non-API
        ' reschedule below is skipped for them. Only the first error message is passed on.
        If _forAPI Then
            'need to pass in the predecessor for a new task
            'because we added that list in reschedule instead of doing it right away with the buttons and such.
            rm.clearParams()
            rm.addParam("taskKey", newTaskKey)
            rm.addParam("predecessors", New ArrayList().ToArray)
            rm.addParam("deletedPredecessors", New ArrayList().ToArray)
            rm.addParam("addedPredecessors", addedPredecessorList)
            rm.addParam("rescheduleProject", True)
            Dim s As New Schedule(_forAPI)
            Dim response As com.TheSilentGroup.Fluorine.ASObject = s.updatePredecessors(rm)
            If response.ContainsKey("errors") Then
                appendError(response("errors")(0)("message"))
            End If


            ' The project is queued for processing and for rollup.
            addToQueue(taskProjectKey, True)

            RemoveParameters()
            AddParameter("@CompanyKey", companyKey)
            AddParameter("@ProjectKey", taskProjectKey)
            ExecNonQuery("sptProjectRollupQueueInsert")

            If OverrideBlank(task("SendNotifications"), 0) > 0 Then
                ' Notifications go only to the assignments that were processed; nothing is sent
                ' when no assignments were supplied.
                If dm IsNot Nothing Then
                    Dim itemsToUpdate As New ArrayList(dm.insertedItems)
                    itemsToUpdate.AddRange(dm.updatedItems)
                    For i As Long = 0 To itemsToUpdate.Count - 1
                        Dim assignedUser As com.TheSilentGroup.Fluorine.ASObject = itemsToUpdate(i)
                        Dim tasks As New ArrayList
                        tasks.Add(newTaskKey)
                        Dim notifyTasks As Long() = tasks.ToArray(GetType(Long))
                        If OverrideBlank(assignedUser("UserKey"), 0) > 0 Then
                            Notifications.sendAssignmentNotification(taskProjectKey, assignedUser("UserKey"), userKey, userEmail, culture, companyKey, notifyTasks, True, False)
                        End If
                    Next
                End If
            End If
        End If


        ' Non-API callers reschedule only after a schedule change or a new task. Recurring
        ' children skip this, because their parent reschedules once when all are saved.
        If (updateSchedule Or newTask) And Not _forAPI Then
            If Not OverrideBlank(parms("skipRecurringGeneration"), False) Then
                runProjectReschedule(taskProjectKey)
            End If

            addToCrossProjectQueueIfNecessary(taskProjectKey)

            'catch 100% if the schedule is updated 
            If OverrideBlank(task("PercComp"), 0) = 100 And OverrideBlank(task("OrigPercComp"), 0) < 100 Then
                Dim prefRow As Data.DataRow = GetPreferenceRow(companyKey)

                ' The completion email depends on the company's SendAssignmentEmail preference.
                If OverrideNull(prefRow("SendAssignmentEmail"), 0) = 1 Then
                    Notifications.sendAssignmentNotificationComplete(taskProjectKey, taskKey, userKey, userEmail, companyKey, automationList)
                End If

                GALTEVIO.Framework.ActivityBase.copyRecurringTaskToDos(userKey, taskProjectKey, taskKey)

                addAutomationEvent("task", "taskCompleted", taskKey)
                Notifications.sendAssignmentNotificationService(taskProjectKey, taskKey, userKey, userEmail, companyKey)

                ' A completion status set on the task moves the project to that status, and the
                ' caller is told through updateProjectStatus.
                If OverrideBlank(task("TCProjectStatusKey"), 0) > 0 Then
                    If Not updateComplete Then
                        updateComplete = True
                    End If
                    RemoveParameters()
                    AddParameter("@UserKey", userKey)
                    AddParameter("@ProjectKey", OverrideBlank(taskProjectKey, 0))
                    AddParameter("@ProjectStatusKey", OverrideBlank(task("TCProjectStatusKey"), 0))
                    ExecNonQuery("sptProjectUpdateStatus")
                End If
            End If


        End If

        If Not _forAPI Then
            scheduleUpdatedRTN(companyKey, userKey, taskProjectKey)
        End If

        response.Item("timings")("5 Notifications") = (Now.Ticks - timeStart.Ticks) / 10000000.0
        timeStart = Now

        ' The schedule is reordered and reloaded when the caller asks for it or when dates may
        ' have changed.
        If OverrideBlank(parms("returnSchedule"), False) Or updateSchedule Or newTask Then
            setTaskOrder(taskProjectKey)
            loadSchedule(taskProjectKey)
        End If

        response.Item("timings")("6 Load Schedule") = (Now.Ticks - timeStart.Ticks) / 10000000.0
        timeStart = Now

        ' Task users are inserted only for new tasks. A missing service key falls back to the
        ' user's default service.
        If Not taskUsers Is Nothing Then
            If taskUsers.Length > 0 And newTask Then
                For i As Long = 0 To taskUsers.Length - 1
                    Dim taskUser As com.TheSilentGroup.Fluorine.ASObject = taskUsers(i)
                    Dim userData As com.TheSilentGroup.Fluorine.ASObject = getASObjectFromDataRow(GetUserRow(taskUser.Item("UserKey")))
                    Dim serviceKey As Long = OverrideBlank(taskUser("ServiceKey"), 0)

                    If serviceKey = 0 Then
                        serviceKey = OverrideBlank(userData("DefaultServiceKey"), 0)
                    End If

                    RemoveParameters()
                    AddParameter("@UserKey", SqlDbType.Int, 16, DBValue(OverrideBlank(taskUser("UserKey"), 0), 0))
                    AddParameter("@TaskKey", SqlDbType.Int, 16, newTaskKey)
                    AddParameterDec("@Hours", OverrideNull(taskUser("Hours"), 0.0, 3))
                    AddParameter("@PercComp", SqlDbType.Int, 16, 0)
                    AddParameter("@ActStart", SqlDbType.SmallDateTime, 16, DBNull.Value)
                    AddParameter("@ActComplete", SqlDbType.SmallDateTime, 16, DBNull.Value)
                    AddParameter("@ReviewedByTraffic", SqlDbType.SmallInt, 16, 0)
                    AddParameter("@LoggedUserKey", SqlDbType.Int, 16, userKey)
                    AddParameter("@ServiceKey", SqlDbType.Int, 16, DBValue(serviceKey, 0))
                    ' With the fusionPastBucket customization, each inserted task user gets a
                    ' default manual adjustment.
                    If hasCustomization("fusionPastBucket") Then
                        AddParameter("@DefaultManualAdjustment", 1)
                    End If
                    ExecNonQuery("sptTaskUserInsert")
                Next

                If OverrideBlank(task("sendNotifications"), 0) > 0 And Not _forAPI Then
                    For i As Long = 0 To taskUsers.Length - 1
                        Dim taskUser As com.TheSilentGroup.Fluorine.ASObject = taskUsers(i)
                        Dim tasks As New ArrayList
                        tasks.Add(newTaskKey)
                        Dim notifyTasks As Long() = tasks.ToArray(GetType(Long))
                        Notifications.sendAssignmentNotification(taskProjectKey, taskUser("UserKey"), userKey, userEmail, culture, companyKey, notifyTasks, True, False)
                    Next
                End If
            End If
        End If

        response.Item("timings")("7 Notify Users") = (Now.Ticks - timeStart.Ticks) / 10000000.0
        timeStart = Now

        ' The row is read again after every update, so it shows the rescheduled values.
        If ReturnTaskRow Then
            response.Item("task") = getASObjectFromDataRow(GetTaskRow(newTaskKey))
        End If

        ' This is true only when the completion branch above changed the project's status.
        response.Item("updateProjectStatus") = updateComplete

        Return setResponse()
    End Function
End Class
End Namespace
