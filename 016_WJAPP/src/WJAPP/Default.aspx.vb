' Works out who is opening the client start page and records the result as HTML data- attributes
' in msFlashvars. An auth token is taken first from request parameters, then the 'a' cookie, then
' the 'a' app setting. A site-admin handoff, a Windows logon identity or a client certificate can
' then supply or replace it. An authenticated request goes through the desktop framework's
' active-session check, which decides whether the 'a' and 'rt' cookies are reissued or 'a' is
' expired. An unauthenticated request may be sent into SAML single sign-on by hostname prefix, or
' be let in as a guest for a few action IDs.
Imports System.Web
Imports GALTEVIO.Framework
Imports WJAPP
Namespace WJAPP
Public Class _Default
    Inherits AppPage
    ''' <summary>
    ''' Stays "1" unless the request is authenticated, in which case it takes the theme returned by
    ''' the active-session check.
    ''' </summary>
    Public msTheme As String = "1"

    Protected Overrides Sub handleGet()

        ' msFlashvars and msFlashVars are the same field, because VB names are case-insensitive.
        ' It is reset here so nothing from an earlier use carries over, and after this it is only
        ' appended to.
        msFlashvars = ""
        Dim aid As String = ""
        Dim k, io, isk, bum, auth As String
        Dim qs As Boolean = u.OverrideBlank(Request.QueryString("QS")).Length > 0
        Dim isAuthenticated As Boolean = False
        Dim checkUserActive As Boolean = False
        Dim isIssueHandoff As Boolean = False
        Dim bSSOAuthentication As Boolean = False

        '//We do not wish this page to be cached by clients - otherwise breadcrumbs fail
        Response.AppendHeader("Cache-Control", "no-cache, no-store, must-revalidate")
        Response.AppendHeader("Pragma", "no-cache")
        Response.AppendHeader("Expires", "0")

        '//get params
        aid = u.OverrideBlank(getParam("aid", qs))
        k = u.OverrideBlank(getParam("k", qs))
        io = u.OverrideBlank(getParam("io", qs))
        isk = u.OverrideBlank(getParam("isk", qs))
        bum = u.OverrideBlank(getParam("bum", qs))
        auth = u.OverrideBlank(getParam("a", qs))
        '//if we didn't get the auth passed in, try and get it from the cookie
        If auth.Length = 0 Then
            Dim objCookie As HttpCookie = Request.Cookies("a")
            If Not objCookie Is Nothing Then
                auth = u.OverrideBlank(objCookie.Value)
                If auth.Length > 0 Then
                    u.logDebug("[AUTH] default.aspx auth sourced from cookie")
                End If
            End If
        Else
            u.logDebug("[AUTH] default.aspx auth sourced from URL param")
        End If
        '//use default auth token is none specified
        If auth.Length = 0 Then auth = u.OverrideBlank(u.GetAppSetting("a"))
        '//bail if backdoor login attempted
        If aid.ToLower() = "user.today" Then
            Response.Redirect("default.aspx?aid=today.creative")
            Exit Sub
        End If

        '//go get the issue key and bum from bid if present
        If isk.Length > 0 Then isk = u.Decrypt(isk, True, False)
        If bum.Length > 0 Then bum = u.Decrypt(bum, True, False)

        '//check for SAS (SiteAdmin Login) handoff
        Dim adminLoggedInByHandoff As Boolean = False
        If u.OverrideBlank(Request.QueryString("sas")).Length > 0 Then
            Dim newAuth As String = ""
            ' A sas value only triggers the attempt. On success adminLoginHandoff overwrites auth,
            ' isk and bum through its ByRef arguments, which discards the values decrypted above.
            If adminLoginHandoff(newAuth, isk, bum) Then
                auth = newAuth
                adminLoggedInByHandoff = True
            End If
        End If

        '//check for windows authentication integrations
        If u.GetAppSetting("UseWindowsAuthentication").Length > 0 Then
            Dim wID As String = u.OverrideBlank(Request.LogonUserIdentity.Name)
            Call d.RemoveParameters(False)
            d.AddParameter("@UserID", wID, 0, 0)
            Dim user As DataRow = d.ExecuteDataRow("sptUserGetByID")
            If d.Populated Then
                auth = u.getEncryptedAuthToken(user("UserKey"), u.OverrideNull(user("OwnerCompanyKey"), user("CompanyKey")), 5, "", "session")
            Else
                msFlashVars &= "&wID=" & wID 'pass in the windows id
            End If
        End If
        '//check for certificate authentication integrations
        If u.GetAppSetting("UseCertToAuthenticate").Length > 0 And auth.Length = 0 Then
            Dim clientDN As String = ""
            Try
                clientDN = Request.ClientCertificate.Subject
                u.logDebug("clientCDN: " & clientDN)
            Catch ex As Exception
            End Try
            If clientDN.Length = 0 Then
                Try
                    ' getCertFromHTTPHeader throws on a missing header or bad encoding. The empty
                    ' Catch leaves clientDN blank so the next source is tried.
                    Dim objCert As System.Security.Cryptography.X509Certificates.X509Certificate2 = getCertFromHTTPHeader(Request.Headers.Get("certificate"))
                    clientDN = objCert.Subject
                    u.logDebug("clientCDN: " & clientDN)
                Catch ex As Exception
                End Try
            End If
            If clientDN.Length = 0 Then
                Try
                    If Request.ClientCertificate.IsPresent Then clientDN = Request.Headers.Get("clientDN")
                    u.logDebug("clientCDN: " & clientDN)
                Catch ex As Exception
                End Try
            End If
            ' The subject DN is looked up as the user's SystemID. If nothing matches, auth stays
            ' empty.
            If u.OverrideBlank(clientDN).Length > 0 Then
                Call d.RemoveParameters(False)
                d.AddParameter("@SystemID", clientDN, 0, 0)
                Dim user As DataRow = d.ExecuteDataRow("sptUserGetBySystemID")
                If d.Populated Then
                    auth = u.getEncryptedAuthToken(user("UserKey"), user("CompanyKey"), 5, "", "session")
                    u.logDebug("a: auth token issued")
                End If
            End If
        End If

        '//save consultant tag in secure cookie
        If u.OverrideBlank(Request("ck")).Length > 0 Then
            Response.Cookies("ck").Value = u.Encrypt(Request("ck"), True, False, False)
            If u.OverrideBlank(u.GetAppSetting("secureCookies")).Length > 0 Then
                Response.Cookies("ck").Secure = True
            End If
        End If

        '//we have a valid AUTH so let's parse it and see if the token is good
        If auth.Length > 0 Then
            isAuthenticated = parseAuth(auth)
            ' checkUserActive keeps the parse result, so the review test below can tell a token
            ' that failed to parse from no token at all.
            checkUserActive = isAuthenticated '//let's simulate a long-form, or AS3 callback-based login by executing all the phases the server side.
        End If

        '//Check to see if this is an SSO call
        If Not isAuthenticated And u.OverrideBlank(u.GetAppSetting("NonSSOPrefix")).Length > 0 Then
            Dim ourUrl As String = Request.Url.Host
            dim requestedUrl As String = Request.Url.tostring()
            ' The prefix is the host up to its first dot, so "tenant.example.com" gives "tenant".
            ' A host with no dot gives index 0 and an empty prefix.
            Dim i As Short = ourUrl.IndexOf(".")
            If (i < 0) Then
                i = 0
            End If
            Dim hostnamePrefix As String = ourUrl.Substring(0, i)
            Try
                ' A prefix equal to NonSSOPrefix skips SSO. Any other prefix is looked up in
                ' tPreference, and a match starts a SAML login toward that row's SSOIPURL with the
                ' requested URL as relay state.
                If u.GetAppSetting("NonSSOPrefix") <> hostnamePrefix Then
                    Call d.RemoveParameters(False)
                    d.AddParameter("@SSOURLPrefix", hostnamePrefix, 0, 0)
                    Dim ssoURLData As DataRow = d.ExecuteDataRow(System.Data.CommandType.Text, "Select SSOIPURL from tPreference (nolock) Where SSOURLPrefix = @SSOURLPrefix")
                    If d.Populated Then
                        bSsoAuthentication = True
                        u.logDebug("[SAML] SAML Calling InitiateSSO " & ssoURLData("SSOIPURL"))
                        ComponentSpace.SAML2.SAMLServiceProvider.InitiateSSO(Response, requestedURL, ssoURLData("SSOIPURL"))
                    End If
                End if
            Catch ex As Exception
                ' Failures are only logged, and the request carries on unauthenticated.
                u.logDebug("[SAML] EXCEPTION SAMLServiceProvider.InitiateSSO")
                u.logDebug(ex.Message)
            End Try


            ' The guest branch further down needs companyKey above zero, and on this path it comes
            ' from the ck parameter.
            companyKey = u.OverrideBlank(getParam("ck", qs), 0, "")
        Else
            ' A userKey of zero or less is treated as not authenticated and normalised to 0.
            If userKey <= 0 Then
                isAuthenticated = False
                userKey = 0
            End If

            '//catch automatic review loading - if we're logged in but we fail a review test, bounce to the error page
            If aid.ToLower() = "projects.deliverables.rounds.review" Then
                If auth.Length > 0 Then
                    If Not checkUserActive Then
                        Response.Redirect(u.AppUrl() & "/errorpages/ReviewExpired.html")
                        Exit Sub
                    End If
                End If
            End If
        End If
        ' ifNotBlank inserts raw text between quotes, so values are first passed through StripHTML
        ' or HtmlEncode.
        msFlashvars &= ifNotBlank("version", msAppVersion)
        msFlashvars &= ifNotBlank("debug", Server.HtmlEncode(u.OverrideBlank(Request.QueryString("debug"), u.OverrideBlank(u.GetAppSetting("debug"), "False"))))
        msFlashvars &= ifNotBlank("aid", u.StripHTML(aid, False, False))
        msFlashvars &= ifNotBlank("k", u.StripHTML(k, False, False))
        msFlashvars &= ifNotBlank("io", Server.HtmlEncode(io))
        msFlashvars &= ifNotBlank("errorception", u.GetAppSetting("errorception"))
        msFlashvars &= ifNotBlank("islocal", u.OverrideBlank(u.GetAppSetting("local"), False, ""))

        If isAuthenticated Then
            '//let's try and check if we have an isk that's valid for login (aka we get issue handoff) but the user is logged in
            Dim fwk As New WJAPP.Framework.Desktop
            Dim aLogin As Boolean = False
            ' aLogin marks an explicit login. That means either an 'a' value on the query string
            ' itself (not from a cookie or form) or a verified admin handoff.
            If u.OverrideBlank(Request.QueryString("a")).Length > 0 Then aLogin = True
            If adminLoggedInByHandoff Then aLogin = True
            u.logDebug("[AUTH] checkUserActive userKey=" & userKey & " companyKey=" & companyKey & " aLogin=" & aLogin & " ssoLogin=" & bSSOAuthentication)
            ' The returned object is read by key: theme, clientVendorLogin, ErrorCode and
            ' RequestToken.
            Dim sessCheck As com.TheSilentGroup.Fluorine.ASObject = fwk.checkUserActive(userKey, companyKey, aLogin, bSSOAuthentication)
            Dim description As String = ""
            Dim loginName = f.UserName(userKey)
            Dim doBrainLog As Boolean = False
            msTheme = sessCheck("theme")
            'tack on RC for partner login
            msFlashVars &= ifNotBlank("clientVendorLogin", sessCheck("clientVendorLogin"))
            ' A brain-log entry needs an explicit login that carries an issue key, and it is
            ' written only if the session check then succeeds.
            If aLogin And isk.Length > 0 Then
                doBrainLog = True
            End If
            u.logDebug("[AUTH] checkUserActive result ErrorCode=" & u.OverrideBlank(sessCheck("ErrorCode"), 0, "") & " userKey=" & userKey)
            ' An ErrorCode above zero marks the request unauthenticated and dates the 'a' cookie
            ' ten days in the past so the browser drops it. Because this is inside the If, the
            ' guest and branding attributes in the outer Else are not added for this request.
            If u.OverrideBlank(sessCheck("ErrorCode"), 0, "") > 0 Then
                isAuthenticated = False
                u.logDebug("[AUTH] default.aspx clearing 'a' cookie due to ErrorCode=" & u.OverrideBlank(sessCheck("ErrorCode"), 0, "") & " userKey=" & userKey)
                If Not Response.Cookies("a") Is Nothing Then
                    Response.Cookies("a").Expires = Now().AddDays(-10)
                    If u.OverrideBlank(u.GetAppSetting("secureCookies")).Length > 0 Then
                        Response.Cookies("a").Secure = True
                    End If
                End If
            Else
                If doBrainLog Then
                    ' An isk of "-1" is logged as "None", with wording saying no issue was
                    ' selected.
                    If isk = "-1" Then
                        isk = "None"
                        description = bum & " logged in as " & loginName & " but no issue selected"
                    Else
                        description = bum & " logged in as " & loginName & " for issue " & isk
                    End If
                    fwk.BrainLog(userKey, companyKey, isk, loginName, bum, description)
                End If
                u.logDebug("[AUTH] default.aspx setting 'a' cookie userKey=" & userKey)
                ' Reissues the auth token and the session's request token. With no Expires set
                ' they are session cookies.
                Response.Cookies("a").Value = auth
                Response.Cookies("rt").Value = sessCheck("RequestToken")
                If u.OverrideBlank(u.GetAppSetting("secureCookies")).Length > 0 Then
                    Response.Cookies("a").Secure = True
                    Response.Cookies("rt").Secure = True
                End If
                '//save request token if auto-logging-in
                If Not Request.Cookies("a") Is Nothing Then
                    If Not Request.Cookies("auto") Is Nothing Then
                        If u.OverrideBlank(Request.Cookies("auto").Value, False, "") Then
                            Response.Cookies("a").Expires = Now().AddDays(30)
                        End If
                    End If
                End If
            End If
        Else
            ' Guests are let in only for action IDs accepted by allowGuestLogin and only with a
            ' positive companyKey. Their request token is an encrypted tick count tagged
            ' GuestLogin rather than one from the session check.
            If allowGuestLogin(aid) And companyKey > 0 Then
                Response.Cookies("a").Value = auth
                Response.Cookies("rt").Value = u.Encrypt(Now.Ticks & "|" & "GuestLogin", True, False, False)
                If u.OverrideBlank(u.GetAppSetting("secureCookies")).Length > 0 Then
                    Response.Cookies("a").Secure = True
                    Response.Cookies("rt").Secure = True
                End If
                ' The Boolean becomes the string "True", giving data-guest="True".
                msFlashVars &= ifNotBlank("guest", True)
            Else
                'clear the a cookie
                If Not Response.Cookies("a") Is Nothing Then
                    ' An 'il' cookie in the request stops the 'a' cookie from being expired.
                    If Request.Cookies("il") Is Nothing Then
                        Response.Cookies("a").Expires = Now().AddDays(-10)
                        If u.OverrideBlank(u.GetAppSetting("secureCookies")).Length > 0 Then
                            Response.Cookies("a").Secure = True
                        End If
                    End If
                End If
            End If
            ' The branding attributes bg, logopos, logo and pwr are added only on this
            ' unauthenticated path.
            msFlashVars &= ifNotBlank("bg", Server.HtmlEncode(u.OverrideBlank(Me.QS("color", False), u.GetAppSetting("BackgroundColor"))))
            msFlashVars &= ifNotBlank("logopos", Server.HtmlEncode(u.OverrideBlank(Me.QS("logopos", False), u.OverrideBlank(u.GetAppSetting("LogoPosition"), 2, ""), "")))
            msFlashVars &= ifNotBlank("logo", getCompanyLogo(companyKey))
            msFlashVars &= ifNotBlank("pwr", u.OverrideBlank(u.GetAppSetting("showPWReminder"), 0, ""))
        End If

        ' Response.Headers works only under the IIS integrated pipeline, which is why the setting
        ' gates it. The value asks browsers to use HTTPS for one year, including subdomains.
        If u.GetAppSetting("IntegratedPipeline").ToLower() = "true" Then
            Response.Headers.Add("Strict-Transport-Security", "max-age=31536000; includeSubDomains")
        End If

    End Sub

    ''' <summary>
    ''' Checks the sa, sat and sas query values against the request host. On refusal it logs the
    ''' reason and returns False, leaving every ByRef argument untouched. On success it sets auth to
    ''' a five-day session ticket and replaces isk and bum with the handoff's issue key and user.
    ''' </summary>
    Private Function adminLoginHandoff(ByRef auth As String, ByRef isk As String, ByRef bum As String) As Boolean
        Dim adminLogin As GALTEVIO.Framework.Utilities.SiteAdminLogin = Nothing
        Dim errorText As String = ""
        If Not u.VerifySiteAdminLoginHandoff(Request.QueryString("sa"), Request.QueryString("sat"), Request.QueryString("sas"), Request.Url.Host, adminLogin, errorText) Then
            u.logDebug("[AUTH] admin login handoff refused: " & errorText)
            Return False
        End If
        auth = u.getAuthTicket(adminLogin.UserKey, adminLogin.CompanyKey, "session", TimeSpan.FromDays(5))
        isk = adminLogin.IssueKey
        bum = adminLogin.BrainUser
        Return True
    End Function

    ''' <summary>
    ''' Case-insensitive list of action IDs open to guests. Any other ID, including an empty one,
    ''' returns False.
    ''' </summary>
    Function allowGuestLogin(ByVal actionID As String) As Boolean
        Select Case (actionID.ToLower)
            Case "projects.deliverables.rounds.review"
                Return True
            Case "vendors.creditcards.show", "common.apidocs"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Three lookups are combined through u.OverrideBlank in argument order: Me.QS(key),
    ''' Request.QueryString(key), then Request(key).
    ''' </summary>
    Function getParam(ByVal key As String, Optional ByVal fromQS As Boolean = False) As Object
        Return u.OverrideBlank(QS(key, False), u.OverrideBlank(Request.QueryString(key), Request(key)))
    End Function

    ''' <summary>
    ''' Returns a leading space plus data-key="val", so ("aid", "home") gives  data-aid="home".
    ''' Nothing or an empty string gives "".
    ''' </summary>
    Function ifNotBlank(ByVal key As String, ByVal val As String) As String
        If IsNothing(val) Then Return ""
        Return IIf(val.Length > 0, " data-" & key & "=""" & val & """", "")
    End Function

    ''' <summary>
    ''' Adds pfx only in front of a non-empty val, so ("#", "") gives "" and ("#", "fff") gives
    ''' "#fff".
    ''' </summary>
    Function prefix(ByVal pfx As String, ByVal val As String) As String
        Return IIf(val.Length > 0, pfx & val, "")
    End Function

    ''' <summary>
    ''' The logo URL is returned only for a positive companyKey whose LargeLogo preference is
    ''' non-empty. Otherwise "" comes back, so no logo attribute is emitted.
    ''' </summary>
    Protected Function getCompanyLogo(ByVal companyKey As Long) As String
        If companyKey > 0 Then
            Dim logo As String = f.GetPreference(companyKey, "LargeLogo")
            If logo.Length > 0 Then
                Return "common/logo.aspx?logo=loginlogo&ck=" & companyKey
            End If
        End If
        Return ""
    End Function

    Private Function getCertFromHTTPHeader(ByVal inPKIClientCertStringFromHeader As String) As System.Security.Cryptography.X509Certificates.X509Certificate2
        'take the certificate from the header, strip it down to a base64 cert string, and return an X509Certificate2 object
        Dim isHexString As Boolean = True 'assume it is a hex string until we find the character that makes it not a hex string. (should only be a-fA-F0-9 and ':')

        ' VB string literals do not escape backslashes, so these remove runs of four and then two
        ' literal backslash characters. Dropping the colons turns colon-separated hex into plain
        ' hex.
        inPKIClientCertStringFromHeader = inPKIClientCertStringFromHeader.Replace("\\\\", "") '//This can occur in some application that use Fiddler
        inPKIClientCertStringFromHeader = inPKIClientCertStringFromHeader.Replace("\\", "") '//This can occur in some application that use IIS as a reverse proxy.
        inPKIClientCertStringFromHeader = inPKIClientCertStringFromHeader.Replace(":", "")

        ' Any character outside 0-9 and a-f, in either case, means the text is used as base64
        ' unchanged.
        If System.Text.RegularExpressions.Regex.Match(inPKIClientCertStringFromHeader, "[^a-fA-F0-9]").Success = True Then
            isHexString = False
        End If

        If isHexString Then
            'Convert to base64 string so we can hand it off to the decryptager
            inPKIClientCertStringFromHeader = ConvertHexStringToBase64(inPKIClientCertStringFromHeader)
        End If

        ' Both the decode and the X509Certificate2 constructor throw on malformed input, and the
        ' caller's empty Catch absorbs that.
        Dim tmpCerBin() As Byte = Convert.FromBase64String(inPKIClientCertStringFromHeader)
        Dim tmpCert As New System.Security.Cryptography.X509Certificates.X509Certificate2(tmpCerBin)

        Return tmpCert
    End Function
    Private Function ConvertHexStringToBase64(ByVal hexString As String) As String
        ' The upper bound is length/2 - 1, and i steps by 2 so i/2 is always whole. For example
        ' "0A1B" fills two bytes, 0x0A and 0x1B.
        Dim theBytes(hexString.Length / 2 - 1) As Byte
        For i As Long = 0 To hexString.Length - 1 Step 2
            theBytes(i / 2) = Convert.ToByte(Convert.ToInt32(hexString.Substring(i, 2), 16))
        Next

        Return Convert.ToBase64String(theBytes)
    End Function

End Class
End Namespace
