' Reassigns task-user rows to another user or service, records the changes and returns per-row
' results to the Flex client. It also adds email recipients to an activity, builds SQL for a
' temporary project-key table, and turns numeric markup and labor source codes into labels. Each
' request method starts with initRequest and reads its inputs from parms. Before every
' stored-procedure call the code clears the shared dbRWManager parameters. Results are returned
' through data or setResponse. In reassignTasksByPK, the first loop rewrites the assignments, and
' a second pass over the affected projects sends notifications and refreshes schedules.
Imports System.Web
Imports com.TheSilentGroup.Fluorine

Imports GALTEVIO.Framework
Imports WJAPP.Framework
Imports WJAPP.Framework.CommonObjects

Namespace WJAPP.Modules.Projects
Partial Public Class Production
    Inherits RemoteObjectHandler

    ''' <summary>
    ''' The sign of ToUserKey sets the target. A positive value is a user. Zero derives the name
    ''' from the row's existing service, or uses "Unassigned". A negative value is a negated service
    ''' key, so -12 means service 12. AddToTask=0 moves the assignment, while any other value adds a
    ''' new one and leaves the old row in place.
    ''' </summary>
    Function reassignTasksByPK(request As ASObject) As ASObject
        'constructor
        If Not initRequest(request, True) Then Return response

        'handle parms

        Dim ProjectUserKeys As String = ""
        Dim SelectedTasks As String = ""
        Dim TaskID As String = ""
        Dim NewUserTaskData As New ArrayList
        Dim NewTaskData As New ArrayList
        Dim newServiceKey As Int64
        ' The leading "0" keeps the later IN list from ever being empty. For example,
        ' SelectedTasks "5*a,9*b" builds "0,5,9".
        Dim fromServiceCode As String = "0"
        Dim fromServiceDescription As String = ""
        Dim dbSession As New DBSession()
        Dim dbFunctions As New Functions
        ' The current user's session is loaded so the customization check below can decide whether
        ' the new user's default service is used.
        dbSession.Load("user", userKey)

        SelectedTasks = parms("SelectedTasks")

        ProjectUserKeys = parms("SelectedTaskUserKeys")
        Dim newUserKey As Int64 = OverrideBlank(parms("ToUserKey"), 0, "")
        Dim removeUser As Integer = OverrideBlank(parms("RemoveUser"), 0, "")
        Dim addToTask As Integer = OverrideBlank(parms("AddToTask"), 0, "")
        Dim sendNotification As Integer = OverrideBlank(parms("SendNotification"), 0, "")
        Dim sendNotificationAMPM As Integer = OverrideBlank(parms("SendNotificationsAMPM"), 0, "")
        Dim useProjectUserService As Integer = 0

        If dbSession.HasCustomization("renvitecPartnersChangeService") Then
            useProjectUserService = 1
        End If

        ' This maps each TaskUserKey to its requested hours. Keys that are absent later read as
        ' 0.0 through OverrideBlank.
        Dim taskHours As Array = parms("TaskHours")
        Dim taskHoursHash As New ASObject
        If Not taskHours Is Nothing Then
            For Each taskHoursObject As ASObject In taskHours
                taskHoursHash.Item(OverrideBlank(taskHoursObject("TaskUserKey"), 0, "")) = OverrideBlank(taskHoursObject("NewHours"), 0.0)
            Next
        End If


        ' SelectedTaskUserKeys is comma-separated, and each entry must convert with CLng.
        Dim arr() As String = Split(ProjectUserKeys, ",")
        Dim arr2() As String
        Dim i As Long
        For i = 0 To arr.Length - 1
            Dim tWorkingTaskUserKey As Int64 = CLng(arr(i))
            Dim tWorkingTaskUserRow As DataRow = dbFunctions.GetTaskUser(tWorkingTaskUserKey)

            Dim taskKey As Int64 = OverrideBlank(tWorkingTaskUserRow("TaskKey"), 0, "")
            Dim projectKey As Int64 = OverrideBlank(tWorkingTaskUserRow("ProjectKey"), 0, "")

            Dim newAssigneeName As String

            'move to functions
            If newUserKey > 0 Then
                ' The display name for the log text follows the ToUserKey sign rule described
                ' above.
                Dim newUserRow As DataRow = dbFunctions.GetUserRow(newUserKey)
                newAssigneeName = newUserRow("UserName")
            ElseIf newUserKey = 0 Then
                If (OverrideBlank(tWorkingTaskUserRow("ServiceKey"), 0, "") > 0) Then
                    newAssigneeName = dbFunctions.GetServiceDescription(CLng(OverrideBlank(tWorkingTaskUserRow("ServiceKey"))))
                Else
                    newAssigneeName = "Unassigned"
                End If

            Else
                ' Negating the key recovers the service key, so -7 becomes service 7.
                newAssigneeName = dbFunctions.GetServiceDescription(newUserKey * -1)
            End If
            Dim oldAssigneeName As String

            'move into functions so that it can be re-used
            If (OverrideBlank(tWorkingTaskUserRow("UserKey"), 0, "") > 0) Then
                ' The previous assignee is the row's user if one is set, otherwise its service,
                ' otherwise "Unassigned".
                oldAssigneeName = dbFunctions.GetUserName(OverrideBlank(tWorkingTaskUserRow("UserKey"), 0, ""))
            Else
                If (OverrideBlank(tWorkingTaskUserRow("ServiceKey"), 0, "") > 0) Then
                    oldAssigneeName = dbFunctions.GetServiceDescription(CLng(OverrideBlank(tWorkingTaskUserRow("ServiceKey"))))
                Else
                    oldAssigneeName = "Unassigned"
                End If

            End If
            ' Parameters from the previous iteration or call must be cleared, or they would be
            ' sent again with this procedure.
            dbRWManager.RemoveParameters(False)
            dbRWManager.AddParameter("@OldTaskUserKey", tWorkingTaskUserKey)
            dbRWManager.AddParameter("@NewUserKey", newUserKey)
            dbRWManager.AddParameter("@RemoveFromProject", removeUser)
            dbRWManager.AddParameter("@AddToTask", addToTask)
            dbRWManager.AddParameterDec("@NewTaskHours", OverrideBlank(taskHoursHash(tWorkingTaskUserKey), 0.0))
            dbRWManager.AddParameter("@UseTaskUserService", OverrideBlank(parms("UseTaskUserService"), 0, ""))
            dbRWManager.AddParameter("@UseNewUserDefaultService", useProjectUserService)
            ' The procedure performs the reassignment. A positive return value is taken as the key
            ' of a newly created task-user row.
            dbRWManager.ExecNonQuery("sptTaskUserReassignDORLEMEX")

            Dim newTaskUserKey As Int64 = 0
            Dim newTaskUserRow As DataRow
            If dbRWManager.ReturnValue > 0 Then
                newTaskUserKey = dbRWManager.ReturnValue
            End If
            ' When no new key comes back, the original row is reloaded so its post-update status
            ' and hours can still be reported.
            If newTaskUserKey > 0 Then
                newTaskUserRow = dbFunctions.GetTaskUser(newTaskUserKey)
            Else
                newTaskUserKey = tWorkingTaskUserKey
                newTaskUserRow = dbFunctions.GetTaskUser(tWorkingTaskUserKey)
            End If

            ' The client receives the status of every processed row, keyed by the original
            ' TaskUserKey.
            Dim newTaskUserStatusKeys As New Hashtable
            newTaskUserStatusKeys.Add("OldTaskUserKey", tWorkingTaskUserKey)
            newTaskUserStatusKeys.Add("NewTaskUserStatusKey", newTaskUserRow("TaskUserStatusKey"))
            NewTaskData.Add(newTaskUserStatusKeys)

            ' These variables are declared outside the loop and are only refreshed for user
            ' targets. For service or zero targets they keep the previous iteration's values, or 0
            ' and "" on the first pass.
            If newUserKey > 0 Then
                newServiceKey = OverrideBlank(newTaskUserRow("ServiceKey"), 0, "")
                fromServiceDescription = OverrideBlank(newTaskUserRow("Service"), "")
            End If

            Dim NewTaskUserData As New Hashtable
            ' In the move path the reported hours come from the stored row after the procedure,
            ' not from the requested TaskHours.
            If addToTask = 0 Then
                'assigning new task to old user
                NewTaskUserData.Add("OldTaskUserKey", tWorkingTaskUserKey)
                NewTaskUserData.Add("NewTaskUserKey", newTaskUserKey)
                NewTaskUserData.Add("CurrentTaskKey", taskKey)
                NewTaskUserData.Add("NewHours", OverrideBlank(newTaskUserRow("Hours"), 0.0))
                NewTaskUserData.Add("NewServiceKey", OverrideBlank(newServiceKey, 0))
                NewTaskUserData.Add("NewServiceDescription", OverrideBlank(fromServiceDescription, ""))
                NewUserTaskData.Add(NewTaskUserData)
                ' The event is logged against the project, with text such as "Task T1 - Design was
                ' reassigned to B from A".
                dbFunctions.LogEvent(companyKey, userKey, "Project", OverrideBlank(tWorkingTaskUserRow("ProjectKey"), 0), "Task Reassigned", OverrideBlank(tWorkingTaskUserRow("ProjectKey"), 0), "Task " & OverrideBlank(tWorkingTaskUserRow("TaskID")) & " - " & OverrideBlank(tWorkingTaskUserRow("TaskName")) & " was reassigned to " & newAssigneeName & " from " & oldAssigneeName, OverrideBlank(tWorkingTaskUserRow("ProjectNumber")), "", 0)
            Else
                'adding new task to separate users
                Dim newAssignmentKey As Int64
                ' For a user target the project assignment key is looked up. For other targets it
                ' stays 0 and the service description comes from the negated key.
                If newUserKey > 0 Then
                    Dim newAssignment As DataRow = dbFunctions.GetAssignedProjectUser(projectKey, newUserKey)
                    newAssignmentKey = OverrideBlank(newAssignment("AssignmentKey"), 0, "")
                Else
                    newAssignmentKey = 0
                    fromServiceDescription = dbFunctions.GetServiceDescription(newUserKey * -1)
                End If
                ' The assignment is logged against the task only when the row has a task, using
                ' the requested hours from taskHoursHash.
                If taskKey > 0 Then
                    Dim projectForTimeDrop As DataRow = dbFunctions.GetTaskRow(taskKey)
                    dbFunctions.LogEvent(companyKey, userKey, "Task", taskKey, "Task Assigned", OverrideBlank(projectForTimeDrop("ProjectKey"), 0, ""), "Task " & projectForTimeDrop("TaskID") & " - " & projectForTimeDrop("TaskName") & " was assigned to " & newAssigneeName & " for (" & OverrideBlank(taskHoursHash(tWorkingTaskUserKey), 0.0) & " hours)", OverrideBlank(projectForTimeDrop("ProjectNumber")), "", 0)

                End If

                NewTaskUserData.Add("OldTaskUserKey", tWorkingTaskUserKey)
                ' Unlike the move path, this stores the raw return value, which may be 0 when the
                ' procedure did not return a key.
                NewTaskUserData.Add("NewTaskUserKey", dbRWManager.ReturnValue)
                NewTaskUserData.Add("CurrentTaskKey", taskKey)
                NewTaskUserData.Add("NewHours", OverrideBlank(taskHoursHash(tWorkingTaskUserKey), 0.0))
                NewTaskUserData.Add("NewAssignmentKey", newAssignmentKey)
                NewTaskUserData.Add("CurrentServiceDescription", fromServiceDescription)
                NewTaskUserData.Add("NewServiceKey", OverrideBlank(newServiceKey, 0))
                NewTaskUserData.Add("NewServiceDescription", OverrideBlank(fromServiceDescription, ""))
                NewUserTaskData.Add(NewTaskUserData)
            End If
        Next

        ' Entries look like "key*rest". Only the part before the first "*" is used, and CLng
        ' forces it to be numeric before it is concatenated into the SQL.
        arr = Split(SelectedTasks, ",")
        For i = 0 To arr.Length - 1
            TaskID = arr(i)
            arr2 = Split(TaskID, "*")
            Dim curTaskKey As Int64 = CLng(arr2(0))
            fromServiceCode = fromServiceCode & "," & curTaskKey
        Next
        Dim keysql As String = ""
        ' This finds the distinct projects, within this company, that own the selected tasks.
        keysql = "SELECT DISTINCT t.ProjectKey, p.ProjectName, p.ProjectNumber FROM tTask t (NOLOCK) "
        keysql = keysql & "INNER JOIN tProject p (NOLOCK) ON t.ProjectKey = p.ProjectKey "
        keysql = keysql & "WHERE p.CompanyKey = " & companyKey & " "
        keysql = keysql & "AND t.TaskKey IN( " & fromServiceCode & ") "
        dbRWManager.RemoveParameters(False)
        Dim dv As DataView = dbRWManager.ExecuteDataView(CommandType.Text, keysql)
        Dim projectLookup As New ASObject
        For Each drv As DataRowView In dv
            Dim pk As Long = OverrideNull(drv("ProjectKey"), 0)
            projectLookup(pk.ToString) = True
            ' Notifications go out once per project, and only when SendNotification is 1 and the
            ' target is a user. The AM/PM notice additionally needs SendNotificationsAMPM set to
            ' 1.
            If (sendNotification = 1 And newUserKey > 0) Then
                WJAPP.Framework.CommonObjects.Notifications.sendAssignmentNotification(pk, newUserKey, userKey, userEmail, culture, companyKey, Nothing, True)
                If sendNotificationAMPM = 1 Then
                    WJAPP.Framework.CommonObjects.Notifications.sendAssignmentNotificationAMPM(pk, newUserKey, userKey, userEmail, culture, companyKey)
                End If
            End If
        Next

        ' projectLookup is keyed by the project key string, so each affected project's schedule is
        ' refreshed exactly once.
        For Each projectKey As DictionaryEntry In projectLookup
            Schedule.scheduleUpdatedRTN(companyKey, userKey, OverrideBlank(projectKey.Key, 0), "")
        Next


        ' The response echoes the inputs together with the per-row results collected in both
        ' loops.
        data.Add("SelectedTasks", SelectedTasks)
        data.Add("ToUserKey", newUserKey)
        data.Add("NewUserTaskData", NewUserTaskData)
        data.Add("AddToTask", addToTask)
        data.Add("NewTaskUserStatusKeys", NewTaskData)
        setEndTime()
        Return response

    End Function

    ''' <summary>
    ''' Every entry in emails must expose UserKey. Access to the activity is checked before any
    ''' insert is made.
    ''' </summary>
    Public Function addEmails(request As ASObject) As ASObject

        If Not initRequest(request, True) Then Return response

        Dim activityKey As Int64 = OverrideBlank(parms("ActivityKey"), 0, "")
        Dim emails As Object() = parms("emails")

        If Not checkAccess("tActivity", activityKey) Then Return setResponseAccessDenied()

        ' Each entry runs a separate insert through the update procedure, and UserLeadKey is fixed
        ' at 0.
        For Each e In emails
            dbRWManager.RemoveParameters(False)
            dbRWManager.AddParameter("@ActivityKey", activityKey)
            dbRWManager.AddParameter("@UserKey", e("UserKey"))
            dbRWManager.AddParameter("@UserLeadKey", 0)
            dbRWManager.AddParameter("@Action", "insert")
            dbRWManager.AddParameter("@OriginalUser", OverrideBlank(parms("OriginalUser"), 0, ""))
            dbRWManager.ExecNonQuery("sptActivityEmailUpdate")
        Next

        Return setResponse()
    End Function

    ''' <summary>
    ''' The result is an SQL batch that creates #tProjectKeys and fills it from the comma list. For
    ''' example, "1,2" becomes fSplitVals('1,2', ','). Single quotes are doubled so the list stays
    ''' one string literal. The temp table exists only in the session that runs this batch.
    ''' </summary>
    Private Function buildKeyTable(keyList As String) As String
        Dim retval As String = String.Empty
        retval = "CREATE TABLE #tProjectKeys (ProjectKey int null)"
        retval += " insert into #tProjectKeys"
        retval += " Select value FROM dbo.fSplitVals('" & Replace(keyList, "'", "''") & "', ',')"
        Return retval

    End Function

    ''' <summary>
    ''' Code 4 returns "Item Rate Sheet". Codes outside 1 to 5 return "".
    ''' </summary>
    Function getMarkupFromName(ByVal getMarkupFrom As Long) As String
        Dim sLookUp As String = ""
        Select Case getMarkupFrom
            Case 1
                sLookUp = "Client"
            Case 2
                sLookUp = "Project"
            Case 3
                sLookUp = "Item"
            Case 4
                sLookUp = "Item Rate Sheet"
            Case 5
                sLookUp = "Task"
        End Select
        Return sLookUp
    End Function

    ''' <summary>
    ''' The codes are not contiguous: 1, 7, 8 and any other unlisted value return "".
    ''' </summary>
    Function getLaborFromName(ByVal getLaborFrom As Long) As String
        Dim sLookUp As String = ""
        Select Case getLaborFrom
            Case 2 : sLookUp = "Project"
            Case 3 : sLookUp = "Project User"
            Case 4 : sLookUp = "Service"
            Case 5 : sLookUp = "Service Rate Sheet"
            Case 6 : sLookUp = "Task"
            Case 9 : sLookUp = "Billing Title"
            Case 10 : sLookUp = "Billing Title Rate Sheet"
        End Select
        Return sLookUp
    End Function

End Class
End Namespace
