' Gathers everything the estimate editor needs into one response and prepares Avalara sales tax
' data for an estimate. getData checks access, runs one multi-result stored procedure and files
' each result table under a named key of the shared data object. It then adds labor detail, the
' project, attachments and, when Avalara is enabled, stored tax values that override the
' estimate's tax fields. getAvalaraAddresses picks the seller and client addresses from a campaign
' or project, and getAvalaraTaxes builds and submits a tax transaction from labor and expense
' lines. Every query goes through the shared helper d, whose parameter list is cleared before each
' call.
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Projects
    Partial Public Class Estimate
        Inherits GALTEVIO.Framework.TransactionEntryBase
        Implements GALTEVIO.Framework.IValidation

        'Main Parameters

        Public Overrides Function getData(request As ASObject) As ASObject
            ' When request setup fails, the response it already prepared is returned unchanged.
            If Not initRequest(request, True, False) Then Return response
            ' A blank key becomes 0, and a key of 0 later skips the attachments query.
            estimateKey = overrideBlank(parms("EstimateKey"), 0)

            ' Access is refused only when both the edit and the view permission fail; VB's
            ' non-short-circuit And evaluates both checks every time.
            If Not checkAccess("tEstimate", estimateKey, "prjeditestimate", True, False, False, "") And Not checkAccess("tEstimate", estimateKey, "prjviewestimate", True, False, False, "") Then
                Return setResponseAccessDenied()
            End If

            projectKey = overrideBlank(parms("ProjectKey"), 0)
            campaignKey = overrideBlank(parms("CampaignKey"), 0)
            leadKey = overrideBlank(parms("LeadKey"), 0)


            ' Package setup for the listed pages and preferences runs only while the "loaded" flag
            ' is not set, so later requests skip it.
            If Not loaded("loaded") Then
                Dim pages As String = "adminviewcostrate,prjeditestimaterates,quote_edit,purch_editpo,media_editio,media_editbc,prjunappestimate,adminUserSettings,prjeditspecs,prjrecalcrates,prjeditestimate,prjviewestimate"
                Dim preferences As String = "Customizations,RequireItems,RequireTasks,RequireClasses,UseClass,UseTasks,EstimateExternalLoginNotRequired,CurrencyID,EnableInvoiceEstimateLayouts,UseApprovalComments,UseRejectComments,RequireApprovalComments,RequireRejectComments,AvalaraEnabled,ExcludeExternalApprover"
                Dim settings As String = "EstShowCostRate,EstShowServiceCode"
                packageSetup(data, "", pages, preferences, "estimateEdit|estimateExpense", "")
            End If

            'check to load editor and keep loading down this request
            If overrideBlank(parms("loadWebDav"), 0) = 1 Or Not loaded("loaded") Then
                '### add webdav data to this request response
                GALTEVIO.Framework.WebDAVUtils.initWebdav(companyKey, userKey, data, 0)
            End If

            ' A blank preference becomes 0, so Avalara handling below runs only for a nonzero
            ' stored value.
            Dim avalaraEnabled = overrideBlank(f.GetPreference(companyKey, "AvalaraEnabled"), 0)
            Dim avalaraDisableAutoCalculate As Boolean = False
            Dim salesTaxes As ASObject = New ASObject()
            Dim taxAmount As Double = 0.0

            If avalaraEnabled Then
                ' The auto-calculate setting is read only when Avalara is enabled; otherwise it
                ' stays False.
                avalaraDisableAutoCalculate = overrideBlank(f.GetPreference(companyKey, "AvalaraDisableAutoCalculate"), False)
            End If

            ' Parameters are cleared so that values from an earlier call are not sent with this
            ' procedure.
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@EstimateKey", estimateKey)
            d.AddParameter("@ProjectKey", projectKey)
            d.AddParameter("@CampaignKey", campaignKey)
            d.AddParameter("@LeadKey", leadKey)
            Dim dsData As DataSet = d.ExecuteDataset("sptEstimateGetAllDetails")
            ' Rows(0) needs the first result table to hold at least one row, or an exception is
            ' thrown here.
            Dim dtData As DataRow = dsData.Tables(0).Rows(0)
            Dim estimateData As New ASObject
            estimateData = getASObjectFromDataRow(dtData)
            ' Tables are mapped by position, so these indexes must follow the order in which the
            ' procedure returns its result sets.
            data.Add("estimateTaskLaborSummary", dsData.Tables(1))
            'LaborLevels Summary of Budget vs Sold
            data.Add("estimateTaskLaborSummary2", dsData.Tables(2))
            data.Add("estimateService", dsData.Tables(3))
            data.Add("estimateUser", dsData.Tables(4))
            data.Add("estimateTask", dsData.Tables(5))
            data.Add("estimateTaskLabor", dsData.Tables(6))
            data.Add("estimateTaskExpense", dsData.Tables(7))
            data.Add("estimateNotify", dsData.Tables(8))
            data.Add("task", dsData.Tables(9))
            ' The same DataTable from index 9 is stored under both "task" and "task2".
            data.Add("task2", dsData.Tables(9))
            data.Add("address", dsData.Tables(10))
            data.Add("campaignSegment", dsData.Tables(11))
            data.Add("estimateTemplate", dsData.Tables(12))
            data.Add("estimateProject", dsData.Tables(13))
            data.Add("estimateTaskLaborLevel", dsData.Tables(14))
            data.Add("order", dsData.Tables(15))
            data.Add("estimateTaskLaborTitle", dsData.Tables(16))
            data.Add("estimateTitle", dsData.Tables(17))
            data.Add("segmentTitleCartesianProduct", dsData.Tables(18))
            d.RemoveParameters()
            d.AddParameter("@EstimateKey", estimateKey)
            d.AddParameter("@TaskKey", 0)
            d.AddParameter("@CampaignSegmentKey", 0)
            Dim dtLaborDetail As DataTable = d.ExecuteDataTable("sptEstimateTaskLaborGetDetail")

            data.Add("estimateTaskLaborDetail", dtLaborDetail)

            'These are needed when adding labor items from the Add Labor popup
            d.RemoveParameters()
            ' The project key comes from the loaded estimate row, not from the request parameter
            ' read earlier.
            d.AddParameter("@ProjectKey", estimateData("ProjectKey"))
            data("project") = d.ExecuteASObject("sptProjectGet")

            ' Defaults to False and is switched to True below only on the Avalara paths.
            data("calculatedByAvalara") = False

            If estimateKey > 0 Then
                'Add Attachments datatable
                d.RemoveParameters()
                d.AddParameter("@AssociatedEntity", "tEstimate")
                d.AddParameter("@EntityKey", estimateKey)
                data.Add("attachments", d.ExecuteDataTable("sptAttachmentGetEntityList"))
            End If

            If avalaraEnabled Then
                Dim appSes As New GALTEVIO.Framework.AppSession("company", companyKey)
                ' The company session value holds estimate keys as a comma-delimited list.
                Dim calculatedEstimateStr As String = overrideBlank(appSes.getValue("estimatesCalculatedByAvalara", "", ""))

                ' Commas on both sides make the match exact: with ",12,34," key 12 matches, but
                ' keys 1, 2 and 123 do not.
                If calculatedEstimateStr.Contains("," & estimateKey.ToString & ",") Then
                    data("calculatedByAvalara") = True
                End If

                If avalaraDisableAutoCalculate Then
                    ' With auto-calculation turned off, taxes are read from the stored temporary
                    ' result for this estimate instead of being recalculated.
                    salesTaxes = getAvalaraTempTaxes(GALTEVIO.Framework.TransactionEntryBase.AvalaraCalculationLevel.EstimateLevel, estimateKey)

                    ' When stored taxes exist, their amount replaces the first sales tax, the
                    ' second tax is zeroed, both tax keys become 0 and TaxableTotal is set to the
                    ' same amount.
                    If salesTaxes.Count > 0 Then
                        taxAmount = salesTaxes("TaxAmount")
                        data.Add("LastCalculatedDate", salesTaxes("LastCalculatedDate"))
                        estimateData("SalesTaxKey") = 0
                        estimateData("SalesTaxAmount") = taxAmount
                        estimateData("SalesTax2Key") = 0
                        estimateData("SalesTax2Amount") = 0
                        estimateData("TaxableTotal") = taxAmount
                    End If
                    ' The flag is set even when no stored taxes were found.
                    data("calculatedByAvalara") = True
                End If
            End If

            Dim logkey As String = ""
            If estimateData IsNot Nothing Then
                ' The label falls back to "Estimate" when the number is blank, so a blank number
                ' with name "Spring" logs "Estimate Spring".
                logkey = overrideBlank(estimateData("EstimateNumber"), "Estimate") & " " & overrideBlank(estimateData("EstimateName"), "")
                f.logAppHistory(companyKey, userKey, "Billing", "projects.estimates.edit", overrideBlank(parms("EstimateKey"), 0), logkey, "", "i-billing", False, "")
            End If
            data.Add("estimate", estimateData)

            Return setResponse()
        End Function

        ''' <summary>
        ''' A campaign takes priority over a project, and Nothing is returned when neither key is
        ''' positive. The from address comes from the GL company and the to address from the client,
        ''' narrowed by the optional estimate address key.
        ''' </summary>
        Private Function getAvalaraAddresses(campaignKey As Integer, projectKey As Integer, Optional estimateAddressKey As Integer = 0) As ASObject
            Dim Addresses As ASObject = New ASObject()
            Dim GLCompanyKey, ClientKey As Long

            If overrideBlank(campaignKey, 0) > 0 Then
                Dim Campaign As ASObject = getASObjectFromDataRow(f.GetCampaignRow(campaignKey))
                GLCompanyKey = overrideBlank(Campaign("GLCompanyKey"), 0)
                ClientKey = overrideBlank(Campaign("ClientKey"), 0)
            ElseIf overrideBlank(projectKey, 0) > 0 Then
                Dim project As ASObject = getASObjectFromDataRow(f.GetProjectRow(projectKey))
                GLCompanyKey = overrideBlank(project("GLCompanyKey"), 0)
                ClientKey = overrideBlank(project("ClientKey"), 0)
            Else
                Return Nothing
            End If


            Dim FromAddress As ASObject = f.GetCompanyAddress(GLCompanyKey, companyKey)
            Dim ToAddress As ASObject = f.GetClientAddress(ClientKey, estimateAddressKey)

            Addresses.Add("FromAddress", FromAddress)
            Addresses.Add("ToAddress", ToAddress)

            Return Addresses
        End Function

        ''' <summary>
        ''' GL company and client are resolved from the estimate's campaign, then its project, then
        ''' its lead. The method builds a header, one line per labor row and one per expense row,
        ''' then submits them. It stops with a hasError response at the first line that has no tax
        ''' code, and returns an empty response when there are no lines.
        ''' </summary>
        Private Function getAvalaraTaxes(targetEstimateKey As Long, FromAddress As ASObject, ToAddress As ASObject, LaborTransactions As DataTable, ExpenseTransactions As DataTable) As GALTEVIO.Framework.AvaTaxResponse
            Dim ClientKey, GLCompanyKey As Long
            Dim aTw As New GALTEVIO.Framework.AvaTaxResponse(Nothing)
            Dim aT As GALTEVIO.Framework.AvalaraAvaTax

            Dim avalaraTransaction As ASObject = New ASObject()
            Dim invoiceHeader As ASObject = New ASObject()
            Dim taxCodeData As DataRow

            Dim invoiceItems As ArrayList = New ArrayList
            Dim laborItems As ArrayList = New ArrayList
            Dim manualLines As ArrayList = New ArrayList
            Dim invoiceItem As ASObject

            Dim estimateRow As DataRow = f.GetEstimateRow(targetEstimateKey)

            If overrideBlank(estimateRow("CampaignKey"), 0) > 0 Then
                Dim Campaign As ASObject = getASObjectFromDataRow(f.GetCampaignRow(estimateRow("CampaignKey")))
                GLCompanyKey = overrideBlank(Campaign("GLCompanyKey"), 0)
                ClientKey = overrideBlank(Campaign("ClientKey"), 0)
            ElseIf overrideBlank(estimateRow("ProjectKey"), 0) > 0 Then
                Dim project As ASObject = getASObjectFromDataRow(f.GetProjectRow(estimateRow("ProjectKey")))
                GLCompanyKey = overrideBlank(project("GLCompanyKey"), 0)
                ClientKey = overrideBlank(project("ClientKey"), 0)
            ElseIf overrideBlank(estimateRow("LeadKey"), 0) > 0 Then
                Dim lead As ASObject = getASObjectFromDataRow(f.GetLeadRow(estimateRow("LeadKey")))
                GLCompanyKey = overrideBlank(lead("GLCompanyKey"), 0)
                ClientKey = overrideBlank(lead("ClientKey"), 0)
            End If

            ' The company row is looked up by the client key, so the exemption fields below
            ' describe the client; with no campaign, project or lead the key stays at 0.
            Dim myCompany As ASObject = getASObjectFromDataRow(f.GetCompanyRow(ClientKey))

            avalaraTransaction.Add("data", New ASObject())

            invoiceHeader("InvoiceDate") = Now.Date
            invoiceHeader("ClientID") = "ClientID"
            invoiceHeader("HeaderComment") = "Comment"

            ' Tax exemption flag and reason default to 0 and an empty string when the client row
            ' has no values.
            invoiceHeader("AvalaraTaxExempt") = overrideBlank(myCompany("AvalaraTaxExempt"), 0)
            invoiceHeader("AvalaraTaxExemptReason") = overrideBlank(myCompany("AvalaraTaxExemptReason"), "")

            avalaraTransaction("data")("invoiceHeader") = invoiceHeader

            Dim i As Integer
            ' Each labor row gets its tax code from a hierarchy lookup keyed by client, campaign,
            ' project, optional task and the service.
            For i = 0 To LaborTransactions.Rows.Count - 1 Step 1
                Dim laborItem As DataRow = LaborTransactions.Rows(i)

                d.RemoveParameters()
                d.AddParameter("@ClientKey", ClientKey)
                d.AddParameter("@CampaignKey", overrideBlank(estimateRow("CampaignKey"), 0))
                d.AddParameter("@ProjectKey", overrideBlank(estimateRow("ProjectKey"), 0))

                ' TaskKey is sent only when the source table has that column, so tables with and
                ' without task detail both work.
                If laborItem.Table.Columns.Contains("TaskKey") Then
                    d.AddParameter("@TaskKey", overrideBlank(laborItem("TaskKey"), 0))
                End If

                d.AddParameter("@Entity", "tService")
                d.AddParameter("@EntityKey", overrideBlank(laborItem("ServiceKey"), 0))

                taxCodeData = d.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")

                Dim AvalaraTaxCode As String = overrideBlank(taxCodeData("AvalaraTaxCode"), "")
                ' When the lookup returns no level, the line is attributed to the service itself,
                ' with the service key as level key.
                Dim level As String = overrideBlank(taxCodeData("Level"), "tService")
                Dim levelKey As Integer = overrideBlank(taxCodeData("LevelKey"), overrideBlank(laborItem("ServiceKey"), 0))

                ' One missing tax code aborts the whole calculation: warning -706 is recorded and
                ' lines built so far are discarded.
                If AvalaraTaxCode = "" Then
                    Me.appendWarning("-706", "", 0, "")
                    Dim retObj As ASObject = New ASObject()
                    retObj("hasError") = True
                    Return New GALTEVIO.Framework.AvaTaxResponse(retObj)
                End If

                invoiceItem = New ASObject()
                ' Labor line keys are 1-based.
                invoiceItem.Add("Key", i + 1)
                invoiceItem.Add("AvalaraTaxCode", AvalaraTaxCode)
                invoiceItem.Add("BilledItem", laborItem("ServiceKey"))
                invoiceItem.Add("BilledItemName", laborItem("ServiceKey"))
                invoiceItem.Add("BilledItemID", laborItem("ServiceKey"))
                invoiceItem.Add("BilledHours", laborItem("Hours"))
                invoiceItem.Add("BilledAmount", laborItem("Gross"))
                invoiceItem.Add("Entity", "tService")
                invoiceItem.Add("EntityKey", laborItem("ServiceKey"))

                invoiceItem.Add("Ref1", level)
                invoiceItem.Add("Ref2", levelKey)

                laborItems.Add(invoiceItem)
            Next

            ' Expense rows repeat the same lookup, using the item rather than the service as the
            ' entity.
            For j = 0 To ExpenseTransactions.Rows.Count - 1
                Dim expenseItem As DataRow = ExpenseTransactions.Rows(j)

                d.RemoveParameters()
                d.AddParameter("@ClientKey", ClientKey)
                d.AddParameter("@CampaignKey", overrideBlank(estimateRow("CampaignKey"), 0))
                d.AddParameter("@ProjectKey", overrideBlank(estimateRow("ProjectKey"), 0))

                If expenseItem.Table.Columns.Contains("TaskKey") Then
                    d.AddParameter("@TaskKey", overrideBlank(expenseItem("TaskKey"), 0))
                End If

                d.AddParameter("@Entity", "tItem")
                d.AddParameter("@EntityKey", overrideBlank(expenseItem("ItemKey"), 0))

                taxCodeData = d.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")

                Dim AvalaraTaxCode As String = overrideBlank(taxCodeData("AvalaraTaxCode"), "")
                Dim level As String = overrideBlank(taxCodeData("Level"), "tItem")
                Dim levelKey As Integer = overrideBlank(taxCodeData("LevelKey"), overrideBlank(expenseItem("ItemKey"), 0))

                If AvalaraTaxCode = "" Then
                    Me.appendWarning("-706", "", 0, "")
                    Dim retObj As ASObject = New ASObject()
                    retObj("hasError") = True
                    Return New GALTEVIO.Framework.AvaTaxResponse(retObj)
                End If

                invoiceItem = New ASObject()
                ' After the labor loop i equals the labor row count, so keys continue on. With 3
                ' labor rows, expense keys are 4, 5 and so on; with none, they start at 1.
                invoiceItem.Add("Key", i + j + 1)

                invoiceItem.Add("AvalaraTaxCode", AvalaraTaxCode)

                ' Expense lines use different field names from labor lines and carry approved
                ' quantity and approved billable cost.
                invoiceItem.Add("BilledServiceDescription", expenseItem("ItemKey"))
                invoiceItem.Add("BilledServiceCode", expenseItem("ItemKey"))
                invoiceItem.Add("Quantity", expenseItem("ApprovedQuantity"))
                invoiceItem.Add("AmountBilled", expenseItem("ApprovedBillableCost"))
                invoiceItem.Add("Entity", "tItem")
                invoiceItem.Add("EntityKey", expenseItem("ItemKey"))

                invoiceItem.Add("Ref1", level)
                invoiceItem.Add("Ref2", levelKey)


                invoiceItems.Add(invoiceItem)
            Next

            ' Submission happens only when at least one line exists; manualLines is always sent as
            ' an empty array.
            If invoiceItems.Count > 0 Or laborItems.Count > 0 Then
                avalaraTransaction("data")("expenses") = invoiceItems.ToArray()

                avalaraTransaction("data")("labor") = laborItems.ToArray()
                avalaraTransaction("data")("manualLines") = manualLines.ToArray()

                avalaraTransaction("data")("fromAddress") = FromAddress
                avalaraTransaction("data")("toAddress") = ToAddress

                ' The tax client is created for the GL company resolved above.
                aT = New GALTEVIO.Framework.AvalaraAvaTax(companyKey, userKey, GLCompanyKey, True)

                ' The transaction is recorded against entity tEstimate, using the key from the
                ' estimate row.
                Return aT.createSalesTaxTransactionDORLEMEX(avalaraTransaction, "tEstimate", CInt(estimateRow("EstimateKey")))
            End If

            ' Without any lines, the response built from Nothing at the start is returned.
            Return aTw
        End Function


    End Class
End Namespace
