Namespace Reports.StandardReports
Partial Class rptProjectCostDetail

    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
    Private txtGroupHeader As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtActualNet As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtActHours As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPlanStart As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTransactionDate As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTask As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtStatus As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtComments As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field48 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTranStatus As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Description1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblGroupBudget As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtReportNet As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTotalGross As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTotalBilled As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtRemaining As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field53 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private WithEvents lblGroupRemaining As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGroupRemainingQ As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGroupBudgetQ As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGroupBudgetN As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGroupBudgetG As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGroupRemainingN As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGroupRemainingG As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtUniqueAutoNbr As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Line1 As GrapeCity.ActiveReports.SectionReportModel.Line
    Private WithEvents txtGroupNet As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Field50 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Field51 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TotalCost1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TotalCost2 As GrapeCity.ActiveReports.SectionReportModel.TextBox

    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptProjectCostDetail))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtActualNet = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtActHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPlanStart = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTransactionDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTask = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtStatus = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtComments = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field48 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTranStatus = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Description1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUniqueAutoNbr = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.txtReportNet = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalGross = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalBilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtRemaining = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field53 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtGroupHeader = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtGroupNet = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field50 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field51 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TotalCost1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblGroupBudget = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblGroupRemaining = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGroupRemainingQ = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGroupBudgetQ = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGroupBudgetN = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGroupBudgetG = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGroupRemainingN = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGroupRemainingG = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TotalCost2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtActualNet, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPlanStart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTransactionDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTask, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtComments, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field48, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTranStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Description1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUniqueAutoNbr, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtReportNet, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalGross, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalBilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRemaining, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field53, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGroupHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGroupNet, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field50, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field51, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TotalCost1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblGroupBudget, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblGroupRemaining, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGroupRemainingQ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGroupBudgetQ, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGroupBudgetN, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGroupBudgetG, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGroupRemainingN, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGroupRemainingG, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TotalCost2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtActualNet, Me.txtActHours, Me.txtPerc, Me.txtPlanStart, Me.txtTransactionDate, Me.txtTask, Me.txtStatus, Me.txtComments, Me.Field48, Me.txtTranStatus, Me.Description1, Me.txtUniqueAutoNbr})
        Me.Detail.Height = 0.2916667!
        Me.Detail.Name = "Detail"
        '
        'txtActualNet
        '
        Me.txtActualNet.DataField = "TotalCost"
        Me.txtActualNet.Height = 0.125!
        Me.txtActualNet.Left = 5.45!
        Me.txtActualNet.Name = "txtActualNet"
        Me.txtActualNet.OutputFormat = "n"
        Me.txtActualNet.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
        Me.txtActualNet.Tag = "detail"
        Me.txtActualNet.Text = "Net Cost"
        Me.txtActualNet.Top = 0!
        Me.txtActualNet.Width = 0.8!
        '
        'txtActHours
        '
        Me.txtActHours.DataField = "BillableCost"
        Me.txtActHours.Height = 0.125!
        Me.txtActHours.Left = 6.25!
        Me.txtActHours.Name = "txtActHours"
        Me.txtActHours.OutputFormat = "n"
        Me.txtActHours.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtActHours.Tag = "detail"
        Me.txtActHours.Text = "Act Hours"
        Me.txtActHours.Top = 0!
        Me.txtActHours.Width = 0.8!
        '
        'txtPerc
        '
        Me.txtPerc.DataField = "AmountBilled"
        Me.txtPerc.Height = 0.125!
        Me.txtPerc.Left = 7.05!
        Me.txtPerc.Name = "txtPerc"
        Me.txtPerc.OutputFormat = "n"
        Me.txtPerc.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
        Me.txtPerc.Tag = "detail"
        Me.txtPerc.Text = "Billed"
        Me.txtPerc.Top = 0!
        Me.txtPerc.Width = 0.8!
        '
        'txtPlanStart
        '
        Me.txtPlanStart.DataField = "Quantity"
        Me.txtPlanStart.Height = 0.125!
        Me.txtPlanStart.Left = 4.65!
        Me.txtPlanStart.Name = "txtPlanStart"
        Me.txtPlanStart.OutputFormat = ""
        Me.txtPlanStart.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtPlanStart.Tag = "detail"
        Me.txtPlanStart.Text = "Quantity"
        Me.txtPlanStart.Top = 0!
        Me.txtPlanStart.Width = 0.8!
        '
        'txtTransactionDate
        '
        Me.txtTransactionDate.Height = 0.125!
        Me.txtTransactionDate.Left = 2.15!
        Me.txtTransactionDate.Name = "txtTransactionDate"
        Me.txtTransactionDate.OutputFormat = ""
        Me.txtTransactionDate.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
        Me.txtTransactionDate.Tag = "detail"
        Me.txtTransactionDate.Text = "Date"
        Me.txtTransactionDate.Top = 0!
        Me.txtTransactionDate.Width = 0.8!
        '
        'txtTask
        '
        Me.txtTask.DataField = "TaskID"
        Me.txtTask.Height = 0.125!
        Me.txtTask.Left = 0!
        Me.txtTask.Name = "txtTask"
        Me.txtTask.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
        Me.txtTask.Tag = "detail"
        Me.txtTask.Text = "Task"
        Me.txtTask.Top = 0!
        Me.txtTask.Width = 0.55!
        '
        'txtStatus
        '
        Me.txtStatus.Height = 0.125!
        Me.txtStatus.Left = 0.55!
        Me.txtStatus.Name = "txtStatus"
        Me.txtStatus.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
        Me.txtStatus.Tag = "detail"
        Me.txtStatus.Text = "Type"
        Me.txtStatus.Top = 0!
        Me.txtStatus.Width = 0.8!
        '
        'txtComments
        '
        Me.txtComments.DataField = "Description"
        Me.txtComments.Height = 0.125!
        Me.txtComments.Left = 2.95!
        Me.txtComments.Name = "txtComments"
        Me.txtComments.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtComments.Tag = "detail"
        Me.txtComments.Text = "Descripton"
        Me.txtComments.Top = 0!
        Me.txtComments.Width = 1.7!
        '
        'Field48
        '
        Me.Field48.DataField = "BillingInvoiceNumber"
        Me.Field48.Height = 0.125!
        Me.Field48.Left = 8.0!
        Me.Field48.Name = "Field48"
        Me.Field48.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
        Me.Field48.Tag = "detail"
        Me.Field48.Text = "Invoice Number"
        Me.Field48.Top = 0!
        Me.Field48.Width = 1.0!
        '
        'txtTranStatus
        '
        Me.txtTranStatus.DataField = "BillingStatus"
        Me.txtTranStatus.Height = 0.125!
        Me.txtTranStatus.Left = 9.0!
        Me.txtTranStatus.Name = "txtTranStatus"
        Me.txtTranStatus.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
        Me.txtTranStatus.Tag = "detail"
        Me.txtTranStatus.Text = "Status"
        Me.txtTranStatus.Top = 0!
        Me.txtTranStatus.Width = 0.8!
        '
        'Description1
        '
        Me.Description1.CanShrink = True
        Me.Description1.DataField = "Comments"
        Me.Description1.Height = 0.125!
        Me.Description1.Left = 2.95!
        Me.Description1.Name = "Description1"
        Me.Description1.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.Description1.Tag = "detail"
        Me.Description1.Text = Nothing
        Me.Description1.Top = 0.125!
        Me.Description1.Width = 4.9!
        '
        'txtUniqueAutoNbr
        '
        Me.txtUniqueAutoNbr.Height = 0.125!
        Me.txtUniqueAutoNbr.Left = 1.35!
        Me.txtUniqueAutoNbr.Name = "txtUniqueAutoNbr"
        Me.txtUniqueAutoNbr.Style = "font-size: 7pt; text-align: center; white-space: inherit; ddo-char-set: 1; ddo-wrap-mode: inherit"
        Me.txtUniqueAutoNbr.Tag = "detail"
        Me.txtUniqueAutoNbr.Text = "Unique Auto Number"
        Me.txtUniqueAutoNbr.Top = 0!
        Me.txtUniqueAutoNbr.Width = 0.8!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Line1, Me.txtReportNet, Me.txtTotalGross, Me.txtTotalBilled, Me.txtRemaining, Me.Field53, Me.TotalCost2})
        Me.ReportFooter.Height = 0.55!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'Line1
        '
        Me.Line1.Height = 0!
        Me.Line1.Left = 0!
        Me.Line1.LineWeight = 1.0!
        Me.Line1.Name = "Line1"
        Me.Line1.Top = 0.5!
        Me.Line1.Width = 10.5!
        Me.Line1.X1 = 0!
        Me.Line1.X2 = 10.5!
        Me.Line1.Y1 = 0.5!
        Me.Line1.Y2 = 0.5!
        '
        'txtReportNet
        '
        Me.txtReportNet.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtReportNet.DataField = "TotalCost"
        Me.txtReportNet.DistinctField = ""
        Me.txtReportNet.Height = 0.1666667!
        Me.txtReportNet.Left = 5.45!
        Me.txtReportNet.Name = "txtReportNet"
        Me.txtReportNet.OutputFormat = "n"
        Me.txtReportNet.Style = "color: Black; font-size: 7pt; text-align: right; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
        Me.txtReportNet.SummaryGroup = ""
        Me.txtReportNet.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtReportNet.Text = Nothing
        Me.txtReportNet.Top = 0.031!
        Me.txtReportNet.Width = 0.8!
        '
        'txtTotalGross
        '
        Me.txtTotalGross.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalGross.DataField = "BillableCost"
        Me.txtTotalGross.Height = 0.1666667!
        Me.txtTotalGross.Left = 6.25!
        Me.txtTotalGross.Name = "txtTotalGross"
        Me.txtTotalGross.OutputFormat = "n"
        Me.txtTotalGross.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
        Me.txtTotalGross.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtTotalGross.Text = Nothing
        Me.txtTotalGross.Top = 0.031!
        Me.txtTotalGross.Width = 0.8!
        '
        'txtTotalBilled
        '
        Me.txtTotalBilled.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalBilled.DataField = "AmountBilled"
        Me.txtTotalBilled.Height = 0.167!
        Me.txtTotalBilled.Left = 7.05!
        Me.txtTotalBilled.Name = "txtTotalBilled"
        Me.txtTotalBilled.OutputFormat = "n"
        Me.txtTotalBilled.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
        Me.txtTotalBilled.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtTotalBilled.Text = Nothing
        Me.txtTotalBilled.Top = 0.031!
        Me.txtTotalBilled.Width = 0.8!
        '
        'txtRemaining
        '
        Me.txtRemaining.Border.BottomColor = System.Drawing.Color.FromArgb(224, 224, 224)
        Me.txtRemaining.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtRemaining.Height = 0.156!
        Me.txtRemaining.Left = 7.05!
        Me.txtRemaining.Name = "txtRemaining"
        Me.txtRemaining.OutputFormat = "n"
        Me.txtRemaining.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
        Me.txtRemaining.Text = Nothing
        Me.txtRemaining.Top = 0.281!
        Me.txtRemaining.Width = 0.8!
        '
        'Field53
        '
        Me.Field53.Height = 0.15625!
        Me.Field53.Left = 6.25!
        Me.Field53.Name = "Field53"
        Me.Field53.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 2, 0)
        Me.Field53.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.Field53.Text = "Unbilled Amount:"
        Me.Field53.Top = 0.281!
        Me.Field53.Width = 0.7999997!
        '
        'PageHeader
        '
        Me.PageHeader.Height = 0!
        Me.PageHeader.Name = "PageHeader"
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0!
        Me.PageFooter.Name = "PageFooter"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.CanShrink = True
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGroupHeader})
        Me.GroupHeader1.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.FirstDetail
        Me.GroupHeader1.Height = 0.1875!
        Me.GroupHeader1.Name = "GroupHeader1"
        Me.GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.All
        '
        'txtGroupHeader
        '
        Me.txtGroupHeader.DataField = "Description"
        Me.txtGroupHeader.Height = 0.15625!
        Me.txtGroupHeader.Left = 0!
        Me.txtGroupHeader.Name = "txtGroupHeader"
        Me.txtGroupHeader.Style = "font-size: 7pt; font-weight: bold; text-align: left; ddo-char-set: 1"
        Me.txtGroupHeader.Text = Nothing
        Me.txtGroupHeader.Top = 0.03125!
        Me.txtGroupHeader.Width = 4.65!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGroupNet, Me.Field50, Me.Field51, Me.TotalCost1, Me.lblGroupBudget, Me.lblGroupRemaining, Me.txtGroupRemainingQ, Me.txtGroupBudgetQ, Me.txtGroupBudgetN, Me.txtGroupBudgetG, Me.txtGroupRemainingN, Me.txtGroupRemainingG, Me.TextBox1})
        Me.GroupFooter1.Height = 0.8125!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'txtGroupNet
        '
        Me.txtGroupNet.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGroupNet.DataField = "TotalCost"
        Me.txtGroupNet.Height = 0.1666667!
        Me.txtGroupNet.Left = 5.45!
        Me.txtGroupNet.Name = "txtGroupNet"
        Me.txtGroupNet.OutputFormat = "n"
        Me.txtGroupNet.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
        Me.txtGroupNet.SummaryGroup = "GroupHeader1"
        Me.txtGroupNet.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGroupNet.Text = Nothing
        Me.txtGroupNet.Top = 0.03100001!
        Me.txtGroupNet.Width = 0.8!
        '
        'Field50
        '
        Me.Field50.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field50.DataField = "BillableCost"
        Me.Field50.Height = 0.1666667!
        Me.Field50.Left = 6.25!
        Me.Field50.Name = "Field50"
        Me.Field50.OutputFormat = "n"
        Me.Field50.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
        Me.Field50.SummaryGroup = "GroupHeader1"
        Me.Field50.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Field50.Text = Nothing
        Me.Field50.Top = 0.031!
        Me.Field50.Width = 0.8!
        '
        'Field51
        '
        Me.Field51.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field51.DataField = "AmountBilled"
        Me.Field51.DistinctField = ""
        Me.Field51.Height = 0.167!
        Me.Field51.Left = 7.05!
        Me.Field51.Name = "Field51"
        Me.Field51.OutputFormat = "n"
        Me.Field51.Style = "color: Black; font-size: 7pt; text-align: right; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
        Me.Field51.SummaryGroup = "GroupHeader1"
        Me.Field51.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Field51.Text = Nothing
        Me.Field51.Top = 0.031!
        Me.Field51.Width = 0.8!
        '
        'TotalCost1
        '
        Me.TotalCost1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TotalCost1.DataField = "Quantity"
        Me.TotalCost1.Height = 0.1666667!
        Me.TotalCost1.Left = 4.65!
        Me.TotalCost1.Name = "TotalCost1"
        Me.TotalCost1.OutputFormat = "n"
        Me.TotalCost1.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
        Me.TotalCost1.SummaryGroup = "GroupHeader1"
        Me.TotalCost1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TotalCost1.Text = Nothing
        Me.TotalCost1.Top = 0.031!
        Me.TotalCost1.Width = 0.8!
        '
        'lblGroupBudget
        '
        Me.lblGroupBudget.Height = 0.17!
        Me.lblGroupBudget.Left = 2.95!
        Me.lblGroupBudget.Name = "lblGroupBudget"
        Me.lblGroupBudget.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 4, 0)
        Me.lblGroupBudget.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.lblGroupBudget.Text = "Estimate Amounts:"
        Me.lblGroupBudget.Top = 0.198!
        Me.lblGroupBudget.Width = 1.7!
        '
        'lblGroupRemaining
        '
        Me.lblGroupRemaining.Height = 0.17!
        Me.lblGroupRemaining.Left = 2.95!
        Me.lblGroupRemaining.Name = "lblGroupRemaining"
        Me.lblGroupRemaining.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 4, 0)
        Me.lblGroupRemaining.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.lblGroupRemaining.Text = "Remaining:"
        Me.lblGroupRemaining.Top = 0.368!
        Me.lblGroupRemaining.Width = 1.7!
        '
        'txtGroupRemainingQ
        '
        Me.txtGroupRemainingQ.DataField = "GroupRemainingQ"
        Me.txtGroupRemainingQ.Height = 0.17!
        Me.txtGroupRemainingQ.Left = 4.65!
        Me.txtGroupRemainingQ.Name = "txtGroupRemainingQ"
        Me.txtGroupRemainingQ.OutputFormat = "n"
        Me.txtGroupRemainingQ.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
        Me.txtGroupRemainingQ.Text = Nothing
        Me.txtGroupRemainingQ.Top = 0.368!
        Me.txtGroupRemainingQ.Width = 0.8!
        '
        'txtGroupBudgetQ
        '
        Me.txtGroupBudgetQ.DataField = "GroupBudgetQ"
        Me.txtGroupBudgetQ.Height = 0.17!
        Me.txtGroupBudgetQ.Left = 4.65!
        Me.txtGroupBudgetQ.Name = "txtGroupBudgetQ"
        Me.txtGroupBudgetQ.OutputFormat = "n"
        Me.txtGroupBudgetQ.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
        Me.txtGroupBudgetQ.Text = Nothing
        Me.txtGroupBudgetQ.Top = 0.198!
        Me.txtGroupBudgetQ.Width = 0.8!
        '
        'txtGroupBudgetN
        '
        Me.txtGroupBudgetN.DataField = "GroupBudgetN"
        Me.txtGroupBudgetN.Height = 0.17!
        Me.txtGroupBudgetN.Left = 5.45!
        Me.txtGroupBudgetN.Name = "txtGroupBudgetN"
        Me.txtGroupBudgetN.OutputFormat = "n"
        Me.txtGroupBudgetN.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
        Me.txtGroupBudgetN.Text = Nothing
        Me.txtGroupBudgetN.Top = 0.198!
        Me.txtGroupBudgetN.Width = 0.8!
        '
        'txtGroupBudgetG
        '
        Me.txtGroupBudgetG.DataField = "GroupBudgetG"
        Me.txtGroupBudgetG.Height = 0.17!
        Me.txtGroupBudgetG.Left = 6.25!
        Me.txtGroupBudgetG.Name = "txtGroupBudgetG"
        Me.txtGroupBudgetG.OutputFormat = "n"
        Me.txtGroupBudgetG.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
        Me.txtGroupBudgetG.Text = Nothing
        Me.txtGroupBudgetG.Top = 0.198!
        Me.txtGroupBudgetG.Width = 0.8!
        '
        'txtGroupRemainingN
        '
        Me.txtGroupRemainingN.DataField = "GroupRemainingN"
        Me.txtGroupRemainingN.Height = 0.17!
        Me.txtGroupRemainingN.Left = 5.45!
        Me.txtGroupRemainingN.Name = "txtGroupRemainingN"
        Me.txtGroupRemainingN.OutputFormat = "n"
        Me.txtGroupRemainingN.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
        Me.txtGroupRemainingN.Text = Nothing
        Me.txtGroupRemainingN.Top = 0.368!
        Me.txtGroupRemainingN.Width = 0.8!
        '
        'txtGroupRemainingG
        '
        Me.txtGroupRemainingG.DataField = "GroupRemainingG"
        Me.txtGroupRemainingG.Height = 0.17!
        Me.txtGroupRemainingG.Left = 6.25!
        Me.txtGroupRemainingG.Name = "txtGroupRemainingG"
        Me.txtGroupRemainingG.OutputFormat = "n"
        Me.txtGroupRemainingG.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
        Me.txtGroupRemainingG.Text = Nothing
        Me.txtGroupRemainingG.Top = 0.368!
        Me.txtGroupRemainingG.Width = 0.8!
        '
        'TextBox1
        '
        Me.TextBox1.Height = 0.167!
        Me.TextBox1.Left = 2.95!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 4, 0)
        Me.TextBox1.Style = "text-align: right"
        Me.TextBox1.Text = "Total:"
        Me.TextBox1.Top = 0.031!
        Me.TextBox1.Width = 1.7!
        '
        'TotalCost2
        '
        Me.TotalCost2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TotalCost2.DataField = "Quantity"
        Me.TotalCost2.Height = 0.1666667!
        Me.TotalCost2.Left = 4.65!
        Me.TotalCost2.Name = "TotalCost2"
        Me.TotalCost2.OutputFormat = "n"
        Me.TotalCost2.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
        Me.TotalCost2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TotalCost2.Text = Nothing
        Me.TotalCost2.Top = 0.031!
        Me.TotalCost2.Width = 0.8!
        '
        'rptProjectCostDetail
        '
        OleDBDataSource1.ConnectionString = ""
        OleDBDataSource1.SQL = ""
        Me.DataSource = OleDBDataSource1
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 10.5!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtActualNet, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPlanStart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTransactionDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTask, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStatus, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtComments, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field48, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTranStatus, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Description1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUniqueAutoNbr, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtReportNet, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalGross, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalBilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRemaining, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field53, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGroupHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGroupNet, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field50, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field51, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TotalCost1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblGroupBudget, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblGroupRemaining, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGroupRemainingQ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGroupBudgetQ, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGroupBudgetN, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGroupBudgetG, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGroupRemainingN, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGroupRemainingG, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TotalCost2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
    End Sub
End Class
End Namespace
