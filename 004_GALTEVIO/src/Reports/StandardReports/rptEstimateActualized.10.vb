' Lays out the estimate's total rows either as one column of totals or as up to six side-by-side
' columns, one per chosen expense option, filling each with a labor-plus-expense total and a chain
' of tax and contingency subtotals. SetMultipleTotals reads shared report state (miNumExpenses,
' miExpenseOption, labor, per-option task expense, per-position tax arrays, contingency amount and
' miTaxDisplayStatus) that must be populated before it is called. It first decides which numbered
' columns show and what they hold, then calls CalcWidths, then uses SetVisibility, SetTop and
' SetSingleTax to decide which total rows appear and in what vertical order. With exactly one
' expense it only hides the numbered columns and leaves the unsuffixed boxes and row layout as
' they are.
Imports GrapeCity.ActiveReports.Document.Section
Imports GALTEVIO.Reports.Framework
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GALTEVIO.Session.WJSession
Imports System.Data.SqlClient
Imports WJFramework.ADOData
Imports WJFramework
Imports Microsoft.VisualBasic

Namespace Reports.StandardReports
Partial Public Class rptEstimateActualized
    Inherits ActiveReportBase

    ''' <summary>
    ''' Runs in two phases: choose and fill the numbered total columns from miNumExpenses, then,
    ''' except in the single-expense case, arrange the rows according to miTaxDisplayStatus and the
    ''' contingency amount.
    ''' </summary>
    Private Sub SetMultipleTotals()
        'most with single expense columns leave this to single
        '.  singles set the single for multiples.  some singles may have multiple columns in the sub report which would change the value

        Dim iExpenseOption As Integer

        ' More than one expense switches to the numbered columns; zero or one falls to the Else
        ' branch, which leaves the unsuffixed boxes alone.
        If miNumExpenses > 1 Then
            ' The unsuffixed boxes are hidden but keep their Top, because each numbered box copies
            ' its row position from them further down.
            txtEstimateTotal.Visible = False
            txtSalesTaxAmount.Visible = False
            txtSalesTaxSubtotal.Visible = False
            txtSalesTax2Amount.Visible = False
            txtGrandTotal.Visible = False
            txtContingency.Visible = False
            txtContGrandTotal.Visible = False

            ' Every numbered column is hidden first, so only columns named in miExpenseOption
            ' reappear and a column from an earlier pass never lingers.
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

            ' Visits positions 0 to miNumExpenses - 1, so miExpenseOption, mdExpenseSalesTaxAmount
            ' and mdExpenseSalesTax2Amount must each have an entry at every one of those
            ' positions.
            For iExpenseOption = 0 To miNumExpenses - 1
                ' The option number, not the loop position, selects the column. Example:
                ' miExpenseOption = {3, 1} fills column 3 with the taxes at position 0 and column
                ' 1 with the taxes at position 1. A value outside 1 to 6 matches no Case and its
                ' column stays hidden; a repeated option overwrites the earlier values in the same
                ' column.
                Select Case miExpenseOption(iExpenseOption)
                    ' Each Case below repeats one pattern for its own suffix: show seven boxes,
                    ' align them with the unsuffixed rows, then fill the running totals.
                    Case 1
                        txtEstimateTotal1.Visible = True
                        txtSalesTaxAmount1.Visible = True
                        txtSalesTaxSubtotal1.Visible = True
                        txtSalesTax2Amount1.Visible = True
                        txtGrandTotal1.Visible = True
                        txtContingency1.Visible = True
                        txtContGrandTotal1.Visible = True
                        ' The Tops are copied here, before the SetTop calls later in the method,
                        ' so they take the row positions the unsuffixed boxes have at this moment.
                        txtEstimateTotal1.Top = txtEstimateTotal.Top
                        txtSalesTaxAmount1.Top = txtSalesTaxAmount.Top
                        txtSalesTaxSubtotal1.Top = txtSalesTaxSubtotal.Top
                        txtSalesTax2Amount1.Top = txtSalesTax2Amount.Top
                        txtGrandTotal1.Top = txtGrandTotal.Top
                        txtContingency1.Top = txtContingency.Top
                        txtContGrandTotal1.Top = txtContGrandTotal.Top
                        ' The column's base is shared labor plus the task expense for this option
                        ' number. Example: labor 1000 and mdEstimateTaskExpense1 200 give 1200.
                        txtEstimateTotal1.Value = mdEstimateTotalLabor + mdEstimateTaskExpense1
                        ' The tax amounts come from the arrays at the loop position, not at the
                        ' option number, so their order must follow miExpenseOption.
                        txtSalesTaxAmount1.Value = mdExpenseSalesTaxAmount(iExpenseOption)
                        ' First subtotal adds the first tax to the base. Example: 1200 + 50 =
                        ' 1250.
                        txtSalesTaxSubtotal1.Value = mdEstimateTotalLabor + mdEstimateTaskExpense1 + mdExpenseSalesTaxAmount(iExpenseOption)
                        txtSalesTax2Amount1.Value = mdExpenseSalesTax2Amount(iExpenseOption)
                        ' Grand total adds the second tax on top of the first subtotal. Example:
                        ' 1250 + 10 = 1260.
                        txtGrandTotal1.Value = mdEstimateTotalLabor + mdEstimateTaskExpense1 + mdExpenseSalesTaxAmount(iExpenseOption) + mdExpenseSalesTax2Amount(iExpenseOption)
                        ' Contingency is one shared amount, so every visible column shows the same
                        ' figure here.
                        txtContingency1.Value = mdContingencyAmount
                        ' Final total adds contingency to the grand total. Example: 1260 + 100 =
                        ' 1360.
                        txtContGrandTotal1.Value = mdEstimateTotalLabor + mdEstimateTaskExpense1 + mdExpenseSalesTaxAmount(iExpenseOption) + mdExpenseSalesTax2Amount(iExpenseOption) + mdContingencyAmount
                    ' Same pattern as column 1, using mdEstimateTaskExpense2 as the option's
                    ' expense.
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
                        txtSalesTaxAmount2.Value = mdExpenseSalesTaxAmount(iExpenseOption)
                        txtSalesTaxSubtotal2.Value = mdEstimateTotalLabor + mdEstimateTaskExpense2 + mdExpenseSalesTaxAmount(iExpenseOption)
                        txtSalesTax2Amount2.Value = mdExpenseSalesTax2Amount(iExpenseOption)
                        txtGrandTotal2.Value = mdEstimateTotalLabor + mdEstimateTaskExpense2 + mdExpenseSalesTaxAmount(iExpenseOption) + mdExpenseSalesTax2Amount(iExpenseOption)
                        txtContingency2.Value = mdContingencyAmount
                        txtContGrandTotal2.Value = mdEstimateTotalLabor + mdEstimateTaskExpense2 + mdExpenseSalesTaxAmount(iExpenseOption) + mdExpenseSalesTax2Amount(iExpenseOption) + mdContingencyAmount
                    ' Same pattern, using mdEstimateTaskExpense3.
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
                        txtSalesTaxAmount3.Value = mdExpenseSalesTaxAmount(iExpenseOption)
                        txtSalesTaxSubtotal3.Value = mdEstimateTotalLabor + mdEstimateTaskExpense3 + mdExpenseSalesTaxAmount(iExpenseOption)
                        txtSalesTax2Amount3.Value = mdExpenseSalesTax2Amount(iExpenseOption)
                        txtGrandTotal3.Value = mdEstimateTotalLabor + mdEstimateTaskExpense3 + mdExpenseSalesTaxAmount(iExpenseOption) + mdExpenseSalesTax2Amount(iExpenseOption)
                        txtContingency3.Value = mdContingencyAmount
                        txtContGrandTotal3.Value = mdEstimateTotalLabor + mdEstimateTaskExpense3 + mdExpenseSalesTaxAmount(iExpenseOption) + mdExpenseSalesTax2Amount(iExpenseOption) + mdContingencyAmount
                    ' Same pattern, using mdEstimateTaskExpense4.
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
                        txtSalesTaxAmount4.Value = mdExpenseSalesTaxAmount(iExpenseOption)
                        txtSalesTaxSubtotal4.Value = mdEstimateTotalLabor + mdEstimateTaskExpense4 + mdExpenseSalesTaxAmount(iExpenseOption)
                        txtSalesTax2Amount4.Value = mdExpenseSalesTax2Amount(iExpenseOption)
                        txtGrandTotal4.Value = mdEstimateTotalLabor + mdEstimateTaskExpense4 + mdExpenseSalesTaxAmount(iExpenseOption) + mdExpenseSalesTax2Amount(iExpenseOption)
                        txtContingency4.Value = mdContingencyAmount
                        txtContGrandTotal4.Value = mdEstimateTotalLabor + mdEstimateTaskExpense4 + mdExpenseSalesTaxAmount(iExpenseOption) + mdExpenseSalesTax2Amount(iExpenseOption) + mdContingencyAmount
                    ' Same pattern, using mdEstimateTaskExpense5.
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
                        txtSalesTaxAmount5.Value = mdExpenseSalesTaxAmount(iExpenseOption)
                        txtSalesTaxSubtotal5.Value = mdEstimateTotalLabor + mdEstimateTaskExpense5 + mdExpenseSalesTaxAmount(iExpenseOption)
                        txtSalesTax2Amount5.Value = mdExpenseSalesTax2Amount(iExpenseOption)
                        txtGrandTotal5.Value = mdEstimateTotalLabor + mdEstimateTaskExpense5 + mdExpenseSalesTaxAmount(iExpenseOption) + mdExpenseSalesTax2Amount(iExpenseOption)
                        txtContingency5.Value = mdContingencyAmount
                        txtContGrandTotal5.Value = mdEstimateTotalLabor + mdEstimateTaskExpense5 + mdExpenseSalesTaxAmount(iExpenseOption) + mdExpenseSalesTax2Amount(iExpenseOption) + mdContingencyAmount
                    ' Same pattern, using mdEstimateTaskExpense6; six is the highest column the
                    ' layout has boxes for.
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
                        txtSalesTaxAmount6.Value = mdExpenseSalesTaxAmount(iExpenseOption)
                        txtSalesTaxSubtotal6.Value = mdEstimateTotalLabor + mdEstimateTaskExpense6 + mdExpenseSalesTaxAmount(iExpenseOption)
                        txtSalesTax2Amount6.Value = mdExpenseSalesTax2Amount(iExpenseOption)
                        txtGrandTotal6.Value = mdEstimateTotalLabor + mdEstimateTaskExpense6 + mdExpenseSalesTaxAmount(iExpenseOption) + mdExpenseSalesTax2Amount(iExpenseOption)
                        txtContingency6.Value = mdContingencyAmount
                        ' The shared contingency is added last here as well, so column 6 ends with
                        ' the same total chain as the other columns.
                        txtContGrandTotal6.Value = mdEstimateTotalLabor + mdEstimateTaskExpense6 + mdExpenseSalesTaxAmount(iExpenseOption) + mdExpenseSalesTax2Amount(iExpenseOption) + mdContingencyAmount
                End Select
            Next
            ' Called once, only in the multi-column branch, after every chosen column has been
            ' shown and filled.
            CalcWidths()
        Else
            ' With zero or one expense, all numbered columns are hidden and the unsuffixed boxes
            ' keep whatever visibility, position and values they already have.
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

        ' Row arrangement runs for zero expenses and for several, but is skipped when there is
        ' exactly one.
        If miNumExpenses <> 1 Then
            ' Each status value gives a fixed vertical order of rows through SetTop's slot number;
            ' a status other than 0, 1 or 2 changes no layout, but the contingency check below
            ' still runs.
            Select Case miTaxDisplayStatus
                ' Status 0 shows no tax rows, so both tax amounts, the tax subtotal and the grand
                ' total are hidden.
                Case 0
                    SetVisibility("SalesTaxAmount", False)
                    SetVisibility("SalesTaxSubtotal", False)
                    SetVisibility("SalesTax2Amount", False)
                    SetVisibility("GrandTotal", False)
                    ' With a positive contingency, the remaining rows are packed into slots 1 to
                    ' 3. With zero, no slots are set and the contingency rows are hidden below,
                    ' which leaves only the estimate total.
                    If mdContingencyAmount > 0 Then
                        SetTop("EstimateTotal", 1)
                        SetTop("Contingency", 2)
                        SetTop("ContGrandTotal", 3)
                    End If
                ' Status 1 shows one tax. SetSingleTax receives slot 2, the only gap between
                ' EstimateTotal at 1 and GrandTotal at 3.
                Case 1
                    SetSingleTax(2)
                    SetTop("EstimateTotal", 1)
                    SetTop("GrandTotal", 3)
                    SetTop("Contingency", 4)
                    SetTop("ContGrandTotal", 5)
                ' Status 2 shows both taxes and gives every row its own slot, 1 through 7.
                Case 2
                    ' The tax rows take their captions from msTaxableLabel and msTaxable2Label, so
                    ' these must be set before this method runs.
                    txtSalesDescription.Text = msTaxableLabel
                    ' The subtotal caption is a localized prefix joined to the first tax label.
                    lblSalesTaxSubtotal.Value = localize("|35876|Total with |") & msTaxableLabel
                    txtSales2Description.Text = msTaxable2Label
                    SetTop("EstimateTotal", 1)
                    SetTop("SalesTaxAmount", 2)
                    SetTop("SalesTaxSubtotal", 3)
                    SetTop("SalesTax2Amount", 4)
                    SetTop("GrandTotal", 5)
                    SetTop("Contingency", 6)
                    SetTop("ContGrandTotal", 7)
            End Select
            ' A contingency of exactly zero hides its two rows after slots are set. A negative
            ' amount keeps them visible, and in status 0 it also leaves them in unchanged slots,
            ' because the check at the start of that branch requires a value above zero.
            If mdContingencyAmount = 0 Then
                SetVisibility("Contingency", False)
                SetVisibility("ContGrandTotal", False)
            End If
        End If
    End Sub

End Class
End Namespace
