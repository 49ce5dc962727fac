Public Class AuthenticationTests

    Private Shared Function Propfind(ByVal ticket As String) As Integer
        Return DavSite.Send("PROPFIND", "/webdav/", {"Depth: 0", "DORLEMEXAuthentication: " & ticket}).Status
    End Function

    <Fact>
    Public Sub TicketsAreCheckedForSignatureExpiryAndGrace()
        ' A signed v2 ticket goes on; a tampered or expired one falls back to the Digest challenge.
        Dim good As String = DavSite.Ticket("session")
        Assert.Equal(207, Propfind(good))
        Dim last As Char = good(good.Length - 2)
        Assert.Equal(401, Propfind(good.Substring(0, good.Length - 2) & If(last = "A"c, "B"c, "A"c) & good.Substring(good.Length - 1)))
        Assert.Equal(401, Propfind(DavSite.Ticket("session", Date.UtcNow.AddMinutes(-1))))
        Assert.Equal(401, Propfind(DavSite.Ticket("report")))
        ' A legacy ticket (random|user|company|expiry, encrypted) is taken while no AuthTicketLegacyUntil is set.
        Assert.Equal(207, Propfind(New ObtaVia.Utilities().Encrypt("42|5|7|01/01/2030 10:00:00 AM")))
    End Sub

    <Fact>
    Public Sub LegacyTicketStampedInTicksIsTakenOnlyWhileFresh()
        ' random|user|company|stamp in UTC ticks: a stamp just made goes on, one made two hours ago gets no listing.
        Assert.Equal(207, Propfind(New ObtaVia.Utilities().Encrypt("42|5|7|" & Date.UtcNow.Ticks)))
        Assert.NotEqual(207, Propfind(New ObtaVia.Utilities().Encrypt("42|5|7|" & Date.UtcNow.AddHours(-2).Ticks)))
    End Sub

    <Fact>
    Public Sub LegacyTicketPastItsExpiryIsRefused()
        ' random|user|company|expiry: a ticket that expired yesterday is answered 401.
        Assert.Equal(401, Propfind(New ObtaVia.Utilities().Encrypt("42|5|7|" & Date.UtcNow.AddDays(-1).ToString())))
    End Sub

    <Fact>
    Public Sub DigestChallengeThenBackEndVerifiedLogin()
        Dim challenge As DavRequest = DavSite.Send("PROPFIND", "/webdav/", {"Depth: 0"})
        Assert.Equal(401, challenge.Status)
        Dim f As Dictionary(Of String, String) = DavSite.DigestFields(challenge.ResponseHeaders("WWW-Authenticate"))
        Assert.Equal("Evrebex", f("realm"))

        Dim login = Function(user As String, password As String) As Integer
                        Dim ha1 As String = DavSite.Md5(user & ":Evrebex:" & password)
                        Dim resp As String = DavSite.Md5(ha1 & ":" & f("nonce") & ":00000001:c0ffee:auth:" & DavSite.Md5("PROPFIND:/webdav/"))
                        Dim header As String = "Authorization: Digest username=""" & user & """, realm=""Evrebex"", nonce=""" & f("nonce") &
                            """, uri=""/webdav/"", qop=auth, nc=00000001, cnonce=""c0ffee"", response=""" & resp & """"
                        Return DavSite.Send("PROPFIND", "/webdav/", {"Depth: 0", header}).Status
                    End Function
        Assert.Equal(207, login("ann", DavSite.Password))
        ' The second login is checked against the cached HA1 first, then by the back end; both refuse it.
        Assert.Equal(401, login("ann", "wrong"))
        Assert.Equal(207, login("ann", DavSite.Password))
    End Sub

    <Fact>
    Public Sub CrossDomainPolicyAllowsOnlyTheApplicationSite()
        ' Plugin content of another site may not read the server with the user's credentials: only the host of DORLEMEXUrl is allowed.
        Dim policy As String = DavSite.Send("GET", "/webdav/crossdomain.xml").Text
        Assert.Contains("<allow-access-from domain=""127.0.0.1"" />", policy)
        Assert.DoesNotContain("domain=""*""", policy)
    End Sub

End Class
