' Keeps a company's Google OAuth access and refresh tokens for SMTP mail, stored and read through
' the company preference procedures. Building it with a company key loads the stored tokens and,
' when the access token is blank or expired by the database clock, refreshes it through the
' IPWorksSSL Oauth component and saves the result. processGoogleAuthResponse handles Google's
' redirect by exchanging the code for tokens and saving them. Each save reloads the tokens with
' fromRefresh set, so that reload never starts another refresh. Messages from exceptions and from
' the component's OnError event build up in a list that errorList returns.
Namespace Sync

    ''' <summary>
    ''' The company's Google OAuth token for sending mail over SMTP (scope https://mail.google.com/),
    ''' kept with the company preferences as GoogleEmailToken keeps the one for reading mail.
    ''' </summary>
    Public Class GoogleSMTPToken

        Private u As New Utilities
        Private d As New DAL

        Public GOOGLE_CLIENT_ID As String = ""
        Public GOOGLE_CLIENT_SECRET As String = ""

        '*** nSoftware license for Oauth API
        Public Const nSoftware_RUNTIME_LICENSE As String = "YOUR_NSOFTWARE_RUNTIME_LICENSE"

        ''' <summary>
        ''' getNewToken saves only while this list is empty, so an error raised anywhere earlier in
        ''' this instance also stops that save.
        ''' </summary>
        Private _errors As New ArrayList
        Private companyKey As Long
        Private _authToken As String = ""
        Private _refreshToken As String = ""
        ''' <summary>
        ''' These dates stay at Date's default when the stored value is not a date, so loadToken
        ''' then counts the token as expired.
        ''' </summary>
        Private _authTokenExpires As Date
        Private _refreshTokenExpires As Date

        Public Sub New()
        End Sub

        Public Sub New(companyKey As Long)
            Me.companyKey = companyKey
            loadToken(False)
        End Sub

        Public ReadOnly Property authToken() As String
            Get
                Return _authToken
            End Get
        End Property

        Public Function errorList(Optional asHTML As Boolean = False) As String
            ' Lines are joined with "<br>" for HTML and with CRLF otherwise; the result is an
            ' empty string when there are no errors.
            Return Join(_errors.ToArray, IIf(asHTML, "<br>", vbCrLf))
        End Function

        Private Sub appendError(msg As String)
            _errors.Add(msg)
        End Sub

        Private Function getReturnURL() As String
            Return u.AppUrl() & "/services/GoogleSMTPAuth.aspx"
        End Function

        Private WithEvents _oAuth As nsoftware.IPWorksSSL.Oauth
        Private ReadOnly Property oAuth As nsoftware.IPWorksSSL.Oauth
            Get
                ' The component is built once, on first use, and its credentials come from the
                ' companyKey held at that moment. This is why processGoogleAuthResponse sets
                ' companyKey before it touches oAuth.
                If _oAuth Is Nothing Then
                    _oAuth = New nsoftware.IPWorksSSL.Oauth
                    GetGoogleSMTPOAuthAPICredentials(companyKey)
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

        Private Sub GetGoogleSMTPOAuthAPICredentials(companyKey As Long)
            ' The credentials come from the first source that has them: a client ID in the app
            ' settings, then a non-empty GoogleSMTPOAuthClientID in the company's preference row,
            ' then the built-in default.
            If u.GetAppSetting("GoogleSMTPOAuthClientID").Length > 0 Then
                GOOGLE_CLIENT_ID = u.GetAppSetting("GoogleSMTPOAuthClientID")
                GOOGLE_CLIENT_SECRET = u.GetAppSetting("GoogleSMTPOAuthClientSecret")
                Return
            End If
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            Dim dr As DataRow = d.ExecuteDataRow("sptPreferenceGetGoogleAPISettings")
            If dr IsNot Nothing AndAlso dr.Table.Columns.Contains("GoogleSMTPOAuthClientID") AndAlso u.OverrideNull(dr("GoogleSMTPOAuthClientID"), "") > "" Then
                GOOGLE_CLIENT_ID = u.OverrideNull(dr("GoogleSMTPOAuthClientID"), "")
                GOOGLE_CLIENT_SECRET = u.OverrideNull(dr("GoogleSMTPOAuthClientSecret"), "")
            Else  '*** default API be used
                GOOGLE_CLIENT_ID = "YOUR_GOOGLE_CLIENT_ID.apps.googleusercontent.com"
                GOOGLE_CLIENT_SECRET = "YOUR_GOOGLE_CLIENT_SECRET"
            End If
        End Sub

        '*** Google sends the user back here with the code; state is "userKey|companyKey"
        Public Function processGoogleAuthResponse(code As String, state As String) As Boolean
            Try
                Dim authTokenExpireSeconds As Long
                ' For example, state "12|34" gives parts(1) = "34", so companyKey becomes 34; the
                ' user key is not used. With fewer than two parts no code is exchanged, and
                ' saveToken then returns False unless tokens are already held.
                Dim parts() As String = state.Split("|")
                If parts.Length >= 2 Then
                    companyKey = u.OverrideBlank(parts(1), 0, "")
                    With Me.oAuth
                        .AuthorizationCode = code
                        _authToken = .GetAuthorization()
                        _refreshToken = .RefreshToken
                        authTokenExpireSeconds = expiresIn(.TransferredData)
                    End With
                End If
                Return saveToken(authTokenExpireSeconds)
            Catch ex As nsoftware.IPWorksSSL.IPWorksSSLException
                appendError("Error: " & ex.Message)
                Return False
            End Try
        End Function

        Private Function expiresIn(transferredData As String) As Long
            ' Reads expires_in from the JSON the token endpoint returned. The result is 0 when the
            ' JSON cannot be read or the field is blank.
            Dim obj As ASObject = New GALTEVIO.Framework.Converters.WJsonSerializer().DeserializeObject(transferredData)
            If obj Is Nothing Then Return 0
            Return u.OverrideBlank(obj("expires_in"), 0, "")
        End Function

        Private Function saveToken(authTokenExpireSeconds As Long) As Boolean
            ' Both tokens must be present before anything is stored. The return value checks the
            ' tokens as loadToken reloaded them, not the ones just sent.
            If _authToken.Length > 0 And _refreshToken.Length > 0 Then
                d.RemoveParameters(False)
                d.AddParameter("@GoogleEntity", SqlDbType.VarChar, 10, "SMTP", 0, 0)
                d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                d.AddParameter("@GoogleAuthToken", SqlDbType.VarChar, 1000, _authToken, 0, 0)
                d.AddParameter("@GoogleAuthTokenExpireSeconds", authTokenExpireSeconds, 0, 0)
                d.AddParameter("@GoogleRefreshToken", SqlDbType.VarChar, 1000, _refreshToken, 0, 0)
                d.ExecNonQuery("sptPreferenceUpdateGoogleAuth")
                loadToken(True)
                Return _authToken.Length > 0 And _refreshToken.Length > 0
            End If
            Return False
        End Function

        '*** loads the stored token and, when it has run out, gets a new one with the refresh token
        Private Sub loadToken(fromRefresh As Boolean)
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            Dim dr As DataRow = d.ExecuteDataRow("sptPreferenceGetGoogleAuth")
            ' ServerDate comes from the same row, so expiry is judged by the database clock rather
            ' than the web server's clock.
            Dim serverDate As Date = Nothing
            If dr IsNot Nothing Then
                _authToken = u.OverrideBlank(dr("GoogleSMTPAuthToken"))
                If IsDate(dr("GoogleSMTPAuthTokenExpires")) Then _authTokenExpires = dr("GoogleSMTPAuthTokenExpires")
                _refreshToken = u.OverrideBlank(dr("GoogleSMTPRefreshToken"))
                If IsDate(dr("GoogleSMTPRefreshTokenExpires")) Then _refreshTokenExpires = dr("GoogleSMTPRefreshTokenExpires")
                serverDate = CDate(dr("ServerDate"))
            End If
            ' A refresh needs a refresh token and happens when the access token is blank or either
            ' expiry has passed. For example, an access token that expires at 10:00, checked at a
            ' server time of 10:05, is refreshed. A reload right after a save passes fromRefresh
            ' and skips this.
            If (_authToken.Length = 0 Or serverDate > _authTokenExpires Or serverDate > _refreshTokenExpires) And _refreshToken.Length > 0 And Not fromRefresh Then
                getNewToken()
            End If
        End Sub

        Private Sub getNewToken()
            Dim authTokenExpireSeconds As Long
            Try
                With Me.oAuth
                    ' With the refresh token set, GetAuthorization works from it rather than from
                    ' an authorization code. The token is read back afterwards and is the one
                    ' saved.
                    .RefreshToken = _refreshToken
                    _authToken = .GetAuthorization()
                    _refreshToken = .RefreshToken
                    authTokenExpireSeconds = expiresIn(.TransferredData)
                End With
            Catch ex As Exception
                appendError("Error refreshing token: " & ex.Message)
            End Try
            ' A refresh that raised any error leaves the stored row unchanged.
            If _errors.Count = 0 Then saveToken(authTokenExpireSeconds)
        End Sub

        ''' <summary>
        ''' Errors the component reports through this event also block the save in getNewToken.
        ''' </summary>
        Private Sub _oAuth_OnError(ByVal sender As System.Object, ByVal e As nsoftware.IPWorksSSL.OauthErrorEventArgs) Handles _oAuth.OnError
            appendError("Error:" & e.Description)
        End Sub

        Public Sub writeToLog(messageString As String)
            ' Logging is on only while the marker file exists in the application folder; each
            ' message is appended with a timestamp.
            If u.FileExists(AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "LogGoogleOAuthMessages.txt") Then
                Using sw As New StreamWriter(AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "log\GoogleSMTPOAuth.wjlog", True)
                    sw.WriteLine(Now.ToString() & ": " & messageString)
                End Using
            End If
        End Sub

    End Class

End Namespace
