' Builds email subject lines for project requests and review rounds, sends the requester a notice
' when an approval finishes, and serves remote calls that return request lookups, custom fields,
' approval steps and client detail. Most remote calls follow one path: initRequest turns the
' incoming ASObject into parms, checkAccess may guard the entity, the shared dal clears its
' parameters and runs one stored procedure, and the result goes into data before setResponse or
' response is returned. The two subject builders open their own DAL instead of the shared dal, and
' getSubject is Shared, so it needs no instance state.
Imports GALTEVIO.Framework
Imports nsoftware.IPWorksSSL
Imports WJAPP.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Linq
Imports nsoftware.InEBank
Imports WJAPI
Imports WJAPP.Modules.API
Imports PaylocityAPI

Namespace WJAPP.Modules.Projects
Partial Public Class Request
    Inherits RemoteObjectHandler
    Implements IValidation

    Public Function getSubjectV2(ByVal requestKey As Long, ByVal action As String, ByVal approval As GALTEVIO.Framework.Common.ApprovalProcessV2,
                               Optional ByVal hasCustomization As Boolean = False, Optional ByVal requestedBy As String = "",
                               Optional ByVal actionType As Long = 1) As String
        Dim requestRow As DataRow
        Dim subject As String = ""
        Dim status As String = ""
        Dim action2 As String = ""
        Dim userAdded As String = ""

        Dim dalLocal As New DAL
        dalLocal.RemoveParameters(False)
        dalLocal.AddParameter("@RequestKey", requestKey, 0, 0)
        requestRow = dalLocal.ExecuteDataRow("sptRequestGet")
        Dim overrideSubject As Boolean = False
        Dim subjectCustom As String = ""
        ' Subject and RequestID are read from the row here, before the Populated check below is
        ' made.
        Dim requestDescription As String = OverrideBlank(requestRow("Subject"), "")
        Dim requestID As String = requestRow("RequestID")

        If hasCustomization Then
            userAdded = " (" & requestedBy & ")"
        End If

        If dalLocal.Populated Then
            Select Case action
                Case "approve"
                    status = "(APPROVED)"
                    action2 = " has been "
                Case "complete"
                    If OverrideBlank(requestRow("ApproveEmailSubject"), "").Length > 0 Then
                        subjectCustom = OverrideBlank(requestRow("ApproveEmailSubject"), "").Replace("@@REQUESTNUMBER@@", requestID)
                        overrideSubject = True
                    End If
                    status = "(APPROVED)"
                    action2 = " has been "
                Case "reject"
                    If OverrideBlank(requestRow("RejectEmailSubject"), "").Length > 0 Then
                        subjectCustom = OverrideBlank(requestRow("RejectEmailSubject"), "").Replace("@@REQUESTNUMBER@@", requestID)
                        overrideSubject = True
                    End If
                    status = "(DECLINED)"
                    action2 = " has been "
                Case "cancel"
                    If OverrideBlank(requestRow("CancelEmailSubject"), "").Length > 0 Then
                        subjectCustom = OverrideBlank(requestRow("CancelEmailSubject"), "").Replace("@@REQUESTNUMBER@@", requestID)
                        overrideSubject = True
                    End If
                    status = "(CANCELLED)"
                    action2 = " has been "
                Case "newStep"
                    status = "(STEP COMPLETED)"
                    action2 = " had a "
                Case "comment"
                    status = "(COMMENT ADDED)"
                    action2 = " had a "
                Case "send"
                    If OverrideBlank(requestRow("SendForApprovalEmailSubject"), "").Length > 0 Then
                        subjectCustom = OverrideBlank(requestRow("SendForApprovalEmailSubject"), "").Replace("@@REQUESTNUMBER@@", requestID)
                        overrideSubject = True
                    End If
                    ' actionType 1 means a first send and 2 a resend. Any other value leaves
                    ' status and action2 empty, so the default subject ends with the description
                    ' and spaces.
                    If actionType = 1 Then
                        status = "(SENT TO YOU FOR APPROVAL)"
                        action2 = " has been "
                    End If
                    If actionType = 2 Then
                        status = "(RESENT TO YOU FOR APPROVAL)"
                        action2 = " has been "
                    End If
                Case "sendNotify"
                    If OverrideBlank(requestRow("ClientEmailSubject"), "").Length > 0 Then
                        subjectCustom = OverrideBlank(requestRow("ClientEmailSubject"), "").Replace("@@REQUESTNUMBER@@", requestID)
                        overrideSubject = True
                    End If

                    If actionType = 1 Then
                        status = "(SENT OUT FOR APPROVAL)"
                        action2 = " has been "
                    End If
                    If actionType = 2 Then
                        status = "(RESENT OUT FOR APPROVAL)"
                        action2 = " has been "
                    End If
                ' Confirmation always overrides the subject. actionType 1, 2 and 5 map to
                ' SUBMITTED, RESUBMITTED and APPROVED. Any other value falls into the block that
                ' builds the text from the still-empty status and action2.
                Case "confirmation"
                    overrideSubject = True
                    If actionType = 1 Then
                        status = "(SUBMITTED)"
                        action2 = " has been "
                        subjectCustom = "Your project request for " & requestID & " - " & requestDescription & " " & action2 & status
                    End If
                    If actionType = 2 Then
                        status = "(RESUBMITTED)"
                        action2 = " has been "
                        subjectCustom = "Your project request for " & requestID & " - " & requestDescription & " " & action2 & status
                    End If
                    If actionType = 5 Then
                        status = "(APPROVED)"
                        action2 = " has been "
                        subjectCustom = "Your project request for " & requestID & " - " & requestDescription & " " & action2 & status
                    End If
                    ' subjectCustom is built before status and action2 are assigned, so the text
                    ' uses their values from before this block.
                    If subjectCustom.Length = 0 Then
                        subjectCustom = "Your project request for " & requestID & " - " & requestDescription & " " & action2 & status
                        status = "(SOMETHING)"
                        action2 = " has been "
                    End If
            End Select
            ' Default form: approve on R-100 with description "Logo" gives "A project request for
            ' R-100 - Logo  has been (APPROVED)". The double space comes from the literal " "
            ' followed by action2's leading space.
            If overrideSubject = True Then
                subject = subjectCustom & userAdded
            Else
                subject = "A project request for " & requestID & " - " & requestDescription & " " & action2 & status & userAdded
            End If
        End If
        Return subject
    End Function

    ''' <summary>
    ''' approval is passed ByRef so that changes NotifyApprovers makes to it reach the caller. The
    ''' final False argument is fixed here and is not exposed as a parameter.
    ''' </summary>
    Public Function callNotifyApprovers(ByRef approval As GALTEVIO.Framework.Common.ApprovalProcessV2, ByVal entity As String, ByVal entityKeys As String, ByVal messageType As String, ByVal s As DBSession, Optional ByVal message As String = "", Optional ByVal subject As String = "", Optional ByVal fromRoot As Boolean = False, Optional ByVal sendToUserKey As Long = 0, Optional ByVal sendToAll As Boolean = False)
        Dim returnStatus As Integer = approval.NotifyApprovers(entity, entityKeys, messageType, s, message, subject, fromRoot, sendToUserKey, sendToAll, False)
        ' A return status of 1 is treated as an empty next step. It adds a warning for the
        ' caller's response but does not stop the caller.
        If returnStatus = 1 Then
            appendWarning("There are no approvers on the next step.  Please add at least 1 approver before continuing", "", 0, "")
        End If
    End Function


#Region "Displaying Detail"

    ''' <summary>
    ''' Shared, so it runs without a request context. The subject is built from the review round
    ''' row: "Round on &lt;DeliverableName&gt; for project &lt;ProjectNumber&gt; -
    ''' &lt;ProjectName&gt;" plus verb and status. An unknown action leaves both verb and status
    ''' empty, and a missing round returns an empty string.
    ''' </summary>
    Public Shared Function getSubject(ByVal reviewRoundKey As Long, ByVal action As String,
                               ByVal approval As GALTEVIO.Framework.Common.ApprovalProcessV2) As String
        Dim roundRow As DataRow
        Dim subject As String = ""
        Dim status As String = ""
        Dim action2 As String = ""

        Dim dalLocal As New DAL
        dalLocal.RemoveParameters(False)
        dalLocal.AddParameter("@ReviewRoundKey", reviewRoundKey, 0, 0)
        roundRow = dalLocal.ExecuteDataRow("sptReviewRoundGet")

        If dalLocal.Populated Then
            Select Case action
                Case "approve"
                    status = "(APPROVED)"
                    action2 = " was "
                Case "complete"
                    status = "(COMPLETE)"
                    action2 = " was "
                Case "reject"
                    ' Review rounds use "was" and report a reject as CHANGES NEEDED, not DECLINED
                    ' as getSubjectV2 does for requests.
                    status = "(CHANGES NEEDED)"
                    action2 = " was "
                Case "cancel"
                    status = "(CANCELLED)"
                    action2 = " was "
                Case "newStep"
                    status = "(STEP COMPLETED)"
                    action2 = " had a "
                Case "comment"
                    status = "(COMMENT ADDED)"
                    action2 = " had a "
            End Select
            subject = "Round on " & roundRow("DeliverableName") & " for project " & roundRow("ProjectNumber") & " - " &
                      roundRow("ProjectName") & action2 & status
        End If
        Return subject
    End Function

    ''' <summary>
    ''' Sends the approval-completed email for a request to the sender address. It uses the
    ''' caller-supplied subject in place of the one processEmailPage sets up. action goes to the
    ''' template through extras, and the comment text goes through customFields. approvalStepKey is
    ''' accepted but not read here.
    ''' </summary>
    Public Sub NotifySendor(ByVal subject As String, ByVal sendorEmail As String, ByVal requestKey As Long,
                            ByVal action As Integer, Optional ByVal approvalStepKey As Long = 0, Optional ByVal message As String = "",
                            Optional ByVal isBackupApprover As Boolean = False, Optional ByVal backupEmail As String = "")
        Dim functions As New Functions

        Try
            Dim emailV2 As New EmailV2(companyKey, userKey)
            Dim extras As New ASObject
            Dim customFields As New ASObject

            extras("action") = action
            customFields("message") = "Comments: " & message

            With emailV2
                ' Mail is sent only when processEmailPage returns a positive value. Otherwise
                ' nothing is addressed or sent, and no error is raised.
                If .processEmailPage(EmailV2.EmailType.PROJECTREQUESTAPPROVALCOMPLETED, requestKey, extras, False, customFields) > 0 Then
                    .addTo(sendorEmail, "")
                    ' The backup address is copied only when the recipient is not itself a backup
                    ' approver and the backup address passes ValidateEMail. This keeps a blank or
                    ' malformed backup value off the To list.
                    If Not isBackupApprover And ValidateEMail(OverrideBlank(backupEmail), "") Then
                        .addTo(backupEmail, "")
                    End If

                    .subject = subject
                    .sendMail("", "", 0, "", 0, True, True)
                End If
            End With

        Catch ex As Web.HttpException
            functions.LogEvent(userKey, "Project Request", requestKey, "Error Sending Notify Email", 0, "", "", "", 0)
        End Try
    End Sub

    ''' <summary>
    ''' Writes status 4 for the request through sptRequestUpdateStatus, recording the current
    ''' userKey as the actor.
    ''' </summary>
    Private Sub autoApproveRequestRequest(ByVal requestKey As Long)
        Dim row = GetProjectRequestRow(requestKey)
        dal.RemoveParameters(False)
        dal.AddParameter("@RequestKey", requestKey, 0, 0)
        dal.AddParameter("@UserKey", userKey, 0, 0)
        dal.AddParameter("@Status", 4, 0, 0)
        dal.ExecNonQuery("sptRequestUpdateStatus")
    End Sub

    ''' <summary>
    ''' Returns the request definition table for the key, using the shared dal.
    ''' </summary>
    Private Function GetRequestDefInfo(requestDefKey As Long) As DataTable
        dal.RemoveParameters(False)
        dal.AddParameter("@RequestDefKey", requestDefKey, 0, 0)
        Return dal.ExecuteDataTable("sptRequestDefGet")
    End Function

    ''' <summary>
    ''' Returns the request's approval row under "projectRequest". When the row names a
    ''' CustomFieldKey above 0, the loaded custom field set is attached as "CF". A key of 0 or a
    ''' missing row still returns an empty object, not an error, once access passes.
    ''' </summary>
    Public Function getRequestCFInfo(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then
            Return response
        End If
        Dim requestKey As Long = OverrideBlank(parms("RequestKey"), 0, "")

        If Not checkAccess("tRequest", requestKey, "", True, False, False, "") Then Return setResponseAccessDenied()

        Dim cfKey As Long
        Dim cfData As New ASObject
        Dim cfManager As New CFManager

        If requestKey > 0 Then
            dal.RemoveParameters(False)
            dal.AddParameter("@RequestKey", SqlDbType.Int, 16, requestKey, 0, 0)
            cfData = dal.ExecuteASObject("sptRequestGetApproval")
            If dal.Populated Then
                ' A null CustomFieldKey becomes 0, which skips the custom field load.
                cfKey = OverrideNull(cfData("CustomFieldKey"), 0)
                If cfKey > 0 Then
                    ' The key is passed as loadCF's second argument, by custom field key. The
                    ' multi-request and spec calls below pass a field set key as the first
                    ' argument instead.
                    cfData("CF") = cfManager.loadCF(0, cfKey, False, userKey, "", False, 0)
                End If
            End If
        End If
        data.Add("projectRequest", cfData)
        Return setResponse()
    End Function

    Public Function loadRequestRejectReasons(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then
            Return response
        End If
        dal.RemoveParameters(False)
        dal.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        dal.AddParameter("@Active", SqlDbType.SmallInt, 1)
        addTable(dal.ExecuteDataTable("sptRequestRejectReasonGetList"), "requestRejectReasons", "")
        Return setResponse()
    End Function

    ''' <summary>
    ''' Confirms that all selected requests share the first request's FieldSetKey, then returns that
    ''' field set's custom fields for a bulk edit. For example, keys "12,15" where both rows have
    ''' FieldSetKey 3 load field set 3. A mismatch adds an error and no CF data is returned.
    ''' </summary>
    Public Function getMultipleRequestCustomFields(ByVal request As ASObject) As ASObject
        'requestKeys = List of requests
        'get first request's Customfieldkey
        'get first request's cf detail info
        'loop thru remaining items to make sure cfkey matches by comparing the table (fieldSetKey)
        If Not initRequest(request, True, False) Then
            Return response
        End If
        Dim cfManager As New CFManager
        Dim cfData As New ASObject
        Dim requestKey As Long
        Dim keys As String = parms("keys")

        Dim arrayRequestKeys As String() = keys.Split(",")
        Dim fieldGroupKey As Long
        Dim requestRow As DataRow
        ' Split on an empty keys string yields one empty element, so the first element's length is
        ' checked as well as the array length.
        If arrayRequestKeys.Length > 0 AndAlso arrayRequestKeys(0).Length > 0 Then
            requestKey = arrayRequestKeys.GetValue(0)
            requestRow = GetProjectRequestRow(requestKey)
            fieldGroupKey = requestRow("FieldSetKey")
        Else
            appendError("You must select at least one Request for Multiple Update.", "row", "", "")
        End If
        ' Starts at index 1 because element 0 set the reference key. The loop stops at the first
        ' mismatch, so only one type error is reported.
        For i As Long = 1 To arrayRequestKeys.Length - 1
            requestKey = arrayRequestKeys.GetValue(i)
            requestRow = GetProjectRequestRow(requestKey)
            If Not CLng(requestRow("FieldSetKey")) = fieldGroupKey Then
                appendError("The Project Requests selected for Multiple Update must all be the same Request Type.", "row", "", "")
                Exit For
            End If
        Next

        ' errorsExist also reflects errors added earlier in this request. Any error, including the
        ' empty-selection one, skips the load.
        If Not errorsExist Then
            cfData("CF") = cfManager.loadCF(fieldGroupKey, 0, False, userKey, "", False, 0)
            data.Add("projectReq", cfData)
        End If
        ' Returns response directly rather than through setResponse.
        Return response
    End Function

    ''' <summary>
    ''' Active divisions for a client are packaged as a lookup list with "All" and "Is Blank"
    ''' entries. A null division key is passed so the procedure is not narrowed to one division.
    ''' </summary>
    Public Function getClientDivisionList(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then
            Return response
        End If
        Dim clientKey As Long = OverrideBlank(parms("ClientKey"), 0, "")

        dal.RemoveParameters(False)
        dal.AddParameter("@ClientKey", clientKey, 0, 0)
        dal.AddParameter("@ClientDivisionKey", DBNull.Value, 0, 0)
        Dim dt As DataTable = dal.ExecuteDataTable("sptClientDivisionGetActiveList")

        ' The lookup maps DivisionName to the display text and ClientDivisionKey to the value.
        Dim arr As Array = LookupUtils.packageLookupList(dt, "DivisionName", "ClientDivisionKey", "", "", "", False, False, 0, "All", "", "", False, 0, "Is Blank")
        data.Add("division", arr)
        setEndTime()

        Return response
    End Function

    ''' <summary>
    ''' Same lookup pattern as the division list, narrowed by the selected division. A missing
    ''' ClientKey or ClientDivisionKey is sent as 0.
    ''' </summary>
    Public Function getClientProductList(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then
            Return response
        End If
        Dim clientKey As Long = OverrideBlank(parms("ClientKey"), 0, "")
        Dim clientDivisionKey As Long = OverrideBlank(parms("ClientDivisionKey"), 0, "")

        dal.RemoveParameters(False)
        dal.AddParameter("@ClientKey", clientKey, 0, 0)
        dal.AddParameter("@ClientDivisionKey", clientDivisionKey, 0, 0)
        ' Assigns the shared dt member rather than a local, so the table stays on the instance
        ' after the call.
        dt = dal.ExecuteDataTable("sptClientProductGetDivisonList")

        Dim arr As Array = LookupUtils.packageLookupList(dt, "ProductName", "ClientProductKey", "", "", "", False, False, 0, "All", "", "", False, 0, "Is Blank")
        data.Add("product", arr)
        setEndTime()

        Return response
    End Function

    ''' <summary>
    ''' Lists deliverables for the request. The key is read from lower-case "requestKey", unlike the
    ''' "RequestKey" read elsewhere, and a blank value becomes 0.
    ''' </summary>
    Public Function getDeliverables(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then
            Return response
        End If

        dal.RemoveParameters(False)
        dal.AddParameter("@RequestKey", OverrideBlank(parms("requestKey"), 0, ""), 0, 0)
        addTable(dal.ExecuteDataTable("sptRequestGetDeliverables"), "deliverables", "")
        Return setResponse()
    End Function

    ''' <summary>
    ''' Returns one entry per spec row for the request definition. Each entry carries that row's
    ''' columns and, under "CF", the custom field set loaded from its FieldSetKey. This makes one
    ''' loadCF call per row.
    ''' </summary>
    Public Function getAvailableSpecList(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then
            Return response
        End If
        Dim requestDefKey As Long = parms("requestDefKey")
        dal.RemoveParameters(False)
        dal.AddParameter("@RequestDefKey", requestDefKey, 0, 0)
        Dim dt As DataTable = dal.ExecuteDataTable("sptRequestDefListSpecGet")

        Dim cfManager As New CFManager
        Dim specData As New ArrayList
        Dim spec As ASObject
        Dim dr As DataRow
        Dim cf As ASObject
        For Each dr In dt.Rows
            spec = New ASObject
            spec = getASObjectFromDataRow(dr, False)
            cf = cfManager.loadCF(dr("FieldSetKey"), 0, False, userKey, "", False, 0)
            spec("CF") = cf
            specData.Add(spec)
        Next
        ' The list is placed under "table" by direct assignment, so any earlier value under that
        ' name is replaced.
        data("table") = specData.ToArray
        Return setResponse()
    End Function

    Public Function getConversationCount(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, True) Then
            Return response
        End If
        Dim requestKey As Long = OverrideBlank(parms("RequestKey"), 0, "")

        If Not checkAccess("tRequest", requestKey, "", True, False, False, "") Then
            Return setResponseAccessDenied()
        End If

        Dim activityManager As New Modules.CM.Activity
        dt = activityManager.getConversationsForEntity("tRequest", requestKey)
        Dim dv As New DataView(dt)
        If MyBase.isClientVendorLogin Then
            dv.RowFilter = "ParentActivityKey = 0 and VisibleToClient = 1 and ActivityEntity <> 'ToDo'"
        Else
            dv.RowFilter = "ParentActivityKey = 0 and ActivityEntity <> 'ToDo'"
        End If

        data.Add("conversationCount", dv.Count)
        Return setResponse()

    End Function

    ''' <summary>
    ''' Lists the types tied to a request definition under "types".
    ''' </summary>
    Public Function getAvailableTypeList(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then
            Return response
        End If
        Dim requestDefKey As Long = parms("requestDefKey")
        dal.RemoveParameters(False)
        dal.AddParameter("@RequestDefKey", requestDefKey, 0, 0)
        addTable(dal.ExecuteDataTable("sptRequestDefListTypeGet"), "types", "")
        Return setResponse()
    End Function

    ''' <summary>
    ''' Builds one object per approval step from tables 1 to 3 of getData: steps, approvers and
    ''' notifiers. Each step object carries its approvers and notifiers as arrays. Dates are
    ''' converted to local time in place before packaging.
    ''' </summary>
    Public Function loadApprovalSteps(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then
            Return response
        End If
        Dim requestKey As Long = OverrideBlank(parms("RequestKey"), 0, "")
        Dim ds As DataSet = getData(requestKey)
        Dim steps As DataView = ds.Tables(1).DefaultView
        Dim approvers As DataView = ds.Tables(2).DefaultView
        Dim notifiers As DataView = ds.Tables(3).DefaultView
        Dim apStepKey As Integer
        Dim stepArray As New ArrayList
        Dim stepObject As ASObject

        ' Iterates the underlying table, so every step row is included whatever filter the steps
        ' view holds.
        For Each row As DataRow In steps.Table.Rows
            apStepKey = row("ApprovalStepKey")
            ' The filters are reset on each pass, so approvers and notifiers show only the current
            ' step's rows. ToTable below takes a snapshot of just those rows.
            approvers.RowFilter = "ApprovalStepKey = " & apStepKey.ToString
            notifiers.RowFilter = "ApprovalStepKey = " & apStepKey.ToString

            ' A step with no time zone of its own takes the current user's timeZoneIndex, and that
            ' value is then used to convert its DueDate.
            row("TimeZoneIndex") = OverrideNull(row("TimeZoneIndex"), timeZoneIndex)

            If IsDate(OverrideNull(row("DueDate"))) Then
                row("DueDate") = ToLocalTime(row("DueDate"), row("TimeZoneIndex"), -1, #1/1/1900#, False)
            End If

            For Each rowAp As DataRowView In approvers
                If OverrideBlank(rowAp("DueDate")).Length > 0 Then
                    ' The Original* copy is set before the field is overwritten. Both columns end
                    ' up holding the same local time, since each is converted from the stored UTC
                    ' value.
                    rowAp("OriginalDueDate") = ToLocalTime(rowAp("DueDate"), timeZoneIndex, -1, #1/1/1900#, False)
                    rowAp("DueDate") = ToLocalTime(rowAp("DueDate"), timeZoneIndex, -1, #1/1/1900#, False)
                End If
                If OverrideBlank(rowAp("NextReminder")).Length > 0 Then
                    rowAp("OriginalNextReminder") = ToLocalTime(rowAp("NextReminder"), timeZoneIndex, -1, #1/1/1900#, False)
                    rowAp("NextReminder") = ToLocalTime(rowAp("NextReminder"), timeZoneIndex, -1, #1/1/1900#, False)
                End If
            Next

            stepObject = New ASObject
            stepObject = getASObjectFromDataRow(row, False)
            stepObject.Add("ApprovalUsers", getArrayFromDataTable(approvers.ToTable, False))
            stepObject.Add("NotifyUsers", getArrayFromDataTable(notifiers.ToTable, False))
            stepArray.Add(stepObject)
        Next
        data.Add("steps", stepArray.ToArray)
        Return setResponse()

    End Function

    ''' <summary>
    ''' Returns the first row of the client's company detail under "client". A missing or zero
    ''' ClientKey returns an empty success without querying.
    ''' </summary>
    Public Function getClientData(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then
            Return response
        End If
        ' This local companyKey holds the requested client and shadows the session's companyKey
        ' for the rest of the method.
        Dim companyKey As Long = OverrideBlank(parms("ClientKey"), 0, "")
        If companyKey = 0 Then
            Return setResponse()
        End If

        If Not checkAccess("CLIENT", companyKey, "", True, False, False, "") Then
            Return setResponseAccessDenied()
        End If

        dal.RemoveParameters(False)
        dal.AddParameter("@UserKey", userKey, 0, 0)
        dal.AddParameter("@CompanyKey", companyKey, 0, 0)
        Dim ds As DataSet = dal.ExecuteDataset("sptCompanyGetAllDetails")
        ' Rows(0) assumes the procedure returned at least one row for a client that passed the
        ' access check.
        Dim obj As ASObject = getASObjectFromDataRow(ds.Tables(0).Rows(0), False)

        data.Add("client", obj)
        setEndTime()

        Return response
    End Function
#End Region


End Class
End Namespace
