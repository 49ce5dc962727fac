Imports System.IO
Imports com.TheSilentGroup.Fluorine

Public Class ScheduleMgr
  ' to create/load collections/child collections
  Public mbDBInterfaceRequired As Boolean = True

  ' collection of the tasks to schedule
  Protected mhTasks As New Collections.Hashtable
  ' collection of the days of the week
  Public moDayMgr As New DayMgr()

  ''' <summary>
  ''' Rises by one for each task given dates and is never reset by this class.
  ''' </summary>
  Protected miScheduleOrder As Integer
  Protected mbAutoScheduleProjects As Boolean
  Protected mbActualDateUpdatesPlan As Boolean
  Protected mbAutoScheduleTaskEndDate As Boolean
  ''' <summary>
  ''' Set from the Customizations text of the company preferences. When on, summaries take their
  ''' actual dates from their children.
  ''' </summary>
  Protected bribeliaSummaryActualDatesCustomization As Boolean
  ''' <summary>
  ''' Time zone index used for "today"; 35 until a company value is loaded.
  ''' </summary>
  Private companyTimeZoneIndex As Long = 35

  Public mlCompanyKey As Long
  Public mlProjectKey As Long
  Protected msProjectStartDate As String
  Protected msProjectCompleteDate As String
  Protected miScheduleDirection As Integer = ScheduleDirectionEnum.FromProjectStart
  ''' <summary>
  ''' Eight entries, filled by LoadProjectCompanyInfo and passed to DayMgr.
  ''' </summary>
  Protected mabProjectWorkDay(7) As Boolean

  ' our DAL object used to access the database
  Protected d As New DAL
  ' our functions object used to access business logic
  Protected f As New Functions
  Protected msConn As String = ""


  Protected Const kDEBUG As Integer = 0

  ' Types of statuses to return
  Protected Const kGREEN As Integer = 1
  Protected Const kYELLOW As Integer = 2
  Protected Const kRED As Integer = 3

  ' Types of directions in which the schedule will move
  Protected Const kFROM_PROJECT_START As Integer = 1
  Protected Const kFROM_PROJECT_END As Integer = 2

  ' Types of task types to return
  Protected Const kSUMMARY_TASK As Integer = 1
  Protected Const kTRACKING_TASK As Integer = 2


  ' default constraint for a task
  Protected Const kDEFAULTCONSTRAINT As Integer = 0 'TaskConstraintEnum.AsSoonAsPossible

  ' views used during loading and updating of tasks and projects
  Protected mdvPreds As DataView
  Protected mdvTasks As DataView

  ' string containing the last error which occurred on an external call
  Public ErrorString As String = ""
  ' string containing all the predecessor keys which have become invalid
  ' because the user performed some action
  Protected msInvalidPreds As String = ""
  ' collection of all the valid predecessor pairs
  Protected msPredPairs As String = ""
  ' collection containing the tasks to move
  '  x = Task to Move
  Protected mhTasksToMove As Collections.Hashtable
  ' collection containing the parent task keys already checked during circular
  ' predecessor detection, used to prevent recursion problems
  Protected mhParentCheckedInCircDetection As New Collections.Hashtable
  ' Add a list of processed tasks to avoid circular relationships and stack 
  ' overflow in the SchedulingSetTaskDates function
  Protected mhTaskProcessedInScheduling As New Collections.Hashtable

  Protected u As New Utilities()


  ''' <summary>
  ''' Projects still queued or running in threaded ScheduleAll.
  ''' </summary>
  Public poolCount As Long = 0
  Public startTime As DateTime

  ''' <summary>
  ''' Current depth of recursive SchedulingSetTaskDates calls. A branch stops at 100.
  ''' </summary>
  Private setTaskDatesRecurssionCounter As Integer = 0

  ''' <summary>
  ''' The DAL closes its connection after each call. SchedulingUpdateTasks turns this off for as
  ''' long as it needs its temp table.
  ''' </summary>
  Public Sub New(sConn As String)
    msConn = sConn
    d = New DAL(sConn)
    d.AutoCloseConnection = True
  End Sub

  ''' <summary>
  ''' Without a connection string msConn stays empty, and ScheduleProjectThread passes that on to
  ''' the instances it creates.
  ''' </summary>
  Public Sub New()
  End Sub

  ''' <summary>
  ''' Both counts need LoadViews or LoadViewsForTask to have run first.
  ''' </summary>
  Public ReadOnly Property mdvPredsCount As Long
    Get
      Return mdvPreds.Count
    End Get
  End Property

  Public ReadOnly Property mdvTasksCount As Long
    Get
      Return mdvTasks.Count
    End Get
  End Property

  Public Sub LogMessage(ms As String, Optional ForceWrite As Boolean = False)
    ' Logging is on only while LogMessages.txt exists in the application folder, or when
    ' ForceWrite is set. Messages go to MessagesRescheduleTasks.txt, and any write error is
    ' ignored.
    Try
      If u.FileExists(AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "LogMessages.txt") Or ForceWrite Then
        Dim sw As StreamWriter
        sw = New StreamWriter(AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "MessagesRescheduleTasks.txt", True)
        sw.WriteLine(ms)
        sw.Close()
        sw = Nothing
      End If
    Catch ex As Exception

    End Try
  End Sub

  ''' <summary>
  ''' Returns True when making lPredecessorKey a predecessor of lTaskKey would create a loop,
  ''' including when the two keys are equal. With viewsPreLoaded the caller has already filled
  ''' mdvTasks and mdvPreds, for example with LoadViewsForTask. When mbDBInterfaceRequired is False,
  ''' the tasks already in mhTasks are used as they are.
  ''' </summary>
  Public Function CheckCircularPredecessor(lProjectKey As Long, lTaskKey As Long, lPredecessorKey As Long, Optional viewsPreLoaded As Boolean = False) As Boolean
    If lTaskKey = lPredecessorKey Then Return True

    Dim drv As DataRowView, sPred As String, sSucc As String
    Dim sPredKey As String, sTaskKey As String, sKey As String

    sPred = lPredecessorKey.ToString
    sSucc = lTaskKey.ToString
    sPredKey = ""
    sTaskKey = ""

    If mbDBInterfaceRequired Then
      If Not viewsPreLoaded Then LoadViews(lProjectKey)
      LoadTasks()
    End If

    ' If there are no tasks, then the predecessor is not circular
    If mhTasks.Count = 0 Then Return False

    LoadChildren()

    ' build the collection of predecessor pairs (pred-succ)
    msPredPairs = ""
    For Each drv In mdvPreds
      sPredKey = u.OverrideNull(drv("PredecessorKey"), "")
      sTaskKey = u.OverrideNull(drv("TaskKey"), "")
      CircAddPredPair(sPredKey, sTaskKey)
    Next

    ' Check if the pair already exists in the predecessor
    If Len(msPredPairs) > 0 Then
      ' The reverse link already exists directly, which is the shortest possible loop.
      sKey = CircBuildPredPair(sSucc, sPred)
      If InStr(msPredPairs, sKey) > 0 Then Return True
    End If
    ' The proposed link is added before expansion so that it is pushed down onto subtasks together
    ' with the stored links.
    CircAddPredPair(sPred, sSucc)

    ' A failed expansion means a loop was found while pushing links onto subtasks.
    If Not CircExpandPredecessors() Then Return True

    Return CircDetectCircularPredecessors(lTaskKey, lPredecessorKey)
  End Function
  Public Function CheckCircularPredecessorForTask(lTaskKey As Long, lPredecessorKey As Long) As Boolean
    ' This writes to the database. An existing link for exactly this task and predecessor is
    ' deleted before the check and is not put back here. Returns True when lTaskKey is among the
    ' successors returned for lPredecessorKey, or appears as PredecessorKey in the rows merged
    ' with the parent tasks.
    Dim sSQL As String = "SELECT * from tTaskPredecessor WHERE TaskKey = " & lTaskKey.ToString & " AND PredecessorKey = " & lPredecessorKey.ToString()
    Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, sSQL)

    If (dt.Rows.Count > 0) Then
      sSQL = "DELETE from tTaskPredecessor WHERE TaskKey = " & lTaskKey.ToString & " AND PredecessorKey = " & lPredecessorKey.ToString()
      d.ExecScalar(CommandType.Text, sSQL)
    End If

    d.RemoveParameters()
    d.AddParameter("@TaskKey", lPredecessorKey)
    Dim lDTAll As DataTable = d.ExecuteDataTable("sptTaskGetSuccessors")
    Dim iDVAll As New DataView(lDTAll)
    iDVAll.RowFilter = "TaskKey = " & lTaskKey.ToString

    If (iDVAll.Count > 0) Then Return True

    Dim lDTChildren As New DataTable
    ' A row holding only the predecessor key is added so that its own parent tasks are fetched
    ' along with those of its successors.
    Dim lNewRow As DataRow = lDTAll.NewRow()
    lNewRow("TaskKey") = lPredecessorKey
    lDTAll.Rows.Add(lNewRow)

    For Each iRow As DataRow In lDTAll.Rows
      Dim lTaskKey1 As Long = u.OverrideBlank(iRow("TaskKey"), 0, "")
      d.RemoveParameters()
      d.AddParameter("@TaskKey", lTaskKey1)
      Dim lTmpDT As DataTable = d.ExecuteDataTable("spScheduleGetParentTasks")
      If (lTmpDT.Rows.Count > 0) Then
        lDTChildren.Merge(lTmpDT)
      End If
    Next

    If (lDTChildren.Rows.Count > 0) Then
      lDTAll.Merge(lDTChildren)
    End If

    Dim iDV As New DataView(lDTAll)

    iDV.RowFilter = "PredecessorKey = " & lTaskKey.ToString
    If (iDV.Count > 0) Then Return True
    Return False

  End Function

  ''' <summary>
  ''' Lists the tracking tasks that follow lTaskKey, directly or through summary successors, that
  ''' are not yet 100% complete and already carry the predecessors-complete flag. Returns Nothing
  ''' instead of an empty view when there is nothing to notify. bPredecessorsComplete is the value
  ''' loaded from the database, not recomputed here.
  ''' </summary>
  Public Function GetNotificationDV(lProjectKey As Long, lTaskKey As Long, Optional crossProjectTaskIsComplete As Boolean = False) As DataView
    Dim dv As DataView
    Dim dt As New DataTable
    Dim dr As DataRow
    Dim asNotifyTaskKeys() As String
    Dim lCounter As Long
    Dim sPred As String
    Dim sSucc As String
    Dim drv As DataRowView
    Dim oTask As TaskMgr
    Dim key As String

    LoadViews(lProjectKey)
    LoadTasks()

    ' If there are no tasks, then there are no notifications
    If mhTasks.Count = 0 Then Return Nothing

    ' For a cross-project predecessor the task is not in this project's list, so the completeness
    ' check is skipped and the flag stands for it.
    If Not crossProjectTaskIsComplete Then
      If Not SchedulingIsValidTask(lTaskKey.ToString) Then Return Nothing
      oTask = mhTasks.Item(lTaskKey.ToString)
      If Not oTask.iPercComp = 100 Then Return Nothing
    End If

    LoadChildren()

    ' build the collection of predecessor pairs (pred-succ)
    msPredPairs = ""
    For Each drv In mdvPreds
      sPred = u.OverrideNull(drv("PredecessorKey"), "")
      sSucc = u.OverrideNull(drv("TaskKey"), "")
      CircAddPredPair(sPred, sSucc)
    Next

    ' Expansion makes the subtasks of a summary successor direct successors too. A loop found on
    ' the way yields no notifications.
    If Not CircExpandPredecessors() Then Return Nothing

    With dt.Columns
      .Add("TaskKey", Type.GetType("System.Int64"))
    End With

    If Len(msPredPairs) > 0 Then
      asNotifyTaskKeys = Split(msPredPairs, "#")
      For lCounter = 0 To asNotifyTaskKeys.Length - 1
        key = asNotifyTaskKeys(lCounter)
        sPred = CircGetPred(key)
        sSucc = CircGetSucc(key)
        If sPred = lTaskKey.ToString Then
          If SchedulingIsValidTask(sSucc) Then
            oTask = mhTasks.Item(sSucc)
            If oTask.bPredecessorsComplete And _
              oTask.iTaskType = kTRACKING_TASK And _
              oTask.iPercComp < 100 Then
              dr = dt.NewRow()
              dr("TaskKey") = sSucc
              dt.Rows.Add(dr)
            End If
          End If
        End If
      Next
    End If

    dv = dt.DefaultView
    If dv.Count > 0 Then
      Return dv
    Else
      Return Nothing
    End If
  End Function

  ' this function adds a predecessor pair, which has the
  ' following format "*<par1>|<par2>*"
  Protected Sub CircAddPredPair(ByVal sPred As String, ByVal sSucc As String)
    ' The "*" markers make InStr match whole pairs only: "*1|2*" is not found inside "*11|22*" or
    ' "*1|23*". A pair that is already present is not added again, so msPredPairs never holds
    ' duplicates. Pairs are separated by "#".
    Dim sKey As String

    sKey = CircBuildPredPair(sPred, sSucc)

    If InStr(msPredPairs, sKey) > 0 Then Exit Sub
    If Len(msPredPairs) = 0 Then
      msPredPairs = sKey
    Else
      msPredPairs = msPredPairs & "#" & sKey
    End If
  End Sub
  ' this functions returns the predecessor pair given the pred-succ key
  ' "*<par1>|<par2>*"
  Protected Function CircBuildPredPair(ByVal sPred As String, ByVal sSucc As String) As String
    ' Argument order matters: (a, b) means a precedes b. Swapping the arguments gives the reverse
    ' link that the loop checks look for.
    Dim sKey As String

    sKey = "*" & sPred & "|" & sSucc & "*"

    Return sKey
  End Function
  ' this function extracts the predecessor key from the
  ' predecessor pair
  Protected Function CircGetPred(ByVal sPredPair As String) As String
    ' Strips every "*" and returns the part before "|": "*12|34*" gives "12".
    Dim sPred As String
    Dim sParts() As String

    ' remove the pair markers
    sPred = u.Replace(sPredPair, "*", "")
    ' split the pair based on the delim
    sParts = Split(sPred, "|")
    Return sParts(0)
  End Function
  ' this functions extracts the successor key from the
  ' predecessor pair
  Protected Function CircGetSucc(ByVal sPredPair As String) As String
    ' "*12|34*" gives "34".
    Dim sSucc As String
    Dim sParts() As String

    ' remove the sart and end pair markers
    sSucc = u.Replace(sPredPair, "*", "")
    ' split the pair based on the markers
    sParts = Split(sSucc, "|")
    Return sParts(1)
  End Function
  ' this function expands all the predecessor and successor tasks
  ' into the msPredPairs collection
  ' Note that if there is a parent and it is a predecessor, then
  ' all the children become predecessors as well, etc etc this 
  ' function pushes the predecessors down onto all children tasks
  Protected Function CircExpandPredecessors() As Boolean
    ' Returns False as soon as a push finds a loop. The first pass makes each predecessor also
    ' precede every descendant of its successor. The second pass makes every descendant of a
    ' predecessor precede the successor. If A precedes summary S with children C1 and C2, pass one
    ' adds "*A|C1*" and "*A|C2*". Each pass loops over a snapshot, so pairs added during a pass
    ' are reached through the recursion rather than the loop, and the second pass sees what the
    ' first added.
    Dim sPredTaskKey As String
    Dim sSuccTaskKey As String
    Dim sTemp As String = ""
    Dim asPreds() As String
    Dim lPredCounter As Integer
    Dim sPredPair As String

    ' With no pairs there is nothing to expand and no loop.
    If Len(msPredPairs) = 0 Then Return True

    sTemp = msPredPairs

    ' split the whole collection by the delim
    asPreds = Split(sTemp, "#")
    ' from the start loop through the predecessor pairs
    For lPredCounter = 0 To asPreds.Length - 1
      ' get each pair
      sPredPair = asPreds(lPredCounter)
      ' from the predecessor extract the task and predecessor keys
      sPredTaskKey = CircGetPred(sPredPair)
      sSuccTaskKey = CircGetSucc(sPredPair)
      ' push the predecessors down for each predecessor pair
      If Not CircPushPredecessorsDown(sPredTaskKey, sSuccTaskKey) Then Return False
    Next

    sTemp = msPredPairs
    asPreds = Split(sTemp, "#")
    For lPredCounter = 0 To asPreds.Length - 1
      sPredPair = asPreds(lPredCounter)
      sPredTaskKey = CircGetPred(sPredPair)
      sSuccTaskKey = CircGetSucc(sPredPair)
      If Not CircPushSuccessorsDown(sPredTaskKey, sSuccTaskKey) Then Return False
    Next
    Return True
  End Function
  ' this function takes a task as its predecessor and then forces this task
  ' on all the children of the successor (recursively), so at that end of 
  ' the run, the parent's predecessors list will contain all the children 
  ' tasks
  Protected Function CircPushPredecessorsDown(ByVal sPredecessorKey As String, _
    ByVal sSuccessorKey As String) As Boolean
    ' try to get a reference to the parent object
    Dim otask As TaskMgr = mhTasks.Item(sSuccessorKey)

    ' if there is actually a task object, then push the predecessor
    ' down onto the child tasks
    If Not (otask Is Nothing) Then
      ' A missing key gives Nothing from the Hashtable, so successors that are not loaded are
      ' skipped rather than treated as errors.
      If Not CircPushPredecessorDown(otask, sPredecessorKey) Then Return False
    End If
    Return True
  End Function
  ' this function takes a task as its predecessor and then forces this task
  ' on all the children of the successor (recursively), so at that end of 
  ' the run, the parent's predecessors list will contain all the children 
  ' tasks
  Protected Function CircPushPredecessorDown(ByRef oParent As TaskMgr, ByVal sPredecessorKey As String) As Boolean
    ' Returns False when the predecessor is one of the descendants, or when a descendant already
    ' precedes it, because adding predecessor-before-descendant would then form a loop.
    Dim lChildCounter As Long
    Dim sChildKey As String
    Dim sPredPair As String
    Dim oChild As TaskMgr

    ' if the task is not a parent, then don't continue
    If Not oParent.bParent Then Return True
    ' if there are no children, then don't continue
    If oParent.alChildren.Count = 0 Then Return True

    ' loop through each child of the task
    For lChildCounter = 0 To oParent.alChildren.Count - 1
      ' childkey is the key of the child task
      sChildKey = oParent.alChildren(lChildCounter)

      ' check if we have an obvious self predecessory
      If sPredecessorKey = sChildKey Then Return False

      ' build the predecessor pair with a child being the task
      ' and the predecessor key the prdecessor key
      sPredPair = CircBuildPredPair(sChildKey, sPredecessorKey)
      ' if the reversed predecessor pair is already in the list, it is circular
      If InStr(msPredPairs, sPredPair) > 0 Then Return False
      ' add the predecessor pair to the list
      CircAddPredPair(sPredecessorKey, sChildKey)

      ' get the child task object
      oChild = mhTasks.Item(sChildKey)
      ' push down any children of the child tasks (recursive)
      If Not CircPushPredecessorDown(oChild, sPredecessorKey) Then Return False
    Next

    Return True
  End Function
  ' this function takes a task as its successor and pushes it's child down
  ' then recursively does the same on all the children
  Protected Function CircPushSuccessorsDown(ByVal sPredecessorKey As String, ByVal sSuccessorKey As String) As Boolean
    ' try to get a reference to the Task object
    Dim otask As TaskMgr = mhTasks.Item(sPredecessorKey)

    If Not (otask Is Nothing) Then
      If Not CircPushSuccessorDown(otask, sSuccessorKey) Then Return False
    End If
    Return True
  End Function
  ' this function takes a task as its successor and pushes it's child down
  ' then recursively does the same on all the children
  Protected Function CircPushSuccessorDown(ByRef oParent As TaskMgr, ByVal sSuccessorKey As String) As Boolean
    ' Mirror of CircPushPredecessorDown: every descendant of the predecessor is recorded as
    ' preceding sSuccessorKey. Returns False when the successor is one of those descendants or
    ' already precedes one of them.
    Dim lChildCounter As Long
    Dim sChildKey As String
    Dim sPredPair As String
    Dim oChild As TaskMgr

    If Not oParent.bParent Then Return True
    If oParent.alChildren.Count = 0 Then Return True

    For lChildCounter = 0 To oParent.alChildren.Count - 1
      sChildKey = oParent.alChildren(lChildCounter)
      If sSuccessorKey = sChildKey Then Return False

      sPredPair = CircBuildPredPair(sSuccessorKey, sChildKey)
      If InStr(msPredPairs, sPredPair) > 0 Then Return False

      CircAddPredPair(sChildKey, sSuccessorKey)

      ' get the next predecessor task to check
      oChild = mhTasks.Item(sChildKey)
      If Not CircPushSuccessorDown(oChild, sSuccessorKey) Then Return False
    Next

    Return True
  End Function


  ' this function returns true if there is a circular predecessor (when the
  ' task being checked has already been found as a predecessor to the 
  ' predecessor task
  Protected Function CircDetectCircularPredecessors(lTaskKey As Long, lPredecessorKey As Long)
    ' Returns True when lTaskKey is a direct or indirect predecessor of lPredecessorKey in the
    ' expanded msPredPairs, so the new link would close a loop. The table holds one row per pair,
    ' with the successor in TaskKey.
    Dim dv As DataView
    Dim dt As New DataTable
    Dim dr As DataRow
    Dim asPreds() As String
    Dim sPred As String
    Dim lPredCounter As Long
    Dim sPredKey As String
    Dim sSuccKey As String


    With dt.Columns
      .Add("TaskKey", Type.GetType("System.Int64"))
      .Add("PredecessorKey", Type.GetType("System.Int64"))
    End With

    If Len(msPredPairs) > 0 Then
      asPreds = Split(msPredPairs, "#")
      ' loop through the predecessor pairs
      For lPredCounter = 0 To asPreds.Length - 1
        sPred = asPreds(lPredCounter)
        sPredKey = CircGetPred(sPred)   ' get the predeceessor key
        sSuccKey = CircGetSucc(sPred)   ' get the successor key

        dr = dt.NewRow()
        dr("TaskKey") = sSuccKey
        dr("PredecessorKey") = sPredKey
        dt.Rows.Add(dr)
      Next
    End If

    dv = dt.DefaultView
    ' Cleared for each check so that keys visited by an earlier call do not cut this search short.
    mhParentCheckedInCircDetection = New Collections.Hashtable()

    If CircFindTaskKey(lTaskKey.ToString, lPredecessorKey, dv.Table.Copy().DefaultView) Then Return True

    Return False
  End Function
  Protected Sub CircLog(ByVal sPath As String, ByVal sFindKey As String, ByVal lParentKey As Long, ByVal dv As DataView)
    ' Appends the search key, the key being expanded, and the predecessor keys in the current view
    ' to sPath.
    Dim drv As DataRowView
    Dim sw As StreamWriter
    Dim sText As String
    sText = "FINDKEY=" & sFindKey & vbNewLine
    sText = sText & "PARENTKEY=" & lParentKey
    sText = sText & vbNewLine
    For Each drv In dv
      sText = sText & "   PREDKEY=" & u.OverrideNull(drv("PredecessorKey"), 0)
      sText = sText & vbNewLine
    Next
    sText = sText & "=====================================" & vbNewLine

    sw = New StreamWriter(sPath, True)
    sw.Write(sText)
    sw.Close()
  End Sub
  ' this function checks if the pred-succ key passed to it is present in the
  ' list of tasks/parents
  Protected Function CircFindTaskKey(ByVal sFindKey As String, _
    ByVal lParentKey As Long, _
    ByVal dv As DataView) As Boolean
    ' Walks backwards through predecessors from lParentKey and returns True when a predecessor it
    ' reaches is sFindKey or any key already on the path. sFindKey grows by one key per level:
    ' searching for 10 from predecessor 25 calls again with "10|25" for each predecessor of 25.
    Dim drv As DataRowView

    ' check if the parent key passed to the function is already stuck in the
    ' hashtable. This is used to avoid recursion problems.
    ' i.e the parent task has been checked, but no pred-succ were found for it
    If mhParentCheckedInCircDetection.ContainsKey(CStr(lParentKey)) Then Return False

    ' add the current parent key to the hashtable
    mhParentCheckedInCircDetection.Add(CStr(lParentKey), lParentKey)

    ' filter all the predecessor that has the parent key passed to the function
    dv.RowFilter = "TaskKey = " & lParentKey

    ' if the preedecessor was not found then no circular relationship was detected
    If dv.Count = 0 Then Return False

    For Each drv In dv
      ' if the search key is in the text
      If CircInStr(sFindKey, u.OverrideNull(drv("PredecessorKey"))) Then Return True
      ' otherwise recursively check for the search key with the
      ' successor key of the predecessors
      If CircFindTaskKey(sFindKey & "|" & lParentKey.ToString, CLng(drv("PredecessorKey")), dv.Table.Copy().DefaultView) Then Return True
    Next

    Return False
  End Function
  ' this function checks if sStr1 is found in sStr2
  Protected Function CircInStr(ByVal sStr1 As String, ByVal sStr2 As String) As Boolean
    ' sStr1 is a path of task keys joined by "|" and sStr2 is a single key, and only whole keys
    ' match. For sStr1 = "12|345" and sStr2 = "34", the left part "12|" is not "34|", the right
    ' part "|345" is not "|34", and "|34|" does not occur, so the result is False even though "34"
    ' appears as text.
    Dim sLT As String
    Dim sRT As String
    Dim sStr As String
    Dim sDelim As String

    ' set the delim, and if there is none (i.e single item)
    ' or the string is 0, return false
    sDelim = "|"
    If (Len(sStr1) = 0) Or (Len(sStr2) = 0) Then Return False

    ' if there is no delimter in the stirng, then the string
    ' is only one task, return true if it is found
    If InStr(sStr1, sDelim) = 0 Then
      If sStr1 = sStr2 Then
        Return True
      Else
        Return False
      End If
    End If

    ' does the task appear on the left
    sRT = sStr2 & sDelim
    sLT = Left(sStr1, InStr(sStr1, sDelim))
    If sLT = sRT Then Return True

    ' does the task appear on the right
    sRT = sDelim & sStr2
    sLT = Right(sStr1, Len(sStr1) - InStrRev(sStr1, sDelim) + 1)
    If sLT = sRT Then Return True

    ' check if the task appears in the middle
    sStr = sDelim & sStr2 & sDelim
    If InStr(sStr1, sStr) > 0 Then Return True
    Return False
  End Function
  ' This function detects if by moving a task it will invalidate any dependencies and 
  ' create a circular relationshp where the user cannot move tasks without having
  ' to delete other predecessors
  Protected Function CircDetectCircularPredecessorSafe(ByVal sMoveTaskKey As String) As Boolean

    ' Collects into msInvalidPreds the TaskPredecessorKey of every link with exactly one end
    ' inside the moved task's subtree. CircRemoveCircularPredecessors deletes these later, so
    ' moving a branch drops its links to tasks outside it. Links wholly inside or wholly outside
    ' the subtree are kept. This always returns True.
    Dim drv As DataRowView
    Dim sPredKey As String
    Dim sSuccKey As String
    Dim bOK As Boolean
    Dim lKey As Long

    ' if there are no tasks, then the predecessor is circular
    If mhTasks.Count = 0 Then Return True
    ' Both early returns here come before msInvalidPreds is cleared, so it keeps whatever it held
    ' from an earlier call.
    If mdvPreds.Count = 0 Then Return True

    msInvalidPreds = ""

    ' Needs alChildren loaded. The subtree is the task plus all its descendants.
    CircGetTasksToMove(sMoveTaskKey, True)

    For Each drv In mdvPreds
      bOK = True
      lKey = u.OverrideNull(drv("TaskPredecessorKey"), 0)
      sSuccKey = u.OverrideNull(drv("TaskKey"), "")
      sPredKey = u.OverrideNull(drv("PredecessorKey"), "")
      If mhTasksToMove.ContainsKey(sSuccKey) Or mhTasksToMove.ContainsKey(sPredKey) Then
        If mhTasksToMove.ContainsKey(sSuccKey) And _
          mhTasksToMove.ContainsKey(sPredKey) Then
          bOK = True
        Else
          bOK = False
        End If
      End If
      If Not bOK Then
        If Len(msInvalidPreds) = 0 Then
          msInvalidPreds = lKey
        Else
          msInvalidPreds = msInvalidPreds & "," & lKey
        End If
      End If
    Next

    Return True
  End Function
  Protected Sub CircGetTasksToMove(ByVal sMoveTaskKey As String, ByVal bNewCheck As Boolean)
    ' bNewCheck starts a new set, and recursive calls pass False to add to it. Hashtable.Add
    ' throws if a key is added twice, so a task must not appear under two parents.
    Dim lChildCounter As Long
    Dim sChildTaskKey As String
    Dim oParent As TaskMgr

    If bNewCheck Then
      mhTasksToMove = New Collections.Hashtable()
    End If

    oParent = mhTasks.Item(sMoveTaskKey)
    If oParent Is Nothing Then Exit Sub
    mhTasksToMove.Add(sMoveTaskKey, sMoveTaskKey)
    If oParent.alChildren.Count = 0 Then Exit Sub

    ' if there are children tasks then check if they will still have valid 
    ' predecessors when moved (recursive)
    For lChildCounter = 0 To oParent.alChildren.Count - 1
      sChildTaskKey = oParent.alChildren(lChildCounter)
      CircGetTasksToMove(sChildTaskKey, False)
    Next
  End Sub
  ' this function removed all the invalid predeccesors from the database
  Protected Sub CircRemoveCircularPredecessors()
    ' msInvalidPreds is a comma list of numeric keys, such as "41,57", placed directly in the IN
    ' list. An empty list deletes nothing.
    Dim sSQL As String

    If Len(msInvalidPreds) = 0 Then Exit Sub
    sSQL = "DELETE tTaskPredecessor " & _
      "WHERE TaskPredecessorKey IN (" & msInvalidPreds & ")"
    d.RemoveParameters()
    d.ExecNonQuery(CommandType.Text, sSQL, True)
  End Sub


  ''' <summary>
  ''' f gets a DAL on this connection only when one was given to the constructor.
  ''' </summary>
  Public Sub ProjectRollup()
    'use Business layer to prevent duplicate code of rollup
    If Len(msConn) > 0 Then f.d = New DAL(msConn)
    'Note this rollup does not do all columns that the client project rollup does
    f.ProjectRollup(-1, "", ProjectRollupTranType.All, 1, 1, 1, 1, 0, 0)
  End Sub

  Public Sub ScheduleAll(Optional ByVal Threaded As Boolean = False)
    ' Active projects of unlocked companies that have a tPreference row. In threaded mode each
    ' project runs on a pool thread with its own ScheduleMgr, because one instance holds one
    ' project's tasks at a time.
    Dim sSQL As String = "Select p.ProjectKey, p.CompanyKey from tProject p (nolock) inner join tCompany c (nolock) on p.CompanyKey = c.CompanyKey "
    sSQL = sSQL & " inner join tPreference pr (nolock) on c.CompanyKey = pr.CompanyKey"
    sSQL = sSQL & " Where p.Active = 1 and c.Locked = 0"
    Dim dv As DataView = d.ExecuteDataView(CommandType.Text, sSQL)
    Dim lastProjectKey As Long = 0

    ' startTime and poolCount let the last pool thread log the total minutes.
    startTime = Now
    poolCount = dv.Count

    For Each drv As DataRowView In dv
      Try
        If Threaded Then
          System.Threading.ThreadPool.QueueUserWorkItem(New System.Threading.WaitCallback(AddressOf ScheduleProjectThread), drv("ProjectKey"))
        Else
          ' This path reuses this instance for each project and does not call RescheduleBuckets.
          ' miScheduleOrder is not reset, so schedule order numbers keep rising across projects.
          Me.ScheduleProject(CLng(drv("ProjectKey")), Nothing)
        End If
      Catch ex As Exception
        LogMessage(ex.Message & vbNewLine & ex.StackTrace)
        If u.FileExists(AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "LogMessages.txt") Then
          Me.DebugLogTasks(AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "MessagesRescheduleTasks.txt")
        End If
      End Try
    Next

    Try
      ' In threaded mode this runs as soon as the work items are queued and does not wait for them
      ' to finish.
      ProjectRollup()
    Catch ex As Exception
      LogMessage(ex.Message & vbNewLine & ex.StackTrace)
    End Try
  End Sub

  Public Sub ScheduleProjectThread(projectKey As Object)
    Try
      ' Pool threads take the machine culture. Fixing culture 1033 (English, United States) makes
      ' CDate, Date.Parse and ToShortDateString handle dates such as "1/1/2050" month first, as
      ' the rest of this class expects.
      Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(1033)
      Threading.Thread.CurrentThread.CurrentUICulture = New Globalization.CultureInfo(1033)
      ' A new instance per thread, on the shared connection string. This instance only counts
      ' finished projects.
      Dim sc As New ScheduleMgr(msConn)
      sc.ScheduleProject(CLng(projectKey), Nothing)
      sc.RescheduleBuckets()
      ' Interlocked keeps the count right when threads finish at the same moment.
      Threading.Interlocked.Decrement(poolCount)
      LogMessage("Pool Count " & poolCount)
      Debug.WriteLine("Pool Count " & poolCount)
      If poolCount < 1 Then LogMessage("Total Minutes:" & DateDiff(DateInterval.Minute, startTime, Now))
    Catch ex As Exception
      Debug.WriteLine(ex.Message)
    End Try
  End Sub

  Public ReadOnly Property companyKey As Long
    Get
      Return mlCompanyKey
    End Get
  End Property

  Private _automationList As ArrayList
  Public Property automationList As ArrayList
    Get
      If _automationList Is Nothing Then
        _automationList = New ArrayList
      End If
      Return _automationList
    End Get
    Set(value As ArrayList)
      _automationList = value
    End Set
  End Property

  Private Sub addAutomationEvent(scope As String, trigger As String, triggeringEntityKey As Long,
                      Optional originalData As String = "", Optional newData As String = "",
                      Optional otherData As ASObject = Nothing)
    ' Goes into the list held by automationList, which may be the caller's list from
    ' ScheduleProject.
    Dim automationEvent As New ASObject
    automationEvent("scope") = scope
    automationEvent("trigger") = trigger
    automationEvent("triggeringEntityKey") = triggeringEntityKey
    automationEvent("eventData") = u.createAutomationEventData(originalData, newData, otherData)

    automationList.Add(automationEvent)
  End Sub

  Public Sub ScheduleProject(ByVal lProjectKey As Long, _
                             ByVal automationList As ArrayList, _
                             Optional ByVal updateBudgetTaskKeys As Boolean = False)
    Try
      ' The caller's list is kept by reference, so events added by addAutomationEvent show up in
      ' it. Passing Nothing makes the automationList property create a fresh list on first use.
      _automationList = automationList

      ' load the project information
      If Not LoadProjectCompanyInfo(lProjectKey, True) Then Exit Sub

      ' Load all collections for project
      LoadTasksComplete(lProjectKey, miScheduleDirection)
      ' Only tasks with ScheduleTask = 1 are loaded, so links to other tasks are ignored by the
      ' scheduling below.
      If mhTasks.Count = 0 Then Exit Sub


      ' push the predecessors of the parents down to their children
      SchedulingPushPredecessorsDown()

      ' Set the scheduling status of each task
      ErrorString = ""

      ' Depth counter for SchedulingSetTaskDates. Only recursive calls raise it, so it is 0 at
      ' each top-level call.
      setTaskDatesRecurssionCounter = 0

      Dim securedTaskList As New Collections.ArrayList

      Dim otask As TaskMgr
      Dim ide As Collections.IDictionaryEnumerator

      ide = mhTasks.GetEnumerator()
      While ide.MoveNext()
        ' ErrorString is set when a loop is found. Leaving here skips every save step below, so
        ' nothing is written for this project.
        If Len(ErrorString) > 0 Then Exit Sub

        otask = ide.Value
        ' The visited set covers one top-level call and the tasks it reaches. A task met again
        ' before it has dates is reported as a loop.
        mhTaskProcessedInScheduling.Clear()

        ' Duration Of Project tasks can take an end or start from the dates of all other tasks, so
        ' they are scheduled after everything else.
        If otask.iTaskConstraint = TaskConstraintEnum.DurationOfProject Then
          securedTaskList.Add(otask)
        Else
          SchedulingSetTaskDates(otask)
        End If
      End While
      If Len(ErrorString) > 0 Then Exit Sub

      If securedTaskList.Count > 0 Then
        Dim i As Long
        For i = 0 To securedTaskList.Count - 1
          mhTaskProcessedInScheduling.Clear()
          SchedulingSetTaskDates(securedTaskList(i))
        Next
      End If

      ' set the predecessors complete field of all tasks
      SchedulingSetPredecessorsComplete()

      ' set the event dates
      SchedulingSetEventDates()

      ' The predecessor flags and event dates above must be set before SchedulingUpdateTasks
      ' writes them. Budget keys are rebuilt only on request.
      If updateBudgetTaskKeys Then
        UISetBudgetTaskKeys()
      End If

      ' update the tasks
      SchedulingUpdateTasks(lProjectKey)
      ' update the summary values of the project
      SchedulingUpdateProject(lProjectKey)

    Catch ex As Exception
      u.logError("ProjectKey: " & lProjectKey & vbNewLine & ex.Message & vbNewLine & ex.StackTrace)
    End Try
  End Sub

  Public Sub RescheduleBuckets()
    ' Uses mlCompanyKey and mlProjectKey, so it must run after ScheduleProject has loaded a
    ' project. The work is done as the lowest-keyed active administrator of the company (0 when
    ' there is none), and "today" is the company's local date without time. A failing assignment
    ' is logged and the rest continue.
    Dim lDT As DataTable
    Dim lTUH As TaskUserHour
    Dim lUserKey As Long = 0
    Dim lTimeZoneIndex As Long = 35
    Dim lArr As Array

    Dim drMin As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT MIN(UserKey) AS UserKey FROM tUser (nolock) WHERE CompanyKey=" & mlCompanyKey & " AND Active = 1 AND Administrator = 1")

    If drMin IsNot Nothing Then
      lUserKey = u.OverrideNull(drMin("UserKey"), 0)
    End If

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", mlCompanyKey)
    Dim dr As DataRow = d.ExecuteDataRow("sptCompanyGet")
    If (dr IsNot Nothing) Then
      lTimeZoneIndex = u.OverrideNull(dr("TimeZoneIndex"), 35)
    End If

    Dim todayLocal As DateTime = u.ToLocalTime(Now.ToUniversalTime(), lTimeZoneIndex)
    ' Assigning the short date string keeps only the date part, so 14:35 on a day becomes 00:00 of
    ' that day.
    Dim today As DateTime = todayLocal.ToShortDateString

    lTUH = Nothing
    lTUH = New TaskUserHour("Web-ScheduleMgr", mlCompanyKey, lUserKey, msConn)
    d.RemoveParameters()

    lDT = d.ExecuteDataTable(CommandType.Text, "SELECT tu.*, t.PlanStart, t.PlanComplete, t.PlanDuration FROM tTaskUser tu (NOLOCK) INNER JOIN tTask t (NOLOCK) ON tu.TaskKey = t.TaskKey WHERE t.ScheduleTask = 1 AND ProjectKey = " & mlProjectKey)

    If lDT.Rows.Count > 0 Then
      'Load the task assignments into an array
      lArr = u.getArrayFromDataTable(lDT)

      'Process Rows
      For Each asObj As Object In lArr
        Try
          TaskUserHour.loadForAssignment(asObj, True, True, msConn,,,, today)
          lTUH.recalcBucketRow(asObj, asObj("PlanStart"), asObj("PlanComplete"), u.OverrideBlank(asObj("PlanDuration"), 0, ""))
        Catch ex As Exception
          LogMessage("Error recalculating bucket row. TaskUserKey: " & u.OverrideBlank(asObj("TaskUserKey"), 0, "").ToString & ". Error: " & ex.Message & vbCrLf & "Call Stack: " & ex.StackTrace)
        End Try
      Next
    End If
  End Sub

  Protected Function SchedulingFindTaskInPredecessors(ByVal sFindKey As String, _
                                  ByVal sTaskKey As String) As Boolean
    ' True when sFindKey is reached through the planning links of sTaskKey, or when either key
    ' meets itself on the way.
    Dim lPredCounter As Long
    Dim sPredKey As String
    Dim otask As TaskMgr

    otask = mhTasks.Item(sTaskKey)
    If otask Is Nothing Then Return False
    If otask.alPreds.Count = 0 Then Return False

    For lPredCounter = 0 To otask.alPreds.Count - 1
      sPredKey = otask.alPreds(lPredCounter).sPredKey

      ' if the key we are looking for is the current
      ' predecessor then return success
      If sPredKey = sFindKey Or _
        sPredKey = sTaskKey Or _
        sFindKey = sTaskKey Then
        Return True
      End If

      ' if the current predecessor is a parent then check if the
      ' key is within the predecessors
      ' Note this stuff is all done recursively
      If SchedulingFindTaskInPredecessors(sFindKey, sPredKey) Then Return True
    Next

    Return False
  End Function
  ''' <summary>
  ''' True when sFindKey is a descendant of sTaskKey; the task itself does not count.
  ''' </summary>
  Protected Function SchedulingFindTaskInChildren(ByVal sFindKey As String, _
                                  ByVal sTaskKey As String) As Boolean
    Dim lChildCounter As Long
    Dim sChildKey As String
    Dim otask As TaskMgr

    otask = mhTasks.Item(sTaskKey)
    If otask Is Nothing Then Return False
    If otask.alChildren.Count = 0 Then Return False

    For lChildCounter = 0 To otask.alChildren.Count - 1
      sChildKey = otask.alChildren(lChildCounter)

      ' if the child key is the key we are checking
      ' for then we found it and return true
      If sChildKey = sFindKey Then Return True

      ' recursively check the children
      If SchedulingFindTaskInChildren(sFindKey, sChildKey) Then Return True
    Next

    Return False
  End Function
  ''' <summary>
  ''' True when sFindKey is an ancestor. The walk ends at a task that is not loaded, which includes
  ''' the empty parent key of a top-level task.
  ''' </summary>
  Protected Function SchedulingFindPredecessorInParents(ByVal sFindKey As String, _
                                    ByVal sTaskKey As String) As Boolean
    Dim otask As TaskMgr

    otask = mhTasks.Item(sTaskKey)
    If otask Is Nothing Then Return False

    ' check if the parent key is the one we are checking
    ' if so then return true
    If otask.sParentKey = sFindKey Then Return True

    ' check if the parent is a parent of the parent
    If SchedulingFindPredecessorInParents(sFindKey, otask.sParentKey) Then Return True

    Return False
  End Function

  ' this function determine the scheduling dates for a given task
  Protected Sub SchedulingSetTaskDates(ByRef oTask As TaskMgr, Optional recur As Boolean = False)
    ' if the task has already been scheduled don't bother
    ' looking deeper
    Dim sMaxDate As String
    ' Gives oTask planned dates after first scheduling its predecessors and, for a summary, its
    ' children. Each recursive call raises setTaskDatesRecurssionCounter, and every exit path of
    ' such a call must lower it again. At depth 100 the task is left without dates.
    Dim sTaskEnd As String

    Dim sTaskKey As String
    Dim sTaskName As String

    If oTask.bScheduled Then
      Exit Sub
    End If


    If recur Then
      setTaskDatesRecurssionCounter += 1
    End If

    If setTaskDatesRecurssionCounter > 0 Then
      ' Logged every 20 levels so that deep chains show up in the error log before the hard stop.
      If setTaskDatesRecurssionCounter Mod 20 = 0 Then
        u.logError("******************************************" & vbNewLine &
                   "SchedulingSetTaskDates recurssion counter: " & setTaskDatesRecurssionCounter.ToString & vbNewLine &
                   "******************************************")
      End If
      If setTaskDatesRecurssionCounter = 100 Then
        u.logError("******************************************" & vbNewLine &
                   "Recurssion level has reached 100" & vbNewLine &
                   "******************************************")
        If recur Then
          setTaskDatesRecurssionCounter -= 1
        End If
        Exit Sub ' Exit the procedure if the recurssion level is too deep
      End If
    End If


    ' Today in the company's time zone. A zero or negative index falls back to server time.
    Dim todayLocal As Date
    If companyTimeZoneIndex > 0 Then
      todayLocal = u.ToLocalTime(Now.ToUniversalTime(), companyTimeZoneIndex)
    Else
      todayLocal = Now
    End If

    ' set the project start date
    If miScheduleDirection = ScheduleDirectionEnum.FromProjectStart Then
      sMaxDate = msProjectStartDate
      sTaskEnd = oTask.sPlanComplete

      Dim setToToday As Boolean = False
      ' When auto-scheduling is on and the project start has passed, the task is pulled forward to
      ' today. And does not short-circuit in VB, so CDate(sMaxDate) runs even with auto-scheduling
      ' off, and the project start must always parse.
      If Me.mbAutoScheduleProjects And CDate(sMaxDate) < CDate(todayLocal.ToShortDateString) Then
        setToToday = True
      End If

      ' When actual dates do not drive the plan, a started task keeps its current planned start
      ' and is not moved to today.
      If mbActualDateUpdatesPlan = False Then
        If Len(oTask.sActStart) > 0 Then
          setToToday = False
          sMaxDate = oTask.sPlanStart
        End If
      End If
      ' As above, sTaskEnd (the planned completion) must parse here whether or not
      ' mbAutoScheduleTaskEndDate is on.
      If Me.mbAutoScheduleTaskEndDate And CDate(sTaskEnd) < CDate(todayLocal.ToShortDateString) Then
        'set end date to yesterday if it was not completed
        If Len(oTask.sActStart) > 0 And Len(oTask.sActComplete) = 0 Then
          Dim dtEnd As Date = DateAdd(DateInterval.Day, -1, todayLocal)
          sTaskEnd = dtEnd.ToShortDateString
          sTaskEnd = moDayMgr.MoveDate(sTaskEnd, 1, 1, oTask.bWorkAnyDay)
          oTask.sPlanComplete = sTaskEnd
          oTask.lDuration = moDayMgr.CalcDuration(oTask.sActStart, oTask.sPlanComplete, oTask.lDuration, oTask.bWorkAnyDay)
        End If
      End If

      If setToToday Then
        Dim todayWorkDay As Date = todayLocal
        If Not oTask.bWorkAnyDay Then
          Dim max As Integer = 0
          ' Steps to the next work day for tasks limited to work days. The 500-step cap stops the
          ' loop if no day qualifies.
          While Not moDayMgr.IsWorkDay(todayWorkDay) And max < 500
            todayWorkDay = todayWorkDay.AddDays(1)
            max += 1
          End While
        End If

        sMaxDate = todayWorkDay.ToShortDateString
      End If
    Else
      ' When scheduling back from the project end, sMaxDate is the latest allowed date and only
      ' moves earlier below.
      sMaxDate = msProjectCompleteDate
    End If

    sTaskKey = oTask.sKey
    sTaskName = oTask.sTaskName

    ' The task was visited in this pass but has no dates yet, so it lies on the current chain of
    ' predecessors or children: a loop. A task left undated at depth 100 is also reported here if
    ' it is reached again. ErrorString stops ScheduleProject.
    If mhTaskProcessedInScheduling.ContainsKey(sTaskKey) Then
      Me.ErrorString = "Circular Relationship found in ProjectKey:" & Me.mlProjectKey & " TaskKey:" & sTaskKey
      If recur Then
        setTaskDatesRecurssionCounter -= 1 ' Decrement the recursion level
      End If
      Exit Sub
    Else
      mhTaskProcessedInScheduling.Add(sTaskKey, sTaskKey)
    End If



    Dim lPredCounter As Long
    Dim oPredTask As TaskMgr
    Dim sPredTaskKey As String

    ' check all the predecessors of the task
    For lPredCounter = 0 To oTask.alPreds.Count - 1
      ' get the predecessor key
      sPredTaskKey = oTask.alPreds(lPredCounter).sPredKey
      ' if the predecessor key is a valid task
      If SchedulingIsValidTask(sPredTaskKey) Then
        ' get the predecessor object
        oPredTask = mhTasks.Item(sPredTaskKey)
        ' if the predecessor task has not yet been scheduled, the
        ' schedule it
        If Not oPredTask.bScheduled Then
          ' Predecessors get their dates first because this task's start is derived from their
          ' completion dates.
          Call SchedulingSetTaskDates(oPredTask, True)
        End If
      End If
    Next lPredCounter

    ' if this task is a parent
    If oTask.bParent Then
      If oTask.alChildren.Count > 0 Then
        ' loop through all the children and schedule them if they have
        ' not yet been scheduled
        Dim lChildCounter As Long
        Dim oChildTask As TaskMgr
        Dim sChildTaskKey As String
        For lChildCounter = 0 To oTask.alChildren.Count - 1
          sChildTaskKey = oTask.alChildren(lChildCounter)
          If SchedulingIsValidTask(sChildTaskKey) Then
            oChildTask = mhTasks.Item(sChildTaskKey)
            If Not oChildTask.bScheduled Then
              ' Children come first because the summary spans their dates.
              Call SchedulingSetTaskDates(oChildTask, True)
            End If
          End If
        Next lChildCounter

        Dim sMinStartDate As String
        Dim sMaxCompleteDate As String

        ' Sentinels that any real child date replaces. If no child qualifies, the start 1/1/2050
        ' is after the end 1/1/1900, and the scheduling overload puts both on the project start.
        sMinStartDate = "1/1/2050"
        sMaxCompleteDate = "1/1/1900"

        Dim bWorkAnyDay As Boolean = True
        Dim lDuration As Long = 0

        ' traverse through the children and determine the sched dates for parent
        For lChildCounter = 0 To oTask.alChildren.Count - 1
          sChildTaskKey = oTask.alChildren(lChildCounter)
          If SchedulingIsValidTask(sChildTaskKey) Then
            oChildTask = mhTasks.Item(sChildTaskKey)
            ' the parent start is the min child start,
            ' the parent complete is the max child complete
            ' the parent work any day is true only if all the children
            ' are work any day
            sMinStartDate = UtilDateMin(oChildTask.sPlanStart, sMinStartDate)
            sMaxCompleteDate = UtilDateMax(oChildTask.sPlanComplete, sMaxCompleteDate)
            ' A summary works any day only if every child does; one work-days-only child makes it
            ' False.
            bWorkAnyDay = bWorkAnyDay And oChildTask.bWorkAnyDay
            If oChildTask.lDuration > 0 Then
              ' lDuration ends as the duration of the last child with a positive duration. It is
              ' passed to CalcDuration together with the dates.
              lDuration = oChildTask.lDuration
            End If
          End If
        Next lChildCounter
        'set workAnyDay to false as long as at least one child is working days only
        oTask.bWorkAnyDay = bWorkAnyDay
        oTask.lDuration = lDuration
        ' schedule the parent task
        SchedulingScheduleTask(sMaxDate, sMinStartDate, sMaxCompleteDate, oTask)
        ' set perccomp was dead man did in the client interface - now needs to be done here
        Call SchedulingSetPercComp(oTask)
      Else
        ' schedule the parent task with start and end at the max date
        SchedulingScheduleTask(sMaxDate, sMaxDate, sMaxDate, 0, oTask)
      End If
    End If

    If Not oTask.bParent Then

      ' One in-weeks link is enough to make a day-of-week constraint pick a day inside the week of
      ' the computed date.
      Dim bSetInWeek As Boolean = False

      ' check all the predecessors of the task
      For lPredCounter = 0 To oTask.alPreds.Count - 1
        Dim bSetInWeekPred As Boolean = False

        sPredTaskKey = oTask.alPreds(lPredCounter).sPredKey
        Dim lLag As Long = oTask.alPreds(lPredCounter).lLag
        Dim lInWeeks As Long = u.OverrideBlank(oTask.alPreds(lPredCounter).lInWeeks, 0, "")
        ' if the predecessor key is a valid task
        If SchedulingIsValidTask(sPredTaskKey) Then
          oPredTask = mhTasks.Item(sPredTaskKey)
          If lInWeeks = 1 Then
            bSetInWeekPred = True
            If bSetInWeek = False Then bSetInWeek = True
          End If

          ' depending on the direction the project is scheduling
          ' move the date accordingly, and check if it later/earlier
          ' than any other task
          If miScheduleDirection = ScheduleDirectionEnum.FromProjectStart Then
            ' need to make sure direction is not backward
            Dim lWay As Short
            ' The sign of the lag only chooses the direction, and MoveDate gets the size. A lag of
            ' -2 becomes lWay -1 and lLag 2.
            If lLag < 0 Then
              lWay = -1
            Else
              lWay = 1
            End If

            lLag = System.Math.Abs(lLag)
            Dim sDate As String
            sDate = oPredTask.sPlanComplete
            ' the pred complete is moves in the direction of the schedule
            If lInWeeks <> 0 Then
              ' In-weeks links move with work-any-day forced on, whatever the task's own setting.
              sDate = moDayMgr.MoveDate(sDate, lLag, lWay, True, True)
            Else
              sDate = moDayMgr.MoveDate(sDate, lLag, lWay, oTask.bWorkAnyDay)
            End If
            ' After a predecessor with a duration, the date moves one more day forward so the task
            ' starts after the predecessor's last day. A zero-duration predecessor lets it start
            ' on the same day.
            If oPredTask.lDuration > 0 Then
              If lInWeeks <> 0 Then
                sDate = moDayMgr.MoveDate(sDate, 1, 1, True, False)
              Else
                sDate = moDayMgr.MoveDate(sDate, 1, 1, oTask.bWorkAnyDay, False, True)
              End If
            End If
            ' The latest date over all predecessors wins.
            If CDate(sDate) > CDate(sMaxDate) Then
              ' if the new start is greater than the existing max date
              ' then the current start becomes this new one
              sMaxDate = sDate
            End If

          Else ' rtp
            ' need to make sure direction is not backward
            Dim lWay As Short
            ' In this direction alPreds holds successors (see LoadPredecessors). The reference
            ' date is their planned start, a positive lag moves backwards, and the earliest date
            ' wins.
            If lLag >= 0 Then
              lWay = -1
            Else
              lWay = 1
            End If

            lLag = System.Math.Abs(lLag)
            Dim sDate As String
            sDate = oPredTask.sPlanStart
            ' the pred complete is moves in the direction of the schedule
            If lInWeeks <> 0 Then
              sDate = moDayMgr.MoveDate(sDate, lLag, lWay, True, True)
            Else
              sDate = moDayMgr.MoveDate(sDate, lLag, lWay, oTask.bWorkAnyDay)
            End If
            ' One more day back so the task ends before the successor's first day.
            If oPredTask.lDuration > 0 Then
              If lInWeeks <> 0 Then
                sDate = moDayMgr.MoveDate(sDate, 1, -1, True, False)
              Else
                sDate = moDayMgr.MoveDate(sDate, 1, -1, oTask.bWorkAnyDay, False, True)
              End If
            End If
            If CDate(sDate) < CDate(sMaxDate) Then
              ' if the new end is less than the existing max date
              ' then the current end becomes this new one
              sMaxDate = sDate
            End If
          End If
        End If
      Next lPredCounter ' loop through each predecessor

      SchedulingScheduleTask(sMaxDate, oTask, bSetInWeek)
    End If

    If recur Then
      setTaskDatesRecurssionCounter -= 1 ' Decrement the recursion level
    End If
  End Sub

  ' this function takes a task starting date (and parent dates if applicable)
  ' and calculates an end date giving due consideration to work any day
  ' preferences
  Protected Sub SchedulingScheduleTask(ByVal sMaxDate As String, _
                       ByRef oTask As TaskMgr, Optional ByVal setInWeek As Boolean = False)
    ' Leaf tasks: turns the date allowed by the links (earliest, or latest when scheduling back)
    ' into a planned start and end under the task's constraint.
    Dim bNoEndSchedule As Boolean = True
    ' Actual dates fix the plan only when all of these hold: the actual date exists,
    ' mbActualDateUpdatesPlan is on, and the task is not recurring. Otherwise the dates are
    ' computed.
    Dim bNoStartSchedule As Boolean = True
    Dim sConstraint As String
    Dim sConstraintDate As String = ""
    Dim lDuration As Long
    Dim bWorkAnyDay As Boolean
    Dim sStart As String = ""
    Dim sEnd As String = ""
    Dim setToDayOfWeek As Boolean = False
    Dim dayOfWeek As Date
    Dim iConstraintDayOfTheWeek As Long

    ' if there is no actual start, then we need to schedule this
    If Len(oTask.sActStart) = 0 Then bNoStartSchedule = False
    ' if we don't try to have actual dates alter the plan
    If Not mbActualDateUpdatesPlan Then bNoStartSchedule = False
    ' Also true for Recurring Tasks
    If oTask.recurringFreq > 0 Then bNoStartSchedule = False

    ' if there is no actual end, then we need to schedule this
    If Len(oTask.sActComplete) = 0 Then bNoEndSchedule = False
    ' if we don't try to have actual dates alter the plan
    If Not mbActualDateUpdatesPlan Then bNoEndSchedule = False
    ' Also true for Recurring Tasks
    If oTask.recurringFreq > 0 Then bNoEndSchedule = False

    ' first we need to check the constraint to see if we can instantly set the
    ' task schedule
    sConstraint = UtilNamedConstraint(oTask.iTaskConstraint)
    sConstraintDate = oTask.sConstraintDate
    lDuration = oTask.lDuration
    bWorkAnyDay = oTask.bWorkAnyDay

    iConstraintDayOfTheWeek = oTask.iConstraintDayOfTheWeek
    ' ConstraintDayOfTheWeek values 1..7 map to DayOfWeek 0..6, Sunday first, through the -1
    ' below. 0 means no such constraint.
    If iConstraintDayOfTheWeek > 0 Then
      setToDayOfWeek = True
      dayOfWeek = u.ParseStringToDate(sMaxDate, -1)
      ' With an in-weeks link the day is chosen inside the week of sMaxDate and can fall before
      ' it: for a Wednesday sMaxDate and value 2 (Monday), the result is the Monday two days
      ' earlier. Without such a link, the first matching day on or after sMaxDate is taken, here
      ' the following Monday.
      If setInWeek Then
        ' Set the Date to the beginning of the week
        dayOfWeek = dayOfWeek.AddDays(-1 * (dayOfWeek.DayOfWeek))
        ' Set the day of week to the earliest possible date based on the day of week setting
        While dayOfWeek.DayOfWeek <> (iConstraintDayOfTheWeek - 1)
          dayOfWeek = dayOfWeek.AddDays(1)
        End While
        ' These loops move a whole week at a time and end only when IsWorkDay accepts that weekday
        ' in some week.
        If Not bWorkAnyDay Then
          'set day of week to a prior week if it is not a work day
          While Not moDayMgr.IsWorkDay(dayOfWeek, True, False)
            dayOfWeek = dayOfWeek.AddDays(-7)
          End While
        End If
      Else
        ' Set the day of week to the earliest possible date based on the day of week setting
        While dayOfWeek.DayOfWeek <> (iConstraintDayOfTheWeek - 1)
          dayOfWeek = dayOfWeek.AddDays(1)
        End While
        If Not bWorkAnyDay Then
          'set day of week to a later week if it is not a work day
          While Not moDayMgr.IsWorkDay(dayOfWeek, True)
            dayOfWeek = dayOfWeek.AddDays(7)
          End While
        End If
      End If

    End If

    '''' timezones
    '''' sMaxDate - client timezone
    '''' sConstraintDate - client timezone
    '''' dayOfWeek - client timezone

    If miScheduleDirection = ScheduleDirectionEnum.FromProjectStart Then
      ' The day-of-week result applies only to As Soon As Possible.
      Select Case sConstraint
        Case "As Soon As Possible" ' asap
          ' use the maxdate
          If setToDayOfWeek Then
            sMaxDate = u.OverrideBlank(dayOfWeek)
          End If
          sConstraintDate = sMaxDate
        ' An empty constraint date, or one before the project start, is replaced by sMaxDate.
        Case "Must Start On", "Start No Earlier Than", "Start No Later Than"
          ' set the constraint, unless it is past...
          If Len(sConstraintDate) = 0 Then
            sConstraintDate = sMaxDate
          ElseIf CDate(sConstraintDate) < CDate(msProjectStartDate) Then
            ' if the const is in the past, use the max date
            sConstraintDate = sMaxDate
          End If
        Case "Must Finish On", "Finish No Earlier Than", "Finish No Later Than"
          If Len(sConstraintDate) = 0 Then
            sConstraintDate = sMaxDate
          ElseIf CDate(sConstraintDate) < CDate(moDayMgr.FindNextDate(lDuration, CDate(msProjectStartDate), kFROM_PROJECT_START, bWorkAnyDay)) Then
            sConstraintDate = sMaxDate
          End If
      End Select
    Else
      Select Case sConstraint
        Case "As Late As Possible"      ' alp
          ' use the max date
          sConstraintDate = sMaxDate
        ' Scheduling back, a start constraint later than the latest start that still fits the
        ' duration before the project end is replaced by sMaxDate.
        Case "Must Start On", "Start No Earlier Than", "Start No Later Than"
          If Len(sConstraintDate) = 0 Then
            sConstraintDate = sMaxDate
          ElseIf CDate(sConstraintDate) > CDate(moDayMgr.FindNextDate(lDuration, CDate(msProjectCompleteDate), -1, bWorkAnyDay)) Then
            ' if the const is in the future, use the max date
            sConstraintDate = sMaxDate
          End If
        Case "Must Finish On", "Finish No Earlier Than", "Finish No Later Than"
          If Len(sConstraintDate) = 0 Then
            sConstraintDate = sMaxDate
          ElseIf CDate(sConstraintDate) > CDate(msProjectCompleteDate) Then
            ' if the const is in the future, use the max date
            sConstraintDate = sMaxDate
          End If
      End Select
    End If

    ''' time zones
    ''' sStart - client timezone
    ''' send - client timezone
    ''' sConstraintDate - client timezone

    'Calculate new Dates
    Select Case sConstraint
      Case "As Soon As Possible"
        sStart = sMaxDate
      Case "Must Start On"
        sStart = sConstraintDate
      Case "Start No Earlier Than"
        ' Start No Earlier Than takes the later of the constraint date and sMaxDate; Start No
        ' Later Than takes the earlier.
        sStart = UtilDateMax(sConstraintDate, sMaxDate)
      Case "Start No Later Than"
        sStart = UtilDateMin(sConstraintDate, sMaxDate)
      Case "As Late As Possible"
        sEnd = sMaxDate
      Case "Must Finish On"
        sEnd = sConstraintDate
      Case "Finish No Earlier Than"
        ' With an actual start driving the plan, the duration is stretched so the task runs from
        ' its actual start at least to the later of sMaxDate and the constraint date. When the
        ' actual start is after the constraint date, it runs only to sMaxDate. The end is never
        ' before the constraint date.
        If bNoStartSchedule Then
          Dim lMinDuration As Integer
          If CDate(oTask.sActStart) > CDate(sConstraintDate) Then
            lMinDuration = moDayMgr.CalcDuration(CDate(oTask.sActStart), CDate(sMaxDate), lDuration, bWorkAnyDay)
          ElseIf CDate(sConstraintDate) > CDate(sMaxDate) Then
            lMinDuration = moDayMgr.CalcDuration(CDate(oTask.sActStart), CDate(sConstraintDate), lDuration, bWorkAnyDay)
          Else
            lMinDuration = moDayMgr.CalcDuration(CDate(oTask.sActStart), CDate(sMaxDate), lDuration, bWorkAnyDay)
          End If
          If lDuration > lMinDuration Then
            sEnd = moDayMgr.FindNextDate(lDuration, CDate(oTask.sActStart), ScheduleDirectionEnum.FromProjectStart, bWorkAnyDay)
          Else
            sEnd = moDayMgr.FindNextDate(lMinDuration, CDate(oTask.sActStart), ScheduleDirectionEnum.FromProjectStart, bWorkAnyDay)
          End If
          sEnd = UtilDateMax(sConstraintDate, sEnd)
        Else
          sEnd = moDayMgr.FindNextDate(lDuration, CDate(sMaxDate), ScheduleDirectionEnum.FromProjectStart, bWorkAnyDay)
          sEnd = UtilDateMax(sConstraintDate, sEnd)
        End If
      Case "Finish No Later Than"
        ' Ends lDuration after sMaxDate, capped at the constraint date.
        sEnd = moDayMgr.FindNextDate(lDuration, CDate(sMaxDate), ScheduleDirectionEnum.FromProjectStart, bWorkAnyDay)
        sEnd = UtilDateMin(sConstraintDate, sEnd)
      Case "Duration Of Project"
        ' process "DurationOfProject" constraint anyway
        If miScheduleDirection = ScheduleDirectionEnum.FromProjectStart Then
          ' Duration Of Project spans the whole project; the other end is filled in below.
          sStart = msProjectStartDate
        Else
          sEnd = msProjectCompleteDate
        End If
      Case Else
        ' Do nothing
    End Select

    Select Case sConstraint
      Case "As Soon As Possible", "Must Start On", "Start No Earlier Than", "Start No Later Than"
        ' Calculate the End and Duration
        If bNoStartSchedule Then
          sStart = oTask.sActStart
        Else
          If Not bWorkAnyDay Then
            ' if it is not a work any day and the day isn't currently a work day then set to the next work day
            If Not moDayMgr.IsWorkDay(sStart) Then
              ' A span of 2 from a non-work day is used to reach the next work day.
              sStart = moDayMgr.FindNextDate(2, CDate(sStart), ScheduleDirectionEnum.FromProjectStart, bWorkAnyDay)
            End If
          End If
        End If
        If bNoEndSchedule Then
          sEnd = oTask.sActComplete
          lDuration = moDayMgr.CalcDuration(CDate(sStart), CDate(sEnd), lDuration, bWorkAnyDay)

        Else
          sEnd = moDayMgr.FindNextDate(lDuration, CDate(sStart), ScheduleDirectionEnum.FromProjectStart, bWorkAnyDay)
        End If
      Case "As Late As Possible", "Must Finish On", "Finish No Earlier Than", "Finish No Later Than"
        ' Calculate the Start and Duration
        If bNoEndSchedule Then sEnd = oTask.sActComplete
        If bNoStartSchedule Then
          sStart = oTask.sActStart
          lDuration = moDayMgr.CalcDuration(CDate(sStart), CDate(sEnd), lDuration, bWorkAnyDay)
        Else
          ' Finish constraints work backwards from the end to get the start.
          sStart = moDayMgr.FindNextDate(lDuration, CDate(sEnd), -1, bWorkAnyDay)
        End If
      Case "Duration Of Project"
        ' process the duration of project constraint which
        ' does not have any start or end date
        If miScheduleDirection = ScheduleDirectionEnum.FromProjectStart Then
          If msProjectCompleteDate.Length = 0 Then
            ' Without a project end date, the latest planned completion of the other tasks is
            ' used. This is why these tasks are scheduled last.
            sEnd = UtilCalcMinMaxProjectDate()
          Else
            sEnd = msProjectCompleteDate
          End If
          lDuration = moDayMgr.CalcDuration(CDate(sStart), CDate(sEnd), lDuration, bWorkAnyDay)
        Else
          If msProjectStartDate.Length = 0 Then
            sStart = UtilCalcMinMaxProjectDate(False)
          Else
            sStart = msProjectStartDate
          End If
          lDuration = moDayMgr.CalcDuration(CDate(sStart), CDate(sEnd), lDuration, bWorkAnyDay)
        End If
    End Select

    ''' time zones
    ''' sStart - client timezone
    ''' send - client timezone
    ''' sConstraintDate - client timezone

    If CDate(sStart) > CDate(sEnd) Then
      ' A start after the end collapses the task to zero duration on its start date.
      sEnd = sStart
      lDuration = 0
    End If

    'Assign values into oTask
    oTask.sMaxDate = sMaxDate
    oTask.sConstraintDate = sConstraintDate
    oTask.sPlanStart = sStart
    oTask.sPlanComplete = sEnd
    oTask.lDuration = lDuration
    oTask.bScheduled = True


    ' Set Schedule order on this item and increment for the next
    miScheduleOrder = miScheduleOrder + 1
    ' miScheduleOrder records the order in which tasks received their dates.
    oTask.iScheduleOrder = miScheduleOrder

    ' Set Task Status
    SchedulingSetTaskStatus(oTask)
  End Sub
  ' This function implements the scheduling of a task.
  ' Here the duration is calculated, and the scheduled flag is set
  Protected Sub SchedulingScheduleTask(ByVal sMaxDate As String, _
                 ByVal sPlanStart As String, _
                 ByVal sPlanComplete As String, _
                 ByRef oTask As TaskMgr)
    ' Summary tasks: start and end come from the children, and the duration is recounted from
    ' them. A start after the end (no dated child) puts both on the project start. A summary is
    ' always stored as As Soon As Possible with sMaxDate as its constraint date.
    Dim bWorkAnyDay As Boolean
    Dim lDuration As Long

    ' Do not set complete for task that starts after the end
    If CDate(sPlanStart) > CDate(sPlanComplete) Then
      sPlanStart = msProjectStartDate
      sPlanComplete = msProjectStartDate
    End If
    bWorkAnyDay = oTask.bWorkAnyDay
    lDuration = oTask.lDuration
    lDuration = moDayMgr.CalcDuration(CDate(sPlanStart), CDate(sPlanComplete), lDuration, bWorkAnyDay)

    ' Set Schedule order on this item and increment for the next
    miScheduleOrder = miScheduleOrder + 1

    ' Assign values into oTask
    oTask.sMaxDate = sMaxDate
    oTask.sPlanStart = sPlanStart
    oTask.sPlanComplete = sPlanComplete
    oTask.lDuration = lDuration
    oTask.bScheduled = True
    oTask.iScheduleOrder = miScheduleOrder

    ' Setting the ConstraintDate and Constraint for Parents
    If oTask.bParent Then
      oTask.iTaskConstraint = 0 'TaskConstraintEnum.AsSoonAsPossible
      oTask.sConstraintDate = sMaxDate
    End If

    ' Set Task Status
    SchedulingSetTaskStatus(oTask)
  End Sub
  Protected Sub SchedulingScheduleTask(ByVal sMaxDate As String, _
                       ByVal sPlanStart As String, _
                       ByVal sPlanComplete As String, _
                       ByVal lDuration As Long, _
                       ByRef oTask As TaskMgr)
    ' Do not set complete for task that starts after the end
    If CDate(sPlanStart) > CDate(sPlanComplete) Then
      ' Used for summaries without children. The duration is taken as given, and the constraint
      ' date is always set to sMaxDate.
      sPlanStart = msProjectStartDate
      sPlanComplete = msProjectStartDate
    End If

    ' Set Schedule order on this item and increment for the next
    miScheduleOrder = miScheduleOrder + 1

    ' Assign values into oTask
    oTask.sMaxDate = sMaxDate
    oTask.sConstraintDate = sMaxDate
    oTask.sPlanStart = sPlanStart
    oTask.sPlanComplete = sPlanComplete
    oTask.lDuration = lDuration
    oTask.bScheduled = True
    oTask.iScheduleOrder = miScheduleOrder

    ' Setting the ConstraintDate and Constraint for Parents
    If oTask.bParent Then
      oTask.iTaskConstraint = 0 'TaskConstraintEnum.AsSoonAsPossible
      oTask.sConstraintDate = sMaxDate
    End If

    ' Set Task Status
    SchedulingSetTaskStatus(oTask)
  End Sub

  ' This function determines the status of a task green - yellow - red
  Protected Sub SchedulingSetTaskStatus(ByRef oTask As TaskMgr)
    ' Sets green, yellow or red plus a note. Later checks overwrite earlier ones, so the result is
    ' the last rule that matched, not the worst. The project-end check at the bottom applies to
    ' summaries too. Tasks excluded from status, or not yet scheduled, stay green with an empty
    ' note.
    Dim sConstraint As String
    ' Set the current time
    Dim dtCurrentTime As Date
    Dim sCurrentTime As String

    If companyTimeZoneIndex > 0 Then
      dtCurrentTime = u.ToLocalTime(Now.ToUniversalTime(), companyTimeZoneIndex)
      sCurrentTime = dtCurrentTime.ToShortDateString
    Else
      dtCurrentTime = Now
      sCurrentTime = dtCurrentTime.ToShortDateString
    End If

    ' Reset first so that a task matching no rule ends green.
    oTask.iTaskStatus = TaskStatusEnum.Green
    oTask.sScheduleNote = ""
    sConstraint = UtilNamedConstraint(oTask.iTaskConstraint)

    ' Don't need to do anything if it hasn't been scheduled yet
    If oTask.bScheduled = False Then Exit Sub

    ' Don't need to do anything if it is excluded from status
    If oTask.bExcludeFromStatus Then Exit Sub

    ' Only do this stuff for leaf nodes
    If Not oTask.bParent Then

      ' Check constraints
      Select Case sConstraint
        Case "As Soon As Possible", "As Late As Possible" 'asap/alp
          ' for the asap calc, if the task start is missed then it is yellow
          ' and if the task completion is missed then it is red
          If Len(oTask.sActStart) = 0 Then
            If CDate(oTask.sPlanStart) < CDate(sCurrentTime) Then
              oTask.iTaskStatus = TaskStatusEnum.Yellow
              oTask.sScheduleNote = "The task should have been started by today, but there is no actual start date."
            End If
            If CDate(oTask.sPlanComplete) < CDate(sCurrentTime) Then
              oTask.iTaskStatus = TaskStatusEnum.Red
              oTask.sScheduleNote = "The task should have been completed before today, but there is no actual completion date."
            End If
          Else
            If CDate(oTask.sActStart) > CDate(oTask.sPlanStart) Then
              oTask.iTaskStatus = TaskStatusEnum.Yellow
              oTask.sScheduleNote = "The task should have been started earlier."
            End If
            If Len(oTask.sActComplete) = 0 Then
              If CDate(oTask.sPlanComplete) < CDate(sCurrentTime) Then
                oTask.iTaskStatus = TaskStatusEnum.Red
                oTask.sScheduleNote = "The task should have been completed before today, but there is no actual completion date."
              End If
            Else
              If CDate(oTask.sActComplete) > CDate(oTask.sPlanComplete) Then
                oTask.iTaskStatus = TaskStatusEnum.Red
                oTask.sScheduleNote = "The task should have been completed earlier."
              End If
            End If
          End If
        Case "Must Start On"      'msa
          ' for the msa calc, if the actual start is not equal to the constraint
          ' date then yellow, if the task complete is missed then it is red
          If Len(oTask.sActStart) = 0 Then
            If CDate(oTask.sConstraintDate) < CDate(sCurrentTime) Then
              oTask.iTaskStatus = TaskStatusEnum.Yellow
              oTask.sScheduleNote = "The task should have been started by today, but there is no actual start date."
            Else
              Dim oPredTask As TaskMgr
              Dim lPredCounter As Long
              ' A predecessor ending after the constraint date makes the task yellow. An error
              ' while comparing leaves the status as it is.
              Try
                If Not oTask.alPreds Is Nothing Then
                  For lPredCounter = 0 To oTask.alPreds.Count - 1
                    oPredTask = mhTasks.Item(oTask.alPreds(lPredCounter).sPredKey)
                    If Not oPredTask Is Nothing Then
                      If CDate(oPredTask.sPlanComplete) > CDate(oTask.sConstraintDate) Then
                        oTask.iTaskStatus = TaskStatusEnum.Yellow
                        oTask.sScheduleNote = "One or more predecessors of this task will not be complete before the constraint date."
                      End If
                    End If
                  Next
                End If
              Catch ex As Exception

              End Try
            End If
          Else
            If CDate(oTask.sConstraintDate) <> CDate(oTask.sActStart) Then
              oTask.iTaskStatus = TaskStatusEnum.Yellow
              oTask.sScheduleNote = "The task start date has not been met."
            End If
          End If
        Case "Start No Earlier Than" 'sne
          ' for the sne calc, if the actual start is before the constraint date
          ' then the task is yellow
          If Len(oTask.sActStart) > 0 Then
            If CDate(oTask.sActStart) < CDate(oTask.sConstraintDate) Then
              oTask.iTaskStatus = TaskStatusEnum.Yellow
              oTask.sScheduleNote = "The task was started too early."
            End If
          End If
        Case "Start No Later Than" 'snl
          ' for the snl calc, if the actual start is after the constraint date
          ' then the task is yellow
          If Len(oTask.sActStart) = 0 Then
            If CDate(oTask.sConstraintDate) < CDate(sCurrentTime) Then
              oTask.iTaskStatus = TaskStatusEnum.Yellow
              oTask.sScheduleNote = "The task should have been started by today, but there is no actual start date."
            End If
          Else
            If CDate(oTask.sConstraintDate) < CDate(oTask.sActStart) Then
              oTask.iTaskStatus = TaskStatusEnum.Yellow
              oTask.sScheduleNote = "The task start date has not been met."
            End If
          End If
        Case "Must Finish On" 'mfo
          If Len(oTask.sActComplete) = 0 Then
            If CDate(oTask.sConstraintDate) < CDate(sCurrentTime) Then
              oTask.iTaskStatus = TaskStatusEnum.Red
              oTask.sScheduleNote = "The task should have been completed by today, but there is no actual complete date."
            Else
              Dim oPredTask As TaskMgr
              Dim lPredCounter As Long
              Try
                If Not oTask.alPreds Is Nothing Then
                  For lPredCounter = 0 To oTask.alPreds.Count - 1
                    oPredTask = mhTasks.Item(oTask.alPreds(lPredCounter).sPredKey)

                    If Not oPredTask Is Nothing Then
                      If miScheduleDirection = ScheduleDirectionEnum.FromProjectStart Then
                        If CDate(oPredTask.sPlanComplete) > CDate(oTask.sPlanStart) Then
                          oTask.iTaskStatus = TaskStatusEnum.Yellow
                          oTask.sScheduleNote = "One or more predecessors of this task will not be complete before this task must start in order for this task to be complete by the constraint date."
                        End If
                      Else
                        ' Scheduling back, alPreds holds successors, so this compares this task's
                        ' end with the successor's start.
                        If CDate(oTask.sPlanComplete) > CDate(oPredTask.sPlanStart) Then
                          oTask.iTaskStatus = TaskStatusEnum.Yellow
                          oTask.sScheduleNote = "This task will not be complete before the successor of this task must start."
                        End If
                      End If
                    End If
                  Next
                End If
              Catch ex As Exception

              End Try
            End If
          Else
            If CDate(oTask.sConstraintDate) < CDate(oTask.sActComplete) Then
              oTask.iTaskStatus = TaskStatusEnum.Red
              oTask.sScheduleNote = "The task complete date has not been met."
            End If
          End If
        Case "Finish No Earlier Than" 'fne
          ' for the fne calc, if the actual complete is before the constraint date
          ' then the task is red
          If Len(oTask.sActComplete) > 0 Then
            If CDate(oTask.sActComplete) < CDate(oTask.sConstraintDate) Then
              oTask.iTaskStatus = TaskStatusEnum.Red
              oTask.sScheduleNote = "The task was completed too early."
            End If
          End If
        Case "Finish No Later Than" 'fnl
          ' for the fnl calc, if the actual complete is after the constraint date
          ' then the task is red
          If Len(oTask.sActComplete) = 0 Then
            If CDate(oTask.sConstraintDate) < CDate(sCurrentTime) Then
              oTask.iTaskStatus = TaskStatusEnum.Red
              oTask.sScheduleNote = "The task should have been completed by today, but there is no actual complete date."
            End If
          Else
            If CDate(oTask.sConstraintDate) < CDate(oTask.sActComplete) Then
              oTask.iTaskStatus = TaskStatusEnum.Red
              oTask.sScheduleNote = "The task complete date has not been met."
            End If
          End If
      End Select

      ' schedule variance

      If Len(oTask.sActComplete) > 0 Then
        ' Applies whatever the constraint: finishing after the planned completion, or still being
        ' open after it, is red.
        If CDate(oTask.sActComplete) > CDate(oTask.sPlanComplete) Then
          ' the planned complete is earlier than the actual, so red
          oTask.iTaskStatus = TaskStatusEnum.Red
          oTask.sScheduleNote = "The task should have been completed earlier."
        End If
      Else
        If CDate(sCurrentTime) > CDate(oTask.sPlanComplete) Then
          ' the current time is later than the planned complete, so red
          oTask.iTaskStatus = TaskStatusEnum.Red
          oTask.sScheduleNote = "The task should have been completed earlier."
        End If
      End If
    End If

    ' Applies to summaries as well as leaves.
    If Len(msProjectCompleteDate) > 0 Then
      If CDate(oTask.sPlanComplete) > CDate(msProjectCompleteDate) Then
        oTask.iTaskStatus = TaskStatusEnum.Red
        oTask.sScheduleNote = "The task will not be completed by the project completion date."
      End If
    End If
  End Sub

  Protected Sub SchedulingSetPercComp(ByRef oTask As TaskMgr)
    ' this deadman did very well in the client interface
    ' the function rolls up the summary percent complete

    Dim lDuration As Long
    ' A summary's percent complete is the duration-weighted mean of its children, with a zero
    ' duration counting as 1. Children of 2 days at 50% and 0 days at 100% give (2*50 + 1*100) / 3
    ' = 66.7, stored as 67. This runs after the children are scheduled, so their percentages are
    ' final.
    Dim compWork As Double
    Dim totalWork As Long
    Dim lPercComp As Integer
    Dim lChildCounter As Long
    Dim oChildTask As TaskMgr
    Dim sChildTaskKey As String

    Dim minActStart As String = ""
    Dim maxActComplete As String = ""
    Dim dPercComp As Double

    ' this function rolls up the summary percent complete
    If Not oTask.bParent Then Exit Sub
    If oTask.alChildren.Count = 0 Then Exit Sub

    compWork = 0
    totalWork = 0

    ' loop through each child task
    ' the percent complete = the sum of ( percentcomplete[child-task] * duration[child-task] ) /
    ' the sum of all the durations of the children tasks
    For lChildCounter = 0 To oTask.alChildren.Count - 1
      sChildTaskKey = oTask.alChildren(lChildCounter)
      oChildTask = mhTasks.Item(sChildTaskKey)
      ' get the child duration, if zero then 1
      lDuration = oChildTask.lDuration
      If lDuration = 0 Then lDuration = 1

      compWork = compWork + lDuration * oChildTask.iPercComp
      totalWork = totalWork + lDuration

      ' With the customization on, the summary's actual dates become the earliest child actual
      ' start and the latest child actual complete. When no child has one, the field is cleared.
      If bribeliaSummaryActualDatesCustomization Then
        If IsDate(oChildTask.sActStart) Then
          If Not IsDate(minActStart) Then
            minActStart = oChildTask.sActStart
          ElseIf CDate(oChildTask.sActStart) < CDate(minActStart) Then
            minActStart = oChildTask.sActStart
          End If
        End If
        If (IsDate(oChildTask.sActComplete)) Then
          If Not IsDate(maxActComplete) Then
            maxActComplete = oChildTask.sActComplete
          Else
            If CDate(oChildTask.sActComplete) > CDate(maxActComplete) Then
              maxActComplete = oChildTask.sActComplete
            End If
          End If
        End If
      End If
    Next

    If bribeliaSummaryActualDatesCustomization Then
      If IsDate(minActStart) Then
        oTask.sActStart = minActStart
      Else
        oTask.sActStart = ""
      End If
      If IsDate(maxActComplete) Then
        oTask.sActComplete = maxActComplete
      Else
        oTask.sActComplete = ""
      End If
    End If

    ' The summary's own assignment progress counts as one more entry, weighted by the summary's
    ' duration.
    If oTask.bHasAssignmentPercComp Then
      lDuration = oTask.lDuration
      If lDuration = 0 Then lDuration = 1
      compWork = compWork + (lDuration * oTask.dAssignmentPercComp)
      totalWork = totalWork + lDuration
    End If

    ' if the total duration of the children is 0, then we
    ' come out with a divide by zero error here, so prevent that
    ' as if this "IF" condition is encountered it means that all the children
    ' are excluded from status, so we can claim that the task is 100% done
    ' if the user has not explicitly set the percent done for the task (even
    ' though we do not display the "Percent Complete" for the task)
    dPercComp = u.SafeDiv(compWork, totalWork, compWork)
    If dPercComp < 0 Then dPercComp = 0
    If dPercComp > 100 Then dPercComp = 100
    ' Any value from 99 up to but below 100 shows as 99, so a summary reads 100 only when fully
    ' done: 99.6 gives 99, not 100.
    If dPercComp >= 99 And dPercComp < 100 Then
      lPercComp = 99
    Else
      lPercComp = CInt(System.Math.Round(dPercComp, 0))
    End If
    oTask.iPercComp = lPercComp
  End Sub
  Protected Sub SchedulingSetPredecessorsComplete()
    ' A task's predecessors are complete only when every effective predecessor is at 100%.
    ' Parents' effective links are pushed down first so that subtasks inherit them.
    Dim fTemp As Boolean
    Dim lPredCounter As Long
    Dim lPercCompleted As Long
    Dim sPredKey As String
    Dim oPredTask As TaskMgr
    Dim ide As Collections.IDictionaryEnumerator
    Dim oTask As TaskMgr

    ' If there are no tasks, then the predecessor is complete
    If mhTasks.Count = 0 Then Exit Sub

    ' Loop through each task and check if the predecessors are complete
    ' if the predecessors are complete then set the "predecessor complete"
    ' flag to true

    SchedulingPushPredecessorsDown(True)

    ide = mhTasks.GetEnumerator()
    While ide.MoveNext()
      oTask = ide.Value
      ' Recurring tasks never count as having complete predecessors.
      fTemp = (oTask.recurringFreq = 0)
      If oTask.alEffPreds.Count > 0 Then
        For lPredCounter = 0 To oTask.alEffPreds.Count - 1
          sPredKey = oTask.alEffPreds(lPredCounter).sPredKey
          oPredTask = mhTasks.Item(sPredKey)
          If Not oPredTask Is Nothing Then
            lPercCompleted = oPredTask.iPercComp
          Else
            ' A predecessor outside this project uses the percent loaded with the link. -1 means
            ' unknown and is skipped by the check below.
            lPercCompleted = oTask.alEffPreds(lPredCounter).crossProjectPercComp
          End If
          If lPercCompleted >= 0 Then
            ' check if the predecessor is 100% complete, and
            ' if not then the task predecessors are STILL not
            ' complete as this is an ->AND<- relationship
            If lPercCompleted <> 100 Then
              fTemp = False
              Exit For
            End If
          End If
        Next
      End If
      ' when the state of this task changes, record the event.
      If fTemp = True Then
        ' The event fires only on the change from not complete to complete.
        If oTask.bPredecessorsComplete = False Then
          addAutomationEvent("task", "predComplete", oTask.lTaskKey)
        End If

        ' if the task happens to have its schedule direction from project complete
        ' and one of the preds of the task is complete, then update the constraint
        ' accordingly
        If oTask.bMustFinishOnPredComplete And _
           Not oTask.iTaskConstraint = TaskConstraintEnum.MustFinishOn Then
          ' Freezes the current planned completion as a Must Finish On constraint. The dates for
          ' this run are already set, so the constraint takes effect from the next run.
          oTask.sConstraintDate = oTask.sPlanComplete
          oTask.iTaskConstraint = TaskConstraintEnum.MustFinishOn
        End If
      End If

      oTask.bPredecessorsComplete = fTemp
    End While
  End Sub

  Protected Sub SchedulingSetEventDates()
    ' Moves each event onto its task's planned start day, keeping its time of day and length:
    ' 09:30 to 11:00 with a planned start on the 12th becomes 09:30 to 11:00 on the 12th (90
    ' minutes). Dates that fail to parse clear both fields, and tasks longer than one day lose
    ' their event times.
    Dim otask As TaskMgr
    Dim ide As Collections.IDictionaryEnumerator

    ' sets the time component of event dates so that they fit within the work
    ' day

    ' If there are no tasks, there is nothing to do
    If mhTasks.Count = 0 Then Exit Sub

    ' Loop through each task and move its event times onto the planned start date
    ide = mhTasks.GetEnumerator()
    While ide.MoveNext()
      otask = ide.Value
      ' allow for events with start and stop on the same dau
      If Len(otask.sEventStart) > 0 And Len(otask.sEventEnd) > 0 Then

        Try
          Dim dPlanStart As Date = otask.sPlanStart
          Dim dEventStart As Date = otask.sEventStart
          Dim dEventEnd As Date = otask.sEventEnd
          Dim strHour As String
          Dim strMinute As String

          Dim tempEventDifference As Double = DateDiff(DateInterval.Minute, dEventStart, dEventEnd)   ' for event type task end-time
          strHour = dEventStart.Hour.ToString
          strMinute = dEventStart.Minute.ToString

          ' Date.Parse uses the thread culture, which must match the ToShortDateString output.
          dEventStart = Date.Parse(dPlanStart.ToShortDateString & " " & strHour & ":" & strMinute)
          dEventEnd = dEventStart
          dEventEnd = dEventEnd.AddMinutes(tempEventDifference)

          otask.sEventStart = dEventStart.ToString
          otask.sEventEnd = dEventEnd.ToString
        Catch ex As Exception
          otask.sEventStart = ""
          otask.sEventEnd = ""
        End Try
      End If

      If otask.lDuration > 1 Then
        otask.sEventStart = ""
        otask.sEventEnd = ""
      End If
    End While
  End Sub


  Public Sub SchedulingUpdateTasks(ByVal lProjectKey As Long)
    ' exception proof this function
    ' this function saves the task information into the database after
    ' the entire scheduling is completed
    Dim otask As TaskMgr
    ' Writes every loaded task through the session temp table #tTask, which spScheduleUpdateTasks
    ' reads. AutoCloseConnection is off meanwhile because a temp table lives only as long as its
    ' connection's session.
    Dim ide As Collections.IDictionaryEnumerator
    Dim sSQL As String
    If mhTasks.Count = 0 Then Exit Sub

    ' setup schedule temp table
    sSQL = "CREATE TABLE #tTask ( " & _
      " TaskType INT NULL, TaskKey INT NULL, SummaryTaskKey INT NULL " & _
      ", TaskConstraint INT NULL, ConstraintDate DATETIME NULL " & _
      ", PlanStart SMALLDATETIME NULL, PlanComplete SMALLDATETIME NULL " & _
      ", EventStart SMALLDATETIME NULL, EventEnd SMALLDATETIME NULL " & _
      ", Duration INT NULL, PercComp INT NULL, PredecessorsComplete INT NULL " & _
      ", TaskStatus INT NULL, ScheduleNote VARCHAR(200) NULL " & _
      ", ScheduleTask INT NULL, MoneyTask INT NULL " & _
      ", TrackBudget INT NULL, DisplayOrder INT NULL " & _
      ", ProjectOrder INT NULL, TaskLevel INT NULL " & _
      ", BudgetTaskKey INT NULL" & _
      " ) "
    d.AutoCloseConnection = False
    d.RemoveParameters()
    Try
      ' CREATE fails if the table still exists in this session, hence the truncate after it.
      ' Errors from both are ignored.
      d.ExecNonQuery(CommandType.Text, sSQL, True)
    Catch : End Try
    Try
      d.ExecNonQuery(CommandType.Text, "TRUNCATE TABLE #tTask", True)
    Catch : End Try

    Dim sb As New System.Text.StringBuilder
    Dim i As Integer = 0
    ide = mhTasks.GetEnumerator()
    While ide.MoveNext()
      otask = ide.Value
      ' INSERT has no column list, so the values must follow the column order of the CREATE TABLE
      ' above.
      sSQL = "INSERT #tTask VALUES ( "
      sSQL = sSQL & otask.iTaskType & ", " & otask.lTaskKey
      If Len(otask.sParentKey) = 0 Then
        sSQL = sSQL & ", 0 "
      Else
        sSQL = sSQL & ", " & otask.sParentKey
      End If
      sSQL = sSQL & ", " & otask.iTaskConstraint
      If Len(otask.sConstraintDate) = 0 Then
        sSQL = sSQL & ", NULL "
      Else
        sSQL = sSQL & ", '" & otask.sConstraintDate & "'"
      End If
      sSQL = sSQL & ", '" & u.ShortDate(otask.sPlanStart) & "', '" & u.ShortDate(otask.sPlanComplete) & "'"
      If Len(otask.sEventStart) = 0 Then
        sSQL = sSQL & ", NULL "
      Else
        sSQL = sSQL & ", '" & otask.sEventStart & "'"
      End If
      If Len(otask.sEventEnd) = 0 Then
        sSQL = sSQL & ", NULL "
      Else
        sSQL = sSQL & ", '" & otask.sEventEnd & "'"
      End If
      sSQL = sSQL & "," & otask.lDuration & ", " & otask.iPercComp
      If otask.bPredecessorsComplete Then
        sSQL = sSQL & ", 1"
      Else
        sSQL = sSQL & ", 0"
      End If
      sSQL = sSQL & "," & otask.iTaskStatus
      If Len(otask.sScheduleNote) = 0 Then
        sSQL = sSQL & ", NULL"
      Else
        sSQL = sSQL & ", '" & otask.sScheduleNote & "' "
      End If
      sSQL = sSQL & ", " & otask.iScheduleTask
      sSQL = sSQL & ", " & otask.iMoneyTask
      sSQL = sSQL & ", " & otask.iTrackBudget
      ' CInt rounds halves to even (2.5 becomes 2, 3.5 becomes 4). x.5 display orders left by the
      ' move functions therefore shift or collide here unless UISetProjectOrder has renumbered
      ' them to whole numbers first.
      sSQL = sSQL & ", " & CInt(otask.dDisplayOrder)
      sSQL = sSQL & ", " & otask.iProjectOrder
      sSQL = sSQL & ", " & otask.iTaskLevel
      If Len(otask.sBudgetTaskKey) = 0 Then
        sSQL = sSQL & ", NULL "
      Else
        sSQL = sSQL & ", " & otask.sBudgetTaskKey
      End If

      sSQL = sSQL & " ) "
      sb.AppendLine(sSQL)
      i += 1
      ' Inserts go 50 statements per round trip. A failing batch is skipped without error, so its
      ' tasks are not saved.
      If i >= 50 Then
        Try
          d.ExecNonQuery(CommandType.Text, sb.ToString(), True)
        Catch : End Try
        sb.Clear()
        i = 0
      End If
    End While
    If i > 0 Then
      Try
        d.ExecNonQuery(CommandType.Text, sb.ToString(), True)
      Catch : End Try
    End If

    Try
      d.AddParameter("@ProjectKey", lProjectKey)
      d.ExecNonQuery("spScheduleUpdateTasks")
    Catch ex As Exception
      ErrorString = "The tasks could not be saved: " & ex.Message
    End Try

    Try
      d.ExecNonQuery(CommandType.Text, "DROP TABLE #tTask", True)
    Catch : End Try
    d.AutoCloseConnection = True
    ' verify recurring and must finish tasks
    d.RemoveParameters()
    ' Runs after the connection is back to auto-close. Unlike the steps above, its errors are not
    ' caught.
    d.AddParameter("@ProjectKey", lProjectKey)
    d.ExecNonQuery("spScheduleValidateRecurring")
  End Sub

  Protected Sub SchedulingUpdateProject(ByVal lProjectKey As Long)
    ' Project percent complete and duration from the top-level scheduled tasks. The project is
    ' 100% when every top-level scheduled task is Duration Of Project and complete; its duration
    ' is then saved as 0. Otherwise the other top-level tasks are weighted by duration as in
    ' SchedulingSetPercComp, and the duration is counted in work days from the earliest start to
    ' the latest completion.
    Dim lTotalWork As Long
    Dim lCompleteWork As Long
    Dim dPercComp As Double
    Dim lPercCompleted As Integer
    Dim lDuration As Long
    Dim ide As Collections.IDictionaryEnumerator
    Dim otask As TaskMgr
    Dim sMinDate As String
    Dim sMaxDate As String
    Dim fTemp As Boolean

    ' This function calculates the summary data for the project -
    '  PercentComplete and Duration

    ' Get the Percent complete for the project and store it
    ' Initialize variables
    lTotalWork = 0
    Dim bMustFinishOnNotCompleted As Boolean = False
    Dim bMustFinishOnAllCompleted As Boolean = True
    sMinDate = "1/1/2050"
    sMaxDate = "1/1/1900"

    ' Check Project Constraint is any one of complete constraint is not complete dead man will complete 
    ide = mhTasks.GetEnumerator()
    While ide.MoveNext()
      otask = ide.Value
      If Len(otask.sParentKey) = 0 And otask.iScheduleTask = 1 Then
        If otask.iTaskConstraint = TaskConstraintEnum.DurationOfProject Then
          bMustFinishOnNotCompleted = True
          If otask.iPercComp < 100 Then
            bMustFinishOnAllCompleted = False
            Exit While
          End If
        Else
          bMustFinishOnAllCompleted = False
          Exit While
        End If
      End If
    End While


    If bMustFinishOnNotCompleted And bMustFinishOnAllCompleted Then
      lPercCompleted = 100
    Else
      ' Set the summary duration and complete date at the same time
      ide = mhTasks.GetEnumerator()
      While ide.MoveNext()
        otask = ide.Value
        ' We only care about top-level tasks
        If Len(otask.sParentKey) = 0 And otask.iScheduleTask = 1 And otask.iTaskConstraint <> TaskConstraintEnum.DurationOfProject Then
          ' We need to check if we have at least one task that is in a summary bar
          fTemp = True
          lDuration = otask.lDuration
          If lDuration = 0 Then lDuration = 1
          lCompleteWork = lCompleteWork + (lDuration * otask.iPercComp)
          lTotalWork = lTotalWork + lDuration
          sMinDate = UtilDateMin(otask.sPlanStart, sMinDate)
          sMaxDate = UtilDateMax(otask.sPlanComplete, sMaxDate)
        End If
      End While

      If fTemp Then
        ' there are tasks that are in a summary bar
        ' work is the sum of the summary task percentages weighted by total
        ' work within the summary bar (which is the sum of the tasks therein).
        ' Divide by zero is returning a complete percentage for the project,
        ' so that is why we need to check for zero total work below.
        dPercComp = u.SafeDiv(lCompleteWork, lTotalWork, lCompleteWork)
        If dPercComp < 0 Then dPercComp = 0
        If dPercComp > 100 Then dPercComp = 100
        If dPercComp >= 99 And dPercComp < 100 Then
          lPercCompleted = 99
        Else
          lPercCompleted = CInt(Math.Round(dPercComp, 0))
        End If
        ' Assign min and max to project dates
        If CDate(sMinDate) > CDate(sMaxDate) Then sMinDate = sMaxDate
        lDuration = moDayMgr.CalcDuration(CDate(sMinDate), _
        CDate(sMaxDate), 0, False)
      Else
        lPercCompleted = 0
        lDuration = 0
      End If
    End If

    ' Store the values in the project table
    d.RemoveParameters()
    d.AddParameter("@ProjectKey", lProjectKey)
    d.AddParameter("@PercComp", lPercCompleted)
    d.AddParameter("@Duration", lDuration)
    d.ExecNonQuery("sptProjectRollupSchedule")
  End Sub

  Protected Sub SchedulingPushPredecessorsDown(Optional ByVal bEffectivePredecessors As Boolean = False)
    Dim ide As Collections.IDictionaryEnumerator
    Dim otask As TaskMgr

    ide = mhTasks.GetEnumerator()
    While ide.MoveNext()
      otask = ide.Value
      Call SchedulingPushPredecessorDown(otask, bEffectivePredecessors)
    End While
  End Sub
  Protected Sub SchedulingPushPredecessorDown(ByRef oParent As TaskMgr, _
                        Optional ByVal bEffectivePredecessors As Boolean = False)
    ' Copies the parent's links onto each child, then recurses so that a child which is itself a
    ' parent passes on both its own and the inherited links. bEffectivePredecessors chooses the
    ' effective list (used for completeness) or the planning list (used for dates).
    Dim oChildTask As TaskMgr
    Dim lChildCounter As Long
    Dim lPredCounter As Long

    Dim sPredTaskKey As String
    Dim lLag As Long
    Dim lInWeeks As Long
    Dim sChildTaskKey As String

    ' Check if no predecessors
    If Not oParent.bParent Then Exit Sub

    If bEffectivePredecessors Then
      If oParent.alEffPreds.Count = 0 Then Exit Sub
    Else
      If oParent.alPreds.Count = 0 Then Exit Sub
    End If
    If oParent.alChildren.Count = 0 Then Exit Sub

    ' Loop through children
    For lChildCounter = 0 To oParent.alChildren.Count - 1
      sChildTaskKey = oParent.alChildren(lChildCounter)
      oChildTask = mhTasks.Item(sChildTaskKey)

      ' Loop through parent predecessors
      If bEffectivePredecessors Then
        For lPredCounter = 0 To oParent.alEffPreds.Count - 1
          sPredTaskKey = oParent.alEffPreds.Item(lPredCounter).sPredKey
          lLag = oParent.alEffPreds.Item(lPredCounter).lLag
          lInWeeks = oParent.alEffPreds.Item(lPredCounter).lInWeeks
          ' Because we are only setting up the predecessors array we can
          ' take all predecessors.

          ' Same-Project predecessor
          oChildTask.AddPredecessor(sPredTaskKey, lLag, lInWeeks, True)
        Next

        ' Recurse this function for children who are parents
        Call SchedulingPushPredecessorDown(oChildTask, bEffectivePredecessors)
      Else
        For lPredCounter = 0 To oParent.alPreds.Count - 1
          sPredTaskKey = oParent.alPreds.Item(lPredCounter).sPredKey
          lLag = oParent.alPreds.Item(lPredCounter).lLag
          lInWeeks = oParent.alPreds.Item(lPredCounter).lInWeeks
          ' Because we are only setting up the predecessors array we can
          ' take all predecessors.

          ' Same-Project predecessor
          oChildTask.AddPredecessor(sPredTaskKey, lLag, lInWeeks, False)
        Next

        ' Recurse this function for children who are parents
        Call SchedulingPushPredecessorDown(oChildTask, bEffectivePredecessors)
      End If
    Next lChildCounter
  End Sub
  Protected Function SchedulingIsValidTask(ByVal sKey As String) As Boolean
    ' Returns true if the task was found
    If mhTasks Is Nothing Then Return False
    If mhTasks.Count = 0 Then Return False
    Return Not (mhTasks.Item(sKey) Is Nothing)
  End Function

  Public Function MoveTask(lProjectKey As Long, _
             lMoveTaskKey As Long, _
             lTargetTaskKey As Long, _
             iTrackBudget As Integer, _
             iScheduleTask As Integer, _
             Optional bFromTaskDetailPage As Boolean = False) _
             As Boolean

    ' Places lMoveTaskKey relative to lTargetTaskKey and saves. Target 0: first position on the
    ' top level. Summary target: first child, or last when called from the task detail page.
    ' Tracking target: the next sibling after it, or after its parent when it is the last child
    ' there. From the task detail page the task is always placed after the target and then nested
    ' under it by MoveTaskIn. Display orders of 0, x.5 and 1000 only fix the relative position;
    ' UISetProjectOrder renumbers them.
    Dim sKey As String
    Dim sTargetKey As String
    Dim sOldParent As String
    Dim sNewParent As String
    Dim oMovedTask As TaskMgr
    Dim dDisplay As Double
    Dim dMaxDispOfNewChild As Double
    Dim sSharedParent As String = ""
    Dim dSharedDisplay As Double
    Dim lSharedTaskType As Integer
    Dim oParent As TaskMgr

    ErrorString = ""
    sKey = ""
    sTargetKey = ""
    sOldParent = ""
    sNewParent = ""

    sKey = lMoveTaskKey.ToString
    sTargetKey = lTargetTaskKey.ToString
    If sTargetKey = "0" Then sTargetKey = ""

    ' Load the ADO collections and views
    If mbDBInterfaceRequired Then
      LoadViews(lProjectKey)
      LoadTasks()
    End If

    ' If we have no collections then exit
    If mhTasks.Count = 0 Then Return False

    ' Make sure children are loaded (we have probably loaded the collections
    ' from the database but we need to reload these basic collections
    ' in order to restore predecessors
    LoadChildren()

    ' Get tasks - Get the moved task
    oMovedTask = mhTasks.Item(sKey)
    If oMovedTask Is Nothing Then
      ErrorString = "The task to move could not be found"
      Return False
    End If

    ' Hold onto the information for the task we are moving
    sOldParent = oMovedTask.sParentKey

    If lTargetTaskKey = 0 Then
      ' To the end of the first level
      sNewParent = ""
      dDisplay = 0
    Else
      ' Move into a task

      oParent = mhTasks.Item(sTargetKey)
      If oParent Is Nothing Then
        ErrorString = "The target task could not be found"
        Return False
      End If

      ' Check for warnings
      If SchedulingFindTaskInChildren(sTargetKey, sKey) Then
        ' The target must not be one of the moved task's descendants.
        ErrorString = "You cannot move a task to one of its subtasks"
        Return False
      End If

      ' Get Information from the new child location
      sSharedParent = oParent.sParentKey
      dSharedDisplay = oParent.dDisplayOrder
      lSharedTaskType = oParent.iTaskType
      dMaxDispOfNewChild = UIGetMaxChildDisplayOrder(sSharedParent)

      If lSharedTaskType = TaskTypeEnum.SummaryTask Then
        ' add below the parent, at the first (top) position
        sNewParent = sTargetKey
        If bFromTaskDetailPage Then
          dDisplay = 1000
        Else
          dDisplay = 0
        End If
      Else
        ' dMaxDispOfNewChild is the highest display order among the target's siblings, so a lower
        ' value means the target is not the last one.
        If bFromTaskDetailPage Or dSharedDisplay < dMaxDispOfNewChild Then
          sNewParent = sSharedParent
          dDisplay = dSharedDisplay + 0.5
        Else
          ' The target is the last one under its parent, so move after the parent
          If Len(sSharedParent) > 0 Then
            Dim xtTask As TaskMgr = mhTasks.Item(sSharedParent)
            If xtTask Is Nothing Then
              ErrorString = "The parent task of the target task could not be found"
              Return False
            Else
              sNewParent = xtTask.sParentKey
              dDisplay = xtTask.dDisplayOrder + 0.5
            End If
          Else
            sNewParent = ""
            dDisplay = dSharedDisplay + 0.5
          End If
        End If
      End If
    End If

    '  Update the task's parent reference
    oMovedTask.sParentKey = sNewParent
    ' alChildren is rebuilt after every parent change, because the budget and link checks below
    ' read it.
    LoadChildren()
    oMovedTask.dDisplayOrder = dDisplay
    oMovedTask.iScheduleTask = iScheduleTask

    If iScheduleTask = 1 Then
      ' A scheduled task forces ScheduleTask = 1 on all its ancestors.
      UISetFlagUp(sKey, True, 1)
    End If

    ' On failure nothing is saved, and the in-memory changes are dropped at the next load.
    If Not UISetTrackBudgetOK(sKey, iTrackBudget) Then Return False
    oMovedTask.iTrackBudget = iTrackBudget
    UISetMoneyTasks()
    UISetBudgetTaskKeys()

    ' Links are checked only when the parent changes. Otherwise msInvalidPreds is cleared so that
    ' no link is deleted.
    If Not sOldParent = sNewParent Then
      If Not CircDetectCircularPredecessorSafe(sKey) Then
        ErrorString = "This operation would create a circular predecessor relationship"
        Return False
      End If
    Else
      msInvalidPreds = ""
    End If

    ' UISetProjectOrder
    UISetProjectOrder("", 0, 0)

    ' If we have to update the database
    If mbDBInterfaceRequired Then
      ' remove all the circular predecessos
      CircRemoveCircularPredecessors()
      ' Update the tasks
      SchedulingUpdateTasks(lProjectKey)
      If Len(ErrorString) > 0 Then Return False
    End If

    If bFromTaskDetailPage Then
      If lSharedTaskType = TaskTypeEnum.TrackingTask Then
        ' MoveTaskIn finds the new parent as the sibling whose display order is one less. After
        ' renumbering, target + 0.5 has become target + 1, so that sibling is the target. When
        ' mbDBInterfaceRequired is on, it reloads the state saved just above.
        Return MoveTaskIn(lProjectKey, lMoveTaskKey)
      End If
    End If

    Return True
  End Function
  Private Function UIGetMaxChildDisplayOrder(sParentKey As String) As Double

    ' Highest display order among the children of sParentKey, or among top-level tasks when the
    ' key is empty or "0". Returns 0 when there are none or the parent is missing.
    Dim dOrder As Double = 0
    Dim sChildKey As String
    Dim oTask, oChild As TaskMgr
    Dim lChildCounter As Long
    Dim ide As Collections.IDictionaryEnumerator


    If Len(sParentKey) = 0 Or _
       sParentKey = "0" Then   'Also takes care of getting only first level tasks when UIGetMaxChildDisplayOrder("") was meant

      ide = mhTasks.GetEnumerator()
      While ide.MoveNext()
        oTask = ide.Value
        If Len(oTask.sParentKey) = 0 Or oTask.sParentKey = "0" Then
          If oTask.dDisplayOrder > dOrder Then dOrder = oTask.dDisplayOrder
        End If
      End While
      Return dOrder
    End If

    oTask = mhTasks.Item(sParentKey)
    If oTask Is Nothing Then Return dOrder

    For lChildCounter = 0 To oTask.alChildren.Count - 1
      sChildKey = CStr(oTask.alChildren(lChildCounter))
      oChild = mhTasks.Item(sChildKey)
      If Not oChild Is Nothing Then
        If oChild.dDisplayOrder > dOrder Then
          dOrder = oChild.dDisplayOrder
        End If
      End If
    Next

    Return dOrder

  End Function


  ' end function ui move task =====================================================



  '
  ' moving a task in and out of task
  '

  Public Function MoveTaskIn(lProjectKey As Long, lMoveTaskKey As Long, Optional skipProjectOrder As Boolean = False, Optional attemptToSetParentTackBudgetFalse As Boolean = False) As Boolean

    ' Indents the task under the sibling just above it, where "just above" means display order
    ' exactly one less. This relies on the consecutive whole numbers that UISetProjectOrder
    ' assigns. The new parent becomes a summary, and the task goes last among its children (1000
    ' before renumbering).
    Dim sTaskKey As String
    Dim sParentKey As String
    Dim oMovedTask As TaskMgr
    Dim dDisplayOrder As Double
    Dim oMovedParent As TaskMgr
    Dim oGrandParentTask As TaskMgr
    Dim lCounter As Integer
    Dim lRecordFound As Boolean
    Dim oPrevTask As TaskMgr = Nothing
    Dim sPrevTaskKey As String = ""
    Dim ide As Collections.IDictionaryEnumerator

    ErrorString = ""
    sTaskKey = ""

    sTaskKey = lMoveTaskKey.ToString

    ' Load the ADO collections and views
    If mbDBInterfaceRequired Then
      LoadViews(lProjectKey)
      LoadTasks()
    End If

    ' If we have no collections then exit
    If mhTasks.Count = 0 Then Return False

    ' Make sure children are loaded
    LoadChildren()

    ' Get tasks - Get the moved task
    oMovedTask = mhTasks.Item(sTaskKey)
    If oMovedTask Is Nothing Then
      ErrorString = "The task to move could not be found"
      Return False
    End If

    dDisplayOrder = oMovedTask.dDisplayOrder
    ' Display order 1 is the first sibling, which has nothing above it.
    If dDisplayOrder = 1.0 Then
      ErrorString = "This task cannot be pushed in, it is already the first one under a summary task"
      Return False
    End If

    sParentKey = oMovedTask.sParentKey
    If Len(sParentKey) > 0 Then
      lRecordFound = False
      oGrandParentTask = mhTasks.Item(sParentKey)
      If oGrandParentTask Is Nothing Then
        ErrorString = "The parent task could not be found"
        Return False
      End If
      If oGrandParentTask.alChildren.Count = 0 Then Return True
      For lCounter = 0 To oGrandParentTask.alChildren.Count - 1
        sPrevTaskKey = oGrandParentTask.alChildren.Item(lCounter)
        oPrevTask = mhTasks.Item(sPrevTaskKey)
        If Not oPrevTask Is Nothing Then
          If oPrevTask.dDisplayOrder = dDisplayOrder - 1 Then
            lRecordFound = True
            Exit For
          End If
        End If
      Next
    Else
      lRecordFound = False
      ide = mhTasks.GetEnumerator()
      While ide.MoveNext()
        oMovedParent = ide.Value
        If Len(oMovedParent.sParentKey) = 0 Then
          sPrevTaskKey = oMovedParent.sKey
          oPrevTask = mhTasks.Item(sPrevTaskKey)
          If Not oPrevTask Is Nothing Then
            If oPrevTask.dDisplayOrder = dDisplayOrder - 1 Then
              lRecordFound = True
              Exit While
            End If
          End If
        End If
      End While
    End If

    If Not lRecordFound Then
      ErrorString = "The new parent task could not be found"
      Return False
    End If

    oPrevTask.iTaskType = 1
    oPrevTask.bParent = True
    oMovedTask.sParentKey = sPrevTaskKey
    oMovedTask.dDisplayOrder = 1000

    LoadChildren()

    If oMovedTask.iScheduleTask = 1 Then
      UISetFlagUp(sTaskKey, True, 1)
    End If

    If Not UISetTrackBudgetOK(sTaskKey, oMovedTask.iTrackBudget) Then
      Dim bContinue As Boolean = False
      ' Only the parent-budget conflict can be resolved, by turning off budget tracking on the new
      ' parent, and only when the caller allows it. The text must match UISetTrackBudgetOK
      ' exactly. A subtask conflict found there overwrites this message, so that case is not
      ' resolved.
      If Me.ErrorString = "There is already a parent task which tracks expenses" Then
        If attemptToSetParentTackBudgetFalse Then
          Me.ErrorString = ""
          ' The new parent's tracking is cleared only if the reset check for it passes.
          If UISetTrackBudgetOK(oMovedTask.sParentKey, 0) Then
            oPrevTask.iTrackBudget = 0
            bContinue = True
          End If
        End If
      End If

      If Not bContinue Then Return False
    End If

    UISetMoneyTasks()
    UISetBudgetTaskKeys()

    If Not CircDetectCircularPredecessorSafe(sTaskKey) Then
      ErrorString = "This operation would create a circular predecessor relationship"
      Return False
    End If

    ' Update Order if flag is set
    If Not skipProjectOrder Then
      UISetProjectOrder("", 0, 0)
    End If

    ' If we have to update the database
    If mbDBInterfaceRequired Then
      CircRemoveCircularPredecessors()
      SchedulingUpdateTasks(lProjectKey)
      If Len(ErrorString) > 0 Then Return False
    End If

    Return True
  End Function


  Public Function MoveTaskOut(lProjectKey As Long, lMoveTaskKey As Long, Optional skipProjectOrder As Boolean = False) As Boolean

    ' Outdents the task: it becomes the next sibling of its former parent, and its own later
    ' siblings become its children. It always reloads from and saves to the database, whatever
    ' mbDBInterfaceRequired says.
    Dim sTaskKey As String = ""
    Dim oMovedTask As TaskMgr
    Dim lTaskLevel As Integer
    Dim iTaskType As Integer
    Dim dDisplayOrder As Double
    Dim dMaxDispOfNewChild As Double
    Dim oMovedParent As TaskMgr
    Dim sParentKey As String = ""
    Dim sGrandParentKey As String = ""
    Dim oGrandParentTask As TaskMgr
    Dim iCounter As Integer
    Dim sVisibleTaskKey As String
    Dim oVisibleTask As TaskMgr
    Dim ide As Collections.IDictionaryEnumerator
    Dim oTask As TaskMgr
    Dim bHasChildren As Boolean

    ErrorString = ""
    sTaskKey = ""

    sTaskKey = lMoveTaskKey.ToString

    ' Load the ADO collections and views
    LoadViews(lProjectKey)
    LoadTasks()

    ' If we have no collections then exit
    If mhTasks.Count = 0 Then Return False

    ' Make sure children are loaded
    LoadChildren()

    ' Get tasks - Get the moved task
    oMovedTask = mhTasks.Item(sTaskKey)
    If oMovedTask Is Nothing Then
      ErrorString = "The task to move could not be found"
      Return False
    End If

    lTaskLevel = oMovedTask.iTaskLevel
    iTaskType = oMovedTask.iTaskType

    ' get the parent key of the moved task
    sParentKey = oMovedTask.sParentKey
    dDisplayOrder = oMovedTask.dDisplayOrder

    ' Level 0 is the top level, so there is nothing to move out of.
    If lTaskLevel = 0 Then
      ErrorString = "This task cannot be pushed out, it is already on the lowest level"
      Return False
    End If


    oMovedParent = mhTasks.Item(sParentKey)
    If oMovedParent Is Nothing Then
      ErrorString = "The parent of this task could not be found"
      Return False
    End If

    ' Half a step after the former parent puts the task right behind it. Later tasks at that level
    ' get 1000 added so that they stay after it.
    dMaxDispOfNewChild = oMovedParent.dDisplayOrder + 0.5
    ' get the grand parent key, so if we move the task out
    ' it will become a child of the grand parent
    sGrandParentKey = oMovedParent.sParentKey

    ' locate the "siblings" of the parent who need to be updated with a higher display
    ' order
    If Len(sGrandParentKey) > 0 Then
      oGrandParentTask = mhTasks.Item(sGrandParentKey)
      If oGrandParentTask Is Nothing Then
        ErrorString = "The grand parent of this task could not be found"
        Return False
      End If
      For iCounter = 0 To oGrandParentTask.alChildren.Count - 1
        sVisibleTaskKey = oGrandParentTask.alChildren(iCounter)
        oVisibleTask = mhTasks.Item(sVisibleTaskKey)
        If Not oVisibleTask Is Nothing Then
          If oVisibleTask.dDisplayOrder > dMaxDispOfNewChild Then
            oVisibleTask.dDisplayOrder = oVisibleTask.dDisplayOrder + 1000
          End If
        End If
      Next
    Else
      ide = mhTasks.GetEnumerator()
      While ide.MoveNext()
        oTask = ide.Value
        If Len(oTask.sParentKey) = 0 Then
          sVisibleTaskKey = oTask.sKey
          oVisibleTask = mhTasks.Item(sVisibleTaskKey)
          If Not oVisibleTask Is Nothing Then
            If oVisibleTask.dDisplayOrder > dMaxDispOfNewChild Then
              oVisibleTask.dDisplayOrder = oVisibleTask.dDisplayOrder + 1000
            End If
          End If
        End If
      End While
    End If


    ' the siblings below the moved task become the children of the
    ' moved task
    sParentKey = oMovedTask.sParentKey
    If Len(sParentKey) > 0 Then
      oMovedParent = mhTasks.Item(sParentKey)
      If oMovedParent Is Nothing Then
        ErrorString = "The parent task could not be found"
        Return False
      End If
      If oMovedParent.alChildren.Count = 0 Then Return True
      For iCounter = 0 To oMovedParent.alChildren.Count - 1
        sVisibleTaskKey = oMovedParent.alChildren(iCounter)
        oVisibleTask = mhTasks.Item(sVisibleTaskKey)
        If Not oVisibleTask Is Nothing Then
          If oVisibleTask.dDisplayOrder > dDisplayOrder Then
            ' Siblings after the task move under it.
            oVisibleTask.sParentKey = sTaskKey
            bHasChildren = True
          End If
        End If
      Next
    Else
      ide = mhTasks.GetEnumerator()
      While ide.MoveNext()
        oTask = ide.Value
        If Len(oTask.sParentKey) = 0 Then
          sVisibleTaskKey = oTask.sKey
          oVisibleTask = mhTasks.Item(sVisibleTaskKey)
          If Not oVisibleTask Is Nothing Then
            If oVisibleTask.dDisplayOrder > dDisplayOrder Then
              oVisibleTask.sParentKey = sTaskKey
              bHasChildren = True
            End If
          End If
        End If
      End While
    End If

    ' make the "moved" task under the grand parent
    oMovedTask.sParentKey = sGrandParentKey
    oMovedTask.dDisplayOrder = dMaxDispOfNewChild

    ' alChildren still holds the list from before the move. A count of 1 means the task was the
    ' only child, so the former parent becomes a tracking task.
    If oMovedParent.alChildren.Count = 1 Then
      oMovedParent.iTaskType = 2
      oMovedParent.bParent = False
    End If

    If bHasChildren Then
      oMovedTask.iTaskType = 1
      oMovedTask.bParent = True
    End If

    LoadChildren()


    If oMovedTask.iScheduleTask = 1 Then
      UISetFlagUp(sTaskKey, True, 1)
    End If

    If Not UISetTrackBudgetOK(sTaskKey, oMovedTask.iTrackBudget) Then Return False

    UISetMoneyTasks()
    Call UISetBudgetTaskKeys()

    If Not CircDetectCircularPredecessorSafe(sTaskKey) Then
      ErrorString = "This operation would create a circular predecessor relationship"
      Return False
    End If

    ' Update Order if flag is set
    If Not skipProjectOrder Then
      ' With skipProjectOrder set, the x.5 display order reaches SchedulingUpdateTasks, where CInt
      ' rounds it to the even whole number.
      UISetProjectOrder("", 0, 0)
    End If

    CircRemoveCircularPredecessors()

    SchedulingUpdateTasks(lProjectKey)
    If Len(ErrorString) > 0 Then Return False

    Return True
  End Function



  Public Function SetSummaryTask(lProjectKey As Long, lMoveTaskKey As Long, lTargetTaskKey As Long, iTrackBudget As Integer, iScheduleTask As Integer) As Boolean

    ErrorString = ""

    ' This is MoveTask as called from the task detail page. Next to a tracking target, the task is
    ' then nested under that target. Under a summary target, it goes last.
    Return MoveTask(lProjectKey, lMoveTaskKey, lTargetTaskKey, iTrackBudget, iScheduleTask, True)

  End Function

  Public Function SetTrackBudget(lProjectKey As Long, lTaskKey As Long, iTrackBudget As Integer, iScheduleTask As Integer, Optional ByVal loadDataFromDB As Boolean = True) As Boolean
    ' Set TrackBudget and ScheduleTask -
    ' Performs very limited validation
    Dim oTask As TaskMgr


    ' With loadDataFromDB False, the tasks already loaded are changed in memory and nothing is
    ' saved.
    ErrorString = ""
    ' Load the ADO collections and views
    If mbDBInterfaceRequired And loadDataFromDB Then
      LoadViews(lProjectKey)
      LoadTasks()
    End If

    ' If we have no collections then exit
    If mhTasks.Count = 0 Then Return True

    ' Make sure children are loaded
    LoadChildren()


    ' Get tasks - Get the moved task
    oTask = mhTasks.Item(lTaskKey.ToString)
    If oTask Is Nothing Then
      ErrorString = "This task could not be found"
      Return False
    End If

    ' Resetting the taskid - if it doesn't exist
    If (iTrackBudget = 1 And oTask.sTaskID.Length = 0) Then
      ' The TaskID is built from display orders, for example "2.3" for the third child of the
      ' second top-level task. It is written before the budget check below, so it stays even when
      ' that check fails.
      Dim strTaskID As String = buildTaskID(oTask)
      d.RemoveParameters()
      d.ExecNonQuery(CommandType.Text, "Update tTask Set TaskID = '" & strTaskID & "' Where TaskKey = " & lTaskKey, True)
    End If
    'trust but verify
    If Not UISetTrackBudgetOK(lTaskKey.ToString, iTrackBudget) Then Return False
    oTask.iTrackBudget = iTrackBudget
    UISetMoneyTasks()
    UISetBudgetTaskKeys()

    oTask.iScheduleTask = iScheduleTask
    If iScheduleTask = 1 Then
      UISetFlagUp(lTaskKey.ToString, True, 1)
    End If

    ' If we have to update the database
    If mbDBInterfaceRequired And loadDataFromDB Then
      SchedulingUpdateTasks(lProjectKey)
    End If
    If Len(ErrorString) > 0 Then Return False
    Return True

  End Function

  Private Function buildTaskID(ByVal tsk As TaskMgr) As String
    ' Recursion stops at a task without a parent or whose parent is not loaded. Display orders use
    ' Double.ToString, so 3 becomes "3".
    If tsk.sParentKey.Length > 0 Then
      Dim parentTsk As TaskMgr = mhTasks.Item(tsk.sParentKey)
      If parentTsk IsNot Nothing Then
        Return buildTaskID(parentTsk) & "." & tsk.dDisplayOrder.ToString()
      Else
        Return tsk.dDisplayOrder.ToString()
      End If
    Else
      Return tsk.dDisplayOrder.ToString()
    End If
  End Function

  Public Function SetScheduleTask(lProjectKey As Long, lTaskKey As Long, iScheduleTask As Integer) As Boolean

    Dim oTask As TaskMgr

    ErrorString = ""

    ' Load the ADO collections and views
    If mbDBInterfaceRequired Then
      LoadViews(lProjectKey)
      LoadTasks()
    End If

    ' If we have no collections then exit
    If mhTasks.Count = 0 Then Return True

    ' Make sure children are loaded
    LoadChildren()


    ' Get tasks - Get the moved task
    oTask = mhTasks.Item(lTaskKey.ToString)
    If oTask Is Nothing Then
      ErrorString = "This task could not be found"
      Return False
    End If

    ' Turning scheduling on also turns it on for all ancestors. Turning it off affects only this
    ' task.
    oTask.iScheduleTask = iScheduleTask
    If iScheduleTask = 1 Then
      UISetFlagUp(lTaskKey.ToString, True, 1)
    End If

    ' If we have to update the database
    If mbDBInterfaceRequired Then
      SchedulingUpdateTasks(lProjectKey)
    End If
    If Len(ErrorString) > 0 Then Return False
    Return True

  End Function

  Public Sub SetTaskOrder(lProjectKey As Long)
    LoadViews(lProjectKey)
    LoadTasks()
    If mhTasks.Count = 0 Then Exit Sub
    LoadChildren()
    UISetProjectOrder("", 0, 0)
    SchedulingUpdateTasks(lProjectKey)
  End Sub

  Public Sub SetBudgetTaskKeys(lProjectKey As Long)
    ' Budget keys are set before the ordering, and both are saved together.
    LoadViews(lProjectKey)
    LoadTasks()
    If mhTasks.Count = 0 Then Exit Sub
    LoadChildren()
    UISetBudgetTaskKeys()
    UISetProjectOrder("", 0, 0)
    SchedulingUpdateTasks(lProjectKey)
  End Sub


  Protected Function UISetTrackBudgetOK(sTaskKey As String, iTrackBudget As Integer) As Boolean
    ' If the moved task is set to track expenses, then we make sure
    ' Normally set to 0 if the task cannot track budgets
    ' According to business logic, if any of the tables below have a record
    ' where the taskkey = the taskKey being checked, then there is no trackbudget
    '   tTask, tTrimBudget, tActivity, tExpenseEnvelope, tMiscCost, tVoucher, 
    '   tPO, tQuote, tChangeOrder, tInvoice
    Dim lTaskKey As Long
    ' ErrorString is not cleared here, so callers clear it first; any message already in it makes
    ' this return False. sTaskKey must be numeric for the conversion to Long.
    lTaskKey = sTaskKey
    ' Turning tracking on fails when an ancestor or a descendant already tracks. If both do, the
    ' subtask message is the one kept.
    If iTrackBudget = 1 Then
      If UIFindTrackBudgetInParents(sTaskKey) Then
        ErrorString = "There is already a parent task which tracks expenses"
      End If
      If UIFindTrackBudgetInChildren(sTaskKey) Then
        ErrorString = "There is already a subtask which tracks expenses"
      End If
    Else
      d.RemoveParameters()
      d.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(lTaskKey))
      d.ExecNonQuery("sptTaskCheckResetTrackBudget")
      ' Turning tracking off fails when the stored procedure returns a negative code naming
      ' records that require tracking. A negative code not listed here leaves ErrorString empty,
      ' so the change is accepted. Otherwise it fails only when both an ancestor and a descendant
      ' track.
      If d.ReturnValue < 0 Then
        Select Case d.ReturnValue
          Case -1 ' duplicated id
            ErrorString = "This task id already exists on this project"
          Case -2 ' time entry
            ErrorString = "You must track budgets on this task because time entries have already been tied to this task"
          Case -3 ' expense reports
            ErrorString = "You must track budgets on this task because expense reports have already been tied to this task"
          Case -4 ' misc costs
            ErrorString = "You must track budgets on this task because misc cost entries have already been tied to this task"
          Case -5 ' vendor invoices
            ErrorString = "You must track budgets on this task because vendor invoices have already been tied to this task"
          Case -6 ' purchase orders
            ErrorString = "You must track budgets on this task because purchase orders have already been tied to this task"
          Case -7 ' quotes
            ErrorString = "You must track budgets on this task because quotes have already been tied to this task"
          Case -8 ' change order
            ErrorString = "You must track budgets on this task because change orders have already been tied to this task"
          Case -9 ' estimates/change orders
            ErrorString = "You must track budgets on this task because estimates/COs have already been tied to this task"
          Case Else
        End Select
      Else
        If UIFindTrackBudgetInParents(sTaskKey) Then
          If UIFindTrackBudgetInChildren(sTaskKey) Then
            ErrorString = "There is a parent task and a subtask which track expenses"
          End If
        End If
      End If

    End If

    If Len(ErrorString) > 0 Then
      Return False
    Else
      Return True
    End If
  End Function

  Protected Function UIFindTrackBudgetInParents(sTaskKey As String) As Boolean

    ' Walks the ancestors and stops at a top-level task or a parent that is not loaded.
    Dim oTask As TaskMgr
    Dim sParentKey As String

    oTask = mhTasks.Item(sTaskKey)
    If oTask Is Nothing Then Return False

    sParentKey = oTask.sParentKey
    If Len(sParentKey) = 0 Then Return False

    oTask = mhTasks.Item(sParentKey)
    If oTask Is Nothing Then Return False

    If oTask.iTrackBudget = 1 Then
      Return True
    End If

    If UIFindTrackBudgetInParents(sParentKey) Then Return True

    Return False
  End Function

  Protected Function UIFindTrackBudgetInChildren(sTaskKey As String) As Boolean
    ' This function scans the children recursively to see if there are 
    ' any in the tree that are able to track budgets. Start with the parent

    Dim oTask As TaskMgr
    Dim oChildTask As TaskMgr
    Dim lChildCounter As Long
    Dim sChildTaskKey As String

    oTask = mhTasks.Item(sTaskKey)
    If oTask Is Nothing Then Return False

    For lChildCounter = 0 To oTask.alChildren.Count - 1
      sChildTaskKey = oTask.alChildren(lChildCounter)
      oChildTask = mhTasks.Item(sChildTaskKey)
      If oChildTask Is Nothing Then
        Continue For
      End If
      If oChildTask.iTrackBudget = 1 Then
        Return True
      End If
      If UIFindTrackBudgetInChildren(sChildTaskKey) Then Return True
    Next

    Return False

  End Function

  Protected Sub UISetMoneyTasks()

    ' MoneyTask is 1 on every budget-tracking task and all its ancestors, and 0 elsewhere. All
    ' flags are cleared first so that a task which stopped tracking loses the flag.
    Dim oTask As TaskMgr
    Dim ide As Collections.IDictionaryEnumerator

    If mhTasks.Count = 0 Then Exit Sub

    ide = mhTasks.GetEnumerator()
    While ide.MoveNext()
      oTask = ide.Value
      oTask.iMoneyTask = 0
    End While

    ide = mhTasks.GetEnumerator()
    While ide.MoveNext()
      oTask = ide.Value
      If oTask.iTrackBudget = 1 Then
        oTask.iMoneyTask = 1
        Call UISetFlagUp(oTask.sParentKey, False, 1)
      End If
    End While

  End Sub

  Protected Sub UISetFlagUp(sTaskKey As String, bIsSchedule As Boolean, iValue As Integer)

    ' Sets the flag on sTaskKey and every ancestor. An empty key or a missing task ends the walk.
    Dim oTask As TaskMgr

    If Len(sTaskKey) = 0 Then Exit Sub

    oTask = mhTasks.Item(sTaskKey)
    If oTask Is Nothing Then Exit Sub

    If bIsSchedule Then
      oTask.iScheduleTask = iValue
    Else
      oTask.iMoneyTask = iValue
    End If

    Call UISetFlagUp(oTask.sParentKey, bIsSchedule, iValue)

  End Sub

  Protected Sub UISetBudgetTaskKeys()

    ' Each budget-tracking task and all its descendants get that task's key as BudgetTaskKey;
    ' other tasks get none. UISetTrackBudgetOK keeps tracking tasks from being nested. If they
    ' were nested, Hashtable enumeration order would decide which key wins.
    Dim oTask As TaskMgr
    Dim ide As Collections.IDictionaryEnumerator

    If mhTasks.Count = 0 Then Exit Sub

    ide = mhTasks.GetEnumerator()
    While ide.MoveNext()
      oTask = ide.Value
      oTask.sBudgetTaskKey = ""
    End While

    ide = mhTasks.GetEnumerator()
    While ide.MoveNext()
      oTask = ide.Value
      If oTask.iTrackBudget = 1 Then
        oTask.sBudgetTaskKey = oTask.sKey
        Call UISetBudgetTaskKeyDown(oTask.sKey, oTask.sKey)
      End If
    End While

  End Sub

  Protected Sub UISetBudgetTaskKeyDown(sTaskKey As String, sBudgetTaskKey As String)

    Dim lChildCounter As Long
    Dim oTask As TaskMgr
    Dim oChildTask As TaskMgr
    Dim sChildTaskKey As String

    If Len(sTaskKey) = 0 Then Exit Sub

    oTask = mhTasks.Item(sTaskKey)
    If oTask Is Nothing Then Exit Sub
    If Not oTask.bParent Then Exit Sub
    If oTask.alChildren.Count = 0 Then Exit Sub

    For lChildCounter = 0 To oTask.alChildren.Count - 1
      sChildTaskKey = CStr(oTask.alChildren(lChildCounter))
      oChildTask = mhTasks.Item(sChildTaskKey)
      ' Children come from LoadChildren over mhTasks, so this lookup finds them.
      oChildTask.sBudgetTaskKey = sBudgetTaskKey
      Call UISetBudgetTaskKeyDown(sChildTaskKey, sBudgetTaskKey)
    Next

  End Sub


  Protected Function UISetProjectOrder(ByVal sParentTaskKey As String, _
            ByVal iProjectOrder As Integer, _
            ByVal iTaskLevel As Integer) _
            As Integer
    ' ' Set task order - Used to sort by projectorder...
    ' ' order within the project based on level, parent task, display order
    Dim oTask As TaskMgr
    Dim oChildTask As TaskMgr
    Dim lChildCounter As Integer
    Dim sChildTaskKey As String
    Dim iDisplayCounter As Integer
    Dim ide As Collections.IDictionaryEnumerator

    Dim alTaskList As New Collections.ArrayList
    Dim oTaskCompare As New TaskCompareClass

    If Len(sParentTaskKey) = 0 Then
      ide = mhTasks.GetEnumerator()
      While ide.MoveNext()
        oTask = ide.Value
        If Len(oTask.sParentKey) = 0 Then
          sChildTaskKey = oTask.sKey
          oChildTask = mhTasks.Item(sChildTaskKey)
          alTaskList.Add(oChildTask)
        End If
      End While
    Else
      oTask = mhTasks.Item(sParentTaskKey)
      If oTask Is Nothing Then Return iProjectOrder
      ' Childless tasks become tracking tasks here, but bParent is left as it is.
      If oTask.alChildren.Count = 0 Then
        oTask.iTaskType = TaskTypeEnum.TrackingTask
        Return iProjectOrder
      End If
      ' track that it is a summary task
      oTask.iTaskType = TaskTypeEnum.SummaryTask
      For lChildCounter = 0 To oTask.alChildren.Count - 1
        sChildTaskKey = oTask.alChildren(lChildCounter)
        oChildTask = mhTasks.Item(sChildTaskKey)
        alTaskList.Add(oChildTask)
      Next
    End If

    ' sort the tasks by their display order
    alTaskList.Sort(oTaskCompare)

    iDisplayCounter = 0
    For lChildCounter = 0 To alTaskList.Count - 1
      sChildTaskKey = alTaskList(lChildCounter).sKey
      oChildTask = mhTasks.Item(sChildTaskKey)
      ' Recurring instances copy level, display order and project order from their recurring
      ' parent and take no number of their own. That parent must be loaded.
      If (oChildTask.recurringParentKey > 0 And Not (oChildTask.lTaskKey = oChildTask.recurringParentKey)) Then
        Dim parentTask As TaskMgr = mhTasks.Item(oChildTask.recurringParentKey.ToString)
        oChildTask.iTaskLevel = parentTask.iTaskLevel
        oChildTask.dDisplayOrder = parentTask.dDisplayOrder
        oChildTask.iProjectOrder = parentTask.iProjectOrder
      Else
        iDisplayCounter = iDisplayCounter + 1
        iProjectOrder = iProjectOrder + 1
        oChildTask.iTaskLevel = iTaskLevel
        oChildTask.dDisplayOrder = iDisplayCounter
        oChildTask.iProjectOrder = CInt(iProjectOrder)
      End If
      ' recursion allows for changing the task order lower in the project
      iProjectOrder = UISetProjectOrder(sChildTaskKey, iProjectOrder, iTaskLevel + 1)
    Next
    Return iProjectOrder
  End Function
  ' ==== end function UISetProjectOrder ============================================


  Public Sub LoadTasksComplete(lProjectKey As Long, Optional iScheduleDirection As Integer = 1)

    ' Order matters: the views feed LoadTasks, and LoadPredecessors needs the task list and
    ' children. LoadTasks(True) keeps only tasks with ScheduleTask = 1.
    LoadViews(lProjectKey)
    LoadTasks(True)
    LoadChildren()
    LoadPredecessors(iScheduleDirection)

  End Sub

  Public Sub LoadViews(lProjectKey As Long)

    d.RemoveParameters()
    d.AddParameter("@ProjectKey", lProjectKey)
    mdvTasks = d.ExecuteDataView("spScheduleGetTasks")

    d.RemoveParameters()
    d.AddParameter("@ProjectKey", lProjectKey)
    mdvPreds = d.ExecuteDataView("sptTaskGetProjectPredecessorList")

  End Sub

  Public Sub LoadViewsForTask(taskKey As Long, predKey As Long)

    ' Loads only the tasks around one link: the parents and children of both taskKey and predKey,
    ' reduced to distinct rows by ToTable(True, ...). Predecessor rows are merged into mdvPreds
    ' instead of replacing it, so rows from an earlier load stay.
    d.RemoveParameters()
    d.AddParameter("@TaskKey", taskKey)
    Dim parentsDV As DataView = d.ExecuteDataView("spScheduleGetParentTasks")

    ' No RemoveParameters runs before this call, so it uses the same @TaskKey as the call above.
    Dim childrenDV As DataView = d.ExecuteDataView("spScheduleGetChildrenTasks")
    parentsDV.Table.Merge(childrenDV.Table)

    d.RemoveParameters()
    d.AddParameter("@TaskKey", predKey)
    Dim predParentsDV As DataView = d.ExecuteDataView("spScheduleGetParentTasks")
    parentsDV.Table.Merge(predParentsDV.Table)
    ' Runs with the @TaskKey set for predKey above.
    Dim predChildrenDV As DataView = d.ExecuteDataView("spScheduleGetChildrenTasks")
    parentsDV.Table.Merge(predChildrenDV.Table)

    Dim dt As DataTable = parentsDV.Table.DefaultView.ToTable( _
                          True, _
                          "TaskKey", _
                          "TaskType", _
                          "SubtaskCount", _
                          "SummaryTaskKey", _
                          "TaskName", _
                          "TaskID", _
                          "TaskConstraint", _
                          "ConstraintDayOfTheWeek", _
                          "Duration", _
                          "ConstraintDate", _
                          "ActStart", _
                          "ActComplete", _
                          "EventStart", _
                          "EventEnd", _
                          "WorkAnyDay", _
                          "ExcludeFromStatus", _
                          "PercComp", _
                          "PercCompSeparate", _
                          "ScheduleTask", _
                          "MoneyTask", _
                          "TrackBudget", _
                          "ProjectOrder", _
                          "DisplayOrder", _
                          "TaskLevel", _
                          "PlanStart", _
                          "PlanComplete", _
                          "BudgetTaskKey", _
                          "PredecessorsComplete", _
                          "MustFinishOnPredComplete", _
                          "RecurringFreq", _
                          "RecurringParentKey")


    mdvTasks = New DataView(dt)

    ' One database round trip per task.
    For Each asObj As Object In mdvTasks
      Dim lTaskKey As Long = asObj("TaskKey")
      d.RemoveParameters()
      d.AddParameter("@TaskKey", lTaskKey)
      Dim lTaskPredDV As DataView = d.ExecuteDataView("sptTaskPredecessorGetList")
      If lTaskPredDV.Count > 0 Then
        If IsNothing(mdvPreds) Then
          mdvPreds = lTaskPredDV
        Else
          mdvPreds.Table.Merge(lTaskPredDV.Table)
        End If
      End If
    Next

  End Sub

  Public Sub addTask(taskKey As Long)
    ' Adds one task to those already loaded. Hashtable.Add throws if the task is already there.
    d.RemoveParameters()
    d.AddParameter("@TaskKey", taskKey)
    Me.mdvTasks = d.ExecuteDataView("sptTaskGet")
    LoadTasks(addSingleTask:=True)
  End Sub

  Public Sub setTaskDisplayOrders(displayOrderList As Array)
    ' Keys that are not loaded are ignored. The order values are taken as given, not renumbered.
    Dim asObj As ASObject
    Dim taskKey As String
    For Each asObj In displayOrderList
      taskKey = u.OverrideBlank(asObj("TaskKey"), 0, "").ToString
      If mhTasks.Contains(taskKey) Then
        Dim oTask As TaskMgr = mhTasks(taskKey)
        oTask.dDisplayOrder = u.OverrideBlank(asObj("DisplayOrder"), 0, "")
      End If
    Next
  End Sub
  Public Sub setTaskTrackBudgetFlag(taskKey As Long, trackBudget As Integer)
    ' Turning tracking off clears MoneyTask on this task only. Ancestors keep theirs until
    ' UISetMoneyTasks runs.
    If mhTasks.Contains(taskKey.ToString) Then
      Dim oTask As TaskMgr = mhTasks(taskKey.ToString)
      oTask.iTrackBudget = trackBudget
      If trackBudget = 0 Then oTask.iMoneyTask = 0
    End If
  End Sub

  Public Sub LoadTasks(Optional ByVal bScheduleOnly As Boolean = False, Optional addSingleTask As Boolean = False)
    ' Rebuilds mhTasks from mdvTasks unless addSingleTask is set, which keeps existing entries.
    ' With bScheduleOnly, only tasks with ScheduleTask = 1 are kept. Tasks are keyed by the string
    ' form of TaskKey.
    Dim drv As DataRowView
    If addSingleTask = False Then
      mhTasks.Clear()
    End If

    For Each drv In mdvTasks
      Dim oTask As New TaskMgr
      With oTask
        .iTaskType = u.OverrideNull(drv("TaskType"), 0)
        .sKey = u.OverrideNull(drv("TaskKey"), "")
        .lTaskKey = u.OverrideNull(drv("TaskKey"), 0)
        ' Having subtasks makes it a summary, whatever TaskType says.
        If u.OverrideNull(drv("SubtaskCount"), 0) > 0 Then
          .bParent = True
          .iTaskType = TaskTypeEnum.SummaryTask
        End If
        ' A SummaryTaskKey of 0 or null means top level and leaves sParentKey at its default.
        If u.OverrideNull(drv("SummaryTaskKey"), 0) > 0 Then
          .sParentKey = u.OverrideNull(drv("SummaryTaskKey"), "")
        End If
        .sTaskName = u.OverrideNull(drv("TaskName"))
        .sTaskID = u.OverrideNull(drv("TaskID"))
        .iTaskConstraint = u.OverrideNull(drv("TaskConstraint"), 0)
        .iConstraintDayOfTheWeek = u.OverrideNull(drv("ConstraintDayOfTheWeek"), 0)
        .lDuration = u.OverrideNull(drv("Duration"), 0)
        If Len(u.OverrideNull(drv("ConstraintDate"), "")) > 0 Then
          .sConstraintDate = u.OverrideNull(drv("ConstraintDate"), Now.ToShortDateString)
        End If
        If Len(u.OverrideNull(drv("ActStart"), "")) > 0 Then
          .sActStart = u.OverrideNull(drv("ActStart"), Now.ToShortDateString)
        End If
        If Len(u.OverrideNull(drv("ActComplete"), "")) > 0 Then
          .sActComplete = u.OverrideNull(drv("ActComplete"), Now.ToShortDateString)
        End If
        If Len(u.OverrideNull(drv("EventStart"), "")) > 0 Then
          .sEventStart = u.OverrideNull(drv("EventStart"), "")
        End If
        If Len(u.OverrideNull(drv("EventEnd"), "")) > 0 Then
          .sEventEnd = u.OverrideNull(drv("EventEnd"), "")
        End If
        .bWorkAnyDay = u.DBBool(u.OverrideNull(drv("WorkAnyDay"), 0))
        .bExcludeFromStatus = u.DBBool(u.OverrideNull(drv("ExcludeFromStatus"), 0))
        .iPercComp = u.OverrideNull(drv("PercComp"), 0)
        .bPercCompSeparate = u.DBBool(u.OverrideNull(drv("PercCompSeparate"), 0))
        .bMustFinishOnPredComplete = u.DBBool(u.OverrideNull(drv("MustFinishOnPredComplete"), 0))
        .iScheduleTask = u.OverrideNull(drv("ScheduleTask"), 0)
        .iMoneyTask = u.OverrideNull(drv("MoneyTask"), 0)
        .iTrackBudget = u.OverrideNull(drv("TrackBudget"), 0)
        .iProjectOrder = u.OverrideNull(drv("ProjectOrder"), 0)
        .dDisplayOrder = u.OverrideNull(drv("DisplayOrder"), 0)
        .iTaskLevel = u.OverrideNull(drv("TaskLevel"), 0)
        If Len(u.OverrideNull(drv("PlanStart"), "")) > 0 Then
          .sPlanStart = u.OverrideNull(drv("PlanStart"), Now.ToShortDateString)
        End If
        If Len(u.OverrideNull(drv("PlanComplete"), "")) > 0 Then
          .sPlanComplete = u.OverrideNull(drv("PlanComplete"), Now.ToShortDateString)
        End If
        If u.OverrideNull(drv("BudgetTaskKey"), 0) > 0 Then
          .sBudgetTaskKey = u.OverrideNull(drv("BudgetTaskKey"), "")
        End If
        .bPredecessorsComplete = u.DBBool(u.OverrideNull(drv("PredecessorsComplete"), 0))
        .recurringFreq = u.OverrideBlank(drv("RecurringFreq"), 0, "")
        .recurringParentKey = u.OverrideBlank(drv("RecurringParentKey"), 0, "")
      End With
      If bScheduleOnly Then
        If oTask.iScheduleTask = 1 Then
          mhTasks.Add(oTask.sKey, oTask)
        End If
      Else
        mhTasks.Add(oTask.sKey, oTask)
      End If
    Next

    LoadAssignmentPercComp()
  End Sub
  Protected Sub LoadAssignmentPercComp()
    ' For summaries with PercCompSeparate, computes percent complete from their own assignments to
    ' a user or service. Each assignment is weighted by its hours, with anything under 1 hour (or
    ' none) counted as 1. 4 h at 50% and 0 h at 100% give (2 + 1) / 5 = 60%. Keys go into the IN
    ' list 500 at a time.
    Dim oTask As TaskMgr
    Dim ide As Collections.IDictionaryEnumerator

    Dim alParentTaskKeys As New Collections.ArrayList
    ide = mhTasks.GetEnumerator()
    While ide.MoveNext()
      oTask = ide.Value
      ' Reset first so that tasks without rows have no assignment progress.
      oTask.bHasAssignmentPercComp = False
      oTask.dAssignmentPercComp = 0
      If oTask.bParent = True And oTask.bPercCompSeparate = True Then
        alParentTaskKeys.Add(oTask.lTaskKey)
      End If
    End While

    If alParentTaskKeys.Count = 0 Then Exit Sub

    Const kBatchSize As Integer = 500
    Dim lStartIndex As Integer = 0
    Do While lStartIndex < alParentTaskKeys.Count
      Dim lBatchSize As Integer = Math.Min(kBatchSize, alParentTaskKeys.Count - lStartIndex)
      Dim sParentTaskKeyList As String = String.Join(",", alParentTaskKeys.GetRange(lStartIndex, lBatchSize).ToArray())
      lStartIndex = lStartIndex + lBatchSize

      Dim sSQL As String
      sSQL = "SELECT tu.TaskKey"
      sSQL &= ", SUM(CASE WHEN ISNULL(tu.Hours, 0) < 1 THEN 1 ELSE tu.Hours END) AS TotalHours"
      sSQL &= ", SUM(CASE WHEN ISNULL(tu.Hours, 0) < 1 THEN 1 ELSE tu.Hours END * (ISNULL(tu.PercComp, 0) / 100.0)) AS TotalHoursComp"
      sSQL &= " FROM tTaskUser tu (NOLOCK)"
      sSQL &= " WHERE tu.TaskKey IN (" & sParentTaskKeyList & ")"
      sSQL &= " AND (ISNULL(tu.UserKey, 0) > 0 OR ISNULL(tu.ServiceKey, 0) > 0)"
      sSQL &= " GROUP BY tu.TaskKey"

      d.RemoveParameters()
      Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, sSQL)
      If dt Is Nothing Then Continue Do

      For Each drRec As DataRow In dt.Rows
        Dim sTaskKey As String = u.OverrideNull(drRec("TaskKey"), "")
        If Not mhTasks.Contains(sTaskKey) Then Continue For

        Dim dTotalHours As Double = u.OverrideNull(drRec("TotalHours"), 0)
        Dim dTotalHoursComp As Double = u.OverrideNull(drRec("TotalHoursComp"), 0)
        Dim dPercComp As Double
        dPercComp = u.SafeDiv(dTotalHoursComp, dTotalHours, 0) * 100
        If dPercComp < 0 Then dPercComp = 0
        If dPercComp > 100 Then dPercComp = 100

        oTask = mhTasks.Item(sTaskKey)
        oTask.bHasAssignmentPercComp = True
        oTask.dAssignmentPercComp = dPercComp
      Next
    Loop
  End Sub

  Protected Sub LoadChildren()
    ' Rebuilds every alChildren from sParentKey, so it must run again after any parent change. A
    ' task whose parent is not loaded, for example filtered out as unscheduled, is in no task's
    ' children even though sParentKey is still set.
    Dim oChildTask As TaskMgr
    Dim oParentTask As TaskMgr
    Dim ide As Collections.IDictionaryEnumerator

    If mhTasks.Count = 0 Then Exit Sub

    ide = mhTasks.GetEnumerator()
    While ide.MoveNext()
      oParentTask = ide.Value
      oParentTask.alChildren.Clear()
    End While

    ide = mhTasks.GetEnumerator()
    While ide.MoveNext()
      oChildTask = ide.Value
      If Len(oChildTask.sParentKey) > 0 Then
        oParentTask = mhTasks.Item(oChildTask.sParentKey)
        If Not (oParentTask Is Nothing) Then
          oParentTask.alChildren.Add(oChildTask.sKey)
        End If
      End If
    End While

  End Sub

  Protected Sub LoadPredecessors(iScheduleDirection As Integer)
    ' Each stored link feeds two lists. alEffPreds, used for completeness, also keeps links to
    ' tasks in other projects together with their percent complete (-1 when not cross-project).
    ' alPreds, used for dates, holds only links between loaded tasks. When scheduling back from
    ' the project end it is reversed, so each predecessor lists its successor.
    Dim oTask As TaskMgr
    Dim drv As DataRowView
    Dim sTaskKey As String
    Dim sPredKey As String


    If mhTasks.Count = 0 Then Exit Sub
    If mdvPreds.Count = 0 Then Exit Sub

    For Each drv In mdvPreds

      sTaskKey = u.OverrideNull(drv("TaskKey"), "")
      sPredKey = u.OverrideNull(drv("PredecessorKey"), "")

      oTask = mhTasks.Item(sTaskKey)
      ' Set the effective predecessor
      If Not (oTask Is Nothing) Then
        If SchedulingIsValidTask(sPredKey) Or u.OverrideNull(drv("CrossProject"), 0) = 1 Then
          oTask.AddPredecessor(sPredKey, _
                     u.OverrideNull(drv("Lag"), 0), _
                     u.OverrideNull(drv("InWeeks"), 0), _
                     True, _
                     IIf(drv("CrossProject") = 1, u.OverrideNull(drv("PredecessorPercComp"), -1), -1))
        End If


        ' Careful with tasks which are not in the same project
        If iScheduleDirection = ScheduleDirectionEnum.FromProjectStart Then
          ' Set the planning predecessor
          If SchedulingIsValidTask(sPredKey) Then
            oTask.AddPredecessor(sPredKey, _
                    u.OverrideNull(drv("Lag"), 0), _
                    u.OverrideNull(drv("InWeeks"), 0), _
                    False)
          End If
        Else
          ' Set the planning successor
          oTask = mhTasks.Item(sPredKey)
          If Not (oTask Is Nothing) Then
            oTask.AddPredecessor(sTaskKey, _
                    u.OverrideNull(drv("Lag"), 0), _
                    u.OverrideNull(drv("InWeeks"), 0), _
                    False)
          End If
        End If
      End If
    Next
  End Sub


  ' UTILITY FUNCTIONS =============================================================

  Protected Function LoadProjectCompanyInfo(lProjectKey As Long, bLoadDayMgr As Boolean) As Boolean

    ' Returns False when the project or its company preferences are missing, which stops
    ' ScheduleProject before anything changes. A non-null project setting overrides the company
    ' preference. The defaults are auto-scheduling on, actual dates updating the plan on, and auto
    ' end date off.
    Dim lCompanyKey As Long
    Dim lOfficeKey As Long

    d.RemoveParameters()
    d.AddParameter("@ProjectKey", lProjectKey)
    Dim dr1 As DataRow = d.ExecuteDataRow("sptProjectGet")
    If dr1 Is Nothing Then
      Return False
    End If

    lCompanyKey = u.OverrideNull(dr1("CompanyKey"), 0)
    msProjectStartDate = u.OverrideNull(dr1("StartDate"), "")
    msProjectCompleteDate = u.OverrideNull(dr1("CompleteDate"), "")
    miScheduleDirection = u.OverrideNull(dr1("ScheduleDirection"), 1)
    lOfficeKey = u.OverrideNull(dr1("OfficeKey"), 0)

    Dim project_overrides_autoSchedule As TriState = TriState.UseDefault
    Dim project_overrides_actualDatesUpdatePlan As TriState = TriState.UseDefault
    Dim project_overrides_autoScheduleTaskEndDate As TriState = TriState.UseDefault

    ' A Boolean stored in a TriState becomes True (-1) or False (0), so only null leaves
    ' UseDefault.
    If Not IsDBNull(dr1("AutoScheduleProjects")) Then project_overrides_autoSchedule = u.DBBool(dr1("AutoScheduleProjects"))
    If Not IsDBNull(dr1("ActualDateUpdatesPlan")) Then project_overrides_actualDatesUpdatePlan = u.DBBool(dr1("ActualDateUpdatesPlan"))
    If Not IsDBNull(dr1("AutoScheduleTaskEndDate")) Then project_overrides_autoScheduleTaskEndDate = u.DBBool(dr1("AutoScheduleTaskEndDate"))

    ' A missing anchor date for the chosen direction becomes today's server date.
    If miScheduleDirection = ScheduleDirectionEnum.FromProjectStart And Len(msProjectStartDate) = 0 Then
      msProjectStartDate = Now.ToShortDateString
    End If
    If miScheduleDirection = ScheduleDirectionEnum.FromProjectComplete And Len(msProjectCompleteDate) = 0 Then
      msProjectCompleteDate = Now.ToShortDateString
    End If

    mlCompanyKey = lCompanyKey
    mlProjectKey = lProjectKey

    ' Load Workday array
    mabProjectWorkDay(0) = True
    mabProjectWorkDay(1) = u.DBBool(dr1("WorkSun"))
    mabProjectWorkDay(2) = u.DBBool(dr1("WorkMon"))
    mabProjectWorkDay(3) = u.DBBool(dr1("WorkTue"))
    mabProjectWorkDay(4) = u.DBBool(dr1("WorkWed"))
    mabProjectWorkDay(5) = u.DBBool(dr1("WorkThur"))
    mabProjectWorkDay(6) = u.DBBool(dr1("WorkFri"))
    mabProjectWorkDay(7) = u.DBBool(dr1("WorkSat"))
    ' When no day is a work day, Monday to Friday is used.
    If u.OverrideNull(dr1("WorkSun"), 0) + u.OverrideNull(dr1("WorkMon"), 0) + u.OverrideNull(dr1("WorkTue"), 0) + u.OverrideNull(dr1("WorkWed"), 0) + u.OverrideNull(dr1("WorkThur"), 0) + u.OverrideNull(dr1("WorkFri"), 0) + u.OverrideNull(dr1("WorkSat"), 0) = 0 Then
      mabProjectWorkDay(2) = True
      mabProjectWorkDay(3) = True
      mabProjectWorkDay(4) = True
      mabProjectWorkDay(5) = True
      mabProjectWorkDay(6) = True
    End If

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", mlCompanyKey)
    Dim dr As DataRow = d.ExecuteDataRow("sptCompanyGet")
    If (dr IsNot Nothing) Then
      ' 35 is used when the company has no time zone, the same default as the field.
      companyTimeZoneIndex = u.OverrideNull(dr("TimeZoneIndex"), 35)
    End If


    'END WORKDAY

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", u.OverrideNull(dr1("CompanyKey"), 0))
    dr1 = d.ExecuteDataRow("sptPreferenceGet")

    If dr1 Is Nothing Then
      Return False
    End If

    mbAutoScheduleProjects = IIf(project_overrides_autoSchedule = TriState.UseDefault, u.DBBool(u.OverrideNull(dr1("AutoScheduleProjects"), 1)), project_overrides_autoSchedule)
    mbActualDateUpdatesPlan = IIf(project_overrides_actualDatesUpdatePlan = TriState.UseDefault, u.DBBool(u.OverrideNull(dr1("ActualDateUpdatesPlan"), 1)), project_overrides_actualDatesUpdatePlan)
    mbAutoScheduleTaskEndDate = IIf(project_overrides_autoScheduleTaskEndDate = TriState.UseDefault, u.DBBool(u.OverrideNull(dr1("AutoScheduleTaskEndDate"), 0)), project_overrides_autoScheduleTaskEndDate)
    Dim customizations As String = u.OverrideBlank(dr1("Customizations"))
    ' A plain substring test on the customizations text.
    Me.bribeliaSummaryActualDatesCustomization = customizations.IndexOf("bribeliaSummaryActualDates") >= 0
    ' Without bLoadDayMgr, the existing moDayMgr keeps its idle days and work days.
    If Not bLoadDayMgr Then Return True


    If Len(msConn) > 0 Then
      moDayMgr = New DayMgr(msConn)
    Else
      moDayMgr = New DayMgr()
    End If

    moDayMgr.LoadIdleDays(lCompanyKey, True, lOfficeKey)
    moDayMgr.LoadProjectWorkDays(mabProjectWorkDay)

    Return True

  End Function
  Protected Function UtilDateMin(sDate1 As String, sDate2 As String) As String

    ' Returns "" when either value does not parse. On equal dates, sDate1 is returned.
    Try
      If CDate(sDate1) > CDate(sDate2) Then
        Return sDate2
      End If
      Return sDate1
    Catch ex As Exception
      Return ""
    End Try

  End Function
  Protected Function UtilDateMax(sDate1 As String, sDate2 As String) As String

    ' Returns "" when either value does not parse. On equal dates, sDate2 is returned.
    Try
      If CDate(sDate1) > CDate(sDate2) Then
        Return sDate1
      End If
      Return sDate2
    Catch ex As Exception
      Return ""
    End Try

  End Function
  Protected Function UtilCalcMinMaxProjectDate(Optional ByVal findMax As Boolean = True) As Date

    ' Latest planned completion, or earliest planned start, over tasks that are not Duration Of
    ' Project. With no such task it falls back to the project dates, using the other one when the
    ' first is blank.
    Dim ide As Collections.IDictionaryEnumerator
    Dim oTask As TaskMgr
    Dim minMaxDate As Date
    Dim fNoTasks As Boolean = True

    If findMax Then
      minMaxDate = New Date(1901, 1, 1)
    Else
      minMaxDate = New Date(2079, 1, 1)
    End If
    ide = mhTasks.GetEnumerator()
    While ide.MoveNext()
      oTask = ide.Value
      If oTask.iTaskConstraint <> TaskConstraintEnum.DurationOfProject Then
        If fNoTasks Then fNoTasks = False
        If findMax Then
          If CDate(oTask.sPlanComplete) > minMaxDate Then
            minMaxDate = oTask.sPlanComplete
          End If
        Else
          If CDate(oTask.sPlanStart) < minMaxDate Then
            minMaxDate = oTask.sPlanStart
          End If
        End If
      End If
    End While

    ' if there are no tasks, then take the project start date
    ' as the project end date
    If fNoTasks Then
      If findMax Then
        minMaxDate = u.OverrideBlank(msProjectCompleteDate, msProjectStartDate)
      Else
        minMaxDate = u.OverrideBlank(msProjectStartDate, msProjectCompleteDate)
      End If
    End If

    Return minMaxDate

  End Function
  Protected Function UtilNamedConstraint(iTaskConstraint As Integer) As String

    ' These names are the keys matched in SchedulingScheduleTask and SchedulingSetTaskStatus, so
    ' they must stay identical. Constraint 0 reads as As Late As Possible when scheduling back
    ' from the project end. Any other code gives "N/A", which no branch there handles, so such a
    ' task gets no computed start or end.
    Select Case iTaskConstraint
      Case TaskConstraintEnum.AsSoonAsPossible
        If miScheduleDirection = ScheduleDirectionEnum.FromProjectStart Then
          Return "As Soon As Possible"
        Else
          Return "As Late As Possible"
        End If
      Case TaskConstraintEnum.MustStartOn
        Return "Must Start On"
      Case TaskConstraintEnum.MustFinishOn
        Return "Must Finish On"
      Case TaskConstraintEnum.FinishNoEarlierThan
        Return "Finish No Earlier Than"
      Case TaskConstraintEnum.FinishNoLaterThan
        Return "Finish No Later Than"
      Case TaskConstraintEnum.StartNoEarlierThan
        Return "Start No Earlier Than"
      Case TaskConstraintEnum.StartNoLaterThan
        Return "Start No Later Than"
      Case TaskConstraintEnum.DurationOfProject
        Return "Duration Of Project"
      Case Else
        Return "N/A"
    End Select
  End Function

  Protected Function UtilNamedDirection(iScheduleDirection As String)

    Select Case iScheduleDirection
      Case ScheduleDirectionEnum.FromProjectStart
        Return "From Project Start"
      Case Else
        Return "From Project Complete"
    End Select
  End Function

  Protected Function UtilNamedStatus(iTaskStatus As Integer) As String

    Select Case iTaskStatus
      Case TaskStatusEnum.Green
        Return "Green"
      Case TaskStatusEnum.Yellow
        Return "Yellow"
      Case TaskStatusEnum.Red
        Return "Red"
      Case Else
        Return "N/A"
    End Select
  End Function

  Protected Function UtilNamedType(iTaskType As Integer) As String

    Select Case iTaskType
      Case TaskTypeEnum.SummaryTask
        Return "Summary Task"
      Case TaskTypeEnum.TrackingTask
        Return "Tracking Task"
    End Select

    Return "N/A"
  End Function

  ' writes the loaded tasks to a file for debugging
  Public Sub DebugLogTasks(sFileName As String)
    Dim ide As Collections.IDictionaryEnumerator

    ' Appends every loaded task to sFileName. Any error is ignored.
    If mhTasks.Count = 0 Then Exit Sub

    ide = mhTasks.GetEnumerator()
    Try
      Dim oTask As TaskMgr
      Dim lCounter As Long
      Dim sList As String
      Dim sw As New StreamWriter(sFileName, True)
      While ide.MoveNext()
        oTask = ide.Value
        sw.WriteLine("Task Key: " & oTask.lTaskKey)
        sw.WriteLine("Task Type: " & UtilNamedType(oTask.iTaskType))
        sw.WriteLine("Task Name: " & oTask.sTaskName)
        sw.WriteLine("Task ID: " & oTask.sTaskID)
        sw.WriteLine("----------------------------------------------")
        sw.WriteLine("Key: " & oTask.sKey)
        If oTask.alPreds.Count > 0 Then
          sList = ""
          For lCounter = 0 To oTask.alPreds.Count - 1
            sList = sList & "(" & oTask.alPreds(lCounter).sPredKey & ", "
            sList = sList & oTask.alPreds(lCounter).lLag & ") "
          Next
          sw.WriteLine("Predecessors: " & sList)
        Else
          sw.WriteLine("No Predecessors")
        End If
        If oTask.alChildren.Count > 0 Then
          sList = ""
          For lCounter = 0 To oTask.alChildren.Count - 1
            sList = sList & oTask.alChildren(lCounter) & " "
          Next
          sw.WriteLine("Subtasks: " & sList)
        Else
          sw.WriteLine("No Subtasks")
        End If
        If oTask.bParent Then
          sw.WriteLine("Is Parent: Yes")
        Else
          sw.WriteLine("Is Parent: No")
        End If
        sw.WriteLine("Parent Task Key: " & oTask.sParentKey)
        sw.WriteLine("Task Constraint: " & UtilNamedConstraint(oTask.iTaskConstraint))
        sw.WriteLine("ConstraintDate: " & oTask.sConstraintDate)
        sw.WriteLine("Duration: " & oTask.lDuration)
        sw.WriteLine("ActStart: " & oTask.sActStart)
        sw.WriteLine("ActComplete: " & oTask.sActComplete)
        sw.WriteLine("PlanStart: " & oTask.sPlanStart)
        sw.WriteLine("PlanComplete: " & oTask.sPlanComplete)
        If oTask.bScheduled Then
          sw.WriteLine("Scheduled: Yes")
        Else
          sw.WriteLine("Scheduled: No")
        End If
        sw.WriteLine("Schedule Order: " & oTask.iScheduleOrder)
        sw.WriteLine("Task Status: " & UtilNamedStatus(oTask.iTaskStatus))
        sw.WriteLine("Schedule Notes: " & oTask.sScheduleNote)
        sw.WriteLine(vbCrLf)
      End While
      sw.Close()
      sw = Nothing
    Catch ex As Exception

    End Try
  End Sub

  ' compares two tasks by their display order
  Protected Class TaskCompareClass
    Implements Collections.IComparer

    Public Function Compare(x As Object, y As Object) As Integer Implements Collections.IComparer.Compare
      ' Nothing sorts first. Equal display orders compare as 0, and ArrayList.Sort is not stable,
      ' so ties come out in no fixed order.
      Dim oTaskX As TaskMgr = x
      Dim oTaskY As TaskMgr = y
      If x Is Nothing Then
        Return -1
      ElseIf y Is Nothing Then
        Return 1
      ElseIf oTaskX.dDisplayOrder > oTaskY.dDisplayOrder Then
        Return 1
      ElseIf oTaskX.dDisplayOrder < oTaskY.dDisplayOrder Then
        Return -1
      Else
        Return 0
      End If
    End Function
  End Class

End Class
