' Holds one user's Google OAuth access and refresh tokens. It loads them from the database through
' DAL stored procedures and renews them with the IPWorksSSL Oauth component. Building an instance
' with a user key loads the stored tokens. If the access token is empty or either expiry has
' passed by the server date, it swaps the refresh token for new ones. processGoogleAuthResponse
' handles the authorization redirect: it takes the user key from the state, exchanges the code,
' then saves and reloads. Errors are gathered in a list instead of being thrown, and log lines are
' written only when a marker file exists.
Imports System.Web
Imports com.TheSilentGroup.Fluorine

Namespace Sync

    Public Class GoogleToken

        Dim d As New DAL
        Dim u As New Utilities

        Private userKey As Int64

        Public Const nSoftware_RUNTIME_LICENSE As String = "YOUR_NSOFTWARE_RUNTIME_LICENSE"

        ''' <summary>
        ''' Filled by the catch blocks and by the component's OnError event. Nothing shown clears
        ''' it, so once hasErrors is true it stays true for the life of the instance.
        ''' </summary>
        Private _errors As New ArrayList

        Public ReadOnly Property errors() As Array
            Get
                Return _errors.ToArray()
            End Get
        End Property

        Public ReadOnly Property hasErrors() As Boolean
            Get
                Return _errors.Count > 0
            End Get
        End Property

        Private Sub appendError(ByVal msg As String)
            _errors.Add(msg)
        End Sub

        Public Function errorList(Optional ByVal asHTML As Boolean = False) As String
            ' Joins the messages with the chosen separator, so errors "a" and "b" become "a<br>b"
            ' when asHTML is true.
            Return Join(_errors.ToArray, IIf(asHTML, "<br>", ControlChars.NewLine))
        End Function

        Private WithEvents _oAuth As nsoftware.IPWorksSSL.Oauth
        ''' <summary>
        ''' Created and configured once per instance, on first access, for the web-server flow.
        ''' getNewToken and processGoogleAuthResponse share this one object, so its OnError events
        ''' always reach _oAuth_OnError.
        ''' </summary>
        Public ReadOnly Property oAuth() As nsoftware.IPWorksSSL.Oauth
            Get
                If _oAuth Is Nothing Then
                    _oAuth = New nsoftware.IPWorksSSL.Oauth
                    With _oAuth
                        .RuntimeLicense = nSoftware_RUNTIME_LICENSE
                        .ClientProfile = nsoftware.IPWorksSSL.OauthClientProfiles.cfWebServer
                        .ClientId = "YOUR_GOOGLE_CLIENT_ID"
                        .ClientSecret = "YOUR_GOOGLE_CLIENT_SECRET"
                        .ServerAuthURL = "https://accounts.google.com/o/oauth2/auth"
                        .ServerTokenURL = "https://accounts.google.com/o/oauth2/token"
                        .ReturnURL = GoogleCalDAV.getReturnURL()
                        .AuthorizationScope = "https://www.googleapis.com/auth/calendar"
                    End With
                End If
                Return _oAuth
            End Get
        End Property

        Public Sub New()
        End Sub
        ''' <summary>
        ''' Passing False lets loadToken start a refresh straight away when the stored token is
        ''' missing or stale.
        ''' </summary>
        Public Sub New(ByVal userKey As Int64)
            Me.userKey = userKey
            loadToken(False)
        End Sub

        Private _authToken As String = ""
        Public ReadOnly Property authToken
            Get
                Return _authToken
            End Get
        End Property


        Private _refreshToken As String = ""
        Public ReadOnly Property refreshToken() As String
            Get
                Return _refreshToken
            End Get
        End Property

        Private _authTokenExpires As DateTime
        Public ReadOnly Property authTokenExpires As DateTime
            Get
                Return _authTokenExpires
            End Get
        End Property

        Private _refreshTokenExpires As DateTime
        Public ReadOnly Property refreshTokenExpires As DateTime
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
            toASObject = o
        End Function

        Public ReadOnly Property isAuthenticated() As Boolean
            Get
                ' Only checks that a token string is present; it does not look at
                ' authTokenExpires.
                Return _authToken.Length > 0
            End Get
        End Property

        Public Function processGoogleAuthResponse(ByVal code As String, ByVal state As String) As Boolean
            Try
                writeToLog("***** Starting processGoogleAuthResponse *****")
                writeToLog("code = " & maskSecret(code))
                writeToLog("state = " & state)
                ' The state must hold at least two pipe-separated parts, with the user key first:
                ' "42|abc" gives userKey 42. With fewer parts no exchange happens, and saveToken
                ' runs with 0 seconds on whatever tokens the instance already holds.
                Dim OAuthStateValues() As String = state.Split("|"c)
                Dim expireSeconds As Int64
                If OAuthStateValues.Length >= 2 Then
                    writeToLog("Two items exist in the state")
                    userKey = u.OverrideBlank(OAuthStateValues(0), 0, "")
                    writeToLog("UserKey is " & userKey)
                    With oAuth
                        .ReturnURL = GoogleCalDAV.getReturnURL()
                        writeToLog("ReturnURL is " & .ReturnURL)
                        .AuthorizationCode = code
                        writeToLog("Code is " & maskSecret(.AuthorizationCode))
                        ' GetAuthorization exchanges the code for tokens. TransferredData then
                        ' holds the raw JSON reply, and expires_in is read from it below.
                        _authToken = .GetAuthorization
                        writeToLog("Return from .GetAuthorization is " & maskSecret(_authToken))
                        _refreshToken = .RefreshToken
                        writeToLog("Refresh token is " & maskSecret(_refreshToken))
                        Dim ser As New Converters.WJsonSerializer
                        Dim a As ASObject = ser.DeserializeObject(.TransferredData)
                        If Not a Is Nothing Then
                            writeToLog(".TransferredData is not nothing")
                            expireSeconds = u.OverrideBlank(a("expires_in"), 0, "")
                        Else
                            writeToLog(".TransferredData does not exist")
                        End If
                    End With
                End If
                ' Only IPWorksSSLException is caught here, and in that case the function returns
                ' its default of False. Any other exception goes up to the caller.
                processGoogleAuthResponse = saveToken(expireSeconds)
            Catch ex As nsoftware.IPWorksSSL.IPWorksSSLException
                appendError("Error: " & ex.Message)
            End Try
        End Function

        Private Function saveToken(ByVal authTokenExpireSeconds As Int64) As Boolean
            writeToLog("** Getting ready to save the token to database **")
            writeToLog("authTokenExpireSeconds is " & authTokenExpireSeconds.ToString)
            ' Both tokens must be present before anything is written, so a failed exchange never
            ' overwrites stored tokens with empty ones.
            If _authToken.Length > 0 And _refreshToken.Length > 0 Then
                writeToLog("authToken and refreshToken are both > 0")
                d.RemoveParameters(False)
                d.AddParameter("@UserKey", SqlDbType.Int, userKey)
                d.AddParameter("@GoogleAuthToken", SqlDbType.VarChar, 1000, authToken, 0, 0)
                ' Only a lifetime in seconds is sent. The expiry dates read back in loadToken come
                ' from sptUserGetGoogleAuth.
                d.AddParameter("@GoogleAuthTokenExpireSeconds", authTokenExpireSeconds, 0, 0)
                d.AddParameter("@GoogleRefreshToken", SqlDbType.VarChar, 1000, refreshToken, 0, 0)
                d.ExecNonQuery("sptUserUpdateGoogleAuth")
                writeToLog("Returned from sptUserUpdateGoogleAuth...loadToken next")
                ' Reloads with fromRefresh True, so the stored expiry dates are picked up without
                ' starting another refresh. Since getNewToken calls saveToken, allowing a refresh
                ' here would loop. True is returned only if both tokens survive the reload.
                loadToken(True)
                writeToLog("Back from loadToken")
                If _authToken.Length > 0 And _refreshToken.Length > 0 Then
                    writeToLog("returning True")
                    Return True
                End If
            End If
            writeToLog("Returning false")
            Return False
        End Function

        Private Sub loadToken(Optional ByVal fromRefresh As Boolean = False)
            d.RemoveParameters(False)
            d.AddParameter("@UserKey", userKey, 0, 0)
            Dim r As DataRow = d.ExecuteDataRow("sptUserGetGoogleAuth")
            writeToLog("Back from sptUserGetGoogleAuth")
            ' If no row comes back, serverDate stays at DateTime.MinValue, so the date checks
            ' below are false and only an empty access token can trigger a refresh.
            Dim serverDate As DateTime
            If Not r Is Nothing Then
                writeToLog("There's a row from sptUserGetGoogleAuth")
                _authToken = u.OverrideBlank(r("GoogleAuthToken"))
                writeToLog("_authToken is " & maskSecret(_authToken.ToString))
                If IsDate(r("GoogleAuthTokenExpires")) Then _authTokenExpires = CDate(r("GoogleAuthTokenExpires"))
                writeToLog("_authTokenExpires is " & _authTokenExpires.ToString)
                _refreshToken = u.OverrideBlank(r("GoogleRefreshToken"))
                writeToLog("_refreshToken is " & maskSecret(_refreshToken.ToString))
                If IsDate(r("GoogleRefreshTokenExpires")) Then _refreshTokenExpires = CDate(r("GoogleRefreshTokenExpires"))
                writeToLog("_refreshTokenExpires is " & _refreshTokenExpires.ToString)
                serverDate = CDate(r("ServerDate"))
                writeToLog("serverDate is " & serverDate.ToString)
            End If

            ' Compares against the database server's clock, not the local one. For example,
            ' serverDate 10:05 with the access token expiring at 10:00 triggers a refresh. A
            ' refresh happens only if a refresh token is held and the call did not come from a
            ' reload.
            If _authToken.Length = 0 Or serverDate > _authTokenExpires Or serverDate > _refreshTokenExpires Then
                If _refreshToken.Length > 0 Then
                    If Not fromRefresh Then
                        writeToLog("Calling getNewToken")
                        getNewToken()
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' The stored refresh token is put on the shared component and exchanged. Both tokens are
        ''' then read back from the component, so whatever refresh token it holds afterwards
        ''' replaces the old one.
        ''' </summary>
        Public Sub getNewToken()
            Dim expireSeconds As Int64
            With oAuth
                Try
                    .RefreshToken = _refreshToken
                    _authToken = .GetAuthorization
                    _refreshToken = oAuth.RefreshToken
                    Dim ser As New Converters.WJsonSerializer
                    Dim a As ASObject = ser.DeserializeObject(.TransferredData)
                    If Not a Is Nothing Then
                        expireSeconds = u.OverrideBlank(a("expires_in"), 0, "")
                    End If
                Catch ex As Exception
                    appendError("Error refreshing token: " & ex.Message)
                End Try

            End With

            ' Checks every error gathered by this instance, including earlier ones, so after any
            ' recorded error a refresh on the same instance is no longer saved.
            If Not hasErrors Then
                'Save token to database
                saveToken(expireSeconds)
                'Load token to class
                loadToken(True)
            End If

        End Sub

        ''' <summary>
        ''' Component-reported errors land in the same list, so they also stop getNewToken from
        ''' saving.
        ''' </summary>
        Private Sub _oAuth_OnError(sender As Object, e As nsoftware.IPWorksSSL.OauthErrorEventArgs) Handles _oAuth.OnError
            appendError("Error:" & e.Description)
        End Sub

        ''' <summary>
        ''' Only the length is logged, never the value: "abc" is logged as "(3 characters)", and
        ''' null or empty as "(empty)".
        ''' </summary>
        Private Shared Function maskSecret(ByVal value As String) As String
            If String.IsNullOrEmpty(value) Then Return "(empty)"
            Return "(" & value.Length & " characters)"
        End Function

        ''' <summary>
        ''' Shared across all instances, so writers in the same process append whole lines one at a
        ''' time.
        ''' </summary>
        Friend Shared ReadOnly logLock As New Object

        Public Sub writeToLog(ByVal messageString As String)
            ' Logging is on only while LogGoogleOAuthMessages.txt exists in the application base
            ' folder. Entries are appended to a separate file in its log subfolder.
            If Not u.FileExists(AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "LogGoogleOAuthMessages.txt") Then
                Exit Sub
            End If
            ' The timestamp is taken before the lock, so a line that waited for the lock may carry
            ' a slightly earlier time than lines written before it.
            Dim currentDateTime As String = Now().ToString
            SyncLock logLock
                Using streamwriter As New System.IO.StreamWriter(AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "log\GoogleCalDAVOAuth.wjlog", True)
                    streamwriter.WriteLine(currentDateTime & ": " & messageString)
                End Using
            End SyncLock
        End Sub

    End Class

End Namespace
