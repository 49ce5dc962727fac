''' <summary>
''' Sends WebDAV requests through DavSite and checks the status codes and the files left under its
''' root. The first test shows the active folder refusing DELETE for a session ticket while still
''' answering PROPFIND, and the server ticket deleting only inside the attachments folder. It clears
''' the application's AttachmentFilePath for that part and restores it in Finally, so later tests
''' see the usual path. The second test changes DavSite.SecurityRows between two PUTs, so each PUT
''' is judged against a different rights row, and then reads the recorded getSecurity call.
''' </summary>
Public Class SecurityRuleTests

    Private Shared ReadOnly Session As String = "DORLEMEXAuthentication: " & DavSite.Ticket("session")

    <Fact>
    Public Sub SpecialFoldersAllowAllButDelete()
        Directory.CreateDirectory(Path.Combine(DavSite.Root, "dav", "active"))
        File.WriteAllText(Path.Combine(DavSite.Root, "dav", "active", "keep.txt"), "x")
        Assert.Equal(403, DavSite.Send("DELETE", "/webdav/active/keep.txt", {Session}).Status)
        Assert.True(File.Exists(Path.Combine(DavSite.Root, "dav", "active", "keep.txt")))
        ' A refused delete still leaves the file readable: PROPFIND at depth 0 on it returns 207
        ' multistatus.
        Assert.Equal(207, DavSite.Send("PROPFIND", "/webdav/active/keep.txt", {Session, "Depth: 0"}).Status)
        ' With no attachment folder set, attachments sit in the DAV root's attachments folder, and only
        ' they may go, also for the server, which has every right.
        Dim stamp As String = "DORLEMEXAuthentication: " & DavSite.Ticket("webdavserver")
        Dim app As HttpApplicationState = New HttpContext(New DavRequest("GET", "/webdav/", Nothing, Nothing)).Application
        app("AttachmentFilePath") = Nothing
        Try
            Directory.CreateDirectory(Path.Combine(DavSite.Root, "dav", "attachments"))
            File.WriteAllText(Path.Combine(DavSite.Root, "dav", "attachments", "a.txt"), "x")
            Assert.Equal(204, DavSite.Send("DELETE", "/webdav/attachments/a.txt", {stamp}).Status)
            ' The server ticket gets 405 outside the attachments folder, not the 403 the session
            ' ticket got.
            Assert.Equal(405, DavSite.Send("DELETE", "/webdav/active/keep.txt", {stamp}).Status)
        Finally
            app("AttachmentFilePath") = Path.Combine(DavSite.Root, "dav", "attachments")
        End Try
        Assert.True(File.Exists(Path.Combine(DavSite.Root, "dav", "active", "keep.txt")))
    End Sub

    <Fact>
    Public Sub ProjectPathRightsComeFromTheBackEnd()
        Directory.CreateDirectory(Path.Combine(DavSite.Root, "dav", "active", "C9", "P9", "docs"))
        DavSite.SecurityRows = "[{""Path"":""docs/"",""AddFile"":false,""ViewFolder"":true}]"
        Assert.Equal(403, DavSite.Send("PUT", "/webdav/active/C9/P9/docs/n.txt", {Session}, "data").Status)
        DavSite.SecurityRows = "[{""Path"":""docs/"",""AddFile"":true,""ViewFolder"":true}]"
        Assert.Equal(201, DavSite.Send("PUT", "/webdav/active/C9/P9/docs/n.txt", {Session}, "data").Status)
        ' Emptied so that later tests do not inherit the AddFile right.
        DavSite.SecurityRows = "[]"
        Dim asked = DavSite.Calls.Last(Function(c) c("m") = "getSecurity")
        Assert.Contains("""projectNumber"":""P9""", asked("params"))
        Assert.Contains("""path"":""docs/""", asked("params"))
    End Sub

End Class
