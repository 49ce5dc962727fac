Namespace Support
    ''' <summary>
    ''' Runs one Task Manager job for every site of TaskManagerConfig.xml (beside the program)
    ''' that is included in processing: once when Ticks is 0, else Ticks times a day, the first
    ''' run at once. Messages go to TaskManagerLog.txt; those not forced only while logging is
    ''' activated for the job (LogMessages.txt lists it, or lists nothing).
    ''' </summary>
    Public Class ServiceHelper
        Private msRoot As String = AppDomain.CurrentDomain.BaseDirectory
        Private moConfigMgr As ConfigMgr
        Private meService As Process.enService
        Private mbFlag As Boolean
        Private moTimer As Timer
        Private miBusy As Integer
        Private moWatcher As BelvoDor.Watcher
        Private mhLastRun As New Hashtable

        Public ReadOnly Property Sites As ConfigMgr
            Get
                Return moConfigMgr
            End Get
        End Property

        Public Function LoadConfig() As Boolean
            moConfigMgr = New ConfigMgr(msRoot)
            If Not File.Exists(moConfigMgr.FileName) Then Return False
            Return moConfigMgr.LoadConfig()
        End Function

        Public Sub JobInit(ByVal Service As Process.enService, ByVal Ticks As Integer, ByVal Flag As Boolean)
            meService = Service
            mbFlag = Flag
            If Service = Process.enService.BelvoDor Then
                moWatcher = New BelvoDor.Watcher(msRoot)
                moWatcher.Init(5)
            ElseIf Ticks <= 0 Then
                RunJob("", False)
            Else
                LogError("Started, " & Ticks & " runs a day", "", True)
                moTimer = New Timer(AddressOf OnTick, Nothing, 0, CInt(86400000 \ Ticks))
            End If
        End Sub

        Public Sub JobInitTest(ByVal Service As Process.enService, ByVal Ticks As Integer, ByVal Flag As Boolean, ByVal CalendarKey As String)
            meService = Service
            mbFlag = Flag
            RunJob(CalendarKey, False)
        End Sub

        Private Sub OnTick(ByVal state As Object)
            ' A run still going when the next tick comes lets that tick pass.
            If Interlocked.Exchange(miBusy, 1) = 1 Then Exit Sub
            Try
                RunJob("", True)
            Finally
                Interlocked.Exchange(miBusy, 0)
            End Try
        End Sub

        Private Sub RunJob(ByVal CalendarKey As String, ByVal Timed As Boolean)
            For Each sID As String In moConfigMgr.SiteNames
                Dim Site As Config = moConfigMgr.GetSiteConfig(sID)
                If Not Site.ProcessAtStart Then Continue For
                If Timed AndAlso Not IsDue(Site) Then Continue For
                Try
                    LogError("Run", Site.SiteID)
                    Process.Run(meService, Site, mbFlag, CalendarKey, Me)
                    LogError("Done", Site.SiteID, True)
                Catch ex As Exception
                    LogError(ex.Message, Site.SiteID, True)
                End Try
            Next
        End Sub

        ''' <summary>
        ''' The daily jobs run once a day, at the first tick after their time of day on the
        ''' Schedule tab (ScheduleUpdate only while Auto Schedule Projects is on); others on
        ''' every tick.
        ''' </summary>
        Private Function IsDue(ByVal Site As Config) As Boolean
            Dim dteAt As Date
            Select Case meService
                Case Process.enService.ScheduleUpdate
                    If Not Site.AutoScheduleRun Then Return False
                    dteAt = Today + Site.AutoSchedule.TimeOfDay
                Case Process.enService.DailyTasks
                    dteAt = Today + Site.AutoDailyTasks.TimeOfDay
                Case Else
                    Return True
            End Select
            If Now < dteAt OrElse Equals(mhLastRun(Site.SiteID), Today) Then Return False
            mhLastRun(Site.SiteID) = Today
            Return True
        End Function

        Public Sub LogError(ByVal Message As String, ByVal Source As String, Optional ByVal ForceWrite As Boolean = False)
            Try
                If Not ForceWrite And Not LoggingActive() Then Exit Sub
                SyncLock Me
                    File.AppendAllText(Path.Combine(msRoot, "TaskManagerLog.txt"), CStr(Now) & " " & meService.ToString & If(Source = "", "", " [" & Source & "]") & ": " & Message & vbCrLf)
                End SyncLock
            Catch ex As Exception
            End Try
        End Sub

        Private Function LoggingActive() As Boolean
            Dim sFile As String = Path.Combine(msRoot, "LogMessages.txt")
            If Not File.Exists(sFile) Then Return False
            Dim sList() As String = File.ReadAllLines(sFile).Where(Function(s) s.Trim <> "").ToArray
            Return sList.Length = 0 OrElse sList.Contains(meService.ToString)
        End Function

        Public Sub oDispose()
            If moTimer IsNot Nothing Then moTimer.Dispose()
            moTimer = Nothing
            If moWatcher IsNot Nothing Then moWatcher.StopWatch()
            moWatcher = Nothing
            LogError("Stopped", "", True)
        End Sub
    End Class
End Namespace
