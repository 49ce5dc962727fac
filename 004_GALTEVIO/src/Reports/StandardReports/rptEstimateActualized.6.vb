' Fills a second column of original-estimate totals in the report footer and measures the footer
' rows that are currently shown. SetFooterOriginalTotals reads the first row of
' GetFooterOriginalTotals and chains the amounts: labor plus expenses, then sales tax, second
' sales tax and contingency. It writes each amount to its "O" text box. For every visible footer
' row it places that box beside the row and shifts the row's caption left. Both methods key on the
' same nine caption controls, so those controls' Visible flags must be set before either method
' runs.
Imports GrapeCity.ActiveReports
Imports System.Drawing
Imports GrapeCity.ActiveReports.Document
Imports GrapeCity

Namespace Reports.StandardReports
    Partial Public Class rptEstimateActualized
        Inherits GALTEVIO.Reports.Framework.ActiveReportBase

#Region "Variables"
#End Region

#Region "Private Methods"
        ''' <summary>
        ''' Each visible row's "O" box gets the fixed Left colLeft and copies the caption's Top, so
        ''' the two stay on one line. A row whose caption is hidden keeps its box's designer
        ''' visibility and position. The caption Left is reduced by colShift on every call, so
        ''' calling this twice moves the captions twice.
        ''' </summary>
        Private Sub SetFooterOriginalTotals()
            Dim totals As DataView = GetFooterOriginalTotals()
            ' Both values are in the report's layout units. For example, a caption at Left 5.0
            ' ends at 3.269 after the shift.
            Dim colLeft As Double = 4.869
            Dim colShift As Double = 1.731
            Dim laborTotal As Double = 0
            Dim expTotal As Double = 0
            Dim estTotal As Double = 0
            Dim salesTaxAmt As Double = 0
            Dim salesTaxSubtotal As Double = 0
            Dim sales2TaxAmt As Double = 0
            Dim grandTotal As Double = 0
            Dim contTotal As Double = 0
            Dim contGrandTotal As Double = 0

            ' When no totals view comes back, nothing is written and every box keeps its designer
            ' value. Otherwise only row 0 is read, and each column goes through OverrideNull with
            ' a default of 0.
            If totals IsNot Nothing Then
                laborTotal = OverrideNull(totals(0)("LaborGross"), 0, DataType.Decimal)
                expTotal = OverrideNull(totals(0)("ExpenseGross"), 0, DataType.Decimal)
                salesTaxAmt = OverrideNull(totals(0)("SalesTaxAmount"), 0, DataType.Decimal)
                sales2TaxAmt = OverrideNull(totals(0)("SalesTax2Amount"), 0, DataType.Decimal)
                contTotal = OverrideNull(totals(0)("ContingencyTotal"), 0, DataType.Decimal)

                ' Each total builds on the one before it. Labor 1000 plus expenses 250 gives 1250,
                ' and tax 100 raises that to 1350. A second tax of 50 gives a grand total of 1400,
                ' and contingency 70 brings it to 1470.
                estTotal = laborTotal + expTotal
                salesTaxSubtotal = estTotal + salesTaxAmt
                grandTotal = salesTaxSubtotal + sales2TaxAmt
                contGrandTotal = grandTotal + contTotal

                Me.txtLaborTotalO.Value = laborTotal
                Me.txtExpensesTotalO.Value = expTotal
                Me.txtEstimateTotalO.Value = estTotal
                Me.txtSalesTaxAmountO.Value = salesTaxAmt
                Me.txtSalesTaxSubtotalO.Value = salesTaxSubtotal
                Me.txtSalesTax2AmountO.Value = sales2TaxAmt
                Me.txtGrandTotalO.Value = grandTotal
                Me.txtContingencyO.Value = contTotal
                Me.txtContGrandTotalO.Value = contGrandTotal

                If Me.lblLaborTotal.Visible Then
                    Me.txtLaborTotalO.Visible = True
                    Me.txtLaborTotalO.Left = colLeft
                    Me.txtLaborTotalO.Top = Me.lblLaborTotal.Top
                    Me.lblLaborTotal.Left -= colShift
                End If
                If Me.lblExpensesTotal.Visible Then
                    Me.txtExpensesTotalO.Visible = True
                    Me.txtExpensesTotalO.Left = colLeft
                    Me.txtExpensesTotalO.Top = Me.lblExpensesTotal.Top
                    Me.lblExpensesTotal.Left -= colShift
                End If
                If Me.lblEstimateTotal.Visible Then
                    Me.txtEstimateTotalO.Visible = True
                    Me.txtEstimateTotalO.Left = colLeft
                    Me.txtEstimateTotalO.Top = Me.lblEstimateTotal.Top
                    Me.lblEstimateTotal.Left -= colShift
                End If
                ' The two sales-tax rows are keyed on their description text boxes rather than on
                ' labels, matching GetFooterTotalHeight.
                If Me.txtSalesDescription.Visible Then
                    Me.txtSalesTaxAmountO.Visible = True
                    Me.txtSalesTaxAmountO.Left = colLeft
                    Me.txtSalesTaxAmountO.Top = Me.txtSalesDescription.Top
                    Me.txtSalesDescription.Left -= colShift
                End If
                If Me.lblSalesTaxSubtotal.Visible Then
                    Me.txtSalesTaxSubtotalO.Visible = True
                    Me.txtSalesTaxSubtotalO.Left = colLeft
                    Me.txtSalesTaxSubtotalO.Top = Me.lblSalesTaxSubtotal.Top
                    Me.lblSalesTaxSubtotal.Left -= colShift
                End If
                If Me.txtSales2Description.Visible Then
                    Me.txtSalesTax2AmountO.Visible = True
                    Me.txtSalesTax2AmountO.Left = colLeft
                    Me.txtSalesTax2AmountO.Top = Me.txtSales2Description.Top
                    Me.txtSales2Description.Left -= colShift
                End If
                If Me.lblGrandTotal.Visible Then
                    Me.txtGrandTotalO.Visible = True
                    Me.txtGrandTotalO.Left = colLeft
                    Me.txtGrandTotalO.Top = Me.lblGrandTotal.Top
                    Me.lblGrandTotal.Left -= colShift
                End If
                If Me.lblContingency.Visible Then
                    Me.txtContingencyO.Visible = True
                    Me.txtContingencyO.Left = colLeft
                    Me.txtContingencyO.Top = Me.lblContingency.Top
                    Me.lblContingency.Left -= colShift
                End If
                If Me.lblContGrandTotal.Visible Then
                    Me.txtContGrandTotalO.Visible = True
                    Me.txtContGrandTotalO.Left = colLeft
                    Me.txtContGrandTotalO.Top = Me.lblContGrandTotal.Top
                    Me.lblContGrandTotal.Left -= colShift
                End If
            End If
        End Sub

        ''' <summary>
        ''' Adds the Height of each visible footer row, checking the same nine controls that
        ''' SetFooterOriginalTotals aligns against. Hidden rows add nothing, so the result is 0 when
        ''' all nine are hidden. The sum includes no spacing between rows.
        ''' </summary>
        Private Function GetFooterTotalHeight() As Double
            Dim footerHeight As Double = 0

            If Me.lblLaborTotal.Visible Then footerHeight += Me.lblLaborTotal.Height
            If Me.lblExpensesTotal.Visible Then footerHeight += Me.lblExpensesTotal.Height
            If Me.lblEstimateTotal.Visible Then footerHeight += Me.lblEstimateTotal.Height
            If Me.txtSalesDescription.Visible Then footerHeight += Me.txtSalesDescription.Height
            If Me.lblSalesTaxSubtotal.Visible Then footerHeight += Me.lblSalesTaxSubtotal.Height
            If Me.txtSales2Description.Visible Then footerHeight += Me.txtSales2Description.Height
            If Me.lblGrandTotal.Visible Then footerHeight += Me.lblGrandTotal.Height
            If Me.lblContingency.Visible Then footerHeight += Me.lblContingency.Height
            If Me.lblContGrandTotal.Visible Then footerHeight += Me.lblContGrandTotal.Height

            Return footerHeight
        End Function
#End Region

    End Class
End Namespace
