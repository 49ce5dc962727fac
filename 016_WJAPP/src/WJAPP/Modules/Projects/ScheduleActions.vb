' Handles schedule requests on the Schedule class: moving users between tasks, editing a task's
' predecessor links, locking or unlocking a project's schedule, and applying a batch of
' predecessor changes. Each public method first calls initRequest and returns the bare response if
' it fails. It then reads its inputs from parms and writes through stored procedures. Afterwards
' it either reschedules or reloads the project, or, unless _forAPI is set, calls
' scheduleUpdatedRTN for each affected project.
Imports GALTEVIO.Framework
Imports MELVOTRO
Imports com.TheSilentGroup.Fluorine
Namespace WJAPP.Modules.Projects
Partial Public Class Schedule
  Inherits TransactionEntryBase
  Implements IValidation
#Region "Locals"
#End Region

  ''' <summary>
  ''' The two user keys pick at most one of three branches, which cannot overlap: both nonzero
  ''' reassigns, zero to positive assigns unassigned tasks, and positive to zero unassigns. Other
  ''' pairs, such as both zero, write nothing. The method returns response directly, not
  ''' setResponse.
  ''' </summary>
  Public Function reassignTasks(ByVal request As ASObject) As ASObject
    If Not initRequest(request, True, False) Then Return response

    Dim fromUserKey As Long = u.OverrideBlank(parms("FromUserKey"), 0, "")
    Dim toUserKey As Long = u.OverrideBlank(parms("ToUserKey"), 0, "")
    Dim sendEmail As Integer = u.OverrideBlank(parms("SendEmail"), 0, "")
    Dim removeUser As Integer = u.OverrideBlank(parms("RemoveUser"), 0, "")

    ' Empty entries are dropped, so "5,,7" gives two keys; a blank or all-comma list returns
    ' before setEndTime or any database call.
    Dim taskKeys As String = u.OverrideBlank(parms("taskKeys"), "")
    Dim tksParms2 As Array = taskKeys.Split(New Char() {","c}, StringSplitOptions.RemoveEmptyEntries)
    If tksParms2.Length = 0 Then
      Return response
    End If

    If fromUserKey <> 0 And toUserKey <> 0 Then
      For n1 As Long = 0 To tksParms2.Length - 1
        ' Each split entry is a string and is converted to Long implicitly on assignment, so a
        ' non-numeric entry throws here.
        Dim taskKey As Long = tksParms2.GetValue(n1)
        d.RemoveParameters(False)
        d.AddParameter("@TaskKey", taskKey, 0, 0)
        d.AddParameter("@OldUserKey", fromUserKey, 0, 0)
        d.AddParameter("@NewUserKey", toUserKey, 0, 0)
        d.AddParameter("@RemoveFromProject", removeUser, 0, 0)
        d.ExecNonQuery("sptTaskUserReassign")
      Next
      ' After the per-task writes, the distinct owning projects are queried so follow-up work runs
      ' once per project; e.g. keys "5,7,9", where 5 and 7 share a project, yield two rows. Each
      ' key goes through CLng before being joined into the IN list.
      Dim sql As String = "SELECT DISTINCT ProjectKey FROM tTask (NOLOCK) WHERE TaskKey IN (" & String.Join(",", taskKeys.Split(","c).Select(Function(k) CLng(k))) & ") "
      d.RemoveParameters(False)
      Dim dv As DataView = d.ExecuteDataView(CommandType.Text, sql)
      For Each drv As DataRowView In dv
        Dim projectKey As Long = u.OverrideNull(drv.Item("ProjectKey"), 0)
        ' Only a SendEmail value of exactly 1 sends the notification; any other value skips it.
        If sendEmail = 1 Then
          sendAssignmentNotification(projectKey, toUserKey)
        End If
        If _forAPI = False Then scheduleUpdatedRTN(companyKey, userKey, projectKey, "")
      Next
    End If

    ' Tasks without a current user go to sptTaskUserReassignUnassigned with a null project key and
    ' no RemoveFromProject flag.
    If fromUserKey = 0 And toUserKey > 0 Then 'bug where assign was from 0 to a user
      For n1 As Long = 0 To tksParms2.Length - 1
        Dim taskKey As Long = tksParms2.GetValue(n1)
        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", System.DBNull.Value, 0, 0)
        d.AddParameter("@NewUserKey", toUserKey, 0, 0)
        d.AddParameter("@TaskKey", taskKey, 0, 0)
        d.ExecNonQuery("sptTaskUserReassignUnassigned")
      Next
      Dim sql As String = "SELECT DISTINCT ProjectKey FROM tTask (NOLOCK) WHERE TaskKey IN (" & String.Join(",", taskKeys.Split(","c).Select(Function(k) CLng(k))) & ") "
      d.RemoveParameters(False)
      Dim dv As DataView = d.ExecuteDataView(CommandType.Text, sql)
      For Each drv As DataRowView In dv
        Dim projectKey As Long = u.OverrideNull(drv.Item("ProjectKey"), 0)
        If sendEmail = 1 Then
          sendAssignmentNotification(projectKey, toUserKey)
        End If
        If _forAPI = False Then scheduleUpdatedRTN(companyKey, userKey, projectKey, "")
      Next
    End If

    ' Unlike the other branches, unassigning sends no notification whatever SendEmail holds, and
    ' it only refreshes each affected project.
    If fromUserKey > 0 And toUserKey = 0 Then
      For n1 As Long = 0 To tksParms2.Length - 1
        Dim taskKey As Long = tksParms2.GetValue(n1)
        d.RemoveParameters(False)
        d.AddParameter("@TaskKey", taskKey, 0, 0)
        d.AddParameter("@OldUserKey", fromUserKey, 0, 0)
        d.AddParameter("@RemoveFromProject", removeUser, 0, 0)
        d.ExecNonQuery("sptTaskUserUnassign")
      Next
      Dim sql As String = "SELECT DISTINCT ProjectKey FROM tTask (NOLOCK) WHERE TaskKey IN (" & String.Join(",", taskKeys.Split(","c).Select(Function(k) CLng(k))) & ") "
      d.RemoveParameters(False)
      Dim dv As DataView = d.ExecuteDataView(CommandType.Text, sql)
      For Each drv As DataRowView In dv
        Dim projectKey As Long = u.OverrideNull(drv.Item("ProjectKey"), 0)
        If _forAPI = False Then scheduleUpdatedRTN(companyKey, userKey, projectKey, "")
      Next
    End If

    ' Reached whenever the key list is non-empty, including when none of the three branches
    ' matched.
    setEndTime()

    Return response
  End Function

  ''' <summary>
  ''' Applies edits, then deletions, then additions to one task's predecessors, in that order. If
  ''' projectKey is 0, it is looked up from the task's row. The method then reschedules or refreshes
  ''' the project and returns the re-read task.
  ''' </summary>
  Public Function updatePredecessors(ByVal request As ASObject) As ASObject
    If Not initRequest(request, True, False) Then Return response
    ' Each of the three arrays has Length read below, so the request needs all three, even if
    ' empty.
    Dim predecessors As Array = parms("predecessors")
    Dim deletedPredecessors As Array = parms("deletedPredecessors")
    Dim addedPredecessors As Array = parms("addedPredecessors")
    Dim taskKey As Long = u.OverrideBlank(parms("taskKey"), 0, "")
    Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0, "")
    If projectKey = 0 Then
      Dim task As ASObject = getASObjectFromDataRow(f.GetTaskRow(taskKey), False)
      If task IsNot Nothing Then
        projectKey = u.OverrideBlank(task("ProjectKey"), 0, "")
      End If
    End If
    ' Loaded once before the loops; the additions use its task count and circular-reference
    ' checks.
    Dim smgr As New ScheduleMgr
    smgr.LoadViews(projectKey)

    If predecessors.Length > 0 Then
      For n1 As Long = 0 To predecessors.Length - 1
        Dim p As ASObject = predecessors(n1)
        ' Rows not flagged updated = 1 are passed over without a write.
        If u.OverrideBlank(p("updated"), 0, "") = 1 Then
          d.RemoveParameters(False)
          d.AddParameter("@TaskPredecessorKey", p("TaskPredecessorKey"), 0, 0)
          d.AddParameter("@TaskKey", p("TaskKey"), 0, 0)
          d.AddParameter("@PredecessorKey", p("PredecessorKey"), 0, 0)
          d.AddParameter("@Type", p("Type"), 0, 0)
          d.AddParameter("@Lag", p("Lag"), 0, 0)
          d.AddParameter("@InWeeks", p("InWeeks"), 0, 0)
          d.ExecNonQuery("sptTaskPredecessorUpdate")
        End If
      Next
    End If

    If deletedPredecessors.Length > 0 Then
      For n1 As Long = 0 To deletedPredecessors.Length - 1
        Dim p As ASObject = deletedPredecessors(n1)
        d.RemoveParameters(False)
        d.AddParameter("@TaskPredecessorKey", p("TaskPredecessorKey"), 0, 0)
        d.ExecNonQuery("sptTaskPredecessorDelete")
      Next
    End If

    If addedPredecessors.Length > 0 Then
      For n1 As Long = 0 To addedPredecessors.Length - 1
        Dim p As ASObject = addedPredecessors(n1)
        Dim MAXUPDATE As Integer = 100
        ' A non-API call, or a project with at most 100 tasks, gets the project-wide circular
        ' check. For example, an API call on a 250-task project uses the per-task check at the
        ' Else instead.
        If smgr.mdvTasksCount <= MAXUPDATE Or _forAPI = False Then
          If Not smgr.CheckCircularPredecessor(projectKey, taskKey, p("TaskKey"), True) Then
            d.RemoveParameters(False)
            d.AddParameter("@TaskKey", taskKey, 0, 0)
            d.AddParameter("@PredecessorKey", p("TaskKey"), 0, 0)
            ' New links are always type FS; a blank Lag or InWeeks becomes 0.
            d.AddParameter("@Type", "FS", 0, 0)
            d.AddParameter("@Lag", u.OverrideBlank(p("Lag"), 0, ""), 0, 0)
            d.AddParameter("@InWeeks", u.OverrideBlank(p("InWeeks"), 0, ""), 0, 0)
            d.AddIdentity("@oIdentity")
            d.ExecNonQuery("sptTaskPredecessorInsert")
          Else
            ' A circular link is skipped with an error appended, and the loop goes on with the
            ' remaining additions.
            appendError("|0|The task has been updated, but the predecessors have not because they create a circular reference(s)", "row", "", "")
          End If
        Else
          If Not smgr.CheckCircularPredecessorForTask(taskKey, p("TaskKey")) Then
            d.RemoveParameters(False)
            d.AddParameter("@TaskKey", taskKey, 0, 0)
            d.AddParameter("@PredecessorKey", p("TaskKey"), 0, 0)
            d.AddParameter("@Type", "FS", 0, 0)
            d.AddParameter("@Lag", u.OverrideBlank(p("Lag"), 0, ""), 0, 0)
            d.AddParameter("@InWeeks", u.OverrideBlank(p("InWeeks"), 0, ""), 0, 0)
            d.AddIdentity("@oIdentity")
            d.ExecNonQuery("sptTaskPredecessorInsert")
          Else
            appendError("|0|The task has been updated, but the predecessors have not because they create a circular reference(s)", "row", "", "")
          End If
        End If
      Next
    End If

    response("projectKey") = projectKey

    ' Rescheduling is the default when rescheduleProject is blank; otherwise non-API calls only
    ' get the update notification.
    If u.OverrideBlank(parms("rescheduleProject"), True, "") Then
      runProjectReschedule(projectKey, 0)
    Else
      If _forAPI = False Then scheduleUpdatedRTN(companyKey, userKey, projectKey, "")
    End If
    ' The task is re-read after all writes, so the response shows the stored state.
    response("task") = getASObjectFromDataRow(f.GetTaskRow(taskKey), False)
    Return setResponse()
  End Function

  ''' <summary>
  ''' Sets or clears the project's schedule lock, logs the change, and returns the locking user key.
  ''' </summary>
  Public Function updateProjectScheduleLockStatus(ByVal request As ASObject) As ASObject
    If Not initRequest(request, True, False) Then Return response

    ' The access check runs before any parameter is read or written.
    If Not checkAccess("tProject", parms("projectKey"), "", True, False, False, "") Then Return setResponseAccessDenied()

    Dim projectKey As Long = u.OverrideBlank(parms("projectKey"))
    Dim projectName As String = u.OverrideBlank(parms("projectName"))
    Dim usrName As String = f.GetUserName(userKey)
    Dim desc As String = ""
    Dim subCateogry As String = ""
    Dim userKeySave As Long
    Dim setLocked As Boolean = u.OverrideBlank(parms("setLocked"), False, "")
    ' Locking stores the caller's userKey as the holder; unlocking stores 0. The sub-category and
    ' description feed the event log below.
    If setLocked Then
      userKeySave = userKey
      subCateogry = "Locked Project"
      desc = usrName & " locked project " & projectName
    Else
      userKeySave = 0
      subCateogry = "Unlocked Project"
      desc = usrName & " unlocked project " & projectName
    End If

    d.RemoveParameters(False)
    d.AddParameter("@ProjectKey", projectKey, 0, 0)
    d.AddParameter("@UserKey", u.DBValue(userKeySave, 0), 0, 0)
    d.ExecNonQuery("sptProjectChangeLockStatus")

    f.LogEvent(companyKey, userKey, "Project", projectKey, subCateogry, projectKey, desc, "", "", 0)

    ' Gives the caller the saved holder key: the current user when locked, 0 when unlocked.
    data.Add("scheduleLockedByKey", userKeySave)
    If Not _forAPI Then scheduleUpdatedRTN(companyKey, userKey, projectKey, "")
    Return setResponse()
  End Function

  ''' <summary>
  ''' Wraps the updatePreds rows in a DataManager and hands them to updateDM with TaskPredecessorKey
  ''' as the key column and insertPred, updatePred and deletePred as callbacks. Its result is
  ''' returned as keyMap.
  ''' </summary>
  Public Function scheduleUpdatePredecessors(ByVal request As ASObject) As ASObject
    If Not initRequest(request, True, False) Then Return response

    Dim projectKey As Object = parms("projectKey")
    ' Defaults to True when blank, so the schedule is reloaded unless the caller turns it off.
    Dim rescheduleProject As Boolean = u.OverrideBlank(parms("rescheduleProject"), True, "")
    Dim dm As New DataManager(parms("updatePreds"))
    response("keyMap") = updateDM(dm, "updatePreds", "TaskPredecessorKey", AddressOf insertPred, AddressOf updatePred, AddressOf deletePred, False)
    If rescheduleProject Then
      loadSchedule(projectKey, Nothing, True, True, False, False, False)
    End If
    Return setResponse()
  End Function

End Class
End Namespace
