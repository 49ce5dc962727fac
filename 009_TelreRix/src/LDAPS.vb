Public Class LDAPS
    ''' <summary>
    ''' Only Validated is positive; every failure result is zero or below.
    ''' </summary>
    Public Enum AuthenticateResult As Integer
        ServerError = -3
        InvalidAdminCredentials = -2
        LDAPUserNotFound = -1
        InvalidPassword = 0
        Validated = 1
    End Enum

    Protected WithEvents moLDAP As nsoftware.IPWorksSSL.Ldaps
    Private msServerName As String
    Private miServerPort As Integer = 389
    Private msRootDN As String
    Private miTimeout As Integer = 10
    Private msAdminUserID As String
    Private msAdminPassword As String
    Private msErrorString As String = ""
    Private msUserDN As String = ""
#Region "Active Directory Support"
    'Active Directory related variables
    Private mbUseAD As Boolean
    Private msSearchAttr As String = ""
    Private miSearchScope As Int16
#End Region
    Public Sub New(ByVal ServerName As String, ByVal RootDN As String, ByVal Timeout As Integer, ByVal ServerPort As Integer _
                   , ByVal AdminUserID As String, ByVal AdminPassword As String, ByVal UseAD As Boolean _
                   , ByVal SearchAttr As String, ByVal SSLMode As String, ByVal Version As Integer, ByVal SearchScope As Int16)

        msServerName = ServerName
        ' A port of zero or less keeps the standard LDAP port 389, and a timeout of zero or less
        ' keeps 10.
        If ServerPort > 0 Then miServerPort = ServerPort
        msRootDN = RootDN
        If Timeout > 0 Then miTimeout = Timeout
        msAdminUserID = AdminUserID
        Dim oSupportUtility As New DORLEMEXSupport.Support.Utilities
        ' Only the decrypted admin password is kept, and both binding paths use it as it is.
        msAdminPassword = oSupportUtility.Decrypt(AdminPassword, True, False)
        mbUseAD = UseAD
        msSearchAttr = SearchAttr
        miSearchScope = SearchScope

        ' moLDAP is created only for the non-AD path. The AD path never touches it.
        If mbUseAD = False Then ' using NON-AD version then intialize the nsoftware LDAP object
            Try
                ' Create new LDAP object
                moLDAP = New nsoftware.IPWorksSSL.Ldaps
                moLDAP.RuntimeLicense = "YOUR_RUNTIME_LICENSE"
                moLDAP.LDAPVersion = Version
                ' An SSLMode other than these four strings leaves the component's own default
                ' start mode in place.
                Select Case SSLMode
                    Case "Automatic"
                        moLDAP.SSLStartMode = nsoftware.IPWorksSSL.LdapsSSLStartModes.sslAutomatic
                    Case "Explicit"
                        moLDAP.SSLStartMode = nsoftware.IPWorksSSL.LdapsSSLStartModes.sslExplicit
                    Case "Implicit"
                        moLDAP.SSLStartMode = nsoftware.IPWorksSSL.LdapsSSLStartModes.sslImplicit
                    Case "None"
                        moLDAP.SSLStartMode = nsoftware.IPWorksSSL.LdapsSSLStartModes.sslNone
                End Select
            Catch ex As Exception
                ' A failure here is only recorded in ErrorString and is not raised to the caller.
                msErrorString &= "Unable to create LDAP object"
            End Try

        End If
    End Sub
    Public Function Authenticate(ByVal UserID As String, ByVal Password As String) As AuthenticateResult
        ' Escaped once and used in every search filter. The bind at the end still uses the raw
        ' UserID.
        Dim sFilterUserID As String = EscapeLdapFilter(UserID)
        If mbUseAD = True Then 'use the AD version if the UseAD flag is true
            Dim Entry As Object

            Dim sServerWithRootOU As String = "LDAP://" & msServerName
            Dim sUserDomainOU As String = sServerWithRootOU
            ' The port is added only when it differs from 389, so the default setup gives a path
            ' with no port.
            If miServerPort <> 389 Then
                sServerWithRootOU &= ":" & miServerPort
                sUserDomainOU &= ":" & miServerPort
            End If
            Dim sAdminName As String
            Dim sRootOU As String
            Dim aiLengths() As String
            If msAdminUserID.IndexOf("/") >= 0 Then
                aiLengths = msAdminUserID.Split("/"c)
                If aiLengths.Length > 0 Then
                    sAdminName = aiLengths(0)
                    sRootOU = aiLengths(1)
                End If
            Else
                sAdminName = msAdminUserID
                sRootOU = msRootDN
            End If
            'Compile the endpoint paths for the Admin account
            sServerWithRootOU &= "/" & sRootOU
            sUserDomainOU &= "/" & msRootDN

            'Set the entry for the admin
            Using oDirAdmin As New System.DirectoryServices.DirectoryEntry(sServerWithRootOU)
            With oDirAdmin
                .Username = sAdminName
                .Password = msAdminPassword
            End With

            ' Any exception in this block, including one from the search, is reported as
            ' InvalidAdminCredentials.
            Try
                'attempt to build the OU for the Admin entry
                Entry = oDirAdmin.NativeObject()

                'Set the path to the Organizational Unit we are going to search for the user
                oDirAdmin.Path = sUserDomainOU
                Dim oResults As System.DirectoryServices.SearchResult
                Using oSearcher As New System.DirectoryServices.DirectorySearcher(oDirAdmin)
                'Set the filter used to find the user
                If msSearchAttr.Length > 0 Then 'Use the UserID to find the user if a search attribute has been defined
                    With oSearcher
                        .Filter = msSearchAttr & "=" & sFilterUserID
                        oResults = .FindOne()
                    End With
                Else
                    'Use CN or UID as the attribute to find the user with if search attribute has not been defined
                    With oSearcher
                        ' cn is tried first and uid only when cn finds nothing. FindOne takes the
                        ' first match if several entries share the name.
                        .Filter = "cn=" & sFilterUserID
                        oResults = .FindOne()
                        If IsNothing(oResults) = True Then
                            .Filter = "uid=" & sFilterUserID
                            oResults = .FindOne()
                        End If
                    End With
                End If
                End Using
                If IsNothing(oResults) = True Then
                    Return AuthenticateResult.LDAPUserNotFound
                Else
                    If String.IsNullOrEmpty(Password) Then 'an empty password would bind without authenticating
                        msErrorString &= "Invalid login information."
                        Return AuthenticateResult.InvalidPassword
                    End If
                    'Now attempt to verify the user credentials provided against the AD server
                    Using oDirUser As New System.DirectoryServices.DirectoryEntry(oResults.Path)
                    With oDirUser
                        ' Binds as the raw UserID against the found entry's path, not as its DN.
                        .Username = UserID
                        .Password = Password
                    End With
                    Try
                        ' Any failure of this bind, including a server fault, is reported as
                        ' InvalidPassword.
                        Entry = oDirUser.NativeObject()
                        Return AuthenticateResult.Validated
                    Catch ex As Exception
                        msErrorString &= "Invalid login information."
                        Return AuthenticateResult.InvalidPassword
                    End Try
                    End Using
                End If
            Catch ex As Exception
                msErrorString &= "Administrator Login not valid for LDAP server."
                Return AuthenticateResult.InvalidAdminCredentials
            End Try
            End Using
        Else 'Use the NON-AD version
            Try

                With moLDAP
                    'Connect to LDAP as Admin
                    .ServerName = msServerName
                    .ServerPort = miServerPort
                    .SearchScope = miSearchScope ' converted to LdapsSearchScopes
                    .DN = msAdminUserID
                    .Password = msAdminPassword
                    .Timeout = miTimeout
                    .Bind()
                    ' ResultCode 0 is LDAP success.
                    If .ResultCode = 0 Then 'If we are bound proceed with search for user DN
                        'Search for user 
                        .DN = msRootDN
                        msUserDN = ""
                        If msSearchAttr.Length > 0 Then 'Use the UserID to find the user if a search attribute has been defined
                            .Search(msSearchAttr & "=" & sFilterUserID)
                        End If
                        ' Search does not return the DN. It reaches msUserDN through
                        ' OnSearchResult, so an empty value means no entry was reported.
                        If msUserDN.Length = 0 Then 'Attempt to find DN with CN as identifier if UserID did not work
                            .Search("cn=" & sFilterUserID)
                            If msUserDN.Length = 0 Then 'Attempt to find DN with UID as identifier if CN did not work
                                .Search("uid=" & sFilterUserID)
                            End If
                        End If
                        If msUserDN.Length > 0 Then 'Valid DN found
                            If String.IsNullOrEmpty(Password) Then 'an empty password would bind without authenticating
                                msErrorString &= "Invalid login information."
                                .Unbind() 'unbind or search won't work
                                Return AuthenticateResult.InvalidPassword
                            End If
                            .DN = msUserDN
                            .Password = Password
                            ' A failed bind also passes its description through OnError into
                            ' ErrorString.
                            .Bind() 'Bind to LDAP server with user as login, errors received by error handler
                            If .ResultCode = 0 Then 'login and bind successful 
                                .Unbind() 'unbind as its no longer needed
                                Return AuthenticateResult.Validated
                            Else 'bind not successful
                                msErrorString &= "Invalid login information."
                                'Now unbind
                                .Unbind() 'unbind or search won't work
                                Return AuthenticateResult.InvalidPassword
                            End If
                        Else 'No DN found
                            .Unbind() 'unbind or search won't work
                            Return AuthenticateResult.LDAPUserNotFound
                        End If
                    Else
                        msErrorString &= "Administrator Login not valid for LDAP server."
                        .Unbind() 'unbind or search won't work
                        Return AuthenticateResult.InvalidAdminCredentials
                    End If
                End With
            Catch ex As Exception
                ' The HTML break separates this text from earlier messages in the shared
                ' ErrorString.
                msErrorString &= "Invalid LDAP Server information<br>" & ex.Message
                If moLDAP IsNot Nothing Then moLDAP.Unbind() 'unbind or search won't work
                Return AuthenticateResult.ServerError
            End Try
        End If
    End Function
    'Escapes the characters that have a special meaning in an LDAP search filter
    Private Shared Function EscapeLdapFilter(ByVal Value As String) As String
        ' Nothing comes back as Nothing, and joining it to a filter such as "cn=" adds nothing
        ' after the equals sign.
        If Value Is Nothing Then Return Value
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
    ''' <summary>
    ''' Messages are appended and never replaced, so this holds every failure text since
    ''' construction.
    ''' </summary>
    Public ReadOnly Property ErrorString As String
        Get
            Return msErrorString
        End Get
    End Property
    Private Sub moLDAP_OnSearchResult(ByVal sender As Object, ByVal e As nsoftware.IPWorksSSL.LdapsSearchResultEventArgs) Handles moLDAP.OnSearchResult
        ' When several entries match, the last one reported wins.
        msUserDN = e.DN
    End Sub

    Private Sub moLDAP_OnError(ByVal sender As Object, ByVal e As nsoftware.IPWorksSSL.LdapsErrorEventArgs) Handles moLDAP.OnError
        msErrorString &= e.Description
    End Sub
End Class
