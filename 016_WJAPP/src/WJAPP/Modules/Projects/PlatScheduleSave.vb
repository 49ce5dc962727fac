' Saves a project's schedule edits and reports the outcome. save gathers the inserted, updated and
' deleted rows from three DataManagers (tasks, task users, predecessors) and has Schedule create
' and fill staging tables. It then runs spScheduleFlashSaveDORLEMEX with project-level settings.
' Only if no error was recorded does it read the session temp tables #CopyToDos and #NewKeys, log
' events, delete assignments for removed users, fix activity task keys and note tasks that reached
' 100% or changed tax code. The steps share one DAL instance and must run in this order.
' PlatSaveResponse collects the errors, key maps and other results for the caller.
Imports Microsoft.VisualBasic
Imports System.Collections.Generic
Imports com.TheSilentGroup.Fluorine
Imports System.Data
Imports GALTEVIO.Framework
Imports System.Data.SqlClient
Namespace WJAPP.Modules.Projects
Public Class PlatScheduleSave
    Private userKey, companyKey, timeZoneIndex, projectKey As Long
    Private projectRow As DataRow
    Private newProjectData As ASObject
    Private addedAssignments As Array
    Private scheduleSessionID As String = ""
    Private tasksDM, taskUsersDM, predsDM As DataManager
    Private removeProjectUsers, poUpdateList As Array
    Private dLog As DebugLog
    Private resp As PlatSaveResponse
    ''' <summary>
    ''' The one DAL used for every call in save; sched also hands this instance to Schedule through
    ''' setD, so the staging tables and the stored procedures work against the same DAL.
    ''' </summary>
    Private d As New DAL
    Private u As New Utilities
    Private f As New Functions
    Private _sched As Schedule
    Private _automationList As ArrayList

    Public Sub New(ByVal userKey As Long, ByVal companyKey As Long, ByVal projectKey As Long, ByVal timeZoneIndex As Long, _
        ByVal tasksDM As DataManager, ByVal taskUsersDM As DataManager, ByVal predsDM As DataManager, ByVal removeProjectUsers As Array, ByVal projectRow As DataRow, ByVal newProjectData As ASObject, ByVal addedAssignments As Array, _
        ByVal scheduleSessionID As String, ByVal dLog As DebugLog, ByVal poUpdateList As Array, ByVal automationList As ArrayList)

        Me.userKey = userKey
        Me.companyKey = companyKey
        Me.timeZoneIndex = timeZoneIndex
        Me.scheduleSessionID = scheduleSessionID
        Me.tasksDM = tasksDM
        Me.taskUsersDM = taskUsersDM
        Me.predsDM = predsDM
        Me.projectKey = projectKey
        Me.projectRow = projectRow
        Me.newProjectData = newProjectData
        Me.addedAssignments = addedAssignments
        Me.removeProjectUsers = removeProjectUsers
        Me.poUpdateList = poUpdateList
        Me.dLog = dLog
        Me._automationList = automationList

    End Sub

    ''' <summary>
    ''' Created on first use and bound to d, userKey and companyKey, so every Schedule call in save
    ''' shares this object's DAL.
    ''' </summary>
    Private ReadOnly Property sched() As Schedule
        Get
            If _sched Is Nothing Then
                _sched = New Schedule
                _sched.setD(d, userKey, companyKey)
            End If
            Return _sched
        End Get
    End Property
    ''' <summary>
    ''' Never returns Nothing: if the constructor received Nothing, an empty list is created on
    ''' first read. Because ArrayList is a reference type, events added here are visible in a list
    ''' the caller passed in.
    ''' </summary>
    Public Property automationList As ArrayList
        Get
            If _automationList Is Nothing Then _automationList = New ArrayList
            Return _automationList
        End Get
        Set(value As ArrayList)
            _automationList = value
        End Set
    End Property
    ''' <summary>
    ''' Packs one automation event (scope, trigger, entity key and data built by
    ''' createAutomationEventData) into an ASObject and appends it to automationList.
    ''' </summary>
    Private Sub addAutomationEvent(ByVal scope As String, ByVal trigger As String, ByVal triggeringEntityKey As Long, _
        Optional ByVal originalData As String = "", Optional ByVal newData As String = "", Optional ByVal otherData As ASObject = Nothing)
        Dim event1 As New ASObject
        event1("scope") = scope
        event1("trigger") = trigger
        event1("triggeringEntityKey") = triggeringEntityKey
        event1("eventData") = u.createAutomationEventData(originalData, newData, otherData)
        automationList.Add(event1)
    End Sub

    ''' <summary>
    ''' Returns a response instead of throwing: every failure becomes an entry in resp's errors.
    ''' tasksFromTemplate is passed both to the fill step and to the stored procedure.
    ''' </summary>
    Public Function save(ByVal tasksFromTemplate As Int16) As PlatSaveResponse
        resp = New PlatSaveResponse
        ' When no row is passed, the project row is read from the database.
        If projectRow Is Nothing Then projectRow = f.GetProjectRow(projectKey)
        ' If no row was passed and none could be read, save stops before any table is created or
        ' filled.
        If projectRow Is Nothing Then
            resp.appendError("Error saving schedule")
            Return resp
        End If

        ' Kept for the event-log text written after a successful save.
        Dim projectNumber As String = u.OverrideNull(projectRow.Item("ProjectNumber"))

        Try
            ' Held False until the Finally block, because the later plain-text queries read # temp
            ' tables that earlier calls on d populated.
            d.AutoCloseConnection = False
            Dim newKeys As New ArrayList
            dLog.addDebugText("Before create tables", False)
            ' Must run before updateScheduleFillTables, which fills the tables created here.
            sched.updateScheduleCreateTables()
            'Append Inserted Items and Updated Items so we do not have to grab changed tasks from DB
            Dim tasksChanged As New ArrayList(tasksDM.insertedItems)
            tasksChanged.AddRange(tasksDM.updatedItems)

            Dim taskUsersChanged As New ArrayList(taskUsersDM.insertedItems)
            taskUsersChanged.AddRange(taskUsersDM.updatedItems)

            Dim predsChanged As New ArrayList(predsDM.insertedItems)
            predsChanged.AddRange(predsDM.updatedItems)

            dLog.addDebugText("Before fill tables", False)
            ' Source order for project values: newProjectData first, then the conversion of
            ' projectRow, then a fresh read by projectKey.
            Dim newProjectRow As ASObject = newProjectData
            If newProjectRow Is Nothing Then
                If projectRow IsNot Nothing Then newProjectRow = u.getASObjectFromDataRow(projectRow)
            End If
            If newProjectRow Is Nothing Then newProjectRow = u.getASObjectFromDataRow(f.GetProjectRow(projectKey))
            ' newKeys starts empty and is only read after this call; the entries it holds are
            ' logged later as "Manual Buckets cleared".
            sched.updateScheduleFillTables(tasksChanged.ToArray, tasksDM.deletedItems, predsChanged.ToArray, predsDM.deletedItems, taskUsersChanged.ToArray, taskUsersDM.deletedItems, addedAssignments, _
                    newKeys, tasksFromTemplate, dLog, poUpdateList, newProjectRow)

            dLog.addDebugText("Before spScheduleFlashSaveDORLEMEX", False)
            ' Clears parameters left from earlier calls so the procedure gets only the list below.
            d.RemoveParameters(False)
            ' These parameters read newProjectRow, which includes the fallback built above.
            d.AddParameter("@ProjectKey", u.OverrideBlank(newProjectRow("ProjectKey"), 0&))
            d.AddParameter("@ProjectStatusKey", u.OverrideBlank(newProjectRow("ProjectStatusKey"), 0&))
            d.AddParameter("@StartDate", u.DBValue(u.OverrideBlank(newProjectRow("StartDate"), "")))
            d.AddParameter("@CompleteDate", u.DBValue(u.OverrideBlank(newProjectRow("CompleteDate"), "")))
            d.AddParameter("@ScheduleDirection", u.OverrideBlank(newProjectRow("ScheduleDirection"), 1&))
            d.AddParameter("@DetailedNotes", SqlDbType.VarChar, 4000, u.DBValue(u.OverrideBlank(newProjectRow("DetailedNotes"))))
            ' Blank work-day flags default to Monday–Friday on and Saturday/Sunday off. For
            ' example, a row with every Work* column blank sends 1,1,1,1,1,0,0.
            d.AddParameter("@WorkMon", u.OverrideBlank(newProjectRow("WorkMon"), 1&))
            d.AddParameter("@WorkTue", u.OverrideBlank(newProjectRow("WorkTue"), 1&))
            d.AddParameter("@WorkWed", u.OverrideBlank(newProjectRow("WorkWed"), 1&))
            d.AddParameter("@WorkThur", u.OverrideBlank(newProjectRow("WorkThur"), 1&))
            d.AddParameter("@WorkFri", u.OverrideBlank(newProjectRow("WorkFri"), 1&))
            d.AddParameter("@WorkSat", u.OverrideBlank(newProjectRow("WorkSat"), 0&))
            d.AddParameter("@WorkSun", u.OverrideBlank(newProjectRow("WorkSun"), 0&))
            d.AddParameter("@Duration", u.OverrideBlank(newProjectRow("Duration"), 0&))
            d.AddParameter("@PercComp", u.OverrideBlank(newProjectRow("PercComp"), 0&))
            d.AddParameter("@AutoIDTask", u.OverrideBlank(newProjectRow("AutoIDTask"), 0&))
            d.AddParameter("@SimpleSchedule", u.OverrideBlank(newProjectRow("SimpleSchedule"), 0&))
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@Platinum", 1&)
            d.AddParameter("@ValidatePreds", 0&)
            d.AddParameter("@tasksFromTemplate", tasksFromTemplate)

            Try
                ' A negative return value is recorded as an error with its code. A return of 2
                ' only sets crossProjectPred and the save still counts as a success. An exception
                ' is caught here so that the success check below skips all later work.
                d.ExecNonQuery("spScheduleFlashSaveDORLEMEX")
                If d.ReturnValue < 0 Then
                    resp.appendError("Schedule Save Error Code: " & d.ReturnValue)
                ElseIf d.ReturnValue = 2 Then
                    resp.crossProjectPred = True
                End If
                dLog.addDebugText("After spScheduleFlashSaveDORLEMEX", False)
            Catch ex As Exception
                resp.appendError("The project could not be updated, an error occurred while saving the schedule.")
                resp.appendError("DIAG spScheduleFlashSaveDORLEMEX: " & ex.Message)
            End Try

            ' Everything below runs only when no error has been appended so far.
            If resp.success Then
                resp.copyToDoList = d.ExecuteDataTable(CommandType.Text, "SELECT * FROM #CopyToDos")
                dLog.addDebugText("A:", False)

                f.LogEvent(companyKey, userKey, "Project", projectKey, "Schedule Updated", projectKey, _
                    "Project " & projectNumber & " schedule was updated", projectNumber)
                Schedule.scheduleUpdatedRTN(companyKey, userKey, projectKey, scheduleSessionID)

                dLog.addDebugText("B:", False)

                ' The loop variable shadows the userKey field, so @UserKey here is each user being
                ' removed. After the loop, userKey again means the user doing the save.
                For Each userKey As Long In removeProjectUsers
                    d.RemoveParameters(False)
                    d.AddParameter("@ProjectKey", projectKey)
                    d.AddParameter("@UserKey", userKey)
                    d.ExecNonQuery("sptAssignmentDelete")
                Next
                dLog.addDebugText("D:", False)

                If newKeys.Count > 0 Then
                    For Each item As ASObject In newKeys
                        f.LogEvent(companyKey, userKey, "Task", item("TaskKey"), "Manual Buckets cleared", projectKey, _
                                item("comment"), projectNumber)
                    Next
                End If
                dLog.addDebugText("E:", False)

                Dim newTaskKeys As New ArrayList()
                ' #NewKeys is read once. The same view is re-filtered by Entity to build one key
                ' map per table: tTask, tTaskUser and tTaskPredecessor.
                Dim dv As DataView = d.ExecuteDataView(CommandType.Text, "SELECT * FROM #NewKeys")
                dv.RowFilter = "Entity = 'tTask'"
                For Each drv As DataRowView In dv
                    newTaskKeys.Add(u.getASObjectFromDataRow(drv.Row))
                    ' Only new tasks raise automation events; the key is the row's NewKey, with 0
                    ' if it is null.
                    addAutomationEvent("task", "taskAdded", u.OverrideNull(drv.Item("NewKey"), 0&))     'Do not add original 'temp key' to avoid cascade delete
                Next
                resp.addKeyMap("tTask", newTaskKeys.ToArray)
                ' ToArray already copied the entries into the key map, so clearing the list and
                ' reusing it does not change what was stored.
                newTaskKeys.Clear()

                dv.RowFilter = "Entity = 'tTaskUser'"
                For Each drv As DataRowView In dv
                    newTaskKeys.Add(u.getASObjectFromDataRow(drv.Row))
                Next
                resp.addKeyMap("tTaskUser", newTaskKeys.ToArray)
                newTaskKeys.Clear()

                dv.RowFilter = "Entity = 'tTaskPredecessor'"
                For Each drv As DataRowView In dv
                    newTaskKeys.Add(u.getASObjectFromDataRow(drv.Row))
                Next
                resp.addKeyMap("tTaskPredecessor", newTaskKeys.ToArray)

                dLog.addDebugText("F:", False)

                ' Runs after the new-key maps have been read from #NewKeys.
                d.RemoveParameters(False)
                d.AddParameter("@ProjectKey", projectKey)
                d.AddParameter("@UpdateNewKeys", 1&)
                d.AddParameter("@UserKey", userKey)
                d.ExecNonQuery("spScheduleFixActivityTaskKeys")

                'track percComp changes
                Dim tasksChangedTo100 As New ASObject
                Dim anyStatusTaskChangedTo100 As Boolean = False
                Dim statusTaskKey As Long = u.OverrideBlank(newProjectRow("SetProjectStatusTaskKey"), 0&)
                ' Only updated items are checked; inserted tasks never appear in tasksChangedTo100
                ' or the tax code log.
                For Each item As ASObject In tasksDM.updatedItems
                    If u.OverrideBlank(item("PercComp"), 0&) = 100 And u.OverrideBlank(item("OrigPercComp"), 0&) <> 100 Then
                        Dim taskKey As Long = u.OverrideBlank(item("TaskKey"), 0&)
                        tasksChangedTo100.Item(taskKey.ToString) = (taskKey = statusTaskKey)
                        If (Not anyStatusTaskChangedTo100) And statusTaskKey > 0& Then anyStatusTaskChangedTo100 = True
                    End If
                    ' Three cases are logged. With an original code > 0 and a new code > 0, the
                    ' entry says "changed". With an original > 0 and a new 0, it says "removed".
                    ' With an original 0, it says "updated to"; for example, original 0 and new 5
                    ' logs "updated to" with the code for key 5. The task label is "TaskID -
                    ' TaskName", or just TaskName when TaskID is blank.
                    If u.OverrideBlank(item("AvalaraTaxCodeKey"), 0&) <> u.OverrideBlank(item("OrigAvalaraTaxCodeKey"), 0&) Then
                        Dim description As String = ""
                        If u.OverrideNull(item("AvalaraTaxCodeKey"), 0&) <> u.OverrideNull(item("OrigAvalaraTaxCodeKey"), 0&) And u.OverrideBlank(item("OrigAvalaraTaxCodeKey"), 0&) > 0& Then
                            If u.OverrideBlank(item("AvalaraTaxCodeKey"), 0&) > 0& Then
                                description = "Avalara Tax Code was changed from '" & f.GetAvalaraTaxCode(u.OverrideBlank(item("OrigAvalaraTaxCodeKey"), 0&)) & "' to '" & f.GetAvalaraTaxCode(u.OverrideBlank(item("AvalaraTaxCodeKey"), 0&)) & "' on task " _
                                    & IIf(u.OverrideBlank(item("TaskID")) = "", u.OverrideBlank(item("TaskName")), u.OverrideBlank(item("TaskID")) & " - " & u.OverrideBlank(item("TaskName")))
                            Else
                                description = "Avalara Tax Code '" & f.GetAvalaraTaxCode(u.OverrideBlank(item("OrigAvalaraTaxCodeKey"), 0&)) & "' was removed from task " _
                                    & IIf(u.OverrideBlank(item("TaskID")) = "", u.OverrideBlank(item("TaskName")), u.OverrideBlank(item("TaskID")) & " - " & u.OverrideBlank(item("TaskName")))
                            End If
                            f.LogEvent(companyKey, userKey, "Task", item("TaskKey"), "Avalara Tax Code Changed", item("ProjectKey"), _
                                description, IIf(u.OverrideBlank(item("TaskID")) = "", u.OverrideBlank(item("TaskName")), u.OverrideBlank(item("TaskID")) & " - " & u.OverrideBlank(item("TaskName"))))
                        End If
                        If u.OverrideNull(item("AvalaraTaxCodeKey"), 0&) <> u.OverrideNull(item("OrigAvalaraTaxCodeKey"), 0&) And u.OverrideBlank(item("OrigAvalaraTaxCodeKey"), 0&) = 0 Then
                            description = "Avalara Tax Code was updated to '" & f.GetAvalaraTaxCode(u.OverrideBlank(item("AvalaraTaxCodeKey"), 0&)) & "' on task " _
                                    & IIf(u.OverrideBlank(item("TaskID")) = "", u.OverrideBlank(item("TaskName")), u.OverrideBlank(item("TaskID")) & " - " & u.OverrideBlank(item("TaskName")))
                            f.LogEvent(companyKey, userKey, "Task", item("TaskKey"), "Avalara Tax Code Changed", item("ProjectKey"), _
                                    description, IIf(u.OverrideBlank(item("TaskID")) = "", u.OverrideBlank(item("TaskName")), u.OverrideBlank(item("TaskID")) & " - " & u.OverrideBlank(item("TaskName"))))
                        End If

                    End If
                Next
                ' Set even when empty, so a successful response always carries a taskChangeList.
                resp.taskChangeList = tasksChangedTo100

                ' Holds the project row as it was passed in or read at the start of save, not the
                ' values just saved.
                resp.oldProjectRow = u.getASObjectFromDataRow(projectRow)
                dLog.addDebugText("G:", False)
            End If
        Catch ex As Exception
            ' Any exception outside the procedure call is logged and reported as one generic
            ' error. The Finally block restores AutoCloseConnection either way.
            dLog.addDebugText("Error in PlatScheduleSave: " & ex.Message, True)
            resp.appendError("Error saving schedule")
        Finally
            d.AutoCloseConnection = True
        End Try

        Return resp
    End Function

End Class

''' <summary>
''' Result object for save: errors, key maps from temporary to new keys, copied to-dos,
''' changed-to-100 tasks, the prior project row and the cross-project predecessor flag.
''' </summary>
Public Class PlatSaveResponse
    Private _errors As New ArrayList
    Public taskChangeList As ASObject
    Private _keyMaps As New ASObject
    Public oldProjectRow As ASObject
    Private _copyToDoList As DataTable
    Private _crossProjectPred As Boolean = False

    Public ReadOnly Property errors() As Array
        Get
            Return _errors.ToArray
        End Get
    End Property

    ''' <summary>
    ''' Derived, not stored: the first appendError call turns success False.
    ''' </summary>
    Public ReadOnly Property success As Boolean
        Get
            Return _errors.Count = 0
        End Get
    End Property

    Public Sub appendError(ByVal msg As String)
        _errors.Add(msg)
    End Sub

    ''' <summary>
    ''' A second call with the same table name replaces the earlier array.
    ''' </summary>
    Public Sub addKeyMap(ByVal tableName As String, ByVal keyMap As Array)
        _keyMaps(tableName) = keyMap
    End Sub

    Public ReadOnly Property keyMaps() As ASObject
        Get
            Return _keyMaps
        End Get
    End Property

    Public Property copyToDoList As DataTable
        Get
            ' When nothing was assigned, each read returns a new empty DataTable that is not kept,
            ' so changes to it are lost.
            If _copyToDoList Is Nothing Then
                Return New DataTable
            Else
                Return _copyToDoList
            End If
        End Get
        Set(ByVal value As DataTable)
            _copyToDoList = value
        End Set
    End Property

    ''' <summary>
    ''' Set by save when spScheduleFlashSaveDORLEMEX returns 2.
    ''' </summary>
    Public Property crossProjectPred As Boolean
        Get
            Return _crossProjectPred
        End Get
        Set(value As Boolean)
            _crossProjectPred = value
        End Set
    End Property
End Class
End Namespace
