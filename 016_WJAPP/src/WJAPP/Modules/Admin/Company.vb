' Serves the company administration requests of a remote client, exchanging ASObject maps: license
' and activation details, security groups and their rights, password and session settings, and
' WebDav file-system rights per security group. Each public handler follows the same order:
' initRequest parses the request and exits early on failure, most handlers then check an admin
' right, and then they run stored procedures. Results are placed into data or response, and
' setResponse builds the reply. Several handlers chain calls, such as creating a group and then
' copying its WebDav group, or reading the old rights before saving new ones so the change can be
' logged.
Imports System.IO
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports Google.Api.Ads.Dfa.Lib


Namespace WJAPP.Modules.Admin
Partial Public Class Company
    Inherits RemoteObjectHandler

    Private s As New GALTEVIO.Framework.DBSession
    Private msDFAUserID As String
    Private msDFAPassword As String

    Dim mDFAUser As New Google.Api.Ads.Dfa.Lib.DfaUser

    Public Function loadActivations(ByVal request As ASObject) As ASObject

        'Parse the Request
        If Not initRequest(request) Then Return response

        'Check Access
        If Not hasRight("adminsetup_acctinfo") Then Return setResponseAccessDenied()

        ' sptActivationHistoryGet must return at least two result sets, which are published by
        ' position: the first as CurrentUsers and the second as ActivationHistory.
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        Dim ds As DataSet = d.ExecuteDataset("sptActivationHistoryGet")
        addTable(ds.Tables(0), "CurrentUsers")
        addTable(ds.Tables(1), "ActivationHistory")
        Dim enc As New GALTEVIO.Framework.Encryptor
        ' The registration key setting is decrypted with a fixed passphrase, and the plain text is
        ' a pipe-separated list. Field 1 holds the user limit and field 4 holds a stop date.
        Dim regkeydec As String = enc.Decrypt(GetAppSetting("RegistrationKey"), "REGISTRATION_KEY_PASSPHRASE")
        Dim regKey() As String = regkeydec.Split("|"c)
        ' At least five fields are needed for indexes 1 and 4 to exist. For example, "a|25|b|c|d"
        ' splits into five parts, so the check passes; with four parts the server entry is left
        ' out of the reply entirely.
        If regKey.Length > 4 Then
            data("server") = New ASObject
            ' Both values depend on field 1 being a positive number. If field 1 is "0" or blank,
            ' data("server") is sent as an empty object.
            If OverrideBlank(regKey(1), 0) > 0 Then
                If OverrideBlank(regKey(4)).Length > 0 Then
                    ' The text is converted to Date implicitly. A field that can't be parsed
                    ' throws here, and nothing in this method catches it.
                    Dim dt_stopworking As Date = regKey(4)
                    data("server")("StopWorking") = FormatISODate(dt_stopworking)
                End If

                If OverrideBlank(regKey(1), 0) > 0 Then
                    data("server")("MaxUsers") = regKey(1)
                End If
            End If
        End If

        Return setResponse()

    End Function

    Public Function loadSecurity(ByVal request As ASObject) As ASObject

        'Parse the Request
        If Not initRequest(request) Then Return response

        'Check Access
        If Not hasRight("adminsetup_security") Then Return setResponseAccessDenied()

        ' Adds the package settings named in the comma-separated list to data before the security
        ' tables are added.
        packageSetup(data, , , "Customizations,UseGLCompany")

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        ' The procedure's result sets are mapped strictly by position to thirteen client table
        ' names. Adding or reordering a result set in sptSecurityGroupGetAllDetails shifts every
        ' name that follows it.
        Dim ds As DataSet = d.ExecuteDataset("sptSecurityGroupGetAllDetails")
        addTable(ds.Tables(0), "groups")
        addTable(ds.Tables(1), "users")
        addTable(ds.Tables(2), "assigneddatasets")
        addTable(ds.Tables(3), "rights")
        addTable(ds.Tables(4), "assignedrights")
        addTable(ds.Tables(5), "passwordsettings")
        addTable(ds.Tables(6), "projectrequests")
        addTable(ds.Tables(7), "assignedprojectrequests")
        addTable(ds.Tables(8), "trackingforms")
        addTable(ds.Tables(9), "assignedtrackingforms")
        addTable(ds.Tables(10), "webdavsecurity")
        addTable(ds.Tables(11), "widgets")
        addTable(ds.Tables(12), "assignedwidgets")

        Dim dsA As Array = loadViews()
        data.Add("datasets", dsA)
        ' useLDAP is true only when the LDAPServer app setting is non-blank.
        data.Add("useLDAP", (OverrideBlank(GetAppSetting("LDAPServer")).Length > 0))

        Return setResponse()

    End Function

    Public Function getSecurityGroupAssignments(ByVal request As ASObject) As ASObject

        'Parse the Request
        If Not initRequest(request) Then Return response

        'Check Access
        If Not hasRight("adminsetup_security") Then Return setResponseAccessDenied()

        ' Builds comma-separated text in memory and returns it to the client as the string
        ' fileData rather than writing a file.
        Dim xls As New System.Text.StringBuilder
        Dim delimiter As String = ","
        Dim quote As String = """"
        Dim escape As String = "'"
        Dim nl As String = System.Environment.NewLine

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", OverrideBlank(companyKey))
        Dim dt As DataTable = d.ExecuteDataTable("sptSecurityGroupGetRightsAssigned")

        xls.Append("Security Group Name" & delimiter)
        xls.Append("Group Heading" & delimiter)
        xls.Append("Right Name" & delimiter)
        xls.Append("People in the Group" & delimiter)
        xls.Append("Status" & delimiter)
        xls.Append(nl)

        ' Each row becomes one line with every value wrapped in double quotes, and the header line
        ' has the same five columns.
        For Each dr As DataRow In dt.Rows

            xls.Append(quote + dr("Security Group Name") + quote + delimiter)
            xls.Append(quote + dr("Group Heading") + quote + delimiter)
            ' Every Right Name cell starts with an apostrophe inside the quotes, so a right named
            ' Edit becomes "'Edit".
            xls.Append(quote + escape + dr("Right Name") + quote + delimiter)
            xls.Append(quote + dr("People in the Group") + quote + delimiter)
            ' Status is converted with ToString, unlike the other columns, so non-text values such
            ' as numbers are written as text.
            xls.Append(quote & dr("Status").ToString() & quote & delimiter)
            xls.Append(nl)

        Next

        data.Add("fileData", xls.ToString)
        Return setResponse()

    End Function

    Public Function updateSecurityGroup(ByVal request As ASObject) As ASObject

        'Parse the Request
        If Not initRequest(request) Then Return response

        'Check Access
        If Not hasRight("adminsetup_security") Then Return setResponseAccessDenied()

        'Get the Group
        Dim group As ASObject = parms("group")

        Dim SecurityGroupKey As Long = -1
        Dim CopySecurityGroupKey As Long = 0
        ' The key as the client sent it. A negative value marks a group that doesn't yet exist on
        ' the server, and that value is what drives the WebDav copy and the key map below.
        Dim webdavSecurityGroupKey As Long = OverrideBlank(group("SecurityGroupKey"), 0)

        Try

            'Update the Security Group
            d.RemoveParameters()
            ' The incoming key, including a negative one, is passed unchanged. The procedure's
            ' return value is the saved group's key, or a negative error code.
            d.AddParameter("@SecurityGroupKey", OverrideBlank(group("SecurityGroupKey"), 0))
            d.AddParameter("@GroupName", DBValue(group("GroupName")))
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@Active", OverrideBlank(group("Active"), 0))
            d.AddParameter("@ChangeLayout", DBValue(group("ChangeLayout")))
            d.AddParameter("@ChangeDesktop", DBValue(group("ChangeDesktop")))
            d.AddParameter("@ChangeWindow", DBValue(group("ChangeWindow")))
            d.AddParameter("@CopySecurityGroupKey", DBValue(group("CopySecurityGroupKey")))
            d.AddParameter("@SecurityLevel", OverrideBlank(group("SecurityLevel"), 1))
            d.ExecNonQuery("sptSecurityGroupUpdate")
            SecurityGroupKey = d.ReturnValue

            ' Only -1 produces an error, reported against the row. Other negative codes add no
            ' error, and the WebDav copy is still skipped.
            If SecurityGroupKey < 0 Then
                Select Case SecurityGroupKey
                    Case -1
                        appendError("-1", "row")
                End Select
            Else
                'Add Webdav Security Group
                If webdavSecurityGroupKey < 0 Then
                    d.RemoveParameters()
                    d.AddParameter("@CompanyKey", companyKey)
                    d.AddParameter("@UserKey", userKey)
                    d.AddParameter("@CopySecurityGroupKey", DBValue(group("CopySecurityGroupKey")))
                    d.AddParameter("@NewSecurityGroupKey", SecurityGroupKey)
                    d.ExecNonQuery("sptWebDavSecurityGroupCopy")
                    CopySecurityGroupKey = d.ReturnValue

                    If CopySecurityGroupKey < 0 Then
                        Select Case CopySecurityGroupKey
                            Case -1
                                appendError("The WebDav Security Group was not created because the Security Group does not exist")
                        End Select
                    End If
                End If

            End If

            data("SecurityGroupKey") = SecurityGroupKey

            Dim keyMap As New ArrayList
            ' Pairs the client's key, which may be a negative placeholder, with the key the server
            ' saved under the groups table. This lets the client replace its placeholder with the
            ' real key.
            keyMap.Add(createMapItem(OverrideBlank(group("SecurityGroupKey")), SecurityGroupKey, "groups"))
            response("keyMap") = keyMap.ToArray

        Catch ex As Exception
            ' Any exception becomes an error message in the reply instead of propagating, and data
            ' keeps whatever was set before the failure.
            appendError(ex.Message)
        End Try
        Return setResponse()

    End Function

    Public Function updatePasswordSettings(ByVal request As ASObject) As ASObject

        'Parse the Request
        If Not initRequest(request) Then Return response

        'Check Access
        If Not hasRight("adminsetup_security") Then Return setResponseAccessDenied()

        'Get the PasswordSettings
        Dim pwdSettings As ASObject = parms("passwordSettings")

        d.RemoveParameters()
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@CompanyKey", companyKey)
        ' Every setting defaults to 0 when missing or blank, so leaving a field out of the request
        ' saves it as 0 rather than keeping its old value.
        d.AddParameter("@PwdRequireNumbers", OverrideBlank(pwdSettings("PwdRequireNumbers"), 0))
        d.AddParameter("@PwdRequireLetters", OverrideBlank(pwdSettings("PwdRequireLetters"), 0))
        d.AddParameter("@PwdRequireSpecialChars", OverrideBlank(pwdSettings("PwdRequireSpecialChars"), 0))
        d.AddParameter("@PwdRequireCapital", OverrideBlank(pwdSettings("PwdRequireCapital"), 0))
        d.AddParameter("@PwdRequireLowerCase", OverrideBlank(pwdSettings("PwdRequireLowerCase"), 0))
        d.AddParameter("@PwdNotSimilarToUserID", OverrideBlank(pwdSettings("PwdNotSimilarToUserID"), 0))
        d.AddParameter("@PwdChangeOnFirstLogin", OverrideBlank(pwdSettings("PwdChangeOnFirstLogin"), 0))
        d.AddParameter("@PwdMinLength", OverrideBlank(pwdSettings("PwdMinLength"), 0))
        d.AddParameter("@PwdRememberLast", OverrideBlank(pwdSettings("PwdRememberLast"), 0))
        d.AddParameter("@PwdBadLoginLockout", OverrideBlank(pwdSettings("PwdBadLoginLockout"), 0))
        d.AddParameter("@PwdDaysBetweenChanges", OverrideBlank(pwdSettings("PwdDaysBetweenChanges"), 0))
        d.AddParameter("@RestrictToGLCompany", OverrideBlank(pwdSettings("RestrictToGLCompany"), 0))
        d.AddParameter("@ShowICTSetup", OverrideBlank(pwdSettings("ShowICTSetup"), 0))
        d.AddParameter("@CustomReportAssignedProjectOnly", OverrideBlank(pwdSettings("CustomReportAssignedProjectOnly"), 0))
        d.AddParameter("@IdleLogout", OverrideBlank(pwdSettings("IdleLogout"), 0))
        d.AddParameter("@ShowInactiveInCriteria", OverrideBlank(pwdSettings("ShowInactiveInCriteria"), 0))
        d.AddParameter("@AllowPasswordReset", OverrideBlank(pwdSettings("AllowPasswordReset"), 0))
        d.AddParameter("@ForcePlatinum", OverrideBlank(pwdSettings("ForcePlatinum"), 0))
        d.AddParameter("@TwoFactorAuth", OverrideBlank(pwdSettings("TwoFactorAuth"), 0))
        d.ExecNonQuery("sptPreferenceUpdateSecurity")

        ' A return value of 2 is the only case that triggers a broadcast. The saved idle logout
        ' value is read back so that other sessions of the company receive it.
        If d.ReturnValue = 2 Then
            'Notify other user sessions of updates

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            Dim idleLogout As Long = d.ExecScalar("sptPreferenceGetIdleLogout")
            Dim updateParms As New ASObject
            updateParms("idleLogout") = idleLogout

            realTimeNotification(companyKey, userKey, "idlelogoutUpdated", updateParms, 0)

        End If

        Return setResponse()

    End Function
    Public Function updateFileSystemRights(ByVal request As ASObject) As ASObject
        'Parse the request'
        If Not initRequest(request) Then Return response

        'Check Access
        If Not hasRight("adminsetup_security") Then Return setResponseAccessDenied()

        'Get the Passed Parameters'
        Dim webCredentials As ASObject = parms("webdavSecurity")
        Dim credentialChanges As ASObject = New ASObject

        Dim changeDesc As String = ""

        'Get Credentials Before Change'
        d.RemoveParameters()
        ' The key is passed here without OverrideBlank, unlike the update call below, which
        ' substitutes 0 for a blank key.
        d.AddParameter("@SecurityGroupKey", webCredentials("SecurityGroupKey"))
        ' The stored rights are read before sptWebDavSecurityUpdate runs. Reading them afterwards
        ' would match the new values, and no change would ever be logged.
        credentialChanges = getASObjectFromDataRow(d.ExecuteDataRow("sptWebDavSecurityGroupGet"))

        'Update Web Access Rights'
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        ' Project key 0 is used when the request names no project.
        d.AddParameter("@ProjectKey", OverrideBlank(webCredentials("ProjectKey"), 0)) 'Project Key Defaults to 0 if none'
        d.AddParameter("@Entity", "tSecurityGroup")
        d.AddParameter("@EntityKey", OverrideBlank(webCredentials("SecurityGroupKey"), 0))
        d.AddParameter("@Path", OverrideBlank(webCredentials("path"))) 'We should never send in a blank webAccess record to update'
        d.AddParameter("@AddFolder", OverrideBlank(webCredentials("AddFolder"), 0))
        d.AddParameter("@DeleteFolder", OverrideBlank(webCredentials("DeleteFolder"), 0))
        d.AddParameter("@RenameMoveFolder", OverrideBlank(webCredentials("RenameMoveFolder"), 0))
        d.AddParameter("@ViewFolder", OverrideBlank(webCredentials("ViewFolder"), 0))
        d.AddParameter("@ModifyFolderSecurity", OverrideBlank(webCredentials("ModifyFolderSecurity"), 0))
        d.AddParameter("@AddFile", OverrideBlank(webCredentials("AddFile"), 0))
        d.AddParameter("@UpdateFile", OverrideBlank(webCredentials("UpdateFile"), 0))
        d.AddParameter("@DeleteFile", OverrideBlank(webCredentials("DeleteFile"), 0))
        d.AddParameter("@RenameMoveFile", OverrideBlank(webCredentials("RenameMoveFile"), 0))
        d.ExecNonQuery("sptWebDavSecurityUpdate")

        'Log File Rights Such As Adding The Folder, Viewing The Folder, etc..'
        If OverrideBlank(credentialChanges("AddFolder"), 0) <> OverrideBlank(webCredentials("AddFolder"), 0) Then
            changeDesc += "Add Folder, "
        End If
        If OverrideBlank(credentialChanges("DeleteFolder"), 0) <> OverrideBlank(webCredentials("DeleteFolder"), 0) Then
            changeDesc += "Delete Folder, "
        End If
        If OverrideBlank(credentialChanges("RenameMoveFolder"), 0) <> OverrideBlank(webCredentials("RenameMoveFolder"), 0) Then
            changeDesc += "Rename / Move Folder, "
        End If
        If OverrideBlank(credentialChanges("ViewFolder"), 0) <> OverrideBlank(webCredentials("ViewFolder"), 0) Then
            changeDesc += "View Folder, "
        End If
        If OverrideBlank(credentialChanges("ModifyFolderSecurity"), 0) <> OverrideBlank(webCredentials("ModifyFolderSecurity"), 0) Then
            changeDesc += "Modify Folder Security, "
        End If
        If OverrideBlank(credentialChanges("AddFile"), 0) <> OverrideBlank(webCredentials("AddFile"), 0) Then
            changeDesc += "Add File, "
        End If
        If OverrideBlank(credentialChanges("UpdateFile"), 0) <> OverrideBlank(webCredentials("UpdateFile"), 0) Then
            changeDesc += "Update File, "
        End If
        If OverrideBlank(credentialChanges("DeleteFile"), 0) <> OverrideBlank(webCredentials("DeleteFile"), 0) Then
            changeDesc += "Delete File, "
        End If
        If OverrideBlank(credentialChanges("RenameMoveFile"), 0) <> OverrideBlank(webCredentials("RenameMoveFile"), 0) Then
            changeDesc += "Rename / Move File, "
        End If
        If changeDesc <> "" Then
            ' Removes the trailing ", ". For example, "Add Folder, View Folder, " is 25
            ' characters, and keeping the first 23 gives "Add Folder, View Folder". Nothing is
            ' logged when no flag changed.
            changeDesc = "Permissions updated: " & changeDesc.Substring(0, changeDesc.Length - 2)
            'Log Change'
            LogEvent(companyKey, userKey, "File System Rights", OverrideBlank(webCredentials("SecurityGroupKey"), 0), "File Rights Updated", 0, changeDesc, "Security Group: " & OverrideBlank(credentialChanges("GroupName"), "N/A"))
        End If

        Return setResponse()

    End Function

    ''' <summary>
    ''' Resets a security group's WebDav rights. A blank or missing key becomes 0.
    ''' </summary>
    Public Function clearFileSystemRights(ByVal request As ASObject) As ASObject
        'Parse the request'
        If Not initRequest(request, True, True) Then Return response

        'Get the passed parameters'
        Dim nSecurityGroupKey As Long = OverrideBlank(parms("SecurityGroupKey"), 0)

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        ' Project key -1 and an empty path are sent to the reset procedure, unlike the update,
        ' where the project defaults to 0.
        d.AddParameter("@ProjectKey", -1)
        d.AddParameter("@Path", "")
        d.AddParameter("@Entity", "tSecurityGroup")
        d.AddParameter("@EntityKey", nSecurityGroupKey)
        d.ExecNonQuery("sptWebDavSecurityResetToDefault")

        Return setResponse()

    End Function
    Public Function loadModule(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        ' The package setup is added only while loaded("loaded") is false. The handler returns
        ' response directly without calling setResponse.
        If Not loaded("loaded") Then
            packageSetup(data, , "adminsetup_templates", "UseBillingTitles")
        End If
        Return response
    End Function

    Public Function deleteSecurityGroup(ByVal request As ASObject) As ASObject

        'Parse the Request
        If Not initRequest(request) Then Return response

        'Check Access
        If Not hasRight("adminsetup_security") Then Return setResponseAccessDenied()

        'Get the passed parameters
        Dim securityGroupKey As Long = OverrideBlank(parms("SecurityGroupKey"), 0)

        'Get the group name
        d.RemoveParameters()
        d.AddParameter("@companyKey", companyKey)
        d.AddParameter("@key", securityGroupKey)
        ' The lookup is limited to the caller's company, so a key from another company matches no
        ' row and nothing is deleted.
        Dim groupRow As DataRow = d.ExecuteDataRow(CommandType.Text, "select * from tSecurityGroup (nolock) where CompanyKey = @companyKey and SecurityGroupKey = @key")
        If groupRow IsNot Nothing Then
            ' The name is read before the delete because sptWebDavSecurityGroupDelete needs it
            ' afterwards.
            Dim GroupName As String = OverrideNull(groupRow("GroupName"))

            d.RemoveParameters()
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@SecurityGroupKey", securityGroupKey)
            d.AddParameter("@SetActive", 1)
            d.ExecNonQuery("sptSecurityGroupDelete")
            ' A negative return stops the WebDav removal and reports a row error.
            If d.ReturnValue < 0 Then
                'Deactivation failed because the security group is in use'
                appendError("-1", "row", "")
            Else
                'Deactivation succeeded, so removing Webdav security group too'
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@UserKey", userKey)
                d.AddParameter("@GroupName", GroupName)
                d.AddParameter("@SecurityGroupKey", securityGroupKey)
                d.ExecNonQuery("sptWebDavSecurityGroupDelete")
                ' Only -1 from the WebDav delete is reported. Other negative codes pass silently.
                If d.ReturnValue < 0 Then
                    'Webdav Security Group was not deleted because the security group is in use'
                    Select Case d.ReturnValue
                        Case -1
                            appendError("The WebDav Security Group was not deleted because the Security Group exists")
                    End Select
                End If
            End If

        Else
            'The group was already deleted
        End If

        ' A group that was already gone produces an ordinary reply with no error.
        Return setResponse()

    End Function

End Class
End Namespace
