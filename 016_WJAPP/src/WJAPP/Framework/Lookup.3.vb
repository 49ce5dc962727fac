' Part of the Lookup remote handler that builds lookup lists and serves recent and favorite
' records. Private helpers hand instance state (user and company keys, prompt settings,
' permissions) to LookupUtils, so callers pass only the list name or data. setupTaskList turns a
' task table into a packaged list in data("list"), and filterFolders narrows a folder list by
' administrator status and view or add rights. Each public request method first calls initRequest
' and returns response at once when it fails; otherwise it runs a stored procedure and ends with
' setResponse.
Imports Microsoft.VisualBasic
Imports System.Collections.Generic
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports WJAPP.Modules.Projects
Imports WJAPP.Framework

Namespace WJAPP.Framework
Partial Public Class Lookup
    Inherits GALTEVIO.Framework.RemoteObjectHandler

    ''' <summary>
    ''' Loads the named list using the current instance's userKey and companyKey.
    ''' </summary>
    Private Function initLoadTable(ByVal list As String) As DataTable
        Return LookupUtils.initLoadTable(list, userKey, companyKey, d)
    End Function

    ''' <summary>
    ''' This Array overload applies no row limit; only the DataTable overload below checks
    ''' MaxLookupRows.
    ''' </summary>
    Private Function packageLookupList(ByVal arr As Array, ByVal labelField As String, ByVal keyField As String, Optional ByVal idField As String = "", Optional ByVal additionalFields As String = "", Optional ByVal activeField As String = "") As Array
        Return LookupUtils.packageLookupList(arr, labelField, keyField, idField, additionalFields, activeField, promptEmpty, promptAll, promptAllValue, promptAllText, "")
    End Function
    ''' <summary>
    ''' Refuses oversized tables unless unrestrictedVolume is True. With a limit of 2000, a 2500-row
    ''' table returns an empty array and appends a TooManyRows error. A 1500-row table is packaged
    ''' with the prompt settings, including the blank-prompt options that the Array overload does
    ''' not pass.
    ''' </summary>
    Private Function packageLookupList(ByVal tbl As DataTable, ByVal labelField As String, ByVal keyField As String, Optional ByVal idField As String = "", Optional ByVal additionalFields As String = "", Optional ByVal activeField As String = "", Optional ByVal altLabel As String = "", Optional ByVal unrestrictedVolume As Boolean = False) As Array
        If tbl.Rows.Count > u.OverrideBlank(u.GetAppSetting("MaxLookupRows"), 2000) And unrestrictedVolume = False Then
            appendError("TooManyRows", "row")
            Return (New ArrayList).ToArray
        Else
            Return LookupUtils.packageLookupList(tbl, labelField, keyField, idField, additionalFields, activeField, promptEmpty, promptAll, promptAllValue, promptAllText, "", altLabel, promptBlank, promptBlankValue, promptBlankText)
        End If
    End Function

    ''' <summary>
    ''' A key argument of -1 means "use this handler's own key", so callers can override the
    ''' company, the user or both.
    ''' </summary>
    Public Function getFolders(ByVal list As String, Optional ByVal companyKey As Long = -1, Optional ByVal userKey As Long = -1) As String
        If companyKey = -1 Then companyKey = Me.companyKey
        If userKey = -1 Then userKey = Me.userKey

        Return LookupUtils.getFolders(list, companyKey, userKey, permissions, d)
    End Function

    ''' <summary>
    ''' Returns folder rows from the named list. Administrators skip the per-folder checks. For
    ''' other users, the folder matching CMFolderKey is always kept, and each other folder must pass
    ''' every requested check.
    ''' </summary>
    Private Function filterFolders(ByVal list As String, ByVal CMFolderKey As Long, Optional ByVal onlyPublic As Boolean = False, Optional ByVal checkView As Boolean = False, Optional ByVal checkAdd As Boolean = False) As ArrayList
        Dim arr As New ArrayList(getArrayFromDataTable(initLoadTable(list)))
        Dim arr2 As New ArrayList
        Dim permitted As Boolean

        Dim userRow As DataRow = f.GetUserRow(userKey)
        ' Administrator path: with onlyPublic, only rows whose UserKey maps to 0 are kept.
        ' Otherwise the full list is returned unfiltered.
        If u.OverrideNull(userRow("Administrator"), 0) = 1 Then
            If onlyPublic Then
                For Each obj As Object In arr
                    If u.OverrideNull(obj("UserKey"), 0) = 0 Then arr2.Add(obj)
                Next
                Return arr2
            Else
                Return arr
            End If
        End If

        For Each obj As Object In arr
            permitted = True
            ' The row for the current folder is added before any permission test, so a selected
            ' folder stays in the list even if the user could not otherwise pick it.
            If u.OverrideNull(CMFolderKey, 0) = u.OverrideNull(obj("CMFolderKey"), 0) Then
                arr2.Add(obj)
            Else
                If onlyPublic Then
                    ' Any folder with a positive UserKey counts as private here. Unlike the
                    ' administrator path, a non-positive UserKey other than 0 still passes.
                    If u.OverrideNull(obj("UserKey"), 0) > 0 Then permitted = False
                End If
                ' The checks are cumulative: once permitted is False, a later CanView or CanAdd of
                ' 1 cannot restore it.
                If checkView Then
                    If obj("CanView") = 1 And permitted = True Then
                        permitted = True
                    Else
                        permitted = False
                    End If
                End If
                If checkAdd Then
                    If obj("CanAdd") = 1 And permitted = True Then
                        permitted = True
                    Else
                        permitted = False
                    End If
                End If
                If permitted Then arr2.Add(obj)
            End If
        Next
        Return arr2
    End Function
    ''' <summary>
    ''' Loads preferences only when none are cached yet. If the Pref row is still Nothing
    ''' afterwards, the five folder flags keep their previous values.
    ''' </summary>
    Private Sub loadPreferenceFolderFlags()
        If permissions.Pref Is Nothing Then loadPreferences(companyKey)
        Dim pref As DataRow = permissions.Pref
        If pref IsNot Nothing Then
            ' Each flag becomes True only when the preference column maps to exactly 1; any other
            ' value sets it False.
            If u.OverrideNull(pref("UseCompanyFolders"), 0) = 1 Then useCompanyFolders = True Else useCompanyFolders = False
            If u.OverrideNull(pref("UseContactFolders"), 0) = 1 Then useContactFolders = True Else useContactFolders = False
            If u.OverrideNull(pref("UseOppFolders"), 0) = 1 Then useOppFolders = True Else useOppFolders = False
            If u.OverrideNull(pref("UseActivityFolders"), 0) = 1 Then useActivityFolders = True Else useActivityFolders = False
            If u.OverrideNull(pref("UseLeadFolders"), 0) = 1 Then useLeadFolders = True Else useLeadFolders = False
        End If
    End Sub
    ''' <summary>
    ''' Builds the task lookup from dt using request parameters for restriction, recurrence
    ''' handling, source, search text and detail-only mode. Rows are marked, filtered and then
    ''' packaged into data("list").
    ''' </summary>
    Private Sub setupTaskList(ByRef dt As DataTable, ByVal timeAllTasks As Boolean, ByVal timeCompletedTasks As Boolean, ByVal timeToTasksNoCompletedPreds As Boolean, ByVal hideFromDeliverable As Long, Optional ByVal excludeTaskKeys As Array = Nothing)
        Dim dv As New DataView(dt)
        Dim restriction As GALTEVIO.Framework.TaskRestriction = u.OverrideBlank(parms.Item("taskRestriction"), 0)
        Dim recurring As GALTEVIO.Framework.RecurringTasks = u.OverrideBlank(parms.Item("recurringTasks"), 0)
        Dim recurringHideDate As Boolean = u.OverrideBlank(parms.Item("recurringHideDate"), False)

        Dim asoRecurrTaskKeys As New ASObject
        ' For OnlyActiveRecurring, the map is keyed by the RecurringParentKey string and holds the
        ' active occurrence's TaskKey. It is used further down to drop the other occurrences.
        If recurring = GALTEVIO.Framework.RecurringTasks.OnlyActiveRecurring Then
            d.RemoveParameters()
            d.AddParameter("@ProjectKey", u.OverrideBlank(parms.Item("ProjectKey"), 0))
            Dim dr2 As DataTable = d.ExecuteDataTable("sptTaskGetRecurringActiveOnly")
            If dr2 IsNot Nothing Then
                For Each dr As DataRow In dr2.Rows
                    asoRecurrTaskKeys.Item(u.OverrideNull(dr("RecurringParentKey"), 0).ToString) = u.OverrideNull(dr("ActiveTaskKey"), 0)
                Next
            End If
        End If

        ' excludeCompleted starts as the opposite of timeAllTasks, but the expense and all sources
        ' force it to False. That makes the later "excludeCompleted And Not timeAllTasks" test
        ' false for those sources.
        Dim excludeCompleted As Boolean = Not timeAllTasks
        Dim showCompletedOnly As Boolean = False
        Dim source As String = u.OverrideBlank(parms.Item("source"))
        Select Case source
            Case "time"
                showCompletedOnly = Not timeCompletedTasks
            Case "expense"
                excludeCompleted = False
                showCompletedOnly = Not getRight("prjExpenseCompletedTask")
            Case "all"
                excludeCompleted = False
                showCompletedOnly = u.OverrideBlank(parms.Item("noCompleted"), False)
        End Select
        Dim excluded As New ASObject
        ' Excluded task keys are stored as string keys so that each row's TaskKey can be checked
        ' with ContainsKey.
        If excludeTaskKeys IsNot Nothing Then
            For Each key As Long In excludeTaskKeys
                excluded.Item(key.ToString) = True
            Next
        End If

        Dim detailOnly As Boolean = u.OverrideBlank(parms.Item("detailOnly"), False)
        dv.RowFilter = ""

        Dim searchValue As String = u.OverrideBlank(parms.Item("value")).ToUpper

        Dim asos As Array
        If searchValue <> "" Then
            ' Escapes the LIKE wildcards and brackets by wrapping them in brackets, and doubles
            ' single quotes for the filter expression. For example, 50%'s becomes 50[%]''s, which
            ' then matches that text literally inside %...%.
            Dim filterValue As String = System.Text.RegularExpressions.Regex.Replace(searchValue, "[\[\]\*%]", "[$0]").Replace("'", "''")
            Dim foundRows() As DataRow = dt.Select("TaskID Like '%" + filterValue + "%' OR TaskName Like '%" + filterValue + "%'")
            Dim tasks As New ArrayList
            For i As Integer = 0 To foundRows.Length - 1
                tasks.Add(RemoteObjectRequest.getASObjectFromDataRow(foundRows(i)))
            Next
            asos = tasks.ToArray
        Else
            asos = RemoteObjectRequest.getArrayFromDataTable(dt)
        End If

        Dim arr As New ArrayList
        For Each aso As ASObject In asos
            ' Every row starts enabled. In the TimeSheet branch, disabled rows are still listed,
            ' but greyed via the disabled field, not removed.
            aso.Item("disabled") = 0

            ' push carries TaskLevel into the package's additional fields.
            aso.Item("push") = u.OverrideBlank(aso.Item("TaskLevel"), 0)
            aso.Item("BudgetTaskKey") = u.OverrideNull(aso.Item("BudgetTaskKey"), 0)

            ' TimeSheet: tasks that do not track budget are disabled. Budget-tracked tasks that
            ' not everyone can charge are disabled when the user is neither assigned nor allowed,
            ' or when predecessors are incomplete and that is not permitted. NoTimeEntry always
            ' disables.
            If restriction = GALTEVIO.Framework.TaskRestriction.TimeSheet Then
                If u.OverrideNull(aso.Item("TrackBudget"), 0) = 1 Then
                    If u.OverrideNull(aso.Item("AnyoneChargeTime"), 0) = 0 Then
                        If excludeCompleted And Not timeAllTasks Then
                            If u.OverrideNull(aso.Item("UserAssigned"), 0) = 0 And u.OverrideNull(aso.Item("AllowAnyone"), 0) = 0 Then
                                aso.Item("disabled") = 1
                            ElseIf u.OverrideBlank(aso.Item("PredecessorsComplete"), 0) = 0 And Not timeToTasksNoCompletedPreds Then
                                aso.Item("disabled") = 1
                            End If
                        ElseIf u.OverrideBlank(aso.Item("PredecessorsComplete"), 0) = 0 And Not timeToTasksNoCompletedPreds And source <> "expense" And source <> "all" Then
                            If u.OverrideBlank(aso.Item("ScheduleTask"), 0) = 1 Then aso.Item("disabled") = 1
                        End If
                    End If
                    'exclude tasks flagged as noTimeEntry
                    If u.OverrideNull(aso.Item("NoTimeEntry"), 0) = 1 Then
                        aso.Item("disabled") = 1
                    End If
                Else
                    aso.Item("disabled") = 1
                End If
                If showCompletedOnly Then
                    If u.OverrideNull(aso.Item("PercComp"), 0) = 100 Then
                        'don't change disabled flag here because timecode exclusion is handled below.
                        'simply set this to 0 so that the timcode exclusion is not based on the task
                        'completion but rather the MoneyTask completion
                        aso.Item("MoneyTask") = 0
                    End If
                End If
                ' Only MoneyTask rows reach the TimeSheet list, so zeroing MoneyTask above for a
                ' 100% complete task keeps it out.
                If u.OverrideNull(aso.Item("MoneyTask"), 0) = 1 Then
                    If Not excluded.ContainsKey(u.OverrideNull(aso.Item("TaskKey"), 0).ToString) Then
                        arr.Add(aso)
                    End If
                End If
            ElseIf restriction = GALTEVIO.Framework.TaskRestriction.ProForma Then
                If u.OverrideNull(aso.Item("HideFromClient"), 0) = 0 Then
                    If Not excluded.ContainsKey(u.OverrideNull(aso.Item("TaskKey"), 0).ToString) Then
                        arr.Add(aso)
                    End If
                End If
            Else
                If Not excluded.ContainsKey(u.OverrideNull(aso.Item("TaskKey"), 0).ToString) Then
                    ' Default branch: with detailOnly, only TaskType 2 passes. With
                    ' showCompletedOnly, a task at PercComp 100 is dropped, while 99 passes.
                    If (Not detailOnly Or u.OverrideNull(aso.Item("TaskType"), 1) = 2) And
                            (Not showCompletedOnly Or (showCompletedOnly And u.OverrideNull(aso.Item("PercComp"), 0) < 100)) Then
                        arr.Add(aso)
                    End If
                End If
            End If

            ' These removals run after the branch above. ArrayList.Remove does nothing when the
            ' row was never added, so these checks apply whichever branch ran.
            If aso.Item("HideFromDeliverable") = 1 And hideFromDeliverable = 1 Then
                arr.Remove(aso)
            End If
            ' For recurring occurrences, OnlyActiveRecurring keeps only the row whose TaskKey
            ' equals the active key mapped from its parent. OnlyRecurTasksParent keeps only the
            ' row whose TaskKey equals its own RecurringParentKey.
            If recurring <> RecurringTasks.AllOccurrences Then
                Dim rt As Long = u.OverrideBlank(aso.Item("RecurringParentKey"), 0)
                If rt > 0 Then
                    If recurringHideDate Then
                        aso.Item("TaskName") = Schedule.formatRecurringTaskName(u.OverrideBlank(aso.Item("TaskName")), False)
                    End If
                    Select Case recurring
                        Case GALTEVIO.Framework.RecurringTasks.OnlyActiveRecurring
                            If aso.Item("TaskKey") <> asoRecurrTaskKeys.Item(rt.ToString) Then
                                arr.Remove(aso)
                            End If
                        Case GALTEVIO.Framework.RecurringTasks.OnlyRecurTasksParent
                            If aso.Item("TaskKey") <> rt Then
                                arr.Remove(aso)
                            End If
                    End Select
                End If
            End If
        Next

        ' Label is TaskName, key TaskKey, ID TaskID; the pipe-separated names are copied into each
        ' packaged entry.
        data.Item("list") = packageLookupList(arr.ToArray, "TaskName", "TaskKey", "TaskID", "push|disabled|PercComp|TaskType|showSummary|ProjectOrder|PlanComplete|PlanDuration|BudgetTaskKey|ScheduleTask")
    End Sub

    Public Function validateLookup(ByVal request As ASObject) As ASObject
        If initRequest(request, True) = False Then Return response
        Dim type As String = parms.Item("type")

        Select Case type
            Case "project"
            Case "class"
        End Select

        Return Nothing
    End Function

    ''' <summary>
    ''' Records the entity and key as recent for the current company and user; the response carries
    ''' no data beyond setResponse.
    ''' </summary>
    Public Function recordRecent(ByVal request As ASObject) As ASObject
        If initRequest(request, True) = False Then Return response
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@Entity", u.OverrideBlank(parms.Item("Entity")))
        d.AddParameter("@EntityKey", u.OverrideBlank(parms.Item("EntityKey"), 0))
        d.ExecNonQuery("sptRecentFavoriteRecordRecent")

        Return setResponse()
    End Function
    ''' <summary>
    ''' Returns the toggled state as isFavorite, reading it from the single object the procedure
    ''' returns.
    ''' </summary>
    Public Function toggleFavorite(ByVal request As ASObject) As ASObject
        If initRequest(request, True) = False Then Return response
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@Entity", u.OverrideBlank(parms.Item("Entity")))
        d.AddParameter("@EntityKey", u.OverrideBlank(parms.Item("EntityKey"), 0))

        Dim fav As ASObject = d.ExecuteASObject("sptRecentFavoriteToggle")
        response.Item("isFavorite") = u.OverrideBlank(fav.Item("isFavorite"), 0)
        Return setResponse()
    End Function
    ''' <summary>
    ''' The procedure's result set must hold at least three tables, in the order all, recent,
    ''' favorite. Each is added to the response under that name.
    ''' </summary>
    Public Function loadRecentFavorite(ByVal request As ASObject) As ASObject
        If initRequest(request, True) = False Then Return response
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@Entity", u.OverrideBlank(parms.Item("Entity")))
        d.AddParameter("@DashID", u.OverrideBlank(parms.Item("DashID"), ""))

        Dim ds As DataSet = d.ExecuteDataset("sptRecentFavoriteLoad")
        addTable(ds.Tables(0), "all")
        addTable(ds.Tables(1), "recent")
        addTable(ds.Tables(2), "favorite")

        Return setResponse()
    End Function

End Class
End Namespace
