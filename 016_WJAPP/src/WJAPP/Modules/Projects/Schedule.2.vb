' Serves remote requests for a project schedule: task assignments with their hour buckets, task
' predecessors, the full schedule with planning-project handling, and recurring-task names. Each
' request handler calls initRequest first, reads its inputs from parms, then fills data or
' response and returns through setResponse. All handlers except getBlockoutDays check project
' access with checkAccess. Bucket work goes through a TaskUserHour built from the application
' parameter and the blockout days: each assignment is loaded, and only recalculated when it needs
' it. getSchedule may insert a single tracking task for a planning project before loadSchedule
' runs.
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports WJAPP.Framework.CommonObjects

Namespace WJAPP.Modules.Projects

    Partial Public Class Schedule
        Inherits GALTEVIO.Framework.TransactionEntryBase
        Implements GALTEVIO.Framework.IValidation

#Region "Assignments and Buckets"


        ''' <summary>
        ''' Returns the assignments of the task passed in as taskKey.
        ''' </summary>
        ''' <remarks>
        ''' It does not however, return the header record for assignments.  It is expected
        ''' that the front-end has already retrieved the entire schedule, therefore, has all the task header information.
        ''' </remarks>
        Public Function getAssignmentsByTask(ByVal request As ASObject) As ASObject

            ' When initRequest fails, the response it already prepared is returned as is.
            If Not initRequest(request, True) Then Return response

            Dim taskKey As Long = u.OverrideBlank(parms("taskKey"), 0)

            ' A missing, blank or non-positive taskKey ends the call through setResponse before
            ' any query runs, with no assignments placed in data.
            If Not (taskKey > 0) Then Return setResponse()

            Dim loadBuckets As Boolean = u.OverrideBlank(parms("loadBuckets"), False)

            ' The task header row is read once. It supplies the ProjectKey for the access checks
            ' and the plan dates and duration for bucket recalculation.
            Dim taskData As ASObject = u.getASObjectFromDataRow(f.GetTaskRow(u.OverrideBlank(parms("taskKey"), 0)))
            db.RemoveParameters()
            db.AddParameter("@TaskKey", u.OverrideBlank(parms("taskKey"), 0))
            Dim assignments() As Object = getArrayFromDataTable(db.ExecuteDataTable("sptTaskUserGetListForTask"))

            Dim taskProjectKey As Long = u.OverrideBlank(taskData("ProjectKey"), 0)
            ' The caller's projectKey wins and the task's own project is only the default. For
            ' example, with parms projectKey 12 and a task in project 7, access to both 12 and 7
            ' is required. If the task row is missing, taskProjectKey is 0 and only the caller's
            ' project is checked.
            Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), taskProjectKey)

            If Not checkAccess("tProject", projectKey) Then Return setResponseAccessDenied()
            If taskProjectKey > 0 AndAlso taskProjectKey <> projectKey Then
                If Not checkAccess("tProject", taskProjectKey) Then Return setResponseAccessDenied()
            End If

            For Each assignment As ASObject In assignments
                ' Every returned assignment carries the requested projectKey, even when the task
                ' belongs to another project.
                assignment("ProjectKey") = projectKey
            Next

            If loadBuckets Then

                Dim APP As String = u.OverrideBlank(parms("application"))
                ' Only enforced when buckets are requested; a missing application parameter throws
                ' instead of appending an error.
                If APP.Length = 0 Then Throw New Exception("Application parameter not set")

                ' Blockout days come from blockoutDays, falling back to tempBlockoutDays only when
                ' blockoutDays is absent.
                Dim txn As New TaskUserHour(APP, companyKey, userKey, "", IIf(parms("blockoutDays") Is Nothing, parms("tempBlockoutDays"), parms("blockoutDays")))
                data("formattedBlockoutDays") = txn.blockoutDays
                ' Company "today" is fetched once and shared by every assignment in the loop.
                Dim today As DateTime = TaskUserHour.getCompanyToday(companyKey)

                For Each assignment As ASObject In assignments
                    TaskUserHour.loadForAssignment(assignment, True, True, "", Nothing, Nothing, Nothing, today)
                    Dim recalcRequired As Boolean = TaskUserHour.recalcRequired(assignment)
                    ' A ManualAdjustment of 1 forces recalculation even when recalcRequired
                    ' reports none is needed.
                    recalcRequired = recalcRequired Or (u.OverrideBlank(assignment("ManualAdjustment"), 0) = 1)

                    ' Recalculation uses the task header's plan start, plan complete and duration,
                    ' with a blank duration passed as 0.
                    If recalcRequired Then txn.recalcBucketRow(assignment, taskData("PlanStart"), taskData("PlanComplete"), u.OverrideBlank(taskData("PlanDuration"), 0), True)
                Next

            End If

            data("assignments") = assignments

            Return Me.setResponse

        End Function

        ''' <summary>
        ''' Loads hour buckets for a caller-supplied list of assignments in one project. It either
        ''' recalculates them with batch saving or attaches the buckets already stored for the
        ''' project.
        ''' </summary>
        Public Function getAssignmentsForMultipleTasks(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True) Then Return response

            Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0)
            ' Recalculation is the default when performRecalc is not sent.
            Dim performRecalc As Boolean = u.OverrideBlank(parms("performRecalc"), True)

            If Not checkAccess("tProject", projectKey) Then Return setResponseAccessDenied()

            ' Both arrays come from the caller rather than the database. tasks may be absent, in
            ' which case the fallback plan dates below are never found.
            Dim assignments() As Object = parms("assignments")
            Dim tasks() As Object = parms("tasks")

            ' Maps TaskKey as a string to that task's PlanStart and PlanComplete; for example,
            ' TaskKey 55 is stored under "55". It is the fallback when an assignment has no
            ' TaskPlanStart or TaskPlanComplete of its own.
            Dim ht As New ASObject
            If tasks IsNot Nothing Then
                For Each row As ASObject In tasks
                    Dim rowData As New ASObject
                    rowData("PlanStart") = row("PlanStart")
                    rowData("PlanComplete") = row("PlanComplete")
                    ht(u.OverrideBlank(row("TaskKey"), 0).ToString) = rowData
                Next
            End If

            Dim APP As String = u.OverrideBlank(parms("application"))
            If APP.Length = 0 Then Throw New Exception("Application parameter not set")

            Dim txn As New TaskUserHour(APP, companyKey, userKey, "", IIf(parms("blockoutDays") Is Nothing, parms("tempBlockoutDays"), parms("blockoutDays")))
            ' Batch saving is turned on here and paired with the single saveBatch call after the
            ' recalculation loop.
            txn.useBatchSave = True
            ' Unlike getAssignmentsByTask, formatted blockout days are only returned when
            ' tempBlockoutDays was sent.
            If parms("tempBlockoutDays") IsNot Nothing Then data("formattedBlockoutDays") = txn.blockoutDays
            Dim today As DateTime = TaskUserHour.getCompanyToday(companyKey)

            If performRecalc Then

                ' Holds the TaskUserKeys that exist in this project and company. Caller rows with
                ' a positive key not in this set are skipped, while rows with key 0 are still
                ' processed.
                Dim hshTaskUser As New HashSet(Of Long)
                db.RemoveParameters()
                ' projectKey and companyKey are Long values, so the concatenated SQL receives only
                ' their digits.
                For Each row As DataRow In db.ExecuteDataTable(CommandType.Text, "SELECT TaskUserKey FROM vTaskUser (nolock) WHERE ProjectKey = " & projectKey & " AND CompanyKey = " & companyKey & " AND TaskUserKey IS NOT NULL").Rows
                    hshTaskUser.Add(row("TaskUserKey"))
                Next

                For Each assignment As ASObject In assignments

                    Dim taskUserKey As Long = u.OverrideBlank(assignment("TaskUserKey"), 0)
                    If taskUserKey > 0 AndAlso Not (hshTaskUser.Contains(taskUserKey)) Then Continue For

                    TaskUserHour.loadForAssignment(assignment, True, True, "", Nothing, Nothing, Nothing, today)
                    Dim recalcRequired As Boolean = TaskUserHour.recalcRequired(assignment)
                    recalcRequired = recalcRequired Or (u.OverrideBlank(assignment("ManualAdjustment"), 0) = 1)

                    If recalcRequired Then
                        ' The assignment's own TaskPlanStart and TaskPlanComplete are preferred.
                        ' Otherwise the ht entry for its TaskKey is used, and if neither exists
                        ' the variable keeps its initial value.
                        Dim PlanStart As Date = Nothing
                        Dim PlanComplete As Date = Nothing
                        If assignment("TaskPlanStart") Is Nothing Then
                            Dim task As ASObject
                            task = ht(u.OverrideBlank(assignment("TaskKey"), 0).ToString)
                            If task IsNot Nothing Then
                                PlanStart = task("PlanStart")
                            End If
                        Else
                            PlanStart = assignment("TaskPlanStart")
                        End If

                        If assignment("TaskPlanComplete") Is Nothing Then
                            Dim task As ASObject = ht(u.OverrideBlank(assignment("TaskKey"), 0).ToString)
                            If task IsNot Nothing Then
                                PlanComplete = task("PlanComplete")
                            End If
                        Else
                            PlanComplete = assignment("TaskPlanComplete")
                        End If

                        If IsDate(PlanStart) And IsDate(PlanComplete) Then
                            txn.recalcBucketRow(assignment, PlanStart, PlanComplete, u.OverrideBlank(assignment("TaskPlanDuration"), 0), True)
                        End If
                    End If
                Next

                ' Runs once after the whole loop, so any changes from recalcBucketRow are saved
                ' together.
                txn.saveBatch()

            Else

                ' Without recalculation, the stored buckets for the whole project are fetched
                ' once, keyed by TaskUserKey as a string. Assignments with no entry are returned
                ' as they were sent.
                Dim ht1 As ASObject = TaskUserHour.getBucketsForProject(projectKey, True)

                For Each assignment As ASObject In assignments
                    Dim task As ASObject = ht1(u.OverrideBlank(assignment("TaskUserKey"), 0).ToString)
                    If task IsNot Nothing Then
                        TaskUserHour.loadForAssignmentForProject(assignment, task("buckets").ToArray, task("hours").ToArray, today)
                    End If
                Next

            End If

            data("assignments") = assignments

            Return Me.setResponse

        End Function

        Public Function getBlockoutDays(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True) Then Return response

            ' No project access check here, because blockout days depend only on the company and
            ' the user.
            data("blockoutDays") = TaskUserHour.getBlockoutDays(companyKey, userKey)

            Return Me.setResponse

        End Function

#End Region

#Region "Predecessors"

        ''' <summary>
        ''' Returns the predecessors of the task passed in as taskKey.
        ''' </summary>
        Public Function getPredecessorsByTask(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True) Then Return response

            Dim taskKey As Long = u.OverrideBlank(parms("taskKey"), 0)
            Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0)
            Dim taskData As ASObject = getASObjectFromDataRow(f.GetTaskRow(taskKey))
            data("taskDetail") = taskData

            ' The task's project is used only when the caller sent no projectKey, so an explicit
            ' projectKey is checked even if the task lies elsewhere.
            If projectKey = 0 Then
                If taskData IsNot Nothing Then
                    projectKey = u.OverrideBlank(taskData("ProjectKey"), 0)
                End If
            End If
            If Not checkAccess("tProject", projectKey) Then Return setResponseAccessDenied()

            Dim allowEdit As Boolean = False
            ' Editing starts from the prjedittasks right and can only be narrowed by the schedule
            ' lock check below.
            If hasRight("prjedittasks", True) Then allowEdit = True

            Dim projectRow As ASObject = getASObjectFromDataRow(f.GetProjectRow(projectKey))
            Dim scheduleLockedByKey As Long = u.OverrideBlank(projectRow("ScheduleLockedByKey"), 0)

            ' Editing needs prjedittasks, and the schedule unlocked (key 0), locked by the current
            ' user, or the prjUnlockLocked right.
            If Not (hasRight("prjUnlockLocked", True) Or (scheduleLockedByKey = 0) Or (scheduleLockedByKey = userKey)) Then
                allowEdit = False
            End If
            ' allowEdit is placed on response itself, not inside data.
            response("allowEdit") = allowEdit

            db.RemoveParameters()
            ' Passes the raw taskKey parameter, not the defaulted taskKey variable read above.
            db.AddParameter("@TaskKey", parms("taskKey"))
            Dim predecessors As DataTable = db.ExecuteDataTable("sptTaskPredecessorGetList")
            addTable(predecessors, "predecessorData")

            If u.OverrideBlank(parms("includeSchedule"), False) Then
                ' The whole project schedule is added only when includeSchedule is sent as true.
                loadSchedule(projectKey)
            End If

            Return Me.setResponse

        End Function

#End Region

#Region "Schedule"

        Public Function getSchedule(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True) Then Return response
            Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0)

            If Not checkAccess("tProject", projectKey) Then Return setResponseAccessDenied()

            If u.OverrideBlank(parms("forceLoad"), False) Then
                ' With forceLoad, xPP.removeFromQueue is called for the project before anything is
                ' loaded.
                xPP.removeFromQueue(projectKey)
            End If

            'Handle Planning Project here
            Dim isPlanningProject As Long = 0
            Dim HasApprovedEstimates As Long = 0
            Dim HasEstimates As Long = 0
            Dim MaxEstimateKey As Long = 0
            Dim PlanningProjectMultipleTasks As Long = 0
            Dim PlanningProjectAutoRollover As Boolean = False

            db.RemoveParameters()
            db.AddParameter("@ProjectKey", projectKey)
            ' This row supplies the planning-project flags and estimate details. When it is
            ' missing, every flag stays 0 or False and no task check is made.
            Dim oRow As DataRow = db.ExecuteDataRow("sptProjectGetEstimateCount")

            Dim queueResponse As CrossProjectQueueResponse
            If Not oRow Is Nothing Then
                isPlanningProject = u.OverrideNull(oRow("PlanningProject"), 0)
                PlanningProjectMultipleTasks = u.OverrideNull(oRow("PlanningProjectMultipleTasks"), 0)
                PlanningProjectAutoRollover = u.DBBool(u.OverrideNull(oRow("PlanningProjectAutoRollover"), 0))
                HasApprovedEstimates = u.OverrideNull(oRow("HasApprovedEstimates"), 0)
                HasEstimates = u.OverrideNull(oRow("HasEstimates"), 0)
                MaxEstimateKey = u.OverrideNull(oRow("MaxEstimateKey"), 0)

                ' A planning project without multiple tasks must have exactly one task. Zero tasks
                ' creates one, more than one stops with an error, and exactly one continues
                ' normally.
                If isPlanningProject = 1 And PlanningProjectMultipleTasks = 0 Then
                    db.RemoveParameters()
                    Dim oRow1 As DataRow = db.ExecuteDataRow(CommandType.Text, "SELECT COUNT(*) AS TaskCount FROM tTask (nolock) WHERE ProjectKey = " & projectKey)
                    If oRow1 IsNot Nothing Then

                        Dim taskCount As Long = u.OverrideNull(oRow1("TaskCount"), 0)

                        If taskCount = 0 Then
                            'Create a task
                            createTaskForPlanningProject(projectKey, oRow)
                        ElseIf taskCount > 1 Then
                            appendError("Allow Multiple Tasks is not selected, but this project has multiple tasks", "row")
                            ' Returns before the planning flags, lists and schedule are added to
                            ' data.
                            Return setResponse()
                        End If
                    End If


                End If


            End If
            data("isPlanningProject") = isPlanningProject
            data("planningProjectAutoRollover") = PlanningProjectAutoRollover
            data("hasApprovedEstimates") = HasApprovedEstimates
            data("hasEstimates") = HasEstimates
            data("estimateKey") = MaxEstimateKey

            data("weekList") = WJAPP.Framework.CommonObjects.Calendar.weekDD()
            data("daysOptionList") = WJAPP.Framework.CommonObjects.Calendar.daysOptionDD()

            ' The final argument tells loadSchedule whether this is a planning project;
            ' transactions and bucket detail load only when requested.
            loadSchedule(projectKey, , True, True, u.OverrideBlank(parms("includeTransactions"), False), u.OverrideBlank(parms("loadBucketDetail"), False), isPlanningProject = 1)

            If u.OverrideBlank(parms("loadBlockoutDays"), False) Then
                ' The company blockout days are fetched through the standard list loader with a
                ' fresh request for the same company and user, then read from its data.
                Dim request2 As New RemoteObjectRequest(companyKey, userKey)
                request2.clearParams()
                request2.addParam("lists", "companyBlockoutDays")
                Dim li As New GALTEVIO.Framework.CommonFunctions.ListManager
                Dim ht2 As ASObject = li.loadStandardLists(request2)
                data("blockoutDays") = ht2("data")("companyBlockoutDays")
            End If

            ' The queue time in addedToQueue is converted to the caller's time zone through
            ' timeZoneIndex.
            queueResponse = isInCrossProjectQueue(projectKey)
            data("isInCrossProjectQueue") = queueResponse.isInQueue
            data("addedToCrossProjectQueue") = u.ToLocalTime(queueResponse.addedToQueue, timeZoneIndex)

            Return Me.setResponse

        End Function

        ''' <summary>
        ''' Inserts the single tracking task "Labor and Expenses" for a planning project. The task
        ''' spans the project's StartDate to CompleteDate, so the project row passed in must contain
        ''' those columns.
        ''' </summary>
        Private Sub createTaskForPlanningProject(projectKey As Long, project As DataRow)

            Dim duration As Long
            Dim oMgr As New GALTEVIO.Framework.ScheduleMgr
            With oMgr
                .LoadTasksComplete(projectKey)
                ' The duration between the project's start and complete dates is computed by the
                ' manager's day manager after LoadTasksComplete has been called for the project.
                duration = .moDayMgr.CalcDuration(project("StartDate"), project("CompleteDate"))
            End With

            db.RemoveParameters()
            db.AddParameter("@ProjectKey", SqlDbType.Int, 16, projectKey)
            db.AddParameter("@TaskID", "1")
            db.AddParameter("@TaskName", "Labor and Expenses")
            db.AddParameter("@Description", "")
            db.AddParameter("@TaskType", SqlDbType.SmallInt, 16, TaskTypeEnum.TrackingTask)
            db.AddParameter("@SummaryTaskKey", SqlDbType.Int, 16, 0)
            db.AddParameter("@HourlyRate", SqlDbType.Money, 16, 0)
            db.AddParameterDec("@Markup", 0)
            db.AddParameterDec("@IOCommission", 0)
            db.AddParameterDec("@BCCommission", 0)
            db.AddParameter("@ShowDescOnEst", SqlDbType.TinyInt, 16, 0)
            db.AddParameter("@ServiceKey", SqlDbType.Int, 16, System.DBNull.Value)
            db.AddParameter("@Taxable", SqlDbType.TinyInt, 16, 0)
            db.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, 0)
            db.AddParameter("@WorkTypeKey", SqlDbType.Int, 16, System.DBNull.Value)
            db.AddParameter("@BaseStart", SqlDbType.SmallDateTime, 16, System.DBNull.Value)
            db.AddParameter("@BaseComplete", SqlDbType.SmallDateTime, 16, System.DBNull.Value)
            db.AddParameter("@PlanStart", SqlDbType.SmallDateTime, 16, project("StartDate"))
            db.AddParameter("@PlanComplete", SqlDbType.SmallDateTime, 16, project("CompleteDate"))
            db.AddParameter("@PlanDuration", SqlDbType.SmallInt, 16, duration)
            db.AddParameter("@ActStart", SqlDbType.SmallDateTime, 16, System.DBNull.Value)
            db.AddParameter("@ActComplete", SqlDbType.SmallDateTime, 16, System.DBNull.Value)
            db.AddParameter("@PercComp", SqlDbType.Int, 16, 0)
            db.AddParameter("@TaskConstraint", SqlDbType.SmallInt, 16, TaskConstraintEnum.AsSoonAsPossible)
            db.AddParameter("@Comments", SqlDbType.VarChar, 4000, System.DBNull.Value)
            db.AddParameter("@ScheduleTask", SqlDbType.TinyInt, 16, 1)
            db.AddParameter("@TrackBudget", SqlDbType.TinyInt, 16, 1)
            db.AddParameter("@HideFromClient", SqlDbType.TinyInt, 16, 0)
            db.AddParameter("@AllowAnyone", SqlDbType.TinyInt, 16, 0)
            db.AddParameter("@MasterTaskKey", SqlDbType.Int, 16, System.DBNull.Value)
            db.AddParameter("@ConstraintDate", SqlDbType.SmallDateTime, 16, System.DBNull.Value)
            db.AddParameter("@ConstraintDayOfTheWeek", SqlDbType.Int, 16, System.DBNull.Value)
            db.AddParameter("@WorkAnyDay", SqlDbType.TinyInt, 16, 0)
            db.AddParameter("@PercCompSeparate", SqlDbType.TinyInt, 16, 1)
            db.AddParameter("@ProjectOrder", SqlDbType.Int, 16, System.DBNull.Value)
            db.AddParameter("@DisplayOrder", SqlDbType.Int, 16, System.DBNull.Value)
            db.AddParameter("@TaskLevel", SqlDbType.Int, 16, System.DBNull.Value)
            db.AddParameter("@TaskAssignmentTypeKey", SqlDbType.Int, 16, System.DBNull.Value)
            db.AddParameter("@Priority", SqlDbType.SmallInt, 16, 1)
            db.AddParameter("@ShowOnCalendar", SqlDbType.TinyInt, 16, 0)
            db.AddParameter("@EventStart", SqlDbType.SmallDateTime, 16, System.DBNull.Value)
            db.AddParameter("@EventEnd", SqlDbType.SmallDateTime, 16, System.DBNull.Value)
            db.AddParameter("@TimeZoneIndex", SqlDbType.Int, 16, System.DBNull.Value)
            db.AddParameter("@DueBy", SqlDbType.VarChar, 200, System.DBNull.Value)
            db.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
            ' An identity output parameter is registered, but the new task key is not read after
            ' the insert.
            db.AddIdentity("@oIdentity")
            db.ExecNonQuery("sptTaskInsert")


            ' The schedule-updated notification is skipped when the call comes through the API
            ' path.
            If Not _forAPI Then
                scheduleUpdatedRTN(companyKey, userKey, projectKey)
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Rewrites the name field of each row in place. The recurring label is added only when the
        ''' caller asks for it and the row's RecurringFreq is above 0.
        ''' </summary>
        Public Shared Sub formatRecurringTaskName(arr As Array, Optional taskNameField As String = "TaskName", Optional addRecurringLabelIfNeeded As Boolean = False)
            Dim u As New GALTEVIO.Framework.Utilities
            For Each row As ASObject In arr
                Dim addLabel As Boolean = False

                If addRecurringLabelIfNeeded Then
                    If u.OverrideBlank(row("RecurringFreq"), 0) > 0 Then
                        addLabel = True
                    End If
                End If

                Dim taskName As String = u.OverrideBlank(row(taskNameField))
                row(taskNameField) = formatRecurringTaskName(taskName, addLabel)
            Next
        End Sub

        ''' <summary>
        ''' Cuts the name just before any "[[" marker and can append the label again. For example,
        ''' "Weekly sync [[Recurring]]" has "[[" at index 12, so Substring(0, 11) gives "Weekly
        ''' sync", also dropping the space. A marker at index 0 is not cut, and Nothing becomes "".
        ''' </summary>
        Public Shared Function formatRecurringTaskName(taskName As String, Optional addRecurringLabel As Boolean = False) As String
            ' Any exception is swallowed, and the name is returned as far as it had been changed.
            Try
                If taskName Is Nothing Then taskName = ""
                Dim a As Integer = taskName.IndexOf("[[")
                If a > 0 Then
                    taskName = taskName.Substring(0, a - 1)
                End If

                If addRecurringLabel Then
                    taskName &= " [[Recurring]]"
                End If
            Catch ex As System.Exception
            End Try

            Return taskName
        End Function

    End Class


End Namespace
