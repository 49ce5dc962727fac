''' <summary>
''' Checks a user ID and password against a directory server, either through
''' System.DirectoryServices when UseAD is set or through the IPWorks Ldap component otherwise. Both
''' paths bind with the admin credentials and then look up the user, by the configured search
''' attribute or by cn and then uid. They then bind as that user with the supplied password and
''' return an AuthenticateResult. Messages pile up in msErrorString for ErrorString. After a
''' successful Authenticate, the default GetAttribute property reads values from the entry that was
''' found. The component path learns the user DN only through its OnSearchResult event during
''' Search.
''' </summary>
Public Class LDAP
    Protected WithEvents moLDAP As nsoftware.IPWorks.Ldap
    Private mAttributes As nsoftware.IPWorks.LDAPAttributeList
    Private mResult As System.DirectoryServices.SearchResult
    Private msServerName As String
    ''' <summary>
    ''' The port stays 389 and the timeout stays 10 when the constructor receives zero or a negative
    ''' value.
    ''' </summary>
    Private miServerPort As Integer = 389
    Private msRootDN As String
    Private miTimeout As Integer = 10
    Private msAdminUserID As String
    Private msAdminPassword As String
    Private msErrorString As String = ""
    Private msUserDN As String = ""
    Private mbUseAD As Boolean
    Private msSearchAttr As String = ""
    Private miSearchScope As Short

    Private u As New Utilities

    Public Sub New(ByVal ServerName As String, _
                      ByVal RootDN As String, _
                      ByVal Timeout As Integer, _
                      ByVal ServerPort As Integer, _
                      ByVal AdminUserID As String, _
                      ByVal AdminPassword As String, _
                      ByVal UseAD As Boolean, _
                      ByVal SearchAttr As String, _
                      ByVal Version As Integer, _
                      ByVal SearchScope As Short _
                      )

        msServerName = ServerName
        If ServerPort > 0 Then
            miServerPort = ServerPort
        End If
        msRootDN = RootDN
        If Timeout > 0 Then
            miTimeout = Timeout
        End If

        msAdminUserID = AdminUserID
        ' The admin password is decrypted once here and used for every later bind.
        msAdminPassword = u.Decrypt(AdminPassword, True, False)
        mbUseAD = UseAD
        msSearchAttr = SearchAttr
        miSearchScope = SearchScope

        ' The component is created only for the non-AD path, so in AD mode moLDAP stays Nothing
        ' and its event handlers never fire.
        If Not (mbUseAD) Then
            Try
                moLDAP = New nsoftware.IPWorks.Ldap
                moLDAP.RuntimeLicense = "YOUR_IPWORKS_RUNTIME_LICENSE"
                moLDAP.LDAPVersion = Version
            Catch ex As Exception
                ' A creation failure is only recorded. A later Authenticate then fails on the
                ' Nothing object inside its Try and returns ServerError.
                msErrorString &= "Unable to create LDAP object"
            End Try
        End If

    End Sub

    Enum AuthenticateResult
        ServerError = -3
        InvalidAdminCredentials = -2
        LDAPUserNotFound = -1
        InvalidPassword = 0
        Validated = 1
    End Enum

    ''' <summary>
    '''   Now we will do the authentication
    '''   DN must have the CN of the user (user ID) and also should have the base containers (rootDN)
    ''' </summary>
    ''' <param name="UserID"></param>
    ''' <param name="Password"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Authenticate(ByVal UserID As String, ByVal Password As String) As AuthenticateResult
        If mbUseAD Then

            Dim nativeObj As Object
            Dim adminUser As String = ""
            Dim rootDN As String = ""
            ' ldapPath and adsPath add the port only when it differs from 389.
            Dim ldapPath As String = "LDAP://" & msServerName
            If Not (miServerPort = 389) Then ldapPath &= ":" & miServerPort
            Dim adsPath As String = ldapPath

            ' An admin ID such as "admin/ou=staff" is split into user "admin" and container
            ' "ou=staff", and that container is used for the admin bind path instead of the root
            ' DN.
            If msAdminUserID.IndexOf("/") >= 0 Then
                Dim parts() As String = msAdminUserID.Split("/")
                If parts.Length > 0 Then
                    adminUser = parts(0)
                    rootDN = parts(1)
                End If
            Else
                adminUser = msAdminUserID
                rootDN = msRootDN
            End If
            ldapPath &= "/" & rootDN
            ' ldapPath points at the admin's container for the bind check, while adsPath points at
            ' the configured root DN where the search runs.
            adsPath &= "/" & msRootDN

            Dim entry As New DirectoryServices.DirectoryEntry(ldapPath)
            With entry
                .Username = adminUser
                .Password = msAdminPassword
            End With
            Dim search As DirectoryServices.DirectorySearcher = Nothing
            Try
                ' Reading NativeObject forces the admin bind. Any exception in this outer Try,
                ' including one from the search, is reported as InvalidAdminCredentials.
                nativeObj = entry.NativeObject
                ' The path is switched only after the bind has succeeded, so the search starts
                ' from the root DN.
                entry.Path = adsPath
                search = New DirectoryServices.DirectorySearcher(entry)

                If msSearchAttr.Length > 0 Then
                    With search
                        ' The user ID is escaped so its characters can't change the structure of
                        ' the filter.
                        .Filter = msSearchAttr & "=" & EscapeFilterValue(UserID)
                        mResult = .FindOne
                    End With
                Else
                    With search
                        ' The cn and then uid fallback applies only when no search attribute is
                        ' configured; a configured attribute gets a single attempt here.
                        .Filter = "cn=" & EscapeFilterValue(UserID)
                        mResult = .FindOne
                        If IsNothing(mResult) Then
                            .Filter = "uid=" & EscapeFilterValue(UserID)
                            mResult = .FindOne
                        End If
                    End With
                End If

                If IsNothing(mResult) Then
                    Return AuthenticateResult.LDAPUserNotFound
                Else
                    ' The found entry's path is opened with the user's own credentials, and
                    ' reading NativeObject performs that bind. An exception there means
                    ' InvalidPassword.
                    Dim user As New DirectoryServices.DirectoryEntry(mResult.Path)
                    With user
                        .Username = UserID
                        .Password = Password
                    End With
                    Try
                        nativeObj = user.NativeObject
                        ' The Finally still disposes the user entry before this value is returned.
                        Return AuthenticateResult.Validated

                    Catch ex As Exception

                        msErrorString += "Invalid login information"
                        u.logDebug("Invalid login information - 007 Invalid Password")
                        Return AuthenticateResult.InvalidPassword
                    Finally
                        user.Dispose()
                    End Try
                End If

            Catch ex As Exception
                Dim s As String = ex.StackTrace
                msErrorString += "Administrator Login not valid for LDAP server."
                Return AuthenticateResult.InvalidAdminCredentials
            Finally
                If search IsNot Nothing Then search.Dispose()
                entry.Dispose()
            End Try

        Else
            Try
                'Bind as Manager to get the user attributes
                With moLDAP
                    .ServerName = msServerName
                    .ServerPort = miServerPort
                    .SearchScope = miSearchScope
                    .DN = msAdminUserID
                    .Password = msAdminPassword
                    .Timeout = miTimeout
                    .Bind()
                    ' A ResultCode of 0 means the admin bind succeeded; any other code ends with
                    ' InvalidAdminCredentials.
                    If .ResultCode = 0 Then
                        ' Our moLDAP Manager Bind was successful, now find the User DN
                        .DN = msRootDN
                        ' Cleared so a DN from an earlier call can't count. The OnSearchResult
                        ' handler fills it while each Search runs.
                        msUserDN = ""
                        'If we are using the AD power pack Find attribute is replaced by searchattr
                        If msSearchAttr.Length > 0 Then
                            .Search(msSearchAttr & "=" & EscapeFilterValue(UserID))
                        End If
                        ' Unlike the AD path, the cn and uid searches also run when the configured
                        ' attribute found no entry.
                        If msUserDN.Length = 0 Then
                            .Search("cn=" & EscapeFilterValue(UserID))
                            If msUserDN.Length = 0 Then
                                .Search("uid=" & EscapeFilterValue(UserID))
                            End If
                        End If
                        If msUserDN.Length > 0 Then
                            ' Our User DN was found, new retrieve the user attributes and Bind
                            .DN = msUserDN
                            .Password = Password
                            .Bind()
                            ' An empty password is rejected even when the server reports the bind
                            ' as successful.
                            If .ResultCode = 0 AndAlso Not String.IsNullOrEmpty(Password) Then
                                ' The attributes are kept before Unbind, and GetAttribute later
                                ' reads them through moLDAP.Attr.
                                mAttributes = .Attributes
                                .Unbind()
                                Return AuthenticateResult.Validated
                            Else
                                msErrorString += "Invalid login information"
                                u.logDebug("Invalid login information - 008 Invalid Password")
                                .Unbind()

                                Return AuthenticateResult.InvalidPassword
                            End If
                        Else
                            .Unbind()
                            Return AuthenticateResult.LDAPUserNotFound
                        End If
                    Else
                        msErrorString += "Administrator Login not valid for LDAP server."
                        Return AuthenticateResult.InvalidAdminCredentials
                    End If

                End With
            Catch ex As Exception
                msErrorString += "Invalid LDAP Server information<br>" & ex.Message
                ' Unbind is skipped when the component was never created, so this Catch can still
                ' return ServerError.
                If moLDAP IsNot Nothing Then moLDAP.Unbind()
                Return AuthenticateResult.ServerError
            End Try


        End If
    End Function

    Public ReadOnly Property ErrorString() As String
        Get
            Return msErrorString
        End Get
    End Property

    ''' <summary>
    ''' Replaces the filter's special characters, backslash, asterisk, parentheses and NUL, with a
    ''' backslash and hex code, so "a*b" becomes "a\2ab". Each character is handled once, so added
    ''' backslashes are never escaped again, and Nothing yields "".
    ''' </summary>
    Private Shared Function EscapeFilterValue(ByVal value As String) As String
        If value Is Nothing Then Return ""
        Dim sb As New System.Text.StringBuilder()
        For Each c As Char In value
            Select Case c
                Case "\"c : sb.Append("\5c")
                Case "*"c : sb.Append("\2a")
                Case "("c : sb.Append("\28")
                Case ")"c : sb.Append("\29")
                Case ChrW(0) : sb.Append("\00")
                Case Else : sb.Append(c)
            End Select
        Next
        Return sb.ToString()
    End Function

    Default Public ReadOnly Property GetAttribute(ByVal attribute As String) As String
        Get
            If mbUseAD Then
                ' In AD mode only the first value of the property is returned, and "" is returned
                ' when the property has no values.
                Dim attributeValue As DirectoryServices.ResultPropertyValueCollection = mResult.Properties(attribute)
                If attributeValue.Count > 0 Then
                    Return CType(attributeValue.Item(0), String)
                Else
                    Return ""
                End If
            Else
                Return moLDAP.Attr(attribute)
            End If
        End Get
    End Property


    Private Sub moLDAP_OnSearchResult(ByVal sender As Object, ByVal e As nsoftware.IPWorks.LdapSearchResultEventArgs) Handles moLDAP.OnSearchResult
        ' Each result overwrites the field, so when several entries match, the last one reported
        ' is the DN that gets bound.
        msUserDN = e.DN

    End Sub

    Private Sub moLDAP_OnError(ByVal sender As Object, ByVal e As nsoftware.IPWorks.LdapErrorEventArgs) Handles moLDAP.OnError
        ' Component errors are appended to the same text that ErrorString returns.
        msErrorString += e.Description

    End Sub
End Class
