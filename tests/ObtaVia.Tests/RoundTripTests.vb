Public Class RoundTripTests

    <Fact>
    Public Sub ServerStampedClientWorksAFolderOver()
        Dim t As String = "DORLEMEXAuthentication: " & DavSite.Ticket("webdavserver")
        Dim b As String = "/webdav/active/C1/P1/"
        For Each folder As String In {"/webdav/active/", "/webdav/active/C1/", b}
            DavSite.Send("MKCOL", folder, {t})
        Next
        Assert.True(Directory.Exists(Path.Combine(DavSite.Root, "dav", "active", "C1", "P1")))
        Assert.Equal(201, DavSite.Send("PUT", b & "a.txt", {t}, "hello").Status)

        Dim listing As DavRequest = DavSite.Send("PROPFIND", b, {t, "Depth: 1"})
        Assert.Equal(207, listing.Status)
        Assert.Contains("<href>/webdav/active/C1/P1/a.txt</href>", listing.Text)
        Assert.Contains("<getcontentlength>5</getcontentlength>", listing.Text)

        Assert.Equal(201, DavSite.Send("MOVE", b & "a.txt", {t, "Destination: http://127.0.0.1" & b & "b.txt"}).Status)
        Assert.Equal(201, DavSite.Send("COPY", b & "b.txt", {t, "Destination: " & b & "c.txt"}).Status)
        Assert.Equal("hello", File.ReadAllText(Path.Combine(DavSite.Root, "dav", "active", "C1", "P1", "c.txt")))

        Dim lock As DavRequest = DavSite.Send("LOCK", b & "c.txt", {t, "Timeout: Second-600"},
            "<?xml version=""1.0""?><D:lockinfo xmlns:D=""DAV:""><D:lockscope><D:exclusive/></D:lockscope><D:locktype><D:write/></D:locktype></D:lockinfo>")
        Assert.Equal(200, lock.Status)
        Dim token As String = lock.ResponseHeaders("Lock-Token")
        Assert.Matches("^<opaquelocktoken:[0-9a-f-]{36}>$", token)
        Assert.Matches("<timeout>Second-(600|59[0-9])</timeout>", DavSite.Send("PROPFIND", b & "c.txt", {t, "Depth: 0"}).Text)
        Assert.Equal(423, DavSite.Send("DELETE", b & "c.txt", {t}).Status)
        Assert.Equal(204, DavSite.Send("UNLOCK", b & "c.txt", {t, "Lock-Token: " & token}).Status)
        Assert.Equal(204, DavSite.Send("DELETE", b & "c.txt", {t}).Status)

        Assert.Equal(204, DavSite.Send("DELETE", b, {t}).Status)
        Assert.False(Directory.Exists(Path.Combine(DavSite.Root, "dav", "active", "C1", "P1")))
        ' Web mode: the writes were logged with the back end, and the folder's security entry dropped there.
        Assert.Contains(DavSite.Calls, Function(c) c("m") = "logRequest")
        Assert.Contains(DavSite.Calls, Function(c) c("m") = "deleteSecurityPath")
    End Sub

End Class
