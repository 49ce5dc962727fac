Option Strict Off
Option Explicit On

Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Common
Public Class ScheduleMgr
    ''' <summary>
    ''' When False, CheckCircularPredecessor, MoveTask, MoveTaskIn, SetTrackBudget and
    ''' SetScheduleTask skip LoadViews, LoadTasks and SchedulingUpdateTasks. The caller must fill
    ''' mdvPreds and mhTasks first.
    ''' </summary>
    Public mbDBInterfaceRequired As Boolean = True
    ''' <summary>
    ''' Maps a task key string to its TaskMgr. The Hashtable indexer returns Nothing for a missing
    ''' key, which is how most lookups here test for a task.
    ''' </summary>
    Protected mhTasks As New Hashtable
    Protected moDayMgr As DayMgr = New DayMgr
    Protected miScheduleOrder As Integer
    Protected mbAutoScheduleProjects As Boolean
    Protected mbActualDateUpdatesPlan As Boolean
    Protected mbAutoScheduleTaskEndDate As Boolean
    Public mlCompanyKey As Long
    Public mlProjectKey As Long
    Protected msProjectStartDate As String
    Protected msProjectCompleteDate As String
    ''' <summary>
    ''' Schedules from the start until LoadProjectCompanyInfo reads the project.
    ''' </summary>
    Protected miScheduleDirection As Integer = 1
    Protected mabProjectWorkDay(7) As Boolean

    ' Framework objects
    Protected d As New GALTEVIO.Framework.DAL
    Protected f As New GALTEVIO.Framework.Functions
    Private u As New GALTEVIO.Framework.Utilities
    Protected msConn As String = ""

    ''' <summary>
    ''' Writes only when LogMessages.txt exists in the application folder or ForceWrite is set, and
    ''' the text goes to MessagesRescheduleTasks.txt. Errors are swallowed so logging never stops a
    ''' batch.
    ''' </summary>
    Public Sub LogMessage(ByVal ms As String, Optional ByVal ForceWrite As Boolean = False)
        Try
            If u.FileExists(System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "LogMessages.txt") Or ForceWrite Then
                Dim sw As New IO.StreamWriter(System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "MessagesRescheduleTasks.txt", True)
                sw.WriteLine(ms)
                sw.Close()
                sw = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub

    ' private objects
    Protected Const kDEBUG As Integer = 0
    ' task health
    Protected Const kGREEN As Integer = 1
    Protected Const kYELLOW As Integer = 2
    Protected Const kRED As Integer = 3
    ' scheduling
    Protected Const kFROM_PROJECT_START As Integer = 1
    Protected Const kFROM_PROJECT_END As Integer = 2
    ' task types
    Protected Const kSUMMARY_TASK As Integer = 1
    Protected Const kTRACKING_TASK As Integer = 2
    ' constraints
    Protected Const kDEFAULTCONSTRAINT As Integer = 0

    Protected mdvPreds As DataView
    Protected mdvTasks As DataView

    ' error string
    Public ErrorString As String = ""
    ''' <summary>
    ''' Comma-separated TaskPredecessorKey values waiting to be deleted by
    ''' CircRemoveCircularPredecessors.
    ''' </summary>
    Protected msInvalidPreds As String = ""

    ' circular predecessor checking
    Protected msPredPairs As String = ""
    ''' <summary>
    ''' Keys of the task being moved and all its subtasks, filled by CircGetTasksToMove.
    ''' </summary>
    Protected mhTasksToMove As Hashtable

    ' scheduling code
    Protected mhParentCheckedInCircDetection As New Hashtable
    ''' <summary>
    ''' Keys visited during the current top-level SchedulingSetTaskDates call.
    ''' </summary>
    Protected mhTaskProcessedInScheduling As New Hashtable
    ''' <summary>
    ''' Current recursion depth of SchedulingSetTaskDates, shared by all calls on this instance.
    ''' </summary>
    Private setTaskDatesRecurssionCounter As Integer = 0

    ' ********************************************************************************************
    ' Methods
    ' ********************************************************************************************

    Public Function CheckCircularPredecessor(ByVal lProjectKey As Long, ByVal lTaskKey As Long, ByVal lPredecessorKey As Long) As Boolean

        ' Returns True when making lPredecessorKey a predecessor of lTaskKey would create a loop,
        ' counting links implied through summary tasks. Nothing is saved.
        Dim sKey, sPred As String
        Dim sSucc As String
        Dim sPredSucc As String
        Dim sTaskKey As String
        Dim drv As DataRowView

        ' A task cannot precede itself.
        If lTaskKey = lPredecessorKey Then
            Return True
        End If

        sKey = lPredecessorKey.ToString
        sTaskKey = lTaskKey.ToString
        sPred = ""
        sSucc = ""

        ' With the interface off, the caller must already have filled mdvPreds and mhTasks.
        If mbDBInterfaceRequired Then
            LoadViews(lProjectKey)
            LoadTasks()
        End If

        If mhTasks.Count = 0 Then
            Return False
        End If

        ' Summary expansion needs alChildren, which LoadTasks does not fill.
        LoadChildren()

        '  going to work with "pairs" concept here
        '   a pair consists of task key and parent key
        '   it is the task key followed by an asterisk followed alphabetically
        '   by its parent key.
        '    Ex. if Task 106 has Task 101 as a parent, then pair is "106*101"
        '   e.g. "106*101#101*100#100*"
        '    task 100, parent will be set to 0, is just blank ""
        msPredPairs = ""
        ' Every stored link goes in as a pair, whether or not its tasks are in mhTasks.
        For Each drv In mdvPreds
            sPred = u.OverrideNull(drv("PredecessorKey"), "")
            sSucc = u.OverrideNull(drv("TaskKey"), "")
            CircAddPredPair(sPred, sSucc)
        Next

        '  if pred has the same task key as pairs (if *taskkey occurs in msPairs, then take it out
        '   (otherwise there is an error)
        ' remove any successor pairs which have lPredecessorKey as successor
        If Len(msPredPairs) > 0 Then
            ' A pair with the task first means the task already precedes the proposed predecessor,
            ' which is a two-task loop found without further search.
            sPredSucc = CircBuildPredPair(sTaskKey, sKey)
            If InStr(msPredPairs, sPredSucc) > 0 Then
                Return True
            End If
        End If

        '  expand the paired predecessor keys (sKeyPairs) to include all
        '   predecessors which are summary tasks
        '   e.g. 106*"101#101*100#100*" would become
        '   106*"101#101*100#100*#104*101 #105*101 #1054*101...*100#104*100#105*100..."
        '  building a longer sKeyPairs list as it goes
        CircAddPredPair(sKey, sTaskKey)
        ' Expansion fails when a summary is linked with one of its own subtasks, or when a push
        ' meets the reverse of a pair already listed. Either way the link is reported as circular.
        If Not CircExpandPredecessors() Then
            Return True
        End If

        Return CircDetectCircularPredecessors(lTaskKey, lPredecessorKey)

    End Function

    ''' <summary>
    ''' Lists the tracking tasks released by a completed task: successors, including those linked
    ''' through summary tasks, that are not yet complete and whose predecessors are all marked
    ''' complete. Returns Nothing rather than an empty view when there is nothing to list, or when
    ''' the task is missing or not at 100%.
    ''' </summary>
    Public Function GetNotificationDV(ByVal lProjectKey As Long, ByVal lTaskKey As Long) As DataView

        Dim sPred As String
        Dim sSucc As String
        Dim drv As DataRowView
        Dim t As TaskMgr
        Dim dv As DataView
        Dim dt As DataTable = New DataTable
        Dim dc As DataColumnCollection
        Dim dr As DataRow
        Dim l As Long

        LoadViews(lProjectKey)
        LoadTasks()

        If mhTasks.Count = 0 Then
            Return Nothing
        End If

        'First checking if there are Valid Preds
        If Not (SchedulingIsValidTask(lTaskKey.ToString)) Then Return Nothing
        t = mhTasks(lTaskKey.ToString)
        ' Only a task at 100% releases its successors.
        If t.iPercComp <> 100 Then
            Return Nothing
        End If
        LoadChildren()

        '  going to work with "pairs" concept here
        '   a pair consists of task key and parent key
        '   it is the task key followed by an asterisk followed alphabetically
        '   by its parent key.
        '    Ex. if Task 106 has Task 101 as a parent, then pair is "106*101"
        '   e.g. "106*101#101*100#100*"
        '    task 100, parent will be set to 0, is just blank ""
        msPredPairs = ""
        For Each drv In mdvPreds
            sPred = u.OverrideNull(drv("PredecessorKey"), "")
            sSucc = u.OverrideNull(drv("TaskKey"), "")
            CircAddPredPair(sPred, sSucc)
        Next

        '  expand the paired predecessor keys to include all
        '   predecessors which are summary tasks
        If Not CircExpandPredecessors() Then
            Return Nothing
        End If

        dc = dt.Columns

        dc.Add("TaskKey", System.Type.GetType("System.Int64"))

        dc = Nothing

        If Len(msPredPairs) > 0 Then
            Dim pps() As String
            Dim sPredPair As String
            pps = Split(msPredPairs, "#")
            For l = 0 To pps.Length - 1
                sPredPair = pps(l)

                ' get pred key from pair, e.g. get 101 from 101*106
                sPred = CircGetPred(sPredPair)
                ' get succ key from pair, e.g. get 106 from 101*106
                sSucc = CircGetSucc(sPredPair)

                ' if its a paired pred/succ record matching supplied key,
                '  then add it to the dc
                If sPred = lTaskKey.ToString Then
                    If SchedulingIsValidTask(sSucc) Then
                        t = mhTasks(sSucc)
                        ' bPredecessorsComplete is the stored value read by LoadTasks, not
                        ' recomputed here. Each successor appears at most once because pairs are
                        ' deduplicated.
                        If t.bPredecessorsComplete And t.iTaskType = kTRACKING_TASK And t.iPercComp < 100 Then
                            dr = dt.NewRow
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


    ' ################################################################################################
    ' CIRCULAR PREDECESSOR DETECTION
    ' ################################################################################################

    Protected Sub CircAddPredPair(ByVal sPred As String, ByVal sSucc As String)

        ' A pair already present leaves msPredPairs unchanged, so each link is listed once.
        Dim sPredSucc As String = ""

        ' get the predsucc pair string to search for or to add
        sPredSucc = CircBuildPredPair(sPred, sSucc)

        ' if not already added, add it
        If InStr(msPredPairs, sPredSucc) = 0 Then
            If Len(msPredPairs) = 0 Then
                msPredPairs = sPredSucc
            Else
                msPredPairs = msPredPairs & "#" & sPredSucc
            End If
        End If

    End Sub

    Protected Function CircBuildPredPair(ByVal sPred As String, ByVal sSucc As String) As String

        Dim sPredSucc As String = ""

        ' The asterisks frame each pair so InStr matches whole keys only: "*1|2*" is not found
        ' inside "*11|2*" or "*1|23*". The list joins pairs with "#", e.g. "*100|101*#*101|106*",
        ' and the first key of each pair precedes the second.
        sPredSucc = "*" & sPred & "|" & sSucc & "*"

        Return sPredSucc

    End Function

    Protected Function CircGetPred(ByVal sPredPair As String) As String

        Dim s As String
        Dim ss() As String

        ' e.g. convert *56|101* to 56|101
        s = u.Replace(sPredPair, "*", "")

        ss = Split(s, "|")

        Return ss(0)

    End Function

    Protected Function CircGetSucc(ByVal sPredPair As String) As String

        Dim s As String
        Dim ss() As String

        ' e.g. convert *56|101* to 56|101
        s = u.Replace(sPredPair, "*", "")

        ss = Split(s, "|")

        ' Callers split only non-empty lists, so every piece holds a pipe; a piece without one
        ' would make ss(1) throw.
        Return ss(1)

    End Function

    ''' <summary>
    ''' Expands every link that has a summary task at one end into links with that summary's
    ''' subtasks, at every depth. A summary successor passes its predecessor on to each of its
    ''' subtasks, and each subtask of a summary predecessor becomes a predecessor of the successor.
    ''' Returns False as soon as a push finds a task depending on itself. An empty list is accepted
    ''' as is.
    ''' </summary>
    Protected Function CircExpandPredecessors() As Boolean

        Dim l As Integer
        Dim sPredSuccList As String = ""
        Dim sPredSuccArray() As String
        Dim sPredSucc As String
        Dim sPred As String
        Dim sSucc As String

        If Len(msPredPairs) = 0 Then
            Return True
        End If

        ' use the global msPredPairs; method continually adds paired pred keys
        '  e.g. 106*101 to the list
        sPredSuccList = msPredPairs

        ' Each pass walks a snapshot of the list. Pairs appended by the first pass are picked up
        ' by the second, which splits msPredPairs again.
        sPredSuccArray = Split(sPredSuccList, "#")

        ' push each SUMMARY pred down to its children preds, so we know that the pred child tasks will
        '  also be preds to succ
        For l = 0 To sPredSuccArray.Length - 1

            sPredSucc = sPredSuccArray(l)

            ' get pred key from pair
            sPred = CircGetPred(sPredSucc)
            ' get succ key from pair
            sSucc = CircGetSucc(sPredSucc)

            ' if task is found, push its predecessors down
            If CircPushPredecessorsDown(sPred, sSucc) = False Then
                Return False
            End If


        Next

        ' now add sucessors which are summary tasks to its successor children tasks and to its successors'
        '  predecessor children kids
        '   to keep expanding list
        sPredSuccList = msPredPairs
        sPredSuccArray = Split(sPredSuccList, "#")

        ' push each SUMMARY succesor down to its children successors
        For l = 0 To sPredSuccArray.Length - 1

            sPredSucc = sPredSuccArray(l)

            ' get pred key from pair
            sPred = CircGetPred(sPredSucc)
            ' get succ key from pair
            sSucc = CircGetSucc(sPredSucc)

            ' if task is found, push its successors down
            If CircPushSuccessorsDown(sPred, sSucc) = False Then
                Return False
            End If

        Next

        Return True

    End Function

    Protected Function CircPushPredecessorsDown(ByVal sPredecessorKey As String, ByVal sSuccessorKey As String) As Boolean

        Dim oTask As TaskMgr = mhTasks(sSuccessorKey)

        ' note that this method is recursive; it will call itself

        ' if parent, then we have children to work with
        If Not oTask Is Nothing Then
            If CircPushPredecessorDown(oTask, sPredecessorKey) = False Then
                Return False
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' oParent is the successor-side summary. Each of its subtasks, and their subtasks in turn,
    ''' gets sPredecessorKey as a predecessor.
    ''' </summary>
    Protected Function CircPushPredecessorDown(ByRef oParent As TaskMgr, ByVal sPredecessorKey As String) As Boolean

        Dim sPredChildKey As String
        Dim lPred As Long
        Dim oPredecessor As TaskMgr
        Dim sPredPair As String


        ' recursive function, will add parent key (pred) to each of the child keys (succ)
        ' do not want these to be summary tasks
        If oParent.bParent = False Then
            Return True
        End If

        ' nothing to add if no children
        If oParent.alChildren.Count = 0 Then
            Return True
        End If

        ' walk the list of children keys for the summary predecessor task
        '   and for each child key add its parent key to go infront of it
        For lPred = 0 To oParent.alChildren.Count - 1

            ' get the child key
            sPredChildKey = oParent.alChildren.Item(lPred)

            ' if task = subtask
            If sPredecessorKey = sPredChildKey Then
                ' The predecessor is a subtask of its own successor.
                Return False
            End If

            ' build a pair
            sPredPair = CircBuildPredPair(sPredChildKey, sPredecessorKey)
            ' if pair has already been added then do not do again to avoid endless loop
            If InStr(msPredPairs, sPredPair) > 0 Then
                ' The reverse pair means this subtask already precedes the predecessor, so adding
                ' the forward pair would close a two-task loop.
                Return False
            End If

            ' so add it as a pair to sKeyPairs
            CircAddPredPair(sPredecessorKey, sPredChildKey)
            ' if child present has any children then recursively add parent pred to the children of that child
            oPredecessor = mhTasks(sPredChildKey)
            If CircPushPredecessorDown(oPredecessor, sPredecessorKey) = False Then
                Return False
            End If

        Next

        Return True

    End Function

    Protected Function CircPushSuccessorsDown(ByVal sPredecessorKey As String, ByVal sSuccessorKey As String) As Boolean

        Dim oTask As TaskMgr = mhTasks(sPredecessorKey)

        ' note that this method is recursive; it will call itself

        ' if parent, then we have children to work with
        If Not oTask Is Nothing Then
            If CircPushSuccessorDown(oTask, sSuccessorKey) = False Then
                Return False
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' oParent is the predecessor-side summary. Each of its subtasks, at every depth, is listed as
    ''' a predecessor of sSuccessorKey.
    ''' </summary>
    Protected Function CircPushSuccessorDown(ByRef oParent As TaskMgr, ByVal sSuccessorKey As String) As Boolean

        Dim sSuccChildKey As String
        Dim lSucc As Long
        Dim oSuccessor As TaskMgr
        Dim sPredSucc As String

        ' recursive function, will add parent key (pred) to each of the child keys (succ)
        ' do not want these to be summary tasks
        If oParent.bParent = False Then
            Return True
        End If

        ' nothing to add if no children
        If oParent.alChildren.Count = 0 Then
            Return True
        End If

        ' walk the list of children keys for the summary predecessor task
        '   and for each child key add its parent key to go infront of it
        For lSucc = 0 To oParent.alChildren.Count - 1

            ' get the child key
            sSuccChildKey = oParent.alChildren.Item(lSucc)

            ' if task = subtask
            If sSuccessorKey = sSuccChildKey Then
                ' The successor is a subtask of its own predecessor.
                Return False
            End If

            ' build a pair
            sPredSucc = CircBuildPredPair(sSuccessorKey, sSuccChildKey)
            ' if pair has already been added then do not do again to avoid endless loop
            If InStr(msPredPairs, sPredSucc) > 0 Then
                ' The reverse pair means the successor already precedes this subtask.
                Return False
            End If

            ' so add it as a pair to msKeyPairs
            CircAddPredPair(sSuccChildKey, sSuccessorKey)
            ' if child present has any children then recursively add parent pred to the children of that child
            oSuccessor = mhTasks(sSuccChildKey)
            If CircPushSuccessorDown(oSuccessor, sSuccessorKey) = False Then
                Return False
            End If

        Next

        Return True

    End Function

    ''' <summary>
    ''' Turns the expanded pair list into a TaskKey/PredecessorKey table and walks back from the
    ''' proposed predecessor, looking for the task.
    ''' </summary>
    Protected Function CircDetectCircularPredecessors(ByVal lTaskKey As Long, ByVal lPredecessorKey As Long)
        Dim dt As New DataTable
        Dim dv As DataView
        Dim l As Long
        Dim dr As DataRow
        Dim sPredSuccPair As String
        Dim sPred As String
        Dim sSucc As String

        With dt.Columns
            .Add("TaskKey", System.Type.GetType("System.Int64"))
            .Add("PredecessorKey", System.Type.GetType("System.Int64"))
        End With

        If Len(msPredPairs) > 0 Then
            Dim pps() As String
            pps = Split(msPredPairs, "#")
            For l = 0 To pps.Length - 1
                sPredSuccPair = pps(l)

                ' get pred key from pair, e.g. get 101 from 101*106
                sPred = CircGetPred(sPredSuccPair)
                ' get succ key from pair, e.g. get 106 from 101*106
                sSucc = CircGetSucc(sPredSuccPair)
                dr = dt.NewRow
                dr("TaskKey") = sSucc
                dr("PredecessorKey") = sPred
                dt.Rows.Add(dr)
            Next
        End If
        dv = dt.DefaultView
        ' The visited set belongs to one check; entries left from an earlier check would end this
        ' walk early.
        mhParentCheckedInCircDetection = New Hashtable
        If Me.CircFindTaskKey(lTaskKey.ToString, lPredecessorKey, dv.Table.Copy.DefaultView) Then
            ' circular predecessor found
            Return True
        End If
        Return False
    End Function


#Region "Circular Detection Utility Methods"
    ''' <summary>
    ''' Appends the find key, the parent key and every predecessor in dv to sPath.
    ''' </summary>
    Protected Function CircLog(ByVal sPath As String, ByVal sFindKey As String, ByVal lParentKey As Long, ByVal dv As DataView)
        Dim drv As DataRowView
        Dim sw As IO.StreamWriter
        Dim s As String = ""

        s = s & "FINDKEY=" & sFindKey & vbCrLf
        s = s & "PARENTKEY=" & lParentKey & vbCrLf

        For Each drv In dv
            s = s & "   PREDKEY=" & u.OverrideNull(drv("PredecessorKey"), 0) & vbCrLf
        Next

        s = s & "=====================================" & vbCrLf

        sw = New IO.StreamWriter(sPath, True)
        sw.Write(s)
        sw.Close()
    End Function

    ''' <summary>
    ''' Depth-first walk backwards along predecessor links from lParentKey. sFindKey is the
    ''' pipe-joined path of keys walked so far, starting with the task being checked, and meeting
    ''' any of them again as a predecessor means a loop. E.g. checking task 5 with new predecessor
    ''' 9: 9 has predecessor 7, so the path becomes "5|9"; if 7 has predecessor 5, CircInStr finds 5
    ''' in "5|9" and the link is circular. A node already expanded is not expanded again, and
    ''' falling off the end returns the default False.
    ''' </summary>
    Protected Function CircFindTaskKey(ByVal sFindKey As String, ByVal lParentKey As Long, ByVal dv As DataView) As Boolean
        If mhParentCheckedInCircDetection.ContainsKey(CStr(lParentKey)) Then
            Return False
        Else
            mhParentCheckedInCircDetection.Add(CStr(lParentKey), lParentKey)
        End If

        dv.RowFilter = "TaskKey = " & lParentKey
        If dv.Count = 0 Then
            Return False
        Else
            Dim drv As DataRowView

            For Each drv In dv

                If CircInStr(sFindKey, u.OverrideNull(drv("PredecessorKey"))) Then
                    Return True
                End If
                ' Each call gets its own copy of the pair table because this method sets RowFilter
                ' on the view it receives, while the caller's For Each may still be walking its
                ' own filtered view.
                If CircFindTaskKey(sFindKey + "|" + lParentKey.ToString, drv("PredecessorKey"), dv.Table.Copy.DefaultView) Then
                    Return True
                End If

            Next
        End If
    End Function

    ''' <summary>
    ''' True when sStr2 is one whole element of the pipe-separated list sStr1, so "11" does not
    ''' match inside "5|110|7". With no pipe in sStr1 this is a plain equality test, and either side
    ''' empty gives False.
    ''' </summary>
    Protected Function CircInStr(ByVal sStr1 As String, ByVal sStr2 As String) As Boolean
        Dim lLen As Long
        Dim lIndex As Long
        Dim sSearch As String = "|"
        Dim sCheck As String

        If Len(sStr1) = 0 Or Len(sStr2) = 0 Then
            Return False
        End If
        If InStr(sStr1, sSearch) = 0 Then
            If sStr1 = sStr2 Then
                Return True
            Else
                Return False
            End If
        End If

        ' if pred= 1001|1174, succ = 1174, then sStr1=pred, sStr2=succ
        '  look to the left of "|" first: if find parent key at beginning of sStr1 then match is found.
        '  if not found, look to the right of "|".
        ' if succ= 1174|1360 then sStr1=succ, sStr2=pred, so pred is to the right of the "|" in sStr1


        ' first check to see if its the beginning of the string
        sCheck = sStr2 & sSearch
        lIndex = sStr1.IndexOf(sSearch)
        lLen = lIndex + 1
        ' The first element is compared together with its pipe: for "1001|1174" the slice is
        ' "1001|".
        If sStr1.Substring(0, lLen) = sCheck Then
            Return True
        End If

        ' next check to see if its the end of the string
        sCheck = sSearch & sStr2
        lIndex = sStr1.LastIndexOf(sSearch)
        lLen = sStr1.Length - lIndex
        ' The last element is compared with its leading pipe: for "1001|1174" the slice is
        ' "|1174".
        If sStr1.Substring(lIndex, lLen) = sCheck Then
            Return True
        End If

        ' check if strSearch is in strSource but NOT at beginning or end
        If InStr(sStr1, sSearch & sStr2 & sSearch) > 0 Then
            Return True
        End If

        Return False

    End Function


#End Region

    ''' <summary>
    ''' Puts into msInvalidPreds the TaskPredecessorKey of every link with exactly one end inside
    ''' the moved task and its subtasks. Links with both ends inside, or neither, are kept. The
    ''' callers delete the listed links through CircRemoveCircularPredecessors, whether or not each
    ''' one forms a loop.
    ''' </summary>
    Protected Function CircDetectCircularPredecessorSafe(ByVal sMoveTaskKey As String) As Boolean

        Dim drv As DataRowView
        Dim bHasCircularPred As Boolean
        Dim lPredKey As Long
        Dim sTaskKey As String
        Dim sPredecessorKey As String

        If mhTasks.Count = 0 Then
            Return True
        End If

        If mdvPreds.Count = 0 Then
            Return True
        End If

        msInvalidPreds = ""

        ' True rebuilds mhTasksToMove from scratch for this move.
        CircGetTasksToMove(sMoveTaskKey, True)

        ' note that we are allowing for a relation to successor children tasks which are already in move tasks
        ' and to predecessor subtasks already in move tasks
        ' just need to make sure that the parent has no other children outside of the move people,
        ' and that it has no preds or leads to any other subtask

        For Each drv In mdvPreds
            bHasCircularPred = True
            lPredKey = u.OverrideNull(drv("TaskPredecessorKey"), 0)
            sTaskKey = u.OverrideNull(drv("TaskKey"), "")
            sPredecessorKey = u.OverrideNull(drv("PredecessorKey"), "")
            ' if the sTaskKey ( the succ ) is found in mhTasksToMove  OR
            '  if the sPredecessorKey (the pred) is found in sTasksToMove
            If (mhTasksToMove.ContainsKey(sTaskKey) Or mhTasksToMove.ContainsKey(sPredecessorKey)) Then
                ' then success if they are both contained in mhTasksToMove
                If mhTasksToMove.ContainsKey(sTaskKey) And mhTasksToMove.ContainsKey(sPredecessorKey) Then
                    bHasCircularPred = True
                Else
                    ' otherwise no success, as relationship links outside of move tasks
                    bHasCircularPred = False
                End If
            End If

            If Not bHasCircularPred Then
                ' add to sInvalidPreds if circular
                If Len(msInvalidPreds) = 0 Then
                    ' Builds a comma list such as "12,15" for the IN clause, with a null key
                    ' listed as 0.
                    msInvalidPreds = lPredKey
                Else
                    msInvalidPreds = msInvalidPreds & "," & lPredKey
                End If
            End If
        Next

        Return True

    End Function

    ''' <summary>
    ''' Collects the task and all its subtasks into mhTasksToMove. Hashtable.Add throws on a
    ''' repeated key, but LoadChildren gives each task a single parent, so every key is reached
    ''' once.
    ''' </summary>
    Protected Sub CircGetTasksToMove(ByVal sMoveTaskKey As String, ByVal bNewCheck As Boolean)

        Dim lChild As Long
        Dim sChildTaskKey As String
        Dim oMoveTask As TaskMgr

        If bNewCheck Then
            mhTasksToMove = New Hashtable
        End If
        oMoveTask = mhTasks(sMoveTaskKey)
        If oMoveTask Is Nothing Then
            Return
        End If

        mhTasksToMove.Add(sMoveTaskKey, sMoveTaskKey)

        If oMoveTask.alChildren.Count = 0 Then
            Return
        End If

        For lChild = 0 To oMoveTask.alChildren.Count - 1
            sChildTaskKey = oMoveTask.alChildren.Item(lChild)
            CircGetTasksToMove(sChildTaskKey, False)
        Next

    End Sub

    Protected Sub CircRemoveCircularPredecessors()

        Dim sSql As String

        ' An empty list must not reach SQL, where IN () is a syntax error.
        If Len(msInvalidPreds) = 0 Then
            Return
        End If

        sSql = "DELETE tTaskPredecessor" & _
            " WHERE TaskPredecessorKey IN (" & msInvalidPreds & ")"

        d.RemoveParameters(False)
        d.ExecNonQuery(CommandType.Text, sSql, False)

    End Sub

    ''' <summary>
    ''' Rolls up the project
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ProjectRollup()

        ' The rollup uses a DAL on this instance's connection string when one was given.
        If Len(msConn) > 0 Then
            f.d = New DAL(msConn)
        End If
        f.ProjectRollup(-1, "", CType(-1, GALTEVIO.Framework.ProjectRollupTranType), 1, 1, 1, 1, 0, 0)
    End Sub

    ''' <summary>
    ''' Schedules all active projects
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ScheduleAll()

        Dim sSql As String
        Dim dv As DataView
        Dim drv As DataRowView

        ' The rollup runs once for all projects before any project is scheduled.
        ProjectRollup()

        ' The inner joins keep only projects whose company exists and has a preference row.
        sSql = "Select ProjectKey from tProject p (nolock)" + _
        " inner join tCompany c (nolock) on p.CompanyKey = c.CompanyKey "
        sSql = sSql + " inner join tPreference pr (nolock) on c.CompanyKey = pr.CompanyKey"
        sSql = sSql + " Where p.Active = 1 and c.Locked = 0"

        dv = d.ExecuteDataView(CommandType.Text, sSql)

        For Each drv In dv
            Try
                ' with this batch process we do not want a crash on one problem project to stop the batch process
                ' must remember for future in the stored procedure used, that begin tran and
                '  commit tran need to be inside this try catch block in the stored procedure,
                '  otherwise a crash will result in an open tran
                ScheduleProject(drv("ProjectKey"))
            Catch ex As Exception
                LogMessage(ex.Message & vbCrLf & ex.StackTrace)

                If u.FileExists(System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "LogMessages.txt") Then
                    Me.DebugLogTasks(System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "MessagesRescheduleTasks.txt")
                End If
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Schedules one project: loads its schedulable tasks, computes dates, status and percent
    ''' complete, then saves the tasks and the project totals. Returns early without saving when the
    ''' project or preference row is missing, when no task is schedulable, or when the first pass
    ''' meets a circular relationship.
    ''' </summary>
    Public Sub ScheduleProject(ByVal lProjectKey As Long)

        Dim tm As TaskMgr
        Dim de As IDictionaryEnumerator
        Dim alParents As ArrayList
        Dim l As Long

        ' get info from project and company settings
        If Not LoadProjectCompanyInfo(lProjectKey, True) Then

            Return

        End If

        ' load the task information
        LoadTasksComplete(lProjectKey, miScheduleDirection)
        If mhTasks.Count = 0 Then
            Return
        End If

        ' push predecessors down
        SchedulingPushPredecessorsDown(False)

        ' 1) loop thru tasks and get a list of tasks with constraints on them and set non-constraint tasks
        ErrorString = ""
        alParents = New ArrayList
        de = mhTasks.GetEnumerator()

        Do While de.MoveNext
            If Len(ErrorString) > 0 Then
                Return
            End If

            tm = de.Value

            ' Each top-level call starts loop detection afresh. Tasks scheduled by earlier calls
            ' return on bScheduled before the set is consulted, so clearing it loses nothing.
            mhTaskProcessedInScheduling.Clear()
            ' Constrained tasks are held for a second pass after the unconstrained ones, unless an
            ' earlier task reaches them first as a predecessor or subtask.
            If tm.iTaskConstraint <> kDEFAULTCONSTRAINT Then
                alParents.Add(tm)
            Else
                SchedulingSetTaskDates(tm, False)
            End If
        Loop
        If Len(ErrorString) > 0 Then
            Return
        End If

        ' set constrainted tasks
        If alParents.Count > 0 Then
            For l = 0 To alParents.Count - 1
                mhTaskProcessedInScheduling.Clear()
                SchedulingSetTaskDates(alParents(l), False)
            Next
        End If

        ' set predecessor complete info before we group day into child or parent to bubble up group info
        SchedulingSetPredecessorsComplete()
        SchedulingSetEventDates()
        SchedulingUpdateTasks(lProjectKey)
        SchedulingUpdateProject(lProjectKey)

        If kDEBUG Then
            Me.DebugLogTasks("c:\tasks.txt")
        End If

    End Sub

    ''' <summary>
    ''' True when sFindKey is reached by following predecessor links back from sTaskKey. A task with
    ''' no predecessors gives False even when the two keys are equal.
    ''' </summary>
    Protected Function SchedulingFindTaskInPredecessors(ByVal sFindKey As String, ByVal sTaskKey As String) As Boolean

        Dim oTask As TaskMgr
        Dim l As Long
        Dim sPredKey As String

        oTask = mhTasks(sTaskKey)
        If oTask Is Nothing Then
            Return False
        End If

        If oTask.alPreds.Count = 0 Then
            Return False
        End If

        For l = 0 To oTask.alPreds.Count - 1
            sPredKey = oTask.alPreds(l).sPredKey
            If sPredKey = sFindKey Or sPredKey = sTaskKey Or sFindKey = sTaskKey Then
                Return True
            End If

            If SchedulingFindTaskInPredecessors(sFindKey, sPredKey) Then
                Return True
            End If

        Next

        Return False

    End Function

    ''' <summary>
    ''' Depth-first search of all subtasks under sTaskKey.
    ''' </summary>
    Protected Function SchedulingFindTaskInChildren(ByVal sFindKey As String, ByVal sTaskKey As String) As Boolean

        Dim oTask As TaskMgr
        Dim l As Long
        Dim sChildKey As String

        oTask = mhTasks(sTaskKey)
        If oTask Is Nothing Then
            Return False
        End If

        If oTask.alChildren.Count = 0 Then
            Return False
        End If

        For l = 0 To oTask.alChildren.Count - 1
            sChildKey = oTask.alChildren(l)
            If sChildKey = sFindKey Then
                Return True
            End If

            If SchedulingFindTaskInChildren(sFindKey, sChildKey) Then
                Return True
            End If

        Next

        Return False

    End Function

    ''' <summary>
    ''' Walks the ancestors of sTaskKey; reaching the top falls through to the default False.
    ''' </summary>
    Protected Function SchedulingFindPredecessorInParents(ByVal sFindKey As String, ByVal sTaskKey As String) As Boolean

        Dim oTask As TaskMgr

        oTask = mhTasks(sTaskKey)
        If oTask Is Nothing Then
            Return False
        End If

        If oTask.sParentKey = sFindKey Then
            Return True
        End If

        If SchedulingFindPredecessorInParents(sFindKey, oTask.sParentKey) Then
            Return True
        End If

    End Function

    ''' <summary>
    ''' Schedules a task after its predecessors and, for a summary, after its subtasks, recursing as
    ''' needed. A leaf starts from the project date, or today, and is then bounded by its
    ''' predecessors; a summary spans its subtasks. Tasks already scheduled return at once.
    ''' </summary>
    Protected Sub SchedulingSetTaskDates(ByRef oTask As TaskMgr, Optional ByVal recur As Boolean = False)

        Dim l As Long
        Dim lUnitsLag As Long
        Dim iLagDirection As Integer
        Dim oTargetTask As TaskMgr
        Dim sTaskKey As String
        Dim sPredecessorKey As String
        Dim sPlanStartDate As String
        Dim sPlanCompleteDate As String
        Dim sParentMaxDate As String
        Dim sParentMinDate As String
        Dim bAllChildrenWorkAnyDay As Boolean
        Dim lMaxDuration As Long

        If oTask.bScheduled Then
            Return
        End If

        ' The depth counter is a field shared by every call and every project this instance
        ' schedules, so each exit after the increment must undo it. The early returns below and
        ' the end of the method do so. Top-level calls pass recur False and leave the counter
        ' alone.
        If recur Then
            setTaskDatesRecurssionCounter += 1
        End If
        If setTaskDatesRecurssionCounter > 0 Then
            If setTaskDatesRecurssionCounter Mod 20 = 0 Then
                u.logError("******************************************" & vbCrLf & "SchedulingSetTaskDates recurssion counter: " & setTaskDatesRecurssionCounter.ToString & vbCrLf & "******************************************")
            End If
            ' At depth 100 the task is left unscheduled and the chain unwinds instead of going
            ' deeper. The log above fires every 20 levels on the way there.
            If setTaskDatesRecurssionCounter = 100 Then
                u.logError("******************************************" & vbCrLf & "Recurssion level has reached 100" & vbCrLf & "******************************************")
                If recur Then
                    setTaskDatesRecurssionCounter += -1
                End If
                Return
            End If
        End If
        ' ###################################################################################################
        ' GET PROJECT DETAILS
        ' ###################################################################################################

        ' get the project start date and completed date
        '  treat the start date as the default minimum date for scheduling plan start
        '   dependent on predecessor task dates
        '  treat the completed date as the default maximum date when scheduling from the project end
        If miScheduleDirection = kFROM_PROJECT_START Then
            sPlanStartDate = msProjectStartDate
            sPlanCompleteDate = oTask.sPlanComplete

            ' if project start date has passed and projects are auto scheduled, then force task
            '  start dates to the current date
            Dim bProjectIdle As Boolean = False
            ' Under Option Strict Off the string is converted to a Date. Now.ToShortDateString is
            ' today at midnight, so a date of today does not count as past.
            If mbAutoScheduleProjects And CDate(sPlanStartDate) < Now.ToShortDateString Then
                bProjectIdle = True
            End If

            ' if task is active and set to skip actuals for plan dates, then use the plan start of the task
            If Not mbActualDateUpdatesPlan Then
                If Len(oTask.sActStart) > 0 Then
                    bProjectIdle = False
                    sPlanStartDate = oTask.sPlanStart
                End If
            End If
            ' if indicated, plan complete of a started but unfinished task is moved to the current date
            If mbAutoScheduleTaskEndDate And CDate(sPlanCompleteDate) < Now.ToShortDateString Then
                If Len(oTask.sActStart) > 0 And Len(oTask.sActComplete) = 0 Then
                    ' bug 2846: reduce the task duration and keep the task end at the schedule date
                    sPlanCompleteDate = DateAdd(DateInterval.Day, -1, Now).ToShortDateString
                    sPlanCompleteDate = moDayMgr.MoveDate(sPlanCompleteDate, 1, 1, oTask.bWorkAnyDay)
                    oTask.sPlanComplete = sPlanCompleteDate
                    ' Duration now runs from the actual start to the moved plan complete. The task
                    ' holds these values before SchedulingScheduleTask reads them.
                    oTask.lDuration = moDayMgr.CalcDuration(oTask.sActStart, oTask.sPlanComplete, oTask.lDuration, oTask.bWorkAnyDay)
                End If
            End If


            ' if indicated, start date is set to current date, i.e. date value when run;
            If bProjectIdle Then
                ' Moving one unit forward from yesterday, rather than taking today directly, lets
                ' MoveDate apply the idle-day and work-any-day rules to the result.
                sPlanStartDate = DateAdd(DateInterval.Day, -1, Now).ToShortDateString
                sPlanStartDate = moDayMgr.MoveDate(sPlanStartDate, 1, 1, oTask.bWorkAnyDay)
            End If
        Else
            ' From the end, this variable carries the latest allowed finish, starting at the
            ' project complete date. Successors below can only pull it earlier.
            sPlanStartDate = msProjectCompleteDate
        End If


        ' ###################################################################################################
        '  GET PREDS CORRECT, SET OTASK DATES TO LATEST POSSIBLE DATE
        ' ###################################################################################################
        sTaskKey = oTask.sKey

        ' get predecessors the max date
        Dim sTaskName As String : sTaskName = oTask.sTaskName

        ' Bitbucket #483: recursion check to fail gracefully if recursion loops
        If (mhTaskProcessedInScheduling.ContainsKey(sTaskKey)) Then
            ErrorString = "Circular Relationship found in ProjectKey:" & mlProjectKey & " TaskKey:" & sTaskKey

            If recur Then
                setTaskDatesRecurssionCounter += -1
            End If
            Return
        Else
            mhTaskProcessedInScheduling.Add(sTaskKey, sTaskKey)
        End If

        ' call this same routine for each predecessor
        For l = 0 To oTask.alPreds.Count - 1
            sPredecessorKey = oTask.alPreds(l).sPredKey
            If SchedulingIsValidTask(sPredecessorKey) Then
                oTargetTask = mhTasks(sPredecessorKey)
                ' Predecessors are scheduled first, so their plan dates are final when the lag
                ' loop below reads them.
                If Not oTargetTask.bScheduled Then
                    SchedulingSetTaskDates(oTargetTask, True)
                End If
            End If
        Next

        ' expand summary tasks to children tasks
        '   which are be normal tasks
        ' if children present, find the max finish date of the children
        '   NOTE: COULD add idle days (skip weekend dates) or add duration as hours if project is
        '   done by  hours, but porking with dates for now to process tasks
        If oTask.bParent Then

            If oTask.alChildren.Count > 0 Then

                ' make sure all children tasks are scheduled first
                For l = 0 To oTask.alChildren.Count - 1

                    ' get the child key
                    sTaskKey = oTask.alChildren.Item(l)

                    If SchedulingIsValidTask(sTaskKey) Then

                        ' get the child task
                        oTargetTask = mhTasks(sTaskKey)

                        ' if child task is not scheduled, then schedule it first
                        ' because this call may recurse if it has children, this may be very long recursion
                        If Not oTargetTask.bScheduled Then
                            SchedulingSetTaskDates(oTargetTask, True)
                        End If
                    End If

                Next

                ' Bug #4295 - Parent Tasks not rolling up duration changes when Effort Driven tasks changed

                sParentMaxDate = "1/1/2050"
                sParentMinDate = "1/1/1900"

                ' all children tasks have been scheduled at this point
                ' we can go through them and add them up for the parent task start and plan dates
                lMaxDuration = 0
                bAllChildrenWorkAnyDay = True

                For l = 0 To oTask.alChildren.Count - 1
                    ' child records
                    sTaskKey = oTask.alChildren.Item(l)
                    If SchedulingIsValidTask(sTaskKey) Then
                        oTargetTask = mhTasks(sTaskKey)
                        ' get min of child plan starts and max of child plan completes
                        sParentMaxDate = UtilDateMin(oTargetTask.sPlanStart, sParentMaxDate)
                        sParentMinDate = UtilDateMax(oTargetTask.sPlanComplete, sParentMinDate)

                        ' check to set parent workanyday setting, if at least one child task is a non workanyday task,
                        '  we are going to set the parent to workday only
                        bAllChildrenWorkAnyDay = bAllChildrenWorkAnyDay And oTargetTask.bWorkAnyDay

                        If oTargetTask.lDuration > 0 Then
                            lMaxDuration = oTargetTask.lDuration
                        End If
                    End If

                Next

                ' A summary may work any day only when every one of its subtasks does.
                oTask.bWorkAnyDay = bAllChildrenWorkAnyDay
                oTask.lDuration = lMaxDuration

                ' set start and plan date of the parent from the dates of the sub tasks
                SchedulingScheduleTask(sPlanStartDate, sParentMaxDate, sParentMinDate, oTask)

                ' update the percent complete value on parents only
                SchedulingSetPercComp(oTask)

            Else

                ' if children do not exists then the parent dates are based soley on preds
                SchedulingScheduleTask(sPlanStartDate, sPlanStartDate, sPlanStartDate, 0, oTask)

            End If
        End If


        ' Only leaf tasks apply predecessor links. A summary's links were pushed down to its
        ' subtasks, and its own dates come from them.
        If Not oTask.bParent Then

            For l = 0 To oTask.alPreds.Count - 1
                sPredecessorKey = oTask.alPreds(l).sPredKey
                lUnitsLag = oTask.alPreds(l).lLag

                If SchedulingIsValidTask(sPredecessorKey) Then
                    oTargetTask = mhTasks(sPredecessorKey)
                    ' From the start, the successor may begin once the predecessor's plan complete
                    ' has been moved by the lag; a negative lag moves it earlier. A predecessor
                    ' with a positive duration still occupies its complete date, so one more unit
                    ' is added, while a zero-duration predecessor lets the successor start that
                    ' same date. E.g. complete on day 10, lag 2, duration 3: day 12, then day 13;
                    ' with lag -2: day 8, then day 9, in the units MoveDate counts. The latest
                    ' result over all predecessors wins.
                    If miScheduleDirection = kFROM_PROJECT_START Then
                        If lUnitsLag < 0 Then
                            iLagDirection = -1
                        Else
                            iLagDirection = 1
                        End If
                        lUnitsLag = Math.Abs(lUnitsLag)
                        sPlanCompleteDate = oTargetTask.sPlanComplete
                        sPlanCompleteDate = moDayMgr.MoveDate(sPlanCompleteDate, lUnitsLag, iLagDirection, oTask.bWorkAnyDay)
                        If oTargetTask.lDuration > 0 Then
                            sPlanCompleteDate = moDayMgr.MoveDate(sPlanCompleteDate, 1, 1, oTask.bWorkAnyDay)

                        End If

                        If CDate(sPlanCompleteDate) > CDate(sPlanStartDate) Then
                            sPlanStartDate = sPlanCompleteDate
                        End If
                    Else
                        If lUnitsLag >= 0 Then
                            iLagDirection = -1
                        Else
                            iLagDirection = 1
                        End If
                        lUnitsLag = Math.Abs(lUnitsLag)
                        sPlanCompleteDate = oTargetTask.sPlanStart
                        sPlanCompleteDate = moDayMgr.MoveDate(sPlanCompleteDate, lUnitsLag, iLagDirection, oTask.bWorkAnyDay)
                        If oTargetTask.lDuration > 0 Then
                            sPlanCompleteDate = moDayMgr.MoveDate(sPlanCompleteDate, 1, -1, oTask.bWorkAnyDay)

                        End If
                        If CDate(sPlanCompleteDate) < CDate(sPlanStartDate) Then
                            sPlanStartDate = sPlanCompleteDate
                        End If
                    End If
                End If
            Next

            ' schedule the task
            SchedulingScheduleTask(sPlanStartDate, oTask)

        End If

        If recur Then
            setTaskDatesRecurssionCounter += -1
        End If

    End Sub

    ''' <summary>
    ''' Sets a leaf task's plan dates and then its status. The inputs are sMaxDate (the bound
    ''' produced by its predecessors: earliest start when scheduling from the start, latest finish
    ''' from the end), the task's constraint and its actual dates. The task is then marked
    ''' scheduled.
    ''' </summary>
    Protected Sub SchedulingScheduleTask(ByVal sMaxDate As String, ByRef oTask As TaskMgr)

        Dim dt As Date
        Dim bActStartHonored As Boolean = True
        Dim bActCompleteHonored As Boolean = True
        Dim bWorkAnyDay As Boolean
        Dim lDuration As Long
        Dim lActualHours As Integer
        Dim sPlanStartDate As String = ""
        Dim sPlanCompleteDate As String = ""
        Dim sConstraintDate As String = ""
        Dim sConstraint As String
        Dim lDayOfTheWeek As Long
        Dim bUseDayOfTheWeek As Boolean = False

        ' this routine will
        '   1) find the correct schedule dates and
        '   2) check to find out if the start or complete constraints are
        '      honored by the plan/actual or must be set to match to the constraint.

        ' ###################################################################################################
        '  STEP 0: set active start honored and complete honored boolean flags
        ' ###################################################################################################

        If Len(oTask.sActStart) = 0 Then
            bActStartHonored = False
        End If
        ' if actual dates do not update the plan, then actuals are not honored
        If Not mbActualDateUpdatesPlan Then
            bActStartHonored = False
        End If

        If Len(oTask.sActComplete) = 0 Then
            bActCompleteHonored = False
        End If
        ' if actual dates do not update the plan, then actuals are not honored
        If Not mbActualDateUpdatesPlan Then
            bActCompleteHonored = False
        End If

        ' ###################################################################################################
        '  STEP 1. GET THE CURRENT CONTRAINT VALUES AND ACTIVE VALUES THAT WILL BE USED
        ' ###################################################################################################
        sConstraint = UtilNamedConstraint(oTask.iTaskConstraint)
        sConstraintDate = oTask.sConstraintDate
        lDuration = oTask.lDuration
        bWorkAnyDay = oTask.bWorkAnyDay
        lDayOfTheWeek = oTask.iConstraintDayOfTheWeek
        ' Positive values must lie between 1 and 7: the loop below adds at most six days for
        ' those, and no other value ever matches DayOfWeek. The shifted date is only used by "As
        ' Soon As Possible".
        If lDayOfTheWeek > 0 Then
            bUseDayOfTheWeek = True
            dt = u.ParseStringToDate(sMaxDate, -1)

            ' dt.DayOfWeek uses a different enumeration system than the standard week calendar:
            '    Sunday=0, Monday=1, Tuesday=2, etc. The pull down list used in task detail page
            '    starts at Sunday=1, Monday=2, Tuesday=3, etc. So if a user picks Monday for a task in the UI
            '   it actually gets set to 2 and it needs to retrieve the date value 2 days after Sunday. Since
            '   DayOfWeek gives sunday 0 values, we need to add lDayOfTheWeek-1 to get the right date for lDayOfTheWeek
            '   e.g. 2 for monday and so forth
            While (CInt(dt.DayOfWeek) <> (lDayOfTheWeek - 1))
                dt = dt.AddDays(1)
            End While

        End If

        ' make sure we properly calculate the constraint minimum and maximum dates
        '  a) if project is scheduled from start date
        If miScheduleDirection = kFROM_PROJECT_START Then

            Select Case sConstraint
                Case "As Soon As Possible"
                    If bUseDayOfTheWeek Then
                        sMaxDate = u.OverrideBlank(dt)
                    End If
                    sConstraintDate = sMaxDate
                Case "Must Start On", "Start No Earlier Than", "Start No Later Than"
                    If Len(sConstraintDate) = 0 Then
                        sConstraintDate = sMaxDate
                    Else
                        ' A start constraint earlier than the project start cannot be honored and
                        ' falls back to the date driven by predecessors.
                        If CDate(sConstraintDate) < CDate(msProjectStartDate) Then
                            sConstraintDate = sMaxDate
                        End If
                    End If
                Case "Must Finish On", "Finish No Earlier Than", "Finish No Later Than"
                    If Len(sConstraintDate) = 0 Then
                        sConstraintDate = sMaxDate
                    Else
                        If CDate(sConstraintDate) < CDate(moDayMgr.FindNextDate(lDuration, msProjectStartDate, kFROM_PROJECT_START, bWorkAnyDay)) Then
                            ' if the constrant date cannot be honored, set it to the max date
                            sConstraintDate = sMaxDate
                        End If
                    End If

            End Select
        Else
            ' b) if project is scheduled from end date
            '   we are going backwards from the project end date plus the task duration

            Select Case sConstraint
                Case "As Late As Possible"
                    sConstraintDate = sMaxDate
                Case "Must Start On", "Start No Earlier Than", "Start No Later Than"
                    If Len(sConstraintDate) = 0 Then
                        sConstraintDate = sMaxDate
                    Else
                        ' FindNextDate walks the duration back from the project complete date,
                        ' giving the latest start that still finishes in time. A later constraint
                        ' falls back to sMaxDate.
                        If CDate(sConstraintDate) > CDate(moDayMgr.FindNextDate(lDuration, msProjectCompleteDate, -1, bWorkAnyDay)) Then
                            ' if the constrant date cannot be honored, set it to the max date
                            sConstraintDate = sMaxDate
                        End If
                    End If

                Case "Must Finish On", "Finish No Earlier Than", "Finish No Later Than"
                    If Len(sConstraintDate) = 0 Then
                        sConstraintDate = sMaxDate
                    Else
                        If CDate(sConstraintDate) > CDate(msProjectCompleteDate) Then
                            ' if the constrant date cannot be honored, set it to the max date
                            sConstraintDate = sMaxDate
                        End If
                    End If


            End Select
        End If

        Select Case sConstraint

            Case "As Soon As Possible"
                sPlanStartDate = sMaxDate

            Case "Must Start On"
                sPlanStartDate = sConstraintDate

            Case "Start No Earlier Than"

                ' Start No Earlier Than takes the later of the constraint and the predecessor
                ' date, and Start No Later Than below takes the earlier.
                sPlanStartDate = UtilDateMax(sConstraintDate, sMaxDate)
            Case "Start No Later Than"

                sPlanStartDate = UtilDateMin(sConstraintDate, sMaxDate)

            Case "As Late As Possible"
                sPlanCompleteDate = sMaxDate

            Case "Must Finish On"
                sPlanCompleteDate = sConstraintDate

            Case "Finish No Earlier Than"
                ' With an honored actual start, the finish comes from the longer of the stored
                ' duration and the span from the actual start to the later of constraint and
                ' bound. It is never earlier than the constraint date.
                If bActStartHonored Then
                    If CDate(oTask.sActStart) > CDate(sConstraintDate) Then
                        ' if actstart is greater then the constrainted date then just calc duration from actstart
                        lActualHours = moDayMgr.CalcDuration(oTask.sActStart, sMaxDate, lDuration, bWorkAnyDay)

                    Else

                        ' find the duration needed to get from act start to the later of constraint date and max date
                        If CDate(sConstraintDate) > CDate(sMaxDate) Then
                            lActualHours = moDayMgr.CalcDuration(oTask.sActStart, sConstraintDate, lDuration, bWorkAnyDay)
                        Else
                            lActualHours = moDayMgr.CalcDuration(oTask.sActStart, sMaxDate, lDuration, bWorkAnyDay)

                        End If
                    End If
                    ' if the scheduled duration from the actstart to current max plan complete is still to small then
                    ' make plan complete larger
                    If lDuration > lActualHours Then

                        sPlanCompleteDate = moDayMgr.FindNextDate(lDuration, oTask.sActStart, kFROM_PROJECT_START, bWorkAnyDay)
                    Else
                        sPlanCompleteDate = moDayMgr.FindNextDate(lActualHours, oTask.sActStart, kFROM_PROJECT_START, bWorkAnyDay)
                    End If

                    sPlanCompleteDate = UtilDateMax(sConstraintDate, sPlanCompleteDate)
                Else
                    sPlanCompleteDate = moDayMgr.FindNextDate(lDuration, sMaxDate, kFROM_PROJECT_START, bWorkAnyDay)

                    sPlanCompleteDate = UtilDateMax(sConstraintDate, sPlanCompleteDate)
                End If

            Case "Finish No Later Than"

                sPlanCompleteDate = moDayMgr.FindNextDate(lDuration, sMaxDate, kFROM_PROJECT_START, bWorkAnyDay)
                sPlanCompleteDate = UtilDateMin(sConstraintDate, sPlanCompleteDate)

            Case "Duration Of Project"

                If miScheduleDirection = kFROM_PROJECT_START Then

                    sPlanStartDate = sMaxDate
                Else

                    sPlanCompleteDate = sMaxDate
                End If

        End Select

        Select Case sConstraint

            Case "As Soon As Possible", "Must Start On", "Start No Earlier Than", "Start No Later Than"
                ' if the actual start is honored, it replaces the plan start
                ' if the actual complete is honored, the duration is recalculated from the actual dates,
                '  otherwise the complete date is calculated from the start date and duration
                If bActStartHonored Then
                    sPlanStartDate = oTask.sActStart
                End If
                If bActCompleteHonored Then
                    sPlanCompleteDate = oTask.sActComplete
                    lDuration = moDayMgr.CalcDuration(sPlanStartDate, sPlanCompleteDate, lDuration, bWorkAnyDay)
                Else
                    sPlanCompleteDate = moDayMgr.FindNextDate(lDuration, sPlanStartDate, kFROM_PROJECT_START, bWorkAnyDay)
                End If

            Case "As Late As Possible", "Must Finish On", "Finish No Earlier Than", "Finish No Later Than"
                ' if the actual complete is honored, it replaces the plan complete
                ' if the actual start is honored, the duration is recalculated from the actual dates,
                '  otherwise the start date is calculated backwards from the complete date and duration
                If bActCompleteHonored Then
                    sPlanCompleteDate = oTask.sActComplete
                End If
                If bActStartHonored Then
                    sPlanStartDate = oTask.sActStart
                    lDuration = moDayMgr.CalcDuration(sPlanStartDate, sPlanCompleteDate, lDuration, bWorkAnyDay)
                Else
                    sPlanStartDate = moDayMgr.FindNextDate(lDuration, sPlanCompleteDate, -1, bWorkAnyDay)
                End If

            Case "Duration Of Project"
                ' UtilCalcMaxProjectDate reads every other task's current plan dates, including
                ' tasks not yet scheduled in this run, which still hold their loaded dates.
                If miScheduleDirection = kFROM_PROJECT_START Then
                    ' constraint defined with duration of the project
                    sPlanCompleteDate = UtilCalcMaxProjectDate()
                    lDuration = moDayMgr.CalcDuration(sPlanStartDate, sPlanCompleteDate, lDuration, bWorkAnyDay)
                Else
                    sPlanStartDate = UtilCalcMaxProjectDate()
                    lDuration = moDayMgr.CalcDuration(sPlanStartDate, sPlanCompleteDate, lDuration, bWorkAnyDay)
                End If
        End Select

        ' reset the start date to the end date if it begins after the complete date
        If CDate(sPlanStartDate) > CDate(sPlanCompleteDate) Then
            sPlanCompleteDate = sPlanStartDate
            lDuration = 0
        End If

        oTask.sMaxDate = sMaxDate
        oTask.sConstraintDate = sConstraintDate
        oTask.sPlanStart = sPlanStartDate
        oTask.sPlanComplete = sPlanCompleteDate
        oTask.lDuration = lDuration
        oTask.bScheduled = True

        ' iScheduleOrder records the order in which tasks received dates. The counter is not reset
        ' between projects scheduled by one instance.
        miScheduleOrder = miScheduleOrder + 1
        oTask.iScheduleOrder = miScheduleOrder

        SchedulingSetTaskStatus(oTask)

    End Sub

    ''' <summary>
    ''' Summary overload: the start and complete come from the subtasks, and the duration is
    ''' recomputed over them. Crossed dates fall back to the project start date.
    ''' </summary>
    Protected Sub SchedulingScheduleTask(ByVal sMaxDate As String, ByVal sPlanStart As String, ByVal sPlanComplete As String, ByRef oTask As TaskMgr)

        Dim bWorkAnyDay As Boolean
        Dim lDuration As Long

        If CDate(sPlanStart) > CDate(sPlanComplete) Then
            sPlanStart = msProjectStartDate
            sPlanComplete = msProjectStartDate
        End If
        ' ###################################################################################################
        ' CALCULATE DURATION FOR PARENT TASK
        ' ###################################################################################################
        bWorkAnyDay = oTask.bWorkAnyDay
        lDuration = oTask.lDuration
        lDuration = moDayMgr.CalcDuration(sPlanStart, sPlanComplete, lDuration, bWorkAnyDay)

        ' ###################################################################################################
        ' SET THE TASK CONSTRAINT FOR THE PARENT, AND WHILE WE'RE AT IT, MAKE SURE ACTUALS ARE CLEARED
        ' BECAUSE A PARENT TASK CANNOT HAVE ACTUALS.
        ' ###################################################################################################
        miScheduleOrder = miScheduleOrder + 1

        oTask.sMaxDate = sMaxDate
        oTask.sPlanStart = sPlanStart
        oTask.sPlanComplete = sPlanComplete
        oTask.lDuration = lDuration
        oTask.bScheduled = True
        oTask.iScheduleOrder = miScheduleOrder
        If oTask.bParent Then
            oTask.iTaskConstraint = kDEFAULTCONSTRAINT
            oTask.sConstraintDate = sMaxDate
            oTask.sActComplete = ""
            oTask.sActStart = ""
        End If
        SchedulingSetTaskStatus(oTask)

    End Sub

    ''' <summary>
    ''' Overload for a summary without subtasks: dates and duration come straight from the caller,
    ''' and crossed dates fall back to the project start date.
    ''' </summary>
    Protected Sub SchedulingScheduleTask(ByVal sMaxDate As String, ByVal sPlanStart As String, ByVal sPlanComplete As String, ByVal lDuration As Long, ByRef oTask As TaskMgr)

        If CDate(sPlanStart) > CDate(sPlanComplete) Then
            sPlanStart = msProjectStartDate
            sPlanComplete = msProjectStartDate
        End If
        miScheduleOrder = miScheduleOrder + 1

        oTask.sMaxDate = sMaxDate
        oTask.sConstraintDate = sMaxDate
        oTask.sPlanStart = sPlanStart
        oTask.sPlanComplete = sPlanComplete
        oTask.lDuration = lDuration
        oTask.bScheduled = True
        oTask.iScheduleOrder = miScheduleOrder
        If oTask.bParent Then
            oTask.iTaskConstraint = kDEFAULTCONSTRAINT
            oTask.sConstraintDate = sMaxDate
            oTask.sActComplete = ""
            oTask.sActStart = ""
        End If
        SchedulingSetTaskStatus(oTask)

    End Sub

    ''' <summary>
    ''' Sets the traffic-light status and note. Checks run in order and each match overwrites both
    ''' fields. Only yellow-to-red changes follow one another, so a red result is never lowered to
    ''' yellow. Summary tasks get only the project-complete check, and unscheduled or excluded tasks
    ''' stay green with no note.
    ''' </summary>
    Protected Sub SchedulingSetTaskStatus(ByRef oTask As TaskMgr)

        Dim sTaskConstraint As String

        oTask.iTaskStatus = kGREEN
        oTask.sScheduleNote = ""

        sTaskConstraint = UtilNamedConstraint(oTask.iTaskConstraint)
        If Not oTask.bScheduled Then
            Return
        End If
        If oTask.bExcludeFromStatus Then
            Return
        End If

        ' make sure we're not in a summary task
        ' check START constraint honored conditions
        If Not oTask.bParent Then

            Select Case sTaskConstraint

                Case "As Soon As Possible", "As Late As Possible"
                    If Len(oTask.sActStart) = 0 Then
                        If CDate(oTask.sPlanStart) < Now.ToShortDateString Then
                            oTask.iTaskStatus = kYELLOW
                            oTask.sScheduleNote = "The task should have been started by today, but there is no actual start date."
                        End If
                        If CDate(oTask.sPlanComplete) < Now.ToShortDateString Then
                            oTask.iTaskStatus = kRED
                            oTask.sScheduleNote = "The task should have been completed before today, but there is no actual completion date."
                        End If
                    Else
                        If CDate(oTask.sActStart) > CDate(oTask.sPlanStart) Then
                            oTask.iTaskStatus = kYELLOW
                            oTask.sScheduleNote = "The task should have been started earlier."
                        End If

                        If Len(oTask.sActComplete) = 0 Then
                            If CDate(oTask.sPlanComplete) < Now.ToShortDateString Then
                                oTask.iTaskStatus = kRED
                                oTask.sScheduleNote = "The task should have been completed before today, but there is no actual completion date."
                            End If
                        Else
                            If CDate(oTask.sActComplete) > CDate(oTask.sPlanComplete) Then
                                oTask.iTaskStatus = kRED
                                oTask.sScheduleNote = "The task should have been finished earlier."
                            End If
                        End If
                    End If

                Case "Must Start On"
                    If Len(oTask.sActStart) = 0 Then
                        If CDate(oTask.sConstraintDate) < Now.ToShortDateString Then
                            oTask.iTaskStatus = kYELLOW
                            oTask.sScheduleNote = "The task should have been started by today, but there is no actual start date."
                        End If
                    Else
                        If CDate(oTask.sConstraintDate) <> CDate(oTask.sActStart) Then
                            oTask.iTaskStatus = kYELLOW
                            oTask.sScheduleNote = "The task start date has not been met."
                        End If
                    End If

                Case "Start No Earlier Than"
                    If Len(oTask.sActStart) > 0 Then
                        If CDate(oTask.sActStart) < CDate(oTask.sConstraintDate) Then
                            oTask.iTaskStatus = kYELLOW
                            oTask.sScheduleNote = "The task was started too early."
                        End If
                    End If

                Case "Start No Later Than"
                    If Len(oTask.sActStart) = 0 Then
                        If CDate(oTask.sConstraintDate) < Now.ToShortDateString Then
                            oTask.iTaskStatus = kYELLOW
                            oTask.sScheduleNote = "The task should have been started by today, but there is no actual start date."
                        End If
                    Else
                        If CDate(oTask.sConstraintDate) < CDate(oTask.sActStart) Then
                            oTask.iTaskStatus = kYELLOW
                            oTask.sScheduleNote = "The task start date has not been met."
                        End If
                    End If


                Case "Must Finish On"
                    If Len(oTask.sActComplete) = 0 Then
                        If CDate(oTask.sConstraintDate) < Now.ToShortDateString Then
                            oTask.iTaskStatus = kRED
                            oTask.sScheduleNote = "The task should have been completed by today, but there is no actual complete date."
                        End If
                    Else
                        If CDate(oTask.sConstraintDate) <> CDate(oTask.sActComplete) Then
                            oTask.iTaskStatus = kRED
                            oTask.sScheduleNote = "The task complete date has not been met."
                        End If
                    End If


                Case "Finish No Earlier Than"
                    If Len(oTask.sActComplete) > 0 Then
                        If CDate(oTask.sActComplete) < CDate(oTask.sConstraintDate) Then
                            oTask.iTaskStatus = kRED
                            oTask.sScheduleNote = "The task was completed too early."
                        End If
                    End If

                Case "Finish No Later Than"
                    If Len(oTask.sActComplete) = 0 Then
                        If CDate(oTask.sConstraintDate) < Now.ToShortDateString Then
                            oTask.iTaskStatus = kRED
                            oTask.sScheduleNote = "The task should have been completed by today, but there is no actual complete date."
                        End If
                    Else
                        If CDate(oTask.sConstraintDate) < CDate(oTask.sActComplete) Then
                            oTask.iTaskStatus = kRED
                            oTask.sScheduleNote = "The task complete date has not been met."
                        End If
                    End If
            End Select

            ' apply rules for complete, regardless of constraint
            If Len(oTask.sActComplete) > 0 Then
                If CDate(oTask.sActComplete) > CDate(oTask.sPlanComplete) Then
                    oTask.iTaskStatus = kRED
                    oTask.sScheduleNote = "The task should have been completed earlier."
                End If
            Else
                If CDate(Now.ToShortDateString) > CDate(oTask.sPlanComplete) Then
                    oTask.iTaskStatus = kRED
                    oTask.sScheduleNote = "The task should have been completed earlier."
                End If
            End If
        End If


        ' if project has complete date, check the plan complete to make sure it was finished by complete date
        If Len(msProjectCompleteDate) > 0 Then
            If CDate(oTask.sPlanComplete) > CDate(msProjectCompleteDate) Then
                oTask.iTaskStatus = kRED
                oTask.sScheduleNote = "The task will not be completed by the project completion date."
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sets a summary's percent complete to the duration-weighted average of its direct subtasks,
    ''' with a zero duration counting as 1. E.g. subtasks of duration 4 at 50% and duration 0 at
    ''' 100% give (200 + 100) / 5 = 60. Nested summaries roll up bottom-up, because each one is
    ''' scheduled, and so given its percent, before its parent.
    ''' </summary>
    Protected Sub SchedulingSetPercComp(ByRef oTask As TaskMgr)
        ' find a task percent complete based on durations

        Dim iPercComp As Integer
        Dim lDuration As Long
        Dim lDivendTotal As Long = 0
        Dim lDivisorTotal As Long = 0
        Dim l As Long
        Dim tChild As TaskMgr
        Dim sChildTaskKey As String

        If Not oTask.bParent Then
            Return
        End If

        ' only for parents with children
        If oTask.alChildren.Count = 0 Then
            Return
        End If

        For l = 0 To oTask.alChildren.Count - 1
            sChildTaskKey = oTask.alChildren.Item(l)
            tChild = mhTasks(sChildTaskKey)

            lDuration = tChild.lDuration
            If lDuration = 0 Then
                lDuration = 1
            End If
            lDivendTotal = lDivendTotal + (lDuration * tChild.iPercComp)
            lDivisorTotal = lDivisorTotal + lDuration
        Next

        ' LoadChildren lists only keys in mhTasks, and every subtask adds at least 1, so the
        ' divisor is positive here.
        iPercComp = u.SafeDiv(lDivendTotal, lDivisorTotal, lDivendTotal)
        If iPercComp < 0 Then
            iPercComp = 0
        End If
        If iPercComp > 100 Then
            iPercComp = 100
        End If
        ' NOTE: this is only for parents
        oTask.iPercComp = iPercComp

    End Sub

    ''' <summary>
    ''' Marks each task whose effective predecessors are all at 100%; a task with none counts as
    ''' complete. It runs after scheduling, so summary predecessors already carry their rolled-up
    ''' percent.
    ''' </summary>
    Protected Sub SchedulingSetPredecessorsComplete()
        ' Bug 4283 - Task Complete is not enabled in two cases.

        Dim bPredComp As Boolean
        Dim l As Long
        Dim de As IDictionaryEnumerator
        Dim oTask As TaskMgr
        Dim oTaskPred As TaskMgr
        Dim sPredKey As String

        If mhTasks.Count = 0 Then
            Return
        End If

        ' we always check effective predes, so push them down
        SchedulingPushPredecessorsDown(True)

        de = mhTasks.GetEnumerator

        Do While de.MoveNext

            oTask = de.Value
            bPredComp = True
            If oTask.alEffPreds.Count > 0 Then
                For l = 0 To oTask.alEffPreds.Count - 1
                    sPredKey = oTask.alEffPreds(l).sPredKey
                    oTaskPred = mhTasks(sPredKey)
                    If Not oTaskPred Is Nothing Then
                        If oTaskPred.iPercComp <> 100 Then
                            bPredComp = False
                            Exit For
                        End If
                    End If

                Next
            End If

            oTask.bPredecessorsComplete = bPredComp

        Loop

    End Sub

    ''' <summary>
    ''' Keeps an event's time of day and length but moves it to the task's plan start date: 9:30 to
    ''' 11:00 on one day becomes 9:30 to 11:00 on the plan start day. A value CDate cannot read
    ''' clears both fields.
    ''' </summary>
    Protected Sub SchedulingSetEventDates()

        Dim dt As DateTime
        Dim lMinutes As Double
        Dim lHour As Integer
        Dim lMin As Integer

        If mhTasks.Count = 0 Then
            Return
        End If

        Dim de As IDictionaryEnumerator = mhTasks.GetEnumerator

        Do While de.MoveNext
            Dim oTask As TaskMgr = CType(de.Value, TaskMgr)

            If Len(oTask.sEventStart) > 0 And Len(oTask.sEventEnd) > 0 Then
                Try

                    Dim dtPlanStart As Date = CDate(oTask.sPlanStart)
                    Dim dtEventStart As Date = CDate(oTask.sEventStart)
                    Dim dtEventEnd As Date = CDate(oTask.sEventEnd)

                    '-- 1.1 Get the # of minutes between the start and end
                    lMinutes = DateDiff(DateInterval.Minute, dtEventStart, dtEventEnd)

                    '-- 1.2 Get time parts from the start date and time and put in a new date variable
                    lHour = dtEventStart.Hour
                    lMin = dtEventStart.Minute


                    ' We need to build the string in a weird way to avoid time string reversal problems
                    Dim lHourString As String = lHour.ToString()
                    Dim lMinString As String = lMin.ToString()
                    dt = Date.Parse((dtPlanStart.ToShortDateString + " " + lHourString + ":" + lMinString))

                    '-- 1.3 Store this in the plan start date variable
                    dtPlanStart = dt

                    '-- 1.4 Now take the # of minutes and add it to this date
                    dt = dtPlanStart
                    dt = dt.AddMinutes(lMinutes)

                    '-- 2. set the event start and end date
                    oTask.sEventStart = dtPlanStart.ToString
                    oTask.sEventEnd = dt.ToString
                Catch ex As Exception
                    oTask.sEventStart = ""
                    oTask.sEventEnd = ""
                End Try
            End If

            ' Only tasks of at most one duration unit keep event times.
            If oTask.lDuration > 1 Then
                oTask.sEventStart = ""
                oTask.sEventEnd = ""
            End If
        Loop
    End Sub

#Region " Scheduling Update Methods "

    Protected Sub SchedulingUpdateTasks(ByVal lProjectKey As Long)
        ' create temp table to hold tasks for
        '   call to sp
        ' dates decided to store as string, to allow for a datetime default value

        If mhTasks.Count = 0 Then
            Return
        End If


        Dim sSql As String
        Dim de As IDictionaryEnumerator
        Dim oTask As TaskMgr

        ' #tTask lives in the session of the open connection, and spScheduleUpdateTasks reads it
        ' there. That is why AutoCloseConnection stays off until the table is dropped.
        sSql = "CREATE TABLE #tTask ( "
        sSql = sSql & " TaskType INT NULL, TaskKey INT NULL, SummaryTaskKey INT NULL "
        sSql = sSql & ", TaskConstraint INT NULL, ConstraintDate DATETIME NULL "
        sSql = sSql & ", PlanStart SMALLDATETIME NULL, PlanComplete SMALLDATETIME NULL "
        sSql = sSql & ", EventStart SMALLDATETIME NULL, EventEnd SMALLDATETIME NULL "
        sSql = sSql & ", Duration INT NULL, PercComp INT NULL, PredecessorsComplete INT NULL "
        sSql = sSql & ", TaskStatus INT NULL, ScheduleNote VARCHAR(200) NULL "
        sSql = sSql & ", ScheduleTask INT NULL, MoneyTask INT NULL "
        sSql = sSql & ", TrackBudget INT NULL, DisplayOrder INT NULL "
        sSql = sSql & ", ProjectOrder INT NULL, TaskLevel INT NULL "
        sSql = sSql & ", BudgetTaskKey INT NULL"
        sSql = sSql & " ) "

        d.AutoCloseConnection = False
        d.RemoveParameters(False)
        ' CREATE fails when a #tTask from earlier work on the same connection still exists. The
        ' error is swallowed and TRUNCATE then empties the table.
        Try
            d.ExecNonQuery(CommandType.Text, sSql, False)
        Catch ex As Exception

        End Try

        Try
            d.ExecNonQuery(CommandType.Text, "TRUNCATE TABLE #tTask", False)
        Catch ex As Exception

        End Try

        de = mhTasks.GetEnumerator
        Do While de.MoveNext

            oTask = de.Value

            ' note the order of columns
            sSql = "INSERT #tTask VALUES ( "
            ' The INSERT has no column list, so the values must follow the CREATE TABLE order
            ' exactly.
            sSql = sSql & oTask.iTaskType & ", " & oTask.lTaskKey
            ' A top-level task is written with summary key 0.
            If Len(oTask.sParentKey) = 0 Then
                sSql = sSql & ", 0 "
            Else
                sSql = sSql & ", " & oTask.sParentKey & ""
            End If
            sSql = sSql & ", " & oTask.iTaskConstraint
            If Len(oTask.sConstraintDate) = 0 Then
                sSql = sSql & ", NULL "
            Else
                sSql = sSql & ", '" & oTask.sConstraintDate & "'"
            End If

            sSql = sSql & ", '" & oTask.sPlanStart & "', '" & oTask.sPlanComplete & "'"

            If Len(oTask.sEventStart) = 0 Then
                sSql = sSql & ", NULL "
            Else
                sSql = sSql & ", '" & oTask.sEventStart & "'"
            End If

            If Len(oTask.sEventEnd) = 0 Then
                sSql = sSql & ", NULL "
            Else
                sSql = sSql & ", '" & oTask.sEventEnd & "'"
            End If

            sSql = sSql & "," & oTask.lDuration & ", " & oTask.iPercComp
            If oTask.bPredecessorsComplete Then
                sSql = sSql & ", 1"
            Else
                sSql = sSql & ", 0"
            End If
            sSql = sSql & "," & oTask.iTaskStatus
            If Len(oTask.sScheduleNote) = 0 Then
                sSql = sSql & ", NULL"
            Else
                sSql = sSql & ", '" & oTask.sScheduleNote & "' "
            End If
            sSql = sSql & ", " & oTask.iScheduleTask
            sSql = sSql & ", " & oTask.iMoneyTask
            sSql = sSql & ", " & oTask.iTrackBudget
            ' Moves leave fractional orders such as 2.5. The move paths renumber with
            ' UISetProjectOrder before saving, since CInt rounds halves to even (2.5 gives 2).
            sSql = sSql & ", " & CInt(oTask.dDisplayOrder)
            sSql = sSql & ", " & oTask.iProjectOrder
            sSql = sSql & ", " & oTask.iTaskLevel
            If Len(oTask.sBudgetTaskKey) = 0 Then
                sSql = sSql & ", NULL "
            Else
                sSql = sSql & ", " & oTask.sBudgetTaskKey & ""
            End If
            sSql = sSql & " ) "

            ' A row that fails to insert is skipped silently and the loop goes on.
            Try

                d.ExecNonQuery(CommandType.Text, sSql, False)

            Catch ex As Exception
            End Try

        Loop
        Try

            d.AddParameter("@ProjectKey", lProjectKey, 0, 0)
            d.ExecNonQuery("spScheduleUpdateTasks")

        Catch ex As Exception
            ErrorString = "The tasks could not be saved: " & ex.Message
        End Try

        Try
            d.ExecNonQuery(CommandType.Text, "DROP TABLE #tTask", False)
        Catch ex As Exception

        End Try
        ' Restores the setting made by the constructor.
        d.AutoCloseConnection = True


    End Sub

    ''' <summary>
    ''' Rolls the top-level tasks up into the project: a duration-weighted percent complete, with
    ''' zero duration counting as 1, and a duration from the earliest plan start to the latest plan
    ''' complete. Only tasks loaded for scheduling count.
    ''' </summary>
    Protected Sub SchedulingUpdateProject(ByVal lProjectKey As Long)

        Dim lDuration As Long
        Dim dPercComp As Double
        Dim iPercComp As Integer
        Dim lTotalDuration As Long = 0
        Dim lTotalDivisor As Long = 0
        Dim tm As TaskMgr
        Dim de As IDictionaryEnumerator
        Dim sMinDate As String = "1/1/2050"
        Dim sMaxDate As String = "1/1/1900"
        Dim bTaskFound As Boolean

        de = mhTasks.GetEnumerator

        Do While de.MoveNext
            tm = de.Value

            If Len(tm.sParentKey) = 0 Then
                bTaskFound = True
                lDuration = tm.lDuration
                If lDuration = 0 Then
                    lDuration = 1
                End If
                lTotalDivisor = lTotalDivisor + lDuration
                lTotalDuration = lTotalDuration + (lDuration * tm.iPercComp)
                sMinDate = UtilDateMin(tm.sPlanStart, sMinDate)
                sMaxDate = UtilDateMax(tm.sPlanComplete, sMaxDate)
            End If
        Loop

        If bTaskFound Then

            dPercComp = u.SafeDiv(lTotalDuration, lTotalDivisor, lTotalDuration)
            If dPercComp < 0 Then
                dPercComp = 0
            End If
            If dPercComp > 100 Then
                dPercComp = 100
            End If
            ' only a fully complete project shows 100% complete
            If dPercComp < 100 And dPercComp > 99 Then
                dPercComp = 99
            End If
            iPercComp = CInt(dPercComp)

            If CDate(sMinDate) > CDate(sMaxDate) Then
                sMinDate = sMaxDate
            End If
            lDuration = moDayMgr.CalcDuration(sMinDate, sMaxDate, 0, False)

        Else
            ' Without a top-level task both percent and duration are 0.
            iPercComp = 0
            lDuration = 0
        End If

        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", lProjectKey, 0, 0)
        d.AddParameter("@PercComp", iPercComp, 0, 0)
        d.AddParameter("@Duration", lDuration, 0, 0)
        d.ExecNonQuery("sptProjectRollupSchedule")

    End Sub

#End Region

#Region " Scheduling Util Methods "

    Protected Sub SchedulingPushPredecessorsDown(Optional ByVal bEffectivePredecessors As Boolean = False)

        ' need to push predecessors down for all parents first
        '   this way we add to each child of a summary task the predecessors of its parent summary task
        '   i.e. the predecessor to each successor task which is not a summary task but
        '   which its own predecessor is a summary task

        Dim de As IDictionaryEnumerator = mhTasks.GetEnumerator
        Dim oParent As TaskMgr

        Do While de.MoveNext
            oParent = de.Value

            SchedulingPushPredecessorDown(oParent, bEffectivePredecessors)

        Loop
    End Sub

    ''' <summary>
    ''' Copies a summary's predecessor links, with their lags, into each subtask and on down through
    ''' nested summaries, so grandchildren inherit the links of both levels. bEffectivePredecessors
    ''' selects the effective list instead of the scheduling list.
    ''' </summary>
    Protected Sub SchedulingPushPredecessorDown(ByRef oParent As TaskMgr, Optional ByVal bEffectivePredecessors As Boolean = False)

        Dim sChildKey As String
        Dim l As Long
        Dim lLag As Long
        Dim tChild1 As TaskMgr
        Dim sPredKey As String

        ' recursive function, will add parent preds to each of the child tasks
        ' do not want these to be summary tasks
        If oParent.bParent = False Then
            Return
        End If

        ' nothing to add if no children or no predecessors
        If bEffectivePredecessors Then
            If oParent.alEffPreds.Count = 0 Then
                Return
            End If
        Else
            If oParent.alPreds.Count = 0 Then
                Return
            End If
        End If

        If oParent.alChildren.Count = 0 Then
            Return
        End If

        ' walk the list of children keys for the summary predecessor task
        '   and for each child key add the parent's predecessors to it
        For l = 0 To oParent.alChildren.Count - 1

            ' get the child key
            sChildKey = oParent.alChildren.Item(l)
            tChild1 = mhTasks(sChildKey)

            ' add the predecessor key of the parent to the predecessors of the child
            '  and anyway go down the predecessor children until a normal task is found
            If bEffectivePredecessors Then
                For sChildPred As Integer = 0 To oParent.alEffPreds.Count - 1
                    sPredKey = oParent.alEffPreds(sChildPred).sPredKey
                    lLag = oParent.alEffPreds(sChildPred).lLag
                    tChild1.AddPredecessor(sPredKey, lLag, True)
                Next
                ' keeping going down the predecessor children until a normal task is found
                SchedulingPushPredecessorDown(tChild1, bEffectivePredecessors)
            Else
                For sChildPred As Integer = 0 To oParent.alPreds.Count - 1
                    sPredKey = oParent.alPreds(sChildPred).sPredKey
                    lLag = oParent.alPreds(sChildPred).lLag
                    tChild1.AddPredecessor(sPredKey, lLag, False)
                Next
                ' keeping going down the predecessor children until a normal task is found
                SchedulingPushPredecessorDown(tChild1, bEffectivePredecessors)
            End If

        Next

    End Sub

    ''' <summary>
    ''' True only when the key is in mhTasks, which after a schedule-only load means the task is
    ''' schedulable. A Nothing key makes the Hashtable indexer throw, and the Catch turns that into
    ''' False.
    ''' </summary>
    Protected Function SchedulingIsValidTask(ByVal sKey As String) As Boolean

        Dim t As TaskMgr

        If mhTasks Is Nothing Then
            Return False
        End If

        If mhTasks.Count = 0 Then
            Return False
        End If

        Try
            t = mhTasks(sKey)

            If t Is Nothing Then
                Return False
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try


    End Function

#End Region

#Region " Move Task Methods "

    ''' <summary>
    ''' Reparents lMoveTaskKey relative to lTargetTaskKey and applies the two flags. It then
    ''' rechecks budget tracking, drops links that cross the moved subtree's boundary when the
    ''' parent changed, renumbers and saves. Returns False with ErrorString set on failure, and
    ''' every change stays in memory until SchedulingUpdateTasks.
    ''' </summary>
    Public Function MoveTask(ByVal lProjectKey As Long, ByVal lMoveTaskKey As Long, ByVal lTargetTaskKey As Long, ByVal iTrackBudget As Integer, ByVal iScheduleTask As Integer, Optional ByVal bFromTaskDetailPage As Boolean = False) As Boolean
        ErrorString = ""

        Dim dParentDisplayOrder As Double
        Dim dDisplayOrder As Double
        Dim dMaxChildOrder As Double
        Dim iTaskType As Integer
        Dim pMoveTask, pMoveTargetTask, pMoveTargetParentTask As TaskMgr
        Dim sMoveTaskKey As String = ""
        Dim sTargetTaskKey As String = ""
        Dim sTargetParentTaskKey As String = ""
        Dim sPrevParentTaskKey As String = ""
        Dim sNewParentTaskKey As String = ""

        sMoveTaskKey = lMoveTaskKey.ToString
        sTargetTaskKey = lTargetTaskKey.ToString
        ' Target 0 moves the task to the top level, placed first by display order 0.
        If sTargetTaskKey = "0" Then
            sTargetTaskKey = ""
        End If

        If mbDBInterfaceRequired Then
            LoadViews(lProjectKey)
            LoadTasks()
        End If
        If mhTasks.Count = 0 Then
            Return False
        End If

        LoadChildren()

        pMoveTask = mhTasks(sMoveTaskKey)
        If pMoveTask Is Nothing Then
            ErrorString = "The task to move could not be found"
            Return False
        End If

        ' get the prev parent task key
        '   in case we need to reset the display order
        sPrevParentTaskKey = pMoveTask.sParentKey

        ' find the task the task is being moved to, either a summary task (new parent) or task which will be at least the prev sibling
        '  to the move task in the same list

        If lTargetTaskKey = 0 Then
            sTargetParentTaskKey = ""
            dParentDisplayOrder = 0
        Else
            ' target parent may or may not be a summary task or parent (has no children)
            pMoveTargetTask = mhTasks(sTargetTaskKey)
            If pMoveTargetTask Is Nothing Then
                ErrorString = "The target task could not be found"
                Return False
            End If

            ' if the target task is a child of move task then we are trying to
            '   move a parent task to its child, this is not allowed
            If SchedulingFindTaskInChildren(sTargetTaskKey, sMoveTaskKey) Then
                ErrorString = "You cannot move a task to one of its subtasks"
                Return False
            End If

            ' get new parent key
            sNewParentTaskKey = pMoveTargetTask.sParentKey

            dDisplayOrder = pMoveTargetTask.dDisplayOrder
            iTaskType = pMoveTargetTask.iTaskType

            ' find the last child display order
            dMaxChildOrder = UIGetMaxChildDisplayOrder(sNewParentTaskKey)

            ' set display order for the move task
            If iTaskType = kSUMMARY_TASK Then

                ' new parent is move target task
                sTargetParentTaskKey = sTargetTaskKey
                ' Display order 1000 sorts after existing subtasks whose orders are below 1000,
                ' and 0 sorts before them. UISetProjectOrder renumbers afterwards.
                If bFromTaskDetailPage Then
                    ' dont know the actual last child number right now
                    dParentDisplayOrder = 1000
                Else
                    ' will order the task above the other children
                    dParentDisplayOrder = 0
                End If

            Else

                ' default is target task is new move task place in list of its sibblings, but just after it
                '  it will have the same parent as the move target task

                If bFromTaskDetailPage Or dDisplayOrder < dMaxChildOrder Then
                    ' A half step places the task right after the target: target 3 gives 3.5,
                    ' between 3 and 4, and renumbering makes it 4.
                    sTargetParentTaskKey = sNewParentTaskKey
                    dParentDisplayOrder = dDisplayOrder + 0.5
                Else

                    ' When the target is the last of its siblings, the task moves out one level
                    ' and lands just after the target's parent, under the grandparent.
                    If Len(sNewParentTaskKey) > 0 Then
                        pMoveTargetParentTask = mhTasks(sNewParentTaskKey)
                        If pMoveTargetParentTask Is Nothing Then
                            ErrorString = "The parent task of the target task could not be found"
                            Return False
                        End If

                        sTargetParentTaskKey = pMoveTargetParentTask.sParentKey
                        dParentDisplayOrder = pMoveTargetParentTask.dDisplayOrder + 0.5
                    Else
                        sTargetParentTaskKey = ""
                        dParentDisplayOrder = dDisplayOrder + 0.5
                    End If

                End If
            End If
        End If

        ' do as much of the work with local variables and if errors occur in the middle, nothing has been saved,
        '  so set the new parent key and display order
        pMoveTask.sParentKey = sTargetParentTaskKey
        ' Children lists are rebuilt at once so the budget checks below see the new outline.
        LoadChildren()
        pMoveTask.dDisplayOrder = dParentDisplayOrder

        ' if the move task is marked to schedule, then set all its parents to schedule it too
        pMoveTask.iScheduleTask = iScheduleTask
        If iScheduleTask = 1 Then
            UISetFlagUp(sMoveTaskKey, True, 1)
        End If

        ' CAN ONLY HAVE ONE TASK IN A PATH WHICH TRACKS THE BUDGET, OTHERWISE
        '  IT WILL BE AN EXPENSE TO BUDGET MISMATCH.
        If Not UISetTrackBudgetOK(sMoveTaskKey, iTrackBudget) Then
            Return False
        End If
        pMoveTask.iTrackBudget = iTrackBudget

        ' make sure all settings which are now changed for move target task's parent or grandparent are set before setting the project
        '  order
        UISetMoneyTasks()
        UISetBudgetTaskKeys()

        If sTargetParentTaskKey <> sPrevParentTaskKey Then
            ' check circular predecessor dependence: if the parent task was changed and the task had predecessors
            If Not CircDetectCircularPredecessorSafe(sMoveTaskKey) Then
                ErrorString = "This operation would create a circular predecessor relationship"
                Return False
            End If
        Else
            ' empty out circular preds if no change in parent took place
            msInvalidPreds = ""
        End If

        ' update child display order and child level
        UISetProjectOrder("", 0, 0)

        If mbDBInterfaceRequired Then
            ' remove any circular predecessors if they were created
            CircRemoveCircularPredecessors()
            ' MoveTaskIn below reloads from the database when mbDBInterfaceRequired is True, so
            ' the move must be saved first.
            SchedulingUpdateTasks(lProjectKey)
            If Len(ErrorString) > 0 Then Return False

        End If

        ' After renumbering, the task sits right after the tracking target. MoveTaskIn therefore
        ' finds the target as the sibling just above and makes it the new summary.
        If bFromTaskDetailPage And iTaskType = kTRACKING_TASK Then
            ' if this method is called from task detail page, push the task into the target task
            Return MoveTaskIn(lProjectKey, lMoveTaskKey)
        Else
            Return True

        End If

    End Function

    ''' <summary>
    ''' Returns the highest display order among the subtasks of sParentKey, or among top-level tasks
    ''' when the key is empty or "0"; 0 when there are none.
    ''' </summary>
    Private Function UIGetMaxChildDisplayOrder(ByVal sParentKey As String) As Double
        ' finds the highest child display order

        Dim dDisplayOrder As Double = 0
        Dim de As IDictionaryEnumerator
        Dim pTask, pChildTask1 As TaskMgr
        Dim sChildKey As String
        Dim l As Long

        If Len(sParentKey) = 0 Or sParentKey = "0" Then
            de = mhTasks.GetEnumerator
            Do While de.MoveNext
                pTask = de.Value
                If Len(pTask.sParentKey) = 0 Or pTask.sParentKey = "0" Then
                    If pTask.dDisplayOrder > dDisplayOrder Then
                        dDisplayOrder = pTask.dDisplayOrder
                    End If
                End If
            Loop

            Return dDisplayOrder
        End If

        pTask = mhTasks(sParentKey)
        If pTask Is Nothing Then
            Return dDisplayOrder
        End If

        If pTask.alChildren.Count = 0 Then
            Return dDisplayOrder
        End If

        For l = 0 To pTask.alChildren.Count - 1
            sChildKey = pTask.alChildren(l)
            pChildTask1 = mhTasks(sChildKey)
            If Not pChildTask1 Is Nothing Then
                If pChildTask1.dDisplayOrder > dDisplayOrder Then
                    dDisplayOrder = pChildTask1.dDisplayOrder
                End If
            End If
        Next
        Return dDisplayOrder

    End Function

    ''' <summary>
    ''' Indents a task under the sibling just above it, which becomes a summary with the task as its
    ''' last subtask. Sibling orders must be consecutive whole numbers, as UISetProjectOrder leaves
    ''' them, since the sibling is found by an exact match on order minus 1.
    ''' </summary>
    Public Function MoveTaskIn(ByVal lProjectKey As Long, ByVal lMoveTaskKey As Long) As Boolean

        ErrorString = ""

        Dim pMoveTask, pMovePrevTaskPrev, pMoveTaskNewParent As TaskMgr
        Dim sParentKey, sNewParentKey As String
        Dim l As Integer
        Dim dDisplayOrder As Double
        Dim de As IDictionaryEnumerator
        Dim sSib As String
        Dim bFound As Boolean
        Dim sMoveTaskKey As String

        sMoveTaskKey = lMoveTaskKey.ToString
        If mbDBInterfaceRequired Then
            LoadViews(lProjectKey)
            LoadTasks()
        End If
        If mhTasks.Count = 0 Then
            Return False
        End If

        LoadChildren()

        pMoveTask = mhTasks(sMoveTaskKey)
        If pMoveTask Is Nothing Then
            ErrorString = "The task to move could not be found"
            Return False
        End If

        dDisplayOrder = pMoveTask.dDisplayOrder

        ' Order 1 is the first in its list, so there is no sibling above it.
        If dDisplayOrder = 1 Then
            ErrorString = "This task cannot be pushed in, it is already " & _
                "the first one under a summary task"
            Return False
        End If

        sParentKey = pMoveTask.sParentKey

        If Len(sParentKey) > 0 Then
            pMoveTaskNewParent = mhTasks(sParentKey)
            If pMoveTaskNewParent Is Nothing Then
                ErrorString = "The parent task could not be found"
                Return False
            End If

            ' the new parent is the previous sibling, its display order = moved task's display order minus 1
            If pMoveTaskNewParent.alChildren.Count = 0 Then
                ' error situation - none found
                Return True
            End If

            ' we're going to find the new parent key for this, the child of the new parent
            For l = 0 To pMoveTaskNewParent.alChildren.Count - 1

                sSib = pMoveTaskNewParent.alChildren(l)
                pMovePrevTaskPrev = mhTasks(sSib)

                If Not pMovePrevTaskPrev Is Nothing Then
                    If pMovePrevTaskPrev.dDisplayOrder = dDisplayOrder - 1 Then
                        ' make the new parent the task by the parent key of this sibling
                        bFound = True
                        Exit For
                    End If
                End If

            Next

        Else

            ' if the task is a top level task then look through all top level tasks
            '   to find the sibling which is next to move target and push it in
            de = mhTasks.GetEnumerator
            Do While de.MoveNext

                pMoveTaskNewParent = de.Value
                If Len(pMoveTaskNewParent.sParentKey) = 0 Then
                    sSib = pMoveTaskNewParent.sKey
                    pMovePrevTaskPrev = mhTasks(sSib)

                    If Not pMovePrevTaskPrev Is Nothing Then
                        If pMovePrevTaskPrev.dDisplayOrder = dDisplayOrder - 1 Then
                            ' make the new parent the task by the parent key of this sibling
                            bFound = True
                            Exit Do
                        End If
                    End If
                End If

            Loop

        End If

        If Not bFound Then
            ErrorString = "The new parent task could not be found"
            Return False
        End If

        ' if sib is found, we push the task into it as the last child

        pMovePrevTaskPrev.iTaskType = 1
        pMovePrevTaskPrev.bParent = True
        sNewParentKey = sSib

        pMoveTask.sParentKey = sNewParentKey
        ' 1000 sorts after the new parent's existing subtasks while their orders stay below 1000.
        pMoveTask.dDisplayOrder = 1000

        ' make sure children are loaded correctly
        LoadChildren()

        ' if the move task is marked to schedule, then set all its parents to schedule it too
        If pMoveTask.iScheduleTask = 1 Then
            UISetFlagUp(sMoveTaskKey, True, 1)
        End If

        ' CAN ONLY HAVE ONE TASK IN A PATH WHICH TRACKS THE BUDGET, OTHERWISE
        '  IT WILL BE AN EXPENSE TO BUDGET MISMATCH.
        If Not UISetTrackBudgetOK(sMoveTaskKey, pMoveTask.iTrackBudget) Then
            Return False
        End If

        ' make sure all settings which are now changed for move target task's parent or grandparent are set before setting the project
        '  order
        UISetMoneyTasks()
        UISetBudgetTaskKeys()

        ' check circular predecessor dependence
        If Not CircDetectCircularPredecessorSafe(sMoveTaskKey) Then
            ErrorString = "This operation would create a circular predecessor relationship"
            Return False
        End If

        ' update child display order and child level
        UISetProjectOrder("", 0, 0)

        ' remove any circular predecessors if they were created
        If mbDBInterfaceRequired Then
            CircRemoveCircularPredecessors()
            SchedulingUpdateTasks(lProjectKey)
            If Len(ErrorString) > 0 Then Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Outdents a task one level: it moves under its grandparent, right after its old parent, and
    ''' the siblings listed below it at the old level become its subtasks. This method always loads
    ''' from and saves to the database.
    ''' </summary>
    Public Function MoveTaskOut(ByVal lProjectKey As Long, ByVal lMoveTaskKey As Long) As Boolean

        ErrorString = ""

        Dim pMoveTask, pMovePrevParentTask, pMoveTaskNewParent, _
            pMoveSubTaskLevel1, pMoveSubTask As TaskMgr
        Dim sMoveTaskKey As String = ""
        Dim sParentTaskKey As String = ""
        Dim sNewParentTaskKey As String = ""
        Dim iTaskLevel As Integer
        Dim l As Integer
        Dim de As IDictionaryEnumerator
        Dim dDisplayOrder As Double
        Dim dParentDisplayOrder As Double
        Dim sSubTaskKey As String
        Dim bMoveTasksSelf As Boolean
        Dim iTaskType As Integer

        sMoveTaskKey = lMoveTaskKey.ToString
        LoadViews(lProjectKey)
        LoadTasks()
        If mhTasks.Count = 0 Then
            Return False
        End If

        LoadChildren()

        pMoveTask = mhTasks(sMoveTaskKey)
        If pMoveTask Is Nothing Then
            ErrorString = "The task to move could not be found"
            Return False
        End If

        iTaskLevel = pMoveTask.iTaskLevel
        iTaskType = pMoveTask.iTaskType

        sParentTaskKey = pMoveTask.sParentKey
        dDisplayOrder = pMoveTask.dDisplayOrder

        ' Level 0 is the top of the outline.
        If iTaskLevel = 0 Then
            ErrorString = "This task cannot be pushed out, it is already " & _
                "on the lowest level"
            Return False
        End If

        pMovePrevParentTask = mhTasks(sParentTaskKey)
        If pMovePrevParentTask Is Nothing Then
            ErrorString = "The parent of this task could not be found"
            Return False
        End If

        ' set the display order of move task to be previous parent task order plus 1/2
        dParentDisplayOrder = pMovePrevParentTask.dDisplayOrder + 0.5

        ' ########################################################################################################
        ' the move task gets the parent of its previous parent task
        ' all the tasks at that level which come after the previous parent task are pushed down +1000
        ' ########################################################################################################
        sNewParentTaskKey = pMovePrevParentTask.sParentKey
        If Len(sNewParentTaskKey) > 0 Then

            ' make all tasks at the same level, with the same parent task, which come after move prev parent task, +1000
            pMoveTaskNewParent = mhTasks(sNewParentTaskKey)
            If pMoveTaskNewParent Is Nothing Then
                ErrorString = "The grand parent of this task could not be found"
                Return False
            End If

            For l = 0 To pMoveTaskNewParent.alChildren.Count - 1

                sSubTaskKey = pMoveTaskNewParent.alChildren(l)
                pMoveSubTask = mhTasks(sSubTaskKey)
                ' if it is after the move previous parent task display order then push it down
                If Not pMoveSubTask Is Nothing Then
                    ' Later siblings move down by 1000 so they stay after the task's half-step
                    ' slot. E.g. grandparent subtasks 1, 2 (old parent) and 3: 3 becomes 1003, the
                    ' task takes 2.5, and renumbering gives 1, 2, 3 (task), 4.
                    If pMoveSubTask.dDisplayOrder > dParentDisplayOrder Then
                        ' popping the task down
                        pMoveSubTask.dDisplayOrder = pMoveSubTask.dDisplayOrder + 1000
                    End If
                End If

            Next

        Else

            ' do the same for all top level tasks
            de = mhTasks.GetEnumerator
            Do While de.MoveNext

                pMoveSubTaskLevel1 = de.Value
                If Len(pMoveSubTaskLevel1.sParentKey) = 0 Then
                    sSubTaskKey = pMoveSubTaskLevel1.sKey
                    pMoveSubTask = mhTasks(sSubTaskKey)
                    If Not pMoveSubTask Is Nothing Then
                        ' if task display above parent task of move task, does not change
                        If pMoveSubTask.dDisplayOrder > dParentDisplayOrder Then
                            ' popping the task down
                            pMoveSubTask.dDisplayOrder = pMoveSubTask.dDisplayOrder + 1000
                        End If
                    End If
                End If

            Loop

        End If

        ' get the current parent key
        sParentTaskKey = pMoveTask.sParentKey

        ' set the parent task key for all sibling tasks which come after the move task to the move task
        If Len(sParentTaskKey) > 0 Then

            pMovePrevParentTask = mhTasks(sParentTaskKey)
            If pMovePrevParentTask Is Nothing Then
                ErrorString = "The parent task could not be found"
                Return False
            End If

            If pMovePrevParentTask.alChildren.Count = 0 Then
                ' error situation - none found
                Return True
            End If

            For l = 0 To pMovePrevParentTask.alChildren.Count - 1

                sSubTaskKey = pMovePrevParentTask.alChildren(l)
                pMoveSubTask = mhTasks(sSubTaskKey)
                ' if it is after the move task then it becomes a child of the move task
                If Not pMoveSubTask Is Nothing Then
                    ' Siblings after the task are re-parented to it so the outline keeps its
                    ' shape.
                    If pMoveSubTask.dDisplayOrder > dDisplayOrder Then
                        pMoveSubTask.sParentKey = sMoveTaskKey
                        bMoveTasksSelf = True
                    End If
                End If

            Next

        Else

            de = mhTasks.GetEnumerator
            Do While de.MoveNext

                pMoveSubTaskLevel1 = de.Value
                If Len(pMoveSubTaskLevel1.sParentKey) = 0 Then
                    sSubTaskKey = pMoveSubTaskLevel1.sKey
                    pMoveSubTask = mhTasks(sSubTaskKey)
                    If Not pMoveSubTask Is Nothing Then
                        ' if it is after the move task then it becomes a child of the move task
                        If pMoveSubTask.dDisplayOrder > dDisplayOrder Then
                            pMoveSubTask.sParentKey = sMoveTaskKey
                            bMoveTasksSelf = True
                        End If
                    End If
                End If

            Loop
        End If

        ' set new parent key
        pMoveTask.sParentKey = sNewParentTaskKey

        ' reset the movetask display order
        pMoveTask.dDisplayOrder = dParentDisplayOrder

        ' reset the prev parent as a tracking task if it only has one child
        If pMovePrevParentTask.alChildren.Count = 1 Then
            pMovePrevParentTask.iTaskType = 2
            pMovePrevParentTask.bParent = False
        End If

        ' reset move task as a parent task if it will have a set of children
        If bMoveTasksSelf Then
            pMoveTask.iTaskType = 1
            pMoveTask.bParent = True
        End If

        ' make sure children are loaded correctly
        LoadChildren()

        ' if the move task is marked to schedule, then set all its parents to schedule it too
        If pMoveTask.iScheduleTask = 1 Then
            UISetFlagUp(sMoveTaskKey, True, 1)
        End If

        ' CAN ONLY HAVE ONE TASK IN A PATH WHICH TRACKS THE BUDGET, OTHERWISE
        '  IT WILL BE AN EXPENSE TO BUDGET MISMATCH.
        If Not UISetTrackBudgetOK(sMoveTaskKey, pMoveTask.iTrackBudget) Then
            Return False
        End If
        ' make sure all settings which are now changed for move target task's parent or grandparent are set before setting the project
        '  order
        UISetMoneyTasks()
        UISetBudgetTaskKeys()

        ' check circular predecessor dependence
        If Not CircDetectCircularPredecessorSafe(sMoveTaskKey) Then
            ErrorString = "This operation would create a circular predecessor relationship"
            Return False
        End If

        ' update child display order and child level
        UISetProjectOrder("", 0, 0)

        ' remove any circular predecessors if they were created
        CircRemoveCircularPredecessors()
        SchedulingUpdateTasks(lProjectKey)
        If Len(ErrorString) > 0 Then Return False

        Return True

    End Function
#End Region

#Region " Set Move Task Properties "

    ''' <summary>
    ''' Detail-page form of MoveTask. A summary target receives the task as its last subtask, and a
    ''' tracking target becomes a summary with the task under it.
    ''' </summary>
    Public Function SetSummaryTask(ByVal lProjectKey As Long, ByVal lMoveTaskKey As Long, ByVal lTargetTaskKey As Long, ByVal iTrackBudget As Integer, ByVal iScheduleTask As Integer) As Boolean
        ErrorString = ""

        Return MoveTask(lProjectKey, lMoveTaskKey, lTargetTaskKey, iTrackBudget, iScheduleTask, True)

    End Function

    ''' <summary>
    ''' Sets the track-budget and schedule flags on one task and saves. Returns True without change
    ''' when the project has no tasks.
    ''' </summary>
    Public Function SetTrackBudget(ByVal lProjectKey As Long, ByVal lTaskKey As Long, ByVal iTrackBudget As Integer, ByVal iScheduleTask As Integer) As Boolean
        ErrorString = ""

        If mbDBInterfaceRequired Then
            LoadViews(lProjectKey)
            LoadTasks()
        End If
        If mhTasks.Count = 0 Then
            Return True
        End If
        LoadChildren()
        Dim tm As TaskMgr = mhTasks(lTaskKey.ToString)
        If tm Is Nothing Then
            ErrorString = "This task could not be found"
            Return False
        End If

        ' GALTEVIO-725: when the flag is set on a task without an id, an id is generated for it
        If iTrackBudget = 1 And tm.sTaskID.Length = 0 Then
            Dim TaskID As String = buildTaskID(tm)
            d.RemoveParameters(False)
            ' Update the records
            d.ExecNonQuery(CommandType.Text, "Update tTask Set TaskID = '" & TaskID & "' Where TaskKey = " & lTaskKey, False)
        End If
        ' make sure track budget settings are OK
        If Not UISetTrackBudgetOK(lTaskKey.ToString, iTrackBudget) Then
            Return False
        End If
        tm.iTrackBudget = iTrackBudget
        UISetMoneyTasks()
        UISetBudgetTaskKeys()

        tm.iScheduleTask = iScheduleTask
        ' if the task is marked to schedule, then set all its parents to schedule it too
        If iScheduleTask = 1 Then
            UISetFlagUp(lTaskKey.ToString, True, 1)
        End If

        If mbDBInterfaceRequired Then
            SchedulingUpdateTasks(lProjectKey)
        End If
        If Len(ErrorString) > 0 Then Return False

        Return True

    End Function

    ''' <summary>
    ''' Joins display orders from the top of the outline down: a task at order 3 under a summary at
    ''' 2 under a top-level summary at 1 gives "1.2.3". A parent key missing from mhTasks ends the
    ''' chain there.
    ''' </summary>
    Private Function buildTaskID(ByVal tsk As TaskMgr) As String
        If tsk.sParentKey.Length > 0 Then
            Dim t As TaskMgr = mhTasks(tsk.sParentKey)
            If Not t Is Nothing Then
                Return buildTaskID(t) + "." + tsk.dDisplayOrder.ToString
            Else
                Return tsk.dDisplayOrder.ToString
            End If
        Else
            Return tsk.dDisplayOrder.ToString
        End If
    End Function

    Public Function SetScheduleTask(ByVal lProjectKey As Long, ByVal lTaskKey As Long, ByVal iScheduleTask As Integer) As Boolean
        ErrorString = ""

        If mbDBInterfaceRequired Then
            LoadViews(lProjectKey)
            LoadTasks()
        End If
        If mhTasks.Count = 0 Then
            Return True
        End If

        LoadChildren()
        Dim tm As TaskMgr = mhTasks(lTaskKey.ToString)
        If tm Is Nothing Then
            ErrorString = "This task could not be found"
            Return False
        End If


        tm.iScheduleTask = iScheduleTask
        ' if the task is marked to schedule, then set all its parents to schedule it too
        If iScheduleTask = 1 Then
            UISetFlagUp(lTaskKey.ToString, True, 1)
        End If

        If mbDBInterfaceRequired Then
            SchedulingUpdateTasks(lProjectKey)
        End If
        If Len(ErrorString) > 0 Then Return False

        Return True


    End Function

    ''' <summary>
    ''' Renumbers display order, project order and level across the whole outline, then saves.
    ''' </summary>
    Public Sub SetTaskOrder(ByVal lProjectKey As Long)

        LoadViews(lProjectKey)
        LoadTasks()
        If mhTasks.Count = 0 Then
            Return
        End If

        LoadChildren()
        UISetProjectOrder("", 0, 0)
        SchedulingUpdateTasks(lProjectKey)

    End Sub

    ''' <summary>
    ''' Recomputes budget task keys, renumbers and saves.
    ''' </summary>
    Public Sub SetBudgetTaskKeys(ByVal lProjectKey As Long)

        LoadViews(lProjectKey)
        LoadTasks()
        If mhTasks.Count = 0 Then
            Return
        End If

        LoadChildren()
        UISetBudgetTaskKeys()
        UISetProjectOrder("", 0, 0)
        SchedulingUpdateTasks(lProjectKey)

    End Sub

#End Region

#Region " Set Move Task Properties Util Methods "

    ''' <summary>
    ''' The result depends on ErrorString, so it must be empty on entry; the public callers clear it
    ''' first. Turning tracking on fails when an ancestor or a subtask already tracks; if both do,
    ''' the subtask message is the one kept. Turning it off asks sptTaskCheckResetTrackBudget, whose
    ''' negative return codes name what is already tied to the task. Otherwise it fails only when
    ''' both an ancestor and a subtask track.
    ''' </summary>
    Protected Function UISetTrackBudgetOK(ByVal sTaskKey As String, ByVal iTrackBudget As Integer) As Boolean

        Dim lTaskKey As Long = CLng(sTaskKey)
        Dim lReturnValue As Long

        If iTrackBudget = 1 Then
            If UIFindTrackBudgetInParents(sTaskKey) Then
                ErrorString = "There is already a parent task which tracks expenses"
            End If
            If UIFindTrackBudgetInChildren(sTaskKey) Then
                ErrorString = "There is already a subtask which tracks expenses"
            End If

            ' CAN ONLY HAVE ONE TASK IN A PATH WHICH TRACKS THE BUDGET, OTHERWISE
            '  IT WILL BE AN EXPENSE TO BUDGET MISMATCH.
        Else

            d.RemoveParameters(False)
            d.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(lTaskKey), 0, 0)
            d.ExecNonQuery("sptTaskCheckResetTrackBudget")
            lReturnValue = d.ReturnValue
            If lReturnValue < 0 Then
                Select Case lReturnValue
                    Case -1
                        ErrorString = "This task id already exists on this project"
                    Case -2
                        ErrorString = "You must track budgets on this task because time entries have already been tied to this task"
                    Case -3
                        ErrorString = "You must track budgets on this task because expense reports have already been tied to this task"
                    Case -4
                        ErrorString = "You must track budgets on this task because misc cost entries have already been tied to this task"
                    Case -5
                        ErrorString = "You must track budgets on this task because vendor invoices have already been tied to this task"
                    Case -6
                        ErrorString = "You must track budgets on this task because purchase orders have already been tied to this task"
                    Case -7
                        ErrorString = "You must track budgets on this task because quotes have already been tied to this task"
                    Case -8
                        ErrorString = "You must track budgets on this task because change orders have already been tied to this task"
                    Case -9
                        ErrorString = "You must track budgets on this task because estimates/COs have already been tied to this task"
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

        End If

        Return True

    End Function

    ''' <summary>
    ''' Walks up the outline and returns True as soon as an ancestor tracks the budget.
    ''' </summary>
    Protected Function UIFindTrackBudgetInParents(ByVal sTaskKey As String) As Boolean

        Dim pTask As TaskMgr
        Dim sParentTaskKey As String

        ' find the parent task key
        pTask = mhTasks(sTaskKey)
        If pTask Is Nothing Then
            Return False
        End If
        sParentTaskKey = pTask.sParentKey

        If Len(sParentTaskKey) = 0 Then
            Return False
        End If

        pTask = mhTasks(sParentTaskKey)

        If pTask Is Nothing Then
            Return False

        End If

        ' if parent task tracks money, we have an error
        If pTask.iTrackBudget = 1 Then
            Return True

        End If

        ' otherwise keep checking
        If UIFindTrackBudgetInParents(sParentTaskKey) Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Depth-first over all subtasks. The children come from LoadChildren, so each lookup resolves.
    ''' </summary>
    Protected Function UIFindTrackBudgetInChildren(ByVal sTaskKey As String) As Boolean

        Dim lChild As Long
        Dim pTask, pChildTask As TaskMgr
        Dim sChildTaskKey As String

        pTask = mhTasks(sTaskKey)
        If pTask Is Nothing Then
            Return False
        End If

        For lChild = 0 To pTask.alChildren.Count - 1
            sChildTaskKey = pTask.alChildren.Item(lChild)
            pChildTask = mhTasks(sChildTaskKey)

            ' if child task tracks money, we have an error
            If pChildTask.iTrackBudget = 1 Then
                Return True

            End If

            ' otherwise keep checking
            If UIFindTrackBudgetInChildren(sChildTaskKey) Then
                Return True

            End If

        Next

        Return False

    End Function

    ' sets the imoneytask settings for all moneytasks and parents in path
    Protected Sub UISetMoneyTasks()

        ' Money flags are rebuilt from scratch: every tracking task and all its ancestors get 1,
        ' so a task that stopped tracking no longer marks its ancestors.
        Dim de As IDictionaryEnumerator
        Dim pTask As TaskMgr

        If mhTasks.Count = 0 Then
            Return
        End If

        de = mhTasks.GetEnumerator
        Do While de.MoveNext
            pTask = de.Value
            pTask.iMoneyTask = 0
        Loop

        de = mhTasks.GetEnumerator
        Do While de.MoveNext
            pTask = de.Value
            If pTask.iTrackBudget = 1 Then
                pTask.iMoneyTask = 1
                UISetFlagUp(pTask.sParentKey, False, 1)
            End If
        Loop

    End Sub

    ' this will be called for both schedule task and money task
    Protected Sub UISetFlagUp(ByVal sTaskKey As String, ByVal bIsSchedule As Boolean, ByVal iValue As Integer)

        ' Sets the flag on the task and every ancestor, stopping at an empty key or a key not in
        ' mhTasks.
        Dim pTask As TaskMgr

        If Len(sTaskKey) = 0 Then
            Return
        End If

        pTask = mhTasks(sTaskKey)
        If pTask Is Nothing Then
            Return
        End If

        If bIsSchedule Then
            pTask.iScheduleTask = iValue
        Else
            pTask.iMoneyTask = iValue
        End If
        ' FIND PARENT TASK
        UISetFlagUp(pTask.sParentKey, bIsSchedule, iValue)

    End Sub

    ' sets the budget task key for all tasks tracking the budget and their children
    Protected Sub UISetBudgetTaskKeys()

        ' Every tracking task and all its descendants get that task's key. With one tracking task
        ' per path, each task receives a single key; otherwise the last tracking task visited in
        ' Hashtable order wins.
        Dim de As IDictionaryEnumerator
        Dim pTask As TaskMgr

        If mhTasks.Count = 0 Then
            Return
        End If

        de = mhTasks.GetEnumerator
        Do While de.MoveNext
            pTask = de.Value

            pTask.sBudgetTaskKey = ""

        Loop

        de = mhTasks.GetEnumerator
        Do While de.MoveNext
            pTask = de.Value
            If pTask.iTrackBudget = 1 Then
                pTask.sBudgetTaskKey = pTask.sKey
                UISetBudgetTaskKeyDown(pTask.sKey, pTask.sKey)

            End If

        Loop

    End Sub

    ' sets the budget task key for all children of a task
    Protected Sub UISetBudgetTaskKeyDown(ByVal sTaskKey As String, ByVal sBudgetTaskKey As String)

        Dim lChild As Long
        Dim pTask, pChildTask As TaskMgr
        Dim sChildTaskKey As String

        If Len(sTaskKey) = 0 Then
            Return
        End If

        pTask = mhTasks(sTaskKey)
        If pTask Is Nothing Then
            Return
        End If

        ' LoadChildren fills children only for tasks with bParent set.
        If pTask.bParent = False Then
            Return
        End If

        ' if no children exist, do nothing
        If pTask.alChildren.Count = 0 Then
            Return
        End If

        For lChild = 0 To pTask.alChildren.Count - 1
            sChildTaskKey = pTask.alChildren.Item(lChild)
            pChildTask = mhTasks(sChildTaskKey)
            pChildTask.sBudgetTaskKey = sBudgetTaskKey
            UISetBudgetTaskKeyDown(sChildTaskKey, sBudgetTaskKey)
        Next

    End Sub

    ''' <summary>
    ''' Renumbers the outline depth-first from sParentTaskKey: display order 1..n within each
    ''' sibling list after sorting by current order, project order as a running count in outline
    ''' order, level as depth, and task type 1 or 2 by whether children are listed. E.g. A with
    ''' subtasks A1 and A2, then B: project orders 1, 2, 3, 4; display orders A 1, A1 1, A2 2, B 2;
    ''' levels 0, 1, 1, 0. Returns the last project order used.
    ''' </summary>
    Protected Function UISetProjectOrder(ByVal sParentTaskKey As String, ByVal iProjectOrder As Integer, ByVal iTaskLevel As Integer) As Integer

        Dim alTasks As New ArrayList
        Dim de As IDictionaryEnumerator
        Dim i As Integer
        Dim lTask2 As Integer

        Dim pChildTask1, pChildTask2 As TaskMgr

        Dim oCompare As New TaskCompareClass
        Dim sChildTask1 As String
        Dim sKey As String
        Dim lChild1 As Integer

        If Len(sParentTaskKey) = 0 Then

            de = mhTasks.GetEnumerator
            Do While de.MoveNext

                pChildTask1 = de.Value
                If Len(pChildTask1.sParentKey) = 0 Then
                    sKey = pChildTask1.sKey
                    pChildTask2 = mhTasks(sKey)
                    alTasks.Add(pChildTask2)
                End If

            Loop

        Else
            pChildTask1 = mhTasks(sParentTaskKey)
            If pChildTask1 Is Nothing Then
                Return iProjectOrder
            End If

            If pChildTask1.alChildren.Count = 0 Then
                pChildTask1.iTaskType = 2  ' make sure this is still a subtask
                Return iProjectOrder
            End If

            pChildTask1.iTaskType = 1   ' make sure this is parent

            For lChild1 = 0 To pChildTask1.alChildren.Count - 1
                sChildTask1 = pChildTask1.alChildren.Item(lChild1)
                pChildTask2 = mhTasks(sChildTask1)
                alTasks.Add(pChildTask2)
            Next

        End If

        ' ArrayList.Sort is not stable, so tasks with equal display orders may come out in either
        ' order.
        alTasks.Sort(oCompare)
        i = 0

        For lTask2 = 0 To alTasks.Count - 1
            i = i + 1
            iProjectOrder = iProjectOrder + 1

            sKey = alTasks(lTask2).sKey
            pChildTask2 = mhTasks(sKey)
            pChildTask2.iTaskLevel = iTaskLevel
            pChildTask2.dDisplayOrder = i
            pChildTask2.iProjectOrder = iProjectOrder

            iProjectOrder = UISetProjectOrder(sKey, iProjectOrder, _
                iTaskLevel + 1)
        Next

        Return iProjectOrder

    End Function

#End Region

#Region " Load Values Methods "

    ''' <summary>
    ''' Loads only schedulable tasks, then their children, then their predecessor links in the given
    ''' direction.
    ''' </summary>
    Protected Sub LoadTasksComplete(ByVal lProjectKey As Long, ByVal iScheduleDirection As Integer)

        LoadViews(lProjectKey)
        LoadTasks(True)
        LoadChildren()
        LoadPredecessors(iScheduleDirection)

    End Sub

    Protected Sub LoadViews(ByVal lProjectKey As Long)

        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", lProjectKey, 0, 0)
        mdvTasks = d.ExecuteDataView("spScheduleGetTasks")

        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", lProjectKey, 0, 0)
        mdvPreds = d.ExecuteDataView("sptTaskGetProjectPredecessorList")

    End Sub

    ''' <summary>
    ''' Rebuilds mhTasks from mdvTasks. Hashtable.Add throws on a repeated TaskKey, so the view must
    ''' list each task once.
    ''' </summary>
    Protected Sub LoadTasks(Optional ByVal bScheduleOnly As Boolean = False)
        ' loads task records
        ' used for both project scheduling and rollup process

        Dim drv As DataRowView
        Dim oTask As TaskMgr
        Dim p As TaskMgr

        ' clear the task object
        mhTasks.Clear()

        For Each drv In mdvTasks

            oTask = New TaskMgr
            p = oTask

            ' planned values used for both scheduling and rollup, actual values used for scheduling only
            p.iTaskType = u.OverrideNull(drv("TaskType"), 0)
            p.sKey = u.OverrideNull(drv("TaskKey"), "")
            p.lTaskKey = u.OverrideNull(drv("TaskKey"), 0)
            ' A task with subtasks in the database is a summary, whatever its stored type.
            If u.OverrideNull(drv("SubtaskCount"), 0) > 0 Then
                p.bParent = True
                p.iTaskType = 1
            End If
            ' Top-level tasks keep the default parent key. Len returns 0 for both Nothing and "",
            ' which the Len checks elsewhere rely on.
            If u.OverrideNull(drv("SummaryTaskKey"), 0) > 0 Then
                p.sParentKey = u.OverrideNull(drv("SummaryTaskKey"), "")

            End If
            p.sTaskName = u.OverrideNull(drv("TaskName"))
            p.sTaskID = u.OverrideNull(drv("TaskID"))
            p.iTaskConstraint = u.OverrideNull(drv("TaskConstraint"), 0)
            p.iConstraintDayOfTheWeek = u.OverrideNull(drv("ConstraintDayOfTheWeek"), 0)
            p.lDuration = u.OverrideNull(drv("Duration"), 0)
            If Len(u.OverrideNull(drv("ConstraintDate"), "")) > 0 Then
                p.sConstraintDate = u.OverrideNull(drv("ConstraintDate"), Now.ToShortDateString)
            End If
            If Len(u.OverrideNull(drv("ActStart"), "")) > 0 Then
                p.sActStart = u.OverrideNull(drv("ActStart"), Now.ToShortDateString)
            End If
            If Len(u.OverrideNull(drv("ActComplete"), "")) > 0 Then
                p.sActComplete = u.OverrideNull(drv("ActComplete"), Now.ToShortDateString)
            End If
            If Len(u.OverrideNull(drv("EventStart"), "")) > 0 Then
                p.sEventStart = u.OverrideNull(drv("EventStart"), "")
            End If
            If Len(u.OverrideNull(drv("EventEnd"), "")) > 0 Then
                p.sEventEnd = u.OverrideNull(drv("EventEnd"), "")
            End If
            p.bWorkAnyDay = u.DBBool(u.OverrideNull(drv("WorkAnyDay"), 0))
            p.bExcludeFromStatus = u.DBBool(u.OverrideNull(drv("ExcludeFromStatus"), 0))
            p.iPercComp = u.OverrideNull(drv("PercComp"), 0)
            p.bPercCompSeparate = u.DBBool(u.OverrideNull(drv("PercCompSeparate"), 0))
            p.iScheduleTask = u.OverrideNull(drv("ScheduleTask"), 0)
            p.iMoneyTask = u.OverrideNull(drv("MoneyTask"), 0)
            p.iTrackBudget = u.OverrideNull(drv("TrackBudget"), 0)
            p.iProjectOrder = u.OverrideNull(drv("ProjectOrder"), 0)
            p.dDisplayOrder = u.OverrideNull(drv("DisplayOrder"), 0)
            p.iTaskLevel = u.OverrideNull(drv("TaskLevel"), 0)
            If Len(u.OverrideNull(drv("PlanStart"), "")) > 0 Then
                p.sPlanStart = u.OverrideNull(drv("PlanStart"), Now.ToShortDateString)
            End If
            If Len(u.OverrideNull(drv("PlanComplete"), "")) > 0 Then
                p.sPlanComplete = u.OverrideNull(drv("PlanComplete"), Now.ToShortDateString)
            End If
            If u.OverrideNull(drv("BudgetTaskKey"), 0) > 0 Then
                p.sBudgetTaskKey = u.OverrideNull(drv("BudgetTaskKey"), "")
            End If

            p.bPredecessorsComplete = u.DBBool(u.OverrideNull(drv("PredecessorsComplete"), 0))

            p = Nothing

            ' when scheduling, only schedulable tasks are kept
            If bScheduleOnly Then
                If oTask.iScheduleTask = 1 Then
                    mhTasks.Add(oTask.sKey, oTask)
                End If
            Else
                mhTasks.Add(oTask.sKey, oTask)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Rebuilds alChildren for every task from sParentKey, so it must run again after any parent
    ''' change. Only tasks with bParent set get children, which means a new summary needs bParent
    ''' set before this runs. The cost grows with the square of the task count.
    ''' </summary>
    Protected Sub LoadChildren()
        ' add child keys to parents

        Dim t As TaskMgr
        Dim de1, de2 As IDictionaryEnumerator
        Dim sParentKey As String
        ' Inside this method u is a TaskMgr and hides the Utilities field.
        Dim u As TaskMgr

        If mhTasks.Count = 0 Then
            Return
        End If

        de1 = mhTasks.GetEnumerator
        Do While de1.MoveNext
            u = de1.Value
            ' clear out
            u.alChildren.Clear()
        Loop

        de1 = mhTasks.GetEnumerator
        Do While de1.MoveNext

            ' we want to look for the parent keys being put in the task
            t = de1.Value
            If t.bParent Then
                sParentKey = t.sKey
                de2 = mhTasks.GetEnumerator
                Do While de2.MoveNext
                    u = de2.Value

                    ' here only matching the subtask to its parent
                    If u.sParentKey = sParentKey Then

                        t.alChildren.Add(u.sKey)

                    End If
                Loop
            End If
        Loop

    End Sub

    Protected Sub LoadPredecessors(ByVal iScheduleDirection As Integer)
        ' add predecessors to tasks

        Dim t As TaskMgr
        Dim drv As DataRowView
        Dim sTaskKey As String
        Dim sPredecessorKey As String
        Dim bIsValidTask As Boolean
        Dim bIsValidPredecessor As Boolean

        If mhTasks.Count = 0 Then
            Return
        End If

        If mdvPreds.Count = 0 Then
            Return
        End If

        For Each drv In mdvPreds

            ' get the pred and succ keys
            sTaskKey = u.OverrideNull(drv("TaskKey"), "")
            sPredecessorKey = u.OverrideNull(drv("PredecessorKey"), "")

            ' find the task with the successor key
            '   add the predecessor key to its predecessor collection
            t = mhTasks(sTaskKey)
            bIsValidTask = Not t Is Nothing
            If bIsValidTask Then
                ' check to make sure its also scheduled before adding to the predecessor list
                If SchedulingIsValidTask(sPredecessorKey) Then
                    ' Effective predecessors always keep the real direction, whatever the schedule
                    ' direction, and only name tasks present in mhTasks.
                    t.AddPredecessor(sPredecessorKey, u.OverrideNull(drv("Lag"), 0), True)

                End If

                If iScheduleDirection = kFROM_PROJECT_START Then
                    ' only add predecessors which are scheduled
                    bIsValidPredecessor = SchedulingIsValidTask(sPredecessorKey)
                    If bIsValidPredecessor Then
                        t.AddPredecessor(sPredecessorKey, u.OverrideNull(drv("Lag"), 0), False)
                    End If

                Else
                    ' from successor to predecessor, the successor is added to the predecessor task
                    t = mhTasks(sPredecessorKey)
                    bIsValidPredecessor = Not t Is Nothing
                    If bIsValidPredecessor Then
                        t.AddPredecessor(sTaskKey, u.OverrideNull(drv("Lag"), 0), False)
                    End If
                End If
            End If

        Next

    End Sub

    ''' <summary>
    ''' Loads project dates, schedule direction and working days, then the company's scheduling
    ''' preferences, and optionally a DayMgr set to them. Returns False when either row is missing.
    ''' </summary>
    Protected Function LoadProjectCompanyInfo(ByVal lProjectKey As Long, ByVal bLoadDayMgr As Boolean) As Boolean

        Dim drv As DataRow
        Dim lCompanyKey As Long
        Dim l As Long

        ' get scheduling direcion and company key to calc idle days from scheduling
        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", lProjectKey, 0, 0)
        drv = d.ExecuteDataRow("sptProjectGet")
        If drv Is Nothing Then
            Return False
        End If
        lCompanyKey = u.OverrideNull(drv("CompanyKey"), 0)
        msProjectStartDate = u.OverrideNull(drv("StartDate"), "")
        msProjectCompleteDate = u.OverrideNull(drv("CompleteDate"), "")
        miScheduleDirection = u.OverrideNull(drv("ScheduleDirection"), kFROM_PROJECT_START)
        ' A missing anchor date for the chosen direction defaults to today.
        If miScheduleDirection = kFROM_PROJECT_START And Len(msProjectStartDate) = 0 Then
            msProjectStartDate = Now.ToShortDateString
        End If
        If miScheduleDirection = kFROM_PROJECT_END And Len(msProjectCompleteDate) = 0 Then
            msProjectCompleteDate = Now.ToShortDateString
        End If

        mlCompanyKey = lCompanyKey
        mlProjectKey = lProjectKey
        ' Index 0 is unused; 1 to 7 are Sunday to Saturday, the same numbering as the constraint
        ' day of the week.
        mabProjectWorkDay(0) = True
        mabProjectWorkDay(1) = u.DBBool(drv("WorkSun"))
        mabProjectWorkDay(2) = u.DBBool(drv("WorkMon"))
        mabProjectWorkDay(3) = u.DBBool(drv("WorkTue"))
        mabProjectWorkDay(4) = u.DBBool(drv("WorkWed"))
        mabProjectWorkDay(5) = u.DBBool(drv("WorkThur"))
        mabProjectWorkDay(6) = u.DBBool(drv("WorkFri"))
        mabProjectWorkDay(7) = u.DBBool(drv("WorkSat"))

        'If a project has no work days then make mon-fri work days
        l = u.OverrideNull(drv("WorkSun"), 0) + _
            u.OverrideNull(drv("WorkMon"), 0) + _
            u.OverrideNull(drv("WorkTue"), 0) + _
            u.OverrideNull(drv("WorkWed"), 0) + _
            u.OverrideNull(drv("WorkThur"), 0) + _
            u.OverrideNull(drv("WorkFri"), 0) + _
            u.OverrideNull(drv("WorkSat"), 0)

        ' A project with no working days gets Monday to Friday.
        If l = 0 Then
            mabProjectWorkDay(2) = True
            mabProjectWorkDay(3) = True
            mabProjectWorkDay(4) = True
            mabProjectWorkDay(5) = True
            mabProjectWorkDay(6) = True
        End If

        ' get the company preferences
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", u.OverrideNull(drv("CompanyKey"), 0), 0, 0)
        drv = d.ExecuteDataRow("sptPreferenceGet")
        If drv Is Nothing Then
            Return False
        End If
        ' A null preference turns auto scheduling and actual-date updates on, and leaves the task
        ' end-date move off.
        mbAutoScheduleProjects = u.DBBool(u.OverrideNull(drv("AutoScheduleProjects"), 1))
        mbActualDateUpdatesPlan = u.DBBool(u.OverrideNull(drv("ActualDateUpdatesPlan"), 1))
        mbAutoScheduleTaskEndDate = u.DBBool(u.OverrideNull(drv("AutoScheduleTaskEndDate"), 0))

        If Not bLoadDayMgr Then
            Return True

        End If

        ' set the day mgr object to return dates which are only workdays
        If Len(msConn) > 0 Then
            ' DayMgr gets the same connection string, so idle days are read from the same
            ' database.
            moDayMgr = New DayMgr(msConn)
        Else
            moDayMgr = New DayMgr()
        End If
        moDayMgr.LoadIdleDays(lCompanyKey, True)
        moDayMgr.LoadProjectWorkDays(mabProjectWorkDay)

        Return True

    End Function

#End Region

#Region " Scheduling Constructors "
    ''' <summary>
    ''' Connections close after each call, except while SchedulingUpdateTasks keeps one open for its
    ''' temp table.
    ''' </summary>
    Public Sub New(ByVal sConn As String)

        msConn = sConn
        d = New DAL(sConn)
        d.AutoCloseConnection = True

    End Sub

    Public Sub New()

    End Sub
#End Region

#Region " Scheduling Utility Methods "

    ''' <summary>
    ''' Returns whichever input string is earlier. An input that CDate cannot read gives "".
    ''' </summary>
    Protected Function UtilDateMin(ByVal sDate1 As String, ByVal sDate2 As String) As String

        Try
            If CDate(sDate1) > CDate(sDate2) Then
                Return sDate2

            Else
                Return sDate1

            End If

        Catch ex As Exception
            Return ""

        End Try

    End Function

    Protected Function UtilDateMax(ByVal sDate1 As String, ByVal sDate2 As String) As String

        Try
            If CDate(sDate1) > CDate(sDate2) Then
                Return sDate1

            Else
                Return sDate2

            End If

        Catch ex As Exception
            Return ""

        End Try

    End Function

    ''' <summary>
    ''' Orders tasks by dDisplayOrder, with a Nothing first argument sorting first.
    ''' </summary>
    Protected Class TaskCompareClass : Implements IComparer

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

            Dim t1 As TaskMgr = CType(x, TaskMgr)
            Dim t2 As TaskMgr = CType(y, TaskMgr)

            If x Is Nothing Then
                Return -1

            End If
            If y Is Nothing Then
                Return 1

            End If
            If t1.dDisplayOrder > t2.dDisplayOrder Then
                Return 1

            End If

            If t1.dDisplayOrder < t2.dDisplayOrder Then
                Return -1

            End If

            ' if reach here, the display orders are the same
            Return 0

        End Function

    End Class

    ''' <summary>
    ''' Finds the latest plan complete (from the start) or the earliest plan start (from the end)
    ''' among tasks not constrained to the project duration. With no such task, the project dates
    ''' are used.
    ''' </summary>
    Protected Function UtilCalcMaxProjectDate() As Date

        Dim dtTargetProjectDate As DateTime
        ' determine the project maximum plan complete or minimum plan start date
        '  from all tasks which are not constrained to the duration of the project
        Dim bIsMinProjectDate As Boolean = True
        Dim oTask As TaskMgr
        Dim de As IDictionaryEnumerator

        If miScheduleDirection = kFROM_PROJECT_START Then
            dtTargetProjectDate = New Date(CInt("1901"), 1, 1)
        Else
            dtTargetProjectDate = New Date(CInt("2079"), 1, 1)
        End If

        de = mhTasks.GetEnumerator
        Do While de.MoveNext
            oTask = de.Value
            ' 7 = duration of project
            If Not oTask.iTaskConstraint = 7 Then
                If bIsMinProjectDate Then
                    bIsMinProjectDate = False
                End If
                If miScheduleDirection = kFROM_PROJECT_START Then
                    If CDate(oTask.sPlanComplete) > dtTargetProjectDate Then
                        dtTargetProjectDate = CDate(oTask.sPlanComplete)
                    End If
                Else
                    If CDate(oTask.sPlanStart) < dtTargetProjectDate Then
                        dtTargetProjectDate = CDate(oTask.sPlanStart)
                    End If
                End If
            End If
        Loop

        ' if no other tasks were found, use the project dates
        If bIsMinProjectDate Then
            If miScheduleDirection = kFROM_PROJECT_START Then
                dtTargetProjectDate = CDate(u.OverrideBlank(msProjectCompleteDate, msProjectStartDate))
            Else
                dtTargetProjectDate = CDate(u.OverrideBlank(msProjectStartDate, msProjectCompleteDate))
            End If
        End If

        Return dtTargetProjectDate

    End Function

    ''' <summary>
    ''' The names returned here drive the Select Case blocks in SchedulingScheduleTask and
    ''' SchedulingSetTaskStatus, so a new code needs its name handled there too. Code 0 means "As
    ''' Soon As Possible" from the start and "As Late As Possible" from the end. Unknown codes give
    ''' "N/A", which no block matches.
    ''' </summary>
    Protected Function UtilNamedConstraint(ByVal iTaskConstraint As Integer) As String

        Select Case iTaskConstraint
            Case kDEFAULTCONSTRAINT
                If miScheduleDirection = kFROM_PROJECT_START Then
                    Return "As Soon As Possible"
                Else
                    Return "As Late As Possible"
                End If

            Case 1
                Return "Must Start On"

            Case 2
                Return "Must Finish On"

            Case 3
                Return "Finish No Earlier Than"

            Case 4
                Return "Finish No Later Than"

            Case 5
                Return "Start No Earlier Than"

            Case 6
                Return "Start No Later Than"

            Case 7
                Return "Duration Of Project"

            Case Else
                Return "N/A"

        End Select

    End Function

    Protected Function UtilNamedDirection(ByVal iScheduleDirection As String)

        If iScheduleDirection = kFROM_PROJECT_START Then
            Return "From Project Start"
        Else
            Return "From Project Complete"
        End If

    End Function

    Protected Function UtilNamedStatus(ByVal iTaskStatus As Integer) As String

        Select Case iTaskStatus
            Case kGREEN
                Return "Green"
            Case kYELLOW
                Return "Yellow"
            Case kRED
                Return "Red"
            Case Else
                Return "N/A"
        End Select

    End Function

    Protected Function UtilNamedType(ByVal iTaskType As Integer) As String

        Select Case iTaskType
            Case kSUMMARY_TASK
                Return "Summary Task"
            Case kTRACKING_TASK
                Return "Tracking Task"
            Case Else
                Return "N/A"

        End Select

    End Function

#End Region

    ''' <summary>
    ''' Appends a readable dump of every task; file errors are swallowed.
    ''' </summary>
    Public Sub DebugLogTasks(ByVal sFileName As String)
        Dim de As IDictionaryEnumerator
        Dim oTask As TaskMgr
        Dim s As String
        Dim l As Long
        Dim sw As IO.StreamWriter

        If mhTasks.Count = 0 Then
            Return
        End If

        de = mhTasks.GetEnumerator

        Try
            sw = New IO.StreamWriter(sFileName, True)

            Do While de.MoveNext
                oTask = de.Value

                sw.WriteLine("Task Key: " & oTask.lTaskKey)
                sw.WriteLine("Task Type: " & UtilNamedType(oTask.iTaskType))
                sw.WriteLine("Task Name: " & oTask.sTaskName)
                sw.WriteLine("Task ID: " & oTask.sTaskID)
                sw.WriteLine("----------------------------------------------")

                sw.WriteLine("Key: " & oTask.sKey)
                If oTask.alPreds.Count > 0 Then
                    s = ""
                    For l = 0 To oTask.alPreds.Count - 1

                        s = s & "(" & oTask.alPreds(l).sPredKey & ", "
                        s = s & oTask.alPreds(l).lLag & ") "
                    Next
                    sw.WriteLine("Predecessors: " & s)
                Else
                    sw.WriteLine("No Predecessors")
                End If

                If oTask.alChildren.Count > 0 Then
                    s = ""
                    For l = 0 To oTask.alChildren.Count - 1
                        s = s & oTask.alChildren(l) & " "
                    Next
                    sw.WriteLine("Subtasks: " & s)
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
            Loop

            sw.Close()
            sw = Nothing

        Catch ex As Exception

        End Try
    End Sub

End Class
End Namespace
