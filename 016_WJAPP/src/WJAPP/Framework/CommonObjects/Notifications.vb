' Builds and sends notification emails about task assignments, task readiness, task completion,
' task updates and new customer-management items. Each routine reads its recipients through DAL
' stored procedures or views and checks addresses with Utilities.ValidateEMail. It then fills an
' EmailV2 message and calls sendMail only when processEmailPage returns a value above zero.
' Task-completion notices first look for successor tasks in other projects, reschedule those
' projects through a shared ScheduleMgr and recurse one level before notifying. The new-item
' wrappers all funnel into one private routine, which picks the subject from a type constant.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports System.Web

Namespace WJAPP.Framework.CommonObjects
''' <summary>
''' Holds only shared methods and constants and keeps no state between calls, so each routine
''' creates its own DAL, Utilities and EmailV2 objects.
''' </summary>
Public Class Notifications

    Private Const TYPE_NEW_CLIENT As String = "NEWCLIENT"
    Private Const TYPE_NEW_VENDOR As String = "NEWVENDOR"
    Private Const TYPE_NEW_OPPORTUNITY As String = "NEWOPPORTUNITY"
    Private Const TYPE_NEW_CAMPAIGN As String = "NEWCAMPAIGN"
    Private Const TYPE_DELETE_CLIENT As String = "DELETECLIENT"
    Private Const TYPE_DELETE_VENDOR As String = "DELETEVENDOR"

    ''' <summary>
    ''' Passes every argument, optional ones included, straight to
    ''' GALTEVIO.Framework.BusinessObjects.Notifications.sendAssignmentNotification and does nothing
    ''' else.
    ''' </summary>
    Public Shared Sub sendAssignmentNotification(projectKey As Long, toUserKey As Long, loggedUserKey As Long, loggedUserEmail As String, culture As Integer, companyKey As Long, Optional taskKeys As Array = Nothing, Optional logAssignmentInDailyFeed As Boolean = True, Optional servicesOnly As Boolean = False)
        GALTEVIO.Framework.BusinessObjects.Notifications.sendAssignmentNotification(projectKey, toUserKey, loggedUserKey, loggedUserEmail, culture, companyKey, taskKeys, logAssignmentInDailyFeed, servicesOnly)
    End Sub

    ''' <summary>
    ''' Sends the TaskAssigned email to the project's account manager and project manager rather
    ''' than to the assignee. It runs only when sptTaskGetNotificationList returns at least one task
    ''' for toUserKey on this project. The page is still rendered for toUserKey, with ampmEmail set
    ''' in its arguments.
    ''' </summary>
    Public Shared Sub sendAssignmentNotificationAMPM(projectKey As Long, toUserKey As Long, loggedUserKey As Long, loggedUserEmail As String, culture As Integer, companyKey As Long)
        Dim dataAccess As New DAL
        Dim utils As New Utilities
        Dim appFunctions As New Functions


        ' One message object serves every manager; clearAll inside the loop resets it, so each
        ' manager gets a separate email instead of a growing recipient list.
        Dim notifyEmail As New EmailV2(companyKey, loggedUserKey)

        Dim dv As DataView
        Dim drv As DataRowView
        Dim userEmail As String = ""

        Dim fromEmail As String
        Dim toEmail As String

        Dim body As String = ""
        Dim argsForEmailPage As New ASObject
        With argsForEmailPage
            .Item("projectKey") = projectKey
            .Item("ampmEmail") = True
        End With
        Dim projectRow As DataRow = appFunctions.GetProjectRow(projectKey)
        ' Without a project row there is no subject and no manager keys to look up, so nothing is
        ' sent.
        If IsNothing(projectRow) = True Then Exit Sub

        ' For example, ProjectNumber "P100" and ProjectName "Website" give the localized prefix
        ' followed by "P100-Website"; null fields pass through OverrideNull.
        Dim subject As String = notifyEmail.localizeSubject("|0|New assignment |", EmailV2.EmailType.TaskAssigned) & utils.OverrideNull(projectRow("ProjectNumber")) & "-" & utils.OverrideNull(projectRow("ProjectName"))

        ' get tasks for user for this project
        With dataAccess
            .RemoveParameters(False)
            .AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
            .AddParameter("@UserKey", toUserKey)
            dv = .ExecuteDataView("sptTaskGetNotificationList")
            ' A query that did not populate and a query with zero rows both end the call before
            ' any manager is looked up.
            If .Populated = False Then Exit Sub
            If dv.Count = 0 Then Exit Sub

            ' Maps a user key, held as a string, to that user's email, so a key set twice keeps a
            ' single entry.
            Dim hPMsAMs As New ASObject
            Dim amKey As Long = -1

            Dim userRow As Object
            ' get PM and AM so they can also get notification
            If utils.OverrideBlank(projectRow("AccountManager"), 0) > 0 Then
                userRow = appFunctions.GetUserRow(projectRow("AccountManager"))
                hPMsAMs.Item(projectRow("AccountManager").ToString) = userRow("Email")
            End If

            ' if same user
            If (utils.OverrideBlank(projectRow("ProjectManager"), 0) > 0 And
                (utils.OverrideBlank(projectRow("AccountManager"), 0) <> utils.OverrideBlank(projectRow("ProjectManager"), 0))) Then
                ' The project manager is added only when set and different from the account
                ' manager. For example, AM=7 and PM=7 yield one entry and one email.
                userRow = appFunctions.GetUserRow(projectRow("ProjectManager"))
                hPMsAMs.Item(projectRow("ProjectManager").ToString) = userRow("Email")
            End If

            dv.Sort = "UserKey, PlanStart"

            fromEmail = utils.OverrideBlank(loggedUserEmail, "")
            ' A blank or invalid logged-user email is replaced by a fixed system sender so the
            ' message always has a valid From address.
            If utils.ValidateEMail(fromEmail, "") = False Then fromEmail = "system@mailer.example"

            For Each de As DictionaryEntry In hPMsAMs
                ' loop through task
                amKey = de.Key
                If dv.Count > 0 Then
                    toEmail = utils.OverrideNull(de.Value)
                    If utils.ValidateEMail(toEmail, "") Then
                        With notifyEmail
                            .clearAll()
                            .addTo(toEmail, "")
                            .subject = subject
                            .from = fromEmail

                            ' The body is rendered for the assignee toUserKey, not for the manager
                            ' receiving it.
                            If .processEmailPage(EmailV2.EmailType.TaskAssigned, toUserKey, argsForEmailPage) > 0 Then .sendMail("31", "")
                        End With
                    End If
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Sends TaskReady emails for tasks that became in progress when taskKey completed. Unless it
    ''' is already in a cross-project pass, it first reschedules each successor project and recurses
    ''' with crossProjectTaskIsComplete True. That recursive call skips this block, so cross-project
    ''' recursion goes only one level deep. It then asks schedMgr for the notification rows and
    ''' formats one email set per task.
    ''' </summary>
    Public Shared Sub sendAssignmentNotificationComplete(projectKey As Long, taskKey As Long, loggedUserKey As Long, loggedUserEmail As String, companyKey As Long, automationList As ArrayList, Optional schedMgr As ScheduleMgr = Nothing,
                                                  Optional hAlreadySent As Hashtable = Nothing, Optional successorTaskKey As Long = 0, Optional successorTaskUserKey As Long = 0, Optional crossProjectTaskIsComplete As Boolean = False)
        Dim dataAccess As New DAL
        Dim utils As New Utilities

        ' The same ScheduleMgr instance is handed to every recursive call, so all rescheduling in
        ' one completion goes through one object.
        If IsNothing(schedMgr) Then schedMgr = New ScheduleMgr

        'get successor tasks to see if need to reschedule project
        If crossProjectTaskIsComplete = False Then
            ' Selects rows where the completed task is a cross-project predecessor; each row's
            ' ProjectKey is the project holding a successor.
            Dim sTaskPred As String = "SELECT * FROM vTaskPredecessorCrossProject WHERE PredecessorKey=" & taskKey & " AND CrossProject = 1"
            dataAccess.RemoveParameters(False)
            Dim dvCrossProjReschedule As DataView = dataAccess.ExecuteDataView(CommandType.Text, sTaskPred)
            If dvCrossProjReschedule IsNot Nothing Then
                For Each drvReschedule As DataRowView In dvCrossProjReschedule
                    Dim successorProject As Long = utils.OverrideNull(drvReschedule("ProjectKey"), 0)
                    schedMgr.ScheduleProject(successorProject, automationList, False)
                    ' The recursive call receives True and zero successor keys, so it takes the
                    ' all-tasks branch below. It shares hAlreadySent, so a task reached from
                    ' several projects is emailed once when the caller supplies that table.
                    sendAssignmentNotificationComplete(successorProject, taskKey, loggedUserKey, loggedUserEmail, companyKey, automationList, schedMgr, hAlreadySent, 0, 0, True)
                Next
            End If
        End If

        Dim dv As DataView
        Dim drv As DataRowView
        Dim successorDV As DataView = Nothing
        Dim successorDVExists As Boolean = False
        Dim currentTaskKey As Long
        Dim sSQL As String

        ' get tasks that are now in-prog because of this tasks completion
        dv = schedMgr.GetNotificationDV(projectKey, taskKey, crossProjectTaskIsComplete)
        ' A null view means no tasks became ready, so nothing is sent.
        If dv Is Nothing Then Exit Sub

        ' get tasks for project
        dataAccess.RemoveParameters(False)
        Dim dvTasks As DataView

        ' With both successor keys zero, all task-user rows of the project are loaded. Otherwise
        ' only one task and one user are loaded, and all users of that task go into successorDV.
        ' For example, successorTaskKey=55 and successorTaskUserKey=9 give dvTasks the rows for
        ' user 9 on task 55 and give successorDV every assignee of task 55.
        If successorTaskKey = 0 And successorTaskUserKey = 0 Then
            sSQL = "SELECT * FROM vTaskUser (NOLOCK) WHERE ProjectKey = " & projectKey
            successorDVExists = False
        Else
            sSQL = "SELECT * FROM vTaskUser (NOLOCK) WHERE ProjectKey = " & projectKey & " and TaskKey = " & successorTaskKey & " and UserKey = " & successorTaskUserKey
            Dim sSQLSuccessor As String = "SELECT * FROM vTaskUser (NOLOCK) WHERE ProjectKey = " & projectKey & " and TaskKey = " & successorTaskKey
            successorDV = dataAccess.ExecuteDataView(CommandType.Text, sSQLSuccessor)
            successorDVExists = True
        End If
        dvTasks = dataAccess.ExecuteDataView(CommandType.Text, sSQL)
        If dataAccess.Populated = False Then Exit Sub

        ' loop through tasks that are now in-prog
        For Each drv In dv
            currentTaskKey = utils.OverrideNull(drv("TaskKey"), 0)
            ' The successor path ignores hAlreadySent and always sends, passing successorDV along
            ' so the page receives the assignee list.
            If successorDVExists = True Then
                sendAssignmentNotificationCompleteFormat(currentTaskKey, dvTasks, loggedUserKey, loggedUserEmail, companyKey, successorDV)
            Else
                ' When a dedupe table is supplied, a task key is recorded after its emails go out,
                ' so later calls sharing the table skip it.
                If hAlreadySent IsNot Nothing Then
                    If hAlreadySent.ContainsKey(currentTaskKey) = False Then
                        sendAssignmentNotificationCompleteFormat(currentTaskKey, dvTasks, loggedUserKey, loggedUserEmail, companyKey)
                        hAlreadySent.Add(currentTaskKey, currentTaskKey)
                    End If
                Else
                    sendAssignmentNotificationCompleteFormat(currentTaskKey, dvTasks, loggedUserKey, loggedUserEmail, companyKey)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sends one TaskReady email per assignee row of taskKey in dv that has a valid address. The
    ''' RowFilter and Sort set here stay on the caller's view. Each call overwrites RowFilter before
    ''' reading, so consecutive calls see only their own task.
    ''' </summary>
    Private Shared Sub sendAssignmentNotificationCompleteFormat(taskKey As Long, dv As DataView, loggedUserKey As Long, loggedUserEmail As String, companyKey As Long, Optional dvUsers As DataView = Nothing)
        Dim utils As New Utilities
        Dim appFunctions As New Functions
        Dim taskRow As DataRow = appFunctions.GetTaskRow(taskKey)

        If IsNothing(taskRow) Then Exit Sub
        ' Tasks on inactive projects, where ProjectActive is 0 or null, produce no email.
        If utils.OverrideNull(taskRow("ProjectActive"), 0) = 0 Then Exit Sub

        Dim taskID As String = utils.OverrideBlank(taskRow("TaskID"), "")
        Dim projectID As String = utils.OverrideBlank(taskRow("ProjectNumber"), "")


        Dim subject As String = ""
        Dim notifyEmail As EmailV2
        Dim body As String = String.Empty

        Dim fromEmail As String = String.Empty
        Dim toEmail As String = String.Empty
        Dim hUserEmail As New Hashtable
        ' Starts at "0" so the list is never empty. For example, dvUsers holding users 9 and 12
        ' gives "0,9,12", which is passed to the page as userKeys.
        Dim keys As String = "0"

        dv.RowFilter = "TaskKey = " & taskKey
        If dv.Count = 0 Then Exit Sub

        dv.Sort = "FirstName"

        ' In both branches the recipients come from dv; dvUsers only changes the userKeys argument
        ' built below.
        If dvUsers Is Nothing Then
            For Each drv In dv
                ' add to hashlist
                If utils.ValidateEMail(utils.OverrideNull(drv("Email")), "") = True Then
                    ' Hashtable.Add raises an exception if the same TaskUserKey appears twice
                    ' among the filtered rows.
                    hUserEmail.Add(drv("TaskUserKey"), drv("Email"))
                End If
            Next
        Else
            For Each drv In dvUsers
                keys = keys & "," & utils.OverrideNull(drv("UserKey"), 0)
            Next

            For Each drv In dv
                ' add to hashlist
                If utils.ValidateEMail(utils.OverrideNull(drv("Email")), "") = True Then
                    hUserEmail.Add(drv("TaskUserKey"), drv("Email"))
                End If
            Next
        End If

        fromEmail = utils.OverrideBlank(loggedUserEmail, "")
        If utils.ValidateEMail(fromEmail, "") = False Then fromEmail = "system@mailer.example"

        Dim args As New ASObject
        With args
            .Item("taskKey") = taskKey
            .Item("userKeys") = keys
        End With

        For Each de As DictionaryEntry In hUserEmail
            ' A fresh EmailV2 per recipient keeps addresses from piling up. For example, taskID
            ' "T4" and projectID "P100" give the localized "Task " + "T4" + localized text +
            ' "P100."
            notifyEmail = New EmailV2(companyKey, loggedUserKey)
            subject = notifyEmail.localizeSubject("|0|Task |", EmailV2.EmailType.TaskReady) & taskID & notifyEmail.localizeSubject("|0| is ready to begin work on project |", EmailV2.EmailType.TaskReady) & projectID & "."
            With notifyEmail
                .subject = subject
                .from = fromEmail
                .addTo(de.Value, "")

                ' The page is rendered with the assignee's TaskUserKey as its key, so each
                ' recipient gets a personalized body.
                If .processEmailPage(EmailV2.EmailType.TaskReady, de.Key, args) > 0 Then .sendMail("31", "")
            End With

        Next
    End Sub

    ''' <summary>
    ''' Sends a single TaskComplete message addressed together to every valid recipient from
    ''' sptTaskAssignmentGetNotifyList. When bOnlyIfComplete is set, it sends only if the task is
    ''' fully complete.
    ''' </summary>
    Public Shared Sub sendAssignmentNotificationService(projectKey As Long, taskKey As Long, loggedUserKey As Long, loggedUserEmail As String, companyKey As Long, Optional bOnlyIfComplete As Boolean = False)
        Dim dataAccess As New DAL
        Dim utils As New Utilities
        Dim argsForEmail As New ASObject
        Dim toEmail As Boolean
        Dim fromEmail As String

        With dataAccess
            .RemoveParameters(False)
            .AddParameter("@ProjectKey", projectKey)
            .AddParameter("@TaskKey", taskKey)
            Dim dv As DataView = .ExecuteDataView("sptTaskAssignmentGetNotifyList")
            If .Populated = False Then Exit Sub

            .RemoveParameters(False)
            .AddParameter("@TaskKey", taskKey)
            Dim row As DataRowView
            Dim taskRow As DataRow = .ExecuteDataRow("sptTaskGet")
            If .Populated = False Then Exit Sub

            ' conditions on when to send not only if complete
            If bOnlyIfComplete = True Then
                ' A null PercComp counts as 0. For example, 99 or null both stop the send, and
                ' only exactly 100 passes.
                If utils.OverrideNull(taskRow("PercComp"), 0) <> 100 Then Exit Sub
            End If

            Dim magicNotifyEmailServices As New EmailV2(companyKey, loggedUserKey)

            With magicNotifyEmailServices
                For Each row In dv
                    If utils.ValidateEMail(utils.OverrideNull(row("Email")), "") Then
                        .addTo(utils.OverrideNull(row("Email")))

                        toEmail = True
                    End If
                Next

                ' toEmail defaults to False, so a list with no valid address ends the call without
                ' sending.
                If toEmail = False Then Exit Sub

                .subject = .localizeSubject("|36644|Task completed|", EmailV2.EmailType.TaskComplete)

                fromEmail = utils.OverrideBlank(loggedUserEmail, "")
                If utils.ValidateEMail(fromEmail, "") = False Then fromEmail = "system@mailer.example"
                .from = fromEmail

                ' The page is keyed on taskKey alone, with no extra arguments.
                If .processEmailPage(EmailV2.EmailType.TaskComplete, taskKey) > 0 Then .sendMail("31", "")
            End With
        End With
    End Sub

    ''' <summary>
    ''' Collects recipients for a task update from company subscriptions to TASKUPDATE on this
    ''' project, plus the task's assignment notify list. It then sends one message to all of them.
    ''' Emails are used as keys of hUserEmail, so an address found by several rules appears once.
    ''' </summary>
    Public Shared Sub sendTaskChangeNotification(projectKey As Long, taskKey As Long, userEmail As String, userName As String, companyKey As Long, loggedUserKey As Long)
        Dim dataAccess As New DAL
        Dim utils As New Utilities
        Dim dt As DataTable
        Dim dr As DataRow
        Dim notifyEmail As New EmailV2(companyKey, loggedUserKey)
        Dim hUserEmail As New ASObject
        Dim notificationID As Long

        ' get task details
        With dataAccess
            .RemoveParameters(False)
            .AddParameter("@TaskKey", taskKey)
            Dim rowTask As DataRow = .ExecuteDataRow("spNotifyTaskDetails")
            ' No task details means no subject fields and no rules to test, so nothing is sent.
            If IsNothing(rowTask) = False Then
                ' notify users who have subscribed to project
                With dataAccess
                    .RemoveParameters(False)
                    .AddParameter("@NotificationID", SqlDbType.VarChar, 20, "TASKUPDATE")
                    .AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                    .AddParameter("@EntityKey", SqlDbType.Int, projectKey)
                    dt = .ExecuteDataTable("sptNotificationIDCompanyList")
                    If .Populated = True Then
                        For Each dr In dt.Rows
                            ' check value
                            notificationID = utils.OverrideNull(dr("Value"), 0)
                            ' Each subscriber row's Value selects its rule. 1 means assigned to
                            ' the project, 2 means the task's account or project manager, and 3
                            ' means the same office. Other values add nothing.
                            Select Case notificationID
                                Case 1
                                    ' assigned to project
                                    If dr("AssignedToProject") = 1 Then hUserEmail.Item(utils.OverrideNull(dr("Email"))) = True
                                ' The defaults differ (-1 for the row, 0 for the task), so a null
                                ' user key never matches a null manager key.
                                Case 2
                                    ' project manager or account manager
                                    If (utils.OverrideNull(dr("UserKey"), -1) = utils.OverrideNull(rowTask("AccountManager"), 0) Or utils.OverrideNull(dr("UserKey"), -1) = utils.OverrideNull(rowTask("ProjectManager"), 0)) Then hUserEmail.Item(utils.OverrideNull(dr("Email"))) = True
                                ' The > 0 test keeps rows with office 0 from matching a task whose
                                ' office is also 0.
                                Case 3
                                    ' office
                                    If utils.OverrideNull(dr("OfficeKey"), -1) = utils.OverrideNull(rowTask("OfficeKey"), 0) And utils.OverrideNull(dr("OfficeKey"), 0) > 0 Then hUserEmail.Item(utils.OverrideNull(dr("Email"))) = True
                            End Select
                        Next
                    End If
                End With

                ' task assignment notification
                with dataAccess
                    .RemoveParameters(false)
                    .AddParameter("@ProjectKey",projectKey)
                    .AddParameter("@TaskKey",taskKey)
                    dt = .ExecuteDataTable("sptTaskAssignmentGetNotifyList")
                    if .Populated = true Then
                        for each dr in dt.rows
                            ' Assignment-list addresses are merged into the same keyed set, so a
                            ' user already subscribed is not added twice.
                            hUserEmail.Item(utils.OverrideNull(dr("Email")))=True
                        next
                    end if
                end with

                If hUserEmail.Count > 0 Then
                    With notifyEmail
                        .subject = .localizeSubject("|0|Task Update: |", EmailV2.EmailType.TaskUpdate) & rowTask("ProjectNumber") & " - " & rowTask("ProjectName")
                        ' userEmail is used as given, with no fallback sender.
                        .from = userEmail

                        For Each de As DictionaryEntry In hUserEmail
                            .addTo(de.Key)
                        Next

                        ' create email arguments
                        Dim args As New ASObject
                        With args
                            .Item("userName") = userName
                        End With

                        ' The TaskUpdate page gets taskKey, a null, False and args carrying
                        ' userName; sendMail is then called with no arguments.
                        If .processEmailPage(EmailV2.EmailType.TaskUpdate, taskKey, Nothing, False, args) > 0 Then .sendMail
                    End With
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Shared body of the notifyNew* wrappers. It loads subscribers for the type code, company and
    ''' entity key, sets a subject by type, adds recipients and sends one message. For campaigns
    ''' each subscriber's Value filters them: 1 adds everyone, 2 adds only the campaign's PMKey user
    ''' and 3 only its AEKey user.
    ''' </summary>
    Private Shared Sub notifyNewCMItem(type As String, companyKey As Long, userKey As Long, userEmail As String, key As Long, Optional clientLabel As String = "Client")
        Dim dv As DataView
        Dim drv As DataRowView
        Dim utils As New Utilities
        Dim dataAccess As New DAL

        ' get users to send email to
        With dataAccess
            .RemoveParameters(False)
            .AddParameter("@NotificationID", type)
            .AddParameter("@CompanyKey", companyKey)
            .AddParameter("@EntityKey", key)
            dv = .ExecuteDataView("sptNotificationIDCompanyList")
            ' An unpopulated subscriber query ends the call before any message is built.
            If .Populated = False Then Exit Sub
        End With

        Dim args As New ASObject
        With args
            .Item("type") = type
            .Item("clientLabel") = clientLabel
        End With

        Dim notifyEmail As New EmailV2(companyKey, userKey)
        With notifyEmail
            .from = userEmail

            ' A type matching none of the cases leaves the subject unset.
            Select Case type
                Case TYPE_NEW_CLIENT
                    ' The label is lowercased into the subject, so "Customer" reads as "a new
                    ' customer has been added".
                    .subject = .localizeSubject("|0|A new |", EmailV2.EmailType.NewItems) & clientLabel.ToLower & .localizeSubject("|0| has been added", EmailV2.EmailType.NewItems)
                Case TYPE_DELETE_CLIENT
                    .subject = .localizeSubject("|0|A client has been deleted", EmailV2.EmailType.NewItems)
                Case TYPE_NEW_VENDOR
                    .subject = .localizeSubject("|0|A new vendor has been added|", EmailV2.EmailType.NewItems)
                Case TYPE_DELETE_VENDOR
                    .subject = .localizeSubject("|0|A vendor has been deleted", EmailV2.EmailType.NewItems)
                Case TYPE_NEW_OPPORTUNITY
                    .subject = .localizeSubject("|0|A new opportunity has been added|", EmailV2.EmailType.NewItems)
                Case TYPE_NEW_CAMPAIGN
                    .subject = .localizeSubject("|0|A new campaign has been added|", EmailV2.EmailType.NewItems)
            End Select

            For Each drv In dv
                If type = TYPE_NEW_CAMPAIGN Then
                    ' The campaign row is looked up again for each subscriber row, always with the
                    ' same key.
                    Dim f As New Functions
                    Dim rowCampaign As DataRow = f.GetCampaignRow(key)
                    ' special handle to only send email to PMs and AMs
                    Select Case utils.OverrideNull(drv("Value"), 0)
                        Case 1
                            ' all
                            .addTo(utils.OverrideNull(drv("Email")))
                        Case 2
                            ' project manager
                            If utils.OverrideNull(drv("UserKey"), 0) = utils.OverrideNull(rowCampaign("PMKey"), 0) Then
                                .addTo(utils.OverrideNull(drv("Email")))
                            End If
                        Case 3
                            ' account manager
                            If utils.OverrideNull(drv("UserKey"), 0) = utils.OverrideNull(rowCampaign("AEKey"), 0) Then
                                .addTo(utils.OverrideNull(drv("Email")))
                            End If
                    End Select
                Else
                    ' Types other than campaigns add every subscriber's address whatever its
                    ' Value.
                    .addTo(utils.OverrideBlank(drv("Email")))
                End If
            Next

            ' send email
            If .processEmailPage(EmailV2.EmailType.NewItems, key, args) > 0 Then .sendMail("newItems")
        End With
    End Sub

    ''' <summary>
    ''' clientLabel reaches both the subject and the page arguments, so callers can rename "client"
    ''' in the email.
    ''' </summary>
    Public Shared Sub notifyNewClient(companyKey As Long, userKey As Long, userEmail As String, clientKey As Long, Optional clientLabel As String = "Client")
        notifyNewCMItem(TYPE_NEW_CLIENT, companyKey, userKey, userEmail, clientKey, clientLabel)
    End Sub

    ''' <summary>
    ''' This wrapper and the two below pass no label, so the default "Client" goes into the page
    ''' arguments even though their subjects do not use it.
    ''' </summary>
    Public Shared Sub notifyNewVendor(companyKey As Long, userKey As Long, userEmail As String, vendorKey As Long)
        notifyNewCMItem(TYPE_NEW_VENDOR, companyKey, userKey, userEmail, vendorKey)
    End Sub

    Public Shared Sub notifyNewOpportunity(companyKey As Long, userKey As Long, userEmail As String, opportunityKey As Long)
        notifyNewCMItem(TYPE_NEW_OPPORTUNITY, companyKey, userKey, userEmail, opportunityKey)
    End Sub

    Public Shared Sub notifyNewCampaign(companyKey As Long, userKey As Long, userEmail As String, campaignKey As Long)
        notifyNewCMItem(TYPE_NEW_CAMPAIGN, companyKey, userKey, userEmail, campaignKey)
    End Sub

End Class
End Namespace
