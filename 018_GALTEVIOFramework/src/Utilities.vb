' Shared helper class for logging, authentication tickets, RSA-signed site-admin messages and
' value conversion. To mint a ticket, getEncryptedAuthToken and getAuthTicket call AuthTicket.Mint
' when AuthTicket.MintV2Enabled is on; otherwise they encrypt a pipe-separated v1 string.
' parseAuth and parseAuthTicket reverse this: they send v2 tickets to AuthTicket.TryParseV2, and
' they decrypt and check v1 fields themselves before AuthTicket.LegacyAllowed has the final say.
' Site-admin messages are signed over "timestamp LF payload" with a private key from
' configuration, then checked against the embedded public key and any configured extra keys inside
' a time window; login handoffs also need a matching host and a nonce not yet used. The s field
' gives ParseStringToDate its default culture, and Dispose releases enc and moDataView.
Imports System.IO
Imports System.Security.Cryptography
Imports System
Imports System.Linq
Imports System.Web
Imports System.Web.HttpContext
Imports System.Configuration.ConfigurationSettings
Imports System.Text.RegularExpressions
Imports System.Web.Configuration.WebConfigurationManager
Imports System.Text
Imports System.Reflection
Imports System.Globalization
Imports System.Collections
Imports System.Math
Imports Google.GData.Calendar
Imports Google.GData.Extensions
Imports com.TheSilentGroup.Fluorine
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security

Partial Public Class Utilities

    Private arrErrors As New ArrayList
    Dim moDataView As DataView
    Dim Data As DataTable
    Dim enc As Encryptor
    Dim _ci As CultureInfo
    ''' <summary>
    ''' These two bounds match the SQL Server smalldatetime range, 1900-01-01 through 2079-06-06.
    ''' </summary>
    Dim smallDateTimeMin As Date = New Date(1900, 1, 1)
    Dim smallDateTimeMax As Date = New Date(2079, 6, 6)

    'Chilkat is a library used for email, encryption, decryption, certificates and to conect with Amazon and other server systems.
    Public Const ChilkatUnlockCode As String = "CHILKAT-UNLOCK-CODE"

    Private fontWithSize As String

    Public s As DBSession

    '--- Known leaked 2-part auth ticket user/company keys.
    ' Legacy two-part ("userkey|companykey") auth tokens for these user/companies have been
    ' publicly disclosed and must be rejected. Columns: User Key, Company Key.
    Private ReadOnly KNOWN_LEAKED_TWO_PART(,) As Long = New Long(,) {
        {68265, 75557},
        {16, 100}}

    '--- Timestamp skew allowed for "site_admin" requests (5 minutes).
    Public Const SITE_ADMIN_MAX_SKEW_SECONDS As Long = 5 * 60

    '--- RSA public key for site_admin requests and WEB-TO-WEB login handoffs.
    ' Brain signs requests to Official with the matching private key (held in Brain's web.config
    ' as SiteAdminPrivateKey, never in this repo). Official only verifies the signature.
    Private Const SITE_ADMIN_PUBLIC_KEY As String = "PFJTQUtleVZhbHVlPjxNb2R1bHVzPnVWQ1JpbUhFbVpUUkNUTmpJR0NlY1l5eXUzR0J0T2R0QTFmLzduZWxqYXlMZldFVTNnRDJEcGV1TnhtOW5nNmVmcTRQYkNGbDJNTzhrMHRiYkltdjAxRE9ycWlXK0xkMEFlWlEvWmFhODlpRXRlZmRCajdLR2p1QWYwYVQzNWRrcTBrNjdJUlpPOFB5M3BuSzlmU1JnTjVmeTl0U2dTSVFVaHpLMXNUUEhJTEQvUU5WSTJ1aDFhNmMvU0s5TG5KUWlVVGc2K2NlenBUSGRKQXh6aThSM053eksxdVBmZzdTWmpjN1B0WWlPTWlLMURWdHUrdnk2SlkxSEdtamlYZDNYSFY1a0ZVZUs4QW1zZUpTNXozQ29pSEhjTC9EU1BQSWkzSkRBcytONkZkYUJJRTI1akF5SFVYL2RKYWFWc3ZjOEpvekFqT3lBMHdLZitoWVpMbkM3T2lwOEVDUkViM1pHSjVnWEpFM2NKeXh1UEd6bDdEMjJOcnZZaTNSMUNFMTNXeDVYSGIvVlJSc1ZzeGtJVGNGZDZtd3M4UkxMSWdLWGdzbEFoWTcxM2l0cWRqc01DTldFNEh0dlhKUDNrSytweEh1enhGdEJYUmNBczBjY0JubE9EaklKMXQybmZKT1lOdXBUd0VlckQ2Z1VPR1U0dk5OYlVhSWhLd0x5Z3hOPC9Nb2R1bHVzPjxFeHBvbmVudD5BUUFCPC9FeHBvbmVudD48L1JTQUtleVZhbHVlPg=="

    '--- shorter-lived signature for the handoff URL (parameters land in URLs / logs / referrers).
    Public Const SITE_ADMIN_HANDOFF_MAX_SKEW_SECONDS As Long = 2 * 60

    '--- host (lowercased) | userkey | companykey | nonce | issuekey | brainuser
    Private Const SITE_ADMIN_HANDOFF_PREFIX As String = "autologin|"

    ''' <summary>
    ''' VB array bounds are inclusive, so New Byte(31) holds 32 bytes, and ENCRYPT2_IV below holds
    ''' 16.
    ''' </summary>
    Private ENCRYPT2_KEY As Byte() = New Byte(31) {}

    Private ENCRYPT2_IV As Byte() = New Byte(15) {}

    Private atzs() As Win32TimeZone
    Private tzs As New System.Collections.Hashtable  'A variable to use for caching the loaded tzs

    ''' <summary>
    ''' Fixed-width table with one 6-character slot per word: word n starts at offset (n-1)*6, so
    ''' "four" starts at 18 and is padded to "four  ".
    ''' </summary>
    Private Const Ones As String = "one   two   three four  five  six   seven eight nine  ten   "
    ''' <summary>
    ''' Each slot is 10 characters wide: "eleven" starts at offset 0, and "thirteen" starts at 20
    ''' followed by two spaces.
    ''' </summary>
    Private Const Teens = "eleven    twelve    thirteen  fourteen  fifteen   sixteen   seventeen eighteen  nineteen  "
    ''' <summary>
    ''' Each slot is 8 characters wide and the first slot is blank, so "twenty" is slot 2 at offset
    ''' 8 and "ninety" is slot 9 at offset 64.
    ''' </summary>
    Private Const Tens = "        twenty  thirty  forty   fifty   sixty   seventy eighty  ninety  "
    ''' <summary>
    ''' Each scale word fills a 12-character slot: "thousand" is at offset 0, "million" at 12 and
    ''' "quadrillion" at 48.
    ''' </summary>
    Private Const USThousands = "thousand    million     billion     trillion    quadrillion "
    Private certPolicy As New Sync.GoogleSyncV3.CertAllPolicy

    ''' <summary>
    ''' Regex alternatives are tried left to right, so the catch-all "bad" group takes any character
    ''' no earlier group matched and every character lands in some token. Comment markers get their
    ''' own "cmt" group so they can be told apart from the "/" and "*" operators.
    ''' </summary>
    Private Shared ReadOnly reportFormulaToken As New Regex("(?<ws>\s+)|(?<col>\[[^\[\]]*\])|(?<lit>#[^#']*#)|(?<num>[0-9]*\.?[0-9]+)|(?<sys>@@[A-Za-z]+)|(?<word>[A-Za-z_][A-Za-z0-9_]*)|(?<cmt>--|/\*|\*/)|(?<op><=|>=|<>|!=|[()+\-*/%=<>,])|(?<bad>.)", RegexOptions.Singleline)
    ''' <summary>
    ''' Case-insensitive set of allowed words: SQL keywords, functions, date-part abbreviations and
    ''' type names. It is built by splitting one space-separated string.
    ''' </summary>
    Private Shared ReadOnly reportFormulaWords As New HashSet(Of String)("case when then else end null is not and or like between in as over partition by order asc desc isnull nullif coalesce iif cast convert format round floor ceiling abs getdate datediff dateadd datepart datename year quarter month day left right len substring charindex replace str char upper lower ltrim rtrim sum avg min max count row_number yy yyyy qq q mm m dayofyear dy y dd d week wk ww weekday dw hour hh minute mi n second ss s iso_week isowk isoww varchar nvarchar nchar int bigint decimal numeric money float date datetime smalldatetime bit".Split(" "c), StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Matches one #...# literal or one [...] column reference. Unlike the tokenizer's "lit" group,
    ''' this literal may contain apostrophes.
    ''' </summary>
    Private Shared ReadOnly reportFormulaRefOrText As New Regex("#[^#]*#|\[[^\[\]]*\]")
    Private Shared _appFolder As String = Nothing

    ''' <summary>
    ''' The three log methods each fetch the log4net logger named "Evrebex" and write at their own
    ''' level.
    ''' </summary>
    Public Overloads Sub logError(ByVal msg As String)
        Dim logger As log4net.ILog = log4net.LogManager.GetLogger("Evrebex")
        logger.Error(msg)
    End Sub
    Public Overloads Sub logWarning(ByVal msg As String)
        Dim logger As log4net.ILog = log4net.LogManager.GetLogger("Evrebex")
        logger.Warn(msg)
    End Sub
    Public Overloads Sub logDebug(ByVal msg As String)
        Dim logger As log4net.ILog = log4net.LogManager.GetLogger("Evrebex")
        logger.Debug(msg)
    End Sub

    ''' <summary>
    ''' A message is written only when level is no higher than the LoggingLevel app setting (0 when
    ''' blank). With the setting at 2, level 1 is written and level 3 is skipped.
    ''' </summary>
    Public Overloads Sub logToFile(ByVal message As String, ByVal level As Integer, Optional ByVal fileName As String = "logfile.wjlog")
        '   Make sure that you're supposed to log
        If level <= OverrideBlank(GetAppSetting("LoggingLevel"), 0) Then
            Try
                ' Only levels 1 to 4 reach writeToLog. Level 0 passes the threshold check but
                ' matches no Case, so nothing is written.
                Select Case level
                    Case 1
                        writeToLog(message, fileName)
                    Case 3
                        writeToLog(message, fileName)
                    Case 2
                        writeToLog(message, fileName)
                    Case 4
                        writeToLog(message, fileName)
                End Select
            Catch ex As Exception
                ' The fallback write to log\LogErrors.wjlog is not inside its own Try, so if it
                ' also fails the exception leaves logToFile.
                Dim sw As New StreamWriter(AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "\log\LogErrors.wjlog", True)
                sw.WriteLine("method => logToFile")

                sw.WriteLine("message => Unable to write to " & fileName & " Log file.  " & message)
                sw.Close()
                sw = Nothing
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Appends one line, prefixed with the current local time, to the named file in the
    ''' application's log folder. The file is opened and closed on every call.
    ''' </summary>
    Public Sub writeToLog(ByVal ms As String, ByVal fileName As String)
        Dim sw As New StreamWriter(AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "\log\" & fileName, True)
        sw.WriteLine(Now.ToString & " " & ms)
        sw.Close()
        sw = Nothing
    End Sub

    ''' <summary>
    ''' Passes every argument as a parameter of the stored procedure sptEmailSendLogInsert. urlKey
    ''' and resendEmailSendLogKey go through DBValue first, while the other arguments are passed as
    ''' they are.
    ''' </summary>
    Public Sub logEmailToDB(ByVal emailID As String, ByVal companyKey As Long, ByVal userKey As Long, ByVal emailFromAddress As String, ByVal emailToAddress As String, _
                            ByVal subject As String, ByVal body As String, ByVal callingApplicationID As String, ByVal message As String, Optional ByVal smtpServer As String = "", _
                            Optional ByVal fileName As String = "", Optional ByVal EmailFlag As Int16 = 0, Optional ByVal NotificationID As String = "", Optional ByVal SendEmail As Integer = 1, Optional ByVal SendNotification As Integer = 0, _
                            Optional ByVal Entity As String = "", Optional ByVal EntityKey As Long = 0, Optional ByVal urlKey As Long = 0, Optional ByVal resendEmailSendLogKey As Long = 0)
        Dim myStoredProcedure As New DAL
        myStoredProcedure.RemoveParameters()
        myStoredProcedure.AddParameter("@EmailSendLogID", emailID)
        myStoredProcedure.AddParameter("@CompanyKey", companyKey)
        myStoredProcedure.AddParameter("@UserKey", userKey)
        myStoredProcedure.AddParameter("@EmailFromAddress", emailFromAddress)
        myStoredProcedure.AddParameter("@EmailToAddress", emailToAddress)
        myStoredProcedure.AddParameter("@Subject", subject)
        myStoredProcedure.AddParameter("@Body", body)
        myStoredProcedure.AddParameter("@CallingApplicationID", callingApplicationID)
        myStoredProcedure.AddParameter("@Message", message)
        myStoredProcedure.AddParameter("@SMTPServer", smtpServer)
        myStoredProcedure.AddParameter("@FileName", fileName)
        myStoredProcedure.AddParameter("@EmailFlag", EmailFlag)
        ' Parameter names differ from argument names here: SendEmail fills @Emailed and
        ' SendNotification fills @SysMessage.
        myStoredProcedure.AddParameter("@Emailed", SendEmail)
        myStoredProcedure.AddParameter("@SysMessage", SendNotification)
        myStoredProcedure.AddParameter("@Entity", Entity)
        myStoredProcedure.AddParameter("@EntityKey", EntityKey)
        myStoredProcedure.AddParameter("@UrlKey", DBValue(urlKey))
        myStoredProcedure.AddParameter("@ResendEmailSendLogKey", DBValue(resendEmailSendLogKey))
        myStoredProcedure.ExecNonQuery("sptEmailSendLogInsert")
    End Sub

    ''' <summary>
    ''' Returns the decimal text of the Int32 hash code of a new GUID string, so the result can
    ''' carry a leading minus sign.
    ''' </summary>
    Public Function logEmailGetUniqueID() As String
        Dim g As Guid = Guid.NewGuid()
        Return g.ToString().GetHashCode().ToString()
    End Function

    Public Sub logIssueToAdmin()

    End Sub

    ''' <summary>
    ''' With v2 minting on, the expiry is at least one day away, because Max(daysToExpire, 1) turns
    ''' 0 or a negative value into 1.
    ''' </summary>
    Public Function getEncryptedAuthToken(ByVal userKey As Long, ByVal companyKey As Long, Optional ByVal daysToExpire As Long = 5, Optional ByVal lastPositionText As String = "", Optional ByVal scope As String = "session") As String
        If AuthTicket.MintV2Enabled() Then
            Return AuthTicket.Mint(userKey, companyKey, scope, v2Expiry(scope, DateTime.UtcNow.AddDays(Math.Max(daysToExpire, 1))), lastPositionText)
        End If

        '--- v1
        If scope = "twofactor" Then lastPositionText = "2fa"
        ' The extra text becomes a fifth pipe-separated field, which parseAuthTicket reads back as
        ' Extra. When scope is "twofactor", this field is "2fa" and replaces whatever text the
        ' caller passed.
        If lastPositionText.Length > 0 Then
            lastPositionText = "|" & lastPositionText
        End If

        ' v1 layout is salt|userkey|companykey|expiry[|extra], with the expiry written in UTC by
        ' Date.ToString in the current culture, then encrypted.
        Return Encrypt(AuthTokenSalt() & "|" & OverrideBlank(userKey, 0) & "|" & OverrideBlank(companyKey, 0) & "|" & Now.ToUniversalTime.AddDays(daysToExpire).ToString & lastPositionText, True, False)
    End Function

    '--- random leading field of a v1 ticket, a positive integer
    Private Function AuthTokenSalt() As Integer
        ' Four random bytes; masking with Integer.MaxValue drops the sign bit, and the Mod and +1
        ' give a range of 1 to 2147483646. For example, a masked value of 2147483646 gives 0 after
        ' Mod, then 1.
        Dim bytes(3) As Byte
        Using rng As New RNGCryptoServiceProvider()
            rng.GetBytes(bytes)
        End Using
        Return ((BitConverter.ToInt32(bytes, 0) And Integer.MaxValue) Mod (Integer.MaxValue - 1)) + 1
    End Function

    '--- iCal autologin tickets never expire, as the URL cannot be changed.
    Private Function v2Expiry(ByVal scope As String, ByVal expiresUtc As DateTime) As DateTime
        ' Only the "ical" scope is forced to DateTime.MaxValue; every other scope keeps the expiry
        ' the caller computed.
        If scope = "ical" Then
            Return DateTime.MaxValue
        End If
        Return expiresUtc
    End Function

    ''' <summary>
    ''' AuthTicket.NO_EXPIRY maps to DateTime.MaxValue under v2. v1 has no way to express "never",
    ''' so without v2 a NO_EXPIRY request needs legacyTicket or it throws.
    ''' </summary>
    Public Function getAuthTicket(ByVal userKey As Long, ByVal companyKey As Long, ByVal scope As String, ByVal lifetime As System.TimeSpan, Optional ByVal extra As String = "",
                           Optional ByVal legacyTicket As String = Nothing) As String
        If AuthTicket.MintV2Enabled() Then
            Dim expiresUtc As DateTime = If(lifetime <> AuthTicket.NO_EXPIRY, v2Expiry(scope, DateTime.UtcNow.Add(lifetime)), DateTime.MaxValue)
            Return AuthTicket.Mint(userKey, companyKey, scope, expiresUtc, extra)
        End If
        ' When v2 minting is off and a legacyTicket is given, it is returned unchanged whatever
        ' the lifetime.
        If legacyTicket IsNot Nothing Then
            Return legacyTicket
        End If
        If lifetime = AuthTicket.NO_EXPIRY Then Throw New ArgumentException("a ticket that never expires needs legacyTicket")
        ' Calls the string-expiry overload, which writes the UTC expiry text into the v1 ticket.
        Return getEncryptedAuthToken(userKey, companyKey, DateTime.UtcNow.Add(lifetime).ToString, extra, scope)
    End Function

    ''' <summary>
    ''' Builds the same v1 layout as getEncryptedAuthToken but ignores MintV2Enabled and scope, so
    ''' the result is always a v1 ticket.
    ''' </summary>
    Public Function getLegacyAuthToken(ByVal userKey As Long, ByVal companyKey As Long, ByVal daysToExpire As Long, Optional ByVal extra As String = "") As String
        Return Encrypt(AuthTokenSalt() & "|" & OverrideBlank(userKey, 0) & "|" & OverrideBlank(companyKey, 0) & "|" & Now.ToUniversalTime.AddDays(daysToExpire).ToString & If(extra.Length > 0, "|" & extra, ""), True, False)
    End Function

    ''' <summary>
    ''' This overload takes the expiry as text. Under v2, text that does not parse falls back to
    ''' five days from now; under v1, blank text becomes now plus five days in UTC.
    ''' </summary>
    Public Function getEncryptedAuthToken(ByVal userKey As Long, ByVal companyKey As Long, ByVal expireTime As String, Optional ByVal lastPositionText As String = "", Optional ByVal scope As String = "session") As String
        If AuthTicket.MintV2Enabled() Then
            Dim expiresUtc As DateTime
            If Not DateTime.TryParse(OverrideBlank(expireTime), expiresUtc) Then
                expiresUtc = DateTime.UtcNow.AddDays(5)
            End If
            Return AuthTicket.Mint(userKey, companyKey, scope, v2Expiry(scope, expiresUtc), lastPositionText)
        End If

        If scope = "twofactor" Then lastPositionText = "2fa"
        If lastPositionText.Length > 0 Then
            lastPositionText = "|" & lastPositionText
        End If
        If expireTime = "" Then expireTime = Now.ToUniversalTime.AddDays(5).ToString
        Return Encrypt(AuthTokenSalt() & "|" & OverrideBlank(userKey, 0) & "|" & OverrideBlank(companyKey, 0) & "|" & expireTime & lastPositionText, True, False)
    End Function

    ''' <summary>
    ''' Thin wrapper over parseAuthTicket that returns only the two keys. When parsing fails, the
    ''' ByRef keys are left unchanged.
    ''' </summary>
    Public Function parseAuth(ByVal auth As String, ByRef userKey As Long, ByRef companyKey As Long, Optional ByVal legacy As Boolean = False, Optional ByVal scopes As String = Nothing) As Boolean
        Dim claims As AuthTicket.Claims = Nothing
        If Not parseAuthTicket(auth, claims, legacy, scopes) Then Return False

        userKey = claims.UserKey
        companyKey = claims.CompanyKey
        Return True
    End Function

    ''' <summary>
    ''' claims is set to Nothing first and assigned only after every check passes, so a False result
    ''' always leaves it Nothing.
    ''' </summary>
    Public Function parseAuthTicket(ByVal auth As String, ByRef claims As AuthTicket.Claims, Optional ByVal legacy As Boolean = False, Optional ByVal scopes As String = Nothing) As Boolean
        claims = Nothing

        auth = OverrideBlank(auth)
        If auth.Length = 0 Then Return False

        ' v2 tickets are checked by AuthTicket.TryParseV2, which also receives scopes; everything
        ' else is treated as an encrypted v1 ticket.
        If AuthTicket.IsV2(auth) Then
            Return AuthTicket.TryParseV2(auth, scopes, claims)
        End If

        Dim DecryptedValue As String
        Try
            ' Any decryption failure counts as "not a ticket" rather than being raised.
            DecryptedValue = Decrypt(auth, True, False)
        Catch ex As Exception
            Return False
        End Try

        'temp handling of data in the database with old silent-styled encryption
        If DecryptedValue.Length = 0 Then Return False

        Dim responses() As String = Split(DecryptedValue, "|")
        Dim willingnessToGo As New AuthTicket.Claims

        '--- V1-4: random | userkey | companykey | expiry [| extra]
        If responses.Length >= 4 Then
            ' A v1-4 ticket such as "17|12|34|<expiry>|2fa" has field 0 as the salt, which is
            ' ignored, fields 1 and 2 as the keys, and field 3 as the expiry.
            If Not (ValidateNumber(responses(1)) And ValidateNumber(responses(2))) Then Return False
            willingnessToGo.UserKey = CLng(responses(1))
            willingnessToGo.CompanyKey = CLng(responses(2))

            Dim temp As DateTime
            ' The expiry is read with DateTime.TryParse in the current culture and compared with
            ' UTC now, matching how the minting methods write it. A past or unreadable expiry
            ' rejects the ticket.
            If Not (DateTime.TryParse(responses(3), temp)) OrElse (temp < System.DateTime.Now.ToUniversalTime) Then Return False
            willingnessToGo.ExpiresUtc = temp
            ' Fields 4 and later are joined back with "|" so that extra text containing pipes
            ' survives the split.
            If responses.Length > 4 Then willingnessToGo.Extra = String.Join("|", responses, 4, responses.Length - 4)
            willingnessToGo.LegacyFormat = "v1-4"

            ' Only the "2fa" extra gives the ticket a scope and is checked against scopes; other
            ' v1-4 tickets reach LegacyAllowed without a scope check.
            If willingnessToGo.Extra = "2fa" Then
                willingnessToGo.Scope = "twofactor"
                If Not AuthTicket.ScopeAllowed(willingnessToGo.Scope, scopes) Then Return False
            End If
            '--- Legacy(!): Ancient V1-2; only accepted when the caller allows legacy tickets
        ElseIf legacy AndAlso responses.Length >= 2 AndAlso ValidateNumber(responses(0)) AndAlso ValidateNumber(responses(1)) Then
            ' v1-2 layout is userkey|companykey[|expiry]. A 4-field string would already have been
            ' taken by the branch above, so in practice this branch sees two or three fields.
            willingnessToGo.UserKey = CLng(responses(0))
            willingnessToGo.CompanyKey = CLng(responses(1))

            '--- check for token leaks ONLY for these "no expire" tickets
            If responses.Length = 2 Then
                ' The leaked-key list is checked only for exactly two fields, that is, tickets
                ' with no expiry. For example "16|100" is rejected, while "16|100|<future expiry>"
                ' is not.
                For i As Integer = 0 To KNOWN_LEAKED_TWO_PART.GetUpperBound(0)
                    If willingnessToGo.UserKey = KNOWN_LEAKED_TWO_PART(i, 0) AndAlso willingnessToGo.CompanyKey = KNOWN_LEAKED_TWO_PART(i, 1) Then
                        Return False
                    End If
                Next
            End If

            If responses.Length >= 3 Then
                Dim temp As DateTime
                If Not (DateTime.TryParse(responses(2), temp)) OrElse (temp < System.DateTime.Now.ToUniversalTime) Then Return False
                willingnessToGo.ExpiresUtc = temp
            End If
            willingnessToGo.LegacyFormat = "v1-2"
        Else
            Return False
        End If

        ' LegacyAllowed gets the last word on each v1 format for these keys, so even a well-formed
        ' v1 ticket can be refused here.
        If Not AuthTicket.LegacyAllowed(willingnessToGo.LegacyFormat, willingnessToGo.UserKey, willingnessToGo.CompanyKey) Then
            Return False
        End If

        claims = willingnessToGo
        Return True
    End Function

    ''' <summary>
    ''' Whole seconds since the Unix epoch in UTC, written in invariant culture so that the signer
    ''' and the verifier agree on the digits.
    ''' </summary>
    Public Function SiteAdminTimestamp() As String
        Return CLng(Math.Floor((DateTime.UtcNow - New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalSeconds)).ToString(CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The key argument is Base64 text of an RSA XML key string. The same helper loads both private
    ''' and public keys, and callers dispose the returned provider.
    ''' </summary>
    Private Function SiteAdminRsa(ByVal key As String) As RSACng
        Dim provider As New RSACng()
        provider.FromXmlString(Encoding.UTF8.GetString(Convert.FromBase64String(key)))
        Return provider
    End Function

    ''' <summary>
    ''' Signs UTF-8 "ts LF xml" with SHA-256 and PKCS#1 v1.5 padding and returns lowercase hex, two
    ''' characters per byte.
    ''' </summary>
    Public Function SiteAdminSignature(ByVal ts As String, ByVal xml As String) As String
        Dim privateKey As String = OverrideBlank(GetAppSetting("SiteAdminPrivateKey"))
        ' Without the SiteAdminPrivateKey setting the signature is empty, and SiteAdminHexBytes
        ' later rejects an empty signature.
        If privateKey.Length = 0 Then Return ""

        Using provider As RSACng = SiteAdminRsa(privateKey)
            Dim signature As Byte() = provider.SignData(Encoding.UTF8.GetBytes(OverrideBlank(ts) & vbLf & OverrideBlank(xml)), HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1)
            Dim sb As New StringBuilder(signature.Length * 2)
            For Each b As Byte In signature
                sb.Append(b.ToString("x2"))
            Next
            Return sb.ToString()
        End Using
    End Function

    ''' <summary>
    ''' Returns the timestamp and the signature through ByRef, so the signature covers exactly the
    ''' ts the caller sends.
    ''' </summary>
    Public Sub SiteAdminSign(ByVal xml As String, ByRef ts As String, ByRef sig As String)
        ts = SiteAdminTimestamp()
        sig = SiteAdminSignature(ts, xml)
    End Sub

    ''' <summary>
    ''' Builds a form-encoded body; only xml needs escaping, since ts is digits and sig is hex.
    ''' </summary>
    Public Function SiteAdminBody(ByVal xml As String) As String
        Dim ts As String = ""
        Dim sig As String = ""
        SiteAdminSign(xml, ts, sig)
        Return "xml=" & Uri.EscapeDataString(OverrideBlank(xml)) & "&ts=" & ts & "&sig=" & sig
    End Function

    Public Function VerifySiteAdminRequest(ByVal xml As String, ByVal ts As String, ByVal sig As String, ByRef err As String) As Boolean
        ' Payloads with the handoff prefix are refused, so a signed login handoff cannot be reused
        ' as a site_admin request with its longer 5-minute window.
        If OverrideBlank(xml).StartsWith(SITE_ADMIN_HANDOFF_PREFIX, StringComparison.Ordinal) Then
            err = "a login handoff is not a site_admin request"
            Return False
        End If
        Return SiteAdminVerify(xml, ts, sig, SITE_ADMIN_MAX_SKEW_SECONDS, err)
    End Function

    ''' <summary>
    ''' The payload is prefix + lowercased host|userkey|companykey|nonce|issuekey|brainuser, where
    ''' the nonce is 16 random bytes in hex. It is encoded with KeyRing.Base64UrlEncode and returned
    ''' as query-string fragments.
    ''' </summary>
    Public Function SiteAdminLoginHandoff(ByVal host As String, ByVal userKey As Long, ByVal companyKey As Long, ByVal issueKey As String, ByVal brainUser As String) As String
        Dim nonceBytes(15) As Byte
        Dim nonce, payload, ts, sig As String
        Using rng As New RNGCryptoServiceProvider()
            rng.GetBytes(nonceBytes)
        End Using
        nonce = BitConverter.ToString(nonceBytes).Replace("-", "").ToLowerInvariant()
        payload = SITE_ADMIN_HANDOFF_PREFIX & OverrideBlank(host).ToLowerInvariant() & "|" & userKey & "|" & companyKey & "|" & nonce & "|" & OverrideBlank(issueKey) & "|" & OverrideBlank(brainUser)
        ts = SiteAdminTimestamp()
        sig = SiteAdminSignature(ts, payload)
        ' With no private key configured, the signature is empty and the method returns "" instead
        ' of a link that would fail verification.
        If sig.Length = 0 Then Return ""
        Return "&sa=" & KeyRing.Base64UrlEncode(Encoding.UTF8.GetBytes(payload)) & "&sat=" & ts & "&sas=" & sig
    End Function

    ''' <summary>
    ''' The signature is checked before the payload is parsed, and the host and nonce checks come
    ''' last. login stays Nothing unless every step passes.
    ''' </summary>
    Public Function VerifySiteAdminLoginHandoff(ByVal sa As String, ByVal sat As String, ByVal sas As String, ByVal host As String, ByRef login As SiteAdminLogin, ByRef err As String) As Boolean
        login = Nothing
        Dim payloadBytes As Byte() = KeyRing.Base64UrlDecode(OverrideBlank(sa))
        If payloadBytes Is Nothing OrElse payloadBytes.Length = 0 Then
            err = "missing or invalid payload"
            Return False
        End If

        Dim payload As String = Encoding.UTF8.GetString(payloadBytes)
        If Not SiteAdminVerify(payload, sat, sas, SITE_ADMIN_HANDOFF_MAX_SKEW_SECONDS, err) Then Return False

        ' Splitting with a limit of 6 keeps any further pipes inside brainuser, and a payload
        ' without the prefix gives an empty array.
        Dim parts As String() = If(payload.StartsWith(SITE_ADMIN_HANDOFF_PREFIX, StringComparison.Ordinal), payload.Substring(SITE_ADMIN_HANDOFF_PREFIX.Length).Split(New Char() {"|"c}, 6), New String() {})
        Dim candidate As New SiteAdminLogin
        ' NumberStyles.None accepts digits only, with no sign or whitespace, and both keys must be
        ' positive. The nonce must have 32 characters, the hex length of 16 random bytes.
        If Not (parts.Length = 6 AndAlso Long.TryParse(parts(1), NumberStyles.None, CultureInfo.InvariantCulture, candidate.UserKey) AndAlso Long.TryParse(parts(2), NumberStyles.None, CultureInfo.InvariantCulture, candidate.CompanyKey) AndAlso candidate.UserKey > 0 AndAlso candidate.CompanyKey > 0) OrElse parts(3).Length <> 32 Then
            err = "malformed payload"
            Return False
        End If

        candidate.Host = parts(0)
        candidate.Nonce = parts(3)
        candidate.IssueKey = parts(4)
        candidate.BrainUser = parts(5)

        ' The host is compared case-insensitively; the signer lowercased it when building the
        ' payload.
        If Not String.Equals(candidate.Host, OverrideBlank(host), StringComparison.OrdinalIgnoreCase) Then
            err = "signed for host " & candidate.Host & ", not " & host
            Return False
        End If

        '--- each nonce is accepted once
        If HttpRuntime.Cache.Add("SiteAdminLoginNonce:" & candidate.Nonce, True, Nothing, DateTime.UtcNow.AddSeconds(240), System.Web.Caching.Cache.NoSlidingExpiration, System.Web.Caching.CacheItemPriority.NotRemovable, Nothing) IsNot Nothing Then
            ' Cache.Add returns the existing entry when the key is already stored and Nothing when
            ' it adds the new one, so a non-Nothing result means the nonce was already used. The
            ' 240-second lifetime covers the whole ±120-second timestamp window.
            err = "link already used"
            Return False
        End If

        login = candidate
        Return True
    End Function

    ''' <summary>
    ''' Checks in order: the timestamp parses as digits, it is within maxSkewSeconds of now in
    ''' either direction, and the hex signature verifies with some public key. Every failure sets
    ''' err; success leaves err unchanged.
    ''' </summary>
    Private Function SiteAdminVerify(ByVal payload As String, ByVal ts As String, ByVal sig As String, ByVal maxSkewSeconds As Long, ByRef err As String) As Boolean
        Dim sentSeconds As Long
        If Not Long.TryParse(OverrideBlank(ts), NumberStyles.None, CultureInfo.InvariantCulture, sentSeconds) Then
            err = "missing or invalid timestamp"
            Return False
        End If

        Dim nowSeconds As Long = CLng(SiteAdminTimestamp())
        ' For example, sent=1000 and now=1400 gives a gap of 400, which is rejected under the
        ' 300-second site_admin window and also under the 120-second handoff window.
        If Math.Abs(nowSeconds - sentSeconds) > maxSkewSeconds Then
            err = "timestamp outside the allowed window"
            Return False
        End If

        Dim sigBytes As Byte() = SiteAdminHexBytes(OverrideBlank(sig))
        If sigBytes IsNot Nothing Then
            Dim signedBytes As Byte() = Encoding.UTF8.GetBytes(OverrideBlank(ts) & vbLf & OverrideBlank(payload))
            If SiteAdminVerifyWith(SITE_ADMIN_PUBLIC_KEY, signedBytes, sigBytes) Then Return True
            ' Extra public keys come from the SiteAdminPublicKey setting as a comma-separated
            ' list; blank entries are skipped and the first key that verifies wins.
            For Each extraKey As String In OverrideBlank(GetAppSetting("SiteAdminPublicKey")).Split(","c)
                If extraKey.Trim().Length > 0 AndAlso SiteAdminVerifyWith(extraKey.Trim(), signedBytes, sigBytes) Then Return True
            Next
        End If

        err = "invalid signature"
        Return False
    End Function

    ''' <summary>
    ''' A key that fails to load or a malformed signature gives False, so one bad configured key
    ''' does not stop the other keys from being tried.
    ''' </summary>
    Private Function SiteAdminVerifyWith(ByVal publicKey As String, ByVal signedBytes As Byte(), ByVal sig As Byte()) As Boolean
        Try
            Using provider As RSACng = SiteAdminRsa(publicKey)
                Return provider.VerifyData(signedBytes, sig, HashAlgorithmName.SHA256, RSASignaturePadding.Pkcs1)
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Empty or odd-length input gives Nothing. "0aff" gives {&amp;H0A, &amp;HFF}, and any pair
    ''' that is not hex, such as "zz", also gives Nothing.
    ''' </summary>
    Private Function SiteAdminHexBytes(ByVal hex As String) As Byte()
        If hex.Length = 0 OrElse hex.Length Mod 2 <> 0 Then Return Nothing
        Dim bytes(hex.Length \ 2 - 1) As Byte
        For i As Integer = 0 To bytes.Length - 1
            If Not Byte.TryParse(hex.Substring(i * 2, 2), NumberStyles.AllowHexSpecifier, CultureInfo.InvariantCulture, bytes(i)) Then Return Nothing
        Next
        Return bytes
    End Function

    ''' <summary>
    ''' Maps a possibly null object to 1 or 0; anything OverrideNull turns into False becomes 0.
    ''' </summary>
    Public Function BoolToDB(ByVal oValue As Object) As Short
        Dim bValue As Boolean = OverrideNull(oValue, False)
        If bValue Then
            BoolToDB = 1
        Else
            BoolToDB = 0
        End If
    End Function

    ' Utility to set the data in a row from an ASObject.  This is useful for sending in forms that
    ' have the same structure for the DataTable as the input map is fairly simple.

    Public Sub MapASToRow(ByVal row As DataRow, ByVal obj As ASObject)
        ' Only columns whose names appear in obj are written; the rest of the row keeps its
        ' values.
        For Each col As DataColumn In row.Table.Columns
            If obj.ContainsKey(col.ColumnName) Then
                ' DateTime columns are set to DBNull when the value is blank; otherwise Date.Parse
                ' reads the value in the current culture and throws on unreadable text.
                If col.DataType.ToString = "System.DateTime" Then
                    If OverrideNull(obj(col.ColumnName)).Length = 0 Then
                        row.Item(col.ColumnName) = DBNull.Value
                    Else
                        row.Item(col.ColumnName) = Date.Parse(obj(col.ColumnName))
                    End If
                Else
                    row.Item(col.ColumnName) = DBValue(obj(col.ColumnName))
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Clears both fields after disposing them, so calling Dispose again does nothing.
    ''' </summary>
    Sub Dispose()
        If Not IsNothing(enc) Then enc.Dispose()
        If Not IsNothing(moDataView) Then moDataView.Dispose()
        enc = Nothing
        moDataView = Nothing
    End Sub
    Public Function JSSafe(ByVal oVal As Object, Optional ByVal bReplaceByBlank As Boolean = False) As String
        ' Backslashes are doubled first, so the backslashes added by the later quote escapes are
        ' not doubled again. For example, a\b'c becomes a\\b\'c.
        Dim sCleaned As String = Replace(OverrideNull(oVal), "\", "\\")
        If bReplaceByBlank Then
            sCleaned = Replace(sCleaned, "'", "")
            sCleaned = Replace(sCleaned, Chr(34), "")
        Else
            sCleaned = Replace(sCleaned, "'", "\'")
            sCleaned = Replace(sCleaned, Chr(34), "\'")
        End If

        sCleaned = Replace(sCleaned, ";", "")
        ' Semicolons are removed, and "</" becomes "<\/" so the value cannot end an enclosing
        ' script block. CRLF pairs become <br>.
        sCleaned = Replace(sCleaned, "</", "<\/")
        sCleaned = Replace(sCleaned, vbCrLf, "<br>")

        Return sCleaned
    End Function

    ''' <summary>
    ''' Null or empty input, and any text DateTime.Parse rejects, return DateTime.MinValue instead
    ''' of throwing.
    ''' </summary>
    Public Function ParseStringToDate(ByVal sDate As String, Optional ByVal CultureIndex As Short = -1) As Date

        If sDate Is Nothing Then
            Return DateTime.MinValue
        End If

        If sDate.Length = 0 Then
            Return DateTime.MinValue
        End If

        ' CultureIndex -1 means the caller passed none; if the s field is set, its Culture is
        ' used, otherwise -1 is passed on to ci as it is.
        If CultureIndex = -1 Then
            ' Try to get the current culture index from the database so that we can parse dates
            ' according to the accounts desired culture
            If Not IsNothing(s) Then
                CultureIndex = s.Culture
            End If
        End If

        Dim sDateParsed As Date
        Try
            sDateParsed = DateTime.Parse(sDate, ci(CultureIndex), DateTimeStyles.AllowWhiteSpaces)
        Catch ex As Exception
            Return DateTime.MinValue
        End Try
        Return sDateParsed

    End Function
End Class
