' Sends notifications about project task assignments and about activity posts such as diary
' entries and to-dos. sendAssignmentNotification loads a project's assignment rows and narrows
' them to optional task keys. It then groups the rows by user, emails each user once, and raises a
' bell notification, an API notification and a daily-feed entry for each task.
' sendEmailNotification reads the sender and the company preferences, loads the activity detail,
' builds the subject and records the recipient list on the activity. It then emails each
' recipient, reusing a rendered email page when the serialized option set matches one already
' produced. getEmailSubject, the two user-name builders and getPageID are helpers for that second
' path.
Imports com.TheSilentGroup.Fluorine

Namespace BusinessObjects
Public Class Notifications

    ''' <summary>
    ''' Compared against the activity's own entity type so that the recipient name list is left out
    ''' of the email options for issue activities.
    ''' </summary>
    Public Const ACTIVITY_ENTITY_ISSUE As String = "Issue"

#Region "Notifications"
    ''' <summary>
    ''' A toUserKey above zero limits the query to one recipient; otherwise every assignee on the
    ''' project is considered. A taskKeys array with at least one key restricts both the rows
    ''' processed and the emailed page content to those tasks. servicesOnly switches to the
    ''' service-only query and to a subject without the project number.
    ''' </summary>
    Public Shared Sub sendAssignmentNotification(
        ByVal projectKey As Long,
        ByVal toUserKey As Long,
        ByVal loggedUserKey As Long,
        ByVal loggedUserEmail As String,
        ByVal culture As Integer,
        ByVal companyKey As Long,
        Optional ByVal taskKeys As Array = Nothing,
        Optional ByVal logAssignmentInDailyFeed As Boolean = True,
        Optional ByVal servicesOnly As Boolean = False
    )

#Region "Declarations"
        Dim dj As New DAL
        Dim u As New Utilities
        Dim f As New Functions
        Dim e As New EmailV2(companyKey, loggedUserKey)
        Dim dvAssignments As DataView
        Dim drvAssignment As DataRowView
        Dim filter As String = ""
        Dim userEmail As String
        Dim toEmail As String
        Dim clientEntity As String = ""
        ' Passed to processEmailPage for every recipient, so it must hold projectKey, servicesOnly
        ' and any taskKeys before the send loop starts.
        Dim objProjectDetail As ASObject = New ASObject
        Dim subject As String
        Dim logComment As String
        Dim TaskDisplayName As String
#End Region

#Region "Load dataview"

        'get all assignments to process notifications for
        objProjectDetail("projectKey") = projectKey
        objProjectDetail("servicesOnly") = servicesOnly
        Dim drProject As DataRow = f.GetProjectRow(projectKey)
        ' An unknown project produces no notifications at all.
        If drProject Is Nothing Then Exit Sub

        ' Example: project number "P100" and name "Tower" give the localized prefix followed by
        ' "P100-Tower".
        subject = e.localizeSubject("|0|New assignment |", EmailV2.EmailType.AssignmentNotification) & u.OverrideNull(drProject.Item("ProjectNumber")) & "-" & u.OverrideNull(drProject.Item("ProjectName"))
        If servicesOnly Then
            dj.RemoveParameters()
            dj.AddParameter("@CompanyKey", companyKey)
            dj.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
            If toUserKey > 0 Then
                dj.AddParameter("@UserKey", toUserKey)
            End If
            dvAssignments = dj.ExecuteDataView("sptTaskGetNotificationListServiceOnly")
            ' In services-only mode the subject is replaced outright, so it carries no project
            ' number or name.
            subject = e.localizeSubject("|0|New service assignment |", EmailV2.EmailType.AssignmentNotification)
        Else
            dj.RemoveParameters()
            dj.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
            If toUserKey > 0 Then
                dj.AddParameter("@UserKey", toUserKey)
            End If
            dvAssignments = dj.ExecuteDataView("sptTaskGetNotificationList")
        End If
        ' Stops when the DAL reports that the query populated nothing, before any filter is
        ' applied to the view.
        If Not dj.Populated Then Exit Sub

#End Region

        ' Builds a RowFilter such as "TaskKey IN (3,7,9)" from keys {3,7,9}; the keys also go into
        ' objProjectDetail so the emailed page lists only the same tasks.
        If Not (taskKeys Is Nothing) Then
            If taskKeys.Length > 0 Then
                objProjectDetail("taskKeys") = taskKeys
                If filter.Length > 0 Then
                    filter &= " and TaskKey IN ("
                Else
                    filter &= "TaskKey IN ("
                End If
                For i As Integer = 0 To taskKeys.Length - 1
                    filter &= taskKeys(i)
                    If i < (taskKeys.Length - 1) Then filter &= ","
                Next
                filter &= ")"
            End If
        End If

        ' An empty filter shows all rows; if nothing remains after filtering, no one is notified.
        dvAssignments.RowFilter = filter
        If dvAssignments.Count = 0 Then Exit Sub

        'build list of users to send to and task assignments they have
        Dim objUsers = New ASObject
        Dim userKey As Long = -1
        ' Sorting by UserKey places each user's rows next to each other, so the loop records one
        ' entry per distinct user by noticing when the key changes. The PlanStart ordering makes a
        ' user's first row the earliest-planned task.
        dvAssignments.Sort = "UserKey, PlanStart"
        For Each drvAssignment In dvAssignments
            If userKey <> u.OverrideNull(drvAssignment.Item("UserKey")) Then
                userKey = u.OverrideNull(drvAssignment.Item("UserKey"), 0)
                objUsers(userKey.ToString) = u.OverrideNull(drvAssignment.Item("Email"))
            End If
        Next

        'send one notification to each user
        userEmail = u.OverrideBlank(loggedUserEmail, "")
        ' A missing or invalid sender address is replaced by a fixed system address so the mail
        ' still has a valid From.
        If Not u.ValidateEMail(userEmail) Then userEmail = "system@notify.example"
        For Each entry As DictionaryEntry In objUsers
            'set the row filter to get the tasks for the user
            userKey = CType(entry.Key, Long)
            ' This replaces the task filter with a per-user filter, so the first row below comes
            ' from all of the user's assignments; the task filter is combined back in before the
            ' per-task loop.
            dvAssignments.RowFilter = "UserKey = " & entry.Key
            If dvAssignments.Count > 0 Then
                drvAssignment = dvAssignments(0)
                userKey = CLng(drvAssignment.Item("UserKey"))
                toEmail = u.OverrideNull(drvAssignment.Item("Email"))
                ' A user with an invalid address still gets the bell, API and feed entries below;
                ' only the email is skipped.
                If u.ValidateEMail(toEmail) Then
                    With e
                        .clearAll()
                        .addTo(toEmail)
                        .subject = subject
                        .from = userEmail
                        ' Mail is sent only when processEmailPage returns a positive page result;
                        ' zero suppresses sending.
                        If .processEmailPage(EmailV2.EmailType.AssignmentNotification, userKey, objProjectDetail) > 0 Then
                            .sendMail(CStr(31), "", 0, "", 0, True, True)
                        End If
                    End With
                End If

                'send system and daily feed notifications
                If filter.Length > 0 Then dvAssignments.RowFilter = filter & " AND UserKey = " & entry.Key
                For Each drvAssignment In dvAssignments
                    ' Example: TaskID "T-12" and TaskName "Frame" give "T-12 - Frame"; a blank
                    ' TaskID gives just "Frame".
                    If Len(u.OverrideNull(drvAssignment.Item("TaskID"), "")) > 0 Then
                        TaskDisplayName = u.OverrideNull(drvAssignment.Item("TaskID")).Trim & " - " & u.OverrideNull(drvAssignment.Item("TaskName")).Trim
                    Else
                        TaskDisplayName = u.OverrideNull(drvAssignment.Item("TaskName")).Trim
                    End If

                    'increment count on notification bell icon and raise jquery notification
                    u.notificationGrowlOnly(companyKey, loggedUserKey, Utilities.NotificationType.task_assignment, u.OverrideNull(drvAssignment.Item("TaskKey"), 0), userKey)
                    ' Both notifications name the assigned user as recipient and the logged-in
                    ' user as actor, and are raised once per task row.
                    u.publishAPINotification(companyKey, loggedUserKey, Utilities.NotificationType.task_assignment, u.OverrideNull(drvAssignment.Item("TaskKey"), 0), userKey)

                    If logAssignmentInDailyFeed Then
                        If servicesOnly Then
                            logComment = "Notified " & u.OverrideNull(drvAssignment.Item("FirstName")) & " " & u.OverrideNull(drvAssignment.Item("LastName")) & " of " & u.OverrideNull(drvAssignment.Item("ServiceDescription"), "") & " Task " & TaskDisplayName
                        Else
                            logComment = "Notified " & u.OverrideNull(drvAssignment.Item("FirstName")) & " " & u.OverrideNull(drvAssignment.Item("LastName")) & " of Task " & TaskDisplayName
                        End If
                        ' One feed entry per task is logged against the project and attributed to
                        ' the logged-in user.
                        f.LogEvent(loggedUserKey, "Project", projectKey, "Sent Notification", projectKey, logComment, clientEntity, "", 0)
                    End If

                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Emails everyone linked to the activity, or the rows of dtEmailTo when that is supplied, and
    ''' raises bell notifications for diary and activity posts. Exits without sending if the
    ''' activity is not found or belongs to a company other than companyKey. A supplied dtEmailTo
    ''' needs the columns read below: Email, UserKey, UserName, ClientVendorLogin, TimeZoneIndex and
    ''' CompanyKey.
    ''' </summary>
    Public Shared Sub sendEmailNotification(ByVal companyKey As Long, ByVal userKey As Long,
        ByVal timeZoneIndex As Long, ByVal activityEntity As String, ByVal activityKey As Long, Optional ByVal action As String = "added",
        Optional customSubject As String = "",
        Optional ByVal dtEmailTo As DataTable = Nothing,
        Optional ByVal sendAsEmail As Boolean = False, Optional ByVal overrideFromEmail As String = "",
        Optional ByVal options As ASObject = Nothing
    )

#Region "Declarations"
        Dim f As New Functions
        Dim u As New Utilities
        Dim dj As New DAL
        ' The custom subject is not used as subject text here. It only travels in the options and,
        ' when present, keeps the system address out of reply-to.
        Dim b_hasCustomSubject As Boolean = (customSubject.Length > 0)
        Dim subject As String
        Dim objEmailPages As New Hashtable
        Dim projectNumber As String = ""
        Dim projectName As String = String.Empty
        Dim drv As DataRow
        Dim systemEmail As String = ""
        Dim fromEmail As String = ""
        Dim fromName As String = ""
        Dim displayProjectName As String = ""
        Dim entityType As String = ""
        Dim displayActivityID As String = ""
        Dim billingID As String = ""
        Dim replyToEmail As String = ""
        Dim forceSenderEmail As Boolean = False
        Dim sendTodoNoteAtBottom As Boolean = False
        Dim EmailSubjectFormatValue As Integer
        Dim userName As String = ""
#End Region

        'from user
        Dim drFromUser = f.GetUserRow(userKey)
        Dim userEmail As String = u.OverrideNull(drFromUser.Item("Email"))
        fromName = u.OverrideNull(drFromUser.Item("FirstName")) & " " & u.OverrideNull(drFromUser.Item("LastName"))

        fromEmail = userEmail
        userName = fromName

        'preferences for company
        drv = f.GetPreferenceRow(companyKey)
        ' Preference flags count as on only when equal to 1; a blank value counts as 0.
        forceSenderEmail = (u.OverrideBlank(drv.Item("ActivityEmailSender"), 0) = 1)
        EmailSubjectFormatValue = u.OverrideBlank(drv.Item("EmailSubjectFormat"), 0)
        If u.OverrideBlank(drv.Item("ShowToDoOriginalPostLast"), 0) = 1 Then sendTodoNoteAtBottom = True
        ' The system address, used below only as reply-to, comes from PopEmail. When PopEmail is
        ' empty and ForceSystemAsFrom is set, it comes from SystemEmail instead. With a custom
        ' subject it stays empty, so replies go to the sender.
        If Not b_hasCustomSubject Then
            systemEmail = u.OverrideNull(drv.Item("PopEmail"))
            If systemEmail.Length = 0 Then
                If u.OverrideNull(drv.Item("ForceSystemAsFrom"), 0) = 1 Then systemEmail = u.OverrideBlank(drv.Item("SystemEmail"))
            End If
        End If
        ' ForceSystemAsFrom takes precedence over overrideFromEmail; in both cases the display
        ' name stays the sending user's name.
        If u.OverrideNull(drv.Item("ForceSystemAsFrom"), 0) = 1 Then
            fromEmail = u.OverrideNull(drv.Item("SystemEmail"))
        Else
            If overrideFromEmail.Length > 0 Then
                fromEmail = overrideFromEmail
                userName = overrideFromEmail
            End If
        End If

        'activity detail and all other info for activity
        dj.RemoveParameters()
        dj.AddParameter("@ActivityKey", activityKey)
        Dim ds As DataSet = dj.ExecuteDataset("sptActivityGetDetail")
        If ds.Tables.Item(0).Rows.Count > 0 Then
            drv = ds.Tables.Item(0).Rows(0)
            projectNumber = u.OverrideBlank(drv.Item("ProjectNumber"), "")
            projectName = u.OverrideBlank(drv.Item("ProjectName"), "")
            entityType = u.OverrideBlank(drv.Item("ActivityEntity"), "")
            displayActivityID = u.OverrideBlank(drv.Item("ActivityID"), "")
            billingID = u.OverrideBlank(drv.Item("BillingID"), "")
            ' Sends nothing when the activity belongs to a company other than the caller's.
            If u.OverrideBlank(drv.Item("CompanyKey"), 0, "") <> companyKey Then Exit Sub
        Else
            Exit Sub
        End If

        'get subject
        If entityType = "ToDo" And u.OverrideBlank(drv.Item("ActivityID"), "") <> "" Then
            Dim activityIdPrefix = ""
            Dim activityIdSuffix = ""
            If Not options Is Nothing Then
                If u.OverrideBlank(options("emailSubjectPrefix")).Length > 0 Then activityIdPrefix = options("emailSubjectPrefix") & " - "
                If u.OverrideBlank(options("emailSubjectSuffix")).Length > 0 Then activityIdSuffix = " " & options("emailSubjectSuffix")
            End If
            subject = activityIdPrefix & displayActivityID & " - " & u.OverrideBlank(drv.Item("Subject"), "") & activityIdSuffix
        Else
            subject = u.OverrideBlank(drv.Item("Subject"), "")
        End If
        displayProjectName = String.Empty
        If projectNumber.Length > 0 Then displayProjectName = projectNumber & "-" & projectName
        ' When the eleventh result set of the detail query has a row, its link description and its
        ' campaign ID and name replace the project values used in the subject.
        If ds.Tables.Item(10).Rows.Count > 0 Then
            drv = ds.Tables.Item(10).Rows(0)
            displayProjectName = u.OverrideBlank(drv.Item("LinkDescription"), "")
            projectNumber = u.OverrideBlank(drv.Item("CampaignID"), "")
            projectName = u.OverrideBlank(drv.Item("CampaignName"), "")
        End If

        If entityType <> "Activity" Then
            If subject.Length > 0 Then
                If displayProjectName.Length > 0 Then
                    ' Example with display name "P100-Tower", number "P100", name "Tower" and
                    ' subject "Kickoff": format 0 gives " [P100-Tower] Kickoff", 1 gives " [P100]
                    ' Kickoff (Tower)" and 2 gives "Kickoff [P100-Tower]". Any other value leaves
                    ' the subject unchanged.
                    Select Case EmailSubjectFormatValue
                        Case 0
                            subject = " [" & displayProjectName & "] " & subject
                        Case 1
                            subject = " [" & projectNumber & "] " & subject & " (" & projectName & ")"
                        Case 2
                            subject = subject & " [" & displayProjectName & "]"
                    End Select
                End If
            Else
                ' An empty stored subject falls back to one generated from the caller's
                ' activityEntity and action.
                subject = getEmailSubject(activityEntity, action, displayProjectName)
            End If
        End If

        ' An Activity entity with a billing ID gets the billing ID in brackets and no project tag,
        ' e.g. "(B7) Kickoff".
        If entityType = "Activity" And u.OverrideBlank(billingID, "") <> "" Then
            subject = "(" & billingID & ") " & u.OverrideBlank(drv.Item("Subject"), "")
        End If

        ' Replies go to the system address when one was found, otherwise to the sending user's own
        ' address.
        replyToEmail = u.OverrideBlank(systemEmail, userEmail)

        'map all users for the email and convert to names
        Dim dtUsers As New DataTable
        If dtEmailTo Is Nothing Then
            dtUsers = ds.Tables.Item(1)
        Else
            dtUsers = dtEmailTo
        End If
        Dim userNames As String = getUserNames(dtUsers)
        Dim userNamesDisplay As String = getUserNamesDisplay(dtUsers)

        'update to activityupdated so original recipients are not seen as read
        dj.RemoveParameters()
        dj.AddParameter("@ActivityKey", activityKey)
        ' The comma-space list of recipient names is stored on the activity before any mail goes
        ' out.
        dj.AddParameter("@OriginalEmailsSent", u.DBValue(userNamesDisplay))
        dj.ExecNonQuery("sptActivityUpdateOriginalEmailsSent")

        'serialize options for passing
        Dim objOptions = New ASObject
        ' Used below to turn each recipient's option set into a comparison key for the page cache.
        Dim er As New GALTEVIO.Framework.Converters.WJsonSerializer

        'send mail out
        Dim toEmail As String
        Dim em As New EmailV2(companyKey, userKey)
        With em
            For Each drv In dtUsers.Rows
                toEmail = u.OverrideNull(drv.Item("Email"), "")

                ' For diary and activity posts, every recipient row gets a bell notification,
                ' including the sender and rows without a valid email. The last argument is true
                ' for any action other than "added", compared without regard to case.
                If entityType = "Diary" Or entityType = "Activity" Then
                    'increment count on notification bell icon and raise jquery notification
                    u.notificationGrowlOnly(companyKey, userKey, Utilities.NotificationType.conversation, activityKey, u.OverrideNull(drv.Item("UserKey"), 0), False, Not u.OverrideBlank(action).Equals("added", StringComparison.OrdinalIgnoreCase))
                End If

                ' The sender is skipped unless the company forces sender copies; the address
                ' comparison ignores case.
                If u.ValidateEMail(toEmail) And (toEmail.ToLower <> userEmail.ToLower Or forceSenderEmail) Then
                    .clearAll()
                    .subject = subject
                    .setFrom(fromEmail, fromName)
                    .replyTo = replyToEmail
                    ' objOptions is shared across the loop, so each key is reassigned for every
                    ' recipient.
                    objOptions("activityType") = entityType
                    objOptions("toClientVendor") = (drv.Item("ClientVendorLogin") = 1)
                    objOptions("replyMessageVisible") = (replyToEmail.Length > 0)
                    objOptions("timeZoneIndex") = u.OverrideBlank(drv.Item("TimeZoneIndex"), timeZoneIndex, "")
                    objOptions("customSubject") = customSubject
                    objOptions("userKey") = drv.Item("UserKey")
                    objOptions("sendAsEmail") = sendAsEmail
                    objOptions("todoNoteAtBottom") = sendTodoNoteAtBottom
                    If entityType <> "Activity" And entityType <> ACTIVITY_ENTITY_ISSUE Then
                        objOptions("userNames") = userNames
                    End If
                    objOptions("companyKey") = drv.Item("CompanyKey")
                    ' The fixed date format makes equal option sets serialize to equal strings,
                    ' which is what the page cache compares.
                    Dim serEmailData As String = er.SerializeASObject(objOptions, "yyyy'-'MM'-'dd'T'HH':'mm':'ss")
                    ' userKey is part of the options, so a rendered page is reused only for rows
                    ' with the same user key and the same settings.
                    Dim pageID As Integer = getPageID(objEmailPages, serEmailData)
                    If pageID = 0 Then
                        ' A zero page ID is not cached, so a later recipient with the same options
                        ' tries rendering again.
                        pageID = .processEmailPage(EmailV2.EmailType.Activity, activityKey, Nothing, True, objOptions)
                        If pageID > 0 Then objEmailPages(pageID) = serEmailData
                    End If
                    'send email
                    If pageID > 0 Then
                        .addTo(drv.Item("Email"))
                        .sendMail("conversations", "tActivity", activityKey, CStr(pageID), 0, True, True)
                    End If
                End If
            Next
        End With
    End Sub

    Public Shared Function getEmailSubject(ByVal activityEntity As String, ByVal action As String, Optional ByVal fullProjectName As String = "") As String
        Dim s As String = ""
        If fullProjectName.Length > 0 Then s = " [" & fullProjectName & "] "
        Select Case activityEntity
            Case "Diary"
                s &= "A diary item has been "
            Case "ToDo"
                s &= "A to-do item has been "
            Case Else
                s &= "An activity has been "
        End Select
        If action = "update" Then
            s &= "Updated"
        Else
            If action = "completed" Then
                s &= "Completed"
            Else
                s &= "Added"
            End If
        End If

        Return s
    End Function

    ''' <summary>
    ''' Joins UserName values with a bare comma for the email options, e.g. "ann,bob". A null table
    ''' yields an empty string, and a null name adds an empty entry.
    ''' </summary>
    Private Shared Function getUserNames(ByRef dtEmailTo As DataTable) As String
        Dim names As String = ""
        Dim drv As DataRow
        Dim u As New Utilities

        If dtEmailTo Is Nothing Then Return names
        For Each drv In dtEmailTo.Rows
            If names.Length > 0 Then names &= ","
            names &= u.OverrideNull(drv.Item("UserName"), "")
        Next

        Return names

    End Function

    ''' <summary>
    ''' Same join with ", " separators, e.g. "ann, bob", for the list stored on the activity as the
    ''' original recipients.
    ''' </summary>
    Private Shared Function getUserNamesDisplay(ByRef dtEmailTo As DataTable) As String
        Dim names As String = ""
        Dim drv As DataRow
        Dim u As New Utilities

        If dtEmailTo Is Nothing Then Return names
        For Each drv In dtEmailTo.Rows
            If names.Length > 0 Then names &= ", "
            names &= u.OverrideNull(drv.Item("UserName"), "")
        Next

        Return names

    End Function

    ''' <summary>
    ''' Reverse lookup in the cache that maps page IDs to serialized options. It returns 0 when
    ''' nothing matches, which the caller treats as not yet rendered.
    ''' </summary>
    Private Shared Function getPageID(ByVal pages As Hashtable, ByVal serEmailData As String) As Integer
        For Each entry As DictionaryEntry In pages
            If entry.Value = serEmailData Then
                Return CType(entry.Key, Integer)
            End If
        Next
        Return 0
    End Function

#End Region

End Class
End Namespace
