Namespace Reports.StandardReports
Partial Public Class rptProjectProfit
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    Private Sub InitializeComponentPart4()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptProjectProfit))
        Me.g2Prebilled.Border.LeftColor = System.Drawing.Color.Black
        Me.g2Prebilled.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2Prebilled.Border.RightColor = System.Drawing.Color.Black
        Me.g2Prebilled.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2Prebilled.Border.TopColor = System.Drawing.Color.Black
        Me.g2Prebilled.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2Prebilled.DataField = "AmountPrebilled"
        Me.g2Prebilled.Height = 0.15625!
        Me.g2Prebilled.Left = 1.987499!
        Me.g2Prebilled.Name = "g2Prebilled"
        Me.g2Prebilled.OutputFormat = resources.GetString("g2Prebilled.OutputFormat")
        Me.g2Prebilled.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.g2Prebilled.SummaryGroup = "GroupHeader2"
        Me.g2Prebilled.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g2Prebilled.Text = Nothing
        Me.g2Prebilled.Top = 0.02083335!
        Me.g2Prebilled.Visible = False
        Me.g2Prebilled.Width = 0.72!
        '
        'g2Labor
        '
        Me.g2Labor.Border.BottomColor = System.Drawing.Color.Black
        Me.g2Labor.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2Labor.Border.LeftColor = System.Drawing.Color.Black
        Me.g2Labor.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2Labor.Border.RightColor = System.Drawing.Color.Black
        Me.g2Labor.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2Labor.Border.TopColor = System.Drawing.Color.Black
        Me.g2Labor.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2Labor.DataField = "LaborNet"
        Me.g2Labor.Height = 0.15625!
        Me.g2Labor.Left = 5.232499!
        Me.g2Labor.Name = "g2Labor"
        Me.g2Labor.OutputFormat = resources.GetString("g2Labor.OutputFormat")
        Me.g2Labor.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.g2Labor.SummaryGroup = "GroupHeader2"
        Me.g2Labor.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g2Labor.Text = Nothing
        Me.g2Labor.Top = 0.02083335!
        Me.g2Labor.Width = 0.72!
        '
        'g2Budget
        '
        Me.g2Budget.Border.BottomColor = System.Drawing.Color.Black
        Me.g2Budget.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2Budget.Border.LeftColor = System.Drawing.Color.Black
        Me.g2Budget.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2Budget.Border.RightColor = System.Drawing.Color.Black
        Me.g2Budget.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2Budget.Border.TopColor = System.Drawing.Color.Black
        Me.g2Budget.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2Budget.DataField = "Budget"
        Me.g2Budget.Height = 0.15625!
        Me.g2Budget.Left = 7.0375!
        Me.g2Budget.Name = "g2Budget"
        Me.g2Budget.OutputFormat = resources.GetString("g2Budget.OutputFormat")
        Me.g2Budget.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.g2Budget.SummaryGroup = "GroupHeader2"
        Me.g2Budget.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g2Budget.Text = Nothing
        Me.g2Budget.Top = 0.02083335!
        Me.g2Budget.Width = 0.72!
        '
        'g2Profit
        '
        Me.g2Profit.Border.BottomColor = System.Drawing.Color.Black
        Me.g2Profit.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2Profit.Border.LeftColor = System.Drawing.Color.Black
        Me.g2Profit.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2Profit.Border.RightColor = System.Drawing.Color.Black
        Me.g2Profit.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2Profit.Border.TopColor = System.Drawing.Color.Black
        Me.g2Profit.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2Profit.Height = 0.15625!
        Me.g2Profit.Left = 5.9525!
        Me.g2Profit.Name = "g2Profit"
        Me.g2Profit.OutputFormat = resources.GetString("g2Profit.OutputFormat")
        Me.g2Profit.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.g2Profit.Text = Nothing
        Me.g2Profit.Top = 0.02083335!
        Me.g2Profit.Width = 0.72!
        '
        'g2Billed
        '
        Me.g2Billed.Border.BottomColor = System.Drawing.Color.Black
        Me.g2Billed.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2Billed.Border.LeftColor = System.Drawing.Color.Black
        Me.g2Billed.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2Billed.Border.RightColor = System.Drawing.Color.Black
        Me.g2Billed.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2Billed.Border.TopColor = System.Drawing.Color.Black
        Me.g2Billed.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2Billed.DataField = "AmountActualBilled"
        Me.g2Billed.Height = 0.15625!
        Me.g2Billed.Left = 1.987499!
        Me.g2Billed.Name = "g2Billed"
        Me.g2Billed.OutputFormat = resources.GetString("g2Billed.OutputFormat")
        Me.g2Billed.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.g2Billed.SummaryGroup = "GroupHeader2"
        Me.g2Billed.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g2Billed.Text = Nothing
        Me.g2Billed.Top = 0.02083335!
        Me.g2Billed.Width = 0.72!
        '
        'g2DirectExpense
        '
        Me.g2DirectExpense.Border.BottomColor = System.Drawing.Color.Black
        Me.g2DirectExpense.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2DirectExpense.Border.LeftColor = System.Drawing.Color.Black
        Me.g2DirectExpense.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2DirectExpense.Border.RightColor = System.Drawing.Color.Black
        Me.g2DirectExpense.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2DirectExpense.Border.TopColor = System.Drawing.Color.Black
        Me.g2DirectExpense.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2DirectExpense.DataField = "VINet"
        Me.g2DirectExpense.Height = 0.15625!
        Me.g2DirectExpense.Left = 2.707499!
        Me.g2DirectExpense.Name = "g2DirectExpense"
        Me.g2DirectExpense.OutputFormat = resources.GetString("g2DirectExpense.OutputFormat")
        Me.g2DirectExpense.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.g2DirectExpense.SummaryGroup = "GroupHeader2"
        Me.g2DirectExpense.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g2DirectExpense.Text = Nothing
        Me.g2DirectExpense.Top = 0.02083335!
        Me.g2DirectExpense.Width = 0.72!
        '
        'g2Expense
        '
        Me.g2Expense.Border.BottomColor = System.Drawing.Color.Black
        Me.g2Expense.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2Expense.Border.LeftColor = System.Drawing.Color.Black
        Me.g2Expense.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2Expense.Border.RightColor = System.Drawing.Color.Black
        Me.g2Expense.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2Expense.Border.TopColor = System.Drawing.Color.Black
        Me.g2Expense.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2Expense.DataField = "OtherExpenseNet"
        Me.g2Expense.Height = 0.15625!
        Me.g2Expense.Left = 3.427499!
        Me.g2Expense.Name = "g2Expense"
        Me.g2Expense.OutputFormat = resources.GetString("g2Expense.OutputFormat")
        Me.g2Expense.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.g2Expense.SummaryGroup = "GroupHeader2"
        Me.g2Expense.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g2Expense.Text = Nothing
        Me.g2Expense.Top = 0.02083335!
        Me.g2Expense.Width = 0.72!
        '
        'g2Perc
        '
        Me.g2Perc.Border.BottomColor = System.Drawing.Color.Black
        Me.g2Perc.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2Perc.Border.LeftColor = System.Drawing.Color.Black
        Me.g2Perc.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2Perc.Border.RightColor = System.Drawing.Color.Black
        Me.g2Perc.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2Perc.Border.TopColor = System.Drawing.Color.Black
        Me.g2Perc.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2Perc.Height = 0.15625!
        Me.g2Perc.Left = 6.6725!
        Me.g2Perc.Name = "g2Perc"
        Me.g2Perc.OutputFormat = resources.GetString("g2Perc.OutputFormat")
        Me.g2Perc.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.g2Perc.Text = Nothing
        Me.g2Perc.Top = 0.02083335!
        Me.g2Perc.Width = 0.365!
        '
        'g2BProfit
        '
        Me.g2BProfit.Border.BottomColor = System.Drawing.Color.Black
        Me.g2BProfit.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2BProfit.Border.LeftColor = System.Drawing.Color.Black
        Me.g2BProfit.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2BProfit.Border.RightColor = System.Drawing.Color.Black
        Me.g2BProfit.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2BProfit.Border.TopColor = System.Drawing.Color.Black
        Me.g2BProfit.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2BProfit.Height = 0.15625!
        Me.g2BProfit.Left = 8.8425!
        Me.g2BProfit.Name = "g2BProfit"
        Me.g2BProfit.OutputFormat = resources.GetString("g2BProfit.OutputFormat")
        Me.g2BProfit.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.g2BProfit.Text = Nothing
        Me.g2BProfit.Top = 0.02083335!
        Me.g2BProfit.Width = 0.72!
        '
        'g2BPerc
        '
        Me.g2BPerc.Border.BottomColor = System.Drawing.Color.Black
        Me.g2BPerc.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2BPerc.Border.LeftColor = System.Drawing.Color.Black
        Me.g2BPerc.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2BPerc.Border.RightColor = System.Drawing.Color.Black
        Me.g2BPerc.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2BPerc.Border.TopColor = System.Drawing.Color.Black
        Me.g2BPerc.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2BPerc.Height = 0.15625!
        Me.g2BPerc.Left = 9.5525!
        Me.g2BPerc.Name = "g2BPerc"
        Me.g2BPerc.OutputFormat = resources.GetString("g2BPerc.OutputFormat")
        Me.g2BPerc.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.g2BPerc.Text = Nothing
        Me.g2BPerc.Top = 0.02083335!
        Me.g2BPerc.Width = 0.365!
        '
        'g2VALLELOR1
        '
        Me.g2VALLELOR1.Border.BottomColor = System.Drawing.Color.Black
        Me.g2VALLELOR1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2VALLELOR1.Border.LeftColor = System.Drawing.Color.Black
        Me.g2VALLELOR1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2VALLELOR1.Border.RightColor = System.Drawing.Color.Black
        Me.g2VALLELOR1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2VALLELOR1.Border.TopColor = System.Drawing.Color.Black
        Me.g2VALLELOR1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2VALLELOR1.DataField = "AmountActualBilled"
        Me.g2VALLELOR1.Height = 0.15625!
        Me.g2VALLELOR1.Left = 4.147499!
        Me.g2VALLELOR1.Name = "g2VALLELOR1"
        Me.g2VALLELOR1.OutputFormat = resources.GetString("g2VALLELOR1.OutputFormat")
        Me.g2VALLELOR1.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.g2VALLELOR1.SummaryGroup = "GroupHeader2"
        Me.g2VALLELOR1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g2VALLELOR1.Text = Nothing
        Me.g2VALLELOR1.Top = 0.02083335!
        Me.g2VALLELOR1.Width = 0.72!
        '
        'g2VALLELOR2
        '
        Me.g2VALLELOR2.Border.BottomColor = System.Drawing.Color.Black
        Me.g2VALLELOR2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2VALLELOR2.Border.LeftColor = System.Drawing.Color.Black
        Me.g2VALLELOR2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2VALLELOR2.Border.RightColor = System.Drawing.Color.Black
        Me.g2VALLELOR2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2VALLELOR2.Border.TopColor = System.Drawing.Color.Black
        Me.g2VALLELOR2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2VALLELOR2.DataField = "AmountActualBilled"
        Me.g2VALLELOR2.Height = 0.15625!
        Me.g2VALLELOR2.Left = 7.7575!
        Me.g2VALLELOR2.Name = "g2VALLELOR2"
        Me.g2VALLELOR2.OutputFormat = resources.GetString("g2VALLELOR2.OutputFormat")
        Me.g2VALLELOR2.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.g2VALLELOR2.SummaryGroup = "GroupHeader2"
        Me.g2VALLELOR2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g2VALLELOR2.Text = Nothing
        Me.g2VALLELOR2.Top = 0.02083335!
        Me.g2VALLELOR2.Width = 0.72!
        '
        'g2VALLELOR1Perc
        '
        Me.g2VALLELOR1Perc.Border.BottomColor = System.Drawing.Color.Black
        Me.g2VALLELOR1Perc.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2VALLELOR1Perc.Border.LeftColor = System.Drawing.Color.Black
        Me.g2VALLELOR1Perc.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2VALLELOR1Perc.Border.RightColor = System.Drawing.Color.Black
        Me.g2VALLELOR1Perc.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2VALLELOR1Perc.Border.TopColor = System.Drawing.Color.Black
        Me.g2VALLELOR1Perc.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2VALLELOR1Perc.Height = 0.15625!
        Me.g2VALLELOR1Perc.Left = 4.867499!
        Me.g2VALLELOR1Perc.Name = "g2VALLELOR1Perc"
        Me.g2VALLELOR1Perc.OutputFormat = resources.GetString("g2VALLELOR1Perc.OutputFormat")
        Me.g2VALLELOR1Perc.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.g2VALLELOR1Perc.Text = Nothing
        Me.g2VALLELOR1Perc.Top = 0.02083335!
        Me.g2VALLELOR1Perc.Width = 0.365!
        '
        'g2VALLELOR2Perc
        '
        Me.g2VALLELOR2Perc.Border.BottomColor = System.Drawing.Color.Black
        Me.g2VALLELOR2Perc.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2VALLELOR2Perc.Border.LeftColor = System.Drawing.Color.Black
        Me.g2VALLELOR2Perc.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2VALLELOR2Perc.Border.RightColor = System.Drawing.Color.Black
        Me.g2VALLELOR2Perc.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2VALLELOR2Perc.Border.TopColor = System.Drawing.Color.Black
        Me.g2VALLELOR2Perc.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2VALLELOR2Perc.Height = 0.15625!
        Me.g2VALLELOR2Perc.Left = 8.4775!
        Me.g2VALLELOR2Perc.Name = "g2VALLELOR2Perc"
        Me.g2VALLELOR2Perc.OutputFormat = resources.GetString("g2VALLELOR2Perc.OutputFormat")
        Me.g2VALLELOR2Perc.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.g2VALLELOR2Perc.Text = Nothing
        Me.g2VALLELOR2Perc.Top = 0.02083335!
        Me.g2VALLELOR2Perc.Width = 0.365!
        '
        'Line3
        '
        Me.Line3.Border.BottomColor = System.Drawing.Color.Black
        Me.Line3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line3.Border.LeftColor = System.Drawing.Color.Black
        Me.Line3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line3.Border.RightColor = System.Drawing.Color.Black
        Me.Line3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line3.Border.TopColor = System.Drawing.Color.Black
        Me.Line3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line3.Height = 0.0!
        Me.Line3.Left = 1.979167!
        Me.Line3.LineColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer))
        Me.Line3.LineWeight = 1.0!
        Me.Line3.Name = "Line3"
        Me.Line3.Top = 0.2041667!
        Me.Line3.Width = 7.9375!
        Me.Line3.X1 = 1.979167!
        Me.Line3.X2 = 9.916667!
        Me.Line3.Y1 = 0.2041667!
        Me.Line3.Y2 = 0.2041667!
        '
        'g2BilledToDate
        '
        Me.g2BilledToDate.Border.BottomColor = System.Drawing.Color.Black
        Me.g2BilledToDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2BilledToDate.Border.LeftColor = System.Drawing.Color.Black
        Me.g2BilledToDate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2BilledToDate.Border.RightColor = System.Drawing.Color.Black
        Me.g2BilledToDate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2BilledToDate.Border.TopColor = System.Drawing.Color.Black
        Me.g2BilledToDate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2BilledToDate.DataField = "AmountBilledToDate"
        Me.g2BilledToDate.Height = 0.15625!
        Me.g2BilledToDate.Left = 9.9175!
        Me.g2BilledToDate.Name = "g2BilledToDate"
        Me.g2BilledToDate.OutputFormat = resources.GetString("g2BilledToDate.OutputFormat")
        Me.g2BilledToDate.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.g2BilledToDate.SummaryGroup = "GroupHeader2"
        Me.g2BilledToDate.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g2BilledToDate.Text = Nothing
        Me.g2BilledToDate.Top = 0.02083335!
        Me.g2BilledToDate.Width = 0.7!
        '
        'g2BilledDiff
        '
        Me.g2BilledDiff.Border.BottomColor = System.Drawing.Color.Black
        Me.g2BilledDiff.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2BilledDiff.Border.LeftColor = System.Drawing.Color.Black
        Me.g2BilledDiff.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2BilledDiff.Border.RightColor = System.Drawing.Color.Black
        Me.g2BilledDiff.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2BilledDiff.Border.TopColor = System.Drawing.Color.Black
        Me.g2BilledDiff.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2BilledDiff.DataField = "TotalNet"
        Me.g2BilledDiff.Height = 0.15625!
        Me.g2BilledDiff.Left = 10.6175!
        Me.g2BilledDiff.Name = "g2BilledDiff"
        Me.g2BilledDiff.OutputFormat = resources.GetString("g2BilledDiff.OutputFormat")
        Me.g2BilledDiff.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.g2BilledDiff.SummaryGroup = "GroupHeader2"
        Me.g2BilledDiff.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g2BilledDiff.Text = Nothing
        Me.g2BilledDiff.Top = 0.02083335!
        Me.g2BilledDiff.Width = 0.55!
        '
        'g2DirectExpPrebill
        '
        Me.g2DirectExpPrebill.Border.BottomColor = System.Drawing.Color.Black
        Me.g2DirectExpPrebill.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2DirectExpPrebill.Border.LeftColor = System.Drawing.Color.Black
        Me.g2DirectExpPrebill.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2DirectExpPrebill.Border.RightColor = System.Drawing.Color.Black
        Me.g2DirectExpPrebill.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2DirectExpPrebill.Border.TopColor = System.Drawing.Color.Black
        Me.g2DirectExpPrebill.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g2DirectExpPrebill.DataField = "VINetPrebill"
        Me.g2DirectExpPrebill.Height = 0.125!
        Me.g2DirectExpPrebill.Left = 4.625!
        Me.g2DirectExpPrebill.Name = "g2DirectExpPrebill"
        Me.g2DirectExpPrebill.Style = ""
        Me.g2DirectExpPrebill.SummaryGroup = "GroupHeader2"
        Me.g2DirectExpPrebill.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g2DirectExpPrebill.Text = Nothing
        Me.g2DirectExpPrebill.Top = 0.0625!
        Me.g2DirectExpPrebill.Visible = False
        Me.g2DirectExpPrebill.Width = 0.6875!
        '
        'GroupHeader3
        '
        Me.GroupHeader3.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader3})
        Me.GroupHeader3.Height = 0.1875!
        Me.GroupHeader3.Name = "GroupHeader3"
        '
        'txtHeader3
        '
        Me.txtHeader3.Border.BottomColor = System.Drawing.Color.Black
        Me.txtHeader3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHeader3.Border.LeftColor = System.Drawing.Color.Black
        Me.txtHeader3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHeader3.Border.RightColor = System.Drawing.Color.Black
        Me.txtHeader3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHeader3.Border.TopColor = System.Drawing.Color.Black
        Me.txtHeader3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHeader3.Height = 0.15625!
        Me.txtHeader3.Left = 0.0!
        Me.txtHeader3.Name = "txtHeader3"
        Me.txtHeader3.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 7pt; vertical-al" &
    "ign: middle; "
        Me.txtHeader3.Text = Nothing
        Me.txtHeader3.Top = 0.01041669!
        Me.txtHeader3.Width = 7.4375!
        '
        'GroupFooter3
        '
        Me.GroupFooter3.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.g3Prebilled, Me.g3Labor, Me.g3Budget, Me.g3Profit, Me.g3Billed, Me.g3DirectExpense, Me.g3Expense, Me.g3Perc, Me.g3BProfit, Me.g3BPerc, Me.g3VALLELOR1, Me.g3VALLELOR2, Me.g3VALLELOR1Perc, Me.g3VALLELOR2Perc, Me.Line2, Me.g3BilledToDate, Me.g3BilledDiff, Me.g3DirectExpPrebill})
        Me.GroupFooter3.Height = 0.1763889!
        Me.GroupFooter3.Name = "GroupFooter3"
        '
        'g3Prebilled
        '
        Me.g3Prebilled.Border.BottomColor = System.Drawing.Color.Black
        Me.g3Prebilled.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3Prebilled.Border.LeftColor = System.Drawing.Color.Black
        Me.g3Prebilled.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3Prebilled.Border.RightColor = System.Drawing.Color.Black
        Me.g3Prebilled.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3Prebilled.Border.TopColor = System.Drawing.Color.Black
        Me.g3Prebilled.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3Prebilled.DataField = "AmountPrebilled"
        Me.g3Prebilled.Height = 0.15625!
        Me.g3Prebilled.Left = 1.987499!
        Me.g3Prebilled.Name = "g3Prebilled"
        Me.g3Prebilled.OutputFormat = resources.GetString("g3Prebilled.OutputFormat")
        Me.g3Prebilled.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.g3Prebilled.SummaryGroup = "GroupHeader3"
        Me.g3Prebilled.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g3Prebilled.Text = Nothing
        Me.g3Prebilled.Top = 0.02083335!
        Me.g3Prebilled.Visible = False
        Me.g3Prebilled.Width = 0.72!
        '
        'g3Labor
        '
        Me.g3Labor.Border.BottomColor = System.Drawing.Color.Black
        Me.g3Labor.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3Labor.Border.LeftColor = System.Drawing.Color.Black
        Me.g3Labor.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3Labor.Border.RightColor = System.Drawing.Color.Black
        Me.g3Labor.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3Labor.Border.TopColor = System.Drawing.Color.Black
        Me.g3Labor.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3Labor.DataField = "LaborNet"
        Me.g3Labor.Height = 0.15625!
        Me.g3Labor.Left = 5.232499!
        Me.g3Labor.Name = "g3Labor"
        Me.g3Labor.OutputFormat = resources.GetString("g3Labor.OutputFormat")
        Me.g3Labor.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.g3Labor.SummaryGroup = "GroupHeader3"
        Me.g3Labor.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g3Labor.Text = Nothing
        Me.g3Labor.Top = 0.02083335!
        Me.g3Labor.Width = 0.72!
        '
        'g3Budget
        '
        Me.g3Budget.Border.BottomColor = System.Drawing.Color.Black
        Me.g3Budget.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3Budget.Border.LeftColor = System.Drawing.Color.Black
        Me.g3Budget.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3Budget.Border.RightColor = System.Drawing.Color.Black
        Me.g3Budget.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3Budget.Border.TopColor = System.Drawing.Color.Black
        Me.g3Budget.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3Budget.DataField = "Budget"
        Me.g3Budget.Height = 0.15625!
        Me.g3Budget.Left = 7.0375!
        Me.g3Budget.Name = "g3Budget"
        Me.g3Budget.OutputFormat = resources.GetString("g3Budget.OutputFormat")
        Me.g3Budget.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.g3Budget.SummaryGroup = "GroupHeader3"
        Me.g3Budget.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g3Budget.Text = Nothing
        Me.g3Budget.Top = 0.02083335!
        Me.g3Budget.Width = 0.72!
        '
        'g3Profit
        '
        Me.g3Profit.Border.BottomColor = System.Drawing.Color.Black
        Me.g3Profit.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3Profit.Border.LeftColor = System.Drawing.Color.Black
        Me.g3Profit.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3Profit.Border.RightColor = System.Drawing.Color.Black
        Me.g3Profit.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3Profit.Border.TopColor = System.Drawing.Color.Black
        Me.g3Profit.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3Profit.Height = 0.15625!
        Me.g3Profit.Left = 5.9525!
        Me.g3Profit.Name = "g3Profit"
        Me.g3Profit.OutputFormat = resources.GetString("g3Profit.OutputFormat")
        Me.g3Profit.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.g3Profit.Text = Nothing
        Me.g3Profit.Top = 0.02083335!
        Me.g3Profit.Width = 0.72!
        '
        'g3Billed
        '
        Me.g3Billed.Border.BottomColor = System.Drawing.Color.Black
        Me.g3Billed.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3Billed.Border.LeftColor = System.Drawing.Color.Black
        Me.g3Billed.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3Billed.Border.RightColor = System.Drawing.Color.Black
        Me.g3Billed.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3Billed.Border.TopColor = System.Drawing.Color.Black
        Me.g3Billed.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3Billed.DataField = "AmountActualBilled"
        Me.g3Billed.Height = 0.15625!
        Me.g3Billed.Left = 1.987499!
        Me.g3Billed.Name = "g3Billed"
        Me.g3Billed.OutputFormat = resources.GetString("g3Billed.OutputFormat")
        Me.g3Billed.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.g3Billed.SummaryGroup = "GroupHeader3"
        Me.g3Billed.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g3Billed.Text = Nothing
        Me.g3Billed.Top = 0.02083335!
        Me.g3Billed.Width = 0.72!
        '
        'g3DirectExpense
        '
        Me.g3DirectExpense.Border.BottomColor = System.Drawing.Color.Black
        Me.g3DirectExpense.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3DirectExpense.Border.LeftColor = System.Drawing.Color.Black
        Me.g3DirectExpense.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3DirectExpense.Border.RightColor = System.Drawing.Color.Black
        Me.g3DirectExpense.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3DirectExpense.Border.TopColor = System.Drawing.Color.Black
        Me.g3DirectExpense.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3DirectExpense.DataField = "VINet"
        Me.g3DirectExpense.Height = 0.15625!
        Me.g3DirectExpense.Left = 2.707499!
        Me.g3DirectExpense.Name = "g3DirectExpense"
        Me.g3DirectExpense.OutputFormat = resources.GetString("g3DirectExpense.OutputFormat")
        Me.g3DirectExpense.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.g3DirectExpense.SummaryGroup = "GroupHeader3"
        Me.g3DirectExpense.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g3DirectExpense.Text = Nothing
        Me.g3DirectExpense.Top = 0.02083335!
        Me.g3DirectExpense.Width = 0.72!
        '
        'g3Expense
        '
        Me.g3Expense.Border.BottomColor = System.Drawing.Color.Black
        Me.g3Expense.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3Expense.Border.LeftColor = System.Drawing.Color.Black
        Me.g3Expense.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3Expense.Border.RightColor = System.Drawing.Color.Black
        Me.g3Expense.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3Expense.Border.TopColor = System.Drawing.Color.Black
        Me.g3Expense.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3Expense.DataField = "OtherExpenseNet"
        Me.g3Expense.Height = 0.15625!
        Me.g3Expense.Left = 3.427499!
        Me.g3Expense.Name = "g3Expense"
        Me.g3Expense.OutputFormat = resources.GetString("g3Expense.OutputFormat")
        Me.g3Expense.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.g3Expense.SummaryGroup = "GroupHeader3"
        Me.g3Expense.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g3Expense.Text = Nothing
        Me.g3Expense.Top = 0.02083335!
        Me.g3Expense.Width = 0.72!
        '
        'g3Perc
        '
        Me.g3Perc.Border.BottomColor = System.Drawing.Color.Black
        Me.g3Perc.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3Perc.Border.LeftColor = System.Drawing.Color.Black
        Me.g3Perc.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3Perc.Border.RightColor = System.Drawing.Color.Black
        Me.g3Perc.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3Perc.Border.TopColor = System.Drawing.Color.Black
        Me.g3Perc.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3Perc.Height = 0.15625!
        Me.g3Perc.Left = 6.6725!
        Me.g3Perc.Name = "g3Perc"
        Me.g3Perc.OutputFormat = resources.GetString("g3Perc.OutputFormat")
        Me.g3Perc.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.g3Perc.Text = Nothing
        Me.g3Perc.Top = 0.02083335!
        Me.g3Perc.Width = 0.365!
        '
        'g3BProfit
        '
        Me.g3BProfit.Border.BottomColor = System.Drawing.Color.Black
        Me.g3BProfit.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3BProfit.Border.LeftColor = System.Drawing.Color.Black
        Me.g3BProfit.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3BProfit.Border.RightColor = System.Drawing.Color.Black
        Me.g3BProfit.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3BProfit.Border.TopColor = System.Drawing.Color.Black
        Me.g3BProfit.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3BProfit.Height = 0.15625!
        Me.g3BProfit.Left = 8.8425!
        Me.g3BProfit.Name = "g3BProfit"
        Me.g3BProfit.OutputFormat = resources.GetString("g3BProfit.OutputFormat")
        Me.g3BProfit.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.g3BProfit.Text = Nothing
        Me.g3BProfit.Top = 0.02083335!
        Me.g3BProfit.Width = 0.72!
        '
        'g3BPerc
        '
        Me.g3BPerc.Border.BottomColor = System.Drawing.Color.Black
        Me.g3BPerc.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3BPerc.Border.LeftColor = System.Drawing.Color.Black
        Me.g3BPerc.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3BPerc.Border.RightColor = System.Drawing.Color.Black
        Me.g3BPerc.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3BPerc.Border.TopColor = System.Drawing.Color.Black
        Me.g3BPerc.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3BPerc.Height = 0.15625!
        Me.g3BPerc.Left = 9.5525!
        Me.g3BPerc.Name = "g3BPerc"
        Me.g3BPerc.OutputFormat = resources.GetString("g3BPerc.OutputFormat")
        Me.g3BPerc.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.g3BPerc.Text = Nothing
        Me.g3BPerc.Top = 0.02083335!
        Me.g3BPerc.Width = 0.365!
        '
        'g3VALLELOR1
        '
        Me.g3VALLELOR1.Border.BottomColor = System.Drawing.Color.Black
        Me.g3VALLELOR1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3VALLELOR1.Border.LeftColor = System.Drawing.Color.Black
        Me.g3VALLELOR1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3VALLELOR1.Border.RightColor = System.Drawing.Color.Black
        Me.g3VALLELOR1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3VALLELOR1.Border.TopColor = System.Drawing.Color.Black
        Me.g3VALLELOR1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.g3VALLELOR1.DataField = "AmountActualBilled"
        Me.g3VALLELOR1.Height = 0.15625!
        Me.g3VALLELOR1.Left = 4.147499!
        Me.g3VALLELOR1.Name = "g3VALLELOR1"
        Me.g3VALLELOR1.OutputFormat = resources.GetString("g3VALLELOR1.OutputFormat")
        Me.g3VALLELOR1.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.g3VALLELOR1.SummaryGroup = "GroupHeader3"
        Me.g3VALLELOR1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
    End Sub

End Class
End Namespace
