' Handles two remote calls that maintain a project request's approval workflow. updateStep either
' inserts or updates one approval step through stored procedures and returns the step key.
' updateApproval records an approve or reject decision from the assigned approver or that
' approver's backup. It then hands the decision to ApprovalProcess, logs an event, notifies the
' requester by email and sets the request status. Each call first runs initRequest and returns its
' response if that fails, and only then reads the shared parms, dal, userKey and companyKey
' members. Access checks run before any write.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports System.Web
Imports GALTEVIO.Framework.Utilities.Common
Imports WJAPP.Modules.Common
Imports GALTEVIO.Framework.Utilities

Namespace WJAPP.Modules.Projects

Partial Public Class Request
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation


    ''' <summary>
    ''' The Data object's ApprovalStepKey picks the path: below 1 (for example 0 for a new step)
    ''' inserts through sptApprovalStepInsert, and 1 or more updates through sptApprovalStepUpdate;
    ''' either way the key goes back to the client as approvalStepKey.
    ''' </summary>
    Public Function updateStep(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request) Then Return response

        ' Client and vendor logins are refused before any parameter is read.
        If isClientVendorLogin Then Return setResponseAccessDenied()


        Dim _step As New Fluorine.ASObject
        _step = CType(parms("Data"), Fluorine.ASObject)
        ' A blank EntityKey becomes 0 for the access check, the same default later bound as
        ' @EntityKey.
        If Not checkAccess("tRequest", OverrideBlank(_step("EntityKey"), 0, "")) Then Return setResponseAccessDenied()
        ' For an existing step, the caller must also reach the request that owns that step, so an
        ' accessible EntityKey cannot be paired with another request's step key.
        If _step("ApprovalStepKey") >= 1 AndAlso Not stepInAccessibleRequest(_step("ApprovalStepKey")) Then Return setResponseAccessDenied()

        If _step("ApprovalStepKey") < 1 Then
            'insert
            dal.RemoveParameters(False)
            dal.AddParameter("@CompanyKey", SqlDbType.Int, 16, DBValue(companyKey))
            ' Steps are always stored under the fixed entity name "ProjectRequest".
            dal.AddParameter("@Entity", SqlDbType.VarChar, 50, "ProjectRequest")
            dal.AddParameter("@EntityKey", SqlDbType.Int, 16, OverrideBlank(_step("EntityKey"), 0, ""))
            dal.AddParameter("@Subject", OverrideBlank(_step("Subject")))
            dal.AddParameter("@Action", SqlDbType.SmallInt, 16, OverrideBlank(_step("Action"), 0, ""))
            dal.AddParameter("@Instructions", OverrideBlank(_step("Instructions")))
            dal.AddParameter("@EnableRouting", SqlDbType.TinyInt, 16, OverrideBlank(_step("EnableRouting"), 0, ""))
            dal.AddParameter("@AllApprove", SqlDbType.TinyInt, 16, OverrideBlank(_step("AllApprove"), 0, ""))
            dal.AddParameter("@DaysToApprove", SqlDbType.Int, 16, OverrideBlank(_step("DaysToApprove"), 0, ""))
            dal.AddParameter("@Internal", SqlDbType.Int, 16, OverrideBlank(_step("Internal"), 0, ""))
            dal.AddParameter("@Pause", SqlDbType.TinyInt, 16, OverrideBlank(_step("Pause"), 0, ""))
            dal.AddParameter("@LoginRequired", SqlDbType.TinyInt, 16, OverrideBlank(_step("LoginRequired"), 0, ""))
            dal.AddParameter("@SendReminder", SqlDbType.TinyInt, 16, OverrideBlank(_step("SendReminder"), 0, ""))
            dal.AddParameter("@DueDate", SqlDbType.DateTime, DBValue(_step("DueDate")))
            ' On insert, blank reminder and time zone settings default to 0, while the update
            ' branch passes these three through DBValue instead.
            dal.AddParameter("@ReminderType", SqlDbType.TinyInt, OverrideBlank(_step("ReminderType"), 0, ""))
            dal.AddParameter("@ReminderInterval", SqlDbType.Int, OverrideBlank(_step("ReminderInterval"), 0, ""))
            dal.AddParameter("@TimeZoneIndex", SqlDbType.Int, OverrideBlank(_step("TimeZoneIndex"), 0, ""))
            ' Output parameter that receives the identity of the newly inserted step, read back
            ' after execution.
            dal.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
            dal.ExecNonQuery("sptApprovalStepInsert")

            ' Only a return value of -1 adds an error ("-1" on "row"); other negative results add
            ' none and the method still returns a response.
            If dal.ReturnValue < 0 Then
                If dal.ReturnValue = -1 Then appendError("-1", "row")
            End If
            ' The new key replaces the client's value in _step; a blank output becomes 0, so the
            ' client then receives approvalStepKey 0.
            _step("ApprovalStepKey") = OverrideBlank(dal.GetParameterValue("@oIdentity"), 0, "")

        Else
            dal.RemoveParameters(False)
            ' Update is keyed by the existing step key and the caller's company.
            dal.AddParameter("@ApprovalStepKey", SqlDbType.Int, 16, DBValue(_step("ApprovalStepKey")))
            dal.AddParameter("@CompanyKey", SqlDbType.Int, 16, DBValue(companyKey))
            dal.AddParameter("@Entity", SqlDbType.VarChar, 50, "ProjectRequest")
            dal.AddParameter("@EntityKey", SqlDbType.Int, 16, OverrideBlank(_step("EntityKey"), 0, ""))
            dal.AddParameter("@Subject", OverrideBlank(_step("Subject")))
            dal.AddParameter("@Action", SqlDbType.SmallInt, 16, OverrideBlank(_step("Action"), 0, ""))
            dal.AddParameter("@Instructions", OverrideBlank(_step("Instructions")))
            dal.AddParameter("@EnableRouting", SqlDbType.TinyInt, 16, OverrideBlank(_step("EnableRouting"), 0, ""))
            dal.AddParameter("@AllApprove", SqlDbType.TinyInt, 16, OverrideBlank(_step("AllApprove"), 0, ""))
            dal.AddParameter("@DaysToApprove", SqlDbType.Int, 16, OverrideBlank(_step("DaysToApprove"), 0, ""))
            dal.AddParameter("@Internal", SqlDbType.Int, 16, OverrideBlank(_step("Internal"), 0, ""))
            dal.AddParameter("@Pause", SqlDbType.TinyInt, 16, OverrideBlank(_step("Pause"), 0, ""))
            dal.AddParameter("@LoginRequired", SqlDbType.TinyInt, 16, OverrideBlank(_step("LoginRequired"), 0, ""))
            dal.AddParameter("@SendReminder", SqlDbType.TinyInt, 16, OverrideBlank(_step("SendReminder"), 0, ""))
            dal.AddParameter("@DueDate", SqlDbType.DateTime, DBValue(_step("DueDate")))
            dal.AddParameter("@ReminderType", SqlDbType.TinyInt, 16, DBValue(_step("ReminderType")))
            dal.AddParameter("@ReminderInterval", SqlDbType.Int, 16, DBValue(_step("ReminderInterval")))
            dal.AddParameter("@TimeZoneIndex", SqlDbType.Int, 16, DBValue(_step("TimeZoneIndex")))
            dal.ExecNonQuery("sptApprovalStepUpdate")
            If dal.ReturnValue < 0 Then
                ' A -1 result on update is reported with code "-3", distinct from the insert
                ' failure code.
                If dal.ReturnValue = -1 Then appendError("-3", "row")
            End If
        End If
        ' On update this is the key the client sent, unchanged.
        data.Add("approvalStepKey", _step("ApprovalStepKey"))
        Return setResponse()

    End Function

#Region "Approval Process"
    ''' <summary>
    ''' Reads requestKey, assignedUserKey, action, comments and requestRejectReasonKey from parms;
    ''' action 1 approves and every other value, including 0 when blank, is handled as a rejection.
    ''' </summary>
    Public Function updateApproval(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
        If Not initRequest(request) Then Return response
        Dim loginUserKey As Long = userKey
        Dim requestKey As Long = OverrideBlank(parms("requestKey"), 0, "")
        Dim assignedUserKey As Long = OverrideBlank(parms("assignedUserKey"), 0, "")
        Dim isBackupApprover As Boolean = False
        ' Any caller other than the assigned user is treated as a backup approver; for example,
        ' with assignedUserKey 12 and userKey 30, the check below allows the call only if user
        ' 12's BackupApprover is 30.
        If assignedUserKey <> userKey Then
            'set true only if current user is not the assigned user
            isBackupApprover = True
        End If

        If Not checkAccess("tRequest", requestKey) Then Return setResponseAccessDenied()
        If isBackupApprover AndAlso OverrideNull(getASObjectFromDataRow(f.GetUserRow(assignedUserKey)).Item("BackupApprover"), 0) <> userKey Then Return setResponseAccessDenied()

        Dim options As New GALTEVIO.Framework.CFManager

        Dim aprc As New WJAPP.Modules.Common.ApprovalProcess
        ' Message texts used by ApprovalProcess for approval and notify mails.
        aprc.ApprovalMessage = "You have been sent this project request to review and approve"
        aprc.NotifyMessage = "You have been sent this message to notify you of a project request."

        Dim s As String
        Dim action As Long = OverrideBlank(parms("action"), 0, "")
        Dim remark As String = OverrideBlank(parms("comments"), "")
        Dim reasonKey As Long = OverrideBlank(parms("requestRejectReasonKey"), 0, "")
        Dim reason As String = ""
        ' The reason name is looked up only for a positive key; a missing row leaves reason empty,
        ' which drops "Reason:" from the log and emails.
        If reasonKey > 0 Then
            dal.RemoveParameters(False)
            reason = OverrideNull(dal.ExecScalar(CommandType.Text, "select ReasonName from tRequestRejectReason (nolock) where RequestRejectReasonKey = " & reasonKey), "")
        End If

        ' Approval key for this request, passed to aprc.Approve.
        Dim approval_key As Long = GetApprovalData(requestKey)
        Dim r As DataRow = Nothing

        ' The caller's rights and preferences are loaded; its Email becomes the sender address of
        ' the notification emails.
        Dim rightsObj As GALTEVIO.Framework.Rights = New GALTEVIO.Framework.Rights(userKey, companyKey, True)
        rightsObj.loadPreferences(companyKey, "")
        r = GetProjectRequestRow(requestKey)
        Dim o As New Fluorine.ASObject
        Dim oAssignedUserDetails As New Fluorine.ASObject
        ' A backup approver's remark gets a line naming who acted, and this extended remark is
        ' what Approve, the event log and the emails receive.
        If isBackupApprover Then
            'current user is backup approver..then handle it..
            If action = 1 Then
                remark = remark & vbLf & "Approved by " & GetUserName(userKey) & " as backup approver"
            Else
                remark = remark & vbLf & "Declined by " & GetUserName(userKey) & " as backup approver"
            End If
        Else
            ' For the assigned user, the user's own backup approver is fetched so that person is
            ' also addressed on the requester email.
            o = getASObjectFromDataRow(GetUserRow(userKey))
            ' With no backup set, oAssignedUserDetails stays an empty object, so its blank Email
            ' fails ValidateEMail and is never added.
            If OverrideNull(o("BackupApprover"), 0) > 0 Then
                oAssignedUserDetails = getASObjectFromDataRow(GetUserRow(o("BackupApprover")))
            End If
        End If
        options.DAL = dal
        ' Display name is RequestID plus "_" and Subject when Subject is non-empty, e.g. "PR-7"
        ' and "Chairs" give "PR-7_Chairs"; it replaces @@REQUESTNUMBER@@ in every subject.
        s = OverrideNull(r.Item("RequestID"), "")
        If OverrideNull(r.Item("Subject"), "") <> "" Then
            s = s & "_" & OverrideNull(r.Item("Subject"))
        End If
        aprc.Comments = remark
        aprc.ProjDisplayName = s
        aprc.SubjectSuffix = " for your review and approval"
        aprc.SubjectNotifySuffix = "has been reviewed and approved"
        aprc.CustomEmailSubject = OverrideBlank(r.Item("SendForApprovalEmailSubject"), "").ToString.Replace("@@REQUESTNUMBER@@", s)
        Dim userSession As New GALTEVIO.Framework.DBSession()
        userSession.Load("user", userKey)
        ' Records the decision against the approval process using the caller's loaded session and
        ' rights.
        aprc.Approve(approval_key, assignedUserKey, action, remark, "Project Request", userSession, rightsObj)
        Dim logMessage As String = ""
        ' Log text varies by decision, by backup status, and by whether reason and comment are
        ' non-empty; only the non-empty parts are appended.
        If action = 1 Then
            'approved..
            If isBackupApprover Then
                If remark.Length > 0 Then
                    logMessage = "This project request was approved by backup approver " & GetUserName(userKey) & ". Comment: " & remark & ""
                Else
                    logMessage = "This project request was approved by backup approver " & GetUserName(userKey) & "."
                End If

                LogEvent(companyKey, userKey, "Project Request", requestKey, "Approved", , logMessage, s)
            Else
                If remark.Length > 0 Then
                    logMessage = "This project request was approved. Comment: " & remark & ""
                Else
                    logMessage = "This project request was approved."
                End If

                LogEvent(companyKey, userKey, "Project Request", requestKey, "Approved", , logMessage, s)
            End If
        Else
            'rejected..
            If isBackupApprover Then
                If reason.Length > 0 Then
                    If remark.Length > 0 Then
                        logMessage = "This project request was rejected by backup approver " & GetUserName(userKey) & ". Reason: " & reason & ". Comment: " & remark
                    Else
                        logMessage = "This project request was rejected by backup approver " & GetUserName(userKey) & ". Reason: " & reason & "."
                    End If
                Else
                    If remark.Length > 0 Then
                        logMessage = "This project request was rejected by backup approver " & GetUserName(userKey) & ". Comment: " & remark
                    Else
                        logMessage = "This project request was rejected by backup approver " & GetUserName(userKey) & "."
                    End If
                End If

                LogEvent(companyKey, userKey, "Project Request", requestKey, "Rejected", , logMessage, s)
            Else
                If reason.Length > 0 Then
                    If remark.Length > 0 Then
                        logMessage = "This project request was rejected. " & "Reason: " & reason & ". Comment: " & remark
                    Else
                        logMessage = "This project request was rejected. " & "Reason: " & reason & "."
                    End If
                Else
                    If remark.Length > 0 Then
                        logMessage = "This project request was rejected. Comment: " & remark
                    Else
                        logMessage = "This project request was rejected."
                    End If
                End If

                LogEvent(companyKey, userKey, "Project Request", requestKey, "Rejected", , logMessage, s)
            End If
        End If
        ' The request-updated call and the status notification run for both decisions; the
        ' notification says "approved" only for action 1.
        requestUpdatedRTN(requestKey, False)
        notificationApprovalStatusUpdate(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.ProjectRequest, requestKey, If(action = 1, "approved", "rejected"))
        ' Requester emails, and also the status updates below, are nested in this check, so a
        ' request without a valid NotifyEmail gets neither here.
        If ValidateEMail(r.Item("NotifyEmail")) Then
            'send email notification to requester about the reviewed or rejected request.
            If action = 1 Then
                ' On approval, the email and status 4 are applied only when ProcessComplete
                ' reports the ProjectRequest process finished; otherwise nothing further happens.
                If aprc.ProcessComplete("ProjectRequest", requestKey) Then
                    Try
                        Dim EmailObj As New GALTEVIO.Framework.EmailV2(companyKey, userKey)
                        Dim cd As New Fluorine.ASObject
                        cd("message") = "Your request has been reviewed and approved.<br> Comments: " & remark

                        With EmailObj
                            ' A result of 0 or less from processEmailPage skips addressing and
                            ' sending; on this approval path no error is added, unlike the
                            ' rejection path.
                            If .processEmailPage(GALTEVIO.Framework.EmailV2.EmailType.ProjectRequestApplicationForm, requestKey, Nothing, , cd) > 0 Then
                                .addTo(r.Item("NotifyEmail"))
                                ' The caller's backup approver is copied only when the caller is
                                ' the assigned approver, never when a backup acted.
                                If Not isBackupApprover And ValidateEMail(OverrideBlank(oAssignedUserDetails("Email"))) Then
                                    .addTo(oAssignedUserDetails("Email"))
                                End If
                                ' A blank stored subject falls back to the default text; either
                                ' way the request number placeholder is replaced.
                                .subject = OverrideBlank(r.Item("ApproveEmailSubject"), "Your project request (" & s & ") has been reviewed and approved").ToString.Replace("@@REQUESTNUMBER@@", s)
                                .from = OverrideBlank(rightsObj.Email)
                                .sendMail(, , , , , True)
                            End If
                        End With
                    Catch ex As HttpException
                        LogEvent(userKey, "Project Request", requestKey, "Error Sending Notify Email")
                    End Try
                    dal.RemoveParameters(False)
                    dal.AddParameter("@RequestKey", requestKey)
                    dal.AddParameter("@UserKey", userKey)
                    ' Status 4 is written after a completed approval.
                    dal.AddParameter("@Status", 4L)
                    dal.ExecNonQuery("sptRequestUpdateStatus")
                End If
            Else
                Dim sRejectComments As String = ""
                If reason.Length > 0 Then
                    ' With reason "Budget" and remark "Too high" the message is "Reason: Budget",
                    ' a newline, then "<br>Comments: Too high"; without a reason it is just
                    ' "Comments: Too high".
                    sRejectComments &= "Reason: " & reason & Environment.NewLine & "<br>Comments: " & remark
                Else
                    sRejectComments = "Comments: " & remark
                End If
                Try
                    Dim EmailObj As New GALTEVIO.Framework.EmailV2(companyKey, userKey)
                    Dim cc As New Fluorine.ASObject
                    Dim cd As New Fluorine.ASObject
                    cd("message") = sRejectComments
                    With EmailObj
                        If .processEmailPage(GALTEVIO.Framework.EmailV2.EmailType.ProjectRequestApplicationForm, requestKey, cc, , cd) > 0 Then
                            .addTo(r.Item("NotifyEmail"))
                            If Not isBackupApprover And ValidateEMail(OverrideBlank(oAssignedUserDetails("Email"))) Then
                                .addTo(oAssignedUserDetails("Email"))
                            End If
                            .subject = OverrideBlank(r.Item("RejectEmailSubject"), "Your project request (" & s & ") has been declined").ToString.Replace("@@REQUESTNUMBER@@", s)
                            .from = OverrideBlank(rightsObj.Email)
                            .sendMail(, , , , , True)
                        Else
                            ' Email creation failure is reported as an error, but the rejection
                            ' status below is still written.
                            ErrorAdd("The request rejected, but there was a problem creating the email to notify the requester")
                        End If
                    End With
                Catch ex As HttpException
                    LogEvent(userKey, "Project Request", requestKey, "Error Sending Notify Email")
                End Try
                dal.RemoveParameters(False)
                dal.AddParameter("@RequestKey", requestKey)
                dal.AddParameter("@UserKey", userKey)
                ' Rejection sets status 3 and stores the chosen reject reason key.
                dal.AddParameter("@Status", 3L)
                dal.AddParameter("@RequestRejectReasonKey", DBValue(reasonKey, 0))
                dal.ExecNonQuery("sptRequestUpdateStatus")
            End If
        End If

        ' Local references are released before the response is built.
        r = Nothing
        options = Nothing
        aprc = Nothing
        Return setResponse()
    End Function

#End Region

End Class
End Namespace
