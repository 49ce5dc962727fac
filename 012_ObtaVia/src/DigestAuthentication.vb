' Performs HTTP Digest authentication for a single request. authenticated either challenges a
' client that sent no Authorization header or passes a digest header to authenticateDigest.
' authenticateDigest parses the header's name=value pairs and requires the uri to equal the raw
' URL and the nonce to equal the one nonceValue derives from the client address and the day. It
' then compares the client's response with one built by digestResponse. The HA1 hash comes from a
' per-user cache in application state, from a decrypted stored password, or from
' DORLEMEX.verifyDigest; on success companyKey and userKey are set and the HA1 is cached.
Imports System.Web
Imports com.TheSilentGroup.Fluorine

Public Class DigestAuthentication
    Private request As HttpRequest
    Private response As HttpResponse
    Private application As HttpApplicationState
    Private u As New Utilities
    Public DORLEMEX As DORLEMEXInterface
    Private crypt As New Encryptor
    ''' <summary>
    ''' Appended to the nonce input in nonceValue, so changing it makes every nonce issued so far
    ''' fail the check in authenticateDigest.
    ''' </summary>
    Private cryptKey As String = "YOUR_NONCE_SECRET_KEY"
    ''' <summary>
    ''' Both keys stay zero until a digest check succeeds; read them through the properties only
    ''' after authenticated returns True.
    ''' </summary>
    Private _companyKey As Long
    Private _userKey As Long
    ''' <summary>
    ''' DORLEMEX is not set here; the caller must assign it before any request that misses the
    ''' cache, because authenticateDigest calls it then.
    ''' </summary>
    Public Sub New(ByRef request As HttpRequest, ByRef response As HttpResponse, ByRef application As HttpApplicationState)
        Me.request = request
        Me.response = response
        Me.application = application
    End Sub
    Public ReadOnly Property companyKey As Long
        Get
            Return _companyKey
        End Get
    End Property
    Public ReadOnly Property userKey As Long
        Get
            Return _userKey
        End Get
    End Property
    ''' <summary>
    ''' With no Authorization header, a challenge is sent and False is returned. Otherwise the word
    ''' before the first space picks the scheme: "digest", in any case, goes on to
    ''' authenticateDigest, and any other scheme returns False without a challenge.
    ''' </summary>
    Public Function authenticated() As Boolean
        If IsNothing(request.Headers("Authorization")) Then
            sendAuthenticateRequest()
            Return False
        Else
            Dim tmp As Long = request.Headers("Authorization").IndexOf(" ")
            If tmp >= 0 Then
                If u.OverrideBlank(request.Headers("Authorization")).Substring(0, CInt(tmp)).ToLower = "digest" Then
                    Return authenticateDigest()
                Else
                    Return False
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Sends the current nonce with MD5 and qop auth, and marks the response as 401 and uncached.
    ''' It only sets headers and status; the caller returns False.
    ''' </summary>
    Private Sub sendAuthenticateRequest()
        Dim DAVAuth As String = "Digest realm=""Evrebex"""
        DAVAuth &= ", nonce=""" & nonceValue() & """"
        DAVAuth &= ", algorithm=""MD5"""
        DAVAuth &= ", qop=""auth"""
        DAVAuth &= ", stale=FALSE"

        With response
            .AppendHeader("WWW-Authenticate", DAVAuth)
            .AppendHeader("Cache-Control", "no-cache")
            .ContentType = "text/xml"
            .StatusCode = 401
        End With
    End Sub
    Private Function authenticateDigest() As Boolean
        Dim hdrAuth As String = request.Headers("Authorization")
        Dim tmp As Long = hdrAuth.IndexOf(" ")
        ' Drops the scheme word and splits the rest on commas. Each piece is then split at its
        ' first '=' only, so 'nonce="ab=c"' gives the name nonce and, after unquoting, the value
        ' ab=c.
        Dim params() As String = u.OverrideBlank(hdrAuth).Substring(tmp).Split(",")
        Dim pair() As String
        Dim val As String
        Dim uri As String, realm As String, nonce As String, cnonce As String, nc As String, qop As String, response As String, username As String
        For tmp = 0 To params.Length - 1
            pair = params(tmp).Split(New Char() {"="c}, 2)
            If pair.Length = 2 Then
                val = pair(1)
                ' A value with both quotes loses both. A value with only an opening quote loses
                ' just its first character.
                If val.StartsWith("""") Then
                    If val.EndsWith("""") Then
                        val = Mid(val, 2, val.Length - 2)
                    Else
                        val = Mid(val, 2, val.Length - 1)
                    End If
                End If

                ' Names are trimmed and lower-cased, so " Username" still counts. Unknown names
                ' are ignored, and a repeated name keeps its last value.
                Select Case pair(0).ToLower.Trim
                    Case "realm"
                        realm = val
                    Case "username"
                        username = val
                    Case "uri"
                        uri = val
                    Case "nonce"
                        nonce = val
                    Case "cnonce"
                        cnonce = val
                    Case "nc"
                        nc = val
                    Case "qop"
                        qop = val
                    Case "response"
                        response = val
                    Case "algorithm"
                        ' this is always MD5. No point in acknowledging what's passed.
                End Select
            End If
        Next
        ' A quoted uri may hold "," or "=", which the split above cuts; it is read whole here.
        Dim quotedUri As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(hdrAuth, "[\s,]uri\s*=\s*""([^""]*)""", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
        If quotedUri.Success Then uri = quotedUri.Groups(1).Value
        Dim Method As String = request.HttpMethod
        ' The hash of method and uri, e.g. "GET:/a.txt", is the A2 part that digestResponse folds
        ' into every expected response.
        Dim nRes As String = crypt.MD5Hash(Method & ":" & uri).ToLower
        ' This is the cache key, so usernames that differ only in case share one cached entry.
        Dim FullUserName As String = "digest:" & u.OverrideBlank(username).ToLower
        ' A stale or foreign nonce fails here and gets a fresh challenge, e.g. one issued before
        ' the day changed or to another client address.
        If u.OverrideBlank(uri) <> request.RawUrl OrElse u.OverrideBlank(nonce) <> nonceValue() Then
            sendAuthenticateRequest()
            Return False
        End If

        Try
            Dim nHA1 As String
            Dim stuff As Object
            '*- Use Authentication Cache to speed up subsequent calls.
            If Common.userTokenExpireMinutes > 0 AndAlso application(FullUserName) IsNot Nothing Then
                stuff = application(FullUserName)
                If Now <= stuff("Expires") AndAlso _
                    u.OverrideBlank(stuff("Realm")) = u.OverrideBlank(realm) AndAlso _
                    digestResponse(stuff("HA1"), nonce, nc, cnonce, qop, nRes) = u.OverrideBlank(response).ToLower Then
                    _companyKey = u.OverrideBlank(stuff("CompanyKey"), 0, "")
                    _userKey = u.OverrideBlank(stuff("UserKey"), 0, "")
                    Return True
                End If
            End If
            '*- Authenticate Server.
            nHA1 = ""
            ' In DB mode, HA1 is built here as MD5 of username:realm:password. Otherwise the whole
            ' header and method go to DORLEMEX.verifyDigest, which returns the HA1 together with
            ' the keys.
            If DORLEMEX.isDBMode Then
                Dim ro As ASObject = DORLEMEX.getUserRow(username)
                Dim secret As String = u.Decrypt(u.OverrideBlank(ro.Item("Password")), True)
                ' An empty password leaves nHA1 empty, and the test below then rejects the
                ' request.
                If secret.Length > 0 Then
                    nHA1 = crypt.MD5Hash(username & ":" & realm & ":" & secret).ToLower
                    If digestResponse(nHA1, nonce, nc, cnonce, qop, nRes) = u.OverrideBlank(response).ToLower Then
                        _userKey = ro.Item("UserKey")
                        ' The owning company key wins when it is above zero; otherwise the row's
                        ' own CompanyKey is used.
                        _companyKey = IIf(u.OverrideBlank(ro.Item("OwnerCompanyKey"), 0, "") > 0, ro.Item("OwnerCompanyKey"), ro.Item("CompanyKey"))
                    Else
                        nHA1 = ""
                    End If
                End If
            Else
                Dim rt As ASObject = DORLEMEX.verifyDigest(u.OverrideBlank(request.Headers("Authorization")), Method)
                If Not rt Is Nothing AndAlso u.OverrideBlank(rt.Item("authenticated"), False, "") Then
                    nHA1 = u.OverrideBlank(rt.Item("ha1")).ToLower
                    _userKey = u.OverrideBlank(rt.Item("userKey"), 0, "")
                    _companyKey = u.OverrideBlank(rt.Item("companyKey"), 0, "")
                End If
            End If
            ' Every failure on either path leaves nHA1 empty, so this one test decides the
            ' outcome.
            If nHA1.Length = 0 Then
                sendAuthenticateRequest()
                Return False
            Else
                ' The entry lives for userTokenExpireMinutes, e.g. 30 sets Expires to now plus 30
                ' minutes. A later full check overwrites it.
                If Common.userTokenExpireMinutes > 0 Then
                    stuff = New ASObject
                    stuff("CompanyKey") = _companyKey
                    stuff("UserKey") = _userKey
                    stuff("HA1") = nHA1
                    stuff("Realm") = u.OverrideBlank(realm)
                    stuff("Expires") = Now.AddMinutes(Common.userTokenExpireMinutes)
                    application(FullUserName) = stuff
                End If
                Return True
            End If
        Catch ex As Exception
            Dim msg As String = ex.Message
            sendAuthenticateRequest()
        End Try
    End Function
    ''' <summary>
    ''' Returns "" when A1 is empty. Without a cnonce it hashes A1:nonce:A2. With one it hashes
    ''' A1:nonce:nc:cnonce:qop:A2, e.g. nc 00000001 and qop auth. The result is lower-cased to match
    ''' the lower-cased client response.
    ''' </summary>
    Private Function digestResponse(ByVal A1 As String, ByVal nonce As String, ByVal NC As String, ByVal CNonce As String, ByVal QOP As String, ByVal A2 As String) As String
        If u.OverrideBlank(A1).Length = 0 Then
            Return ""
        Else
            If u.OverrideBlank(CNonce).Length = 0 Then
                Return crypt.MD5Hash(A1 & ":" & nonce & ":" & A2).ToLower
            Else
                Return crypt.MD5Hash(A1 & ":" & nonce & ":" & NC & ":" & CNonce & ":" & QOP & ":" & A2).ToLower
            End If
        End If
    End Function
    ''' <summary>
    ''' Stays the same for one client address throughout a day and changes when the day of the month
    ''' changes on the server clock.
    ''' </summary>
    Private Function nonceValue() As String
        Return crypt.MD5Hash(request.ServerVariables("REMOTE_ADDR") & ":" & Now.Day & ":" & cryptKey)
    End Function
End Class
