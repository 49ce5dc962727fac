' The campaign handlers of Opportunity load a campaign with its billing defaults and custom
' fields, turn a lead into a live campaign, and renumber the projects of a campaign.
' makeCampaignLive builds WebDAV sources for the campaign and its projects before it runs
' sptLeadMakeCampaignLive. Then, if no errors were appended, it logs the event, copies files into
' the folders through updateCampaignWebDAV and updateProjectWebDAV, and can send a new-client
' notification. Each public handler first calls initRequest and checks the prjEditCampaign right.
' Each database step clears the parameters before adding its own, because the parameter list is
' shared between calls. getCampaigns and getProjects supply the client-wide branch, which is taken
' when the source's clientID is "None".
Imports System.IO
Imports System.Data
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.CM

	Partial Public Class Opportunity
		Inherits RemoteObjectHandler
		Implements IValidation

#Region "Campaign"

		''' <summary>
		''' Builds the "campaign" payload from three sources: the sptCampaignGet row, billing
		''' defaults from the client's company info, and the loaded custom fields. The listed prefs
		''' are packaged under data("init") and are read back below.
		''' </summary>
		Public Function getCampaignLive(ByVal request As ASObject) As ASObject

			If Me.initRequest(request, True, False) = False Then Return Me.response

			If Me.hasRight("prjEditCampaign") = False Then Return Me.setResponseAccessDenied()

			Dim tables As String = ""
			Dim prefs As String = "RestrictToGLCompany,DefaultGLCompanyKey"
			prefs &= ",UseGLCompany,UseBillingTitles,DefaultARLineFormat"
			prefs &= ",RequireGLCompany,RequireCampaignProjectClientMatch,EnableInvoiceEstimateLayouts"
			Me.packageSetup(data, "", tables, prefs, "", "")

			'get campaign
			Dim campaignKey As Long = u.OverrideBlank(parms("CampaignKey"), 0)

			Dim clientKey As Long = 0
			Dim customFieldKey As Long = 0
			' The company preference is the fallback when the client row has no
			' DefaultARLineFormat of its own, and 0 is used when the preference is blank.
			Dim defaultARLineFormat As Integer = u.OverrideBlank(data("init")!prefs!DefaultARLineFormat, 0)

			d.RemoveParameters()
			d.AddParameter("@CampaignKey", campaignKey)
			' When no row comes back, clientKey and customFieldKey stay 0, so the company lookup
			' runs with key 0 and the custom fields are loaded with key 0.
			Dim dr As DataRow = d.ExecuteDataRow("sptCampaignGet")
			If d.Populated Then
				clientKey = u.OverrideNull(dr("ClientKey"), 0)
				customFieldKey = u.OverrideNull(dr("CustomFieldKey"), 0)
			End If

			' The defaults below are written onto this object, so it must exist before the company
			' lookup.
			Dim campaign As ASObject = u.getASObjectFromDataRow(dr, False)

			d.RemoveParameters()
			d.AddParameter("@CompanyKey", clientKey)
			dr = d.ExecuteDataRow("sptCompanyGetInfo")

			Dim client As DataRow
			Dim clientPref As ASObject

			If d.Populated Then

				' Only a non-billable client takes billing method and expenses defaults from the
				' preference row. A null billing method becomes 1 and a null expenses flag becomes
				' 0.
				If clientKey > 0 Then
					client = f.GetCompanyRow(clientKey)
					clientPref = u.getASObjectFromDataRow(f.GetPreferenceRow(companyKey), False)
					If u.OverrideNull(client("BillableClient"), 0) = 0 Then
						campaign("DefaultBillingMethod") = u.OverrideNull(clientPref("DefaultBillingMethod"), 1)
						campaign("ExpensesNotIncluded") = u.OverrideNull(clientPref("DefaultExpensesNotIncluded"), 0)
					End If
				End If

				' The client's own value wins. For example, a null client value with a company
				' preference of 2 yields 2.
				campaign("DefaultARLineFormat") = u.OverrideNull(dr("DefaultARLineFormat"), defaultARLineFormat)
				campaign("OneInvoicePer") = u.OverrideNull(dr("OneInvoicePer"), 0)

			End If

			'get fieldSetKey
			Dim fieldSetKey As Long
			Dim cfMan As New CFManager

			' The field set is chosen per company for "Campaign", and customFieldKey selects this
			' campaign's saved values within it.
			fieldSetKey = cfMan.getFieldSetKey("Campaign", companyKey)

			campaign("CF") = cfMan.loadCF(fieldSetKey, customFieldKey, False, userKey)

			data.Add("campaign", campaign)

			Return Me.setResponse()

		End Function

		''' <summary>
		''' Lists one client's campaigns, scoped by company and user. The table is also left in the
		''' shared dt field.
		''' </summary>
		Private Function getCampaigns(ByVal clientKey As Long) As DataTable

			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@UserKey", userKey)
			d.AddParameter("@ClientKey", clientKey)
			dt = d.ExecuteDataTable("sptCampaignGetClientListing")

			Return dt

		End Function

		Private Function getProjects(ByVal clientKey As Long) As DataTable

			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@UserKey", userKey)
			d.AddParameter("@ClientKey", clientKey)
			' Passes 2 as the Active filter. The campaign listing has no such filter.
			d.AddParameter("@Active", 2)
			dt = d.ExecuteDataTable("sptProjectGetClientListing")

			Return dt

		End Function

		''' <summary>
		'''  We now expect that the campaign will be mostly full at this point. This is called with what the user would already select for a clean 'go'
		''' </summary>
		''' <param name="request"></param>
		''' <returns></returns>
		Public Function makeCampaignLive(ByVal request As ASObject) As ASObject

			If Me.initRequest(request, True, False) = False Then Return Me.response

			If Me.hasRight("prjEditCampaign") = False Then Return Me.setResponseAccessDenied()

			' The caller sends the whole campaign object, and CampaignKey, ClientKey, OfficeKey,
			' LeadKey and CF are all read from it.
			Dim campaign As ASObject = parms("campaign")
			Dim sendNewClient As Boolean = u.OverrideBlank(parms("sendNewClient"), False)
			'set up to send new client notifications if client is a new client..add a parameter so we can do this if the sendnewclient parm is 1
			Dim projectBased As String = "Client"
			Dim wdSourceDict As New ASObject
			Dim wdSourceDictProject As New ASObject
			' Campaign folders use the negated campaign key and project folders use the positive
			' project key, as updateCampaignWebDAV also does.
			Dim wdSource As New WebDAV(userKey, companyKey, System.Web.HttpContext.Current.Server, Nothing, -u.OverrideBlank(campaign("CampaignKey"), 0), "")

			' When clientID is "None", each campaign and project of the client gets its own
			' source, stored under "c" or "p" plus its key. These are captured before
			' sptLeadMakeCampaignLive runs and are looked up again by the same keys after it.
			If wdSource.clientID = "None" Then
				Dim cDt As DataTable = getCampaigns(campaign("ClientKey"))
				For Each row As DataRow In cDt.Rows
					wdSourceDict.Add("c" + u.OverrideBlank(row("CampaignKey"), 0).ToString, New WebDAV(userKey, companyKey, System.Web.HttpContext.Current.Server, Nothing, -u.OverrideBlank(row("CampaignKey"), 0), ""))
				Next

				Dim pDt As DataTable = getProjects(campaign("ClientKey"))
				For Each row As DataRow In pDt.Rows
					wdSourceDict.Add("p" + u.OverrideBlank(row("ProjectKey"), 0).ToString, New WebDAV(userKey, companyKey, System.Web.HttpContext.Current.Server, Nothing, u.OverrideBlank(row("ProjectKey"), 0), ""))
				Next
			End If


			d.RemoveParameters()
			d.AddParameter("@CampaignKey", u.OverrideBlank(campaign("CampaignKey"), 0))
			d.AddParameter("@IncludeTasks", 0)
			d.AddParameter("@ProjectKey", u.DBValue(Nothing))
			' Gets the campaign's projects with tasks excluded and ProjectKey passed as a DB null.
			Dim dtProjectList As DataTable = d.ExecuteDataTable("sptCampaignGetProjectList")

			' These sources go into a separate dictionary because they are copied in either branch
			' further down.
			If dtProjectList.Rows.Count > 0 Then
				For Each row As DataRow In dtProjectList.Rows
					wdSourceDictProject.Add("p" + u.OverrideBlank(row("ProjectKey"), 0).ToString, New WebDAV(userKey, companyKey, System.Web.HttpContext.Current.Server, Nothing, u.OverrideBlank(row("ProjectKey"), 0), ""))
				Next
			End If

			d.RemoveParameters()
			d.AddParameter("@LeadKey", SqlDbType.Int, u.OverrideBlank(campaign("LeadKey"), 0))
			d.AddParameter("@CampaignKey", SqlDbType.Int, u.OverrideBlank(campaign("CampaignKey"), 0))
			d.AddParameter("@CustomerID", SqlDbType.VarChar, 75, u.OverrideBlank(campaign("CustomerID"), ""))
			d.AddParameter("@DefaultBillingMethod", SqlDbType.Int, u.OverrideBlank(campaign("DefaultBillingMethod"), 0))
			d.AddParameter("@DefaultARLineFormat", SqlDbType.Int, u.OverrideBlank(campaign("DefaultARLineFormat"), 0))
			d.AddParameter("@OneInvoicePer", SqlDbType.Int, u.OverrideBlank(campaign("OneInvoicePer"), 0))
			d.AddParameter("@CampaignName", u.OverrideBlank(campaign("CampaignName"), ""))
			d.AddParameter("@Description", u.DBValue(u.OverrideBlank(campaign("Description"), "")))
			d.AddParameter("@GLCompanyKey", SqlDbType.Int, u.DBValue(u.OverrideNull(campaign("GLCompanyKey"), 0), 0))
			d.AddParameter("@LeadStatusKey", u.DBValue(campaign("LeadStatusKey"), 0))
			d.AddParameter("@LeadStageKey", u.DBValue(campaign("LeadStageKey"), 0))
			d.AddParameter("@EstCloseDate", SqlDbType.SmallDateTime, 16, u.DBDateValue(u.OverrideBlank(campaign("EstCloseDate")), False))
			d.AddParameter("@Months", SqlDbType.Int, u.OverrideBlank(campaign("Months"), 0))
			d.AddParameter("@LeadOutcomeKey", SqlDbType.Int, u.OverrideBlank(campaign("LeadOutcomeKey"), 0))
			d.AddParameter("@ActualCloseDate", SqlDbType.SmallDateTime, 16, u.DBDateValue(u.OverrideBlank(campaign("ActualCloseDate")), False))
			d.AddParameter("@OutcomeComment", u.DBValue(u.OverrideBlank(campaign("OutcomeComment"), "")))
			d.AddParameter("@UserKey", SqlDbType.Int, userKey)

			' Sends every edited field from the request in one call, along with the acting user.
			d.ExecNonQuery("sptLeadMakeCampaignLive")

			' A negative return value is passed to appendError as the error. Custom fields are
			' saved only on success, and the errorsExist gate below skips all later work.
			If d.ReturnValue < 0 Then
				Me.appendError(d.ReturnValue)
			Else
				If campaign("CF") IsNot Nothing Then
					Dim cfMan As New CFManager
					'we need to store for all the above so we first have to get the first campaign key added above as that's the only way to tie all the records together
					Call cfMan.save(campaign("CF"), "Campaign", u.OverrideBlank(campaign("CampaignKey"), 0), userKey)
				End If
			End If

			'these items only matter if there's a campaign created.
			Dim campaignKey As Long = u.OverrideBlank(campaign("CampaignKey"), 0)
			Dim cID As String = ""
			Dim cName As String = ""

			' The log entry, the file copies and the notification all depend on the campaign
			' having been made live without errors.
			If Not Me.errorsExist Then

				d.RemoveParameters()
				d.AddParameter("@CampaignKey", SqlDbType.Int, campaignKey)
				Dim drCampaign As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptCampaignGet")

				If d.Populated Then

					' CampaignFullName goes back to the caller as CampaignFN, while cID is also
					' used in the log entry.
					cID = u.OverrideNull(drCampaign("CampaignID"), "")
					cName = u.OverrideNull(drCampaign("CampaignFullName"), "")
					data.Add("CampaignID", cID)
					data.Add("CampaignFN", cName)

				End If

				f.LogEvent(companyKey, userKey, "Campaign", campaignKey, "Campaign Made Live", 0, "Campaign Made Live", cID, "", campaignKey) 'and send nothing due to the fact we're basing it on BOTH the Lead Key AND the campaign key now.

				'get attachments
				If wdSource.clientID = "None" Then
					Dim cDt As DataTable = getCampaigns(campaign("ClientKey"))
					For Each row As DataRow In cDt.Rows
						Me.updateCampaignWebDAV(row("campaignKey"), u.OverrideBlank(campaign("OfficeKey"), 0), wdSourceDict.Item("c" & row("CampaignKey")))
					Next

					Dim pDt As DataTable = getProjects(campaign("ClientKey"))
					For Each row As DataRow In pDt.Rows
						Me.updateProjectWebDAV(row("ProjectKey"), u.OverrideBlank(campaign("OfficeKey"), 0), wdSourceDict.Item("p" & row("ProjectKey")))
					Next
				Else
					Me.updateCampaignWebDAV(campaignKey, u.OverrideBlank(campaign("OfficeKey"), 0), wdSource)
				End If

				' The campaign's own projects are copied from the sources captured earlier,
				' whichever branch ran above.
				If dtProjectList.Rows.Count > 0 Then

					For Each row As DataRow In dtProjectList.Rows
						Me.updateProjectWebDAV(row("ProjectKey"), u.OverrideBlank(campaign("OfficeKey"), 0), wdSourceDictProject.Item("p" & row("ProjectKey")))
					Next

				End If

				'notification for new client if requested
				If sendNewClient Then
					Call WJAPP.Framework.CommonObjects.Notifications.notifyNewClient(companyKey, userKey, Me.userEmail, campaign("ClientKey"), projectBased)
				End If

			End If

			Return Me.setResponse()

		End Function

		''' <summary>
		''' Works out folder-safe ID and name values for a campaign and stores them. It then copies
		''' the contents of wdSource into the campaign's WebDAV location and appends an error if the
		''' copy fails.
		''' </summary>
		Private Sub updateCampaignWebDAV(ByVal campaignKey As Long, ByVal officeKey As Long, ByVal wdSource As WebDAV)
			'Combination project id + name and project name ! Other two solutions (project team members and clients) aren't available. Obviously, revise when available.
			Dim cID As String = ""
			Dim cName As String = ""

			d.RemoveParameters()
			d.AddParameter("@CampaignKey", SqlDbType.Int, campaignKey)
			Dim dr As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptCampaignGet")

			' If no row is found, both values stay empty.
			If d.Populated Then
				cID = u.OverrideNull(dr("CampaignID"), "")
				cName = u.OverrideNull(dr("CampaignName"), "")
			End If

			Dim webDAVcampaignID As String = cID
			Dim webDAVcampaignName As String = cName

			Dim wds As WebDAVServerOptions = f.GetWebDAVServerOptions(companyKey, officeKey)

			d.RemoveParameters()
			d.AddParameter("@CampaignKey", campaignKey)
			' The customization or either Amazon storage option sets @ReplaceProjectNameSpace to 1
			' for the safe-folder procedure.
			If Me.hasCustomization("draraLixClientFolder") Or wds.isAmazon Or wds.isDORLEMEXAmazon Then
				d.AddParameter("@ReplaceProjectNameSpace", 1)
			End If
			Dim drCase As DataRow = d.ExecuteDataRow("sptCampaignWebDavSafeFolders")

			' Without a row, the raw CampaignID and CampaignName are kept.
			If drCase IsNot Nothing Then
				webDAVcampaignID = u.OverrideNull(drCase("WebDavCampaignID"))
				webDAVcampaignName = u.OverrideNull(drCase("WebDavCampaignName"))
			End If

			d.RemoveParameters()
			d.AddParameter("@CampaignKey", SqlDbType.Int, campaignKey)
			d.AddParameter("@WebDavCampaignID", SqlDbType.VarChar, 100, webDAVcampaignID)
			d.AddParameter("@WebDavCampaignName", webDAVcampaignName)

			d.ExecNonQuery("sptCampaignUpdateWebDavCampaign")

			' The copy target uses the negated campaign key, the same convention as the sources.
			Dim wdCampaign As New WebDAV(userKey, companyKey, System.Web.HttpContext.Current.Server, Nothing, -campaignKey, "")

			' File history is turned off only for the copy and switched back on afterwards,
			' whether the copy succeeds or not.
			wdCampaign.processFileHistory = False 'this will keep the file history from populating.

			If Not wdCampaign.copyProjectFolder(wdSource) Then
				Me.appendError("Error copying campaign files", "row", "", "")
			End If

			wdCampaign.processFileHistory = True

		End Sub

		''' <summary>
		''' Runs sptProjectUpdateProjectNumber for the CampaignKey in the request and returns the
		''' standard response with no data added.
		''' </summary>
		Public Function updateProjectNumberForCampaign(ByVal request As ASObject) As ASObject

			If Me.initRequest(request, True, False) = False Then Return Me.response

			If Me.hasRight("prjEditCampaign") = False Then Return Me.setResponseAccessDenied()

			Dim campaign As ASObject = parms("campaign")
			Dim campaignKey As Long = u.OverrideBlank(campaign("CampaignKey"), 0)

			d.RemoveParameters()
			d.AddParameter("@CampaignKey", SqlDbType.Int, campaignKey)
			d.ExecNonQuery("sptProjectUpdateProjectNumber")

			Return Me.setResponse()

		End Function

#End Region

	End Class

End Namespace
