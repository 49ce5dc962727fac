' Serves the project dashboard's remote calls. Each request handler takes an ASObject request and
' runs initRequest first. Most then check access to the project, campaign or other entity named in
' the parameters before running stored procedures or SQL text. Read handlers put tables or objects
' into the shared data and response state under fixed keys such as "project", "team" or "diary",
' and setResponse returns them. Update handlers write the change and then log events, raise
' automation events, queue integration updates or notify users. Deleting a project runs a
' validate-only pass, removes the project's files, runs the real delete, and then clears its
' activities, deliverables and change requests.
Imports GALTEVIO.Framework.Rights
Imports GALTEVIO.Framework.CommonFunctions
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Shared
Imports System.IO
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Projects
''' <summary>
''' Handlers depend on state that initRequest sets up, such as parms, data, response, companyKey,
''' userKey and timeZoneIndex, so that call must stay first in each one. A false result returns
''' response as it stands.
''' </summary>
Public Class Dashboard
  Inherits GALTEVIO.Framework.RemoteObjectHandler

  ''' <summary>
  ''' Set only by the constructors. Only getConversations reads it, to choose the API variant of the
  ''' diary procedure.
  ''' </summary>
  Private _forAPI As Boolean = False

  Public Sub New()
    MyBase.New()
    _forAPI = False
  End Sub

  ''' <summary>
  ''' forAPI is declared As Object and is converted to Boolean on assignment, so a value that cannot
  ''' be converted throws here.
  ''' </summary>
  Public Sub New(ByVal forAPI As Object)
    MyBase.New()
    _forAPI = forAPI
  End Sub

  ''' <summary>
  ''' Forwards validateTicket but ignores the caller's validateClientLogin and always passes True to
  ''' the base. Every handler below goes through this override.
  ''' </summary>
  Public Overrides Function initRequest(ByVal request As ASObject, Optional ByVal validateTicket As Boolean = True, Optional ByVal validateClientLogin As Boolean = False) As Boolean
    Return MyBase.initRequest(request, validateTicket, True)
  End Function

  ''' <summary>
  ''' Builds the whole dashboard payload for one project: the project record with local-time note
  ''' stamps and custom fields, active statuses, forms, billing statuses, optional stakeholders and
  ''' Slack details. Order matters, because later steps read data("project"), which sptProjectGet2
  ''' fills first.
  ''' </summary>
  Public Function initDashboard(request As ASObject) As ASObject
    If Not initRequest(request) Then Return response
    If Not checkAccess("tProject", parms("ProjectKey")) Then Return setResponseAccessDenied()
    ' packageSetup runs only when the client has not flagged the package as loaded. Repeat calls
    ' therefore skip the settings, rights and session lists and get only the project data.
    If Not loaded("loaded") Then
      packageSetup(data, "snap_includeunapprovedransactions,snap_includesalestaxes,snap_allocateby,snap_ratecalcmethod,projectJobJacketPrintSummary,projectJobJacketPrintLarge,projectJobJacketPrintRalriLio", "prjReopen,prjviewbudget,adminUserSettings,approveadd,approveview,prjviewspecs,prjMiscExpense,fileAccess,prjInfo,prjEditTeam,prjDashCustomFields,prjAccessAny,prjnotes,prjeditspecs,client_editprojectspecs,prjeditestimate,prjEditLocked,billingedittran,billingeditinvoice,prjviewtasks,prjedittasks,prjUnlockLocked,prjViewTran,quote_edit,purch_editpo,media_editbc,media_editio,adminDeleteProject,prjviewcreativebrief,prjEditTasks,prjViewToDos,cr_viewchanges,cr_addchanges,cr_editchanges,media_viewio,media_viewbo,adminCreateProject,prjViewSetupAccounting,prjviewestimate", "Customizations,UseToDo,UseStatusOnToDo,UseStatusOnDeliverables,UseMedia,MultiCurrency,CurrencyID,ShowProjectManager,RequireApprovalForSpecChanges,DefaultDeliverableSortBy", "projectDashBoard|projectSpecSheets")
    End If
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", companyKey)
    d.AddParameter("@UserKey", userKey)
    ' OverrideBlank is given 0 and 80 as the fallbacks for a blank ProjectKey and a blank
    ' BudgetWarning.
    d.AddParameter("@ProjectKey", u.OverrideBlank(parms("ProjectKey"), 0, ""))
    d.AddParameter("@BudgetWarning", u.OverrideBlank(parms("BudgetWarning"), 80, ""))
    data("project") = d.ExecuteASObject("sptProjectGet2")
    ' The three note timestamps are shifted with the session's timeZoneIndex. updateNotes converts
    ' the same three columns the same way after a save.
    u.ASObjectToLocalTime(data("project"), "StatusNotesUpdated", timeZoneIndex)
    u.ASObjectToLocalTime(data("project"), "DetailedNotesUpdated", timeZoneIndex)
    u.ASObjectToLocalTime(data("project"), "ClientNotesUpdated", timeZoneIndex)

    Dim cfM As New CFManager
    ' Custom fields are attached to the project object under "CF", looked up by the project's
    ' CustomFieldKey, which is 0 when blank. updateProjectCustomFields later saves from this same
    ' "CF" shape.
    data("project")("CF") = cfM.loadCF(0, u.OverrideBlank(data("project")("CustomFieldKey"), 0, ""), , userKey)

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", companyKey)
    d.AddParameter("@ActiveOnly", 1)
    Dim projectStatusList As DataTable = d.ExecuteDataTable("sptProjectStatusGetList")
    addTable(projectStatusList, "projectStatusList")

    d.RemoveParameters()
    d.AddParameter("@companyKey", companyKey)
    d.AddParameter("@userKey", userKey)
    d.AddParameter("@projectKey", u.OverrideBlank(parms("ProjectKey")))
    Dim sql As String
    ' Without formviewall the query also requires AssignedUserKey = @userKey, so only forms
    ' assigned to the caller are listed. With the right, every active form the caller can access
    ' on the project is listed. Forms with no matching report come back with ReportKey -10171
    ' through the isnull.
    If Not permissions.hasRight("formviewall") Then
      sql = "select distinct isnull(ReportKey,-10171) as ReportKey,FormDefKey,FormName,AccessUserKey " &
            "from vListing_Forms left outer join tReport (nolock) on vListing_Forms.FormDefKey = tReport.ReportFilter where vListing_Forms.Active = 1 AND vListing_Forms.CompanyKey = @companyKey And vListing_Forms.AccessUserKey = @userKey And AssignedUserKey = @userKey And ProjectKey = @projectKey"
    Else
      sql = "select distinct isnull(ReportKey,-10171) as ReportKey,FormDefKey,FormName,AccessUserKey " &
            "from vListing_Forms left outer join tReport (nolock) on vListing_Forms.FormDefKey = tReport.ReportFilter where vListing_Forms.Active = 1 AND vListing_Forms.CompanyKey = @companyKey And vListing_Forms.AccessUserKey = @userKey And ProjectKey = @projectKey"
    End If
    Dim dt As System.Data.DataTable = d.ExecuteDataTable(CommandType.Text, sql)
    addTable(dt, "projectForms")

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", companyKey)
    d.AddParameter("@ProjectBillingStatusKey", 0)
    Dim projectBillingStatusList As DataTable = d.ExecuteDataTable("sptProjectBillingStatusGetList")
    addTable(projectBillingStatusList, "projectBillingStatusList")

    ' Records the dashboard visit in app history, labelled as "ProjectNumber - ProjectName" taken
    ' from the record loaded above.
    f.logAppHistory(companyKey, userKey, "Projects", "projects.dashboard.dash", parms("ProjectKey"), data("project")("ProjectNumber") & " - " & data("project")("ProjectName"), "", "i-projects")

    Dim installLocation As String
    installLocation = u.OverrideBlank(u.GetAppSetting("InstallLocation")).ToUpper

    ' End of queries
    If installLocation = "DEVELOPMENT" Or installLocation.StartsWith("QA") Then
      response("showEdit3") = True
    End If

    'gather sakeholders on page with admin list
    If hasCustomization("XavierStakeholders") Then
      ' Stakeholders load only when the company has the customization and the project has a
      ' positive LeadKey. A blank LeadKey is passed to the comparison as 0 and is skipped.
      If u.OverrideBlank(data("project")("LeadKey"), 0, "") > 0 Then
        d.RemoveParameters()
        d.AddParameter("LeadKey", data("project")("LeadKey"))
        addTable(d.ExecuteDataTable("sptLeadUserGet"), "stakeholders")
      End If
    End If

    ' Load Slack List & Status
    Dim msg As String = ""
    ' loadInfo adds Slack details to the project object and reports problems through msg. A
    ' non-empty msg becomes a warning rather than an error, so the dashboard payload is still
    ' returned.
    ProjectSlack.loadInfo(data("project"), u.OverrideBlank(parms("ProjectKey"), 0, ""), companyKey, userKey, timeZoneIndex, d, f, u, msg)
    If Not msg = "" Then appendWarning(msg)

    Return setResponse()
  End Function

  ''' <summary>
  ''' Sends only the scoreboard package. Unlike initDashboard there is no loaded check, so
  ''' packageSetup runs on every call.
  ''' </summary>
  Public Function loadScoreboard(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response
    packageSetup(data, "", "adminUserSettings", "", "projectSummaryScoreboard|scoreboardOptions")
    Return setResponse()
  End Function

  Public Function getConversations(request As ASObject) As ASObject
    If Not initRequest(request) Then Return response
    Dim entityKey As Long = u.OverrideBlank(parms("EntityKey"), 0, "")
    Dim entity As String = u.OverrideBlank(parms("Entity"), "tProject")
    Dim includeActivities As Integer = u.OverrideBlank(parms("includeActivities"), 0, "")
    Dim userRow As DataRow = f.GetUserRow(userKey)
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", companyKey)
    d.AddParameter("@Entity", entity)
    d.AddParameter("@EntityKey", entityKey)
    d.AddParameter("@StartDate", SqlDbType.SmallDateTime, System.DBNull.Value)
    d.AddParameter("@EndDate", SqlDbType.SmallDateTime, System.DBNull.Value)
    d.AddParameter("@VisibleToClient", SqlDbType.TinyInt, 0)
    d.AddParameter("@UserKey", System.DBNull.Value)
    d.AddParameter("@SubscribedUserKey", userKey)
    d.AddParameter("@ActivityKey", System.DBNull.Value, 0)
    ' rootOnly falls back to 1, and max falls back to False before SQLValueB turns it into the SQL
    ' value. includeActivities and getLatestOnly fall back to 0.
    d.AddParameter("@RootOnly", u.OverrideBlank(parms("rootOnly"), 1, ""))
    d.AddParameter("@Max", u.SQLValueB(u.OverrideBlank(parms("max"), False, "")))
    d.AddParameter("@ProjectDiary", 1)
    d.AddParameter("@IncludeActivities", includeActivities)
    d.AddParameter("@GetLatestOnly", u.OverrideBlank(parms("getLatestOnly"), 0, ""))

    Dim dataTab As DataTable
    ' _forAPI only picks the procedure name; both procedures receive the same parameter list built
    ' above.
    If _forAPI = False Then
      dataTab = d.ExecuteDataTable("sptActivityGetDiary")
    Else
      dataTab = d.ExecuteDataTable("spApiActivityGetDiary")
    End If

    ' Timestamps are shifted with the TimeZone stored on the caller's user row, not the session
    ' timeZoneIndex used in most other handlers here.
    u.TableToLocalTime(dataTab, "DateUpdated", userRow.Item("TimeZone"), userKey)
    ' removePrivate is applied to the converted table, keyed on the EntityKey column, before the
    ' table is added under "diary".
    WJAPP.Modules.CM.Activity.removePrivate(dataTab, userKey, dataTab.Columns("EntityKey"))
    addTable(dataTab, "diary")

    Return setResponse()
  End Function

  Public Function getFeed(request As ASObject) As ASObject
    If Not initRequest(request) Then Return response

    ' A missing projectKey falls back to -1 and then goes through checkAccess like any other key.
    Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), -1, "")
    If Not checkAccess("tProject", projectKey) Then Return setResponseAccessDenied()
    Dim showTime As Integer = u.OverrideBlank(parms("showTime"), 0, "")
    Dim reportKey As Integer = u.OverrideBlank(parms("reportKey"), -1, "")

    d.RemoveParameters()
    d.AddParameter("@ProjectKey", projectKey)
    d.AddParameter("@ShowTimeEntries", showTime)

    dt = d.ExecuteDataTable("spDailyFeedForProjectDash")

    ' ActivityToConversation reworks the EntitySubject column before the rows are turned into an
    ' array of ASObjects.
    u.ActivityToConversation(dt, "EntitySubject")

    Dim arr As Array = getArrayFromDataTable(dt, False)
    Dim tz = timeZoneIndex

    ' Rows whose Entity is "Time" keep ActionDate as returned; every other row is converted to the
    ' session time zone.
    For Each item As ASObject In arr
      If u.OverrideBlank(item("Entity")) <> "Time" Then
        u.ObjectToLocalTime(item, "ActionDate", tz)
      End If
    Next

    data("feed") = arr

    Return setResponse()
  End Function

  ''' <summary>
  ''' Returns the rollup snapshot for a project and, on request, the project summary. It can return
  ''' early with no snapshot, depending on a lab flag and two session settings.
  ''' </summary>
  Public Function getProjectSnapshot(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response
    If Not checkAccess("tProject", parms("projectKey")) Then Return setResponseAccessDenied()

    'flagged for removal - not used when switchSnapshot LaB flag is on - Old
    If Not loaded("loaded") Then
      ' Only the snapshot options, adminUserSettings and the projectDashBoard session list are
      ' packaged here, a subset of what initDashboard sends.
      packageSetup(data, "snap_includeunapprovedransactions,snap_includesalestaxes,snap_allocateby,snap_ratecalcmethod",
                   "adminUserSettings", "", "projectDashBoard")
    End If

    ' With the newProjectDashboard lab off, the snapshot is skipped when DashboardSnapshotSR and
    ' DashboardProfitabilitySR are both 0, with blank counted as 0. A nonzero value in either one
    ' lets the query run. With the lab on, the query always runs.
    If Not hasLab("newProjectDashboard") Then
      If (u.OverrideBlank(data("init")("session")("projectDashBoard")("DashboardSnapshotSR"), 0, "") = 0 And
        u.OverrideBlank(data("init")("session")("projectDashBoard")("DashboardProfitabilitySR"), 0, "") = 0) Then
        Return setResponse()
      End If
    End If

    d.RemoveParameters()
    d.AddParameter("@ProjectKey", u.OverrideBlank(parms("projectKey"), 0, ""))
    ' These three options are passed straight from parms, with no fallback applied.
    d.AddParameter("@IncludeUnapprovedTrans", parms("includeUnapprovedTransactions"))
    d.AddParameter("@IncludeSalesTaxes", parms("includeSalesTaxes"))
    d.AddParameter("@AllocateBy", parms("allocateBy"))
    data("projectSnapshot") = d.ExecuteASObject("spProjectSnapshotFromRollup")

    ' When includeProject is set, the project summary replaces any data("project") value already
    ' present.
    If u.OverrideBlank(parms("includeProject"), False, "") Then
      data("project") = f.GetProjectSummary(u.OverrideBlank(parms("projectKey"), 0, ""))
    End If

    Return setResponse()
  End Function

  Public Function getProjectBillingData(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response

    Dim campaignKey As Long = u.OverrideBlank(parms("campaignKey"), 0, "")
    Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0, "")

    ' A positive campaignKey switches the check to the campaign. A request carrying both keys is
    ' therefore checked only against tCampaign.
    If campaignKey > 0 Then
      If Not checkAccess("tCampaign", campaignKey) Then Return setResponseAccessDenied()
    Else
      If Not checkAccess("tProject", projectKey) Then Return setResponseAccessDenied()
    End If

    ' billedData chooses between the billed detail table (billingData) and the unapplied array
    ' (unappliedData); a request never gets both.
    Dim getBillData As Boolean = u.OverrideBlank(parms("billedData"), False, "")
    Dim advBillKey As Long = u.OverrideBlank(parms("advanceBill"), 0, "")

    If getBillData Then
      d.RemoveParameters()
      ' Both keys are passed to DBValue with 0 as its second argument and sent together, whichever
      ' one the access check used.
      d.AddParameter("@CampaignKey", u.DBValue(campaignKey, 0))
      d.AddParameter("@ProjectKey", u.DBValue(projectKey, 0))
      d.AddParameter("@IncludeSalesTax", u.OverrideBlank(parms("includeSalesTaxes"), 0, ""))
      d.AddParameter("@AdvanceBill", advBillKey)
      addTable(d.ExecuteDataTable("spProjectSnapshotBilledDD"), "billingData")
    Else
      d.RemoveParameters()
      d.AddParameter("@CompanyKey", companyKey)
      d.AddParameter("@CampaignKey", u.DBValue(campaignKey, 0))
      d.AddParameter("@ProjectKey", u.DBValue(projectKey, 0))
      d.AddParameter("@IncludeSalesTax", u.OverrideBlank(parms("includeSalesTaxes"), 0, ""))
      Dim listItems As Array = u.getArrayFromDataTable(d.ExecuteDataTable("spProjectSnapshotUnappliedDD"))

      ' Each unapplied row gets the project's share of the applied amount. Example: ProjectAmount
      ' 300, InvoiceTotalAmount 1000 and AmountApplied 500 give ProjectAmountApplied 300/1000*500
      ' = 150 and OpenAmount 300-150 = 150. When InvoiceTotalAmount is 0 the division is skipped,
      ' so ProjectAmountApplied stays 0 and OpenAmount equals ProjectAmount.
      For Each dataRow As ASObject In listItems
        dataRow("ProjectAmountApplied") = 0
        dataRow("OpenAmount") = 0
        If Not u.OverrideBlank(dataRow("InvoiceTotalAmount"), 0, "") = 0 Then
          dataRow("ProjectAmountApplied") = (u.OverrideBlank(dataRow("ProjectAmount"), 0.0, "", 2) / u.OverrideBlank(dataRow("InvoiceTotalAmount"), 0.0, "", 2)) * u.OverrideBlank(dataRow("AmountApplied"), 0.0, "", 2)
        End If
        dataRow("OpenAmount") = u.OverrideBlank(dataRow("ProjectAmount") - dataRow("ProjectAmountApplied"), 0.0, "", 2)
      Next

      data("unappliedData") = listItems
    End If
    Return setResponse()
  End Function

  ''' <summary>
  ''' Loads six lists for the team editor: the team, user services and assigned users of the
  ''' project, its role services, and the company-wide service and user-skill lists. None of the
  ''' queries reads another's result.
  ''' </summary>
  Public Function getProjectTeam(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response
    ' Access is checked on the raw parameter; the Long key used in the queries is read next, with
    ' 0 as its fallback.
    If Not checkAccess("tProject", parms("projectKey")) Then Return setResponseAccessDenied()
    Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0, "")

    d.RemoveParameters()
    d.AddParameter("@ProjectKey", projectKey)
    d.AddParameter("@EstimateKey", 0)
    addTable(d.ExecuteDataTable("sptProjectTeamList"), "team")

    d.RemoveParameters()
    d.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
    addTable(d.ExecuteDataTable("spProjectLoadUserServices"), "userServices")

    d.RemoveParameters()
    d.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
    addTable(d.ExecuteDataTable("spProjectLoadAssignedUsers"), "projectAssignedUsers")

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", companyKey)
    d.AddParameter("@ProjectKey", projectKey)
    ' showAllServices falls back to 0. @EstimateKey and @IncludeProjectServices are fixed at 0
    ' here.
    d.AddParameter("@ShowAllServices", u.OverrideBlank(parms("showAllServices"), 0, ""))
    d.AddParameter("@IncludeProjectServices", 0)
    addTable(d.ExecuteDataTable("sptProjectGetRoleServices"), "projectRoleServices")

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
    addTable(d.ExecuteDataTable("sptServiceGetCompanyList"), "companyServices")

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
    addTable(d.ExecuteDataTable("sptUserServiceGetCompanyList"), "userSkills")
    Return setResponse()
  End Function

  Public Function getProjectSpecs(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response

    Dim entity As String = "Project"
    Dim entityKey As Long = parms("projectKey")
    Dim isCampaign As Boolean = False
    ' A negative projectKey addresses a campaign. For example, -42 is checked against tCampaign
    ' and queried as entity Campaign with key 42, while 42 is checked against tProject and queried
    ' as Project.
    If entityKey < 0 Then
      isCampaign = True
      entityKey = entityKey * -1
      entity = "Campaign"
      If Not checkAccess("tCampaign", entityKey) Then Return setResponseAccessDenied()
    Else
      If Not checkAccess("tProject", entityKey) Then Return setResponseAccessDenied()
    End If

    Dim userRow As DataRow = f.GetUserRow(userKey)

    d.RemoveParameters()
    d.AddParameter("@Entity", entity)
    d.AddParameter("@EntityKey", entityKey)
    d.AddParameter("@UserKey", userKey)
    Dim specs = d.ExecuteDataTable("sptSpecSheetGetList")
    ' Both CreatedByDate and DateUpdated are shifted with the TimeZone from the caller's user row.
    u.TableToLocalTime(specs, "CreatedByDate,DateUpdated", userRow("TimeZone"))

    addTable(specs, "specs")

    Return setResponse()

  End Function

  Public Function getProjectDeliverables(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response
    If Not checkAccess("tProject", u.OverrideBlank(parms("projectKey"))) Then Return setResponseAccessDenied()

    ' The time zone for DateSent comes from a new Rights object built for the caller. It is
    ' declared locally, so within this method it hides any inherited permissions member.
    Dim permissions As New GALTEVIO.Framework.Rights(userKey)
    d.RemoveParameters()
    d.AddParameter("@ProjectKey", parms("projectKey"))
    d.AddParameter("@UserKey", userKey)
    d.AddParameter("@Max", u.SQLValueB(u.OverrideBlank(parms("max"), False, "")))
    Dim projectDeliverables As DataTable = d.ExecuteDataTable("sptReviewDeliverableGetList")
    u.TableToLocalTime(projectDeliverables, "DateSent", permissions.TimeZoneIndex)
    addTable(projectDeliverables, "deliverables")
    Return setResponse()
  End Function

  ''' <summary>
  ''' settings holds the section toggles and display flags, and options holds the date and client
  ''' filters. Most Include flags fall back to 1, while ShowZeroes, the labor flags,
  ''' UseClientDivision, LimitToAM and WithAdvBills fall back to 0.
  ''' </summary>
  Public Function getScoreboardData(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response

    Dim settings As Object = parms("settings")
    Dim options As Object = parms("options")
    ' Without dates in the options, the range runs from 1900-01-02 to 2079-01-01, passed as
    ' ISO-style strings.
    Dim startDate As String = u.OverrideBlank(options("StartDate"), "1900-01-02T00:00:00")
    Dim endDate As String = u.OverrideBlank(options("EndDate"), "2079-01-01T00:00:00")
    Dim clientKey As Long = u.OverrideBlank(options("ClientKey"), 0, "")
    Dim clientDivisionKey As Long = u.OverrideBlank(options("ClientDivisionKey"), 0, "")
    Dim showZeroes As Integer = u.OverrideBlank(settings("ShowZeroes"), 0, "")
    Dim showLaborNet As Integer = u.OverrideBlank(settings("ShowLaborNet"), 0, "")
    Dim showLaborGross As Integer = u.OverrideBlank(settings("ShowLaborGross"), 0, "")
    Dim useClientDivision As Integer = u.OverrideBlank(settings("UseClientDivision"), 0, "")
    Dim includeProjectDetails As Integer = u.OverrideBlank(settings("IncludeProjectDetails"), 1, "")
    Dim limitToAM As Integer = u.OverrideBlank(settings("LimitToAM"), 0, "")

    ' The division filter applies only when UseClientDivision is set. Otherwise ClientDivisionKey
    ' is forced to 0 even if the options name a division.
    If useClientDivision = 0 Then
      clientDivisionKey = 0
    End If

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", companyKey)
    d.AddParameter("@StartDate", startDate)
    d.AddParameter("@EndDate", endDate)
    d.AddParameter("@ClientDivisionKey", u.DBValue(clientDivisionKey, 0))
    d.AddParameter("@ShowZeroes", showZeroes)
    d.AddParameter("@ShowLaborNet", showLaborNet)
    d.AddParameter("@ShowLaborGross", showLaborGross)
    d.AddParameter("@IncludeRequests", u.OverrideBlank(settings("IncludeRequests"), 1, ""))
    d.AddParameter("@IncludeProjectSummary", u.OverrideBlank(settings("IncludeProjectSummary"), 1, ""))
    d.AddParameter("@IncludeCompletedProjects", u.OverrideBlank(settings("IncludeCompletedProjects"), 1, ""))
    d.AddParameter("@IncludeHoursByProjectType", u.OverrideBlank(settings("IncludeHoursByProjectType"), 1, ""))
    d.AddParameter("@IncludeHoursByClient", u.OverrideBlank(settings("IncludeHoursByClient"), 1, ""))
    d.AddParameter("@IncludeHoursByDivision", u.OverrideBlank(settings("IncludeHoursByDivision"), 1, ""))
    d.AddParameter("@IncludeBillingByClient", u.OverrideBlank(settings("IncludeBillingByClient"), 1, ""))
    d.AddParameter("@WithAdvBills", u.OverrideBlank(settings("WithAdvBills"), 0, ""))
    d.AddParameter("@IncludeProjectDetails", includeProjectDetails)
    d.AddParameter("@UserKey", userKey)
    d.AddParameter("@LimitToAM", limitToAM)
    d.AddParameter("@ClientKeys", u.OverrideBlank(options("ClientKeys")))
    Dim ds As DataSet = d.ExecuteDataset("spRptProjectSummaryScoreboard")

    ' "summary" comes from the first result set and "detail" from the second. The second is added
    ' only when the dataset holds more than one table.
    If d.Populated Then
      addTable(ds.Tables(0), "summary")
      If ds.Tables.Count > 1 Then addTable(ds.Tables(1), "detail")
    End If

    Return setResponse()
  End Function

  Public Function getClientDivisionList(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response
    Dim lookup As New GALTEVIO.Framework.CommonFunctions.Lookup
    Dim results As ASObject = lookup.clientDivision(request)
    ' Reuses the Lookup clientDivision result and adds k and l columns that copy ClientDivisionKey
    ' and DivisionName on every row.
    dt = results("data")("table")
    dt.Columns.Add("k", Type.GetType("System.Int32"))
    dt.Columns.Add("l", Type.GetType("System.String"))
    For Each row As DataRow In dt.Rows
      row("k") = row("ClientDivisionKey")
      ' DataTable column lookup ignores case when no two names differ only by case, so "L" reaches
      ' the l column added above.
      row("L") = row("DivisionName")
    Next
    data("clientDivisions") = dt
    Return setResponse()
  End Function

  ''' <summary>
  ''' Lists change requests for the Project entity. delete uses the same procedure with the same
  ''' parameters to find the change requests it removes.
  ''' </summary>
  Public Function getProjectChangeRequests(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response
    If Not checkAccess("tProject", parms("projectKey")) Then Return setResponseAccessDenied()

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", companyKey)
    d.AddParameter("@EntityKey", parms("projectKey"))
    d.AddParameter("@Entity", "Project")
    Dim changeRequests As DataTable = d.ExecuteDataTable("sptChangeGetList")
    addTable(changeRequests, "changeRequests")

    Return setResponse()
  End Function
  Public Function getProjectTrackingForms(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response
    If Not checkAccess("tProject", parms("projectKey")) Then Return setResponseAccessDenied()
    ' Project access and the formuse right are both required. formviewall only widens the list
    ' through @ViewAll and does not admit a caller who lacks formuse.
    If Not hasRight("formuse") Then Return setResponseAccessDenied()

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", companyKey)
    d.AddParameter("@UserKey", userKey)
    d.AddParameter("@ProjectKey", u.OverrideBlank(parms("projectKey"), 0, ""))
    d.AddParameter("@ViewAll", If(hasRight("formviewall"), 1, 0))
    Dim trackingForms As DataTable = d.ExecuteDataTable("sptProjectTrackingFormsGet")
    addTable(trackingForms, "trackingForms")

    Return setResponse()
  End Function

  Public Function getProjects(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response

    Dim entityKey As Long = u.OverrideBlank(parms("EntityKey"), 0, "")
    Dim entity As String = u.OverrideBlank(parms("Entity"), "company")

    ' The Entity value picks the access table that EntityKey is checked against. retainer, contact
    ' and employee each have their own table, and any other value, including the default
    ' "company", checks tCompany.
    If entity = "retainer" Then
      If Not checkAccess("tRetainer", entityKey) Then Return setResponseAccessDenied()
    ElseIf entity = "contact" Then
      If Not checkAccess("tUser_Contact", entityKey) Then Return setResponseAccessDenied()
    ElseIf entity = "employee" Then
      If Not checkAccess("tUser_Employee_Check", entityKey) Then Return setResponseAccessDenied()
    Else
      If Not checkAccess("tCompany", entityKey) Then Return setResponseAccessDenied()
    End If

    ' The connections package is sent only on the first load, as in initDashboard.
    If Not loaded("loaded") Then
      packageSetup(data, "", "", "", "connectionsProjects")
    End If

    ' Calls the private overload below. Active falls back to 1, and the status, billing status and
    ' type key lists fall back to empty strings.
    dt = getProjects(entityKey,
                     entity,
                     u.OverrideBlank(parms("Active"), 1, ""),
                     u.OverrideBlank(parms("ProjectStatusKeys"), ""),
                     u.OverrideBlank(parms("ProjectBillingStatusKeys"), ""),
                     u.OverrideBlank(parms("ProjectTypeKeys"), ""))
    addTable(dt, "projects")

    Return setResponse()
  End Function

  ''' <summary>
  ''' Passes the company, user, entity and filter values to sptProjectGetConnections and returns the
  ''' resulting table.
  ''' </summary>
  Private Function getProjects(ByVal entityKey As Long, Optional ByVal entity As String = "company", Optional ByVal active As Integer = 1, Optional statusKeys As String = "", Optional billingStatusKeys As String = "", Optional typeKeys As String = "") As DataTable
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", companyKey)
    d.AddParameter("@UserKey", userKey)
    d.AddParameter("@EntityKey", entityKey)
    d.AddParameter("@Entity", entity)
    d.AddParameter("@Active", active)
    d.AddParameter("@ProjectStatusKeys", statusKeys)
    d.AddParameter("@ProjectBillingStatusKeys", billingStatusKeys)
    d.AddParameter("@ProjectTypeKeys", typeKeys)
    dt = d.ExecuteDataTable("sptProjectGetConnections")
    Return dt
  End Function

  Private Function getRetainerProjects(ByVal retainerKey As Long) As DataTable
    d.RemoveParameters()
    d.AddParameter("@RetainerKey", retainerKey)
    dt = d.ExecuteDataTable("sptRetainerGetProjectList")
    Return dt
  End Function

  Public Function projectRefresh(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response
    If Not checkAccess("tProject", u.OverrideBlank(parms("projectKey"))) Then Return setResponseAccessDenied()
    ' Recomputes the project rollup with @TranType -1 and the base, approved, unbilled and
    ' write-off flags all set to 1. No data is added to the response, so new totals come from a
    ' later read.
    d.RemoveParameters()
    d.AddParameter("@ProjectKey", parms("projectKey"))
    d.AddParameter("@TranType", -1)
    d.AddParameter("@BaseRollup", 1)
    d.AddParameter("@Approved", 1)
    d.AddParameter("@Unbilled", 1)
    d.AddParameter("@WriteOff", 1)

    d.ExecNonQuery("sptProjectRollupUpdate")
    Return setResponse()
  End Function

  Public Function recalcRollover(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response
    Dim pKey As Long = u.OverrideBlank(parms("projectKey"), 0, "")

    If Not checkAccess("tProject", pKey) Then Return setResponseAccessDenied()

    d.RemoveParameters()
    d.AddParameter("@ProjectKey", pKey)
    d.AddParameter("@ForceRollover", 1)
    ' The forced rollover runs first, so scheduleUpdatedRTN runs only after the planned hours for
    ' the project have been rewritten.
    d.ExecNonQuery("sptTaskUserHourPlanningProjectRollover")

    Schedule.scheduleUpdatedRTN(companyKey, userKey, pKey)

    Return setResponse()

  End Function

  ''' <summary>
  ''' Validation gates everything. On failure the validator's errors go to response["errors"], and
  ''' nothing is saved, logged, queued or notified. On success the values are saved, each changed
  ''' value is logged and collected, each changed field definition raises an automation event, and
  ''' an update for the project is queued.
  ''' </summary>
  Public Function updateProjectCustomFields(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response

    Dim cfM As New CFManager
    Dim projectData As ASObject = parms("projectData")

    Dim projectKey As Long = projectData("ProjectKey")
    If Not checkAccess("tProject", projectKey) Then Return setResponseAccessDenied()
    Dim changedFields As New ArrayList

    'UpdateCF
    If cfM.validate(projectData("CF"), False) Then
      Dim strString As String = String.Empty
      ' The project row is read only for its ProjectNumber, which labels each log entry.
      Dim projectRow = f.GetProjectRow(projectKey)
      cfM.save(projectData("CF"), "Project", projectData("ProjectKey"), userKey)

      ' ChangedValues and ChangedFieldDefs are read after save, so they describe what that save
      ' changed.
      For Each item As String In cfM.ChangedValues
        strString = "Custom Field " & item
        f.LogEvent(companyKey, userKey, "Project", projectKey, "CF_Field Updated", projectKey, strString, u.OverrideNull(projectRow("ProjectNumber")), "", 0)
        addChangeValue(changedFields, "Project", f.GetUserName(userKey), strString)
      Next

      For Each resultsKey As Long In cfM.ChangedFieldDefs
        addAutomationEvent("project", "cf", projectKey, resultsKey.ToString)
      Next

      'Queue for Integrations
      d.RemoveParameters()
      ' The queue entry is written whenever validation passes, even if no value actually changed.
      d.AddParameter("CompanyKey", companyKey)
      d.AddParameter("Entity", "tProject")
      d.AddParameter("EntityKey", projectKey)
      d.AddParameter("Action", "U")
      d.ExecNonQuery("sptApiQueueInsert")
    Else
      response("errors") = cfM.errors.ToArray()
    End If

    ' Users are notified only when at least one custom field value changed. After a validation
    ' failure the list is empty, so no notification is sent.
    If changedFields.Count > 0 Then
      NotifyUsers3(projectKey, changedFields)
    End If

    Return setResponse()

  End Function
  ''' <summary>
  ''' Builds the columnName, modifiedBy and message objects that NotifyUsers3 passes on as
  ''' notifyChangedVals.
  ''' </summary>
  Private Sub addChangeValue(arr As ArrayList, columnName As String, modifiedBy As String, message As String)
    Dim obj As New ASObject
    obj("columnName") = columnName
    obj("modifiedBy") = modifiedBy
    obj("message") = message
    arr.Add(obj)
  End Sub

  Public Function ChangeDone(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response

    Dim projectKey As Long = u.OverrideBlank(parms("ProjectKey"), 0, "")
    ' Done is reduced to 0 or 1: 0 or blank gives 0, and any other number, such as 5, gives 1.
    Dim done As Integer = If(u.OverrideBlank(parms("Done"), 0, "") = 0, 0, 1)
    Dim fld As String = u.OverrideBlank(parms("Field"))

    ' The field name is joined into the SQL text below, so only these four column names are
    ' accepted. Any other value is refused as access denied before a query runs.
    Select Case fld
      Case "SetupDone", "ScheduleDone", "TeamDone", "EstimateDone"
      Case Else
        Return setResponseAccessDenied()
    End Select

    ' A projectKey of 0 or less is refused before checkAccess runs. The update also filters on
    ' CompanyKey, so it only matches a row of the caller's company.
    If projectKey <= 0 OrElse Not checkAccess("tProject", projectKey) Then Return setResponseAccessDenied()

    d.RemoveParameters()
    d.AddParameter("@Done", done)
    d.AddParameter("@ProjectKey", projectKey)
    d.AddParameter("@CompanyKey", companyKey)
    d.ExecNonQuery(CommandType.Text, "Update tProject Set " & fld & " = @Done Where ProjectKey = @ProjectKey AND CompanyKey = @CompanyKey")

    Return setResponse()
  End Function

  Public Function updateProjectStatus(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response
    Dim projectKey As Long = u.OverrideBlank(parms("ProjectKey"), 0, "")
    If Not checkAccess("tProject", projectKey) Then Return setResponseAccessDenied()
    ' The row is read before and after sptProjectUpdateStatus so that NotifyUsers receives both
    ' the old and the new status key.
    Dim originalValues As DataRow = f.GetProjectRow(parms("ProjectKey"))
    d.RemoveParameters()
    d.AddParameter("@UserKey", userKey)
    d.AddParameter("@ProjectKey", projectKey)
    d.AddParameter("@ProjectStatusKey", parms("ProjectStatusKey"))
    d.ExecNonQuery("sptProjectUpdateStatus")

    ' Return codes -1, -2 and -3 each map to a message. Any other negative value adds no message.
    If d.ReturnValue < 0 Then
      Select Case d.ReturnValue
        Case -1
          appendError("The status you have selected has been removed from the system")
        Case -2
          appendError("You can not set a closed project to an Active Production Status")
        Case -3
          appendError("The Project is in a locked Status")
      End Select
    Else
      Dim values As DataRow = f.GetProjectRow(parms("ProjectKey"))
      ' Notification needs both rows. Any exception while notifying is caught and dropped, so the
      ' status change still returns a normal response.
      If values IsNot Nothing And originalValues IsNot Nothing Then
        Try
          NotifyUsers(projectKey, u.OverrideNull(originalValues("ProjectStatusKey"), 0), u.OverrideNull(values("ProjectStatusKey"), 0), companyKey, userKey, userEmail, Nothing)
        Catch ex As Exception

        End Try

      End If
    End If

    Return setResponse()
  End Function

  Public Function updateProjectBillingStatus(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response

    Dim projectKey As Long = u.OverrideBlank(parms("ProjectKey"), 0, "")

    If Not checkAccess("tProject", projectKey) Then Return setResponseAccessDenied()

    Dim originalValues As DataRow = f.GetProjectRow(parms("ProjectKey"))
    d.RemoveParameters()
    d.AddParameter("@ProjectKey", projectKey)
    d.AddParameter("@ProjectBillingStatusKey", parms("ProjectBillingStatusKey"))
    d.ExecNonQuery("sptProjectUpdateBillingStatus")

    ' Any negative return gives one error, coded "-1" and tied to the submitted
    ' ProjectBillingStatusKey. Otherwise NotifyUsers2 gets the old and new billing status keys
    ' from the rows read before and after.
    If d.ReturnValue < 0 Then
      appendError("-1", "row", u.OverrideBlank(parms("ProjectBillingStatusKey"), 0, ""))
    Else
      Dim values As DataRow = f.GetProjectRow(parms("ProjectKey"))
      NotifyUsers2(projectKey, u.OverrideNull(originalValues("ProjectBillingStatusKey"), 0), u.OverrideNull(values("ProjectBillingStatusKey"), 0), companyKey, userKey, userEmail, Nothing)
    End If

    Return setResponse()
  End Function

  Public Function updateDeliverableStatus(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response
    Dim dbs As DBSession = New DBSession
    dbs.Load("user", userKey)
    Dim reviewDeliverableKey As Long = u.OverrideBlank(parms("ReviewDeliverableKey"), 0, "")
    Dim deliverableStatusKey As Long = u.OverrideBlank(parms("DeliverableStatusKey"), 0, "")
    If Not checkAccess("tReviewDeliverable", reviewDeliverableKey) Then Return setResponseAccessDenied()
    Dim originalValue As DataRow = Nothing
    Dim currentValue As DataRow = Nothing
    ' The deliverable is read before and after the status update, so the log line can say "status
    ' was changed to" the new status "from" the old one. Both reads run only for positive keys.
    If reviewDeliverableKey > 0 Then
      d.RemoveParameters()
      d.AddParameter("@ReviewDeliverableKey", reviewDeliverableKey)
      originalValue = d.ExecuteDataRow("sptReviewDeliverableGet")
    End If

    d.RemoveParameters()
    d.AddParameter("@ReviewDeliverableKey", reviewDeliverableKey)
    d.AddParameter("@DeliverableStatusKey", deliverableStatusKey)
    d.ExecNonQuery("sptReviewDeliverableUpdateStatus")

    ' deliverableUpdatedRTN runs between the update and the second read.
    Deliverables.deliverableUpdatedRTN(companyKey, userKey, reviewDeliverableKey)

    If reviewDeliverableKey > 0 Then
      d.RemoveParameters()
      d.AddParameter("@ReviewDeliverableKey", reviewDeliverableKey)
      currentValue = d.ExecuteDataRow("sptReviewDeliverableGet")
    End If
    f.LogEvent(userKey, "ReviewDeliverable", reviewDeliverableKey, "Stage Changed", 0, "Deliverable: " & u.OverrideBlank(currentValue("DeliverableName")) & " status was changed to " & u.OverrideBlank(currentValue("StatusName"), "") & " from " & u.OverrideBlank(originalValue("StatusName")), u.OverrideBlank(currentValue("ClientName")))
    Return setResponse()
  End Function

  ''' <summary>
  ''' Saves the three note fields, logs one event for each field whose text changed, and returns the
  ''' refreshed update timestamps. The stored row is read first because the log messages compare
  ''' against it; a project that cannot be found stops the method before anything is written.
  ''' </summary>
  Public Function updateNotes(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response
    Dim dbs As DBSession = New DBSession
    dbs.Load("user", userKey)

    Dim projectData As ASObject = parms("projectData")
    Dim projectKey As Long = projectData("ProjectKey")
    If Not checkAccess("tProject", projectKey) Then Return setResponseAccessDenied()
    Dim statusNotes As String = u.OverrideBlank(projectData("StatusNotes"))
    ' The client sends the detailed notes as NextSteps, and the row from sptProjectGet2 also names
    ' the column NextSteps, while the update parameter is @DetailedNotes.
    Dim detailedNotes As String = u.OverrideBlank(projectData("NextSteps"))
    Dim clientNotes As String = u.OverrideBlank(projectData("ClientNotes"))
    Dim currentProperties As DataRow = Nothing
    If projectKey > 0 Then
      d.RemoveParameters()
      d.AddParameter("@CompanyKey", companyKey)
      d.AddParameter("@UserKey", userKey)
      d.AddParameter("@ProjectKey", projectKey)
      currentProperties = d.ExecuteDataRow("sptProjectGet2")
    End If
    If currentProperties Is Nothing Then
      appendError("The project could not be found")
      Return setResponse()
    End If

    d.RemoveParameters()
    d.AddParameter("@ProjectKey", projectKey)
    d.AddParameter("@StatusNotes", statusNotes)
    d.AddParameter("@DetailedNotes", detailedNotes)
    d.AddParameter("@ClientNotes", clientNotes)
    d.ExecNonQuery("sptProjectUpdateNotes")
    Dim message As String = ""
    Dim projectNumber As String = currentProperties("ProjectNumber")

    ' Example: stored "Call client" and new "" logs "Next Steps 'Call client' was removed". Stored
    ' "" and new "Send proof" logs "Next Steps was updated to 'Send proof'". Equal values log
    ' nothing. The two fields below follow the same pattern and reuse message.
    If u.OverrideNull(currentProperties("NextSteps"), "") <> detailedNotes Then
      Select Case detailedNotes.Length
        Case Is > 0
          If u.OverrideNull(currentProperties("NextSteps"), "").Length > 0 Then
            message = "Next Steps was changed from '" & u.OverrideNull(currentProperties("NextSteps"), "") & "' to '" & detailedNotes & "'"
          Else
            message = "Next Steps was updated to '" & detailedNotes & "'"
          End If

        Case Else
          message = "Next Steps '" & u.OverrideNull(currentProperties("NextSteps"), "None") & "' was removed"
      End Select

      f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Next Steps Changed", projectKey, message, projectNumber)
    End If

    If u.OverrideNull(currentProperties("StatusNotes"), "") <> statusNotes Then
      Select Case statusNotes.Length
        Case Is > 0
          If u.OverrideNull(currentProperties("StatusNotes"), "").Length > 0 Then
            message = "Status Note was changed from '" & u.OverrideNull(currentProperties("StatusNotes"), "") & "' to '" & statusNotes & "'"
          Else
            message = "Status Note was updated to '" & statusNotes & "'"
          End If

        Case Else
          message = "Status Note '" & u.OverrideBlank(u.OverrideNull(currentProperties("StatusNotes"), ""), "None") & "' was removed"
      End Select
      f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Status Note Changed", projectKey, message, projectNumber)
    End If

    If u.OverrideNull(currentProperties("ClientNotes"), "") <> clientNotes Then
      Select Case clientNotes.Length
        Case Is > 0
          If u.OverrideNull(currentProperties("ClientNotes"), "").Length > 0 Then
            message = "Client Notes was changed from '" & u.OverrideNull(currentProperties("ClientNotes"), "") & "' to '" & clientNotes & "'"
          Else
            message = "Client Notes was updated to '" & clientNotes & "'"
          End If

        Case Else
          message = "Client Notes '" & u.OverrideNull(currentProperties("ClientNotes"), "None") & "' was removed"
      End Select
      f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Client Notes Changed", projectKey, message, projectNumber)
    End If

    d.RemoveParameters()
    d.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
    d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
    ' The timestamps are read back from tProject after the writes, so the client gets the values
    ' the save produced. The CompanyKey filter limits the read to the caller's company.
    Dim notesUpdated As DataRow = d.ExecuteDataRow(CommandType.Text, "Select StatusNotesUpdated, DetailedNotesUpdated, ClientNotesUpdated From tProject (nolock) Where ProjectKey = @ProjectKey And CompanyKey = @CompanyKey")
    If notesUpdated IsNot Nothing Then
      u.RowToLocalTime(notesUpdated, "StatusNotesUpdated,DetailedNotesUpdated,ClientNotesUpdated", timeZoneIndex)
      Dim nU As New ASObject
      For Each c As String In "StatusNotesUpdated,DetailedNotesUpdated,ClientNotesUpdated".Split(","c)
        ' DBNull becomes Nothing, so an unset timestamp reaches the client as null rather than as
        ' a DBNull object.
        nU(c) = If(IsDBNull(notesUpdated(c)), Nothing, notesUpdated(c))
      Next
      response("notesUpdated") = nU
    End If

    Return setResponse()
  End Function

  Public Function updateDescription(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response

    Dim projectKey As Long = u.OverrideBlank(parms("ProjectKey"), 0, "")

    If Not checkAccess("tProject", projectKey) Then Return setResponseAccessDenied()
    ' The prjInfo right is needed in addition to project access.
    If Not hasRight("prjInfo") Then Return setResponseAccessDenied()

    Dim description As String = u.OverrideBlank(parms("Description"))

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", companyKey)
    d.AddParameter("@ProjectKey", projectKey)
    ' An empty description is stored as DBNull rather than as an empty string. A negative return
    ' below is reported as a project that cannot be found.
    d.AddParameter("@Description", If(description.Length <= 0, DBNull.Value, CObj(description)))
    d.ExecNonQuery("sptProjectUpdateDescription")

    If d.ReturnValue < 0 Then
      appendError("The project could not be found")
    End If

    Return setResponse()
  End Function

  ''' <summary>
  ''' Deletes a project in stages: a validate-only sptProjectDelete, removal of each file in the
  ''' project's folder through FileBrowser, the real sptProjectDelete, and then cleanup of the local
  ''' files folder, activities, review deliverables and change requests, followed by a log entry. An
  ''' error from validation, from reading the folder, an access denial on a file, or an error from
  ''' the real delete stops all later stages.
  ''' </summary>
  Public Function delete(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response

    Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0, "")
    Dim isOpportunity As Long = u.OverrideBlank(parms("opportunity"), 0, "")

    ' Opportunity projects need the deleteOpptyProject right; all other projects need
    ' adminDeleteProject.
    If isOpportunity = 0 Then
      If Not checkAccess("tProject", projectKey, "adminDeleteProject") Then Return setResponseAccessDenied()
    Else
      If Not checkAccess("tProject", projectKey, "deleteOpptyProject") Then Return setResponseAccessDenied()
    End If

    Dim projectFullName As String = ""
    Dim template As Integer
    Dim entity As String = "project"

    d.RemoveParameters()
    d.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
    d.AddParameter("@ValidateDeleteOnly", SqlDbType.Int, 1)
    ' The validate-only pass comes first, so its error codes end the request before any files are
    ' removed below.
    d.ExecNonQuery("sptProjectDelete")
    If d.ReturnValue < 0 Then
      ' Codes from -101 down to -210 report a failed step and ask the user to contact support.
      ' Codes -2 to -15 name the kind of linked record that blocks the delete. The same table is
      ' repeated for the real delete below, so a message change has to be made in both places.
      Select Case d.ReturnValue
        Case -150
          appendError("There was a problem updating Leads or Retainers for this " & entity & ", please contact support to determine the cause")
        Case -200
          appendError("There was a problem deleting the digital asset files, please contact support to determine the cause")
        Case -124
          appendError("There was a problem deleting the deliverables for this " & entity & ", please contact support to determine the cause")
        Case -123
          appendError("There was a problem deleting the customized billing items for this " & entity & ", please contact support to determine the cause")
        Case -122
          appendError("There was a problem deleting time or expense entries, please contact support to determine the cause")
        Case -121
          appendError("There was a problem deleting the Billing Worksheets, please contact support to determine the cause")
        Case -120
          appendError("There was a problem deleting Estimate notifications, please contact support to determine the cause")
        Case -119
          appendError("There was a problem deleting the Project Split Billings, please contact support to determine the cause")
        Case -118
          appendError("There was a problem deleting Task Users, please contact support to determine the cause")
        Case -117
          appendError("There was a problem deleting the digital art reviews, please contact support to determine the cause")
        Case -116
          appendError("There was a problem deleting the digital art reviews, please contact support to determine the cause")
        Case -115
          appendError("There was a problem deleting the spec sheets, please contact support to determine the cause")
        Case -114
          appendError("There was a problem deleting the fields from the spec sheets, please contact support to determine the cause")
        Case -113
          appendError("There was a problem deleting the creative brief, please contact support to determine the cause")
        Case -109
          appendError("There was a problem deleting the project notes, please contact support to determine the cause")
        Case -108
          appendError("There was a problem deleting the user assignments, please contact support to determine the cause")
        Case -107
          appendError("There was a problem deleting the tasks, please contact support to determine the cause")
        Case -106
          appendError("There was a problem deleting the estimates, please contact support to determine the cause")
        Case -105
          appendError("There was a problem deleting the estimate task records, please contact support to determine the cause")
        Case -104
          appendError("There was a problem deleting the estimate labor transactions, please contact support to determine the cause")
        Case -103
          appendError("There was a problem deleting the estimate expenses transactions, please contact support to determine the cause")
        Case -102
          appendError("There was a problem deleting the task predecessors, please contact support to determine the cause")
        Case -101
          appendError("There was a problem deleting the task assignments, please contact support to determine the cause")
        Case -2
          appendError("The " & entity & " could not be deleted because there are existing Calendar Entry transactions tied to the " & entity)
        Case -3
          appendError("The " & entity & " could not be deleted because there are existing Change Orders tied to the " & entity)
        Case -4
          appendError("The " & entity & " could not be deleted because there are existing contact activity transactions tied to the " & entity)
        Case -5
          appendError("The " & entity & " could not be deleted because there are existing Expense Receipt transactions tied to the " & entity)
        Case -6
          appendError("The " & entity & " could not be deleted because there are existing Forms tied to the " & entity)
        Case -7
          appendError("The " & entity & " could not be deleted because there are existing Client Invoices tied to the " & entity)
        Case -8
          appendError("The " & entity & " could not be deleted because there are existing Leads tied to the " & entity)
        Case -9
          appendError("The " & entity & " could not be deleted because there are existing Purchase or Media Orders tied to the " & entity)
        Case -10
          appendError("The " & entity & " could not be deleted because there are existing Quotes tied to the " & entity)
        Case -11
          appendError("The " & entity & " could not be deleted because there are existing Time transactions tied to the " & entity)
        Case -12
          appendError("The " & entity & " could not be deleted because there are existing Vendor Invoices tied to the " & entity)
        Case -13
          appendError("The " & entity & " could not be deleted because there are existing Misc Cost transactions tied to the " & entity)
        Case -14
          appendError("The " & entity & " could not be deleted because there are existing Billing Worksheets that have been invoiced for this " & entity)
        Case -15
          appendError("The " & entity & " could not be deleted because there are existing Media Estimates tied to the " & entity)
        Case -210
          appendError("There was a problem inserting into the API table for this " & entity & ", please contact support to determine the cause")
      End Select
    Else
      'Get Documents
      d.RemoveParameters()
      d.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
      Dim project As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptProjectGetMinimal")
      If d.Populated Then
        template = u.OverrideNull(project("Template"), 0)
        projectFullName = u.OverrideNull(project("ProjectFullName"), "")
      End If
      ' entity becomes "project template" only after validation. Validation messages therefore
      ' always say "project", while messages from the real delete can say "project template".
      If template = 1 Then
        entity = "project template"
      End If

      Dim obj As New ASObject
      Dim fileBrowser As New FileBrowser
      Dim rr As New RemoteObjectRequest(companyKey, userKey)
      Dim settings As New ASObject

      ' A file server error ends the request with a row error tied to projectKey, before anything
      ' has been deleted.
      Try
        obj = WebDAVUtils.getFolder(request, companyKey, userKey, projectKey)
      Catch ex As Exception
        appendError("Unable to retrieve files from the file server.", "row", projectKey, "projects")
        Return response
      End Try

      Dim items As Object() = obj("items")
      settings = obj("settings")
      ' Calls FileBrowser.delete once per item in the folder, each time passing the folder,
      ' project, client, office and server settings. An access denial on any item ends the
      ' request, and items handled before it stay removed.
      For Each item As Object In items
        rr.clearParams()
        rr.addParam("folderID", u.OverrideBlank(obj("folderPath")))
        rr.addParam("itemID", u.OverrideBlank(item("ID")))
        rr.addParam("itemType", u.OverrideBlank(item("Type"), "resource"))
        rr.addParam("path", obj("path"))
        rr.addParam("projectKey", projectKey)
        rr.addParam("projectNumber", obj("projectNumber"))
        rr.addParam("projectName", obj("projectName"))
        rr.addParam("clientID", obj("clientID"))
        rr.addParam("clientName", obj("clientName"))
        rr.addParam("officeKey", u.OverrideBlank(obj("officeKey"), 0, ""))
        rr.addParam("webDAVServerOptions", settings("webDAVServerOptions"))
        rr.addParam("itemName", item("Name"))
        rr.addParam("projectFilesArchived", u.OverrideBlank(obj("projectFilesArchived"), 0, ""))
        fileBrowser.delete(rr)
        If fileBrowser.accessDenied Then Return setResponseAccessDenied()
      Next

      d.RemoveParameters()
      d.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
      ' This second call omits @ValidateDeleteOnly and maps its return codes to the same messages
      ' as the validation pass.
      d.ExecNonQuery("sptProjectDelete")
      If d.ReturnValue < 0 Then
        Select Case d.ReturnValue
          Case -150
            appendError("There was a problem updating Leads or Retainers for this " & entity & ", please contact support to determine the cause")
          Case -200
            appendError("There was a problem deleting the digital asset files, please contact support to determine the cause")
          Case -124
            appendError("There was a problem deleting the deliverables for this " & entity & ", please contact support to determine the cause")
          Case -123
            appendError("There was a problem deleting the customized billing items for this " & entity & ", please contact support to determine the cause")
          Case -122
            appendError("There was a problem deleting time or expense entries, please contact support to determine the cause")
          Case -121
            appendError("There was a problem deleting the Billing Worksheets, please contact support to determine the cause")
          Case -120
            appendError("There was a problem deleting Estimate notifications, please contact support to determine the cause")
          Case -119
            appendError("There was a problem deleting the Project Split Billings, please contact support to determine the cause")
          Case -118
            appendError("There was a problem deleting Task Users, please contact support to determine the cause")
          Case -117
            appendError("There was a problem deleting the digital art reviews, please contact support to determine the cause")
          Case -116
            appendError("There was a problem deleting the digital art reviews, please contact support to determine the cause")
          Case -115
            appendError("There was a problem deleting the spec sheets, please contact support to determine the cause")
          Case -114
            appendError("There was a problem deleting the fields from the spec sheets, please contact support to determine the cause")
          Case -113
            appendError("There was a problem deleting the creative brief, please contact support to determine the cause")
          Case -109
            appendError("There was a problem deleting the project notes, please contact support to determine the cause")
          Case -108
            appendError("There was a problem deleting the user assignments, please contact support to determine the cause")
          Case -107
            appendError("There was a problem deleting the tasks, please contact support to determine the cause")
          Case -106
            appendError("There was a problem deleting the estimates, please contact support to determine the cause")
          Case -105
            appendError("There was a problem deleting the estimate task records, please contact support to determine the cause")
          Case -104
            appendError("There was a problem deleting the estimate labor transactions, please contact support to determine the cause")
          Case -103
            appendError("There was a problem deleting the estimate expenses transactions, please contact support to determine the cause")
          Case -102
            appendError("There was a problem deleting the task predecessors, please contact support to determine the cause")
          Case -101
            appendError("There was a problem deleting the task assignments, please contact support to determine the cause")
          Case -2
            appendError("The " & entity & " could not be deleted because there are existing Calendar Entry transactions tied to the " & entity)
          Case -3
            appendError("The " & entity & " could not be deleted because there are existing Change Orders tied to the " & entity)
          Case -4
            appendError("The " & entity & " could not be deleted because there are existing contact activity transactions tied to the " & entity)
          Case -5
            appendError("The " & entity & " could not be deleted because there are existing Expense Receipt transactions tied to the " & entity)
          Case -6
            appendError("The " & entity & " could not be deleted because there are existing Forms tied to the " & entity)
          Case -7
            appendError("The " & entity & " could not be deleted because there are existing Client Invoices tied to the " & entity)
          Case -8
            appendError("The " & entity & " could not be deleted because there are existing Leads tied to the " & entity)
          Case -9
            appendError("The " & entity & " could not be deleted because there are existing Purchase Orders tied to the " & entity)
          Case -10
            appendError("The " & entity & " could not be deleted because there are existing Quotes tied to the " & entity)
          Case -11
            appendError("The " & entity & " could not be deleted because there are existing Time transactions tied to the " & entity)
          Case -12
            appendError("The " & entity & " could not be deleted because there are existing Vendor Invoices tied to the " & entity)
          Case -13
            appendError("The " & entity & " could not be deleted because there are existing Misc Cost transactions tied to the " & entity)
          Case -14
            appendError("The " & entity & " could not be deleted because there are existing Billing Worksheets that have been invoiced for this " & entity)
          Case -15
            appendError("The " & entity & " could not be deleted because there are existing Media Estimates tied to the " & entity)
          Case -210
            appendError("There was a problem inserting into the API table for this " & entity & ", please contact support to determine the cause")
        End Select
      Else
        Dim file As New Functions
        ' With companyKey 12 and projectKey 345, the path ends in 12\Files\345. Directory.Delete
        ' without the recursive flag only removes an empty folder, and any exception is caught so
        ' the remaining cleanup still runs.
        If u.FolderExists(u.EndsWith(u.GetAppSetting("FileRoot"), "\") & companyKey & "\Files\" & projectKey) Then
          Try
            Directory.Delete(u.EndsWith(u.GetAppSetting("FileRoot"), "\") & companyKey & "\Files\" & projectKey)
          Catch
          End Try
        End If

        Dim act As New CM.Activity
        act.companyKey = companyKey
        act.userKey = userKey
        ' Removes every activity tied to the tProject entity with this key.
        act.deleteAllForAnEntity("tProject", projectKey)

        Dim reviewlist As DataView
        Dim deliverableKey As Long
        d.RemoveParameters()
        d.AddParameter("@ProjectKey", projectKey)
        d.AddParameter("@UserKey", userKey)
        ' Review deliverables are listed and deleted one at a time. A deliverable's review folder
        ' is cleared only when sptReviewDeliverableDelete returns a positive value.
        reviewlist = d.ExecuteDataView("sptReviewDeliverableGetList")
        For Each review As DataRowView In reviewlist
          deliverableKey = u.OverrideNull(review("ReviewDeliverableKey"), 0)
          d.RemoveParameters()
          d.AddParameter("@ReviewDeliverableKey", SqlDbType.Int, 16, deliverableKey)
          d.ExecNonQuery("sptReviewDeliverableDelete")
          If d.ReturnValue > 0 Then
            Dim webDav As New GALTEVIO.Framework.WebDAV(userKey, companyKey, System.Web.HttpContext.Current.Server)
            webDav.clearReviewFolder(deliverableKey)
          End If
        Next

        Dim changeslist As DataView
        Dim changeKey As Long
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@EntityKey", projectKey)
        d.AddParameter("@Entity", "Project")
        changeslist = d.ExecuteDataView("sptChangeGetList")
        ' Each change request is deleted with @FullDelete 1, and its attachments are removed only
        ' when that delete returns a positive value.
        For Each change As DataRowView In changeslist
          changeKey = u.OverrideNull(change("ChangeKey"), 0)
          d.RemoveParameters()
          d.AddParameter("@ChangeKey", changeKey)
          d.AddParameter("@UserKey", userKey)
          d.AddParameter("@FullDelete", 1)
          d.ExecNonQuery("sptChangeDelete")
          If d.ReturnValue > 0 Then
            file.DeleteAttachments("tChange", changeKey, companyKey, userKey)
          End If
        Next
        ' Logged with entity key 0 and with the full name read before the delete, because the
        ' project row is gone by this point.
        file.LogEvent(companyKey, userKey, "Project", 0, "Delete Project", 0, projectFullName, projectFullName)
      End If
    End If

    ' Unlike the other handlers, this one ends with setEndTime and returns response directly.
    setEndTime()
    Return response
  End Function

  Public Function createSlackChannel(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response

    Dim name As String = u.OverrideBlank(parms("name"))
    Dim projectKey As Long = u.OverrideBlank(parms("projectKey"))

    Dim userRow As DataRow = f.GetUserRow(userKey)
    Dim sc As New GALTEVIO.Framework.SlackConnect(companyKey, timeZoneIndex)
    Dim r As GALTEVIO.Framework.SlackResponse = sc.createSlackChannel(name)

    ' Every attempt is logged. A failure logs the caller's SlackMemberID and the error text. A
    ' success stores the channel ID on the project, returns the channel under "channel", and logs
    ' the creator with "id-name".
    If r.hasError Then
      appendError(r.errorMessage)
      sc.insertSlackLog(userKey, companyKey, "CreateChannel", u.OverrideBlank(userRow("SlackMemberID")), , "OUT", parms("name"), r.errorMessage, projectKey)
    Else
      d.RemoveParameters()
      d.AddParameter("@ProjectKey", projectKey)
      d.AddParameter("@SlackChannelID", r.channel("id"))
      d.ExecNonQuery("sptProjectUpdateSlackChannelID")

      data.Add("channel", r.channel)
      sc.insertSlackLog(userKey, companyKey, "CreateChannel", r.channel("creator"), , "OUT", r.channel("id") & "-" & r.channel("name"), , projectKey)
    End If

    Return setResponse()
  End Function

  Public Function addSlackUsersToChannel(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response

    Dim userRow As ASObject = u.getASObjectFromDataRow(f.GetUserRow(userKey))
    Dim name As String = u.OverrideBlank(parms("name"))
    Dim channelID As String = u.OverrideBlank(parms("channelID"))

    Dim sc As New GALTEVIO.Framework.SlackConnect(companyKey, timeZoneIndex)

    ' A blank Slack member ID adds an error, but the call below still runs with that value.
    If u.OverrideBlank(userRow("SlackMemberID")) = "" Then
      appendError("Please verify your Slack Member ID is correct in your profile.")
    End If
    Dim r As GALTEVIO.Framework.SlackResponse = sc.addSlackUsersToTeam(name, userRow("SlackMemberID"), channelID)

    ' On success the raw Slack reply is returned under "response".
    If r.hasError Then
      appendError(r.errorMessage)
    Else
      data.Add("response", r.resp)
    End If

    Return setResponse()
  End Function

  ''' <summary>
  ''' Raises the "status" automation event and then notifies users of the change. NotifyUsers2 is
  ''' the billing-status counterpart; it differs in the event name "billingStatus" and the extra
  ''' True passed to notifyProjectStatusUsers.
  ''' </summary>
  Public Sub NotifyUsers(ByVal projectKey As Long, ByVal oldStatusKey As Long, ByVal newStatusKey As Long, ByVal companyKey As Long, ByVal userKey As Long, ByVal userEmail As String, Optional resp As ASObject = Nothing)
    addAutomationEvent("project", "status", projectKey, oldStatusKey, newStatusKey, , , resp)
    Setup.notifyProjectStatusUsers(projectKey, oldStatusKey, newStatusKey, companyKey, userKey, userEmail)
  End Sub

  Public Sub NotifyUsers2(ByVal projectKey As Long, ByVal oldStatusKey As Long, ByVal newStatusKey As Long, ByVal companyKey As Long, ByVal userKey As Long, ByVal userEmail As String, Optional resp As ASObject = Nothing)
    addAutomationEvent("project", "billingStatus", projectKey, oldStatusKey, newStatusKey, , , resp)
    Setup.notifyProjectStatusUsers(projectKey, oldStatusKey, newStatusKey, companyKey, userKey, userEmail, True)
  End Sub

  ''' <summary>
  ''' Wraps the project key and the change list in a RemoteObjectRequest for the caller's company
  ''' and user, and passes it to notifyUsersOfChanges.
  ''' </summary>
  Public Sub NotifyUsers3(ByVal projectKey As Long, notifyChangedVals As Object)
    Dim setupAO As New Setup
    Dim rr As New RemoteObjectRequest(companyKey, userKey)
    rr.addParam("projectKey", projectKey)
    rr.addParam("notifyChangedVals", notifyChangedVals)
    setupAO.notifyUsersOfChanges(rr)
  End Sub

End Class
End Namespace
