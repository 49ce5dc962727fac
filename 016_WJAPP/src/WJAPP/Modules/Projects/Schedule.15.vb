Imports GALTEVIO.Framework
Imports WJAPP.modules.common
Imports System.Web
Imports nsoftware.IPWorksSSL
Imports System.Globalization
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Projects


Partial Class Schedule
    Inherits TransactionEntryBase
    Implements IValidation

    ''' <summary>
    ''' Works on the validation object passed ByRef, changing its field values and adding row errors
    ''' in place; returns True only when the row has no errors once the checks for its scope have
    ''' run.
    ''' </summary>
    Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
        Dim fnc As New GALTEVIO.Framework.Functions
        Dim partnerLimited As Boolean = False

        validation.errorColumn = "errors"

        ' Builds the schedule-direction lookup into the htScheduleDirections field only on the
        ' first call; later calls find the field set and exit at once.
        Call setupScheduleDirectionValues(validation)

        With validation
            partnerLimited = .s.RestrictToGLCompany
            ' These class fields are used later: the Assignments branch passes the companyKey
            ' field, not .companyKey, to validUser and validTeamMember.
            companyKey = .companyKey
            userKey = .userKey
            ' The constraint table depends on the row's ScheduleDirection, with 1 passed as the
            ' fallback argument. With direction 1, "As Soon As Possible" maps to 0; with any other
            ' direction, "As Late As Possible" maps to 0.
            Dim htTaskConstraintType As Hashtable = getConstraintTypeValues(validation, .getFieldValue("ScheduleDirection", 1))
            Dim htDayOfWeek As Hashtable = getConstraintDayOfWeek(validation)

            ' A scope other than Schedule or Assignments runs no checks here, so the result
            ' depends only on errors already on the row.
            If .fieldScope = validation.ValidationFieldScope.Schedule Then
                ' tActivity stuff
                .validDate("ActStart")

                ' The literal "Is Blank" clears the actual completion date and resets PercComp to
                ' 0 instead of being parsed as a date.
                If .getFieldValue("ActComplete").Length > 0 And .getFieldValue("ActComplete") = "Is Blank" Then
                    .setFieldValue("ActComplete", DBNull.Value)
                    .setFieldValue("PercComp", 0)
                Else
                    .validDate("ActComplete")
                End If

                If .getFieldValue("ActComplete").Length > 0 Then
                    .setFieldValue("PercComp", 100) ' the task is complete when the Actual Complete date is filled in.
                End If

                .validBoolean("AllowAllocatedHours", False)
                .validBoolean("AllowAnyone", False)

                .validDate("BaseComplete")
                .validDate("BaseStart")

                .validNumber("BCCommission", 0, False)
                .validLength("Comments", 4000)
                .validDate("ConstraintDate")

                ' if the calendar task constraint isn't a number, 
                ' then look it up as a 'static value' which could be 'As Soon As Possible' or 'Start No Later Than', etc.
                If Not IsNumeric(.getFieldValue("TaskConstraint")) Then
                    .validStaticValue("TaskConstraint", htTaskConstraintType, CShort(0))
                End If
                ' Constraint codes above 0 (Must Start On through Duration of Project) need a date
                ' to anchor to, so ConstraintDate becomes required; code 0 (ASAP or ALAP) does
                ' not. For example, "Start No Later Than" becomes 6, which requires
                ' ConstraintDate.
                If .columnExists("TaskConstraint") Then
                    If IsNumeric(.getFieldValue("TaskConstraint")) Then
                        If CDbl(.getFieldValue("TaskConstraint")) > 0 Then
                            .required("ConstraintDate")
                        End If
                    End If
                End If

                ' Either the day-name column or the ConstraintDayOfTheWeek column is checked
                ' against the same table, and the name column takes precedence when both exist;
                ' for example, "Monday" maps to 2 and "Any Day" maps to 0.
                If .columnExists("ConstraintDayOfTheWeekName") Then
                    .validStaticValue("ConstraintDayOfTheWeekName", htDayOfWeek, Nothing)
                Else
                    .validStaticValue("ConstraintDayOfTheWeek", htDayOfWeek, Nothing)
                End If

                .validLength("Description", 4000)
                .validNumber("DisplayOrder", 0, False)
                .validLength("DueBy", 200)
                .validDate("EventEnd")
                .validDate("EventStart")
                .validBoolean("ExcludeFromStatus", False)
                .validBoolean("HideFromClient", False)
                .validNumber("HourlyRate", 0, False)
                .validNumber("IOCommission", 0, False)
                .validNumber("Markup", 0, False)
                .validBoolean("MoneyTask", False)
                .validNumber("PercComp", 0, False)
                .validNumber("PercComplete", 0, False)
                .validBoolean("PercCompSeparate", False)
                .validDate("PlanComplete")
                .validNumber("PlanDuration", 0, False)
                .validDate("PlanStart")
                .validBoolean("PredecessorsComplete", False)
                ' Each setEntityKey call stores the key that the GALTEVIO.Framework.Functions
                ' lookup finds for the user-entered text, such as a priority name, under the key
                ' field.
                .setEntityKey("TaskPriorityKey", fnc.validTaskPriority(.companyKey, .getFieldValue("Priority"), True))
                .validLength("ProjectNumber", 100)
                .validNumber("ProjectOrder", 0, False)
                .validBoolean("ReviewedByTraffic", False)
                .validLength("ScheduleNote", 200)
                .validBoolean("ScheduleTask", True)
                .validBoolean("SendNotifications", False)
                .setEntityKey("ServiceKey", fnc.validService(.companyKey, .getFieldValue("ServiceKey")))
                .validBoolean("ShowDescOnEst", False)
                .validBoolean("ShowOnCalendar", False)
                .validBoolean("MustFinishOnPredComplete", False)
                ' The summary task is looked up within the row's ProjectKey, so a TaskID from
                ' another project does not resolve here.
                .setEntityKey("SummaryTaskKey", fnc.ValidTaskID(.getFieldValue("ProjectKey"), .getFieldValue("SummaryTaskKey")))

                ' tTask stuff
                .setFieldValue("TaskType", 2)

                ' Reads the constraint with -1 as the fallback, so both plan dates become required
                ' only when the value is below zero or the fallback is used.
                If .getFieldValue("TaskConstraint", -1) < 0 Then
                    ' these fields are required if the task constraint is 'Is Blank'.
                    .required("PlanStart")
                    .required("PlanComplete")
                End If

                .validLength("TaskID", 30)
                .validLength("TaskName", 300)
                .setEntityKey("TCProjectStatusKey", fnc.validProjectStatus(.companyKey, .getFieldValue("TCProjectStatusKey")))
                ' Unlike the other lookups here, the task status is resolved without the company
                ' key.
                .setEntityKey("TaskStatus", fnc.validTaskStatus(.getFieldValue("TaskStatus")))
                .validBoolean("Taxable", False)
                .validBoolean("Taxable2", False)
                .validBoolean("TrackBudget", False)
                .validBoolean("WorkAnyDay", False)
                .setEntityKey("WorkTypeKey", fnc.ValidBillingItem(.getFieldValue("WorkTypeKey"), .companyKey))

                .setEntityKey("TimelineSegmentKey", fnc.ValidTimelineSegment(.companyKey, .getFieldValue("TimelineSegmentKey")))
                .validBoolean("PercCompSeparate", False)

                ' predecessors
                Dim predecessors As New ArrayList
                ' Predecessors is a comma-separated list of TaskIDs, each with an optional lag in
                ' parentheses. For example, "A1(2),B3" gives two entries: {TaskKey of A1, Lag "2"}
                ' and {TaskKey of B3}.
                If .columnExists("Predecessors") Then
                    ' For efficiency (and encapsulation) we are going to format the predecessors here,
                    ' as well as later when we get ready to load the row.  The fact that the calendar
                    ' supports lags and leads generic complication.

                    For Each predecessor As String In .getFieldValue("Predecessors").Split(",")
                        Dim parsedPred As New ASObject
                        Dim lag As String
                        ' Both indexes are -1 when the entry has no parentheses, and the whole
                        ' entry is then taken as the TaskID.
                        Dim beginPxSufx As Integer = predecessor.IndexOf("(")
                        Dim endPxSufx As Integer = predecessor.IndexOf(")")
                        Dim x As Integer = 0
                        Dim TaskID As String
                        If beginPxSufx > -1 Then
                            TaskID = predecessor.Substring(0, beginPxSufx)
                        Else
                            TaskID = predecessor
                        End If
                        ' Each TaskID is resolved to a task key within the row's project before
                        ' any lag is read.
                        parsedPred.Add("TaskKey", fnc.ValidTaskID(.getFieldValue("ProjectKey"), TaskID))
                        ' A lag is read only when "(" is after the first character and ")" is
                        ' found. For "T10(-2)", the open index is 3 and the close index is 6, so
                        ' Substring(4, 2) gives "-2", which is stored as text. An entry such as
                        ' "(3)" has its "(" at index 0, so no lag is read.
                        If beginPxSufx > 0 And endPxSufx > 0 Then
                            lag = predecessor.Substring(beginPxSufx + 1, endPxSufx - (beginPxSufx + 1))
                            If IsNumeric(lag) Then
                                parsedPred.Add("Lag", lag)
                            Else
                                ' A non-numeric lag adds a row error, but the predecessor is still
                                ' added below, without a Lag entry.
                                .addRowError("The value '" + lag + "' in field Predecessors (lag) is not valid")
                            End If
                        End If
                        predecessors.Add(parsedPred)
                    Next

                End If

                ' Set even when the Predecessors column is absent, in which case it holds an empty
                ' array.
                .setFieldValue("predecessors", predecessors.ToArray)
                ' Copies the task's PercComp, including the 0 or 100 forced above, into
                ' PercComplete on the detail rows.
                .setValueOnEveryDetailRow("PercComplete", .getFieldValue("PercComp"))

            ElseIf .fieldScope = validation.ValidationFieldScope.Assignments Then

                ' When the import has a UserKey column, the user is resolved from UserID together
                ' with UserKey among all user types. Otherwise the UserID must resolve as a team
                ' member of the row's project.
                If .columnExists("UserKey") Then
                    .setEntityKey("UserKey", fnc.validUser(companyKey, .getFieldValue("UserID"), UserType.All, -1, .getFieldValue("UserKey")))
                Else
                    .setEntityKey("UserKey", fnc.validTeamMember(companyKey, .getFieldValue("UserID"), .getFieldValue("ProjectKey"), UserType.All, -1), False, "UserID")
                End If

                ' Assignment dates are checked apart from the task dates in the Schedule branch.
                .validDate("APlanComplete")
                .validDate("APlanStart")
                .validDate("ActComplete")
                .validDate("ActStart")

                .validBoolean("ForceAPlanStartNull", False)
                .validBoolean("ForceAPlanCompleteNull", False)

                .validNumber("Hours", 0, False)
                .validBoolean("ManualAdjustment", False)
                .validNumber("PercComp", 0, False)
                .validBoolean("ReviewedByTraffic", False)

                .validLength("Comments", 4000)
                .setEntityKey("ServiceKey", fnc.validService(.companyKey, .getFieldValue("ServiceKey")))
            End If
        End With

        Return Not validation.rowErrorsExist
    End Function

    ''' <summary>
    ''' Fills in a missing row from parms("project"), then checks required fields by scope and
    ''' returns True when the row has no errors.
    ''' </summary>
    Public Function validateData(ByRef validation As Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData

        With validation
            If .row Is Nothing Then
                .row = parms("project")
            End If

            If .fieldScope = validation.ValidationFieldScope.Schedule Then
                .required("ProjectNumber")
                ' CampaignSegmentKey is required only when MultipleSegments compares equal to 1.
                If u.OverrideBlank(.getFieldValue("MultipleSegments"), 0, "") = 1 Then
                    .required("CampaignSegmentKey")
                End If
                .required("TaskName")

            ElseIf .fieldScope = validation.ValidationFieldScope.Assignments Then

                ' A row whose Action, UserKey and ServiceKey all compare equal to "" counts as
                ' having no assignment: AssignmentsExist is set to False and no error is added.
                If u.OverrideBlank(validation.row("Action"), "") = "" And u.OverrideBlank(validation.row("UserKey"), "") = "" And u.OverrideBlank(validation.row("ServiceKey"), "") = "" Then
                    .setFieldValue("AssignmentsExist", False)
                Else
                    ' Make sure there is either a UserID or a Service ID on every row except for delete
                    If Not validation.row Is Nothing Then
                        ' New rows (no Action) and rows with any Action other than "delete" both
                        ' need a user or a service; delete rows are not checked, because they are
                        ' being removed.
                        If (validation.row("Action") Is Nothing) Or (validation.row("Action") = "") Then
                            ' if there is no action, then this is a new row.
                            If u.OverrideBlank(validation.row("UserKey"), "") = "" And u.OverrideBlank(validation.row("ServiceKey"), "") = "" Then
                                ' this row is incomplete.
                                .addRowError("Either a service or a user is required.")
                            End If
                        ElseIf validation.row("Action") <> "delete" Then
                            ' if the action is not a delete, then check to see if the service or user is blank, either one is ok.
                            If u.OverrideBlank(validation.row("UserKey"), "") = "" And u.OverrideBlank(validation.row("ServiceKey"), "") = "" Then
                                ' this row is incomplete.
                                .addRowError("Either a service or a user is required.")
                            End If
                        End If
                    End If 'row is not null
                End If
            End If
        End With

        Return Not validation.rowErrorsExist
    End Function

    ''' <summary>
    ''' Both the descriptive label and its numeric text are accepted, so "From Project Completion"
    ''' and "2" both map to 2.
    ''' </summary>
    Private Sub setupScheduleDirectionValues(ByRef validation As Validation)
        If Not htScheduleDirections Is Nothing Then Exit Sub
        htScheduleDirections = New Hashtable

        With validation
            .addStaticValue(htScheduleDirections, "From Project Start", 1)
            .addStaticValue(htScheduleDirections, "From Project Completion", 2)
            .addStaticValue(htScheduleDirections, "1", 1)
            .addStaticValue(htScheduleDirections, "2", 2)
        End With
    End Sub

    ''' <summary>
    ''' A new table is built on each call, unlike the cached direction table, because the label for
    ''' code 0 changes with the direction. Codes 1 to 7 are the same for both directions.
    ''' </summary>
    Private Function getConstraintTypeValues(ByRef validation As Validation, scheduleDirection As Int16) As Hashtable
        Dim htTaskConstraint As New Hashtable
        With validation
            If scheduleDirection = 1 Then
                .addStaticValue(htTaskConstraint, "As Soon As Possible", 0)
            Else
                .addStaticValue(htTaskConstraint, "As Late As Possible", 0)
            End If
            .addStaticValue(htTaskConstraint, "Must Start On", 1)
            .addStaticValue(htTaskConstraint, "Must Finish On", 2)
            .addStaticValue(htTaskConstraint, "Finish No Earlier Than", 3)
            .addStaticValue(htTaskConstraint, "Finish No Later Than", 4)
            .addStaticValue(htTaskConstraint, "Start No Earlier Than", 5)
            .addStaticValue(htTaskConstraint, "Start No Later Than", 6)
            .addStaticValue(htTaskConstraint, "Duration of Project", 7)
        End With

        Return htTaskConstraint
    End Function

    ''' <summary>
    ''' Rebuilt on each call. Sunday to Saturday map to 1 to 7, and 0 means any day.
    ''' </summary>
    Private Function getConstraintDayOfWeek(ByRef validation As Validation) As Hashtable
        Dim htDayOfWeek As New Hashtable
        With validation
            .addStaticValue(htDayOfWeek, "Any Day", 0)
            .addStaticValue(htDayOfWeek, "Sunday", 1)
            .addStaticValue(htDayOfWeek, "Monday", 2)
            .addStaticValue(htDayOfWeek, "Tuesday", 3)
            .addStaticValue(htDayOfWeek, "Wednesday", 4)
            .addStaticValue(htDayOfWeek, "Thursday", 5)
            .addStaticValue(htDayOfWeek, "Friday", 6)
            .addStaticValue(htDayOfWeek, "Saturday", 7)
        End With

        Return htDayOfWeek
    End Function

    ''' <summary>
    ''' Expects schedule("data") to hold the DataTables "tasks" and "projectTaskUserData". Returns
    ''' one ASObject per task row, each holding a "taskUser" list of that task's assignment rows.
    ''' </summary>
    Public Function getTasksFromASObject(ByRef schedule As ASObject) As ArrayList
        Dim rtn As New ArrayList
        Dim task As ASObject
        Dim userAssignment As ASObject
        Dim dtTask As DataTable = schedule("data")("tasks")
        Dim dtTaskUser As DataTable = schedule("data")("projectTaskUserData")
        Dim dvTaskUser As New DataView(dtTaskUser)
        Dim taskUserAssignments As New ArrayList

        For Each dr As DataRow In dtTask.Rows
            task = New ASObject
            For Each dc As DataColumn In dtTask.Columns
                ' TaskID is checked first, so a numeric-looking ID such as "10" stays text instead
                ' of going through the numeric branch below.
                If dc.ColumnName.ToLower = "taskid" Then
                    task.Add(API.APIBase.toCamelCase(dc.ColumnName), u.OverrideBlank(dr(dc.ColumnName), ""))
                ElseIf dc.ColumnName.ToLower.EndsWith("key") Then
                    task.Add(API.APIBase.toCamelCase(dc.ColumnName), API.APIBase.Encrypt(u.OverrideBlank(dr(dc.ColumnName), 0, "")))
                Else
                    ' Byte columns are kept out of the numeric branch even when their values are
                    ' numeric, and go through the plain branch.
                    If IsNumeric(dr(dc.ColumnName)) And dc.DataType.Name.ToLower <> "byte" Then
                        task.Add(API.APIBase.toCamelCase(dc.ColumnName), u.OverrideBlank(dr(dc.ColumnName), 0.0, "", 2))
                    Else
                        task.Add(API.APIBase.toCamelCase(dc.ColumnName), u.OverrideBlank(dr(dc.ColumnName), ""))
                    End If
                End If
            Next

            ' -- Add taskUser Data --
            taskUserAssignments = New ArrayList
            ' One DataView is reused and its filter is replaced for each task, so dvTaskUser(i)
            ' below walks only this task's assignment rows.
            dvTaskUser.RowFilter = "TaskKey = " + dr("TaskKey").ToString
            For i As Integer = 0 To dvTaskUser.Count - 1
                userAssignment = New ASObject
                ' Assignment columns get the same key and numeric handling as task columns, but
                ' without the TaskID or byte cases.
                For Each dc As DataColumn In dvTaskUser.Table.Columns               'TaskUser table
                    If dc.ColumnName.ToLower.EndsWith("key") Then
                        userAssignment.Add(API.APIBase.toCamelCase(dc.ColumnName), API.APIBase.Encrypt(u.OverrideBlank(dvTaskUser(i)(dc.ColumnName), 0, "")))
                    Else
                        If IsNumeric(dvTaskUser(i)(dc.ColumnName)) Then
                            userAssignment.Add(API.APIBase.toCamelCase(dc.ColumnName), u.OverrideBlank(dvTaskUser(i)(dc.ColumnName), 0.0, "", 2))
                        Else
                            userAssignment.Add(API.APIBase.toCamelCase(dc.ColumnName), u.OverrideBlank(dvTaskUser(i)(dc.ColumnName), ""))
                        End If
                    End If
                Next

                taskUserAssignments.Add(userAssignment)
            Next
            ' Added even when the task has no assignments, so the client receives an empty list
            ' rather than no property.
            task.Add("taskUser", taskUserAssignments)

            rtn.Add(task)
        Next

        Return rtn
    End Function

    ''' <summary>
    ''' Unlike getTasksFromASObject, this uses u.Encrypt for key columns and the private
    ''' toCamelCase, and it passes date values through unchanged. Ignored names are compared after
    ''' lowercasing the column name, so the list must hold lowercase names: "taskkey" drops the
    ''' TaskKey column, but "TaskKey" would not match.
    ''' </summary>
    Protected Function getArrayListFromDataTable(dt As DataTable, Optional ignoreFieldList As ArrayList = Nothing) As ArrayList
        Dim rtn As New ArrayList
        Dim ob As ASObject

        For Each dr As DataRow In dt.Rows
            ob = New ASObject
            For Each dc As DataColumn In dt.Columns
                If dc.ColumnName.ToLower.EndsWith("key") Then
                    If ignoreFieldList IsNot Nothing Then
                        If Not ignoreFieldList.Contains(dc.ColumnName.ToLower) Then
                            ob.Add(toCamelCase(dc.ColumnName), u.Encrypt(u.OverrideBlank(dr(dc.ColumnName), 0, ""), True, False, False))
                        End If
                    Else
                        ob.Add(toCamelCase(dc.ColumnName), u.Encrypt(u.OverrideBlank(dr(dc.ColumnName), 0, ""), True, False, False))
                    End If
                Else
                    ' The numeric test comes before the date test, so a value that passes both is
                    ' formatted as a number.
                    If IsNumeric(dr(dc.ColumnName)) Then
                        If ignoreFieldList IsNot Nothing Then
                            If Not ignoreFieldList.Contains(dc.ColumnName.ToLower) Then
                                ob.Add(toCamelCase(dc.ColumnName), u.OverrideBlank(dr(dc.ColumnName), 0.0, "", 2))
                            End If
                        Else
                            ob.Add(toCamelCase(dc.ColumnName), u.OverrideBlank(dr(dc.ColumnName), 0.0, "", 2))
                        End If
                    ElseIf IsDate(dr(dc.ColumnName)) Then
                        If ignoreFieldList IsNot Nothing Then
                            If Not ignoreFieldList.Contains(dc.ColumnName.ToLower) Then
                                ob.Add(toCamelCase(dc.ColumnName), dr(dc.ColumnName))
                            End If
                        Else
                            ob.Add(toCamelCase(dc.ColumnName), dr(dc.ColumnName))
                        End If
                    Else
                        If ignoreFieldList IsNot Nothing Then
                            If Not ignoreFieldList.Contains(dc.ColumnName.ToLower) Then
                                ob.Add(toCamelCase(dc.ColumnName), u.OverrideBlank(dr(dc.ColumnName), ""))
                            End If
                        Else
                            ob.Add(toCamelCase(dc.ColumnName), u.OverrideBlank(dr(dc.ColumnName), ""))
                        End If
                    End If
                End If
            Next
            rtn.Add(ob)
        Next

        Return rtn
    End Function

    ''' <summary>
    ''' Lowercases only the first character: "TaskKey" becomes "taskKey" and "ID" becomes "iD".
    ''' </summary>
    Private Function toCamelCase(val As String) As String
        Return val.Substring(0, 1).ToLower + val.Substring(1)
    End Function


    Public Function updateToDo(ByVal request As ASObject) As ASObject

        ' Initialize call
        If Not initRequest(request, True, False) Then
            Return response
        End If

        Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0, "")
        Dim projectNumber As String = f.GetProjectNumber(projectKey)
        Dim km As New KeyMap

        ' Add an activity entry for each todo item
        For Each todo As ASObject In parms("todos")
            Dim activityKey As Long = u.OverrideBlank(todo("ActivityKey"), 0, "")
            Dim todoKey As Long = u.OverrideBlank(todo("ActivityKey"), 0, "")

            If (activityKey > 0) And Not checkAccess("tActivity", activityKey, "", True, False, False, "") Then
                appendError("Can not update todo", activityKey)
                Continue For
            End If

            Dim markedasComplete As Integer = u.OverrideBlank(todo("MarkedCompleted"), 0, "")
            Dim taskKey As Long = u.OverrideBlank(todo("TaskKey"), 0, "")
            Dim asignedUser As Long = u.OverrideBlank(todo("AssignedUserKey"), 0, "")

            ' a todo without an activity key is added as a new activity related to the project
            Dim isUpdatingActivity As Boolean = False

            ' Despite its name, the flag is set when there is no existing activity key, so it
            ' marks a to-do being added.
            If activityKey <= 0 Then
                isUpdatingActivity = True
            End If

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@ActivityKey", activityKey)
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@ProjectKey", projectKey)
            d.AddParameter("@TaskKey", taskKey)
            d.AddParameter("@Subject", u.DBValue(u.OverrideBlank(todo("Subject"))))
            d.AddParameter("@Completed", u.OverrideBlank(todo("Completed"), 0, ""))
            d.AddParameter("@ActivityStatusKey", u.DBValue(u.OverrideBlank(todo("ActivityStatusKey"), 0, ""), 0))
            d.AddParameter("@ActivityTypeKey", u.DBValue(u.OverrideBlank(todo("ActivityTypeKey"), 0, ""), 0))
            d.AddParameter("@AssignedUserKey", u.DBValue(asignedUser, 0))
            d.ExecNonQuery("sptActivityUpdateToDoSimple")
            ' From here on, activityKey holds d.ReturnValue, so the logging, the key map, the
            ' email and the sync use the saved activity's key.
            activityKey = d.ReturnValue

            If isUpdatingActivity Then
                If taskKey > 0 Then
                    f.LogEvent(userKey, "Activity", activityKey, "ToDo Added", projectKey, "To Do added Subject """ + u.OverrideBlank(todo("Subject")) + """", projectNumber)
                Else
                    f.LogEvent(userKey, "Activity", activityKey, "Project ToDo Added", projectKey, "To Do added Subject """ + u.OverrideBlank(todo("Subject")) + """", projectNumber)

                End If
            End If

            ' Completion is logged only when MarkedCompleted is 1; the Completed value passed to
            ' the procedure is read from a separate field.
            If markedasComplete = 1 Then
                If taskKey > 0 Then
                    f.LogEvent(userKey, "Activity", activityKey, "ToDo Completed", projectKey, "To Do Completed Subject """ + u.OverrideBlank(todo("Subject")) + """", projectNumber)
                Else
                    f.LogEvent(userKey, "Activity", activityKey, "Project ToDo Completed", projectKey, "Project To Do Completed Subject """ + u.OverrideBlank(todo("Subject")) + """", projectNumber)
                End If
            End If

            Dim activityOb As New ASObject
            activityOb("ActivityKey") = activityKey
            km.addKey("todoItems", todoKey, activityKey)

            ' Send notification about the added or completed to-do.
            If isUpdatingActivity Or markedasComplete = 1 Then
                Dim emailSubject As String = ""
                If isUpdatingActivity Then
                    emailSubject = "A to-do item has been added"
                Else
                    emailSubject = "A to-do item has been completed"
                End If
                Dim cActivity As New Framework.CommonObjects.ActivityCore
                cActivity.userKey = userKey
                cActivity.companyKey = companyKey
                cActivity.sendEmailNotification(activityKey, emailSubject)
            End If

            'sync
            WJAPP.Modules.Project.ToDo.toDoUpdatedRTN(companyKey, userKey, activityKey, projectKey)

        Next

        ' Return data
        data("keyMap") = km.getList
        Return setResponse()

    End Function


End Class
End Namespace
