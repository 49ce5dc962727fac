' Serves remote-object requests for sales opportunities (stored as leads) and for activity feeds,
' returning data to the client as ASObject packages. Each public method first calls initRequest
' and returns the prepared response if that fails. Most then check rights, fill the shared data
' object with tables or objects, and finish with setResponse(). Every query reuses the inherited
' db object, so each one starts with RemoveParameters to clear parameters left over from the
' previous call. The private helpers getData and getDetails run the dashboard and detail
' procedures that several entry points share, and _forAPI sends loadActivities to a separate set
' of API procedures.
Imports System.Security.Cryptography
Imports com.TheSilentGroup.Fluorine
Imports System.Data.SqlClient
Imports System.IO
Imports System.Web.HttpUtility
Imports GALTEVIO.Framework
Imports WJAPP.Modules.CM
Imports GALTEVIO.Framework.Utils

Imports WJ.Core.QueryString

Namespace WJAPP.Modules.CM

Partial Public Class Opportunity
    Inherits RemoteObjectHandler
    Implements IValidation

    ''' <summary>
    ''' Set only through the second constructor and read only in loadActivities, where True selects
    ''' the spApi* procedures instead of the temp-table path.
    ''' </summary>
    Private _forAPI As Boolean = False
    Public Sub New()

    End Sub
    Public Sub New(ByVal forAPI As Boolean)
        _forAPI = forAPI
    End Sub

    ''' <summary>
    ''' Builds the startup package from comma-separated setting names. It then adds the user's
    ''' default service, rate level and time rules, and fills in a location from the company address
    ''' when the session has no postal code.
    ''' </summary>
    Public Function loadOpportunities(ByVal request As ASObject) As ASObject
        'setup default init request
        If Not initRequest(request) Then Return response
        'package utility to add user session vars and settings to init
        Dim settings As String = "billingusetimesheet,accteditanytime,adminUserSettings,useContacts,useCompanies,useActivities,useOpp,useLeads,foldersActivities,caladdmeetings,prjeditestimate,prjviewestimate"
        ' These w_ names are the same session keys that the location block below reads and
        ' overwrites in data("init")("session").
        Dim sessionVars As String = "w_zipcode,w_citycode,w_unittype,w_location"
        Dim globalSettings As String = "RequireCommentsOnTime,UseMilitaryTime,TimerInterval,TimerRounding,ReqProjectOnTime,ReqServiceOnTime,ShowServicesOnGrid,TimeSheetPeriod,UseActivityFolders,LoadNext50Conversations"
        packageSetup(data, sessionVars, settings, globalSettings, "salesToday")

        Dim me1 As DataRow = permissions.user
        data("defaultServiceKey") = me1("ServiceKey")
        data("defaultServiceName") = me1("ServiceDescription")
        ' RateLevel goes through OverrideBlank with 1 as its override value before it is sent.
        data("rateLevel") = OverrideBlank(me1("RateLevel"), 1, "")
        ' Writes into the init/session object that packageSetup has just built, so it must run
        ' after that call.
        data("init")("session")("RequireUserTimeDetails") = me1("RequireUserTimeDetails")

        'set canapprove to true if the user is set as time approver
        If OverrideNull(me1("TimeApprover"), 0) = userKey Then data("init")("rights")("canApprove") = True

        'generate the location\timezone based on postal code
        If OverrideBlank(data("init")("session")("w_zipcode")).Length = 0 Then
            ' The company row is fetched only when the session postal code is blank. If the
            ' company has no postal code either, the zip is cleared and the location shows a
            ' placeholder text.
            Dim cRow As DataRow = f.GetCompanyRow(companyKey)
            If OverrideNull(cRow("DPostalCode")).Length > 0 Then
                data("init")("session")("w_zipcode") = OverrideNull(cRow("DPostalCode"))
                data("init")("session")("w_location") = OverrideNull(cRow("DCity")) & ", " & OverrideNull(cRow("DState"))
            Else
                data("init")("session")("w_zipcode") = ""
                data("init")("session")("w_location") = "Location Not Set"
            End If
            ' City code and unit type are reset in both branches, so the client always gets both
            ' keys when the location is regenerated.
            data("init")("session")("w_citycode") = ""
            data("init")("session")("w_unittype") = 0
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' The client may nest the search criteria under criteriaOptions or send them at the top level.
    ''' The three lists are added independently, so one request can return any mix of search
    ''' results, favorites and recents, or none of them.
    ''' </summary>
    Public Function getList(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        If Not hasRight("useOpp") Then Return setResponseAccessDenied()
        Dim criteria As ASObject = parms("criteriaOptions")
        If criteria Is Nothing Then criteria = parms
        Dim searchText As String = OverrideBlank(criteria("searchText"))
        Dim getFavorites As Integer = OverrideBlank(criteria("getFavorites"), 0, "")
        Dim getRecents As Integer = OverrideBlank(criteria("getRecents"), 0, "")

        ' Both flags are 0 here, so the procedure treats this call as a plain text search.
        ' Favorites and recents pass an empty search with one flag set to 1.
        If searchText.Length > 0 Then addTable(searchOpportunities(searchText, userKey, 0, 0), "searchResults")
        If getFavorites = 1 Then addTable(searchOpportunities("", userKey, 1, 0), "favorites")
        If getRecents = 1 Then addTable(searchOpportunities("", userKey, 0, 1), "recents")

        Return setResponse()
    End Function

    'GetFavorite and GetRecent 0/1 parameters so that we can get favorites independently or fallback to recently imported leads
    Private Function searchOpportunities(ByVal SearchText As String, ByVal UserKey As Long, ByVal GetFavorite As Integer, ByVal GetRecent As Integer) As DataTable
        'setup data access object
        db.RemoveParameters()

        ' getList can call this helper up to three times in one request, so clearing parameters
        ' first keeps each call's five parameters from piling up on the shared db object.
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@UserKey", DBValue(UserKey))
        db.AddParameter("@Search", DBValue(SearchText))
        db.AddParameter("@GetFavorite", GetFavorite)
        db.AddParameter("@GetRecent", GetRecent)

        Return db.ExecuteDataTable("sptLeadListingGet")

    End Function

    ''' <summary>
    ''' Returns the same three dashboard tables as loadDashboard, but skips packageSetup and
    ''' defaults a missing OpportunityOwnerKey to 0 instead of -1.
    ''' </summary>
    Public Function loadFavorites(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        If Not hasRight("useOpp") Then Return setResponseAccessDenied()

        Dim opportunityOwnerKey As Long = OverrideNull(parms("OpportunityOwnerKey"), 0)

        Dim ds As DataSet = getData(opportunityOwnerKey)

        ' The indexes follow the result-set order of sptLeadGetDashboard: 0 is stages, 1 is
        ' opportunities and 2 is the per-opportunity stage rows.
        data.Add("stages", ds.Tables(0))
        data.Add("opportunities", ds.Tables(1))
        data.Add("opportunitystages", ds.Tables(2))

        Return setResponse()
    End Function

    Public Function loadDashboard(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        If Not hasRight("useOpp") Then Return setResponseAccessDenied()

        ' The settings package is added only when the client has not yet flagged itself as loaded,
        ' so later refreshes carry just the data tables.
        If Not loaded("loaded") Then
            Dim settings As String = "addOpp,deleteOpp,editOtherOpp,viewOtherOpp,useOpp,foldersOpp,caladdmeetings"
            Dim globalSettings As String = "UseOppFolders"
            packageSetup(data, "", settings, globalSettings, "opportunityDash|opportunitySettings")
        End If

        ' With no owner given, -1 is passed to the dashboard procedure, where loadFavorites would
        ' pass 0.
        Dim opportunityOwnerKey As Long = OverrideNull(parms("OpportunityOwnerKey"), -1)

        Dim ds As DataSet = getData(opportunityOwnerKey)

        data.Add("stages", ds.Tables(0))
        data.Add("opportunities", ds.Tables(1))
        data.Add("opportunitystages", ds.Tables(2))

        Return setResponse()
    End Function

    Public Function loadList(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        If Not hasRight("useOpp") Then Return setResponseAccessDenied()

        If Not loaded("loaded") Then
            Dim settings As String = "addOpp,deleteOpp,editOtherOpp,viewOtherOpp,useOpp,foldersOpp,caladdmeetings"
            Dim globalSettings As String = "UseOppFolders"
            packageSetup(data, "", settings, globalSettings, "opportunityDash|opportunitySettings")
        End If

        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@UserKey", userKey)
        ' The view-others right is sent as 1 or 0 here, while getData passes the Boolean from
        ' hasRight directly.
        db.AddParameter("@CanViewOthersOpps", If(hasRight("viewOtherOpp"), 1, 0))
        addTable(db.ExecuteDataTable("sptLeadGetListing"), "opportunityList")

        Return setResponse()
    End Function

    ''' <summary>
    ''' Shared by loadFavorites and loadDashboard. The current user is always the account manager,
    ''' and the owner filter comes from the caller's default.
    ''' </summary>
    Private Function getData(ByVal opportunityOwnerKey As Long) As DataSet
        db.RemoveParameters()        'remove any previously defined parameters
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@AccountManagerKey", userKey)
        db.AddParameter("@OpportunityOwnerKey", opportunityOwnerKey)
        db.AddParameter("@CanViewOthersOpps", hasRight("viewOtherOpp"))
        Return db.ExecuteDataset("sptLeadGetDashboard")
    End Function

    Public Function loadOpenOpportunities(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then Return response

        'setup data access object
        db.RemoveParameters()

        db.AddParameter("AccountManagerKey", userKey)
        ' CurrentDate is forwarded from the request unchanged. The procedure returns two result
        ' sets: this month's opportunities and all of them.
        db.AddParameter("CurrentDate", parms("CurrentDate"))

        Dim data2 As DataSet = db.ExecuteDataset("sptLeadGetToday")

        data.Add("opportunitiesThisMonth", data2.Tables(0))
        data.Add("opportunitiesAll", data2.Tables(1))

        Return setResponse()

    End Function

    ''' <summary>
    ''' Follows one of three paths: API activities for today, API activities for one project, or the
    ''' client feed, which filters through a temporary key table and pages its results.
    ''' </summary>
    Public Function loadActivities(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        ' Read before branching but used only by the non-API path, as UseLoad50Next.
        Dim useNextLoad50 As Short = OverrideBlank(parms("UseNextLoad50"), 1, "")
        If _forAPI Then
            If OverrideBlank(parms("projectNumber")).Length = 0 Then
                'setup data access object
                db.RemoveParameters()
                db.AddParameter("UserKey", userKey)
                db.AddParameter("Mode", parms("mode"))
                db.AddParameter("CurrentDate", OverrideBlank(parms("CurrentDate"), Today))
                If OverrideBlank(parms("dateUpdated")).Length > 0 Then
                    ' The first character of dateUpdated sets the comparison. For example, ">X" is
                    ' sent as "X" with Operation 3, "<X" as "X" with Operation 2, and any other
                    ' value unchanged with Operation 1.
                    Select Case parms("dateUpdated").substring(0, 1)
                        Case ">"
                            db.AddParameter("@DateUpdated", DBValue(parms("dateUpdated")).replace(">", ""))
                            db.AddParameter("@Operation", 3)
                        Case "<"
                            db.AddParameter("@DateUpdated", DBValue(parms("dateUpdated")).replace("<", ""))
                            db.AddParameter("@Operation", 2)
                        Case Else
                            db.AddParameter("@DateUpdated", DBValue(parms("dateUpdated")))
                            db.AddParameter("@Operation", 1)
                    End Select
                End If
                data.Add("activities", db.ExecuteDataTable("spApiActivityGetToday"))
            Else
                ' Activities are looked up by company and project number, with the entity fixed to
                ' "Diary".
                Dim projectNumber As String = OverrideBlank(parms("projectNumber"), "")
                'setup data access object
                db.RemoveParameters()
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@ProjectNumber", projectNumber)
                db.AddParameter("@ActivityEntity", "Diary")
                data.Add("activities", db.ExecuteDataTable("spApiActivityGetByProject"))
            End If
        Else
            ' The joined key string is used only in the log text and to set the UseEntityKeys
            ' flag. The keys themselves reach the procedure through #EntityKeys.
            Dim entityKeys As String = ""
            If Not parms("entityKeys") Is Nothing Then entityKeys = Join(parms("entityKeys"), ",")
            ' Logging errors are swallowed here so a failed log entry does not stop the activity
            ' load.
            If OverrideBlank(parms("topicRTN")).Length > 0 Then
                Try
                    logClientRTNRequest(0, userKey, OverrideBlank(parms("aid")), "", "loadActivities", 0, 0, "topicRTN:" & parms("topicRTN") & "; mode:" & parms("mode") & "; entityKeys:" & entityKeys)
                Catch e As Exception

                End Try
            End If

            ' Keeping the connection open lets the #EntityKeys temp table, which lives only as
            ' long as its session, survive until sptActivityGetToday reads it. The Finally block
            ' restores auto-close even if a statement throws.
            db.AutoCloseConnection = False
            Try
            db.RemoveParameters()
            db.ExecNonQuery(CommandType.Text, "CREATE TABLE #EntityKeys (EntityKey int null)", True)
            If Not (parms("entityKeys") Is Nothing) Then
                ' Each key is typed as Long and inserted with its own statement, so the table
                ' holds one row per entry in entityKeys.
                For Each sKey As Long In parms("entityKeys")
                    db.ExecNonQuery(CommandType.Text, "INSERT #EntityKeys VALUES (" & sKey.ToString & ")", True)
                Next
            End If

            'setup data access object
            db.RemoveParameters()
            db.AddParameter("UserKey", userKey)
            db.AddParameter("CurrentDate", OverrideBlank(parms("CurrentDate"), Today))
            db.AddParameter("Mode", parms("mode"))
            db.AddParameter("FilterProjectTab", OverrideBlank(parms("FilterProjectTab"), 0, ""))
            ' An empty or missing key list joins to "", which sends 0 and tells the procedure to
            ' ignore #EntityKeys.
            db.AddParameter("UseEntityKeys", IIf(entityKeys.Length > 0, 1, 0))
            db.AddParameter("CurrentOffset", OverrideBlank(parms("CurrentOffset"), 0, ""))
            ' CurrentOffset (default 0) and FetchCount (default 50) page the feed. A second page,
            ' for example, would send offset 50 with count 50.
            db.AddParameter("FetchCount", OverrideBlank(parms("FetchCount"), 50, ""))
            db.AddParameter("SortConversations", OverrideBlank(parms("SortConversations"), "DESC"))
            db.AddParameter("UseLoad50Next", useNextLoad50)

            data.Add("activities", db.ExecuteDataTable("sptActivityGetToday"))
            Finally
            db.AutoCloseConnection = True
            End Try
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Uses the same user, date and project-tab filters as the activity feed, but asks for counts
    ''' only. Here the log call is not inside a Try, so an exception from it propagates.
    ''' </summary>
    Public Function loadActivityCounts(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        If OverrideBlank(parms("topicRTN")).Length > 0 Then logClientRTNRequest(0, userKey, OverrideBlank(parms("aid")), "", "loadActivityCounts", 0, 0, parms("topicRTN"))
        db.RemoveParameters()
        db.AddParameter("UserKey", userKey)
        db.AddParameter("CurrentDate", OverrideBlank(parms("CurrentDate"), Today, ""))
        db.AddParameter("FilterProjectTab", OverrideBlank(parms("FilterProjectTab"), 0, ""))
        ' The counts come back as one ASObject rather than a table.
        data("counts") = db.ExecuteASObject("sptActivityGetTodayCounts")

        Return setResponse()
    End Function

    ''' <summary>
    ''' Filtered only by company. Neither this method nor getRecentOpportunities checks a right
    ''' beyond initRequest.
    ''' </summary>
    Public Function getRecentActivities(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        data.Add("activities", db.ExecuteDataTable("spApiActivityGetRecent"))

        Return setResponse()
    End Function

    Public Function getRecentOpportunities(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        data.Add("opportunities", db.ExecuteDataTable("spApiLeadGetRecent"))

        Return setResponse()
    End Function

    ''' <summary>
    ''' Assembles the full edit view of one opportunity. It adds the settings package on first load,
    ''' then the stakeholders, specs, attachments and estimates, the lead row with local times and
    ''' custom fields, and the default project status, and finally records the visit in app history.
    ''' </summary>
    Public Function loadOpportunity(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim settings As String = "addOpp,deleteOpp,viewOtherOpp,editOtherOpp,prjviewbudget,prjViewTran"
        settings = settings & ",adminCreateProject,prjEditCampaign,prjviewspecs,prjeditestimate,prjInfo,fileAccess,prjEditTeam,cm_editacctinfo,prjViewSetupAccounting,prjnotes,useActivities"
        ' The settings string is built every time but is used only inside this first-load block.
        If Not loaded("loaded") Then
            Dim globalSettings As String = "UseWWP,RestrictToGLCompany,UseOppFolders,ShowICTSetup,RequireGLCompany,UseGLCompany,RequireDivisionsOpp,RequireProductsOpp"
            packageSetup(data, "", settings, globalSettings, "opportunitySettings|projectAdd", "tClientDivision,tClientProduct")
            WebDAVUtils.initWebdav(companyKey, userKey, data)
        End If

        Dim oppDesc As String = ""

        'get data
        Dim LeadKey As Long = OverrideBlank(parms("LeadKey"), 0, "")

        ' getDetails returns several result sets by index. Table 0 is the lead row, 3 the
        ' stakeholders (read in loadStakeholders), 4 the specs and 5 the attachments.
        Dim me1 As DataSet = getDetails(LeadKey)

        ' An access failure returns before any detail tables or app history are added.
        If Not checkAccess("tLead", LeadKey) Then
            Return setResponseAccessDenied()
        End If
        'add stakeholder table
        addStakeholderTable(LeadKey)
        'add spec table
        addTable(me1.Tables(4), "specs")
        'add attachment\file table
        addTable(me1.Tables(5), "attachments")

        db.RemoveParameters()
        db.AddParameter("LeadKey", LeadKey)
        addTable(db.ExecuteDataTable("sptEstimateGetOpportunityList"), "estimates")

        'add cf info
        Dim WJCF As New CFManager
        ' The field set for the "Lead" entity, together with the row's CustomFieldKey (0 when
        ' null), selects the custom-field values attached as oppRow("CF").
        Dim fieldSetKey As Long = WJCF.getFieldSetKey("Lead", companyKey)
        Dim userTimezoneIndex As Long = f.GetTimeZoneIndex(userKey)

        Dim oppRow As ASObject = New ASObject
        ' The ASObject created above is replaced here by the one built from the first detail
        ' table.
        oppRow = getASObjectFromDataRow(me1.Tables(0))
        ' Both timestamps are converted with the timezone index looked up for the current user.
        oppRow("DateAdded") = ToLocalTime(oppRow("DateAdded"), userTimezoneIndex)
        oppRow("DateUpdated") = ToLocalTime(oppRow("DateUpdated"), userTimezoneIndex)

        'Add Opportunity DESC to app history
        oppDesc = oppRow("Subject")

        oppRow("CF") = WJCF.loadCF(fieldSetKey, OverrideNull(me1.Tables(0).Rows(0)("CustomFieldKey"), 0), , , , , 0)
        data.Add("tLead", oppRow)

        ' Get Default Project Status, for Project Create 
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@ActiveOnly", 1)
        Dim statuses As DataView = db.ExecuteDataView(CommandType.StoredProcedure, "sptProjectStatusGetList")
        Dim defaultProjectStatus As DataRowView = Nothing
        ' The first active status with IsDefault above 0 wins. If none qualifies,
        ' defaultProjectStatus stays Nothing when passed to getASObjectFromDataRow.
        For Each s As DataRowView In statuses
            If (OverrideBlank(s("IsDefault"), 0, "") > 0) Then
                defaultProjectStatus = s
                Exit For
            End If
        Next
        data.Add("DefaultProjectStatus", getASObjectFromDataRow(defaultProjectStatus))

        ' The opportunity's Subject is used as the history description, so the entry shows its
        ' title.
        logAppHistory(companyKey, userKey, "Opportunities", "cm.opportunities.edit", LeadKey, oppDesc, "", "i-opportunities")

        Return setResponse()
    End Function

    ''' <summary>
    ''' leadKey is typed Object, although both callers pass a Long. The current user is passed along
    ''' with the company and lead keys.
    ''' </summary>
    Private Function getDetails(ByVal leadKey As Object) As DataSet
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@LeadKey", leadKey)
        db.AddParameter("@UserKey", userKey)
        Return db.ExecuteDataset("sptLeadGetAllDetails")
    End Function

    ''' <summary>
    ''' Checks access before querying, then runs the full detail procedure and returns only its
    ''' stakeholder table, index 3.
    ''' </summary>
    Public Function loadStakeholders(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim LeadKey As Long = OverrideBlank(parms("LeadKey"), 0, "")
        If Not checkAccess("tLead", LeadKey) Then
            Return setResponseAccessDenied()
        End If
        Dim me1 As DataSet = getDetails(LeadKey)
        addTable(me1.Tables(3), "stakeholders")
        Return setResponse()
    End Function


End Class

End Namespace
