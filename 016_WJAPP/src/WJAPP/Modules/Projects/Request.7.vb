' Submits a project request into its approval workflow and reports the outcome, in two variants
' that share the same opening steps: request initialisation, rights and preference loading, an
' access check on the request key, and an optional due-date update. sendForApproval drives an
' ApprovalProcess, notifies the current approvers and may advance one step automatically. It then
' either emails the approval and sets status 4 when the process is complete, or sends a
' confirmation and sets status 2. sendForApprovalV2 drives an ApprovalProcessV2App, builds
' subjects through getSubjectV2 and notifies approvers, notify users and the sender, or
' auto-approves when no incomplete rows remain. Both read their inputs from parms and its nested
' projectRequest object and return setResponse.
Imports WJAPP.Modules.Common
Imports System.Web
Imports WJAPP.Framework
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Framework.CommonObjects

Namespace WJAPP.Modules.Projects
Partial Public Class Request
    Inherits RemoteObjectHandler

    ''' <summary>
    ''' Expects parms to carry projectRequest (RequestDefKey, RequestKey, forApi, DueDate,
    ''' RequestName, RequestedBy) plus optional updateDueDate and sendType; missing keys fall back
    ''' to 0, False or 1 through OverrideBlank.
    ''' </summary>
    Function sendForApproval(request As ASObject) As ASObject
        ' When initRequest fails, the response it prepared is returned unchanged and nothing else
        ' runs.
        If Not initRequest(request, True, False) Then Return response
        Dim r As New Rights(userKey, companyKey, True)
        r.loadPreferences(companyKey, "")
        Dim projReq As ASObject = parms.Item("projectRequest")
        Dim defKey As Long = u.OverrideBlank(projReq.Item("RequestDefKey"), 0L, "")
        Dim requestKey As Long = u.OverrideBlank(projReq.Item("RequestKey"), 0L, "")
        Dim forApi As Boolean = u.OverrideBlank(projReq.Item("forApi"), False, "")
        ' The access check runs before any write, so a denied caller never reaches the due-date
        ' update or the workflow.
        If Not checkAccess("tRequest", requestKey, "", True, False, False, "") Then Return setResponseAccessDenied()
        If u.OverrideBlank(parms.Item("updateDueDate"), False, "") Then
            d.RemoveParameters(False)
            d.AddParameter("@RequestKey", requestKey, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@DueDate", u.DBDateValue(projReq.Item("DueDate"), False), 0, 0)
            d.ExecNonQuery("sptRequestUpdateDueDate")
        End If

        ' sendType 1 starts a new approval from the definition; any other value skips that call
        ' and is treated as a resubmission in the messages and subjects below.
        Dim sendType As Long = u.OverrideBlank(parms.Item("sendType"), 1L, "")

        Dim statusMsg As String
        Dim ap As New ApprovalProcess
        ap.ApprovalMessage = "A(n) " & projReq.Item("RequestName") & " has been sent to you for your review and approval"
        ap.NotifyMessage = "This has been sent to notify you of the following project request"
        ap.ForApi = forApi
        If sendType = 1 Then
            'Send for approval
            statusMsg = "has been sent to you for approval"
            ap.SendForApprovalFromDef("ProjectRequest", defKey, "ProjectRequest", requestKey, userKey)
        Else
            statusMsg = "has been resubmitted"
        End If

        ' Runs for both send types, after the definition-based send when sendType is 1.
        ap.ResendForApproval("ProjectRequest", requestKey)

        Dim pr As DataRow = f.GetProjectRequestRow(requestKey)

        ' The display name is RequestID, plus "_" and Subject when the subject is not blank;
        ' RequestID PR-12 with Subject Banner gives PR-12_Banner, which then replaces
        ' @@REQUESTNUMBER@@ in every custom subject.
        Dim displayName As String = u.OverrideNull(pr("RequestID"), "")
        If u.OverrideNull(pr("Subject"), "") <> "" Then
            displayName &= "_" & u.OverrideNull(pr("Subject"))
        End If
        ap.ProjDisplayName = displayName
        ap.SubjectSuffix = statusMsg
        ap.CustomEmailSubject = u.OverrideBlank(pr("SendForApprovalEmailSubject"), "").ToString().Replace("@@REQUESTNUMBER@@", displayName)

        ' With the customization enabled, the RequestedBy value from the input is passed to the
        ' notification; otherwise an empty string is passed.
        If hasCustomization("CynoDorPRSubject") Then
            ap.NotifyCurrentUsers("ProjectRequest", requestKey, Nothing, r, u.OverrideBlank(projReq.Item("RequestedBy")))
        Else
            ap.NotifyCurrentUsers("ProjectRequest", requestKey, Nothing, r, (""))
        End If

        'Auto-approve if we can
        Try
            ' When the current step's Action equals 3, SetupNextStep advances the workflow at
            ' once; any exception here is caught and discarded, so the send still completes and
            ' ProcessComplete below sees whatever state was reached.
            If Not ap.CurrentStep Is Nothing Then
                If ap.CurrentStep("Action") = 3 Then
                    ap.SetupNextStep(Nothing, r)
                End If
            End If
        Catch ex As Exception
        End Try


        Dim e As New EmailV2(companyKey, userKey)
        Dim sAddUser As String = ""

        Dim kapostUserKey As Long = 192832L
        ' The key of the user whose UserID matches the literal decides whether the requester name
        ' is appended to email subjects; it becomes 0 when no such user exists.
        kapostUserKey = u.OverrideBlank(d.ExecScalar(CommandType.Text, "SELECT UserKey FROM tUser WHERE UserID = 'kapost'"), 0L, "")

        ' Completion is checked after the possible auto-advance, so a request whose steps are all
        ' done goes straight to the approved path.
        If ap.ProcessComplete("ProjectRequest", requestKey) Then
            'Send an email only if notification email exists
            If u.ValidateEMail(pr("NotifyEmail"), "") Then
                Try
                    Dim p As New ASObject
                    Dim parms1 As New ASObject
                    parms1.Item("message") = "Your request has been reviewed and approved"
                    With e
                        ' Mail is only addressed and sent when processEmailPage returns a positive
                        ' result for the request's page.
                        If .processEmailPage(EmailV2.EmailType.PageID, requestKey, p, False, parms1) > 0 Then
                            If hasCustomization("CynoDorPRSubject") And userKey = kapostUserKey Then
                                ' Only with the customization and the matched user is "
                                ' (RequestedBy)" appended, so a subject ends like "...approved
                                ' (name)".
                                sAddUser = " (" & projReq.Item("RequestedBy") & ")"
                            End If
                            ' The stored approve subject wins when it is not blank; otherwise the
                            ' default text with the display name is used.
                            .subject = u.OverrideBlank(pr("ApproveEmailSubject"), "Your project request (" & displayName & ") has been reviewed and approved").ToString().Replace("@@REQUESTNUMBER@@", displayName) & sAddUser
                            .from = r.Email
                            .addTo(pr("NotifyEmail"), "")
                            .sendMail("", "", 0, "", 0, True, True)
                        End If
                    End With
                Catch exp As HttpException
                    ' Only HttpException is caught here and logged as an event; other exception
                    ' types from building or sending the mail propagate out of the method.
                    f.LogEvent(userKey, "Project Request", requestKey, "Error Sending Notify Email", 0, "", "", "", 0)
                End Try
            End If

            'mark as approved
            d.RemoveParameters(False)
            d.AddParameter("@RequestKey", requestKey, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@Status", 4L, 0, 0)
            d.ExecNonQuery("sptRequestUpdateStatus")
        Else
            ' The placeholder is replaced before the blank checks below, so an empty stored
            ' subject still falls back to the default submitted or resubmitted text.
            Dim sSubject As String = u.OverrideBlank(pr("ClientEmailSubject"), "").ToString().Replace("@@REQUESTNUMBER@@", displayName)
            ' A confirmation goes out only when SendConfirmation is 1 and NotifyEmail validates.
            If pr("SendConfirmation") = 1 And u.ValidateEMail(pr("NotifyEmail"), "") Then
                Try
                    Dim p As New ASObject
                    Dim msg As String
                    Dim parms1 As New ASObject
                    ' A stored ConfirmationMessage takes precedence; only the default text differs
                    ' by send type.
                    If sendType = 1 Then
                        msg = u.OverrideBlank(pr("ConfirmationMessage"), "Your project request has been submitted")
                    Else
                        msg = u.OverrideBlank(pr("ConfirmationMessage"), "Your project request has been resubmitted")
                    End If
                    parms1.Item("message") = msg
                    With e
                        If .processEmailPage(EmailV2.EmailType.PageID, requestKey, p, False, parms1) > 0 Then

                            Dim sFrom As String = u.OverrideNull(r.Pref("SystemEmail"), ("system@mailer.example"))
                            If hasCustomization("CynoDorPRSubject") And userKey = kapostUserKey Then
                                sAddUser = " (" & projReq.Item("RequestedBy") & ")"
                            End If
                            If sendType = 1 Then
                                .subject = u.OverrideBlank(sSubject, "Your project request (" & displayName & ") has been submitted") & sAddUser
                            Else
                                .subject = u.OverrideBlank(sSubject, "Your project request (" & displayName & ") has been resubmitted") & sAddUser
                            End If
                            ' The sender falls back from the user's own email to the SystemEmail
                            ' preference and then to the fixed default address.
                            .from = u.OverrideBlank(r.Email, sFrom)
                            .addTo(pr("NotifyEmail"), "")
                            .sendMail("", "", 0, "", 0, True, True)
                        End If
                    End With
                Catch exp As HttpException
                    f.LogEvent(userKey, "Project Request", requestKey, "Error Sending Notify Email", 0, "", "", "", 0)
                End Try
            End If
            d.RemoveParameters(False)
            d.AddParameter("@RequestKey", requestKey, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            ' Status 2 is written whenever the process is not complete, whether or not a
            ' confirmation was sent.
            d.AddParameter("@Status", 2L, 0, 0)
            d.ExecNonQuery("sptRequestUpdateStatus")
        End If
        pr = Nothing
        ap = Nothing
        Return setResponse()
    End Function

    ''' <summary>
    ''' Unlike sendForApproval, errors in the workflow section are caught and added to the response
    ''' instead of being thrown, and the caller receives autoApproved and, on the notification path,
    ''' requestData in data.
    ''' </summary>
    Public Function sendForApprovalV2(request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then
            Return response
        End If

        Dim r As New Rights(userKey, companyKey, True)
        r.loadPreferences(companyKey, "")

        Dim projReq As ASObject = parms.Item("projectRequest")
        Dim defKey As Long = u.OverrideBlank(projReq.Item("RequestDefKey"), 0L, "")
        Dim requestKey As Long = u.OverrideBlank(projReq.Item("RequestKey"), 0L, "")
        Dim forApi As Boolean = u.OverrideBlank(projReq.Item("forApi"), False, "")

        Dim message As String = u.OverrideBlank(parms.Item("message"), "")
        ' Only the value 1 enables the completion email in the auto-approve branch.
        Dim sendNotifyWhenSent As Integer = u.OverrideBlank(parms.Item("sendNotifyWhenSent"), 0L, "")

        Dim autoApproved As Boolean = False
        Dim subject As String
        Dim sendFrom As String = ""
        Dim projReqWorkflow As Boolean = False
        ' Stays False unless sendType is 1 and the definition-based send reports success.
        Dim sendForApprovalSuccess As Boolean

        If Not checkAccess("tRequest", requestKey, "", True, False, False, "") Then
            Return setResponseAccessDenied()
        End If

        If u.OverrideBlank(parms.Item("updateDueDate"), False, "") Then
            d.RemoveParameters(False)
            d.AddParameter("@RequestKey", requestKey, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@DueDate", u.DBDateValue(projReq.Item("DueDate"), False), 0, 0)
            d.ExecNonQuery("sptRequestUpdateDueDate")
        End If

        Dim kapostUserKey As Long = 192832L
        kapostUserKey = u.OverrideBlank(d.ExecScalar(CommandType.Text, "SELECT UserKey FROM tUser WHERE UserID = 'kapost'"), 0L, "")

        ' When set, getSubjectV2 receives the requester name as sendFrom for every subject built
        ' below.
        If hasCustomization("CynoDorPRSubject") = True And userKey = kapostUserKey Then
            projReqWorkflow = True
        End If

        Dim sendType As Long = u.OverrideBlank(parms.Item("sendType"), 1L, "")
        Dim ap As New ApprovalProcessV2App
        Try


            If sendType = 1 Then
                ' For sendType 2 this call is skipped and the existing workflow is notified again.
                sendForApprovalSuccess = ap.SendForApprovalFromDef("ProjectRequest", defKey, "ProjectRequest", requestKey, userKey)
            End If

            Dim row As DataRow = f.GetProjectRequestRow(requestKey)
            Dim requestData As New ASObject()
            ' The row is converted to requestData, which supplies the notification flags and is
            ' returned to the caller.
            requestData = u.getASObjectFromDataRow(row, False)

            If projReqWorkflow Then
                sendFrom = u.OverrideBlank(requestData("RequestedBy"))
            End If

            ' sendType 1 with a successful send, or sendType 2, take the notification path;
            ' sendType 1 with a failed send, or any other sendType such as 3, fall through to the
            ' auto-approve check.
            If (sendType = 1 And sendForApprovalSuccess) Or sendType = 2 Then

                subject = getSubjectV2(requestKey, "send", ap, projReqWorkflow, sendFrom, sendType)


                Dim actionUser As New DBSession()
                actionUser.Load("user", userKey, False)

                ' The request key string is used, falling back to the row's RequestKey only if it
                ' is blank.
                callNotifyApprovers(ap, "ProjectRequest", u.OverrideBlank(requestKey.ToString(), requestData("RequestKey")), "send", actionUser, message, subject, True, 0L, False)


                'if send notify when sent then send the notify otherwise don't send it!!!!
                subject = getSubjectV2(requestKey, "sendNotify", ap, projReqWorkflow, sendFrom, sendType)
                ' NotifyUsersWhenSentForReview defaults to 1, so notify users are told unless the
                ' flag is stored with another value.
                If u.OverrideBlank(requestData.Item("NotifyUsersWhenSentForReview"), 1L, "") = 1 Then
                    ap.NotifyNotifyUsers("ProjectRequest", requestKey, "sendNotify", actionUser, "", subject, False, 1, 0, 0, False, 0L)
                End If
                Dim sendConfirmation As Boolean = u.OverrideBlank(requestData.Item("SendConfirmation"), 0L, "")
                If u.OverrideBlank(requestData.Item("SendConfirmation"), 0L, "") = 1 And u.ValidateEMail(requestData.Item("NotifyEmail"), "") Then

                    ' The current approval step key is passed with the confirmation; a blank value
                    ' becomes 0.
                    Dim stepKey As Long = ap.GetApprovalStepKey(requestKey, "tRequest")

                    subject = getSubjectV2(requestKey, "confirmation", ap, projReqWorkflow, sendFrom, sendType)
                    Dim confirmationMessage As String = ""
                    If sendType = 1 Then
                        confirmationMessage = u.OverrideBlank(requestData.Item("ConfirmationMessage"), "Your request has been submitted")
                        ' The numeric argument passed to NotifySendor follows sendType, 1 here and
                        ' 2 for a resubmission.
                        NotifySendor(subject, requestData.Item("NotifyEmail"), requestKey, 1, u.OverrideBlank(stepKey, 0L, ""), confirmationMessage, False, "")
                    Else
                        confirmationMessage = u.OverrideBlank(requestData.Item("ConfirmationMessage"), "Your request has been resubmitted")
                        NotifySendor(subject, requestData.Item("NotifyEmail"), requestKey, 2, u.OverrideBlank(stepKey, 0L, ""), confirmationMessage, False, "")
                    End If
                End If

                data("requestData") = requestData

                f.LogEvent(companyKey, userKey, "Project Request", requestKey, "Project request Sent", 0, row("Subject") & " was (SENT) For approval On project request " & row("RequestID") & " - " & row("RequestName"), "", "", 0)
                ' Runs after the log entry, once per successful send or resend.
                requestUpdatedRTN(requestKey, False)

            Else


                ' Reads the second table of getData; auto-approval happens only when none of its
                ' rows has Completed = 0, which includes an empty table.
                Dim ds As DataSet = getData(requestKey)
                Dim dv As DataView = ds.Tables(1).DefaultView
                dv.RowFilter = "Completed = 0"
                If dv.Count = 0 Then
                    autoApproveRequestRequest(requestKey)
                    autoApproved = True
                    subject = getSubjectV2(requestKey, "complete", ap, projReqWorkflow, sendFrom, sendType)

                    If sendNotifyWhenSent = 1 And u.ValidateEMail(requestData.Item("NotifyEmail"), "") Then
                        ' Sent with a step key of 0 and an empty message, only when
                        ' sendNotifyWhenSent is 1 and NotifyEmail validates.
                        NotifySendor(subject, requestData.Item("NotifyEmail"), requestKey, 5, 0L, "", False, "")
                    End If


                Else
                    ' When incomplete rows remain, error 100 is appended and status 2 is still
                    ' written below because autoApproved stays False.
                    appendError(100, "row", "", "")
                End If
            End If

            data.Item("autoApproved") = autoApproved

            ' Skipped for auto-approved requests, so the status is only set to 2 when no
            ' auto-approval happened.
            If Not autoApproved Then
                'Set status to "Sent for review"
                d.RemoveParameters(False)
                d.AddParameter("@RequestKey", requestKey, 0, 0)
                d.AddParameter("@UserKey", userKey, 0, 0)
                d.AddParameter("@Status", 2L, 0, 0)
                d.ExecNonQuery("sptRequestUpdateStatus")
            End If

        Catch ex As Exception
            ' The stack trace is encrypted before it goes into the error text; an exception raised
            ' earlier in the Try skips the status update.
            appendError(ex.Message & vbCrLf & u.Encrypt(ex.StackTrace, True, False, False), "row", "", "")
        End Try

        Return setResponse()
    End Function

End Class
End Namespace
