' Partial Setup form that holds the form's state fields, sets the UI thread to US English culture
' before the designer builds the controls, and releases the designer's components on disposal.
Imports System.DirectoryServices
Imports System.DirectoryServices.AccountManagement
Imports System.Security.Principal
Imports DORLEMEXSupport.Support
Imports DORLEMEXSupport
Imports nsoftware.IPWorksSSL
Imports System.Threading
Imports System.ServiceProcess
Imports System.Security.AccessControl
Imports DORLEMEXSupport.Activation
Imports DORLEMEXSupport.Activation.eTrakWebResult
Imports System.Web.UI.WebControls
Imports System.Net.Http
Imports DORLEMEXSupport.eTrakWebLicensing
Imports System.Globalization

Partial Public Class Setup
    Inherits System.Windows.Forms.Form

    Dim u As New Support.Utilities
    Dim iLastSelected As Integer = 0
    Dim bDBPasswordAlert As Boolean = False

    Dim mbUpdateWebConfig As Boolean = False
    ''' <summary>
    ''' Read once, when the form object is created, so later changes to the working directory do not
    ''' change this value.
    ''' </summary>
    Dim msApplicationRoot As String = Environment.CurrentDirectory.ToString
    Dim mbDirty As Boolean = False

    Public Sub New()

        ' These settings apply to the whole current thread, not just this form, and they persist
        ' after construction. They run before InitializeComponent so the designer code formats and
        ' parses with en-US rules.
        System.Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
        System.Threading.Thread.CurrentThread.CurrentUICulture = New CultureInfo("en-US")

        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The components container is released only on an explicit Dispose, while the base call
        ' runs in both cases.
        If disposing Then
            If Not ( components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
