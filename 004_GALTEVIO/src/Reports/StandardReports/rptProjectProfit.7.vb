' Lays out and fills a project profitability report with optional billed columns. At report start,
' two flags choose the print width and which billed-to-date and billed-difference controls show.
' Then each detail row, group footers 3, 2 and 1, and the report footer recompute profit, budget
' profit, margins and billed difference from that section's own controls. Every handler reassigns
' all six shared fields (labor, expense, billed, profit, est, est_profit) before reading them, so
' no value carries from one section to the next.
Imports GALTEVIO.Framework
Namespace Reports.StandardReports
Partial Public Class rptProjectProfit
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

	Private Sub rptProjectProfit_ReportStart(sender As Object, e As System.EventArgs) Handles Me.ReportStart
		' The cases assume each flag is 0 or 1, so the sum is 0, 1 or 2. Any other sum matches no
		' case and leaves the designed layout untouched.
		Select Case miShowBilledDifference + miShowBilledToDate
			Case 0
				' With neither billed column shown, the lines keep their designed width.
				Me.PrintWidth = 10
				lblBilledToDate.Visible = False
				lblBilledDiff.Visible = False
				dBilledToDate.Visible = False
				dBilledDiff.Visible = False
				g1BilledToDate.Visible = False
				g1BilledDiff.Visible = False
				g2BilledToDate.Visible = False
				g2BilledDiff.Visible = False
				g3BilledToDate.Visible = False
				g3BilledDiff.Visible = False
				gtBilledToDate.Visible = False
				gtBilledDiff.Visible = False
			' Both columns add 1.25 to the page width (10 + 1.25 = 11.25). Each rule line grows by
			' the same 1.25 so it still spans the page.
			Case 2
				Me.PrintWidth = 11.25
				lblBilledToDate.Visible = True
				lblBilledDiff.Visible = True
				' The += adds to the current width, so these lines widen once for each time this
				' handler runs.
				Line1.Width += 1.25
				Line2.Width += 1.25
				Line3.Width += 1.25
				Line4.Width += 1.25
				Line5.Width += 1.25
				dBilledToDate.Visible = True
				dBilledDiff.Visible = True
				g1BilledToDate.Visible = True
				g1BilledDiff.Visible = True
				g2BilledToDate.Visible = True
				g2BilledDiff.Visible = True
				g3BilledToDate.Visible = True
				g3BilledDiff.Visible = True
				gtBilledToDate.Visible = True
				gtBilledDiff.Visible = True
			Case 1
				' Only billed-to-date adds 0.7, giving 10.7.
				If miShowBilledToDate = 1 Then
					Me.PrintWidth = 10.7
					lblBilledToDate.Visible = True
					lblBilledDiff.Visible = False
					Line1.Width += 0.7
					Line2.Width += 0.7
					Line3.Width += 0.7
					Line4.Width += 0.7
					Line5.Width += 0.7
					dBilledToDate.Visible = True
					dBilledDiff.Visible = False
					g1BilledToDate.Visible = True
					g1BilledDiff.Visible = False
					g2BilledToDate.Visible = True
					g2BilledDiff.Visible = False
					g3BilledToDate.Visible = True
					g3BilledDiff.Visible = False
					gtBilledToDate.Visible = True
					gtBilledDiff.Visible = False
				Else
					' Only the difference column adds 0.55, giving 10.55.
					Me.PrintWidth = 10.55
					lblBilledToDate.Visible = False
					lblBilledDiff.Visible = True
					Line1.Width += 0.55
					Line2.Width += 0.55
					Line3.Width += 0.55
					Line4.Width += 0.55
					Line5.Width += 0.55
					dBilledToDate.Visible = False
					dBilledDiff.Visible = True
					g1BilledToDate.Visible = False
					g1BilledDiff.Visible = True
					g2BilledToDate.Visible = False
					g2BilledDiff.Visible = True
					g3BilledToDate.Visible = False
					g3BilledDiff.Visible = True
					gtBilledToDate.Visible = False
					gtBilledDiff.Visible = True
					' Moves each difference control into the billed-to-date slot, so no gap is
					' left where the hidden column would sit.
					lblBilledDiff.Left = lblBilledToDate.Left
					dBilledDiff.Left = dBilledToDate.Left
					g1BilledDiff.Left = g1BilledToDate.Left
					g2BilledDiff.Left = g2BilledToDate.Left
					g3BilledDiff.Left = g3BilledToDate.Left
					gtBilledDiff.Left = gtBilledToDate.Left
				End If
		End Select

	End Sub


	Private Sub Detail_Format(sender As Object, e As System.EventArgs) Handles Detail.Format
		' The prebilled sum must replace the direct expense before that value is read below;
		' otherwise the expense total would miss prebilled costs.
		If miIncludePrebilledCosts = 1 Then
			dDirectExpense.Value = dDirectExpPrebill.Value + dPrebilled.Value
		End If
		labor = dLabor.Value
		expense = dDirectExpense.Value + dExpense.Value
		billed = dBilled.Value
		' For example, billed 1000, direct plus other expense 300 and labor 400 give profit 300
		' and a margin of 300 / 1000 = 0.3.
		profit = billed - expense - labor

		est = dBudget.Value
		' Budget profit uses the same costs against the budget, so budget 1200 gives 1200 - 300 -
		' 400 = 500.
		est_profit = est - expense - labor

		dProfit.Value = profit
		dPerc.Value = m.SafeDiv(profit, billed, 0.0)

		dBProfit.Value = est_profit
		dBPerc.Value = m.SafeDiv(est_profit, est, 0.0)

		' This margin leaves out labor: 1000 - 300 = 700, or 0.7 of billed.
		dVALLELOR1.Value = billed - expense
		dVALLELOR1Perc.Value = m.SafeDiv(billed - expense, billed, 0.0)
		dVALLELOR2.Value = est - expense
		dVALLELOR2Perc.Value = m.SafeDiv(est - expense, est, 0.0)
		' The control's bound value is read before it is overwritten. For example, billed-to-date
		' 1200 (passed through m.OverrideNull with 0 and 2) minus a bound value of 1000 shows 200.
		dBilledDiff.Value = m.OverrideNull(dBilledToDate.Value, 0, 2) - dBilledDiff.Value
	End Sub

	''' <summary>
	''' Same calculation as the detail row, applied to the g3 total controls of the innermost group
	''' footer.
	''' </summary>
	Private Sub GroupFooter3_Format(sender As Object, e As System.EventArgs) Handles GroupFooter3.Format
		If miIncludePrebilledCosts = 1 Then
			g3DirectExpense.Value = g3DirectExpPrebill.Value + g3Prebilled.Value
		End If
		labor = g3Labor.Value
		expense = g3DirectExpense.Value + g3Expense.Value
		billed = g3Billed.Value
		profit = billed - expense - labor

		est = g3Budget.Value
		est_profit = est - expense - labor

		g3Profit.Value = profit
		g3Perc.Value = m.SafeDiv(profit, billed, 0.0)

		g3BProfit.Value = est_profit
		g3BPerc.Value = m.SafeDiv(est_profit, est, 0.0)

		g3VALLELOR1.Value = billed - expense
		g3VALLELOR1Perc.Value = m.SafeDiv(billed - expense, billed, 0.0)
		g3VALLELOR2.Value = est - expense
		g3VALLELOR2Perc.Value = m.SafeDiv(est - expense, est, 0.0)
		g3BilledDiff.Value = m.OverrideNull(g3BilledToDate.Value, 0, 2) - g3BilledDiff.Value

	End Sub

	''' <summary>
	''' Same calculation on the g2 group totals.
	''' </summary>
	Private Sub GroupFooter2_Format(sender As Object, e As System.EventArgs) Handles GroupFooter2.Format
		If miIncludePrebilledCosts = 1 Then
			g2DirectExpense.Value = g2DirectExpPrebill.Value + g2Prebilled.Value
		End If
		labor = g2Labor.Value
		expense = g2DirectExpense.Value + g2Expense.Value
		billed = g2Billed.Value
		profit = billed - expense - labor

		est = g2Budget.Value
		est_profit = est - expense - labor

		g2Profit.Value = profit
		g2Perc.Value = m.SafeDiv(profit, billed, 0.0)

		g2BProfit.Value = est_profit
		g2BPerc.Value = m.SafeDiv(est_profit, est, 0.0)

		g2VALLELOR1.Value = billed - expense
		g2VALLELOR1Perc.Value = m.SafeDiv(billed - expense, billed, 0.0)
		g2VALLELOR2.Value = est - expense
		g2VALLELOR2Perc.Value = m.SafeDiv(est - expense, est, 0.0)
		g2BilledDiff.Value = m.OverrideNull(g2BilledToDate.Value, 0, 2) - g2BilledDiff.Value
	End Sub

	''' <summary>
	''' Same calculation on the g1 group totals.
	''' </summary>
	Private Sub GroupFooter1_Format(sender As Object, e As System.EventArgs) Handles GroupFooter1.Format
		If miIncludePrebilledCosts = 1 Then
			g1DirectExpense.Value = g1DirectExpPrebill.Value + g1Prebilled.Value
		End If
		labor = g1Labor.Value
		expense = g1DirectExpense.Value + g1Expense.Value
		billed = g1Billed.Value
		profit = billed - expense - labor

		est = g1Budget.Value
		est_profit = est - expense - labor

		g1Profit.Value = profit
		g1Perc.Value = m.SafeDiv(profit, billed, 0.0)

		g1BProfit.Value = est_profit
		g1BPerc.Value = m.SafeDiv(est_profit, est, 0.0)

		g1VALLELOR1.Value = billed - expense
		g1VALLELOR1Perc.Value = m.SafeDiv(billed - expense, billed, 0.0)
		g1VALLELOR2.Value = est - expense
		g1VALLELOR2Perc.Value = m.SafeDiv(est - expense, est, 0.0)
		g1BilledDiff.Value = m.OverrideNull(g1BilledToDate.Value, 0, 2) - g1BilledDiff.Value
	End Sub

	''' <summary>
	''' Grand totals use the same steps, but run on BeforePrint, not Format.
	''' </summary>
	Private Sub ReportFooter_BeforePrint(sender As Object, e As System.EventArgs) Handles ReportFooter.BeforePrint
		If miIncludePrebilledCosts = 1 Then
			gtDirectExpense.Value = gtDirectExpPrebill.Value + gtPrebilled.Value
		End If
		labor = gtLabor.Value
		expense = gtDirectExpense.Value + gtExpense.Value
		billed = gtBilled.Value
		profit = billed - expense - labor

		est = gtBudget.Value
		est_profit = est - expense - labor

		gtProfit.Value = profit
		gtPerc.Value = m.SafeDiv(profit, billed, 0.0)

		gtBProfit.Value = est_profit
		gtBPerc.Value = m.SafeDiv(est_profit, est, 0.0)

		gtVALLELOR1.Value = billed - expense
		gtVALLELOR1Perc.Value = m.SafeDiv(billed - expense, billed, 0.0)
		gtVALLELOR2.Value = est - expense
		gtVALLELOR2Perc.Value = m.SafeDiv(est - expense, est, 0.0)
		' As in the other sections, the bound difference is read and then replaced by
		' billed-to-date minus that value.
		gtBilledDiff.Value = m.OverrideNull(gtBilledToDate.Value, 0, 2) - gtBilledDiff.Value


	End Sub

End Class
End Namespace
