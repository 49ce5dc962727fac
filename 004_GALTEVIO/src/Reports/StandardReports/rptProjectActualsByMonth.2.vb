' Sets up this ActiveReports report's page layout, column headings and row visibility once, before
' any data is printed. The ReportStart handler gives the report its localized title, then writes a
' run of twelve abbreviated month headings that begins at miStartingMonth. When miLaborExpense is
' 1 it also shows a second detail row and extra subtotal and grand-total rows, and relabels the
' first total rows as labor totals. Finally it lines up every value column in every row under the
' matching main detail column.
Imports GALTEVIO.Reports.Framework
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document

Namespace Reports.StandardReports
    Partial Public Class rptProjectActualsByMonth
        Inherits GALTEVIO.Reports.Framework.ActiveReportBase

        ''' <summary>
        ''' Runs when the ReportStart event fires, so the label text, visibility and positions set
        ''' here are in place before any section is formatted. It reads the two fields
        ''' miStartingMonth and miLaborExpense, so both must already be set when the report starts.
        ''' </summary>
        Private Sub rptProjectActualsByMonth_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
            ' The title goes through localize using the same delimited id-and-default-text form as
            ' the total labels below.
            setLayout(Me, localize("|36026|Project Actuals By Month|"), 1, "", 1, Nothing, "")
            ' iMonth carries the month number forward from one heading to the next.
            Dim iMonth As Integer

            ' The first heading shows miStartingMonth itself. MonthName accepts only 1 to 13 and
            ' throws ArgumentException outside that range, so the starting month must lie in that
            ' range. With True it returns the abbreviated name for the current culture, so a
            ' starting value of 3 gives "Mar" under English settings.
            iMonth = miStartingMonth
            lblMonth1.Text = MonthName(iMonth, True)
            ' Each later heading shows whatever IncrMonth returns for the month before it, so the
            ' whole run of twelve headings depends on IncrMonth. Every value it returns is also
            ' passed to MonthName and so must lie in 1 to 13.
            iMonth = IncrMonth(iMonth)
            lblMonth2.Text = MonthName(iMonth, True)
            iMonth = IncrMonth(iMonth)
            lblMonth3.Text = MonthName(iMonth, True)
            iMonth = IncrMonth(iMonth)
            lblMonth4.Text = MonthName(iMonth, True)
            iMonth = IncrMonth(iMonth)
            lblMonth5.Text = MonthName(iMonth, True)
            iMonth = IncrMonth(iMonth)
            lblMonth6.Text = MonthName(iMonth, True)
            iMonth = IncrMonth(iMonth)
            lblMonth7.Text = MonthName(iMonth, True)
            iMonth = IncrMonth(iMonth)
            lblMonth8.Text = MonthName(iMonth, True)
            iMonth = IncrMonth(iMonth)
            lblMonth9.Text = MonthName(iMonth, True)
            iMonth = IncrMonth(iMonth)
            lblMonth10.Text = MonthName(iMonth, True)
            iMonth = IncrMonth(iMonth)
            lblMonth11.Text = MonthName(iMonth, True)
            iMonth = IncrMonth(iMonth)
            lblMonth12.Text = MonthName(iMonth, True)

            ' A value of 1 turns on the labor layout. Any other value leaves every visibility and
            ' label setting from the designer as it is, because the Else branch is empty.
            If miLaborExpense = 1 Then
                ' Shows the second detail row. It has a field for each of the twelve months plus
                ' budget, remaining and billed, the same fifteen value columns as the main detail
                ' row.
                txtMonth1_2.Visible = True
                txtMonth2_2.Visible = True
                txtMonth3_2.Visible = True
                txtMonth4_2.Visible = True
                txtMonth5_2.Visible = True
                txtMonth6_2.Visible = True
                txtMonth7_2.Visible = True
                txtMonth8_2.Visible = True
                txtMonth9_2.Visible = True
                txtMonth10_2.Visible = True
                txtMonth11_2.Visible = True
                txtMonth12_2.Visible = True
                txtBudget_2.Visible = True
                txtRemaining_2.Visible = True
                txtBilled_2.Visible = True
                ' Line1 is shown only in the labor layout, together with the second detail row and
                ' the extra total rows.
                Line1.Visible = True
                txtMonth1Total_2.Visible = True
                txtMonth2Total_2.Visible = True
                txtMonth3Total_2.Visible = True
                txtMonth4Total_2.Visible = True
                txtMonth5Total_2.Visible = True
                txtMonth6Total_2.Visible = True
                txtMonth7Total_2.Visible = True
                txtMonth8Total_2.Visible = True
                txtMonth9Total_2.Visible = True
                txtMonth10Total_2.Visible = True
                txtMonth11Total_2.Visible = True
                txtMonth12Total_2.Visible = True
                txtBudgetTotal_2.Visible = True
                txtRemainingTotal_2.Visible = True
                txtBilledTotal_2.Visible = True
                ' lblTotal2 captions the _2 subtotal row. The main subtotal label is renamed to
                ' "Labor Total" only in this branch, so with any other flag value it keeps its
                ' designer text.
                lblTotal2.Visible = True
                lblTotal.Text = localize("|36027|Labor Total|")

                ' The _3 subtotal row has the same fifteen columns and becomes visible together
                ' with the _2 row, so the labor layout has three subtotal rows.
                txtMonth1Total_3.Visible = True
                txtMonth2Total_3.Visible = True
                txtMonth3Total_3.Visible = True
                txtMonth4Total_3.Visible = True
                txtMonth5Total_3.Visible = True
                txtMonth6Total_3.Visible = True
                txtMonth7Total_3.Visible = True
                txtMonth8Total_3.Visible = True
                txtMonth9Total_3.Visible = True
                txtMonth10Total_3.Visible = True
                txtMonth11Total_3.Visible = True
                txtMonth12Total_3.Visible = True
                txtBudgetTotal_3.Visible = True
                txtRemainingTotal_3.Visible = True
                txtBilledTotal_3.Visible = True
                lblTotal3.Visible = True

                ' The grand-total rows follow the same pattern as the subtotals: _2 and _3 rows
                ' appear, and the first row's label is renamed.
                txtMonth1GdTotal_2.Visible = True
                txtMonth2GdTotal_2.Visible = True
                txtMonth3GdTotal_2.Visible = True
                txtMonth4GdTotal_2.Visible = True
                txtMonth5GdTotal_2.Visible = True
                txtMonth6GdTotal_2.Visible = True
                txtMonth7GdTotal_2.Visible = True
                txtMonth8GdTotal_2.Visible = True
                txtMonth9GdTotal_2.Visible = True
                txtMonth10GdTotal_2.Visible = True
                txtMonth11GdTotal_2.Visible = True
                txtMonth12GdTotal_2.Visible = True
                txtBudgetGdTotal_2.Visible = True
                txtRemainingGdTotal_2.Visible = True
                txtBilledGdTotal_2.Visible = True
                lblGdTotal_2.Visible = True
                ' Renamed only under the labor flag, just as lblTotal is above.
                lblGdTotal.Text = localize("|36028|Labor Grand Total|")

                ' The _3 grand-total row is made visible. Its lblGdTotal_3 label keeps its
                ' designer text, because only the first total labels are renamed.
                txtMonth1GdTotal_3.Visible = True
                txtMonth2GdTotal_3.Visible = True
                txtMonth3GdTotal_3.Visible = True
                txtMonth4GdTotal_3.Visible = True
                txtMonth5GdTotal_3.Visible = True
                txtMonth6GdTotal_3.Visible = True
                txtMonth7GdTotal_3.Visible = True
                txtMonth8GdTotal_3.Visible = True
                txtMonth9GdTotal_3.Visible = True
                txtMonth10GdTotal_3.Visible = True
                txtMonth11GdTotal_3.Visible = True
                txtMonth12GdTotal_3.Visible = True
                txtBudgetGdTotal_3.Visible = True
                txtRemainingGdTotal_3.Visible = True
                txtBilledGdTotal_3.Visible = True
                lblGdTotal_3.Visible = True

            Else

            End If
            ' The alignment below runs whatever the flag value is, so fields that stay hidden are
            ' moved too. Each column is placed at the Left of its field in the main detail row, so
            ' moving a txtMonthN, txtBudget, txtRemaining or txtBilled field in the designer moves
            ' the whole column with it. Only Left is copied, so each field keeps its own width.
            txtMonth1_2.Left = txtMonth1.Left
            txtMonth2_2.Left = txtMonth2.Left
            txtMonth3_2.Left = txtMonth3.Left
            txtMonth4_2.Left = txtMonth4.Left
            txtMonth5_2.Left = txtMonth5.Left
            txtMonth6_2.Left = txtMonth6.Left
            txtMonth7_2.Left = txtMonth7.Left
            txtMonth8_2.Left = txtMonth8.Left
            txtMonth9_2.Left = txtMonth9.Left
            txtMonth10_2.Left = txtMonth10.Left
            txtMonth11_2.Left = txtMonth11.Left
            txtMonth12_2.Left = txtMonth12.Left
            txtBudget_2.Left = txtBudget.Left
            txtRemaining_2.Left = txtRemaining.Left
            txtBilled_2.Left = txtBilled.Left

            ' The main subtotal row is aligned here even though the flag check never changes its
            ' visibility.
            txtMonth1Total.Left = txtMonth1.Left
            txtMonth2Total.Left = txtMonth2.Left
            txtMonth3Total.Left = txtMonth3.Left
            txtMonth4Total.Left = txtMonth4.Left
            txtMonth5Total.Left = txtMonth5.Left
            txtMonth6Total.Left = txtMonth6.Left
            txtMonth7Total.Left = txtMonth7.Left
            txtMonth8Total.Left = txtMonth8.Left
            txtMonth9Total.Left = txtMonth9.Left
            txtMonth10Total.Left = txtMonth10.Left
            txtMonth11Total.Left = txtMonth11.Left
            txtMonth12Total.Left = txtMonth12.Left
            txtBudgetTotal.Left = txtBudget.Left
            txtRemainingTotal.Left = txtRemaining.Left
            txtBilledTotal.Left = txtBilled.Left

            ' The _2 and _3 subtotal rows get the same column positions as the main subtotal row.
            txtMonth1Total_2.Left = txtMonth1.Left
            txtMonth2Total_2.Left = txtMonth2.Left
            txtMonth3Total_2.Left = txtMonth3.Left
            txtMonth4Total_2.Left = txtMonth4.Left
            txtMonth5Total_2.Left = txtMonth5.Left
            txtMonth6Total_2.Left = txtMonth6.Left
            txtMonth7Total_2.Left = txtMonth7.Left
            txtMonth8Total_2.Left = txtMonth8.Left
            txtMonth9Total_2.Left = txtMonth9.Left
            txtMonth10Total_2.Left = txtMonth10.Left
            txtMonth11Total_2.Left = txtMonth11.Left
            txtMonth12Total_2.Left = txtMonth12.Left
            txtBudgetTotal_2.Left = txtBudget.Left
            txtRemainingTotal_2.Left = txtRemaining.Left
            txtBilledTotal_2.Left = txtBilled.Left

            ' The third subtotal row aligned to the detail columns.
            txtMonth1Total_3.Left = txtMonth1.Left
            txtMonth2Total_3.Left = txtMonth2.Left
            txtMonth3Total_3.Left = txtMonth3.Left
            txtMonth4Total_3.Left = txtMonth4.Left
            txtMonth5Total_3.Left = txtMonth5.Left
            txtMonth6Total_3.Left = txtMonth6.Left
            txtMonth7Total_3.Left = txtMonth7.Left
            txtMonth8Total_3.Left = txtMonth8.Left
            txtMonth9Total_3.Left = txtMonth9.Left
            txtMonth10Total_3.Left = txtMonth10.Left
            txtMonth11Total_3.Left = txtMonth11.Left
            txtMonth12Total_3.Left = txtMonth12.Left
            txtBudgetTotal_3.Left = txtBudget.Left
            txtRemainingTotal_3.Left = txtRemaining.Left
            txtBilledTotal_3.Left = txtBilled.Left

            ' The main grand-total row is aligned to the detail columns. Like the main subtotal
            ' row, its visibility is not touched by the flag check.
            txtMonth1GdTotal.Left = txtMonth1.Left
            txtMonth2GdTotal.Left = txtMonth2.Left
            txtMonth3GdTotal.Left = txtMonth3.Left
            txtMonth4GdTotal.Left = txtMonth4.Left
            txtMonth5GdTotal.Left = txtMonth5.Left
            txtMonth6GdTotal.Left = txtMonth6.Left
            txtMonth7GdTotal.Left = txtMonth7.Left
            txtMonth8GdTotal.Left = txtMonth8.Left
            txtMonth9GdTotal.Left = txtMonth9.Left
            txtMonth10GdTotal.Left = txtMonth10.Left
            txtMonth11GdTotal.Left = txtMonth11.Left
            txtMonth12GdTotal.Left = txtMonth12.Left
            txtBudgetGdTotal.Left = txtBudget.Left
            txtRemainingGdTotal.Left = txtRemaining.Left
            txtBilledGdTotal.Left = txtBilled.Left

            ' The second grand-total row aligned to the detail columns.
            txtMonth1GdTotal_2.Left = txtMonth1.Left
            txtMonth2GdTotal_2.Left = txtMonth2.Left
            txtMonth3GdTotal_2.Left = txtMonth3.Left
            txtMonth4GdTotal_2.Left = txtMonth4.Left
            txtMonth5GdTotal_2.Left = txtMonth5.Left
            txtMonth6GdTotal_2.Left = txtMonth6.Left
            txtMonth7GdTotal_2.Left = txtMonth7.Left
            txtMonth8GdTotal_2.Left = txtMonth8.Left
            txtMonth9GdTotal_2.Left = txtMonth9.Left
            txtMonth10GdTotal_2.Left = txtMonth10.Left
            txtMonth11GdTotal_2.Left = txtMonth11.Left
            txtMonth12GdTotal_2.Left = txtMonth12.Left
            txtBudgetGdTotal_2.Left = txtBudget.Left
            txtRemainingGdTotal_2.Left = txtRemaining.Left
            txtBilledGdTotal_2.Left = txtBilled.Left

            ' The third grand-total row comes last. With this the second detail row and all six
            ' total rows have been positioned, each fifteen columns wide.
            txtMonth1GdTotal_3.Left = txtMonth1.Left
            txtMonth2GdTotal_3.Left = txtMonth2.Left
            txtMonth3GdTotal_3.Left = txtMonth3.Left
            txtMonth4GdTotal_3.Left = txtMonth4.Left
            txtMonth5GdTotal_3.Left = txtMonth5.Left
            txtMonth6GdTotal_3.Left = txtMonth6.Left
            txtMonth7GdTotal_3.Left = txtMonth7.Left
            txtMonth8GdTotal_3.Left = txtMonth8.Left
            txtMonth9GdTotal_3.Left = txtMonth9.Left
            txtMonth10GdTotal_3.Left = txtMonth10.Left
            txtMonth11GdTotal_3.Left = txtMonth11.Left
            txtMonth12GdTotal_3.Left = txtMonth12.Left
            txtBudgetGdTotal_3.Left = txtBudget.Left
            txtRemainingGdTotal_3.Left = txtRemaining.Left
            ' Billed is the fifteenth and last column in every row, so this is the final position
            ' set before the report starts printing.
            txtBilledGdTotal_3.Left = txtBilled.Left

        End Sub

    End Class

End Namespace
