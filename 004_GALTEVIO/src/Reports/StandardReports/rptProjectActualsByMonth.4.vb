' Derives the calculated cells of a report's group footer and report footer from total boxes that
' are already filled in. Each footer has three parallel sets of boxes: a plain set, a "_2" set and
' a "_3" set. For the first two sets, the remaining amount is the budget minus the sum of the
' twelve monthly totals. The "_3" set then holds each column of the first two sets added together.
' The group footer does this while it is formatted, and the report footer repeats it on its
' grand-total boxes just before printing.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.Document
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports

Partial Public Class rptProjectActualsByMonth
    Inherits ActiveReportBase

    ''' <summary>
    ''' Runs for each group footer, so each group's remaining and combined figures come only from
    ''' the totals that group's boxes hold when the event fires.
    ''' </summary>
    Private Sub GroupFooter_Format(sender As Object, e As System.EventArgs) Handles GroupFooter.Format
        ' Example: a budget of 1000 with months 1 to 3 at 100 each and the rest at 0 gives a
        ' remaining of 700. Billed totals play no part in the remaining amount.
        Me.txtRemainingTotal.Value = Me.txtBudgetTotal.Value - (Me.txtMonth1Total.Value + Me.txtMonth2Total.Value + Me.txtMonth3Total.Value + Me.txtMonth4Total.Value + Me.txtMonth5Total.Value + Me.txtMonth6Total.Value + Me.txtMonth7Total.Value + Me.txtMonth8Total.Value + Me.txtMonth9Total.Value + Me.txtMonth10Total.Value + Me.txtMonth11Total.Value + Me.txtMonth12Total.Value)
        Me.txtRemainingTotal_2.Value = Me.txtBudgetTotal_2.Value - (Me.txtMonth1Total_2.Value + Me.txtMonth2Total_2.Value + Me.txtMonth3Total_2.Value + Me.txtMonth4Total_2.Value + Me.txtMonth5Total_2.Value + Me.txtMonth6Total_2.Value + Me.txtMonth7Total_2.Value + Me.txtMonth8Total_2.Value + Me.txtMonth9Total_2.Value + Me.txtMonth10Total_2.Value + Me.txtMonth11Total_2.Value + Me.txtMonth12Total_2.Value)
        ' Each combined monthly cell is the column-wise sum of the two sets. For example, 100 in
        ' month 1 of the first set and 50 in the second gives 150.
        Me.txtMonth1Total_3.Value = Me.txtMonth1Total.Value + Me.txtMonth1Total_2.Value
        Me.txtMonth2Total_3.Value = Me.txtMonth2Total.Value + Me.txtMonth2Total_2.Value
        Me.txtMonth3Total_3.Value = Me.txtMonth3Total.Value + Me.txtMonth3Total_2.Value
        Me.txtMonth4Total_3.Value = Me.txtMonth4Total.Value + Me.txtMonth4Total_2.Value
        Me.txtMonth5Total_3.Value = Me.txtMonth5Total.Value + Me.txtMonth5Total_2.Value
        Me.txtMonth6Total_3.Value = Me.txtMonth6Total.Value + Me.txtMonth6Total_2.Value
        Me.txtMonth7Total_3.Value = Me.txtMonth7Total.Value + Me.txtMonth7Total_2.Value
        Me.txtMonth8Total_3.Value = Me.txtMonth8Total.Value + Me.txtMonth8Total_2.Value
        Me.txtMonth9Total_3.Value = Me.txtMonth9Total.Value + Me.txtMonth9Total_2.Value
        Me.txtMonth10Total_3.Value = Me.txtMonth10Total.Value + Me.txtMonth10Total_2.Value
        Me.txtMonth11Total_3.Value = Me.txtMonth11Total.Value + Me.txtMonth11Total_2.Value
        Me.txtMonth12Total_3.Value = Me.txtMonth12Total.Value + Me.txtMonth12Total_2.Value
        Me.txtBudgetTotal_3.Value = Me.txtBudgetTotal.Value + Me.txtBudgetTotal_2.Value
        ' Must follow the two remaining lines at the top, since it adds their results. With
        ' budgets of 1000 and 500 and spends of 300 each, it gives 700 + 200 = 900, which equals
        ' the combined budget of 1500 minus the combined spend of 600.
        Me.txtRemainingTotal_3.Value = Me.txtRemainingTotal.Value + Me.txtRemainingTotal_2.Value
        Me.txtBilledTotal_3.Value = Me.txtBilledTotal.Value + Me.txtBilledTotal_2.Value
    End Sub

    ''' <summary>
    ''' Applies the same three-set arithmetic as the group footer to the grand-total boxes, once for
    ''' the whole report.
    ''' </summary>
    Private Sub ReportFooter_BeforePrint(sender As Object, e As System.EventArgs) Handles ReportFooter.BeforePrint
        Me.txtRemainingGdTotal.Value = Me.txtBudgetGdTotal.Value - (Me.txtMonth1GdTotal.Value + Me.txtMonth2GdTotal.Value + Me.txtMonth3GdTotal.Value + Me.txtMonth4GdTotal.Value + Me.txtMonth5GdTotal.Value + Me.txtMonth6GdTotal.Value + Me.txtMonth7GdTotal.Value + Me.txtMonth8GdTotal.Value + Me.txtMonth9GdTotal.Value + Me.txtMonth10GdTotal.Value + Me.txtMonth11GdTotal.Value + Me.txtMonth12GdTotal.Value)
        Me.txtRemainingGdTotal_2.Value = Me.txtBudgetGdTotal_2.Value - (Me.txtMonth1GdTotal_2.Value + Me.txtMonth2GdTotal_2.Value + Me.txtMonth3GdTotal_2.Value + Me.txtMonth4GdTotal_2.Value + Me.txtMonth5GdTotal_2.Value + Me.txtMonth6GdTotal_2.Value + Me.txtMonth7GdTotal_2.Value + Me.txtMonth8GdTotal_2.Value + Me.txtMonth9GdTotal_2.Value + Me.txtMonth10GdTotal_2.Value + Me.txtMonth11GdTotal_2.Value + Me.txtMonth12GdTotal_2.Value)
        Me.txtMonth1GdTotal_3.Value = Me.txtMonth1GdTotal.Value + Me.txtMonth1GdTotal_2.Value
        Me.txtMonth2GdTotal_3.Value = Me.txtMonth2GdTotal.Value + Me.txtMonth2GdTotal_2.Value
        Me.txtMonth3GdTotal_3.Value = Me.txtMonth3GdTotal.Value + Me.txtMonth3GdTotal_2.Value
        Me.txtMonth4GdTotal_3.Value = Me.txtMonth4GdTotal.Value + Me.txtMonth4GdTotal_2.Value
        Me.txtMonth5GdTotal_3.Value = Me.txtMonth5GdTotal.Value + Me.txtMonth5GdTotal_2.Value
        Me.txtMonth6GdTotal_3.Value = Me.txtMonth6GdTotal.Value + Me.txtMonth6GdTotal_2.Value
        Me.txtMonth7GdTotal_3.Value = Me.txtMonth7GdTotal.Value + Me.txtMonth7GdTotal_2.Value
        Me.txtMonth8GdTotal_3.Value = Me.txtMonth8GdTotal.Value + Me.txtMonth8GdTotal_2.Value
        Me.txtMonth9GdTotal_3.Value = Me.txtMonth9GdTotal.Value + Me.txtMonth9GdTotal_2.Value
        Me.txtMonth10GdTotal_3.Value = Me.txtMonth10GdTotal.Value + Me.txtMonth10GdTotal_2.Value
        Me.txtMonth11GdTotal_3.Value = Me.txtMonth11GdTotal.Value + Me.txtMonth11GdTotal_2.Value
        Me.txtMonth12GdTotal_3.Value = Me.txtMonth12GdTotal.Value + Me.txtMonth12GdTotal_2.Value
        Me.txtBudgetGdTotal_3.Value = Me.txtBudgetGdTotal.Value + Me.txtBudgetGdTotal_2.Value
        ' Reads both grand remaining values computed at the top of this handler, so those two
        ' lines must stay ahead of this one.
        Me.txtRemainingGdTotal_3.Value = Me.txtRemainingGdTotal.Value + Me.txtRemainingGdTotal_2.Value
        Me.txtBilledGdTotal_3.Value = Me.txtBilledGdTotal.Value + Me.txtBilledGdTotal_2.Value


    End Sub

End Class

End Namespace
