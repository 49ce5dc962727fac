' Sends real-time count and growl messages, stores API notification records through stored
' procedures, and keeps approval notifications in step for both the approvers and the users who
' submitted the item. An approval flow starts at notificationApprovalAvailable, which sends a
' growl-bearing count update and writes an API record with status "pending". Later status changes
' go through notificationApprovalStatusUpdate, which rewrites each recipient's record and, once
' the outcome is final, notifies source users through publishApprovalSourceOutcome. An API record
' is written only when the company preference for its preference entity is on, and a user's rights
' group setting can override that preference. Each database-touching method builds its own DAL, so
' no state is shared between calls; smaller helpers log client real-time requests, check lab
' access and build automation event payloads.
Imports System.Web

Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Permissions
Imports com.TheSilentGroup.Fluorine
Imports Newtonsoft.Json
Imports nsoftware.InPayWeb
Imports Google.GData.Calendar
Imports Google.GData.Client
Imports Google.GData.Extensions
Imports System.Text.Encoding
Imports System.Web.HttpUtility
Imports WebsitesScreenshot

Imports System.Data
Imports nsoftware.IPWorks
Imports System.Drawing
Imports System.DirectoryServices

Imports log4net
Imports System.Drawing.Imaging

Partial Public Class Utilities

#Region "Notifications"

    ''' <summary>
    ''' Short overload that passes empty approval stage, action and preference entity, so none of
    ''' those optional keys reach the payload.
    ''' </summary>
    Public Sub notificationCountUpdate(companyKey As Long, loggedUserKey As Long, entity As NotificationType, entityKey As Long,
          userKeyToNotify As Long, Optional showGrowl As Boolean = False, Optional forceGrowlWithSameUser As Boolean = False)

        notificationCountUpdate(companyKey, loggedUserKey, entity, entityKey, userKeyToNotify, showGrowl, forceGrowlWithSameUser, "", "", "")
    End Sub

    Public Sub notificationCountUpdate(companyKey As Long, loggedUserKey As Long, entity As NotificationType, entityKey As Long,
          userKeyToNotify As Long, showGrowl As Boolean, forceGrowlWithSameUser As Boolean,
          approvalStage As String,
          Optional notificationAction As String = "",
          Optional preferenceEntity As String = "")


        ' A non-positive entity sends nothing at all.
        If entity > 0 Then
            Dim notificationData As New ASObject
            notificationData("entity") = entity.ToString()
            notificationData("entityNum") = entity
            notificationData("entityKey") = entityKey
            ' Optional fields are added only when non-empty, so the client sees the key missing
            ' rather than blank.
            If approvalStage.Length > 0 Then notificationData("approvalStage") = approvalStage
            If notificationAction.Length > 0 Then notificationData("notificationAction") = notificationAction
            If preferenceEntity.Length > 0 Then notificationData("preferenceEntity") = preferenceEntity
            ' Self-notification keeps the count update but drops the growl, unless forced.
            ' Example: loggedUserKey 7, userKeyToNotify 7, showGrowl True, force False: the
            ' message is still sent, with showGrowl False.
            If showGrowl And Not forceGrowlWithSameUser And loggedUserKey = userKeyToNotify Then
                showGrowl = False
            End If
            notificationData("showGrowl") = showGrowl
            realTimeNotification(companyKey, loggedUserKey, "notification.count.updated", notificationData, userKeyToNotify, Nothing, 0L, 0)
        End If
    End Sub

    ''' <summary>
    ''' Short overload with an empty approval stage.
    ''' </summary>
    Public Sub notificationGrowlOnly(companyKey As Long, loggedUserKey As Long, entity As NotificationType, entityKey As Long,
          userKeyToNotify As Long, Optional forceGrowlWithSameUser As Boolean = False, Optional isUpdate As Boolean = False)

        notificationGrowlOnly(companyKey, loggedUserKey, entity, entityKey, userKeyToNotify, forceGrowlWithSameUser, isUpdate, "")
    End Sub

    Public Sub notificationGrowlOnly(companyKey As Long, loggedUserKey As Long, entity As NotificationType, entityKey As Long,
          userKeyToNotify As Long, forceGrowlWithSameUser As Boolean, isUpdate As Boolean, approvalStage As String)

        If entity > 0 Then
            ' Unlike the count update, a growl-only message for the acting user is dropped
            ' entirely unless forced, because there is nothing else to deliver.
            If Not forceGrowlWithSameUser And loggedUserKey = userKeyToNotify Then Exit Sub
            Dim notificationData As New ASObject
            notificationData("entity") = entity.ToString()
            notificationData("entityNum") = entity
            notificationData("isUpdate") = isUpdate
            notificationData("entityKey") = entityKey
            If approvalStage.Length > 0 Then notificationData("approvalStage") = approvalStage
            realTimeNotification(companyKey, loggedUserKey, "notification.growl.displayOnly", notificationData, userKeyToNotify, Nothing, 0L, 0)
        End If
    End Sub

    Public Sub publishAPINotification(companyKey As Long, loggedUserKey As Long, entity As NotificationType, entityKey As Long,
          userKeyToNotify As Long)

        ' Short overload with an empty approval stage.
        publishAPINotification(companyKey, loggedUserKey, entity, entityKey, userKeyToNotify, "")
    End Sub

    Public Sub publishAPINotification(companyKey As Long, loggedUserKey As Long, entity As NotificationType, entityKey As Long,
          userKeyToNotify As Long, approvalStage As String)

        Dim approvalStatus As String = ""
        ' Approval types start out "pending". Other types send no status. The preference entity is
        ' the enum name, e.g. NotificationType.invoice gives "invoice".
        If isApprovalNotificationType(entity) Then approvalStatus = "pending"
        publishAPINotificationEvent(companyKey, loggedUserKey, entity, entityKey, userKeyToNotify, approvalStatus, "", entity.ToString(), approvalStage)
    End Sub

    Public Sub publishAPINotificationEvent(companyKey As Long, loggedUserKey As Long, entity As NotificationType, entityKey As Long,
          userKeyToNotify As Long, approvalStatus As String, notificationAction As String, preferenceEntity As String,
          Optional approvalStage As String = "")

        ' There is no force flag here, so the acting user never gets an API record about their own
        ' action. Zero or negative keys are ignored.
        If entity <= 0 OrElse entityKey <= 0 OrElse userKeyToNotify <= 0 OrElse loggedUserKey = userKeyToNotify Then Exit Sub

        ' Failures, including those from the preference lookup, are logged and swallowed so the
        ' business operation that raised the notification still completes.
        Try
            Dim DAL As New DAL
            ' When the preference is off, nothing is written.
            Dim preferenceEnabled As Boolean = notificationPreferenceEnabled(companyKey, userKeyToNotify, preferenceEntity)
            If preferenceEnabled Then
                DAL.RemoveParameters(False)
                DAL.AddParameter("@CompanyKey", companyKey, 0, 0)
                DAL.AddParameter("@UserKey", userKeyToNotify, 0, 0)
                DAL.AddParameter("@LoggedUserKey", loggedUserKey, 0, 0)
                DAL.AddParameter("@NotificationType", entity.ToString(), 0, 0)
                DAL.AddParameter("@NotificationTypeNumber", entity, 0, 0)
                DAL.AddParameter("@EntityKey", entityKey, 0, 0)
                ' Status and action are lowercased so that "Approved" and "approved" are stored
                ' the same way.
                If approvalStatus.Length > 0 Then DAL.AddParameter("@ApprovalStatus", approvalStatus.ToLowerInvariant(), 0, 0)
                If approvalStage.Length > 0 Then DAL.AddParameter("@ApprovalStage", approvalStage, 0, 0)
                If notificationAction.Length > 0 Then DAL.AddParameter("@NotificationAction", notificationAction.ToLowerInvariant(), 0, 0)
                DAL.ExecNonQuery("sptAPINotificationUpdate")
            End If
        Catch ex As Exception
            logDebug("[API NOTIFICATION] publishAPINotification failed. CompanyKey=" & companyKey & "; NotificationType=" & entity.ToString() & "; EntityKey=" & entityKey & "; Error=" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Decides whether an API record may be written. The company preference list comes first, then
    ''' the recipient's rights group setting overrides it when present. Example: the company row for
    ''' "invoice" says Enabled=1, but the user's notifications group has invoice=false, so the
    ''' result is false.
    ''' </summary>
    Private Function notificationPreferenceEnabled(companyKey As Long, userKeyToNotify As Long, preferenceEntity As String) As Boolean
        Dim DAL As New DAL
        DAL.AddParameter("@CompanyKey", companyKey, 0, 0)
        DAL.AddParameter("@DefaultEnabled", 0L, 0, 0)
        Dim dt As DataTable = DAL.ExecuteDataTable("sptPreferenceRTNGet")
        Dim enabled As Boolean = False

        ' The first row whose entity matches, ignoring case, wins. With no match the result stays
        ' False.
        For Each dr As DataRow In dt.Rows
            If OverrideBlank(dr("entity")).Equals(preferenceEntity, StringComparison.OrdinalIgnoreCase) Then
                enabled = OverrideBlank(dr("Enabled"), False, "")
                Exit For
            End If
        Next

        ' Errors from the rights lookup are ignored, so the company-level value stands.
        Try
            Dim rightsGroupSettings As ASObject = (New Rights(userKeyToNotify, companyKey, True)).getGroupSettings("notifications")
            If Not rightsGroupSettings Is Nothing AndAlso rightsGroupSettings("notifications") IsNot Nothing AndAlso rightsGroupSettings("notifications")(preferenceEntity) IsNot Nothing Then
                ' The current company value is passed as the fallback when the user setting is
                ' blank.
                enabled = OverrideBlank(rightsGroupSettings("notifications")(preferenceEntity), enabled, "")
            End If
        Catch
        End Try

        Return enabled
    End Function

    ''' <summary>
    ''' Tells an approver that an item awaits them. It sends a count update with the growl requested
    ''' (still suppressed for self) and a pending API record.
    ''' </summary>
    Public Sub notificationApprovalAvailable(companyKey As Long, loggedUserKey As Long, entity As NotificationType, entityKey As Long,
          userKeyToNotify As Long, Optional approvalStage As String = "")

        ' showGrowl True and force False.
        notificationCountUpdate(companyKey, loggedUserKey, entity, entityKey, userKeyToNotify, True, False, approvalStage)
        publishAPINotification(companyKey, loggedUserKey, entity, entityKey, userKeyToNotify, approvalStage)
    End Sub

    Public Sub notificationApprovalStatusUpdate(companyKey As Long, loggedUserKey As Long, entity As NotificationType, entityKey As Long,
          status As String, Optional isDeleted As Boolean = False)

        ' Short overload with no stage and no source action or preference.
        notificationApprovalStatusUpdate(companyKey, loggedUserKey, entity, entityKey, status, isDeleted, "", "", "")
    End Sub

    Public Sub notificationApprovalStatusUpdate(companyKey As Long, loggedUserKey As Long, entity As NotificationType, entityKey As Long,
          status As String, isDeleted As Boolean, approvalStage As String,
          Optional sourceNotificationAction As String = "",
          Optional sourcePreferenceEntity As String = "")

        ' Only approval notification types with a positive entity key carry a status, so
        ' everything else returns at once.
        If entityKey <= 0 OrElse Not isApprovalNotificationType(entity) Then Exit Sub

        Try
            Dim normalizedStatus As String = status.ToLowerInvariant()
            Dim reopenedRecipient As Boolean = False
            Dim DAL As New DAL
            DAL.AddParameter("@CompanyKey", companyKey, 0, 0)
            DAL.AddParameter("@NotificationType", entity.ToString(), 0, 0)
            DAL.AddParameter("@EntityKey", entityKey, 0, 0)
            If approvalStage.Length > 0 Then DAL.AddParameter("@ApprovalStage", approvalStage, 0, 0)
            ' Recipients of existing API records for this entity, narrowed to the stage when one
            ' is given.
            Dim recipientTable As DataTable = DAL.ExecuteDataTable("sptAPINotificationRecipientGetList")

            For Each dr As DataRow In recipientTable.Rows
                Dim recipientUserKey As Long = OverrideBlank(dr("UserKey"), 0L, "")
                Dim recipientStatus As String = normalizedStatus

                ' A final status is turned back into "pending" for any recipient who still has the
                ' item in their primary or backup approval list. Example: in a multi-step
                ' approval, user 12 approves, but user 15 is still listed, so 15's record becomes
                ' "pending" and reopenedRecipient is set.
                If (normalizedStatus = "approved" OrElse normalizedStatus = "rejected") AndAlso approvalRemainsPending(recipientUserKey, entity, entityKey, approvalStage) Then
                    recipientStatus = "pending"
                    reopenedRecipient = True
                End If

                Dim statusDAL As New DAL
                statusDAL.AddParameter("@CompanyKey", companyKey, 0, 0)
                statusDAL.AddParameter("@UserKey", recipientUserKey, 0, 0)
                statusDAL.AddParameter("@LoggedUserKey", loggedUserKey, 0, 0)
                statusDAL.AddParameter("@NotificationType", entity.ToString(), 0, 0)
                statusDAL.AddParameter("@NotificationTypeNumber", entity, 0, 0)
                statusDAL.AddParameter("@EntityKey", entityKey, 0, 0)
                statusDAL.AddParameter("@ApprovalStatus", recipientStatus, 0, 0)
                statusDAL.AddParameter("@IsDeleted", BoolToDB(isDeleted), 0, 0)
                If approvalStage.Length > 0 Then statusDAL.AddParameter("@ApprovalStage", approvalStage, 0, 0)
                ' Cancelled or deleted items also mark each recipient record with the action
                ' "cancelled".
                If normalizedStatus = "cancelled" OrElse normalizedStatus = "deleted" Then
                    statusDAL.AddParameter("@NotificationAction", "cancelled", 0, 0)
                End If
                statusDAL.ExecNonQuery("sptAPINotificationStatusRecipientUpdate")
            Next

            ' Source users are told when an explicit source action is given, on reject, cancel or
            ' delete, or on approve only when no recipient was reopened. Example: "approved" with
            ' user 15 still pending means the submitter is not yet notified, while "rejected"
            ' always notifies.
            If sourceNotificationAction.Length > 0 OrElse normalizedStatus = "rejected" OrElse (normalizedStatus = "approved" AndAlso Not reopenedRecipient) OrElse normalizedStatus = "cancelled" OrElse normalizedStatus = "deleted" Then
                publishApprovalSourceOutcome(companyKey, loggedUserKey, entity, entityKey, normalizedStatus, isDeleted, approvalStage, sourceNotificationAction, sourcePreferenceEntity)
            End If
        Catch ex As Exception
            logDebug("[API NOTIFICATION] notificationApprovalStatusUpdate failed. CompanyKey=" & companyKey & "; NotificationType=" & entity.ToString() & "; EntityKey=" & entityKey & "; Status=" & status & "; Error=" & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' For deliverables, a changes request supplies the source action and preference. That alone
    ''' meets the source-outcome condition, so submitters are notified whatever the status is.
    ''' </summary>
    Public Sub notificationDeliverableStatusUpdate(companyKey As Long, loggedUserKey As Long, entityKey As Long, status As String, changesRequested As Boolean)
        If changesRequested Then
            notificationApprovalStatusUpdate(companyKey, loggedUserKey, NotificationType.deliverable_approve, entityKey, status, False, "", "changes_requested", "deliverable_feedback")
        Else
            notificationApprovalStatusUpdate(companyKey, loggedUserKey, NotificationType.deliverable_approve, entityKey, status, False)
        End If
    End Sub

    ''' <summary>
    ''' Notifies the users on the source side of an approval (from the source recipient list) about
    ''' the outcome. Each one gets a real-time count update and an API event, and the action and
    ''' preference entity come either from the caller or from the status.
    ''' </summary>
    Private Sub publishApprovalSourceOutcome(companyKey As Long, loggedUserKey As Long, entity As NotificationType, entityKey As Long,
          status As String, isDeleted As Boolean, approvalStage As String,
          Optional sourceNotificationAction As String = "",
          Optional sourcePreferenceEntity As String = "")

        Dim sourceDAL As New DAL
        sourceDAL.AddParameter("@CompanyKey", companyKey, 0, 0)
        sourceDAL.AddParameter("@NotificationType", entity.ToString(), 0, 0)
        sourceDAL.AddParameter("@EntityKey", entityKey, 0, 0)
        If approvalStage.Length > 0 Then sourceDAL.AddParameter("@ApprovalStage", approvalStage, 0, 0)
        Dim sourceRecipientTable As DataTable = sourceDAL.ExecuteDataTable("spAPINotificationSourceRecipientGetList")

        For Each dr As DataRow In sourceRecipientTable.Rows
            Dim recipientUserKey As Long = OverrideBlank(dr("UserKey"), 0L, "")
            ' Defaults: the action is the status itself, and the preference entity is
            ' "approval_outcome".
            Dim notificationAction As String = If(sourceNotificationAction.Length > 0, sourceNotificationAction, status)
            Dim preferenceEntity As String = If(sourcePreferenceEntity.Length > 0, sourcePreferenceEntity, "approval_outcome")

            ' Without an explicit source action, cancel and delete map to
            ' "cancelled"/"approval_cancelled", and a rejected deliverable maps to
            ' "changes_requested"/"deliverable_feedback".
            If sourceNotificationAction.Length = 0 AndAlso (status = "cancelled" OrElse status = "deleted") Then
                notificationAction = "cancelled"
                preferenceEntity = "approval_cancelled"
            ElseIf sourceNotificationAction.Length = 0 AndAlso entity = NotificationType.deliverable_approve AndAlso status = "rejected" Then
                notificationAction = "changes_requested"
                preferenceEntity = "deliverable_feedback"
            End If

            ' The API event still passes the raw status. It is skipped for the acting user and
            ' gated by the mapped preference entity.
            notificationCountUpdate(companyKey, loggedUserKey, entity, entityKey, recipientUserKey, True, False, approvalStage, notificationAction, preferenceEntity)
            publishAPINotificationEvent(companyKey, loggedUserKey, entity, entityKey, recipientUserKey, status, notificationAction, preferenceEntity, approvalStage)
        Next
    End Sub

    ''' <summary>
    ''' These fifteen types are the ones getApprovalEntity maps. A type added here without a mapping
    ''' there is never treated as still pending.
    ''' </summary>
    Private Function isApprovalNotificationType(entity As NotificationType) As Boolean
        Select Case entity
            Case NotificationType.estimate, NotificationType.timesheet, NotificationType.expense, NotificationType.po,
                  NotificationType.io, NotificationType.bo, NotificationType.voucher, NotificationType.credit_card,
                  NotificationType.invoice, NotificationType.deliverable_approve, NotificationType.journalentry,
                  NotificationType.meeting_approve, NotificationType.project_request, NotificationType.revenue_forecast,
                  NotificationType.billing_worksheet
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Checks the primary approver list first, then the backup list. An unmapped entity counts as
    ''' not pending.
    ''' </summary>
    Private Function approvalRemainsPending(recipientUserKey As Long, entity As NotificationType, entityKey As Long, Optional approvalStage As String = "") As Boolean
        Dim approvalEntity As String = getApprovalEntity(entity, approvalStage)
        If approvalEntity.Length = 0 Then Return False

        If approvalListContains(recipientUserKey, approvalEntity, entityKey, 0) Then Return True
        Return approvalListContains(recipientUserKey, approvalEntity, entityKey, 1)
    End Function

    ''' <summary>
    ''' Loads the user's approval list for the entity and approver role (0 primary, 1 backup) and
    ''' scans it for a matching entity key.
    ''' </summary>
    Private Function approvalListContains(recipientUserKey As Long, approvalEntity As String, entityKey As Long, backupApprover As Integer) As Boolean
        Dim dal As New DAL
        dal.AddParameter("@UserKey", recipientUserKey, 0, 0)
        dal.AddParameter("@Entity", approvalEntity, 0, 0)
        dal.AddParameter("@BackupApprover", backupApprover, 0, 0)
        Dim dt As DataTable = dal.ExecuteDataTable("spAppApprovalGetList")

        For Each dr As DataRow In dt.Rows
            If OverrideBlank(dr("EntityKey"), 0L, "") = entityKey Then Return True
        Next

        Return False
    End Function

    ''' <summary>
    ''' Maps a notification type to the entity name used by the approval list procedure.
    ''' </summary>
    Private Function getApprovalEntity(entity As NotificationType, Optional approvalStage As String = "") As String
        Select Case entity
            Case NotificationType.timesheet
                Return "tTimeSheet"
            Case NotificationType.expense
                Return "tExpenseEnvelope"
            Case NotificationType.estimate
                Return "tEstimate"
            Case NotificationType.voucher
                Return "tVoucher"
            Case NotificationType.invoice
                Return "tInvoice"
            Case NotificationType.po
                Return "tPurchaseOrderPO"
            Case NotificationType.io
                Return "tPurchaseOrderIO"
            Case NotificationType.bo
                Return "tPurchaseOrderBC"
            Case NotificationType.credit_card
                Return "tVoucherCC"
            Case NotificationType.journalentry
                Return "tJournalEntry"
            Case NotificationType.deliverable_approve
                Return "tReviewDeliverable"
            Case NotificationType.meeting_approve
                Return "submittedMeeting"
            Case NotificationType.project_request
                Return "tRequest"
            Case NotificationType.revenue_forecast
                Return "tForecast"
            Case NotificationType.billing_worksheet
                ' Billing worksheets depend on the stage, compared ignoring case: "Review" gives
                ' tBilling and "approval" gives tBillingApprove. Any other stage, including empty,
                ' falls through to the final Return "".
                If approvalStage.Equals("review", StringComparison.OrdinalIgnoreCase) Then Return "tBilling"
                If approvalStage.Equals("approval", StringComparison.OrdinalIgnoreCase) Then Return "tBillingApprove"
            Case Else
                Return ""
        End Select

        Return ""
    End Function

    ''' <summary>
    ''' Inserts one log row for a client real-time notification request. Batch ID, method and other
    ''' data go through DBValue, and the two key values go through DBValue with 0L.
    ''' </summary>
    Public Sub logClientRTNRequest(RTNQueueKey As Long, clientUserKey As Long, aid As String, Optional batchID As String = "", Optional method As String = "", Optional keyValue1 As Long = 0, Optional keyValue2 As Long = 0, Optional otherData As String = "")
        Dim DAL As New DAL
        DAL.RemoveParameters(False)
        DAL.AddParameter("@BatchID", DBValue(batchID), 0, 0)
        DAL.AddParameter("@RTNQueueKey", RTNQueueKey, 0, 0)
        DAL.AddParameter("@ClientUserKey", clientUserKey, 0, 0)
        DAL.AddParameter("@AID", aid, 0, 0)
        DAL.AddParameter("@Method", DBValue(method), 0, 0)
        DAL.AddParameter("@KeyValue1", DBValue(keyValue1, 0L), 0, 0)
        DAL.AddParameter("@KeyValue2", DBValue(keyValue2, 0L), 0, 0)
        DAL.AddParameter("@OtherData", DBValue(otherData), 0, 0)
        DAL.ExecNonQuery("sptRTNClientLogInsert")
    End Sub

    ''' <summary>
    ''' Runs sptLabUserHasLab as a non-query and reads the answer from the procedure's return value
    ''' through DBBool, not from a result set.
    ''' </summary>
    Private Function hasLab(companyKey As Long, userKey As Long, labID As String) As Boolean
        Dim DAL As New DAL
        DAL.RemoveParameters(False)
        DAL.AddParameter("@CompanyKey", companyKey, 0, 0)
        DAL.AddParameter("@UserKey", userKey, 0, 0)
        DAL.AddParameter("@LabID", labID, 0, 0)

        DAL.ExecNonQuery("sptLabUserHasLab")

        Return DBBool(DAL.ReturnValue)
    End Function

    ''' <summary>
    ''' Builds an automation event payload with the three keys originalData, newData and otherData.
    ''' They default to empty strings and Nothing.
    ''' </summary>
    Public Function createAutomationEventData(Optional originalData As String = "", Optional newData As String = "", Optional otherData As ASObject = Nothing) As ASObject
        Dim eventData As New ASObject

        eventData("originalData") = originalData
        eventData("newData") = newData
        eventData("otherData") = otherData

        Return eventData
    End Function

#End Region

End Class
