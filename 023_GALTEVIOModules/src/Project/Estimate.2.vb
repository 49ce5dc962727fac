' Deletes and saves estimates for a client request. updateData accepts either a full estimate with
' its detail arrays or a grid-import header with inserted lines. It fills any missing arrays with
' an empty array, then builds and fills temp tables, saves the header through sptEstimateSave and
' logs an event for each linked project, campaign or lead. On the grid path it can also approve
' the estimate, and it finally reloads the estimate details into data. The connection stays open
' from table creation until the #KeyMap read, because the session temp tables only exist on that
' connection.
Namespace Project
Partial Public Class Estimate
	Inherits TransactionEntryBase
	Implements GALTEVIO.Framework.IValidation
	
	''' <summary>
	''' Deletes the estimate named by EstimateKey through sptEstimateDelete, as deleteTemplates does for templates.
	''' </summary>
	Public Overrides Function deleteData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
		' When initRequest fails, the response it prepared is returned and nothing is deleted.
		If Not initRequest(request, True) Then Return response
		' A blank or missing EstimateKey is passed to the procedure as 0.
		estimateKey = OverrideBlank(parms("EstimateKey"), 0)
		' Earlier parameters are cleared, so sptEstimateDelete receives only @EstimateKey.
		db.RemoveParameters()
		db.AddParameter("@EstimateKey", estimateKey)
		db.ExecNonQuery(CommandType.StoredProcedure, "sptEstimateDelete")
		Return setResponse()
	End Function

	''' <summary>
	''' Fills the estimate fields from the request, saves the header, then returns the refreshed
	''' estimate plus a key map for task expenses; errors are appended to the response rather than
	''' thrown.
	''' </summary>
	Public Overrides Function updateData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
		
		If Not initRequest(request, True, False) Then
			Return response
		End If
		
		Dim myError As Boolean
		Dim newKey As Long
		Dim errString As String = ""
		Dim param As String
		Dim dt As DataTable
		Dim ds As DataSet
		' footerOnly and approved are set only on the grid-import path, so approved stays 0 for a
		' full-estimate save and the approval step below cannot run for it.
		Dim footerOnly As Boolean = False
		Dim approved As Integer
			
		' A non-null "estimate" entry chooses the full save; otherwise the request is treated as a
		' header plus grid lines.
		estimate = parms("estimate")
		
		If estimate IsNot Nothing Then 
			' Updating the header and/or the footer
			estimateUser = parms("estimateUser")
			estimateService = parms("estimateService")
			estimateTask = parms("estimateTask")
			estimateTaskExpense = parms("estimateTaskExpense")
			estimateNotify = parms("estimateNotify")
			estimateProject = parms("estimateProject")
			estimateTaskLaborLevel = parms("estimateTaskLaborLevel")
			estimateTaskLaborTitle = parms("estimateTaskLaborTitle")
			estimateTitle = parms("estimateTitle")
			taskService = parms("taskService")
			taskUser = parms("taskUser")
			segmentService = parms("segmentService")
			service = parms("service")
			tasks = parms("task")
			titles = parms("title")
			segmentTitle = parms("segmentTitle")
			footerOnly = False
		Else 
			' Updating/inserting with the rows grid
			estimate = parms("header")
			' Only the insertedItems of the "lines" object are imported; other collections under
			' "lines" are not read here.
			lines = parms("lines")("insertedItems")
			
			' Import errors end the call before any temp table or database write happens.
			convertImportLines()
			If errorsExist Then Return setResponse()
			
			footerOnly = True
            ' A blank Approved value counts as 0, which leaves the estimate unapproved.
            approved = OverrideBlank(estimate("Approved"), 0, "")
		End If
		
		' A blank EstType falls back to BY_TASK_SERVICE.
		estType = OverrideBlank(estimate("EstType"), BY_TASK_SERVICE, "")
		' An EstimateKey of 0 or less marks a new estimate; this decides later whether the
		' identity output is read and whether response("key") is set.
		estimateKey = OverrideBlank(estimate("EstimateKey"), 0, "")
		projectKey = OverrideBlank(estimate("ProjectKey"), 0, "")
		campaignKey = OverrideBlank(estimate("CampaignKey"), 0, "")
        leadKey = OverrideBlank(estimate("LeadKey"), 0, "")
        useTitle = OverrideBlank(estimate("UseTitle"), 0, "")
		
		' Declaring the bound as -1 gives a zero-length array. Every field that is still Nothing
		' gets this same instance, so later loops see no rows instead of a null.
		Dim emptyArray(-1) As String
		If estimateUser Is Nothing Then estimateUser = emptyArray
		If estimateService Is Nothing Then estimateService = emptyArray
		If estimateTask Is Nothing Then estimateTask = emptyArray
		If estimateTaskExpense Is Nothing Then estimateTaskExpense = emptyArray
		If estimateNotify Is Nothing Then estimateNotify = emptyArray
		If estimateProject Is Nothing Then estimateProject = emptyArray
		If taskService Is Nothing Then taskService = emptyArray
		If taskUser Is Nothing Then taskUser = emptyArray
		If segmentService Is Nothing Then segmentService = emptyArray
		If service Is Nothing Then service = emptyArray
		If tasks Is Nothing Then tasks = emptyArray
		If estimateTaskLaborLevel Is Nothing Then estimateTaskLaborLevel = emptyArray
		If estimateTaskLaborTitle Is Nothing Then estimateTaskLaborTitle = emptyArray
		If estimateTitle Is Nothing Then estimateTitle = emptyArray
		If titles Is Nothing Then titles = emptyArray
		If segmentTitle Is Nothing Then segmentTitle = emptyArray
		
		With DB
			' Keeps the connection open so the temp tables created next are still visible to the
			' save and to the #KeyMap query.
			.AutoCloseConnection = False
			
			' Everyone gets their own temp tables
			If Not updateDataCreateTables() Then
				' Auto-close is restored before each early return, so a failed setup does not
				' leave the connection held open.
				.AutoCloseConnection = True
				setEndTime()
				Return response
			End If
			
			If Not updateDataFillTables() Then
				.AutoCloseConnection = True
				setEndTime()
				Return response
			End If
			
			.RemoveParameters(False)
			.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)
			.AddParameter("@EstimateKey", SqlDbType.Int, 16, estimateKey, 0, 0)
			.AddParameter("@ProjectKey", SqlDbType.Int, 16, DBValue(projectKey, 0), 0, 0)
			.AddParameter("@CampaignKey", SqlDbType.Int, 16, DBValue(campaignKey, 0), 0, 0)
			.AddParameter("@LeadKey", SqlDbType.Int, 16, DBValue(leadKey, 0), 0, 0)
			.AddParameter("@EstimateName", SqlDbType.VarChar, 100, DBValue(OverrideBlank(estimate("EstimateName"), "")), 0, 0)
			.AddParameter("@EstimateNumber", SqlDbType.VarChar, 50, DBValue(OverrideBlank(estimate("EstimateNumber"), "")), 0, 0)
			.AddParameter("@EstimateDate", SqlDbType.SmallDateTime, 16, DBValue(OverrideBlank(estimate("EstimateDate"), "")), 0, 0)
			.AddParameter("@DeliveryDate", SqlDbType.SmallDateTime, 16, DBValue(OverrideBlank(estimate("DeliveryDate"), "")), 0, 0)
			.AddParameter("@Revision", SqlDbType.Int, 16, DBValue(OverrideBlank(estimate("Revision"), 0, "")), 0, 0)
			.AddParameter("@EstType", SqlDbType.SmallInt, 16, estType, 0, 0)
            ' The Text parameter size is the length of the same string that is passed as its
            ' value, for example 42 for a 42-character description.
            .AddParameter("@EstDescription", SqlDbType.Text, Len(OverrideBlank(estimate("EstDescription"), "")), DBValue(OverrideBlank(estimate("EstDescription"), "")), 0, 0)
            .AddParameter("@InternalSubmitComments", SqlDbType.Text, Len(OverrideBlank(estimate("InternalSubmitComments"), "")), DBValue(OverrideBlank(estimate("InternalSubmitComments"), "")), 0, 0)
            .AddParameter("@EstimateTemplateKey", SqlDbType.Int, 16, DBValue(OverrideBlank(estimate("EstimateTemplateKey"), 0, "")), 0, 0)
			.AddParameter("@PrimaryContactKey", SqlDbType.Int, 16, DBValue(OverrideBlank(estimate("PrimaryContactKey"), 0, "")), 0, 0)
			.AddParameter("@AddressKey", SqlDbType.Int, 16, DBValue(OverrideBlank(estimate("AddressKey"), 0, ""), 0), 0, 0)
			.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, DBValue(OverrideBlank(estimate("SalesTaxKey"), 0, ""), 0), 0, 0)
			.AddParameter("@SalesTax2Key", SqlDbType.Int, 16, DBValue(OverrideBlank(estimate("SalesTax2Key"), 0, ""), 0), 0, 0)
			.AddParameter("@LaborTaxable", SqlDbType.Int, 16, DBValue(OverrideBlank(estimate("LaborTaxable"), 0, "")), 0, 0)
			' Contingency is added without an explicit SQL type, unlike its neighbours.
			.AddParameter("@Contingency", DBValue(OverrideBlank(estimate("Contingency"), 0.0, "", 2)), 0, 0)
			.AddParameter("@ChangeOrder", SqlDbType.TinyInt, 16, DBValue(OverrideBlank(estimate("ChangeOrder"), 0, "")), 0, 0)
			.AddParameter("@InternalApprover", SqlDbType.Int, 16, DBValue(OverrideBlank(estimate("InternalApprover"), 0, "")), 0, 0)
			.AddParameter("@InternalDueDate", SqlDbType.SmallDateTime, 16, DBValue(OverrideBlank(estimate("InternalDueDate"), "")), 0, 0)
			.AddParameter("@ExternalApprover", SqlDbType.Int, 16, DBValue(OverrideBlank(estimate("ExternalApprover"), 0, "")), 0, 0)
			.AddParameter("@ExternalDueDate", SqlDbType.SmallDateTime, 16, DBValue(OverrideBlank(estimate("ExternalDueDate"), "")), 0, 0)
			.AddParameter("@MultipleQty", SqlDbType.TinyInt, 16, DBValue(OverrideBlank(estimate("MultipleQty"), 0, "")), 0, 0)
			' ApprovedQty defaults to 1, not 0, when blank.
			.AddParameter("@ApprovedQty", SqlDbType.SmallInt, 16, DBValue(OverrideBlank(estimate("ApprovedQty"), 1, "")), 0, 0)
			.AddParameter("@Expense1", SqlDbType.VarChar, 100, DBValue(OverrideBlank(estimate("Expense1"), "")), 0, 0)
			.AddParameter("@Expense2", SqlDbType.VarChar, 100, DBValue(OverrideBlank(estimate("Expense2"), "")), 0, 0)
			.AddParameter("@Expense3", SqlDbType.VarChar, 100, DBValue(OverrideBlank(estimate("Expense3"), "")), 0, 0)
			.AddParameter("@Expense4", SqlDbType.VarChar, 100, DBValue(OverrideBlank(estimate("Expense4"), "")), 0, 0)
			.AddParameter("@Expense5", SqlDbType.VarChar, 100, DBValue(OverrideBlank(estimate("Expense5"), "")), 0, 0)
			.AddParameter("@Expense6", SqlDbType.VarChar, 100, DBValue(OverrideBlank(estimate("Expense6"), "")), 0, 0)
			' A blank EnteredBy falls back to the current userKey, and the value is not passed
			' through DBValue.
			.AddParameter("@EnteredBy", SqlDbType.Int, 16, OverrideBlank(estimate("EnteredBy"), userKey, ""), 0, 0)
			.AddParameter("@UserDefined1", SqlDbType.VarChar, 250, DBValue(OverrideBlank(estimate("UserDefined1"), "")), 0, 0)
			.AddParameter("@UserDefined2", SqlDbType.VarChar, 250, DBValue(OverrideBlank(estimate("UserDefined2"), "")), 0, 0)
			.AddParameter("@UserDefined3", SqlDbType.VarChar, 250, DBValue(OverrideBlank(estimate("UserDefined3"), "")), 0, 0)
			.AddParameter("@UserDefined4", SqlDbType.VarChar, 250, DBValue(OverrideBlank(estimate("UserDefined4"), "")), 0, 0)
			.AddParameter("@UserDefined5", SqlDbType.VarChar, 250, DBValue(OverrideBlank(estimate("UserDefined5"), "")), 0, 0)
			.AddParameter("@UserDefined6", SqlDbType.VarChar, 250, DBValue(OverrideBlank(estimate("UserDefined6"), "")), 0, 0)
			.AddParameter("@UserDefined7", SqlDbType.VarChar, 250, DBValue(OverrideBlank(estimate("UserDefined7"), "")), 0, 0)
			.AddParameter("@UserDefined8", SqlDbType.VarChar, 250, DBValue(OverrideBlank(estimate("UserDefined8"), "")), 0, 0)
			.AddParameter("@UserDefined9", SqlDbType.VarChar, 250, DBValue(OverrideBlank(estimate("UserDefined9"), "")), 0, 0)
			.AddParameter("@UserDefined10", SqlDbType.VarChar, 250, DBValue(OverrideBlank(estimate("UserDefined10"), "")), 0, 0)
			.AddParameter("@LayoutKey", SqlDbType.Int, 16, DBValue(OverrideBlank(estimate("LayoutKey"), 0, "")), 0, 0)
			.AddParameter("@LineFormat", SqlDbType.Int, 16, DBValue(OverrideBlank(estimate("LineFormat"), 0, "")), 0, 0)
			.AddParameter("@HideZeroAmountServices", SqlDbType.TinyInt, 16, OverrideBlank(estimate("HideZeroAmountServices"), 0, ""), 0, 0)
			.AddParameter("@UseRateLevel", SqlDbType.TinyInt, 16, OverrideBlank(estimate("UseRateLevel"), 0, ""), 0, 0)
			.AddParameter("@IncludeInForecast", OverrideBlank(estimate("IncludeInForecast"), 0, ""), 0, 0)
				
			.AddParameter("@UseTitle", SqlDbType.TinyInt, 16, OverrideBlank(estimate("UseTitle"), 0, ""), 0, 0)
			' The output parameter carries the identity of a newly inserted estimate, which is
			' read just below.
			.AddIdentity("@oIdentity")
			
			Try
				' sptEstimateSave returns 1 on success; -2 and -1 are mapped to messages, and any
				' other value is reported with its number.
				.ExecNonQuery("sptEstimateSave")
				' If the call reports errors, the return code, identity and event logging are all
				' skipped, and newKey stays 0, which also blocks approval and the key return
				' further down.
				If .ErrorCount = 0 Then
					Select Case .ReturnValue
						Case -2
							appendError("The estimate could not be updated, the estimate number is already in use.", "row", "", "")
							myError = True
						Case -1
							appendError("The estimate could not be updated, an estimate number could not be obtained.", "row", "", "")
							myError = True
						Case 1
							' everything ok, do nothing
						Case Else
							appendError("The estimate could not be updated, an error " & .ReturnValue & " occurred while saving the estimate.", "row", "", "")
							myError = True
					End Select
						
					' The identity is only read for a new estimate. When an existing estimate is
					' updated, newKey takes its key.
					If estimateKey <= 0 Then
						' The identity is read even when a return code set myError, so newKey can
						' be positive after a failed save.
						newKey = .GetIdentity("@oIdentity")
					Else
						newKey = estimateKey
					End If
					
					If Not myError Then
                        Dim estimateName As String = DBValue(OverrideBlank(estimate("EstimateName"), ""))
						Dim entKey As String = ""
						
                        ' Each linked project, campaign or lead whose key is above 0 gets its own
                        ' "Created" event. The lookup supplies the reference text stored with the
                        ' event from the first row returned.
                        If projectKey > 0 Then
                            .RemoveParameters(False)
                            dt = .ExecuteDataTable(CommandType.Text, "Select ProjectNumber, ProjectName from tProject (NOLOCK) Where ProjectKey = " & projectKey.ToString)
                            entKey = OverrideBlank(dt.Rows(0)("ProjectNumber"), "")
                            EventLog.LogEvent(companyKey, userKey, "Estimate", newKey, "Created", 0, "Estimate: " & estimateName & " was added to Project: " & entKey, entKey, "", 0)
                        End If
						
                        If campaignKey > 0 Then
                            .RemoveParameters(False)
                            dt = .ExecuteDataTable(CommandType.Text, "Select CampaignID from tCampaign (NOLOCK) Where CampaignKey = " & campaignKey.ToString)
                            entKey = OverrideBlank(dt.Rows(0)("CampaignID"), "")
                            ' The message names the campaign through GetCampaignName, while entKey
                            ' holds the CampaignID.
                            EventLog.LogEvent(companyKey, userKey, "Estimate", newKey, "Created", 0, "Estimate: " & estimateName & " was added to Campaign: " & EventLog.GetCampaignName(campaignKey), entKey, "", 0)
                        End If
						
                        If leadKey > 0 Then
                            .RemoveParameters(False)
                            ' For a lead, the left join to tCompany through ContactKey makes
                            ' entKey the company name.
                            dt = .ExecuteDataTable(CommandType.Text, "Select c.CompanyName from tLead l (NOLOCK) left outer join tCompany c (nolock) on l.ContactKey = c.CompanyKey Where l.LeadKey = " & leadKey.ToString)
                            entKey = OverrideBlank(dt.Rows(0)("CompanyName"), "")
                            EventLog.LogEvent(companyKey, userKey, "Estimate", newKey, "Created", 0, "Estimate: " & estimateName & " was added to Opportunity: " & EventLog.GetLeadSubject(leadKey), entKey, "", 0)
                        End If
                            
					End If
						
				End If
			Catch ex As Exception
				' An exception becomes an appended error that includes ex.Message. The method
				' still goes on to read the key map and reload details.
				myError = True
				errString = "The estimate could not be updated, an unexpected error occurred while saving the estimate."
				errString = errString & " " & ex.Message
				appendError(errString, "row", "", "")
			End Try
				
			' #KeyMap rows for tEstimateTaskExpense are returned to the client as keyMapExpense.
			' This query must run before auto-close is turned back on, because that temp table
			' exists only on the open connection.
			param = "select * from #KeyMap where Entity = 'tEstimateTaskExpense' "
			.RemoveParameters(False)
			dt = .ExecuteDataTable(CommandType.Text, param)
			data.Add("keyMapExpense", dt)
			
			' Later calls in this method run after auto-close has been turned back on.
			.AutoCloseConnection = True
			
			' Approval runs only for a grid import whose header has Approved = 1, whose save
			' raised no error, and whose key is known. Example: header Approved "1" and
			' sptEstimateSave returning 1 leads to the status change with @Status 4.
			If footerOnly And approved = 1 And Not myError And newKey > 0 Then
				
				.RemoveParameters(False)
				.AddParameter("@EstimateKey", SqlDbType.Int, 16, newKey, 0, 0)
				' The status change is sent as internal, with status 4 and an ApprovedQty of 1,
				' whatever ApprovedQty the header carried.
				.AddParameter("@Status", SqlDbType.Int, 16, 4, 0, 0)
				.AddParameter("@Comments", SqlDbType.Text, Len(Trim(OverrideBlank(estimate("InternalComments"), ""))), Trim(OverrideBlank(estimate("InternalComments"), "")), 0, 0)
				.AddParameter("@ApprovedQty", SqlDbType.Int, 16, 1, 0, 0)
				.AddParameter("@Internal", SqlDbType.Int, 16, 1, 0, 0)
				
				.ExecNonQuery(CommandType.StoredProcedure, "sptEstimateChangeStatus", True)
				
				' A return of 0 or more counts as success; only then are the approval date stored
				' and the notification sent.
				If .ReturnValue >= 0 Then
					If OverrideBlank(estimate("InternalApproval"), "").Length > 0 Then
						' The InternalApproval string is converted to a Date and written back with
						' ToShortDateString, so the text in the update follows the current
						' culture's short date format.
						Dim aDate As Date = OverrideBlank(estimate("InternalApproval"), "")
						param = "update tEstimate set InternalApproval = '" & aDate.ToShortDateString & "' where EstimateKey = " & newKey
						.RemoveParameters(False)
						.ExecNonQuery(CommandType.Text, param, True)
					End If
					Dim user As New GALTEVIO.Framework.DBSession()
					user.Load("user", userKey, False)
					' The current user's session record is loaded and passed to sendEmail along
					' with the new key and status 4.
					sendEmail(newKey, 4, user)
				Else
					' Negative return codes from sptEstimateChangeStatus are turned into user
					' messages; the saved estimate itself is left in place.
					Select Case .ReturnValue
						Case -1
							appendError("There is no approver for this estimate", "row", "", "")
						Case -2
							appendError("This estimate cannot be unapproved because it is on an approved campaign estimate", "row", "", "")
						Case -3
							appendError("There is already an approved estimate for this Project", "row", "", "")
						Case Else
							appendError("This status of this estimate cannot be changed", "row", "", "")
					End Select
				End If
				
			End If
			
			' Only a newly inserted estimate reports its key in response("key"). estimateKey is
			' updated so the reload below fetches the new row instead of key 0.
			If newKey > 0 And estimateKey <= 0 Then
                response("key") = newKey
                estimateKey = newKey
            End If
			
			.RemoveParameters(False)
			.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)
			' These keys are added without explicit SQL types, unlike the save parameters.
			.AddParameter("@EstimateKey", estimateKey, 0, 0)
			.AddParameter("@ProjectKey", projectKey, 0, 0)
			.AddParameter("@CampaignKey", campaignKey, 0, 0)
            .AddParameter("@LeadKey", leadKey, 0, 0)
            ' @AllDetails is passed as 0.
            .AddParameter("@AllDetails", 0, 0, 0)
            ' The first three result tables are returned as the estimate and two labor summaries,
            ' in that order.
            ds = .ExecuteDataset("sptEstimateGetAllDetails")
            data.Add("estimate", ds.Tables(0))
            data.Add("estimateTaskLaborSummary", ds.Tables(1))
            data.Add("estimateTaskLaborSummary2", ds.Tables(2))
				
			setEndTime()
			' The response carries both the reloaded data and any errors appended along the way,
			' so a client can get refreshed data together with error messages.
			Return response
			
		End With

	End Function
	
End Class
End Namespace
