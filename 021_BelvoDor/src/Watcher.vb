' Keeps a configured set of Windows services running and swaps in updated service executables. A
' timer fires every few minutes and calls CheckServices, which does nothing while the
' configuration program is open. Otherwise it installs files waiting in the Update folder, then
' either restarts all services once a day or starts any that are stopped. The service list comes
' from services.xml and is read once, in Init, into mhServices. Every file path is built by
' joining msPath with a folder or file name, as in msPath & "Backup\" & sFile.
Imports System.IO
Imports System
Imports System.Configuration
Imports System.ServiceProcess
Imports System.Xml

Partial Public Class Watcher
    Dim msPath As String = ""
    Dim WithEvents Timer1 As Timers.Timer
    Dim AllServices() As ServiceProcess.ServiceController
    Dim aServices() As String
    Dim mbWasRunning As Boolean
    ''' <summary>
    ''' Maps each service name from services.xml to its XML element, whose "exe" attribute links an
    ''' executable file to that service.
    ''' </summary>
    Dim mhServices As Hashtable = New Hashtable
    Dim u As New Utilities
    Dim mbRestartServices As Boolean
    ''' <summary>
    ''' The next restart is due at this time; it is moved forward 24 hours after each restart.
    ''' </summary>
    Dim mdteRestartTime As Date

Public Sub New(ByVal AppPath As String)
    msPath = u.EndsWith(AppPath, "\")
End Sub
''' <summary>
''' Interval is in minutes; for example, 5 becomes 300000 ms for the timer. StopWatch needs Init to
''' have run first, because Timer1 is only created here.
''' </summary>
Public Sub Init(ByVal Interval As Long)
    Interval = Interval * 60000
    Timer1 = New Timers.Timer(Interval)
    Timer1.Enabled = True
    LoadServicesFromConfig()
End Sub
Public Sub StopWatch()
    Timer1.Enabled = False
    Timer1.Dispose()
End Sub

''' <summary>
''' Backs up the current file, copies in the new one, and puts the backup back if the copy fails. It
''' returns a status text that the caller logs. If the update fails, the new file stays in Update,
''' so the next tick tries again.
''' </summary>
Private Function UpdateSvcFile(ByVal sFile As String) As String
Dim s As String
    Try
        
        LogMessage("Beginning backup and update of: " + sFile)
        If BackUpandDeleteFile(sFile) Then
            LogMessage("File " + sFile + " backed up successfully.")
            If UpdateFile(sFile) Then
                s = sFile + " updated sucessfully"
            Else
                RestoreFile(sFile)
                s = sFile + " cannot be updated. The file was restored"
            End If
        Else
            s = "Unable to backup and delete file: " + sFile
        End If
        
    Catch ex As Exception
        LogMessage("UpdateSvcFile: " + ex.Message)
    End Try
    Return s
End Function

Sub StartSvc(ByVal svc As ServiceController)
    If Not (svc Is Nothing) Then
        Try
            svc.Start()
        Catch ex As Exception
            LogMessage("StartSvc: " + ex.Message)
        End Try
    End If
End Sub
''' <summary>
''' Only a running service is stopped. A Nothing controller, given when no service matches the exe,
''' is ignored here and in StartSvc.
''' </summary>
Sub StopSvc(ByVal svc As ServiceController)
    If Not (svc Is Nothing) Then
        If svc.Status = ServiceControllerStatus.Running Then
            Try
                svc.Stop()
            Catch ex As Exception
                LogMessage("StopSvc: " + ex.Message)
            End Try
        End If
    End If
End Sub
''' <summary>
''' Returns the first installed service whose display name contains ServiceName, so "Foo" also
''' matches "Foo Bar". It returns Nothing when no service matches or listing fails. StopAllServices
''' and StartAllServices use the same key as the exact service name instead.
''' </summary>
Private Function GetSvc(ByVal ServiceName As String) As ServiceController
    Dim x As Integer
    Try
        AllServices = ServiceController.GetServices
        ReDim aServices(AllServices.Length + 1)
        For x = 0 To AllServices.Length - 1
            If InStr(AllServices(x).DisplayName, ServiceName) Then GetSvc = AllServices(x) : Exit Function
        Next
    Catch ex As Exception
        LogMessage("GetSvc: " + ex.Message)
    End Try
End Function

Private Sub LoadServicesFromConfig() 'Reads services.xml to determine what services we will be managing (starting/stopping)
    Dim xml As New XmlDocument()
    Dim sConfigPath As String = u.EndsWith(Me.msPath, "\") & "services.xml"
    Try
        If u.FileExists(sConfigPath) Then
            xml.Load(sConfigPath)
            For Each xNode As XmlElement In xml.SelectNodes("services/service")
                If Not IsNothing(xNode) Then
                    ' Entries are keyed by the "name" attribute, which later serves as the
                    ' ServiceName. A duplicate name makes Add throw, so that entry is logged and
                    ' skipped.
                    Try
                        mhServices.Add(xNode.GetAttribute("name"), xNode)
                    Catch ex As Exception
                        LogMessage("Error loading service entry: " + ex.Message)
                    End Try
                End If
            Next
            LogMessage("Service Config File Loaded")
        Else
            LogMessage("Error loading Service config file.")
        End If
    Catch ex As Exception
        LogMessage("Error loading Service config file: " + ex.Message)
    End Try
    Try
        ' When this setting gives True, the first restart is scheduled 24 hours after the
        ' configuration loads.
        mbRestartServices = u.OverrideBlank(ConfigurationSettings.AppSettings("RestartServices"), False, "")
        If mbRestartServices = True Then
            mdteRestartTime = Now.AddHours(24)
            LogMessage("Restart Time set to: " + CStr(mdteRestartTime))
        End If
    Catch ex As Exception
        LogMessage("Error reading RestartServices setting: " + ex.Message)
    End Try
End Sub

''' <summary>
''' Compares FileName exactly and case-sensitively with each entry's "exe" attribute. It returns ""
''' when no entry names that file.
''' </summary>
Private Function GetServiceNameFromEXE(ByVal FileName As String) As String
    Dim xmlNode As XmlElement
    Dim sTxt As String
    Dim sTmp As String
    Dim en As IDictionaryEnumerator = mhServices.GetEnumerator
    Do While en.MoveNext
        xmlNode = en.Value
        sTxt = en.Key
        sTmp = xmlNode.GetAttribute("exe")
        If FileName = sTmp Then Return sTxt
    Loop
    Return ""
End Function

''' <summary>
''' One ServiceController is reused for every entry by changing ServiceName. Each entry waits 10
''' seconds, even if it was not running, before checking again.
''' </summary>
Private Sub StopAllServices()
    Dim en As IDictionaryEnumerator = mhServices.GetEnumerator
    Dim svc As New ServiceController
    Do While en.MoveNext
        Try
            svc.ServiceName = CStr(en.Key)
            If svc.Status = ServiceControllerStatus.Running Then
                LogMessage("Stopping service " + CStr(svc.ServiceName))
                svc.Stop()
            End If
            System.Threading.Thread.Sleep(10000)
            svc.Refresh()
            ' A service still stopping after the wait has its processes killed. Only processes
            ' whose name equals the service name are found.
            If svc.Status = ServiceControllerStatus.StopPending Then
                LogMessage("Service: " + CStr(svc.ServiceName) + " is 'Stopping', attempting to kill process")
                Dim pr() As Process
                pr = Process.GetProcessesByName(svc.ServiceName)
                If pr.Length > 0 Then
                    Dim p As Process
                    For Each p In pr
                        Try
                            p.Kill()
                        Catch ex As Exception
                            LogMessage("Unable to kill process: " + svc.ServiceName + ". " + ex.Message)
                        End Try
                    Next
                End If
            End If
            
        Catch ex As Exception
            LogMessage("Unable to stop service: " & en.Key & ". " & ex.Message)
        End Try
    Loop
End Sub

''' <summary>
''' Only services already in the Stopped state are started. A service that is still stopping when
''' StopAllServices returns is left for a later tick.
''' </summary>
Private Sub StartAllServices()
    Dim en As IDictionaryEnumerator = mhServices.GetEnumerator
    Dim svc As New ServiceController
    Do While en.MoveNext
        Try
            svc.ServiceName = CStr(en.Key)
            If svc.Status = ServiceControllerStatus.Stopped Then
                LogMessage("Starting service " + CStr(svc.ServiceName))
                svc.Start()
            End If
        Catch ex As Exception
            LogMessage("Unable to Start service: " & en.Key & ". " & ex.Message)
        End Try
    Loop
End Sub

''' <summary>
''' Messages are appended with a timestamp to MonitorMessages.txt in the application folder. With
''' AlwaysLog False, a message is written only if LogMessages.txt exists there.
''' </summary>
Private Sub LogMessage(ByVal Message As String, Optional ByVal AlwaysLog As Boolean = True)
    If AlwaysLog Or u.FileExists(AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "LogMessages.txt") Then
        Dim sw As New StreamWriter(AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "MonitorMessages.txt", True)
        With sw
            .WriteLine(CStr(Now) + ": " + Message)
            .Close()
        End With
    End If
End Sub

''' <summary>
''' Returns True while the configuration program is running, so CheckServices leaves the services
''' alone while it may be changing them.
''' </summary>
Private Function ProcRunning() As Boolean
    
    Dim procs() As Process = Process.GetProcessesByName("CMServiceConfig")
    Dim p As Process
    For Each p In procs
        If p.ProcessName = "CMServiceConfig" Then Return True
    Next
    Return False

End Function


''' <summary>
''' Runs on each tick: while the configuration program is open the services are left alone; else
''' waiting service files are swapped in, and a stopped service is started. Once the restart time
''' has passed (app.config RestartServices), every service is stopped and started again.
''' </summary>
Private Sub Timer1_Elapsed(ByVal sender As Object, ByVal e As Timers.ElapsedEventArgs) Handles Timer1.Elapsed
    ' The timer is paused during the check so a slow pass, such as 10 seconds per service while
    ' restarting, cannot overlap the next tick. Finally turns it back on even after an error.
    Timer1.Enabled = False
    Try
        CheckServices(e.SignalTime)
    Catch ex As Exception
        LogMessage("Timer1_Elapsed: " + ex.Message)
    Finally
        Timer1.Enabled = True
    End Try
End Sub

Public Sub CheckServices(ByVal dteNow As Date)
    If ProcRunning() Then Exit Sub
    UpdateServiceFiles()
    ' The next restart time is measured from the tick's signal time, not the previous schedule.
    ' For example, a restart run at 10:05 sets the next one for 10:05 the following day. The
    ' restart pass skips the stopped-service check below.
    If mbRestartServices And dteNow >= mdteRestartTime Then
        LogMessage("Restarting all services")
        StopAllServices()
        StartAllServices()
        mdteRestartTime = dteNow.AddHours(24)
        LogMessage("Restart Time set to: " + CStr(mdteRestartTime))
        Exit Sub
    End If
    Dim en As IDictionaryEnumerator = mhServices.GetEnumerator
    Do While en.MoveNext
        Dim svc As ServiceController = GetSvc(CStr(en.Key))
        If svc Is Nothing Then
            LogMessage("Service " & en.Key & " is not installed")
        ElseIf svc.Status = ServiceControllerStatus.Stopped Then
            LogMessage("Service " & en.Key & " is stopped, starting it")
            StartSvc(svc)
        End If
    Loop
End Sub

' A new version of a service's exe waits in the Update folder; its service is stopped while the
' file is swapped and started again afterwards.
Private Sub UpdateServiceFiles()
    If Not Directory.Exists(msPath & "Update") Then Exit Sub
    For Each sNew As String In Directory.GetFiles(msPath & "Update")
        Dim sFile As String = Path.GetFileName(sNew)
        Dim sName As String = GetServiceNameFromEXE(sFile)
        Dim svc As ServiceController = Nothing
        ' With no matching entry, svc stays Nothing, so nothing is stopped or started, but the
        ' file is still copied into place.
        If sName <> "" Then svc = GetSvc(sName)
        StopSvc(svc)
        LogMessage(UpdateSvcFile(sFile))
        StartSvc(svc)
    Next
End Sub

''' <summary>
''' Returns True even when no current file exists, so a new file is simply installed. Each backup
''' overwrites the previous one, so only one copy is kept.
''' </summary>
Private Function BackUpandDeleteFile(ByVal sFile As String) As Boolean
    Try
        Directory.CreateDirectory(msPath & "Backup")
        If File.Exists(msPath & sFile) Then
            File.Copy(msPath & sFile, msPath & "Backup\" & sFile, True)
            File.Delete(msPath & sFile)
        End If
        Return True
    Catch ex As Exception
        LogMessage("BackUpandDeleteFile: " + ex.Message)
        Return False
    End Try
End Function

Private Function UpdateFile(ByVal sFile As String) As Boolean
    Try
        ' The Update copy is deleted only after the copy succeeds; if the copy fails, the file
        ' stays in Update for the next attempt.
        File.Copy(msPath & "Update\" & sFile, msPath & sFile, True)
        File.Delete(msPath & "Update\" & sFile)
        Return True
    Catch ex As Exception
        LogMessage("UpdateFile: " + ex.Message)
        Return False
    End Try
End Function

Private Sub RestoreFile(ByVal sFile As String)
    Try
        ' If there is no backup, because no original file existed, nothing is restored and the
        ' target may remain absent.
        If File.Exists(msPath & "Backup\" & sFile) Then File.Copy(msPath & "Backup\" & sFile, msPath & sFile, True)
    Catch ex As Exception
        LogMessage("RestoreFile: " + ex.Message)
    End Try
End Sub


End Class
