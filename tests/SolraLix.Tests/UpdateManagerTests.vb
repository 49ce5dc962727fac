Public Class UpdateManagerTests

    ''' <summary>
    ''' Non-public instance members: the private Release and Releases methods called below through
    ''' GetMethod.
    ''' </summary>
    Private Shared ReadOnly Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    ''' <summary>A site whose database calls give up after a second: no SQL Server runs here.</summary>
    Private Shared Function NewSite() As Config
        ' Adding to the database name works because the name is spliced into the connection
        ' string, as the expected BuildConnString output further down shows with database=sites
        ' followed by more pairs.
        Return New Config With {.SiteID = "SITE1", .DBServer = "127.0.0.1", .DBDatabase = "site;Connect Timeout=1"}
    End Function

    Private Shared Function NewFolder() As String
        ' A GUID in N format (32 hex digits, no dashes) gives every call its own folder, so tests
        ' never share files.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "um-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    <Fact>
    Public Sub ConfigMgr_LoadsSitesByID_AddsDeletesAndSavesThem()
        Dim dir As String = NewFolder()
        Dim fresh As New ConfigMgr(dir)
        ' With no settings file, loading still succeeds and the manager starts with a single site
        ' named New.
        Assert.True(fresh.LoadConfig())
        Assert.Equal({"New"}, fresh.SiteNames)

        File.WriteAllText(Path.Combine(dir, "UpdateManagerConfig.xml"),
            "<settings><autocheck>True</autocheck><notifyemail>ops@site.example</notifyemail><sites>" &
            "<site id=""B""><name>Bee</name><path>/srv/b</path></site>" &
            "<site id=""A""><name>Ay</name><dbserver>127.0.0.1</dbserver><smtpport>2525</smtpport></site>" &
            "</sites></settings>")
        Dim mgr As New ConfigMgr(dir)
        Assert.True(mgr.LoadConfig())
        ' SiteNames lists the site ids sorted, A before B, not in file order and not the name
        ' elements.
        Assert.Equal({"A", "B"}, mgr.SiteNames)
        Assert.True(mgr.AutoCheck)
        ' Index 0 is site A after sorting, so its smtpport of 2525 is read. B has no smtpport and
        ' gets 25.
        Assert.Equal("2525", mgr.GetSiteConfig(0).SMTPPort)
        Assert.Equal("25", mgr.GetSiteConfig("B").SMTPPort)
        ' IDUnique(id, index) tests the id against the other sites. Giving B to site 0 (A)
        ' clashes, while site 1 is B itself.
        Assert.False(mgr.IDUnique("B", 0))
        Assert.True(mgr.IDUnique("B", 1))

        ' Adds C, then removes index 0 (A), so the saved file holds B and C.
        mgr.NewSite("C")
        mgr.DeleteSite(0)
        Assert.True(mgr.SaveConfig())

        ' A new manager rereads the file, which shows the save kept B's path and the global notify
        ' address.
        Dim again As New ConfigMgr(dir)
        Assert.True(again.LoadConfig())
        Assert.Equal({"B", "C"}, again.SiteNames)
        Assert.Equal("/srv/b", again.GetSiteConfig("B").Path)
        Assert.Equal("ops@site.example", again.NotifyEmail)
    End Sub

    <Fact>
    Public Sub ConfigMgr_ReportsAFileItCannotLoadOrSave()
        Dim dir As String = NewFolder()
        ' The file ends inside an open site element, so it is not well-formed XML and loading
        ' reports failure.
        File.WriteAllText(Path.Combine(dir, "UpdateManagerConfig.xml"), "<settings><sites><site id=""A"">")
        Assert.False(New ConfigMgr(dir).LoadConfig())

        ' A folder that does not exist loads as defaults, but saving into it fails.
        Dim missing As New ConfigMgr(Path.Combine(dir, "missing"))
        Assert.True(missing.LoadConfig())
        Assert.False(missing.SaveConfig())
    End Sub

    <Fact>
    Public Sub GetReleaseData_MergesTheServiceAnswerIntoTheLocalReleases()
        ' Must run before the fetch, which checks the framework level first.
        DeclareFrameworkRelease()
        Dim serviceRoot As String = NewFolder()
        ' The service answers from a folder named after the site id, SITE1 from NewSite.
        Dim site As String = Path.Combine(serviceRoot, "SITE1")
        Directory.CreateDirectory(site)
        Dim answer As New DataSet("Releases")
        Dim rel As DataTable = answer.Tables.Add("tRelease")
        For Each c As String In {"ReleaseKey", "BackupDatabase", "Priority", "InstallOrder"}
            rel.Columns.Add(c, GetType(Long))
        Next
        For Each c As String In {"ReleaseID", "Description", "PriorityName"}
            rel.Columns.Add(c, GetType(String))
        Next
        ' Columns in order are key, backup flag, priority, install order, id, description and
        ' priority name. Release 1 exists locally with a different description and release 2 is
        ' new, so the fetch should count one new release.
        rel.Rows.Add(1, 0, 1, 10, "1.0", "first, corrected", "Normal")
        rel.Rows.Add(2, 1, 2, 20, "1.1", "second", "High")
        Dim det As DataTable = answer.Tables.Add("tReleaseDetail")
        det.Columns.Add("ReleaseDetailKey", GetType(Long))
        det.Columns.Add("ReleaseKey", GetType(Long))
        det.Columns.Add("Subject")
        det.Columns.Add("Description")
        det.Rows.Add(5, 2, "Calendar", "New views")
        Dim files As DataTable = answer.Tables.Add("tReleaseFiles")
        files.Columns.Add("ReleaseFileKey", GetType(Long))
        files.Columns.Add("ReleaseKey", GetType(Long))
        files.Columns.Add("FileName")
        files.Columns.Add("Type", GetType(Integer))
        files.Columns.Add("InstallOrder", GetType(Integer))
        ' File 9 and detail 5 both belong to release 2 through ReleaseKey.
        files.Rows.Add(9, 2, "db.sql", dorlemexTaskManager.enumReleaseFileType.SQLScript, 1)
        ' WriteSchema stores the column types with the data, so a reader gets Long and Integer
        ' columns back rather than strings.
        answer.WriteXml(Path.Combine(site, "releases.xml"), XmlWriteMode.WriteSchema)

        Dim appDir As String = NewFolder()
        Dim local As New Data
        Dim old As Data.ReleaseRow = local.Release.NewReleaseRow
        old.ReleaseKey = 1
        old.ReleaseID = "1.0"
        old.Description = "first"
        local.Release.AddReleaseRow(old)
        ' The local state before the fetch is only release 1, carrying the old description
        ' "first".
        local.WriteXml(Path.Combine(appDir, "release.xml"))

        ' The service URL setting points at the stand-in on this machine.
        Dim settings As System.Configuration.ApplicationSettingsBase = GetType(Release).Assembly.GetType("SolraLix.My.MySettings").GetProperty("Default").GetValue(Nothing)
        ' The setting is set by name so that the fetch goes to the port the ReleaseServer below
        ' listens on.
        settings("SolraLix_PAAdmin_WebRelease") = "http://127.0.0.1:18705/WebRelease.asmx"
        Dim cfg As Config = NewSite()
        Using server As New ReleaseService.ReleaseServer(serviceRoot, "http://127.0.0.1:18705/")
            server.Start()
            Dim release As New Release(cfg, appDir)
            Assert.True(release.GetReleaseData(True))
            Assert.Equal(1, release.NewReleaseCount)
        End Using

        Dim merged As New Data
        merged.ReadXml(Path.Combine(appDir, "release.xml"))
        Assert.Equal(2, merged.Release.Count)
        ' For an existing key the service copy wins: release 1's description is replaced, not
        ' kept.
        Assert.Equal("first, corrected", merged.Release.Select("ReleaseKey = 1")(0)("Description"))
        Assert.Equal("1.1", merged.Release.Select("ReleaseKey = 2")(0)("ReleaseID"))
        Assert.Equal("Calendar", merged.ReleaseDetail(0).Subject)
        Assert.Equal("db.sql", merged.ReleaseFile(0).FileName)
    End Sub

    ''' <summary>
    ''' The release fetch refuses below .NET 4.7.2 by the registry's NDP v4 Release value. Mono keeps no
    ''' such value, so the test's own machine store (MONO_REGISTRY_PATH) records the 4.8 level Mono runs.
    ''' </summary>
    Private Shared Sub DeclareFrameworkRelease()
        ' Type.GetType returns Nothing on any runtime other than Mono, so nothing is written
        ' there.
        If Type.GetType("Mono.Runtime") Is Nothing Then Exit Sub
        ' Points Mono's registry at an empty temp folder before the key is created, so no shared
        ' store is written.
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", NewFolder())
        Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full")
            key.SetValue("Release", 528040)
        End Using
    End Sub

    <Fact>
    Public Sub SqlScripts_AreSplitIntoBatchesOnGO()
        Dim u As New Utilities
        ' The script uses LF line ends, and its second separator is lower-case go. It is passed as
        ' the string ByteString makes from its UTF-8 bytes.
        Dim script As String = u.ByteString(Encoding.UTF8.GetBytes("CREATE TABLE t (x int)" & vbLf & "GO" & vbLf & "INSERT t VALUES (1)" & vbLf & "go" & vbLf & "SELECT x FROM t"), True)
        Dim release As New Release(NewSite(), NewFolder())
        ' GetSQLBatches returns a VB Collection of batch texts. Each one is trimmed before
        ' comparing, since line breaks may remain around a batch.
        Dim batches As Collection = GetType(Release).GetMethod("GetSQLBatches", Hidden).Invoke(release, {script})
        ' Both GO and go split the script, and the separator lines themselves are dropped.
        Assert.Equal({"CREATE TABLE t (x int)", "INSERT t VALUES (1)", "SELECT x FROM t"}, batches.Cast(Of String).Select(Function(b) b.Trim()).ToArray())
    End Sub

    <Fact>
    Public Sub SqlScripts_AreNotSplitWhereAWordEndsInGO()
        Dim u As New Utilities
        ' CARGO ends in GO but does not split; only the standalone GO line does.
        Dim script As String = u.ByteString(Encoding.UTF8.GetBytes("SELECT x FROM CARGO" & vbLf & "WHERE x > 1" & vbLf & "GO" & vbLf & "SELECT 2"), True)
        Dim release As New Release(NewSite(), NewFolder())
        Dim batches As Collection = GetType(Release).GetMethod("GetSQLBatches", Hidden).Invoke(release, {script})
        ' The expected first batch joins its two lines with CR LF, although the input separated
        ' them with LF alone.
        Assert.Equal({"SELECT x FROM CARGO" & vbCrLf & "WHERE x > 1", "SELECT 2"}, batches.Cast(Of String).Select(Function(b) b.Trim()).ToArray())
    End Sub

    <Fact>
    Public Sub WebAndTaskManagerPackages_FailWhenNotExtracted_AndCMPDeletesRunInTheCMPFolder()
        Dim cfg As Config = NewSite()
        cfg.Path = NewFolder()
        cfg.CMPPath = NewFolder()
        Dim appDir As String = NewFolder()
        Dim release As New Release(cfg, appDir)
        release.LoadReleaseData()
        Dim installWeb As MethodInfo = GetType(Release).GetMethod("InstallWeb", Hidden)
        Dim installTM As MethodInfo = GetType(Release).GetMethod("InstallTM", Hidden)

        File.WriteAllText(Path.Combine(cfg.CMPPath, "old.txt"), "old")
        ' With True as the third argument, the delete list in delete.txt names old.txt and it is
        ' removed from CMPPath.
        Assert.True(CBool(installWeb.Invoke(release, {ZipOf("delete.txt", "old.txt"), "R1", True})))
        Assert.False(File.Exists(Path.Combine(cfg.CMPPath, "old.txt")))

        ' A file named like a folder of the package stops the extraction.
        File.WriteAllText(Path.Combine(cfg.Path, "bin"), "")
        Assert.False(CBool(installWeb.Invoke(release, {ZipOf("bin/app.dll", "x"), "R1", False})))
        ' InstallTM extracts under appDir's Update folder, so the blocking file named bin goes
        ' there instead.
        Directory.CreateDirectory(Path.Combine(appDir, "Update"))
        File.WriteAllText(Path.Combine(appDir, "Update", "bin"), "")
        Assert.False(CBool(installTM.Invoke(release, {ZipOf("bin/app.dll", "x"), "R1"})))
    End Sub

    Private Shared Function ZipOf(entryName As String, content As String) As Byte()
        Using ms As New MemoryStream()
            ' The True leaves ms open after the archive is disposed, which is when the central
            ' directory is written, so ms.ToArray returns a complete zip.
            Using zip As New ZipArchive(ms, ZipArchiveMode.Create, True)
                Using w As New StreamWriter(zip.CreateEntry(entryName).Open())
                    w.Write(content)
                End Using
            End Using
            Return ms.ToArray()
        End Using
    End Function

    <Fact>
    Public Sub ImportRelease_ReadsReleaseDataXmlAndUnpacksTheFiles()
        ' ImportRelease writes into the application base rather than a temp folder, so the Finally
        ' block removes what it leaves there.
        Dim appBase As String = AppDomain.CurrentDomain.SetupInformation.ApplicationBase
        Dim zipPath As String = Path.Combine(NewFolder(), "R7.zip")
        Using zip As ZipArchive = ZipFile.Open(zipPath, ZipArchiveMode.Create)
            Using w As New StreamWriter(zip.CreateEntry("ReleaseData.xml").Open())
                ' Release fields are read from attributes, and each file's fields from child
                ' elements.
                w.Write("<release ReleaseKey=""7"" ReleaseID=""R7"" InstallOrder=""70"" Priority=""1"" Description=""imported"">" &
                        "<releaseFiles><file><ReleaseFileKey>71</ReleaseFileKey><ReleaseKey>7</ReleaseKey><FileName>db.sql</FileName>" &
                        "<Type>1</Type><InstallOrder>1</InstallOrder></file></releaseFiles></release>")
            End Using
            Using w As New StreamWriter(zip.CreateEntry("db.sql").Open())
                w.Write("SELECT 1")
            End Using
        End Using

        Try
            Using form As New MelnoTro.Releases(NewSite())
                Try
                    GetType(MelnoTro.Releases).GetMethod("ImportRelease", Hidden).Invoke(form, {zipPath})
                Catch ex As TargetInvocationException
                    ' The grid refresh after the import reads install dates from SQL Server, which is not here.
                End Try
            End Using
            Dim imported As New Data
            imported.ReadXml(Path.Combine(appBase, "release.xml"))
            Assert.Equal("R7", imported.Release.Select("ReleaseKey = 7")(0)("ReleaseID"))
            Assert.Equal("db.sql", imported.ReleaseFile.Select("ReleaseFileKey = 71")(0)("FileName"))
            ' The unpacked script lands under Releases, then the release id R7, then Installx64.
            Assert.True(File.Exists(Path.Combine(appBase, "Releases", "R7", "Installx64", "db.sql")))
        Finally
            If Directory.Exists(Path.Combine(appBase, "Releases")) Then Directory.Delete(Path.Combine(appBase, "Releases"), True)
            File.Delete(Path.Combine(appBase, "release.xml"))
            File.Delete(Path.Combine(appBase, "ReleaseData.xml"))
        End Try
    End Sub

    <Fact>
    Public Sub ConnectionStrings_AreBuiltFromTheSiteLogin()
        Assert.Equal("Trusted_Connection=false;server=db1;database=sites;User ID=app;password=pw", Common.BuildConnString("db1", "sites", "app", "pw"))
        ' Nothing listens on port 1 of the loopback host, so TestConnection returns False within
        ' the two-second timeout.
        Assert.False(Common.TestConnection(Common.BuildConnString("127.0.0.1,1", "sites", "app", "pw") & ";Connect Timeout=2"))
    End Sub

    <Fact>
    Public Sub EmailErrors_SendsTheInstallLogToTheSiteMailServer()
        ' Port 0 lets the system pick a free port, which is read back from LocalEndpoint for the
        ' site's SMTP settings.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim received As New StringBuilder
        ' Background, so a mail that never arrives cannot keep the process alive. Join waits at
        ' most ten seconds.
        Dim smtp As New Threading.Thread(Sub() ServeOneMail(listener, received)) With {.IsBackground = True}
        smtp.Start()

        Dim cfg As Config = NewSite()
        cfg.SMTPHost = "127.0.0.1"
        cfg.SMTPPort = CType(listener.LocalEndpoint, IPEndPoint).Port.ToString
        Using form As New MelnoTro.Releases(cfg)
            GetType(MelnoTro.Releases).GetMethod("EmailErrors", Hidden).Invoke(form, Nothing)
        End Using
        Assert.True(smtp.Join(10000))
        listener.Stop()

        Dim mail As String = received.ToString
        ' NewSite sets no notify address, so this recipient comes from EmailErrors itself, not
        ' from the site config.
        Assert.Contains("RCPT TO:<install@updates.example>", mail)
        Assert.Contains("Subject: Installer Error", mail)
    End Sub

    ''' <summary>A one-message SMTP listener that records what the client says.</summary>
    Private Shared Sub ServeOneMail(listener As TcpListener, received As StringBuilder)
        Using client As TcpClient = listener.AcceptTcpClient()
            ' A stalled client makes ReadLine throw after ten seconds instead of blocking the
            ' thread.
            client.ReceiveTimeout = 10000
            Dim stream As NetworkStream = client.GetStream()
            Dim reader As New StreamReader(stream, Encoding.ASCII)
            ' SMTP needs CR LF line ends and replies sent at once, which NewLine and AutoFlush
            ' provide.
            Dim writer As New StreamWriter(stream, Encoding.ASCII) With {.AutoFlush = True, .NewLine = vbCrLf}
            ' The server speaks first; the client waits for this 220 greeting before its first
            ' command.
            writer.WriteLine("220 localhost")
            Dim line As String = reader.ReadLine()
            Do While line IsNot Nothing
                received.AppendLine(line)
                ' After DATA, every line up to a lone dot is the message body and gets no reply
                ' until the 250.
                If line.StartsWith("DATA", StringComparison.OrdinalIgnoreCase) Then
                    writer.WriteLine("354 go ahead")
                    Do
                        line = reader.ReadLine()
                        received.AppendLine(line)
                    Loop Until line Is Nothing OrElse line = "."
                    writer.WriteLine("250 queued")
                ElseIf line.StartsWith("QUIT", StringComparison.OrdinalIgnoreCase) Then
                    writer.WriteLine("221 bye")
                    Exit Do
                Else
                    ' Any other command, such as HELO, MAIL FROM or RCPT TO, is accepted with 250.
                    writer.WriteLine("250 ok")
                End If
                ' A closed connection makes ReadLine return Nothing, which ends the loop.
                line = reader.ReadLine()
            Loop
        End Using
    End Sub

End Class
