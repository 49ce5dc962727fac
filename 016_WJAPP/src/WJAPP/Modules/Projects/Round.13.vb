' Turns a reviewer's approval of a review round into the follow-up work that the approval result
' calls for. approveRound hands the decision to ApprovalProcessV2App.Approve, then branches on the
' returned MoveStatus: Complete, approve, NewStep, Open, Cancel or Rejected. Each branch notifies
' users, writes a Deliverable event log entry, and refreshes the deliverable label and status
' notifications. getSubject and getReviewRound both read the round through sptReviewRoundGet;
' getSubject turns that row into the message text used for notifications and logs.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Common
Imports WJAPP.Framework
Imports WJAPP.Framework.CommonObjects
Imports Aspose.Pdf
Imports System.Web

Namespace WJAPP.Modules.Projects
Partial Public Class Round
    Inherits TransactionEntryBase

    ''' <summary>
    ''' Builds the subject as status prefix, round name (or "Round" when null), deliverable, project
    ''' number and project name. For example, "approve" with a null RoundName gives "APPROVED: Round
    ''' on D1 for project P1 - Name". An action not listed below, such as "send", leaves the prefix
    ''' empty. If the round row is not found, the function returns "".
    ''' </summary>
    Public Shared Function getSubject(ByVal reviewRoundKey As Long, ByVal action As String, ByVal approval As GALTEVIO.Framework.Common.ApprovalProcessV2) As String
        Dim subject As String = ""
        Dim status As String = ""
        Dim motion As String = ""
        Dim dal As New DAL()
        Dim utils As New Utilities()

        dal.RemoveParameters(False)
        dal.AddParameter("@ReviewRoundKey", reviewRoundKey, 0, 0)
        Dim dr As DataRow = dal.ExecuteDataRow("sptReviewRoundGet")

        If dal.Populated Then
            Select Case action
                Case "approve"
                    status = "APPROVED: "
                    motion = " was "
                Case "complete"
                    status = "COMPLETE: "
                    motion = " was "
                Case "reject"
                    status = "CHANGES NEEDED: "
                    motion = " was "
                Case "cancel"
                    status = "CANCELLED: "
                    motion = " was "
                Case "newStep"
                    status = "STEP COMPLETED: "
                    motion = " had a "
                Case "comment"
                    status = "COMMENT ADDED: "
                    motion = " had a "
                Case "sendNotify"
                    status = "OUT FOR REVIEW: "
                    motion = " was sent "
                Case "startRejection"
                    status = "START REJECTION PROCESS: "
                    motion = " was started "
                Case "endRejection"
                    status = "End REJECTION PROCESS: "
                    motion = " has ended "
                Case "startNotification"
                    status = "START EMAIL NOTIFICATION PROCESS: "
                    motion = " was started "
                Case "endNotification"
                    status = "END EMAIL NOTIFICATION PROCESS: "
                    motion = " has ended "
                Case "startIndividualNotification"
                    status = "START INDIVIDUAL EMAIL NOTIFICATION PROCESS: "
                    motion = " was started "
                Case "endIndividualNotification"
                    status = "END INDIVIDUAL EMAIL NOTIFICATION PROCESS: "
                    motion = " has ended "
                Case "startSettingRejection"
                    status = "START SETTING REJECTION PROCESS: "
                    motion = " was started "
                Case "endSettingRejection"
                    status = "END SETTING REJECTION PROCESS: "
                    motion = " has ended "
            End Select

            subject = status & utils.OverrideNull(dr("RoundName"), "Round") & " on " & dr("DeliverableName") & " for project " & dr("ProjectNumber") & " - " & dr("ProjectName")
        End If

        Return subject
    End Function

    ''' <summary>
    ''' Returns the round row from the same procedure that getSubject uses, without checking
    ''' dal.Populated.
    ''' </summary>
    Public Shared Function getReviewRound(ByVal reviewRoundKey As Long) As DataRow
        Dim dal As New DAL()
        Dim dr As DataRow
        dal.RemoveParameters(False)
        dal.AddParameter("@ReviewRoundKey", reviewRoundKey, 0, 0)
        dr = dal.ExecuteDataRow("sptReviewRoundGet")

        Return dr
    End Function

    ''' <summary>
    ''' Maps 1 to &amp;H1; 0 and every other value map to &amp;H0.
    ''' </summary>
    Function getActiveUserFlag(ByVal value As Integer) As Integer
        Select Case value
            Case 0
                getActiveUserFlag = &H0
            Case 1
                getActiveUserFlag = &H1
            Case Else
                getActiveUserFlag = &H0
        End Select
    End Function

    ''' <summary>
    ''' Records an approval on the round named by parms("ReviewRoundKey") and runs the follow-up for
    ''' whichever MoveStatus Approve returns. Every path ends with setResponse().
    ''' </summary>
    Public Function approveRound(ByVal request As ASObject) As ASObject
        Dim sender As New DBSession
        Dim result As ApprovalProcessV2.MoveStatus
        Dim dr As DataRow
        Dim constMsg As String
        Dim notifyOn As Short


        ' If initRequest fails, the response it prepared is returned and nothing else runs.
        If Not initRequest(request, True, False) Then
            Return response
        End If

        Dim funcs As New Functions
        sender.Load("user", userKey, False)
        ' Passes 1 as the fallback to OverrideBlank for the preference; notifyOn = 1 gates the
        ' optional notifications below.
        notifyOn = utils.OverrideBlank(funcs.GetPreference(companyKey, "SendIndividualApprovedEmails"), 1, "")
        Dim app As New CommonObjects.ApprovalProcessV2App

        ' The round row is read before Approve, so dr holds the round's values from before this
        ' move.
        dr = getReviewRound(parms("ReviewRoundKey"))

        ' WithChanges defaults to 0 and is also used later to choose log wording and the
        ' notification flag.
        result = app.Approve(parms("ReviewRoundKey"), GALTEVIO.Framework.Common.ApprovalProcessV2.ActionType.Approval, utils.OverrideBlank(parms("Comments")), "",
                             userKey, userKey, sender.UserName, utils.OverrideBlank(parms("WithChanges"), 0, ""), "tReviewRound")


        ' On Complete the method returns early, so none of the branches below run for a completed
        ' round.
        If result = ApprovalProcessV2.MoveStatus.Complete Then
            constMsg = getSubject(parms("ReviewRoundKey"), "complete", app)
            'complete code
            app.NotifyNotifyUsers("tReviewRound", parms("ReviewRoundKey"), "complete", sender, "", constMsg, False, 0, 0, 0, False, 0)

            ' Applies to every LogEvent pair here: a negative ProjectKey passes 0 as the project
            ' and the negated key as the last argument. For example, -42 sends 0 and 42; a
            ' non-negative key is passed directly with 0 last.
            If utils.OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                funcs.LogEvent(companyKey, userKey, "Deliverable", utils.OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Completed", 0, constMsg, utils.OverrideBlank(dr("ProjectNumber"), ""), "", utils.OverrideBlank(dr("ProjectKey"), 0, "") * -1)
            Else
                funcs.LogEvent(companyKey, userKey, "Deliverable", utils.OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Completed", utils.OverrideBlank(dr("ProjectKey"), 0, ""), constMsg, utils.OverrideBlank(dr("ProjectNumber"), ""), "", 0)
            End If

            If Not dr Is Nothing Then
                deliverableUpdatedRTN(utils.OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), False)
            End If

            dal.RemoveParameters(False)
            ' The date is formatted yyyyMMdd with the invariant culture, so the text does not
            ' depend on server culture settings.
            dal.ExecNonQuery(CommandType.Text, "Update tReviewRound Set Status = 5, CompletedDate = '" & Today.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' Where ReviewRoundKey = " & utils.SQLKey(parms("ReviewRoundKey")), True)

            dal.RemoveParameters(False)
            ' Stores this round as the deliverable's last completed round.
            dal.ExecNonQuery(CommandType.Text, "Update tReviewDeliverable Set LastCompletedRoundKey = " & utils.SQLKey(parms("ReviewRoundKey")) & " Where ReviewDeliverableKey = " & utils.OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), True)

            utils.notificationDeliverableStatusUpdate(companyKey, userKey, utils.OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "approved", utils.OverrideBlank(parms("WithChanges"), 0, "") = 1)

            Return setResponse()
        End If

        ' Complete has already returned, so this branch covers Open, Cancel and any other status
        ' except NewStep and Rejected. All of them are logged as approvals.
        If result <> ApprovalProcessV2.MoveStatus.NewStep AndAlso result <> ApprovalProcessV2.MoveStatus.Rejected Then
            constMsg = getSubject(parms("ReviewRoundKey"), "approve", app)

            ' This notification is sent only when the preference is on. The subject built above is
            ' what gets sent.
            If notifyOn = 1 Then
                app.NotifyNotifyUsers("tReviewRound", parms("ReviewRoundKey"), "approve", sender, "", constMsg, False, result, 0, 0, False, 0)
            End If

            If utils.OverrideBlank(parms("WithChanges"), 0, "") = 1 Then
                ' Replaces the subject with fixed wording for the log only; any notification above
                ' has already gone out with the getSubject text.
                constMsg = "Round on " & dr("DeliverableName") & " for project " & dr("ProjectNumber") & " - " & dr("ProjectName") & " was (APPROVED CHANGES NEEDED)"

                If utils.OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                    funcs.LogEvent(companyKey, userKey, "Deliverable", utils.OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Approved With Changes", 0, constMsg, utils.OverrideBlank(dr("ProjectNumber"), ""), "", utils.OverrideBlank(dr("ProjectKey"), 0, "") * -1)
                Else
                    funcs.LogEvent(companyKey, userKey, "Deliverable", utils.OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Approved With Changes", utils.OverrideBlank(dr("ProjectKey"), 0, ""), constMsg, utils.OverrideBlank(dr("ProjectNumber"), ""), "", 0)
                End If
            Else
                If utils.OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                    funcs.LogEvent(companyKey, userKey, "Deliverable", utils.OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Approved", 0, constMsg, utils.OverrideBlank(dr("ProjectNumber"), ""), "", utils.OverrideBlank(dr("ProjectKey"), 0, "") * -1)
                Else
                    funcs.LogEvent(companyKey, userKey, "Deliverable", utils.OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Approved", utils.OverrideBlank(dr("ProjectKey"), 0, ""), constMsg, utils.OverrideBlank(dr("ProjectNumber"), ""), "", 0)
                End If
            End If
        End If

        If result = ApprovalProcessV2.MoveStatus.NewStep Then

            ' Step completion is always announced to notify users, whatever notifyOn is.
            constMsg = getSubject(parms("ReviewRoundKey"), "newStep", app)
            app.NotifyNotifyUsers("tReviewRound", parms("ReviewRoundKey"), "newStep", sender, "", constMsg, False, 0, 0, 0, False, 0)

            If utils.OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                funcs.LogEvent(companyKey, userKey, "Deliverable", utils.OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Step Complete", 0, constMsg, utils.OverrideBlank(dr("ProjectNumber"), ""), "", utils.OverrideBlank(dr("ProjectKey"), 0, "") * -1)
            Else
                funcs.LogEvent(companyKey, userKey, "Deliverable", utils.OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Step Complete", utils.OverrideBlank(dr("ProjectKey"), 0, ""), constMsg, utils.OverrideBlank(dr("ProjectNumber"), ""), "", 0)
            End If

            ' "send" has no case in getSubject, so this subject has no status prefix.
            constMsg = getSubject(parms("ReviewRoundKey"), "send", app)
            ' Called before updateLabel and callNotifyApprovers; the approvers for the next step
            ' are notified unconditionally.
            app.GetCurrentStep(parms("ReviewRoundKey"), "tReviewRound")
            updateLabel(dr("ReviewDeliverableKey"))

            callNotifyApprovers(app, "tReviewRound", parms("ReviewRoundKey"), "send", sender, "", constMsg, False, 0, False, 0)
        End If


        ' When the round stays open, approvers are re-notified only if the preference is on.
        If result = ApprovalProcessV2.MoveStatus.Open Then
            constMsg = getSubject(parms("ReviewRoundKey"), "send", app)
            app.GetCurrentStep(parms("ReviewRoundKey"), "tReviewRound")
            updateLabel(dr("ReviewDeliverableKey"))
            If notifyOn = 1 Then
                callNotifyApprovers(app, "tReviewRound", parms("ReviewRoundKey"), "send", sender, "", constMsg, False, 0, False, 0)
            End If
        End If

        If result = ApprovalProcessV2.MoveStatus.Cancel Then
            constMsg = getSubject(parms("ReviewRoundKey"), "cancel", app)
            app.NotifyNotifyUsers("tReviewRound", parms("ReviewRoundKey"), "newStep", sender, "", constMsg, False, 0, 0, 0, False, 0)
        End If

        ' Runs for every result that reaches here. Open and NewStep already called it above, so
        ' they call it twice.
        updateLabel(dr("ReviewDeliverableKey"))

        If result = ApprovalProcessV2.MoveStatus.Rejected Then

            ' Reads flags from app.CurrentStep as set by the earlier Approve call. Only when both
            ' EnableRouting and AllApprove are 1 is the current step marked completed through
            ' sptApprovalStepMarkCompleted.
            If app.CurrentStep("EnableRouting") = 1 And app.CurrentStep("AllApprove") = 1 Then
                dal.RemoveParameters(False)
                dal.AddParameter("@ApprovalStepKey", app.GetApprovalStepKey(parms("ReviewRoundKey"), "tReviewRound"), 0, 0)
                dal.ExecNonQuery("sptApprovalStepMarkCompleted")
            End If

            constMsg = getSubject(parms("ReviewRoundKey"), "reject", app)
            'complete code
            If notifyOn = 1 Then
                ' Uses the "complete" action with the "reject" subject. The call is skipped when
                ' notifyOn is not 1.
                app.NotifyNotifyUsers("tReviewRound", parms("ReviewRoundKey"), "complete", sender, "", constMsg, False, 0, 0, 0, False, 0)
            End If

            If utils.OverrideBlank(dr("ProjectKey"), 0, "") < 0 Then
                funcs.LogEvent(companyKey, userKey, "Deliverable", utils.OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Rejected", 0, constMsg, utils.OverrideBlank(dr("ProjectNumber"), ""), "", utils.OverrideBlank(dr("ProjectKey"), 0, "") * -1)
            Else
                funcs.LogEvent(companyKey, userKey, "Deliverable", utils.OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), "Round Rejected", utils.OverrideBlank(dr("ProjectKey"), 0, ""), constMsg, utils.OverrideBlank(dr("ProjectNumber"), ""), "", 0)
            End If

            ' Runs after the notification and log entry for the rejection.
            rejectExec()
        End If

        If Not dr Is Nothing Then
            deliverableUpdatedRTN(utils.OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), False)
            ' The status sent is "rejected" only for Rejected and "approved" otherwise. The
            ' with-changes flag can be true only when the status is "approved" and WithChanges =
            ' 1.
            Dim notificationStatus As String = If(result = ApprovalProcessV2.MoveStatus.Rejected, "rejected", "approved")
            utils.notificationDeliverableStatusUpdate(companyKey, userKey, utils.OverrideBlank(dr("ReviewDeliverableKey"), 0, ""), notificationStatus, notificationStatus = "approved" AndAlso utils.OverrideBlank(parms("WithChanges"), 0, "") = 1)
        End If

        Return setResponse()
    End Function



End Class
End Namespace
