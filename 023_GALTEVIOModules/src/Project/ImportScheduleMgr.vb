' Imports an external task list into a project schedule by extending ScheduleMgr. A caller first
' runs LoadProject to fill the inherited task and predecessor views. It then adds tasks with
' AddTask and links them with ImportTaskPredecessors, both of which turn text task IDs into keys
' through GetTaskKey against the in-memory task view. Each added task is held twice, as a row in
' the task view and as a TaskMgr in the task hashtable keyed by the task key as a string, and
' InsertTasks reads from the hashtable. InsertTasks copies the hashtable and the predecessor view
' into session temp tables, runs spImportTasks, and writes any failure text back into the caller's
' taskIndex entries under key "1".
Imports GALTEVIO.Framework
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine

Namespace Project
Public Class ImportScheduleMgr
	Inherits ScheduleMgr

	''' <summary>
	''' Counter for temporary predecessor keys; it starts at 0 and is decremented before each use,
	''' so the rows this instance adds get -1, -2, -3 and so on, each distinct.
	''' </summary>
	Private mlTempTaskPredecessorKey As Long

	Public Sub New()
		MyBase.new()
	End Sub


	''' <summary>
	''' Must run before AddTask, GetTaskKey or ImportTaskPredecessors, since they read the task and
	''' predecessor views filled here. Returns the number of rows in the loaded task view, or 0 when
	''' no view was created.
	''' </summary>
	Public Function LoadProject(ByVal ProjectKey As Long) As Long
		LoadViews(ProjectKey)

		LoadTasks(False, False)
		'Bug #23032
		'conditionally load children only for new import program
		LoadChildren()
		' Clears the inherited flag after loading.
		mbDbInterfaceRequired = False

		'Bug #22443
		If Not IsNothing(mdvTasks) Then
			Return mdvTasks.Count
		End If

		Return 0
	End Function

	''' <summary>
	''' Returns -1 when TaskID is already in the task view, -2 when SummaryTaskID is given but
	''' matches no task, and 0 otherwise. For example, adding TaskID "B" under SummaryTaskID "A"
	''' when "A" has key 12 gives a row whose SummaryTaskKey is 12. An empty SummaryTaskID leaves
	''' the summary key at 0, which makes the task top level.
	''' </summary>
	Public Function AddTask(ByVal TaskKey As Long, ByVal DisplayOrder As Long, ByVal TaskType As Short, ByVal SummaryTaskID As String, ByVal TaskID As String, ByVal TaskName As String) As Short
		Dim dRow As DataRow
		Dim lSummaryTaskKey As Long

		' An empty TaskID skips the duplicate check, so several tasks without IDs can be added.
		If TaskID.Length > 0 Then
			If GetTaskKey(TaskID) > 0 Then
				Return -1
			End If
		End If

		If SummaryTaskID.Length > 0 Then
			lSummaryTaskKey = GetTaskKey(SummaryTaskID)
			If lSummaryTaskKey = 0 Then
				Return -2
			End If
		End If

		If Not IsNothing(mdvTasks) Then
			' When no task view is loaded, nothing is added but the function still returns 0, as
			' on success.
			dRow = mdvTasks.Table.NewRow()
			If Not IsNothing(dRow) Then
				dRow("TaskKey") = TaskKey
				dRow("TaskType") = TaskType
				dRow("SummaryTaskKey") = lSummaryTaskKey
				dRow("TaskID") = TaskID
				dRow("TaskName") = TaskName
				dRow("ScheduleTask") = 0
				dRow("MoneyTask") = 0
				dRow("TrackBudget") = 0
				dRow("DisplayOrder") = DisplayOrder
				' The row goes into the view's table, so later GetTaskKey calls can find this
				' TaskID; this lets a following AddTask use it as its summary task.
				mdvTasks.Table.Rows.Add(dRow)

				Dim oTaskMgr As TaskMgr = New TaskMgr()
				With oTaskMgr
					.sKey = CStr(TaskKey)
					.lTaskKey = TaskKey
					.iTaskType = TaskType
					' A top-level task gets an empty parent key; InsertTasks passes sParentKey
					' through OverrideBlank with "0" when it writes SummaryTaskKey.
					If lSummaryTaskKey = 0 Then
						.sParentKey = ""
					Else
						.sParentKey = CStr(lSummaryTaskKey)
					End If
					.sTaskID = TaskID
					.sTaskName = TaskName
					.iScheduleTask = 0
					.iMoneyTask = 0
					.iTrackBudget = 0
					.dDisplayOrder = DisplayOrder
				End With
				' Hashtable.Add throws on a duplicate key, and the table row above has already
				' been added when it does, so TaskKey values must be unique within one import.
				mhTasks.Add(oTaskMgr.sKey, oTaskMgr)
			End If
		End If

		' Nothing converts to 0 for a Short, so this is the success code.
		Return Nothing

	End Function

	''' <summary>
	''' Only rows with a TaskKey, PredecessorKey and Lag are recorded here; InsertTasks later copies
	''' these as temporary task and predecessor keys.
	''' </summary>
	Private Sub AddTaskPredecessor(ByVal TaskKey As Long, ByVal PredecessorKey As Long, ByVal Lag As Long)
		Dim dRow As DataRow

		If Not IsNothing(mdvPreds) Then
			dRow = mdvPreds.Table.NewRow()
			If Not IsNothing(dRow) Then
				mlTempTaskPredecessorKey = Me.mlTempTaskPredecessorKey - 1
				dRow("TaskPredecessorKey") = mlTempTaskPredecessorKey
				dRow("TaskKey") = TaskKey
				dRow("PredecessorKey") = PredecessorKey
				dRow("Lag") = Lag

				mdvPreds.Table.Rows.Add(dRow)
			End If
		End If
	End Sub

	''' <summary>
	''' Returns 0 for an empty ID or an ID with no match. Requires a loaded task view, because
	''' mdvTasks is used without a null check.
	''' </summary>
	Public Function GetTaskKey(ByVal TaskID As String) As Long
		Dim lTaskKey As Long

		If TaskID.Length > 0 Then
			' Doubling single quotes keeps an ID such as O'Neil a valid filter literal; with
			' duplicate IDs the first row in view order wins.
			mdvTasks.RowFilter = "TaskID = '" & TaskID.Replace("'", "''") & "'"
			If mdvTasks.Count > 0 Then
				lTaskKey = u.OverrideNull(mdvTasks.Item(0)("TaskKey"), 0)
			End If

			' The filter is cleared so that the full task list is visible again to the Count in
			' LoadProject, to InsertTasks and to later lookups.
			mdvTasks.RowFilter = ""
		End If

		Return lTaskKey

	End Function

	''' <summary>
	''' Predecessors is a comma-separated list of task IDs, and each valid one gets a row with the
	''' same Lag. For "T1, ,T9", where T9 is unknown, T1 is linked, the blank item at index 1 is
	''' skipped, and errors(2) gets "T9 is an invalid predecessor". Returns False whenever errors
	''' holds anything, including entries the caller added before this call.
	''' </summary>
	Public Function ImportTaskPredecessors(ByVal ProjectKey As Long, ByVal TaskKey As Long, ByVal Predecessors As String, ByVal Lag As Long, ByRef errors As Hashtable) As Boolean
		Dim asItems As String()
		Dim i, iIndex As Integer
		Dim sTaskID As String
		Dim lPredecessorKey As Long

		If Predecessors.Length > 0 Then
			asItems = Predecessors.Split(",")
			With asItems
				iIndex = .GetLowerBound(0)
				Do While (iIndex <= .GetUpperBound(0))
					sTaskID = .GetValue(iIndex).Trim()
					If sTaskID.Length > 0 Then
						'Bug #18312
						lPredecessorKey = GetTaskKey(sTaskID)
						If lPredecessorKey = 0 Then
							' Errors are keyed by the item's position in the list; Hashtable.Add
							' throws if the caller's table already holds that index.
							errors.Add(iIndex, sTaskID & " is an invalid predecessor")
						ElseIf CheckCircularPredecessor(ProjectKey, TaskKey, lPredecessorKey, False) Then
							errors.Add(iIndex, "The predecessor task " & sTaskID & " creates a circular reference")
						Else
							AddTaskPredecessor(TaskKey, lPredecessorKey, Lag)
						End If
					End If
					iIndex = iIndex + 1
				Loop
			End With
		End If


		If errors.Count > 0 Then
			Return False
		Else
			Return True
		End If

	End Function

	''' <summary>
	''' Passes empty and zero arguments to the inherited ordering routine before tasks are inserted.
	''' </summary>
	Public Sub ImportSetProjectOrder()
		UISetProjectOrder("", 0, 0)
	End Sub

	''' <summary>
	''' Returns the same hashtable the class fills, so changes made through it change what
	''' InsertTasks writes.
	''' </summary>
	Public ReadOnly Property TaskList() As Hashtable
		Get
			Return mhTasks
		End Get
	End Property

	Public ReadOnly Property PredList() As DataView
		Get
			Return mdvPreds
		End Get
	End Property

	''' <summary>
	''' taskIndex maps task keys, as strings, to client ASObjects; a task found there is written
	''' with full detail and operator 'I', and any other task in TaskList is written as 'U'. Error
	''' text for a task is appended to its ASObject under key "1". Returns True only when no entry
	''' in taskIndex holds error text when the method ends.
	''' </summary>
	Public Function InsertTasks(ByVal ProjectKey As Long, ByRef taskIndex As Hashtable) As Boolean

		Try
			Dim oTask As TaskMgr
			Dim enum_task As IDictionaryEnumerator
			Dim oEnum_taskIndex As IDictionaryEnumerator
			Dim oEntry_taskIndex As DictionaryEntry
			Dim thisTask As ASObject
			Dim sSQL As String
			Dim dvPreds As DataView
			Dim drvPreds As DataRowView
			Dim taskErrors As DataView
			Dim taskErrorDrv As DataRowView
			Dim tempTaskKey As Long
			Dim errors As String = String.Empty

			' Schema of the staging table; the NOT NULL money and hours columns are why both
			' insert branches below always supply a value for them.
			sSQL = "CREATE TABLE #tTask ("
			sSQL = sSQL & "Operator char(1) NULL,"
			sSQL = sSQL & "SystemErrors varchar(500) NULL,"
			sSQL = sSQL & "TempTaskKey int NULL,"
			sSQL = sSQL & "TaskKey int NULL,"
			sSQL = sSQL & "ProjectKey int NOT NULL,"
			sSQL = sSQL & "TaskID varchar (30)  NULL,"
			sSQL = sSQL & "TaskName varchar (500)  NOT NULL,"
			sSQL = sSQL & "Description varchar (4000)  NULL,"
			sSQL = sSQL & "TaskType smallint NOT NULL,"
			sSQL = sSQL & "SummaryTaskKey int NULL,"
			sSQL = sSQL & "DisplayOrder int NOT NULL,"
			sSQL = sSQL & "HourlyRate money NULL,"
			sSQL = sSQL & "Markup decimal(24, 4) NULL,"
			sSQL = sSQL & "IOCommission decimal(24, 4) NULL,"
			sSQL = sSQL & "BCCommission decimal(24, 4) NULL,"
			sSQL = sSQL & "ShowDescOnEst tinyint NULL,"
			sSQL = sSQL & "Visibility smallint NULL,"
			sSQL = sSQL & "ServiceCode varchar(50) NULL,"
			sSQL = sSQL & "ServiceKey int NULL,"
			sSQL = sSQL & "Taxable tinyint NULL,"
			sSQL = sSQL & "Taxable2 tinyint NULL,"
			sSQL = sSQL & "WorkTypeID varchar(100) NULL,"
			sSQL = sSQL & "WorkTypeKey int NULL,"
			sSQL = sSQL & "PlanStart smalldatetime NULL,"
			sSQL = sSQL & "PlanComplete smalldatetime NULL,"
			sSQL = sSQL & "PlanDuration int NULL,"
			sSQL = sSQL & "ActStart smalldatetime NULL,"
			sSQL = sSQL & "ActComplete smalldatetime NULL,"
			sSQL = sSQL & "PercComp int NULL,"
			sSQL = sSQL & "TaskStatus smallint NULL,"
			sSQL = sSQL & "TaskConstraint smallint NULL,"
			sSQL = sSQL & "ScheduleNote varchar (200)  NULL,"
			sSQL = sSQL & "Comments varchar (1000)  NULL,"
			sSQL = sSQL & "BaseStart smalldatetime NULL,"
			sSQL = sSQL & "BaseComplete smalldatetime NULL,"
			sSQL = sSQL & "ScheduleTask tinyint NULL,"
			sSQL = sSQL & "MoneyTask tinyint NULL,"
			sSQL = sSQL & "TrackBudget tinyint NULL,"
			sSQL = sSQL & "HideFromClient tinyint NULL,"
			sSQL = sSQL & "ProjectOrder int NULL,"
			sSQL = sSQL & "TaskLevel int NULL,"
			sSQL = sSQL & "EstHours decimal(24, 4) NOT NULL,"
			sSQL = sSQL & "BudgetLabor money NULL,"
			sSQL = sSQL & "EstLabor money NOT NULL,"
			sSQL = sSQL & "BudgetExpenses money NOT NULL,"
			sSQL = sSQL & "EstExpenses money NOT NULL,"
			sSQL = sSQL & "ApprovedCOHours decimal(24, 4) NOT NULL,"
			sSQL = sSQL & "ApprovedCOLabor money NOT NULL,"
			sSQL = sSQL & "ApprovedCOBudgetLabor money NULL,"
			sSQL = sSQL & "ApprovedCOExpense money NOT NULL,"
			sSQL = sSQL & "ApprovedCOBudgetExp money NULL,"
			sSQL = sSQL & "Contingency money NULL,"
			sSQL = sSQL & "MasterTaskKey int NULL,"
			sSQL = sSQL & "AllowAnyone tinyint NULL,"
			sSQL = sSQL & "ConstraintDate datetime NULL,"
			sSQL = sSQL & "ConstraintDayOfTheWeek int NULL,"
			sSQL = sSQL & "PercCompSeparate tinyint NULL,"
			sSQL = sSQL & "WorkAnyDay tinyint NULL,"
			sSQL = sSQL & "PredecessorsComplete tinyint NULL,"
			sSQL = sSQL & "TaskAssignmentTypeKey int NULL,"
			sSQL = sSQL & "CustomFieldKey int NULL,"
			sSQL = sSQL & "ReviewedByTraffic tinyint NULL,"
			sSQL = sSQL & "ReviewedByDate smalldatetime NULL,"
			sSQL = sSQL & "ReviewedByKey int NULL,"
			sSQL = sSQL & "EventStart datetime NULL,"
			sSQL = sSQL & "EventEnd datetime NULL,"
			sSQL = sSQL & "ShowOnCalendar tinyint NULL,"
			sSQL = sSQL & "TaskAssignmentType varchar(200) NULL,"
			sSQL = sSQL & "TaskAssignmentKey int NULL,"
			sSQL = sSQL & "Priority smallint NULL,"
			sSQL = sSQL & "ShowEstimateDetail smallint NULL,"
			sSQL = sSQL & "RollupOnEstimate smallint NULL,"
			sSQL = sSQL & "RollupOnInvoice smallint NULL,"
			sSQL = sSQL & "TimeZoneIndex int NULL,"
			sSQL = sSQL & "DueBy varchar (200)  NULL,"
			sSQL = sSQL & "BudgetTaskKey int NULL)"
			' Keeping the connection open across calls keeps the # temp tables alive, because they
			' last only for that connection's session, and spImportTasks runs later on the same
			' connection.
			d.AutoCloseConnection = False
			d.RemoveParameters()
			' Creation errors are swallowed, for example when the table is already present in this
			' session; the truncate that follows clears any rows left from an earlier run.
			Try
				d.ExecNonQuery(CommandType.Text, sSQL, True)
			Catch
			End Try

			Try
				d.ExecNonQuery(CommandType.Text, "TRUNCATE TABLE #tTask", True)
			Catch
			End Try

			' Staging table for predecessor links; only the temporary key columns are filled
			' below.
			sSQL = "CREATE TABLE #tTaskPredecessor ("
			sSQL = sSQL & "TaskPredecessorKey int NULL,"
			sSQL = sSQL & "TempTaskKey int NULL,"
			sSQL = sSQL & "TaskKey int NULL,"
			sSQL = sSQL & "TempPredecessorKey int NULL,"
			sSQL = sSQL & "PredecessorKey int NULL,"
			sSQL = sSQL & "Lag int NULL)"
			d.RemoveParameters()
			Try
				d.ExecNonQuery(CommandType.Text, sSQL, True)
			Catch
			End Try

			Try
				d.ExecNonQuery(CommandType.Text, "TRUNCATE TABLE #tTaskPredecessor", True)
			Catch
			End Try

			' Walks every TaskMgr, including those loaded from the database as well as those added
			' by AddTask, so each task in the schedule gets one staging row.
			enum_task = Me.TaskList.GetEnumerator
			While enum_task.MoveNext()
				oTask = CType(enum_task.Value, TaskMgr)
				With oTask
					' Tasks in taskIndex supply their remaining fields from the client object;
					' TaskKey is left null and the key goes into TempTaskKey.
					If taskIndex.Contains(.lTaskKey.ToString()) Then
						thisTask = CType(taskIndex(.lTaskKey.ToString()), ASObject)
						sSQL = "INSERT #tTask ("
						sSQL = sSQL & "Operator,"
						sSQL = sSQL & "TempTaskKey,"
						sSQL = sSQL & "ProjectKey,"
						sSQL = sSQL & "TaskID,"
						sSQL = sSQL & "TaskName,"
						sSQL = sSQL & "Description,"
						sSQL = sSQL & "TaskType,"
						sSQL = sSQL & "SummaryTaskKey,"
						sSQL = sSQL & "DisplayOrder,"
						sSQL = sSQL & "HourlyRate,"
						sSQL = sSQL & "Markup,"
						sSQL = sSQL & "IOCommission,"
						sSQL = sSQL & "BCCommission,"
						sSQL = sSQL & "ShowDescOnEst,"
						sSQL = sSQL & "Visibility,"
						sSQL = sSQL & "ServiceCode,"
						sSQL = sSQL & "Taxable,"
						sSQL = sSQL & "Taxable2,"
						sSQL = sSQL & "WorkTypeID,"
						sSQL = sSQL & "WorkTypeKey,"
						sSQL = sSQL & "PlanStart,"
						sSQL = sSQL & "PlanComplete,"
						sSQL = sSQL & "PlanDuration,"
						sSQL = sSQL & "ActStart,"
						sSQL = sSQL & "ActComplete,"
						sSQL = sSQL & "PercComp,"
						sSQL = sSQL & "TaskStatus,"
						sSQL = sSQL & "TaskConstraint,"
						sSQL = sSQL & "ScheduleNote,"
						sSQL = sSQL & "Comments,"
						sSQL = sSQL & "BaseStart,"
						sSQL = sSQL & "BaseComplete,"
						sSQL = sSQL & "ScheduleTask,"
						sSQL = sSQL & "MoneyTask,"
						sSQL = sSQL & "TrackBudget,"
						sSQL = sSQL & "HideFromClient,"
						sSQL = sSQL & "ProjectOrder,"
						sSQL = sSQL & "TaskLevel,"
						sSQL = sSQL & "EstHours,"
						sSQL = sSQL & "BudgetLabor,"
						sSQL = sSQL & "EstLabor,"
						sSQL = sSQL & "BudgetExpenses,"
						sSQL = sSQL & "EstExpenses,"
						sSQL = sSQL & "ApprovedCOHours,"
						sSQL = sSQL & "ApprovedCOLabor,"
						sSQL = sSQL & "ApprovedCOBudgetLabor,"
						sSQL = sSQL & "ApprovedCOExpense,"
						sSQL = sSQL & "ApprovedCOBudgetExp,"
						sSQL = sSQL & "Contingency,"
						sSQL = sSQL & "MasterTaskKey,"
						sSQL = sSQL & "AllowAnyone,"
						sSQL = sSQL & "ConstraintDate,"
						sSQL = sSQL & "ConstraintDayOfTheWeek,"
						sSQL = sSQL & "PercCompSeparate,"
						sSQL = sSQL & "WorkAnyDay,"
						sSQL = sSQL & "TaskAssignmentType,"
						sSQL = sSQL & "EventStart,"
						sSQL = sSQL & "EventEnd,"
						sSQL = sSQL & "ShowOnCalendar,"
						sSQL = sSQL & "Priority,"
						sSQL = sSQL & "TimeZoneIndex,"
						sSQL = sSQL & "DueBy,"
						sSQL = sSQL & "BudgetTaskKey)"
						' Operator 'I', with the task key in TempTaskKey, followed by the project
						' key and values in the same order as the column list above.
						sSQL = sSQL & " VALUES ('I',"
						sSQL = sSQL & .lTaskKey & ", "
						sSQL = sSQL & ProjectKey & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(.sTaskID)) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(.sTaskName)) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("Description")), True) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("TaskType"))) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(.sParentKey, "0")) & ", "
						sSQL = sSQL & u.OverrideBlank(.dDisplayOrder, 0, "") & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("HourlyRate"))) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("Markup"))) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("IOCommission"))) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("BCCommission"))) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("ShowDescOnEst"))) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("Visibility"), 0, "")) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("ServiceCode"))) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("Taxable"), 0, "")) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("Taxable2"), 0, "")) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("WorkTypeID"))) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("WorkTypeKey"))) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("PlanStart"))) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("PlanComplete"))) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("PlanDuration"))) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("ActStart"))) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("ActComplete"))) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("PercComplete"))) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("TaskStatus"))) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("TaskConstraint"))) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("ScheduleNote"))) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("Comments"))) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("BaseStart"))) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("BaseComplete"))) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(.iScheduleTask, 1, "")) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(.iMoneyTask, 0, "")) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(.iTrackBudget, 0, "")) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("HideFromClient"), 0, "")) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(.iProjectOrder, 0, "")) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(.iTaskLevel, 0, "")) & ", "
						' The "0" defaults fill the NOT NULL estimate and change-order columns
						' when the client left them blank; the nullable budget columns get no
						' default.
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("EstHours"), "0")) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("BudgetLabor"))) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("EstLabor"), "0")) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("BudgetExpenses"), "0")) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("EstExpenses"), "0")) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("ApprovedCOHours"), "0")) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("ApprovedCOLabor"), "0")) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("ApprovedCOBudgetLabor"))) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("ApprovedCOExpense"), "0")) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("ApprovedCOBudgetExp"))) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("Contingency"))) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("MasterTaskKey"))) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("AllowAnyone"), 0, "")) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("ConstraintDate"))) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("ConstraintDayOfTheWeek"), 0, "")) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("PercCompSeparate"), 0, "")) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("WorkAnyDay"), 0, "")) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("TaskAssignmentType"))) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("EventStart"))) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("EventEnd"))) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("ShowOnCalendar"), 0, "")) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("Priority"))) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("TimeZoneIndex"))) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(thisTask("DueBy"))) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(.sBudgetTaskKey, "0")) & ")"
					Else
						' Tasks not in taskIndex set both TempTaskKey and TaskKey to their key and
						' are written with operator 'U' and only schedule structure fields.
						sSQL = "INSERT #tTask ("
						sSQL = sSQL & "Operator,"
						sSQL = sSQL & "TempTaskKey,"
						sSQL = sSQL & "TaskKey,"
						sSQL = sSQL & "ProjectKey,"
						sSQL = sSQL & "TaskID,"
						sSQL = sSQL & "TaskName,"
						sSQL = sSQL & "TaskType,"
						sSQL = sSQL & "SummaryTaskKey,"
						sSQL = sSQL & "DisplayOrder,"
						sSQL = sSQL & "ScheduleTask,"
						sSQL = sSQL & "MoneyTask,"
						sSQL = sSQL & "TrackBudget,"
						sSQL = sSQL & "ProjectOrder,"
						sSQL = sSQL & "TaskLevel,"
						sSQL = sSQL & "BudgetTaskKey,"
						sSQL = sSQL & "EstHours,"
						sSQL = sSQL & "EstLabor,"
						sSQL = sSQL & "BudgetExpenses,"
						sSQL = sSQL & "EstExpenses,"
						sSQL = sSQL & "ApprovedCOHours,"
						sSQL = sSQL & "ApprovedCOLabor,"
						sSQL = sSQL & "ApprovedCOExpense)"
						sSQL = sSQL & " VALUES ('U',"
						sSQL = sSQL & .lTaskKey & ", "
						sSQL = sSQL & .lTaskKey & ", "
						sSQL = sSQL & ProjectKey & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(.sTaskID)) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(.sTaskName)) & ", "
						sSQL = sSQL & u.OverrideBlank(.iTaskType, 0, "") & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(.sParentKey, "0")) & ", "
						sSQL = sSQL & u.OverrideBlank(.dDisplayOrder, 0, "") & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(.iScheduleTask, 1, "")) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(.iMoneyTask, 0, "")) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(.iTrackBudget, 0, "")) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(.iProjectOrder, 0, "")) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(.iTaskLevel, 0, "")) & ", "
						sSQL = sSQL & u.SQLValue(u.OverrideBlank(.sBudgetTaskKey, "0")) & ", "
						' Literal zeros fill the seven NOT NULL hours, labor and expense columns
						' listed last above.
						sSQL = sSQL & "0, 0, 0, 0, 0, 0, 0)"
					End If

					' A failed insert does not stop the loop; the message is logged, and when the
					' task is in taskIndex it is appended to that task's error text.
					Try
						errors = errors & sSQL & vbCrLf & "GO" & vbCrLf
						d.ExecNonQuery(CommandType.Text, sSQL, True)
					Catch exInsert As Exception
						LogMessage("InsertTasks: " & exInsert.Message & vbCrLf & sSQL)
						If taskIndex.Contains(.lTaskKey.ToString()) Then
							thisTask = CType(taskIndex(.lTaskKey.ToString()), ASObject)
							thisTask("1") = thisTask(("1")) & exInsert.Message
						End If
					End Try
				End With
			End While

			' Predecessor rows carry only temporary keys: TaskKey goes into TempTaskKey and
			' PredecessorKey into TempPredecessorKey, with nulls turned into 0.
			For Each drvPreds In mdvPreds
				sSQL = "INSERT #tTaskPredecessor (TaskPredecessorKey, TempTaskKey, TempPredecessorKey, Lag) VALUES ("
				sSQL = sSQL & u.OverrideNull(drvPreds("TaskPredecessorKey"), 0) & ", "
				sSQL = sSQL & u.OverrideNull(drvPreds("TaskKey"), 0) & ", "
				sSQL = sSQL & u.OverrideNull(drvPreds("PredecessorKey"), 0) & ", "
				sSQL = sSQL & u.OverrideNull(drvPreds("Lag"), 0) & ")"

				Try
					errors = errors & sSQL & vbCrLf & "GO" & vbCrLf
					d.ExecNonQuery(CommandType.Text, sSQL, True)
				Catch
				End Try
			Next

			Try
				' The procedure works from the staging tables filled above on this same
				' connection; its return value picks how errors are reported.
				d.ExecNonQuery("spImportTasks")

				If d.ReturnValue < 0 Then
					Select Case d.ReturnValue
						' -2 means per-task failures: rows with SystemErrors are matched by
						' TempTaskKey back to taskIndex, and rows with key 0 or with no matching
						' entry are ignored.
						Case -2
							d.RemoveParameters()
							taskErrors = d.ExecuteDataView("SELECT TempTaskKey, SystemErrors FROM #tTask WHERE SystemErrors IS NOT NULL")

							If d.Populated Then
								For Each taskErrorDrv In taskErrors
									tempTaskKey = u.OverrideNull(taskErrorDrv("TempTaskKey"), 0)

									If tempTaskKey <> 0 Then
										If taskIndex.Contains(tempTaskKey.ToString()) Then
											thisTask = CType(taskIndex(tempTaskKey.ToString()), ASObject)
											thisTask("1") = thisTask(("1")) & u.OverrideNull(taskErrorDrv("SystemErrors"))
										End If
									End If
								Next
							End If

						' -1 gives no per-task detail, so every task in taskIndex gets the same
						' generic message.
						Case -1
							oEnum_taskIndex = taskIndex.GetEnumerator()

							While oEnum_taskIndex.MoveNext()
								oEntry_taskIndex = CType(oEnum_taskIndex.Current, DictionaryEntry)
								thisTask = CType(oEntry_taskIndex.Value, ASObject)
								thisTask("1") = thisTask(("1")) & "There were errors when the tasks for this project were added to the database."
							End While
					End Select
				End If
			Catch ex As Exception
				' Any exception from the procedure or from reading its errors is reported the same
				' way as -1, on every taskIndex entry.
				oEnum_taskIndex = taskIndex.GetEnumerator()

				While oEnum_taskIndex.MoveNext()
					oEntry_taskIndex = CType(oEnum_taskIndex.Current, DictionaryEntry)
					thisTask = CType(oEntry_taskIndex.Value, ASObject)
					thisTask("1") = thisTask(("1")) & "There were errors when the tasks for this project were added to the database."
				End While
			End Try

			' The task staging table is dropped and automatic closing is restored; these steps are
			' skipped if an earlier statement in the outer Try throws.
			Try
				d.ExecNonQuery(CommandType.Text, "DROP TABLE #tTask", True)
			Catch
			End Try
			d.AutoCloseConnection = True

			' Success needs every entry's error text to be empty; any message added by the insert
			' loop or the procedure handling gives False.
			For Each oEntry_taskIndex In taskIndex
				thisTask = CType(oEntry_taskIndex.Value, ASObject)
				If u.OverrideNull(thisTask("1")).Length > 0 Then
					Return False
				End If
			Next
			Return True
		Catch ex As Exception
			LogMessage("InsertTasks: " & ex.Message)
			Return False
		End Try
	End Function	'InsertTasks

End Class
End Namespace
