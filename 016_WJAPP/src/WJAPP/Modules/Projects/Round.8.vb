' Handles remote requests for a review round: spreading a status to comment replies, preparing,
' loading and saving a follow-up task tied to the round, marking a comment done fixing, and
' sending invitations and notification emails. Each public function passes its ASObject request to
' initRequest, returns the current response at once if that fails, fills data or response, and
' finishes with setResponse. saveFollowUp hands assignment edits and task creation to a Schedule
' instance that shares this object's automationList. It then writes the resulting task key onto
' the round and onto the round's open activities.
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Projects
Partial Public Class Round
    Inherits TransactionEntryBase


    ''' <summary>
    ''' The UPDATE matches on ParentCommentKey, not ReviewCommentKey, so the new status goes to the
    ''' rows filed under the given comment. A key of 0 or less writes nothing and leaves FinalUpdate
    ''' out of data.
    ''' </summary>
    Function commentFinalStatusUpdate(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request, True, False) Then
            Return response
        End If
        Dim parentCommentKey As Long = u.OverrideBlank(parms("ReviewCommentKey"), 0, "")
        Dim commentStatus As Int16 = u.OverrideBlank(parms("CurrentReviewCommentStatus"), 0, "")
        Dim finalUpdate As Boolean = u.OverrideBlank(parms("FinalUpdate"), False, "")
        If parentCommentKey > 0 Then
            Dim cmdText As String = "Update tReviewComment set ReviewCommentStatus = " & commentStatus.ToString & " Where ParentCommentKey = " & parentCommentKey
            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, cmdText, True)
            ' FinalUpdate is echoed back only when the update actually ran.
            data("FinalUpdate") = finalUpdate
        End If

        Return setResponse()
    End Function

    'Creates the follow up task
    Function initFollowUpTask(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request, True, False) Then
            Return response
        End If
        ' Setup runs only while the "loaded" flag is false, so repeat calls skip it. The
        ' comma-separated string lists the setting names passed in, and "followUpTask" is passed
        ' as the application name.
        If Not loaded("loaded") Then
            packageSetup(data, "", "prjEditTeam,prjedittasks,prjUnlockLocked,prjviewtasks,prjEditOtherToDos,UseStatusOnToDo,prjQuickAddTask", "", "followUpTask", "")
        End If
        Return setResponse()
    End Function

    ''' <summary>
    ''' The task row and its users are returned only for a positive taskKey. The company's default
    ''' activity status row is returned on every successful call, so an empty form still gets a
    ''' starting status.
    ''' </summary>
    Function loadFollowUpTask(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request, True, False) Then
            Return response
        End If
        Dim taskKey As Long = u.OverrideBlank(parms("taskKey"), 0, "")
        If taskKey > 0 Then
            data("taskRow") = getASObjectFromDataRow(f.GetTaskRow(taskKey), False)
            data("taskUsers") = getTaskUsers(taskKey)
        End If
        Dim activityStatusDefaultRow As DataRow = f.GetActivityStatusDefaultRow(companyKey)
        data("defaultActivityStatus") = getASObjectFromDataRow(activityStatusDefaultRow, False)
        Return setResponse()
    End Function

    ''' <summary>
    ''' Passing a Long taskKey resolves to the private overload below, so this public entry point
    ''' and the helper share one name without recursion.
    ''' </summary>
    Function getTaskUsers(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request, True, False) Then
            Return response
        End If
        Dim taskKey As Long = u.OverrideBlank(parms("taskKey"), 0, "")
        data("taskUsers") = getTaskUsers(taskKey)
        Return setResponse()
    End Function
    ''' <summary>
    ''' Runs sptTaskUserGetListForTask for one task and returns its rows as an array of ASObjects.
    ''' </summary>
    Private Function getTaskUsers(ByVal taskKey As Long) As Array
        d.RemoveParameters(False)
        d.AddParameter("@TaskKey", taskKey, 0, 0)
        Dim dt As DataTable = d.ExecuteDataTable("sptTaskUserGetListForTask")
        Return getArrayFromDataTable(dt, False)
    End Function

    ''' <summary>
    ''' Type 0 in the task item means an existing task whose assignments are edited. Any other Type
    ''' creates a new task through quickTaskAdd. Either way a positive task key is then linked to
    ''' the round.
    ''' </summary>
    Function saveFollowUp(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request, True, False) Then
            Return response
        End If
        Dim reviewRound As com.TheSilentGroup.Fluorine.ASObject = parms("round")
        Dim taskItem As com.TheSilentGroup.Fluorine.ASObject = parms("task")
        Dim activityStatusKey As Int64 = u.OverrideBlank(taskItem("ActivityStatusKey"), 0, "")
        Dim projectKey As Int64 = u.OverrideBlank(reviewRound("ProjectKey"), 0, "")
        Dim sendNotifications As Integer = u.OverrideBlank(taskItem("sendNotifications"), 0, "")
        Dim req As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        Dim scheduleHandler As New WJAPP.Modules.Projects.Schedule()
        scheduleHandler.automationList = automationList
        Dim existingTaskKey As Long
        If u.OverrideBlank(taskItem("Type"), 0, "") = 0 Then
            existingTaskKey = u.OverrideBlank(taskItem("ExistingTaskKey"), 0, "")

            'Process users
            If Not parms("assignments") Is Nothing Then
                Dim assignments As New DataManager(parms("assignments"))
                Dim percCompSeparate As Integer = u.OverrideBlank(taskItem("PercCompSeparate"), 0, "")
                Dim assignmentKeyMaps As New ArrayList

                ' Inserted and updated users take the same path through updateAssignment. Deleted
                ' users are handled separately below.
                Dim assignmentsList As New ArrayList(assignments.insertedItems)
                assignmentsList.AddRange(assignments.updatedItems)

                For Each assignedUser As com.TheSilentGroup.Fluorine.ASObject In assignmentsList
                    ' A user flagged TaskComplete = 1 is saved at 100 percent whatever percentage
                    ' was sent, e.g. 40 becomes 100.
                    If u.OverrideBlank(assignedUser("TaskComplete"), 0, "") = 1 Then
                        assignedUser("PercComplete") = 100
                    End If
                    ' The same request object is reused for every user, so its parameters must be
                    ' cleared before each call.
                    req.clearParams()
                    req.addParam("assignedUser", assignedUser)
                    req.addParam("taskKey", existingTaskKey)
                    req.addParam("projectKey", projectKey)
                    req.addParam("percCompSeparate", percCompSeparate)
                    req.addParam("sendNotifications", sendNotifications <> 0)
                    Dim resp As com.TheSilentGroup.Fluorine.ASObject = scheduleHandler.updateAssignment(req)
                    ' The keyMap pairs from every updateAssignment call are gathered, returned to
                    ' the client and passed to TaskUserHour.save.
                    assignmentKeyMaps.AddRange(resp("keyMap"))
                Next
                response("keyMap") = assignmentKeyMaps.ToArray()

                For Each assignedUser As com.TheSilentGroup.Fluorine.ASObject In assignments.deletedItems
                    req.clearParams()
                    req.addParam("TaskUserKey", u.OverrideBlank(assignedUser("TaskUserKey"), 0, ""))
                    req.addParam("ProjectKey", projectKey)
                    req.addParam("percCompSeparate", percCompSeparate)
                    req.addParam("TaskKey", existingTaskKey)
                    scheduleHandler.deleteAssignment(req)
                Next

                ' The hour records cover both inserted and updated users, together with the key
                ' maps gathered above.
                Dim updateTaskusr As New GALTEVIO.Framework.TaskUserHour("followUpTask", assignmentsList.ToArray(), companyKey, userKey)
                updateTaskusr.save(assignmentKeyMaps.ToArray(), Nothing)
            End If
        Else
            req.clearParams()
            req.addParam("task", taskItem)

            ' A new task gets only the inserted assignments, or an empty array when none were
            ' sent.
            If parms("assignments") Is Nothing Then
                req.addParam("users", New ArrayList().ToArray())
            Else
                req.addParam("users", parms("assignments")("insertedItems"))
            End If

            req.addParam("returnTaskRow", True)
            req.addParam("application", "followUpTask")
            Dim quickAddResponse As com.TheSilentGroup.Fluorine.ASObject = scheduleHandler.quickTaskAdd(req)
            ' If quickTaskAdd returns no task, existingTaskKey stays 0 and the linking below is
            ' skipped.
            If Not quickAddResponse("task") Is Nothing Then
                existingTaskKey = u.OverrideBlank(quickAddResponse("task")("TaskKey"), 0, "")
                mergeAutomationEvents(quickAddResponse("automationList"))
            End If
        End If

        If existingTaskKey > 0 Then
            d.RemoveParameters(False)
            Dim updateSql As String = "UPDATE tReviewRound SET TaskKey = " & existingTaskKey & " WHERE ReviewRoundKey = " & u.OverrideBlank(reviewRound("ReviewRoundKey"), 0, "")
            d.ExecNonQuery(CommandType.Text, updateSql, True)

            d.RemoveParameters(False)
            ' Only activities whose Completed is 0 or NULL move to the follow-up task, and only
            ' those hanging off comments in this round.
            updateSql = "UPDATE tActivity SET TaskKey = " & existingTaskKey & " WHERE ReviewCommentKey IN (SELECT ReviewCommentKey FROM tReviewComment (nolock) WHERE ReviewRoundKey =  " & u.OverrideBlank(reviewRound("ReviewRoundKey"), 0, "") & ") AND ISNULL(Completed, 0) = 0"
            d.ExecNonQuery(CommandType.Text, updateSql, True)
        End If

        response("activityStatusKey") = activityStatusKey
        response("taskKey") = existingTaskKey
        response("sendNotification") = sendNotifications
        ' The task row is fetched even when existingTaskKey is 0.
        response("taskRow") = getASObjectFromDataRow(f.GetTaskRow(existingTaskKey), False)
        Return setResponse()
    End Function

    ''' <summary>
    ''' For a positive key this runs sptReviewCommentDoneFixing. Otherwise the request simply
    ''' returns its response unchanged.
    ''' </summary>
    Function doneFixing(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request, True, False) Then
            Return response
        End If
        Dim reviewCommentKey As Long = u.OverrideBlank(parms("ReviewCommentKey"), 0, "")
        If reviewCommentKey > 0 Then
            d.RemoveParameters(False)
            d.AddParameter("ReviewCommentKey", reviewCommentKey, 0, 0)
            d.ExecNonQuery("sptReviewCommentDoneFixing")

        Else

        End If

        Return setResponse()
    End Function

    Private Sub updateDeliverableToDoNotifications(ByVal activityKey As Long, ByVal emailTo As Array, Optional ByVal sendNotifications As Boolean = True)
        If Not emailTo Is Nothing And u.OverrideBlank(emailTo).Length > 0 Then
            ' Auto-closing is turned off so that the #UserKeys temp table, which SQL Server keeps
            ' only for its session, still exists when sptActivityEmailUpdateFromToDo reads it. It
            ' is switched back on afterwards.
            d.AutoCloseConnection = False
            Dim sqltext As String = "CREATE TABLE #UserKeys (UserKey int NULL)"
            Dim qNotify As String = ""
            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, sqltext, True)
            For i As Integer = 0 To emailTo.Length - 1
                Dim user As com.TheSilentGroup.Fluorine.ASObject = emailTo(i)
                Dim userKey As Long = u.OverrideBlank(user("UserKey"), 0, "")
                ' Entries with a UserKey of 0 or less go into neither #UserKeys nor
                ' tActivityEmail.
                If userKey > 0 Then
                    sqltext = "INSERT #UserKeys (UserKey) VALUES (" & userKey & ")"
                    d.ExecNonQuery(CommandType.Text, sqltext, True)
                    qNotify = "Insert tActivityEmail (ActivityKey,UserKey) values(" & activityKey & "," & userKey.ToString() & ")"
                    d.ExecNonQuery(CommandType.Text, qNotify, True)
                End If
            Next
            d.RemoveParameters(False)
            d.AddParameter("@ActivityKey", activityKey, 0, 0)
            ' Passes 1 for @SubscriberListFromUI, marking the subscriber list as coming from the
            ' UI.
            d.AddParameter("@SubscriberListFromUI", 1, 0, 0)
            d.ExecNonQuery("sptActivityEmailUpdateFromToDo")
            d.AutoCloseConnection = True

            If sendNotifications Then
                Dim msMessage As String = "A deliverable to-do item has been added"

                Dim Act As New WJAPP.Framework.CommonObjects.ActivityCore
                ' The loop's local userKey is out of scope here, so this is the class-level key of
                ' the requesting user.
                Act.userKey = userKey
                Act.companyKey = companyKey

                Dim emaillist As DataTable
                emaillist = New DataTable
                emaillist.Columns.Add("UserKey", GetType(Long))
                emaillist.Columns.Add("CompanyKey", GetType(Long))
                emaillist.Columns.Add("UserLeadKey", GetType(Long))
                emaillist.Columns.Add("UserName", GetType(String))
                emaillist.Columns.Add("Email", GetType(String))
                emaillist.Columns.Add("ClientVendorLogin", GetType(Integer))
                emaillist.Columns.Add("TimeZoneIndex", GetType(Long))
                emaillist.Columns.Add("Editable ", GetType(Integer))

                ' Every recipient is looked up again, and only rows with Active = 1 are added,
                ' each with UserLeadKey 0 and Editable 1.
                For Each user As Object In emailTo

                    Dim userRow As DataRow
                    userRow = f.GetUserRow(user("UserKey"))

                    If u.OverrideBlank(userRow("Active")) = 1 Then
                        emaillist.Rows.Add(userRow("UserKey"), userRow("CompanyKey"), 0, userRow("UserName"), userRow("Email"), userRow("ClientVendorLogin"), userRow("TimeZoneIndex"), 1)
                    End If
                Next

                Act.sendEmailNotification(activityKey, msMessage, "", emaillist, False, "", Nothing)
            End If
        End If

    End Sub
    Function sendInvite(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request, True, False) Then
            Return response
        End If
        Dim invitation As com.TheSilentGroup.Fluorine.ASObject = parms("Invitation")
        ' String.Split always returns at least one element, so an empty invitees string still
        ' yields a length of 1 and passes the check below.
        Dim invitees As Array = invitation("invitees").split(",")
        If invitees.Length > 0 Then
            Dim roundKey As Long = u.OverrideBlank(invitation("ReviewRoundKey"), 0, "")
            Dim alUsers As String
            Dim review As New WJAPP.Framework.CommonObjects.ApprovalProcessV2App
            alUsers = ""
            ' Any failure while computing the expiration is swallowed, and alUsers stays empty.
            Try
                alUsers = review.calcExpiration(companyKey, "tReviewRound", roundKey, review.GetApprovalStepKey(roundKey, "tReviewRound"))
            Catch ex As Exception
            End Try

            ' The subject falls back to "Deliverable Review" when none is supplied.
            review.sendReviewEmail(companyKey, userKey, userEmail, 0, "", "invite", 0, roundKey, 0, 0, 0, u.OverrideBlank(invitation("subject"), "Deliverable Review"), u.OverrideBlank(invitation("message")), invitees, alUsers, 0)
        End If
        Return setResponse()
    End Function

    ''' <summary>
    ''' Sends a single "send" review email to the assigned user, and only when that user's row is
    ''' found.
    ''' </summary>
    Private Sub sendSkipNotification(ByVal assignedUserKey As Long, ByVal roundKey As Long, ByVal msSubject As String, ByVal approvalStepKey As Long)
        Dim assignedUserRow As DataRow = f.GetUserRow(assignedUserKey)
        If Not assignedUserRow Is Nothing Then
            Dim appv2 As New WJAPP.Framework.CommonObjects.ApprovalProcessV2App()
            appv2.sendReviewEmail(companyKey, userKey, userEmail, assignedUserKey, u.OverrideNull(assignedUserRow("Email")), "send", approvalStepKey, roundKey, 0, 0, 0, msSubject, "", Nothing, "", 0)
        End If
    End Sub
End Class
End Namespace
