' Builds the Personal module's navigation trees from DataViews of tasks and to-do activities. Each
' node is an ASObject with Entity, EntityKey, label and icon fields, and a "children" ArrayList
' that holds the nodes beneath it. All three builders depend on the sort order they set on the
' view. They walk the rows in order and remember the last project, summary-task or group key, so a
' new parent node opens only when that key changes. Each task node also carries a copy of its
' row's column values under "Data".
Imports System.Reflection
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Partial Public Class Desktop
  Inherits RemoteObjectHandler

#Region "Module: Personal"

  ''' <summary>
  ''' Adds one Section node to mainList and fills it with the levels group, project, summary task,
  ''' task and to-do activity. A projectKey of 0 adds the grouping level chosen by groupBy (0
  ''' priority, 1 due week, 2 status). Any nonzero projectKey puts project nodes directly under the
  ''' section, but only a positive one also filters the rows.
  ''' </summary>
  Private Sub buildCurrentTaskTree(ByVal sectionTitle As String, ByVal mainList As ArrayList, _
                                   ByVal dvTasks As DataView, ByVal dvAct As DataView, ByVal groupBy As Int16, ByVal projectKey As Long)

    ' The -1 values cannot match a real key, so the first row always opens new nodes.
    Dim currProjectKey As Long = -1
    Dim currPriority As Int16 = -1
    Dim currSummaryTaskKey As Long = -1
    Dim aryProjects As ArrayList = Nothing
    Dim aryTasks As ArrayList = Nothing
    Dim currController As ArrayList = Nothing
    Dim h As New ASObject
    ' Week starts at -4 so the first row opens a week group unless getCurrentWeek returns -4. When
    ' grouping is not by week it stays -4 and is stored as OriginalWeek on every task.
    Dim currWeek As Integer = -4
    Dim iWeek As Integer
    Dim dBase As DBSession
    Dim ci As System.Globalization.CultureInfo = Nothing
    Dim currStatus As String = ""
    ' Shared by all tasks in the call, so an activity found under several tasks is added only
    ' under the first one reached.
    Dim actHash As New Hashtable
    Dim projHash As Hashtable = Nothing

    ' if a projectKey was specified, filter the dataview to show only activities for that project.
    If projectKey > 0 Then
      ' This sets RowFilter on the caller's view, and the filter is still in place after the
      ' method returns.
      dvTasks.RowFilter = "ProjectKey = " & projectKey.ToString
    End If

    ' Rows with the same group value must be adjacent, because a new group node opens only when
    ' the value changes. ProjectNumber and ProjectOrder then keep each project's rows together
    ' within a group. Week grouping also loads the company's style session to get the culture used
    ' for the week labels.
    Select Case groupBy
      Case 0 ' by priority
        dvTasks.Sort = "Priority, ProjectNumber, ProjectOrder"
      Case 1 ' by week
        dvTasks.Sort = "PlanComplete, ProjectNumber, ProjectOrder"
        dBase = New DBSession
        dBase.Load("style", companyKey, False)
        ci = u.ci(dBase.Culture)
      Case 2  ' by status
        dvTasks.Sort = "ProjectStatus, ProjectNumber, ProjectOrder"
    End Select

    If Not dvAct Is Nothing Then
      ' FindRows below searches on the sort key, so the activity view must be sorted by TaskKey.
      ' The filter limits the matches to to-do activities.
      dvAct.Sort = "TaskKey"
      dvAct.RowFilter = "ActivityEntity = 'ToDo'"
    End If

    h("Entity") = "Section"
    h("EntityKey") = 0
    h("label") = sectionTitle
    h("icon") = "menuPM"
    mainList.Add(h)

    Dim subList As New ArrayList
    h("children") = subList

    ' Without grouping, there is no group node to create projHash, so it is created here once for
    ' the whole section.
    If projectKey <> 0 Then
      ' With no grouping level, project nodes go directly under the section.
      aryProjects = subList
      projHash = New Hashtable
    End If

    Dim isNewWeek As Boolean = False
    For Each dr As DataRowView In dvTasks
      ' handle main levels
      If projectKey = 0 Then
        isNewWeek = False
        Select Case groupBy
          Case 0   ' By priority
            ' A null Priority counts as 0, and 0 gets the medium label. Sorted priorities 0, 1, 2
            ' give three nodes labelled Medium, High and Medium, because the node is keyed by
            ' value, not by label.
            If currPriority <> OverrideNull(dr("Priority"), CType(0, Long)) Then
              isNewWeek = True
              currPriority = CType(OverrideNull(dr("Priority"), CType(0, Long)), Int16)
              h = New ASObject
              h("Entity") = "Priority"
              h("EntityKey") = currPriority
              Select Case currPriority
                Case 1
                  h("label") = "High Priority Tasks"
                  h("icon") = "statusCalendar3"
                Case 2
                  h("label") = "Medium Priority Tasks"
                  h("icon") = "statusCalendar2"
                Case 3
                  h("label") = "Low Priority Tasks"
                  h("icon") = "statusCalendar1"
                Case Else ' same as medium
                  h("label") = "Medium Priority Tasks"
                  h("icon") = "statusCalendar2"
              End Select

            End If
          Case 1   ' By due week
            iWeek = getCurrentWeek(CType(dr("PlanComplete"), Date))
            If currWeek <> iWeek Then
              isNewWeek = True
              currWeek = iWeek
              h = New ASObject
              h("Entity") = "Week"
              h("EntityKey") = currWeek
              Select Case currWeek
                Case -3
                  h("label") = "Overdue"
                Case -2
                  h("label") = "Today"
                Case -1
                  h("label") = "Rest of the Week"
                Case Else
                  ' Weeks after the current one are labelled with the date from getNextMonday plus
                  ' currWeek*7 days. For example, currWeek 2 gives 14 days after that date, shown
                  ' as a short date in the company culture.
                  h("label") = "Week of " & DateAdd(DateInterval.Day, currWeek * 7, getNextMonday()).ToString("d", ci)
              End Select

            End If
          Case 2   ' by status
            If currStatus <> OverrideNull(dr("ProjectStatus")) Then
              isNewWeek = True
              currStatus = CType(dr("ProjectStatus"), String)
              h = New ASObject
              h("Entity") = "Status"
              h("EntityKey") = currStatus
              h("label") = currStatus
            End If
        End Select

        ' isNewWeek marks a change in any grouping, not just weeks. The project and summary
        ' pointers and projHash are reset, so a project found in two groups gets its own node in
        ' each.
        If isNewWeek Then
          aryProjects = New ArrayList
          h("children") = aryProjects
          subList.Add(h)

          'reset pointers so we start fresh with projects
          currProjectKey = -1
          currSummaryTaskKey = -1

          projHash = New Hashtable
        End If

      End If

      ' handle implied project parent
      If currProjectKey <> OverrideNull(dr("ProjectKey"), CType(0, Long)) Then
        currProjectKey = CType(dr("ProjectKey"), Long)
        ' Within one group a project's rows need not be adjacent. When sorting by PlanComplete,
        ' two projects with tasks on alternating dates interleave. The existing project node is
        ' then reused instead of added twice.
        If projHash.Contains(currProjectKey.ToString) Then
          aryTasks = CType(projHash(currProjectKey.ToString), ArrayList)
        Else
          h = New ASObject
          h("Entity") = "tProject"
          h("EntityKey") = dr("ProjectKey")
          h("label") = dr("ProjectNumber") & " - " & dr("ProjectName")
          h("icon") = "menuPC"
          h("editIcon") = "edit"
          h("addIcon") = ""
          h("ProjectNumber") = dr("ProjectNumber")
          h("ProjectName") = dr("ProjectName")
          aryTasks = New ArrayList
          h("children") = aryTasks
          aryProjects.Add(h)

          ' force summary task creation
          currSummaryTaskKey = -1

          ' Add the current project's key to the hashtable
          projHash.Add(currProjectKey.ToString, aryTasks)
        End If
      End If

      ' Tasks with a SummaryTaskKey go under a summary-task node. A null or 0 key puts the task
      ' directly under its project.
      If OverrideNull(dr("SummaryTaskKey"), CType(0, Long)) <> 0 Then

        If currSummaryTaskKey <> OverrideNull(dr("SummaryTaskKey"), CType(0, Long)) Then
          currSummaryTaskKey = OverrideNull(dr("SummaryTaskKey"), CType(0, Long))
          h = New ASObject
          h("Entity") = "tTaskSummary"
          h("icon") = "summaryTask"
          h("editIcon") = ""
          h("addIcon") = ""
          h("EntityKey") = OverrideNull(dr("SummaryTaskKey"), CType(0, Long))
          h("label") = OverrideNull((dr("SummaryTaskName")), "No Summary Task")
          h("ProjectKey") = dr("ProjectKey")
          currController = New ArrayList
          h("children") = currController
          aryTasks.Add(h)
        End If
      Else
        currController = aryTasks
      End If

      ' add the tasks
      h = New ASObject
      h("Entity") = "tTask"
      h("EntityKey") = dr("TaskKey")
      h("icon") = "detailTask"
      ' The label has two lines: the task name, then "Due:" and PlanComplete formatted by
      ' FormatDate.
      h("label") = dr("TaskName") & vbLf & "Due: " & FormatDate(dr("PlanComplete"), -1, 0)
      h("editIcon") = "edit"
      h("addIcon") = "new"
      ' These record the due date and the week group the task was placed in when the tree was
      ' built.
      h("OriginalPlanComplete") = dr("PlanComplete")
      h("OriginalWeek") = currWeek
      h("ProjectKey") = dr("ProjectKey")
      ' add the raw data values for the convenience of the updateHierarchyData method
      Dim raw As New ASObject
      ' Copies every column of the underlying table, not just those the view exposes, so "Data"
      ' holds the full row.
      For Each dc As DataColumn In dvTasks.Table.Columns
        raw(dc.ColumnName) = dr(dc.ColumnName)
      Next
      h("Data") = raw

      currController.Add(h)

      ' handle to-do activities
      If hasLab("ToDo") Then
        If Not dvAct Is Nothing Then
          ' FindRows returns an empty array when the task has no to-do activities. In that case
          ' the task node gets no "children" entry at all.
          Dim aAct() As DataRowView = dvAct.FindRows(dr("TaskKey"))
          If Not aAct Is Nothing Then
            If aAct.Length > 0 Then

              Dim currAct As ArrayList = New ArrayList
              h("children") = currAct

              For Each a As DataRowView In aAct
                ' handle activity
                Dim activityKey As Long = OverrideNull(a("ActivityKey"), CType(0, Long))
                ' Add the current activity to the hash map only if it is not already created.
                If Not actHash.ContainsKey(activityKey.ToString) Then
                  actHash.Add(activityKey.ToString, activityKey.ToString)

                  ' Starts from all the activity row's fields. The tree fields set below then
                  ' overwrite any columns with the same names.
                  h = getASObjectFromDataRow(a.Row)

                  h("Entity") = "tActivity_ToDo"
                  h("EntityKey") = a("ActivityKey")
                  h("label") = a("Subject")
                  h("icon") = "menuPCToDo"
                  h("editIcon") = "edit"
                  h("addIcon") = ""
                  h("OriginalTaskKey") = OverrideNull(a("TaskKey"), CType(0, Long))
                  h("OriginalProjectKey") = OverrideNull(a("ProjectKey"), CType(0, Long))
                  ' add the raw data values for the convenience of the updateHierarchyData method
                  Dim rawAct As New ASObject
                  For Each dc As DataColumn In dvAct.Table.Columns
                    rawAct(dc.ColumnName) = a(dc.ColumnName)
                  Next
                  h("Data") = rawAct

                  currAct.Add(h)

                End If
              Next
            End If
          End If
        End If
      End If
    Next
  End Sub

  ''' <summary>
  ''' Adds a Section node with EntityKey 1 and lists projects under it with no grouping level and no
  ''' projHash. This works because sorting by ProjectNumber keeps each project's rows together.
  ''' Every task sits under a summary node, even when its SummaryTaskKey is 0.
  ''' </summary>
  Private Sub buildCompletedTaskTree(ByVal sectionTitle As String, ByVal mainList As ArrayList, ByVal dvTasks As DataView)

    Dim currProjectKey As Long = -1
    Dim currPriority As Int16 = -1
    Dim currSummaryTaskKey As Long = -1
    Dim aryProjects As ArrayList = Nothing
    Dim aryTasks As ArrayList = Nothing
    Dim currController As ArrayList = Nothing
    Dim h As ASObject

    Dim hProject As New ASObject

    dvTasks.Sort = "ProjectNumber,ProjectOrder"

    hProject("Entity") = "Section"
    hProject("EntityKey") = 1
    hProject("label") = sectionTitle
    hProject("icon") = "menuPM"
    mainList.Add(hProject)

    Dim subList As New ArrayList
    hProject("children") = subList

    For Each dr As DataRowView In dvTasks
      ' handle implied project parent
      If currProjectKey <> OverrideNull(dr("ProjectKey"), CType(0, Long)) Then
        currProjectKey = CType(dr("ProjectKey"), Long)
        h = New ASObject
        h("Entity") = "tProject"
        h("EntityKey") = dr("ProjectKey")
        h("label") = dr("ProjectNumber") & " - " & dr("ProjectName")
        h("icon") = "menuPC"
        h("editIcon") = "edit"
        h("addIcon") = ""
        aryTasks = New ArrayList
        h("children") = aryTasks
        subList.Add(h)

        ' force summary task creation
        currSummaryTaskKey = -1
      End If

      ' Unlike the current-task tree, a null or 0 key also opens a summary node, labelled from
      ' SummaryTaskName or "No Summary Task". currSummaryTaskKey is -1 at each project's start, so
      ' a summary node always exists before the first task is added.
      If currSummaryTaskKey <> OverrideNull(dr("SummaryTaskKey"), CType(0, Long)) Then
        currSummaryTaskKey = OverrideNull(dr("SummaryTaskKey"), CType(0, Long))
        h = New ASObject
        h("Entity") = "tTaskSummary"
        h("icon") = "summaryTask"
        h("editIcon") = ""
        h("addIcon") = ""
        h("EntityKey") = OverrideNull(dr("SummaryTaskKey"), CType(0, Long))
        h("label") = OverrideNull((dr("SummaryTaskName")), "No Summary Task")
        currController = New ArrayList
        h("children") = currController
        aryTasks.Add(h)
      End If

      ' add the tasks
      h = New ASObject
      h("Entity") = "tTask"
      h("EntityKey") = dr("TaskKey")
      h("icon") = "detailTask"
      h("label") = dr("TaskName")
      h("editIcon") = "edit"
      h("addIcon") = "new"

      ' add the raw data values for the convenience of the updateHierarchyData method
      Dim raw As New ASObject
      ' Copies every column of the table into "Data", as the current-task tree does.
      For Each dc As DataColumn In dvTasks.Table.Columns
        raw(dc.ColumnName) = dr(dc.ColumnName)
      Next
      h("Data") = raw

      currController.Add(h)

    Next

  End Sub

  ''' <summary>
  ''' Adds no section or project nodes: summary-task nodes go straight into mainList, with tasks
  ''' beneath them. The summary key is not reset between projects. A summary key that shows up again
  ''' after a different key gets a second node.
  ''' </summary>
  Private Sub buildCompletedTaskTreeForProject(ByVal mainList As ArrayList, ByVal dvTasks As DataView)

    Dim currSummaryTaskKey As Long = -1
    Dim aryProjects As ArrayList = Nothing
    Dim currController As ArrayList = Nothing
    Dim h As ASObject

    dvTasks.Sort = "ProjectNumber,ProjectOrder"

    For Each dr As DataRowView In dvTasks

      ' On the first row, -1 never equals a key, so currController is set before any task is added
      ' to it.
      If currSummaryTaskKey <> OverrideNull(dr("SummaryTaskKey"), CType(0, Long)) Then
        currSummaryTaskKey = OverrideNull(dr("SummaryTaskKey"), CType(0, Long))
        h = New ASObject
        h("Entity") = "tTaskSummary"
        h("icon") = "summaryTask"
        h("editIcon") = ""
        h("addIcon") = ""
        h("EntityKey") = OverrideNull(dr("SummaryTaskKey"), CType(0, Long))
        h("label") = OverrideNull((dr("SummaryTaskName")), "No Summary Task")
        currController = New ArrayList
        h("children") = currController
        mainList.Add(h)
      End If

      ' add the tasks
      h = New ASObject
      h("Entity") = "tTask"
      h("EntityKey") = dr("TaskKey")
      h("icon") = "detailTask"
      h("label") = dr("TaskName")
      h("editIcon") = "edit"
      h("addIcon") = "new"

      ' add the raw data values for the convenience of the updateHierarchyData method
      Dim raw As New ASObject
      ' Stores the full row under "Data", the same as the other two builders.
      For Each dc As DataColumn In dvTasks.Table.Columns
        raw(dc.ColumnName) = dr(dc.ColumnName)
      Next
      h("Data") = raw

      currController.Add(h)

    Next

  End Sub

#End Region

End Class
