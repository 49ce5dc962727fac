' Encrypts and authenticates small payloads and builds signed bearer tickets on top of that.
' KeyRing reads id:key pairs once from app settings. It encrypts with the first valid key using
' AES-256-CBC and appends an HMAC-SHA256 tag. To decrypt, it looks up the key id carried in the
' token prefix, so older keys keep working. AuthTicket packs its fields into a pipe-delimited
' body, seals it through KeyRing under its own purpose, and on parse rejects anything failing the
' tag, expiry or scope checks. Legacy ticket acceptance is gated by a configured cut-off day, and
' each use is logged with hourly throttling.
Imports System
Imports System.Collections.Generic
Imports System.Collections.Concurrent
Imports System.Configuration
Imports System.Globalization
Imports System.Linq
Imports System.Security.Cryptography
Imports System.Text
Imports System.Web


''' <summary>
''' Shared-only class: the private constructor prevents instances, and every member works through
''' the lazily loaded key list.
''' </summary>
Public NotInheritable Class KeyRing

    ''' <summary>
    ''' App-settings key whose value is a semicolon-separated list of id:base64key entries; order
    ''' matters because the first valid entry encrypts and tags every new token.
    ''' </summary>
    Public Const SETTING As String = "WJKeyRing"

    ''' <summary>
    ''' Together with the 32-byte tag, this frames every protected body as iv | ciphertext | tag.
    ''' </summary>
    Private Const IV_BYTES As Integer = 16
    Private Const TAG_BYTES As Integer = 32
    ''' <summary>
    ''' Entries whose decoded key is shorter than this are dropped silently, so a short key never
    ''' becomes the signing key.
    ''' </summary>
    Private Const MIN_KEY_BYTES As Integer = 32

    ''' <summary>
    ''' Loaded once and never refreshed, so setting changes after the first call are not seen for
    ''' the life of the application domain.
    ''' </summary>
    Private Shared _keys As List(Of KeyValuePair(Of String, Byte()))
    Private Shared ReadOnly _lock As New Object()

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Double-checked lazy load: the unlocked read serves the common path, and the re-check inside
    ''' the lock stops two first callers from both building lists. _keys is assigned only once the
    ''' list is complete, so readers never see a partial list.
    ''' </summary>
    Private Shared Function Keys() As List(Of KeyValuePair(Of String, Byte()))
        If _keys IsNot Nothing Then Return _keys

        SyncLock _lock
            If _keys IsNot Nothing Then Return _keys

            Dim list As New List(Of KeyValuePair(Of String, Byte()))()
            Dim raw As String = If(ConfigurationManager.AppSettings(SETTING), "")
            ' An unset setting yields one empty entry, which the colon check skips, leaving an
            ' empty list and IsConfigured False.
            Dim entries As String() = raw.Split(";"c)
            For Each entry As String In entries
                Dim i As Integer = entry.IndexOf(":"c)
                ' Rejects entries with no colon or an empty id, such as ":abc" or the empty
                ' segment after a trailing semicolon.
                If i <= 0 Then Continue For
                Dim id As String = entry.Substring(0, i).Trim()
                If Not ValidId(id) Then Continue For

                Dim keyBytes As Byte()
                Try
                    ' Everything after the first colon is taken as the key; malformed base64 skips
                    ' the entry instead of failing the whole load.
                    keyBytes = Convert.FromBase64String(entry.Substring(i + 1).Trim())
                Catch
                    Continue For
                End Try
                If keyBytes.Length < MIN_KEY_BYTES Then Continue For

                list.Add(New KeyValuePair(Of String, Byte())(id, keyBytes))
            Next

            _keys = list
            Return _keys
        End SyncLock
    End Function

    ''' <summary>
    ''' Accepts 1 to 8 characters. IsLetterOrDigit plus the 'z' upper bound limit ids to ASCII
    ''' letters and digits, so an id can never contain the '.' that Unprotect splits on.
    ''' </summary>
    Private Shared Function ValidId(ByVal id As String) As Boolean
        If id.Length = 0 OrElse id.Length > 8 Then Return False
        For Each c As Char In id
            If Not Char.IsLetterOrDigit(c) OrElse c > "z"c Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' True once at least one entry survived validation; reading it triggers the lazy load.
    ''' </summary>
    Public Shared ReadOnly Property IsConfigured As Boolean
        Get
            Return Keys().Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Key separation: HMAC-SHA256 of a label under the master key yields a 32-byte subkey.
    ''' Encryption and MAC keys therefore differ, each purpose gets its own pair, and a token sealed
    ''' for one purpose fails the tag check under another.
    ''' </summary>
    Private Shared Function Derive(ByVal key As Byte(), ByVal label As String) As Byte()
        Using h As New HMACSHA256(key)
            Return h.ComputeHash(Encoding.UTF8.GetBytes(label))
        End Using
    End Function

    ''' <summary>
    ''' Tags ASCII(id + ".") followed by the chosen slice of body, binding the key id into the MAC
    ''' so relabelling a token with another id fails verification.
    ''' </summary>
    Private Shared Function Tag(ByVal key As Byte(), ByVal purpose As String, ByVal id As String,
                                ByVal body As Byte(), ByVal offset As Integer, ByVal count As Integer) As Byte()
        Using h As New HMACSHA256(Derive(key, "GALTEVIO.mac|" & purpose))
            Dim header As Byte() = Encoding.ASCII.GetBytes(id & ".")
            h.TransformBlock(header, 0, header.Length, Nothing, 0)
            h.TransformFinalBlock(body, offset, count)
            Return h.Hash
        End Using
    End Function

    ''' <summary>
    ''' Always uses the first configured key; other entries serve only Unprotect, so prepending a
    ''' new key rotates. Worked size: a 5-byte plaintext pads to one 16-byte block, giving a 64-byte
    ''' body and 86 base64url characters after "id.".
    ''' </summary>
    Public Shared Function Protect(ByVal purpose As String, ByVal plain As Byte()) As String
        Dim k = Keys()
        ' Unlike Unprotect, which returns Nothing, protecting with no keys throws.
        If k.Count = 0 Then Throw New InvalidOperationException("WJKeyRing is not configured")
        Dim id As String = k(0).Key
        Dim key As Byte() = k(0).Value

        ' A fresh random IV per call makes two protections of the same plaintext differ.
        Dim iv(IV_BYTES - 1) As Byte
        Using rng As RandomNumberGenerator = RandomNumberGenerator.Create()
            rng.GetBytes(iv)
        End Using

        Dim cipher As Byte()
        Using algorithm As Aes = Aes.Create()
            algorithm.KeySize = 256
            algorithm.Mode = CipherMode.CBC
            algorithm.Padding = PaddingMode.PKCS7
            ' The derived 32-byte key matches the 256-bit key size set above.
            algorithm.Key = Derive(key, "GALTEVIO.enc|" & purpose)
            algorithm.IV = iv
            Using enc As ICryptoTransform = algorithm.CreateEncryptor()
                ' PKCS7 always adds padding, so even an empty plaintext produces one 16-byte
                ' block.
                cipher = enc.TransformFinalBlock(plain, 0, plain.Length)
            End Using
        End Using

        Dim body(IV_BYTES + cipher.Length + TAG_BYTES - 1) As Byte
        Buffer.BlockCopy(iv, 0, body, 0, IV_BYTES)
        Buffer.BlockCopy(cipher, 0, body, IV_BYTES, cipher.Length)
        ' Encrypt-then-MAC: the tag covers IV and ciphertext, not the plaintext, and fills the
        ' last 32 bytes.
        Dim mac As Byte() = Tag(key, purpose, id, body, 0, IV_BYTES + cipher.Length)
        Buffer.BlockCopy(mac, 0, body, IV_BYTES + cipher.Length, TAG_BYTES)

        Return id & "." & Base64UrlEncode(body)
    End Function

    ''' <summary>
    ''' Returns Nothing for every failure instead of throwing: bad format, unknown id, wrong
    ''' purpose, altered bytes or bad padding. Callers need only a null check.
    ''' </summary>
    Public Shared Function Unprotect(ByVal purpose As String, ByVal protectedText As String) As Byte()
        Try
            If String.IsNullOrEmpty(protectedText) Then Return Nothing

            Dim i As Integer = protectedText.IndexOf("."c)
            ' An index of 0 means an empty id and -1 means no separator; both are rejected.
            If i <= 0 Then Return Nothing

            Dim id As String = protectedText.Substring(0, i)
            Dim key As Byte() = Nothing
            ' Linear search by exact id, so removing a key from configuration makes its tokens
            ' undecryptable.
            For Each entry As KeyValuePair(Of String, Byte()) In Keys()
                If entry.Key = id Then
                    key = entry.Value
                    Exit For
                End If
            Next
            If key Is Nothing Then Return Nothing

            Dim body As Byte() = Base64UrlDecode(protectedText.Substring(i + 1))
            ' The smallest valid body is 64 bytes: 16 IV, one 16-byte cipher block and the 32-byte
            ' tag.
            If body Is Nothing OrElse body.Length < IV_BYTES + TAG_BYTES + 16 Then Return Nothing

            Dim cipherLen As Integer = body.Length - IV_BYTES - TAG_BYTES
            ' CBC ciphertext must be whole blocks; for example, a 70-byte body leaves 22 cipher
            ' bytes and is rejected before any MAC work.
            If cipherLen Mod 16 <> 0 Then Return Nothing

            Dim mac As Byte() = Tag(key, purpose, id, body, 0, IV_BYTES + cipherLen)
            ' Folds every byte difference into one value and tests it only at the end, so
            ' comparison time does not depend on where the first mismatch is.
            Dim diff As Integer = 0
            For n As Integer = 0 To TAG_BYTES - 1
                diff = diff Or (mac(n) Xor body(IV_BYTES + cipherLen + n))
            Next
            If diff <> 0 Then Return Nothing

            Dim iv(IV_BYTES - 1) As Byte
            Buffer.BlockCopy(body, 0, iv, 0, IV_BYTES)

            ' Decryption runs only after the tag matched; a padding error raised here is caught
            ' below and becomes Nothing.
            Using algorithm As Aes = Aes.Create()
                algorithm.KeySize = 256
                algorithm.Mode = CipherMode.CBC
                algorithm.Padding = PaddingMode.PKCS7
                algorithm.Key = Derive(key, "GALTEVIO.enc|" & purpose)
                algorithm.IV = iv
                Using dec As ICryptoTransform = algorithm.CreateDecryptor()
                    Return dec.TransformFinalBlock(body, IV_BYTES, cipherLen)
                End Using
            End Using
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' URL-safe form: strips '=' padding and maps '+' and '/' to '-' and '_' so tokens fit in paths
    ''' and query strings.
    ''' </summary>
    Public Shared Function Base64UrlEncode(ByVal data As Byte()) As String
        Return Convert.ToBase64String(data).TrimEnd("="c).Replace("+"c, "-"c).Replace("/"c, "_"c)
    End Function

    Public Shared Function Base64UrlDecode(ByVal text As String) As Byte()
        Try
            Dim s As String = text.Replace("-"c, "+"c).Replace("_"c, "/"c)
            ' Restores padding from the length: remainder 2 needs "==", 3 needs "=", and 0 needs
            ' none. Remainder 1 cannot come from encoding and is rejected. For example, 86
            ' characters leave remainder 2 and become 88.
            Select Case s.Length Mod 4
                Case 2
                    s &= "=="
                Case 3
                    s &= "="
                Case 1
                    Return Nothing
            End Select
            Return Convert.FromBase64String(s)
        Catch
            ' Invalid characters or a Nothing input raise inside the Try and map to Nothing.
            Return Nothing
        End Try
    End Function

End Class

' v2 bearer token format:  w2.<id>.<base64url-encoded body>
' Body fields (after decrypting with KeyRing, purpose "AuthTicket"):
'   "v2" | userKey | companyKey | issuedUnix | expiresUnix | scope | extra
' expiresUnix = 0 means the ticket never expires. That is permitted only for
' the scopes in NO_EXPIRY_SCOPES. "extra" is a free-form string bound
' to the ticket - the WebDAV path lives there.
Public NotInheritable Class AuthTicket

    ''' <summary>
    ''' After this prefix, the rest is exactly a KeyRing token, so the key id follows it.
    ''' </summary>
    Public Const PREFIX As String = "w2."
    ''' <summary>
    ''' Fed into KeyRing's key derivation, so these tickets cannot be opened as any other KeyRing
    ''' payload.
    ''' </summary>
    Private Const PURPOSE As String = "AuthTicket"

    Public Const SCOPE_SESSION As String = "session"
    Public Const SCOPE_LINK As String = "link"
    Public Const SCOPE_ADDIN As String = "addin"
    Public Const SCOPE_WEBDAV As String = "webdav"
    Public Const SCOPE_WEBDAV_SERVER As String = "webdavserver"
    Public Const SCOPE_ICAL As String = "ical"
    Public Const SCOPE_PAIRING As String = "pairing"
    Public Const SCOPE_TWOFACTOR As String = "twofactor"
    Public Const SCOPE_REPORT As String = "report"
    Public Const SCOPE_ADMINLINK As String = "adminlink"

    Public Const ADDIN_LIFETIME_DAYS As Integer = 5
    Public Shared ReadOnly NO_EXPIRY As TimeSpan = TimeSpan.MaxValue
    ''' <summary>
    ''' Used whenever a caller passes Nothing as the allowed scopes to ScopeAllowed or TryParseV2.
    ''' </summary>
    Public Const DEFAULT_SCOPES As String = SCOPE_SESSION & "," & SCOPE_LINK & "," & SCOPE_ADDIN
    ''' <summary>
    ''' CanNeverExpire additionally requires that a scope is absent from DEFAULT_SCOPES.
    ''' </summary>
    Public Const NO_EXPIRY_SCOPES As String = SCOPE_ICAL & "," & SCOPE_WEBDAV & "," & SCOPE_REPORT
    Public Const LEGACY_TWOFACTOR_MARKER As String = "2fa"

    Public Class Claims
        Public UserKey As Long
        Public CompanyKey As Long
        Public Scope As String = ""
        Public IssuedUtc As DateTime
        ''' <summary>
        ''' DateTime.MaxValue stands for no expiry, the same sentinel Mint accepts.
        ''' </summary>
        Public ExpiresUtc As DateTime = DateTime.MaxValue
        Public Extra As String = ""
        ''' <summary>
        ''' TryParseV2 leaves this empty, so claims it builds report IsLegacy False.
        ''' </summary>
        Public LegacyFormat As String = ""

        Public ReadOnly Property IsLegacy() As Boolean
            Get
                Return LegacyFormat.Length > 0
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Maps a legacy-use signature to the time it was last logged; it is shared across requests to
    ''' throttle database writes.
    ''' </summary>
    Private Shared ReadOnly _logged As New ConcurrentDictionary(Of String, DateTime)()
    Private Shared ReadOnly Epoch As New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)

    ''' <summary>
    ''' IsServerStamp compares raw values against this tick count, so its argument is measured in
    ''' DateTime ticks.
    ''' </summary>
    Private Shared ReadOnly ServerStampFloor As Long = New DateTime(2000, 1, 1, 0, 0, 0, DateTimeKind.Utc).Ticks

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Needs both the setting equal to exactly "1" and at least one valid key; either missing turns
    ''' minting off.
    ''' </summary>
    Public Shared Function MintV2Enabled() As Boolean
        Return ConfigurationManager.AppSettings("AuthTicketMintV2") = "1" AndAlso KeyRing.IsConfigured
    End Function

    ''' <summary>
    ''' Ordinal, case-sensitive prefix test; Nothing is not v2.
    ''' </summary>
    Public Shared Function IsV2(ByVal ticket As String) As Boolean
        Return ticket IsNot Nothing AndAlso ticket.StartsWith(PREFIX, StringComparison.Ordinal)
    End Function

    ''' <summary>
    ''' Floors to whole seconds since the epoch, so 10.9 seconds becomes 10; the DateTime Kind is
    ''' ignored here.
    ''' </summary>
    Private Shared Function ToUnix(ByVal utc As DateTime) As Long
        Return CLng(Math.Floor((utc - Epoch).TotalSeconds))
    End Function

    Private Shared Function FromUnix(ByVal seconds As Long) As DateTime
        Return Epoch.AddSeconds(seconds)
    End Function

    Private Shared Function UnixNow() As Long
        Return ToUnix(DateTime.UtcNow)
    End Function

    ''' <summary>
    ''' Precondition: expiresUtc must already hold UTC time, because SpecifyKind relabels it without
    ''' converting.
    ''' </summary>
    Public Shared Function Mint(ByVal userKey As Long, ByVal companyKey As Long,
                                ByVal scope As String, ByVal expiresUtc As DateTime,
                                Optional ByVal extra As String = "") As String
        Dim expiresUnix As Long = 0
        ' Any expiry other than MaxValue is stored as Unix seconds. MaxValue becomes 0 only for
        ' scopes CanNeverExpire approves; otherwise Mint throws ArgumentException.
        If expiresUtc <> DateTime.MaxValue Then
            expiresUnix = ToUnix(DateTime.SpecifyKind(expiresUtc, DateTimeKind.Utc))
        ElseIf Not CanNeverExpire(scope, If(extra, "")) Then
            Throw New ArgumentException("a '" & scope & "' ticket must expire (a webdav ticket may skip expiry only when it carries a path)")
        End If

        ' Field order must match TryParseV2's indexes; extra goes last so a '|' inside it survives
        ' the seven-way split on parsing.
        Dim body As String = String.Join("|", New String() {
            "v2",
            userKey.ToString(CultureInfo.InvariantCulture),
            companyKey.ToString(CultureInfo.InvariantCulture),
            UnixNow().ToString(CultureInfo.InvariantCulture),
            expiresUnix.ToString(CultureInfo.InvariantCulture),
            scope,
            If(extra, "")
        })

        ' KeyRing.Protect throws InvalidOperationException here when no key is configured.
        Return PREFIX & KeyRing.Protect(PURPOSE, Encoding.UTF8.GetBytes(body))
    End Function

    ''' <summary>
    ''' Returns False with claims Nothing on any failure. Checks run in order: prefix, decryption
    ''' and tag, field count and version, numeric fields, expiry, then scope.
    ''' </summary>
    Public Shared Function TryParseV2(ByVal ticket As String, ByVal scopes As String,
                                      ByRef claims As AuthTicket.Claims) As Boolean
        claims = Nothing
        If Not IsV2(ticket) Then Return False

        Dim plain As Byte() = KeyRing.Unprotect(PURPOSE, ticket.Substring(PREFIX.Length))
        If plain Is Nothing Then Return False

        ' The limit of 7 keeps any further '|' inside extra; fewer than seven fields fails.
        Dim parts As String() = Encoding.UTF8.GetString(plain).Split(New Char() {"|"c}, 7)
        If parts.Length <> 7 OrElse parts(0) <> "v2" Then Return False

        Dim userKey As Long
        ' The keys use Integer style, so a sign and surrounding whitespace parse; the timestamps
        ' use None and accept digits only, rejecting negatives.
        If Not Long.TryParse(parts(1), NumberStyles.Integer, CultureInfo.InvariantCulture, userKey) Then Return False
        Dim companyKey As Long
        If Not Long.TryParse(parts(2), NumberStyles.Integer, CultureInfo.InvariantCulture, companyKey) Then Return False
        Dim issuedUnix As Long
        If Not Long.TryParse(parts(3), NumberStyles.None, CultureInfo.InvariantCulture, issuedUnix) Then Return False
        Dim expiresUnix As Long
        If Not Long.TryParse(parts(4), NumberStyles.None, CultureInfo.InvariantCulture, expiresUnix) Then Return False

        Dim scope As String = parts(5)

        ' Zero is re-checked against CanNeverExpire at parse time, not only at mint. Any other
        ' expiry must be strictly in the future: expires 1000 with now 1000 is rejected.
        If expiresUnix = 0 Then
            If Not CanNeverExpire(scope, parts(6)) Then Return False
        ElseIf expiresUnix <= UnixNow() Then
            Return False
        End If

        ' With scopes Nothing this falls back to DEFAULT_SCOPES, so a webdav or ical ticket is
        ' refused unless the caller lists its scope.
        If Not ScopeAllowed(scope, scopes) Then Return False

        claims = New AuthTicket.Claims() With {
            .UserKey = userKey,
            .CompanyKey = companyKey,
            .Scope = scope,
            .IssuedUtc = FromUnix(issuedUnix),
            .ExpiresUtc = If(expiresUnix = 0, DateTime.MaxValue, FromUnix(expiresUnix)),
            .Extra = parts(6)
        }
        Return True
    End Function

    ''' <summary>
    ''' True only for a scope in NO_EXPIRY_SCOPES and not in DEFAULT_SCOPES; for example, ical
    ''' passes with any extra.
    ''' </summary>
    Private Shared Function CanNeverExpire(ByVal scope As String, ByVal extra As String) As Boolean
        'A webdav ticket may skip expiry only when pinned to a path.
        If scope = SCOPE_WEBDAV AndAlso extra.Length = 0 Then Return False
        Return ScopeAllowed(scope, NO_EXPIRY_SCOPES) AndAlso Not ScopeAllowed(scope, DEFAULT_SCOPES)
    End Function

    Public Shared Function IsServerStamp(ByVal ts As Long) As Boolean
        Return ts >= ServerStampFloor
    End Function

    ''' <summary>
    ''' Exact, case-sensitive match against each comma-separated entry, trimming the entries but not
    ''' the scope. Nothing means DEFAULT_SCOPES, while an empty string matches only an empty scope.
    ''' </summary>
    Public Shared Function ScopeAllowed(ByVal scope As String, ByVal scopes As String) As Boolean
        Return (If(scopes, DEFAULT_SCOPES)).Split(","c).Any(Function(s) s.Trim() = scope)
    End Function

    ''' <summary>
    ''' Allowed when AuthTicketLegacyUntil is unset or unparseable. Otherwise allowed until the end
    ''' of the named UTC day, since the cut-off is that day plus one. Every call, allowed or not, is
    ''' passed to RecordLegacyUse.
    ''' </summary>
    Public Shared Function LegacyAllowed(ByVal format As String, ByVal userKey As Long, ByVal companyKey As Long) As Boolean
        Dim allowed As Boolean = True
        Dim until As String = If(ConfigurationManager.AppSettings("AuthTicketLegacyUntil"), "").Trim()
        If until.Length > 0 Then
            Dim d As DateTime
            If DateTime.TryParseExact(until, "yyyy-MM-dd", CultureInfo.InvariantCulture,
                       DateTimeStyles.AdjustToUniversal Or DateTimeStyles.AssumeUniversal, d) Then
                allowed = DateTime.UtcNow < d.AddDays(1)
            End If
        End If

        RecordLegacyUse(format, userKey, companyKey, allowed)

        Return allowed
    End Function

    Private Shared Sub RecordLegacyUse(ByVal format As String, ByVal userKey As Long,
                                       ByVal companyKey As Long, ByVal allowed As Boolean)
        Try
            Dim source As String = ""
            Dim ip As String = ""
            Dim ua As String = ""
            ' Outside a request there is no HttpContext, and source, IP and user agent stay empty.
            Dim context As HttpContext = HttpContext.Current
            If context IsNot Nothing Then
                source = context.Request.Path
                ip = context.Request.UserHostAddress
                ua = context.Request.UserAgent
            End If
            source = Left(If(source, ""), 100)

            ' Throttle key: a change in any part, including the allowed outcome, logs again at
            ' once.
            Dim sig As String = companyKey & "|" & userKey & "|" & format & "|" & source & "|" & allowed
            Dim lastLog As DateTime
            If _logged.TryGetValue(sig, lastLog) AndAlso (DateTime.UtcNow - lastLog) < TimeSpan.FromHours(1) Then Return
            ' The time is stored before the write, so a failed database write is not retried for
            ' that signature within the hour.
            _logged(sig) = DateTime.UtcNow

            ' Writes one row through sptAuthTicketLegacyUseLog, with text cut to 100, 50 and 300
            ' characters and Refused set to 1 when access was denied.
            Dim u As New DAL()
            u.RemoveParameters(False)
            u.AddParameter("@CompanyKey", companyKey, 0S, 0S)
            u.AddParameter("@UserKey", userKey, 0S, 0S)
            u.AddParameter("@Format", format, 0S, 0S)
            u.AddParameter("@Source", source, 0S, 0S)
            u.AddParameter("@ClientIP", Left(If(ip, ""), 50), 0S, 0S)
            u.AddParameter("@UserAgent", Left(If(ua, ""), 300), 0S, 0S)
            u.AddParameter("@Refused", If(allowed, 0L, 1L), 0S, 0S)
            u.ExecNonQuery("sptAuthTicketLegacyUseLog")
        Catch
            'Diagnostic only - never let logging break authentication.
        End Try
    End Sub

    ''' <summary>
    ''' Truncates to at most n characters; s must not be Nothing, which callers ensure with If(...).
    ''' </summary>
    Private Shared Function Left(ByVal s As String, ByVal n As Integer) As String
        If s.Length <= n Then Return s
        Return s.Substring(0, n)
    End Function

End Class
