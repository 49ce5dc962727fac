' Manages a user's Google Calendar OAuth tokens through the IPWorks Oauth component and stored
' procedures. authorizeUser builds the consent URL and a state string; when the user returns,
' processGoogleAuthResponse trades the code for tokens, and saveToken stores them and reloads them
' through loadToken. Constructing with a userKey loads the stored tokens at once, and when they
' are missing or expired and a refresh token exists, getNewToken refreshes and saves them. Client
' credentials come from app settings first, then from per-company preferences. Component errors
' and caught exceptions collect in a list read through errors, hasErrors and errorList.
Imports GALTEVIO.Framework.Converters
Imports com.TheSilentGroup.Fluorine
Imports nsoftware.IPWorksSSL
Imports System.Data.SqlClient

Namespace Sync
    Public Class GoogleCalendarToken : Inherits RemoteObjectHandler
        Private s As New DBSession
        Public GOOGLE_CLIENT_ID As String = ""
        Public GOOGLE_CLIENT_SECRET As String = ""
        ''' <summary>
        ''' Neither Oauth instance below reads this field; both take their return URL from
        ''' getReturnURL.
        ''' </summary>
        Public GOOGLE_REDIRECT_URI As String = "urn:ietf:wg:oauth:2.0:oob"
        Public Const nSoftware_RUNTIME_LICENSE As String = "YOUR_IPWORKS_RUNTIME_LICENSE"

        ''' <summary>
        ''' A userKey parameter overrides the caller's own, and credentials are loaded for that
        ''' user's company. Any exception is logged and the response is still returned.
        ''' </summary>
        Public Function authorizeUser(request As ASObject) As ASObject
            Try
                If Not initRequest(request, True) Then Return setResponse()
                Dim lookupUserKey As Long = u.OverrideBlank(parms("userKey"), userKey)
                s.LoadUser(lookupUserKey)
                GetGoogleCalendarOAuthAPICredentials(s.CompanyKey)

                Dim o As New Oauth
                With o
                    .RuntimeLicense = nSoftware_RUNTIME_LICENSE
                    .ClientProfile = OauthClientProfiles.cpWeb
                    .ClientId = GOOGLE_CLIENT_ID
                    .ClientSecret = GOOGLE_CLIENT_SECRET
                    .ServerAuthURL = "https://accounts.google.com/o/oauth2/auth"
                    .ServerTokenURL = "https://accounts.google.com/o/oauth2/token"
                    .ReturnURL = getReturnURL()
                    .AddParam("access_type", "offline")
                    .AddParam("approval_promt", "auto")
                    .AuthorizationScope = "https://www.googleapis.com/auth/calendar"

                    ' processGoogleAuthResponse expects the plain "userKey|companyKey" form and
                    ' takes the first part as the user, e.g. "42|7" gives user 42.
                    response("authState") = "state=" & u.Encrypt(lookupUserKey & "|" & companyKey, True)
                    'this url should be the last thing that is set before getting the URL
                    response("authURL") = .GetAuthorizationURL()
                End With
                Return setResponse()
            Catch ex As Exception
                writeToLog("***ERROR EXCEPTION (authorizeUser): " & ex.Message)
                Return setResponse()
            End Try
        End Function
        ''' <summary>
        ''' The same callback address is set on both the authorization request and the later code
        ''' exchange, as OAuth requires the redirect URI to match.
        ''' </summary>
        Private Function getReturnURL() As String
            Dim u As New Utilities
            Return u.AppUrl() & "/services/GoogleCalendarAuth.aspx"
        End Function

        ''' <summary>
        ''' Nothing shown ever clears this list, so any earlier error, including one raised by the
        ''' component's OnError event, stops getNewToken from saving.
        ''' </summary>
        Private _errors As New ArrayList
        Public ReadOnly Property errors As Array
            Get
                Return _errors.ToArray
            End Get
        End Property
        Public ReadOnly Property hasErrors As Boolean
            Get
                Return _errors.Count > 0
            End Get
        End Property

        Private Sub appendError(msg As String)
            _errors.Add(msg)
        End Sub
        Public Function errorList(Optional asHTML As Boolean = False) As String
            Return Join(_errors.ToArray, IIf(asHTML, "<br>", vbCrLf))
        End Function

        ''' <summary>
        ''' Built lazily on first read, using the current userKey to pick the company credentials,
        ''' so userKey must be set before the first access; processGoogleAuthResponse sets it from
        ''' the state first.
        ''' </summary>
        Private WithEvents _oAuth As Oauth
        Public ReadOnly Property oAuth As Oauth
            Get
                If _oAuth Is Nothing Then
                    _oAuth = New Oauth
                    s.LoadUser(userKey)

                    GetGoogleCalendarOAuthAPICredentials(s.CompanyKey)
                    With _oAuth
                        .RuntimeLicense = nSoftware_RUNTIME_LICENSE
                        .ClientProfile = OauthClientProfiles.cpWeb
                        .ClientId = GOOGLE_CLIENT_ID
                        .ClientSecret = GOOGLE_CLIENT_SECRET
                        .ServerAuthURL = "https://accounts.google.com/o/oauth2/auth"
                        .ServerTokenURL = "https://accounts.google.com/o/oauth2/token"
                        .ReturnURL = getReturnURL()
                        .AuthorizationScope = "https://www.googleapis.com/auth/calendar"

                    End With
                End If
                Return _oAuth

            End Get
        End Property

        ''' <summary>
        ''' A non-empty client ID app setting takes precedence, and the secret is replaced only if
        ''' its own setting is non-empty. Otherwise the company preference row is used, with fixed
        ''' literal values when the row has no client ID; if no row comes back, the fields keep
        ''' their current values.
        ''' </summary>
        Private Sub GetGoogleCalendarOAuthAPICredentials(companyKey As Long)
            If u.GetAppSetting("GoogleCalendarOAuthClientID").ToLower.Length > 0 Then
                GOOGLE_CLIENT_ID = u.GetAppSetting("GoogleCalendarOAuthClientID").ToString
                If u.GetAppSetting("GoogleCalendarOAuthClientSecret").ToLower.Length > 0 Then
                    GOOGLE_CLIENT_SECRET = u.GetAppSetting("GoogleCalendarOAuthClientSecret").ToString
                End If
            Else

                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                Dim row As DataRow = d.ExecuteDataRow("sptPreferenceGetGoogleAPISettings")
                If d.Populated Then
                    If u.OverrideNull(row("GoogleCalendarOAuthClientID")).Length > 0 Then
                        GOOGLE_CLIENT_ID = row("GoogleCalendarOAuthClientID")
                        GOOGLE_CLIENT_SECRET = row("GoogleCalendarOAuthClientSecret")
                    Else
                        GOOGLE_CLIENT_ID = "YOUR_GOOGLE_CLIENT_ID"
                        GOOGLE_CLIENT_SECRET = "YOUR_GOOGLE_CLIENT_SECRET"
                    End If
                End If
            End If
        End Sub

        Public Sub New()
        End Sub
        ''' <summary>
        ''' Loads the stored tokens immediately, which may trigger a refresh.
        ''' </summary>
        Public Sub New(userKey As Long)
            Me.userKey = userKey
            loadToken()
        End Sub

        'Token Functions
        Private _authToken As String = "" '1000
        Private _refreshToken As String = "" '1000
        Private _authTokenExpires As Date
        Private _refreshTokenExpires As Date
        Public ReadOnly Property authToken
            Get
                Return _authToken
            End Get
        End Property
        Public ReadOnly Property refreshToken As String
            Get
                Return _refreshToken
            End Get
        End Property
        Public ReadOnly Property authTokenExpires As Date
            Get
                Return _authTokenExpires
            End Get
        End Property
        Public ReadOnly Property refreshTokenExpires As Date
            Get
                Return _refreshTokenExpires
            End Get
        End Property
        Public Function toASObject() As ASObject
            Dim aso As New ASObject
            aso("AuthToken") = _authToken
            aso("AuthTokenExpires") = _authTokenExpires
            aso("RefreshToken") = _refreshToken
            aso("RefreshTokenExpires") = _refreshTokenExpires

            Return aso
        End Function
        ''' <summary>
        ''' Checks only that a token is present, not whether it has expired.
        ''' </summary>
        Public ReadOnly Property isAuthenticated As Boolean
            Get
                Return _authToken.Length > 0
            End Get
        End Property

        ''' <summary>
        ''' Only IPWorksSSLException is caught; other exceptions propagate. If the state has no "|",
        ''' no exchange takes place, and saveToken decides using whatever tokens are already held.
        ''' </summary>
        Public Function processGoogleAuthResponse(code As String, state As String) As Boolean

            Try
                Dim s() As String = state.Split("|"c)
                Dim authTokenExpireSeconds As Long

                If s.Length >= 2 Then
                    Me.userKey = u.OverrideBlank(s(0), 0)
                    With oAuth
                        .ReturnURL = getReturnURL()
                        .AuthorizationCode = code

                        _authToken = .GetAuthorization()
                        _refreshToken = .RefreshToken

                        Dim ser As New WJsonSerializer
                        ' expires_in is read from the token response's JSON body and stays 0 if
                        ' absent.
                        Dim tokenData As ASObject = ser.DeserializeObject(.TransferredData)
                        If tokenData IsNot Nothing Then
                            authTokenExpireSeconds = u.OverrideBlank(tokenData("expires_in"), 0)
                        End If
                    End With
                End If
                Return saveToken(authTokenExpireSeconds)
            Catch ex As IPWorksSSLException
                appendError("Error: " & ex.Message)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Writes only when both tokens are present. It then reloads with fromRefresh True, so the
        ''' reload cannot start another refresh, and reports True only if the reloaded tokens are
        ''' both non-empty.
        ''' </summary>
        Private Function saveToken(authTokenExpireSeconds As Long) As Boolean
            'save token to database
            If _authToken.Length > 0 And _refreshToken.Length > 0 Then
                d.RemoveParameters()
                d.AddParameter("@GoogleEntity", SqlDbType.VarChar, 10, "Calendar")
                d.AddParameter("@UserKey", SqlDbType.Int, userKey)
                d.AddParameter("@GoogleAuthToken", SqlDbType.VarChar, 1000, authToken)
                d.AddParameter("@GoogleAuthTokenExpireSeconds", authTokenExpireSeconds)
                d.AddParameter("@GoogleRefreshToken", SqlDbType.VarChar, 1000, refreshToken)
                d.ExecNonQuery("sptUserPreferenceUpdateGoogleAuth")
                loadToken(True)
                If _authToken.Length > 0 And _refreshToken.Length > 0 Then
                    Return True
                End If
            End If
            Return False
        End Function

        ''' <summary>
        ''' If no row comes back, serverDate stays at Date's default and the held tokens are kept.
        ''' Example: ServerDate 10:05 with AuthTokenExpires 10:00 counts as expired, so a refresh is
        ''' attempted when a refresh token exists.
        ''' </summary>
        Private Sub loadToken(Optional fromRefresh As Boolean = False)
            d.RemoveParameters()
            d.AddParameter("@UserKey", userKey)
            Dim row As DataRow = d.ExecuteDataRow("sptUserPreferenceGetGoogleAuth")
            Dim serverDate As Date

            If row IsNot Nothing Then
                _authToken = u.OverrideBlank(row("GoogleCalendarAuthToken"))
                If IsDate(row("GooglecalendarAuthTokenExpires")) Then _authTokenExpires = CType(row("GoogleCalendarAuthTokenExpires"), Date)
                _refreshToken = u.OverrideBlank(row("GoogleCalendarRefreshToken"))
                If IsDate(row("GoogleCalendarRefreshTokenExpires")) Then _refreshTokenExpires = CType(row("GoogleCalendarRefreshTokenExpires"), Date)

                ' Expiry is judged against the database's clock, not the web server's.
                serverDate = row("ServerDate")
            End If
            If _authToken.Length = 0 Or serverDate > _authTokenExpires Or serverDate > _refreshTokenExpires Then
                'authtoken has expired, try to get a new token
                If _refreshToken.Length > 0 Then
                    If Not fromRefresh Then getNewToken()
                End If
            End If
        End Sub

#Region "Token"
        ''' <summary>
        ''' Setting RefreshToken on the component makes GetAuthorization perform a refresh. On
        ''' failure the error is recorded and nothing is saved or reloaded.
        ''' </summary>
        Public Sub getNewToken()
            Dim authTokenExpireSeconds As Long
            With oAuth
                Try
                    .RefreshToken = _refreshToken
                    _authToken = .GetAuthorization()
                    _refreshToken = oAuth.RefreshToken

                    Dim ser As New WJsonSerializer
                    Dim tokenData As ASObject = ser.DeserializeObject(.TransferredData)
                    If tokenData IsNot Nothing Then
                        authTokenExpireSeconds = u.OverrideBlank(tokenData("expires_in"), 0)
                    End If

                Catch ex As Exception
                    appendError("Error refreshing token: " & ex.Message)
                End Try

            End With

            If Not Me.hasErrors Then
                saveToken(authTokenExpireSeconds)
                loadToken(True)
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Clears the stored Calendar tokens for the given user, or for the caller when no userKey
        ''' parameter is sent, together with that user's company key.
        ''' </summary>
        Public Function clearAuthorization(request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return setResponse()

            Dim lookupUserKey As Long = u.OverrideBlank(parms("userKey"), userKey)
            s.LoadUser(lookupUserKey)
            d.RemoveParameters()
            d.AddParameter("@GoogleEntity", "Calendar")
            d.AddParameter("@UserKey", lookupUserKey)
            d.AddParameter("@CompanyKey", s.CompanyKey)
            d.ExecNonQuery("sptUserPreferenceClearGoogleAuth")
            Return setResponse()
        End Function

        ''' <summary>
        ''' Feeds component errors into the same list, so they also block saving in getNewToken.
        ''' </summary>
        Private Sub _oAuth_OnError(sender As Object, e As OauthErrorEventArgs) Handles _oAuth.OnError
            appendError("Error:" & e.Description)
        End Sub

        ''' <summary>
        ''' Logs only when the marker file LogGoogleOAuthMessages.txt exists in the application
        ''' base. Timestamped lines are appended to log\GoogleCalDAVOAuth.wjlog under a shared lock,
        ''' so concurrent writers do not interleave.
        ''' </summary>
        Public Sub writeToLog(messageString As String)
            If u.FileExists(System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "LogGoogleOAuthMessages.txt") Then
                Dim d As String = Now.ToString
                SyncLock GoogleToken.logLock
                    Using s As New System.IO.StreamWriter(System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "log\GoogleCalDAVOAuth.wjlog", True)
                        s.WriteLine(d & ": " & messageString)
                    End Using
                End SyncLock
            End If
        End Sub

    End Class

End Namespace
