' The Setup dialog (009) and the conversion utility (008), driven through their controls.
Public Class UiTests

    ''' <summary>
    ''' Each call makes a new folder under the temp path, named from a GUID, so tests never share
    ''' files; the folder is not removed afterwards.
    ''' </summary>
    Private Shared Function NewFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "tm-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ''' <summary>
    ''' Searches the whole control tree, nested containers included, and casts the first match to T;
    ''' an unknown name fails with an index error.
    ''' </summary>
    Private Shared Function Ctl(Of T As Control)(ByVal f As Form, ByVal sName As String) As T
        Return CType(f.Controls.Find(sName, True)(0), T)
    End Function

    ' Raises the button's Click (on any tab) and closes the message boxes it shows.
    Private Shared Sub Click(ByVal f As Form, ByVal sName As String)
        ' The timer ticks on the UI thread, so it still fires while a message box opened by the
        ' handler pumps messages, and every 100 ms it closes each open form except f.
        Dim closer As New Windows.Forms.Timer With {.Interval = 100}
        AddHandler closer.Tick, Sub()
                                    ' OpenForms is copied to a list first, because closing a form
                                    ' changes that collection during the loop.
                                    For Each d As Form In Application.OpenForms.Cast(Of Form).ToList
                                        If d IsNot f Then d.Close()
                                    Next
                                End Sub
        closer.Start()
        ' OnClick is protected, so it is invoked by reflection on the named control.
        GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Ctl(Of Control)(f, sName), {EventArgs.Empty})
        closer.Dispose()
    End Sub

    Private Shared Function Status(ByVal f As Form) As String
        Return Ctl(Of StatusBar)(f, "sbSettings").Text
    End Function

    ' A one-message SMTP server on 127.0.0.1; the task gives the recipients and data it got.
    Private Shared Function SmtpListener(ByRef iPort As Integer) As Tasks.Task(Of String)
        ' Port 0 lets the system pick a free port. The number goes back through iPort before the
        ' task starts, so the caller can point the dialog at it.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        iPort = CType(l.LocalEndpoint, IPEndPoint).Port
        ' Only one connection is served. The result holds the RCPT lines plus every line between
        ' DATA and the lone ".", which are the message headers and body.
        Return Tasks.Task.Run(Function()
                                  Dim got As New Text.StringBuilder
                                  Using c As TcpClient = l.AcceptTcpClient, s As NetworkStream = c.GetStream,
                                        r As New StreamReader(s), w As New StreamWriter(s) With {.AutoFlush = True, .NewLine = vbCrLf}
                                      w.WriteLine("220 test")
                                      Dim inData As Boolean = False
                                      Do
                                          Dim sLine As String = r.ReadLine
                                          ' A dropped connection ends the loop just as QUIT does,
                                          ' so the task still returns what it collected.
                                          If sLine Is Nothing Then Exit Do
                                          If inData Then
                                              If sLine = "." Then inData = False : w.WriteLine("250 queued") Else got.AppendLine(sLine)
                                          ElseIf sLine.StartsWith("EHLO") Then
                                              w.WriteLine("250 test")
                                          ElseIf sLine.StartsWith("RCPT") Then
                                              got.AppendLine(sLine) : w.WriteLine("250 ok")
                                          ElseIf sLine = "DATA" Then
                                              inData = True : w.WriteLine("354 go")
                                          ElseIf sLine = "QUIT" Then
                                              w.WriteLine("221 bye") : Exit Do
                                          Else
                                              ' MAIL FROM and any other command get a plain 250,
                                              ' so the client carries on.
                                              w.WriteLine("250 ok")
                                          End If
                                      Loop
                                  End Using
                                  l.Stop()
                                  Return got.ToString
                              End Function)
    End Function

    <Fact>
    Public Sub Setup_NavigatesSavesSitesAndRunsItsTests()
        Dim dir As String = NewFolder()
        File.WriteAllText(Path.Combine(dir, "TaskManagerConfig.xml"), "<Data xmlns=""http://tempuri.org/Data.xsd"">" &
            "<SiteSetting><SiteID>A</SiteID><SiteName>Ay</SiteName></SiteSetting>" &
            "<SiteSetting><SiteID>B</SiteID><SiteName>Bee</SiteName><SMTPPort>25</SMTPPort></SiteSetting></Data>")
        Dim sCwd As String = Environment.CurrentDirectory
        ' The working directory points at the folder only while the dialog is built, which is when
        ' it is expected to read TaskManagerConfig.xml. It is restored before anything else runs.
        Environment.CurrentDirectory = dir
        Dim f As Form = New TelreRix.Setup
        Environment.CurrentDirectory = sCwd
        f.Show()
        Try
            Assert.Equal("Ay", Ctl(Of TextBox)(f, "txtSiteName").Text)
            ' Site A comes first and has nothing before it. After Next, B is the last of the two
            ' sites, so Next is disabled.
            Assert.False(Ctl(Of Button)(f, "cmdPrev").Enabled)
            Click(f, "cmdNext")
            Assert.Equal("Bee", Ctl(Of TextBox)(f, "txtSiteName").Text)
            Assert.False(Ctl(Of Button)(f, "cmdNext").Enabled)

            ' Send Test goes out through the Task Manager mail settings.
            Dim iPort As Integer
            Dim mail As Tasks.Task(Of String) = SmtpListener(iPort)
            Ctl(Of TextBox)(f, "txtSMTPServer").Text = "127.0.0.1"
            Ctl(Of TextBox)(f, "txtSMTPPort").Text = iPort.ToString
            Ctl(Of TextBox)(f, "txtEmailTestTo").Text = "ops@site.example"
            ' Button1 sends the test mail while site B is showing.
            Click(f, "Button1")
            Assert.Equal("Status: Email Sent", Status(f))
            ' Waits up to 10 seconds for the client to finish its session before the received text
            ' is checked.
            Assert.True(mail.Wait(10000))
            Assert.Contains("RCPT TO:<ops@site.example>", mail.Result)
            Assert.Contains("Subject: Test Email", mail.Result)

            Click(f, "btnSave")
            ' A fresh ConfigMgr reads the file back, so the checks see what reached disk. The
            ' order A, B is kept, and the mail settings land on B, the site showing when Save was
            ' clicked.
            Dim saved As New DORLEMEXSupport.ConfigMgr(dir)
            Assert.True(saved.LoadConfig())
            Assert.Equal({"A", "B"}, saved.SiteNames)
            Assert.Equal("127.0.0.1", saved.GetSiteConfig("B").SMTPServer)
            Assert.Equal("ops@site.example", saved.GetSiteConfig("B").EmailTestTo)

            ' A site ID already in use is refused and nothing is written.
            Ctl(Of TextBox)(f, "txtSiteID").Text = "A"
            ' Changing B's ID to A clashes with site A; the message box this raises is closed by
            ' Click's timer.
            Click(f, "btnSave")
            Dim again As New DORLEMEXSupport.ConfigMgr(dir)
            Assert.True(again.LoadConfig())
            Assert.Equal({"A", "B"}, again.SiteNames)

            ' Nothing listens on port 1: the LDAP test reports the failure and its reason.
            Ctl(Of TextBox)(f, "txtLDAPServer").Text = "127.0.0.1"
            Ctl(Of TextBox)(f, "txtLDAPServerPort").Text = "1"
            Ctl(Of TextBox)(f, "txtLDAPTestUserID").Text = "someone"
            Click(f, "cmdTestLDAP")
            Assert.DoesNotContain("Validated", Status(f))
            ' The status holds a short code, then a line break, then the reason.
            Assert.Contains("ServerError" & vbCrLf & "Invalid LDAP Server information", Status(f))

            ' The licence server stand-in refuses every key.
            Ctl(Of TextBox)(f, "txtRegistration").Text = "ANY-KEY"
            Click(f, "Button2")
            Assert.Contains("ServerUnavailable", Status(f))
        Finally
            ' Disposing in Finally closes the form even when an assertion fails.
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub Conversion_CopiesTheOldConfigFilesAndLogsEachMissingOne()
        Dim sOld As String = NewFolder()
        Dim sNew As String = NewFolder()
        ' UpdateManagerConfig.xml is never created, so its copy is expected to fail.
        File.WriteAllText(Path.Combine(sOld, "TaskManagerConfig.xml"), "tm")
        File.WriteAllText(Path.Combine(sOld, "CMScheduleUpdate.xml"), "su")
        Dim f As Form = New LorviTra.frmMain
        f.Show()
        Try
            Ctl(Of TextBox)(f, "txtCMPath").Text = sOld
            Ctl(Of TextBox)(f, "txtDORLEMEXPath").Text = sNew
            Ctl(Of CheckBox)(f, "chkConfig").Checked = True
            ' With services unchecked, only the config-file copy runs.
            Ctl(Of CheckBox)(f, "chkServices").Checked = False
            Click(f, "btnGo")
            Assert.Equal("tm", File.ReadAllText(Path.Combine(sNew, "TaskManagerConfig.xml")))
            ' CMScheduleUpdate.xml is copied under its new name with its content unchanged.
            Assert.Equal("su", File.ReadAllText(Path.Combine(sNew, "DORLEMEXScheduleUpdate.xml")))
            ' The missing file is logged and does not stop the other two copies.
            Assert.Contains("Error copying UpdateManagerConfig.xml", Ctl(Of TextBox)(f, "txtLog").Text)
        Finally
            f.Dispose()
        End Try
    End Sub

End Class
