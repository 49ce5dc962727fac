' Sends the emails and in-app notifications for an approval process, overriding the base class's
' sending hooks. SendMail walks a table that maps user keys to values, and NotifyNotifyUsers walks
' the rows of the inherited NotifyList. For every active recipient with an email address, both
' choose by entity between sendReviewEmail, sendChangeEmail and sendProjectRequestEmail. Each send
' helper fills ASObject payloads, lets EmailV2.processEmailPage build the page, and sends only
' when that call returns a value above zero. Review mentions go through the shared sp, which is
' cleared before each stored-procedure call, and calcExpiration supplies the link expiry for
' review emails.
Namespace WJAPP.Framework.CommonObjects
Public Class ApprovalProcessV2App
    Inherits GALTEVIO.Framework.Common.ApprovalProcessV2

    ''' <summary>
    ''' userList keys are user keys. The meaning of each value depends on the entity: a comma list
    ''' of action keys for project request notifications, the round keys for review emails, and the
    ''' change request key for change emails.
    ''' </summary>
    Protected Overrides Sub SendMail(userList As Hashtable, entity As String, entityKeys As String, messageType As String, s As GALTEVIO.Framework.DBSession, _
                                     Optional message As String = "", Optional subject As String = "", Optional ByVal fromRoot As Boolean = False, Optional reviewCommentKey As Long = 0)
        Dim fx As New GALTEVIO.Framework.Functions
        ' An exception for one user is traced and the loop moves on to the next user.
        Try
            ' The message passes through U.OverrideBlank before it reaches the send helpers, where
            ' sendReviewEmail reads message.Length.
            message = U.OverrideBlank(message)

            Dim userRow As DataRow
            For Each user As DictionaryEntry In userList
                Try
                userRow = fx.GetUserRow(user.Key)
                ' A user is skipped entirely, with no notification and no email, when GetUserRow
                ' returns no row or the Active column is not 1.
                If Not userRow Is Nothing AndAlso U.OverrideNull(userRow("Active")) = 1 Then

                    'build notification if necessary
                    If U.OverrideBlank(Me.msEntity, entity) = "ProjectRequest" AndAlso messageType = "send" Then
                        ' The user's value is split on commas, and only entries that parse to a
                        ' Long above zero raise a notification. For example "12,abc,0" produces a
                        ' single notification, for action key 12.
                        Dim tempKeys() As String = U.OverrideBlank(user.Value).Split(",")
                        For Each keyItem As String In tempKeys
                            Dim actionKey As Long
                            If Long.TryParse(keyItem, actionKey) AndAlso actionKey > 0 Then
                                ' The notification records the session's company and acting user,
                                ' the action key, and the recipient's user key converted from the
                                ' hashtable key.
                                U.notificationApprovalAvailable(s.CompanyKey, s.UserKey, GALTEVIO.Framework.Utilities.NotificationType.ProjectRequestApprovalUserAvailable, actionKey, Convert.ToInt64(user.Key))
                            End If
                        Next
                    End If

                    'send email
                    If U.OverrideNull(userRow("Email")).Length > 0 Then
                        Select Case U.OverrideBlank(Me.msEntity, entity)
                            Case "tReviewRound"
                                'insert mention into review comment so that review comment management include the corresponding mentioned user in it.
                                If reviewCommentKey > 0 Then
                                    ' sp is shared, so its earlier parameters are removed before
                                    ' the mention insert is built. The mention is written only for
                                    ' recipients who have an email address, and only when
                                    ' reviewCommentKey is positive.
                                    sp.RemoveParameters(False)
                                    sp.AddParameter("@CompanyKey", s.CompanyKey)
                                    sp.AddParameter("@EntityKey", reviewCommentKey)
                                    sp.AddParameter("@Entity", "tReviewComment")
                                    sp.AddParameter("@TargetKey", user.Key)
                                    sp.AddParameter("@TargetType", "User")
                                    sp.AddParameter("@UniqueEntry", 1)
                                    sp.ExecNonQuery("sptMentionInsert")
                                End If

                                ' Only the first of the comma-separated entity keys is used for
                                ' the expiration lookup. For example "101,102" looks up round 101
                                ' for the current approval step.
                                Dim expDate As String = calcExpiration(s.CompanyKey, "tReviewRound", entityKeys.Split(",")(0), mlApprovalStepKey)
                                ' The user's hashtable value is passed as roundKeys, and page,
                                ' parent comment and move status are zero. Because the address
                                ' list is Nothing, the single-recipient path runs, which also
                                ' updates the review notification counts.
                                sendReviewEmail(s.CompanyKey,
                                            s.UserKey,
                                            s.UserEmail,
                                            user.Key,
                                            userRow("Email"),
                                            messageType,
                                            mlApprovalStepKey,
                                            user.Value,
                                            0,
                                            0,
                                            0,
                                            subject,
                                            message,
                                            Nothing,
                                            expDate,
                                            reviewCommentKey)

                            Case "tChange"
                                ' Here the user's hashtable value is used as the change request
                                ' key, and the row's Subject is passed along so the email can show
                                ' it.
                                Dim changeRequest As DataRow = fx.GetChangeRequestRow(user.Value)
                                Dim changeRequestSubject As String = U.OverrideBlank(changeRequest("Subject"), "")
                                sendChangeEmail(s.CompanyKey, s.UserKey, entityKeys, s.UserEmail, userRow("Email"), messageType, mlApprovalStepKey, subject, message, changeRequestSubject)

                            Case "ProjectRequest"
                                ' For project requests the entity keys string is passed as the
                                ' request key.
                                sendProjectRequestEmail(s.CompanyKey, s.UserKey, entityKeys, s.UserEmail, userRow("Email"), messageType, subject, message)

                        End Select
                    End If
                End If
                Catch userEx As Exception
                    ' Only the failing recipient is lost. The error text is logged and the loop
                    ' goes on with the next user.
                    U.logError(userEx.ToString())
                End Try
            Next
        Catch ex As Exception
            'um we are ignoring errors at this point because its more important to process the list
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string for any entity other than tReviewRound. For a review round it finds
    ''' the latest due date among the step's users and returns the last second of that day. The
    ''' EmailLinkExpirationDays preference, 5 when not set, decides the days used for users without
    ''' a due date and for steps with no users.
    ''' </summary>
    Public Function calcExpiration(CompanyKey, entity, entityKey, approvalStepKey) As String
        Dim fx As New GALTEVIO.Framework.Functions
        'default to 5 days to give one day extra on a 4 day expiration
        Dim defaultExpirationDays As Long = 5

        'default expiration in days will be 5
        Dim expirationDays As Long = U.OverrideNull(fx.GetPreference(CompanyKey, "EmailLinkExpirationDays"), 5)

        'gather needed options
        Dim ret As String = String.Empty
        Dim earliestDate As DateTime
        Dim enableRouting As Boolean = False
        ' Starting one year in the past means any real due date later than that replaces it in the
        ' loop below.
        Dim latestDueDate As DateTime = Date.Now.ToUniversalTime.AddDays(-365)

        Select Case entity
            Case "tReviewRound"
                sp.RemoveParameters(False)
                sp.AddParameter("@Entity", entity)
                sp.AddParameter("@EntityKey", entityKey)
                ' Reads the active steps of the round and keeps the rows with ActiveStep = 1. The
                ' routing flag is read from the first of these rows, so at least one such row must
                ' exist.
                Dim activeSteps As DataView = sp.ExecuteDataView("sptApprovalStepGetActive")
                activeSteps.RowFilter = "ActiveStep = 1"
                enableRouting = activeSteps(0).Row("EnableRouting")

                sp.RemoveParameters(False)
                sp.AddParameter("@ApprovalStepKey", approvalStepKey)
                ' Loads the users of the given approval step. Their DueDate values are compared
                ' below.
                Dim activeUsers As DataView = sp.ExecuteDataView("sptApprovalStepUserGetList")
                ' The days from now used for missing due dates, or for the link when the step
                ' returns no users.
                Dim dueDays As Long = expirationDays
                'if set to -1, then use the default link expiration.
                If expirationDays = -1 Then dueDays = defaultExpirationDays
                'if set to 0, then set the link expiration 1 year from now.
                If expirationDays = 0 Then dueDays = 365
                ' When sp.Populated is false, the expiry is dueDays from now in UTC instead.
                If sp.Populated Then
                    If enableRouting = True Then
                        ' With routing enabled, only rows flagged ActiveUser=1 take part.
                        ' Otherwise every user of the step counts.
                        activeUsers.RowFilter = "ActiveUser=1"
                    End If

                    For Each userapproval As DataRowView In activeUsers
                        Dim userDueDate As String = U.OverrideNull(userapproval("DueDate"), "")
                        If Not IsDate(userDueDate) Then
                            ' A user without a valid due date counts as due dueDays from now, in
                            ' local time, so it can become the latest date.
                            userapproval("DueDate") = Date.Now.AddDays(dueDays).ToString
                        End If

                        ' DateDiff counts whole days from the user's due date to the current
                        ' latest. It is negative only when the user's date is at least a day
                        ' later. For example, a due date four days after the current latest gives
                        ' -4, and that date becomes the new latest.
                        Dim dateDiffNum As Long = DateDiff("d", userapproval("DueDate"), latestDueDate)
                        If dateDiffNum < 0 Then
                            latestDueDate = userapproval("DueDate")
                        End If

                    Next
                    ' Formatting to MM/dd/yyyy and assigning the result back to a DateTime drops
                    ' the time, leaving midnight of the latest due day.
                    earliestDate = Format(latestDueDate, "MM/dd/yyyy")
                Else
                    ' With preference 0, dueDays is 365, so the link lasts about a year. With
                    ' preference -1 it falls back to 5 days.
                    earliestDate = Format(Date.Now.ToUniversalTime.AddDays(dueDays), "MM/dd/yyyy")
                End If

                'return format with a time that is the same for all emails sent in this approval step, but varys day to day.
                'make the expiration the end of the day on the given date.
                ret = earliestDate.AddMinutes(1439).AddSeconds(59).ToString("MM/dd/yyyy HH:mm:ss tt")
        End Select

        ' Midnight plus 1439 minutes and 59 seconds is 23:59:59. The format string prints the
        ' 24-hour hour followed by the AM/PM designator.
        Return ret
    End Function

    ''' <summary>
    ''' Works like SendMail, but takes its recipients from the rows of NotifyList, which need the
    ''' Email, Active and AssignedUserKey columns. Review emails get the entity key as their round
    ''' keys and an empty expiry. The page, parent comment and move status values are forwarded to
    ''' the email payload.
    ''' </summary>
    Public Overrides Sub NotifyNotifyUsers(ByVal Entity As String, ByVal EntityKey As Long, messageType As String, s As GALTEVIO.Framework.DBSession,
        Optional ByVal message As String = "", Optional ByVal subject As String = "", Optional ByVal fromRoot As Boolean = False,
        Optional ByVal moveStatus As Integer = 0, Optional ByVal page As Integer = 0, Optional ByVal parentCommentKey As Integer = 0, Optional ByVal isReplyComment As Boolean = False, Optional ByVal replyCommentKey As Long = 0)
        Dim fx As New GALTEVIO.Framework.Functions
        Try

            ' When NotifyList is Nothing, the method does nothing.
            If Not IsNothing(Me.NotifyList) Then
                For Each notifyUser As DataRowView In Me.NotifyList
                    Try
                    If U.OverrideNull(notifyUser("Email")).Length > 0 And U.OverrideNull(notifyUser("Active")) = 1 Then
                        Select Case U.OverrideBlank(Me.msEntity, Entity)

                            Case "tReviewRound"
                                'insert mention into review comment so that review comment management include the corresponding mentioned user in it.
                                If replyCommentKey > 0 Then
                                    ' The mention is tied to replyCommentKey, and its target is
                                    ' the row's AssignedUserKey.
                                    sp.RemoveParameters(False)
                                    sp.AddParameter("@CompanyKey", s.CompanyKey)
                                    sp.AddParameter("@EntityKey", replyCommentKey)
                                    sp.AddParameter("@Entity", "tReviewComment")
                                    sp.AddParameter("@TargetKey", notifyUser("AssignedUserKey"))
                                    sp.AddParameter("@TargetType", "User")
                                    sp.AddParameter("@UniqueEntry", 1)
                                    sp.ExecNonQuery("sptMentionInsert")
                                End If
                                sendReviewEmail(s.CompanyKey,
                                            s.UserKey,
                                            s.UserEmail,
                                            notifyUser("AssignedUserKey"),
                                            notifyUser("Email"),
                                            messageType,
                                            mlApprovalStepKey,
                                            EntityKey,
                                            page,
                                            parentCommentKey,
                                            moveStatus,
                                            subject,
                                            message,
                                            Nothing,
                                            "",
                                            replyCommentKey)

                            Case "tChange"
                                ' For change requests, the entity key itself is the change request
                                ' key looked up here.
                                Dim changeRequest As DataRow = fx.GetChangeRequestRow(EntityKey)
                                Dim changeRequestSubject As String = U.OverrideBlank(changeRequest("Subject"), "")
                                sendChangeEmail(s.CompanyKey, s.UserKey, EntityKey, s.UserEmail, notifyUser("Email"), messageType, mlApprovalStepKey, subject, message, changeRequestSubject)

                            Case "ProjectRequest"
                                sendProjectRequestEmail(s.CompanyKey, s.UserKey, EntityKey, s.UserEmail, notifyUser("Email"), messageType, subject, message)

                        End Select
                    End If
                    Catch notifyEx As Exception
                        ' A failure for one notify row is logged, and the loop continues with the
                        ' next row.
                        U.logError(notifyEx.ToString())
                    End Try
                Next
            End If
        Catch ex As Exception
            'um we are ignoring errors at this point because its more important to process the list
        End Try
    End Sub

    ''' <summary>
    ''' Sends a change request email to a single address. The payload's action is 1 for "send" and 2
    ''' for any other message type. The payload is passed as processEmailPage's last argument, and
    ''' nothing is sent unless that call returns a value above zero.
    ''' </summary>
    Public Sub sendChangeEmail(ByVal companyKey As Long, ByVal userKey As Long, ByVal changeKey As Long, ByVal userEmail As String, ByVal sendToEmail As String, ByVal messageType As String, ByVal approvalStepKey As Long, Optional ByVal subject As String = "", Optional ByVal message As String = "", Optional ByVal changeRequestSubject As String = "")
        Dim actionObject As New com.TheSilentGroup.Fluorine.ASObject
        If messageType = "send" Then
            actionObject("action") = 1
        Else
            'comment reply is 2
            actionObject("action") = 2
        End If
        actionObject("approvalStepKey") = approvalStepKey
        actionObject("message") = message
        actionObject("changeRequestSubject") = changeRequestSubject

        Dim ic As New GALTEVIO.Framework.EmailV2(companyKey, userKey)
        With ic
            If .processEmailPage(GALTEVIO.Framework.EmailV2.EmailType.ChangeRequest, changeKey, Nothing, False, actionObject) > 0 Then
                ' When no subject is given, "Change Request Review" is used.
                .subject = U.OverrideBlank(subject, "Change Request Review")
                .from = userEmail
                .addTo(sendToEmail, "")
                .sendMail("approvals", "", 0, "", 0, True)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Picks the review email type from messageType: "invite", "comment", "send"/"sendNotify", and
    ''' anything else counts as an approval. The one payload goes to processEmailPage either as the
    ''' variables argument, when a message is present, or as the third argument. The email goes
    ''' either to every address in sendToEmailList or to the single sendToEmail.
    ''' </summary>
    Public Sub sendReviewEmail(ByVal companyKey As Long, ByVal userKey As Long, ByVal userEmail As String, ByVal sendToUserKey As Long, ByVal sendToEmail As String,
                          ByVal messageType As String, ByVal approvalStepKey As Long, ByVal roundKeys As String,
                          Optional ByVal page As Integer = 0, Optional ByVal parentCommentKey As Long = 0, Optional ByVal moveStatus As Integer = 0,
                          Optional ByVal subject As String = "", Optional ByVal message As String = "", Optional ByVal sendToEmailList As Array = Nothing, Optional ByVal expDate As String = "", Optional ByVal reviewCommentKey As Long = 0)
        Dim Email As GALTEVIO.Framework.EmailV2
        Dim actionObject As New com.TheSilentGroup.Fluorine.ASObject
        Dim variableObject As New com.TheSilentGroup.Fluorine.ASObject
        ' tObject and variableObject start as empty objects, so whichever one is not given the
        ' payload is passed empty. For example, a "comment" with an empty message passes the
        ' payload third and an empty object last.
        Dim tObject As New com.TheSilentGroup.Fluorine.ASObject

        Dim emailMessageType As GALTEVIO.Framework.EmailV2.EmailType
        actionObject("filler") = "X"
        actionObject("approvalStepKey") = approvalStepKey
        actionObject("message") = message
        actionObject("emailUserKey") = sendToUserKey
        actionObject("roundKeys") = roundKeys
        actionObject("messageType") = messageType
        actionObject("page") = page
        actionObject("parentCommentKey") = parentCommentKey
        actionObject("moveStatus") = moveStatus
        actionObject("updateNotifyUsers") = 1
        actionObject("expDate") = expDate
        actionObject("ReviewCommentKey") = reviewCommentKey

        Select Case messageType
            Case "invite"
                emailMessageType = GALTEVIO.Framework.EmailV2.EmailType.ReviewInviteOthers
            Case "comment"
                emailMessageType = GALTEVIO.Framework.EmailV2.EmailType.ReviewEachComment
            Case "send", "sendNotify"
                emailMessageType = GALTEVIO.Framework.EmailV2.EmailType.ReviewInitialInvite
            Case Else
                ' In the approval branch the payload's message entry is set to Nothing and tObject
                ' receives the payload. The length check below still runs, so with a non-empty
                ' message both arguments refer to this same payload.
                emailMessageType = GALTEVIO.Framework.EmailV2.EmailType.ReviewApprove
                variableObject = Nothing
                actionObject("message") = Nothing
                tObject = actionObject
        End Select

        If message.Length > 0 Then
            variableObject = actionObject
        Else
            tObject = actionObject
        End If

        Email = New GALTEVIO.Framework.EmailV2(companyKey, userKey)
        With Email
            .subject = U.OverrideBlank(subject, "Deliverable Review")
            ' The subject is set before processEmailPage runs. The sender and recipients are added
            ' only after it returns a value above zero.
            If .processEmailPage(emailMessageType, 0, tObject, False, variableObject) > 0 Then
                .from = Me.getFromAddress(roundKeys, userEmail)
                ' With an address list, only those addresses are added, and no notification counts
                ' are touched.
                If sendToEmailList IsNot Nothing Then
                    For Each emailAdd As String In sendToEmailList
                        .addTo(emailAdd, "")
                    Next
                Else
                    ' Only initial invites sent to a single recipient bump that user's
                    ' notification count and publish an API notification for the round's
                    ' deliverable.
                    If messageType = "send" Or messageType = "sendNotify" Then
                        Dim reviewDeliverableKey As Long = Me.getReviewDeliverableKey(roundKeys)
                        U.notificationCountUpdate(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.ReviewRoundStarted, reviewDeliverableKey, sendToUserKey, True)
                        U.publishAPINotification(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.ReviewRoundStarted, reviewDeliverableKey, sendToUserKey)
                    End If

                    .addTo(sendToEmail, "")
                End If
                .sendMail("approvals", "", 0, "", 0, True)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Returns the deliverable key of the first round in the comma list. It returns 0 when that
    ''' entry is not a positive number, when no round row is found, or when any exception is raised.
    ''' </summary>
    Private Function getReviewDeliverableKey(roundKeys As String) As Long
        Try
            Dim roundKey As Long
            If Long.TryParse(U.OverrideBlank(roundKeys).Split(",")(0), roundKey) AndAlso roundKey > 0 Then
                ' A local DAL instance shadows the shared sp, so the parameters of the shared sp
                ' are left untouched.
                Dim sp As New GALTEVIO.Framework.DAL
                sp.RemoveParameters(False)
                sp.AddParameter("@ReviewRoundKey", roundKey)
                Dim roundRow As DataRow = sp.ExecuteDataRow("sptReviewRoundGet")
                If roundRow Is Nothing Then Return 0

                Return U.OverrideBlank(roundRow("ReviewDeliverableKey"), 0)
            End If

            Return 0
        Catch
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Sends a project request email for one request to a single address. The message type is
    ''' stored as "action" in both payload objects. The message always gets the "Comments: " prefix,
    ''' so an empty message still yields that label.
    ''' </summary>
    Public Sub sendProjectRequestEmail(ByVal companyKey As Long, ByVal userKey As Long, ByVal requestKey As Long, ByVal userEmail As String, ByVal sendToEmail As String, ByVal messageType As String, Optional ByVal subject As String = "", Optional ByVal message As String = "")
        Dim actionObject As New com.TheSilentGroup.Fluorine.ASObject
        actionObject("action") = messageType


        Dim vObject As New com.TheSilentGroup.Fluorine.ASObject
        vObject("CompanyKey") = companyKey
        vObject("UserKey") = userKey
        vObject("message") = "Comments: " & message
        vObject("action") = messageType

        Dim prEmail As New GALTEVIO.Framework.EmailV2(companyKey, userKey)
        With prEmail
            If .processEmailPage(GALTEVIO.Framework.EmailV2.EmailType.EmailRequest, requestKey, actionObject, False, vObject) > 0 Then
                ' When no subject is given, "Project Request Review" is used.
                .subject = U.OverrideBlank(subject, "Project Request Review")
                .from = userEmail
                .addTo(sendToEmail, "")
                .sendMail("approvals", "", 0, "", 0, True)
            End If
        End With
    End Sub


End Class
End Namespace
