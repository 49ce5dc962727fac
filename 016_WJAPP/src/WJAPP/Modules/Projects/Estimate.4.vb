' Handles estimates on the server: it deletes an estimate and logs the deletion against its
' project or campaign, recalculates sales tax through Avalara and stores the result, and saves
' expense lines. Each handler here except getEstimateTaskExpenseData starts with initRequest and
' returns early when it fails. Deleting, tax recalculation and expense saving then check access
' and load keys into shared fields such as estimateKey, which later calls in the same handler
' read. Each handler except getEstimateTaskExpenseData ends with setResponse, so errors added
' along the way reach the caller.
Imports WJAPP.Modules
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Base
Imports GALTEVIO.Framework.Processor
Imports GALTEVIO.Framework.Model
Imports GALTEVIO.Framework.Rules
Imports GALTEVIO.Framework.Converters
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Projects
    Partial Public Class Estimate
        Inherits TransactionEntryBase
        Implements IValidation

        Dim estimateTaskExpense As Array
        ''' <summary>
        ''' Set from the estimate's LeadKey when deleting, and zero when that value is blank.
        ''' </summary>
        Dim leadKey As Long

        ''' <summary>
        ''' Reads the estimate object from the request to build the log label, then runs
        ''' sptEstimateDelete and logs the event only when the procedure reports no errors and a
        ''' non-negative return value.
        ''' </summary>
        Public Overrides Function deleteData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            Dim estNumber As String = ""
            Dim projectNumber As String = ""
            If Not initRequest(request) Then
                Return response
            End If
            ' A blank key becomes 0, and the access check then runs against that value.
            estimateKey = OverrideBlank(parms("EstimateKey"), 0, "")
            If Not checkAccess("tEstimate", estimateKey, "prjeditestimate") Then Return setResponseAccessDenied()
            estimate = parms("estimate")
            projectKey = OverrideBlank(estimate("ProjectKey"), 0)
            campaignKey = OverrideBlank(estimate("CampaignKey"), 0)
            leadKey = OverrideBlank(estimate("LeadKey"), 0)
            Dim dt As DataTable
            estNumber = OverrideBlank(estimate("EstimateName"), "")
            ' Each lookup reads the first returned row, so the label comes from the project number
            ' or the campaign ID.
            If projectKey > 0 Then
                dt = d.ExecuteDataTable(CommandType.Text, "Select ProjectNumber from tProject (NOLOCK) Where ProjectKey = " & projectKey.ToString)
                projectNumber = OverrideBlank(dt.Rows(0)("ProjectNumber"), "")
            End If
            ' When both keys are above zero, the campaign ID overwrites the project number read
            ' just above.
            If campaignKey > 0 Then
                d.RemoveParameters()
                dt = d.ExecuteDataTable(CommandType.Text, "Select CampaignID from tCampaign (NOLOCK) Where CampaignKey = " & campaignKey.ToString)
                projectNumber = OverrideBlank(dt.Rows(0)("CampaignID"), "")
            End If

            d.RemoveParameters()
            d.AddParameter("@EstimateKey", SqlDbType.Int, 16, estimateKey)
            d.ExecNonQuery("sptEstimateDelete")
            If d.ErrorCount = 0 Then
                ' A negative return value means the delete was refused; only -1 adds an error
                ' message, so other negative codes finish without error text.
                If d.ReturnValue < 0 Then
                    If d.ReturnValue = -1 Then
                        appendError("You can not delete an approved estimate", "row", "", "")
                    End If
                Else
                    ' Campaign deletions pass 0 as the project key and put the campaign key last,
                    ' while project deletions pass the project key.
                    If campaignKey > 0 Then
                        f.LogEvent(userKey, "Estimate", estimateKey, "Deleted", 0, "Estimate " & estNumber & " was deleted ", projectNumber, "", campaignKey)
                    Else
                        f.LogEvent(userKey, "Estimate", estimateKey, "Deleted", projectKey, "Estimate " & estNumber & " was deleted ", projectNumber)
                    End If
                    ' Runs only after a successful delete, with True as its second argument.
                    estimateUpdatedRTN(estimateKey, True)
                End If
            End If
            Return setResponse()
        End Function


        ''' <summary>
        ''' Only initializes the request and returns the response; no estimate data is saved here.
        ''' </summary>
        Public Overrides Function updateData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request) Then
                Return response
            End If
            Return setResponse()
        End Function
        ''' <summary>
        ''' Returns an empty ASObject when sptAvalaraTempTaxGet finds no row, otherwise the row with
        ''' LastCalculatedDate shifted to the user's time zone.
        ''' </summary>
        Private Function getAvalaraTempTaxes(entity As Long, entityKey As Long) As ASObject
            Dim resp As New ASObject
            d.RemoveParameters()
            d.AddParameter("@Entity", entity)
            d.AddParameter("@EntityKey", entityKey)
            Dim row = d.ExecuteDataRow("sptAvalaraTempTaxGet")
            If row IsNot Nothing Then
                RowToLocalTime(row, "LastCalculatedDate", Me.timeZoneIndex)
                resp = getASObjectFromDataRow(row)
            End If
            Return resp
        End Function
        ''' <summary>
        ''' Loads the full estimate, sends its lines to Avalara, and on success stores the total
        ''' tax, the raw JSON reply and a temp tax record, and adds the estimate to a per-company
        ''' list.
        ''' </summary>
        Public Function reCalculateTaxesAvalara(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request) Then
                Return response
            End If
            estimateKey = OverrideBlank(parms("estimateKey"), 0, "")
            If Not checkAccess("tEstimate", estimateKey, "prjeditestimate") Then Return setResponseAccessDenied()

            ' A blank preference counts as 0, which skips the whole recalculation; any nonzero
            ' value enables it.
            Dim isAvalaraEnabled As Long = OverrideBlank(f.GetPreference(companyKey, "AvalaraEnabled"), 0, "")
            If isAvalaraEnabled Then

                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@EstimateKey", estimateKey)
                ' Zero project, campaign and lead keys are passed, so the estimate key alone
                ' selects the details.
                d.AddParameter("@ProjectKey", 0)
                d.AddParameter("@CampaignKey", 0)
                d.AddParameter("@LeadKey", 0)
                Dim tblSet As DataSet = d.ExecuteDataset("sptEstimateGetAllDetails")
                Dim estRow As DataRow = tblSet.Tables(0).Rows(0)

                Dim estData As New ASObject
                estData = getASObjectFromDataRow(estRow, False)
                Dim companySession As New AppSession("company", companyKey)
                ' A comma-delimited list of estimate keys kept in the company session.
                Dim listOfEstimatesCalculated As String = OverrideBlank(companySession.getValue("estimatesCalculatedByAvalara"))

                '** recalculate avatax
                If (OverrideBlank(estData("ExternalApprover"), 0) > 0 And OverrideBlank(estData("ExternalStatus"), 0) = 4) Or
                (OverrideBlank(estData("ExternalApprover"), 0) = 0 And OverrideBlank(estData("InternalStatus"), 0) = 4 And OverrideBlank(estData("EstType"), 0) <> 6) Then
                    Return setResponse()
                End If
                Dim toFromaddress = getAvalaraAddresses(OverrideBlank(estData("CampaignKey"), 0), OverrideBlank(estData("ProjectKey"), 0), OverrideBlank(estData("AddressKey"), 0))
                Dim fromAddress = toFromaddress("FromAddress")
                Dim toAddress = toFromaddress("ToAddress")
                ' Tables 6 and 7 of the detail set supply the data for the tax request.
                Dim aResponse As AvaTaxResponse = getAvalaraTaxes(estimateKey, fromAddress, toAddress, tblSet.Tables(6), tblSet.Tables(7))
                Dim strJson As String = jsonSer.SerializeASObject(aResponse.resp)
                ' When the reply carries hasError, nothing is written and the response returns
                ' without an error message.
                If Not OverrideBlank(aResponse.resp("hasError"), False) Then
                    ' Both tax keys are zeroed and Avalara's total, rounded to 2 places, is used
                    ' as the single tax amount.
                    estData("SalesTaxKey") = 0
                    estData("SalesTaxAmount") = OverrideBlank(aResponse.resp("totalTax"), 0.0, "", 2)
                    estData("SalesTax2Key") = 0
                    estData("SalesTax2Amount") = 0
                    estData("TaxableTotal") = OverrideBlank(aResponse.resp("totalTax"), 0.0, "", 2)
                    '** update tax
                    d.RemoveParameters()
                    d.AddParameter("@EstimateKey", estimateKey)
                    d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, OverrideBlank(aResponse.resp("totalTax"), 0.0, "", 2))
                    d.ExecNonQuery("sptEstimateUpdateTaxAvalara")
                    d.RemoveParameters()
                    d.AddParameter("@Entity", SqlDbType.VarChar, 50, "tEstimate")
                    d.AddParameter("@EntityKey", SqlDbType.Int, 16, estimateKey)
                    d.AddParameter("@TaxData", SqlDbType.Text, Len(OverrideBlank(strJson, "")), OverrideBlank(strJson, ""))
                    d.ExecNonQuery("sptAvalaraTaxDataUpdate")

                    ' Each key is wrapped in commas: an empty list plus key 57 gives ",57,", then
                    ' key 63 gives ",57,63,", and the search for ",5," cannot match inside 57.
                    If listOfEstimatesCalculated = "" Then
                        listOfEstimatesCalculated = "," & estimateKey.ToString & ","
                    Else
                        If Not listOfEstimatesCalculated.Contains("," & estimateKey.ToString & ",") Then
                            listOfEstimatesCalculated = listOfEstimatesCalculated & estimateKey.ToString & ","
                        End If
                    End If
                    companySession.setValue("estimatesCalculatedByAvalara", listOfEstimatesCalculated)

                    'add new data to temp avalara
                    d.RemoveParameters()
                    d.AddParameter("@Entity", 2)
                    d.AddParameter("@EntityKey", estimateKey)
                    d.AddParameter("@TaxAmount", OverrideBlank(aResponse.resp("totalTax"), 0.0, "", 2))
                    d.AddParameter("@CalculatedBy", userKey)
                    d.ExecNonQuery("sptAvalaraTempTaxInsert")
                End If
            End If
            Return setResponse()
        End Function

        ''' <summary>
        ''' Saves the estimate's expense lines in one batch, then reloads the list so the reply
        ''' holds the saved rows.
        ''' </summary>
        Public Function updateExpenseData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request) Then
                Return response
            End If
            estimateKey = OverrideBlank(parms("EstimateKey"))
            If Not checkAccess("tEstimate", estimateKey, "", True) Then Return setResponseAccessDenied()

            Dim dm As New DataManager(parms("expenseData"))

            ' The key map from updateDM pairs the submitted rows with the EstimateTaskExpenseKey
            ' values from the save.
            response("keyMap") = updateDM(dm, "expenseData", "EstimateTaskExpenseKey", AddressOf insertExpenseLine, AddressOf updateExpenseLine, AddressOf deleteExpenseLine)

            getEstimateTaskExpenseData(request)

            Return setResponse()
        End Function
        ''' <summary>
        ''' Ignores its argument and reads the estimateKey field, so the caller must set that field
        ''' first; the list goes into data under "estimateTaskExpense".
        ''' </summary>
        Public Function getEstimateTaskExpenseData(ByVal item As com.TheSilentGroup.Fluorine.ASObject) As Long
            d.RemoveParameters()
            d.AddParameter("@EstimateKey", SqlDbType.Int, 16, estimateKey)
            Dim ds As DataSet = d.ExecuteDataset("sptEstimateTaskExpenseGetList")
            data.Add("estimateTaskExpense", ds.Tables(0))
        End Function


    End Class
End Namespace
