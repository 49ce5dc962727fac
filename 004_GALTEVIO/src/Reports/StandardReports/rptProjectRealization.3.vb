' Computes the profit, VALLELOR1, hourly rate and hourly margin figures for each band of the
' project realization report: the detail row, two group footers and the grand total. All four
' handlers run the same sequence against their own controls (d, g2, g1 and gt prefixes). They
' share the class fields labor, expense, billed, profit, serviceRev, hours, cost and rate as
' scratch space, so each handler reloads them from its own band before use. customizationMode and
' RateCalcMethod choose which profit figure and which rate numerator are shown.
Imports System.Math
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.SectionReportModel

Namespace Reports.StandardReports
Partial Public Class rptProjectRealization

	Inherits GALTEVIO.Reports.Framework.ActiveReportBase

	''' <summary>
	''' Runs once per detail row and fills the row's d controls.
	''' </summary>
	Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format
		'stats
		labor = dLabor.Value
		' Expense is the sum of both expense columns. Labor stays separate so VALLELOR1 can leave it
		' out while profit takes it off.
		expense = dExpense.Value + dDirectExpense.Value
		billed = dBilled.Value
		' Example: billed 10000, expense 2000 plus 500 direct, and labor 4000 give a profit of
		' 3500, a percentage of 0.35, VALLELOR1 of 7500 and an VALLELOR1 percentage of 0.75.
		profit = Round(billed - expense - labor, 2)
		est_profit = Round(est - expense - labor, 2)
		'stats
		serviceRev = Round(billed - expense - dMarkup.Value, 2)

		' In customization mode 1 the profit column shows serviceRev, which takes off markup
		' instead of labor. With billed 10000, expense 2500 and markup 300 it shows 7200. The
		' percentage below still divides profit, not serviceRev, by billed.
		If customizationMode = 1 Then
			dProfit.Value = serviceRev
		Else
			dProfit.Value = profit
		End If
		dPerc.Value = SafeDiv(profit, billed, 0.0)

		dVALLELOR1.Value = Round(billed - expense, 2)
		dVALLELOR1Perc.Value = SafeDiv(billed - expense, billed, 0.0)

		' Each detail row takes labor income and realized hourly cost from its data fields, while
		' the footers take them from their own summary controls.
		laborIncomeAccountTotal = OverrideNull(Fields.Item("LaborIncomeAccountTotal").Value, 0, 2)
		'get realized hourly cost value from db
		realizedAvgHourlyCost = OverrideNull(Fields.Item("RealizedAvgHourlyCost").Value, 0, 2)
		'round realized hourly cost value
		realizedAvgHourlyCost = Round(realizedAvgHourlyCost, 2)
		'set hourly cost in report
		dHourlyCost.Value = realizedAvgHourlyCost

		' cost is read back from the control after the rounded value is written, so the margin
		' always subtracts the two-place figure.
		cost = dHourlyCost.Value

		hours = dActualHours.Value
		' Hours are rounded before any rate is divided by them. Math.Round defaults to the to-even
		' midpoint rule, so 0.125 becomes 0.12.
		hours = Round(hours, 2)
		VALLELOR2 = dVALLELOR2.Value

		' The three RateCalcMethod blocks are exclusive and each picks the numerator: VALLELOR2,
		' billed, or labor income. If RateCalcMethod is none of 1 to 3 and customization mode is
		' off, the rate and margin controls are not set here, and the rate field keeps what the
		' previous band left in it.
		If RateCalcMethod = 1 Then
			' Rate is divided by hours already rounded to two places. For example, VALLELOR2 5000 over
			' 40 hours gives 125.00, and with a cost of 80.00 the margin is 45.00.
			rate = Round(SafeDiv(VALLELOR2, hours, 0.0), 2)
			dHourlyRate.Value = Round(SafeDiv(VALLELOR2, hours, 0.0), 2)
			dHourlyMargin.Value = Round(rate - cost, 2)
		End If

		If RateCalcMethod = 2 Then
			' Method 2 divides billed by hours. For example, 10000 over 40 gives 250.00, and with
			' a cost of 80.00 the margin is 170.00.
			rate = Round(SafeDiv(billed, hours, 0.0), 2)
			dHourlyRate.Value = Round(SafeDiv(billed, hours, 0.0), 2)
			dHourlyMargin.Value = Round(rate - cost, 2)
		End If

		If RateCalcMethod = 3 Then
			' Method 3 divides labor income by hours. For example, 6000 over 40 gives 150.00.
			rate = Round(SafeDiv(laborIncomeAccountTotal, hours, 0.0), 2)
			dHourlyRate.Value = Round(SafeDiv(laborIncomeAccountTotal, hours, 0.0), 2)
			dHourlyMargin.Value = Round(rate - cost, 2)
		End If

		' This check runs after the RateCalcMethod blocks, so in mode 1 it overwrites any rate
		' they set with serviceRev per hour. For example, 7200 over 40 gives 180.00, and with a
		' cost of 80.00 the margin is 100.00.
		If customizationMode = 1 Then
			rate = Round(SafeDiv(serviceRev, hours, 0.0), 2)
			dHourlyRate.Value = Round(SafeDiv(serviceRev, hours, 0.0), 2)
			dHourlyMargin.Value = Round(rate - cost, 2)
		End If
	End Sub

	''' <summary>
	''' Repeats the detail calculation on the g2 summary controls and labels the subtotal line with
	''' the group header text.
	''' </summary>
	Private Sub GroupFooter2_Format(sender As Object, e As EventArgs) Handles GroupFooter2.Format

		' With a blank header the label is hidden, though its text is still set to the plain
		' subtotal caption.
		If Len(OverrideBlank(txtHeader2.Value, "")) > 0 Then
			TextBox4.Visible = True
			TextBox4.Text = localize("|0|Subtotals for |") & OverrideBlank(txtHeader2.Value, "")
		Else
			TextBox4.Visible = False
			TextBox4.Text = localize("|0|Subtotals|")
		End If

		'stats
		labor = g2Labor.Value
		expense = g2Expense.Value + g2DirectExpense.Value
		billed = g2Billed.Value
		profit = Round(billed - expense - labor, 2)
		est_profit = Round(est - expense - labor, 2)
		'stats
		serviceRev = Round(billed - expense - g2Markup.Value, 2)

		If customizationMode = 1 Then
			g2Profit.Value = serviceRev
		Else
			g2Profit.Value = profit
		End If
		g2Perc.Value = SafeDiv(profit, billed, 0.0)

		g2VALLELOR1.Value = Round(billed - expense, 2)
		g2VALLELOR1Perc.Value = SafeDiv(billed - expense, billed, 0.0)

		' g2HourlyCost is both the source and the target here: its value is rounded and written
		' back, then cost reads it again.
		laborIncomeAccountTotal = OverrideNull(g2LaborInc.Value, 0, 2)
		'get realized hourly cost value from db
		realizedAvgHourlyCost = OverrideNull(g2HourlyCost.Value, 0, 2)
		'round realized hourly cost value
		realizedAvgHourlyCost = Round(realizedAvgHourlyCost, 2)
		'set hourly cost in report
		g2HourlyCost.Value = realizedAvgHourlyCost

		cost = g2HourlyCost.Value

		hours = g2ActualHours.Value
		hours = Round(hours, 2)
		VALLELOR2 = g2VALLELOR2.Value

		If RateCalcMethod = 1 Then
			rate = Round(SafeDiv(VALLELOR2, hours, 0.0), 2)
			g2HourlyRate.Value = Round(SafeDiv(VALLELOR2, hours, 0.0), 2)
			g2HourlyMargin.Value = Round(rate - cost, 2)
		End If

		If RateCalcMethod = 2 Then
			rate = Round(SafeDiv(billed, hours, 0.0), 2)
			g2HourlyRate.Value = Round(SafeDiv(billed, hours, 0.0), 2)
			g2HourlyMargin.Value = Round(rate - cost, 2)
		End If

		If RateCalcMethod = 3 Then
			rate = Round(SafeDiv(laborIncomeAccountTotal, hours, 0.0), 2)
			g2HourlyRate.Value = Round(SafeDiv(laborIncomeAccountTotal, hours, 0.0), 2)
			g2HourlyMargin.Value = Round(rate - cost, 2)
		End If

		' Same override as in the detail band: mode 1 replaces the method-based rate and margin.
		If customizationMode = 1 Then
			rate = Round(SafeDiv(serviceRev, hours, 0.0), 2)
			g2HourlyRate.Value = Round(SafeDiv(serviceRev, hours, 0.0), 2)
			g2HourlyMargin.Value = Round(rate - cost, 2)
		End If
	End Sub


	''' <summary>
	''' Same steps as GroupFooter2, using the g1 controls and the TextBox3 label.
	''' </summary>
	Private Sub GroupFooter1_Format(sender As Object, e As EventArgs) Handles GroupFooter1.Format
		If Len(OverrideBlank(txtHeader1.Value, "")) > 0 Then
			TextBox3.Visible = True
			TextBox3.Text = localize("|0|Subtotals for |") & OverrideBlank(txtHeader1.Value, "")
		Else
			TextBox3.Visible = False
			TextBox3.Text = localize("|0|Subtotals|")
		End If

		'stats
		labor = g1Labor.Value
		expense = g1Expense.Value + g1DirectExpense.Value
		billed = g1Billed.Value
		' est_profit is computed before profit here. Both only read est, expense, labor and
		' billed, so the order does not change either value.
		est_profit = Round(est - expense - labor, 2)
		profit = Round(billed - expense - labor, 2)
		'stats
		serviceRev = Round(billed - expense - g1Markup.Value, 2)

		If customizationMode = 1 Then
			g1Profit.Value = serviceRev
		Else
			g1Profit.Value = profit
		End If
		g1Perc.Value = SafeDiv(profit, billed, 0.0)

		g1VALLELOR1.Value = Round(billed - expense, 2)
		g1VALLELOR1Perc.Value = SafeDiv(billed - expense, billed, 0.0)

		laborIncomeAccountTotal = OverrideNull(g1LaborInc.Value, 0, 2)
		'get realized hourly cost value from db
		realizedAvgHourlyCost = OverrideNull(g1HourlyCost.Value, 0, 2)
		'round realized hourly cost value
		realizedAvgHourlyCost = Round(realizedAvgHourlyCost, 2)
		'set hourly cost in report
		g1HourlyCost.Value = realizedAvgHourlyCost

		cost = g1HourlyCost.Value

		hours = g1ActualHours.Value
		hours = Round(hours, 2)
		VALLELOR2 = g1VALLELOR2.Value

		If RateCalcMethod = 1 Then
			rate = Round(SafeDiv(VALLELOR2, hours, 0.0), 2)
			g1HourlyRate.Value = Round(SafeDiv(VALLELOR2, hours, 0.0), 2)
			g1HourlyMargin.Value = Round(rate - cost, 2)
		End If

		If RateCalcMethod = 2 Then
			rate = Round(SafeDiv(billed, hours, 0.0), 2)
			g1HourlyRate.Value = Round(SafeDiv(billed, hours, 0.0), 2)
			g1HourlyMargin.Value = Round(rate - cost, 2)
		End If

		If RateCalcMethod = 3 Then
			rate = Round(SafeDiv(laborIncomeAccountTotal, hours, 0.0), 2)
			g1HourlyRate.Value = Round(SafeDiv(laborIncomeAccountTotal, hours, 0.0), 2)
			g1HourlyMargin.Value = Round(rate - cost, 2)
		End If

		If customizationMode = 1 Then
			rate = Round(SafeDiv(serviceRev, hours, 0.0), 2)
			g1HourlyRate.Value = Round(SafeDiv(serviceRev, hours, 0.0), 2)
			g1HourlyMargin.Value = Round(rate - cost, 2)
		End If

	End Sub

	''' <summary>
	''' Computes the grand totals from the gt controls on BeforePrint rather than Format, and has no
	''' subtotal label to set.
	''' </summary>
	Private Sub ReportFooter_BeforePrint(sender As Object, e As EventArgs) Handles ReportFooter.BeforePrint
		'stats
		labor = gtLabor.Value
		expense = gtExpense.Value + gtDirectExpense.Value
		billed = gtBilled.Value
		est_profit = Round(est - expense - labor, 2)
		profit = Round(billed - expense - labor, 2)
		'stats
		serviceRev = Round(billed - expense - gtMarkup.Value, 2)

		If customizationMode = 1 Then
			gtProfit.Value = serviceRev
		Else
			gtProfit.Value = profit
		End If
		' gtPerc divides profit, not serviceRev, by billed in either mode.
		gtPerc.Value = SafeDiv(profit, billed, 0.0)

		gtVALLELOR1.Value = Round(billed - expense, 2)
		gtVALLELOR1Perc.Value = SafeDiv(billed - expense, billed, 0.0)

		' As in the group footers, labor income and hourly cost come from summary controls, and
		' gtHourlyCost is overwritten with its rounded value.
		laborIncomeAccountTotal = OverrideNull(gtLaborInc.Value, 0, 2)
		'get realized hourly cost value from db
		realizedAvgHourlyCost = OverrideNull(gtHourlyCost.Value, 0, 2)
		'round realized hourly cost value
		realizedAvgHourlyCost = Round(realizedAvgHourlyCost, 2)
		'set hourly cost in report
		gtHourlyCost.Value = realizedAvgHourlyCost

		cost = gtHourlyCost.Value

		hours = gtActualHours.Value
		hours = Round(hours, 2)
		VALLELOR2 = gtVALLELOR2.Value

		If RateCalcMethod = 1 Then
			rate = Round(SafeDiv(VALLELOR2, hours, 0.0), 2)
			gtHourlyRate.Value = Round(SafeDiv(VALLELOR2, hours, 0.0), 2)
			gtHourlyMargin.Value = Round(rate - cost, 2)
		End If

		If RateCalcMethod = 2 Then
			rate = Round(SafeDiv(billed, hours, 0.0), 2)
			gtHourlyRate.Value = Round(SafeDiv(billed, hours, 0.0), 2)
			gtHourlyMargin.Value = Round(rate - cost, 2)
		End If

		If RateCalcMethod = 3 Then
			rate = Round(SafeDiv(laborIncomeAccountTotal, hours, 0.0), 2)
			gtHourlyRate.Value = Round(SafeDiv(laborIncomeAccountTotal, hours, 0.0), 2)
			gtHourlyMargin.Value = Round(rate - cost, 2)
		End If

		' Last step of the report footer. Mode 1 again takes precedence over whichever
		' RateCalcMethod block ran above.
		If customizationMode = 1 Then
			rate = Round(SafeDiv(serviceRev, hours, 0.0), 2)
			gtHourlyRate.Value = Round(SafeDiv(serviceRev, hours, 0.0), 2)
			gtHourlyMargin.Value = Round(rate - cost, 2)
		End If
	End Sub
End Class
End Namespace
