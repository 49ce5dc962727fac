' Checks a user ID and password against a directory server in one of two ways, chosen by the UseAD
' flag given to the constructor. In AD mode it uses System.DirectoryServices to bind with the
' admin account, search for the user, and then bind a new entry as that user. Otherwise it uses an
' IPWorks Ldap component: it binds as admin and runs searches whose OnSearchResult event stores
' the matched DN in msUserDN, then rebinds with that DN and the password. Every failure message is
' appended to msErrorString, which the shown code never resets, and ErrorString exposes it.
Imports System
Imports System.DirectoryServices
Imports System.Environment
Imports System.IO
Imports nsoftware.IPWorks

Public Class LDAP

    ''' <summary>
    ''' Negative values mean the password was never checked, 0 means it was rejected, and 1 means it
    ''' was accepted.
    ''' </summary>
    Enum AuthenticateResult
        ServerError = -3          ' Server error.  Typically incorrect connection info.  Check ErrorString.
        InvalidAdminCredentials = -2    ' The ServerUserID can not log in to the LDAP server
        LDAPUserNotFound = -1           ' The UserID passed in does not match any user on the LDAP server.
        InvalidPassword = 0             ' Invalid user password
        Validated = 1                  ' Success
    End Enum

    Protected WithEvents moLDAP As nsoftware.IPWorks.Ldap

    Private msServerName As String
    ''' <summary>
    ''' This default stays when the constructor gets a port of zero or less; in AD mode the port is
    ''' left out of the path when it equals 389.
    ''' </summary>
    Private miServerPort As Integer = 389
    Private msRootDN As String
    Private miTimeout As Integer = 10
    Private msAdminUserID As String
    Private msAdminPassword As String
    Private msErrorString As String = ""
    ''' <summary>
    ''' Only the OnSearchResult handler sets this field, and Authenticate clears it before searching
    ''' so that a DN from an earlier call is not reused.
    ''' </summary>
    Private msUserDN As String = ""
    Private mbUseAD As Boolean
    Private msSearchAttr As String = ""
    Private miSearchScope As Short

    ''' <summary>
    ''' Version and the license apply only in non-AD mode; in AD mode moLDAP stays Nothing.
    ''' </summary>
    Public Sub New(ServerName As String, RootDN As String, Timeout As Integer, ServerPort As Integer, AdminUserID As String, AdminPassword As String, UseAD As Boolean, SearchAttr As String, Version As Integer, SearchScope As Short)
      msServerName = ServerName
      If ServerPort > 0 Then
        miServerPort = ServerPort
      End If
      msRootDN = RootDN
      If Timeout > 0 Then
        miTimeout = Timeout
      End If
      msAdminUserID = AdminUserID
      Dim moUtils As New DORLEMEXSupport.Support.Utilities
      ' The admin password arrives encrypted and is kept decrypted for later binds.
      msAdminPassword = moUtils.Decrypt(AdminPassword, True, False)
      mbUseAD = UseAD
      msSearchAttr = SearchAttr
      miSearchScope = SearchScope

      If Not mbUseAD Then
        ' create an instance of the LDAP class
        Try
          moLDAP = New nsoftware.IPWorks.Ldap()
          moLDAP.RuntimeLicense = "YOUR_IPWORKS_RUNTIME_LICENSE"
          moLDAP.LDAPVersion = Version
        Catch ex As Exception
          ' If creation fails, moLDAP stays Nothing, so the later With moLDAP block throws and
          ' Authenticate returns ServerError.
          msErrorString &= "Unable to create LDAP object"
        End Try
      End If

    End Sub

    Public Function Authenticate(UserID As String, Password As String) As AuthenticateResult

      ' Every branch inside this block returns, so the component path below runs only in non-AD
      ' mode.
      If mbUseAD Then
        Dim sConnName As String
        Dim sPathName As String
        Dim sUser As String
        Dim sRootDN As String

        sConnName = "LDAP://" & msServerName
        If miServerPort <> 389 Then
          sConnName &= ":" & miServerPort
        End If
        sPathName = sConnName
        Dim de As DirectoryEntry
        Dim deRoot As Object

        ' An admin ID such as "admin/dc=corp,dc=local" gives bind user "admin" and a connection
        ' root of "dc=corp,dc=local"; anything after a second slash is dropped.
        If msAdminUserID.IndexOf("/") >= 0 Then
          Dim sStrings() As String
          sStrings = msAdminUserID.Split("/"c)

          If sStrings.Length > 0 Then
            sUser = sStrings(0)
            sRootDN = sStrings(1)
          End If
        Else
          sUser = msAdminUserID
          sRootDN = msRootDN
        End If

        sConnName &= "/" & sRootDN
        ' Searching always starts under msRootDN, even when the admin ID carried its own root.
        sPathName &= "/" & msRootDN

        de = New System.DirectoryServices.DirectoryEntry(sConnName)
        With de
          .Username = sUser
          .Password = msAdminPassword
        End With

        Dim ds As System.DirectoryServices.DirectorySearcher = Nothing
        Try
          ' Reading NativeObject forces the admin bind, so bad admin credentials throw into the
          ' outer Catch.
          deRoot = de.NativeObject
          de.Path = sPathName

          ' look the user up in the directory
          ds = New System.DirectoryServices.DirectorySearcher(de)
          Dim sr As System.DirectoryServices.SearchResult
          If msSearchAttr.Length > 0 Then
            With ds
              ' With attribute "mail" and user "a*b", the filter becomes "mail=a\2ab".
              .Filter = msSearchAttr & "=" & EscapeFilterValue(UserID)
              sr = .FindOne
            End With
          Else
            With ds
              .Filter = "cn=" & EscapeFilterValue(UserID)
              sr = .FindOne
              If IsNothing(sr) Then
                .Filter = "uid=" & EscapeFilterValue(UserID)
                sr = .FindOne
              End If
            End With
          End If

          If IsNothing(sr) Then
            ' user does not exist
            Return AuthenticateResult.LDAPUserNotFound
          End If
          ' an empty password would be accepted as an unauthenticated bind
          If String.IsNullOrEmpty(Password) Then
            msErrorString &= "Invalid login information."
            Return AuthenticateResult.InvalidPassword
          End If
          Dim deUser As DirectoryEntry = New DirectoryEntry(sr.Path)
          With deUser
            .Username = UserID
            .Password = Password
          End With
          Try
            ' Reading NativeObject again binds with the user's own credentials; a rejected
            ' password throws and becomes InvalidPassword.
            deRoot = deUser.NativeObject
            Return AuthenticateResult.Validated
          Catch eu As Exception
            msErrorString &= "Invalid login information."
            Return AuthenticateResult.InvalidPassword
          Finally
            deUser.Dispose()
          End Try
        Catch ex As Exception
          ' Any failure during the admin bind or the search, including an unreachable server, is
          ' reported here as bad admin credentials.
          msErrorString &= "Administrator Login not valid for LDAP server."
          Return AuthenticateResult.InvalidAdminCredentials
        Finally
          If ds IsNot Nothing Then
            ds.Dispose()
          End If
          de.Dispose()
        End Try

      End If

      ' set connection parameters
      Try

        With moLDAP
          .ServerName = msServerName
          .ServerPort = miServerPort
          .SearchScope = miSearchScope
          .DN = msAdminUserID
          .Password = msAdminPassword
          .Timeout = miTimeout

          .Bind()   ' bind returns an error code, not necessarily an exception
          ' A nonzero ResultCode means the admin bind failed; Unbind runs before returning.
          If .ResultCode <> 0 Then
            msErrorString &= "Administrator Login not valid for LDAP server."
            .Unbind()
            Return AuthenticateResult.InvalidAdminCredentials
          Else

            ' The search base becomes the root DN for the user lookups below.
            .DN = msRootDN
            msUserDN = ""
            If msSearchAttr.Length > 0 Then
              .Search(msSearchAttr & "=" & EscapeFilterValue(UserID))
            End If
            ' The searches stop at the first hit, trying the configured attribute first, then cn,
            ' then uid.
            If msUserDN.Length = 0 Then
              .Search("cn=" & EscapeFilterValue(UserID))
              If msUserDN.Length = 0 Then
                .Search("uid=" & EscapeFilterValue(UserID))
              End If
            End If

            ' rebind with the found DN and password to authenticate password
            If msUserDN.Length > 0 Then
              ' an empty password would be accepted as an unauthenticated bind
              If String.IsNullOrEmpty(Password) Then
                msErrorString &= "Invalid login information."
                .Unbind()
                Return AuthenticateResult.InvalidPassword
              End If
              ' Binding as the found DN with the user's password is what actually checks the
              ' password.
              .DN = msUserDN
              .Password = Password
              .Bind()

              If .ResultCode = 0 Then
                .Unbind()
                Return AuthenticateResult.Validated
              Else
                ' if password is bad, just say so and exit
                msErrorString &= "Invalid login information."
                .Unbind()
                Return AuthenticateResult.InvalidPassword
              End If
            Else
              ' cant find user
              .Unbind()
              Return AuthenticateResult.LDAPUserNotFound
            End If

          End If
        End With

      Catch ex As Exception

        ' This also catches a missing moLDAP; the exception text follows a line-break tag.
        msErrorString &= "Invalid LDAP Server information<br>" & ex.Message

        If moLDAP IsNot Nothing Then
          moLDAP.Unbind()
        End If
        Return AuthenticateResult.ServerError
      End Try

    End Function

    ''' <summary>
    ''' Each character is escaped in a single pass, so the backslashes added here are never escaped
    ''' again. For example, "a(b)*" becomes "a\28b\29\2a", and Nothing becomes "".
    ''' </summary>
    Private Shared Function EscapeFilterValue(Value As String) As String
      If Value Is Nothing Then
        Return ""
      End If
      Dim sb As New System.Text.StringBuilder
      For Each c As Char In Value
        Select Case c
          Case "\"c
            sb.Append("\5c")
          Case "*"c
            sb.Append("\2a")
          Case "("c
            sb.Append("\28")
          Case ")"c
            sb.Append("\29")
          Case ChrW(0)
            sb.Append("\00")
          Case Else
            sb.Append(c)
        End Select
      Next
      Return sb.ToString()
    End Function

    Public ReadOnly Property ErrorString As String
      Get
        ' Returns every message gathered across all calls to this instance.
        ErrorString = msErrorString
      End Get
    End Property

    Private Sub moLDAP_OnSearchResult(sender As Object, e As LdapSearchResultEventArgs) Handles moLDAP.OnSearchResult

      ' If a search returns several entries, each one overwrites the last, so the final entry's DN
      ' is the one used.
      msUserDN = e.DN

    End Sub

    Private Sub moLDAP_OnError(sender As Object, e As LdapErrorEventArgs) Handles moLDAP.OnError

      ' Error descriptions from the component join the messages that Authenticate appends itself.
      msErrorString &= e.Description

    End Sub


  End Class
