' Serves the billing worksheet's data requests: budget, labor and expense summaries, transaction
' detail and fixed-fee tables. Public handlers call initRequest, read keys from parms, check
' access to the tBilling record, then call private builders and attach each result with addTable
' before returning setResponse. Every builder resets the parameters on d and binds its own before
' each stored procedure, so several builders can run one after another in a single request. The
' summary builders add computed double columns to the returned view and fill them row by row. They
' then set a row filter and sort before copying the view to a table.
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports WJAPP.Modules.UserManager

Namespace WJAPP.Modules.Billing
    Partial Public Class Worksheet
        Inherits RemoteObjectHandler

#Region "Get Data"

        ''' <summary>
        ''' Loads the estimate dropdown for the project or campaign, then uses fixedFeeDisplay to
        ''' pick which detail tables to add, and finally handles unapplied invoices for the billing
        ''' key and status. A fixedFeeDisplay value outside 1 to 5 adds only the estimates table.
        ''' </summary>
        Private Sub getDataFF(ByVal projectKey As Long, ByVal estimateKey As Long, ByVal billingKey As Long, ByVal campaignKey As Long, ByVal fixedFeeDisplay As Byte, ByVal status As Byte)
            d.RemoveParameters()
            d.AddParameter("@ProjectKey", projectKey)
            d.AddParameter("@CampaignKey", campaignKey)
            ' Only the project and campaign keys are bound here; the estimate and billing keys go
            ' to the per-mode builders instead.
            addTable(d.ExecuteDataTable("sptEstimateGetDD"), "estimates")

            ' Modes 1 and 2 depend on whether a project is set. With projectKey 5 the task table
            ' is added; with projectKey 0 the services and items tables are added, the same pair
            ' that mode 3 always adds.
            Select Case fixedFeeDisplay
                Case 1, 2
                    If projectKey > 0 Then
                        addTable(getTasks(billingKey, projectKey, estimateKey), "tasks")
                    Else
                        addTable(getServices(billingKey, projectKey, estimateKey, campaignKey), "services")
                        addTable(getItems(billingKey, projectKey, estimateKey, campaignKey), "items")
                    End If
                Case 3
                    addTable(getServices(billingKey, projectKey, estimateKey, campaignKey), "services")
                    addTable(getItems(billingKey, projectKey, estimateKey, campaignKey), "items")
                Case 4
                    addTable(getBillingItems(billingKey, projectKey, estimateKey), "billingItems")
                Case 5
                    addTable(getProjects(billingKey, campaignKey, estimateKey), "projects")
            End Select

            ' Runs after the tables for every mode, including unmatched ones.
            setUnappliedInvoices(billingKey, status, 0)
        End Sub

        ''' <summary>
        ''' Returns the budget, remaining and billed amounts for the estimate as an ASObject,
        ''' falling back to zeros when the procedure returns no row.
        ''' </summary>
        Private Function getEstimateData(ByVal projectKey As Long, ByVal estimateKey As Long, ByVal billingKey As Long, ByVal campaignKey As Long) As ASObject
            d.RemoveParameters()
            d.AddParameter("@ProjectKey", projectKey)
            d.AddParameter("@EstimateKey", estimateKey)
            d.AddParameter("@BillingKey", billingKey)
            d.AddParameter("@CampaignKey", campaignKey)

            Dim dr As DataRow = d.ExecuteDataRow("sptProjectGetEstimateDataForFF")
            Dim x As Double = 0
            Dim y As Double = 0

            Dim result As New ASObject
            If d.Populated Then
                result.Add("EstimateBudgetAmount", OverrideNull(dr("BudgetAmount"), 0R, 2))
                result.Add("EstimateRemainingAmount", OverrideNull(dr("RemainingAmount"), 0R, 2))
                ' The remaining amount is floored at zero, so an overrun with a remaining of -150
                ' is reported as 0, while the budget and billed amounts keep their values.
                If result("EstimateRemainingAmount") < 0 Then
                    result("EstimateRemainingAmount") = 0R
                End If
                result.Add("BilledAmount", OverrideNull(dr("BilledAmount"), 0R, 2))
            Else
                result.Add("EstimateBudgetAmount", 0R)
                result.Add("EstimateRemainingAmount", 0R)
                result.Add("BilledAmount", 0R)
                ' PercentToBill is added only on this empty path, so callers can't rely on the key
                ' being present when a row was found.
                result.Add("PercentToBill", 100R)
            End If
            Return result
        End Function

        ''' <summary>
        ''' Handles a budget summary request. It reads the display mode (default 1) and the keys,
        ''' checks access to the billing record and remembers the chosen mode in the user's session.
        ''' It returns a labor table plus, when needed, an expense table.
        ''' </summary>
        Public Function getBudgetSummaryData(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            Dim displayMode As Integer = OverrideBlank(parms("LaborDisplayKey"), 1)
            Dim projectKey As Long = OverrideBlank(parms("ProjectKey"), 0)
            Dim billingKey As Long = OverrideBlank(parms("BillingKey"), 0)
            Dim campaignKey As Long = OverrideBlank(parms("CampaignKey"), 0)
            If Not checkAccess("tBilling", billingKey) Then Return setResponseAccessDenied()

            If Not loaded("loaded") Then packageSetup(data, "", "billingeditinvoice,billingviewinvoice", "UseClass,RequireClasses")

            Dim s As New DBSession()
            s.Load("user", userKey)
            ' The session value is written and saved only when the requested mode differs from the
            ' stored one (default 1), so repeated requests in the same mode skip the save.
            If displayMode <> s.Session("ApprovedBudget_Mode", 1) Then
                s.SetValue("ApprovedBudget_Mode", displayMode)
                s.Save()
            End If
            data.Add("DisplayMode", displayMode)

            ' entityKey is left at its default of 0, so in task mode the summary keeps all tasks
            ' and is rolled up.
            addTable(getLaborData(displayMode, projectKey, billingKey, , campaignKey), "labor")
            ' The task summary (mode 1) already carries estimated and actual expense columns, so
            ' the separate expense table is added only for the other modes, or when a campaign
            ' key forces the service summary.
            If displayMode <> 1 OrElse campaignKey > 0 Then
                addTable(getBudgetSummaryExpenses(projectKey, billingKey, campaignKey), "expenses")
            End If
            Return setResponse()
        End Function

        ''' <summary>
        ''' Request handler for the labor table alone. Unlike the budget summary, it reads its keys
        ''' from the nested billingWorksheet and transactionOptions objects, defaults the display
        ''' mode to 0 (the service summary) and passes no campaign key.
        ''' </summary>
        Public Function getLaborData(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            Dim laborDisplay As ASObject = parms("billingWorksheet")
            Dim transactionOptions As ASObject = parms("transactionOptions")
            Dim displayMode As Integer = OverrideBlank(transactionOptions("LaborDisplayKey"), 0)
            Dim projectKey As Long = OverrideBlank(laborDisplay("ProjectKey"), 0)
            Dim billingKey As Long = OverrideBlank(laborDisplay("BillingKey"), 0)
            If Not checkAccess("tBilling", billingKey) Then Return setResponseAccessDenied()
            addTable(getLaborData(displayMode, projectKey, billingKey), "labor")
            Return setResponse()
        End Function

        ''' <summary>
        ''' Builds the labor summary table for one display mode: 0 services, 1 tasks, 2 titles, 3
        ''' expenses, 4 none. Each mode runs its own stored procedure, adds computed columns and
        ''' fills them per row, then filters and sorts the view before copying it into dt, which is
        ''' returned.
        ''' </summary>
        Private Function getLaborData(ByVal displayMode As Integer, ByVal projectKey As Long, ByVal billingKey As Long, Optional ByVal entityKey As Long = 0, Optional ByVal campaignKey As Long = 0) As DataTable
            d.RemoveParameters()
            d.AddParameter("@ProjectKey", projectKey)
            d.AddParameter("@BillingKey", billingKey)
            ' A campaign key forces the service summary for every mode except 4. For example, mode
            ' 1 with campaignKey 7 runs the service summary, while mode 4 still builds nothing.
            If campaignKey > 0 Then
                d.AddParameter("@CampaignKey", campaignKey)
                If displayMode <> 4 Then displayMode = 0
            End If

            Dim dv As DataView
            Select Case displayMode
                Case 0
                    dv = d.ExecuteDataView("sptBillingGetServiceSummary")
                    If d.Populated Then
                        dv.Table.Columns.Add("EstimatedHours", Type.GetType("System.Double"))
                        dv.Table.Columns.Add("EstimatedLabor", Type.GetType("System.Double"))
                        dv.Table.Columns.Add("AmountVariance", Type.GetType("System.Double"))

                        ' EstimatedHours and EstimatedLabor must be set before AmountVariance,
                        ' which reads EstimatedLabor back from the same row. For example,
                        ' BudgetAmt 800, COAmt 200, AmountBilled 600 and AmountToBeBilled 100 give
                        ' EstimatedLabor 1000 and AmountVariance 300.
                        For Each drv As DataRowView In dv
                            drv("EstimatedHours") = OverrideNull(drv("BudgetHrs"), 0R, 2) + OverrideNull(drv("COHrs"), 0R, 2)
                            drv("EstimatedLabor") = OverrideNull(drv("BudgetAmt"), 0R, 2) + OverrideNull(drv("COAmt"), 0R, 2)
                            drv("AmountVariance") = OverrideNull(drv("EstimatedLabor"), 0R, 2) - OverrideNull(drv("AmountBilled"), 0R, 2) - OverrideNull(drv("AmountToBeBilled"), 0R, 2)
                        Next

                        ' Rows with nothing estimated, spent, billed, on the worksheet or
                        ' unselected are hidden unless a billing worksheet already exists for
                        ' them.
                        dv.RowFilter = "EstimatedHours <> 0.0 OR EstimatedLabor <> 0.0 OR ActAmt <> 0.0 OR AmountBilled <> 0.0 or AmountOnBW <> 0.0 OR AmountNotSelected <> 0.0 OR BillingWorksheetExists <> 0 "
                        dv.Sort = "Description"
                        dt = dv.ToTable
                    End If
                Case 1
                    Dim title As String
                    Dim dr As DataRowView
                    dv = d.ExecuteDataView("sptBillingGetTaskSummary")
                    If d.Populated Then
                        ' With a task key the view is narrowed before the loop, so the computed
                        ' columns are filled only on that task's rows.
                        If entityKey > 0 Then
                            dv.RowFilter = " TaskKey = " & entityKey.ToString
                        End If

                        dv.Table.Columns.Add("AmountBilled", Type.GetType("System.Double"))
                        dv.Table.Columns.Add("AmountToBeBilled", Type.GetType("System.Double"))
                        dv.Table.Columns.Add("AmountVariance", Type.GetType("System.Double"))
                        dv.Table.Columns.Add("AmountOnBW", Type.GetType("System.Double"))
                        dv.Table.Columns.Add("TaskTitle", Type.GetType("System.String"))
                        dv.Table.Columns.Add("TotalEstHours", Type.GetType("System.Double"))
                        dv.Table.Columns.Add("TotalEstLabor", Type.GetType("System.Double"))
                        dv.Table.Columns.Add("TotalEstExpenses", Type.GetType("System.Double"))
                        dv.Table.Columns.Add("TotalActExpenses", Type.GetType("System.Double"))

                        For Each dr In dv
                            ' The title combines ID and name when both exist: TaskID T1 and
                            ' TaskName Design give "T1 - Design". Either one alone is used as is,
                            ' and when both are empty the title is empty.
                            If OverrideNull(dr("TaskName"), "").Length = 0 Then
                                title = OverrideNull(dr("TaskID"), "")
                            Else
                                If OverrideNull(dr("TaskId"), "").Length = 0 Then
                                    title = OverrideNull(dr("TaskName"), "")
                                Else
                                    title = OverrideNull(dr("TaskID"), "") & " - " & OverrideNull(dr("TaskName"), "")
                                End If
                            End If

                            dr("TotalEstHours") = OverrideNull(dr("EstHours"), 0R, 2) + OverrideNull(dr("ApprovedCOHours"), 0R, 2)
                            dr("TotalEstLabor") = OverrideNull(dr("EstLabor"), 0R, 2) + OverrideNull(dr("ApprovedCOLabor"), 0R, 2)
                            dr("TotalEstExpenses") = OverrideNull(dr("EstExpenses"), 0R, 2) + OverrideNull(dr("ApprovedCOExpense"), 0R, 2)
                            dr("TotalActExpenses") = OverrideNull(dr("MiscCostAmt"), 0R, 2) + OverrideNull(dr("ExpReceiptAmt"), 0R, 2) + OverrideNull(dr("VoucherAmt"), 0R, 2)

                            ' AmountBilled and AmountToBeBilled are computed before AmountVariance
                            ' because the variance reads them back from the row. For example, 1000
                            ' estimated labor, 200 change-order labor and 300 estimated expenses,
                            ' with 600 billed and 400 to be billed, give a variance of 500.
                            dr("AmountBilled") = OverrideNull(dr("ActualLaborBilled"), 0R, 2) + OverrideNull(dr("ExpReceiptAmtBilled"), 0R, 2) + OverrideNull(dr("MiscCostAmtBilled"), 0R, 2) + OverrideNull(dr("OpenPOAmtBilled"), 0R, 2) + OverrideNull(dr("VoucherAmtBilled"), 0R, 2) + OverrideNull(dr("AmountBilledNoDetail"), 0R, 2)
                            dr("AmountToBeBilled") = OverrideNull(dr("LaborToBeBilled"), 0R, 2) + OverrideNull(dr("ExpReceiptToBeBilled"), 0R, 2) + OverrideNull(dr("MiscCostToBeBilled"), 0R, 2) + OverrideNull(dr("OpenPOToBeBilled"), 0R, 2) + OverrideNull(dr("VoucherToBeBilled"), 0R, 2)
                            dr("AmountVariance") = OverrideNull(dr("EstLabor"), 0R, 2) + OverrideNull(dr("ApprovedCOLabor"), 0R, 2) + OverrideNull(dr("EstExpenses"), 0R, 2) + OverrideNull(dr("ApprovedCOExpense"), 0R, 2) - OverrideNull(dr("AmountBilled"), 0R, 2) - OverrideNull(dr("AmountToBeBilled"), 0R, 2)
                            dr("AmountOnBW") = OverrideNull(dr("LaborOnBW"), 0R, 2) + OverrideNull(dr("ExpReceiptOnBW"), 0R, 2) + OverrideNull(dr("MiscCostOnBW"), 0R, 2) + OverrideNull(dr("OpenPOOnBW"), 0R, 2) + OverrideNull(dr("VoucherOnBW"), 0R, 2)
                            dr("TaskTitle") = title
                        Next

                        ' The rollup runs only when all tasks are listed, and only after the loop,
                        ' because its column list includes the computed AmountBilled,
                        ' AmountToBeBilled, AmountVariance and AmountOnBW columns.
                        If entityKey = 0 Then
                            Dim rollupList As String = "EstHours|ApprovedCOHours|EstLabor|ApprovedCOLabor|EstExpenses|ApprovedCOExpense|ActHours|ActualLabor|OpenPOAmt|ExpReceiptAmt|MiscCostAmt|VoucherAmt|AmountBilled|AmountToBeBilled|AmountVariance|AmountNotSelected|AmountOnBW"
                            RollupValuesMulti(dv, "TaskKey", "SummaryTaskKey", rollupList)
                        End If

                        dv.Sort = "ProjectOrder"
                        ' This replaces the earlier row filter, which is applied again below for a
                        ' single task. Every row with TaskKey above -1
                        ' stays. The TaskKey -1 row stays only when one of the listed amounts is
                        ' non-zero. Rows below -1 are dropped.
                        dv.RowFilter = "(TaskKey = -1 AND (" & _
                                           "   ISNULL(AmountBilled, 0.0) <> 0.0 OR ISNULL(EstLabor, 0.0) <> 0.0 OR ISNULL(EstExpenses, 0.0) <> 0.0 OR " & _
                                           "   ISNULL(ApprovedCOLabor, 0.0) <> 0.0 OR ISNULL(ApprovedCOExpense, 0.0) <> 0.0 OR ISNULL(ActualLabor, 0.0) <> 0.0 OR " & _
                                           "   ISNULL(ExpReceiptAmt, 0.0) <> 0.0 OR ISNULL(MiscCostAmt, 0.0) <> 0.0 OR ISNULL(OpenPOAmt, 0.0) <> 0.0 OR " & _
                                           "   ISNULL(VoucherAmt, 0.0) <> 0.0 )) OR (TaskKey > -1)"
                        If entityKey > 0 Then
                            dv.RowFilter = "(" & dv.RowFilter & ") AND TaskKey = " & entityKey.ToString
                        End If
                    End If
                    ' Unlike the other modes, this copy runs even when the procedure returned
                    ' nothing.
                    dt = dv.ToTable
                Case 2
                    dv = d.ExecuteDataView("sptBillingGetTitleSummary")
                    If d.Populated Then

                        ' The title summary uses the same computed columns, formulas, filter and
                        ' sort as the service summary; only the stored procedure differs.
                        dv.Table.Columns.Add("EstimatedHours", Type.GetType("System.Double"))
                        dv.Table.Columns.Add("EstimatedLabor", Type.GetType("System.Double"))
                        dv.Table.Columns.Add("AmountVariance", Type.GetType("System.Double"))

                        For Each drv As DataRowView In dv
                            drv("EstimatedHours") = OverrideNull(drv("BudgetHrs"), 0R, 2) + OverrideNull(drv("COHrs"), 0R, 2)
                            drv("EstimatedLabor") = OverrideNull(drv("BudgetAmt"), 0R, 2) + OverrideNull(drv("COAmt"), 0R, 2)
                            drv("AmountVariance") = OverrideNull(drv("EstimatedLabor"), 0R, 2) - OverrideNull(drv("AmountBilled"), 0R, 2) - OverrideNull(drv("AmountToBeBilled"), 0R, 2)
                        Next

                        dv.RowFilter = "EstimatedHours <> 0.0 OR EstimatedLabor <> 0.0 OR ActAmt <> 0.0 OR AmountBilled <> 0.0 or AmountOnBW <> 0.0 OR AmountNotSelected <> 0.0 OR BillingWorksheetExists <> 0 "
                        dv.Sort = "Description"
                        dt = dv.ToTable
                    End If
                ' This expense summary adds only the estimate and variance columns and is neither
                ' filtered nor sorted, unlike getBudgetSummaryExpenses, which runs the same
                ' procedure.
                Case 3
                    dv = d.ExecuteDataView("sptBillingGetExpenseSummary")
                    If d.Populated Then

                        dv.Table.Columns.Add("EstimatedExpenses", Type.GetType("System.Double"))
                        dv.Table.Columns.Add("AmountVariance", Type.GetType("System.Double"))

                        For Each drv In dv
                            drv("EstimatedExpenses") = OverrideNull(drv("BudgetAmt"), 0R, 2) + OverrideNull(drv("COAmt"), 0R, 2)
                            drv("AmountVariance") = OverrideNull(drv("EstimatedExpenses"), 0R, 2) - OverrideNull(drv("AmountBilled"), 0R, 2) - OverrideNull(drv("AmountToBeBilled"), 0R, 2)
                        Next

                        dt = dv.ToTable
                    End If
                Case 4
                    ' else nothing happens
            End Select

            Return dt
        End Function

        ''' <summary>
        ''' Builds the expense table for the budget summary. Estimated expenses are budget plus
        ''' change orders, and the variance subtracts the billed and to-be-billed amounts. Rows with
        ''' no amounts and no worksheet are hidden before the table is sorted by item name. The
        ''' campaign key is bound only when it is positive.
        ''' </summary>
        Private Function getBudgetSummaryExpenses(ByVal projectKey As Long, ByVal billingKey As Long, Optional ByVal campaignKey As Long = 0) As DataTable
            d.RemoveParameters()
            d.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
            d.AddParameter("@BillingKey", SqlDbType.Int, billingKey)

            If campaignKey > 0 Then
                d.AddParameter("@CampaignKey", campaignKey)
            End If
            Dim dv As DataView = d.ExecuteDataView("sptBillingGetExpenseSummary")


            If d.Populated Then
                dv.Table.Columns.Add("EstimatedExpenses", Type.GetType("System.Double"))
                dv.Table.Columns.Add("AmountVariance", Type.GetType("System.Double"))

                For Each drv As DataRowView In dv
                    drv("EstimatedExpenses") = OverrideNull(drv("BudgetAmt"), 0R, 2) + OverrideNull(drv("COAmt"), 0R, 2)
                    drv("AmountVariance") = OverrideNull(drv("EstimatedExpenses"), 0R, 2) - OverrideNull(drv("AmountBilled"), 0R, 2) - OverrideNull(drv("AmountToBeBilled"), 0R, 2)
                Next

                ' Unlike the labor filters, this one also keeps a row whose only non-zero value is
                ' BudgetAmt.
                dv.RowFilter = "EstimatedExpenses <> 0.0 OR ActAmt <> 0.0 OR AmountBilled <> 0.0 OR AmountOnBW <> 0.0 OR AmountNotSelected <> 0.0 OR BillingWorksheetExists <> 0 OR BudgetAmt <> 0.0"
                dv.Sort = "ItemName"
            End If

            Return dv.ToTable
        End Function
#End Region

        ''' <summary>
        ''' Request handler for the transaction detail pane. It reads the keys and options and
        ''' checks access. It then adds the filtered transactions, the labor summary narrowed by the
        ''' same entity key, and the worksheet header totals.
        ''' </summary>
        Public Function getTransactionDetailData(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim laborDisplay As ASObject = parms("billingWorksheet")
            Dim transactionOptions As ASObject = parms("transactionOptions")

            Dim billingKey As Long = OverrideBlank(laborDisplay("BillingKey"), 0)
            Dim transactionDisplay As Integer = OverrideBlank(transactionOptions("LaborDisplayKey"), 0)
            Dim projectKey As Long = OverrideBlank(laborDisplay("ProjectKey"), 0)
            Dim statusKey As Integer = OverrideBlank(transactionOptions("LaborStatusKey"), 0)
            ' LaborDisplayDesc is passed on as the entity name, so it must be Task, Service, Title
            ' or Expense to narrow the transactions by entity.
            Dim statusDesc As String = OverrideBlank(transactionOptions("LaborDisplayDesc"))
            Dim entityKey As Long = OverrideBlank(transactionOptions("LaborKey"), 0)

            Dim groupBy As Integer = OverrideBlank(transactionOptions("GroupByKey"))

            Dim sSort As String = ""
            If Not checkAccess("tBilling", billingKey) Then Return setResponseAccessDenied()

            ' Group-by codes 1 to 6 map to a sort column. Any other code leaves sSort empty, so
            ' the transactions are sorted by date only.
            Select Case groupBy
                Case 1
                    sSort = "Description"
                Case 2
                    sSort = "TransactionDate"
                Case 3
                    sSort = "ItemName"
                Case 4
                    sSort = "TaskID"
                Case 5
                    sSort = "TypeName"
                Case 6
                    sSort = "Title"
            End Select

            addTable(getTransactionDetailData(billingKey, statusKey, statusDesc, entityKey, sSort), "transactions")

            ' In task mode a positive entityKey narrows the labor table to that task and skips the
            ' rollup; the other modes ignore it.
            addTable(getLaborData(transactionDisplay, projectKey, billingKey, entityKey), "labor")

            addWorksheetTotals(billingKey)

            Return setResponse()


        End Function

        ''' <summary>
        ''' Adds the worksheet's header row as billingWorksheet only when the procedure returns a
        ''' row; otherwise the key is left out of the response.
        ''' </summary>
        Private Sub addWorksheetTotals(ByVal billingKey As Long)
            d.RemoveParameters()
            d.AddParameter("@BillingKey", billingKey)
            Dim dr As DataRow = d.ExecuteDataRow("sptBillingGet")
            If d.Populated Then
                data.Add("billingWorksheet", getASObjectFromDataRow(dr))
            End If
        End Sub

        ''' <summary>
        ''' Fetches every transaction for the worksheet, narrows them with a row filter built from
        ''' the billing status and the entity, and sorts them by the group-by column followed by
        ''' sortOn.
        ''' </summary>
        Private Function getTransactionDetailData(ByVal billingKey As Long, ByVal tranStatus As Integer, ByVal entity As String, ByVal entityKey As Long, ByVal groupBy As String, Optional ByVal sortOn As String = "TransactionDate") As DataTable
            Dim transactions As DataView
            Dim filter As String = ""

            d.RemoveParameters()
            d.AddParameter("@BillingKey", billingKey)
            transactions = d.ExecuteDataView("sptBillingDetailTransactionsGet")
            ' A negative status shows every action except 5 and 8; a status of 0 or more matches
            ' that action exactly.
            If tranStatus < 0 Then
                filter = "BillingAction NOT IN (5, 8)"
            Else
                filter = "BillingAction = " & tranStatus.ToString
            End If

            ' For each entity, key -1 selects rows with no task, item or title (null or 0), key 0
            ' adds only the type condition if there is one, and a positive key selects a single
            ' record. For example, Expense with key 42 and status -1 gives "BillingAction NOT IN
            ' (5, 8) AND Type IN ('MISCCOST', 'VOUCHER', 'ORDER', 'EXPRPT') AND ItemKey = 42".
            ' Entity names that match no case add nothing.
            Select Case entity
                Case "Task"
                    If entityKey = -1 Then 'No Task records
                        filter = filter & " AND ISNULL(TaskKey, 0) =  0 "
                    End If

                    If entityKey = 0 Then
                        'no filter change required
                    End If

                    If entityKey > 0 Then
                        filter = filter & " AND TaskKey = " & entityKey.ToString
                    End If
                Case "Service"
                    If entityKey = -1 Then 'No service records
                        filter = filter & " AND Type = 'LABOR' AND ISNULL(ItemKey, 0) =  0 "
                    End If

                    If entityKey = 0 Then
                        filter = filter & " AND Type = 'LABOR' "
                    End If

                    If entityKey > 0 Then
                        filter = filter & " AND Type = 'LABOR' AND ItemKey = " & entityKey.ToString
                    End If

                Case "Title"

                    If entityKey = -1 Then
                        filter = filter & " AND Type = 'LABOR' AND ISNULL(TitleKey, 0) =  0 "
                    End If

                    If entityKey = 0 Then
                        filter = filter & " AND Type = 'LABOR' "
                    End If

                    If entityKey > 0 Then
                        filter = filter & " AND Type = 'LABOR' AND TitleKey = " & entityKey.ToString
                    End If

                Case "Expense"
                    If entityKey = -1 Then
                        filter = filter & " AND Type IN ('MISCCOST', 'VOUCHER', 'ORDER', 'EXPRPT') AND ISNULL(ItemKey, 0) = 0 "
                    End If
                    If entityKey = 0 Then
                        filter = filter & " AND Type IN ('MISCCOST', 'VOUCHER', 'ORDER', 'EXPRPT') "
                    End If
                    If entityKey > 0 Then
                        filter = filter & " AND Type IN ('MISCCOST', 'VOUCHER', 'ORDER', 'EXPRPT') AND ItemKey = " & entityKey.ToString
                    End If
            End Select

            transactions.RowFilter = filter

            ' When the group column already contains sortOn it is used alone, so no column is
            ' repeated. A groupBy of TransactionDate gives TransactionDate, an empty groupBy gives
            ' sortOn, and a groupBy of TaskID gives "TaskID, TransactionDate".
            If InStr(groupBy, sortOn) > 0 Then
                transactions.Sort = groupBy
            ElseIf String.IsNullOrEmpty(groupBy) Then
                transactions.Sort = sortOn
            Else
                transactions.Sort = groupBy & ", " & sortOn
            End If


            Return transactions.ToTable
        End Function

    End Class

End Namespace
