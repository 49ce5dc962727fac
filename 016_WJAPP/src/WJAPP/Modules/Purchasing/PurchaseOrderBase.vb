' Handles remote requests for purchase orders: it lists them and moves an order through its status
' changes, which are submit, approve, reject and unapprove. Each public request method first calls
' initRequest, then checks rights or per-record access and reads the order row. It then calls
' sptPurchaseOrderUpdateStatus with a numeric status code, writes an event log entry and pushes a
' real-time update through POUpdatedRTN. Where it applies, it also emails the creator, the
' submitter or the approvers. All database work goes through the shared db object, so each command
' first clears its parameter list. Errors and tables collect in the inherited response, which
' setResponse returns.
Imports System.Collections.Generic
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Utilities
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports GALTEVIO.Framework.DBSecure
Imports GALTEVIO.Framework.EmailV2
Namespace WJAPP.Modules.Purchasing
Partial Public Class PurchaseOrder
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation

    ''' <summary>
    ''' Backing values for EntityName and EntityID, the labels this class exposes through its
    ''' IValidation role.
    ''' </summary>
    Private _EntityName As String = "Purchase Order"
    Private _EntityID As String = "PO Number"

    ''' <summary>
    ''' Instance shortcut used after each status change. It always passes POKind.InsertionOrder, so
    ''' the push goes to the "media.io" channel whatever the order's stored kind is. A deletion also
    ''' updates the approval notification with the "deleted" status.
    ''' </summary>
    Private Sub POUpdatedRTN(ByVal POKey As Long, Optional ByVal isDeleted As Boolean = False)
        POUpdatedRTN(companyKey, userKey, POKey, PurchaseOrder.POKind.InsertionOrder, isDeleted)
        If isDeleted Then
            Me.u.notificationApprovalStatusUpdate(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.PurchaseOrder, POKey, "deleted", True)
        End If
        '20130201 to update count of approval notification when PO is updated
    End Sub

    ''' <summary>
    ''' Builds an ASObject payload from the key, kind and deleted flag, and sends it with
    ''' realTimeNotification on a channel chosen by kind. For example, a call with the default kind
    ''' PurchaseOrder publishes {POKey, kind, isDeleted} on "purchasing.po".
    ''' </summary>
    Public Shared Sub POUpdatedRTN(companyKey As Long, loggedUserKey As Long, POKey As Long, Optional kind As PurchaseOrder.POKind = PurchaseOrder.POKind.PurchaseOrder, Optional isDeleted As Boolean = False)
        Dim WJUtilities = New GALTEVIO.Framework.Utilities()
        Dim data = New ASObject()

        data("POKey") = POKey
        data("kind") = kind
        data("isDeleted") = isDeleted

        Dim v2Url As String = ""

        ' InsertionOrder maps to "media.io" and BroadcastOrder to "media.bo". Any other kind falls
        ' to "purchasing.po".
        Select Case kind
            Case PurchaseOrder.POKind.InsertionOrder
                v2Url = "media.io"
            Case PurchaseOrder.POKind.BroadcastOrder
                v2Url = "media.bo"
            Case Else
                v2Url = "purchasing.po"
        End Select

        WJUtilities.realTimeNotification(companyKey, loggedUserKey, v2Url, data)
    End Sub

    ''' <summary>
    ''' Typed Object although the backing field is a String, so whatever is assigned is stored into
    ''' _EntityName as that string.
    ''' </summary>
    Public Property EntityName() As Object
        Get
            Return _EntityName
        End Get
        Set(ByVal Value As Object)
            _EntityName = Value
        End Set
    End Property
    Public Property EntityID() As Object
        Get
            Return _EntityID
        End Get
        Set(ByVal Value As Object)
            _EntityID = Value
        End Set
    End Property

    <AsDoc(Description:="Returns initial variables needed to display page", Returns:="Google defined page variables used to display page")> _
    Public Function init(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        ' A user holding any one of the four purchasing rights may open the page. Or is not
        ' short-circuiting, so all four hasRight calls run every time.
        If Not (hasRight("purch_viewpo") Or hasRight("purch_editpo") Or hasRight("purch_deletepo") Or hasRight("purch_editpo_approved")) Then
            Return setResponseAccessDenied()
        End If
        Dim keyName As String

        Dim checkAccessTypes As String

        Dim checkAccessWrite As String

        Dim firstSubscreen As String

        'Check for package setup and run if not done

        keyName = ""

        ' Comma-separated right names that packageSetup receives. They match the rights checked
        ' above.
        checkAccessTypes = "purch_viewpo,purch_editpo,purch_deletepo,purch_editpo_approved"

        checkAccessWrite = ""

        firstSubscreen = "displayPurchaseOrders"

        ' Package setup runs only while the "loaded" flag is not yet set. On later requests only
        ' setResponse runs.
        If Not loaded("loaded") Then packageSetup(data, keyName, checkAccessTypes, checkAccessWrite, firstSubscreen)

        Return setResponse()

    End Function

    <AsDoc(Description:="Returns list of current purchase orders")> _
    Public Function getList(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim SearchText As String = Me.u.OverrideBlank(parms("searchText"))

        ' Read as a String here but handed to searchPurchaseOrders, which takes a Long, so the
        ' text is converted implicitly on that call.
        Dim projectKey As String = Me.u.OverrideBlank(parms("projectKey"), 0, "")

        Dim dt As DataTable
        dt = searchPurchaseOrders(SearchText, projectKey)

        ' The client reads the result rows under the table name "purchaseorders".
        addTable(dt, "purchaseorders", "")

        Return setResponse()

    End Function

    Private Function searchPurchaseOrders(ByVal SearchText As String, ByVal ProjectKey As Long) As DataTable
        db.RemoveParameters()

        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@POKind", 0)
        db.AddParameter("@UserKey", DBNull.Value)
        db.AddParameter("@Search", Me.u.DBValue(SearchText))
        db.AddParameter("@ProjectKey", Me.u.DBValue(ProjectKey, 0))

        Dim dt As DataTable
        dt = db.ExecuteDataTable("sptPurchaseOrderGetAppList")

        Return dt

    End Function

    <AsDoc(Description:="Approve Purchase Order")> _
    Public Function approve(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        'OCX project will call this function only with  approval permission

        Dim POKey As Long = Me.u.OverrideBlank(parms("PurchaseOrderKey"), 0, "")
        ' Access is checked against the specific tPurchaseOrder record, not just a general right.
        If Not checkAccess("tPurchaseOrder", POKey) Then
            Return setResponseAccessDenied()
        End If

        ' The row is read before the status update, so the creator and submitter keys used for
        ' email come from the order as it stood before approval.
        Dim dr As DataRow = dbPO.GetOrderRow(POKey)

        Dim PONumber As String = Me.u.OverrideBlank(dr("PurchaseOrderNumber"))
        Dim paramPOKind As Integer = Me.u.OverrideBlank(dr("POKind"), 0, "")
        Dim PurchaseOrderKind As String = getOrderType(paramPOKind)
        Dim ApprovalComments As String = Me.u.OverrideBlank(parms("ApprovalComments"))

        db.RemoveParameters()
        db.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, POKey)
        ' Status 4 marks approval. The other methods send 3 for rejected, 2 for submitted and 1 to
        ' return the order to unapproved.
        db.AddParameter("@Status", SqlDbType.SmallInt, 16, 4)  '4-Approved
        db.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, userKey)
        db.AddParameter("@ApprovalComments", ApprovalComments)
        db.ExecNonQuery("sptPurchaseOrderUpdateStatus")

        'In store procedure, update the status and amount billed in sptTime updated;
        Dim result As Long = db.ReturnValue
        ' A negative return value means the procedure failed. Only -101 is turned into an error.
        ' Any other negative code adds no error, so errorsExist stays false and the
        ' approval-status notification below still runs.
        If result < 0 Then
            Select Case result
                Case -101
                    appendError("-101", "row")     'Record not exists anymore !
                Case Else
            End Select
        Else

            Dim projectKey As Long = getOrderProject(POKey)
            ' The log text is the order kind, the number and "was approved", with the comment
            ' appended only when one was given. For example, kind K, number 100 and comment "ok"
            ' give "K 100 was approved with this comment: ok".
            dbPO.LogEvent(companyKey, userKey, PurchaseOrderKind, POKey, "Approved", projectKey, PurchaseOrderKind & " " & PONumber & " was approved" & IIf(ApprovalComments.Length > 0, " with this comment: " & ApprovalComments, ""), PONumber)
            'Real time notification
            POUpdatedRTN(POKey)

            'Notification to submittor and original creator if not the same as the submittor
            Dim BroadcastApprovalNotification As Boolean = False
            ' The creator is emailed only when all three hold: a creator key above 0, a creator
            ' who is not the approving user, and no NoApprovalNotification flag in the request.
            ' And evaluates every condition, and CreatedByKey is read twice.
            If Me.u.OverrideBlank(dr("CreatedByKey"), 0, "") > 0 And Me.u.OverrideBlank(dr("CreatedByKey"), 0, "") <> userKey And Not Me.u.OverrideBlank(parms("NoApprovalNotification"), False, "") Then
                BroadcastApprovalNotification = True
            End If

            If BroadcastApprovalNotification Then

                Dim drU As DataRow = dbPO.GetUserRow(Me.u.OverrideBlank(dr("CreatedByKey"), 0, ""))
                If Not IsNothing(drU) Then
                    If Me.u.OverrideNull(drU("Email")).Length > 0 Then

                        Dim email As New EmailV2(companyKey, userKey)

                        With email
                            ' Prepares the body for the PO_Approval_Request type. A count of 0
                            ' means no content was produced, and then no email is sent to either
                            ' the creator or the submitter.
                            Dim emailContentNum As Integer = .processEmailPage(EmailV2.EmailType.PO_Approval_Request, POKey)
                            If emailContentNum > 0 Then

                                ' Generates the order report. MapPath needs HttpContext.Current,
                                ' so this branch works only inside a web request, and the file is
                                ' looked up under report_files.
                                Dim reportresult = getReportFile(request, POKey, 0, 0, 0)

                                Dim filePath As String = HttpContext.Current.Server.MapPath("report_files/" & reportresult)

                                .addTo(drU("Email"))
                                ' The subject is built from two localized fragments with the order
                                ' number between them.
                                .subject = .localizeSubject("|36428|Purchase Order: |", EmailV2.EmailType.PO_Approval_Request) & PONumber & .localizeSubject("|36416| has been approved|", EmailV2.EmailType.PO_Approval_Request)
                                .from = userEmail
                                .addAttachment(filePath)
                                .sendMail("approvals")

                                ' When the submitter differs from the creator, the message already
                                ' built is sent again. clearRecipients followed by addTo points
                                ' this second send at the submitter alone.
                                If Not Me.u.OverrideBlank(dr("CreatedByKey"), 0, "") = Me.u.OverrideBlank(dr("SubmittedByKey"), 0, "") Then
                                    Dim drS As DataRow = dbPO.GetUserRow(Me.u.OverrideBlank(dr("SubmittedByKey"), 0, ""))
                                    If Not IsNothing(drS) Then
                                        If Me.u.OverrideNull(drS("Email")).Length > 0 Then
                                            .clearRecipients()
                                            .addTo(drS("Email"))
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

        ' Runs whenever no error was appended, including after a negative return value other than
        ' -101.
        If Not errorsExist Then
            Me.u.notificationApprovalStatusUpdate(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.PurchaseOrder, POKey, "approved", False)
        End If

        Return setResponse()

    End Function

    <AsDoc(Description:="Reject Purchase Order")> _
    Public Function reject(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        'OCX project will call this function only with  approval permission

        Dim POKey As Long = Me.u.OverrideBlank(parms("PurchaseOrderKey"), 0, "")
        If Not checkAccess("tPurchaseOrder", POKey) Then
            Return setResponseAccessDenied()
        End If

        ' As in approve, the order row is captured before the status changes.
        Dim dr As DataRow = dbPO.GetOrderRow(POKey)
        Dim PONumber As String = Me.u.OverrideBlank(dr("PurchaseOrderNumber"), "")
        Dim paramPOKind As Integer = Me.u.OverrideBlank(dr("POKind"), 0, "")
        Dim PurchaseOrderKind As String = getOrderType(paramPOKind)

        Dim ApprovalComments As String = Me.u.OverrideBlank(parms("ApprovalComments"))

        db.RemoveParameters()
        db.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, POKey)
        ' Status 3 marks rejection. The user key still goes in @ApprovedByKey as the person who
        ' decided.
        db.AddParameter("@Status", SqlDbType.SmallInt, 16, 3)  '3-Rejected
        db.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, userKey)
        db.AddParameter("@ApprovalComments", ApprovalComments)
        db.ExecNonQuery("sptPurchaseOrderUpdateStatus")

        'In store procedure, update the status and amount billed in sptTime updated;
        Dim result As Long = db.ReturnValue
        If result < 0 Then
            Select Case result
                Case -101
                    appendError("-101", "row")     'Record not exists anymore !
                Case Else
            End Select
        Else

            Dim projectKey As Long = getOrderProject(POKey)

            dbPO.LogEvent(companyKey, userKey, PurchaseOrderKind, POKey, "Rejected", projectKey, PurchaseOrderKind & " " & PONumber & " was rejected" & IIf(ApprovalComments.Length > 0, " with this comment: " & ApprovalComments, ""), PONumber)

            'Real time notification
            POUpdatedRTN(POKey)

            'Notification to submittor
            Dim BroadcastApprovalNotification As Boolean = False
            ' Unlike approve, a rejection email is not held back by a NoApprovalNotification flag.
            ' Only the creator key checks apply.
            If Me.u.OverrideBlank(dr("CreatedByKey"), 0, "") > 0 And Me.u.OverrideBlank(dr("CreatedByKey"), 0, "") <> userKey Then
                BroadcastApprovalNotification = True
            End If

            If BroadcastApprovalNotification Then

                Dim drU As DataRow = dbPO.GetUserRow(Me.u.OverrideBlank(dr("CreatedByKey"), 0, ""))

                Dim args As New ASObject

                Dim email As New EmailV2(companyKey, userKey)

                If Not IsNothing(drU) Then
                    If Me.u.OverrideNull(drU("Email")).Length > 0 Then


                        With email
                            ' Action 2 is passed to processEmailPage so the shared
                            ' PO_Approval_Request template produces its rejection content. No
                            ' report is attached here.
                            args("action") = 2
                            Dim emailContentNum As Integer = .processEmailPage(EmailV2.EmailType.PO_Approval_Request, POKey, args)
                            If emailContentNum > 0 Then
                                .addTo(drU("Email"))
                                .subject = .localizeSubject("|36428|Purchase Order: |", EmailV2.EmailType.PO_Approval_Request) & PONumber & .localizeSubject("|36417| has been rejected|", EmailV2.EmailType.PO_Approval_Request)
                                .from = userEmail
                                .sendMail("approvals")


                                ' Sends the same rejection message to the submitter when the
                                ' submitter is someone other than the creator.
                                If Not Me.u.OverrideBlank(dr("CreatedByKey"), 0, "") = Me.u.OverrideBlank(dr("SubmittedByKey"), 0, "") Then
                                    Dim drS As DataRow = dbPO.GetUserRow(Me.u.OverrideBlank(dr("SubmittedByKey"), 0, ""))
                                    If Not IsNothing(drS) Then
                                        If Me.u.OverrideNull(drS("Email")).Length > 0 Then
                                            .clearRecipients()
                                            .addTo(drS("Email"))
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

        ' Updates the approval notification with "rejected" under the same no-error rule as
        ' approve.
        If Not errorsExist Then
            Me.u.notificationApprovalStatusUpdate(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.PurchaseOrder, POKey, "rejected", False)
        End If

        Return setResponse()
    End Function

    <AsDoc(Description:="Unapprove Purchase Order")> _
    Public Function unapprove(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        'OCX project will call this function only with  approval permission
        Dim POKey As Long = Me.u.OverrideBlank(parms("header")("PurchaseOrderKey"), 0, "")
        If Not checkAccess("tPurchaseOrder", POKey) Then
            Return setResponseAccessDenied()
        End If

        Dim dr As DataRow = dbPO.GetOrderRow(POKey)
        Dim PONumber As String = Me.u.OverrideBlank(dr("PurchaseOrderNumber"))
        Dim paramPOKind As Integer = Me.u.OverrideBlank(dr("POKind"), 0, "")
        Dim PurchaseOrderKind As String = getOrderType(paramPOKind)

        ' An order can be unapproved only while both its applied cost and amount billed are 0.
        ' Otherwise nothing is changed, no error is added, and a plain response is returned.
        If Me.u.OverrideBlank(dr("AppliedCost"), 0, "") = 0 And Me.u.OverrideBlank(dr("AmountBilled"), 0, "") = 0 Then
            db.RemoveParameters()
            db.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, POKey)
            ' Status 1 returns the order to its pre-submission state. The approver and the
            ' comments are cleared by sending DBNull.
            db.AddParameter("@Status", SqlDbType.SmallInt, 16, 1)
            db.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, DBNull.Value)
            db.AddParameter("@ApprovalComments", DBNull.Value)
            db.ExecNonQuery("sptPurchaseOrderUpdateStatus")

            'In store procedure, update the status and amount billed in sptTime updated;
            Dim result As Long = db.ReturnValue
            ' Return code -1 maps to error "-311" and -2 to "-312". Other negative codes add no
            ' error.
            If result < 0 Then
                Select Case result
                    Case -1
                        appendError("-311", "row")     'Record not exists anymore !
                    Case -2
                        appendError("-312", "row")
                    Case Else
                End Select
            Else

                Dim projectKey As Long = getOrderProject(POKey)
                ' The vendor's ID is looked up from the company row of the order's VendorKey and
                ' passed to LogEvent.
                Dim VendorID As String = Me.u.OverrideBlank(dbPO.GetCompanyRow(dr("VendorKey"))("VendorID"))

                dbPO.LogEvent(companyKey, userKey, PurchaseOrderKind, POKey, "Unapproved", projectKey, PurchaseOrderKind & " " & PONumber & " was unapproved", PONumber, VendorID)
                'Real time notification
                POUpdatedRTN(POKey)

            End If
        End If

        Return setResponse()

    End Function

    <AsDoc(Description:="Submit for Approval Purchase Order")> _
    Public Function submitForApproval(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim POKey As Long = Me.u.OverrideBlank(parms("PurchaseOrderKey"), 0, "")
        If Not checkAccess("tPurchaseOrder", POKey) Then
            Return setResponseAccessDenied()
        End If

        '20150305 - this function will include the broadcasting message
        Dim dr As DataRow = dbPO.GetOrderRow(POKey)

        Dim PONumber As String = Me.u.OverrideBlank(dr("PurchaseOrderNumber"))
        Dim paramPOKind As Integer = Me.u.OverrideBlank(dr("POKind"), 0, "")
        Dim PurchaseOrderKind As String = getOrderType(paramPOKind)
        Dim ApprovalComments As String = Me.u.OverrideBlank(parms("ApprovalComments"))

        db.RemoveParameters()
        db.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, POKey)
        ' Status 2 marks the order as submitted, and the current user is recorded in
        ' @SubmittedByKey.
        db.AddParameter("@Status", SqlDbType.SmallInt, 16, 2)
        db.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, DBNull.Value)
        db.AddParameter("@ApprovalComments", ApprovalComments)
        db.AddParameter("@SubmittedByKey", userKey)
        ' Unlike approve, reject and unapprove, this method does not examine the procedure's
        ' return value. The logging and notifications below follow directly.
        db.ExecNonQuery("sptPurchaseOrderUpdateStatus")

        Dim projectKey As Long = getOrderProject(POKey)

        Dim VendorID As String = Me.u.OverrideBlank(dbPO.GetCompanyRow(dr("VendorKey"))("VendorID"))

        dbPO.LogEvent(companyKey, userKey, PurchaseOrderKind, POKey, "Submitted", projectKey, PurchaseOrderKind & " " & PONumber & " was submitted for approval" & IIf(ApprovalComments.Length > 0, " with this comment: " & ApprovalComments, ""), PONumber, VendorID)

        'Real time notification
        POUpdatedRTN(POKey)

        'Notification to approver
        Dim glCompanyKey As Long = Me.u.OverrideBlank(dr("GLCompanyKey"), 0, "")
        ' The approval amount is the order total converted by its exchange rate, with 1.0 given as
        ' the fallback rate. For example, 1000 × 1.25 sends 1250 as @OrderAmount.
        Dim totalCost As Double = Me.u.OverrideBlank(dr("TotalCost"), 0.0, "", 6) * Me.u.OverrideBlank(dr("ExchangeRate"), 1.0, "", 6)

        Dim approver As Long = Me.u.OverrideBlank(dr("ApprovedByKey"), 0, "")

        db.RemoveParameters()
        db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        db.AddParameter("@OrderAmount", SqlDbType.Money, totalCost)
        db.AddParameter("@Type", paramPOKind)
        db.AddParameter("@GLCompanyKey", glCompanyKey)
        ' Approvers are listed by company, amount, order kind and GL company, so different totals
        ' or kinds can produce different approver lists.
        Dim dv As DataView = db.ExecuteDataView("sptPurchaseOrderGetApproverList")
        Dim email As New EmailV2(companyKey, userKey)

        '20121112 multiple approver should get individual email

        'need to find out the approver of this PO
        If approver > 0 Then
            ' If the order already names an approver, the view is narrowed to that user, for
            ' example "UserKey = 57". Otherwise everyone on the list is notified. The filter stays
            ' on the view for both loops below.
            dv.RowFilter = "UserKey = " & approver
        End If

        Dim drapp As DataRowView

        For Each drapp In dv
            ' Every approver in the filtered view gets a notification-count update and an API
            ' notification, whether or not the email below is sent.
            u.notificationCountUpdate(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.PurchaseOrder, POKey, Me.u.OverrideNull(drapp.Item("UserKey"), 0), True, False)
            u.publishAPINotification(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.PurchaseOrder, POKey, Me.u.OverrideNull(drapp.Item("UserKey"), 0))
        Next

        With email

            Dim emailContentNum As Integer = .processEmailPage(EmailV2.EmailType.PO_Ready_for_Approval, POKey)
            If emailContentNum > 0 Then
                ' Every row of the filtered view is added as a recipient before a single sendMail
                ' call.
                For Each drapp In dv
                    .addTo(Me.u.OverrideNull(drapp("Email")), Me.u.OverrideNull(drapp("UserName")))
                Next
                .subject = PurchaseOrderKind & .localizeSubject("|36429|: |", EmailV2.EmailType.PO_Ready_for_Approval) & PONumber & .localizeSubject("|36419| has been sent to you for approval|", EmailV2.EmailType.PO_Ready_for_Approval)
                .from = userEmail
                .sendMail("approvals")
            End If

        End With

        Return setResponse()

    End Function

    ''' <summary>
    ''' Returns the order's project key through a parameterized text query. isnull turns an order
    ''' without a project into 0, and the read is done with nolock.
    ''' </summary>
    Function getOrderProject(ByVal purchaseOrderKey As Long) As Long
        db.RemoveParameters()
        db.AddParameter("@purchaseOrderKey", purchaseOrderKey)
        Dim projectKey As Long = 0
        Dim sql As String = "select isnull(ProjectKey,0) as ProjectKey from tPurchaseOrder (nolock) where PurchaseOrderKey = @purchaseOrderKey"
        projectKey = db.ExecScalar(CommandType.Text, sql)
        Return projectKey
    End Function


End Class

End Namespace
