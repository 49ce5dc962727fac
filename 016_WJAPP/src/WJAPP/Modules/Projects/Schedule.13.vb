Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports WJAPP.Controls

Namespace WJAPP.Modules.Projects

    Partial Public Class Schedule
        Inherits GALTEVIO.Framework.TransactionEntryBase
        Implements GALTEVIO.Framework.IValidation

#Region " Project Scheduling Update "

        ''' <summary>
        ''' Saves each task in the batch, then reschedules every project touched, once per project.
        ''' An empty batch returns True at once, so no reschedule runs and no status flag is set in
        ''' the response.
        ''' </summary>
        Private Function updateMultipleScheduleTasks(ByVal tasks As System.Array) As Boolean

            If tasks.Length = 0 Then Return True

            Dim taskKey As Long
            Dim projectKey As Long
            Dim showOnCalendar As Integer
            Dim planStart As String
            Dim planComplete As String
            Dim eventStart As String
            Dim eventEnd As String
            Dim ascallback As Boolean = False
            Dim pStatus As Boolean = False
            Dim rescheduleProjects As New ASObject
            Dim tz As Long = 35

            ' Used when timeZoneIndex is null. The same zone index is sent with every task in the
            ' batch.
            tz = OverrideNull(timeZoneIndex, 35)  'EST

            Dim oTask As Object

            For Each oTask In tasks
                taskKey = oTask("TaskKey")
                projectKey = GALTEVIO.Framework.OverrideBlank(oTask("ProjectKey"), 0, "")
                showOnCalendar = GALTEVIO.Framework.OverrideBlank(oTask("ShowOnCalendar"), 0, "")
                planStart = GALTEVIO.Framework.OverrideBlank(oTask("PlanStart"), "")
                planComplete = GALTEVIO.Framework.OverrideBlank(oTask("PlanComplete"), "")
                eventStart = GALTEVIO.Framework.OverrideBlank(oTask("EventStart"), "")
                eventEnd = GALTEVIO.Framework.OverrideBlank(oTask("EventEnd"), "")

                ' Keyed by the project key as a string, so several tasks from the same project
                ' queue only one reschedule. A blank ProjectKey becomes 0 and queues project "0".
                rescheduleProjects(projectKey.ToString) = True

                If showOnCalendar = 1 Then

                    ' A calendar event needs both ends. If either is blank, both are cleared and
                    ' the task is saved as not shown on the calendar. The event parameters below
                    ' are then sent as null.
                    If Len(eventStart) = 0 Or Len(eventEnd) = 0 Then
                        eventStart = ""
                        eventEnd = ""
                        showOnCalendar = 0
                    End If

                End If

                ' Plan dates are rewritten to MM/dd/yyyy before saving. Blank dates stay blank.
                If planStart.Length > 0 Then planStart = GALTEVIO.Framework.ShortDate(planStart, "MM/dd/yyyy")
                If planComplete.Length > 0 Then planComplete = GALTEVIO.Framework.ShortDate(planComplete, "MM/dd/yyyy")

                ' The db object is shared across tasks and calls, so parameters from the previous
                ' command must be cleared first.
                db.RemoveParameters(False)
                db.AddParameter("@TaskKey", GALTEVIO.Framework.OverrideBlank(oTask("TaskKey"), 0, ""), 0, 0)
                db.AddParameter("@ProjectKey", projectKey, 0, 0)
                db.AddParameter("@TaskID", GALTEVIO.Framework.DBValue((GALTEVIO.Framework.OverrideBlank(oTask("TaskID").Trim, ""))), 0, 0)
                db.AddParameter("@TaskName", GALTEVIO.Framework.OverrideBlank(oTask("TaskName"), ""), 0, 0)
                db.AddParameter("@Description", GALTEVIO.Framework.DBValue((GALTEVIO.Framework.OverrideBlank(oTask("Description"), ""))), 0, 0)
                ' A blank TaskType is saved as 2, ScheduleTask as 1 and TaskStatus as 1. Most
                ' other flags and keys default to 0.
                db.AddParameter("@TaskType", GALTEVIO.Framework.OverrideBlank(oTask("TaskType"), 2, ""), 0, 0)
                db.AddParameter("@SummaryTaskKey", GALTEVIO.Framework.OverrideBlank(oTask("SummaryTaskKey"), 0, ""), 0, 0)
                db.AddParameter("@BudgetTaskKey", GALTEVIO.Framework.OverrideBlank(oTask("BudgetTaskKey"), 0, ""), 0, 0)
                ' Money fields default to 0.0. The trailing 2 is passed through to OverrideBlank
                ' unchanged.
                db.AddParameter("@HourlyRate", GALTEVIO.Framework.OverrideBlank(oTask("HourlyRate"), 0.0R, "", 2), 0, 0)
                db.AddParameter("@Markup", GALTEVIO.Framework.OverrideBlank(oTask("Markup"), 0.0R, "", 2), 0, 0)
                db.AddParameter("@IOCommission", GALTEVIO.Framework.OverrideBlank(oTask("IOCommission"), 0.0R, "", 2), 0, 0)
                db.AddParameter("@BCCommission", GALTEVIO.Framework.OverrideBlank(oTask("BCCommission"), 0.0R, "", 2), 0, 0)
                db.AddParameter("@ShowDescOnEst", GALTEVIO.Framework.OverrideBlank(oTask("ShowDescOnEst"), 0, ""), 0, 0)
                db.AddParameter("@ServiceKey", GALTEVIO.Framework.DBValue(oTask("ServiceKey"), 0), 0, 0)
                db.AddParameter("@Taxable", GALTEVIO.Framework.OverrideBlank(oTask("Taxable"), 0, ""), 0, 0)
                db.AddParameter("@Taxable2", GALTEVIO.Framework.OverrideBlank(oTask("Taxable2"), 0, ""), 0, 0)
                db.AddParameter("@WorkTypeKey", GALTEVIO.Framework.DBValue(oTask("WorkTypeKey"), 0), 0, 0)
                db.AddParameter("@BaseStart", GALTEVIO.Framework.DBValue((GALTEVIO.Framework.OverrideBlank(oTask("BaseStart"), ""))), 0, 0)
                db.AddParameter("@BaseComplete", GALTEVIO.Framework.DBValue((GALTEVIO.Framework.OverrideBlank(oTask("BaseComplete"), ""))), 0, 0)
                db.AddParameter("@PlanStart", GALTEVIO.Framework.DBValue((planStart)), 0, 0)
                db.AddParameter("@PlanComplete", GALTEVIO.Framework.DBValue((planComplete)), 0, 0)
                db.AddParameter("@PlanDuration", GALTEVIO.Framework.OverrideBlank(oTask("PlanDuration"), 0, ""), 0, 0)
                db.AddParameter("@ActStart", GALTEVIO.Framework.DBValue((GALTEVIO.Framework.OverrideBlank(oTask("ActStart"), ""))), 0, 0)
                db.AddParameter("@ActComplete", GALTEVIO.Framework.DBValue((GALTEVIO.Framework.OverrideBlank(oTask("ActComplete"), ""))), 0, 0)
                db.AddParameter("@PercComp", GALTEVIO.Framework.OverrideBlank(oTask("PercComp"), 0, ""), 0, 0)
                db.AddParameter("@TaskConstraint", GALTEVIO.Framework.OverrideBlank(oTask("TaskConstraint"), 0, ""), 0, 0)
                db.AddParameter("@Comments", GALTEVIO.Framework.DBValue((GALTEVIO.Framework.OverrideBlank(oTask("Comments"), ""))), 0, 0)
                db.AddParameter("@ScheduleTask", GALTEVIO.Framework.OverrideBlank(oTask("ScheduleTask"), 1, ""), 0, 0)
                db.AddParameter("@TrackBudget", GALTEVIO.Framework.OverrideBlank(oTask("TrackBudget"), 0, ""), 0, 0)
                db.AddParameter("@MoneyTask", GALTEVIO.Framework.OverrideBlank(oTask("MoneyTask"), 0, ""), 0, 0)
                db.AddParameter("@HideFromClient", GALTEVIO.Framework.OverrideBlank(oTask("HideFromClient"), 0, ""), 0, 0)
                db.AddParameter("@AllowAnyone", GALTEVIO.Framework.OverrideBlank(oTask("AllowAnyone"), 0, ""), 0, 0)
                db.AddParameter("@MasterTaskKey", GALTEVIO.Framework.DBValue((GALTEVIO.Framework.OverrideBlank(oTask("MasterTaskKey"), 0, ""))), 0, 0)
                db.AddParameter("@ConstraintDate", GALTEVIO.Framework.DBValue((GALTEVIO.Framework.OverrideBlank(oTask("ConstraintDate"), ""))), 0, 0)
                db.AddParameter("@WorkAnyDay", GALTEVIO.Framework.DBBoolValue(oTask("WorkAnyDay")), 0, 0)
                db.AddParameter("@PercCompSeparate", GALTEVIO.Framework.OverrideBlank(oTask("PercCompSeparate"), 0, ""), 0, 0)
                db.AddParameter("@ProjectOrder", GALTEVIO.Framework.OverrideBlank(oTask("ProjectOrder"), 0, ""), 0, 0)
                db.AddParameter("@DisplayOrder", GALTEVIO.Framework.OverrideBlank(oTask("DisplayOrder"), 0, ""), 0, 0)
                db.AddParameter("@TaskLevel", GALTEVIO.Framework.OverrideBlank(oTask("TaskLevel"), 0, ""), 0, 0)
                db.AddParameter("@TaskAssignmentTypeKey", GALTEVIO.Framework.DBValue((GALTEVIO.Framework.OverrideBlank(oTask("TaskAssignmentTypeKey"), 0, ""))), 0, 0)
                db.AddParameter("@TaskPriorityKey", GALTEVIO.Framework.OverrideBlank(oTask("TaskPriorityKey"), 0, ""), 0, 0)
                db.AddParameter("@ShowOnCalendar", showOnCalendar, 0, 0)
                If showOnCalendar = 1 Then
                    ' Event times are sent as SmallDateTime, so the database stores them to the
                    ' minute.
                    db.AddParameter("@EventStart", SqlDbType.SmallDateTime, 16, GALTEVIO.Framework.DBValue((eventStart)), 0, 0)
                    db.AddParameter("@EventEnd", SqlDbType.SmallDateTime, 16, GALTEVIO.Framework.DBValue((eventEnd)), 0, 0)
                Else
                    db.AddParameter("@EventStart", SqlDbType.SmallDateTime, 16, DBNull.Value, 0, 0)
                    db.AddParameter("@EventEnd", SqlDbType.SmallDateTime, 16, DBNull.Value, 0, 0)
                End If
                db.AddParameter("@TimeZoneIndex", SqlDbType.Int, 16, tz, 0, 0)
                db.AddParameter("@DueBy", GALTEVIO.Framework.DBValue((GALTEVIO.Framework.OverrideBlank(oTask("DueBy"), ""))), 0, 0)
                db.AddParameter("@ReviewedByTraffic", GALTEVIO.Framework.OverrideBlank(oTask("ReviewedByTraffic"), 0, ""), 0, 0)
                db.AddParameter("@UserKey", userKey, 0, 0)
                db.AddParameter("@PredecessorsComplete", GALTEVIO.Framework.OverrideBlank(oTask("PredecessorsComplete"), 0, ""), 0, 0)
                db.AddParameter("@TaskStatus", GALTEVIO.Framework.OverrideBlank(oTask("TaskStatus"), 1, ""), 0, 0)
                db.AddParameter("@ScheduleNote", GALTEVIO.Framework.OverrideBlank(oTask("ScheduleNote"), ""), 0, 0)
                db.AddParameter("@FromTaskKey", GALTEVIO.Framework.OverrideBlank(oTask("FromTaskKey"), 0, ""), 0, 0)
                db.AddParameter("@TimelineSegmentKey", GALTEVIO.Framework.OverrideBlank(oTask("TimelineSegmentKey"), 0, ""), 0, 0)
                db.AddParameter("@ConstraintDayOfTheWeek", GALTEVIO.Framework.OverrideBlank(oTask("ConstraintDayOfTheWeek"), 0, ""), 0, 0)
                db.AddParameter("@ExcludeFromStatus", GALTEVIO.Framework.OverrideBlank(oTask("ExcludeFromStatus"), 0, ""), 0, 0)
                db.AddParameter("@TimelineSegmentDisplayName", GALTEVIO.Framework.DBValue((GALTEVIO.Framework.OverrideBlank(oTask("TimelineSegmentDisplayName"), ""))), 0, 0)
                db.AddParameter("@AllowAllocatedHours", GALTEVIO.Framework.DBBoolValue(oTask("AllowAllocatedHours")), 0, 0)
                db.AddParameter("@TCProjectStatusKey", GALTEVIO.Framework.OverrideBlank(oTask("TCProjectStatusKey"), 0, ""), 0, 0)
                db.AddParameter("@HideFromDeliverable", GALTEVIO.Framework.OverrideBlank(oTask("HideFromDeliverable"), 0, ""), 0, 0)
                db.ExecNonQuery("spScheduleTaskUpdate")

                ' Copies recurring to-dos and logs completion only when this task is at 100 and
                ' the project's percent complete is below 100. Blank values count as 0.
                If GALTEVIO.Framework.OverrideBlank(oTask("PercComp"), System.Convert.ToInt64(0), "") = 100 And GALTEVIO.Framework.OverrideBlank(oTask("ProjectPercComp"), System.Convert.ToInt64(0), "") < 100 Then
                    ActivityBase.copyRecurringTaskToDos(userKey, projectKey, taskKey)
                    eventlogBase.LogEvent(companyKey, userKey, "Project", projectKey, "Task Completed", projectKey, "Task " & oTask("TaskID") & "-" & oTask("TaskName") & " was marked completed", oTask("ProjectNumber"), "", 0)
                End If

                ' Update Actuals esp for Project Templates
                If GALTEVIO.Framework.OverrideBlank(oTask("UpdateActuals")).Length > 0 Then
                    ' The UpdateActuals text is passed as the source for the actuals update. This
                    ' runs only when that text is non-blank.
                    db.RemoveParameters(False)
                    db.AddParameter("@TaskKey", GALTEVIO.Framework.OverrideBlank(oTask("TaskKey"), 0, ""), 0, 0)
                    db.AddParameter("@Source", oTask("UpdateActuals"), 0, 0)
                    db.ExecNonQuery("sptTaskUserUpdateActuals")
                End If

                ' Any task carrying a status key sets the project status and turns on
                ' updateProjectStatus in the response. The flag stays on for the rest of the
                ' batch.
                If GALTEVIO.Framework.OverrideBlank(oTask("TCProjectStatusKey"), 0, "") > 0 Then
                    If pStatus = False Then pStatus = True
                    db.RemoveParameters(False)
                    db.AddParameter("@UserKey", userKey, 0, 0)
                    db.AddParameter("@ProjectKey", projectKey, 0, 0)
                    db.AddParameter("@ProjectStatusKey", GALTEVIO.Framework.OverrideBlank(oTask("TCProjectStatusKey"), 0, ""), 0, 0)
                    db.ExecNonQuery("sptProjectUpdateStatus")
                End If
            Next

            Dim de As DictionaryEntry

            ' Rescheduling waits until every task is written, so each project is recalculated
            ' against all of its saved changes. API calls skip it entirely.
            For Each de In rescheduleProjects
                If _forAPI = False Then scheduleUpdatedRTN(companyKey, userKey, GALTEVIO.Framework.OverrideBlank(de.Key, 0, ""), "")
            Next

            response("updateProjectStatus") = pStatus

        End Function

        ''' <summary>
        ''' Adds a link between a task and its predecessor. The link type is always FS, and a blank
        ''' lag becomes 0. The new key is read from db.ReturnValue after the insert.
        ''' </summary>
        Private Function insertPred(ByVal item As ASObject) As Long

            db.RemoveParameters(False)
            db.AddParameter("@TaskKey", item("TaskKey"), 0, 0)
            db.AddParameter("@PredecessorKey", item("PredecessorKey"), 0, 0)
            db.AddParameter("@Type", "FS", 0, 0)
            db.AddParameter("@Lag", GALTEVIO.Framework.OverrideBlank(item("Lag"), 0, ""), 0, 0)
            db.AddIdentity("@oIdentity")
            db.ExecNonQuery("sptTaskPredecessorInsert")

            Dim taskPredecessorKey As Long
            taskPredecessorKey = db.ReturnValue

            ' The project to reschedule comes from the request's projectKey, not from the item, so
            ' every item in a call must belong to that project.
            runProjectReschedule(parms("projectKey"), 0)

            Return taskPredecessorKey

        End Function

        ''' <summary>
        ''' Changes an existing predecessor link. Type and Lag are passed exactly as given, with no
        ''' defaults, unlike the insert.
        ''' </summary>
        Private Function updatePred(ByVal item As ASObject) As Long

            db.RemoveParameters(False)
            db.AddParameter("@TaskPredecessorKey", item("TaskPredecessorKey"), 0, 0)
            db.AddParameter("@TaskKey", item("TaskKey"), 0, 0)
            db.AddParameter("@PredecessorKey", item("PredecessorKey"), 0, 0)
            db.AddParameter("@Type", item("Type"), 0, 0)
            db.AddParameter("@Lag", item("Lag"), 0, 0)
            db.ExecNonQuery("sptTaskPredecessorUpdate")

            ' Reschedules the request's projectKey, the same as after an insert.
            runProjectReschedule(parms("projectKey"), 0)

        End Function

#End Region

    End Class

End Namespace
