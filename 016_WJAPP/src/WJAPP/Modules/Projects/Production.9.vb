' Handles remote requests for bulk edits. These cover tasks, assignments and project custom
' fields, plus e-mail notices about project changes and delayed status changes. Each public entry
' point calls initRequest first; on failure it returns early, otherwise it reads its input from
' parms and works under the current userKey and companyKey. Every database step clears the shared
' dm parameters before adding its own, because dm is reused across commands. During an
' actual-complete update, UpdateAssignment collects projects into mhProjects and warning text into
' msWarningMsg. After the loop, RescheduleProjects consumes mhProjects, and the warning text goes
' into the response error.
Imports GALTEVIO.Framework

Imports WJAPP.Framework.CommonObjects

Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Projects
Partial Public Class Production
    Inherits RemoteObjectHandler

#Region " Page Variables "
#End Region

#Region "Scheduler Update Multiple Assignments functions"

    ''' <summary>
    ''' Queues one delay notice as an ASObject. Its keys (projectKey, oldStatusKey, newStatusKey,
    ''' userEmail) are the same ones notifyUsersDelaySend reads back from each entry of
    ''' notifyUserDelayList.
    ''' </summary>
    Private Sub notifyUsersDelay(ByVal notifyUsersList As ArrayList, ByVal projectKey As Int64, ByVal oldStatusKey As Int64, ByVal newStatusKey As Int64, ByVal userEmail As String)
        ' add change value for notification's 'changed values'
        Dim obj As New ASObject
        obj("projectKey") = projectKey
        obj("oldStatusKey") = oldStatusKey
        obj("newStatusKey") = newStatusKey
        obj("userEmail") = userEmail
        notifyUsersList.Add(obj)
    End Sub

    ''' <summary>
    ''' Sends the queued delay notices. For each entry, Dashboard.NotifyUsers is called once with
    ''' this request's response object, so anything NotifyUsers records there is returned to the
    ''' caller.
    ''' </summary>
    Public Function notifyUsersDelaySend(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response

        Dim notifyUserList As Array = parms("notifyUserDelayList")
        ' An absent list is not an error; the call just returns an ordinary response.
        If notifyUserList Is Nothing Then Return setResponse()

        Dim dashboard As New Dashboard
        With dashboard
            .userKey = userKey
            .companyKey = companyKey
            For Each notifyObj As ASObject In notifyUserList
                ' Blank or missing keys in an entry become 0, and a blank userEmail becomes the
                ' OverrideBlank default.
                .NotifyUsers(OverrideBlank(notifyObj("projectKey"), CLng(0), ""), OverrideBlank(notifyObj("oldStatusKey"), CLng(0), ""), OverrideBlank(notifyObj("newStatusKey"), CLng(0), ""), companyKey, userKey, OverrideBlank(notifyObj("userEmail")), response)
            Next
        End With
        Return setResponse()
    End Function

    ''' <summary>
    ''' Adds one change record for the notifyChangedVals list that notifyUsersOfChanges places in
    ''' the e-mail data. Each record holds the column changed, who changed it and a message.
    ''' </summary>
    Private Sub addChangeValue(ByVal arr As ArrayList, ByVal columnName As String, ByVal modifiedBy As String, ByVal message As String)
        Dim obj As New ASObject
        obj("columnName") = columnName
        obj("modifiedBy") = modifiedBy
        obj("message") = message
        arr.Add(obj)
    End Sub

    ''' <summary>
    ''' E-mails the company's subscribers to the UPDATEPROJECTSETTING notification about one
    ''' project. The change list is passed to the e-mail template as JSON, and the mail is sent only
    ''' if the template step reports a positive result.
    ''' </summary>
    Private Sub notifyUsersOfChanges(ByVal projectKey As Int64, ByVal notifyChangedVals As ArrayList)
        Dim email As New GALTEVIO.Framework.EmailV2(companyKey, userKey)
        Dim projectRow As DataRow = GetProjectRow(projectKey)
        Dim subject As String = ""
        ' The number and name are read before any recipient is chosen because the subject embeds
        ' them, for example "P100 - Launch".
        Dim projectIDAndName As String = OverrideBlank(projectRow("ProjectNumber")) & " - " & OverrideBlank(projectRow("ProjectName"))
        dm.RemoveParameters(False)
        dm.AddParameter("@NotificationID", SqlDbType.VarChar, 20, "UPDATEPROJECTSETTING")
        dm.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        dm.AddParameter("@EntityKey", SqlDbType.Int, projectKey)
        Dim dv As DataView = dm.ExecuteDataView("sptNotificationIDCompanyList")
        Dim json As New ASObject
        json("notifyChangedVals") = notifyChangedVals
        Dim extraInfo As New ASObject
        With email
            subject = email.localizeSubject("|40636| Project Settings for |", EmailV2.EmailType.ProjectChangedNotification) & projectIDAndName & email.localizeSubject("|40637| have been changed|", EmailV2.EmailType.ProjectChangedNotification)
            For Each drv As DataRowView In dv
                ' Rows with an address that fails validation are skipped before any rule is
                ' applied, so they never become recipients.
                If Not ValidateEMail(OverrideNull(drv("Email"))) Then Continue For
                ' The subscriber's Value picks the rule. With 1, every listed user is added. With
                ' 2 or 3, a user is added only when their UserKey equals the project's
                ' ProjectManager or AccountManager. Any other value adds nobody.
                Select Case OverrideNull(drv("Value"), CLng(0))
                    Case 1 ' all users
                        .addTo(OverrideNull(drv("Email")))
                    Case 2 ' project manager
                        ' add project manager 
                        If OverrideNull(drv("UserKey"), CLng(0)) = OverrideBlank(projectRow("ProjectManager"), CLng(0), "") Then
                            .addTo(OverrideNull(drv("Email")))
                        End If
                    Case 3 ' account manager
                        ' add account manager
                        If OverrideNull(drv("UserKey"), CLng(0)) = OverrideBlank(projectRow("AccountManager"), CLng(0), "") Then
                            .addTo(OverrideNull(drv("Email")))
                        End If
                End Select
            Next
            ' The sender is the current user's address. Nothing is sent when processEmailPage
            ' returns 0 or less, even if recipients were added.
            If .processEmailPage(EmailV2.EmailType.ProjectChangedNotification, projectKey, Nothing, False, json) > 0 Then
                .subject = subject
                .from = userEmail
                .sendMail()
            End If
        End With
    End Sub

    ''' <summary>
    ''' Applies one set of edits to many tasks and their assignments. Each edit runs only when its
    ''' options("change…") flag is true, and the edits run in a fixed order. Any exception stops the
    ''' remaining edits and is reported through appendError. The response is returned as it stands,
    ''' not rebuilt by setResponse.
    ''' </summary>
    Public Function updateMultipleAssignments(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response

        Try

            'get array of values from dataGrid
            Dim options As ASObject = parms("options")
            Dim taskKeyList As String = KeyList(parms("keys"))
            Dim taskUserKeyList As String = KeyList(parms("taskUserKeys"))

            ' Rejects the whole request before any update if a task or assignment key belongs to
            ' another company's project.
            If Not tasksInCompany(taskKeyList, taskUserKeyList) Then Return setResponseAccessDenied()

            Dim checkUserServices As Boolean = OverrideBlank(parms("checkUserServices"), False, "")
            Dim validTaskUserKeys As String = ""

            ' The sql string is reused by later steps. Only the task-name clause is built here,
            ' and the update runs only when at least one clause was added.
            Dim sql As String = ""
            'Task Name
            If CBool(options("changeTaskName")) Then
                If sql.Length > 0 Then
                    sql = sql & ", "
                End If
                sql = sql & "TaskName = " & SQLValue(options("TaskName"))
            End If

            If sql.Length > 0 Then
                dm.RemoveParameters(False)
                dm.ExecNonQuery(CommandType.Text, "Update tTask Set " & sql & " Where TaskKey in (" & taskKeyList & ")")
            End If

            If CBool(options("changePriority")) Then
                dm.RemoveParameters(False)
                dm.AddParameter("@CompanyKey", companyKey)
                Dim defaultPriority As DataRow = dm.ExecuteDataRow("sptTaskPriorityGetDefault")
                Dim priorityKey As Int64 = 0
                If Not defaultPriority Is Nothing Then priorityKey = OverrideNull(defaultPriority("TaskPriorityKey"), CLng(0))
                dm.RemoveParameters(False)
                ' A blank TaskPriorityKey falls back to the company default from
                ' sptTaskPriorityGetDefault. If no default row exists, the value is 0.
                dm.AddParameter("@TaskPriorityKey", OverrideBlank(options("TaskPriorityKey"), priorityKey, ""))
                dm.ExecNonQuery(CommandType.Text, "Update tTask Set TaskPriorityKey = @TaskPriorityKey Where TaskKey in (" & taskKeyList & ")")
            End If
            ''Update Actuals
            If CBool(options("changeSetCompleteDateTo")) Then

                ' Each numeric, positive assignment key is completed one at a time by
                ' UpdateAssignment. Entries that fail IsNumeric, such as the "NULL" list value,
                ' are skipped.
                Dim taskUserKeys As Array = taskUserKeyList.Split(",")
                Dim setCompleteDateToKey As Integer = OverrideBlank(parms("options")("setCompleteDateToKey"), CLng(0), "")
                Dim actualComplete As String = OverrideBlank(parms("options")("ActualComplete"))
                For i As Integer = 0 To taskUserKeys.GetUpperBound(0)
                    If IsNumeric(taskUserKeys(i)) Then
                        If taskUserKeys(i) > 0 Then UpdateAssignment(taskUserKeys(i), setCompleteDateToKey, actualComplete)
                    End If
                Next

                ' UpdateAssignment skips assignments whose actual start is after the chosen
                ' complete date and appends a line to msWarningMsg for each. They are reported
                ' together here after the loop.
                If msWarningMsg.Length > 0 Then
                    appendError("These assignment(s) cannot have actual complete date before actual start date<br>" & msWarningMsg)
                End If

                ' Runs after all assignments are processed, so each affected project is
                ' rescheduled once even when several of its assignments changed.
                RescheduleProjects()
            End If
            'change service on the assignment
            If CBool(options("changeService")) Then
                Dim changeService As Boolean = False
                ' There are three outcomes. With user checking on and a service given, only
                ' assignments whose user offers that service are changed. With an empty service,
                ' the service is cleared only on assignments that have a user. Otherwise every
                ' listed assignment gets the service.
                If checkUserServices And OverrideBlank(options("ServiceKey")).Length > 0 Then
                    ' A "NULL" list is turned into an empty string, so validListOfTaskUsers
                    ' returns no keys and no update runs.
                    validTaskUserKeys = validListOfTaskUsers(If(taskUserKeyList = "NULL", "", taskUserKeyList), options("ServiceKey"))
                    If validTaskUserKeys.Length > 0 Then
                        changeService = True
                        sql = "UPDATE tTaskUser " & _
                              "SET ServiceKey = " & SQLValue(options("ServiceKey")) & " " & _
                              "WHERE TaskUserKey IN (" & validTaskUserKeys & ")"
                    End If
                Else
                    If OverrideBlank(options("ServiceKey")).Length = 0 Then
                        changeService = True
                        sql = "UPDATE tTaskUser " & _
                           "SET ServiceKey = " & SQLValue(options("ServiceKey")) & " " & _
                           "WHERE TaskUserKey IN (" & taskUserKeyList & ") AND UserKey IS NOT NULL"
                    Else
                        changeService = True
                        sql = "UPDATE tTaskUser " & _
                           "SET ServiceKey = " & SQLValue(options("ServiceKey")) & " " & _
                           "WHERE TaskUserKey IN (" & taskUserKeyList & ")"
                    End If
                End If
                ' This flag keeps sql from running when filtering left no valid assignments.
                ' Without it, sql could still hold the earlier task-name clause.
                If changeService Then
                    dm.ExecNonQuery(CommandType.Text, sql)
                End If
            End If
            'change ADescription on the assignment
            If CBool(options("changeADescription")) Then
                Dim ADescription As String = OverrideBlank(options("ADescription"))
                dm.RemoveParameters(False)
                ' An empty description is written as a database null rather than an empty string.
                dm.AddParameter("@ADescription", If(ADescription.Length > 0, ADescription, DBNull.Value))
                sql = "UPDATE tTaskUser " & _
                  "SET ADescription = @ADescription " & _
                  "WHERE TaskUserKey IN (" & taskUserKeyList & ")"
                dm.ExecNonQuery(CommandType.Text, sql)
            End If
            If CBool(options("changeAssignmentStatus")) Then
                dm.RemoveParameters(False)
                dm.AddParameter("@TaskUserStatusKey", DBValue(OverrideBlank(options("TaskUserStatusKey"), CLng(0), ""), CLng(0)))
                sql = "UPDATE tTaskUser " & _
                  "SET TaskUserStatusKey = @TaskUserStatusKey " & _
                  "WHERE TaskUserKey IN (" & taskUserKeyList & ")"
                dm.ExecNonQuery(CommandType.Text, sql)
            End If

        Catch ex As Exception
            appendError(ex.Message)
        End Try

        setEndTime()
        Return response

    End Function

    ''' <summary>
    ''' Returns True only when none of the given tasks or assignments belongs to a project outside
    ''' the current company. A task with no project counts as foreign, because its CompanyKey is
    ''' treated as -1. Keys with no matching row add nothing to the count. A null scalar defaults to
    ''' 1, which denies. For example, if one of three tasks is in another company, the sum is 1 and
    ''' the result is False.
    ''' </summary>
    Private Function tasksInCompany(ByVal taskKeys As String, ByVal taskUserKeys As String) As Boolean
        dm.RemoveParameters(False)
        dm.AddParameter("@CompanyKey", companyKey)
        Dim sql As String = "SELECT (SELECT COUNT(*) FROM tTask t (nolock) LEFT JOIN tProject p (nolock) ON p.ProjectKey = t.ProjectKey WHERE t.TaskKey IN (" & taskKeys & ") AND ISNULL(p.CompanyKey, -1) <> @CompanyKey) " & _
                              "+ (SELECT COUNT(*) FROM tTaskUser tu (nolock) INNER JOIN tTask t (nolock) ON t.TaskKey = tu.TaskKey LEFT JOIN tProject p (nolock) ON p.ProjectKey = t.ProjectKey WHERE tu.TaskUserKey IN (" & taskUserKeys & ") AND ISNULL(p.CompanyKey, -1) <> @CompanyKey)"
        Dim result As Int64 = OverrideNull(dm.ExecScalar(CommandType.Text, sql), CLng(1))
        Return result = 0
    End Function

    ''' <summary>
    ''' Filters a comma list of assignment keys down to those whose user offers the service. An
    ''' assignment with no user (UserKey 0) is always kept. For example, with "10,11" where only
    ''' 10's user offers the service, the result is "10".
    ''' </summary>
    Private Function validListOfTaskUsers(ByVal keyList As String, ByVal serviceKey As Int64) As String
        Dim result As String = ""
        If keyList.Length > 0 Then
            Dim keys As Array = keyList.Split(",")
            Dim keysIdx As Long
            Dim reUserKey As Int64

            For keysIdx = 0 To keys.Length - 1
                'TaskUser
                reUserKey = keys.GetValue(keysIdx)
                'get the row(s) selected
                Dim reTaskUserRow As DataRow = GetTaskUser(reUserKey)
                ' reUserKey first holds the assignment key and is then overwritten with that
                ' assignment's user key.
                reUserKey = OverrideNull(reTaskUserRow("UserKey"), CLng(0))

                Dim serviceValid As Boolean = False
                If reUserKey > 0 Then
                    ' check to see if userkey has serviceKey selected
                    dm.RemoveParameters(False)
                    dm.AddParameter("@UserKey", reUserKey)
                    dm.AddParameter("@ServiceKey", serviceKey)
                    ' The stored procedure's return value carries the answer; a positive value
                    ' means the user offers the service.
                    dm.ExecNonQuery("sptUserServiceValid")
                    If dm.ReturnValue > 0 Then serviceValid = True
                Else
                    serviceValid = True
                End If
                If serviceValid Then
                    If result.Length = 0 Then
                        ' Keys pass through CLng, so the returned list has only numeric text; an
                        ' entry such as " 12" becomes "12".
                        result = CStr(CLng(keys.GetValue(keysIdx)))
                    Else
                        result = result & "," & CStr(CLng(keys.GetValue(keysIdx)))
                    End If
                End If
            Next
        End If
        Return result
    End Function

#End Region

#Region "CF All Update "
    ''' <summary>
    ''' Marks one assignment complete using the chosen date rule. It also stamps the traffic review,
    ''' and the first time an assignment is completed it moves the project to the task's next
    ''' status. An assignment that does not exist is ignored.
    ''' </summary>
    Private Sub UpdateAssignment(ByVal TaskUserKey As Int64, ByVal setCompleteTo As Integer, ByVal actualComplete As String)
        ' Loads the current user's settings so that s.TimeZoneIndex is available for the UTC
        ' review date.
        s.Load("user", userKey)

        dm.RemoveParameters(False)
        dm.AddParameter("@TaskUserKey", TaskUserKey)
        Dim row As DataRow = dm.ExecuteDataRow("sptTaskAssignmentGet")
        If Not dm.Populated Then
            'Row does not exist
            Exit Sub
        End If

        Dim bStartDateNeedsUpdate As Boolean
        Dim bReviewedByTrafficNeedsUpdate As Boolean, bActualCompleteNeedsUpdate As Boolean
        Dim projectKey As Int64 = OverrideNull(row("projectKey"), CLng(0))
        Dim taskKey As Int64 = OverrideNull(row("TaskKey"), CLng(0))
        Dim TaskName As String = OverrideNull(row("TaskName"))
        Dim TaskID As String = OverrideNull(row("TaskID"))
        Dim ActStart As String = OverrideNull(row("ActStart"), "")
        Dim ActComplete As String = OverrideNull(row("ActComplete"), "")
        Dim PlanStart As String = OverrideNull(row("PlanStart"), "")
        Dim PlanComplete As String = OverrideNull(row("PlanComplete"), "")
        Dim ReviewedByTraffic As Int32 = OverrideNull(row("ReviewedByTraffic"), CLng(0))
        Dim ReviewedByDate As String = OverrideNull(row("ReviewedByDate"), "")

        ' Keeps an existing review date only when the row is already marked reviewed and has a
        ' date; otherwise the current time in UTC is used.
        If ReviewedByTraffic = 0 Or Len(ReviewedByDate) = 0 Then
            ReviewedByDate = ToUTCTime(Now, s.TimeZoneIndex)
        End If

        ' If the assignment is already complete, its dates are left unchanged and only the review
        ' fields are rewritten (UpdateActuals 0).
        If ActComplete.Length > 0 Then
            bActualCompleteNeedsUpdate = True
        Else
            ' setCompleteTo chooses the complete date: 0 uses today, 1 uses the planned complete
            ' date, and 2 uses the date supplied by the caller.
            Select Case setCompleteTo
                Case 0
                    ActComplete = Now.ToShortDateString
                Case 1
                    ActComplete = PlanComplete
                Case 2
                    ActComplete = actualComplete
            End Select

            Dim completeDate As Date = ActComplete
            Dim startDate As Date
            ' If an actual start exists and is later than the complete date, a warning is added
            ' and nothing is written for this assignment.
            If ActStart.Length > 0 Then
                startDate = CDate(ActStart)
                If startDate > completeDate Then
                    AddWarning(row)
                Else
                    bStartDateNeedsUpdate = True
                End If
            Else
                ' Without an actual start, the planned start is used. If that is later than the
                ' complete date, start is pulled back to the complete date. For example, plan
                ' start 10 May with complete 3 May gives a start of 3 May.
                ActStart = PlanStart
                startDate = CDate(PlanStart)
                If startDate > completeDate Then
                    ActStart = ActComplete
                    bStartDateNeedsUpdate = True
                Else
                    bStartDateNeedsUpdate = True
                End If
            End If
        End If
        If bStartDateNeedsUpdate Then
            'flag project for rescheduling if a user changes the dates.
            If ActStart <> PlanStart Or ActComplete <> PlanComplete Then
                If Not mhProjects.ContainsKey(projectKey) Then
                    mhProjects.Add(projectKey, projectKey)
                End If
            End If
        End If

        If bStartDateNeedsUpdate Or bActualCompleteNeedsUpdate Then
            dm.RemoveParameters(False)
            dm.AddParameter("@TaskUserKey", TaskUserKey)
            If bActualCompleteNeedsUpdate Then
                dm.AddParameter("@UpdateActuals", CLng(0))
            Else
                ' UpdateActuals is 1 only for a first-time completion, when the new actual dates
                ' must be stored.
                dm.AddParameter("@UpdateActuals", CLng(1))
            End If
            dm.AddParameter("@ActStart", ActStart)
            dm.AddParameter("@ActComplete", ActComplete)
            dm.AddParameter("@ReviewedByDate", ReviewedByDate)
            dm.AddParameter("@ReviewedByKey", userKey)
            dm.ExecNonQuery("sptTaskAssignmentUpdateReviewedByTraffic")

            ActivityBase.copyRecurringTaskToDos(userKey, projectKey, taskKey)
            LogEvent(companyKey, userKey, "Project", projectKey, _
                              "Task Completed", projectKey, _
                              "Task " & TaskID & "-" & TaskName & " was marked completed", OverrideNull(row("ProjectNumber")))
            'Update the TaskUser's status
            If Not bActualCompleteNeedsUpdate Then
                Dim tskObj As New Task
                tskObj.SetDefaultStatusForCompletedTaskUser(TaskUserKey)

                ' update project status to the task's next status
                Dim taskRow As DataRow = GetTaskRow(taskKey)
                If Not taskRow Is Nothing Then
                    ' TCProjectStatusKey is the project status to move to when the task completes;
                    ' 0 means the project status is left as it is.
                    Dim nextStatusKey As Int64 = OverrideNull(taskRow("TCProjectStatusKey"), CLng(0))
                    If nextStatusKey > 0 Then
                        Dim projectRow As DataRow = GetProjectRow(projectKey)
                        If Not projectRow Is Nothing Then
                            dm.RemoveParameters(False)
                            dm.AddParameter("@UserKey", userKey)
                            dm.AddParameter("@ProjectKey", OverrideBlank(projectKey, CLng(0), ""))
                            dm.AddParameter("@ProjectStatusKey", nextStatusKey)
                            dm.ExecNonQuery("sptProjectUpdateStatus")

                            ' The project is reread after the status update so the old and new
                            ' values compared below reflect what was actually saved.
                            Dim updateProjectRow As DataRow = GetProjectRow(projectKey)
                            Dim oldStatus As Int64 = OverrideNull(projectRow("ProjectStatusKey"), CLng(0))
                            Dim newStatus As Int64 = OverrideNull(updateProjectRow("ProjectStatusKey"), CLng(0))
                            addAutomationEvent("project", "status", projectKey, CStr(oldStatus), CStr(newStatus))

                            Setup.notifyProjectStatusUsers(projectKey, oldStatus, newStatus, companyKey, userKey, userEmail)
                        End If
                    End If
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Appends one HTML line naming the project, task and assignment to the warnings shared across
    ''' the batch.
    ''' </summary>
    Private Sub AddWarning(ByVal row As DataRow)
        Dim warningMsg As String = ""
        warningMsg = warningMsg & "Project: " & OverrideNull(row("ProjectNumber"), "")
        warningMsg = warningMsg & " ,Task: " & OverrideNull(row("TaskID"), "")
        warningMsg = warningMsg & ", Assignment: " & OverrideNull(row("Title"), "") & "<br>"
        msWarningMsg &= warningMsg
    End Sub

    ''' <summary>
    ''' Reschedules each project collected in mhProjects, passing automationList along.
    ''' </summary>
    Private Sub RescheduleProjects()
        If mhProjects.Count = 0 Then Exit Sub

        Dim de As IDictionaryEnumerator = mhProjects.GetEnumerator
        Dim key As Int64
        Do While de.MoveNext()
            key = CType(de.Key, Int64)
            RescheduleProject(key, userKey, automationList)
        Loop

    End Sub

#End Region

#Region "Update Multiple Assignments - Project Custom Fields"
    ''' <summary>
    ''' Saves selected project custom fields on many projects. A field is saved for a project only
    ''' when options("change" &amp; FieldDefKey) equals 1. Each save sends CFManager a request
    ''' holding just that one field and its "f" &amp; FieldDefKey value.
    ''' </summary>
    Public Function updateProjectCustomFields(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then Return response

        'get array of values from dataGrid
        Dim options As ASObject = parms("options")
        Dim keyList As String = parms("keys")
        Dim cf As Object = options("CF")("fields")

        If cf.Length > 0 Then
            Dim projectKeys As Array = keyList.Split(",")
            ' Checks every project key against the current company before any field is saved.
            If Not projectsInCompany(projectKeys) Then Return setResponseAccessDenied()
            Dim prKey As Int64 = 0
            Dim key As Int64 = 0
            Dim sCheckProp As String = ""
            For key = 0 To projectKeys.Length - 1
                prKey = projectKeys.GetValue(key)

                For Each f As Object In cf
                    sCheckProp = "change" & f("FieldDefKey").ToString
                    If options(sCheckProp) = 1 Then
                        ' A new CFManager is used per field, so ChangedValues lists only that
                        ' field's changes.
                        Dim cfManager As New CFManager
                        Dim req As New ASObject
                        Dim values As New ASObject
                        Dim fields(0) As ASObject

                        values("f" & f("FieldDefKey").ToString) = options("CF")("values")("f" & f("FieldDefKey").ToString)
                        fields(0) = f
                        req("values") = values
                        req("fields") = fields
                        req("fieldSetKey") = options("CF")("fieldSetKey")
                        ' The automation event is recorded before the save, with the field key as
                        ' the old value and an empty new value.
                        Me.addAutomationEvent("project", "cf", prKey, OverrideBlank(f("FieldDefKey")), "")
                        cfManager.save(req, "Project", prKey, userKey)

                        Dim projectRow As DataRow = GetProjectRow(prKey)
                        ' Each changed value from the save is logged as its own event, with the
                        ' project name.
                        For Each v As String In cfManager.ChangedValues
                            LogEvent(companyKey, userKey, "Project", prKey, _
                                     "CF_Field Updated", prKey, _
                                     v, projectRow("ProjectName"))
                        Next
                    End If
                Next
            Next
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Returns True when no listed project belongs to another company. Keys pass through CLng
    ''' before entering the SQL list. An empty list returns True without a query. Keys with no
    ''' project row are not counted, and a null scalar counts as 1.
    ''' </summary>
    Private Function projectsInCompany(ByVal projectKeys As Array) As Boolean
        Dim keys As String = ""
        For Each k As Object In projectKeys
            If keys.Length = 0 Then
                keys = CStr(CLng(k))
            Else
                keys = keys & "," & CStr(CLng(k))
            End If
        Next
        If keys.Length = 0 Then Return True
        dm.RemoveParameters(False)
        dm.AddParameter("@CompanyKey", companyKey)
        Dim sql As String = "SELECT COUNT(*) FROM tProject p (nolock) WHERE p.ProjectKey IN (" & keys & ") AND ISNULL(p.CompanyKey, -1) <> @CompanyKey"
        Dim result As Int64 = OverrideNull(dm.ExecScalar(CommandType.Text, sql), CLng(1))
        Return result = 0
    End Function

#End Region

#Region "Copy Activity Attachments"

    ''' <summary>
    ''' Passes the whole request to Setup.copyActivityAttachments. On a failed init it still returns
    ''' a rebuilt response from setResponse.
    ''' </summary>
    Public Function copyActivityAttachments(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then Return setResponse()

        Dim oSetup As New Setup

        oSetup.copyActivityAttachments(request)

        Return setResponse()
    End Function
#End Region
End Class
End Namespace
