' Builds HTML email bodies by rendering server-side design pages, and wraps an SMTP object for
' recipients, sender, subject and attachments. processEmailPage may first save emailData to the
' database and put its key into io. It then encrypts io and a key into a query string, shortens
' the URL, downloads the rendered HTML and inlines its CSS with PreMailer. The result becomes
' either the current mail body or a numbered stored body. sendMail sends the current body, or a
' stored body chosen by that number. localizeSubject pulls translated subjects per email type from
' a remote JSON file and caches the one most recently loaded.
Option Explicit On

Imports System.Net.Mail
Imports PreMailer.Net
Imports AS_Framework = com.TheSilentGroup.Fluorine

Public Class EmailV2
    Private u As New Utilities
    Private jsonSer As New Converters.WJsonSerializer
    Private permissions As Rights
    Private f As New Functions
    ''' <summary>
    ''' Subject language: the user's LanguageID, else the company preference, else "EN". Set in the
    ''' constructor.
    ''' </summary>
    Private langID As String = "EN"

#Region "Send New Email"
    ''' <summary>
    ''' Every recipient, sender, subject, attachment and body call goes to this object. clearAll
    ''' replaces it, so settings made on the old one are gone.
    ''' </summary>
    Private mail As SMTP
    Private companyKey As Long
    Private userKey As Long
    ''' <summary>
    ''' Last HTML produced by processEmailPage, exposed through GeneratedHtml.
    ''' </summary>
    Private currentHTML As String
    ''' <summary>
    ''' Stored bodies keyed "1", "2", …; each new key is Count + 1 at the time it is stored.
    ''' </summary>
    Private emailStorage As Hashtable = New Hashtable
    ''' <summary>
    ''' Uses the same keys as emailStorage and holds each stored body's short-link key. It is
    ''' accessed through DirectCast to Hashtable.
    ''' </summary>
    Private urlKeys As New AS_Framework.ASObject

    Private _lastEmailURL As String = ""
    Private _lastEmailKey As Long

    ''' <summary>
    ''' Translation table for transActionID. translate reloads it whenever the requested type
    ''' changes.
    ''' </summary>
    Private trans As AS_Framework.ASObject
    Private transActionID As String = ""
#End Region
    ''' <summary>
    ''' Callers pass these numeric values. getPageName maps only some of them to a design page; for
    ''' the rest processEmailPage renders nothing and returns 0.
    ''' </summary>
    Enum EmailType
        CalendarNotification = 10
        CalendarAttendance = 11
        Activity = 20
        ProjectStatus = 30
        AssignmentNotification = 31 'GALTEVIO past email notification (queued)
        AssignmentNotificationComplete = 32 'GALTEVIO past email notificaiton complete (queues)
        AssignmentNotificationService = 33 ' send one off email that do not get logged in the email history activites 
        TaskChange = 34
        ClientInvoiceApproval = 40
        ClientInvoiceRejected = 41
        ClientInvoiceSubmit = 42
        ClientInvoice = 43
        ClientStatement = 44
        OrderApproval = 50
        OrderSubmit = 52
        RequestForQuote = 60
        RequestForQuoteRecall = 61
        RequestForQuoteReply = 62
        ExpenseReport = 70
        NewCMItem = 80
        EmailRequest = 90 ' Not Headed, Does not send emails
        EmailVoucher = 100
        EmailVoucherRejected = 101
        EmailTimeSheet = 110
        LeadConversion = 120
        ReviewInviteOthers = 130
        ReviewEachComment = 131
        ReviewInitialInvite = 132
        ReviewApprove = 133
        DeliverableTaskNotify = 134
        DeliverableOwnerNotify = 135
        CreditCard = 140
        CreditCardReject = 141
        CreditCardReceipt = 150
        SpecSheetNotify = 170
        PurchaseOrderNotification = 200
        ProjectAdd = 210
        CampaignProjectAdd = 220
        CommonSendEmail = 230
        ChangeRequest = 240
        ChangeReview = 241
        EstimateSubmit = 260
        EmailACHFile = 270
        EmailForm = 280
        ResetPassword = 290
        TwoFactorCode = 291
        WelcomeEmail = 292
        Forecast = 300
        FileUpload = 310
        TaskAssignmentHandoff = 320
        CreditCardAuth = 330
        ACHAuth = 335
        ApiStatus = 340
        UpdateProjectSettings = 350
        EmailJE = 360
        EmailJERejected = 365
        BillingWorksheetsGenerate = 370
        CreditCardApproval = 380
        EmailTemplateProjectTasks = 390
        EmailTemplateProjectProgress = 391
        EmailTemplateProjectEvents = 392
        EmailTemplateProjectAssignments = 393
        ACHAuthForm = 394
        achCheckAuth = 395
        ACHRcptAuth = 396
        ACHRcptAuthNew = 397
        APPROVAL_USER = 398
        ApprovalPending = 399
        ApprovalRequest = 400
        ARStatement = 401
        AttendeeStatusChange = 402
        authCaptureAPIEntryErrors = 403
        BillingWorksheet = 404
        BillingWorksheetGenerated = 405
        Calendar = 406
        CalendarEventApproval = 407
        CalendarInvitation = 408
        CHANGE_UPDATE_STATUS_LAST_APPROVALSTEP_USER = 409
        ChangeApproval = 410
        checkAuth = 411
        ClientInvoiceCreatorApprovedNotification = 412
        ClientInvoiceCreatorRejectedNotification = 413
        ClientInvoicePartial = 414
        cntConvertLeadToCont = 415
        CreditCard_Approve = 416
        DeliverableAssigmnet = 417
        DocumentsExpired = 418
        eAuthRequired = 419
        ESTIMATECOMPLETE = 420
        etNewSpecSheet = 421
        etNotification = 422
        Expense = 423
        Form = 424
        GENERIC = 425
        InvoiceAuthorizeEmail = 426
        JournalEntry = 427
        JournalEntryRejected = 428
        MediaAOLApprover = 429
        MediaBroadcastOrder = 430
        MediaInsertionOrder = 431
        mtCreditCardRejected = 432
        NewACHFile = 433
        NewClientInvoiceSubmittedForApproval = 434
        NewItems = 435
        None = 436
        OrderAwaitingApproval = 437
        PageID = 438
        PO_Approval_Request = 439
        PO_Ready_for_Approval = 440
        projectAssignmentHandoffForExistingAssignee = 441
        ProjectCampaignAdd = 442
        ProjectChangedNotification = 443
        ProjectRequestApplicationForm = 444
        PROJECTREQUESTAPPROVALCOMPLETED = 445
        PurchaseOrder = 446
        PurchaseOrderApproved = 447
        PurchaseOrderAwaitingApproval = 448
        PurchaseOrderBrandedEmail = 449
        quoteRecalled = 450
        quoteReplyStatusChange = 451
        ReceiptConfirmation = 452
        ReceiptProcessor = 453
        ResourceRequest = 454
        TargetedEmail = 455
        TaskAssigned = 456
        TaskComplete = 457
        TaskReady = 458
        TaskUpdate = 459
        Template = 460
        TimeRequestForApproval = 461
        VendorInvoice = 462
        VendorInvoiceApproval = 463
        VoucherRejected = 464
        WelcomeMessage = 465
        WJCloudAssignTasks = 466
        ClientDeleted = 467
    End Enum
    ''' <summary>
    ''' Returns the design page file name. Some types reuse another type's page by recursing, e.g.
    ''' ARStatement → ClientStatement → "ar_statements.aspx". ACHAuth shares credit_card_auth.aspx
    ''' with CreditCardAuth.
    ''' </summary>
    Private Function getPageName(type As EmailType) As String
        Select Case type
            Case EmailType.CalendarNotification
                Return "calendar_notification.aspx"
            Case EmailType.CalendarAttendance
                Return "calendar_attendance.aspx"
            Case EmailType.Activity
                Return "activity.aspx"
            Case EmailType.ProjectStatus
                Return "project_setup.aspx"
            Case EmailType.AssignmentNotification
                Return "assignment_notification.aspx"
            Case EmailType.AssignmentNotificationComplete
                Return "assignment_notification_complete.aspx"
            Case EmailType.AssignmentNotificationService
                Return "assignment_notification_service.aspx"
            Case EmailType.TaskChange
                Return "task_change.aspx"
            Case EmailType.UpdateProjectSettings
                Return "project_settings_update.aspx"
            Case EmailType.ClientInvoiceApproval
                Return "client_invoice_approval.aspx"
            Case EmailType.ClientInvoiceRejected
                Return "client_invoice_rejected.aspx"
            Case EmailType.ClientInvoiceSubmit
                Return "client_invoice_submit.aspx"
            Case EmailType.ClientInvoice
                Return "client_invoice.aspx"
            Case EmailType.ClientStatement
                Return "ar_statements.aspx"
            Case EmailType.OrderApproval
                Return "order_approve_reject.aspx"
            Case EmailType.OrderSubmit
                Return "order_submit.aspx"
            Case EmailType.RequestForQuote
                Return "request_for_quote.aspx"
            Case EmailType.RequestForQuoteRecall
                Return "request_for_quote_recall.aspx"
            Case EmailType.RequestForQuoteReply
                Return "request_for_quote_reply.aspx"
            Case EmailType.ExpenseReport
                Return "expense_report.aspx"
            Case EmailType.NewCMItem
                Return "new_cm_item.aspx"
            Case EmailType.EmailRequest
                Return "email_request.aspx"
            Case EmailType.EmailJE
                Return "email_je.aspx"
            Case EmailType.EmailJERejected
                Return "email_je_rejected.aspx"
            Case EmailType.EmailVoucher
                Return "email_voucher.aspx"
            Case EmailType.EmailVoucherRejected
                Return "email_voucher_rejected.aspx"
            Case EmailType.EmailTimeSheet
                Return "email_timesheet.aspx"
            Case EmailType.LeadConversion
                Return "lead_conversion.aspx"
            Case EmailType.ReviewInviteOthers
                Return "review_invite_others.aspx"
            Case EmailType.ReviewEachComment
                Return "review_each_comment.aspx"
            Case EmailType.ReviewInitialInvite
                Return "review_initial_invite.aspx"
            Case EmailType.ReviewApprove
                Return "review_approve.aspx"
            Case EmailType.DeliverableTaskNotify
                Return "deliverable_task_notification.aspx"
            Case EmailType.DeliverableOwnerNotify
                Return "deliverable_owner_notification.aspx"
            Case EmailType.CreditCard
                Return "credit_card.aspx"
            Case EmailType.CreditCardReject
                Return "credit_card_reject.aspx"
            Case EmailType.CreditCardReceipt
                Return "credit_card_receipt.aspx"
            Case EmailType.SpecSheetNotify
                Return "specsheet_notify.aspx"
            Case EmailType.PurchaseOrderNotification
                Return "purchase_order_notification.aspx"
            Case EmailType.ProjectAdd
                Return "project_add.aspx"
            Case EmailType.CampaignProjectAdd
                Return "campaign_project_add.aspx"
            Case EmailType.CommonSendEmail
                Return "common_send_email.aspx"
            Case EmailType.EstimateSubmit
                Return "estimate_submit.aspx"
            Case EmailType.EmailACHFile
                Return "email_ACH_File.aspx"
            Case EmailType.EmailForm
                Return "email_form.aspx"
            Case EmailType.ResetPassword
                Return "reset_password.aspx"
            Case EmailType.TwoFactorCode
                Return "two_factor_auth_code.aspx"
            Case EmailType.WelcomeEmail
                Return "welcome_email.aspx"
            Case EmailType.ChangeRequest
                Return "change_request.aspx"
            Case EmailType.Forecast
                Return "forecast.aspx"
            Case EmailType.FileUpload
                Return "file_upload.aspx"
            Case EmailType.TaskAssignmentHandoff
                Return "task_assignment_handoff.aspx"
            Case EmailType.CreditCardAuth
                Return "credit_card_auth.aspx"
            Case EmailType.ACHAuth
                Return "credit_card_auth.aspx"
            Case EmailType.ApiStatus
                Return "api_status.aspx"
            Case EmailType.BillingWorksheetsGenerate
                Return "billing_worksheet_generate.aspx"
            Case EmailType.CreditCardApproval
                Return "credit_card_approval.aspx"
            Case EmailType.EmailTemplateProjectTasks
                Return "et_project_tasks.aspx"
            Case EmailType.EmailTemplateProjectProgress
                Return "et_project_progress.aspx"
            Case EmailType.EmailTemplateProjectEvents
                Return "et_project_events.aspx"
            Case EmailType.EmailTemplateProjectAssignments
                Return "et_project_assignments.aspx"
            Case EmailType.ARStatement
                Return getPageName(EmailType.ClientStatement)
            Case EmailType.JournalEntry
                Return getPageName(EmailType.EmailJE)
            Case EmailType.JournalEntryRejected
                Return getPageName(EmailType.EmailJERejected)
            Case EmailType.VoucherRejected
                Return getPageName(EmailType.EmailVoucherRejected)
            Case EmailType.BillingWorksheetGenerated
                Return getPageName(EmailType.BillingWorksheetsGenerate)
            Case EmailType.ProjectCampaignAdd
                Return getPageName(EmailType.CampaignProjectAdd)
            Case EmailType.WelcomeMessage
                Return getPageName(EmailType.WelcomeEmail)
            Case EmailType.CreditCard_Approve
                Return getPageName(EmailType.CreditCardApproval)
            Case EmailType.NewACHFile
                Return getPageName(EmailType.EmailACHFile)
            ' Unmapped types such as None or GENERIC get "", which processEmailPage treats as
            ' nothing to render.
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' The preference row is read before Rights is built because the user's LanguageID falls back
    ''' to the company's value, then to "EN".
    ''' </summary>
    Public Sub New(companyKey As Long, userKey As Long)
        Me.companyKey = companyKey
        Me.userKey = userKey
        Dim preferredLanguage As String = "EN"
        Dim prefRow As DataRow = f.GetPreferenceRow(companyKey)
        If Not prefRow Is Nothing Then
            preferredLanguage = u.OverrideNull(prefRow("LanguageID"), "EN")
        End If
        permissions = New Rights(userKey, companyKey, True)
        langID = u.OverrideNull(permissions.user("LanguageID"), preferredLanguage)
        ' Creates the first SMTP object. The storage tables are already empty, so they need no
        ' clearing here.
        clearAll()
    End Sub

    ''' <summary>
    ''' By default stored bodies survive, so several stored pages can be sent after the message is
    ''' reset. Passing True also empties currentHTML and both tables, which restarts storage
    ''' numbering at "1".
    ''' </summary>
    Public Sub clearAll(Optional clearStoredEmails As Boolean = False)
        mail = New SMTP(companyKey, userKey)

        If clearStoredEmails Then
            currentHTML = ""
            emailStorage.Clear()
            DirectCast(urlKeys, Hashtable).Clear()
        End If
    End Sub

    Public ReadOnly Property lastEmailURL As String
        Get
            Return _lastEmailURL
        End Get
    End Property

    Public ReadOnly Property lastEmailKey As Long
        Get
            Return _lastEmailKey
        End Get
    End Property

    Public ReadOnly Property GeneratedHtml() As String
        Get
            Return currentHTML
        End Get
    End Property

    ''' <summary>
    ''' Returns 0 on failure or for an unmapped type, 1 when the body is set on mail, or the storage
    ''' key when storePage is True. A first stored page therefore also returns 1.
    ''' </summary>
    Public Function processEmailPage(type As EmailType, Optional key As Long = 0, Optional ByVal io As AS_Framework.ASObject = Nothing, Optional storePage As Boolean = False, Optional emailData As AS_Framework.ASObject = Nothing) As Integer
        Dim webDir As String = u.AppUrl() & "/emailV2/emailDesigns/"

        Dim convKey As Long
        Dim dataKey As Long
        Dim emailDataString As String = ""
        ' emailData is saved first so that its database key can travel inside io as _emailKey.
        If Not emailData Is Nothing Then
            emailDataString = u.OverrideBlank(jsonSer.SerializeASObject(emailData, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"))

            Dim d As New DAL
            d.RemoveParameters()
            d.AddParameter("@EmailData", emailDataString)
            d.ExecNonQuery("sptEmailDataInsert")
            dataKey = d.ReturnValue
            If dataKey > 0 Then
                ' io is ByVal. A new object created here stays local, but setting _emailKey on an
                ' io the caller passed in changes the caller's object.
                If io Is Nothing Then io = New AS_Framework.ASObject
                _lastEmailKey = dataKey
                io("_emailKey") = dataKey
            End If
        End If

        Dim pageName As String = getPageName(type)
        If pageName.Length > 0 Then
            ' Replacing '&' with '|' leaves the "&io=" separator as the only '&' in the text that
            ' gets encrypted.
            Dim passVals As String = u.OverrideBlank(jsonSer.SerializeASObject(io, "yyyy'-'MM'-'dd'T'HH':'mm':'ss")).Replace("&", "|")

            ' Result has the form webDir + page + "?QS=<encrypted k and io>&a=<encrypted auth
            ' token>".
            Dim fullUrl As String = webDir & pageName & "?QS=" & u.Encrypt("k=" & key.ToString & "&io=" & passVals, True) & "&a=" & u.getEncryptedAuthToken(userKey, companyKey, 5, , "session")

            Dim shortUrl As String = ""
            ' sec records the last stage reached and is appended to error messages. For example,
            ' "(2)" means the short URL was obtained but fetching the HTML failed.
            Dim sec As Integer = 0
            Try
                'get short url
                Dim f As New Functions
                ' The short URL is given an expiry one hour ahead in UTC.
                shortUrl = f.insertUrl(companyKey, userKey, fullUrl, Now.ToUniversalTime.AddHours(1))
                sec = 1

                ' Takes the text after "link=" and decrypts it into convKey, e.g. "...?link=ABC"
                ' gives "ABC". If decryption fails, convKey stays 0.
                Dim linkIndex As Integer = shortUrl.IndexOf("link=")
                If linkIndex >= 0 And shortUrl.Length >= linkIndex + 4 Then
                    Dim linkVal As String = shortUrl.Substring(linkIndex + 5)
                    If linkVal.Length > 0 Then
                        Try
                            convKey = u.Decrypt(linkVal, True)
                        Catch ex As Exception

                        End Try
                    End If
                End If

                sec = 2

                Dim sendHTML As String = ""
                ' The fetch is retried once. A second failure reaches the outer Catch with sec =
                ' 2.
                Try
                    sendHTML = HTTPService.send(shortUrl)
                Catch subEx As Exception
                    sendHTML = HTTPService.send(shortUrl)
                End Try
                sec = 3

                'create the new Page
                Dim vd As Uri = New Uri(webDir)
                _lastEmailURL = fullUrl

                sec = 4

                'call Premailer
                Dim x As PreMailer.Net.InlineResult = PreMailer.Net.PreMailer.MoveCssInline(vd, sendHTML, False, "#mobileStyle", Nothing, False, False)

                sec = 5

                ' Empty output falls through to logError("") and a return of 0.
                If x.Html.Length > 0 Then
                    currentHTML = x.Html
                    sec = 6
                    If storePage Then
                        ' Example: with two bodies already stored, this one is stored as "3" along
                        ' with its link key.
                        Dim nextKey As Integer = emailStorage.Count + 1
                        emailStorage(nextKey.ToString) = currentHTML
                        DirectCast(urlKeys, Hashtable)(nextKey.ToString) = convKey
                        Return nextKey
                    Else
                        mail.setHTMLBody(currentHTML, convKey)
                        Return 1
                    End If
                End If
            Catch ex As Exception
                ' Records the URLs, email data, stage and stack in the database, then in the email
                ' log, and returns 0.
                Dim d As New DAL
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@UserKey", userKey)
                d.AddParameter("@FullURL", fullUrl)
                d.AddParameter("@ShortURL", shortUrl)
                d.AddParameter("@EmailData", emailDataString)
                d.AddParameter("@ErrorMessage", ex.Message & "(" & sec & ")")
                d.AddParameter("@ErrorStackTrace", ex.StackTrace)
                d.ExecNonQuery("sptEmailErrorInsert")
                Me.logError(ex.Message & "(" & sec & ")::" & ex.StackTrace)
                Return 0
            End Try
        End If
        ' Reached for an unmapped type or empty inlined HTML; logs with an empty message.
        Me.logError("")
        Return 0
    End Function
    ''' <summary>
    ''' Stack frame 0 is this method and frame 1 is processEmailPage, so frame 2 names the method
    ''' that called processEmailPage. If writing the log fails, only a plain error entry is written.
    ''' </summary>
    Private Sub logError(msg As String)
        Try
            Dim s As New StackTrace

            u.logEmailToDB(u.logEmailGetUniqueID(), companyKey, userKey, mail.FromAddress, "", mail.Subject, "Error Processing Email Page: " & msg, s.GetFrame(2).GetMethod().DeclaringType.Name & "." & s.GetFrame(2).GetMethod().Name, "Error Processing Email Page")
        Catch ex As Exception
            u.logError("Email Error:" & msg)
        End Try

    End Sub
    ''' <summary>
    ''' Given an id, loads that stored body and link key, then calls itself with no id to send. An
    ''' unknown id returns False without sending anything. With no id, whatever body mail holds is
    ''' sent.
    ''' </summary>
    Public Function sendMail(Optional ByVal notificationID As String = "", Optional ByVal entity As String = "", Optional ByVal entityKey As Long = 0, Optional ByVal id As String = "", Optional resendEmailSendLogKey As Long = 0, Optional includeSignature As Boolean = True, Optional logEmailToDB As Boolean = True) As Boolean
        If id.Length > 0 Then
            If emailStorage.ContainsKey(id) Then
                mail.setHTMLBody(emailStorage(id), u.OverrideBlank(DirectCast(urlKeys, Hashtable)(id), 0))
                Return sendMail(notificationID, entity, entityKey, , resendEmailSendLogKey, includeSignature, logEmailToDB)
            Else
                Return False
            End If
        End If

        Return mail.sendMail(notificationID, entity, entityKey, True, resendEmailSendLogKey, includeSignature, logEmailToDB)
    End Function

#Region "Recipients"
    ''' <summary>
    ''' Recipients belong to the SMTP object, so clearAll replaces them along with it.
    ''' </summary>
    Public ReadOnly Property recipients() As Hashtable
        Get
            Return mail.Recipients
        End Get
    End Property
    Public Sub clearRecipients()
        mail.Recipients.Clear()
    End Sub
    Public Property sendIndividual() As Boolean
        Get
            Return mail.SendIndividual
        End Get
        Set(ByVal value As Boolean)
            mail.SendIndividual = value
        End Set
    End Property

    Public Function addTo(ByVal email As String, Optional displayName As String = "") As Boolean
        Return mail.addTo(email, displayName)
    End Function
    Public Function addMultipleTo(ByVal emails As String) As Boolean
        Return mail.addMultipleTo(emails)
    End Function
    Public Function addCc(ByVal email As String, Optional displayName As String = "") As Boolean
        Return mail.addCc(email, displayName)
    End Function
    Public Function addMultipleCc(ByVal emails As String) As Boolean
        Return mail.addMultipleCc(emails)
    End Function
    Public Function addBcc(ByVal email As String, Optional displayName As String = "") As Boolean
        Return mail.addBcc(email, displayName)
    End Function
    Public Function addMultipleBcc(ByVal emails As String) As Boolean
        Return mail.addMultipleBcc(emails)
    End Function
#End Region
#Region "Message"
    Public Function addBase64Images(ByVal bodyHtml As String) As String
        Return mail.addBase64Images(bodyHtml)
    End Function
    Public Property from() As String
        Get
            Return mail.From
        End Get
        Set(ByVal value As String)
            mail.From = value
        End Set
    End Property
    Public Property replyTo() As String
        Get
            Return mail.ReplyTo
        End Get
        Set(ByVal value As String)
            mail.ReplyTo = value
        End Set
    End Property
    Public Sub setFrom(ByVal email As String, ByVal name As String)
        mail.FromAddress = email
        mail.FromName = name
    End Sub
    Public Property fromAddress() As String
        Get
            Return mail.FromAddress
        End Get
        Set(ByVal value As String)
            mail.FromAddress = value
        End Set
    End Property
    Public Property fromName() As String
        Get
            Return mail.FromName
        End Get
        Set(ByVal value As String)
            mail.FromName = value
        End Set
    End Property
    Public Property subject() As String
        Get
            Return mail.Subject
        End Get
        Set(ByVal value As String)
            mail.Subject = value
        End Set
    End Property
    ''' <summary>
    ''' Expects "text|key|english". Example "x|12|Invoice ready": with langID "EN" it returns
    ''' "Invoice ready"; otherwise it returns string S12 from the type's file. When no translation
    ''' is found, the whole original value is returned. A non-numeric second part raises a
    ''' conversion error.
    ''' </summary>
    Public Function localizeSubject(value As String, Optional type As EmailType = 0) As String
        If Not value.IndexOf("|") < 0 Then
            Dim vals() As String = value.Split("|")
            If vals.Length >= 3 Then
                Dim key As Long = vals(1)
                Dim substitute As String = vals(2)
                If langID = "EN" Then Return substitute
                ' With the default type 0, which no member has, GetName returns Nothing. No file
                ' loads, so the original value is returned.
                substitute = translate(key, [Enum].GetName(GetType(EmailType), type))
                If substitute.Length > 0 Then Return substitute
            End If
        End If
        Return value
    End Function
    ''' <summary>
    ''' Returns "" for a key of 0 or less, or one missing from the table. Translated strings are
    ''' stored under "S" plus the number.
    ''' </summary>
    Private Function translate(ByVal stringKey As Long, ByVal actionID As String) As String
        If trans Is Nothing OrElse transActionID <> actionID Then loadTrans(actionID)
        If Not trans Is Nothing Then
            If stringKey > 0 Then
                If Not DirectCast(trans, Hashtable)("S" & stringKey.ToString) Is Nothing Then Return DirectCast(trans, Hashtable)("S" & stringKey.ToString)
            End If
        End If
        Return ""
    End Function
    ''' <summary>
    ''' trans is cleared first, so a failed download leaves it Nothing. Because translate reloads
    ''' whenever trans is Nothing, the same type is fetched again on the next call.
    ''' </summary>
    Private Sub loadTrans(ByVal actionID As String)
        trans = Nothing
        transActionID = actionID
        Try
            ' The file name comes from the lowercased type name and langID, e.g. ClientInvoice
            ' with "FR" gives "emailv2.subjects.clientinvoice_FR.json".
            Dim url As String = "https://wjstrings.s3.amazonaws.com/emailv2.subjects." & actionID.ToLower & "_" & langID & ".json"
            Dim val As String = u.RenderPageFromDifferentDomain(url)
            Dim jsonSer As New Converters.WJsonSerializer()
            trans = jsonSer.DeserializeObject(val)
        Catch ex As Exception

        End Try
    End Sub

#End Region
#Region "Attachments"
    ''' <summary>
    ''' Attachments live on the SMTP object and are lost when clearAll replaces it.
    ''' </summary>
    Public Function addAttachment(ByVal filePath As String) As Boolean
        Return mail.addAttachment(filePath)
    End Function
    Public Function addDataAttachment(ByVal fileName As String, ByVal data() As Byte) As Boolean
        Return mail.addDataAttachment(fileName, data)
    End Function
    Public Sub dropAttachments()
        mail.dropAttachments()
    End Sub
#End Region
End Class
