Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GALTEVIO.Reports.Framework
Namespace Reports.StandardReports
Partial Public Class rptProjectProfit
	Inherits GALTEVIO.Reports.Framework.ActiveReportBase

	'NOTE: The following procedure is required by the ActiveReports Designer
	'It can be modified using the ActiveReports Designer.
	'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptProjectProfit))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.dPrebilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dLabor = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDetail = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dBudget = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dProfit = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dBilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dDirectExpense = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dExpense = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dBProfit = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dBPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dVALLELOR1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dVALLELOR2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dVALLELOR1Perc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dVALLELOR2Perc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.dBilledToDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dBilledDiff = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dDirectExpPrebill = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.gtPrebilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gtLabor = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gtBudget = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gtProfit = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gtBilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gtDirectExpense = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gtExpense = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gtPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gtBProfit = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gtBPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gtVALLELOR1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gtVALLELOR2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gtVALLELOR1Perc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gtVALLELOR2Perc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line5 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.gtBilledToDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gtBilledDiff = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gtDirectExpPrebill = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.txtCompanyName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtConditions = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field14 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field24 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox15 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox16 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblBilledToDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblBilledDiff = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.g1Prebilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g1Labor = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g1Budget = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g1Profit = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g1Billed = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g1DirectExpense = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g1Expense = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g1Perc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g1BProfit = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g1BPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g1VALLELOR1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g1VALLELOR2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g1VALLELOR1Perc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g1VALLELOR2Perc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line4 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.g1BilledToDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g1BilledDiff = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g1DirectExpPrebill = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.g2Prebilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g2Labor = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g2Budget = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g2Profit = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g2Billed = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g2DirectExpense = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g2Expense = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g2Perc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g2BProfit = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g2BPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g2VALLELOR1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g2VALLELOR2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g2VALLELOR1Perc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g2VALLELOR2Perc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line3 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.g2BilledToDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g2BilledDiff = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g2DirectExpPrebill = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader3 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter3 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.g3Prebilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g3Labor = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g3Budget = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g3Profit = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g3Billed = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g3DirectExpense = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g3Expense = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g3Perc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g3BProfit = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g3BPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g3VALLELOR1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g3VALLELOR2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g3VALLELOR1Perc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g3VALLELOR2Perc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line2 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.g3BilledToDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g3BilledDiff = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g3DirectExpPrebill = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.dPrebilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dLabor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dBudget, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dProfit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dBilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dDirectExpense, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dExpense, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dBProfit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dBPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dVALLELOR1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dVALLELOR2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dVALLELOR1Perc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dVALLELOR2Perc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dBilledToDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dBilledDiff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dDirectExpPrebill, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gtPrebilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gtLabor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gtBudget, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gtProfit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gtBilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gtDirectExpense, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gtExpense, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gtPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gtBProfit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gtBPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gtVALLELOR1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gtVALLELOR2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gtVALLELOR1Perc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gtVALLELOR2Perc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gtBilledToDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gtBilledDiff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gtDirectExpPrebill, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field24, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblBilledToDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblBilledDiff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1Prebilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1Labor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1Budget, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1Profit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1Billed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1DirectExpense, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1Expense, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1Perc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1BProfit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1BPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1VALLELOR1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1VALLELOR2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1VALLELOR1Perc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1VALLELOR2Perc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1BilledToDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1BilledDiff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1DirectExpPrebill, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g2Prebilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g2Labor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g2Budget, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g2Profit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g2Billed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g2DirectExpense, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g2Expense, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g2Perc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g2BProfit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g2BPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g2VALLELOR1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g2VALLELOR2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g2VALLELOR1Perc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g2VALLELOR2Perc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g2BilledToDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g2BilledDiff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g2DirectExpPrebill, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g3Prebilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g3Labor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g3Budget, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g3Profit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g3Billed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g3DirectExpense, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g3Expense, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g3Perc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g3BProfit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g3BPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g3VALLELOR1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g3VALLELOR2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g3VALLELOR1Perc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g3VALLELOR2Perc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g3BilledToDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g3BilledDiff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g3DirectExpPrebill, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.ColumnSpacing = 0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.dPrebilled, Me.dLabor, Me.txtDetail, Me.dBudget, Me.dProfit, Me.dBilled, Me.dDirectExpense, Me.dExpense, Me.dPerc, Me.dBProfit, Me.dBPerc, Me.dVALLELOR1, Me.dVALLELOR2, Me.dVALLELOR1Perc, Me.dVALLELOR2Perc, Me.Line1, Me.dBilledToDate, Me.dBilledDiff, Me.dDirectExpPrebill})
        Me.Detail.Height = 0.1979167!
        Me.Detail.Name = "Detail"
        '
        'dPrebilled
        '
        Me.dPrebilled.Border.BottomColor = System.Drawing.Color.Black
        Me.dPrebilled.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dPrebilled.Border.LeftColor = System.Drawing.Color.Black
        Me.dPrebilled.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dPrebilled.Border.RightColor = System.Drawing.Color.Black
        Me.dPrebilled.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dPrebilled.Border.TopColor = System.Drawing.Color.Black
        Me.dPrebilled.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dPrebilled.DataField = "AmountPrebilled"
        Me.dPrebilled.Height = 0.15625!
        Me.dPrebilled.Left = 1.997916!
        Me.dPrebilled.Name = "dPrebilled"
        Me.dPrebilled.OutputFormat = resources.GetString("dPrebilled.OutputFormat")
        Me.dPrebilled.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; vertical-align: middle; "
        Me.dPrebilled.Text = Nothing
        Me.dPrebilled.Top = 0.01041663!
        Me.dPrebilled.Visible = False
        Me.dPrebilled.Width = 0.72!
        '
        'dLabor
        '
        Me.dLabor.Border.BottomColor = System.Drawing.Color.Black
        Me.dLabor.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dLabor.Border.LeftColor = System.Drawing.Color.Black
        Me.dLabor.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dLabor.Border.RightColor = System.Drawing.Color.Black
        Me.dLabor.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dLabor.Border.TopColor = System.Drawing.Color.Black
        Me.dLabor.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dLabor.DataField = "LaborNet"
        Me.dLabor.Height = 0.15625!
        Me.dLabor.Left = 5.232499!
        Me.dLabor.Name = "dLabor"
        Me.dLabor.OutputFormat = resources.GetString("dLabor.OutputFormat")
        Me.dLabor.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; vertical-align: middle; "
        Me.dLabor.Text = Nothing
        Me.dLabor.Top = 0.01041663!
        Me.dLabor.Width = 0.72!
        '
        'txtDetail
        '
        Me.txtDetail.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDetail.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDetail.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDetail.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDetail.Border.RightColor = System.Drawing.Color.Black
        Me.txtDetail.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDetail.Border.TopColor = System.Drawing.Color.Black
        Me.txtDetail.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDetail.DataField = "Project"
        Me.txtDetail.Height = 0.15625!
        Me.txtDetail.Left = 0.01041667!
        Me.txtDetail.Name = "txtDetail"
        Me.txtDetail.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; vertical-align: middle; "
        Me.txtDetail.Text = Nothing
        Me.txtDetail.Top = 0.01041663!
        Me.txtDetail.Width = 1.98!
        '
        'dBudget
        '
        Me.dBudget.Border.BottomColor = System.Drawing.Color.Black
        Me.dBudget.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dBudget.Border.LeftColor = System.Drawing.Color.Black
        Me.dBudget.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dBudget.Border.RightColor = System.Drawing.Color.Black
        Me.dBudget.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dBudget.Border.TopColor = System.Drawing.Color.Black
        Me.dBudget.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dBudget.DataField = "Budget"
        Me.dBudget.Height = 0.15625!
        Me.dBudget.Left = 7.0375!
        Me.dBudget.Name = "dBudget"
        Me.dBudget.OutputFormat = resources.GetString("dBudget.OutputFormat")
        Me.dBudget.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; vertical-align: middle; "
        Me.dBudget.Text = Nothing
        Me.dBudget.Top = 0.01041663!
        Me.dBudget.Width = 0.72!
        '
        'dProfit
        '
        Me.dProfit.Border.BottomColor = System.Drawing.Color.Black
        Me.dProfit.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dProfit.Border.LeftColor = System.Drawing.Color.Black
        Me.dProfit.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dProfit.Border.RightColor = System.Drawing.Color.Black
        Me.dProfit.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dProfit.Border.TopColor = System.Drawing.Color.Black
        Me.dProfit.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dProfit.Height = 0.15625!
        Me.dProfit.Left = 5.9525!
        Me.dProfit.Name = "dProfit"
        Me.dProfit.OutputFormat = resources.GetString("dProfit.OutputFormat")
        Me.dProfit.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; vertical-align: middle; "
        Me.dProfit.Text = Nothing
        Me.dProfit.Top = 0.01041663!
        Me.dProfit.Width = 0.72!
        '
        'dBilled
        '
        Me.dBilled.Border.BottomColor = System.Drawing.Color.Black
        Me.dBilled.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dBilled.Border.LeftColor = System.Drawing.Color.Black
        Me.dBilled.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dBilled.Border.RightColor = System.Drawing.Color.Black
        Me.dBilled.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dBilled.Border.TopColor = System.Drawing.Color.Black
        Me.dBilled.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dBilled.DataField = "AmountActualBilled"
        Me.dBilled.Height = 0.15625!
        Me.dBilled.Left = 1.997916!
        Me.dBilled.Name = "dBilled"
        Me.dBilled.OutputFormat = resources.GetString("dBilled.OutputFormat")
        Me.dBilled.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; vertical-align: middle; "
        Me.dBilled.Text = Nothing
        Me.dBilled.Top = 0.01041663!
        Me.dBilled.Width = 0.72!
        '
        'dDirectExpense
        '
        Me.dDirectExpense.Border.BottomColor = System.Drawing.Color.Black
        Me.dDirectExpense.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dDirectExpense.Border.LeftColor = System.Drawing.Color.Black
        Me.dDirectExpense.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dDirectExpense.Border.RightColor = System.Drawing.Color.Black
        Me.dDirectExpense.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dDirectExpense.Border.TopColor = System.Drawing.Color.Black
        Me.dDirectExpense.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dDirectExpense.DataField = "VINet"
        Me.dDirectExpense.Height = 0.15625!
        Me.dDirectExpense.Left = 2.707499!
        Me.dDirectExpense.Name = "dDirectExpense"
        Me.dDirectExpense.OutputFormat = resources.GetString("dDirectExpense.OutputFormat")
        Me.dDirectExpense.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; vertical-align: middle; "
        Me.dDirectExpense.Text = Nothing
        Me.dDirectExpense.Top = 0.01041663!
        Me.dDirectExpense.Width = 0.72!
        '
        'dExpense
        '
        Me.dExpense.Border.BottomColor = System.Drawing.Color.Black
        Me.dExpense.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dExpense.Border.LeftColor = System.Drawing.Color.Black
        Me.dExpense.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dExpense.Border.RightColor = System.Drawing.Color.Black
        Me.dExpense.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dExpense.Border.TopColor = System.Drawing.Color.Black
        Me.dExpense.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dExpense.DataField = "OtherExpenseNet"
        Me.dExpense.Height = 0.15625!
        Me.dExpense.Left = 3.427499!
        Me.dExpense.Name = "dExpense"
        Me.dExpense.OutputFormat = resources.GetString("dExpense.OutputFormat")
        Me.dExpense.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; vertical-align: middle; "
        Me.dExpense.Text = Nothing
        Me.dExpense.Top = 0.01041663!
        Me.dExpense.Width = 0.72!
        '
        'dPerc
        '
        Me.dPerc.Border.BottomColor = System.Drawing.Color.Black
        Me.dPerc.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dPerc.Border.LeftColor = System.Drawing.Color.Black
        Me.dPerc.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dPerc.Border.RightColor = System.Drawing.Color.Black
        Me.dPerc.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dPerc.Border.TopColor = System.Drawing.Color.Black
        Me.dPerc.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dPerc.Height = 0.15625!
        Me.dPerc.Left = 6.6725!
        Me.dPerc.Name = "dPerc"
        Me.dPerc.OutputFormat = resources.GetString("dPerc.OutputFormat")
        Me.dPerc.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; vertical-align: middle; "
        Me.dPerc.Text = Nothing
        Me.dPerc.Top = 0.01041663!
        Me.dPerc.Width = 0.365!
        '
        'dBProfit
        '
        Me.dBProfit.Border.BottomColor = System.Drawing.Color.Black
        Me.dBProfit.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dBProfit.Border.LeftColor = System.Drawing.Color.Black
        Me.dBProfit.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dBProfit.Border.RightColor = System.Drawing.Color.Black
        Me.dBProfit.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dBProfit.Border.TopColor = System.Drawing.Color.Black
        Me.dBProfit.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dBProfit.Height = 0.15625!
        Me.dBProfit.Left = 8.8425!
        Me.dBProfit.Name = "dBProfit"
        Me.dBProfit.OutputFormat = resources.GetString("dBProfit.OutputFormat")
        Me.dBProfit.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; vertical-align: middle; "
        Me.dBProfit.Text = Nothing
        Me.dBProfit.Top = 0.01041663!
        Me.dBProfit.Width = 0.72!
        '
        'dBPerc
        '
        Me.dBPerc.Border.BottomColor = System.Drawing.Color.Black
        Me.dBPerc.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dBPerc.Border.LeftColor = System.Drawing.Color.Black
        Me.dBPerc.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dBPerc.Border.RightColor = System.Drawing.Color.Black
        Me.dBPerc.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dBPerc.Border.TopColor = System.Drawing.Color.Black
        Me.dBPerc.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dBPerc.Height = 0.15625!
        Me.dBPerc.Left = 9.5525!
        Me.dBPerc.Name = "dBPerc"
        Me.dBPerc.OutputFormat = resources.GetString("dBPerc.OutputFormat")
        Me.dBPerc.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; vertical-align: middle; "
        Me.dBPerc.Text = Nothing
        Me.dBPerc.Top = 0.01041663!
        Me.dBPerc.Width = 0.365!
        '
        'dVALLELOR1
        '
        Me.dVALLELOR1.Border.BottomColor = System.Drawing.Color.Black
        Me.dVALLELOR1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dVALLELOR1.Border.LeftColor = System.Drawing.Color.Black
        Me.dVALLELOR1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dVALLELOR1.Border.RightColor = System.Drawing.Color.Black
        Me.dVALLELOR1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dVALLELOR1.Border.TopColor = System.Drawing.Color.Black
        Me.dVALLELOR1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dVALLELOR1.DataField = "AmountActualBilled"
        Me.dVALLELOR1.Height = 0.15625!
        Me.dVALLELOR1.Left = 4.147499!
        Me.dVALLELOR1.Name = "dVALLELOR1"
        Me.dVALLELOR1.OutputFormat = resources.GetString("dVALLELOR1.OutputFormat")
        Me.dVALLELOR1.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; vertical-align: middle; "
        Me.dVALLELOR1.Text = Nothing
        Me.dVALLELOR1.Top = 0.01041663!
        Me.dVALLELOR1.Width = 0.72!
        '
        'dVALLELOR2
        '
        Me.dVALLELOR2.Border.BottomColor = System.Drawing.Color.Black
        Me.dVALLELOR2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dVALLELOR2.Border.LeftColor = System.Drawing.Color.Black
        Me.dVALLELOR2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dVALLELOR2.Border.RightColor = System.Drawing.Color.Black
        Me.dVALLELOR2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dVALLELOR2.Border.TopColor = System.Drawing.Color.Black
        Me.dVALLELOR2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dVALLELOR2.DataField = "AmountActualBilled"
        Me.dVALLELOR2.Height = 0.15625!
        Me.dVALLELOR2.Left = 7.7575!
        Me.dVALLELOR2.Name = "dVALLELOR2"
        Me.dVALLELOR2.OutputFormat = resources.GetString("dVALLELOR2.OutputFormat")
        Me.dVALLELOR2.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; vertical-align: middle; "
        Me.dVALLELOR2.Text = Nothing
        Me.dVALLELOR2.Top = 0.01041663!
        Me.dVALLELOR2.Width = 0.72!
        '
        'dVALLELOR1Perc
        '
        Me.dVALLELOR1Perc.Border.BottomColor = System.Drawing.Color.Black
        Me.dVALLELOR1Perc.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dVALLELOR1Perc.Border.LeftColor = System.Drawing.Color.Black
        Me.dVALLELOR1Perc.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dVALLELOR1Perc.Border.RightColor = System.Drawing.Color.Black
        Me.dVALLELOR1Perc.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dVALLELOR1Perc.Border.TopColor = System.Drawing.Color.Black
        Me.dVALLELOR1Perc.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dVALLELOR1Perc.Height = 0.15625!
        Me.dVALLELOR1Perc.Left = 4.867499!
        Me.dVALLELOR1Perc.Name = "dVALLELOR1Perc"
        Me.dVALLELOR1Perc.OutputFormat = resources.GetString("dVALLELOR1Perc.OutputFormat")
        Me.dVALLELOR1Perc.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; vertical-align: middle; "
        Me.dVALLELOR1Perc.Text = Nothing
        Me.dVALLELOR1Perc.Top = 0.01041663!
        Me.dVALLELOR1Perc.Width = 0.365!
        '
        'dVALLELOR2Perc
        '
        Me.dVALLELOR2Perc.Border.BottomColor = System.Drawing.Color.Black
        Me.dVALLELOR2Perc.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dVALLELOR2Perc.Border.LeftColor = System.Drawing.Color.Black
        Me.dVALLELOR2Perc.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dVALLELOR2Perc.Border.RightColor = System.Drawing.Color.Black
        Me.dVALLELOR2Perc.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dVALLELOR2Perc.Border.TopColor = System.Drawing.Color.Black
        Me.dVALLELOR2Perc.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dVALLELOR2Perc.Height = 0.15625!
        Me.dVALLELOR2Perc.Left = 8.4775!
        Me.dVALLELOR2Perc.Name = "dVALLELOR2Perc"
        Me.dVALLELOR2Perc.OutputFormat = resources.GetString("dVALLELOR2Perc.OutputFormat")
        Me.dVALLELOR2Perc.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; vertical-align: middle; "
        Me.dVALLELOR2Perc.Text = Nothing
        Me.dVALLELOR2Perc.Top = 0.01041663!
        Me.dVALLELOR2Perc.Width = 0.365!
        '
        'Line1
        '
        Me.Line1.Border.BottomColor = System.Drawing.Color.Black
        Me.Line1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line1.Border.LeftColor = System.Drawing.Color.Black
        Me.Line1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line1.Border.RightColor = System.Drawing.Color.Black
        Me.Line1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line1.Border.TopColor = System.Drawing.Color.Black
        Me.Line1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Line1.Height = 0.0!
        Me.Line1.Left = 0.0!
        Me.Line1.LineColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer))
        Me.Line1.LineWeight = 1.0!
        Me.Line1.Name = "Line1"
        Me.Line1.Top = 0.1875!
        Me.Line1.Width = 9.916667!
        Me.Line1.X1 = 0.0!
        Me.Line1.X2 = 9.916667!
        Me.Line1.Y1 = 0.1875!
        Me.Line1.Y2 = 0.1875!
        '
        'dBilledToDate
        '
        Me.dBilledToDate.Border.BottomColor = System.Drawing.Color.Black
        Me.dBilledToDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dBilledToDate.Border.LeftColor = System.Drawing.Color.Black
        Me.dBilledToDate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dBilledToDate.Border.RightColor = System.Drawing.Color.Black
        Me.dBilledToDate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dBilledToDate.Border.TopColor = System.Drawing.Color.Black
        Me.dBilledToDate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dBilledToDate.DataField = "AmountBilledToDate"
        Me.dBilledToDate.Height = 0.15625!
        Me.dBilledToDate.Left = 9.9175!
        Me.dBilledToDate.Name = "dBilledToDate"
        Me.dBilledToDate.OutputFormat = resources.GetString("dBilledToDate.OutputFormat")
        Me.dBilledToDate.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; vertical-align: middle; "
        Me.dBilledToDate.Text = Nothing
        Me.dBilledToDate.Top = 0.01041663!
        Me.dBilledToDate.Width = 0.7!
        '
        'dBilledDiff
        '
        Me.dBilledDiff.Border.BottomColor = System.Drawing.Color.Black
        Me.dBilledDiff.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dBilledDiff.Border.LeftColor = System.Drawing.Color.Black
        Me.dBilledDiff.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dBilledDiff.Border.RightColor = System.Drawing.Color.Black
        Me.dBilledDiff.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dBilledDiff.Border.TopColor = System.Drawing.Color.Black
        Me.dBilledDiff.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dBilledDiff.DataField = "TotalNet"
        Me.dBilledDiff.Height = 0.15625!
        Me.dBilledDiff.Left = 10.6175!
        Me.dBilledDiff.Name = "dBilledDiff"
        Me.dBilledDiff.OutputFormat = resources.GetString("dBilledDiff.OutputFormat")
        Me.dBilledDiff.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; vertical-align: middle; "
        Me.dBilledDiff.Text = Nothing
        Me.dBilledDiff.Top = 0.01041663!
        Me.dBilledDiff.Width = 0.55!
        '
        'dDirectExpPrebill
        '
        Me.dDirectExpPrebill.Border.BottomColor = System.Drawing.Color.Black
        Me.dDirectExpPrebill.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dDirectExpPrebill.Border.LeftColor = System.Drawing.Color.Black
        Me.dDirectExpPrebill.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dDirectExpPrebill.Border.RightColor = System.Drawing.Color.Black
        Me.dDirectExpPrebill.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dDirectExpPrebill.Border.TopColor = System.Drawing.Color.Black
        Me.dDirectExpPrebill.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.dDirectExpPrebill.DataField = "VINetPrebill"
        Me.dDirectExpPrebill.Height = 0.125!
        Me.dDirectExpPrebill.Left = 5.3125!
        Me.dDirectExpPrebill.Name = "dDirectExpPrebill"
        Me.dDirectExpPrebill.Style = ""
        Me.dDirectExpPrebill.Text = Nothing
        Me.dDirectExpPrebill.Top = 0.0625!
        Me.dDirectExpPrebill.Visible = False
        Me.dDirectExpPrebill.Width = 0.625!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.gtPrebilled, Me.gtLabor, Me.gtBudget, Me.gtProfit, Me.gtBilled, Me.gtDirectExpense, Me.gtExpense, Me.gtPerc, Me.gtBProfit, Me.gtBPerc, Me.gtVALLELOR1, Me.gtVALLELOR2, Me.gtVALLELOR1Perc, Me.gtVALLELOR2Perc, Me.Line5, Me.gtBilledToDate, Me.gtBilledDiff, Me.gtDirectExpPrebill})
        Me.ReportFooter.Height = 0.1979167!
        Me.ReportFooter.KeepTogether = True
        Me.ReportFooter.Name = "ReportFooter"
        '
        'gtPrebilled
        '
        Me.gtPrebilled.Border.BottomColor = System.Drawing.Color.Black
        Me.gtPrebilled.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.gtPrebilled.Border.LeftColor = System.Drawing.Color.Black
        Me.gtPrebilled.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.gtPrebilled.Border.RightColor = System.Drawing.Color.Black
        Me.gtPrebilled.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.gtPrebilled.Border.TopColor = System.Drawing.Color.Black
        Me.gtPrebilled.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.gtPrebilled.DataField = "AmountPrebilled"
        Me.gtPrebilled.Height = 0.15625!
        Me.gtPrebilled.Left = 1.987499!
        Me.gtPrebilled.Name = "gtPrebilled"
        Me.gtPrebilled.OutputFormat = resources.GetString("gtPrebilled.OutputFormat")
        Me.gtPrebilled.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.gtPrebilled.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.gtPrebilled.Text = Nothing
        '
        'InitializeComponentPart2
        '
        Me.InitializeComponentPart2()
        '
        'InitializeComponentPart3
        '
        Me.InitializeComponentPart3()
        '
        'InitializeComponentPart4
        '
        Me.InitializeComponentPart4()
        '
        'InitializeComponentPart5
        '
        Me.InitializeComponentPart5()
    End Sub

End Class
End Namespace
