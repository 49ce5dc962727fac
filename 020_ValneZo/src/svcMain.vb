Imports System.ServiceProcess

Public Class svcMain
    Inherits System.ServiceProcess.ServiceBase

#Region "Constants"
    'Name of the service for logging
    Private Const kServiceName As Integer = 11
    'Total number of ticks per day
    Private Const kNumTicks As Integer = 120
#End Region

#Region "Variables"
    ''' <summary>
    ''' Created in OnStart and released in OnStop. It stays Nothing if OnStart never ran.
    ''' </summary>
    Private oServiceHelper As DORLEMEXSupport.Support.ServiceHelper
#End Region

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'UserService overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' The main entry point for the process
    <MTAThread()> _
    Public Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' mono-service gives the application folder without its closing separator, while the files
        ' beside the service are read as folder & name: the separator goes into the domain's setup.
        If Not AppDomain.CurrentDomain.BaseDirectory.EndsWith(IO.Path.DirectorySeparatorChar) Then GetType(AppDomain).GetProperty("SetupInformationNoCopy", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(AppDomain.CurrentDomain).ApplicationBase &= IO.Path.DirectorySeparatorChar

        ' More than one user service may run within the same process. To add
        ' another service to this process, change the following line to
        ' create a second service object.
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New svcMain}

        ' Blocks until every service in the array has stopped.
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer. 
    ' Do not modify it using the code editor.

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'svcMain
        '
        Me.ServiceName = "ValneZo"

    End Sub

    ''' <summary>
    ''' A failed config load is only logged and no exception is thrown, so the service still reports
    ''' as started but has no job registered.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args() As String)
        'Start the service
        'Declare new service helper
        oServiceHelper = New DORLEMEXSupport.Support.ServiceHelper

        With oServiceHelper
        If .LoadConfig() Then
            .JobInit(kServiceName, kNumTicks, False)
        Else
            .LogError("Could not load the config file.", "", True)
        End If
        End With

    End Sub

    ''' <summary>
    ''' The Nothing check covers a stop that arrives before OnStart created the helper.
    ''' </summary>
    Protected Overrides Sub OnStop()
        'Stop the service
        If Not IsNothing(oServiceHelper) Then
            oServiceHelper.oDispose()
        End If

    End Sub

End Class
