' Adds a second column of totals to the estimate's job footer, read from GetFooterOriginalTotals,
' and lines it up beside the existing total captions. SetFooterOriginalTotals reads the base
' amounts from the first row and derives the running totals. It puts each value in the matching
' textbox whose name ends in O. It then shows and places that textbox only where its caption row
' is visible. GetFooterTotalHeight uses the same nine visibility checks, so its height covers
' exactly the rows that can get a second value.
Namespace Reports.StandardReports
Partial Public Class rptEstimate
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

#Region "Declarations"
#End Region

#Region "Job Footer Summary Declarations"

#End Region

#Region "Job Footer Procedures"
    ''' <summary>
    ''' Fills the job footer section with the original total amounts for the estimate.
    ''' </summary>
    Private Sub SetFooterOriginalTotals()

        ' declare variables
        Dim dtvOriginal As DataView = GetFooterOriginalTotals()
        ' Every shown textbox gets this same fixed Left, so the second column lines up vertically.
        ' Each visible caption is shifted left by dTextMove. A second call would shift the
        ' captions again, so the layout expects one call per footer.
        Dim dCaptionMove As Double = 4.869
        Dim dTextMove As Double = 1.731

        ' declare variables
        Dim dLaborTotal As Double = 0
        ' Everything starts at zero. When GetFooterOriginalTotals returns Nothing, no textbox is
        ' filled or moved and the footer keeps its designed layout.
        Dim dExpenseTotal As Double = 0
        Dim dEstimateTotal As Double = 0
        Dim dSalesTaxAmount As Double = 0
        Dim dSalesTaxSubtotal As Double = 0
        Dim dSalesTax2Amount As Double = 0
        Dim dGrandTotal As Double = 0
        Dim dContingencyTotal As Double = 0
        Dim dContGrandTotal As Double = 0

        ' make sure we have a dataview
        If Not dtvOriginal Is Nothing Then

            ' read the totals from the dataview
            dLaborTotal = m.OverrideNull(dtvOriginal(0)("LaborGross"), 0, 2)
            ' Only row 0 of the view is read. Null columns are replaced through m.OverrideNull,
            ' with 0 passed as one of its arguments.
            dExpenseTotal = m.OverrideNull(dtvOriginal(0)("ExpenseGross"), 0, 2)
            dSalesTaxAmount = m.OverrideNull(dtvOriginal(0)("SalesTaxAmount"), 0, 2)
            dSalesTax2Amount = m.OverrideNull(dtvOriginal(0)("SalesTax2Amount"), 0, 2)
            dContingencyTotal = m.OverrideNull(dtvOriginal(0)("ContingencyTotal"), 0, 2)

            ' compute additional values
            dEstimateTotal = dLaborTotal + dExpenseTotal
            ' Each total builds on the one before. Example: labor 100 and expenses 50 give an
            ' estimate total of 150. With sales tax 12 the subtotal is 162, sales tax 2 of 3 makes
            ' the grand total 165, and a contingency of 10 gives 175.
            dSalesTaxSubtotal = dEstimateTotal + dSalesTaxAmount
            dGrandTotal = dSalesTaxSubtotal + dSalesTax2Amount
            dContGrandTotal = dGrandTotal + dContingencyTotal

            ' populate instance textboxes
            txtLaborTotalO.Value = dLaborTotal
            ' Values are assigned even for rows that stay hidden. Visibility is decided only by
            ' the caption checks below.
            txtExpensesTotalO.Value = dExpenseTotal
            txtEstimateTotalO.Value = dEstimateTotal
            txtSalesTaxAmountO.Value = dSalesTaxAmount
            txtSalesTaxSubtotalO.Value = dSalesTaxSubtotal
            txtSalesTax2AmountO.Value = dSalesTax2Amount
            txtGrandTotalO.Value = dGrandTotal
            txtContingencyO.Value = dContingencyTotal
            txtContGrandTotalO.Value = dContGrandTotal

            ' position the visible controls
            If lblLaborTotal.Visible Then
                ' The textbox takes its caption's Top so the two values sit on the same line, and
                ' the caption moves left by dTextMove to make room.
                txtLaborTotalO.Visible = True
                txtLaborTotalO.Left = dCaptionMove
                txtLaborTotalO.Top = lblLaborTotal.Top
                lblLaborTotal.Left -= dTextMove
            End If

            If lblExpensesTotal.Visible Then
                txtExpensesTotalO.Visible = True
                txtExpensesTotalO.Left = dCaptionMove
                txtExpensesTotalO.Top = lblExpensesTotal.Top
                lblExpensesTotal.Left -= dTextMove
            End If

            If lblEstimateTotal.Visible Then
                txtEstimateTotalO.Visible = True
                txtEstimateTotalO.Left = dCaptionMove
                txtEstimateTotalO.Top = lblEstimateTotal.Top
                lblEstimateTotal.Left -= dTextMove
            End If

            ' The two sales tax rows are keyed on their description textboxes rather than on
            ' labels, so those textboxes' visibility and position drive placement.
            If txtSalesDescription.Visible Then
                txtSalesTaxAmountO.Visible = True
                txtSalesTaxAmountO.Left = dCaptionMove
                txtSalesTaxAmountO.Top = txtSalesDescription.Top
                txtSalesDescription.Left -= dTextMove
            End If

            If lblSalesTaxSubtotal.Visible Then
                txtSalesTaxSubtotalO.Visible = True
                txtSalesTaxSubtotalO.Left = dCaptionMove
                txtSalesTaxSubtotalO.Top = lblSalesTaxSubtotal.Top
                lblSalesTaxSubtotal.Left -= dTextMove
            End If

            If txtSales2Description.Visible Then
                txtSalesTax2AmountO.Visible = True
                txtSalesTax2AmountO.Left = dCaptionMove
                txtSalesTax2AmountO.Top = txtSales2Description.Top
                txtSales2Description.Left -= dTextMove
            End If

            If lblGrandTotal.Visible Then
                txtGrandTotalO.Visible = True
                txtGrandTotalO.Left = dCaptionMove
                txtGrandTotalO.Top = lblGrandTotal.Top
                lblGrandTotal.Left -= dTextMove
            End If

            If lblContingency.Visible Then
                txtContingencyO.Visible = True
                txtContingencyO.Left = dCaptionMove
                txtContingencyO.Top = lblContingency.Top
                lblContingency.Left -= dTextMove
            End If

            If lblContGrandTotal.Visible Then
                txtContGrandTotalO.Visible = True
                txtContGrandTotalO.Left = dCaptionMove
                txtContGrandTotalO.Top = lblContGrandTotal.Top
                lblContGrandTotal.Left -= dTextMove
            End If

        End If
    End Sub

    ''' <summary>
    ''' Returns the sum of the heights of the original (current) estimate totals section on the job footer.
    ''' </summary>
    ''' <returns>Height.</returns>
    Private Function GetFooterTotalHeight() As Double
        ' Sums the heights of the visible caption controls only. Example: three visible rows each
        ' 0.2 high give 0.6, and the result is 0 when no row is visible.
        Dim dHeight As Double = 0

        ' The checks follow the same controls and order as SetFooterOriginalTotals. A row added
        ' there needs a matching check here, or the height no longer covers it.
        If lblLaborTotal.Visible Then
            dHeight += lblLaborTotal.Height
        End If

        If lblExpensesTotal.Visible Then
            dHeight += lblExpensesTotal.Height
        End If

        If lblEstimateTotal.Visible Then
            dHeight += lblEstimateTotal.Height
        End If

        If txtSalesDescription.Visible Then
            dHeight += txtSalesDescription.Height
        End If

        If lblSalesTaxSubtotal.Visible Then
            dHeight += lblSalesTaxSubtotal.Height
        End If

        If txtSales2Description.Visible Then
            dHeight += txtSales2Description.Height
        End If

        If lblGrandTotal.Visible Then
            dHeight += lblGrandTotal.Height
        End If

        If lblContingency.Visible Then
            dHeight += lblContingency.Height
        End If

        If lblContGrandTotal.Visible Then
            dHeight += lblContGrandTotal.Height
        End If

        Return dHeight
    End Function
#End Region

End Class
End Namespace
