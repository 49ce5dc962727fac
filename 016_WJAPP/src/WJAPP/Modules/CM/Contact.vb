' Handles the contact screens' remote calls. Most request-taking functions follow one pattern:
' unpack the ASObject request with initRequest, check a right with hasRight or a per-record
' checkAccess, fill the inherited data and response objects, and return them. Reads come from
' stored procedures and a few SQL strings built here. getUser turns the multi-table result of
' sptUserGetAllDetails into the pieces that getContact and getAddress pass on. Saving centers on
' updateData, which writes the contact and then its primary flag, GL access, groups, login,
' conversion and custom fields; updateEDI wraps it and then saves addresses. The IValidation pair
' prepImport and validateData prepares and checks imported rows.
Imports GALTEVIO.Framework.Functions
Imports GALTEVIO.Framework
Imports System.Web
Imports WJAPP.Modules.Common
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Framework

Namespace WJAPP.Modules.CM
''' <summary>
''' Inherits the request plumbing from RemoteObjectHandler (initRequest, parms, data, response,
''' hasRight, checkAccess) and implements IValidation so the same class can serve both remote calls
''' and the import path.
''' </summary>
Public Class Contact
    Inherits RemoteObjectHandler
    Implements IValidation
#Region "Properties/Variables"
    ''' <summary>
    ''' Assigned from GetUserRight in deleteContact and deleteAllContactsForACompany. deleteContact
    ''' then reads it in its folder rule; the other path decides with hasRight instead.
    ''' </summary>
    Public canDeleteContacts As Boolean = False
    ''' <summary>
    ''' Assigned alongside canDeleteContacts in deleteContact, where it lets a user holding
    ''' deleteContacts remove a public-folder contact owned by someone else.
    ''' </summary>
    Public canEditOtherContacts As Boolean = False
   ''' <summary>
   ''' Chosen once at construction. When True, searchContacts calls spApiContactGet with the
   ''' caller's options and dateUpdated comparison instead of the dashboard procedure
   ''' sptUserContactDash.
   ''' </summary>
   Private _forAPI As Boolean = False


#End Region
#Region "Constructors"
    ''' <summary>
    ''' For server-side callers that never run initRequest. deleteContactsByKey and
    ''' deleteAllContactsForACompany read userKey and companyKey, so those must be set here first.
    ''' </summary>
    Public Sub New(ByVal companyKey As Long, ByVal userKey As Long)
        MyBase.New()
        Me.companyKey = companyKey
        Me.userKey = userKey
    End Sub
    ''' <summary>
    ''' Sets no state of its own; the language still runs the base parameterless constructor
    ''' implicitly.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Used where searches must go through the API procedure; see _forAPI.
    ''' </summary>
    Public Sub New(ByVal forAPI As Boolean)
        MyBase.New()
        _forAPI = forAPI
    End Sub
#End Region
#Region "Field Maintenance"
    ''' <summary>
    ''' When initRequest fails, the response it already built is returned unchanged, so the caller
    ''' gets that response instead of module data.
    ''' </summary>
    Public Function loadAddModule(request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        If hasRight("useContacts,addContacts") = False Then
            Return setResponseAccessDenied()
        End If
        ' packageSetup is given the rights list the add screen needs; moveFoldersContacts is
        ' included so the client can decide whether folder choices are offered.
        packageSetup(data, "", "useContacts,addContacts,moveFoldersContacts")

        Return setResponse()
    End Function

    ''' <summary>
    ''' Can return up to three tables in one round trip (searchResults, favorites, recents), each
    ''' switched on by its own criteria. For example, getFavorites = 1 with a blank searchText,
    ''' companyKey and dateUpdated returns only favorites.
    ''' </summary>
    Public Function getList(request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        If Not hasRight("useContacts") Then Return setResponseAccessDenied()
        Dim criteriaOptions As ASObject = parms("criteriaOptions")
        Dim searchText As String = OverrideBlank(criteriaOptions("searchText"))
        ' A missing flag becomes -1, and only an exact 1 switches the favorites or recents block
        ' on, so 0 and -1 both mean off.
        Dim ifavorite As Integer = CInt(OverrideBlank(criteriaOptions("getFavorites"), -1))
        Dim irecent As Integer = CInt(OverrideBlank(criteriaOptions("getRecents"), -1))

        ' Setup rights are packaged only on the first load, when the client has not yet sent
        ' loaded, to avoid resending them on every search.
        If Not loaded("loaded") Then
            packageSetup(data, "", "useContacts,addContacts,mergeContacts,viewOtherContacts,foldersContacts,moveFoldersContacts", "UseContactFolders")
        End If

        'Set results
        If searchText.Length > 0 Or OverrideBlank(criteriaOptions("companyKey")).Length > 0 Or OverrideBlank(criteriaOptions("dateUpdated")).Length > 0 Then
            ' The search runs when any of text, linked company or date filter is present. The same
            ' criteriaOptions go along so API mode can read companyKey and dateUpdated from them.
            dt = searchContacts(searchText, userKey, hasRight("viewOtherContacts"), -1, -1, criteriaOptions)
            addTable(dt, "searchResults")
        End If

        'Set favorites
        If ifavorite = 1 Then
            ' Passes -1 for IsRecent so this call is driven only by the favorite flag; text is
            ' blank so favorites are not narrowed by the search box.
            dt = searchContacts("", userKey, hasRight("viewOtherContacts"), ifavorite, -1, criteriaOptions)
            addTable(dt, "favorites")
        End If

        'Set recent
        If irecent = 1 Then
            ' Same shape as the favorites call, with the flags swapped: favorite is -1 and recent
            ' carries the 1.
            dt = searchContacts("", userKey, hasRight("viewOtherContacts"), -1, irecent, criteriaOptions)

            ' The procedure's row order is not relied on. Sorting the view and copying it with
            ' ToTable gives a new table ordered by RecentSort, newest first.
            Dim dv As DataView = dt.DefaultView
            dv.Sort = "RecentSort DESC"
            dt = dv.ToTable

            addTable(dt, "recents")
        End If

        Return setResponse()
    End Function

    Public Function getContacts(request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        If Not hasRight("useContacts") Then
            Return setResponseAccessDenied()
        End If

        If Not loaded("loaded") Then
            packageSetup(data, "", "useContacts,addContacts,viewOtherContacts,foldersContacts,moveFoldersContacts", "UseContactFolders", "connectionsContacts")
        End If

        Dim ownerCompanyKey As Long = companyKey
        ' A missing companyKey becomes 0, which still goes through checkAccess and is passed as
        ' @ClientKey.
        Dim clientKey As Long = OverrideBlank(parms.Item("companyKey"), 0)
        Dim isAdmin As Boolean = UserIsAdmin(userKey)
        Dim restrictToGLCompany As Boolean = f.restrictToGLCompany(userKey)
        ' Access is checked on the client company record (tCompany), not on any single contact.
        If Not checkAccess("tCompany", clientKey) Then
            Return setResponseAccessDenied()
        End If

        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        ' Search, favorite and recent are sent as NULL so the procedure returns the full list for
        ' the client instead of a dashboard subset.
        db.AddParameter("@Search", DBNull.Value)
        db.AddParameter("@UserKey", userKey)
        db.AddParameter("@ViewOtherContacts", hasRight("viewOtherContacts"))
        db.AddParameter("@IsFavorite", DBNull.Value)
        db.AddParameter("@IsRecent", DBNull.Value)
        db.AddParameter("@ClientKey", clientKey)
        dt = db.ExecuteDataTable("sptUserContactListing")

        addTable(dt, "contacts")

        Return setResponse()
    End Function

    ''' <summary>
    ''' We need to retrieve a list of opps for a contact
    ''' </summary>
    ''' <param name="request">A ASObject containing the companyKey and userKey</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getOpportunitiesListing(request As ASObject, Optional countOnly As Boolean = False) As ASObject

        ' With countOnly the function returns a bare ASObject holding OpportunityCount instead of
        ' the usual response. getAllContactCounts relies on this form.
        If Not initRequest(request, True) Then Return response
        Dim isAdmin As Boolean = UserIsAdmin(userKey)
        ' A missing contactKey becomes 0 and still goes through checkAccess on tUser_Contact.
        Dim contactKey As Long = OverrideBlank(parms.Item("contactKey"), 0)

        If Not checkAccess("tUser_Contact", contactKey) Then
            Return setResponseAccessDenied()
        End If

        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@UserKey", userKey)
        db.AddParameter("@EntityKey", contactKey)
        db.AddParameter("@Entity", "contact")
        ' Opportunities are found through the lead connections procedure, with the contact given
        ' as the entity type "contact" and its key.
        dt = db.ExecuteDataTable("sptLeadGetConnections")
        ' Parameters are cleared straight after the call so later queries in the same request
        ' start from an empty list.
        db.RemoveParameters()

        ' The count is the number of returned rows, so no second counting query is needed.
        If countOnly Then
            Dim oVal As New ASObject
            oVal("OpportunityCount") = dt.Rows.Count
            Return oVal
        Else
            addTable(dt, "opportunities")
            Return setResponse()
        End If
    End Function

    ''' <summary>
    ''' We need to retrieve a list of projects for a contact
    ''' </summary>
    ''' <param name="request">A ASObject containing the companyKey and userKey</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getProjectsListing(request As ASObject, Optional countOnly As Boolean = False) As ASObject
        ' Returns the projects a contact is tied to, either as billing contact or as an assigned
        ' user. The SQL is assembled below as text rather than through a procedure.
        If Not initRequest(request, True) Then Return response
        Dim isAdmin As Boolean = UserIsAdmin(userKey)
        Dim contactKey As Long = OverrideBlank(parms.Item("contactKey"), 0)
        Dim activeOnly As Integer = CInt(OverrideBlank(parms.Item("active"), 1))

        ' A user holding prjAccessAny is treated as admin, which drops the assignment join below
        ' and lets them see every matching project.
        If isAdmin = False Then
            If hasRight("prjAccessAny") Then isAdmin = True
        End If
        If Not checkAccess("tUser_Contact", contactKey) Then
            Return setResponseAccessDenied()
        End If

        'Otherwise do the standard access checking
        Dim sql As String = ""
        ' Count mode selects only COUNT(v.ProjectKey) so the same FROM/WHERE can be reused. The
        ' ORDER BY is added only in list mode, since an aggregate row has nothing to sort.
        If countOnly Then
            sql = "SELECT COUNT(v.ProjectKey) AS ProjectCount "
        Else
            sql = "SELECT v.ProjectKey, v.ProjectNumber, v.ProjectName, v.[Project Status], v.[Project Billing Status], v.[Project Type], v.[Created Date]  "
        End If
        sql = sql & vbCrLf & "From vListing_Project v (nolock)"
        ' For non-admins, joining tAssignment limits results to projects the caller is assigned
        ' to. For example, caller 5 and contact 42 produce "WHERE a.UserKey = 5 AND
        ' (v.BillingContact = 42 Or v.ProjectKey in (... UserKey = 42))".
        If Not isAdmin Then
            sql = sql & " inner join tAssignment a (nolock) on v.ProjectKey = a.ProjectKey"
        End If
        sql = sql & vbCrLf & "WHERE "
        If Not isAdmin Then
            sql = sql & " a.UserKey = " & userKey & " AND "
        End If
        ' The parenthesised OR matches projects where the contact is billing contact or is
        ' assigned through tAssignment. Without the parentheses, the caller filter above would
        ' bind only to the first condition.
        sql = sql & vbCrLf & " (v.BillingContact = " & contactKey.ToString & " Or v.ProjectKey in (SELECT ProjectKey from tAssignment (nolock) WHERE UserKey = " & contactKey.ToString & ") )"

        db.RemoveParameters()

        ' ExecuteDataRow reads the single aggregate row, and its ProjectCount value becomes the
        ' only key of the returned object.
        If countOnly Then
            Dim oVal As New ASObject
            oVal("ProjectCount") = db.ExecuteDataRow(CommandType.Text, sql).Item("ProjectCount")
            Return oVal
        Else
            sql = sql & vbCrLf & " Order By v.[Created Date] DESC, v.ProjectNumber"
            dt = db.ExecuteDataTable(CommandType.Text, sql)

            addTable(dt, "projects")
            Return setResponse()
        End If

    End Function
    ''' <summary>
    ''' Builds the full contact screen: contact record, edit/delete flags for the caller, addresses,
    ''' level history, GL access, linked company addresses and marketing groups. Rights and WebDAV
    ''' setup are added on first load only.
    ''' </summary>
    Public Function getContact(request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim contactKey As Long = OverrideBlank(parms("contactKey"), 0)
        ' The third argument names useContacts, so access depends on the record check and on that
        ' right.
        If Not checkAccess("tUser_Contact", contactKey, "useContacts") Then
            Return setResponseAccessDenied()
        End If

        Dim name As String = ""
        Dim convLimit As Byte = CByte(OverrideBlank(parms("conversationsMax"), 10))
        Dim convMax As Integer = 0
        Dim convUnread As Integer = 0
        Try
            ' getUser works on its own response object, so its tables are copied into this
            ' method's data one by one.
            Dim ao As ASObject = getUser(contactKey)
            data.Add("contact", ao("data")("contact"))
            name = ao("data")("contactName")

            ' The edit rule picks the contact's "owner" by folder type. In a private folder
            ' (FolderUserKey > 0) the owner is the folder's user. In a public folder or with no
            ' folder, it is OwnerKey.
            If OverrideBlank(ao("data")("contact")("CMFolderKey"), 0) > 0 Then
                ' Each branch follows the same pattern. If the owner is the caller, readOnly and
                ' noDelete are both False. Otherwise editOtherContacts makes the contact editable,
                ' deleteContacts then also allows deletion, and without editOtherContacts it is
                ' read-only and undeletable.
                If OverrideBlank(ao("data")("contact")("FolderUserKey"), 0) > 0 Then
                    'Private Folder
                    If OverrideBlank(ao("data")("contact")("FolderUserKey"), 0) = userKey Then
                        'My Own
                        data.Add("readOnly", False)
                        data.Add("noDelete", False)
                    Else
                        'Not mine
                        If hasRight("editOtherContacts") Then
                            data.Add("readOnly", False)
                            If hasRight("deleteContacts") Then
                                data.Add("noDelete", False)
                            Else
                                data.Add("noDelete", True)
                            End If
                        Else
                            data.Add("readOnly", True)
                            data.Add("noDelete", True)
                        End If
                    End If
                Else
                    'Public Folder
                    If OverrideBlank(ao("data")("contact")("OwnerKey"), 0) = userKey Then
                        'My Own
                        data.Add("readOnly", False)
                        data.Add("noDelete", False)
                    Else
                        'Not mine
                        If hasRight("editOtherContacts") Then
                            data.Add("readOnly", False)
                            If hasRight("deleteContacts") Then
                                data.Add("noDelete", False)
                            Else
                                data.Add("noDelete", True)
                            End If
                        Else
                            data.Add("readOnly", True)
                            data.Add("noDelete", True)
                        End If
                    End If
                End If
            Else
                'NO Folder
                If OverrideBlank(ao("data")("contact")("OwnerKey"), 0) = userKey Then
                    'My Own
                    data.Add("readOnly", False)
                    data.Add("noDelete", False)
                Else
                    'Not mine
                    If hasRight("editOtherContacts") Then
                        data.Add("readOnly", False)
                        If hasRight("deleteContacts") Then
                            data.Add("noDelete", False)
                        Else
                            data.Add("noDelete", True)
                        End If
                    Else
                        data.Add("readOnly", True)
                        data.Add("noDelete", True)
                    End If
                End If
            End If
            ' These keys exist only when getUser ran at ALL_DETAILS level, which is its default
            ' and the one used in this method.
            data.Add("address", ao("data")("address"))
            data.Add("addressTypes", ao("data")("addressTypes"))
            addTable(ao("data")("levelHistory"), "levelHistory")
            addTable(ao("data")("tGLCompanyAccess"), "tGLCompanyAccess")
            addTable(ao("data")("LinkedCompanyAddress"), "LinkedCompanyAddress")
            ' Marketing groups come from a separate procedure keyed on entity tUser, and are
            ' returned as the groups table.
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@Entity", "tUser")
            db.AddParameter("@EntityKey", contactKey)
            addTable(db.ExecuteDataTable("sptMarketingListGetEntity"), "groups")
            ' Placed on response rather than data. It is True only when the company's
            ' SSOSecurityGroupKey preference is a positive key.
            response.Item("defaultSecurityGroup") = OverrideBlank(GetPreference(companyKey, "SSOSecurityGroupKey"), 0) > 0

            ' Rights and company options go out once per screen load, together with WebDAV
            ' settings initialised for this company and user.
            If Not loaded("loaded") Then
                packageSetup(data, "", "useContacts,addContacts,viewOtherContacts,editOtherContacts,viewOtherCompanies,useActivities,deleteContacts,adminsetup_glcompanyaccess,moveFoldersContacts,cm_viewothermanagers,prjAccessAny,addOpp,useOpp,adminUserSettings,admin_edit_employee_contact_cf,viewContactCustomFields", "RestrictToGLCompany,UseWWP,UseContactFolders,ShowICTSetup")
                WebDAVUtils.initWebdav(companyKey, userKey, data)
            End If

            ' Records the open in app history under the contact's full name, so a contact that
            ' fails to load above is not recorded.
            logAppHistory(companyKey, userKey, "Contacts", "cm.contacts.edit", contactKey, name, "", "i-avatar")

        Catch ex As Exception
            ' Any failure, including a contact key with no matching row (getUser reads Rows(0)),
            ' adds error -101. The response still returns whatever was added to data before the
            ' failure.
            appendError("-101", "row")
        End Try


        Return setResponse()

    End Function

    ''' <summary>
    ''' Collects the opportunity and project counts in one call by running both listing functions in
    ''' count mode with the same request.
    ''' </summary>
    Public Function getAllContactCounts(request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim contactKey As Long = OverrideBlank(parms.Item("contactKey"), 0)
        If Not checkAccess("tUser_Contact", contactKey, "useContacts") Then
            Return setResponseAccessDenied()
        End If


        ' Each count call returns an ASObject with one key, OpportunityCount or ProjectCount. Both
        ' are passed with countObject to mergeASObjects before countObject is sent as counts.
        Dim countObject As New ASObject
        ' Because the same request goes in again, initRequest and checkAccess run again inside
        ' each listing function.
        mergeASObjects(getOpportunitiesListing(request, True), countObject)
        mergeASObjects(getProjectsListing(request, True), countObject)
        'Add the data
        data.Add("counts", countObject)

        Return response
    End Function

    ''' <summary>
    ''' A lighter read than getContact: it asks getUser for ADDRESS_LIST, so the procedure returns
    ''' only the contact and address tables.
    ''' </summary>
    Public Function getAddress(request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim contactKey As Long = OverrideBlank(parms.Item("contactKey"), 0)
        If Not checkAccess("tUser_Contact", contactKey, "useContacts") Then
            Return setResponseAccessDenied()
        End If

        Try
            ' At ADDRESS_LIST level getUser skips the contact row build-up, so no custom fields or
            ' time zone are loaded here.
            Dim ao As ASObject = getUser(contactKey, CONTACT_DETAIL_TABLES.ADDRESS_LIST)
            data.Add("address", ao("data")("address"))
            data.Add("addressTypes", ao("data")("addressTypes"))
        Catch ex As Exception
            ' Unlike getContact, the exception's own message is returned as the error.
            appendError(ex.Message, "row")
        End Try
        Return setResponse()
    End Function

    Private Enum CONTACT_DETAIL_TABLES
        CONTACT_ONLY = 0
        ALL_DETAILS = 1
        LAST_AND_NEXT_ACTIVITY = 2
        ADDRESS_LIST = 9
    End Enum

    ''' <summary>
    ''' Builds and returns a separate response whose data holds named tables. The local response and
    ''' data hide the inherited ones, so calling this never changes the caller's output directly.
    ''' </summary>
    Private Function getUser(ByVal contactKey As Long, Optional ByVal DetailLevel As CONTACT_DETAIL_TABLES = CONTACT_DETAIL_TABLES.ALL_DETAILS) As ASObject
        Dim response As New ASObject
        Dim data As New ASObject
        Dim ds As DataSet
        Dim dr As DataRow

        db.RemoveParameters()
        db.AddParameter("@UserKey", contactKey)
        db.AddParameter("@AllDetails", DetailLevel)
        db.AddParameter("@OwnerUserKey", userKey)

        ' Added at every detail level, even when no contact key is given.
        data.Add("ldapserver", GetAppSetting("ldapserver"))

        ds = db.ExecuteDataset("sptUserGetAllDetails")
        ' Contact-specific tables are read only for an existing contact. A key of 0 skips straight
        ' to the address-type section.
        If contactKey > 0 Then
            ' Covers CONTACT_ONLY and ALL_DETAILS, the two levels whose table 0 is the full
            ' contact row. Rows(0) throws if the procedure returned no row.
            If DetailLevel <= CONTACT_DETAIL_TABLES.ALL_DETAILS Then
                dr = ds.Tables(0).Rows(0)
                Dim homeAddressKey As Long = OverrideBlank(dr("DefaultAddressKey"), 0)
                data.Add("contactName", dr("FirstName") & " " & dr("LastName"))
                data.Add("ownerKey", OverrideBlank(dr("OwnerKey"), 0))
                data.Add("contactOwnerName", OverrideBlank(dr("ContactOwnerName"), 0))

                'Set up date/time
                dr("TimeZoneIndex") = dr("UserTimeZoneIndex")
                Dim tz As New TimeZoneUtil
                ' When the index is null, 35 is used as the index whose name is looked up.
                dr("TimeZoneDescription") = tz.TimeZoneName(CInt(OverrideNull(dr("TimeZoneIndex"), 35)))

                'Get the CF
                Dim cfm As New CFManager
                Dim keyCF As Long = cfm.getFieldSetKey("Contact", companyKey)
                Dim tempData As New ASObject
                ' The row becomes an ASObject so the custom field set can be attached under CF
                ' next to the column values.
                tempData = getASObjectFromDataRow(dr, False)
                tempData.Item("CF") = cfm.loadCF(keyCF, OverrideNull(dr("CustomFieldKey"), 0), False, userKey)

                data.Add("contact", tempData)
            End If

            ' At ALL_DETAILS the procedure's result tables are mapped to names by fixed index.
            ' Table 10 is read further down for level history, and tables 0 to 14 must all exist
            ' or indexing throws.
            Select Case DetailLevel
                Case CONTACT_DETAIL_TABLES.ALL_DETAILS
                    data.Add("lastActivity", ds.Tables(1))
                    data.Add("nextActivity", ds.Tables(2))
                    data.Add("skills", ds.Tables(3))
                    data.Add("specialties", ds.Tables(4))
                    data.Add("notifications", ds.Tables(5))
                    data.Add("preferences", ds.Tables(6))
                    data.Add("services", ds.Tables(7))
                    data.Add("address", ds.Tables(9))
                    data.Add("glCompanies", ds.Tables(11))
                    data.Add("tGLCompanyAccess", ds.Tables(12))
                    data.Add("LinkedCompanyAddress", ds.Tables(14))
                ' At this level table 0 already holds activity, so there is no contact row, which
                ' is why the row block above is limited to levels 0 and 1.
                Case CONTACT_DETAIL_TABLES.LAST_AND_NEXT_ACTIVITY
                    data.Add("lastActivity", ds.Tables(0))
                    data.Add("nextActivity", ds.Tables(1))
                ' Here contact is a DataTable, not the ASObject built at ALL_DETAILS, so callers
                ' must not expect a CF entry.
                Case CONTACT_DETAIL_TABLES.ADDRESS_LIST
                    data.Add("contact", ds.Tables(0))
                    data.Add("address", ds.Tables(1))
            End Select

        End If

        ' Offers only the address slots the contact has not filled. For example, a row with
        ' HomeAddressKey 12 and no other keys yields office and other. This reads Rows(0) even
        ' when contactKey is 0, so table 0 must return a row then too.
        If DetailLevel = CONTACT_DETAIL_TABLES.ALL_DETAILS Or DetailLevel = CONTACT_DETAIL_TABLES.ADDRESS_LIST Then
            Dim addressTypes As New Hashtable

            If OverrideBlank(ds.Tables(0).Rows(0).Item("HomeAddressKey"), 0) = 0 Then
                addressTypes.Add("home", "Home")
            End If
            If OverrideBlank(ds.Tables(0).Rows(0).Item("AddressKey"), 0) = 0 Then
                addressTypes.Add("office", "Personal Work")
            End If
            If OverrideBlank(ds.Tables(0).Rows(0).Item("OtherAddressKey"), 0) = 0 Then
                addressTypes.Add("other", "Other")
            End If
            data.Add("addressTypes", addressTypes)

            ' Level history comes from table 10, which exists only at ALL_DETAILS.
            If DetailLevel = CONTACT_DETAIL_TABLES.ALL_DETAILS Then
                'Get in the level descriptions

                Dim dataRows As DataTable = ds.Tables(10)

                ' A text column is added to the table and filled per row, so the client gets a
                ' label without its own lookup.
                dataRows.Columns.Add("LevelDescription")
                For Each myRow As DataRow In dataRows.Rows
                    ' Levels 1 to 4 get labels. Any other value, including null, leaves
                    ' LevelDescription empty.
                    Select Case OverrideNull(myRow("Level"))

                        Case 1
                            myRow("LevelDescription") = "1 - Unaware"

                        Case 2
                            myRow("LevelDescription") = "2 - Contemplating"

                        Case 3
                            myRow("LevelDescription") = "3 - Planning"

                        Case 4
                            myRow("LevelDescription") = "4 - Action"

                    End Select
                Next

                data.Add("levelHistory", dataRows)
            End If
        End If

        response.Item("data") = data

        Return response
    End Function

    ''' <summary>
    ''' Returns only the raw contact table (tContact) and the contact's custom fields. It returns
    ''' response directly instead of through setResponse.
    ''' </summary>
    Public Function getUserBasic(request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        Dim contactKey As Long = OverrideBlank(parms.Item("contactKey"), 0)
        If Not checkAccess("tUser_Contact", contactKey, "useContacts") Then
            Return setResponseAccessDenied()
        End If
        db.RemoveParameters()
        db.AddParameter("@UserKey", contactKey)
        ' CONTACT_ONLY keeps the procedure to the contact table, which is all this method reads.
        db.AddParameter("@AllDetails", CONTACT_DETAIL_TABLES.CONTACT_ONLY)

        Dim ds As DataSet = db.ExecuteDataset("sptUserGetAllDetails")
        Dim oTable As DataTable = ds.Tables(0)
        ' With no row, data stays empty and no error is added.
        If oTable.Rows.Count > 0 Then
            ' should only have 1 user selected at a time 
            Dim cfm As New GALTEVIO.Framework.CFManager
            Dim tempData As New ASObject
            Dim dr As DataRow = oTable.Rows(0)
            data.Add("tContact", oTable)
            ' contact is created fresh and holds only CF here. The column values travel separately
            ' in tContact.
            data.Item("contact") = New ASObject
            Dim keyCF As Long = cfm.getFieldSetKey("Contact", companyKey)
            data.Item("contact")("CF") = cfm.loadCF(keyCF, OverrideNull(dr("CustomFieldKey"), 0), False, userKey)
        End If

        Return response
    End Function

    ''' <summary>
    ''' Two panels share this call. The default pnlChangeMultiple gets the lookup lists for bulk
    ''' edits. Any other panel name gets only a blank custom field set for the contact field set.
    ''' </summary>
    Public Function initUpdateMultiple(request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim selectedPanel As String = OverrideBlank(parms.Item("selectedPanel"), "pnlChangeMultiple")
        If selectedPanel = "pnlChangeMultiple" Then

            Dim d As New Desktop
            Dim oVal As ASObject
            oVal = d.loadTimeZones(request)
            Dim timeZones As Array = oVal("data")("TimeZones")("rows")
            ' Time zones are loaded through Desktop and packaged with standardName as label and
            ' index as value.
            data("TimeZones") = LookupUtils.packageLookupList(timeZones, "standardName", "index", , , , False)

            'Get the groups 
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            Dim groupData As DataTable = db.ExecuteDataTable("sptMarketingListGetList")

            ' Groups are added only when the procedure returned rows, so an empty company has no
            ' Groups key at all.
            If db.Populated Then
                'Add the data
                data("Groups") = groupData
            End If

            ' ListManager takes a request object, so a nested request is built with this company
            ' and user and asks for the tNotification list only.
            Dim rro As New RemoteObjectRequest(companyKey, userKey)
            rro.clearParams()
            rro.addParam("lists", "tNotification")
            Dim lm As New GALTEVIO.Framework.CommonFunctions.ListManager
            Dim oTest As ASObject = lm.loadStandardLists(rro)
            ' For Notification Header
            data.Add("tNotification", oTest("data")("tNotification"))


            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            ' welcomeMessage is True only when a preference row exists and its WelcomeMessage text
            ' is non-empty. With no row, the key is not set.
            Dim dr As DataRow = db.ExecuteDataRow("sptPreferenceWelcomeGet")
            If Not dr Is Nothing Then
                data.Item("welcomeMessage") = (OverrideNull(dr.Item("WelcomeMessage")).Length > 0)
            End If

        Else
            Dim keyCF As Long
            Dim cfm As New GALTEVIO.Framework.CFManager
            Dim listFields As New ArrayList
            keyCF = cfm.getFieldSetKey("Contact", companyKey)
            Dim tempData As New ASObject
            ' Key 0 asks for the field definitions with no stored values, giving the client an
            ' empty form for bulk custom field edits.
            tempData.Item("CF") = cfm.loadCF(keyCF, 0, False, userKey)
            data.Add("contactCustomFields", tempData)
        End If
        Return setResponse()
    End Function

    ''' <summary>
    ''' Returns the products of a client division as a lookup list. Missing keys become 0, and the
    ''' result goes back through setEndTime and response instead of setResponse.
    ''' </summary>
    Public Function getClientProductList(request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim ClientKey As Long = OverrideBlank(parms.Item("ClientKey"), 0)
        Dim ClientDivisionKey As Long = OverrideBlank(parms.Item("ClientDivisionKey"), 0)

        db.RemoveParameters()
        db.AddParameter("@ClientKey", ClientKey)
        db.AddParameter("@ClientDivisionKey", ClientDivisionKey)
        dt = db.ExecuteDataTable("sptClientProductGetDivisonList")
        ' Products are packaged with ProductName as label and ClientProductKey as value.
        Dim product As Array = LookupUtils.packageLookupList(dt, "ProductName", "ClientProductKey", , , , True)
        data.Add("product", product)

        setEndTime()
        Return response
    End Function
    

    ''' <summary>
    ''' Loads the tMarketingList list through spInitLoad, sending CheckTime as NULL, and also stores
    ''' the result in the shared dt field.
    ''' </summary>
    Private Function getMarketingList() As DataTable
        db.RemoveParameters()
        db.AddParameter("@List", "tMarketingList")
        db.AddParameter("@CheckTime", DBNull.Value)
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@UserKey", userKey)
        dt = db.ExecuteDataTable("spInitLoad")
        Return dt
    End Function

    ''' <summary>
    ''' Same time zone source as initUpdateMultiple, but the lookup uses timeZone as its label
    ''' column instead of standardName.
    ''' </summary>
    Public Function loadTimeZones(request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim workTZ As New WJAPP.Framework.Desktop
        Dim args As ASObject = workTZ.loadTimeZones(request)
        Dim arrData As Array = CType(args("data")("TimeZones")("rows"), Array)
        data.Item("TimeZones") = WJAPP.Framework.LookupUtils.packageLookupList(arrData, "timeZone", "index", , , , False)

        Return setResponse()
    End Function

    Public Function getGLCompanyListing(request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        ' The local dt hides the inherited field, so this call leaves the shared table untouched.
        Dim dt As DataTable = LookupUtils.initLoadTable("tGLCompany", userKey, companyKey)
        addTable(dt, "glcompanyList")
        Return setResponse()
    End Function

    ''' <summary>
    ''' Returns one contacts table in one of two ways. API mode reads companyKey, searchText and
    ''' dateUpdated from options and ignores the SearchText argument. Dashboard mode uses the
    ''' arguments only. options must be supplied in API mode, since it is read without a null check.
    ''' </summary>
    Private Function searchContacts(ByVal SearchText As String, ByVal searchUserKey As Long, ByVal ViewOtherContacts As Boolean, ByVal IsFavorite As Integer, ByVal IsRecent As Integer, Optional options As ASObject = Nothing) As DataTable

        If _forAPI Then
            db.RemoveParameters()
            db.AddParameter("@OwnerCompanyKey", companyKey)
            ' The linked-company filter comes from options and defaults to 0, while the caller's
            ' own company is sent as @OwnerCompanyKey.
            db.AddParameter("@CompanyKey", OverrideBlank(options("companyKey"), 0))
            db.AddParameter("@Search", DBValue(options("searchText")))
            db.AddParameter("@UserKey", DBValue(searchUserKey, 0))
            db.AddParameter("@ViewOtherContacts", ViewOtherContacts)
            db.AddParameter("@IsFavorite", DBValue(IsFavorite, -1))
            db.AddParameter("@IsRecent", DBValue(IsRecent, -1))
            ' The first character of dateUpdated picks the comparison: ">" gives Operation 3, "<"
            ' gives 2, and anything else gives 1 with the value unchanged. For example, ">value"
            ' sends "value" with Operation 3. A blank filter becomes "=", so Substring(0, 1)
            ' always has a character to read.
            Select Case OverrideBlank(options("dateUpdated"), "=").Substring(0, 1)
                Case ">"
                    db.AddParameter("@DateUpdated", DBValue(options("dateUpdated")).replace(">", ""))
                    db.AddParameter("@Operation", 3)
                Case "<"
                    db.AddParameter("@DateUpdated", DBValue(options("dateUpdated")).replace("<", ""))
                    db.AddParameter("@Operation", 2)
                Case Else
                    db.AddParameter("@DateUpdated", DBValue(options("dateUpdated")))
                    db.AddParameter("@Operation", 1)
            End Select

            dt = db.ExecuteDataTable("spApiContactGet")
        Else
            ' Dashboard mode takes no date or linked-company filter; search text and the favorite
            ' and recent flags come from the arguments.
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@Search", DBValue(SearchText))
            db.AddParameter("@UserKey", DBValue(searchUserKey, 0))
            db.AddParameter("@ViewOtherContacts", ViewOtherContacts)
            db.AddParameter("@IsFavorite", DBValue(IsFavorite, -1))
            db.AddParameter("@IsRecent", DBValue(IsRecent, -1))
            dt = db.ExecuteDataTable("sptUserContactDash")
        End If

        Return dt
    End Function

    ''' <summary>
    ''' Returns a contact's diary entries after applying the caller's saved hide settings.
    ''' Attachments are pulled out of each entry into one shared table.
    ''' </summary>
    Public Function getConversations(request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim contactKey As Integer = OverrideBlank(parms("contactKey"), 0)
        ' Both useContacts and useActivities are named, since the diary mixes contact and activity
        ' data.
        If Not checkAccess("tUser_Contact", contactKey, "useContacts,useActivities", False) Then
            Return setResponseAccessDenied()
        End If

        Dim conversationsUnread As Integer = 0
        ' The limit is a Byte, so a requested maximum above 255 makes CByte throw instead of
        ' returning more rows.
        Dim conversationsLimit As Byte = CByte(OverrideBlank(parms.Item("conversationsMax"), 10))
        Dim conversationsCount As Integer = 0
        Dim searchText As String = OverrideBlank(parms.Item("searchText"))
        Dim firstLoad As Boolean = OverrideBlank(parms.Item("firstLoad"), False)
        Dim bIsSearch As Boolean = False
        Dim conversationsHasMore As Boolean = False


        Dim ass As New AppSession
        ' Hide settings are read from the caller's contactSettings; each missing flag becomes 0.
        Dim x As ASObject = ass.getSettings(userKey, "contactSettings")

        Dim isHideActivities As Integer = CInt(OverrideBlank(x("contactSettings")("hideActivities"), 0))
        Dim isHideOpenLogValue As Integer = CInt(OverrideBlank(x("contactSettings")("hideOpenActivities"), 0))
        Dim isHideClosedLogValue As Integer = CInt(OverrideBlank(x("contactSettings")("hideClosedActivities"), 0))
        Dim isHideMeetings As Integer = CInt(OverrideBlank(x("contactSettings")("hideMeetings"), 0))
        Dim isHideProjectItems As Integer = CInt(OverrideBlank(x("contactSettings")("hideProjectItems"), 0))
        Dim isHideTaskItems As Integer = CInt(OverrideBlank(x("contactSettings")("hideTaskItems"), 0))
        Dim isHidePastCompanyItems As Integer = CInt(OverrideBlank(x("contactSettings")("hidePastCompanies"), 0))

        If searchText.Length > 0 Then
            bIsSearch = True
        End If

        ' Unread count, total length and hasMore are filled by reference from the private
        ' overload.
        Dim conversations As ArrayList = getConversations(contactKey, conversationsUnread, conversationsLimit, conversationsCount, conversationsHasMore, searchText)

        ' Filtering runs after the limited fetch, so fewer than conversationsMax items may be
        ' returned even when more exist.
        conversations = CommonObjects.ActivityCore.applyDiaryFilter(conversations, userKey, isHideActivities, isHideOpenLogValue, isHideClosedLogValue, isHideMeetings, isHideProjectItems, isHideTaskItems, isHidePastCompanyItems)

        'Anything to add/remove?
        Dim attachments As DataTable = Nothing
        ' Every entry's Attachments rows are copied into one table and the key is removed from the
        ' entry, so the client receives the entries and their attachments as separate structures.
        For Each item In conversations
            If Not item("Attachments") Is Nothing Then
                Dim itemAttachments As DataTable = item("Attachments")
                For Each attachment In itemAttachments.Rows
                    ' The first entry that has attachment rows supplies the schema through Clone.
                    ' If no entry has any, attachments stays Nothing and is passed to addTable as
                    ' Nothing.
                    If attachments Is Nothing Then
                        attachments = itemAttachments.Clone()
                    End If
                    attachments.ImportRow(attachment)
                Next
                item.Remove("Attachments")
            End If
        Next


        'Set the stuff!
        data.Add("conversations", conversations.ToArray)
        data.Add("conversationsHasMore", conversationsHasMore)
        data.Add("conversationsUnread", conversationsUnread)
        data.Add("firstLoad", firstLoad)
        data.Add("isSearch", bIsSearch)
        addTable(attachments, "attachments")

        Return setResponse()

    End Function

    ''' <summary>
    ''' Wraps ActivityCore.getDiary for entity tUser. Unread count and total length come back by
    ''' reference, and hasMore is worked out from them.
    ''' </summary>
    Private Function getConversations(ByVal contactKey As Long, ByRef conversationsUnread As Integer, ByVal conversationsMax As Byte, ByRef conversationsLength As Integer, ByRef conversationsHasMore As Boolean, Optional searchTerm As String = "", Optional startDate As String = "") As ArrayList
        Dim data As ArrayList = CommonObjects.ActivityCore.getDiary(companyKey, userKey, "tUser", contactKey, conversationsUnread, conversationsMax, conversationsLength, searchTerm, startDate)
        ' hasMore is True only when the total exceeds the limit. With limit 10, a length of 14
        ' gives True and a length of 10 gives False.
        conversationsHasMore = IIf(conversationsMax < conversationsLength, True, False)
        Return data
    End Function

    ''' <summary>
    ''' Inserts or updates a contact from contactData, with UserKey 0 meaning a new contact. After
    ''' the core save, optional steps run in order: primary flag, GL access, groups, login, employee
    ''' conversion and custom fields.
    ''' </summary>
    Public Function updateData(request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        ' Everything below, including the key, owner and custom fields, comes from this one nested
        ' object.
        Dim contactData As ASObject = CType(parms("contactData"), ASObject)

        Dim contactKey As Long = OverrideBlank(contactData("UserKey"), 0)
        Dim ownerKey As Long = OverrideBlank(contactData("OwnerKey"), 0)
        Dim bUpdateGLAccess As Boolean = OverrideBlank(parms("updateGLAccess"), False)
        Dim rightRequired As String = "useContacts"
        Dim changeValues As New ArrayList

        ' `userKey = ownerKey = False` evaluates as (userKey = ownerKey) = False, meaning the
        ' submitted owner is someone else. editOtherContacts is also required when an existing
        ' contact's stored owner differs. For example, caller 5 submitting OwnerKey 5 for a
        ' contact stored under owner 8 still needs the right. A missing row gives 0, which also
        ' requires it.
        If userKey = ownerKey = False OrElse (contactKey > 0 AndAlso OverrideNull(f.GetUserRow(contactKey)?("OwnerKey"), 0) <> userKey) Then
            rightRequired &= ",editOtherContacts"
        End If

        'Check access
        If Not checkAccess("tUser_Contact", contactKey, rightRequired, False) Then
            Return setResponseAccessDenied()
        End If

        Try
            ''Validate CF
            Dim cfm As New CFManager
            ' Custom fields are validated before any write. On failure nothing is saved and the
            ' validator's errors go out under response errors.
            If cfm.validate(CType(contactData("CF"), ASObject), OverrideBlank(contactData("skip_cf_validation"), False)) = True Then
                db.RemoveParameters()

                ' A key of 0 makes the procedure insert. Its return value is taken below as the
                ' resulting key for both inserts and updates.
                db.AddParameter("@UserKey", contactKey)
                db.AddParameter("@CompanyKey", DBValue(contactData("CompanyKey"), 0))
                ' Names are trimmed before saving.
                db.AddParameter("@FirstName", DBValue(Trim(OverrideBlank(contactData("FirstName")))))
                db.AddParameter("@MiddleName", DBValue(Trim(OverrideBlank(contactData("MiddleName")))))
                db.AddParameter("@LastName", DBValue(Trim(OverrideBlank(contactData("LastName")))))
                db.AddParameter("@Salutation", DBValue(contactData("Salutation")))
                db.AddParameter("@UserCompanyName", DBValue(contactData("UserCompanyName")))
                db.AddParameter("@DepartmentKey", DBValue(contactData("DepartmentKey"), 0))
                db.AddParameter("@Phone1", DBValue(contactData("Phone1")))
                db.AddParameter("@Phone2", DBValue(contactData("Phone2")))
                db.AddParameter("@Cell", DBValue(contactData("Cell")))
                db.AddParameter("@Fax", DBValue(contactData("Fax")))
                db.AddParameter("@Pager", DBValue(contactData("Pager")))
                db.AddParameter("@Title", DBValue(contactData("Title")))
                db.AddParameter("@Email", DBValue(contactData("Email")))
                db.AddParameter("@SecurityGroupKey", DBValue(contactData("SecurityGroupKey"), 0))
                db.AddParameter("@OwnerKey", DBValue(ownerKey))
                db.AddParameter("@CMFolderKey", DBValue(contactData("CMFolderKey"), 0))
                db.AddParameter("@SystemID", DBValue(contactData("SystemID")))
                db.AddParameter("@OwnerCompanyKey", companyKey)
                db.AddParameter("@ContactMethod", DBValue(contactData("ContactMethod"), 0))
                db.AddParameter("@DoNotCall", OverrideNull(contactData("DoNotCall"), 0))
                db.AddParameter("@DoNotEmail", OverrideNull(contactData("DoNotEmail"), 0))
                db.AddParameter("@DoNotMail", OverrideNull(contactData("DoNotMail"), 0))
                db.AddParameter("@DoNotFax", OverrideNull(contactData("DoNotFax"), 0))
                db.AddParameter("@HourlyRate", OverrideNull(contactData("HourlyRate"), 0.0, 2))
                db.AddParameter("@HourlyCost", OverrideNull(contactData("HourlyCost"), 0.0, 2))
                db.AddParameter("@TimeApprover", DBValue(contactData("TimeApprover"), 0))
                db.AddParameter("@BackupApprover", DBValue(contactData("BackupApprover"), 0))
                db.AddParameter("@ExpenseApprover", DBValue(contactData("ExpenseApprover"), 0))
                db.AddParameter("@CreditCardApprover", DBValue(contactData("CreditCardApprover"), 0))
                db.AddParameter("@VendorKey", DBValue(contactData("VendorKey"), 0))
                db.AddParameter("@ClassKey", DBValue(contactData("ClassKey"), 0))
                db.AddParameter("@OfficeKey", DBValue(contactData("OfficeKey"), 0))
                db.AddParameter("@RateLevel", OverrideNull(contactData("RateLevel"), 1))
                db.AddParameter("@UpdatedByKey", userKey)
                db.AddParameter("@TimeZoneIndex", DBValue(contactData("TimeZoneIndex")))
                db.AddParameter("@DefaultReminderTime", OverrideNull(contactData("DefaultReminderTime"), 0))
                db.AddParameter("@DefaultServiceKey", DBValue(contactData("DefaultServiceKey"), 0))
                db.AddParameter("@GLCompanyKey", DBValue(contactData("GLCompanyKey"), 0))
                db.AddParameter("@MonthlyCost", OverrideNull(contactData("MonthlyCost"), 0.0, 2))
                db.AddParameter("@ClientDivisionKey", DBValue(contactData("ClientDivisionKey"), 0))
                db.AddParameter("@ClientProductKey", DBValue(contactData("ClientProductKey"), 0))
                db.AddParameter("@Department", DBValue(contactData("Department")))
                db.AddParameter("@UserRole", DBValue(contactData("UserRole")))
                db.AddParameter("@ReportsToKey", DBValue(contactData("ReportsToKey"), 0))
                db.AddParameter("@Assistant", DBValue(contactData("Assistant")))
                db.AddParameter("@AssistantPhone", DBValue(contactData("AssistantPhone")))
                db.AddParameter("@AssistantEmail", DBValue(contactData("AssistantEmail")))
                db.AddParameter("@Birthday", DBValue(contactData("Birthday")))
                db.AddParameter("@SpouseName", DBValue(contactData("SpouseName")))
                db.AddParameter("@Children", DBValue(contactData("Children")))
                db.AddParameter("@Anniversary", DBValue(contactData("Anniversary")))
                db.AddParameter("@Hobbies", DBValue(contactData("Hobbies")))
                db.AddParameter("@Comments", DBValue(contactData("Comments")))
                ' The two date fields are sent with an explicit SmallDateTime type.
                db.AddParameter("@DateConverted", SqlDbType.SmallDateTime, DBValue(contactData("DateConverted")))
                db.AddParameter("@LinkedCompanyAddressKey", DBValue(contactData("LinkedCompanyAddressKey")))
                db.AddParameter("@WWPCurrentLevel", DBNull.Value)
                db.AddParameter("@DeliverableReviewer", SqlDbType.Int, 16, OverrideBlank(contactData("DeliverableReviewer"), 0))
                db.AddParameter("@DeliverableNotify", SqlDbType.Int, 16, OverrideBlank(contactData("DeliverableNotify"), 0))
                db.AddParameter("@Contractor", SqlDbType.TinyInt, 16, OverrideBlank(contactData("Contractor"), 0))
                db.AddParameter("@RequireUserTimeDetails", SqlDbType.TinyInt, 16, OverrideBlank(contactData("RequireUserTimeDetails"), 0))
                db.AddParameter("@DateHired", SqlDbType.SmallDateTime, DBValue(contactData("DateHired")))
                db.AddParameter("@TitleKey", OverrideBlank(contactData("TitleKey"), 0))
                db.AddParameter("@InvoiceEmails", OverrideBlank(contactData("InvoiceEmails")))
                db.AddParameter("@TwitterID", OverrideBlank(contactData("TwitterID")))
                db.AddParameter("@LinkedInURL", OverrideBlank(contactData("LinkedInURL")))
                db.AddParameter("@SSOAuthenticationOff", OverrideBlank(contactData("SSOAuthenticationOff")))


                db.ExecNonQuery("sptUserUpdateContact")

                ' A return value of zero or less counts as failure. Error -102 is added and none
                ' of the follow-up steps run.
                If db.ReturnValue <= 0 Then
                    'error happened
                    appendError("-102", "row")
                Else
                    data.Item("UserKey") = db.ReturnValue
                    ' From here on contactKey holds the saved key, so a new contact's GL access,
                    ' groups and CF events are tied to the row just created.
                    contactKey = db.ReturnValue

                    'Check if it needs to be primary
                    Dim MakePrimary As Boolean = False
                    Dim name As String = OverrideBlank(contactData("FirstName"), "") & " " & OverrideBlank(contactData("LastName"), "")
                    ' The company row is fetched even for key 0 but is only read when the key is
                    ' positive.
                    Dim cdr As DataRow = GetCompanyRow(OverrideBlank(contactData("CompanyKey"), 0))
                    If OverrideBlank(contactData("CompanyKey"), 0) > 0 Then
                        If OverrideBlank(cdr("PrimaryContact"), 0) = 0 Then
                            MakePrimary = True
                        End If
                    End If

                    ' Uses the submitted UserKey rather than the returned one, so the Created
                    ' event and app history entry are written only for inserts. The message names
                    ' the company when one is linked.
                    If OverrideBlank(contactData("UserKey"), 0) = 0 Then
                        Dim text As String = ""
                        If OverrideBlank(contactData("CompanyKey"), 0) > 0 Then
                            text = "Contact " & name & " was added to company " & cdr("CompanyName") & "."
                        Else
                            text = "Contact " & name & " was added."
                        End If
                        LogEvent(companyKey, userKey, "Contact", CLng(data("UserKey")), "Created", 0, text, GetUserName(userKey))
                        logAppHistory(companyKey, userKey, "Contacts", "cm.contacts.edit", CLng(data("UserKey")), name, "", "i-avatar")

                    End If

                    ' A contact becomes the company's primary when the client asked for it, or
                    ' when the linked company has no primary contact yet. Either way, a linked
                    ' CompanyKey is required.
                    If (OverrideBlank(contactData("PrimaryContact"), 0) = 1 Or MakePrimary) And OverrideBlank(contactData("CompanyKey"), 0) > 0 Then
                        db.RemoveParameters()
                        db.ExecNonQuery(CommandType.Text, "UPDATE tCompany SET PrimaryContact = " & OverrideBlank(data("UserKey"), 0).ToString & " WHERE CompanyKey = " & SQLKey(contactData("CompanyKey")), True)
                    End If

                    ' Only when the client sets updateGLAccess; the existing access rows are then
                    ' replaced by the array passed in glAccessdata.
                    If bUpdateGLAccess Then
                        updateGLCompanyAccess(parms("glAccessdata"), "tUser", contactKey)
                    End If

                    ' Group membership is updated only when the request carries a groups array, as
                    ' updateEDI supplies from marketingLists.
                    If IsNothing(parms.item("groups")) = False Then
                        updateGroups(contactKey, parms("groups"))
                    End If

                    ' A missing LoginModified converts to False, so contacts without login edits
                    ' skip this whole block.
                    If contactData("LoginModified") Then
                        'Check to see if we can make the changes, this should completely duplicate sptUserUpdateContactLogin
                        Dim myRightLevel As Long = OverrideBlank(contactData("RightLevel"), 0)
                        Dim enc As New Encryptor
                        ' The UserLevels setting is decrypted into "level:count" pairs separated
                        ' by "|". maxLevelCount takes the count for the requested RightLevel, or
                        ' stays -1 if no pair matches. For example, "1:10|2:5" with RightLevel 2
                        ' gives 5.
                        Dim keys As String = enc.Decrypt(GetAppSetting("UserLevels"), "ENCRYPTION_KEY_PLACEHOLDER", True)
                        ' The row is read before the login procedure runs, so the old
                        ' ClientVendorLogin and Locked values can be compared afterwards for event
                        ' logging.
                        Dim uRow As DataRow = GetUserRow(CLng(data("UserKey")))
                        Dim maxLevelCount As Long = -1

                        If keys.Length > 0 Then
                            Dim pairs As String()
                            pairs = keys.Split(CType("|", Char))
                            For Each pair As String In pairs
                                Dim list As String()
                                list = pair.Split(CType(":", Char))

                                If OverrideBlank(list(0), 0) = myRightLevel Then maxLevelCount = OverrideBlank(list(1), 0)
                            Next
                        End If

                        db.RemoveParameters()
                        db.AddParameter("@UserKey", data("UserKey"))
                        db.AddParameter("@UserID", DBValue(contactData("UserID")))
                        ' A non-empty NewPassword is encrypted into Password. Otherwise whatever
                        ' Password value the client sent is passed through.
                        If OverrideNull(contactData("NewPassword")).Length > 0 Then
                            contactData("Password") = Encrypt(CType(contactData("NewPassword"), String), True)
                        End If
                        db.AddParameter("@Password", DBValue(contactData("Password")))
                        db.AddParameter("@Active", OverrideNull(contactData("Active"), 1))
                        db.AddParameter("@ClientVendorLogin", OverrideNull(contactData("ClientVendorLogin"), 0))
                        db.AddParameter("@UpdatedByKey", userKey)
                        db.AddParameter("@Locked", OverrideNull(contactData("Locked"), 0))
                        ' The overall user limit comes from application state, while the per-level
                        ' limit comes from the decrypted pairs above.
                        db.AddParameter("@MaxUserCount", HttpContext.Current.Application("MaxUserCount"))
                        db.AddParameter("@RightLevel", myRightLevel)
                        db.AddParameter("@MaxLevelCount", maxLevelCount)
                        db.ExecNonQuery("sptUserUpdateContactLogin")
                        ' Negative results map to errors. -1 adds two codes. -2 and -3 also set
                        ' ResetClientVendorLogin so the client can undo that choice. -3 reports
                        ' the level and its allowed count.
                        If db.ReturnValue < 0 Then
                            Select Case db.ReturnValue
                                Case -1
                                    appendError("-103", "row")
                                    appendError("-104", "row")
                                Case -2
                                    appendError("-105", "row")
                                    data.Item("ResetClientVendorLogin") = 1
                                Case -3
                                    appendError("You have exceeded the maximum number of logins at level " & myRightLevel & " (" & maxLevelCount & " allowed)", "row")
                                    data.Item("ResetClientVendorLogin") = 1
                            End Select
                        Else
                            ' Events are logged only for real transitions: client login switched
                            ' on, switched off, or a lock removed.
                            If OverrideBlank(uRow("ClientVendorLogin"), 0) = 0 And OverrideBlank(contactData("ClientVendorLogin"), 0) = 1 Then
                                'Log the event
                                LogEvent(companyKey, userKey, "Contact", data("UserKey"), "Client Login", 0, name & " was changed to a client login.", "")
                            End If
                            If OverrideBlank(uRow("ClientVendorLogin"), 0) = 1 And OverrideBlank(contactData("ClientVendorLogin"), 0) = 0 Then
                                'Log the event
                                LogEvent(companyKey, userKey, "Contact", data("UserKey"), "Full User Login", 0, name & " was changed to a full user login.", "")
                            End If
                            If OverrideBlank(uRow("Locked"), 0) = 1 And OverrideBlank(contactData("Locked"), 0) = 0 Then
                                'Log the event
                                LogEvent(companyKey, userKey, "Contact", data("UserKey"), "Unlocked", 0, name & " login was unlocked.", "")
                            End If
                        End If
                    End If

                    'Are we converting to an employee?
                    If OverrideBlank(contactData("ConvertToEmployee"), False) Then
                        ' Conversion runs after the login step, with the caller recorded as
                        ' UpdatedBy, and is logged as an event.
                        db.RemoveParameters()
                        db.AddParameter("@UserKey", data("UserKey"))
                        db.AddParameter("@UpdatedBy", userKey)
                        db.AddParameter("@CompanyKey", companyKey)
                        db.AddParameter("@ConvertToEmployee", 1)
                        db.ExecNonQuery("sptUserConvert")
                        LogEvent(companyKey, userKey, "Convert User", CLng(data("UserKey")), "Convert Contact To Employee", 0, name & " was converted  to an employee by " & GetUserName(userKey))
                    End If

                    'Go add the custom fields
                    If OverrideBlank(contactData("UpdateCustomFieldKey"), 0) = 1 Then
                        ' When requested, the client's CustomFieldKey is written straight onto the
                        ' user row before the field values are saved.
                        db.RemoveParameters()
                        db.ExecNonQuery(CommandType.Text, "Update tUser Set CustomFieldKey = " & SQLKey(contactData("CustomFieldKey")) & " Where UserKey = " & SQLKey(data("UserKey")), True)
                    End If


                    ' After saving, each changed field name reported by the manager is logged as
                    ' its own event.
                    If contactData("CF") IsNot Nothing Then
                        'just save
                        Dim strCFFields As String = String.Empty
                        cfm.save(CType(contactData("CF"), ASObject), "Contact", data("UserKey"), userKey)
                        For Each s As String In cfm.ChangedValues
                            strCFFields = "Custom Field " & s
                            LogEvent(companyKey, userKey, "Contact", contactKey, "CF_Field Updated", 0, strCFFields, GetUserName(contactKey))
                            addChangeValue(changeValues, "Project", GetUserName(userKey), strCFFields)

                        Next
                    End If
                End If
            Else
                ' Reached only when custom field validation fails, so no contact data was written
                ' on this path.
                response.Item("errors") = cfm.errors
            End If
        Catch ex As Exception
            ' Any exception in the steps above adds error -106; steps already completed are not
            ' undone here.
            appendError("-106", "row")
        End Try
        Return setResponse()

    End Function

    ''' <summary>
    ''' Appends one change record with the column name, editor name and message keys to the given
    ''' list.
    ''' </summary>
    Public Sub addChangeValue(ByVal arr As ArrayList, ByVal columnName As String, ByVal modifiedBy As String, ByVal message As String)
        Dim o As New ASObject
        o.Item("columnName") = columnName
        o.Item("modifiedBy") = modifiedBy
        o.Item("message") = message
        arr.Add(o)
    End Sub

    ''' <summary>
    ''' Replaces, rather than merges, an entity's GL company access. An empty array leaves the
    ''' entity with no access rows.
    ''' </summary>
    Private Sub updateGLCompanyAccess(ByVal glcompanies As Array, ByVal entity As String, ByVal entityKey As Long)
        '############################
        '## GL COMPANY ACCESS
        '############################
        Dim glCompanyKey As Long
        Dim sql As String = ""

        'First delete all existing records for this contact
        sql = "delete tGLCompanyAccess where CompanyKey = " & companyKey
        sql &= " And Entity = '" & entity & "' "
        sql &= " and EntityKey = " & entityKey
        ' All existing rows for the entity are deleted first, so the inserts below hold the
        ' complete new set.
        db.RemoveParameters()
        db.ExecNonQuery(CommandType.Text, sql, True)

        ' Each item adds one row. A missing GLCompanyKey becomes 0 and is still inserted.
        For i As Long = 0 To glcompanies.Length - 1
            Dim ao As ASObject = CType(glcompanies(i), ASObject)
            glCompanyKey = OverrideNull(ao("GLCompanyKey"), 0)

            db.RemoveParameters()
            db.AddParameter("@Entity", entity)
            db.AddParameter("@EntityKey", entityKey)
            db.AddParameter("@GLCompanyKey", glCompanyKey)
            db.ExecNonQuery(CommandType.StoredProcedure, "sptGLCompanyAccessInsert", True)
        Next
    End Sub

    ''' <summary>
    ''' Sends one update per group item. Selected decides whether the contact is added to or removed
    ''' from that list, with missing meaning 0.
    ''' </summary>
    Private Sub updateGroups(ByVal contactKey As Long, ByVal groups As Array)
        For Each ao As ASObject In groups
            db.RemoveParameters()

            db.AddParameter("@MarketingListKey", ao.item("MarketingListKey"))
            db.AddParameter("@Entity", "tUser")
            db.AddParameter("@EntityKey", contactKey)
            db.AddParameter("@Selected", OverrideBlank(ao("Selected"), 0))
            db.AddParameter("@UserKey", userKey)

            db.ExecNonQuery("sptMarketingListListUpdate")
        Next
    End Sub

    ''' <summary>
    ''' Applies the same changes to many contacts at once. Most fields go in one UPDATE built from
    ''' the chosen options; security group, GL access, marketing groups and notifications run per
    ''' contact. Failures are reported as errors rather than thrown.
    ''' </summary>
    Public Function updateMultiple(request As ASObject) As ASObject

        If Not initRequest(request, True) Then Return response

        Try
            Dim options As ASObject = parms("options")
            ' Keys arrive as a comma-separated list; a missing list becomes "0".
            Dim keys As String = OverrideBlank(parms("keys"), "0")
            Dim arrKeys As Array = keys.Split(CChar(","))
            Dim isPrivate As Boolean = False

            ' Every key must pass the record check; one failure denies the whole batch.
            For Each key In arrKeys
                If Not checkAccess("tUser_Contact", key) Then
                    Return setResponseAccessDenied()
                End If
            Next

            ' Each key is run through CLng and rejoined, so " 15" becomes "15". A non-numeric key
            ' throws, and the catch below returns its message.
            Dim keyListText As String = ""
            For Each key In arrKeys
                If keyListText.Length > 0 Then keyListText &= ","
                keyListText &= CLng(key).ToString()
            Next
            keys = keyListText

            'Determine if the contact's folder is public or private
            Dim newFolderKey As Long = 0
            Dim sql As String = "SELECT OwnerKey, CMFolderKey, CustomFieldKey FROM tUser WHERE UserKey in (" & keys & ")"
            Dim dv As DataView = db.ExecuteDataView(CommandType.Text, sql)

            'Is the dataview not empty?
            If Not hasRight("editOtherContacts") Then
                ' Without editOtherContacts, any selected contact owned by someone else stops the
                ' batch with error -200 before anything is written.
                dv.RowFilter = "OwnerKey <> " & userKey
                If dv.Count > 0 Then
                    appendError("-200", "row")
                    Return setResponse()
                End If
            End If

            ' The target folder is looked up in the caller's folder list. A positive UserKey on
            ' that folder marks it as private.
            If OverrideBlank(options("changeContactFolder"), False) Then
                newFolderKey = OverrideBlank(options.Item("CMFolderKey"), 0)
                db.RemoveParameters()
                db.AddParameter("@List", "tCMFolderContact")
                db.AddParameter("@CheckTime", DBNull.Value)
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@UserKey", userKey)
                ' The folder list comes from spInitLoad for tCMFolderContact, and is then filtered
                ' down to the requested key.
                dv = db.ExecuteDataView("spInitLoad")

                dv.RowFilter = "CMFolderKey = " & newFolderKey
                If dv.Count > 0 Then
                    ' isPrivate is set only in this path, so owner changes treat the target as
                    ' public unless the folder is changing too.
                    If dv(0)("UserKey") > 0 Then
                        isPrivate = True
                        ' Without moveFoldersContacts, moving contacts from a public folder into a
                        ' private one is refused. A direct query checks whether any selected
                        ' contact currently sits in a public folder.
                        If Not hasRight("moveFoldersContacts")
                            db.RemoveParameters()
                            'We check the db again because the dv lookuplist does not contain ALL acces gl companies
                            dv = db.ExecuteDataView(CommandType.Text, "SELECT CMFolderKey FROM tCMFolder (nolock) WHERE ISNULL(UserKey, 0) = 0 AND CMFolderKey IN (SELECT CMFolderKey FROM tUser (nolock) WHERE UserKey IN (" & keys & "))")
                            If db.Populated
                                appendError("You do not have the right to move public contacts to a private folder", "row")
                                ' Returns response without setResponse, and before any UPDATE has
                                ' run.
                                Return response
                            End If                                
                        End If
                    End If
                End If
            End If

            ' The SET clause grows one option at a time, with each block adding ", " when
            ' something is already there. Owner plus company name gives "OwnerKey = 7,
            ' UserCompanyName = ...".
            Dim setStatement As String = ""

            ' Option flags are read as Booleans, so a missing flag counts as False.
            If options("changeContactOwner") Then
                ' Moving into a private folder forces the owner to the caller, whatever OwnerKey
                ' was requested.
                If isPrivate Then setStatement &= "OwnerKey = " & userKey Else setStatement &= "OwnerKey = " & SQLValue(options("OwnerKey"), False)
            End If
            If options("changeLinkedCompany") Then
                If setStatement.Length > 0 Then setStatement = setStatement & ", "
                setStatement &= " CompanyKey = " & SQLValue(options("LinkedCompanyKey"), 0)
            End If
            If options("changeCompanyName") Then
                If setStatement.Length > 0 Then setStatement = setStatement & ", "
                setStatement &= "UserCompanyName = " & SQLValueSafe(options("CompanyName"))
            End If
            If options("changeSubscribeToDiary") Then
                If setStatement.Length > 0 Then setStatement = setStatement & ", "
                setStatement &= "SubscribeDiary = " & CInt(OverrideBlank(options("diaryRequired"), 0))
            End If
            If options("changeDefaultReviewer") Then
                If setStatement.Length > 0 Then setStatement = setStatement & ", "
                setStatement &= "DeliverableReviewer = " & CInt(OverrideBlank(options("reviewerRequired"), 0))
            End If
            If options("changeContactMethod") Then
                If setStatement.Length > 0 Then setStatement = setStatement & ", "
                setStatement &= "ContactMethod = " & SQLValue(options("ContactMethodKey"), 0)
                setStatement &= ", DoNotCall = " & CInt(OverrideBlank(options("DoNotCall"), 0))
                setStatement &= ", DoNotEmail = " & CInt(OverrideBlank(options("DoNotEmail"), 0))
                setStatement &= ", DoNotFax = " & CInt(OverrideBlank(options("DoNotFax"), 0))
                setStatement &= ", DoNotMail = " & CInt(OverrideBlank(options("DoNotMail"), 0))
            End If
            If options("changeContactFolder") Then
                If setStatement.Length > 0 Then setStatement = setStatement & ", "
                setStatement &= "CMFolderKey = " & SQLValue(newFolderKey, 0)
            End If
            ' Time zone is applied only when a positive index is supplied, so an index of 0 leaves
            ' it unchanged.
            If options("changeTimeZone") And (OverrideNull(options("TimeZoneIndex"), 0) > 0) Then
                If setStatement.Length > 0 Then setStatement = setStatement & ", "
                setStatement &= "TimeZoneIndex = " & SQLValue(options("TimeZoneIndex"), 0)
            End If
            If options("forcePwdChangeOnNextLogin") Then
                If setStatement.Length > 0 Then setStatement = setStatement & ", "
                setStatement &= "ForcePwdChangeOnNextLogin = 1"
            End If
            If options("changeSecurityGroup") Then
                If setStatement.Length > 0 Then setStatement = setStatement & ", "
                setStatement &= "SecurityGroupKey = " & SQLValue(options("SecurityGroupKey"), 0)
                ' Besides the column in the shared UPDATE, each user also goes through
                ' sptTaskUserUpdateSecurityGroup.
                Dim arrUser() As String = Split(keys, ",")
                For Each key As String In arrUser
                    db.RemoveParameters()
                    db.AddParameter("@UserKey", key)
                    db.AddParameter("@SecurityGroupKey", SQLValue(options("SecurityGroupKey"), 0))
                    db.ExecNonQuery(CommandType.StoredProcedure, "sptTaskUserUpdateSecurityGroup", True)
                Next
            End If

            If options("changeActiveContact") Then
                If setStatement.Length > 0 Then setStatement = setStatement & ", "
                ' The active value is read from the option key activeContect; missing becomes 0.
                setStatement &= "Active = " & CInt(OverrideBlank(options("activeContect"), 0))
            End If

            ' All column changes go in one statement over the normalised key list. No chosen
            ' column options means no UPDATE.
            If setStatement.Length > 0 Then
                db.RemoveParameters()
                db.ExecNonQuery(CommandType.Text, "UPDATE tUser SET " & setStatement & " WHERE UserKey IN (" & keys & ")", True)
            End If

            ' Only adds access to one GL company and never removes existing access, unlike
            ' updateGLCompanyAccess.
            If options("changeGLCompanyAccess") Then
                'If the GLCompanyKey was set then give access for the user to the GL Company
                If OverrideBlank(options.Item("GLCompanyKey"), 0) > 0 Then
                    Dim keyValues As Array = CType(keys.Split(CChar(",")), Array)
                    ' Iterating the string array as Long converts each key.
                    For Each contactKey As Long In keyValues
                        db.RemoveParameters()
                        db.AddParameter("@Entity", "tUser")
                        db.AddParameter("@EntityKey", contactKey)
                        db.AddParameter("@GLCompanyKey", options.Item("GLCompanyKey"))
                        db.ExecNonQuery(CommandType.StoredProcedure, "sptGLCompanyAccessInsert", True)
                    Next
                End If
            End If

            ' Only group items flagged added = 1 are applied, and ChangeMode (default 1) is sent
            ' as Selected for every selected contact.
            If options("changeMarketingGroups") Then
                Dim groups As Array = CType(parms("groups"), Array)
                Dim ChangeMode As Short = CShort(OverrideBlank(options("ChangeMode"), 1))

                If groups.Length > 0 Then
                    For Each key In arrKeys

                        For Each ao As ASObject In groups
                            If ao("added") = 1 Then
                                db.RemoveParameters()
                                db.AddParameter("@MarketingListKey", ao("MarketingListKey"))
                                db.AddParameter("@Entity", "tUser")
                                db.AddParameter("@EntityKey", key)
                                db.AddParameter("@Selected", ChangeMode)
                                db.AddParameter("@UserKey", userKey)
                                db.ExecNonQuery("sptMarketingListListUpdate")
                            End If
                        Next
                    Next
                End If
            End If
            ' Notification settings are written per user. A negative result adds an error but the
            ' loop continues with the remaining users.
            If options.Item("changeNotification") Then
                Dim arrKey() As String = Split(keys, ",")
                For Each key In arrKey
                    db.RemoveParameters()
                    db.AddParameter("@UserKey", key)
                    db.AddParameter("@NotificationID", options.Item("NotificationID"))
                    db.AddParameter("@Value", DBValue(options.Item("Value")))
                    db.AddParameter("@Value2", DBValue(options.Item("Value2")))
                    db.AddParameter("@Value3", DBValue(options.Item("Value3")))
                    db.AddParameter("@Selected", OverrideNull(options.Item("SendNotification"), 0))
                    db.ExecNonQuery("sptUserNotificationUpdate")
                    If db.ReturnValue < 0 Then appendError("There was an error updating notifications", "row")
                Next
            End If

        Catch ex As Exception
            appendError(ex.Message, "row")
        End Try

        Return setResponse()
    End Function

    ''' <summary>
    ''' Applies bulk custom field edits. For every contact in keys, each field whose "change" flag
    ''' is 1 is saved on its own through a one-field CF object.
    ''' </summary>
    Public Function updateContactCustomFields(request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim options As ASObject = parms("options")
        Dim keys As String = parms("keys")

        Dim cVal As Object = Nothing
        ' Field definitions come from the submitted CF set. If the set has no fields, nothing is
        ' checked or saved.
        cVal = options("CF")("fields")
        Dim aCF As Array
        ' All keys are access-checked before any save, so a single denied contact stops the whole
        ' batch.
        If cVal.Length > 0 Then
            aCF = keys.Split(CChar(","))
            For Each key In aCF
                If Not checkAccess("tUser_Contact", key) Then
                    Return setResponseAccessDenied()
                End If
            Next
            Dim myChangeValue As String = ""

            For i As Long = 0 To aCF.Length - 1
                Dim iKey As Long = CType(aCF.GetValue(i), Long)

                For Each UDF As Object In cVal
                    ' The flag is named from the field key. For FieldDefKey 7 it reads
                    ' options("change7"), and the value comes from options("CF")("values")("f7").
                    myChangeValue = "change" & UDF("FieldDefKey").ToString
                    If options(myChangeValue) = 1 Then
                        Dim cfm As New CFManager
                        Dim newCFAO As New ASObject
                        Dim valuesAO As New ASObject
                        Dim fieldsAO(0 To 0) As ASObject

                        ' The value key keeps the "f" prefix, matching how values are stored in
                        ' the submitted set.
                        valuesAO.Add("f" & UDF("FieldDefKey").ToString, options("CF")("values")("f" & UDF("FieldDefKey").ToString))
                        fieldsAO(0) = CType(UDF, ASObject)

                        newCFAO.Add("values", valuesAO)
                        newCFAO.Add("fields", fieldsAO)
                        newCFAO.Item("fieldSetKey") = options("CF")("fieldSetKey")
                        ' A new manager is used per field, so ChangedValues below holds only this
                        ' field's changes for this contact.
                        cfm.save(newCFAO, "Contact", iKey, userKey)


                        For Each s As String In cfm.ChangedValues
                            LogEvent(companyKey, userKey, "Contact", iKey, "CF_Field Updated", 0, "Custom Field " & s, GetUserName(iKey))
                        Next

                    End If

                Next
            Next
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Saves a contact from the edit form in two stages: updateData through a nested request, then
    ''' the business, home and other addresses through Address.updateData.
    ''' </summary>
    Public Function updateEDI(request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim addressOject As New Address
        Dim rro As New RemoteObjectRequest(companyKey, userKey)

        'Get basic work/postal details 
        rro.clearParams()
        rro.addParam("contactData", parms.Item("contactData"))
        rro.addParam("addresses", parms.Item("addresses"))
        ' The form's marketing lists are passed on as groups, using only their updatedItems.
        If Not IsNothing(parms.Item("contactData").item("marketingLists")) Then
            rro.addParam("groups", parms.Item("contactData")("marketingLists")("updatedItems"))
        End If
        If Not IsNothing(parms.Item("contactData").item("GLCompanyAccess")) Then
            rro.addParam("glAccessdata", parms.Item("contactData")("GLCompanyAccess"))
            ' updateGLAccess is set only when the GL access array is non-empty. An empty array is
            ' passed but does not replace existing access.
            If OverrideBlank(parms.Item("contactData")("GLCompanyAccess").Length, 0) > 0 Then rro.addParam("updateGLAccess", True)
        End If
        'Saving the EDI form wipes the parms stuff out. We need to clean it up prior to the save of the addresses
        Dim oParms As ASObject = parms
        ' updateData runs initRequest on the nested request and so replaces parms. The original
        ' was saved just above and is put back after the call.
        response = updateData(rro)
        rro.clearParams()

        ' The saved key, which for a new contact exists only now, is exposed as contactKey and
        ' used as EntityKey for each address.
        response.Add("contactKey", response("data")("UserKey"))

        ' Restores the form's own parameters so the address objects below can be read.
        parms = oParms

        ' Addresses are saved only when the contact save added no errors.
        If Not errorsExist Then

            If parms.ContainsKey("businessAddress") Then
                ' Carrying over the contact's existing address key makes the address save update
                ' that address. Without it, the address goes in with no key.
                If parms("contactData").ContainsKey("AddressKey") Then
                   parms("businessAddress")("AddressKey") = parms("contactData")("AddressKey")
                End If
                ' The same nested request is reused, with its parameters replaced by each address
                ' object and tagged with entity tUser and the contact key.
                rro.item("parameters") = parms("businessAddress")
                rro("parameters")("Entity") = "tUser"
                rro("parameters")("EntityKey") = response("contactKey")
                addressOject.updateData(rro)
            End If

            If parms.ContainsKey("homeAddress") Then
                ' Home address uses HomeAddressKey, mirroring the business address's use of
                ' AddressKey.
                If parms("contactData").ContainsKey("HomeAddressKey") Then
                    parms("homeAddress")("AddressKey") = parms("contactData")("HomeAddressKey")
                End If
                rro.item("parameters") = parms("homeAddress")
                rro("parameters")("Entity") = "tUser"
                rro("parameters")("EntityKey") = response("contactKey")
                addressOject.updateData(rro)
            End If

            If parms.ContainsKey("otherAddress") Then
                ' The other address uses OtherAddressKey, following the same pattern.
                If parms("contactData").ContainsKey("OtherAddressKey") Then
                    parms("otherAddress")("AddressKey") = parms("contactData")("OtherAddressKey")
                End If
                rro.item("parameters") = parms("otherAddress")
                rro("parameters")("Entity") = "tUser"
                rro("parameters")("EntityKey") = response("contactKey")
                addressOject.updateData(rro)
            End If
        End If

        Return response
    End Function

#End Region

    ''' <summary>
    ''' Deletes one contact after two gates: the record check with deleteContacts, then the folder
    ''' and ownership rule below. When the rule fails, no delete happens and no error is added.
    ''' </summary>
    Public Function deleteContact(request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        ' The contact to delete comes in as userKey in the parameters, not the caller's own
        ' userKey.
        Dim delKey As Long = parms.item("userKey")

        If Not checkAccess("tUser_Contact", delKey, "deleteContacts") Then
            Return setResponseAccessDenied()
        End If

        'Check the folder access for this user
        Dim app As New Functions
        Dim DBS As New DBSession
        Dim dRow As DataRow = app.GetUserRow(delKey)
        Dim DelUserName As String = app.GetUserName(delKey)
        Dim bOK As Boolean = False
        Dim strOwner As String = ""

        ' Rights are re-read for the caller and stored on the instance fields before the rule
        ' below reads them.
        canDeleteContacts = app.GetUserRight(userKey, "deleteContacts")
        canEditOtherContacts = app.GetUserRight(userKey, "editOtherContacts")
        ' The session is loaded for the caller so the delete event can be logged against them.
        DBS.Load("user", userKey)

        ' The owner's name is looked up only when an owner exists, and is passed to the delete
        ' event.
        If OverrideNull(dRow("OwnerKey"), 0) > 0 Then
            strOwner = app.GetUserName(CLng(dRow("OwnerKey")))
        End If

        ' A contact in the caller's own private folder can always be deleted at this step.
        If OverrideNull(dRow("FolderUserKey"), 0) = userKey Then
            bOK = True
        End If

        ' FolderUserKey 0 covers both public folders and no folder. There, deleteContacts is
        ' required, plus ownership or editOtherContacts. A contact in someone else's private
        ' folder never passes.
        If OverrideNull(dRow("FolderUserKey"), 0) = 0 And canDeleteContacts Then
            'Public folder, the user has commercial access to delete
            If OverrideNull(dRow("OwnerKey"), 0) = userKey Then
                'Contact owned by this user
                bOK = True
            Else
                If canEditOtherContacts Then
                    'Contact owned by another user, but this user has commercial access
                    bOK = True
                End If
            End If
        End If

        If bOK Then
            Try

                db.RemoveParameters()
                db.AddParameter("@UserKey", delKey)
                db.AddParameter("@ModifiedByKey", userKey)
                db.AddParameter("@Application", "UI")
                db.ExecNonQuery("sptUserDeleteContact")

                If db.ReturnValue < 0 Then
                    ' The procedure's negative return code itself becomes the error text.
                    appendError(db.ReturnValue.ToString, "row")
                Else
                    app.LogEvent(DBS, "Contact", delKey, "Deleted", 0, "Contact " & DelUserName & " was deleted", strOwner)
                End If
            Catch ex As Exception
                appendError("-100", "row")
            End Try
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' The tUser Linked company key has been set to NULL, so we can delete the reference and all
    ''' related contacts associated with this company
    ''' </summary>
    ''' <param name="LinkedCompanyKey">The key of the tCompany record that should have no contacts</param>
    Public Sub deleteAllContactsForACompany(ByVal LinkedCompanyKey As Long)
        Dim dt As DataTable
        Dim dr As DataRow

        ' Assigned for the instance, but the decision below uses hasRight.
        canDeleteContacts = GetUserRight(userKey, "deleteContacts")

        ' Without deleteContacts nothing happens: no contacts are deleted and the company
        ' reference is kept.
        If hasRight("deleteContacts") Then
            db.RemoveParameters()
            ' The company key is a Long, so it goes into the text as a number.
            dt = db.ExecuteDataTable(CommandType.Text, "Select UserKey from tUser (nolock) Where CompanyKey = " & LinkedCompanyKey)

            If db.Populated Then
                'Contacts exist, so deleteAll
                For Each dr In dt.Rows
                    ' Each contact goes through deleteContactsByKey, which applies its own folder
                    ' and ownership rule and may leave some contacts in place.
                    deleteContactsByKey(CLng(dr("UserKey")))
                Next
            End If

            'Clear the reference
            db.RemoveParameters()
            ' The link is cleared for every remaining contact of the company, including any that
            ' the rule above refused to delete.
            db.ExecNonQuery(CommandType.Text, "Update tUser Set CompanyKey = NULL Where CompanyKey = " & LinkedCompanyKey, True)
        End If
    End Sub

    ''' <summary>
    ''' Delete contact (used by Candidate/Job Candidate 
    ''' </summary>
    ''' <param name="DeleteUserKey">The key of the tUser record to delete</param>
    ''' <returns></returns>
    ''' <remarks>Used by CM and RM</remarks>
    Public Function deleteContactsByKey(ByVal DeleteUserKey As Long, Optional ByVal application As String = "UI") As Boolean
        ' Same permission rule as deleteContact, decided with hasRight. On success it also removes
        ' the contact's scheduler activities. It returns True only when the delete succeeded.
        Dim theApp As New GALTEVIO.Framework.Functions
        Dim DBS As New GALTEVIO.Framework.DBSession

        ' The session is loaded for the acting user so the delete event is logged against them.
        DBS.Load("user", userKey)

        Dim dRow As DataRow = theApp.GetUserRow(DeleteUserKey)
        Dim bOK As Boolean = False
        Dim DelUserName As String = theApp.GetUserName(DeleteUserKey)
        Dim strOwner As String = ""

        If OverrideNull(dRow("OwnerKey"), 0) > 0 Then
            strOwner = theApp.GetUserName(CLng(dRow("OwnerKey")))
        End If

        ' Own private folder allows the delete; see the public-folder rule below.
        If OverrideNull(dRow("FolderUserKey"), 0) = userKey Then
            bOK = True
        End If

        ' Public folder or no folder: needs deleteContacts, and either ownership or
        ' editOtherContacts.
        If OverrideNull(dRow("FolderUserKey"), 0) = 0 And hasRight("deleteContacts") Then
            'Public folder, the user has commercial access to delete
            If OverrideNull(dRow("OwnerKey"), 0) = userKey Then
                'Contact owned by this user
                bOK = True
            Else
                If hasRight("editOtherContacts") Then
                    'Contact owned by another user, but this user has commercial access
                    bOK = True
                End If
            End If
        End If

        If bOK Then
            db.RemoveParameters()
            db.AddParameter("@UserKey", DeleteUserKey)
            db.AddParameter("@ModifiedByKey", userKey)
            db.AddParameter("@Application", application)
            db.ExecNonQuery("sptUserDeleteContact")

            If db.ReturnValue < 0 Then
                ' The error code is 500 minus the return value, so a return of -3 is reported as
                ' "503".
                appendError((500 - db.ReturnValue).ToString, "row")
                Return False
            Else
                theApp.LogEvent(DBS, "Contact", DeleteUserKey, "Deleted", 0, "Contact " & DelUserName & " was deleted", strOwner)

                'Delete the contact from the scheduler
                Dim activity As New Activity
                activity.companyKey = companyKey
                activity.userKey = userKey
                ' Activities tied to the deleted contact as a tUser entity are removed after the
                ' delete is logged, using this instance's company and user keys.
                activity.deleteAllForAnEntity("tUser", DeleteUserKey)

                Return True
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Fills gaps in the target contact from the source. Only properties whose target value is
    ''' DBNull are copied, and the address and custom field keys are never touched, so the target
    ''' keeps its own links.
    ''' </summary>
    Public Sub mergeContact(ByRef fromContact As ASObject, ByRef toContact As ASObject)
        'Copy every property that is empty on the target, except the address and custom field keys
        Dim entry As DictionaryEntry

        For Each entry In fromContact
            Select Case entry.Key
                ' These keys link to separate records. Copying them would make both contacts point
                ' at the same address or custom field rows.
                Case "AddressKey", "HomeAddressKey", "OtherAddressKey", "CustomFieldKey"

                Case Else
                    ' Only DBNull counts as empty here. An empty string on the target blocks the
                    ' copy.
                    If IsDBNull(toContact.Item(entry.Key)) Then
                        toContact.Item(entry.Key) = fromContact.Item(entry.Key)
                    End If
            End Select
        Next
    End Sub


    ''' <summary>
    ''' Import hook: checks each column's length or format, turns names into keys for company, user,
    ''' division, product, title, group, folder and lists, and builds the nested structures
    ''' updateEDI and updateData expect. It returns False when any row error was added.
    ''' </summary>
    Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
        Dim app As New Functions
        Dim lookupKey As Long = -1
        Dim keyValues As ArrayList
        Dim keyValue As Long
        Dim aoValue As ASObject
        ' This local companyKey is the contact's linked customer company and hides the class
        ' field; inside the With block, .companyKey refers to the validation object's own company.
        Dim companyKey As Integer = 0
        Dim divisionKey As Integer = 0


        With validation
            'Validate the field lengths
            .validLength("Salutation", 10)
            .validLength("FirstName", 100)
            .validLength("MiddleName", 100)
            .validLength("LastName", 100)
            .validLength("Title", 200)
            .validBoolean("PrimaryContact", False)
            .validLength("Phone1", 50)
            .validLength("Phone2", 50)
            .validLength("Cell", 50)
            .validLength("Fax", 50)
            .validLength("Pager", 50)
            .validEmail("Email")
            .validLength("SystemID", 50)

            'Get the company (customer) before we validate clientDivisionKey 
            companyKey = app.validCompanyName(.s.CompanyKey, .getFieldValue("CompanyKey"), -1, 0)
            ' The customer company is resolved first because the division and product checks below
            ' need it.
            .setEntityKey("CompanyKey", companyKey, False, "")

            'Get the physical, home and other addresses
            .validLength("PAddress1", 100)
            .validLength("PAddress2", 100)
            .validLength("PAddress3", 100)
            .validLength("PCity", 100)
            .validLength("PState", 50)
            .validLength("PPostalCode", 20)
            .validLength("PCountry", 50)

            .validLength("HAddress1", 100)
            .validLength("HAddress2", 100)
            .validLength("HAddress3", 100)
            .validLength("HCity", 100)
            .validLength("HState", 50)
            .validLength("HPostalCode", 20)
            .validLength("HCountry", 50)

            .validLength("OAddress1", 100)
            .validLength("OAddress2", 100)
            .validLength("OAddress3", 100)
            .validLength("OCity", 100)
            .validLength("OState", 50)
            .validLength("OPostalCode", 20)
            .validLength("OCountry", 50)

            .validLength("UserCompanyName", 200)
            .validLength("Department", 300)
            .validLength("UserRole", 300)
            .validLength("Assistant", 300)
            .validLength("AssistantPhone", 50)
            .validEmail("AssistantEmail")
            .validDate("Birthday")
            .validLength("SpouseName", 300)
            .validLength("Children", 500)
            .validDate("Anniversary")
            .validLength("Hobbies", 500)
            .validLength("UserID", 100)
            .validBoolean("Active", True)
            .validBoolean("ClientVendorLogin", True)

            .validLength("TwitterID", 50)
            .validLength("LinkedInURL", 100)
            .validDate("DateHired")
            .validLength("Department", 300)
            ' Reports-to may be any user type, while the owner lookup further down accepts
            ' employees only.
            .setEntityKey("ReportsToKey", app.validUser(.companyKey, .getFieldValue("ReportsToKey"), UserType.all, -1, 0), False, "")
            
            'Class or clientDivisionKey
            divisionKey = app.validClientDivision(.companyKey, companyKey, .getFieldValue("ClientDivisionKey"), -1)
            .setEntityKey("ClientDivisionKey", divisionKey, False, "")
            ' A product can be resolved only under a valid division. A product given without one
            ' is reported as a row error.
            If divisionKey > 0 Then
                .setEntityKey("ClientProductKey", app.validClientProduct(.companyKey, companyKey, CLng(.getFieldValue("ClientDivisionKey")), .getFieldValue("ClientProductKey"), -1), False, "")
            Else
                If OverrideBlank(.getFieldValue("ClientProductKey"), "") <> "" Then
                    .addRowError("The value '" & .getFieldValue("ClientProductKey") & "' in field Product is not valid")
                End If
            End If

            ' Marks the row so updateData runs its login block whenever the import carries UserID
            ' or Active.
            If .columnExists("UserID") Or .columnExists("Active") Then
                .setFieldValue("LoginModified", True)
            End If

            'The titleKey
            .setEntityKey("TitleKey", app.validTitle(.companyKey, .getFieldValue("TitleKey"), -1), False, "")
            .setEntityKey("SecurityGroupKey", app.validSecurityGroup(.companyKey, .getFieldValue("SecurityGroupKey"), -1), False, "")
            .setEntityKey("GLCompanyKey", app.ValidGLCompany(.companyKey, .getFieldValue("GLCompanyKey"), -1), False, "")
            'The owner key
            lookupKey = app.validUser(.s.CompanyKey, .getFieldValue("OwnerKey"), UserType.employee, -1, 0)
            ' An owner that cannot be resolved falls back to the importing user, so every imported
            ' contact has an owner.
            If lookupKey <= 0 Then
                lookupKey = .s.UserKey
            End If
            .setEntityKey("OwnerKey", lookupKey, False, "")

            ' Folder access depends on the owner, so a folder name requires a positive OwnerKey
            ' before it is resolved.
            If .getFieldValue("CMFolderKey").Length > 0 Then
                If .getFieldValue("OwnerKey", 0) <= 0 Then
                    .addRowError("Contact Owner is required to determine folder access")
                Else
                    .setFolderEntityKey("CMFolderKey", app.validFolderAdd(CLng(.getFieldValue("OwnerKey")), .getFieldValue("CMFolderKey"), "tUser"), "contact")
                End If
            End If

            ' Semicolon-separated names become the marketingLists object with updatedItems, which
            ' updateEDI forwards as groups. Empty segments are skipped.
            If .columnExists("MarketingLists") Then
                Dim o As New ASObject
                keyValues = New ArrayList
                For Each v In .getFieldValue("MarketingLists").Split(CChar(";"))
                    If v.Length > 0 Then
                        aoValue = New ASObject
                        keyValue = app.validMarketingList(.companyKey, v, -1)
                        ' A positive result adds the list, 0 adds a row error, and any other
                        ' result adds neither.
                        If keyValue > 0 Then
                            aoValue.item("MarketingListKey") = keyValue
                            aoValue.add("Entity", "tUser")
                            aoValue.add("EntityKey", .getFieldValue("UserKey"))
                            aoValue.add("Selected", 1)
                            keyValues.Add(aoValue)
                        ElseIf keyValue = 0 Then
                            .addRowError("The value '" & v & "' in field Marketing Groups is not a valid Marketing Group name")
                        End If
                    End If
                Next
                o.Add("updatedItems", keyValues.ToArray)
                .setFieldValue("marketingLists", o)
            End If

            If .columnExists("Skills") Then
                Dim o As New ASObject
                keyValues = New ArrayList
                ' Unlike marketing lists, empty segments are not skipped here, so each one goes to
                ' the skill lookup.
                For Each v In .getFieldValue("Skills").Split(CChar(";"))
                    aoValue = New ASObject
                    keyValue = app.validSkill(.companyKey, v, -1)
                    If keyValue > 0 Then
                        aoValue.Add("SkillKey", keyValue)
                        aoValue.Add("selected", 1)
                        keyValues.Add(aoValue)
                    ElseIf keyValue = 0 Then
                        .addRowError("The value '" & v & "' in field Skills is not a valid Skill")
                    End If
                Next
                o.Add("updatedItems", keyValues.ToArray)
                .setFieldValue("skills", o)
            End If

            If .columnExists("Services") Then
                Dim o As New ASObject
                keyValues = New ArrayList
                For Each v In .getFieldValue("Services").Split(CChar(";"))
                    aoValue = New ASObject
                    keyValue = app.validService(.companyKey, v, -1)
                    If keyValue > 0 Then
                        aoValue.Add("ServiceKey", keyValue)
                        aoValue.Add("selected", 1)
                        keyValues.Add(aoValue)
                    ElseIf keyValue = 0 Then
                        .addRowError("The value '" & v & "' in field Services is not a valid Service")
                    End If
                Next
                o.Add("updatedItems", keyValues.ToArray)
                .setFieldValue("services", o)
            End If

            keyValue = app.validContactMethod(.getFieldValue("ContactMethod"))
            ' A result of -2 is stored as 0; every other result is stored as returned.
            .setEntityKey("ContactMethod", IIf(keyValue = -2, 0, keyValue), False, "")
            .validBoolean("DoNotCall", False)
            .validBoolean("DoNotEmail", False)
            .validBoolean("DoNotMail", False)
            .validBoolean("SSOAuthenticationOff", False)
            .validBoolean("DoNotFax", False)
            .validTimeZone("TimeZoneIndex")
            .validDate("DateConverted")

            'Validate GL companies
            If .columnExists("GLCompanies") Then
                ' Semicolon-separated GL company names become the GLCompanyAccess array that
                ' updateEDI reads to set updateGLAccess.
                keyValues = New ArrayList

                For Each v In .getFieldValue("GLCompanies").Split(CChar(";"))
                    aoValue = New ASObject
                    keyValue = app.ValidGLCompany(.companyKey, v, -1)
                    If keyValue > 0 Then
                        aoValue.Add("GLCompanyKey", keyValue)
                        aoValue.Add("Selected", 1)
                        keyValues.Add(aoValue)
                    ElseIf keyValue = 0 Then
                        .addRowError("The value '" & v & "' in field GL Companies is not a valid GL Company")
                    End If
                Next
                ' Stored as a bare array, not wrapped in updatedItems like the lists above.
                .setFieldValue("GLCompanyAccess", keyValues.ToArray)
            End If
            ' Invoice emails come from three parallel semicolon lists: names, addresses and
            ' exclude-attachment flags.
            If .columnExists("InvoiceEmailName") Then
                Dim invoiceEmailNames As String() = .getFieldValue("InvoiceEmailName").Split(CChar(";"))
                Dim invoiceEmailAddresses As String() = .getFieldValue("InvoiceEmailAddress").Split(CChar(";"))
                Dim invoiceEmailExcludeAttachments As String() = .getFieldValue("InvoiceExcludeAttachment").Split(CChar(";"))
                ' The three lists must have the same count. Otherwise a row error is added and the
                ' joined value below is never built.
                If Not invoiceEmailNames.Length() = invoiceEmailAddresses.Length() Or Not invoiceEmailAddresses.Length() = invoiceEmailExcludeAttachments.Length() Then
                    .addRowError("The number of invoice email names, address and exclude attachments must be the same")
                End If
                For Each invoiceEmailName In invoiceEmailNames
                    .validNumber(100)
                Next
                For Each invoiceEmailAddress In invoiceEmailAddresses
                    .validEmail(invoiceEmailAddress)
                Next
                For Each invoiceExcludeAttachment In invoiceEmailExcludeAttachments
                    .validBoolean(invoiceExcludeAttachment, False)
                Next
                Dim allInvoiceEmails As String = String.Empty
                ' Entries are joined as "name:address:flag" separated by "|". The flag is the
                ' convertBoolean result as Int16, or 0 when the text is not a valid boolean. Two
                ' entries give "A:a@x:flag|B:b@x:flag".
                If Not .rowErrorsExist Then
                    For i = 0 To invoiceEmailNames.Length - 1
                        If i > 0 Then
                            allInvoiceEmails &= "|"
                        End If
                        Dim excludeAttachmentValue As Int16
                        If .validBoolean(invoiceEmailExcludeAttachments(i), False) Then
                            excludeAttachmentValue = CType(convertBoolean(invoiceEmailExcludeAttachments(i).Trim(), True), Int16)
                        Else
                            excludeAttachmentValue = 0
                        End If
                        allInvoiceEmails &= invoiceEmailNames(i) & ":" & invoiceEmailAddresses(i) & ":" & excludeAttachmentValue.ToString
                    Next
                    .setFieldValue("InvoiceEmails", allInvoiceEmails)
                End If
            End If
            ' Returns True only when no row error was added during preparation.
            Return Not .rowErrorsExist
        End With

    End Function

    ''' <summary>
    ''' Second import check, run on the prepared row: first and last name are required, and the row
    ''' passes only without row errors.
    ''' </summary>
    Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
        With validation
            .required("FirstName")
            .required("LastName")

            Return Not .rowErrorsExist
        End With

    End Function

End Class
End Namespace
