''' <summary>
''' Digest sign-in (RFC 2617, MD5, qop=auth) for the Mac WebDAV server, which hands on the
''' Authorization header, the client's address and the HTTP method it received.
''' </summary>
Public Class MacWebDAVDigestAuthentication
    ''' <summary>
    ''' Utilities, DAL and Encryptor objects are made per instance; authenticated uses d for one
    ''' user lookup and crypt for every MD5 step.
    ''' </summary>
    Private u As New Utilities
    Private d As New DAL
    Private crypt As New Encryptor
    Private cryptKey As String = "YOUR_NONCE_SECRET"
    Private authorizationHeader As String
    Private remoteAddr As String
    Private httpMethod As String
    Private _userKey As Long
    Private _companyKey As Long
    Private _ha1 As String = ""

    Public Sub New(ByVal authorizationHeader As String, ByVal remoteAddr As String, ByVal httpMethod As String)
        ' The three request values are kept as received, after OverrideBlank, and are only read
        ' later, by nonceValue and authenticated.
        Me.authorizationHeader = u.OverrideBlank(authorizationHeader)
        Me.remoteAddr = u.OverrideBlank(remoteAddr)
        Me.httpMethod = u.OverrideBlank(httpMethod)
    End Sub

    Public ReadOnly Property userKey() As Long
        Get
            Return _userKey
        End Get
    End Property
    Public ReadOnly Property companyKey() As Long
        Get
            Return _companyKey
        End Get
    End Property
    ''' <summary>MD5(username:realm:password) of the signed-in user, for the server to check later requests.</summary>
    Public ReadOnly Property ha1() As String
        Get
            Return _ha1
        End Get
    End Property

    ''' <summary>The nonce the server sends with its challenge.</summary>
    Public Function nonceValue() As String
        ' The nonce is built from the client's address, the day of the month and cryptKey, so it
        ' is the same for one address all day and changes when the day changes.
        Return crypt.MD5Hash(remoteAddr & ":" & Now.Day & ":" & cryptKey, , True)
    End Function

    Public Function authenticated() As Boolean
        Dim firstSpace As Integer = authorizationHeader.IndexOf(" ")
        ' The scheme is compared without case, so "Digest" and "DIGEST" both pass; a header with
        ' no space or another scheme fails at once.
        If firstSpace < 0 OrElse authorizationHeader.Substring(0, firstSpace).ToLower <> "digest" Then Return False
        Dim values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        ' Each name=value pair is read with its value quoted or bare: username="ann" fills group 2
        ' with ann, nc=00000001 fills group 3. A name that appears twice keeps its last value.
        For Each m As System.Text.RegularExpressions.Match In System.Text.RegularExpressions.Regex.Matches(authorizationHeader.Substring(firstSpace), "(\w+)\s*=\s*(?:""([^""]*)""|([^,\s]*))")
            values(m.Groups(1).Value) = If(m.Groups(2).Success, m.Groups(2).Value, m.Groups(3).Value)
        Next
        ' A missing field reads as "", so a header without cnonce takes the shorter response form
        ' below.
        Dim value = Function(key As String) If(values.ContainsKey(key), values(key), "")

        d.RemoveParameters()
        d.AddParameter("@UserID", value("username"))
        Dim userRow As DataRow = d.ExecuteDataRow("sptUserGetByID")
        If userRow Is Nothing Then Return False
        Dim password As String = u.Decrypt(u.OverrideNull(userRow("Password")), True)

        ' HA1 uses the realm the client sent, not one fixed here.
        Dim userHa1 As String = crypt.MD5Hash(value("username") & ":" & value("realm") & ":" & password, , True).ToLower
        Dim ha2 As String = crypt.MD5Hash(httpMethod & ":" & value("uri"), , True).ToLower
        Dim expected As String
        ' With a cnonce the qop=auth form MD5(HA1:nonce:nc:cnonce:qop:HA2) is expected; otherwise
        ' MD5(HA1:nonce:HA2).
        If value("cnonce").Length = 0 Then
            expected = crypt.MD5Hash(userHa1 & ":" & value("nonce") & ":" & ha2, , True)
        Else
            expected = crypt.MD5Hash(userHa1 & ":" & value("nonce") & ":" & value("nc") & ":" & value("cnonce") & ":" & value("qop") & ":" & ha2, , True)
        End If
        ' Hex digests are compared without case.
        If expected.ToLower <> value("response").ToLower Then Return False

        ' User, company and HA1 are set only after the response matched; on any failure they keep
        ' their earlier values.
        _ha1 = userHa1
        _userKey = userRow("UserKey")
        ' OwnerCompanyKey is read through OverrideNull, with CompanyKey given as its fallback.
        _companyKey = u.OverrideNull(userRow("OwnerCompanyKey"), userRow("CompanyKey"))
        Return True
    End Function
End Class
