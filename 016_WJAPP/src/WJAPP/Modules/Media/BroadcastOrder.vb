' Handles remote requests for broadcast orders: it lists them and moves an order's status through
' submission, approval, rejection and unapproval, all through the same status-update stored
' procedure. Each public entry point first calls initRequest and returns its response unchanged if
' that fails, then reads request values from parms and works through the shared d object, clearing
' its parameter list before each call. After a successful status change, each method writes an
' event log entry, calls POUpdatedRTN and then sends email or in-app notifications to the people
' involved. getOrderProject supplies the project key used in the logs.
Imports System.Web
Imports GALTEVIO.Framework.Utilities
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Media
Partial Public Class BroadcastOrder
Inherits GALTEVIO.Framework.RemoteObjectHandler
Implements GALTEVIO.Framework.IValidation

    Dim _EntityName As String = "Broadcast Order"
    Dim _EntityID As String = "BO Number"
    Dim _forAPI As Boolean = False

    ''' <summary>
    ''' Exposed as Object but backed by a String field, so a value assigned here is converted to
    ''' String when stored; the defaults are the labels set on the fields above.
    ''' </summary>
    Public Property EntityName() As Object
        Get
            Return _EntityName
        End Get
        Set(ByVal value As Object)
            _EntityName = value
        End Set
    End Property
    Public Property EntityID() As Object
        Get
            Return _EntityID
        End Get
        Set(ByVal value As Object)
            _EntityID = value
        End Set
    End Property
    ''' <summary>
    ''' _forAPI is set only by the constructors; the parameterless one leaves it False.
    ''' </summary>
    Public Sub New()
        _forAPI = False
    End Sub
    Public Sub New(ByVal forAPI As Boolean)
        _forAPI = forAPI
    End Sub
    ''' <summary>
    ''' Returns access denied unless hasRight accepts the comma-separated rights list. packageSetup
    ''' runs only while loaded("loaded") is False, and receives the edit-access rights, an empty
    ''' delete-access list and the approval function name.
    ''' </summary>
    Public Function init(ByVal request As ASObject) As ASObject

        If initRequest(request, True) = False Then
            Return response
        End If

        If hasRight("media_editbc,media_viewbo", True) = False Then Return setResponseAccessDenied()

        Dim sParms As String = "" 'Temporary used to pass data
        Dim sEditAccess As String = "media_editbc,media_editbc_approved,media_viewbo"
        Dim sDeleteAccess As String = ""
        Dim sApprovalFuncName As String = "displayBroadcastOrders"

        If loaded("loaded") = False Then packageSetup(data, sParms, sEditAccess, sDeleteAccess, sApprovalFuncName)
        Return setResponse()
    End Function
    ''' <summary>
    ''' Reads the search text and project key from the request, runs the search and returns the rows
    ''' to the client under the table name "purchaseorders".
    ''' </summary>
    Public Function getList(ByVal request As ASObject) As ASObject

        If initRequest(request, True) = False Then
            Return response
        End If

        Dim sText As String = OverrideBlank(parms.Item("searchText"))
        ' The project key is read as a string here and converted to Long when passed to
        ' searchPurchaseOrders.
        Dim lProject As String = OverrideBlank(parms.Item("projectKey"), 0, "")

        dt = searchPurchaseOrders(sText, lProject)
        addTable(dt, "purchaseorders")

        Return setResponse()
    End Function
    ''' <summary>
    ''' Always passes the fixed kind value 2 and a null user key, so only the search text and
    ''' project key vary between calls. The project key goes through DBValue with 0 as its second
    ''' argument.
    ''' </summary>
    Private Function searchPurchaseOrders(ByVal SearchText As String, ByVal ProjectKey As Long) As DataTable

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@POKind", 2L)
        d.AddParameter("@UserKey", DBNull.Value)
        d.AddParameter("@Search", DBValue(SearchText))
        d.AddParameter("@ProjectKey", DBValue(ProjectKey, 0))
        dt = d.ExecuteDataTable("sptPurchaseOrderGetAppList")

        Return dt
    End Function
    ''' <summary>
    ''' Approves one order: checks access to the tPurchaseOrder row, writes the new status, logs the
    ''' event, and emails the creator and the submitter if it differs. It raises the approval
    ''' notification only when no error was recorded.
    ''' </summary>
    Public Function approve(ByVal request As ASObject) As ASObject

        If initRequest(request, True) = False Then
            Return response
        End If
        Dim lKey As Long = OverrideBlank(parms.Item("PurchaseOrderKey"), 0, "")

        ' Check access
        If checkAccess("tPurchaseOrder", lKey, , True) = False Then Return setResponseAccessDenied()

        Dim sNumber As String = OverrideBlank(parms.Item("PurchaseOrderNumber"), "")
        Dim lApprovedBy As Long = userKey
        Dim sApprovalComments As String = OverrideBlank(parms.Item("ApprovalComments"))

        ' The order row is read before the status update, so the CreatedByKey and SubmittedByKey
        ' used further down are the values stored before approval.
        Dim oData As DataRow = GetOrderRow(lKey)

        d.RemoveParameters()
        d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, lKey)
        ' 4 is the status written here; reject writes 3, unapprove 1 and submitForApproval 2
        ' through the same procedure.
        d.AddParameter("@Status", SqlDbType.SmallInt, 16, 4)
        d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, lApprovedBy)
        d.AddParameter("@ApprovalComments", sApprovalComments)
        d.ExecNonQuery("sptPurchaseOrderUpdateStatus")

        ' A negative return means the update was refused. Only -101 becomes a client error; any
        ' other negative code adds no error but still skips logging and email.
        If d.ReturnValue < 0 Then
            Select Case d.ReturnValue
                Case -101
                    appendError("-101", "row")
            End Select
        Else
            Dim lProjectKey As Long = getOrderProject(lKey)

            ' The log message appends the approval comment only when one was given, e.g.
            ' "Broadcast Order 1001 was approved with this comment: ok".
            LogEvent(companyKey,
                     userKey,
                     "Broadcast Order",
                     lKey,
                     "Approved",
                     lProjectKey,
                     "Broadcast Order " & sNumber & " was approved" & _
                     IIf(sApprovalComments.Length > 0, " with this comment: " & sApprovalComments, ""),
                     sNumber)

            POUpdatedRTN(lKey)

            'Send notification to buyer
            Dim bEmail As Boolean = False

            ' Email is sent only when the request names a creator key above 0 who is not the
            ' approving user and NoApprovalNotification is not set. For example, CreatedByKey 57
            ' with userKey 57 sends nothing.
            If OverrideBlank(parms.Item("CreatedByKey"), 0, "") > 0 And OverrideBlank(parms.Item("CreatedByKey"), 0, "") <> userKey And
                OverrideBlank(parms.Item("NoApprovalNotification"), False, "") = False Then
                bEmail = True
            End If

            If bEmail = True Then

                'Take CreatedByKey from the approval's request, rather than the database's current value - it could've changed and we want the current approver's notification
                Dim oUser As DataRow = GetUserRow(parms.Item("CreatedByKey"))
                Dim c As New GALTEVIO.Framework.EmailV2(companyKey, userKey)

                If IsNothing(oUser) = False Then
                    If OverrideNull(oUser("Email")).Length > 0 Then
                        With c
                            ' processEmailPage must return a positive result before any recipient,
                            ' subject or attachment is set; with 0 or less no email goes to
                            ' anyone.
                            Dim iResult As Integer = .processEmailPage(GALTEVIO.Framework.EmailV2.EmailType.MediaBroadcastOrder, lKey)
                            If iResult > 0 Then
                                ' The report file name comes from getReportFile for this order and
                                ' is mapped under report_files in the web application before being
                                ' attached.
                                Dim sFilename As String = HttpContext.Current.Server.MapPath("report_files/" & getReportFile(request, lKey))
                                .addTo(oUser("Email"))
                                ' The subject is built from two localized pieces with the order
                                ' number between them.
                                .subject = .localizeSubject("|36415|Broadcast Order: |", GALTEVIO.Framework.EmailV2.EmailType.MediaBroadcastOrder) & sNumber & _
                                                            .localizeSubject("|36416| has been approved|", GALTEVIO.Framework.EmailV2.EmailType.MediaBroadcastOrder)
                                .from = userEmail
                                .addAttachment(sFilename)
                                .sendMail("approvals")
                                ' send to submitter too, if it's different
                                If OverrideBlank(oData("CreatedByKey"), 0, "") <> OverrideBlank(oData("SubmittedByKey"), 0, "") Then
                                    Dim oUser2 As DataRow = GetUserRow(OverrideBlank(oData("SubmittedByKey"), 0, ""))
                                    If IsNothing(oUser2) = False Then
                                        If OverrideNull(oUser2("Email")).Length > 0 Then
                                            .clearRecipients()
                                            .addTo(oUser2("Email"))
                                            .sendMail("approvals")
                                        End If
                                    End If
                                End If
                            End If
                        End With
                    End If
                End If
            End If
        End If

        ' errorsExist also reflects the -101 error appended above, so a refused update raises no
        ' approval notification.
        If errorsExist = False Then
            ' Handle Notifications
            notificationApprovalStatusUpdate(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.MediaBroadcastOrder, lKey, "approved")
        End If

        Return setResponse()
    End Function
    ''' <summary>
    ''' Mirrors approve step for step, with these differences: it writes status 3, renders the email
    ''' page with action 2 in a parameter object, attaches no report, and does not consult
    ''' NoApprovalNotification.
    ''' </summary>
    Public Function reject(ByVal request As ASObject) As ASObject

        If initRequest(request, True) = False Then
            Return response
        End If
        Dim lKey As Long = OverrideBlank(parms.Item("PurchaseOrderKey"), 0, "")

        ' Check access
        If checkAccess("tPurchaseOrder", lKey, , True) = False Then Return setResponseAccessDenied()

        Dim sNumber As String = OverrideBlank(parms.Item("PurchaseOrderNumber"), "")
        Dim sApprovalComments As String = OverrideBlank(parms.Item("ApprovalComments"))

        ' As in approve, the row is read before the update so the stored creator and submitter are
        ' the pre-rejection values.
        Dim oData As DataRow = GetOrderRow(lKey)

        d.RemoveParameters()
        d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, lKey)
        d.AddParameter("@Status", SqlDbType.SmallInt, 16, 3)
        d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, userKey)
        d.AddParameter("@ApprovalComments", sApprovalComments)
        d.ExecNonQuery("sptPurchaseOrderUpdateStatus")

        ' Only -101 becomes a client error; other negative codes add no error but skip logging and
        ' email.
        If d.ReturnValue < 0 Then
            Select Case d.ReturnValue
                Case -101
                    appendError("-101", "row")
            End Select
        Else
            Dim lProjectKey As Long = getOrderProject(lKey)

            LogEvent(companyKey,
                     userKey,
                     "Broadcast Order",
                     lKey,
                     "Rejected",
                     lProjectKey,
                     "Broadcast Order " & sNumber & " was rejected" & _
                     IIf(sApprovalComments.Length > 0, " with this comment: " & sApprovalComments, ""),
                     sNumber)

            POUpdatedRTN(lKey)

            'Send notification to buyer
            Dim bEmail As Boolean = False
            If OverrideBlank(parms.Item("CreatedByKey"), 0, "") > 0 And OverrideBlank(parms.Item("CreatedByKey"), 0, "") <> userKey Then
                bEmail = True
            End If

            If bEmail = True Then

                'Take CreatedByKey from the rejection's request, rather than the database's current value - it could've changed and we want the current rejecter's notification
                Dim oUser As DataRow = GetUserRow(parms.Item("CreatedByKey"))
                Dim e As New GALTEVIO.Framework.EmailV2(companyKey, userKey)
                Dim oParms As New ASObject

                If IsNothing(oUser) = False Then
                    If OverrideNull(oUser("Email")).Length > 0 Then
                        With e
                            oParms.Item("action") = 2
                            Dim iResult As Integer = .processEmailPage(GALTEVIO.Framework.EmailV2.EmailType.MediaBroadcastOrder, lKey, oParms)
                            If iResult > 0 Then
                                .addTo(oUser("Email"))
                                .subject = .localizeSubject("|36415|Broadcast Order: |", GALTEVIO.Framework.EmailV2.EmailType.MediaBroadcastOrder) & sNumber & _
                                                            .localizeSubject("|36417| has been rejected|", GALTEVIO.Framework.EmailV2.EmailType.MediaBroadcastOrder)
                                .from = userEmail
                                .sendMail("approvals")
                                ' send to submitter too, if it's different
                                If OverrideBlank(oData("CreatedByKey"), 0, "") <> OverrideBlank(oData("SubmittedByKey"), 0, "") Then
                                    Dim oUser2 As DataRow = GetUserRow(OverrideBlank(oData("SubmittedByKey"), 0, ""))
                                    If IsNothing(oUser2) = False Then
                                        If OverrideNull(oUser2("Email")).Length > 0 Then
                                            .clearRecipients()
                                            .addTo(oUser2("Email"))
                                            .sendMail("approvals")
                                        End If
                                    End If
                                End If
                            End If
                        End With
                    End If
                End If
            End If
        End If

        ' The rejection notification is raised only when no error was recorded.
        If errorsExist = False Then
            ' Handle Notifications
            notificationApprovalStatusUpdate(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.MediaBroadcastOrder, lKey, "rejected")
        End If

        Return setResponse()
    End Function
    ''' <summary>
    ''' Unlike approve and reject, this method reads the key, number and amounts from the "header"
    ''' sub-object of the request. The status is reset only when AppliedCost and AmountBilled are
    ''' both 0. Otherwise nothing is written, nothing is logged, and the response carries no error.
    ''' </summary>
    Public Function unapprove(ByVal request As ASObject) As ASObject

        If initRequest(request, True) = False Then
            Return response
        End If

        Dim lKey As Long = OverrideBlank(parms.Item("header")("PurchaseOrderKey"), 0, "")

        ' Check access
        If checkAccess("tPurchaseOrder", lKey, , True) = False Then Return setResponseAccessDenied()

        Dim sNumber As String = OverrideBlank(parms.Item("header")("PurchaseOrderNumber"), "")

        If OverrideBlank(parms.Item("header")("AppliedCost"), 0, "") = 0 And OverrideBlank(parms.Item("header")("AmountBilled"), 0, "") = 0 Then
            d.RemoveParameters()
            ' The key is passed as the raw header value through DBValue rather than as lKey,
            ' although both come from the same header field.
            d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, DBValue(parms.Item("header")("PurchaseOrderKey")))
            d.AddParameter("@Status", SqlDbType.SmallInt, 16, 1)
            d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, DBNull.Value)
            d.AddParameter("@ApprovalComments", DBNull.Value)
            d.ExecNonQuery("sptPurchaseOrderUpdateStatus")

            If d.ReturnValue < 0 Then
                ' A return of -2 maps to client error -312 and -1 to -311; other negative codes
                ' add no error.
                Select Case d.ReturnValue
                    Case -2
                        appendError("-312", "row")
                    Case -1
                        appendError("-311", "row")
                End Select
            Else
                Dim lProjectKey As Long = getOrderProject(lKey)

                ' Unlike approve and reject, this log entry also carries the header VendorID.
                LogEvent(companyKey, userKey, "Broadcast Order", lKey, "Unapproved", lProjectKey, "Broadcast Order " & sNumber & " was unapproved", sNumber, parms.Item("header")("VendorID"))

                POUpdatedRTN(lKey)
            End If
        End If

        Return setResponse()
    End Function
    ''' <summary>
    ''' Marks the order submitted, logs it, then finds the approvers for the order's amount, kind
    ''' and GL company. It notifies each approver in-app and sends all of them one shared email.
    ''' </summary>
    Public Function submitForApproval(ByVal request As ASObject) As ASObject

        If initRequest(request, True) = False Then
            Return response
        End If

        Dim lKey As Long = OverrideBlank(parms.Item("header")("PurchaseOrderKey"), 0, "")

        ' Check access
        If checkAccess("tPurchaseOrder", lKey, , True) = False Then Return setResponseAccessDenied()

        Dim lProjectKey As Long = getOrderProject(lKey)
        Dim sNumber As String = OverrideBlank(parms.Item("header")("PurchaseOrderNumber"), "")

        d.RemoveParameters()
        d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, OverrideBlank(parms.Item("header")("PurchaseOrderKey"), 0, ""))
        d.AddParameter("@Status", SqlDbType.SmallInt, 16, 2)
        d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, DBNull.Value)
        d.AddParameter("@ApprovalComments", DBNull.Value)
        ' Only this call passes SubmittedByKey, recording the current user as submitter; approve
        ' and reject later compare it with CreatedByKey to decide on a second email.
        d.AddParameter("@SubmittedByKey", userKey)
        d.ExecNonQuery("sptPurchaseOrderUpdateStatus")

        ' Logging and POUpdatedRTN follow directly; unlike the other status methods, this one does
        ' not branch on d.ReturnValue.
        LogEvent(companyKey, userKey, "Broadcast Order", lKey, "Submitted", lProjectKey, "Broadcast Order " & sNumber & " was submitted for approval", sNumber, parms.Item("header")("VendorID"))

        POUpdatedRTN(lKey)

        '----------------------------------------------------------------------------------------------	

        ' Determine notice recipients and send notices
        d.RemoveParameters()
        ' The approver list depends on the order total, kind and GL company, all taken from the
        ' header, with blanks turned into 0.
        d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        d.AddParameter("@OrderAmount", SqlDbType.Money, OverrideBlank(parms.Item("header")("TotalCost"), 0, ""))
        d.AddParameter("@Type", OverrideBlank(parms.Item("header")("POKind"), 0, ""))
        d.AddParameter("@GLCompanyKey", OverrideBlank(parms.Item("header")("GLCompanyKey"), 0, ""))

        Dim dv As DataView = d.ExecuteDataView("sptPurchaseOrderGetApproverList")

        ' Get some variables set up
        Dim r As DataRowView
        Dim pt As ASObject = New ASObject
        Dim c As New GALTEVIO.Framework.EmailV2(companyKey, userKey)

        ' When the header already names an approver, the view is narrowed to that user, e.g.
        ' ApprovedByKey 44 gives RowFilter "UserKey = 44". The filter is set before both loops
        ' below, so it limits the notifications and the email recipients alike.
        If OverrideBlank(parms.Item("header")("ApprovedByKey"), 0, "") > 0 Then
            dv.RowFilter = "UserKey = " & OverrideBlank(parms.Item("header")("ApprovedByKey"), 0, "")
        End If

        '----------------------------------------------------------------------------------------------

        'send notification to approvers
        For Each r In dv
            ' Each approver left in the view gets a notification count update and an API
            ' notification; a null UserKey is passed as 0.
            notificationCountUpdate(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.MediaBroadcastOrder, lKey, OverrideNull(r("UserKey"), 0), True)
            publishAPINotification(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.MediaBroadcastOrder, lKey, OverrideNull(r("UserKey"), 0))
        Next

        '----------------------------------------------------------------------------------------------				

        With c
            ' An empty parameter object is passed. All approvers are added as recipients of a
            ' single message, which is sent only when processEmailPage returns a positive result.
            Dim iResult As Integer = .processEmailPage(GALTEVIO.Framework.EmailV2.EmailType.MediaAOLApprover, lKey, pt)
            If iResult > 0 Then
                For Each r In dv
                    .addTo(OverrideNull(r("Email")), OverrideNull(r("UserName")))
                Next
                .subject = .localizeSubject("|36418|Broadcast Order: |", GALTEVIO.Framework.EmailV2.EmailType.MediaAOLApprover) & sNumber & _
                            .localizeSubject("|36419| has been sent to you for approval|", GALTEVIO.Framework.EmailV2.EmailType.MediaAOLApprover)
                Dim oUser As DataRow = GetUserRow(userKey)
                ' The sender is the current user's email, or the SystemEmail preference when that
                ' email is null.
                .from = OverrideNull(oUser("Email"), OverrideBlank(getPreference("SystemEmail")))
                .sendMail("approvals")
            End If
        End With

        Return setResponse()
    End Function
    ''' <summary>
    ''' Returns the order's project key; isnull turns a null ProjectKey into 0. The Long key is
    ''' concatenated into the SQL text rather than passed as a parameter.
    ''' </summary>
    Private Function getOrderProject(ByVal purchaseOrderKey As Long) As Long
        Dim strSQL As String
        Dim lProjectKey As Long = 0
        strSQL = "select isnull(ProjectKey,0) as ProjectKey from tPurchaseOrder (nolock) where PurchaseOrderKey = " & purchaseOrderKey
        d.RemoveParameters() 'to avoid older parameters which in multiple case might duplicate.
        lProjectKey = d.ExecScalar(CommandType.Text, strSQL)
        Return lProjectKey
    End Function
End Class
End Namespace
