' Serves the remote requests of a project setup screen: default values for a new project, an
' existing project loaded for editing, and lookup lists such as statuses, teams, rate sheets and
' client divisions and products, plus iCal and Slack details. Each entry point calls InitRequest
' first and returns its response at once if that fails. It may then check rights or access and
' return an access-denied response. Queries run through the shared d helper, results go into the
' shared data object, and the method returns setResponse or response. Each query clears d's
' parameters first because the parameter list is shared between calls.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports WJAPP
Imports WJAPP.Framework


Namespace WJAPP.Modules.Projects
	Partial Public Class Setup
		Inherits GALTEVIO.Framework.RemoteObjectHandler
		Implements GALTEVIO.Framework.IValidation
		Dim s As DBSession = New DBSession()

		''' <summary>
		''' Set only by the constructors; the API constructor stores the caller's flag and the
		''' parameterless one resets it to False.
		''' </summary>
		Dim _forAPI As Boolean = False
		''' <summary>
		''' Holds the verb in upper case, and only when a non-empty verb was passed; otherwise it
		''' stays an empty string.
		''' </summary>
		Dim _apiVerb As String = ""

		Dim htScheduleDirections As Hashtable

		''' <summary>
		''' Schedule directions (start 1, end 2), date constraints (0 to 7) and weekdays (Sunday 1
		''' through Saturday 7, with 0 for any day) as short codes; only FROM_PROJECT_START and
		''' FROM_PROJECT_END are read in the methods shown.
		''' </summary>
		Const FROM_PROJECT_START As Short = 1
		Const FROM_PROJECT_END As Short = 2
		Const AS_SOON_AS_POSSIBLE As Short = 0
		Const AS_LATE_AS_POSSIBLE As Short = 0
		Const MUST_START_ON As Short = 1
		Const MUST_FINISH_ON As Short = 2
		Const FINISH_NO_EARLIER_THAN As Short = 3
		Const FINISH_NO_LATER_THAN As Short = 4
		Const START_NO_EARLIER_THAN As Short = 5
		Const START_NO_LATER_THAN As Short = 6
		Const DURATION_OF_PROJECT As Short = 7
		Const ANY_DAY As Short = 0
		Const SUNDAY As Short = 1
		Const MONDAY As Short = 2
		Const TUESDAY As Short = 3
		Const WEDNESDAY As Short = 4
		Const THURSDAY As Short = 5
		Const FRIDAY As Short = 6
		Const SATURDAY As Short = 7
		Dim blockoutDaysByOfficeKey As New ASObject

		Public Sub New()
			_forAPI = False
		End Sub

		Public Sub New(ByVal forAPI As Boolean, Optional ByVal verb As String = "")
			_forAPI = forAPI
			' Upper-casing here lets later comparisons of the verb ignore the case the caller
			' used.
			If verb.Length > 0 Then _apiVerb = verb.ToUpper
		End Sub

		''' <summary>
		''' Builds the default values a new project form starts with; it reads nothing from the
		''' database about an existing project.
		''' </summary>
		Function loadAddModule(ByVal request As ASObject) As ASObject
			If Not InitRequest(request, True) Then Return response

			Dim o As ASObject = parms("options")

			' Planning projects need a separate right, so the requested project kind decides which
			' right is checked; a blank flag counts as 0, meaning an ordinary project.
			If u.OverrideBlank(o("planningProject"), 0) = 1 Then
				If Not hasRight("adminCreatePlanningProject", True) Then Return setResponseAccessDenied()
			Else
			If Not hasRight("adminCreateProject", True) Then Return setResponseAccessDenied()
			End If

			Dim isAdmin As Integer = 0

			Dim rightsList As String = "adminCreateProject,prjDashCustomFields,prjEditTeam,prjAccessAny,addCompanies,cm_editacctinfo"
			Dim settingsList As String = "Customizations,RestrictToGLCompany,DefaultGLCompanyKey"
			settingsList &= ",UseClass,UseOffice,UseGLCompany,ShowICTSetup,ShowProjectManager"
			settingsList &= ",RequireOffice,RequireGLCompany,RequireProjectType,RequireDivisions,RequireProducts,RequireRequest,RequireClasses"
			settingsList &= ",EmployeePrimaryContact,ProjectNumStyle,RequireCampaignProjectClientMatch,DefaultAutoIDTask,DefaultSimpleSchedule,RequireClientProjectNumber,OneProjectAllowedPerRequest"
			Dim prefList As String = "tOffice,tGLCompany,tClass,tProjectType"
			' packageSetup must run before the prefs lookups below, because it fills
			' data("init")("prefs") with the listed settings.
			packageSetup(data, "", rightsList, settingsList, "projectAdd", prefList)

			If permissions.Admin Then isAdmin = 1

			data.Add("Administrator", isAdmin)

			Dim project As New ASObject
			Dim drUser As DataRow = Nothing

			Dim useGLCompany As Long = u.OverrideBlank(data("init")("prefs")("UseGLCompany"), 0)
			Dim restrictToGLCompany As Long = u.OverrideBlank(data("init")("prefs")("RestrictToGLCompany"), 0)
			Dim useOffice As Long = u.OverrideBlank(data("init")("prefs")("UseOffice"), 0)

			Dim groupSettings As ASObject = getGroupSettings("projectAdd")
			Dim defaultOfficeFromUser As Boolean = False
			If Not groupSettings Is Nothing Then defaultOfficeFromUser = u.DBBool(u.OverrideBlank(groupSettings("projectAdd")("DefaultOfficeFromUser"), 0))
			' And binds tighter than Or, so the test reads (UseGLCompany and RestrictToGLCompany)
			' or (DefaultOfficeFromUser and UseOffice); for example, both GL settings set to 1
			' pre-fill the user's office even when office defaulting is off.
			If useGLCompany And restrictToGLCompany Or defaultOfficeFromUser And useOffice Then
				drUser = f.GetUserRow(userKey)
				project("OfficeKey") = u.OverrideNull(drUser("OfficeKey"))
				project("OfficeID") = u.OverrideNull(drUser("OfficeID"))
				project("OfficeName") = u.OverrideNull(drUser("OfficeName"))
			End If

			' A key of 0 or blank means no GL company applies, and the project is left without GL
			' company fields.
			Dim GLCompanyKey As Long = u.OverrideBlank(f.GetGLCompanyKey(companyKey, userKey), 0)
			If GLCompanyKey > 0 Then
				project("GLCompanyKey") = GLCompanyKey
				Dim drGLCompany As DataRow = f.GetGLCompanyRow(GLCompanyKey)
				If Not drGLCompany Is Nothing Then
					project("GLCompanyID") = u.OverrideNull(drGLCompany("GLCompanyID"), "")
					project("GLCompanyName") = u.OverrideNull(drGLCompany("GLCompanyName"), "")
				End If
			End If

			Dim projectStatusKey As Long = 0
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@ActiveOnly", 1)
			Dim projectStatusList As DataView = d.ExecuteDataView(CommandType.StoredProcedure, "sptProjectStatusGetList")
			Dim drvProjectStatus As DataRowView = Nothing
			' Takes the first active status flagged IsDefault; the loop stops at the first match,
			' so later defaults are ignored.
			For Each statusRow As Object In projectStatusList
				If u.OverrideBlank(statusRow("IsDefault"), 0) > 0 Then
					drvProjectStatus = statusRow
					Exit For
				End If
			Next
			' When no status is flagged as default, the first row of the active list is used
			' instead.
			If (Not drvProjectStatus Is Nothing) Then
				project("ProjectStatusKey") = u.OverrideNull(drvProjectStatus.Item("ProjectStatusKey"), 0)
				project("ProjectStatusID") = u.OverrideNull(drvProjectStatus.Item("ProjectStatusID"), "")
				project("ProjectStatus") = u.OverrideNull(drvProjectStatus.Item("ProjectStatus"), "")
			Else
				project("ProjectStatusKey") = u.OverrideNull(projectStatusList(0).Item("ProjectStatusKey"), 0)
				project("ProjectStatusID") = u.OverrideNull(projectStatusList(0).Item("ProjectStatusID"), "")
				project("ProjectStatus") = u.OverrideNull(projectStatusList(0).Item("ProjectStatus"), "")
			End If

			' Planning projects start with 0 (no task copy source), while other projects default
			' to FROM_PROJECT_END, which is 2.
			project("CopyTasksFrom") = IIf(u.OverrideBlank(o("planningProject"), 0) = 1, 0, FROM_PROJECT_END)
			project("ScheduleDirection") = FROM_PROJECT_START
			project("FlightInterval") = 1
			project("StartDate") = Today
			' The CopyEstimates and CopyFiles group settings default to 1 when blank, so copying
			' is on unless the group turns it off.
			Dim copyEstimate As Short = u.OverrideBlank(getGroupSettings("projectAdd")("projectAdd")("CopyEstimates"), 1)
      Dim copyFiles As Short = u.OverrideBlank(getGroupSettings("projectAdd")("projectAdd")("CopyFiles"), 1)
			project("CopyEstimate") = copyEstimate
      project("CopyFiles") = copyFiles
      project("AutoIDTask") = u.OverrideBlank(data("init")("prefs")("DefaultAutoIDTask"), 0)
			project("SimpleSchedule") = u.OverrideBlank(data("init")("prefs")("DefaultSimpleSchedule"), 0)
			project("DefaultBillingMethod") = 0
			project("DefaultRetainerKey") = 0
			' Only Monday to Friday are set to 1 as working days; weekend flags are not set here.
			project("WorkMon") = 1
			project("WorkTue") = 1
			project("WorkWed") = 1
			project("WorkThur") = 1
			project("WorkFri") = 1
			' The options object may be missing, and in that case no request-project link is
			' pre-set.
			If Not o Is Nothing Then
				project("AddRequestProject") = u.OverrideBlank(o("AddRequestProject"), False)
			Else
				project("AddRequestProject") = False
			End If

			Dim cfm As New GALTEVIO.Framework.CFManager()
			Dim cfKey As Long = cfm.getFieldSetKey("Project", companyKey)
			' Loads the custom field set with entity key 0, giving empty custom fields for the new
			' project.
			project("CF") = cfm.loadCF(cfKey, 0, False, userKey, , False)

			data.Add("project", project)

			Return setResponse()
		End Function

		''' <summary>
		''' Loads an existing project for editing after checking that the caller can access that
		''' project key.
		''' </summary>
		Function loadEditModule(ByVal request As ASObject) As ASObject
			If Not InitRequest(request, True) Then Return response

			If Not checkAccess("tProject", parms("projectKey")) Then Return setResponseAccessDenied()

			Dim DETAIL_VIEW As String = "projectJobJacketPrintSummary,projectJobJacketPrintLarge,projectJobJacketPrintRalriLio"
			Dim isAdmin As Integer = 0
			Dim rightsList As String = "prjViewSetupAccounting,prjChangeAnyoneCharges,prjViewRevenueSource,prjEditTeam,prjEditLocked,prjDashCustomFields,prjReopen,prjEditProjectNumber,
                prjUnlockLocked,prjedittasks,prjrecalclaborrates,billingedittran,useCompanies,cm_editacctinfo,cm_viewclientlist,adminsetup_billing,prjViewBillingOptions"
			Dim settingsList As String = "Customizations,RestrictToGLCompany,DefaultGLCompanyKey,LayoutFromGLCompany,BCClientLink"
			settingsList &= ",UseClass,UseOffice,UseGLCompany,UseBillingTitles,SplitBilling,MultiCurrency,UseMedia,ShowProjectManager"
			settingsList &= ",RequireOffice,RequireGLCompany,ShowICTSetup,RequireProjectType,RequireDivisions,RequireProducts,RequireRequest,RequireClasses"
			settingsList &= ",ProjectNumStyle,RequireCampaignProjectClientMatch,TrackWIP,RequireClientProjectNumber,AllowTransferDate,EmployeePrimaryContact,OneProjectAllowedPerRequest,EnableInvoiceEstimateLayouts,AvalaraEnabled"

			Dim prefList As String = "tOffice,tGLCompany,tClass,tProjectType"
			' The heavy setup package (rights, settings, layouts) is only built when the client
			' has not already loaded it.
			If Not loaded("loaded") Then packageSetup(data, DETAIL_VIEW, rightsList, settingsList, "projectEdit|opportunitySettings|projectSpecSheets", prefList)
			Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0)
			' getData must put a project entry into data, because the iCal URL below is written
			' into data("project").
			getData(projectKey)

			Dim iCalFeedURL As String = getiCalFeedURL(projectKey)
			' URLs of 255 characters or more are not sent to the client.
			If iCalFeedURL.Length < 255 Then
				data("project")("iCalFeedURL") = iCalFeedURL
			End If

			If permissions.Admin Then isAdmin = 1
			data.Add("Administrator", isAdmin)

			d.RemoveParameters()
			d.AddParameter("@ProjectKey", projectKey)
			Dim selectedServices As DataTable = d.ExecuteDataTable("sptProjectServicesGet")
			data.Add("selectedServices", selectedServices)

			Return setResponse()
		End Function

		''' <summary>
		''' Passing clearToken as True makes the feed helper clear the current token before building
		''' the URL.
		''' </summary>
		Private Function getiCalFeedURL(projectKey As Long, Optional clearToken As Boolean = False) As String
			Return Sync.iCalFeed.getiCalFeedURL(userKey, companyKey, projectKey, "project", clearToken)
		End Function

		Public Function cleariCalFeedURL(request As ASObject) As ASObject
			If Not InitRequest(request, True) Then Return response
			data("iCalFeedURL") = getiCalFeedURL(u.OverrideBlank(parms("projectKey"), 0), True)
			Return setResponse()
		End Function

    ''' <summary>
    ''' Fetches the project's number and Slack channel, limited to the caller's company, and lets
    ''' ProjectSlack enrich it.
    ''' </summary>
    Public Function loadSlackInfo(request As ASObject) As ASObject
      If Not InitRequest(request, True) Then Return response

      Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0)
      If Not checkAccess("tProject", projectKey) Then Return setResponseAccessDenied()

      d.RemoveParameters()
      d.AddParameter("@ProjectKey", projectKey)
      d.AddParameter("@CompanyKey", companyKey)
      Dim tbl As DataTable = d.ExecuteDataTable(CommandType.Text, "select ProjectKey, ProjectNumber, SlackChannelID from tProject (nolock) where ProjectKey = @ProjectKey and CompanyKey = @CompanyKey")

      ' An unknown project or one from another company returns an ordinary empty response, not an
      ' error.
      If tbl Is Nothing OrElse tbl.Rows.Count = 0 Then Return setResponse()

      Dim project As ASObject = u.getASObjectFromDataRow(tbl.Rows(0))
      Dim warning As String = ""
      ' The local Boolean named data hides the inherited data member, which is why the next line
      ' writes through Me.data.
      Dim data As Boolean = ProjectSlack.loadInfo(project, projectKey, companyKey, userKey, timeZoneIndex, d, f, u, warning)
      If data Then me.data.Add("slack", project)

      If Not warning = "" Then appendWarning(warning)

      Return setResponse()

    End Function

		''' <summary>
		''' Returns only active project statuses, plus the billing status list with key 0 passed as
		''' the filter.
		''' </summary>
		Public Function loadStatusLists(request As ASObject) As ASObject
			If Not InitRequest(request, True) Then Return response


			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@ActiveOnly", 1)
			addTable(d.ExecuteDataTable("sptProjectStatusGetList"), "projectStatusList")


			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@ProjectBillingStatusKey", 0)
			addTable(d.ExecuteDataTable("sptProjectBillingStatusGetList"), "projectBillingStatusList")

			Return setResponse()

		End Function

		''' <summary>
		''' Refreshes the team and rate-sheet lists after the user picks a GL company.
		''' </summary>
		Function loadRestrictToGLCompanyData(ByVal request As ASObject) As ASObject
			If Not InitRequest(request, True) Then Return response


			' This local Functions instance hides the inherited f for the rest of the method.
			Dim f As New GALTEVIO.Framework.Functions
			Dim GLCompanyKey As Long = u.OverrideBlank(parms("GLCompanyKey"), 0)
			Dim sql As String = ""

			'qualify team dropdown
			If u.OverrideBlank(f.GetPreference(companyKey, "RestrictToGLCompany"), 0) = 1 Then
				sql = "SELECT t.* from tTeam t (nolock)"
				sql &= " INNER JOIN tGLCompanyAccess glca (nolock) on t.TeamKey = glca.EntityKey AND glca.Entity = 'tTeam' "
				sql &= " WHERE t.CompanyKey = " & companyKey
				sql &= " AND glca.GLCompanyKey = " & GLCompanyKey
			Else
				sql = "SELECT * from tTeam t (nolock)"
				sql &= " WHERE t.CompanyKey = " & companyKey
			End If
			sql &= " ORDER BY TeamName"
			d.RemoveParameters()
			addTable(d.ExecuteDataTable(CommandType.Text, sql), "team")

			'qualify timeratesheet dropdown
			If u.OverrideBlank(f.GetPreference(companyKey, "RestrictToGLCompany"), 0) = 1 Then
				' Rate sheets, unlike teams, are also limited to active rows in both branches.
				sql = "SELECT trs.* FROM tTimeRateSheet trs (nolock)"
				sql &= " INNER JOIN tGLCompanyAccess glca (nolock) on trs.TimeRateSheetKey = glca.EntityKey AND glca.Entity = 'tTimeRateSheet'"
				sql &= " WHERE trs.CompanyKey = " & companyKey
				sql &= " AND trs.Active = 1"
				sql &= " AND glca.GLCompanyKey = " & GLCompanyKey
			Else
				sql = "SELECT * FROM tTimeRateSheet trs (nolock)"
				sql &= " WHERE trs.CompanyKey = " & companyKey
				sql &= " AND trs.Active = 1"
			End If
			sql &= " ORDER BY RateSheetName"
			d.RemoveParameters()
			addTable(d.ExecuteDataTable(CommandType.Text, sql), "timeratesheet")


			'qualify itemratesheet dropdown
			If u.OverrideBlank(f.GetPreference(companyKey, "RestrictToGLCompany"), 0) = 1 Then
				sql = "SELECT irs.* FROM tItemRateSheet irs (nolock)"
				sql &= " INNER JOIN tGLCompanyAccess glca (nolock) on irs.ItemRateSheetKey = glca.EntityKey AND glca.Entity = 'tItemRateSheet' "
				sql &= " WHERE irs.CompanyKey = " & companyKey
				sql &= " AND irs.Active = 1"
				sql &= " AND glca.GLCompanyKey = " & GLCompanyKey
			Else
				sql = "SELECT * FROM tItemRateSheet irs (nolock) "
				sql &= " WHERE irs.CompanyKey = " & companyKey
				sql &= " AND irs.Active = 1"
			End If
			sql &= " ORDER BY RateSheetName"
			d.RemoveParameters()
			addTable(d.ExecuteDataTable(CommandType.Text, sql), "itemratesheet")

			'qualify titleratesheet dropdown
			If u.OverrideBlank(f.GetPreference(companyKey, "RestrictToGLCompany"), 0) = 1 Then
				sql = "SELECT trs.* FROM tTitleRateSheet trs (nolock)"
				sql &= " INNER JOIN tGLCompanyAccess glca (nolock) on trs.TitleRateSheetKey = glca.EntityKey AND glca.Entity = 'tTitleRateSheet' "
				sql &= " WHERE trs.CompanyKey = " & companyKey
				sql &= " AND trs.Active = 1"
				sql &= " AND glca.GLCompanyKey = " & GLCompanyKey
			Else
				sql = "SELECT * FROM tTitleRateSheet trs (nolock) "
				sql &= " WHERE trs.CompanyKey = " & companyKey
				sql &= " AND trs.Active = 1"
			End If
			sql &= " ORDER BY RateSheetName"
			d.RemoveParameters()
			addTable(d.ExecuteDataTable(CommandType.Text, sql), "titleratesheet")

			' Returns response directly after stamping the end time, instead of calling
			' setResponse.
			setEndTime()
			Return response

		End Function

		''' <summary>
		''' Returns the basic fields of a project being copied, with its custom field values.
		''' </summary>
		Function getCopyProjectDefaults(request As ASObject) As ASObject

			If Not InitRequest(request, True) Then Return response

			If Not checkAccess("tProject", u.OverrideBlank(parms("ProjectKey"), 0)) Then Return setResponseAccessDenied()

			Dim project As New ASObject

			Dim cfm As New GALTEVIO.Framework.CFManager()

			d.RemoveParameters()
			d.AddParameter("@ProjectKey", u.OverrideBlank(parms("ProjectKey"), 0))
			d.AddParameter("@GetLockCompany", 0)

			' The result replaces the empty project object; custom fields are only attached when
			' the procedure returned a row.
			project = d.ExecuteASObject("sptProjectGetBasic")
			If d.Populated Then
				Dim cfKey As Long = u.OverrideNull(project("CustomFieldKey"), 0)
				Dim fieldsetKey As Long = cfm.getFieldSetKey("Project", companyKey)
				' Loads the company's Project field set filled with the source project's custom
				' field record, so its values carry over.
				project("CF") = cfm.loadCF(fieldsetKey, cfKey, False, userKey)
			End If

			data.Add("project", project)

			Return response

		End Function

		''' <summary>
		''' Returns client details and the client's active divisions and products for the selected
		''' client key.
		''' </summary>
		Public Function getClientLists(request As ASObject) As ASObject
			If Not InitRequest(request, True) Then Return response

			Dim clientKey As String = u.OverrideBlank(parms("ClientKey"), "")
			' When no creator is passed, the current user is treated as the creator for manager
			' defaults.
			Dim createdByKey As Long = u.OverrideBlank(parms("CreatedByKey"), userKey)

			Dim project As ASObject
			Dim defaultAcctMgrFromProj As Integer = u.OverrideBlank(f.GetPreference(companyKey, "DefaultAccountManager"), 0)
			Dim showAcctMgr As Integer = u.OverrideBlank(f.GetPreference(companyKey, "ShowProjectManager"), 0)
			Dim defaultAcctMgr As Integer = u.OverrideBlank(f.GetPreference(companyKey, "DefaultProjectManager"), 0)
			Dim fromReport As Integer = u.OverrideBlank(parms("FromReport"), 0)

			' An empty key or "0" means no client is selected, and an empty response comes back.
			If clientKey = "" OrElse clientKey = "0" Then Return setResponse()

			If Not checkAccess("CLIENT", CLng(clientKey)) Then Return setResponseAccessDenied()

			' Client details are only loaded when the key holds a single value, with no comma.
			If InStr(clientKey, ",") = 0 Then

				d.RemoveParameters()
				d.AddParameter("@UserKey", userKey)
				d.AddParameter("@CompanyKey", clientKey)
				Dim ds As DataSet = d.ExecuteDataset("sptCompanyGetAllDetails")

				project = u.getASObjectFromDataRow(ds.Tables(0).Rows(0))

				' With DefaultAccountManager set to 1, the creator becomes the account manager;
				' ShowProjectManager and DefaultProjectManager must both be 1 to make the creator
				' the project manager too.
				If defaultAcctMgrFromProj = 1 Then
					Dim createdByTeamName As String = f.GetUserName(createdByKey)
					project("AccountManagerKey") = createdByKey
					project("AccountManagerName") = createdByTeamName

				End If

				If showAcctMgr = 1 And defaultAcctMgr = 1 Then
					Dim createdByTeamName As String = f.GetUserName(createdByKey)
					project("ProjectManagerKey") = createdByKey
					project("ProjectManagerName") = createdByTeamName
				End If

				data.Add("client", project)
			End If

			d.RemoveParameters()
			d.AddParameter("@ClientKey", clientKey)
			d.AddParameter("@ClientDivisionKey", DBNull.Value)
			Dim detailTable As DataTable = d.ExecuteDataTable("sptClientDivisionGetActiveList")
			Dim divisionList As Array
			' The report variant of the list passes -1 with a trailing True flag, while the form
			' variant passes 0 and False. When no rows come back, an empty array is sent instead.
			If d.Populated Then
				If fromReport = 1 Then
					divisionList = WJAPP.Framework.LookupUtils.packageLookupList(detailTable, "DivisionName", "ClientDivisionKey", , , , , True, -1, "All", "", "", True)
				Else
					divisionList = WJAPP.Framework.LookupUtils.packageLookupList(detailTable, "DivisionName", "ClientDivisionKey", , , , , False, 0, "All", , , False)
				End If
			Else
				divisionList = New ArrayList().ToArray()
			End If
			data.Add("division", divisionList)

			d.RemoveParameters()
			d.AddParameter("@ClientKey", clientKey)
			detailTable = d.ExecuteDataTable("sptClientProductGetActiveList")
			Dim productList As Array
			' Products follow the same report-or-form packaging as divisions, and fall back to an
			' empty array when no rows come back.
			If d.Populated Then
				If fromReport = 1 Then
					productList = WJAPP.Framework.LookupUtils.packageLookupList(detailTable, "ProductName", "ClientProductKey", , , , , True, -1, "All", "", "", True)
				Else
					productList = WJAPP.Framework.LookupUtils.packageLookupList(detailTable, "ProductName", "ClientProductKey", , , , , False, 0, "All", , , False)
				End If
			Else
				productList = New ArrayList().ToArray()
			End If
			data.Add("product", productList)

			Me.setEndTime()
			Return response
		End Function

	End Class
End Namespace
