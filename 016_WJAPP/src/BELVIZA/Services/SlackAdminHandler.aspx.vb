Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Converters
Imports GALTEVIO.Framework.Enumerations
Imports System.Text.RegularExpressions
Imports GALTEVIO.Framework.Utilities

Namespace WJAPP.Services
Public Class SlackAdminHandler
	Inherits WJAPP.Framework.ServicePage
	Private parms As Specialized.NameValueCollection
	Private ReadOnly jsonSer As New WJsonSerializer

	Private Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
		'
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		'
		InitializeComponent()
		'
		'Put user code to initialize the page here

	End Sub

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		Dim strseparator As String = vbCrLf
		Dim newparms As New Specialized.NameValueCollection
		newparms = System.Web.HttpUtility.ParseQueryString(Request.Url.Query)
		'					EVENT HANDLER	                
		Dim code As String
		Dim state As String
		Dim outerRequestUrl As String
		Dim compKey As Long = 0
		Dim usrKey As Long = 0
		Dim emailID As String = ""
		Dim handlerRequest As String
		Dim hostedKey As Long
		Dim companyHostedKey As Integer
		Dim companyName As String

		'INITIALIZE SLACK LOGGING

		Dim strLogParms As String = ""

		Dim slack As New GALTEVIO.Framework.SlackConnect("")

		slack.insertSlackLog(0, 0, "SlackAdminHandler - Initial Logging", "", "", "", "Received Request", Request.HttpMethod.ToString, 0)

		Dim fldName As String
		Dim fldValue As String

		parms = Request.Form

		For Each fldName In parms
			fldValue = Request.Form(fldName)
			If fldName = "token" Then fldValue = "***"
			strLogParms &= fldName & " = " & maskSlackToken(fldValue) & "~"
		Next

		slack.insertSlackLog(0, 0, "SlackAdminHandler - Parms", "", "", "", strLogParms, "", 0)

		Dim adb As GALTEVIO.Framework.DAL
		If u.OverrideBlank(u.GetAppSetting("SlackDevMode"), 0L, "") = 1 Then
			adb = New GALTEVIO.Framework.DAL(u.GetAppSetting("JaldeLioConnectionString"))
		Else
			adb = New GALTEVIO.Framework.DAL(u.GetAppSetting("ConnectionString"))
		End If

		Try

			If parms.Count > 0 Then
				'came through a slack command
				If u.OverrideBlank(parms("command")).Length > 0 Then
					'REQUEST IS A VALID SLACK INITIAL PING AND HAS COMMANDS
					adb.RemoveParameters(False)
					adb.AddParameter("@SlackTeamID", parms("team_id"), 0, 0)

					Dim row As DataRow = adb.ExecuteDataRow("sptCompanySlackGetCompanyBySlackTeamID")

					If Not row Is Nothing Then

						compKey = CType(row("CompanyKey"), Long)
						companyName = CType(row("Address"), String)
						Dim UseSSL As Boolean = u.OverrideBlank(row("UseSSL"), True, "")
						companyHostedKey = CInt(u.OverrideBlank(row("HostedKey"), 0L, ""))

						handlerRequest = IIf(UseSSL, "https://", "http://") & companyName & "/platinum/services/slackhandler.aspx?"
						If companyName = "localhost/WJAPP" Then
							handlerRequest = IIf(UseSSL, "https://", "http://") & companyName & "/services/slackhandler.aspx?"
						End If

						handlerRequest &= "data=" & u.Encrypt(parms("command") & "~" & parms("channel_id") & "~" & parms("channel_name") & "~" & parms("user_id") & "~" & parms("user_name") & "~" & companyHostedKey & "~" & parms("team_id"), True, False, False)
						handlerRequest &= "&text=" & u.Encrypt(parms("text"), True, False, False)

						Dim ret As String = u.httpPostXMLWithHeaders(handlerRequest, "", 180000, "POST", "application/x-www-form-urlencoded|application/xml", Nothing)

						Response.ContentType = "application/json"

						Response.Write(ret)
					Else
						Response.Write("Couldn't find a company")
					End If

				ElseIf (u.OverrideBlank(parms("payload")).Length > 0) Then

					Response.StatusCode = 200
					Response.Flush() ' acknowledge callback from slack as soon as possible.
					Dim outjson As ASObject = jsonSer.DeserializeObject(Request.Form("payload"))
					Dim courierJsonResponse As String = getModalJSONString(outjson("callback_id"))

					If outjson("team")("id").Length > 0 Then

						adb.RemoveParameters(False)
						adb.AddParameter("@SlackTeamID", outjson("team")("id"), 0, 0)


						Dim row As DataRow = adb.ExecuteDataRow("sptCompanySlackGetCompanyBySlackTeamID")

						If Not row Is Nothing Then
							compKey = CType(row("CompanyKey"), Long)
							companyName = CType(row("Address"), String)
							Dim UseSSL As Boolean = u.OverrideBlank(row("UseSSL"), True, "")
							companyHostedKey = CInt(u.OverrideBlank(row("HostedKey"), 0L, ""))

							handlerRequest = IIf(UseSSL, "https://", "http://") & companyName & "/platinum/services/slackhandler.aspx?"
							If companyName = "localhost/WJAPP" Then
								handlerRequest = IIf(UseSSL, "https://", "http://") & companyName & "/services/slackhandler.aspx?"
							End If
							handlerRequest &= "data=" & u.Encrypt(outjson("callback_id") & "~" & outjson("channel")("id") & "~" & outjson("channel")("name") & "~" & outjson("user")("id") & "~" & outjson("user")("name") & "~" & companyHostedKey & "~" & outjson("team")("id"), True, False, False)
							handlerRequest &= "&trigger_id=" & u.Encrypt(CType(outjson("trigger_id"), String), True, False, False)

							handlerRequest &= "&modal=" & u.Encrypt(courierJsonResponse, True, False, False)

							Dim ret As String = u.httpPostXMLWithHeaders(handlerRequest, "", 180000, "POST", "application/x-www-form-urlencoded|application/xml", Nothing)
							slack.insertSlackLog(usrKey, 0, "SlackAdminHandler - SendModal", "", "", "", ret, "", 0)
							Response.Write(ret)

						Else
							Response.Write("Couldn't find a company")
						End If
					End If
				End If


			ElseIf newparms.Count > 0 Then
				'we can only start with a code and state in the query string
				code = newparms("code")
				state = newparms("state")

				Dim stateArray As String() = state.Split("~"c)

				'We only authorize one Slack workspace per one Courier web application.  As such, 'hostedKey'
				'is a server level kind of thing.  We need to know the hostedKey to be able to run things on the
				'correct database server.

				outerRequestUrl = stateArray(0)
				hostedKey = CType(stateArray(1), Long)
				usrKey = CType(stateArray(2), Long)

				Dim serverName As String = outerRequestUrl.Replace("/platinum/services/slackadminhandler.aspx", "").Replace("/services/slackadminhandler.aspx", "").Replace("https://", "").Replace("http://", "")

				adb.RemoveParameters(False)
				adb.AddParameter("@HostedKey", hostedKey, 0, 0)
				adb.AddParameter("@Server", serverName, 0, 0)

				Dim row As DataRow = adb.ExecuteDataRow("sptCompanyGetByHostedKeyServer")

				If Not row Is Nothing AndAlso isAdminHandlerUrlForServer(outerRequestUrl, serverName) Then
					'We found a company for this HostedKey and Server combination.
					compKey = CType(row("CompanyKey"), Long)

					Dim slackAuthResponse As SlackResponse = slack.slackGetAuthToken(code)

					If Not slackAuthResponse.hasError Then
						'A slack response that hasn't generated an error will have an auth token.

						If u.OverrideBlank(slackAuthResponse.access_token).Length > 0 Then
							'We have a token. 
							'All we need to do now is save the information so that the admin handler can find it when a request comes in

							'Now.  Let's call the slack handler so that it can save the organization integration for this request
							' We could write directly to the database here, since we are on the same server, but because slackhandler calls
							'other web services for all of its communication, it made sense to simply have slack call it and have slack
							'handler all of its own database communication.

							Dim handlerParams As String = "auth=1&keys=" & u.Encrypt(hostedKey & "~" & usrKey & "~" & slackAuthResponse.access_token & "~" & slackAuthResponse.expires_in & "~" & slackAuthResponse.refresh_token, True, False, False)

							Dim handlerResponse As String = u.httpPostXMLWithHeaders(outerRequestUrl.Replace("slackadminhandler.aspx", "slackhandler.aspx") & "?" & handlerParams, "", 180000, "POST", "application/x-www-form-urlencoded|application/xml", Nothing)

							adb.RemoveParameters(False)
							adb.AddParameter("@CompanyKey", compKey, 0, 0)
							adb.AddParameter("@SlackTeamID", slackAuthResponse.resp("team")("id"), 0, 0)

							Select Case CShort(Convert.ToInt32(adb.ExecScalar("sptCompanySlackInsert")))

								Case -1
									Response.Write("We found a company that already has the Slack Team ID for this workspace.  We only allow a workspace to be used once per server.")
									slack.insertSlackLog(usrKey, compKey, "SlackAdminHandler - RegisterTeam", "", "", "", "Error", "We found a company that already has the Slack Team ID for this workspace.  We only allow a workspace to be used once per server.", 0)
									Exit Sub

								Case Else
									slack.insertSlackLog(usrKey, compKey, "SlackAdminHandler - RegisterTeam", "", "", "", "Registered TeamID: " & slackAuthResponse.resp("team")("id"), "", 0)
									Response.Write("Slack authorization successful. You may close this window now.<br /><br />")

							End Select

						End If

					Else
						slack.insertSlackLog(usrKey, compKey, "SlackAdminHandler - Auth", "", "", "", "Error", slackAuthResponse.errorCode & "-" & slackAuthResponse.errorMessage, 0)
						Exit Sub
					End If

				Else
					Response.Write("We could not find a company for this request.  Please go back to the app and try again.")
					slack.insertSlackLog(usrKey, compKey, "SlackAdminHandler - Locate Company", "", "", "", "Error", "We could not find a company for this request.  Please go back to the app and try again.", 0)
					Exit Sub
				End If

			End If

			'IS THIS A MODAL RESPONSE
			Dim modalStream As System.IO.Stream = Context.Request.InputStream
			modalStream.Position = 0

			' Local variable definition  
			Dim bodytext As String
			Using readStream As New IO.StreamReader(modalStream, System.Text.Encoding.UTF8)
				bodytext = readStream.ReadToEnd()
			End Using

			slack.insertSlackLog(0, 0, "SlackAdminHandler - ModalResponse", "", "", "", "Received Request", maskSlackToken(bodytext), 0)

			If bodytext.Length > 0 And bodytext.IndexOf("{") = 0 Then
				' GO ACTIVITY LOOK
				Dim outjson As ASObject = jsonSer.DeserializeObject(bodytext)
				If (u.OverrideBlank(outjson("event")("type")) = "message") And (u.OverrideBlank(outjson("event")("text")).IndexOf("<@") = -1) Then

					'GOT TO BE A CLEANER WAY
					'filter this out for the conversation bot
					adb.RemoveParameters(False)
					adb.AddParameter("@SlackTeamID", outjson("team_id"), 0, 0)

					Dim row As DataRow = adb.ExecuteDataRow("sptCompanySlackGetCompanyBySlackTeamID")

					If Not row Is Nothing Then
						compKey = CType(row("CompanyKey"), Long)
						companyName = CType(row("Address"), String)
						Dim UseSSL As Boolean = u.OverrideBlank(row("UseSSL"), True, "")
						companyHostedKey = CInt(u.OverrideBlank(row("HostedKey"), 0L, ""))

						handlerRequest = IIf(UseSSL, "https://", "http://") & companyName & "/platinum/services/slackhandler.aspx?"
						If companyName = "localhost/WJAPP" Then
							handlerRequest = IIf(UseSSL, "https://", "http://") & companyName & "/services/slackhandler.aspx?"
						End If

						handlerRequest &= "command=/message"
						handlerRequest &= "&team_id=" & u.Encrypt(outjson("team_id"), True, False, False)
						handlerRequest &= "&channel=" & u.Encrypt(outjson("event")("channel"), True, False, False)
						handlerRequest &= "&user=" & u.Encrypt(outjson("event")("user"), True, False, False)
						handlerRequest &= "&text=" & u.Encrypt(outjson("event")("text"), True, False, False)
						handlerRequest &= "&ts=" & u.Encrypt(outjson("event")("ts"), True, False, False)
						handlerRequest &= "&thread_ts=" & u.Encrypt(outjson("event")("thread_ts"), True, False, False)
						handlerRequest &= "&event_ts=" & u.Encrypt(outjson("event")("event_ts"), True, False, False)
						handlerRequest &= "&companyKey=" & u.Encrypt(companyHostedKey, True, False, False)

						'check for the bot command option
						If outjson("event")("text").ToString.IndexOf("/postconversation") = -1 Then
							Dim ret As String = u.httpPostXMLWithHeaders(handlerRequest, "", 180000, "POST", "application/x-www-form-urlencoded|application/xml", Nothing)
							slack.insertSlackLog(usrKey, 0, "SlackAdminHandler - SendModal", "", "", "", ret, "", 0)
							Response.Write(ret)
						End If

					Else
						Response.Write("Couldn't find a company")
					End If
					slack.insertSlackLog(usrKey, companyHostedKey, "SlackAdminHandler - AdminCompany", "", "", "", outjson("challenge"), "", 0)
				End If
			End If

		Catch ex As Exception
			Response.Write(ex.Message)
			slack.insertSlackLog(usrKey, compKey, "SlackAdminHandler", "", "", "", "Error", If(ex.InnerException IsNot Nothing, ex.InnerException.ToString, ex.ToString), 0)
		End Try

	End Sub

	Private Function getModalJSONString(ByVal modalType As String) As String
		Dim ret As String = ""
		Select Case modalType
			Case "convreply"
				ret = "{""type"": ""modal"",""title"":{""type"":""plain_text"",""text"":""Evrebex Slack"",""emoji"":true},""submit"":{""type"":""plain_text"",""text"":""Submit"",""emoji"":true},""close"":{""type"":""plain_text"",""text"":""Cancel"",""emoji"":true},""blocks"":[{""type"":""input"",""element"":{""type"":""plain_text_input"",""action_id"":""Response"",""placeholder"":{""type"":""plain_text"",""text"":""Type your message response here.""}},""label"":{""type"":""plain_text"",""text"":""Title""}}]}"

		End Select

		Return ret

	End Function

	Private Function isAdminHandlerUrlForServer(ByVal requestUrl As String, ByVal serverName As String) As Boolean
		If String.IsNullOrEmpty(requestUrl) OrElse String.IsNullOrEmpty(serverName) Then Return False
		For Each scheme As String In New String() {"https://", "http://"}
			For Each path As String In New String() {"/platinum/services/slackadminhandler.aspx", "/services/slackadminhandler.aspx"}
				If String.Equals(requestUrl, scheme & serverName & path, StringComparison.Ordinal) Then Return True
			Next
		Next
		Return False
	End Function

	Private Function maskSlackToken(ByVal text As String) As String
		If String.IsNullOrEmpty(text) Then Return text
		Return Regex.Replace(text, """token""\s*:\s*""[^""]*""", """token"":""***""")
	End Function


#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	'NOTE: The following placeholder declaration is required by the Web Form Designer.
	'Do not delete or move it.
	Private designerPlaceholderDeclaration As System.Object

#End Region

End Class
End Namespace
