' Builds the per-row figures and text layout for a project actuals report laid out over twelve
' month columns, as a part of a class based on ActiveReportBase. Each time the detail section is
' formatted, a remaining figure is derived from the budget minus the twelve monthly amounts, once
' for each of two parallel column sets, the plain names and the "_2" names. The same handler then
' sets the wrap mode of every figure control from the notToWrap flag. IncrMonth is a small helper
' that steps a month number forward and wraps December back to January.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
Partial Public Class rptProjectActualsByMonth
    Inherits ActiveReportBase

    ''' <summary>
    ''' Returns the month number after iMonth, staying in 1 to 12 for valid input, so a caller
    ''' walking month columns from some start month can cross a year end. It works only on the
    ''' number and keeps no state, so it can be called any number of times in any order.
    ''' </summary>
    Private Function IncrMonth(iMonth As Integer) As Integer

        ' The function's own name is the return variable, so this assignment is the result unless
        ' the check below replaces it.
        IncrMonth = iMonth + 1
        ' Any result above 12 becomes 1, so 12 gives 1 and 5 gives 6. Input of 12 or more always
        ' gives 1 (13 gives 14, then 1), while 0 gives 1 and negative input passes through plus
        ' one (-5 gives -4), because only the upper bound is checked.
        If IncrMonth > 12 Then
            IncrMonth = 1
        End If
    End Function

    ''' <summary>
    ''' Runs on the detail section's Format event, once for each detail record before it is laid
    ''' out. The arithmetic comes first so the remaining boxes hold their computed values whichever
    ''' wrap branch is taken.
    ''' </summary>
    Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format

        ' Remaining is the budget less the sum of all twelve month boxes, read from the values
        ' already bound for this record. For example, a budget of 1000 with 100 in each month
        ' gives 1000 - 1200 = -200, so spending beyond budget shows as a negative remaining rather
        ' than being clamped at zero. The Value properties are added through late binding, so the
        ' result depends on what types the bound values hold.
        txtRemaining.Value = txtBudget.Value - (txtMonth1.Value + txtMonth2.Value + txtMonth3.Value + txtMonth4.Value + txtMonth5.Value + txtMonth6.Value + txtMonth7.Value + txtMonth8.Value + txtMonth9.Value + txtMonth10.Value + txtMonth11.Value + txtMonth12.Value)
        ' The same calculation for the second column set, read only from the "_2" boxes, so the
        ' two sets stay independent. A change to the first formula must be mirrored here, or the
        ' two sets would compute remaining differently.
        txtRemaining_2.Value = txtBudget_2.Value - (txtMonth1_2.Value + txtMonth2_2.Value + txtMonth3_2.Value + txtMonth4_2.Value + txtMonth5_2.Value + txtMonth6_2.Value + txtMonth7_2.Value + txtMonth8_2.Value + txtMonth9_2.Value + txtMonth10_2.Value + txtMonth11_2.Value + txtMonth12_2.Value)

        ' The flag chooses between two full lists of controls, one setting NoWrap and one setting
        ' WordWrap. The mode is applied again on every detail format, so a flag change between
        ' records takes effect from the next record formatted. Both branches must name the same
        ' controls. A control listed in only one branch would keep whatever mode it last had when
        ' the flag points the other way.
        If notToWrap = True Then
            ' NoWrap keeps each value on a single line, so a long project name or amount is cut at
            ' the box edge instead of growing the row height.
            txtProject.WrapMode = WrapMode.NoWrap
            txtBudget.WrapMode = WrapMode.NoWrap
            txtBudget_2.WrapMode = WrapMode.NoWrap
            txtBudgetTotal.WrapMode = WrapMode.NoWrap
            txtBudgetTotal_2.WrapMode = WrapMode.NoWrap
            txtBudgetTotal_3.WrapMode = WrapMode.NoWrap
            txtBudgetGdTotal.WrapMode = WrapMode.NoWrap
            txtBudgetGdTotal_2.WrapMode = WrapMode.NoWrap
            txtBudgetGdTotal_3.WrapMode = WrapMode.NoWrap
            ' Each month column has eight boxes that are switched together: the two detail values,
            ' three Total boxes and three GdTotal boxes. Adding a month column or another total
            ' level means adding its boxes to this list and to the matching place in the WordWrap
            ' branch.
            txtMonth1.WrapMode = WrapMode.NoWrap
            txtMonth1_2.WrapMode = WrapMode.NoWrap
            txtMonth1Total.WrapMode = WrapMode.NoWrap
            txtMonth1Total_2.WrapMode = WrapMode.NoWrap
            txtMonth1Total_3.WrapMode = WrapMode.NoWrap
            txtMonth1GdTotal.WrapMode = WrapMode.NoWrap
            txtMonth1GdTotal_2.WrapMode = WrapMode.NoWrap
            txtMonth1GdTotal_3.WrapMode = WrapMode.NoWrap
            txtMonth2.WrapMode = WrapMode.NoWrap
            txtMonth2_2.WrapMode = WrapMode.NoWrap
            txtMonth2Total.WrapMode = WrapMode.NoWrap
            txtMonth2Total_2.WrapMode = WrapMode.NoWrap
            txtMonth2Total_3.WrapMode = WrapMode.NoWrap
            txtMonth2GdTotal.WrapMode = WrapMode.NoWrap
            txtMonth2GdTotal_2.WrapMode = WrapMode.NoWrap
            txtMonth2GdTotal_3.WrapMode = WrapMode.NoWrap
            txtMonth3.WrapMode = WrapMode.NoWrap
            txtMonth3_2.WrapMode = WrapMode.NoWrap
            txtMonth3Total.WrapMode = WrapMode.NoWrap
            txtMonth3Total_2.WrapMode = WrapMode.NoWrap
            txtMonth3Total_3.WrapMode = WrapMode.NoWrap
            txtMonth3GdTotal.WrapMode = WrapMode.NoWrap
            txtMonth3GdTotal_2.WrapMode = WrapMode.NoWrap
            txtMonth3GdTotal_3.WrapMode = WrapMode.NoWrap
            txtMonth4.WrapMode = WrapMode.NoWrap
            txtMonth4_2.WrapMode = WrapMode.NoWrap
            txtMonth4Total.WrapMode = WrapMode.NoWrap
            txtMonth4Total_2.WrapMode = WrapMode.NoWrap
            txtMonth4Total_3.WrapMode = WrapMode.NoWrap
            txtMonth4GdTotal.WrapMode = WrapMode.NoWrap
            txtMonth4GdTotal_2.WrapMode = WrapMode.NoWrap
            txtMonth4GdTotal_3.WrapMode = WrapMode.NoWrap
            txtMonth5.WrapMode = WrapMode.NoWrap
            txtMonth5_2.WrapMode = WrapMode.NoWrap
            txtMonth5Total.WrapMode = WrapMode.NoWrap
            txtMonth5Total_2.WrapMode = WrapMode.NoWrap
            txtMonth5Total_3.WrapMode = WrapMode.NoWrap
            txtMonth5GdTotal.WrapMode = WrapMode.NoWrap
            txtMonth5GdTotal_2.WrapMode = WrapMode.NoWrap
            txtMonth5GdTotal_3.WrapMode = WrapMode.NoWrap
            txtMonth6.WrapMode = WrapMode.NoWrap
            txtMonth6_2.WrapMode = WrapMode.NoWrap
            txtMonth6Total.WrapMode = WrapMode.NoWrap
            txtMonth6Total_2.WrapMode = WrapMode.NoWrap
            txtMonth6Total_3.WrapMode = WrapMode.NoWrap
            txtMonth6GdTotal.WrapMode = WrapMode.NoWrap
            txtMonth6GdTotal_2.WrapMode = WrapMode.NoWrap
            txtMonth6GdTotal_3.WrapMode = WrapMode.NoWrap
            txtMonth7.WrapMode = WrapMode.NoWrap
            txtMonth7_2.WrapMode = WrapMode.NoWrap
            txtMonth7Total.WrapMode = WrapMode.NoWrap
            txtMonth7Total_2.WrapMode = WrapMode.NoWrap
            txtMonth7Total_3.WrapMode = WrapMode.NoWrap
            txtMonth7GdTotal.WrapMode = WrapMode.NoWrap
            txtMonth7GdTotal_2.WrapMode = WrapMode.NoWrap
            txtMonth7GdTotal_3.WrapMode = WrapMode.NoWrap
            txtMonth8.WrapMode = WrapMode.NoWrap
            txtMonth8_2.WrapMode = WrapMode.NoWrap
            txtMonth8Total.WrapMode = WrapMode.NoWrap
            txtMonth8Total_2.WrapMode = WrapMode.NoWrap
            txtMonth8Total_3.WrapMode = WrapMode.NoWrap
            txtMonth8GdTotal.WrapMode = WrapMode.NoWrap
            txtMonth8GdTotal_2.WrapMode = WrapMode.NoWrap
            txtMonth8GdTotal_3.WrapMode = WrapMode.NoWrap
            txtMonth9.WrapMode = WrapMode.NoWrap
            txtMonth9_2.WrapMode = WrapMode.NoWrap
            txtMonth9Total.WrapMode = WrapMode.NoWrap
            txtMonth9Total_2.WrapMode = WrapMode.NoWrap
            txtMonth9Total_3.WrapMode = WrapMode.NoWrap
            txtMonth9GdTotal.WrapMode = WrapMode.NoWrap
            txtMonth9GdTotal_2.WrapMode = WrapMode.NoWrap
            txtMonth9GdTotal_3.WrapMode = WrapMode.NoWrap
            txtMonth10.WrapMode = WrapMode.NoWrap
            txtMonth10_2.WrapMode = WrapMode.NoWrap
            txtMonth10Total.WrapMode = WrapMode.NoWrap
            txtMonth10Total_2.WrapMode = WrapMode.NoWrap
            txtMonth10Total_3.WrapMode = WrapMode.NoWrap
            txtMonth10GdTotal.WrapMode = WrapMode.NoWrap
            txtMonth10GdTotal_2.WrapMode = WrapMode.NoWrap
            txtMonth10GdTotal_3.WrapMode = WrapMode.NoWrap
            txtMonth11.WrapMode = WrapMode.NoWrap
            txtMonth11_2.WrapMode = WrapMode.NoWrap
            txtMonth11Total.WrapMode = WrapMode.NoWrap
            txtMonth11Total_2.WrapMode = WrapMode.NoWrap
            txtMonth11Total_3.WrapMode = WrapMode.NoWrap
            txtMonth11GdTotal.WrapMode = WrapMode.NoWrap
            txtMonth11GdTotal_2.WrapMode = WrapMode.NoWrap
            txtMonth11GdTotal_3.WrapMode = WrapMode.NoWrap
            txtMonth12.WrapMode = WrapMode.NoWrap
            txtMonth12_2.WrapMode = WrapMode.NoWrap
            txtMonth12Total.WrapMode = WrapMode.NoWrap
            txtMonth12Total_2.WrapMode = WrapMode.NoWrap
            txtMonth12Total_3.WrapMode = WrapMode.NoWrap
            txtMonth12GdTotal.WrapMode = WrapMode.NoWrap
            txtMonth12GdTotal_2.WrapMode = WrapMode.NoWrap
            txtMonth12GdTotal_3.WrapMode = WrapMode.NoWrap
            ' The remaining boxes are included so the computed figure above follows the same wrap
            ' rule as the budget and month figures it is derived from.
            txtRemaining.WrapMode = WrapMode.NoWrap
            txtRemaining_2.WrapMode = WrapMode.NoWrap
            txtRemainingTotal.WrapMode = WrapMode.NoWrap
            txtRemainingTotal_2.WrapMode = WrapMode.NoWrap
            txtRemainingTotal_3.WrapMode = WrapMode.NoWrap
            txtRemainingGdTotal.WrapMode = WrapMode.NoWrap
            txtRemainingGdTotal_2.WrapMode = WrapMode.NoWrap
            txtRemainingGdTotal_3.WrapMode = WrapMode.NoWrap
            ' The billed boxes close the list. They are not part of the remaining formula, so they
            ' only take part in the wrap setting here.
            txtBilled.WrapMode = WrapMode.NoWrap
            txtBilled_2.WrapMode = WrapMode.NoWrap
            txtBilledTotal.WrapMode = WrapMode.NoWrap
            txtBilledTotal_2.WrapMode = WrapMode.NoWrap
            txtBilledTotal_3.WrapMode = WrapMode.NoWrap
            txtBilledGdTotal.WrapMode = WrapMode.NoWrap
            txtBilledGdTotal_2.WrapMode = WrapMode.NoWrap
            txtBilledGdTotal_3.WrapMode = WrapMode.NoWrap
        Else
            ' WordWrap lets text break onto further lines inside the box, so the row can grow
            ' taller to show full values. This list mirrors the NoWrap list control for control
            ' and in the same order, which makes any mismatch easy to spot.
            txtProject.WrapMode = WrapMode.WordWrap
            txtBudget.WrapMode = WrapMode.WordWrap
            txtBudget_2.WrapMode = WrapMode.WordWrap
            txtBudgetTotal.WrapMode = WrapMode.WordWrap
            txtBudgetTotal_2.WrapMode = WrapMode.WordWrap
            txtBudgetTotal_3.WrapMode = WrapMode.WordWrap
            txtBudgetGdTotal.WrapMode = WrapMode.WordWrap
            txtBudgetGdTotal_2.WrapMode = WrapMode.WordWrap
            txtBudgetGdTotal_3.WrapMode = WrapMode.WordWrap
            ' The same eight boxes for month 1 as in the NoWrap branch, set back to wrapping so a
            ' report formatted with the flag off lays out every figure with wrapping.
            txtMonth1.WrapMode = WrapMode.WordWrap
            txtMonth1_2.WrapMode = WrapMode.WordWrap
            txtMonth1Total.WrapMode = WrapMode.WordWrap
            txtMonth1Total_2.WrapMode = WrapMode.WordWrap
            txtMonth1Total_3.WrapMode = WrapMode.WordWrap
            txtMonth1GdTotal.WrapMode = WrapMode.WordWrap
            txtMonth1GdTotal_2.WrapMode = WrapMode.WordWrap
            txtMonth1GdTotal_3.WrapMode = WrapMode.WordWrap
            txtMonth2.WrapMode = WrapMode.WordWrap
            txtMonth2_2.WrapMode = WrapMode.WordWrap
            txtMonth2Total.WrapMode = WrapMode.WordWrap
            txtMonth2Total_2.WrapMode = WrapMode.WordWrap
            txtMonth2Total_3.WrapMode = WrapMode.WordWrap
            txtMonth2GdTotal.WrapMode = WrapMode.WordWrap
            txtMonth2GdTotal_2.WrapMode = WrapMode.WordWrap
            txtMonth2GdTotal_3.WrapMode = WrapMode.WordWrap
            txtMonth3.WrapMode = WrapMode.WordWrap
            txtMonth3_2.WrapMode = WrapMode.WordWrap
            txtMonth3Total.WrapMode = WrapMode.WordWrap
            txtMonth3Total_2.WrapMode = WrapMode.WordWrap
            txtMonth3Total_3.WrapMode = WrapMode.WordWrap
            txtMonth3GdTotal.WrapMode = WrapMode.WordWrap
            txtMonth3GdTotal_2.WrapMode = WrapMode.WordWrap
            txtMonth3GdTotal_3.WrapMode = WrapMode.WordWrap
            txtMonth4.WrapMode = WrapMode.WordWrap
            txtMonth4_2.WrapMode = WrapMode.WordWrap
            txtMonth4Total.WrapMode = WrapMode.WordWrap
            txtMonth4Total_2.WrapMode = WrapMode.WordWrap
            txtMonth4Total_3.WrapMode = WrapMode.WordWrap
            txtMonth4GdTotal.WrapMode = WrapMode.WordWrap
            txtMonth4GdTotal_2.WrapMode = WrapMode.WordWrap
            txtMonth4GdTotal_3.WrapMode = WrapMode.WordWrap
            txtMonth5.WrapMode = WrapMode.WordWrap
            txtMonth5_2.WrapMode = WrapMode.WordWrap
            txtMonth5Total.WrapMode = WrapMode.WordWrap
            txtMonth5Total_2.WrapMode = WrapMode.WordWrap
            txtMonth5Total_3.WrapMode = WrapMode.WordWrap
            txtMonth5GdTotal.WrapMode = WrapMode.WordWrap
            txtMonth5GdTotal_2.WrapMode = WrapMode.WordWrap
            txtMonth5GdTotal_3.WrapMode = WrapMode.WordWrap
            txtMonth6.WrapMode = WrapMode.WordWrap
            txtMonth6_2.WrapMode = WrapMode.WordWrap
            txtMonth6Total.WrapMode = WrapMode.WordWrap
            txtMonth6Total_2.WrapMode = WrapMode.WordWrap
            txtMonth6Total_3.WrapMode = WrapMode.WordWrap
            txtMonth6GdTotal.WrapMode = WrapMode.WordWrap
            txtMonth6GdTotal_2.WrapMode = WrapMode.WordWrap
            txtMonth6GdTotal_3.WrapMode = WrapMode.WordWrap
            txtMonth7.WrapMode = WrapMode.WordWrap
            txtMonth7_2.WrapMode = WrapMode.WordWrap
            txtMonth7Total.WrapMode = WrapMode.WordWrap
            txtMonth7Total_2.WrapMode = WrapMode.WordWrap
            txtMonth7Total_3.WrapMode = WrapMode.WordWrap
            txtMonth7GdTotal.WrapMode = WrapMode.WordWrap
            txtMonth7GdTotal_2.WrapMode = WrapMode.WordWrap
            txtMonth7GdTotal_3.WrapMode = WrapMode.WordWrap
            txtMonth8.WrapMode = WrapMode.WordWrap
            txtMonth8_2.WrapMode = WrapMode.WordWrap
            txtMonth8Total.WrapMode = WrapMode.WordWrap
            txtMonth8Total_2.WrapMode = WrapMode.WordWrap
            txtMonth8Total_3.WrapMode = WrapMode.WordWrap
            txtMonth8GdTotal.WrapMode = WrapMode.WordWrap
            txtMonth8GdTotal_2.WrapMode = WrapMode.WordWrap
            txtMonth8GdTotal_3.WrapMode = WrapMode.WordWrap
            txtMonth9.WrapMode = WrapMode.WordWrap
            txtMonth9_2.WrapMode = WrapMode.WordWrap
            txtMonth9Total.WrapMode = WrapMode.WordWrap
            txtMonth9Total_2.WrapMode = WrapMode.WordWrap
            txtMonth9Total_3.WrapMode = WrapMode.WordWrap
            txtMonth9GdTotal.WrapMode = WrapMode.WordWrap
            txtMonth9GdTotal_2.WrapMode = WrapMode.WordWrap
            txtMonth9GdTotal_3.WrapMode = WrapMode.WordWrap
            txtMonth10.WrapMode = WrapMode.WordWrap
            txtMonth10_2.WrapMode = WrapMode.WordWrap
            txtMonth10Total.WrapMode = WrapMode.WordWrap
            txtMonth10Total_2.WrapMode = WrapMode.WordWrap
            txtMonth10Total_3.WrapMode = WrapMode.WordWrap
            txtMonth10GdTotal.WrapMode = WrapMode.WordWrap
            txtMonth10GdTotal_2.WrapMode = WrapMode.WordWrap
            txtMonth10GdTotal_3.WrapMode = WrapMode.WordWrap
            txtMonth11.WrapMode = WrapMode.WordWrap
            txtMonth11_2.WrapMode = WrapMode.WordWrap
            txtMonth11Total.WrapMode = WrapMode.WordWrap
            txtMonth11Total_2.WrapMode = WrapMode.WordWrap
            txtMonth11Total_3.WrapMode = WrapMode.WordWrap
            txtMonth11GdTotal.WrapMode = WrapMode.WordWrap
            txtMonth11GdTotal_2.WrapMode = WrapMode.WordWrap
            txtMonth11GdTotal_3.WrapMode = WrapMode.WordWrap
            txtMonth12.WrapMode = WrapMode.WordWrap
            txtMonth12_2.WrapMode = WrapMode.WordWrap
            txtMonth12Total.WrapMode = WrapMode.WordWrap
            txtMonth12Total_2.WrapMode = WrapMode.WordWrap
            txtMonth12Total_3.WrapMode = WrapMode.WordWrap
            txtMonth12GdTotal.WrapMode = WrapMode.WordWrap
            txtMonth12GdTotal_2.WrapMode = WrapMode.WordWrap
            txtMonth12GdTotal_3.WrapMode = WrapMode.WordWrap
            ' The remaining boxes are reset as in the other branch, keeping the computed figures
            ' in step with the budget and month columns.
            txtRemaining.WrapMode = WrapMode.WordWrap
            txtRemaining_2.WrapMode = WrapMode.WordWrap
            txtRemainingTotal.WrapMode = WrapMode.WordWrap
            txtRemainingTotal_2.WrapMode = WrapMode.WordWrap
            txtRemainingTotal_3.WrapMode = WrapMode.WordWrap
            txtRemainingGdTotal.WrapMode = WrapMode.WordWrap
            txtRemainingGdTotal_2.WrapMode = WrapMode.WordWrap
            txtRemainingGdTotal_3.WrapMode = WrapMode.WordWrap
            ' The billed boxes finish the mirrored list. Any control added to the NoWrap branch
            ' needs a line here as well, so both flag values cover the same set.
            txtBilled.WrapMode = WrapMode.WordWrap
            txtBilled_2.WrapMode = WrapMode.WordWrap
            txtBilledTotal.WrapMode = WrapMode.WordWrap
            txtBilledTotal_2.WrapMode = WrapMode.WordWrap
            txtBilledTotal_3.WrapMode = WrapMode.WordWrap
            txtBilledGdTotal.WrapMode = WrapMode.WordWrap
            txtBilledGdTotal_2.WrapMode = WrapMode.WordWrap
            txtBilledGdTotal_3.WrapMode = WrapMode.WordWrap
        End If

    End Sub
End Class
End Namespace
