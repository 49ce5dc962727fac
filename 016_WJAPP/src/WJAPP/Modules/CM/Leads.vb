' Serves the lead screens of a CRM client: listing and searching leads, loading one lead with its
' custom fields and marketing lists, and creating, updating, bulk-editing, converting and deleting
' leads. It also checks imported lead rows. Request methods start with initRequest, and most then
' check a right or per-record access, run stored procedures through the shared db object, fill
' data and finish with setResponse. Some methods call others through a new RemoteObjectRequest;
' the nested initRequest takes over parms, so callers keep their own references such as lead and
' saveRequest. Each lead has three custom-field sets, for its contact, company and opportunity
' parts, loaded and saved separately through CFManager and updateCF.
Imports WJAPP.Framework
Imports GALTEVIO.Framework
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.CM

    ''' <summary>
    ''' Remote object handler for leads; it also implements IValidation, so an import can run
    ''' prepImport and validateData on its rows.
    ''' </summary>
    Public Class Leads
        Inherits GALTEVIO.Framework.RemoteObjectHandler
        Implements GALTEVIO.Framework.IValidation

        ''' <summary>
        ''' Only the second constructor sets this flag; with the parameterless constructor it stays
        ''' False.
        ''' </summary>
        Private _forAPI As Boolean = False

        ''' <summary>
        ''' Filled from the user's deleteLeads and editOtherLeads rights by delete and deleteByKey,
        ''' and public so a caller can read them after deleteByKey returns.
        ''' </summary>
        Public canDeleteLeads As Boolean
        Public canEditOthersLeads As Boolean

        Public Sub New()
        End Sub

        Public Sub New(ByVal forAPI As Boolean)
            _forAPI = forAPI
        End Sub

        ''' <summary>
        ''' Right key reported to the base handler; it is the same useLeads right that getList and
        ''' the access checks below use.
        ''' </summary>
        Protected Overrides ReadOnly Property actionRightID() As String
            Get
                Return "useLeads"
            End Get
        End Property


        ''' <summary>
        ''' Builds up to three tables in one response: searchResults when searchText is not blank,
        ''' favorites when getFavorites is 1 and recents when getRecents is 1. Any other value,
        ''' including the -1 fallback for a blank flag, leaves that table out. packageSetup runs
        ''' first and puts the listed rights and the UseLeadFolders setting into data.
        ''' </summary>
        Public Function getList(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not hasRight("useLeads") Then Return setResponseAccessDenied()

            Dim criteriaOptions As ASObject = parms("criteriaOptions")
            Dim searchText As String = OverrideBlank(criteriaOptions("searchText"))
            Dim getFavorites As Integer = OverrideBlank(criteriaOptions("getFavorites"), -1, "")
            Dim getRecents As Integer = OverrideBlank(criteriaOptions("getRecents"), -1, "")

            packageSetup(data, "", "useLeads,addLeads,viewOtherLeads,mergeLeads,foldersLeads,moveFoldersLeads,addContacts,addCompanies", "UseLeadFolders")

            If searchText.Length > 0 Then
                ' The user's viewOtherLeads right is passed to sptUserLeadListing with every
                ' search, so the same right governs all three lists.
                dt = searchLeads(searchText, userKey, hasRight("viewOtherLeads"), -1, -1)
                addTable(dt, "searchResults")
            End If

            If getFavorites = 1 Then
                ' Favorites and recents are fetched with an empty search text and -1 in the other
                ' flag, so each call asks for only one kind of list.
                dt = searchLeads("", userKey, hasRight("viewOtherLeads"), getFavorites, -1)
                addTable(dt, "favorites")
            End If

            If getRecents = 1 Then
                dt = searchLeads("", userKey, hasRight("viewOtherLeads"), -1, getRecents)
                ' DataTable has no in-place sort, so the rows are sorted through the DefaultView.
                ' ToTable then returns a new table in descending RecentSort order, and the
                ' custom-field columns below are added to that copy.
                Dim recDv As DataView = dt.DefaultView
                recDv.Sort = "RecentSort DESC"
                dt = recDv.ToTable
                ' The columns are typed ASObject so each row can hold a loaded custom-field set
                ' object rather than plain text.
                dt.Columns.Add("CF_Contact", GetType(ASObject))
                dt.Columns.Add("CF_Company", GetType(ASObject))
                dt.Columns.Add("CF_Opportunity", GetType(ASObject))
                ' Each row gets its own CFManager and three field set lookups. A null custom-field
                ' key is passed to loadCF as 0L.
                For Each dr As DataRow In dt.Rows
                    Dim cf As New GALTEVIO.Framework.CFManager
                    Dim key As Long = cf.getFieldSetKey("Contact", companyKey)
                    dr("CF_Contact") = cf.loadCF(key, OverrideNull(dr("UserCustomFieldKey"), 0L), False, userKey)
                    key = cf.getFieldSetKey("Company", companyKey)
                    dr("CF_Company") = cf.loadCF(key, OverrideNull(dr("CompanyCustomFieldKey"), 0L), False, userKey)
                    key = cf.getFieldSetKey("Lead", companyKey)
                    dr("CF_Opportunity") = cf.loadCF(key, OverrideNull(dr("OppCustomFieldKey"), 0L), False, userKey)
                Next
                addTable(dt, "recents")
            End If

            Return setResponse()

        End Function

        ''' <summary>
        ''' Shared query behind getList. RemoveParameters clears whatever the previous db call left
        ''' before the six parameters are added. The result is also assigned to dt, the same member
        ''' getList writes.
        ''' </summary>
        Private Function searchLeads(ByVal SearchText As String, ByVal UserKey As Long, ByVal ViewOtherLeads As Boolean, ByVal IsFavorite As Integer, ByVal IsRecent As Integer) As DataTable
            db.RemoveParameters(False)
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@Search", DBValue(SearchText))
            db.AddParameter("@UserKey", DBValue(UserKey, 0))
            db.AddParameter("@ViewOtherLeads", ViewOtherLeads)
            db.AddParameter("@IsFavorite", DBValue(IsFavorite, -1))
            db.AddParameter("@IsRecent", DBValue(IsRecent, -1))
            dt = db.ExecuteDataTable("sptUserLeadListing")
            Return dt
        End Function

        ''' <summary>
        ''' Defaults for a new lead are the first row of the company's stage list and the first row
        ''' of its status list. If a list is empty, its key is simply absent from defaults, so the
        ''' client must handle a missing LeadStage or LeadStatus. No right is checked beyond
        ''' initRequest.
        ''' </summary>
        Public Function getDefaults(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            Dim defaults As New ASObject

            db.RemoveParameters(False)
            db.AddParameter("@CompanyKey", companyKey)
            dt = db.ExecuteDataTable("sptLeadStageGetList")
            If dt.Rows.Count > 0 Then defaults.Add("LeadStage", getASObjectFromDataRow(dt.Rows(0)))

            db.RemoveParameters(False)
            db.AddParameter("@CompanyKey", companyKey)
            dt = db.ExecuteDataTable("sptLeadStatusGetList")
            If dt.Rows.Count > 0 Then defaults.Add("LeadStatus", getASObjectFromDataRow(dt.Rows(0)))

            data.Add("defaults", defaults)
            Return setResponse()
        End Function

        ''' <summary>
        ''' Order matters here. checkAccess guards the key. packageSetup must run before the rights
        ''' tests below, because they read data("init")("rights"). The viewOtherLeads test comes
        ''' only after the lead is in data, because it compares the row's OwnerKey with the current
        ''' user.
        ''' </summary>
        Public Function loadLead(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            ' A blank userLeadKey becomes 0 through OverrideBlank's fallback argument and then
            ' goes through checkAccess like any other key.
            Dim userLeadKey As Long = OverrideBlank(parms("userLeadKey"), 0, "")
            If Not checkAccess("tUserLead", userLeadKey, "useLeads") Then Return setResponseAccessDenied()
            packageSetup(data, "", "addCompanies,addContacts,deleteLeads,viewOtherLeads,editOtherLeads,useActivities,adminsetup_glcompanyaccess", "UseLeadFolders,UseContactFolders,UseCompanyFolders,UseOppFolders,UseActivityFolders,ShowICTSetup,RestrictToGLCompany")

            db.RemoveParameters(False)
            db.AddParameter("@UserLeadKey", userLeadKey)
            db.AddParameter("@OwnerUserKey", userKey)
            Dim ds As DataSet = db.ExecuteDataset("sptUserLeadGet")

            ' An empty result is reported as access denied, so a missing lead and a forbidden one
            ' look the same to the client.
            If Not db.Populated Then Return setResponseAccessDenied()

            ' Table 0 holds the single lead row and table 1 its addresses. TimeZoneDescription is
            ' written into the row before the row is converted, and a null TimeZoneIndex is looked
            ' up as 35.
            Dim dr As DataRow = ds.Tables(0).Rows(0)
            Dim tz As New TimeZoneUtil
            dr("TimeZoneDescription") = tz.TimeZoneName(OverrideNull(dr("TimeZoneIndex"), 35))
            data("lead") = getASObjectFromDataRow(dr)
            data("addressList") = ds.Tables(1)

            db.RemoveParameters(False)
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@Entity", "tUserLead")
            db.AddParameter("@EntityKey", userLeadKey)
            ' Marketing lists the lead belongs to, returned as the groups table.
            addTable(db.ExecuteDataTable("sptMarketingListGetEntity"), "groups")

            Dim cf As New GALTEVIO.Framework.CFManager
            Dim key As Long = cf.getFieldSetKey("Contact", companyKey)
            ' The custom-field loads read their key columns from the converted ASObject, using 0
            ' when a column is null.
            data("lead")("CF_Contact") = cf.loadCF(key, OverrideNull(data("lead")("UserCustomFieldKey"), 0), False, userKey)
            key = cf.getFieldSetKey("Company", companyKey)
            data("lead")("CF_Company") = cf.loadCF(key, OverrideNull(data("lead")("CompanyCustomFieldKey"), 0), False, userKey)
            key = cf.getFieldSetKey("Lead", companyKey)
            data("lead")("CF_Opportunity") = cf.loadCF(key, OverrideNull(data("lead")("OppCustomFieldKey"), 0), False, userKey)

            ' A user without viewOtherLeads may open only leads whose OwnerKey equals their own
            ' user key. Everything loaded above is dropped by returning access denied.
            If Not data("init")("rights")("viewOtherLeads") And data("lead")("OwnerKey") <> userKey Then Return setResponseAccessDenied()

            ' Non-owners without editOtherLeads still see the lead, but flagged readOnly; owners
            ' are never flagged here. canDelete below depends only on the deleteLeads right, while
            ' deleteByKey also checks ownership, so canDelete can be True for a lead that
            ' deleteByKey refuses.
            If Not data("init")("rights")("editOtherLeads") And data("lead")("OwnerKey") <> userKey Then data("lead")("readOnly") = True
            If data("init")("rights")("deleteLeads") Then
                data("lead")("canDelete") = True
            Else
                data("lead")("canDelete") = False
            End If

            ' Records the visit in app history. The label is the first and last name, and
            ' CompanyName is passed as OverrideBlank's second argument, the fallback for that
            ' label.
            logAppHistory(companyKey, userKey, "Leads", "cm.leads.edit", userLeadKey, OverrideBlank(OverrideNull(data("lead")("FirstName")) & " " & OverrideNull(data("lead")("LastName")), OverrideNull(data("lead")("CompanyName"))), "", "i-avatar")

            Return setResponse()
        End Function

        Public Function getLeadbasic(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim userLeadKey As Long = OverrideBlank(parms("userLeadKey"), 0, "")
            If Not checkAccess("tUserLead", userLeadKey, "useLeads") Then Return setResponseAccessDenied()

            db.RemoveParameters(False)
            db.AddParameter("@UserLeadKey", userLeadKey)
            db.AddParameter("@AllDetails", 0)
            Dim ds As DataSet = db.ExecuteDataset("sptUserLeadGet")
            Dim dt As DataTable = ds.Tables(0)
            If dt.Rows.Count > 0 Then
                Dim cf As New GALTEVIO.Framework.CFManager
                Dim dr As DataRow = dt.Rows(0)
                ' Both the raw table and the converted ASObject are returned; only the ASObject
                ' gets the three custom-field sets.
                data.Add("tUserLead", dt)
                data("lead") = getASObjectFromDataRow(dr)
                Dim key As Long = cf.getFieldSetKey("Contact", companyKey)
                data("lead")("CF_Contact") = cf.loadCF(key, OverrideNull(data("lead")("UserCustomFieldKey"), 0), False, userKey)
                key = cf.getFieldSetKey("Company", companyKey)
                data("lead")("CF_Company") = cf.loadCF(key, OverrideNull(data("lead")("CompanyCustomFieldKey"), 0), False, userKey)
                key = cf.getFieldSetKey("Lead", companyKey)
                data("lead")("CF_Opportunity") = cf.loadCF(key, OverrideNull(data("lead")("OppCustomFieldKey"), 0), False, userKey)

            End If

            Return response
        End Function

        ''' <summary>
        ''' Reuses Desktop.loadTimeZones and repackages its rows into a lookup list built from the
        ''' standardName and index columns; initUpdateMultiple repeats the same steps.
        ''' </summary>
        Public Function loadTimeZones(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            Dim helper As New Desktop
            Dim tzResponse As ASObject = helper.loadTimeZones(request)
            Dim timeZones As Array = tzResponse("data")("TimeZones")("rows")
            data("TimeZones") = WJAPP.Framework.LookupUtils.packageLookupList(timeZones, "standardName", "index")
            Return setResponse()
        End Function

        ''' <summary>
        ''' Prepares the add-lead form. It requires addLeads, returns the settings the form uses,
        ''' and builds an empty lead whose three custom-field sets are loaded for record 0 with True
        ''' as the third loadCF argument, where the load methods above pass False.
        ''' </summary>
        Public Function loadAddLead(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then Return response
            If Not hasRight("addLeads") Then Return setResponseAccessDenied()

            packageSetup(data, "", "adminsetup_glcompanyaccess", "UseLeadFolders,ShowICTSetup,RestrictToGLCompany,RequireGLCompany,DefaultGLCompanyKey,UseGLCompany,RequireGLCompany")
            data("lead") = New ASObject

            Dim cf As New GALTEVIO.Framework.CFManager
            Dim key As Long = cf.getFieldSetKey("Contact", companyKey)
            data("lead")("CF_Contact") = cf.loadCF(key, 0, True, userKey)
            key = cf.getFieldSetKey("Company", companyKey)
            data("lead")("CF_Company") = cf.loadCF(key, 0, True, userKey)
            key = cf.getFieldSetKey("Lead", companyKey)
            data("lead")("CF_Opportunity") = cf.loadCF(key, 0, True, userKey)

            'integration GL Companies - default value
            Dim glCompanyKey As Long = OverrideBlank(GetGLCompanyKey(companyKey, userKey), 0)
            ' A default GL company key of 0 or less leaves the lead without GL fields. When the
            ' key is positive but no row is found, only GLCompanyKey is set and the ID and name
            ' stay absent.
            If glCompanyKey > 0 Then
                data("lead")("GLCompanyKey") = glCompanyKey
                Dim drGLComp As DataRow = GetGLCompanyRow(glCompanyKey)
                If Not drGLComp Is Nothing Then
                    data("lead")("GLCompanyID") = OverrideNull(drGLComp("GLCompanyID"), "")
                    data("lead")("GLCompanyName") = OverrideNull(drGLComp("GLCompanyName"), "")
                End If
            End If

            Return setResponse()

        End Function

        Public Function saveNewLead(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            ' lead keeps a reference to this request's parms, so it stays usable after the nested
            ' updateCF calls run initRequest on their own requests.
            Dim lead As ASObject = parms
            If Not hasRight("addLeads") Then Return setResponseAccessDenied()

            Dim f As New GALTEVIO.Framework.Functions
            Dim dr As DataRow = f.GetUserRow(userKey)

            db.RemoveParameters(False)
            db.AddParameter("@UserLeadKey", 0)
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@FirstName", DBValue(lead("FirstName")))
            db.AddParameter("@MiddleName", DBNull.Value)
            db.AddParameter("@LastName", DBValue(lead("LastName")))
            db.AddParameter("@Salutation", DBNull.Value)
            db.AddParameter("@Phone1", DBValue(lead("Phone1")))
            db.AddParameter("@Phone2", DBNull.Value)
            db.AddParameter("@Cell", DBNull.Value)
            db.AddParameter("@Fax", DBNull.Value)
            db.AddParameter("@Pager", DBNull.Value)
            db.AddParameter("@Title", DBValue(lead("Title")))
            db.AddParameter("@Email", DBValue(lead("Email")))
            db.AddParameter("@CompanyName", DBValue(lead("CompanyName")))
            db.AddParameter("@CompanyPhone", DBValue(lead("CompanyPhone")))
            db.AddParameter("@CompanyFax", DBValue(lead("CompanyFax")))
            db.AddParameter("@CompanyWebsite", DBValue(lead("CompanyWebsite")))
            db.AddParameter("@CompanySourceKey", DBNull.Value)
            db.AddParameter("@CompanyTypeKey", DBNull.Value)
            db.AddParameter("@OppSubject", DBValue(lead("OppSubject")))
            db.AddParameter("@OppAmount", OverrideBlank(lead("OppAmount"), 0.0, "", 2))
            db.AddParameter("@OppProjectTypeKey", DBNull.Value)
            db.AddParameter("@OppDescription", OverrideBlank(lead("OppDescription")))
            db.AddParameter("@ContactMethod", DBNull.Value)
            db.AddParameter("@DoNotCall", 0)
            db.AddParameter("@DoNotEmail", 0)
            db.AddParameter("@DoNotMail", 0)
            db.AddParameter("@DoNotFax", 0)
            db.AddParameter("@Active", 1)
            db.AddParameter("@UserCustomFieldKey", DBNull.Value)
            db.AddParameter("@CompanyCustomFieldKey", DBNull.Value)
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@TimeZoneIndex", DBNull.Value)
            db.AddParameter("@OwnerKey", userKey)
            ' Missing folder and GL company keys go through DBValue with 0 as its second argument,
            ' the same pattern updateLead uses for every key column.
            db.AddParameter("@CMFolderKey", DBValue(lead("CMFolderKey"), 0))
            db.AddParameter("@Department", DBNull.Value)
            db.AddParameter("@UserRole", DBNull.Value)
            db.AddParameter("@Assistant", DBNull.Value)
            db.AddParameter("@AssistantPhone", DBNull.Value)
            db.AddParameter("@AssistantEmail", DBNull.Value)
            db.AddParameter("@Birthday", DBNull.Value)
            db.AddParameter("@SpouseName", DBNull.Value)
            db.AddParameter("@Children", DBNull.Value)
            db.AddParameter("@Anniversary", DBNull.Value)
            db.AddParameter("@Hobbies", DBNull.Value)
            db.AddParameter("@Comments", DBNull.Value)
            db.AddParameter("@GLCompanyKey", DBValue(lead("GLCompanyKey"), 0))

            db.ExecNonQuery("sptUserLeadUpdate")
            ' The procedure's return value is the new lead key, used for the address, the custom
            ' fields and the reply.
            Dim userLeadKey As Long = db.ReturnValue

            ' An address record is created only when at least one of the seven address fields is
            ' not blank. For example, a lead with only City filled in still gets a Default
            ' Address, while a lead with none of them is saved without one.
            If OverrideBlank(lead("Address1"), "").Length > 0 Or OverrideBlank(lead("Address2"), "").Length > 0 Or OverrideBlank(lead("Address3"), "").Length > 0 Or OverrideBlank(lead("City"), "").Length > 0 Or OverrideBlank(lead("State"), "").Length > 0 Or OverrideBlank(lead("PostalCode"), "").Length > 0 Or OverrideBlank(lead("Country"), "").Length > 0 Then
                ' These four values tie the address to the new lead and mark it active. They are
                ' written before Address.updateData runs on request, which carries the same
                ' parameters.
                lead("EntityKey") = userLeadKey
                lead("Entity") = "tUserLead"
                lead("Active") = 1
                lead("AddressName") = "Default Address"

                Dim address As New Address
                address.updateData(request)
            End If

            'add company cf
            Dim cfr As New RemoteObjectRequest(companyKey, userKey)
            ' Company custom fields are saved only when checkCompany is 1, and opportunity ones
            ' only when checkOpportunity is 1. cfr is reused, so clearParams runs before each set
            ' of parameters is filled.
            If OverrideBlank(lead("checkCompany"), 0L, "") = 1 Then
                cfr.clearParams()
                cfr("parameters")("UserLeadKey") = userLeadKey
                cfr("parameters")("Entity") = "tUserLeadCompany"
                cfr("parameters")("CF") = lead("CF_Company")
                ' updateCF runs as a remote request, so it repeats initRequest and checkAccess on
                ' the new key. A validation failure there writes errors into response instead of
                ' throwing, and this method carries on.
                updateCF(cfr)
            End If

            'add contact cf
            cfr.clearParams()
            ' Contact custom fields are saved for every new lead, with no flag to switch them off.
            cfr("parameters")("UserLeadKey") = userLeadKey
            cfr("parameters")("Entity") = "tUserLeadContact"
            cfr("parameters")("CF") = lead("CF_Contact")
            updateCF(cfr)

            'add opportunity cf
            If OverrideBlank(lead("checkOpportunity"), 0L, "") = 1 Then
                cfr.clearParams()
                cfr("parameters")("UserLeadKey") = userLeadKey
                cfr("parameters")("Entity") = "tUserLeadOpportunity"
                cfr("parameters")("CF") = lead("CF_Opportunity")
                updateCF(cfr)
            End If


            data("UserLeadKey") = userLeadKey

            Return setResponse()


        End Function

        ''' <summary>
        ''' Saves every editable lead column through sptUserLeadUpdate, using the key taken from
        ''' parms("lead"). The guard here is checkAccess on that key with useLeads; OwnerKey is
        ''' taken from the request like the other columns.
        ''' </summary>
        Public Function updateLead(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            Dim lead As ASObject = parms("lead")

            ' A blank or missing UserLeadKey becomes 0 through OverrideBlank's fallback before
            ' checkAccess.
            Dim userLeadKey As Long = OverrideBlank(lead("UserLeadKey"), 0, "")
            If Not checkAccess("tUserLead", userLeadKey, "useLeads") Then Return setResponseAccessDenied()

            Dim f As New GALTEVIO.Framework.Functions
            Dim dbu As New GALTEVIO.Framework.DBSession
            dbu.Load("user", userKey)

            db.RemoveParameters(False)
            db.AddParameter("@UserLeadKey", userLeadKey)
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@FirstName", DBValue(lead("FirstName")))
            db.AddParameter("@MiddleName", DBValue(lead("MiddleName")))
            db.AddParameter("@LastName", DBValue(lead("LastName")))
            db.AddParameter("@Salutation", DBValue(lead("Salutation")))
            db.AddParameter("@Phone1", DBValue(lead("Phone1")))
            db.AddParameter("@Phone2", DBValue(lead("Phone2")))
            db.AddParameter("@Cell", DBValue(lead("Cell")))
            db.AddParameter("@Fax", DBValue(lead("Fax")))
            db.AddParameter("@Pager", DBValue(lead("Pager")))
            db.AddParameter("@Title", DBValue(lead("Title")))
            db.AddParameter("@Email", DBValue(lead("Email")))
            db.AddParameter("@CompanyName", DBValue(lead("CompanyName")))
            db.AddParameter("@CompanyPhone", DBValue(lead("CompanyPhone")))
            db.AddParameter("@CompanyFax", DBValue(lead("CompanyFax")))
            db.AddParameter("@CompanyWebsite", DBValue(lead("CompanyWebsite")))
            db.AddParameter("@CompanySourceKey", DBValue(lead("CompanySourceKey"), 0))
            db.AddParameter("@CompanyTypeKey", DBValue(lead("CompanyTypeKey"), 0))
            db.AddParameter("@OppSubject", DBValue(lead("OppSubject")))
            db.AddParameter("@OppAmount", OverrideBlank(lead("OppAmount"), 0.0, "", 2))
            db.AddParameter("@OppProjectTypeKey", DBValue(lead("OppProjectTypeKey"), 0))
            db.AddParameter("@OppDescription", OverrideBlank(lead("OppDescription")))
            ' The contact method and do-not flags fall back to 0 and Active to 1 when blank,
            ' matching the values saveNewLead sends.
            db.AddParameter("@ContactMethod", OverrideBlank(lead("ContactMethod"), 0, ""))
            db.AddParameter("@DoNotCall", OverrideBlank(lead("DoNotCall"), 0, ""))
            db.AddParameter("@DoNotEmail", OverrideBlank(lead("DoNotEmail"), 0, ""))
            db.AddParameter("@DoNotMail", OverrideBlank(lead("DoNotMail"), 0, ""))
            db.AddParameter("@DoNotFax", OverrideBlank(lead("DoNotFax"), 0, ""))
            db.AddParameter("@Active", OverrideBlank(lead("Active"), 1, ""))
            db.AddParameter("@UserCustomFieldKey", DBValue(lead("UserCustomFieldKey"), 0))
            db.AddParameter("@CompanyCustomFieldKey", DBValue(lead("CompanyCustomFieldKey"), 0))
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@TimeZoneIndex", DBValue(lead("TimeZoneIndex"), 0))
            db.AddParameter("@OwnerKey", DBValue(lead("OwnerKey"), 0))
            db.AddParameter("@CMFolderKey", DBValue(lead("CMFolderKey"), 0))
            db.AddParameter("@Department", DBValue(lead("Department")))
            db.AddParameter("@UserRole", DBValue(lead("UserRole")))
            db.AddParameter("@Assistant", DBValue(lead("Assistant")))
            db.AddParameter("@AssistantPhone", DBValue(lead("AssistantPhone")))
            db.AddParameter("@AssistantEmail", DBValue(lead("AssistantEmail")))
            ' Dates go through DBDateValue instead of DBValue.
            db.AddParameter("@Birthday", DBDateValue(lead("Birthday")))
            db.AddParameter("@SpouseName", DBValue(lead("SpouseName")))
            db.AddParameter("@Children", DBValue(lead("Children")))
            db.AddParameter("@Anniversary", DBDateValue(lead("Anniversary")))
            db.AddParameter("@Hobbies", DBValue(lead("Hobbies")))
            db.AddParameter("@Comments", DBValue(lead("Comments")))
            db.AddParameter("@GLCompanyKey", DBValue(lead("GLCompanyKey"), 0))

            db.ExecNonQuery("sptUserLeadUpdate")
            ' The key used for the groups and the reply is the procedure's return value, not the
            ' key from the request.
            Dim lkey As Long = db.ReturnValue
            'update the user's groups if necessary
            If parms.ContainsKey("groups") Then
                ' When groups is present, each item is written separately by updateGroups; when it
                ' is absent, marketing-list membership stays as it was.
                updateGroups(lkey, parms("groups"))
            End If

            data("UserLeadKey") = lkey
            Return setResponse()
        End Function

        ''' <summary>
        ''' Fills gaps in toLead from fromLead: a value is copied only when the target field is
        ''' DBNull, so existing target values are kept. For example, fromLead Phone1 "555" with
        ''' toLead Phone1 DBNull gives toLead Phone1 "555", while a toLead Phone1 of "123" stays
        ''' "123". Changes are made on the toLead object itself.
        ''' </summary>
        Public Sub mergeLead(ByRef fromLead As ASObject, ByRef toLead As ASObject)
            For Each l As DictionaryEntry In fromLead
                Select Case l.Key
                    'there will be cases where we won't merge specific column 
                    'example: Custom Field or GL Company, etc
                    Case "AddressKey", "HomeAddressKey", "OtherAddressKey", "UserCustomFieldKey", "CompanyCustomFieldKey", "OppCustomFieldKey"
                    ' The address and custom-field key columns listed above are never copied, so
                    ' toLead keeps its own references even when they are DBNull.
                    Case Else
                        If IsDBNull(toLead(l.Key)) Then toLead(l.Key) = fromLead(l.Key)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Saves a lead together with up to three addresses and three custom-field sets in one
        ''' call. The lead goes through updateLead; addresses and custom fields are written only
        ''' while errorsExist is False. The reply is updateLead's response with leadKey added.
        ''' </summary>
        Public Function updateEDI(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim addr As New Address

            Dim r As New RemoteObjectRequest(companyKey, userKey)
            Dim saveRequest As ASObject = parms
            Dim lead As ASObject = parms("lead")
            r.addParam("lead", lead)
            ' Marketing-list changes arrive as lead.marketingLists.updatedItems and become the
            ' groups parameter that updateLead hands to updateGroups.
            If Not IsNothing(lead("marketingLists")) Then r.addParam("groups", lead("marketingLists")("updatedItems"))

            ' updateLead runs initRequest on r, so parms afterwards belongs to r; parms is
            ' restored from saveRequest below, before the address objects are read.
            response = updateLead(r)

            ' If updateLead was denied or failed, UserLeadKey is blank and the key becomes 0.
            Dim userLeadKey As Long = OverrideBlank(response("data")("UserLeadKey"), 0, "")

            parms = saveRequest
            If Not errorsExist Then

                ' Each address object becomes r's parameters, with Entity tUserLead, the lead key
                ' and an AddressType of 2 for home, 1 for business or 3 for other. The lead's
                ' HomeAddressKey, AddressKey or OtherAddressKey, when present, is first copied
                ' onto the address as AddressKey.
                If parms.ContainsKey("homeAddress") Then

                    If parms("lead").ContainsKey("HomeAddressKey") Then parms("homeAddress")("AddressKey") = parms("lead")("HomeAddressKey")
                    r("parameters") = parms("homeAddress")
                    r("parameters")("Entity") = "tUserLead"
                    r("parameters")("EntityKey") = userLeadKey
                    r("parameters")("AddressType") = 2
                    addr.updateData(r)

                End If

                If parms.ContainsKey("businessAddress") Then

                    If parms("lead").ContainsKey("AddressKey") Then parms("businessAddress")("AddressKey") = parms("lead")("AddressKey")
                    r("parameters") = parms("businessAddress")
                    r("parameters")("Entity") = "tUserLead"
                    r("parameters")("EntityKey") = userLeadKey
                    r("parameters")("AddressType") = 1
                    addr.updateData(r)

                End If

                If parms.ContainsKey("otherAddress") Then

                    If parms("lead").ContainsKey("OtherAddressKey") Then parms("otherAddress")("AddressKey") = parms("lead")("OtherAddressKey")
                    r("parameters") = parms("otherAddress")
                    r("parameters")("Entity") = "tUserLead"
                    r("parameters")("EntityKey") = userLeadKey
                    r("parameters")("AddressType") = 3
                    addr.updateData(r)

                End If

            End If

            ' CF1 maps to the company set, CF2 to the contact set and CF3 to the opportunity set,
            ' and all three are saved on each call. errorsExist is tested again because an address
            ' update may have added errors.
            If Not errorsExist Then

                r.clearParams()
                r("parameters")("UserLeadKey") = userLeadKey
                r("parameters")("Entity") = "tUserLeadCompany"
                r("parameters")("CF") = lead("CF1")
                updateCF(r)

                r.clearParams()
                r("parameters")("UserLeadKey") = userLeadKey
                r("parameters")("Entity") = "tUserLeadContact"
                r("parameters")("CF") = lead("CF2")
                updateCF(r)

                r.clearParams()
                r("parameters")("UserLeadKey") = userLeadKey
                r("parameters")("Entity") = "tUserLeadOpportunity"
                r("parameters")("CF") = lead("CF3")
                updateCF(r)

            End If

            ' Added at the top level of the response, next to the UserLeadKey that updateLead put
            ' into data.
            response.Add("leadKey", userLeadKey)

            Return response

        End Function

        ''' <summary>
        ''' Writes one marketing-list membership per group through sptMarketingListListUpdate, with
        ''' Selected falling back to 0 when blank. An empty array writes nothing. Parameters are
        ''' cleared at the top of each pass because db is shared.
        ''' </summary>
        Private Sub updateGroups(ByVal userLeadKey As Long, ByVal groups As Array)
            For Each group As ASObject In groups
                db.RemoveParameters(False)
                db.AddParameter("@MarketingListKey", group("MarketingListKey"))
                db.AddParameter("@Entity", "tUserLead")
                db.AddParameter("@EntityKey", userLeadKey)
                db.AddParameter("@Selected", OverrideBlank(group("Selected"), 0, ""))
                db.AddParameter("@UserKey", userKey)
                db.ExecNonQuery("sptMarketingListListUpdate")
            Next
        End Sub

        ''' <summary>
        ''' Validates the CF set before saving it under the given Entity name and lead key. On
        ''' failure nothing is saved and the CFManager errors are placed in response("errors").
        ''' Callers in this class pass tUserLeadCompany, tUserLeadContact or tUserLeadOpportunity as
        ''' Entity.
        ''' </summary>
        Public Function updateCF(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim entityKey As Long = OverrideBlank(parms("UserLeadKey"), 0, "")
            If Not checkAccess("tUserLead", entityKey, "useLeads") Then Return setResponseAccessDenied()

            Dim cm As New GALTEVIO.Framework.CFManager
            If cm.validate(parms("CF"), False) Then
                cm.save(parms("CF"), parms("Entity"), entityKey, userKey)
            Else
                response("errors") = cm.errors.ToArray
            End If

            Return setResponse()
        End Function

        ''' <summary>
        ''' Supplies the bulk-edit form with the time zone lookup and the company's marketing lists;
        ''' Groups is left out when the list query returns no rows.
        ''' </summary>
        Public Function initUpdateMultiple(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim helper As New Desktop
            Dim tzResponse As ASObject = helper.loadTimeZones(request)

            Dim timeZones As Array = tzResponse("data")("TimeZones")("rows")
            data("TimeZones") = WJAPP.Framework.LookupUtils.packageLookupList(timeZones, "standardName", "index")

            db.RemoveParameters(False)
            db.AddParameter("@CompanyKey", companyKey)
            Dim grpTable As DataTable = db.ExecuteDataTable("sptMarketingListGetList")
            If db.Populated Then data("Groups") = grpTable

            Return setResponse()
        End Function

        ''' <summary>
        ''' Applies one set of changes to many leads. Access is checked for every key first, then
        ''' ownership when editOtherLeads is missing. A single UPDATE then sets the selected
        ''' columns, and finally marketing-list memberships are added per lead. Any exception inside
        ''' becomes a row error, and the method still returns setResponse.
        ''' </summary>
        Public Function updateMultiple(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Try


                Dim options As ASObject = parms("options")
                ' A missing keys value becomes "0", so the IN lists below are never empty.
                Dim keys As String = OverrideBlank(parms("keys"), "0")
                Dim keyArray As Array = keys.Split(",")

                Dim accessDenied As Boolean = False

                Dim safeKeys As New List(Of String)
                ' The loop variable is typed Long, so each split piece is converted to a number;
                ' text that cannot convert throws and is reported by the Catch below. A single key
                ' without access denies the whole request before anything is changed.
                For Each Key As Long In keyArray
                    If Not checkAccess("tUserLead", Key) Then Return setResponseAccessDenied()
                    safeKeys.Add(Key.ToString(System.Globalization.CultureInfo.InvariantCulture))
                Next
                ' keys is rebuilt from the converted numbers, formatted with the invariant
                ' culture, so the IN lists contain only those digits; for example "12,07" becomes
                ' "12,7".
                keys = String.Join(",", safeKeys)

                Dim ssql As String = "SELECT OwnerKey, CMFolderKey FROM tUserLead WHERE UserLeadKey in (" & keys & ")"
                Dim dv As DataView = db.ExecuteDataView(CommandType.Text, ssql)

                ' Without editOtherLeads, the rows are filtered to those owned by someone else,
                ' and any such row stops the whole update with error -200 before anything is
                ' written.
                If Not hasRight("editOtherLeads") Then

                    dv.RowFilter = "OwnerKey <> " & userKey
                    If dv.Count > 0 Then
                        appendError("-200", "row")
                        Return setResponse()
                    End If

                End If

                ' sets collects comma-separated column assignments, one per enabled change flag,
                ' and the first one has no leading comma. For example, changeCompanyName plus
                ' changeLeadFolder gives "CompanyName = ..., CMFolderKey = ...".
                Dim sets As String = ""

                If CBool(options("changeContactOwner")) Then

                    sets &= "OwnerKey = " & SQLValue(options("OwnerKey"))

                End If

                If CBool(options("changeCompanyName")) Then

                    If sets.Length > 0 Then sets &= ", "
                    sets &= "CompanyName = " & SQLValueSafe(options("CompanyName"), True)

                End If

                If CBool(options("changeContactMethod")) Then

                    If sets.Length > 0 Then sets &= ", "
                    ' Changing the contact method always rewrites all four do-not flags as well,
                    ' each 0 when blank.
                    sets &= "ContactMethod = " & SQLValue(options("ContactMethodKey"), 0)
                    sets &= ", DoNotCall = " & CInt(OverrideBlank(options("DoNotCall"), 0, ""))
                    sets &= ", DoNotEmail = " & CInt(OverrideBlank(options("DoNotEmail"), 0, ""))
                    sets &= ", DoNotFax = " & CInt(OverrideBlank(options("DoNotFax"), 0, ""))
                    sets &= ", DoNotMail = " & CInt(OverrideBlank(options("DoNotMail"), 0, ""))

                End If

                If CBool(options("changeLeadFolder")) Then

                    If sets.Length > 0 Then sets &= ", "
                    sets &= "CMFolderKey = " & SQLValue(options("CMFolderKey"), 0)

                End If

                If CBool(options("changeGLCompanyAccess")) Then

                    ' GL company and time zone change only when a positive key is given; a blank
                    ' or 0 value skips the column even when its flag is set.
                    If OverrideBlank(options("GLCompanyKey"), 0, "") > 0 Then
                        If sets.Length > 0 Then sets &= ", "
                        sets &= "GLCompanyKey = " & SQLValue(options("GLCompanyKey"), 0)

                    End If
                End If

                If options("changeTimeZone") And OverrideNull(options("TimeZoneIndex"), 0L) > 0 Then

                    If sets.Length > 0 Then sets &= ", "
                    sets &= "TimeZoneIndex = " & SQLValue(options("TimeZoneIndex"), 0)

                End If

                If CBool(options("changeCompanyType")) Then

                    If sets.Length > 0 Then sets &= ", "
                    sets &= "CompanyTypeKey = " & SQLValue(options("CompanyTypeKey"))

                End If

                If CBool(options("changeCompanySource")) Then

                    If sets.Length > 0 Then sets &= ", "
                    sets &= "CompanySourceKey = " & SQLValue(options("CompanySourceKey"))

                End If

                If CBool(options("changeProjectType")) Then

                    If sets.Length > 0 Then sets &= ", "
                    sets &= "OppProjectTypeKey = " & SQLValue(options("OppProjectTypeKey"))

                End If

                If CBool(options("changeActive")) Then

                    If sets.Length > 0 Then sets &= ", "
                    sets &= "Active = " & SQLValue(options("Active"), 0)

                End If

                ' With no column flags set, no UPDATE runs, and only marketing groups can still
                ' change.
                If sets.Length > 0 Then

                    db.RemoveParameters(False)
                    db.ExecNonQuery(CommandType.Text, "UPDATE tUserLead SET " & sets & " WHERE UserLeadKey IN (" & keys & ")", True)

                End If

                ' For each lead key and each group marked added = 1, membership is written with
                ' Selected set to ChangeMode, which is 1 when blank; other groups are left alone.
                ' With 3 leads and 2 added groups this makes 6 procedure calls.
                If CBool(options("changeMarketingGroups")) Then

                    Dim groups As Array = parms("groups")
                    Dim changeMode As Short = OverrideBlank(options("ChangeMode"), 1, "")
                    If groups.Length > 0 Then

                        For Each Key As Object In keyArray

                            For Each grpitem As ASObject In groups

                                If grpitem("added") = 1 Then    'Adding to selected marketing lists

                                    db.RemoveParameters(False)
                                    db.AddParameter("@MarketingListKey", grpitem("MarketingListKey"))
                                    db.AddParameter("@Entity", "tUserLead")
                                    db.AddParameter("@EntityKey", Key)
                                    db.AddParameter("@Selected", changeMode)
                                    db.AddParameter("@UserKey", userKey)
                                    db.ExecNonQuery("sptMarketingListListUpdate")

                                End If

                            Next

                        Next

                    End If

                End If

            Catch ex As Exception

                ' The exception message reaches the client as a row error. Statements that already
                ' ran before the exception are not undone here.
                appendError(ex.Message, "row")

            End Try

            Return setResponse()

        End Function

        ''' <summary>
        ''' Returns one page of the lead's diary entries, with the unread count, a hasMore flag and
        ''' echoes of firstLoad and of whether a search text was given. Both useLeads and
        ''' useActivities are passed to checkAccess.
        ''' </summary>
        Public Function getConversations(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            Dim userLeadKey As Integer = CInt(OverrideBlank(parms("userLeadKey")))
            If Not checkAccess("tUserLead", userLeadKey, "useLeads,useActivities", False) Then Return setResponseAccessDenied()

            Dim conversationsUnread As Integer = 0

            ' conversationsMax is a Byte, so the requested page size must lie between 0 and 255;
            ' it is 10 when blank.
            Dim conversationsMax As Byte = OverrideBlank(parms("conversationsMax"), 10, "")
            Dim conversationsLength As Integer = 0

            Dim conversationsHasMore As Boolean

            Dim searchTerm = OverrideBlank(parms("searchText"))
            Dim firstLoad = OverrideBlank(parms("firstLoad"), False, "")

            Dim isSearch As Boolean = False
            If searchTerm.Length > 0 Then isSearch = True

            data.Add("conversations", getConversations(userLeadKey, conversationsUnread, conversationsMax, conversationsLength, conversationsHasMore, searchTerm))
            data.Add("conversationsHasMore", conversationsHasMore)
            data.Add("conversationsUnread", conversationsUnread)
            data.Add("firstLoad", firstLoad)
            data.Add("isSearch", isSearch)

            Return setResponse()

        End Function

        ''' <summary>
        ''' getDiary fills conversationsUnread and conversationsLength by reference. hasMore is True
        ''' when conversationsLength exceeds conversationsMax: max 10 with length 14 gives True, and
        ''' length 10 gives False.
        ''' </summary>
        Private Function getConversations(ByVal userLeadKey As Long, ByRef conversationsUnread As Integer _
        , ByVal conversationsMax As Byte, ByRef conversationsLength As Integer, ByRef conversationsHasMore As Boolean, Optional ByVal searchTerm As String = "") As Array

            Dim conversationsArray As ArrayList = CommonObjects.ActivityCore.getDiary(companyKey, userKey, "tUserLead", userLeadKey, conversationsUnread, conversationsMax, conversationsLength, searchTerm)
            conversationsHasMore = IIf(conversationsMax < conversationsLength, True, False)

            Return conversationsArray.ToArray
        End Function


        ''' <summary>
        ''' Converts a lead into contact, company, opportunity and activity records with one
        ''' sptUserLeadConvert call. It then logs the event, refreshes the activity or sends a
        ''' notification for it, and optionally mails the owner. Nothing runs when UserLeadKey is 0
        ''' or less, and the reply carries the new keys.
        ''' </summary>
        Public Function convert(ByVal request As ASObject) As ASObject

            If Not initRequest(request) Then Return response

            Dim conversion As ASObject = parms("convert")

            If Not checkAccess("tUserLead", OverrideBlank(conversion("UserLeadKey"), 0, "")) Then Return setResponseAccessDenied()

            Dim f As New GALTEVIO.Framework.Functions
            Dim dbu As New GALTEVIO.Framework.DBSession
            dbu.Load("user", userKey)

            If conversion("UserLeadKey") > 0 Then

                Try
                    db.RemoveParameters(False)
                    db.AddParameter("@OwnerKey", DBValue(conversion("OwnerKey"), 0))
                    db.AddParameter("@UserKey", userKey)
                    db.AddParameter("@UserLeadKey", OverrideBlank(conversion("UserLeadKey"), 0, ""))
                    db.AddParameter("@UserCompanyKey", OverrideBlank(conversion("UserCompanyKey"), 0, ""))
                    db.AddParameter("@CompanyKey", companyKey)
                    db.AddParameter("@CreateContact", OverrideBlank(conversion("CreateContact"), 0, ""))
                    db.AddParameter("@FirstName", DBValue(conversion("FirstName")))
                    db.AddParameter("@LastName", DBValue(conversion("LastName")))
                    db.AddParameter("@ContactFolderKey", DBValue(conversion("ContactFolderKey")))
                    db.AddParameter("@CreateCompany", OverrideBlank(conversion("CreateCompany"), 0, ""))
                    db.AddParameter("@CompanyName", DBValue(conversion("CompanyName")))
                    db.AddParameter("@CompanyFolderKey", DBValue(conversion("CompanyFolderKey")))
                    db.AddParameter("@CreateOpportunity", OverrideBlank(conversion("CreateOpportunity"), 0, ""))
                    db.AddParameter("@OppSubject", DBValue(conversion("OppSubject")))
                    db.AddParameter("@OppDescription", DBValue(conversion("OppDescription")))
                    db.AddParameter("@OppStageKey", DBValue(conversion("OppStageKey"), 0))
                    db.AddParameter("@OppFolderKey", DBValue(conversion("OppFolderKey")))
                    db.AddParameter("@OppStatusKey", DBValue(conversion("OppStatusKey")))
                    db.AddParameter("@CreateActivity", OverrideBlank(conversion("CreateActivity"), 0, ""))
                    db.AddParameter("@ActivitySubject", DBValue(conversion("ActivitySubject")))
                    db.AddParameter("@ActivityNote", SqlDbType.Text, DBValue(conversion("ActivityNote")))
                    db.AddParameter("@ActivityDate", DBDateValue(conversion("ActivityDate")))
                    db.AddParameter("@ActivityStartTime", DBDateValue(conversion("ActivityStartTime")))
                    db.AddParameter("@ActivityEndTime", DBDateValue(conversion("ActivityEndTime")))
                    db.AddParameter("@ActivityCompleted", OverrideBlank(conversion("ActivityCompleted"), 0, ""))
                    db.AddParameter("@AddToEmail", OverrideBlank(conversion("AddToEmail"), 0, ""))
                    db.AddParameter("@ActivityFolderKey", DBValue(conversion("ActivityFolderKey")))
                    db.AddParameter("@ActivityTypeKey", DBValue(conversion("ActivityTypeKey"), 0))
                    db.AddParameter("@ActivityAssignedUserKey", OverrideBlank(conversion("AssignedUserKey"), 0, ""))
                    db.AddParameter("@ActivityReminderMinutes", OverrideBlank(conversion("ReminderMinutes"), 0, ""))
                    db.AddParameter("@ActivityPriority", OverrideBlank(conversion("Priority")))
                    db.AddParameter("@OppAmount", DBValue(conversion("OppAmount")))
                    db.AddParameter("@OppProjectTypeKey", DBValue(conversion("OppProjectTypeKey")))
                    ' The identity parameters are outputs read after the call; @oCompanyIdentity
                    ' is also an input, seeded with OwnerCompanyKey or with -1 when that is
                    ' missing.
                    db.AddParameter("@oContactIdentity", SqlDbType.Int, ParameterDirection.Output)
                    db.AddParameter("@oCompanyIdentity", SqlDbType.Int, ParameterDirection.InputOutput, 4, DBValue(conversion("OwnerCompanyKey"), -1))
                    db.AddParameter("@oOpportunityIdentity", SqlDbType.Int, ParameterDirection.Output)
                    db.AddParameter("@oActivityIdentity", SqlDbType.Int, ParameterDirection.Output)
                    db.AddParameter("@oExistingActivityIdentity", SqlDbType.Int, ParameterDirection.Output)
                    db.ExecNonQuery("sptUserLeadConvert")
                Catch exception As Exception
                    appendError(exception.Message, "row")
                End Try
                If db.ErrorCount = 0 Then

                    ' A negative return value means failure. -1, -2 and -3 each add a message; any
                    ' other negative value adds no error and reads no outputs.
                    If db.ReturnValue < 0 Then

                        If db.ReturnValue = -1 Then
                            appendError("There was a problem convert your lead", "row")
                        ElseIf db.ReturnValue = -2 Then
                            appendError("The lead must be active to convert", "row")
                        ElseIf db.ReturnValue = -3 Then
                            appendError("Must select create contact or create a company to convert a lead", "row")
                        End If

                    Else
                        ' Null outputs become 0, so a part that was not created reports key 0.
                        data("contactKey") = OverrideNull(db.GetParameterValue("@oContactIdentity"), 0)
                        data("companyKey") = OverrideNull(db.GetParameterValue("@oCompanyIdentity"), 0)
                        data("opportunityKey") = OverrideNull(db.GetParameterValue("@oOpportunityIdentity"), 0)
                        data("activityKey") = OverrideNull(db.GetParameterValue("@oActivityIdentity"), 0)

                        ' The log text names the company from its key when UserCompanyKey is
                        ' positive, otherwise from the typed CompanyName, and otherwise names no
                        ' company.
                        Dim ownerCompanyKey As Long = OverrideBlank(conversion("UserCompanyKey"), 0, "")

                        If ownerCompanyKey > 0 Then

                            f.LogEvent(userKey, "Convert User", OverrideBlank(conversion("UserLeadKey"), 0, ""), "Converted Lead To Contact", 0, OverrideBlank(conversion("FirstName")) & " " & OverrideBlank(conversion("LastName")) & " was converted to a contact for company " & f.GetCompanyName(OverrideBlank(conversion("UserCompanyKey"), 0, "")), f.GetUserName(OverrideBlank(data("contactKey"), 0, "")))

                        Else

                            If OverrideBlank(conversion("CompanyName")).Length > 0 Then
                                f.LogEvent(userKey, "Convert User", OverrideBlank(conversion("UserLeadKey"), 0, ""), "Converted Lead To Contact", 0, OverrideBlank(conversion("FirstName")) & " " & OverrideBlank(conversion("LastName")) & " was converted to a contact for company " & OverrideBlank(conversion("CompanyName")), f.GetUserName(OverrideBlank(data("contactKey"), 0, "")))
                            Else
                                f.LogEvent(userKey, "Convert User", OverrideBlank(conversion("UserLeadKey"), 0, ""), "Converted Lead To Contact", 0, OverrideBlank(conversion("FirstName")) & " " & OverrideBlank(conversion("LastName")) & " was converted to a contact ", f.GetUserName(OverrideBlank(data("contactKey"), 0, "")))
                            End If

                        End If

                        ' When the procedure matched an existing activity, only that activity is
                        ' refreshed. Otherwise a newly created activity is refreshed and an
                        ' "added" notification is sent, so an existing activity gets no
                        ' notification.
                        Dim existingActivityKey As Long = OverrideNull(db.GetParameterValue("@oExistingActivityIdentity"), 0)

                        If (existingActivityKey > 0) Then
                            Dim act As Activity = New Activity()
                            act.updateLatestByKey(db.GetParameterValue("@oExistingActivityIdentity"))
                        Else
                            If data("activityKey") > 0 Then
                                Dim act As Activity = New Activity()
                                act.updateLatestByKey(data("activityKey"))
                                Dim ac As CommonObjects.ActivityCore = New CommonObjects.ActivityCore With {
                                    .userKey = userKey,
                                    .companyKey = companyKey
                                }
                                ac.sendEmailNotification(OverrideNull(data("activityKey"), 0), "added", "")
                            End If
                        End If

                        ' The conversion mail goes to OwnerKey only when SendEmail is 1, and the
                        ' identity outputs are read from db again for it.
                        If OverrideBlank(conversion("SendEmail"), 0, "") = 1 Then SendMail(OverrideBlank(conversion("OwnerKey"), 0, ""), OverrideNull(db.GetParameterValue("@oContactIdentity"), 0), OverrideNull(db.GetParameterValue("@oCompanyIdentity"), 0), OverrideNull(db.GetParameterValue("@oOpportunityIdentity"), 0), OverrideNull(db.GetParameterValue("@oActivityIdentity"), 0))
                    End If

                End If

            End If

            Return setResponse()


        End Function

        ''' <summary>
        ''' Deletes the lead given in parms("lead") and returns access denied when deleteByKey
        ''' refuses. deleteByKey reads the same two rights again.
        ''' </summary>
        Public Function delete(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim f As New GALTEVIO.Framework.Functions
            Dim lead As ASObject = parms("lead")

            canDeleteLeads = f.GetUserRight(userKey, "deleteLeads")
            canEditOthersLeads = f.GetUserRight(userKey, "editOtherLeads")
            If Not deleteByKey(lead("UserLeadKey"), userKey, companyKey) Then Return setResponseAccessDenied()

            Return response

        End Function

        ''' <summary>
        ''' Deletes a lead only when the user has deleteLeads and either owns the lead or also has
        ''' editOtherLeads. An owner with deleteLeads succeeds, a non-owner needs both rights, and a
        ''' user without deleteLeads always gets False with nothing changed. On success the lead row
        ''' is deleted first, then a log entry is written, then all attached activities are removed.
        ''' </summary>
        Public Function deleteByKey(ByVal DeleteKey As Long, ByVal userKey As Long, ByVal companyKey As Long) As Boolean
            Dim f As New GALTEVIO.Framework.Functions
            Dim dbu As New GALTEVIO.Framework.DBSession
            dbu.Load("user", userKey)

            canDeleteLeads = f.GetUserRight(userKey, "deleteLeads")
            canEditOthersLeads = f.GetUserRight(userKey, "editOtherLeads")

            db.RemoveParameters(False)
            db.AddParameter("@UserLeadKey", DeleteKey)
            ' The row is read before the rights test because the owner decides the outcome, and
            ' the name and owner name are needed for the log entry.
            Dim dr As DataRow = db.ExecuteDataRow("sptUserLeadGet")
            Dim userLeadName As String = OverrideBlank(dr("FirstName")) & " " & OverrideBlank(dr("LastName"))
            Dim ownerName As String = f.GetUserName(OverrideBlank(dr("OwnerKey"), 0, ""))
            Dim deleteActivities As Boolean = False

            If canDeleteLeads Then

                ' A null OwnerKey counts as 0, so such a lead matches only a userKey of 0 and
                ' otherwise needs editOtherLeads.
                If OverrideNull(dr("OwnerKey"), 0) = userKey Then
                    deleteActivities = True
                ElseIf canEditOthersLeads Then
                    deleteActivities = True
                End If

            End If


            If deleteActivities Then


                db.RemoveParameters(False)
                db.AddParameter("@UserLeadKey", DeleteKey)
                db.AddParameter("@UserKey", userKey)
                db.ExecNonQuery("sptUserLeadDelete")

                f.LogEvent(userKey, "Lead", DeleteKey, "Deleted", 0, "Lead " & userLeadName & " was deleted", ownerName)

                'delete all the activities attached to this entity
                Dim act As New Activity
                ' Activities are removed only after the lead row and its log entry.
                act.deleteAllForAnEntity("tUserLead", DeleteKey)

                Return True

            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Sends the lead-conversion mail to the email on the user row for emailToUserKey, from the
        ''' current user's address. The mail goes out only when processEmailPage returns a positive
        ''' value for the conversion email type; otherwise nothing is sent and no error is added.
        ''' </summary>
        Private Sub SendMail(ByVal emailToUserKey As Long, ByVal contactKey As Long, ByVal contactCompanyKey As Long _
        , ByVal opportunityKey As Long, ByVal activityKey As Long _
        , Optional ByVal message As String = "", Optional ByVal subject As String = "" _
        , Optional ByVal fromRoot As Boolean = False)

            Dim f As New GALTEVIO.Framework.Functions
            Dim dr As DataRow = f.GetUserRow(emailToUserKey)

            Dim mail As New GALTEVIO.Framework.EmailV2(companyKey, userKey)
            Dim vfields As New ASObject

            With mail

                ' The localized default subject is used whenever contactKey is positive or no
                ' subject was passed. convert passes no subject, so its mails always use this
                ' default.
                If contactKey > 0 OrElse subject.Length = 0 Then subject = .localizeSubject("|36817|A lead was converted to a contact|", GALTEVIO.Framework.EmailV2.EmailType.cntConvertLeadToCont)
                vfields("contactKey") = contactKey
                vfields("opportunityKey") = opportunityKey
                vfields("activityKey") = activityKey

                If .processEmailPage(EmailV2.EmailType.cntConvertLeadToCont, contactCompanyKey, vfields) > 0 Then

                    .subject = subject
                    .from = userEmail
                    .addTo(dr("Email"))
                    .sendMail()

                End If

            End With

        End Sub

        ''' <summary>
        ''' Checks and normalizes one import row. It covers length limits, email, dates, numbers and
        ''' booleans, turns names into keys, and resolves the owner, folder, marketing lists and GL
        ''' companies. The row passes when none of these checks added a row error.
        ''' </summary>
        Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
            'create error lists from the importReq to be returned to the client
            Dim f As New GALTEVIO.Framework.Functions
            Dim key As Long = -1
            Dim list As New ArrayList

            With validation

                'fix formats and check for errors
                .validLength("FirstName", 100)
                .validLength("MiddleName", 100)
                .validLength("LastName", 100)
                .validLength("Salutation", 10)
                .validLength("Phone1", 50)
                .validLength("Phone2", 50)
                .validLength("Cell", 50)
                .validLength("Fax", 50)
                .validLength("Pager", 50)
                .validLength("Title", 200)
                .validEmail("Email")
                .validLength("CompanyName", 200)
                .validLength("CompanyPhone", 50)
                .validLength("CompanyFax", 50)
                .validLength("CompanyWebsite", 100)

                ' Source, type and project type values are turned into keys by the Functions
                ' lookups and stored with setEntityKey.
                .setEntityKey("CompanySourceKey", f.validCompanySource(.companyKey, .getFieldValue("CompanySourceKey"), -1))

                .setEntityKey("CompanyTypeKey", f.validCompanyType(.companyKey, .getFieldValue("CompanyTypeKey"), -1))

                'company mailing address
                .validLength("CAddress1", 100)
                .validLength("CAddress2", 100)
                .validLength("CAddress3", 100)
                .validLength("CCity", 100)
                .validLength("CState", 50)
                .validLength("CPostalCode", 20)
                .validLength("CCountry", 50)

                'home address
                .validLength("HAddress1", 100)
                .validLength("HAddress2", 100)
                .validLength("HAddress3", 100)
                .validLength("HCity", 100)
                .validLength("HState", 50)
                .validLength("HPostalCode", 20)
                .validLength("HCountry", 50)
                'other address
                .validLength("OAddress1", 100)
                .validLength("OAddress2", 100)
                .validLength("OAddress3", 100)
                .validLength("OCity", 100)
                .validLength("OState", 50)
                .validLength("OPostalCode", 20)
                .validLength("OCountry", 50)

                .validLength("Department", 300)
                .validLength("UserRole", 300)
                .validLength("Assistant", 300)
                .validLength("AssistantPhone", 50)

                .validLength("AssistantEmail", 100)
                .validDate("Birthday")
                .validLength("SpouseName", 300)
                .validLength("Children", 500)
                .validDate("Anniversary")

                .validLength("Hobbies", 500)

                .validLength("OppSubject", 200)
                .validNumber("OppAmount")

                .setEntityKey("OppProjectTypeKey", f.validProjectType(.companyKey, .getFieldValue("OppProjectTypeKey"), -1))

                .validLength("OppDescription", 4000)

                ' The owner is looked up as a CRM web user. When the lookup gives 0 or less, the
                ' importing user becomes the owner.
                key = f.validUser(.companyKey, .getFieldValue("OwnerKey"), UserType.WebUser_CRM)

                If key <= 0 Then key = .userKey
                .setEntityKey("OwnerKey", key)

                ' A folder is resolved only when one is given, and it is checked against the
                ' owner's folders; without an owner value above 0 the row gets an error instead.
                If .getFieldValue("CMFolderKey").Length > 0 Then

                    If .getFieldValue("OwnerKey", 0) <= 0 Then
                        .addRowError("Lead Owner field is required to determine folder access")
                    Else
                        .setFolderEntityKey("CMFolderKey", f.validFolderAdd(CLng(.getFieldValue("OwnerKey")), .getFieldValue("CMFolderKey"), "tUserLead", -1), "Lead")
                    End If

                End If

                .validTimeZone("TimeZoneIndex")

                ' The second validBoolean argument is False for the do-not flags and True for
                ' Active, matching the 0 and 1 that saveNewLead sends.
                .validBoolean("DoNotCall", False)
                .validBoolean("DoNotEmail", False)
                .validBoolean("DoNotMail", False)
                .validBoolean("DoNotFax", False)
                .validBoolean("Active", True)

                key = f.validContactMethod(.getFieldValue("ContactMethod"))

                'save with a 0 instead of -2 (no import info for a lookup table)
                .setEntityKey("ContactMethod", IIf(key = -2, 0, key))

                If .columnExists("MarketingLists") Then

                    Dim vFields As New ASObject
                    list = New ArrayList
                    ' MarketingLists holds semicolon-separated names. A positive match becomes a
                    ' selected membership for this row's UserLeadKey, a 0 adds a row error naming
                    ' the value, and negative results are skipped silently. For example,
                    ' "News;Bad" with only News found gives one item and one error.
                    Dim arr() As String = .getFieldValue("MarketingLists").Split(";")
                    For Each a As String In arr
                        Dim vField As New ASObject
                        key = f.validMarketingList(.companyKey, a)
                        If key > 0 Then
                            vField("MarketingListKey") = key
                            vField.Add("Entity", "tUserLead")
                            vField.Add("EntityKey", .getFieldValue("UserLeadKey"))
                            vField.Add("Selected", 1)
                            list.Add(vField)
                        ElseIf key = 0 Then
                            .addRowError("The value '" & a & "' in field Marketing Groups is not a valid Marketing Group name")
                        End If
                    Next
                    vFields.Add("updatedItems", list.ToArray)
                    ' The items are stored as marketingLists.updatedItems, the same shape
                    ' updateEDI reads from a lead.
                    .setFieldValue("marketingLists", vFields)
                End If

                ' GL Company Security
                ' if login user is restricted by GL Company
                If .s.RestrictToGLCompany Then
                    ' For a user restricted to GL companies, the value is checked with the user
                    ' key as well; otherwise it is looked up for the company alone.
                    key = f.ValidGLCompanyRestrict(.companyKey, .getFieldValue("GLCompanyKey"), .userKey)
                Else
                    key = f.ValidGLCompany(.companyKey, .getFieldValue("GLCompanyKey"))
                End If
                .setEntityKey("GLCompanyKey", key)

                ' GL Companies Access
                If .columnExists("GLCompanies") Then
                    list = New ArrayList
                    ' GLCompanies follows the marketing-list pattern: semicolon-separated values,
                    ' positive keys kept as selected, 0 reported as a row error and negatives
                    ' skipped. The list is stored under glCompanies.
                    Dim arr() As String = .getFieldValue("GLCompanies").Split(";")
                    For Each a As String In arr
                        Dim vField As New ASObject
                        key = f.ValidGLCompany(.companyKey, a)
                        If key > 0 Then
                            vField("GLCompanyKey") = key
                            vField("Selected") = 1
                            list.Add(vField)
                        ElseIf key = 0 Then
                            .addRowError("The value '" & a & "' in field GL Companies is not a valid GL Company")
                        End If
                    Next
                    .setFieldValue("glCompanies", list.ToArray)
                End If


            End With
            ' Any row error added above fails the row, even though the remaining checks still ran.
            Return Not validation.rowErrorsExist
        End Function

        ''' <summary>
        ''' Second validation step: it only makes GLCompanyKey required when the user is restricted
        ''' to GL companies; the key itself was resolved in prepImport.
        ''' </summary>
        Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
            With validation
                ' GL Company Security
                If .s.RestrictToGLCompany Then .required("GLCompanyKey")
            End With
            Return Not validation.rowErrorsExist
        End Function


    End Class

End Namespace
