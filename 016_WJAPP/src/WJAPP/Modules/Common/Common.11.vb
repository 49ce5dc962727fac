' Serves remote client requests for shared lookups and for webhook payload building, as one part
' of the partial Common class on RemoteObjectHandler. Each public method first calls initRequest,
' which fills the parms, db, companyKey and userKey used below. Each then adds result tables under
' a named key and returns setResponse(). getData is private: it turns a hook record into a call
' against the public site API, or into a locally built JSON stub for some deletes. The db
' parameter list is shared, so each query clears it before adding its own parameters.
#Region " Imports "

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Extensions
Imports WJAPP.Framework
Imports WJAPP.Modules
Imports WJAPP.Framework.LookupUtils
Imports System.Web.HttpServerUtility
Imports MELVOTRO

#End Region

Namespace WJAPP.Modules.Common
Partial Public Class Common
    Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region " Members "

#End Region


#Region " Internal Members "

    ''' <summary>
    ''' Picks an API endpoint on the public site from the hook's Entity. It appends the encoded
    ''' entity key and returns the body of a GET against that URL. For deletes of projects, tasks,
    ''' project teams and diaries it returns a small JSON stub built here, with no request made. An
    ''' Entity that matches no case gives an empty string.
    ''' </summary>
    Private Function getData(ByVal hookItem As ASObject) As String
        Dim retObj As New ASObject
        Dim retAction As String = ""
        Dim SZAPInfo As New ASObject
        ' These values go to httpPostXMLWithHeaders as the request headers, and both tokens come
        ' from the hook item.
        Call SZAPInfo.Add("APIAccessToken", hookItem.Item("APIAccessToken"))
        Call SZAPInfo.Add("UserToken", hookItem.Item("UserToken"))
        Call SZAPInfo.Add("x-windu", "YOUR_X_WINDU_API_KEY")

        ' Each URL below is this base address passed through EndsWith with "/", followed by a
        ' relative API path and the query key name that the encoded key completes.
        publicSiteUrl = GetAppSetting("PublicSiteAddress")
        ' The entity is lower-cased before matching, so "tActivity" and "TACTIVITY" both take the
        ' first case, and OverrideBlank guards a blank Entity.
        Select Case OverrideBlank(hookItem.Item("Entity")).ToLower
            Case "tactivity"
                ' Only the activity, company, lead, user and user-lead cases check the hook's Url;
                ' when it contains the checked host, the query gains isZap=1 ahead of the key
                ' name.
                If hookItem.Item("Url").contains("zapier.com") Then
                    retAction = EndsWith(publicSiteUrl, "/") & "api/beta1/activities?isZap=1&activityKey="
                Else
                    retAction = EndsWith(publicSiteUrl, "/") & "api/beta1/activities?activityKey="
                End If

            Case "tcompany"
                If hookItem.Item("Url").contains("zapier.com") Then
                    retAction = EndsWith(publicSiteUrl, "/") & "api/beta1/companies?isZap=1&companyKey="
                Else
                    retAction = EndsWith(publicSiteUrl, "/") & "api/beta1/companies?companyKey="
                End If

            Case "tlead"
                If hookItem.Item("Url").contains("zapier.com") Then
                    retAction = EndsWith(publicSiteUrl, "/") & "api/beta1/opportunities?isZap=1&opportunityKey="
                Else
                    retAction = EndsWith(publicSiteUrl, "/") & "api/beta1/opportunities?opportunityKey="
                End If

            Case "tuser"
                If hookItem.Item("Url").contains("zapier.com") Then
                    retAction = EndsWith(publicSiteUrl, "/") & "api/beta1/contacts?isZap=1&contactKey="
                Else
                    retAction = EndsWith(publicSiteUrl, "/") & "api/beta1/contacts?contactKey="
                End If

            Case "tuserlead"
                If hookItem.Item("Url").contains("zapier.com") Then
                    retAction = EndsWith(publicSiteUrl, "/") & "api/beta1/leads?isZap=1&userLeadKey="
                Else
                    retAction = EndsWith(publicSiteUrl, "/") & "api/beta1/leads?userLeadKey="
                End If

            ' Notifications have a single endpoint with no host or delete variant.
            Case "tapinotification"
                retAction = EndsWith(publicSiteUrl, "/") & "api/beta1/notifications?notificationKey="
            ' Both project entity names share one endpoint; only Action "D" takes the stub path.
            Case "tproject", "tproject_status_update"
                If OverrideBlank(hookItem.Item("Action")) = "D" Then
                    ' The delete stub carries the encrypted key plus the project number and name.
                    ' JavaScriptStringEncode escapes quotes and backslashes in them so they cannot
                    ' break the JSON literal, and Convert.ToString turns Nothing into "".
                    Return "{""data"": {""projectKey"": """ + Encrypt(hookItem.Item("EntityKey"), True, False, False) + """, ""projectNumber"": """ + HttpUtility.JavaScriptStringEncode(Convert.ToString(hookItem.Item("ProjectNumber"))) + """, " + """projectName"": """ + HttpUtility.JavaScriptStringEncode(Convert.ToString(hookItem.Item("ProjectName"))) + """}}"
                Else
                    retAction = EndsWith(publicSiteUrl, "/") & "api/beta1/projects?projectKey="
                End If
            Case "ttask"
                ' A deleted task returns only its encrypted key, as in the project stub.
                If OverrideBlank(hookItem.Item("Action")) = "D" Then
                    Return "{""data"": {""taskKey"": """ + Encrypt(hookItem.Item("EntityKey"), True, False, False) + """}}"
                Else
                    retAction = EndsWith(publicSiteUrl, "/") & "api/beta1/tasks?IncludeTaskUser=true&taskKey="
                End If

            ' Completion-date and status changes reuse the task endpoint with IncludeTaskUser=true
            ' but have no delete stub.
            Case "ttask_completedate", "ttask_status"
                retAction = EndsWith(publicSiteUrl, "/") & "api/beta1/tasks?IncludeTaskUser=true&taskKey="
            Case "ttaskuser"
                retAction = EndsWith(publicSiteUrl, "/") & "api/beta1/tasks?IncludeTaskUser=true&taskKey="
            Case "ttodo"
                retAction = EndsWith(publicSiteUrl, "/") & "api/beta1/todos?todoKey="
            Case "tprojectteam"
                If OverrideBlank(hookItem.Item("Action")) = "D" Then
                    Return "{""data"": {""projectTeamKey"": """ + Encrypt(hookItem.Item("EntityKey"), True, False, False) + """}}"
                Else
                    retAction = EndsWith(publicSiteUrl, "/") & "api/beta1/projectteams?projectTeamKey="
                End If
            ' Diary entries map to the conversations endpoint, while the delete stub still names
            ' the field diaryKey.
            Case "tdiary"
                If OverrideBlank(hookItem.Item("Action")) = "D" Then
                    Return "{""data"": {""diaryKey"": """ + Encrypt(hookItem.Item("EntityKey"), True, False, False) + """}}"
                Else
                    retAction = EndsWith(publicSiteUrl, "/") & "api/beta1/conversations?conversationKey="
                End If
        End Select

        ' retAction is still empty only when no case above matched.
        If retAction.Length > 0 Then
            ' Here Encrypt gets True as its third argument, unlike the stubs. The result goes to
            ' UTF-8 bytes and then through UrlTokenEncode, which gives URL-safe base64 with a
            ' trailing padding digit, so the key can sit in the query string. The call uses a
            ' 180000 ms timeout (three minutes), GET, a JSON content type and an empty body.
            Dim bytesToEncode As Byte() = Text.Encoding.UTF8.GetBytes(Encrypt(hookItem.Item("EntityKey"), True, True, False))
            Dim encodedText As String = HttpServerUtility.UrlTokenEncode(bytesToEncode)
            Return httpPostXMLWithHeaders(retAction & encodedText, "", 180000, "GET", "application/json", SZAPInfo)
        Else
            Return ""
        End If

    End Function

#End Region

    ''' <summary>
    ''' Returns a "people" table chosen by the case-insensitive parms "type". An unknown type adds
    ''' no table but still returns a normal response.
    ''' </summary>
    Public Function getPeople(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim ret As String = ""
        Dim options As ASObject = parms.Item("options")

        ' Loads the current user's session settings, whose folder flags decide whether contact and
        ' lead results are filtered by folder.
        Dim tempSession As New GALTEVIO.Framework.DBSession
        tempSession.Load("user", userKey)

        Dim strCMFolder As String = ""
        Dim strLeadFolder As String = ""

        If tempSession.UseContactFolders Then
            ' Builds a comma-separated list of contact folder keys the user may view, for the IN
            ' filters below; folders 3 and 7 viewable give "3, 7".
            Dim oCMFolders As New ArrayList(getArrayFromDataTable(initLoadTable("tCMFolderContact", userKey, companyKey), False))

            Dim al As New ArrayList

            For Each a In oCMFolders
                ' Only rows with CanView equal to 1 count.
                If a("CanView") = 1 Then
                    al.Add(a("CMFolderKey").ToString)
                End If
            Next

            Dim as1() As String = DirectCast(al.ToArray(GetType(System.String)), String())

            strCMFolder = Join(as1, ", ")
            If strCMFolder Is Nothing Then strCMFolder = 0
        End If

        ' Builds the same kind of list for lead folders, used only by the "leads" case.
        If tempSession.UseLeadFolders Then
            Dim oLeadFolders As New ArrayList(getArrayFromDataTable(initLoadTable("tCMFolderLead", userKey, companyKey), False))

            Dim al As New ArrayList

            For Each a In oLeadFolders
                If a("CanView") = 1 Then
                    al.Add(a("CMFolderKey").ToString)
                End If
            Next

            Dim as1() As String = DirectCast(al.ToArray(GetType(System.String)), String())

            strLeadFolder = Join(as1, ", ")
            If strLeadFolder Is Nothing Then strLeadFolder = 0
        End If

        Select Case parms.Item("type").ToString.ToLower
            Case "project team"

                ' Each case clears the parameter list first, so parameters from an earlier call on
                ' the shared db cannot reach this query.
                db.RemoveParameters()
                db.AddParameter("@ProjectKey", OverrideBlank(options.Item("ProjectKey"), 0))

                addTable(db.ExecuteDataTable("sptActivityGetDiaryTeam"), "people")

            Case "team"

                db.RemoveParameters()
                db.AddParameter("@TeamKey", OverrideBlank(options.Item("TeamKey"), 0))
                addTable(db.ExecuteDataTable("sptTeamUserGetList"), "people")

            Case "staff"

                db.RemoveParameters()
                db.AddParameter("@CompanyKey", companyKey)
                ' Blank department, office and GL company options are sent as -1, unlike the 0
                ' default the other cases use for blank keys.
                db.AddParameter("@DepartmentKey", OverrideBlank(options.Item("DepartmentKey"), -1))
                db.AddParameter("@OfficeKey", OverrideBlank(options.Item("OfficeKey"), -1))
                db.AddParameter("@GLCompanyKey", OverrideBlank(options.Item("GLCompanyKey"), -1))
                db.AddParameter("@SearchText", DBValue(options.Item("SearchText")))
                db.AddParameter("@UserKey", userKey)
                addTable(db.ExecuteDataTable("sptUserStaffSearch"), "people")

            Case "contacts"

                db.RemoveParameters()
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@UserKey", userKey)
                db.AddParameter("@SearchTerm", OverrideBlank(options.Item("SearchText"), ""))
                ' Contacts come back as a DataView so the folder filter can be applied in memory
                ' after the stored procedure. When db.Populated is false no table is added.
                Dim dvContacts As DataView = db.ExecuteDataView("sptUserContactSearch")

                If db.Populated Then
                    If tempSession.UseContactFolders Then
                        ' Keeps rows in a viewable folder plus rows with no folder, that is, a
                        ' null or 0 CMFolderKey.
                        dvContacts.RowFilter = "CMFolderKey IN (" & strCMFolder & ") OR ISNULL(CMFolderKey,0) = 0"
                    End If
                    addTable(dvContacts.ToTable, "people")
                End If

            Case "client contacts"

                db.RemoveParameters()
                db.AddParameter("@ClientKey", OverrideBlank(options.Item("ClientKey"), 0))
                ' Client contacts must belong to the given client and be owned by the current
                ' company, and the OwnerCompanyKey > 0 test drops unowned rows.
                ret = "SELECT * FROM vUserName (nolock) WHERE CompanyKey = @ClientKey" _
                    & " and OwnerCompanyKey > 0 and OwnerCompanyKey = " & companyKey
                If tempSession.UseContactFolders Then
                    ret &= " AND (CMFolderKey IN (" & strCMFolder & ") OR ISNULL(CMFolderKey,0) = 0)"
                End If
                ret &= " Order By UserName"
                addTable(db.ExecuteDataTable(CommandType.Text, ret), "people")

            Case "leads"

                ' Lead rows are shaped like user rows: UserKey is the negated lead key, so lead 42
                ' appears as -42. UserName is first and last name trimmed, with nulls treated as
                ' empty. Only active leads with an email are listed.
                ret = "select u.UserLeadKey * -1 as UserKey, u.UserLeadKey, LTRIM(RTRIM(ISNULL(FirstName,'') + ' ' + ISNULL(LastName,''))) AS UserName, u.Email, u.CompanyName, u.Active"
                ret &= " from tUserLead u (nolock)"
                ret &= " where u.Active = 1 AND u.CompanyKey = " & companyKey
                ret &= " and u.Email is not null"
                ' A non-empty search text is upper-cased and wrapped in % on both sides. It is
                ' matched against the upper-cased full name or email, so the match ignores case.
                If OverrideBlank(options.Item("SearchText"), "").Length > 0 Then
                    db.RemoveParameters()
                    db.AddParameter("@SearchText", "%" & options.Item("SearchText").ToUpper & "%")
                    ret &= " AND ((UPPER(LTRIM(RTRIM(ISNULL(FirstName,'') + ' ' + ISNULL(LastName,'')))) like @SearchText) OR (UPPER(LTRIM(RTRIM(ISNULL(Email,'')))) like @SearchText)) "
                End If
                If tempSession.UseLeadFolders Then
                    ret &= " AND (CMFolderKey IN (" & strLeadFolder & ") OR ISNULL(CMFolderKey,0) = 0)"
                End If
                ret &= " Order By UserName"
                addTable(db.ExecuteDataTable(CommandType.Text, ret), "people")

            Case "project teams"

                db.RemoveParameters()
                db.AddParameter("@CampaignKey", OverrideBlank(options.Item("CampaignKey"), 0))
                addTable(db.ExecuteDataTable("sptActivityGetDiaryTeamCampaign"), "people")

            Case "services"

                db.RemoveParameters()
                ' Services are aliased to UserKey and UserName and tagged with Entity 'Service',
                ' so they fit the same "people" shape.
                ret = "Select ServiceKey as UserKey, Description as UserName, 'Service' as Entity from tService (nolock) Where Active = 1 and CompanyKey = " & companyKey _
                    & " Order By Description"
                addTable(db.ExecuteDataTable(CommandType.Text, ret), "people")

            Case "vendor contacts"
                ' Vendor contacts are active users owned by the current company. Their company
                ' must be the vendor, share the vendor's resolved parent as its own parent, or be
                ' that resolved parent.
                Dim vendorKey As Int64 = OverrideBlank(options.Item("VendorKey"), 0)

                db.RemoveParameters()
                db.AddParameter("CompanyKey", companyKey)
                db.AddParameter("VendorKey", vendorKey)

                ret = "SELECT u.* " & vbCrLf
                ret &= "FROM vUserName u (NOLOCK) " & vbCrLf
                ret &= "INNER JOIN tCompany c (NOLOCK) " & vbCrLf
                ret &= "    ON u.CompanyKey = c.CompanyKey " & vbCrLf
                ret &= "WHERE " & vbCrLf
                ret &= "    u.OwnerCompanyKey = @CompanyKey " & vbCrLf
                ' LIKE '%%' accepts any non-null name, and the LEN test then drops blank or
                ' one-character names.
                ret &= "    AND UPPER(UserName) LIKE '%%' " & vbCrLf
                ret &= "    AND LEN(ISNULL(UserName, '')) > 1 " & vbCrLf
                ret &= "    AND ( " & vbCrLf
                ret &= "            u.CompanyKey = @VendorKey " & vbCrLf
                ret &= "         OR c.ParentCompanyKey = ( " & vbCrLf
                ' Resolves to the vendor's parent company, or to the vendor itself when it has no
                ' parent; both subqueries below use this value.
                ret &= "                SELECT ISNULL(ParentCompanyKey, CompanyKey) " & vbCrLf
                ret &= "                FROM tCompany (NOLOCK) " & vbCrLf
                ret &= "                WHERE CompanyKey = @VendorKey " & vbCrLf
                ret &= "            ) " & vbCrLf
                ret &= "         OR c.CompanyKey = ( " & vbCrLf
                ret &= "                SELECT ISNULL(ParentCompanyKey, CompanyKey) " & vbCrLf
                ret &= "                FROM tCompany (NOLOCK) " & vbCrLf
                ret &= "                WHERE CompanyKey = @VendorKey " & vbCrLf
                ret &= "            ) " & vbCrLf
                ret &= "        ) " & vbCrLf
                ret &= "    AND u.Active = 1 " & vbCrLf
                ret &= "ORDER BY UserName"

                addTable(db.ExecuteDataTable(CommandType.Text, ret), "people")
        End Select

        Return setResponse()
    End Function

    ''' <summary>
    ''' Lists user in/out statuses for the company as "statuses". On a first load it also runs
    ''' packageSetup with "admineditinout" to fill the package data.
    ''' </summary>
    Public Function getUserInOutList(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        ' loaded("loaded") is false on a request that has not yet loaded the package, so the setup
        ' runs only then.
        If Not loaded("loaded") Then
            packageSetup(data, , "admineditinout")
        End If

        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@UserKey", userKey)

        addTable(db.ExecuteDataTable("sptUserInOutList"), "statuses")
        Return setResponse()
    End Function

    ''' <summary>
    ''' Writes one user's in/out status and notes, taking UserKey, InOutStatus and InOutNotes from
    ''' the parms "status" object as given.
    ''' </summary>
    Public Function updateUserInOutStatus(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        db.RemoveParameters()
        db.AddParameter("@UserKey", parms.Item("status").Item("UserKey"))
        db.AddParameter("@InOutStatus", parms.Item("status").Item("InOutStatus"))
        db.AddParameter("@InOutNotes", parms.Item("status").Item("InOutNotes"))
        db.ExecNonQuery("sptUserInOutUpdate")

        Return setResponse()
    End Function

    ''' <summary>
    ''' Returns posting (GL transaction) rows for one entity and key under "glData". A blank basis
    ''' falls back to "ACCRUAL".
    ''' </summary>
    Public Function getPostingDetail(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim basis As String = OverrideBlank(parms.Item("basis"), "ACCRUAL")

        db.RemoveParameters()
        db.AddParameter("@Entity", parms.Item("entity"))
        db.AddParameter("@EntityKey", parms.Item("entityKey"))
        db.AddParameter("@Basis", basis)
        db.ExecNonQuery("sptTransactionGetPUList")

        ' The rows from the stored procedure become the "glData" table.
        addTable(db.ExecuteDataTable("sptTransactionGetPUList"), "glData")

        ' Basis is echoed back so the caller sees which basis was applied, including the default.
        data.Add("Basis", basis)

        Return setResponse()
    End Function

End Class
End Namespace
