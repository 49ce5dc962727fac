''' <summary>
''' The BelvoDor monitor service: it starts a Watcher over the services listed in services.xml
''' beside the exe, checking every Interval minutes (app.config, 5 when blank).
''' </summary>
Public Class svcMonitor
    Inherits System.ServiceProcess.ServiceBase

    Private oWatcher As Watcher

    Public Sub New()
        MyBase.New()
        Me.ServiceName = "BelvoDor"
    End Sub

    <MTAThread()> _
    Public Shared Sub Main()
        ' mono-service gives the application folder without its closing separator, while the files
        ' beside the service are read as folder & name: the separator goes into the domain's setup.
        If Not AppDomain.CurrentDomain.BaseDirectory.EndsWith(IO.Path.DirectorySeparatorChar) Then GetType(AppDomain).GetProperty("SetupInformationNoCopy", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(AppDomain.CurrentDomain).ApplicationBase &= IO.Path.DirectorySeparatorChar
        System.ServiceProcess.ServiceBase.Run(New System.ServiceProcess.ServiceBase() {New svcMonitor})
    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)
        Dim u As New Utilities
        oWatcher = New Watcher(AppDomain.CurrentDomain.BaseDirectory)
        oWatcher.Init(u.OverrideBlank(ConfigurationManager.AppSettings("Interval"), 5, ""))
    End Sub

    Protected Overrides Sub OnStop()
        If Not IsNothing(oWatcher) Then oWatcher.StopWatch()
    End Sub

End Class
