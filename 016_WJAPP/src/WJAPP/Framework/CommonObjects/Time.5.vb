' Builds the starting record for the time-entry screen. loadTime checks the request and prepares
' some settings while loaded("loaded") reports false. It then fills one time row from the first
' request key present, checked in this order: TaskUserKey, TimeKey, TaskKey, ReviewDeliverableKey,
' then plain defaults. Rows found through TaskUserKey, TimeKey or a plain ProjectKey are kept only
' when their CompanyKey matches the caller's company, and deliverable and project rows must also
' pass a project access check. When a source is missing or rejected, the row falls back to the
' user's default service, rate level and the requested or current work date, and the result goes
' into data under SETTINGS_GROUP.
Imports System.Data
Imports WJAPP.Framework.CommonObjects
Imports GALTEVIO.Framework

Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Framework.CommonObjects
Partial Public Class Time
    Inherits TransactionEntryBase
    Implements IValidation

    Public Function loadTime(ByVal request As ASObject) As ASObject
        ' When initRequest returns False, the response is returned as it stands and no time row is
        ' built.
        If Not initRequest(request, True, False) Then Return response

        Dim settings As New ASObject
        ' The limitedprojectserviceswd customization decides whether a project's
        ' LimitProjectServices value is passed through; without it every branch below writes 0.
        Dim limitedprojectserviceswd As Boolean = False
        If hasCustomization("limitedprojectserviceswd") Then limitedprojectserviceswd = True

        ' This setup runs only when loaded("loaded") reports false, so the settings package, the
        ' default service and the RequireUserTimeDetails session flag are not refreshed on other
        ' calls.
        If Not loaded("loaded") Then
            packageSetup(data, "", "useTime", "RequireCommentsOnTime,UseMilitaryTime,TimerInterval,TimerRounding,ReqProjectOnTime,ReqServiceOnTime,ShowServicesOnGrid,TimeSheetPeriod,UseApprovalComments,RequireApprovalComments,UseRejectComments,RequireRejectComments,ShowRateLevel,UseTimeOnDeliverables,TrackOvertime", SETTINGS_GROUP, "")
            ' The user's default service key and name are also placed on data directly, apart from
            ' the time row built below.
            data("defaultServiceKey") = permissions.user("ServiceKey")
            data("defaultServiceName") = permissions.user("ServiceDescription")
            data("init")("session")("RequireUserTimeDetails") = permissions.user("RequireUserTimeDetails")

        End If
        ' MonthlyCost is set on every call, outside the loaded check, and a blank value becomes 0.
        data("MonthlyCost") = OverrideBlank(permissions.user("MonthlyCost"), 0, "")

        ' timeRow is the single record returned to the client; exactly one branch below fills it,
        ' chosen by the first request key that is present.
        Dim timeRow As New ASObject

        ' Branch 1, an assignment key. Its row from sptTaskUserGet takes priority over every other
        ' key in the request.
        If OverrideBlank(parms("TaskUserKey"), 0, "") > 0 Then
            db.RemoveParameters(False)
            db.AddParameter("@TaskUserKey", parms("TaskUserKey"), 0, 0)
            Dim dr As DataRow = db.ExecuteDataRow("sptTaskUserGet")
            ' db.Populated is checked before dr is read; when nothing is found, the Else below
            ' sets only the user defaults.
            If db.Populated Then
                ' A row from another company is ignored, and only the user's default service and
                ' rate level are filled, plus the work date set after this block.
                If dr("CompanyKey") = companyKey Then
                    timeRow("ProjectKey") = dr("ProjectKey")
                    timeRow("ProjectNumber") = dr("ProjectNumber")
                    timeRow("ProjectName") = dr("ProjectName")
                    timeRow("PlanningProject") = OverrideNull(dr("PlanningProject"), 0)
                    If limitedprojectserviceswd Then
                        timeRow("LimitProjectServices") = OverrideNull(dr("LimitProjectServices"), 0)
                    Else
                        timeRow("LimitProjectServices") = 0
                    End If
                    timeRow("UserKey") = dr("UserKey")
                    ' Deliverable fields are copied only when the assignment points at a review
                    ' deliverable with a key above 0.
                    If OverrideBlank(dr("ReviewDeliverableKey"), 0, "") > 0 Then
                        timeRow("DeliverableKey") = dr("ReviewDeliverableKey")
                        timeRow("ReviewDeliverableKey") = dr("ReviewDeliverableKey")
                        timeRow("DeliverableName") = dr("DeliverableName")
                        timeRow("DeliverableID") = dr("DeliverableID")
                    End If
                    ' NoTimeEntry = 1 appends error -625 against the time row and leaves out the
                    ' task fields. Project, service and rate are still filled.
                    If OverrideNull(dr("NoTimeEntry"), 0) = 1 Then
                        appendError("-625", "row", "", "time")
                    Else
                        ' Task fields are copied only when the procedure's result set has a
                        ' TaskKey column, so a row without task columns still loads.
                        If dr.Table.Columns.Contains("TaskKey") Then
                            timeRow("TaskKey") = dr("TaskKey")
                            timeRow("TaskID") = dr("TaskID")
                            timeRow("TaskName") = dr("TaskName")
                            timeRow("DetailTaskKey") = OverrideNull(dr("DetailTaskKey"), 0)
                            timeRow("ScheduleTask") = OverrideNull(dr("ScheduleTask"), 0)
                        End If
                    End If
                    ' A NULL service on the assignment falls back to the user's default service.
                    If IsDBNull(dr("ServiceKey")) Then
                        timeRow("ServiceKey") = permissions.user("ServiceKey")
                        timeRow("ServiceDescription") = permissions.user("ServiceDescription")
                    Else
                        timeRow("ServiceKey") = dr("ServiceKey")
                        timeRow("ServiceDescription") = dr("ServiceDescription")
                    End If
                    ' RateLevel defaults to 1 when the user has none.
                    timeRow("RateLevel") = OverrideBlank(permissions.user("RateLevel"), 1, "")
                Else
                    timeRow("ServiceKey") = permissions.user("ServiceKey")
                    timeRow("ServiceDescription") = permissions.user("ServiceDescription")
                    timeRow("RateLevel") = OverrideBlank(permissions.user("RateLevel"), 1, "")
                End If
                ' WorkDate takes the requested workDate, or today's date when it is blank.
                timeRow("WorkDate") = OverrideBlank(parms("workDate"), Today, "")
            Else
                timeRow("ServiceKey") = permissions.user("ServiceKey")
                timeRow("ServiceDescription") = permissions.user("ServiceDescription")
                timeRow("RateLevel") = OverrideBlank(permissions.user("RateLevel"), 1, "")
                timeRow("WorkDate") = OverrideBlank(parms("workDate"), Today, "")
            End If

        ElseIf OverrideBlank(parms("TimeKey")).Length > 0 Then
            ' Branch 2, an existing time entry. TimeKey is tested by length, so any non-blank
            ' value leads here.
            db.RemoveParameters(False)
            db.AddParameter("@TimeKey", parms("TimeKey"), 0, 0)

            Dim dr As DataRow = db.ExecuteDataRow("sptTimeGet")
            ' A found row from the caller's company is copied whole, so its saved fields are
            ' returned instead of the user defaults. A missing or foreign row falls back to the
            ' defaults.
            If db.Populated AndAlso OverrideNull(dr("CompanyKey"), 0) = companyKey Then
                timeRow = getASObjectFromDataRow(dr, False)
            Else
                'TimeKey was not found
                timeRow("ServiceKey") = permissions.user("ServiceKey")
                timeRow("ServiceDescription") = permissions.user("ServiceDescription")
                timeRow("RateLevel") = OverrideBlank(permissions.user("RateLevel"), 1, "")
                timeRow("WorkDate") = OverrideBlank(parms("workDate"), Today, "")
            End If
        ElseIf OverrideBlank(parms("TaskKey"), 0, "") > 0 Then
            ' Branch 3, a task key. A Nothing result from GetTaskRow is handled as "task not
            ' found" in the Else.
            Dim dr As DataRow = GetTaskRow(parms("TaskKey"))
            If Not dr Is Nothing Then
                timeRow("ProjectKey") = dr("ProjectKey")
                timeRow("ProjectNumber") = dr("ProjectNumber")
                timeRow("ProjectName") = dr("ProjectName")
                timeRow("PlanningProject") = OverrideNull(dr("PlanningProject"), 0)
                If limitedprojectserviceswd Then
                    timeRow("LimitProjectServices") = OverrideNull(dr("LimitProjectServices"), 0)
                Else
                    timeRow("LimitProjectServices") = 0
                End If
                ' UserKey is the current user here, not a value from the task row.
                timeRow("UserKey") = userKey
                ' The budget task is put on the row only when every gate passes. Without the
                ' timealltasks right, the user must be assigned (ValidUserTask above 0). A task at
                ' 100 percent must also get a key above 0 from ValidTaskPercentComplete. Without
                ' the timetotasksnocompletedpreds right, PredecessorsComplete must be 1. Example:
                ' an assigned user on a 60 percent task with unfinished predecessors and no such
                ' right gets the project but no task.
                If OverrideBlank(dr("BudgetTaskKey"), 0, "") > 0 Then
                    Dim taskUserKey As Long
                    ' Holders of timealltasks skip the assignment check and go straight to the
                    ' completion and predecessor gates in the Else.
                    If Not hasRight("timealltasks", True) Then
                        taskUserKey = ValidUserTask(dr("ProjectKey"), dr("TaskID"), userKey, -1)
                        If taskUserKey > 0 Then
                            ' A task at 100 percent must get a key above 0 from
                            ' ValidTaskPercentComplete, using the requested TaskKey, before the
                            ' predecessor gate is tried.
                            If OverrideBlank(dr("PercComp"), 0, "") = 100 Then
                                taskUserKey = ValidTaskPercentComplete("tTime", 0, "", parms("TaskKey"), userKey, -1)
                                If taskUserKey > 0 Then
                                    If Not hasRight("timetotasksnocompletedpreds", True) Then
                                        If OverrideBlank(dr("PredecessorsComplete"), 0, "") = 1 Then
                                            timeRow("TaskKey") = dr("BudgetTaskKey")
                                            timeRow("TaskID") = dr("BudgetTaskID")
                                            timeRow("TaskName") = dr("BudgetTaskName")
                                        End If
                                    Else
                                        timeRow("TaskKey") = dr("BudgetTaskKey")
                                        timeRow("TaskID") = dr("BudgetTaskID")
                                        timeRow("TaskName") = dr("BudgetTaskName")
                                    End If
                                End If
                            Else
                                If Not hasRight("timetotasksnocompletedpreds", True) Then
                                    If OverrideBlank(dr("PredecessorsComplete"), 0, "") = 1 Then
                                        timeRow("TaskKey") = dr("BudgetTaskKey")
                                        timeRow("TaskID") = dr("BudgetTaskID")
                                        timeRow("TaskName") = dr("BudgetTaskName")
                                    End If
                                Else
                                    timeRow("TaskKey") = dr("BudgetTaskKey")
                                    timeRow("TaskID") = dr("BudgetTaskID")
                                    timeRow("TaskName") = dr("BudgetTaskName")
                                End If
                            End If
                        End If
                    Else
                        If OverrideBlank(dr("PercComp"), 0, "") = 100 Then
                            taskUserKey = ValidTaskPercentComplete("tTime", 0, "", parms("TaskKey"), userKey, -1)
                            If taskUserKey > 0 Then
                                If Not hasRight("timetotasksnocompletedpreds", True) Then
                                    If OverrideBlank(dr("PredecessorsComplete"), 0, "") = 1 Then
                                        timeRow("TaskKey") = dr("BudgetTaskKey")
                                        timeRow("TaskID") = dr("BudgetTaskID")
                                        timeRow("TaskName") = dr("BudgetTaskName")
                                    End If
                                Else
                                    timeRow("TaskKey") = dr("BudgetTaskKey")
                                    timeRow("TaskID") = dr("BudgetTaskID")
                                    timeRow("TaskName") = dr("BudgetTaskName")
                                End If
                            End If
                        Else
                            If Not hasRight("timetotasksnocompletedpreds", True) Then
                                If OverrideBlank(dr("PredecessorsComplete"), 0, "") = 1 Then
                                    timeRow("TaskKey") = dr("BudgetTaskKey")
                                    timeRow("TaskID") = dr("BudgetTaskID")
                                    timeRow("TaskName") = dr("BudgetTaskName")
                                End If
                            Else
                                timeRow("TaskKey") = dr("BudgetTaskKey")
                                timeRow("TaskID") = dr("BudgetTaskID")
                                timeRow("TaskName") = dr("BudgetTaskName")
                            End If
                        End If
                    End If
                End If

                ' ScheduleTask is read only when one of the gates above placed a TaskKey on the
                ' row.
                If timeRow("TaskKey") > 0 Then
                    timeRow("ScheduleTask") = OverrideNull(dr("ScheduleTask"), 0)
                End If
                ' In this branch, service, rate and date come from the user defaults and the
                ' request; no service is read from the task row.
                timeRow("ServiceKey") = permissions.user("ServiceKey")
                timeRow("ServiceDescription") = permissions.user("ServiceDescription")
                timeRow("RateLevel") = OverrideBlank(permissions.user("RateLevel"), 1, "")
                timeRow("WorkDate") = OverrideBlank(parms("workDate"), Today, "")
            Else
                'task not found
                timeRow("ServiceKey") = permissions.user("ServiceKey")
                timeRow("ServiceDescription") = permissions.user("ServiceDescription")
                timeRow("RateLevel") = OverrideBlank(permissions.user("RateLevel"), 1, "")
                timeRow("WorkDate") = OverrideBlank(parms("workDate"), Today, "")
            End If
        ElseIf OverrideBlank(parms("ReviewDeliverableKey"), 0, "") > 0 Then
            ' Branch 4, a review deliverable. The row must exist and the project access check must
            ' pass; otherwise only defaults are set.
            db.RemoveParameters(False)
            db.AddParameter("@ReviewDeliverableKey", parms("ReviewDeliverableKey"), 0, 0)

            Dim dr As DataRow = db.ExecuteDataRow("sptReviewDeliverableGet")
            If Not dr Is Nothing AndAlso checkAccess("tProject", dr("ProjectKey"), "", True, False, True, "") Then
                timeRow("ProjectKey") = dr("ProjectKey")
                timeRow("ProjectNumber") = dr("ProjectNumber")
                timeRow("ProjectName") = dr("ProjectName")
                timeRow("PlanningProject") = OverrideNull(dr("PlanningProject"), 0)
                If limitedprojectserviceswd Then
                    timeRow("LimitProjectServices") = OverrideNull(dr("LimitProjectServices"), 0)
                Else
                    timeRow("LimitProjectServices") = 0
                End If
                timeRow("UserKey") = userKey
                ' DeliverableKey and ReviewDeliverableKey both take the requested key, matching
                ' the deliverable fields set in branch 1.
                timeRow("DeliverableKey") = parms("ReviewDeliverableKey")
                timeRow("ReviewDeliverableKey") = parms("ReviewDeliverableKey")
                timeRow("DeliverableName") = dr("DeliverableName")
                timeRow("DeliverableID") = dr("DeliverableID")
                ' These are the same task gates as in branch 3, except that the percent-complete
                ' check uses the deliverable row's TaskKey instead of a requested TaskKey.
                If OverrideBlank(dr("BudgetTaskKey"), 0, "") > 0 Then
                    Dim taskUserKey As Long
                    If Not hasRight("timealltasks", True) Then
                        taskUserKey = ValidUserTask(dr("ProjectKey"), dr("TaskID"), userKey, -1)
                        If taskUserKey > 0 Then
                            If OverrideBlank(dr("PercComp"), 0, "") = 100 Then
                                taskUserKey = ValidTaskPercentComplete("tTime", 0, "", dr("TaskKey"), userKey, -1)
                                If taskUserKey > 0 Then
                                    If Not hasRight("timetotasksnocompletedpreds", True) Then
                                        If OverrideBlank(dr("PredecessorsComplete"), 0, "") = 1 Then
                                            timeRow("TaskKey") = dr("BudgetTaskKey")
                                            timeRow("TaskID") = dr("BudgetTaskID")
                                            timeRow("TaskName") = dr("BudgetTaskName")
                                        End If
                                    Else
                                        timeRow("TaskKey") = dr("BudgetTaskKey")
                                        timeRow("TaskID") = dr("BudgetTaskID")
                                        timeRow("TaskName") = dr("BudgetTaskName")
                                    End If
                                End If
                            Else
                                If Not hasRight("timetotasksnocompletedpreds", True) Then
                                    If OverrideBlank(dr("PredecessorsComplete"), 0, "") = 1 Then
                                        timeRow("TaskKey") = dr("BudgetTaskKey")
                                        timeRow("TaskID") = dr("BudgetTaskID")
                                        timeRow("TaskName") = dr("BudgetTaskName")
                                    End If
                                Else
                                    timeRow("TaskKey") = dr("BudgetTaskKey")
                                    timeRow("TaskID") = dr("BudgetTaskID")
                                    timeRow("TaskName") = dr("BudgetTaskName")
                                End If
                            End If
                        End If
                    Else
                        If OverrideBlank(dr("PercComp"), 0, "") = 100 Then
                            taskUserKey = ValidTaskPercentComplete("tTime", 0, "", dr("TaskKey"), userKey, -1)
                            If taskUserKey > 0 Then
                                If Not hasRight("timetotasksnocompletedpreds", True) Then
                                    If OverrideBlank(dr("PredecessorsComplete"), 0, "") = 1 Then
                                        timeRow("TaskKey") = dr("BudgetTaskKey")
                                        timeRow("TaskID") = dr("BudgetTaskID")
                                        timeRow("TaskName") = dr("BudgetTaskName")
                                    End If
                                Else
                                    timeRow("TaskKey") = dr("BudgetTaskKey")
                                    timeRow("TaskID") = dr("BudgetTaskID")
                                    timeRow("TaskName") = dr("BudgetTaskName")
                                End If
                            End If
                        Else
                            If Not hasRight("timetotasksnocompletedpreds", True) Then
                                If OverrideBlank(dr("PredecessorsComplete"), 0, "") = 1 Then
                                    timeRow("TaskKey") = dr("BudgetTaskKey")
                                    timeRow("TaskID") = dr("BudgetTaskID")
                                    timeRow("TaskName") = dr("BudgetTaskName")
                                End If
                            Else
                                timeRow("TaskKey") = dr("BudgetTaskKey")
                                timeRow("TaskID") = dr("BudgetTaskID")
                                timeRow("TaskName") = dr("BudgetTaskName")
                            End If
                        End If
                    End If
                End If

                If timeRow("TaskKey") > 0 Then
                    timeRow("ScheduleTask") = OverrideNull(dr("ScheduleTask"), 0)
                End If
                ' As in branch 3, service, rate and date come from the user defaults and the
                ' request, not from the deliverable row.
                timeRow("ServiceKey") = permissions.user("ServiceKey")
                timeRow("ServiceDescription") = permissions.user("ServiceDescription")
                timeRow("RateLevel") = OverrideBlank(permissions.user("RateLevel"), 1, "")
                timeRow("WorkDate") = OverrideBlank(parms("workDate"), Today, "")
            Else
                'deliverable not found
                timeRow("ServiceKey") = permissions.user("ServiceKey")
                timeRow("ServiceDescription") = permissions.user("ServiceDescription")
                timeRow("RateLevel") = OverrideBlank(permissions.user("RateLevel"), 1, "")
                timeRow("WorkDate") = OverrideBlank(parms("workDate"), Today, "")
            End If
        Else
            ' Fallback when no specific key is given: the row starts from user defaults, and
            ' unlike the other branches MonthlyCost is also placed on the row itself.
            timeRow("ServiceKey") = permissions.user("ServiceKey")
            timeRow("ServiceDescription") = permissions.user("ServiceDescription")
            timeRow("RateLevel") = OverrideBlank(permissions.user("RateLevel"), 1, "")
            timeRow("WorkDate") = OverrideBlank(parms("workDate"), Today, "")
            timeRow("MonthlyCost") = OverrideBlank(permissions.user("MonthlyCost"), 0, "")
            ' An optional ProjectKey prefills the project only when it belongs to the caller's
            ' company and passes checkAccess. PlanningProject is not set in this path.
            If OverrideBlank(parms("ProjectKey"), 0, "") > 0 Then
                Dim dr As DataRow = GetProjectRow(parms("ProjectKey"))

                If Not dr Is Nothing Then
                    If OverrideNull(dr("CompanyKey"), 0) = companyKey AndAlso checkAccess("tProject", parms("ProjectKey"), "", True, False, True, "") Then
                        timeRow("ProjectKey") = parms("ProjectKey")
                        timeRow("ProjectNumber") = dr("ProjectNumber")
                        timeRow("ProjectName") = dr("ProjectName")
                        If limitedprojectserviceswd Then
                            timeRow("LimitProjectServices") = OverrideNull(dr("LimitProjectServices"), 0)
                        Else
                            timeRow("LimitProjectServices") = 0
                        End If
                    End If
                End If

            End If
        End If
        ' DetailOptions supplies DetailTaskKey only when no earlier branch set a nonzero one, so a
        ' value from a task assignment or a saved time entry is kept. The And here evaluates both
        ' sides.
        If Not IsNothing(parms("DetailOptions")) And OverrideBlank(timeRow("DetailTaskKey"), 0, "") = 0 Then
            timeRow("DetailTaskKey") = OverrideBlank(parms("DetailOptions")("DetailTaskKey"), 0, "")
        End If

        ' The finished row is stored in data under SETTINGS_GROUP, the same key passed to
        ' packageSetup above, before setResponse builds the reply.
        data(SETTINGS_GROUP) = timeRow

        Return setResponse()
    End Function


End Class
End Namespace
