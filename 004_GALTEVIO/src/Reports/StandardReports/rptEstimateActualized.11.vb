' Lays out and feeds an estimate-versus-actual report. CalcWidths places the expense total boxes
' as columns packed leftward from a fixed right edge, then lines the row labels up just left of
' the last column placed. Each Get function runs one query through d in the same order:
' RemoveParameters(False), its AddParameter calls, then ExecuteDataView. It returns the resulting
' DataView. The parameters are set on d and not passed to the execute call, so fetches must not
' interleave. AddActualizedToExpenses copies budget and actual amounts from a second view into the
' expense view's table, and GetFooterOriginalTotals sums approved amounts from other estimates
' that cover the same entities.
Imports GALTEVIO.Framework
Imports GrapeCity.ActiveReports

Namespace Reports.StandardReports
    Partial Public Class rptEstimateActualized
        Inherits Framework.ActiveReportBase

#Region "Calc Widths"

        'WE NEED THIS TO ADJUST THE MISSING EXPENSES

        Protected Sub CalcWidths()

            ' Each expense gets seven total boxes stacked in one column. Columns are placed right
            ' to left, walking miExpenseOption from the last entry to the first, so the last entry
            ' lands at the right edge. miNumExpenses and miExpenseOption must be filled before
            ' this runs, and miExpenseOption needs at least miNumExpenses entries.
            Dim i As Integer

            'RIGHT EDGE OF AVAIL SPACE
            Dim dLeft As Double = 7.396

            'AVAIL WIDTH FOR EACH EXPENSE
            Dim dWidth As Double

            ' dGap is trimmed from each box's width, so neighbouring columns are separated by 0.05
            ' while each column still uses the full dWidth of space.
            Dim dGap As Double = 0.05

            ' Column width shrinks as the count rises so up to six columns fit left of 7.396: 1 or
            ' 2 expenses get 1.25, 3 get 1.1, 4 get 1, and 5 or 6 get 0.75. Any other count leaves
            ' dWidth at its default of 0.
            Select Case miNumExpenses
                Case 1
                    dWidth = 1.25
                Case 2
                    dWidth = 1.25
                Case 3
                    dWidth = 1.1
                Case 4
                    dWidth = 1
                Case 5
                    dWidth = 0.75
                Case 6
                    dWidth = 0.75
            End Select

            ' Each matched case places its boxes with their right edge at dLeft, then moves dLeft
            ' left by dWidth. With three expenses dWidth is 1.1, so the columns start at 6.296,
            ' 5.196 and 4.096, each 1.05 wide. An option value outside 1 to 6 matches no case and
            ' takes no space. With miNumExpenses at 0 the loop does not run and nothing moves.
            For i = miNumExpenses - 1 To 0 Step -1

                Select Case miExpenseOption(i)
                    Case 1

                        ' Left is dLeft - dWidth and width is dWidth - dGap, so the box's right
                        ' edge stops dGap short of dLeft.
                        txtEstimateTotal1.Left = dLeft - dWidth
                        txtEstimateTotal1.Width = dWidth - dGap

                        txtSalesTaxAmount1.Left = dLeft - dWidth
                        txtSalesTaxAmount1.Width = dWidth - dGap

                        txtSalesTaxSubtotal1.Left = dLeft - dWidth
                        txtSalesTaxSubtotal1.Width = dWidth - dGap

                        txtSalesTax2Amount1.Left = dLeft - dWidth
                        txtSalesTax2Amount1.Width = dWidth - dGap

                        txtGrandTotal1.Left = dLeft - dWidth
                        txtGrandTotal1.Width = dWidth - dGap

                        txtContingency1.Left = dLeft - dWidth
                        txtContingency1.Width = dWidth - dGap

                        txtContGrandTotal1.Left = dLeft - dWidth
                        txtContGrandTotal1.Width = dWidth - dGap

                        ' Moving the edge only after all seven boxes keeps them in one column, and
                        ' the next expense's column goes directly to its left.
                        dLeft = dLeft - dWidth

                    Case 2

                        txtEstimateTotal2.Left = dLeft - dWidth
                        txtEstimateTotal2.Width = dWidth - dGap

                        txtSalesTaxAmount2.Left = dLeft - dWidth
                        txtSalesTaxAmount2.Width = dWidth - dGap

                        txtSalesTaxSubtotal2.Left = dLeft - dWidth
                        txtSalesTaxSubtotal2.Width = dWidth - dGap

                        txtSalesTax2Amount2.Left = dLeft - dWidth
                        txtSalesTax2Amount2.Width = dWidth - dGap

                        txtGrandTotal2.Left = dLeft - dWidth
                        txtGrandTotal2.Width = dWidth - dGap

                        txtContingency2.Left = dLeft - dWidth
                        txtContingency2.Width = dWidth - dGap

                        txtContGrandTotal2.Left = dLeft - dWidth
                        txtContGrandTotal2.Width = dWidth - dGap

                        dLeft = dLeft - dWidth

                    Case 3

                        txtEstimateTotal3.Left = dLeft - dWidth
                        txtEstimateTotal3.Width = dWidth - dGap

                        txtSalesTaxAmount3.Left = dLeft - dWidth
                        txtSalesTaxAmount3.Width = dWidth - dGap

                        txtSalesTaxSubtotal3.Left = dLeft - dWidth
                        txtSalesTaxSubtotal3.Width = dWidth - dGap

                        txtSalesTax2Amount3.Left = dLeft - dWidth
                        txtSalesTax2Amount3.Width = dWidth - dGap

                        txtGrandTotal3.Left = dLeft - dWidth
                        txtGrandTotal3.Width = dWidth - dGap

                        txtContingency3.Left = dLeft - dWidth
                        txtContingency3.Width = dWidth - dGap

                        txtContGrandTotal3.Left = dLeft - dWidth
                        txtContGrandTotal3.Width = dWidth - dGap

                        dLeft = dLeft - dWidth

                    Case 4

                        txtEstimateTotal4.Left = dLeft - dWidth
                        txtEstimateTotal4.Width = dWidth - dGap

                        txtSalesTaxAmount4.Left = dLeft - dWidth
                        txtSalesTaxAmount4.Width = dWidth - dGap

                        txtSalesTaxSubtotal4.Left = dLeft - dWidth
                        txtSalesTaxSubtotal4.Width = dWidth - dGap

                        txtSalesTax2Amount4.Left = dLeft - dWidth
                        txtSalesTax2Amount4.Width = dWidth - dGap

                        txtGrandTotal4.Left = dLeft - dWidth
                        txtGrandTotal4.Width = dWidth - dGap

                        txtContingency4.Left = dLeft - dWidth
                        txtContingency4.Width = dWidth - dGap

                        txtContGrandTotal4.Left = dLeft - dWidth
                        txtContGrandTotal4.Width = dWidth - dGap

                        dLeft = dLeft - dWidth

                    Case 5

                        txtEstimateTotal5.Left = dLeft - dWidth
                        txtEstimateTotal5.Width = dWidth - dGap

                        txtSalesTaxAmount5.Left = dLeft - dWidth
                        txtSalesTaxAmount5.Width = dWidth - dGap

                        txtSalesTaxSubtotal5.Left = dLeft - dWidth
                        txtSalesTaxSubtotal5.Width = dWidth - dGap

                        txtSalesTax2Amount5.Left = dLeft - dWidth
                        txtSalesTax2Amount5.Width = dWidth - dGap

                        txtGrandTotal5.Left = dLeft - dWidth
                        txtGrandTotal5.Width = dWidth - dGap

                        txtContingency5.Left = dLeft - dWidth
                        txtContingency5.Width = dWidth - dGap

                        txtContGrandTotal5.Left = dLeft - dWidth
                        txtContGrandTotal5.Width = dWidth - dGap

                        dLeft = dLeft - dWidth

                    Case 6

                        txtEstimateTotal6.Left = dLeft - dWidth
                        txtEstimateTotal6.Width = dWidth - dGap

                        txtSalesTaxAmount6.Left = dLeft - dWidth
                        txtSalesTaxAmount6.Width = dWidth - dGap

                        txtSalesTaxSubtotal6.Left = dLeft - dWidth
                        txtSalesTaxSubtotal6.Width = dWidth - dGap

                        txtSalesTax2Amount6.Left = dLeft - dWidth
                        txtSalesTax2Amount6.Width = dWidth - dGap

                        txtGrandTotal6.Left = dLeft - dWidth
                        txtGrandTotal6.Width = dWidth - dGap

                        txtContingency6.Left = dLeft - dWidth
                        txtContingency6.Width = dWidth - dGap

                        txtContGrandTotal6.Left = dLeft - dWidth
                        txtContGrandTotal6.Width = dWidth - dGap

                        dLeft = dLeft - dWidth

                End Select

                'DON'T FORGET THE TOTAL
                lblEstimateTotal.Left = dLeft - 0.05 - (lblEstimateTotal.Width)
                ' These labels are moved on every pass, so only the final pass counts. Their right
                ' edges end 0.05 left of the leftmost column, which is 4.046 in the three-expense
                ' example. Each label keeps its own Width; only Left changes.
                txtSalesDescription.Left = dLeft - 0.05 - (txtSalesDescription.Width)
                lblSalesTaxSubtotal.Left = dLeft - 0.05 - (lblSalesTaxSubtotal.Width)
                txtSales2Description.Left = dLeft - 0.05 - (txtSales2Description.Width)
                lblGrandTotal.Left = dLeft - 0.05 - (lblGrandTotal.Width)
                lblContingency.Left = dLeft - 0.05 - (lblContingency.Width)
                lblContGrandTotal.Left = dLeft - 0.05 - (lblContGrandTotal.Width)
            Next

        End Sub

#End Region

        ''' <summary>
        ''' Segment rows for the current EstimateKey, from sptEstimateReportSegments.
        ''' </summary>
        Private Function GetSegments() As DataView

            Dim vSegments As DataView


            ' Every fetch here starts with RemoveParameters(False) and then adds only its own
            ' parameters. Keep that order when adding a new fetch, since parameters are set on d
            ' and not passed to ExecuteDataView.
            d.RemoveParameters(False)
            d.AddParameter("@EstimateKey", EstimateKey, 0, 0)
            vSegments = d.ExecuteDataView("sptEstimateReportSegments")

            Return vSegments
        End Function

        ''' <summary>
        ''' Unlike the other fetches, this one also passes mlCampaignKey and sets both removal flags
        ''' to 1 as Long values.
        ''' </summary>
        Private Function GetProjects() As DataView

            Dim vProjects As DataView

            d.RemoveParameters(False)
            d.AddParameter("@EstimateKey", EstimateKey, 0, 0)
            d.AddParameter("@CampaignKey", mlCampaignKey, 0, 0)
            d.AddParameter("@RemoveUnusedSegments", 1L, 0, 0)
            d.AddParameter("@RemoveUnusedProjects", 1L, 0, 0)
            vProjects = d.ExecuteDataView("sptEstimateGetCampaignProjects")

            Return vProjects
        End Function

        ''' <summary>
        ''' Task rows for the estimate. GetServices, GetDetailServices, GetPeople and
        ''' GetDetailPeople below follow the same single-parameter pattern, each with its own
        ''' procedure.
        ''' </summary>
        Private Function GetTasks() As DataView

            Dim vTasks As DataView

            d.RemoveParameters(False)
            d.AddParameter("@EstimateKey", EstimateKey, 0, 0)
            vTasks = d.ExecuteDataView("sptEstimateReportTasks")

            Return vTasks
        End Function

        Private Function GetServices() As DataView

            Dim vServices As DataView

            d.RemoveParameters(False)
            d.AddParameter("@EstimateKey", EstimateKey, 0, 0)
            vServices = d.ExecuteDataView("sptEstimateGetServiceDetail")

            Return vServices

        End Function

        ''' <summary>
        ''' Task-level service rows, from a different procedure than GetServices.
        ''' </summary>
        Private Function GetDetailServices() As DataView

            Dim vServices As DataView

            d.RemoveParameters(False)
            d.AddParameter("@EstimateKey", EstimateKey, 0, 0)
            vServices = d.ExecuteDataView("sptEstimateGetTaskServiceDetail")

            Return vServices

        End Function

        Private Function GetPeople() As DataView

            Dim vPeople As DataView

            d.RemoveParameters(False)
            d.AddParameter("@EstimateKey", EstimateKey, 0, 0)
            vPeople = d.ExecuteDataView("sptEstimateUserGetList")

            Return vPeople
        End Function

        ''' <summary>
        ''' Task-level people rows, from a different procedure than GetPeople.
        ''' </summary>
        Private Function GetDetailPeople() As DataView

            Dim vPeople As DataView

            d.RemoveParameters(False)
            d.AddParameter("@EstimateKey", EstimateKey, 0, 0)
            vPeople = d.ExecuteDataView("sptEstimateGetTaskUserDetail")

            Return vPeople
        End Function

        Private Function GetExpenses() As DataView

            Dim vExpenses As DataView

            d.RemoveParameters(False)
            d.AddParameter("@EstimateKey", EstimateKey, 0, 0)
            vExpenses = d.ExecuteDataView("sptEstimateTaskExpenseGetReport")

            Return vExpenses
        End Function

        ''' <summary>
        ''' Adds BudgetAmount and TotalActualGross as Decimal columns to the table behind vExpenses
        ''' and fills them from dvActualized, matching rows on EstimateTaskExpenseKey. vExpenses
        ''' must carry that column. Expense rows with no matching actualized row keep DBNull in both
        ''' new columns. Columns.Add raises an error if a column of that name already exists, so
        ''' call this once per table.
        ''' </summary>
        Private Sub AddActualizedToExpenses(ByRef vExpenses As DataView, dvActualized As DataView)

            Dim lEstimateTaskExpenseKey As Long
            Dim dBudgetAmount As Double
            Dim dTotalActualGross As Double

            vExpenses.Table.Columns.Add("BudgetAmount", System.Type.GetType("System.Decimal"))
            vExpenses.Table.Columns.Add("TotalActualGross", System.Type.GetType("System.Decimal"))

            For Each drv As DataRowView In dvActualized
                ' The defaults passed to m.OverrideNull are 0 for the key and 0.0 for both
                ' amounts.
                lEstimateTaskExpenseKey = m.OverrideNull(drv("EstimateTaskExpenseKey"), 0L)
                dBudgetAmount = m.OverrideNull(drv("BudgetAmount"), 0.0, 2)
                dTotalActualGross = m.OverrideNull(drv("TotalActualGross"), 0.0, 2)
                ' The Long key is joined into the filter text, so key 42 gives
                ' "EstimateTaskExpenseKey = 42".
                vExpenses.RowFilter = "EstimateTaskExpenseKey = " & lEstimateTaskExpenseKey

                ' Writes to the first row the filter leaves visible; if several expense rows share
                ' the key, only that row receives the amounts. The values go into the underlying
                ' table, so any view over it sees them.
                vExpenses(0)("BudgetAmount") = dBudgetAmount
                vExpenses(0)("TotalActualGross") = dTotalActualGross
            Next

            ' The filter set inside the loop stays on the view until cleared, so this restores all
            ' rows for whoever reads vExpenses next.
            vExpenses.RowFilter = ""

        End Sub

        ''' <summary>
        ''' Billing item detail for the estimate. GetBillingItemItems below calls
        ''' sptEstimateGetBillingItemAndItem with the same single parameter.
        ''' </summary>
        Private Function GetBillingItems() As DataView

            Dim vBillingItems As DataView

            d.RemoveParameters(False)
            d.AddParameter("@EstimateKey", EstimateKey, 0, 0)
            vBillingItems = d.ExecuteDataView("sptEstimateGetBillingItemDetail")

            Return vBillingItems
        End Function

        Private Function GetBillingItemItems() As DataView

            Dim vBillingItems As DataView

            d.RemoveParameters(False)
            d.AddParameter("@EstimateKey", EstimateKey, 0, 0)
            vBillingItems = d.ExecuteDataView("sptEstimateGetBillingItemAndItem")

            Return vBillingItems
        End Function

        ''' <summary>
        ''' Returns one row of five sums. An aggregate without GROUP BY yields a row even when
        ''' nothing matches, and isnull turns those empty sums into 0.
        ''' </summary>
        Private Function GetFooterOriginalTotals() As DataView

            Dim vOriginalTotals As DataView
            Dim sb As String = ""

            'Get the Original Totals which match the Total for this EstimateKey
            ' this is to allow the original estimate title to display the original total
            sb = "select isnull(sum(orig.LaborGross), 0) as LaborGross" & vbCrLf
            sb &= " , isnull(sum(orig.ExpenseGross), 0) as ExpenseGross " & vbCrLf
            sb &= " , isnull(sum(orig.SalesTaxAmount), 0) as SalesTaxAmount " & vbCrLf
            sb &= " , isnull(sum(orig.SalesTax2Amount), 0) as SalesTax2Amount " & vbCrLf
            sb &= " , isnull(sum(orig.ContingencyTotal), 0) as ContingencyTotal " & vbCrLf
            sb &= " from   vEstimateApproved orig (nolock)" & vbCrLf
            ' The self-join pairs each row of this estimate (rev) with rows of other estimates
            ' (orig) on the same Entity and EntityKey. orig.Approved = 1 keeps only the approved
            ' ones.
            sb &= " inner join vEstimateApproved rev (nolock) on orig.Entity = rev.Entity and orig.EntityKey = rev.EntityKey " & vbCrLf
            ' EstimateKey is joined into the SQL text itself rather than added through
            ' AddParameter.
            sb &= " where rev.EstimateKey = " & EstimateKey & vbCrLf
            sb &= " and   orig.EstimateKey <> " & EstimateKey & vbCrLf
            sb &= " and orig.Approved = 1 "

            d.RemoveParameters(False)
            ' RemoveParameters(False) is kept before this text query too, matching the order used
            ' by the stored procedure fetches. CommandType.Text marks sb as SQL text rather than a
            ' procedure name.
            vOriginalTotals = d.ExecuteDataView(CommandType.Text, sb)

            Return vOriginalTotals

        End Function

    End Class
End Namespace
