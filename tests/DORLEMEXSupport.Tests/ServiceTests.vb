' The job runner and the monitor, through the files they read beside the program.
Public Class ServiceTests

    ''' <summary>
    ''' The folder ServiceHelper reads TaskManagerConfig.xml from and writes TaskManagerLog.txt to.
    ''' </summary>
    Private Shared ReadOnly Base As String = AppDomain.CurrentDomain.BaseDirectory

    Private Shared Function ReadLog(ByVal sFile As String) As String
        Return If(File.Exists(sFile), File.ReadAllText(sFile), "")
    End Function

    <Fact>
    Public Sub ServiceHelper_LoadsSitesAndDispatchesTheJobToIncludedSites()
        Dim sConfig As String = Path.Combine(Base, "TaskManagerConfig.xml")
        Dim sLog As String = Path.Combine(Base, "TaskManagerLog.txt")
        ' The shipped file is kept and written back in Finally, so other tests see it unchanged.
        Dim sShipped As String = File.ReadAllText(sConfig)
        Try
            ' No schema is written, so LoadConfig converts the text "true"/"false" to Boolean
            ' values.
            File.WriteAllText(sConfig, "<Data xmlns=""http://tempuri.org/Data.xsd"">" &
                "<SiteSetting><SiteID>On</SiteID><ProcessAtStart>true</ProcessAtStart><DBServer>127.0.0.1</DBServer></SiteSetting>" &
                "<SiteSetting><SiteID>Off</SiteID><ProcessAtStart>false</ProcessAtStart></SiteSetting></Data>")
            ' Deleted so the assertions see only this run's lines.
            File.Delete(sLog)
            Dim o As New DORLEMEXSupport.Support.ServiceHelper
            Assert.True(o.LoadConfig())
            Assert.Equal({"On", "Off"}, o.Sites.SiteNames)
            Assert.Equal("127.0.0.1", o.Sites.GetSiteConfig("On").DBServer)

            ' Ticks 0 runs the job once, at once; these lines are forced writes, so no
            ' LogMessages.txt is needed.
            o.JobInit(DORLEMEXSupport.Support.Process.enService.DailyTasks, 0, True)
            o.JobInit(DORLEMEXSupport.Support.Process.enService.ScheduleUpdate, 0, False)
            Dim log As String = ReadLog(sLog)
            Assert.Contains("DailyTasks [On]: .NET Framework version", log)
            Assert.Contains("ScheduleUpdate [On]:", log)
            ' Off has ProcessAtStart false, so RunJob skips it entirely.
            Assert.DoesNotContain("[Off]", log)

            File.Delete(sConfig)
            ' Without the file ServiceHelper.LoadConfig gives False, where ConfigMgr alone would
            ' add a "New" site.
            Assert.False(New DORLEMEXSupport.Support.ServiceHelper().LoadConfig())
        Finally
            File.WriteAllText(sConfig, sShipped)
        End Try
    End Sub

    <Fact>
    Public Sub Watcher_StartsListedServicesAndSwapsWaitingServiceFiles()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "bd-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Path.Combine(dir, "Update"))
        File.WriteAllText(Path.Combine(dir, "services.xml"),
            "<services><service name=""Alpha"" exe=""Alpha.exe"" /><service name=""Beta"" exe=""Beta.exe"" /></services>")
        File.WriteAllText(Path.Combine(dir, "Alpha.exe"), "old")
        ' A file waiting in Update; the watcher is expected to move the current one to Backup and
        ' put this one in its place.
        File.WriteAllText(Path.Combine(dir, "Update", "Alpha.exe"), "new")
        Dim sLog As String = AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "MonitorMessages.txt"
        File.Delete(sLog)

        Dim w As New BelvoDor.Watcher(dir)
        w.Init(60)
        ' Called directly with Now, so the test does not wait for the watcher's timer.
        w.CheckServices(Now)
        w.StopWatch()

        Dim log As String = ReadLog(sLog)
        Assert.Contains("Service Config File Loaded", log)
        ' No service control manager here: each listed service is reported, none started.
        Assert.Contains("Service Alpha is not installed", log)
        Assert.Contains("Service Beta is not installed", log)
        Assert.Contains("Alpha.exe updated sucessfully", log)
        Assert.Equal("new", File.ReadAllText(Path.Combine(dir, "Alpha.exe")))
        Assert.Equal("old", File.ReadAllText(Path.Combine(dir, "Backup", "Alpha.exe")))
        Assert.Empty(Directory.GetFiles(Path.Combine(dir, "Update")))
    End Sub

    <Fact>
    Public Sub MonitorUnderMonoService_LogsInsideItsFolder()
        ' mono-service makes the folder it runs in (-d) the application folder, without a closing separator.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "bd-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(dir)
        File.WriteAllText(Path.Combine(dir, "services.xml"), "<services />")
        ' Needs mono-service on the path; -d sets the monitor's application folder to the temp
        ' folder.
        Dim p As Diagnostics.Process = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("mono-service",
            "-d:" & dir & " -l:" & Path.Combine(dir, "lock") & " --debug " & Path.Combine(Base, "BelvoDor.exe")) With {.UseShellExecute = False})
        Dim sLog As String = Path.Combine(dir, "MonitorMessages.txt")
        Try
            ' Polls up to 300 × 100 ms, about 30 seconds, for the monitor to load its config.
            For i As Integer = 1 To 300
                If ReadLog(sLog).Contains("Service Config File Loaded") Then Exit For
                Thread.Sleep(100)
            Next
            Assert.Contains("Service Config File Loaded", ReadLog(sLog))
        Finally
            p.Kill() : p.WaitForExit()
            ' Removes a log named by joining the folder and file name without a separator, which
            ' lies beside the temp folder rather than in it.
            File.Delete(dir & "MonitorMessages.txt")
            Directory.Delete(dir, True)
        End Try
    End Sub

End Class
