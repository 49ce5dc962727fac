' Serves remote requests for insertion orders: it lists them and moves an order through approval
' states by calling one status procedure with different codes (2 submitted, 4 approved, 3
' rejected, 1 when unapproving). Each public method first calls initRequest, and most then check
' access to the order. After the status change the method logs an event against the order's
' project, calls POUpdatedRTN and sends notifications or emails. The shared data helper d is
' reused for every query, so each query clears its parameters first. getOrderProject also resets
' d, so approve and reject read d.ReturnValue before calling it.
Imports System.Web
Imports GALTEVIO.Framework.Utilities
Imports wjf = com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Media
Partial Public Class InsertionOrder
	Inherits GALTEVIO.Framework.RemoteObjectHandler
	Implements GALTEVIO.Framework.IValidation

    ''' <summary>
    ''' The properties below expose these labels as Object, so any value assigned through them is
    ''' converted to String when stored.
    ''' </summary>
    Private _EntityName As String = "Insertion Order"
    Private _EntityID As String = "IO Number"
    ''' <summary>
    ''' Set only by the constructors, and False unless the Boolean constructor is given True.
    ''' </summary>
    Private _forAPI As Boolean = False

    Public Property EntityName As Object
        Get
            Return _EntityName
        End Get
        Set(ByVal value As Object)
            _EntityName = value
        End Set
    End Property

    Public Property EntityID As Object
        Get
            Return _EntityID
        End Get
        Set(ByVal value As Object)
            _EntityID = value
        End Set
    End Property

    Sub New()
        _forAPI = False
    End Sub

    Sub New(ByVal forAPI As Boolean)
        _forAPI = forAPI
    End Sub

    ''' <summary>
    ''' A caller needs at least the listed insertion order rights to get past the check.
    ''' packageSetup runs only when loaded("loaded") reports False, so a repeated init can skip the
    ''' setup.
    ''' </summary>
    Function init(ByVal request As wjf.ASObject) As wjf.ASObject
        If Not Me.initRequest(request) Then Return response

        'rights
        If Not Me.hasRight("media_editio,media_editio_approved,media_viewio") Then Return Me.setResponseAccessDenied()

        Dim UserGroupKey As String = ""
        Dim ProductType As String = "media_editio"
        Dim ModuleTab As String = ""
        Dim DisplayFunction As String = "displayInsertionOrders"

        If Not Me.loaded("loaded") Then
            Me.packageSetup(data, UserGroupKey, ProductType, ModuleTab, DisplayFunction, "")
        End If

        Return setResponse()
    End Function

    Function getList(ByVal request As wjf.ASObject) As wjf.ASObject
        If Not Me.initRequest(request) Then Return response

        ' A missing projectKey falls back to 0. The String is converted to Long when it is passed
        ' to searchPurchaseOrders, so "42" becomes 42 and a non-numeric value fails there.
        Dim _searchText As String = u.OverrideBlank(parms.Item("searchText"))
        Dim _projectKey As String = u.OverrideBlank(parms.Item("projectKey"), 0, "")

        dt = searchPurchaseOrders(_searchText, _projectKey)
        Me.addTable(dt, "purchaseorders")

        Return setResponse()

    End Function

    ''' <summary>
    ''' Searches purchase orders for the current company with kind fixed at 1 and no user filter.
    ''' The result is stored in the shared dt field as well as being returned.
    ''' </summary>
    Private Function searchPurchaseOrders(ByVal SearchText As String, ByVal ProjectKey As Long) As DataTable

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", Me.companyKey)
        d.AddParameter("@POKind", 1L)
        d.AddParameter("@UserKey", DBNull.Value)
        d.AddParameter("@Search", u.DBValue(SearchText))
        ' The 0 passed to u.DBValue with the project key lets a key of 0 be sent as the no-project
        ' value rather than as a real key.
        d.AddParameter("@ProjectKey", u.DBValue(ProjectKey, 0))

        dt = d.ExecuteDataTable("sptPurchaseOrderGetAppList")

        Return dt
    End Function

    ''' <summary>
    ''' Sets the order to status 4, records the approver and comments, then logs the event and
    ''' emails the creator and, if different, the submitter. The final approval-status notification
    ''' runs only when no error was appended.
    ''' </summary>
    Public Function approve(ByVal request As wjf.ASObject) As wjf.ASObject
        If Not Me.initRequest(request) Then Return response

        Dim _OrderKey As Long = u.OverrideBlank(parms.Item("PurchaseOrderKey"), 0, "")

        If Not Me.checkAccess("tPurchaseOrder", _OrderKey) Then Return Me.setResponseAccessDenied()

        Dim OrderNumber As String = u.OverrideBlank(parms.Item("PurchaseOrderNumber"), "")
        Dim AppComments As String = u.OverrideBlank(parms.Item("ApprovalComments"))

        Dim sendEmail As Boolean


        ' The order row is read before the status update because its CreatedByKey and
        ' SubmittedByKey decide who gets the second email.
        Dim _POrow As DataRow = f.GetOrderRow(_OrderKey)

        d.RemoveParameters()
        d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, _OrderKey)
        d.AddParameter("@Status", SqlDbType.SmallInt, 16, 4)
        d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, Me.userKey)
        d.AddParameter("@ApprovalComments", AppComments)

        d.ExecNonQuery("sptPurchaseOrderUpdateStatus")
        ' A return of -101 appends an error. A return of -1 appends none, so the closing
        ' notification update still runs even though the status was left unchanged.
        If d.ReturnValue < 0 Then
            Select Case d.ReturnValue
                Case -101
                    Me.appendError("-101", "row")
                Case -1
                    'the CurrentStatus parameter is not what is in the database -
                    'do not update
            End Select
        Else
            Dim _projectKey As Long = getOrderProject(_OrderKey)

            f.LogEvent(Me.companyKey, Me.userKey, "Insertion Order", _OrderKey, "Approved", _projectKey, "Insertion Order " & OrderNumber & " was approved" & IIf(AppComments.Length > 0, " with this comment: " & AppComments, ""), OrderNumber)

            'update order online booking
            POUpdatedRTN(_OrderKey)

            'check if we should send email
            sendEmail = False
            ' An email goes only to a real creator (key above 0) who is not the approver and when
            ' NoApprovalNotification is not set. For example, CreatedByKey 15 and userKey 15 send
            ' nothing. The checks use And, so all three are evaluated.
            If u.OverrideBlank(parms.Item("CreatedByKey"), 0, "") > 0 And u.OverrideBlank(parms.Item("CreatedByKey"), 0, "") <> Me.userKey And Not u.OverrideBlank(parms.Item("NoApprovalNotification"), False, "") Then
                sendEmail = True
            End If

            If sendEmail Then

                ' CLng on the raw parameter is safe here because the test above already proved the
                ' key converts to a positive number.
                Dim _drUser As DataRow = f.GetUserRow(CLng(parms.Item("CreatedByKey")))

                If Not IsNothing(_drUser) Then
                    If u.OverrideNull(_drUser("Email")).Length > 0 Then

                        Dim Context As New wjf.ASObject

                        'send email
                        Dim Email As New GALTEVIO.Framework.EmailV2(Me.companyKey, Me.userKey)
                        With Email
                            ' Recipients, subject and attachment are set only when
                            ' processEmailPage returns a positive count, meaning the template was
                            ' filled for this order.
                            If .processEmailPage(GALTEVIO.Framework.EmailV2.EmailType.OrderApproval, _OrderKey, Nothing) > 0 Then
                                'the template file was found located and 
                                'the variables have been substituted - send it
                                Dim attachment As String = HttpContext.Current.Server.MapPath("report_files/" & getReportFile(request, CStr(_OrderKey), 0, 0, 0))
                                .addTo(_drUser("Email"), "")

                                ' The subject is built from two localized fragments around the
                                ' order number, for example "Insertion Order: " & "IO-7" & " has
                                ' been approved".
                                .subject = .localizeSubject("|36420|Insertion Order: |", GALTEVIO.Framework.EmailV2.EmailType.OrderApproval) & OrderNumber & .localizeSubject("|36416| has been approved|", GALTEVIO.Framework.EmailV2.EmailType.OrderApproval)

                                .from = Me.userEmail

                                .addAttachment(attachment)
                                .sendMail("approvals")

                                ' The submitter gets a copy only when they differ from the
                                ' creator. clearRecipients removes the creator first, so the
                                ' creator is not sent the message twice, while the subject, sender
                                ' and attachment are reused.
                                If (u.OverrideBlank(_POrow("CreatedByKey"), 0, "") <> u.OverrideBlank(_POrow("SubmittedByKey"), 0, "")) Then

                                    'now send it to the person that submitted
                                    Dim _drUser2 As DataRow = f.GetUserRow(u.OverrideBlank(_POrow("SubmittedByKey"), 0, ""))

                                    If Not IsNothing(_drUser2) Then
                                        If u.OverrideNull(_drUser2("Email")).Length > 0 Then
                                            .clearRecipients()
                                            .addTo(_drUser2("Email"), "")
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

        ' Skipped after a -101 result, because that path appended an error.
        If Not errorsExist() Then
            u.notificationApprovalStatusUpdate(companyKey, userKey, NotificationType.InsertionOrder, _OrderKey, "approved")
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Mirrors approve with status 3. It ignores NoApprovalNotification, passes action 2 to the
    ''' template, adds no attachment, and sends the message from the creator's own address.
    ''' </summary>
    Public Function reject(ByVal request As wjf.ASObject) As wjf.ASObject
        If Not Me.initRequest(request) Then Return response

        Dim _OrderKey As Long = u.OverrideBlank(parms.Item("PurchaseOrderKey"), 0, "")
        If Not Me.checkAccess("tPurchaseOrder", _OrderKey) Then Return Me.setResponseAccessDenied()

        Dim OrderNumber As String = u.OverrideBlank(parms.Item("PurchaseOrderNumber"), "")
        Dim AppComments As String = u.OverrideBlank(parms.Item("ApprovalComments"))

        ' Read before the update so the submitter comparison below sees the creator and submitter
        ' keys.
        Dim _POrow As DataRow = f.GetOrderRow(_OrderKey)

        'get the order
        'update the status of rejected

        d.RemoveParameters()
        d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, _OrderKey)
        d.AddParameter("@Status", SqlDbType.SmallInt, 16, 3)
        d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, Me.userKey)
        d.AddParameter("@ApprovalComments", AppComments)

        d.ExecNonQuery("sptPurchaseOrderUpdateStatus")
        If d.ReturnValue < 0 Then
            Select Case d.ReturnValue
                Case -101
                    Me.appendError("-101", "row")
                Case -1
                    'the CurrentStatus parameter is not what is in the database -
                    'do not update
            End Select
        Else
            Dim _projectKey As Long = getOrderProject(_OrderKey)

            f.LogEvent(Me.companyKey, Me.userKey, "Insertion Order", _OrderKey, "Rejected", _projectKey, "Insertion Order " & OrderNumber & " was rejected" & IIf(AppComments.Length > 0, " with this comment: " & AppComments, ""), OrderNumber)

            'update order online booking
            POUpdatedRTN(_OrderKey)

            'check if we should send email
            Dim sendEmail As Boolean = False

            ' Unlike approve, there is no opt-out flag here: any creator other than the rejecting
            ' user is emailed.
            If u.OverrideBlank(parms.Item("CreatedByKey"), 0, "") > 0 And u.OverrideBlank(parms.Item("CreatedByKey"), 0, "") <> Me.userKey Then
                sendEmail = True
            End If

            If sendEmail Then
                Dim _drUser As DataRow = f.GetUserRow(CLng(parms.Item("CreatedByKey")))

                Dim Email As New GALTEVIO.Framework.EmailV2(Me.companyKey, Me.userKey)
                Dim Context As New wjf.ASObject

                If Not IsNothing(_drUser) Then
                    If u.OverrideNull(_drUser("Email")).Length > 0 Then
                        With Email
                            ' The action value of 2 is handed to processEmailPage in Context and
                            ' is the only input that makes the shared OrderApproval template
                            ' differ from the approval email.
                            Context.Item("action") = 2

                            If .processEmailPage(GALTEVIO.Framework.EmailV2.EmailType.OrderApproval, _OrderKey, Context) > 0 Then
                                .addTo(_drUser("Email"), "")

                                .subject = .localizeSubject("|36420|Insertion Order: |", GALTEVIO.Framework.EmailV2.EmailType.OrderApproval) & OrderNumber & .localizeSubject("|36417| has been rejected|", GALTEVIO.Framework.EmailV2.EmailType.OrderApproval)
                                ' The sender is the creator's address, so the creator's copy
                                ' appears to come from themselves.
                                .from = _drUser("Email")

                                .sendMail("approvals")

                                ' Same second-recipient rule as in approve: the submitter is
                                ' emailed only when they are not the creator, after the creator
                                ' has been cleared from the recipients.
                                If (u.OverrideBlank(_POrow("CreatedByKey"), 0, "") <> u.OverrideBlank(_POrow("SubmittedByKey"), 0, "")) Then

                                    'now send it to the person that submitted
                                    Dim _drUser2 As DataRow = f.GetUserRow(u.OverrideBlank(_POrow("SubmittedByKey"), 0, ""))

                                    If Not IsNothing(_drUser2) Then
                                        If u.OverrideNull(_drUser2("Email")).Length > 0 Then
                                            .clearRecipients()
                                            .addTo(_drUser2("Email"), "")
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

        If Not errorsExist() Then
            u.notificationApprovalStatusUpdate(companyKey, userKey, NotificationType.InsertionOrder, _OrderKey, "rejected")
        End If

        'Response
        Return setResponse()
    End Function

    ''' <summary>
    ''' Returns an approved order to status 1 and clears the approver and comments. Unlike the other
    ''' actions, its parameters come from the nested "header" object.
    ''' </summary>
    Public Function unapprove(ByVal request As wjf.ASObject) As wjf.ASObject
        If Not Me.initRequest(request) Then Return response

        Dim _OrderKey As Long = u.OverrideBlank(parms("header").Item("PurchaseOrderKey"), 0, "")
        If Not Me.checkAccess("tPurchaseOrder", _OrderKey) Then Return Me.setResponseAccessDenied()

        Dim OrderNumber As String = u.OverrideBlank(parms("header").Item("PurchaseOrderNumber"), "")

        ' Proceeds only when both AppliedCost and AmountBilled are 0. Otherwise nothing is updated
        ' and no error is added, so the caller gets an ordinary response.
        If u.OverrideBlank(parms("header").Item("AppliedCost"), 0, "") = 0 And u.OverrideBlank(parms("header").Item("AmountBilled"), 0, "") = 0 Then
            ' continue flow as no media have been paid yet

            d.RemoveParameters()
            ' The key is passed through u.DBValue from the raw header value rather than from
            ' _OrderKey, so a blank key goes to the procedure in DBValue's form rather than as 0.
            d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(parms("header").Item("PurchaseOrderKey")))
            d.AddParameter("@Status", SqlDbType.SmallInt, 16, 1)
            d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, DBNull.Value)
            d.AddParameter("@ApprovalComments", DBNull.Value)

            d.ExecNonQuery("sptPurchaseOrderUpdateStatus")
            If d.ReturnValue < 0 Then
                ' The procedure's codes are translated into this module's error codes: -2 becomes
                ' -312 and -1 becomes -311. Any other negative value appends nothing.
                Select Case d.ReturnValue
                    Case -2
                        'cannot unapprove the order - no payments made.
                        Me.appendError("-312", "row")
                    Case -1
                        'the CurrentStatus parameter is not what is in the database -
                        'do not update
                        Me.appendError("-311", "row")
                End Select
            Else
                ' Logging and the booking update happen only after a non-negative return, so a
                ' refused unapprove leaves no event.
                Dim _projectKey As Long = getOrderProject(_OrderKey)

                f.LogEvent(Me.companyKey, Me.userKey, "Insertion Order", _OrderKey, "Unapproved", _projectKey, "Insertion Order " & OrderNumber & " was unapproved", OrderNumber, parms("header").Item("VendorID"))

                'update order online booking
                POUpdatedRTN(_OrderKey)
            End If
        Else
            ' should not get here as app should disable
        End If

        'Response
        Return setResponse()
    End Function

    ''' <summary>
    ''' Sets the order to status 2 and records the current user as submitter. It then notifies and
    ''' emails every approver whose scope covers the order.
    ''' </summary>
    Public Function submitForApproval(ByVal request As wjf.ASObject) As wjf.ASObject
        If Not Me.initRequest(request) Then Return response

        Dim _OrderKey As Long = u.OverrideBlank(parms("header").Item("PurchaseOrderKey"), 0, "")

        If Not Me.checkAccess("tPurchaseOrder", _OrderKey) Then Return Me.setResponseAccessDenied()

        ' The project is read before the status update. Because the update's return value is never
        ' checked, the log, notifications and emails below run even if the procedure refused the
        ' change.
        Dim _projectKey As Long = getOrderProject(_OrderKey)

        Dim OrderNumber As String = u.OverrideBlank(parms("header").Item("PurchaseOrderNumber"), "")
        Dim _dv As DataView

        d.RemoveParameters()
        d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.OverrideBlank(parms("header").Item("PurchaseOrderKey"), 0, ""))
        d.AddParameter("@Status", SqlDbType.SmallInt, 16, 2)
        d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, DBNull.Value)
        d.AddParameter("@ApprovalComments", DBNull.Value)
        d.AddParameter("@SubmittedByKey", Me.userKey)

        d.ExecNonQuery("sptPurchaseOrderUpdateStatus")

        f.LogEvent(Me.companyKey, Me.userKey, "Insertion Order", _OrderKey, "Submitted", _projectKey, "Insertion Order " & OrderNumber & " was submitted for approval", OrderNumber, parms("header").Item("VendorID"))

        'update order online booking
        POUpdatedRTN(_OrderKey)


        'email the users that can approve this order
        'get the list of users that match the same scope of this order
        d.RemoveParameters()
        ' Approvers are chosen by company, order total, order kind and GL company, all taken from
        ' the header, with blanks sent as 0.
        d.AddParameter("@CompanyKey", SqlDbType.Int, Me.companyKey)
        d.AddParameter("@OrderAmount", SqlDbType.Money, u.OverrideBlank(parms("header").Item("TotalCost"), 0, ""))
        d.AddParameter("@Type", u.OverrideBlank(parms("header").Item("POKind"), 0, ""))
        d.AddParameter("@GLCompanyKey", u.OverrideBlank(parms("header").Item("GLCompanyKey"), 0, ""))
        _dv = d.ExecuteDataView("sptPurchaseOrderGetApproverList")

        Dim Context As New wjf.ASObject
        Dim Email As New GALTEVIO.Framework.EmailV2(Me.companyKey, Me.userKey)

        ' A positive ApprovedByKey narrows the list to that one approver. For example, 27 gives
        ' the filter "UserKey = 27", and both loops below then see only that row.
        If u.OverrideBlank(parms("header").Item("ApprovedByKey"), 0, "") > 0 Then
            _dv.RowFilter = "UserKey = " & u.OverrideBlank(parms("header").Item("ApprovedByKey"), 0, "")
        End If

        Dim _dvr As DataRowView

        ' Each approver gets a notification count update and an API notification for this order
        ' before the email is built.
        For Each _dvr In _dv
            u.notificationCountUpdate(companyKey, userKey, NotificationType.InsertionOrder, _OrderKey, u.OverrideNull(_dvr("UserKey"), 0), True, False)
            u.publishAPINotification(companyKey, userKey, NotificationType.InsertionOrder, _OrderKey, u.OverrideNull(_dvr("UserKey"), 0))
        Next

        With Email
            ' One message is sent to all approvers at once. Every remaining row adds a recipient,
            ' so an empty list leaves the message with no recipients.
            If .processEmailPage(GALTEVIO.Framework.EmailV2.EmailType.OrderAwaitingApproval, _OrderKey, Context) > 0 Then

                'iterate through user email address - no need for unique anymore
                For Each _dvr In _dv
                    .addTo(u.OverrideNull(_dvr("Email")), u.OverrideNull(_dvr("UserName")))
                Next

                .subject = .localizeSubject("|36421|Insertion Order: |", GALTEVIO.Framework.EmailV2.EmailType.OrderAwaitingApproval) & OrderNumber & .localizeSubject("|36419| has been sent to you for approval|", GALTEVIO.Framework.EmailV2.EmailType.OrderAwaitingApproval)

                Dim _drowUser As DataRow = f.GetUserRow(userKey)
                ' The sender is the current user's email, falling back to the SystemEmail
                ' preference when that email is null.
                .from = u.OverrideNull(_drowUser("Email"), u.OverrideBlank(getPreference("SystemEmail")))

                .sendMail("approvals")
            End If
        End With

        Return setResponse()
    End Function

    ''' <summary>
    ''' Returns the order's project key, with isnull giving 0 for an order that has no project. It
    ''' clears and reuses d, so any earlier ReturnValue must be read before this is called.
    ''' </summary>
    Private Function getOrderProject(ByVal purchaseOrderKey As Long) As Long
        Dim _ProjectKey As Long = 0
        Dim _sql As String = "select isnull(ProjectKey,0) as ProjectKey from tPurchaseOrder (nolock) where PurchaseOrderKey = @PurchaseOrderKey"
        d.RemoveParameters()
        d.AddParameter("@PurchaseOrderKey", purchaseOrderKey)

        _ProjectKey = CLng(d.ExecScalar(CommandType.Text, _sql))

        Return _ProjectKey
    End Function

End Class
End Namespace
