' Every method here handles one remote request and starts by calling initRequest, returning early
' if it fails. It then reads request values from parms and runs stored procedures or SQL through
' the shared helper d. Most methods build their reply with addTable and setResponse;
' mergeCompanies instead returns the response produced by the company update. mergeCompanies, the
' largest method, groups duplicate company rows, merges each source company into a destination,
' records the merge, and saves the destination. The others list users, load personal settings with
' registration limits and menus, read or mark system messages, and store the user's opening page.
Option Strict Off
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports GALTEVIO.Framework
Imports System.Web.HttpContext
Imports WJAPP.Framework

Namespace WJAPP.Modules.Common
    Partial Public Class Common
        Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region "Public Instance Methods"
        ''' <summary>
        ''' Each comma-separated value in HeaderKeys names a group, and MergeDS holds rows carrying
        ''' RowKey, CompanyKey and RowOrder. For each group, the first row in MergeDS order with
        ''' that RowKey becomes the merge-to company, and every later matching row is a source. For
        ''' example, HeaderKeys "7" with rows (7, 100) and (7, 200) merges company 200 into 100.
        ''' Validation errors and stored-procedure errors from all groups are collected in
        ''' errorsList and attached to the final response.
        ''' </summary>
        Private Function mergeCompanies(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return response
            If Not hasRight("mergeCompanies") Then Return setResponseAccessDenied()
            Dim headerKeys() As String
            Dim mergeToKey As Integer, mergeFromKey As Integer
            Dim data As ASObject = Nothing, newData As ASObject = Nothing, destinationData As ASObject = Nothing, companyRow As ASObject = Nothing
            ' companyObject is typed As Object, so getCompany, mergeCompany and updateData are
            ' late-bound calls that rely on Option Strict Off.
            Dim companyObject As Object = New WJAPP.Modules.CM.Company, mergeCompName As String = String.Empty, wasBillable As Boolean = False, mergedNames As New Hashtable
            ' One request object is reused for every company lookup and update, so each use calls
            ' clearParams first to drop the previous call's parameters.
            Dim rq As New RemoteObjectRequest(companyKey, userKey), pageData As Array = parms("MergeDS")
            Dim row As ASObject = Nothing, errorsList As New ArrayList(), newKeys As Integer = -1, removingRow As Boolean = False

            headerKeys = parms("HeaderKeys").ToString.Split(",")
            For h As Integer = 0 To headerKeys.Length - 1
                Dim delimitedMerge As String = headerKeys(h), mergeKeys As New ArrayList
                For i As Integer = 0 To pageData.Length - 1
                    If pageData(i)("RowKey") <> delimitedMerge Then Continue For

                    ' newKeys holds the group currently being processed and starts at -1, so the
                    ' first matching row of each group takes this branch and loads the
                    ' destination.
                    If newKeys <> CDbl(delimitedMerge) Then
                        mergeToKey = pageData(i)("CompanyKey")
                        newKeys = CInt(delimitedMerge)
                        rq.clearParams()
                        rq("parameters")("companyKey") = mergeToKey
                        rq("parameters")("pullAll") = True
                        newData = CType(companyObject.getCompany(rq), ASObject)
                        ' The skip_cf_validation flag is added to the destination record, which is
                        ' the record later saved by updateData for this group.
                        newData("data")("company").Add("skip_cf_validation", 1)
                        destinationData = CType(newData("data")("company"), ASObject)
                        mergeCompName = OverrideBlank(destinationData("CompanyName"))
                        ' This captures whether the destination is a billable client, which the
                        ' source check below uses to block certain merges.
                        wasBillable = OverrideNull(destinationData("BillableClient"), 0) = 1
                        'ERROR - COMPANY TO MERGE INTO NOT FOUND
                        If OverrideNull(destinationData("CompanyKey"), 0) = 0 Then
                            pageData(i)("Status") = "ERROR"
                            row = New ASObject
                            row.Add("message", "This Merge To Company could not be found. Please refresh your list using the 'Find Duplicates' button")
                            row.Add("RowKey", delimitedMerge)
                            row.Add("RowOrder", 0)
                            errorsList.Add(row)
                            removingRow = True
                            Exit For
                        End If
                    Else
                        mergeFromKey = pageData(i)("CompanyKey")
                        rq.clearParams()
                        rq("parameters")("companyKey") = mergeFromKey
                        rq("parameters")("pullAll") = True
                        data = CType(companyObject.getCompany(rq), ASObject)
                        companyRow = CType(data("data")("company"), ASObject)

                        'ERROR - COMPANY TO REMOVE NOT FOUND
                        If OverrideNull(companyRow("CompanyKey"), 0) = 0 Then
                            pageData(i)("Status") = "ERROR"
                            row = New ASObject
                            row.Add("message", "This Company could not be found. Please refresh your list using the Find Duplicates button")
                            row.Add("RowKey", 0)
                            row.Add("RowOrder", pageData(i)("RowOrder"))
                            errorsList.Add(row)
                            'ERROR - COMPANY TO MERGE IS A BIILABLE CLIENT BUT MERGED INTO IS NOT
                        ElseIf OverrideNull(companyRow("BillableClient"), 0) = 1 AndAlso Not wasBillable AndAlso clientIsInUse(mergeFromKey) Then
                            pageData(i)("Status") = "ERROR"
                            row = New ASObject
                            row.Add("message", "Company " & OverrideBlank(companyRow("CompanyName")) & " is a billable client with active projects, invoices or receipts and cannot be merged into " & mergeCompName & " because that company is not a billable client")
                            row.Add("RowKey", 0)
                            row.Add("RowOrder", pageData(i)("RowOrder"))
                            errorsList.Add(row)
                        Else
                            ' Key and RowOrder are packed as "key|order" so the database phase can
                            ' split them again. The source's name is kept so the merge log can
                            ' record it after the source is gone.
                            mergeKeys.Add(mergeFromKey & "|" & pageData(i)("RowOrder"))
                            mergedNames(mergeFromKey) = OverrideBlank(companyRow("CompanyName"))
                            ' destinationData is passed in here and is the same object saved after
                            ' the group, so any change mergeCompany makes to it is persisted by
                            ' that save.
                            companyObject.mergeCompany(companyRow, destinationData)
                        End If
                    End If
                Next

                ' The flag is reset before continuing so the next group is processed normally.
                If removingRow Then
                    removingRow = False
                    Continue For
                End If

                ' Each accepted source is merged in the database with sptCompanyMerge. A
                ' ReturnValue of 1 counts as success; any other value becomes an error row for
                ' that source's RowOrder.
                For i As Integer = 0 To mergeKeys.Count - 1
                    Dim row2 As Object = mergeKeys(i).Split("|")
                    With d
                        .Parameters.Clear()
                        .AddParameter("@OldCompanyKey", CInt(row2(0)))
                        .AddParameter("@NewCompanyKey", mergeToKey)
                        .AddParameter("@MergedBy", userKey)
                        .ExecNonQuery("sptCompanyMerge")
                    End With

                    With d
                        If .ReturnValue <> 1 Then
                            data = New ASObject
                            data.Add("RowKey", 0)
                            data.Add("RowOrder", CInt(row2(1)))
                            Select Case .ReturnValue
                                Case -100
                                    data.Add("message", "Could Not select this Companies data")
                                Case -101
                                    data.Add("message", "Could Not select the Merge To Companies data")
                                Case -102
                                    data.Add("message", "Could Not delete this Company")
                                Case -103
                                    data.Add("message", "Error encountered inserting into the log")
                                Case -104
                                    data.Add("message", "The Owner Company Keys between this Company and the Merge To Company do Not match")
                                Case -110
                                    data.Add("message", "Can Not merge Companies with same GL Budget Account Entries")
                                Case Else
                                    data.Add("message", "An unknown error occurred attempting to merge Companies")
                            End Select
                            errorsList.Add(data)
                        Else
                            ' Logging happens only on success and uses the name captured before
                            ' the merge, keyed by the source company key.
                            logMergeDelete("Company", CInt(row2(0)), mergedNames(CInt(row2(0))).ToString(), mergeToKey, mergeCompName)
                        End If
                    End With
                Next

                ' The destination is saved even if some of its sources failed, with updateGLAccess
                ' 0 and RemovingDupes 1.
                rq.clearParams()
                rq("parameters")("companyData") = destinationData
                rq("parameters")("updateGLAccess") = 0
                rq("parameters")("RemovingDupes") = 1
                ' response is replaced on every group, so the method returns the response from the
                ' last group that was saved.
                response = CType(companyObject.updateData(rq), ASObject)
                ' Update errors are folded into a single row whose message joins each error
                ' message with "<br>". They are then removed from response so they appear only
                ' once, inside errorsList.
                If response.ContainsKey("errors") Then
                    Dim rows As ArrayList = response("errors"), i As Integer, errorMsg As String = "This Company had an error after any Merging Companies were Processed.  They may also contain errors.<br>"
                    row = New ASObject
                    For i = 0 To rows.Count - 1
                        errorMsg += rows(i)("message") + " <br>"
                    Next
                    row.Add("message", errorMsg)
                    row.Add("RowKey", delimitedMerge)
                    row.Add("RowOrder", delimitedMerge)
                    errorsList.Add(row)
                    response.Remove("errors")
                End If
            Next
            If errorsList.Count > 0 Then
                response.Add("errors", errorsList)
            End If
            Return response
        End Function
        ''' <summary>
        ''' Lists the users of type 1 in the current company and adds them as an unnamed table.
        ''' </summary>
        Public Function getEmails(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return response
            With d
                .RemoveParameters()
                .AddParameter("@CompanyKey", companyKey)
                .AddParameter("@Type", 1)
                addTable(.ExecuteDataTable("sptUserGetListByType"))
            End With
            Return setResponse()
        End Function
        ''' <summary>
        ''' A missing SearchTerm is sent as a blank; matching users are returned under "UserData".
        ''' </summary>
        Public Function getAllEmails(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return response
            With d
                .RemoveParameters()
                .AddParameter("@CompanyKey", companyKey)
                .AddParameter("@SearchTerm", OverrideBlank(parms("SearchTerm")))
                addTable(.ExecuteDataTable("sptUserGetAllBySearchTerm"), "UserData")
            End With
            Return setResponse()
        End Function
        ''' <summary>
        ''' First-time setup (packages, WebDAV and notification settings) runs only when
        ''' loaded("loaded") is false. The user record, flags, registration limits, menu, RTN
        ''' preferences and pairing data are added on every call.
        ''' </summary>
        Public Function loadMySettings(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, True) Then Return response

            Dim m As DataRow
            If Not loaded("loaded") Then
                packageSetup(data, "", "adminActivateMyLabs,changeUserColors,viewAPITokens", "", "mySettings")
                '' WebDAV initialisation
                WebDAVUtils.initWebdav(companyKey, userKey, data)
                Framework.Desktop.loadNotificationSettings(New GALTEVIO.Framework.Rights(userKey, True), data("init")("session"))
            End If
            Dim useLDAP As Boolean = True
            ' LDAP is reported as enabled only when the LDAPServer setting is non-blank.
            If OverrideBlank(GetAppSetting("LDAPServer")).Length = 0 Then
                useLDAP = False
            End If
            data.Add("useLDAP", useLDAP)
            ' isBrain is added only when AdminSite is "1"; otherwise the key is absent, not False.
            If GetAppSetting("AdminSite") = "1" Then
                data.Add("isBrain", True)
            End If
            data.Add("user", getASObjectFromDataRow(GetUserRow(userKey)))
            ' The avatar is looked for as avatarUser<userKey>.jpg in the logos folder.
            data.Add("hasAvatar", System.IO.File.Exists(EndsWith(LogosFolder(), "\") & "avatarUser" & userKey & ".jpg"))
            Dim TZUtil As New GALTEVIO.Framework.TimeZoneUtil
            ' When the user has no TimeZoneIndex, index 35 is used for the description, and a
            ' missing DefaultReminderTime becomes 0 for the label.
            data("user")("TimeZoneDescription") = TZUtil.TimeZoneName(CInt(OverrideNull(data("user")("TimeZoneIndex"), 35)))
            data("user")("ReminderLabel") = Framework.CommonObjects.Calendar.reminderLabel(OverrideBlank(data("user")("DefaultReminderTime"), 0))
            data("user")("appVersion") = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString()
            ' If the assembly file's write time cannot be read, the error is ignored and
            ' compileTime stays unset.
            Try
                data("user")("compileTime") = System.IO.File.GetLastWriteTime(System.Reflection.Assembly.GetExecutingAssembly().Location)
            Catch ex As Exception
            End Try

            ' Registration limits are read only outside the DEVELOPMENT install and only when a
            ' RegistrationKey is configured.
            If GetAppSetting("InstallLocation").ToUpper <> "DEVELOPMENT" AndAlso _
                GetAppSetting("RegistrationKey").Length > 0 Then
                Try
                    Dim encrypt As New GALTEVIO.Framework.Encryptor
                    ' Inside this Try, parms is a local array that hides the class member parms.
                    ' The member is used again at the menu call below.
                    Dim regKey As String = encrypt.Decrypt(GetAppSetting("RegistrationKey"), "REGISTRATION_KEY_SECRET_PLACEHOLDER", True)
                    ' The decrypted key is pipe-delimited: field 0 is the machine name, 1 the user
                    ' limit, 2 the company limit, 3 an admin-site flag and 4 an expiry date. For
                    ' example, "HOST|10|3|1" sets MachineName HOST, CheckAdminSite True,
                    ' MaxCompany 3 and MaxUser 10, with no StopDate. A two-field key sets
                    ' MaxCompany to 1.
                    Dim parms() As String = regKey.Split("|")
                    data("user")("MachineName") = parms(0)
                    If parms.Length >= 4 Then
                        If CInt(parms(3)) = 1 Then
                            data("user")("CheckAdminSite") = True
                        End If
                    End If

                    ' This makes CheckAdminSite always present, defaulting to False when field 3
                    ' is missing or not 1.
                    data("user")("CheckAdminSite") = OverrideBlank(data("user")("CheckAdminSite"), False)

                    ' StopDate is set only for five-field keys whose last field parses as a date.
                    If parms.Length = 5 Then
                        Dim expire As String = parms(4)
                        If expire.Length > 0 AndAlso IsDate(expire) Then
                            data("user")("StopDate") = CType(expire, DateTime)
                        End If
                    End If
                    If parms.Length = 2 Then ' old style key
                        data("user")("MaxCompany") = 1
                    Else
                        data("user")("MaxCompany") = parms(2) ' allow anything
                    End If

                    If CInt(parms(1)) > -1 Then
                        ' RegistrationKey parms(1) not equal -1 means it was not a no user limit key and OK to set user
                        data("user")("MaxUser") = OverrideBlank(parms(1), 0)
                    End If

                Catch ex As Exception
                End Try
            End If

            With d
                .RemoveParameters()
                .AddParameter("@UserKey", userKey)
                .AddParameter("@AllItems", 1)
                .AddParameter("@IncludeFolders", 0)
                .AddParameter("@RestrictDefault", 1)
                ' When the request gives no version, 1 is sent.
                .AddParameter("@Version", OverrideBlank(parms("version"), 1))
                addTable(.ExecuteDataTable("sptAppMenuGet"), "menu")
            End With

            With d
                .RemoveParameters()
                .AddParameter("@CompanyKey", companyKey)
                addTable(.ExecuteDataTable("sptPreferenceRTNGet"), "rtn")
            End With
            ' The auth token is built from the user and company keys with the value 5.
            data("user")("AuthToken") = getEncryptedAuthToken(userKey, companyKey, 5)
            ' The pairing row is fetched once and used both to decide eligibility and to supply
            ' the existing token, which is added only when a token may be generated.
            m = getAppPairingRow()
            data("user")("CanGenerateAppPairingToken") = canGenerateAppPairingToken(m)
            If CBool(data("user")("CanGenerateAppPairingToken")) Then
                addAppPairingData(data("user"), OverrideBlank(m("AppPairingToken")))
            End If
            Return setResponse()
        End Function
        ''' <summary>
        ''' A missing or zero "key" returns the user's read messages; any other value returns open
        ''' messages with CountOnly 0. Both are returned under "messages". The key is converted to
        ''' Int16.
        ''' </summary>
        Public Function loadReadSystemMessages(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return response
            Dim v As Int16 = OverrideBlank(parms("key"), 0)
            If v = 0 Then
                With d
                    .RemoveParameters()
                    .AddParameter("@UserKey", userKey)
                    addTable(.ExecuteDataTable("sptSystemMessageGetReadDORLEMEX"), "messages")
                End With
            Else
                With d
                    .RemoveParameters()
                    .AddParameter("@UserKey", userKey)
                    .AddParameter("@CountOnly", 0)
                    addTable(.ExecuteDataTable("sptSystemMessageGetOpenDORLEMEX"), "messages")
                End With
            End If

            Return setResponse()
        End Function
        Public Function markReadSystemMessages(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return setResponse()

            ' A missing key becomes 0 and is still sent to the procedure.
            Dim systemMessageKey As Long = OverrideBlank(parms("systemMessageKey"), 0)

            With d
                .RemoveParameters()
                .AddParameter("@SystemMessageKey", systemMessageKey)
                .AddParameter("@UserKey", userKey)
                .ExecNonQuery("sptSystemMessageMarkReadForUser")
            End With

            ' The key is echoed back so the caller can tell which message was marked.
            data("systemMessageKey") = systemMessageKey

            Return setResponse()
        End Function
        ''' <summary>
        ''' The SQL text is parameterized. The update applies only to the current user's row.
        ''' </summary>
        Public Function updateOpeningPage(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return response
            Dim sql As String = "Update tUser Set DefaultActionID = @DefaultActionID Where UserKey = @UserKey"
            With d
                .RemoveParameters()
                ' When defaultActionID is null, the page falls back to "today.creative".
                .AddParameter("@DefaultActionID", OverrideNull(parms("defaultActionID"), "today.creative"))
                .AddParameter("@UserKey", userKey)
                .ExecNonQuery(CommandType.Text, sql, True)
            End With
            Return setResponse()
        End Function

#End Region

    End Class
End Namespace
