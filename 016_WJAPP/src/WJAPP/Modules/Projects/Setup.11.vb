' Manages which users are assigned to a project, which services each assigned user is linked to,
' and each user's notification subscriptions. Every public method first calls initRequest and
' returns the prepared response as is if that fails. It then reads client values from parms and
' runs stored procedures through the shared db object, clearing its parameters before each call.
' Changes are recorded through LogEvent, and values for the client are written into data. Where a
' procedure's negative return value is checked, it is reported through appendError instead of
' throwing.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Projects
    Partial Public Class Setup
        Inherits RemoteObjectHandler
        Implements IValidation

        ''' <summary>
        ''' Takes one of three paths. If the user changed and hasAssignments is set, the project is
        ''' reassigned in place and the services are added for the new user. If the user changed
        ''' without assignments, the old assignment is deleted and a new one inserted using the new
        ''' user's hourly rate. If the user did not change, the user's service links are rebuilt and
        ''' a web hook entry is queued. keyMap carries one map pairing OldKey with NewKey in the
        ''' changed-user paths.
        ''' </summary>
        Public Function updateProjectAssigned(ByVal request As ASObject) As ASObject
            If initRequest(request, True, False) = False Then
                Return response
            End If

            Dim objfunc As New Functions()
            ' serviceKeys is comma separated; for example "3,,7" splits into "3", "" and "7", and
            ' the loops below skip the empty entry. A blank value gives one empty element, so no
            ' services are inserted.
            Dim serviceKeys As String = u.OverrideBlank(parms("serviceKeys"), "")
            Dim userChanged As Boolean = u.OverrideBlank(parms("userChanged"), False, "")
            Dim assignedData As ASObject = parms("assignedData")
            Dim arrServiceKeys As Array = serviceKeys.Split(","c)
            Dim projectKey As Long = u.OverrideBlank(assignedData("ProjectKey"), 0L, "")
            Dim assignedUserKey As Long = u.OverrideBlank(assignedData("UserKey"), 0L, "")
            Dim hasAssignments As Boolean = u.OverrideBlank(assignedData("hasAssignments"), False, "")
            Dim _keyMap As New ArrayList()
            Dim _map As New ASObject

            ' Echoed back on every path, including the early error returns.
            data.Add("HasAssignments", hasAssignments)

            ' These are used only in the unchanged-user path, as text for the log. They go through
            ' CLng there, so each must hold a single numeric key, for example "12".
            Dim addedServices As String = u.OverrideBlank(parms("addedServices"), "")
            Dim deletedServices As String = u.OverrideBlank(parms("deletedServices"), "")

            If userChanged Then
                ' OldKey is the assignment key the client currently holds. The client can match it
                ' against NewKey in keyMap to replace its row's key.
                _map.Add("OldKey", u.OverrideBlank(assignedData("AssignmentKey")))

                _map("OldKey") = u.OverrideBlank(assignedData("AssignmentKey")) 'captures the old key

                Dim oldUserKey As Long = u.OverrideBlank(assignedData("OldUserKey"))
                Dim dr_oldUser As DataRow = objfunc.GetUserRow(oldUserKey)
                Dim projectNumber As String = u.OverrideBlank(assignedData("ProjectNumber"))

                ' Only the insert path below reads this row, for HourlyRate.
                Dim dr_user As DataRow = objfunc.GetUserRow(assignedUserKey)
                Dim ServiceName As String = ""

                If hasAssignments Then

                    ' Each procedure call starts with RemoveParameters so parameters from the
                    ' previous call on the shared db object do not carry over.
                    db.RemoveParameters(False)
                    db.AddParameter("@ProjectKey", projectKey, 0, 0)
                    db.AddParameter("@OldUserKey", oldUserKey, 0, 0)
                    db.AddParameter("@NewUserKey", assignedUserKey, 0, 0)
                    db.ExecNonQuery("spProjectReassignUserPlat")
                    ' Return values -1 and -2 are reported with the matching code and the
                    ' AssignmentKey. Any other negative value adds no error but still returns
                    ' early. In both cases the service inserts and logging are skipped. NewKey is
                    ' set to the old AssignmentKey, so keyMap maps the row to its own key.
                    If db.ReturnValue < 0 Then
                        Select Case db.ReturnValue
                            Case -1
                                appendError("-1", "row", u.OverrideBlank(assignedData("AssignmentKey")), "assignProjectUser")
                            Case -2
                                appendError("-2", "row", u.OverrideBlank(assignedData("AssignmentKey")), "assignProjectUser")
                        End Select
                        _map.Add("NewKey", u.OverrideBlank(assignedData("AssignmentKey")))
                        _map.Add("OldUserKey", oldUserKey)
                        _map.Add("OldUserName", objfunc.GetUserName(oldUserKey))
                        _keyMap.Add(_map)
                        data("keyMap") = _keyMap.ToArray()
                        Return response
                    End If

                    ' After the reassignment, each non-empty service key is linked to the new
                    ' user. A non-numeric entry makes CLng throw.
                    If (Not arrServiceKeys Is Nothing) Then
                        For i As Integer = 0 To arrServiceKeys.Length - 1
                            If arrServiceKeys(i) <> "" Then
                                db.RemoveParameters(False)
                                db.AddParameter("@ProjectKey", projectKey, 0, 0)
                                db.AddParameter("@UserKey", assignedUserKey, 0, 0)
                                db.AddParameter("@ServiceKey", CLng(arrServiceKeys.GetValue(i)), 0, 0)
                                db.ExecNonQuery("sptProjectUserServicesInsertIndividual")
                            End If
                        Next
                    End If

                    ' The change is logged as two events, a removal naming the old user and an
                    ' addition naming the new one.
                    objfunc.LogEvent(companyKey, userKey, "Project", projectKey, "Users Removed From Project", projectKey, objfunc.GetUserName(oldUserKey) & " has been removed from the project.", projectNumber, "", 0L)
                    data.Add("OldAssignmentKey", u.OverrideBlank(assignedData("AssignmentKey")))
                    objfunc.LogEvent(companyKey, userKey, "Project", projectKey, "Users Added To Project", projectKey, objfunc.GetUserName(assignedUserKey) & " has been added to the project.", projectNumber, "", 0L)
                    'gets intial assignment data to client
                    Dim DataArssign As DataRow = objfunc.GetAssignedProjectUser(projectKey, assignedUserKey)
                    ' The new assignment's flags are copied into data so the client can refresh
                    ' the row without reloading the team.
                    data.Add("SubscribeDiary", u.OverrideBlank(DataArssign("SubscribeDiary")))
                    data.Add("SubscribeToDo", u.OverrideBlank(DataArssign("SubscribeToDo")))
                    data.Add("SubscribeFileUpload", u.OverrideBlank(DataArssign("SubscribeFileUpload")))
                    data.Add("DeliverableNotify", u.OverrideBlank(DataArssign("DeliverableNotify")))
                    data.Add("DeliverableReviewer", u.OverrideBlank(DataArssign("DeliverableReviewer")))
                    data.Add("HourlyRate", u.OverrideBlank(DataArssign("HourlyRate")))
                    data.Add("NoUnassign", u.OverrideBlank(DataArssign("NoUnassign")))
                    data.Add("HasTaskCompleted", u.OverrideBlank(DataArssign("HasTaskCompleted")))
                    data.Add("HasStartedTaskAssignments", u.OverrideBlank(DataArssign("HasStartedTaskAssignments")))
                    data.Add("HasCompletedTaskAssignments", u.OverrideBlank(DataArssign("HasCompletedTaskAssignments")))
                    data.Add("AssignmentKey", u.OverrideBlank(DataArssign("AssignmentKey")))
                    ' NewKey takes the key read back from the database, so keyMap pairs the
                    ' client's old key with the current one.
                    _map.Add("NewKey", DataArssign("AssignmentKey"))
                    _keyMap.Add(_map)
                    data("keyMap") = _keyMap.ToArray()

                Else
                    ' Without assignments, the old user's assignment is deleted outright and a
                    ' fresh one is inserted for the new user.
                    db.RemoveParameters(False)
                    db.AddParameter("@ProjectKey", projectKey, 0, 0)
                    db.AddParameter("@UserKey", oldUserKey, 0, 0)
                    db.ExecNonQuery("sptAssignmentDelete")
                    ' In this delete check, a return of -1 is reported with code "-2" and -2 with
                    ' code "-1", the same mapping deleteProjectAssigned uses. No insert happens
                    ' after an error.
                    If db.ReturnValue < 0 Then
                        Select Case db.ReturnValue
                            Case -1
                                appendError("-2", "row", u.OverrideBlank(assignedData("AssignmentKey")), "assignProjectUser")
                            Case -2
                                appendError("-1", "row", u.OverrideBlank(assignedData("AssignmentKey")), "assignProjectUser")
                        End Select
                        _map.Add("NewKey", u.OverrideBlank(assignedData("AssignmentKey")))
                        _map.Add("OldUserKey", oldUserKey)
                        _map.Add("OldUserName", objfunc.GetUserName(oldUserKey))
                        _keyMap.Add(_map)
                        data("keyMap") = _keyMap.ToArray()
                        Return response
                    End If
                    ' OldAssignmentKey tells the client which row was removed before the new one
                    ' is added.
                    data.Add("OldAssignmentKey", u.OverrideBlank(assignedData("AssignmentKey")))
                    objfunc.LogEvent(companyKey, userKey, "Project", projectKey, "Users Removed From Project", projectKey, objfunc.GetUserName(oldUserKey) & " has been removed from the project.", projectNumber, "", 0L)
                    db.RemoveParameters(False)
                    db.AddParameter("@ProjectKey", projectKey, 0, 0)
                    db.AddParameter("@UserKey", assignedUserKey, 0, 0)
                    ' The new user's HourlyRate is used as the assignment rate. It defaults to 0.0
                    ' when blank.
                    db.AddParameter("@HourlyRate", SqlDbType.Money, u.OverrideBlank(dr_user("HourlyRate"), 0.0, "", 2))
                    db.ExecNonQuery("sptAssignmentInsert")
                    objfunc.LogEvent(companyKey, userKey, "Project", projectKey, "Users Added To Project", projectKey, objfunc.GetUserName(assignedUserKey) & " has been added to the project.", projectNumber, "", 0L)
                    'gets intial assignment data to client
                    Dim DataArssign As DataRow = objfunc.GetAssignedProjectUser(projectKey, assignedUserKey)
                    data.Add("SubscribeDiary", u.OverrideBlank(DataArssign("SubscribeDiary")))
                    data.Add("SubscribeToDo", u.OverrideBlank(DataArssign("SubscribeToDo")))
                    data.Add("SubscribeFileUpload", u.OverrideBlank(DataArssign("SubscribeFileUpload")))
                    data.Add("DeliverableNotify", u.OverrideBlank(DataArssign("DeliverableNotify")))
                    data.Add("DeliverableReviewer", u.OverrideBlank(DataArssign("DeliverableReviewer")))
                    data.Add("HourlyRate", u.OverrideBlank(DataArssign("HourlyRate")))
                    data.Add("NoUnassign", u.OverrideBlank(DataArssign("NoUnassign")))
                    data.Add("HasTaskCompleted", u.OverrideBlank(DataArssign("HasTaskCompleted")))
                    data.Add("HasStartedTaskAssignments", u.OverrideBlank(DataArssign("HasStartedTaskAssignments")))
                    data.Add("HasCompletedTaskAssignments", u.OverrideBlank(DataArssign("HasCompletedTaskAssignments")))
                    data.Add("AssignmentKey", u.OverrideBlank(DataArssign("AssignmentKey")))
                    _map.Add("NewKey", DataArssign("AssignmentKey"))
                    ' Services are linked only after the new assignment has been inserted and its
                    ' key recorded in _map.
                    If (Not arrServiceKeys Is Nothing) Then
                        For i As Integer = 0 To arrServiceKeys.Length - 1
                            If arrServiceKeys(i) <> "" Then
                                db.RemoveParameters(False)
                                db.AddParameter("@ProjectKey", projectKey, 0, 0)
                                db.AddParameter("@UserKey", assignedUserKey, 0, 0)
                                db.AddParameter("@ServiceKey", CLng(arrServiceKeys.GetValue(i)), 0, 0)
                                db.ExecNonQuery("sptProjectUserServicesInsertIndividual")
                            End If
                        Next
                    End If
                    _keyMap.Add(_map)
                    data("keyMap") = _keyMap.ToArray()
                End If
            Else
                ' With the same user, every service link for this user on the project is deleted
                ' and the list in serviceKeys is inserted again. serviceKeys must therefore name
                ' every service to keep, not only the added ones.
                db.RemoveParameters(False)
                db.AddParameter("@ProjectKey", projectKey, 0, 0)
                db.AddParameter("@UserKey", assignedUserKey, 0, 0)
                db.ExecNonQuery("sptProjectUserServiceDelete")
                ' Only one deleted and one added service are described in the log, each looked up
                ' by the single key in its string.
                If deletedServices.Length > 0 Then
                    objfunc.LogEvent(companyKey, userKey, "Project", projectKey, "Services deleted for a Team Member", projectKey, "The following service '" & objfunc.GetServiceDescription(CLng(deletedServices), "") & "' has been removed from " & objfunc.GetUserName(assignedUserKey), u.OverrideBlank(assignedData("ProjectNumber")), "", 0L)
                End If
                If addedServices.Length > 0 Then
                    objfunc.LogEvent(companyKey, userKey, "Project", projectKey, "Services added for a Team Member", projectKey, "The following service '" & objfunc.GetServiceDescription(CLng(addedServices), "") & "' has been added to  " & objfunc.GetUserName(assignedUserKey), u.OverrideBlank(assignedData("ProjectNumber")), "", 0L)
                End If
                If (Not arrServiceKeys Is Nothing) Then
                    For i As Integer = 0 To arrServiceKeys.Length - 1
                        If arrServiceKeys(i) <> "" Then
                            db.RemoveParameters(False)
                            db.AddParameter("@ProjectKey", projectKey, 0, 0)
                            db.AddParameter("@UserKey", assignedUserKey, 0, 0)
                            db.AddParameter("@ServiceKey", CLng(arrServiceKeys.GetValue(i)), 0, 0)
                            db.ExecNonQuery("sptProjectUserServicesInsertIndividual")
                        End If
                    Next
                End If

                ' The assignment itself is unchanged, so the client's key is echoed back as is.
                data.Add("AssignmentKey", u.OverrideBlank(assignedData("AssignmentKey")))

                'To add a Web Hook entry to the queue table for Web Hook API
                Dim EntityDisplayData As String
                EntityDisplayData = objfunc.GetUserName(assignedUserKey)
                ' Only this path queues a web hook entry. It marks the ProjectTeams entity, keyed
                ' by the assignment key, with action "U" and the user's name as display text.
                db.RemoveParameters(False)
                db.AddParameter("@CompanyKey", companyKey, 0, 0)
                db.AddParameter("@Entity", "ProjectTeams", 0, 0)
                db.AddParameter("@EntityKey", u.OverrideBlank(assignedData("AssignmentKey")), 0, 0)
                db.AddParameter("@Action", "U", 0, 0)
                db.AddParameter("@EntityDisplayData", EntityDisplayData, 0, 0)
                db.ExecNonQuery("spApiWebHookQueueInsert")

            End If
            Return response
        End Function


        ''' <summary>
        ''' Assigns each user in the users array to the project, then returns the project's full
        ''' assigned-user table. The insert procedure's return value decides whether an addition is
        ''' logged. A user it does not insert (return value 0 or less) gets neither a log entry nor
        ''' an error.
        ''' </summary>
        Public Function addPeopleToProject(request As ASObject) As ASObject
            If initRequest(request, True, False) = False Then
                Return response
            End If

            Dim objfunc As New Functions()
            Dim users As Array = parms("users")
            Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0L, "")
            Dim projectNumber As String = u.OverrideBlank(parms("projectNumber"), "")

            Dim assignedUserKey As Long

            If Not users Is Nothing Then
                For Each user As Object In users
                    ' Each element is read late bound. Its UserKey must convert to Long, otherwise
                    ' CLng throws and later users are not processed.
                    assignedUserKey = CLng(user("UserKey"))

                    db.RemoveParameters(False)
                    db.AddParameter("@ProjectKey", projectKey, 0, 0)
                    db.AddParameter("@UserKey", assignedUserKey, 0, 0)
                    db.ExecNonQuery("sptAssignmentInsertFromTask")
                    ' Only a positive return value counts as an added user worth logging.
                    If db.ReturnValue > 0 Then
                        objfunc.LogEvent(companyKey, userKey, "Project", projectKey, "Users Added To Project", projectKey, objfunc.GetUserName(assignedUserKey) & " has been added to the project.", projectNumber, "", 0L)
                    End If
                Next
            End If

            ' The team table is reloaded even when users is Nothing, so the client always receives
            ' the current list for projectKey.
            db.RemoveParameters(False)
            db.AddParameter("@ProjectKey", projectKey, 0, 0)
            data.Add("projectUsers", db.ExecuteDataTable("spProjectLoadAssignedUsers"))

            Return response
        End Function

        ''' <summary>
        ''' Saves subscription and notification flags for each user listed in changes.updatedItems
        ''' on one project.
        ''' </summary>
        Public Function updateProjectAssignedSubscription(ByVal request As ASObject) As ASObject


            If initRequest(request, True, False) = False Then
                Return response
            End If

            ' A request without changes returns at once and updates nothing.
            If Not parms.ContainsKey("changes") Then
                Return setResponse()
            End If

            Dim changes As ASObject = parms("changes")
            Dim updatedItems As Object() = changes("updatedItems")
            ' projectKey is converted directly rather than through OverrideBlank, so it gets no
            ' default.
            Dim projectKey As Long = parms("projectKey")

            For Each item As ASObject In updatedItems
                db.RemoveParameters(False)
                db.AddParameter("@ProjectKey", projectKey, 0, 0)
                ' Every flag defaults to 0 when blank, so a flag the client leaves out is stored
                ' as 0.
                db.AddParameter("@UserKey", u.OverrideBlank(item("UserKey"), 0L, ""), 0, 0)
                db.AddParameter("@SubscribeDiary", u.OverrideBlank(item("SubscribeDiary"), 0L, ""), 0, 0)
                db.AddParameter("@SubscribeToDo", u.OverrideBlank(item("SubscribeToDo"), 0L, ""), 0, 0)
                db.AddParameter("@DeliverableNotify", u.OverrideBlank(item("DeliverableNotify"), 0L, ""), 0, 0)
                db.AddParameter("@DeliverableReviewer", u.OverrideBlank(item("DeliverableReviewer"), 0L, ""), 0, 0)
                db.AddParameter("@SubscribeFileUpload", u.OverrideBlank(item("SubscribeFileUpload"), 0L, ""), 0, 0)
                db.ExecNonQuery("sptAssignmentUpdateSubscriptions")

                ' A return of -1 adds an error naming the user, and the loop goes on with the
                ' remaining items. Other return values are not checked.
                If db.ReturnValue = -1 Then
                    appendError(item("UserName") & " Is Not an active user", "row", "", "")
                End If
            Next

            Return setResponse()
        End Function

        ''' <summary>
        ''' Removes one user's assignment from a project, logs the removal and returns the
        ''' assignment key to the client.
        ''' </summary>
        Public Function deleteProjectAssigned(request As ASObject) As ASObject
            If initRequest(request, True, False) = False Then
                Return response
            End If

            Dim projectKey As Long = u.OverrideBlank(parms("projectKey"))
            Dim projectNumber As String = u.OverrideBlank(parms("projectNumber"))
            Dim removedUserKey As Long = u.OverrideBlank(parms("userKey"))
            db.RemoveParameters(False)
            db.AddParameter("@ProjectKey", projectKey, 0, 0)
            db.AddParameter("@UserKey", removedUserKey, 0, 0)
            db.ExecNonQuery("sptAssignmentDelete")
            ' -1 is reported with code "-2" and -2 with "-1". Any negative value returns before
            ' logging, so a failed delete is never logged as a removal.
            If db.ReturnValue < 0 Then
                Select Case db.ReturnValue
                    Case -1
                        appendError("-2", "row", u.OverrideBlank(parms("assignmentKey")), "assignProjectUser")
                    Case -2
                        appendError("-1", "row", u.OverrideBlank(parms("assignmentKey")), "assignProjectUser")
                End Select
                Return response
            End If
            f.LogEvent(companyKey, userKey, "Project", projectKey, "Users Removed From Project", projectKey, f.GetUserName(removedUserKey) & " has been removed from the project.", projectNumber, "", 0L)
            ' The client uses this key to drop the removed row.
            data.Add("AssignmentKey", u.OverrideBlank(parms("assignmentKey")))
            Return response
        End Function


    End Class
End Namespace
