' Project schedule service endpoints for a client that sends request objects. Each public function
' calls initRequest first, returns its response at once if that fails, then reads parms, checks
' access where it applies, fills data or tables, and ends with setResponse. They load to-dos with
' their attachments, e-mails and custom fields, load project conversations and attachments, send
' notifications after tasks change, reschedule a project, and insert a task below another one. The
' notification overload and insertTask share the instance's companyKey, userKey, automationList
' and db parameter list, so every query clears the parameters before adding its own.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Data.SqlClient
Imports GALTEVIO.Framework.Functions

Namespace WJAPP.Modules.Projects
    Partial Public Class [Schedule]
        Inherits TransactionEntryBase
        Implements IValidation


        Public Function loadToDos(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not checkAccess("tTask", OverrideBlank(parms("taskKey"), 0)) Then Return setResponseAccessDenied()

            ' Read once before the loop; without this right, to-dos made by and assigned to other
            ' users are removed below.
            Dim otherToDos As Boolean = getRight("prjViewOtherToDos")
            Dim useCustomFields As Boolean = OverrideBlank(parms("useCustomFields"), False)

            db.RemoveParameters()
            db.AddParameter("@TaskKey", DBValue(parms("taskKey")))
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@AllProject", OverrideBlank(parms("allProject"), 0))
            db.AddParameter("@ProjectKey", OverrideBlank(parms("projectKey"), 0))

            Dim ds As DataSet = db.ExecuteDataset("sptTaskGetToDos")

            If parms("Type") = 2 Then
                dt = ds.Tables(0)

                'filter records if User does not have the right to view other users' to-dos
                If Not otherToDos Then
                    ' Walks backward because RemoveAt shifts the later rows down. A row is kept
                    ' when the user is its originator, its assignee, or it has no assignee (null
                    ' or 0). For example, with originator 5, assignee 7 and user 9 the row is
                    ' removed, but with no assignee it stays.
                    For i As Integer = dt.Rows.Count - 1 To 0 Step -1
                        Dim dr As DataRow = dt.Rows(i)
                        If OverrideNull(dr("OriginatorUserKey"), 0) <> userKey And
                         OverrideNull(dr("AssignedUserKey"), 0) <> userKey And
                         OverrideNull(dr("AssignedUserKey"), 0) > 0 Then dt.Rows.RemoveAt(i)
                    Next
                End If


                ' Built after filtering, so the removed rows never reach attachments, e-mails or
                ' the response.
                Dim activity As Array = getArrayFromDataTable(dt)
                Dim activityKeys As New ArrayList
                For Each ao As ASObject In activity
                    activityKeys.Add(OverrideBlank(ao("ActivityKey"), 0))
                Next

                ' Skipped when there are no activities, since an empty IN () list is not valid
                ' SQL.
                If activityKeys.Count > 0 Then
                    ' The keys come from OverrideBlank with a default of 0, so the list is made of
                    ' numbers such as "12,15,0".
                    Dim ids = Join(activityKeys.ToArray(), ",")
                    'Load LOB
                    Dim sql = "Select * FROM tAttachment(nolock) WHERE	AssociatedEntity = 'tActivity' AND EntityKey IN (" + ids + ") ORDER BY FileName"
                    ' Clears the parameters left from sptTaskGetToDos before running the plain
                    ' text queries.
                    db.RemoveParameters()
                    Dim attachments As DataView = db.ExecuteDataView(CommandType.Text, sql)

                    'Load Emails
                    sql = "SELECT	ae.*, v.UserName FROM	tActivityEmail ae (nolock) INNER JOIN vUserName v (nolock) ON ae.UserKey = v.UserKey WHERE	ActivityKey IN (" + ids + ")"
                    Dim emails As DataView = db.ExecuteDataView(CommandType.Text, sql)

                    ' Both views are loaded once for all activities and then narrowed per activity
                    ' with RowFilter, instead of querying each activity.
                    For Each ao As ASObject In activity
                        Dim activityKey As Long = OverrideBlank(ao("ActivityKey"), 0)

                        Dim activityAttachments As New ArrayList
                        Dim activityEmails As New ArrayList

                        ' Setting RowFilter replaces the previous filter, so each pass sees only
                        ' the current activity's rows.
                        attachments.RowFilter = "EntityKey = " & activityKey
                        For Each drv As DataRowView In attachments
                            activityAttachments.Add(getASObjectFromDataRow(drv.Row))
                        Next

                        emails.RowFilter = "ActivityKey = " & activityKey
                        For Each drv As DataRowView In emails
                            activityEmails.Add(getASObjectFromDataRow(drv.Row))
                        Next

                        ao("Attachments") = activityAttachments.ToArray()
                        ao("EmailList") = activityEmails.ToArray()
                    Next
                End If

                ' loadCF is first called with a key of 0, and that result is sent as
                ' defaultCustomFieldData. Each activity then gets its own result from its
                ' CustomFieldKey, with a null key read as 0.
                If useCustomFields Then
                    Dim cf As New CFManager
                    Dim cfsk = cf.getFieldSetKey("Activity", companyKey)
                    Dim cfk As Long = 0
                    data.Add("defaultCustomFieldData", cf.loadCF(cfsk, cfk, False, userKey))

                    For Each ao As ASObject In activity
                        cfk = OverrideNull(ao("CustomFieldKey"), 0)
                        Dim akey As Long = OverrideNull(ao("ActivityKey"), 0)
                        ao("CF") = cf.loadCF(cfsk, cfk, False, userKey)
                    Next
                End If

                data("todos") = activity
            End If

            Return setResponse()
        End Function

        ''' <summary>
        ''' Runs sptUserServiceGetList in mode 1 for the user key given in parms, not the session
        ''' user.
        ''' </summary>
        Public Function getDefaultService(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            db.RemoveParameters()
            db.AddParameter("@UserKey", OverrideBlank(parms("userKey"), 0))
            db.AddParameter("@Mode", 1)
            data("service") = db.ExecuteASObject("sptUserServiceGetList")

            Return setResponse()
        End Function

        ''' <summary>
        ''' Returns the project diary, the attachments of its activities and the number of active
        ''' activity types.
        ''' </summary>
        Public Function getConversations(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim projectKey As Long = OverrideBlank(parms("projectKey"), 0)
            Dim r As New Rights(userKey)
            Dim dt As DataTable

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@ProjectKey", projectKey)
            db.AddParameter("@SubscribedUserKey", userKey)
            dt = db.ExecuteDataTable("sptActivityGetProjectDiary")
            ' The Rights object for the session user gives the time zone, and the three date
            ' columns are converted to it before the table is added.
            TableToLocalTime(dt, "DateUpdated", r.TimeZoneIndex)
            TableToLocalTime(dt, "DateAdded", r.TimeZoneIndex)
            TableToLocalTime(dt, "ThreadSort", r.TimeZoneIndex)
            addTable(dt, "diary")

            ' Attachments are loaded unless the client sends getAttachments as false.
            If OverrideBlank(parms("getAttachments"), True) Then
                Dim attachmentDt As DataTable = Nothing
                For Each dr As DataRow In dt.Rows
                    Dim attachments As New DataTable
                    attachments = Framework.CommonObjects.ActivityCore.getAttachments(CLng(dr("ActivityKey")), companyKey, userKey)
                    For Each drv In attachments.Rows
                        ' The combined table is cloned from the first attachment table that has
                        ' rows, so it stays Nothing when no diary activity has attachments.
                        If attachmentDt Is Nothing Then attachmentDt = attachments.Clone
                        attachmentDt.ImportRow(drv)
                    Next
                Next
                addTable(attachmentDt, "attachments")
            End If

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@Entity", DBNull.Value)
            db.AddParameter("@Active", 1)
            dt = db.ExecuteDataTable("sptActivityTypeGetList")
            ' Only the count is sent, written straight into response("data").
            response("data")("activityTypeCount") = dt.Rows.Count

            Return setResponse()
        End Function

        ''' <summary>
        ''' Collects the attachments of the conversations the client sends into one table, loading
        ''' each with the "tActivity" entity and False as the fifth argument.
        ''' </summary>
        Public Function getConvAttachments(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim conversations As Array = parms("conversations")
            Dim dt As DataTable

            For Each ao As ASObject In conversations
                Dim attachments As New DataTable
                attachments = Framework.CommonObjects.ActivityCore.getAttachments(CLng(ao("ActivityKey")), companyKey, userKey, "tActivity", False)
                For Each dr In attachments.Rows
                    If dt Is Nothing Then dt = attachments.Clone
                    dt.ImportRow(dr)
                Next
            Next

            addTable(dt, "attachments")

            Return setResponse()
        End Function

        ''' <summary>
        ''' taskChangeList maps task keys to a setProjectStatus flag, and a blank flag counts as
        ''' True. Keys are checked one at a time, so if the third key is denied, the first two have
        ''' already sent their notifications.
        ''' </summary>
        Public Function sendTaskChangeNotifications(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim taskChangeList As ASObject = parms("taskChangeList")
            For Each de As DictionaryEntry In taskChangeList
                If Not checkAccess("tTask", OverrideBlank(de.Key, 0)) Then Return setResponseAccessDenied()
                sendTaskChangeNotifications(OverrideBlank(de.Key, 0), automationList, setProjectStatus:=OverrideBlank(de.Value, True))
            Next

            Return setResponse()
        End Function

        ''' <summary>
        ''' A companyKey or userKey of -1 means the instance's own value is used. Any other value
        ''' overwrites the instance field, so later calls on this object use the same keys. A
        ''' non-null automationList also replaces the instance's list.
        ''' </summary>
        Public Sub sendTaskChangeNotifications(taskKey As Long, automationList As ArrayList, Optional companyKey As Long = -1, Optional userKey As Long = -1, Optional setProjectStatus As Boolean = True)
            If companyKey = -1 Then companyKey = Me.companyKey Else Me.companyKey = companyKey
            If userKey = -1 Then userKey = Me.userKey Else Me.userKey = userKey
            If automationList IsNot Nothing Then Me.automationList = automationList

            Dim f As New Functions
            Dim cpr As DataRow = f.GetPreferenceRow(companyKey)

            db.RemoveParameters()
            ' Task row is read by key. When no row exists the method returns quietly and sends
            ' nothing.
            Dim dr As DataRow = db.ExecuteDataRow(CommandType.Text, "Select * from tTask (nolock) Where TaskKey = " & taskKey)

            If Not db.Populated Then Return
            Dim projectKey As Long = dr("ProjectKey")

            ' Completion work runs only when PercComp is exactly 100: the complete e-mail (if the
            ' company preference SendAssignmentEmail is 1), copying recurring to-dos, the
            ' taskCompleted automation event and the service notification.
            If dr("PercComp") = 100 Then
                If OverrideBlank(cpr("SendAssignmentEmail"), 0) = 1 Then Framework.CommonObjects.Notifications.sendAssignmentNotificationComplete(projectKey, taskKey, userKey, OverrideBlank(userEmail, ""), companyKey, automationList)
                ActivityBase.copyRecurringTaskToDos(userKey, projectKey, taskKey)
                addAutomationEvent("task", "taskCompleted", taskKey)
                Framework.CommonObjects.Notifications.sendAssignmentNotificationService(projectKey, taskKey, userKey, OverrideBlank(userEmail, ""), companyKey, True)

                ' A task can carry a project status (TCProjectStatusKey) to apply when it
                ' completes. The caller can turn this off with setProjectStatus.
                If setProjectStatus And OverrideBlank(dr("TCProjectStatusKey"), 0) > 0 Then
                    ' The project row is read before and after the update, so the automation event
                    ' and the status notification get both the old and the new status key.
                    Dim projectBefore As DataRow = f.GetProjectRow(projectKey)
                    db.RemoveParameters()
                    db.AddParameter("@UserKey", userKey)
                    db.AddParameter("@ProjectKey", OverrideBlank(projectKey, 0))
                    db.AddParameter("@ProjectStatusKey", OverrideBlank(dr("TCProjectStatusKey"), 0))
                    db.ExecNonQuery("sptProjectUpdateStatus")

                    Dim projectAfter As DataRow = f.GetProjectRow(projectKey)
                    Dim beforeKey = OverrideNull(projectBefore("ProjectStatusKey"), 0)
                    Dim afterKey = OverrideNull(projectAfter("ProjectStatusKey"), 0)
                    addAutomationEvent("project", "status", projectKey, beforeKey, afterKey)
                    Setup.notifyProjectStatusUsers(projectKey, beforeKey, afterKey, companyKey, userKey, userEmail, False)

                    ' The schedule update call is skipped when the instance is flagged for API
                    ' use.
                    If Not _forAPI Then scheduleUpdatedRTN(companyKey, userKey, projectKey)
                End If
            End If

            'permission checked in sptTaskUpdate
            Framework.CommonObjects.Notifications.sendTaskChangeNotification(projectKey, taskKey, userEmail, userName, companyKey, userKey)

            Return
        End Sub

        ''' <summary>
        ''' Order matters: reschedule first, queue any cross-project work, then loadSchedule so the
        ''' response holds the rescheduled dates.
        ''' </summary>
        Public Function rescheduleProject(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim projectKey As Long = OverrideBlank(parms("projectKey"), 0)
            If Not checkAccess("tProject", projectKey) Then Return setResponseAccessDenied()

            runProjectReschedule(projectKey)
            addToCrossProjectQueueIfNecessary(projectKey)
            loadSchedule(projectKey)

            Return setResponse()
        End Function

        Public Function insertTask(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            ' application is required and is passed on to copyTask; a missing value throws instead
            ' of returning an error response.
            Dim application = OverrideBlank(parms("application"))
            If application.Length = 0 Then Throw New Exception("Application parameter not set")

            Dim insertBelowThisTask As ASObject = parms("insertBelowThisTask")
            Dim nextWorkDate As DateTime = parms("nextWorkDate")

            Dim projectKey As Long = OverrideBlank(insertBelowThisTask("ProjectKey"), 0)
            If Not checkAccess("tProject", projectKey) Then Return setResponseAccessDenied()

            ' Holds the schedule manager and the taskMap filled by copyTask, and both later steps
            ' read them.
            Dim requestObjects As New CopyRequestObjects(companyKey, userKey, projectKey, timeZoneIndex)

            Try
                ' Default fields for a zero-duration task named "New Task" that starts and
                ' completes on nextWorkDate.
                Dim newTask As New ASObject
                newTask("TaskKey") = -1
                newTask("ProjectKey") = projectKey
                newTask("TaskName") = "New Task"
                newTask("DisplayOrder") = 1
                newTask("ProjectOrder") = 1
                newTask("TaskLevel") = 0
                newTask("SummaryTaskKey") = 0
                newTask("TaskType") = 2
                newTask("ScheduleTask") = 1
                newTask("PlanStart") = nextWorkDate
                newTask("PlanComplete") = nextWorkDate
                newTask("PlanDuration") = 0
                newTask("TaskAssignmentTypeKey") = 0
                newTask("TrackBudget") = 1
                newTask("HourlyRate") = 0
                newTask("IOCommission") = 0
                newTask("ShowDescOnEst") = 0
                newTask("Visibility") = 0
                newTask("Taxable") = 0
                newTask("Taxable2") = 0
                newTask("MoneyTask") = 0
                newTask("HideFromClient") = 0
                newTask("EstHours") = 0
                newTask("BudgetLabor") = 0
                newTask("EstLabor") = 0
                newTask("BudgetExpenses") = 0
                newTask("EstExpenses") = 0
                newTask("ApprovedCOHours") = 0
                newTask("ApprovedCOLabor") = 0
                newTask("ApprovedCOBudgetLabor") = 0
                newTask("ApprovedCOExpense") = 0
                newTask("ApprovedCOBudgetExp") = 0
                newTask("Contingency") = 0
                newTask("MasterTaskKey") = 0
                newTask("AllowAnyone") = 0
                newTask("EstimateHours ") = 0
                newTask("FormCount") = 0
                newTask("ActualHours") = 0
                newTask("AllocatedHours") = 0
                newTask("AttachmentCount") = 0
                newTask("TaskConstraint") = 0
                newTask("WorkAnyDay") = 0
                newTask("PercComp") = 0
                newTask("PercCompSeparate") = 1
                newTask("PredecessorsComplete") = 0
                newTask("Priority") = 2

                Dim newSummaryTaskKey As Long = OverrideBlank(insertBelowThisTask("SummaryTaskKey"), 0)
                ' Parent is the row of the anchor task's summary task, so the new task is added at
                ' the same level as the task it goes below.
                Dim parentTask As ASObject = getASObjectFromDataRow(fnc.GetTaskRow(OverrideBlank(insertBelowThisTask("SummaryTaskKey"), 0)))

                ' A False result and an exception both report error "-13" for "row".
                If Not copyTask(requestObjects, newTask, parentTask, OverrideBlank(insertBelowThisTask("DisplayOrder"), 0), application) Then appendError("-13", "row")
            Catch ex As Exception
                appendError("-13", "row")
            Finally
                ' Runs even after a failure, so whatever copyTask added is saved and the task
                ' order is rebuilt.
                requestObjects.saveScheduleMgr()
                setTaskOrder(projectKey)
            End Try

            Try
                If Not requestObjects.taskMap Is Nothing Then
                    ' Each new task in taskMap gets a finish-to-start link with lag 0 to the
                    ' anchor task, so it is scheduled to start when the anchor finishes.
                    For Each de As DictionaryEntry In requestObjects.taskMap
                        Dim obj As ASObject = de.Value
                        If Not obj Is Nothing Then
                            db.RemoveParameters()
                            db.AddParameter("@TaskKey", OverrideBlank(obj("newTaskKey"), 0))
                            db.AddParameter("@PredecessorKey", OverrideBlank(insertBelowThisTask("TaskKey"), 0))
                            db.AddParameter("@Type", "FS")
                            db.AddParameter("@Lag", 0)
                            db.AddIdentity("@oIdentity")
                            db.ExecNonQuery("sptTaskPredecessorInsert")
                        End If
                    Next
                End If
            Catch ex As Exception
                appendError("-13", "row")
            Finally
                ' Rescheduling happens after the links are added so the new task's dates follow
                ' them. loadSchedule receives taskMap with the reloaded schedule.
                runProjectReschedule(projectKey)
                loadSchedule(projectKey, requestObjects.taskMap)
            End Try

            Return setResponse()
        End Function

    End Class
End Namespace
