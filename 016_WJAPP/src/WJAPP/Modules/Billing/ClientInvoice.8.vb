' Server-side handlers move a client invoice through its approval states: submitted (2), rejected
' (3), approved (4), and back to draft (1). They also reorder or move the invoice's lines. Every
' public handler follows the same order: initRequest loads the parameters and database,
' checkAccess on tInvoice may cut the call short, and setResponse builds the reply from the shared
' data and error buckets. Status changes go through sptInvoiceChangeStatus and then re-read the
' row with sptInvoiceGet. Each successful change writes a LogEvent, calls clientInvoiceUpdatedRTN,
' and, when the ClientInvoiceApproverNotification preference is 1, notifies the approver, creator
' or submitter by email through sendClientInvoiceEmail or EmailV2.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Configuration

Imports GALTEVIO.Framework.EmailV2
Imports com.AuthorizeNet.APICore
Imports com.AuthorizeNet.Api.Controllers
Imports com.AuthorizeNet.Api.Contracts.V1
Imports com.AuthorizeNet.Api.Controllers.Bases
Imports System.Web.Script.Serialization
Imports nsoftware.IPWorks

Namespace WJAPP.Modules.Billing
Partial Public Class ClientInvoice
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation

#Region "properties"
    ''' <summary>
    ''' These action names are passed to LogEvent, so the event log can tell apart the four status
    ''' changes made below.
    ''' </summary>
    Const ACTION_APPROVED As String = "Approved"
    Const ACTION_REJECTED As String = "Rejected"
    Const ACTION_SUBMITTED As String = "Submitted"
    Const ACTION_UNAPPROVED As String = "Unapproved"

#End Region

#Region "data save methods"

    ''' <summary>
    ''' Sets the invoice to status 4. It re-reads the invoice to log the approval and notify the
    ''' creator and submitter. When Avalara is enabled, it renames the Avalara transaction from the
    ''' invoice key to the invoice number once a number exists.
    ''' </summary>
    Public Function approve(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response 'load parms, init db, return false if can't

        Dim InvoiceKey As Long = OverrideBlank(parms("InvoiceKey"), 0, "")

        If Not checkAccess("tInvoice", InvoiceKey) Then 'check access rights
            Return setResponseAccessDenied()
        End If

        Dim ApprovalComments As String = OverrideBlank(parms("ApprovalComments"), "")
        Dim errorMessage As String = ""

        ' The preference is read as a number and used as a Boolean below, so any non-zero value
        ' enables the Avalara tax-code check and the commit step.
        Dim intAvalaraEnabled As Long = OverrideBlank(GetPreference(companyKey, "AvalaraEnabled"), 0, "")

        'Check that all lines have a tax code before approving
        Dim oInvoice As ASObject = getASObjectFromDataRow(GetInvoiceRow(InvoiceKey)) 'initialize bucket for response
        ' oInvoice is captured before the status change so its InvoiceNumber can later be compared
        ' with the number read after approval. -706 is passed without an offset, so
        ' getApprovalErrorMsg matches it directly.
        If intAvalaraEnabled Then
            If Not checkTaxesAvalara(InvoiceKey) Then
                errorMessage = getApprovalErrorMsg(-706)
                appendError(errorMessage, "row", "", "")
                Return setResponse()
            End If
        End If

        ' The db object keeps its parameter list between calls, so each stored procedure call
        ' clears it first.
        db.RemoveParameters()
        db.AddParameter("@InvoiceKey", InvoiceKey)
        db.AddParameter("@Status", 4) 'approved
        db.AddParameter("@ApprovalComments", ApprovalComments)
        db.ExecNonQuery("sptInvoiceChangeStatus")

        ' The procedure reports failures as -10 and below. For example, a return of -13 with
        ' offset -10 maps to case -3, the advance-billing limit message. A return of exactly -10
        ' maps to 0 and yields an empty message.
        If db.ReturnValue <= -10 Then
            errorMessage = getApprovalErrorMsg(db.ReturnValue, -10)
            appendError(errorMessage, "row", "", "")
            Return setResponse()
        End If


        ' The row is read again after the change so the logged number and status reflect what the
        ' procedure stored, not the pre-approval row.
        db.RemoveParameters()
        db.AddParameter("@InvoiceKey", InvoiceKey)
        Dim dr As DataRow = db.ExecuteDataRow(CommandType.StoredProcedure, "sptInvoiceGet")
        Dim header As New ASObject
        Dim invoiceNumber As String = ""
        Dim InvoiceClientID As String = ""
        Dim InvoiceStatus As Long = 1
        Dim invoiceProjectKey As Long = 0
        Dim logDesc As String = ""

        If Not IsNothing(dr) Then
            header = getASObjectFromDataRow(dr)
            invoiceNumber = OverrideBlank(header("InvoiceNumber"))
            InvoiceClientID = OverrideBlank(header("ClientID"))
            InvoiceStatus = OverrideBlank(header("InvoiceStatus"), 1, "")
            invoiceProjectKey = OverrideBlank(header("ProjectKey"), 0, "")

            ' Logging and emails happen only if the stored status really is 4. If the row comes
            ' back in another status, header is still returned but nothing is logged or sent.
            If InvoiceStatus = 4 Then
                If ApprovalComments.Length > 0 Then
                    logDesc = "Invoice " & invoiceNumber & " was approved with this comment:                        " & ApprovalComments
                Else
                    logDesc = "Invoice " & invoiceNumber & " was approved"
                End If
                LogEvent(companyKey,
                         userKey,
                         "Client Invoice",
                         InvoiceKey,
                         ACTION_APPROVED,
                         invoiceProjectKey,
                         logDesc,
                         invoiceNumber,
                         InvoiceClientID)


                ' clientInvoiceUpdatedRTN is called after every successful status change in this
                ' class, always right after the LogEvent.
                clientInvoiceUpdatedRTN(InvoiceKey)

                ' OverrideBlank turns a missing or blank preference into 0, so notifications are
                ' off unless the setting is exactly 1.
                If OverrideBlank(GetPreference(companyKey, "ClientInvoiceApproverNotification"), 0, "") = 1 Then          'If the billing company setting is set to true we need to proceed
                    sendClientInvoiceEmail(InvoiceKey, OverrideBlank(header("CreatedByKey"), 0, ""), 4, invoiceNumber)            'and we need to send an email to the creator

                    ' Compares the two keys so that a user who both created and submitted the
                    ' invoice gets one email, not two.
                    If OverrideBlank(header("CreatedByKey"), 0, "") <> OverrideBlank(header("SubmittedByKey"), 0, "") Then          'if the CreatedByKey and the SubmittedByKey arent the same
                        sendClientInvoiceEmail(InvoiceKey, OverrideBlank(header("SubmittedByKey"), 0, ""), 4, invoiceNumber)    'we need to send an email to the submitter as well
                    End If

                End If

            End If

            If intAvalaraEnabled Then
                ' The commit runs only when the invoice had no number before approval, has one
                ' now, and is not an advance bill (AdvanceBill 0 or blank). A second approval of
                ' an already numbered invoice therefore skips it.
                If (OverrideBlank(oInvoice("InvoiceNumber")) = "") And (OverrideBlank(header("InvoiceNumber")) <> "") And ((OverrideBlank(header("AdvanceBill"), 0, "") = 0)) Then
                    'need to commit
                    Dim gl As New AvalaraAvaTax(companyKey, userKey, OverrideBlank(header("GLCompanyKey"), 0, ""), False)
                    Dim avaTaxResponse As New AvaTaxResponse(Nothing)
                    ' The transaction was recorded under the invoice key as text, so it is renamed
                    ' to the newly assigned invoice number.
                    avaTaxResponse = gl.changeTransactionCode(oInvoice("InvoiceKey").ToString(), header("InvoiceNumber"))


                    ' An error text or the hasError flag each counts as failure. The return here
                    ' skips adding header to data and skips the approval notification.
                    If (OverrideBlank(avaTaxResponse.errorMessage).Length > 0 Or avaTaxResponse.hasError = True) Then
                        appendError(OverrideBlank(avaTaxResponse.errorMessage), "row", "", "")
                        Return setResponse()

                    End If

                End If
            End If

        End If
        data.Add("header", header)
        ' The notification only fires if no earlier step appended an error.
        If Not errorsExist Then
            notificationApprovalStatusUpdate(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.CLIENT_INVOICE, InvoiceKey, "approved")          'Framework Update 43
        End If

        Return setResponse()

    End Function

    ''' <summary>
    ''' Sets the invoice to status 3 and logs the rejection. If the notification setting is on, it
    ''' emails the creator, and the submitter too when different. The response reports status 3 and
    ''' the comments.
    ''' </summary>
    Public Function reject(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response 'load parms, init db, return false if can't

        Dim InvoiceKey As Long = OverrideBlank(parms("InvoiceKey"), 0, "")

        If Not checkAccess("tInvoice", InvoiceKey) Then 'check access rights
            Return setResponseAccessDenied()
        End If

        Dim ApprovalComments As String = OverrideBlank(parms("ApprovalComments"), "")
        Dim invoiceNumber As String = ""
        Dim InvoiceClientID As String = ""
        Dim logDesc As String = ""
        Dim dr As DataRow
        Dim invoiceProjectKey As Long = 0

        ' Unlike approve and submitForApproval, the return value of this call is not checked, so
        ' the steps below run whatever the procedure returns.
        db.RemoveParameters()
        db.AddParameter("@InvoiceKey", InvoiceKey)
        db.AddParameter("@Status", 3) 'rejected
        db.AddParameter("@ApprovalComments", ApprovalComments)
        db.ExecNonQuery("sptInvoiceChangeStatus")


        ' The number, client and project for the log come from this fresh read. If the row is
        ' missing, nothing is logged or emailed, but status 3 is still returned.
        db.RemoveParameters()
        db.AddParameter("@InvoiceKey", InvoiceKey)
        dr = db.ExecuteDataRow(CommandType.StoredProcedure, "sptInvoiceGet")

        If Not IsNothing(dr) Then
            invoiceNumber = OverrideNull(dr("InvoiceNumber"), "")
            InvoiceClientID = OverrideNull(dr("ClientID"), "")
            invoiceProjectKey = OverrideBlank(dr("ProjectKey"), 0, "")

            If ApprovalComments.Length > 0 Then
                logDesc = "Invoice " & invoiceNumber & " was rejected with this comment " & ApprovalComments
            Else
                logDesc = "Invoice " & invoiceNumber & " was rejected"
            End If
            LogEvent(companyKey,
                     userKey,
                     "Client Invoice",
                     InvoiceKey,
                     ACTION_REJECTED,
                     invoiceProjectKey,
                     logDesc,
                     invoiceNumber,
                     InvoiceClientID)

            clientInvoiceUpdatedRTN(InvoiceKey)

            If OverrideBlank(GetPreference(companyKey, "ClientInvoiceApproverNotification"), 0, "") = 1 Then                                          'If the billing company setting is set to true we need to proceed
                ' Creator and submitter are both read from the same row. The creator key uses
                ' OverrideNull while the comparison below uses OverrideBlank, each defaulting to
                ' 0.
                sendClientInvoiceEmail(InvoiceKey, OverrideNull(dr("CreatedByKey"), 0), 3, invoiceNumber)                              'and we need to send an email to the creator

                If OverrideBlank(dr("CreatedByKey"), 0, "") <> OverrideBlank(dr("SubmittedByKey"), 0, "") Then                                    'if the CreatedByKey and the SubmittedByKey arent the same
                    sendClientInvoiceEmail(InvoiceKey, OverrideBlank(dr("SubmittedByKey"), 0, ""), 3, invoiceNumber)          'we need to send an email to the submitter as well
                End If

            End If

        End If

        ' status is always sent as 3 here, not read back from the row.
        data.Add("status", 3)
        data.Add("ApprovalComments", ApprovalComments)
        If Not errorsExist Then
            notificationApprovalStatusUpdate(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.CLIENT_INVOICE, InvoiceKey, "rejected")           'Framework Update 43
        End If

        Return setResponse()

    End Function

    ''' <summary>
    ''' Sets the invoice to status 2 and records the current user as submitter. It logs the
    ''' submission and may email the approver already stored on the invoice. The approver's email is
    ''' looked up before the status change, from the pre-change row.
    ''' </summary>
    Public Function submitForApproval(ByVal request As ASObject) As ASObject
        Dim ApprovedByKey As Long

        If Not initRequest(request, True, False) Then Return response 'load parms, init db, return false if can't

        Dim InvoiceKey As Long = OverrideBlank(parms("InvoiceKey"), 0, "")

        If Not checkAccess("tInvoice", InvoiceKey) Then 'check access rights
            Return setResponseAccessDenied()
        End If

        Dim InvoiceNumber As String = ""
        Dim ClientID As String = ""
        Dim ProjectKey As Long = 0

        Dim TaxCodeErrorMessage As String = ""
        Dim intAvalaraEnabled As Long = OverrideBlank(GetPreference(companyKey, "AvalaraEnabled"), 0, "")
        'Check that all lines have a tax code before submiting
        If intAvalaraEnabled Then
            ' The Avalara tax-code check runs before anything is read or written, so a missing
            ' code stops the submit with no state change.
            If Not checkTaxesAvalara(InvoiceKey) Then
                TaxCodeErrorMessage = getApprovalErrorMsg(-706)
                appendError(TaxCodeErrorMessage, "row", "", "")
                Return setResponse()
            End If
        End If

        db.RemoveParameters()
        db.AddParameter("@InvoiceKey", InvoiceKey)

        Dim dr As DataRow = db.ExecuteDataRow(CommandType.StoredProcedure, "sptInvoiceGet")

        If Not IsNothing(dr) Then
            InvoiceNumber = OverrideNull(dr("InvoiceNumber"), "").Trim
            ClientID = OverrideNull(dr("ClientID"), "")
            ' If the row is missing, ApprovedByKey stays 0 and InvoiceNumber stays empty;
            ' GetUserRow(0) then decides whether an approver email is found.
            ProjectKey = OverrideNull(dr("ProjectKey"), 0)
            ApprovedByKey = OverrideNull(dr("ApprovedByKey"), 0)
        End If

        Dim ApprovedByKey_Email As String = ""
        Dim drEmployee As DataRow = GetUserRow(ApprovedByKey)
        If Not IsNothing(drEmployee) Then
            ApprovedByKey_Email = OverrideNull(drEmployee("Email"), "")
        End If

        ' SubmittedByKey is passed only on submit; approve and reject later compare it with
        ' CreatedByKey to decide who gets emailed.
        db.RemoveParameters()
        db.AddParameter("@InvoiceKey", InvoiceKey)
        db.AddParameter("@Status", 2) 'submitted
        db.AddParameter("@ApprovalComments", OverrideBlank(parms("ApprovalComments"), ""))
        db.AddParameter("@SubmittedByKey", userKey)
        db.ExecNonQuery("sptInvoiceChangeStatus")
        ' Same -10 offset mapping as in approve. On failure the method returns before logging, so
        ' no event or email records a submit that did not happen.
        If db.ReturnValue <= -10 Then
            TaxCodeErrorMessage = getApprovalErrorMsg(db.ReturnValue, -10)
            appendError(TaxCodeErrorMessage, "row", "", "")
            Return setResponse()
        End If

        LogEvent(companyKey,
                 userKey,
                 "Client Invoice",
                 InvoiceKey,
                 ACTION_SUBMITTED,
                 ProjectKey,
                 "Invoice " & InvoiceNumber & " was submitted for approval",
                 InvoiceNumber,
                 ClientID)

        clientInvoiceUpdatedRTN(InvoiceKey)

        If OverrideBlank(GetPreference(companyKey, "ClientInvoiceApproverNotification"), 0, "") = 1 Then
            Dim email As New EmailV2(companyKey, userKey)
            If ApprovedByKey_Email.Length > 0 Then
                ' The email is skipped when the approver is the submitting user, unless
                ' bForceApprovalEmails forces it. The notification count and API notification are
                ' also sent only inside this branch.
                If ApprovedByKey_Email <> userEmail Or bForceApprovalEmails Then
                    notificationCountUpdate(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.CLIENT_INVOICE, InvoiceKey, ApprovedByKey, True)    'Added ApprovedByKey to notificationCountUpdate
                    publishAPINotification(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.CLIENT_INVOICE, InvoiceKey, ApprovedByKey)          'Framework Update 43

                    With email
                        ' processEmailPage must return a positive value before the subject,
                        ' recipient and sender are set. Otherwise no email is sent, though the
                        ' notifications above have already been published.
                        If .processEmailPage(EmailV2.EmailType.NewClientInvoiceSubmittedForApproval, InvoiceKey, Nothing, False, Nothing) > 0 Then
                            Dim invoiceSubject As String = ""

                            ' The localized text for 36403 ends in a space in the numbered
                            ' variant, so the invoice number is appended directly, e.g. the
                            ' approval text followed by the number of the invoice.
                            If InvoiceNumber.Length > 0 Then
                                invoiceSubject = .localizeSubject("|36403|A client invoice has been sent to you for your approval |", EmailType.NewClientInvoiceSubmittedForApproval) & InvoiceNumber
                            Else
                                invoiceSubject = .localizeSubject("|36403|A client invoice has been sent to you for your approval|", EmailType.NewClientInvoiceSubmittedForApproval)
                            End If

                            .subject = invoiceSubject



                            .addTo(OverrideNull(ApprovedByKey_Email), "")
                            .from = userEmail
                            .sendMail("approvals", "", 0, "", 0, True, True)
                        End If
                    End With

                End If

            End If
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Reverts the invoice to status 1 (draft). Negative returns from the procedure become specific
    ''' messages. The response carries the resulting status and clears the approval comments.
    ''' </summary>
    Public Function unapprove(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response 'load parms, init db, return false if can't

        Dim InvoiceKey As Long = OverrideBlank(parms("InvoiceKey"), 0, "")

        If Not checkAccess("tInvoice", InvoiceKey) Then 'check access rights
            Return setResponseAccessDenied()
        End If

        Dim invoiceNumber As String = ""
        Dim clientID As String = ""
        Dim projectKey As Long = 0
        Dim status As Integer = 1

        ' The current status is read first so it can be returned unchanged if the revert is
        ' refused; a null status defaults to 1.
        db.RemoveParameters()
        db.AddParameter("@InvoiceKey", InvoiceKey)

        Dim dr As DataRow = db.ExecuteDataRow(CommandType.StoredProcedure, "sptInvoiceGet")

        If Not IsNothing(dr) Then
            invoiceNumber = OverrideNull(dr("InvoiceNumber"), "").Trim
            clientID = OverrideNull(dr("ClientID"), "")
            projectKey = OverrideNull(dr("ProjectKey"), 0)
            status = OverrideNull(dr("InvoiceStatus"), 1) 'if null go to default draft status
        End If

        db.RemoveParameters()
        db.AddParameter("@InvoiceKey", InvoiceKey)
        db.AddParameter("@Status", 1) 'reverts to draft status
        db.ExecNonQuery("sptInvoiceChangeStatus")

        ' Codes -1 to -5 each name a reason the revert is refused. Any other negative value adds
        ' no error but still skips logging, so status keeps the value read above.
        If db.ReturnValue < 0 Then 'error in return
            Select Case db.ReturnValue
                Case -1
                    appendError("You can Not unapprove an invoice that has been applied as an advance billing to other invoices", "row")
                Case -2
                    appendError("You can Not unapprove an invoice that has been applied as a credit to other invoices", "row")
                Case -3
                    appendError("You can Not unapprove an invoice that has approved child invoices.", "row")
                Case -4
                    appendError("You can Not unapprove an invoice with applied payments.", "row")
                Case -5
                    appendError("You can Not unapprove a posted invoice.", "row")
            End Select
        Else
            LogEvent(companyKey,
                     userKey,
                     "Client Invoice",
                     InvoiceKey,
                     ACTION_UNAPPROVED,
                     projectKey,
                     "Invoice " & invoiceNumber & " was unapproved",
                     invoiceNumber,
                     clientID)

            clientInvoiceUpdatedRTN(InvoiceKey)

            ' After a successful revert the reported status is forced to 1, not re-read from the
            ' database.
            status = 1
        End If

        data.Add("status", status)
        data.Add("ApprovalComments", "")
        Return setResponse()
    End Function

    'The error is getting mapped to be displayed on the form
    Private Function getApprovalErrorMsg(ByVal errorNumber As Integer, Optional ByVal errorOffset As Integer = 0) As String

        ' Converts a stored-procedure return code into a message. The offset is taken as its
        ' absolute value and added to the code, so callers may pass -10 or 10 with the same
        ' effect.
        Dim retVal As String = ""



        If errorOffset < 0 Then

            errorOffset = -1 * errorOffset

        End If

        ' Examples: (-15, -10) gives -5, the credit-invoice message; (-706) with no offset gives
        ' the Avalara tax-code message. Any sum outside -1 to -7 and -706 returns an empty string.
        Select Case errorNumber + errorOffset

            Case -1

                retVal = "The invoice Is over applied."


            Case -2

                retVal = "the advance billing application causes one of the invoices to be over applied"


            Case -3

                retVal = "You cannot apply more than the total SALES amount of an advance billing"

            Case -4

                retVal = "A credit invoice cannot be >= 0"


            Case -5

                retVal = "This invoice cannot be < 0 because it has been applied to a credit invoice"


            Case -6

                retVal = "An advance bill invoice cannot be < 0"

            Case -7

                retVal = "This credit invoice Is over applied"

            Case -706

                retVal = "There must be an Avalara Tax Code on each row.  Please update and try again.  You will need to recalculate taxes once fixed."

            Case Else

        End Select

        Return retVal


    End Function

    ''' <summary>
    ''' Emails one user about a status change on an invoice, using actionType 2, 3 or 4 as in the
    ''' status codes above. It also updates that user's notification count and publishes an API
    ''' notification. Any other actionType leaves the subject empty and notifyEmailType at the
    ''' enum's default.
    ''' </summary>
    Public Sub sendClientInvoiceEmail(invoiceKey As Integer, createdByKey As Long, actionType As Integer, Optional invoiceNumber As String = "")           'this sub is used to email the creator about a status change of their client invoice

        Dim createdByKey_Email As String = ""
        Dim userKey_Email As String = ""
        Dim subject As String = ""                                                          'declared to be given a dynamic value later in the sub
        Dim notifyEmailType As EmailType

        Dim billingCompaniesString As String = "?&InvoiceKey=" & invoiceKey                 'string for the query string for the billing companies

        Dim dr As DataRow = GetUserRow(createdByKey)                                        'gets the creators information by GetUserRow using the createdByKey

        ' An inactive user ends the method before any notification. A missing user row leaves the
        ' email empty, which also means nothing is sent below.
        If Not IsNothing(dr) Then                                                           'This needs to be done in case the creator left the company and their account became inactive
            If OverrideNull(dr("Active"), 0) = 0 Then
                Exit Sub
            End If

            createdByKey_Email = OverrideNull(dr("Email"), "")                              'if the above is active then we can grab their email
        End If

        ' The acting user's email is looked up separately; it becomes the sender and is used to
        ' skip emails a user would send to themselves.
        Dim userInfo As DataRow = GetUserRow(userKey)                                       'This is the info about the user that is doing the approving
        If Not IsNothing(userInfo) Then                                                     'grab the users email with only checking if it exists
            userKey_Email = OverrideNull(userInfo("Email"), "")
        End If

        Dim email As New EmailV2(companyKey, userKey)

        If createdByKey_Email.Length > 0 Then
            ' Self-notification is suppressed unless bForceApprovalEmails is set, matching the
            ' rule in submitForApproval.
            If createdByKey_Email <> userKey_Email Or bForceApprovalEmails Then
                notificationCountUpdate(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.CLIENT_INVOICE, invoiceKey, createdByKey, True)
                publishAPINotification(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.CLIENT_INVOICE, invoiceKey, createdByKey)                      'Framework Update 43

                With email

                    ' For a numbered invoice, the subject is built from two localized pieces
                    ' around the number, e.g. the approved text, then the number, then the closing
                    ' piece.
                    Select Case actionType

                        Case 2
                            If invoiceNumber.Length > 0 Then
                                subject = .localizeSubject("|36401|A client invoice has been sent to you for your approval (|", EmailType.NewClientInvoiceSubmittedForApproval) & invoiceNumber & .localizeSubject("|36402|)|", EmailType.NewClientInvoiceSubmittedForApproval)
                            Else
                                subject = .localizeSubject("|36403|A client invoice has been sent to you for your approval|", EmailType.NewClientInvoiceSubmittedForApproval)
                            End If
                            notifyEmailType = EmailType.NewClientInvoiceSubmittedForApproval
                        Case 3
                            If invoiceNumber.Length > 0 Then
                                subject = .localizeSubject("|36404|A client invoice has been rejected (|", EmailType.ClientInvoiceCreatorRejectedNotification) & invoiceNumber & .localizeSubject("|36405|)|", EmailType.ClientInvoiceCreatorRejectedNotification)
                            Else
                                subject = .localizeSubject("|36406|A client invoice has been rejected|", EmailType.NewClientInvoiceSubmittedForApproval)
                            End If
                            notifyEmailType = EmailType.ClientInvoiceCreatorRejectedNotification
                        Case 4
                            If invoiceNumber.Length > 0 Then
                                subject = .localizeSubject("|36407|A client invoice has been approved (|", EmailType.ClientInvoiceCreatorApprovedNotification) & invoiceNumber & .localizeSubject("|36408|)|", EmailType.ClientInvoiceCreatorApprovedNotification)
                            Else
                                subject = .localizeSubject("|36409|A client invoice has been approved|", EmailType.NewClientInvoiceSubmittedForApproval)
                            End If
                            notifyEmailType = EmailType.ClientInvoiceCreatorApprovedNotification
                    End Select                                                   'subject line variables provided a value


                    ' As in submitForApproval, the mail is sent only when processEmailPage returns
                    ' a positive value.
                    If .processEmailPage(notifyEmailType, invoiceKey, Nothing, False, Nothing) > 0 Then
                        .subject = subject
                        .addTo(createdByKey_Email, "")
                        .from = userKey_Email
                        .sendMail("approvals", "", 0, "", 0, True, True)
                    End If
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores a new approver on the invoice. It writes the column directly with an update statement
    ''' rather than through sptInvoiceChangeStatus, so no status change, log entry or notification
    ''' follows.
    ''' </summary>
    Public Function setApprover(ByVal request As ASObject) As ASObject
        Dim ApprovedByKey As Long

        If Not initRequest(request, True, False) Then Return response 'load parms, init db, return false if can't

        Dim InvoiceKey As Long = OverrideBlank(parms("InvoiceKey"), 0, "")

        If Not checkAccess("tInvoice", InvoiceKey) Then 'check access rights
            Return setResponseAccessDenied()
        End If

        ApprovedByKey = OverrideBlank(parms("ApprovedByKey"), 0, "")
        ' Both keys are Long values, so the statement text contains only their numeric form; a
        ' missing ApprovedByKey becomes 0.
        Dim strSQL As String = "update tInvoice set ApprovedByKey = " & ApprovedByKey & " where InvoiceKey = " & InvoiceKey
        db.RemoveParameters()
        db.ExecNonQuery(CommandType.Text, strSQL, True)

        Return setResponse()
    End Function

#End Region

#Region "drag and drop methods"

    ''' <summary>
    ''' Moves one invoice line to a new position through sptInvoiceLineMoveTo; the dragged line's
    ''' key and the target line's key are both read from objects sent by the client.
    ''' </summary>
    Function dragDropLine(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response

        Dim dropLine As ASObject = parms("dropLine")
        Dim dragLine As ASObject = parms("dragLine")
        Dim InvoiceKey As Long = OverrideBlank(parms("InvoiceKey"))

        If Not checkAccess("tInvoice", InvoiceKey) Then 'check access rights
            Return setResponseAccessDenied()
        End If

        Dim moveLineKey As Long = OverrideBlank(dragLine("InvoiceLineKey"))
        Dim targetLineKey As Long

        ' A TargetLineKey of 0 tells the procedure to place the line first in the invoice.
        If dropLine Is Nothing Then
            'no drop line provided - put as 1st line in invoice
            targetLineKey = 0
        Else
            'moveTo a specific location in the invoice
            targetLineKey = OverrideBlank(dropLine("InvoiceLineKey"))
        End If

        ' The procedure's return value is not checked here, so the response carries no error from
        ' the move.
        db.RemoveParameters()
        db.AddParameter("@InvoiceKey", InvoiceKey)
        db.AddParameter("@MoveLineKey", moveLineKey)
        db.AddParameter("@TargetLineKey", targetLineKey)
        db.ExecNonQuery(CommandType.StoredProcedure, "sptInvoiceLineMoveTo", True)

        Return setResponse()
    End Function

    ''' <summary>
    ''' Runs sptInvoiceLineMoveIn for one line and passes any failure back as its raw code.
    ''' </summary>
    Function moveLineIn(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response

        Dim InvoiceKey As Long = OverrideBlank(parms("InvoiceKey"))

        If Not checkAccess("tInvoice", InvoiceKey) Then 'check access rights
            Return setResponseAccessDenied()
        End If

        Dim moveLineKey As Long = OverrideBlank(parms("InvoiceLineKey"))

        db.RemoveParameters()
        db.AddParameter("@InvoiceKey", InvoiceKey)
        db.AddParameter("@MoveLineKey", moveLineKey)
        db.ExecNonQuery(CommandType.StoredProcedure, "sptInvoiceLineMoveIn", True)

        ' Codes -1 to -3 are passed through as the error text itself for the client to interpret;
        ' other negative values add no error.
        If db.ReturnValue < 0 Then
            Select Case db.ReturnValue
                Case -1
                    appendError("-1", "row")
                Case -2
                    appendError("-2", "row")
                Case -3
                    appendError("-3", "row")
            End Select
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Runs sptInvoiceLineMoveOut for one line; it follows the same pattern as moveLineIn but
    ''' reports different error codes.
    ''' </summary>
    Function moveLineOut(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response

        Dim InvoiceKey As Long = OverrideBlank(parms("InvoiceKey"))

        If Not checkAccess("tInvoice", InvoiceKey) Then 'check access rights
            Return setResponseAccessDenied()
        End If

        Dim moveLineKey As Long = OverrideBlank(parms("InvoiceLineKey"))

        db.RemoveParameters()
        db.AddParameter("@InvoiceKey", InvoiceKey)
        db.AddParameter("@MoveLineKey", moveLineKey)
        db.ExecNonQuery(CommandType.StoredProcedure, "sptInvoiceLineMoveOut", True)

        ' The procedure's -1 to -3 are reported as -101 to -103, so the client can tell a failed
        ' move-out from a failed move-in.
        If db.ReturnValue < 0 Then
            Select Case db.ReturnValue
                Case -1
                    appendError("-101", "row")
                Case -2
                    appendError("-102", "row")
                Case -3
                    appendError("-103", "row")
            End Select
        End If

        Return setResponse()
    End Function

#End Region

End Class
End Namespace
