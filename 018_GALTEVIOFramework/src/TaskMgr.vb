' Holds one task's scheduling, status and budget fields, plus the lists of Predecessor entries it
' depends on. AddPredecessor is the only method: it adds a predecessor to either the plain list or
' the effective list, keeping one entry per predecessor key. Entries are read back through late
' binding on ArrayList items, so this code relies on Option Strict being off.
Imports System.Collections


Public Class TaskMgr

    Public sKey As String = ""
    Public bParent As Boolean = False
    Public sParentKey As String = ""
    ''' <summary>
    ''' alPreds and alEffPreds both hold Predecessor objects keyed by sPredKey; AddPredecessor
    ''' chooses between them with its bEffective flag.
    ''' </summary>
    Public alPreds As New ArrayList
    Public alEffPreds As New ArrayList
    Public alChildren As New ArrayList
    Public bScheduled As Boolean = False
    Public iScheduleOrder As Integer = 0

    Public lTaskKey As Long = 0
    Public sTaskName As String = ""
    Public sTaskID As String = ""
    Public iTaskType As Integer = 2
    Public iTaskConstraint As Integer = 0
    Public iConstraintDayOfTheWeek As Integer = 0
    Public lDuration As Long = 1
    Public sConstraintDate As String = ""
    Public sMaxDate As String = ""
    Public sActStart As String = ""
    Public sActComplete As String = ""
    Public sPlanStart As String = ""
    Public sPlanComplete As String = ""
    Public bMustFinishOnPredComplete As Boolean
    Public bWorkAnyDay As Boolean = False
    Public bExcludeFromStatus As Boolean = False
    Public iPercComp As Integer = 0
    Public bPercCompSeparate As Boolean
    Public bPredecessorsComplete As Boolean
    Public bHasAssignmentPercComp As Boolean = False
    Public dAssignmentPercComp As Double = 0

    Public sEventStart As String = ""
    Public sEventEnd As String = ""
    Public iTaskStatus As Integer = 1
    Public sScheduleNote As String = ""
    Public iScheduleTask As Integer = 1
    Public iMoneyTask As Integer = 1
    Public iTrackBudget As Integer = 0
    Public iProjectOrder As Integer = 0
    Public dDisplayOrder As Double = 0
    Public iTaskLevel As Integer = 0
    Public sBudgetTaskKey As String = ""
    Public recurringFreq As Integer = 0
    Public recurringParentKey As Long = 0

    ''' <summary>
    ''' One dependency link. crossProjectPercComp stays -1 unless a non-negative value is passed to
    ''' AddPredecessor for an effective predecessor.
    ''' </summary>
    Public Class Predecessor
        Public sPredKey As String = ""
        Public lLag As Long
        Public lInWeeks As Long
        Public crossProjectPercComp As Long = -1
    End Class

    ''' <summary>
    ''' Merges rather than duplicates: a key that is already present updates the existing entry in
    ''' place instead of adding a second one.
    ''' </summary>
    Public Sub AddPredecessor(ByVal sNewPredKey As String, _
      ByVal lNewLag As Long, _
      ByVal lNewInWeeks As Long, _
      Optional ByVal bEffective As Boolean = False, _
      Optional ByVal crossProjectPercComp As Long = -1)

        Dim pCount As Long
        Dim pFound As Boolean
        Dim oNewPred As New Predecessor()
        oNewPred.sPredKey = sNewPredKey
        oNewPred.lLag = lNewLag
        oNewPred.lInWeeks = lNewInWeeks

        Dim oTempPredLag As Long
        Dim oTempPredInWeeks As Long

        If bEffective Then
            ' Negative inputs, including the default -1, leave the new entry's -1 untouched.
            If Not crossProjectPercComp < 0 Then
                oNewPred.crossProjectPercComp = crossProjectPercComp
            End If
            If alEffPreds.Count = 0 Then
                alEffPreds.Add(oNewPred)
            Else
                ' Exit For leaves pCount on the matching index, and the code after the loop reuses
                ' it. With no match, pFound stays False and the loop variable is not used.
                For pCount = 0 To alEffPreds.Count - 1
                    If alEffPreds.Item(pCount).sPredKey = sNewPredKey Then
                        pFound = True
                        Exit For
                    End If
                Next
                If pFound Then
                    oTempPredLag = alEffPreds.Item(pCount).lLag
                    oTempPredInWeeks = alEffPreds.Item(pCount).lInWeeks
                    Dim oTempExtProjectPerc As Long
                    oTempExtProjectPerc = alEffPreds.Item(pCount).crossProjectPercComp

                    ' A larger lag wins. Any change in lInWeeks or the cross-project value also
                    ' forces an overwrite, even to a smaller lag. For example, existing lag 5
                    ' weeks 0 plus new lag 3 weeks 0 keeps 5, but new lag 3 weeks 1 becomes 3/1.
                    If lNewLag > oTempPredLag Or _
                      Not oTempPredInWeeks = lNewInWeeks Or _
                      Not oTempExtProjectPerc = crossProjectPercComp Then
                        ' Predecessor is a class, so assigning through Item changes the stored
                        ' object itself. On this path a -1 is written as-is.
                        alEffPreds.Item(pCount).lLag = lNewLag
                        alEffPreds.Item(pCount).lInWeeks = lNewInWeeks
                        alEffPreds.Item(pCount).crossProjectPercComp = crossProjectPercComp
                    End If
                Else
                    alEffPreds.Add(oNewPred)
                End If
            End If
        Else
            If alPreds.Count = 0 Then
                alPreds.Add(oNewPred)
            Else
                For pCount = 0 To alPreds.Count - 1
                    If alPreds.Item(pCount).sPredKey = sNewPredKey Then
                        pFound = True
                        Exit For
                    End If
                Next
                If pFound Then
                    oTempPredLag = alPreds.Item(pCount).lLag
                    oTempPredInWeeks = alPreds.Item(pCount).lInWeeks

                    ' Same rule as the effective list, but crossProjectPercComp is ignored here,
                    ' so plain entries always keep -1.
                    If lNewLag > oTempPredLag Or _
                      Not oTempPredInWeeks = lNewInWeeks Then
                        alPreds.Item(pCount).lLag = lNewLag
                        alPreds.Item(pCount).lInWeeks = lNewInWeeks
                    End If
                Else
                    alPreds.Add(oNewPred)
                End If
            End If
        End If

    End Sub

End Class
