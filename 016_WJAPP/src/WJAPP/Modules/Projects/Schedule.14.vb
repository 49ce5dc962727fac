' Server actions for a project schedule: fixing baseline dates, copying tasks between projects,
' sending assignment notifications, deleting tasks, assignments and predecessors, and an API entry
' that reshapes task assignment data before handing it to updateTask. Each public action first
' calls initRequest and returns the prepared response if that fails, then reads parms, checks
' access, and runs SQL text or stored procedures. The task deletions share one path: the recursive
' deleteTask, then setTaskOrder, runProjectReschedule and loadSchedule, in that order. deleteTask
' collects the removed keys in data("deletedTaskKeys") for the response.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports WJAPP.Framework
Imports WJAPP.Framework.Reporting
Imports WJAPP.Framework.DataEntry

Namespace WJAPP.Modules.Projects

	Partial Public Class Schedule
		Inherits TransactionEntryBase
		Implements IValidation

#Region "Actions"
		''' <summary>
		''' Copies plan dates into baseline dates. With a positive projectKey one statement covers
		''' every scheduled task in the project; otherwise each entry of tasks is baselined from the
		''' PlanStart and PlanComplete it carries. In both cases the project is then marked
		''' ScheduleDone.
		''' </summary>
		Public Function updateProjectScheduleFinalize(request As ASObject) As ASObject
			If Not initRequest(request) Then Return response

			'Request
			Dim lProjectKey As Long
			Dim aTasks As Array
			Dim lTaskKey As Long

			Dim sSQL As String = String.Empty

			' A missing or blank projectKey becomes 0, which selects the per-task branch below.
			lProjectKey = OverrideBlank(parms("projectKey"), 0)
			If lProjectKey > 0 Then
				If Not checkAccess("tProject", lProjectKey, "prjEditTasks") Then
					Return setResponseAccessDenied()
				End If
				sSQL = "UPDATE tTask"
				sSQL &= " SET BaseStart = PlanStart,"
				sSQL &= " BaseComplete = PlanComplete"
				sSQL &= " WHERE ProjectKey = " & lProjectKey
				sSQL &= " AND ScheduleTask = 1"
				' baselineOption 2 limits the update to tasks with no BaseStart yet, so existing
				' baselines are kept; any other value, including the default 1, overwrites them.
				If OverrideBlank(parms("baselineOption"), 1) = 2 Then sSQL &= " AND BaseStart IS NULL"
				' Cleared so parameters left from an earlier command are not sent with this text
				' command.
				cn.RemoveParameters()
				cn.ExecNonQuery(CommandType.Text, sSQL)
			Else
				aTasks = parms("tasks")
				For Each oTask In aTasks
					lTaskKey = OverrideBlank(oTask("TaskKey"), 0)
					' Access is checked per task inside the loop, so a denial returns after
					' earlier tasks in the list have already been updated.
					If Not checkAccess("tTask", lTaskKey, "prjEditTasks") Then
						Return setResponseAccessDenied()
					End If
					' Only the first task's row is looked up, because lProjectKey is nonzero
					' afterwards; that project is the one marked ScheduleDone.
					If lProjectKey = 0 Then lProjectKey = OverrideBlank(f.GetTaskRow(lTaskKey)("ProjectKey"), 0)
					cn.RemoveParameters()
					cn.AddParameter("@TaskKey", lTaskKey)
					cn.AddParameter("@BaseStart", DBValue(oTask("PlanStart")))
					cn.AddParameter("@BaseComplete", DBValue(oTask("PlanComplete")))
					cn.ExecNonQuery(CommandType.Text, "UPDATE tTask SET BaseStart = @BaseStart, BaseComplete = @BaseComplete WHERE TaskKey = @TaskKey AND ScheduleTask = 1", True)
				Next
			End If

			' Runs after both branches. With an empty task list lProjectKey stays 0, so this
			' update targets project key 0.
			cn.RemoveParameters()
			cn.AddParameter("@CompanyKey", companyKey)
			cn.AddParameter("@ProjectKey", lProjectKey)
			cn.ExecNonQuery(CommandType.Text, "Update tProject Set ScheduleDone = 1 Where CompanyKey = @CompanyKey And ProjectKey = @ProjectKey")

			Return setResponse()
		End Function

		''' <summary>
		''' Copies the tasks of copyProjectKey into projectKey through sptProjectCopyTasks, with
		''' CopyEstimate 0, then reschedules the target. It returns response directly rather than
		''' through setResponse.
		''' </summary>
		Public Function copyTasks(request As ASObject) As ASObject
			If Not initRequest(request) Then Return response

			Dim base As New GALTEVIO.Framework.Functions
			Dim lProjectKey As Long = OverrideBlank(parms("projectKey"), 0)
			Dim lCopyProjectKey As Long = OverrideBlank(parms("copyProjectKey"), 0)
			' A zero source key returns the unchanged response before any access check or copy.
			If lCopyProjectKey = 0 Then Return response
			If Not checkAccess("tProject", lProjectKey) OrElse Not checkAccess("tProject", lCopyProjectKey) Then
				Return setResponseAccessDenied()
			End If
			cn.RemoveParameters()
			cn.AddParameter("@ProjectKey", lProjectKey)
			cn.AddParameter("@CopyProjectKey", lCopyProjectKey)
			cn.AddParameter("@CopyEstimate", 0)
			cn.AddParameter("@UserKey", userKey)
			cn.ExecNonQuery("sptProjectCopyTasks")
			' Rescheduling runs only after the stored procedure has added the copied tasks, so it
			' sees them.
			base.RescheduleProject(lProjectKey, userKey, automationList)
			setEndTime()

			Return response
		End Function

		''' <summary>
		''' Sends assignment notifications for a project to the user in userKey (0 if missing),
		''' optionally limited to taskKeys. sendAMPM 1 adds the AMPM variant, and the notifyservices
		''' customization adds one more call.
		''' </summary>
		Public Function sendProjectScheduleNotifications(request As ASObject) As ASObject
			If Not initRequest(request) Then Return response

			Dim lUserKey As Long = OverrideBlank(parms("userKey"), 0)
			Dim lProjectKey As Long = OverrideBlank(parms("projectKey"), 0)
			Dim aTaskKeys As Array = {}
			Dim bSendAMPM As Boolean = False

			Dim base As New GALTEVIO.Framework.Functions
			If Not checkAccess("tProject", lProjectKey) Then
				Return setResponseAccessDenied()
			End If
			' Without taskKeys the empty array is passed.
			If parms("taskKeys") IsNot Nothing Then aTaskKeys = parms("taskKeys")
			If OverrideBlank(parms("sendAMPM"), 0) = 1 Then bSendAMPM = True

			CommonObjects.Notifications.sendAssignmentNotification(lProjectKey, lUserKey, userKey, userEmail, culture, companyKey, aTaskKeys, True)
			If bSendAMPM Then CommonObjects.Notifications.sendAssignmentNotificationAMPM(lProjectKey, lUserKey, userKey, userEmail, culture, companyKey)
			If hasCustomization("notifyservices") Then
				' Passes 0 as the recipient and leaves the task-key argument out, unlike the first
				' call.
				WJAPP.Framework.CommonObjects.Notifications.sendAssignmentNotification(lProjectKey, 0, userKey, userEmail, culture, companyKey, , True, True)
			End If

			setEndTime()
			Return response
		End Function

		''' <summary>
		''' Sends notifications for a comma-separated list of task keys, always with recipient 0.
		''' </summary>
		Public Function sendSelectedNotifications(request As ASObject) As ASObject
			If Not initRequest(request) Then Return response

			Dim lProjectKey As Long = parms("projectKey")

			If Not checkAccess("tProject", lProjectKey) Then
				Return setResponseAccessDenied()
			End If

			Dim base As New GALTEVIO.Framework.Functions

			Dim sTaskKeys As String = parms("taskKeys")

			' An empty list returns before anything is sent.
			If sTaskKeys.Length = 0 Then Return response

			' The keys stay strings; "12,15" becomes {"12", "15"}.
			Dim aTaskKeys As Array = sTaskKeys.Split(",")

			CommonObjects.Notifications.sendAssignmentNotification(lProjectKey, 0, userKey, userEmail, culture, companyKey, aTaskKeys, True)

			If hasCustomization("notifyservices") Then
				WJAPP.Framework.CommonObjects.Notifications.sendAssignmentNotification(lProjectKey, 0, userKey, userEmail, culture, companyKey, aTaskKeys, True, True)
			End If

			setEndTime()
			Return response
		End Function

		''' <summary>
		''' Passes only the project and recipient, so the remaining arguments take their defaults.
		''' </summary>
		Private Sub sendAssignmentNotification(lProjectKey As Long, lToUserKey As Long)
			Dim base As New GALTEVIO.Framework.Functions

			WJAPP.Framework.CommonObjects.Notifications.sendAssignmentNotification(lProjectKey, lToUserKey, userKey, userEmail, culture, companyKey)
		End Sub

		''' <summary>
		''' Deletes one task with its subtasks, then renumbers, reschedules and reloads the project.
		''' </summary>
		Public Overrides Function deleteData(request As ASObject) As ASObject
			If Not initRequest(request) Then Return response

			'Get the Request parameters
			Dim lProjectKey As Long = OverrideBlank(parms("projectKey"), 0)

			If Not checkAccess("tProject", lProjectKey) Then
				Return setResponseAccessDenied()
			End If

			' A missing taskKey gives 0, which deleteTask refuses at once; ordering, rescheduling
			' and reload still run.
			deleteTask(OverrideBlank(parms("taskKey"), 0))
			setTaskOrder(lProjectKey)
			runProjectReschedule(lProjectKey)

			'reload the schedule
			loadSchedule(lProjectKey)

			'Return a response to the screen
			Return setResponse()
		End Function

		''' <summary>
		''' Deletes every task in the comma-separated taskKeys, then renumbers, reschedules and
		''' reloads once.
		''' </summary>
		Public Function deleteMultipleTasks(request As ASObject) As ASObject
			If Not initRequest(request) Then Return response

			'Get the Request parameters
			Dim lProjectKey As Long = OverrideBlank(parms("projectKey"), 0)

			If Not checkAccess("tProject", lProjectKey) Then
				Return setResponseAccessDenied()
			End If

			Dim sTaskKeys As String = parms("taskKeys")
			Dim aTaskKeys As Array = sTaskKeys.Split(",")
			' Every key is checked before any deletion, so one denial leaves all tasks in place.
			For Each taskKey In aTaskKeys
				If Not checkAccess("tTask", taskKey) Then Return setResponseAccessDenied()
			Next
			For Each taskKey In aTaskKeys
				' deleteTask results are not checked here; failures reach the client through
				' appendError.
				deleteTask(taskKey)
			Next

			setTaskOrder(lProjectKey)
			runProjectReschedule(lProjectKey)

			'reload the schedule
			loadSchedule(lProjectKey)

			'Return a response to the screen
			Return setResponse()
		End Function

		''' <summary>
		''' Deletes depth-first: for A with child B and grandchild C, the order is C, B, A. It
		''' returns False on the first failure, and descendants already deleted stay deleted.
		''' </summary>
		Public Function deleteTask(taskKey As Long) As Boolean
			If taskKey <= 0 Then Return False

			' Created once and then shared by every recursive call and by each pass of the
			' deleteMultipleTasks loop.
			If data("deletedTaskKeys") Is Nothing Then data("deletedTaskKeys") = New ArrayList
			Dim iEstimateKey As Integer = 0
			Dim sSQL As String = "SELECT TaskKey FROM tTask (nolock) WHERE SummaryTaskKey = " & taskKey.ToString
			cn.RemoveParameters()
			Dim aTasks As Array = getArrayFromDataTable(cn.ExecuteDataTable(CommandType.Text, sSQL))
			For Each oTask As ASObject In aTasks
				If Not deleteTask(OverrideBlank(oTask("TaskKey"), 0)) Then Return False
			Next

			' The parent key is read now, while the row still exists before sptTaskDelete.
			sSQL = "SELECT SummaryTaskKey FROM tTask (nolock) WHERE TaskKey = " & taskKey.ToString
			cn.RemoveParameters()
			Dim oRst As ASObject = cn.ExecuteASObject(CommandType.Text, sSQL)
			Dim lSummaryTaskKey As Long = OverrideBlank(oRst("SummaryTaskKey"), 0)

			sSQL = "SELECT DISTINCT EstimateKey FROM tEstimateTaskExpense WHERE TaskKey = " & taskKey.ToString
			oRst = cn.ExecuteASObject(CommandType.Text, sSQL)
			If OverrideBlank(oRst("EstimateKey"), 0) > 0 Then iEstimateKey = oRst("EstimateKey")
			sSQL = "SELECT DISTINCT EstimateKey FROM tEstimateTaskLabor WHERE TaskKey = " & taskKey.ToString
			oRst = cn.ExecuteASObject(CommandType.Text, sSQL)
			' If both the expense and the labor table name an estimate, the labor one wins and
			' only that one is rolled up.
			If OverrideBlank(oRst("EstimateKey"), 0) > 0 Then iEstimateKey = oRst("EstimateKey")

			cn.RemoveParameters()
			cn.AddParameter("@TaskKey", taskKey)
			cn.AddParameter("@UserKey", userKey)
			cn.ExecNonQuery("sptTaskDelete")

			' A negative result is reported as ReturnValue minus 100, so -1 becomes error code
			' "-101".
			If cn.ReturnValue < 0 Then
				appendError(CStr(cn.ReturnValue - 100), "row", taskKey)
				Return False
			End If
			data("deletedTaskKeys").Add(taskKey)

			' After the delete, a parent with no children left is set to TaskType 2, the reverse
			' of updateEDI, which sets a parent to 1. For a top-level task lSummaryTaskKey is 0,
			' so both statements use key 0.
			sSQL = "SELECT COUNT(*) AS ChildCount FROM tTask (nolock) WHERE SummaryTaskKey = " & lSummaryTaskKey.ToString
			oRst = cn.ExecuteASObject(CommandType.Text, sSQL)
			If OverrideBlank(oRst("ChildCount"), 0) = 0 Then
				sSQL = "UPDATE tTask SET TaskType = 2 WHERE TaskKey = " & lSummaryTaskKey.ToString
				cn.ExecNonQuery(CommandType.Text, sSQL)
			End If

			' Runs after sptTaskDelete, and only when the task had an estimate line.
			If iEstimateKey > 0 Then
				cn.RemoveParameters()
				cn.AddParameter("@EstimateKey", iEstimateKey)
				cn.ExecNonQuery("sptEstimateTaskRollupDetail")
			End If

			Return True
		End Function

		''' <summary>
		''' Removes one assignment with its hours, recalculates the task from its remaining
		''' assignments, and optionally returns the refreshed task row.
		''' </summary>
		Public Function deleteAssignment(request As ASObject) As ASObject
			If Not initRequest(request) Then Return response

			'Get the Request parameters
			Dim lTaskUserKey As Long = OverrideBlank(parms("TaskUserKey"), 0)
			Dim lTaskKey As Long = OverrideBlank(parms("TaskKey"), 0)
			Dim bReturnTaskRow As Boolean = OverrideBlank(parms("returnTaskRow"), False)
			Dim lProjectKey As Long = OverrideBlank(parms("ProjectKey"), 0)
			Dim iPercComp As Integer = OverrideBlank(parms("percCompSeparate"), 0)
			Dim bScheduleProject As Boolean = OverrideBlank(parms("scheduleProject"), True)

			If Not checkAccess("tTaskUser", lTaskUserKey) Then
				Return setResponseAccessDenied()
			End If

			cn.RemoveParameters()
			' Hours are removed first, keyed by the same TaskUserKey as the assignment row.
			cn.ExecNonQuery(CommandType.Text, "Delete tTaskUserHour Where TaskUserKey = " & lTaskUserKey.ToString)
			cn.RemoveParameters()
			cn.ExecNonQuery(CommandType.Text, "Delete tTaskUser Where TaskUserKey = " & lTaskUserKey.ToString)
			data.Add("TaskUserKey", lTaskUserKey)

			' percCompSeparate 1 selects sptTaskUserRollup; any other value, including the default
			' 0, selects sptTaskUserRolldown.
			If iPercComp = 1 Then
				cn.RemoveParameters()
				cn.AddParameter("@TaskKey", lTaskKey)
				cn.ExecNonQuery("sptTaskUserRollup")
			Else
				cn.RemoveParameters()
				cn.AddParameter("@TaskKey", lTaskKey)
				cn.ExecNonQuery("sptTaskUserRolldown")
			End If

			rollupAssignedNames(lTaskKey)

			' scheduleProject defaults to True. When it is False the project is not rescheduled,
			' and scheduleUpdatedRTN runs only for requests that are not from the API.
			If bScheduleProject Then
				runProjectReschedule(lProjectKey)
			Else
				If Not _forAPI Then scheduleUpdatedRTN(companyKey, userKey, lProjectKey)
			End If

			'Don't return whole schedule when it's API request (GALTEVIO-2119)!
			If bReturnTaskRow Then
				'Return a response to the screen
				response("task") = getASObjectFromDataRow(f.GetTaskRow(lTaskKey))
			End If

			Return setResponse()
		End Function

		''' <summary>
		''' Deletes one predecessor link and reschedules the project named by projectKey in the
		''' current parms, so it needs initRequest to have run first.
		''' </summary>
		Private Function deletePred(item As ASObject) As Long
			cn.RemoveParameters()
			cn.AddParameter("@TaskPredecessorKey", item("TaskPredecessorKey"))
			cn.ExecNonQuery("sptTaskPredecessorDelete")

			runProjectReschedule(parms("projectKey"))
		End Function
#End Region

#Region "API methods"
		''' <summary>
		''' Prepares an updateTask request for the API. When PercCompSeparate is 1 and no
		''' assignments were sent, every assignment of the task is loaded and given the task's
		''' PercComp, ActStart and ActComplete.
		''' </summary>
		Public Function updateEDI(request As ASObject) As ASObject
			If Not initRequest(request) Then Return response

			Dim remoteRequest As New RemoteObjectRequest(companyKey, userKey)

			Dim aUpdatedTasks() As String
			Dim oTask As ASObject = parms("task")
			Dim oAssignments As ASObject = parms("assignments")
			Dim bLogTaskAssigned As Boolean
			Dim sSQL As String

			' updateTask always receives an empty updatedTasks list from here.
			aUpdatedTasks = {}
			bLogTaskAssigned = True
			'we always update the hours for the selected display period, so we create a single array and set all the dates to the same percentage complete
			If OverrideBlank(oTask("PercCompSeparate"), 0) = 1 Then
				If oAssignments("updatedItems").length = 0 Then
					Dim lTaskKey As Long = OverrideBlank(oTask("TaskKey"), 0)
					cn.RemoveParameters()
					cn.AddParameter("@TaskKey", OverrideBlank(lTaskKey))
					Dim dt As DataTable = cn.ExecuteDataTable("sptTaskUserGetListForTask")
					Dim aTaskUsers As New ArrayList
					Dim oTaskUser As ASObject
					For Each dataRow As DataRow In dt.Rows
						oTaskUser = getASObjectFromDataRow(dataRow)
						oTaskUser("PercComp") = OverrideBlank(oTask("PercComp"))
						oTaskUser("ActStart") = OverrideBlank(oTask("ActStart"))
						oTaskUser("ActComplete") = OverrideBlank(oTask("ActComplete"))
						aTaskUsers.Add(oTaskUser)
					Next

					' The loaded assignments replace the empty updatedItems, so updateTask saves
					' them all.
					oAssignments("updatedItems") = aTaskUsers.ToArray

					'We do not log the updates here because we would have logged the original change
					bLogTaskAssigned = False
				Else
					' With assignments supplied, only PercComp is copied onto them; their dates
					' are left as sent.
					For Each oChangedHours As ASObject In oAssignments("updatedItems")
						oChangedHours("PercComp") = OverrideBlank(oTask("PercComp"))
					Next
				End If
			End If

			remoteRequest.clearParams()
			remoteRequest.addParam("updatedTasks", aUpdatedTasks)
			remoteRequest.addParam("task", oTask)
			remoteRequest.addParam("assignments", oAssignments)
			remoteRequest.addParam("application", "api_updateTask")
			remoteRequest.addParam("predecessors", oTask("predecessors"))
			remoteRequest.addParam("logTaskAssigned", bLogTaskAssigned)
			' The same predecessors are passed under both predecessors and addedPredecessors.
			remoteRequest.addParam("addedPredecessors", oTask("predecessors"))

			' response is replaced by updateTask's result, and errorsExist below reflects that
			' call.
			response = updateTask(remoteRequest)

			Dim lSummaryTaskKey As Long = OverrideBlank(oTask("SummaryTaskKey"), 0)
			' A parent with no assignments is set to TaskType 1. Otherwise an error is appended,
			' while the task itself stays saved.
			If Not errorsExist AndAlso lSummaryTaskKey > 0 Then
				cn.RemoveParameters()
				cn.AddParameter("@TaskKey", OverrideBlank(lSummaryTaskKey))
				Dim items As Array = getArrayFromDataTable(cn.ExecuteDataTable("sptTaskUserGetListForTask"))
				If items.Length > 0 Then
					appendError("|0|The task has been saved, but the summary task could not updated because it has assignments.|", "row")
				Else
					sSQL = "UPDATE tTask SET TaskType = 1 WHERE TaskKey = " & lSummaryTaskKey.ToString
					cn.ExecNonQuery(CommandType.Text, sSQL)
				End If
			End If

			Return response
		End Function

		''' <summary>
		''' Runs sptTaskCheckMoneyTrans and returns its return value to the client as returnValue
		''' without interpreting it.
		''' </summary>
		Public Function checkMoneyTrans(request As ASObject) As ASObject
			If Not initRequest(request) Then Return response

			Dim lTaskKey As Long = OverrideBlank(parms("taskKey"), 0)

			cn.RemoveParameters()
			cn.AddParameter("@TaskKey", lTaskKey)
			cn.ExecNonQuery("sptTaskCheckMoneyTrans")

			response("returnValue") = cn.ReturnValue
			Return setResponse()
		End Function
#End Region

	End Class

End Namespace
