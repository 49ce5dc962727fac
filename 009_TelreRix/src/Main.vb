Imports DORLEMEXSupport
Imports System.ServiceProcess

Public Class Main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Used as the pass count of the uninstall loop, not as a time span.
    ''' </summary>
    Private Const kWaitSeconds As Integer = 10

    Private mbServicesInstalled As Boolean = True
    Private mbServicesRunning As Boolean

    ''' <summary>
    ''' Key is the name attribute of a services.xml entry, value is its Chilkat node; install and
    ''' uninstall read the exe attribute from the value.
    ''' </summary>
    Private mhServices As New Hashtable

    Private msApplicationRoot As String = System.Environment.CurrentDirectory.ToString

    Private u As New Support.Utilities
    ''' <summary>
    ''' Shared by AreServicesInstalled and both install handlers; each overwrites it, so it reflects
    ''' only the latest GetServices call.
    ''' </summary>
    Dim AllServices As ServiceController()

    Private mbShowServiceButtons As Boolean = True
    Private mbHosted As Boolean

    Public Sub New()
        MyBase.New()

        ' Set before InitializeComponent so the form and all later formatting use en-US regardless
        ' of the machine's locale.
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo("en-US")
        System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo("en-US")

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Private Property ServicesInstalled() As Boolean
        Get
            Return mbServicesInstalled
        End Get
        Set(ByVal value As Boolean)
            mbServicesInstalled = value
            ' Installed: the frame shrinks to 136 and the running check picks which of Start or
            ' Stop shows.
            If mbServicesInstalled Then
                fraServices.Height = 136
                cmdUninstall.Visible = True
                cmdInstall.Visible = False

                'Perform a runned check
                ServicesRunning = AreAllServicesRunning()
            Else
                ' Not installed: only Install shows, moved to the top of a 70-high frame.
                fraServices.Height = 70
                cmdStart.Visible = False
                cmdStop.Visible = False
                cmdUninstall.Visible = False
                cmdInstall.Visible = True
                cmdInstall.Top = 25
            End If
        End Set
    End Property

    Private Property ServicesRunning() As Boolean
        Get
            Return mbServicesRunning
        End Get
        Set(ByVal value As Boolean)
            mbServicesRunning = value
            If mbServicesRunning Then
                cmdStart.Visible = False
                cmdStop.Visible = True
            Else
                cmdStart.Visible = True
                cmdStop.Visible = False
            End If
        End Set
    End Property

    Private Sub Main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Only the exact lowercase string "true" turns on hosted mode.
        Dim sHosted As String = u.OverrideBlank(System.Configuration.ConfigurationSettings.AppSettings("hosted"), "false")
        If sHosted = "true" Then
            mbHosted = True
        End If
        ' Must run after mbHosted is set, since the hosted filter reads it, and before
        ' AreServicesInstalled, which walks mhServices. With an empty map only the monitor decides
        ' the installed state.
        LoadServicesFromConfig()
        'Check if the services are already installed? Enable/Disable the Install button accordingly
        ServicesInstalled = AreServicesInstalled()
        If Not mbShowServiceButtons Then
            fraServices.Visible = False
        End If
    End Sub

    Private Function AreServicesInstalled() As Boolean
        Dim sName As String
        Dim i As Integer
        Try
            AllServices = ServiceController.GetServices
            Dim enum1 As IDictionaryEnumerator = mhServices.GetEnumerator() 'Will use for both services and monitor
            Dim bFound As Boolean
            While enum1.MoveNext
                bFound = False
                sName = CStr(enum1.Key)
                For i = 0 To AllServices.Length - 1
                    ' Matching is a case-sensitive substring test on the display name, so any
                    ' service whose display name contains the configured name counts as installed,
                    ' whatever its status.
                    If InStr(AllServices(i).DisplayName, sName) <> 0 Then
                        bFound = True
                    Else
                        'Keep looking
                    End If
                Next
                If Not bFound Then
                    Return False
                End If
            End While
            bFound = False
            For i = 0 To AllServices.Length - 1
                If InStr(AllServices(i).DisplayName, "BelvoDor") <> 0 Then
                    bFound = True
                End If
            Next
            If Not bFound Then
                Return False
            End If
            Return True
        Catch ex As Exception
            'If we can't get a list of services, don't display the service buttons 
            mbShowServiceButtons = False
            ' Hiding the frame through mbShowServiceButtons only takes effect when this runs from
            ' Main_Load, which reads the flag afterwards; later calls set it but nothing re-reads
            ' it.
            Return False
        End Try
    End Function

    Private Function AreAllServicesRunning() As Boolean
        Dim scv As New ServiceController
        Dim enum1 As IDictionaryEnumerator
        Dim bServicesRunning As Boolean = True

        enum1 = mhServices.GetEnumerator
        While enum1.MoveNext
            Try
                scv.ServiceName = CStr(enum1.Key)
                ' Only Stopped counts as not running; pending or paused states count as running. A
                ' lookup that throws, such as for a missing service, counts as not running. An
                ' empty map yields True.
                If scv.Status = ServiceControllerStatus.Stopped Then
                    bServicesRunning = False
                End If
            Catch ex As Exception
                bServicesRunning = False
            End Try
        End While
        scv.Close()
        Return bServicesRunning
    End Function

    Private Sub cmdModify_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdModify.Click
        Dim Setup As New Setup
        Setup.ShowDialog()
    End Sub

    Private Sub cmdStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStart.Click
        Dim scv As New ServiceController
        Dim enum1 As IDictionaryEnumerator
        enum1 = mhServices.GetEnumerator
        While enum1.MoveNext
            Try
                ' Start is issued without waiting, so the status check afterwards may see
                ' StartPending, which counts as running.
                scv.ServiceName = CStr(enum1.Key)
                'Start if stopped
                If scv.Status = ServiceControllerStatus.Stopped Then scv.Start()
            Catch ex As Exception
                MsgBox("Unable to start service: " & enum1.Key, MsgBoxStyle.Critical, Me.Text)
            End Try
        End While
        scv.Close()
        MsgBox("Service start completed.", MsgBoxStyle.OkOnly, Me.Text)

        'Get the most recent status of the installed services
        ServicesRunning = AreAllServicesRunning()
    End Sub

    Private Sub cmdStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStop.Click
        Dim scv As New ServiceController
        Dim enum1 As IDictionaryEnumerator
        enum1 = mhServices.GetEnumerator
        While enum1.MoveNext
            Try
                scv.ServiceName = CStr(enum1.Key)
                ' Only Running services are stopped; pending or paused ones are left as they are.
                If scv.Status = ServiceControllerStatus.Running Then scv.Stop()
            Catch ex As Exception
                MsgBox("Unable to stop service: " & enum1.Key, MsgBoxStyle.Critical, Me.Text)
            End Try
        End While
        scv.Close()
        MsgBox("Service stop completed.", MsgBoxStyle.OkOnly, Me.Text)

        'Get the most recent status of the installed services
        ServicesRunning = AreAllServicesRunning()
    End Sub

    Private Sub LoadServicesFromConfig()
        Dim xXml As New Chilkat.Xml
        Dim xService As Chilkat.Xml
        Dim siCount As Short
        ' The file is looked up under the working directory captured when the form was built, not
        ' the executable's folder.
        Dim sIgnore As String = u.EndsWith(msApplicationRoot, "\") & "services.xml"

        Try
            If Not u.FileExists(sIgnore) Then
                MsgBox("Error loading Service config file.", MsgBoxStyle.Critical, Me.Text)
            Else
                xXml.LoadXmlFile(sIgnore)
                Dim siShow As String

                ' With zero children the range 0 To -1 runs no pass. The Short counter limits the
                ' file to 32767 children. A duplicate name makes Hashtable.Add throw; the outer
                ' Catch then reports a load error and keeps only the entries added before it.
                For siCount = 0 To CShort(xXml.NumChildren - 1)
                    xService = xXml.GetChild(siCount)
                    If IsNothing(xService) Then
                        'We have problem, skip it
                    Else
                        If mbHosted Then
                            ' In hosted mode an entry is kept only when its installed attribute
                            ' resolves to exactly "false"; "true", "False" or any other value
                            ' leaves it unmanaged.
                            siShow = u.OverrideBlank(xService.GetAttrValue("installed"), "false")
                            If siShow = "false" Then
                                mhServices.Add(xService.GetAttrValue("name"), _
                                   xService)
                            End If
                        Else
                            mhServices.Add(xService.GetAttrValue("name"), _
                               xService)
                        End If
                    End If

                Next
            End If
        Catch ex As Exception
            MsgBox("Error loading Service config file.", MsgBoxStyle.Critical, Me.Text)
        End Try
    End Sub

    Private Sub cmdInstall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdInstall.Click
        Const c_siTestCount As Short = 10
        Dim ProcessID As Integer
        Dim hAlreadyRunningServices As New Hashtable 'a shortlist of services that were already installed and running.  Don't Install them.
        Dim i As Integer
        Try
            Cursor.Current = Cursors.WaitCursor

            Dim siPassCount As Short
            ' Each pass re-reads the service list, so Installutil is launched again only for
            ' services still absent. There are at most c_siTestCount passes, each waiting up to
            ' about c_siTestCount seconds.
            For siPassCount = 1 To c_siTestCount
                'Same code as in the Install/Uninstall Handlers. Calls to Shared Methods don't like Instance Variables and throw MissingMethodException
                AllServices = ServiceController.GetServices()

                ' Clear is required because Add throws on a key already present from the previous
                ' pass.
                hAlreadyRunningServices.Clear()
                'Clear the list which might be different this pass.  There are two passes so that services won't be installed twice if there are manually installed versions running.
                Dim enum1 As IDictionaryEnumerator = mhServices.GetEnumerator() 'will use this enumerator for both services and monitor
                Dim xService As Chilkat.Xml
                Dim bRunning As Boolean
                Dim sServiceName As String
                Dim sEXEName As String
                While enum1.MoveNext()
                    xService = CType(enum1.Value, Chilkat.Xml)
                    sServiceName = CStr(enum1.Key)
                    hAlreadyRunningServices.Add(sServiceName, False)
                    For i = 0 To AllServices.Length - 1
                        If InStr(AllServices(i).DisplayName, sServiceName) <> 0 Then
                            ' True means a service with this name is listed, whether or not it is
                            ' actually running.
                            hAlreadyRunningServices(sServiceName) = True
                        End If
                    Next
                End While
                enum1 = mhServices.GetEnumerator()
                While enum1.MoveNext
                    xService = CType(enum1.Value, Chilkat.Xml)
                    sServiceName = CStr(enum1.Key)
                    sEXEName = xService.GetAttrValue("exe")
                    bRunning = CBool(hAlreadyRunningServices.Item(sServiceName))
                    'Install service if not running
                    If bRunning = False Then
                        Try
                            'NOTE: You must execute installutil.exe !
                            ProcessID = Shell("Installutil.exe " & sEXEName, AppWinStyle.Hide, False)
                        Catch ex As Exception
                            MsgBox("Install Service Error. " & "Service: " & enum1.Key & " Error: " & ex.Message)
                            ' Exit Sub still runs Finally, restoring the cursor, but skips the
                            ' remaining services, the monitor and the completion message.
                            Exit Sub
                        End Try

                    End If
                End While

                'Check to see if the monitor is installed.  If it's not already running, install it
                Dim bMonitorRunning As Boolean = False

                ' The monitor is not in services.xml, so it is installed by fixed name and exe
                ' even in hosted mode, and AreServicesInstalled requires it too.
                sServiceName = "BelvoDor"
                For i = 0 To AllServices.Length - 1
                    If InStr(AllServices(i).DisplayName, sServiceName) <> 0 Then
                        bMonitorRunning = True
                    Else
                        'Nevermind
                    End If
                Next
                If Not bMonitorRunning Then
                    Try
                        'NOTE: You must execute installutil.exe !
                        ProcessID = Shell("Installutil.exe " & "BelvoDor.exe", AppWinStyle.Hide, False)
                    Catch ex As Exception
                        MsgBox("Install Service Error. " & "Service: " & sServiceName & " Error: " & ex.Message)
                        Exit Sub
                    End Try
                End If

                'At the end of each pass, check the services to see if they're installed.  Keep checking for c_siTestCount seconds 
                'but stop as soon as services are running (don't wait if it's already done)
                Dim dtStartTime As Date = Now
                ' Polling through the property makes each check also refresh the buttons. Shell
                ' returned without waiting, so installs may still be running; the loop spins until
                ' every service and the monitor show up or more than c_siTestCount whole seconds
                ' have passed.
                While Not ServicesInstalled
                    ServicesInstalled = AreServicesInstalled()
                    If DateDiff(DateInterval.Second, dtStartTime, Now) > c_siTestCount Then Exit While
                End While
                ' Otherwise the next pass retries whatever is still missing.
                If ServicesInstalled Then Exit For
            Next

            'If they are installed now (maybe), tell the user that we've finished.  If the services are still not installed, the current pass of
            'AreServicesInstalled() will explain why.  This process might take more than one pass if it's the first time Windows is trying to install
            'the evrebex services as well
            MsgBox("Installing Services Completed.", MsgBoxStyle.OkOnly, Me.Text)
        Catch ex As Exception
            MsgBox("Error installing services. " & ex.Message, MsgBoxStyle.Critical, Me.Text)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    Private Sub cmdUninstall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUninstall.Click
        Dim ProcessID As Integer
        Dim hAlreadyRunningServices As New Hashtable 'a shortlist of services that were already installed and running.  Don't Install them.
        Dim i As Integer
        Dim enum1 As IDictionaryEnumerator
        Dim xService As Chilkat.Xml
        Dim sServiceName As String
        Dim bRunning As Boolean
        Dim sEXEName As String
        Try
            Cursor.Current = Cursors.WaitCursor

            'Try Uninstalling continuously for kWaitSeconds times. This is because the first pass uses runs a command top uninstall these services. We 
            'see the command has completed somtimes before the items are removed from the services list. If all services are already uninstalled, then
            'the first pass will find no work and we don't actually end up trying at all
            Dim siPassCount As Short
            ' Passes run back to back with no delay; a service that stays listed gets another
            ' "Installutil /u" launch each pass, up to kWaitSeconds times.
            For siPassCount = 1 To kWaitSeconds
                'Same code as in the Install/Uninstall Handlers. Calls to Shared Methods don't like Instance Variables and throw MissingMethodException
                AllServices = ServiceController.GetServices()

                hAlreadyRunningServices.Clear()
                'Clear the list which might be different this pass.  There are two passes so that services won't be installed twice if there are manually installed versions running.
                enum1 = mhServices.GetEnumerator() 'will use this enumerator for both services and monitor
                While enum1.MoveNext()
                    xService = CType(enum1.Value, Chilkat.Xml)
                    sServiceName = CStr(enum1.Key)
                    hAlreadyRunningServices.Add(sServiceName, False)
                    For i = 0 To AllServices.Length - 1
                        If InStr(AllServices(i).DisplayName, sServiceName) <> 0 Then
                            hAlreadyRunningServices(sServiceName) = True
                        End If
                    Next
                End While
                'Run through the services that we know about and uninstall them if they're installed
                Dim bWorkFound As Boolean = False
                enum1 = mhServices.GetEnumerator()
                While enum1.MoveNext
                    xService = CType(enum1.Value, Chilkat.Xml)
                    sServiceName = CStr(enum1.Key)
                    sEXEName = xService.GetAttrValue("exe")
                    bRunning = CBool(hAlreadyRunningServices.Item(sServiceName))
                    'Uninstall service if running
                    If bRunning Then
                        ' Set before Shell so any service still listed keeps the loop going.
                        bWorkFound = True
                        Try
                            'NOTE: You must execute installutil.exe !
                            ProcessID = Shell("Installutil.exe /u " & sEXEName, AppWinStyle.Hide, True)
                        Catch ex As Exception
                            MsgBox("Install Service Error. " & "Service: " & enum1.Key & " Error: " & ex.Message)
                            Exit Sub
                        End Try

                    End If
                End While

                'Check to see if the monitor is still running.  If it is, we need to uninstall it too. We don't need the monitor object.
                'If we see it, then it needs to be uninstalled by this Uninstall method
                Dim bMonitorRunning As Boolean = False

                sServiceName = "BelvoDor"
                For i = 0 To AllServices.Length - 1
                    If InStr(AllServices(i).DisplayName, sServiceName) <> 0 Then
                        bMonitorRunning = True
                    End If
                Next
                If bMonitorRunning Then
                    Try
                        'NOTE: You must execute installutil.exe !
                        bWorkFound = True
                        ProcessID = Shell("Installutil.exe /u " & "BelvoDor.exe", AppWinStyle.Hide, True)
                    Catch ex As Exception
                        MsgBox("Install Service Error. " & "Service: " & sServiceName & " Error: " & ex.Message)
                        Exit Sub
                    End Try
                End If

                'If there are no more services to uninstall, get out 
                If Not bWorkFound Then Exit For
            Next

            ' The buttons are reset from the real state, and success is shown only when a pass
            ' found no service left to uninstall.
            ServicesInstalled = AreServicesInstalled()
            If siPassCount > kWaitSeconds Then
                MsgBox("Error uninstalling services.", MsgBoxStyle.Critical, Me.Text)
            Else
                MsgBox("Services uninstalled successfully.", MsgBoxStyle.OkOnly, Me.Text)
            End If
        Catch ex As Exception
            MsgBox("Error uninstalling services.", MsgBoxStyle.Critical, Me.Text)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    Private Sub picMain_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles picMain.DoubleClick
        'I put this in here to make it easier to test the monitor and spy on it.  Since the monitor 
        'is usually started when Windows starts, it's tough to make sure that it's not running before 
        'trying to debug it.  This Start call just forces the ServiceHelper to Start the Monitor so code 
        'can be ran during debugging.
        Dim shHelper As New Support.ServiceHelper
        With shHelper
            ' JobInit runs only when LoadConfig returns True.
            If .LoadConfig Then .JobInit(Support.Process.enService.BelvoDor, 0, True)
        End With
    End Sub

End Class
