' Saves a whole project schedule posted in one request, and sends change notifications for
' schedules and assignments. updateSchedule checks access, then holds one connection open while
' temp tables are created and filled from the posted arrays. It runs a single save procedure and,
' only when that succeeds, writes log events, saves task-user hours, maps new task keys for custom
' fields and reports which tasks were newly completed. The shared RTN subs resolve a task,
' assignment or project to the affected project and users before raising a real-time notification
' or handing off to Functions. The time each stage takes is returned under response timings.
Imports GALTEVIO
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine


Namespace WJAPP.Modules.Projects
  Partial Public Class Schedule
    Inherits TransactionEntryBase
    Implements IValidation

    '-------------------------------------------------------------------------------------------------------
    ' Schedule UPDATE FUNCTIONS
    '-------------------------------------------------------------------------------------------------------

    Public Function updateSchedule(ByVal request As ASObject) As ASObject

      ' initRequest fills parms and the response; when it fails, the response it prepared is
      ' returned unchanged.
      If Not initRequest(request, True, False) Then Return response

      Dim dtStart As DateTime = Now

      ' tStart is reset after each stage, so every timings entry holds the length of one stage and
      ' not a running total.
      Dim tStart As DateTime = Now
      response.Item("timings") = New ASObject

      Dim tEnd As DateTime

      Dim cf As New GALTEVIO.Framework.CustomFields
      ' The posted custom field values are loaded now, but they are saved only after the save
      ' procedure has given new keys to tasks created on the client.
      cf.saveDataInit(d, parms.Item("cfData"))

      Dim msg As String = ""

      Dim projectObj As ASObject
      Dim taskArray As Array
      Dim removeTaskArray As Array
      Dim taskUserArray As Array
      Dim removeTaskUserArray As Array
      Dim assignmentArray As Array
      Dim predecessorArray As Array
      Dim removePredecessorArray As Array
      Dim auditLogArray As Array

      Dim oldProjectStatusKey As Long
      Dim oldStatusNotes As String = ""
      Dim oldAccountManager As Long
      Dim oldOfficeKey As Long
      Dim projectNumber As String = ""

      Dim application As String

      Dim error_occurred As Boolean

      Dim projectKey As Long
      Dim newProjectStatusKey As Long

      ' get project info
      projectObj = parms.Item("project")

      ' get arrays from parms
      taskArray = parms.Item("tasks")
      removeTaskArray = parms.Item("deletedTasks")
      taskUserArray = parms.Item("taskUsers")
      removeTaskUserArray = parms.Item("deletedTaskUsers")
      assignmentArray = parms.Item("addedAssignments")
      predecessorArray = parms.Item("predecessors")
      removePredecessorArray = parms.Item("deletedPredecessors")
      auditLogArray = parms.Item("auditLog")

      'get the preferences for cascade changes row
      Dim preferenceRow As DataRow = f.GetPreferenceRow(companyKey)

      ' The application name is required because it is passed to TaskUserHour after the save;
      ' throwing here stops the request before any database work starts.
      application = u.OverrideBlank(parms.Item("application"))
      If application.Length = 0 Then
        Throw New Exception("Application parameter not set")
      End If

      ' A missing or blank ProjectKey or ProjectStatusKey becomes 0.
      projectKey = u.OverrideBlank(projectObj.Item("ProjectKey"), 0, "")
      newProjectStatusKey = u.OverrideBlank(projectObj.Item("ProjectStatusKey"), 0, "")

      ' check access privileges
      If Not checkAccess("tProject", projectKey, "", True, False, False, "") Then
        Return setResponseAccessDenied()
      End If

      Dim projectRow As DataRow = f.GetProjectRow(projectKey)
      If Not (projectRow Is Nothing) Then
        ' The stored project values are read before the save, so checkProjectStatus can later
        ' compare the old status, account manager, office and notes with the new ones.
        companyKey = u.OverrideNull(projectRow.Item("CompanyKey"), 0)
        oldProjectStatusKey = u.OverrideNull(projectRow.Item("ProjectStatusKey"), 0)
        oldStatusNotes = u.OverrideNull(projectRow.Item("StatusNotes"), "")
        oldAccountManager = u.OverrideNull(projectRow.Item("AccountManager"), 0)
        oldOfficeKey = u.OverrideNull(projectRow.Item("OfficeKey"), 0)
        projectNumber = u.OverrideNull(projectRow.Item("ProjectNumber"), "")

      End If

      d.RemoveParameters(False)
      d.AddParameter("@ProjectKey", projectKey, 0, 0)
      ' The project's task users are read before anything changes and returned as oldTaskUsers, so
      ' the caller can compare them with the saved list.
      response.Item("oldTaskUsers") = getArrayFromDataTable(d.ExecuteDataTable("sptTaskUserGetList"), False)
      ' The connection must stay open from here to the end of the save because the #NewKeys temp
      ' table, and the other tables made by updateScheduleCreateTables, exist only on the
      ' connection that created them.
      d.AutoCloseConnection = False

      tEnd = Now
      ' Ticks are 100-nanosecond units, so dividing by 10,000,000 gives seconds; for example,
      ' 25,000,000 ticks is recorded as 2.5.
      response.Item("timings")("debugInit") = (tEnd.Ticks - tStart.Ticks) / 10000000
      tStart = Now

      ' create necessary database objects
      If Not updateScheduleCreateTables() Then

        ' Automatic closing is turned back on before each early return, so the held connection is
        ' not left open.
        d.AutoCloseConnection = True
        appendError("An Error occurred While saving the schedule", "row", "", "")

        Return setResponse()
      End If

      tEnd = Now
      response.Item("timings")("1-CreateTables") = (tEnd.Ticks - tStart.Ticks) / 10000000
      tStart = Now
      ' fill temp tables, create datatables
      Dim ManualBucketChanges As New ArrayList
      ' ManualBucketChanges is filled during this call and read after a successful save, where
      ' each entry is used as an ASObject with TaskKey and comment.
      If Not updateScheduleFillTables(taskArray, removeTaskArray, predecessorArray, removePredecessorArray, taskUserArray, removeTaskUserArray, assignmentArray, ManualBucketChanges, 0, Nothing, Nothing, Nothing) Then

        d.AutoCloseConnection = True
        appendError("An Error occurred While saving the schedule", "row", "", "")

        Return setResponse()
      End If

      tEnd = Now
      response.Item("timings")("2-FillTables") = (tEnd.Ticks - tStart.Ticks) / 10000000
      tStart = Now

      ' Insert project
      d.RemoveParameters(False)
      d.AddParameter("@ProjectKey", u.OverrideBlank(projectObj.Item("ProjectKey"), 0, ""), 0, 0)
      d.AddParameter("@ProjectStatusKey", u.OverrideBlank(projectObj.Item("ProjectStatusKey"), 0, ""), 0, 0)
      d.AddParameter("@StartDate", u.DBValue(u.OverrideBlank(projectObj.Item("StartDate"), "")), 0, 0)
      d.AddParameter("@CompleteDate", u.DBValue(u.OverrideBlank(projectObj.Item("CompleteDate"), "")), 0, 0)
      ' Blank values take defaults: ScheduleDirection 1, Monday to Friday as working days (1), and
      ' Saturday and Sunday as non-working days (0).
      d.AddParameter("@ScheduleDirection", u.OverrideBlank(projectObj.Item("ScheduleDirection"), 1, ""), 0, 0)
      d.AddParameter("@DetailedNotes", SqlDbType.VarChar, 4000, u.DBValue(u.OverrideBlank(projectObj.Item("DetailedNotes"))), 0, 0)
      d.AddParameter("@WorkMon", u.OverrideBlank(projectObj.Item("WorkMon"), 1, ""), 0, 0)
      d.AddParameter("@WorkTue", u.OverrideBlank(projectObj.Item("WorkTue"), 1, ""), 0, 0)
      d.AddParameter("@WorkWed", u.OverrideBlank(projectObj.Item("WorkWed"), 1, ""), 0, 0)
      d.AddParameter("@WorkThur", u.OverrideBlank(projectObj.Item("WorkThur"), 1, ""), 0, 0)
      d.AddParameter("@WorkFri", u.OverrideBlank(projectObj.Item("WorkFri"), 1, ""), 0, 0)
      d.AddParameter("@WorkSat", u.OverrideBlank(projectObj.Item("WorkSat"), 0, ""), 0, 0)
      d.AddParameter("@WorkSun", u.OverrideBlank(projectObj.Item("WorkSun"), 0, ""), 0, 0)
      d.AddParameter("@Duration", u.OverrideBlank(projectObj.Item("Duration"), 0, ""), 0, 0)
      d.AddParameter("@PercComp", u.OverrideBlank(projectObj.Item("PercComp"), 0, ""), 0, 0)
      d.AddParameter("@AutoIDTask", u.OverrideBlank(projectObj.Item("AutoIDTask"), 0, ""), 0, 0)
      d.AddParameter("@SimpleSchedule", u.OverrideBlank(projectObj.Item("SimpleSchedule"), 0, ""), 0, 0)
      d.AddParameter("@UserKey", userKey, 0, 0)
      d.AddParameter("@Platinum", 1L, 0, 0)

      Try
        d.ExecNonQuery("spScheduleFlashSaveDORLEMEX")
        ' The return value is examined only when the call recorded no errors; -1 and -2 both mean
        ' another user saved the schedule first, -3 means a task being deleted has transactions,
        ' and only 1 means success.
        If d.ErrorCount = 0 Then
          Dim rv As Long = d.ReturnValue
          Select Case rv
            Case -1
              appendError("The project could Not be updated because the schedule has already been changed by somebody Else prior To you.", "row", "", "")
              error_occurred = True
            Case -2
              appendError("The project could Not be updated because the schedule has already been changed by somebody Else prior To you.", "row", "", "")
              error_occurred = True
            Case -3
              appendError("There are transactions attached To some tasks that you are trying To delete.", "row", "", "")
              error_occurred = True
            Case 1
              'saved OK.
            Case Else
              appendError("The project could Not be updated, an error occurred while saving the schedule. Error:   " & d.ReturnValue.ToString, "row", "", "")
              error_occurred = True
          End Select
        End If
      Catch ex As Exception
        ' An exception is turned into a response error, so the method still returns normally and
        ' the steps after the save are skipped.
        error_occurred = True
        msg = "The project could not be updated, an error occurred while saving the schedule."
        msg = msg & " " & ex.Message
        appendError(msg, "row", "", "")

      End Try

      tEnd = Now
      response.Item("timings")("3-saving") = (tEnd.Ticks - tStart.Ticks) / 10000000
      tStart = Now

      If Not error_occurred Then

        ' log that the project was updated
        f.LogEvent(companyKey, userKey, "Project", projectKey, "Schedule Updated", projectKey, "Project " & projectNumber & " schedule was updated", projectNumber, "", 0)
        ' Schedule notifications are not sent for API calls.
        If Not _forAPI Then
          scheduleUpdatedRTN(companyKey, userKey, projectKey)
        End If

        Dim ta As Array

        ' remove inactive assignments
        If (parms.Item("removeProjectUsers") IsNot Nothing) Then
          ' Each posted user key has its assignment on this project deleted.
          For Each userKey As Long In parms.Item("removeProjectUsers")
            d.RemoveParameters(False)
            d.AddParameter("@ProjectKey", projectKey, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.ExecNonQuery("sptAssignmentDelete")
          Next
        End If

        If ManualBucketChanges.Count > 0 Then
          For Each bucketItem As ASObject In ManualBucketChanges
            f.LogEvent(companyKey, userKey, "Task", bucketItem.Item("TaskKey"), "Manual Buckets cleared", projectKey, bucketItem.Item("comment"), projectNumber, "", 0)
          Next
        End If

        ' Only the tTaskUser rows of #NewKeys are passed to the hours save, so hours posted for
        ' newly created assignments can be matched to their saved keys.
        ta = getArrayFromDataTable(d.ExecuteDataTable(CommandType.Text, "SELECT * FROM #NewKeys WHERE Entity = 'tTaskUser'"), False)

        response.Item("taskUsers") = taskUserArray
        Dim tuh As New GALTEVIO.Framework.TaskUserHour(application, taskUserArray, companyKey, userKey)
        tuh.save(ta, Nothing)

        tEnd = Now
        response.Item("timings")("4b") = (tEnd.Ticks - tStart.Ticks) / 10000000
        tStart = Now

        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", projectKey, 0, 0)
        d.AddParameter("@UpdateNewKeys", 1L, 0, 0)
        d.AddParameter("@UserKey", userKey, 0, 0)
        ' UpdateNewKeys is set to 1, and this runs after the hours save and before #NewKeys is
        ' read again for custom fields.
        d.ExecNonQuery("spScheduleFixActivityTaskKeys")

        tEnd = Now
        response.Item("timings")("4c") = (tEnd.Ticks - tStart.Ticks) / 10000000
        tStart = Now

        ' custom fields
        d.RemoveParameters(False)
        dt = d.ExecuteDataTable(CommandType.Text, "SELECT * FROM #NewKeys ")
        data.Add("newKeys", dt)
        Dim newKeysView As DataView = dt.DefaultView
        ' Each tTask row maps a key used on the client to the key that was saved; these pairs are
        ' registered before cf.saveData, so custom field values are stored against the real task
        ' keys.
        For Each drv As DataRowView In newKeysView
          If u.OverrideNull(drv.Item("Entity")) = "tTask" Then
            cf.setNewEntityKey(u.OverrideNull(drv.Item("OldKey"), 0), u.OverrideNull(drv.Item("NewKey"), 0))
          End If
        Next

        cf.saveData()
        cf.saveDataComplete("TaskAssignmentTypes", "tTask", "TaskKey", response, "CustomFieldKey")

        tEnd = Now
        response.Item("timings")("4d") = (tEnd.Ticks - tStart.Ticks) / 10000000
        tStart = Now

        'Set Project to complete?
        Dim hasCompleteTaskUpdate_ As New ASObject
        Dim changedCompleteTaskKey As Long = u.OverrideBlank(projectObj.Item("SetProjectStatusTaskKey"), 0, "")
        For Each _taskArray As ASObject In taskArray
          ' A task counts only when it moved to 100 percent in this save. For example, with
          ' SetProjectStatusTaskKey 42, and tasks 42 and 57 both going from 80 to 100, the list
          ' becomes {"42": True, "57": False}.
          If u.OverrideBlank(_taskArray.Item("PercComp"), 0, "") = 100 And Not u.OverrideBlank(_taskArray.Item("OrigPercComp"), 0, "") = 100 Then
            Dim taskUpdatedKey As Long = u.OverrideBlank(_taskArray.Item("TaskKey"), 0, "")
            hasCompleteTaskUpdate_.Item(taskUpdatedKey.ToString) = (taskUpdatedKey = changedCompleteTaskKey)
          End If
        Next
        response.Item("taskChangeList") = hasCompleteTaskUpdate_

        ' The project row read before the save is returned, so the caller can see the values that
        ' the save replaced.
        response.Item("oldProjectRow") = getASObjectFromDataRow(projectRow, False)

      End If

      ' Automatic closing is turned back on once every statement that needs the temp tables has
      ' run.
      d.AutoCloseConnection = True

      If Not error_occurred Then
        If auditLogArray.Length > 0 Then
          Dim i As Integer
          Dim o As ASObject
          For i = 0 To auditLogArray.Length - 1
            o = auditLogArray(i)
            ' Each audit entry sent by the client is written as its own project event, using its
            ' own action and msg values.
            f.LogEvent(companyKey, userKey, "Project", projectKey, o.Item("action"), projectKey, o.Item("msg"), projectNumber, "", 0)
          Next
        End If
      End If

      tEnd = Now
      response.Item("timings")("5-logging") = (tEnd.Ticks - tStart.Ticks) / 10000000
      tStart = Now

      ' update project status, percent complete, etc
      checkProjectStatus(projectKey, oldProjectStatusKey, newProjectStatusKey, oldAccountManager, oldOfficeKey, oldStatusNotes, False)

      tEnd = Now
      response.Item("timings")("6-projectstatus") = (tEnd.Ticks - tStart.Ticks) / 10000000
      tStart = Now

      ' build the response and get out
      Return setResponse()

    End Function

    '-----------------------------------------------------------------------------------
    Public Function updateProjectTaskUserTotalOtherProjects(ByVal request As ASObject) As ASObject

      ' Recalculates task-user hours for a planning project after checking that the caller has the
      ' prjEditTasks right on it; the procedure's results are not returned.
      If Not initRequest(request, True, False) Then Return response

      Dim projectKey As Long = u.OverrideBlank(parms.Item("ProjectKey"), 0, "")
      If Not checkAccess("tProject", projectKey, "prjEditTasks", True, False, False, "") Then
        Return setResponseAccessDenied()
      End If

      d.RemoveParameters(False)
      d.AddParameter("@PlanningProjectKey", projectKey, 0, 0)
      d.ExecNonQuery("sptTaskUserHourGetForPlanningProject")

      Return setResponse()

    End Function

    '-------------------------------------------------------------------------------------------------------
    ' SCHEDULE UTILITY functions
    '-------------------------------------------------------------------------------------------------------

    '-------------------------------------------------------------------------------------------------------
    Public Shared Sub scheduleUpdatedRTN(ByVal companyKey As Long, ByVal loggedUserKey As Long, ByVal projectKey As Long, Optional ByVal scheduleSessionID As String = "")
      ' Hands off to Functions, so callers that have no instance of this class can still send the
      ' schedule notification.
      Dim f As New Functions
      f.scheduleUpdatedRTN(companyKey, loggedUserKey, projectKey, scheduleSessionID)
    End Sub

    '-------------------------------------------------------------------------------------------------------
    Public Shared Sub assignmentUpdatedRTN(ByVal companyKey As Long, ByVal loggedUserKey As Long, ByVal taskUserKey As Long)
      ' Resolves a single assignment to its project, task and user through sptTaskUserGetHandOff;
      ' when no row is found, no notification is sent.
      Dim u As New GALTEVIO.Framework.Utilities
      Dim d As New GALTEVIO.Framework.DAL
      Dim taskUserRow As System.Data.DataRow

      d.RemoveParameters(False)
      d.AddParameter("@TaskUserKey", taskUserKey, 0, 0)
      taskUserRow = d.ExecuteDataRow("sptTaskUserGetHandOff")

      If Not taskUserRow Is Nothing Then

        Dim taskUserKeyArray As ArrayList = New ArrayList()
        ' A list holding only this one assignment key is built, so the private overload can notify
        ' about this assignment alone.
        taskUserKeyArray.Add(taskUserKey)

        assignmentUpdatedRTN(companyKey, loggedUserKey, u.OverrideNull(taskUserRow.Item("ProjectKey"), 0), u.OverrideNull(taskUserRow.Item("TaskKey"), 0), u.OverrideNull(taskUserRow.Item("UserKey"), 0), taskUserKeyArray.ToArray())

      End If

    End Sub

    '-------------------------------------------------------------------------------------------------------
    Public Shared Sub assignmentUpdatedRTN(ByVal companyKey As Long, ByVal loggedUserKey As Long, ByVal taskKey As Long, Optional ByVal userKey As Long = 0)
      ' With a user key, notifies about that user's assignments on the task; with no user key, or
      ' when the lookup returns no table, it falls back to a schedule notification for the task's
      ' whole project.
      Dim u As New GALTEVIO.Framework.Utilities
      Dim d As New GALTEVIO.Framework.DAL
      Dim projectKey As Long

      ' update a task user, possibly for multiple .projects
      If userKey > 0 Then

        Dim dt As System.Data.DataTable
        d.RemoveParameters(False)
        d.AddParameter("@TaskKey", taskKey, 0, 0)
        d.AddParameter("@UserKey", userKey, 0, 0)
        dt = d.ExecuteDataTable("sptTaskUserGetListForUser")


        If Not dt Is Nothing Then

          ' Get userList for projects
          Dim taskUserKeyArray As ArrayList = New ArrayList()
          For Each dr As DataRow In dt.Rows
            ' Every matching assignment key is collected, but the project is taken from the first
            ' row with a nonzero ProjectKey; a table with no rows still takes this path, with
            ' projectKey 0.
            taskUserKeyArray.Add(u.OverrideNull(dr.Item("TaskUserKey"), 0))

            If projectKey = 0 Then projectKey = u.OverrideNull(dr.Item("ProjectKey"), 0)
          Next


          ' JUST 1 PROJECT
          assignmentUpdatedRTN(companyKey, loggedUserKey, projectKey, taskKey, userKey, taskUserKeyArray.ToArray())

          ' Leaving here keeps the project-wide notification below from also being sent.
          Exit Sub
        End If

      End If

      ' update everything

      ' get project info
      Dim f As New GALTEVIO.Framework.Functions
      Dim taskRow As System.Data.DataRow
      taskRow = f.GetTaskRow(taskKey)
      If Not taskRow Is Nothing Then
        projectKey = u.OverrideNull(taskRow.Item("ProjectKey"), 0)
        scheduleUpdatedRTN(companyKey, loggedUserKey, projectKey)
      End If

    End Sub

    '-------------------------------------------------------------------------------------------------------
    Private Shared Sub assignmentUpdatedRTN(ByVal companyKey As Long, ByVal loggedUserKey As Long, ByVal projectKey As Long, ByVal taskKey As Long, ByVal userKey As Long, ByVal taskUserKeyList As Array)

      ' Builds the payload for the projects.assignmentUpdated real-time notification, including
      ' the assignment keys that changed and the project's user list from
      ' sptTaskUserGetUsersForProject.
      Dim u As New GALTEVIO.Framework.Utilities
      Dim parms As New ASObject
      parms.Item("projectKey") = projectKey
      parms.Item("taskKey") = taskKey
      parms.Item("userKey") = userKey
      parms.Item("taskUserKeyList") = taskUserKeyList

      ' Get userList for projects
      Dim d As New GALTEVIO.Framework.DAL
      d.RemoveParameters(False)
      d.AddParameter("@ProjectKey", projectKey, 0, 0)
      parms.Item("userList") = d.ExecuteArrayList("sptTaskUserGetUsersForProject").ToArray()

      u.realTimeNotification(companyKey, loggedUserKey, "projects.assignmentUpdated", parms, 0, Nothing, 0, 0)
    End Sub

  End Class
'--------------------------------------------------------------------------------------------
End Namespace
