' Saves schedule edits for tasks and task predecessor links through stored procedures on the
' shared db helper. updateMultipleScheduleTasks loops over task records, rebuilding the full
' parameter set for each one and running spScheduleTaskUpdate, then optional follow-up procedures
' for completion, actuals and project status. It gathers each task's project key and, after the
' loop, calls scheduleUpdatedRTN once per distinct project. insertPred and updatePred write one
' predecessor row each and then reschedule the project named in parms("projectKey"). Every
' database call first clears db's parameter list, because all of these methods share that one
' helper.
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
        ''' Each element of tasks is read by field name, like a dictionary. The result is always
        ''' True, and a non-empty call also sets response("updateProjectStatus").
        ''' </summary>
        Private Function updateMultipleScheduleTasks(ByVal tasks As System.Array) As Boolean

            ' An empty array returns before the loop, so response("updateProjectStatus") is not
            ' written in that case.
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
            ' Keyed by the project key as a string, so duplicates collapse: three tasks in project
            ' 7 and one in project 9 give two entries and two reschedule calls after the loop.
            Dim rescheduleProjects As New ASObject
            Dim tz As Long = 35

            ' Falls back to 35 when timeZoneIndex is null, and the same value is sent with every
            ' task in the batch.
            tz = OverrideNull(timeZoneIndex, 35)  'EST

            Dim oTask As Object

            For Each oTask In tasks
                taskKey = oTask("TaskKey")
                ' A blank ProjectKey becomes 0, and "0" is still added to rescheduleProjects.
                projectKey = u.OverrideBlank(oTask("ProjectKey"), 0, "")
                showOnCalendar = u.OverrideBlank(oTask("ShowOnCalendar"), 0, "")
                planStart = u.OverrideBlank(oTask("PlanStart"), "")
                planComplete = u.OverrideBlank(oTask("PlanComplete"), "")
                eventStart = u.OverrideBlank(oTask("EventStart"), "")
                eventEnd = u.OverrideBlank(oTask("EventEnd"), "")

                rescheduleProjects(projectKey.ToString) = True

                ' Calendar display needs both bounds. For example, ShowOnCalendar 1 with
                ' EventStart set but EventEnd blank becomes 0, and both event parameters are then
                ' sent as DBNull.
                If showOnCalendar = 1 Then

                    If Len(eventStart) = 0 Or Len(eventEnd) = 0 Then
                        eventStart = ""
                        eventEnd = ""
                        showOnCalendar = 0
                    End If

                End If

                ' Plan dates are reformatted to MM/dd/yyyy only when present. Empty strings pass
                ' through unchanged to DBValue.
                If planStart.Length > 0 Then planStart = u.ShortDate(planStart, "MM/dd/yyyy")
                If planComplete.Length > 0 Then planComplete = u.ShortDate(planComplete, "MM/dd/yyyy")

                ' Clears the previous task's parameters. Without this, each iteration would add a
                ' second copy of every parameter to the shared helper.
                db.RemoveParameters(False)
                db.AddParameter("@TaskKey", u.OverrideBlank(oTask("TaskKey"), 0, ""), 0, 0)
                db.AddParameter("@ProjectKey", projectKey, 0, 0)
                db.AddParameter("@TaskID", u.DBValue((u.OverrideBlank(oTask("TaskID").Trim, ""))), 0, 0)
                db.AddParameter("@TaskName", u.OverrideBlank(oTask("TaskName"), ""), 0, 0)
                db.AddParameter("@Description", u.DBValue((u.OverrideBlank(oTask("Description"), ""))), 0, 0)
                ' Most numeric fields default to 0 when blank. TaskType defaults to 2, while
                ' ScheduleTask and TaskStatus further down default to 1.
                db.AddParameter("@TaskType", u.OverrideBlank(oTask("TaskType"), 2, ""), 0, 0)
                db.AddParameter("@SummaryTaskKey", u.OverrideBlank(oTask("SummaryTaskKey"), 0, ""), 0, 0)
                db.AddParameter("@BudgetTaskKey", u.OverrideBlank(oTask("BudgetTaskKey"), 0, ""), 0, 0)
                db.AddParameter("@HourlyRate", u.OverrideBlank(oTask("HourlyRate"), 0.0R, "", 2), 0, 0)
                db.AddParameter("@Markup", u.OverrideBlank(oTask("Markup"), 0.0R, "", 2), 0, 0)
                db.AddParameter("@IOCommission", u.OverrideBlank(oTask("IOCommission"), 0.0R, "", 2), 0, 0)
                db.AddParameter("@BCCommission", u.OverrideBlank(oTask("BCCommission"), 0.0R, "", 2), 0, 0)
                db.AddParameter("@ShowDescOnEst", u.OverrideBlank(oTask("ShowDescOnEst"), 0, ""), 0, 0)
                db.AddParameter("@ServiceKey", u.DBValue(oTask("ServiceKey"), 0), 0, 0)
                db.AddParameter("@Taxable", u.OverrideBlank(oTask("Taxable"), 0, ""), 0, 0)
                db.AddParameter("@Taxable2", u.OverrideBlank(oTask("Taxable2"), 0, ""), 0, 0)
                db.AddParameter("@WorkTypeKey", u.DBValue(oTask("WorkTypeKey"), 0), 0, 0)
                db.AddParameter("@BaseStart", u.DBValue((u.OverrideBlank(oTask("BaseStart"), ""))), 0, 0)
                db.AddParameter("@BaseComplete", u.DBValue((u.OverrideBlank(oTask("BaseComplete"), ""))), 0, 0)
                db.AddParameter("@PlanStart", u.DBValue((planStart)), 0, 0)
                db.AddParameter("@PlanComplete", u.DBValue((planComplete)), 0, 0)
                db.AddParameter("@PlanDuration", u.OverrideBlank(oTask("PlanDuration"), 0, ""), 0, 0)
                db.AddParameter("@ActStart", u.DBValue((u.OverrideBlank(oTask("ActStart"), ""))), 0, 0)
                db.AddParameter("@ActComplete", u.DBValue((u.OverrideBlank(oTask("ActComplete"), ""))), 0, 0)
                db.AddParameter("@PercComp", u.OverrideBlank(oTask("PercComp"), 0, ""), 0, 0)
                db.AddParameter("@TaskConstraint", u.OverrideBlank(oTask("TaskConstraint"), 0, ""), 0, 0)
                db.AddParameter("@Comments", u.DBValue((u.OverrideBlank(oTask("Comments"), ""))), 0, 0)
                db.AddParameter("@ScheduleTask", u.OverrideBlank(oTask("ScheduleTask"), 1, ""), 0, 0)
                db.AddParameter("@TrackBudget", u.OverrideBlank(oTask("TrackBudget"), 0, ""), 0, 0)
                db.AddParameter("@MoneyTask", u.OverrideBlank(oTask("MoneyTask"), 0, ""), 0, 0)
                db.AddParameter("@HideFromClient", u.OverrideBlank(oTask("HideFromClient"), 0, ""), 0, 0)
                db.AddParameter("@AllowAnyone", u.OverrideBlank(oTask("AllowAnyone"), 0, ""), 0, 0)
                db.AddParameter("@MasterTaskKey", u.DBValue((u.OverrideBlank(oTask("MasterTaskKey"), 0, ""))), 0, 0)
                db.AddParameter("@ConstraintDate", u.DBValue((u.OverrideBlank(oTask("ConstraintDate"), ""))), 0, 0)
                db.AddParameter("@WorkAnyDay", u.DBBoolValue(oTask("WorkAnyDay")), 0, 0)
                db.AddParameter("@PercCompSeparate", u.OverrideBlank(oTask("PercCompSeparate"), 0, ""), 0, 0)
                db.AddParameter("@ProjectOrder", u.OverrideBlank(oTask("ProjectOrder"), 0, ""), 0, 0)
                db.AddParameter("@DisplayOrder", u.OverrideBlank(oTask("DisplayOrder"), 0, ""), 0, 0)
                db.AddParameter("@TaskLevel", u.OverrideBlank(oTask("TaskLevel"), 0, ""), 0, 0)
                db.AddParameter("@TaskAssignmentTypeKey", u.DBValue((u.OverrideBlank(oTask("TaskAssignmentTypeKey"), 0, ""))), 0, 0)
                db.AddParameter("@TaskPriorityKey", u.OverrideBlank(oTask("TaskPriorityKey"), 0, ""), 0, 0)
                db.AddParameter("@ShowOnCalendar", showOnCalendar, 0, 0)
                ' Both branches declare SmallDateTime with size 16, so the procedure gets the same
                ' parameter type whether real dates or nulls are sent.
                If showOnCalendar = 1 Then
                    db.AddParameter("@EventStart", SqlDbType.SmallDateTime, 16, u.DBValue((eventStart)), 0, 0)
                    db.AddParameter("@EventEnd", SqlDbType.SmallDateTime, 16, u.DBValue((eventEnd)), 0, 0)
                Else
                    db.AddParameter("@EventStart", SqlDbType.SmallDateTime, 16, DBNull.Value, 0, 0)
                    db.AddParameter("@EventEnd", SqlDbType.SmallDateTime, 16, DBNull.Value, 0, 0)
                End If
                ' Sent explicitly as Int with the batch-wide time zone resolved before the loop.
                db.AddParameter("@TimeZoneIndex", SqlDbType.Int, 16, tz, 0, 0)
                db.AddParameter("@DueBy", u.DBValue((u.OverrideBlank(oTask("DueBy"), ""))), 0, 0)
                db.AddParameter("@ReviewedByTraffic", u.OverrideBlank(oTask("ReviewedByTraffic"), 0, ""), 0, 0)
                db.AddParameter("@UserKey", userKey, 0, 0)
                db.AddParameter("@PredecessorsComplete", u.OverrideBlank(oTask("PredecessorsComplete"), 0, ""), 0, 0)
                db.AddParameter("@TaskStatus", u.OverrideBlank(oTask("TaskStatus"), 1, ""), 0, 0)
                db.AddParameter("@ScheduleNote", u.OverrideBlank(oTask("ScheduleNote"), ""), 0, 0)
                db.AddParameter("@FromTaskKey", u.OverrideBlank(oTask("FromTaskKey"), 0, ""), 0, 0)
                db.AddParameter("@TimelineSegmentKey", u.OverrideBlank(oTask("TimelineSegmentKey"), 0, ""), 0, 0)
                db.AddParameter("@ConstraintDayOfTheWeek", u.OverrideBlank(oTask("ConstraintDayOfTheWeek"), 0, ""), 0, 0)
                db.AddParameter("@ExcludeFromStatus", u.OverrideBlank(oTask("ExcludeFromStatus"), 0, ""), 0, 0)
                db.AddParameter("@TimelineSegmentDisplayName", u.DBValue((u.OverrideBlank(oTask("TimelineSegmentDisplayName"), ""))), 0, 0)
                db.AddParameter("@AllowAllocatedHours", u.DBBoolValue(oTask("AllowAllocatedHours")), 0, 0)
                db.AddParameter("@TCProjectStatusKey", u.OverrideBlank(oTask("TCProjectStatusKey"), 0, ""), 0, 0)
                db.AddParameter("@HideFromDeliverable", u.OverrideBlank(oTask("HideFromDeliverable"), 0, ""), 0, 0)
                ' Each task is written by its own call, before its follow-up procedures run.
                db.ExecNonQuery("spScheduleTaskUpdate")

                ' Completion is counted only when the task reaches exactly 100 while the project
                ' is still below 100. A missing PercComp is treated as 0, so it never triggers
                ' this. The log message joins TaskID and TaskName with a hyphen.
                If u.OverrideBlank(oTask("PercComp"), System.Convert.ToInt64(0), "") = 100 And u.OverrideBlank(oTask("ProjectPercComp"), System.Convert.ToInt64(0), "") < 100 Then
                    ActivityBase.copyRecurringTaskToDos(userKey, projectKey, taskKey)
                    f.LogEvent(companyKey, userKey, "Project", projectKey, "Task Completed", projectKey, "Task " & oTask("TaskID") & "-" & oTask("TaskName") & " was marked completed", oTask("ProjectNumber"), "", 0)
                End If

                ' Update Actuals esp for Project Templates
                If u.OverrideBlank(oTask("UpdateActuals")).Length > 0 Then
                    ' Any non-empty UpdateActuals value is passed through unchanged as @Source.
                    db.RemoveParameters(False)
                    db.AddParameter("@TaskKey", u.OverrideBlank(oTask("TaskKey"), 0, ""), 0, 0)
                    db.AddParameter("@Source", oTask("UpdateActuals"), 0, 0)
                    db.ExecNonQuery("sptTaskUserUpdateActuals")
                End If

                ' A positive status key is also sent to spScheduleTaskUpdate above. Here it
                ' additionally updates the project's status. pStatus is never reset inside the
                ' loop, so the response flag reports whether any task in the batch carried a key.
                If u.OverrideBlank(oTask("TCProjectStatusKey"), 0, "") > 0 Then
                    If pStatus = False Then pStatus = True
                    db.RemoveParameters(False)
                    db.AddParameter("@UserKey", userKey, 0, 0)
                    db.AddParameter("@ProjectKey", projectKey, 0, 0)
                    db.AddParameter("@ProjectStatusKey", u.OverrideBlank(oTask("TCProjectStatusKey"), 0, ""), 0, 0)
                    db.ExecNonQuery("sptProjectUpdateStatus")
                End If
            Next

            Dim de As DictionaryEntry

            ' The ASObject is enumerated as DictionaryEntry pairs. Each string key is turned back
            ' into a number through OverrideBlank. When _forAPI is True the loop still runs but
            ' makes no calls.
            For Each de In rescheduleProjects
                If _forAPI = False Then scheduleUpdatedRTN(companyKey, userKey, u.OverrideBlank(de.Key, 0, ""), "")
            Next

            ' Lets the caller know a project status changed, so it can refresh the project status.
            response("updateProjectStatus") = pStatus

            Return True

        End Function

        ''' <summary>
        ''' Every inserted link is typed "FS", and a blank Lag becomes 0. The new row's key comes
        ''' back through the identity output. The reschedule uses parms("projectKey"), not a value
        ''' from item, so the caller must set it to the task's project.
        ''' </summary>
        Private Function insertPred(ByVal item As ASObject) As Long

            db.RemoveParameters(False)
            db.AddParameter("@TaskKey", item("TaskKey"), 0, 0)
            db.AddParameter("@PredecessorKey", item("PredecessorKey"), 0, 0)
            db.AddParameter("@Type", "FS", 0, 0)
            db.AddParameter("@Lag", u.OverrideBlank(item("Lag"), 0, ""), 0, 0)
            db.AddIdentity("@oIdentity")
            db.ExecNonQuery("sptTaskPredecessorInsert")

            Dim taskPredecessorKey As Long
            ' Read straight after the insert, before the reschedule issues its own work.
            taskPredecessorKey = db.ReturnValue

            runProjectReschedule(parms("projectKey"), 0)

            Return taskPredecessorKey

        End Function

        ''' <summary>
        ''' Unlike insertPred, Type and Lag are passed exactly as supplied, with no defaults. The
        ''' function has no Return statement, so callers receive the Long default of 0.
        ''' </summary>
        Private Function updatePred(ByVal item As ASObject) As Long

            db.RemoveParameters(False)
            db.AddParameter("@TaskPredecessorKey", item("TaskPredecessorKey"), 0, 0)
            db.AddParameter("@TaskKey", item("TaskKey"), 0, 0)
            db.AddParameter("@PredecessorKey", item("PredecessorKey"), 0, 0)
            db.AddParameter("@Type", item("Type"), 0, 0)
            db.AddParameter("@Lag", item("Lag"), 0, 0)
            db.ExecNonQuery("sptTaskPredecessorUpdate")

            ' Rescheduling follows the update so task dates reflect the changed link. As with
            ' insertPred, the project comes from parms("projectKey").
            runProjectReschedule(parms("projectKey"), 0)

        End Function

#End Region

    End Class

End Namespace
