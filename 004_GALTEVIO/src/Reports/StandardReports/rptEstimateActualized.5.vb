' Places and shows or hides the rows of summary totals in an estimate-versus-actual report, with
' each row picked by a text key such as "GrandTotal" or "Contingency". SetTop moves a row's
' controls to the vertical offset that GetTopForLevel gives for a level number, and SetVisibility
' switches the same controls on or off. Both methods branch on miNumExpenses in the same way. When
' it is exactly 1, a row uses one unnumbered value box; for any other value, a row uses six
' numbered boxes. If miNumExpenses changes between the two calls, they touch different sets of
' controls.
Imports GALTEVIO.Reports.Framework
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.SectionReportModel

Namespace Reports.StandardReports
Partial Public Class rptEstimateActualized
    Inherits ActiveReportBase


    ''' <summary>
    ''' Moves every control of the row named by sCtrl to a single Top value, so the label or
    ''' description and the value boxes line up on one line. A key that matches no Case changes
    ''' nothing, and no error is raised.
    ''' </summary>
    Private Sub SetTop(ByVal sCtrl As String, ByVal iLevel As Integer)

        Dim fTop As Double
        ' All controls in the row share this one offset. For example, SetTop("GrandTotal", 3) with
        ' miNumExpenses = 2 gives lblGrandTotal and txtGrandTotal1 to txtGrandTotal6 the value of
        ' GetTopForLevel(3), and leaves txtGrandTotal where it was.
        fTop = Me.GetTopForLevel(iLevel)
        Select Case sCtrl
            Case "EstimateTotal"
                ' Only a count of exactly 1 takes the single-box layout. Values of 0, 2, 7 or a
                ' negative count all fall to the six-box branch.
                If miNumExpenses = 1 Then
                    Me.lblEstimateTotal.Top = fTop
                    Me.txtEstimateTotal.Top = fTop
                Else
                    Me.lblEstimateTotal.Top = fTop
                    Me.txtEstimateTotal1.Top = fTop
                    Me.txtEstimateTotal2.Top = fTop
                    Me.txtEstimateTotal3.Top = fTop
                    Me.txtEstimateTotal4.Top = fTop
                    Me.txtEstimateTotal5.Top = fTop
                    Me.txtEstimateTotal6.Top = fTop
                End If
            ' The labor row has no single or six-box split, so it moves the same two controls
            ' whatever miNumExpenses holds.
            Case "LaborTotal"
                Me.lblLaborTotal.Top = fTop
                Me.txtLaborTotal.Top = fTop
                ' Left is copied from the estimate-total label and from the unnumbered estimate
                ' box, so this row lines up with that column in both layouts.
                Me.lblLaborTotal.Left = Me.lblEstimateTotal.Left
                Me.txtLaborTotal.Left = Me.txtEstimateTotal.Left
            ' The expenses row follows the labor row: two fixed controls, with the same Left
            ' alignment taken from the estimate-total controls.
            Case "ExpensesTotal"
                Me.lblExpensesTotal.Top = fTop
                Me.txtExpensesTotal.Top = fTop
                Me.lblExpensesTotal.Left = Me.lblEstimateTotal.Left
                Me.txtExpensesTotal.Left = Me.txtEstimateTotal.Left

            ' The sales tax rows use a description text box in place of a label, and it moves with
            ' the amount boxes in both layouts.
            Case "SalesTaxAmount"
                If miNumExpenses = 1 Then
                    Me.txtSalesDescription.Top = fTop
                    Me.txtSalesTaxAmount.Top = fTop
                Else
                    Me.txtSalesDescription.Top = fTop
                    Me.txtSalesTaxAmount1.Top = fTop
                    Me.txtSalesTaxAmount2.Top = fTop
                    Me.txtSalesTaxAmount3.Top = fTop
                    Me.txtSalesTaxAmount4.Top = fTop
                    Me.txtSalesTaxAmount5.Top = fTop
                    Me.txtSalesTaxAmount6.Top = fTop
                End If
            ' The subtotal row uses a label, as the estimate and grand total rows do.
            Case "SalesTaxSubtotal"
                If miNumExpenses = 1 Then
                    Me.lblSalesTaxSubtotal.Top = fTop
                    Me.txtSalesTaxSubtotal.Top = fTop
                Else
                    Me.lblSalesTaxSubtotal.Top = fTop
                    Me.txtSalesTaxSubtotal1.Top = fTop
                    Me.txtSalesTaxSubtotal2.Top = fTop
                    Me.txtSalesTaxSubtotal3.Top = fTop
                    Me.txtSalesTaxSubtotal4.Top = fTop
                    Me.txtSalesTaxSubtotal5.Top = fTop
                    Me.txtSalesTaxSubtotal6.Top = fTop
                End If

            ' The second tax row mirrors the first, with its own description box and its own six
            ' numbered amounts.
            Case "SalesTax2Amount"
                If miNumExpenses = 1 Then
                    Me.txtSales2Description.Top = fTop
                    Me.txtSalesTax2Amount.Top = fTop
                Else
                    Me.txtSales2Description.Top = fTop
                    Me.txtSalesTax2Amount1.Top = fTop
                    Me.txtSalesTax2Amount2.Top = fTop
                    Me.txtSalesTax2Amount3.Top = fTop
                    Me.txtSalesTax2Amount4.Top = fTop
                    Me.txtSalesTax2Amount5.Top = fTop
                    Me.txtSalesTax2Amount6.Top = fTop
                End If
            ' The grand total row sits at whatever level the caller passes. Rows do not push one
            ' another down, so two rows given the same level would overlap.
            Case "GrandTotal"
                If miNumExpenses = 1 Then
                    Me.lblGrandTotal.Top = fTop
                    Me.txtGrandTotal.Top = fTop
                Else
                    Me.lblGrandTotal.Top = fTop
                    Me.txtGrandTotal1.Top = fTop
                    Me.txtGrandTotal2.Top = fTop
                    Me.txtGrandTotal3.Top = fTop
                    Me.txtGrandTotal4.Top = fTop
                    Me.txtGrandTotal5.Top = fTop
                    Me.txtGrandTotal6.Top = fTop
                End If

            ' The contingency row follows the same single or six-box rule as the other totals.
            Case "Contingency"
                If miNumExpenses = 1 Then
                    Me.lblContingency.Top = fTop
                    Me.txtContingency.Top = fTop
                Else
                    Me.lblContingency.Top = fTop
                    Me.txtContingency1.Top = fTop
                    Me.txtContingency2.Top = fTop
                    Me.txtContingency3.Top = fTop
                    Me.txtContingency4.Top = fTop
                    Me.txtContingency5.Top = fTop
                    Me.txtContingency6.Top = fTop
                End If

            ' The combined total with contingency is the last key handled here; any key after it
            ' in a caller would be ignored.
            Case "ContGrandTotal"
                If miNumExpenses = 1 Then
                    Me.lblContGrandTotal.Top = fTop
                    Me.txtContGrandTotal.Top = fTop
                Else
                    Me.lblContGrandTotal.Top = fTop
                    Me.txtContGrandTotal1.Top = fTop
                    Me.txtContGrandTotal2.Top = fTop
                    Me.txtContGrandTotal3.Top = fTop
                    Me.txtContGrandTotal4.Top = fTop
                    Me.txtContGrandTotal5.Top = fTop
                    Me.txtContGrandTotal6.Top = fTop
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Shows or hides the row named by sCtrl, using the same keys and the same miNumExpenses
    ''' branching as SetTop, so one key covers the same controls in both methods. An unmatched key
    ''' leaves every control as it was.
    ''' </summary>
    Private Sub SetVisibility(ByVal sCtrl As String, ByVal bVisible As Boolean)

        Select Case sCtrl
            Case "EstimateTotal"
                ' In the single-box layout the numbered boxes are not touched, so they keep
                ' whatever visibility they already had.
                If miNumExpenses = 1 Then
                    Me.lblEstimateTotal.Visible = bVisible
                    Me.txtEstimateTotal.Visible = bVisible
                Else
                    Me.lblEstimateTotal.Visible = bVisible
                    Me.txtEstimateTotal1.Visible = bVisible
                    Me.txtEstimateTotal2.Visible = bVisible
                    Me.txtEstimateTotal3.Visible = bVisible
                    Me.txtEstimateTotal4.Visible = bVisible
                    Me.txtEstimateTotal5.Visible = bVisible
                    Me.txtEstimateTotal6.Visible = bVisible
                End If
            ' The labor and expenses rows toggle only their label and one text box, whatever the
            ' value of miNumExpenses.
            Case "LaborTotal"
                Me.lblLaborTotal.Visible = bVisible
                Me.txtLaborTotal.Visible = bVisible
            Case "ExpensesTotal"
                Me.lblExpensesTotal.Visible = bVisible
                Me.txtExpensesTotal.Visible = bVisible

            ' The description box is hidden or shown together with the amounts, so a hidden tax
            ' row leaves no text behind.
            Case "SalesTaxAmount"
                If miNumExpenses = 1 Then
                    Me.txtSalesDescription.Visible = bVisible
                    Me.txtSalesTaxAmount.Visible = bVisible
                Else
                    Me.txtSalesDescription.Visible = bVisible
                    Me.txtSalesTaxAmount1.Visible = bVisible
                    Me.txtSalesTaxAmount2.Visible = bVisible
                    Me.txtSalesTaxAmount3.Visible = bVisible
                    Me.txtSalesTaxAmount4.Visible = bVisible
                    Me.txtSalesTaxAmount5.Visible = bVisible
                    Me.txtSalesTaxAmount6.Visible = bVisible
                End If
            Case "SalesTaxSubtotal"
                If miNumExpenses = 1 Then
                    Me.lblSalesTaxSubtotal.Visible = bVisible
                    Me.txtSalesTaxSubtotal.Visible = bVisible
                Else
                    Me.lblSalesTaxSubtotal.Visible = bVisible
                    Me.txtSalesTaxSubtotal1.Visible = bVisible
                    Me.txtSalesTaxSubtotal2.Visible = bVisible
                    Me.txtSalesTaxSubtotal3.Visible = bVisible
                    Me.txtSalesTaxSubtotal4.Visible = bVisible
                    Me.txtSalesTaxSubtotal5.Visible = bVisible
                    Me.txtSalesTaxSubtotal6.Visible = bVisible
                End If

            ' The second tax row is toggled separately from the first, so either tax line can be
            ' hidden on its own.
            Case "SalesTax2Amount"
                If miNumExpenses = 1 Then
                    Me.txtSales2Description.Visible = bVisible
                    Me.txtSalesTax2Amount.Visible = bVisible
                Else
                    Me.txtSales2Description.Visible = bVisible
                    Me.txtSalesTax2Amount1.Visible = bVisible
                    Me.txtSalesTax2Amount2.Visible = bVisible
                    Me.txtSalesTax2Amount3.Visible = bVisible
                    Me.txtSalesTax2Amount4.Visible = bVisible
                    Me.txtSalesTax2Amount5.Visible = bVisible
                    Me.txtSalesTax2Amount6.Visible = bVisible
                End If
            ' Hiding the grand total row does not move other rows up. Their Top values stay as
            ' SetTop last set them.
            Case "GrandTotal"
                If miNumExpenses = 1 Then
                    Me.lblGrandTotal.Visible = bVisible
                    Me.txtGrandTotal.Visible = bVisible
                Else
                    Me.lblGrandTotal.Visible = bVisible
                    Me.txtGrandTotal1.Visible = bVisible
                    Me.txtGrandTotal2.Visible = bVisible
                    Me.txtGrandTotal3.Visible = bVisible
                    Me.txtGrandTotal4.Visible = bVisible
                    Me.txtGrandTotal5.Visible = bVisible
                    Me.txtGrandTotal6.Visible = bVisible
                End If

            ' With miNumExpenses other than 1, the unnumbered txtContingency keeps its current
            ' visibility; only the label and the six numbered boxes change.
            Case "Contingency"
                If miNumExpenses = 1 Then
                    Me.lblContingency.Visible = bVisible
                    Me.txtContingency.Visible = bVisible
                Else
                    Me.lblContingency.Visible = bVisible
                    Me.txtContingency1.Visible = bVisible
                    Me.txtContingency2.Visible = bVisible
                    Me.txtContingency3.Visible = bVisible
                    Me.txtContingency4.Visible = bVisible
                    Me.txtContingency5.Visible = bVisible
                    Me.txtContingency6.Visible = bVisible
                End If

            ' The combined contingency total row is toggled in the same way as the plain grand
            ' total, with one label and either one box or six.
            Case "ContGrandTotal"
                If miNumExpenses = 1 Then
                    Me.lblContGrandTotal.Visible = bVisible
                    Me.txtContGrandTotal.Visible = bVisible
                Else
                    Me.lblContGrandTotal.Visible = bVisible
                    Me.txtContGrandTotal1.Visible = bVisible
                    Me.txtContGrandTotal2.Visible = bVisible
                    Me.txtContGrandTotal3.Visible = bVisible
                    Me.txtContGrandTotal4.Visible = bVisible
                    Me.txtContGrandTotal5.Visible = bVisible
                    Me.txtContGrandTotal6.Visible = bVisible
                End If
        End Select
    End Sub

End Class
End Namespace
