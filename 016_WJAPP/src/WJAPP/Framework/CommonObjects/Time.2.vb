' Handles server-side saving of time entries for the Time class. updateTimeEntry takes a batch of
' inserted, updated and deleted time lines from the request, rebuilds them through
' processUpdateList into a LocalDM, and passes them to a new Time instance's updateData. Errors
' returned by that save are matched back to the caller's rows by TimeKey. When the first submitted
' line carries a TaskComplete flag, the flag is removed from the row, and after a save with no
' errors the task is marked complete through sptTaskSetComplete, with further steps if the task
' then reads 100 percent. The private helpers read weekly hour thresholds, the company's first day
' of the week, and a user's locked days, and every database call shares the data object d, so each
' call clears d's parameters first.
Imports GALTEVIO.Framework
Imports WJAPI
Imports GALTEVIO.Util
Imports GALTEVIO.Framework.Util
Imports WJAPP.Framework.CommonObjects
Imports System.Web
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Framework.CommonObjects
    Partial Public Class Time
        Inherits GALTEVIO.Framework.TransactionEntryBase
        Implements GALTEVIO.Framework.IValidation

        ''' <summary>
        ''' Returns an ASObject with hasLessThanRequired and minHoursPerWeek. The flag is set only
        ''' when the user's RequireMinHoursPerWeek preference is 1 and the summed TotalHours of the
        ''' time sheet's daily rows is below MinHoursPerWeek. For example, four days of 8 hours
        ''' total 32, which against a minimum of 40 sets the flag. If no daily totals come back, the
        ''' flag stays False, but minHoursPerWeek is still returned.
        ''' </summary>
        Private Function getWeeklyHoursThreshold(ByVal timeSheetKey As Object, ByVal timeUserKey As Object) As ASObject
            ' get the company preference for minimum Hours and if required
            ' get the number of hours worked by the user this week to make sure they are > than the minimum hours
            d.RemoveParameters()
            d.AddParameter("@UserKey", timeUserKey)
            Dim userPrefs As ASObject = getASObjectFromDataRow(d.ExecuteDataRow("sptUserPreferenceGet"))

            Dim hasLessThanRequired As Boolean = False

            Dim dailyTotals As Array
            Dim dailyTotal As ASObject
            Dim thresholds As New ASObject()
            ' Clear the @UserKey parameter so that only @TimeSheetKey reaches
            ' sptTimeGetDailyTotals.
            d.RemoveParameters()
            d.AddParameter("@TimeSheetKey", timeSheetKey)
            dailyTotals = getArrayFromDataTable(d.ExecuteDataTable("sptTimeGetDailyTotals"))

            If Not dailyTotals Is Nothing Then
                Dim weekTotalActual As Decimal = 0.0#
                Dim weekTotalHours As Decimal = 0.0#
                For Each dailyTotal In dailyTotals
                    weekTotalActual = weekTotalActual + dailyTotal("ActualHours")
                    ' Only TotalHours feeds the threshold check below.
                    weekTotalHours = weekTotalHours + dailyTotal("TotalHours")
                Next
                If OverrideBlank(userPrefs("RequireMinHoursPerWeek"), 0, "") = 1 Then

                    ' The comparison is strict, so a week exactly at the minimum is not flagged.
                    If Convert.ToDouble(weekTotalHours) < OverrideNull(userPrefs("MinHoursPerWeek"), 0.0#, 2) Then
                        hasLessThanRequired = True

                    End If
                End If
            End If
            thresholds("hasLessThanRequired") = hasLessThanRequired
            thresholds("minHoursPerWeek") = OverrideNull(userPrefs("MinHoursPerWeek"), 0.0#, 2)
            Return thresholds
        End Function

        ''' <summary>
        ''' Maps the company's StartTimeOn option to a DayOfWeek. A value of 0 stays 0 (Sunday), and
        ''' any other value n becomes n - 1, so 2 gives Monday. A result above 6 wraps by 7, so 8
        ''' gives Sunday. Without a time option row, the week starts on Monday.
        ''' </summary>
        Private Function getFirstDayOfWeek() As System.DayOfWeek
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            Dim row As DataRow = d.ExecuteDataRow("sptTimeOptionGet")
            If Not row Is Nothing Then
                Dim dayOfWeekNumber As Integer = If(OverrideNull(row("StartTimeOn"), 1) = 0, 0, OverrideNull(row("StartTimeOn"), 1) - 1)
                ' Only one wrap is applied, so stored values up to 14 land within 0 to 6.
                If dayOfWeekNumber > 6 Then
                    dayOfWeekNumber = dayOfWeekNumber - 7
                End If
                Return CType(dayOfWeekNumber, DayOfWeek)
            Else
                Return DayOfWeek.Monday
            End If
        End Function

        ''' <summary>
        ''' Returns a Hashtable whose keys are the Ticks strings of every day covered by the user's
        ''' locked time sheet ranges between startDate and endDate, each mapped to True. When
        ''' allowOverlap is True, no lookup is made and the table is empty, so no day counts as
        ''' locked.
        ''' </summary>
        Private Function getLockedDays(ByVal allowOverlap As Boolean, ByVal timeUserKey As Long, ByVal startDate As DateTime, ByVal endDate As DateTime) As Hashtable
            If (allowOverlap) Then
                'if all overlay allowed return empty hash table
                Return New Hashtable
            End If

            d.RemoveParameters()
            d.AddParameter("@UserKey", timeUserKey)
            d.AddParameter("@StartDate", startDate)
            d.AddParameter("@EndDate", endDate)

            Dim lockedDates = getArrayFromDataTable(d.ExecuteDataTable("sptTimeSheetGetLockedDates"))

            Dim LockedDaysHash As New Hashtable


            For Each lockedDate As ASObject In lockedDates
                Dim lockStartDate = CType(lockedDate("StartDate"), DateTime)
                Dim lockEndDate = CType(lockedDate("EndDate"), DateTime)
                ' Ranges are inclusive: a range ending two days after it starts gives daysDiff 2
                ' and three keys, for counters 0, 1 and 2.
                Dim daysDiff As Integer = DateDiff(DateInterval.Day, lockStartDate, lockEndDate)

                For daysCounter = 0 To daysDiff
                    Dim lockedAddDate = lockStartDate.AddDays(daysCounter)
                    ' Keys come from the full Ticks, so a lookup only matches if its DateTime has
                    ' the same time of day as the stored StartDate.
                    LockedDaysHash(lockedAddDate.Ticks.ToString()) = True
                Next
            Next

            Return LockedDaysHash
        End Function
        '###############################################################################################################
        Public Function updateTimeEntry(ByVal request As ASObject) As ASObject
            ' When initRequest returns False, the existing response is returned at once and
            ' nothing is saved.
            If Not initRequest(request) Then Return response
            ' A missing or zero UserKey parameter means the entry is for the current user.
            Dim timeUserKey As Long = OverrideBlank(parms("UserKey"), 0, "")
            If timeUserKey = 0 Then timeUserKey = userKey
            Dim dm As New GALTEVIO.Framework.DataManager(parms("lines"))
            Dim completeStatus As Integer = 0
            Dim completeDate As DateTime = Me.Today
            Dim taskKey As Long = 0
            Dim projectKey As Long = 0
            Dim serviceKey As Long = 0
            Dim detailTaskKey As Long = 0
            Dim taskUserKey As Long = 0
            Dim deliverableKey As Long = 0
            Dim insertedComplete As Boolean = False

            ' Task, project and service keys are read from the first inserted row. The updated
            ' block below runs afterwards, so when both lists have rows, the first updated row's
            ' keys replace them.
            If dm.insertedItems.Length > 0 Then
                projectKey = OverrideBlank(dm.insertedItems(0)("ProjectKey"), 0, "")
                taskKey = OverrideBlank(dm.insertedItems(0)("TaskKey"), 0, "")
                detailTaskKey = OverrideBlank(dm.insertedItems(0)("DetailTaskKey"), 0, "")
                taskUserKey = OverrideBlank(dm.insertedItems(0)("TaskUserKey"), 0, "")
                serviceKey = OverrideBlank(dm.insertedItems(0)("ServiceKey"), 0, "")
                deliverableKey = OverrideBlank(dm.insertedItems(0)("DeliverableKey"), 0, "")
                ' TaskComplete is cleared on the row, so the time line is saved without it and
                ' completion is handled separately after the save. insertedComplete records that
                ' the flag came from an inserted row.
                If OverrideBlank(dm.insertedItems(0)("TaskComplete"), 0, "") = 1 Then
                    dm.insertedItems(0)("TaskComplete") = 0
                    completeStatus = 1
                    insertedComplete = True
                End If
            End If
            If dm.updatedItems.Length > 0 Then
                projectKey = OverrideBlank(dm.updatedItems(0)("ProjectKey"), 0, "")
                taskKey = OverrideBlank(dm.updatedItems(0)("TaskKey"), 0, "")
                detailTaskKey = OverrideBlank(dm.updatedItems(0)("DetailTaskKey"), 0, "")
                taskUserKey = OverrideBlank(dm.updatedItems(0)("TaskUserKey"), 0, "")
                serviceKey = OverrideBlank(dm.updatedItems(0)("ServiceKey"), 0, "")
                deliverableKey = OverrideBlank(dm.updatedItems(0)("DeliverableKey"), 0, "")
                If OverrideBlank(dm.updatedItems(0)("TaskComplete"), 0, "") = 1 Then
                    dm.updatedItems(0)("TaskComplete") = 0
                    completeStatus = 1
                End If
            End If
            ' getTaskCompleteDate receives whichever of the first inserted and first updated rows
            ' exist. When no row had the flag, completeDate stays Me.Today.
            If completeStatus = 1 Then
                If dm.insertedItems.Length > 0 Then
                    If dm.updatedItems.Length > 0 Then
                        completeDate = getTaskCompleteDate(dm.insertedItems(0), dm.updatedItems(0))
                    Else
                        completeDate = getTaskCompleteDate(dm.insertedItems(0), Nothing)
                    End If
                Else
                    If dm.updatedItems.Length > 0 Then
                        completeDate = getTaskCompleteDate(Nothing, dm.updatedItems(0))
                    End If
                End If
            End If

            ' processUpdateList fills dmLocal from each list with its own action. The lines sent
            ' to updateData come from dmLocal unless it ends up with no rows at all.
            Dim dmLocal As New LocalDM()
            processUpdateList(dmLocal, dm.insertedItems, DataAction.INSERT)
            processUpdateList(dmLocal, dm.updatedItems, DataAction.UPDATE)
            processUpdateList(dmLocal, dm.deletedItems, DataAction.DELETE)

            Dim timeEntry As New Time()
            Dim req As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            req.clearParams()
            req.addParam("userKey", timeUserKey)
            req.addParam("forceVerified", True)
            req.addParam("source", setSource())

            ' When dmLocal is empty but the first inserted row carried TaskComplete, or, with no
            ' inserted rows, the first updated row did, the original lists are sent instead with
            ' that row's WorkDate moved to Me.Today. Otherwise the empty dmLocal lists are sent.
            If dmLocal.insertedItems.Count = 0 And dmLocal.updatedItems.Count = 0 And dmLocal.deletedItems.Count = 0 Then
                'if original DM passed in contained a row and the row had task complete set to true
                'set the roll the dm without the updates back in with workDate updated to new date.

                If dm.insertedItems.Length > 0 Then
                    'set original data manager as the data if original dm insertedItems passed in contained a row and the row had task complete set to true
                    If insertedComplete Then
                        dm.insertedItems(0)("WorkDate") = Me.Today
                        req.addParamDM("lines", dm.insertedItems, dm.updatedItems, dm.deletedItems)
                    Else
                        req.addParamDM("lines", dmLocal.insertedItems.ToArray(), dmLocal.updatedItems.ToArray(), dmLocal.deletedItems.ToArray())
                    End If
                Else
                    If dm.updatedItems.Length > 0 Then
                        'set original data manager as the data if original dm has updates and the row had task complete set to true
                        If completeStatus = 1 Then
                            dm.updatedItems(0)("WorkDate") = Me.Today
                            req.addParamDM("lines", dm.insertedItems, dm.updatedItems, dm.deletedItems)
                        Else
                            req.addParamDM("lines", dmLocal.insertedItems.ToArray(), dmLocal.updatedItems.ToArray(), dmLocal.deletedItems.ToArray())
                        End If
                    Else
                        req.addParamDM("lines", dmLocal.insertedItems.ToArray(), dmLocal.updatedItems.ToArray(), dmLocal.deletedItems.ToArray())
                    End If
                End If
            Else
                req.addParamDM("lines", dmLocal.insertedItems.ToArray(), dmLocal.updatedItems.ToArray(), dmLocal.deletedItems.ToArray())

            End If
            'perform the update

            Dim res As ASObject = timeEntry.updateData(req)

            ' Each error's rowIndex holds a TimeKey, which is matched case-insensitively against
            ' the local rows: inserted rows first, then updated, then deleted. The message is
            ' attached with the matching row's DMSet and RowIndex. A later list is searched only
            ' when no earlier list matched, but every match within a list gets the message.
            If responseErrorsExist(res) Then
                Dim errors As ArrayList = res("errors")
                Dim preCheckTimeKey As String = ""
                Dim isErrorAdded As Boolean

                For Each err As ASObject In errors
                    isErrorAdded = False
                    preCheckTimeKey = OverrideBlank(err("rowIndex"))
                    For Each il As ASObject In dmLocal.insertedItems
                        If OverrideBlank(il("TimeKey")).ToLower = preCheckTimeKey.ToLower Then
                            appendError(err("message"), il("DMSet"), il("RowIndex"), "time")
                            isErrorAdded = True
                        End If
                    Next
                    If isErrorAdded = False Then
                        For Each ul As ASObject In dmLocal.updatedItems
                            If OverrideBlank(ul("TimeKey")).ToLower = preCheckTimeKey.ToLower Then
                                appendError(err("message"), ul("DMSet"), ul("RowIndex"), "time")
                                isErrorAdded = True
                            End If
                        Next
                    End If
                    If isErrorAdded = False Then
                        For Each il As ASObject In dmLocal.deletedItems
                            If OverrideBlank(il("TimeKey")).ToLower = preCheckTimeKey.ToLower Then
                                appendError(err("message"), il("DMSet"), il("RowIndex"), "time")
                            End If
                        Next
                    End If
                Next

            End If

            Dim checkTaskKey As Long
            ' A detail task takes precedence over its parent task as the one to complete.
            If detailTaskKey = 0 Then
                checkTaskKey = taskKey
            Else
                checkTaskKey = detailTaskKey
            End If

            ' Completion runs only when a flag was found, the task key is positive, and the save
            ' reported no errors.
            If completeStatus = 1 And checkTaskKey > 0 And Not responseErrorsExist(res) Then
                d.RemoveParameters()
                d.AddParameter("@TaskKey", DBValue(checkTaskKey))
                d.AddParameter("@UserKey", timeUserKey)
                d.AddParameter("@CompleteDate", DBDateValue((completeDate)))
                d.AddParameter("@ServiceKey", DBValue(serviceKey))
                ' The output parameters are declared, but their values are not read afterwards.
                d.AddParameter("@ProjectKey", SqlDbType.Int, ParameterDirection.Output)
                d.AddParameter("@PercComp", SqlDbType.Int, ParameterDirection.Output)
                d.ExecNonQuery("sptTaskSetComplete")
                Dim completedTask As New Task
                ' With a task user key, the status is set on that assignment directly; otherwise
                ' it is looked up from the task and the time user.
                If OverrideBlank(taskUserKey, 0) > 0 Then
                    completedTask.SetDefaultStatusForCompletedTaskUser(taskUserKey)
                Else
                    completedTask.SetDefaultStatusForCompletedTaskUserByTaskKey(checkTaskKey, timeUserKey)
                End If
                'do complete processing
                Dim projectNumber As String = ""
                If projectKey > 0 Then
                    projectNumber = project.GetProjectNumber(projectKey)
                End If

                Dim taskID As String = ""
                Dim taskName As String = ""
                Dim IsComplete As Boolean = False
                ' The follow-up steps depend on the task row read after sptTaskSetComplete. Only a
                ' PercComp of exactly 100 counts, and a missing row leaves IsComplete False.
                Dim taskRow As DataRow = project.GetTaskRow(checkTaskKey)
                If Not IsNothing(taskRow) Then
                    taskID = OverrideNull(taskRow("TaskID"), "")
                    taskName = OverrideNull(taskRow("TaskName"), "")
                    If taskRow("PercComp") = 100 Then
                        IsComplete = True
                    End If
                End If


                If IsComplete Then
                    ' These calls pass the session's userKey rather than timeUserKey, even when
                    ' time is entered for another user.
                    GALTEVIO.Framework.ActivityBase.copyRecurringTaskToDos(userKey, projectKey, checkTaskKey)

                    project.LogEvent(companyKey, userKey, "Project", OverrideBlank(projectKey, 0, ""), "Task Completed", OverrideBlank(projectKey, 0, ""), "Task " & taskID & "-" & taskName & " was marked completed", OverrideBlank(projectNumber))

                    project.RescheduleProject(projectKey, userKey, automationList)

                    Dim sendNotifications As New Task
                    sendNotifications.userKey = userKey
                    sendNotifications.companyKey = companyKey
                    sendNotifications.SendTaskChangeNotifications(checkTaskKey, companyKey, userKey)
                End If
            End If
            ' keyMap is taken from the save result whether or not errors were found.
            response("keyMap") = res("keyMap")
            Return setResponse()
        End Function
    End Class

End Namespace
