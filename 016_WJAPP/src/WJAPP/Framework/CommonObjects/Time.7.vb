' Validates and saves one time-entry row received as an ASObject. updateLine finds the owning
' timesheet. It uses the given key, or looks one up by user and work date. If the work date falls
' outside the sheet's range, it finds the sheet again, and it records lock errors through
' checkTimesheetLocks. After checking project, service and task rules, it inserts or updates the
' entry depending on the length of TimeKey. It then either completes the task, with project
' follow-up, or records the task's actual start. Errors are appended against the row's TimeKey,
' and that key (or the new GUID) is returned so results can be matched to rows.
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Framework.CommonObjects
Partial Public Class Time
    Inherits TransactionEntryBase
    Implements IValidation

    ''' <summary>
    ''' Appends the row errors for a billed, posted, unregistered, paid or approved timesheet.
    ''' </summary>
    Private Sub checkTimesheetLocks(ByVal timesheetDR As DataRow, ByVal item As ASObject, ByVal timeKey As String)
        ' Each check appends on its own and none returns early, so one sheet can collect several
        ' codes: a sheet that is both billed and paid yields -300 and -308.
        If u.OverrideNull(timesheetDR("Billed"), 0) = 1 Then appendError("-300", "row", timeKey, "time")
        If u.OverrideNull(timesheetDR("WipPost"), 0) = 1 Then appendError("-301", "row", timeKey, "time")
        ' VB's And does not short-circuit, so CanBypassActiveCheck runs even for registered users.
        ' The -302 error is raised only when the user is unregistered and the bypass is not
        ' allowed.
        If timesheetDR("RegisteredUser") = 0 And Not CanBypassActiveCheck(u.OverrideBlank(item("APIBypassCode"))) Then appendError("-302", "row", timeKey, "time")
        If timesheetDR("Paid") = 1 Then appendError("-308", "row", timeKey, "time")

        WJAPP.API.APIBase.writeToFileLog("customization enabled APIByPasscode: ")

        ' Per the comment below, status 4 is an approved sheet. Editing it needs the
        ' accteditanytime right, otherwise -402 is added.
        If timesheetDR("Status") = 4 Then
            'Timesheet is approved
            Dim rights As New GALTEVIO.Framework.Functions
            If Not hasRight("accteditanytime", 1) Then
                appendError("-402", "row", timeKey, "time")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the incoming TimeKey on any validation failure, the new GUID after an insert, the
    ''' same key after an update, and an empty string when an exception is caught. The caller passes
    ''' 0 for a timesheet user or key it does not know. Both are local copies that the item's own
    ''' values can replace.
    ''' </summary>
    Private Function updateLine(
        item As ASObject,
        timeSheetUserKey As Long,
        timeSheetKey As Long,
        source As String
        ) As String

        Try

            WJAPP.API.APIBase.writeToFileLog("")
            WJAPP.API.APIBase.writeToFileLog("updateline START ++++++++++ ")
            Dim timeKey As String = u.OverrideBlank(item("TimeKey"))
            WJAPP.API.APIBase.writeToFileLog("timekey:" & timeKey.ToString)

            ' An item UserKey above zero must match the caller's timesheet user when one was
            ' given. For example, caller 12 and item 15 stop the row with -401, while caller 0 and
            ' item 15 make 15 the timesheet user.
            If (u.OverrideBlank(item("UserKey"), 0, "") > 0) Then
                If (u.OverrideBlank(item("UserKey"), 0, "") <> timeSheetUserKey) And timeSheetUserKey > 0 Then
                    appendError("-401", "row", timeKey, "time")
                    Return timeKey
                End If
                timeSheetUserKey = u.OverrideBlank(item("UserKey"), 0, "")
            End If

            ' Same rule for the sheet itself: an item TimeSheetKey that conflicts with a non-zero
            ' caller key gives -401, otherwise the item's key is used.
            If (u.OverrideBlank(item("TimeSheetKey"), 0, "")) > 0 Then
                If (u.OverrideBlank(item("TimeSheetKey"), 0, "") <> timeSheetKey) And timeSheetKey > 0 Then
                    appendError("-401", "row", timeKey, "time")
                    Return timeKey
                End If
                timeSheetKey = u.OverrideBlank(item("TimeSheetKey"), 0, "")

            End If
            ' Removes the "Z" suffix so the date is taken as written rather than as UTC. The
            ' cleaned text is stored back into item because later parameters read item("WorkDate")
            ' again.
            item("WorkDate") = Replace(item("WorkDate"), "Z", "")
            Dim workDate As DateTime = item("WorkDate")

            'get timesheet key if it is missing
            If timeSheetKey = 0 Then
                ' With no key from caller or item, sptTimeSheetGetByDate resolves the sheet from
                ' company, user and work date. Per the comments below, it may also create the
                ' sheet. An output key of 0 gives -400 and a negative return value gives -401. A
                ' resolved key is handed back through data("NewTimeSheetKey").
                WJAPP.API.APIBase.writeToFileLog("timesheetkey 0 - get timesheetkey")
                db.RemoveParameters()
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@UserKey", timeSheetUserKey)
                db.AddParameter("@Date", SqlDbType.SmallDateTime, 16, u.DBValue(item("WorkDate")))
                db.AddParameter("@TimeSheetKey", SqlDbType.Int, ParameterDirection.Output)
                db.ExecNonQuery("sptTimeSheetGetByDate")
                timeSheetKey = u.OverrideNull(db.GetParameterValue("@TimeSheetKey"), 0)
                WJAPP.API.APIBase.writeToFileLog("timesheetkey is: " & timeSheetKey.ToString)
                If timeSheetKey = 0 Then
                    'could not create timesheet
                    appendError("-400", "row", timeKey, "time")
                    Return timeKey
                End If
                If db.ReturnValue < 0 Then
                    'error inserting timesheet
                    appendError("-401", "row", timeKey, "time")
                    Return timeKey
                End If
                data("NewTimeSheetKey") = timeSheetKey
            End If

            db.RemoveParameters()
            db.AddParameter("@TimeSheetKey", timeSheetKey)
            ' The sheet row supplies the owner, overwriting any user key from the caller or item,
            ' along with the lock flags and the date range checked next.
            Dim timesheetDR As DataRow = db.ExecuteDataRow("sptTimeSheetGet")
            timeSheetUserKey = timesheetDR("UserKey")
            WJAPP.API.APIBase.writeToFileLog("timesheetuserkey is: " & timeSheetUserKey.ToString)
            checkTimesheetLocks(timesheetDR, item, timeKey)

            ' A work date outside the loaded sheet's StartDate to EndDate range means the entry
            ' belongs to a different sheet. The sheet is therefore resolved again by date and
            ' reloaded, with the same -400 and -401 outcomes.
            If workDate < timesheetDR("StartDate") Or workDate > timesheetDR("EndDate") Then
                db.RemoveParameters()
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@UserKey", timeSheetUserKey)
                db.AddParameter("@Date", SqlDbType.SmallDateTime, 16, u.DBValue(item("WorkDate")))
                db.AddParameter("@TimeSheetKey", SqlDbType.Int, ParameterDirection.Output)
                db.ExecNonQuery("sptTimeSheetGetByDate")
                timeSheetKey = u.OverrideNull(db.GetParameterValue("@TimeSheetKey"), 0)
                If timeSheetKey = 0 Then
                    'could not create timesheet
                    appendError("-400", "row", timeKey, "time")
                    Return timeKey
                End If
                If db.ReturnValue < 0 Then
                    'error inserting timesheet
                    appendError("-401", "row", timeKey, "time")
                    Return timeKey
                End If
                db.RemoveParameters()
                db.AddParameter("@TimeSheetKey", timeSheetKey)
                timesheetDR = db.ExecuteDataRow("sptTimeSheetGet")
                ' The new sheet's locks are checked only when the first sheet raised no errors. If
                ' the first sheet was locked, its errors stand and the row stops just below.
                If Not errorsExist Then checkTimesheetLocks(timesheetDR, item, timeKey)
            End If

            ' Any error recorded so far sets response("timesheetError") and skips all saving for
            ' this row.
            If errorsExist Then
                response("timesheetError") = True
                Return timeKey
            End If

            Dim projectKey As Long = u.OverrideBlank(item("ProjectKey"), 0, "")
            ' budgetTaskKey is used only at the end, as the task for the start-date update when
            ' taskKey is 0.
            Dim budgetTaskKey As Long = u.OverrideBlank(item("BudgetTaskKey"), u.OverrideBlank(item("TaskKey"), 0, ""), "")
            Dim taskKey As Long = u.OverrideBlank(item("TaskKey"), 0, "")
            Dim detailTaskKey As Long = u.OverrideBlank(item("DetailTaskKey"), 0, "")
            Dim deliverableKey As Long = u.OverrideBlank(item("DeliverableKey"), 0, "")
            Dim activityKey As Long = u.OverrideBlank(item("ActivityKey"), 0, "")
            Dim serviceKey As Long = u.OverrideBlank(item("ServiceKey"), 0, "")
            Dim actualHours As Double = u.OverrideBlank(item("ActualHours"), 0, "", 3)
            ' Comments are trimmed and cut to 2000 characters, so a 2,500-character note keeps its
            ' first 2,000.
            Dim comments As String = Left(Trim(u.OverrideBlank(item("Comments"))), 2000)
            Dim errorMsg As String = ""
            Dim limitProjectServices As Int16 = u.OverrideBlank(item("LimitProjectServices"), 0, "")
            Dim timeStart As String = u.OverrideBlank(item("StartTime"))
            Dim timeEnd As String = u.OverrideBlank(item("EndTime"))
            ' With the limitedprojectserviceswd customization and LimitProjectServices at 1, the
            ' service must be valid for the project. A result of 0 or below stops the row with
            ' -1009.
            If hasCustomization("limitedprojectserviceswd") And limitProjectServices = 1 Then
                Dim validServiceKey As Long = projects.validProjectService(projectKey, serviceKey)
                If validServiceKey <= 0 Then
                    appendError("-1009", "row", timeKey, "time")
                    Return timeKey
                End If
            End If
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", timeSheetUserKey)
            db.AddParameter("@TimeSheetKey", timeSheetKey)
            db.AddParameter("@ProjectKey", u.DBValue(projectKey, 0))
            db.AddParameter("@TaskKey", u.DBValue(taskKey, 0))
            ' A negative return value from spValidateTimeEntry is passed through unchanged as the
            ' row's error code.
            db.ExecNonQuery("spValidateTimeEntry")

            If db.ReturnValue < 0 Then
                appendError(db.ReturnValue, "row", timeKey, "time")
                WJAPP.API.APIBase.writeToFileLog("invalid time entry: " & db.ReturnValue.ToString)
                Return timeKey
            Else
                db.RemoveParameters()
                db.AddParameter("@Entity", "tTime")
                db.AddParameter("@EntityKey", DBNull.Value)
                ' A TimeKey shorter than five characters, such as "" or "0", stands for an entry
                ' with no GUID yet. Longer keys are converted to a GUID so the percent-complete
                ' check can identify the existing entry.
                If timeKey.Length < 5 Then
                    db.AddParameter("@EntityGUID", SqlDbType.UniqueIdentifier, DBNull.Value)
                Else
                    db.AddParameter("@EntityGUID", SqlDbType.UniqueIdentifier, u.cGUID(timeKey))
                End If
                db.AddParameter("@NewProjectKey", u.DBValue(projectKey, 0))
                db.AddParameter("@NewTaskID", DBNull.Value)
                db.AddParameter("@NewTaskKey", u.DBValue(taskKey, 0))
                db.AddParameter("@UserKey", timeSheetUserKey)
                db.AddParameter("@TrackBudget", 0)
                db.ExecNonQuery("spTaskValidatePercComp")
                ' Only return values below -1 fail here, and they are shifted down by 800: -2
                ' becomes -802, while -1 and above continue.
                If db.ReturnValue < -1 Then
                    Dim err As Long = db.ReturnValue
                    err = err - 800
                    WJAPP.API.APIBase.writeToFileLog("A task on the time entry is 100% complete.")
                    appendError(err, "row", timeKey, "time")
                    Return timeKey
                End If

                If taskKey > 0 Then
                    'check if a user can charge time to a task that does not have completed predecessors
                    Dim drTask As DataRow = projects.GetTaskRow(taskKey)
                    ' Time on a scheduled task whose predecessors are not all complete needs the
                    ' timetotasksnocompletedpreds right, otherwise -1008 is added.
                    If Not hasRight("timetotasksnocompletedpreds", 1) And u.OverrideBlank(drTask("ScheduleTask"), 0, "") = 1 And u.OverrideBlank(drTask("PredecessorsComplete"), 0, "") = 0 Then
                        WJAPP.API.APIBase.writeToFileLog("User cannot charge time to a task that do not have completed predecessors.")
                        appendError("-1008", "row", timeKey, "time")
                        Return timeKey
                    End If
                End If

                If timeKey.Length < 5 Then
                    'new time, only insert when hours or comments exist
                    If actualHours <> 0 Or actualHours = 0 And comments.Length > 0 Then
                        db.RemoveParameters()
                        db.AddParameter("@TimeSheetKey", timeSheetKey)
                        db.AddParameter("@UserKey", timeSheetUserKey)
                        db.AddParameter("@ProjectKey", u.DBValue(projectKey, 0))
                        db.AddParameter("@TaskKey", u.DBValue(taskKey, 0))
                        db.AddParameter("@ServiceKey", u.DBValue(serviceKey, 0))
                        db.AddParameter("@WorkDate", SqlDbType.SmallDateTime, 16, u.DBValue(item("WorkDate")))
                        db.AddParameter("@StartTime", SqlDbType.SmallDateTime, 16, u.DBDateValue(timeStart, False))
                        db.AddParameter("@EndTime", SqlDbType.SmallDateTime, 16, u.DBDateValue(timeEnd, False))
                        db.AddParameterDec("@ActualHours", actualHours)
                        db.AddParameterDec("@PauseHours", u.DBValue(u.OverrideBlank(item("PauseHours"), 0, "", 3), 0))
                        db.AddParameter("@Comments", u.DBValue(comments))
                        db.AddParameter("@RateLevel", u.OverrideBlank(item("RateLevel"), 1, ""), 0, 0)
                        db.AddParameter("@DetailTaskKey", u.DBValue(detailTaskKey, 0))
                        db.AddParameter("@Verified", IIf(u.OverrideBlank(parms("forceVerified"), True, ""), 1, u.OverrideBlank(item("Verified"), 1, "")), 0, 0)
                        db.AddParameter("@Source", source, 0, 0)
                        ' @CheckTimeActive is sent as 0 only when the bypass is allowed. Otherwise
                        ' the parameter is left out of the call.
                        If CanBypassActiveCheck(u.OverrideBlank(item("APIBypassCode"))) Then
                            db.AddParameter("@CheckTimeActive", 0)
                        End If
                        db.AddParameter("@DeliverableKey", u.DBValue(deliverableKey, 0))
                        db.AddParameter("@ActivityKey", u.DBValue(activityKey, 0))
                        db.AddParameter("@TimeKey", SqlDbType.UniqueIdentifier, ParameterDirection.Output)
                        db.AddParameter("@Overtime", u.OverrideBlank(item("Overtime"), 0, ""), 0, 0)
                        db.ExecNonQuery("sptTimeInsert")
                        If db.ReturnValue < 0 Then
                            appendError(db.ReturnValue.ToString, "row", timeKey, "time")
                            WJAPP.API.APIBase.writeToFileLog("could not insert time after calling sptTimeInsert : " & db.ReturnValue.ToString)
                            Return timeKey
                        End If
                        ' The output GUID replaces the short key, so the caller gets the saved
                        ' entry's key back, and tardiness is then set for that entry.
                        timeKey = u.cGUID(db.GetParameterValue("@TimeKey"))
                        'Update Tardiness - DE15410
                        Call setTimeEntryTardiness(timeKey)
                    End If
                Else
                    ' Existing entries go through sptTimeUpdateGrid. Unlike the insert, start and
                    ' end times use DBValue rather than DBDateValue, RateLevel is read with 0
                    ' instead of 1 as its alternative, and MobileUpdate is set to 1.
                    db.RemoveParameters()
                    db.AddParameter("@TimeSheetKey", timeSheetKey)
                    db.AddParameter("@TimeKey", SqlDbType.UniqueIdentifier, u.cGUID(timeKey))
                    db.AddParameter("@UserKey", timeSheetUserKey)
                    db.AddParameter("@ProjectKey", u.DBValue(projectKey, 0))
                    db.AddParameter("@TaskKey", u.DBValue(taskKey, 0))
                    db.AddParameter("@ServiceKey", u.DBValue(serviceKey, 0))
                    db.AddParameter("@WorkDate", SqlDbType.SmallDateTime, 16, u.DBValue(item("WorkDate")))
                    db.AddParameter("@StartTime", SqlDbType.SmallDateTime, 16, u.DBValue(timeStart))
                    db.AddParameter("@EndTime", SqlDbType.SmallDateTime, 16, u.DBValue(timeEnd))
                    db.AddParameterDec("@ActualHours", actualHours)
                    db.AddParameterDec("@PauseHours", u.DBValue(u.OverrideBlank(item("PauseHours"), 0, "", 3), 0))
                    db.AddParameter("@Comments", u.DBValue(comments))
                    db.AddParameter("@RateLevel", u.DBValue(u.OverrideBlank(item("RateLevel"), 0, "")), 0, 0)
                    db.AddParameter("@Verified", IIf(u.OverrideBlank(parms("forceVerified"), True, ""), 1, u.OverrideBlank(item("Verified"), 1, "")), 0, 0)
                    db.AddParameter("@MobileUpdate", 1, 0, 0)
                    db.AddParameter("@Source", source, 0, 0)
                    db.AddParameter("@DeliverableKey", u.DBValue(deliverableKey, 0))
                    db.AddParameter("@ActivityKey", u.DBValue(activityKey, 0))
                    db.AddParameter("@Overtime", u.OverrideBlank(item("Overtime"), 0, ""), 0, 0)
                    db.ExecNonQuery("sptTimeUpdateGrid")
                    If db.ReturnValue < 0 Then
                        appendError(db.ReturnValue.ToString, "row", timeKey, "time")
                        WJAPP.API.APIBase.writeToFileLog("could not update time after calling sptTimeUpdateGrid : " & db.ReturnValue.ToString)
                        Return timeKey
                    End If
                End If

                Dim taskKeyUsed As Long
                ' A non-zero detail task takes precedence over the main task for completion.
                If detailTaskKey = 0 Then
                    taskKeyUsed = taskKey
                Else
                    taskKeyUsed = detailTaskKey
                End If

                ' TaskComplete = 1 with a task present completes the task as of the work date.
                ' Every other case records the task's actual start date instead.
                If u.OverrideBlank(item("TaskComplete"), 0, "") = 1 And taskKeyUsed > 0 Then
                    db.RemoveParameters()
                    db.AddParameter("@TaskKey", u.DBValue(taskKeyUsed, 0))
                    db.AddParameter("@UserKey", timeSheetUserKey)
                    db.AddParameter("@CompleteDate", u.DBDateValue(item("WorkDate")))
                    db.AddParameter("@ServiceKey", u.DBValue(serviceKey, 0))
                    db.AddParameter("@ProjectKey", SqlDbType.Int, ParameterDirection.Output)
                    db.AddParameter("@PercComp", SqlDbType.Int, ParameterDirection.Output)
                    db.ExecNonQuery("sptTaskSetComplete")

                    Dim task As New Task
                    ' With a TaskUserKey, that assignment gets the default completed status
                    ' directly. Otherwise the assignment is located by task and timesheet user.
                    If u.OverrideBlank(item("TaskUserKey"), 0, "") > 0 Then
                        task.SetDefaultStatusForCompletedTaskUser(item("TaskUserKey"))
                    Else
                        task.SetDefaultStatusForCompletedTaskUserByTaskKey(taskKeyUsed, timeSheetUserKey)
                    End If

                    Dim projNumber As String = ""
                    If projectKey > 0 Then
                        projNumber = projects.GetProjectNumber(projectKey)
                    End If

                    'If task was completed, update the Project with tModifyDate etc!
                    Dim taskNumber As String = ""
                    Dim taskName As String = ""
                    Dim pComp As Boolean = False
                    ' The task row is read after sptTaskSetComplete, so PercComp reflects this
                    ' completion. The recurring to-do copy, event log, reschedule and
                    ' notifications run only when the task as a whole reached 100.
                    Dim drTask As DataRow = projects.GetTaskRow(taskKeyUsed)
                    If Not IsNothing(drTask) Then
                        taskNumber = u.OverrideNull(drTask("TaskID"), "")
                        taskName = u.OverrideNull(drTask("TaskName"), "")
                        If drTask("PercComp") = 100 Then pComp = True
                    End If

                    If pComp Then
                        'Copy the recurring task if the project is recurring
                        ActivityBase.copyRecurringTaskToDos(userKey, projectKey, taskKeyUsed)

                        'DE14100 - Task completed
                        projects.LogEvent(companyKey, userKey, "Project", u.OverrideBlank(projectKey, 0, ""), "Task Completed", u.OverrideBlank(projectKey, 0, ""), "Task " & taskNumber & "-" & taskName & " was marked completed", u.OverrideBlank(projNumber), "", 0)
                        ' The rescheduling and notifications below act as the signed-in userKey,
                        ' not the timesheet user.
                        projects.RescheduleProject(projectKey, userKey, automationList, False)

                        'DE14198 - Changes to the date do not trigger an Automation notification
                        Dim task2 As New Task
                        task2.userKey = userKey
                        task2.companyKey = companyKey
                        task2.SendTaskChangeNotifications(taskKeyUsed, companyKey, userKey)
                    End If
                Else
                    db.RemoveParameters()
                    ' When the entry carries no task, the budget task stands in for the start-date
                    ' update.
                    If taskKey = 0 Then
                        db.AddParameter("@TaskKey", u.DBValue(budgetTaskKey, 0))
                    Else
                        db.AddParameter("@TaskKey", u.DBValue(taskKey, 0))
                    End If
                    db.AddParameter("@UserKey", timeSheetUserKey)
                    db.AddParameter("@ActStart", SqlDbType.SmallDateTime, 16, u.DBDateValue(item("WorkDate")))
                    db.AddParameter("@TaskUserKey", u.OverrideBlank(item("TaskUserKey"), 0, ""), 0, 0)
                    db.ExecNonQuery("sptTaskUpdateStartDate")

                    ' The project schedule is refreshed after the start date changes.
                    WJAPP.Modules.Projects.Schedule.scheduleUpdatedRTN(companyKey, userKey, projectKey, "")
                End If

            End If

            WJAPP.API.APIBase.writeToFileLog("updateline END ++++++++++ ")

            Return timeKey

        Catch ex As Exception
            ' Exceptions are recorded without a row key, and an empty string comes back instead of
            ' the TimeKey.
            appendError(ex.Message, "row")
            Return ""
        End Try

    End Function

    Private Function CanBypassActiveCheck(bypassCode As String) As Boolean
        Dim rights As New GALTEVIO.Framework.Rights(userKey, companyKey, True)
        If rights.hasCustomization("apiInactiveTimeAdd") Then
            If bypassCode = "AllowTimeAddToInactiveUser" Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

End Class
End Namespace
