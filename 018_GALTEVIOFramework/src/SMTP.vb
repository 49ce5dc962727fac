' Builds and delivers email through the Chilkat Email and MailMan objects, either by sending over
' SMTP or by writing a rendered message file into a queue folder, and logs each step to the
' database. The constructors read SMTP settings from application settings first and then replace
' them with a company's preference row when that row names its own server; that same branch also
' sets the queue folder. Callers set From, Subject and body, fill the Recipients, Ccs and Bccs
' tables through the Add methods, and then call SendMail. SendMail appends the signature and
' footer, picks per-recipient or batch delivery, and resets the per-send state (newHTMLBody,
' urlKey) when it finishes.
Imports Chilkat
Imports System.Web
Imports System.Diagnostics
Imports System.IO
Imports System.Drawing
Imports System.Text.RegularExpressions

Public Class SMTP

	''' <summary>
	''' Connection settings start empty. Every constructor fills them from application settings,
	''' then may replace them from company preferences. CanConnect, CanLogin and SendMail copy them
	''' onto a fresh MailMan each time they run.
	''' </summary>
	Dim msSmtpServer As String = ""
	Dim msSmtpUserID As String = ""
	Dim msSmtpPassword As String = ""
	Dim msSmtpAuthMethod As String = ""
	Dim msSmtpPort As String = ""
	''' <summary>
	''' 1 turns on implicit SSL and 2 turns on STARTTLS. Any other value, including the default 0,
	''' leaves both off on the MailMan.
	''' </summary>
	Dim miSmtpSSL As Short = 0
	''' <summary>
	''' When True, the OAuth access token is given to MailMan in place of the password. The password
	''' is then never set, even when one is configured.
	''' </summary>
	Dim mbUseOAuth As Boolean = False
	Dim msOAuthAccessToken As String = ""
	''' <summary>
	''' Keyed by email address, with the display name as value. The Add methods check Contains
	''' before adding, so an address already present keeps its first display name. SendMail reads
	''' Key as the address and Value as the name.
	''' </summary>
	Public Recipients As New Hashtable
	Public Ccs As New Hashtable
	Public Bccs As New Hashtable
	''' <summary>
	''' The single message object shared by every body, header and attachment member. SendMail sends
	''' it as is and clears only its recipient lists.
	''' </summary>
	Dim moEmail As Chilkat.Email

	Dim msBody As String
	Dim msSubject As String
	''' <summary>
	''' True makes SendMail send or queue one message per To entry, rewriting SSO links for each
	''' recipient. False sends or queues one message carrying every recipient.
	''' </summary>
	Public SendIndividual As Boolean = True

	Public sLastError As String = ""

	''' <summary>
	''' Sender used by the From setter when the given value is empty or when the company forces the
	''' system sender. Company preferences replace it.
	''' </summary>
	Dim systemEmail As String = "system@evrebex.com"
	''' <summary>
	''' Read from the ForceSystemAsFrom preference. Only the value 1 changes what the From setter
	''' does.
	''' </summary>
	Dim forceSystemAsFrom As Short
	''' <summary>
	''' When True, the From setter does not copy the caller's address into ReplyTo while the system
	''' sender is forced.
	''' </summary>
	Dim excludeReplyTo As Boolean = False
	Dim prefVal As String = String.Empty
	Dim f As New Functions
	Public s As DBSession
	''' <summary>
	''' Company preference row, loaded when the company key is positive. SetEmailFooter reads
	''' EmailFooter from it, and UpdateSSOLinks reads SSOURLPrefix from it. Both do nothing while it
	''' is Nothing.
	''' </summary>
	Dim rPref As DataRow
	''' <summary>
	''' Set only by the constructor that takes a user key. SetEmailSignature reads Signature and
	''' SignatureFont from it, so the other constructors never produce a signature.
	''' </summary>
	Dim user As DataRow
	''' <summary>
	''' The company and user keys start every queue file name and are passed to every database log
	''' call. 0 means no company was resolved.
	''' </summary>
	Dim _companyKey As Long = 0
	Dim _userKey As Long = 0

	Dim u As New Utilities

	''' <summary>
	''' Queue folder. It stays empty unless company preferences supply an SMTP server, or the
	''' ForceSMTPPath setting is on at send time. While it is empty, SendMail sends directly over
	''' SMTP.
	''' </summary>
	Dim msSMTPPath As String = ""
	''' <summary>
	''' Written into each queue file header as siteID. It is filled only in the same branch that
	''' sets the queue path.
	''' </summary>
	Dim msSiteID As String = ""

	''' <summary>
	''' Resolves settings by company key alone. The company values replace the application ones only
	''' when the company preference row has a non-blank SMTPServer. When they do, all six connection
	''' values are replaced together.
	''' </summary>
	Public Sub New(Optional ByVal companyKey As Long = 0)
		_companyKey = companyKey

		msSmtpServer = u.GetAppSetting("SMTPServer")
        msSmtpUserID = u.GetAppSetting("SMTPUserID")
        msSmtpPassword = u.GetAppSetting("SMTPPassword")
		msSmtpAuthMethod = u.GetAppSetting("SMTPAuthMethod")
		' Port and SSL mode pass 25 and 0 to OverrideBlank as fallbacks for a blank setting.
		msSmtpPort = u.OverrideBlank(u.GetAppSetting("SMTPPort"), 25, "")
		miSmtpSSL = u.OverrideBlank(u.GetAppSetting("SMTPSSL"), 0, "")

		moEmail = New Chilkat.Email

        ' With a company key of 0 the application-level server is used, rPref stays Nothing, and
        ' no footer or SSO rewriting happens later.
        If _companyKey > 0 Then
            rPref = f.GetPreferenceRow(_companyKey)
            If Not rPref Is Nothing Then
                systemEmail = u.OverrideNull(rPref.Item("SystemEmail"), "system@Evrebex.com")
                forceSystemAsFrom = u.OverrideNull(rPref.Item("ForceSystemAsFrom"), 0)
                If u.OverrideNull(rPref.Item("Customizations")).Contains("ExcludeReplyTo") Then excludeReplyTo = True
                ' This check decides between the two send modes. A company with its own server
                ' also gets the queue path, so its mail is written to files instead of sent
                ' directly.
                If u.OverrideNull(rPref.Item("SMTPServer")).Length > 0 Then
                    msSmtpServer = u.OverrideNull(rPref.Item("SMTPServer"))
                    msSmtpUserID = u.OverrideNull(rPref.Item("SMTPUserID"))
                    ' The stored password is decrypted with u.Decrypt before it is used.
                    msSmtpPassword = u.Decrypt(u.OverrideNull(rPref.Item("SMTPPassword")), True, False)
                    msSmtpAuthMethod = u.OverrideNull(rPref.Item("SMTPAuthMethod"))
                    msSmtpPort = u.OverrideNull(rPref.Item("SMTPPort"), 25)
                    miSmtpSSL = u.OverrideNull(rPref.Item("SMTPSSL"), 0)
                    msSMTPPath = u.OverrideBlank(u.GetAppSetting("SMTPPath"), "C:\SMTP\queue")
                    msSiteID = u.OverrideBlank(u.GetAppSetting("InstallLocation"), "")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same settings resolution as the company-only constructor, plus a user row that drives the
    ''' signature and the default sender. From is assigned only after the preferences are read,
    ''' because the From setter depends on forceSystemAsFrom and excludeReplyTo.
    ''' </summary>
    Public Sub New(ByVal companyKey As Long, ByVal userKey As Long)
		_companyKey = companyKey
		_userKey = userKey

		' The user row is fetched first and read without a Nothing check at the end of the
		' constructor.
		user = f.GetUserRow(userKey)

		msSmtpServer = u.GetAppSetting("SMTPServer")
        msSmtpUserID = u.GetAppSetting("SMTPUserID")
        msSmtpPassword = u.GetAppSetting("SMTPPassword")
		msSmtpAuthMethod = u.GetAppSetting("SMTPAuthMethod")
		msSmtpPort = u.OverrideBlank(u.GetAppSetting("SMTPPort"), 25, "")
		miSmtpSSL = u.OverrideBlank(u.GetAppSetting("SMTPSSL"), 0, "")

		moEmail = New Chilkat.Email

		If _companyKey > 0 Then
			rPref = f.GetPreferenceRow(_companyKey)
			If Not rPref Is Nothing Then
				systemEmail = u.OverrideNull(rPref.Item("SystemEmail"), "system@Evrebex.com")
				forceSystemAsFrom = u.OverrideNull(rPref.Item("ForceSystemAsFrom"), 0)
				If u.OverrideNull(rPref.Item("Customizations")).Contains("ExcludeReplyTo") Then excludeReplyTo = True
				' When the AdminSite setting is non-zero, company SMTP settings are ignored. The
				' admin site then always uses the application-level server and never sets a queue
				' path.
				If u.OverrideBlank(u.GetAppSetting("AdminSite"), 0, "") = 0 Then
					If u.OverrideNull(rPref.Item("SMTPServer")).Length > 0 Then
						msSmtpServer = u.OverrideNull(rPref.Item("SMTPServer"))
						msSmtpUserID = u.OverrideNull(rPref.Item("SMTPUserID"))
						msSmtpPassword = u.Decrypt(u.OverrideNull(rPref.Item("SMTPPassword")), True, False)
						msSmtpAuthMethod = u.OverrideNull(rPref.Item("SMTPAuthMethod"))
						msSmtpPort = u.OverrideNull(rPref.Item("SMTPPort"), 25)
                        miSmtpSSL = u.OverrideNull(rPref.Item("SMTPSSL"), 0)
                        msSMTPPath = u.OverrideBlank(u.GetAppSetting("SMTPPath"), "C:\SMTP\queue")
                        msSiteID = u.OverrideBlank(u.GetAppSetting("InstallLocation"), "")
                    End If
				End If
			End If
		End If

		' Routed through the From setter. A blank user email falls back to systemEmail, and
		' forceSystemAsFrom = 1 replaces it with systemEmail.
		Me.From = u.OverrideBlank(user.Item("Email"))
		' Assigned after From, so any ReplyTo set by the From setter is replaced with the user's
		' email.
		Me.ReplyTo = u.OverrideBlank(user.Item("Email"), Me.From)

	End Sub


    ''' <summary>
    ''' Takes the company and user from a Rights object when one is given, and from the session
    ''' otherwise. With Rights, the preference values come from r.Pref, but rPref is still loaded
    ''' for the footer and SSO rewriting.
    ''' </summary>
    Public Sub New(ByVal session As DBSession, Optional ByVal r As Rights = Nothing)

        msSmtpServer = u.GetAppSetting("SMTPServer")
        msSmtpUserID = u.GetAppSetting("SMTPUserID")
        msSmtpPassword = u.GetAppSetting("SMTPPassword")
        msSmtpAuthMethod = u.GetAppSetting("SMTPAuthMethod")
        msSmtpPort = u.OverrideBlank(u.GetAppSetting("SMTPPort"), 25, "")
        miSmtpSSL = u.OverrideBlank(u.GetAppSetting("SMTPSSL"), 0, "")

        moEmail = New Chilkat.Email
        If Not IsNothing(r) Then
            ' A client login uses the owner company rather than the user's own company. The user
            ' key is read only when the resulting company key is positive.
            _companyKey = u.OverrideNull(r.user.Item("CompanyKey"), 0)
            If r.ClientLogin Then _companyKey = r.user.Item("OwnerCompanyKey")
            If _companyKey > 0 Then
                rPref = f.GetPreferenceRow(_companyKey)
                _userKey = u.OverrideNull(r.user.Item("UserKey"), 0)
                systemEmail = u.OverrideNull(r.Pref.Item("SystemEmail"), "system@Evrebex.com")
                forceSystemAsFrom = u.OverrideNull(r.Pref.Item("ForceSystemAsFrom"), 0)
                ' In this branch the ExcludeReplyTo flag comes from the Rights customization check
                ' rather than from the Customizations column.
                excludeReplyTo = r.hasCustomization("ExcludeReplyTo")
                ' As in the other constructors, the company SMTP settings, queue path and site ID
                ' are applied only when the preference names a server.
                If u.OverrideNull(r.Pref.Item("SMTPServer")).Length > 0 Then
                    msSmtpServer = u.OverrideNull(r.Pref.Item("SMTPServer"))
                    msSmtpUserID = u.OverrideNull(r.Pref.Item("SMTPUserID"))
                    msSmtpPassword = u.Decrypt(u.OverrideNull(r.Pref.Item("SMTPPassword")), True, False)
                    msSmtpAuthMethod = u.OverrideNull(r.Pref.Item("SMTPAuthMethod"))
                    msSmtpPort = u.OverrideNull(r.Pref.Item("SMTPPort"), 25)
                    miSmtpSSL = u.OverrideNull(r.Pref.Item("SMTPSSL"), 0)
                    msSMTPPath = u.OverrideBlank(u.GetAppSetting("SMTPPath"), "C:\SMTP\queue")
                    msSiteID = u.OverrideBlank(u.GetAppSetting("InstallLocation"), "")
                End If
            End If

        Else
            ' Session path. The preference row is read directly, and the customization string is
            ' fetched separately after the SMTP settings.
            _companyKey = session.CompanyKey
            If _companyKey > 0 Then
                _userKey = session.UserKey
                rPref = f.GetPreferenceRow(_companyKey)
                If Not rPref Is Nothing Then
                    systemEmail = u.OverrideNull(rPref.Item("SystemEmail"), "system@Evrebex.com")
                    forceSystemAsFrom = u.OverrideNull(rPref.Item("ForceSystemAsFrom"), 0)
                    If u.OverrideNull(rPref.Item("SMTPServer")).Length > 0 Then
                        msSmtpServer = u.OverrideNull(rPref.Item("SMTPServer"))
                        msSmtpUserID = u.OverrideNull(rPref.Item("SMTPUserID"))
                        msSmtpPassword = u.Decrypt(u.OverrideNull(rPref.Item("SMTPPassword")), True, False)
                        msSmtpAuthMethod = u.OverrideNull(rPref.Item("SMTPAuthMethod"))
                        msSmtpPort = u.OverrideNull(rPref.Item("SMTPPort"), 25)
                        miSmtpSSL = u.OverrideNull(rPref.Item("SMTPSSL"), 0)
                        msSMTPPath = u.OverrideBlank(u.GetAppSetting("SMTPPath"), "C:\SMTP\queue")
                        msSiteID = u.OverrideBlank(u.GetAppSetting("InstallLocation"), "")
                    End If
                End If
                prefVal = f.GetPreference(_companyKey, "Customizations")
                ' Set from whether the Customizations preference text contains ExcludeReplyTo.
                excludeReplyTo = u.OverrideNull(prefVal.Contains("ExcludeReplyTo"))
            End If
        End If
    End Sub

	''' <summary>
	''' Overrides the server resolved by the constructor. SendMail returns False at once while this
	''' is empty.
	''' </summary>
	Public Property SMTPServer() As String
		Get
			Return msSmtpServer
		End Get
		Set(ByVal _value As String)
			msSmtpServer = _value
		End Set
	End Property

	Public Property SMTPUserID() As String
		Get
			Return msSmtpUserID
		End Get
		Set(ByVal _value As String)
			msSmtpUserID = _value
		End Set
	End Property

	Public Property SMTPPassword() As String
		Get
			Return msSmtpPassword
		End Get
		Set(ByVal _value As String)
			msSmtpPassword = _value
		End Set
	End Property

	Public Property SMTPAuthMethod() As String
		Get
			Return msSmtpAuthMethod
		End Get
		Set(ByVal _value As String)
			msSmtpAuthMethod = _value
		End Set
	End Property

	''' <summary>
	''' Kept as a string and assigned to MailMan.SmtpPort, which takes a number, so a non-numeric
	''' value fails at that assignment.
	''' </summary>
	Public Property SMTPPort() As String
		Get
			Return msSmtpPort
		End Get
		Set(ByVal _value As String)
			msSmtpPort = _value
		End Set
	End Property

	''' <summary>
	''' Same encoding as the field: 1 for implicit SSL, 2 for STARTTLS.
	''' </summary>
	Public Property SMTPSSL() As Short
		Get
			Return miSmtpSSL
		End Get
		Set(ByVal _value As Short)
			miSmtpSSL = _value
		End Set
	End Property

    Public Property UseOAuth() As Boolean
        Get
            Return mbUseOAuth
        End Get
        Set(ByVal _value As Boolean)
            mbUseOAuth = _value
        End Set
	End Property

	''' <summary>
	''' Used only while UseOAuth is True. It is then handed to MailMan in place of the password.
	''' </summary>
	Public Property OAuthAccessToken() As String
		Get
			Return msOAuthAccessToken
		End Get
		Set(ByVal _value As String)
			msOAuthAccessToken = _value
		End Set
	End Property

	''' <summary>
	''' Exposes the underlying message. Assigning a new object changes what every later body,
	''' recipient and SendMail call works on.
	''' </summary>
	Public Property Email() As Chilkat.Email
		Get
			Return moEmail
		End Get
		Set(ByVal _value As Chilkat.Email)
			moEmail = _value
		End Set
	End Property

    ''' <summary>
    ''' Checks that the server accepts a connection without logging in. The MailMan is set up the
    ''' same way as in SendMail, except that no auth method is set.
    ''' </summary>
    Public ReadOnly Property CanConnect() As Boolean
        Get
            Dim glob As New Chilkat.Global()
            ' The unlock result is not checked before the connection test.
            Dim success As Boolean = glob.UnlockBundle("YOUR_CHILKAT_UNLOCK_CODE")
            ' Create the SMTP email object.
            Dim mailman As New Chilkat.MailMan()

            ' Set the SMTP server.
            mailman.SmtpHost = msSmtpServer

            'Set SMTP login and password (if the SMTP server
            'requires authentication).
            If msSmtpUserID.Length > 0 Then mailman.SmtpUsername = msSmtpUserID

            ' Username and password are applied only when non-empty. The OAuth token takes the
            ' password's place when UseOAuth is set.
            If UseOAuth Then
                mailman.OAuth2AccessToken = msOAuthAccessToken
            Else
                If msSmtpPassword.Length > 0 Then mailman.SmtpPassword = msSmtpPassword
            End If

            mailman.SmtpPort = msSmtpPort

            ' Most servers use SSL/TLS these days...
            If miSmtpSSL = 1 Then
                mailman.SmtpSsl = True
            ElseIf miSmtpSSL = 2 Then
                mailman.StartTLS = True
            End If

            ' Connect to the SMTP server.
            Dim success2 As Boolean
            ' VerifySmtpConnection returns True when the host and port answer with the chosen SSL
            ' mode.
            success2 = mailman.VerifySmtpConnection()
            Return success2
        End Get
    End Property

    ''' <summary>
    ''' Checks that the credentials are accepted. Unlike CanConnect, the username and password are
    ''' assigned even when blank, and the configured auth method is applied before VerifySmtpLogin.
    ''' </summary>
    Public ReadOnly Property CanLogin() As Boolean
		Get
			Dim glob As New Chilkat.Global()
			Dim success As Boolean
			success = glob.UnlockBundle("YOUR_CHILKAT_UNLOCK_CODE")

			' Create the SMTP email object.
			Dim mailman As New Chilkat.MailMan()

			' Set the SMTP server.
			mailman.SmtpHost = msSmtpServer

			'Set SMTP login and password (if the SMTP server
			'requires authentication).
			mailman.SmtpUsername = msSmtpUserID
			' Reads the field directly; UseOAuth returns the same value.
			If mbUseOAuth Then
				mailman.OAuth2AccessToken = msOAuthAccessToken
			Else
				mailman.SmtpPassword = msSmtpPassword
			End If
			mailman.SmtpPort = msSmtpPort
			' Connect and authenticate to the SMTP server
			If Len(msSmtpAuthMethod) > 0 Then mailman.SmtpAuthMethod = msSmtpAuthMethod
			' Most servers use SSL/TLS these days...
			If miSmtpSSL = 1 Then
				mailman.SmtpSsl = True
			ElseIf miSmtpSSL = 2 Then
				mailman.StartTLS = True
			End If

			Dim success2 As Boolean
			success2 = mailman.VerifySmtpLogin()
			Return success2
		End Get
	End Property

	''' <summary>
	''' Instance-wide switch read by SetEmailSignature. SendMail's includeSignature parameter is
	''' separate, and both must be True for a signature to be added.
	''' </summary>
	Public IncludeSignature As Boolean = True
    ''' <summary>
    ''' Set by SetHTMLBody and cleared by SendMail after the signature step. This lets each newly
    ''' set body get its signature and footer once per send.
    ''' </summary>
    Dim newHTMLBody As Boolean = False
    ''' <summary>
    ''' Returns False when no server is set, when a direct send fails and no failover applies, or
    ''' when an exception escapes. Otherwise it returns True, including after writing a queue file
    ''' or only logging. emailStatus 0 means log only; emailStatus 1 means send or queue. In
    ''' per-recipient mode, an exception for one recipient is logged and the loop moves on to the
    ''' next.
    ''' </summary>
    Public Function SendMail(Optional ByVal notificationID As String = "", Optional ByVal entity As String = "", Optional ByVal entityKey As Long = 0, Optional ByVal emailV2 As Boolean = False, Optional ByVal resendEmailSendLogKey As Long = 0, Optional ByVal includeSignature As Boolean = True, Optional ByVal logEmailToDB As Boolean = True) As Boolean
		Dim st As New StackTrace()
		' Stack frame 1 is the caller of SendMail. Its type and method name are joined as
		' Type.Method and recorded in each log row and queue file header.
		Dim thisObj As String = st.GetFrame(1).GetMethod.DeclaringType.Name
		Dim thisMethod As String = st.GetFrame(1).GetMethod.Name
		Dim sMethodName As String = thisObj & "." & thisMethod

        Dim logid As String
        ' Passed to the log only for the rows written per address in batch mode. Other log rows
        ' pass 0.
        Dim emailImportanceLevel As Short = 1

        Dim glob As New Chilkat.Global()
        Dim unlokSuccess As Boolean = glob.UnlockBundle("YOUR_CHILKAT_UNLOCK_CODE")

        ' Create the SMTP email object.
        Dim mailman As New Chilkat.MailMan()
        Try
            ' All three enumerators are created once, before any sending. Batch failover resets
            ' them before reading the tables again.
            Dim iDict As IDictionaryEnumerator = Me.Recipients.GetEnumerator()
            Dim iDictCc As IDictionaryEnumerator = Me.Ccs.GetEnumerator()
            Dim iDictBcc As IDictionaryEnumerator = Me.Bccs.GetEnumerator()

            ' Checked before any body changes, so an empty server leaves the message untouched.
            If Me.msSmtpServer.Length = 0 Then
                Return False
            End If

            ' Set the SMTP server.
            mailman.SmtpHost = msSmtpServer

            'Set SMTP login and password (if the SMTP server
            'requires authentication).

            If msSmtpUserID.Length > 0 Then
                mailman.SmtpUsername = msSmtpUserID
            End If
            ' Same credential rules as CanConnect: the username only if set, and the OAuth token
            ' in place of the password.
            If mbUseOAuth Then
                mailman.OAuth2AccessToken = msOAuthAccessToken
            ElseIf msSmtpPassword.Length > 0 Then
                mailman.SmtpPassword = msSmtpPassword
            End If
            ' Connect and authenticate to the SMTP server

            If Len(msSmtpAuthMethod) > 0 Then mailman.SmtpAuthMethod = msSmtpAuthMethod
            mailman.SmtpPort = msSmtpPort

            ' Most servers use SSL/TLS these days...
            If miSmtpSSL = 1 Then
                mailman.SmtpSsl = True
            ElseIf miSmtpSSL = 2 Then
                mailman.StartTLS = True
            End If

            ' A plain-text-only body is copied into an HTML body with each CRLF turned into <br>.
            ' This way the signature and footer code sees an HTML message.
            If Not moEmail.GetPlainTextBody() Is Nothing AndAlso Not moEmail.HasHtmlBody() Then
                moEmail.SetHtmlBody(moEmail.GetPlainTextBody().Replace(vbCrLf, "<br>"))
            End If
            If includeSignature = True Then
                ' The signature and footer are appended only for a body with no HTML part, or one
                ' set through SetHTMLBody since the last send. SetEmailFooter is told whether a
                ' signature was added, so it can leave out its own rule line.
                If moEmail.HasHtmlBody() = False Or newHTMLBody = True Then
                    Dim signatureExists As Boolean = SetEmailSignature(emailV2)
                    SetEmailFooter(signatureExists, emailV2)
                End If
            End If
            ' Cleared so a second SendMail on the same body does not append the signature and
            ' footer again.
            newHTMLBody = False

            '2015-03-09
            moEmail.AddHeaderField("content-transfer-encoding", "base64")

            ' With ForceSMTPPath on, mail goes to the queue folder from settings even when the
            ' company has no SMTP override.
            If u.OverrideBlank(u.GetAppSetting("ForceSMTPPath"), False, "") Then
                msSMTPPath = u.OverrideBlank(u.GetAppSetting("SMTPPath"), "C:\SMTP\queue")
            End If

            ' 1 means the message is really sent or queued. The notification option can set it to
            ' 0, which means log only.
            Dim emailStatus As Integer = 1

            Dim notificationSent As Integer = 0
            If notificationID.Length > 0 Then
                Try
                    ' A positive numeric notification ID marks the notification as sent. A
                    ' non-numeric ID throws inside the inner Try and is ignored, leaving the flag
                    ' at 0 for the stored procedure to decide.
                    If CInt(notificationID) > 0 Then notificationSent = 1
                Catch ex As Exception
                End Try
                Dim d As New DAL
                d.AddParameter("@CompanyKey", _companyKey, 0, 0)
                d.AddParameter("@NotificationID", notificationID, 0, 0)
                d.ExecNonQuery("sptEmailOptionGet")
                ' The stored procedure's return value sets the outcome. 1 suppresses delivery and
                ' marks the notification. 2 marks the notification and still delivers. Any other
                ' value leaves the earlier results, so ID "12" with a return of 0 gives
                ' notificationSent 1 and emailStatus 1.
                Select Case d.ReturnValue
                    Case 1
                        emailStatus = 0
                        notificationSent = 1
                    Case 2
                        notificationSent = 1
                End Select
            End If
            If SendIndividual Then
                ' Kept because UpdateSSOLinks rewrites the body for each recipient. The Finally
                ' block puts this text back before the next recipient.
                Dim sOriginalBody As String = moEmail.Body
                Do While iDict.MoveNext

                    ' Chilkat's AddTo takes the display name first, so the table value (the name)
                    ' comes before the key (the address).
                    moEmail.AddTo(iDict.Value, iDict.Key)
                    ' Rewrites the links for this recipient only, based on that user's SSO
                    ' setting.
                    UpdateSSOLinks(iDict.Key)

                    Try
                        ' One log ID per recipient. It is also converted with CLng for the queue
                        ' file name, so it must be numeric.
                        logid = u.logEmailGetUniqueID()

                        ' With a queue folder, the message is rendered to a file instead of sent.
                        ' In this branch Cc entries are not added to the message.
                        If msSMTPPath.Length > 0 Then
                            If emailStatus = 1 Then
                                Dim iCtr As Integer = 0
                                Dim sPath As String = ""
                                Dim sBCC As String = ""

                                ' The name joins company, user, year, month, day, hour, minute,
                                ' millisecond, the absolute log ID and a counter, with no seconds
                                ' field. Company 5, user 9 and log ID -42 give a name starting
                                ' 5_9_, then the time parts, then _42_0.WML.
                                sPath = u.EndsWith(msSMTPPath, "\") & _companyKey & "_" & _userKey & "_" & Now.Year & "_" & Now.Month & "_" & Now.Day & "_" & Now.Hour & "_" & Now.Minute & "_" & Now.Millisecond & "_" & Math.Abs(CLng(logid)) & "_" & iCtr.ToString & ".WML"
                                Dim fi As New IO.FileInfo(sPath)
                                ' While the name exists, the counter goes up and the time parts
                                ' are read again, for at most 30 tries. After that, the last name
                                ' built is used even if it exists.
                                Do While fi.Exists And iCtr < 30
                                    iCtr += 1
                                    sPath = u.EndsWith(msSMTPPath, "\") & _companyKey & "_" & _userKey & "_" & Now.Year & "_" & Now.Month & "_" & Now.Day & "_" & Now.Hour & "_" & Now.Minute & "_" & Now.Millisecond & "_" & Math.Abs(CLng(logid)) & "_" & iCtr.ToString & ".WML"
                                    fi = New IO.FileInfo(sPath)
                                Loop

                                If logEmailToDB Then
                                    u.logEmailToDB(logid, _companyKey, _userKey, Me.FromAddress.ToString, moEmail.GetToAddr(0).ToString, moEmail.Subject.ToString, moEmail.Body.ToString, sMethodName, "Email ready to send", msSmtpServer, sPath, 0, notificationID, emailStatus, notificationSent, entity, entityKey, urlKey, resendEmailSendLogKey)
                                End If
                                ' Blind copies are not added as recipients in queue mode. Their
                                ' addresses, joined with commas, go into a ckx-bcc header on the
                                ' message.
                                Do While iDictBcc.MoveNext
                                    If sBCC.Length = 0 Then
                                        sBCC = iDictBcc.Key
                                    Else
                                        sBCC &= ", " & iDictBcc.Key
                                    End If
                                Loop
                                Me.moEmail.AddHeaderField("ckx-bcc", sBCC)
                                '2015-03-20
                                '2015-03-17
                                Dim sContent As String = "server:" & Me.SMTPServer & vbNewLine
                                sContent &= "port:" & Me.SMTPPort & vbNewLine
                                sContent &= "auth:" & Me.SMTPAuthMethod & vbNewLine
                                sContent &= "uid:" & Me.SMTPUserID & vbNewLine
                                sContent &= "pw:" & Me.SMTPPassword & vbNewLine
                                sContent &= "protocol:" & Me.SMTPSSL & vbNewLine
                                sContent &= "sent:" & Now.ToShortDateString & " " & Now.ToLongTimeString & vbNewLine
                                sContent &= "companyKey:" & _companyKey & vbNewLine
                                sContent &= "userKey:" & _userKey & vbNewLine
                                sContent &= "id:" & logid & vbNewLine
                                sContent &= "siteID:" & msSiteID & vbNewLine
                                sContent &= "method:" & sMethodName & vbNewLine
                                sContent &= "sendNotification:" & notificationSent & vbNewLine
                                sContent &= "==================================================" & vbNewLine
                                sContent &= mailman.RenderToMime(moEmail)

                                ' The file is written only when FolderExists returns True for the
                                ' queue folder.
                                If u.FolderExists(msSMTPPath, True) Then u.WriteToFile(sPath, sContent)
                            Else
                                ' Delivery suppressed by the notification option: the recipient is
                                ' only logged.
                                If logEmailToDB Then
                                    u.logEmailToDB(logid, _companyKey, _userKey, Me.FromAddress.ToString, moEmail.GetToAddr(0).ToString, moEmail.Subject.ToString, moEmail.Body.ToString, sMethodName, "Notification Sent", msSmtpServer, "", 0, notificationID, emailStatus, notificationSent, entity, entityKey, urlKey, resendEmailSendLogKey)
                                End If
                            End If
                        Else
                            ' Direct send. This is logged first as ready to send, and the result
                            ' is logged after the send.
                            If logEmailToDB Then
                                u.logEmailToDB(logid, _companyKey, _userKey, Me.FromAddress.ToString, moEmail.GetToAddr(0).ToString, moEmail.Subject.ToString, moEmail.Body.ToString, sMethodName, "Email ready to send", msSmtpServer, "", 0, notificationID, emailStatus, notificationSent, entity, entityKey, urlKey, resendEmailSendLogKey)
                            End If
                            ' SMTP path not set.

                            If emailStatus = 1 Then
                                Do While iDictCc.MoveNext
                                    moEmail.AddCC(iDictCc.Value, iDictCc.Key)
                                Loop
                                Do While iDictBcc.MoveNext
                                    moEmail.AddBcc(iDictBcc.Value, iDictBcc.Key)
                                Loop
                                ' SendEmail returns False on failure. mailman.LastErrorText and
                                ' moEmail.LastErrorText then hold the reasons, and they are used
                                ' below.
                                If Not mailman.SendEmail(moEmail) Then

                                    ' Failover to a queue file happens only when the
                                    ' PublicSIteAddress setting contains the domain tested here.
                                    ' Otherwise the failure ends the whole send.
                                    If u.GetAppSetting("PublicSIteAddress").ToLower.Contains("evrebex.com") Then
                                        ' SMTP queue failover logic.  If there is an error, we will
                                        ' write the file to the smtp queue.
                                        Dim iCtr As Integer = 0
                                        Dim sPath As String = ""
                                        Dim sBCC As String = ""

                                        ' The failover folder comes from the SMTPPath setting,
                                        ' because msSMTPPath is empty in the direct-send branch.
                                        sPath = u.EndsWith(u.OverrideBlank(u.GetAppSetting("SMTPPath"), "C:\SMTP\queue"), "\") & _companyKey & "_" & _userKey & "_" & Now.Year & "_" & Now.Month & "_" & Now.Day & "_" & Now.Hour & "_" & Now.Minute & "_" & Now.Millisecond & "_" & Math.Abs(CLng(logid)) & "_" & iCtr.ToString & ".WML"
                                        Dim fi As New IO.FileInfo(sPath)
                                        Do While fi.Exists And iCtr < 30
                                            iCtr += 1
                                            sPath = u.EndsWith(u.OverrideBlank(u.GetAppSetting("SMTPPath"), "C:\SMTP\queue"), "\") & _companyKey & "_" & _userKey & "_" & Now.Year & "_" & Now.Month & "_" & Now.Day & "_" & Now.Hour & "_" & Now.Minute & "_" & Now.Millisecond & "_" & Math.Abs(CLng(logid)) & "_" & iCtr.ToString & ".WML"
                                            fi = New IO.FileInfo(sPath)
                                        Loop

                                        Do While iDictBcc.MoveNext
                                            If sBCC.Length = 0 Then
                                                sBCC = iDictBcc.Key
                                            Else
                                                sBCC &= ", " & iDictBcc.Key
                                            End If
                                        Loop
                                        Me.moEmail.AddHeaderField("ckx-bcc", sBCC)

                                        If logEmailToDB Then
                                            ' The caller name is prefixed with FAILOVER so queued
                                            ' retries can be told apart in the log.
                                            u.logEmailToDB(logid, _companyKey, _userKey, Me.FromAddress.ToString, moEmail.GetToAddr(0).ToString, moEmail.Subject.ToString, moEmail.Body.ToString, "FAILOVER: " & sMethodName, "Email ready to send", msSmtpServer, sPath, 0, notificationID, emailStatus, notificationSent, entity, entityKey, urlKey, resendEmailSendLogKey)
                                        End If

                                        Dim sContent As String = "server:" & Me.SMTPServer & vbNewLine
                                        sContent &= "port:" & Me.SMTPPort & vbNewLine
                                        sContent &= "auth:" & Me.SMTPAuthMethod & vbNewLine
                                        sContent &= "uid:" & Me.SMTPUserID & vbNewLine
                                        sContent &= "pw:" & Me.SMTPPassword & vbNewLine
                                        sContent &= "protocol:" & Me.SMTPSSL & vbNewLine
                                        sContent &= "sent:" & Now.ToShortDateString & " " & Now.ToLongTimeString & vbNewLine
                                        sContent &= "companyKey:" & _companyKey & vbNewLine
                                        sContent &= "userKey:" & _userKey & vbNewLine
                                        sContent &= "id:" & logid & vbNewLine
                                        sContent &= "siteID:" & msSiteID & vbNewLine
                                        sContent &= "method:" & sMethodName & vbNewLine
                                        sContent &= "sendNotification:" & notificationSent & vbNewLine
                                        sContent &= "==================================================" & vbNewLine
                                        sContent &= mailman.RenderToMime(moEmail)

                                        If u.FolderExists(u.OverrideBlank(u.GetAppSetting("SMTPPath"), "C:\SMTP\queue"), True) Then u.WriteToFile(sPath, sContent)
                                    Else
                                        ' The failure is written to the error file, added to the
                                        ' error list that LastError returns, and logged. Returning
                                        ' here skips any remaining recipients, after the Finally
                                        ' block has cleared the lists.
                                        LogError(mailman.LastErrorText & ":" & moEmail.LastErrorText)
                                        u.ErrorAdd(mailman.LastErrorText)
                                        If logEmailToDB Then
                                            u.logEmailToDB(logid, _companyKey, _userKey, Me.FromAddress.ToString, moEmail.GetToAddr(0).ToString, moEmail.Subject.ToString, moEmail.Body.ToString, sMethodName, mailman.LastErrorText & ":" & moEmail.LastErrorText, msSmtpServer, "", 0, notificationID, emailStatus, notificationSent, entity, entityKey, urlKey, resendEmailSendLogKey)
                                        End If
                                        Return False
                                    End If

                                End If
                                ' Reached after a successful send and also after a failover file
                                ' has been written.
                                If logEmailToDB Then
                                    u.logEmailToDB(logid, _companyKey, _userKey, Me.FromAddress.ToString, moEmail.GetToAddr(0).ToString, moEmail.Subject.ToString, moEmail.Body.ToString, sMethodName, "Email successfully sent", msSmtpServer, "", 0, notificationID, emailStatus, notificationSent, entity, entityKey, urlKey, resendEmailSendLogKey)
                                End If
                            Else
                                If logEmailToDB Then
                                    u.logEmailToDB(logid, _companyKey, _userKey, Me.FromAddress.ToString, moEmail.GetToAddr(0).ToString, moEmail.Subject.ToString, moEmail.Body.ToString, sMethodName, "Notification sent", msSmtpServer, "", 0, notificationID, emailStatus, notificationSent, entity, entityKey, urlKey, resendEmailSendLogKey)


                                End If
                            End If
                        End If

                    Catch ex As System.Exception
                        ' Errors for one recipient do not stop the loop. They go to the error file
                        ' and to the error list.
                        LogError("An error has occurred during send: " & ex.Message)
                        u.ErrorAdd("An error has occurred during send: " & ex.Message)
                    Finally
                        ' The To, Cc and Bcc lists are emptied for each recipient. If the SSO
                        ' rewrite changed the body, the original is restored before the next
                        ' recipient.
                        moEmail.ClearTo()
                        moEmail.ClearCC()
                        moEmail.ClearBcc()
                        If moEmail.Body <> sOriginalBody Then moEmail.SetHtmlBody(sOriginalBody)
                    End Try

                Loop
            Else
                ' Batch mode uses one log ID for every row and file of this send.
                logid = u.logEmailGetUniqueID()

                ' With no recipient given, UpdateSSOLinks rewrites the links for the whole message
                ' whenever the prefixes are set.
                UpdateSSOLinks()

                ' Batch queue mode writes one file holding all recipients and returns True,
                ' whether or not the file was written.
                If u.OverrideBlank(msSMTPPath).Length > 0 Then
                    Dim iCtr As Integer = 0
                    Dim sPath As String = ""
                    Dim sBCC As String = ""

                    sPath = u.EndsWith(msSMTPPath, "\") & _companyKey & "_" & _userKey & "_" & Now.Year & "_" & Now.Month & "_" & Now.Day & "_" & Now.Hour & "_" & Now.Minute & "_" & Now.Millisecond & "_" & Math.Abs(CLng(logid)) & "_" & iCtr.ToString & ".WML"
                    Dim fi As New IO.FileInfo(sPath)
                    Do While fi.Exists And iCtr < 30
                        iCtr += 1
                        sPath = u.EndsWith(msSMTPPath, "\") & _companyKey & "_" & _userKey & "_" & Now.Year & "_" & Now.Month & "_" & Now.Day & "_" & Now.Hour & "_" & Now.Minute & "_" & Now.Millisecond & "_" & Math.Abs(CLng(logid)) & "_" & iCtr.ToString & ".WML"
                        fi = New IO.FileInfo(sPath)
                    Loop

                    Do While iDict.MoveNext
                        moEmail.AddTo(iDict.Value, iDict.Key)
                        If logEmailToDB Then
                            ' One log row for each To address, each with importance 1 and the
                            ' queue file path.
                            u.logEmailToDB(logid, _companyKey, _userKey, Me.FromAddress.ToString, iDict.Value, moEmail.Subject.ToString, moEmail.Body.ToString, sMethodName, "Email ready to send-TO multiple addresses", msSmtpServer, sPath, emailImportanceLevel, notificationID, emailStatus, notificationSent, entity, entityKey, urlKey, resendEmailSendLogKey)
                        End If
                    Loop

                    '2015-04-23
                    Do While iDictCc.MoveNext
                        moEmail.AddCC(iDictCc.Value, iDictCc.Key)
                        If logEmailToDB Then
                            u.logEmailToDB(logid, _companyKey, _userKey, Me.FromAddress.ToString, iDictCc.Value, moEmail.Subject.ToString, moEmail.Body.ToString, sMethodName, "Email ready to send-CC multiple addresses", msSmtpServer, sPath, emailImportanceLevel, notificationID, emailStatus, notificationSent, entity, entityKey, urlKey, resendEmailSendLogKey)
                        End If
                    Loop

                    Do While iDictBcc.MoveNext
                        If sBCC.Length = 0 Then
                            ' In batch queue mode each blind copy is written as trimmed
                            ' name:address. Per-recipient mode writes the address alone.
                            sBCC = Trim(iDictBcc.Value) & ":" & Trim(iDictBcc.Key)
                        Else
                            sBCC &= ", " & Trim(iDictBcc.Value) & ":" & Trim(iDictBcc.Key)
                        End If
                    Loop
                    Me.moEmail.AddHeaderField("ckx-bcc", sBCC)

                    ' With delivery suppressed, the rows are still logged as ready to send, but no
                    ' file is written. This header also has no sendNotification line.
                    If emailStatus = 1 Then
                        '2015-03-20
                        Dim sContent As String = "server:" & Me.SMTPServer & vbNewLine
                        sContent &= "port:" & Me.SMTPPort & vbNewLine
                        sContent &= "auth:" & Me.SMTPAuthMethod & vbNewLine
                        sContent &= "uid:" & Me.SMTPUserID & vbNewLine
                        sContent &= "pw:" & Me.SMTPPassword & vbNewLine
                        sContent &= "protocol:" & Me.SMTPSSL & vbNewLine
                        sContent &= "sent:" & Now.ToShortDateString & " " & Now.ToLongTimeString & vbNewLine
                        sContent &= "companyKey:" & _companyKey & vbNewLine
                        sContent &= "userKey:" & _userKey & vbNewLine
                        sContent &= "id:" & logid & vbNewLine
                        sContent &= "siteID:" & msSiteID & vbNewLine
                        sContent &= "method:" & sMethodName & vbNewLine
                        sContent &= "==================================================" & vbNewLine
                        sContent &= mailman.RenderToMime(moEmail)

                        If u.FolderExists(msSMTPPath, True) Then u.WriteToFile(sPath, sContent)
                    End If

                    Return True
                End If

                ' Direct batch send: every address is added to the one message, and each To and Cc
                ' address is logged before the send.
                If emailStatus = 1 Then
                    While iDict.MoveNext
                        moEmail.AddTo(iDict.Value, iDict.Key)
                        If logEmailToDB Then
                            u.logEmailToDB(logid, _companyKey, _userKey, Me.FromAddress.ToString, iDict.Value, moEmail.Subject.ToString, moEmail.Body.ToString, sMethodName, "Email ready to send-TO multiple addresses", msSmtpServer, "", emailImportanceLevel, notificationID, emailStatus, notificationSent, entity, entityKey, urlKey, resendEmailSendLogKey)
                        End If
                    End While

                    While iDictCc.MoveNext
                        moEmail.AddCC(iDictCc.Value, iDictCc.Key)
                        If logEmailToDB Then
                            u.logEmailToDB(logid, _companyKey, _userKey, Me.FromAddress.ToString, iDictCc.Value, moEmail.Subject.ToString, moEmail.Body.ToString, sMethodName, "Email ready to send-CC multiple addresses", msSmtpServer, "", emailImportanceLevel, notificationID, emailStatus, notificationSent, entity, entityKey, urlKey, resendEmailSendLogKey)
                        End If
                    End While

                    ' Blind copies are added to the message but not logged.
                    While iDictBcc.MoveNext
                        moEmail.AddBcc(iDictBcc.Value, iDictBcc.Key)
                    End While

                    If mailman.SendEmail(moEmail) Then

                        If logEmailToDB Then
                            ' The success row has an empty To field, because it covers all
                            ' recipients.
                            u.logEmailToDB(logid, _companyKey, _userKey, Me.FromAddress.ToString, "", moEmail.Subject.ToString, moEmail.Body.ToString, sMethodName, "Email successfully sent", msSmtpServer, "", 0, notificationID, emailStatus, notificationSent, entity, entityKey, urlKey, resendEmailSendLogKey)
                        End If
                        Return True
                    Else
                        If u.GetAppSetting("PublicSIteAddress").ToLower.Contains("evrebex.com") Then
                            ' SMTP queue failover logic.  If there is an error, we will
                            ' write the file to the smtp queue.
                            Dim iCtr As Integer = 0
                            Dim sPath As String = ""
                            Dim sBCC As String = ""
                            sPath = u.EndsWith(u.OverrideBlank(u.GetAppSetting("SMTPPath"), "C:\SMTP\queue"), "\") & _companyKey & "_" & _userKey & "_" & Now.Year & "_" & Now.Month & "_" & Now.Day & "_" & Now.Hour & "_" & Now.Minute & "_" & Now.Millisecond & "_" & Math.Abs(CLng(logid)) & "_" & iCtr.ToString & ".WML"
                            Dim fi As New IO.FileInfo(sPath)
                            Do While fi.Exists And iCtr < 30
                                iCtr += 1
                                sPath = u.EndsWith(u.OverrideBlank(u.GetAppSetting("SMTPPath"), "C:\SMTP\queue"), "\") & _companyKey & "_" & _userKey & "_" & Now.Year & "_" & Now.Month & "_" & Now.Day & "_" & Now.Hour & "_" & Now.Minute & "_" & Now.Millisecond & "_" & Math.Abs(CLng(logid)) & "_" & iCtr.ToString & ".WML"
                                fi = New IO.FileInfo(sPath)
                            Loop


                            ' Resetting the enumerators and clearing the lists lets the tables be
                            ' read again. The failover pass then logs each address with the queue
                            ' path and rebuilds the message before it is rendered.
                            iDict.Reset()
                            iDictCc.Reset()
                            iDictBcc.Reset()
                            moEmail.ClearTo()
                            moEmail.ClearCC()
                            moEmail.ClearBcc()
                            While iDict.MoveNext
                                moEmail.AddTo(iDict.Value, iDict.Key)
                                If logEmailToDB Then
                                    u.logEmailToDB(logid, _companyKey, _userKey, Me.FromAddress.ToString, iDict.Value, moEmail.Subject.ToString, moEmail.Body.ToString, "FAILOVER: " & sMethodName, "Email ready to send-TO multiple addresses", msSmtpServer, sPath, emailImportanceLevel, notificationID, emailStatus, notificationSent, entity, entityKey, urlKey, resendEmailSendLogKey)
                                End If
                            End While

                            While iDictCc.MoveNext
                                moEmail.AddCC(iDictCc.Value, iDictCc.Key)
                                If logEmailToDB Then
                                    u.logEmailToDB(logid, _companyKey, _userKey, Me.FromAddress.ToString, iDictCc.Value, moEmail.Subject.ToString, moEmail.Body.ToString, sMethodName, "Email ready to send-CC multiple addresses", msSmtpServer, sPath, emailImportanceLevel, notificationID, emailStatus, notificationSent, entity, entityKey, urlKey, resendEmailSendLogKey)
                                End If
                            End While

                            ' In batch failover, blind copies go only into the ckx-bcc header, as
                            ' bare addresses joined with commas.
                            Do While iDictBcc.MoveNext
                                If sBCC.Length = 0 Then
                                    sBCC = iDictBcc.Key

                                Else
                                    sBCC &= ", " & iDictBcc.Key
                                End If
                            Loop
                            Me.moEmail.AddHeaderField("ckx-bcc", sBCC)

                            If emailStatus = 1 Then
                                '2015-03-20
                                Dim sContent As String = "server:" & Me.SMTPServer & vbNewLine
                                sContent &= "port:" & Me.SMTPPort & vbNewLine
                                sContent &= "auth:" & Me.SMTPAuthMethod & vbNewLine
                                sContent &= "uid:" & Me.SMTPUserID & vbNewLine
                                sContent &= "pw:" & Me.SMTPPassword & vbNewLine
                                sContent &= "protocol:" & Me.SMTPSSL & vbNewLine
                                sContent &= "sent:" & Now.ToShortDateString & " " & Now.ToLongTimeString & vbNewLine
                                sContent &= "companyKey:" & _companyKey & vbNewLine
                                sContent &= "userKey:" & _userKey & vbNewLine
                                sContent &= "id:" & logid & vbNewLine
                                sContent &= "siteID:" & msSiteID & vbNewLine
                                sContent &= "method:" & sMethodName & vbNewLine
                                sContent &= "==================================================" & vbNewLine
                                sContent &= mailman.RenderToMime(moEmail)

                                If u.FolderExists(u.OverrideBlank(u.GetAppSetting("SMTPPath"), "C:\SMTP\queue"), True) Then u.WriteToFile(sPath, sContent)
                            End If

                            ' A queued failover counts as success for the caller.
                            Return True
                        Else
                            ' Without failover, a batch failure is written to the error file and
                            ' logged with both objects' error texts, but it is not added to the
                            ' error list.
                            LogError(mailman.LastErrorText & ":" & moEmail.LastErrorText)
                            If logEmailToDB Then
                                u.logEmailToDB(logid, _companyKey, _userKey, Me.FromAddress.ToString, "", moEmail.Subject.ToString, moEmail.Body.ToString, sMethodName, mailman.LastErrorText & ":" & moEmail.LastErrorText, msSmtpServer, "", 0, notificationID, emailStatus, notificationSent, entity, entityKey, urlKey, resendEmailSendLogKey)
                            End If
                            Return False
                        End If

                    End If
                Else
                    ' Delivery suppressed in batch mode: To and Cc addresses are logged as
                    ' notifications, and nothing is sent or written.
                    While iDict.MoveNext
                        If logEmailToDB Then
                            u.logEmailToDB(logid, _companyKey, _userKey, Me.FromAddress.ToString, iDict.Value, moEmail.Subject.ToString, moEmail.Body.ToString, sMethodName, "Notification Sent", msSmtpServer, "", emailImportanceLevel, notificationID, emailStatus, notificationSent, entity, entityKey, urlKey, resendEmailSendLogKey)
                        End If
                    End While

                    '2015-04-23
                    While iDictCc.MoveNext
                        If logEmailToDB Then
                            u.logEmailToDB(logid, _companyKey, _userKey, Me.FromAddress.ToString, iDictCc.Value, moEmail.Subject.ToString, moEmail.Body.ToString, sMethodName, "Notification Sent", msSmtpServer, "", emailImportanceLevel, notificationID, emailStatus, notificationSent, entity, entityKey, urlKey, resendEmailSendLogKey)
                        End If
                    End While
                End If
            End If
        Catch ex As Exception
            ' Any exception that reaches this point, including from queue file naming or
            ' rendering, is written to the error file, and the send returns False.
            LogError(ex.Message)
            Return False
        Finally
            ' urlKey lasts for one send only. The MailMan is disposed on every path, including the
            ' early return when no server is set.
            urlKey = 0
            mailman.Dispose()
            mailman = Nothing
        End Try

        '-----------------------------------------------------------------------------------------------
        ' All done!
        '-----------------------------------------------------------------------------------------------

        Return True
	End Function

	Public Function AddTo(ByVal sEmail As String, Optional ByVal sDisplayName As String = "") As Boolean

		If u.OverrideNull(sEmail).Length < 5 Then Return False

		sEmail = u.Replace(sEmail, ",", ";")
		If sEmail.IndexOf(";") >= 0 Then
			Return AddMultipleTo(sEmail)
		End If

		If sEmail.IndexOf(".") = -1 Or sEmail.IndexOf("@") = -1 Then
			Return False
		End If
		' At this point, we know that there is at least one period "." 
		' and at least one "@"
		If sEmail.LastIndexOf(".") < sEmail.LastIndexOf("@") Then
			Return False
		End If

		sDisplayName = u.OverrideNull(sDisplayName)
		' A repeated address is ignored but still returns True. Hashtable keys are case-sensitive
		' by default, so the same address in a different case is added again.
		If Not Recipients.Contains(sEmail) Then
			' With no display name, the address itself is stored as the name.
			If sDisplayName.Length = 0 Then
				Recipients.Add(sEmail, sEmail)
			Else
				Recipients.Add(sEmail, sDisplayName)
			End If
		End If
		Return True

	End Function

	''' <summary>
	''' Splits on commas and semicolons and adds each part that u.ValidateEMail accepts, using the
	''' address as its own name. Parts are not trimmed, so the space after a separator stays on the
	''' next address. Rejected parts are skipped silently, and the result is always True.
	''' </summary>
	Public Function AddMultipleTo(ByVal Emails As String) As Boolean
		Emails = Replace(Emails, ",", ";")
		Dim parts() As String = Emails.Split(";")
		' The loop index is a Short, so the split can hold at most 32767 parts before the counter
		' overflows.
		Dim i As Short
		For i = 0 To parts.Length - 1
			If u.ValidateEMail(parts(i), "") Then
				If Not Recipients.Contains(parts(i)) Then
					Recipients.Add(parts(i), parts(i))
				End If
			End If
		Next
		Return True
	End Function

	''' <summary>
	''' Same checks and delegation as AddTo, applied to the Ccs table.
	''' </summary>
	Public Function AddCc(ByVal sEmail As String, Optional ByVal sDisplayName As String = "") As Boolean
		If u.OverrideNull(sEmail).Length < 5 Then Return False

		sEmail = u.Replace(sEmail, ",", ";")
		If sEmail.IndexOf(";") >= 0 Then
			Return AddMultipleCc(sEmail)
		End If

		If sEmail.IndexOf(".") = -1 Or sEmail.IndexOf("@") = -1 Then
			Return False
		End If
		' At this point, we know that there is at least one period "." 
		' and at least one "@"
		If sEmail.LastIndexOf(".") < sEmail.LastIndexOf("@") Then
			Return False
		End If

		sDisplayName = u.OverrideNull(sDisplayName)
		If Not Ccs.Contains(sEmail) Then
			If sDisplayName.Length = 0 Then
				Ccs.Add(sEmail, sEmail)
			Else
				Ccs.Add(sEmail, sDisplayName)
			End If
		End If
		Return True

	End Function

	''' <summary>
	''' Same splitting and validation as AddMultipleTo, filling Ccs. It always returns True.
	''' </summary>
	Public Function AddMultipleCc(ByVal Emails As String) As Boolean
		Emails = Replace(Emails, ",", ";")
		Dim parts() As String = Emails.Split(";")
		Dim i As Short
		For i = 0 To parts.Length - 1
			If u.ValidateEMail(parts(i), "") Then
				If Not Ccs.Contains(parts(i)) Then
					Ccs.Add(parts(i), parts(i))
				End If
			End If
		Next
		Return True
	End Function

	''' <summary>
	''' Same checks and delegation as AddTo, applied to the Bccs table.
	''' </summary>
	Public Function AddBcc(ByVal sEmail As String, Optional ByVal sDisplayName As String = "") As Boolean
		If u.OverrideNull(sEmail).Length < 5 Then Return False

		sEmail = u.Replace(sEmail, ",", ";")
		If sEmail.IndexOf(";") >= 0 Then
			Return AddMultipleBcc(sEmail)
		End If

		If sEmail.IndexOf(".") = -1 Or sEmail.IndexOf("@") = -1 Then
			Return False
		End If
		' At this point, we know that there is at least one period "." 
		' and at least one "@"
		If sEmail.LastIndexOf(".") < sEmail.LastIndexOf("@") Then
			Return False
		End If

		sDisplayName = u.OverrideNull(sDisplayName)
		If Not Bccs.Contains(sEmail) Then
			If sDisplayName.Length = 0 Then
				Bccs.Add(sEmail, sEmail)
			Else
				Bccs.Add(sEmail, sDisplayName)
			End If
		End If
		Return True
	End Function

	''' <summary>
	''' Same splitting and validation as AddMultipleTo, filling Bccs. It always returns True.
	''' </summary>
	Public Function AddMultipleBcc(ByVal Emails As String) As Boolean
		Emails = Replace(Emails, ",", ";")
		Dim parts() As String = Emails.Split(";")
		Dim i As Short
		For i = 0 To parts.Length - 1
			If u.ValidateEMail(parts(i), "") Then
				If Not Bccs.Contains(parts(i)) Then
					Bccs.Add(parts(i), parts(i))
				End If
			End If
		Next
		Return True
	End Function

	''' <summary>
	''' Turns inline base64 PNG data in img tags into related MIME parts referenced by cid, so the
	''' picture travels with the message instead of inside the HTML. Each matching tag is replaced
	''' whole, which drops its other attributes. A picture wider than 600 pixels gets width 600.
	''' </summary>
	Public Function AddBase64Images(ByVal BodyHtml As String) As String
		'Find all images in the BodyHtml if there were any find the base64 encoded images
		Dim re As Regex = New Regex("data:image\/png;base64,([a-zA-Z0-9_]|[^a-zA-Z0-9_>])*>")
		' Matches <img, then any run of characters other than '>', and requires a double quote
		' right before the closing '>'. Tags ending in /> or with a space before '>' are not
		' matched.
		Dim myRegex As String = "<img([a-zA-Z0-9_]|[^a-zA-Z0-9_>])*\"">"
		Dim ops As New RegexOptions
		Dim mycol As MatchCollection = Regex.Matches(BodyHtml, myRegex, ops)
		Dim mymatch As Match
		For Each mymatch In mycol
			' A Match has exactly one Capture, itself, so this inner loop runs once per tag.
			For Each cap As Capture In mymatch.Captures

				' Get the Match object from the Currently selected capture
				Dim match As Match = re.Match(cap.Value)
				' Tags whose source is not PNG data are left as they are.
				If Not match.Success Then Continue For
				Dim base64Value As String = match.Value.Replace("data:image/png;base64,", "")
				Dim imageData As New BinData()
				imageData.AppendEncoded(base64Value, "base64")
				' The related part is named after the tag's position in the input HTML, so two
				' tags in one body never share a name.
				Dim cid As String = Email.AddRelatedBd("images/" & cap.Index & ".png", imageData)

				' GetImageWidth returns 0 when the bytes cannot be decoded, which leaves the tag
				' without a width.
				Dim width As Integer = GetImageWidth(imageData)

				If width > 600 Then
					' String.Replace changes every identical copy of the tag, so repeated copies
					' of one image all point to this first part.
					BodyHtml = BodyHtml.Replace(cap.Value, "<img width=""600"" src=""cid:" & cid & """ />")
				Else
					BodyHtml = BodyHtml.Replace(cap.Value, "<img src=""cid:" & cid & """ />")
				End If
			Next
		Next
		Return BodyHtml
	End Function

	''' <summary>
	''' Adds an inline max-width of 50rem to img tags that link to the attachments page, so large
	''' attachment images do not overflow the layout.
	''' </summary>
	Public Function InlineImagesMaxSize(BodyHtml As String) As String
		'Find all attachment images in the BodyHtml and limit their width
		Dim myRegex As String = "<img([a-zA-Z0-9_]|[^a-zA-Z0-9_>])*/attachments.aspx?([a-zA-Z0-9_]|[^a-zA-Z0-9_>])*\"">"
		Dim ops As New RegexOptions
		Dim mycol As MatchCollection = Regex.Matches(BodyHtml, myRegex, ops)
		Dim mymatch As Match
		For Each mymatch In mycol
			For Each cap As Capture In mymatch.Captures
				Dim newImageTagWithStyle As String = cap.Value.Replace("<img", "<img style=""max-width:50rem;""")
				BodyHtml = BodyHtml.Replace(cap.Value, newImageTagWithStyle)
			Next
		Next
		Return BodyHtml
	End Function

	''' <summary>
	''' Decodes the bytes with System.Drawing and returns the width in pixels. Any decode error goes
	''' to the console and gives 0.
	''' </summary>
	Public Function GetImageWidth(ByRef imageData As BinData) As Integer
		Dim width As Integer = 0
		Try

			Dim imageBytes As Byte() = imageData.GetBinary()
			' Convert the byte array back to an image
			Using ms As New MemoryStream(imageBytes)
				Using decodedImage As Image = Image.FromStream(ms)
					width = decodedImage.Width
				End Using
			End Using
		Catch ex As Exception
			Console.WriteLine("An error occurred: " & ex.Message)
		End Try
		Return width
	End Function

    ''' <summary>
    ''' Passed to every database log row of the next send. SendMail's Finally block sets it back to
    ''' 0.
    ''' </summary>
    Dim urlKey As Long
    ''' <summary>
    ''' Stores the key for the log before the body is processed, because SendMail reads it only when
    ''' it runs.
    ''' </summary>
    Public Sub SetHTMLBody(ByVal BodyHTML As String, ByVal urlKey As Long)
        Me.urlKey = urlKey
        SetHTMLBody(BodyHTML)
    End Sub

    ''' <summary>
    ''' Caps attachment image widths only when the body has the image-preview marker, then processes
    ''' the body like SetHTMLBody.
    ''' </summary>
    Public Sub SetHTMLBodyForBrain(ByVal BodyHTML As String)
        If BodyHTML.Contains("image-preview") Then 'Image messages are being used in diary -brain, in this specific case if email message contains images we are not going to render attachments.aspx for image links we will just inline base64 data
            BodyHTML = InlineImagesMaxSize(BodyHTML)
        End If
        SetHTMLBody(BodyHTML)
    End Sub

	''' <summary>
	''' Embeds base64 PNGs first, then removes every style block except ones tagged mobileStyleTag,
	''' then sets the body. newHTMLBody is set so the next SendMail appends the signature and
	''' footer.
	''' </summary>
	Public Sub SetHTMLBody(ByVal BodyHTML As String)

        If BodyHTML.Contains("/png;base64") Then
            BodyHTML = AddBase64Images(BodyHTML)
        End If
        If BodyHTML.IndexOf("<style") >= 0 Then

            Dim startIdx As Integer = 0
            Dim styleIdx As Integer = 0
            Dim whileCtr As Integer = 0

            ' The guard of 200 passes bounds the loop even when removal does not advance.
            Do While startIdx >= 0 And startIdx < BodyHTML.Length And whileCtr < 200
                styleIdx = BodyHTML.IndexOf("<style", startIdx)
                If styleIdx >= 0 Then
                    ' The 25 characters compared are exactly the opening text of the mobile style
                    ' tag, up to the end of its id value.
                    If BodyHTML.Substring(styleIdx, 25) <> "<style id=""mobileStyleTag" Then
                        ' Removes from <style through the end of </style>, the +8 being that
                        ' closing tag's length. For "<style>a</style><p>", the close is at 8, so
                        ' 16 characters go and "<p>" stays. Replace also removes identical blocks
                        ' elsewhere.
                        BodyHTML = BodyHTML.Replace(BodyHTML.Substring(styleIdx, (BodyHTML.IndexOf("</style>", styleIdx) - BodyHTML.IndexOf("<style", styleIdx)) + 8), "")
                        ' The search starts again at the same index, because removal moved the
                        ' following text back.
                        startIdx = styleIdx
                    Else
                        ' Moves past the kept block's '<' so the next search finds the following
                        ' style tag.
                        startIdx = styleIdx + 2
                    End If
                Else
                    startIdx = -1
                End If
                whileCtr += 1
            Loop
        End If
        moEmail.SetHtmlBody(BodyHTML)
        newHTMLBody = True
    End Sub

    ''' <summary>
    ''' Appends the user's signature and returns True when one was added. It needs a positive user
    ''' key, the user row, the IncludeSignature field set and a non-blank Signature. In HTML, CR
    ''' becomes &lt;br /&gt; and LF is dropped. The HTML path goes back through SetHTMLBody, so
    ''' style stripping and base64 embedding apply to the combined body.
    ''' </summary>
    Public Function SetEmailSignature(Optional ByVal emailV2 As Boolean = False) As Boolean
        Dim returnBody As String = moEmail.Body
        Dim addSignature As Boolean = False
        Dim signature As String = String.Empty
        Dim signatureBody As String = String.Empty

        Dim hasHTML As Boolean = moEmail.HasHtmlBody
        Dim font As String = String.Empty

        ' Every branch sets addSignature to True, so the marker text in the body never changes the
        ' result.
        Select Case True
            Case returnBody.Contains("comment on this Diary item [")
                addSignature = True
            Case returnBody.Contains("comment on this Activity item [")
                addSignature = True
            Case returnBody.Contains("comment on this To Do item [")
                addSignature = True
            Case Else
                addSignature = True
        End Select

        If _userKey > 0 And addSignature = True And IncludeSignature = True Then
            If Not user Is Nothing Then
                If u.OverrideBlank(user.Item("Signature"), "") <> "" Then
                    signature = user.Item("Signature")
                    font = u.OverrideBlank(user.Item("SignatureFont"), "Arial")
                    If hasHTML Then
                        signature = signature.Replace(vbCr, "<br />")
                        signature = signature.Replace(vbLf, "")
                        If emailV2 Then
                            ' For the V2 layout, a trailing 18-character empty paragraph before
                            ' </span> is cut, so x<p><br></p></span> becomes x</span>. The length
                            ' check makes sure something comes before it.
                            If signature.EndsWith("<p><br></p></span>") And signature.Length > 18 Then
                                signature = signature.Substring(0, signature.Length - 18) & "</span>"
                            End If
                            signatureBody = "<br /><table id=""emailsignature"" border=""0"" cellpadding=""0"" cellspacing=""0"" width=""600px""><tr><td><hr></td></tr><tr><td class=""mobfont""><div P {text-align: justify} ><font style=""font-family:" & font & ";"">"
                        Else
                            signatureBody = "<br /><br /><br /><table id=""emailsignature""><tr><td><div P {text-align: justify} ><font style=""font-family:" & font & ";font-size:8px;"">"
                        End If
                        signatureBody &= signature
                        signatureBody &= "</font></div></td></tr></table>"
                        SetHTMLBody(returnBody & signatureBody)
                    Else
                        ' A body with no HTML gets the raw signature appended, with an HTML
                        ' content type given to SetTextBody.
                        moEmail.SetTextBody(returnBody & signature, "text/html; charset=UTF-8")
                    End If
                    Return True
                End If
            End If
        End If
        Return False
    End Function
#Region "Email V2"
    ''' <summary>
    ''' Appends the company's EmailFooter after whatever body exists, so it comes after any
    ''' signature added just before it. It sets moEmail directly, skipping SetHTMLBody's processing
    ''' and leaving newHTMLBody unchanged.
    ''' </summary>
    Public Sub SetEmailFooter(ByVal hasSignature As Boolean, Optional ByVal emailV2 As Boolean = False)

        Dim returnBody As String = moEmail.Body
        Dim addSignature As Boolean = False
        Dim signature As String = String.Empty
        Dim signatureBody As String = String.Empty

        Dim hasHTML As Boolean = moEmail.HasHtmlBody

        ' As in SetEmailSignature, every branch sets addSignature to True.
        Select Case True
            Case returnBody.Contains("comment on this Diary item [")
                addSignature = True
            Case returnBody.Contains("comment on this Activity item [")
                addSignature = True
            Case returnBody.Contains("comment on this To Do item [")
                addSignature = True
            Case Else
                addSignature = True
        End Select

        If _companyKey > 0 And addSignature = True Then
            If Not rPref Is Nothing Then
                If u.OverrideBlank(rPref.Item("EmailFooter"), "") <> "" Then
                    signature = rPref.Item("EmailFooter")
                    If hasHTML Then
                        signature = signature.Replace(vbCr, "<br />")
                        signature = signature.Replace(vbLf, "")
                        If emailV2 Then
                            If signature.EndsWith("<p><br></p></span>") And signature.Length > 18 Then
                                signature = signature.Substring(0, signature.Length - 18) & "</span>"
                            End If
                            signatureBody &= "<table id=""emailfooter"" border=""0"" cellpadding=""0"" cellspacing=""0"" width=""600px"">"
                            ' In V2, the rule line is left out when a signature already added one,
                            ' so only one rule separates the body from the signature and footer.
                            If Not hasSignature Then
                                signatureBody &= "<tr><td><hr /></td></tr>"
                            End If
                            signatureBody &= "<tr><td class=""mobfont""><div P {text-align: justify} ><font style=""font-family:Arial;"">"
                        Else
                            ' Outside V2, the footer uses the fixed small Arial style, whatever
                            ' font the signature used.
                            signatureBody = "<br /><br /><br /><table id=""emailfooter""><tr><td><div P {text-align: justify} ><font style=""font-family:Arial;font-size:8px;"">"
                        End If
                        signatureBody &= signature
                        signatureBody &= "</font></div></td></tr></table>"
                        moEmail.SetHtmlBody(returnBody & signatureBody)
                    Else
                        moEmail.SetTextBody(returnBody & signature, "text/html; charset=UTF-8")
                    End If
                End If
            End If
        End If
    End Sub
#End Region
    ''' <summary>
    ''' With no form data, the page is fetched with RenderPageFromDifferentDomain; with form data,
    ''' it is posted through httpPostXML. The body is set even when empty. The result is False when
    ''' the fetched text is blank.
    ''' </summary>
    Public Function GetBodyFromURL(ByVal url As String, Optional ByVal formKeyValuePair As String = "") As Boolean

        Dim sOut As String
        If formKeyValuePair = "" Then
            sOut = u.RenderPageFromDifferentDomain(url)
        Else
            sOut = u.httpPostXML(url, formKeyValuePair, 180000, "POST")
        End If

        ' It goes straight to the message, so style blocks stay and newHTMLBody is not set.
        moEmail.SetHtmlBody(sOut)
        If u.OverrideBlank(sOut).Length = 0 Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Renders a page and the company styles page, puts the styles where the page has the [Style]
    ''' marker, and makes the result the body. Paths are relative to the root when fromRoot is set,
    ''' and to "../" otherwise. For example, directory emails and page x.aspx give ../emails/x.aspx.
    ''' It needs a live HttpContext, because it sets the response content type.
    ''' </summary>
    Public Function GetBodyFromPage(ByVal CompanyKey As Long, ByVal sDirectory As String, ByVal sPage As String, Optional ByVal fromRoot As Boolean = False, Optional ByVal styles As Boolean = True) As Boolean
        ' If the usage is from the root directory you must set the fromRoot parameter to true.
        Dim sStyleOut As String = ""
        Dim sOut As String

        If fromRoot Then
            If styles Then
                sStyleOut = u.RenderPage("styles.aspx?CK=" & CompanyKey)
            End If
            If sDirectory.Length > 0 Then
                sOut = u.RenderPage(sDirectory & "/" & sPage)
            Else
                sOut = u.RenderPage(sPage)
            End If
        Else
            If styles Then
                sStyleOut = u.RenderPage("../styles.aspx?CK=" & CompanyKey)
            End If
            If sDirectory.Length > 0 Then
                sOut = u.RenderPage("../" & sDirectory & "/" & sPage)
            Else
                sOut = u.RenderPage("../" & sPage)
            End If
        End If
        ' A page without the [Style] marker keeps its own markup, and the rendered styles are
        ' dropped.
        sOut = u.Replace(sOut, "[Style]", sStyleOut)
        moEmail.SetHtmlBody(sOut)
        HttpContext.Current.Response.ContentType = "text/html"
        If u.OverrideBlank(sOut).Length = 0 Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Renders a page from the emails folder. For API callers, the InstallLocation setting picks
    ''' how: development renders by relative path, latest renders by app-root path, and any other
    ''' value fetches the page over HTTP from the application URL.
    ''' </summary>
    Public Function GetBodyFromPage(ByVal page As String, Optional ByVal fromApi As Boolean = False) As Boolean
        Dim sOut As String

        If fromApi Then
            If u.GetAppSetting("InstallLocation").ToLower = "development" Then
                sOut = u.RenderPage("emails/" & page)
            ElseIf u.GetAppSetting("InstallLocation").ToLower = "latest" Then
                sOut = u.RenderPage("~/emails/" & page)
            Else
                sOut = u.RenderPageFromDifferentDomain(u.AppUrl() & "/emails/" & page)
            End If
        Else
            sOut = u.RenderPage("emails/" & page)
        End If

        moEmail.SetHtmlBody(sOut)
        HttpContext.Current.Response.ContentType = "text/html"
        If u.OverrideBlank(sOut).Length = 0 Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Builds the same styled HTML as GetBodyFromPage but returns it without touching the message
    ''' or the response. The directory is used only when sRoot is "../", so with another root the
    ''' page is taken from sRoot directly.
    ''' </summary>
    Public Function GetHtmlBodyFromPage(ByVal CompanyKey As Long, ByVal sDirectory As String, ByVal sPage As String, Optional ByVal fromRoot As Boolean = False, Optional ByVal sRoot As String = "../", Optional ByVal styles As Boolean = True) As String
        ' If the usage is from the root directory you must set the fromRoot parameter to true.
        Dim sStyleOut As String = ""
        Dim sOut As String

        If fromRoot Then
            If styles Then
                sStyleOut = u.RenderPage("styles.aspx?CK=" & CompanyKey)
            End If
            If sDirectory.Length > 0 Then
                sOut = u.RenderPage(sDirectory & "/" & sPage)
            Else
                sOut = u.RenderPage(sPage)
            End If
        Else
            If styles Then
                sStyleOut = u.RenderPage(sRoot & "styles.aspx?CK=" & CompanyKey)
            End If
            If sDirectory.Length > 0 And sRoot = "../" Then
                sOut = u.RenderPage(sRoot & sDirectory & "/" & sPage)
            Else
                sOut = u.RenderPage(sRoot & sPage)
            End If
        End If
        sOut = u.Replace(sOut, "[Style]", sStyleOut)
        Return sOut

    End Function

    ''' <summary>
    ''' Returns the error list that SendMail fills through u.ErrorAdd, as HTML. The sLastError field
    ''' is not read here.
    ''' </summary>
    Public ReadOnly Property LastError() As String
        Get
            Return u.ErrorGetHTML(True)
        End Get
    End Property

    ''' <summary>
    ''' Reads and writes the message body directly, without the processing in SetHTMLBody.
    ''' </summary>
    Public Property Body() As String
		Get
			Return moEmail.Body
		End Get
		Set(ByVal Value As String)
			moEmail.Body = Value
		End Set
	End Property

	''' <summary>
	''' Registers a find-and-replace pattern on the message instead of editing the body text now.
	''' </summary>
	Public Sub ReplaceText(ByVal StringToFind As String, ByVal ReplacementValue As String)
		moEmail.SetReplacePattern(StringToFind, ReplacementValue)
	End Sub

	''' <summary>
	''' Adds a plain-text alternative part next to the existing body.
	''' </summary>
	Public Sub AltTextBody(ByVal BodyText As String)
		moEmail.AddPlainTextAlternativeBody(BodyText)
	End Sub

	''' <summary>
	''' An empty value gives the system sender. With forceSystemAsFrom = 1, the system sender is
	''' used and the given address goes to ReplyTo unless excludeReplyTo is set. Otherwise the value
	''' is used as given. So a user address under a forced company becomes the ReplyTo, and the
	''' system address becomes the From.
	''' </summary>
	Public Property From() As String
		Get
			Return moEmail.From
		End Get
		Set(ByVal Value As String)
			If Len(Value) = 0 Then
				moEmail.From = systemEmail
			Else
				If forceSystemAsFrom = 1 Then
					moEmail.From = systemEmail
					If Not excludeReplyTo Then moEmail.ReplyTo = Value
				Else
					moEmail.From = Value
				End If
			End If
		End Set
	End Property

	Public Property ReplyTo() As String
		Get
			Return moEmail.ReplyTo
		End Get
		Set(ByVal Value As String)
			moEmail.ReplyTo = Value
		End Set
	End Property

	''' <summary>
	''' Sets the address and name directly, skipping the system-sender rules of the From setter.
	''' </summary>
	Public Sub SetFrom(ByVal email As String, ByVal name As String)
		moEmail.FromAddress = email
		moEmail.FromName = name
	End Sub
	''' <summary>
	''' Every SendMail log row records this as the sender.
	''' </summary>
	Public Property FromAddress() As String
		Get
			Return moEmail.FromAddress
		End Get
		Set(ByVal Value As String)
			moEmail.FromAddress = Value
		End Set
	End Property

	Public Property FromName() As String
		Get
			Return moEmail.FromName
		End Get
		Set(ByVal Value As String)
			moEmail.FromName = Value
		End Set
	End Property

	Public Property Subject() As String
		Get
			Return moEmail.Subject
		End Get
		Set(ByVal Value As String)
			moEmail.Subject = Value
		End Set
	End Property

	''' <summary>
	''' Attaches only a file that exists and returns False otherwise, so a missing path adds
	''' nothing.
	''' </summary>
	Public Function AddAttachment(ByVal FilePath As String) As Boolean
		If System.IO.File.Exists(FilePath) Then
			moEmail.AddFileAttachment(FilePath)
			Return True
		Else
			Return False
		End If
	End Function

	''' <summary>
	''' Attaches bytes in memory under the given file name. It always returns True.
	''' </summary>
	Public Function AddDataAttachment(ByVal FileName As String, ByVal Data() As Byte) As Boolean
		moEmail.AddDataAttachment(FileName, Data)
		Return True
	End Function

	Public Sub DropAttachments()
		moEmail.DropAttachments()
	End Sub

	''' <summary>
	''' Appends a framed entry with the time, message and subject to log\Email_Errors.wjlog under
	''' the application base folder. A failure to open or write is caught and goes nowhere, so
	''' logging never throws to SendMail.
	''' </summary>
	Private Sub LogError(ByVal msg As String)
		Dim msError As String

		msError = "***************************************************************" _
			 & vbNewLine & "Time: " & Now & vbNewLine _
			 & "Email Error: " & msg & vbNewLine

		If Not IsNothing(moEmail) Then
			msError &= "Subject: " & moEmail.Subject & vbNewLine
		End If

		msError &= "***************************************************************"

		Try
			Dim fs As System.IO.StreamWriter
			' The second argument opens the file for appending, so earlier entries stay.
			fs = New System.IO.StreamWriter(System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "log\Email_Errors.wjlog", True)
			Try
				fs.WriteLine(msError)
				fs.Close()
			Catch ex As Exception
				msError &= ex.Message
			Finally
				fs = Nothing
			End Try
		Catch ex As Exception
			msError &= ex.Message
		End Try
	End Sub

	''' <summary>
	''' Replaces the non-SSO host prefix in body links with the company's SSO prefix. For example,
	''' //app. becomes //sso. when those are the two prefixes. It does nothing on the admin site,
	''' without a preference row, or when either prefix is blank.
	''' </summary>
	Private Sub UpdateSSOLinks(Optional ByVal recipient As String = "")
		If u.OverrideBlank(u.GetAppSetting("AdminSite"), 0, "") = 0 Then
			If Not rPref Is Nothing Then
				Dim bodyPrefix As String = u.OverrideNull(rPref.Item("SSOURLPrefix"))
				Dim nonSSOPrefix As String = u.OverrideBlank(u.GetAppSetting("NonSSOPrefix"))
				If bodyPrefix.Length > 0 And nonSSOPrefix.Length > 0 Then
					' For a single recipient, the rewrite happens only when the address matches a
					' user of this company whose SSOAuthenticationOff is not 1. Unknown addresses
					' keep the original links.
					If recipient.Length > 0 Then 'We are mailing to a single recipient.
						Dim rUser As DataRow = f.GetUserRowByEmail(_companyKey, recipient)
						If Not rUser Is Nothing Then
							If Not u.OverrideNull(rUser.Item("SSOAuthenticationOff"), 0) = 1 Then
								moEmail.SetHtmlBody(moEmail.Body.Replace("//" & nonSSOPrefix & ".", "//" & bodyPrefix & "."))
							End If
						End If
					Else 'We are mailing to multiple email addresses.
						' The batch send rewrites links for everyone. The result goes through
						' SetHtmlBody, so a plain-text body becomes the HTML part.
						moEmail.SetHtmlBody(moEmail.Body.Replace("//" & nonSSOPrefix & ".", "//" & bodyPrefix & "."))
					End If
				End If
			End If
		End If
	End Sub

End Class
