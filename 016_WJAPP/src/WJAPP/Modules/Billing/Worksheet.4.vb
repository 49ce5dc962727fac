' Serves billing-worksheet data to a remote client that sends requests as ASObject values. Each
' public function follows the same order: initRequest, read keys from parms (a missing key becomes
' 0), checkAccess, call the private overload of the same name, add the resulting table with
' addTable, then return setResponse. The private overloads share one db object. Each clears its
' parameters with RemoveParameters, adds new ones and runs a stored procedure. Where rows come
' back, most add calculated budget and billed columns, then filter and sort the view before
' copying it to a table. Some methods write the class-level dt field, so results must be consumed
' before the next query overwrites it.
Imports System.Data.SqlClient
Imports WJAPP.Business
Imports GALTEVIO.Framework.Utility
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Billing
Partial Public Class Worksheet
    Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region " Worksheet Function "

    ' returns a list of available invoices based on the billingKey for the selected project
    Private Sub setUnappliedInvoices(ByVal billingKey As Long, ByVal status As Byte, Optional ByVal showAll As Long = 0)

        ' Doubles are used so that row amounts from either procedure can be summed without
        ' rounding to integers.
        Dim totalUnApplied, totalApplied, totalAppliedOnChildren As Double

        totalUnApplied = 0
        totalApplied = 0
        totalAppliedOnChildren = 0

        'Unapplied Projects
        db.RemoveParameters()
        ' The same billingKey drives all three queries here, so every total describes one
        ' worksheet.
        db.AddParameter("@BillingKey", billingKey)
        db.AddParameter("@ShowAll", showAll)
        ' The result goes into the class-level dt, which is reused for the applied query below.
        dt = db.ExecuteDataTable("sptBillingPaymentGetUnapplied")
        'Build totals for unapplied projects
        For Each dr As DataRow In dt.Rows
            ' A blank amount counts as 0.0, so rows of 100, blank and 50 total 150 instead of
            ' failing the sum.
            totalUnApplied += OverrideBlank(dr("UnappliedAmount"), 0.0, "")
        Next
        ' The unapplied rows are handed to the response before dt is overwritten by the next
        ' query.
        addTable(dt, "unappliedInvoices")

        'Applied projects
        db.RemoveParameters()
        db.AddParameter("@BillingKey", billingKey)
        ' dt now holds the applied rows. They are added to the response only after the child
        ' query, which does not touch dt.
        dt = db.ExecuteDataTable("sptBillingPaymentGetApplied")
        'Build applied totals
        For Each dr As DataRow In dt.Rows
            totalApplied += OverrideBlank(dr("Amount"), 0.0, "")
        Next

        Dim strSQL As String
        ' Sums invoice payments recorded on child worksheets, meaning tBilling rows whose
        ' ParentWorksheetKey is this worksheet, and not on this worksheet itself.
        strSQL = "SELECT sum(bp.Amount) as RetainerAmountOnChildren " & vbCrLf
        strSQL += " FROM   tBillingPayment bp (NOLOCK) "
        strSQL += " inner join tBilling b (nolock) on b.BillingKey = bp.BillingKey "
        ' billingKey is a Long, so CStr puts only its digits into the text, and the query takes no
        ' parameters.
        strSQL += " WHERE  b.ParentWorksheetKey = " & CStr(billingKey)
        strSQL += " AND    bp.Entity = 'INVOICE' "

        Dim objSubTaskDR As DataRow

        ' Clearing is needed because @BillingKey from the applied query would otherwise still be
        ' attached to this text command.
        db.RemoveParameters()
        objSubTaskDR = db.ExecuteDataRow(CommandType.Text, strSQL)

        ' SUM over no matching rows yields NULL, which OverrideNull turns into 0. Throughout this
        ' file the third argument is 2 for amounts and 4 for percentages.
        If db.Populated Then
            totalAppliedOnChildren = OverrideNull(objSubTaskDR("RetainerAmountOnChildren"), 0, 2)
        End If

        'Applied totals for invoices that were already applied
        addTable(dt, "appliedInvoices")

        ' The three totals are returned alongside the tables, so the client can show them without
        ' re-adding rows.
        data.Add("UnappliedTotal", totalUnApplied)
        data.Add("AppliedTotal", totalApplied)
        data.Add("AppliedTotalOnChildren", totalAppliedOnChildren)

    End Sub

#Region " Billing Schedule "


    ''' <summary>
    ''' When initRequest fails, response is returned as initRequest left it and no parameters are
    ''' read.
    ''' </summary>
    Public Function getBillingSchedule(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim projectKey As Long, dt As DataTable
        ' A missing or blank projectKey becomes 0, which is then checked for access like any other
        ' key.
        projectKey = OverrideBlank(parms("projectKey"), 0, "")

        ' This endpoint checks the project with the billingeditinvoice right, while the worksheet
        ' endpoints below check the tBilling record.
        If Not checkAccess("tProject", projectKey, "billingeditinvoice") Then Return setResponseAccessDenied()

        ' The call resolves to the private Long overload, not back to this ASObject function.
        dt = getBillingSchedule(projectKey)
        addTable(dt, "billingSchedule")

        Return setResponse()
    End Function

    Private Function getBillingSchedule(ByVal projectKey As Long) As DataTable
        db.RemoveParameters()
        db.AddParameter("@ProjectKey", projectKey)
        ' Assigns the class-level dt rather than a local, so any earlier value held there is
        ' replaced.
        dt = db.ExecuteDataTable("sptBillingScheduleGetList")
        Return dt
    End Function

#End Region 'Billing Schedule

#Region " Tasks "

    ''' <summary>
    ''' Returns the worksheet's task rows with budget, actual and billed columns calculated on the
    ''' server.
    ''' </summary>
    Public Function getTasks(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim billingKey As Long, projectKey As Long, estimateKey As Long, dt As DataTable
        billingKey = OverrideBlank(parms("billingKey"), 0, "")
        projectKey = OverrideBlank(parms("projectKey"), 0, "")
        estimateKey = OverrideBlank(parms("estimateKey"), 0, "")


        ' Only the billing record is checked; projectKey and estimateKey are passed through as
        ' received.
        If Not checkAccess("tBilling", billingKey) Then Return setResponseAccessDenied()

        dt = getTasks(billingKey, projectKey, estimateKey)
        addTable(dt, "tasks")

        Return setResponse()
    End Function

    ''' <summary>
    ''' Builds the task view, fills calculated columns per row, rolls values up through summary
    ''' tasks, then derives PercentRemaining.
    ''' </summary>
    Private Function getTasks(ByVal billingKey As Long, ByVal projectKey As Long, ByVal estimateKey As Long) As DataTable
        Dim dv As New DataView

        db.RemoveParameters()
        db.AddParameter("@BillingKey", billingKey)
        db.AddParameter("@ProjectKey", projectKey)

        ' An estimateKey of 0 selects the list without estimate data; any other value adds
        ' @EstimateKey and uses the estimate variant.
        If estimateKey = 0 Then
            dv = db.ExecuteDataView("sptBillingFixedFeeGetTaskList")
        Else
            db.AddParameter("@EstimateKey", estimateKey)
            dv = db.ExecuteDataView("sptBillingFixedFeeGetTaskEstimateList")
        End If

        ' When nothing comes back, the view is returned without the calculated columns, so callers
        ' cannot assume they exist.
        If db.Populated Then
            'Add calculated columns
            dv.Table.Columns.Add("EstLaborTotal", Type.GetType("System.Double"))
            dv.Table.Columns.Add("EstExpensesTotal", Type.GetType("System.Double"))
            dv.Table.Columns.Add("BudgetAmount", Type.GetType("System.Double"))
            dv.Table.Columns.Add("RemainingInv", Type.GetType("System.Double"))
            dv.Table.Columns.Add("TotalActual", Type.GetType("System.Double"))
            dv.Table.Columns.Add("PercentRemaining", Type.GetType("System.Double"))
            dv.Table.Columns.Add("PercentToBillTask", Type.GetType("System.Double"))
            dv.Table.Columns.Add("AmountToBillTask", Type.GetType("System.Double"))
            dv.Table.Columns.Add("FormatName", Type.GetType("System.String"))
            For Each drv As DataRowView In dv
                ' A blank TaskName falls back to TaskID, so the FormatName logic below sees the ID
                ' as the name in that case.
                drv("TaskName") = OverrideBlank(drv("TaskName"), OverrideBlank(drv("TaskID"), ""))
                drv("PercentToBillTask") = OverrideNull(drv("InvoiceLinePercent"), 0, 4)
                drv("AmountToBillTask") = OverrideNull(drv("InvoiceLineAmount"), 0, 2)
                ' Labor total is the estimate plus approved change orders, e.g. 1000 + 200 = 1200.
                drv("EstLaborTotal") = OverrideNull(drv("EstLabor"), 0, 2) + OverrideNull(drv("ApprovedCOLabor"), 0, 2)
                drv("EstExpensesTotal") = OverrideNull(drv("EstExpenses"), 0, 2) + OverrideNull(drv("ApprovedCOExpense"), 0, 2)
                ' Reads back the two totals just written, e.g. 1200 + 300 = 1500. They must be
                ' assigned before this line.
                drv("BudgetAmount") = drv("EstLaborTotal") + drv("EstExpensesTotal")
                ' Remaining to invoice is budget minus billed, e.g. 1500 - 600 = 900. It goes
                ' negative when billing exceeds budget.
                drv("RemainingInv") = drv("BudgetAmount") - OverrideNull(drv("AmountBilled"), 0, 2)
                ' Actual cost sums labor, expense receipts, miscellaneous costs and vouchers, each
                ' counted as 0 when null.
                drv("TotalActual") = OverrideNull(drv("ActualLabor"), 0, 2) + OverrideNull(drv("ExpReceiptAmt"), 0, 2) + OverrideNull(drv("MiscCostAmt"), 0, 2) + OverrideNull(drv("VoucherAmt"), 0, 2)
                ' FormatName becomes "ID - Name" when both are present and otherwise whichever one
                ' is non-blank. For ID T1 and name Design it is "T1 - Design".
                If OverrideNull(drv("TaskName")).Length > 0 Then
                    If OverrideNull(drv("TaskID")).Length > 0 Then
                        drv("FormatName") = OverrideNull(drv("TaskID")) & " - " & OverrideNull(drv("TaskName"))
                    Else
                        drv("FormatName") = OverrideNull(drv("TaskName"))
                    End If
                Else
                    drv("FormatName") = OverrideNull(drv("TaskID"))
                End If
            Next

            ' Pipe-separated list of the columns handed to the rollup. The percentage columns and
            ' FormatName are not in it; PercentRemaining is calculated after the rollup.
            Dim calcCols As String = ""
            ' Only the columns listed here are passed to RollupValuesMulti. Adding a new summed
            ' column means appending it with a pipe.
            calcCols = "EstHours|ApprovedCOHours|EstLabor|ApprovedCOLabor|EstExpenses|ApprovedCOExpense|ActHours|" &
                       "ActualLabor|ExpReceiptAmt|MiscCostAmt|VoucherAmt|AmountBilled|AllEstimatesAmountBilled|" &
                       "EstLaborTotal|EstExpensesTotal|BudgetAmount|RemainingInv|TotalActual"
            ' Receives the row key column, the SummaryTaskKey column and the column list. The loop
            ' below reads the BudgetAmount and AmountBilled values left after this call.
            RollupValuesMulti(dv, "TaskKey", "SummaryTaskKey", calcCols)
            For Each drv As DataRowView In dv
                ' Despite its name, this is the percent already billed: 600 / 1500 * 100 = 40. A
                ' budget of 0 or less gives 0.
                drv("PercentRemaining") = IIf(OverrideNull(drv("BudgetAmount"), 0, 2) > 0, OverrideNull(drv("AmountBilled"), 0, 2) / OverrideNull(drv("BudgetAmount"), 0, 2) * 100, 0)
            Next
            ' ToTable copies rows in the view's sort order, so the client receives tasks ordered
            ' by ProjectOrder.
            dv.Sort = "ProjectOrder"
        End If

        ' The copy keeps the added columns and drops nothing, since this view sets no RowFilter.
        Return dv.ToTable
    End Function

#End Region 'Tasks

#Region " Service Items "

    ''' <summary>
    ''' Returns two tables, services and items, built with the same keys and one access check.
    ''' </summary>
    Public Function getServiceItems(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim billingKey As Long, projectKey As Long, estimateKey As Long, campaignKey As Long
        billingKey = OverrideBlank(parms("billingKey"), 0, "")
        projectKey = OverrideBlank(parms("projectKey"), 0, "")
        estimateKey = OverrideBlank(parms("estimateKey"), 0, "")
        campaignKey = OverrideBlank(parms("campaignKey"), 0, "")


        ' Access is decided on the billing record alone, before either query runs.
        If Not checkAccess("tBilling", billingKey) Then Return setResponseAccessDenied()

        addTable(getServices(billingKey, projectKey, estimateKey, campaignKey), "services")
        addTable(getItems(billingKey, projectKey, estimateKey, campaignKey), "items")

        Return setResponse()
    End Function

    ''' <summary>
    ''' Loads labor services for the worksheet, either by campaign or by project and optional
    ''' estimate.
    ''' </summary>
    Private Function getServices(ByVal billingKey As Long, ByVal projectKey As Long, ByVal estimateKey As Long, Optional ByVal campaignKey As Long = 0) As DataTable
        Dim dv As New DataView, drv As DataRowView

        db.RemoveParameters()
        db.AddParameter("@BillingKey", billingKey)
        ' Any positive campaignKey takes the campaign branch. That branch adds no calculated
        ' columns and applies no filter or sort.
        If campaignKey > 0 Then

            'Campaign

            db.AddParameter("@CampaignKey", campaignKey)
            ' In the campaign call the estimate key goes through DBValue instead of being passed
            ' as-is.
            db.AddParameter("@EstimateKey", DBValue(estimateKey))

            dv = db.ExecuteDataView("sptBillingFixedFeeCampaignGetServiceList")

        Else

            'No Campaign

            db.AddParameter("@ProjectKey", projectKey)

            ' Same selection rule as the tasks list: 0 means no estimate, anything else uses the
            ' estimate procedure.
            If estimateKey = 0 Then
                dv = db.ExecuteDataView("sptBillingFixedFeeGetServiceList")
            Else
                db.AddParameter("@EstimateKey", estimateKey)
                dv = db.ExecuteDataView("sptBillingFixedFeeGetServiceEstimateList")
            End If

            If db.Populated Then
                'Add calculated columns
                dv.Table.Columns.Add("Remaining", Type.GetType("System.Double"))
                dv.Table.Columns.Add("BudgetAmount", Type.GetType("System.Double"))
                dv.Table.Columns.Add("PercentRemaining", Type.GetType("System.Double"))
                dv.Table.Columns.Add("PercentToBillService", Type.GetType("System.Double"))
                dv.Table.Columns.Add("AmountToBillService", Type.GetType("System.Double"))
                For Each drv In dv
                    drv("PercentToBillService") = OverrideNull(drv("InvoiceLinePercent"), 0, 4)
                    drv("AmountToBillService") = OverrideNull(drv("InvoiceLineAmount"), 0, 2)
                    ' Remaining is budget plus change orders minus billed, e.g. 500 + 100 - 150 =
                    ' 450.
                    drv("RemainingInv") = OverrideNull(drv("BudgetAmt"), 0, 2) + OverrideNull(drv("COAmt"), 0, 2) - OverrideNull(drv("AmountBilled"), 0, 2)
                    ' BudgetAmount is assigned after RemainingInv, so RemainingInv recomputes the
                    ' same sum rather than reading this column.
                    drv("BudgetAmount") = OverrideNull(drv("BudgetAmt"), 0, 2) + OverrideNull(drv("COAmt"), 0, 2)

                    ' With the numbers above, 150 / 600 * 100 = 25 percent billed.
                    drv("PercentRemaining") = IIf(OverrideNull(drv("BudgetAmount"), 0, 2) > 0, OverrideNull(drv("AmountBilled"), 0, 2) / OverrideNull(drv("BudgetAmount"), 0, 2) * 100, 0)
                Next
                ' Drops rows with no budget, change-order or actual hours and nothing billed on
                ' any estimate. Only rows passing the filter reach ToTable.
                dv.RowFilter = "BudgetHrs <> 0.0 Or COHrs <> 0.0 Or ActHrs <> 0.0 Or AmountBilled <> 0.0 Or AllEstimatesAmountBilled <> 0.0"
            End If

        End If

        Return dv.ToTable
    End Function

    ''' <summary>
    ''' Mirrors getServices for expense items, with its own procedures, filter and sort.
    ''' </summary>
    Private Function getItems(ByVal billingKey As Long, ByVal projectKey As Long, ByVal estimateKey As Long, Optional ByVal campaignKey As Long = 0) As DataTable
        Dim dv As New DataView, drv As DataRowView

        db.RemoveParameters()
        db.AddParameter("@BillingKey", billingKey)

        If campaignKey > 0 Then

            'Campaign

            db.AddParameter("@CampaignKey", campaignKey)
            db.AddParameter("@EstimateKey", DBValue(estimateKey))

            ' The campaign branch returns the procedure's rows unchanged, without calculated
            ' columns or sorting.
            dv = db.ExecuteDataView("sptBillingCampaignFixedFeeGetItemList")

        Else

            'No Campaign

            db.AddParameter("@ProjectKey", projectKey)
            If estimateKey = 0 Then
                dv = db.ExecuteDataView("sptBillingFixedFeeGetItemList")
            Else
                ' Here the non-campaign estimate key is also passed through DBValue, unlike the
                ' service list.
                db.AddParameter("@EstimateKey", DBValue(estimateKey))
                dv = db.ExecuteDataView("sptBillingFixedFeeGetItemEstimateList")
            End If

            If db.Populated Then
                'Add calculated columns
                dv.Table.Columns.Add("Remaining", Type.GetType("System.Double"))
                dv.Table.Columns.Add("BudgetAmount", Type.GetType("System.Double"))
                dv.Table.Columns.Add("PercentRemaining", Type.GetType("System.Double"))
                dv.Table.Columns.Add("PercentToBillItem", Type.GetType("System.Double"))
                dv.Table.Columns.Add("AmountToBillItem", Type.GetType("System.Double"))
                For Each drv In dv
                    drv("PercentToBillItem") = OverrideNull(drv("InvoiceLinePercent"), 0, 4)
                    drv("AmountToBillItem") = OverrideNull(drv("InvoiceLineAmount"), 0, 2)
                    ' Same arithmetic as services: BudgetAmt + COAmt - AmountBilled, each null
                    ' treated as 0.
                    drv("RemainingInv") = OverrideNull(drv("BudgetAmt"), 0, 2) + OverrideNull(drv("COAmt"), 0, 2) - OverrideNull(drv("AmountBilled"), 0, 2)
                    drv("BudgetAmount") = OverrideNull(drv("BudgetAmt"), 0, 2) + OverrideNull(drv("COAmt"), 0, 2)
                    drv("PercentRemaining") = IIf(OverrideNull(drv("BudgetAmount"), 0, 2) > 0, OverrideNull(drv("AmountBilled"), 0, 2) / OverrideNull(drv("BudgetAmount"), 0, 2) * 100, 0)
                Next
                ' An item stays if any budget, change-order, open purchase order, actual or billed
                ' amount is non-zero.
                dv.RowFilter = "BudgetAmt <> 0.0 Or COAmt <> 0.0 Or OpenPOAmt <> 0.0 Or ActAmt <> 0.0 Or AmountBilled <> 0.0 Or AllEstimatesAmountBilled <> 0.0"
                ' Sorted by ItemName before ToTable, so the returned table is alphabetical.
                dv.Sort = "ItemName"
            End If

        End If

        Return dv.ToTable
    End Function

#End Region 'Subtasks And Phases

#Region " Billing Items "

    ''' <summary>
    ''' Returns the worksheet's billing-item rows after the same initRequest and tBilling access
    ''' sequence.
    ''' </summary>
    Public Function getBillingItems(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim billingKey As Long, projectKey As Long, estimateKey As Long, dt As DataTable
        billingKey = OverrideBlank(parms("billingKey"), 0, "")
        projectKey = OverrideBlank(parms("projectKey"), 0, "")
        estimateKey = OverrideBlank(parms("estimateKey"), 0, "")

        If Not checkAccess("tBilling", billingKey) Then Return setResponseAccessDenied()

        dt = getBillingItems(billingKey, projectKey, estimateKey)
        addTable(dt, "billingItems")

        Return setResponse()
    End Function

    ''' <summary>
    ''' Billing items use EstLabor and EstExpenses as their budget, with no change-order amounts
    ''' added.
    ''' </summary>
    Private Function getBillingItems(ByVal billingKey As Long, ByVal projectKey As Long, ByVal estimateKey As Long) As DataTable
        Dim dv As New DataView, drv As DataRowView

        db.RemoveParameters()
        db.AddParameter("@BillingKey", billingKey)
        db.AddParameter("@ProjectKey", projectKey)

        If estimateKey = 0 Then
            dv = db.ExecuteDataView("sptBillingFixedFeeGetBillingItemList")
        Else
            db.AddParameter("@EstimateKey", estimateKey)
            dv = db.ExecuteDataView("sptBillingFixedFeeGetBillingItemEstimateList")
        End If

        If db.Populated Then
            'Add calculated columns
            dv.Table.Columns.Add("Remaining", Type.GetType("System.Double"))
            dv.Table.Columns.Add("BudgetAmount", Type.GetType("System.Double"))
            dv.Table.Columns.Add("PercentRemaining", Type.GetType("System.Double"))
            dv.Table.Columns.Add("PercentToBillBillingItem", Type.GetType("System.Double"))
            dv.Table.Columns.Add("AmountToBillBillingItem", Type.GetType("System.Double"))
            For Each drv In dv
                drv("PercentToBillBillingItem") = OverrideNull(drv("InvoiceLinePercent"), 0, 4)
                drv("AmountToBillBillingItem") = OverrideNull(drv("InvoiceLineAmount"), 0, 2)
                ' Remaining is labor plus expenses minus billed, e.g. 800 + 200 - 250 = 750.
                drv("RemainingInv") = OverrideNull(drv("EstLabor"), 0, 2) + OverrideNull(drv("EstExpenses"), 0, 2) - OverrideNull(drv("AmountBilled"), 0, 2)
                drv("BudgetAmount") = OverrideNull(drv("EstLabor"), 0, 2) + OverrideNull(drv("EstExpenses"), 0, 2)
                drv("PercentRemaining") = IIf(OverrideNull(drv("BudgetAmount"), 0, 2) > 0, OverrideNull(drv("AmountBilled"), 0, 2) / OverrideNull(drv("BudgetAmount"), 0, 2) * 100, 0)
            Next
            ' Uses greater-than rather than not-equal, so a row whose only non-zero figures are
            ' negative is filtered out.
            dv.RowFilter = "BudgetAmount > 0.0 Or ActLabor > 0.0 Or OpenPOAmt > 0.0 Or ActExpenses > 0.0 Or AmountBilled > 0.0 Or AllEstimatesAmountBilled > 0.0"
            ' The returned table is ordered by WorkTypeName.
            dv.Sort = "WorkTypeName"
        End If

        Return dv.ToTable
    End Function

#End Region 'Billing Items

#Region " Projects "

    ''' <summary>
    ''' Returns the project list for a worksheet, optionally narrowed by campaign and estimate.
    ''' </summary>
    Public Function getProjects(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim billingKey As Long, campaignKey As Long, estimateKey As Long, dt As DataTable
        billingKey = OverrideBlank(parms("billingKey"), 0, "")
        campaignKey = OverrideBlank(parms("campaignKey"), 0, "")
        estimateKey = OverrideBlank(parms("estimateKey"), 0, "")

        If Not checkAccess("tBilling", billingKey) Then Return setResponseAccessDenied()

        dt = getProjects(billingKey, campaignKey, estimateKey)
        addTable(dt, "projects")

        Return setResponse()
    End Function

    ''' <summary>
    ''' All three keys are sent even when 0, leaving the procedure to interpret zero values. The
    ''' result is stored in the class-level dt.
    ''' </summary>
    Private Function getProjects(ByVal billingKey As Long, ByVal campaignKey As Long, ByVal estimateKey As Long) As DataTable

        db.RemoveParameters()
        db.AddParameter("@BillingKey", billingKey)
        db.AddParameter("@CampaignKey", campaignKey)
        db.AddParameter("@EstimateKey", estimateKey)

        dt = db.ExecuteDataTable("sptBillingFixedFeeGetProjectList")

        Return dt
    End Function

#End Region 'Projects

#End Region 'Worksheet Functions

#Region " DropDown Lists "

    Public Function getAddressList(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        ' Each missing key becomes 0 before reaching the private overload.
        addTable(getAddressList(OverrideBlank(parms("addressKey"), 0, ""), OverrideBlank(parms("clientKey"), 0, ""), OverrideBlank(parms("primaryContactKey"), 0, "")), "addressList")

        Return setResponse()
    End Function

    ''' <summary>
    ''' Fetches the address drop-down for a client, scoped to the primary contact as a tUser Contact
    ''' entity.
    ''' </summary>
    Private Function getAddressList(ByVal AddressKey As Long, ByVal ClientKey As Long, ByVal PrimaryContactKey As Long) As DataTable
        db.RemoveParameters()
        ' AddressKey and PrimaryContactKey go through DBValue, while the client key is sent as-is
        ' as @CompanyKey.
        db.AddParameter("@AddressKey", DBValue(AddressKey))
        db.AddParameter("@CompanyKey", ClientKey)
        db.AddParameter("@Entity", "tUser")
        db.AddParameter("@EntityName", "Contact")
        db.AddParameter("@EntityKey", DBValue(PrimaryContactKey))
        Return db.ExecuteDataTable("sptAddressGetDDList")
    End Function

    ''' <summary>
    ''' Returns the active users offered as reviewers, limited by GL company only when the
    ''' preference is on.
    ''' </summary>
    Public Function getReviewers(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim glCompanyKey As Long, approverKey As Long

        glCompanyKey = OverrideBlank(parms("glCompanyKey"), 0, "")
        approverKey = OverrideBlank(parms("approverKey"), 0, "")

        ' When the RestrictToGLCompany preference is off or blank, the requested GL company is
        ' discarded and 0 is sent instead.
        If Not OverrideBlank(permissions.Pref("RestrictToGLCompany"), False, "") Then glCompanyKey = 0
        addTable(getReviewers(approverKey, glCompanyKey, OverrideBlank(permissions.Pref("RestrictToGLCompany"), False, "")), "reviewers")

        Return setResponse()
    End Function

    Private Function getReviewers(ByVal ApproverKey As Long, Optional ByVal GLCompanyKey As Long = 0, Optional ByVal RestrictToGLCompany As Boolean = False) As DataTable
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        ' Passing DBNull for @Name and 1 for @Active asks for active users with no name value
        ' supplied.
        db.AddParameter("@Name", DBNull.Value)
        db.AddParameter("@Active", 1)
        db.AddParameter("@UserKey", ApproverKey)
        db.AddParameter("@GLCompanyKey", DBValue(GLCompanyKey))
        Return db.ExecuteDataTable("sptUserGetCompanyList")
    End Function

#End Region 'DropDown Lists

#Region " Billing "

    ''' <summary>
    ''' Returns the transactions that can be added to a project's billing, filtered by type, status
    ''' and end date.
    ''' </summary>
    Public Function getAddTransactionsData(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim projectKey As Long, tranType As Byte, status As Byte, endDate As String
        projectKey = OverrideBlank(parms("projectKey"), 0, "")
        ' tranType and status are held as Byte, so request values must fit in 0 to 255.
        tranType = OverrideBlank(parms("tranType"), 0, "")
        status = OverrideBlank(parms("status"), 0, "")
        ' endDate stays a string and is an empty string when missing or blank.
        endDate = OverrideBlank(parms("endDate"), "")


        ' Requires the billingaddtran right on the project before any transaction data is loaded.
        If Not checkAccess("tProject", projectKey, "billingaddtran") Then Return setResponseAccessDenied()

        ' The rows are returned to the client under the name "transactions".
        addTable(getAddTransactionsData(projectKey, tranType, status, endDate), "transactions")
        Return setResponse()
    End Function

#End Region 'Billing

End Class
End Namespace
