' Holds scheduling logic for project tasks: it expands a recurring task into dated occurrences,
' moves a task dropped on a Gantt chart, deletes attachments of deleted tasks, and logs and
' announces project status changes. Work-day decisions all go through isWorkDay and
' findNextWorkDate, which read a projectWorkDays map keyed "1" to "7" for Sunday to Saturday and a
' blockoutDays map keyed by date; ganttDrop builds the first from the project row. The request
' methods call initRequest first, then read the shared parms and fill data, and finish with
' setResponse. checkProjectStatus with defer set returns the keys that
' deferNotifyProjectStatusUsers later reads back by the same names.
Imports System.Data.SqlClient

Imports GALTEVIO.Framework
Imports WJ.Messages
Imports MELVOTRO
Imports com.TheSilentGroup.Fluorine


Namespace WJAPP.Modules.Projects
    Partial Public Class Schedule
        Inherits TransactionEntryBase
        Implements IValidation

        ''' <summary>
        ''' Rebuilds task.Item("recurringTasks") so it has occurrences 1 to RecurringMax around this
        ''' task's RecurringOrder. Earlier occurrences are forced complete, later ones are
        ''' rescheduled or flagged ToDelete, and missing ones are appended with negative TaskKeys.
        ''' The return value is the next unused temporary key: -10000 when nothing was added, one
        ''' lower for each added occurrence.
        ''' </summary>
        Public Function validateRecurringTasks(task As ASObject, projectWorkDays As ASObject, blockoutDays As ASObject, Optional alwaysSetPlanComplete As Boolean = False) As Long
            ' Purpose: For recurring tasks this will generate another occurrence of a task if all current occurrences are complete
            ' For tasks given a recurring frequency the following logic will occur when the task is saved and is declared complete
            ' If the task was the last occurrence and is complete then a new task will be generated according to the parameters set in the recurring task information

            Dim key As Long
            Dim recurringMatrix As ArrayList


            ' Temporary keys count down from -10000 so they can be told apart from saved task
            ' keys; deleteAttachmentsForDeletedTasks skips keys that are not positive.
            key = -10000
            Dim recurringFreq As Short

            recurringFreq = CType(OverrideBlank(task.Item("RecurringFreq"), 0), Short)

            ' A frequency of 0 means no recurrence, so any existing occurrence list is dropped and
            ' the untouched starting key is returned.
            If recurringFreq = 0 Then
                task.Item("recurringTasks") = Nothing

                Return key


            End If

            If task.Item("recurringTasks") Is Nothing Then
                recurringMatrix = New ArrayList()
            Else
                ' The incoming array is copied into an ArrayList so new occurrences can be
                ' appended; the later loops rely on its items being in RecurringOrder order.
                recurringMatrix = New ArrayList(CType(task.Item("recurringTasks"), Array))
            End If

            Dim planStart As Date = CType(task.Item("PlanStart"), Date)
            If Not IsDate(task.Item("PlanStart")) Then
                task.Item("PlanStart") = Today
                planStart = CType(task.Item("PlanStart"), Date)
            End If

            ' A blank RecurringMax gives 0, so no occurrence is created and every later occurrence
            ' is flagged ToDelete.
            Dim recurringOrder As Long = OverrideBlank(task.Item("RecurringOrder"), 1)
            Dim recurringMax As Long = OverrideBlank(task.Item("RecurringMax"), 0)
            Dim recurringSetPos As Integer = CType(OverrideBlank(task.Item("RecurringSetPos"), 0), Integer)
            Dim recurringWeekday As Integer = CType(OverrideBlank(task.Item("RecurringWeekday"), 0), Integer)



            Dim recurringCounter As Long = 1

            Dim recTask As ASObject

            Dim setStart As Date = planStart
            Dim recurringDateCalc As Date = planStart
            Dim setStart2 As Date

            ' recurringDateCalc is the unadjusted date the series steps from. A modified
            ' occurrence keeps its stored OrigRecurringStart, so moving that one task does not
            ' shift the series. Otherwise the stored original date is reused only when
            ' onOrAfterWorkDay maps it to the same day as PlanStart. In every other case PlanStart
            ' itself becomes the base.
            If OverrideBlank(task.Item("ModifiedOccurrence"), 0) = 1 Then
                recurringDateCalc = task.Item("OrigRecurringStart")
            Else
                Dim tmpRecurringStart As Date
                If tryGetDate(task.Item("OrigRecurringStart"), tmpRecurringStart) Then
                    If onOrAfterWorkDay(tmpRecurringStart, projectWorkDays, blockoutDays) = planStart.Date Then
                        recurringDateCalc = tmpRecurringStart
                    End If
                End If
            End If
            ' setStart2 keeps the base date so an occurrence created for the current order can
            ' record it as its OrigRecurringStart.
            setStart2 = recurringDateCalc

            ' After this loop recurringCounter holds the order of the last listed occurrence,
            ' which decides where the appending loop starts.
            For Each recTask In recurringMatrix
                recurringCounter = OverrideBlank(recTask.Item("RecurringOrder"), 1)
                Dim recurringPlanStart As Date = CType(recTask.Item("PlanStart"), Date)

                ' Occurrences before the current one are closed out with today's dates and marked
                ' Dirty so they are saved; ActStart is filled only when it is missing.
                If recurringCounter < recurringOrder Then
                    'mark all prior occurrences complete (if not already)
                    If OverrideBlank(recTask.Item("PercComp"), 0) < 100 Then
                        recTask.Item("PercComp") = 100
                        If recTask.Item("ActStart") Is Nothing Then
                            recTask.Item("ActStart") = Today
                        End If
                        recTask.Item("ActComplete") = Today
                        recTask.Item("Dirty") = True
                    End If

                ElseIf recurringCounter > recurringOrder Then

                    ' Occurrences above RecurringMax are flagged rather than removed, so the save
                    ' step can delete them.
                    If recurringCounter > recurringMax Then
                        recTask.Item("ToDelete") = True
                    Else
                        ' The base date advances once for each kept later occurrence, so each one
                        ' is one period after the one before it. It is then moved onto a work day,
                        ' while OrigRecurringStart keeps the unadjusted date.
                        recurringDateCalc = getNextRecurringDate(recurringDateCalc, recurringFreq, recurringSetPos, recurringWeekday)

                        setStart = recurringDateCalc

                        If Not isWorkDay(setStart, projectWorkDays, blockoutDays) Then
                            setStart = findNextWorkDate(setStart, projectWorkDays, blockoutDays)
                        End If

                        ' PlanStart is rewritten and marked Dirty only when it actually differs.
                        If Date.Compare(recurringPlanStart, setStart) <> 0 Then
                            recTask.Item("PlanStart") = setStart
                            recTask.Item("Dirty") = True

                        End If
                        recTask.Item("OrigRecurringStart") = recurringDateCalc
                    End If
                End If

            Next


            'create more recurring occurrences if needed
            Dim newRecurringCounter As Long
            recurringCounter = IIf(recurringMatrix.Count = 0, 1, recurringCounter + 1)

            If recurringCounter < recurringOrder Then recurringCounter = recurringOrder

            ' When the counter already exceeds recurringMax this loop does not run.
            For newRecurringCounter = recurringCounter To recurringMax
                recTask = New ASObject()
                recTask.Item("TaskKey") = key
                key -= 1

                ' The occurrence for the current order takes the task's own PlanStart and is the
                ' only one marked RecurringActive; later ones continue the date chain the same way
                ' as the rescheduling loop.
                If newRecurringCounter = recurringOrder Then
                    setStart = planStart
                    recTask.Item("OrigRecurringStart") = setStart2
                    recTask.Item("RecurringActive") = 1


                Else
                    recurringDateCalc = getNextRecurringDate(recurringDateCalc, recurringFreq, recurringSetPos, recurringWeekday)
                    setStart = recurringDateCalc

                    If Not isWorkDay(setStart, projectWorkDays, blockoutDays) Then
                        setStart = findNextWorkDate(setStart, projectWorkDays, blockoutDays)
                    End If
                    recTask.Item("OrigRecurringStart") = recurringDateCalc

                End If
                recTask.Item("PlanStart") = setStart
                recTask.Item("RecurringOrder") = newRecurringCounter
                recTask.Item("Dirty") = True

                recurringMatrix.Add(recTask)
            Next

            ' Finish dates are set only for occurrences after the current one, or for all of them
            ' when alwaysSetPlanComplete is set. The duration is read once, from the first such
            ' occurrence when ModifiedOccurrence is 1 and otherwise from the task, and is then
            ' reused for every occurrence.
            Dim duration As Long = -1
            Dim tmpPlanComplete As Date
            Dim priorTask As ASObject
            Dim taskIndex As Long
            For taskIndex = 0 To recurringMatrix.Count - 1
                recTask = CType(recurringMatrix(CInt(taskIndex)), ASObject)

                recurringCounter = OverrideBlank(recTask.Item("RecurringOrder"), 0)
                If alwaysSetPlanComplete = True Or recurringCounter > recurringOrder Then
                    If duration = -1 Then
                        If OverrideBlank(task.Item("ModifiedOccurrence"), 0) = 1 Then
                            duration = OverrideBlank(recTask.Item("PlanDuration"), 1)
                        Else
                            duration = OverrideBlank(task.Item("PlanDuration"), 1)
                        End If
                    End If

                    ' priorTask is actually the next item in the list, the occurrence that follows
                    ' this one.
                    If taskIndex < recurringMatrix.Count - 1 Then
                        priorTask = CType(recurringMatrix(CInt(taskIndex + 1)), ASObject)
                    Else
                        priorTask = Nothing
                    End If

                    tmpPlanComplete = CDate(recTask.Item("PlanStart"))
                    Dim u As Long
                    ' findNextWorkDate always moves at least one day, so stepping duration - 1
                    ' times gives the last work day. Example: duration 3, Monday start and Monday
                    ' to Friday work days give Wednesday. A duration of 1 or less leaves the
                    ' finish on the start date.
                    For u = 2 To duration
                        tmpPlanComplete = findNextWorkDate(tmpPlanComplete, projectWorkDays, blockoutDays)

                    Next u

                    If Not priorTask Is Nothing Then
                        ' The finish is pulled back one work day at a time while it is after both
                        ' this occurrence's start and the following occurrence's start. It stops
                        ' once it reaches either one, so an occurrence never ends after the next
                        ' one begins unless it would have to end before it starts.
                        While CType(tmpPlanComplete > recTask.Item("PlanStart") And tmpPlanComplete > priorTask.Item("PlanStart"), Boolean)
                            tmpPlanComplete = findNextWorkDate(tmpPlanComplete, projectWorkDays, blockoutDays, -1)
                        End While

                    End If


                    recTask.Item("PlanComplete") = tmpPlanComplete
                End If
            Next

            ' The caller's task receives the ArrayList, which now holds the old occurrences,
            ' possibly modified, plus the new ones.
            task.Item("recurringTasks") = recurringMatrix

            Return key
        End Function

        ''' <summary>
        ''' Frequency 1 adds 7 days, 2 adds one month, and 4 adds three months. Frequency 3 finds
        ''' the recurringSetPos-th recurringWeekday of the following month. Any other value returns
        ''' calcDate unchanged.
        ''' </summary>
        Public Shared Function getNextRecurringDate(ByVal calcDate As Date, ByVal recurringFreq As Integer, ByVal recurringSetPos As Integer, ByVal recurringWeekday As Integer) As Date
            ' Purpose: Given a frequency and a date return the next date to occur for this frequency
            Dim tDate As Date

            Select Case recurringFreq
                Case 1
                    Return calcDate.AddDays(7)
                Case 2
                    Return calcDate.AddMonths(1)
                Case 3


                    ' The first day of the next month is passed in, so if that month has no such
                    ' occurrence the result is that first day. Example: a fifth Friday requested
                    ' for a month with four Fridays yields the 1st.
                    tDate = Schedule.getNthWeekdayOfMonth(New Date(calcDate.Year, calcDate.Month, 1).AddMonths(1), recurringSetPos, recurringWeekday).Value
                    Return tDate


                Case 4
                    Return calcDate.AddMonths(3)
                Case Else
                    Return calcDate

            End Select

        End Function

        ''' <summary>
        ''' weekday is 1 for Sunday through 7 for Saturday, and n = -1 asks for the last such
        ''' weekday. The result is never Nothing: if the nth occurrence does not exist, including n
        ''' of 0 or below other than -1, the input date is returned.
        ''' </summary>
        Public Shared Function getNthWeekdayOfMonth(ByVal inputDate As Date, ByVal n As Integer, ByVal weekday As Integer) As Date?
            ' Adjust weekday to zero-based index (0=Sunday, ..., 6=Saturday)
            weekday -= 1

            Dim year As Integer = inputDate.Year
            Dim month As Integer = inputDate.Month
            Dim isTargetWeekday As Func(Of Date, Boolean) = Function(d) d.DayOfWeek = weekday

            If n = -1 Then
                ' Find last occurrence
                Dim lastDate As New Date(year, month, Date.DaysInMonth(year, month))
                ' Walks back from the last day of the month, which takes at most six steps.
                While Not isTargetWeekday(lastDate)
                    lastDate = lastDate.AddDays(-1)
                End While
                Return lastDate
            Else
                ' Find nth occurrence
                Dim currentDate As New Date(year, month, 1)
                Dim occurrenceCount As Integer = 0
                ' Scans forward from day 1 and counts matches until the month changes. Example: n
                ' = 2 with Monday returns the second Monday.
                While currentDate.Month = month
                    If isTargetWeekday(currentDate) Then
                        occurrenceCount += 1
                        If occurrenceCount = n Then
                            Return currentDate
                        End If
                    End If
                    currentDate = currentDate.AddDays(1)
                End While
                ' If nth occurrence doesn't exist, return inputDate
                Return inputDate
            End If
        End Function

        ''' <summary>
        ''' Request entry point: reads the deletedTasks array from the parameters and passes it to
        ''' the private overload below. A missing array still returns a normal response.
        ''' </summary>
        Public Function deleteAttachmentsForDeletedTasks(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            If parms.Item("deletedTasks") IsNot Nothing Then
                Me.deleteAttachmentsForDeletedTasks(CType(parms.Item("deletedTasks"), Array))
            End If


            Return setResponse()

        End Function

        ''' <summary>
        ''' Deletes every attachment linked to the given tasks. Keys that are not positive belong to
        ''' unsaved tasks and are skipped.
        ''' </summary>
        Private Sub deleteAttachmentsForDeletedTasks(ByVal deletedTasks As Array)


            Dim f As New GALTEVIO.Framework.Functions
            Dim taskKeys As String
            Dim taskKey As Long
            Dim attachmentKey As Long


            Dim stp As String
            Dim dv As DataView
            Dim dr As DataRowView

            ' "0" starts the IN list so it never begins with a comma, and it doubles as the marker
            ' for no usable key. Example: keys 12, -10000 and 15 give "0, 12, 15".
            taskKeys = "0"
            For Each task As ASObject In deletedTasks
                taskKey = OverrideBlank(task.Item("TaskKey"), 0)
                If taskKey > 0 Then
                    taskKeys = taskKeys & ", " & taskKey

                End If

            Next
            If taskKeys = "0" Then Exit Sub ' nothing to delete

            stp = "Select AttachmentKey FROM tAttachment (NOLOCK) WHERE AssociatedEntity = 'Task' AND EntityKey in ( " & taskKeys & ") "

            cn.RemoveParameters(False)
            dv = cn.ExecuteDataView(CommandType.Text, stp)

            ' When the query returns no rows there is nothing to delete; otherwise each attachment
            ' is removed one at a time through Functions.DeleteAttachment under this company and
            ' user.
            If cn.Populated = False Then
                Exit Sub
            End If
            For Each dr In dv

                attachmentKey = OverrideNull(dr.Item("AttachmentKey"), 0)
                f.DeleteAttachment(attachmentKey, Me.companyKey, Me.userKey)
            Next dr


        End Sub
        ''' <summary>
        ''' Returns Nothing when the status did not change. Otherwise it logs a status-change event
        ''' with both status names and any notes. It then either fires the automation event and user
        ''' notification itself, returning Nothing, or, with defer set, returns an ASObject that
        ''' defers that step.
        ''' </summary>
        Public Function checkProjectStatus(projectKey As Long, oldProjectStatusKey As Long,
                                           projectStatusKey As Long, accountManager As Long,
                                           officeKey As Long, statusNotes As String,
                                           Optional defer As Boolean = False) As ASObject

            Dim dr As DataRow
            Dim newProjectStatus As String = ""
            Dim oldProjectStatus As String = ""
            Dim eventComment As String


            ' notify users if project related to status has changed (based on AutoNotify flag in tProjectStatusNotify table)
            If oldProjectStatusKey = projectStatusKey Then
                ' No event is logged and no one is notified when the status did not change.
                Return Nothing
            End If
            'get project status                                    
            cn.RemoveParameters(False)
            cn.AddParameter("@ProjectStatusKey", SqlDbType.Int, projectStatusKey)
            ' A status key that returns no row leaves that name empty in the logged comment.
            dr = cn.ExecuteDataRow("sptProjectStatusGet")
            If cn.Populated Then
                If dr IsNot Nothing Then
                    newProjectStatus = CType(dr.Item("ProjectStatus"), String)
                End If
            End If
            'get prior project status                                    
            cn.RemoveParameters(False)
            cn.AddParameter("@ProjectStatusKey", SqlDbType.Int, oldProjectStatusKey)
            dr = cn.ExecuteDataRow("sptProjectStatusGet")
            If cn.Populated Then
                If dr IsNot Nothing Then
                    oldProjectStatus = CType(dr.Item("ProjectStatus"), String)
                End If
            End If
            eventComment = "Prior Status: " & oldProjectStatus & "  Current Status: " & newProjectStatus
            If Len(statusNotes) > 0 Then
                eventComment &= vbCrLf & "Status Notes: " & statusNotes
            End If

            f.LogEvent(userKey, "Project", projectKey, "Update Project Status", projectKey, eventComment, "", "", 0)


            ' The returned object uses the parameter names that deferNotifyProjectStatusUsers
            ' reads, so it can be sent back unchanged once the save finishes.
            If defer = True Then
                ' if we re deferring then return object so that calling code can use when the save is complete

                Dim tmpPrj As New ASObject()
                tmpPrj.Item("projectKey") = projectKey
                tmpPrj.Item("oldProjectStatusKey") = oldProjectStatusKey
                tmpPrj.Item("projectStatusKey") = projectStatusKey
                Return tmpPrj
            End If
            addAutomationEvent("project", "status", projectKey, CStr(oldProjectStatusKey), CStr(projectStatusKey), Nothing, False, Nothing)
            Setup.notifyProjectStatusUsers(projectKey, oldProjectStatusKey, projectStatusKey, Me.companyKey, Me.userKey, Me.userEmail, False)


            Return Nothing
        End Function

        ''' <summary>
        ''' Runs the notification step that checkProjectStatus skipped when defer was set. Missing
        ''' keys become 0 before they are passed on.
        ''' </summary>
        Public Function deferNotifyProjectStatusUsers(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim projectKey As Long = OverrideBlank(parms.Item("projectKey"), 0)
            Dim oldProjectStatusKey As Long = OverrideNull(parms.Item("oldProjectStatusKey"), 0)
            Dim projectStatusKey As Long = OverrideNull(parms.Item("projectStatusKey"), 0)
            addAutomationEvent("project", "status", projectKey, CStr(oldProjectStatusKey), CStr(projectStatusKey), Nothing, False, Nothing)
            Setup.notifyProjectStatusUsers(projectKey, oldProjectStatusKey, projectStatusKey, Me.companyKey, Me.userKey, Me.userEmail, False)

            Return setResponse()
        End Function

        ''' <summary>
        ''' Applies a Gantt drag to one task. It snaps the dropped dates to work days unless
        ''' workAnyDay is set, updates the task's constraint for whichever side moved, recalculates
        ''' the duration and saves through updateTask. The saved task row is returned in
        ''' data.Item("task").
        ''' </summary>
        Public Function ganttDrop(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            Dim application As String = OverrideBlank(parms.Item("application"))
            If application.Length = 0 Then Throw New Exception("Application parameter not set")

            Dim dropTarget As ASObject = CType(parms.Item("dropTarget"), ASObject)
            If dropTarget Is Nothing Then Return setResponse()

            Dim taskKey As Long = OverrideBlank(dropTarget.Item("taskKey"), 0)
            Dim action As String = OverrideBlank(dropTarget.Item("action"), "move")
            Dim startDate As Date = CType(dropTarget.Item("startDate"), Date)
            Dim endDate As Date = CType(dropTarget.Item("endDate"), Date)
            Dim duration As Long = OverrideBlank(dropTarget.Item("duration"), 0)
            Dim workAnyDay As Short = CType(OverrideBlank(dropTarget.Item("workAnyDay"), 0), Short)

            ' A missing key, a task that cannot be found, a task with TaskType 1 and a missing
            ' project all end quietly with an empty response.
            If taskKey = 0 Then Return setResponse()

            Dim task As ASObject = getASObjectFromDataRow(f.GetTaskRow(taskKey), False)
            If task Is Nothing Then Return setResponse()
            If OverrideBlank(task.Item("TaskType"), 0) = 1 Then Return setResponse()

            Dim project As ASObject = getASObjectFromDataRow(f.GetProjectRow(OverrideBlank(task.Item("ProjectKey"), 0)), False)
            If project Is Nothing Then Return setResponse()



            ' Keys "1" to "7" are Sunday to Saturday, matching the DayOfWeek + 1 lookup in
            ' isWorkDay; a value of 1 marks a work day.
            Dim projectWorkDays As New ASObject()
            projectWorkDays.Item(1.ToString) = OverrideBlank(project.Item("WorkSun"), 0)
            projectWorkDays.Item(2.ToString) = OverrideBlank(project.Item("WorkMon"), 0)
            projectWorkDays.Item(3.ToString) = OverrideBlank(project.Item("WorkTue"), 0)
            projectWorkDays.Item(4.ToString) = OverrideBlank(project.Item("WorkWed"), 0)
            projectWorkDays.Item(5.ToString) = OverrideBlank(project.Item("WorkThur"), 0)
            projectWorkDays.Item(6.ToString) = OverrideBlank(project.Item("WorkFri"), 0)
            projectWorkDays.Item(7.ToString) = OverrideBlank(project.Item("WorkSat"), 0)
            Dim blockoutDays As ASObject = GALTEVIO.Framework.TaskUserHour.getBlockoutDays(companyKey, userKey)

            ' if task moved off of a work day find next work date
            If workAnyDay = 0 Then
                ' "start" snaps only the start date, "end" only the end date, and "move" both. Any
                ' other action leaves the dates as dropped.
                Select Case action
                    Case "start"
                        ' Purpose: find next a work day if drop start drop date falls on work day (dragged from pallet)
                        If Not isWorkDay(startDate, projectWorkDays, blockoutDays) Then startDate = findNextWorkDate(startDate, projectWorkDays, blockoutDays)
                    Case "end"
                        ' Purpose: find next a work day if drop end drop date falls on work day (dragged from pallet)
                        If Not isWorkDay(endDate, projectWorkDays, blockoutDays) Then endDate = findNextWorkDate(endDate, projectWorkDays, blockoutDays)
                    Case "move"
                        If Not isWorkDay(startDate, projectWorkDays, blockoutDays) Then startDate = findNextWorkDate(startDate, projectWorkDays, blockoutDays)
                        If Not isWorkDay(endDate, projectWorkDays, blockoutDays) Then endDate = findNextWorkDate(endDate, projectWorkDays, blockoutDays)
                End Select
            End If


            ' start and end are reversed;
            If Date.Compare(startDate, endDate) > 0 Then
                ' When the start is after the end, the start is set to the end, so the task spans
                ' one date.
                startDate = endDate 'start and end dates reversed, use passed in end date for the start date
            End If

            ' DateDiff by year counts calendar-year boundaries crossed, not elapsed time. Example:
            ' Dec 31, 2020 to Jan 1, 2026 counts 6 and is rejected.
            If DateDiff(DateInterval.Year, startDate, endDate) > 5 Then
                appendError("Maximum task length is 5 years", "row", "", "")
                Return setResponse()
            End If


            Dim planStartChanged As Boolean = False
            Dim planCompleteChanged As Boolean = False
            ' A start change is checked first; the finish-side rules run only when the start is
            ' unchanged.
            planStartChanged = (startDate <> task.Item("PlanStart"))
            planCompleteChanged = (endDate <> task.Item("PlanComplete"))

            ' if planStart changed based on project schedule direction reset constraint dates and constraint for the other side of the task
            If planStartChanged = True Then

                ' Forward scheduling: an unconstrained task gets constraint 5 dated at the new
                ' start. Constraints 1 and 5 take the start date and 2, 3 and 4 take the end date.
                ' Other codes are left as they are.
                If OverrideBlank(project.Item("ScheduleDirection"), 1) = 1 Then
                    ' forward
                    ' reset PlanStart constraint to reflect what was just cahaged
                    ' Move/Forward - when task is already constrained make a MSO constraint
                    ' Start Before constraint if not already suppose to be selected

                    Select Case OverrideBlank(task.Item("TaskConstraint"), 0)
                        Case 0
                            ' unconstrained
                            task.Item("TaskConstraint") = CShort(5) 'MSO
                            task.Item("ConstraintDate") = startDate
                        Case 1, 5 ' MSO
                            task.Item("ConstraintDate") = startDate
                        Case 2, 3, 4 ' SO, FOP, FO
                            task.Item("ConstraintDate") = endDate

                    End Select


                Else
                    ' do the opposite for schedule direction = backward
                    ' Move/Backward - when task is already constrained make a MFO constraint
                    ' Start After constraint if not already suppose to be selected

                    Select Case OverrideBlank(task.Item("TaskConstraint"), 0)
                        ' Backward scheduling with a moved start: unconstrained tasks stay
                        ' unconstrained, only the date of an existing constraint is updated.
                        Case 1, 5, 6 ' MSO
                            task.Item("ConstraintDate") = startDate
                        Case 2, 3, 4 ' SO, FOP, FO
                            task.Item("ConstraintDate") = endDate


                    End Select

                End If

            ElseIf planCompleteChanged = True Then
                ' Forward scheduling with only the finish changed: an unconstrained task gets
                ' constraint 2 dated at the new end. The existing-constraint cases use the same
                ' dates as the start-change branch.
                If OverrideBlank(project.Item("ScheduleDirection"), 1) = 1 Then
                    ' forward
                    ' Move/Forward - when task is already constrained make a MFO constraint
                    ' Finsh Before constraint if not already suppose to be selected

                    Select Case OverrideBlank(task.Item("TaskConstraint"), 0)
                        Case 0
                            ' unconstrained
                            task.Item("TaskConstraint") = CShort(2) 'FO
                            task.Item("ConstraintDate") = endDate
                        Case 1, 5 ' MSO
                            task.Item("ConstraintDate") = startDate
                        Case 2, 3, 4 ' SO, FOP, FO
                            task.Item("ConstraintDate") = endDate
                    End Select
                Else
                    ' do the opposite for schedule direction = backward
                    ' for moves when task is already
                    ' constraints when we are backward scheduling
                    ' Move/Forward - when task is already constrained make a SO constaint
                    ' Finsh After constraint if not already suppose to be selected
                    Select Case OverrideBlank(task.Item("TaskConstraint"), 0)
                        ' Backward scheduling with only the finish changed: an unconstrained task
                        ' gets constraint 5 at the new start. Constraints 2 to 4 take the end
                        ' date, and 1 and 5 keep their date.
                        Case 0 ' unconstrained
                            task.Item("TaskConstraint") = CShort(5)
                            task.Item("ConstraintDate") = startDate
                        Case 2, 3, 4
                            task.Item("ConstraintDate") = endDate
                    End Select


                End If

            End If

            task.Item("PlanStart") = startDate
            task.Item("PlanComplete") = endDate
            ' calcDuration receives both dates, the dropped duration and the work-day settings, so
            ' the saved duration matches the snapped dates.
            task.Item("PlanDuration") = calcDuration(startDate, endDate, duration, workAnyDay, projectWorkDays, blockoutDays)
            task.Item("UpdateSchedule") = True

            Dim req As New GALTEVIO.Framework.RemoteObjectRequest(Me.companyKey, Me.userKey)
            req.addParam("task", task)
            req.addParam("returnTaskRow", True)
            req.addParam("application", application)


            Dim updatedTasks As ArrayList
            updatedTasks = New ArrayList()
            ' An empty updatedTasks array is sent along with returnTaskRow so that updateTask
            ' returns the saved row.
            req.addParam("updatedTasks", updatedTasks.ToArray())


            Dim sch As New Schedule()
            Dim updateRsp As ASObject = sch.updateTask(req)
            ' Errors from updateTask are copied into this response under "row" and the task is not
            ' returned.
            If Me.responseErrorsExist(updateRsp) Then
                appendError(Me.getResponseErrorMessage(updateRsp), "row", "", "")
                Return setResponse()
            End If
            data.Item("task") = updateRsp.Item("task")

            Return setResponse()

        End Function

        ''' <summary>
        ''' A day counts as a work day only when its weekday is flagged 1 in projectWorkDays and its
        ''' blockout entry, if any, has no "-1" member. The blockout key is year, month, then a
        ''' two-digit day, for example March 5, 2024 becomes "202435".
        ''' </summary>
        Private Function isWorkDay(dte As Date, projectWorkDays As ASObject, blockoutDays As ASObject) As Boolean
            Dim dateKey As String

            dateKey = dte.Year & dte.Month & IIf(dte.Day < 10, "0" & dte.Day, dte.Day)
            Dim isWork As Boolean = True
            Dim isProjectWork As Boolean = True

            If Not blockoutDays.Item(dateKey) Is Nothing Then
                If blockoutDays.Item(dateKey)("-1") IsNot Nothing Then isWork = False
            End If

            isProjectWork = (projectWorkDays.Item((CInt(dte.DayOfWeek) + 1).ToString()) = 1)

            Return isWork And isProjectWork
        End Function

        ''' <summary>
        ''' The search begins one day away from dte, so the result is never dte itself even when it
        ''' is a work day. direction -1 searches backward, which the finish-date loop in
        ''' validateRecurringTasks uses.
        ''' </summary>
        Private Function findNextWorkDate(dte As Date, projectWorkDays As ASObject, blockoutDays As ASObject, Optional direction As Integer = 1) As Date
            ' Purpose: returns next or prior work day based on project schedule, does not look at task constraint dts or milestone dates
            Dim wrkDte As DateTime = dte.AddDays(direction)

            While Not isWorkDay(wrkDte, projectWorkDays, blockoutDays)
                wrkDte = wrkDte.AddDays(direction)
            End While
            Return wrkDte
        End Function
    End Class
End Namespace
