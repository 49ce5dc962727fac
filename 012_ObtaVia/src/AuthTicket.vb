Imports System.Collections.Concurrent
Imports System.Configuration
Imports System.Globalization
Imports System.Text

''' <summary>
''' AuthTicket - the v2 whole-string authentication ticket.
''' A small typed body - version | user | company | issued | expiry | scope |
''' extra - encrypted and signed as one unit through the KeyRing, behind a
''' "w2." prefix. Validity is the signature plus the embedded expiry and scope.
''' Scopes in NO_EXPIRY_SCOPES may skip the expiry; a "webdav" ticket only when
''' it carries an extra.
''' Legacy formats are accepted only inside a grace window
''' (AuthTicketLegacyUntil, yyyy-MM-dd), and their use is logged to
''' sptAuthTicketLegacyUseLog.
''' </summary>

Public NotInheritable Class AuthTicket

    ''' <summary>
    ''' Prepended to the KeyRing text, so a ticket reads "w2.&lt;id&gt;.&lt;payload&gt;". IsV2
    ''' checks only this prefix.
    ''' </summary>
    Public Const PREFIX As String = "w2."
    ''' <summary>
    ''' Part of the key-derivation labels. Changing it invalidates every outstanding v2 ticket.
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

    ''' <summary>
    ''' ScopeAllowed falls back to this list when given Nothing. Scopes listed here can never skip
    ''' expiry.
    ''' </summary>
    Public Const DEFAULT_SCOPES As String = "session,link,addin"
    ' scopes whose tickets may skip the expiry rule - "webdav" only when its
    ' ticket carries an extra
    Public Const NO_EXPIRY_SCOPES As String = "ical,webdav,report"
    Public Const LEGACY_TWOFACTOR_MARKER As String = "2fa"

    Public Shared ReadOnly NO_EXPIRY As System.TimeSpan = System.TimeSpan.MaxValue

    ' legacy-use throttle - a page with N images would otherwise log N times a second
    Private Shared ReadOnly _logged As New ConcurrentDictionary(Of String, DateTime)
    Private Shared ReadOnly Epoch As New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)
    ''' <summary>
    ''' Compared as DateTime ticks. The floor is about 6.3e17, so a seconds count such as Unix time
    ''' never reaches it.
    ''' </summary>
    Private Shared ReadOnly ServerStampFloor As Long = New DateTime(2000, 1, 1).Ticks

    Private Sub New()
    End Sub

    ''' <summary>
    ''' True when minting is switched on - web.config AuthTicketMintV2 = "1" AND a
    ''' KeyRing is configured.
    ''' </summary>
    Public Shared Function MintV2Enabled() As Boolean
        ' Both conditions are required. A missing setting does not compare equal to "1".
        Return ConfigurationManager.AppSettings("AuthTicketMintV2") = "1" AndAlso KeyRing.IsConfigured
    End Function

    Public Shared Function IsV2(ticket As String) As Boolean
        Return ticket IsNot Nothing AndAlso ticket.StartsWith(PREFIX, StringComparison.Ordinal)
    End Function

    Private Shared Function ToUnix(utc As DateTime) As Long
        ' Floor drops fractional seconds: 12.9 s past the epoch stores 12.
        Return CLng(Math.Floor((utc - Epoch).TotalSeconds))
    End Function

    Private Shared Function FromUnix(seconds As Long) As DateTime
        ' Epoch is UTC, so the result is UTC too.
        Return Epoch.AddSeconds(seconds)
    End Function

    Private Shared Function UnixNow() As Long
        Return ToUnix(DateTime.UtcNow)
    End Function

    ''' <summary>
    ''' Encrypts + signs a ticket -> "w2.&lt;id&gt;.&lt;b64url(iv|cipher|tag)&gt;".
    ''' extra is freeform per scope; pass "" when unused. DateTime.MaxValue as
    ''' expiresUtc mints a ticket without expiry, allowed only where
    ''' CanNeverExpire says so.
    ''' </summary>
    Public Shared Function Mint(userKey As Long, companyKey As Long, scope As String,
                                expiresUtc As DateTime, Optional extra As String = "") As String
        Dim expiresUnix As Long = 0
        ' DateTime.MaxValue is the no-expiry sentinel and is stored as 0.
        If expiresUtc <> DateTime.MaxValue Then
            ' SpecifyKind relabels without converting. A local time is stored as if it were UTC,
            ' so callers must pass UTC.
            expiresUnix = ToUnix(DateTime.SpecifyKind(expiresUtc, DateTimeKind.Utc))
        ElseIf Not CanNeverExpire(scope, If(extra, "")) Then
            Throw New ArgumentException("a '" & scope & "' ticket must expire (a webdav ticket may skip expiry only when it carries a path)")
        End If
        ' Example body: "v2|42|7|1000|0|ical|feed". Extra comes last and may hold "|". The scope
        ' must not, or the fields shift on parse.
        Dim body As String = String.Join("|", "v2", userKey.ToString(CultureInfo.InvariantCulture),
                companyKey.ToString(CultureInfo.InvariantCulture), UnixNow().ToString(CultureInfo.InvariantCulture),
                expiresUnix.ToString(CultureInfo.InvariantCulture), scope, If(extra, ""))
        Return PREFIX & KeyRing.Protect(PURPOSE, Encoding.UTF8.GetBytes(body))
    End Function

    ''' <summary>
    ''' Validates signature + embedded expiry (always UTC) + scope membership and
    ''' returns the claims. Never throws.
    ''' </summary>
    Public Shared Function TryParseV2(ticket As String, scopes As String,
                                      ByRef claims As Claims) As Boolean
        ' claims is Nothing on every False path.
        claims = Nothing
        If Not IsV2(ticket) Then Return False
        Dim packet As Byte() = KeyRing.Unprotect(PURPOSE, ticket.Substring(PREFIX.Length))
        If packet Is Nothing Then Return False
        ' A limit of 7 keeps any "|" inside the extra field.
        Dim parts As String() = Encoding.UTF8.GetString(packet).Split({"|"c}, 7)
        If parts.Length <> 7 OrElse parts(0) <> "v2" Then Return False
        Dim userKey As Long, companyKey As Long, issued As Long, expiresUnix As Long
        ' The two keys may be negative. The two timestamps below must be bare digits, so a
        ' negative stamp is refused.
        If Not Long.TryParse(parts(1), NumberStyles.Integer, CultureInfo.InvariantCulture, userKey) Then Return False
        If Not Long.TryParse(parts(2), NumberStyles.Integer, CultureInfo.InvariantCulture, companyKey) Then Return False
        If Not Long.TryParse(parts(3), NumberStyles.None, CultureInfo.InvariantCulture, issued) Then Return False
        If Not Long.TryParse(parts(4), NumberStyles.None, CultureInfo.InvariantCulture, expiresUnix) Then Return False

        ' expiry rule, always server-UTC
        Dim scope As String = parts(5)
        ' 0 means no expiry. The scope rule is checked again here, so tightening CanNeverExpire
        ' also rejects tickets already issued.
        If expiresUnix = 0 Then
            If Not CanNeverExpire(scope, parts(6)) Then Return False
        Else
            ' A ticket whose expiry equals the current second is already expired.
            If expiresUnix <= UnixNow() Then Return False
        End If

        ' Scope is checked after expiry. Passing Nothing for scopes means DEFAULT_SCOPES.
        If Not ScopeAllowed(scope, scopes) Then Return False

        claims = New Claims With {
            .UserKey = userKey,
            .CompanyKey = companyKey,
            .Scope = scope,
            .IssuedUtc = FromUnix(issued),
            .ExpiresUtc = If(expiresUnix = 0, DateTime.MaxValue, FromUnix(expiresUnix)),
            .Extra = parts(6)
        }
        Return True
    End Function

    ' a ticket may skip the expiry rule only in a no-expiry scope outside the
    ' default scopes - a webdav ticket only when it carries an extra
    Private Shared Function CanNeverExpire(scope As String, extra As String) As Boolean
        If scope = SCOPE_WEBDAV AndAlso extra.Length = 0 Then Return False
        ' A scope in both lists can never skip expiry. With the lists as set, ical and report
        ' always may, and webdav may only with an extra.
        Return ScopeAllowed(scope, NO_EXPIRY_SCOPES) AndAlso Not ScopeAllowed(scope, DEFAULT_SCOPES)
    End Function

    Public Shared Function IsServerStamp(ts As Long) As Boolean
        Return ts >= ServerStampFloor
    End Function

    Public Shared Function ScopeAllowed(scope As String, scopes As String) As Boolean
        ' Entries are trimmed, but matching is case-sensitive and the scope itself is not trimmed.
        For Each s In If(scopes, DEFAULT_SCOPES).Split(","c)
            If s.Trim() = scope Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Grace-window policy for legacy formats.
    ''' Unset AuthTicketLegacyUntil -> always allowed. Set to a yyyy-MM-dd ->
    ''' allowed through that day's end; after the cut-off legacy formats are
    ''' refused. Calls are logged (throttled) to sptAuthTicketLegacyUseLog.
    ''' </summary>
    Public Shared Function LegacyAllowed(format As String, userKey As Long, companyKey As Long) As Boolean
        Dim allowed As Boolean = True
        ' Appending "" turns a missing setting into an empty string.
        Dim until As String = (ConfigurationManager.AppSettings("AuthTicketLegacyUntil") & "").Trim()
        Dim cutoff As DateTime
        ' An empty or unparseable value leaves legacy tickets allowed. The date is read as UTC
        ' midnight.
        If until.Length > 0 AndAlso DateTime.TryParseExact(until, "yyyy-MM-dd", CultureInfo.InvariantCulture,
                                                           DateTimeStyles.AdjustToUniversal Or DateTimeStyles.AssumeUniversal, cutoff) Then
            ' With the setting at day D, legacy tickets work until D+1 00:00 UTC.
            allowed = DateTime.UtcNow < cutoff.AddDays(1)
        End If
        ' Both outcomes are recorded, refusals included.
        RecordLegacyUse(format, userKey, companyKey, allowed)
        Return allowed
    End Function

    Private Shared Sub RecordLegacyUse(format As String, userKey As Long, companyKey As Long, allowed As Boolean)
        Try
            Dim source As String = ""
            Dim clientIP As String = ""
            Dim userAgent As String = ""
            Dim ctx As System.Web.HttpContext = System.Web.HttpContext.Current
            If ctx IsNot Nothing Then
                ' Outside a request (no HttpContext), all three fields stay empty.
                source = ctx.Request.Path
                clientIP = ctx.Request.UserHostAddress
                userAgent = ctx.Request.UserAgent
            End If
            ' Truncated before the throttle key is built, so the key matches the stored value.
            source = Left(source & "", 100)

            ' in-memory cap - one log row per company/user/format/page/outcome/hour;
            ' cleared when the app recycles
            Dim key As String = companyKey & "|" & userKey & "|" & format & "|" & source & "|" & allowed
            Dim last As DateTime
            If _logged.TryGetValue(key, last) AndAlso DateTime.UtcNow - last < TimeSpan.FromHours(1) Then Exit Sub
            ' Stamped before the database write. If the write fails, this key is not retried for
            ' an hour.
            _logged(key) = DateTime.UtcNow

            Dim d As New DAL
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@Format", format, 0, 0)
            d.AddParameter("@Source", source, 0, 0)
            d.AddParameter("@ClientIP", Left(clientIP & "", 50), 0, 0)
            d.AddParameter("@UserAgent", Left(userAgent & "", 300), 0, 0)
            ' Stored inverted: 1 means refused.
            d.AddParameter("@Refused", If(allowed, 0, 1), 0, 0)
            d.ExecNonQuery("sptAuthTicketLegacyUseLog")
        Catch
            ' logging must never affect validation
        End Try
    End Sub

    Private Shared Function Left(s As String, n As Integer) As String
        ' s must not be Nothing; callers append "" first.
        If s.Length <= n Then Return s
        Return s.Substring(0, n)
    End Function

    ''' <summary>One validated ticket.</summary>
    Public Class Claims
        Public UserKey As Long
        Public CompanyKey As Long
        Public Scope As String = ""
        Public IssuedUtc As DateTime
        ''' <summary>
        ''' MaxValue means no expiry, matching how TryParseV2 converts a stored 0.
        ''' </summary>
        Public ExpiresUtc As DateTime = DateTime.MaxValue
        Public Extra As String = ""
        ' a non-empty value flags a legacy ticket; v2 tickets leave it empty
        Public LegacyFormat As String = ""
        Public ReadOnly Property IsLegacy As Boolean
            Get
                Return LegacyFormat.Length > 0
            End Get
        End Property
    End Class

End Class
