' Checks a user ID and password against a directory server. When UseAD is set it goes through
' System.DirectoryServices; otherwise it uses the IPWorks SSL Ldaps component. Both paths run the
' same three steps: bind with the administrator credentials, search under the root DN for the
' user's entry, then bind again as that entry with the supplied password. Authenticate keeps the
' found entry (mResult, or the component's attributes) so the default GetAttribute property can
' read its fields afterwards. On the component path the user's DN arrives through the
' OnSearchResult handler, not as a return value, and every failure on either path appends text to
' one shared error string.
Imports Microsoft.VisualBasic
Imports System.DirectoryServices

Public Class LDAPS
    ''' <summary>
    ''' Declared WithEvents so the OnSearchResult and OnError handlers below are attached. It is
    ''' created only when UseAD is false and stays Nothing in AD mode.
    ''' </summary>
    Protected WithEvents moLDAP As nsoftware.IPWorksSSL.Ldaps
    Private mAttributes As nsoftware.IPWorksSSL.LDAPAttributeList
    ''' <summary>
    ''' Set by the AD branch of Authenticate. GetAttribute reads from it in AD mode.
    ''' </summary>
    Private mResult As System.DirectoryServices.SearchResult

    Private msServerName As String
    Private miServerPort As Integer = 389
    Private msRootDN As String
    Private miTimeout As Integer = 10
    Private msAdminUserID As String
    Private msAdminPassword As String
    ''' <summary>
    ''' Only ever appended to, never cleared, so messages from repeated Authenticate calls on one
    ''' instance run together.
    ''' </summary>
    Private msErrorString As String = ""
    ''' <summary>
    ''' Written by moLDAP_OnSearchResult while a Search runs. It is cleared before the searches so
    ''' its length shows whether any search found an entry.
    ''' </summary>
    Private msUserDN As String = ""
    Private mbUseAD As Boolean
    Private msSearchAttr As String = ""
    Private miSearchScope As Short
    Private u As Utilities = New Utilities()

    Public Sub New(ByVal ServerName As String, ByVal RootDN As String, ByVal Timeout As Integer, ByVal ServerPort As Integer, ByVal AdminUserID As String, ByVal AdminPassword As String, ByVal UseAD As Boolean, ByVal SearchAttr As String, ByVal SSLMode As String, ByVal Version As Integer, ByVal SearchScope As Short)
        msServerName = ServerName
        ' A port or timeout of zero or less keeps the defaults of 389 and 10.
        If ServerPort > 0 Then miServerPort = ServerPort
        msRootDN = RootDN
        If Timeout > 0 Then miTimeout = Timeout
        msAdminUserID = AdminUserID
        ' The stored admin password is the value returned by u.Decrypt, not the raw argument.
        msAdminPassword = u.Decrypt(AdminPassword, True, False)
        mbUseAD = UseAD
        msSearchAttr = SearchAttr
        miSearchScope = SearchScope
        If Not mbUseAD Then
            Try
                moLDAP = New nsoftware.IPWorksSSL.Ldaps
                moLDAP.RuntimeLicense = "YOUR_IPWORKS_RUNTIME_LICENSE"
                moLDAP.LDAPVersion = Version

                ' An SSLMode string other than these four leaves the component's own default start
                ' mode in place.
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
                ' If construction fails, moLDAP may be Nothing, and a later component-mode
                ' Authenticate ends in its Catch with ServerError.
                msErrorString &= "Unable to create LDAP object"
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Escapes LDAP filter metacharacters as a backslash plus two hex digits. Backslash is replaced
    ''' first so the backslashes added by later replacements are not escaped again. For example,
    ''' a*(b) becomes a\2a\28b\29, and Nothing becomes an empty string.
    ''' </summary>
    Private Shared Function EscapeFilterValue(ByVal value As String) As String
        If value Is Nothing Then Return ""
        Return value.Replace("\", "\5c").Replace("*", "\2a").Replace("(", "\28").Replace(")", "\29").Replace(Chr(0), "\00")
    End Function

    Public Function Authenticate(ByVal UserID As String, ByVal Password As String) As AuthenticateResult
        If mbUseAD Then
            Dim obj As Object
            Dim ADAdminUser As String = ""
            Dim ADRootDN As String = ""
            Dim oPath As String = "LDAP://" & msServerName
            If miServerPort <> 389 Then oPath = oPath & ":" & miServerPort
            Dim oAdminPath As String = oPath
            ' An admin ID containing "/" is split into a user name and a separate bind container.
            ' For example, svc/OU=Admins binds as svc at .../OU=Admins, while the user search
            ' still starts at msRootDN.
            If msAdminUserID.IndexOf("/") >= 0 Then
                Dim aParts As String() = msAdminUserID.Split("/")
                If aParts.Length > 0 Then
                    ADAdminUser = aParts(0)
                    ADRootDN = aParts(1)
                End If
            Else
                ADAdminUser = msAdminUserID
                ADRootDN = msRootDN
            End If
            oAdminPath = oAdminPath & "/" & ADRootDN
            oPath = oPath & "/" & msRootDN
            Dim Entry As New DirectoryEntry(oAdminPath)
            With Entry
                .Username = ADAdminUser
                .Password = msAdminPassword
            End With
            Dim Searcher As DirectorySearcher = Nothing
            Try
                ' Reading NativeObject forces the bind with the admin credentials. A rejected bind
                ' throws into the outer Catch and is reported as InvalidAdminCredentials.
                obj = Entry.NativeObject
                ' The entry is re-pointed at the search root only after the admin bind has
                ' succeeded.
                Entry.Path = oPath
                Searcher = New DirectorySearcher(Entry)
                ' When SearchAttr is set, only that attribute is tried here. Without it, cn is
                ' tried first and then uid.
                If msSearchAttr.Length > 0 Then
                    With Searcher
                        .Filter = (msSearchAttr & "=" & EscapeFilterValue(UserID))
                        mResult = .FindOne()
                    End With
                Else
                    With Searcher
                        .Filter = "cn=" & EscapeFilterValue(UserID)
                        mResult = .FindOne()
                        If IsNothing(mResult) Then
                            .Filter = "uid=" & EscapeFilterValue(UserID)
                            mResult = .FindOne()
                        End If
                    End With
                End If
                If IsNothing(mResult) Then
                    Return AuthenticateResult.LDAPUserNotFound
                Else
                    ' A second entry at the found user's path, opened with the user's own
                    ' credentials. A successful NativeObject read means the password was accepted.
                    Dim UserEntry As New DirectoryEntry(mResult.Path)
                    With UserEntry
                        .Username = UserID
                        .Password = Password
                    End With
                    Try
                        obj = UserEntry.NativeObject
                        Return AuthenticateResult.Validated
                    Catch e As Exception
                        msErrorString &= "Invalid login information"
                        u.logDebug("Invalid login information - 009 Invalid Password")
                        Return AuthenticateResult.InvalidPassword
                    Finally
                        UserEntry.Dispose()
                    End Try
                End If

            Catch Exception As Exception
                ' Any exception from the admin bind or from the search itself lands here, so both
                ' are reported as an admin credential failure.
                msErrorString &= "Administrator Login not valid for LDAP server."
                Return AuthenticateResult.InvalidAdminCredentials
            Finally
                ' This Finally runs on every return path above, including the early returns from
                ' the nested Try.
                If Searcher IsNot Nothing Then Searcher.Dispose()
                Entry.Dispose()
            End Try
        Else
            Try
                With moLDAP
                    .ServerName = msServerName
                    .ServerPort = miServerPort
                    .SearchScope = miSearchScope
                    .DN = msAdminUserID
                    .Password = msAdminPassword
                    .Timeout = miTimeout

                    ' Binds as the admin DN. A ResultCode of 0 is the only value treated as
                    ' success.
                    .Bind()
                    If .ResultCode = 0 Then
                        ' DN now serves as the search base. msUserDN is emptied so only results
                        ' from these searches count.
                        .DN = msRootDN
                        msUserDN = ""
                        ' Unlike the AD branch, this falls back to cn and then uid when the
                        ' SearchAttr search finds nothing.
                        If msSearchAttr.Length > 0 Then
                            .Search(msSearchAttr & "=" & EscapeFilterValue(UserID))
                        End If
                        If msUserDN.Length = 0 Then
                            .Search("cn=" & EscapeFilterValue(UserID))
                            If msUserDN.Length = 0 Then
                                .Search("uid=" & EscapeFilterValue(UserID))
                            End If
                        End If

                        If msUserDN.Length > 0 Then
                            .DN = msUserDN
                            .Password = Password
                            .Bind()

                            ' A null or empty password always yields InvalidPassword, even if the
                            ' bind reports ResultCode 0.
                            If .ResultCode = 0 AndAlso Not String.IsNullOrEmpty(Password) Then
                                ' The user's attributes are captured before Unbind.
                                mAttributes = .Attributes

                                .Unbind()
                                Return AuthenticateResult.Validated
                            Else
                                msErrorString &= "Invalid login information"
                                u.logDebug("Invalid login information - 010 Invalid Password")
                                .Unbind()
                                Return AuthenticateResult.InvalidPassword
                            End If
                        Else
                            .Unbind()
                            Return AuthenticateResult.LDAPUserNotFound
                        End If
                    Else
                        msErrorString &= "Administrator Login not valid for LDAP server."
                        .Unbind()
                        Return AuthenticateResult.InvalidAdminCredentials
                    End If
                End With
            Catch ex As Exception
                ' Exceptions from the component, including a Nothing moLDAP, are reported as
                ' ServerError with the exception message appended.
                msErrorString &= "Invalid LDAP Server information<br>" & ex.Message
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
    ''' Default property, so an instance indexed by an attribute name returns its value. In AD mode
    ''' it needs a prior Authenticate that found the user, because mResult is otherwise Nothing. It
    ''' returns the first value, or an empty string when the attribute has no values.
    ''' </summary>
    Default Public ReadOnly Property GetAttribute(ByVal attribute As String) As String
        Get
            If mbUseAD Then
                Dim v As ResultPropertyValueCollection = mResult.Properties(attribute)
                If v.Count > 0 Then
                    Return v(0)
                Else
                    Return ""
                End If
            Else
                Return moLDAP.Attr(attribute)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Raised for each entry a Search returns. Each call overwrites msUserDN, so with several
    ''' matches the last reported DN is the one used for the user bind.
    ''' </summary>
    Private Sub moLDAP_OnSearchResult(ByVal sender As System.Object, ByVal e As nsoftware.IPWorksSSL.LdapsSearchResultEventArgs) Handles moLDAP.OnSearchResult
        msUserDN = e.DN
    End Sub

    ''' <summary>
    ''' Component errors go into the same accumulated string that Authenticate writes to.
    ''' </summary>
    Private Sub moLDAP_OnError(ByVal sender As System.Object, ByVal e As nsoftware.IPWorksSSL.LdapsErrorEventArgs) Handles moLDAP.OnError
        msErrorString &= e.Description
    End Sub

    ''' <summary>
    ''' Validated is the only positive value. Every failure outcome is zero or negative.
    ''' </summary>
    Public Enum AuthenticateResult
        Validated = 1
        InvalidPassword = 0
        LDAPUserNotFound = -1
        InvalidAdminCredentials = -2
        ServerError = -3
    End Enum
End Class
