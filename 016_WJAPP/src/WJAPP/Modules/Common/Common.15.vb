' Records one user's approve or reject decision on a change or project request, and resumes paused
' approval routing, using ApprovalProcessV2App for the workflow. updateApprovalStep turns the step
' flags into an action and calls Approve. It then branches on the returned MoveStatus to send
' notifications, run status stored procedures and set entityComplete and entityRejected in the
' response data. Both methods must call initRequest first, which fills the shared parms, userKey
' and response state, and then load a DBSession for the user. Exceptions are added to the response
' as errors rather than rethrown, and setResponse builds the reply.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Common
Imports WJAPP.Framework.CommonObjects
Imports ComponentSpace.SAML2
Imports System.Security.Cryptography.X509Certificates
Imports WJAPP.Framework
Imports GALTEVIO.Framework.Common.ApprovalProcessV2
Imports System.Web.UI.WebControls
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports WJAPP.Framework.CommonObjects.ChangeManagement
Imports GALTEVIO.Framework.Common.ChangeManagement

Namespace WJAPP.Modules.Common
    Partial Public Class Common
        Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region "Approval Process"
        ''' <summary>
        ''' Reads stepData from parms and applies the user's action to the review round of a tChange
        ''' or to a ProjectRequest. It returns the response with entityComplete set when the process
        ''' finished and entityRejected set when it was rejected.
        ''' </summary>
        Private Function updateApprovalStep(ByVal request As ASObject, Optional ByVal validateTicket As Boolean = True) As ASObject
            Dim dbs As New DBSession
            Try
                ' initRequest must succeed before parms or userKey are read; on failure the
                ' response it prepared is returned unchanged.
                If Not initRequest(request, validateTicket) Then
                    Return response
                End If

                ' The loaded session supplies dbs.UserName for Approve and is handed to every
                ' notification call below.
                dbs.Load("user", userKey, False)

                ' stepData must carry EntityKey and Entity; if it is missing the lookup throws,
                ' and the Catch below reports the error.
                Dim stepData As ASObject = parms("stepData")
                Dim EntityKey As Long = stepData("EntityKey")
                Dim Entity As String = stepData("Entity")

                Dim app As New ApprovalProcessV2App()
                Dim approvalActionType As ActionType = ActionType.Approve
                Dim bCompleted As Boolean = False
                Dim bRejected As Boolean = False
                Dim bUseStepSubject As Boolean = False

                ' OverrideBlank turns a blank flag into 0, so an absent EnableRouting, AllApprove
                ' or Rejected counts as off.
                Dim useEnableRouting As Integer = Utilities.OverrideBlank(stepData("EnableRouting"), 0)
                Dim useAllApprove As Integer = Utilities.OverrideBlank(stepData("AllApprove"), 0)

                Dim useRejected As Integer = Utilities.OverrideBlank(stepData("Rejected"), 0)

                ' All four branches make the same choice: only Rejected = 1 gives Reject. For
                ' example, EnableRouting 1, AllApprove 0 and Rejected 0 still gives Approve.
                If useEnableRouting = 0 Then
                    If useAllApprove = 1 Then
                        If useRejected = 1 Then
                            approvalActionType = ActionType.Reject
                        End If
                    Else
                        If useRejected = 1 Then
                            approvalActionType = ActionType.Reject
                        End If
                    End If
                Else
                    If useAllApprove = 1 Then
                        If useRejected = 1 Then
                            approvalActionType = ActionType.Reject
                        End If
                    Else
                        If useRejected = 1 Then
                            approvalActionType = ActionType.Reject
                        End If
                    End If
                End If

                ' An Entity value other than these two matches no case, and the method falls
                ' through with both result flags False.
                Select Case Entity
                    Case "tChange"
                        Dim subject As String = ""

                        ' The change row's ChangeKey is the review round key that the approval
                        ' process runs on. The change row is still used later for NotifyEmail, and
                        ' its definition row for SendConfirmation.
                        Dim row As DataRow = ObjectDB.GetChangeRequestRow(EntityKey)
                        Dim reviewRoundKey As Long = Utilities.OverrideBlank(row("ChangeKey"), 0)

                        Dim ChangeDefKey As Long = Utilities.OverrideBlank(row("ChangeDefKey"), 0)
                        Dim stepFields As ASObject = Utilities.getASObjectFromDataRow(ObjectDB.GetChangeRequestDefRow(ChangeDefKey))

                        ' The subject read from the review round row is only a starting value;
                        ' each branch below replaces it through getSubject before any
                        ' notification.
                        Dim reviewRoundrow As DataRow = ObjectDB.GetChangeRequestRow(reviewRoundKey)
                        subject = Utilities.OverrideBlank(reviewRoundrow("Subject"), "")

                        If approvalActionType = ActionType.Approve Then

                            ' Approve is applied to reviewRoundKey, not to EntityKey, and its
                            ' MoveStatus drives every branch below.
                            Dim approvalRes As MoveStatus = app.Approve(reviewRoundKey, ActionType.Approve, "", "", userKey, userKey, dbs.UserName, 0, "tChange")
                            If approvalRes = MoveStatus.Ok_Complete Then
                                bCompleted = True

                                subject = getSubject(reviewRoundKey, Entity, "complete", app, 1)

                                app.NotifyNotifyUsers("tChange", reviewRoundKey, "complete", dbs, "", subject, False, approvalRes, 0, 0, False)

                                ' A confirmation to the submitter needs both SendConfirmation = 1
                                ' on the change definition and a NotifyEmail on the change row
                                ' that passes ValidateEMail.
                                If (Utilities.OverrideBlank(stepFields("SendConfirmation"), 0) = 1) And
                                        Utilities.ValidateEMail(row("NotifyEmail"), "") Then
                                    Dim approvalStepKey As Long = app.GetCurrentApprovalStepKey()
                                    NotifySender(subject, row("NotifyEmail"), reviewRoundKey, Entity, 2, 0, subject)
                                End If

                                'run tChangeMarkCompleted
                                db.RemoveParameters()
                                ' Parameters are cleared first because db is shared across calls
                                ' and would otherwise keep parameters from an earlier command.
                                db.AddParameter("@ChangeKey", reviewRoundKey)
                                db.AddParameter("@UserKey", userKey)
                                db.ExecNonQuery("sptChangeMarkCompleted")

                                ' Attachments are copied using EntityKey, the change itself, after
                                ' the review round has been marked completed.
                                copyEntityAttachments(Entity, EntityKey)

                                ' Completed paths write entityComplete and entityRejected to data
                                ' here and return without reaching the end of the method.
                                data("entityComplete") = bCompleted
                                ' The completed path sets the response data here and returns
                                ' early, so none of the status checks below run for Ok_Complete.
                                data("entityRejected") = bRejected
                                Return setResponse()

                            Else
                                ' Ok_Waiting sends no approve notice. Every other status notifies
                                ' the users watching the entity and then goes on to the status
                                ' checks below.
                                If Not (approvalRes = MoveStatus.Ok_Waiting) Then
                                    subject = getSubject(reviewRoundKey, Entity, "approve", app, 1)

                                    app.NotifyNotifyUsers("tChange", reviewRoundKey, "approve", dbs, "", subject, False, approvalRes, 0, 0, False)
                                End If
                            End If

                            ' MoveStatus.New_Step
                            If approvalRes = MoveStatus.New_Step Then
                                ' On a new step, watchers get a newStep notice, then approvers of
                                ' the step just reached get the send notice.
                                subject = getSubject(reviewRoundKey, Entity, "newStep", app, 1)

                                app.NotifyNotifyUsers("tChange", reviewRoundKey, "newStep", dbs, "", subject, False, 0)

                                subject = getSubject(reviewRoundKey, Entity, "send", app, 1)
                                ' GetCurrentStep reloads the current step into app so that
                                ' callNotifyApprovers addresses the approvers of the new step, not
                                ' the one just approved.
                                app.GetCurrentStep(reviewRoundKey, "tChange")
                                callNotifyApprovers(app, "tChange", reviewRoundKey, "send", dbs, "", subject, False, 0)
                            End If

                            ' Ok_Ready notifies the current step's approvers only; no newStep
                            ' notice is sent.
                            If approvalRes = MoveStatus.Ok_Ready Then
                                subject = getSubject(reviewRoundKey, Entity, "send", app, 1)
                                app.GetCurrentStep(reviewRoundKey, "tChange")
                                callNotifyApprovers(app, "tChange", reviewRoundKey, "send", dbs, "", subject, False, 0)

                            End If

                            ' A status change on a new step notifies watchers only; approvers are
                            ' not mailed here.
                            If approvalRes = MoveStatus.New_Step_StatusChanged Then
                                subject = getSubject(reviewRoundKey, Entity, "newStep", app, 1)
                                app.NotifyNotifyUsers("tChange", reviewRoundKey, "newStep", dbs, "", subject, False, 0)
                            End If

                            ' Ok_Rejected from an approve action still marks the entity rejected
                            ' and can send a rejection confirmation to the submitter.
                            If approvalRes = MoveStatus.Ok_Rejected Then
                                bRejected = True

                                ' app.CurrentStep holds the step as left by Approve. When that
                                ' step both routes and requires all approvers, the step itself is
                                ' closed with sptApprovalStepMarkCompleted.
                                If (app.CurrentStep("EnableRouting") = 1) And (app.CurrentStep("AllApprove") = 1) Then
                                    db.RemoveParameters()
                                    db.AddParameter("@ApprovalStepKey", app.GetApprovalStepKey(reviewRoundKey, "tChange"))
                                    db.ExecNonQuery("sptApprovalStepMarkCompleted")
                                End If

                                updateEntityStatus(Entity, reviewRoundKey, entityStatus.Rejected)

                                subject = getSubject(reviewRoundKey, Entity, "reject", app, 1)

                                If (Utilities.OverrideBlank(stepFields("SendConfirmation"), 0) = 1) And
                                      Utilities.ValidateEMail(row("NotifyEmail"), "") Then
                                    Dim approvalStepKey As Long = app.GetApprovalStepKey(reviewRoundKey, "tChange")
                                    ' The step key goes through OverrideBlank, so a blank key is
                                    ' sent as 0.
                                    NotifySender(subject, row("NotifyEmail"), reviewRoundKey, Entity, 2, Utilities.OverrideBlank(approvalStepKey, 0), subject)
                                End If
                            End If
                        Else
                            ' Reject path: the entity is flagged rejected in the response even if
                            ' its status is not changed below.
                            bRejected = True

                            ' The reject subject is built before Approve and also passed into it,
                            ' and the same text is reused for the watcher notice.
                            subject = getSubject(reviewRoundKey, Entity, "reject", app, 1)

                            Dim approvalRes As MoveStatus = app.Approve(reviewRoundKey, ActionType.Reject, "", subject, userKey, userKey, dbs.UserName, 0, "tChange")

                            ' Watchers receive the reject notice whatever status Approve returns.
                            app.NotifyNotifyUsers("tChange", reviewRoundKey, "reject", dbs, "", subject, False, 0)

                            ' Follow-up routing notices are sent only when the current step both
                            ' routes and requires all approvers, using the same status handling as
                            ' the approve path.
                            If (app.CurrentStep("EnableRouting") = 1) And (app.CurrentStep("AllApprove") = 1) Then
                                If approvalRes = MoveStatus.New_Step Then
                                    subject = getSubject(reviewRoundKey, Entity, "newStep", app, 1)
                                    app.NotifyNotifyUsers("tChange", reviewRoundKey, "newStep", dbs, "", subject, False, 0)

                                    subject = getSubject(reviewRoundKey, Entity, "send", app, 1)
                                    app.GetCurrentStep(reviewRoundKey, "tChange")
                                    callNotifyApprovers(app, "tChange", reviewRoundKey, "send", dbs, "", subject, False, 0)

                                End If

                                If approvalRes = MoveStatus.Ok_Ready Then
                                    subject = getSubject(reviewRoundKey, Entity, "send", app, 1)
                                    app.GetCurrentStep(reviewRoundKey, "tChange")
                                    callNotifyApprovers(app, "tChange", reviewRoundKey, "send", dbs, "", subject, False, 0)
                                End If

                                If approvalRes = MoveStatus.New_Step_StatusChanged Then
                                    subject = getSubject(reviewRoundKey, Entity, "newStep", app, 1)
                                    app.NotifyNotifyUsers("tChange", reviewRoundKey, "newStep", dbs, "", subject, False, 0)
                                End If

                            End If

                            'update all approver to complete
                            If (app.CurrentStep("AllApprove") = 1) Then
                                ' For an all-approve step, the step's approver list is fetched so
                                ' the entity is rejected only once every approver has acted.
                                db.RemoveParameters()
                                db.AddParameter("@ApprovalStepKey", app.CurrentStep("ApprovalStepKey"))

                                Dim dvApprovers As DataView = db.ExecuteDataView("sptApprovalStepUserGetList")

                                If db.Populated Then
                                    ' The filter keeps approvers who have not completed. For
                                    ' example, with three approvers of whom two have acted, Count
                                    ' is 1 and the status is left as it is.
                                    dvApprovers.RowFilter = "CompletedUser = 0"

                                    ' When db.Populated is false or approvers remain, the entity
                                    ' status and the submitter are left untouched.
                                    If dvApprovers.Count = 0 Then

                                        updateEntityStatus(Entity, reviewRoundKey, entityStatus.Rejected)

                                        If (Utilities.OverrideBlank(stepFields("SendConfirmation"), 0) = 1) And
                                            Utilities.ValidateEMail(row("NotifyEmail"), "") Then
                                            Dim approvalStepKey As Long = app.GetApprovalStepKey(reviewRoundKey, "tChange")
                                            NotifySender(subject, row("NotifyEmail"), reviewRoundKey, Entity, 2, Utilities.OverrideBlank(approvalStepKey, 0), subject)
                                        End If
                                    End If
                                End If
                            Else
                                ' Not All approve
                                updateEntityStatus(Entity, reviewRoundKey, entityStatus.Rejected)

                                ' When not every approver is required, a single rejection marks
                                ' the entity rejected at once and may confirm to the submitter.
                                If (Utilities.OverrideBlank(stepFields("SendConfirmation"), 0) = 1) And
                                    Utilities.ValidateEMail(row("NotifyEmail"), "") Then
                                    Dim approvalStepKey As Long = app.GetApprovalStepKey(reviewRoundKey, "tChange")
                                    NotifySender(subject, row("NotifyEmail"), reviewRoundKey, Entity, 2, Utilities.OverrideBlank(approvalStepKey, 0), subject)
                                End If

                            End If
                        End If

                    Case "ProjectRequest"
                        Dim subject As String = ""
                        Dim bKapostApprover As Boolean = False
                        Dim notificationTemplate As String = ""

                        ' Project requests run the approval process directly on EntityKey; there
                        ' is no separate review round lookup.
                        Dim row = ObjectDB.GetProjectRequestRow(EntityKey)
                        subject = Utilities.OverrideBlank(row("Subject"), "")
                        Dim kapostKey As Long = 192832
                        ' The initial value is always replaced: the key comes from the tUser row
                        ' with UserID kapost, or becomes 0 if no such row exists.
                        kapostKey = Utilities.OverrideBlank(db.ExecScalar(CommandType.Text, "SELECT UserKey FROM tUser WHERE UserID = 'kapost'"), 0)

                        'if (Customer is CynoDor)
                        If MyBase.hasCustomization("CynoDorPRSubject") And userKey = kapostKey Then
                            ' bKapostApprover is true only when the customization is enabled and
                            ' the acting user is that account. It is passed to every getSubject
                            ' call for this entity.
                            bKapostApprover = True
                        End If

                        If approvalActionType = ActionType.Approve Then

                            ' Approve acts on EntityKey with the ProjectRequest entity name; its
                            ' result drives the same status branches as the change case.
                            Dim approvalRes As MoveStatus = app.Approve(EntityKey, ActionType.Approve, "", "", userKey, userKey, dbs.UserName, 0, "ProjectRequest")
                            If approvalRes = MoveStatus.Ok_Complete Then
                                bCompleted = True

                                subject = getSubject(EntityKey, Entity, "complete", app, 0, bKapostApprover)

                                app.NotifyNotifyUsers("ProjectRequest", EntityKey, "complete", dbs, "", subject, False, approvalRes, 0, 0, False)

                                ' Unlike tChange, SendConfirmation is read from the request row
                                ' itself, not from a definition row.
                                If (Utilities.OverrideBlank(row("SendConfirmation"), 0) = 1) And
                                        Utilities.ValidateEMail(row("NotifyEmail"), "") Then
                                    Dim approvalStepKey As Long = app.GetCurrentApprovalStepKey()
                                    NotifySender(subject, row("NotifyEmail"), EntityKey, Entity, 2, 0, subject)
                                End If


                                db.RemoveParameters()
                                db.AddParameter("@RequestKey", EntityKey)
                                db.AddParameter("@UserKey", userKey)
                                ' The request's status is set to 4 through sptRequestUpdateStatus,
                                ' together with the acting user.
                                db.AddParameter("@Status", 4)  ' Completed
                                db.ExecNonQuery("sptRequestUpdateStatus")

                                data("entityComplete") = bCompleted
                                data("entityRejected") = bRejected
                                ' As in the change case, completion writes the result flags and
                                ' returns at once. No attachments are copied for project requests.
                                Return setResponse()
                            Else
                                If Not (approvalRes = MoveStatus.Ok_Waiting) Then
                                    subject = getSubject(EntityKey, Entity, "approve", app, 0, bKapostApprover)

                                    app.NotifyNotifyUsers("ProjectRequest", EntityKey, "approve", dbs, "", subject, False, approvalRes, 0, 0, False)
                                End If
                            End If

                            ' MoveStatus.New_Step
                            If approvalRes = MoveStatus.New_Step Then
                                subject = getSubject(EntityKey, Entity, "newStep", app, 0, bKapostApprover)

                                app.NotifyNotifyUsers("ProjectRequest", EntityKey, "newStep", dbs, "", subject, False, 0)

                                ' The send subject uses 1 as the fifth getSubject argument, while
                                ' the complete, approve, newStep and reject subjects here use 0.
                                subject = getSubject(EntityKey, Entity, "send", app, 1, bKapostApprover)
                                app.GetCurrentStep(EntityKey, "ProjectRequest")
                                callNotifyApprovers(app, "ProjectRequest", EntityKey, "send", dbs, "", subject, False, 0)
                            End If

                            If approvalRes = MoveStatus.Ok_Ready Then
                                subject = getSubject(EntityKey, Entity, "send", app, 1, bKapostApprover)
                                app.GetCurrentStep(EntityKey, "ProjectRequest")
                                callNotifyApprovers(app, "ProjectRequest", EntityKey, "send", dbs, "", subject, False, 0)

                            End If

                            If approvalRes = MoveStatus.New_Step_StatusChanged Then
                                subject = getSubject(EntityKey, Entity, "newStep", app, 0, bKapostApprover)
                                app.NotifyNotifyUsers("ProjectRequest", EntityKey, "newStep", dbs, "", subject, False, 0)
                            End If

                            ' Ok_Rejected closes the current all-approve routed step, marks the
                            ' request rejected and may confirm to the submitter.
                            If approvalRes = MoveStatus.Ok_Rejected Then
                                bRejected = True

                                If (app.CurrentStep("EnableRouting") = 1) And (app.CurrentStep("AllApprove") = 1) Then
                                    db.RemoveParameters()
                                    db.AddParameter("@ApprovalStepKey", app.GetApprovalStepKey(EntityKey, "ProjectRequest"))
                                    db.ExecNonQuery("sptApprovalStepMarkCompleted")
                                End If

                                updateEntityStatus(Entity, EntityKey, entityStatus.Rejected)

                                subject = getSubject(EntityKey, Entity, "reject", app, 0, bKapostApprover)

                                If (Utilities.OverrideBlank(row("SendConfirmation"), 0) = 1) And
                                      Utilities.ValidateEMail(row("NotifyEmail"), "") Then
                                    Dim approvalStepKey As Long = app.GetApprovalStepKey(EntityKey, "ProjectRequest")
                                    ' The last argument is notificationTemplate, which stays empty
                                    ' throughout this case, whereas the change case passes subject
                                    ' there.
                                    NotifySender(subject, row("NotifyEmail"), EntityKey, Entity, 2, Utilities.OverrideBlank(approvalStepKey, 0), notificationTemplate)
                                End If
                            End If
                        Else
                            bRejected = True

                            subject = getSubject(EntityKey, Entity, "reject", app, 0, bKapostApprover)

                            ' As with changes, the reject subject is built first and passed into
                            ' Approve along with the Reject action.
                            Dim approvalRes As MoveStatus = app.Approve(EntityKey, ActionType.Reject, "", subject, userKey, userKey, dbs.UserName, 0, "ProjectRequest")

                            app.NotifyNotifyUsers("ProjectRequest", EntityKey, "reject", dbs, "", subject, False, 0)

                            If (app.CurrentStep("EnableRouting") = 1) And (app.CurrentStep("AllApprove") = 1) Then
                                If approvalRes = MoveStatus.New_Step Then
                                    subject = getSubject(EntityKey, Entity, "newStep", app, 0, bKapostApprover)
                                    app.NotifyNotifyUsers("ProjectRequest", EntityKey, "newStep", dbs, "", subject, False, 0)

                                    subject = getSubject(EntityKey, Entity, "send", app, 1, bKapostApprover)
                                    app.GetCurrentStep(EntityKey, "ProjectRequest")
                                    callNotifyApprovers(app, "ProjectRequest", EntityKey, "send", dbs, "", subject, False, 0)
                                End If

                                If approvalRes = MoveStatus.Ok_Ready Then
                                    subject = getSubject(EntityKey, Entity, "send", app, 1, bKapostApprover)
                                    app.GetCurrentStep(EntityKey, "ProjectRequest")
                                    callNotifyApprovers(app, "ProjectRequest", EntityKey, "send", dbs, "", subject, False, 0)

                                End If

                                If approvalRes = MoveStatus.New_Step_StatusChanged Then
                                    subject = getSubject(EntityKey, Entity, "newStep", app, 0, bKapostApprover)
                                    app.NotifyNotifyUsers("ProjectRequest", EntityKey, "newStep", dbs, "", subject, False, 0)
                                End If

                            End If

                            'update all approver to complete
                            If (app.CurrentStep("AllApprove") = 1) Then
                                db.RemoveParameters()
                                db.AddParameter("@ApprovalStepKey", app.CurrentStep("ApprovalStepKey"))

                                ' The approver list for the current step is checked, and the
                                ' request is rejected only when no approver with CompletedUser = 0
                                ' remains.
                                Dim dvApprovers As DataView = db.ExecuteDataView("sptApprovalStepUserGetList")

                                If db.Populated Then
                                    dvApprovers.RowFilter = "CompletedUser = 0"

                                    If dvApprovers.Count = 0 Then

                                        updateEntityStatus(Entity, EntityKey, entityStatus.Rejected)

                                        If (Utilities.OverrideBlank(row("SendConfirmation"), 0) = 1) And
                                            Utilities.ValidateEMail(row("NotifyEmail"), "") Then
                                            Dim approvalStepKey As Long = app.GetApprovalStepKey(EntityKey, "ProjectRequest")
                                            NotifySender(subject, row("NotifyEmail"), EntityKey, Entity, 2, Utilities.OverrideBlank(approvalStepKey, 0), notificationTemplate)
                                        End If

                                    End If
                                End If
                            Else
                                ' Not All approve
                                updateEntityStatus(Entity, EntityKey, entityStatus.Rejected)

                                ' A step that does not require every approver rejects the request
                                ' at once on this single rejection.
                                If (Utilities.OverrideBlank(row("SendConfirmation"), 0) = 1) And
                                    Utilities.ValidateEMail(row("NotifyEmail"), "") Then
                                    Dim approvalStepKey As Long = app.GetApprovalStepKey(EntityKey, "ProjectRequest")
                                    NotifySender(subject, row("NotifyEmail"), EntityKey, Entity, 2, Utilities.OverrideBlank(approvalStepKey, 0), notificationTemplate)
                                End If

                            End If

                        End If

                End Select


                ' Reached by every path except Ok_Complete and exceptions; an Entity that matched
                ' no case leaves both flags False.
                data("entityComplete") = bCompleted
                data("entityRejected") = bRejected

            Catch ex As Exception
                ' The error goes into the response with its stack trace passed through
                ' Utilities.Encrypt, and execution continues to setResponse.
                MyBase.appendError(ex.Message & vbCrLf & Utilities.Encrypt(ex.StackTrace, True), "row") ' System error...
            End Try
            ' setResponse runs even after a caught exception, so the caller always receives a
            ' response object.
            Return setResponse()
        End Function


        ''' <summary>
        ''' Resumes approval routing for the entities in parms("keys"). When no subject is supplied,
        ''' it notifies the current approvers. currentEntityKey, 0 by default, is used only to build
        ''' that subject.
        ''' </summary>
        Private Function unPauseHandler(ByVal request As ASObject, Optional ByVal validateTicket As Boolean = True, Optional ByVal currentEntity As String = "tChange", Optional ByVal currentEntityKey As Long = 0) As ASObject
            Dim dbs As New DBSession
            Try
                If Not initRequest(request, validateTicket) Then
                    Return response
                End If
                ' The loaded session provides dbs to callNotifyApprovers when approvers are
                ' notified.
                dbs.Load("user", userKey, False)

                Dim app As New ApprovalProcessV2App()
                Dim subject As String
                If currentEntity = "tChange" Then
                    ' The entity position is set for parms("keys") with the tReviewRound entity
                    ' name. The ProjectRequest branch passes the same name.
                    app.setEntityPosition(parms("keys"), userKey, "tReviewRound")
                    ' A non-blank subject from the caller is only stored and no notification is
                    ' sent. A blank one leads to a generated send subject and a notice to
                    ' approvers with the caller's message.
                    If Utilities.OverrideBlank(parms("subject")).ToString.Length > 0 Then
                        subject = parms("subject")
                    Else
                        subject = getSubject(currentEntityKey, currentEntity, "send", app, 1)
                        callNotifyApprovers(app, "tChange", parms("keys"), "send", dbs, parms("message"), subject, True, 0)

                    End If

                End If
                ' This is a separate If, but currentEntity can match only one of the two names, so
                ' at most one branch runs.
                If currentEntity = "ProjectRequest" Then
                    app.setEntityPosition(parms("keys"), userKey, "tReviewRound")
                    If Utilities.OverrideBlank(parms("subject")).ToString.Length > 0 Then
                        subject = parms("subject")
                    Else
                        subject = getSubject(currentEntityKey, currentEntity, "send", app, 1)
                        callNotifyApprovers(app, "ProjectRequest", parms("keys"), "send", dbs, parms("message"), subject, True, 0)

                    End If
                End If


            Catch ex As Exception
                MyBase.appendError(ex.Message & vbCrLf & Utilities.Encrypt(ex.StackTrace, True), "row") ' System error...
            End Try
            ' The response is returned whether or not any branch matched currentEntity.
            Return setResponse()
        End Function
#End Region

    End Class
End Namespace
