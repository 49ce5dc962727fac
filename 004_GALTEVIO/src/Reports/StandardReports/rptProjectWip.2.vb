' Builds a project work-in-progress report: each detail row works out unbilled cost and gross,
' total billable, estimates, write-offs and their differences. These figures roll into group
' subtotals and a grand total. The figures live in ten shared arrays indexed 0 to 3: slot 0 holds
' the current row, slot 1 feeds GroupFooter2, slot 2 feeds GroupFooter1, and slot 3 feeds the
' report footer. ReportStart must run first, because it clears every slot and chooses the invoice
' column. Detail_Format then adds each row into slots 1 to 3, and each footer prints its own slot
' and then zeroes it.
Imports GrapeCity.ActiveReports

Namespace Reports.StandardReports

  Partial Public Class rptProjectWip
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Private Sub rptProjectWip_ReportStart(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.ReportStart
      Dim iIndex As Integer

      setLayout(Me, localize("|36057|Project Work in Progress|"), 1, "", 1, Nothing, "")

      ' Clearing all four slots keeps a second run of the same report instance from carrying over
      ' totals from the first.
      For iIndex = 0 To 3 Step 1
        mcDirectUnbilledExpensesCost(iIndex) = 0
        mcOtherUnbilledExpensesCost(iIndex) = 0
        mcUnbilledExpensesCost(iIndex) = 0
        mcUnbilledExpensesGross(iIndex) = 0
        mcUnbilledTotalCost(iIndex) = 0
        mcUnbilledTotalGross(iIndex) = 0
        mcTotalBillableAmount(iIndex) = 0
        mcEstimateL(iIndex) = 0
        mcEstimateE(iIndex) = 0
        mcWriteOff(iIndex) = 0
      Next iIndex

      ' Only the value 1 selects the invoice column that includes advance billing; any other value
      ' uses the plain invoice amount.
      If miIncludeAdvBill = 1 Then
        msInvoiceField = "InvoiceAmountWithAdvBill"
      Else
        msInvoiceField = "InvoiceAmount"
      End If

      ' The detail, both group footers and the grand total all bind to the same column.
      ' Detail_Format reads that column through msInvoiceField, so the printed invoices match the
      ' billable totals at every level.
      txtInvoices.DataField = msInvoiceField
      txtInvoicesGF1.DataField = msInvoiceField
      txtInvoicesGF2.DataField = msInvoiceField
      txtInvoicesGT.DataField = msInvoiceField

    End Sub

    Private Sub Detail_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Detail.Format
      txtProjectName.Text = Fields("ProjectNumber").Value.ToString.Trim & " - " & Fields("ProjectName").Value.ToString.Trim

      ' Direct cost comes from the VO columns only, other cost from ER plus MC, and the combined
      ' expense cost from all three.
      mcDirectUnbilledExpensesCost(0) = CDbl(Fields("VOUnBilledCost").Value)
      ' The field values are added before CDbl is applied, so the addition runs on the fields' own
      ' value types.
      mcOtherUnbilledExpensesCost(0) = CDbl(Fields("ERUnBilledCost").Value + Fields("MCUnBilledCost").Value)
      mcUnbilledExpensesCost(0) = CDbl(Fields("ERUnBilledCost").Value + Fields("MCUnBilledCost").Value + Fields("VOUnBilledCost").Value)
      mcUnbilledExpensesGross(0) = CDbl(Fields("ERUnBilled").Value + Fields("MCUnBilled").Value + Fields("VOUnBilled").Value)
      mcUnbilledTotalCost(0) = CDbl(mcUnbilledExpensesCost(0) + Fields("LaborUnbilledCost").Value)
      mcUnbilledTotalGross(0) = CDbl(mcUnbilledExpensesGross(0) + Fields("LaborUnbilled").Value)
      ' For example, expense gross 200, labor unbilled 500 and an invoice field of 1000 give a
      ' total gross of 700 and a total billable amount of 1700.
      mcTotalBillableAmount(0) = CDbl(mcUnbilledTotalGross(0) + Fields(msInvoiceField).Value)

      mcEstimateL(0) = CDbl(Fields("EstLabor").Value + Fields("COApprovedLabor").Value)
      mcEstimateE(0) = CDbl(Fields("EstExpenses").Value + Fields("COApprovedExpense").Value)
      mcWriteOff(0) = CDbl(Fields("LaborWriteOff").Value + Fields("ERWriteOff").Value + Fields("MCWriteOff").Value + Fields("VOWriteOff").Value)

      txtDirUnbilledExpensesCost.Value = mcDirectUnbilledExpensesCost(0)
      ' This box shows the ER plus MC "other" cost, not the combined expense cost.
      ' mcUnbilledExpensesCost(0) is used only inside mcUnbilledTotalCost and is never displayed.
      txtUnbilledExpensesCost.Value = mcOtherUnbilledExpensesCost(0)
      txtUnbilledExpenses.Value = mcUnbilledExpensesGross(0)
      txtTotalCost.Value = mcUnbilledTotalCost(0)
      txtTotalGross.Value = mcUnbilledTotalGross(0)
      txtTotalAmount.Value = mcTotalBillableAmount(0)

      txtEstimateL.Value = mcEstimateL(0)
      txtEstimateE.Value = mcEstimateE(0)
      txtEstimate.Value = mcEstimateL(0) + mcEstimateE(0)
      ' The difference is the estimate minus the billable amount. For example, labor estimate 1500
      ' plus expense estimate 500, against billable 1700, gives 300; a negative result means
      ' billing exceeds the estimate.
      txtDifference.Value = (mcEstimateL(0) + mcEstimateE(0)) - mcTotalBillableAmount(0)
      txtWriteOff.Value = mcWriteOff(0)

      ' The row is added to all three total slots only after its own values are shown. Each footer
      ' later zeroes its own slot, so each slot accumulates independently of the others.
      For iIndex As Integer = 1 To 3
        mcDirectUnbilledExpensesCost(iIndex) = mcDirectUnbilledExpensesCost(iIndex) + mcDirectUnbilledExpensesCost(0)
        mcOtherUnbilledExpensesCost(iIndex) = mcOtherUnbilledExpensesCost(iIndex) + mcOtherUnbilledExpensesCost(0)
        mcUnbilledExpensesCost(iIndex) = mcUnbilledExpensesCost(iIndex) + mcUnbilledExpensesCost(0)
        mcUnbilledExpensesGross(iIndex) = mcUnbilledExpensesGross(iIndex) + mcUnbilledExpensesGross(0)
        mcUnbilledTotalCost(iIndex) = mcUnbilledTotalCost(iIndex) + mcUnbilledTotalCost(0)
        mcUnbilledTotalGross(iIndex) = mcUnbilledTotalGross(iIndex) + mcUnbilledTotalGross(0)
        mcTotalBillableAmount(iIndex) = mcTotalBillableAmount(iIndex) + mcTotalBillableAmount(0)

        mcEstimateL(iIndex) = mcEstimateL(iIndex) + mcEstimateL(0)
        mcEstimateE(iIndex) = mcEstimateE(iIndex) + mcEstimateE(0)
        mcWriteOff(iIndex) = mcWriteOff(iIndex) + mcWriteOff(0)
      Next iIndex

    End Sub

    Private Sub GroupFooter2_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupFooter2.Format
      ' Slot 1 holds only the rows added since the last GroupFooter2 reset.
      txtDirUnbilledExpensesCostGF2.Value = mcDirectUnbilledExpensesCost(1)
      txtUnbilledExpensesCostGF2.Value = mcOtherUnbilledExpensesCost(1)
      txtUnbilledExpensesGF2.Value = mcUnbilledExpensesGross(1)
      txtTotalCostGF2.Value = mcUnbilledTotalCost(1)
      txtTotalGrossGF2.Value = mcUnbilledTotalGross(1)
      txtTotalAmountGF2.Value = mcTotalBillableAmount(1)

      txtEstimateLGF2.Value = mcEstimateL(1)
      txtEstimateEGF2.Value = mcEstimateE(1)
      txtEstimateGF2.Value = mcEstimateL(1) + mcEstimateE(1)
      txtDifferenceGF2.Value = (mcEstimateL(1) + mcEstimateE(1)) - mcTotalBillableAmount(1)
      txtWriteOffGF2.Value = mcWriteOff(1)

      ' Zeroing after printing starts the next group at zero, while slots 2 and 3 keep their
      ' running sums.
      mcDirectUnbilledExpensesCost(1) = 0
      mcOtherUnbilledExpensesCost(1) = 0
      mcUnbilledExpensesCost(1) = 0
      mcUnbilledExpensesGross(1) = 0
      mcUnbilledTotalCost(1) = 0
      mcUnbilledTotalGross(1) = 0
      mcTotalBillableAmount(1) = 0

      mcEstimateL(1) = 0
      mcEstimateE(1) = 0
      mcWriteOff(1) = 0
    End Sub

    Private Sub GroupFooter1_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupFooter1.Format
      ' Slot 2 holds every row added since the last GroupFooter1 reset; it is unaffected by the
      ' GroupFooter2 resets.
      txtDirUnbilledExpensesCostGF1.Value = mcDirectUnbilledExpensesCost(2)
      txtUnbilledExpensesCostGF1.Value = mcOtherUnbilledExpensesCost(2)
      txtUnbilledExpensesGF1.Value = mcUnbilledExpensesGross(2)
      txtTotalCostGF1.Value = mcUnbilledTotalCost(2)
      txtTotalGrossGF1.Value = mcUnbilledTotalGross(2)
      txtTotalAmountGF1.Value = mcTotalBillableAmount(2)

      txtEstimateLGF1.Value = mcEstimateL(2)
      txtEstimateEGF1.Value = mcEstimateE(2)
      txtEstimateGF1.Value = mcEstimateL(2) + mcEstimateE(2)
      txtDifferenceGF1.Value = (mcEstimateL(2) + mcEstimateE(2)) - mcTotalBillableAmount(2)
      txtWriteOffGF1.Value = mcWriteOff(2)

      ' Resetting here restarts the slot 2 subtotal for the next group.
      mcDirectUnbilledExpensesCost(2) = 0
      mcOtherUnbilledExpensesCost(2) = 0
      mcUnbilledExpensesCost(2) = 0
      mcUnbilledExpensesGross(2) = 0
      mcUnbilledTotalCost(2) = 0
      mcUnbilledTotalGross(2) = 0
      mcTotalBillableAmount(2) = 0

      mcEstimateL(2) = 0
      mcEstimateE(2) = 0
      mcWriteOff(2) = 0
    End Sub

    Private Sub ReportFooter_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReportFooter.Format
      ' Slot 3 is never cleared between groups, so it holds the sum of every detail row since
      ' ReportStart.
      txtDirUnbilledExpensesCostGT.Value = mcDirectUnbilledExpensesCost(3)
      txtUnbilledExpensesCostGT.Value = mcOtherUnbilledExpensesCost(3)
      txtUnbilledExpensesGT.Value = mcUnbilledExpensesGross(3)
      txtTotalCostGT.Value = mcUnbilledTotalCost(3)
      txtTotalGrossGT.Value = mcUnbilledTotalGross(3)
      txtTotalAmountGT.Value = mcTotalBillableAmount(3)

      txtEstimateLGT.Value = mcEstimateL(3)
      txtEstimateEGT.Value = mcEstimateE(3)

      txtEstimateGT.Value = mcEstimateL(3) + mcEstimateE(3)
      ' This uses the same estimate-minus-billable rule as the detail and group rows, applied to
      ' the grand totals.
      txtDifferenceGT.Value = (mcEstimateL(3) + mcEstimateE(3)) - mcTotalBillableAmount(3)

      txtWriteOffGT.Value = mcWriteOff(3)

      ' ReportStart also clears slot 3, so this reset only matters if the arrays are read again
      ' after the footer prints.
      mcDirectUnbilledExpensesCost(3) = 0
      mcOtherUnbilledExpensesCost(3) = 0
      mcUnbilledExpensesCost(3) = 0
      mcUnbilledExpensesGross(3) = 0
      mcUnbilledTotalCost(3) = 0
      mcUnbilledTotalGross(3) = 0
      mcTotalBillableAmount(3) = 0

      mcEstimateL(3) = 0
      mcEstimateE(3) = 0
      mcWriteOff(3) = 0
    End Sub

  End Class

End Namespace
