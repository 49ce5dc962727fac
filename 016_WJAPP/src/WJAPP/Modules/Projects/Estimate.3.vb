' Handles remote requests on an estimate: each public method takes an ASObject request, runs
' initRequest, checks access on the estimate (or on the project, for the opportunity rollup),
' reads its arguments from parms and writes through the shared db helper. Because db is shared,
' every call sequence starts with RemoveParameters(False) so parameters from an earlier command do
' not leak into the next one. Results go into data and are returned by setResponse, while a failed
' init or access check returns early with no database work. The key fields below are overwritten
' by each handler that needs them, so no handler relies on a value left by another.
' refreshEstimate is the only method that calls the tax service; the rest save single values or
' run stored procedures that copy data between estimates, schedules, projects and campaigns.
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.Converters
Imports System.Data.SqlClient

Namespace WJAPP.Modules.Projects

    Partial Public Class Estimate
        Inherits GALTEVIO.Framework.TransactionEntryBase
        Implements GALTEVIO.Framework.IValidation

        ''' <summary>
        ''' Set from parms("EstimateKey") at the start of every handler except the opportunity
        ''' rollup; a missing or blank key becomes 0.
        ''' </summary>
        Dim estimateKey As Long
        ''' <summary>
        ''' Assigned only by pullFromSchedule and pushToSchedule, from the ProjectKey of the posted
        ''' estimate.
        ''' </summary>
        Dim projectKey As Long
        ''' <summary>
        ''' Assigned only by pullFromProjects; updateInternalSubmitComments declares a local of the
        ''' same name that hides this field.
        ''' </summary>
        Dim campaignKey As Long

#Region "Public Methods"


        '*****************************************************************************************************
        '   Public Available Methods
        '*****************************************************************************************************

        Public Function refreshEstimate(ByVal request As ASObject) As ASObject
            ' Loads the estimate with all its details and, when Avalara is enabled for the
            ' company, recalculates and stores its sales tax before returning it.
            If Not initRequest(request, True, False) Then Return response

            estimateKey = OverrideBlank(parms("EstimateKey"), 0, "")
            If Not checkAccess("tEstimate", estimateKey, "", True, False, False, "") Then Return setResponseAccessDenied()

            ' Any non-zero preference value turns on the tax path below; blank reads as 0.
            Dim avaLara As Long = OverrideBlank(f.GetPreference(companyKey, "AvalaraEnabled"), 0, "")
            Dim salesTaxAmount As Double = 0.0
            Dim disableAutoCalculate As Boolean = False
            Dim calculatedEstimate As New ASObject

            If avaLara <> 0 Then
                ' Read only when Avalara is on; otherwise it stays False and is never consulted.
                disableAutoCalculate = OverrideBlank(f.GetPreference(companyKey, "AvalaraDisableAutoCalculate"), False, "")
            End If
            db.RemoveParameters(False)
            db.AddParameter("@CompanyKey", companyKey, 0, 0)
            db.AddParameter("@EstimateKey", estimateKey, 0, 0)
            db.AddParameter("@ProjectKey", 0, 0, 0)
            db.AddParameter("@CampaignKey", 0, 0, 0)
            db.AddParameter("@LeadKey", 0, 0, 0)
            ' Full details are requested only for Avalara, because the tax call below reads tables
            ' 6 and 7 of the result.
            If avaLara <> 0 Then db.AddParameter("@AllDetails", 1, 0, 0) Else db.AddParameter("@AllDetails", 0, 0, 0)
            Dim ds As DataSet = db.ExecuteDataset("sptEstimateGetAllDetails")
            ' Assumes the procedure returns at least one row; an unknown estimate key makes this
            ' index throw.
            Dim dr As DataRow = ds.Tables(0).Rows(0)
            Dim estObj As New ASObject
            estObj = getASObjectFromDataRow(dr, False)
            If avaLara <> 0 Then
                Dim appsession As New GALTEVIO.Framework.AppSession("company", companyKey)
                ' Comma-delimited list of estimate keys kept in the company-level session store.
                Dim estimatesCalculatedByAvalara As String = OverrideBlank(appsession.getValue("estimatesCalculatedByAvalara", "", ""))
                ' Tax is left alone when the deciding status is 4: the external status if an
                ' external approver is set, else the internal status. Example: ExternalApprover 12
                ' with ExternalStatus 4 skips; ExternalApprover 0 with InternalStatus 2
                ' recalculates.
                If Not ((OverrideBlank(estObj("ExternalApprover"), 0, "") > 0 And OverrideBlank(estObj("ExternalStatus"), 0, "") = 4) _
                    Or (OverrideBlank(estObj("ExternalApprover"), 0, "") = 0 And OverrideBlank(estObj("InternalStatus"), 0, "") = 4)) Then
                    Dim resp As GALTEVIO.Framework.AvaTaxResponse
                    ' Builds origin and destination addresses from the estimate's campaign,
                    ' project and address keys; the result carries FromAddress and ToAddress.
                    Dim AddressKeys As ASObject = getAvalaraAddresses(OverrideBlank(estObj("CampaignKey"), 0, ""), OverrideBlank(estObj("ProjectKey"), 0, ""), OverrideBlank(estObj("AddressKey"), 0, ""))
                    Dim fromAddress As ASObject = AddressKeys("FromAddress")
                    Dim toAddress As ASObject = AddressKeys("ToAddress")
                    Dim taxDataString As String
                    Dim salesTaxProtected As Boolean = False
                    ' salesTaxProtected simply mirrors the inverse of disableAutoCalculate, so
                    ' taxes are recalculated only when that preference is off.
                    If Not disableAutoCalculate Then salesTaxProtected = True
                    If salesTaxProtected Then
                        resp = getAvalaraTaxes(estimateKey, fromAddress, toAddress, ds.Tables(6), ds.Tables(7))
                        ' Total tax rounded to 2 decimals, 0.0 when absent.
                        salesTaxAmount = OverrideBlank(resp.resp("totalTax"), 0.0, "", 2)
                        ' The whole tax response is kept as JSON, with dates in a fixed
                        ' year-month-day T hour:minute:second pattern, for the tax data record
                        ' below.
                        taxDataString = jsonSer.SerializeASObject(resp.resp, "yyyy'-'MM'-'dd'T'HH':'mm':'ss")
                        ' On a reported error nothing is saved and estObj keeps its database
                        ' values.
                        If Not OverrideBlank(resp.resp("hasError"), False, "") Then
                            ' Collapses tax to one line: the first tax key is cleared and takes
                            ' the full amount, and the second tax is zeroed. TaxableTotal is also
                            ' set to the tax amount.
                            estObj("SalesTaxKey") = 0
                            estObj("SalesTaxAmount") = OverrideBlank(resp.resp("totalTax"), 0.0, "", 2)
                            estObj("SalesTax2Key") = 0
                            estObj("SalesTax2Amount") = 0
                            estObj("TaxableTotal") = OverrideBlank(resp.resp("totalTax"), 0.0, "", 2)

                            db.RemoveParameters(False)
                            db.AddParameter("@EstimateKey", estimateKey, 0, 0)
                            ' Money parameter of size 16 carrying the same rounded total tax as on
                            ' the returned estimate.
                            db.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, OverrideBlank(resp.resp("totalTax"), 0.0, "", 2), 0, 0)
                            db.ExecNonQuery("sptEstimateUpdateTaxAvalara")

                            db.RemoveParameters(False)
                            db.AddParameter("@Entity", SqlDbType.VarChar, 50, "tEstimate", 0, 0)
                            db.AddParameter("@EntityKey", SqlDbType.Int, 16, estimateKey, 0, 0)
                            ' The text parameter's size is the JSON string's own length.
                            db.AddParameter("@TaxData", SqlDbType.Text, Len(OverrideBlank(taxDataString, "")), OverrideBlank(taxDataString, ""), 0, 0)
                            db.ExecNonQuery("sptAvalaraTaxDataUpdate")

                            ' Example: an empty list becomes ",42,"; then key 57 gives ",42,57,".
                            ' Key 42 again is not added, and wrapping the key in commas stops 4
                            ' from matching inside 42.
                            If estimatesCalculatedByAvalara = "" Then
                                estimatesCalculatedByAvalara = "," + estimateKey.ToString + ","
                            Else
                                If Not estimatesCalculatedByAvalara.Contains("," + estimateKey.ToString + ",") Then
                                    estimatesCalculatedByAvalara = estimatesCalculatedByAvalara + estimateKey.ToString + ","
                                End If
                            End If
                            ' Written back even if unchanged, so the session always holds the
                            ' current list.
                            appsession.setValue("estimatesCalculatedByAvalara", estimatesCalculatedByAvalara, "")
                            db.RemoveParameters(False)
                            db.AddParameter("@Entity", 2, 0, 0)
                            db.AddParameter("@EntityKey", estimateKey, 0, 0)
                            db.AddParameter("@TaxAmount", salesTaxAmount, 0, 0)
                            db.AddParameter("@CalculatedBy", userKey, 0, 0)
                            ' Records the calculated amount together with the user who ran the
                            ' calculation.
                            db.ExecNonQuery("sptAvalaraTempTaxInsert")
                        End If
                    End If
                End If
            End If
            ' The estimate is returned whether or not tax was recalculated; on a tax error it
            ' carries the stored values.
            data.Add("estimate", estObj)
            Return setResponse()
        End Function

        Public Function updateEstimateTaskData(request As ASObject) As ASObject
            ' Saves one labor line of the estimate from the first entry of laborData.updatedItems.
            If Not initRequest(request, True, False) Then Return response

            estimateKey = OverrideBlank(parms("EstimateKey"), 0, "")
            If Not checkAccess("tEstimate", estimateKey, "", True, False, False, "") Then Return setResponseAccessDenied()

            Dim laborDataObject As ASObject = parms("laborData")
            ' Only the first updated item is read; any further items are ignored and an empty
            ' array throws here.
            Dim laborDataItem As ASObject = laborDataObject("updatedItems")(0)

            db.RemoveParameters(False)
            db.AddParameter("@EstimateKey", estimateKey, 0, 0)
            ' TaskKey is passed through with no default, unlike the other values.
            db.AddParameter("@TaskKey", SqlDbType.Int, laborDataItem("TaskKey"))
            ' Hours keep 3 decimals, while cost, rate and markup keep 4 and the totals 2.
            db.AddParameterDec("@Hours", OverrideBlank(laborDataItem("Hours"), 0.0, "", 3))
            db.AddParameter("@Cost", SqlDbType.Money, OverrideBlank(laborDataItem("Cost"), 0.0, "", 4))
            db.AddParameter("@Rate", SqlDbType.Money, OverrideBlank(laborDataItem("Rate"), 0.0, "", 4))
            db.AddParameter("@EstLabor", SqlDbType.Money, OverrideBlank(laborDataItem("EstLabor"), 0.0, "", 2))
            db.AddParameter("@BudgetExpenses", SqlDbType.Money, OverrideBlank(laborDataItem("BudgetExpenses"), 0.0, "", 2))
            db.AddParameterDec("@Markup", OverrideBlank(laborDataItem("Markup"), 0.0, "", 4))
            db.AddParameter("@EstExpenses", SqlDbType.Money, OverrideBlank(laborDataItem("EstExpenses"), 0.0, "", 2))
            ' DBValue converts the comment for the database, so a missing comment does not go in
            ' as a plain empty value.
            db.AddParameter("@Comments", DBValue(laborDataItem("Comments")), 0, 0)
            db.ExecNonQuery("sptEstimateTaskLineUpdate")

            Return setResponse()
        End Function

        Public Function updateHideZeroAmountServices(request As ASObject) As ASObject
            ' Saves the estimate's HideZeroAmountServices flag, defaulting to 0 when the client
            ' sends none.
            If Not initRequest(request, True, False) Then Return response

            estimateKey = OverrideBlank(parms("EstimateKey"), 0, "")
            If Not checkAccess("tEstimate", estimateKey, "", True, False, False, "") Then Return setResponseAccessDenied()

            Dim estimateObject As ASObject = parms("estimate")
            ' The flag and key are placed into the statement as numbers, so both must be numeric.
            Dim sSQL As String = "update tEstimate set HideZeroAmountServices = " & OverrideBlank(estimateObject("HideZeroAmountServices"), 0, "") & " where EstimateKey = " & estimateKey
            db.RemoveParameters(False)
            db.ExecNonQuery(CommandType.Text, sSQL, True)

            Return setResponse()
        End Function

        Public Function updateApprovedQty(request As ASObject) As ASObject
            ' Saves the estimate's ApprovedQty through a stored procedure.
            If Not initRequest(request, True, False) Then Return response

            estimateKey = OverrideBlank(parms("EstimateKey"), 0, "")
            If Not checkAccess("tEstimate", estimateKey, "", True, False, False, "") Then Return setResponseAccessDenied()

            Dim estimateObj As ASObject = parms("estimate")

            db.RemoveParameters(False)
            ' Reads EstimateKey from parms again rather than using the field; both hold the same
            ' value here.
            db.AddParameter("@EstimateKey", System.Data.SqlDbType.Int, OverrideBlank(parms("EstimateKey"), 0, ""))
            db.AddParameter("@ApprovedQty", System.Data.SqlDbType.Int, estimateObj("ApprovedQty"))
            db.ExecNonQuery("sptEstimateUpdateApprovedQty")

            Return setResponse()
        End Function

        Public Function updateContingency(request As ASObject) As ASObject
            ' Stores the contingency percentage and recomputes ContingencyTotal from the
            ' estimate's LaborGross in the same statement.
            If Not initRequest(request, True, False) Then Return response

            estimateKey = OverrideBlank(parms("EstimateKey"), 0, "")
            If Not checkAccess("tEstimate", estimateKey, "", True, False, False, "") Then Return setResponseAccessDenied()

            Dim contingenctObject As ASObject = parms("estimate")
            Dim contValue As Double = OverrideBlank(contingenctObject("Contingency"), 0.0, "", 2)

            Dim sSQL As String = "update tEstimate set Contingency = " & contValue
            ' Example: LaborGross 1000 and contingency 7.5 give ROUND(1000 * 7.5 / 100.00, 2) =
            ' 75.00; a null LaborGross gives 0.
            sSQL = sSQL + " ,ContingencyTotal =  ROUND((ISNULL(LaborGross, 0) * " & contValue & ") / 100.00, 2)"
            sSQL = sSQL + " where EstimateKey = " & estimateKey

            db.RemoveParameters(False)
            db.ExecNonQuery(CommandType.Text, sSQL, True)

            Return setResponse()

        End Function

        Public Function updateInternalSubmitComments(request As ASObject) As ASObject
            ' Saves the internal submit comments and, when the posted internal status is 4, logs
            ' an event and runs the estimate-updated routine.
            If Not initRequest(request, True, False) Then Return response

            estimateKey = OverrideBlank(parms("EstimateKey"), 0, "prjeditestimate")
            If Not checkAccess("tEstimate", estimateKey, "", True, False, False, "") Then Return setResponseAccessDenied()

            Dim estimateObject As ASObject = parms("estimate")
            Dim sInternalSubmitComments As String = OverrideBlank(estimateObject("InternalSubmitComments"))
            Dim sendNotification As Boolean = False
            Dim projKey As Long = OverrideBlank(estimateObject("ProjectKey"), 0, "")
            ' Local variable; the field of the same name is left unchanged by this method.
            Dim campaignKey As Long = OverrideBlank(estimateObject("CampaignKey"), 0, "")
            Dim jobName As String = ""
            Dim jobNumber As String = ""
            jobName = OverrideBlank(estimateObject("EstimateName"), "")
            If projKey > 0 Then
                ' Assumes the project exists; no returned row makes the index throw.
                dt = db.ExecuteDataTable(CommandType.Text, "Select ProjectNumber from tProject (NOLOCK) Where ProjectKey = " & projKey.ToString)
                jobNumber = OverrideBlank(dt.Rows(0)("ProjectNumber"), "")
            End If
            If campaignKey > 0 Then
                db.RemoveParameters(False)
                dt = db.ExecuteDataTable(CommandType.Text, "Select CampaignID from tCampaign (NOLOCK) Where CampaignKey = " & campaignKey.ToString)
                ' When both a project and a campaign are set, the campaign ID replaces the project
                ' number.
                jobNumber = OverrideBlank(dt.Rows(0)("CampaignID"), "")
            End If
            ' A missing status defaults to 1, so no notification is sent unless 4 is posted.
            If OverrideBlank(estimateObject("InternalStatus"), 1, "") = 4 Then sendNotification = True

            db.RemoveParameters(False)
            db.AddParameter("@CompanyKey", companyKey, 0, 0)
            db.AddParameter("@EstimateKey", estimateKey, 0, 0)
            db.AddParameter("@InternalSubmitComments", sInternalSubmitComments, 0, 0)
            ' The comments are saved whatever the status; only the log and update routine depend
            ' on it.
            db.ExecNonQuery(CommandType.StoredProcedure, "sptEstimateUpdateInternalSubmitComments", True)
            If sendNotification Then
                ' The event text embeds the estimate name and the new comments, with the job
                ' number from the lookup above.
                f.LogEvent(userKey, "Estimate", estimateKey, "Approved Internal Comments", projKey, "Internal comment  for Estimate " + jobName + " was updated to: (" + sInternalSubmitComments + ")", jobNumber, "", 0)
                estimateUpdatedRTN(estimateKey, False)
            End If

            Return setResponse()
        End Function

        Public Function updateValueBillAdjustment(request As ASObject) As ASObject
            ' Saves ValueBillAdjustment rounded to 2 decimals, 0.0 when missing.
            If Not initRequest(request, True, False) Then Return response

            estimateKey = OverrideBlank(parms("EstimateKey"), 0, "")
            If Not checkAccess("tEstimate", estimateKey, "", True, False, False, "") Then Return setResponseAccessDenied()

            Dim estimateObject As ASObject = parms("estimate")
            Dim sSQL As String = "update tEstimate set ValueBillAdjustment = " & OverrideBlank(estimateObject("ValueBillAdjustment"), 0.0, "", 2)
            sSQL = sSQL + " where EstimateKey = " & estimateKey

            db.RemoveParameters(False)
            db.ExecNonQuery(CommandType.Text, sSQL, True)

            Return setResponse()
        End Function

        Public Function updateProjectData(request As ASObject) As ASObject
            ' Links the estimate to a project estimate using the first entry of
            ' projectData.updatedItems.
            If Not initRequest(request, True, False) Then Return response

            estimateKey = OverrideBlank(parms("EstimateKey"), 0, "")
            If Not checkAccess("tEstimate", estimateKey, "", True, False, False, "") Then Return setResponseAccessDenied()

            Dim projectDataObject As ASObject = parms("projectData")
            ' Only the first updated item is used; an empty array throws here.
            Dim projectDataItem As ASObject = projectDataObject("updatedItems")(0)

            db.RemoveParameters(False)
            db.AddParameter("@EstimateKey", SqlDbType.Int, 16, OverrideBlank(parms("EstimateKey"), 0, ""), 0, 0)
            db.AddParameter("@ProjectKey", SqlDbType.Int, 16, OverrideBlank(projectDataItem("ProjectKey"), 0, ""), 0, 0)
            db.AddParameter("@ProjectEstimateKey", SqlDbType.Int, 16, OverrideBlank(projectDataItem("ProjectEstimateKey"), 0, ""), 0, 0)
            db.ExecNonQuery(CommandType.StoredProcedure, "sptEstimateProjectUpdate", True)

            Return setResponse()
        End Function

        Private Function rollupToOpportunity(ByVal projectKey As Long) As Long
            ' Runs the rollup for one project and returns the procedure's return value, 0 when
            ' blank.
            db.RemoveParameters(False)
            db.AddParameter("@ProjectKey", SqlDbType.Int, 16, projectKey, 0, 0)

            db.ExecNonQuery(CommandType.StoredProcedure, "sptEstimateToLead", True)
            Return OverrideBlank(db.ReturnValue, 0, "")
        End Function

        Public Function rollupToOpportunity(request As ASObject) As ASObject
            ' Client entry point: the access check is on the project rather than the estimate, and
            ' the estimateKey field is not set.
            If Not initRequest(request, True, False) Then Return response

            Dim estimateObject As ASObject = parms("estimate")
            Dim estProjectKey As Long = OverrideBlank(estimateObject("ProjectKey"), 0, "")
            If Not checkAccess("tProject", estProjectKey, "", True, False, False, "") Then Return setResponseAccessDenied()
            Dim rtn As Long = rollupToOpportunity(estProjectKey)

            ' Only a return value of 1 asks the client to refresh the opportunity; any other value
            ' adds nothing to data.
            If rtn = 1 Then
                data.Add("RefreshOpportunity", 1)
            End If

            Return setResponse()
        End Function

        Public Function pullFromSchedule(request As ASObject) As ASObject
            ' Runs the schedule-to-task procedure for this estimate and its project.
            If Not initRequest(request, True, False) Then Return response

            estimateKey = OverrideBlank(parms("EstimateKey"), 0, "")
            If Not checkAccess("tEstimate", estimateKey, "", True, False, False, "") Then Return setResponseAccessDenied()
            ' estimate is the inherited member, replaced on each call by the posted object.
            estimate = parms("estimate")
            projectKey = OverrideBlank(estimate("ProjectKey"), 0, "")

            db.RemoveParameters(False)
            db.AddParameter("@ProjectKey", projectKey, 0, 0)
            db.AddParameter("@EstimateKey", estimateKey, 0, 0)
            ' Always sends UsePermanentTables as 1.
            db.AddParameter("@UsePermanentTables", 1, 0, 0)

            db.ExecNonQuery(CommandType.StoredProcedure, "sptTaskAssignFromScheduleTemp", True)

            Return setResponse()
        End Function

        Public Function pushToSchedule(request As ASObject) As ASObject
            ' Pushes services into project tasks, either for this estimate or, when AllEstimates
            ' is non-zero, with no estimate key sent.
            If Not initRequest(request, True, False) Then Return response

            estimateKey = OverrideBlank(parms("EstimateKey"), 0, "")
            If Not checkAccess("tEstimate", estimateKey, "", True, False, False, "") Then Return setResponseAccessDenied()
            estimate = parms("estimate")
            projectKey = OverrideBlank(estimate("ProjectKey"), 0, "")

            Dim allEstimates As Integer = OverrideBlank(parms("AllEstimates"), 0, "")
            Dim autoAssignUsers As Integer = OverrideBlank(parms("AutoAssignUsers"), 0, "")

            db.RemoveParameters(False)
            db.AddParameter("@ProjectKey", projectKey, 0, 0)
            ' @EstimateKey is sent only when AllEstimates is 0; otherwise the procedure gets only
            ' the project key.
            If allEstimates = 0 Then db.AddParameter("@EstimateKey", estimateKey, 0, 0)
            ' BreakServicesDownToUsers is sent as 0 only when auto-assign is off; otherwise it is
            ' left out.
            If autoAssignUsers = 0 Then db.AddParameter("@BreakServicesDownToUsers", 0, 0, 0)

            db.ExecNonQuery(CommandType.StoredProcedure, "sptTaskAssignFromService", True)

            Return setResponse()
        End Function

        Public Function pullFromProjects(request As ASObject) As ASObject
            ' Copies data from the campaign's projects into this estimate, then inserts service
            ' lines only if the copy raised no error.
            If Not initRequest(request, True, False) Then Return response

            estimateKey = OverrideBlank(parms("EstimateKey"), 0, "")
            If Not checkAccess("tEstimate", estimateKey, "", True, False, False, "") Then Return setResponseAccessDenied()
            estimate = parms("estimate")
            campaignKey = OverrideBlank(estimate("CampaignKey"), 0, "")

            db.RemoveParameters(False)
            db.AddParameter("@EstimateKey", estimateKey, 0, 0)
            db.AddParameter("@CampaignKey", campaignKey, 0, 0)
            db.ExecNonQuery(CommandType.StoredProcedure, "sptEstimateProjectsToCampaign", True)

            ' Negative return codes -1, -2 and -3 each add a row-level error; any other negative
            ' value adds none.
            If db.ReturnValue < 0 Then
                Select Case db.ReturnValue
                    Case -1
                        appendError("There are no projects linked to the campaign", "row", "", "")
                    Case -2
                        appendError("There are no approved estimates on projects linked to the campaign", "row", "", "")
                    Case -3
                        appendError("No labor linked to services or expenses could be found on approved estimates of projects for the campaign", "row", "", "")
                End Select
            End If

            ' errorsExist covers all errors appended during this request, so an earlier one would
            ' also skip the insert.
            If Not errorsExist Then
                db.RemoveParameters(False)
                db.AddParameter("@EstimateKey", estimateKey, 0, 0)
                db.ExecNonQuery(CommandType.StoredProcedure, "sptEstimateServiceInsertList", True)
            End If

            Return setResponse()
        End Function

#End Region

    End Class

End Namespace
