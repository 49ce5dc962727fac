' Abstract base for syncing contacts and calendar events with Google: it holds the shared logging
' and leaves all feed work to subclasses. Subclasses must implement folder listing, event fetch,
' add, update and delete, credential setup, delete checks and the XML builders. The contact
' methods are empty overridables, so a subclass that does not override them skips contacts.
' logMessage is the single logging entry point: it filters by level, shows text on screen in
' manual mode, and hands file output to writeToFile.
Imports Google.GData.Calendar
Imports Google.GData.Client
Imports Google.GData.Extensions
Imports Google.GData.Extensions.AppControl
Imports System.Xml
Imports System.IO

Imports EWSoftware.PDI
Imports EWSoftware.PDI.Data
Imports GALTEVIO.Framework.DTO

Namespace Sync
Public MustInherit Class GoogleSyncBase
#Region " Declarations "
    Private txtWatch As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Higher values are more verbose. A message is kept only if its level is at or below
    ''' miLoggingLevel, which defaults to 1. logMessage has no branch for extreme, so level 3
    ''' messages produce no output even when they pass the filter.
    ''' </summary>
    Public Enum loggingLevel As Integer
        errors = 0
        abbreviated = 1
        detail = 2
        extreme = 3
    End Enum
    Private miLoggingLevel As Integer = 1
    Private mbInstallSiteDebug As Boolean = False
    ''' <summary>
    ''' Groups exception dates and their updated entries with a last-modified time. The constructor
    ''' creates both tables so neither is Nothing.
    ''' </summary>
    Public Class EventExceptions
        Public exDates As Hashtable
        Public exUpdated As Hashtable
        Public lastModified As Date
        Public Sub New()
            exDates = New Hashtable
            exUpdated = New Hashtable
        End Sub
    End Class
    Private exceptionList As New EventExceptions
    Private mbGooglePerformanceLog As Boolean = False
    Private mlLoginAttempts As Integer
    Private mlApplicationFolderKey As Long = 0
#End Region

    Dim u As New Utilities
    Public d As New DAL

    Public manualMode As Boolean = False
    Public inProcess As Boolean = False
#Region " Constants "
    Private Const MODE_CONTACT As Integer = 1
    Private Const MODE_EVENT As Integer = 2
    Private Const AUTH_KEY As String = "YOUR_AUTH_KEY"
#End Region

    ' I THINK GOOGLE WANTS YOU TO HAVE UNIQUE ID&SECRET FOR YOUR EACH SITE 
    Public Const GOOGLE_CLIENT_ID As String = "YOUR_GOOGLE_CLIENT_ID"
    Public Const GOOGLE_CLIENT_SECRET As String = "YOUR_GOOGLE_CLIENT_SECRET"
    Public Const GOOGLE_REDIRECT_URI As String = "urn:ietf:wg:oauth:2.0:oob"

#Region " Log Rtn "

    ''' <summary>
    ''' With the default level 1, a level 2 call returns at once. A level 1 call in manual mode
    ''' shows the text and appends it to MessagesGoogleSync.wjlog. A detail call with a fileName
    ''' skips the screen and goes to GoogleDetailLogs\&lt;fileName&gt;.wjlog instead.
    ''' </summary>
    Public Sub logMessage(message As String, level As Integer, Optional fileName As String = "")
        If level > Me.miLoggingLevel Then Exit Sub


        Try
            Select Case level

                Case loggingLevel.errors
                    If manualMode Then
                    End If
                    writeToFile(message)

                Case loggingLevel.detail
                    If manualMode And fileName = "" Then
                        writeToScreen(message)
                    End If
                    writeToFile(message, False, fileName)

                Case loggingLevel.abbreviated
                    If manualMode Then
                        writeToScreen(message)
                    End If
                    writeToFile(message)

            End Select
        Catch err As Exception
            ' Fallback when any logging step throws. It appends to ErrorsGoogleSync.wjlog without
            ' checking for LogMessages.txt, and an exception here reaches the caller.
            Dim objFile2 As New StreamWriter(AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "ErrorsGoogleSync.wjlog", True)
            objFile2.WriteLine("Unable to write to GoogleSync Log file.  " & message)
            objFile2.Close()
            objFile2 = Nothing

        End Try
    End Sub

    Private Sub writeToFile(ByVal ms As String, Optional ByVal ForceWrite As Boolean = False, Optional ByVal fName As String = "")
        ' *** THIS WILL BE THE RTN IF BLANK FILENAME IS SENT IN, OTHERWISE, WRITE OUT A FILE AND QUIT
        If u.FileExists(AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "LogMessages.txt") Or ForceWrite = True Then
            If fName.Length > 0 Then
                ' The folder is created on the first detailed write. Each write opens the file in
                ' append mode and closes it, so no handle is held between calls.
                If Not u.FolderExists(AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "\GoogleDetailLogs") Then
                    IO.Directory.CreateDirectory(AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "\GoogleDetailLogs")
                End If
                Dim objFile As New StreamWriter(AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "\GoogleDetailLogs\" & fName & ".wjlog", True)
                objFile.WriteLine(ms)
                objFile.Close()
                objFile = Nothing
            Else
                Dim objFile As New StreamWriter(AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "MessagesGoogleSync.wjlog", True)
                objFile.WriteLine(ms)
                objFile.Close()
                objFile = Nothing
            End If

        End If
    End Sub
    ''' <summary>
    ''' Appends the message and a line break to the existing text, which is first passed through
    ''' OverrideBlank.
    ''' </summary>
    Private Sub writeToScreen(ByVal message As String)
        ' *** WRITE TO TEXTBOX WHICH WILL BE VISIBLE ON FRMAIN IF SHOWING
        txtWatch.Text = u.OverrideBlank(txtWatch.Text) & message & vbCrLf
    End Sub


#End Region

    ''' <summary>
    ''' The event and credential members are MustOverride, so every concrete subclass must supply
    ''' them. The contact members below default to doing nothing.
    ''' </summary>
    Public MustOverride Sub getGoogleFolders()


    Public Overridable Sub getContactFolders()

    End Sub

    Public Overridable Sub getContacts(ByVal folder As XmlNode)

    End Sub

    Public MustOverride Sub getEvents(ByVal folder As XmlNode, Optional ByVal pageToken As String = "")


    Public Overridable Sub addContacts(responseItemsXML As XmlDocument)

    End Sub
    Public MustOverride Sub addEvents(responseItemsXML As XmlDocument)

    Public Overridable Sub updateContacts(responseItemsXML As XmlDocument)

    End Sub
    Public MustOverride Sub updateEvents(responseItemsXML As XmlDocument)

    Public Overridable Sub deleteContacts(responseItemsXML As XmlDocument)

    End Sub
    Public MustOverride Sub deleteEvents(responseItemsXML As XmlDocument, Optional ByVal immediateDelete As Boolean = False, Optional ByVal eventUri As String = "")

    Public Overridable Sub batchContactsSend()

    End Sub

    Public MustOverride Sub initGoogleCred(folder As XmlNode)

    Public MustOverride Sub getCheckForDeletes(folder As XmlNode, mode As String)

    ''' <summary>
    ''' Each of these returns XML as a string: one for events, one for all data-store events and one
    ''' for event exceptions.
    ''' </summary>
    Public MustOverride Function getEventsXML() As String
    Public MustOverride Function getAllDSEventsXML() As String
    Public MustOverride Function getExceptionXML() As String

End Class
End Namespace
