' Receives the OAuth callback that Google or Office 365 sends back after a user grants mail or
' calendar access, and passes the returned authorization code and decrypted state to a
' provider-specific token class. Each of the five page classes follows the same route: read the
' "code" and "state" query values, decrypt the state with u.Decrypt, call the token's process
' method, then store the outcome in two protected fields. The three Google pages share one shape
' and report every error the token collected. The two Office 365 pages write to their own log file
' and report only the first error, with a numeric suffix.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.Mail
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Sync
Imports System.Web.UI


Namespace WJAPP

    Public Class GoogleSMTPAuth
        Inherits System.Web.UI.Page
        Protected u As New GALTEVIO.Framework.Utilities
        ''' <summary>
        ''' Protected so the .aspx page that derives from this class can read the result; it stays
        ''' False unless the token processing returns True.
        ''' </summary>
        Protected authorizationSuccessful As Boolean = False
        Protected authorizationErrorMessage As String = ""

        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            ' Created before the Try so the Catch block can still log through it and read any
            ' errors it gathered before the failure.
            Dim cGSMTT As New GoogleSMTPToken
            Try
                ' Only the query keys are logged, so the code and state values stay out of the
                ' log.
                cGSMTT.writeToLog("The returning request has the keys " & String.Join(", ", Request.QueryString.AllKeys))

                Dim AuthResponseCode As String = u.OverrideBlank(Request("code"))
                Dim AuthResponseState As String = u.OverrideBlank(Request("state"))
                ' The state comes back in encrypted form; the decrypted text is handed unchanged
                ' to the token, which ties the callback to its request.
                Dim DecryptedState As String = u.Decrypt(AuthResponseState, True, False)
                ' Logs the code's length instead of the code itself.
                cGSMTT.writeToLog("The code length is " & AuthResponseCode.Length & " and the state is " & DecryptedState.ToString)

                ' On success the error list is still read, so authorizationErrorMessage may hold
                ' non-fatal messages alongside a True result.
                authorizationSuccessful = cGSMTT.processGoogleAuthResponse(AuthResponseCode, DecryptedState)
                authorizationErrorMessage = cGSMTT.errorList(True)
            Catch ex As Exception
                cGSMTT.writeToLog("Authorization callback failed: " & ex.ToString)
                authorizationErrorMessage = cGSMTT.errorList(True)
                ' If the exception was thrown before the token recorded anything, the generic
                ' message makes sure the page never shows an empty error on failure.
                If String.IsNullOrEmpty(authorizationErrorMessage) Then authorizationErrorMessage = "An unexpected error occurred trying to get authorization"
                authorizationSuccessful = False
            End Try
        End Sub

    End Class
    ''' <summary>
    ''' Same callback flow as GoogleSMTPAuth, but the code and state go to GoogleEmailToken.
    ''' </summary>
    Public Class GoogleEmailAuth
        Inherits System.Web.UI.Page
        Protected u As New GALTEVIO.Framework.Utilities
        Protected authorizationSuccessful As Boolean = False
        Protected authorizationErrorMessage As String = ""

        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            Dim cGET As New GoogleEmailToken
            Try
                cGET.writeToLog("The returning request has the keys " & String.Join(", ", Request.QueryString.AllKeys))

                Dim AuthResponseCode As String = u.OverrideBlank(Request("code"))
                Dim AuthResponseState As String = u.OverrideBlank(Request("state"))
                Dim DecryptedState As String = u.Decrypt(AuthResponseState, True, False)
                cGET.writeToLog("The code length is " & AuthResponseCode.Length & " and the state is " & DecryptedState.ToString)

                authorizationSuccessful = cGET.processGoogleAuthResponse(AuthResponseCode, DecryptedState)
                authorizationErrorMessage = cGET.errorList(True)
            Catch ex As Exception
                cGET.writeToLog("Authorization callback failed: " & ex.ToString)
                authorizationErrorMessage = cGET.errorList(True)
                If String.IsNullOrEmpty(authorizationErrorMessage) Then authorizationErrorMessage = "An unexpected error occurred trying to get authorization"
                authorizationSuccessful = False
            End Try
        End Sub

    End Class
    ''' <summary>
    ''' Same callback flow as GoogleSMTPAuth, but the code and state go to GoogleCalendarToken.
    ''' </summary>
    Public Class GoogleCalendarAuth
        Inherits System.Web.UI.Page
        Protected u As New GALTEVIO.Framework.Utilities
        Protected authorizationSuccessful As Boolean = False
        Protected authorizationErrorMessage As String = ""

        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            Dim cGET As New GoogleCalendarToken
            Try
                cGET.writeToLog("The returning request has the keys " & String.Join(", ", Request.QueryString.AllKeys))

                Dim AuthResponseCode As String = u.OverrideBlank(Request("code"))
                Dim AuthResponseState As String = u.OverrideBlank(Request("state"))
                Dim DecryptedState As String = u.Decrypt(AuthResponseState, True, False)
                cGET.writeToLog("The code length is " & AuthResponseCode.Length & " and the state is " & DecryptedState.ToString)

                authorizationSuccessful = cGET.processGoogleAuthResponse(AuthResponseCode, DecryptedState)
                authorizationErrorMessage = cGET.errorList(True)
            Catch ex As Exception
                cGET.writeToLog("Authorization callback failed: " & ex.ToString)
                authorizationErrorMessage = cGET.errorList(True)
                If String.IsNullOrEmpty(authorizationErrorMessage) Then authorizationErrorMessage = "An unexpected error occurred trying to get authorization"
                authorizationSuccessful = False
            End Try
        End Sub

    End Class
    ''' <summary>
    ''' Office 365 variant: logs to logMSOAuth.wjlog through u.writeToLog, and on failure reports
    ''' either the token's first error, code -100 when the token returned False with no errors, or
    ''' code -101 when an exception was thrown.
    ''' </summary>
    Public Class office365SMTPAuthResponse
        Inherits System.Web.UI.Page
        Protected u As New GALTEVIO.Framework.Utilities
        Protected authorizationSuccessful As Boolean = False
        Protected authorizationErrorMessage As String = ""

        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

            ' These two log lines are written outside the Try, so they are recorded even when
            ' parsing later fails.
            u.writeToLog(System.DateTime.Now.ToString & " ***MSOAuth request received", "logMSOAuth.wjlog")
            u.writeToLog(System.DateTime.Now.ToString & " Request.QueryString keys - " & String.Join(", ", Request.QueryString.AllKeys), "logMSOAuth.wjlog")

            Try
                ' The raw query string is parsed again with HttpUtility.ParseQueryString, and Get
                ' returns Nothing when "code" is absent.
                Dim AuthResponseCode As String = System.Web.HttpUtility.ParseQueryString(Request.QueryString.ToString()).Get("code")
                Dim AuthResponseState As String = System.Web.HttpUtility.ParseQueryString(Request.QueryString.ToString()).Get("state")
                Dim DecryptedState As String = u.Decrypt(AuthResponseState, True, False)

                u.writeToLog("State: " & DecryptedState.ToString, "logMSOAuth.wjlog")
                ' With no "code" value, .Length on Nothing throws, and the Catch below turns that
                ' into the -101 message.
                u.writeToLog("Auth response code length: " & AuthResponseCode.Length, "logMSOAuth.wjlog")

                Dim MSOT As Office365SMTPToken = New Office365SMTPToken
                If MSOT.processOffice365SMTPAuthResponse(AuthResponseCode, DecryptedState) = True Then

                    Me.authorizationSuccessful = True

                Else

                    Me.authorizationSuccessful = False
                    If MSOT.hasErrors = True Then
                        ' Only the first collected error is shown; any later ones are dropped.
                        Me.authorizationErrorMessage = MSOT.errors(0)
                    Else
                        Me.authorizationErrorMessage = "An error occurred trying to get authorization (-100)"
                    End If

                End If

            Catch ex As Exception

                Me.authorizationSuccessful = False
                ' The exception itself is not logged, so -101 is the only sign of which path
                ' failed.
                Me.authorizationErrorMessage = "An unexpected error occurred trying to get authorization (-101)"

            End Try

        End Sub

    End Class
    ''' <summary>
    ''' Same as office365SMTPAuthResponse, but the code and state go to
    ''' Office365EmailToken.processOffice365EmailAuthResponse.
    ''' </summary>
    Public Class office365EmailAuthResponse
        Inherits System.Web.UI.Page
        Protected u As New GALTEVIO.Framework.Utilities
        Protected authorizationSuccessful As Boolean = False
        Protected authorizationErrorMessage As String = ""

        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

            u.writeToLog(System.DateTime.Now.ToString & " ***MSOAuth request received", "logMSOAuth.wjlog")
            u.writeToLog(System.DateTime.Now.ToString & " Request.QueryString keys - " & String.Join(", ", Request.QueryString.AllKeys), "logMSOAuth.wjlog")

            Try
                Dim AuthResponseCode As String = System.Web.HttpUtility.ParseQueryString(Request.QueryString.ToString()).Get("code")
                Dim AuthResponseState As String = System.Web.HttpUtility.ParseQueryString(Request.QueryString.ToString()).Get("state")
                Dim DecryptedState As String = u.Decrypt(AuthResponseState, True, False)

                u.writeToLog("State: " & DecryptedState.ToString, "logMSOAuth.wjlog")
                u.writeToLog("Auth response code length: " & AuthResponseCode.Length, "logMSOAuth.wjlog")

                Dim MSOT As Office365EmailToken = New Office365EmailToken
                If MSOT.processOffice365EmailAuthResponse(AuthResponseCode, DecryptedState) = True Then

                    Me.authorizationSuccessful = True

                Else

                    Me.authorizationSuccessful = False
                    If MSOT.hasErrors = True Then
                        Me.authorizationErrorMessage = MSOT.errors(0)
                    Else
                        Me.authorizationErrorMessage = "An error occurred trying to get authorization (-100)"
                    End If

                End If

            Catch ex As Exception

                Me.authorizationSuccessful = False
                Me.authorizationErrorMessage = "An unexpected error occurred trying to get authorization (-101)"

            End Try

        End Sub

    End Class

End Namespace
