' Fills a project or campaign snapshot report built on ActiveReportBase. ReportStart runs first
' and sets which bands, labels and status boxes show. After that the PageHeader, GroupHeader1 and
' Detail Format handlers write computed hours, budget, billing, profit and write-off figures into
' controls. Those figures come from the current record's fields or, in the page header, from
' rowProject. rptType, bShowProfit, iRateCalcMethod, msClientLabel and rowProject are shared by
' the handlers but none is set here. All field reads go through NumericFieldValue and all ratios
' through FormatPercent, which returns 0 instead of dividing by zero.
Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.Global
Imports GALTEVIO.Functions

Namespace Reports.StandardReports
    Partial Public Class rptProjectSnapshot
        Inherits ActiveReportBase

        'C360-2368 - Adding Report Variable For Client Label

#Region "ActiveReports Designer generated code"
#End Region

        ''' <summary>
        ''' Runs once before any section is formatted, so the visibility, height and label changes
        ''' made here apply to every page. The two If blocks are independent. The first decides the
        ''' profit band from bShowProfit and rptType, the second reshapes the header for campaigns
        ''' only, and lblClient is set from msClientLabel in every case.
        ''' </summary>
        Private Sub rptContactActivity_ReportStart(sender As System.Object, e As System.EventArgs) Handles Me.ReportStart

            '08/17/2016 - Adding ability to omit profit from the snapshot

            If bShowProfit AndAlso rptType <> SnapshotType.Campaign Then
                ' GroupHeader1 holds the work in progress, write-off and profit figures. It is
                ' shown by bShowProfit, but never for campaigns, where GroupHeader1_Format fills
                ' nothing.
                Me.GroupHeader1.Visible = True
            Else
                Me.GroupHeader1.Visible = False
            End If

            'C360-2368 Adjust the page header for campaigns
            If rptType = SnapshotType.Campaign Then
                'Make Page Header smaller
                Me.PageHeader.Height = 0.833
                'Change Title For Campaign
                Me.Label6.Text = "Campaign Snapshot"

                'Do not show project status and billing status
                Me.Label53.Visible = False
                Me.Label54.Visible = False
                Me.txtStatus.Visible = False
                Me.txtBillingStatus.Visible = False
            End If

            Me.lblClient.Text = msClientLabel

        End Sub
        'C360-2368 End

        Private Sub Detail_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Detail.Format
            ' Runs for each detail record. Both branches compute remaining hours, billing totals
            ' and their percentages. The campaign branch also relabels and hides controls, and
            ' uses CurrentTotalBudget as the base for the billable and remaining amount
            ' percentages, where the project branch uses OriginalTotalBudget.
            Dim dBudgetHours As Double
            Dim dRemainingBudgetHoursPct As Double
            'C360-2368 - Removing fields for Campaing Snapshot
            If rptType = SnapshotType.Campaign Then

                Label37.Text = "Campaign Current Budget Hours"

                Label40.Visible = False
                Label41.Visible = False
                Me.Label16.Visible = False
                Me.Label17.Visible = False

                Label42.Text = "Budget From Approved Campaign Estimates"
                Label43.Text = "Budget From Approved Campaign Change Orders"
                Label44.Text = "Total Approved Campaign Budget"
                Label45.Text = "Less Total Project Actual Billable"
                Label46.Text = "Remaining Campaign Budget Amount"

                'C360-2368 - Change Labels for campaign
                Label49.Text = "Campaign Open Unapplied Advance Billings"
                Label48.Text = "Campaign Amount Billed"
                Label51.Text = "Campaign Total Amount Billed"
                Label47.Text = "Remaining To Bill on Campaign Estimate"
                Label15.Text = "Campaign Total Advance Billings"

                ' Remaining hours are budget minus actual and go negative when actual exceeds
                ' budget; dRemainingBudgetHoursPct holds those hours, not a percent. Example:
                ' budget 40 and actual 30 give 10 hours, then 75 and 25 percent below.
                dBudgetHours = NumericFieldValue("BudgetHours")
                dRemainingBudgetHoursPct = dBudgetHours - NumericFieldValue("ActualHours")

                txtRemainingBudgetHours.Value = dRemainingBudgetHoursPct

                txtProjAvgHourlyRate.Visible = False
                txtRealizedAvgHourlyRate.Visible = False
                TextBox33.Visible = False
                TextBox32.Visible = False

                ' Unlike the project branch, which always shows 100, this branch shows 0 percent
                ' when BudgetHours is 0.
                If NumericFieldValue("BudgetHours") = 0 Then
                    txtBudgetHoursPct.Value = 0
                Else
                    txtBudgetHoursPct.Value = 100
                End If

                txtActualHoursPct.Value = FormatPercent(NumericFieldValue("ActualHours"), dBudgetHours)
                txtRemainingBudgetHoursPct.Value = FormatPercent(dRemainingBudgetHoursPct, dBudgetHours)
                txtTotalActualBillable.Value = NumericFieldValue("TotalGross")
                txtRemainingBudgetAmount.Value = NumericFieldValue("GrossRemaining")

                If NumericFieldValue("OriginalTotalBudget") = 0 Then
                    txtBudgetFromApprovedEstimatesPct.Value = 0
                Else
                    txtBudgetFromApprovedEstimatesPct.Value = 100
                End If

                ' Change orders are measured against the original budget, while actual and
                ' remaining amounts use CurrentTotalBudget; txtTotalApprovedBudgetPct is hidden
                ' rather than filled.
                txtBudgetFromApprovedChangeOrdersPct.Value = FormatPercent(NumericFieldValue("COTotalBudget"), NumericFieldValue("OriginalTotalBudget"))
                txtTotalApprovedBudgetPct.Visible = False
                txtTotalActualBillablePct.Value = FormatPercent(NumericFieldValue("TotalGross"), NumericFieldValue("CurrentTotalBudget"))
                txtRemainingBudgetAmountPct.Value = FormatPercent(NumericFieldValue("GrossRemaining"), NumericFieldValue("CurrentTotalBudget"))

                'C360-2368 Changes FieldN Value
                Dim dTotalAmountBilled As Double
                ' Total billed adds open advance billings to standard billings, and remaining to
                ' bill is CurrentTotalBudget less that total. Example: budget 10,000, billed 4,000
                ' and open advance 1,000 give 5,000 billed and 5,000 remaining, each 50 percent.
                dTotalAmountBilled = NumericFieldValue("AdvanceBilledOpen") + NumericFieldValue("BilledAmount")
                txtTotalAmountBilled.Value = dTotalAmountBilled

                'C360-2368 - Changes FieldN Value
                Dim dRemainingToBill As Double
                dRemainingToBill = NumericFieldValue("CurrentTotalBudget") - dTotalAmountBilled

                txtRemainingToBill.Value = dRemainingToBill
                'C360-2368 End
                txtOpenUnappliedAdvBillPct.Value = FormatPercent(NumericFieldValue("AdvanceBilledOpen"), NumericFieldValue("CurrentTotalBudget"))
                txtTotalStdBillingPct.Value = FormatPercent(NumericFieldValue("BilledAmount"), NumericFieldValue("CurrentTotalBudget"))
                txtTotalAmountBilledPct.Value = FormatPercent(dTotalAmountBilled, NumericFieldValue("CurrentTotalBudget"))
                txtRemainingToBillPct.Value = FormatPercent(dRemainingToBill, NumericFieldValue("CurrentTotalBudget"))
                ' This percent uses AdvanceBilled, not the AdvanceBilledOpen that goes into the
                ' billed total.
                txtTotalAdvBillingPct.Value = FormatPercent(NumericFieldValue("AdvanceBilled"), NumericFieldValue("CurrentTotalBudget"))

            Else

                dBudgetHours = NumericFieldValue("BudgetHours")

                Dim dRemBudgetHours As Double
                Dim dOriginalTotalBudget As Double
                Dim dTotalLaborInsOutCosts As Double
                Dim dAllocatedHours As Double
                Dim dFutureAllocatedHours As Double
                Dim dTotalAmountBilled As Double
                Dim dRemainingToBill As Double

                dRemBudgetHours = dBudgetHours - NumericFieldValue("ActualHours")
                txtRemainingBudgetHours.Value = dRemBudgetHours

                ' The budgeted average rate is BudgetLaborGross per budget hour, and a zero budget
                ' shows 0 rather than dividing. Example: 12,000 over 80 hours is 150.
                If dBudgetHours = 0 Then
                    txtProjAvgHourlyRate.Value = 0
                Else
                    txtProjAvgHourlyRate.Value = NumericFieldValue("BudgetLaborGross") / dBudgetHours
                End If

                ' The realized rate depends on iRateCalcMethod. Method 1 divides LaborBilled, 2
                ' divides standard plus open advance billings, and 3 divides
                ' LaborIncomeAccountTotal, each by ActualHours. Zero actual hours shows 0, and any
                ' other method value leaves the control unassigned here.
                If NumericFieldValue("ActualHours") = 0 Then
                    txtRealizedAvgHourlyRate.Value = 0
                Else
                    If iRateCalcMethod = 1 Then
                        txtRealizedAvgHourlyRate.Value = NumericFieldValue("LaborBilled") / NumericFieldValue("ActualHours")
                    End If

                    If iRateCalcMethod = 2 Then
                        Dim dBilledAmount As Double
                        dBilledAmount = NumericFieldValue("BilledAmount") + NumericFieldValue("AdvanceBilledOpen")
                        txtRealizedAvgHourlyRate.Value = dBilledAmount / NumericFieldValue("ActualHours")
                    End If

                    If iRateCalcMethod = 3 Then
                        txtRealizedAvgHourlyRate.Value = NumericFieldValue("LaborIncomeAccountTotal") / NumericFieldValue("ActualHours")

                    End If
                End If

                txtActualHoursPct.Value = FormatPercent(NumericFieldValue("ActualHours"), dBudgetHours)
                txtRemainingBudgetHoursPct.Value = FormatPercent(dRemBudgetHours, dBudgetHours)
                ' Budget hours always show 100 here, even when BudgetHours is 0.
                txtBudgetHoursPct.Value = 100

                ' Actual billable is gross labor plus inside and outside costs, and remaining
                ' budget is CurrentTotalBudget less that sum. These and the change-order and
                ' approved-budget percentages are all over OriginalTotalBudget. Example: original
                ' 8,000, current 10,000 and costs 6,000 give 4,000 remaining, then 125, 75 and 50
                ' percent.
                dOriginalTotalBudget = NumericFieldValue("OriginalTotalBudget")
                'C360-1494 changed to gross
                dTotalLaborInsOutCosts = NumericFieldValue("LaborGross") + NumericFieldValue("InsideCostsGross") + NumericFieldValue("OutsideCostsGross")

                txtTotalActualBillable.Value = dTotalLaborInsOutCosts
                txtRemainingBudgetAmount.Value = NumericFieldValue("CurrentTotalBudget") - dTotalLaborInsOutCosts

                txtBudgetFromApprovedChangeOrdersPct.Value = FormatPercent(NumericFieldValue("COTotalBudget"), dOriginalTotalBudget)
                txtTotalApprovedBudgetPct.Value = FormatPercent(NumericFieldValue("CurrentTotalBudget"), dOriginalTotalBudget)
                txtTotalActualBillablePct.Value = FormatPercent(dTotalLaborInsOutCosts, dOriginalTotalBudget)
                txtRemainingBudgetAmountPct.Value = FormatPercent(NumericFieldValue("CurrentTotalBudget") - dTotalLaborInsOutCosts, dOriginalTotalBudget)
                txtBudgetFromApprovedEstimatesPct.Value = 100

                dAllocatedHours = NumericFieldValue("AllocatedHours")
                ' Dividing AllocatedHours by itself gives 100 when any hours are allocated and 0
                ' when none; future allocated hours are then a share of all allocated hours.
                txtAllocatedHoursPct.Value = FormatPercent(dAllocatedHours, dAllocatedHours)

                dFutureAllocatedHours = NumericFieldValue("FutureAllocatedHours")
                txtFutureAllocatedHoursPct.Value = FormatPercent(dFutureAllocatedHours, dAllocatedHours)

                ' Billing figures use the same formulas as the campaign branch, all percentages
                ' over CurrentTotalBudget.
                dTotalAmountBilled = NumericFieldValue("BilledAmount") + NumericFieldValue("AdvanceBilledOpen")

                txtTotalAmountBilled.Value = dTotalAmountBilled

                dRemainingToBill = NumericFieldValue("CurrentTotalBudget") - dTotalAmountBilled
                txtRemainingToBill.Value = dRemainingToBill

                txtOpenUnappliedAdvBillPct.Value = FormatPercent(NumericFieldValue("AdvanceBilledOpen"), NumericFieldValue("CurrentTotalBudget"))
                txtTotalAdvBillingPct.Value = FormatPercent(NumericFieldValue("AdvanceBilled"), NumericFieldValue("CurrentTotalBudget"))
                txtTotalStdBillingPct.Value = FormatPercent(NumericFieldValue("BilledAmount"), NumericFieldValue("CurrentTotalBudget"))
                txtRemainingToBillPct.Value = FormatPercent(dRemainingToBill, NumericFieldValue("CurrentTotalBudget"))
                txtTotalAmountBilledPct.Value = FormatPercent(dTotalAmountBilled, NumericFieldValue("CurrentTotalBudget"))
                'C360-2368 end
            End If 'Remove the project fields from C360-2368 when rptType = SnapshotType.Campaign


        End Sub


        ''' <summary>
        ''' Fills work in progress, the revenue breakdown, write-offs and realized hourly figures
        ''' from the current record's fields, once per group header.
        ''' </summary>
        Private Sub GroupHeader1_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupHeader1.Format

            Dim dRealizedMargin As Double
            Dim dNetProfit As Double
            Dim dProjBudgetWriteOff As Double

            If rptType = SnapshotType.Campaign Then
                'C360-2368 Do not show the Work in Progress and Net Profit portion on campaign
            Else

                dRealizedMargin = NumericFieldValue("CurrentTotalBudget") - NumericFieldValue("CurrentBudgetExpenseNet")
                dNetProfit = NumericFieldValue("CurrentTotalBudget") - NumericFieldValue("CurrentBudgetExpenseNet") - NumericFieldValue("CurrentBudgetLaborNet")

                ' Work in progress adds unbilled labor, unbilled inside costs, and unbilled
                ' outside production and media costs.
                txtTotalWIP.Value = NumericFieldValue("LaborUnbilled") + NumericFieldValue("InsideCostsUnbilled") + NumericFieldValue("OutsideProductionCostsUnbilled") + NumericFieldValue("OutsideMediaCostsUnbilled")

                ' Each profit line is a percent of Revenue, which is why Revenue itself is fixed
                ' at 100; a zero Revenue gives 0 for every line through FormatPercent.
                txtOutsideCostsPct.Value = FormatPercent(NumericFieldValue("OutsideCosts"), NumericFieldValue("Revenue"))
                txtVALLELORPct.Value = FormatPercent(NumericFieldValue("VALLELOR"), NumericFieldValue("Revenue"))
                txtExpensesDirectPct.Value = FormatPercent(NumericFieldValue("ExpensesDirect"), NumericFieldValue("Revenue"))
                txtInsideExpenseCostPct.Value = FormatPercent(NumericFieldValue("InsideCostsNetApproved"), NumericFieldValue("Revenue"))
                txtInsideLaborCostPct.Value = FormatPercent(NumericFieldValue("LaborNetApproved"), NumericFieldValue("Revenue"))
                txtOperatingProfitPct.Value = FormatPercent(NumericFieldValue("OperatingProfit"), NumericFieldValue("Revenue"))
                txtOtherIncomePct.Value = FormatPercent(NumericFieldValue("OtherIncome"), NumericFieldValue("Revenue"))
                txtOtherExpensePct.Value = FormatPercent(NumericFieldValue("OtherExpense"), NumericFieldValue("Revenue"))
                txtNetProfitPct.Value = FormatPercent(NumericFieldValue("NetProfit"), NumericFieldValue("Revenue"))

                txtRevenuePct.Value = 100

                ' Write-offs are shown as shares of their own total. Example: labor 300, outside
                ' 100 and inside 100 give 500 in total and 60, 20 and 20 percent.
                dProjBudgetWriteOff = NumericFieldValue("LaborWriteOff") + NumericFieldValue("OutsideCostsWriteOff") + NumericFieldValue("InsideCostsWriteOff")

                txtLaborWriteOffGrossPct.Value = FormatPercent(NumericFieldValue("LaborWriteOff"), dProjBudgetWriteOff)
                txtOutsideCostsWriteOffPct.Value = FormatPercent(NumericFieldValue("OutsideCostsWriteOff"), dProjBudgetWriteOff)
                txtInsideCostWriteOff.Value = FormatPercent(NumericFieldValue("InsideCostsWriteOff"), dProjBudgetWriteOff)
                txtTotalWriteOff.Value = dProjBudgetWriteOff
                txtTotalWriteOffPct.Value = 100

                ' The realized rate uses the same three iRateCalcMethod formulas as Detail_Format.
                ' Cost is LaborNet per actual hour and margin is rate minus cost. Example: rate
                ' 150 and cost 90 give a margin of 60. Zero actual hours sets all three to 0.
                If NumericFieldValue("ActualHours") = 0 Then
                    txtRealizedAvgHourlyRate2.Value = 0
                    txtRealizedAvgHourlyCost.Value = 0
                    txtRealizedAvgHourlyMargin.Value = 0
                Else
                    If iRateCalcMethod = 1 Then
                        txtRealizedAvgHourlyRate2.Value = NumericFieldValue("LaborBilled") / NumericFieldValue("ActualHours")
                    End If

                    If iRateCalcMethod = 2 Then
                        Dim dBilledAmount As Double
                        dBilledAmount = NumericFieldValue("BilledAmount") + NumericFieldValue("AdvanceBilledOpen")
                        txtRealizedAvgHourlyRate2.Value = dBilledAmount / NumericFieldValue("ActualHours")
                    End If

                    If iRateCalcMethod = 3 Then
                        txtRealizedAvgHourlyRate2.Value = NumericFieldValue("LaborIncomeAccountTotal") / NumericFieldValue("ActualHours")
                    End If

                    txtRealizedAvgHourlyCost.Value = NumericFieldValue("LaborNet") / NumericFieldValue("ActualHours")

                    ' Subtracts the control values just assigned, so the rate and cost lines above
                    ' must run first.
                    txtRealizedAvgHourlyMargin.Value = txtRealizedAvgHourlyRate2.Value - txtRealizedAvgHourlyCost.Value
                End If

            End If

        End Sub


        ''' <summary>
        ''' Reads a field of the current record by name through OverrideNull with 0 and 2; every
        ''' figure in the detail and group header bands is read this way.
        ''' </summary>
        Private Function NumericFieldValue(ByVal FieldName As String) As Double
            Return OverrideNull(Me.Fields(FieldName).Value, 0, 2)
        End Function

        ''' <summary>
        ''' Returns Numerator as a percent of Denominator, or 0 when Denominator is 0, so callers
        ''' need no zero check of their own. Example: 25 over 200 gives 12.5. As a class member it
        ''' is called here in place of Visual Basic's FormatPercent string function and returns a
        ''' Double.
        ''' </summary>
        Private Function FormatPercent(ByVal Numerator As Double, ByVal Denominator As Double) As Double
            Numerator = OverrideNull(Numerator, 0, 2)
            Denominator = OverrideNull(Denominator, 0, 2)


            If Denominator <> 0 Then
                Return OverrideNull(((Numerator / Denominator) * 100), 0, 2)
            Else
                Return 0
            End If
        End Function

        ''' <summary>
        ''' Runs each time the page header is formatted, and joins each code and name with a hyphen.
        ''' Only SnapshotType.Project fills the status boxes. Any other rptType shows the campaign
        ''' ID and name, and uses CompanyName where projects use ClientName.
        ''' </summary>
        Private Sub PageHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles PageHeader.Format
            'C360-2368 Starts
            If rptType = SnapshotType.Project Then
                Me.txtProjectNumber.Text = m.OverrideNull(Me.rowProject("ProjectNumber")) + "-" + m.OverrideNull(Me.rowProject("ProjectName"))
                Me.txtClient.Text = m.OverrideNull(Me.rowProject("CustomerID")) + "-" + m.OverrideNull(Me.rowProject("ClientName"))

                'C360-2368 - Do not show project status on campaign
                Me.txtStatus.Text = m.OverrideNull(Me.rowProject("ProjectStatus"))
                Me.txtBillingStatus.Text = m.OverrideNull(Me.rowProject("ProjectBillingStatus"))
            Else
                Me.txtProjectNumber.Text = m.OverrideNull(Me.rowProject("CampaignID")) + "-" + m.OverrideNull(Me.rowProject("CampaignName"))
                Me.txtClient.Text = m.OverrideNull(Me.rowProject("CustomerID")) + "-" + m.OverrideNull(Me.rowProject("CompanyName"))
            End If
            'C360-2368 End
        End Sub

        'C360-2368 - Adding Report Type Enuemrations
        Public Enum SnapshotType As Integer
            ''' <summary>
            ''' rptType is compared with these members by equality only: PageHeader_Format tests for
            ''' Project, while the other handlers test for Campaign.
            ''' </summary>
            Project = 1
            Campaign = 2
        End Enum

    End Class
End Namespace
