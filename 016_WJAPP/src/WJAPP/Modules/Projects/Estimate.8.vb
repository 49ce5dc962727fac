' Server-side request handlers for editing an estimate, each taking an ASObject request and
' returning an ASObject response. Every handler follows the same order: initRequest, read
' EstimateKey, checkAccess on tEstimate, then database work, then setResponse. Read handlers put
' rows and tables into the shared data collection under fixed keys. Update handlers send the
' posted values to a stored procedure. Before each command, RemoveParameters is called so that
' parameters from the previous command do not carry into the next one.
Imports GALTEVIO.Framework
Imports GALTEVIO.Web
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Projects
	Partial Public Class Estimate : Inherits TransactionEntryBase : Implements IValidation
		Private estimate As Object, estimateUser As Array, estimateService As Array
		Private estimateTask As Array
		Private estimateNotify As Array
		Private estimateProject As Array, estimateTaskLaborLevel As Array, estimateTaskLaborTitle As Array
		Private estimateTitle As Array
		Private service As Array
		''' <summary>
		''' Saves the name, description and show-on-estimate flag for one task of the estimate; the
		''' task arrives as a nested ASObject under the "task" key.
		''' </summary>
		Public Function updateTask(ByVal request As ASObject) As ASObject
			' When initRequest fails, the current response is returned as is and no access check
			' or database call is made.
			If Not (initRequest(request, True)) Then Return response
			estimateKey = u.OverrideBlank(parms.Item("EstimateKey"), 0)
			' The access check runs before any parameter is bound, so a denied caller reaches no
			' stored procedure.
			If Not checkAccess("tEstimate", estimateKey) Then Return setResponseAccessDenied()
			Dim task As ASObject = parms.Item("task")
			d.RemoveParameters()
			d.AddParameter("@EstimateKey", estimateKey)
			d.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(task.Item("TaskKey"), 0))
			d.AddParameter("@TaskName", u.OverrideBlank(task.Item("TaskName"), ""))
			d.AddParameter("@Description", u.DBValue(task.Item("Description")))
			d.AddParameter("@ShowDescOnEst", u.OverrideBlank(task.Item("ShowDescOnEst"), 0, ""))
			d.ExecNonQuery(CommandType.StoredProcedure, "sptEstimateUpdateTask", True)

			Return setResponse()
		End Function

		''' <summary>
		''' Loads everything the labor editing screen needs: one multi-result call to
		''' sptEstimateGetAllDetails, then the task labor detail in a second call.
		''' </summary>
		Public Function getLaborData2(ByVal request As ASObject) As ASObject
			Dim ds As DataSet
			Dim row As DataRow
			Dim obj As ASObject

			If Not initRequest(request, True) Then Return response
			estimateKey = u.OverrideBlank(parms("EstimateKey"), 0)
			' Unlike the other handlers here, this access check also passes the "prjeditestimate"
			' right name.
			If Not checkAccess("tEstimate", estimateKey, "prjeditestimate") Then Return setResponseAccessDenied()

			Dim perm As String = "adminviewcostrate,prjeditestimaterates,quote_edit,purch_editpo,media_editio,media_editbc,prjunappestimate,adminUserSettings"
			Dim cust As String = "Customizations,RequireItems,RequireTasks,RequireClasses,UseClass"
			Dim settings As String = "EstShowCostRate,EstShowServiceCode"
			packageSetup(data, "", perm, cust, "estimateEdit", "")

			' estimate and User and Services and Tasks and notifies and rates
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@EstimateKey", estimateKey)
			d.AddParameter("@ProjectKey", 0)
			d.AddParameter("@CampaignKey", 0)
			d.AddParameter("@LeadKey", 0)
			' Only EstimateKey identifies the estimate here; ProjectKey, CampaignKey and LeadKey
			' are sent as zero.
			ds = d.ExecuteDataset("sptEstimateGetAllDetails")
			' Rows(0) raises IndexOutOfRangeException if the first result set comes back empty, so
			' a missing estimate fails here rather than returning an empty object.
			row = ds.Tables(0).Rows(0)
			obj = New ASObject
			obj = u.getASObjectFromDataRow(row)
			data.Add("estimate", obj)
			' Result sets are mapped purely by position from 1 to 18. If the procedure adds, drops
			' or reorders a result set, every key from that point on gets the wrong table.
			data.Add("estimateTaskLaborSummary", ds.Tables(1))
			data.Add("estimateTaskLaborSummary2", ds.Tables(2))
			data.Add("estimateService", ds.Tables(3))
			data.Add("estimateUser", ds.Tables(4))
			data.Add("estimateTask", ds.Tables(5))
			data.Add("estimateTaskLabor", ds.Tables(6))
			data.Add("estimateTaskExpense", ds.Tables(7))
			data.Add("estimateNotify", ds.Tables(8))
			' The same DataTable instance is stored under both "task" and "task2", so a change
			' made through one key shows through the other.
			data.Add("task", ds.Tables(9))
			data.Add("task2", ds.Tables(9))
			data.Add("address", ds.Tables(10))
			data.Add("campaignSegment", ds.Tables(11))
			data.Add("estimateTemplate", ds.Tables(12))
			data.Add("estimateProject", ds.Tables(13))
			data.Add("estimateTaskLaborLevel", ds.Tables(14))
			data.Add("order", ds.Tables(15))
			data.Add("estimateTaskLaborTitle", ds.Tables(16))
			data.Add("estimateTitle", ds.Tables(17))
			data.Add("segmentTitleCartesianProduct", ds.Tables(18))

			' get task labor detail
			d.RemoveParameters()
			d.AddParameter("@EstimateKey", estimateKey)
			' Zero is passed for TaskKey and CampaignSegmentKey instead of a specific task or
			' segment.
			d.AddParameter("@TaskKey", 0)
			d.AddParameter("@CampaignSegmentKey", 0)
			Dim tbl As DataTable = d.ExecuteDataTable("sptEstimateTaskLaborGetDetail")
			data.Add("estimateTaskLaborDetail", tbl)

			Return setResponse()
		End Function

		''' <summary>
		''' For one task and service pair on the estimate, returns the service row, the task's ID
		''' and name, one existing labor row and the rate-level rows.
		''' </summary>
		Public Function getLaborLevelData(ByVal request As ASObject) As ASObject
			Dim result As String
			Dim ds As DataSet
			Dim row As DataRow
			Dim obj As ASObject
			Dim taskKey As Int64, ServiceKey As Int64

			If Not (initRequest(request, True)) Then Return response
			estimateKey = u.OverrideBlank(parms.Item("EstimateKey"), 0)
			If Not checkAccess("tEstimate", estimateKey) Then Return setResponseAccessDenied()
			' TaskKey and ServiceKey fall back to 0 when they are blank in the request; the same
			' keys drive every query below.
			taskKey = u.OverrideBlank(parms.Item("TaskKey"), 0)
			ServiceKey = u.OverrideBlank(parms.Item("ServiceKey"), 0)
			result = ""

			Dim perm As String = "adminviewcostrate,prjeditestimaterates"
			packageSetup(data, "", perm)

			'get service info
			d.RemoveParameters()
			d.AddParameter("@ServiceKey", ServiceKey)
			row = d.ExecuteDataRow(CommandType.StoredProcedure, "sptServiceGet")
			obj = New ASObject
			obj = u.getASObjectFromDataRow(row)
			data.Add("service", obj)

			'get task info
			result = "select TaskID, TaskName from tTask (nolock) where TaskKey = " & taskKey
			d.RemoveParameters()
			row = d.ExecuteDataRow(CommandType.Text, result)
			obj = New ASObject
			obj = u.getASObjectFromDataRow(row)
			data.Add("task", obj)

			'get task service info
			result = "select top 1 * from tEstimateTaskLabor (nolock) where EstimateKey = " & estimateKey & " and TaskKey = " & taskKey & " and ServiceKey = " & ServiceKey
			d.RemoveParameters()
			row = d.ExecuteDataRow(CommandType.Text, result)
			obj = New ASObject
			obj = u.getASObjectFromDataRow(row)
			data.Add("taskService", obj)

			d.RemoveParameters()
			d.AddParameter("@EstimateKey", estimateKey)
			d.AddParameter("@TaskKey", taskKey)
			d.AddParameter("@ServiceKey", ServiceKey)
			ds = d.ExecuteDataset("sptEstimateTaskLaborLevelGet")
			data.Add("estimateTaskLaborLevel", ds.Tables(0))

			Return setResponse()
		End Function

		''' <summary>
		''' Saves one rate-level row for a task and service, then requests a rollup.
		''' </summary>
		Public Function updateLaborLevelData(ByVal request As ASObject) As ASObject
			Dim taskKey As Int64, serviceKey As Int64

			If Not (initRequest(request, True)) Then Return response
			estimateKey = u.OverrideBlank(parms("EstimateKey"), 0)
			If Not checkAccess("tEstimate", estimateKey) Then Return setResponseAccessDenied()
			Dim laborLevelData As ASObject = CType(parms.Item("laborLevelData"), ASObject)
			' Only element 0 of updatedItems is read. If the client sends three edited rows, the
			' other two are not saved by this call.
			Dim laborLevel As ASObject = CType(laborLevelData.Item("updatedItems")(0), ASObject)
			taskKey = u.OverrideBlank(parms.Item("TaskKey"), 0)
			serviceKey = u.OverrideBlank(parms.Item("ServiceKey"), 0)

			d.RemoveParameters()
			d.AddParameter("@EstimateKey", SqlDbType.Int, 16, estimateKey)
			d.AddParameter("@TaskKey", SqlDbType.Int, 16, taskKey)
			d.AddParameter("@ServiceKey", SqlDbType.Int, 16, serviceKey)
			d.AddParameter("@RateLevel", SqlDbType.Int, 16, u.OverrideBlank(laborLevel.Item("RateLevel"), 0, ""))
			d.AddParameter("@Hours", u.OverrideBlank(laborLevel.Item("Hours"), 0.0, "", 3))
			d.AddParameter("@Rate", u.OverrideBlank(laborLevel.Item("Rate"), 0.0, "", 4))
			' This handler always sends DoRollup as 1.
			d.AddParameter("@DoRollup", 1)
			d.ExecNonQuery(CommandType.StoredProcedure, "sptEstimateTaskLaborLevelUpdate", True)
			Return setResponse()
		End Function

		''' <summary>
		''' Saves the labor cost and comments for one task and service pair. IncludeCost controls
		''' whether a cost is written at all.
		''' </summary>
		Public Function updateLaborCostComments(ByVal request As ASObject) As ASObject
			Dim laborData As ASObject, includeCost As Integer

			If Not (initRequest(request, True)) Then Return response
			estimateKey = u.OverrideBlank(parms.Item("EstimateKey"), 0)
			If Not checkAccess("tEstimate", estimateKey) Then Return setResponseAccessDenied()
			laborData = CType(parms.Item("laborData"), ASObject)
			' CInt throws InvalidCastException if IncludeCost holds text that is not numeric.
			includeCost = CInt(u.OverrideBlank(parms.Item("IncludeCost"), 0))

			d.RemoveParameters()
			d.AddParameter("@EstimateKey", estimateKey)
			d.AddParameter("@TaskKey", SqlDbType.Int, 16, u.DBValue(laborData.Item("TaskKey"), 0))
			d.AddParameter("@ServiceKey", SqlDbType.Int, 16, u.DBValue(laborData.Item("ServiceKey"), 0))
			' Only a value of exactly 1 sends a cost. For example, IncludeCost 0 or 2 both send
			' DBNull for @Cost.
			If includeCost = 1 Then
				d.AddParameter("@Cost", u.OverrideBlank(laborData.Item("Cost"), 0.0, "", 4))
			Else
				d.AddParameter("@Cost", DBNull.Value)
			End If
			d.AddParameter("@Comments", u.DBValue(u.OverrideBlank(laborData.Item("Comments"), "")))
			d.ExecNonQuery(CommandType.StoredProcedure, "sptEstimateTaskLaborUpdateCost", True)
			Return setResponse()
		End Function

		''' <summary>
		''' Same lookups as getLaborLevelData, plus the tEstimate row itself and the title rows
		''' returned by sptEstimateTaskLaborTitleGet.
		''' </summary>
		Public Function getLaborTitleData(ByVal request As ASObject) As ASObject
			Dim perm, result As String
			Dim row As DataRow
			Dim obj As ASObject
			Dim taskKey As Int64, ServiceKey As Int64

			If Not (initRequest(request, True)) Then Return response
			estimateKey = u.OverrideBlank(parms.Item("EstimateKey"), 0)
			If Not checkAccess("tEstimate", estimateKey) Then Return setResponseAccessDenied()
			taskKey = u.OverrideBlank(parms.Item("TaskKey"), 0)
			ServiceKey = u.OverrideBlank(parms.Item("ServiceKey"), 0)

			perm = "adminviewcostrate,prjeditestimaterates"
			packageSetup(data, "", perm)
			result = ""

			result = "select * from tEstimate (nolock) where EstimateKey = " & estimateKey
			d.RemoveParameters()
			row = d.ExecuteDataRow(CommandType.Text, result)
			obj = New ASObject
			obj = u.getASObjectFromDataRow(row)
			data.Add("estimate", obj)

			d.RemoveParameters()
			d.AddParameter("@ServiceKey", ServiceKey)
			row = d.ExecuteDataRow(CommandType.StoredProcedure, "sptServiceGet")
			obj = New ASObject
			obj = u.getASObjectFromDataRow(row)
			data.Add("service", obj)

			result = "select TaskID, TaskName from tTask (nolock) where TaskKey = " & taskKey
			d.RemoveParameters()
			row = d.ExecuteDataRow(CommandType.Text, result)
			obj = New ASObject
			obj = u.getASObjectFromDataRow(row)
			data.Add("task", obj)

			result = "select top 1 * from tEstimateTaskLabor (nolock) where EstimateKey = " & estimateKey & " and TaskKey = " & taskKey & " and ServiceKey = " & ServiceKey
			d.RemoveParameters()
			row = d.ExecuteDataRow(CommandType.Text, result)
			obj = New ASObject
			obj = u.getASObjectFromDataRow(row)
			data.Add("taskService", obj)

			d.RemoveParameters()
			d.AddParameter("@EstimateKey", estimateKey)
			d.AddParameter("@TaskKey", taskKey)
			d.AddParameter("@ServiceKey", ServiceKey)
			Dim result2 As DataTable = d.ExecuteDataTable("sptEstimateTaskLaborTitleGet")
			data.Add("estimateTaskLaborTitle", result2)

			Return setResponse()
		End Function

		''' <summary>
		''' Saves one title row for a task and service. As in updateLaborLevelData, only the first
		''' entry of updatedItems is used, and DoRollup is always 1.
		''' </summary>
		Public Function updateLaborTitleData(ByVal request As ASObject) As ASObject
			Dim taskKey As Int64, ServiceKey As Int64

			If Not (initRequest(request, True)) Then Return response
			estimateKey = u.OverrideBlank(parms("EstimateKey"), 0)
			If Not checkAccess("tEstimate", estimateKey) Then Return setResponseAccessDenied()
			Dim laborTitleData As ASObject = CType(parms.Item("laborTitleData"), ASObject)
			Dim laborTitle As ASObject = CType(laborTitleData.Item("updatedItems")(0), ASObject)
			taskKey = u.OverrideBlank(parms.Item("TaskKey"), 0)
			ServiceKey = u.OverrideBlank(parms.Item("ServiceKey"), 0)

			d.RemoveParameters()
			d.AddParameter("@EstimateKey", SqlDbType.Int, 16, estimateKey)
			d.AddParameter("@TaskKey", SqlDbType.Int, 16, taskKey)
			d.AddParameter("@ServiceKey", SqlDbType.Int, 16, ServiceKey)
			d.AddParameter("@TitleKey", SqlDbType.Int, 16, u.OverrideBlank(laborTitle.Item("TitleKey"), 0, ""))
			d.AddParameter("@Hours", u.OverrideBlank(laborTitle.Item("Hours"), 0.0, "", 3))
			d.AddParameter("@Rate", u.OverrideBlank(laborTitle.Item("Rate"), 0.0, "", 4))
			' Unlike the level update, this one also sends Gross and Cost, so the client must post
			' both fields on the title row.
			d.AddParameter("@Gross", u.OverrideBlank(laborTitle.Item("Gross"), 0.0, "", 2))
			d.AddParameter("@Cost", u.OverrideBlank(laborTitle.Item("Cost"), 0.0, "", 4))
			d.AddParameter("@DoRollup", 1)
			d.ExecNonQuery(CommandType.StoredProcedure, "sptEstimateTaskLaborTitleUpdate", True)

			Return setResponse()
		End Function

		''' <summary>
		''' Copies the estimate and returns the new estimate's key in response("key"); access is
		''' checked against the source estimate.
		''' </summary>
		Public Function copyEstimate(ByVal request As ASObject) As ASObject
			If Not (initRequest(request, True)) Then Return response
			estimateKey = u.OverrideBlank(parms.Item("EstimateKey"), 0)
			If Not checkAccess("tEstimate", estimateKey) Then Return setResponseAccessDenied()

			d.RemoveParameters()
			d.AddParameter("@EstimateKey", SqlDbType.Int, estimateKey)
			d.AddParameter("@UserKey", SqlDbType.Int, userKey)
			' The output parameter must be registered before ExecNonQuery and read with
			' GetIdentity only after it.
			d.AddIdentity("@oIdentity")
			d.ExecNonQuery("sptEstimateCopy")
			' From here on, estimateKey holds the copy's key rather than the source's.
			estimateKey = d.GetIdentity("@oIdentity")
			response("key") = estimateKey

			Return setResponse()
		End Function

		''' <summary>
		''' Chooses which rate lists to load from the estimate settings posted by the client under
		''' "estimate", not from the database copy. Estimate default rates are always loaded; at
		''' most one of service, user or title rates is added.
		''' </summary>
		Public Function getLaborRateData(ByVal request As ASObject) As ASObject
			Dim row As DataRow
			Dim result As String
			Dim result2 As DataTable
			' This local estimate hides the class field of the same name for the rest of the
			' method.
			Dim estimate As ASObject
			Dim estType As Integer
			Dim projectKey, projTemplateKey As Int64
			Dim useTitle As Integer

			If Not initRequest(request, True) Then Return response

			estimateKey = u.OverrideBlank(parms.Item("EstimateKey"), 0)
			If Not checkAccess("tEstimate", estimateKey) Then Return setResponseAccessDenied()
			estimate = CType(parms.Item("estimate"), ASObject)
			estType = CInt(u.OverrideBlank(estimate.Item("EstType"), 0))
			useTitle = CInt(u.OverrideBlank(estimate.Item("UseTitle"), 0))
			projectKey = u.OverrideBlank(estimate.Item("ProjectKey"), 0)

			Dim leadKey As Int64 = u.OverrideBlank(estimate.Item("LeadKey"), 0)
			' Assigning Nothing to an Int64 gives 0, so projTemplateKey stays 0 unless a lead with
			' a template project is found.
			projTemplateKey = Nothing
			If leadKey > 0 Then
				result = "select TemplateProjectKey"
				result &= " from tLead (nolock) "
				result &= " where LeadKey = " & leadKey
				d.RemoveParameters()
				row = d.ExecuteDataRow(CommandType.Text, result)
				' Populated is checked before reading the row, so an unknown LeadKey leaves
				' projTemplateKey at 0.
				If d.Populated Then
					projTemplateKey = u.OverrideNull(row("TemplateProjectKey"), 0)
				End If
			End If
			' UseTitle overrides EstType. For example, EstType 3 with UseTitle 1 becomes 7, so
			' title rates are loaded instead of user rates.
			If useTitle = 1 Then
				estType = 7
			End If

			Dim perm As String = "adminviewcostrate,prjeditestimaterates"
			Dim settings As String = "EstShowCostRate,EstShowServiceCode"
			packageSetup(data, "", perm, "", "estimateEdit")

			'get estimate rates
			d.RemoveParameters()
			d.AddParameter("@EstimateKey", estimateKey)
			result2 = d.ExecuteDataTable("sptEstimateGetDefaultRates")
			data.Add("estimateRates", result2)

			'get service rates
			If estType = 4 Or estType = 2 Or estType = 5 Then
				d.RemoveParameters()
				d.AddParameter("@CompanyKey", companyKey)
				d.AddParameter("@ProjectKey", u.OverrideBlank(estimate.Item("ProjectKey"), 0, ""))
				d.AddParameter("@CampaignKey", u.OverrideBlank(estimate.Item("CampaignKey"), 0, ""))
				d.AddParameter("@LeadKey", u.OverrideBlank(estimate.Item("LeadKey"), 0, ""))
				d.AddParameter("@InitialList", 0)
				d.AddParameter("@EstimateKey", estimateKey)
				result2 = d.ExecuteDataTable("sptEstimateServiceGetListDORLEMEX")
				data.Add("serviceRates", result2)
			End If

			'get user rates
			If estType = 3 Then
				d.RemoveParameters()
				' The team list is requested with EstimateKey 0, so it depends only on the project
				' key.
				d.AddParameter("@EstimateKey", 0)
				' A lead's template project takes priority over the estimate's project. For
				' example, LeadKey 12 with TemplateProjectKey 40 lists project 40's team even when
				' the estimate's ProjectKey is 5.
				If projTemplateKey > 0 Then
					d.AddParameter("@ProjectKey", projTemplateKey)
				Else
					d.AddParameter("@ProjectKey", projectKey)
				End If
				result2 = d.ExecuteDataTable("sptProjectTeamList")
				data.Add("userRates", result2)
			End If

			' title rates
			If estType = 7 Then
				d.RemoveParameters()
				d.AddParameter("@CompanyKey", companyKey)
				d.AddParameter("@ProjectKey", u.OverrideBlank(estimate.Item("ProjectKey"), 0, ""))
				d.AddParameter("@CampaignKey", u.OverrideBlank(estimate.Item("CampaignKey"), 0, ""))
				d.AddParameter("@EstimateKey", estimateKey)
				result2 = d.ExecuteDataTable("sptEstimateGetTitleRates")
				data.Add("titleRates", result2)
			End If

			Return setResponse()
		End Function

	End Class

End Namespace
