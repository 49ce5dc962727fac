' Serves the client's To Do activities: it reads a single item, its details and comments, and
' builds nested trees of To Do items. Each public function follows the same pattern: it calls
' initRequest, reads request values from parms, fills the shared parameter list on d, runs a
' stored procedure or text query, and returns setResponse(). If initRequest fails, it returns the
' bare response instead. The tree builders return nested ASObject nodes with Entity, EntityKey and
' children keys. Each node has an Entity of tProject, tTask, tUser or tActivity_ToDo. The update
' and delete functions also write event log entries, reschedule projects and maintain task-user
' and email-recipient rows.
Imports GALTEVIO.Framework
Imports System.Data
Imports System.Math
Imports com.TheSilentGroup.Fluorine

Namespace Project

    ''' <summary>
    ''' Specialises the inherited sales Activity module for To Do items, reusing its request,
    ''' response, data-access and helper members such as d, parms, data, addTable and
    ''' getASObjectFromDataRow.
    ''' </summary>
    Public Class ToDo
        Inherits GALTEVIO.Modules.sales.Activity

        Protected Overrides ReadOnly Property activityEntity As String
            Get
                Return "ToDo"
            End Get
        End Property

        ''' <summary>
        ''' Returns one To Do item as a table, loaded by sptActivityGetToDo for the logged-in user.
        ''' </summary>
        Public Function getToDo(ByVal request As ASObject) As ASObject

            If initRequest(request) Then

                d.RemoveParameters()
                ' A missing or blank ActivityKey falls back to 0 through OverrideBlank rather than
                ' failing.
                d.AddParameter("@ActivityKey", OverrideBlank(parms("ActivityKey"), 0L, ""))
                d.AddParameter("@LoggedUserKey", userKey)
                addTable(d.ExecuteDataTable("sptActivityGetToDo"))

                Return setResponse()

            End If

            Return response

        End Function

        Public Function getToDoList(ByVal request As ASObject) As ASObject

            If initRequest(request) Then

                Dim fn As New GALTEVIO.Framework.Functions
                Dim toDoCount As Long = 0

                ' Any Entity other than "tTask", including project entities, takes the project
                ' branch below; a missing Entity defaults to the task branch.
                Dim entity As String = OverrideBlank(parms("Entity"), "tTask")
                Dim entityKey As Long = OverrideBlank(parms("EntityKey"), 0L, "")
                If entity = "tTask" Then
                    Dim taskRow As DataRow = fn.GetTaskRow(entityKey)
                    If taskRow IsNot Nothing Then
                        Dim treeArray As New ArrayList()
                        Dim tree As New ASObject

                        treeArray.Add(tree)
                        tree("Entity") = "tTask"
                        ' The root node is the task itself, and its children list is the per-user
                        ' group nodes created in the loop below.
                        tree("EntityKey") = taskRow("TaskKey")
                        tree("Subject") = taskRow("TaskName")
                        tree("DisplayCheckBox") = "Task"
                        tree("editIcon") = ""
                        tree("TaskKey") = taskRow("TaskKey")
                        Dim toDoArray As New ArrayList()

                        tree("children") = toDoArray

                        d.RemoveParameters()
                        d.AddParameter("@CompanyKey", companyKey)
                        ' Entity and EntityKey are passed straight from parms here, not the
                        ' defaulted entity/entityKey values computed above.
                        d.AddParameter("@Entity", parms("Entity"))
                        d.AddParameter("@EntityKey", parms("EntityKey"))
                        d.AddParameter("@UserKey", DBValue(OverrideBlank(parms("UserKey"), 0L, ""), 0L))
                        d.AddParameter("@LoggedUserKey", userKey)
                        d.AddParameter("@OnlyNullTaskKeys", BoolToDB(OverrideBlank(parms("OnlyNullTaskKeys"), False, "")))
                        d.AddParameter("@Completed", DBValue(OverrideBlank(parms("ExcludeCompleted"), -1L, ""), -1L))
                        Dim dv As DataView = d.ExecuteDataView("sptActivityGetToDoList")
                        ' Starting at -1 makes the first row always open a user node, provided no
                        ' row has an AssignedUserKey of -1.
                        Dim assignedUserKey As Long = -1
                        If dv.Count > 0 Then
                            toDoCount = dv.Count
                        Else
                            toDoCount = 0
                        End If
                        ' Grouping depends on this sort. A new user node starts whenever
                        ' AssignedUserKey differs from the previous row, so one user's rows must
                        ' be adjacent. Sorting by AssignedUserKey after the name keeps users with
                        ' the same name apart.
                        dv.Sort = "AssignedUserName,AssignedUserKey,DisplayOrder"
                        Dim userArray As ArrayList = Nothing
                        ' Each row either opens a new user group and then becomes its first child,
                        ' or is appended to the current userArray. This is why userArray is always
                        ' set before the first Add.
                        For Each drv As DataRowView In dv
                            Dim assUserKey As Long = OverrideNull(drv("AssignedUserKey"), 0L)
                            ' Null keys are read as 0 by OverrideNull, so null and 0 fall into the
                            ' same group. Rows sorted as (Ann,5),(Ann,5),(Bob,7) yield two user
                            ' nodes, holding two and one items.
                            If assignedUserKey <> assUserKey Then
                                assignedUserKey = assUserKey
                                tree = New ASObject()
                                toDoArray.Add(tree)
                                tree("Entity") = "tUser"
                                tree("UserKey") = OverrideBlank(drv("AssignedUserKey"), 0L, "")
                                ' Key 0 marks unassigned items, so the group gets the fixed
                                ' "Unassigned" subject instead of a user name.
                                If OverrideBlank(drv("AssignedUserKey"), 0L, "") = 0 Then
                                    tree("Subject") = "Unassigned"
                                Else
                                    tree("Subject") = OverrideNull(drv("AssignedUserName"))
                                End If
                                tree("DisplayCheckBox") = "User"
                                tree("AssignedUserKey") = OverrideBlank(drv("AssignedUserKey"), 0L, "")
                                ' The group node copies task fields from the first row that opened
                                ' it; later rows in the same group do not change them.
                                tree("UserTaskKey") = OverrideBlank(drv("TaskKey"), 0L, "")
                                tree("UserTaskID") = drv("TaskID")
                                tree("UserTaskName") = drv("TaskName")
                                tree("editIcon") = ""
                                userArray = New ArrayList()
                                tree("children") = userArray
                            End If

                            ' Each To Do node starts as a copy of all columns of its data row, and
                            ' the fixed tree keys below are then added or overwritten on top of
                            ' it.
                            tree = getASObjectFromDataRow(drv.Row)
                            userArray.Add(tree)
                            tree("Entity") = "tActivity_ToDo"
                            tree("EntityKey") = drv("ActivityKey")
                            tree("AssignedUserKey") = OverrideBlank(drv("AssignedUserKey"), 0L, "")
                            ' Original* keys keep the values as loaded, so the client can compare
                            ' them with edited AssignedUserKey or TaskKey values later.
                            tree("OriginalAssignedUserKey") = OverrideBlank(drv("AssignedUserKey"), 0L, "")
                            tree("Subject") = drv("Subject")
                            tree("DisplayCheckBox") = "ToDo"
                            tree("TaskKey") = OverrideNull(drv("TaskKey"), 0L)
                            tree("editIcon") = "edit"
                            tree("toolTip") = "Edit To Do item"
                            tree("OriginalTaskKey") = OverrideNull(drv("TaskKey"), 0L)
                        Next

                        ' The result is a one-element list whose only entry is the task node.
                        data("tree") = treeArray

                    End If
                Else
                    ' Project branch: the output list holds the project node first, followed by
                    ' one sibling node per task that has To Do items. Project-level items are
                    ' grouped by user under the project node.
                    Dim project As DataRow = fn.GetProjectRow(entityKey)
                    If project IsNot Nothing Then
                        Dim branch As New ArrayList()
                        Dim tree As New ASObject

                        branch.Add(tree)
                        tree("Entity") = "tProject"
                        tree("EntityKey") = project("ProjectKey")
                        ' TaskKey 0 on the project node distinguishes it from task nodes for the
                        ' client.
                        tree("Subject") = "Project To Do items"
                        tree("DisplayCheckBox") = "Project"
                        tree("editIcon") = ""
                        tree("ProjectNumber") = project("ProjectNumber")
                        tree("ProjectName") = project("ProjectName")
                        tree("TaskKey") = 0

                        d.RemoveParameters()
                        d.AddParameter("@ProjectKey", entityKey)
                        d.AddParameter("@UserKey", OverrideBlank(parms("userKey"), -1L, ""))
                        d.AddParameter("@VisibleToClientOnly", OverrideBlank(parms("visibleToClientOnly"), 0L, ""))
                        d.AddParameter("@ExcludeCompletedActivities", DBValue(OverrideBlank(parms("ExcludeCompleted"), -1L, ""), -1L))
                        ' UseTaskToDo is fixed at 1 for this tree; getTaskList calls the same
                        ' procedure without it.
                        d.AddParameter("@UseTaskToDo", 1)
                        Dim ds As DataSet = d.ExecuteDataset("sptActivityGetToDoTaskList")
                        If ds IsNot Nothing Then
                            ' Exactly two result tables are expected, tasks first and then To Do
                            ' rows; any other shape leaves the branch holding only the project
                            ' node.
                            If ds.Tables.Count = 2 Then
                                Dim dvTasks As DataView = ds.Tables(0).DefaultView
                                Dim dvToDos As DataView = ds.Tables(1).DefaultView

                                ' assignedUserKey and userArray are shared by the project-level
                                ' loop and every task loop; each task loop resets the key to -1 so
                                ' grouping restarts per task.
                                Dim assignedUserKey As Long = -1
                                Dim userArray As ArrayList = Nothing

                                If dvToDos.Count > 0 Then
                                    toDoCount = dvToDos.Count
                                Else
                                    toDoCount = 0
                                End If

                                ' Add Project only ToDos
                                dvToDos.RowFilter = "TaskKey IS NULL"
                                dvToDos.Sort = "AssignedUserName,AssignedUserKey,DisplayOrder"
                                ' The project node only receives a children list when
                                ' project-level items exist.
                                If dvToDos.Count > 0 Then
                                    Dim treeArray As New ArrayList()
                                    tree("children") = treeArray
                                    For Each drv As DataRowView In dvToDos
                                        Dim assUserKey As Long = OverrideNull(drv("AssignedUserKey"), 0L)
                                        If assignedUserKey <> assUserKey Then
                                            assignedUserKey = assUserKey
                                            ' The tree variable is reused for user and item nodes
                                            ' here; the project node stays reachable through
                                            ' branch(0).
                                            tree = New ASObject()
                                            treeArray.Add(tree)
                                            tree("Entity") = "tUser"
                                            tree("UserKey") = OverrideBlank(drv("AssignedUserKey"), 0L, "")
                                            If OverrideBlank(drv("AssignedUserKey"), 0L, "") = 0 Then
                                                tree("Subject") = "Unassigned"
                                            Else
                                                tree("Subject") = OverrideNull(drv("AssignedUserName"))
                                            End If
                                            tree("DisplayCheckBox") = "User"
                                            tree("AssignedUserKey") = OverrideBlank(drv("AssignedUserKey"), 0L, "")
                                            tree("UserTaskKey") = OverrideBlank(drv("TaskKey"), 0L, "")
                                            tree("UserTaskID") = drv("TaskID")
                                            tree("UserTaskName") = drv("TaskName")
                                            tree("editIcon") = ""
                                            userArray = New ArrayList()
                                            tree("children") = userArray
                                        End If

                                        tree = getASObjectFromDataRow(drv.Row)
                                        userArray.Add(tree)
                                        tree("Entity") = "tActivity_ToDo"
                                        tree("EntityKey") = drv("ActivityKey")
                                        tree("AssignedUserKey") = OverrideBlank(drv("AssignedUserKey"), 0L, "")
                                        tree("OriginalAssignedUserKey") = OverrideBlank(drv("AssignedUserKey"), 0L, "")
                                        tree("Subject") = drv("Subject")
                                        tree("DisplayCheckBox") = "ToDo"
                                        tree("TaskKey") = OverrideNull(drv("TaskKey"), 0L)
                                        tree("icon") = ""
                                        tree("editIcon") = "edit"
                                        tree("toolTip") = "Edit To Do item"
                                        tree("OriginalTaskKey") = OverrideNull(drv("TaskKey"), 0L)

                                    Next
                                End If

                                'now add the tasks and their todos
                                Dim treeHash As New Hashtable()
                                ' Task rows are taken in the order the procedure returns them;
                                ' each task becomes a sibling of the project node, not a child.
                                For Each drv As DataRowView In dvTasks
                                    Dim taskKey As Long = OverrideNull(drv("TaskKey"), 0L)
                                    ' Resetting to -1 ensures the first To Do under each task
                                    ' opens a fresh user node, even when it has the same user as
                                    ' the last item of the previous task.
                                    assignedUserKey = -1
                                    ' The task node copies all columns of the task row before the
                                    ' tree keys are set.
                                    tree = getASObjectFromDataRow(drv.Row)
                                    Dim toDoArray As New ArrayList()
                                    tree("children") = toDoArray
                                    branch.Add(tree)
                                    tree("Entity") = "tTask"
                                    tree("EntityKey") = taskKey
                                    tree("editIcon") = ""
                                    tree("Subject") = drv("TaskName")
                                    tree("DisplayCheckBox") = "Task"

                                    ' Each pass replaces the previous RowFilter; for task key 42
                                    ' the view shows only rows matching "TaskKey = 42", sorted for
                                    ' grouping.
                                    dvToDos.RowFilter = "TaskKey = " & taskKey
                                    dvToDos.Sort = "AssignedUserName,AssignedUserKey,DisplayOrder"
                                    ' The Else branch only runs when the loop below never
                                    ' reassigned tree, so tree still refers to the task node added
                                    ' above.
                                    If dvToDos.Count > 0 Then
                                        For Each todoDRV As DataRowView In dvToDos
                                            Dim assUserKey As Long = OverrideNull(todoDRV("AssignedUserKey"), 0L)
                                            If assignedUserKey <> assUserKey Then
                                                assignedUserKey = assUserKey
                                                tree = New ASObject()
                                                toDoArray.Add(tree)
                                                tree("Entity") = "tUser"
                                                tree("UserKey") = OverrideBlank(todoDRV("AssignedUserKey"), 0L, "")
                                                If OverrideBlank(todoDRV("AssignedUserKey"), 0L, "") = 0 Then
                                                    tree("Subject") = "Unassigned"
                                                Else
                                                    tree("Subject") = OverrideNull(todoDRV("AssignedUserName"))
                                                End If
                                                tree("DisplayCheckBox") = "User"
                                                tree("AssignedUserKey") = OverrideBlank(todoDRV("AssignedUserKey"), 0L, "")
                                                tree("UserTaskKey") = OverrideBlank(todoDRV("TaskKey"), 0L, "")
                                                tree("UserTaskID") = todoDRV("TaskID")
                                                tree("UserTaskName") = todoDRV("TaskName")
                                                tree("editIcon") = ""
                                                userArray = New ArrayList()
                                                tree("children") = userArray
                                            End If

                                            tree = getASObjectFromDataRow(todoDRV.Row)
                                            userArray.Add(tree)
                                            tree("Entity") = "tActivity_ToDo"
                                            tree("EntityKey") = todoDRV("ActivityKey")
                                            tree("AssignedUserKey") = OverrideBlank(todoDRV("AssignedUserKey"), 0L, "")
                                            tree("OriginalAssignedUserKey") = OverrideBlank(todoDRV("AssignedUserKey"), 0L, "")
                                            tree("Subject") = todoDRV("Subject")
                                            tree("DisplayCheckBox") = "ToDo"
                                            tree("TaskKey") = OverrideNull(todoDRV("TaskKey"), 0L)
                                            tree("icon") = ""
                                            tree("editIcon") = "edit"
                                            tree("toolTip") = "Edit To Do item"
                                            tree("OriginalTaskKey") = OverrideNull(todoDRV("TaskKey"), 0L)

                                        Next
                                    Else
                                        ' Tasks with no To Do items are taken back out of the
                                        ' branch, so only tasks with items appear.
                                        branch.Remove(tree)
                                    End If
                                Next

                            End If
                        End If

                        ' When the procedure returned nothing or the wrong number of tables, the
                        ' tree is just the project node.
                        data("tree") = branch

                    End If

                End If

                response("ToDoCount") = toDoCount
                Return setResponse()

            End If

            Return response

        End Function

        ''' <summary>
        ''' Returns the logged-in user's actual hours and allocated hours on one task, plus the
        ''' service to book against. The service comes from the task-user record and falls back to
        ''' the user's own defaults from GetUserRow.
        ''' </summary>
        Public Function getTaskUserData(ByVal request As ASObject) As ASObject

            If initRequest(request) Then

                Dim fn As New GALTEVIO.Framework.Functions
                Dim taskKey As Long = OverrideBlank(parms("taskKey"), 0L, "")
                Dim query As String = ""
                ' The user row supplies the fallback service fields used in both branches below.
                Dim r As DataRow = fn.GetUserRow(userKey)

                'go get the actual hours
                query = "Select ISNULL(Sum(ActualHours), 0) as ActualHours from tTime with (index=IX_tTime_1, nolock) Where tTime.UserKey = " & userKey.ToString _
                        & " and (tTime.TaskKey = " & taskKey.ToString & " or tTime.DetailTaskKey = " & taskKey.ToString & " )"
                ' Time counts when the task is either the entry's TaskKey or its DetailTaskKey.
                ' ISNULL turns an empty sum into 0, so a user with no time gets 0 rather than
                ' null.
                Dim rActTime As DataRow = d.ExecuteDataRow(CommandType.Text, query)
                ' d.Populated is checked after each query, and actualHours is only set when it
                ' reports data.
                If d.Populated Then
                    response("actualHours") = OverrideNull(rActTime("ActualHours"), 0R, 2)
                End If

                'or go get allocated kours from the taskuser record
                query = "SELECT tu.Hours, s.ServiceKey, s.ServiceCode, s.Description" & _
                        " FROM tTaskUser tu (nolock) Left Outer Join" & _
                        " tService s (nolock) on tu.ServiceKey = s.ServiceKey" & _
                        " WHERE tu.TaskKey = " & taskKey.ToString & " AND tu.UserKey = " & userKey.ToString
                ' Service columns come through a left join, so a task-user row with no service
                ' still returns Hours and null service fields.
                Dim rTaskUser As DataRow = d.ExecuteDataRow(CommandType.Text, query)
                If d.Populated Then
                    response("allocatedHours") = OverrideNull(rTaskUser("Hours"), 0R, 2)
                    ' Each service field falls back on its own; for example, a row with Hours 4
                    ' and no service returns allocatedHours 4 with the user's default service key.
                    response("serviceKey") = OverrideNull(rTaskUser("ServiceKey"), OverrideNull(r("DefaultServiceKey"), 0L))
                    response("serviceCode") = OverrideNull(rTaskUser("ServiceCode"), OverrideNull(r("ServiceCode"), ""))
                    response("serviceDescription") = OverrideNull(rTaskUser("Description"), OverrideNull(r("ServiceDescription"), ""))
                Else
                    'no task user record exists
                    response("serviceKey") = OverrideNull(r("DefaultServiceKey"), 0L)
                    ' allocatedHours is left out of the response entirely when there is no
                    ' task-user record.
                    response("serviceCode") = OverrideNull(r("ServiceCode"), "")
                    response("serviceDescription") = OverrideNull(r("ServiceDescription"), "")
                End If

                Return setResponse()
            End If

            Return response

        End Function

        ''' <summary>
        ''' Loads the detail tables of one To Do item into named response tables.
        ''' </summary>
        Public Function getDetails(ByVal request As ASObject) As ASObject

            If initRequest(request) Then

                d.RemoveParameters()
                d.AddParameter("@ActivityKey", OverrideBlank(parms("activityKey"), 0L, ""))

                Dim ds As DataSet = d.ExecuteDataset("sptActivityGetToDoDetail")
                If ds IsNot Nothing Then
                    addTable(ds.Tables(0), "attachments")
                    addTable(ds.Tables(1), "emailTo")
                    addTable(ds.Tables(2), "employees")
                    ' The first three tables are read unconditionally; clientContacts is only
                    ' added when the procedure returns a fourth table.
                    If ds.Tables.Count > 3 Then
                        addTable(ds.Tables(3), "clientContacts")
                    End If
                End If

                Return setResponse()

            End If

            Return response

        End Function

        ''' <summary>
        ''' Returns the comments of one To Do item as a single table from
        ''' sptActivityGetToDoComments.
        ''' </summary>
        Public Function getComments(ByVal request As ASObject) As ASObject

            If initRequest(request) Then

                d.RemoveParameters()
                d.AddParameter("@ActivityKey", OverrideBlank(parms("activityKey"), 0L, ""))
                addTable(d.ExecuteDataTable("sptActivityGetToDoComments"))

                Return setResponse()

            End If

            Return response

        End Function

        ''' <summary>
        ''' Builds a project To Do tree without user grouping. Project-level items sit under the
        ''' project node, and tasks are nested by SummaryTaskKey, with each task node holding its
        ''' own To Do items.
        ''' </summary>
        Public Function getTaskList(ByVal request As ASObject) As ASObject

            If initRequest(request) Then

                ' An unknown or missing project yields no tree, but setResponse still runs.
                Dim projectKey As Long = OverrideBlank(parms("projectKey"), 0L, "")

                Dim fn As New GALTEVIO.Framework.Functions
                Dim projectRow As DataRow = fn.GetProjectRow(projectKey)
                If projectRow IsNot Nothing Then
                    Dim branch As New ArrayList()
                    Dim tree As New ASObject

                    branch.Add(tree)
                    tree("Entity") = "tProject"
                    tree("EntityKey") = projectRow("ProjectKey")
                    tree("label") = "Project To Do items"
                    tree("icon") = "menuPC"
                    tree("editIcon") = "new"
                    tree("toolTip") = "New Project To Do item"
                    tree("ProjectNumber") = projectRow("ProjectNumber")
                    tree("ProjectName") = projectRow("ProjectName")

                    d.RemoveParameters()
                    d.AddParameter("@ProjectKey", projectKey)
                    d.AddParameter("@UserKey", OverrideBlank(parms("userKey"), -1L, ""))
                    d.AddParameter("@VisibleToClientOnly", OverrideBlank(parms("visibleToClientOnly"), 0L, ""))
                    ' Unlike getToDoList, the exclude-completed flag is read from
                    ' excludeCompletedActivities and passed without DBValue.
                    d.AddParameter("@ExcludeCompletedActivities", OverrideBlank(parms("excludeCompletedActivities"), 0L, ""))
                    Dim ds As DataSet = d.ExecuteDataset("sptActivityGetToDoTaskList")
                    If ds IsNot Nothing Then
                        If ds.Tables.Count = 2 Then
                            Dim dvTasks As DataView = ds.Tables(0).DefaultView
                            Dim dvToDos As DataView = ds.Tables(1).DefaultView

                            'add Project only ToDos
                            dvToDos.RowFilter = "TaskKey IS NULL"
                            ' These items keep the view's default order, because no Sort is set
                            ' here.
                            If dvToDos.Count > 0 Then
                                Dim treeArray As New ArrayList()
                                tree("children") = treeArray
                                For Each drv As DataRowView In dvToDos
                                    ' Project-level item nodes are built from their data rows plus
                                    ' label, icon and edit keys.
                                    tree = getASObjectFromDataRow(drv.Row)
                                    treeArray.Add(tree)
                                    tree("Entity") = "tActivity_ToDo"
                                    tree("EntityKey") = drv("ActivityKey")
                                    tree("label") = drv("Subject")
                                    tree("icon") = "menuPCToDo"
                                    tree("editIcon") = "edit"
                                    tree("toolTip") = "Edit To Do item"
                                    tree("OriginalTaskKey") = OverrideNull(drv("TaskKey"), 0L)
                                Next
                            End If

                            'now add the tasks and their todos
                            Dim treeHash As New Hashtable()
                            ' Task nesting depends on row order. A task can only be attached to a
                            ' parent already stored in treeHash, and a task whose parent has not
                            ' been seen yet is added neither to the branch nor to a parent.
                            For Each drv As DataRowView In dvTasks
                                Dim taskKey As Long = OverrideNull(drv("TaskKey"), 0L)
                                Dim parentTaskKey As Long = OverrideNull(drv("SummaryTaskKey"), 0L)
                                tree = getASObjectFromDataRow(drv.Row)
                                Dim toDos As New ArrayList()
                                tree("children") = toDos
                                ' Keys are stored as strings; with duplicate task keys, the first
                                ' node keeps the hash entry.
                                If Not treeHash.Contains(taskKey.ToString()) Then
                                    treeHash.Add(taskKey.ToString(), tree)
                                End If
                                ' Tasks with no summary task (null reads as 0) go to the top level
                                ' alongside the project node.
                                If parentTaskKey > 0 Then
                                    If treeHash.Contains(parentTaskKey.ToString()) Then
                                        Dim todoTree As ASObject = treeHash(parentTaskKey.ToString())
                                        If todoTree IsNot Nothing Then
                                            ' The parent set its own "detailTask" icon when it was
                                            ' processed earlier, so this later overwrite marks it
                                            ' as a summary task and removes its edit icon.
                                            todoTree("icon") = "summaryTask"
                                            todoTree("editIcon") = ""
                                            todoTree("children").Add(tree)
                                        End If
                                    End If
                                Else
                                    branch.Add(tree)
                                End If

                                tree("Entity") = "tTask"
                                tree("EntityKey") = taskKey
                                ' Every task starts as a detail task; only a later child row
                                ' changes its parent's icon, as shown above.
                                tree("icon") = "detailTask"
                                tree("label") = drv("TaskName")
                                tree("editIcon") = "new"
                                tree("toolTip") = "New Task To Do item"

                                ' The filter is replaced per task; tasks with no items keep an
                                ' empty children list and stay in the tree.
                                dvToDos.RowFilter = "TaskKey = " & taskKey
                                If dvToDos.Count > 0 Then
                                    For Each todoDRV As DataRowView In dvToDos
                                        tree = getASObjectFromDataRow(todoDRV.Row)
                                        toDos.Add(tree)
                                        tree("Entity") = "tActivity_ToDo"
                                        tree("EntityKey") = todoDRV("ActivityKey")
                                        tree("label") = todoDRV("Subject")
                                        tree("icon") = "menuPCToDo"
                                        tree("editIcon") = "edit"
                                        tree("toolTip") = "Edit To Do item"
                                        tree("OriginalTaskKey") = OverrideNull(todoDRV("TaskKey"), 0L)
                                    Next
                                End If

                            Next

                        End If
                    End If

                    data("tree") = branch

                End If

                Return setResponse()

            End If

            Return response

        End Function

        ''' <summary>
        ''' Saves a To Do item through sptActivityUpdateToDo, then logs add and complete events. For
        ''' task items it either reschedules the project and sends notifications, or ensures the
        ''' assignee has a task-user record. Finally it rewrites the item's email recipients from
        ''' the emailTo list. The order matters because every later step uses the key returned by
        ''' the save.
        ''' </summary>
        Public Overrides Function update(request As ASObject) As ASObject

            If initRequest(request) Then

                Dim fn As New GALTEVIO.Framework.Functions
                Dim user As New DBSession
                user.Load("user", userKey)

                ' scheduleMode only suppresses the automatic task-user insert below.
                Dim scheduleMode As Boolean = OverrideBlank(parms("scheduleMode"), False, "")

                Dim obj As ASObject = parms("activity")
                ' Both completion flags are read from the submitted activity and go through Long
                ' into Integer variables; nonzero counts as set.
                Dim prevTaskCompleted As Integer = OverrideBlank(obj("TaskCompleted"), 0L, "")
                Dim prevMarkedCompleted As Integer = OverrideBlank(obj("MarkedCompleted"), 0L, "")
                Dim projectKey As Long = OverrideBlank(obj("ProjectKey"), 0L, "")
                Dim taskKey As Long = OverrideBlank(obj("TaskKey"), 0L, "")

                Dim assignedUserKey As Long = OverrideBlank(obj("AssignedUserKey"), 0L, "")
                Dim newToDo As Boolean = False

                Dim projectNumber As String = ""

                ''Check if we are adding a new ToDo item here
                If OverrideBlank(obj("ActivityKey"), 0L, "") = 0 Then
                    ' An ActivityKey of 0 or blank marks an insert, which decides whether the
                    ' "Added" log entry is written.
                    newToDo = True
                End If

                ''check if we have a project key, get the project number associated with it
                If projectKey > 0 Then
                    ' The project number is only looked up for a positive project key; otherwise
                    ' it stays an empty string in the log entries.
                    projectNumber = fn.GetProjectNumber(projectKey)
                End If

                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@ActivityKey", OverrideBlank(obj("ActivityKey"), 0L, ""))
                d.AddParameter("@UserKey", userKey)
                ' Keys are passed through DBValue with 0 as the second argument, whereas
                ' ActivityKey is passed as plain 0 for new items.
                d.AddParameter("@ProjectKey", DBValue(projectKey, 0L))
                d.AddParameter("@TaskKey", DBValue(taskKey, 0L))
                d.AddParameter("@AssignedUserKey", DBValue(assignedUserKey, 0L))
                d.AddParameter("@Subject", DBValue(OverrideBlank(obj("Subject"))))
                d.AddParameter("@Notes", DBValue(OverrideBlank(obj("Notes"))))
                d.AddParameter("@ActivityDate", DBDateValue(obj("ActivityDate")))
                d.AddParameter("@Completed", OverrideBlank(obj("Completed"), 0L, ""))
                d.AddParameter("@TaskCompleted", prevTaskCompleted)
                d.AddParameter("@RootActivityKey", OverrideBlank(obj("RootActivityKey"), 0L, ""))
                d.AddParameter("@ActivityTypeKey", OverrideBlank(obj("ActivityTypeKey"), 0L, ""))
                d.AddParameter("@VisibleToClient", OverrideBlank(obj("VisibleToClient"), 0L, ""))
                ' The stored procedure's return value is used as the activity key for logging, the
                ' response and the email update.
                d.ExecNonQuery("sptActivityUpdateToDo")

                Dim newActivityKey As Long = d.ReturnValue

                ''check if new todo is being added to the project
                If newToDo = True Then
                    ' A positive task key means a task-level item, and otherwise a project-level
                    ' item; the same split picks the wording of the completion log.
                    If taskKey > 0 Then
                        fn.LogEvent(userKey, "Activity", newActivityKey, "ToDo Added", projectKey, "ToDo added Subject: " & OverrideBlank(obj("Subject")), projectNumber)
                    Else
                        fn.LogEvent(userKey, "Activity", newActivityKey, "Project ToDo Added", projectKey, "ToDo added Subject: " & OverrideBlank(obj("Subject")), projectNumber)
                    End If
                End If

                ''check if todo is being completed
                If prevMarkedCompleted = 1 Then
                    ' A completion entry is logged whenever MarkedCompleted is 1 in the submitted
                    ' data, for new and existing items alike.
                    If taskKey > 0 Then
                        fn.LogEvent(userKey, "Activity", newActivityKey, "ToDo Completed", projectKey, "ToDo Completed Subject: " & OverrideBlank(obj("Subject")), projectNumber)
                    Else
                        fn.LogEvent(userKey, "Activity", newActivityKey, "Project ToDo Completed", projectKey, "Project ToDo Completed Subject: " & OverrideBlank(obj("Subject")), projectNumber)
                    End If
                End If

                response("ActivityKey") = newActivityKey

                If taskKey > 0 Then
                    ' Integer-to-Boolean conversion makes any nonzero TaskCompleted trigger
                    ' rescheduling and task-change notifications for the loaded user session.
                    If prevTaskCompleted Then
                        'project task has been completed
                        fn.RescheduleProject(projectKey)
                        Dim sched As New Schedule()
                        sched.SendTaskChangeNotifications(taskKey, companyKey, user)
                    Else
                        ' Only runs for real assignees outside schedule mode, and only when no
                        ' tTaskUser row links that user to the task.
                        If Not scheduleMode And assignedUserKey > 0 Then
                            Dim r As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT * FROM tTaskUser (nolock) WHERE TaskKey = " & taskKey & " AND UserKey = " & assignedUserKey)
                            If r Is Nothing Then
                                'no taskUser record exists.
                                d.RemoveParameters()
                                ' The new task-user row starts with no service, zero hours and
                                ' zero percent complete; the project is then rescheduled so the
                                ' new assignment takes effect.
                                d.AddParameter("TaskUserKey", 0)
                                d.AddParameter("UserKey", assignedUserKey)
                                d.AddParameter("TaskKey", taskKey)
                                d.AddParameter("ServiceKey", DBNull.Value)
                                d.AddParameter("Hours", 0)
                                d.AddParameter("PercComp", 0)
                                d.AddParameter("ActStart", DBNull.Value)
                                d.AddParameter("ActComplete", DBNull.Value)
                                d.AddParameter("ReviewedByTraffic", 0)
                                d.AddParameter("LoggedUserKey", userKey)
                                d.ExecNonQuery("sptTaskUserUpdate")
                                fn.RescheduleProject(projectKey)
                            End If

                        End If
                    End If

                End If

                '' Check for email to list
                Dim emailTo As Array = parms("emailTo")
                ' A missing emailTo list leaves recipients untouched, while an empty list still
                ' runs the email update with no user keys.
                If emailTo IsNot Nothing Then
                    ' Keeping the connection open keeps the session-scoped #UserKeys temporary
                    ' table alive until sptActivityEmailUpdateFromToDo reads it; closing between
                    ' calls would drop the table.
                    d.AutoCloseConnection = False
                    Dim query As String = "CREATE TABLE #UserKeys (UserKey int NULL)"
                    d.RemoveParameters()
                    d.ExecNonQuery(CommandType.Text, query, True)
                    ' Only positive UserKey values are inserted; blank or zero entries are
                    ' skipped.
                    If emailTo.Length > 0 Then
                        Dim i As Integer
                        For i = 0 To emailTo.Length - 1
                            Dim emailToObj As ASObject = emailTo(i)
                            Dim userKey2 As Long = OverrideBlank(emailToObj("UserKey"), 0L, "")
                            If userKey2 > 0 Then
                                query = "INSERT #UserKeys (UserKey) VALUES (" & userKey2 & ")"
                                d.ExecNonQuery(CommandType.Text, query, True)
                            End If
                        Next
                    End If
                    ' The procedure receives recipients only through #UserKeys, so it must run on
                    ' the same connection before auto-close is turned back on.
                    d.RemoveParameters()
                    d.AddParameter("@ActivityKey", newActivityKey)
                    d.ExecNonQuery("sptActivityEmailUpdateFromToDo")
                    d.AutoCloseConnection = True
                End If

                Return setResponse()

            End If

            Return response

        End Function

        ''' <summary>
        ''' Adds several activities through the inherited addMultipleFromHistoryInternal, then sends
        ''' one insert notification listing their subjects.
        ''' </summary>
        Public Overrides Function addMultipleFromHistory(ByVal request As ASObject) As ASObject

            If initRequest(request) Then

                addMultipleFromHistoryInternal()

                ' The inherited call is expected to leave the created items in
                ' response("returnList"); without that list no notification is sent.
                Dim outList As Array = response("returnList")
                If outList IsNot Nothing Then
                    Dim activityKey As Long
                    ' The notification is tied to the first created activity; an empty list leaves
                    ' the key at 0 and sends "<ul></ul>".
                    If outList.Length > 0 Then
                        activityKey = OverrideBlank(outList(0)("ActivityKey"), 0L, "")
                    End If
                    Dim notificationHTML As String = "<ul>"
                    Dim obj As ASObject
                    For Each obj In outList
                        ' Subjects are HTML-encoded, so a subject such as A & B becomes "<li>A
                        ' &amp; B</li>".
                        notificationHTML &= "<li>" & System.Net.WebUtility.HtmlEncode(CStr(OverrideBlank(obj("Subject")))) & "</li>"
                    Next
                    notificationHTML &= "</ul>"
                    sendEmailNotification(activityKey, "insert", notificationHTML)
                End If

                Return setResponse()

            End If

            Return response

        End Function

        ''' <summary>
        ''' Deletes a To Do item if the logged-in user holds the deleteActivities right. It logs the
        ''' deletion, removes the activity and its attachments, updates linked records, and reports
        ''' the outcome in data("deleted").
        ''' </summary>
        Public Overrides Function delete(ByVal request As ASObject) As ASObject

            If initRequest(request) Then

                Dim fn As New GALTEVIO.Framework.Functions
                Dim user As New DBSession()
                user.Load("user", userKey)

                ' The right is stored in the inherited canDeleteActivities field before it is
                ' checked.
                canDeleteActivities = fn.GetUserRight(userKey, "deleteActivities")

                If canDeleteActivities Then

                    Dim activityKey As Long = OverrideBlank(parms("ActivityKey"), 0L, "")
                    Dim projectKey As Long = OverrideBlank(parms("ProjectKey"), 0L, "")
                    Dim taskKey As Long = OverrideBlank(parms("TaskKey"), 0L, "")

                    d.RemoveParameters()
                    d.AddParameter("@ActivityKey", activityKey)
                    ' Links are read before the delete so updateLatestByLinks can still use them
                    ' after the activity row is gone.
                    Dim dt As DataTable = d.ExecuteDataTable("sptActivityGetLinks")

                    ' projectNumber stays Nothing when there is no positive project key.
                    Dim projectNumber As String
                    If projectKey > 0 Then
                        projectNumber = fn.GetProjectNumber(projectKey)
                    End If

                    If taskKey > 0 Then
                        ' Logging runs before the delete so the subject can still be read by
                        ' activity key; the project key argument is 0 in both variants.
                        fn.LogEvent(userKey, "Activity", activityKey, "Deleted ToDo", 0L, "ToDo deleted Subject: " & fn.GetActivitySubject(activityKey), projectNumber)
                    Else
                        fn.LogEvent(userKey, "Activity", activityKey, "Deleted Project ToDo", 0L, "Project ToDo deleted Subject: " & fn.GetActivitySubject(activityKey), projectNumber)
                    End If

                    d.RemoveParameters()
                    d.AddParameter("@ActivityKey", activityKey)
                    ' Attachments and links are handled after the activity delete, using the key
                    ' and the link table captured earlier.
                    d.ExecNonQuery("sptActivityDelete")
                    fn.DeleteAttachments("tActivity", activityKey, companyKey, userKey)
                    updateLatestByLinks(dt)
                    data.Add("deleted", True)

                Else

                    data.Add("deleted", False)

                End If

                ' Unlike the other functions, this returns response directly after setEndTime
                ' instead of calling setResponse.
                setEndTime()
                Return response

            End If

            Return response

        End Function

    End Class

End Namespace
