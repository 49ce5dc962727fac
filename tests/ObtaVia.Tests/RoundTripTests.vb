''' <summary>
''' Drives the WebDAV handler through whole client sessions and checks the HTTP status codes, the
''' files under DavSite.Root and the back-end calls recorded in DavSite.Calls. The first test builds
''' nested folders with MKCOL, then puts, lists, moves, copies, locks, unlocks and deletes a file
''' before removing the folder. The second class checks that a folder rename moves its security
''' entry before the old one is dropped, and it tests chunked uploads, direct overwrites and refusal
''' of a restricted type. Every request carries a ticket minted for the webdavserver scope. Each
''' test works in its own C/P folder pair because Root, Calls and the application state are shared,
''' and the assembly attribute runs tests one at a time.
''' </summary>
Public Class RoundTripTests

    <Fact>
    Public Sub ServerStampedClientWorksAFolderOver()
        Dim t As String = "DORLEMEXAuthentication: " & DavSite.Ticket("webdavserver")
        Dim b As String = "/webdav/active/C1/P1/"
        ' Folders are made parent first. The status is not checked, so a level that already exists
        ' from another test does no harm.
        For Each folder As String In {"/webdav/active/", "/webdav/active/C1/", b}
            DavSite.Send("MKCOL", folder, {t})
        Next
        Assert.True(Directory.Exists(Path.Combine(DavSite.Root, "dav", "active", "C1", "P1")))
        Assert.Equal(201, DavSite.Send("PUT", b & "a.txt", {t}, "hello").Status)

        Dim listing As DavRequest = DavSite.Send("PROPFIND", b, {t, "Depth: 1"})
        Assert.Equal(207, listing.Status)
        Assert.Contains("<href>/webdav/active/C1/P1/a.txt</href>", listing.Text)
        Assert.Contains("<getcontentlength>5</getcontentlength>", listing.Text)

        ' MOVE is given an absolute Destination URL and COPY a bare path, and both answer 201 for
        ' a new target.
        Assert.Equal(201, DavSite.Send("MOVE", b & "a.txt", {t, "Destination: http://127.0.0.1" & b & "b.txt"}).Status)
        Assert.Equal(201, DavSite.Send("COPY", b & "b.txt", {t, "Destination: " & b & "c.txt"}).Status)
        Assert.Equal("hello", File.ReadAllText(Path.Combine(DavSite.Root, "dav", "active", "C1", "P1", "c.txt")))

        Dim lock As DavRequest = DavSite.Send("LOCK", b & "c.txt", {t, "Timeout: Second-600"},
            "<?xml version=""1.0""?><D:lockinfo xmlns:D=""DAV:""><D:lockscope><D:exclusive/></D:lockscope><D:locktype><D:write/></D:locktype></D:lockinfo>")
        Assert.Equal(200, lock.Status)
        Dim token As String = lock.ResponseHeaders("Lock-Token")
        ' The token is an opaquelocktoken URI wrapping a 36-character GUID form, and UNLOCK must
        ' send it back exactly.
        Assert.Matches("^<opaquelocktoken:[0-9a-f-]{36}>$", token)
        ' The lock asked for 600 seconds and PROPFIND reports the time left, so 590 to 600 allows
        ' up to ten seconds to pass.
        Assert.Matches("<timeout>Second-(600|59[0-9])</timeout>", DavSite.Send("PROPFIND", b & "c.txt", {t, "Depth: 0"}).Text)
        ' With the lock held and no token sent, DELETE is refused with 423 Locked.
        Assert.Equal(423, DavSite.Send("DELETE", b & "c.txt", {t}).Status)
        Assert.Equal(204, DavSite.Send("UNLOCK", b & "c.txt", {t, "Lock-Token: " & token}).Status)
        Assert.Equal(204, DavSite.Send("DELETE", b & "c.txt", {t}).Status)

        ' Deleting the emptied folder removes it from disk and, in web mode, also calls
        ' deleteSecurityPath on the back end.
        Assert.Equal(204, DavSite.Send("DELETE", b, {t}).Status)
        Assert.False(Directory.Exists(Path.Combine(DavSite.Root, "dav", "active", "C1", "P1")))
        ' Web mode: the writes were logged with the back end, and the folder's security entry dropped there.
        Assert.Contains(DavSite.Calls, Function(c) c("m") = "logRequest")
        Assert.Contains(DavSite.Calls, Function(c) c("m") = "deleteSecurityPath")
    End Sub

End Class

Public Class FolderAndUploadTests

    Private Shared ReadOnly Stamp As String = "DORLEMEXAuthentication: " & DavSite.Ticket("webdavserver")

    <Fact>
    Public Sub RenamedFolderTakesItsSecurityEntryAlong()
        Dim b As String = "/webdav/active/C2/P2/"
        For Each folder As String In {"/webdav/active/", "/webdav/active/C2/", b, b & "docs/"}
            DavSite.Send("MKCOL", folder, {Stamp})
        Next
        ' Marks where the MOVE's back-end calls start in the shared Calls list.
        Dim n As Integer = DavSite.Calls.Count
        Assert.Equal(201, DavSite.Send("MOVE", b & "docs/", {Stamp, "Destination: " & b & "plans/"}).Status)
        Dim calls = DavSite.Calls.Skip(n).Select(Function(c) c("m")).ToList()
        ' Single requires exactly one updateSecurityPath call for this MOVE. Its params name the
        ' folders only as docs and plans.
        Dim moved = DavSite.Calls.Skip(n).Single(Function(c) c("m") = "updateSecurityPath")
        Assert.Contains("""originalPath"":""docs""", moved("params"))
        Assert.Contains("""newPath"":""plans""", moved("params"))
        ' The entry is moved before the source folder's delete drops the entry kept at "docs".
        Assert.True(calls.IndexOf("updateSecurityPath") < calls.IndexOf("deleteSecurityPath"))
    End Sub

    <Fact>
    Public Sub UploadsOverwriteResumeAndRefuseRestrictedTypes()
        Dim b As String = "/webdav/active/C3/P3/"
        For Each folder As String In {"/webdav/active/", "/webdav/active/C3/", b}
            DavSite.Send("MKCOL", folder, {Stamp})
        Next
        Dim onDisk As String = Path.Combine(DavSite.Root, "dav", "active", "C3", "P3")
        ' A second chunk goes on from the bytes the first one left.
        Assert.Equal(308, DavSite.Send("PUT", b & "r.txt", {Stamp, "Content-Range: bytes 0-4/10"}, "hello").Status)
        DavSite.Send("PUT", b & "r.txt", {Stamp, "Content-Range: bytes 5-9/10"}, "world")
        Assert.Equal("helloworld", File.ReadAllText(Path.Combine(onDisk, "r.txt")))
        ' Written straight into the target (NoTempFile), a shorter body leaves no old bytes behind.
        Dim app As HttpApplicationState = New HttpContext(New DavRequest("GET", "/webdav/", Nothing, Nothing)).Application
        ' Settings changed here are removed in Finally so that later tests see the defaults again.
        app("NoTempFile") = "true"
        Try
            DavSite.Send("PUT", b & "n.txt", {Stamp}, "longer text")
            DavSite.Send("PUT", b & "n.txt", {Stamp}, "short")
        Finally
            app("NoTempFile") = Nothing
        End Try
        Assert.Equal("short", File.ReadAllText(Path.Combine(onDisk, "n.txt")))
        ' A restricted type is refused also when the upload goes through a temp file.
        app("RestrictedFileType") = ".exe"
        Try
            Assert.Equal(403, DavSite.Send("PUT", b & "tool.exe", {Stamp}, "MZ").Status)
        Finally
            app("RestrictedFileType") = Nothing
        End Try
        Assert.NotEqual("MZ", File.ReadAllText(Path.Combine(onDisk, "tool.exe")))
    End Sub

End Class
