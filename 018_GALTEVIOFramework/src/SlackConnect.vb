' Wraps Slack Web API calls for one company: the key-based constructor loads the company's
' encrypted bot tokens, and both constructors pick production or beta app credentials from the
' SlackDevMode setting. Every public call builds an ASObject request and hands it to
' sendSlackRequest, which logs it, sends it with the bearer token, retries once, and wraps the
' parsed JSON in a SlackResponse. Failures raised there as SlackException are turned back into
' SlackResponse objects by the public methods, so callers check hasError rather than catching.
' Token refresh writes new tokens through the shared DAL and then updates the in-memory fields
' that later calls read. Channel-name lookups page through conversations.list with a cursor until
' a normalized name matches.
Imports com.TheSilentGroup.Fluorine
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

Public Class SlackConnect
    ''' <summary>
    ''' Replaced by getDAL in both constructors; shared by insertSlackLog and slackRefreshToken,
    ''' which each clear its parameters before adding their own.
    ''' </summary>
    Private d As New DAL
    Private u As New Utilities
    Private f As New Functions

    Private ReadOnly jsonSer As New Framework.Converters.WJsonSerializer
    Private ReadOnly timeFormat As String = "yyyy'-'MM'-'dd'T'HH':'mm':'ssZ"
    ''' <summary>
    ''' Decrypted bearer token sent in the Authorization header of every request; stays unset under
    ''' the connection-string-only constructor.
    ''' </summary>
    Private slackBotUserOAuthToken As String
    Private slackBotUserRefreshToken As String
    ''' <summary>
    ''' Held in local time for the timeZoneIndex given to the constructor, so slackTestAuthToken
    ''' must compare it against a value converted the same way.
    ''' </summary>
    Private slackBotUserOAuthTokenExpiration As Date
    ''' <summary>
    ''' clientID, clientSecret and slackAdminHandlerURL are chosen together in the constructors,
    ''' either all production or all beta.
    ''' </summary>
    Private clientID As String
    Private clientSecret As String
    Private slackAdminHandlerURL As String
    ''' <summary>
    ''' Zero unless the key-based constructor ran; insertSlackLog falls back to its passed company
    ''' key while this is zero.
    ''' </summary>
    Private companyKey As Long

    Const SLACK_BASE_URL As String = "https://slack.com/api/"

    ''' <summary>
    ''' Scopes handed back by slackGetKeys alongside the client credentials; no request in this
    ''' class sends them.
    ''' </summary>
    Const SLACK_SCOPE As String = "channels:manage,channels:read,chat:write,chat:write.customize,chat:write.public,commands,groups:write,im:write,incoming-webhook,users:read,users:read.email,app_mentions:read,channels:history,groups:history,im:history,mpim:history,channels:join"
    Const CLIENT_ID As String = "YOUR_SLACK_CLIENT_ID"
    Const CLIENT_SECRET As String = "YOUR_SLACK_CLIENT_SECRET"
    Const CLIENT_ID_BETA As String = "YOUR_SLACK_BETA_CLIENT_ID"
    Const CLIENT_SECRET_BETA As String = "YOUR_SLACK_BETA_CLIENT_SECRET"
    Const ADMIN_URL As String = "https://padmin.vendor.example/platinum/services/slackadminhandler.aspx"
    Const ADMIN_URL_BETA As String = "https://api.vendor.example/platinum/services/slackadminhandler.aspx"

#Region "Initialization"
    ''' <summary>
    ''' Sets up data access and credentials only; no token is loaded, so only calls that need no
    ''' stored token are meaningful on an instance built this way.
    ''' </summary>
    Public Sub New(Optional ByVal connectionString As String = "")
        d = getDAL(connectionString)

        clientID = CLIENT_ID
        clientSecret = CLIENT_SECRET
        slackAdminHandlerURL = ADMIN_URL
        ' A missing or blank setting counts as 0, so only an explicit 1 switches all three values
        ' to the beta set.
        If u.OverrideBlank(u.GetAppSetting("SlackDevMode"), 0, "") = 1 Then
            clientID = CLIENT_ID_BETA
            clientSecret = CLIENT_SECRET_BETA
            slackAdminHandlerURL = ADMIN_URL_BETA
        End If
    End Sub

    ''' <summary>
    ''' Reads the company row, decrypts both tokens and converts the stored expiration into local
    ''' time; any failure, including a missing token, is rethrown as a plain Exception carrying only
    ''' the message.
    ''' </summary>
    Public Sub New(ByVal key As Long, ByVal timeZoneIndex As Long, Optional ByVal connectionString As String = "")
        companyKey = key

        Try
            Dim row As DataRow = f.GetCompanyRow(companyKey)

            ' Checks the raw stored column before decrypting, so a company with no Slack
            ' connection fails construction instead of yielding an instance with no token.
            If u.OverrideNull(row("SlackBotUserOAuthToken")) = "" Then
                Throw New Exception("Missing Slack API Connection Information")
            End If

            ' Falls back to "notoken" when decryption yields blank, so the bearer header never
            ' goes out empty from this path.
            slackBotUserOAuthToken = u.OverrideBlank(u.Decrypt(row("SlackBotUserOAuthToken"), True), "notoken")
            slackBotUserRefreshToken = u.Decrypt(row("SlackBotUserRefreshToken"), True)
            slackBotUserOAuthTokenExpiration = u.ToLocalTime(row("SlackBotUserOAuthTokenExpiration"), timeZoneIndex)

            clientID = CLIENT_ID
            clientSecret = CLIENT_SECRET
            slackAdminHandlerURL = ADMIN_URL
            If u.OverrideBlank(u.GetAppSetting("SlackDevMode"), 0, "") = 1 Then
                clientID = CLIENT_ID_BETA
                clientSecret = CLIENT_SECRET_BETA
                slackAdminHandlerURL = ADMIN_URL_BETA
            End If

            d = getDAL(connectionString)
        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' A non-empty string gives a DAL bound to that connection; an empty one uses the DAL's
    ''' parameterless constructor.
    ''' </summary>
    Private Function getDAL(Optional ByVal connectionString As String = "") As DAL
        If connectionString.Length > 0 Then
            Return New DAL(connectionString)
        Else
            Return New DAL
        End If
    End Function
#End Region

#Region "Base Calls"

    ''' <summary>
    ''' GET requests and the OAuth endpoint send postData as a form-encoded body; every other call
    ''' serializes req as JSON. A failed send is retried once with the same inputs, then the last
    ''' exception's message is parsed as a JSON Slack reply, and only if that parse fails is a
    ''' SlackException thrown.
    ''' </summary>
    Private Function sendSlackRequest(ByVal req As ASObject, ByVal url As String, Optional ByVal postData As String = "", Optional ByVal methodType As HTTPService.HTTPMethod = HTTPService.HTTPMethod.HTTP_POST) As SlackResponse
        Dim contentType As String = "application/json"
        Dim respData As ASObject
        Dim errorData As New ASObject

        ' Logs before sending, with the token masked, so every API call leaves a log row even when
        ' the send then fails.
        insertSlackLog(0, 0, "sendSlackRequest", "", "", "", "Authorization: Bearer [hidden]-" & jsonSer.SerializeASObject(req, "yyyy'-'MM'-'dd'T'HH':'mm':'ss") & "~" & url)

        ' The OAuth exchange authenticates with client credentials in the body, so the stored
        ' token is blanked here; the field keeps that empty value afterwards unless
        ' slackRefreshToken succeeds and reassigns it.
        If InStr(url, "https://slack.com/api/oauth.v2.access") > 0 Then slackBotUserOAuthToken = ""

        Try
            If methodType = HTTPService.HTTPMethod.HTTP_GET Or InStr(url, "https://slack.com/api/oauth.v2.access") > 0 Then
                respData = jsonSer.DeserializeObject(HTTPService.Send(url, postData, methodType, "application/x-www-form-urlencoded", "Authorization: Bearer " & slackBotUserOAuthToken))
            Else
                respData = jsonSer.DeserializeObject(HTTPService.Send(url, jsonSer.SerializeASObject(req, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"), methodType, contentType, "Authorization: Bearer " & slackBotUserOAuthToken))
            End If

            Return New SlackResponse(respData)
        Catch ex As Exception
            Try
                If methodType = HTTPService.HTTPMethod.HTTP_GET Or InStr(url, "https://slack.com/api/oauth.v2.access") > 0 Then
                    respData = jsonSer.DeserializeObject(HTTPService.Send(url, postData, methodType, "application/x-www-form-urlencoded", "Authorization: Bearer " & slackBotUserOAuthToken))
                Else
                    respData = jsonSer.DeserializeObject(HTTPService.Send(url, jsonSer.SerializeASObject(req, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"), methodType, contentType, "Authorization: Bearer " & slackBotUserOAuthToken))
                End If
                Return New SlackResponse(respData)
            Catch exx As Exception
                Try
                    ' Treats the error text as a Slack JSON body; when it is not JSON, the inner
                    ' catch reports the parse failure's message under UNKNOWN_SLACK_CONNECT_ERROR.
                    Return New SlackResponse(jsonSer.DeserializeObject(exx.Message))
                Catch exxx As Exception
                    errorData.Add("error", "UNKNOWN_SLACK_CONNECT_ERROR")
                    errorData.Add("error_message", exxx.Message)

                    Throw New SlackException(errorData)
                End Try
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Returns the app credentials, scope list and admin handler URL chosen at construction, with
    ''' no network call.
    ''' </summary>
    Public Function slackGetKeys() As SlackResponse
        Dim keyData As New ASObject From {
            {"client_id", clientID},
            {"client_secret", clientSecret},
            {"scope", SLACK_SCOPE},
            {"slackAdminHandlerURL", slackAdminHandlerURL}
        }

        Try
            Return New SlackResponse(keyData)
        Catch ex As SlackException
            Return New SlackResponse(ex.status)
        End Try
    End Function

    ''' <summary>
    ''' Calls auth.test only when the stored expiration falls before one hour from now, both in
    ''' local time. Example: at 12:00 UTC the cutoff is 13:00 UTC converted; an expiration of 12:30
    ''' triggers the test, while 15:00 returns ok=true without contacting Slack.
    ''' </summary>
    Public Function slackTestAuthToken(ByVal timeZoneIndex As Long) As SlackResponse
        Dim URL = "https://slack.com/api/auth.test"
        Dim respData As SlackResponse
        Dim errorData As New ASObject
        Dim postData As String = ""

        Try
            Dim req As New ASObject

            If slackBotUserOAuthTokenExpiration < u.ToLocalTime(Now.ToUniversalTime.AddHours(1), timeZoneIndex) Then
                postData &= "token=" & slackBotUserOAuthToken
                respData = sendSlackRequest(req, URL, postData)

                ' On invalid_auth or token_expired the refresh result replaces the test result, so
                ' the caller sees whether the refresh worked; other errors are returned as they
                ' are.
                If respData.hasError Then
                    If respData.resp("error") = "invalid_auth" Or respData.resp("error") = "token_expired" Then
                        'refresh the token
                        respData = slackRefreshToken(timeZoneIndex)
                    End If
                End If
            Else
                errorData.Add("ok", True)
                Return New SlackResponse(errorData)
            End If

            Return respData
        Catch ex As SlackException
            Return New SlackResponse(ex.status)
        End Try
    End Function

    ''' <summary>
    ''' Posts {text} as JSON to a caller-supplied response URL rather than a fixed API endpoint; the
    ''' bearer header is still attached.
    ''' </summary>
    Public Function respondToShortcut(ByVal url As String, ByVal text As String) As SlackResponse
        Dim respData As SlackResponse
        Dim errorData As New ASObject
        Dim postData As String = ""

        Try
            Dim req As New ASObject

            req.Add("text", text)

            respData = sendSlackRequest(req, url, "", HTTPService.HTTPMethod.HTTP_POST)

            Return respData
        Catch ex As SlackException
            Return New SlackResponse(ex.status)
        End Try
    End Function

    ''' <summary>
    ''' The view arrives as a JSON string and is parsed first so it nests in the request as an
    ''' object, not as a quoted string. The request is logged here and again inside
    ''' sendSlackRequest.
    ''' </summary>
    Public Function openModal(ByVal triggerID As String, ByVal view As String) As SlackResponse
        Dim URL = "https://slack.com/api/views.open"
        Dim respData As SlackResponse
        Dim errorData As New ASObject
        Dim postData As String = ""

        Try
            Dim req As New ASObject

            req.Add("trigger_id", triggerID)

            req.Add("view", jsonSer.DeserializeObject(view))

            insertSlackLog(0, 0, "openModal", "", "", "", jsonSer.SerializeASObject(req, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"))

            respData = sendSlackRequest(req, URL, "", HTTPService.HTTPMethod.HTTP_POST)

            Return respData
        Catch ex As SlackException
            Return New SlackResponse(ex.status)
        End Try
    End Function

    ''' <summary>
    ''' Exchanges an OAuth code: the code goes in the query string and the client credentials in the
    ''' form body, taking the OAuth branch of sendSlackRequest.
    ''' </summary>
    Public Function slackGetAuthToken(ByVal code As String) As SlackResponse
        Dim URL = "https://slack.com/api/oauth.v2.access"
        Dim respData As SlackResponse
        Dim errorData As New ASObject
        Dim postData As String = ""

        Try
            Dim req As New ASObject

            URL &= "?code=" & code

            postData &= "client_id=" & clientID
            postData &= "&client_secret=" & clientSecret

            respData = sendSlackRequest(req, URL, postData)

            Return respData
        Catch ex As SlackException
            Return New SlackResponse(ex.status)
        End Try
    End Function

    ''' <summary>
    ''' Uses the stored refresh token to get a new token pair. On success it first persists the
    ''' encrypted tokens and a UTC expiration for companyKey, then updates the in-memory fields, so
    ''' later calls on this instance use the new token.
    ''' </summary>
    Public Function slackRefreshToken(ByVal timeZoneIndex As Long) As SlackResponse
        Dim URL = "https://slack.com/api/oauth.v2.access"
        Dim respData As SlackResponse
        Dim errorData As New ASObject
        Dim postData As String = ""

        Try
            Dim req As New ASObject

            postData &= "client_id=" & clientID
            postData &= "&client_secret=" & clientSecret
            postData &= "&grant_type=refresh_token"
            postData &= "&refresh_token=" & slackBotUserRefreshToken

            respData = sendSlackRequest(req, URL, postData)

            If Not respData.hasError Then
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@SlackBotUserOAuthToken", u.Encrypt(respData.resp("access_token"), True))
                d.AddParameter("@SlackBotUserRefreshToken", u.Encrypt(respData.resp("refresh_token"), True))
                ' Expiration is now plus expires_in seconds, stored in UTC; for example, 43200
                ' seconds stores a time 12 hours ahead, while the field below holds the same
                ' instant in local time.
                d.AddParameter("@SlackBotUserOAuthTokenExpiration", Now.ToUniversalTime.AddSeconds(respData.resp("expires_in")))
                d.ExecNonQuery("sptPreferenceUpdateSlack")

                slackBotUserOAuthToken = respData.resp("access_token")
                slackBotUserRefreshToken = respData.resp("refresh_token")
                slackBotUserOAuthTokenExpiration = u.ToLocalTime(Now.ToUniversalTime.AddSeconds(respData.resp("expires_in")), timeZoneIndex)
            End If

            Return respData
        Catch ex As SlackException
            Return New SlackResponse(ex.status)
        End Try
    End Function

#End Region

#Region "Slack Message"

    ''' <summary>
    ''' When no channel ID is given, the channel name is resolved first and its lookup error is
    ''' returned as is. The companyKey parameter plays no part; logging uses the field.
    ''' </summary>
    Public Function createSlackMessage(ByVal companyKey As Long, ByVal userID As String, ByVal channelID As String, ByVal channelName As String, ByVal userIcon As String, ByVal subject As String, ByVal message As String, ByVal slackThreadTS As String) As SlackResponse
        Dim URL = "https://slack.com/api/chat.postMessage"
        Dim respData As SlackResponse
        Dim errorData As New ASObject

        Try
            Dim req As New ASObject

            If channelID = "" Then
                respData = getSlackChannelIDFromChannelName(channelName)

                If respData.hasError Then
                    errorData.Add("error", respData.resp("error"))
                    errorData.Add("error_message", respData.resp("error_message"))
                    Return New SlackResponse(errorData)
                Else
                    channelID = respData.current_id
                End If
            End If

            req.Add("channel", channelID)

            ' The text field holds a subject or a short preview. With no subject, a 25-character
            ' message becomes its first 20 characters plus "...", and a 20-character message is
            ' sent whole.
            If subject.Length > 0 Then
                req.Add("text", subject)
            Else
                If message.Length > 20 Then
                    req.Add("text", message.Substring(0, 20) & "...")
                Else
                    req.Add("text", message)
                End If
            End If

            ' blocks is set to the JSON string from formatMessageForBlocks, not to a nested array.
            req.Add("blocks", formatMessageForBlocks(message))
            req.Add("username", userID)
            req.Add("icon_url", userIcon)
            ' Only a non-blank thread timestamp is sent, so an empty one posts a new top-level
            ' message instead of a reply.
            If u.OverrideBlank(slackThreadTS) <> "" Then req.Add("thread_ts", slackThreadTS)

            respData = sendSlackRequest(req, URL)

            Return respData
        Catch ex As SlackException
            Return New SlackResponse(ex.status)
        End Try
    End Function
#End Region

#Region "Slack Channel"

    ''' <summary>
    ''' The name is normalized with safeSlackChannelName before creation; the reply is reduced to
    ''' just the channel object or to the error and error_message pair.
    ''' </summary>
    Public Function createSlackChannel(ByVal name As String) As SlackResponse
        Dim URL = "https://slack.com/api/conversations.create"
        Dim respData As SlackResponse
        Dim errorData As New ASObject

        Try
            Dim req As New ASObject

            req.Add("name", safeSlackChannelName(name))

            respData = sendSlackRequest(req, URL)

            If respData.hasError Then
                errorData.Add("error", respData.resp("error"))
                errorData.Add("error_message", respData.resp("error_message"))
                Return New SlackResponse(errorData)
            End If

            errorData.Add("channel", respData.resp("channel"))

            Return New SlackResponse(errorData)
        Catch ex As SlackException
            Return New SlackResponse(ex.status)
        End Try
    End Function

    ''' <summary>
    ''' Resolves the channel ID from the name when none is given, then returns only the members
    ''' array from conversations.members.
    ''' </summary>
    Public Function getSlackUsersByChannel(ByVal channelName As String, Optional ByVal channelID As String = "") As SlackResponse
        Dim URL = "https://slack.com/api/conversations.members"
        Dim respData As SlackResponse
        Dim errorData As New ASObject
        Dim postData As String = ""
        Dim usersArr As Array

        Try
            Dim req As New ASObject

            If channelID = "" Then
                respData = getSlackChannelIDFromChannelName(channelName)
                If respData.hasError Then Return respData

                channelID = respData.resp("current_id")
            End If

            ' Guards the request when the lookup reply had no current_id, so an empty channel is
            ' never queried.
            If channelID = "" Then
                errorData.Add("error", "channel_missing")
                errorData.Add("error_message", "Unable to find the channel")

                Return New SlackResponse(errorData)
            End If

            URL &= "?channel=" & channelID
            respData = sendSlackRequest(req, URL, postData, HTTPService.HTTPMethod.HTTP_GET)

            If respData.hasError Then
                errorData.Add("error", respData.resp("error"))
                errorData.Add("error_message", respData.resp("error_message"))
                Return New SlackResponse(errorData)
            End If

            usersArr = respData.resp("members")
            Dim usersStr As String = ""
            errorData.Add("members", usersArr)

            Return New SlackResponse(errorData)
        Catch ex As SlackException
            Return New SlackResponse(ex.status)
        End Try
    End Function

    ''' <summary>
    ''' Fetches users.list with a single GET and returns only its members array.
    ''' </summary>
    Public Function getSlackUserList() As SlackResponse
        Dim URL = "https://slack.com/api/users.list"
        Dim respData As SlackResponse
        Dim errorData As New ASObject
        Dim postData As String = ""
        Dim membersArr As Array

        Try
            Dim req As New ASObject

            respData = sendSlackRequest(req, URL, postData, HTTPService.HTTPMethod.HTTP_GET)

            If respData.hasError Then
                errorData.Add("error", respData.resp("error"))
                errorData.Add("error_message", respData.resp("error_message"))
                Return New SlackResponse(errorData)
            End If

            errorData.Add("members", respData.resp("members"))

            Return New SlackResponse(errorData)
        Catch ex As SlackException
            Return New SlackResponse(ex.status)
        End Try
    End Function

    ''' <summary>
    ''' Looks up one user by Slack ID through users.info and returns only the user object.
    ''' </summary>
    Public Function getSlackUserByUserID(ByVal userID As String) As SlackResponse
        Dim URL = "https://slack.com/api/users.info"
        Dim respData As SlackResponse
        Dim errorData As New ASObject
        Dim slackUser As ASObject
        Dim postData As String = ""

        Try
            Dim req As New ASObject

            URL &= "?user=" & userID
            respData = sendSlackRequest(req, URL, postData, HTTPService.HTTPMethod.HTTP_GET)

            If respData.hasError Then
                errorData.Add("error", respData.resp("error"))
                errorData.Add("error_message", respData.resp("error_message"))
                Return New SlackResponse(errorData)
            End If

            slackUser = respData.resp("user")

            errorData.Add("user", slackUser)

            Return New SlackResponse(errorData)
        Catch ex As SlackException
            Return New SlackResponse(ex.status)
        End Try
    End Function

    ''' <summary>
    ''' Fetches users.list and scans members for an exact match on the name field; the first match
    ''' is returned under "member". A null members array or no match gives user_missing.
    ''' </summary>
    Public Function getSlackUserByUserName(ByVal userName As String) As SlackResponse
        Dim URL = "https://slack.com/api/users.list"
        Dim respData As SlackResponse
        Dim errorData As New ASObject
        Dim membersArr As Array
        Dim postData As String = ""

        Try
            Dim req As New ASObject

            respData = sendSlackRequest(req, URL, postData, HTTPService.HTTPMethod.HTTP_GET)

            If respData.hasError Then
                errorData.Add("error", respData.resp("error"))
                errorData.Add("error_message", respData.resp("error_message"))
                Return New SlackResponse(errorData)
            End If

            membersArr = respData.resp("members")

            If Not membersArr Is Nothing Then
                For i As Integer = 0 To membersArr.Length - 1
                    If membersArr(i)("name") = userName Then
                        errorData.Add("member", membersArr(i))

                        Return New SlackResponse(errorData)
                    End If
                Next
            End If

            errorData.Add("error", "user_missing")
            errorData.Add("error_message", "Unable to find the user")

            Return New SlackResponse(errorData)
        Catch ex As SlackException
            Return New SlackResponse(ex.status)
        End Try
    End Function

    ''' <summary>
    ''' The channel name is normalized before lookup, then the resolved ID and member ID are handed
    ''' to addUserToTeam.
    ''' </summary>
    Public Function addSlackUsersToTeam(ByVal channelName As String, ByVal slackMemberID As String, Optional ByVal channelID As String = "") As SlackResponse
        Dim respData As SlackResponse

        Try
            If channelID = "" Then
                respData = getSlackChannelIDFromChannelName(safeSlackChannelName(channelName))
                If respData.hasError Then Return respData
                channelID = respData.resp("current_id")
            End If

            respData = addUserToTeam(channelID, slackMemberID)

            Return respData
        Catch ex As SlackException
            Return New SlackResponse(ex.status)
        End Try
    End Function

    ''' <summary>
    ''' The first argument is sent as Slack's channel field, so callers must pass a channel ID;
    ''' addSlackUsersToTeam does so. The token goes in the body in addition to the bearer header.
    ''' </summary>
    Public Function addUserToTeam(ByVal channelName As String, ByVal users As String) As SlackResponse
        Dim URL = "https://slack.com/api/conversations.invite"
        Dim respData As SlackResponse
        Dim errorData As New ASObject

        Try
            Dim req As New ASObject

            req.Add("channel", channelName)
            req.Add("token", slackBotUserOAuthToken)
            req.Add("users", users)

            respData = sendSlackRequest(req, URL)

            Return respData
        Catch ex As SlackException
            Return New SlackResponse(ex.status)
        End Try
    End Function
#End Region

#Region "Slack User"

    ''' <summary>
    ''' Looks up the given value through users.info and returns the user's id as current_id, or
    ''' user_missing when the id is blank.
    ''' </summary>
    Public Function getUserID(ByVal userName As String) As SlackResponse
        Dim URL = "https://slack.com/api/users.info"
        Dim respData As SlackResponse
        Dim errorData As New ASObject
        Dim postData As String = ""

        Try
            Dim req As New ASObject

            URL &= "?user=" & userName
            respData = sendSlackRequest(req, URL, postData, HTTPService.HTTPMethod.HTTP_GET)

            If respData.hasError Then
                errorData.Add("error", respData.resp("error"))
                errorData.Add("error_message", respData.resp("error_message"))
                Return New SlackResponse(errorData)
            End If

            Dim userID As String = u.OverrideBlank(respData.resp("user")("id"))

            If userID.Length > 0 Then
                errorData.Add("current_id", userID)

                Return New SlackResponse(errorData)
            Else
                errorData.Add("error", "user_missing")
                errorData.Add("error_message", "Unable to find the user")

                Return New SlackResponse(errorData)
            End If
        Catch ex As SlackException
            Return New SlackResponse(ex.status)
        End Try
    End Function
#End Region

#Region "Slack Conversation"

    ''' <summary>
    ''' isCollecting is both the loop flag and the result: "" keeps paging, "N/A" stops, and a
    ''' channel ID returns at once. Names are compared after normalizing both sides, so "Sales Team"
    ''' matches a channel named "sales_team".
    ''' </summary>
    Public Function getSlackChannelIDFromChannelName(ByVal channelName As String) As SlackResponse
        Dim respData As SlackResponse
        Dim cursor As String = ""
        Dim errorData As New ASObject

        Dim isCollecting As String = ""

        Do While isCollecting = ""
            ' callSlackConversations does not filter by channelName; matching happens only in the
            ' loop below.
            respData = callSlackConversations(channelName, cursor)

            If respData.hasError Then
                errorData.Add("error", respData.resp("error"))
                ' Falls back to the error code when Slack gives no error_message, so callers
                ' always get a readable message.
                errorData.Add("error_message", u.OverrideBlank(respData.resp("error_message"), respData.resp("error")))
                isCollecting = "N/A"
                Return New SlackResponse(errorData)
            Else
                Dim channelsArr As Array = respData.resp("channels")

                For i As Integer = 0 To channelsArr.Length - 1
                    If safeSlackChannelName(channelsArr(i)("name")) = safeSlackChannelName(channelName) Then
                        isCollecting = channelsArr(i)("id")
                        errorData.Add("current_id", isCollecting)

                        Return New SlackResponse(errorData)
                    End If
                Next

                ' A missing response_metadata or an empty next_cursor marks the last page;
                ' otherwise the cursor carries into the next request.
                If Not respData.resp("response_metadata") Is Nothing Then
                    If u.OverrideBlank(respData.resp("response_metadata")("next_cursor")).Length > 0 Then
                        cursor = respData.resp("response_metadata")("next_cursor")
                    Else
                        isCollecting = "N/A"
                    End If
                Else
                    isCollecting = "N/A"
                End If
            End If
        Loop

        errorData.Add("error", "channel_missing")
        errorData.Add("error_message", "Unable to find the channel")

        Return New SlackResponse(errorData)
    End Function

    ''' <summary>
    ''' Returns the conversations.info reply unchanged, without reducing it.
    ''' </summary>
    Public Function getSlackConversationByChannelID(ByVal channelID As String) As SlackResponse
        Dim URL = "https://slack.com/api/conversations.info"
        Dim respData As SlackResponse
        Dim errorData As New ASObject
        Dim postData As String = ""

        Try
            Dim req As New ASObject

            URL &= "?channel=" & channelID
            respData = sendSlackRequest(req, URL, postData, HTTPService.HTTPMethod.HTTP_GET)

            Return respData
        Catch ex As SlackException
            Return New SlackResponse(ex.status)
        End Try
    End Function

    ''' <summary>
    ''' Requests up to 1000 channels per page and excludes archived ones, so archived channels can
    ''' never match a name lookup. The cursor is added only after the first page.
    ''' </summary>
    Private Function callSlackConversations(ByVal channelName As String, Optional ByVal cursor As String = "") As SlackResponse
        Dim URL = "https://slack.com/api/conversations.list"
        Dim respData As SlackResponse
        Dim errorData As New ASObject
        Dim postData As String = ""

        Try
            Dim req As New ASObject

            URL &= "?limit=1000&exclude_archived=1"

            If cursor.Length > 0 Then
                URL &= "&cursor=" & cursor
            End If

            respData = sendSlackRequest(req, URL, postData, HTTPService.HTTPMethod.HTTP_GET)

            Return respData
        Catch ex As SlackException
            Return New SlackResponse(ex.status)
        End Try
    End Function
#End Region

#Region "Format Functions"
    ''' <summary>
    ''' Turns HTML into Slack text: paragraph and break tags become newlines, every other tag is
    ''' stripped, and the result is wrapped in a one-element block array serialized to JSON.
    ''' </summary>
    Public Function formatMessageForBlocks(ByVal message As String) As String
        Dim formattedBlock As String = message

        ' Runs before the plain <br> rule so an empty paragraph gives one newline; otherwise
        ' "<p><br></p>" would become two newlines after <p> was also replaced.
        formattedBlock = formattedBlock.Replace("<p><br></p>", Environment.NewLine)
        formattedBlock = formattedBlock.Replace("<br>", Environment.NewLine)
        formattedBlock = formattedBlock.Replace("<p>", Environment.NewLine)
        formattedBlock = formattedBlock.Replace("<br/>", Environment.NewLine)
        ' The lazy match removes each tag separately, so "<b>Hi</b>" becomes "Hi" and leftover
        ' closing tags such as </p> disappear.
        formattedBlock = Regex.Replace(formattedBlock, "<.*?>", String.Empty)

        Dim blockObj As New ASObject
        Dim blockDetailObj As New ASObject

        ' Slack caps a section's text at 3000 characters, so longer text goes in a single markdown
        ' block instead of a section holding an mrkdwn text object.
        If formattedBlock.Length > 3000 Then
            blockDetailObj.Add("type", "markdown")
            blockDetailObj.Add("text", formattedBlock)

            Dim blocksArr As New ArrayList
            blocksArr.Add(blockDetailObj)

            Return jsonSer.SerializeArray(blocksArr.ToArray)
        Else
            blockDetailObj.Add("type", "mrkdwn")
            blockDetailObj.Add("text", formattedBlock)

            blockObj.Add("type", "section")
            blockObj.Add("text", blockDetailObj)

            Dim blocksArr As New ArrayList
            blocksArr.Add(blockObj)

            Return jsonSer.SerializeArray(blocksArr.ToArray)
        End If
    End Function

    ''' <summary>
    ''' Every character other than ASCII letters, digits, underscore and hyphen becomes an
    ''' underscore, then the result is lowercased, so "Q3 Launch!" becomes "q3_launch_". Length is
    ''' not limited.
    ''' </summary>
    Public Function safeSlackChannelName(ByVal fileName As String) As String
        Return Regex.Replace(fileName, "[^a-zA-Z0-9_-]", "_").ToLower
    End Function
#End Region

#Region "Inserts"
    ''' <summary>
    ''' Writes one row through sptSlackLogInsert using the shared DAL, whose parameters are cleared
    ''' first because slackRefreshToken uses the same DAL.
    ''' </summary>
    Public Sub insertSlackLog(ByVal userKey As Long, Optional ByVal passedCompanyKey As Long = 0, Optional ByVal topic As String = "", Optional ByVal slackUserID As String = "", Optional ByVal slackTeamID As String = "", Optional ByVal direction As String = "", Optional ByVal message As String = "", Optional ByVal errorMessage As String = "", Optional ByVal projectKey As Long = 0)
        d.RemoveParameters()
        ' Prefers the instance's company key; only when that is zero, as under the
        ' connection-string-only constructor, is the passed key used.
        d.AddParameter("@CompanyKey", IIf(u.OverrideBlank(companyKey) = 0, passedCompanyKey, companyKey))
        d.AddParameter("@LoggedUserKey", userKey)
        d.AddParameter("@ProjectKey", projectKey)
        d.AddParameter("@Topic", topic)
        d.AddParameter("@SlackUserID", slackUserID)
        d.AddParameter("@SlackTeamID", slackTeamID)
        d.AddParameter("@Direction", direction)
        d.AddParameter("@Message", message)
        d.AddParameter("@ErrorMessage", errorMessage)

        d.ExecNonQuery("sptSlackLogInsert")
    End Sub
#End Region


End Class
