' Saves an edited project schedule by staging client-sent rows in SQL temp tables and running
' finalize stored procedures on the shared `da` connection. Task rows are normalized in place, and
' recurring series are expanded into extra task rows cloned from a serialized template. Deleted
' recurring occurrences join the deleted-task list. The order is fixed: tasks, then predecessors,
' then task users, then added assignments. Each group is bulk-copied and finalized before its
' deletion rows are inserted, so deletions never pass through that group's finalize procedure.
Imports WJAPP.Framework
Imports GALTEVIO.Framework.Converters
Imports com.TheSilentGroup.Fluorine
Imports System.Data
Imports System.Web
Imports System.Web.HttpContext
Imports System.Web.HttpServerUtility
Imports System.Web.SessionState
Namespace WJAPP.Modules.Projects
	Partial Public Class Schedule
		Inherits GALTEVIO.Framework.TransactionEntryBase
		Implements GALTEVIO.Framework.IValidation

#Region "Methods"

#Region "Save"

		''' <summary>
		''' Each element of the input arrays is used late-bound and indexed by column name. Returns
		''' False only when one of the row-by-row INSERTs fails, after recording an error through
		''' appendError. Exceptions from the bulk copies or stored procedures are not caught here
		''' and reach the caller. On success, logManualFlagChangeList is replaced with the rows read
		''' back from #tTaskUser.
		''' </summary>
		Public Function updateScheduleFillTables(ByVal tasks As System.Array, ByVal deletedTasks As System.Array, ByVal predecessors As System.Array, ByVal deletedPredecessors As System.Array, ByVal taskUsers As System.Array, ByVal deletedTaskUsers As System.Array, ByVal addedAssignments As System.Array, Optional ByRef logManualFlagChangeList As ArrayList = Nothing, Optional ByVal tasksFromTemplate As Short = 0, Optional ByVal dLog As GALTEVIO.Framework.DebugLog = Nothing, Optional ByVal poUpdateList As System.Array = Nothing, Optional ByVal project As ASObject = Nothing) As Boolean
			Dim success As Boolean
			Dim str, tmp As String
			Dim lKey As Long = 0
			Dim row As Object
			Dim showOnCalendar As Integer
			Const defTimeZone As Long = 35
			' The time zone starts at the default constant and is replaced by the user's
			' TimeZoneIndex only when the user row exists. A null column also keeps the default
			' (OverrideNull). The result is stamped on every task row and passed to
			' spScheduleFinalizeTaskTemp.
			Dim timeZoneIndex As Long = defTimeZone
			Dim f As New GALTEVIO.Framework.Functions
			Dim drUser As System.Data.DataRow = f.GetUserRow(userKey)
			If Not drUser Is Nothing Then
				timeZoneIndex = OverrideNull(drUser("TimeZoneIndex"), defTimeZone)
			End If

			' Keys "1" to "7" run Sunday to Saturday, and blank project flags become 0. The map is
			' given to validateRecurringTasks together with the blockout days.
			Dim _projectWorkday As ASObject = New ASObject
			_projectWorkday.Item("1") = OverrideBlank(project.Item("WorkSun"), CLng(0), "")
			_projectWorkday.Item("2") = OverrideBlank(project.Item("WorkMon"), CLng(0), "")
			_projectWorkday.Item("3") = OverrideBlank(project.Item("WorkTue"), CLng(0), "")
			_projectWorkday.Item("4") = OverrideBlank(project.Item("WorkWed"), CLng(0), "")
			_projectWorkday.Item("5") = OverrideBlank(project.Item("WorkThur"), CLng(0), "")
			_projectWorkday.Item("6") = OverrideBlank(project.Item("WorkFri"), CLng(0), "")
			_projectWorkday.Item("7") = OverrideBlank(project.Item("WorkSat"), CLng(0), "")

			dLog.addDebugText("Get Taldeza's Customization", False)
			' The customization flag is read once, copied onto every task row as
			' AllowSummaryActualDates, and later passed to the finalize procedure as a Long.
			Dim KohlsSummaryActualDatesCustomization As Short = DBBoolValue(MyBase.hasCustomization("kohlsSummaryActualDates"))

			' Generated occurrences are collected here and appended to tasks only after the loop,
			' so the loop never visits them.
			Dim newTasks As ArrayList = New ArrayList
			Dim deletedRecurringTasks As ArrayList = New ArrayList
			Dim serializer As New WJsonSerializer

			Dim tp As ASObject

			dLog.addDebugText("Tasks Count: " & tasks.Length.ToString(), False)
			For Each row In tasks
				row("TaskKey") = OverrideBlank(row("TaskKey"), CLng(0), "")
				row("ProjectKey") = OverrideBlank(row("ProjectKey"), CLng(0), "")
				row("TaskID") = DBValue(OverrideBlank(row("TaskID"), ""))
				row("TaskName") = OverrideBlank(row("TaskName"), "")
				row("Description") = DBValue(OverrideBlank(row("Description"), ""))
				' Not every default is 0: TaskType defaults to 2, ScheduleTask to 1, TaskStatus to
				' 1 and RecurringOrder to 1.
				row("TaskType") = OverrideBlank(row("TaskType"), CLng(2), "")
				row("SummaryTaskKey") = OverrideBlank(row("SummaryTaskKey"), CLng(0), "")
				row("BudgetTaskKey") = OverrideBlank(row("BudgetTaskKey"), CLng(0), "")
				row("HourlyRate") = OverrideBlank(row("HourlyRate"), CDbl(0), "", 2)
				row("Markup") = OverrideBlank(row("Markup"), CDbl(0), "", 2)
				row("IOCommission") = OverrideBlank(row("IOCommission"), CDbl(0), "", 2)
				row("BCCommission") = OverrideBlank(row("BCCommission"), CDbl(0), "", 2)
				row("ShowDescOnEst") = OverrideBlank(row("ShowDescOnEst"), CLng(0), "")
				row("ServiceKey") = DBValue(row("ServiceKey"), CLng(0))
				row("Taxable") = OverrideBlank(row("Taxable"), CLng(0), "")
				row("Taxable2") = OverrideBlank(row("Taxable2"), CLng(0), "")
				row("WorkTypeKey") = DBValue(row("WorkTypeKey"), CLng(0))
				row("BaseStart") = DBValue(OverrideBlank(row("BaseStart"), ""))
				row("BaseComplete") = DBValue(OverrideBlank(row("BaseComplete"), ""))
				row("PlanStart") = DBValue(OverrideBlank(row("PlanStart")))
				row("PlanComplete") = DBValue(OverrideBlank(row("PlanComplete")))
				row("PlanDuration") = OverrideBlank(row("PlanDuration"), CLng(0), "")
				row("ActStart") = DBValue(OverrideBlank(row("ActStart")))
				row("ActComplete") = DBValue(OverrideBlank(row("ActComplete")))
				row("PercComp") = OverrideBlank(row("PercComp"), CLng(0), "")
				row("TaskConstraint") = OverrideBlank(row("TaskConstraint"), CLng(0), "")
				row("Comments") = DBValue(OverrideBlank(row("Comments"), ""))
				row("ScheduleTask") = OverrideBlank(row("ScheduleTask"), CLng(1), "")
				row("TrackBudget") = OverrideBlank(row("TrackBudget"), CLng(0), "")
				'IMT-1907
				row("MoneyTask") = OverrideBlank(row("MoneyTask"), CLng(0), "")
				row("HideFromClient") = OverrideBlank(row("HideFromClient"), CLng(0), "")
				row("AllowAnyone") = OverrideBlank(row("AllowAnyone"), CLng(0), "")
				row("MasterTaskKey") = DBValue(OverrideBlank(row("MasterTaskKey"), CLng(0), ""))
				row("ConstraintDate") = DBValue(OverrideBlank(row("ConstraintDate"), ""))
				row("WorkAnyDay") = DBBoolValue(row("WorkAnyDay"))
				row("PercCompSeparate") = OverrideBlank(row("PercCompSeparate"), CLng(0), "")
				row("ProjectOrder") = OverrideBlank(row("ProjectOrder"), CLng(0), "")
				row("DisplayOrder") = OverrideBlank(row("DisplayOrder"), CLng(0), "")
				row("TaskLevel") = OverrideBlank(row("TaskLevel"), CLng(0), "")
				row("TaskAssignmentTypeKey") = DBValue(OverrideBlank(row("TaskAssignmentTypeKey"), CLng(0), ""))
				row("TaskPriorityKey") = OverrideBlank(row("TaskPriorityKey"), CLng(0), "")
				' ShowOnCalendar is forced to exactly 1 or 0, so 2 or a blank becomes 0. When it
				' is 0, the event dates are cleared to DBNull, so a task off the calendar never
				' stages event dates.
				showOnCalendar = If(OverrideBlank(row("ShowOnCalendar"), CLng(0), "") = 1, 1, 0)
				row("ShowOnCalendar") = showOnCalendar
				If showOnCalendar = 1 Then
					row("EventStart") = DBValue(OverrideBlank(row("EventStart")))
					row("EventEnd") = DBValue(OverrideBlank(row("EventEnd")))
				Else
					row("EventStart") = DBNull.Value
					row("EventEnd") = DBNull.Value
				End If
				' TimeZoneIndex and UserKey come from the server side and overwrite whatever the
				' client sent.
				row("TimeZoneIndex") = timeZoneIndex
				row("DueBy") = DBValue(OverrideBlank(row("DueBy"), ""))
				row("ReviewedByTraffic") = OverrideBlank(row("ReviewedByTraffic"), CLng(0), "")
				row("UserKey") = userKey
				'WJ-5024
				row("PredecessorsComplete") = OverrideBlank(row("PredecessorsComplete"), CLng(0), "")
				row("TaskStatus") = OverrideBlank(row("TaskStatus"), CLng(1), "")
				row("ScheduleNote") = OverrideBlank(row("ScheduleNote"), "")
				row("FromTaskKey") = OverrideBlank(row("FromTaskKey"), CLng(0), "")
				row("TimelineSegmentKey") = OverrideBlank(row("TimelineSegmentKey"), CLng(0), "")
				row("ConstraintDayOfTheWeek") = OverrideBlank(row("ConstraintDayOfTheWeek"), CLng(0), "")
				row("ExcludeFromStatus") = OverrideBlank(row("ExcludeFromStatus"), CLng(0), "")
				row("TimelineSegmentDisplayName") = DBValue(OverrideBlank(row("TimelineSegmentDisplayName"), ""))
				row("AllowAllocatedHours") = DBBoolValue(row("AllowAllocatedHours"))
				row("TCProjectStatusKey") = DBValue(OverrideBlank(row("TCProjectStatusKey"), CLng(0), ""), CLng(0))
				row("AllowSummaryActualDates") = KohlsSummaryActualDatesCustomization

				row("OrigPercComp") = OverrideBlank(row("OrigPercComp"), CLng(0), "")
				row("OrigActStart") = DBValue(row("OrigActStart"))
				row("OrigActComplete") = DBValue(row("OrigActComplete"))
				row("HideFromDeliverable") = OverrideBlank(row("HideFromDeliverable"), CLng(0), "")
				row("AvalaraTaxCodeKey") = DBValue(row("AvalaraTaxCodeKey"))
				row("NoTimeEntry") = OverrideBlank(row("NoTimeEntry"), CLng(0), "")
				row("MustFinishOnPredComplete") = OverrideBlank(row("MustFinishOnPredComplete"), CLng(0), "")

				row("RecurringFreq") = OverrideBlank(row("RecurringFreq"), CLng(0), "")
				row("RecurringMax") = OverrideBlank(row("RecurringMax"), CLng(0), "")
				row("RecurringParentKey") = OverrideBlank(row("RecurringParentKey"), CLng(0), "")
				row("RecurringOrder") = OverrideBlank(row("RecurringOrder"), CLng(1), "")
				row("OrigRecurringStart") = DBValue(OverrideBlank(row("OrigRecurringStart")))
				row("ModifiedOccurrence") = OverrideBlank(row("ModifiedOccurrence"), CLng(0), "")
				row("RecurringSetPos") = OverrideBlank(row("RecurringSetPos"), CLng(0), "")
				row("RecurringWeekday") = OverrideBlank(row("RecurringWeekday"), CLng(0), "")

				'WJ-8629 - Handle creating new recurring tasks
				If row("recurringTasks") IsNot Nothing Then
					'Get Blockout Days
					If tp Is Nothing Then tp = GALTEVIO.Framework.TaskUserHour.getBlockoutDays(companyKey, userKey)
					'Get Parent Task Key
					Dim parentTaskKey As Long = OverrideBlank(row("recurringTasks")(0)("RecurringParentKey"), CLng(0), "")
					If (parentTaskKey = 0) Then parentTaskKey = OverrideBlank(row("TaskKey"), CLng(0), "")
					'Get Recurring rows
					da.RemoveParameters(False)
					da.AddParameter("@RecurringParentKey", parentTaskKey, 0, 0)
					' dv holds the series' existing occurrences from the database. It is filtered
					' by RecurringOrder below so that saved occurrences keep their TaskKeys.
					Dim dv As DataView = da.ExecuteDataView("spScheduleGetRecurringTasks")

					' Besides validating, this returns the first key to give an occurrence that
					' has no key of its own and no matching database row. The counter is
					' decremented after each use.
					Dim recurringClientKey As Long = validateRecurringTasks(row, _projectWorkday, tp, False)

					' The template is reset for each recurring row, built at most once, and shared
					' by all new or modified occurrences of that series.
					Dim tSerialized As String = ""
					If row("recurringTasks") IsNot Nothing Then
						For Each recurringTask As ASObject In row("recurringTasks")

							'check if the recurringTask is marked as dirty
							If OverrideBlank(recurringTask("Dirty"), False, "") Then
								If OverrideBlank(recurringTask("ToDelete"), False, "") Then 'marked to be deleted
									deletedRecurringTasks.Add(recurringTask)
								Else
									If Not OverrideBlank(recurringTask("RecurringActive"), False, "") Then 'this is new or a modified occurrence

										'the first new/modified occurence, serialize and store; subsequent modified occurrences will all share this serialization
										If tSerialized = "" Then
											'occurence was modified, get from DB - if modified, TaskKey was set in RecurringTask
											If OverrideBlank(row("ModifiedOccurrence"), CLng(0), "") = 1 Then
												' For a modified occurrence, the template comes from
												' the database row of the occurrence's TaskKey. If
												' the key is 0 or the row is not found, tSerialized
												' stays empty and the client row is used instead.
												Dim modifiedTaskKey As Long = OverrideBlank(recurringTask("TaskKey"), CLng(0), "")
												If modifiedTaskKey > 0 Then
													Dim modifiedRow As DataRow = f.GetTaskRow(modifiedTaskKey)
													If Not modifiedRow Is Nothing Then tSerialized = serializer.SerializeDataRow(modifiedRow, "yyyy'-'MM'-'dd'T'HH':'mm':'ss")
												End If
											End If
											'occurence was not modified from DB, serialize data from the client
											If tSerialized = "" Then
												' Both serializers use the same fixed date pattern,
												' so the template round-trips the same way whichever
												' source it came from.
												tSerialized = serializer.SerializeASObject(row, "yyyy'-'MM'-'dd'T'HH':'mm':'ss")
											End If
										End If

										'create new task
										Dim nTask As ASObject = serializer.DeserializeObject(tSerialized)
										' Deserializing once per occurrence gives each new task
										' its own ASObject, so the fields set below do not leak
										' between occurrences.
										Dim rOrder As Integer = OverrideBlank(recurringTask("RecurringOrder"), CLng(1), "")
										' Key choice follows a fixed order: the occurrence's own
										' positive TaskKey, else the saved occurrence with the
										' same RecurringOrder, else the counter. For example, if
										' the counter starts at k, the first unmatched occurrence
										' gets k and the next gets k-1.
										If OverrideBlank(recurringTask("TaskKey"), CLng(0), "") > 0 Then
											nTask("TaskKey") = recurringTask("TaskKey")
										Else
											' rOrder is an Integer, so the filter expression needs
											' no quoting.
											dv.RowFilter = "RecurringOrder =" & rOrder
											If dv.Count > 0 Then
												nTask("TaskKey") = OverrideBlank(dv(0)("TaskKey"), CLng(0), "")
											Else
												nTask("TaskKey") = recurringClientKey
												recurringClientKey = recurringClientKey - 1
											End If
										End If
										nTask("RecurringParentKey") = parentTaskKey
										nTask("PlanStart") = recurringTask("PlanStart")
										'ClickSchedule X-37
										'set PlanComplete equals to PlanStart if PlanComplete is null
										If IsDate(recurringTask("PlanComplete")) Then
											nTask("PlanComplete") = recurringTask("PlanComplete")
										Else
											' When PlanComplete is not a date, the occurrence ends
											' on its start date.
											nTask("PlanComplete") = recurringTask("PlanStart")
										End If
										' The constraint date is pinned to the occurrence's own
										' start, not the template's.
										nTask("ConstraintDate") = recurringTask("PlanStart")
										nTask("RecurringOrder") = rOrder
										nTask("OrigRecurringStart") = DBValue(OverrideBlank(recurringTask("OrigRecurringStart")))

										'IMT-2436 - not incrementing PercComp in UI if new occurence is being added
										If nTask("RecurringOrder") > row("RecurringOrder") Then
											nTask("PercComp") = 0
											nTask("ActComplete") = Nothing
										End If

										newTasks.Add(nTask)
									End If
								End If
							End If

						Next
					End If
				End If

			Next

			If newTasks.Count > 0 Then
				Dim taskList As New ArrayList
				taskList.AddRange(tasks)
				taskList.AddRange(newTasks)
				' The combined array replaces tasks, so the bulk copy below includes the generated
				' occurrences.
				tasks = taskList.ToArray
			End If

			dLog.addDebugText("Bulk Copy Tasks", False)
			' The bulk copy must come before spScheduleFinalizeTaskTemp, which runs with the user,
			' time zone and customization flag.
			da.bulkCopyFromArray(tasks, "#tTask", "")

			dLog.addDebugText("Finalize Tasks", False)
			da.RemoveParameters(False)
			da.AddParameter("@UserKey", userKey, 0, 0)
			da.AddParameter("@TimeZoneIndex", timeZoneIndex, 0, 0)
			da.AddParameter("@AllowSummaryActualDates", CLng(KohlsSummaryActualDatesCustomization), 0, 0)
			da.ExecNonQuery("spScheduleFinalizeTaskTemp")

			' Deleted occurrences are merged only now, after task finalize, so they are staged
			' like any other deleted task.
			If deletedRecurringTasks.Count > 0 Then
				Dim taskList As New ArrayList(deletedTasks)
				taskList.AddRange(deletedRecurringTasks)
				deletedTasks = taskList.ToArray
			End If

			'handle cascaded deletions on tasks
			dLog.addDebugText("Deleted Tasks Count: " & deletedTasks.Length.ToString(), False)
			' Deleted tasks are inserted one at a time as Action 3 rows. Keys of 0 or less are
			' skipped without error, and the first failed insert returns False.
			For Each deletedTask As ASObject In deletedTasks
				Dim dtKey As Long
				dtKey = OverrideBlank(deletedTask("TaskKey"), CLng(0), "")
				da.RemoveParameters(False)
				str = "INSERT #tTask (TaskKey, Action) VALUES ("
				lKey = OverrideBlank(dtKey, CLng(0), "")
				If lKey > 0 Then
					' lKey is a Long, so the concatenated statement contains only a digit literal.
					str = str & lKey
					str = str & ",3)"
					Try
						da.ExecNonQuery(System.Data.CommandType.Text, str, True)
					Catch ex As Exception
						appendError("The schedule could Not be updated, Error inserting deleted tasks", "row", "", "")
						Return False
					End Try
				End If
			Next

			'WJ-9194
			If poUpdateList IsNot Nothing Then
				' Order updates are staged as Action 99 rows carrying only ProjectOrder,
				' DisplayOrder and TaskID. They are inserted after task finalize, and rows with
				' keys of 0 or less are skipped.
				dLog.addDebugText("Project Order UpdateList Count: " & poUpdateList.Length.ToString(), False)
				Dim row_po As ASObject
				For Each row_po In poUpdateList
					lKey = OverrideBlank(row_po("TaskKey"), CLng(0), "")

					' Parameters are cleared on each pass so an @TaskID from an earlier row is not
					' carried into a row that writes NULL.
					da.RemoveParameters(False)
					str = "INSERT #tTask (TaskKey, Action, ProjectOrder, DisplayOrder, TaskID) VALUES ("
					If lKey > 0 Then
						str = str & lKey
						str = str & ", 99"
						str = str & ", " & OverrideBlank(row_po("ProjectOrder"), CLng(0), "")
						str = str & ", " & OverrideBlank(row_po("DisplayOrder"), CLng(0), "")
						' A non-empty TaskID is sent as a parameter; an empty one becomes a
						' literal NULL.
						If OverrideBlank(row_po("TaskID")).Length > 0 Then
							str = str & ", @TaskID)"
							da.AddParameter("@TaskID", OverrideBlank(row_po("TaskID")), 0, 0)
						Else
							str = str & ", NULL)"
						End If
						Try
							da.ExecNonQuery(System.Data.CommandType.Text, str, True)
						Catch ex As Exception
							appendError("The schedule could Not be updated, Error inserting PO Update Tasks", "row", "", "")
							Return False
						End Try
					End If
				Next
			End If

			' Predecessor defaults are Type "FS", Lag 0 and InWeeks 0.
			dLog.addDebugText("Predecessors Count: " & predecessors.Length.ToString(), False)
			For Each row In predecessors
				row("TaskPredecessorKey") = OverrideBlank(row("TaskPredecessorKey"), CLng(0), "")
				row("TaskKey") = OverrideBlank(row("TaskKey"), CLng(0), "")
				row("PredecessorKey") = OverrideBlank(row("PredecessorKey"), CLng(0), "")
				row("Type") = OverrideBlank(row("Type"), "FS")
				row("Lag") = OverrideBlank(row("Lag"), CLng(0), "")
				row("InWeeks") = OverrideBlank(row("InWeeks"), CLng(0), "")
			Next

			dLog.addDebugText("Bulk Copy Predecessors", False)
			da.bulkCopyFromArray(predecessors, "#tTaskPredecessor", "")

			dLog.addDebugText("Finalize Predecessors", False)
			da.RemoveParameters(False)
			' The predecessor finalize takes no parameters and must follow the bulk copy into
			' #tTaskPredecessor.
			da.ExecNonQuery("spScheduleFinalizeTaskPredecessorTemp")

			dLog.addDebugText("Deleted Predecessors Count: " & deletedPredecessors.Length.ToString(), False)
			' Deleted predecessors use the same pattern as deleted tasks: keys of 0 or less are
			' skipped, Action 3 rows are inserted, and the first failure returns False.
			For Each deletedPredecessor As ASObject In deletedPredecessors
				Dim dtKey As Long
				dtKey = OverrideBlank(deletedPredecessor("TaskPredecessorKey"), CLng(0), "")
				da.RemoveParameters(False)
				str = "INSERT #tTaskPredecessor (TaskPredecessorKey, Action) VALUES ("
				lKey = OverrideBlank(dtKey, CLng(0), "")
				If lKey > 0 Then
					str = str & lKey
					str = str & ", 3)"
					Try
						da.ExecNonQuery(System.Data.CommandType.Text, str, True)
					Catch ex As Exception
						appendError("The schedule could Not be updated, Error inserting deleted task predecessors", "row", "", "")
						Return False
					End Try
				End If
			Next

			' Only for template tasks, #tProjectUserServices is created here and filled with three
			' columns from taskUsers. This runs before the normalization loop below, so it
			' receives the raw client values.
			If tasksFromTemplate = 1 Then
				tmp = "CREATE TABLE #tProjectUserServices (ProjectKey int Not NULL,UserKey int Not NULL,ServiceKey int Not NULL)"
				da.RemoveParameters(False)
				da.ExecNonQuery(System.Data.CommandType.Text, tmp, True)
			End If

			If tasksFromTemplate = 1 Then
				dLog.addDebugText("Bulk Copy ProjectUserServices", False)
				'bulk copy data in table
				da.bulkCopyFromArray(taskUsers, "#tProjectUserServices", "ProjectKey,UserKey,ServiceKey")
			End If

			dLog.addDebugText("Task User Count: " & taskUsers.Length.ToString(), False)
			For Each row In taskUsers

				' When a task user newly reaches 100%, its status becomes that user's default
				' status for 100%. For example, OrigPercComp 80 with PercComp 100 triggers the
				' lookup, while Orig 100 leaves the key alone.
				If OverrideBlank(row("PercComp"), CLng(0), "") = 100 Then
					If Not OverrideBlank(row("PercComp"), CLng(0), "") = OverrideBlank(row("OrigPercComp"), CLng(0), "") Then
						Dim tmpTUSKey As Long = f.GetTaskUserStatusDefaultPercComp(OverrideBlank(row("UserKey"), CLng(0), ""), 100)
						If Not OverrideBlank(row("TaskUserStatusKey"), CLng(0), "") = tmpTUSKey Then
							row("TaskUserStatusKey") = tmpTUSKey
						End If
					End If
				End If

				row("UserKey") = DBValue(row("UserKey"), CLng(0))
				row("TaskKey") = DBValue(row("TaskKey"), CLng(0))
				row("Hours") = OverrideBlank(row("Hours"), CDbl(0), "", 3)
				row("PercComp") = OverrideBlank(row("PercComp"), CLng(0), "")
				row("ActStart") = DBDateValue(row("ActStart"), False)
				row("ActComplete") = DBDateValue(row("ActComplete"), False)
				row("ReviewedByTraffic") = OverrideBlank(row("ReviewedByTraffic"), CLng(0), "")
				' The logged-in user is stamped server-side on each task user row.
				row("LoggedUserKey") = userKey
				row("TaskUserKey") = OverrideBlank(row("TaskUserKey"), CLng(0), "")
				row("ServiceKey") = DBValue(row("ServiceKey"), CLng(0))
				row("Subject") = DBValue(OverrideBlank(row("Subject")))
				row("Description") = DBValue(OverrideBlank(row("Description")))
				row("Comments") = DBValue(OverrideBlank(row("Comments")))

				row("DeliverableKey") = DBValue(row("DeliverableKey"), CLng(0))
				'WJ-6122 Update Schedule from Deliverable
				row("APlanStart") = DBDateValue(row("APlanStart"), False)
				row("APlanComplete") = DBDateValue(row("APlanComplete"), False)
				row("ADescription") = DBValue(OverrideBlank(row("ADescription")))

				row("ManualAdjustment") = DBValue(row("ManualAdjustment"), CLng(0))
				row("PercAssigned") = OverrideBlank(row("PercAssigned"), CLng(0), "")

				'WJ-9559 - Copy User Actual Dates
				row("OrigPercComp") = OverrideBlank(row("OrigPercComp"), CLng(0), "")
				row("OrigActStart") = DBDateValue(row("OrigActStart"), False)
				row("OrigActComplete") = DBDateValue(row("OrigActComplete"), False)
				row("OrigADescription") = DBValue(OverrideBlank(row("OrigADescription")))
				' The status key is normalized last, so any key set by the 100% check above is
				' kept.
				row("TaskUserStatusKey") = DBValue(OverrideBlank(row("TaskUserStatusKey"), CLng(0), ""), CLng(0))

			Next

			dLog.addDebugText("Bulk Copy Task Users", False)
			da.bulkCopyFromArray(taskUsers, "#tTaskUser", "")

			dLog.addDebugText("Finalize Task Users", False)
			da.RemoveParameters(False)
			da.AddParameter("@UserKey", userKey, 0, 0)
			' The finalize procedure returns the task users that need their default status set.
			' Each one is handled by a new Task object. An exception here ends the loop but does
			' not change the return value.
			Dim taskUserSetDefaultStatusTaskUserList As ArrayList = da.ExecuteArrayList("spScheduleFinalizeTaskUserTemp")
			'WJ-9559 - Task User PercComp = 100 set Default Status
			dLog.addDebugText("Task User Set Default Status Count: " & taskUserSetDefaultStatusTaskUserList.Count.ToString(), False)
			Try
				For Each tTaskUserRow As ASObject In taskUserSetDefaultStatusTaskUserList
					Dim taskHandler As New WJAPP.Framework.CommonObjects.Task
					taskHandler.SetDefaultStatusForCompletedTaskUser(OverrideBlank(tTaskUserRow("TaskUserKey"), CLng(0), ""))
				Next
			Catch ex As Exception
			End Try

			da.RemoveParameters(False)
			' This read runs after task-user finalize and before deleted task users are staged.
			' The caller receives the result through the ByRef parameter.
			logManualFlagChangeList = da.ExecuteArrayList(CommandType.Text, "SELECT TaskKey, LogManualFlagOffComment FROM #tTaskUser WHERE ISNULL(LogManualFlagOffComment, '') <> ''")

			dLog.addDebugText("Deleted Task Users Count: " & deletedTaskUsers.Length.ToString(), False)
			' Deleted task users follow the same pattern: keys of 0 or less are skipped, Action 3
			' rows are inserted, and the first failure returns False.
			For Each deletedTaskUser As ASObject In deletedTaskUsers
				Dim dtKey As Long
				dtKey = OverrideBlank(deletedTaskUser("TaskUserKey"), CLng(0), "")
				da.RemoveParameters(False)
				str = "INSERT #tTaskUser (TaskUserKey, Action) VALUES ("
				lKey = OverrideBlank(dtKey, CLng(0), "")
				If lKey > 0 Then
					str = str & lKey
					str = str & ", 3)"
					Try
						da.ExecNonQuery(System.Data.CommandType.Text, str, True)
					Catch ex As Exception
						appendError("The schedule could Not be updated, Error inserting deleted task users", "row", "", "")
						Return False
					End Try
				End If
			Next

			dLog.addDebugText("Added Project Team Users Count: " & addedAssignments.Length.ToString(), False)
			' Elements of addedAssignments are plain values, and their text is passed as @UserKey.
			' There is no key check: every element becomes an Action 1 row, and the first failure
			' returns False.
			For Each row In addedAssignments
				da.RemoveParameters(False)
				str = "INSERT #tAssignment (UserKey, Action) VALUES ("
				str = str & "@UserKey"
				str = str & ", 1)"
				da.AddParameter("@UserKey", row.ToString, 0, 0)
				Try
					da.ExecNonQuery(System.Data.CommandType.Text, str, True)
				Catch ex As Exception
					appendError("The schedule could Not be updated, Error inserting into #tAssignments", "row", "", "")
					Return False
				End Try
			Next

			' True is reached only after every staging step has run without a failed insert.
			success = True
			Return success
		End Function

#End Region

#End Region

	End Class
End Namespace
