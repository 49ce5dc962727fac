' Defines a common mailbox-reading contract with two Chilkat-backed implementations: one speaks
' POP3 through MailMan, the other speaks IMAP against the Inbox folder. The base class holds the
' server, credentials, OAuth token, SSL flag, port and debug switch as public fields wrapped by
' properties, plus a shared bundle field. Callers set those values, then call ReadMail, GetMailIDs
' or GetMessageCount, which copy the settings onto the library object and connect. FetchByID and
' DeleteByID apply no settings themselves and reuse that already configured object. CanConnect and
' CanLogin are separate connectivity checks that report failures through ErrorString.
Imports Chilkat
Imports System.Web

Public MustInherit Class Pop3

    Protected u As New Utilities
    Public msPopServer As String = ""
    Public msPopUserID As String = ""
    Public msPopPassword As String = ""
    Public mbPopUseOAuth As Boolean = False
    Public msOAuthAccessToken As String = ""
    Public mbPopUseSSL As Boolean = False
    ''' <summary>
    ''' Zero means no port is set on MailMan in Pop3Core, while Pop3Imap falls back to 995.
    ''' </summary>
    Public mlPopPort As Long = 0
    Public ErrorString As String = ""

    ''' <summary>
    ''' Filled by ReadMail and by GetMailIDs in both implementations, and replaced on each call.
    ''' </summary>
    Public bundle As EmailBundle
    ''' <summary>
    ''' Any nonzero value makes Debug read True. However, Pop3Core.ReadMail switches only on exactly
    ''' 1, so other nonzero values still take the TransferMail path.
    ''' </summary>
    Public kDebug As Integer = 0

    Public Property Debug As Boolean
        Get
            If kDebug = 0 Then
                Return False
            End If
            Return True
        End Get
        Set(value As Boolean)
            If value Then
                kDebug = 1
            Else
                kDebug = 0
            End If
        End Set
    End Property

    Public Property Server As String
        Get
            Return msPopServer
        End Get
        Set(value As String)
            msPopServer = value
        End Set
    End Property

    Public Property UserID As String
        Get
            Return msPopUserID
        End Get
        Set(value As String)
            msPopUserID = value
        End Set
    End Property

    Public Property Password As String
        Get
            Return msPopPassword
        End Get
        Set(value As String)
            msPopPassword = value
        End Set
    End Property

    Public Property UseOauth As Boolean
        Get
            Return mbPopUseOAuth
        End Get
        Set(value As Boolean)
            mbPopUseOAuth = value
        End Set
    End Property

    Public Property OAuthAccessToken As String
        Get
            Return msOAuthAccessToken
        End Get
        Set(value As String)
            msOAuthAccessToken = value
        End Set
    End Property

    Public Property UseSSL As Boolean
        Get
            Return mbPopUseSSL
        End Get
        Set(value As Boolean)
            mbPopUseSSL = value
        End Set
    End Property

    Public Property Port As Long
        Get
            Return mlPopPort
        End Get
        Set(value As Long)
            mlPopPort = value
        End Set
    End Property

    ''' <summary>
    ''' Implementations connect and authenticate inside these calls using the base-class settings.
    ''' BeginSession and EndSession are real operations only in Pop3Core.
    ''' </summary>
    Public MustOverride Sub ReadMail()
    Public MustOverride Function GetMailIDs() As StringArray
    Public MustOverride Function FetchByID(ByVal ID As String) As Email
    Public MustOverride Function DeleteByID(ByVal ID As String) As Boolean
    Public MustOverride Function GetMessageCount() As Long
    Public MustOverride Sub Dispose()
    Public MustOverride Function CanConnect() As Boolean
    Public MustOverride Function CanLogin() As Boolean
    Public MustOverride Function LastError() As String
    Public MustOverride Function BeginSession() As Boolean
    Public MustOverride Function EndSession() As Boolean

End Class

''' <summary>
''' POP3 implementation built on one long-lived MailMan. That object is reconfigured by ReadMail,
''' GetMailIDs and GetMessageCount, and used as-is by FetchByID, DeleteByID and the session calls.
''' </summary>
Public Class Pop3Core
    Inherits Pop3

    Private moMailMan As MailMan

    Public Sub New()
        Dim glob As New Chilkat.Global
        Dim success As Boolean

        ' Both constructors unlock the Chilkat bundle before creating the MailMan.
        success = glob.UnlockBundle("YOUR_CHILKAT_UNLOCK_CODE")
        moMailMan = New MailMan()
    End Sub

    Public Sub New(ByVal sPopServer As String, ByVal sPopUserID As String, ByVal sPopPassword As String, Optional sOAuthAccessToken As String = "")
        msPopServer = sPopServer
        msPopUserID = sPopUserID
        msPopPassword = sPopPassword
        ' A non-empty token clears the password so the token is what reaches the server. The
        ' UseOauth flag is not set here; GetMessageCount and CanLogin branch on that flag, so it
        ' has to be set through the property.
        If sOAuthAccessToken.Length > 0 Then
            msOAuthAccessToken = sOAuthAccessToken
            msPopPassword = ""
        End If

        Dim glob As New Chilkat.Global
        Dim success As Boolean

        success = glob.UnlockBundle("YOUR_CHILKAT_UNLOCK_CODE")
        moMailMan = New MailMan()
    End Sub

    Public Overrides Sub ReadMail()
        ' Every setting is copied onto the shared MailMan on each call, so property changes made
        ' between calls take effect.
        moMailMan.MailHost = msPopServer
        moMailMan.PopPassword = msPopPassword
        moMailMan.OAuth2AccessToken = msOAuthAccessToken
        moMailMan.PopUsername = msPopUserID

        If mlPopPort > 0 Then
            moMailMan.MailPort = mlPopPort
        End If

        moMailMan.PopSsl = mbPopUseSSL

        ' CopyMail downloads the messages and leaves them on the server. TransferMail downloads
        ' them and removes them from the server.
        If kDebug = 1 Then
            bundle = moMailMan.CopyMail()
        Else
            bundle = moMailMan.TransferMail()
        End If
    End Sub

    Public Overrides Function GetMailIDs() As StringArray
        moMailMan.MailHost = msPopServer
        moMailMan.PopPassword = msPopPassword
        moMailMan.OAuth2AccessToken = msOAuthAccessToken
        moMailMan.PopUsername = msPopUserID

        If mlPopPort > 0 Then
            moMailMan.MailPort = mlPopPort
        End If

        moMailMan.PopSsl = mbPopUseSSL


        ' Downloads the headers of every message with 10 body lines each, so bundle here holds
        ' partial messages, not full ones.
        bundle = moMailMan.GetAllHeaders(10)
        If Not IsNothing(bundle) Then
            ' The UIDLs returned here are the IDs FetchByID and DeleteByID expect.
            Return bundle.GetUidls()
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Relies on moMailMan already having host, credentials and port from an earlier ReadMail,
    ''' GetMailIDs or GetMessageCount call.
    ''' </summary>
    Public Overrides Function FetchByID(ByVal ID As String) As Email
        Return moMailMan.FetchEmail(ID)
    End Function

    Public Overrides Function DeleteByID(ByVal ID As String) As Boolean
        Return moMailMan.DeleteByUidl(ID)
    End Function

    ''' <summary>
    ''' Opens a persistent POP3 session on the shared MailMan, so the calls in between reuse one
    ''' connection until EndSession.
    ''' </summary>
    Public Overrides Function BeginSession() As Boolean
        Return moMailMan.Pop3BeginSession()
    End Function

    Public Overrides Function EndSession() As Boolean
        Return moMailMan.Pop3EndSession()
    End Function

    ''' <summary>
    ''' Uses a throwaway MailMan given only host, port and SSL, with no credentials, so this checks
    ''' reachability and leaves the shared moMailMan untouched.
    ''' </summary>
    Public Overrides Function CanConnect() As Boolean
        Dim success As Boolean
        Dim glob As New Chilkat.Global
        success = glob.UnlockBundle("YOUR_CHILKAT_UNLOCK_CODE")
        Dim oMailMan As New MailMan()

        oMailMan.MailHost = msPopServer

        If mlPopPort > 0 Then
            oMailMan.MailPort = mlPopPort
        End If

        oMailMan.PopSsl = mbPopUseSSL
        Try
            success = oMailMan.VerifyPopConnection()
            If success Then Return True
            ErrorString = oMailMan.LastErrorText
            Return False
        Catch ex As Exception
            ' The log path is built from the current HTTP request's physical application path,
            ' together with the exception message and the library error text.
            u.WriteToFile(u.EndsWith(HttpContext.Current.Request.PhysicalApplicationPath, "\") & "POPConnectError.wjlog", ex.Message & vbCrLf & oMailMan.LastErrorText)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses a throwaway MailMan with full credentials, so a login test never changes the shared
    ''' object or its session.
    ''' </summary>
    Public Overrides Function CanLogin() As Boolean
        Dim success As Boolean
        Dim glob As New Chilkat.Global
        success = glob.UnlockBundle("YOUR_CHILKAT_UNLOCK_CODE")
        Dim oMailMan As New MailMan()

        oMailMan.MailHost = msPopServer
        oMailMan.PopPassword = msPopPassword
        oMailMan.OAuth2AccessToken = msOAuthAccessToken
        oMailMan.PopUsername = msPopUserID

        If mlPopPort > 0 Then
            oMailMan.MailPort = mlPopPort
        End If

        oMailMan.PopSsl = mbPopUseSSL

        Try
            ' This branches on the UseOauth flag, not on whether a token was supplied.
            If mbPopUseOAuth Then
                oMailMan.PopPassword = ""
                ' If Pop3Connect fails, control falls through to the final Return False and
                ' ErrorString is left unchanged.
                If oMailMan.Pop3Connect Then
                    If oMailMan.Pop3Authenticate Then
                        Return True
                    End If
                    ErrorString = oMailMan.LastErrorText
                    Return False
                End If
            Else
                ' VerifyPopLogin connects and authenticates in one call.
                If oMailMan.VerifyPopLogin() Then Return True
                ErrorString = oMailMan.LastErrorText
                Return False
            End If
        Catch ex As Exception
            u.WriteToFile(u.EndsWith(HttpContext.Current.Request.PhysicalApplicationPath, "\") & "POPConnectLogin.wjlog", ex.Message & vbCrLf & oMailMan.LastErrorText)
            Return False
        Finally
            ' Runs on every return above, so the temporary session is always closed and the object
            ' disposed.
            oMailMan.Pop3EndSession()
            oMailMan.Dispose()
        End Try
        Return False
    End Function

    Public Overrides Function GetMessageCount() As Long
        moMailMan.MailHost = msPopServer
        ' Exactly one kind of credential is sent: the token with an empty password, or the
        ' password with an empty token.
        If mbPopUseOAuth Then
            moMailMan.PopPassword = ""
            moMailMan.OAuth2AccessToken = msOAuthAccessToken
        Else
            moMailMan.PopPassword = msPopPassword
            moMailMan.OAuth2AccessToken = ""
        End If
        moMailMan.PopUsername = msPopUserID

        If mlPopPort > 0 Then
            moMailMan.MailPort = mlPopPort
        End If

        moMailMan.PopSsl = mbPopUseSSL
        ' Applies only to this method's connection attempt and stays on the shared MailMan for
        ' later calls.
        moMailMan.ConnectTimeout = 20

        Dim mailcount As Long

        ' In OAuth mode the connection and authentication are made explicitly first. If either
        ' fails, mailcount keeps its default of 0.
        If mbPopUseOAuth Then
            If moMailMan.Pop3Connect Then
                If moMailMan.Pop3Authenticate Then
                    mailcount = moMailMan.CheckMail()
                End If
            End If
        Else
            mailcount = moMailMan.CheckMail()
        End If

        Return mailcount
    End Function

    Public Overrides Sub Dispose()
        moMailMan.Dispose()
    End Sub

    Public Overrides Function LastError() As String
        ' Assigning to the function name sets the return value to the shared MailMan's last error
        ' text.
        LastError = moMailMan.LastErrorText
    End Function
End Class

''' <summary>
''' IMAP implementation against the Inbox folder. IDs are IMAP UIDs in string form, and the Debug
''' setting has no effect here.
''' </summary>
Public Class Pop3Imap
    Inherits Pop3

    Private oImap As Imap
    Private sucess As Integer

    Public Sub New()
        Dim glob As New Chilkat.Global
        Dim bSuccess As Boolean

        bSuccess = glob.UnlockBundle("YOUR_CHILKAT_UNLOCK_CODE")
        oImap = New Imap()
    End Sub

    Public Sub New(ByVal sPopServer As String, ByVal sPopUserID As String, ByVal sPopPassword As String, Optional sOAuthAccessToken As String = "")
        msPopServer = sPopServer
        msPopUserID = sPopUserID
        msPopPassword = sPopPassword
        If sOAuthAccessToken.Length > 0 Then
            msOAuthAccessToken = sOAuthAccessToken
            msPopPassword = ""
        End If

        Dim glob As New Chilkat.Global
        Dim bSuccess As Boolean
        bSuccess = glob.UnlockBundle("YOUR_CHILKAT_UNLOCK_CODE")
        oImap = New Imap()
    End Sub

    Public Overrides Sub ReadMail()
        ' A port of zero or less falls back to 995.
        If mlPopPort > 0 Then
            oImap.Port = mlPopPort
        Else
            oImap.Port = 995
        End If

        oImap.Ssl = mbPopUseSSL

        oImap.Connect(msPopServer)
        ' This chooses XOAUTH2 when a token is present, regardless of the UseOauth flag. The token
        ' is passed in the password position of Login.
        If msOAuthAccessToken.Length > 0 Then
            oImap.AuthMethod = "XOAUTH2"
            oImap.Login(msPopUserID, msOAuthAccessToken)
        Else
            oImap.Login(msPopUserID, msPopPassword)
        End If

        oImap.SelectMailbox("Inbox")
        Dim oMessageSet As Chilkat.MessageSet
        ' Searches with UIDs enabled, so the set holds UIDs, and FetchBundle downloads every
        ' message without deleting any.
        oMessageSet = oImap.Search("ALL", True)
        bundle = oImap.FetchBundle(oMessageSet)
    End Sub

    Public Overrides Function GetMailIDs() As StringArray
        Dim ColOf_Uids As StringArray
        ColOf_Uids = New StringArray()
        If mlPopPort > 0 Then
            oImap.Port = mlPopPort
        Else
            oImap.Port = 995
        End If

        oImap.Ssl = mbPopUseSSL

        oImap.Connect(msPopServer)
        If msOAuthAccessToken.Length > 0 Then
            oImap.AuthMethod = "XOAUTH2"
            oImap.Login(msPopUserID, msOAuthAccessToken)
        Else
            oImap.Login(msPopUserID, msPopPassword)
        End If
        oImap.SelectMailbox("Inbox")
        Dim oMessageSet As Chilkat.MessageSet

        ' When no UID set comes back, the method returns Nothing and bundle keeps its previous
        ' value.
        oMessageSet = oImap.GetAllUids
        If IsNothing(oMessageSet) Then
            Return Nothing
        End If
        bundle = oImap.FetchBundle(oMessageSet)

        ' The loop runs from 0 to Count - 1, so an empty mailbox gives Count - 1 = -1, the loop
        ' never runs, and an empty array is returned.
        Dim count As Integer = oMessageSet.Count - 1
        For i As Integer = 0 To count
            ColOf_Uids.Append(CStr(oMessageSet.GetId(i)))
        Next

        ' ColOf_Uids is never Nothing here, so the result is Nothing only when FetchBundle
        ' returned Nothing.
        If Not IsNothing(ColOf_Uids) And Not IsNothing(bundle) Then
            Return ColOf_Uids
        Else
            Return Nothing
        End If
    End Function

    Public Overrides Function FetchByID(ByVal ID As String) As Email
        ' The ID is converted to Long and treated as a UID. For example, "1042" fetches UID 1042,
        ' while a non-numeric ID makes CType throw InvalidCastException. The method needs a
        ' connection with Inbox selected from an earlier call.
        Return oImap.FetchSingle(CType(ID, Long), True)
    End Function

    Public Overrides Function DeleteByID(ByVal ID As String) As Boolean
        ' Marks the message Deleted by UID, then Expunge removes it. The returned value reflects
        ' only Expunge.
        oImap.SetFlag(CType(ID, Long), True, "Deleted", 1)
        Return oImap.Expunge()
    End Function

    Public Overrides Function CanConnect() As Boolean
        Dim success As Boolean
        ' Recreates the Imap object if it is missing, so this check can run on its own.
        If oImap Is Nothing Then
            oImap = New Imap()
            Dim glob As New Chilkat.Global
            success = glob.UnlockBundle("YOUR_CHILKAT_UNLOCK_CODE")
        End If

        If mlPopPort > 0 Then
            oImap.Port = mlPopPort
        Else
            oImap.Port = 995
        End If

        oImap.Ssl = mbPopUseSSL

        ' Only the connection is tested; no login is attempted.
        If oImap.Connect(msPopServer) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Success requires a connection, a login, Inbox selected and a non-null UID set. Count &gt;= 0
    ''' holds for any non-null set, so an empty mailbox still passes.
    ''' </summary>
    Public Overrides Function CanLogin() As Boolean
        If oImap Is Nothing Then
            Dim glob As New Chilkat.Global
            Dim bSuccess As Boolean
            bSuccess = glob.UnlockBundle("YOUR_CHILKAT_UNLOCK_CODE")
            oImap = New Imap()
        End If

        If mlPopPort > 0 Then
            oImap.Port = mlPopPort
        Else
            oImap.Port = 995
        End If

        oImap.Ssl = mbPopUseSSL
        If oImap.Connect(msPopServer) Then
            If msOAuthAccessToken.Length > 0 Then
                oImap.AuthMethod = "XOAUTH2"
                If oImap.Login(msPopUserID, msOAuthAccessToken) Then

                    Try
                        oImap.SelectMailbox("Inbox")
                        Dim messageSet = oImap.GetAllUids()
                        If Not IsNothing(messageSet) Then
                            If messageSet.Count >= 0 Then
                                Return True
                            End If
                        End If
                    Catch ex As Exception
                        ' Combines the exception message with the library error text after
                        ' removing the literal SContosoIMAPMAIL from that text.
                        ErrorString = ex.Message & " | " & oImap.LastErrorText.Replace("SContosoIMAPMAIL", "")
                        Return False
                    End Try
                End If
            Else
                If oImap.Login(msPopUserID, msPopPassword) Then
                    Try
                        oImap.SelectMailbox("Inbox")
                        Dim messageSet = oImap.GetAllUids()
                        If Not IsNothing(messageSet) Then
                            If messageSet.Count >= 0 Then
                                Return True
                            End If
                        End If
                    Catch ex As Exception
                        ErrorString = ex.Message & " | " & oImap.LastErrorText.Replace("SContosoIMAPMAIL", "")
                        Return False
                    End Try

                End If
            End If
        End If
        ' Reached when Connect or Login fails, or when the UID set is Nothing.
        ErrorString = oImap.LastErrorText.Replace("SContosoIMAPMAIL", "")
        Return False
    End Function

    Public Overrides Function GetMessageCount() As Long
        If mlPopPort > 0 Then
            oImap.Port = mlPopPort
        Else
            oImap.Port = 995
        End If

        oImap.Ssl = mbPopUseSSL
        oImap.Connect(msPopServer)
        If msOAuthAccessToken.Length > 0 Then
            oImap.AuthMethod = "XOAUTH2"
            oImap.Login(msPopUserID, msOAuthAccessToken)
        Else
            oImap.Login(msPopUserID, msPopPassword)
        End If
        oImap.SelectMailbox("Inbox")
        Dim oMessageSet As Chilkat.MessageSet
        ' The count is the number of UIDs in Inbox, or 0 when no set comes back.
        oMessageSet = oImap.GetAllUids
        If IsNothing(oMessageSet) Then
            Return 0
        End If
        Return oMessageSet.Count
    End Function

    Public Overrides Sub Dispose()
        oImap.Dispose()
    End Sub

    Public Overrides Function LastError() As String
        Return oImap.LastErrorText
    End Function

    ''' <summary>
    ''' IMAP has no separate session step here, so both session calls return False without doing
    ''' anything.
    ''' </summary>
    Public Overrides Function BeginSession() As Boolean
        Return False
    End Function

    Public Overrides Function EndSession() As Boolean
        Return False
    End Function
End Class
