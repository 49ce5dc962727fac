' Builds HTML email bodies by fetching server-rendered design pages and sends them through a
' per-instance SMTP object. A caller constructs the class, which picks the language from company
' and user preferences. It then sets recipients, sender and subject through the wrapper members
' and calls processEmailPage. That call optionally saves email data, builds an encrypted page URL,
' shortens it, downloads the page, inlines its CSS and sets it as the body, after which sendMail
' sends it. With storePage set, several rendered bodies can be kept under numeric string ids and
' sent one at a time later through sendMail's id argument. Subjects can be localized from JSON
' translation files cached per email type.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports PreMailer.Net
Imports Newtonsoft.Json

Namespace WJAPP
Public Class EmailV2

  'Passing in a tempalte name here can cause a lot of issues with spelling and forgetting to update the current name if it changes.  Using a few enums to help with this
  Public Enum EmailType
    ''' <summary>
    ''' Values are spaced by tens, with related variants taking the next units. getPageName maps
    ''' each member to a design page, and localizeSubject passes the member's name from Enum.GetName
    ''' into the translation file name, so renaming a member changes which translation file is
    ''' requested.
    ''' </summary>
    CalendarNotification = 10
    CalendarAttendance = 11
    Activity = 20
    ProjectStatus = 30
    AssignmentNotification = 31
    AssignmentNotificationComplete = 32
    AssignmentNotificationService = 33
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
    EmailRequest = 90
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
    Forecast = 300
    FileUpload = 310
    TaskAssignmentHandoff = 320
    CreditCardAuth = 330
    ACHAuth = 335
    ApiStatus = 340
    UpdateProjectSettings = 350
    EmailJE = 360
    EmailJERejected = 365
  End Enum

  Private u As New Utilities
  Private jsonSer As New Converters.WJsonSerializer
  Private permissions As Rights
  Private f As New Functions
  ''' <summary>
  ''' Starts as "EN" and is overwritten by the constructor; localizeSubject returns the default
  ''' subject text directly only when this equals "EN".
  ''' </summary>
  Private langID As String = "EN"
  Private mail As SMTP
  Private companyKey As Long
  Private userKey As Long
  Private currentHTML As String
  ''' <summary>
  ''' emailStorage and urlKeys share keys: the 1-based reference number as a string maps to a
  ''' rendered body and to the link key decrypted from its short URL. Both are emptied only by
  ''' clearAll(True).
  ''' </summary>
  Private emailStorage As New Hashtable
  Private urlKeys As New ASObject
  Private _lastEmailURL As String = ""
  ''' <summary>
  ''' Holds the key from the last successful email data insert; it is not reset when a later call
  ''' has no email data or the insert returns 0.
  ''' </summary>
  Private _lastEmailKey As Long

  ''' <summary>
  ''' Types without a case here, such as ChangeReview, get an empty name, which makes
  ''' processEmailPage write an error log entry and return 0 without sending anything.
  ''' </summary>
  Private Function getPageName(ByVal type As EmailType) As String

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

      Case Else
        Return ""

    End Select

  End Function

  Public Sub New(ByVal companyKey As Long, ByVal userKey As Long)

    Me.companyKey = companyKey
    Me.userKey = userKey

    ' The user's LanguageID from Rights wins, then the company preference row's LanguageID, then
    ' "EN"; the preference row is read first so it can act as the fallback.
    Dim defaultLangId As String = "EN"
    Dim prefRow As DataRow = f.GetPreferenceRow(companyKey)
    If prefRow IsNot Nothing Then defaultLangId = u.OverrideNull(prefRow.Item("LanguageID"), "EN")
    permissions = New Rights(userKey, companyKey, True)
    langID = u.OverrideNull(permissions.user("LanguageID"), defaultLangId)

    ' Only creates the SMTP object here; the storage collections already start empty from their
    ' field initializers.
    clearAll(False)

  End Sub

  Public Sub clearAll(Optional ByVal clearStoredEmails As Boolean = False)

    ' Each call replaces the SMTP instance, so recipients, sender, subject, body and attachments
    ' set on the previous instance are no longer used. Call this before configuring a new message,
    ' not between configuring it and sendMail.
    mail = New SMTP(companyKey, userKey)

    If clearStoredEmails = True Then
      currentHTML = ""
      emailStorage.Clear()
      urlKeys.Clear()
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

  ''' <summary>
  ''' Returns 0 on any failure (no design page, empty inlined HTML or an exception), 1 on success
  ''' without storing, or the new 1-based storage id when storePage is True. For example, with two
  ''' pages already stored the next stored page returns 3, and sendMail(id:="3") later sends it.
  ''' Every successful call also makes the page mail's current body.
  ''' </summary>
  Public Function processEmailPage(ByVal type As EmailType, Optional ByVal key As Long = 0, Optional ByVal io As ASObject = Nothing, Optional ByVal storePage As Boolean = False, Optional ByVal emailData As ASObject = Nothing) As Integer

    Dim linkKey As Long

    'Figure out our URL here so we do not have to do it for every email
    Dim pagePath As String
    ' pagePath is also the base URI that PreMailer uses below to resolve relative stylesheet
    ' references in the design page.
    If u.GetAppSetting("InstallLocation").ToUpper = "DEVELOPMENT" Then
      pagePath = "http://localhost/wjapp/emailV2/emailDesigns/"
    Else
      pagePath = u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "platinum/emailV2/emailDesigns/"
    End If

    Dim emailDataText As String = ""

    ' Email data is serialized to JSON with ISO-style timestamps and saved by sptEmailDataInsert.
    ' A positive returned key is passed to the page inside io as _emailKey, creating io if the
    ' caller passed Nothing.
    If emailData IsNot Nothing Then

      emailDataText = u.OverrideBlank(jsonSer.SerializeASObject(emailData, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"))

      Dim d As New DAL

      d.RemoveParameters(False)
      d.AddParameter("@EmailData", emailDataText, 0, 0)
      d.ExecNonQuery("sptEmailDataInsert")

      Dim emailKey As Long = d.ReturnValue
      If emailKey > 0 Then
        If io Is Nothing Then io = New ASObject
        _lastEmailKey = emailKey
        io("_emailKey") = emailKey
      End If

    End If

    Dim pageName As String = getPageName(type)
    If pageName.Length > 0 Then

      ' The query string carries the record key k and the JSON-serialized io, encrypted together
      ' into QS, plus a separately encrypted auth token for this user and company in parameter a.
      Dim mailUrl As String = pagePath & pageName & "?QS=" & u.Encrypt("k=" & key & "&io=" & u.OverrideBlank(jsonSer.SerializeASObject(io, "yyyy'-'MM'-'dd'T'HH':'mm':'ss")), True, False, False) & "&a=" & u.getEncryptedAuthToken(userKey, companyKey, 5, "")

      Dim shortUrl As String = ""
      ' stage records how far the steps got and is appended to logged errors. For example, "(2)"
      ' means the page fetch failed even after the retry, and "(0)" means URL shortening failed.
      Dim stage As Integer = 0

      Try

        Dim f As New Functions
        ' The shortener is passed a UTC time one hour after now along with the full URL.
        shortUrl = f.insertUrl(companyKey, userKey, mailUrl, Now.ToUniversalTime.AddHours(1))

        stage = 1

        ' The link key is the decrypted text after "link=", so for "...?link=XYZ" it decrypts
        ' "XYZ". If decryption throws, linkKey stays 0 and the page is still fetched.
        Dim indexOfLink As Integer = shortUrl.IndexOf("link=")
        If indexOfLink >= 0 And shortUrl.Length >= indexOfLink + 4 Then
          Dim linkPart As String = shortUrl.Substring(indexOfLink + 5)
          If linkPart.Length > 0 Then
            Try
              linkKey = u.Decrypt(linkPart, True, False) 'For some reason some linkparts do not have encrypted information
            Catch ex As Exception
            End Try
          End If
        End If

        stage = 2

        'even though we tell it to ignore https some of the shortly links are still failing.  Going to try a retry before we actually die.
        Dim html As String = ""
        Try
          ' The page is requested through the short URL, not mailUrl. A failure on the retry is
          ' not caught here and falls to the outer handler with stage 2.
          html = HTTPService.Send(shortUrl, "", HTTPService.HTTPMethod.GET, "", "", False, "", "", False, True, True, True, False)
        Catch ex As Exception
          html = HTTPService.Send(shortUrl, "", HTTPService.HTTPMethod.GET, "", "", False, "", "", False, True, True, True, False)
        End Try

        stage = 3

        Dim baseUrl As New Uri(pagePath)

        ' Records the full, unshortened URL before inlining, so it is set even if PreMailer then
        ' fails.
        _lastEmailURL = mailUrl

        stage = 4

        ' PreMailer inlines the page's CSS. Style elements are kept because removeStyleElements is
        ' False, and "#mobileStyle" is passed as the ignored selector so that block is not
        ' inlined.
        Dim res As InlineResult = PreMailer.Net.PreMailer.MoveCssInline(baseUrl, html, False, "#mobileStyle", Nothing, False, False)

        stage = 5

        'This is the best estimate of an error from html email parsing and moving the CSS Inline.  We likely will due to a url being renamed.
        If res.Html.Length > 0 Then

          currentHTML = res.Html
          mail.SetHTMLBody(currentHTML, linkKey)

          stage = 6

          If storePage = True Then
            ' Ids are the current count plus one. They stay sequential because entries are only
            ' ever added one at a time or cleared all together.
            Dim refValue As Integer = emailStorage.Count + 1
            emailStorage(refValue.ToString) = currentHTML
            urlKeys(refValue.ToString) = linkKey
            Return refValue
          Else
            Return 1
          End If

        End If

      Catch ex As Exception

        'Pretty crappy, but we should try to log some more information about the issue that occured when sending for a certain user, otherwise it can be extremely difficult to track down
        Dim d As New DAL

        ' Failures are recorded twice: the URLs, email data, stage and stack trace go to
        ' sptEmailErrorInsert, then logError writes an email-log entry.
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@UserKey", userKey, 0, 0)
        d.AddParameter("@FullURL", mailUrl, 0, 0)
        d.AddParameter("@ShortURL", shortUrl, 0, 0)
        d.AddParameter("@EmailData", emailDataText, 0, 0)
        d.AddParameter("@ErrorMessage", ex.Message & "(" & stage & ")", 0, 0)
        d.AddParameter("@ErrorStackTrace", ex.StackTrace, 0, 0)
        d.ExecNonQuery("sptEmailErrorInsert")

        logError(ex.Message & "(" & stage & ")" & "::" & ex.StackTrace)

        Return 0

      End Try

    End If

    ' Reached when the type has no page or the inlined HTML came back empty; the logged message is
    ' blank in both cases.
    logError("")

    Return 0

  End Function

  ''' <summary>
  ''' Frame 0 of the new StackTrace is logError and frame 1 is processEmailPage, so frame 2 names
  ''' the method that called processEmailPage as the log source. If writing the email log throws,
  ''' the message goes to the general error log instead.
  ''' </summary>
  Private Sub logError(ByVal msg As String)

    Try
      Dim st As New StackTrace()
      u.logEmailToDB(u.logEmailGetUniqueID, companyKey, userKey, mail.FromAddress, "", mail.Subject, "Error Processing Email Page: " & msg, st.GetFrame(2).GetMethod().DeclaringType.Name & "." & st.GetFrame(2).GetMethod().Name, "Error Processing Email Page", "", "", 0, "", 1, 0, "", 0, 0, 0)
    Catch ex As Exception
      u.logError("Email Error:" & msg)
    End Try

  End Sub

  ''' <summary>
  ''' With an id, the stored body and its link key (0 if none) replace mail's current body, then the
  ''' method calls itself with an empty id to send. An unknown id returns False without sending.
  ''' With no id it sends whatever body mail currently holds.
  ''' </summary>
  Public Function sendMail(Optional ByVal notificationID As String = "", Optional ByVal entity As String = "", Optional ByVal entityKey As Long = 0, Optional id As String = "", Optional ByVal resendEmailSendLogKey As Long = 0, Optional ByVal includeSignature As Boolean = True, Optional ByVal logEmailToDB As Boolean = True) As Boolean

    If id.Length > 0 Then

      If emailStorage.ContainsKey(id) = True Then

        mail.SetHTMLBody(CStr(emailStorage(id)), u.OverrideBlank(urlKeys(id), 0L, ""))

        Return sendMail(notificationID, entity, entityKey, "", resendEmailSendLogKey, includeSignature, logEmailToDB)

      Else

        Return False

      End If

    Else
      Return mail.SendMail(notificationID, entity, entityKey, True, resendEmailSendLogKey, includeSignature, logEmailToDB)
    End If

  End Function

  'Mail Nested members

  Public ReadOnly Property recipients As Hashtable
    Get
      ' Reads from the current SMTP instance, which clearAll replaces.
      Return mail.Recipients
    End Get
  End Property

  Public Sub clearRecipients()
    ' Clears only the current SMTP instance's recipients; recipients added before a clearAll
    ' already belong to the discarded instance.
    mail.Recipients.Clear()
  End Sub

  Public Property sendIndividual As Boolean
    Get
      Return mail.SendIndividual
    End Get
    Set(value As Boolean)
      mail.SendIndividual = value
    End Set
  End Property

  Public Function addTo(ByVal email As String, Optional ByVal displayName As String = "") As Boolean
    Return mail.AddTo(email, displayName)
  End Function

  Public Function addMultipleTo(ByVal emails As String) As Boolean
    Return mail.AddMultipleTo(emails)
  End Function

  Public Function addCc(ByVal email As String, Optional ByVal displayName As String = "") As Boolean
    Return mail.AddCc(email, displayName)
  End Function

  Public Function addMultipleCc(ByVal emails As String) As Boolean
    Return mail.AddMultipleCc(emails)
  End Function

  Public Function addBcc(ByVal email As String, Optional ByVal displayName As String = "") As Boolean
    Return mail.AddBcc(email, displayName)
  End Function

  Public Function addMultipleBcc(ByVal emails As String) As Boolean
    Return mail.AddMultipleBcc(emails)
  End Function

  Public Function addBase64Images(ByVal bodyHtml As String) As String
    Return mail.AddBase64Images(bodyHtml)
  End Function

  Public Property from As String
    Get
      Return mail.From
    End Get
    Set(value As String)
      mail.From = value
    End Set
  End Property

  Public Property replyTo As String
    Get
      Return mail.ReplyTo
    End Get
    Set(value As String)
      mail.ReplyTo = value
    End Set
  End Property

  Public Sub setFrom(ByVal email As String, ByVal name As String)
    ' Writes FromAddress and FromName, which are different members from the one the from property
    ' sets.
    mail.FromAddress = email
    mail.FromName = name
  End Sub

  Public Property fromAddress As String
    Get
      Return mail.FromAddress
    End Get
    Set(value As String)
      mail.FromAddress = value
    End Set
  End Property

  Public Property fromName As String
    Get
      Return mail.FromName
    End Get
    Set(value As String)
      mail.FromName = value
    End Set
  End Property

  Public Property subject As String
    Get
      Return mail.Subject
    End Get
    Set(value As String)
      mail.Subject = value
    End Set
  End Property

  Public Function localizeSubject(ByVal value As String, ByVal type As EmailType) As String

    '{mailing_list_languages|L|String Subject}

    If value.IndexOf("|") >= 0 Then

      ' The expected form is prefix|numericKey|default. For example, "x|12|Welcome" returns
      ' "Welcome" for EN; other languages look up S12 in this type's translation file, and if that
      ' is empty the whole original value is returned, not the default.
      Dim parts() As String = value.Split("|"c)
      If parts.Length >= 3 Then

        ' CLng throws if the middle part is not numeric, and the exception reaches the caller.
        Dim stringKey As Long = CLng(parts(1))
        Dim stringDefault As String = parts(2)

        If langID = "EN" Then
          Return stringDefault
        Else

          Dim translated As String = translate(stringKey, System.Enum.GetName(GetType(EmailType), type))
          If translated.Length > 0 Then Return translated

        End If

      End If

    End If

    Return value

  End Function

  Private trans As ASObject
  Private transActionID As String = ""

  Private Function translate(ByVal stringKey As Long, ByVal actionID As String) As String

    ' Translations load once per instance and type. A failed load leaves trans Nothing and is
    ' retried on the next call.
    If trans Is Nothing OrElse transActionID <> actionID Then loadTrans(actionID)
    If trans IsNot Nothing Then
      ' Translation keys are "S" plus the numeric key. A key of 0 or less, or a missing entry,
      ' yields an empty string, which localizeSubject treats as no translation.
      If stringKey > 0 Then
        If trans("S" & stringKey.ToString) IsNot Nothing Then
          Return CStr(trans("S" & stringKey.ToString))
        End If
      End If
    End If

    Return ""

  End Function

  Private Sub loadTrans(ByVal actionID As String)

    ' Clearing trans before fetching means a failed load never leaves the previous type's strings
    ' in place under the new actionID.
    trans = Nothing
    transActionID = actionID
    Try
      'This should pull the same translation file from the server that is being used for the web pages.
      Dim transUrl As String = "https://translations.example/emailv2.subjects." & actionID.ToLower & "_" & langID & ".json"
      Dim transJson As String = u.RenderPageFromDifferentDomain(transUrl)
      Dim jsonSer As New Converters.WJsonSerializer
      trans = jsonSer.DeserializeObject(transJson)
    Catch ex As Exception
    End Try

  End Sub

  Public Function addAttachment(ByVal filePath As String) As Boolean
    ' Attachments are held by the SMTP instance, so clearAll also drops them from the message
    ' being built.
    Return mail.AddAttachment(filePath)
  End Function

  Public Function addDataAttachment(ByVal fileName As String, ByVal data As Byte()) As Boolean
    Return mail.AddDataAttachment(fileName, data)
  End Function

  Public Sub dropAttachments()
    mail.DropAttachments()
  End Sub

End Class
End Namespace
