' Builds the desktop task tree sent back to the Flex client: a list of top-level nodes, each with
' display fields (label, icons, Entity, EntityKey) and optional "children" lists. getTaskTree adds
' the nodes in a fixed order: open time sheets, the user's activities, the user's to-do items,
' then current and, optionally, completed tasks built by buildCurrentTaskTree and
' buildCompletedTaskTree from the stored procedure results. All queries go through the shared sqlH
' helper, so parameters are cleared before each call. getCurrentWeek and getNextMonday sort a date
' into a day or week bucket relative to today.
Imports GALTEVIO.AppVars
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Partial Public Class Desktop

    Inherits RemoteObjectHandler

    Public Function getTaskTree(ByVal request As ASObject) As ASObject
        ' On a failed init the prepared response is returned at once and no query runs.
        If Not initRequest(request, True, False) Then Return response
        Dim tasksDS As DataSet
        Dim taskTV As DataView
        Dim assignDV As DataView
        Dim timeSheetDV As DataView
        Dim activityDV As DataView
        Dim taskIKids As ArrayList
        Dim taskASOBJ As ASObject
        Dim lastTimeSheetKey As Long
        Dim timeSheetDRV As DataRowView
        Dim includeTimeSheetData As Boolean
        Dim includeMyActivities As Boolean
        Dim includeMyToDo As Boolean
        Dim projectKey As Long
        Dim allTasks As New ArrayList
        ' Each include flag defaults to True when the client leaves it blank.
        includeTimeSheetData = OverrideBlank(parms("includeTimeSheetData"), True, "")
        includeMyActivities = OverrideBlank(parms("includeMyActivities"), True, "")
        includeMyToDo = OverrideBlank(parms("includeMyToDo"), True, "")
        projectKey = OverrideBlank(parms("projectKey"), 0, "")
        If projectKey > 0 Then
            ' If this is a project-based call, don't include additional stuff:
            includeTimeSheetData = False
            includeMyActivities = False
            includeMyToDo = False
        End If
        ' settings supplies PredComplete, DateRange, GroupBy and ShowCompleted for the task
        ' queries further down.
        Dim settings As ASObject = parms("settings")
        Dim styleSession As New DBSession
        styleSession.Load("style", companyKey, False)
        ' The company's style culture formats every date shown in the time sheet labels.
        Dim culture = styleSession.Culture
        ' Nodes added to allTasks after this assignment still end up in the tree the client
        ' receives.
        data("taskTree") = allTasks
        If includeTimeSheetData Then
            sqlH.RemoveParameters(False)
            sqlH.AddParameter("@UserKey", userKey, 0, 0)
            sqlH.AddParameter("@GetDetail", 1, 0, 0)
            sqlH.AddParameter("@IncludeProjectData", 1, 0, 0)
            timeSheetDV = sqlH.ExecuteDataView("sptTimeSheetGetList")
            Dim tsTask As New ASObject
            ' This header node is added even when the user has no open time sheets, and then it
            ' has no children list.
            tsTask("label") = "Open Time Sheets"
            tsTask("icon") = "menuMainTimesheets"
            tsTask("editIcon") = ""
            tsTask("addIcon") = "new"
            tsTask("Entity") = "Timesheets"
            allTasks.Add(tsTask)
            ' -1 marks "no sheet yet", so the total-hours suffix is written only when a real
            ' earlier sheet exists.
            lastTimeSheetKey = -1
            Dim timeSheetTotal As Double = 0
            If sqlH.Populated Then
                Dim tsTaskChildren As New ArrayList
                tsTask("children") = tsTaskChildren
                ' Rows come one per time entry, and each sheet's rows are grouped by consecutive
                ' TimeSheetKey. Each change of key closes the previous sheet's label and starts a
                ' new sheet node.
                For Each timeSheetDRV In timeSheetDV
                    If lastTimeSheetKey <> timeSheetDRV("TimeSheetKey") Then
                        If lastTimeSheetKey > 0 Then
                            ' Closes the previous sheet, e.g. entries of 2.5 and 1.25 hours make
                            ' its label end in " (3.75 hours)".
                            taskASOBJ("label") = OverrideBlank(taskASOBJ("label")) & " (" & Round(timeSheetTotal, 4) & " hours)"
                            timeSheetTotal = 0
                        End If
                        lastTimeSheetKey = timeSheetDRV("TimeSheetKey")
                        taskASOBJ = New ASObject
                        taskASOBJ("Entity") = "tTimeSheet"
                        taskASOBJ("EntityKey") = timeSheetDRV("TimeSheetKey")
                        ' A one-day sheet is labelled with the weekday and the date. A longer
                        ' sheet shows its start and end dates.
                        If timeSheetDRV("StartDate") = timeSheetDRV("EndDate") Then
                            taskASOBJ("label") = CDate(timeSheetDRV("StartDate")).DayOfWeek.ToString & " " & ToLocalDate(timeSheetDRV("StartDate"), culture)
                        Else
                            taskASOBJ("label") = ToLocalDate(timeSheetDRV("StartDate"), culture) & " " & ToLocalDate(timeSheetDRV("EndDate"), culture)
                        End If
                        taskASOBJ("icon") = "menuMainTimesheets"
                        taskASOBJ("editIcon") = "actionsApprove"
                        taskASOBJ("addIcon") = "new"
                        tsTaskChildren.Add(taskASOBJ)
                    End If
                    Dim childTask As New ASObject
                    childTask("Entity") = "tTime"
                    childTask("EntityKey") = timeSheetDRV("TimeKey")
                    ' On a one-day sheet the date is already in the parent label, so the entry
                    ' shows only hours and project. Multi-day entries add their work date and put
                    ' the project on a new line.
                    If timeSheetDRV("StartDate") = timeSheetDRV("EndDate") Then
                        childTask("label") = OverrideNull(timeSheetDRV("ActualHours"), 0.0, 4) & " hours"
                        If OverrideNull(timeSheetDRV("ProjectNumberName")).length > 0 Then
                            childTask("label") = OverrideBlank(childTask("label")) & " " & OverrideNull(timeSheetDRV("ProjectNumberName"))
                        End If
                    Else
                        childTask("label") = OverrideNull(timeSheetDRV("ActualHours"), 0.0, 4) & " hours on " & ToLocalDate(timeSheetDRV("WorkDate"), culture)
                        If OverrideNull(timeSheetDRV("ProjectNumberName")).length > 0 Then
                            childTask("label") = OverrideBlank(childTask("label")) & vbLf & OverrideNull(timeSheetDRV("ProjectNumberName"))
                        End If
                    End If
                    childTask("icon") = "menuMainTimesheets"
                    childTask("editIcon") = "edit"
                    childTask("addIcon") = ""
                    ' Each sheet gets its own children list on its first row, and taskIKids then
                    ' points at that list for the rest of the sheet's rows.
                    If taskASOBJ("children") Is Nothing Then
                        taskIKids = New ArrayList
                        taskASOBJ("children") = taskIKids
                    End If
                    ' A row with no TimeKey is a sheet with no entries. It adds no child and no
                    ' hours, so the sheet shows "(0 hours)".
                    If Not OverrideNull(timeSheetDRV("TimeKey"), "") = "" Then
                        taskIKids.Add(childTask)
                        timeSheetTotal += OverrideNull(timeSheetDRV("ActualHours"), 0.0, 4)
                    End If
                Next
                ' The loop never closes the last sheet, so its total is appended here.
                If taskASOBJ IsNot Nothing Then
                    taskASOBJ("label") = OverrideBlank(taskASOBJ("label")) & " (" & Round(timeSheetTotal, 4) & " hours)"
                End If
            End If
        End If
        ' One activity query serves both the activity and the to-do sections, and each section
        ' narrows it with its own RowFilter.
        If includeMyActivities Or includeMyToDo Then
            sqlH.RemoveParameters(False)
            sqlH.AddParameter("@UserKey", userKey, 0, 0)
            sqlH.AddParameter("@CurDate", Today.ToShortDateString, 0, 0)
            sqlH.AddParameter("@IncludeAll", 1, 0, 0)
            sqlH.AddParameter("@NotAssignedToTask", 1, 0, 0)
            activityDV = sqlH.ExecuteDataView("sptActivityGetTodayList")
            If sqlH.Populated Then
                ' Sorting by ProjectNumber keeps each project's to-do rows together, which the
                ' project grouping loop below depends on.
                activityDV.Sort = "ProjectNumber, ActivityDate"
            End If
        End If
        If includeMyActivities Then
            Dim myActivities As New ASObject
            myActivities("label") = "My Activities"
            myActivities("Entity") = "Activities"
            myActivities("icon") = "menuCMActivities"
            myActivities("editIcon") = ""
            myActivities("addIcon") = "new"
            allTasks.Add(myActivities)
            ' Only plain activities go here. To-do rows are filtered separately below.
            activityDV.RowFilter = "ActivityEntity = 'Activity'"
            If activityDV.Count > 0 Then
                Dim mATaskKids As New ArrayList
                myActivities("children") = mATaskKids
                For Each activityDRV As DataRowView In activityDV
                    taskASOBJ = New ASObject
                    taskASOBJ("Entity") = "tActivity_Activity"
                    taskASOBJ("EntityKey") = activityDRV("ActivityKey")
                    taskASOBJ("label") = activityDRV("Subject")
                    taskASOBJ("icon") = "menuCMActivities"
                    taskASOBJ("editIcon") = "edit"
                    taskASOBJ("addIcon") = ""
                    mATaskKids.Add(taskASOBJ)
                Next
            End If
        End If
        If includeMyToDo And hasLab("ToDo") Then
            Dim myToDo As New ASObject
            myToDo("label") = "My To Do Items"
            myToDo("Entity") = "MyToDo"
            myToDo("icon") = "menuCMActivities"
            myToDo("editIcon") = ""
            myToDo("addIcon") = "new"
            allTasks.Add(myToDo)
            Dim mTDTaskKids As New ArrayList
            ' The children list is attached even when no to-do rows match.
            myToDo("children") = mTDTaskKids
            ' First pass: to-do items with no project become direct children of "My To Do Items".
            activityDV.RowFilter = "ActivityEntity = 'ToDo' AND ISNULL(ProjectKey, 0) = 0"
            If activityDV.Count > 0 Then
                For Each activityDRV As DataRowView In activityDV
                    ' Starting from the whole row sends every column of the activity to the
                    ' client. The display fields are then overwritten.
                    taskASOBJ = getASObjectFromDataRow(activityDRV.Row)
                    taskASOBJ("Entity") = "tActivity_ToDo"
                    taskASOBJ("EntityKey") = activityDRV("ActivityKey")
                    taskASOBJ("label") = activityDRV("Subject")
                    taskASOBJ("icon") = "menuPCToDo"
                    taskASOBJ("editIcon") = "edit"
                    taskASOBJ("addIcon") = ""
                    taskASOBJ("OriginalProjectKey") = activityDRV("ProjectKey")
                    mTDTaskKids.Add(taskASOBJ)
                Next
            End If
            ' Second pass: project to-do items not tied to a task are grouped under one tProject
            ' node per project.
            activityDV.RowFilter = "ActivityEntity = 'ToDo' AND ISNULL(ProjectKey, 0) > 0 AND ISNULL(TaskKey, 0) = 0"
            If activityDV.Count > 0 Then
                Dim lastProjectKey As Long = 0
                Dim mTDTaskKidsIKids As ArrayList
                For Each activityDRV As DataRowView In activityDV
                    ' A new project node starts whenever the key differs from the previous row's.
                    ' This relies on the ProjectNumber sort above keeping each project's rows
                    ' contiguous.
                    If lastProjectKey <> OverrideNull(activityDRV("ProjectKey"), 0) Then
                        lastProjectKey = activityDRV("ProjectKey")
                        taskASOBJ = New ASObject
                        taskASOBJ("Entity") = "tProject"
                        taskASOBJ("EntityKey") = activityDRV("ProjectKey")
                        taskASOBJ("label") = activityDRV("ProjectNumber") & " - " & activityDRV("ProjectName")
                        taskASOBJ("icon") = "menuPC"
                        taskASOBJ("editIcon") = "edit"
                        taskASOBJ("addIcon") = ""
                        taskASOBJ("ProjectNumber") = activityDRV("ProjectNumber")
                        taskASOBJ("ProjectName") = activityDRV("ProjectName")
                        mTDTaskKidsIKids = New ArrayList
                        taskASOBJ("children") = mTDTaskKidsIKids
                        mTDTaskKids.Add(taskASOBJ)
                    End If
                    ' The filter guarantees ProjectKey > 0, so mTDTaskKidsIKids has always been
                    ' set by the block above before this row is added.
                    taskASOBJ = getASObjectFromDataRow(activityDRV.Row)
                    taskASOBJ("Entity") = "tActivity_ToDo"
                    taskASOBJ("EntityKey") = activityDRV("ActivityKey")
                    taskASOBJ("label") = activityDRV("Subject")
                    taskASOBJ("icon") = "menuPCToDo"
                    taskASOBJ("editIcon") = "edit"
                    taskASOBJ("addIcon") = ""
                    taskASOBJ("OriginalProjectKey") = activityDRV("ProjectKey")
                    mTDTaskKidsIKids.Add(taskASOBJ)
                Next
            End If
        End If
        ' The connection stays open across the custom field setup and the two task queries, and is
        ' switched back to auto-close at the end.
        sqlH.AutoCloseConnection = False
        createCustomFields("NoCustomFields", "tTask", "", "1 = 0", "")
        createCustomFields("NoCustomFields", "tProject", "1 = 0", "", "")
        sqlH.RemoveParameters(False)
        sqlH.AddParameter("@UserKey", userKey, 0, 0)
        ' Current tasks use a DateRange default of 6, and the completed query further down uses 3.
        ' Both take PredComplete from settings, defaulting to 0.
        sqlH.AddParameter("@PredecessorsComplete", OverrideBlank(settings("PredComplete"), 0, ""), 0, 0)
        sqlH.AddParameter("@DateOption", OverrideBlank(settings("DateRange"), 6, ""), 0, 0)
        sqlH.AddParameter("@IncludeActivities", 1, 0, 0)
        sqlH.AddParameter("@Completed", 0, 0, 0)
        sqlH.AddParameter("@RestrictActivitiesToAssigned", 1, 0, 0)
        ' The result has two tables: tasks, and their assignments, which only the current task
        ' tree uses.
        tasksDS = sqlH.ExecuteDataset("sptTaskUserGetTaskList")
        If sqlH.Populated Then
            taskTV = tasksDS.Tables(0).DefaultView
            assignDV = tasksDS.Tables(1).DefaultView
            ' projectKey is passed through, so a project-based call builds its current task tree
            ' for that project.
            buildCurrentTaskTree("My Current Tasks", allTasks, taskTV, assignDV, OverrideBlank(settings("GroupBy"), 0, ""), projectKey)
        End If
        ' Completed tasks are fetched only when ShowCompleted is above 0, and they leave out
        ' activities.
        If OverrideBlank(settings("ShowCompleted"), 0, "") > 0 Then
            sqlH.RemoveParameters(False)
            sqlH.AddParameter("@UserKey", userKey, 0, 0)
            sqlH.AddParameter("@PredecessorsComplete", OverrideBlank(settings("PredComplete"), 0, ""), 0, 0)
            sqlH.AddParameter("@DateOption", OverrideBlank(settings("DateRange"), 3, ""), 0, 0)
            sqlH.AddParameter("@IncludeActivities", 0, 0, 0)
            sqlH.AddParameter("@Completed", 1, 0, 0)
            tasksDS = sqlH.ExecuteDataset("sptTaskUserGetTaskList")
            If sqlH.Populated Then
                taskTV = tasksDS.Tables(0).DefaultView
                buildCompletedTaskTree("Completed Tasks", allTasks, taskTV)
            End If
        End If
        sqlH.AutoCloseConnection = True
        Return response
    End Function

    ''' <summary>
    ''' Returns -3 for dates before today, -2 for today, and -1 for later this week. Otherwise it
    ''' returns the number of whole weeks from next Monday, so 0 is next week and 1 the week after.
    ''' </summary>
    Private Function getCurrentWeek(ByVal dte As DateTime) As Integer
        If dte < Today Then
            Return -3 ' Earlier
        ElseIf dte = Today Then
            Return -2 ' Today
        End If
        ' If today is a Wednesday, next Monday is 5 days away. A date 9 days out gives (9-5)\7 =
        ' 0, and a date 16 days out gives 11\7 = 1.
        Dim nextMonday = getNextMonday()
        If dte < nextMonday Then
            Return -1 ' This Week
        Else
            Return OverrideBlank(DateDiff(DateInterval.Day, nextMonday, dte) \ 7, 0, "")
        End If
    End Function

    ''' <summary>
    ''' Returns today itself when today is a Monday; otherwise it steps forward day by day, at most
    ''' six days.
    ''' </summary>
    Private Function getNextMonday() As Date
        Dim curDate As Date = Today
        While curDate.DayOfWeek <> DayOfWeek.Monday
            curDate = curDate.AddDays(1)
        End While
        Return curDate
    End Function

End Class
