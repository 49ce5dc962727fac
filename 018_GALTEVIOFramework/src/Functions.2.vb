' Checks a login and returns the outcome in an ASObject with keys such as ErrorCode, ErrorString,
' Auth and UserKey. The stages run in a fixed order: a per-IP frequency check held in application
' state, then checks for required fields, then optional LDAP authentication against a primary and
' a fallback directory server, then the sptUserLogin stored procedure. The return value of that
' procedure selects success, two-factor, single-sign-on provisioning or one of several refusal
' messages. When LDAP is on and the request url yields an SSO prefix, the user record is refreshed
' from the directory at the end. Parameters are cleared with RemoveParameters before each stored
' procedure call, so no call sees another call's values.
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports GALTEVIO.Framework.HelperFunctions
Imports System.Drawing
Imports com.TheSilentGroup
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.ReportsModel
Imports System.Reflection
Imports System.Net.Mail
Imports System.Web.Configuration
Imports System.Web.Mail
Imports nsoftware.InPay
Imports System.Security.Claims
Imports PreMailer.Net
Imports System.Drawing.Drawing2D
Imports EWSoftware.PDI
Imports DDay.iCal
Imports DDay.Collections

Partial Public Class Functions



#Region " A. User Level Functions "

#Region " 1. Authentication Functions "

    ''' <summary>
    ''' The method returns at the first failure, so ErrorCode tells the caller which stage stopped
    ''' it: 1 for no user ID, 2 for no password, 3 for frequency, directory or credential problems,
    ''' 5 to 8 for inactive or locked accounts, 9 for an expired password, 20 when two-factor is
    ''' required, and 0 when sptUserLogin accepted the login. url is used only to derive an SSO
    ''' prefix, and skipTwoFactor is honoured only outside the development install.
    ''' </summary>
    Public Function validateLogin(ByVal userID As String, ByVal password As String, ByVal version As String, Optional ByVal url As String = "", Optional ByVal skipTwoFactor As Boolean = False) As ASObject
        Dim strDev As String = ""

        Dim asoResult = New ASObject
        Dim strErrorMessage = ""
        ' All three keys are seeded first, so every return, including the early ones, carries
        ' PasswordRequirements, ErrorString and ErrorCode.
        With asoResult
            .Item("PasswordRequirements") = ""
            .Item("ErrorString") = ""
            .Item("ErrorCode") = 0
        End With

        Dim ssoURLPrefix As String = ""

        'Security check to make sure we are not getting brute forced
        Dim ipAddr As String = System.Web.HttpContext.Current.Request.UserHostAddress
        ' Application state is shared by all requests, so the lock makes the read, check and write
        ' of LoginAttempts happen as one step. The Finally releases the lock even when the early
        ' Return leaves the block.
        System.Web.HttpContext.Current.Application.Lock()
        Try
            ' The first request after the application starts creates the table. It is keyed by
            ' client IP and holds the tick count of that IP's last accepted attempt.
            If System.Web.HttpContext.Current.Application("LoginAttempts") Is Nothing Then
                System.Web.HttpContext.Current.Application("LoginAttempts") = New ASObject
                System.Web.HttpContext.Current.Application("LoginAttempts").Add(ipAddr, Date.Now.Ticks)
            Else
                ' An IP that is not in the table yields Nothing, which tests False, so a new IP
                ' skips the timing check and is simply recorded.
                If System.Web.HttpContext.Current.Application("LoginAttempts")(ipAddr) Then
                    ' The whole seconds since the stored ticks are compared with
                    ' LoginAttempFrequency, which defaults to 2. For example, a last attempt 1
                    ' second ago gives 1 < 2, so the request is refused with ErrorCode 3, while an
                    ' attempt 2 seconds ago passes.
                    If DateDiff(DateInterval.Second, New Date(CLng(System.Web.HttpContext.Current.Application("LoginAttempts")(ipAddr))), New Date(Date.Now.Ticks)) < u.OverrideBlank(u.GetAppSetting("LoginAttempFrequency"), 2, "") Then
                        asoResult("ErrorString") = "Login Attempt too frequent please wait and try again"
                        asoResult("ErrorCode") = 3
                        ' The refused attempt returns before the timestamp update below, so the
                        ' wait is measured from the last accepted attempt and not from rejected
                        ' ones.
                        Return asoResult
                    End If
                End If
                ' The timestamp is recorded before the user ID and password are checked, so even
                ' empty submissions count toward the frequency window.
                System.Web.HttpContext.Current.Application("LoginAttempts")(ipAddr) = Date.Now.Ticks
            End If
        Finally
            System.Web.HttpContext.Current.Application.UnLock()
        End Try

        Dim objLDAP As Object
        Dim bolLDAP As Boolean = False
        'LDAP Authentication Code:
        If u.OverrideBlank(u.GetAppSetting("LDAPServer")).Length > 0 Then
            bolLDAP = True
        End If

        If userID.Length = 0 Then
            asoResult("ErrorString") = "A User ID is Required"
            asoResult("ErrorCode") = 1
            Return asoResult
        End If

        If password.Length = 0 Then
            asoResult("ErrorString") = "A Password is Required"
            asoResult("ErrorCode") = 2
            Return asoResult
        End If

        'Perform the check


        objLDAP = Nothing
        ' Starting as LDAPUserNotFound lets the non-LDAP path pass the directory error check and
        ' send this value to sptUserLogin.
        Dim ldapRes As LDAP.AuthenticateResult = LDAP.AuthenticateResult.LDAPUserNotFound
        If bolLDAP Then
            Try
                ' The LDAPS constructor takes one extra argument, the SSL mode. Otherwise both
                ' constructors receive the same settings, with defaults of 10 for timeout, 389 for
                ' port, 2 for version and 2 for search scope.
                If u.OverrideBlank(u.GetAppSetting("LDAPUseSSL"), False, "") Then
                    objLDAP = New LDAPS(u.OverrideBlank(u.GetAppSetting("LDAPServer")), u.OverrideBlank(u.GetAppSetting("LDAPRootDN")),
                                   CInt(u.OverrideBlank(u.GetAppSetting("LDAPTimeout"), 10, "")), CInt(u.OverrideBlank(u.GetAppSetting("LDAPServerPort"), 389, "")),
                                   u.OverrideBlank(u.GetAppSetting("LDAPUserID")), u.OverrideBlank(u.GetAppSetting("LDAPPassword")),
                                   u.OverrideBlank(u.GetAppSetting("LDAPUseAD"), False, ""), u.OverrideBlank(u.GetAppSetting("LDAPSearchAttr")),
                                   u.OverrideBlank(u.GetAppSetting("LDAPSSLMode")),
                                   CInt(u.OverrideBlank(u.GetAppSetting("LDAPVersion"), 2, "")),
                                   CShort(u.OverrideBlank(u.GetAppSetting("LDAPSearchScope"), 2, "")))
                Else
                    objLDAP = New LDAP(u.OverrideBlank(u.GetAppSetting("LDAPServer")), u.OverrideBlank(u.GetAppSetting("LDAPRootDN")),
                                   CInt(u.OverrideBlank(u.GetAppSetting("LDAPTimeout"), 10, "")), CInt(u.OverrideBlank(u.GetAppSetting("LDAPServerPort"), 389, "")),
                                   u.OverrideBlank(u.GetAppSetting("LDAPUserID")), u.OverrideBlank(u.GetAppSetting("LDAPPassword")),
                                   u.OverrideBlank(u.GetAppSetting("LDAPUseAD"), False, ""), u.OverrideBlank(u.GetAppSetting("LDAPSearchAttr")),
                                   CInt(u.OverrideBlank(u.GetAppSetting("LDAPVersion"), 2, "")),
                                   CShort(u.OverrideBlank(u.GetAppSetting("LDAPSearchScope"), 2, "")))
                End If

                ldapRes = objLDAP.Authenticate(userID, password)
                ' A failed first server is only logged here and does not stop the flow, because
                ' the second server may still validate the user.
                If ldapRes <> LDAP.AuthenticateResult.Validated Then u.logToFile("LDAP Authentication Error (1) for " & u.OverrideBlank(userID.ToString) & ": " & ldapRes.ToString, 1, "LDAPErrors.wjlog")

                'If the initial LDAP Server did not work, try the 2nd one if it exists
                If ldapRes <> LDAP.AuthenticateResult.Validated And u.OverrideBlank(u.GetAppSetting("2LDAPServer")).Length > 0 Then
                    If u.OverrideBlank(u.GetAppSetting("2LDAPUseSSL"), False, "") Then
                        objLDAP = New LDAPS(u.OverrideBlank(u.GetAppSetting("2LDAPServer")), u.OverrideBlank(u.GetAppSetting("2LDAPRootDN")),
                                       CInt(u.OverrideBlank(u.GetAppSetting("2LDAPTimeout"), 10, "")), CInt(u.OverrideBlank(u.GetAppSetting("2LDAPServerPort"), 389, "")),
                                       u.OverrideBlank(u.GetAppSetting("2LDAPUserID")), u.OverrideBlank(u.GetAppSetting("2LDAPPassword")),
                                       u.OverrideBlank(u.GetAppSetting("2LDAPUseAD"), False, ""), u.OverrideBlank(u.GetAppSetting("2LDAPSearchAttr")),
                                       u.OverrideBlank(u.GetAppSetting("2LDAPSSLMode")),
                                       CInt(u.OverrideBlank(u.GetAppSetting("2LDAPVersion"), 2, "")),
                                       CShort(u.OverrideBlank(u.GetAppSetting("2LDAPSearchScope"), 2, "")))
                    Else
                        objLDAP = New LDAP(u.OverrideBlank(u.GetAppSetting("2LDAPServer")), u.OverrideBlank(u.GetAppSetting("2LDAPRootDN")),
                                       CInt(u.OverrideBlank(u.GetAppSetting("2LDAPTimeout"), 10, "")), CInt(u.OverrideBlank(u.GetAppSetting("2LDAPServerPort"), 389, "")),
                                       u.OverrideBlank(u.GetAppSetting("2LDAPUserID")), u.OverrideBlank(u.GetAppSetting("2LDAPPassword")),
                                       u.OverrideBlank(u.GetAppSetting("2LDAPUseAD"), False, ""), u.OverrideBlank(u.GetAppSetting("2LDAPSearchAttr")),
                                       CInt(u.OverrideBlank(u.GetAppSetting("2LDAPVersion"), 2, "")),
                                       CShort(u.OverrideBlank(u.GetAppSetting("2LDAPSearchScope"), 2, "")))
                    End If
                    ldapRes = objLDAP.Authenticate(userID, password)
                End If
            Catch ex As Exception
                ' When the first attempt throws, the fallback server is tried in the same way. If
                ' no fallback is configured, the login stops with ErrorCode 3.
                u.logToFile("LDAP Authentication Error (2) for " & u.OverrideBlank(userID.ToString) & ": " & ldapRes.ToString & " - " & ex.Message, 1, "LDAPErrors.wjlog")

                'If the initial LDAP Server did not work, try the 2nd one if it exists
                If u.OverrideBlank(u.GetAppSetting("2LDAPServer")).Length > 0 Then
                    If u.OverrideBlank(u.GetAppSetting("2LDAPUseSSL"), False, "") Then
                        objLDAP = New LDAPS(u.OverrideBlank(u.GetAppSetting("2LDAPServer")), u.OverrideBlank(u.GetAppSetting("2LDAPRootDN")),
                                       CInt(u.OverrideBlank(u.GetAppSetting("2LDAPTimeout"), 10, "")), CInt(u.OverrideBlank(u.GetAppSetting("2LDAPServerPort"), 389, "")),
                                       u.OverrideBlank(u.GetAppSetting("2LDAPUserID")), u.OverrideBlank(u.GetAppSetting("2LDAPPassword")),
                                       u.OverrideBlank(u.GetAppSetting("2LDAPUseAD"), False, ""), u.OverrideBlank(u.GetAppSetting("2LDAPSearchAttr")),
                                       u.OverrideBlank(u.GetAppSetting("2LDAPSSLMode")),
                                       CInt(u.OverrideBlank(u.GetAppSetting("2LDAPVersion"), 2, "")),
                                       CShort(u.OverrideBlank(u.GetAppSetting("2LDAPSearchScope"), 2, "")))
                    Else
                        objLDAP = New LDAP(u.OverrideBlank(u.GetAppSetting("2LDAPServer")), u.OverrideBlank(u.GetAppSetting("2LDAPRootDN")),
                                       CInt(u.OverrideBlank(u.GetAppSetting("2LDAPTimeout"), 10, "")), CInt(u.OverrideBlank(u.GetAppSetting("2LDAPServerPort"), 389, "")),
                                       u.OverrideBlank(u.GetAppSetting("2LDAPUserID")), u.OverrideBlank(u.GetAppSetting("2LDAPPassword")),
                                       u.OverrideBlank(u.GetAppSetting("2LDAPUseAD"), False, ""), u.OverrideBlank(u.GetAppSetting("2LDAPSearchAttr")),
                                       CInt(u.OverrideBlank(u.GetAppSetting("2LDAPVersion"), 2, "")),
                                       CShort(u.OverrideBlank(u.GetAppSetting("2LDAPSearchScope"), 2, "")))
                    End If
                    ldapRes = objLDAP.Authenticate(userID, password)
                Else
                    asoResult("ErrorString") = "Unable to contact the LDAP server"
                    asoResult("ErrorCode") = 3
                    Return asoResult
                End If
            End Try
        End If

        ' Validated and LDAPUserNotFound both continue on to sptUserLogin. Every other result is
        ' treated as a directory error, and the message the LDAP object recorded is read.
        If ldapRes <> LDAP.AuthenticateResult.Validated _
            And ldapRes <> LDAP.AuthenticateResult.LDAPUserNotFound Then

            'is an ldap error
            strErrorMessage = objLDAP.ErrorString
            ' An empty ErrorString lets the login go on to the database despite the non-validated
            ' result.
            If Len(strErrorMessage) > 0 Then
                'this is a real error
                If strErrorMessage.ToLower <> "invalid login information" Then
                    ' The exact text "invalid login information", in any case, is treated as
                    ' ordinary bad credentials and not emailed. Any other message is emailed along
                    ' with the install location.
                    u.EmailError("LDAP Error", "Location: " & u.GetAppSetting("InstallLocation") & vbCrLf & strErrorMessage)
                End If
                asoResult("ErrorString") = strErrorMessage
                asoResult("ErrorCode") = 3 'means invalid login info 
                Return asoResult
            End If
        End If

        ' Clearing first keeps parameters from earlier calls out of sptUserLogin.
        d.RemoveParameters(False)
        d.AddParameter("@UserID", userID, 0, 0)
        d.AddParameter("@Password", u.Encrypt(password, True, False, False), 0, 0) 'pwd entered by user is encrypted
        ' The LDAP outcome is sent with the request so the procedure can combine it with its own
        ' checks.
        d.AddParameter("@LDAPResult", u.DBValue(ldapRes), 0, 0)
        d.AddParameter("@Application", u.getVersion & strDev, 0, 0)
        ' A development install always asks the procedure to skip two-factor unless ForceTwoFactor
        ' is set, and the caller's skipTwoFactor flag is ignored there.
        If u.GetAppSetting("InstallLocation").ToLower = "development" Then
            If Not u.OverrideBlank(u.GetAppSetting("ForceTwoFactor"), False, "") Then
                d.AddParameter("@SkipTwoFactor", 1, 0, 0)
            End If
        Else
            d.AddParameter("@SkipTwoFactor", u.DBBoolValue(skipTwoFactor), 0, 0)
        End If
        ' Reading the remote address is wrapped so that a failure only leaves out @ClientIPAddress
        ' instead of aborting the login.
        Try
            d.AddParameter("@ClientIPAddress", System.Web.HttpContext.Current.Request.ServerVariables("REMOTE_ADDR"), 0, 0)
        Catch ex As Exception
        End Try

        Dim r As DataRow = Nothing
        Try
            r = d.ExecuteDataRow("sptUserLogin")
            ' IdleLogout is optional in the returned row and is copied only when the column
            ' exists.
            If r.Table.Columns.Contains("IdleLogout") Then
                asoResult("idleLogout") = u.OverrideNull(r("IdleLogout"))
            End If
        Catch ex As Exception
            Debug.WriteLine(ex.Message)
            'a refused login has no row and a negative return value, handled below; otherwise the call failed
            If d.ReturnValue >= 0 Then
                asoResult("ErrorString") = "Unable to process login, please try again"
                asoResult("ErrorCode") = 3
                Return asoResult
            End If
        End Try


        'if user is validated, CompanyKey is returned
        If d.ReturnValue >= 0 Then

            'Send back the encrypted auth information
            'Doing it this way to take into account that both the CompanyKey and UserKey are long fields
            asoResult("Auth") = u.getEncryptedAuthToken(CLng(r("UserKey")), u.OverrideNull(r("OwnerCompanyKey"), u.OverrideNull(r("CompanyKey"), 0)), 5, "", "addin")
            'CompanyKey will be stored as session variable this will enable us to still track the logins that
            'are initiated from the addin
            asoResult("CompanyKey") = u.OverrideNull(r("OwnerCompanyKey"), u.OverrideNull(r("CompanyKey"), 0))

        Else


            ' Negative values pick the refusal reason. A value not listed here leaves ErrorCode at
            ' 0, and the result carries only the negative UserKey set below.
            Select Case d.ReturnValue
                Case -20
                    ' The procedure still returns the user's row for two-factor. A row without a
                    ' positive UserKey leaves the caller only the negative return value.
                    Dim twoFactorUserKey As Long = u.OverrideNull(r("UserKey"), 0)
                    If twoFactorUserKey > 0 Then
                        ' This token is built with the arguments 1 and "twofactor" instead of the
                        ' 5 and "addin" used after a completed login.
                        asoResult("Auth") = u.getEncryptedAuthToken(CLng(r("UserKey")), u.OverrideNull(r("OwnerCompanyKey"), u.OverrideNull(r("CompanyKey"), 0)), 1, "", "twofactor")
                        asoResult("ErrorCode") = 20
                        asoResult("TwoFactorSendPref") = u.OverrideNull(r("TwoFactorSendPref"), 0)
                        ' Five grace logins are allowed. For example, a TwoFactorGraceLogins of 3
                        ' gives 2 remaining, while 5 or more gives 0 or less, and then only the
                        ' refusal text is returned, with no send options.
                        asoResult("GraceLogins") = 5 - u.OverrideNull(r("TwoFactorGraceLogins"), 0)
                        If asoResult("GraceLogins") <= 0 Then
                            asoResult("ErrorString") = "Two factor authentication is required. You have exceeded your maximum number of logins. Please ask your system adminstrator to reset your login."
                        Else
                            ' Each option is an ASObject with a numeric key k and a masked label
                            ' l. Cell uses 3, Email 4, Phone1 1 and Phone2 2.
                            Dim sendOptions As New ArrayList
                            Dim sendOption As ASObject
                            Dim contact As String = u.OverrideNull(r("Cell"))
                            ' Only the last four characters are shown, so a contact must be longer
                            ' than four characters to be offered. For example, a ten-digit number
                            ' ending in 4567 becomes "SMS: ******4567".
                            If contact.Length > 4 Then
                                sendOption = New ASObject
                                sendOption("k") = 3
                                sendOption("l") = "SMS: ******" & contact.Substring(contact.Length - 4)
                                sendOptions.Add(sendOption)
                            End If
                            contact = u.OverrideNull(r("Email"))
                            If u.ValidateEMail(contact, "") Then
                                Dim atPos As Integer = contact.IndexOf("@")
                                sendOption = New ASObject
                                sendOption("k") = 4
                                ' The label keeps the first character, a fixed run of ten
                                ' asterisks, and everything from the character before the @
                                ' onward, so the domain stays visible. The @ is looked up only
                                ' after ValidateEMail has accepted the address.
                                sendOption("l") = "Email: " & contact.Substring(0, 1) & "**********" & contact.Substring(atPos - 1)
                                sendOptions.Add(sendOption)
                            End If
                            contact = u.OverrideNull(r("Phone1"))
                            If contact.Length > 4 Then
                                sendOption = New ASObject
                                sendOption("k") = 1
                                sendOption("l") = "SMS: ******" & contact.Substring(contact.Length - 4)
                                sendOptions.Add(sendOption)
                            End If
                            contact = u.OverrideNull(r("Phone2"))
                            If contact.Length > 4 Then
                                sendOption = New ASObject
                                sendOption("k") = 2
                                sendOption("l") = "SMS: ******" & contact.Substring(contact.Length - 4)
                                sendOptions.Add(sendOption)
                            End If
                            If sendOptions.Count > 0 Then
                                ' A TwoFactorSendPref of 0 adds a -1 option to choose later, with
                                ' the remaining grace count in its label. It is offered only when
                                ' at least one real channel exists.
                                If asoResult("TwoFactorSendPref") = 0 Then
                                    sendOption = New ASObject
                                    sendOption("k") = -1
                                    sendOption("l") = "Choose option later in the My Settings screen. You have " & asoResult("GraceLogins") & " logins remaining."
                                    sendOptions.Add(sendOption)
                                End If
                                ' TwoFactorOptions is absent when the user has no usable cell,
                                ' email or phone contact.
                                asoResult("TwoFactorOptions") = sendOptions.ToArray
                            End If
                            asoResult("ErrorString") = "Two factor authentication is required."
                        End If
                    End If
                ' A -2 result with LDAP on starts SSO provisioning. Without LDAP it is a plain
                ' invalid login.
                Case -2
                    If bolLDAP Then
                        u.logDebug("[LDAP/SSO] SSO User Add")
                        ' If the directory also lacked the user, there is nothing to provision
                        ' from, so the method stops here.
                        If ldapRes = LDAP.AuthenticateResult.LDAPUserNotFound Then
                            'this should not display the verboge message
                            asoResult("ErrorString") = "Unable to find LDAP User '" & userID & "'"
                            asoResult("ErrorCode") = 3
                            Return asoResult
                        End If

                        ' Provisioning needs a prefix derived from the request url. Without a
                        ' prefix, no SSO mapping can be looked up.
                        ssoURLPrefix = getSSOURLPrefix(url)

                        If u.OverrideBlank(ssoURLPrefix).Length = 0 Then
                            asoResult("ErrorString") = "Invalid login information"
                            u.logDebug("Invalid login information - 004 Invalid User ID")
                            asoResult("ErrorCode") = 3
                            Return asoResult
                        End If
                        u.logDebug("[LDAP/SSO] @SSOURLPrefix '" & ssoURLPrefix & "'")
                        d.RemoveParameters(False)
                        d.AddParameter("@SSOURLPrefix", ssoURLPrefix, 0, 0)
                        ' The preference row holds the SSO mapping. Its LDAPFirstNameAttr and
                        ' LDAPLastNameAttr values also appear in the error text below.
                        Dim rr As DataRow = d.ExecuteDataRow("sptPreferenceSSOSettings")
                        If d.ReturnValue < 0 Then
                            Select Case d.ReturnValue
                                Case -1
                                    asoResult("ErrorString") = "LDAP/SSO mapping have not been configured correctly."
                                    asoResult("ErrorCode") = 3
                            End Select
                        Else
                            ' updateSSOUser receives the authenticated LDAP object. The return
                            ' value read after it is positive on success and otherwise selects one
                            ' of three errors.
                            Dim ur As DataRow = updateSSOUser(userID, rr, objLDAP)
                            If d.ReturnValue > 0 Then
                                ' The token's company argument here is CompanyKey directly, while
                                ' the returned CompanyKey still prefers OwnerCompanyKey.
                                asoResult("Auth") = u.getEncryptedAuthToken(CLng(ur("UserKey")), CLng(ur("CompanyKey")), 5, "", "addin")
                                asoResult("CompanyKey") = u.OverrideNull(ur("OwnerCompanyKey"), u.OverrideNull(ur("CompanyKey"), 0))
                                asoResult("UserKey") = ur("UserKey")
                            Else
                                Select Case d.ReturnValue
                                    Case -1
                                        asoResult("ErrorString") = "Invalid login information"
                                        u.logDebug("Invalid login information - 005")
                                        asoResult("ErrorCode") = 3
                                    Case -2
                                        asoResult("ErrorString") = "Missing LDAP attributes: " & rr("LDAPFirstNameAttr") & " or " & rr("LDAPLastNameAttr")
                                        asoResult("ErrorCode") = 3
                                    Case -3
                                        asoResult("ErrorString") = "Missing default SSO Security Group"
                                        asoResult("ErrorCode") = 3
                                End Select
                            End If
                        End If

                        ' This returns before the UserKey assignment below, so after provisioning
                        ' UserKey stays the one taken from the provisioned row.
                        Return asoResult
                    Else
                        asoResult("ErrorString") = "Invalid login information"
                        u.logDebug("Invalid login information - Invalid User ID")
                        asoResult("ErrorCode") = 3
                    End If
                Case -3
                    asoResult("ErrorString") = "Invalid login information"
                    u.logDebug("Invalid login information - 006 Invalid Password")
                    asoResult("ErrorCode") = 3
                Case -4
                    asoResult("ErrorString") = "Your User ID is no longer active"
                    asoResult("ErrorCode") = 5
                Case -5
                    asoResult("ErrorString") = "Your Company is no longer active"
                    asoResult("ErrorCode") = 6
                Case -6
                    asoResult("ErrorString") = "Your Company has been locked"
                    asoResult("ErrorCode") = 7
                Case -7
                    asoResult("ErrorString") = "You have been locked. Contact your System Administrator"
                    asoResult("ErrorCode") = 8
                ' This case covers -9 and -8. The company's password rules are fetched so the
                ' client can show them when asking for a new password.
                Case -9 To -8
                    d.RemoveParameters(False)
                    d.AddParameter("@UserID", userID, 0, 0)
                    Dim rd2 As DataRow = d.ExecuteDataRow("sptUserGetByID")
                    asoResult("PasswordRequirements") = getCompanyPwdOptions(u.OverrideNull(rd2("OwnerCompanyKey"), u.OverrideNull(rd2("CompanyKey"), 0)))
                    asoResult("ErrorString") = "Your password has expired - Please enter a new password."
                    asoResult("ErrorCode") = 9
            End Select
        End If

        ' Every path that reaches here sets UserKey to the return value of the most recent
        ' procedure call. That is the non-negative value from a successful login, a negative
        ' refusal code, or, after -9 or -8, the value from sptUserGetByID.
        asoResult("UserKey") = d.ReturnValue

        ' This runs whatever the outcome above. With LDAP on and a prefix found, the SSO user is
        ' refreshed from the directory object, and the result of updateSSOUser is not used.
        ssoURLPrefix = getSSOURLPrefix(url)
        If bolLDAP And u.OverrideBlank(ssoURLPrefix).Length > 0 Then
            u.logDebug("[LDAP/SSO] SSO User Update")
            u.logDebug("[LDAP/SSO] @SSOURLPrefix '" & ssoURLPrefix & "'")
            d.RemoveParameters(False)
            d.AddParameter("@SSOURLPrefix", ssoURLPrefix, 0, 0)
            Dim ssoRow As DataRow = d.ExecuteDataRow("sptPreferenceSSOSettings")
            If d.ReturnValue > 0 Then updateSSOUser(userID, ssoRow, objLDAP)
        End If

        Return asoResult
    End Function

#End Region

#End Region

End Class
