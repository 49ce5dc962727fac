' Serves the forecast screens of the GL module. Each public function passes the request through
' initRequest, reads values from parms, runs stored procedures or text commands through the shared
' sql object, and returns setResponse, with results carried back in data, addTable and response.
' Forecast headers are saved by updateHeader. generate chains it into findItems, which fills
' session temp tables of keys before calling the item-finding procedure on the same connection.
' Detail lines move through review states by writing ReviewComplete values 2 and 3, and
' notifyAccountManagers emails account managers before marking their lines. Because every step
' reuses the one sql object, most steps clear its parameters before adding their own.
Imports System.Data
Imports System.Math
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Utilities
Imports com.TheSilentGroup.Fluorine


Namespace WJAPP.Modules.GL

''' <summary>
''' Works on members not declared here, such as sql, parms, data, response, companyKey and userKey.
''' Every entry point must run initRequest first, and only continues when it returns True.
''' </summary>
Public Class Forecast

	Inherits TransactionEntryBase
	Implements GALTEVIO.Framework.IValidation


#Region "Constructors"

	''' <summary>
	''' Has no setup of its own beyond the implicit call to the base class's parameterless
	''' constructor.
	''' </summary>
	Public Sub New()

	End Sub


	Public Sub New(ByVal companyKey As Integer, ByVal userKey As Integer)

		MyBase.New(companyKey, userKey)

	End Sub

#End Region

#Region "Get"

	''' <summary>
	''' Returns one forecast with its detail rows when ForecastKey is positive; otherwise it returns
	''' only setup data and rights. Access is checked against the specific forecast record when a
	''' key is given, and against the gl_forecast right alone when it is not.
	''' </summary>
	Public Overrides Function getData(ByVal request As ASObject) As ASObject

		' When initialisation fails, the response already built by initRequest is returned
		' unchanged.
		If Not initRequest(request, True, False) Then
			Return response
		End If

		' A blank or missing ForecastKey becomes 0, which selects the setup-only path below.
		Dim forecastKey As Long = u.OverrideBlank(parms("ForecastKey"), 0, "")

		Dim forecast As ASObject
		Dim showOthers As Boolean = False


		'check to see if give access
		If forecastKey > 0 Then
			If Not checkAccess("tForecast", forecastKey, "gl_forecast", True, False, False, "") Then
				Return setResponseAccessDenied()
			End If
		Else
			If Not hasRight("gl_forecast", True) Then
				Return setResponseAccessDenied()
			End If
		End If

		Dim expandFeature As String = ""

		' Rights and setup variables are named here so that packageSetup can return them in one
		' pass for the client to configure its edit and details screens.
		Dim package As String = "gl_forecast,adminUserSettings,gl_view_forecast_others"
		Dim setupVariables As String _
		 = "MultiCurrency,CurrencyID,RestrictToGLCompany,RequireGLCompany,RequireClasses,RequireOffice,RequireDepartment"

		setupVariables &= ",UseGLCompany,UseClass,UseOffice,UseDepartment"
		setupVariables &= ",DefaultGLCompanyKey,DefaultGLCompanyID,DefaultGLCompanyName"
		setupVariables &= ",DefaultClassKey,DefaultClassID,DefaultClassName"

		' Setup is skipped when the client reports it has already loaded it, so repeated opens of
		' the screen only fetch forecast data.
		If Not loaded("loaded") Then
			packageSetup(data, expandFeature, package, setupVariables, "forecastEdit|forecastDetails", "")
		End If
		' Users holding gl_view_forecast_others are not restricted to their own rows.
		If hasRight("gl_view_forecast_others", True) Then
			showOthers = True
		End If

		'detail data
		If forecastKey > 0 Then
			' Clears any parameters left from earlier calls on the shared sql object before
			' building this call.
			sql.RemoveParameters(False)
			sql.AddParameter("@ForecastKey", parms("ForecastKey"), 0, 0)
			' @UserKey is sent to the detail procedure only when the user lacks the view-others
			' right. Its absence is what distinguishes the unrestricted case.
			If Not showOthers Then
				sql.AddParameter("@UserKey", userKey, 0, 0)
			End If
			' The procedure returns two result sets: table 0 is the header row and table 1 holds
			' the detail lines.
			Dim ds As DataSet = sql.ExecuteDataset("sptForecastGetDetail")
			forecast = getASObjectFromDataRow(ds.Tables(0), False)
			data("forecast") = forecast
			addTable(ds.Tables(1), "forecastDetail", "")

			Dim name As String = ""
			' The history entry is written only when a header row came back. For example, a
			' 50-character name is cut to its first 40 characters plus "...", giving 43
			' characters.
			If Not forecast Is Nothing Then
				name = u.OverrideBlank(forecast("ForecastName"), "")
				If name.Length > 0 Then
					If name.Length > 40 Then
						name = name.Substring(0, 40) & "..."
					End If
				End If
				logAppHistory(companyKey, userKey, "Purchasing", "gl.forecast.edit", u.OverrideBlank(parms("ForecastKey"), 0, ""), name, "", "i-accounting", False, "")
			End If
		End If


		Return setResponse()

	End Function


	''' <summary>
	''' Lists forecasts for the current company and user. Only the gl_forecast right is checked
	''' here, not access to each forecast.
	''' </summary>
	Public Function getList(ByVal request As ASObject) As ASObject

		If Not initRequest(request, True, False) Then
			Return response
		End If
		If Not hasRight("gl_forecast", True) Then
			Return setResponseAccessDenied()
		End If

		sql.RemoveParameters(False)
		sql.AddParameter("@CompanyKey", companyKey, 0, 0)
		sql.AddParameter("@UserKey", userKey, 0, 0)
		addTable(sql.ExecuteDataTable("sptForecastGetList"), "forecasts", "")

		Return setResponse()
	End Function

	''' <summary>
	''' Loads the pop-up data for one detail line. For lines whose entity is tLead it also returns
	''' the underlying opportunity, after checking access to that lead.
	''' </summary>
	Public Function getDetailData(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then
			Return response
		End If

		Dim forecastDetailKey As Long = u.OverrideBlank(parms("ForecastDetailKey"), 0, "")
		Dim entity As String = u.OverrideBlank(parms("Entity"), "")
		Dim entityKey As Long = u.OverrideBlank(parms("EntityKey"), 0, "")

		sql.RemoveParameters(False)
		sql.AddParameter("@ForecastDetailKey", forecastDetailKey, 0, 0)
		addTable(sql.ExecuteDataTable("sptForecastGetBalloonData"), "forecastDetailBalloon", "")

		' ForecastStartDate takes ActualCloseDate when it is set and falls back to EstCloseDate
		' otherwise. The text is only run in the tLead branch.
		Dim sqlText As String = "select ISNULL(ActualCloseDate, EstCloseDate) as ForecastStartDate, * from tLead (nolock) where LeadKey = " & entityKey

		If entity = "tLead" Then
			If Not checkAccess("tLead", entityKey, "gl_forecast", True, False, False, "") Then
				Return setResponseAccessDenied()
			End If
			' The text query takes no parameters, so the ones added for the balloon procedure are
			' cleared first.
			sql.RemoveParameters(False)
			Dim opportunity As ASObject = sql.ExecuteASObject(CommandType.Text, sqlText, "")
			data("opportunity") = opportunity
		End If


		Return setResponse()
	End Function

	''' <summary>
	''' Returns the items behind one detail line for a single month. Month is passed as a string and
	''' GrossAndOrNet as a number, both unchanged from the request.
	''' </summary>
	Public Function getDetailItemData(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then
			Return response
		End If

		Dim forecastDetailKey As Long = u.OverrideBlank(parms("ForecastDetailKey"), 0, "")
		Dim strMonth As String = u.OverrideBlank(parms("Month"), "")
		Dim grossAndOrNet As Long = u.OverrideBlank(parms("GrossAndOrNet"), 0, "")

		sql.RemoveParameters(False)
		sql.AddParameter("@ForecastDetailKey", forecastDetailKey, 0, 0)
		sql.AddParameter("@Month", strMonth, 0, 0)
		sql.AddParameter("@GrossAndOrNet", grossAndOrNet, 0, 0)
		addTable(sql.ExecuteDataTable("sptForecastDetailItemGetList"), "forecastDetailItem", "")


		Return setResponse()
	End Function

#End Region

#Region "Update"
	''' <summary>
	''' Saves the header sent as parms("forecast"). The key returned by updateHeader is not sent
	''' back here; failures surface only through appendError.
	''' </summary>
	Public Overrides Function updateData(ByVal request As ASObject) As ASObject

		If Not initRequest(request, True, False) Then
			Return response
		End If

		' f is typed Object and is narrowed to ASObject when passed to updateHeader.
		Dim f As Object = parms("forecast")
		updateHeader(f)

		Return setResponse()
	End Function

	''' <summary>
	''' Creates the forecast header when needed, then searches for items to fill it. The resulting
	''' key is always returned as response("ForecastKey").
	''' </summary>
	Public Function generate(ByVal request As ASObject) As ASObject
		Dim ForecastKey As Long
		If Not initRequest(request, True, False) Then
			Return response
		End If
		Dim item As ASObject = parms("item")
		ForecastKey = u.OverrideBlank(item("ForecastKey"), 0, "")
		' A zero or negative key means the forecast is new, so the header is saved first to obtain
		' a key.
		If ForecastKey <= 0 Then
			ForecastKey = updateHeader(item)
			' Written back because findItems reads item("ForecastKey") for its @ForecastKey
			' parameter.
			item("ForecastKey") = ForecastKey
		End If
		' If the save produced no positive key, no items are searched and the response carries
		' that value.
		If ForecastKey > 0 Then
			findItems(item)
		End If

		response("ForecastKey") = ForecastKey
		Return setResponse()

	End Function

	''' <summary>
	''' Inserts or updates the header through sptForecastUpdate, depending on the ForecastKey sent.
	''' The new or existing key comes from the procedure's return value. That value is read after
	''' the Try block, so it is also returned when an exception was caught.
	''' </summary>
	Private Function updateHeader(ByVal item As ASObject) As Long
		Try


			sql.RemoveParameters(False)
			sql.AddParameter("@ForecastKey", u.OverrideBlank(item("ForecastKey"), 0, ""), 0, 0)
			sql.AddParameter("@CompanyKey", companyKey, 0, 0)
			sql.AddParameter("@ForecastName", u.OverrideBlank(item("ForecastName"), ""), 0, 0)
			' GLCompanyKey is wrapped in u.DBValue with 0 as its second argument, unlike the other
			' numeric header fields.
			sql.AddParameter("@GLCompanyKey", u.DBValue(u.OverrideBlank(item("GLCompanyKey"), 0, ""), 0), 0, 0)
			sql.AddParameter("@StartMonth", u.OverrideBlank(item("StartMonth"), 0, ""), 0, 0)
			sql.AddParameter("@StartYear", u.OverrideBlank(item("StartYear"), 0, ""), 0, 0)
			sql.AddParameter("@SpreadExpense", u.OverrideBlank(item("SpreadExpense"), 0, ""), 0, 0)
			sql.AddParameter("@CreatedBy", userKey, 0, 0)
			sql.AddParameter("@ForceToTM", u.OverrideBlank(item("ForceToTM"), 0, ""), 0, 0)
			sql.AddParameter("@ByMonth", u.OverrideBlank(item("ByMonth"), 0, ""), 0, 0)
			sql.ExecNonQuery("sptForecastUpdate")

		Catch ex As Exception
			' Only the code -1 is reported to the client; the exception detail is not included.
			appendError("-1", "row", "", "")
		End Try


		Return sql.ReturnValue
	End Function

	''' <summary>
	''' Fills three temporary tables with the selected client, parent client and account manager
	''' keys, then runs sptForecastFindItems with flags choosing which kinds of source records to
	''' look for.
	''' </summary>
	Private Sub findItems(ByVal item As ASObject)
		Try
			'we'll do these separately first because of character limits
			Dim clients As String = u.OverrideBlank(item("ClientKeys"), "")
			Dim parents As String = u.OverrideBlank(item("ParentClientKeys"), "")
			Dim ams As String = u.OverrideBlank(item("AccountManagerKeys"), "")
			'store the client keys
			sql.AutoCloseConnection = False
			' SQL Server temp tables live only for the session that created them. Auto-close is
			' turned off above so the tables and the procedure call below share one open
			' connection.
			sql.RemoveParameters(False)
			sql.ExecNonQuery(CommandType.Text, "CREATE TABLE #ClientKey (ClientKey int NULL)", True)
			sql.ExecNonQuery(CommandType.Text, "CREATE TABLE #ParentClientKey (ParentClientKey int NULL)", True)
			sql.ExecNonQuery(CommandType.Text, "CREATE TABLE #AccountManagerKey (AccountManagerKey int NULL)", True)

			' An empty string inserts no rows. "4,9,11" is split into three pieces and inserts 4,
			' 9 and 11 as three separate statements.
			If clients.Length <> 0 Then
				Dim arKeys As Array = clients.Split(",")
				If arKeys.Length > 0 Then
					Dim ctr As Long
					Dim sqlText As String
					Dim theKey As Long
					For ctr = 0 To arKeys.Length - 1
						' Each piece must convert to a number. A blank piece, as from "4,9,"
						' ending in a comma, makes CLng throw, and the catch below reports -20
						' without running the search.
						theKey = CLng(arKeys(ctr))
						sqlText = "insert #ClientKey (ClientKey) values (" & theKey & ")"
						sql.ExecNonQuery(CommandType.Text, sqlText, True)
					Next
				End If
			End If

			' Same pattern as the client keys, filling #ParentClientKey.
			If parents.Length <> 0 Then
				Dim arKeys As Array = parents.Split(",")
				If arKeys.Length > 0 Then
					Dim ctr As Long
					Dim sqlText As String
					Dim theKey As Long
					For ctr = 0 To arKeys.Length - 1
						theKey = CLng(arKeys(ctr))
						sqlText = "insert #ParentClientKey (ParentClientKey) values (" & theKey & ")"
						sql.ExecNonQuery(CommandType.Text, sqlText, True)
					Next
				End If
			End If

			' Same pattern again, filling #AccountManagerKey.
			If ams.Length <> 0 Then
				Dim arKeys As Array = ams.Split(",")
				If arKeys.Length > 0 Then
					Dim ctr As Long
					Dim sqlText As String
					Dim theKey As Long
					For ctr = 0 To arKeys.Length - 1
						theKey = CLng(arKeys(ctr))
						sqlText = "insert #AccountManagerKey (AccountManagerKey) values (" & theKey & ")"
						sql.ExecNonQuery(CommandType.Text, sqlText, True)
					Next
				End If
			End If

			' Each flag selects one kind of source record to search for. Blank flags arrive as 0.
			sql.RemoveParameters(False)
			sql.AddParameter("@ForecastKey", u.OverrideBlank(item("ForecastKey"), 0, ""), 0, 0)
			sql.AddParameter("@UserKey", userKey, 0, 0)
			sql.AddParameter("@Opportunities", u.OverrideBlank(item("Opp"), 0, ""), 0, 0)
			sql.AddParameter("@PotentialProjects", u.OverrideBlank(item("PotProj"), 0, ""), 0, 0)
			sql.AddParameter("@ApprovedProjects", u.OverrideBlank(item("AppProj"), 0, ""), 0, 0)
			sql.AddParameter("@Retainers", u.OverrideBlank(item("Ret"), 0, ""), 0, 0)
			sql.AddParameter("@Invoices", u.OverrideBlank(item("Inv"), 0, ""), 0, 0)
			' Journal entries are never searched from this method, because @JE is always 0 here.
			sql.AddParameter("@JE", 0L, 0, 0)
			sql.AddParameter("@PotentialCampaigns", u.OverrideBlank(item("PotCamp"), 0, ""), 0, 0)
			sql.AddParameter("@ApprovedCampaigns", u.OverrideBlank(item("AppCamp"), 0, ""), 0, 0)
			sql.ExecNonQuery("sptForecastFindItems")
			' Restores normal connection closing once the procedure that needed the temp tables
			' has run.
			sql.AutoCloseConnection = True
		Catch ex As System.Exception
			' Any failure in inserting keys or running the search is reported as the single code
			' -20.
			appendError("-20", "row", "", "")
		End Try
	End Sub


	''' <summary>
	''' Deletes each listed detail line with its own procedure call through deleteLine, in the order
	''' the items arrive.
	''' </summary>
	Public Function deleteItems(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then
			Return response
		End If

		Dim items As Array = DirectCast(parms("items"), Array)
		For Each item In items
			deleteLine(item)
		Next

		Return setResponse()
	End Function

	''' <summary>
	''' Sets ReviewComplete to 2 for every listed detail line in one update. Items with keys 12 and
	''' 15 produce "in (0,12,15)".
	''' </summary>
	Public Function markItemsAsSent(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then
			Return response
		End If

		Dim items As Array = DirectCast(parms("items"), Array)
		' The leading "0" keeps the IN list well formed when items is empty. A key that fails to
		' parse adds another 0, because TryParse sets detailKey to 0 on failure.
		Dim strKeys As String = "0"
		For Each item In items
			Dim detailKey As Long = 0
			Long.TryParse(u.OverrideBlank(item("ForecastDetailKey"), "0"), detailKey)
			strKeys &= "," & detailKey
		Next

		Dim sqlText As String = "update tForecastDetail set ReviewComplete = 2 where ForecastDetailKey in (" & strKeys & ")"
		sql.RemoveParameters(False)
		sql.ExecNonQuery(CommandType.Text, sqlText, True)

		Return setResponse()

	End Function

	''' <summary>
	''' Sets ReviewComplete to 3 for the listed detail lines. It then sends one approval-status
	''' notification per distinct forecast those lines belong to.
	''' </summary>
	Public Function markItemsAsReviewed(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then
			Return response
		End If

		Dim items As Array = DirectCast(parms("items"), Array)
		Dim forecastKeys As New Hashtable

		Dim strKeys As String = "0"
		For Each item In items
			Dim forecastDetailKey As Long = u.OverrideBlank(item("ForecastDetailKey"), 0, "")
			strKeys &= "," & forecastDetailKey

			Dim forecastKey As Long = u.OverrideBlank(item("ForecastKey"), 0, "")
			' The owning forecast is looked up only when the item lacks ForecastKey but has a
			' detail key. Items with neither contribute no forecast.
			If forecastKey = 0 AndAlso forecastDetailKey > 0 Then
				sql.RemoveParameters(False)
				sql.AddParameter("@ForecastDetailKey", forecastDetailKey, 0, 0)
				forecastKey = u.OverrideBlank(sql.ExecScalar(CommandType.Text, "SELECT ForecastKey FROM tForecastDetail (NOLOCK) WHERE ForecastDetailKey=@ForecastDetailKey"), 0, "")
			End If

			If forecastKey > 0 Then
				' The Hashtable serves as a set: ten lines from the same forecast leave a single
				' entry, so that forecast is notified once.
				forecastKeys(forecastKey) = True
			End If
		Next

		Dim sqlText As String = "update tForecastDetail set ReviewComplete = 3 where ForecastDetailKey in (" & strKeys & ")"
		sql.RemoveParameters(False)
		sql.ExecNonQuery(CommandType.Text, sqlText, True)

		' Notifications are sent only after the status update has run.
		For Each de As DictionaryEntry In forecastKeys
			u.notificationApprovalStatusUpdate(companyKey, userKey, NotificationType.Forecast, Convert.ToInt64(de.Key), "approved", False)
		Next

		Return setResponse()
	End Function

	''' <summary>
	''' Saves one campaign segment through sptCampaignSegmentUpdate and returns the procedure's
	''' return value.
	''' </summary>
	Private Function updateLine(ByVal item As ASObject) As Long

		sql.RemoveParameters(False)

		sql.AddParameter("@CampaignSegmentKey", u.OverrideBlank(item("CampaignSegmentKey"), 0, ""), 0, 0)
		sql.AddParameter("@CampaignKey", u.DBValue(u.OverrideBlank(item("CampaignKey"), 0, ""), 0), 0, 0)
		sql.AddParameter("@SegmentName", u.DBValue(item("SegmentName")), 0, 0)
		sql.AddParameter("@SegmentDescription", u.DBValue(item("SegmentDescription")), 0, 0)
		sql.AddParameter("@DisplayOrder", u.OverrideBlank(item("DisplayOrder"), 0, ""), 0, 0)
		sql.AddParameter("@PlanStart", u.DBDateValue(item("PlanStart"), False), 0, 0)
		sql.AddParameter("@PlanComplete", u.DBDateValue(item("PlanComplete"), False), 0, 0)
		sql.AddParameter("@ProjectTypeKey", u.DBValue(u.OverrideBlank(item("ProjectTypeKey"), 0, ""), 0), 0, 0)
		sql.AddParameter("@LeadKey", u.DBValue(u.OverrideBlank(item("LeadKey"), 0, ""), 0), 0, 0)
		sql.ExecNonQuery("sptCampaignSegmentUpdate")

		Return sql.ReturnValue
	End Function

#End Region

#Region "Additional Functions"
	''' <summary>
	''' Saves edits to one detail line from its pop-up: its entity, account manager, company,
	''' client, office, start date, probability, month count and total.
	''' </summary>
	Public Function updateDetail(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then
			Return response
		End If

		Dim item As ASObject = parms("item")
		sql.RemoveParameters(False)
		sql.AddParameter("@ForecastDetailKey", u.OverrideBlank(item("ForecastDetailKey"), 0, ""), 0, 0)
		sql.AddParameter("@ForecastKey", u.OverrideBlank(item("ForecastKey"), 0, ""), 0, 0)
		sql.AddParameter("@Entity", u.OverrideBlank(item("Entity"), ""), 0, 0)
		sql.AddParameter("@EntityKey", u.OverrideBlank(item("EntityKey"), 0, ""), 0, 0)
		sql.AddParameter("@AccountManagerKey", u.OverrideBlank(item("AccountManagerKey"), 0, ""), 0, 0)
		' GLCompanyKey, ClientKey and OfficeKey go through u.DBValue with 0 rather than
		' OverrideBlank, unlike the other keys in this call.
		sql.AddParameter("@GLCompanyKey", u.DBValue(item("GLCompanyKey"), 0), 0, 0)
		sql.AddParameter("@ClientKey", u.DBValue(item("ClientKey"), 0), 0, 0)
		sql.AddParameter("@OfficeKey", u.DBValue(item("OfficeKey"), 0), 0, 0)

		sql.AddParameter("@UserKey", userKey, 0, 0)

		sql.AddParameter("@StartDate", u.DBValue(item("StartDate")), 0, 0)
		sql.AddParameter("@Probability", u.OverrideBlank(item("Probability"), 0, ""), 0, 0)
		sql.AddParameter("@Months", u.OverrideBlank(item("Months"), 0, ""), 0, 0)
		sql.AddParameter("@Total", u.OverrideBlank(item("Total"), 0, "", 2), 0, 0)

		sql.ExecNonQuery(CommandType.StoredProcedure, "sptForecastDetailUpdate", True)


		Return setResponse()
	End Function

	Public Function updateOpportunity(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then
			Return response
		End If

		Dim item As ASObject = parms("item")
		sql.RemoveParameters(False)
		sql.AddParameter("@ForecastDetailKey", u.OverrideBlank(item("ForecastDetailKey"), 0, ""), 0, 0)
		sql.AddParameter("@LeadKey", u.OverrideBlank(item("EntityKey"), 0, ""), 0, 0)

		sql.AddParameter("@UserKey", userKey, 0, 0)

		sql.AddParameter("@AccountManagerKey", u.OverrideBlank(item("AccountManagerKey"), 0, ""), 0, 0)
		sql.AddParameter("@Subject", u.OverrideBlank(item("EntityName"), ""), 0, 0)
		sql.AddParameter("@FromEstimate", u.OverrideBlank(item("FromEstimate"), 0, ""), 0, 0)

		sql.AddParameter("@StartDate", u.DBValue(item("StartDate")), 0, 0)
		sql.AddParameter("@Probability", u.OverrideBlank(item("Probability"), 0, ""), 0, 0)
		sql.AddParameter("@Months", u.OverrideBlank(item("Months"), 0, ""), 0, 0)
		sql.AddParameter("@SaleAmount", u.OverrideBlank(item("SaleAmount"), 0, "", 2), 0, 0)
		sql.AddParameter("@OutsideCostsGross", u.OverrideBlank(item("OutsideCostsGross"), 0, "", 2), 0, 0)
		sql.AddParameter("@OutsideCostsPerc", u.OverrideBlank(item("OutsideCostsPerc"), 0, "", 2), 0, 0)
		sql.AddParameter("@MediaGross", u.OverrideBlank(item("MediaGross"), 0, "", 2), 0, 0)
		sql.AddParameter("@MediaPerc", u.OverrideBlank(item("MediaPerc"), 0, "", 2), 0, 0)
		sql.AddParameter("@Labor", u.OverrideBlank(item("Labor"), 0, "", 2), 0, 0)
		sql.AddParameter("@VALLELOR", u.OverrideBlank(item("VALLELOR"), 0, "", 2), 0, 0)

		sql.ExecNonQuery(CommandType.StoredProcedure, "sptForecastUpdateBalloonOpportunity", True)


		Return setResponse()
	End Function

	''' <summary>
	''' From the project pop-up, only the probability of the line is sent to the procedure.
	''' </summary>
	Public Function updateProject(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then
			Return response
		End If

		Dim item As ASObject = parms("item")
		sql.RemoveParameters(False)
		sql.AddParameter("@ForecastDetailKey", u.OverrideBlank(item("ForecastDetailKey"), 0, ""), 0, 0)

		sql.AddParameter("@UserKey", userKey, 0, 0)
		sql.AddParameter("@Probability", u.OverrideBlank(item("Probability"), 0, ""), 0, 0)

		sql.ExecNonQuery(CommandType.StoredProcedure, "sptForecastUpdateBalloonProject", True)


		Return setResponse()
	End Function

	Public Function updateRetainer(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then
			Return response
		End If

		Dim item As ASObject = parms("item")
		sql.RemoveParameters(False)
		sql.AddParameter("@ForecastDetailKey", u.OverrideBlank(item("ForecastDetailKey"), 0, ""), 0, 0)
		sql.AddParameter("@RetainerKey", u.OverrideBlank(item("EntityKey"), 0, ""), 0, 0)

		sql.AddParameter("@UserKey", userKey, 0, 0)
		sql.AddParameter("@Probability", u.OverrideBlank(item("Probability"), 0, ""), 0, 0)
		sql.AddParameter("@AccountManagerKey", u.OverrideBlank(item("AccountManagerKey"), 0, ""), 0, 0)
		sql.AddParameter("@Title", u.OverrideBlank(item("EntityName"), ""), 0, 0)
		' StartDate is passed as received, without the u.DBValue wrapping used for
		' LastBillingDate.
		sql.AddParameter("@StartDate", item("StartDate"), 0, 0)
		sql.AddParameter("@LastBillingDate", u.DBValue(item("LastBillingDate")), 0, 0)
		' A blank Frequency becomes 1 rather than 0.
		sql.AddParameter("@Frequency", u.OverrideBlank(item("Frequency"), 1, ""), 0, 0)
		sql.AddParameter("@NumberOfPeriods", u.OverrideBlank(item("NumberOfPeriods"), 0, ""), 0, 0)
		sql.AddParameter("@AmountPerPeriod", u.OverrideBlank(item("AmountPerPeriod"), 0, "", 2), 0, 0)

		sql.ExecNonQuery(CommandType.StoredProcedure, "sptForecastUpdateBalloonRetainer", True)

		Return setResponse()
	End Function


#End Region

#Region "Delete"
	''' <summary>
	''' Deletes a whole forecast after checking access to it. A return value of zero or less from
	''' sptForecastDelete is reported as error -1.
	''' </summary>
	Public Overrides Function deleteData(ByVal request As ASObject) As ASObject

		If Not initRequest(request, True, False) Then
			Return response
		End If

		If Not checkAccess("tForecast", u.OverrideBlank(parms("ForecastKey"), 0, ""), "gl_forecast", True, False, False, "") Then
			Return setResponseAccessDenied()
		End If

		sql.RemoveParameters(False)
		sql.AddParameter("@ForecastKey", u.OverrideBlank(parms("ForecastKey"), 0, ""), 0, 0)
		sql.ExecNonQuery("sptForecastDelete")

		If sql.ReturnValue <= 0 Then
			appendError("-1", "row", "", "")
		End If

		Return setResponse()
	End Function

	''' <summary>
	''' Deletes one detail line by key, with no access check of its own. deleteItems calls it once
	''' per item.
	''' </summary>
	Public Sub deleteLine(ByVal item As ASObject)

		sql.RemoveParameters(False)
		sql.AddParameter("@ForecastDetailKey", u.OverrideBlank(item("ForecastDetailKey"), 0, ""), 0, 0)
		sql.ExecNonQuery("sptForecastDetailDelete")

	End Sub

#End Region

#Region "Recalc, etc"
	''' <summary>
	''' Runs the recalculation procedure for a forecast and returns its rows as "table". The
	''' procedure's return value goes back as RecalcNeeded, which stays 0 when no positive
	''' ForecastKey is given.
	''' </summary>
	Public Function recalcLoop(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then
			Return response
		End If

		Dim needToRecalc As Integer
		If u.OverrideBlank(parms("ForecastKey"), 0, "") > 0 Then
			sql.RemoveParameters(False)
			sql.AddParameter("@ForecastKey", parms("ForecastKey"), 0, 0)
			Dim dt As DataTable = sql.ExecuteDataTable("sptForecastRecalcLoop")
			addTable(dt, "table", "")
			needToRecalc = sql.ReturnValue
		End If

		response("RecalcNeeded") = needToRecalc

		Return setResponse()

	End Function

	''' <summary>
	''' Refreshes changed detail lines and returns them as "updateDetailData", along with the
	''' procedure's return value as RegenerateNeeded.
	''' </summary>
	Public Function regenerateLoop(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then
			Return response
		End If

		Dim needToRegen As Integer
		Dim sqlText As String = ""

		Dim forceRegen As Integer = CInt(u.OverrideBlank(parms("ForceRegenerateProjects"), 0, ""))
		Dim forecastKey As Long = u.OverrideBlank(parms("ForecastKey"), 0, "")
		' Only the exact value 1 forces regeneration. It flags the project and campaign lines
		' before the refresh runs, so the refresh sees them as needing work.
		If forceRegen = 1 Then
			sqlText = "Update tForecastDetail set RegenerateNeeded = 1 where ForecastKey = " & forecastKey
			' Opportunity, retainer and other entity lines are not flagged by the forced path.
			sqlText &= " and Entity in ('tProject-Approved', 'tProject-Potential', 'tCampaign-Approved', 'tCampaign-Potential') "
			sql.ExecNonQuery(CommandType.Text, sqlText, True)
		End If

		If u.OverrideBlank(parms("ForecastKey"), 0, "") > 0 Then
			sql.RemoveParameters(False)
			sql.AddParameter("@ForecastKey", parms("ForecastKey"), 0, 0)
			Dim dt As DataTable = sql.ExecuteDataTable("sptForecastRefreshUpdated")
			addTable(dt, "updateDetailData", "")
			needToRegen = sql.ReturnValue

		End If

		' Stays 0 when no positive ForecastKey was given.
		response("RegenerateNeeded") = needToRegen

		Return setResponse()

	End Function
	''' <summary>
	''' Runs sptForecastRemoveOpportunities for the forecast and user. The table it returns is not
	''' used.
	''' </summary>
	Public Function removeOpportunities(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then
			Return response
		End If

		If u.OverrideBlank(parms("ForecastKey"), 0, "") > 0 Then
			sql.RemoveParameters(False)
			sql.AddParameter("@ForecastKey", parms("ForecastKey"), 0, 0)
			sql.AddParameter("@UserKey", userKey, 0, 0)
			sql.ExecuteDataTable("sptForecastRemoveOpportunities")
		End If


		Return setResponse()

	End Function

#End Region

	''' <summary>
	''' Builds a GL budget from the forecast through sptForecastCreateBudget. A non-negative return
	''' becomes GLBudgetKey: a return of 57 sends back 57, while -4 appends two errors and leaves
	''' GLBudgetKey at 0.
	''' </summary>
	Public Function createBudget(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then
			Return response
		End If


		Dim budgetKey As Long
		Dim item As ASObject = parms("item")

		If u.OverrideBlank(item("ForecastKey"), 0, "") > 0 Then
			Try
				sql.RemoveParameters(False)
				sql.AddParameter("@ForecastKey", u.OverrideBlank(item("ForecastKey"), 0, ""), 0, 0)
				sql.AddParameter("@GLBudgetKey", u.OverrideBlank(item("GLBudgetKey"), 0, ""), 0, 0)
				sql.AddParameter("@Gross", u.OverrideBlank(item("Gross"), 0, ""), 0, 0)
				sql.AddParameter("@Net", u.OverrideBlank(item("Net"), 0, ""), 0, 0)
				sql.ExecNonQuery("sptForecastCreateBudget")

				' Only -4 and -2 get explanatory messages; other negative returns leave
				' GLBudgetKey at 0 with no error added.
				If sql.ReturnValue < 0 Then
					Select Case sql.ReturnValue
						Case -4
							appendError("-4", "row", "", "")
							appendError("Please setup default sales, expense and forecast accounts in GL Tracking Options", "row", "", "")

						Case -2
							appendError("-2", "row", "", "")
							appendError("An error occurred when inserting budget data", "row", "", "")
					End Select
				Else
					budgetKey = sql.ReturnValue
				End If

			Catch ex As Exception

				' Unexpected failures add code -100 followed by a message that includes the
				' exception text.
				appendError("-100", "row", "", "")
				appendError("The budget could not be created, an unexpected error occurred. " & ex.Message, "row", "", "")

			End Try
		End If

		response("GLBudgetKey") = budgetKey

		Return setResponse()

	End Function

	''' <summary>
	''' Emails each account manager about detail lines awaiting review and sends in-app
	''' notifications. It then sets those lines to ReviewComplete 2. Lines already at 3 are skipped
	''' throughout.
	''' </summary>
	Public Function notifyAccountManagers(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then
			Return response
		End If

		Dim header As ASObject = parms("header")
		Dim items As Array = DirectCast(parms("items"), Array)

		Dim recipients As New Hashtable
		Dim forecastKeys As New Hashtable

		Dim recipientKeys As Hashtable
		Dim strKeys As String = "0"

		Try
			For Each item As ASObject In items
				If u.OverrideBlank(item("ReviewComplete"), 0, "") = 3 Then
					Continue For
				End If

				Dim detailKey As Long = 0
				' The key is read through OverrideNull and CStr, and a value that fails to parse
				' contributes 0 to the key list.
				Long.TryParse(CStr(u.OverrideNull(item("ForecastDetailKey"), 0)), detailKey)
				strKeys &= ", " & detailKey

				Dim email As String = u.OverrideBlank(item("AccountManagerEmail"), "")
				Dim amKey As Long = u.OverrideBlank(item("AccountManagerKey"), 0, "")
				' Despite the table's name, these are account manager keys. Each distinct one
				' receives one notification after the emails.
				If amKey > 0 Then forecastKeys(amKey) = True

				' Counts lines per recipient and per Type. Two "Project" lines and one "Retainer"
				' line for the same address give that address {Project: 2, Retainer: 1}.
				If email.Length > 0 Then
					If Not recipients.ContainsKey(email) Then recipients.Add(email, New Hashtable)
					recipientKeys = DirectCast(recipients(email), Hashtable)
					If Not recipientKeys.ContainsKey(item("Type")) Then recipientKeys.Add(item("Type"), 0)
					recipientKeys(item("Type")) += 1
				End If
			Next

			Dim emailText As String = ""
			Dim tokenEmail As New EmailV2(companyKey, userKey)

			Dim tokens As New ASObject

			With tokenEmail
				tokens("forecastName") = header("ForecastName")
				tokens("startMonth") = u.OverrideBlank(header("StartMonth"), 1, "")
				tokens("startYear") = u.OverrideBlank(header("StartYear"))

				' The subject is the forecast name followed by a localized suffix, and it is
				' shared by every recipient.
				Dim subject As String = header("ForecastName") & .localizeSubject("|36825| - Please Review|", GALTEVIO.Framework.EmailV2.EmailType.Forecast)

				For Each de As DictionaryEntry In recipients
					tokens("types") = de.Value
					' The same tokens object is reused; only "types" changes per recipient. A mail
					' is sent only when rendering returns a positive key.
					Dim emailKey As Integer = .processEmailPage(GALTEVIO.Framework.EmailV2.EmailType.Forecast, CLng(header("ForecastKey")), Nothing, True, tokens)
					If emailKey > 0 Then
						' Clears the previous recipient's settings so each mail goes to a single
						' address.
						.clearAll(False)
						.fromAddress = userEmail
						.subject = subject
						.addTo(de.Key, "")

						.sendMail("", "", 0, emailKey, 0, True, True)
					End If
				Next
			End With


		Catch ex As Exception
			' An exception stops the remaining emails, but the notifications and status update
			' below still run.
			appendError(ex.Message, "row", "", "")
		End Try

		For Each de As DictionaryEntry In forecastKeys
			' Each notification carries the header's ForecastKey and one account manager key.
			u.notificationApprovalAvailable(companyKey, userKey, NotificationType.Forecast, u.OverrideBlank(header("ForecastKey"), 0, ""), Convert.ToInt64(de.Key), "")
		Next

		' update the forecastdetail so it can be approved
		Dim sqlText As String = "update tForecastDetail set ReviewComplete = 2 "
		sqlText &= " where ForecastDetailKey in ( " & strKeys & ")"
		' Lines whose stored status is already 3 stay at 3, even if the client's copy showed a
		' different value.
		sqlText &= " and ReviewComplete <> 3 "
		sql.RemoveParameters(False)
		sql.ExecNonQuery(CommandType.Text, sqlText, True)

		Return setResponse()
	End Function

#Region "Import"
	''' <summary>
	''' Has an empty body, so it returns False, the default value of a Boolean function.
	''' </summary>
	Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport

	End Function

	''' <summary>
	''' Has an empty body, so it returns False, as prepImport does.
	''' </summary>
	Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData

	End Function
#End Region


End Class
End Namespace
