''' <summary>
''' Checks the sign-in and access rules: signed tickets with their scope and expiry, purpose-bound
''' sealing in KeyRing, the Utilities and EncryptorNet round trips, the dispatch gate's three modes,
''' registration checking, rights-based filtering in lookups, and the challenge and nonce of the two
''' digest authenticators. SecurityTests makes sure a key ring exists before each test. Application
''' settings that a test changes are set through WebContext and cleared in Finally.
''' </summary>
<Collection("web context")>
Public Class SecurityTests

    Public Sub New()
        ' xUnit creates a new instance of the class for every test, so this runs before each one.
        WebContext.EnsureKeyRing()
    End Sub

    <Fact>
    Public Sub AuthTicket_MintedTicketParses_TamperedOrOutOfScopeIsRefused()
        Dim ticket As String = AuthTicket.Mint(42, 7, AuthTicket.SCOPE_SESSION, DateTime.UtcNow.AddMinutes(5), "x")
        Dim claims As AuthTicket.Claims = Nothing
        ' With no required scope the session ticket is accepted, and the claims carry the user and
        ' company keys given to Mint.
        Assert.True(AuthTicket.TryParseV2(ticket, Nothing, claims))
        Assert.Equal(42L, claims.UserKey)
        Assert.Equal(7L, claims.CompanyKey)

        ' One changed character in the body fails the tag.
        Dim i As Integer = ticket.Length - 5
        ' Position i is five characters from the end. Swapping it for A, or for B when it already
        ' is A, guarantees the text differs from the original.
        Dim tampered As String = ticket.Substring(0, i) & If(ticket(i) = "A"c, "B", "A") & ticket.Substring(i + 1)
        Assert.False(AuthTicket.TryParseV2(tampered, Nothing, claims))
        ' A refused ticket leaves claims as Nothing, so a caller cannot act on claims left over
        ' from an earlier parse.
        Assert.Null(claims)
        ' A session ticket does not open a webdav-only door, and an expired one opens nothing.
        Assert.False(AuthTicket.TryParseV2(ticket, AuthTicket.SCOPE_WEBDAV, claims))
        ' An expiry one minute in the past is refused even with no scope requirement.
        Dim expired As String = AuthTicket.Mint(42, 7, AuthTicket.SCOPE_SESSION, DateTime.UtcNow.AddMinutes(-1))
        Assert.False(AuthTicket.TryParseV2(expired, Nothing, claims))
    End Sub

    <Fact>
    Public Sub KeyRing_RefusesAnotherPurpose()
        Dim sealedText As String = KeyRing.Protect("a", Encoding.UTF8.GetBytes("secret"))
        Assert.Equal("secret", Encoding.UTF8.GetString(KeyRing.Unprotect("a", sealedText)))
        ' Text sealed under purpose "a" does not open under purpose "b"; Unprotect returns Nothing
        ' instead of throwing.
        Assert.Null(KeyRing.Unprotect("b", sealedText))
    End Sub

    <Fact>
    Public Sub Encrypt_NewMethod_RoundTrip()
        ' Utilities' new method goes through Encryptor2 (AES).
        Dim u As New Utilities()
        Dim cipher As String = u.Encrypt("Straße 12", True, True)
        Assert.NotEqual("Straße 12", cipher)
        Assert.Equal("Straße 12", u.Decrypt(cipher, True, True))
        ' An empty input gives an empty output rather than a cipher text.
        Assert.Equal("", u.Encrypt("", True, True))
    End Sub

    <Fact>
    Public Sub DispatchGate_EnforceRefusesMissingOrBadTicket_LogAndOffLetThrough()
        Dim target As New CalendarManager()
        Dim noTicket As New ASObject()
        ' An expired ticket is as invalid as a forged one; a valid one goes on to the user check in
        ' the database.
        Dim badTicket As New ASObject()
        badTicket("authentication") = AuthTicket.Mint(42, 7, AuthTicket.SCOPE_SESSION, DateTime.UtcNow.AddMinutes(-1))
        Try
            ' In enforce mode, both a missing ticket and an expired one are refused.
            WebContext.Begin("DispatchAuth", "enforce")
            Assert.True(DispatchGate.Refuse(target, "CalendarManager", "getEvents", noTicket))
            Assert.True(DispatchGate.Refuse(target, "CalendarManager", "getEvents", badTicket))
            HttpContextApplication("DispatchAuth", "log")
            ' In log mode and in off mode, the same request without a ticket is let through.
            Assert.False(DispatchGate.Refuse(target, "CalendarManager", "getEvents", noTicket))
            HttpContextApplication("DispatchAuth", "off")
            Assert.False(DispatchGate.Refuse(target, "CalendarManager", "getEvents", noTicket))
        Finally
            WebContext.End("DispatchAuth")
        End Try
    End Sub

    <Fact>
    Public Sub ValidateRegistration_RefusesWithoutKey()
        Try
            WebContext.Begin()
            Dim handler As New RemoteObjectHandler()
            ' With no registration key in application state the check fails, sets the error
            ' message and leaves the key unset.
            Assert.False(handler.ValidateRegistration())
            Assert.Equal("Invalid Registration Code", handler.msRegistrationError)
            Assert.Null(System.Web.HttpContext.Current.Application("AppRegistrationKey"))
        Finally
            WebContext.End()
        End Try
    End Sub

    <Fact>
    Public Sub LeadLookup_UserWithoutViewOtherLeadsRight_GetsOwnLeadsOnly()
        Dim rights As New GALTEVIO.Framework.Rights(7, 3, False)
        ' The right is switched off in the private rights table while the request parameter claims
        ' it. The SQL must follow the rights object and limit rows to OwnerKey 7, the user's own
        ' key.
        CType(GetType(GALTEVIO.Framework.Rights).GetField("right", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(rights), ASObject)("viewOtherLeads") = False
        Dim lookup As New CommonFunctions.Lookup With {.userKey = 7, .companyKey = 3, .isSynchronous = True, .permissions = rights}
        lookup.lead(New ASObject From {{"parameters", New ASObject From {{"viewOtherLeadsRight", True}}}})
        Dim sql As String = CStr(GetType(CommonFunctions.Lookup).GetField("sql", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(lookup))
        Assert.Contains(" AND OwnerKey = 7", sql)
    End Sub

    <Fact>
    Public Sub OpportunityLookup_UserWithoutViewOtherOppRight_GetsOwnOpportunitiesOnly()
        Dim rights As New GALTEVIO.Framework.Rights(7, 3, False)
        ' Same pattern for opportunities: the rights object, not the parameter, decides, so the
        ' filter uses the account manager key 7.
        CType(GetType(GALTEVIO.Framework.Rights).GetField("right", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(rights), ASObject)("viewOtherOpp") = False
        Dim lookup As New CommonFunctions.Lookup With {.userKey = 7, .companyKey = 3, .isSynchronous = True, .permissions = rights}
        lookup.opportunity(New ASObject From {{"parameters", New ASObject From {{"viewOtherOppRight", True}}}})
        Dim sql As String = CStr(GetType(CommonFunctions.Lookup).GetField("sql", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(lookup))
        Assert.Contains(" AND l.AccountManagerKey = 7", sql)
    End Sub

    ''' <summary>
    ''' Changes a setting on the current context mid-test without beginning a new one.
    ''' </summary>
    Private Shared Sub HttpContextApplication(key As String, value As String)
        System.Web.HttpContext.Current.Application(key) = value
    End Sub

End Class

<Collection("web context")>
Public Class SignInTests

    <Fact>
    Public Sub EncryptorNet_Base64RoundTrip()
        Dim crypt As New EncryptorNet()
        Dim cipher As String = crypt.Encrypt("report 42", "k3y", False)
        Assert.NotEqual("report 42", cipher)
        Assert.Equal("report 42", New EncryptorNet().Decrypt(cipher, "k3y"))
        ' Decrypting with a different key must not give back the plaintext.
        Assert.NotEqual("report 42", New EncryptorNet().Decrypt(cipher, "other"))
    End Sub

    <Fact>
    Public Sub EncryptorNet_HexRoundTrip_LongKey()
        ' The key is longer than 32 characters, and the round trip uses non-ASCII text.
        Dim key As String = "a key longer than thirty-two characters"
        Assert.Equal("Straße 42", New EncryptorNet().Decrypt(New EncryptorNet().Encrypt("Straße 42", key), key))
    End Sub

    <Fact>
    Public Sub DigestAuthentication_WithoutHeader_ChallengesWith401()
        Dim context As System.Web.HttpContext = WebContext.Begin()
        Try
            Dim digest As New DigestAuthentication(context.Request, context.Response)
            ' With no Authorization header the request is refused, the status is set to 401 and a
            ' challenge header is written.
            Assert.False(digest.authenticated())
            Assert.Equal(401, context.Response.StatusCode)
            Dim challenge As String = context.Response.Headers("WWW-Authenticate")
            Assert.StartsWith("Digest realm=""Evrebex"", nonce=""", challenge)
            ' The nonce is 32 hex digits, and the challenge names MD5 and qop auth.
            Assert.Matches("nonce=""[0-9a-fA-F]{32}"", algorithm=""MD5"", qop=""auth""", challenge)
        Finally
            WebContext.End()
        End Try
    End Sub

    <Fact>
    Public Sub MacWebDAVDigestAuthentication_RefusesOtherSchemesWithoutLookup()
        Dim digest As New MacWebDAVDigestAuthentication("Basic dXNlcjpwdw==", "127.0.0.1", "PROPFIND")
        ' A header for another scheme is refused and leaves userKey at 0.
        Assert.False(digest.authenticated())
        Assert.Equal(0L, digest.userKey)
        ' The nonce depends on the host address and not on the method or header: the same address
        ' gives the same nonce, and a different address gives a different one.
        Assert.Equal(digest.nonceValue(), New MacWebDAVDigestAuthentication("", "127.0.0.1", "GET").nonceValue())
        Assert.NotEqual(digest.nonceValue(), New MacWebDAVDigestAuthentication("", "127.0.0.2", "GET").nonceValue())
    End Sub

End Class
