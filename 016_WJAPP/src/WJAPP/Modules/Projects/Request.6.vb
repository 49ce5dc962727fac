' Serves project-request approval actions to a remote client: approving and rejecting requests
' through the V2 approval process, reordering and deleting approval steps, and deleting whole
' requests. Each public entry point runs initRequest, reads its inputs from parms, checks rights
' or access with checkAccess and hasRight, then calls stored procedures through the shared d
' helper. That helper's parameter list is cleared with RemoveParameters before each call. Approve
' and reject branch on the MoveStatus returned by ApprovalProcessV2App to choose notifications and
' the final request status. Results go back through data, addTable and setResponse.
#Region "Imports"
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports WJAPP.Framework
Imports GALTEVIO.Data
Imports com.TheSilentGroup.Fluorine
#End Region

Namespace WJAPP.Modules.Projects

Partial Public Class Request
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation

#Region "Approvals V2"
    ''' <summary>
    ''' Approves a request as the assigned approver or as that approver's backup. The steps are:
    ''' checks, recording the approval with process.Approve, logging, and then notifications chosen
    ''' by the returned MoveStatus. Only the Complete branch writes status 4 and returns
    ''' requestComplete as True.
    ''' </summary>
    Public Function approveRequestV2(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        Dim userSession As New GALTEVIO.Framework.DBSession
        ' initRequest fills parms and the shared helpers; when it fails, response already holds
        ' the outcome and is returned unchanged.
        If Not initRequest(request, True) Then Return response
        Dim userKeyActual As Long = Me.userKey
        ' assignedUserKey identifies whose approval slot is being acted on. A blank value becomes
        ' 0.
        Dim approverUserKey As Long = u.OverrideBlank(parms.Item("assignedUserKey"), 0)
        Dim rejectReasonKey As Long = u.OverrideBlank(parms.Item("requestRejectReasonKey"), 0)
        Dim requestData As ASObject = New ASObject()
        Dim isBackupApproval As Boolean = False
        Dim isLastApproval As Boolean = False
        Dim notificationSubject As String = ""
        Dim emailSubject As String
        'ADAL-1571
        Dim sendIndividualApprovedEmails As Short

        ' Any caller other than the assigned user is treated as a backup approver. Whether that is
        ' allowed is checked below against the assigned user's BackupApprover.
        If approverUserKey <> Me.userKey Then
            isBackupApproval = True
        End If
        ' requestData is the request record sent by the client. RequestKey, RequestID, Subject,
        ' SendConfirmation, NotifyEmail and SendIndividualApprovedEmails are all read from it, not
        ' from the database.
        requestData = parms.Item("requestData")
        Dim comments As String = u.OverrideBlank(parms.Item("comments"), "")

        'ADAL-1571
        sendIndividualApprovedEmails = u.OverrideBlank(requestData.Item("SendIndividualApprovedEmails"), 1)


        Dim f As New GALTEVIO.Framework.Functions
        ' The caller's session is loaded once here and passed to every NotifyNotifyUsers and
        ' callNotifyApprovers call below.
        userSession.Load("user", Me.userKey)
        Dim process As New CommonObjects.ApprovalProcessV2App
        Dim moveStatus As GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus
        Dim requestKey As Long = u.OverrideBlank(requestData.Item("RequestKey"), 0)
        Dim requestDefKey As Long = u.OverrideBlank(requestData.Item("RequestDefKey"), 0)

        Dim rejectReason As String = ""
        ' The reason text is looked up only for a positive key; otherwise rejectReason stays
        ' empty.
        If rejectReasonKey > 0 Then
            d.RemoveParameters()
            rejectReason = u.OverrideNull(d.ExecScalar(CommandType.Text, "select ReasonName from tRequestRejectReason (nolock) where RequestRejectReasonKey = " & rejectReasonKey), "")
        End If
        Dim approverUser As ASObject = New ASObject
        approverUser = u.getASObjectFromDataRow(f.GetUserRow(approverUserKey))
        Dim backupApproverUser As ASObject = New ASObject
        Dim backupApproverEmail As String = ""
        ' A null or 0 BackupApprover means there is no backup. backupApproverEmail then stays
        ' empty but is still passed to NotifySendor.
        If u.OverrideNull(approverUser.Item("BackupApprover"), 0) > 0 Then
            backupApproverUser = u.getASObjectFromDataRow(f.GetUserRow(approverUser.Item("BackupApprover")))
            backupApproverEmail = u.OverrideBlank(backupApproverUser.Item("Email"))
        End If
        ' The first check guards the request itself. The next line allows a backup approval only
        ' from the assigned user's configured backup: with assigned user 12 whose BackupApprover
        ' is 40, caller 40 passes and caller 41 is denied.
        If Not checkAccess("tRequest", requestKey) Then Return setResponseAccessDenied()
        If isBackupApproval AndAlso u.OverrideNull(approverUser.Item("BackupApprover"), 0) <> Me.userKey Then Return setResponseAccessDenied()

        ' The appended note becomes part of comments, so it reaches process.Approve, the event log
        ' and every notification below.
        If isBackupApproval Then
            comments = comments & vbLf & "Approved by " & f.GetUserName(approverUser.Item("BackupApprover")) & " as backup approver"
        End If

        ' requestID becomes RequestID plus "_" plus Subject when a subject exists; for example
        ' "PR7" and "Printer" give "PR7_Printer". It tags the logged event.
        Dim requestID As String = u.OverrideNull(requestData.Item("RequestID"), "")
        If u.OverrideNull(requestData.Item("Subject"), "") <> "" Then
            requestID = requestID & "_" & u.OverrideNull(requestData.Item("Subject"))
        End If

        '''''' Call Approval Process
        moveStatus = process.Approve(requestKey, GALTEVIO.Framework.Common.ApprovalProcessV2.ActionType.Approve, comments, "", approverUserKey, approverUserKey, f.GetUserName(approverUserKey), 0, "ProjectRequest")

        'Log Event 
        Dim eventMessage As String = ""
        ' By this point process.Approve has already run, with approverUserKey passed in both user
        ' positions. The event itself is logged under the caller's userKey, with one of four
        ' messages chosen by backup status and whether comments is empty.
        If isBackupApproval Then
            If comments.Length > 0 Then
                eventMessage = "This project request was approved by backup approver " & f.GetUserName(approverUser.Item("BackupApprover")) & ". Comment: " & comments
            Else
                eventMessage = "This project request was approved by backup approver " & f.GetUserName(approverUser.Item("BackupApprover")) & "."
            End If
            f.LogEvent(companyKey, userKey, "Project Request", requestKey, "Approved", 0, eventMessage, requestID)
        Else
            If comments.Length > 0 Then
                eventMessage = "This project request was approved. Comment: " & comments
            Else
                eventMessage = "This project request was approved."
            End If
            f.LogEvent(companyKey, userKey, "Project Request", requestKey, "Approved", 0, eventMessage, requestID)
        End If
        ' requestUpdatedRTN runs after the log entry and before any notification is sent.
        requestUpdatedRTN(requestKey)

        ''' Notification 
        notificationApprovalStatusUpdate(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.ProjectRequest, requestKey, "approved", False)
        ' Complete is the only status that sets isLastApproval. On this branch the notify list
        ' gets a "complete" notice, the requester may get a confirmation, and status 4 is written.
        If moveStatus = GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.Complete Then
            isLastApproval = True
            notificationSubject = getSubjectV2(requestKey, "complete", process)
            process.NotifyNotifyUsers("ProjectRequest", requestKey, "complete", userSession, comments, notificationSubject, False, moveStatus)
            '''''''ADAL-400 ''''''''''
            If u.OverrideBlank(requestData.Item("SendConfirmation"), 0, "") = 1 And u.ValidateEMail(requestData.Item("NotifyEmail"), "") Then
                Dim confStepKey As Long = process.GetCurrentApprovalStepKey()
                ' The confirmation to NotifyEmail is sent only when SendConfirmation is 1 and the
                ' address passes ValidateEMail. Its subject uses the "approve" template.
                notificationSubject = getSubjectV2(requestKey, "approve", process)
                NotifySendor(notificationSubject, requestData.Item("NotifyEmail"), requestKey, 2, 0, comments, isBackupApproval, backupApproverEmail)
            End If
            ' Status 4 is written with approverUserKey as the updating user, after the
            ' notifications.
            d.RemoveParameters()
            d.AddParameter("@RequestKey", requestKey)
            d.AddParameter("@UserKey", approverUserKey)
            d.AddParameter("@Status", 4)
            d.ExecNonQuery("sptRequestUpdateStatus")

            data.Item("requestComplete") = isLastApproval
            Return setResponse()
        Else
            ' Every non-complete status except NextStepAll sends the notify list an "approve"
            ' notice. NextStepAll sends "newStep" instead, in the block below.
            If moveStatus <> GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.NextStepAll Then
                notificationSubject = getSubjectV2(requestKey, "approve", process)
                process.NotifyNotifyUsers("ProjectRequest", requestKey, "approve", userSession, comments, notificationSubject, False, moveStatus)
            End If

            ' GetCurrentStep reloads the process state, so callNotifyApprovers addresses the
            ' approvers of the step just reached. The "send" subject is built before that reload.
            If moveStatus = GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.NextStepAll Then
                notificationSubject = getSubjectV2(requestKey, "newStep", process)
                process.NotifyNotifyUsers("ProjectRequest", requestKey, "newStep", userSession, comments, notificationSubject)
                notificationSubject = getSubjectV2(requestKey, "send", process)
                process.GetCurrentStep(requestKey, "ProjectRequest")
                callNotifyApprovers(process, "ProjectRequest", requestKey, "send", userSession, comments, notificationSubject)
            End If

            ' NextStep notifies the next approvers directly, with no "newStep" notice to the
            ' notify list.
            If moveStatus = GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.NextStep Then
                notificationSubject = getSubjectV2(requestKey, "send", process)
                process.GetCurrentStep(requestKey, "ProjectRequest")
                callNotifyApprovers(process, "ProjectRequest", requestKey, "send", userSession, comments, notificationSubject)
            End If

            ' SkipNextStep only informs the notify list; no approvers are contacted.
            If moveStatus = GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.SkipNextStep Then
                notificationSubject = getSubjectV2(requestKey, "newStep", process)
                process.NotifyNotifyUsers("ProjectRequest", requestKey, "newStep", userSession, comments, notificationSubject)
            End If

            ' On NoNextStep the request is written with status 3 and the reject reason key, and
            ' the later notices use the "reject" subject.
            If moveStatus = GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.NoNextStep Then
                ' For a routing step where all approvers must approve, the step is marked
                ' completed explicitly before the request status changes.
                If process.CurrentStep.Item("EnableRouting") = 1 And process.CurrentStep.Item("AllApprove") = 1 Then
                    'complete step as all approvers approved
                    d.RemoveParameters()
                    d.AddParameter("@ApprovalStepKey", process.GetApprovalStepKey(requestKey, "ProjectRequest"))
                    d.ExecNonQuery("sptApprovalStepMarkCompleted")
                End If

                d.RemoveParameters()
                d.AddParameter("@RequestKey", requestKey)
                d.AddParameter("@UserKey", approverUserKey)
                d.AddParameter("@Status", 3)
                d.AddParameter("@RequestRejectReasonKey", DBValue(rejectReasonKey))
                d.ExecNonQuery("sptRequestUpdateStatus")
                notificationSubject = getSubjectV2(requestKey, "reject", process)
                'ADAL-400
                If u.OverrideBlank(requestData.Item("SendConfirmation"), 0, "") = 1 And u.ValidateEMail(requestData.Item("NotifyEmail"), "") Then
                    ' The step key is read after the status write; a blank key is passed to
                    ' NotifySendor as 0.
                    Dim rejectConfStepKey As Long = process.GetApprovalStepKey(requestKey, "ProjectRequest")
                    NotifySendor(notificationSubject, requestData.Item("NotifyEmail"), requestKey, 2, u.OverrideBlank(rejectConfStepKey, 0, ""), comments, isBackupApproval, backupApproverEmail)
                End If

                'ADAL-1571
                If sendIndividualApprovedEmails = 1 Then
                    ' These individual notices are sent only when SendIndividualApprovedEmails is
                    ' 1. A missing flag defaults to 1 at the top of the method.
                    notificationSubject = getSubjectV2(requestKey, "reject", process)
                    process.NotifyNotifyUsers("ProjectRequest", requestKey, "reject", userSession, comments, notificationSubject, False, moveStatus)
                End If
            End If

            ' isLastApproval is set only on the Complete branch, so this always returns False.
            data.Item("requestComplete") = isLastApproval
            Return setResponse()
        End If

    End Function

    ''' <summary>
    ''' Rejects a request as the assigned approver or that approver's backup, with the same access
    ''' rules as approveRequestV2. Unlike approval, the event is logged and requestUpdatedRTN runs
    ''' before process.Approve is called with ActionType.Reject. Status 3 is written at once for
    ''' ordinary steps, but for all-approve steps only when no approver remains uncompleted.
    ''' </summary>
    Public Function rejectChangeV2(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        Dim userSession As New GALTEVIO.Framework.DBSession
        If Not initRequest(request, True) Then Return response

        Dim userKeyActual As Long = Me.userKey
        Dim approverUserKey As Long = u.OverrideBlank(parms.Item("assignedUserKey"), 0)
        Dim rejectReasonKey As Long = u.OverrideBlank(parms.Item("requestRejectReasonKey"), 0)
        Dim requestData As ASObject = New ASObject()
        Dim isBackupApproval As Boolean = False
        Dim isLastApproval As Boolean = False
        Dim notificationSubject As String = ""
        Dim emailSubject As String
        'ADAL-1571
        Dim sendIndividualApprovedEmails As Short

        ' requestData carries the client's copy of the request fields used throughout this method.
        requestData = parms.Item("requestData")
        If approverUserKey <> Me.userKey Then
            isBackupApproval = True
        End If


        Dim f As New GALTEVIO.Framework.Functions
        userSession.Load("user", Me.userKey)
        Dim process As New CommonObjects.ApprovalProcessV2App
        Dim moveStatus As GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus
        Dim comments As String = u.OverrideBlank(parms.Item("comments"), "")

        Dim requestKey As Long = u.OverrideBlank(requestData.Item("RequestKey"), 0)
        Dim requestDefKey As Long = u.OverrideBlank(requestData.Item("RequestDefKey"), 0)

        Dim approverUser As ASObject = New ASObject
        Dim backupApproverUser As ASObject = New ASObject
        Dim requestID As String
        Dim rejectReason As String = ""
        Dim backupApproverEmail As String = ""

        'ADAL-1571
        sendIndividualApprovedEmails = u.OverrideBlank(requestData.Item("SendIndividualApprovedEmails"), 1)

        ' The backup approver and that person's email are resolved exactly as in approveRequestV2.
        approverUser = u.getASObjectFromDataRow(f.GetUserRow(approverUserKey))

        If u.OverrideNull(approverUser.Item("BackupApprover"), 0) > 0 Then
            backupApproverUser = u.getASObjectFromDataRow(f.GetUserRow(approverUser.Item("BackupApprover")))
            backupApproverEmail = u.OverrideBlank(backupApproverUser.Item("Email"))
        End If
        If Not checkAccess("tRequest", requestKey) Then Return setResponseAccessDenied()
        ' A backup rejection is allowed only from the caller named as the assigned user's
        ' BackupApprover.
        If isBackupApproval AndAlso u.OverrideNull(approverUser.Item("BackupApprover"), 0) <> Me.userKey Then Return setResponseAccessDenied()

        If isBackupApproval Then
            ' The caller's name is used here. After the check above, that caller is the assigned
            ' user's BackupApprover.
            comments = comments & vbLf & "Declined by " & f.GetUserName(Me.userKey) & " as backup approver"
        End If

        ' requestID is built as RequestID, plus "_" and Subject when a subject is present.
        requestID = u.OverrideNull(requestData.Item("RequestID"), "")
        If u.OverrideNull(requestData.Item("Subject"), "") <> "" Then
            requestID = requestID & "_" & u.OverrideNull(requestData.Item("Subject"))
        End If

        'Log Event 
        Dim eventMessage As String = ""
        ' The message depends on whether rejectReason and comments are empty; for example, no
        ' reason and comment "dup" give "This project request was rejected. Comment: dup".
        If isBackupApproval Then
            If rejectReason.Length > 0 Then
                If comments.Length > 0 Then
                    eventMessage = "This project request was rejected by backup approver " & f.GetUserName(approverUser.Item("BackupApprover")) & ". Reason: " & rejectReason & ". Comment: " & comments
                Else
                    eventMessage = "This project request was rejected by backup approver " & f.GetUserName(approverUser.Item("BackupApprover")) & ". Reason: " & rejectReason & "."
                End If
            Else
                If comments.Length > 0 Then
                    eventMessage = "This project request was rejected by backup approver " & f.GetUserName(approverUser.Item("BackupApprover")) & ". Comment: " & comments
                Else
                    eventMessage = "This project request was rejected by backup approver " & f.GetUserName(approverUser.Item("BackupApprover")) & "."
                End If
            End If

            f.LogEvent(companyKey, userKey, "Project Request", requestKey, "Rejected", 0, eventMessage, requestID)
        Else
            If rejectReason.Length > 0 Then
                If comments.Length > 0 Then
                    eventMessage = "This project request was rejected. Reason: " & rejectReason & ". Comment: " & comments
                Else
                    eventMessage = "This project request was rejected. Reason: " & rejectReason & "."
                End If
            Else
                If comments.Length > 0 Then
                    eventMessage = "This project request was rejected. Comment: " & comments
                Else
                    eventMessage = "This project request was rejected."
                End If
            End If
            f.LogEvent(companyKey, userKey, "Project Request", requestKey, "Rejected", 0, eventMessage, requestID)
        End If
        requestUpdatedRTN(requestKey)

        Dim rejectSubject As String = ""
        ' The reject subject is built before process.Approve and passed both into it and to the
        ' notify list.
        rejectSubject = getSubjectV2(requestKey, "reject", process)

        moveStatus = process.Approve(requestKey, GALTEVIO.Framework.Common.ApprovalProcessV2.ActionType.Reject, comments, rejectSubject, approverUserKey, approverUserKey, f.GetUserName(approverUserKey), 0, "ProjectRequest")

        ''' Notification
        notificationApprovalStatusUpdate(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.ProjectRequest, requestKey, "rejected", False)
        ' The notify list always gets this reject notice, whatever the MoveStatus. The optional
        ' individual notices further down are separate from it.
        process.NotifyNotifyUsers("ProjectRequest", requestKey, "reject", userSession, comments, rejectSubject)

        ' Routing notifications follow only for routing steps that require all approvers; a null
        ' AllApprove counts as 0.
        If process.CurrentStep.Item("EnableRouting") = 1 And u.OverrideNull(process.CurrentStep.Item("AllApprove"), 0) = 1 Then

            ' NextStepAll informs the notify list, reloads the current step, then notifies the new
            ' step's approvers.
            If moveStatus = GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.NextStepAll Then
                notificationSubject = getSubjectV2(requestKey, "newStep", process)
                process.NotifyNotifyUsers("ProjectRequest", requestKey, "newStep", userSession, comments, notificationSubject)

                notificationSubject = getSubjectV2(requestKey, "send", process)
                process.GetCurrentStep(requestKey, "ProjectRequest")
                callNotifyApprovers(process, "ProjectRequest", requestKey, "send", userSession, comments, notificationSubject)
            End If

            ' NextStep reloads the step and notifies its approvers without a "newStep" notice.
            If moveStatus = GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.NextStep Then
                notificationSubject = getSubjectV2(requestKey, "send", process)
                process.GetCurrentStep(requestKey, "ProjectRequest")
                callNotifyApprovers(process, "ProjectRequest", requestKey, "send", userSession, comments, notificationSubject)
            End If

            ' SkipNextStep only sends the "newStep" notice to the notify list.
            If moveStatus = GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.SkipNextStep Then
                notificationSubject = getSubjectV2(requestKey, "newStep", process)
                process.NotifyNotifyUsers("ProjectRequest", requestKey, "newStep", userSession, comments, notificationSubject)
            End If
        End If


        ' On an all-approve step the rejection status waits until every step user is completed.
        ' For example, if two of three users have CompletedUser = 1, one row passes the filter and
        ' nothing is written. If d.Populated is False, nothing is written either.
        If u.OverrideNull(process.CurrentStep.Item("AllApprove"), 0) = 1 Then
            d.RemoveParameters()
            d.AddParameter("@ApprovalStepKey", process.CurrentStep.Item("ApprovalStepKey"))
            Dim dvUsers As DataView = d.ExecuteDataView("sptApprovalStepUserGetList")
            If d.Populated Then
                ' RowFilter filters the returned view in memory; the stored procedure is not run
                ' again.
                dvUsers.RowFilter = "CompletedUser = 0"
                If dvUsers.Count = 0 Then
                    d.RemoveParameters()
                    d.AddParameter("@RequestKey", requestKey)
                    d.AddParameter("@UserKey", approverUserKey)
                    d.AddParameter("@Status", 3)
                    d.AddParameter("@RequestRejectReasonKey", DBValue(rejectReasonKey))
                    d.ExecNonQuery("sptRequestUpdateStatus")

                    '''''''ADAL-400 ''''''''''
                    If u.OverrideBlank(requestData.Item("SendConfirmation"), 0, "") = 1 And u.ValidateEMail(requestData.Item("NotifyEmail"), "") Then
                        Dim confRejectStepKey As Long = process.GetApprovalStepKey(requestKey, "ProjectRequest")
                        rejectSubject = getSubjectV2(requestKey, "reject", process)
                        NotifySendor(rejectSubject, requestData.Item("NotifyEmail"), requestKey, 2, u.OverrideBlank(confRejectStepKey, 0, ""), comments, isBackupApproval, backupApproverEmail)
                    End If
                    If sendIndividualApprovedEmails = 1 Then
                        rejectSubject = getSubjectV2(requestKey, "reject", process)
                        process.NotifyNotifyUsers("ProjectRequest", requestKey, "reject", userSession, comments, rejectSubject, False, moveStatus)
                    End If

                End If
            End If
        Else
            ' On other steps, status 3 and the reject reason are written immediately, followed by
            ' the same optional confirmation and individual notices.
            d.RemoveParameters()
            d.AddParameter("@RequestKey", requestKey)
            d.AddParameter("@UserKey", approverUserKey)
            d.AddParameter("@Status", 3)
            d.AddParameter("@RequestRejectReasonKey", DBValue(rejectReasonKey))
            d.ExecNonQuery("sptRequestUpdateStatus")

            '''''''ADAL-400 ''''''''''
            If u.OverrideBlank(requestData.Item("SendConfirmation"), 0, "") = 1 And u.ValidateEMail(requestData.Item("NotifyEmail"), "") Then
                ' The step key is read after the status update; a blank key is passed on as 0.
                Dim confRejectStepKey As Long = process.GetApprovalStepKey(requestKey, "ProjectRequest")
                rejectSubject = getSubjectV2(requestKey, "reject", process)
                NotifySendor(rejectSubject, requestData.Item("NotifyEmail"), requestKey, 2, u.OverrideBlank(confRejectStepKey, 0, ""), comments, isBackupApproval, backupApproverEmail)
            End If
            If sendIndividualApprovedEmails = 1 Then
                rejectSubject = getSubjectV2(requestKey, "reject", process)
                process.NotifyNotifyUsers("ProjectRequest", requestKey, "reject", userSession, comments, rejectSubject, False, moveStatus)
            End If
        End If

        Return setResponse()
    End Function


    ''' <summary>
    ''' Returns the ApprovalStepKey from the first active user row of the current step where the
    ''' caller is the assigned user or the backup. It returns 0 when no row matches. It uses
    ''' Modules.Common.ApprovalProcess, not the V2 process. When Users is Nothing it appends error
    ''' "-5" and returns 0.
    ''' </summary>
    Private Function GetApprovalData(ByVal requestKey As Long) As Long
        d.RemoveParameters()
        d.AddParameter("@Entity", "ProjectRequest")
        d.AddParameter("@EntityKey", requestKey)

        Dim currentSetKey As Long

        Dim dr As System.Data.DataRow
        Dim dv As DataView
        Dim assignedUserKey As Long
        Dim rv As DataRowView
        Dim process As New Modules.Common.ApprovalProcess
        If process.GetCurrentStep("ProjectRequest", requestKey) Then
            dr = process.CurrentStep
        End If
        dv = process.Users

        If dv Is Nothing Then
            appendError("-5")
        Else
            ' The filter matches the caller either as AssignedUserKey or as BackupApprover; rows
            ' without ActiveUser = 1 are ignored. For example, caller 40 matches a row with
            ' AssignedUserKey 12 and BackupApprover 40.
            dv.RowFilter = "(AssignedUserKey = " & userKey & " OR BackupApprover = " & userKey & ") AND ActiveUser = 1"

            If dv.Count > 0 Then
                rv = dv.Item(0)
                ' Despite the variable's name, the value stored here is the row's ApprovalStepKey;
                ' a null becomes 0.
                assignedUserKey = u.OverrideNull(rv.Item("ApprovalStepKey"), 0)
            End If
            currentSetKey = assignedUserKey
        End If

        Return currentSetKey
    End Function

#End Region

#Region "Move to Controller rtns"

    ' sp: sptApprovalStepUserUpdateDisplayOrder, sptApprovalStepUpdateStatusNames
    ' called by: edit_approvalsteps.aspx
    ' populates: divApprovals.aspx
    Public Function updateApprovalStepUserOrder(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        ' Access comes from the request that owns the step, through stepInAccessibleRequest, not
        ' from a right.
        If Not initRequest(request, True) Then Return response
        If Not stepInAccessibleRequest(parms.Item("approvalStepKey")) Then Return setResponseAccessDenied()
        d.RemoveParameters()
        d.AddParameter("@ApprovalStepKey", parms.Item("approvalStepKey"))
        d.AddParameter("@InsertedApprovalStepUserKey", parms.Item("dragKey"))
        d.AddParameter("@InsertedDisplayOrder", parms.Item("displayOrder"))
        ' The reorder runs first, and the table it returns goes to the client as "list". Status
        ' names are then refreshed for the same step.
        addTable(d.ExecuteDataTable("sptApprovalStepUserUpdateDisplayOrder"), "list")
        d.RemoveParameters()
        ' Here the step key is passed as a typed Int parameter through DBValue, while the reorder
        ' call above passes the raw value.
        d.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, DBValue(parms.Item("approvalStepKey")))
        d.ExecNonQuery("sptApprovalStepUpdateStatusNames")
        Return setResponse()
    End Function

    ' sp: sptApprovalStepUpdateDisplayOrder
    ' called by: divWorkDetails.aspx
    ' populates: divApprovals.aspx
    Public Function updateApprovalStepOrder(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request, True) Then Return response
        d.RemoveParameters()
        ' Entity, entityKey, dragKey and displayOrder are passed straight from parms; the
        ' procedure's result table goes back as "list".
        d.AddParameter("@Entity", parms.Item("entity"))
        d.AddParameter("@EntityKey", parms.Item("entityKey"))
        d.AddParameter("@InsertedApprovalStepKey", parms.Item("dragKey"))
        d.AddParameter("@InsertedDisplayOrder", parms.Item("displayOrder"))
        addTable(d.ExecuteDataTable("sptApprovalStepUpdateDisplayOrder"), "list")
        Return setResponse()
    End Function

    ' sp: sptRequestDelete
    ' called by: home_request_top.aspx
    Public Function deleteRequest(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request, True) Then Return response
        ' A blank RequestKey becomes 0, which then goes through checkAccess like any other key.
        Dim requestKey As Long = u.OverrideBlank(parms.Item("RequestKey"), 0)

        ' check access
        If Not checkAccess("tRequest", requestKey) Then Return setResponseAccessDenied()

        ' The row is read before the delete, so RequestID is still available for the event log
        ' afterwards.
        Dim requestRow As System.Data.DataRow = f.GetProjectRequestRow(requestKey)
        Dim canDelete As Boolean = False
        ' In VB, And binds tighter than Or, so the requester match applies only to
        ' client_prdeleteown; either of the other two rights allows deleting any accessible
        ' request. For example, a caller with only client_prdeleteown is denied when the request's
        ' RequestedByKey is someone else.
        If hasRight("pr_deleterequests") Or hasRight("client_prdelete") Or hasRight("client_prdeleteown") And u.OverrideBlank(requestRow("RequestedByKey"), 0) = userKey Then
            canDelete = True
        End If

        If canDelete = False Then Return setResponseAccessDenied()

        d.RemoveParameters()
        d.AddParameter("@RequestKey", requestKey)
        d.AddParameter("@UserKey", userKey)
        d.ExecNonQuery("sptRequestDelete")
        ' Clean-up runs only when the delete raised no data errors. A negative return value
        ' appends error -1 and skips every step below.
        If d.ErrorCount = 0 Then
            If d.ReturnValue < 0 Then
                appendError(-1)
            Else
                'delete approvals
                Dim process As New WJAPP.Modules.Common.ApprovalProcess
                ' Approval data is removed before the attachments, the event log entry,
                ' requestUpdatedRTN with its deletion flag, and the "deleted" notification.
                process.Delete("ProjectRequest", requestKey)
                process = Nothing

                'delete attachments
                f.DeleteAttachments("ProjectRequest", requestKey, companyKey, userKey)

                f.LogEvent(companyKey, userKey, "Project Request", requestKey, "Project Request Deleted", 0, "This project request was deleted.", CStr(requestRow.Item("RequestID")))
                requestUpdatedRTN(requestKey, True)
                notificationApprovalStatusUpdate(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.ProjectRequest, requestKey, "deleted", True)
            End If

        End If
        Return setResponse()
    End Function

    ' sp: sptApprovalStepDelete
    ' called by: edit_approvalsteps.aspx
    ' populates: divApprovals.aspx
    Public Function deleteStep(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request, True) Then Return response
        ' OrElse skips the step lookup when pr_editapproval is missing; both the right and access
        ' to the owning request are required.
        If Not hasRight("pr_editapproval") OrElse Not stepInAccessibleRequest(parms.Item("approvalStepKey")) Then Return Me.setResponseAccessDenied()
        d.RemoveParameters()
        d.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, DBValue(parms.Item("approvalStepKey")))
        d.ExecNonQuery("sptApprovalStepDelete")
        ' Only a return of -1 adds error -1; any other value leaves the response without an error.
        If d.ReturnValue < 0 Then
            If d.ReturnValue = -1 Then
                Me.appendError(-1)
            End If
        End If
        Return Me.setResponse
    End Function

    ''' <summary>
    ''' Returns True only when the step exists, its Entity is "ProjectRequest" and the caller passes
    ''' checkAccess for its EntityKey. AndAlso stops at the first failing test, so checkAccess runs
    ''' only for project-request steps, and a null Entity fails as "".
    ''' </summary>
    Private Function stepInAccessibleRequest(ByVal approvalStepKey As Object) As Boolean
        d.RemoveParameters()
        d.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, DBValue(approvalStepKey))
        Dim stepRow As DataRow = d.ExecuteDataRow("sptApprovalStepGet")
        Return stepRow IsNot Nothing AndAlso u.OverrideNull(stepRow("Entity"), "") = "ProjectRequest" AndAlso checkAccess("tRequest", u.OverrideNull(stepRow("EntityKey"), 0))
    End Function

#End Region

End Class

End Namespace
