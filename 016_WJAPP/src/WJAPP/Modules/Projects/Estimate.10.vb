' Server-side handlers for estimates. addEstimate creates an estimate under a project, campaign or
' lead: it reads defaults from sptEstimateGetAllDetails and inserts through sptEstimateInsert.
' When that succeeds it runs follow-up steps, which are the title flag, schedule task assignment,
' event logs and estimateUpdatedRTN. When the company preferences allow, it then runs a tax
' calculation through getAvalaraTaxes. getEstimateSettingsData gathers lookup lists and flags for
' editing an existing estimate. Both handlers start with initRequest and finish with setResponse,
' and they put their output into data. Every database call is preceded by RemoveParameters, so
' parameters from the previous call are not sent again.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Projects
Partial Public Class Estimate
	Inherits GALTEVIO.Framework.TransactionEntryBase
	Implements GALTEVIO.Framework.IValidation

	''' <summary>
	''' Creates one estimate and returns its new key as EstimateKey. On any failure the key stays 0,
	''' and the later schedule and tax steps are skipped because they require a positive key.
	''' </summary>
	Public Function addEstimate(ByVal request As ASObject) As ASObject
		' If initRequest fails, the prepared response is returned and nothing is read or written.
		If Not initRequest(request, True, False) Then Return response

		' At most these three keys are meant to name an owner. Later logging checks each one with
		' > 0, so a key of 0 means that owner type gets no event.
		Dim projectKey As Int64 = u.OverrideBlank(parms("ProjectKey"), 0)
		Dim campaignKey As Int64 = u.OverrideBlank(parms("CampaignKey"), 0)
		Dim leadKey As Int64 = u.OverrideBlank(parms("LeadKey"), 0)

		Dim estType As Int32 = u.OverrideBlank(parms("EstType"), 0)
		Dim estimateName As String = u.OverrideBlank(parms("EstimateName"), "")

		Dim internalApprover As Int64 = u.OverrideBlank(parms("InternalApprover"), 0)
		Dim externalApprover As Int64 = u.OverrideBlank(parms("ExternalApprover"), 0)
		Dim internalDueDate As String = u.OverrideBlank(parms("InternalDueDate"), "")
		Dim externalDueDate As String = u.OverrideBlank(parms("ExternalDueDate"), "")
		Dim changeOrder As Int64 = u.OverrideBlank(parms("ChangeOrder"), 0)
		Dim pullFromSchedule As Int64 = u.OverrideBlank(parms("PullFromSchedule"), 0)
		Dim deliveryDate As String = u.OverrideBlank(parms("DeliveryDate"), "")
		Dim deliveryDateRequired As Boolean = u.OverrideBlank(parms("DeliveryDateRequired"), False)
		' Both tax preferences are read once here. The automatic tax step near the end runs only
		' when AvalaraEnabled is nonzero and AvalaraDisableAutoCalculate is not set.
		Dim avalaraEnabled As Int64 = u.OverrideBlank(f.GetPreference(companyKey, "AvalaraEnabled"), 0)
		
		Dim isIncludedInForecast As Int32 = u.OverrideBlank(parms("IncludeInForecast"), 0)

		Dim disableAutoCalculate As Boolean = False
		Dim avaResp As New ASObject
		disableAutoCalculate = u.OverrideBlank(f.GetPreference(companyKey, "AvalaraDisableAutoCalculate"), False)

		d.RemoveParameters()
		d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
		d.AddParameter("@EstimateKey", SqlDbType.Int, 16, 0)
		d.AddParameter("@ProjectKey", SqlDbType.Int, 16, projectKey)
		d.AddParameter("@CampaignKey", SqlDbType.Int, 16, campaignKey)
		d.AddParameter("@LeadKey", SqlDbType.Int, 16, leadKey)
		d.AddParameter("@AllDetails", SqlDbType.Int, 16, -1)
		' Only the first row of the first table is used. It supplies layout, template, tax,
		' contact, address, UseTitle and PlanningProject values, so the query must return at least
		' one row.
		Dim ds As DataSet = d.ExecuteDataset("sptEstimateGetAllDetails")
		Dim dt As DataTable = ds.Tables(0)

		Dim estimateKey As Int64 = 0
		Dim estimateNumber As String = estimateName
		Dim estimateRevision As String = ""
		Dim estimateDate As String = Now.ToShortDateString
		Dim DeliveryDate1 As String = deliveryDate

		' Only when deliveryDateRequired is set is today's short date offered as the fallback for
		' the delivery date. Otherwise the requested value is passed through unchanged.
		If deliveryDateRequired Then DeliveryDate1 = u.OverrideBlank(deliveryDate, Now.ToShortDateString)

		Dim EstimateRevision1 As Int64 = 0
		Dim estType1 = estType
		Dim estDescription As String = ""
		' These values come from the details row rather than from the request, so the new estimate
		' inherits the owner's layout, template, taxes, contact and address.
		Dim layoutKey As Int64 = u.OverrideNull(dt.Rows(0)("LayoutKey"), 0)
		Dim estimateTemplateKey As Int64 = u.OverrideNull(dt.Rows(0)("EstimateTemplateKey"), 0)
		Dim salesTaxKey As Int64 = u.OverrideNull(dt.Rows(0)("SalesTaxKey"), 0)
		Dim salesTax2Key As Int64 = u.OverrideNull(dt.Rows(0)("SalesTax2Key"), 0)
		Dim laborTaxable As Int16 = u.OverrideNull(dt.Rows(0)("LaborTaxable"), 0)
		Dim ChangeOrder1 As Int16 = changeOrder
		Dim internalapprover1 As Int64 = internalApprover
		Dim internalduedate1 As String = internalDueDate
		Dim externalapprover1 As Int64 = externalApprover
		Dim externalduedate1 As String = externalDueDate
		' Fixed starting values for the insert: no contingency, single quantity off, approved
		' quantity 1, Expense1 "Option1", and every other expense and user-defined field empty.
		Dim Contingency1 As Double = 0
		Dim multipleQty1 As Int16 = 0
		Dim approvedQty1 As Int64 = 1
		Dim expense1 As String = "Option1"
		Dim expense2 As String = ""
		Dim expense3 As String = ""
		Dim expense4 As String = ""
		Dim expense5 As String = ""
		Dim expense6 As String = ""
		Dim userdefined1 As String = ""
		Dim userdefined2 As String = ""
		Dim userdefined3 As String = ""
		Dim userdefined4 As String = ""
		Dim userdefined5 As String = ""
		Dim userdefined6 As String = ""
		Dim userdefined7 As String = ""
		Dim userdefined8 As String = ""
		Dim userdefined9 As String = ""
		Dim userdefined10 As String = ""
		Dim primaryContactKey = u.OverrideNull(dt.Rows(0)("PrimaryContactKey"), 0)
		Dim addressKey  = u.OverrideNull(dt.Rows(0)("AddressKey"), 0)
		Dim useTitle As Int64 = u.OverrideNull(dt.Rows(0)("UseTitle"), 0)
		Dim planningProject As Int64 = u.OverrideNull(dt.Rows(0)("PlanningProject"), 0)

		
		d.RemoveParameters()
		d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(projectKey))
		d.AddParameter("@CampaignKey", SqlDbType.Int, 16, u.DBValue(campaignKey))
		d.AddParameter("@LeadKey", SqlDbType.Int, 16, u.DBValue(leadKey))
		' @EstimateName receives the requested name, and @EstimateNumber receives
		' estimateRevision, which is an empty string here.
		d.AddParameter("@EstimateName", u.DBValue(estimateNumber))
		d.AddParameter("@EstimateNumber", SqlDbType.VarChar, 50, u.DBValue(estimateRevision))
		d.AddParameter("@EstimateDate", SqlDbType.SmallDateTime, 16, u.DBValue(estimateDate))
		d.AddParameter("@DeliveryDate", SqlDbType.SmallDateTime, 16, u.DBValue(DeliveryDate1))
		d.AddParameter("@Revision", SqlDbType.Int, 16, u.DBValue(EstimateRevision1))
		d.AddParameter("@EstType", SqlDbType.SmallInt, 16, u.DBValue(estType1))
		d.AddParameter("@EstDescription", u.DBValue(estDescription))
		d.AddParameter("@LayoutKey", SqlDbType.Int, 16, u.DBValue(layoutKey))
		d.AddParameter("@EstimateTemplateKey", SqlDbType.Int, 16, u.DBValue(estimateTemplateKey))
		d.AddParameter("@PrimaryContactKey", SqlDbType.Int, 16, u.DBValue(primaryContactKey))
		d.AddParameter("@AddressKey", SqlDbType.Int, 16, u.DBValue(addressKey))
		d.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, u.DBValue(salesTaxKey))
		d.AddParameter("@SalesTax2Key", SqlDbType.Int, 16, u.DBValue(salesTax2Key))
		d.AddParameter("@LaborTaxable", SqlDbType.TinyInt, 16, u.DBValue(laborTaxable))
		d.AddParameterDec("@Contingency", u.DBValue(Contingency1))
		d.AddParameter("@ChangeOrder", SqlDbType.TinyInt, 16, u.DBValue(ChangeOrder1))
		d.AddParameter("@InternalApprover", SqlDbType.Int, 16, u.DBValue(internalapprover1))
		d.AddParameter("@InternalDueDate", SqlDbType.SmallDateTime, 16, u.DBValue(internalduedate1))
		d.AddParameter("@ExternalApprover", SqlDbType.Int, 16, u.DBValue(externalapprover1))
		d.AddParameter("@ExternalDueDate", SqlDbType.SmallDateTime, 16, u.DBValue(externalduedate1))
		d.AddParameter("@MultipleQty", SqlDbType.TinyInt, 16, u.DBValue(multipleQty1))
		d.AddParameter("@ApprovedQty", SqlDbType.SmallInt, 16, u.DBValue(approvedQty1))
		d.AddParameter("@Expense1", SqlDbType.VarChar, 100, u.DBValue(expense1))
		d.AddParameter("@Expense2", SqlDbType.VarChar, 100, u.DBValue(expense2))
		d.AddParameter("@Expense3", SqlDbType.VarChar, 100, u.DBValue(expense3))
		d.AddParameter("@Expense4", SqlDbType.VarChar, 100, u.DBValue(expense4))
		d.AddParameter("@Expense5", SqlDbType.VarChar, 100, u.DBValue(expense5))
		d.AddParameter("@Expense6", SqlDbType.VarChar, 100, u.DBValue(expense6))
		d.AddParameter("@EnteredBy", SqlDbType.Int, 16, userKey)
		d.AddParameter("@UserDefined1", SqlDbType.VarChar, 250, u.DBValue(userdefined1))
		d.AddParameter("@UserDefined2", SqlDbType.VarChar, 250, u.DBValue(userdefined2))
		d.AddParameter("@UserDefined3", SqlDbType.VarChar, 250, u.DBValue(userdefined3))
		d.AddParameter("@UserDefined4", SqlDbType.VarChar, 250, u.DBValue(userdefined4))
		d.AddParameter("@UserDefined5", SqlDbType.VarChar, 250, u.DBValue(userdefined5))
		d.AddParameter("@UserDefined6", SqlDbType.VarChar, 250, u.DBValue(userdefined6))
		d.AddParameter("@UserDefined7", SqlDbType.VarChar, 250, u.DBValue(userdefined7))
		d.AddParameter("@UserDefined8", SqlDbType.VarChar, 250, u.DBValue(userdefined8))
		d.AddParameter("@UserDefined9", SqlDbType.VarChar, 250, u.DBValue(userdefined9))
		d.AddParameter("@UserDefined10", SqlDbType.VarChar, 250, u.DBValue(userdefined10))
		d.AddParameter("@IncludeInForecast", SqlDbType.TinyInt, 16, isIncludedInForecast)
		' The identity output parameter is read back after the insert to obtain the new
		' EstimateKey.
		d.AddIdentity("@oIdentity")
		d.ExecNonQuery("sptEstimateInsert")


		' Success needs no database errors and a non-negative return value. A negative return
		' value, for example -2, is reported as error "-2" against "row", and estimateKey stays 0.
		If d.ErrorCount = 0 Then
			If d.ReturnValue < 0 Then
				appendError(CStr(d.ReturnValue), "row", "", "")
			Else
				estimateKey = d.GetIdentity("@oIdentity")

				' UseTitle is not among the insert parameters, so it is copied from the details
				' row by a separate update after the row exists.
				If useTitle = 1 Then
					d.RemoveParameters()
					d.ExecNonQuery(CommandType.Text, "update tEstimate set UseTitle = 1 where EstimateKey = " & estimateKey, True)
				End If

				' For a planning project, tasks are assigned from the schedule to the new estimate
				' using permanent tables.
				If planningProject = 1 And estimateKey > 0 Then
					d.RemoveParameters()
					d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(projectKey))
					d.AddParameter("@EstimateKey", SqlDbType.Int, 16, estimateKey)
					d.AddParameter("@UsePermanentTables", SqlDbType.Int, 16, 1)
					d.ExecNonQuery("sptTaskAssignFromScheduleTemp")
				End If

				'log the events for Project/campaign/opportunity
				Dim name As String = ""
				Dim number As String = ""
				Dim dts As DataTable
				d.RemoveParameters()
				' The estimate number is read back as stored, because the insert passed an empty
				' number, and the log messages below should show the saved value.
				dts = d.ExecuteDataTable(CommandType.Text, "Select EstimateNumber from tEstimate (NOLOCK) Where EstimateKey = " & estimateKey.ToString)
				If d.Populated Then number = u.OverrideBlank(dts.Rows(0)("EstimateNumber"), "")

				' One "Created" event is logged per owner type that has a positive key. Only the
				' campaign event passes campaignKey as the final argument; the project and lead
				' events pass 0.
				If projectKey > 0 Then
					d.RemoveParameters()
					dts = d.ExecuteDataTable(CommandType.Text, "Select ProjectNumber, ProjectName from tProject (NOLOCK) Where ProjectKey = " & projectKey.ToString)
					name = u.OverrideBlank(dts.Rows(0)("ProjectNumber"), "")
					f.LogEvent(companyKey, userKey, "Estimate", estimateKey, "Created", 0, "Estimate " & number & " was added to Project: " & name, name, "", 0)
				End If

				If campaignKey > 0 Then
					d.RemoveParameters()
					dts = d.ExecuteDataTable(CommandType.Text, "Select CampaignID from tCampaign (NOLOCK) Where CampaignKey = " & campaignKey.ToString)
					name = u.OverrideBlank(dts.Rows(0)("CampaignID"), "")
					f.LogEvent(companyKey, userKey, "Estimate", estimateKey, "Created", 0, "Estimate " & number & " was added to Campaign: " & f.GetCampaignName(campaignKey), name, "", campaignKey)
				End If

				If leadKey > 0 Then
					d.RemoveParameters()
					' The lead's display name is the company joined through the lead's ContactKey,
					' and the message text also uses the lead subject.
					dts = d.ExecuteDataTable(CommandType.Text, "Select c.CompanyName from tLead l (NOLOCK) left outer join tCompany c (nolock) on l.ContactKey = c.CompanyKey Where l.LeadKey = " & leadKey.ToString)
					name = u.OverrideBlank(dts.Rows(0)("CompanyName"), "")
					f.LogEvent(companyKey, userKey, "Estimate", estimateKey, "Created", 0, "Estimate " & number & " was added to Opportunity: " & f.GetLeadSubject(leadKey), name, "", 0)
				End If

				' estimateUpdatedRTN runs only after a successful insert, once the flags, task
				' assignment and logging are done.
				estimateUpdatedRTN(estimateKey, False)
			End If
		End If
		' EstimateKey is added even on failure, in which case it is 0.
		data.Add("EstimateKey", estimateKey)

		' This schedule pull depends only on the request's PullFromSchedule flag, independently of
		' the planning-project step above.
		If pullFromSchedule = 1 And estimateKey > 0 Then
			d.RemoveParameters(False)
			d.AddParameter("@ProjectKey", projectKey, 0, 0)
			d.AddParameter("@EstimateKey", estimateKey, 0, 0)
			d.AddParameter("@UsePermanentTables", 1, 0, 0)
			d.ExecNonQuery(CommandType.StoredProcedure, "sptTaskAssignFromScheduleTemp", True)
		End If


		' d.ReturnValue here reflects the most recent database call. The step also needs a created
		' estimate, AvalaraEnabled nonzero and auto-calculation not disabled.
		If d.ReturnValue >= 0 And estimateKey > 0 And avalaraEnabled <> 0 And Not disableAutoCalculate Then
			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@EstimateKey", estimateKey)
			d.AddParameter("@ProjectKey", projectKey)
			d.AddParameter("@CampaignKey", campaignKey)
			d.AddParameter("@LeadKey", leadKey)
			' The saved estimate is re-read with the company key. Its first row becomes
			' estimateObj, and tables 6 and 7 feed the tax request.
			ds = d.ExecuteDataset("sptEstimateGetAllDetails")

			Dim drEst As DataRow = ds.Tables(0).Rows(0)
			Dim estimateObj As New ASObject
			estimateObj = u.getASObjectFromDataRow(drEst, False)
			Dim cAppSession As AppSession = New AppSession("company", CStr(companyKey))
			' This company-level session value holds the comma-wrapped list of estimate keys
			' already taxed by the service.
			Dim estimatesCalculated As String = u.OverrideBlank(cAppSession.getValue("estimatesCalculatedByAvalara", "", ""))
			' Origin and destination addresses come from the saved estimate's campaign, project
			' and address keys, not from the request.
			Dim addrObj As ASObject = getAvalaraAddresses(u.OverrideBlank(estimateObj("CampaignKey"), 0), u.OverrideBlank(estimateObj("ProjectKey"), 0), u.OverrideBlank(estimateObj("AddressKey"), 0))
			Dim fromAddress As ASObject = addrObj("FromAddress")
			Dim toAddress As ASObject = addrObj("ToAddress")
			Dim dontCalc As Boolean = False
			' Each missing address adds its own -703 warning, so two are added when both are
			' missing. The tax call is then skipped, and the estimate is still returned.
			If fromAddress Is Nothing OrElse fromAddress.Count = 0 Then
				appendWarning("-703", "", 0, "")
				dontCalc = True
			End If
			If toAddress Is Nothing OrElse toAddress.Count = 0 Then
				appendWarning("-703", "", 0, "")
				dontCalc = True
			End If
			If Not dontCalc Then

				Dim avaResult As AvaTaxResponse = getAvalaraTaxes(estimateKey, fromAddress, toAddress, ds.Tables(6), ds.Tables(7))
				Dim jSonAva As String
				' The whole service response is serialized with an ISO-style date pattern, and the
				' result is stored below as the estimate's tax data.
				jSonAva = jsonSer.SerializeASObject(avaResult.resp, "yyyy'-'MM'-'dd'T'HH':'mm':'ss")
				' If the response reports hasError, nothing is written and no error is added; the
				' estimate keeps the taxes it was inserted with.
				If Not u.OverrideBlank(avaResult.resp("hasError"), False) Then
					' In the local copy, the second tax is cleared and the service total is placed
					' in SalesTaxAmount. The database update that follows sends only the total.
					estimateObj("SalesTaxKey") = 0
					estimateObj("SalesTaxAmount") = u.OverrideBlank(avaResult.resp("totalTax"), 0.00, "", 2)
					estimateObj("SalesTax2Key") = 0
					estimateObj("SalesTax2Amount") = 0
					estimateObj("TaxableTotal") = u.OverrideBlank(avaResult.resp("totalTax"), 0.00, "", 2)

					d.RemoveParameters(False)
					d.AddParameter("@EstimateKey", estimateKey)
					d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, u.OverrideBlank(avaResult.resp("totalTax"), 0.00, "", 2))
					d.ExecNonQuery("sptEstimateUpdateTaxAvalara")

					'Update AvalaraTaxData column
					d.RemoveParameters(False)
					d.AddParameter("@Entity", SqlDbType.VarChar, 50, "tEstimate")
					d.AddParameter("@EntityKey", SqlDbType.Int, 16, estimateKey)
					' The text parameter's size is set to the JSON length, so the full payload is
					' sent.
					d.AddParameter("@TaxData", SqlDbType.Text, Len(u.OverrideBlank(jSonAva, "")), u.OverrideBlank(jSonAva, ""))
					d.ExecNonQuery("sptAvalaraTaxDataUpdate")

					' The list always begins and ends with a comma, so each key can be matched
					' exactly. Starting from "", key 42 gives ",42,". Adding key 57 then gives
					' ",42,57,", and adding 42 again leaves the list unchanged.
					If estimatesCalculated = "" Then
						estimatesCalculated = "," & estimateKey.ToString & ","
					Else
						If Not estimatesCalculated.Contains("," & estimateKey.ToString & ",") Then
							estimatesCalculated = estimatesCalculated & estimateKey.ToString & ","
						End If
					End If
					cAppSession.setValue("estimatesCalculatedByAvalara", estimatesCalculated, "")
				End If

			End If
		End If
		Return setResponse()
	End Function

	''' <summary>
	''' Returns the data an estimate settings editor needs: package setup, active templates, the
	''' notify list, addresses, PO types and whether title billing may be switched on.
	''' </summary>
	Public Function getEstimateSettingsData(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then Return response

		' estimateKey is a class-level field, not a local variable, so this assignment is visible
		' to other members of Estimate.
		estimateKey = u.OverrideBlank(parms("EstimateKey"), 0)

		' Access is checked against the estimate with the edit right before any data is loaded. A
		' denial returns the access-denied response.
		If Not checkAccess("tEstimate", estimateKey, "prjeditestimate") Then Return setResponseAccessDenied

		' The estimate comes from the caller. It is returned unchanged and supplies the address,
		' client and contact keys for the address list.
		Dim estimateObj As ASObject = parms("estimate")

		Dim packages As String = "adminviewcostrate,prjeditestimaterates,adminsetup_billing"
		Dim settings As String = "Customizations,UseBillingTitles,EnableInvoiceEstimateLayouts,AvalaraEnabled"

		packageSetup(data, "", packages, settings, "estimateEdit", "")

		Dim dt As DataTable
		Dim sql As String

		d.RemoveParameters()
		' Lists only active templates for the company, sorted by name. Each row has key k, label l
		' and ten user-defined labels, with a NULL label returned as ''.
		sql = "select EstimateTemplateKey as k, TemplateName as l "
		sql = sql & " ,isnull(LabelUserDefined1, '') as LabelUserDefined1 "
		sql = sql & " ,isnull(LabelUserDefined2, '') as LabelUserDefined2 "
		sql = sql & " ,isnull(LabelUserDefined3, '') as LabelUserDefined3 "
		sql = sql & " ,isnull(LabelUserDefined4, '') as LabelUserDefined4 "
		sql = sql & " ,isnull(LabelUserDefined5, '') as LabelUserDefined5 "
		sql = sql & " ,isnull(LabelUserDefined6, '') as LabelUserDefined6 "
		sql = sql & " ,isnull(LabelUserDefined7, '') as LabelUserDefined7 "
		sql = sql & " ,isnull(LabelUserDefined8, '') as LabelUserDefined8 "
		sql = sql & " ,isnull(LabelUserDefined9, '') as LabelUserDefined9 "
		sql = sql & " ,isnull(LabelUserDefined10, '') as LabelUserDefined10 "
		sql = sql & " from tEstimateTemplate (nolock) where CompanyKey = " & companyKey & " "
		sql = sql & " and Active = 1 "
		sql = sql & " order by TemplateName"
		dt = d.ExecuteDataTable(CommandType.Text, sql)
		data.Add("estimateTemplate", dt)

		d.RemoveParameters()
		d.AddParameter("@EstimateKey", estimateKey)
		dt = d.ExecuteDataTable(CommandType.StoredProcedure, "sptEstimateNotifyGetList")
		data.Add("notify", dt)

		data.Add("estimate", estimateObj)
		addTable(getAddressList(u.OverrideBlank(estimateObj("AddressKey"), 0), u.OverrideBlank(estimateObj("ClientKey"), 0), u.OverrideBlank(estimateObj("PrimaryContactKey"), 0)), "addressList", "")

		' Title billing starts as allowed. It becomes 0 if any labor-title rows exist or any task
		' labor row has nonzero hours; for example, a single row with 2 hours sets it to 0.
		Dim canBillTitle As Int64 = 1

		sql = "select count(*) from tEstimateTaskLaborTitle (nolock) where EstimateKey = " & estimateKey
		Dim resCount As Int64
		resCount = d.ExecScalar(CommandType.Text, sql)
		If resCount > 0 Then canBillTitle = 0

		sql = "select count(*) from tEstimateTaskLabor (nolock) where Hours <> 0 and EstimateKey = " & estimateKey
		resCount = d.ExecScalar(CommandType.Text, sql)
		If resCount > 0 Then canBillTitle = 0
		data.Add("UseTitleEnabled", canBillTitle)

		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		' Purchase order types for the company are added as the poTypes table.
		addTable(d.ExecuteDataTable("sptPurchaseOrderTypeGetList"), "poTypes", "")

		Return setResponse()

	End Function
End Class
End Namespace
