' Serves a client's project-schedule requests: each method that takes a request ASObject first
' runs initRequest, reads its inputs from parms, works through stored procedures and inline SQL,
' and answers through response and data. The full schedule saves copy the client's edited and
' deleted tasks, predecessors, task users and project assignments into the private array fields.
' UpdateScheduleCreateTables and UpdateScheduleFillTables then stage that data in session #
' tables, one project-level save procedure runs, and the #NewKeys rows are read back. The
' connection must stay open from table creation until #NewKeys is read, and the helpers that read
' the fields must run after those fields are assigned in the same call. Other methods add a single
' task with its users and predecessor, edit project assignments, copy tasks from another project,
' update one task assignment's progress, and send assignment, completion and status-change
' notifications.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.RemoteObjectHandler
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.DBSession

Namespace Project
''' <summary>
''' Works with the shared request state parms, response, data, userKey and companyKey, plus the
''' private arrays below. Because those arrays are class fields, the methods that fill them and the
''' helpers that read them share one instance's state for the length of a call.
''' </summary>
Public Class Schedule
	Inherits RemoteObjectHandler

#Region "Global Variables"
	''' <summary>
	''' Filled from parms by updateSchedule, updateScheduleProto and updateRoles; updateRoles sets
	''' only project, projectUsers, deletedProjectUsers and projectUserServices. The private helpers
	''' read these fields without taking parameters, so each helper must be called after its arrays
	''' are assigned in the same request.
	''' </summary>
	Private project As Object
	Private projectUsers As Array
	Private deletedProjectUsers As Array
	''' <summary>
	''' Elements of tasks, taskUsers, predecessors and projectUsers are read by field name, such as
	''' task("TaskKey"). deletedTasks, deletedPredecessors and deletedTaskUsers are instead walked
	''' as bare keys that are converted to Long.
	''' </summary>
	Private tasks As Array
	Private deletedTasks As Array
	Private taskUsers As Array
	Private deletedTaskUsers As Array
	Private predecessors As Array
	Private deletedPredecessors As Array
	''' <summary>
	''' Incremented once per deletedTasks element in UpdateScheduleFillTables, whether or not the
	''' key is positive, so a list such as {812, -4} gives 2. DeleteAttachmentsForDeletedTasks uses
	''' it only as a quick zero test before building its key list.
	''' </summary>
	Private deletedTaskCount As Integer
	''' <summary>
	''' Assigned only in updateScheduleProto and updateRoles; updateProjectServices tolerates
	''' Nothing here and then makes only its delete call.
	''' </summary>
	Private projectUserServices As Array
	''' <summary>
	''' Each element is written unchanged as the text of one "Project Schedule Change" event after a
	''' successful save. Length is read, so the request must carry an auditLog array.
	''' </summary>
	Private audit As Array
#End Region
	''' <summary>
	''' Requests carrying a StaplegunAPI key skip the base setup and take response, parms, userKey
	''' and companyKey straight from the request. Only "quickTaskAdd" is accepted there: it returns
	''' True at once when the current handler is Services.Staplegun, and otherwise falls back to the
	''' base validation. Any other StaplegunAPI value records an error and returns False; requests
	''' without the key go straight to the base implementation.
	''' </summary>
	Public Overrides Function initRequest(ByVal request As ASObject, Optional ByVal validateTicket As Boolean = True, Optional ByVal validateClientLogin As Boolean = False) As Boolean
		If request.ContainsKey("StaplegunAPI") Then
			response = New ASObject
			parms = request
			userKey = request.Item("userKey")
			companyKey = request.Item("companyKey")
			Select Case request.Item("StaplegunAPI")
				Case "quickTaskAdd"
					'Add to cases for new functions in this module
					If Not TypeOf System.Web.HttpContext.Current.Handler Is Services.Staplegun Then Return MyBase.initRequest(request, , validateClientLogin)
				Case Else
					' The error names the rejected function and the request's method entry.
					' Callers return response right after a False result, so this error is what
					' the client receives.
					appendError("Call to initRequest with an invalid function: " & request.Item("StaplegunAPI"), request.Item("method"))
					Return False
			End Select
			Return True
		Else
			Return MyBase.initRequest(request, , validateClientLogin)
		End If
	End Function

	''' <summary>
	''' Returns the project's detail row under "project" and its assigned-users table under "users".
	''' It adds UserAssigned = True when the logged-in user is among the assigned rows; when the
	''' user is not assigned, the flag is absent rather than False.
	''' </summary>
	Public Function quickTaskProjectGet(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response

		d.RemoveParameters()
		d.AddParameter("@ProjectKey", parms.Item("ProjectKey"))
		Dim dtProject As DataTable = d.ExecuteDataTable("sptProjectGetDetail")

		' No RemoveParameters call sits between the two executions, so this procedure is sent
		' @ProjectKey along with @IncludeAllEmps = 1.
		d.AddParameter("@IncludeAllEmps", 1)
		Dim oProjectView As DataView = d.ExecuteDataView("sptProjectGetAssignedUsers")
		' The filter is built from the numeric userKey, so user 42 gives "Assigned = 1 and UserKey
		' = 42"; Count then reflects only the matching rows.
		oProjectView.RowFilter = "Assigned = 1 and UserKey = " & userKey
		If oProjectView.Count > 0 Then data.Add("UserAssigned", True)

		addTable(dtProject, "project")
		' oProjectView.Table is the view's underlying table, which a RowFilter does not shrink, so
		' "users" carries every returned row, not just the current user's.
		addTable(oProjectView.Table, "users")

		Return setResponse()
	End Function
	''' <summary>
	''' Starts from CanEditSchedule = True and runs three checks in turn: the prjedittasks right, a
	''' lock held by another user without prjUnlockLocked, and project assignment for users without
	''' prjAccessAny. Each failing check sets CanEditSchedule False and overwrites Error, so when
	''' several fail the last message is the one returned. Only the first project row is examined,
	''' and a Nothing or empty Project table leaves the result True once the right is held.
	''' </summary>
	Public Function checkIfScheduleCanBeEdited(ByVal Project As DataTable, ByVal s As GALTEVIO.Framework.DBSession) As ASObject
		Dim ao As New ASObject

		ao.Item("CanEditSchedule") = True

		'check if user does not have rights to edit tasks
		If Not s.Right("prjedittasks") Then
			ao.Item("Error") = "You do not have rights to edit the schedule"
			ao.Item("CanEditSchedule") = False
		Else

			If (s IsNot Nothing) And (Project IsNot Nothing) Then
				If Project.Rows.Count > 0 Then
					With Project.Rows(0)
						'Check if the project's schedule has been locked by another user (User's that does not have this right can never lock/unlock the schedule)
						If OverrideNull(.Item("ScheduleLockedByKey"), 0) > 0 Then
							If OverrideNull(.Item("ScheduleLockedByKey"), 0) <> s.UserKey Then
								If Not s.Right("prjUnlockLocked") Then
									ao.Item("Error") = "This project has been locked and you do not have rights to change it"
									ao.Item("CanEditSchedule") = False
								End If
							End If
						End If

						'Check if the user edditing the schedule is assigned to the project or not 
						If Not s.Right("prjAccessAny") Then
							d.RemoveParameters()
							' Any tAssignment row for this project and user counts as access; when
							' the query returns none, Populated is False and editing is refused.
							Dim dtAssignment As DataTable = d.ExecuteDataTable(CommandType.Text, "Select * from tAssignment Where ProjectKey = " & .Item("ProjectKey") & " AND UserKey = " & s.UserKey)
							If d.Populated = False Then
								ao.Item("Error") = "You do not have access rights to change this project"
								ao.Item("CanEditSchedule") = False
							End If
						End If
					End With
				End If
			End If
		End If


		Return ao
	End Function
	''' <summary>
	''' Adds one task to a project from the "task" ASObject and the "users" array, then links it
	''' under a parent and stores its task users. It may also add a finish-to-start predecessor,
	''' reorders and reschedules the project, and may send assignment mail. Errors are appended to
	''' the response rather than thrown: the whole body sits in one Try, and any exception's message
	''' is added under "row" before setResponse runs.
	''' </summary>
	Public Function quickTaskAdd(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response

		Try
			Dim f As New Framework.Functions
			Dim s As New DBSession
			Dim lTaskKey As Long
			Dim iDetails As Integer
			' This local shadows the taskUsers field; here it holds the single task object read
			' from parms "task", not a list of task users.
			Dim taskUsers As ASObject
			Dim users As Array
			Dim dtStart As Date
			Dim dtFinish As Date
			Dim lProjectKey, lPredTaskKey As Long
			Dim showOnCalendar As Short
			Dim lEndChain As Long
			Dim iDuration As Short
			Dim nParentTaskKey As Long
			Dim iTaskConstraint As Short
			Dim dtConstraintDate As DateTime
			Dim dr As DataRow
			Dim bProblem As Boolean = False
			Dim bHasPred As Boolean = False

			s.Load("user", userKey)

			taskUsers = parms.Item("task")
			' Details = 1 means the client sent full scheduling data; with any other value the
			' task collapses onto its PlanComplete date. Example: a blank Details with
			' PlanComplete 10 March gives start 10 March, duration 1, constraint 2 and constraint
			' date 10 March.
			iDetails = OverrideBlank(taskUsers.Item("Details"), 0, "")
			users = parms.Item("users")
			lProjectKey = taskUsers.Item("ProjectKey")
			bProblem = False
			dtFinish = taskUsers.Item("PlanComplete")
			' IIf is an ordinary function, so both branches are evaluated before one is chosen.
			' PlanStart, PlanDuration, TaskConstraint and ConstraintDate are therefore read from
			' the task object even when Details is not 1.
			dtStart = IIf(iDetails = 1, taskUsers.Item("PlanStart"), dtFinish)
			lPredTaskKey = OverrideBlank(taskUsers.Item("PredTaskKey"), 0, "")
			showOnCalendar = OverrideBlank(taskUsers.Item("ShowOnCalendar"), 0, "")
			iDuration = IIf(iDetails = 1, OverrideBlank(taskUsers.Item("PlanDuration"), 1, ""), 1)
			lEndChain = 0
			iTaskConstraint = IIf(iDetails = 1, OverrideBlank(taskUsers.Item("TaskConstraint"), 2, ""), 2)

			dtConstraintDate = IIf(iDetails = 1, taskUsers.Item("ConstraintDate"), dtFinish)
			' The incoming TaskKey is the parent task chosen on the client, not a key for the new
			' task, which exists only after sptTaskInsert returns its identity.
			nParentTaskKey = OverrideBlank(taskUsers.Item("TaskKey"), 0, "")

			' The predecessor's row is loaded only to test its constraint. bHasPred ends up True
			' when that predecessor has constraint 7, which the later message calls a project
			' constraint task, and in that case the link is refused.
			If lPredTaskKey > 0 Then
				dr = f.GetTaskRow(lPredTaskKey)

				'Check if the selected predecessor is a constraint task
				If dr("taskConstraint") = 7 Then
					bHasPred = True
				End If

			End If

			' Only the project, name, description, parent, dates, duration, constraint, constraint
			' date, priority and calendar settings come from the request. The remaining columns
			' are fixed (for example TaskType 2, ScheduleTask 1 and PercCompSeparate 1) or null.
			d.RemoveParameters()
			d.AddParameter("@ProjectKey", SqlDbType.Int, 16, lProjectKey)
			d.AddParameter("@TaskID", SqlDbType.VarChar, 50, DBNull.Value)
			d.AddParameter("@TaskName", SqlDbType.VarChar, 300, taskUsers.Item("NewTaskName"))
			d.AddParameter("@Description", SqlDbType.VarChar, 6000, DBValue(taskUsers.Item("Description")))
			d.AddParameter("@TaskType", SqlDbType.SmallInt, 16, 2)
			d.AddParameter("@SummaryTaskKey", SqlDbType.Int, 16, DBValue(nParentTaskKey, 0))
			d.AddParameter("@HourlyRate", SqlDbType.Money, 16, 0)
			d.AddParameterDec("@Markup", 0)
			d.AddParameterDec("@IOCommission", 0)
			d.AddParameterDec("@BCCommission", 0)
			d.AddParameter("@ShowDescOnEst", SqlDbType.TinyInt, 16, 0)
			d.AddParameter("@ServiceKey", SqlDbType.Int, 16, DBNull.Value)
			d.AddParameter("@Taxable", SqlDbType.TinyInt, 16, 0)
			d.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, 0)
			d.AddParameter("@WorkTypeKey", SqlDbType.Int, 16, DBNull.Value)
			d.AddParameter("@BaseStart", SqlDbType.SmallDateTime, 16, DBNull.Value)
			d.AddParameter("@BaseComplete", SqlDbType.SmallDateTime, 16, DBNull.Value)
			d.AddParameter("@PlanStart", SqlDbType.SmallDateTime, 16, dtStart)
			d.AddParameter("@PlanComplete", SqlDbType.SmallDateTime, 16, dtFinish)
			d.AddParameter("@PlanDuration", SqlDbType.Int, 16, iDuration)
			d.AddParameter("@ActStart", SqlDbType.SmallDateTime, 16, DBNull.Value)
			d.AddParameter("@ActComplete", SqlDbType.SmallDateTime, 16, DBNull.Value)
			d.AddParameter("@PercComp", SqlDbType.Int, 16, 0)
			d.AddParameter("@TaskConstraint", SqlDbType.SmallInt, 16, iTaskConstraint)
			d.AddParameter("@Comments", SqlDbType.VarChar, 4000, DBNull.Value)
			d.AddParameter("@ScheduleTask", SqlDbType.TinyInt, 16, 1)
			d.AddParameter("@TrackBudget", SqlDbType.TinyInt, 16, 0)
			d.AddParameter("@HideFromClient", SqlDbType.TinyInt, 16, 0)
			d.AddParameter("@AllowAnyone", SqlDbType.TinyInt, 16, 0)
			d.AddParameter("@MasterTaskKey", SqlDbType.Int, 16, DBNull.Value)
			d.AddParameter("@ConstraintDate", SqlDbType.SmallDateTime, 16, dtConstraintDate)
			d.AddParameter("@ConstraintDayOfTheWeek", SqlDbType.Int, 16, DBNull.Value)
			d.AddParameter("@WorkAnyDay", SqlDbType.TinyInt, 16, 0)
			d.AddParameter("@PercCompSeparate", SqlDbType.TinyInt, 16, 1)
			d.AddParameter("@ProjectOrder", SqlDbType.Int, 16, DBNull.Value)
			d.AddParameter("@DisplayOrder", SqlDbType.Int, 16, DBNull.Value)
			d.AddParameter("@TaskLevel", SqlDbType.Int, 16, DBNull.Value)
			d.AddParameter("@TaskAssignmentTypeKey", SqlDbType.Int, 16, DBNull.Value)
			d.AddParameter("@Priority", SqlDbType.SmallInt, 16, taskUsers.Item("Priority"))
			d.AddParameter("@ShowOnCalendar", SqlDbType.TinyInt, 16, showOnCalendar)
			' Event start and end times are taken from StartTime and EndTime only when
			' ShowOnCalendar is nonzero; otherwise both are sent as null.
			If showOnCalendar = 0 Then
				d.AddParameter("@EventStart", SqlDbType.SmallDateTime, 16, DBNull.Value)
				d.AddParameter("@EventEnd", SqlDbType.SmallDateTime, 16, DBNull.Value)
			Else
				d.AddParameter("@EventStart", SqlDbType.SmallDateTime, 16, taskUsers.Item("StartTime"))
				d.AddParameter("@EventEnd", SqlDbType.SmallDateTime, 16, taskUsers.Item("EndTime"))
			End If
			d.AddParameter("@TimeZoneIndex", SqlDbType.Int, 16, DBNull.Value)
			d.AddParameter("@DueBy", SqlDbType.VarChar, 200, DBNull.Value)

			d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
			' The new task key comes back through this identity output and is read only after a
			' positive return value.
			d.AddIdentity("@oIdentity")

			d.ExecNonQuery("sptTaskInsert")

			Dim sm As New Framework.ScheduleMgr

			' A positive return value marks success. The codes -1, -3, -4 and -5 are mapped to
			' messages and set bProblem, which stops the user, predecessor and scheduling steps
			' below; other non-positive codes match no Case.
			If d.ReturnValue > 0 Then
				lTaskKey = d.GetIdentity("@oIdentity")
				response.Item("taskKey") = lTaskKey
				' A parent is attached only when TaskKey was positive. A failed SetSummaryTask
				' adds an error with ScheduleMgr's ErrorString but does not set bProblem, so the
				' later steps still run.
				If nParentTaskKey > 0 Then
					If Not sm.SetSummaryTask(lProjectKey, lTaskKey, nParentTaskKey, 0, 1) Then appendError("The Summary Task selected is not valid. " & sm.ErrorString, "row")
				End If
				sm.SetTrackBudget(lProjectKey, lTaskKey, 1, 1, True)

			Else
				Select Case d.ReturnValue
					Case -1
						appendError("The task id has already been used on the selected project.", "row")
						bProblem = True
					Case -3
						appendError("The task selected to be the summary task is not a valid summary task because of the constraint Duration Of Project selected on it.", "row")
						bProblem = True
					Case -4
						appendError("This task can not be a summary task because of the task constraint selected.", "row")
						bProblem = True
					Case -5
						appendError("This task can not have a summary task because of the task constraint selected.", "row")
						bProblem = True
				End Select

			End If
			' Each users entry becomes one sptTaskUserInsert for the new task key, with Hours
			' defaulting to 0 when null and the progress fields zeroed or null. An empty array
			' adds no task users, but Length is read, so the array itself must be present.
			If bProblem = False Then
				For y As Long = 0 To users.Length - 1
					Dim oUserUpdate As ASObject = users(y)

					d.RemoveParameters()
					d.AddParameter("@UserKey", SqlDbType.Int, 16, oUserUpdate.Item("UserKey"))
					d.AddParameter("@TaskKey", SqlDbType.Int, 16, lTaskKey)

					d.AddParameterDec("@Hours", OverrideNull(oUserUpdate.Item("Hours"), 0.0, 3))
					d.AddParameter("@PercComp", SqlDbType.Int, 16, 0)
					d.AddParameter("@ActStart", SqlDbType.SmallDateTime, 16, DBNull.Value)
					d.AddParameter("@ActComplete", SqlDbType.SmallDateTime, 16, DBNull.Value)
					d.AddParameter("@ReviewedByTraffic", SqlDbType.SmallInt, 16, 0)

					' @LoggedUserKey is the logged-in user, distinct from @UserKey, which is the
					' assignee taken from the users entry.
					d.AddParameter("@LoggedUserKey", SqlDbType.Int, 16, userKey)
					d.ExecNonQuery("sptTaskUserInsert")
				Next
			End If
			' The predecessor is added only when a key was sent, neither the new task's nor the
			' predecessor's constraint is 7, and CheckCircularPredecessor returns False. A True
			' from that check skips the insert without an error. Example: a new task with
			' constraint 2 and predecessor 900 with constraint 3 and no cycle gives one FS link,
			' lag 0, from 900 to the new task.
			If bProblem = False Then
				If lPredTaskKey > 0 Then
					If iTaskConstraint <> 7 Then
						If Not bHasPred Then
							If Not sm.CheckCircularPredecessor(lProjectKey, lTaskKey, lPredTaskKey, False) Then
								d.RemoveParameters()
								d.AddParameter("@TaskKey", SqlDbType.Int, 16, lTaskKey)
								d.AddParameter("@PredecessorKey", SqlDbType.Int, 16, lPredTaskKey)
								d.AddParameter("@Type", "FS")
								d.AddParameter("@Lag", SqlDbType.Int, 16, 0)
								d.AddIdentity("@oIdentity")
								d.ExecNonQuery("sptTaskPredecessorInsert")
							End If
						Else
							appendError("Selected predecessor is a project constraint task and can not be a predecessor.", "row")
						End If
					Else
						appendError("Task with constraint Duration of Project can not have a predecessor.", "row")
					End If
				End If
			End If

			If bProblem = False Then
				' Ordering and rescheduling run after the task, its users and its predecessor are
				' stored, so both passes work on the project including the new task.
				sm.SetTaskOrder(lProjectKey)

				sm.ScheduleProject(lProjectKey, Nothing, False)


				' Notifications go out only for SendNotifications = 1, and only for the new task:
				' its key is wrapped in a one-element array and passed as the task list.
				If OverrideBlank(taskUsers.Item("SendNotifications"), 0, "") = 1 Then
					Dim lTasks(0) As Long
					Dim tasks As Array
					lTasks(0) = lTaskKey
					tasks = lTasks
					Dim sm2 As New GALTEVIO.Framework.ScheduleMgr()


					f.SendAssignmentNotification(lProjectKey, 0, "You have been given the following assignments", "You have been given the following assignments.", s.UserKey, s.UserEmail, s.Culture, companyKey, tasks, False, True, False)

				End If
			End If
		Catch ex As Exception
			appendError(ex.Message, "row")
		End Try
		Return setResponse()
	End Function
	''' <summary>
	''' Saves the whole schedule edited on the client, and the order of steps matters. The stored
	''' task users are read first so reassignments can be logged afterwards; then the temp tables
	''' are created and filled and the project-level save procedure runs. On success, real keys are
	''' fetched from #NewKeys, custom fields are saved under those keys, deleted tasks lose their
	''' attachments and change events are logged. CheckProjectStatus runs at the end whether or not
	''' the save succeeded.
	''' </summary>
	Public Function updateSchedule(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response

		Dim f As New Framework.Functions
		Dim s As New DBSession
		Dim bError As Boolean
		Dim sSql As String
		Dim sError As String = ""
		Dim dtNewKeys As DataTable
		Dim cf As New Framework.CustomFields
		' Custom field values from cfData are prepared first but written only after
		' spScheduleFixActivityTaskKeys, when client-side task keys can be mapped to the stored
		' ones.
		cf.saveDataInit(d, parms.Item("cfData"))

		s.Load("user", userKey)
		project = parms.Item("project")
		projectUsers = parms.Item("projectUsers")
		deletedProjectUsers = parms.Item("deletedProjectUsers")
		tasks = parms.Item("tasks")
		deletedTasks = parms.Item("deletedTasks")
		taskUsers = parms.Item("taskUsers")
		deletedTaskUsers = parms.Item("deletedTaskUsers")
		predecessors = parms.Item("predecessors")
		deletedPredecessors = parms.Item("deletedPredecessors")
		audit = parms.Item("auditLog")

		Dim projectStatusNotes As String = ""
		Dim projectNumber As String = ""

		Dim projectKey As Long = OverrideBlank(project("ProjectKey"), 0, "")
		Dim projectStatusKey As Long = OverrideBlank(project("ProjectStatusKey"), 0, "")
		' prjRow holds the project as stored before this save, so its status, notes, dates and
		' owner values later serve as the old side of change checks; companyKey is replaced with
		' the project's company. If no row is found, oldProjectStatusKey stays 0, so any nonzero
		' new status is treated as a change.
		Dim prjRow As DataRow = f.GetProjectRow(projectKey)
		Dim oldProjectStatusKey, accountManager, officeKey As Long
		If prjRow IsNot Nothing Then
			companyKey = OverrideNull(prjRow("CompanyKey"), 0)
			oldProjectStatusKey = OverrideNull(prjRow("ProjectStatusKey"), 0)
			projectStatusNotes = OverrideNull(prjRow("StatusNotes"), "")
			accountManager = OverrideNull(prjRow("AccountManager"), 0)
			officeKey = OverrideNull(prjRow("OfficeKey"), 0)
			projectNumber = OverrideNull(prjRow("ProjectNumber"), "")
		End If

		d.RemoveParameters()
		d.AddParameter("@ProjectKey", projectKey)
		' This snapshot of the stored task users must be taken before the save overwrites them;
		' the reassignment loop below compares it with the incoming taskUsers.
		Dim oTaskUserView As DataView = d.ExecuteDataView("sptTaskUserGetList")

		' SQL Server drops # tables when the session that created them ends, so the connection is
		' kept open from table creation through the read of #NewKeys. Each exit path below sets
		' AutoCloseConnection back to True.
		d.AutoCloseConnection = False 'Put the connection in a pool

		' Both helpers add their own error text and stop at the first failure. The method then
		' returns without the save, the logging or CheckProjectStatus.
		If Not UpdateScheduleCreateTables() Then
			' There was a problem creating the temp tables, well get out of here.  Error information was 
			' already added to the response object
			d.AutoCloseConnection = True 'Disconnect from the database
			Return response
		End If

		If Not UpdateScheduleFillTables() Then
			d.AutoCloseConnection = True 'Disconnect from the database
			Return response
		End If

		' Only project-level values are parameters here; the tasks, predecessors, task users and
		' assignments for this save exist only in the # tables filled just above. Blank
		' working-day flags default to Monday through Friday on and the weekend off, and
		' ScheduleDirection defaults to 1.
		d.RemoveParameters()
		d.AddParameter("@ProjectKey", OverrideBlank(project.Item("ProjectKey"), 0, ""))
		d.AddParameter("@ProjectStatusKey", OverrideBlank(project.Item("ProjectStatusKey"), 0, ""))
		d.AddParameter("@StartDate", DBValue(OverrideBlank(project.Item("StartDate"), "")))
		d.AddParameter("@CompleteDate", DBValue(OverrideBlank(project.Item("CompleteDate"), "")))
		d.AddParameter("@ScheduleDirection", OverrideBlank(project.Item("ScheduleDirection"), 1, ""))
		d.AddParameter("@DetailedNotes", SqlDbType.VarChar, 4000, DBValue(OverrideBlank(project.Item("DetailedNotes"))))
		d.AddParameter("@WorkMon", OverrideBlank(project.Item("WorkMon"), 1, ""))
		d.AddParameter("@WorkTue", OverrideBlank(project.Item("WorkTue"), 1, ""))
		d.AddParameter("@WorkWed", OverrideBlank(project.Item("WorkWed"), 1, ""))
		d.AddParameter("@WorkThur", OverrideBlank(project.Item("WorkThur"), 1, ""))
		d.AddParameter("@WorkFri", OverrideBlank(project.Item("WorkFri"), 1, ""))
		d.AddParameter("@WorkSat", OverrideBlank(project.Item("WorkSat"), 0, ""))
		d.AddParameter("@WorkSun", OverrideBlank(project.Item("WorkSun"), 0, ""))
		d.AddParameter("@Duration", OverrideBlank(project.Item("Duration"), 0, ""))
		d.AddParameter("@PercComp", OverrideBlank(project.Item("PercComp"), 0, ""))
		d.AddParameter("@AutoIDTask", OverrideBlank(project.Item("AutoIDTask"), 0, ""))
		d.AddParameter("@SimpleSchedule", OverrideBlank(project.Item("SimpleSchedule"), 0, ""))
		d.AddParameter("@UserKey", userKey)
		Try
			d.ExecNonQuery("spScheduleFlashSaveDORLEMEX")

			' The return value is examined only when ErrorCount is 0. Code 1 is success, every
			' other value sets bError with a message, and -1 and -2 share the same
			' concurrent-change text.
			If d.ErrorCount = 0 Then
				'*** Check The Return Value ***
				Select Case d.ReturnValue
					Case 1
					Case -1
						appendError("The project could not be updated because the schedule has already been changed by somebody else prior to you.", "row")
						bError = True
					Case -2
						appendError("The project could not be updated because the schedule has already been changed by somebody else prior to you.", "row")
						bError = True
					Case -3
						appendError("There are transactions attached to some tasks that you are trying to delete.", "row")
						bError = True
					Case Else
						appendError("The project could not be updated, an error occurred while saving the schedule", "row")
						bError = True
				End Select
			End If
		Catch ex As Exception
			' A thrown error is handled like a failed return code: bError is set and the exception
			' text is appended to the generic message.
			bError = True
			sError = "The project could not be updated, an error occurred while saving the schedule."
			sError = sError + " " & ex.Message
			appendError(sError, "row")
		End Try

		If Not bError Then
			' A single "Schedule Updated" event records the save before keys are fixed, using the
			' project number read before the save.
			f.LogEvent(companyKey, userKey, "Project", projectKey, "Schedule Updated", projectKey, "Project " + projectNumber + " schedule was updated", projectNumber, "", 0)

			' This fixes some faulty keys that we may have created on the client for this save, so what gets returned is 
			' what is really in the db.  Get a list of the new keys and pass back to the client so it can update its data model.
			d.RemoveParameters()
			d.AddParameter("@ProjectKey", projectKey)
			d.AddParameter("@UpdateNewKeys", 1)
			d.AddParameter("@UserKey", userKey)
			d.ExecNonQuery("spScheduleFixActivityTaskKeys")

			sSql = "SELECT * FROM #NewKeys "

			d.RemoveParameters()
			dtNewKeys = d.ExecuteDataTable(CommandType.Text, sSql)
			data.Add("newKeys", dtNewKeys)

			' Only rows whose Entity is tTask are passed to the custom field remap. Example: a row
			' (tTask, -3, 5120) moves the custom field values entered for client task -3 onto
			' stored task 5120 before saveData writes them.
			Dim dvNewKeys As DataView = dtNewKeys.DefaultView
			For Each drv As DataRowView In dvNewKeys
				If OverrideNull(drv("Entity")) = "tTask" Then
					cf.setNewEntityKey(OverrideNull(drv("OldKey"), 0), OverrideNull(drv("NewKey"), 0))
				End If
			Next

			' saveData runs after the remap loop, so every tTask key in #NewKeys has already been
			' passed to setNewEntityKey.
			cf.saveData()
			cf.saveDataComplete("TaskAssignmentTypes", "tTask", "TaskKey", response, "CustomFieldKey")
		End If


		' Nothing after this point reads the # tables, so the connection can be released before
		' the attachment deletion and logging.
		d.AutoCloseConnection = True 'Disconnect from the database

		If Not bError Then
			' Attachments are removed only after a successful save, so a rejected save leaves the
			' deleted tasks' attachments in place.
			DeleteAttachmentsForDeletedTasks()

			Dim sProjectLoggedEvent As String = ""
			' Start-date events depend on the stored and incoming values. Both set but different,
			' or stored null and incoming set, logs "changed to"; stored set and incoming blank
			' logs "set to nothing"; both empty logs nothing. Example: stored 1 Feb and incoming 1
			' Feb compare equal through Date.Equals, so no event is written.
			If Not IsDBNull(prjRow("StartDate")) Then
				If OverrideBlank(project.Item("StartDate")).Length > 0 Then
					If Not Date.Equals(CDate(OverrideBlank(prjRow("StartDate"))), CDate(OverrideBlank(project.Item("StartDate")))) Then
						sProjectLoggedEvent = "Start Date was changed to " & FormatDate(OverrideBlank(project.Item("StartDate")), s.Culture, False)
						f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Start Date Changed", projectKey, sProjectLoggedEvent, projectNumber, "", 0)
					End If
				Else
					sProjectLoggedEvent = "Start Date was set to nothing on this project "
					f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Start Date Changed", projectKey, sProjectLoggedEvent, projectNumber, "", 0)
				End If
			Else
				If OverrideBlank(project.Item("StartDate")).Length > 0 Then
					sProjectLoggedEvent = "Start Date was changed to " & FormatDate(OverrideBlank(project.Item("StartDate")), s.Culture, False)
					f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Start Date Changed", projectKey, sProjectLoggedEvent, projectNumber, "", 0)
				End If
			End If

			Dim sProjectCompleteLoggedEvent As String = ""
			' The complete date uses the same three cases as the start date, with its own event
			' name.
			If Not IsDBNull(prjRow("CompleteDate")) Then
				If OverrideBlank(project.Item("CompleteDate")).Length > 0 Then
					If Not Date.Equals(CDate(OverrideBlank(prjRow("CompleteDate"))), CDate(OverrideBlank(project.Item("CompleteDate")))) Then
						sProjectCompleteLoggedEvent = "Complete Date was changed to " & FormatDate(OverrideBlank(project.Item("CompleteDate")), s.Culture, False)
						f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Project Complete Date Changed", projectKey, sProjectCompleteLoggedEvent, projectNumber, "", 0)
					End If
				Else
					sProjectCompleteLoggedEvent = "Complete Date was set to nothing on this project "
					f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Project Complete Date Changed", projectKey, sProjectCompleteLoggedEvent, projectNumber, "", 0)
				End If
			Else
				If OverrideBlank(project.Item("CompleteDate")).Length > 0 Then
					sProjectCompleteLoggedEvent = "Complete Date was changed to " & FormatDate(OverrideBlank(project.Item("CompleteDate")), s.Culture, False)
					f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Project Complete Date Changed", projectKey, sProjectCompleteLoggedEvent, projectNumber, "", 0)
				End If
			End If


			' Each incoming task user is matched to the stored snapshot by TaskUserKey; new rows
			' whose key is not in the snapshot find nothing and are not logged. Despite their
			' names, sPreviousUser is built from the incoming row and sCurrentUser from the stored
			' one, so the text reads "reassigned to <incoming> from <stored>". Example: stored
			' UserKey 10 and incoming 12 log "<task> was reassigned to <user 12> from <user 10>".
			For Each tu As Object In taskUsers
				oTaskUserView.RowFilter = "TaskUserKey = " & OverrideBlank(tu("TaskUserKey"), 0, "").ToString
				If oTaskUserView.Count > 0 Then
					Dim sPreviousUser As String = ""
					Dim sCurrentUser As String = ""
					If OverrideBlank(oTaskUserView.Item(0).Item("UserKey"), 0, "") <> OverrideBlank(tu("UserKey"), 0, "") Then
						If OverrideBlank(tu("UserKey"), 0, "") > 0 Then
							sPreviousUser = f.GetUserName(tu("UserKey"))
						Else
							' When a side has no user, its service description stands in for the
							' name; when it has neither, that side stays blank.
							If OverrideBlank(tu("ServiceKey"), 0, "") > 0 Then sPreviousUser = f.GetServiceDescription(tu("ServiceKey"), "")
						End If
						If OverrideBlank(oTaskUserView.Item(0).Item("UserKey"), 0, "") > 0 Then
							sCurrentUser = f.GetUserName(oTaskUserView.Item(0).Item("UserKey"))
						Else
							If OverrideBlank(oTaskUserView.Item(0).Item("ServiceKey"), 0, "") > 0 Then sCurrentUser = f.GetServiceDescription(oTaskUserView.Item(0).Item("ServiceKey"), "")
						End If
						f.LogEvent(companyKey, userKey, "Project", projectKey, "Task Reassigned", projectKey, OverrideBlank(f.GetTaskName(tu("TaskKey"))) & " was reassigned to " & sPreviousUser & " from " & sCurrentUser, projectNumber, "", 0)
						Continue For
					Else
						' When the user keys match, a change is logged only if the incoming row
						' has no user and its ServiceKey differs from the stored one, that is, a
						' service-only assignment moved to another service.
						If OverrideBlank(tu("UserKey"), 0, "") = 0 And OverrideBlank(oTaskUserView.Item(0).Item("ServiceKey"), 0, "") <> OverrideBlank(tu("ServiceKey"), 0, "") Then
							If OverrideBlank(tu("ServiceKey"), 0, "") > 0 Then sPreviousUser = f.GetServiceDescription(tu("ServiceKey"), "")
							If OverrideBlank(oTaskUserView.Item(0).Item("ServiceKey"), 0, "") > 0 Then sCurrentUser = f.GetServiceDescription(oTaskUserView.Item(0).Item("ServiceKey"), "")
							f.LogEvent(companyKey, userKey, "Project", projectKey, "Task Reassigned", projectKey, OverrideBlank(f.GetTaskName(tu("TaskKey"))) & " was reassigned to " & sPreviousUser & " from " & sCurrentUser, projectNumber, "", 0)
							Continue For
						End If

					End If

				End If
			Next

			' Each auditLog string becomes its own event; nothing here checks or rewrites the
			' text.
			If audit.Length > 0 Then
				For i = 0 To audit.Length - 1
					f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Schedule Change", projectKey, audit(i), projectNumber, "", 0)
				Next i
			End If

		End If

		' Runs even after a failed save, comparing the status read from the stored project before
		' the save with the status sent by the client.
		CheckProjectStatus(projectKey, oldProjectStatusKey, projectStatusKey, accountManager, officeKey, projectStatusNotes)

		setEndTime()

		Return response
	End Function
	''' <summary>
	''' Follows the same staging, save and logging sequence as updateSchedule, with several
	''' differences. A failure in custom field setup is ignored, and projectUserServices and a
	''' "dirty" object are read. The save's return codes -1, -2, -8 and -9 get specific task and
	''' predecessor mismatch messages. Project assignment figures are recalculated after a
	''' successful save, and project user services are rewritten when dirty marks them as changed.
	''' </summary>
	Public Function updateScheduleProto(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response

		Dim f As New Framework.Functions
		Dim s As New DBSession
		Dim bError As Boolean
		Dim sSql As String
		Dim sError As String = ""
		Dim dtNewKeys As DataTable
		Dim cf As New Framework.CustomFields
		' Any exception from saveDataInit is discarded and the save goes on; cf.saveData is still
		' called after a successful save.
		Try
			cf.saveDataInit(d, parms.Item("cfData"))
		Catch ex As Exception

		End Try

		s.Load("user", userKey)
		project = parms.Item("project")
		projectUsers = parms.Item("projectUsers")
		deletedProjectUsers = parms.Item("deletedProjectUsers")
		tasks = parms.Item("tasks")
		deletedTasks = parms.Item("deletedTasks")
		taskUsers = parms.Item("taskUsers")
		deletedTaskUsers = parms.Item("deletedTaskUsers")
		predecessors = parms.Item("predecessors")
		deletedPredecessors = parms.Item("deletedPredecessors")
		projectUserServices = parms.Item("projectUserServices")
		audit = parms.Item("auditLog")

		' Here only the tProjectUserServices entry of dirty is read, so dirty itself must be sent
		' with the request.
		Dim dirty As ASObject = parms.Item("dirty")
		Dim projectStatusNotes As String = ""
		Dim projectNumber As String = ""

		Dim projectKey As Long = OverrideBlank(project("ProjectKey"), 0, "")
		Dim projectStatusKey As Long = OverrideBlank(project("ProjectStatusKey"), 0, "")
		' As in updateSchedule, the stored row supplies the old status, notes and dates used for
		' change logging after the save.
		Dim prjRow As DataRow = f.GetProjectRow(projectKey)
		Dim oldProjectStatusKey, accountManager, officeKey As Long
		If prjRow IsNot Nothing Then
			companyKey = OverrideNull(prjRow("CompanyKey"), 0)
			oldProjectStatusKey = OverrideNull(prjRow("ProjectStatusKey"), 0)
			projectStatusNotes = OverrideNull(prjRow("StatusNotes"), "")
			accountManager = OverrideNull(prjRow("AccountManager"), 0)
			officeKey = OverrideNull(prjRow("OfficeKey"), 0)
			projectNumber = OverrideNull(prjRow("ProjectNumber"), "")
		End If

		d.RemoveParameters()
		d.AddParameter("@ProjectKey", projectKey)
		' Read before the save so that reassignments can be detected afterwards.
		Dim oTaskUserView As DataView = d.ExecuteDataView("sptTaskUserGetList")

		' The # tables live only in this database session, so the connection stays open until
		' #NewKeys has been read.
		d.AutoCloseConnection = False 'Put the connection in a pool

		If Not UpdateScheduleCreateTables() Then
			' There was a problem creating the temp tables, well get out of here.  Error information was 
			' already added to the response object
			d.AutoCloseConnection = True 'Disconnect from the database
			Return response
		End If

		If Not UpdateScheduleFillTables() Then
			d.AutoCloseConnection = True 'Disconnect from the database
			Return response
		End If

		d.RemoveParameters()
		d.AddParameter("@ProjectKey", OverrideBlank(project.Item("ProjectKey"), 0, ""))
		d.AddParameter("@ProjectStatusKey", OverrideBlank(project.Item("ProjectStatusKey"), 0, ""))
		d.AddParameter("@StartDate", DBValue(OverrideBlank(project.Item("StartDate"), "")))
		d.AddParameter("@CompleteDate", DBValue(OverrideBlank(project.Item("CompleteDate"), "")))
		d.AddParameter("@ScheduleDirection", OverrideBlank(project.Item("ScheduleDirection"), 1, ""))
		d.AddParameter("@DetailedNotes", SqlDbType.VarChar, 4000, DBValue(OverrideBlank(project.Item("DetailedNotes"))))
		d.AddParameter("@WorkMon", OverrideBlank(project.Item("WorkMon"), 1, ""))
		d.AddParameter("@WorkTue", OverrideBlank(project.Item("WorkTue"), 1, ""))
		d.AddParameter("@WorkWed", OverrideBlank(project.Item("WorkWed"), 1, ""))
		d.AddParameter("@WorkThur", OverrideBlank(project.Item("WorkThur"), 1, ""))
		d.AddParameter("@WorkFri", OverrideBlank(project.Item("WorkFri"), 1, ""))
		d.AddParameter("@WorkSat", OverrideBlank(project.Item("WorkSat"), 0, ""))
		d.AddParameter("@WorkSun", OverrideBlank(project.Item("WorkSun"), 0, ""))
		d.AddParameter("@Duration", OverrideBlank(project.Item("Duration"), 0, ""))
		d.AddParameter("@PercComp", OverrideBlank(project.Item("PercComp"), 0, ""))
		d.AddParameter("@AutoIDTask", OverrideBlank(project.Item("AutoIDTask"), 0, ""))
		d.AddParameter("@SimpleSchedule", OverrideBlank(project.Item("SimpleSchedule"), 0, ""))
		d.AddParameter("@UserKey", userKey)
		Try
			' Task, predecessor, task-user and assignment data reach this procedure only through
			' the # tables filled above.
			d.ExecNonQuery("spScheduleFlashSaveDORLEMEX")

			If d.ErrorCount = 0 Then
				'*** Check The Return Value ***
				Select Case d.ReturnValue
					' Here the negative codes distinguish missing tasks (-1, -2) and missing
					' predecessors (-8, -9), on either side, from transactions on deleted tasks
					' (-3). Code 1 is success, and anything else gets the generic message.
					Case 1
					Case -1
						appendError("The project could not be updated because a task exists in the database that is not in the current project tasks.", "row")
						bError = True
					Case -2
						appendError("The project could not be updated because a task exists in the current project tasks but is not found in database.", "row")
						bError = True
					Case -3
						appendError("There are transactions attached to some tasks that you are trying to delete.", "row")
						bError = True
					Case -8
						appendError("The project could not be updated because a task predecessor exists in the database that is not in the current task predecessors.", "row")
						bError = True
					Case -9
						appendError("The project could not be updated because a task predecessor exists in the current task predecessors but is not found in the database.", "row")
						bError = True
					Case Else
						appendError("The project could not be updated, an error occurred while saving the schedule", "row")
						bError = True
				End Select
			End If
		Catch ex As Exception
			bError = True
			sError = "The project could not be updated, an error occurred while saving the schedule."
			sError = sError + " " & ex.Message
			appendError(sError, "row")
		End Try

		If Not bError Then
			f.LogEvent(companyKey, userKey, "Project", projectKey, "Schedule Updated", projectKey, "Project " + projectNumber + " schedule was updated", projectNumber, "", 0)

			' This fixes some faulty keys that we may have created on the client for this save, so what gets returned is 
			' what is really in the db.  Get a list of the new keys and pass back to the client so it can update its data model.
			d.RemoveParameters()
			d.AddParameter("@ProjectKey", projectKey)
			d.AddParameter("@UpdateNewKeys", 1)
			d.AddParameter("@UserKey", userKey)
			' After the fix-up, #NewKeys holds the old-to-new key pairs that are read next on the
			' same connection.
			d.ExecNonQuery("spScheduleFixActivityTaskKeys")

			sSql = "SELECT * FROM #NewKeys "

			d.RemoveParameters()
			dtNewKeys = d.ExecuteDataTable(CommandType.Text, sSql)
			data.Add("newKeys", dtNewKeys)

			' Uses the same tTask-only remap as updateSchedule, so custom field values follow
			' tasks whose keys changed during the save.
			Dim dvNewKeys As DataView = dtNewKeys.DefaultView
			For Each drv As DataRowView In dvNewKeys
				If OverrideNull(drv("Entity")) = "tTask" Then
					cf.setNewEntityKey(OverrideNull(drv("OldKey"), 0), OverrideNull(drv("NewKey"), 0))
				End If
			Next

			cf.saveData()
			cf.saveDataComplete("TaskAssignmentTypes", "tTask", "TaskKey", response, "CustomFieldKey")
		End If

		d.AutoCloseConnection = True 'Disconnect from the database

		' Skipped on failure; the recalculation is given projectKey and the company read from the
		' stored project row.
		If Not bError Then
			'Now that the assignments have been saved, update the financials for these projects
			f.recalcProjectAssignmentBuckets(projectKey, companyKey, userKey, False)
		End If

		' This step sits outside the bError checks, so even a failed schedule save still deletes
		' and reinserts the project's user services when the flag is 1.
		If OverrideBlank(dirty("tProjectUserServices")) = 1 Then
			updateProjectServices(projectKey)
		End If

		If Not bError Then
			' The attachment cleanup and the date, reassignment and audit logging below repeat the
			' rules of updateSchedule.
			DeleteAttachmentsForDeletedTasks()

			Dim sProjectLoggedEvent As String = ""
			If Not IsDBNull(prjRow("StartDate")) Then
				If OverrideBlank(project.Item("StartDate")).Length > 0 Then
					If Not Date.Equals(CDate(OverrideBlank(prjRow("StartDate"))), CDate(OverrideBlank(project.Item("StartDate")))) Then
						sProjectLoggedEvent = "Start Date was changed to " & FormatDate(OverrideBlank(project.Item("StartDate")), s.Culture, False)
						f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Start Date Changed", projectKey, sProjectLoggedEvent, projectNumber, "", 0)
					End If
				Else
					sProjectLoggedEvent = "Start Date was set to nothing on this project "
					f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Start Date Changed", projectKey, sProjectLoggedEvent, projectNumber, "", 0)
				End If
			Else
				If OverrideBlank(project.Item("StartDate")).Length > 0 Then
					sProjectLoggedEvent = "Start Date was changed to " & FormatDate(OverrideBlank(project.Item("StartDate")), s.Culture, False)
					f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Start Date Changed", projectKey, sProjectLoggedEvent, projectNumber, "", 0)
				End If
			End If

			Dim sProjectCompleteLoggedEvent As String = ""
			If Not IsDBNull(prjRow("CompleteDate")) Then
				If OverrideBlank(project.Item("CompleteDate")).Length > 0 Then
					If Not Date.Equals(CDate(OverrideBlank(prjRow("CompleteDate"))), CDate(OverrideBlank(project.Item("CompleteDate")))) Then
						sProjectCompleteLoggedEvent = "Complete Date was changed to " & FormatDate(OverrideBlank(project.Item("CompleteDate")), s.Culture, False)
						f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Project Complete Date Changed", projectKey, sProjectCompleteLoggedEvent, projectNumber, "", 0)
					End If
				Else
					sProjectCompleteLoggedEvent = "Complete Date was set to nothing on this project "
					f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Project Complete Date Changed", projectKey, sProjectCompleteLoggedEvent, projectNumber, "", 0)
				End If
			Else
				If OverrideBlank(project.Item("CompleteDate")).Length > 0 Then
					sProjectCompleteLoggedEvent = "Complete Date was changed to " & FormatDate(OverrideBlank(project.Item("CompleteDate")), s.Culture, False)
					f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Project Complete Date Changed", projectKey, sProjectCompleteLoggedEvent, projectNumber, "", 0)
				End If
			End If


			For Each tu As Object In taskUsers
				oTaskUserView.RowFilter = "TaskUserKey = " & OverrideBlank(tu("TaskUserKey"), 0, "").ToString
				If oTaskUserView.Count > 0 Then
					Dim sPreviousUser As String = ""
					Dim sCurrentUser As String = ""
					If OverrideBlank(oTaskUserView.Item(0).Item("UserKey"), 0, "") <> OverrideBlank(tu("UserKey"), 0, "") Then
						If OverrideBlank(tu("UserKey"), 0, "") > 0 Then
							sPreviousUser = f.GetUserName(tu("UserKey"))
						Else
							If OverrideBlank(tu("ServiceKey"), 0, "") > 0 Then sPreviousUser = f.GetServiceDescription(tu("ServiceKey"), "")
						End If
						If OverrideBlank(oTaskUserView.Item(0).Item("UserKey"), 0, "") > 0 Then
							sCurrentUser = f.GetUserName(oTaskUserView.Item(0).Item("UserKey"))
						Else
							If OverrideBlank(oTaskUserView.Item(0).Item("ServiceKey"), 0, "") > 0 Then sCurrentUser = f.GetServiceDescription(oTaskUserView.Item(0).Item("ServiceKey"), "")
						End If
						f.LogEvent(companyKey, userKey, "Project", projectKey, "Task Reassigned", projectKey, OverrideBlank(f.GetTaskName(tu("TaskKey"))) & " was reassigned to " & sPreviousUser & " from " & sCurrentUser, projectNumber, "", 0)
						Continue For
					Else
						If OverrideBlank(tu("UserKey"), 0, "") = 0 And OverrideBlank(oTaskUserView.Item(0).Item("ServiceKey"), 0, "") <> OverrideBlank(tu("ServiceKey"), 0, "") Then
							If OverrideBlank(tu("ServiceKey"), 0, "") > 0 Then sPreviousUser = f.GetServiceDescription(tu("ServiceKey"), "")
							If OverrideBlank(oTaskUserView.Item(0).Item("ServiceKey"), 0, "") > 0 Then sCurrentUser = f.GetServiceDescription(oTaskUserView.Item(0).Item("ServiceKey"), "")
							f.LogEvent(companyKey, userKey, "Project", projectKey, "Task Reassigned", projectKey, OverrideBlank(f.GetTaskName(tu("TaskKey"))) & " was reassigned to " & sPreviousUser & " from " & sCurrentUser, projectNumber, "", 0)
							Continue For
						End If

					End If

				End If
			Next

			If audit.Length > 0 Then
				For i = 0 To audit.Length - 1
					f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Schedule Change", projectKey, audit(i), projectNumber, "", 0)
				Next i
			End If

		End If

		' Runs whether or not the save succeeded.
		CheckProjectStatus(projectKey, oldProjectStatusKey, projectStatusKey, accountManager, officeKey, projectStatusNotes)

		setEndTime()

		Return response
	End Function
	''' <summary>
	''' Saves only project assignments and user services, each gated by its own flag in dirty. For
	''' assignments it creates the same #tAssignment and #NewKeys tables as a schedule save and
	''' fills #tAssignment from projectUsers and deletedProjectUsers. It then runs
	''' sptAssignmentInsertMultiple for the project and returns the #NewKeys rows as "newKeys".
	''' Unlike UpdateScheduleFillTables, an error inside the loops is appended and the loop
	''' continues.
	''' </summary>
	Public Function updateRoles(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response

		Dim f As New Framework.Functions
		Dim sSQLCmd As String

		Dim lAssignmentKey As Long
		Dim sError As String = ""
		project = parms.Item("project")
		Dim lProjectKey As Long = OverrideBlank(project("ProjectKey"), 0, "")
		projectUsers = parms.Item("projectUsers")
		deletedProjectUsers = parms.Item("deletedProjectUsers")
		projectUserServices = parms.Item("projectUserServices")
		Dim dirty As ASObject = parms.Item("dirty")

		If OverrideBlank(dirty("tAssignment")) = 1 Then

			' The # tables below exist only for this session, so the connection stays open until
			' #NewKeys has been read.
			d.AutoCloseConnection = False

			' Create a temp table to hold the new assignments and plugs
			sSQLCmd = "create table #tAssignment ( "
			sSQLCmd &= "AssignmentKey int null"
			sSQLCmd &= ", UserKey int null"
			sSQLCmd &= ", HourlyRate money null"
			sSQLCmd &= ", Action int null)"

			Try
				d.RemoveParameters()
				d.ExecNonQuery(CommandType.Text, sSQLCmd, True)
			Catch ex As Exception
				appendError("The schedule could not be updated, #tAssignment creation failed", "row")
			End Try

			' create a temp table to track lookups of old keys to new keys for client sync
			sSQLCmd = "create table #NewKeys ( "
			sSQLCmd &= "Entity VARCHAR(50) null"
			sSQLCmd &= ", OldKey int null"
			sSQLCmd &= ", NewKey int null)"

			Try
				d.RemoveParameters()
				d.ExecNonQuery(CommandType.Text, sSQLCmd, True)
			Catch ex As Exception
				appendError("The schedule could not be updated, #tNewKeys creation failed", "row")
			End Try

			' errorsExist is checked once, after both tables are created. Later insert or
			' procedure failures add errors but do not stop the remaining steps, and newKeys is
			' still returned.
			If Not errorsExist Then
				' insert into the new assignments
				For Each oUser As Object In projectUsers
					d.RemoveParameters()

					sSQLCmd = "INSERT #tAssignment (AssignmentKey, UserKey, Action) VALUES ("
					sSQLCmd &= OverrideBlank(oUser("AssignmentKey"), 0, "")
					sSQLCmd &= ", " & OverrideBlank(oUser("UserKey"), 0, "")

					'set action to 1 if assignment is a plug, otherwise 2
					Try
						' Example: AssignmentKey -2 for user 15 gives "INSERT #tAssignment
						' (AssignmentKey, UserKey, Action) VALUES (-2, 15, 1)", while key 340
						' gives "(340, 15, 2)". HourlyRate is never set and stays null.
						If OverrideBlank(oUser("AssignmentKey"), 0, "") < 0 Then
							sSQLCmd &= ", 1)"
						Else
							sSQLCmd &= ", 2)"
						End If
						d.ExecNonQuery(CommandType.Text, sSQLCmd, True)
					Catch ex As Exception
						appendError("The schedule could not be updated, error inserting into #tAssignments", "row")
					End Try
				Next
				' add any assignments that were deleted
				For Each oUser As Object In deletedProjectUsers
					d.RemoveParameters()
					sSQLCmd = "INSERT #tAssignment (AssignmentKey, UserKey, Action) VALUES ("
					lAssignmentKey = OverrideBlank(oUser("AssignmentKey"), 0, "")
					' Deleted assignments with a key of 0 or below were never stored, so they are
					' skipped; positive keys go in with Action 3.
					If lAssignmentKey > 0 Then
						sSQLCmd &= lAssignmentKey
						sSQLCmd &= ", " & OverrideBlank(oUser("UserKey"), 0, "")
						sSQLCmd &= ", 3)"
					Else
						Continue For
					End If

					Try
						d.ExecNonQuery(CommandType.Text, sSQLCmd, True)
					Catch ex As Exception
						appendError("The schedule could not be updated, error inserting deleted assignments", "row")
					End Try
				Next

				' save the new assignments
				d.RemoveParameters()
				d.AddParameter("@ProjectKey", lProjectKey)
				Try
					d.ExecNonQuery("sptAssignmentInsertMultiple")
				Catch ex As Exception
					appendError("The schedule could not be updated, updates of assignments failed", "row")
				End Try

				' put new keys into a table for client side sync compare
				sSQLCmd = "SELECT * FROM #NewKeys "
				d.RemoveParameters()
				Dim dtNewKeys As DataTable = d.ExecuteDataTable(CommandType.Text, sSQLCmd)

				data.Add("newKeys", dtNewKeys)

			End If

			d.AutoCloseConnection = True
		End If

		' Handled independently of the tAssignment flag, after AutoCloseConnection has been set
		' back to True.
		If OverrideBlank(dirty("tProjectUserServices")) = 1 Then
			updateProjectServices(lProjectKey)
		End If

		setEndTime()

		Return response
	End Function

	''' <summary>
	''' Replaces the project's user services by deleting and reinserting: one delete call for the
	''' project, then one insert per projectUserServices entry with its UserKey and ServiceKey.
	''' Example: two entries give one delete and two inserts, and a Nothing array means only the
	''' delete call runs.
	''' </summary>
	Private Sub updateProjectServices(ByVal projectKey As Long)
		'***PROJECT USER SERVICES***
		d.RemoveParameters()
		d.AddParameter("@ProjectKey", projectKey)
		d.ExecNonQuery("sptProjectUserServicesDelete")
		If projectUserServices IsNot Nothing Then
			For i As Integer = 0 To projectUserServices.Length - 1
				d.RemoveParameters()
				d.AddParameter("@ProjectKey", projectKey)
				d.AddParameter("@UserKey", projectUserServices(i)("UserKey"))
				d.AddParameter("@ServiceKey", projectUserServices(i)("ServiceKey"))
				d.ExecNonQuery("sptProjectUserServicesInsertIndividual")
			Next
		End If
	End Sub

	''' <summary>
	''' Creates five session # tables in a fixed order: #tTask, #tTaskPredecessor, #tTaskUser,
	''' #tAssignment and #NewKeys. It returns False at the first failure after appending an error,
	''' and tables created before the failure remain. Every column is nullable, so the deleted-row
	''' inserts can supply just a key and Action 3.
	''' </summary>
	Private Function UpdateScheduleCreateTables() As Boolean
		Dim sSQLCmd As String

		d.RemoveParameters()

		' Create a temp table to hold the tasks and the deleted tasks
		sSQLCmd = "create table #tTask ( "
		' Besides the task columns, #tTask carries NewTaskKey, NewSummaryTaskKey and
		' NewBudgetTaskKey, plus Action, which the deleted-task insert sets to 3.
		sSQLCmd &= " TaskKey int null "
		sSQLCmd &= ",ProjectKey int null"
		sSQLCmd &= ",TaskID varchar(30) null"
		sSQLCmd &= ",TaskName varchar(500) null"
		sSQLCmd &= ",Description varchar(6000) null"
		sSQLCmd &= ",TaskType smallint null"
		sSQLCmd &= ",SummaryTaskKey int null"
		sSQLCmd &= ",BudgetTaskKey int null"
		' vbTab only separates the column name from its type inside the SQL text.
		sSQLCmd &= ",HourlyRate" & vbTab & "money null"
		sSQLCmd &= ",Markup decimal(24,4) null"
		sSQLCmd &= ",IOCommission decimal(24,4) null"
		sSQLCmd &= ",BCCommission decimal(24,4) null"
		sSQLCmd &= ",ShowDescOnEst tinyint null"
		sSQLCmd &= ",ServiceKey int null"
		sSQLCmd &= ",Taxable tinyint null"
		sSQLCmd &= ",Taxable2 tinyint null"
		sSQLCmd &= ",WorkTypeKey int null"
		sSQLCmd &= ",BaseStart smalldatetime null"
		sSQLCmd &= ",BaseComplete smalldatetime null"
		sSQLCmd &= ",PlanStart smalldatetime null"
		sSQLCmd &= ",PlanComplete smalldatetime null"
		sSQLCmd &= ",PlanDuration int null"
		sSQLCmd &= ",ActStart smalldatetime null"
		sSQLCmd &= ",ActComplete smalldatetime null"
		sSQLCmd &= ",PercComp int null"
		sSQLCmd &= ",TaskConstraint smallint null"
		sSQLCmd &= ",Comments varchar(4000) null"
		sSQLCmd &= ",ScheduleTask tinyint null"
		sSQLCmd &= ",TrackBudget tinyint null"
		sSQLCmd &= ",MoneyTask tinyint null"
		sSQLCmd &= ",HideFromClient tinyint null"
		sSQLCmd &= ",AllowAnyone tinyint null"
		sSQLCmd &= ",MasterTaskKey int null"
		sSQLCmd &= ",ConstraintDate smalldatetime null"
		sSQLCmd &= ",WorkAnyDay int null"
		sSQLCmd &= ",PercCompSeparate int null"
		sSQLCmd &= ",ProjectOrder int null"
		sSQLCmd &= ",DisplayOrder int null"
		sSQLCmd &= ",TaskLevel int null"
		sSQLCmd &= ",TaskAssignmentTypeKey int null"
		sSQLCmd &= ",Priority int null"
		sSQLCmd &= ",ShowOnCalendar int null"
		sSQLCmd &= ",EventStart smalldatetime null"
		sSQLCmd &= ",EventEnd smalldatetime null"
		sSQLCmd &= ",TimeZoneIndex int null"
		sSQLCmd &= ",DueBy varchar(200) null"
		sSQLCmd &= ",ReviewedByTraffic int null"
		sSQLCmd &= ",ReviewedByDate smalldatetime null"
		sSQLCmd &= ",ReviewedByKey int null"
		sSQLCmd &= ",PredecessorsComplete int null"
		sSQLCmd &= ",CompletedByDate datetime null"
		sSQLCmd &= ",CompletedByKey int null"
		sSQLCmd &= ",NewTaskKey int null "
		sSQLCmd &= ",NewSummaryTaskKey int null "
		sSQLCmd &= ",NewBudgetTaskKey int null "
		sSQLCmd &= ",TaskStatus int null"
		sSQLCmd &= ",ScheduleNote varchar(200) null"
		sSQLCmd &= ",TimelineSegmentKey int null"
		sSQLCmd &= ",FromTaskKey int null"
		sSQLCmd &= ",Action int null"
		sSQLCmd &= ",ConstraintDayOfTheWeek int null"
		sSQLCmd &= ",ExcludeFromStatus tinyint null"
		sSQLCmd &= ",TimelineSegmentDisplayName varchar(200) null"
		sSQLCmd &= ",TCProjectStatusKey int null"
		sSQLCmd &= ",AllowAllocatedHours tinyint null)"

		Try
			d.ExecNonQuery(CommandType.Text, sSQLCmd, True)
		Catch ex As Exception
			appendError("The schedule could not be updated, #tTask creation failed", "row")
			Return False
		End Try

		'**Create Temp Table#3- Task Predecessors***
		sSQLCmd = "create table #tTaskPredecessor ( "
		' Deleted-predecessor rows fill only TaskPredecessorKey and Action; live predecessors also
		' fill the link columns.
		sSQLCmd &= " TaskPredecessorKey int null "
		sSQLCmd &= ",TaskKey int null"
		sSQLCmd &= ",PredecessorKey int null"
		sSQLCmd &= ",Type varchar(10) null"
		sSQLCmd &= ",Lag int null"
		sSQLCmd &= ",InWeeks tinyint null"
		sSQLCmd &= ",ValidKeys smallint null"
		sSQLCmd &= ",Action int null)"

		Try
			d.ExecNonQuery(CommandType.Text, sSQLCmd, True)
		Catch ex As Exception
			appendError("The schedule could not be updated, #tTaskPredecessor creation failed", "row")
			Return False
		End Try

		'**Create Temp Table#4- Task Users***
		sSQLCmd = "create table #tTaskUser ( "
		' TaskUserKey is the only column the deleted task-user rows fill, apart from Action.
		sSQLCmd &= " UserKey int null "
		sSQLCmd &= ",TaskKey int null "
		sSQLCmd &= ",Hours decimal(24, 4) null"
		sSQLCmd &= ",PercComp int null"
		sSQLCmd &= ",ActStart smalldatetime null"
		sSQLCmd &= ",ActComplete smalldatetime null"
		sSQLCmd &= ",ReviewedByTraffic int null"
		sSQLCmd &= ",ReviewedByDate smalldatetime null"
		sSQLCmd &= ",ReviewedByKey int null "
		sSQLCmd &= ",CompletedByDate datetime null"
		sSQLCmd &= ",CompletedByKey int null"
		sSQLCmd &= ",TaskUserKey int null"
		sSQLCmd &= ",ServiceKey int null"
		sSQLCmd &= ",Subject varchar(500) null"
		sSQLCmd &= ",Description text null"
		sSQLCmd &= ",Comments varchar(4000) null"
		sSQLCmd &= ",DeliverableKey int null "

		sSQLCmd &= ",APlanStart smalldatetime null "
		sSQLCmd &= ",APlanComplete smalldatetime null "
		sSQLCmd &= ",ADescription varchar(MAX) null "

		sSQLCmd &= ",ManualAdjustment tinyint null"
		sSQLCmd &= ",PercAssigned int null"
		sSQLCmd &= ",Action int null)"
		Try
			d.ExecNonQuery(CommandType.Text, sSQLCmd, True)
		Catch ex As Exception
			appendError("The schedule could not be updated, #tTaskUser creation failed", "row")
			Return False
		End Try

		' Create a temp table to hold the new assignments and plugs
		sSQLCmd = "create table #tAssignment ( "
		' The layout matches the #tAssignment built in updateRoles, so the same insert statements
		' fill it in both places.
		sSQLCmd &= "AssignmentKey int null"
		sSQLCmd &= ", UserKey int null"
		sSQLCmd &= ", HourlyRate money null"
		sSQLCmd &= ", Action int null)"

		Try
			d.ExecNonQuery(CommandType.Text, sSQLCmd, True)
		Catch ex As Exception
			appendError("The schedule could not be updated, #tAssignment creation failed", "row")
			Return False
		End Try

		' create a temp table to track lookups of old keys to new keys for client sync
		sSQLCmd = "create table #NewKeys ( "
		' #NewKeys starts empty here and is read back after spScheduleFixActivityTaskKeys on a
		' successful save.
		sSQLCmd &= "Entity VARCHAR(50) null"
		sSQLCmd &= ", OldKey int null"
		sSQLCmd &= ", NewKey int null)"

		Try
			d.ExecNonQuery(CommandType.Text, sSQLCmd, True)
		Catch ex As Exception
			appendError("The schedule could not be updated, a table creation failed", "row")
			Return False
		End Try

		Return True
	End Function

	''' <summary>
	''' Copies the request arrays held in the fields into the # tables in this order: tasks, deleted
	''' tasks, predecessors, deleted predecessors, task users, deleted task users, project
	''' assignments and deleted assignments. It returns False at the first failed insert with an
	''' error appended, so later arrays are not staged. Every array must be non-null because each is
	''' walked with For Each.
	''' </summary>
	Private Function UpdateScheduleFillTables() As Boolean
		Dim sSQLCmd As String
		Dim iShowOnCalendar As Integer
		Dim iScheduleTask As Integer
		Dim lTempValue As Long
		' TimeZoneIndex is taken from the logged-in user's row and stamped on every staged task;
		' 35 is used when the row is missing or its value is null.
		Dim iNewTimeZone As Long = 35
		Dim lDeletedTask As Long
		Dim lThisID As Long
		Dim lThisTaskKey As Long
		Dim lDeletedTaskKey As Long
		Dim f As New GALTEVIO.Framework.Functions
		Dim oPredecessor As Object
		Dim lDeletedPredKey As Long
		Dim sPlanStart As String
		Dim sPlanComplete As String
		Dim sTempEventStart As String
		Dim sTempEventEnd As String
		Dim sActStart As String
		Dim sActComplete As String
		Dim dr As DataRow = f.GetUserRow(userKey)

		If dr IsNot Nothing Then
			iNewTimeZone = OverrideNull(dr.Item("TimeZoneIndex"), 35)
		End If


		'***Fill Task Temp Table***
		For Each task As Object In tasks

			iScheduleTask = OverrideBlank(task("ScheduleTask"), 1, "")
			iShowOnCalendar = OverrideBlank(task("ShowOnCalendar"), 0, "")
			sPlanStart = OverrideBlank(task("PlanStart"), "")
			sPlanComplete = OverrideBlank(task("PlanComplete"), "")

			sTempEventStart = OverrideBlank(task("EventStart"), "")
			sTempEventEnd = OverrideBlank(task("EventEnd"), "")

			sActStart = OverrideBlank(task("ActStart"), "")
			sActComplete = OverrideBlank(task("ActComplete"), "")

			' Only the plan dates are passed through ShortDate with "MM/dd/yyyy"; base, actual,
			' constraint and event dates are passed on as received.
			If sPlanStart.Length > 0 Then
				sPlanStart = ShortDate(sPlanStart, "MM/dd/yyyy")
			End If
			If sPlanComplete.Length > 0 Then
				sPlanComplete = ShortDate(sPlanComplete, "MM/dd/yyyy")
			End If

			' A calendar task needs both event times: if either is blank, both are cleared and
			' ShowOnCalendar is sent as 0. Example: ShowOnCalendar 1 with EventStart set and
			' EventEnd blank stages the task with flag 0 and null event times.
			If iShowOnCalendar = 1 Then
				If (Len(sTempEventStart) = 0) Or (Len(sTempEventEnd) = 0) Then
					sTempEventStart = ""
					sTempEventEnd = ""
					iShowOnCalendar = 0
				End If
			End If
			' Unscheduled tasks (ScheduleTask 0) are staged with blank plan and actual dates,
			' whatever the client sent.
			If iScheduleTask = 0 Then
				sPlanStart = ""
				sPlanComplete = ""
				sActStart = ""
				sActComplete = ""
			End If
			d.RemoveParameters()
			d.AddParameter("@TaskKey", OverrideBlank(task("TaskKey"), 0, ""))
			d.AddParameter("@ProjectKey", OverrideBlank(task("ProjectKey"), 0, ""))
			d.AddParameter("@TaskID", DBValue(OverrideBlank(task("TaskID"), "")))
			d.AddParameter("@TaskName", OverrideBlank(task("TaskName"), ""))
			d.AddParameter("@Description", SqlDbType.VarChar, 6000, DBValue(OverrideBlank(task("Description"), "")))
			d.AddParameter("@TaskType", OverrideBlank(task("TaskType"), 2, ""))
			d.AddParameter("@SummaryTaskKey", OverrideBlank(task("SummaryTaskKey"), 0, ""))
			d.AddParameter("@BudgetTaskKey", OverrideBlank(task("BudgetTaskKey"), 0, ""))
			d.AddParameter("@HourlyRate", OverrideBlank(task("HourlyRate"), 0.0, "", 2))
			d.AddParameter("@Markup", OverrideBlank(task("Markup"), 0.0, "", 2))
			d.AddParameter("@IOCommission", OverrideBlank(task("IOCommission"), 0.0, "", 2))
			d.AddParameter("@BCCommission", OverrideBlank(task("BCCommission"), 0.0, "", 2))

			d.AddParameter("@ShowDescOnEst", OverrideBlank(task("ShowDescOnEst"), 0, ""))
			d.AddParameter("@ServiceKey", DBValue(task("ServiceKey"), 0))
			d.AddParameter("@Taxable", OverrideBlank(task("Taxable"), 0, ""))
			d.AddParameter("@Taxable2", OverrideBlank(task("Taxable2"), 0, ""))

			d.AddParameter("@WorkTypeKey", DBValue(task("WorkTypeKey"), 0))


			d.AddParameter("@BaseStart", DBValue(OverrideBlank(task("BaseStart"), "")))
			d.AddParameter("@BaseComplete", DBValue(OverrideBlank(task("BaseComplete"), "")))
			d.AddParameter("@PlanStart", DBValue(sPlanStart))
			d.AddParameter("@PlanComplete", DBValue(sPlanComplete))
			d.AddParameter("@PlanDuration", OverrideBlank(task("PlanDuration"), 0, ""))
			d.AddParameter("@ActStart", DBValue(sActStart))
			d.AddParameter("@ActComplete", DBValue(sActComplete))
			d.AddParameter("@PercComp", OverrideBlank(task("PercComp"), 0, ""))
			d.AddParameter("@TaskConstraint", OverrideBlank(task("TaskConstraint"), 0, ""))
			d.AddParameter("@Comments", DBValue(OverrideBlank(task("Comments"), "")))
			' ScheduleTask is read again from the task with the same default of 1, so it matches
			' iScheduleTask.
			d.AddParameter("@ScheduleTask", OverrideBlank(task("ScheduleTask"), 1, ""))
			d.AddParameter("@TrackBudget", OverrideBlank(task("TrackBudget"), 0, ""))
			d.AddParameter("@MoneyTask", OverrideBlank(task("MoneyTask"), 0, ""))
			d.AddParameter("@HideFromClient", OverrideBlank(task("HideFromClient"), 0, ""))
			d.AddParameter("@AllowAnyone", OverrideBlank(task("AllowAnyone"), 0, ""))
			d.AddParameter("@MasterTaskKey", DBValue(OverrideBlank(task("MasterTaskKey"), 0, "")))
			d.AddParameter("@ConstraintDate", DBValue(OverrideBlank(task("ConstraintDate"), "")))
			d.AddParameter("@WorkAnyDay", DBBoolValue(task("WorkAnyDay")))
			d.AddParameter("@PercCompSeparate", OverrideBlank(task("PercCompSeparate"), 0, ""))
			d.AddParameter("@ProjectOrder", OverrideBlank(task("ProjectOrder"), 0, ""))
			d.AddParameter("@DisplayOrder", OverrideBlank(task("DisplayOrder"), 0, ""))
			d.AddParameter("@TaskLevel", OverrideBlank(task("TaskLevel"), 0, ""))
			d.AddParameter("@TaskAssignmentTypeKey", DBValue(OverrideBlank(task("TaskAssignmentTypeKey"), 0, "")))
			d.AddParameter("@Priority", OverrideBlank(task("Priority"), 0, ""))
			d.AddParameter("@ShowOnCalendar", iShowOnCalendar)

			If iShowOnCalendar = 1 Then
				d.AddParameter("@EventStart", SqlDbType.SmallDateTime, 16, DBValue(sTempEventStart))
				d.AddParameter("@EventEnd", SqlDbType.SmallDateTime, 16, DBValue(sTempEventEnd))
			Else
				d.AddParameter("@EventStart", SqlDbType.SmallDateTime, 16, DBNull.Value)
				d.AddParameter("@EventEnd", SqlDbType.SmallDateTime, 16, DBNull.Value)
			End If
			d.AddParameter("@TimeZoneIndex", SqlDbType.Int, 16, iNewTimeZone)


			d.AddParameter("@DueBy", DBValue(OverrideBlank(task("DueBy"), "")))
			d.AddParameter("@ReviewedByTraffic", OverrideBlank(task("ReviewedByTraffic"), 0, ""))
			d.AddParameter("@UserKey", userKey)
			d.AddParameter("@PredecessorsComplete", OverrideBlank(task("PredecessorsComplete"), 0, ""))

			d.AddParameter("@TaskStatus", OverrideBlank(task("TaskStatus"), 1, ""))
			d.AddParameter("@ScheduleNote", OverrideBlank(task("ScheduleNote"), ""))
			d.AddParameter("@FromTaskKey", OverrideBlank(task("FromTaskKey"), 0, ""))
			d.AddParameter("@TimelineSegmentKey", OverrideBlank(task("TimelineSegmentKey"), 0, ""))
			d.AddParameter("@ConstraintDayOfTheWeek", OverrideBlank(task("ConstraintDayOfTheWeek"), 0, ""))
			d.AddParameter("@ExcludeFromStatus", OverrideBlank(task("ExcludeFromStatus"), 0, ""))
			d.AddParameter("@TimelineSegmentDisplayName", DBValue(OverrideBlank(task("TimelineSegmentDisplayName"), "")))
			d.AddParameter("@AllowAllocatedHours", DBBoolValue(task("AllowAllocatedHours")))
			Try
				d.ExecNonQuery("spScheduleFlashInsertTaskTemp")
			Catch ex As Exception
				appendError("The schedule could not be updated, error inserting into #tTask", "row")
				Return False
			End Try
		Next
		'***Fill Deleted Temp Table***
		For Each lDeletedTask In deletedTasks
			' The loop variable is the Long declared above, so each element is converted to Long.
			' Every element raises deletedTaskCount, but only keys above 0 get a row: {812, -4}
			' stages only (812, Action 3), while the count becomes 2.
			deletedTaskCount += 1
			d.RemoveParameters()
			sSQLCmd = "INSERT #tTask (TaskKey, Action) VALUES ("

			lDeletedTaskKey = OverrideBlank(lDeletedTask, 0, "")
			If lDeletedTaskKey > 0 Then
				sSQLCmd &= lDeletedTaskKey
				sSQLCmd &= ",3)"
				Try
					d.ExecNonQuery(CommandType.Text, sSQLCmd, True)
				Catch ex As Exception
					appendError("The schedule could not be updated, error inserting deleted tasks", "row")
					Return False
				End Try
			End If
		Next

		'***Insert to #tTaskPredecessor ...Actions -- Insert(1) or update(2) or delete(3)--

		For Each oPredecessor In predecessors
			' Predecessor rows with PredecessorKey 0 are skipped; Type defaults to "FS", and Lag
			' and InWeeks default to 0.
			If OverrideBlank(oPredecessor("PredecessorKey"), 0, "") <> 0 Then

				d.RemoveParameters()

				d.AddParameter("@TaskPredecessorKey", OverrideBlank(oPredecessor("TaskPredecessorKey"), 0, ""))
				d.AddParameter("@TaskKey", OverrideBlank(oPredecessor("TaskKey"), 0, ""))
				d.AddParameter("@PredecessorKey", OverrideBlank(oPredecessor("PredecessorKey"), 0, ""))
				d.AddParameter("@Type", OverrideBlank(oPredecessor("Type"), "FS"))
				d.AddParameter("@Lag", OverrideBlank(oPredecessor("Lag"), 0, ""))
				d.AddParameter("@InWeeks", OverrideBlank(oPredecessor("InWeeks"), 0, ""))
				Try
					d.ExecNonQuery("spScheduleFlashInsertTaskPredecessorTemp")
				Catch ex As Exception
					appendError("The schedule could not be updated, error inserting into #tTaskPredecessor", "row")
					Return False
				End Try
			End If
		Next

		'***Fill Deleted Temp Table***
		For Each lDeletedPredKey In deletedPredecessors
			' Deleted predecessors are identified only by TaskPredecessorKey; keys of 0 or below
			' are skipped.
			d.RemoveParameters()
			sSQLCmd = "INSERT #tTaskPredecessor (TaskPredecessorKey, Action) VALUES ("

			lThisID = OverrideBlank(lDeletedPredKey, 0, "")
			If lThisID > 0 Then
				sSQLCmd &= lThisID
				sSQLCmd &= ", 3)"

				Try
					d.ExecNonQuery(CommandType.Text, sSQLCmd, True)
				Catch ex As Exception
					appendError("The schedule could not be updated, error inserting deleted task predecessors", "row")
					Return False
				End Try
			End If
		Next

		'***Fill Temp Table#4- Task Users***
		For Each oTaskUser As Object In taskUsers
			' Hours defaults to 0.0 and PercComp to 0 when blank; @LoggedUserKey is the logged-in
			' user, not the assignee.
			d.RemoveParameters()
			d.AddParameter("@UserKey", DBValue(oTaskUser("UserKey"), 0))
			d.AddParameter("@TaskKey", DBValue(oTaskUser("TaskKey"), 0))
			d.AddParameter("@Hours", OverrideBlank(oTaskUser("Hours"), 0.0, "", 3))
			d.AddParameter("@PercComp", OverrideBlank(oTaskUser("PercComp"), 0, ""))
			d.AddParameter("@ActStart", DBValue(OverrideBlank(oTaskUser("ActStart"), "")))
			d.AddParameter("@ActComplete", DBValue(OverrideBlank(oTaskUser("ActComplete"), "")))
			d.AddParameter("@ReviewedByTraffic", OverrideBlank(oTaskUser("ReviewedByTraffic"), 0, ""))
			d.AddParameter("@LoggedUserKey", userKey)
			d.AddParameter("@TaskUserKey", OverrideBlank(oTaskUser("TaskUserKey"), 0, ""))
			d.AddParameter("@ServiceKey", DBValue(oTaskUser("ServiceKey"), 0))

			d.AddParameter("@Subject", DBValue(OverrideBlank(oTaskUser("Subject"))))
			d.AddParameter("@Description", DBValue(OverrideBlank(oTaskUser("Description"))))
			d.AddParameter("@Comments", DBValue(OverrideBlank(oTaskUser("Comments"))))

			d.AddParameter("@DeliverableKey", DBValue(oTaskUser("DeliverableKey"), 0))

			Try
				d.ExecNonQuery("spScheduleFlashInsertTaskUserTempDORLEMEX")
			Catch ex As Exception
				appendError("The schedule could not be updated, error inserting into #tTaskUser", "row")
				Return False
			End Try
		Next

		'***Fill Deleted Temp Table#4- Task Users***
		For Each oTaskUser As Long In deletedTaskUsers
			' The loop variable is declared As Long, so each deletedTaskUsers element must convert
			' to a number. Keys of 0 or below are skipped, and the rest get (TaskUserKey, 3).
			d.RemoveParameters()
			sSQLCmd = "INSERT #tTaskUser (TaskUserKey, Action) VALUES ("
			lThisTaskKey = OverrideBlank(oTaskUser, 0, "")
			If lThisTaskKey > 0 Then
				sSQLCmd &= lThisTaskKey
				sSQLCmd &= ", 3)"
				Try
					d.ExecNonQuery(CommandType.Text, sSQLCmd, True)
				Catch ex As Exception
					appendError("The schedule could not be updated, error inserting deleted task users", "row")
					Return False
				End Try
			End If
		Next

		' Uses the same assignment rows and actions as updateRoles, except that here a failed
		' insert stops the fill and returns False.
		For Each oUser As Object In projectUsers
			d.RemoveParameters()
			sSQLCmd = "INSERT #tAssignment (AssignmentKey, UserKey, Action) VALUES ("
			sSQLCmd &= OverrideBlank(oUser("AssignmentKey"), 0, "")
			sSQLCmd &= ", " & OverrideBlank(oUser("UserKey"), 0, "")

			'set action to 1 if assignment is a plug, otherwise 2
			Try
				If OverrideBlank(oUser("AssignmentKey"), 0, "") < 0 Then
					sSQLCmd &= ", 1)"
				Else
					sSQLCmd &= ", 2)"
				End If
				d.ExecNonQuery(CommandType.Text, sSQLCmd, True)
			Catch ex As Exception
				appendError("The schedule could not be updated, error inserting into #tAssignments", "row")
				Return False
			End Try
		Next
		' add any assignments that were deleted
		For Each oUser As ASObject In deletedProjectUsers
			' Elements are typed ASObject here; only positive AssignmentKey values are staged,
			' with Action 3.
			d.RemoveParameters()

			sSQLCmd = "INSERT #tAssignment (AssignmentKey, UserKey, Action) VALUES ("
			lTempValue = OverrideBlank(oUser("AssignmentKey"), 0, "")
			If lTempValue > 0 Then
				sSQLCmd &= lTempValue
				sSQLCmd &= ", " & OverrideBlank(oUser("UserKey"), 0, "")
				sSQLCmd &= ", 3)"
				Try
					d.ExecNonQuery(CommandType.Text, sSQLCmd, True)
				Catch ex As Exception
					appendError("The schedule could not be updated, error inserting deleted deleted assignments", "row")
					Return False
				End Try
			End If
		Next

		Return True
	End Function
	''' <summary>
	''' Deletes attachments linked to the tasks removed in this save, relying on deletedTaskCount
	''' and deletedTasks from UpdateScheduleFillTables in the same request. The key list starts with
	''' "0" so the IN clause is never empty. For example, deletedTasks {812, 0, 907} gives "0, 812,
	''' 907", while a list with no positive keys leaves "0" and exits before querying.
	''' </summary>
	Private Sub DeleteAttachmentsForDeletedTasks()
		'***** DELETE ATTACHMENTS AND RELATED HISTORY *****
		If deletedTaskCount = 0 Then Exit Sub
		Dim f As New Framework.Functions
		Dim sDeletedTaskKeys As String = "0"
		Dim sTemp As String
		Dim lTemp As Long
		For Each lDeletedTaskKey As Long In deletedTasks
			lTemp = OverrideBlank(lDeletedTaskKey, 0, "")
			If lTemp > 0 Then sDeletedTaskKeys &= ", " & lTemp
		Next
		If sDeletedTaskKeys = "0" Then Exit Sub
		sTemp = "SELECT AttachmentKey FROM tAttachment (NOLOCK) WHERE AssociatedEntity = 'Task' AND EntityKey in ( " & sDeletedTaskKeys & ") "
		d.RemoveParameters()
		Dim oDataView As DataView = d.ExecuteDataView(CommandType.Text, sTemp)
		' No matching attachment rows means nothing to delete; otherwise DeleteAttachment is
		' called once per AttachmentKey.
		If d.Populated = False Then Exit Sub
		For Each drv As DataRowView In oDataView
			Dim lAttachmentKey As Long = OverrideNull(drv.Item("AttachmentKey"), 0)
			f.DeleteAttachment(lAttachmentKey, companyKey, userKey)
		Next
	End Sub
	''' <summary>
	''' Acts only when the stored and submitted status keys differ: it looks up both status names,
	''' logs an "Update Project Status" event and sends the status-change mail. Example: old key 3
	''' and new key 5 log "Prior Status: &lt;name of 3&gt;  Current Status: &lt;name of 5&gt;", with
	''' a Status Notes line added when notes are present. Equal keys do nothing.
	''' </summary>
	Private Function CheckProjectStatus(ByVal projectKey As Long, ByVal oldProjectStatusKey As Long, ByVal projectStatusKey As Long, ByVal accountManager As Long, ByVal officeKey As Long, ByVal statusNotes As String) As String

		Dim f As New GALTEVIO.Framework.Functions

		' check for project status change event for logging
		Dim dr As DataRow
		Dim sCurrentStatus As String
		Dim sPriorStatus As String
		Dim sText As String
		Dim s As New GALTEVIO.Framework.DBSession

		s.Load("user", userKey)

		If oldProjectStatusKey <> projectStatusKey Then
			d.RemoveParameters()
			' Each lookup leaves its name unset when no row comes back, and concatenating Nothing
			' yields an empty string, so the text still builds with a blank side.
			d.AddParameter("@ProjectStatusKey", SqlDbType.Int, projectStatusKey)
			dr = d.ExecuteDataRow("sptProjectStatusGet")
			If d.Populated Then
				If Not dr Is Nothing Then
					sCurrentStatus = dr.Item("ProjectStatus")
				End If
			End If

			d.RemoveParameters()
			d.AddParameter("@ProjectStatusKey", SqlDbType.Int, oldProjectStatusKey)
			dr = d.ExecuteDataRow("sptProjectStatusGet")
			If d.Populated Then
				If Not dr Is Nothing Then
					sPriorStatus = dr.Item("ProjectStatus")
				End If
			End If

			sText = "Prior Status: " & sPriorStatus & "  Current Status: " & sCurrentStatus

			' statusNotes are the notes read from the project before the save, as passed in by the
			' callers.
			If Len(statusNotes) > 0 Then
				sText = sText & vbCrLf & "Status Notes: " & statusNotes
			End If

			f.LogEvent(s, "Project", projectKey, "Update Project Status", projectKey, sText, "", "", 0)

			' send status change notification
			SendProjectStatusChangeNotification(projectKey, accountManager, officeKey, oldProjectStatusKey, s)
		End If

	End Function

	''' <summary>
	''' Collects recipients from the UPDATESTATUS notification list for the company and project,
	''' adding each row with a valid email according to its Value rule. It then builds the body from
	''' the project setup email page and sends with SendIndividual set. Rows with a Value outside 1
	''' to 4 add no one.
	''' </summary>
	Private Sub SendProjectStatusChangeNotification(ByVal projectKey As Long, ByVal accountManager As Long, ByVal officeKey As Long, ByRef oldProjectStatusKey As Long, ByRef s As GALTEVIO.Framework.DBSession)

		d.RemoveParameters()
		d.AddParameter("@NotificationID", SqlDbType.VarChar, 20, "UPDATESTATUS")
		d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
		d.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
		Dim rows As DataView = d.ExecuteDataView("sptNotificationIDCompanyList")
		If d.Populated Then
			Dim mailer As New GALTEVIO.Framework.SMTP(s, Nothing)
			For Each row As DataRowView In rows
				If ValidateEMail(OverrideNull(row("Email")), "") Then


					Select Case OverrideNull(row("Value"), 0)

						Case 1 'assigned project users
							If OverrideNull(row("AssignedToProject"), 0) = 1 Then
								mailer.AddTo(OverrideNull(row("Email")), "")
							End If
							Exit Select

						Case 2 ' account manager
							If OverrideNull(row("UserKey"), 0) = accountManager Then
								mailer.AddTo(OverrideNull(row("Email")), "")
							End If
							Exit Select

						Case 3 ' users in located in the same office as the account manager
							' The OfficeKey > 0 test keeps a project whose officeKey is 0 from
							' matching every row that has no office.
							If OverrideNull(row("OfficeKey"), 0) = officeKey And OverrideNull(row("OfficeKey"), 0) > 0 Then
								mailer.AddTo(OverrideNull(row("Email")), "")
							End If
							Exit Select

						Case 4 ' all company users
							mailer.AddTo(OverrideNull(row("Email")), "")
							Exit Select
					End Select
				End If
			Next

			' Example: userKey 42, project 7, company 3 and old status 2 give the query
			' "UserKey=42&ProjectKey=7&CompanyKey=3&Action=1&OldStatusKey=2".
			Dim sURL As String = BuildLink("email_projectsetup.aspx", "UserKey=" & userKey & _
																	"&ProjectKey=" & projectKey & _
																	"&CompanyKey=" & companyKey & _
																	"&Action=1" & _
																	"&OldStatusKey=" & oldProjectStatusKey, False)
			' Mail goes out only when GetBodyFromPage returns True; otherwise the collected
			' recipients are dropped without sending.
			If mailer.GetBodyFromPage(companyKey, "project", sURL, True, True) Then
				mailer.Subject = "Updated Project Status"
				mailer.SendIndividual = True
				' From is the user's email, or the session's system email when the user's is
				' blank.
				mailer.From = OverrideBlank(s.UserEmail, s.SystemEmail("system@mailer.example"))

				mailer.SendMail("", "", 0)
			End If
			mailer = Nothing

		End If
	End Sub
	''' <summary>
	''' Sends the standard assignment mail for one project to the user named by parms userKey, with
	''' no task list. The sender details come from the session loaded for the logged-in userKey.
	''' </summary>
	Public Function sendAssignmentNotification(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response

		Dim lUserKey As Long
		Dim projectKey As Long

		Dim s As New DBSession
		Dim f As New Framework.Functions

		lUserKey = OverrideBlank(parms.Item("userKey"), 0, "")
		projectKey = OverrideBlank(parms.Item("projectKey"), 0, "")

		s.Load("user", userKey)
		f.SendAssignmentNotification(projectKey, lUserKey, "You have been given the following assignments", "You have been given the following assignments.", s.UserKey, s.UserEmail, s.Culture, companyKey, Nothing, False, True, False)

		setEndTime()
		Return response
	End Function

	''' <summary>
	''' Sends assignment mail for the chosen tasks with user 0. taskKeys is copied element by
	''' element into a Long array, so each element must convert to Long. An empty list gives ReDim
	''' to -1, which is a zero-length array.
	''' </summary>
	Public Function sendSelectedNotifications(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response
		Dim projectKey As Long = parms.Item("projectKey")
		Dim s As New DBSession
		Dim f As New Framework.Functions
		Dim tasks As Array
		Dim taskKeys() As Long
		tasks = parms.Item("taskKeys")
		ReDim taskKeys(tasks.Length - 1)

		For i = 0 To tasks.Length - 1
			taskKeys(i) = tasks(i)
		Next

		s.Load("user", userKey)
		f.SendAssignmentNotification(projectKey, 0, "You have been given the following assignments", "You have been given the following assignments.", s.UserKey, s.UserEmail, s.Culture, companyKey, taskKeys, False, True, False)

		setEndTime()
		Return response
	End Function

	''' <summary>
	''' Handles a pipe-separated list of completed task keys, for example "101|102"; an empty list
	''' returns at once. For each key it may send the ready-to-begin mail, always sends the
	''' completed mail, and rereads the task. When the task is 100 percent complete and has a
	''' TCProjectStatusKey, the project is moved to that status.
	''' </summary>
	Public Function sendCompleteNotification(ByVal request As ASObject) As ASObject

		If Not initRequest(request) Then Return response
		Dim project As Long = OverrideBlank(parms.Item("ProjectKey"), 0, "")
		Dim sTaskKeys As String = OverrideBlank(parms.Item("TaskKeys"), "")

		If Len(sTaskKeys) = 0 Then Return response

		Dim s As New DBSession
		Dim f As New GALTEVIO.Framework.Functions


		s.Load("user", userKey)

		' Extract task keys from ID list
		' For each task, send a complete notification and update any associated project status
		Dim ltaskKeys() As String
		Dim ltaskKey As String
		Dim x As Long
		Dim dr As DataRow

		Dim ht As New Hashtable

		ltaskKeys = sTaskKeys.Split("|"c)


		For x = 0 To ltaskKeys.Length - 1
			ltaskKey = ltaskKeys(x)

			' The ready-to-begin mail depends on the session's SendAssignmentEmail setting, and
			' the same Hashtable ht is passed for every key in the loop.
			If s.Session("SendAssignmentEmail", False) Then
				Dim sm As New GALTEVIO.Framework.ScheduleMgr
				f.SendAssignmentNotificationComplete(project, CLng(ltaskKey), "Task ready to begin work on", "This task is ready to begin work on.", s.UserKey, OverrideBlank(s.UserEmail, ""), s.Culture, companyKey, sm, ht, False, 0, 0)
			End If

			f.SendAssignmentNotificationService(project, CLng(ltaskKey), "Task completed", "This task has been completed.", s.UserKey, OverrideBlank(s.UserEmail, ""), s.Culture, companyKey, True)

			dr = d.ExecuteDataRow(CommandType.Text, "Select * from tTask (nolock) Where TaskKey = " & CLng(ltaskKey))

			' Status changes apply per completed task in list order, so with several such tasks,
			' the last one's TCProjectStatusKey is the one left on the project.
			If dr("PercComp") = 100 Then

				If OverrideBlank(dr("TCProjectStatusKey"), 0, "") > 0 Then
					d.RemoveParameters()
					d.AddParameter("@ProjectKey", OverrideBlank(project, 0, ""))
					d.AddParameter("@ProjectStatusKey", OverrideBlank(dr("TCProjectStatusKey"), 0, ""))
					d.ExecNonQuery("sptProjectUpdateStatus")
				End If
			End If
		Next

		Return response
	End Function

	''' <summary>
	''' Copies the tasks of another project in the same company, found by its project number, into
	''' ProjectKey, then reschedules and returns the reloaded project data. If no project has that
	''' number, nothing is copied and the response comes back without data.
	''' </summary>
	Public Function CopyTasks(ByVal request As ASObject) As ASObject

		If Not initRequest(request) Then Return response
		Dim sSql As String
		Dim dr As DataRow
		Dim f As New GALTEVIO.Framework.Functions
		Dim iTempCopyProjectKey As Long
		Dim sTempCopyNumber As String


		Dim lProjectKey As Long = OverrideBlank(parms.Item("ProjectKey"), 0, "")
		sTempCopyNumber = OverrideBlank(parms.Item("CopyProjectNumber"), "")

		'get copy project key from project number
		sSql = "SELECT ProjectKey FROM tProject (NOLOCK) WHERE CompanyKey = " & companyKey & " AND ProjectNumber = '" & Replace(sTempCopyNumber, "'", "''") & "'"
		' The lookup is limited to companyKey, and single quotes in the number are doubled for the
		' SQL literal, so A'1 becomes 'A''1'.
		d.RemoveParameters()
		dr = d.ExecuteDataRow(CommandType.Text, sSql)
		If d.Populated Then
			iTempCopyProjectKey = OverrideNull(dr("ProjectKey"), 0)
		End If

		'if copy project key not found, abort
		If iTempCopyProjectKey = 0 Then Return response

		'copy tasks
		d.RemoveParameters()
		d.AddParameter("@ProjectKey", lProjectKey)
		d.AddParameter("@CopyProjectKey", iTempCopyProjectKey)
		' The copy is run with @CopyEstimate 0, and the project is rescheduled before the tasks
		' are read back.
		d.AddParameter("@CopyEstimate", 0)
		d.AddParameter("@UserKey", userKey)
		d.ExecNonQuery("sptProjectCopyTasks")

		f.RescheduleProject(lProjectKey, Nothing, False, False)

		'get updated tasks and return
		d.RemoveParameters()
		' Parameters are not cleared between the loads below, so each procedure is called with the
		' same @ProjectKey.
		d.AddParameter("@ProjectKey", lProjectKey)
		Dim dt As DataTable = d.ExecuteDataTable("spProjectLoadTasks")
		data.Add("tasks", dt)
		data.Add("predecessors", d.ExecuteDataTable("spProjectLoadTaskPredecessors"))
		data.Add("taskUsers", d.ExecuteDataTable("spProjectLoadTaskUsers"))

		data.Add("estimates", d.ExecuteDataTable("spProjectLoadProjectEstimates"))

		data.Add("notes", d.ExecuteDataTable("spProjectLoadProjectNotes"))
		data.Add("specsheets", d.ExecuteDataTable("spProjectLoadProjectSpecSheets"))
		data.Add("userServices", d.ExecuteDataTable("spProjectLoadUserServices"))

		data.Add("billingSchedule", d.ExecuteDataTable("spProjectLoadBillingSchedule"))
		data.Add("splitBilling", d.ExecuteDataTable("spProjectLoadSplitBilling"))

		Dim cf As New Framework.CustomFields
		' Custom field data for the reloaded tasks is attached using the tasks table dt, keyed by
		' TaskKey.
		cf.getData(response.Item("data"), "tasks", dt, "TaskKey", "TaskAssignmentTypeKey", 0, "CustomFieldKey")

		setEndTime()
		Return response
	End Function
	''' <summary>
	''' Saves one task assignment's progress, sent as "Task"; TaskUserKey, TaskKey and ProjectKey
	''' must all be nonzero. The stored row is loaded with its task and project fields, the earlier
	''' PercComp is kept, MapASToRow(dr, Task) is applied, and the update parameters are then read
	''' from dr. Afterwards the task's percent is rolled down or up, an event is logged, the project
	''' is rescheduled and task-change notifications are sent.
	''' </summary>
	Public Function updateTaskAssignment(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response

		Dim lTaskUserKey As Long
		Dim lTaskKey As Long
		Dim lProjectKey As Long
		Dim s As GALTEVIO.Framework.DBSession
		Dim dt As DataTable
		Dim Task As ASObject

		Task = parms.Item("Task")
		lTaskUserKey = OverrideBlank(Task.Item("TaskUserKey"), 0, "")
		lTaskKey = OverrideBlank(Task.Item("TaskKey"), 0, "")
		lProjectKey = OverrideBlank(Task.Item("ProjectKey"), 0, "")

		If lTaskUserKey = 0 Or lTaskKey = 0 Or lProjectKey = 0 Then
			appendError("No Task or Project Specified", "row")
			Return response
		End If

		s = New GALTEVIO.Framework.DBSession
		s.Load("user", userKey)

		d.RemoveParameters()

		dt = d.ExecuteDataTable(CommandType.Text, "Select tu.*, t.PercCompSeparate, t.TaskID, t.TaskName, p.ProjectKey, p.ProjectNumber, p.ProjectName from tTaskUser tu (nolock) inner join tTask t (nolock) on tu.TaskKey = t.TaskKey inner join tProject p on t.ProjectKey = p.ProjectKey Where tu.TaskUserKey = " & lTaskUserKey)
		' With no stored row, the method returns a new empty ASObject instead of response, so the
		' client gets no error text.
		If Not d.Populated Then Return New ASObject

		Dim dr As DataRow = dt.Rows(0)
		' Captured before MapASToRow so that the log can show the old percent next to the new one.
		Dim iPreviousPercentComplete As Integer = OverrideNull(dr("PercComp"), 0)

		MapASToRow(dr, Task)

		Dim f As New GALTEVIO.Framework.Functions

		d.AddParameter("TaskUserKey", dr("TaskUserKey"))
		d.AddParameter("UserKey", dr("UserKey"))
		d.AddParameter("TaskKey", dr("TaskKey"))
		d.AddParameter("ServiceKey", DBValue(dr("ServiceKey")))
		d.AddParameter("Hours", dr("Hours"))
		d.AddParameter("PercComp", dr("PercComp"))
		d.AddParameter("ActStart", dr("ActStart"))
		d.AddParameter("ActComplete", dr("ActComplete"))
		d.AddParameter("ReviewedByTraffic", dr("ReviewedByTraffic"))
		d.AddParameter("LoggedUserKey", userKey)
		d.AddParameter("TaskStatusComments", OverrideBlank(Task.Item("TaskStatusComments")))
		d.ExecNonQuery("sptTaskUserUpdate")

		' PercCompSeparate 0 runs sptTaskUserRolldown and 1 runs sptTaskUserRollup for the task;
		' any other value runs neither.
		If dr("PercCompSeparate") = 0 Then
			d.RemoveParameters()

			d.AddParameter("TaskKey", dr("TaskKey"))
			d.ExecNonQuery("sptTaskUserRolldown")

		ElseIf dr("PercCompSeparate") = 1 Then
			d.RemoveParameters()
			d.AddParameter("TaskKey", dr("TaskKey"))
			d.ExecNonQuery("sptTaskUserRollup")

		End If

		' In either branch, a PercComp of 100 logs "Task Completed", and any other value logs
		' "Task Percent Updated" with both numbers, for example "updated to 60 from 40".
		If dr("PercCompSeparate") = 1 Then
			If OverrideBlank(dr("PercComp"), 0, "") = 100 Then
				f.LogEvent(companyKey, userKey, "Project", OverrideBlank(dr("ProjectKey"), 0, ""), "Task Completed", OverrideBlank(dr("ProjectKey"), 0, ""), "Task " & dr("TaskID") & "-" & dr("TaskName") & " was marked completed", OverrideBlank(dr("ProjectNumber")), "", 0)
			Else
				f.LogEvent(companyKey, userKey, "Project", OverrideBlank(dr("ProjectKey"), 0, ""), "Task Percent Updated", OverrideBlank(dr("ProjectKey"), 0, ""), "Task " & dr("TaskID") & "-" & dr("TaskName") & " percent complete was updated to " & OverrideBlank(dr("PercComp"), 0, "") & " from " & iPreviousPercentComplete, OverrideBlank(dr("ProjectNumber")), "", 0)
			End If
		Else
			If OverrideBlank(dr("PercComp"), 0, "") = 100 Then
				f.LogEvent(companyKey, userKey, "Project", OverrideBlank(dr("ProjectKey"), 0, ""), "Task Completed", OverrideBlank(dr("ProjectKey"), 0, ""), "Task " & dr("TaskID") & "-" & dr("TaskName") & " was marked completed", OverrideBlank(dr("ProjectNumber")), "", 0)
			Else
				f.LogEvent(companyKey, userKey, "Project", OverrideBlank(dr("ProjectKey"), 0, ""), "Task Percent Updated", OverrideBlank(dr("ProjectKey"), 0, ""), "Task " & dr("TaskID") & "-" & dr("TaskName") & " percent complete was updated to " & OverrideBlank(dr("PercComp"), 0, "") & " from " & iPreviousPercentComplete, OverrideBlank(dr("ProjectNumber")), "", 0)
			End If
		End If

		' Rescheduling follows the update and roll step. SendTaskChangeNotifications then rereads
		' the task row, so it sees PercComp as those steps left it.
		f.RescheduleProject(OverrideBlank(lProjectKey, 0, ""), Nothing, False, False)

		SendTaskChangeNotifications(lTaskKey, companyKey, s)

		Return response

	End Function
	''' <summary>
	''' Reads the task fresh, and sends nothing when the task is missing. At 100 percent it sends
	''' the ready-to-begin mail when the company preference SendAssignmentEmail is 1, always sends
	''' the completed mail, and moves the project to the task's TCProjectStatusKey when one is set.
	''' The general task-change notification goes out whatever the percent.
	''' </summary>
	Public Sub SendTaskChangeNotifications(ByVal taskKey As Long, ByVal lCompanyKey As Long, ByVal s As DBSession)
		Dim f As New Framework.Functions
		Dim prefRow As DataRow = f.GetPreferenceRow(lCompanyKey)

		d.RemoveParameters()
		Dim drTask As DataRow = d.ExecuteDataRow(CommandType.Text, "Select * from tTask (nolock) Where TaskKey = " & taskKey)
		If Not d.Populated Then Exit Sub

		Dim projectKey As Long = drTask("ProjectKey")
		If drTask("PercComp") = 100 Then

			' If the setting to send task assignments is turned on then send task assignment for the tasks that are now ready to work on


			If OverrideBlank(prefRow("SendAssignmentEmail"), 0, "") = 1 Then
				Dim sm As New GALTEVIO.Framework.ScheduleMgr
				f.SendAssignmentNotificationComplete(projectKey, taskKey, "Task ready to begin work on", "This task is ready to begin work on.", s.UserKey, OverrideBlank(s.UserEmail, ""), s.Culture, companyKey, sm, Nothing, False, 0, 0)
			End If

			f.SendAssignmentNotificationService(projectKey, taskKey, "Task completed", "This task has been completed.", s.UserKey, OverrideBlank(s.UserEmail, ""), s.Culture, companyKey, True)

			' Same status rule as sendCompleteNotification: only a positive TCProjectStatusKey
			' changes the project status.
			If OverrideBlank(drTask.Item("TCProjectStatusKey"), 0, "") > 0 Then
				d.RemoveParameters()
				d.AddParameter("@ProjectKey", OverrideBlank(projectKey, 0, ""))
				d.AddParameter("@ProjectStatusKey", OverrideBlank(drTask.Item("TCProjectStatusKey"), 0, ""))
				d.ExecNonQuery("sptProjectUpdateStatus")
			End If

		End If

		f.SendTaskChangeNotification(projectKey, taskKey, s.UserEmail, s.UserName, companyKey)

	End Sub

End Class
End Namespace
