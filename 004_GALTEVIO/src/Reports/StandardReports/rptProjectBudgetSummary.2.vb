' Builds a project budget summary with four tiers of running totals for each figure: the current
' detail row, two group levels and the whole report. ReportStart zeroes the four-slot arrays and
' chooses which invoice column to use. Detail_Format computes each row's figures in slot 0 and
' adds them into slots 1 to 3. GroupFooter2, GroupFooter1 and ReportFooter each display their own
' slot and then reset it to zero, so every group starts its totals afresh.
Namespace Reports.StandardReports
Partial Class rptProjectBudgetSummary
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Private Sub rptProjectBudgetSummary_ReportStart(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ReportStart
        Dim liInd As Integer

        setLayout(Me, localize("|36032|Project Budget Summary|"), 1, "", 1, Nothing, "")

        ' Slot 0 holds the current row, slot 1 feeds GroupFooter2, slot 2 feeds GroupFooter1 and
        ' slot 3 the report footer; all four start at zero.
        For liInd = 0 To 3
            mcUnbilledExpensesGross(liInd) = 0
            mcUnbilledOrders(liInd) = 0
            mcUnbilledTotalGross(liInd) = 0
            mcTotalBillableAmount(liInd) = 0
            mcEstimateL(liInd) = 0
            mcEstimateE(liInd) = 0
            mcWriteOff(liInd) = 0
        Next
        ' Only the value 1 selects the column that includes advance billing. The chosen name is
        ' bound to all four invoice boxes and is also read in Detail_Format, so the shown invoices
        ' match the billable totals.
        If (miIncludeAdvBill = 1) Then
            msInvoiceField = "InvoiceAmountWithAdvBill"
        Else
            msInvoiceField = "InvoiceAmount"
        End If
        txtInvoices.DataField = msInvoiceField
        txtInvoicesGF1.DataField = msInvoiceField
        txtInvoicesGF2.DataField = msInvoiceField
        txtInvoicesGT.DataField = msInvoiceField
    End Sub


    Private Sub Detail_Format(ByVal sender As Object, ByVal e As EventArgs) Handles Detail.Format
        txtProjectName.Text = Fields("ProjectNumber").Value.ToString.Trim & " - " & Fields("ProjectName").Value.ToString.Trim
        'gross amounts
        mcUnbilledExpensesGross(0) = Fields("ERUnBilled").Value + Fields("MCUnBilled").Value + Fields("VOUnBilled").Value
        ' Example: ER 10, MC 5 and VO 0 give unbilled expenses of 15; adding labor 100 and orders
        ' 20 gives a gross of 135; with an invoice amount of 200, the total billable is 335.
        mcUnbilledTotalGross(0) = mcUnbilledExpensesGross(0) + Fields("LaborUnbilled").Value + Fields("OrdersUnbilled").Value
        mcTotalBillableAmount(0) = mcUnbilledTotalGross(0) + Fields(msInvoiceField).Value
        mcEstimateL(0) = Fields("EstLabor").Value + Fields("COApprovedLabor").Value
        mcEstimateE(0) = Fields("EstExpenses").Value + Fields("COApprovedExpense").Value
        mcWriteOff(0) = Fields("LaborWriteOff").Value + Fields("ERWriteOff").Value + Fields("MCWriteOff").Value + Fields("VOWriteOff").Value
        txtUnbilledExpenses.Value = mcUnbilledExpensesGross(0)
        txtTotalGross.Value = mcUnbilledTotalGross(0)
        txtTotalAmount.Value = mcTotalBillableAmount(0)
        txtEstimateL.Value = mcEstimateL(0)
        txtEstimateE.Value = mcEstimateE(0)
        txtEstimate.Value = mcEstimateL(0) + mcEstimateE(0)
        ' Difference is the estimate minus the total billable. With estimates of 300 and 50
        ' against 335 it is 15; it turns negative once billed plus unbilled amounts pass the
        ' estimate.
        txtDifference.Value = mcEstimateL(0) + mcEstimateE(0) - mcTotalBillableAmount(0)
        txtWriteOff.Value = mcWriteOff(0)
        ' This must run after slot 0 is filled, because it adds the finished row values into every
        ' higher-level total.
        For lnInd As Integer = 1 To 3
            mcUnbilledExpensesGross(lnInd) += mcUnbilledExpensesGross(0)
            mcUnbilledTotalGross(lnInd) += mcUnbilledTotalGross(0)
            mcTotalBillableAmount(lnInd) += mcTotalBillableAmount(0)
            mcEstimateL(lnInd) += mcEstimateL(0)
            mcEstimateE(lnInd) += mcEstimateE(0)
            mcWriteOff(lnInd) += mcWriteOff(0)
        Next
    End Sub

    ''' <summary>
    ''' The slot-1 totals are shown first and then cleared, so the next group's footer does not
    ''' include this group's amounts.
    ''' </summary>
    Private Sub GroupFooter2_Format(ByVal sender As Object, ByVal e As EventArgs) Handles GroupFooter2.Format
        txtUnbilledExpensesGF2.Value = mcUnbilledExpensesGross(1)
        txtTotalGrossGF2.Value = mcUnbilledTotalGross(1)
        txtTotalAmountGF2.Value = mcTotalBillableAmount(1)
        txtEstimateLGF2.Value = mcEstimateL(1)
        txtEstimateEGF2.Value = mcEstimateE(1)
        txtEstimateGF2.Value = mcEstimateL(1) + mcEstimateE(1)
        txtDifferenceGF2.Value = mcEstimateL(1) + mcEstimateE(1) - mcTotalBillableAmount(1)
        txtWriteOffGF2.Value = mcWriteOff(1)
        mcUnbilledExpensesGross(1) = 0
        mcUnbilledTotalGross(1) = 0
        mcTotalBillableAmount(1) = 0
        mcEstimateL(1) = 0
        mcEstimateE(1) = 0
        mcWriteOff(1) = 0
    End Sub

    ''' <summary>
    ''' Same as GroupFooter2, but for slot 2, which keeps accumulating across GroupFooter2 resets
    ''' until this footer clears it.
    ''' </summary>
    Private Sub GroupFooter1_Format(ByVal sender As Object, ByVal e As EventArgs) Handles GroupFooter1.Format
        txtUnbilledExpensesGF1.Value = mcUnbilledExpensesGross(2)
        txtTotalGrossGF1.Value = mcUnbilledTotalGross(2)
        txtTotalAmountGF1.Value = mcTotalBillableAmount(2)
        txtEstimateLGF1.Value = mcEstimateL(2)
        txtEstimateEGF1.Value = mcEstimateE(2)
        txtEstimateGF1.Value = mcEstimateL(2) + mcEstimateE(2)
        txtDifferenceGF1.Value = mcEstimateL(2) + mcEstimateE(2) - mcTotalBillableAmount(2)
        txtWriteOffGF1.Value = mcWriteOff(2)
        mcUnbilledExpensesGross(2) = 0
        mcUnbilledTotalGross(2) = 0
        mcTotalBillableAmount(2) = 0
        mcEstimateL(2) = 0
        mcEstimateE(2) = 0
        mcWriteOff(2) = 0
    End Sub

    ''' <summary>
    ''' Slot 3 is never reset by the group footers, so it holds the sum of every detail row.
    ''' </summary>
    Private Sub ReportFooter_Format(ByVal sender As Object, ByVal e As EventArgs) Handles ReportFooter.Format
        txtUnbilledExpensesGT.Value = mcUnbilledExpensesGross(3)
        txtTotalGrossGT.Value = mcUnbilledTotalGross(3)
        txtTotalAmountGT.Value = mcTotalBillableAmount(3)
        txtEstimateLGT.Value = mcEstimateL(3)
        txtEstimateEGT.Value = mcEstimateE(3)
        txtEstimateGT.Value = mcEstimateL(3) + mcEstimateE(3)
        txtDifferenceGT.Value = mcEstimateL(3) + mcEstimateE(3) - mcTotalBillableAmount(3)
        txtWriteOffGT.Value = mcWriteOff(3)
        mcUnbilledExpensesGross(3) = 0
        mcUnbilledTotalGross(3) = 0
        mcTotalBillableAmount(3) = 0
        mcEstimateL(3) = 0
        mcEstimateE(3) = 0
        mcWriteOff(3) = 0
    End Sub

End Class
End Namespace
