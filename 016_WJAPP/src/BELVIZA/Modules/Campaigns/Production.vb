' Serves the campaign production screens as remote calls. Each request handler calls initRequest,
' usually checks access to the campaign, project or segment, then reads or writes campaigns,
' segments and linked projects, collects results into data through addTable or data.Add, and
' returns setResponse. The methods share per-request state: parms, data, response, companyKey and
' userKey, plus the command object whose parameters each statement clears and rebuilds. Two
' handlers create projects from templates in the same fixed order: read the template, pick a
' status, run sptProjectCopy, patch the new row, link it, then copy the dashboard, custom fields,
' specs, files and assignments. Handlers that add or remove several projects finish by calling
' resetDisplayOrder, which renumbers CampaignOrder across the campaign.
Imports System.Web
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Campaigns
''' <summary>
''' Every public handler here takes the client request and returns the response object. If
''' initRequest fails, the handler returns response at once, before parms, companyKey or userKey are
''' read. The private helpers and the two public copy helpers assume a handler has already set up
''' that request state.
''' </summary>
Public Class Production : Inherits RemoteObjectHandler

  ''' <summary>
  ''' Lists the campaigns returned for this company and user by sptCampaignGetRecentList, in a table
  ''' named "recents". It requires the prjViewCampaign right checked under the CLIENT access type.
  ''' </summary>
  Function getRecentCampaigns(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    If Not checkAccess("CLIENT", 0,  "prjViewCampaign") Then
      Return setResponseAccessDenied()
    End If

    ' The procedure gets only the company and user keys, so no parameters are left over from
    ' earlier statements in the request.
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", companyKey)
    d.AddParameter("@UserKey", userKey)
    dt = d.ExecuteDataTable("sptCampaignGetRecentList")
    addTable(dt, "recents")

    Return setResponse()

  End Function

  ''' <summary>
  ''' Gives the campaign dashboard what it needs on first load. That is the permission and
  ''' preference package and the custom field definitions for the Campaign entity of this company.
  ''' </summary>
  Function initCampaigns(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    If Not checkAccess("CLIENT", 0,  "prjViewCampaign") Then
      Return setResponseAccessDenied()
    End If

    ' packageSetup runs only while loaded("loaded") is false, so later calls from an already
    ' loaded screen skip rebuilding the permission and preference package.
    If Not loaded("loaded") Then
      packageSetup(data, "", "adminCreateProject,adminUserSettings,prjEditCampaign,prjViewCampaign", "projectSetup,UseGLCompany,RequireGLCompany,ShowProjectManager", "productionCampDash")
    End If

    Dim cfMgr As New CFManager

    'call this method before setting the response value or a reference will be generated
    response("data").Add("fieldList", cfMgr.loadFieldDefs("Campaign", companyKey))
    Return setResponse()
  End Function

  ''' <summary>
  ''' Builds the filtered campaign list in two steps. A WHERE string is assembled from the GL
  ''' company preferences and the filter object and handed to mergeSPCustomFields together with the
  ''' requested columns. Then sptCampaignGetListApp runs with the same filter values passed as
  ''' parameters, and its rows are returned as "campaigns".
  ''' </summary>
  Function getCampaigns(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    If Not checkAccess("CLIENT", 0, "prjViewCampaign") Then
      Return setResponseAccessDenied()
    End If

    Dim filter As ASObject = parms("Filter")
    Dim columns As String = OverrideBlank(parms("columns"))

    Dim companyRow As DataRow
    ' The connection is kept open across mergeSPCustomFields and the list procedure, and
    ' AutoCloseConnection is set back to True only after the list is read.
    d.AutoCloseConnection = False
    Dim cfMgr As New CFManager

    Dim defaultGLCompany As Long = OverrideBlank(GetPreference(companyKey, "DefaultGLCompanyKey"), 0)
    ' A GLCompanyKey of -1 means the filter named no GL company. The blocks below may replace it
    ' with the user's GL company or the company default.
    Dim companyGLKey As Long = OverrideBlank(filter("GLCompanyKey"), -1)
    Dim useGLCompany As Long = OverrideBlank(GetPreference(companyKey, "UseGLCompany"), 0)
    Dim restrictToGLCompany As Long = OverrideBlank(GetPreference(companyKey, "RestrictToGLCompany"), 0)
    Dim companyGLID As String = OverrideBlank(filter("GLCompanyID"), "")
    Dim whereStr As String = "CompanyKey = " & companyKey

    ' GL company filtering applies only when the UseGLCompany preference is nonzero. Otherwise the
    ' WHERE string limits rows by company, Active, AEKey and ProjectManagerKey only.
    If useGLCompany Then
      If restrictToGLCompany Then
        ' This fallback runs when no key was given and the ID is not "ALL". Example: no key in the
        ' filter, and the user row has GLCompanyKey 7, so companyGLKey becomes 7. If the user row
        ' has no key and the company default is 3, it becomes 3. "ALL" in any letter case leaves
        ' -1 in place.
        If companyGLKey < 1 And companyGLID.ToUpper <> "ALL" Then
          companyRow = GetUserRow(userKey)
          'the following test avoids errors if the user's company field is blank
          If companyRow IsNot Nothing Then
            ' A blank or zero GL company on the user falls through to the company default. The
            ' OverrideNull guard keeps a null column from being compared directly.
            If OverrideNull(companyRow("GLCompanyKey")) > 0 Then
              companyGLKey = OverrideNull(companyRow("GLCompanyKey"), -1)
            ElseIf defaultGLCompany > 0 Then
              companyGLKey = defaultGLCompany
            End If
          Else
            If defaultGLCompany > 0 Then
              companyGLKey = defaultGLCompany
            End If
          End If
        End If

        ' In restricted mode this clause is always added, even with "ALL". The list is limited to
        ' the GL companies listed for the user in tUserGLCompanyAccess, on top of any
        ' single-company match added below.
        whereStr += " AND GLCompanyKey in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ")"

      Else
        ' Without restriction, only the company default can fill in a missing GL company. The
        ' user's own GL company is not consulted.
        If companyGLKey < 1 And companyGLID.ToUpper <> "ALL" Then
          If defaultGLCompany > 0 Then
            companyGLKey = defaultGLCompany
          End If
        End If
      End If

      ' A key still at -1 or 0 adds no equality test, so every GL company allowed by the clauses
      ' above is listed.
      If companyGLKey > 0 Then
        whereStr += " AND GLCompanyKey = " & companyGLKey
      End If

    End If

    ' A blank Active value counts as 1, so unless the caller sends something else only active
    ' campaigns are listed.
    If OverrideBlank(filter("Active"), 1, "") = 1 Then
      whereStr += " AND Active = 1"
    End If

    ' The single AEKey and ProjectManagerKey filters are added only when positive. The plural key
    ' lists further down go to the procedure as parameters instead.
    If OverrideBlank(filter("AEKey"), 0, "") > 0 Then
      whereStr = whereStr & " AND AEKey = " & OverrideBlank(filter("AEKey"), 0, "")
    End If
    If OverrideBlank(filter("ProjectManagerKey"), 0, "") > 0 Then
      whereStr = whereStr & " AND ProjectManagerKey = " & OverrideBlank(filter("ProjectManagerKey"), 0, "")
    End If


    ' The WHERE string and the columns list must be complete before this call, because it takes
    ' both, along with the Campaign field set, for tCampaign.
    cfMgr.mergeSPCustomFields(d, companyKey, columns, "Campaign", "tCampaign", , whereStr, "Campaign")

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", companyKey)
    d.AddParameter("@UserKey", userKey)
    d.AddParameter("@ClientKeys", DBValue(filter("ClientKeys")))
    d.AddParameter("@AEKeys", DBValue(filter("AEKeys")))
    ' The resolved companyGLKey is sent, not the raw filter value, so the procedure sees the same
    ' GL company choice as the WHERE string.
    d.AddParameter("@GLCompanyKey", DBValue(companyGLKey, -1))
    d.AddParameter("@Active", DBValue(OverrideBlank(filter("Active"), 1), 0))
    d.AddParameter("@RestrictToGLCompany", restrictToGLCompany)
    ' BudgetWarning defaults to 80 when the filter leaves it blank.
    d.AddParameter("@BudgetWarning", OverrideBlank(filter("BudgetWarning"), 80, ""))
    d.AddParameter("@ProjectManagerKeys", DBValue(filter("ProjectManagerKeys")))


    dt = d.ExecuteDataTable("sptCampaignGetListApp")
    addTable(dt, "campaigns")

    d.AutoCloseConnection = True

    Return setResponse()

  End Function

  ''' <summary>
  ''' Loads one campaign for its dashboard. Access is checked against the campaign key. The campaign
  ''' row from sptCampaignGetDetail gets its custom field values attached under "CF", and the visit
  ''' is recorded in the app history with the label "ID - Name".
  ''' </summary>
  Function loadCampaign(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    If Not checkAccess("tCampaign", parms("campaignKey")) Then
      Return setResponseAccessDenied()
    End If

    If Not loaded("loaded") Then
      packageSetup(data, "", "adminUserSettings,viewOtherCompanies,editOtherContacts,prjnotes,prjnotesedit,prjEditOthersDiary,deleteActivities", "UseDraftsWithConversations")
    End If

    d.RemoveParameters()
    d.AddParameter("@CampaignKey", parms("campaignKey"))
    d.AddParameter("@UserKey", userKey)
    Dim ds As DataSet = d.ExecuteDataset("sptCampaignGetDetail")

    ' The first table of the detail dataset must hold at least one row. Rows(0) raises an
    ' exception if the procedure returns none.
    Dim campaign As ASObject = u.getASObjectFromDataRow(ds.Tables(0).Rows(0))


    ' The history label joins ID and name, for example "C100" and "Spring Launch" become "C100 -
    ' Spring Launch".
    Dim activityName As String = campaign("CampaignID") + " - " + campaign("CampaignName")

    Dim cfMgr As New CFManager
    Dim fieldSetkey As Long = cfMgr.getFieldSetKey("Campaign", companyKey)
    ' A campaign with no CustomFieldKey is treated as key 0 when its values are loaded for the
    ' company's Campaign field set.
    campaign("CF") = cfMgr.loadCF(fieldSetkey, OverrideNull(campaign("CustomFieldKey"), 0), , userKey)

    data.Add("campaign", campaign)

    logAppHistory(companyKey, userKey, "Campaigns", "campaigns.dashboard.dash", parms("campaignKey"), activityName, "", "i-campaigns")
    Return setResponse()
  End Function

  ''' <summary>
  ''' Returns the action log of one campaign, newest first, optionally limited to entries of one
  ''' user. ActionDate values are shifted into the time zone stored on the current user's row.
  ''' </summary>
  Function getCampaignFeed(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    Dim campaignKey As Long = OverrideBlank(parms("campaignKey"), 0)
    Dim selectedUserKey As Long = OverrideBlank(parms("selectedUserKey"), 0)

    If Not checkAccess("tCampaign", campaignKey) Then
      Return setResponseAccessDenied()
    End If

    If Not loaded("loaded") Then
      packageSetup(data)
    End If

    Dim campaignData As ASObject = u.getASObjectFromDataRow(GetCampaignRow(campaignKey))
    ' The returned campaign data always carries SelectedUserKey 0 and an empty SelectedName,
    ' whatever selectedUserKey was sent. Only the feed query below uses that parameter.
    campaignData("SelectedUserKey") = 0
    campaignData("SelectedName") = ""
    data.Add("campaignData", campaignData)

    Dim userRow As DataRow = GetUserRow(userKey)

    Dim sql As String = ""
    d.RemoveParameters()
    d.AddParameter("@campaignKey", campaignKey.ToString)
    d.AddParameter("@selectedUserKey", selectedUserKey.ToString)

    sql = "Select * "
    sql += " From vActionLog (nolock) Where CampaignKey = @campaignKey"

    ' The user filter is added only for a positive key, so 0 or a blank value returns every user's
    ' entries for the campaign.
    If selectedUserKey > 0 Then
      sql += " AND UserKey = @selectedUserKey"
    End If
    sql += " Order By ActionDate DESC"

    Dim dt As DataTable = d.ExecuteDataTable(System.Data.CommandType.Text, sql)

    ' Times are converted to the current user's time zone, not the selected user's, because
    ' userRow is read for userKey.
    TableToLocalTime(dt, "ActionDate", userRow("TimeZone"))
    addTable(dt, "feed")


    Return setResponse()

  End Function


  ''' <summary>
  ''' Returns the campaign with its segments, projects and templates for the projects view. Tables
  ''' 0, 1, 3 and 4 of sptCampaignGetDetail are read as campaign, segments, projects and templates.
  ''' Table 2 is not used here.
  ''' </summary>
  Function getCampaignProjects(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response
    Dim campaignKey As Long = OverrideBlank(parms("campaignKey"), 0)


    If Not checkAccess("tCampaign", campaignKey, "", True, False, True) Then
      Return setResponseAccessDenied()
    End If

    If Not loaded("loaded") Then
      packageSetup(data, "", "prjEditCampaign,prjViewCampaign,prjViewSetupAccounting,adminUserSettings,adminCreateProject", "RequireCampaignProjectClientMatch,MultiCurrency,DefaultAutoIDTask,ShowProjectManager", "productionCampProjects")
    End If

    d.RemoveParameters()
    d.AddParameter("@CampaignKey", campaignKey)

    Dim ds As DataSet = d.ExecuteDataset("sptCampaignGetDetail")
    ' Here the campaign goes out as a one-element list, while loadCampaign and
    ' getCampaignProjectsByCampaignID send the bare object under the same "campaign" key.
    Dim campaignData As New List(Of ASObject)

    Dim campaign As ASObject = u.getASObjectFromDataRow(ds.Tables(0).Rows(0))

    Dim cfMgr As New CFManager
    Dim fieldSetkey As Long = cfMgr.getFieldSetKey("Campaign", companyKey)
    campaign("CF") = cfMgr.loadCF(fieldSetkey, OverrideNull(campaign("CustomFieldKey"), 0), , userKey)

    campaignData.Add(campaign)

    data.Add("campaign", campaignData)

    addTable(ds.Tables(1), "segments")

    ' The segment lookup is built from the same segment table that goes out as "segments", keyed
    ' by CampaignSegmentKey and labelled by SegmentName.
    Dim segmentLookup As Array = WJAPP.Framework.LookupUtils.packageLookupList(ds.Tables(1), "SegmentName", "CampaignSegmentKey", "", "", , , , , "All")
    data.Add("segmentLookup", segmentLookup)

    addTable(ds.Tables(3), "projects")
    addTable(ds.Tables(4), "templates")

    Return setResponse()

  End Function

  ''' <summary>
  ''' Does the same job as getCampaignProjects, but takes the campaign's ID string. The ID is first
  ''' resolved to a key within this company, then access is checked on that key.
  ''' </summary>
  Function getCampaignProjectsByCampaignID(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response
    Dim campaignID As String = OverrideBlank(parms("campaignID"), String.Empty)


    d.RemoveParameters()
    d.AddParameter("@CompanyKey", companyKey)
    d.AddParameter("@CampaignID", campaignID)

    Dim campRow As DataRow = d.ExecuteDataRow("sptCampaignGetByID")
    ' An ID with no campaign in this company gets access denied rather than a separate not-found
    ' error.
    If campRow Is Nothing Then Return setResponseAccessDenied()
    Dim campaignKey As Long = OverrideBlank(campRow("campaignKey"), 0)

    If Not checkAccess("tCampaign", campaignKey, "", True, False, True) Then
      Return setResponseAccessDenied()
    End If

    If Not loaded("loaded") Then
      ' This permission list leaves out adminCreateProject, which getCampaignProjects requests, so
      ' the two screens may get different permission flags.
      packageSetup(data, "", "prjEditCampaign,prjViewCampaign,prjViewSetupAccounting,adminUserSettings", "RequireCampaignProjectClientMatch,MultiCurrency,DefaultAutoIDTask,ShowProjectManager", "productionCampProjects")
    End If

    d.RemoveParameters()
    d.AddParameter("@CampaignKey", campaignKey)

    Dim ds As DataSet = d.ExecuteDataset("sptCampaignGetDetail")

    Dim campaign As ASObject = u.getASObjectFromDataRow(ds.Tables(0).Rows(0))

    Dim cfMgr As New CFManager
    Dim fieldSetkey As Long = cfMgr.getFieldSetKey("Campaign", companyKey)
    campaign("CF") = cfMgr.loadCF(fieldSetkey, OverrideNull(campaign("CustomFieldKey"), 0), , userKey)

    data.Add("campaign", campaign)

    addTable(ds.Tables(1), "segments")

    Dim segmentLookup As Array = WJAPP.Framework.LookupUtils.packageLookupList(ds.Tables(1), "SegmentName", "CampaignSegmentKey", "", "", , , , , "All")
    data.Add("segmentLookup", segmentLookup)

    addTable(ds.Tables(3), "projects")
    addTable(ds.Tables(4), "templates")

    Return setResponse()

  End Function

  ''' <summary>
  ''' Searches for projects that can be linked to a campaign. They must be in this company, not be
  ''' templates, not already be in a campaign, and match the search text, client, currency and GL
  ''' company rules. Results are ordered by client name, then project number.
  ''' </summary>
  Function getAvailableLinkProjects(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    Dim campaignKey As Long = OverrideBlank(parms("campaignKey"), 0)

    ' A zero or blank campaignKey skips the campaign access check, so the search also works before
    ' a campaign exists.
    If campaignKey > 0 AndAlso Not checkAccess("tCampaign", campaignKey) Then
      Return setResponseAccessDenied()
    End If
    'move the excludeProjectKeys to a list of strings first, then remove any characters that aren't digits
    Dim excludeProjectKeys As List(Of String) = New List(Of String)
    ' Only values that parse as whole numbers reach the NOT IN list, and they are rewritten from
    ' the parsed Long. Example: "12, abc, 7" gives "12, 7". Text never reaches the SQL this way.
    For Each pKey As String In OverrideBlank(parms("excludeProjectKeys"), "").Split(",")
      Dim digiterizedValue As Long
      If Long.TryParse(pKey.Trim(), digiterizedValue) Then
        excludeProjectKeys.Add(digiterizedValue.ToString())
      End If
    Next
    ' The search text is uppercased to match the UPPER() comparisons on number, name and client.
    ' Description is compared as stored.
    Dim searchText As String = OverrideBlank(parms("searchText")).ToUpper
    Dim billBy As Int16 = OverrideBlank(parms("billBy"), 0)
    Dim clientKey As Long = OverrideBlank(parms("clientKey"), 0)
    Dim glCompanyKey As Long = OverrideBlank(parms("glCompanyKey"), 0)
    Dim clientsMatch As Boolean = OverrideBlank(parms("clientsMatch"), False)
    Dim multiCurrency As Int16 = OverrideBlank(parms("multiCurrency"), 0)
    Dim currencyID As String = OverrideBlank(parms("currencyID"), "")

    d.RemoveParameters()
    d.AddParameter("@companyKey", companyKey)

    Dim sql As String = "SELECT p.ProjectKey, p.ProjectNumber + ' ' + p.ProjectName as ProjectFullName, c.CompanyName"
    sql += " FROM tProject p (nolock)"
    sql += " LEFT JOIN tCompany c (nolock) on p.ClientKey = c.CompanyKey"
    sql += " WHERE p.CompanyKey = @companyKey"
    If OverrideBlank(parms("activeOnly"), False, "") Then
      sql += " AND p.Active = 1"
    End If
    sql += " AND ISNULL(p.Template, 0) = 0"
    sql += " AND ISNULL(p.CampaignKey, 0) = 0"

    ' Client matching is used when clientsMatch is set, or when billBy is 2. Projects of child
    ' companies whose ParentCompanyKey is the client also match.
    If clientsMatch Then
      d.AddParameter("@clientKey", clientKey)
      sql += " AND (p.ClientKey = @clientKey OR c.ParentCompanyKey = @clientKey)"
    Else
      If billBy = 2 Then
        d.AddParameter("@clientKey", clientKey)
        sql += " AND (p.ClientKey = @clientKey OR c.ParentCompanyKey = @clientKey)"
      End If
    End If

    ' In multi-currency mode, an empty currencyID matches only projects with a null CurrencyID,
    ' not every currency.
    If multiCurrency = 1 Then
      If currencyID.Length = 0 Then
        sql += " AND p.CurrencyID is null "
      Else
        d.AddParameter("@currencyID", currencyID)
        sql += " AND p.CurrencyID = @currencyID"
      End If
    End If

    ' glCompanyKey 0 matches projects with a null GL company through ISNULL. Projects in GL
    ' companies mapped from this one in tGLCompanyMap are also accepted.
    d.AddParameter("@glCompanyKey", glCompanyKey)
    d.AddParameter("@searchText", searchText)
    If excludeProjectKeys.Count > 0 Then
      sql = sql & " AND p.ProjectKey NOT IN (" & String.Join(", ", excludeProjectKeys) & ")"
    End If
    sql += " AND (UPPER(p.ProjectNumber) like '%' + @searchText + '%' "
    sql += " OR UPPER(p.ProjectName) like '%' + @searchText + '%' "
    sql += " OR UPPER(c.CompanyName) like '%' + @searchText + '%' "
    sql += " OR p.Description like '%' + @searchText + '%' )"
    sql += vbCrLf + " AND (ISNULL(p.GLCompanyKey, 0) = @glCompanyKey"
    sql += "  OR "
    sql += " ( p.GLCompanyKey in (Select TargetGLCompanyKey from tGLCompanyMap (nolock) Where SourceGLCompanyKey = @glCompanyKey))"
    sql += " ) "

    Dim restrictToGLCompany As Boolean = f.restrictToGLCompany(userKey)
    ' When restrictToGLCompany is true for this user, the results are also limited to GL companies
    ' listed for the user in tUserGLCompanyAccess.
    If restrictToGLCompany Then
      d.AddParameter("@userKey", userKey)
      sql += vbCrLf + " AND ( p.GLCompanyKey in (Select GLCompanyKey from tUserGLCompanyAccess (nolock) Where UserKey = @userKey))"
    End If

    sql += vbCrLf + " Order By c.CompanyName, p.ProjectNumber"

    addTable(d.ExecuteDataTable(CommandType.Text, sql), "foundProjects")

    Return setResponse()
  End Function

  ''' <summary>
  ''' Turns the filter key lists sent by the client into display data. For account executives and
  ''' project managers it returns the cleaned key string, the matching user rows and a "|"-joined
  ''' name string. For the GL company it returns key, ID and name, falling back to "All".
  ''' </summary>
  Function getFilterOptions(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    Dim AEs As ArrayList = Nothing, ProjectManagers As ArrayList = Nothing
    Dim fltAENames As String = "", fltProjectManagerNames As String = ""
    Dim delim As String = ""

    Dim aeKeys As New List(Of String)
    ' Non-numeric entries are dropped, so only parsed Long values are joined into the IN list used
    ' below.
    For Each aeKey As String In OverrideBlank(parms("AEKeys"), "").Split(",")
      Dim digiterizedValue As Long
      If Long.TryParse(aeKey.Trim(), digiterizedValue) Then
        aeKeys.Add(digiterizedValue.ToString())
      End If
    Next

    Dim projectManagerKeys As New List(Of String)
    For Each pKey As String In OverrideBlank(parms("ProjectManagerKeys"), "").Split(",")
      Dim digiterizedValue As Long
      If Long.TryParse(pKey.Trim(), digiterizedValue) Then
        projectManagerKeys.Add(digiterizedValue.ToString())
      End If
    Next

    ' An empty list becomes the string "-1", which the branches below treat as "no filter" and
    ' answer with empty names and no rows.
    Dim fltAEKeys As String = If(aeKeys.Count > 0, String.Join(",", aeKeys), "-1")
    Dim fltProjectManagerKeys As String = If(projectManagerKeys.Count > 0, String.Join(",", projectManagerKeys), "-1")

    If OverrideBlank(fltAEKeys).Length > 0 Then
      If fltAEKeys = "-1" Then ' check for the string to avoid reloading a list of NA/T entries every time
        fltAENames = ""
        AEs = Nothing
      Else
        d.RemoveParameters()
        ' Names are joined in the order the rows come back. For example, keys "5,9" give something
        ' like "Ann|Bob". Only users of this company are found, so keys from other companies give
        ' no name.
        AEs = d.ExecuteArrayList(CommandType.Text, "Select UserKey, UserName from vUserName (nolock) where CompanyKey = " & companyKey & " And UserKey In (" & fltAEKeys & ")")
        For Each AE In AEs
          fltAENames += delim & AE("UserName")
          delim = "|"
        Next
      End If
    Else
      fltAENames = ""
      AEs = Nothing
    End If

    data("AEKeys") = fltAEKeys
    data("AEName") = AEs
    data("AENames") = fltAENames

    If OverrideBlank(fltProjectManagerKeys).Length > 0 Then
      If fltProjectManagerKeys = "-1" Then
        fltProjectManagerNames = ""
        ProjectManagers = Nothing
      Else
        d.RemoveParameters()
        ProjectManagers = d.ExecuteArrayList(CommandType.Text, "Select UserKey, UserName from vUserName (nolock) where CompanyKey = " & companyKey & " And UserKey In (" & fltProjectManagerKeys & ")")
        ' delim is reset here because it may still hold "|" from the account executive loop, which
        ' would put a stray separator before the first name.
        delim = ""
        For Each pm As Object In ProjectManagers
          fltProjectManagerNames += delim & pm("UserName")
          delim = "|"
        Next
      End If
    Else
      fltProjectManagerNames = ""
      ProjectManagers = Nothing
    End If

    data("ProjectManagerKeys") = fltProjectManagerKeys
    data("ProjectManagerName") = ProjectManagers
    data("ProjectManagerNames") = fltProjectManagerNames

    ' -1 means no GL company was requested. Any value that is not positive skips the lookup.
    Dim reqGLCompanyKey As Long = OverrideBlank(parms("GLCompanyKey"), -1)
    Dim GLCompany As DataRow = Nothing
    Dim GLCompanyID = ""
    Dim GLCompanyName = ""

    If reqGLCompanyKey > 0 Then
      d.RemoveParameters()
      d.AddParameter("@CompanyKey", companyKey)
      d.AddParameter("@GLCompanyKey", reqGLCompanyKey)
      ' The GL company must belong to this company. A key from another company finds no row and is
      ' reported as "All".
      GLCompany = d.ExecuteDataRow(CommandType.Text, "SELECT GLCompanyID, GLCompanyName FROM tGLCompany (nolock) WHERE GLCompanyKey = @GLCompanyKey AND CompanyKey = @CompanyKey")

    End If

    If GLCompany IsNot Nothing Then
      GLCompanyID = GLCompany("GLCompanyID")
      GLCompanyName = GLCompany("GLCompanyName")
    Else
      ' With no matching row, the key returned is normalised to -1 and ID and name are set to
      ' "All". The client therefore gets a consistent "no GL company filter" state.
      reqGLCompanyKey = -1
      GLCompanyID = "All"
      GLCompanyName = "All"
    End If

    data("glCompanyKey") = reqGLCompanyKey
    data("glCompanyID") = GLCompanyID
    data("glCompanyName") = GLCompanyName

    Return setResponse()

  End Function

  ''' <summary>
  ''' Sends the Campaign custom field definitions with no stored values, loaded with custom field
  ''' key 0, for a form that edits several campaigns at once. updateCampaignCustomFields takes that
  ''' form's result.
  ''' </summary>
  Function getMultipleCampaignCustomFields(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response

    Dim cfMgr As New CFManager
    Dim fieldSetkey As Long = cfMgr.getFieldSetKey("Campaign", companyKey)
    Dim campaign As New ASObject

    campaign("CF") = cfMgr.loadCF(fieldSetkey, 0, False, userKey)

    data.Add("campaign", campaign)

    Return setResponse()

  End Function
  ''' <summary>
  ''' Writes custom field values to several campaigns at once. keys is a comma-separated list of
  ''' campaign keys. options.CF.fields lists the field definitions, options.CF.values holds the
  ''' values, and an options flag per field says whether that field is changed.
  ''' </summary>
  Function updateCampaignCustomFields(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    Dim optionsAS As ASObject = parms("options")
    Dim keys As String = parms("keys")
    Dim cfFieldsAS = optionsAS("CF")("fields")
    Dim cfValuesAS As Asobject = optionsAS("CF")("values")


    ' With no fields there is nothing to write, and no access checks or updates happen.
    If cfFieldsAS.Length > 0 Then
      Dim keyArray As String() = keys.Split(",")
      Dim whereClause As String = ""
      ' Every key is checked before any value is written, so one inaccessible campaign denies the
      ' whole request and nothing changes.
      For Each k In keyArray
        If Not checkAccess("tCampaign", k) Then
          Return setResponseAccessDenied()
        End If

      Next

      ' keyCount is the last index, not the count, because the loop bound is inclusive. Three keys
      ' give 0 To 2.
      Dim keyCount As Long = keyArray.Length - 1

      Dim campaignKey As Long

      Dim x As Long
      For x = 0 To keyCount

        campaignKey = keyArray.GetValue(x)

        For Each cfField In cfFieldsAS
          ' Each field is written only if its flag is 1. For FieldDefKey 42, the flag is
          ' options("change42") and the value is CF.values("f42").
          Dim testField As String = "change" + cfField("FieldDefKey").ToString
          If optionsAS(testField) = 1 Then
            d.RemoveParameters()
            d.AddParameter("@Entity", "tCampaign")
            d.AddParameter("@EntityKey", campaignKey)
            d.AddParameter("@FieldSetKey", cfField("FieldSetKey"))
            d.AddParameter("@FieldDefKey", cfField("FieldDefKey"))
            d.AddParameter("@FieldValue", DBValue(cfValuesAS("f" & cfField("FieldDefKey"))))
            d.AddParameter("@UserKey", userKey)
            d.ExecNonQuery("spCF_tFieldValueInsertUpdate")

          End If


        Next
      Next


    End If

    Return setResponse()

  End Function

  ''' <summary>
  ''' Saves one campaign segment, inserting or updating it, and then attaches the projects in
  ''' projectList to it. Entries with LinkProject = 1 move an existing project into the campaign.
  ''' Every other entry is a template key, and a new project is copied from that template and
  ''' linked. Finally, CampaignOrder is renumbered across the campaign.
  ''' </summary>
  Function updateCampaignSegment(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response


    Dim dbSession As New DBSession
    dbSession.Load("tUser", userKey)

    Dim segment As ASObject = parms("segment")
    Dim projectList As Array = parms("projectList")
    Dim campaignKey As Long = OverrideBlank(segment("CampaignKey"), 0, "")
    Dim campaignSegmentKey As Long = OverrideBlank(segment("CampaignSegmentKey"), 0, "")
    Dim campaignValue As ASObject = parms("campaign")
    Dim defaultAutoIDTask As Long = OverrideBlank(parms("DefaultAutoIDTask"), 0, "")
    Dim hasMultipleSegments As Integer = OverrideBlank(campaignValue("MultipleSegments"), 0, "")
    Dim newSegment As Boolean = False
    ' A negative CampaignSegmentKey marks a segment not yet saved. It decides whether the "Segment
    ' was added" event is logged.
    If campaignSegmentKey < 0 Then newSegment = True
    Dim leadID As String = OverrideBlank(campaignValue("LeadID"), "")
    Dim campaignOpportunity As Long = OverrideBlank(campaignValue("Opportunity"), 0, "")

    d.RemoveParameters()
    d.AddParameter("@CampaignSegmentKey", campaignSegmentKey)
    ' The existing segment row is read before the access checks, so its owning campaign can be
    ' compared with the campaign sent by the client.
    Dim segmentRow As DataRow = d.ExecuteDataRow("sptCampaignSegmentGet")

    If campaignKey <= 0 OrElse Not checkAccess("tCampaign", campaignKey) Then
      Return setResponseAccessDenied()
    End If
    ' An existing segment must already belong to the campaign being saved. This keeps a request
    ' from editing a segment of another campaign through an accessible one.
    If campaignSegmentKey > 0 AndAlso (segmentRow Is Nothing OrElse OverrideNull(segmentRow("CampaignKey"), 0) <> campaignKey) Then
      Return setResponseAccessDenied()
    End If

    Dim whereClause As String = ""
    d.RemoveParameters()
    d.AddParameter("@CampaignSegmentKey", campaignSegmentKey)
    d.AddParameter("@CampaignKey", DBValue(campaignKey))
    d.AddParameter("@SegmentName", DBValue(segment("SegmentName")))
    d.AddParameter("@SegmentDescription", DBValue(segment("SegmentDescription")))
    d.AddParameter("@DisplayOrder", OverrideBlank(segment("DisplayOrder"), 0, ""))
    d.AddParameter("@PlanStart", DBDateValue(segment("PlanStart")))
    d.AddParameter("@PlanComplete", DBDateValue(segment("PlanComplete")))
    d.AddParameter("@ProjectTypeKey", DBValue(OverrideBlank(segment("ProjectTypeKey"), 0, "")))
    d.AddParameter("@LeadKey", DBValue(OverrideBlank(segment("LeadKey"), 0, "")))
    d.ExecNonQuery("sptCampaignSegmentUpdate")
    ' The key read from ReturnValue after the update replaces the one sent, so a new segment's
    ' generated key is the one returned to the client and used when linking projects below.
    campaignSegmentKey = d.ReturnValue

    data.Add("CampaignSegmentKey", campaignSegmentKey)

    If newSegment Then
      LogEvent(companyKey, userKey, "Campaign", campaignKey, "Campaign Updated", 0, "Segment " & OverrideBlank(segment("SegmentName")) & " was added to the campaign", OverrideBlank(campaignValue("CampaignID")), "", campaignKey)
    End If


    Dim sql As String
    ' The MultipleSegments flag is set from the campaign values the client sent. If they say 0,
    ' the campaign row is switched to 1 when a segment is saved.
    If hasMultipleSegments = 0 Then
      d.RemoveParameters()
      d.AddParameter("@campaignKey", campaignKey.ToString)
      sql = "Update tCampaign set MultipleSegments = 1  where CampaignKey = @campaignKey"
      d.ExecNonQuery(CommandType.Text, sql)
    End If


    If projectList.Length > 0 Then
      Dim projList As Integer
      d.RemoveParameters()
      d.AddParameter("@campaignKey", campaignKey.ToString)
      ' New projects go after the highest current CampaignOrder. Example: a maximum of 4 and three
      ' projects give orders 5, 6 and 7. With no projects yet, the null maximum becomes 0 and
      ' numbering starts at 1.
      sql = "Select MAX(CampaignOrder) as MaxOrder from tProject (nolock) where CampaignKey = @campaignKey"
      Dim maxOrderRow As DataRow = d.ExecuteDataRow(CommandType.Text, sql)
      projList = OverrideNull(maxOrderRow("MaxOrder"), 0)

      For intProjCount = 0 To projectList.Length - 1

        Dim clientKey As Long = OverrideBlank(campaignValue("ClientKey"), 0, "")
        Dim campaignID = OverrideBlank(campaignValue("CampaignID"))
        Dim leadKey As Long = OverrideBlank(campaignValue("LeadKey"), 0, "")
        Dim glCompanyKey As Long = OverrideBlank(campaignValue("GLCompanyKey"), 0, "")
        Dim clientDivisionKey As Long = OverrideBlank(campaignValue("ClientDivisionKey"), 0, "")
        Dim clientProductKey As Long = OverrideBlank(campaignValue("ClientProductKey"), 0, "")
        Dim contactKey As Long = OverrideBlank(campaignValue("ContactKey"), 0, "")
        Dim clientLabel As String = "Client"

        ' The counter goes up before the entry is checked, so skipped entries leave gaps. The
        ' resetDisplayOrder call after the loop closes them.
        projList = projList + 1
        Dim projectKey As Long = OverrideBlank(projectList(intProjCount)("ProjectKey"), 0, "")

        If OverrideBlank(projectList(intProjCount)("LinkProject"), 0, "") = 1 Then 'linkProject is 1 we are simply linking an existing project to the campaign
          ' Projects that are invalid or not accessible are skipped silently. The other entries
          ' are still processed.
          If projectKey <= 0 OrElse Not checkAccess("tProject", projectKey) Then
            Continue For
          End If
          d.RemoveParameters()
          d.AddParameter("@campaignKey", campaignKey.ToString)
          d.AddParameter("@campaignSegmentKey", campaignSegmentKey.ToString)
          d.AddParameter("@campaignOrder", projList.ToString)
          d.AddParameter("@projectKey", projectKey.ToString)
          sql = "UPDATE tProject SET CampaignKey = @campaignKey, CampaignSegmentKey = @campaignSegmentKey, CampaignOrder = @campaignOrder WHERE ProjectKey = @projectKey"
          d.ExecNonQuery(CommandType.Text, sql)
        Else 'we are creating a new project and linking it to the campaign
          Dim projectRow As DataRow
        ' In the create branch, the entry's ProjectKey names the template to copy, not an existing
        ' project to move.
        Dim templateKey As Long = projectKey
          Dim projectNumber As String = ""
          Dim projectName As String = ""
          Dim fullProjectName As String = ""
          Dim campaignCurrencyID As String = ""
        Dim campaignClientOfficeKey As Long = 0

          d.RemoveParameters()
          d.AddParameter("@ProjectKey", templateKey)
          projectRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptProjectGet")
          ' A missing template stops the request with error -30. Projects created or linked for
          ' earlier entries stay in place, and the final renumbering does not run.
          If Not d.Populated Then 'should not happen, but an easy check
            appendError("-30", "row")
            Return setResponse()
          End If
          Dim ProjectTitle As String = OverrideNull(projectRow("ProjectName"), "")
          Dim ProjectStatusKey As Long = OverrideNull(projectRow("ProjectStatusKey"), 0)
          Dim ProjectTypeKey As Long = OverrideNull(projectRow("ProjectTypeKey"), 0)
          Dim ProjectColor As String = OverrideNull(projectRow("ProjectColor"), "")

          d.RemoveParameters()
          d.AddParameter("@CampaignKey", campaignKey)
          ' The campaign's currency and client office are applied to the new project. If the
          ' campaign row is not found, they stay "" and 0.
          projectRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptCampaignGet")
          If d.Populated Then
          campaignCurrencyID = OverrideNull(projectRow("CurrencyID"), "")
          campaignClientOfficeKey = OverrideNull(projectRow("ClientOfficeKey"), 0)
          End If

          d.RemoveParameters()
          d.AddParameter("@CompanyKey", clientKey)
          ' The campaign's client must exist, or the request stops with error -20. Its
          ' DefaultTeamKey becomes the team of the new project.
          projectRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptCompanyGet")
          If Not d.Populated Then
            appendError("-20", "row")
            Return setResponse()
          End If


          'Get Default Internal Approver from the RESPONSIBLE TEAM option in the client (tCompany table DefaultTeamKey) (constant 8)
          Dim defaultInternalApproverTeamKey As Long = OverrideNull(projectRow("DefaultTeamKey"), 0)


          'See if the first ProjectStatus should be applied
          d.RemoveParameters()
          d.AddParameter("@companyKey", companyKey)
          sql = "select ProjectStatusKey from tProjectStatus (nolock) where CompanyKey = @companyKey order by DisplayOrder"
          Dim dv As DataView = d.ExecuteDataView(CommandType.Text, sql)
          If d.Populated Then
            ' The first project status by DisplayOrder replaces the template's status whenever it
            ' is positive.
            Dim defaultProjectStatusKey As Long = OverrideNull(dv(0)("ProjectStatusKey"), 0)
            If defaultProjectStatusKey > 0 Then
              ProjectStatusKey = defaultProjectStatusKey
            End If
          End If

          Dim newProjectID = ""
          newProjectID = ""
          ' A number from sptProjectGetNextCampaignNum is used only for opportunity campaigns that
          ' have a lead ID. Otherwise ProjectNumber is sent as null to sptProjectCopy.
          If campaignOpportunity = 1 And leadID.Length > 0 Then
            'Check for AutoID for Campaign
            d.RemoveParameters()
            d.AddParameter("@CampaignKey", SqlDbType.Int, campaignKey)
            projectRow = d.ExecuteDataRow(System.Data.CommandType.StoredProcedure, "sptProjectGetNextCampaignNum")
            If d.Populated Then
              newProjectID = OverrideNull(projectRow("NextTranNo"), "")
            End If
          End If

          d.RemoveParameters()

          If campaignOpportunity = 1 And newProjectID.Length > 0 Then
            d.AddParameter("@Opportunity", SqlDbType.Int, campaignOpportunity)
            d.AddParameter("@ProjectNumber", SqlDbType.VarChar, 100, newProjectID)
          Else
            d.AddParameter("@ProjectNumber", SqlDbType.VarChar, 100, DBNull.Value)
          End If

          d.AddParameter("@UserKey", SqlDbType.Int, userKey)
          d.AddParameter("@ProjectName", ProjectTitle)
          d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
          d.AddParameter("@ProjectStatusKey", SqlDbType.Int, ProjectStatusKey)
          d.AddParameter("@ProjectTypeKey", SqlDbType.Int, ProjectTypeKey)
          d.AddParameter("@ClientDivisionKey", SqlDbType.Int, DBValue(clientDivisionKey))
          d.AddParameter("@ClientProductKey", SqlDbType.Int, DBValue(clientProductKey))
          d.AddParameter("@OfficeKey", SqlDbType.Int, DBValue(campaignClientOfficeKey))
          d.AddParameter("@GLCompanyKey", SqlDbType.Int, DBValue(glCompanyKey))
          d.AddParameter("@ClassKey", SqlDbType.Int, DBNull.Value)
          d.AddParameter("@ClientKey", SqlDbType.Int, clientKey)
          d.AddParameter("@RequestKey", SqlDbType.Int, DBNull.Value)
          ' The template is copied together with its estimate, which CopyEstimate 1 asks for. The
          ' new key comes back through the @oIdentity output and is read only after the return
          ' value is checked.
          d.AddParameter("@CopyProjectKey", SqlDbType.Int, projectKey)
          d.AddParameter("@CopyEstimate", SqlDbType.Int, 1)
          d.AddParameter("@CopyFrom", SqlDbType.Int, 16, 0)
          d.AddParameter("@EstimateInternalApprover", SqlDbType.Int, DBNull.Value)
          d.AddParameter("@AccountManager", SqlDbType.Int, DBNull.Value)
          d.AddParameter("@TeamKey", SqlDbType.Int, defaultInternalApproverTeamKey)
          d.AddParameter("@LeadKey", SqlDbType.Int, DBValue(leadKey))
          d.AddParameter("@ProjectColor", SqlDbType.VarChar, 50, ProjectColor)
          d.AddParameter("@ModelYear", SqlDbType.VarChar, 10, DBNull.Value)
          d.AddParameter("@CampaignKey", SqlDbType.Int, campaignKey)
          d.AddParameter("@DefaultRetainerKey", SqlDbType.Int, DBNull.Value)
          d.AddIdentity("@oIdentity")
          d.ExecNonQuery("sptProjectCopy")
          Dim newProjectKey As Long
          ' Return values -10, -5, -3 and -2 are reported as they are, and any other negative
          ' value becomes -50. Here the method returns response directly instead of calling
          ' setResponse, so projects made for earlier entries remain.
          If d.ReturnValue < 0 Then
            Select Case d.ReturnValue
              Case -10 : appendError("-10", "row")
              Case -5, -3, -2 : appendError(d.ReturnValue.ToString, "row")
              Case Else : appendError("-50", "row") 'shouldn't happen
            End Select
            Return response
          End If
          newProjectKey = d.GetIdentity("@oIdentity")

          d.RemoveParameters()
          d.AddParameter("@defaultAutoIDTask", defaultAutoIDTask)
          d.AddParameter("@contactKey", contactKey)
          d.AddParameter("@campaignCurrencyID", campaignCurrencyID)
          d.AddParameter("@newProjectKey", newProjectKey)
          ' The copied project gets the default auto-ID task and the campaign contact as billing
          ' contact. It takes the campaign currency only when the campaign has one, so otherwise
          ' the copied currency is kept.
          sql = "Update tProject SET AutoIDTask = @defaultAutoIDTask"
          sql += " , BillingContact = @contactKey"
          If campaignCurrencyID.Length > 0 Then
            sql += " , CurrencyID = @campaignCurrencyID"
          End If
          sql += " Where ProjectKey = @newProjectKey"
          d.ExecNonQuery(CommandType.Text, sql)

          'Fix Billing, linkto campaign, copy default board, custom fields
          d.RemoveParameters()
          d.AddParameter("@ProjectKey", newProjectKey)
          d.AddParameter("@CampaignKey", campaignKey)
          ' A segment key of 0 is handed to DBValue with 0 as its second argument, so this call is
          ' not given the raw 0.
          d.AddParameter("@CampaignSegmentKey", DBValue(campaignSegmentKey, 0))
          d.ExecNonQuery("sptProjectLinkToCampaign")

          ' The dashboard comes from the template key, so the new project starts with the
          ' template's default board.
          CopyDefaultDash(companyKey, userKey, projectKey, newProjectKey)

          d.RemoveParameters()
          d.AddParameter("@ProjectKey", newProjectKey)
          ' The project is read back to get the number and name that the copy assigned. They are
          ' used in the log entries.
          projectRow = d.ExecuteDataRow(System.Data.CommandType.StoredProcedure, "sptProjectGet")
          If d.Populated Then
            projectNumber = OverrideNull(projectRow("ProjectNumber"), "")
            projectName = OverrideNull(projectRow("ProjectName"), "")
            fullProjectName = OverrideNull(projectRow("ProjectNumber"), "") & " - " & OverrideNull(projectRow("ProjectName"), "")
          End If

          'notify users of add
          notifyUsersOfAdd(newProjectKey, clientLabel)

          'Log adding the project and also log adding a project to the campaign
          LogEvent(companyKey, userKey, "Project", newProjectKey, "Added", newProjectKey, "", projectNumber, "", 0)
          LogEvent(companyKey, userKey, "Campaign", campaignKey, "Campaign Updated", 0, "Project " & fullProjectName & " was added To the campaign", OverrideBlank(campaignID), "", campaignKey)

          RescheduleProject(newProjectKey, userKey, automationList)

          projectRow = GetProjectRow(newProjectKey)
          Dim newProjectOfficeKey As Long
          If d.Populated Then
            ' If the new project row references a custom field set, that set is copied with its
            ' values and the project is repointed to the copy.
            Dim newProjectCustomFieldKey As Long = OverrideNull(projectRow("CustomFieldKey"), 0)
            newProjectOfficeKey = OverrideNull(projectRow("OfficeKey"), 0)
            If newProjectCustomFieldKey > 0 Then
              'CustomFields
              d.RemoveParameters()
              d.AddParameter("@CustomFieldKey", SqlDbType.Int, newProjectCustomFieldKey)
              d.AddParameter("@CopyFieldValues", SqlDbType.Int, 1)
              d.AddParameter("@ObjectFieldSetKey", SqlDbType.Int, ParameterDirection.Output)
              d.ExecNonQuery(CommandType.StoredProcedure, "spCF_CopyFieldSet", True)
              ' The copy's key arrives in the @ObjectFieldSetKey output parameter. A result of 0
              ' or null leaves CustomFieldKey unchanged.
              Dim tempFieldSetKey As Long = OverrideNull(d.GetParameterValue("@ObjectFieldSetKey"), 0)
              If tempFieldSetKey > 0 Then
                d.RemoveParameters()
                d.AddParameter("@newCustomFieldKey", tempFieldSetKey)
                d.AddParameter("@newProjectKey", newProjectKey)
                sql = "update tProject Set CustomFieldKey = @newCustomFieldKey where ProjectKey = @newProjectKey"
                d.ExecNonQuery(CommandType.Text, sql)
              End If
              'End Custom Fields
            End If
          End If

          ' For a template copy, specs, project files and assignments follow. The new project's
          ' office goes to the file copy as destOfficeKey.
          If templateKey > 0 Then
            Dim copyData As New ASObject
            copyData("copyProjectKey") = templateKey
            copyData("destOfficeKey") = newProjectOfficeKey
            copyData("projectKey") = newProjectKey
            CopySpecs("Project", templateKey, newProjectKey)
            ' copy assignments
            Dim projSetup As New WJAPP.Modules.Projects.Setup
            Dim copyResult As ASObject
            Dim copyRequest2 As New RemoteObjectRequest(companyKey, userKey)

            copyRequest2.clearParams()
            copyRequest2.addParam("copyData", copyData)
            copyResult = projSetup.copyProjectFiles(copyRequest2)
            projSetup.copyAssignments(templateKey, newProjectKey)
          End If

        End If

      Next

      ' After all entries, CampaignOrder is rewritten across every project of the campaign,
      ' closing gaps left by skipped entries.
      d.RemoveParameters()
      d.AddParameter("@CampaignKey", campaignKey)
      d.AddParameter("@IncludeTasks", 0)
      Dim projListDv As DataView = d.ExecuteDataView("sptCampaignGetProjectList")
      resetDisplayOrder(projListDv, "tProject", "ProjectKey", "CampaignOrder")

    End If

    Return setResponse()

  End Function

  ''' <summary>
  ''' Writes new CampaignOrder values for the projects in updatedProjects. When
  ''' updateSelectedProject is true, the matching selected project also gets its segment set. Both
  ''' lists are echoed back to the client.
  ''' </summary>
  Function updateProjectDisplayOrders(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    Dim projectList As Array = parms("updatedProjects")
    Dim updateSelectedProject As Boolean = OverrideBlank(parms("updateSelectedProject"), False, "")
    Dim selectedProject As ASObject = parms("selectedProject")
    Dim selectedSegmentKey As Long = OverrideBlank(selectedProject("CampaignSegmentKey"), 0, "")
    Dim hasMultipleSegments As Boolean = OverrideBlank(parms("hasMultipleSegments"), False, "")


    Dim newProjectOrder As Integer = 0
    Dim i As Long
    Dim sql As String = String.Empty

    For i = 0 To projectList.Length - 1

      Dim _project As ASObject = projectList.GetValue(i)

      ' Access is checked project by project. A denied project ends the request, but updates
      ' already written for earlier projects stay.
      If Not checkAccess("tProject", OverrideBlank(_project("ProjectKey"), 0, "")) Then
        Return setResponseAccessDenied()
      End If

      If hasMultipleSegments Then
        ' With several segments, the order is the overall campaign position minus
        ' UpdateProjectCampaignOrder. For example, 7 - 2 gives 5. With one segment, CampaignOrder
        ' is taken as it is.
        newProjectOrder = _project("OverAllCampaignOrder") - _project("UpdateProjectCampaignOrder")
      Else
        newProjectOrder = _project("CampaignOrder")
      End If

      ' Orders below 1 are clamped to 1. For example, 2 - 3 = -1 is stored as 1.
      If newProjectOrder < 1 Then
        newProjectOrder = 1
      End If


      'If updating the selected project, also change the segment if appropriate
      If updateSelectedProject Then
        If _project("ProjectKey") = selectedProject("ProjectKey") Then
          ' A selected segment key below 1 moves the project out of any segment by setting
          ' CampaignSegmentKey to NULL.
          If selectedSegmentKey < 1 Then
            d.RemoveParameters()
            d.AddParameter("@newCampaignOrder", newProjectOrder.ToString)
            d.AddParameter("@projectKey", _project("ProjectKey"))
            sql = "Update tProject Set CampaignOrder = @newCampaignOrder, CampaignSegmentKey =  NULL where ProjectKey = @projectKey"
          Else
            d.RemoveParameters()
            d.AddParameter("@newCampaignOrder", newProjectOrder.ToString)
            d.AddParameter("@assignedCampaignSegmentKey", selectedSegmentKey)
            d.AddParameter("@projectKey", _project("ProjectKey"))
            sql = "Update tProject Set CampaignOrder = @newCampaignOrder, CampaignSegmentKey = @assignedCampaignSegmentKey where ProjectKey = @projectKey"
          End If
        Else
          d.RemoveParameters()
          d.AddParameter("@newCampaignOrder", newProjectOrder.ToString)
          d.AddParameter("@projectKey", _project("ProjectKey"))
          sql = "Update tProject Set CampaignOrder = @newCampaignOrder where ProjectKey = @projectKey"
        End If
      Else
        d.RemoveParameters()
        d.AddParameter("@newCampaignOrder", newProjectOrder.ToString)
        d.AddParameter("@projectKey", _project("ProjectKey"))
        sql = "Update tProject Set CampaignOrder = @newCampaignOrder where ProjectKey = @projectKey"
      End If

      d.ExecNonQuery(CommandType.Text, sql)

    Next

    data.Add("updatedProjects", projectList)
    data.Add("selectedProject", selectedProject)

    Return setResponse()

  End Function


  ''' <summary>
  ''' Saves a drag-and-drop reorder. Segment DisplayOrder values are written first, then project
  ''' CampaignOrder values, which use the same "overall minus update" formula as
  ''' updateProjectDisplayOrders.
  ''' </summary>
  Function updateCampaignDisplayOrders(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    Dim segmentList As Array = parms("updatedSegments")
    Dim projectList As Array = parms("updatedProjects")
    Dim i As Long
    Dim sql As String = String.Empty

    Dim _segment As ASObject

    For i = 0 To segmentList.Length - 1
      _segment = segmentList.GetValue(i)

      ' Segment access is judged through the campaign that owns the segment. A denied segment ends
      ' the request after earlier rows were already updated.
      If Not canAccessSegment(OverrideBlank(_segment("CampaignSegmentKey"), 0, "")) Then
        Return setResponseAccessDenied()
      End If

      d.RemoveParameters()
      d.AddParameter("@displayOrder", _segment("DisplayOrder").ToString)
      d.AddParameter("@campaignSegmentKey", _segment("CampaignSegmentKey").ToString)
      sql = "Update tCampaignSegment Set DisplayOrder = @displayOrder where CampaignSegmentKey = @campaignSegmentKey"
      d.ExecNonQuery(CommandType.Text, sql)

    Next

    Dim newProjectOrder As Integer = 0
    Dim ii As Long
    Dim sql2 As String = String.Empty
    Dim _project As ASObject

    For ii = 0 To projectList.Length - 1
      _project = projectList.GetValue(ii)
      If Not checkAccess("tProject", OverrideBlank(_project("ProjectKey"), 0, "")) Then
        Return setResponseAccessDenied()
      End If
      newProjectOrder = _project("OverAllCampaignOrder") - _project("UpdateProjectCampaignOrder")
      If newProjectOrder < 1 Then
        newProjectOrder = 1
      End If
      d.RemoveParameters()
      d.AddParameter("@newCampaignOrder", newProjectOrder.ToString)
      d.AddParameter("@projectKey", _project("ProjectKey"))
      sql2 = "Update tProject Set CampaignOrder = @newCampaignOrder where ProjectKey = @projectKey"
      d.ExecNonQuery(CommandType.Text, sql2)
    Next

    Return setResponse()

  End Function

  Function updateMultiple(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response
    Dim optionsAS As ASObject = parms("options")
    Dim keys As String = parms("keys")
    Dim keyArray As String() = keys.Split(",")
    Dim sql As String = ""

    Try
      ' All keys are checked before the connection is held open or anything is written.
      For Each k In keyArray
        If Not checkAccess("tCampaign", k) Then
          Return setResponseAccessDenied()
        End If
      Next

      Dim campKeys As Array = keys.Split(",")
      ' #campKeys exists only within the database session, so the connection must stay open from
      ' CREATE TABLE through the final UPDATE.
      d.AutoCloseConnection = False

      Dim sql2 As String = "CREATE TABLE #campKeys (CampaignKey int NULL)"
      d.RemoveParameters()
      d.ExecNonQuery(CommandType.Text, sql2, True)

      For Each campKey In campKeys
        d.RemoveParameters()
        ' Blank keys are inserted as 0, which matches no campaign in the join.
        d.AddParameter("@campKey", OverrideBlank(campKey, 0, ""))
        sql2 = " INSERT #campKeys (CampaignKey) VALUES (@campKey)"
        d.ExecNonQuery(CommandType.Text, sql2, True)
      Next


      'start the sql for the update
      'format the updates as given by user
      If CBool(optionsAS("changeActive")) Then
        ' Assignments are joined with commas as flags are found. For example, changeActive and
        ' changeOffice give "Active = @active, OfficeKey = @officeKey". Parameters are added one
        ' after another, with no clearing, so all of them reach the final statement.
        If sql.Length > 0 Then sql += ","
        d.AddParameter("@active", optionsAS("Active"))
        sql += "Active = @active"
      End If
      If CBool(optionsAS("changeOffice")) Then
        If sql.Length > 0 Then sql += ", "
        d.AddParameter("@officeKey", DBValue(optionsAS("OfficeKey")))
        sql += "OfficeKey = @officeKey"
      End If
      If CBool(optionsAS("changeAccountManager")) Then
        If sql.Length > 0 Then sql += ","
        d.AddParameter("@AEKey", (SQLValue(optionsAS("AEKey"))))
        sql += "AEKey = @AEKey"
      End If
      If CBool(optionsAS("changeProjectManager")) Then
        If sql.Length > 0 Then sql += ","
        d.AddParameter("@PMKey", (SQLValue(optionsAS("PMKey"))))
        sql += "PMKey = @PMKey"
      End If
      If CBool(optionsAS("changeLayout")) Then
        If sql.Length > 0 Then sql += ","
        d.AddParameter("@layoutKey", (SQLValue(optionsAS("LayoutKey"))))
        sql += "LayoutKey = @layoutKey"
      End If
      If CBool(optionsAS("changeStartDate")) Then
        If sql.Length > 0 Then sql += ","
        d.AddParameter("@startDate", optionsAS("StartDate"))
        sql += "StartDate = @startDate"
      End If
      If CBool(optionsAS("changeEndDate")) Then
        If sql.Length > 0 Then sql += ","
        d.AddParameter("@endDate", optionsAS("EndDate"))
        sql += "EndDate = @endDate"
      End If
      If CBool(optionsAS("changeDescription")) Then
        If sql.Length > 0 Then sql += ","
        d.AddParameter("@description", (SQLValue(optionsAS("Description"))))
        sql += "Description = @description"
      End If
      If CBool(optionsAS("changeObjective")) Then
        If sql.Length > 0 Then sql += ","
        d.AddParameter("@objective", (SQLValue(optionsAS("Objective"))))
        sql += "Objective = @objective"
      End If

      If CBool(optionsAS("changeBillBy")) Then
        If sql.Length > 0 Then sql += ","
        d.AddParameter("@billBy", (SQLValue(optionsAS("BillByKey"))))
        sql += "BillBy = @billBy"
      End If
      If CBool(optionsAS("changeUseCampaignBudget")) Then
        If sql.Length > 0 Then sql += ","
        d.AddParameter("@useCampaignBudget", (SQLValue(optionsAS("UseCampaignBudget"))))
        sql += "UseCampaignBudget = @useCampaignBudget"
      End If
      If CBool(optionsAS("changeExpensesNotIncluded")) Then
        If sql.Length > 0 Then sql += ","
        d.AddParameter("@expensesNotIncluded", (SQLValue(optionsAS("ExpensesNotIncluded"))))
        sql += "ExpensesNotIncluded = @expensesNotIncluded"
      End If

      'then add the where in portion based on the selected codes
      If sql.Length > 0 Then
        d.ExecNonQuery(CommandType.Text, "UPDATE tCampaign Set " & sql & " FROM tCampaign  INNER JOIN #campKeys ON tCampaign.CampaignKey = #campKeys.CampaignKey", True)
      End If

    Catch ex As Exception
      ' On any exception, AutoCloseConnection is set back before the exception is re-thrown, so a
      ' failed request doesn't leave the connection open.
      d.AutoCloseConnection = True
      Throw
    End Try

    d.AutoCloseConnection = True
    Return setResponse()
  End Function


  ''' <summary>
  ''' Links existing projects to a campaign and optional segment through sptProjectLinkToCampaign.
  ''' It writes a log entry on both the campaign and the project for each successful link.
  ''' </summary>
  Function linkToProjects(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response

    Dim campaignKey As Long = OverrideBlank(parms("campaignKey"), 0, "")

    If campaignKey <= 0 OrElse Not checkAccess("tCampaign", campaignKey) Then
      Return setResponseAccessDenied()
    End If

    Dim f As New Functions
    Dim forProjectKey As Long
    Dim projectList As Array = parms("projectList")
    Dim campaignSegmentKey As Long = OverrideBlank(parms("campaignSegmentKey"), 0, "")
    Dim projectNumber As String
    Dim projectRow As DataRow = Nothing
    ' The campaign row is read once, and its CampaignID is used in every log message of the loop.
    Dim campaignRow As DataRow = f.GetCampaignRow(campaignKey)

    For i = 0 To projectList.Length - 1
      forProjectKey = OverrideBlank(projectList.GetValue(i)("ProjectKey"), 0, "")

      ' Projects that are invalid or not accessible are skipped, and the rest of the list is still
      ' linked.
      If forProjectKey <= 0 OrElse Not checkAccess("tProject", forProjectKey) Then
        Continue For
      End If

      projectRow = f.GetProjectRow(forProjectKey)
      ' The label has the form "Number - Name", for example "P200 - Brochure".
      projectNumber = projectRow("ProjectNumber") + " - " + projectRow("ProjectName")

      'okay, we should be good to go, link the project to the campaign
      d.RemoveParameters()
      d.AddParameter("@ProjectKey", forProjectKey)
      d.AddParameter("@CampaignKey", campaignKey)
      d.AddParameter("@CampaignSegmentKey", DBValue(campaignSegmentKey, 0))
      d.ExecNonQuery("sptProjectLinkToCampaign")
      ' Log entries are written only when the link procedure returns zero or more.
      If d.ReturnValue >= 0 Then
        'log the campaign change
        f.LogEvent(companyKey, userKey, "Campaign", campaignKey, "Campaign Updated", 0, "Project " & projectNumber & " was linked To the campaign " &
            OverrideBlank(campaignRow("CampaignID")), OverrideBlank(campaignRow("CampaignID")), "", campaignKey)
        f.LogEvent(companyKey, userKey, "Project", forProjectKey, "Project Campaign Updated", forProjectKey, "Project " & projectNumber & " was linked To the campaign " &
            OverrideBlank(campaignRow("CampaignID")), OverrideBlank(projectRow("ProjectNumber")), "", 0)
      End If
    Next

    Return setResponse()
  End Function

  ''' <summary>
  ''' Returns False when the segment doesn't exist. Otherwise it returns the access check for the
  ''' campaign that owns it, with a null CampaignKey checked as 0.
  ''' </summary>
  Private Function canAccessSegment(ByVal segmentKey As Long) As Boolean
    d.RemoveParameters()
    d.AddParameter("@CampaignSegmentKey", segmentKey)
    Dim segmentRow As DataRow = d.ExecuteDataRow("sptCampaignSegmentGet")
    Return segmentRow IsNot Nothing AndAlso checkAccess("tCampaign", OverrideNull(segmentRow("CampaignKey"), 0))
  End Function

  ''' <summary>
  ''' Emails the users on the company's NEWPROJECT notification list about a new project. Each
  ''' recipient row's Value decides whether that user always gets the mail or only when they are the
  ''' project's manager or account manager.
  ''' </summary>
  Private Sub notifyUsersOfAdd(ByVal projectKey As Long, ByVal clientLabel As String)

    Dim dbSession As New DBSession
    Dim f As New Functions

    Dim pRow As DataRow = f.GetProjectRow(projectKey)

    d.RemoveParameters()
    d.AddParameter("@NotificationID", SqlDbType.VarChar, 20, "NEWPROJECT")
    d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
    d.AddParameter("@EntityKey", SqlDbType.Int, projectKey)

    ' The list comes from sptNotificationIDCompanyList for this company and project. An empty
    ' result sends nothing.
    Dim dv As DataView = d.ExecuteDataView("sptNotificationIDCompanyList")

    If d.Populated Then
      Dim email As New EmailV2(companyKey, userKey)
      Dim params As New ASObject
      Dim row As DataRowView
      With email
        .subject = .localizeSubject("|36814|A new project was added|", EmailV2.EmailType.ProjectCampaignAdd)
        .from = userEmail
        params("clientLabel") = clientLabel
        ' Recipients are added and the mail is sent only when processEmailPage returns more than 0
        ' for this project.
        If .processEmailPage(EmailV2.EmailType.ProjectCampaignAdd, projectKey, params) > 0 Then

          For Each row In dv
            If ValidateEMail(OverrideNull(row("Email"))) Then
              ' Value 0 or 1 always adds the address. Value 2 adds it only for the project
              ' manager, and 3 only for the account manager. Any other value adds nothing.
              Select Case OverrideNull(row("Value"), 0)
                Case 0, 1
                  .addTo(OverrideNull(row("Email")))


                Case 2
                  If OverrideNull(row("UserKey"), 0) = OverrideNull(pRow("ProjectManager"), 0) Then
                    .addTo(OverrideNull(row("Email")))
                  End If

                Case 3
                  If OverrideNull(row("UserKey"), 0) = OverrideNull(pRow("AccountManager"), 0) Then
                    .addTo(OverrideNull(row("Email")))
                  End If


              End Select
            End If

          Next

          .sendMail("newItems")
        End If

      End With


    End If
  End Sub


  ''' <summary>
  ''' Copies every spec sheet of a source entity onto a project. Each sheet gets its own copy of its
  ''' custom field set. Sheets with no custom field key are not copied.
  ''' </summary>
  Private Sub copySpecs(ByVal entity As String, ByVal entityKey As Long, ByVal projectKey As Long)
    d.RemoveParameters()
    d.AddParameter("@Entity", SqlDbType.VarChar, 50, entity)
    d.AddParameter("@EntityKey", SqlDbType.Int, entityKey)
    Dim dv As DataView = d.ExecuteDataView("sptSpecSheetGetList")
    If d.Populated Then
      For Each drv As DataRowView In dv
        Dim customFieldKey As Long = drv("CustomFieldKey")
        ' copyCustomFields returns 0 for key 0, so calling it before the key check costs nothing
        ' for sheets that are skipped.
        Dim copiedCustomFieldKey As Long = copyCustomFields(customFieldKey, entity)
        If customFieldKey > 0 Then
          d.RemoveParameters()
          d.AddParameter("@Entity", SqlDbType.VarChar, 50, "Project")
          d.AddParameter("@EntityKey", SqlDbType.Int, projectKey)
          d.AddParameter("@FieldSetKey", SqlDbType.Int, drv("FieldSetKey"))
          d.AddParameter("@CustomFieldKey", SqlDbType.Int, copiedCustomFieldKey)
          d.AddParameter("@Subject", SqlDbType.VarChar, 200, drv("Subject"))
          ' The Text parameter is sized to the length of the description, with null counted as an
          ' empty string.
          d.AddParameter("@Description", SqlDbType.Text, Len(OverrideNull(drv("Description"))), drv("Description"))
          d.AddParameter("@UserKey", SqlDbType.Int, userKey)
          d.AddParameter("@DraftMode", OverrideBlank(drv("DraftMode"), 0, ""))
          d.AddIdentity("@oIdentity")
          d.ExecNonQuery("sptSpecSheetInsert")
        End If
      Next
    End If

  End Sub

  ''' <summary>
  ''' Works like copySpecs, but the new spec sheets are attached to a campaign, using entity
  ''' "Campaign" and the campaign key, instead of a project.
  ''' </summary>
  Public Sub copySpecsToCampaign(ByVal entity As String, ByVal entityKey As Long, ByVal campaignKey As Long)

    d.RemoveParameters()
    d.AddParameter("@Entity", SqlDbType.VarChar, 50, entity)
    d.AddParameter("@EntityKey", SqlDbType.Int, entityKey)
    Dim dv As DataView = d.ExecuteDataView("sptSpecSheetGetList")
    If d.Populated Then
      For Each drv As DataRowView In dv
        Dim customFieldKey As Long = drv("CustomFieldKey")
        Dim copiedCustomFieldKey As Long = copyCustomFields(customFieldKey, entity)
        If customFieldKey > 0 Then
          d.RemoveParameters()
          d.AddParameter("@Entity", SqlDbType.VarChar, 50, "Campaign")
          d.AddParameter("@EntityKey", SqlDbType.Int, campaignKey)
          d.AddParameter("@FieldSetKey", SqlDbType.Int, drv("FieldSetKey"))
          d.AddParameter("@CustomFieldKey", SqlDbType.Int, copiedCustomFieldKey)
          d.AddParameter("@Subject", SqlDbType.VarChar, 200, drv("Subject"))
          d.AddParameter("@Description", SqlDbType.Text, Len(OverrideNull(drv("Description"))), drv("Description"))
          d.AddParameter("@UserKey", SqlDbType.Int, userKey)
          d.AddParameter("@DraftMode", OverrideBlank(drv("DraftMode"), 0, ""))
          d.AddIdentity("@oIdentity")
          d.ExecNonQuery("sptSpecSheetInsert")
        End If
      Next
    End If

  End Sub

  ''' <summary>
  ''' Returns the key of a copied custom field set. It returns 0 when the source key is not positive
  ''' or when the copy throws, and the exception is swallowed.
  ''' </summary>
  Public Function copyCustomFields(ByVal customFieldKey As Long, ByVal entity As String) As Long
    Dim cfMgr As New CFManager

    If customFieldKey > 0 Then
      Try
        Return cfMgr.Copy(customFieldKey, userKey, False, False)
      Catch ex As Exception
        Return 0
      End Try
    Else
      Return 0
    End If

  End Function

  ' converts a multi project template into a set of respective projects
  Function convertMultiProjectTemplatesToProjects(ByVal request As ASObject) As ASObject

    ' Runs for a campaign when campaign is sent, or in planning mode for a planning project when
    ' it is not. The filtered template list is turned into new projects, Qty copies per template.
    ' Each project is copied, patched, linked or tied to the planning project, and given its
    ' dashboard, custom fields, specs, files and assignments. The new projects are returned under
    ' "AddProjects".
    If Not initRequest(request) Then Return response

    Dim customPermissionStr As String = ""
    Dim preferencesStr As String = "DefaultEstimateApprover,DefaultEstimateApproverKey"
    ' packageSetup runs every time here, without the loaded check, because the estimate approver
    ' preferences are read from data("init")("prefs") below.
    packageSetup(data, "", customPermissionStr, preferencesStr)

    Dim sql As String = ""
    Dim campaignRow As DataRow
    Dim campaignKey As Long
    Dim clientKey As Long
    Dim planningProjectKey As Long
    Dim planningMode As Boolean = False
    Dim projectCurrencyID As String = ""
    Dim projectClientOfficeKey As Long = 0
    Dim targetInternalApprover As Long

    Dim campaign As ASObject = parms("campaign")

    ' Without a campaign object, the planning project's own row supplies the client, GL company,
    ' currency and office for the new projects.
    If campaign Is Nothing Then
      planningMode = True
      planningProjectKey = OverrideBlank(parms("planningProjectKey"), 0, "")
      If planningProjectKey <= 0 OrElse Not checkAccess("tProject", planningProjectKey) Then
        Return setResponseAccessDenied()
      End If
      campaign = getASObjectFromDataRow(GetProjectRow(planningProjectKey))
      projectCurrencyID = OverrideNull(campaign("CurrencyID"), "")
      projectClientOfficeKey = OverrideNull(campaign("ClientOfficeKey"), 0)
    Else
      campaignKey = OverrideBlank(campaign("CampaignKey"), 0, "")
      If campaignKey <= 0 OrElse Not checkAccess("tCampaign", campaignKey) Then
        Return setResponseAccessDenied()
      End If
      d.RemoveParameters()
      d.AddParameter("@CampaignKey", campaignKey)
      campaignRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptCampaignGet")
      If Not d.Populated Then
        ' if nothing is returned from the query, it usually means we don't have permission to view this campaign
        Return setResponseAccessDenied()
      End If
      campaign = getASObjectFromDataRow(campaignRow)
      projectCurrencyID = OverrideNull(campaignRow("CurrencyID"), "")
      projectClientOfficeKey = OverrideNull(campaignRow("ClientOfficeKey"), 0)
    End If

    clientKey = OverrideBlank(campaign("ClientKey"), 0, "")

    ' DefaultEstimateApprover picks the approver. 0 gives the current user, 1 (the default when
    ' blank) gives -1, and 2 gives the DefaultEstimateApproverKey preference. 3 and 4 give -3 and
    ' -4, and any other value leaves 0.
    Dim defaultEstimateApprover As Long = OverrideBlank(data("init")("prefs")("DefaultEstimateApprover"), 1, "")
    If defaultEstimateApprover = 0 Then targetInternalApprover = userKey
    If defaultEstimateApprover = 1 Then targetInternalApprover = -1
    If defaultEstimateApprover = 2 Then targetInternalApprover = OverrideBlank(data("init")("prefs")("DefaultEstimateApproverKey"))
    If defaultEstimateApprover = 3 Then targetInternalApprover = -3
    If defaultEstimateApprover = 4 Then targetInternalApprover = -4

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", clientKey)
    Dim campaignClientRow As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptCompanyGet")

    If Not d.Populated Then
      Dim error1 As ASObject = New ASObject
      error1("ClientKey") = clientKey
      appendError("-20", "row")
      Return setResponse()
    End If
    'Get Default Internal Approver from the RESPONSIBLE TEAM option in the client (tCompany table DefaultTeamKey) (constant 8)
    Dim defaultInternalApproverTeamKey As Long = OverrideNull(campaignClientRow("DefaultTeamKey"), 0)

    'See if the first ProjectStatus should be applied
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", companyKey)
    d.AddParameter("@ActiveOnly", 1)
    ' The first active status flagged IsDefault is used. If none is flagged, the first row
    ' returned is used. The list must not be empty, because dv(0) raises an exception when it is.
    Dim dv As DataView = d.ExecuteDataView(CommandType.StoredProcedure, "sptProjectStatusGetList")

    Dim defaultStatusRow As DataRowView = Nothing
    For Each status In dv
      If OverrideBlank(status("IsDefault"), 0, "") > 0 Then
        defaultStatusRow = status
        Exit For
      End If
    Next

    Dim defaultProjectStatusKey As Long
    If defaultStatusRow IsNot Nothing Then
      defaultProjectStatusKey = OverrideNull(defaultStatusRow("ProjectStatusKey"), 0)
    Else
      defaultProjectStatusKey = OverrideNull(dv(0)("ProjectStatusKey"), 0)
    End If

    Dim campaignID As String = OverrideBlank(campaign("CampaignID"))
    Dim campaignSegmentKey As Long = OverrideBlank(parms("campaignSegmentKey"), 0, "")
    Dim leadKey As Long = OverrideBlank(campaign("LeadKey"), 0, "")
    Dim glCompanyKey As Long = OverrideBlank(campaign("GLCompanyKey"), 0, "")
    Dim clientDivisionKey As Long = OverrideBlank(campaign("ClientDivisionKey"), 0, "")
    Dim clientProductKey As Long = OverrideBlank(campaign("ClientProductKey"), 0, "")
    Dim contactKey As Long = OverrideBlank(campaign("ContactKey"), 0, "")
    Dim defaultAutoIDTask As Long = OverrideBlank(parms("DefaultAutoIDTask"), 0, "")
    Dim campaignOpportunity As Long = OverrideBlank(campaign("Opportunity"), 0, "")
    Dim leadID As String = OverrideBlank(campaign("LeadID"), "")
    Dim newProjectID As String = ""
    Dim clientLabel As String = "Client"

    Dim projectList As Array = parms("projectList")

    Dim addedProjects = New ArrayList()
    Dim createdCampaignEntries As Boolean = False

    ' A negative segment key, meaning a segment not saved yet, is treated as no segment.
    If campaignSegmentKey < 0 Then
      campaignSegmentKey = 0
    End If

    ' Only entries whose key is a template of this company survive. Others are dropped silently,
    ' and the rest of the method works on the filtered array.
    Dim allowedProjects As New ArrayList()
    For intProjCount = 0 To projectList.Length - 1
      d.RemoveParameters()
      d.AddParameter("@CompanyKey", companyKey)
      d.AddParameter("@ProjectKey", OverrideBlank(projectList(intProjCount)("ProjectKey"), 0, ""))
      d.ExecuteDataRow(CommandType.Text, "SELECT ProjectKey FROM tProject (nolock) WHERE ProjectKey = @ProjectKey AND CompanyKey = @CompanyKey AND Template = 1")
      If d.Populated Then
        allowedProjects.Add(projectList(intProjCount))
      End If
    Next
    projectList = allowedProjects.ToArray()

    For intProjCount = 0 To projectList.Length - 1
      ' The flag is set for any surviving template, even one with Qty 0 that creates nothing, so
      ' the renumbering at the end still runs.
      createdCampaignEntries = True

      Dim templateKey As Long = OverrideBlank(projectList(intProjCount)("ProjectKey"), 0, "")
      ' Qty defaults to 1. Qty 3 makes three projects from the same template, each with its own
      ' number, link and log entries.
      Dim qty As Long = OverrideBlank(projectList(intProjCount)("Qty"), 1, "")
      Dim projectRow As DataRow
      Dim projectNumber As String = ""
      Dim projectName As String = ""
      Dim fullProjectName As String = ""
      Dim newProject As New ASObject

      d.RemoveParameters()
      d.AddParameter("@ProjectKey", templateKey)
      projectRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptProjectGet")

      ' A missing template stops the request with -30, and projects from earlier templates remain.
      If Not d.Populated Then 'should not happen, but an easy check
        appendError("-30", "row")
        newProject("CopyProjectKey") = templateKey
        Return setResponse()
      End If

      Dim ProjectTitle As String = OverrideNull(projectRow("ProjectName"), "")
      Dim ProjectStatusKey As Long = OverrideNull(projectRow("ProjectStatusKey"), 0)
      Dim ProjectTypeKey As Long = OverrideNull(projectRow("ProjectTypeKey"), 0)
      Dim ProjectColor As String = OverrideNull(projectRow("ProjectColor"), "")
      If defaultProjectStatusKey > 0 Then
        ProjectStatusKey = defaultProjectStatusKey
      End If


      For Q As Long = 0 To qty - 1

        newProject = New ASObject
        newProjectID = ""

        ' In planning mode campaignKey is 0, so the numbering procedure is called with 0.
        If campaignOpportunity = 1 And leadID.Length > 0 Then
          'Check for AutoID for Campaign
          d.RemoveParameters()
          d.AddParameter("@CampaignKey", SqlDbType.Int, campaignKey)
          projectRow = d.ExecuteDataRow(System.Data.CommandType.StoredProcedure, "sptProjectGetNextCampaignNum")
          If d.Populated Then
            newProjectID = OverrideNull(projectRow("NextTranNo"), "")
          End If
        End If

        d.RemoveParameters()
        d.AddParameter("@UserKey", SqlDbType.Int, userKey)
        d.AddParameter("@ProjectName", ProjectTitle)
        If campaignOpportunity = 1 And newProjectID.Length > 0 Then
          d.AddParameter("@Opportunity", SqlDbType.Int, campaignOpportunity)
          d.AddParameter("@ProjectNumber", SqlDbType.VarChar, 100, newProjectID)
        Else
          d.AddParameter("@ProjectNumber", SqlDbType.VarChar, 100, DBNull.Value)
        End If
        d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        d.AddParameter("@ProjectStatusKey", SqlDbType.Int, ProjectStatusKey)
        d.AddParameter("@ProjectTypeKey", SqlDbType.Int, ProjectTypeKey)
        d.AddParameter("@ClientDivisionKey", SqlDbType.Int, DBValue(clientDivisionKey))
        d.AddParameter("@ClientProductKey", SqlDbType.Int, DBValue(clientProductKey))
        d.AddParameter("@OfficeKey", SqlDbType.Int, DBValue(projectClientOfficeKey))
        d.AddParameter("@GLCompanyKey", SqlDbType.Int, DBValue(glCompanyKey))
        d.AddParameter("@ClassKey", SqlDbType.Int, DBNull.Value)
        d.AddParameter("@ClientKey", SqlDbType.Int, clientKey)
        d.AddParameter("@RequestKey", SqlDbType.Int, DBNull.Value)
        d.AddParameter("@CopyProjectKey", SqlDbType.Int, templateKey)
        d.AddParameter("@CopyEstimate", SqlDbType.Int, 1)
        d.AddParameter("@CopyFrom", SqlDbType.Int, 16, 0)
        ' Unlike the segment path in updateCampaignSegment, which sends null, the approver chosen
        ' from the preferences goes to the copy procedure.
        d.AddParameter("@EstimateInternalApprover", SqlDbType.Int, targetInternalApprover)
        d.AddParameter("@AccountManager", SqlDbType.Int, DBNull.Value)
        d.AddParameter("@TeamKey", SqlDbType.Int, defaultInternalApproverTeamKey)
        d.AddParameter("@LeadKey", SqlDbType.Int, DBValue(leadKey))
        d.AddParameter("@ProjectColor", SqlDbType.VarChar, 50, ProjectColor)
        d.AddParameter("@ModelYear", SqlDbType.VarChar, 10, DBNull.Value)
        d.AddParameter("@CampaignKey", SqlDbType.Int, DBValue(campaignKey))
        d.AddParameter("@DefaultRetainerKey", SqlDbType.Int, DBNull.Value)
        d.AddIdentity("@oIdentity")
        d.ExecNonQuery("sptProjectCopy")

        ' Negative return values map to errors as in updateCampaignSegment, and response is
        ' returned as it is, so the "AddProjects" list is not sent.
        If d.ReturnValue < 0 Then
          Select Case d.ReturnValue
            Case -10 : appendError("-10", "row")
            Case -5, -3, -2 : appendError(d.ReturnValue.ToString, "row")
            Case Else : appendError("-50", "row") 'shouldn't happen
          End Select
          newProject("NewProjectKey") = d.ReturnValue
          Return response
        End If

        Dim newProjectKey As Long = d.GetIdentity("@oIdentity")

        d.RemoveParameters()
        d.AddParameter("@defaultAutoIDTask", defaultAutoIDTask)
        d.AddParameter("@contactKey", contactKey)
        sql = "Update tProject SET AutoIDTask = @defaultAutoIDTask"
        sql += " , BillingContact = @contactKey"
        If projectCurrencyID.Length > 0 Then
          d.AddParameter("@campaignCurrencyID", projectCurrencyID)
          sql += " , CurrencyID = @campaignCurrencyID"
        End If
        ' Projects created for an opportunity campaign are also marked NonBillable.
        If campaignOpportunity = 1 Then
          sql += " , NonBillable = 1 "
        End If
        d.AddParameter("@newProjectKey", newProjectKey)
        sql += " Where ProjectKey = @newProjectKey"
        d.ExecNonQuery(CommandType.Text, sql)


        'Fix Billing, linkto campaign, copy default board, custom fields
        If planningMode Then
          d.RemoveParameters()
          d.AddParameter("@planningProjectKey", planningProjectKey)
          d.AddParameter("@newProjectKey", newProjectKey)
          sql = "UPDATE tProject SET PlanningProjectKey = @planningProjectKey Where ProjectKey = @newProjectKey"
          d.ExecNonQuery(CommandType.Text, sql)
        Else
          d.RemoveParameters()
          d.AddParameter("@ProjectKey", newProjectKey)
          d.AddParameter("@CampaignKey", campaignKey)
          d.AddParameter("@CampaignSegmentKey", DBValue(campaignSegmentKey, 0))
          d.ExecNonQuery("sptProjectLinkToCampaign")
        End If

        CopyDefaultDash(companyKey, userKey, templateKey, newProjectKey)

        d.RemoveParameters()
        d.AddParameter("@ProjectKey", newProjectKey)
        projectRow = d.ExecuteDataRow(System.Data.CommandType.StoredProcedure, "sptProjectGet")
        If d.Populated Then
          projectNumber = OverrideNull(projectRow("ProjectNumber"), "")
          projectName = OverrideNull(projectRow("ProjectName"), "")
          fullProjectName = OverrideNull(projectRow("ProjectNumber"), "") & " - " & OverrideNull(projectRow("ProjectName"), "")

        End If

        'notify users of add
        notifyUsersOfAdd(newProjectKey, clientLabel)

        'Log adding the project and also log adding a project to the campaign
        LogEvent(companyKey, userKey, "Project", newProjectKey, "Project Added", newProjectKey, "Project created", projectNumber, "", 0)
        If Not planningMode Then
          LogEvent(companyKey, userKey, "Campaign", campaignKey, "Campaign Updated", 0, "Project " & fullProjectName & " was added to the campaign", OverrideBlank(campaignID), "", campaignKey)
        End If

        RescheduleProject(newProjectKey, userKey, automationList)

        addAutomationEvent("project", "projectAdded", newProjectKey)

        ' The template's row is read here, not the new project's, so the template's custom field
        ' set is copied with its values, and the template's office becomes destOfficeKey.
        d.RemoveParameters()
        d.AddParameter("@ProjectKey", templateKey)
        projectRow = d.ExecuteDataRow(System.Data.CommandType.StoredProcedure, "sptProjectGet")
        Dim newProjectOfficeKey As Long
        If d.Populated Then
          Dim newProjectCustomFieldKey As Long = OverrideNull(projectRow("CustomFieldKey"), 0)
          newProjectOfficeKey = OverrideNull(projectRow("OfficeKey"), 0)
          If newProjectCustomFieldKey > 0 Then
            'CustomFields
            d.RemoveParameters()
            d.AddParameter("@CustomFieldKey", SqlDbType.Int, newProjectCustomFieldKey)
            d.AddParameter("@CopyFieldValues", SqlDbType.Int, 1)
            d.AddParameter("@ObjectFieldSetKey", SqlDbType.Int, ParameterDirection.Output)
            d.ExecNonQuery(CommandType.StoredProcedure, "spCF_CopyFieldSet", True)
            Dim tempFieldSetKey As Long = OverrideNull(d.GetParameterValue("@ObjectFieldSetKey"), 0)
            If tempFieldSetKey > 0 Then
              d.RemoveParameters()
              d.AddParameter("@newCustomFieldKey", tempFieldSetKey)
              d.AddParameter("@newProjectKey", newProjectKey)
              sql = "update tProject set CustomFieldKey = @newCustomFieldKey where ProjectKey = @newProjectKey"
              d.ExecNonQuery(CommandType.Text, sql)
            End If
              'End Custom Fields
          End If
          If clientKey > 0 Then

          Dim clientSettings As DataRow = GetCompanyRow(clientKey)
          Dim companyPrefs As ASObject = u.getASObjectFromDataRow(GetPreferenceRow(companyKey))
          Dim defaultBillingMethod As Long = OverrideNull(companyPrefs("DefaultBillingMethod"), 1)
          Dim defaultExpensesNotIncluded As Long = OverrideNull(companyPrefs("DefaultExpensesNotIncluded"), 0)

          ' When the client's BillableClient is 0, the company defaults are written. BillingMethod
          ' is 1 if the preference is null, and ExpensesNotIncluded is 0 if it is null.
          If OverrideNull(clientSettings("BillableClient"), 0) = 0 Then
            d.RemoveParameters()
            d.AddParameter("@billingMethod", defaultBillingMethod)
            d.AddParameter("@newProjectKey", newProjectKey)
            d.AddParameter("@defaultExpensesNotIncluded", defaultExpensesNotIncluded)
            sql = "update tProject set BillingMethod = @billingMethod, ExpensesNotIncluded = @defaultExpensesNotIncluded where ProjectKey = @newProjectKey"
            d.ExecNonQuery(CommandType.Text, sql)
          End If
          End If
        End If
        If templateKey > 0 Then
          Dim copyData As New ASObject
          copyData("copyProjectKey") = templateKey
          copyData("destOfficeKey") = newProjectOfficeKey
          copyData("projectKey") = newProjectKey
          CopySpecs("Project", templateKey, newProjectKey)
          ' copy assignments
          Dim projSetup As New WJAPP.Modules.Projects.Setup
          Dim copyResult As ASObject
          Dim copyRequest2 As New RemoteObjectRequest(companyKey, userKey)

          copyRequest2.clearParams()
          copyRequest2.addParam("copyData", copyData)
          copyResult = projSetup.copyProjectFiles(copyRequest2)
          projSetup.copyAssignments(templateKey, newProjectKey)
        End If

        ' Each copy adds one entry with the new key, number, name and "Number - Name" label, so
        ' Qty 2 adds two entries for one template.
        newProject("ProjectKey") = newProjectKey
        newProject("NewProjectKey") = newProjectKey
        newProject("NewProjectNumber") = projectNumber
        newProject("NewProjectName") = projectName
        newProject("NewProjectFullName") = fullProjectName

        addedProjects.Add(newProject)

      Next

    Next

    data.Add("AddProjects", addedProjects)

    ' Renumbering runs only in campaign mode and only when at least one template survived the
    ' filter.
    If createdCampaignEntries And Not planningMode Then
      d.RemoveParameters()
      d.AddParameter("@CampaignKey", campaignKey)
      d.AddParameter("@IncludeTasks", 0)
      Dim projListDv As DataView = d.ExecuteDataView("sptCampaignGetProjectList")
      resetDisplayOrder(projListDv, "tProject", "ProjectKey", "CampaignOrder")
    End If


    Return setResponse()

  End Function


  ''' <summary>
  ''' Takes one project out of its campaign entirely, clearing CampaignKey, CampaignSegmentKey and
  ''' CampaignOrder, and not only its segment. campaignKey and campaignID are used only for the log
  ''' entry.
  ''' </summary>
  Function removeProjectFromSegment(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    Dim sql As String = ""
    Dim campaignKey As Long = OverrideBlank(parms("campaignKey"), 0, "")
    Dim campaignID As String = OverrideBlank(parms("campaignID"))
    Dim segmentKey As Long = OverrideBlank(parms("campaignSegmentKey"), 0, "")
    Dim projectKey As Long = OverrideBlank(parms("projectKey"), 0, "")
    If projectKey <= 0 OrElse Not checkAccess("tProject", projectKey) Then
      Return setResponseAccessDenied()
    End If
    ' The row is read before the update so the log can name the project as "Number - Name".
    Dim projectRow As DataRow = GetProjectRow(projectKey)

    d.RemoveParameters()
    d.AddParameter("@projectKey", projectKey.ToString)
    ' The remaining projects keep their CampaignOrder values, because no renumbering is done here.
    sql = "Update tProject SET CampaignSegmentKey = NULL, CampaignOrder = 0, CampaignKey = NULL Where ProjectKey = @projectKey"
    d.ExecNonQuery(CommandType.Text, sql)

    Dim fullProjectName As String = projectRow("ProjectNumber") & " - " & projectRow("ProjectName")
    LogEvent(companyKey, userKey, "Campaign", campaignKey, "Campaign Updated", 0, "Project " & fullProjectName & " was removed from the campaign", OverrideBlank(campaignID), "", campaignKey)


    Return setResponse()
  End Function


  ''' <summary>
  ''' Deletes a segment through sptCampaignSegmentDelete. Access is judged through the segment's own
  ''' campaign, not the campaignKey sent by the client.
  ''' </summary>
  Function deleteCampaignSegment(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    Dim campaignKey As Long = OverrideBlank(parms("campaignKey"), 0, "")
    Dim campaignID As String = OverrideBlank(parms("campaignID"))
    Dim segmentKey As Long = OverrideBlank(parms("campaignSegmentKey"), 0, "")
    Dim segmentName As String = OverrideBlank(parms("segmentName"))

    If Not canAccessSegment(segmentKey) Then
      Return setResponseAccessDenied()
    End If

    d.RemoveParameters()
    d.AddParameter("@CampaignSegmentKey", segmentKey)
    d.ExecNonQuery("sptCampaignSegmentDelete")

    ' Return values -4 to -1 are passed to the client as errors. The log entry is written only for
    ' results of zero or more.
    Select Case d.ReturnValue
      Case -4 : appendError("-4", "row")
      Case -3 : appendError("-3", "row")
      Case -2 : appendError("-2", "row")
      Case -1 : appendError("-1", "row")
    End Select

    If d.ReturnValue >= 0 Then

      LogEvent(companyKey, userKey, "Campaign", campaignKey, "Campaign Updated", 0, "Segment " & segmentName & " was deleted from the campaign with any projects connected to it", OverrideBlank(campaignID), "", campaignKey)

    End If

    Return setResponse()
  End Function

  ''' <summary>
  ''' Removes each selected project from the campaign through sptCampaignRemoveProject, scoped by
  ''' company and campaign. The log message uses the ProjectNumber sent by the client, and the
  ''' campaign's order is renumbered at the end.
  ''' </summary>
  Function removeProjectsFromCampaign(ByVal request As ASObject) As ASObject

    If Not initRequest(request) Then Return response

    Dim campaignKey As Long = OverrideBlank(parms("campaignKey"), 0, "")
    Dim campaignID As String = OverrideBlank(parms("campaignID"))
    Dim projectList As Array = parms("selectedProjects")
    Dim projectKey As Long
    Dim projectNumber As String = ""

    For i = 0 To projectList.Length - 1
      projectKey = OverrideBlank(projectList.GetValue(i)("ProjectKey"), 0, "")
      projectNumber = OverrideBlank(projectList.GetValue(i)("ProjectNumber"), "")

      d.RemoveParameters()
      d.AddParameter("@CompanyKey", companyKey)
      d.AddParameter("@ProjectKey", projectKey)
      d.AddParameter("@CampaignKey", campaignKey)
      d.ExecNonQuery("sptCampaignRemoveProject")

      Select Case d.ReturnValue
        ' A -1 result adds an error but doesn't stop the loop, so later projects are still
        ' removed.
        Case -1 : appendError("-1", "row")
      End Select

      If d.ReturnValue >= 0 Then
        LogEvent(companyKey, userKey, "Campaign", campaignKey, "Campaign Updated", 0, "Project " & projectNumber & " was removed from the campaign.", OverrideBlank(campaignID), "", campaignKey)
      End If

    Next

    ' take a step back to update the entire campaignOrder (to reflect big fat shifts)
    d.RemoveParameters()
    ' Renumbering runs even when some removals failed, so the remaining projects get consecutive
    ' CampaignOrder values.
    d.AddParameter("@CampaignKey", campaignKey)
    d.AddParameter("@IncludeTasks", 0)
    Dim projListDv As DataView = d.ExecuteDataView("sptCampaignGetProjectList")
    resetDisplayOrder(projListDv, "tProject", "ProjectKey", "CampaignOrder")


    Return setResponse()
  End Function

End Class
End Namespace
