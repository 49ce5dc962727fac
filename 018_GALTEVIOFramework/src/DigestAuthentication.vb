' Implements HTTP Digest authentication (MD5, qop "auth") for a single web request. authenticated
' is the entry point. With no Authorization header it sends a 401 challenge that carries a nonce.
' With a Digest header it parses the parameters, loads the user's stored password through the DAL,
' recomputes the expected response and checks both that response and the nonce. The nonce is never
' stored: nonceValue rebuilds it from the client address, the day of the month and a secret, so
' the challenge and the check must see the same inputs. Read companyKey and userKey only after
' authenticated has returned True.
Option Explicit On
Option Compare Binary
Imports System.Web

Public Class DigestAuthentication
    Private request As HttpRequest
    Private response As HttpResponse
    Private u As New Utilities
    Private d As New DAL
    Private crypt As New Encryptor
    ''' <summary>
    ''' Secret mixed into every nonce hash; changing it makes every outstanding challenge fail the
    ''' nonce check.
    ''' </summary>
    Private cryptKey As String = "YOUR_NONCE_SECRET"
    ''' <summary>
    ''' Set only by a successful authenticateDigest, so it stays 0 after any failed attempt.
    ''' </summary>
    Private _companyKey As Long
    Private _userKey As Long

    Public Sub New(ByRef request As HttpRequest, ByRef response As HttpResponse)

        Me.request = request
        Me.response = response

    End Sub
    Public ReadOnly Property companyKey() As Long
        Get
            Return _companyKey
        End Get
    End Property
    Public ReadOnly Property userKey() As Long
        Get
            Return _userKey
        End Get
    End Property

    ''' <summary>
    ''' Only a missing header produces a challenge. A header with no space, or a scheme other than
    ''' Digest, returns False without writing any 401 or WWW-Authenticate header.
    ''' </summary>
    Public Function authenticated() As Boolean
        'check for authentication parameters
        If IsNothing(request.Headers("Authorization")) Then
            sendAuthenticateRequest()
            Return False
        Else
            Dim firstSpace As Long = request.Headers("Authorization").IndexOf(" ")
            If firstSpace >= 0 Then
                ' The scheme is compared case-insensitively, so "Digest username=..." and "DIGEST
                ' username=..." both reach authenticateDigest.
                If u.OverrideBlank(request.Headers("Authorization")).Substring(0, firstSpace).ToLower = "digest" Then
                    Return authenticateDigest()
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Writes the challenge and status 401. The nonce given here is checked against a fresh
    ''' nonceValue call when the reply arrives.
    ''' </summary>
    Private Sub sendAuthenticateRequest()
        Dim wwwAuthenticate As String = "Digest realm=""Evrebex"""
        wwwAuthenticate = wwwAuthenticate & ", nonce=""" & nonceValue() & """"
        wwwAuthenticate = wwwAuthenticate & ", algorithm=""" & "MD5" & """"
        wwwAuthenticate = wwwAuthenticate & ", qop=""" & "auth" & """"
        wwwAuthenticate = wwwAuthenticate & ", stale=" & "FALSE"

        With response
            .AppendHeader("WWW-Authenticate", wwwAuthenticate)
            .AppendHeader("Cache-Control", "no-cache")
            .ContentType = "text/xml"
            .StatusCode = 401
        End With
    End Sub
    Private Function authenticateDigest() As Boolean
        Dim httpMethod As String = ""
        Dim jwtRealmFromHeader As String = ""
        Dim jwtUriFromHeader As String = ""
        Dim jwtUsernameFromHeader As String = ""
        Dim jwtNonceFromHeader As String = ""
        Dim jwtCnonceFromHeader As String = ""
        Dim jwtNonceCountFromHeader As String = ""
        Dim jwtQopFromHeader As String = ""
        Dim jwtResponseFromHeader As String = ""
        Dim jwtAlgorithmFromHeader As String
        'check for digest

        Dim currentPasswordValue As String
        Dim computedResponse As String
        Dim creds As String = request.Headers("Authorization")
        Dim firstSpace As Long = creds.IndexOf(" ")
        ' Takes everything after the first space and splits it on commas, e.g. " username=\"u1\",
        ' nc=00000001" gives " username=\"u1\"" and " nc=00000001".
        Dim credlist() As String = u.OverrideBlank(creds).Substring(firstSpace).Split(",")
        Dim credcolon() As String
        Dim credkey As String
        Dim credvalue As String
        For i As Long = 0 To credlist.Length - 1
            ' A limit of 2 keeps any '=' inside the value, so a nonce ending in "==" stays whole.
            credcolon = credlist(i).Split(New Char() {"="c}, 2)
            If credcolon.Length = 2 Then
                credvalue = credcolon(1)
                ' Strips the quotes: "\"abc\"" becomes Mid(…, 2, 3) = "abc". A value with only an
                ' opening quote loses just that quote.
                If credvalue.StartsWith("""") Then
                    If credvalue.EndsWith("""") Then
                        credvalue = Mid(credvalue, 2, credvalue.Length - 2)
                    Else
                        credvalue = Mid(credvalue, 2, credvalue.Length - 1)
                    End If
                End If
                ' Keys are trimmed and lowercased, so " Username" matches. Unknown keys are
                ' ignored.
                Select Case credcolon(0).ToLower.Trim '??Assumption: we'll never find double quote within a quoted value.
                    Case "realm"
                        jwtRealmFromHeader = credvalue
                    Case "username"
                        jwtUsernameFromHeader = credvalue
                    Case "uri"
                        jwtUriFromHeader = credvalue
                    Case "nonce"
                        jwtNonceFromHeader = credvalue
                    Case "cnonce"
                        jwtCnonceFromHeader = credvalue
                    Case "nc"
                        jwtNonceCountFromHeader = credvalue
                    Case "qop"
                        jwtQopFromHeader = credvalue
                    Case "response"
                        jwtResponseFromHeader = credvalue
                    Case "algorithm"
                        jwtAlgorithmFromHeader = credvalue
                End Select
            End If
        Next
        d.RemoveParameters()
        d.AddParameter("@UserID", jwtUsernameFromHeader)
        Dim userRow As DataRow = d.ExecuteDataRow("sptUserGetByID")
        ' An unknown user gets a new challenge rather than a bare False.
        If userRow Is Nothing Then
            sendAuthenticateRequest()
            Return False
        Else
            ' The password is decrypted because HA1 needs it in plain form.
            currentPasswordValue = u.Decrypt(u.OverrideNull(userRow("Password")), True)
        End If
        httpMethod = request.HttpMethod
        Dim authOkay As Boolean
        Try
            ' HA1 = MD5(username:realm:password), using the realm the client sent back rather than
            ' the one in the challenge.
            Dim ha1 As String = crypt.MD5Hash(jwtUsernameFromHeader & ":" & jwtRealmFromHeader & ":" & currentPasswordValue, , True).ToLower
            Dim ha2 As String = crypt.MD5Hash(httpMethod & ":" & jwtUriFromHeader, , True).ToLower
            ' With no cnonce the shorter form MD5(HA1:nonce:HA2) is used. Otherwise nc, cnonce and
            ' qop are placed between the nonce and HA2.
            If String.IsNullOrEmpty(jwtCnonceFromHeader) Then
                computedResponse = crypt.MD5Hash(ha1 & ":" & jwtNonceFromHeader & ":" & ha2, , True)
            Else
                computedResponse = crypt.MD5Hash(ha1 & ":" & jwtNonceFromHeader & ":" & jwtNonceCountFromHeader & ":" & jwtCnonceFromHeader & ":" & jwtQopFromHeader & ":" & ha2, , True)
            End If

            ' The response is compared case-insensitively. A nonce issued on an earlier day, or to
            ' a different address, no longer matches, so the client is challenged again.
            If computedResponse.ToLower <> jwtResponseFromHeader.ToLower OrElse jwtNonceFromHeader <> nonceValue() Then
                sendAuthenticateRequest()
                Return False
            End If
            _userKey = userRow("UserKey")
            ' The value read from OwnerCompanyKey is passed to OverrideNull, with CompanyKey given
            ' as the alternative.
            _companyKey = u.OverrideNull(userRow("OwnerCompanyKey"), userRow("CompanyKey"))
            authOkay = True
        Catch ex As Exception
            computedResponse = ex.Message
            authOkay = False
        End Try

        Return authOkay
    End Function
    Private Function nonceValue() As String
        ' Nonce = MD5(client address : day of month : secret). Example: the same address on the
        ' 5th of two different months gets the same nonce.
        Return crypt.MD5Hash(request.ServerVariables("REMOTE_ADDR") & ":" & Now.Day & ":" & cryptKey, , True)
    End Function
End Class
