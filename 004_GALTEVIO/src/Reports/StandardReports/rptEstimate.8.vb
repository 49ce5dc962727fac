' Lays out the total rows at the foot of an estimate report, switching between the single set of
' totals and up to six numbered column sets when more than one expense option is shown.
' SetMultipleTotals reads state filled in elsewhere in the class: the expense count, each
' expense's option number, the labor total, per-option task expense totals, per-expense tax
' amounts and the contingency. It writes values, visibility and vertical position into the
' report's text boxes. The numbered columns copy their Top from the single-total controls, so
' those base controls must already be placed before this runs. After the columns are filled, the
' tax display mode decides which rows remain and in what order, through SetVisibility and SetTop.
Imports System.Data.SqlClient
Imports WJFramework

Namespace Reports.StandardReports
Partial Public Class rptEstimate
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    ''' <summary>
    ''' Chooses between one set of totals and several columns based on miNumExpenses. Count above 1:
    ''' builds one column per expense. Count of 0 or 1: hides every numbered column. Row visibility
    ''' and ordering by tax mode is applied for every count except exactly 1. With one expense,
    ''' neither that layout nor any total value is touched here, so the single-total controls keep
    ''' whatever state was set before the call.
    ''' </summary>
    Private Sub SetMultipleTotals()
        ' Loop position into the per-expense arrays. Only the option number, not this position,
        ' chooses which numbered column is written.
        Dim liIndex As Integer

        'Hide the old total stuff
        If miNumExpenses > 1 Then

            ' The single-total controls are hidden but not moved. Their Top values are still read
            ' below as the row positions for every numbered column.
            txtEstimateTotal.Visible = False
            txtSalesTaxAmount.Visible = False
            txtSalesTaxSubtotal.Visible = False
            txtSalesTax2Amount.Visible = False
            txtGrandTotal.Visible = False
            txtContingency.Visible = False
            txtContGrandTotal.Visible = False

            ' All six numbered sets start hidden, so only the options met in the loop end up
            ' shown. A set from an earlier run of the report cannot stay on screen.
            txtEstimateTotal1.Visible = False
            txtSalesTaxAmount1.Visible = False
            txtSalesTaxSubtotal1.Visible = False
            txtSalesTax2Amount1.Visible = False
            txtGrandTotal1.Visible = False
            txtContingency1.Visible = False
            txtContGrandTotal1.Visible = False

            txtEstimateTotal2.Visible = False
            txtSalesTaxAmount2.Visible = False
            txtSalesTaxSubtotal2.Visible = False
            txtSalesTax2Amount2.Visible = False
            txtGrandTotal2.Visible = False
            txtContingency2.Visible = False
            txtContGrandTotal2.Visible = False

            txtEstimateTotal3.Visible = False
            txtSalesTaxAmount3.Visible = False
            txtSalesTaxSubtotal3.Visible = False
            txtSalesTax2Amount3.Visible = False
            txtGrandTotal3.Visible = False
            txtContingency3.Visible = False
            txtContGrandTotal3.Visible = False

            txtEstimateTotal4.Visible = False
            txtSalesTaxAmount4.Visible = False
            txtSalesTaxSubtotal4.Visible = False
            txtSalesTax2Amount4.Visible = False
            txtGrandTotal4.Visible = False
            txtContingency4.Visible = False
            txtContGrandTotal4.Visible = False

            txtEstimateTotal5.Visible = False
            txtSalesTaxAmount5.Visible = False
            txtSalesTaxSubtotal5.Visible = False
            txtSalesTax2Amount5.Visible = False
            txtGrandTotal5.Visible = False
            txtContingency5.Visible = False
            txtContGrandTotal5.Visible = False

            txtEstimateTotal6.Visible = False
            txtSalesTaxAmount6.Visible = False
            txtSalesTaxSubtotal6.Visible = False
            txtSalesTax2Amount6.Visible = False
            txtGrandTotal6.Visible = False
            txtContingency6.Visible = False
            txtContGrandTotal6.Visible = False


            ' Walks positions 0 to miNumExpenses - 1, so miExpenseOption, mdExpenseSalesTaxAmount
            ' and mdExpenseSalesTax2Amount must each hold at least that many entries.
            For liIndex = 0 To miNumExpenses - 1
                ' The option number (1 to 6) picks the column, and there is no Case Else. An
                ' option outside that range leaves no column for that expense. If two expenses
                ' share an option, the later one overwrites the same column.
                Select Case miExpenseOption(liIndex)

                    ' Every Case below follows the same pattern: show the seven boxes of that
                    ' column, align each to its base row, then fill in the running totals.
                    Case 1
                        txtEstimateTotal1.Visible = True
                        txtSalesTaxAmount1.Visible = True
                        txtSalesTaxSubtotal1.Visible = True
                        txtSalesTax2Amount1.Visible = True
                        txtGrandTotal1.Visible = True
                        txtContingency1.Visible = True
                        txtContGrandTotal1.Visible = True

                        ' Copying Top puts this column's boxes on the same lines as the hidden
                        ' single totals. Any later SetTop call on a row therefore has a matching
                        ' position to work from.
                        txtEstimateTotal1.Top = txtEstimateTotal.Top
                        txtSalesTaxAmount1.Top = txtSalesTaxAmount.Top
                        txtSalesTaxSubtotal1.Top = txtSalesTaxSubtotal.Top
                        txtSalesTax2Amount1.Top = txtSalesTax2Amount.Top
                        txtGrandTotal1.Top = txtGrandTotal.Top
                        txtContingency1.Top = txtContingency.Top
                        txtContGrandTotal1.Top = txtContGrandTotal.Top


                        ' Labor is shared by all options, while the task expense total is the one
                        ' for option 1. Tax amounts, by contrast, come from the loop position.
                        txtEstimateTotal1.Value = mdEstimateTotalLabor + mdEstimateTaskExpense1
                        txtSalesTaxAmount1.Value = mdExpenseSalesTaxAmount(liIndex)
                        ' Subtotal is labor plus option expense plus first tax. For example, labor
                        ' 1000, expense 200 and tax 60 give 1260.
                        txtSalesTaxSubtotal1.Value = mdEstimateTotalLabor + mdEstimateTaskExpense1 + mdExpenseSalesTaxAmount(liIndex)
                        txtSalesTax2Amount1.Value = mdExpenseSalesTax2Amount(liIndex)
                        ' Grand total adds the second tax to the subtotal. Continuing the example,
                        ' a second tax of 30 gives 1290.
                        txtGrandTotal1.Value = mdEstimateTotalLabor + mdEstimateTaskExpense1 + mdExpenseSalesTaxAmount(liIndex) + mdExpenseSalesTax2Amount(liIndex)
                        txtContingency1.Value = mdContingencyAmount
                        ' The contingency amount is the same for every column. It is added on top
                        ' of the grand total, so a contingency of 100 makes 1390 in the example.
                        txtContGrandTotal1.Value = mdEstimateTotalLabor + mdEstimateTaskExpense1 + mdExpenseSalesTaxAmount(liIndex) + mdExpenseSalesTax2Amount(liIndex) + mdContingencyAmount

                    ' Same steps as option 1, but using the option 2 column and
                    ' mdEstimateTaskExpense2.
                    Case 2
                        txtEstimateTotal2.Visible = True
                        txtSalesTaxAmount2.Visible = True
                        txtSalesTaxSubtotal2.Visible = True
                        txtSalesTax2Amount2.Visible = True
                        txtGrandTotal2.Visible = True
                        txtContingency2.Visible = True
                        txtContGrandTotal2.Visible = True


                        txtEstimateTotal2.Top = txtEstimateTotal.Top
                        txtSalesTaxAmount2.Top = txtSalesTaxAmount.Top
                        txtSalesTaxSubtotal2.Top = txtSalesTaxSubtotal.Top
                        txtSalesTax2Amount2.Top = txtSalesTax2Amount.Top
                        txtGrandTotal2.Top = txtGrandTotal.Top
                        txtContingency2.Top = txtContingency.Top
                        txtContGrandTotal2.Top = txtContGrandTotal.Top

                        txtEstimateTotal2.Value = mdEstimateTotalLabor + mdEstimateTaskExpense2
                        txtSalesTaxAmount2.Value = mdExpenseSalesTaxAmount(liIndex)
                        txtSalesTaxSubtotal2.Value = mdEstimateTotalLabor + mdEstimateTaskExpense2 + mdExpenseSalesTaxAmount(liIndex)
                        txtSalesTax2Amount2.Value = mdExpenseSalesTax2Amount(liIndex)
                        txtGrandTotal2.Value = mdEstimateTotalLabor + mdEstimateTaskExpense2 + mdExpenseSalesTaxAmount(liIndex) + mdExpenseSalesTax2Amount(liIndex)
                        txtContingency2.Value = mdContingencyAmount
                        txtContGrandTotal2.Value = mdEstimateTotalLabor + mdEstimateTaskExpense2 + mdExpenseSalesTaxAmount(liIndex) + mdExpenseSalesTax2Amount(liIndex) + mdContingencyAmount

                    Case 3
                        txtEstimateTotal3.Visible = True
                        txtSalesTaxAmount3.Visible = True
                        txtSalesTaxSubtotal3.Visible = True
                        txtSalesTax2Amount3.Visible = True
                        txtGrandTotal3.Visible = True
                        txtContingency3.Visible = True
                        txtContGrandTotal3.Visible = True

                        txtEstimateTotal3.Top = txtEstimateTotal.Top
                        txtSalesTaxAmount3.Top = txtSalesTaxAmount.Top
                        txtSalesTaxSubtotal3.Top = txtSalesTaxSubtotal.Top
                        txtSalesTax2Amount3.Top = txtSalesTax2Amount.Top
                        txtGrandTotal3.Top = txtGrandTotal.Top
                        txtContingency3.Top = txtContingency.Top
                        txtContGrandTotal3.Top = txtContGrandTotal.Top


                        txtEstimateTotal3.Value = mdEstimateTotalLabor + mdEstimateTaskExpense3
                        txtSalesTaxAmount3.Value = mdExpenseSalesTaxAmount(liIndex)
                        txtSalesTaxSubtotal3.Value = mdEstimateTotalLabor + mdEstimateTaskExpense3 + mdExpenseSalesTaxAmount(liIndex)
                        txtSalesTax2Amount3.Value = mdExpenseSalesTax2Amount(liIndex)
                        txtGrandTotal3.Value = mdEstimateTotalLabor + mdEstimateTaskExpense3 + mdExpenseSalesTaxAmount(liIndex) + mdExpenseSalesTax2Amount(liIndex)
                        txtContingency3.Value = mdContingencyAmount
                        txtContGrandTotal3.Value = mdEstimateTotalLabor + mdEstimateTaskExpense3 + mdExpenseSalesTaxAmount(liIndex) + mdExpenseSalesTax2Amount(liIndex) + mdContingencyAmount

                    Case 4
                        txtEstimateTotal4.Visible = True
                        txtSalesTaxAmount4.Visible = True
                        txtSalesTaxSubtotal4.Visible = True
                        txtSalesTax2Amount4.Visible = True
                        txtGrandTotal4.Visible = True
                        txtContingency4.Visible = True
                        txtContGrandTotal4.Visible = True

                        txtEstimateTotal4.Top = txtEstimateTotal.Top
                        txtSalesTaxAmount4.Top = txtSalesTaxAmount.Top
                        txtSalesTaxSubtotal4.Top = txtSalesTaxSubtotal.Top
                        txtSalesTax2Amount4.Top = txtSalesTax2Amount.Top
                        txtGrandTotal4.Top = txtGrandTotal.Top
                        txtContingency4.Top = txtContingency.Top
                        txtContGrandTotal4.Top = txtContGrandTotal.Top

                        txtEstimateTotal4.Value = mdEstimateTotalLabor + mdEstimateTaskExpense4
                        txtSalesTaxAmount4.Value = mdExpenseSalesTaxAmount(liIndex)
                        txtSalesTaxSubtotal4.Value = mdEstimateTotalLabor + mdEstimateTaskExpense4 + mdExpenseSalesTaxAmount(liIndex)
                        txtSalesTax2Amount4.Value = mdExpenseSalesTax2Amount(liIndex)
                        txtGrandTotal4.Value = mdEstimateTotalLabor + mdEstimateTaskExpense4 + mdExpenseSalesTaxAmount(liIndex) + mdExpenseSalesTax2Amount(liIndex)
                        txtContingency4.Value = mdContingencyAmount
                        txtContGrandTotal4.Value = mdEstimateTotalLabor + mdEstimateTaskExpense4 + mdExpenseSalesTaxAmount(liIndex) + mdExpenseSalesTax2Amount(liIndex) + mdContingencyAmount

                    Case 5
                        txtEstimateTotal5.Visible = True
                        txtSalesTaxAmount5.Visible = True
                        txtSalesTaxSubtotal5.Visible = True
                        txtSalesTax2Amount5.Visible = True
                        txtGrandTotal5.Visible = True
                        txtContingency5.Visible = True
                        txtContGrandTotal5.Visible = True

                        txtEstimateTotal5.Top = txtEstimateTotal.Top
                        txtSalesTaxAmount5.Top = txtSalesTaxAmount.Top
                        txtSalesTaxSubtotal5.Top = txtSalesTaxSubtotal.Top
                        txtSalesTax2Amount5.Top = txtSalesTax2Amount.Top
                        txtGrandTotal5.Top = txtGrandTotal.Top
                        txtContingency5.Top = txtContingency.Top
                        txtContGrandTotal5.Top = txtContGrandTotal.Top

                        txtEstimateTotal5.Value = mdEstimateTotalLabor + mdEstimateTaskExpense5
                        txtSalesTaxAmount5.Value = mdExpenseSalesTaxAmount(liIndex)
                        txtSalesTaxSubtotal5.Value = mdEstimateTotalLabor + mdEstimateTaskExpense5 + mdExpenseSalesTaxAmount(liIndex)
                        txtSalesTax2Amount5.Value = mdExpenseSalesTax2Amount(liIndex)
                        txtGrandTotal5.Value = mdEstimateTotalLabor + mdEstimateTaskExpense5 + mdExpenseSalesTaxAmount(liIndex) + mdExpenseSalesTax2Amount(liIndex)
                        txtContingency5.Value = mdContingencyAmount
                        txtContGrandTotal5.Value = mdEstimateTotalLabor + mdEstimateTaskExpense5 + mdExpenseSalesTaxAmount(liIndex) + mdExpenseSalesTax2Amount(liIndex) + mdContingencyAmount

                    ' Option 6 is the last column available. There are no controls for any higher
                    ' option.
                    Case 6
                        txtEstimateTotal6.Visible = True
                        txtSalesTaxAmount6.Visible = True
                        txtSalesTaxSubtotal6.Visible = True
                        txtSalesTax2Amount6.Visible = True
                        txtGrandTotal6.Visible = True
                        txtContingency6.Visible = True
                        txtContGrandTotal6.Visible = True

                        txtEstimateTotal6.Top = txtEstimateTotal.Top
                        txtSalesTaxAmount6.Top = txtSalesTaxAmount.Top
                        txtSalesTaxSubtotal6.Top = txtSalesTaxSubtotal.Top
                        txtSalesTax2Amount6.Top = txtSalesTax2Amount.Top
                        txtGrandTotal6.Top = txtGrandTotal.Top
                        txtContingency6.Top = txtContingency.Top
                        txtContGrandTotal6.Top = txtContGrandTotal.Top

                        txtEstimateTotal6.Value = mdEstimateTotalLabor + mdEstimateTaskExpense6
                        txtSalesTaxAmount6.Value = mdExpenseSalesTaxAmount(liIndex)
                        txtSalesTaxSubtotal6.Value = mdEstimateTotalLabor + mdEstimateTaskExpense6 + mdExpenseSalesTaxAmount(liIndex)
                        txtSalesTax2Amount6.Value = mdExpenseSalesTax2Amount(liIndex)
                        txtGrandTotal6.Value = mdEstimateTotalLabor + mdEstimateTaskExpense6 + mdExpenseSalesTaxAmount(liIndex) + mdExpenseSalesTax2Amount(liIndex)
                        txtContingency6.Value = mdContingencyAmount
                        txtContGrandTotal6.Value = mdEstimateTotalLabor + mdEstimateTaskExpense6 + mdExpenseSalesTaxAmount(liIndex) + mdExpenseSalesTax2Amount(liIndex) + mdContingencyAmount

                End Select
            Next liIndex

            ' Called only after every column's visibility and values are set. This lets any width
            ' calculation see the final set of shown columns.
            Call CalcWidths()

        Else
            ' With zero or one expense, only the numbered columns are hidden. The single-total
            ' controls are left as they are, which keeps the one-expense layout.
            txtEstimateTotal1.Visible = False
            txtSalesTaxAmount1.Visible = False
            txtSalesTaxSubtotal1.Visible = False
            txtSalesTax2Amount1.Visible = False
            txtGrandTotal1.Visible = False
            txtContingency1.Visible = False
            txtContGrandTotal1.Visible = False

            txtEstimateTotal2.Visible = False
            txtSalesTaxAmount2.Visible = False
            txtSalesTaxSubtotal2.Visible = False
            txtSalesTax2Amount2.Visible = False
            txtGrandTotal2.Visible = False
            txtContingency2.Visible = False
            txtContGrandTotal2.Visible = False

            txtEstimateTotal3.Visible = False
            txtSalesTaxAmount3.Visible = False
            txtSalesTaxSubtotal3.Visible = False
            txtSalesTax2Amount3.Visible = False
            txtGrandTotal3.Visible = False
            txtContingency3.Visible = False
            txtContGrandTotal3.Visible = False

            txtEstimateTotal4.Visible = False
            txtSalesTaxAmount4.Visible = False
            txtSalesTaxSubtotal4.Visible = False
            txtSalesTax2Amount4.Visible = False
            txtGrandTotal4.Visible = False
            txtContingency4.Visible = False
            txtContGrandTotal4.Visible = False

            txtEstimateTotal5.Visible = False
            txtSalesTaxAmount5.Visible = False
            txtSalesTaxSubtotal5.Visible = False
            txtSalesTax2Amount5.Visible = False
            txtGrandTotal5.Visible = False
            txtContingency5.Visible = False
            txtContGrandTotal5.Visible = False

            txtEstimateTotal6.Visible = False
            txtSalesTaxAmount6.Visible = False
            txtSalesTaxSubtotal6.Visible = False
            txtSalesTax2Amount6.Visible = False
            txtGrandTotal6.Visible = False
            txtContingency6.Visible = False
            txtContGrandTotal6.Visible = False

        End If

        ' Skipped for exactly one expense. A count of 0 still gets the layout by tax mode below,
        ' even though no column was built.
        If miNumExpenses <> 1 Then
            ' Rows are addressed by their base name plus a row number. Each row's position comes
            ' from its slot in the order given in each case.
            Select Case miTaxDisplayStatus

                ' No tax: the tax rows and the plain grand total are hidden. If there is no
                ' positive contingency, the remaining rows are not repositioned here.
                Case 0
                    'Don't display any tax
                    SetVisibility("SalesTaxAmount", False)
                    SetVisibility("SalesTaxSubtotal", False)
                    SetVisibility("SalesTax2Amount", False)
                    SetVisibility("GrandTotal", False)
                    ' With contingency, the estimate total, contingency and contingency grand
                    ' total take rows 1 to 3. Contingency is added straight onto the estimate
                    ' total.
                    If mdContingencyAmount > 0 Then
                        SetTop("EstimateTotal", 1)
                        SetTop("Contingency", 2)
                        SetTop("ContGrandTotal", 3)
                    End If


                ' One tax: SetSingleTax is called with 2 before the other rows are placed.
                Case 1
                    'Display only one tax amount
                    Call SetSingleTax(2)

                    ' Row 2 is not assigned here. It follows the SetSingleTax(2) call above, while
                    ' the estimate total and grand total sit on rows 1 and 3.
                    SetTop("EstimateTotal", 1)
                    SetTop("GrandTotal", 3)
                    SetTop("Contingency", 4)
                    SetTop("ContGrandTotal", 5)


                ' Both taxes: each tax row is labelled from the stored taxable labels before all
                ' seven rows are ordered.
                Case 2
                    'Display two taxes
                    txtSalesDescription.Text = msTaxableLabel
                    ' The subtotal caption is built at run time from the localized text plus the
                    ' first tax's label. Renaming that tax therefore changes the caption too.
                    lblSalesTaxSubtotal.Value = localize("|35872|Total with |") & msTaxableLabel
                    txtSales2Description.Text = msTaxable2Label

                    ' Full order: estimate total, first tax, subtotal, second tax, grand total,
                    ' contingency, contingency grand total, taking rows 1 to 7.
                    SetTop("EstimateTotal", 1)
                    SetTop("SalesTaxAmount", 2)
                    SetTop("SalesTaxSubtotal", 3)
                    SetTop("SalesTax2Amount", 4)
                    SetTop("GrandTotal", 5)
                    SetTop("Contingency", 6)
                    SetTop("ContGrandTotal", 7)

            End Select

            ' Runs after every tax mode, including any mode value not handled above. A zero
            ' contingency hides both contingency rows even if a tax case has just placed them. A
            ' negative amount leaves them visible here.
            If mdContingencyAmount = 0 Then
                SetVisibility("Contingency", False)
                SetVisibility("ContGrandTotal", False)
            End If

        End If

    End Sub

End Class
End Namespace
