' Handles project requests for a remote client: resending a request for approval, cancelling it,
' saving it from external data and then sending it for approval, and checking import rows. Each
' public entry point calls initRequest first and returns the prepared response if that fails; the
' methods then use the shared parms, userKey, companyKey, data and response. Status changes go
' through sptRequestUpdateStatus with values from RequestStatus. Errors are collected with
' appendError, and setResponse returns the result.
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Framework.CommonObjects

Namespace WJAPP.Modules.Projects

    Partial Public Class Request
        Inherits GALTEVIO.Framework.RemoteObjectHandler
        Implements GALTEVIO.Framework.IValidation
#Region "GlobalVariables"

#End Region
#Region "Enumerations"
        Public Enum RequestStatus
            NotSentForApproval = 0
            Cancelled = 1
            SentForApproval = 2
            Rejected = 3
            Approved = 4
        End Enum

#End Region

        ''' <summary>
        ''' Resends a request. If initProcess returns True, it notifies approvers, notify users and
        ''' the sender, logs the event and sets the status to SentForApproval. Otherwise it checks
        ''' whether any rows are still incomplete, and either auto-approves the request or records
        ''' error 100.
        ''' </summary>
        Public Function resendForApprovalV2(ByVal request As ASObject) As ASObject
            If initRequest(request, True) = False Then Return response

            Dim rights As New GALTEVIO.Framework.Rights(userKey, companyKey)
            rights.loadPreferences(companyKey)

            Dim r_projReq As ASObject = parms("projectRequest")
            Dim requestDefKey As Long = u.OverrideBlank(r_projReq("RequestDefKey"), 0, "")
            Dim requestKey As Long = u.OverrideBlank(r_projReq("RequestKey"), 0, "")
            Dim forApi As Boolean = u.OverrideBlank(r_projReq("forApi"), False)
            Dim msg As String = u.OverrideBlank(parms("message"), "")
            Dim sendNotify As Integer = u.OverrideBlank(parms("sendNotifyWhenSent"), 0, "")
            Dim c_subject As String
            Dim requestID As String = ""
            Dim forCynoDor As Boolean = False

            ' The access check runs before any write, so a denied caller never reaches the due
            ' date update.
            If checkAccess("tRequest", requestKey) = False Then Return setResponseAccessDenied()

            ' The due date is written before the try block and before the approval process starts,
            ' so it stays changed even if a later step fails.
            If u.OverrideBlank(parms("updateDueDate"), False) Then
                d.RemoveParameters()
                d.AddParameter("@RequestKey", requestKey)
                d.AddParameter("@UserKey", userKey)
                d.AddParameter("@DueDate", u.DBDateValue(r_projReq("DueDate")))
                d.ExecNonQuery("sptRequestUpdateDueDate")
            End If

            Dim reqSubject As String = ""
            Dim MassiveMutualKey As Long = 192832
            ' The key found by this fixed user ID query replaces the starting value, so forCynoDor
            ' depends only on the query result.
            MassiveMutualKey = u.OverrideBlank(d.ExecScalar(CommandType.Text, "SELECT UserKey FROM tUser WHERE UserID = 'fenvotra'"), 0, "")
            ' forCynoDor needs both the customization and a matching user. And evaluates both
            ' sides, so hasCustomization is always called.
            If hasCustomization("CynoDorPRSubject") And userKey = MassiveMutualKey Then
                forCynoDor = True
            End If

            ' The row is loaded before the Try, so an exception here is not caught by the handler
            ' below.
            Dim rRow As DataRow = f.GetProjectRequestRow(requestKey)
            Dim requestData As New ASObject
            requestData = u.getASObjectFromDataRow(rRow)
            Try
                Dim apInit As New ApprovalProcessV2App
                ' The Boolean from initProcess picks the branch: True goes to the notify path, and
                ' False goes to the completion check on the data from getData.
                Dim initAp As Boolean = apInit.initProcess("ProjectRequest", CStr(u.OverrideBlank(requestKey, 0, "")), userKey)
                Dim dbUser As New GALTEVIO.Framework.DBSession
                dbUser.Load("user", userKey)
                If initAp = True Then 'Start Process

                    ' getSubjectV2 is called again with "sendNotify", "confirmation" or
                    ' "complete", so each audience gets its own subject from the same apInit
                    ' instance.
                    c_subject = getSubjectV2(requestKey, "send", apInit, forCynoDor, reqSubject, RequestStatus.SentForApproval)
                    callNotifyApprovers(apInit, "ProjectRequest", u.OverrideBlank(requestKey.ToString(), requestData("RequestKey")), "send", dbUser, msg, c_subject, True, 0, False)
                    'reset subject
                    c_subject = getSubjectV2(requestKey, "sendNotify", apInit, forCynoDor, reqSubject, RequestStatus.SentForApproval)
                    ' Notify users are emailed only when the row's NotifyUsersWhenSentForReview
                    ' setting compares equal to 1.
                    If u.OverrideBlank(requestData("NotifyUsersWhenSentForReview"), 1, "") = 1 Then
                        apInit.NotifyNotifyUsers("ProjectRequest", requestKey, "sendNotify", dbUser, "", c_subject, False, 1, 0, 0, False, 0)
                    End If

                    ' A confirmation needs both SendConfirmation = 1 and a NotifyEmail that passes
                    ' validation.
                    If u.OverrideBlank(requestData("SendConfirmation"), 0, "") = 1 And u.ValidateEMail(requestData("NotifyEmail"), "") = True Then
                        ' The current approval step key is passed to NotifySendor with the
                        ' confirmation.
                        Dim stepKey As Long = apInit.GetApprovalStepKey(requestKey, "tRequest")
                        c_subject = getSubjectV2(requestKey, "confirmation", apInit, forCynoDor, reqSubject, 0)
                        Dim msgConfirmation = "" : msgConfirmation = u.OverrideBlank(requestData("ConfirmationMessage"), "Your request has been resubmitted")
                        NotifySendor(c_subject, CStr(requestData("NotifyEmail")), requestKey, RequestStatus.SentForApproval, u.OverrideBlank(stepKey, 0), msgConfirmation, False)
                    End If


                    data("requestData") = requestData
                    'logging
                    f.LogEvent(companyKey, userKey, "Project Request", requestKey, "Project request Resent", 0, rRow("Subject") & " was (RESENT) For approval On project request " & rRow("RequestID") & " - " & rRow("RequestName"))
                    ' The status is written only in this branch, after notifications and logging.
                    ' The auto-approve branch leaves it to autoApproveRequestRequest.
                    requestUpdatedRTN(requestKey)
                    d.RemoveParameters()
                    d.AddParameter("@RequestKey", requestKey)
                    d.AddParameter("@UserKey", userKey)
                    d.AddParameter("@Status", RequestStatus.SentForApproval)
                    d.ExecNonQuery("sptRequestUpdateStatus")
                Else
                    ' Table index 1 must have a Completed column. For example, three rows that all
                    ' have Completed = 1 leave dv.Count at 0, so the request is auto-approved.
                    Dim ds As DataSet = getData(requestKey)

                    Dim dv As DataView = ds.Tables(1).DefaultView
                    dv.RowFilter = "Completed = 0"
                    If dv.Count = 0 Then 'all complete - autoApprove
                        autoApproveRequestRequest(requestKey)
                        c_subject = getSubjectV2(requestKey, "complete", apInit, forCynoDor, reqSubject, RequestStatus.SentForApproval)
                        If sendNotify = 1 And u.ValidateEMail(requestData("NotifyEmail"), "") = True Then
                            ' The status argument 5 lies outside RequestStatus, whose highest
                            ' value is Approved = 4.
                            NotifySendor(c_subject, CStr(requestData("NotifyEmail")), requestKey, 5, 0, "", False)
                        End If
                    Else
                        ' Even with error 100, requestData is still returned, and the event is
                        ' logged after this.
                        appendError(100, "row")
                    End If
                    data("requestData") = requestData
                    'logging
                    f.LogEvent(companyKey, userKey, "Project Request", requestKey, "Project request Resent", 0, rRow("Subject") & " was (RESENT) For approval On project request " & rRow("RequestID") & " - " & rRow("RequestName"))
                    requestUpdatedRTN(requestKey)
                End If
            Catch ex As Exception
                ' Only the stack trace is encrypted; the exception message is added in plain text.
                appendError(ex.Message & vbCrLf & u.Encrypt(ex.StackTrace), "row")
            End Try

            Return setResponse()
        End Function

        ''' <summary>
        ''' Cancels a request. The caller needs access to the request and at least one of two view
        ''' rights. Notifications are optional, then the approval process is cancelled, the event is
        ''' logged and the status is set to Cancelled.
        ''' </summary>
        Public Function cancelRequest(ByVal request As ASObject) As ASObject
            If initRequest(request, True) = False Then Return response

            Dim r_projReq As ASObject = parms("projectRequest")
            Dim requestKey As Long = u.OverrideBlank(r_projReq("RequestKey"), 0, "")
            If checkAccess("tRequest", requestKey) = False Then Return setResponseAccessDenied()
            ' Access is denied only when the caller has neither pr_viewrequests nor client_prview.
            If hasRight("pr_viewrequests") = False And hasRight("client_prview") = False Then
                Return setResponseAccessDenied()
            End If

            Dim rights As New GALTEVIO.Framework.Rights(userKey, companyKey)
            rights.loadPreferences(companyKey)

            ' The label is RequestID, plus "_" and Subject when a subject is present. For example,
            ' R1 with subject X gives "R1_X". It is used only in the log text.
            Dim requestID As String = u.OverrideNull(r_projReq("RequestID"), "")
            If u.OverrideNull(r_projReq("Subject"), "") <> "" Then
                requestID &= "_" & u.OverrideNull(r_projReq("Subject"))
            End If

            Dim approvalProcessV2 As New ApprovalProcessV2App
            ' This local f hides the class member f for the rest of the method.
            Dim f As New GALTEVIO.Framework.Functions


            Dim dbUser As GALTEVIO.Framework.DBSession = Nothing


            Dim rRow As DataRow = f.GetProjectRequestRow(requestKey)
            Dim requestData As New ASObject
            requestData = u.getASObjectFromDataRow(rRow)
            Dim c_subject As String = ""
            ' Notifications go out when the caller sets sendEmail or when the row's
            ' NotifyUsersWhenSentForReview setting is 1.
            If u.OverrideBlank(parms("sendEmail"), False) Or u.OverrideBlank(requestData("NotifyUsersWhenSentForReview"), 1, "") = 1 Then
                If dbUser Is Nothing Then dbUser = New GALTEVIO.Framework.DBSession
                dbUser.Load("user", userKey)

                ' GetCurrentStep runs on the same approvalProcessV2 instance before the subject
                ' and notifications are built from it.
                approvalProcessV2.GetCurrentStep(requestKey, "ProjectRequest")
                c_subject = getSubjectV2(requestKey, "cancel", approvalProcessV2, False, "", 0)
                approvalProcessV2.NotifyNotifyUsers("ProjectRequest", requestKey, "cancel", dbUser, "This request has been cancelled", u.OverrideBlank(c_subject, ""), True, 0, 0, 0, False, 0)
                callNotifyApprovers(approvalProcessV2, "ProjectRequest", requestKey, "cancel", dbUser, "This request has been cancelled", u.OverrideBlank(c_subject, ""), True, 0, True)
                If u.ValidateEMail(requestData("NotifyEmail"), "") = True Then
                    NotifySendor(c_subject, CStr(requestData("NotifyEmail")), requestKey, 3, 0, "Your request has been cancelled")
                End If
            End If

            ' Cancel runs whether or not any notification was sent.
            approvalProcessV2.Cancel("ProjectRequest", requestKey)

            f.LogEvent(companyKey, userKey, "Project Request", u.OverrideBlank(requestKey, 0, ""), "Project Request Cancelled", 0, "Project request " & u.OverrideBlank(requestID))


            requestUpdatedRTN(requestKey)

            d.RemoveParameters()
            d.AddParameter("@RequestKey", requestKey)
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@Status", RequestStatus.Cancelled)
            d.AddParameter("@Cancelled", 1)
            d.ExecNonQuery("sptRequestUpdateStatus")
            ' A negative ReturnValue from the stored procedure skips the status-change
            ' notification.
            If d.ReturnValue >= 0 Then
                u.notificationApprovalStatusUpdate(companyKey, userKey, 18, requestKey, "cancelled")
            End If
            Return setResponse()
        End Function

        ''' <summary>
        ''' Saves the incoming request through Client.Request.updateData. Unless SkipApprovalProcess
        ''' is true, it sends the saved request for approval. It returns the new requestID and
        ''' requestKey.
        ''' </summary>
        Public Function updateEDI(ByVal request As ASObject) As ASObject
            If initRequest(request, True) = False Then Return response

            Dim req As New WJAPP.Modules.Client.Request

            Dim rro As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            ' One RemoteObjectRequest is reused for both calls, so clearParams runs before each
            ' set of parameters is filled.
            rro.clearParams()
            rro("parameters")("projReq") = parms("request")
            Dim node As ASObject = req.updateData(rro)
            Dim requestKey As Integer = CInt(node("requestKey"))


            If u.OverrideBlank(parms("request")("SkipApprovalProcess"), False) <> True Then
                'initiate approval process
                Dim reqKey As Long = CLng(node("requestKey"))
                Dim r_status As Integer = CInt(u.OverrideBlank(parms("request")("Status"), 0, ""))

                rro.clearParams()
                rro("parameters")("projectRequest") = parms("request")
                rro("parameters")("projectRequest")("RequestKey") = reqKey
                ' forApi is set to True before the same request data is passed on to
                ' sendForApprovalV2.
                rro("parameters")("projectRequest")("forApi") = True

                sendForApprovalV2((rro))

                ' The Cancelled status is written after sendForApprovalV2, so it is the last
                ' status this method writes.
                If r_status = RequestStatus.Cancelled Then
                    d.RemoveParameters()
                    d.AddParameter("@RequestKey", reqKey)
                    d.AddParameter("@UserKey", userKey)
                    d.AddParameter("@Status", r_status)
                    d.ExecNonQuery("sptRequestUpdateStatus")
                End If
            End If
            ' requestID comes from the data node returned by updateData, not from the incoming
            ' request.
            response("requestID") = node("data")("requestID")

            response("requestKey") = requestKey
            Return setResponse()
        End Function

        ''' <summary>
        ''' Resolves the client, request prefix, status and requester on an import row into keys,
        ''' and checks field lengths, the boolean flag, the email and the date. It returns True only
        ''' when the row has no errors.
        ''' </summary>
        Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
            Dim f As New GALTEVIO.Framework.Functions
            Dim requestDefKey As Long = 0
            Dim reqKey As Long = 0
            With validation
                .setEntityKey("ClientKey", f.ValidClient(.companyKey, .getFieldValue("ClientKey")))
                ' RequestPrefix takes the raw RequestDefKey text before setEntityKey on the next
                ' line replaces RequestDefKey, so these two lines must stay in this order.
                .setFieldValue("RequestPrefix", .getFieldValue("RequestDefKey"))
                .setEntityKey("RequestDefKey", f.ValidRequestPrefix(.companyKey, .getFieldValue("RequestDefKey")), False, "Request Prefix")
                .validLength("CampaignID", 100)
                .validLength("RequestedBy", 100)
                .validBoolean("SkipApprovalProcess", False)
                ' Status is resolved only when the field has text. An empty Status is left without
                ' a key.
                If .getFieldValue("Status").Length > 0 Then
                    .setEntityKey("Status", f.validExpenseReportApprovalStatus(.getFieldValue("Status")))
                End If
                .setEntityKey("RequestedByKey", f.validUser(.companyKey, .getFieldValue("RequestedBy")), True)
                .validEmail("NotifyEmail")
                .validDate("DueDate")
            End With
            Return Not validation.rowErrorsExist
        End Function

#Region "Validate"


        ''' <summary>
        ''' Requires only ClientKey and NotifyEmail; the NotifyEmail format is checked separately in
        ''' prepImport.
        ''' </summary>
        Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
            With validation
                .required("ClientKey")
                .required("NotifyEmail")
            End With
            Return Not validation.rowErrorsExist
        End Function
#End Region
    End Class
End Namespace
