' Serves lookup and load requests for project setup screens: client divisions and products,
' project request custom fields, campaigns, the full project record with billing tables, and the
' project team with optional Slack channel membership. Each public function calls initRequest
' first and returns early on failure. It then reads values from parms, runs queries through the
' shared data object d, and adds results to the shared data collection before returning the
' response. Because d keeps its parameters between calls, each query step first clears them and
' then adds its own. The public getData and loadSplitBilling both fill the project payload through
' the private getData(projectKey).
#Region " Imports "

Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Functions
Imports WJAPP.Framework

Imports com.TheSilentGroup.Fluorine


#End Region

Namespace WJAPP.Modules.Projects
''' <summary>
''' Generic Project Setup Class.
''' </summary>

Partial Public Class Setup
    Inherits RemoteObjectHandler
    Implements IValidation


#Region " Fetch Functions Used by All Project Types "

	''' <summary>
	''' Builds the query text directly: always limited to the current company, with optional
	''' active-only and client filters. A blank or zero clientKey lists divisions for every client
	''' of the company.
	''' </summary>
	Public Function getClientDivisionList(request As ASObject) As ASObject

		If Not initRequest(request) Then Return response

		Dim clientKey As Long = u.OverrideBlank(parms("clientKey"), 0, "")
		Dim activeOnly As Boolean = u.OverrideBlank(parms("activeOnly"), False, "")

		Dim sSQL As String = "SELECT ClientDivisionKey, DivisionName "
		sSQL &= "FROM tClientDivision (nolock) "
		sSQL &= "WHERE CompanyKey = " & companyKey
		If activeOnly Then sSQL &= " AND Active = 1"
		If clientKey > 0 Then sSQL &= " AND ClientKey = " & clientKey
		sSQL &= " ORDER BY DivisionName"

		' Clears parameters left on the shared d by earlier calls, because this text query binds
		' none.
		d.RemoveParameters()

		Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, sSQL)

		Dim list As Array = LookupUtils.packageLookupList(dt, "DivisionName", "ClientDivisionKey", , , , False, , , "All", , , False, , "Is Blank")

		data.Add("division", list)

		setEndTime()

		Return response

	End Function

	''' <summary>
	''' Always passes both keys, even when a blank parameter has turned into 0.
	''' </summary>
	Public Function getClientProductList(request As ASObject) As ASObject

		If Not initRequest(request) Then Return response

		Dim clientKey As Long = u.OverrideBlank(parms("ClientKey"), 0, "")
		Dim clientDivisionKey As Long = u.OverrideBlank(parms("ClientDivisionKey"), 0, "")

		d.RemoveParameters()
		d.AddParameter("@ClientKey", clientKey)
		d.AddParameter("@ClientDivisionKey", clientDivisionKey)

		dt = d.ExecuteDataTable("sptClientProductGetDivisonList")

		Dim list As Array = LookupUtils.packageLookupList(dt, "ProductName", "ClientProductKey", , , , True, , , "All", , , False, , "Is Blank")

		data.Add("product", list)

		setEndTime()

		Return response

	End Function

	''' <summary>
	''' A requestKey of 0 or blank returns an empty projectRequest object. The local d here is a new
	''' ASObject and hides the data-access field of the same name within this method.
	''' </summary>
	Public Function getRequestCFInfo(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response

		Dim requestKey As Long = u.OverrideBlank(parms("RequestKey"), 0, "")

		Dim cfk As Long

		Dim d As New ASObject
		Dim c As New CFManager

		If requestKey > 0 Then
			d = u.getASObjectFromDataRow(f.GetProjectRequestRow(requestKey), False)

			cfk = u.OverrideNull(d("CustomFieldKey"), 0)


			' Custom fields load only when the request row has a key; a null key becomes 0 and is
			' skipped.
			If cfk > 0 Then
				d("CF") = c.loadCF(0, cfk, , userKey)
			End If
		End If

		data.Add("projectRequest", d)
		Return setResponse()

	End Function

	''' <summary>
	''' Setup data is packaged only when the client has not already flagged it as loaded. The right
	''' check comes before any data is read.
	''' </summary>
	Public Function loadSplitBilling(request As ASObject) As ASObject

		If Not initRequest(request) Then Return response

		If Not hasRight("billingeditinvoice") Then Return setResponseAccessDenied()

		If Not loaded("loaded") Then packageSetup(data, , "billingeditinvoice")

		Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0, "")

		If Not checkAccess("tProject", projectKey) Then Return setResponseAccessDenied()

		getData(projectKey)

		Return setResponse()

	End Function

	''' <summary>
	''' API callers (_forAPI) skip the prjViewSetupAccounting right check, but the record access
	''' check applies to everyone.
	''' </summary>
	Public Function getData(request As ASObject) As ASObject
		If Not initRequest(request, True) Then Return response

		Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0, "")

		If Not checkAccess("tProject", projectKey) Then Return setResponseAccessDenied()

		If Not hasRight("prjViewSetupAccounting", True) And Not _forAPI Then Return setResponseAccessDenied()

		getData(projectKey)

		Return setResponse()
	End Function
	Private Sub getData(projectKey As Long)
		Dim project As New ASObject

		' A blank preference becomes 0, and any nonzero value counts as enabled in the checks
		' below.
		Dim avalaraActive As Long = u.OverrideBlank(f.GetPreference(companyKey, "AvalaraEnabled"), 0, "")

		d.RemoveParameters()
		d.AddParameter("@ProjectKey", projectKey)

		If Not _forAPI Then
			dt = d.ExecuteDataTable("spProjectLoadProject")

			' Converts the stored timestamps into the user's time zone before they are sent.
			u.TableToLocalTime(dt, "StatusNotesUpdated", timeZoneIndex)
			u.TableToLocalTime(dt, "DetailedNotesUpdated", timeZoneIndex)
			u.TableToLocalTime(dt, "ClientNotesUpdated", timeZoneIndex)
			u.TableToLocalTime(dt, "ProjectCloseDate", timeZoneIndex)

			Dim fsk As Long
			Dim c As New CFManager

			fsk = c.getFieldSetKey("Project", companyKey)

			' Expects the procedure to return at least one row; with an empty result, Rows(0)
			' raises an exception.
			project = u.getASObjectFromDataRow(dt.Rows(0), False)
			' When the project does not override scheduling, the company preference columns are
			' copied over the project's own values.
			If u.OverrideBlank(project("OverrideScheduleOptions"), 0, "") = 0 Then
				project("AutoScheduleProjects") = u.OverrideBlank(project("PrefAutoScheduleProjects"), 0, "")
				project("AutoScheduleTaskEndDate") = u.OverrideBlank(project("PrefAutoScheduleTaskEndDate"), 0, "")
				project("ActualDateUpdatesPlan") = u.OverrideBlank(project("PrefActualDateUpdatesPlan"), 0, "")
				project("ActualDateUpdatesPlan") = u.OverrideBlank(project("PrefActualDateUpdatesPlan"), 0, "")
				project("WeekendBucket") = u.OverrideBlank(project("PrefWeekendBucket"), 0, "")
			End If
			project("CF") = c.loadCF(fsk, u.OverrideNull(project("CustomFieldKey"), 0), , userKey)

			' With tax addresses enabled, a positive TaxAddressKey replaces the project's
			' AddressKey and AddressName.
			If avalaraActive And u.OverrideBlank(project("ProjectKey")) > 0 Then
				d.RemoveParameters()
				d.AddParameter("@ProjectKey", project("ProjectKey"))

				Dim drProjAdr As DataRow = d.ExecuteDataRow("sptProjectAddressGet")
				If Not drProjAdr Is Nothing Then
					If u.OverrideBlank(drProjAdr("TaxAddressKey")) > 0 Then
						project("AddressKey") = drProjAdr("TaxAddressKey")
						project("AddressName") = drProjAdr("TaxAddressName")
					End If
				End If
			End If

			' For templates, the dashboard label is looked up only among company-wide dashboards
			' (UserKey 0) with DashID 'Project2'. For example, a WidgetDashKey of 12 that matches
			' no such row yields an empty label, and the key is reset to 0.
			If u.OverrideBlank(project("Template"), 0, "") = 1 Then
				Dim widgetDashLabel As String = ""

				If u.OverrideBlank(project("WidgetDashKey"), 0, "") > 0 Then
					d.RemoveParameters()
					d.AddParameter("@WidgetDashKey", project("WidgetDashKey"))
					d.AddParameter("@CompanyKey", companyKey)

					Dim drWidgetDash As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT Label FROM tWidgetDash (nolock) WHERE WidgetDashKey = @WidgetDashKey AND CompanyKey = @CompanyKey AND UserKey = 0 AND DashID = 'Project2'")
					If Not drWidgetDash Is Nothing Then
						widgetDashLabel = u.OverrideNull(drWidgetDash("Label"), "")
					End If

					' Restores @ProjectKey, because the procedure calls below depend on it.
					d.RemoveParameters()
					d.AddParameter("@ProjectKey", projectKey)
				End If

				If widgetDashLabel.Length = 0 Then
					project("WidgetDashKey") = 0
				End If

				project("WidgetDashLabel") = widgetDashLabel
			End If

			' SlackMemberID is added only when the current user has a non-blank value.
			Dim dr As ASObject = u.getASObjectFromDataRow(f.GetUserRow(userKey), False)
			Dim slackMemberID = u.OverrideBlank(dr("SlackMemberID"))
			If slackMemberID.Length > 0 Then
				project("SlackMemberID") = slackMemberID
			End If

			data.Add("project", project)
			' These four procedure calls all run with the @ProjectKey parameter still set from
			' earlier steps.
			data.Add("projectUsers", d.ExecuteDataTable("spProjectLoadAssignedUsers"))

			addTable(d.ExecuteDataTable("sptBillingScheduleGetList"), "billingScheduleList")
			addTable(d.ExecuteDataTable("sptProjectSplitBillingGetByProject"), "splitBillingList")
			addTable(d.ExecuteDataTable("spProjectLoadBillingItems"), "billingItems")

			data.Add("projectBillingStatusCount", getActiveBillingStatusCount())
			' getCampaignSegmentCount clears d's parameters, so it has to run after the
			' project-keyed procedure calls above.
			data.Add("campaignSegmentCount", getCampaignSegmentCount(u.OverrideBlank(project("CampaignKey"), 0, "")))

			' Loads the address drop-down list with the project's ClientKey passed as CompanyKey
			' and no entity filter.
			If avalaraActive <> 0 Then
				d.RemoveParameters()
				d.AddParameter("AddressKey", 0)
				d.AddParameter("CompanyKey", project("ClientKey"))
				d.AddParameter("Entity", System.DBNull.Value)
				d.AddParameter("EntityName", System.DBNull.Value)
				d.AddParameter("EntityKey", 0)
				Dim dt As DataTable = d.ExecuteDataTable(CommandType.StoredProcedure, "sptAddressGetDDList")
				addTable(dt, "addresses")
			End If
		Else
			' The PUT path returns the full project row with custom fields, but without schedule
			' preferences, tax address, dashboard, Slack or billing tables.
			If _apiVerb = "PUT" Then
				dt = d.ExecuteDataTable("spProjectLoadProject")

				u.TableToLocalTime(dt, "StatusNotesUpdated", timeZoneIndex)
				u.TableToLocalTime(dt, "DetailedNotesUpdated", timeZoneIndex)
				u.TableToLocalTime(dt, "ClientNotesUpdated", timeZoneIndex)
				u.TableToLocalTime(dt, "ProjectCloseDate", timeZoneIndex)

				Dim fsk As Long
				Dim c As New CFManager

				fsk = c.getFieldSetKey("Project", companyKey)

				project = u.getASObjectFromDataRow(dt.Rows(0), False)
				project("CF") = c.loadCF(fsk, u.OverrideNull(project("CustomFieldKey"), 0), , userKey)

				data.Add("project", project)
			Else
				dt = d.ExecuteDataTable("spApiProjectGetBasic")

				Dim fsk As Long
				Dim c As New CFManager

				fsk = c.getFieldSetKey("Project", companyKey)

				project = u.getASObjectFromDataRow(dt.Rows(0), False)
				project("CF") = c.loadCF(fsk, u.OverrideNull(project("CustomFieldKey"), 0), , userKey)

				data.Add("project", project)
			End If
		End If
	End Sub
	''' <summary>
	''' Checks access to the campaign record before its data is fetched.
	''' </summary>
	Public Function getCampaign(request As ASObject) As ASObject
		If Not initRequest(request) Then Return response

		Dim campaignKey As Long = u.OverrideBlank(parms("CampaignKey"), 0, "")

		If Not checkAccess("tCampaign", campaignKey) Then Return setResponseAccessDenied()

		d.RemoveParameters()
		d.AddParameter("@CampaignKey", campaignKey)

		dt = d.ExecuteDataTable("sptCampaignGet")
		Dim cam As ASObject = d.ExecuteASObject("sptCampaignGet")
		data.Add("campaign", cam)

		setEndTime()

		Return response

	End Function

	''' <summary>
	''' Counts the campaign's segments. If the query fails, it appends an error and returns 0. It
	''' leaves d's parameters replaced, which callers must allow for.
	''' </summary>
	Public Function getCampaignSegmentCount(campaignKey As Object) As Integer
		Dim campaignSegmentCount As Integer = 0
		d.RemoveParameters()
		d.AddParameter("@CampaignKey", campaignKey)
		Dim sql As Object = "Select Count(*) From tCampaignSegment where CampaignKey = @CampaignKey"
		Try
			campaignSegmentCount = d.ExecScalar(CommandType.Text, sql)
		Catch ex As Exception
			appendError("There was an error getting the Campaign Segment Count)", "row")
		End Try

		Return campaignSegmentCount
	End Function

	''' <summary>
	''' Stores one active service list per user under the user key as a string; a repeated key
	''' overwrites its earlier entry.
	''' </summary>
	Private Sub getDefaultServices(userKeys As ArrayList)
		Dim coll As New ASObject
		For Each userKey As Long In userKeys
			d.RemoveParameters()
			d.AddParameter("@UserKey", userKey)
			d.AddParameter("@Mode", 2)
			d.AddParameter("@ActiveOnly", 1)
			coll(userKey.ToString) = d.ExecuteArrayList("sptUserServiceGetList")
		Next
		data("defaultServices") = coll
	End Sub

	''' <summary>
	''' Loads project basics, assigned users, user services and company services. For UI callers it
	''' also flags which assigned users belong to the project's Slack channel. Access requires the
	''' prjEditTeam right on the project.
	''' </summary>
	Public Function getTeamData(request As ASObject) As ASObject

		If Not initRequest(request) Then Return response

		If Not checkAccess("tProject", parms("projectKey"), "prjEditTeam") Then Return setResponseAccessDenied()

		If Not loaded("loaded") Then packageSetup(data, "Roles_ShowAllService", "prjEditTeam", "Customizations,RestrictToGLCompany")

		' This local Functions instance hides the field f within this method.
		Dim f As New Functions
		Dim projectKey = parms("projectKey")

		d.RemoveParameters()
		d.AddParameter("@ProjectKey", projectKey)
		addTable(d.ExecuteDataTable("sptProjectGetBasic"), "projectData")

		d.RemoveParameters()
		d.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)

		Dim dt As DataTable = Nothing
		If Not _forAPI Then
			dt = d.ExecuteDataTable("spProjectLoadAssignedUsers")


			' Every assigned user starts with a flag of 0; the Slack step below sets it to 1 for
			' users found in the channel.
			dt.Columns.Add("SlackUserInChannel")

			Dim userKeys As New ArrayList
			For Each row As Object In dt.Rows
				userKeys.Add(row("UserKey"))
				row("SlackUserInChannel") = 0
			Next

			getDefaultServices(userKeys)
		Else
			addTable(d.ExecuteDataTable("spApiProjectLoadAssignedUsers"), "projectAssignedUsers")
		End If

		d.RemoveParameters()
		d.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
		addTable(d.ExecuteDataTable("spProjectLoadUserServices"), "userServices")


		d.RemoveParameters()
		d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
		Dim companyServices As DataTable = d.ExecuteDataTable("sptServiceGetCompanyList")
		' Every company service row gets Index "1" and Label "Other Services", so they all fall
		' under one group.
		companyServices.Columns.Add("Index")
		companyServices.Columns.Add("Label")
		For Each row As Object In companyServices.Rows
			row("Index") = "1"
			row("Label") = "Other Services"
		Next
		addTable(companyServices, "companyServices")

		Dim drc As DataRow = f.GetCompanyRow(companyKey)

		' Slack is queried only for UI requests from a company with a bot token or refresh token,
		' and only when the current user has a Slack member ID.
		If Not drc Is Nothing And Not _forAPI Then
			If u.OverrideBlank(drc("SlackBotUserOAuthToken")) <> "" Or u.OverrideBlank(drc("SlackBotUserRefreshToken")) <> "" Then
				'Now we need to connect to Slack and pull down some of the settings we need.
				Dim dr As ASObject = u.getASObjectFromDataRow(f.GetUserRow(userKey), False)
				Dim slackMemberID = u.OverrideBlank(dr("SlackMemberID"))
				If slackMemberID <> "" Then

					Dim sc As New SlackConnect(companyKey, timeZoneIndex)
					Dim response = sc.slackTestAuthToken(timeZoneIndex)
					If Not response.hasError Then
						Dim response2 = sc.getSlackUserByUserID(slackMemberID)
						If Not response2.hasError Then

							Dim slackUserInChannel As Int16 = 0
							' If the project has no stored channel ID, it is looked up by project
							' number and saved, so later calls can skip the lookup.
							Dim slackChannelID As String = u.OverrideBlank(data("projectData").Rows(0).Item("SlackChannelID"), "")
							If slackChannelID.Length = 0 Then
								response = sc.getSlackChannelIDFromChannelName(data("projectData").Rows(0).Item("ProjectNumber"))
								slackChannelID = u.OverrideBlank(response.current_id, "")
								'If Slack Channel ID was loaded by Slack, we need to save it
								If slackChannelID.Length > 0 Then
									d.RemoveParameters()
									d.AddParameter("@ProjectKey", parms("ProjectKey"))
									d.AddParameter("@SlackChannelID", slackChannelID)
									d.ExecNonQuery("sptProjectUpdateSlackChannelID")
								End If
							End If

							If slackChannelID.Length > 0 Then
								response = sc.getSlackUsersByChannel(data("projectData").Rows(0).Item("ProjectNumber"), slackChannelID)

								' Checks each channel member against the current user and against
								' each assigned user. For example, with members {"U1","U2"}, a
								' current user of U2 sets slackUserInChannel to 1, while an
								' assigned user with "U3" keeps a flag of 0.
								Dim members As Array = response.resp("members")
								If Not members Is Nothing Then
									For Each pau As Object In dt.Rows
										For i As Int32 = 0 To members.Length - 1
											If members(i) = slackMemberID Then
												slackUserInChannel = 1
											End If
											If members(i) = u.OverrideBlank(pau("SlackMemberID"), "") Then
												pau("SlackUserInChannel") = 1
											End If
										Next
									Next
								End If
							End If

							' These columns are added to projectData only when both Slack calls
							' succeed.
							data("projectData").Columns.Add("SlackSafeChannelName")
							data("projectData").Columns.Add("SlackMemberID")
							data("projectData").Columns.Add("SlackUserInChannel")

							'Lets make a Slack Safe Channel Name
							data("projectData").Rows(0).Item("SlackSafeChannelName") = sc.safeSlackChannelName(data("projectData").Rows(0).Item("ProjectNumber"))
							data("projectData").Rows(0).Item("SlackMemberID") = slackMemberID

							'lets see is we can load their user ID from the channel to see if they are in it.
							data("projectData").Rows(0).Item("SlackUserInChannel") = slackUserInChannel

						Else
							' Shown when the auth test passes but the user's member ID cannot be
							' found.
							appendWarning("We were Not able to find your Slack Member ID.  Please verify your Slack Member ID Is correct in your profile.")
						End If
					Else
						' Shown when the Slack auth token test fails.
						appendWarning("Slack returned an Error code " & response.resp("error"))
					End If

				End If
			End If
		End If

		' Added last so the table includes the Slack flags; the API path already added its own
		' table earlier.
		If Not _forAPI Then addTable(dt, "projectAssignedUsers")

		Return setResponse()

	End Function

#End Region

End Class
End Namespace
