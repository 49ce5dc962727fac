' Server-side handlers for a resource-manager traffic board. assignTasks reassigns each requested
' task-user record to one target user through a stored procedure, logs it, recalculates buckets
' and can email the target user; it then schedules one update per touched project and returns
' old-to-new key mappings. loadRMStaff loads filter keys into connection-scoped temp tables and
' then runs the staff procedure over them. The remaining handlers store expand/collapse state, run
' package setup once, and return a user row. Each public handler returns setResponse() only when
' initRequest accepts the request, and otherwise returns response.
Imports GALTEVIO.Framework
Imports System.Math
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Project
Partial Public Class Traffic
    Inherits GALTEVIO.Framework.RemoteObjectHandler

    Function assignTasks(request As ASObject) As ASObject
        'Assign Tasks
        If initRequest(request) Then
            ' This local session is used only for Load and HasCustomization; every assignment
            ' query and procedure call below goes through Me.db.
            Dim db As New DBSession
            Dim email As New GALTEVIO.Framework.EmailV2(Me.companyKey, Me.userKey)
            Dim emailData As New ASObject
            ' The application name is passed on to TaskUserHour, which tags the bucket
            ' recalculations done in the loop.
            Dim app As String = u.OverrideBlank(parms("application"), "NOT SET - RM ASSIGN TASKS")
            db.Load("user", Me.userKey)
            Dim tasks As Array
            ' This caller-supplied task list is used only when taskUserKeys is absent; otherwise
            ' it is replaced by database rows below.
            tasks = parms("tasks")
            Dim taskUserKeys() As Object
            taskUserKeys = parms("taskUserKeys")
            Dim useEmail As Boolean = True
            Dim newTaskUserData As New ArrayList

            Dim serviceName As String = ""
            Dim newService As Integer = 0
            ' With this customization, newService becomes 1 and is passed to every assign call as
            ' @UseNewUserDefaultService.
            If db.HasCustomization("lorbeVoChangeService") Then
                newService = 1
            End If

            ' The default is 1, so notifications stay on unless the caller sends exactly 0.
            If u.OverrideBlank(parms("sendNotification"), 1L) = 0 Then
                useEmail = False
            End If

            'Let's get the tasks using the taskuserkeys, instead of relying on data to be sent correctly by the js.
            If IsNothing(taskUserKeys) = False Then
                ' Only values that parse as Long are kept, and each is rebuilt from the parsed
                ' number, so the IN list holds digits only; for example "12", "abc", "7" becomes
                ' "12,7".
                Dim safeTaskUserKeys As New List(Of String)
                For Each taskUserKeyValue As Object In taskUserKeys
                    Dim parsedTaskUserKey As Long
                    If Long.TryParse(Convert.ToString(taskUserKeyValue), parsedTaskUserKey) Then safeTaskUserKeys.Add(parsedTaskUserKey.ToString)
                Next
                Dim commadelimTUK As String = Join(safeTaskUserKeys.ToArray, ",")
                tasks = Me.getArrayFromDataTable(Me.db.ExecuteDataTable(CommandType.Text, "SELECT * FROM vTaskUser WHERE TaskUserKey IN (" & commadelimTUK & ")")) 'Uses all taskusers regardless of whether they're marked export or not.
            End If

            Dim userData As DataRow
            ' The target user's row feeds the log message, the notification address, and the
            ' drag-drop reply.
            userData = f.GetUserRow(u.OverrideBlank(parms("userKey"), 0L))
            'Work tasks, reassign, and build data
            Dim updatedProjectsList As New ASObject 'ASObject instead of arraylist because sending an arraylist with long data in it fails. ASObject was already being sent with long data.
            Dim oldKeys As String = ""
            Dim currTask As New Hashtable
            Dim tuh As New GALTEVIO.Framework.TaskUserHour(app, Me.companyKey, Me.userKey, "")
            ' Each task is reassigned on its own, so one request can move tasks from several
            ' projects and several previous owners.
            For Each task As ASObject In tasks
                Dim taskUserKey As Long = u.OverrideBlank(task("TaskUserKey"), 0L)
                'Removing taskuser doesn't return a new taskuser key from stored procedure because we don't handover to self. Creating this var here in preparation for the IFTHEN below.
                Dim newtaskuserkey As Long
                ' Me.db is reused on every pass, so the parameters from the previous task must be
                ' cleared before adding new ones.
                Me.db.RemoveParameters()
                Me.db.AddParameter("@TaskKey", task("TaskKey"))
                ' A missing or zero key is sent as DBNull, so the procedure receives no existing
                ' task-user record.
                If taskUserKey > 0 Then
                    Me.db.AddParameter("@TaskUserKey", taskUserKey)
                Else
                    Me.db.AddParameter("@TaskUserKey", DBNull.Value)
                End If
                Me.db.AddParameter("@UserKey", parms("userKey"))
                Me.db.AddParameter("@TaskUserStatusKey", u.DBValue(u.OverrideBlank(parms("TaskUserStatusKey"), 0L), 0L))
                Me.db.AddParameter("@UseNewUserDefaultService", newService)
                Me.db.ExecNonQuery("sptTaskUserAssign")
                ' The return value is read straight after the call, before later helper calls can
                ' run other commands.
                newtaskuserkey = Me.db.ReturnValue

                ' This is overwritten on every pass, so after the loop it holds the key from the
                ' last task only.
                Me.data("TaskUserKey") = newtaskuserkey

                ' The message is built by concatenation; for example "T100 - Layout was reassigned
                ' to Ann from unassigned." appears when AssignedTo is null.
                f.LogEvent(userKey, "Project", task("ProjectKey"), "Task Reassigned", task("ProjectKey"), task("TaskID") + " - " + task("TaskName") + " was reassigned to " + userData("UserName") + " from " + u.OverrideNull(task("AssignedTo"), "unassigned."), "", "")

                ' The project key string is used as a dictionary key, so duplicates collapse;
                ' tasks in projects 5, 5 and 9 give two entries.
                updatedProjectsList(u.OverrideBlank(task("ProjectKey"), 0L).ToString) = True
                'Recalculate BucketAndHours <-> PhaseAmount since we only recalculated AssignedAmount <-> AssignedHours
                tuh.recalcBuckets(task("TaskKey"))

                'CREATE THE NEW TASKUSERMAP RECORD DATA
                currTask = New Hashtable
                ' A fresh Hashtable is made on each pass because the list stores references;
                ' reusing one table would leave every entry showing the last task.
                currTask.Add("OldTaskUserKey", taskUserKey)
                currTask.Add("NewTaskUserKey", newtaskuserkey)
                currTask.Add("CurrentTaskKey", task("TaskKey")) 'Passes updated TaskKey to RM when front-end got out of sync from a change.
                currTask.Add("NewHours", u.OverrideBlank(task("AssignedHours"), 0.0))

                'New assignmentkey for traffic boards
                'Possible to have multiple entiries of the same project assignment if user hands over to two different people
                Dim taskdata1 As DataRow = f.GetTaskUser(newtaskuserkey)
                ' The service name is taken from the newly assigned record and overwritten on each
                ' pass.
                serviceName = u.OverrideBlank(taskdata1("Service"), "")

                'Handling of handover to self so as not to require building tempAssignedHours for recalcAssignmentHours()
                Dim newAssignmentKey As Long
                ' Equal old and new keys are treated as a handover to self, so no assignment
                ' lookup is done and 0 is returned instead.
                If Not taskUserKey = newtaskuserkey Then
                    Dim newassignmentdata As DataRow = f.GetAssignedProjectUser(task("ProjectKey"), parms("userKey"))
                    newAssignmentKey = u.OverrideBlank(newassignmentdata("AssignmentKey"), 0L)
                Else
                    newAssignmentKey = 0
                End If

                currTask.Add("NewAssignmentKey", newAssignmentKey)
                currTask.Add("CurrentServiceDescription", serviceName)

                newTaskUserData.Add(currTask)

                ' Mail is sent only when the target user has a non-empty email and notifications
                ' were not turned off.
                If u.OverrideBlank(userData("Email")).Length And useEmail Then
                    With email
                        ' The shared emailData object only has its taskUserKey replaced, so each
                        ' message page is built for the current task.
                        emailData("taskUserKey") = newtaskuserkey
                        ' The subject, recipient and sender are set and the mail is sent only when
                        ' page processing returns a positive result.
                        If .processEmailPage(EmailV2.EmailType.WJCloudAssignTasks, userData("UserKey"), emailData) > 0 Then
                            .subject = .localizeSubject("|36872|Assignment Handoff|", EmailV2.EmailType.WJCloudAssignTasks)
                            .addTo(userData("Email"))
                            .from = Me.userEmail
                            .sendMail()
                        End If
                    End With
                End If
            Next

            ' One schedule call is made per distinct project, after all reassignments have
            ' finished.
            For Each key As DictionaryEntry In updatedProjectsList
                Me.scheduleUpdatedRTN(u.OverrideBlank(key.Key, 0L))
            Next

            Me.data.Add("OldTaskUserKeys", oldKeys) 'Depricated as we dont send files between task user records
            ' The bucket list is built from the same task rows the loop used, keyed by their
            ' TaskUserKey column, for the company's current day.
            Me.data("trafficBuckets") = TaskUserHour.loadBucketListForTaskUserList(tasks, "TaskUserKey", "", TaskUserHour.getCompanyToday(Me.companyKey, "", -1))

            'Array with all handover data since RM reload will not reload this record list, just reload with updated data.
            Me.data.Add("NewUserTaskData", newTaskUserData)

            ' Drag-drop callers also get back the source rows and the target user's key and name.
            If u.OverrideBlank(parms("returnDragDropData"), False) Then
                Me.data("originalTaskUsers") = tasks
                Me.data("toUserKey") = u.OverrideBlank(parms("userKey"), 0L)
                Me.data("toUserName") = userData("UserName")
            End If
            Return setResponse()
        End If
        ' When initRequest rejects the request, response is returned without running anything
        ' above.
        Return response
    End Function
    ''' <summary>
    ''' Builds one key-mapping entry tagged with table "lines", pairing an old key with its
    ''' replacement.
    ''' </summary>
    Private Function createMapItem(oldKey As String, newKey As String) As ASObject
        Dim temp As New ASObject
        temp("table") = "lines"
        temp("NewKey") = newKey
        temp("OldKey") = oldKey
        Return temp
    End Function
    Function updateExpandedCollapsed(ByVal request As ASObject) As ASObject
        'Called when user expands or collapses top-level item or group item on either RM tree
        If initRequest(request) Then
            ' The state is stored against the userKey sent in the request, under RMExpandCollapse
            ' in the trafficRM scope.
            Dim appSession As New GALTEVIO.Framework.AppSession("user", CStr(parms("userKey")))
            appSession.setValue("RMExpandCollapse", parms("expandCollapseValues"), "trafficRM")
            Return setResponse()
        End If
        Return response
    End Function
    Function initRM(ByVal request As ASObject) As ASObject
        If initRequest(request) Then
            Dim settings As String = ""
            Dim supportedBoolOptions As String = "adminUserSettings,prjviewspecs,prjnotes,prjviewtasks,prjMiscExpense,fileAccess,adminCreateProject,prjQuickAddTask,useActivities,calUseCalendar,prjEditToDos,approveadd,approveview,adminsetup_globaloptionslists"
            Dim supportedListOptions As String = "UseToDo,UseStatusOnToDo,UseDepartments,RequireDepartment,UseOffice,UseGLCompany,RequireGLCompany,UseMinHoursOnStaffSchedule"
            Dim referenceTables As String = "" 'json attributes will be returned only for tables requested
            ' Setup runs only when nothing is loaded yet; it receives the option lists and the
            ' reference tables whose attributes should be returned.
            If Not Me.loaded("loaded") Then Me.packageSetup(Me.data, settings, supportedBoolOptions, supportedListOptions, "trafficRM", "tDepartment,tOffice,tGLCompany,tTeam,tService")

            Return setResponse()
        End If
        Return response
    End Function
    Function loadRMStaff(ByVal request As ASObject) As ASObject
        If initRequest(request) Then
            'Generic RM version used at a variety of traffic board projects
            'First use settings and requested keys to create valid list of keys
            Dim validDepartmentKeys As String = u.OverrideBlank(parms("DepartmentKeys"), "")
            Dim validOfficeKeys As String = u.OverrideBlank(parms("OfficeKeys"), "")
            Dim validUserKeys As String = u.OverrideBlank(parms("UserKeys"), "")
            Dim validTeamKeys As String = u.OverrideBlank(parms("TeamKeys"), "")
            Dim validServiceKeys As String = u.OverrideBlank(parms("ServiceKeys"), "")

            ' One trailing pipe is removed from the department, office, team and service lists
            ' before they are split.
            If validDepartmentKeys.EndsWith("|") Then validDepartmentKeys = validDepartmentKeys.Remove(validDepartmentKeys.Length - 1)
            If validOfficeKeys.EndsWith("|") Then validOfficeKeys = validOfficeKeys.Remove(validOfficeKeys.Length - 1)
            If validTeamKeys.EndsWith("|") Then validTeamKeys = validTeamKeys.Remove(validTeamKeys.Length - 1)
            If validServiceKeys.EndsWith("|") Then validServiceKeys = validServiceKeys.Remove(validServiceKeys.Length - 1)
            ' SQL Server # temp tables last only for their connection, so the connection must stay
            ' open until the staff procedure has read them.
            db.AutoCloseConnection = False 'Because creating temp tables to hold lists

            'Transfer user-requested keys to temp tables
            db.RemoveParameters()
            'departmentKey
            Dim sql As String = "create table #departmentKeys (DepartmentKey int null)"
            ' The table is created even when no departments were requested, so the procedure can
            ' always read it, even if it is empty.
            db.ExecNonQuery(CommandType.Text, sql, True)
            If Len(validDepartmentKeys) > 0 Then
                ' Pipes become commas; for example "3||5|8" becomes "3|5|8", then "3,5,8", which
                ' gives the rows 3, 5 and 8.
                validDepartmentKeys = u.Replace(u.Replace(validDepartmentKeys, "||", "|"), "|", ",")
                Dim departmentsArray As Array = validDepartmentKeys.Split(","c)
                For i As Integer = 0 To departmentsArray.Length - 1
                    Dim departmentKey As Long
                    ' Empty or non-numeric entries are skipped, and the inserted value is the
                    ' parsed number rather than the raw text.
                    If u.OverrideBlank(departmentsArray(i)).Length > 0 AndAlso Long.TryParse(Convert.ToString(u.OverrideBlank(departmentsArray(i), 0L)), departmentKey) Then
                        sql = "insert #departmentKeys (DepartmentKey) "
                        sql &= " values (" & departmentKey & ") "
                        db.ExecNonQuery(CommandType.Text, sql, True)
                    End If
                Next
            End If
            'officeKey
            sql = "create table #officeKeys (OfficeKey int null)"
            ' The office list follows the same create, normalize, parse and insert steps as
            ' departments.
            db.ExecNonQuery(CommandType.Text, sql, True)
            If Len(validOfficeKeys) > 0 Then
                validOfficeKeys = u.Replace(u.Replace(validOfficeKeys, "||", "|"), "|", ",")
                Dim officeArray As Array = validOfficeKeys.Split(","c)
                For i As Integer = 0 To officeArray.Length - 1
                    Dim officeKey As Long
                    If u.OverrideBlank(officeArray(i)).Length > 0 AndAlso Long.TryParse(Convert.ToString(u.OverrideBlank(officeArray(i), 0L)), officeKey) Then
                        sql = "insert #officeKeys (OfficeKey) "
                        sql &= " values (" & officeKey & ") "
                        db.ExecNonQuery(CommandType.Text, sql, True)
                    End If
                Next
            End If
            'userKey
            sql = "create table #userKeys (UserKey int null)"
            ' The user list is not trimmed of a trailing pipe above; any empty final entry is
            ' dropped by the length check inside the loop.
            db.ExecNonQuery(CommandType.Text, sql, True)
            If Len(validUserKeys) > 0 Then
                validUserKeys = u.Replace(u.Replace(validUserKeys, "||", "|"), "|", ",")
                Dim userArray As Array = validUserKeys.Split(","c)
                For i As Integer = 0 To userArray.Length - 1
                    Dim listUserKey As Long
                    If u.OverrideBlank(userArray(i)).Length > 0 AndAlso Long.TryParse(Convert.ToString(u.OverrideBlank(userArray(i), 0L)), listUserKey) Then
                        sql = "insert #userKeys (UserKey) "
                        sql &= " values (" & listUserKey & ") "
                        db.ExecNonQuery(CommandType.Text, sql, True)
                    End If
                Next
            End If
            'teamKey
            sql = "create table #teamKeys (TeamKey int null)"
            ' The team list uses the same pattern, and teams fill their own temp table.
            db.ExecNonQuery(CommandType.Text, sql, True)
            If Len(validTeamKeys) > 0 Then
                validTeamKeys = u.Replace(u.Replace(validTeamKeys, "||", "|"), "|", ",")
                Dim teamArray As Array = validTeamKeys.Split(","c)
                For i As Integer = 0 To teamArray.Length - 1
                    Dim teamKey As Long
                    If u.OverrideBlank(teamArray(i)).Length > 0 AndAlso Long.TryParse(Convert.ToString(u.OverrideBlank(teamArray(i), 0L)), teamKey) Then
                        sql = "insert #teamKeys (TeamKey) "
                        sql &= " values (" & teamKey & ") "
                        db.ExecNonQuery(CommandType.Text, sql, True)
                    End If
                Next
            End If
            'serviceKey
            sql = "create table #serviceKeys (ServiceKey int null)"
            ' This is the last temp table; all five must exist before the procedure call below.
            db.ExecNonQuery(CommandType.Text, sql, True)
            If Len(validServiceKeys) > 0 Then
                validServiceKeys = u.Replace(u.Replace(validServiceKeys, "||", "|"), "|", ",")
                Dim serviceArray As Array = validServiceKeys.Split(","c)
                For i As Integer = 0 To serviceArray.Length - 1
                    Dim serviceKey As Long
                    If u.OverrideBlank(serviceArray(i)).Length > 0 AndAlso Long.TryParse(Convert.ToString(u.OverrideBlank(serviceArray(i), 0L)), serviceKey) Then
                        sql = "insert #serviceKeys (ServiceKey) "
                        sql &= " values (" & serviceKey & ") "
                        db.ExecNonQuery(CommandType.Text, sql, True)
                    End If
                Next
            End If

            'Include common columns from user, office, department, TaskUserStatus, Service and Team (inactive teams considered users)
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", userKey)
            ' Besides the temp tables, the procedure also receives the normalized comma-separated
            ' strings, or the DBValue form of those strings when they are empty.
            db.AddParameter("@DepartmentKeys", u.DBValue(validDepartmentKeys))
            db.AddParameter("@OfficeKeys", u.DBValue(validOfficeKeys))
            ' The GL company defaults to -1 when it is not supplied and then passes through
            ' DBValue with 0 as its second argument.
            db.AddParameter("@GLCompanyKey", u.DBValue(u.OverrideBlank(parms("GLCompanyKey"), -1L), 0L))
            db.AddParameter("@ServiceKeys", u.DBValue(validServiceKeys))
            db.AddParameter("@SelectedUserKeys", u.DBValue(validUserKeys))
            db.AddParameter("@TeamKeys", u.DBValue(validTeamKeys))
            ' The staff rows returned by the procedure are added to the response as a table.
            Me.addTable(db.ExecuteDataTable("sptUserGetStaffForRM"))
            Return setResponse()
        End If
        Return response
    End Function
    Function getUserInfo(ByVal request As ASObject) As ASObject
        'Get any missing user information
        If initRequest(request) Then
            'Get the info requested
            Me.data("user") = u.getASObjectFromDataRow(f.GetUserRow(parms("userKey")))
            Return setResponse()
        End If
        Return response
    End Function
End Class
End Namespace
