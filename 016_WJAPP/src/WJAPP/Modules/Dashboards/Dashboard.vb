' Serves the dashboard screens as remote calls that each take a request object, pass it through
' initRequest, and answer with setResponse after filling data. loadDashboard and loadSettings
' build the initial screen: the setup package on first load, then the dashboard, tab and report
' tables, and then the project, assignment, campaign, deliverable and Slack channel details that
' the parameters ask for. Dashboard, tab and widget edits write through stored procedures and then
' reload the affected tables from sptWidgetDashLoad, so the client gets the server's view of the
' result. Ownership checks for deletes and tab edits go through canChangeDash. Each database call
' clears the parameter list before adding its own.
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Dashboards
Public Class Dashboard
	Inherits GALTEVIO.Framework.RemoteObjectHandler

	''' <summary>
	''' Shared by both report setting updates, which store the client's settings object as JSON
	''' text.
	''' </summary>
	Private jsonSer As New GALTEVIO.Framework.Converters.WJsonSerializer

	Public Function loadDashboard(ByVal request As ASObject) As ASObject
		' When initRequest fails, its prepared response is returned as is and nothing else runs.
		If Not initRequest(request) Then Return response

		'Initialize cache
		If Not loaded("loaded") Then
			'Initialize cache
			Dim moduleType As String = ""
			Dim rights As String = u.OverrideBlank(parms("Rights"), "all")
			Dim p As String = u.OverrideBlank(parms("Prefs"))
			Dim s As String = u.OverrideBlank(parms("Settings"))
			' The setup package is added only when the client has not flagged its cache as loaded,
			' which saves resending it on later calls.
			packageSetup(data, moduleType, rights, p, s)
		End If

		d.RemoveParameters()
		d.AddParameter("CompanyKey", companyKey)
		d.AddParameter("UserKey", userKey)
		d.AddParameter("@DashID", parms("DashID"))
		' sptWidgetDashLoad returns at least nine result sets in a fixed order, and they are
		' copied by position. If the procedure reorders its selects, the client keys below point
		' at the wrong tables. updateDash and updateTab depend on the same positions.
		Dim ds As DataSet = d.ExecuteDataset("sptWidgetDashLoad")
		addTable(ds.Tables(0), "widgetDefs")
		addTable(ds.Tables(1), "dashboards")
		addTable(ds.Tables(2), "tabs")
		addTable(ds.Tables(3), "reports")
		addTable(ds.Tables(4), "securityGroups")
		addTable(ds.Tables(5), "dashGroups")
		addTable(ds.Tables(6), "tabGroups")
		addTable(ds.Tables(7), "recentDashboards")
		addTable(ds.Tables(8), "favoriteDashboards")

		Dim entityKey As Integer = u.OverrideBlank(parms("EntityKey"), 0)
		Dim dashID As String = u.OverrideBlank(parms("DashID"))
		' The entity's default dashboard is looked up only for the "Project2" dashboard with a
		' positive entity key. Any other dashboard never gets entityDefaultDashKey in its
		' response.
		If entityKey > 0 AndAlso dashID = "Project2" Then
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@ProjectKey", entityKey)
			Dim o As ASObject = d.ExecuteASObject("sptProjectGetWidgetDash")
			If Not o Is Nothing Then
				' The key is added only when the procedure returns an object, so a missing project
				' leaves the key out.
				data.Add("entityDefaultDashKey", u.OverrideBlank(o("widgetDashKey"), 0))
			End If
		End If

		Return setResponse()
	End Function

	Public Function setEntityDefaultDash(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response
		Dim projectKey As Integer = u.OverrideBlank(parms("EntityKey"), 0)
		' The project access check runs before the right check. Both must pass before anything is
		' written.
		If Not checkAccess("tProject", projectKey) Then Return setResponseAccessDenied()
		If Not hasRight("prjInfo") Then Return setResponseAccessDenied()

		Dim widgetDashKey As Integer = u.OverrideBlank(parms("WidgetDashKey"), 0)
		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@ProjectKey", projectKey)
		d.AddParameter("@UserKey", userKey)
		' A key of 0 or less is sent as NULL, which is how the client clears a project's default
		' dashboard.
		If widgetDashKey > 0 Then
			d.AddParameter("@WidgetDashKey", widgetDashKey)
		Else
			d.AddParameter("@WidgetDashKey", DBNull.Value)
		End If
		d.ExecNonQuery("sptProjectUpdateWidgetDash")
		' Negative return codes become user-facing errors and skip the data update. Any other
		' value is treated as success.
		Select Case d.ReturnValue
			Case -101 : appendError("|0|That project could not be found.|") : Return setResponse()
			Case -102 : appendError("|0|A personal dashboard cannot be the default for a project - other people on the team would not be able to see it.|") : Return setResponse()
			Case -103 : appendError("|0|You do not have access to that dashboard.|") : Return setResponse()
		End Select

		' The key sent is echoed back, so a cleared default returns 0.
		data.Add("entityDefaultDashKey", widgetDashKey)
		Return setResponse()
	End Function

	Private Function defaultDashPrefs(ByVal dashID As String) As String
		' Returns a comma-separated list of preference names for each known dashboard ID.
		' "Project2" and "ProjectTemplate" share one list, and any other ID gets an empty string.
		Select Case dashID
			Case "Project2", "ProjectTemplate"
				Return "Customizations,UseToDo,UseStatusOnToDo,UseStatusOnDeliverables,UseMedia,MultiCurrency,CurrencyID,ShowProjectManager,RequireApprovalForSpecChanges,DefaultDeliverableSortBy,UseBillingTitles,UseTimeOnDeliverables,NotifyOnTaskChange,BlankOwnerOnTaskChange,UseDraftsWithConversations,UseTasks,UseToDoOnDeliverables,RequireTaskOnTodo,UseClass,RequireClasses,RequireTasks,FirstMonth,TrackOvertime,AllowTransferDate,TrackWIP,UndoWOAfterWIP,ShowServicesOnGrid,ReqServiceOnTime,EnableInvoiceEstimateLayouts,RequireWriteOffReason"
			Case "Assignments"
				Return "Customizations,UseToDo,UseTypeOnToDo,UseStatusOnToDo,UseStatusOnDeliverables,UseMedia,MultiCurrency,CurrencyID,ShowProjectManager,RequireApprovalForSpecChanges,DefaultDeliverableSortBy,UseBillingTitles,UseTimeOnDeliverables,NotifyOnTaskChange,BlankOwnerOnTaskChange,UseDraftsWithConversations,ShowInactiveInCriteria,UseToDoOnDeliverables,RequireTaskOnTodo"
			Case "Campaign"
				Return "Customizations,RequireCampaignProjectClientMatch,RequireGLCompany,RequireProjectType,RequireDivisions,RequireProducts,UseGLCompany,MultiCurrency,CurrencyID,RestrictToGLCompany,ProjectNumStyle,ShowProjectManager,UseStatusOnDeliverables,UseTimeOnDeliverables,NotifyOnTaskChange,BlankOwnerOnTaskChange,RequireApprovalForSpecChanges,AutoRevisionSpecs,DefaultAutoIDTask,LayoutFromGLCompany"
			Case "Deliverables"
				Return "Customizations,RequireGLCompany,RequireProjectType,UseGLCompany,MultiCurrency,CurrencyID,RestrictToGLCompany,ProjectNumStyle,ShowProjectManager"
			Case "Today"
				Return "UseMedia,UseGLCompany,MultiCurrency,FirstMonth,UseContactFolders,ShowICTSetup,RestrictToGLCompany,UseCompanyFolders,ShowProjectManager,UseOppFolders,UseLeadFolders,LoadNext50Conversations,UseDraftsWithConversations"
			Case Else
				Return ""
		End Select
	End Function

	Public Function loadSettings(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response

		'Initialize cache
		If Not loaded("loaded") Then
			'Initialize cache
			Dim moduleType As String = u.OverrideBlank(parms("Session"))
			Dim rights As String = "all"
			Dim p As String = u.OverrideBlank(parms("Prefs"))
			' The dashboard's default preference list is used only when the client sends no Prefs.
			' For example, DashID "Deliverables" with empty Prefs requests the nine names listed
			' for it.
			If p.Length = 0 Then
				p = defaultDashPrefs(u.OverrideBlank(parms("DashID")))
			End If
			Dim s As String = u.OverrideBlank(parms("Settings"))
			packageSetup(data, moduleType, rights, p, s)
		End If

		Dim projectKey As Integer = u.OverrideBlank(parms("ProjectKey"), 0)

		Dim taskUserKey As Integer = u.OverrideBlank(parms("TaskUserKey"), 0)
		' An assignment (task user) key fixes the project. If the client also sent a project key,
		' the two must agree. For example, ProjectKey 0 takes the row's project, while ProjectKey
		' 12 against a row for project 15 is denied.
		If taskUserKey > 0 Then
			If Not checkAccess("tTaskUser", taskUserKey) Then Return setResponseAccessDenied()

			d.RemoveParameters()
			d.AddParameter("@TaskUserKey", taskUserKey)
			d.AddParameter("@Type", 1)
			Dim dt As DataTable = d.ExecuteDataTable("sptTaskUserGetDetail")
			' A missing detail row is answered as access denied, not as an empty result.
			If dt.Rows.Count = 0 Then Return setResponseAccessDenied()

			Dim dr As DataRow = dt.Rows(0)

			'Load project object based on row projectKey if one was not in parms
			Dim popT As Integer = u.OverrideBlank(dr("ProjectKey"), 0)
			If projectKey = 0 Then
				projectKey = popT
			ElseIf projectKey <> popT Then
				Return setResponseAccessDenied()
			End If

			data("assignment") = u.getASObjectFromDataRow(dr)
			' Each opened assignment is recorded in the user's app history under Assignments.
			f.logAppHistory(companyKey, userKey, "Assignments", "dashboards.assignment.dash", taskUserKey, u.OverrideBlank(dr("ProjectNumber")), u.OverrideBlank(dr("DetailTaskName")), "i-completed")
		End If

		'Load project object based on projectKey if one is passed in
		If projectKey > 0 Then
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@UserKey", userKey)
			d.AddParameter("@ProjectKey", projectKey)
			' Runs for a project key passed in directly or one taken from the assignment above.
			data("project") = d.ExecuteASObject("sptProjectGet2")

			' These three note timestamps are converted to the user's time zone before they are
			' sent.
			u.ASObjectToLocalTime(data("project"), "StatusNotesUpdated", timeZoneIndex)
			u.ASObjectToLocalTime(data("project"), "DetailedNotesUpdated", timeZoneIndex)
			u.ASObjectToLocalTime(data("project"), "ClientNotesUpdated", timeZoneIndex)

			' Project history is logged only when the request did not come through an assignment,
			' so opening an assignment writes just its own history entry. The ContainsKey check
			' skips logging when the procedure returned no usable project.
			If taskUserKey = 0 AndAlso data("project") IsNot Nothing AndAlso data("project").ContainsKey("ProjectNumber") Then f.logAppHistory(companyKey, userKey, "Projects", "projects.dashboard.dash", projectKey, u.OverrideBlank(data("project")("ProjectNumber")) & " - " & u.OverrideBlank(data("project")("ProjectName")), "", "i-projects")
		End If

		Dim campaignKey As Integer = u.OverrideBlank(parms("CampaignKey"), 0)
		If campaignKey > 0 Then
			' Campaign access also requires the prjViewCampaign right, which is passed to
			' checkAccess.
			If Not checkAccess("tCampaign", campaignKey, "prjViewCampaign") Then Return setResponseAccessDenied()

			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@CampaignKey", campaignKey)
			Dim ds As DataSet = d.ExecuteDataset("sptCampaignGet2")
			' As with assignments, an empty campaign result is reported as access denied.
			If ds.Tables(0).Rows.Count = 0 Then Return setResponseAccessDenied()

			Dim dr As DataRow = ds.Tables(0).Rows(0)
			data("campaign") = u.getASObjectFromDataRow(dr)
			f.logAppHistory(companyKey, userKey, "Campaigns", "dashboards.campaign.dash", campaignKey, u.OverrideBlank(dr("CampaignFullName")), "", "i-campaigns")
		End If

		Dim reviewDeliverableKey As Integer = u.OverrideBlank(parms("ReviewDeliverableKey"), 0)
		If reviewDeliverableKey > 0 Then
			If Not checkAccess("tReviewDeliverable", reviewDeliverableKey) Then Return setResponseAccessDenied()

			d.RemoveParameters()
			d.AddParameter("@ReviewDeliverableKey", reviewDeliverableKey)
			Dim ds As DataSet = d.ExecuteDataset("sptReviewDeliverableGet")
			' An empty deliverable result is also reported as access denied.
			If ds.Tables(0).Rows.Count = 0 Then Return setResponseAccessDenied()

			Dim dr As DataRow = ds.Tables(0).Rows(0)
			data("deliverable") = u.getASObjectFromDataRow(dr)
			f.logAppHistory(companyKey, userKey, "Deliverables", "projects.deliverables.dash2", reviewDeliverableKey, u.OverrideBlank(dr("DeliverableName")), "", "i-deliverables")
		End If

		Dim drC As DataRow = Nothing
		' Slack details are gathered only when a project was loaded, because every step below
		' reads and writes fields of data("project").
		If projectKey > 0 AndAlso data("project") IsNot Nothing Then drC = f.GetCompanyRow(companyKey)
		If Not drC Is Nothing Then
			' Both stored tokens must be non-blank, and the user must have a Slack member ID,
			' before any Slack call is made.
			If u.OverrideBlank(drC("SlackBotUserOAuthToken")) <> "" And u.OverrideBlank(drC("SlackBotUserRefreshToken")) <> "" Then
				Dim drUsr As ASObject = u.getASObjectFromDataRow(f.GetUserRow(userKey))
				Dim userSlackMemberID As String = u.OverrideBlank(drUsr("SlackMemberID"))
				Dim SlackChannelID As String = String.Empty
				If userSlackMemberID <> "" Then
					'Get the default users channel id
					Dim sc As New GALTEVIO.Framework.SlackConnect(companyKey, timeZoneIndex)
					Dim resp As GALTEVIO.Framework.SlackResponse
					Dim respUsr As GALTEVIO.Framework.SlackResponse
					Dim respConv As GALTEVIO.Framework.SlackResponse
					Dim opj As String = String.Empty
					' The token is tested first. A failure adds Slack's error code as a warning
					' and leaves the project without Slack fields.
					resp = sc.slackTestAuthToken(timeZoneIndex)
					If resp.hasError = False Then
						respUsr = sc.getSlackUserByUserID(userSlackMemberID)
						If respUsr.hasError = False Then
							Dim inChan As Short = 0
							Dim Members As Array = New Object() {}
							' The project's stored channel ID is tried first. If Slack returns
							' that channel, its current name replaces the project number as the
							' name given to safeSlackChannelName.
							SlackChannelID = u.OverrideBlank(data("project")("SlackChannelID"), "")
							opj = data("project")("ProjectNumber")
							If SlackChannelID.Length > 0 Then
								respConv = sc.getSlackConversationByChannelID(SlackChannelID)
								If respConv.hasError = False Then
									If Not respConv.channel Is Nothing Then
										opj = respConv.channel("name")
									End If
								End If
							End If
							' With no stored ID, the channel is looked up by project number. A
							' found ID is saved on the project so later loads can take the direct
							' path.
							If SlackChannelID.Length = 0 Then
								'we failed to get a proper channel id for the channel name so we will try to look it up based on the channel name
								resp = sc.getSlackChannelIDFromChannelName(data("project")("ProjectNumber"))
								SlackChannelID = u.OverrideBlank(resp.current_id, "")
								If SlackChannelID.Length > 0 Then
									'Update project with slack channel id
									d.RemoveParameters()
									d.AddParameter("@ProjectKey", projectKey)
									d.AddParameter("@SlackChannelID", SlackChannelID)
									d.ExecNonQuery("sptProjectUpdateSlackChannelID")
								End If
							End If
							If SlackChannelID.Length > 0 Then
								' The user counts as in the channel only when their member ID
								' matches one of the channel's members. The flag stays 0 when
								' there is no channel ID or no member list.
								resp = sc.getSlackUsersByChannel(data("project")("ProjectNumber"), SlackChannelID)
								Members = resp.resp("members")
								If Not Members Is Nothing Then
									For i As Integer = 0 To Members.Length - 1
										If Members(i) = userSlackMemberID Then
											inChan = 1
											Exit For
										End If
									Next
								End If
							End If
							' These four fields are written even when no channel was found, so the
							' client receives an empty channel ID and a 0 membership flag.
							data("project")("SlackSafeChannelName") = sc.safeSlackChannelName(opj)
							data("project")("SlackMemberID") = userSlackMemberID
							data("project")("SlackChannelID") = SlackChannelID
							data("project")("SlackUserInChannel") = inChan
						Else
							appendWarning("We were not able to find your Slack Member ID.  Please verify your Slack Member ID is correct in your profile.")
						End If
					Else
						appendWarning("Slack returned an error code: " & resp.resp("error"))
					End If
				End If
			End If
		End If

		Return setResponse()
	End Function

	Public Function updateDash(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response

		Dim dash As ASObject = parms("dash")

		' A positive DuplicateKey means the request copies an existing dashboard. Copying needs
		' the company dashboards right, and the source must appear in the dashboards the user can
		' load for the same DashID.
		Dim dashKey As Integer = u.OverrideBlank(dash("DuplicateKey"), 0)

		If dashKey > 0 Then

			If Not hasRight("adminCompanyDashboards") Then Return setResponseAccessDenied()

			'Verify user has edit access to dash
			d.RemoveParameters()
			d.AddParameter("CompanyKey", companyKey)
			d.AddParameter("UserKey", userKey)
			d.AddParameter("@DashID", dash("DashID"))
			Dim ds As DataSet = d.ExecuteDataset("sptWidgetDashLoad")
			Dim foundDash As Boolean = False
			' Table 1 of sptWidgetDashLoad is the dashboards list, as mapped in loadDashboard.
			For Each dr As DataRow In ds.Tables(1).Rows
				If u.OverrideNull(dr("WidgetDashKey"), 0) = dashKey Then
					foundDash = True
					Exit For
				End If
			Next

			If foundDash = False Then
				appendError("|0|You do not have access to that dashboard.|")
				Return setResponse()
			End If

		End If

		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@UserKey", userKey)
		d.AddParameter("@WidgetDashKey", u.OverrideBlank(dash("WidgetDashKey"), 0))
		d.AddParameter("@DashID", dash("DashID"))
		d.AddParameter("@Label", dash("Label"))
		d.AddParameter("@Private", u.OverrideBlank(dash("Private"), 0))
		d.AddParameter("@DuplicateDashKey", dashKey)
		d.AddParameter("@CopyFrom", u.OverrideBlank(dash("CopyFrom"), 0))
		' The procedure's return value is taken as the saved dashboard's key, and the group rows
		' below are attached to it.
		d.ExecNonQuery("sptWidgetDashUpdate")
		Dim dashKeyU As Integer = d.ReturnValue

		'Update security groups
		For Each g As ASObject In parms("groups")
			' Security groups are attached only for selected groups on a non-private dashboard. A
			' private dashboard gets no group rows even when groups are selected.
			If g("Selected") = 1 And dash("Private") = 0 Then
				d.RemoveParameters()
				d.AddParameter("CompanyKey", companyKey)
				d.AddParameter("Entity", "tWidgetDash")
				d.AddParameter("@EntityKey", dashKeyU)
				d.AddParameter("@SecurityGroupKey", g("SecurityGroupKey"))
				d.ExecNonQuery("sptSecurityAccessInsert")
			End If
		Next

		'Load data
		d.RemoveParameters()
		d.AddParameter("CompanyKey", companyKey)
		d.AddParameter("UserKey", userKey)
		d.AddParameter("@DashID", dash("DashID"))
		Dim dsLoad As DataSet = d.ExecuteDataset("sptWidgetDashLoad")
		' The reload skips widgetDefs (table 0) and securityGroups (table 4), which the client
		' keeps from loadDashboard.
		addTable(dsLoad.Tables(1), "dashboards")
		addTable(dsLoad.Tables(2), "tabs")
		addTable(dsLoad.Tables(3), "reports")
		addTable(dsLoad.Tables(5), "dashGroups")
		addTable(dsLoad.Tables(6), "tabGroups")
		addTable(dsLoad.Tables(7), "recentDashboards")
		addTable(dsLoad.Tables(8), "favoriteDashboards")

		data.Add("newDashKey", dashKeyU)

		Return setResponse()
	End Function

	Public Function deleteDash(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response
		' The same key is read twice: once for the ownership check and once for the delete, so
		' both act on one value.
		If Not canChangeDash(u.OverrideBlank(parms("dashKey"), 0)) Then Return setResponseAccessDenied()

		d.RemoveParameters()
		d.AddParameter("@WidgetDashKey", u.OverrideBlank(parms("dashKey"), 0))
		d.ExecNonQuery("sptWidgetDashDelete")

		Return setResponse()
	End Function

	'A dashboard (or the tab's dashboard) must be the company's: the user's own, or a company dashboard (UserKey 0) for a user with the company dashboards right
	Private Function canChangeDash(ByVal key As Long, Optional ByVal isTab As Boolean = False) As Boolean
		' The parameter list is cleared again after the query so the caller's next procedure
		' starts with an empty list.
		d.RemoveParameters()
		d.AddParameter("@Key", key)
		d.AddParameter("@CompanyKey", companyKey)
		Dim sql As String = "SELECT wd.UserKey FROM tWidgetDash wd (nolock) WHERE wd.WidgetDashKey = @Key AND wd.CompanyKey = @CompanyKey"
		If isTab Then sql = "SELECT wd.UserKey FROM tWidgetTab wt (nolock) INNER JOIN tWidgetDash wd (nolock) ON wd.WidgetDashKey = wt.WidgetDashKey WHERE wt.WidgetTabKey = @Key AND wd.CompanyKey = @CompanyKey"
		Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, sql)
		d.RemoveParameters()
		' No row means the key does not exist within this company, which counts as no permission.
		If dr Is Nothing Then Return False
		Dim ownerKey As Long = u.OverrideNull(dr("UserKey"), 0)
		' For example, owner 0 with the company dashboards right gives True, and owner 0 without
		' it gives False. Any other owner must equal the current user.
		Return ownerKey = userKey OrElse (ownerKey = 0 AndAlso hasRight("adminCompanyDashboards"))
	End Function

	Public Function saveDashboardLayout(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response

		Dim ra As New ArrayList

		Dim reports() As Object = parms("reports")
		' Every report in the list has its position and size saved. Reports with no key are first
		' created as widgets, so their new key is the one positioned.
		For Each r As ASObject In reports
			Dim reportsKey As Long = u.OverrideBlank(r("ReportKey"), 0)

			If reportsKey = 0 Then ' We need to add as widget
				reportsKey = createReportInternal(r)
				Dim n As New ASObject
				n("ReportKey") = reportsKey
				n("WidgetID") = r("DisplayType")
				' Each new report adds a pair of its new key and the DisplayType it was sent with,
				' letting the client match created widgets to the ones it placed.
				ra.Add(n)
			End If

			d.RemoveParameters()
			d.AddParameter("@ReportKey", reportsKey)
			d.AddParameter("@XPos", r("XPos"))
			d.AddParameter("@YPos", r("YPos"))
			d.AddParameter("@Height", r("Height"))
			d.AddParameter("@Width", r("Width"))
			d.ExecNonQuery("sptReportUpdatePosition")
		Next
		' The list goes on response rather than data and is empty when no report was new.
		response("returnList") = ra.ToArray()

		Return setResponse()
	End Function

	Private Function createReportInternal(ByVal item As ASObject) As Long
		'Convert isGraph to a report 'type'
		Dim isGraph As Boolean = u.OverrideBlank(item("isGraph"), False)

		' Type 3 is used for graphs and type 5 for a DisplayType of "Report". Everything else is
		' type 4. isGraph wins, so a graph with DisplayType "Report" still gets 3.
		Dim t As Integer = 4
		If isGraph Then
			t = 3
		ElseIf u.OverrideBlank(item("DisplayType")) = "Report" Then
			t = 5
		End If

		' Apart from name, view, first heading, display type and tab, every field is filled with a
		' fixed starting value.
		d.RemoveParameters()
		d.AddParameter("@ReportKey", 0)
		d.AddParameter("@Name", u.DBValue(u.OverrideBlank(item("Name"))))
		d.AddParameter("@ReportType", t)
		d.AddParameter("@FieldDefinition", "")
		d.AddParameter("@Private", 0)
		d.AddParameter("@UserKey", userKey)
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@ViewKey", u.DBValue(u.OverrideBlank(item("ViewKey"))))
		d.AddParameter("@ReportHeading1", u.DBValue(u.OverrideBlank(item("ReportHeading1"))))
		d.AddParameter("@ReportHeading1Align", 1)
		d.AddParameter("@ReportHeading2", DBNull.Value)
		d.AddParameter("@ReportHeading2Align", 1)
		d.AddParameter("@Orientation", 0)
		d.AddParameter("@ReportID", DBNull.Value)
		d.AddParameter("@GroupByDefinition", "")
		d.AddParameter("@ConditionDefinition", "")
		d.AddParameter("@LockedColumns", 0)
		d.AddParameter("@DefaultReportKey", 0)
		d.AddParameter("@AutoExpandGroups", 1)
		d.AddParameter("@ReportFilter", DBNull.Value)
		d.AddParameter("@GroupBy", 0)
		d.AddParameter("@ShowConditions", 0)
		d.AddParameter("@ReportGroupKey", 0)
		d.AddParameter("@AutoRun", 0)
		d.AddParameter("@Description", DBNull.Value)
		d.AddParameter("@UpdateByKey", userKey)
		' A missing DisplayType is stored as "Bar".
		d.AddParameter("@DisplayType", u.DBValue(u.OverrideBlank(item("DisplayType"), "Bar")))
		d.AddParameter("@TabName", DBNull.Value)
		d.AddParameter("@DataTargetUpper", 0.0)
		d.AddParameter("@DataTargetLower", 0.0)
		d.AddParameter("@MaxItemCount", 12)
		d.AddParameter("@XAxisLabel", DBNull.Value)
		d.AddParameter("@YAxisLabel", DBNull.Value)
		d.AddParameter("@SecurityGroupKey", DBNull.Value)
		d.AddParameter("@WidgetEntityKey", DBNull.Value)
		d.AddParameter("@WidgetTabKey", u.DBValue(u.OverrideBlank(item("WidgetTabKey"), 0)))
		d.ExecNonQuery("sptReportListingUpdateP")
		' The procedure's return value is taken as the new report's key and used by
		' saveDashboardLayout for positioning.
		Return d.ReturnValue
	End Function


	Public Function updateTab(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response

		Dim tab As ASObject = parms("tab")
		' Existing tabs are checked through their dashboard's ownership, and a target dashboard
		' key is checked directly. Either check failing denies the whole update.
		If u.OverrideBlank(tab("WidgetTabKey"), 0) > 0 AndAlso Not canChangeDash(tab("WidgetTabKey"), True) Then Return setResponseAccessDenied()
		If u.OverrideBlank(tab("WidgetDashKey"), 0) > 0 AndAlso Not canChangeDash(tab("WidgetDashKey")) Then Return setResponseAccessDenied()

		d.AddParameter("@WidgetTabKey", u.OverrideBlank(tab("WidgetTabKey"), 0))
		d.AddParameter("@WidgetDashKey", u.OverrideBlank(tab("WidgetDashKey"), 0))
		d.AddParameter("@Label", tab("Label"))
		d.ExecNonQuery("sptWidgetTabUpdate")
		' The procedure's return value is taken as the tab key for both new and existing tabs.
		Dim tabKey As Integer = d.ReturnValue

		' When Inherit is 0, the tab gets its own rows for the selected groups. Otherwise no group
		' rows are written here.
		If u.OverrideBlank(tab("Inherit"), 0) = 0 Then
			'Update security groups
			For Each g As ASObject In parms("groups")
				If g("Selected") = 1 Then
					d.RemoveParameters()
					d.AddParameter("CompanyKey", companyKey)
					d.AddParameter("Entity", "tWidgetTab")
					d.AddParameter("@EntityKey", tabKey)
					d.AddParameter("@SecurityGroupKey", g("SecurityGroupKey"))
					d.ExecNonQuery("sptSecurityAccessInsert")
				End If
			Next
		End If

		'Load data
		d.RemoveParameters()
		d.AddParameter("CompanyKey", companyKey)
		d.AddParameter("UserKey", userKey)
		d.AddParameter("@DashID", parms("DashID"))
		Dim ds As DataSet = d.ExecuteDataset("sptWidgetDashLoad")
		' Only the tabs (table 2) and tab groups (table 6) are reloaded, since nothing else
		' changes when a tab is saved.
		addTable(ds.Tables(2), "tabs")
		addTable(ds.Tables(6), "tabGroups")
		data.Add("newTabKey", tabKey)

		Return setResponse()
	End Function

	Public Function deleteTab(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response
		' A true second argument checks ownership through the tab's dashboard, not a dashboard
		' key.
		If Not canChangeDash(u.OverrideBlank(parms("tabKey"), 0), True) Then Return setResponseAccessDenied()

		d.RemoveParameters()
		d.AddParameter("@WidgetTabKey", u.OverrideBlank(parms("tabKey"), 0))
		d.ExecNonQuery("sptWidgetTabDelete")

		Return setResponse()
	End Function

	Public Function moveTab(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response

		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@UserKey", userKey)
		d.AddParameter("@WidgetTabKey", u.OverrideBlank(parms("tabKey"), 0))
		d.AddParameter("@TargetWidgetTabKey", u.OverrideBlank(parms("targetTabKey"), 0))
		Dim ds As DataSet = d.ExecuteDataset("sptWidgetTabMove")

		'Only if records are returned (taking care of possible old app calls)
		If ds.Tables.Count > 0 Then addTable(ds.Tables(0), "tabOrder")

		Return setResponse()
	End Function

	Public Function updateReportDefaultSetting(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response
		' Dates are written as year-month-day, a literal T, then hours, minutes and seconds, with
		' no fractions or offset.
		Dim json As String = jsonSer.SerializeASObject(parms("settings"), "yyyy'-'MM'-'dd'T'HH':'mm':'ss")

		d.RemoveParameters()
		d.AddParameter("@ReportKey", u.OverrideBlank(parms("ReportKey"), 0))
		d.AddParameter("@GlobalOptions", json)
		d.ExecNonQuery("sptReportDefaultSettingUpdate")

		Return setResponse()
	End Function

	Public Function updateReportUserSetting(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response
		' The same serialization applies here, but the JSON is stored per user instead of as the
		' report's global options.
		Dim json As String = jsonSer.SerializeASObject(parms("settings"), "yyyy'-'MM'-'dd'T'HH':'mm':'ss")

		d.RemoveParameters()
		d.AddParameter("@ReportKey", u.OverrideBlank(parms("ReportKey"), 0))
		d.AddParameter("@UserKey", userKey)
		d.AddParameter("@Settings", json)
		d.ExecNonQuery("sptReportUserSettingUpdate")

		Return setResponse()
	End Function

	Public Function clearUserSettings(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response

		d.RemoveParameters()
		d.AddParameter("@ReportKey", u.OverrideBlank(parms("ReportKey"), 0))
		' Only the report key is passed to the clearing procedure.
		d.ExecNonQuery("sptReportUserSettingClear")

		Return setResponse()
	End Function

End Class
End Namespace
