Partial Class rptGLAcctRecHeader
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    '''<summary>
    '''Required method for Designer support - do not modify
    '''the contents of this method with the code editor.
    '''</summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptGLAcctRecHeader))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.subClearedDecreases = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.subClearedIncreases = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.subUnclearedDecreases = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.subUnclearedIncreases = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.Label7 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label9 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblClearedDecreases = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblClearedIncreases = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblUnclearedTransactions = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblUnclearedDecreases = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblUnclearedIncreases = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtBeginningBalanceDetail = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblTotalClearedDetail = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtBankBalanceDetail = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblBankBalanceDetail = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtClearedTotalDetail = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblUnclearedTotalDetail = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtUnclearedTotalDetail = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblBookBalanceDetail = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtBookBalanceDetail = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblOtherIncreases = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtOtherIncreases = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtOtherDecreases = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblOtherDecreases = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblClearedOpeningTransactions = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtUnclearedOpeningTransactions = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtClearedOpeningTransactions = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblUnclearedOpeningTransactions = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblRemainingOpeningTransactions = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtRemainingOpeningTransactions = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.txtAccount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblPeriod = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtPeriod = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label10 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label11 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label12 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label13 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label14 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label16 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Line5 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.Line6 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.Line7 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.Line8 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.Line9 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.Line10 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.SummaryHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblClearedDecreasesTotal = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblClearedIncreasesTotal = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtBeginningBalanceSummary = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtClearedDecreasesTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtClearedIncreasesTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblClearedTotalSummary = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtClearedTotalSummary = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label5 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblUnclearedDecreasesTotal = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblUnclearedIncreasesTotal = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label8 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtBankBalanceSummary = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUnclearedDecreasesTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUnclearedIncreasesTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUnclearedTotalSummary = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.Line2 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.Line3 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.Line4 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtBookBalanceSummary = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line12 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.lineBeginningSubtotal = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.lineBeginningTotal = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.Line15 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.lblOtherDecreasesTotal = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblOtherIncreasesTotal = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtOtherIncreasesTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtOtherDecreasesTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtClearedOpeningTransactionsSummary = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblClearedOpeningTransactionsSummary = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblUnclearedOpeningTransactionsSummary = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtUnclearedOpeningTransactionsSummary = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblRemainingOpeningTransactionsSummary = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtRemainingOpeningTransactionsSummary = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.SummaryFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblClearedDecreases, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblClearedIncreases, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblUnclearedTransactions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblUnclearedDecreases, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblUnclearedIncreases, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBeginningBalanceDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTotalClearedDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBankBalanceDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblBankBalanceDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClearedTotalDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblUnclearedTotalDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnclearedTotalDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblBookBalanceDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBookBalanceDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblOtherIncreases, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOtherIncreases, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOtherDecreases, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblOtherDecreases, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblClearedOpeningTransactions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnclearedOpeningTransactions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClearedOpeningTransactions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblUnclearedOpeningTransactions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblRemainingOpeningTransactions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRemainingOpeningTransactions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAccount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblClearedDecreasesTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblClearedIncreasesTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBeginningBalanceSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClearedDecreasesTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClearedIncreasesTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblClearedTotalSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClearedTotalSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblUnclearedDecreasesTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblUnclearedIncreasesTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBankBalanceSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnclearedDecreasesTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnclearedIncreasesTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnclearedTotalSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBookBalanceSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblOtherDecreasesTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblOtherIncreasesTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOtherIncreasesTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOtherDecreasesTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClearedOpeningTransactionsSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblClearedOpeningTransactionsSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblUnclearedOpeningTransactionsSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnclearedOpeningTransactionsSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblRemainingOpeningTransactionsSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRemainingOpeningTransactionsSummary, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.subClearedDecreases, Me.subClearedIncreases, Me.subUnclearedDecreases, Me.subUnclearedIncreases, Me.Label7, Me.Label9, Me.lblClearedDecreases, Me.lblClearedIncreases, Me.lblUnclearedTransactions, Me.lblUnclearedDecreases, Me.lblUnclearedIncreases, Me.txtBeginningBalanceDetail, Me.lblTotalClearedDetail, Me.txtBankBalanceDetail, Me.lblBankBalanceDetail, Me.txtClearedTotalDetail, Me.lblUnclearedTotalDetail, Me.txtUnclearedTotalDetail, Me.lblBookBalanceDetail, Me.txtBookBalanceDetail, Me.lblOtherIncreases, Me.txtOtherIncreases, Me.txtOtherDecreases, Me.lblOtherDecreases, Me.lblClearedOpeningTransactions, Me.txtUnclearedOpeningTransactions, Me.txtClearedOpeningTransactions, Me.lblUnclearedOpeningTransactions, Me.lblRemainingOpeningTransactions, Me.txtRemainingOpeningTransactions})
        Me.Detail.Height = 4.979084!
        Me.Detail.Name = "Detail"
        '
        'subClearedDecreases
        '
        Me.subClearedDecreases.CloseBorder = False
        Me.subClearedDecreases.Height = 0.2!
        Me.subClearedDecreases.Left = 0.0!
        Me.subClearedDecreases.Name = "subClearedDecreases"
        Me.subClearedDecreases.Report = Nothing
        Me.subClearedDecreases.ReportName = "Cleared Decreases"
        Me.subClearedDecreases.Tag = "detail"
        Me.subClearedDecreases.Top = 1.048!
        Me.subClearedDecreases.Width = 7.25!
        '
        'subClearedIncreases
        '
        Me.subClearedIncreases.CloseBorder = False
        Me.subClearedIncreases.Height = 0.2!
        Me.subClearedIncreases.Left = 0.0!
        Me.subClearedIncreases.Name = "subClearedIncreases"
        Me.subClearedIncreases.Report = Nothing
        Me.subClearedIncreases.ReportName = "Cleared Increases"
        Me.subClearedIncreases.Top = 1.7!
        Me.subClearedIncreases.Width = 7.25!
        '
        'subUnclearedDecreases
        '
        Me.subUnclearedDecreases.CloseBorder = False
        Me.subUnclearedDecreases.Height = 0.2!
        Me.subUnclearedDecreases.Left = 0.0!
        Me.subUnclearedDecreases.Name = "subUnclearedDecreases"
        Me.subUnclearedDecreases.Report = Nothing
        Me.subUnclearedDecreases.ReportName = "Uncleared Decreases"
        Me.subUnclearedDecreases.Top = 3.207!
        Me.subUnclearedDecreases.Width = 7.25!
        '
        'subUnclearedIncreases
        '
        Me.subUnclearedIncreases.CloseBorder = False
        Me.subUnclearedIncreases.Height = 0.2!
        Me.subUnclearedIncreases.Left = 0.0!
        Me.subUnclearedIncreases.Name = "subUnclearedIncreases"
        Me.subUnclearedIncreases.Report = Nothing
        Me.subUnclearedIncreases.ReportName = "Uncleared Increases"
        Me.subUnclearedIncreases.Top = 3.667!
        Me.subUnclearedIncreases.Width = 7.25!
        '
        'Label7
        '
        Me.Label7.Height = 0.2!
        Me.Label7.HyperLink = Nothing
        Me.Label7.Left = 0.0!
        Me.Label7.Name = "Label7"
        Me.Label7.Style = "font-weight: bold"
        Me.Label7.Text = "Beginning Balance"
        Me.Label7.Top = 0.058!
        Me.Label7.Width = 4.885!
        '
        'Label9
        '
        Me.Label9.Height = 0.2!
        Me.Label9.HyperLink = Nothing
        Me.Label9.Left = 0.0!
        Me.Label9.Name = "Label9"
        Me.Label9.Padding = New GrapeCity.ActiveReports.PaddingEx(15, 0, 0, 0)
        Me.Label9.Style = "font-weight: bold"
        Me.Label9.Text = "Cleared Transactions"
        Me.Label9.Top = 0.258!
        Me.Label9.Width = 4.885!
        '
        'lblClearedDecreases
        '
        Me.lblClearedDecreases.Height = 0.2!
        Me.lblClearedDecreases.HyperLink = Nothing
        Me.lblClearedDecreases.Left = 0.0!
        Me.lblClearedDecreases.MultiLine = False
        Me.lblClearedDecreases.Name = "lblClearedDecreases"
        Me.lblClearedDecreases.Padding = New GrapeCity.ActiveReports.PaddingEx(30, 0, 0, 0)
        Me.lblClearedDecreases.Style = "font-weight: bold; white-space: nowrap"
        Me.lblClearedDecreases.Text = "Checks and Payments"
        Me.lblClearedDecreases.Top = 0.858!
        Me.lblClearedDecreases.Width = 4.885!
        '
        'lblClearedIncreases
        '
        Me.lblClearedIncreases.Height = 0.2!
        Me.lblClearedIncreases.HyperLink = Nothing
        Me.lblClearedIncreases.Left = 0.0!
        Me.lblClearedIncreases.MultiLine = False
        Me.lblClearedIncreases.Name = "lblClearedIncreases"
        Me.lblClearedIncreases.Padding = New GrapeCity.ActiveReports.PaddingEx(30, 0, 0, 0)
        Me.lblClearedIncreases.Style = "font-weight: bold; white-space: nowrap"
        Me.lblClearedIncreases.Text = "Deposits and Credits" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.lblClearedIncreases.Top = 1.5!
        Me.lblClearedIncreases.Width = 4.884999!
        '
        'lblUnclearedTransactions
        '
        Me.lblUnclearedTransactions.Height = 0.2!
        Me.lblUnclearedTransactions.HyperLink = Nothing
        Me.lblUnclearedTransactions.Left = 0.0!
        Me.lblUnclearedTransactions.Name = "lblUnclearedTransactions"
        Me.lblUnclearedTransactions.Padding = New GrapeCity.ActiveReports.PaddingEx(15, 0, 0, 0)
        Me.lblUnclearedTransactions.Style = "font-weight: bold; white-space: inherit"
        Me.lblUnclearedTransactions.Text = "Uncleared Transactions"
        Me.lblUnclearedTransactions.Top = 2.817!
        Me.lblUnclearedTransactions.Width = 4.885!
        '
        'lblUnclearedDecreases
        '
        Me.lblUnclearedDecreases.Height = 0.2!
        Me.lblUnclearedDecreases.HyperLink = Nothing
        Me.lblUnclearedDecreases.Left = 0.0!
        Me.lblUnclearedDecreases.MultiLine = False
        Me.lblUnclearedDecreases.Name = "lblUnclearedDecreases"
        Me.lblUnclearedDecreases.Padding = New GrapeCity.ActiveReports.PaddingEx(30, 0, 0, 0)
        Me.lblUnclearedDecreases.Style = "font-weight: bold; white-space: nowrap"
        Me.lblUnclearedDecreases.Text = "Checks and Payments"
        Me.lblUnclearedDecreases.Top = 3.007!
        Me.lblUnclearedDecreases.Width = 4.885!
        '
        'lblUnclearedIncreases
        '
        Me.lblUnclearedIncreases.Height = 0.2!
        Me.lblUnclearedIncreases.HyperLink = Nothing
        Me.lblUnclearedIncreases.Left = 0.0!
        Me.lblUnclearedIncreases.MultiLine = False
        Me.lblUnclearedIncreases.Name = "lblUnclearedIncreases"
        Me.lblUnclearedIncreases.Padding = New GrapeCity.ActiveReports.PaddingEx(30, 0, 0, 0)
        Me.lblUnclearedIncreases.Style = "font-weight: bold; white-space: nowrap"
        Me.lblUnclearedIncreases.Text = "Deposits and Credits" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.lblUnclearedIncreases.Top = 3.467!
        Me.lblUnclearedIncreases.Width = 4.885!
        '
        'txtBeginningBalanceDetail
        '
        Me.txtBeginningBalanceDetail.Height = 0.2!
        Me.txtBeginningBalanceDetail.Left = 6.095!
        Me.txtBeginningBalanceDetail.Name = "txtBeginningBalanceDetail"
        Me.txtBeginningBalanceDetail.OutputFormat = resources.GetString("txtBeginningBalanceDetail.OutputFormat")
        Me.txtBeginningBalanceDetail.Style = "text-align: right"
        Me.txtBeginningBalanceDetail.Tag = ""
        Me.txtBeginningBalanceDetail.Text = "Beginning Balance"
        Me.txtBeginningBalanceDetail.Top = 0.05799994!
        Me.txtBeginningBalanceDetail.Width = 1.1!
        '
        'lblTotalClearedDetail
        '
        Me.lblTotalClearedDetail.Height = 0.2!
        Me.lblTotalClearedDetail.HyperLink = Nothing
        Me.lblTotalClearedDetail.Left = 0.0!
        Me.lblTotalClearedDetail.Name = "lblTotalClearedDetail"
        Me.lblTotalClearedDetail.Padding = New GrapeCity.ActiveReports.PaddingEx(15, 0, 0, 0)
        Me.lblTotalClearedDetail.Style = "font-weight: bold"
        Me.lblTotalClearedDetail.Text = "Total Cleared Transactions"
        Me.lblTotalClearedDetail.Top = 2.147!
        Me.lblTotalClearedDetail.Width = 4.885!
        '
        'txtBankBalanceDetail
        '
        Me.txtBankBalanceDetail.Height = 0.2!
        Me.txtBankBalanceDetail.Left = 6.095!
        Me.txtBankBalanceDetail.Name = "txtBankBalanceDetail"
        Me.txtBankBalanceDetail.OutputFormat = resources.GetString("txtBankBalanceDetail.OutputFormat")
        Me.txtBankBalanceDetail.Style = "text-align: right"
        Me.txtBankBalanceDetail.Tag = ""
        Me.txtBankBalanceDetail.Text = "Bank Balance"
        Me.txtBankBalanceDetail.Top = 2.617!
        Me.txtBankBalanceDetail.Width = 1.1!
        '
        'lblBankBalanceDetail
        '
        Me.lblBankBalanceDetail.Height = 0.2!
        Me.lblBankBalanceDetail.HyperLink = Nothing
        Me.lblBankBalanceDetail.Left = 0.0000004768372!
        Me.lblBankBalanceDetail.Name = "lblBankBalanceDetail"
        Me.lblBankBalanceDetail.Style = "font-weight: bold"
        Me.lblBankBalanceDetail.Text = "Bank Balance"
        Me.lblBankBalanceDetail.Top = 2.617!
        Me.lblBankBalanceDetail.Width = 4.885!
        '
        'txtClearedTotalDetail
        '
        Me.txtClearedTotalDetail.Height = 0.2!
        Me.txtClearedTotalDetail.Left = 4.945!
        Me.txtClearedTotalDetail.Name = "txtClearedTotalDetail"
        Me.txtClearedTotalDetail.OutputFormat = resources.GetString("txtClearedTotalDetail.OutputFormat")
        Me.txtClearedTotalDetail.Style = "text-align: right"
        Me.txtClearedTotalDetail.Tag = ""
        Me.txtClearedTotalDetail.Text = "Total Cleared"
        Me.txtClearedTotalDetail.Top = 2.147!
        Me.txtClearedTotalDetail.Width = 1.1!
        '
        'lblUnclearedTotalDetail
        '
        Me.lblUnclearedTotalDetail.Height = 0.2!
        Me.lblUnclearedTotalDetail.HyperLink = Nothing
        Me.lblUnclearedTotalDetail.Left = 0.0!
        Me.lblUnclearedTotalDetail.Name = "lblUnclearedTotalDetail"
        Me.lblUnclearedTotalDetail.Padding = New GrapeCity.ActiveReports.PaddingEx(15, 0, 0, 0)
        Me.lblUnclearedTotalDetail.Style = "font-weight: bold"
        Me.lblUnclearedTotalDetail.Text = "Total Uncleared Transactions"
        Me.lblUnclearedTotalDetail.Top = 4.137!
        Me.lblUnclearedTotalDetail.Width = 4.885!
        '
        'txtUnclearedTotalDetail
        '
        Me.txtUnclearedTotalDetail.Height = 0.2!
        Me.txtUnclearedTotalDetail.Left = 4.945!
        Me.txtUnclearedTotalDetail.Name = "txtUnclearedTotalDetail"
        Me.txtUnclearedTotalDetail.OutputFormat = resources.GetString("txtUnclearedTotalDetail.OutputFormat")
        Me.txtUnclearedTotalDetail.Style = "text-align: right"
        Me.txtUnclearedTotalDetail.Tag = ""
        Me.txtUnclearedTotalDetail.Text = "Total Uncleared"
        Me.txtUnclearedTotalDetail.Top = 4.137!
        Me.txtUnclearedTotalDetail.Width = 1.1!
        '
        'lblBookBalanceDetail
        '
        Me.lblBookBalanceDetail.Height = 0.2!
        Me.lblBookBalanceDetail.HyperLink = Nothing
        Me.lblBookBalanceDetail.Left = 0.0!
        Me.lblBookBalanceDetail.Name = "lblBookBalanceDetail"
        Me.lblBookBalanceDetail.Style = "font-weight: bold"
        Me.lblBookBalanceDetail.Text = "Book Balance"
        Me.lblBookBalanceDetail.Top = 4.597!
        Me.lblBookBalanceDetail.Width = 4.885!
        '
        'txtBookBalanceDetail
        '
        Me.txtBookBalanceDetail.Height = 0.2!
        Me.txtBookBalanceDetail.Left = 6.095!
        Me.txtBookBalanceDetail.Name = "txtBookBalanceDetail"
        Me.txtBookBalanceDetail.OutputFormat = resources.GetString("txtBookBalanceDetail.OutputFormat")
        Me.txtBookBalanceDetail.Style = "text-align: right"
        Me.txtBookBalanceDetail.Tag = ""
        Me.txtBookBalanceDetail.Text = "Book Balance"
        Me.txtBookBalanceDetail.Top = 4.597!
        Me.txtBookBalanceDetail.Width = 1.1!
        '
        'lblOtherIncreases
        '
        Me.lblOtherIncreases.Height = 0.2!
        Me.lblOtherIncreases.HyperLink = Nothing
        Me.lblOtherIncreases.Left = 0.0!
        Me.lblOtherIncreases.MultiLine = False
        Me.lblOtherIncreases.Name = "lblOtherIncreases"
        Me.lblOtherIncreases.Padding = New GrapeCity.ActiveReports.PaddingEx(30, 0, 0, 0)
        Me.lblOtherIncreases.Style = "font-weight: bold; white-space: nowrap"
        Me.lblOtherIncreases.Text = "Other Increases"
        Me.lblOtherIncreases.Top = 1.949!
        Me.lblOtherIncreases.Width = 4.885!
        '
        'txtOtherIncreases
        '
        Me.txtOtherIncreases.Height = 0.2!
        Me.txtOtherIncreases.Left = 4.945!
        Me.txtOtherIncreases.Name = "txtOtherIncreases"
        Me.txtOtherIncreases.OutputFormat = resources.GetString("txtOtherIncreases.OutputFormat")
        Me.txtOtherIncreases.Style = "text-align: right"
        Me.txtOtherIncreases.Tag = ""
        Me.txtOtherIncreases.Text = "Other Increases"
        Me.txtOtherIncreases.Top = 1.949!
        Me.txtOtherIncreases.Width = 1.1!
        '
        'txtOtherDecreases
        '
        Me.txtOtherDecreases.Height = 0.2!
        Me.txtOtherDecreases.Left = 4.945!
        Me.txtOtherDecreases.Name = "txtOtherDecreases"
        Me.txtOtherDecreases.OutputFormat = resources.GetString("txtOtherDecreases.OutputFormat")
        Me.txtOtherDecreases.Style = "text-align: right"
        Me.txtOtherDecreases.Tag = ""
        Me.txtOtherDecreases.Text = "Other Decreases"
        Me.txtOtherDecreases.Top = 1.302!
        Me.txtOtherDecreases.Width = 1.1!
        '
        'lblOtherDecreases
        '
        Me.lblOtherDecreases.Height = 0.2!
        Me.lblOtherDecreases.HyperLink = Nothing
        Me.lblOtherDecreases.Left = 0.0!
        Me.lblOtherDecreases.MultiLine = False
        Me.lblOtherDecreases.Name = "lblOtherDecreases"
        Me.lblOtherDecreases.Padding = New GrapeCity.ActiveReports.PaddingEx(30, 0, 0, 0)
        Me.lblOtherDecreases.Style = "font-weight: bold; white-space: nowrap"
        Me.lblOtherDecreases.Text = "Other Decreases"
        Me.lblOtherDecreases.Top = 1.302!
        Me.lblOtherDecreases.Width = 4.884999!
        '
        'lblClearedOpeningTransactions
        '
        Me.lblClearedOpeningTransactions.Height = 0.2!
        Me.lblClearedOpeningTransactions.HyperLink = Nothing
        Me.lblClearedOpeningTransactions.Left = 0.0!
        Me.lblClearedOpeningTransactions.Name = "lblClearedOpeningTransactions"
        Me.lblClearedOpeningTransactions.Padding = New GrapeCity.ActiveReports.PaddingEx(30, 0, 0, 0)
        Me.lblClearedOpeningTransactions.Style = "font-weight: bold"
        Me.lblClearedOpeningTransactions.Text = "Cleared Opening Transactions"
        Me.lblClearedOpeningTransactions.Top = 0.4580001!
        Me.lblClearedOpeningTransactions.Width = 4.885!
        '
        'txtUnclearedOpeningTransactions
        '
        Me.txtUnclearedOpeningTransactions.Height = 0.2!
        Me.txtUnclearedOpeningTransactions.Left = 4.945!
        Me.txtUnclearedOpeningTransactions.Name = "txtUnclearedOpeningTransactions"
        Me.txtUnclearedOpeningTransactions.OutputFormat = resources.GetString("txtUnclearedOpeningTransactions.OutputFormat")
        Me.txtUnclearedOpeningTransactions.Style = "text-align: right"
        Me.txtUnclearedOpeningTransactions.Tag = ""
        Me.txtUnclearedOpeningTransactions.Text = "Uncleared Opening Transactions"
        Me.txtUnclearedOpeningTransactions.Top = 0.659!
        Me.txtUnclearedOpeningTransactions.Width = 1.1!
        '
        'txtClearedOpeningTransactions
        '
        Me.txtClearedOpeningTransactions.Height = 0.2!
        Me.txtClearedOpeningTransactions.Left = 4.945!
        Me.txtClearedOpeningTransactions.Name = "txtClearedOpeningTransactions"
        Me.txtClearedOpeningTransactions.OutputFormat = resources.GetString("txtClearedOpeningTransactions.OutputFormat")
        Me.txtClearedOpeningTransactions.Style = "text-align: right"
        Me.txtClearedOpeningTransactions.Tag = ""
        Me.txtClearedOpeningTransactions.Text = "Cleared Opening Transactions"
        Me.txtClearedOpeningTransactions.Top = 0.4580001!
        Me.txtClearedOpeningTransactions.Width = 1.1!
        '
        'lblUnclearedOpeningTransactions
        '
        Me.lblUnclearedOpeningTransactions.Height = 0.2!
        Me.lblUnclearedOpeningTransactions.HyperLink = Nothing
        Me.lblUnclearedOpeningTransactions.Left = 0.0!
        Me.lblUnclearedOpeningTransactions.Name = "lblUnclearedOpeningTransactions"
        Me.lblUnclearedOpeningTransactions.Padding = New GrapeCity.ActiveReports.PaddingEx(30, 0, 0, 0)
        Me.lblUnclearedOpeningTransactions.Style = "font-weight: bold"
        Me.lblUnclearedOpeningTransactions.Text = "Uncleared Opening Transactions"
        Me.lblUnclearedOpeningTransactions.Top = 0.659!
        Me.lblUnclearedOpeningTransactions.Width = 4.885!
        '
        'lblRemainingOpeningTransactions
        '
        Me.lblRemainingOpeningTransactions.Height = 0.2!
        Me.lblRemainingOpeningTransactions.HyperLink = Nothing
        Me.lblRemainingOpeningTransactions.Left = 0.0!
        Me.lblRemainingOpeningTransactions.Name = "lblRemainingOpeningTransactions"
        Me.lblRemainingOpeningTransactions.Padding = New GrapeCity.ActiveReports.PaddingEx(30, 0, 0, 0)
        Me.lblRemainingOpeningTransactions.Style = "font-weight: bold"
        Me.lblRemainingOpeningTransactions.Text = "Remaining Opening Transactions"
        Me.lblRemainingOpeningTransactions.Top = 3.939!
        Me.lblRemainingOpeningTransactions.Width = 4.885!
        '
        'txtRemainingOpeningTransactions
        '
        Me.txtRemainingOpeningTransactions.Height = 0.2!
        Me.txtRemainingOpeningTransactions.Left = 4.945!
        Me.txtRemainingOpeningTransactions.Name = "txtRemainingOpeningTransactions"
        Me.txtRemainingOpeningTransactions.OutputFormat = resources.GetString("txtRemainingOpeningTransactions.OutputFormat")
        Me.txtRemainingOpeningTransactions.Style = "text-align: right"
        Me.txtRemainingOpeningTransactions.Tag = ""
        Me.txtRemainingOpeningTransactions.Text = "Opening Transactions"
        Me.txtRemainingOpeningTransactions.Top = 3.939!
        Me.txtRemainingOpeningTransactions.Width = 1.1!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 5.960464E-08!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Height = 0.0!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtAccount, Me.lblPeriod, Me.txtPeriod, Me.Label10, Me.Label11, Me.Label12, Me.Label13, Me.Label14, Me.Label16, Me.Line5, Me.Line6, Me.Line7, Me.Line8, Me.Line9, Me.Line10})
        Me.PageHeader.Height = 0.8437499!
        Me.PageHeader.Name = "PageHeader"
        '
        'txtAccount
        '
        Me.txtAccount.DataField = "AccountName"
        Me.txtAccount.Height = 0.2!
        Me.txtAccount.Left = 0.0!
        Me.txtAccount.Name = "txtAccount"
        Me.txtAccount.Style = "font-size: 12pt; font-weight: bold; text-align: center"
        Me.txtAccount.Text = "Account Name"
        Me.txtAccount.Top = 0.03!
        Me.txtAccount.Width = 7.25!
        '
        'lblPeriod
        '
        Me.lblPeriod.Height = 0.2!
        Me.lblPeriod.HyperLink = Nothing
        Me.lblPeriod.Left = 2.797!
        Me.lblPeriod.Name = "lblPeriod"
        Me.lblPeriod.Style = ""
        Me.lblPeriod.Text = "Period Ending:"
        Me.lblPeriod.Top = 0.22!
        Me.lblPeriod.Width = 0.948!
        '
        'txtPeriod
        '
        Me.txtPeriod.DataField = "EndDate"
        Me.txtPeriod.Height = 0.2!
        Me.txtPeriod.Left = 3.745!
        Me.txtPeriod.MultiLine = False
        Me.txtPeriod.Name = "txtPeriod"
        Me.txtPeriod.OutputFormat = resources.GetString("txtPeriod.OutputFormat")
        Me.txtPeriod.Style = "font-weight: bold; text-align: left"
        Me.txtPeriod.Tag = ""
        Me.txtPeriod.Text = "Period Ending"
        Me.txtPeriod.Top = 0.22!
        Me.txtPeriod.Width = 1.032!
        '
        'Label10
        '
        Me.Label10.Height = 0.2!
        Me.Label10.HyperLink = Nothing
        Me.Label10.Left = 0.125!
        Me.Label10.Name = "Label10"
        Me.Label10.Style = ""
        Me.Label10.Text = "Type"
        Me.Label10.Top = 0.531!
        Me.Label10.Width = 0.75!
        '
        'Label11
        '
        Me.Label11.Height = 0.2!
        Me.Label11.HyperLink = Nothing
        Me.Label11.Left = 0.9250001!
        Me.Label11.Name = "Label11"
        Me.Label11.Style = ""
        Me.Label11.Text = "Date"
        Me.Label11.Top = 0.531!
        Me.Label11.Width = 0.75!
        '
        'Label12
        '
        Me.Label12.Height = 0.2!
        Me.Label12.HyperLink = Nothing
        Me.Label12.Left = 1.725!
        Me.Label12.Name = "Label12"
        Me.Label12.Style = ""
        Me.Label12.Text = "Reference"
        Me.Label12.Top = 0.531!
        Me.Label12.Width = 1.6!
        '
        'Label13
        '
        Me.Label13.Height = 0.2!
        Me.Label13.HyperLink = Nothing
        Me.Label13.Left = 3.385!
        Me.Label13.Name = "Label13"
        Me.Label13.Style = ""
        Me.Label13.Text = "Memo"
        Me.Label13.Top = 0.531!
        Me.Label13.Width = 1.5!
        '
        'Label14
        '
        Me.Label14.Height = 0.2!
        Me.Label14.HyperLink = Nothing
        Me.Label14.Left = 4.945!
        Me.Label14.Name = "Label14"
        Me.Label14.Style = ""
        Me.Label14.Text = "Amount"
        Me.Label14.Top = 0.531!
        Me.Label14.Width = 1.1!
        '
        'Label16
        '
        Me.Label16.Height = 0.2!
        Me.Label16.HyperLink = Nothing
        Me.Label16.Left = 6.095!
        Me.Label16.Name = "Label16"
        Me.Label16.Style = ""
        Me.Label16.Text = "Balance"
        Me.Label16.Top = 0.531!
        Me.Label16.Width = 1.1!
        '
        'Line5
        '
        Me.Line5.Height = 0.0!
        Me.Line5.Left = 0.125!
        Me.Line5.LineWeight = 1.0!
        Me.Line5.Name = "Line5"
        Me.Line5.Top = 0.791!
        Me.Line5.Width = 0.705!
        Me.Line5.X1 = 0.125!
        Me.Line5.X2 = 0.83!
        Me.Line5.Y1 = 0.791!
        Me.Line5.Y2 = 0.791!
        '
        'Line6
        '
        Me.Line6.Height = 0.0!
        Me.Line6.Left = 0.9250001!
        Me.Line6.LineWeight = 1.0!
        Me.Line6.Name = "Line6"
        Me.Line6.Top = 0.791!
        Me.Line6.Width = 0.7049999!
        Me.Line6.X1 = 0.9250001!
        Me.Line6.X2 = 1.63!
        Me.Line6.Y1 = 0.791!
        Me.Line6.Y2 = 0.791!
        '
        'Line7
        '
        Me.Line7.Height = 0.0!
        Me.Line7.Left = 1.725!
        Me.Line7.LineWeight = 1.0!
        Me.Line7.Name = "Line7"
        Me.Line7.Top = 0.791!
        Me.Line7.Width = 1.555!
        Me.Line7.X1 = 1.725!
        Me.Line7.X2 = 3.28!
        Me.Line7.Y1 = 0.791!
        Me.Line7.Y2 = 0.791!
        '
        'Line8
        '
        Me.Line8.Height = 0.0!
        Me.Line8.Left = 3.385!
        Me.Line8.LineWeight = 1.0!
        Me.Line8.Name = "Line8"
        Me.Line8.Top = 0.791!
        Me.Line8.Width = 1.455014!
        Me.Line8.X1 = 3.385!
        Me.Line8.X2 = 4.840014!
        Me.Line8.Y1 = 0.791!
        Me.Line8.Y2 = 0.791!
        '
        'Line9
        '
        Me.Line9.Height = 0.0!
        Me.Line9.Left = 4.945!
        Me.Line9.LineWeight = 1.0!
        Me.Line9.Name = "Line9"
        Me.Line9.Top = 0.791!
        Me.Line9.Width = 1.057002!
        Me.Line9.X1 = 4.945!
        Me.Line9.X2 = 6.002002!
        Me.Line9.Y1 = 0.791!
        Me.Line9.Y2 = 0.791!
        '
        'Line10
        '
        Me.Line10.Height = 0.0!
        Me.Line10.Left = 6.095!
        Me.Line10.LineWeight = 1.0!
        Me.Line10.Name = "Line10"
        Me.Line10.Top = 0.791!
        Me.Line10.Width = 1.057!
        Me.Line10.X1 = 6.095!
        Me.Line10.X2 = 7.152!
        Me.Line10.Y1 = 0.791!
        Me.Line10.Y2 = 0.791!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'SummaryHeader
        '
        Me.SummaryHeader.CanShrink = True
        Me.SummaryHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label1, Me.Label2, Me.lblClearedDecreasesTotal, Me.lblClearedIncreasesTotal, Me.txtBeginningBalanceSummary, Me.txtClearedDecreasesTotal, Me.txtClearedIncreasesTotal, Me.lblClearedTotalSummary, Me.txtClearedTotalSummary, Me.Label4, Me.Label5, Me.lblUnclearedDecreasesTotal, Me.lblUnclearedIncreasesTotal, Me.Label8, Me.txtBankBalanceSummary, Me.txtUnclearedDecreasesTotal, Me.txtUnclearedIncreasesTotal, Me.txtUnclearedTotalSummary, Me.Line1, Me.Line2, Me.Line3, Me.Line4, Me.Label6, Me.txtBookBalanceSummary, Me.TextBox1, Me.Label18, Me.TextBox2, Me.Line12, Me.lineBeginningSubtotal, Me.lineBeginningTotal, Me.Line15, Me.lblOtherDecreasesTotal, Me.lblOtherIncreasesTotal, Me.txtOtherIncreasesTotal, Me.txtOtherDecreasesTotal, Me.txtClearedOpeningTransactionsSummary, Me.lblClearedOpeningTransactionsSummary, Me.lblUnclearedOpeningTransactionsSummary, Me.txtUnclearedOpeningTransactionsSummary, Me.lblRemainingOpeningTransactionsSummary, Me.txtRemainingOpeningTransactionsSummary})
        Me.SummaryHeader.Height = 5.577082!
        Me.SummaryHeader.Name = "SummaryHeader"
        Me.SummaryHeader.Visible = False
        '
        'Label1
        '
        Me.Label1.Height = 0.25!
        Me.Label1.HyperLink = Nothing
        Me.Label1.Left = 0.74!
        Me.Label1.Name = "Label1"
        Me.Label1.Style = "font-size: 10pt; font-weight: bold"
        Me.Label1.Text = "Beginning Balance"
        Me.Label1.Top = 0.532!
        Me.Label1.Width = 2.614!
        '
        'Label2
        '
        Me.Label2.Height = 0.25!
        Me.Label2.HyperLink = Nothing
        Me.Label2.Left = 0.74!
        Me.Label2.Name = "Label2"
        Me.Label2.Padding = New GrapeCity.ActiveReports.PaddingEx(15, 0, 0, 0)
        Me.Label2.Style = "font-weight: bold"
        Me.Label2.Text = "Cleared Transactions"
        Me.Label2.Top = 0.7820001!
        Me.Label2.Width = 2.614!
        '
        'lblClearedDecreasesTotal
        '
        Me.lblClearedDecreasesTotal.Height = 0.25!
        Me.lblClearedDecreasesTotal.HyperLink = Nothing
        Me.lblClearedDecreasesTotal.Left = 0.74!
        Me.lblClearedDecreasesTotal.Name = "lblClearedDecreasesTotal"
        Me.lblClearedDecreasesTotal.Padding = New GrapeCity.ActiveReports.PaddingEx(30, 0, 0, 0)
        Me.lblClearedDecreasesTotal.Style = "font-weight: bold"
        Me.lblClearedDecreasesTotal.Text = "Checks and Payments"
        Me.lblClearedDecreasesTotal.Top = 1.536!
        Me.lblClearedDecreasesTotal.Width = 2.614!
        '
        'lblClearedIncreasesTotal
        '
        Me.lblClearedIncreasesTotal.Height = 0.25!
        Me.lblClearedIncreasesTotal.HyperLink = Nothing
        Me.lblClearedIncreasesTotal.Left = 0.744!
        Me.lblClearedIncreasesTotal.Name = "lblClearedIncreasesTotal"
        Me.lblClearedIncreasesTotal.Padding = New GrapeCity.ActiveReports.PaddingEx(30, 0, 0, 0)
        Me.lblClearedIncreasesTotal.Style = "font-weight: bold"
        Me.lblClearedIncreasesTotal.Text = "Deposits and Credits"
        Me.lblClearedIncreasesTotal.Top = 2.036!
        Me.lblClearedIncreasesTotal.Width = 2.614!
        '
        'txtBeginningBalanceSummary
        '
        Me.txtBeginningBalanceSummary.Height = 0.25!
        Me.txtBeginningBalanceSummary.Left = 3.354!
        Me.txtBeginningBalanceSummary.Name = "txtBeginningBalanceSummary"
        Me.txtBeginningBalanceSummary.OutputFormat = resources.GetString("txtBeginningBalanceSummary.OutputFormat")
        Me.txtBeginningBalanceSummary.Style = "text-align: right"
        Me.txtBeginningBalanceSummary.Tag = ""
        Me.txtBeginningBalanceSummary.Text = "Beginning Balance"
        Me.txtBeginningBalanceSummary.Top = 0.5319999!
        Me.txtBeginningBalanceSummary.Width = 2.406!
        '
        'txtClearedDecreasesTotal
        '
        Me.txtClearedDecreasesTotal.Height = 0.25!
        Me.txtClearedDecreasesTotal.Left = 3.354!
        Me.txtClearedDecreasesTotal.Name = "txtClearedDecreasesTotal"
        Me.txtClearedDecreasesTotal.OutputFormat = resources.GetString("txtClearedDecreasesTotal.OutputFormat")
        Me.txtClearedDecreasesTotal.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 75, 0)
        Me.txtClearedDecreasesTotal.Style = "text-align: right"
        Me.txtClearedDecreasesTotal.Tag = ""
        Me.txtClearedDecreasesTotal.Text = "Decreases"
        Me.txtClearedDecreasesTotal.Top = 1.536!
        Me.txtClearedDecreasesTotal.Width = 2.406!
        '
        'txtClearedIncreasesTotal
        '
        Me.txtClearedIncreasesTotal.Height = 0.25!
        Me.txtClearedIncreasesTotal.Left = 3.358!
        Me.txtClearedIncreasesTotal.Name = "txtClearedIncreasesTotal"
        Me.txtClearedIncreasesTotal.OutputFormat = resources.GetString("txtClearedIncreasesTotal.OutputFormat")
        Me.txtClearedIncreasesTotal.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 75, 0)
        Me.txtClearedIncreasesTotal.Style = "text-align: right"
        Me.txtClearedIncreasesTotal.Tag = ""
        Me.txtClearedIncreasesTotal.Text = "Increases"
        Me.txtClearedIncreasesTotal.Top = 2.036!
        Me.txtClearedIncreasesTotal.Width = 2.406!
        '
        'lblClearedTotalSummary
        '
        Me.lblClearedTotalSummary.Height = 0.25!
        Me.lblClearedTotalSummary.HyperLink = Nothing
        Me.lblClearedTotalSummary.Left = 0.74!
        Me.lblClearedTotalSummary.Name = "lblClearedTotalSummary"
        Me.lblClearedTotalSummary.Padding = New GrapeCity.ActiveReports.PaddingEx(15, 0, 0, 0)
        Me.lblClearedTotalSummary.Style = "font-weight: bold"
        Me.lblClearedTotalSummary.Text = "Total Cleared Transactions"
        Me.lblClearedTotalSummary.Top = 2.536!
        Me.lblClearedTotalSummary.Width = 2.614!
        '
        'txtClearedTotalSummary
        '
        Me.txtClearedTotalSummary.Height = 0.25!
        Me.txtClearedTotalSummary.Left = 3.354!
        Me.txtClearedTotalSummary.Name = "txtClearedTotalSummary"
        Me.txtClearedTotalSummary.OutputFormat = resources.GetString("txtClearedTotalSummary.OutputFormat")
        Me.txtClearedTotalSummary.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 45, 0)
        Me.txtClearedTotalSummary.Style = "text-align: right"
        Me.txtClearedTotalSummary.Tag = ""
        Me.txtClearedTotalSummary.Text = "Total Cleared"
        Me.txtClearedTotalSummary.Top = 2.536!
        Me.txtClearedTotalSummary.Width = 2.406!
        '
        'Label4
        '
        Me.Label4.Height = 0.25!
        Me.Label4.HyperLink = Nothing
        Me.Label4.Left = 0.7360001!
        Me.Label4.Name = "Label4"
        Me.Label4.Style = "font-size: 10pt; font-weight: bold"
        Me.Label4.Text = "Bank Balance"
        Me.Label4.Top = 3.018!
        Me.Label4.Width = 2.614!
        '
        'Label5
        '
        Me.Label5.Height = 0.25!
        Me.Label5.HyperLink = Nothing
        Me.Label5.Left = 0.7360001!
        Me.Label5.Name = "Label5"
        Me.Label5.Padding = New GrapeCity.ActiveReports.PaddingEx(15, 0, 0, 0)
        Me.Label5.Style = "font-weight: bold"
        Me.Label5.Text = "Uncleared Transactions"
        Me.Label5.Top = 3.268!
        Me.Label5.Width = 2.614!
        '
        'lblUnclearedDecreasesTotal
        '
        Me.lblUnclearedDecreasesTotal.Height = 0.25!
        Me.lblUnclearedDecreasesTotal.HyperLink = Nothing
        Me.lblUnclearedDecreasesTotal.Left = 0.7360001!
        Me.lblUnclearedDecreasesTotal.Name = "lblUnclearedDecreasesTotal"
        Me.lblUnclearedDecreasesTotal.Padding = New GrapeCity.ActiveReports.PaddingEx(30, 0, 0, 0)
        Me.lblUnclearedDecreasesTotal.Style = "font-weight: bold"
        Me.lblUnclearedDecreasesTotal.Text = "Checks and Payments"
        Me.lblUnclearedDecreasesTotal.Top = 3.518!
        Me.lblUnclearedDecreasesTotal.Width = 2.614!
        '
        'lblUnclearedIncreasesTotal
        '
        Me.lblUnclearedIncreasesTotal.Height = 0.25!
        Me.lblUnclearedIncreasesTotal.HyperLink = Nothing
        Me.lblUnclearedIncreasesTotal.Left = 0.7360001!
        Me.lblUnclearedIncreasesTotal.Name = "lblUnclearedIncreasesTotal"
        Me.lblUnclearedIncreasesTotal.Padding = New GrapeCity.ActiveReports.PaddingEx(30, 0, 0, 0)
        Me.lblUnclearedIncreasesTotal.Style = "font-weight: bold"
        Me.lblUnclearedIncreasesTotal.Text = "Deposits and Credits"
        Me.lblUnclearedIncreasesTotal.Top = 3.768!
        Me.lblUnclearedIncreasesTotal.Width = 2.614!
        '
        'Label8
        '
        Me.Label8.Height = 0.25!
        Me.Label8.HyperLink = Nothing
        Me.Label8.Left = 0.744!
        Me.Label8.Name = "Label8"
        Me.Label8.Padding = New GrapeCity.ActiveReports.PaddingEx(15, 0, 0, 0)
        Me.Label8.Style = "font-weight: bold"
        Me.Label8.Text = "Total Uncleared Transactions"
        Me.Label8.Top = 4.268!
        Me.Label8.Width = 2.614!
        '
        'txtBankBalanceSummary
        '
        Me.txtBankBalanceSummary.Height = 0.25!
        Me.txtBankBalanceSummary.Left = 3.35!
        Me.txtBankBalanceSummary.Name = "txtBankBalanceSummary"
        Me.txtBankBalanceSummary.OutputFormat = resources.GetString("txtBankBalanceSummary.OutputFormat")
        Me.txtBankBalanceSummary.Style = "font-weight: bold; text-align: right"
        Me.txtBankBalanceSummary.Tag = ""
        Me.txtBankBalanceSummary.Text = "Bank Balance"
        Me.txtBankBalanceSummary.Top = 3.018!
        Me.txtBankBalanceSummary.Width = 2.406!
        '
        'txtUnclearedDecreasesTotal
        '
        Me.txtUnclearedDecreasesTotal.Height = 0.25!
        Me.txtUnclearedDecreasesTotal.Left = 3.35!
        Me.txtUnclearedDecreasesTotal.Name = "txtUnclearedDecreasesTotal"
        Me.txtUnclearedDecreasesTotal.OutputFormat = resources.GetString("txtUnclearedDecreasesTotal.OutputFormat")
        Me.txtUnclearedDecreasesTotal.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 75, 0)
        Me.txtUnclearedDecreasesTotal.Style = "text-align: right"
        Me.txtUnclearedDecreasesTotal.Tag = ""
        Me.txtUnclearedDecreasesTotal.Text = "Decreases"
        Me.txtUnclearedDecreasesTotal.Top = 3.518!
        Me.txtUnclearedDecreasesTotal.Width = 2.406!
        '
        'txtUnclearedIncreasesTotal
        '
        Me.txtUnclearedIncreasesTotal.Height = 0.25!
        Me.txtUnclearedIncreasesTotal.Left = 3.35!
        Me.txtUnclearedIncreasesTotal.Name = "txtUnclearedIncreasesTotal"
        Me.txtUnclearedIncreasesTotal.OutputFormat = resources.GetString("txtUnclearedIncreasesTotal.OutputFormat")
        Me.txtUnclearedIncreasesTotal.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 75, 0)
        Me.txtUnclearedIncreasesTotal.Style = "text-align: right"
        Me.txtUnclearedIncreasesTotal.Tag = ""
        Me.txtUnclearedIncreasesTotal.Text = "Increases"
        Me.txtUnclearedIncreasesTotal.Top = 3.768!
        Me.txtUnclearedIncreasesTotal.Width = 2.406!
        '
        'txtUnclearedTotalSummary
        '
        Me.txtUnclearedTotalSummary.Height = 0.25!
        Me.txtUnclearedTotalSummary.Left = 3.358!
        Me.txtUnclearedTotalSummary.Name = "txtUnclearedTotalSummary"
        Me.txtUnclearedTotalSummary.OutputFormat = resources.GetString("txtUnclearedTotalSummary.OutputFormat")
        Me.txtUnclearedTotalSummary.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 45, 0)
        Me.txtUnclearedTotalSummary.Style = "text-align: right"
        Me.txtUnclearedTotalSummary.Tag = ""
        Me.txtUnclearedTotalSummary.Text = "Total Uncleared"
        Me.txtUnclearedTotalSummary.Top = 4.268!
        Me.txtUnclearedTotalSummary.Width = 2.406!
        '
        'Line1
        '
        Me.Line1.Height = 0.0!
        Me.Line1.Left = 3.35!
        Me.Line1.LineWeight = 3.0!
        Me.Line1.Name = "Line1"
        Me.Line1.Top = 3.288!
        Me.Line1.Width = 2.406006!
        Me.Line1.X1 = 3.35!
        Me.Line1.X2 = 5.756006!
        Me.Line1.Y1 = 3.288!
        Me.Line1.Y2 = 3.288!
        '
        'Line2
        '
        Me.Line2.Height = 0.0!
        Me.Line2.Left = 3.35!
        Me.Line2.LineWeight = 1.0!
        Me.Line2.Name = "Line2"
        Me.Line2.Top = 3.318!
        Me.Line2.Width = 2.406006!
        Me.Line2.X1 = 3.35!
        Me.Line2.X2 = 5.756006!
        Me.Line2.Y1 = 3.318!
        Me.Line2.Y2 = 3.318!
        '
        'Line3
        '
        Me.Line3.Height = 0.0!
        Me.Line3.Left = 3.358!
        Me.Line3.LineWeight = 3.0!
        Me.Line3.Name = "Line3"
        Me.Line3.Top = 4.575!
        Me.Line3.Width = 2.406006!
        Me.Line3.X1 = 3.358!
        Me.Line3.X2 = 5.764006!
        Me.Line3.Y1 = 4.575!
        Me.Line3.Y2 = 4.575!
        '
        'Line4
        '
        Me.Line4.Height = 0.0!
        Me.Line4.Left = 3.358!
        Me.Line4.LineWeight = 1.0!
        Me.Line4.Name = "Line4"
        Me.Line4.Top = 4.605!
        Me.Line4.Width = 2.406006!
        Me.Line4.X1 = 3.358!
        Me.Line4.X2 = 5.764006!
        Me.Line4.Y1 = 4.605!
        Me.Line4.Y2 = 4.605!
        '
        'Label6
        '
        Me.Label6.Height = 0.25!
        Me.Label6.HyperLink = Nothing
        Me.Label6.Left = 0.744!
        Me.Label6.Name = "Label6"
        Me.Label6.Style = "font-size: 10pt; font-weight: bold"
        Me.Label6.Text = "Book Balance"
        Me.Label6.Top = 4.765!
        Me.Label6.Width = 2.614!
        '
        'txtBookBalanceSummary
        '
        Me.txtBookBalanceSummary.Height = 0.25!
        Me.txtBookBalanceSummary.Left = 3.358!
        Me.txtBookBalanceSummary.Name = "txtBookBalanceSummary"
        Me.txtBookBalanceSummary.OutputFormat = resources.GetString("txtBookBalanceSummary.OutputFormat")
        Me.txtBookBalanceSummary.Style = "font-weight: bold; text-align: right"
        Me.txtBookBalanceSummary.Tag = ""
        Me.txtBookBalanceSummary.Text = "Book Balance"
        Me.txtBookBalanceSummary.Top = 4.764999!
        Me.txtBookBalanceSummary.Width = 2.406!
        '
        'TextBox1
        '
        Me.TextBox1.DataField = "AccountName"
        Me.TextBox1.Height = 0.2!
        Me.TextBox1.Left = 0.0!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "font-size: 12pt; font-weight: bold; text-align: center"
        Me.TextBox1.Text = "Account Name"
        Me.TextBox1.Top = 0.0!
        Me.TextBox1.Width = 7.25!
        '
        'Label18
        '
        Me.Label18.Height = 0.2!
        Me.Label18.HyperLink = Nothing
        Me.Label18.Left = 2.797!
        Me.Label18.Name = "Label18"
        Me.Label18.Style = ""
        Me.Label18.Text = "Period Ending:"
        Me.Label18.Top = 0.19!
        Me.Label18.Width = 0.948!
        '
        'TextBox2
        '
        Me.TextBox2.DataField = "EndDate"
        Me.TextBox2.Height = 0.2!
        Me.TextBox2.Left = 3.745!
        Me.TextBox2.MultiLine = False
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.OutputFormat = resources.GetString("TextBox2.OutputFormat")
        Me.TextBox2.Style = "font-weight: bold; text-align: left"
        Me.TextBox2.Tag = ""
        Me.TextBox2.Text = "Period Ending"
        Me.TextBox2.Top = 0.19!
        Me.TextBox2.Width = 1.032!
        '
        'Line12
        '
        Me.Line12.Height = 0.003749847!
        Me.Line12.Left = 3.358!
        Me.Line12.LineWeight = 1.0!
        Me.Line12.Name = "Line12"
        Me.Line12.Top = 4.26825!
        Me.Line12.Width = 1.426834!
        Me.Line12.X1 = 3.358!
        Me.Line12.X2 = 4.784834!
        Me.Line12.Y1 = 4.272!
        Me.Line12.Y2 = 4.26825!
        '
        'lineBeginningSubtotal
        '
        Me.lineBeginningSubtotal.Height = 0.003999949!
        Me.lineBeginningSubtotal.Left = 3.354!
        Me.lineBeginningSubtotal.LineWeight = 1.0!
        Me.lineBeginningSubtotal.Name = "lineBeginningSubtotal"
        Me.lineBeginningSubtotal.Top = 2.526!
        Me.lineBeginningSubtotal.Width = 1.426833!
        Me.lineBeginningSubtotal.X1 = 3.354!
        Me.lineBeginningSubtotal.X2 = 4.780833!
        Me.lineBeginningSubtotal.Y1 = 2.526!
        Me.lineBeginningSubtotal.Y2 = 2.53!
        '
        'lineBeginningTotal
        '
        Me.lineBeginningTotal.Height = 0.0!
        Me.lineBeginningTotal.Left = 3.35!
        Me.lineBeginningTotal.LineWeight = 1.0!
        Me.lineBeginningTotal.Name = "lineBeginningTotal"
        Me.lineBeginningTotal.Top = 2.796!
        Me.lineBeginningTotal.Width = 1.906001!
        Me.lineBeginningTotal.X1 = 3.35!
        Me.lineBeginningTotal.X2 = 5.256001!
        Me.lineBeginningTotal.Y1 = 2.796!
        Me.lineBeginningTotal.Y2 = 2.796!
        '
        'Line15
        '
        Me.Line15.Height = 0.0!
        Me.Line15.Left = 3.358!
        Me.Line15.LineWeight = 1.0!
        Me.Line15.Name = "Line15"
        Me.Line15.Top = 4.528!
        Me.Line15.Width = 1.906001!
        Me.Line15.X1 = 3.358!
        Me.Line15.X2 = 5.264001!
        Me.Line15.Y1 = 4.528!
        Me.Line15.Y2 = 4.528!
        '
        'lblOtherDecreasesTotal
        '
        Me.lblOtherDecreasesTotal.Height = 0.25!
        Me.lblOtherDecreasesTotal.HyperLink = Nothing
        Me.lblOtherDecreasesTotal.Left = 0.7360001!
        Me.lblOtherDecreasesTotal.Name = "lblOtherDecreasesTotal"
        Me.lblOtherDecreasesTotal.Padding = New GrapeCity.ActiveReports.PaddingEx(30, 0, 0, 0)
        Me.lblOtherDecreasesTotal.Style = "font-weight: bold"
        Me.lblOtherDecreasesTotal.Text = "Other Decreases"
        Me.lblOtherDecreasesTotal.Top = 1.786!
        Me.lblOtherDecreasesTotal.Width = 2.614!
        '
        'lblOtherIncreasesTotal
        '
        Me.lblOtherIncreasesTotal.Height = 0.25!
        Me.lblOtherIncreasesTotal.HyperLink = Nothing
        Me.lblOtherIncreasesTotal.Left = 0.7440003!
        Me.lblOtherIncreasesTotal.Name = "lblOtherIncreasesTotal"
        Me.lblOtherIncreasesTotal.Padding = New GrapeCity.ActiveReports.PaddingEx(30, 0, 0, 0)
        Me.lblOtherIncreasesTotal.Style = "font-weight: bold"
        Me.lblOtherIncreasesTotal.Text = "Other Increases"
        Me.lblOtherIncreasesTotal.Top = 2.286001!
        Me.lblOtherIncreasesTotal.Width = 2.614!
        '
        'txtOtherIncreasesTotal
        '
        Me.txtOtherIncreasesTotal.Height = 0.25!
        Me.txtOtherIncreasesTotal.Left = 3.354!
        Me.txtOtherIncreasesTotal.Name = "txtOtherIncreasesTotal"
        Me.txtOtherIncreasesTotal.OutputFormat = resources.GetString("txtOtherIncreasesTotal.OutputFormat")
        Me.txtOtherIncreasesTotal.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 75, 0)
        Me.txtOtherIncreasesTotal.Style = "text-align: right"
        Me.txtOtherIncreasesTotal.Tag = ""
        Me.txtOtherIncreasesTotal.Text = "Other Increases"
        Me.txtOtherIncreasesTotal.Top = 2.286001!
        Me.txtOtherIncreasesTotal.Width = 2.406!
        '
        'txtOtherDecreasesTotal
        '
        Me.txtOtherDecreasesTotal.Height = 0.25!
        Me.txtOtherDecreasesTotal.Left = 3.35!
        Me.txtOtherDecreasesTotal.Name = "txtOtherDecreasesTotal"
        Me.txtOtherDecreasesTotal.OutputFormat = resources.GetString("txtOtherDecreasesTotal.OutputFormat")
        Me.txtOtherDecreasesTotal.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 75, 0)
        Me.txtOtherDecreasesTotal.Style = "text-align: right"
        Me.txtOtherDecreasesTotal.Tag = ""
        Me.txtOtherDecreasesTotal.Text = "Other Decreases"
        Me.txtOtherDecreasesTotal.Top = 1.786!
        Me.txtOtherDecreasesTotal.Width = 2.406!
        '
        'txtClearedOpeningTransactionsSummary
        '
        Me.txtClearedOpeningTransactionsSummary.Height = 0.25!
        Me.txtClearedOpeningTransactionsSummary.Left = 3.35!
        Me.txtClearedOpeningTransactionsSummary.Name = "txtClearedOpeningTransactionsSummary"
        Me.txtClearedOpeningTransactionsSummary.OutputFormat = resources.GetString("txtClearedOpeningTransactionsSummary.OutputFormat")
        Me.txtClearedOpeningTransactionsSummary.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 75, 0)
        Me.txtClearedOpeningTransactionsSummary.Style = "text-align: right"
        Me.txtClearedOpeningTransactionsSummary.Tag = ""
        Me.txtClearedOpeningTransactionsSummary.Text = "Cleared Opening Transactions"
        Me.txtClearedOpeningTransactionsSummary.Top = 1.034!
        Me.txtClearedOpeningTransactionsSummary.Width = 2.406!
        '
        'lblClearedOpeningTransactionsSummary
        '
        Me.lblClearedOpeningTransactionsSummary.Height = 0.25!
        Me.lblClearedOpeningTransactionsSummary.HyperLink = Nothing
        Me.lblClearedOpeningTransactionsSummary.Left = 0.7360001!
        Me.lblClearedOpeningTransactionsSummary.Name = "lblClearedOpeningTransactionsSummary"
        Me.lblClearedOpeningTransactionsSummary.Padding = New GrapeCity.ActiveReports.PaddingEx(30, 0, 0, 0)
        Me.lblClearedOpeningTransactionsSummary.Style = "font-weight: bold"
        Me.lblClearedOpeningTransactionsSummary.Text = "Cleared Opening Transactions"
        Me.lblClearedOpeningTransactionsSummary.Top = 1.034!
        Me.lblClearedOpeningTransactionsSummary.Width = 2.614!
        '
        'lblUnclearedOpeningTransactionsSummary
        '
        Me.lblUnclearedOpeningTransactionsSummary.Height = 0.25!
        Me.lblUnclearedOpeningTransactionsSummary.HyperLink = Nothing
        Me.lblUnclearedOpeningTransactionsSummary.Left = 0.7359999!
        Me.lblUnclearedOpeningTransactionsSummary.Name = "lblUnclearedOpeningTransactionsSummary"
        Me.lblUnclearedOpeningTransactionsSummary.Padding = New GrapeCity.ActiveReports.PaddingEx(30, 0, 0, 0)
        Me.lblUnclearedOpeningTransactionsSummary.Style = "font-weight: bold"
        Me.lblUnclearedOpeningTransactionsSummary.Text = "Uncleared Opening Transactions"
        Me.lblUnclearedOpeningTransactionsSummary.Top = 1.286!
        Me.lblUnclearedOpeningTransactionsSummary.Width = 2.614!
        '
        'txtUnclearedOpeningTransactionsSummary
        '
        Me.txtUnclearedOpeningTransactionsSummary.Height = 0.25!
        Me.txtUnclearedOpeningTransactionsSummary.Left = 3.35!
        Me.txtUnclearedOpeningTransactionsSummary.Name = "txtUnclearedOpeningTransactionsSummary"
        Me.txtUnclearedOpeningTransactionsSummary.OutputFormat = resources.GetString("txtUnclearedOpeningTransactionsSummary.OutputFormat")
        Me.txtUnclearedOpeningTransactionsSummary.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 75, 0)
        Me.txtUnclearedOpeningTransactionsSummary.Style = "text-align: right"
        Me.txtUnclearedOpeningTransactionsSummary.Tag = ""
        Me.txtUnclearedOpeningTransactionsSummary.Text = "Uncleared Opening Transactions"
        Me.txtUnclearedOpeningTransactionsSummary.Top = 1.286!
        Me.txtUnclearedOpeningTransactionsSummary.Width = 2.406!
        '
        'lblRemainingOpeningTransactionsSummary
        '
        Me.lblRemainingOpeningTransactionsSummary.Height = 0.25!
        Me.lblRemainingOpeningTransactionsSummary.HyperLink = Nothing
        Me.lblRemainingOpeningTransactionsSummary.Left = 0.7360003!
        Me.lblRemainingOpeningTransactionsSummary.Name = "lblRemainingOpeningTransactionsSummary"
        Me.lblRemainingOpeningTransactionsSummary.Padding = New GrapeCity.ActiveReports.PaddingEx(30, 0, 0, 0)
        Me.lblRemainingOpeningTransactionsSummary.Style = "font-weight: bold"
        Me.lblRemainingOpeningTransactionsSummary.Text = "Remaining Opening Transactions"
        Me.lblRemainingOpeningTransactionsSummary.Top = 4.018!
        Me.lblRemainingOpeningTransactionsSummary.Width = 2.614!
        '
        'txtRemainingOpeningTransactionsSummary
        '
        Me.txtRemainingOpeningTransactionsSummary.Height = 0.25!
        Me.txtRemainingOpeningTransactionsSummary.Left = 3.35!
        Me.txtRemainingOpeningTransactionsSummary.Name = "txtRemainingOpeningTransactionsSummary"
        Me.txtRemainingOpeningTransactionsSummary.OutputFormat = resources.GetString("txtRemainingOpeningTransactionsSummary.OutputFormat")
        Me.txtRemainingOpeningTransactionsSummary.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 75, 0)
        Me.txtRemainingOpeningTransactionsSummary.Style = "text-align: right"
        Me.txtRemainingOpeningTransactionsSummary.Tag = ""
        Me.txtRemainingOpeningTransactionsSummary.Text = "Opening Transactions"
        Me.txtRemainingOpeningTransactionsSummary.Top = 4.018!
        Me.txtRemainingOpeningTransactionsSummary.Width = 2.406!
        '
        'SummaryFooter
        '
        Me.SummaryFooter.Height = 0.0!
        Me.SummaryFooter.Name = "SummaryFooter"
        '
        'rptGLAcctRecHeader
        '
        Me.MasterReport = False
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.25!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.SummaryHeader)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.SummaryFooter)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal; font" &
            "-size: 10pt; color: Black", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: italic", "Head" &
            "ing2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblClearedDecreases, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblClearedIncreases, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblUnclearedTransactions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblUnclearedDecreases, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblUnclearedIncreases, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBeginningBalanceDetail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTotalClearedDetail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBankBalanceDetail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblBankBalanceDetail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClearedTotalDetail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblUnclearedTotalDetail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnclearedTotalDetail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblBookBalanceDetail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBookBalanceDetail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblOtherIncreases, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOtherIncreases, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOtherDecreases, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblOtherDecreases, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblClearedOpeningTransactions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnclearedOpeningTransactions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClearedOpeningTransactions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblUnclearedOpeningTransactions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblRemainingOpeningTransactions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRemainingOpeningTransactions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAccount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblClearedDecreasesTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblClearedIncreasesTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBeginningBalanceSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClearedDecreasesTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClearedIncreasesTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblClearedTotalSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClearedTotalSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblUnclearedDecreasesTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblUnclearedIncreasesTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBankBalanceSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnclearedDecreasesTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnclearedIncreasesTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnclearedTotalSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBookBalanceSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblOtherDecreasesTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblOtherIncreasesTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOtherIncreasesTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOtherDecreasesTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClearedOpeningTransactionsSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblClearedOpeningTransactionsSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblUnclearedOpeningTransactionsSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnclearedOpeningTransactionsSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblRemainingOpeningTransactionsSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRemainingOpeningTransactionsSummary, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
End Class
