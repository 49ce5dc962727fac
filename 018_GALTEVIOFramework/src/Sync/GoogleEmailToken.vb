' Runs a company-wide Google OAuth grant for mail access through the IPWorks SSL Oauth component,
' and stores the resulting tokens with the sptPreference stored procedures. Remote calls start
' consent (authorizeUser), report whether a token is stored (checkGoogleEmailAuth), or drop the
' grant (removeAuthGoogleEmail, clearAuthorization). After consent, processGoogleAuthResponse
' trades the code for tokens through the lazily built oAuth property, and saveToken writes them
' and reads them back. Building an instance with a company key loads the stored tokens at once
' and, if they have expired, refreshes them through getNewToken. Failures collect in _errors,
' including those raised by the component's OnError event.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports System.IO
Imports System.IO.Path
Imports System.Net
Imports System.Net.Mail
Imports Google.GData.Client

Namespace Sync

Public Class GoogleEmailToken
    Inherits RemoteObjectHandler

    Private s As New DBSession

    ''' <summary>
    ''' Filled by GetGoogleEmailOAuthAPICredentials, which must run before either place that
    ''' configures the component.
    ''' </summary>
    Public GOOGLE_CLIENT_ID As String = ""
    Public GOOGLE_CLIENT_SECRET As String = ""
    Public GOOGLE_REDIRECT_URI As String = "urn:ietf:wg:oauth:2.0:oob"


    '*** nSoftware license for Oauth API
    Public Const nSoftware_RUNTIME_LICENSE As String = "YOUR_NSOFTWARE_RUNTIME_LICENSE"


    Private _errors As New ArrayList

    ''' <summary>
    ''' Chooses whose credentials and tokens are read and written; set by the constructor or from
    ''' the callback state in processGoogleAuthResponse.
    ''' </summary>
    Private companyKey As Long


    Public Sub New()
    End Sub

    ''' <summary>
    ''' Loads the stored tokens at once, which can make a network refresh call through getNewToken
    ''' when they have expired.
    ''' </summary>
    Public Sub New(companyKey As Long)
        Me.companyKey = companyKey
        loadToken(False)
    End Sub


    ''' <summary>
    '''    Used by Remote Object to process requests
    ''' </summary>
    ''' <param name="request"></param>
    ''' <returns></returns>
    Public Function authorizeUser(request As ASObject) As ASObject
        Try
            '*** We do not need to validate the user at this point becaus the token there organization not user
            If Not initRequest(request, True, False) Then Return setResponse()
            ' Takes the user key from the request parameters and falls back to the session's own
            ' user.
            Dim userKey As Long = u.OverrideBlank(parms("userKey"), Me.userKey, "")
            s.LoadUser(userKey, False)
            '*** get google api credentisl
            GetGoogleEmailOAuthAPICredentials(s.CompanyKey)
            If GOOGLE_CLIENT_ID.Length <= 0 Then
                response("errors") = "Google OAuth is not setup. Please contact support."
                Return setResponse()
            End If
            '*** initialize api
            Dim oAuth As New nsoftware.IPWorksSSL.Oauth
            With oAuth

                .RuntimeLicense = nSoftware_RUNTIME_LICENSE

                .ClientProfile = nsoftware.IPWorksSSL.OauthClientProfiles.cfWebServer
                .ClientId = GOOGLE_CLIENT_ID
                .ClientSecret = GOOGLE_CLIENT_SECRET
                .ServerAuthURL = "https://accounts.google.com/o/oauth2/v2/auth"
                .ServerTokenURL = "https://oauth2.googleapis.com/token"
                ' Google requires the same redirect URI in the authorize request and in the later
                ' code exchange, and both come from getReturnURL.
                .ReturnURL = getReturnURL()

                '*** Allow immediate refresh
                .AddParam("access_type", "offline")
                .AddParam("approval_promt", "auto")

                '*** preserve current org
                .AddParam("state", u.Encrypt(userKey & "|" & s.CompanyKey, True, False, False))

                .AuthorizationScope = "https://mail.google.com/"

                ' Only the URL is returned; the client opens it, and Google later sends the code
                ' to the return URL.
                response("authURL") = .GetAuthorizationURL

            End With

            Return setResponse()

        Catch ex As Exception
            ' The exception is logged only, and the response still goes back through setResponse.
            writeToLog("***ERROR EXCEPTION (authorizeUser): " & ex.Message)
            Return setResponse()
        Finally
        End Try

    End Function


    Public Function checkGoogleEmailAuth(request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return setResponse()

        s.LoadUser(userKey, False)

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
        Dim dr As DataRow = d.ExecuteDataRow("sptPreferenceGetGoogleAuth")

        ' Gives the caller only a flag that a token is stored, never the token or its expiry.
        data.Add("GoogleEmailAuthToken", u.OverrideBlank(u.getASObjectFromDataRow(dr, False)("GoogleEmailAuthToken")).Length > 0)

        '*** WE DO NOT want to return other stuff to save it from being used in sidebar
        Return setResponse()
    End Function

    Public Function removeAuthGoogleEmail(request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return setResponse()

        s.LoadUser(userKey, False)

        d.RemoveParameters(False)
        ' Passes the entity "EmailRemove", where saveToken passes "Email" together with new token
        ' values.
        d.AddParameter("@GoogleEntity", SqlDbType.VarChar, 20, "EmailRemove", 0, 0)
        d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
        d.ExecNonQuery("sptPreferenceUpdateGoogleAuth")

        Return setResponse()
    End Function

    Private Function getReturnURL() As String
        Dim u As New Utilities
        Return u.AppUrl() & "/services/GoogleEmailAuth.aspx"
    End Function


    Public ReadOnly Property errors As Array
        Get
            Return _errors.ToArray
        End Get
    End Property

    Public ReadOnly Property hasErrors As Boolean
        Get
            Return (_errors.Count > 0)
        End Get
    End Property

    Private Sub appendError(msg As String)
        _errors.Add(msg)
    End Sub

    Public Function errorList(Optional asHTML As Boolean = False) As String
        ' Joins messages with <br> for HTML display or with CRLF otherwise; with no errors the
        ' result is an empty string.
        Return Join(_errors.ToArray, IIf(asHTML, "<br>", vbCrLf))
    End Function


    ''' <summary>
    ''' Declared WithEvents so _oAuth_OnError can record the component's errors in _errors.
    ''' </summary>
    Private WithEvents _oAuth As nsoftware.IPWorksSSL.Oauth
    Public ReadOnly Property oAuth As nsoftware.IPWorksSSL.Oauth
        Get
            ' Built once per instance, so credentials come from whatever companyKey holds on first
            ' access, and a later change to companyKey does not reload them.
            If _oAuth Is Nothing Then
                _oAuth = New nsoftware.IPWorksSSL.Oauth
                '*** get google api credentisl
                GetGoogleEmailOAuthAPICredentials(companyKey)

                With _oAuth
                    .RuntimeLicense = nSoftware_RUNTIME_LICENSE
                    .ClientProfile = nsoftware.IPWorksSSL.OauthClientProfiles.cfWebServer
                    .ClientId = GOOGLE_CLIENT_ID
                    .ClientSecret = GOOGLE_CLIENT_SECRET
                    .ServerAuthURL = "https://accounts.google.com/o/oauth2/v2/auth"
                    .ServerTokenURL = "https://oauth2.googleapis.com/token"
                    .ReturnURL = getReturnURL()

                    .AuthorizationScope = "https://mail.google.com/"
                End With
            End If
            Return _oAuth
        End Get
    End Property

    '************************
    Private Sub GetGoogleEmailOAuthAPICredentials(companyKey As Long)
        '*** moved here from web.config
        If u.GetAppSetting("GoogleEmailOAuthClientID").ToLower.Length > 0 Then
            GOOGLE_CLIENT_ID = u.GetAppSetting("GoogleEmailOAuthClientID").ToString
            If u.GetAppSetting("GoogleEmailOAuthClientSecret").ToLower.Length > 0 Then
                GOOGLE_CLIENT_SECRET = u.GetAppSetting("GoogleEmailOAuthClientSecret").ToString
            End If
        Else
            '*** may be overriden by system preference
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            Dim dr As DataRow = d.ExecuteDataRow("sptPreferenceGetGoogleAPISettings")
            If dr IsNot Nothing Then
                If u.OverrideNull(dr("GoogleEmailOAuthClientID"), "") > "" Then
                    GOOGLE_CLIENT_ID = u.OverrideNull(dr("GoogleEmailOAuthClientID"), "")
                    GOOGLE_CLIENT_SECRET = u.OverrideNull(dr("GoogleEmailOAuthClientSecret"), "")
                Else  '*** default API be used
                    GOOGLE_CLIENT_ID = "YOUR_GOOGLE_CLIENT_ID.apps.googleusercontent.com"
                    GOOGLE_CLIENT_SECRET = "YOUR_GOOGLE_CLIENT_SECRET"
                End If
            Else  '*** default API be used
                GOOGLE_CLIENT_ID = "YOUR_GOOGLE_CLIENT_ID.apps.googleusercontent.com"
                GOOGLE_CLIENT_SECRET = "YOUR_GOOGLE_CLIENT_SECRET"
            End If
        End If

    End Sub


    Private _authToken As String = ""
    Private _refreshToken As String = ""
    Private _authTokenExpires As Date
    Private _refreshTokenExpires As Date

    Public ReadOnly Property authToken()
        Get
            Return _authToken
        End Get
    End Property

    Public ReadOnly Property refreshToken() As String
        Get
            Return _refreshToken
        End Get
    End Property

    Public ReadOnly Property authTokenExpires() As Date
        Get
            Return _authTokenExpires
        End Get
    End Property

    Public ReadOnly Property refreshTokenExpires() As Date
        Get
            Return _refreshTokenExpires
        End Get
    End Property

    Public Function toASObject() As ASObject
        Dim o As New ASObject
        o("AuthToken") = _authToken
        o("AuthTokenExpires") = _authTokenExpires
        o("RefreshToken") = _refreshToken
        o("RefreshTokenExpires") = _refreshTokenExpires
        Return o
    End Function

    Public ReadOnly Property isAuthenticated() As Boolean
        Get
            Return (_authToken.Length > 0)
        End Get
    End Property

    '*** on first sent the google redirection to return here and we save a record of the token
    Public Function processGoogleAuthResponse(code As String, state As String) As Boolean

        Try
            Dim authTokenExpireSeconds As Long

            ' The state is read as plain text split on "|", so the caller must pass it in that
            ' form. With fewer than two parts no exchange happens, and the result rests only on
            ' any tokens this instance already holds.
            Dim parts() As String = state.Split("|")
            If parts.Length >= 2 Then
                ' Both keys are set before the first use of oAuth, so an instance made with the
                ' empty constructor reads credentials for the company in the state.
                userKey = u.OverrideBlank(parts(0), 0, "")
                companyKey = u.OverrideBlank(parts(1), 0, "")

                With Me.oAuth
                    '*** Populate the AuthorizationCode property so the class will attempt to 
                    .ServerAuthURL = "https://accounts.google.com/o/oauth2/v2/auth"
                    .ReturnURL = getReturnURL()
                    .AuthorizationCode = code
                    ' Setting AuthorizationCode makes GetAuthorization exchange the code at the
                    ' token URL rather than build a consent URL.
                    _authToken = .GetAuthorization()
                    _refreshToken = .RefreshToken

                    Dim js As New GALTEVIO.Framework.Converters.WJsonSerializer
                    ' TransferredData holds the raw token response, and its expires_in value
                    ' (seconds, for example 3599) is passed on to saveToken.
                    Dim obj As ASObject = js.DeserializeObject(.TransferredData)
                    If obj IsNot Nothing Then
                        authTokenExpireSeconds = u.OverrideBlank(obj("expires_in"), 0, "")
                    Else
                        '*** credentials missing
                    End If
                End With
            End If

            Return saveToken(authTokenExpireSeconds)

        Catch ex As nsoftware.IPWorksSSL.IPWorksSSLException
            appendError("Error: " & ex.Message)
            Return False
        End Try

    End Function

    '*** save or update the authorized token
    Private Function saveToken(authTokenExpireSeconds As Long) As Boolean

        ' Both tokens must be non-empty, so a response without a refresh token is never stored and
        ' the call returns False.
        If _authToken.Length > 0 And _refreshToken.Length > 0 Then
            '*** save it
            d.RemoveParameters(False)
            d.AddParameter("@GoogleEntity", SqlDbType.VarChar, 10, "Email", 0, 0)
            d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
            d.AddParameter("@GoogleAuthToken", SqlDbType.VarChar, 1000, authToken, 0, 0)
            d.AddParameter("@GoogleAuthTokenExpireSeconds", authTokenExpireSeconds, 0, 0)
            d.AddParameter("@GoogleRefreshToken", SqlDbType.VarChar, 1000, refreshToken, 0, 0)
            d.ExecNonQuery("sptPreferenceUpdateGoogleAuth")

            '*** token should have been successful
            '*** NOTE: includes the additiona token info
            loadToken(companyKey <> 0)

            ' Success is judged on the reloaded values, so a write that did not persist returns
            ' False.
            If _authToken.Length > 0 And _refreshToken.Length > 0 Then
                Return True
            End If
        End If

        Return False
    End Function

    '*** load google token information to be used on access request
    Private Sub loadToken(Optional fromRefresh As Boolean = False)
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        Dim dr As DataRow = d.ExecuteDataRow("sptPreferenceGetGoogleAuth")
        ' With no row, serverDate stays Date.MinValue, which is never later than an expiry, so
        ' only the empty-token test can ask for a refresh.
        Dim serverDate As Date = Nothing

        If dr IsNot Nothing Then
            _authToken = u.OverrideBlank(dr("GoogleEmailAuthToken"))
            If IsDate(dr("GoogleEmailAuthTokenExpires")) Then _authTokenExpires = dr("GoogleEmailAuthTokenExpires")
            _refreshToken = u.OverrideBlank(dr("GoogleEmailRefreshToken"))
            If IsDate(dr("GoogleEmailRefreshTokenExpires")) Then _refreshTokenExpires = dr("GoogleEmailRefreshTokenExpires")
            serverDate = CDate(dr("ServerDate"))
        End If

        '*** determine if it is all still valid
        If (_authToken.Length = 0 Or serverDate > _authTokenExpires Or serverDate > _refreshTokenExpires) Then
            '*** try to get a new token
            '*** NOTE: we are assuming that nobody depends on authTokenExpries but used the refresh time
            If _refreshToken.Length > 0 Then
                ' fromRefresh stops the recursion between getNewToken and loadToken.
                If Not fromRefresh Then
                    getNewToken()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Uses the stored refresh token to get a new access token, then saves it and reloads from the
    ''' database.
    ''' </summary>
    Public Sub getNewToken()
        Dim authTokenExpireSeconds As Long

        With Me.oAuth
            Try
                .RefreshToken = _refreshToken
                _authToken = .GetAuthorization()
                ' Whatever RefreshToken holds after the call is kept, and saveToken needs it to be
                ' non-empty before it writes anything.
                _refreshToken = oAuth.RefreshToken

                Dim js As New GALTEVIO.Framework.Converters.WJsonSerializer
                Dim obj As ASObject = js.DeserializeObject(.TransferredData)
                If obj IsNot Nothing Then
                    authTokenExpireSeconds = u.OverrideBlank(obj("expires_in"), 0, "")
                End If

            Catch ex As Exception
                ' The exception is kept in _errors rather than raised, so a caller has to check
                ' hasErrors.
                appendError("Error refreshing token: " & ex.Message)
            End Try

        End With

        ' Checks every error collected so far, so an earlier error on this instance also skips the
        ' save.
        If Not hasErrors Then
            saveToken(authTokenExpireSeconds)

            '*** now load all the information
            loadToken(True)
        End If

    End Sub


    '*** clear the google email authorization
    Public Function clearAuthorization(request As ASObject) As ASObject
        '*** delete records
        If Not initRequest(request, True, False) Then Return setResponse()


        Dim userKey As Long = u.OverrideBlank(parms("userKey"), Me.userKey, "")
        s.LoadUser(userKey, False)

        d.RemoveParameters(False)
        ' Sends only the entity and company key with "Email", unlike saveToken, which also sends
        ' the tokens.
        d.AddParameter("@GoogleEntity", "Email", 0, 0)
        d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
        d.ExecNonQuery("sptPreferenceUpdateGoogleAuth")

        Return setResponse()
    End Function

    ''' <summary>
    ''' Component errors are recorded here, and they affect the hasErrors check in getNewToken.
    ''' </summary>
    Private Sub _oAuth_OnError(ByVal sender As System.Object, ByVal e As nsoftware.IPWorksSSL.OauthErrorEventArgs) Handles _oAuth.OnError
        appendError("Error:" & e.Description)
    End Sub

    Public Sub writeToLog(messageString As String)
        ' Logging is switched on by LogGoogleOAuthMessages.txt in the application base. The
        ' entries go to log\GoogleEmailOAuth.wjlog and are appended.
        If u.FileExists(AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "LogGoogleOAuthMessages.txt") Then
            Dim timeNow As String = Now.ToString()
            '*** append message to log
            Using sw As New StreamWriter(AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "log\GoogleEmailOAuth.wjlog", True)
                sw.WriteLine(timeNow & ": " & messageString)
            End Using
        End If
    End Sub

End Class

End Namespace
