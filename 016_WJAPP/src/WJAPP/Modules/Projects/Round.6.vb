Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Namespace WJAPP.Modules.Projects
Partial Public Class Round
    Inherits GALTEVIO.Framework.TransactionEntryBase
    Function skipApprover(ByVal request As ASObject) As ASObject
        Try
            If Not initRequest(request, True) Then Return response
            Dim s As New DBSession
            Dim reviewRound As ASObject = parms.Item("Data")
            Dim skipUsers As Object = parms.Item("SkipUsers")
            Dim reviewRoundKey = OverrideBlank(parms.Item("ReviewRoundKey"), 0)
            Dim func As New Functions
            s.Load("user", userKey)
            Dim notifyType As Int16 = OverrideBlank(func.GetPreference(companyKey, "SendIndividualApprovedEmails"), 1)
            Dim p_approval1 As New WJAPP.Framework.CommonObjects.ApprovalProcessV2App()
            '9/30/2013 - send skip notification instead of approved notificaiton
            'Send Skip Notifications
            Dim MessageText As String = ""
            For Each user As Object In skipUsers
                p_approval1.Approve(reviewRound.Item("EntityKey"), GALTEVIO.Framework.Common.ApprovalProcessV2.ActionType.Skip, "", "", userKey, user("AssignedUserKey"))
                If p_approval1.ApprovalMoveStatus <> Common.ApprovalProcessV2.MoveStatus.NoAction Then
                    Dim assignedUserKey = func.GetUserName(user("AssignedUserKey"))
                    Dim additionalInfo As DataRow = getReviewRound(reviewRound.Item("EntityKey"))
                    MessageText = "YOU HAVE BEEN SKIPPED: " & additionalInfo("ProjectNumber") & " - " & additionalInfo("ProjectName") & " - " & additionalInfo("DeliverableName") & " - " & additionalInfo("RoundName")
                    sendSkipNotification(user("AssignedUserKey"), reviewRoundKey, MessageText, OverrideBlank(user("ApprovalStepKey"), 0))
                    '6/10/2014 - send notification as assigned user now
                    MessageText = "Please review - " & additionalInfo("ProjectNumber") & " - " & additionalInfo("ProjectName") & " - " & additionalInfo("DeliverableName") & " - " & additionalInfo("RoundName")
                    If OverrideBlank(reviewRound.Item("EnableRouting"), 0) = 1 Then callNotifyApprovers(p_approval1, "tReviewRound", reviewRound.Item("EntityKey"), "send", s, "", MessageText, True)
                    '7/20/2016 - adding feed info
                    If OverrideBlank(additionalInfo("ProjectKey"), 0) < 0 Then
                        func.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(additionalInfo("ReviewDeliverableKey"), 0), "Round User Skipped", 0, MessageText, OverrideBlank(additionalInfo("ProjectNumber"), ""), "", OverrideBlank(additionalInfo("ProjectKey"), 0) * -1)
                    Else
                        func.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(additionalInfo("ReviewDeliverableKey"), 0), "Round User Skipped", OverrideBlank(additionalInfo("ProjectKey"), 0), MessageText, OverrideBlank(additionalInfo("ProjectNumber"), ""), "")
                    End If
                    'get the step information
                    db.RemoveParameters()
                    db.AddParameter("@ApprovalStepKey", p_approval1.CurrentStep.Item("ApprovalStepKey"))
                    Dim approvalStep As DataRow = db.ExecuteDataRow("sptApprovalStepGet")
                    If db.Populated Then
                        response.Item("completed") = OverrideBlank(approvalStep("Completed"), 0)
                    End If
                    If p_approval1.ApprovalMoveStatus = Common.ApprovalProcessV2.MoveStatus.Completed Then 'completed
                        MessageText = getSubject(additionalInfo.Item("ReviewRoundKey"), "complete", p_approval1)
                        p_approval1.NotifyNotifyUsers("tReviewRound", additionalInfo.Item("ReviewRoundKey"), "complete", s, ,MessageText)
                        '7/20/2016 - adding feed info
                        If OverrideBlank(additionalInfo("ProjectKey"), 0) < 0 Then
                            func.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(additionalInfo("ReviewDeliverableKey"), 0), "Round Completed", 0, MessageText, OverrideBlank(additionalInfo("ProjectNumber"), ""), "", OverrideBlank(additionalInfo("ProjectKey"), 0) * -1)
                        Else
                            func.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(additionalInfo("ReviewDeliverableKey"), 0), "Round Completed", OverrideBlank(additionalInfo("ProjectKey"), 0), MessageText, OverrideBlank(additionalInfo("ProjectNumber"), ""), "")
                        End If
                        db.RemoveParameters()
                        db.ExecNonQuery(CommandType.Text, "Update tReviewRound Set Status = 5, CompletedDate = '" & Today.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' Where ReviewRoundKey = " & additionalInfo("ReviewRoundKey"))
                        db.RemoveParameters()
                        db.ExecNonQuery(CommandType.Text, "Update tReviewDeliverable Set LastCompletedRoundKey = " & additionalInfo("ReviewRoundKey") & " Where ReviewDeliverableKey = " & OverrideBlank(additionalInfo("ReviewDeliverableKey"), 0))
                    End If
                Else
                    appendError("-9", "row")
                End If
            Next
            If p_approval1.ApprovalMoveStatus = Common.ApprovalProcessV2.MoveStatus.Rejected Then
                '09/27/2013
                'Add notifications when approval is complete (rejected)
                If p_approval1.CurrentStep.Item("AllApprove") = 1 Then 'when all approve, have to make sure there are no more users to approve
                    db.RemoveParameters()
                    db.AddParameter("@ApprovalStepKey", p_approval1.CurrentStep.Item("ApprovalStepKey"))
                    Dim stepUsers As DataView = db.ExecuteDataView("sptApprovalStepUserGetList")
                    If db.Populated Then
                        stepUsers.RowFilter = "CompletedUser = 0"
                        If stepUsers.Count = 0 Then
                            If notifyType = 1 Then
                                MessageText = getSubject(parms.Item("ReviewRoundKey"), "complete", p_approval1)
                                p_approval1.NotifyNotifyUsers("tReviewRound", parms.Item("ReviewRoundKey"), "complete", s, ,MessageText)
                            End If
                            rejectExec()
                        End If
                    End If
                Else
                    If notifyType = 1 Then
                        MessageText = getSubject(parms.Item("ReviewRoundKey"), "complete", p_approval1)
                        p_approval1.NotifyNotifyUsers("tReviewRound", parms.Item("ReviewRoundKey"), "complete", s, ,MessageText)
                    End If
                    rejectExec()
                End If
                data.add("rejected", 1)
            Else
                Dim steps As Array = getRoundStepsData(reviewRoundKey)
                data.add("steps", steps)
            End If
            Return setResponse()
        Catch x As Exception
            appendError(x.Message, "row")
        End Try
        Return setResponse()
    End Function


    Public Function invokeApprovalProcess(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        Try
            Dim reviewround As ASObject = parms.Item("round")
            Dim notifyType As Integer = OverrideBlank(parms.Item("sendNotifyWhenSent"), 0)
            Dim ApprovalProcess As New WJAPP.Framework.CommonObjects.ApprovalProcessV2App
            Dim keys = OverrideBlank(parms.Item("keys"), CStr(reviewround.Item("ReviewRoundKey"))).Split(",")
            Dim message As String
            Dim func As New Functions
            For Each k In keys
                If Not checkAccess("tReviewRound", OverrideBlank(k, 0)) Then Return setResponseAccessDenied()
            Next
            If Not checkAccess("tReviewRound", OverrideBlank(reviewround.Item("ReviewRoundKey"), 0)) Then Return setResponseAccessDenied()
            For Each k In keys
                ApprovalProcess.initProcess("tReviewRound", OverrideBlank(k, 0), userKey)
            Next
            db.RemoveParameters()
            db.AddParameter("@Files", OverrideBlank(parms.Item("ext")))
            db.ExecNonQuery(CommandType.Text, "Update tReviewRound Set Platinum = 1, Status = 2, Files = @Files, DateSent = '" & Now.ToUniversalTime & "' Where ReviewRoundKey in (" & KeyList(OverrideBlank(parms.Item("keys"), CStr(reviewround.Item("ReviewRoundKey")))) & ")")
            Dim s As New DBSession
            s.Load("user", userKey)

            callNotifyApprovers(ApprovalProcess, "tReviewRound", OverrideBlank(parms.Item("keys"), CStr(reviewround.Item("ReviewRoundKey"))), "send", s, parms.item("message"), parms.item("subject"), True)
            If notifyType = 1 Then
                message = getSubject(reviewround.Item("ReviewRoundKey"), "sendNotify", ApprovalProcess)
                ApprovalProcess.NotifyNotifyUsers("tReviewRound", reviewround.Item("ReviewRoundKey"), "sendNotify", s, "", message, False, 1)
            End If
            db.RemoveParameters()
            db.AddParameter("@ReviewRoundKey", reviewround.Item("ReviewRoundKey"))
            Dim roundName As DataRow = db.ExecuteDataRow("sptReviewRoundGet")
            '7/20/2016 - adding feed info
            If OverrideBlank(reviewround.Item("ProjectKey"), 0) < 0 Then
                func.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(reviewround.Item("ReviewDeliverableKey"), 0), "Round Sent", 0, roundName("RoundName") & " was (SENT) for " & roundName("DeliverableName") & " on campaign " & roundName("CampaignFormattedName"), OverrideBlank(reviewround.Item("ProjectNumber"), ""), "", OverrideBlank(reviewround.Item("ProjectKey"), 0) * -1)
            Else
                func.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(reviewround.Item("ReviewDeliverableKey"), 0), "Round Sent", OverrideBlank(reviewround.Item("ProjectKey"), 0), roundName("RoundName") & " was (SENT) for " & roundName("DeliverableName") & " on Project " & roundName("ProjectFormattedName"), OverrideBlank(reviewround.Item("ProjectNumber"), ""), "")
            End If
            '12/13/2010 - Add code for those rounds that don't have anyone assigned to them.
            db.RemoveParameters()
            db.AddParameter("ReviewRoundKey", reviewround.Item("ReviewRoundKey"))
            Dim stepUsers As DataTable = db.ExecuteDataTable("sptApprovalStepCheckUsers")
            If db.ReturnValue < 1 Then
                '09/27/2013
                'Add notifications when approval is complete (approved)
                message = getSubject(parms.Item("round").Item("ReviewRoundKey"), "complete", ApprovalProcess)
                ApprovalProcess.NotifyNotifyUsers("tReviewRound", parms.Item("round").Item("ReviewRoundKey"), "complete", s, ,message)
                '7/20/2016 - adding feed info
                If OverrideBlank(parms.Item("round").Item("ProjectKey"), 0) < 0 Then
                    func.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(parms.Item("round").Item("ReviewDeliverableKey"), 0), "Round Completed", 0, message, OverrideBlank(parms.Item("round").Item("ProjectNumber"), ""), "", OverrideBlank(parms.Item("round").Item("ProjectKey"), 0) * -1)
                Else
                    func.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(parms.Item("round").Item("ReviewDeliverableKey"), 0), "Round Completed", OverrideBlank(parms.Item("round").Item("ProjectKey"), 0), message, OverrideBlank(parms.Item("round").Item("ProjectNumber"), ""), "")
                End If

                '9/16/2013 - update round to completed since there are no users for the round
                db.RemoveParameters()
                db.ExecNonQuery(CommandType.Text, "Update tReviewRound Set Status = 5, CompletedDate = '" & Today.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' Where ReviewRoundKey = " & SQLKey(parms.Item("round").Item("ReviewRoundKey")))
                '12/11/2019 - update the deliverable with the new last completed round
                db.RemoveParameters()
                db.ExecNonQuery(CommandType.Text, "Update tReviewDeliverable Set LastCompletedRoundKey = " & SQLKey(parms.Item("round").Item("ReviewRoundKey")) & " Where ReviewDeliverableKey = " & OverrideBlank(parms.Item("round").Item("ReviewDeliverableKey"), 0))
            End If
            '12/11/2018 - updating the last updated date
            If reviewround IsNot Nothing Then deliverableUpdatedRTN(OverrideBlank(reviewround.Item("ReviewDeliverableKey"), 0), False)
        Catch x As Exception
            appendError(x.Message & vbCrLf & Encrypt(x.StackTrace), "row")
        End Try
        Return setResponse()
    End Function
    Function sendNotifications(ByVal request As ASObject) As ASObject
        Try
            If Not initRequest(request, True) Then Return response
            Dim s As New DBSession
            Dim reviewRound As ASObject = parms.Item("Data")
            Dim notifyUsers As Object = parms.Item("NotificationUsers")
            Dim func As New Functions
            s.Load("user", userKey)
            Dim p_approval As New WJAPP.Framework.CommonObjects.ApprovalProcessV2App()
            Dim MessageText As String
            For Each user As Object In notifyUsers
                MessageText = ""
                Dim additionalInfo As DataRow = getReviewRound(reviewRound.Item("EntityKey"))
                MessageText = "Round on " & additionalInfo("DeliverableName") + " for project " & additionalInfo("ProjectNumber") & " - " & additionalInfo("ProjectName")
                '6/10/2014 send notification as assigned user now
                callNotifyApprovers(p_approval, "tReviewRound", reviewRound.Item("EntityKey"), "send", s, "", MessageText, True)

                'get the step information
                db.RemoveParameters()
                db.AddParameter("@ApprovalStepKey", p_approval.CurrentStep.Item("ApprovalStepKey"))
                Dim approvalStep As DataRow = db.ExecuteDataRow("sptApprovalStepGet")
                If db.Populated Then
                    response.Item("completed") = OverrideBlank(approvalStep("Completed"), 0)
                End If

            Next
            Return setResponse()
        Catch x As Exception
            appendError(x.Message, "row")
        End Try
        Return setResponse()
    End Function
    Sub callNotifyApprovers(ByRef approval As GALTEVIO.Framework.Common.ApprovalProcessV2, ByVal entity As String, ByVal entityKeys As String, ByVal messageType As String, ByVal s As DBSession,
                            Optional ByVal message As String = "", Optional ByVal subject As String = "", Optional ByVal fromRoot As Boolean = False, Optional ByVal sendToUserKey As Long = 0,
                            Optional ByVal isReplyComment As Boolean = False, Optional ByVal reviewCommentKey As Long = 0)
        Dim rtn As Integer = approval.NotifyApprovers(entity, entityKeys, messageType, s, message, subject, fromRoot, sendToUserKey, reviewCommentKey)
        If rtn = 1 Then
            'no steps moved to and therefore no notification sent, need to notify the reviewers that they are missing a step
            appendWarning("There are no approvers on the next step.  Please add at least 1 approver before continuing")
        End If
    End Sub
End Class
End Namespace
