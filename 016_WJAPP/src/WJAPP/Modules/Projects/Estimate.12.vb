' Handles client requests that reorder an estimate's expense lines and that approve or reject an
' estimate, and each request starts with initRequest and a checkAccess on the estimate key.
' Approval and rejection share one path: load the estimate row with sptEstimateGetAllDetails,
' change its status through sptEstimateChangeStatus, and turn a negative return into an error
' code. Otherwise they send email, log the event and raise follow-up events, then reload the
' estimate and return it under "estimate" in the response data. Approval may first recalculate
' sales tax through getAvalaraTaxes. For ProjectBilling estimates it hands off to
' approveCampaignByProject, which also approves the linked project estimates. The methods share
' the class-level estimate, estimateKey, projectKey, campaignKey, leadKey and estType fields, so
' each method sets them before the calls that read them.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Utilities
Imports GALTEVIO.Framework.CalendarEvent

Namespace WJAPP.Modules.Projects
    Partial Public Class Estimate
        Inherits GALTEVIO.Framework.TransactionEntryBase
        Implements IValidation

        ''' <summary>
        ''' Set from the estimate's EstType by approve and approveCampaignByProject; approve
        ''' compares it with EstimateType.ProjectBilling to choose the campaign-by-project path.
        ''' </summary>
        Private estType As Integer

#Region "sort expense"
        ''' <summary>
        ''' Writes a new DisplayOrder for each element of EstimateTaskExpense, one UPDATE per
        ''' element; an empty array runs no updates and still returns a success response.
        ''' </summary>
        Public Function updateExpenseDisplayOrder(ByVal request As ASObject) As ASObject
            If Not Me.initRequest(request, True) Then
                Return response
            End If

            Dim estKey = u.OverrideBlank(parms("EstimateKey"), 0)
            Dim arr As Array = parms("EstimateTaskExpense")
            Dim strSQL = ""

            ' Access is checked once for the estimate, and the EstimateKey condition in the UPDATE
            ' keeps every change inside that estimate, so an expense key that belongs to another
            ' estimate matches no row and is skipped without an error.
            If checkAccess("tEstimate", estKey) = False Then
                Return Me.setResponseAccessDenied()
            End If

            strSQL = "UPDATE tEstimateTaskExpense SET DisplayOrder = @DisplayOrder WHERE EstimateTaskExpenseKey = @EstimateTaskExpenseKey AND EstimateKey = @EstimateKey"
            For Each item In arr
                ' RemoveParameters runs before each element's three AddParameter calls so that
                ' each UPDATE binds only that element's values.
                d.RemoveParameters(False)
                d.AddParameter("@DisplayOrder", u.OverrideBlank(item("DisplayOrder"), 0))
                d.AddParameter("@EstimateTaskExpenseKey", u.OverrideBlank(item("EstimateTaskExpenseKey"), 0))
                d.AddParameter("@EstimateKey", estKey)
                d.ExecNonQuery(CommandType.Text, strSQL)
            Next
            Return Me.setResponse()
        End Function

#End Region
#Region "approve estimate"

        ''' <summary>
        ''' Sets the estimate status to approved and marks the project's estimate as done.
        ''' </summary>
        ''' <param name="request">ASObject request sent from the client</param>
        ''' <returns>Response to send back to the client</returns>
        Public Function approve(ByVal request As ASObject) As ASObject
            If Not Me.initRequest(request, True, True) Then
                Return response
            End If

            ' Stored in the class-level field rather than a local, so the rest of the approval,
            ' including the tax step and the ProjectBilling hand-off, works on the same key.
            estimateKey = u.OverrideBlank(parms("EstimateKey"), 0)
            If checkAccess("tEstimate", estimateKey) = False Then
                Return Me.setResponseAccessDenied()
            End If

            ' Clearing estimate makes the Is Nothing test below always true, so approve always
            ' loads the row from the database.
            estimate = Nothing
            Dim comment As String = u.OverrideBlank(parms("ApprovalComments"), "")
            Dim internal As Integer = 1 ' default to internal approval (0 = external approval)
            Dim avaTaxEnabled As Long = u.OverrideBlank(f.GetPreference(companyKey, "AvalaraEnabled"), 0)
            Dim avaTaxDisableAutoCalc As Boolean = False
            Dim resp As New ASObject
            ' Both values are company preferences; the tax block below runs only when
            ' AvalaraEnabled is nonzero and AvalaraDisableAutoCalculate is true.
            avaTaxDisableAutoCalc = u.OverrideBlank(f.GetPreference(companyKey, "AvalaraDisableAutoCalculate"), False)
            Dim ds As DataSet
            Dim dr As DataRow

            If estimate Is Nothing Then
                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@EstimateKey", estimateKey)
                d.AddParameter("@AllDetails", 0)
                ds = d.ExecuteDataset("sptEstimateGetAllDetails")
                ' Rows(0) requires the procedure to return at least one row for this key; an empty
                ' first table throws here.
                dr = ds.Tables(0).Rows(0)

                estimate = u.getASObjectFromDataRow(dr)

            End If

            'AvaTax Integration Code Starts
            If avaTaxEnabled And avaTaxDisableAutoCalc Then
                Dim avaSession As New AppSession("company", companyKey)
                ' This company-scoped session value holds a comma-delimited list of estimate keys
                ' whose tax was calculated here, and it is extended only after a calculation
                ' without errors below.
                Dim estimatesCalculatedByAvalaraList As String = u.OverrideBlank(avaSession.getValue("estimatesCalculatedByAvalara", "", ""))
                Dim avaTaxAdd As ASObject = getAvalaraAddresses(u.OverrideBlank(estimate("CampaignKey"), 0), u.OverrideBlank(estimate("ProjectKey"), 0), u.OverrideBlank(estimate("AddressKey"), 0))
                Dim avaFromAddress As ASObject = avaTaxAdd("FromAddress")
                Dim avaToAddress As ASObject = avaTaxAdd("ToAddress")
                Dim errorOccur As Boolean = False

                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@EstimateKey", estimateKey)
                ' Project, campaign and lead keys are passed as 0 for this second load, and tables
                ' 6 and 7 of its result are handed to getAvalaraTaxes.
                d.AddParameter("@ProjectKey", 0)
                d.AddParameter("@CampaignKey", 0)
                d.AddParameter("@LeadKey", 0)

                ' The outer condition already requires avaTaxEnabled to be nonzero, so this branch
                ' always sends AllDetails = 1.
                If avaTaxEnabled Then
                    d.AddParameter("@AllDetails", 1)
                Else
                    d.AddParameter("@AllDetails", 0)
                End If

                Dim dsAva As DataSet = d.ExecuteDataset("sptEstimateGetAllDetails")

                ' Each missing address adds warning -703, so two missing addresses give two
                ' warnings; the approval itself goes on and only the tax calculation is skipped.
                If (avaFromAddress Is Nothing) OrElse (avaFromAddress.Count = 0) Then
                    appendWarning("-703", "")
                    errorOccur = True
                End If

                If (avaToAddress Is Nothing) OrElse (avaToAddress.Count = 0) Then
                    appendWarning("-703", "")
                    errorOccur = True
                End If
                If Not errorOccur Then
                    Dim response As AvaTaxResponse = getAvalaraTaxes(estimateKey, avaFromAddress, avaToAddress, dsAva.Tables(6), dsAva.Tables(7))

                    ' The whole tax result is serialized to JSON with an ISO-style date format so
                    ' it can be stored against the estimate by sptAvalaraTaxDataUpdate.
                    Dim avaTaxDataJsonString As String = jsonSer.SerializeASObject(response.resp, "yyyy'-'MM'-'dd'T'HH':'mm':'ss")

                    ' Only a result without hasError is written: the estimate's sales tax is set
                    ' to totalTax, the JSON is saved against entity tEstimate, the session list is
                    ' updated and a temporary tax row is inserted; on error nothing is saved and
                    ' the approval continues.
                    If Not u.OverrideBlank(response.resp("hasError"), False) Then
                        d.RemoveParameters(False)
                        d.AddParameter("@EstimateKey", estimateKey)
                        d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, u.OverrideBlank(response.resp("totalTax"), 0.0))
                        d.ExecNonQuery("sptEstimateUpdateTaxAvalara")

                        d.RemoveParameters(False)
                        d.AddParameter("@Entity", SqlDbType.VarChar, 50, "tEstimate")
                        d.AddParameter("@EntityKey", SqlDbType.Int, 16, estimateKey)
                        ' The Text parameter's size is the JSON string's length, and the same
                        ' blank-to-empty value is used for both size and content.
                        d.AddParameter("@TaxData", SqlDbType.Text, Len(u.OverrideBlank(avaTaxDataJsonString, "")), u.OverrideBlank(avaTaxDataJsonString, ""))
                        d.ExecNonQuery("sptAvalaraTaxDataUpdate")

                        ' Keys are wrapped in commas so that the Contains check matches whole keys
                        ' only: starting empty, key 42 gives ",42,"; key 57 then appends "57," to
                        ' give ",42,57,"; a later key 5 is tested as ",5,", which does not match
                        ' inside ",57,".
                        If estimatesCalculatedByAvalaraList = "" Then
                            estimatesCalculatedByAvalaraList = "," & estimateKey.ToString() & ","
                        Else
                            If Not estimatesCalculatedByAvalaraList.Contains("," & estimateKey.ToString() & ",") Then
                                estimatesCalculatedByAvalaraList = estimatesCalculatedByAvalaraList + estimateKey.ToString() & ","
                            End If
                        End If
                        avaSession.setValue("estimatesCalculatedByAvalara", estimatesCalculatedByAvalaraList, "")


                        'Insert To Temp Transactions Table.
                        d.RemoveParameters(False)
                        ' Unlike sptAvalaraTaxDataUpdate, which takes the entity as the string
                        ' tEstimate, this procedure takes a numeric entity code, and it records
                        ' the current user as the one who calculated the tax.
                        d.AddParameter("@Entity", 2) 'tEstimate = 2
                        d.AddParameter("@EntityKey", estimateKey)
                        d.AddParameter("@TaxAmount", u.OverrideBlank(response.resp("totalTax"), 0.0))
                        d.AddParameter("@CalculatedBy", userKey)
                        d.ExecNonQuery("sptAvalaraTempTaxInsert")
                    End If
                End If
            End If
            'AvaTax Integration Code Ends

            projectKey = u.OverrideBlank(estimate("ProjectKey"), 0)
            campaignKey = u.OverrideBlank(estimate("CampaignKey"), 0)
            leadKey = u.OverrideBlank(estimate("LeadKey"), 0)
            ' ProjectBilling estimates leave approve here, after any tax step above has already
            ' run, and the caller receives approveCampaignByProject's response, which runs
            ' initRequest and checkAccess again on the same request.
            estType = CInt(u.OverrideBlank(estimate("EstType")))
            If estType = EstimateType.ProjectBilling Then
                Return approveCampaignByProject(request)
            End If
            Dim approvalString As String = "internally"
            Dim externalApprover As Long = u.OverrideBlank(estimate("ExternalApprover"), 0)

            ' Matching the estimate's ExternalApprover to the current user changes both the
            ' Internal flag passed to sptEstimateChangeStatus and the wording of the log entry.
            If externalApprover = userKey Then
                ' The current user is the external approver, so this is an external approval
                internal = 0
                approvalString = "externally"
            End If
            Dim estName As String = ""
            Dim projNum As String = ""
            estName = u.OverrideBlank(estimate("EstimateName"), "")
            If projectKey > 0 Then
                projNum = u.OverrideBlank(estimate("ProjectNumber"), "")
            End If
            ' When both keys are set, the campaign ID overwrites the project number, so the log
            ' entry shows the campaign ID.
            If campaignKey > 0 Then
                projNum = u.OverrideBlank(estimate("CampaignID"), "")
            End If

            d.RemoveParameters(False)
            d.AddParameter("@EstimateKey", estimateKey)
            d.AddParameter("@Status", EstimateStatus.Approved)
            d.AddParameter("@Comments", comment)
            d.AddParameter("@ApprovedQty", u.OverrideBlank(parms("ApprovedQty"), 0))
            d.AddParameter("@Internal", internal)
            ' Only this approval path asks the procedure to set the internal due date;
            ' approveCampaignByProject does not pass this parameter.
            d.AddParameter("@SetInternalDueDateOnApproval", 1)
            d.ExecNonQuery("sptEstimateChangeStatus")
            ' Negative return values map to error codes: -1 to -101, -3 to -103, -5 to -105, and
            ' any other negative value to -104; the estimate is still reloaded and returned below
            ' in every case.
            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case -1
                        appendError("-101", "row", "")
                    Case -3
                        appendError("-103", "row", "")
                    Case -5
                        appendError("-105", "row", "")
                    Case Else
                        appendError("-104", "row", "")
                End Select
            Else
                ' After a successful status change these steps run in order: email with
                ' internalApprove, event log entry, the budgetApproved automation event,
                ' estimateUpdatedRTN, and then EstimateDone on the project when the estimate has
                ' one.
                sendEmail(estimateKey, EstimateStatus.Approved, "internalApprove")
                f.LogEvent(userKey, "Estimate", estimateKey, "Approved", projectKey,
                         "Estimate " & estName & " was approved " & approvalString & IIf(comment.Length > 0, " with this comment: " & comment, ""), projNum)

                addAutomationEvent("project", "budgetApproved", projectKey, estimateKey.ToString, "", Nothing, False, Nothing)
                estimateUpdatedRTN(estimateKey)
                If projectKey > 0 Then
                    d.RemoveParameters(False)
                    d.AddParameter("@CompanyKey", companyKey)
                    d.AddParameter("@ProjectKey", projectKey)
                    ' The CompanyKey condition limits the flag update to a project of the current
                    ' company.
                    d.ExecNonQuery(CommandType.Text, "Update tProject Set EstimateDone = 1 Where CompanyKey = @CompanyKey And ProjectKey = @ProjectKey")
                End If
            End If

            ' Reloading after the status change returns the estimate as it now stands, including
            ' after a failed change, so the client always receives the current row in data.
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@EstimateKey", estimateKey)
            d.AddParameter("@ProjectKey", projectKey)
            d.AddParameter("@CampaignKey", campaignKey)
            d.AddParameter("@LeadKey", leadKey)
            d.AddParameter("@AllDetails", 0)
            ds = d.ExecuteDataset("sptEstimateGetAllDetails")
            dr = ds.Tables(0).Rows(0)

            estimate = u.getASObjectFromDataRow(dr)

            data.Add("estimate", estimate)
            ' Campaign recalculation and the approval notification run only when no error was
            ' recorded during this request.
            If errorsExist = False Then
                ' Uses the ProjectKey of the reloaded row rather than the field set earlier.
                Dim projectKeyParam As Long = u.OverrideBlank(estimate("ProjectKey"), 0)
                CalcCampaignEstimates(projectKeyParam)
                u.notificationApprovalStatusUpdate(companyKey, userKey, NotificationType.Estimate, estimateKey, "approved")
            End If
            Return Me.setResponse()
        End Function
        ''' <summary>
        ''' Finds the campaign of the given project and calls
        ''' sptEstimateUpdateCampaignWithProjectsEstimates once for each estimate that
        ''' sptEstimateGetCampaignList returns, and does nothing when the project row is missing.
        ''' The parameter and the local campaignKey shadow the class fields, so the fields set by
        ''' approve are left as they are. A project with no campaign still queries the list with
        ''' CampaignKey 0.
        ''' </summary>
        Private Sub CalcCampaignEstimates(projectKey As Long)
            Dim proj As DataRow = f.GetProjectRow(projectKey)
            Dim campaignKey As Long
            Dim dt As DataTable
            Dim estimateKey1 As Long
            If IsNothing(proj) = False Then
                campaignKey = u.OverrideBlank(proj("CampaignKey"), 0)
                d.RemoveParameters(False)
                d.AddParameter("@CampaignKey", campaignKey)
                dt = d.ExecuteDataTable("sptEstimateGetCampaignList")
                For Each dr As DataRow In dt.Rows
                    estimateKey1 = u.OverrideBlank(dr("EstimateKey"), 0)
                    d.RemoveParameters(False)
                    d.AddParameter("@EstimateKey", estimateKey1)
                    d.ExecNonQuery("sptEstimateUpdateCampaignWithProjectsEstimates")
                Next
            End If
        End Sub

        ''' <summary>
        ''' Campaign Estimate is approved by project Sets the status of all the estimates in project to Internally approved
        ''' </summary>
        ''' <param name="request">ASObject request sent from the client</param>
        ''' <returns>Response to send back to the client</returns>
        Public Function approveCampaignByProject(ByVal request As ASObject) As ASObject
            ' Reached either directly or from approve; in the second case initRequest is called
            ' again with the same request.
            If Not Me.initRequest(request, True) Then
                Return response
            End If

            estimateKey = u.OverrideBlank(parms("EstimateKey"), 0)
            If checkAccess("tEstimate", estimateKey) = False Then
                Return Me.setResponseAccessDenied()
            End If

            ' An estimate passed in the request parameters is used as is; only when none is
            ' present is the row loaded from the database.
            estimate = parms("estimate")
            Dim ds As DataSet
            Dim dr As DataRow

            If estimate Is Nothing Then
                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@EstimateKey", estimateKey)
                d.AddParameter("@AllDetails", 0)
                ds = d.ExecuteDataset("sptEstimateGetAllDetails")
                dr = ds.Tables(0).Rows(0)

                estimate = u.getASObjectFromDataRow(dr)

            End If

            projectKey = u.OverrideBlank(estimate("ProjectKey"), 0)
            campaignKey = u.OverrideBlank(estimate("CampaignKey"), 0)
            leadKey = u.OverrideBlank(estimate("LeadKey"), 0)
            estType = CInt(u.OverrideBlank(estimate("EstType")))

            Dim estName As String = ""
            Dim projNum As String = ""
            estName = u.OverrideBlank(estimate("EstimateName"), "")
            If projectKey > 0 Then
                projNum = u.OverrideBlank(estimate("ProjectNumber"), "")
            End If
            If campaignKey > 0 Then
                projNum = u.OverrideBlank(estimate("CampaignID"), "")
            End If

            ' Always an internal approval with an empty comment and zero quantity, whatever the
            ' request holds or who the ExternalApprover is; the -5 mapping used by approve is
            ' absent here, so -5 reports -104.
            d.RemoveParameters(False)
            d.AddParameter("@EstimateKey", estimateKey)
            d.AddParameter("@Status", EstimateStatus.Approved)
            d.AddParameter("@Comments", "")
            d.AddParameter("@ApprovedQty", 0)
            d.AddParameter("@Internal", 1)
            d.ExecNonQuery("sptEstimateChangeStatus")
            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case -1
                        appendError("-101", "row", "")
                    Case -3
                        appendError("-103", "row", "")
                    Case Else
                        appendError("-104", "row", "")
                End Select
            Else
                sendEmail(estimateKey, EstimateStatus.Approved)
                f.LogEvent(userKey, "Estimate", estimateKey, "Approved", projectKey,
                      "Estimate " & estName & " was approved internally", projNum)
                addAutomationEvent("project", "budgetApproved", projectKey, estimateKey.ToString, "", Nothing, False, Nothing)
                estimateUpdatedRTN(estimateKey)
                ' Linked project estimates come from tEstimateProject rows whose EstimateKey is
                ' this campaign estimate, excluding those whose InternalStatus is 4.
                Dim sql As String = "Select ep.ProjectKey, ep.ProjectEstimateKey, e.EstimateName "
                sql &= " From tEstimateProject ep (nolock) "
                sql &= " inner join tEstimate e (nolock) on ep.ProjectEstimateKey = e.EstimateKey "
                sql &= " Where ep.EstimateKey = " & estimateKey
                sql &= " And e.InternalStatus <> 4 "
                Dim dv As DataView = d.ExecuteDataView(CommandType.Text, sql)
                ' Each linked estimate gets the same internal approval; a negative return for one
                ' skips its email, log and events without adding an error, and the loop moves on
                ' to the next.
                If d.Populated Then
                    For Each row As DataRowView In dv
                        Dim projectEstimateKey As Long = u.OverrideNull(row("ProjectEstimateKey"))
                        Dim lProjKey As Long = u.OverrideNull(row("ProjectKey"))
                        estName = u.OverrideNull(row("EstimateName"))

                        d.RemoveParameters(False)
                        d.AddParameter("@EstimateKey", projectEstimateKey)
                        d.AddParameter("@Status", EstimateStatus.Approved)
                        d.AddParameter("@Comments", "")
                        d.AddParameter("@ApprovedQty", 0)
                        d.AddParameter("@Internal", 1)
                        d.ExecNonQuery("sptEstimateChangeStatus")
                        If d.ReturnValue >= 0 Then
                            sendEmail(projectEstimateKey, EstimateStatus.Approved)
                            ' The log entry uses the linked estimate's own name and project key
                            ' but the projNum worked out for the campaign estimate.
                            f.LogEvent(userKey, "Estimate", projectEstimateKey, "Approved", lProjKey,
                                  "Estimate " & estName & " was approved internally", projNum)
                            addAutomationEvent("project", "budgetApproved", lProjKey, projectEstimateKey.ToString, "", Nothing, False, Nothing)
                            estimateUpdatedRTN(projectEstimateKey)
                        End If
                    Next

                End If

            End If

            ' As in approve, the returned estimate is reloaded with the keys read before the
            ' status change, whether or not that change succeeded.
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@EstimateKey", estimateKey)
            d.AddParameter("@ProjectKey", projectKey)
            d.AddParameter("@CampaignKey", campaignKey)
            d.AddParameter("@LeadKey", leadKey)
            d.AddParameter("@AllDetails", 0)
            ds = d.ExecuteDataset("sptEstimateGetAllDetails")
            dr = ds.Tables(0).Rows(0)

            estimate = u.getASObjectFromDataRow(dr)

            data.Add("estimate", estimate)
            ' Only the campaign estimate itself gets the approval notification; the linked project
            ' estimates do not.
            If errorsExist = False Then
                u.notificationApprovalStatusUpdate(companyKey, userKey, NotificationType.Estimate, estimateKey, "approved")
            End If
            Return Me.setResponse()
        End Function

#End Region
#Region "reject estimate"

        ''' <summary>
        ''' Estimate is rejected by the internal user Sets the status of the estimate to
        ''' InternallyRejected
        ''' </summary>
        ''' <param name="request">ASObject request sent from the client</param>
        ''' <returns>Response to send back to the client</returns>
        Public Function reject(ByVal request As ASObject) As ASObject
            ' Follows the same path as approve but has no tax step, no ProjectBilling hand-off, no
            ' automation event, no project flag update and no notification, and any negative
            ' status result is reported as -201.
            If Not Me.initRequest(request, True, True) Then
                Return response
            End If

            estimateKey = u.OverrideBlank(parms("EstimateKey"), 0)
            If checkAccess("tEstimate", estimateKey) = False Then
                Return Me.setResponseAccessDenied()
            End If

            ' As in approve, clearing estimate forces the database load below.
            estimate = Nothing
            Dim comment As String = u.OverrideBlank(parms("ApprovalComments"), "")
            Dim internal As Integer = 1 ' default to internal rejection
            Dim ds As DataSet
            Dim dr As DataRow

            If estimate Is Nothing Then
                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@EstimateKey", estimateKey)
                d.AddParameter("@AllDetails", 0)
                ds = d.ExecuteDataset("sptEstimateGetAllDetails")
                dr = ds.Tables(0).Rows(0)

                estimate = u.getASObjectFromDataRow(dr)

            End If

            projectKey = u.OverrideBlank(estimate("ProjectKey"), 0)
            campaignKey = u.OverrideBlank(estimate("CampaignKey"), 0)
            leadKey = u.OverrideBlank(estimate("LeadKey"), 0)

            Dim estName As String = ""
            Dim projNum As String = ""
            estName = u.OverrideBlank(estimate("EstimateName"), "")
            If projectKey > 0 Then
                projNum = u.OverrideBlank(estimate("ProjectNumber"), "")
            End If
            If campaignKey > 0 Then
                projNum = u.OverrideBlank(estimate("CampaignID"), "")
            End If

            ' A user who is the estimate's ExternalApprover records an external rejection with
            ' Internal = 0; unlike approve, the log text does not say whether the rejection was
            ' internal or external.
            Dim externalApprover As Long = u.OverrideBlank(estimate("ExternalApprover"), 0)

            If externalApprover = userKey Then
                ' The current user is the external approver, so this is an external rejection
                internal = 0
            End If

            d.RemoveParameters(False)
            d.AddParameter("@EstimateKey", estimateKey)
            d.AddParameter("@Status", EstimateStatus.Rejected)
            d.AddParameter("@Comments", comment)
            ' ApprovedQty is taken from the request and passed even though the status is Rejected.
            d.AddParameter("@ApprovedQty", u.OverrideBlank(parms("ApprovedQty"), 0))
            d.AddParameter("@Internal", internal)
            d.ExecNonQuery("sptEstimateChangeStatus")
            If d.ReturnValue < 0 Then
                appendError("-201", "row", "")
            Else
                sendEmail(estimateKey, EstimateStatus.Rejected)
                f.LogEvent(userKey, "Estimate", estimateKey, "Rejected", projectKey,
                         "Estimate " & estName & " was rejected" & IIf(comment.Length > 0, " with this comment: " & comment, ""), projNum)

                estimateUpdatedRTN(estimateKey)
            End If

            ' The estimate is reloaded and returned whether or not the status change succeeded, so
            ' the client sees its current status after a failure too.
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@EstimateKey", estimateKey)
            d.AddParameter("@ProjectKey", projectKey)
            d.AddParameter("@CampaignKey", campaignKey)
            d.AddParameter("@LeadKey", leadKey)
            d.AddParameter("@AllDetails", 0)
            ds = d.ExecuteDataset("sptEstimateGetAllDetails")
            dr = ds.Tables(0).Rows(0)

            estimate = u.getASObjectFromDataRow(dr)

            data.Add("estimate", estimate)
            Return Me.setResponse()
        End Function

#End Region

    End Class
End Namespace
