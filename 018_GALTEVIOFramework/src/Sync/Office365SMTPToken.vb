' Keeps one company's Office 365 SMTP sending token pair in the database and renews it when it
' lapses. Remote calls produce the consent URL with company and user keys in its state, report
' whether a token is stored, and remove it. The redirect then hands code and state to
' processOffice365SMTPAuthResponse, which checks that the user belongs to that company, trades the
' code for tokens and saves them. Constructing with a company key reads the stored row through
' loadToken, which triggers getNewToken when the token is missing or stale, while saveToken
' rereads with fromRefresh set to stop recursion. Errors are collected in _errors, not thrown.
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports Newtonsoft.Json
Imports GALTEVIO.Framework.Converters

Namespace Sync
Public Class Office365SMTPToken
	Inherits GALTEVIO.Framework.RemoteObjectHandler

	''' <summary>
	''' Used only by the remote calls, to load the caller from userKey and take its CompanyKey.
	''' </summary>
	Private s As New DBSession

	Private baseAuthURL As String = "https://login.microsoftonline.com/common"
	Private subAuthURL As String = "/oauth2/v2.0/authorize?"
	Private subTokenURL As String = "/oauth2/v2.0/token?"
	Private tenantID As String = "YOUR_TENANT_ID"
	Private clientID As String = "YOUR_SMTP_CLIENT_ID"
	Private clientSecret As String = "YOUR_SMTP_CLIENT_SECRET"
	Private jsonSer As New WJsonSerializer

	''' <summary>
	''' Filled by appendError and exposed through errors, hasErrors and errorList; never cleared, so
	''' messages pile up across calls on one instance.
	''' </summary>
	Private _errors As New ArrayList
	''' <summary>
	''' Company whose SMTP token row is read and written; set by the constructor or from the
	''' callback state.
	''' </summary>
	Private companyKey As Long

	Private _authToken, _refreshToken As String
	''' <summary>
	''' Keep the Date default unless the stored row has a valid date.
	''' </summary>
	Private _authTokenExpires, _refreshTokenExpires As Date


	Sub New()
		_authToken = ""
		_refreshToken = ""
	End Sub

	''' <summary>
	''' Loading here hands the caller an already renewed token whenever a refresh token is stored.
	''' </summary>
	Sub New(companyKey As Long)
		_authToken = ""
		_refreshToken = ""
		Me.companyKey = companyKey
		loadToken()
	End Sub

	ReadOnly Property authToken() As String
		Get
			Return Me._authToken
		End Get
	End Property
	ReadOnly Property refreshToken() As String
		Get
			Return Me._refreshToken
		End Get
	End Property
	ReadOnly Property authTokenExpires() As Date
		Get
			Return Me._authTokenExpires
		End Get
	End Property
	ReadOnly Property refreshTokenExpires() As Date
		Get
			Return Me._refreshTokenExpires
		End Get
	End Property

	ReadOnly Property errors() As Array
		Get
			Return (Me._errors.ToArray)
		End Get
	End Property
	ReadOnly Property hasErrors() As Boolean
		Get
			Return Me._errors.Count > 0
		End Get
	End Property
	Private Sub appendError(ByVal msg As String)
		Me._errors.Add(msg)
	End Sub
	''' <summary>
	''' Joins messages with &lt;br&gt; when asHTML is set, otherwise with newlines; empty when
	''' nothing was recorded.
	''' </summary>
	Function errorList(Optional ByVal asHTML As Boolean = False) As String
		Return Join(Me._errors.ToArray(), IIf(asHTML, "<br>", vbNewLine))
	End Function


	''' <summary>
	''' Returns the consent URL; after consent the provider redirects to getReturnURL with code and
	''' state.
	''' </summary>
	Function authorizeOffice365SMTP(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then Return setResponse()

		Dim returnURL As String = getReturnURL()
		s.LoadUser(userKey)

		'Docs: https://docs.microsoft.com/en-us/graph/auth-v2-user?tabs=http
		'Docs: https://docs.microsoft.com/en-us/onedrive/developer/rest-api/getting-started/graph-oauth?tabs=http

		Dim authURL As String = baseAuthURL & subAuthURL
		authURL += "client_id=" & clientID
		authURL += "&response_type=code"
		authURL += "&redirect_uri=" & returnURL
		authURL += "&response_mode=query"
		' offline_access makes the code exchange also return a refresh token.
		authURL += "&scope=openid%20profile%20offline_access%20email%20https%3A%2F%2Fgraph.microsoft.com%2F.default"
		' The callback splits the returned state on "|" into company and user keys.
		authURL += "&state=" & u.Encrypt(s.CompanyKey & "|" & s.UserKey, True)
		response("authURL") = authURL

		Return setResponse()
	End Function
	''' <summary>
	''' Returns only whether a non-empty SMTP access token is stored.
	''' </summary>
	Function checkOffice365SMTPAuth(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then Return setResponse()
		s.LoadUser(userKey)

		d.RemoveParameters()
		d.AddParameter("@CompanyKey", s.CompanyKey)
		Dim objDataRow As DataRow = d.ExecuteDataRow("sptPreferenceGetOffice365Auth")

		Dim smtpAuthToken As String = u.OverrideBlank(u.getASObjectFromDataRow(objDataRow)("Office365SMTPAuthToken"))
		data.Add("Office365SMTPAuthToken", smtpAuthToken.Length > 0)

		Return setResponse()
	End Function
	Function removeAuthOffice365SMTP(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then Return setResponse()
		s.LoadUser(userKey)

		d.RemoveParameters()
		' Shares the procedure with saveToken; "SMTPRemove" versus "SMTP" distinguishes clearing
		' from saving.
		d.AddParameter("@Office365Entity", SqlDbType.VarChar, 20, "SMTPRemove")
		d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
		d.ExecNonQuery("sptPreferenceUpdateOffice365Auth")

		Return setResponse()
	End Function

	''' <summary>
	''' True only if the exchange succeeds and both tokens come back non-empty after saving; a blank
	''' code returns False silently.
	''' </summary>
	Public Function processOffice365SMTPAuthResponse(ByVal code As String, ByVal state As String) As Boolean
		Try
			If Trim(code).Length = 0 Then Return False

			' For state "12|340", companyKey becomes 12 and userKey 340; one part alone fails with
			' code (3).
			Dim stateArr() As String = state.Split("|"c)
			If stateArr.Length >= 2 Then
				companyKey = u.OverrideBlank(stateArr(0))
				userKey = u.OverrideBlank(stateArr(1))

				'validate
				d.RemoveParameters()
				d.AddParameter("@UserKey", userKey)
				Dim objDataRow As DataRow = d.ExecuteDataRow(CommandType.Text, "select CompanyKey from tUser (nolock) where UserKey = @UserKey")
				If objDataRow IsNot Nothing Then
					Dim DBCompanyKey As Long = u.OverrideNull(objDataRow("CompanyKey"), 0)

					' Accepts the company when it equals either the user's CompanyKey or
					' OwnerCompanyKey.
					If companyKey <> DBCompanyKey Then
						'check owner company
						d.RemoveParameters()
						d.AddParameter("@UserKey", userKey)
						Dim objDataRow1 As DataRow = d.ExecuteDataRow(CommandType.Text, "select OwnerCompanyKey from tUser (nolock) where UserKey = @UserKey")
						If objDataRow1 IsNot Nothing Then
							Dim DBOwnerCompKey As Long = u.OverrideNull(objDataRow1("OwnerCompanyKey"), 0)
							If companyKey <> DBOwnerCompKey Then
								appendError("Error: Unable to validate user and company (1)")
								Return False
							End If
						End If
					End If

				Else
					appendError("Error: Unable to validate user and company (2)")
					Return False
				End If
			Else
				appendError("Error: Unable to validate user and company (3)")
				Return False
			End If

			' Must match the redirect_uri sent at consent.
			Dim returnURL As String = getReturnURL()

			Dim authTokenURL As String = baseAuthURL & subTokenURL
			Dim authTokenParam As String = "client_id=" & clientID
			' Requests the SMTP.Send permission, narrower than the Graph default asked for at
			' consent.
			authTokenParam += "&scope=openid%20profile%20offline_access%20email%20https%3A%2F%2Foutlook.office.com%2FSMTP.Send"
			authTokenParam += "&code=" & code
			authTokenParam += "&redirect_uri=" & returnURL
			authTokenParam += "&grant_type=authorization_code"
			authTokenParam += "&client_secret=" & clientSecret

			Dim asoJson As New ASObject
			asoJson = jsonSer.DeserializeObject(HTTPService.Send(authTokenURL, authTokenParam, HTTPService.HTTPMethod.HTTP_POST, "application/x-www-form-urlencoded"))

			_authToken = asoJson("access_token")
			_refreshToken = asoJson("refresh_token")

			' Passes the token lifetime in seconds to be stored with the tokens.
			Return saveToken(u.OverrideBlank(asoJson("expires_in")))

		Catch ex As Exception
			appendError("Error: " & ex.Message)
			Return False
		End Try
	End Function

	''' <summary>
	''' Skips the write unless both tokens are non-empty; the reload with fromRefresh True pulls
	''' back stored tokens and expiry dates without another refresh.
	''' </summary>
	Private Function saveToken(ByVal authTokenExpireSeconds As Long) As Boolean
		If _authToken.Length > 0 And _refreshToken.Length > 0 Then
			d.RemoveParameters()
			d.AddParameter("@Office365Entity", SqlDbType.VarChar, 20, "SMTP")
			d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
			d.AddParameter("@Office365AuthToken", SqlDbType.VarChar, 5000, authToken)
			d.AddParameter("@Office365AuthTokenExpireSeconds", authTokenExpireSeconds)
			d.AddParameter("@Office365RefreshToken", SqlDbType.VarChar, 5000, refreshToken)
			d.ExecNonQuery("sptPreferenceUpdateOffice365Auth")
			loadToken(True)

			If _authToken.Length > 0 And _refreshToken.Length > 0 Then Return True
		End If

		Return False
	End Function
	''' <summary>
	''' fromRefresh prevents getNewToken running again when called from saveToken.
	''' </summary>
	Private Sub loadToken(Optional ByVal fromRefresh As Boolean = False)
		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		Dim objDataRow As DataRow = d.ExecuteDataRow("sptPreferenceGetOffice365Auth")
		Dim serverDate As Date

		If objDataRow IsNot Nothing Then
			_authToken = u.OverrideBlank(objDataRow("Office365SMTPAuthToken"))
			If IsDate(objDataRow("Office365SMTPAuthTokenExpires")) Then
				_authTokenExpires = objDataRow("Office365SMTPAuthTokenExpires")
			End If
			_refreshToken = u.OverrideBlank(objDataRow("Office365SMTPRefreshToken"))
			If IsDate(objDataRow("Office365SMTPRefreshTokenExpires")) Then
				_refreshTokenExpires = objDataRow("Office365SMTPRefreshTokenExpires")
			End If
			' Uses the database's clock for the expiry comparison.
			serverDate = objDataRow("ServerDate")
		End If


		' An empty token, a passed expiry, or an expiry never loaded (still the Date default)
		' triggers a refresh, provided a refresh token exists.
		If _authToken.Length = 0 Or serverDate > Me._authTokenExpires Or serverDate > Me._refreshTokenExpires Then
			If _refreshToken.Length > 0 Then
				If Not fromRefresh Then
					getNewToken()
				End If
			End If
		End If

	End Sub
	''' <summary>
	''' Records -200 when the save fails and -201 on an exception; never throws.
	''' </summary>
	Public Sub getNewToken()
		Try
			'this gets called from loadToken when the auth token expires and there is refresh token
			'after we fetch a new one we call saveToken
			Dim authTokenURL As String = baseAuthURL & subTokenURL
			Dim authTokenParam As String = "client_id=" & clientID
			authTokenParam += "&scope=openid%20profile%20offline_access%20email%20https%3A%2F%2Foutlook.office.com%2FSMTP.Send"
			authTokenParam += "&refresh_token=" & _refreshToken
			authTokenParam += "&grant_type=refresh_token"
			authTokenParam += "&client_secret=" & clientSecret

			Dim asoJson As New ASObject
			asoJson = jsonSer.DeserializeObject(HTTPService.Send(authTokenURL, authTokenParam, HTTPService.HTTPMethod.HTTP_POST, "application/x-www-form-urlencoded"))

			_authToken = asoJson("access_token")
			' The new refresh token overwrites the old, keeping the stored pair consistent.
			_refreshToken = asoJson("refresh_token")

			If Not saveToken(u.OverrideBlank(asoJson("expires_in"))) Then appendError("Unable to get new auth token (-200)")

		Catch ex As Exception
			appendError("Error refreshing token (-201): " & ex.Message)
		End Try
	End Sub

	Private Function getReturnURL() As String
		Dim u As New Utilities

		' Redirect target for the SMTP consent flow, built from the application's base URL.
		Return u.AppUrl & "/services/office365SMTPAuthResponse.aspx"
	End Function


End Class
End Namespace
