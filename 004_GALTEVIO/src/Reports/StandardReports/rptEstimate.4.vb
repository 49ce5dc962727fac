' Lays out the total rows of the estimate report by moving and showing or hiding the label and
' value controls of each named row. Both methods take a row name such as "GrandTotal" and pick the
' controls from the shared field miNumExpenses: when it is exactly 1 a single value box is used,
' otherwise the row's six numbered boxes are all set together. SetTop gets the vertical position
' from GetTopForLevel, so callers pass a level rather than a coordinate. SetVisibility changes the
' same controls, so a caller can hide one row and move the rows below it up. A name matching no
' Case changes nothing.
Namespace Reports.StandardReports
Partial Public Class rptEstimate
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

#Region " Designer Variables "
#End Region


    ''' <summary>
    ''' Moves every control of the row named by sCtrl to the vertical position of iLevel, for
    ''' example SetTop("GrandTotal", 3) with miNumExpenses = 2 gives lblGrandTotal and
    ''' txtGrandTotal1 through txtGrandTotal6 the Top from GetTopForLevel(3).
    ''' </summary>
    Private Sub SetTop(ByVal sCtrl As String, ByVal iLevel As Integer)
        ' Computed once and given to the label and every value box of the row, so they all print
        ' on one line.
        Dim mdTop As Double = GetTopForLevel(iLevel)

        Select Case sCtrl
            Case "EstimateTotal"
                ' Only a value of exactly 1 picks the single-box layout; any other value,
                ' including 0 or a negative, takes the six-box branch.
                If miNumExpenses = 1 Then
                    Me.lblEstimateTotal.Top = mdTop
                    Me.txtEstimateTotal.Top = mdTop
                Else
                    ' The label is shared by both layouts, but in this branch the unnumbered
                    ' txtEstimateTotal is not moved and keeps its previous Top.
                    Me.lblEstimateTotal.Top = mdTop
                    Me.txtEstimateTotal1.Top = mdTop
                    Me.txtEstimateTotal2.Top = mdTop
                    Me.txtEstimateTotal3.Top = mdTop
                    Me.txtEstimateTotal4.Top = mdTop
                    Me.txtEstimateTotal5.Top = mdTop
                    Me.txtEstimateTotal6.Top = mdTop
                End If

            ' This row has no six-box form and ignores miNumExpenses; its Left is copied from the
            ' single-box EstimateTotal controls, so it lines up with them even when the six-box
            ' layout is in use.
            Case "LaborTotal"
                Me.lblLaborTotal.Top = mdTop
                Me.txtLaborTotal.Top = mdTop
                ' Copies whatever Left the EstimateTotal controls have at the time of the call, so
                ' a later change to their Left is not followed here.
                Me.lblLaborTotal.Left = Me.lblEstimateTotal.Left
                Me.txtLaborTotal.Left = Me.txtEstimateTotal.Left

            ' Same one-box handling and left alignment as the labor row.
            Case "ExpensesTotal"
                Me.lblExpensesTotal.Top = mdTop
                Me.txtExpensesTotal.Top = mdTop
                Me.lblExpensesTotal.Left = Me.lblEstimateTotal.Left
                Me.txtExpensesTotal.Left = Me.txtEstimateTotal.Left

            ' The sales tax rows use a description text box in place of a label, and that box
            ' moves in both layouts.
            Case "SalesTaxAmount"
                If miNumExpenses = 1 Then
                    Me.txtSalesDescription.Top = mdTop
                    Me.txtSalesTaxAmount.Top = mdTop
                Else
                    Me.txtSalesDescription.Top = mdTop
                    Me.txtSalesTaxAmount1.Top = mdTop
                    Me.txtSalesTaxAmount2.Top = mdTop
                    Me.txtSalesTaxAmount3.Top = mdTop
                    Me.txtSalesTaxAmount4.Top = mdTop
                    Me.txtSalesTaxAmount5.Top = mdTop
                    Me.txtSalesTaxAmount6.Top = mdTop
                End If

            Case "SalesTaxSubtotal"
                If miNumExpenses = 1 Then
                    Me.lblSalesTaxSubtotal.Top = mdTop
                    Me.txtSalesTaxSubtotal.Top = mdTop
                Else
                    Me.lblSalesTaxSubtotal.Top = mdTop
                    Me.txtSalesTaxSubtotal1.Top = mdTop
                    Me.txtSalesTaxSubtotal2.Top = mdTop
                    Me.txtSalesTaxSubtotal3.Top = mdTop
                    Me.txtSalesTaxSubtotal4.Top = mdTop
                    Me.txtSalesTaxSubtotal5.Top = mdTop
                    Me.txtSalesTaxSubtotal6.Top = mdTop
                End If

            ' Second tax row, handled like the first with its own description box.
            Case "SalesTax2Amount"
                If miNumExpenses = 1 Then
                    Me.txtSales2Description.Top = mdTop
                    Me.txtSalesTax2Amount.Top = mdTop
                Else
                    Me.txtSales2Description.Top = mdTop
                    Me.txtSalesTax2Amount1.Top = mdTop
                    Me.txtSalesTax2Amount2.Top = mdTop
                    Me.txtSalesTax2Amount3.Top = mdTop
                    Me.txtSalesTax2Amount4.Top = mdTop
                    Me.txtSalesTax2Amount5.Top = mdTop
                    Me.txtSalesTax2Amount6.Top = mdTop
                End If

            Case "GrandTotal"
                If miNumExpenses = 1 Then
                    Me.lblGrandTotal.Top = mdTop
                    Me.txtGrandTotal.Top = mdTop
                Else
                    Me.lblGrandTotal.Top = mdTop
                    Me.txtGrandTotal1.Top = mdTop
                    Me.txtGrandTotal2.Top = mdTop
                    Me.txtGrandTotal3.Top = mdTop
                    Me.txtGrandTotal4.Top = mdTop
                    Me.txtGrandTotal5.Top = mdTop
                    Me.txtGrandTotal6.Top = mdTop
                End If

            ' Contingency and the contingency total below follow the same single or six-box rule
            ' as the grand total.
            Case "Contingency"
                If miNumExpenses = 1 Then
                    Me.lblContingency.Top = mdTop
                    Me.txtContingency.Top = mdTop
                Else
                    Me.lblContingency.Top = mdTop
                    Me.txtContingency1.Top = mdTop
                    Me.txtContingency2.Top = mdTop
                    Me.txtContingency3.Top = mdTop
                    Me.txtContingency4.Top = mdTop
                    Me.txtContingency5.Top = mdTop
                    Me.txtContingency6.Top = mdTop
                End If

            ' Last recognised name; anything else falls through the Select and leaves every
            ' control where it was.
            Case "ContGrandTotal"
                If miNumExpenses = 1 Then
                    Me.lblContGrandTotal.Top = mdTop
                    Me.txtContGrandTotal.Top = mdTop
                Else
                    Me.lblContGrandTotal.Top = mdTop
                    Me.txtContGrandTotal1.Top = mdTop
                    Me.txtContGrandTotal2.Top = mdTop
                    Me.txtContGrandTotal3.Top = mdTop
                    Me.txtContGrandTotal4.Top = mdTop
                    Me.txtContGrandTotal5.Top = mdTop
                    Me.txtContGrandTotal6.Top = mdTop
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Shows or hides the row named by sCtrl, choosing the controls by the same name and
    ''' miNumExpenses rule as SetTop, so a row moved with SetTop is hidden or shown with the same
    ''' set of controls.
    ''' </summary>
    Private Sub SetVisibility(ByVal sCtrl As String, ByVal bVisible As Boolean)
        Select Case sCtrl
            Case "EstimateTotal"
                ' Only the controls of the active layout are changed; the boxes of the other
                ' layout keep whatever visibility they already had.
                If miNumExpenses = 1 Then
                    Me.lblEstimateTotal.Visible = bVisible
                    Me.txtEstimateTotal.Visible = bVisible
                Else
                    ' With six boxes the unnumbered txtEstimateTotal is not touched, so if shown
                    ' it stays visible unless hidden somewhere else.
                    Me.lblEstimateTotal.Visible = bVisible
                    Me.txtEstimateTotal1.Visible = bVisible
                    Me.txtEstimateTotal2.Visible = bVisible
                    Me.txtEstimateTotal3.Visible = bVisible
                    Me.txtEstimateTotal4.Visible = bVisible
                    Me.txtEstimateTotal5.Visible = bVisible
                    Me.txtEstimateTotal6.Visible = bVisible
                End If

            ' Labor and expense rows always have one label and one box, and unlike SetTop nothing
            ' here changes their Left.
            Case "LaborTotal"
                Me.lblLaborTotal.Visible = bVisible
                Me.txtLaborTotal.Visible = bVisible

            Case "ExpensesTotal"
                Me.lblExpensesTotal.Visible = bVisible
                Me.txtExpensesTotal.Visible = bVisible

            ' The description box is hidden or shown together with the amounts, so a hidden tax
            ' row leaves no stray text.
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

            ' A name matching no Case here, for example a misspelt one, changes no visibility and
            ' raises no error.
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
