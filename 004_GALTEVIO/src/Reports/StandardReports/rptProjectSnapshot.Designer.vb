Namespace Reports.StandardReports
Partial Public Class rptProjectSnapshot
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase


    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptProjectSnapshot))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
        Me.TextBox11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label37 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label38 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.VoucherCostWriteOff1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtBudgetHoursPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.ActualHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtActualHoursPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label39 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtRemainingBudgetHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtRemainingBudgetHoursPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label40 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtProjAvgHourlyRate = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label41 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtRealizedAvgHourlyRate = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox14 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox15 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label42 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtBudgetFromApprovedEstimates = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtBudgetFromApprovedEstimatesPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label43 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtBudgetFromApprovedChangeOrders = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtBudgetFromApprovedChangeOrdersPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label44 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtTotalApprovedBudget = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTotalApprovedBudgetPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label45 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtTotalActualBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTotalActualBillablePct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label46 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtRemainingBudgetAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtRemainingBudgetAmountPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox16 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label47 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label48 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label49 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.TextBox18 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtRemainingToBill = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtOpenUnappliedAdvBillPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTotalStdBillingPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label51 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtTotalAmountBilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtRemainingToBillPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox28 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox29 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox32 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label16 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.TextBox33 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTotalAmountBilledPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtFutureAllocatedHoursPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label17 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.TextBox30 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtAllocatedHoursPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label15 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.TextBox31 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTotalAdvBillingPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
        Me.Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtConditions = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label52 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label53 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label54 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtProjectNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtStatus = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtBillingStatus = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtClient = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblClient = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
        Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Me.Field32 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label20 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label21 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.eLaborGross = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label22 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.EstimateExpenseNet1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label23 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtProjProfit = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtProjProfitPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label24 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtWIPLabor = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label25 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label26 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.TextBox6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTotBillableAmt = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label27 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label29 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtTotalAmtBilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtIndirectExpNet = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtRevenuePct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtVALLELORPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label30 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtProjectGrossProfit = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtInsideExpenseCostPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label31 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label32 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.UnbilledLabor3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtExpensesDirectPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtProjectNetProfit = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtNetProfitPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label33 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label34 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label35 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.LaborNet1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.LaborNet2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.InsideCostWriteOff = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtLaborWriteOffGrossPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtOutsideCostsWriteOffPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtInsideCostWriteOff = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label36 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtTotalWriteOff = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTotalWriteOffPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label55 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtAccruedExpNet = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtOutsideCostsPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label56 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.WIPVoucherAssetAccountAmount1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTotalWIP = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label57 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label58 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.InsideCostsNetApproved1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtInsideLaborCostPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.TextBox = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtOperatingProfitPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.TextBox19 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtOtherIncomePct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.TextBox22 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtOtherExpensePct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label3 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtEstimatedVALLELOR = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtEstimatedVallelorPct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label5 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label7 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label8 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label9 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label10 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label11 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox21 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox23 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox24 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox25 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox26 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox27 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label12 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label13 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label14 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtRealizedAvgHourlyRate2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtRealizedAvgHourlyCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtRealizedAvgHourlyMargin = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label37, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label38, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.VoucherCostWriteOff1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBudgetHoursPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ActualHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActualHoursPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label39, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRemainingBudgetHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRemainingBudgetHoursPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label40, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProjAvgHourlyRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label41, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRealizedAvgHourlyRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label42, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBudgetFromApprovedEstimates, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBudgetFromApprovedEstimatesPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label43, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBudgetFromApprovedChangeOrders, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBudgetFromApprovedChangeOrdersPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label44, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalApprovedBudget, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalApprovedBudgetPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label45, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalActualBillable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalActualBillablePct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label46, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRemainingBudgetAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRemainingBudgetAmountPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label47, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label48, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label49, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRemainingToBill, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOpenUnappliedAdvBillPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalStdBillingPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label51, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalAmountBilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRemainingToBillPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox28, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox29, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox32, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox33, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalAmountBilledPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFutureAllocatedHoursPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox30, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAllocatedHoursPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox31, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalAdvBillingPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label52, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label53, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label54, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProjectNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBillingStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClient, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblClient, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field32, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label21, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.eLaborGross, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label22, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.EstimateExpenseNet1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label23, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProjProfit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProjProfitPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label24, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtWIPLabor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label25, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label26, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotBillableAmt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label27, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label29, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalAmtBilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtIndirectExpNet, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRevenuePct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtVALLELORPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label30, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProjectGrossProfit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInsideExpenseCostPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label31, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label32, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UnbilledLabor3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtExpensesDirectPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProjectNetProfit, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNetProfitPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label33, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label34, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label35, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LaborNet1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LaborNet2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InsideCostWriteOff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLaborWriteOffGrossPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOutsideCostsWriteOffPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInsideCostWriteOff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label36, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalWriteOff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalWriteOffPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label55, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAccruedExpNet, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOutsideCostsPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label56, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WIPVoucherAssetAccountAmount1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalWIP, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label57, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label58, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InsideCostsNetApproved1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInsideLaborCostPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOperatingProfitPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOtherIncomePct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox22, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOtherExpensePct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstimatedVALLELOR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstimatedVallelorPct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox21, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox23, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox24, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox25, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox26, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox27, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRealizedAvgHourlyRate2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRealizedAvgHourlyCost, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRealizedAvgHourlyMargin, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox11, Me.TextBox12, Me.TextBox13, Me.Label37, Me.Label38, Me.VoucherCostWriteOff1, Me.txtBudgetHoursPct, Me.ActualHours, Me.txtActualHoursPct, Me.Label39, Me.txtRemainingBudgetHours, Me.txtRemainingBudgetHoursPct, Me.Label40, Me.txtProjAvgHourlyRate, Me.Label41, Me.txtRealizedAvgHourlyRate, Me.TextBox14, Me.TextBox15, Me.Label42, Me.txtBudgetFromApprovedEstimates, Me.txtBudgetFromApprovedEstimatesPct, Me.Label43, Me.txtBudgetFromApprovedChangeOrders, Me.txtBudgetFromApprovedChangeOrdersPct, Me.Label44, Me.txtTotalApprovedBudget, Me.txtTotalApprovedBudgetPct, Me.Label45, Me.txtTotalActualBillable, Me.txtTotalActualBillablePct, Me.Label46, Me.txtRemainingBudgetAmount, Me.txtRemainingBudgetAmountPct, Me.TextBox16, Me.TextBox17, Me.Label47, Me.Label48, Me.Label49, Me.TextBox18, Me.TextBox20, Me.txtRemainingToBill, Me.txtOpenUnappliedAdvBillPct, Me.txtTotalStdBillingPct, Me.Label51, Me.txtTotalAmountBilled, Me.txtRemainingToBillPct, Me.TextBox28, Me.TextBox29, Me.TextBox32, Me.Label16, Me.TextBox33, Me.txtTotalAmountBilledPct, Me.txtFutureAllocatedHoursPct, Me.Label17, Me.TextBox30, Me.txtAllocatedHoursPct, Me.Label15, Me.TextBox31, Me.txtTotalAdvBillingPct})
        Me.Detail.Height = 4.910419!
        Me.Detail.Name = "Detail"
        '
        'TextBox11
        '
        Me.TextBox11.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox11.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox11.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox11.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox11.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox11.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox11.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox11.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox11.Height = 0.15625!
        Me.TextBox11.Left = 0.084375!
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.Style = "background-color: Black; color: White; font-size: 9pt; font-weight: bold; text-al" & _
            "ign: left; vertical-align: middle; ddo-char-set: 0"
        Me.TextBox11.Text = "Summary Information"
        Me.TextBox11.Top = 0.084375!
        Me.TextBox11.Width = 7.275!
        '
        'TextBox12
        '
        Me.TextBox12.Height = 0.15625!
        Me.TextBox12.Left = 0.1!
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.Style = "background-color: LightGrey; font-size: 8pt; font-weight: bold; text-align: left;" & _
            " vertical-align: middle; ddo-char-set: 0"
        Me.TextBox12.Text = "Hours Summary to date"
        Me.TextBox12.Top = 0.3125!
        Me.TextBox12.Width = 6.28125!
        '
        'TextBox13
        '
        Me.TextBox13.Height = 0.15625!
        Me.TextBox13.Left = 6.328125!
        Me.TextBox13.Name = "TextBox13"
        Me.TextBox13.Style = "background-color: LightGrey; font-size: 8pt; font-weight: bold; text-align: right" & _
            "; vertical-align: middle; ddo-char-set: 0"
        Me.TextBox13.Text = "%"
        Me.TextBox13.Top = 0.3125!
        Me.TextBox13.Width = 1.0!
        '
        'Label37
        '
        Me.Label37.Height = 0.1875!
        Me.Label37.HyperLink = Nothing
        Me.Label37.Left = 0.125!
        Me.Label37.Name = "Label37"
        Me.Label37.Style = "font-size: 8pt"
        Me.Label37.Text = "Total Budgeted Hours"
        Me.Label37.Top = 0.53125!
        Me.Label37.Width = 4.62!
        '
        'Label38
        '
        Me.Label38.Height = 0.1875!
        Me.Label38.HyperLink = Nothing
        Me.Label38.Left = 0.125!
        Me.Label38.Name = "Label38"
        Me.Label38.Style = "font-size: 8pt"
        Me.Label38.Text = "Less Total Actual Hours"
        Me.Label38.Top = 0.78125!
        Me.Label38.Width = 4.625!
        '
        'VoucherCostWriteOff1
        '
        Me.VoucherCostWriteOff1.DataField = "BudgetHours"
        Me.VoucherCostWriteOff1.Height = 0.1875!
        Me.VoucherCostWriteOff1.Left = 4.75!
        Me.VoucherCostWriteOff1.Name = "VoucherCostWriteOff1"
        Me.VoucherCostWriteOff1.OutputFormat = "n"
        Me.VoucherCostWriteOff1.Style = "font-size: 8pt; text-align: right"
        Me.VoucherCostWriteOff1.Text = Nothing
        Me.VoucherCostWriteOff1.Top = 0.53125!
        Me.VoucherCostWriteOff1.Width = 1.6875!
        '
        'txtBudgetHoursPct
        '
        Me.txtBudgetHoursPct.Height = 0.1875!
        Me.txtBudgetHoursPct.Left = 6.4375!
        Me.txtBudgetHoursPct.Name = "txtBudgetHoursPct"
        Me.txtBudgetHoursPct.OutputFormat = "n"
        Me.txtBudgetHoursPct.Style = "font-size: 8pt; text-align: right"
        Me.txtBudgetHoursPct.Text = Nothing
        Me.txtBudgetHoursPct.Top = 0.53125!
        Me.txtBudgetHoursPct.Width = 0.875!
        '
        'ActualHours
        '
        Me.ActualHours.DataField = "ActualHours"
        Me.ActualHours.Height = 0.1875!
        Me.ActualHours.Left = 4.75!
        Me.ActualHours.Name = "ActualHours"
        Me.ActualHours.OutputFormat = "n"
        Me.ActualHours.Style = "font-size: 8pt; text-align: right"
        Me.ActualHours.Text = Nothing
        Me.ActualHours.Top = 0.78125!
        Me.ActualHours.Width = 1.6875!
        '
        'txtActualHoursPct
        '
        Me.txtActualHoursPct.Height = 0.1875!
        Me.txtActualHoursPct.Left = 6.4375!
        Me.txtActualHoursPct.Name = "txtActualHoursPct"
        Me.txtActualHoursPct.OutputFormat = "n"
        Me.txtActualHoursPct.Style = "font-size: 8pt; text-align: right"
        Me.txtActualHoursPct.Text = Nothing
        Me.txtActualHoursPct.Top = 0.78125!
        Me.txtActualHoursPct.Width = 0.875!
        '
        'Label39
        '
        Me.Label39.Height = 0.1875!
        Me.Label39.HyperLink = Nothing
        Me.Label39.Left = 0.125!
        Me.Label39.Name = "Label39"
        Me.Label39.Style = "font-size: 8pt; font-style: italic"
        Me.Label39.Text = "Remaining Budgeted Hours"
        Me.Label39.Top = 1.03125!
        Me.Label39.Width = 4.625!
        '
        'txtRemainingBudgetHours
        '
        Me.txtRemainingBudgetHours.Height = 0.1875!
        Me.txtRemainingBudgetHours.Left = 4.75!
        Me.txtRemainingBudgetHours.Name = "txtRemainingBudgetHours"
        Me.txtRemainingBudgetHours.OutputFormat = "n"
        Me.txtRemainingBudgetHours.Style = "font-size: 8pt; font-style: italic; text-align: right"
        Me.txtRemainingBudgetHours.Text = Nothing
        Me.txtRemainingBudgetHours.Top = 1.03125!
        Me.txtRemainingBudgetHours.Width = 1.6875!
        '
        'txtRemainingBudgetHoursPct
        '
        Me.txtRemainingBudgetHoursPct.Height = 0.1875!
        Me.txtRemainingBudgetHoursPct.Left = 6.4375!
        Me.txtRemainingBudgetHoursPct.Name = "txtRemainingBudgetHoursPct"
        Me.txtRemainingBudgetHoursPct.OutputFormat = "n"
        Me.txtRemainingBudgetHoursPct.Style = "font-size: 8pt; font-style: italic; text-align: right"
        Me.txtRemainingBudgetHoursPct.Text = Nothing
        Me.txtRemainingBudgetHoursPct.Top = 1.03125!
        Me.txtRemainingBudgetHoursPct.Width = 0.875!
        '
        'Label40
        '
        Me.Label40.Height = 0.1875!
        Me.Label40.HyperLink = Nothing
        Me.Label40.Left = 0.125!
        Me.Label40.Name = "Label40"
        Me.Label40.Style = "font-size: 8pt"
        Me.Label40.Text = "Projected Avg. Hourly Rate"
        Me.Label40.Top = 1.28125!
        Me.Label40.Width = 4.625!
        '
        'txtProjAvgHourlyRate
        '
        Me.txtProjAvgHourlyRate.Height = 0.1875!
        Me.txtProjAvgHourlyRate.Left = 4.75!
        Me.txtProjAvgHourlyRate.Name = "txtProjAvgHourlyRate"
        Me.txtProjAvgHourlyRate.OutputFormat = "n"
        Me.txtProjAvgHourlyRate.Style = "font-size: 8pt; text-align: right"
        Me.txtProjAvgHourlyRate.Text = Nothing
        Me.txtProjAvgHourlyRate.Top = 1.28125!
        Me.txtProjAvgHourlyRate.Width = 1.6875!
        '
        'Label41
        '
        Me.Label41.Height = 0.1875!
        Me.Label41.HyperLink = Nothing
        Me.Label41.Left = 0.125!
        Me.Label41.Name = "Label41"
        Me.Label41.Style = "font-size: 8pt"
        Me.Label41.Text = "Realized Avg. Hourly Rate"
        Me.Label41.Top = 1.53125!
        Me.Label41.Width = 4.625!
        '
        'txtRealizedAvgHourlyRate
        '
        Me.txtRealizedAvgHourlyRate.Height = 0.1875!
        Me.txtRealizedAvgHourlyRate.Left = 4.75!
        Me.txtRealizedAvgHourlyRate.Name = "txtRealizedAvgHourlyRate"
        Me.txtRealizedAvgHourlyRate.OutputFormat = "n"
        Me.txtRealizedAvgHourlyRate.Style = "font-size: 8pt; text-align: right"
        Me.txtRealizedAvgHourlyRate.Text = Nothing
        Me.txtRealizedAvgHourlyRate.Top = 1.53125!
        Me.txtRealizedAvgHourlyRate.Width = 1.6875!
        '
        'TextBox14
        '
        Me.TextBox14.Height = 0.15625!
        Me.TextBox14.Left = 0.124!
        Me.TextBox14.Name = "TextBox14"
        Me.TextBox14.Style = "background-color: LightGrey; font-size: 8pt; font-weight: bold; text-align: left;" & _
            " vertical-align: middle; ddo-char-set: 0"
        Me.TextBox14.Text = "Amount Summary"
        Me.TextBox14.Top = 2.284!
        Me.TextBox14.Width = 6.28125!
        '
        'TextBox15
        '
        Me.TextBox15.Height = 0.15625!
        Me.TextBox15.Left = 6.31275!
        Me.TextBox15.Name = "TextBox15"
        Me.TextBox15.Style = "background-color: LightGrey; font-size: 8pt; font-weight: bold; text-align: right" & _
            "; vertical-align: middle; ddo-char-set: 0"
        Me.TextBox15.Text = "%"
        Me.TextBox15.Top = 2.284!
        Me.TextBox15.Width = 1.0!
        '
        'Label42
        '
        Me.Label42.Height = 0.1875!
        Me.Label42.HyperLink = Nothing
        Me.Label42.Left = 0.125!
        Me.Label42.Name = "Label42"
        Me.Label42.Style = "font-size: 8pt"
        Me.Label42.Text = "Budget from Approved Estimates"
        Me.Label42.Top = 2.502!
        Me.Label42.Width = 4.625!
        '
        'txtBudgetFromApprovedEstimates
        '
        Me.txtBudgetFromApprovedEstimates.DataField = "OriginalTotalBudget"
        Me.txtBudgetFromApprovedEstimates.Height = 0.1875!
        Me.txtBudgetFromApprovedEstimates.Left = 4.743751!
        Me.txtBudgetFromApprovedEstimates.Name = "txtBudgetFromApprovedEstimates"
        Me.txtBudgetFromApprovedEstimates.OutputFormat = "n"
        Me.txtBudgetFromApprovedEstimates.Style = "font-size: 8pt; text-align: right"
        Me.txtBudgetFromApprovedEstimates.Text = Nothing
        Me.txtBudgetFromApprovedEstimates.Top = 2.50225!
        Me.txtBudgetFromApprovedEstimates.Width = 1.6875!
        '
        'txtBudgetFromApprovedEstimatesPct
        '
        Me.txtBudgetFromApprovedEstimatesPct.Height = 0.1875!
        Me.txtBudgetFromApprovedEstimatesPct.Left = 6.43775!
        Me.txtBudgetFromApprovedEstimatesPct.Name = "txtBudgetFromApprovedEstimatesPct"
        Me.txtBudgetFromApprovedEstimatesPct.OutputFormat = "n"
        Me.txtBudgetFromApprovedEstimatesPct.Style = "font-size: 8pt; text-align: right"
        Me.txtBudgetFromApprovedEstimatesPct.Text = Nothing
        Me.txtBudgetFromApprovedEstimatesPct.Top = 2.50225!
        Me.txtBudgetFromApprovedEstimatesPct.Width = 0.875!
        '
        'Label43
        '
        Me.Label43.Height = 0.1875!
        Me.Label43.HyperLink = Nothing
        Me.Label43.Left = 0.125!
        Me.Label43.Name = "Label43"
        Me.Label43.Style = "font-size: 8pt"
        Me.Label43.Text = "Budget from Approved Change Orders"
        Me.Label43.Top = 2.72075!
        Me.Label43.Width = 4.625!
        '
        'txtBudgetFromApprovedChangeOrders
        '
        Me.txtBudgetFromApprovedChangeOrders.DataField = "COTotalBudget"
        Me.txtBudgetFromApprovedChangeOrders.Height = 0.1875!
        Me.txtBudgetFromApprovedChangeOrders.Left = 4.75!
        Me.txtBudgetFromApprovedChangeOrders.Name = "txtBudgetFromApprovedChangeOrders"
        Me.txtBudgetFromApprovedChangeOrders.OutputFormat = "n"
        Me.txtBudgetFromApprovedChangeOrders.Style = "font-size: 8pt; text-align: right"
        Me.txtBudgetFromApprovedChangeOrders.Text = Nothing
        Me.txtBudgetFromApprovedChangeOrders.Top = 2.72075!
        Me.txtBudgetFromApprovedChangeOrders.Width = 1.6875!
        '
        'txtBudgetFromApprovedChangeOrdersPct
        '
        Me.txtBudgetFromApprovedChangeOrdersPct.Height = 0.1875!
        Me.txtBudgetFromApprovedChangeOrdersPct.Left = 6.4375!
        Me.txtBudgetFromApprovedChangeOrdersPct.Name = "txtBudgetFromApprovedChangeOrdersPct"
        Me.txtBudgetFromApprovedChangeOrdersPct.OutputFormat = "n"
        Me.txtBudgetFromApprovedChangeOrdersPct.Style = "font-size: 8pt; text-align: right"
        Me.txtBudgetFromApprovedChangeOrdersPct.Text = Nothing
        Me.txtBudgetFromApprovedChangeOrdersPct.Top = 2.72075!
        Me.txtBudgetFromApprovedChangeOrdersPct.Width = 0.875!
        '
        'Label44
        '
        Me.Label44.Height = 0.1875!
        Me.Label44.HyperLink = Nothing
        Me.Label44.Left = 0.125!
        Me.Label44.Name = "Label44"
        Me.Label44.Style = "font-size: 8pt; font-style: italic"
        Me.Label44.Text = "Total Approved Budget"
        Me.Label44.Top = 2.9395!
        Me.Label44.Width = 4.625!
        '
        'txtTotalApprovedBudget
        '
        Me.txtTotalApprovedBudget.DataField = "CurrentTotalBudget"
        Me.txtTotalApprovedBudget.Height = 0.1875!
        Me.txtTotalApprovedBudget.Left = 4.75!
        Me.txtTotalApprovedBudget.Name = "txtTotalApprovedBudget"
        Me.txtTotalApprovedBudget.OutputFormat = "n"
        Me.txtTotalApprovedBudget.Style = "font-size: 8pt; font-style: italic; text-align: right"
        Me.txtTotalApprovedBudget.Text = Nothing
        Me.txtTotalApprovedBudget.Top = 2.9395!
        Me.txtTotalApprovedBudget.Width = 1.6875!
        '
        'txtTotalApprovedBudgetPct
        '
        Me.txtTotalApprovedBudgetPct.Height = 0.1875!
        Me.txtTotalApprovedBudgetPct.Left = 6.4375!
        Me.txtTotalApprovedBudgetPct.Name = "txtTotalApprovedBudgetPct"
        Me.txtTotalApprovedBudgetPct.OutputFormat = "n"
        Me.txtTotalApprovedBudgetPct.Style = "font-size: 8pt; font-style: italic; text-align: right"
        Me.txtTotalApprovedBudgetPct.Text = Nothing
        Me.txtTotalApprovedBudgetPct.Top = 2.9395!
        Me.txtTotalApprovedBudgetPct.Width = 0.875!
        '
        'Label45
        '
        Me.Label45.Height = 0.1875!
        Me.Label45.HyperLink = Nothing
        Me.Label45.Left = 0.125!
        Me.Label45.Name = "Label45"
        Me.Label45.Style = "font-size: 8pt"
        Me.Label45.Text = "Less Total Actual Billable Amount"
        Me.Label45.Top = 3.15825!
        Me.Label45.Width = 4.625!
        '
        'txtTotalActualBillable
        '
        Me.txtTotalActualBillable.Height = 0.1875!
        Me.txtTotalActualBillable.Left = 4.75!
        Me.txtTotalActualBillable.Name = "txtTotalActualBillable"
        Me.txtTotalActualBillable.OutputFormat = "n"
        Me.txtTotalActualBillable.Style = "font-size: 8pt; text-align: right"
        Me.txtTotalActualBillable.Text = Nothing
        Me.txtTotalActualBillable.Top = 3.15825!
        Me.txtTotalActualBillable.Width = 1.6875!
        '
        'txtTotalActualBillablePct
        '
        Me.txtTotalActualBillablePct.Height = 0.1875!
        Me.txtTotalActualBillablePct.Left = 6.4375!
        Me.txtTotalActualBillablePct.Name = "txtTotalActualBillablePct"
        Me.txtTotalActualBillablePct.OutputFormat = "n"
        Me.txtTotalActualBillablePct.Style = "font-size: 8pt; text-align: right"
        Me.txtTotalActualBillablePct.Text = Nothing
        Me.txtTotalActualBillablePct.Top = 3.15825!
        Me.txtTotalActualBillablePct.Width = 0.875!
        '
        'Label46
        '
        Me.Label46.Height = 0.1875!
        Me.Label46.HyperLink = Nothing
        Me.Label46.Left = 0.125!
        Me.Label46.Name = "Label46"
        Me.Label46.Style = "font-size: 8pt; font-style: italic"
        Me.Label46.Text = "Remaining Budgeted Amount"
        Me.Label46.Top = 3.377!
        Me.Label46.Width = 4.625!
        '
        'txtRemainingBudgetAmount
        '
        Me.txtRemainingBudgetAmount.Height = 0.1875!
        Me.txtRemainingBudgetAmount.Left = 4.75!
        Me.txtRemainingBudgetAmount.Name = "txtRemainingBudgetAmount"
        Me.txtRemainingBudgetAmount.OutputFormat = "n"
        Me.txtRemainingBudgetAmount.Style = "font-size: 8pt; font-style: italic; text-align: right"
        Me.txtRemainingBudgetAmount.Text = Nothing
        Me.txtRemainingBudgetAmount.Top = 3.377!
        Me.txtRemainingBudgetAmount.Width = 1.6875!
        '
        'txtRemainingBudgetAmountPct
        '
        Me.txtRemainingBudgetAmountPct.Height = 0.1875!
        Me.txtRemainingBudgetAmountPct.Left = 6.4375!
        Me.txtRemainingBudgetAmountPct.Name = "txtRemainingBudgetAmountPct"
        Me.txtRemainingBudgetAmountPct.OutputFormat = "n"
        Me.txtRemainingBudgetAmountPct.Style = "font-size: 8pt; font-style: italic; text-align: right"
        Me.txtRemainingBudgetAmountPct.Text = Nothing
        Me.txtRemainingBudgetAmountPct.Top = 3.377!
        Me.txtRemainingBudgetAmountPct.Width = 0.875!
        '
        'TextBox16
        '
        Me.TextBox16.Height = 0.15625!
        Me.TextBox16.Left = 0.1!
        Me.TextBox16.Name = "TextBox16"
        Me.TextBox16.Style = "background-color: LightGrey; font-size: 8pt; font-weight: bold; text-align: left;" & _
            " vertical-align: middle; ddo-char-set: 0"
        Me.TextBox16.Text = "Billing Summary"
        Me.TextBox16.Top = 3.618!
        Me.TextBox16.Width = 6.28125!
        '
        'TextBox17
        '
        Me.TextBox17.Height = 0.15625!
        Me.TextBox17.Left = 6.31275!
        Me.TextBox17.Name = "TextBox17"
        Me.TextBox17.Style = "background-color: LightGrey; font-size: 8pt; font-weight: bold; text-align: right" & _
            "; vertical-align: middle; ddo-char-set: 0"
        Me.TextBox17.Text = "%"
        Me.TextBox17.Top = 3.618!
        Me.TextBox17.Width = 1.0!
        '
        'Label47
        '
        Me.Label47.Height = 0.1875!
        Me.Label47.HyperLink = Nothing
        Me.Label47.Left = 0.125!
        Me.Label47.Name = "Label47"
        Me.Label47.Style = "font-size: 8pt"
        Me.Label47.Text = "Remaining to Bill On Estimate"
        Me.Label47.Top = 4.48675!
        Me.Label47.Width = 4.625!
        '
        'Label48
        '
        Me.Label48.Height = 0.1875!
        Me.Label48.HyperLink = Nothing
        Me.Label48.Left = 0.125!
        Me.Label48.Name = "Label48"
        Me.Label48.Style = "font-size: 8pt"
        Me.Label48.Text = "Total Standard Billings"
        Me.Label48.Top = 4.049251!
        Me.Label48.Width = 4.625!
        '
        'Label49
        '
        Me.Label49.Height = 0.1875!
        Me.Label49.HyperLink = Nothing
        Me.Label49.Left = 0.145!
        Me.Label49.Name = "Label49"
        Me.Label49.Style = "font-size: 8pt"
        Me.Label49.Text = "Open Unapplied Advanced Billed"
        Me.Label49.Top = 3.83!
        Me.Label49.Width = 4.625!
        '
        'TextBox18
        '
        Me.TextBox18.DataField = "AdvanceBilledOpen"
        Me.TextBox18.Height = 0.1875!
        Me.TextBox18.Left = 4.75!
        Me.TextBox18.Name = "TextBox18"
        Me.TextBox18.OutputFormat = "n"
        Me.TextBox18.Style = "font-size: 8pt; font-style: normal; text-align: right"
        Me.TextBox18.Text = Nothing
        Me.TextBox18.Top = 3.8305!
        Me.TextBox18.Width = 1.6875!
        '
        'TextBox20
        '
        Me.TextBox20.DataField = "BilledAmount"
        Me.TextBox20.Height = 0.1875!
        Me.TextBox20.Left = 4.75!
        Me.TextBox20.Name = "TextBox20"
        Me.TextBox20.OutputFormat = "n"
        Me.TextBox20.Style = "font-size: 8pt; font-style: normal; text-align: right"
        Me.TextBox20.Text = Nothing
        Me.TextBox20.Top = 4.049251!
        Me.TextBox20.Width = 1.6875!
        '
        'txtRemainingToBill
        '
        Me.txtRemainingToBill.Height = 0.1875!
        Me.txtRemainingToBill.Left = 4.75!
        Me.txtRemainingToBill.Name = "txtRemainingToBill"
        Me.txtRemainingToBill.OutputFormat = "n"
        Me.txtRemainingToBill.Style = "font-size: 8pt; font-style: normal; text-align: right"
        Me.txtRemainingToBill.Text = Nothing
        Me.txtRemainingToBill.Top = 4.48675!
        Me.txtRemainingToBill.Width = 1.6875!
        '
        'txtOpenUnappliedAdvBillPct
        '
        Me.txtOpenUnappliedAdvBillPct.Height = 0.1875!
        Me.txtOpenUnappliedAdvBillPct.Left = 6.4375!
        Me.txtOpenUnappliedAdvBillPct.Name = "txtOpenUnappliedAdvBillPct"
        Me.txtOpenUnappliedAdvBillPct.OutputFormat = "n"
        Me.txtOpenUnappliedAdvBillPct.Style = "font-size: 8pt; font-style: normal; text-align: right"
        Me.txtOpenUnappliedAdvBillPct.Text = Nothing
        Me.txtOpenUnappliedAdvBillPct.Top = 3.8305!
        Me.txtOpenUnappliedAdvBillPct.Width = 0.875!
        '
        'txtTotalStdBillingPct
        '
        Me.txtTotalStdBillingPct.Height = 0.1875!
        Me.txtTotalStdBillingPct.Left = 6.4375!
        Me.txtTotalStdBillingPct.Name = "txtTotalStdBillingPct"
        Me.txtTotalStdBillingPct.OutputFormat = "n"
        Me.txtTotalStdBillingPct.Style = "font-size: 8pt; font-style: normal; text-align: right"
        Me.txtTotalStdBillingPct.Text = Nothing
        Me.txtTotalStdBillingPct.Top = 4.049251!
        Me.txtTotalStdBillingPct.Width = 0.875!
        '
        'Label51
        '
        Me.Label51.Height = 0.1875!
        Me.Label51.HyperLink = Nothing
        Me.Label51.Left = 0.125!
        Me.Label51.Name = "Label51"
        Me.Label51.Style = "font-size: 8pt; font-style: normal"
        Me.Label51.Text = "Total Amount Billed"
        Me.Label51.Top = 4.268!
        Me.Label51.Width = 4.625!
        '
        'txtTotalAmountBilled
        '
        Me.txtTotalAmountBilled.Height = 0.1875!
        Me.txtTotalAmountBilled.Left = 4.75!
        Me.txtTotalAmountBilled.Name = "txtTotalAmountBilled"
        Me.txtTotalAmountBilled.OutputFormat = "n"
        Me.txtTotalAmountBilled.Style = "font-size: 8pt; font-style: normal; text-align: right"
        Me.txtTotalAmountBilled.Text = Nothing
        Me.txtTotalAmountBilled.Top = 4.268!
        Me.txtTotalAmountBilled.Width = 1.6875!
        '
        'txtRemainingToBillPct
        '
        Me.txtRemainingToBillPct.Height = 0.1875!
        Me.txtRemainingToBillPct.Left = 6.4375!
        Me.txtRemainingToBillPct.Name = "txtRemainingToBillPct"
        Me.txtRemainingToBillPct.OutputFormat = "n"
        Me.txtRemainingToBillPct.Style = "font-size: 8pt; font-style: italic; text-align: right"
        Me.txtRemainingToBillPct.Text = Nothing
        Me.txtRemainingToBillPct.Top = 4.48675!
        Me.txtRemainingToBillPct.Width = 0.875!
        '
        'TextBox28
        '
        Me.TextBox28.DataField = "ActualHours"
        Me.TextBox28.Height = 0.1875!
        Me.TextBox28.Left = 4.745!
        Me.TextBox28.Name = "TextBox28"
        Me.TextBox28.OutputFormat = "n"
        Me.TextBox28.Style = "font-size: 8pt; text-align: right"
        Me.TextBox28.Text = Nothing
        Me.TextBox28.Top = 0.781!
        Me.TextBox28.Width = 1.687!
        '
        'TextBox29
        '
        Me.TextBox29.DataField = "BudgetHours"
        Me.TextBox29.Height = 0.1875!
        Me.TextBox29.Left = 4.745!
        Me.TextBox29.Name = "TextBox29"
        Me.TextBox29.OutputFormat = "n"
        Me.TextBox29.Style = "font-size: 8pt; text-align: right"
        Me.TextBox29.Text = Nothing
        Me.TextBox29.Top = 0.531!
        Me.TextBox29.Width = 1.687!
        '
        'TextBox32
        '
        Me.TextBox32.DataField = "FutureAllocatedHours"
        Me.TextBox32.Height = 0.1875!
        Me.TextBox32.Left = 4.745!
        Me.TextBox32.Name = "TextBox32"
        Me.TextBox32.OutputFormat = "n"
        Me.TextBox32.Style = "font-size: 8pt; text-align: right"
        Me.TextBox32.Text = Nothing
        Me.TextBox32.Top = 2.03!
        Me.TextBox32.Width = 1.6875!
        '
        'Label16
        '
        Me.Label16.Height = 0.1875!
        Me.Label16.HyperLink = Nothing
        Me.Label16.Left = 0.1200004!
        Me.Label16.Name = "Label16"
        Me.Label16.Style = "font-size: 8pt"
        Me.Label16.Text = "Total Allocated Hours"
        Me.Label16.Top = 1.78!
        Me.Label16.Width = 4.625!
        '
        'TextBox33
        '
        Me.TextBox33.DataField = "AllocatedHours"
        Me.TextBox33.Height = 0.1875!
        Me.TextBox33.Left = 4.745!
        Me.TextBox33.Name = "TextBox33"
        Me.TextBox33.OutputFormat = "n"
        Me.TextBox33.Style = "font-size: 8pt; text-align: right"
        Me.TextBox33.Text = Nothing
        Me.TextBox33.Top = 1.78!
        Me.TextBox33.Width = 1.6875!
        '
        'txtTotalAmountBilledPct
        '
        Me.txtTotalAmountBilledPct.Height = 0.1875!
        Me.txtTotalAmountBilledPct.Left = 6.438!
        Me.txtTotalAmountBilledPct.Name = "txtTotalAmountBilledPct"
        Me.txtTotalAmountBilledPct.Style = "font-size: 8pt; text-align: right"
        Me.txtTotalAmountBilledPct.Text = Nothing
        Me.txtTotalAmountBilledPct.Top = 4.268!
        Me.txtTotalAmountBilledPct.Width = 0.875!
        '
        'txtFutureAllocatedHoursPct
        '
        Me.txtFutureAllocatedHoursPct.Height = 0.1875!
        Me.txtFutureAllocatedHoursPct.Left = 6.432501!
        Me.txtFutureAllocatedHoursPct.Name = "txtFutureAllocatedHoursPct"
        Me.txtFutureAllocatedHoursPct.OutputFormat = "n"
        Me.txtFutureAllocatedHoursPct.Style = "font-size: 8pt; text-align: right"
        Me.txtFutureAllocatedHoursPct.Text = Nothing
        Me.txtFutureAllocatedHoursPct.Top = 2.03!
        Me.txtFutureAllocatedHoursPct.Width = 0.875!
        '
        'Label17
        '
        Me.Label17.Height = 0.1875!
        Me.Label17.HyperLink = Nothing
        Me.Label17.Left = 0.145!
        Me.Label17.Name = "Label17"
        Me.Label17.Style = "font-size: 8pt"
        Me.Label17.Text = "Future Allocated Hours"
        Me.Label17.Top = 2.03!
        Me.Label17.Width = 4.6!
        '
        'TextBox30
        '
        Me.TextBox30.Height = 0.1875!
        Me.TextBox30.Left = 0.0!
        Me.TextBox30.Name = "TextBox30"
        Me.TextBox30.OutputFormat = "n"
        Me.TextBox30.Style = "font-size: 8pt; font-style: normal; text-align: right"
        Me.TextBox30.Text = Nothing
        Me.TextBox30.Top = 0.0!
        Me.TextBox30.Width = 0.875!
        '
        'txtAllocatedHoursPct
        '
        Me.txtAllocatedHoursPct.Height = 0.1875!
        Me.txtAllocatedHoursPct.Left = 6.438!
        Me.txtAllocatedHoursPct.Name = "txtAllocatedHoursPct"
        Me.txtAllocatedHoursPct.OutputFormat = "n"
        Me.txtAllocatedHoursPct.Style = "font-size: 8pt; text-align: right"
        Me.txtAllocatedHoursPct.Text = Nothing
        Me.txtAllocatedHoursPct.Top = 1.78!
        Me.txtAllocatedHoursPct.Width = 0.875!
        '
        'Label15
        '
        Me.Label15.Height = 0.1875!
        Me.Label15.HyperLink = Nothing
        Me.Label15.Left = 0.125!
        Me.Label15.Name = "Label15"
        Me.Label15.Style = "font-size: 8pt"
        Me.Label15.Text = "Total Advanced Billed"
        Me.Label15.Top = 4.674!
        Me.Label15.Width = 4.625!
        '
        'TextBox31
        '
        Me.TextBox31.DataField = "AdvanceBilled"
        Me.TextBox31.Height = 0.1875!
        Me.TextBox31.Left = 4.75!
        Me.TextBox31.Name = "TextBox31"
        Me.TextBox31.OutputFormat = "n"
        Me.TextBox31.Style = "font-size: 8pt; font-style: normal; text-align: right"
        Me.TextBox31.Text = Nothing
        Me.TextBox31.Top = 4.674!
        Me.TextBox31.Width = 1.6875!
        '
        'txtTotalAdvBillingPct
        '
        Me.txtTotalAdvBillingPct.Height = 0.1875!
        Me.txtTotalAdvBillingPct.Left = 6.453!
        Me.txtTotalAdvBillingPct.Name = "txtTotalAdvBillingPct"
        Me.txtTotalAdvBillingPct.OutputFormat = "n"
        Me.txtTotalAdvBillingPct.Style = "font-size: 8pt; font-style: normal; text-align: right"
        Me.txtTotalAdvBillingPct.Text = Nothing
        Me.txtTotalAdvBillingPct.Top = 4.674!
        Me.txtTotalAdvBillingPct.Width = 0.875!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label6, Me.txtConditions, Me.Label52, Me.Label53, Me.Label54, Me.txtProjectNumber, Me.txtStatus, Me.txtBillingStatus, Me.txtClient, Me.lblClient})
        Me.PageHeader.Height = 1.3125!
        Me.PageHeader.Name = "PageHeader"
        '
        'Label6
        '
        Me.Label6.Height = 0.25!
        Me.Label6.HyperLink = Nothing
        Me.Label6.Left = 0.0!
        Me.Label6.Name = "Label6"
        Me.Label6.Style = "font-size: 12pt; font-weight: bold"
        Me.Label6.Text = "Project Snapshot"
        Me.Label6.Top = 0.03125!
        Me.Label6.Width = 1.6875!
        '
        'txtConditions
        '
        Me.txtConditions.CanShrink = True
        Me.txtConditions.Height = 0.125!
        Me.txtConditions.Left = 1.75!
        Me.txtConditions.Name = "txtConditions"
        Me.txtConditions.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.txtConditions.Text = Nothing
        Me.txtConditions.Top = 0.0625!
        Me.txtConditions.Width = 4.8125!
        '
        'Label52
        '
        Me.Label52.Height = 0.1875!
        Me.Label52.HyperLink = Nothing
        Me.Label52.Left = 0.125!
        Me.Label52.Name = "Label52"
        Me.Label52.Style = "font-size: 8pt"
        Me.Label52.Text = "Project"
        Me.Label52.Top = 0.34375!
        Me.Label52.Width = 0.6875!
        '
        'Label53
        '
        Me.Label53.Height = 0.1875!
        Me.Label53.HyperLink = Nothing
        Me.Label53.Left = 0.125!
        Me.Label53.Name = "Label53"
        Me.Label53.Style = "font-size: 8pt"
        Me.Label53.Text = "Status"
        Me.Label53.Top = 0.84375!
        Me.Label53.Width = 0.6875!
        '
        'Label54
        '
        Me.Label54.Height = 0.1875!
        Me.Label54.HyperLink = Nothing
        Me.Label54.Left = 0.125!
        Me.Label54.Name = "Label54"
        Me.Label54.Style = "font-size: 8pt"
        Me.Label54.Text = "Billing Status"
        Me.Label54.Top = 1.09375!
        Me.Label54.Width = 0.6875!
        '
        'txtProjectNumber
        '
        Me.txtProjectNumber.Height = 0.1875!
        Me.txtProjectNumber.Left = 0.875!
        Me.txtProjectNumber.Name = "txtProjectNumber"
        Me.txtProjectNumber.OutputFormat = ""
        Me.txtProjectNumber.Style = "font-size: 8pt; font-weight: bold; text-align: left"
        Me.txtProjectNumber.Text = " "
        Me.txtProjectNumber.Top = 0.34375!
        Me.txtProjectNumber.Width = 6.375!
        '
        'txtStatus
        '
        Me.txtStatus.DataField = "ProjectStatus"
        Me.txtStatus.Height = 0.1875!
        Me.txtStatus.Left = 0.875!
        Me.txtStatus.Name = "txtStatus"
        Me.txtStatus.OutputFormat = ""
        Me.txtStatus.Style = "font-size: 8pt; font-weight: bold; text-align: left"
        Me.txtStatus.Text = Nothing
        Me.txtStatus.Top = 0.84375!
        Me.txtStatus.Width = 6.375!
        '
        'txtBillingStatus
        '
        Me.txtBillingStatus.DataField = "ProjectBillingStatus"
        Me.txtBillingStatus.Height = 0.1875!
        Me.txtBillingStatus.Left = 0.875!
        Me.txtBillingStatus.Name = "txtBillingStatus"
        Me.txtBillingStatus.OutputFormat = ""
        Me.txtBillingStatus.Style = "font-size: 8pt; font-weight: bold; text-align: left"
        Me.txtBillingStatus.Text = Nothing
        Me.txtBillingStatus.Top = 1.09375!
        Me.txtBillingStatus.Width = 6.375!
        '
        'txtClient
        '
        Me.txtClient.Height = 0.1875!
        Me.txtClient.Left = 0.875!
        Me.txtClient.Name = "txtClient"
        Me.txtClient.OutputFormat = ""
        Me.txtClient.Style = "font-size: 8pt; font-weight: bold; text-align: left"
        Me.txtClient.Text = " "
        Me.txtClient.Top = 0.59375!
        Me.txtClient.Width = 6.375!
        '
        'lblClient
        '
        Me.lblClient.Height = 0.1875!
        Me.lblClient.HyperLink = Nothing
        Me.lblClient.Left = 0.125!
        Me.lblClient.Name = "lblClient"
        Me.lblClient.Style = "font-size: 8pt"
        Me.lblClient.Text = "Client"
        Me.lblClient.Top = 0.59375!
        Me.lblClient.Width = 0.6875!
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPageNumber, Me.txtPageCount, Me.Label18, Me.Label19, Me.txtDatePrinted})
        Me.PageFooter.Name = "PageFooter"
        '
        'txtPageNumber
        '
        Me.txtPageNumber.Height = 0.125!
        Me.txtPageNumber.Left = 0.9375!
        Me.txtPageNumber.Name = "txtPageNumber"
        Me.txtPageNumber.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtPageNumber.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtPageNumber.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageNumber.Text = "#"
        Me.txtPageNumber.Top = 0.0625!
        Me.txtPageNumber.Width = 0.40625!
        '
        'txtPageCount
        '
        Me.txtPageCount.Height = 0.125!
        Me.txtPageCount.Left = 1.65625!
        Me.txtPageCount.Name = "txtPageCount"
        Me.txtPageCount.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtPageCount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageCount.Text = "m"
        Me.txtPageCount.Top = 0.0625!
        Me.txtPageCount.Width = 0.9375!
        '
        'Label18
        '
        Me.Label18.Height = 0.125!
        Me.Label18.HyperLink = Nothing
        Me.Label18.Left = 0.53125!
        Me.Label18.Name = "Label18"
        Me.Label18.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Label18.Text = "Page:"
        Me.Label18.Top = 0.0625!
        Me.Label18.Width = 0.375!
        '
        'Label19
        '
        Me.Label19.Height = 0.125!
        Me.Label19.HyperLink = Nothing
        Me.Label19.Left = 1.40625!
        Me.Label19.Name = "Label19"
        Me.Label19.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.Label19.Text = "Of"
        Me.Label19.Top = 0.0625!
        Me.Label19.Width = 0.1875!
        '
        'txtDatePrinted
        '
        Me.txtDatePrinted.Height = 0.125!
        Me.txtDatePrinted.Left = 4.40625!
        Me.txtDatePrinted.Name = "txtDatePrinted"
        Me.txtDatePrinted.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtDatePrinted.Text = Nothing
        Me.txtDatePrinted.Top = 0.0625!
        Me.txtDatePrinted.Width = 2.1875!
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field32, Me.TextBox2, Me.Label20, Me.TextBox3, Me.TextBox4, Me.Label21, Me.eLaborGross, Me.Label22, Me.EstimateExpenseNet1, Me.Label23, Me.txtProjProfit, Me.txtProjProfitPct, Me.TextBox5, Me.Label24, Me.txtWIPLabor, Me.Label25, Me.Label26, Me.TextBox6, Me.txtTotBillableAmt, Me.TextBox7, Me.TextBox8, Me.Label27, Me.Label29, Me.txtTotalAmtBilled, Me.txtIndirectExpNet, Me.txtRevenuePct, Me.txtVALLELORPct, Me.Label30, Me.txtProjectGrossProfit, Me.txtInsideExpenseCostPct, Me.Label31, Me.Label32, Me.UnbilledLabor3, Me.txtExpensesDirectPct, Me.txtProjectNetProfit, Me.txtNetProfitPct, Me.TextBox9, Me.TextBox10, Me.Label33, Me.Label34, Me.Label35, Me.LaborNet1, Me.LaborNet2, Me.InsideCostWriteOff, Me.txtLaborWriteOffGrossPct, Me.txtOutsideCostsWriteOffPct, Me.txtInsideCostWriteOff, Me.Label36, Me.txtTotalWriteOff, Me.txtTotalWriteOffPct, Me.Label55, Me.txtAccruedExpNet, Me.txtOutsideCostsPct, Me.Label56, Me.WIPVoucherAssetAccountAmount1, Me.txtTotalWIP, Me.Label57, Me.Label58, Me.InsideCostsNetApproved1, Me.txtInsideLaborCostPct, Me.Label, Me.TextBox, Me.txtOperatingProfitPct, Me.Label1, Me.TextBox19, Me.txtOtherIncomePct, Me.Label2, Me.TextBox22, Me.txtOtherExpensePct, Me.Label3, Me.txtEstimatedVALLELOR, Me.txtEstimatedVallelorPct, Me.Label4, Me.Label5, Me.Label7, Me.Label8, Me.Label9, Me.Label10, Me.Label11, Me.TextBox1, Me.TextBox21, Me.TextBox23, Me.TextBox24, Me.TextBox25, Me.TextBox26, Me.TextBox27, Me.Label12, Me.Label13, Me.Label14, Me.txtRealizedAvgHourlyRate2, Me.txtRealizedAvgHourlyCost, Me.txtRealizedAvgHourlyMargin})
        Me.GroupHeader1.Height = 8.791663!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'Field32
        '
        Me.Field32.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field32.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field32.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field32.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field32.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field32.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field32.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field32.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field32.Height = 0.15625!
        Me.Field32.Left = 0.09375!
        Me.Field32.Name = "Field32"
        Me.Field32.Style = "background-color: Black; color: White; font-size: 9pt; font-weight: bold; text-al" & _
            "ign: left; vertical-align: middle; ddo-char-set: 0"
        Me.Field32.Text = "Profit Information"
        Me.Field32.Top = 0.0625!
        Me.Field32.Width = 7.275!
        '
        'TextBox2
        '
        Me.TextBox2.Height = 0.15625!
        Me.TextBox2.Left = 0.09375!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Style = "background-color: LightGrey; font-size: 8pt; font-weight: bold; text-align: left;" & _
            " vertical-align: middle; ddo-char-set: 0"
        Me.TextBox2.Text = "Estimated Profit"
        Me.TextBox2.Top = 0.25!
        Me.TextBox2.Width = 6.28125!
        '
        'Label20
        '
        Me.Label20.Height = 0.1875!
        Me.Label20.HyperLink = Nothing
        Me.Label20.Left = 0.125!
        Me.Label20.Name = "Label20"
        Me.Label20.Style = "font-size: 8pt"
        Me.Label20.Text = "Hours"
        Me.Label20.Top = 0.46875!
        Me.Label20.Width = 4.625!
        '
        'TextBox3
        '
        Me.TextBox3.Height = 0.15625!
        Me.TextBox3.Left = 6.34375!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Style = "background-color: LightGrey; font-size: 8pt; font-weight: bold; text-align: right;" & _
            " vertical-align: middle; ddo-char-set: 0"
        Me.TextBox3.Text = "%"
        Me.TextBox3.Top = 0.25!
        Me.TextBox3.Width = 1.0!
        '
        'TextBox4
        '
        Me.TextBox4.DataField = "eHours"
        Me.TextBox4.Height = 0.1875!
        Me.TextBox4.Left = 4.75!
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.OutputFormat = "n"
        Me.TextBox4.Style = "font-size: 8pt; text-align: right"
        Me.TextBox4.Text = Nothing
        Me.TextBox4.Top = 0.46875!
        Me.TextBox4.Width = 1.6875!
        '
        'Label21
        '
        Me.Label21.Height = 0.1875!
        Me.Label21.HyperLink = Nothing
        Me.Label21.Left = 0.125!
        Me.Label21.Name = "Label21"
        Me.Label21.Style = "font-size: 8pt"
        Me.Label21.Text = "Total Labor"
        Me.Label21.Top = 0.6875!
        Me.Label21.Width = 4.625!
        '
        'eLaborGross
        '
        Me.eLaborGross.DataField = "eLaborGross"
        Me.eLaborGross.Height = 0.1875!
        Me.eLaborGross.Left = 4.75!
        Me.eLaborGross.Name = "eLaborGross"
        Me.eLaborGross.OutputFormat = "n"
        Me.eLaborGross.Style = "font-size: 8pt; text-align: right"
        Me.eLaborGross.Text = Nothing
        Me.eLaborGross.Top = 0.6875!
        Me.eLaborGross.Width = 1.6875!
        '
        'Label22
        '
        Me.Label22.Height = 0.1875!
        Me.Label22.HyperLink = Nothing
        Me.Label22.Left = 0.125!
        Me.Label22.Name = "Label22"
        Me.Label22.Style = "font-size: 8pt"
        Me.Label22.Text = "Gross Expenses"
        Me.Label22.Top = 1.125!
        Me.Label22.Width = 4.625!
        '
        'EstimateExpenseNet1
        '
        Me.EstimateExpenseNet1.DataField = "eExpenseGross"
        Me.EstimateExpenseNet1.Height = 0.1875!
        Me.EstimateExpenseNet1.Left = 4.75!
        Me.EstimateExpenseNet1.Name = "EstimateExpenseNet1"
        Me.EstimateExpenseNet1.OutputFormat = "n"
        Me.EstimateExpenseNet1.Style = "font-size: 8pt; text-align: right"
        Me.EstimateExpenseNet1.Text = Nothing
        Me.EstimateExpenseNet1.Top = 1.125!
        Me.EstimateExpenseNet1.Width = 1.6875!
        '
        'Label23
        '
        Me.Label23.Height = 0.1875!
        Me.Label23.HyperLink = Nothing
        Me.Label23.Left = 0.125!
        Me.Label23.Name = "Label23"
        Me.Label23.Style = "font-size: 8.25pt; font-style: italic"
        Me.Label23.Text = "Total"
        Me.Label23.Top = 1.34375!
        Me.Label23.Width = 4.625!
        '
        'txtProjProfit
        '
        Me.txtProjProfit.DataField = "eEstimateTotal"
        Me.txtProjProfit.Height = 0.1875!
        Me.txtProjProfit.Left = 4.75!
        Me.txtProjProfit.Name = "txtProjProfit"
        Me.txtProjProfit.OutputFormat = "n"
        Me.txtProjProfit.Style = "font-size: 8.25pt; font-style: italic; text-align: right"
        Me.txtProjProfit.Text = Nothing
        Me.txtProjProfit.Top = 1.34375!
        Me.txtProjProfit.Width = 1.6875!
        '
        'txtProjProfitPct
        '
        Me.txtProjProfitPct.DataField = "eProfitNetPercent"
        Me.txtProjProfitPct.Height = 0.1875!
        Me.txtProjProfitPct.Left = 6.437!
        Me.txtProjProfitPct.Name = "txtProjProfitPct"
        Me.txtProjProfitPct.OutputFormat = "n"
        Me.txtProjProfitPct.Style = "font-size: 8.25pt; font-style: normal; text-align: right"
        Me.txtProjProfitPct.Text = Nothing
        Me.txtProjProfitPct.Top = 2.214!
        Me.txtProjProfitPct.Width = 0.875!
        '
        'TextBox5
        '
        Me.TextBox5.Height = 0.15625!
        Me.TextBox5.Left = 0.094!
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Style = "background-color: LightGrey; font-size: 8pt; font-weight: bold; text-align: left;" & _
            " vertical-align: middle; ddo-char-set: 0"
        Me.TextBox5.Text = "Work in Progress"
        Me.TextBox5.Top = 3.114!
        Me.TextBox5.Width = 7.25!
        '
        'Label24
        '
        Me.Label24.Height = 0.1875!
        Me.Label24.HyperLink = Nothing
        Me.Label24.Left = 0.12525!
        Me.Label24.Name = "Label24"
        Me.Label24.Style = "font-size: 8pt"
        Me.Label24.Text = "Labor"
        Me.Label24.Top = 3.33275!
        Me.Label24.Width = 4.625!
        '
        'txtWIPLabor
        '
        Me.txtWIPLabor.DataField = "LaborUnbilled"
        Me.txtWIPLabor.Height = 0.1875!
        Me.txtWIPLabor.Left = 4.75025!
        Me.txtWIPLabor.Name = "txtWIPLabor"
        Me.txtWIPLabor.OutputFormat = "n"
        Me.txtWIPLabor.Style = "font-size: 8pt; text-align: right"
        Me.txtWIPLabor.Text = Nothing
        Me.txtWIPLabor.Top = 3.33275!
        Me.txtWIPLabor.Width = 1.6875!
        '
        'Label25
        '
        Me.Label25.Height = 0.1875!
        Me.Label25.HyperLink = Nothing
        Me.Label25.Left = 0.12525!
        Me.Label25.Name = "Label25"
        Me.Label25.Style = "font-size: 8pt"
        Me.Label25.Text = "Inside Costs"
        Me.Label25.Top = 3.5515!
        Me.Label25.Width = 4.625!
        '
        'Label26
        '
        Me.Label26.Height = 0.1875!
        Me.Label26.HyperLink = Nothing
        Me.Label26.Left = 0.12525!
        Me.Label26.Name = "Label26"
        Me.Label26.Style = "font-size: 8pt; font-style: normal"
        Me.Label26.Text = "Outside Production Costs"
        Me.Label26.Top = 3.770251!
        Me.Label26.Width = 4.625!
        '
        'TextBox6
        '
        Me.TextBox6.DataField = "InsideCostsUnbilled"
        Me.TextBox6.Height = 0.1875!
        Me.TextBox6.Left = 4.75025!
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.OutputFormat = "n"
        Me.TextBox6.Style = "font-size: 8pt; text-align: right"
        Me.TextBox6.Text = Nothing
        Me.TextBox6.Top = 3.5515!
        Me.TextBox6.Width = 1.6875!
        '
        'txtTotBillableAmt
        '
        Me.txtTotBillableAmt.DataField = "OutsideProductionCostsUnbilled"
        Me.txtTotBillableAmt.Height = 0.1875!
        Me.txtTotBillableAmt.Left = 4.75025!
        Me.txtTotBillableAmt.Name = "txtTotBillableAmt"
        Me.txtTotBillableAmt.OutputFormat = "n"
        Me.txtTotBillableAmt.Style = "font-size: 8pt; font-style: normal; text-align: right"
        Me.txtTotBillableAmt.Text = Nothing
        Me.txtTotBillableAmt.Top = 3.770251!
        Me.txtTotBillableAmt.Width = 1.6875!
        '
        'TextBox7
        '
        Me.TextBox7.Height = 0.15625!
        Me.TextBox7.Left = 0.094!
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.Style = "background-color: LightGrey; font-size: 8pt; font-weight: bold; text-align: left;" & _
            " vertical-align: middle; ddo-char-set: 0"
        Me.TextBox7.Text = "Actual Profit"
        Me.TextBox7.Top = 4.478!
        Me.TextBox7.Width = 6.28125!
        '
        'TextBox8
        '
        Me.TextBox8.Height = 0.15625!
        Me.TextBox8.Left = 6.344!
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.Style = "background-color: LightGrey; font-size: 8pt; font-weight: bold; text-align: right;" & _
            " vertical-align: middle; ddo-char-set: 0"
        Me.TextBox8.Text = "%"
        Me.TextBox8.Top = 4.478!
        Me.TextBox8.Width = 1.0!
        '
        'Label27
        '
        Me.Label27.Height = 0.1875!
        Me.Label27.HyperLink = Nothing
        Me.Label27.Left = 0.12525!
        Me.Label27.Name = "Label27"
        Me.Label27.Style = "font-size: 8pt"
        Me.Label27.Text = "Revenue"
        Me.Label27.Top = 4.696755!
        Me.Label27.Width = 4.625!
        '
        'Label29
        '
        Me.Label29.Height = 0.1875!
        Me.Label29.HyperLink = Nothing
        Me.Label29.Left = 0.12525!
        Me.Label29.Name = "Label29"
        Me.Label29.Style = "font-size: 8pt"
        Me.Label29.Text = "Agency Gross Income"
        Me.Label29.Top = 5.134265!
        Me.Label29.Width = 4.625!
        '
        'txtTotalAmtBilled
        '
        Me.txtTotalAmtBilled.DataField = "Revenue"
        Me.txtTotalAmtBilled.Height = 0.1875!
        Me.txtTotalAmtBilled.Left = 4.75025!
        Me.txtTotalAmtBilled.Name = "txtTotalAmtBilled"
        Me.txtTotalAmtBilled.OutputFormat = "n"
        Me.txtTotalAmtBilled.Style = "font-size: 8pt; text-align: right"
        Me.txtTotalAmtBilled.Text = Nothing
        Me.txtTotalAmtBilled.Top = 4.696755!
        Me.txtTotalAmtBilled.Width = 1.6875!
        '
        'txtIndirectExpNet
        '
        Me.txtIndirectExpNet.DataField = "VALLELOR"
        Me.txtIndirectExpNet.Height = 0.1875!
        Me.txtIndirectExpNet.Left = 4.75025!
        Me.txtIndirectExpNet.Name = "txtIndirectExpNet"
        Me.txtIndirectExpNet.OutputFormat = "n"
        Me.txtIndirectExpNet.Style = "font-size: 8pt; text-align: right"
        Me.txtIndirectExpNet.Text = Nothing
        Me.txtIndirectExpNet.Top = 5.134265!
        Me.txtIndirectExpNet.Width = 1.6875!
        '
        'txtRevenuePct
        '
        Me.txtRevenuePct.Height = 0.1875!
        Me.txtRevenuePct.Left = 6.43775!
        Me.txtRevenuePct.Name = "txtRevenuePct"
        Me.txtRevenuePct.OutputFormat = "n"
        Me.txtRevenuePct.Style = "font-size: 8pt; text-align: right"
        Me.txtRevenuePct.Text = Nothing
        Me.txtRevenuePct.Top = 4.696755!
        Me.txtRevenuePct.Width = 0.875!
        '
        'txtVALLELORPct
        '
        Me.txtVALLELORPct.Height = 0.1875!
        Me.txtVALLELORPct.Left = 6.43775!
        Me.txtVALLELORPct.Name = "txtVALLELORPct"
        Me.txtVALLELORPct.OutputFormat = "n"
        Me.txtVALLELORPct.Style = "font-size: 8pt; text-align: right"
        Me.txtVALLELORPct.Text = Nothing
        Me.txtVALLELORPct.Top = 5.134265!
        Me.txtVALLELORPct.Width = 0.875!
        '
        'Label30
        '
        Me.Label30.Height = 0.1875!
        Me.Label30.HyperLink = Nothing
        Me.Label30.Left = 0.12525!
        Me.Label30.Name = "Label30"
        Me.Label30.Style = "font-size: 8pt; font-style: normal"
        Me.Label30.Text = "Inside Expense Cost"
        Me.Label30.Top = 5.571774!
        Me.Label30.Width = 4.625!
        '
        'txtProjectGrossProfit
        '
        Me.txtProjectGrossProfit.DataField = "InsideCostsNetApproved"
        Me.txtProjectGrossProfit.Height = 0.1875!
        Me.txtProjectGrossProfit.Left = 4.75025!
        Me.txtProjectGrossProfit.Name = "txtProjectGrossProfit"
        Me.txtProjectGrossProfit.OutputFormat = "n"
        Me.txtProjectGrossProfit.Style = "font-size: 8pt; font-style: normal; text-align: right"
        Me.txtProjectGrossProfit.Text = Nothing
        Me.txtProjectGrossProfit.Top = 5.571774!
        Me.txtProjectGrossProfit.Width = 1.6875!
        '
        'txtInsideExpenseCostPct
        '
        Me.txtInsideExpenseCostPct.Height = 0.1875!
        Me.txtInsideExpenseCostPct.Left = 6.43775!
        Me.txtInsideExpenseCostPct.Name = "txtInsideExpenseCostPct"
        Me.txtInsideExpenseCostPct.OutputFormat = "n"
        Me.txtInsideExpenseCostPct.Style = "font-size: 8pt; font-style: normal; text-align: right"
        Me.txtInsideExpenseCostPct.Text = Nothing
        Me.txtInsideExpenseCostPct.Top = 5.571774!
        Me.txtInsideExpenseCostPct.Width = 0.875!
        '
        'Label31
        '
        Me.Label31.Height = 0.1875!
        Me.Label31.HyperLink = Nothing
        Me.Label31.Left = 0.12525!
        Me.Label31.Name = "Label31"
        Me.Label31.Style = "font-size: 8pt"
        Me.Label31.Text = "Direct Expenses"
        Me.Label31.Top = 5.353021!
        Me.Label31.Width = 4.625!
        '
        'Label32
        '
        Me.Label32.Height = 0.1875!
        Me.Label32.HyperLink = Nothing
        Me.Label32.Left = 0.12525!
        Me.Label32.Name = "Label32"
        Me.Label32.Style = "font-size: 8pt; font-style: normal"
        Me.Label32.Text = "Net Profit"
        Me.Label32.Top = 6.665524!
        Me.Label32.Width = 4.625!
        '
        'UnbilledLabor3
        '
        Me.UnbilledLabor3.DataField = "ExpensesDirect"
        Me.UnbilledLabor3.Height = 0.1875!
        Me.UnbilledLabor3.Left = 4.75025!
        Me.UnbilledLabor3.Name = "UnbilledLabor3"
        Me.UnbilledLabor3.OutputFormat = "n"
        Me.UnbilledLabor3.Style = "font-size: 8pt; text-align: right"
        Me.UnbilledLabor3.Text = Nothing
        Me.UnbilledLabor3.Top = 5.353021!
        Me.UnbilledLabor3.Width = 1.6875!
        '
        'txtExpensesDirectPct
        '
        Me.txtExpensesDirectPct.Height = 0.1875!
        Me.txtExpensesDirectPct.Left = 6.43775!
        Me.txtExpensesDirectPct.Name = "txtExpensesDirectPct"
        Me.txtExpensesDirectPct.OutputFormat = "n"
        Me.txtExpensesDirectPct.Style = "font-size: 8pt; text-align: right"
        Me.txtExpensesDirectPct.Text = Nothing
        Me.txtExpensesDirectPct.Top = 5.353021!
        Me.txtExpensesDirectPct.Width = 0.875!
        '
        'txtProjectNetProfit
        '
        Me.txtProjectNetProfit.DataField = "NetProfit"
        Me.txtProjectNetProfit.Height = 0.1875!
        Me.txtProjectNetProfit.Left = 4.75025!
        Me.txtProjectNetProfit.Name = "txtProjectNetProfit"
        Me.txtProjectNetProfit.OutputFormat = "n"
        Me.txtProjectNetProfit.Style = "font-size: 8pt; font-style: normal; text-align: right"
        Me.txtProjectNetProfit.Text = Nothing
        Me.txtProjectNetProfit.Top = 6.665524!
        Me.txtProjectNetProfit.Width = 1.6875!
        '
        'txtNetProfitPct
        '
        Me.txtNetProfitPct.Height = 0.1875!
        Me.txtNetProfitPct.Left = 6.43775!
        Me.txtNetProfitPct.Name = "txtNetProfitPct"
        Me.txtNetProfitPct.OutputFormat = "n"
        Me.txtNetProfitPct.Style = "font-size: 8pt; font-style: normal; text-align: right"
        Me.txtNetProfitPct.Text = Nothing
        Me.txtNetProfitPct.Top = 6.665524!
        Me.txtNetProfitPct.Width = 0.875!
        '
        'TextBox9
        '
        Me.TextBox9.Height = 0.15625!
        Me.TextBox9.Left = 0.062!
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.Style = "background-color: LightGrey; font-size: 8pt; font-weight: bold; text-align: left;" & _
            " vertical-align: middle; ddo-char-set: 0"
        Me.TextBox9.Text = "Write Off Summary"
        Me.TextBox9.Top = 7.615!
        Me.TextBox9.Width = 6.28125!
        '
        'TextBox10
        '
        Me.TextBox10.Height = 0.15625!
        Me.TextBox10.Left = 6.312!
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.Style = "background-color: LightGrey; font-size: 8pt; font-weight: bold; text-align: right" & _
            "; vertical-align: middle; ddo-char-set: 0"
        Me.TextBox10.Text = "%"
        Me.TextBox10.Top = 7.615!
        Me.TextBox10.Width = 1.03125!
        '
        'Label33
        '
        Me.Label33.Height = 0.1875!
        Me.Label33.HyperLink = Nothing
        Me.Label33.Left = 0.1245!
        Me.Label33.Name = "Label33"
        Me.Label33.Style = "font-size: 8pt"
        Me.Label33.Text = "Total Labor Written-Off at Gross"
        Me.Label33.Top = 7.83375!
        Me.Label33.Width = 4.625!
        '
        'Label34
        '
        Me.Label34.Height = 0.1875!
        Me.Label34.HyperLink = Nothing
        Me.Label34.Left = 0.1245!
        Me.Label34.Name = "Label34"
        Me.Label34.Style = "font-size: 8pt"
        Me.Label34.Text = "Total Outisde Costs Written-Off at Gross"
        Me.Label34.Top = 8.083752!
        Me.Label34.Width = 4.625!
        '
        'Label35
        '
        Me.Label35.Height = 0.1875!
        Me.Label35.HyperLink = Nothing
        Me.Label35.Left = 0.1245!
        Me.Label35.Name = "Label35"
        Me.Label35.Style = "font-size: 8pt"
        Me.Label35.Text = "Total Inside Costs Written-Off at Net"
        Me.Label35.Top = 8.333757!
        Me.Label35.Width = 4.625!
        '
        'LaborNet1
        '
        Me.LaborNet1.DataField = "LaborWriteOff"
        Me.LaborNet1.Height = 0.1875!
        Me.LaborNet1.Left = 4.7495!
        Me.LaborNet1.Name = "LaborNet1"
        Me.LaborNet1.OutputFormat = "n"
        Me.LaborNet1.Style = "font-size: 8pt; text-align: right"
        Me.LaborNet1.Text = Nothing
        Me.LaborNet1.Top = 7.83375!
        Me.LaborNet1.Width = 1.6875!
        '
        'LaborNet2
        '
        Me.LaborNet2.DataField = "OutsideCostsWriteOff"
        Me.LaborNet2.Height = 0.1875!
        Me.LaborNet2.Left = 4.7495!
        Me.LaborNet2.Name = "LaborNet2"
        Me.LaborNet2.OutputFormat = "n"
        Me.LaborNet2.Style = "font-size: 8pt; text-align: right"
        Me.LaborNet2.Text = Nothing
        Me.LaborNet2.Top = 8.083752!
        Me.LaborNet2.Width = 1.6875!
        '
        'InsideCostWriteOff
        '
        Me.InsideCostWriteOff.DataField = "InsideCostsWriteOff"
        Me.InsideCostWriteOff.Height = 0.1875!
        Me.InsideCostWriteOff.Left = 4.7495!
        Me.InsideCostWriteOff.Name = "InsideCostWriteOff"
        Me.InsideCostWriteOff.OutputFormat = "n"
        Me.InsideCostWriteOff.Style = "font-size: 8pt; text-align: right"
        Me.InsideCostWriteOff.Text = Nothing
        Me.InsideCostWriteOff.Top = 8.333757!
        Me.InsideCostWriteOff.Width = 1.6875!
        '
        'txtLaborWriteOffGrossPct
        '
        Me.txtLaborWriteOffGrossPct.Height = 0.1875!
        Me.txtLaborWriteOffGrossPct.Left = 6.437!
        Me.txtLaborWriteOffGrossPct.Name = "txtLaborWriteOffGrossPct"
        Me.txtLaborWriteOffGrossPct.OutputFormat = "n"
        Me.txtLaborWriteOffGrossPct.Style = "font-size: 8pt; text-align: right"
        Me.txtLaborWriteOffGrossPct.Text = Nothing
        Me.txtLaborWriteOffGrossPct.Top = 7.83375!
        Me.txtLaborWriteOffGrossPct.Width = 0.875!
        '
        'txtOutsideCostsWriteOffPct
        '
        Me.txtOutsideCostsWriteOffPct.Height = 0.1875!
        Me.txtOutsideCostsWriteOffPct.Left = 6.437!
        Me.txtOutsideCostsWriteOffPct.Name = "txtOutsideCostsWriteOffPct"
        Me.txtOutsideCostsWriteOffPct.OutputFormat = "n"
        Me.txtOutsideCostsWriteOffPct.Style = "font-size: 8pt; text-align: right"
        Me.txtOutsideCostsWriteOffPct.Text = Nothing
        Me.txtOutsideCostsWriteOffPct.Top = 8.083752!
        Me.txtOutsideCostsWriteOffPct.Width = 0.875!
        '
        'txtInsideCostWriteOff
        '
        Me.txtInsideCostWriteOff.Height = 0.1875!
        Me.txtInsideCostWriteOff.Left = 6.437!
        Me.txtInsideCostWriteOff.Name = "txtInsideCostWriteOff"
        Me.txtInsideCostWriteOff.OutputFormat = "n"
        Me.txtInsideCostWriteOff.Style = "font-size: 8pt; text-align: right"
        Me.txtInsideCostWriteOff.Text = Nothing
        Me.txtInsideCostWriteOff.Top = 8.333757!
        Me.txtInsideCostWriteOff.Width = 0.875!
        '
        'Label36
        '
        Me.Label36.Height = 0.1875!
        Me.Label36.HyperLink = Nothing
        Me.Label36.Left = 0.1245!
        Me.Label36.Name = "Label36"
        Me.Label36.Style = "font-size: 8pt; font-style: italic"
        Me.Label36.Text = "Total Write Off Amount"
        Me.Label36.Top = 8.583763!
        Me.Label36.Width = 4.625!
        '
        'txtTotalWriteOff
        '
        Me.txtTotalWriteOff.Height = 0.1875!
        Me.txtTotalWriteOff.Left = 4.7495!
        Me.txtTotalWriteOff.Name = "txtTotalWriteOff"
        Me.txtTotalWriteOff.OutputFormat = "n"
        Me.txtTotalWriteOff.Style = "font-size: 8pt; font-style: italic; text-align: right"
        Me.txtTotalWriteOff.Text = Nothing
        Me.txtTotalWriteOff.Top = 8.583763!
        Me.txtTotalWriteOff.Width = 1.6875!
        '
        'txtTotalWriteOffPct
        '
        Me.txtTotalWriteOffPct.Height = 0.1875!
        Me.txtTotalWriteOffPct.Left = 6.437!
        Me.txtTotalWriteOffPct.Name = "txtTotalWriteOffPct"
        Me.txtTotalWriteOffPct.OutputFormat = "n"
        Me.txtTotalWriteOffPct.Style = "font-size: 8pt; font-style: italic; text-align: right"
        Me.txtTotalWriteOffPct.Text = Nothing
        Me.txtTotalWriteOffPct.Top = 8.583763!
        Me.txtTotalWriteOffPct.Width = 0.875!
        '
        'Label55
        '
        Me.Label55.Height = 0.1875!
        Me.Label55.HyperLink = Nothing
        Me.Label55.Left = 0.12525!
        Me.Label55.Name = "Label55"
        Me.Label55.Style = "font-size: 8pt"
        Me.Label55.Text = "Outside Costs"
        Me.Label55.Top = 4.91551!
        Me.Label55.Width = 4.625!
        '
        'txtAccruedExpNet
        '
        Me.txtAccruedExpNet.DataField = "OutsideCosts"
        Me.txtAccruedExpNet.Height = 0.1875!
        Me.txtAccruedExpNet.Left = 4.75025!
        Me.txtAccruedExpNet.Name = "txtAccruedExpNet"
        Me.txtAccruedExpNet.OutputFormat = "n"
        Me.txtAccruedExpNet.Style = "font-size: 8pt; text-align: right"
        Me.txtAccruedExpNet.Text = Nothing
        Me.txtAccruedExpNet.Top = 4.91551!
        Me.txtAccruedExpNet.Width = 1.6875!
        '
        'txtOutsideCostsPct
        '
        Me.txtOutsideCostsPct.Height = 0.1875!
        Me.txtOutsideCostsPct.Left = 6.43775!
        Me.txtOutsideCostsPct.Name = "txtOutsideCostsPct"
        Me.txtOutsideCostsPct.OutputFormat = "n"
        Me.txtOutsideCostsPct.Style = "font-size: 8pt; text-align: right"
        Me.txtOutsideCostsPct.Text = Nothing
        Me.txtOutsideCostsPct.Top = 4.91551!
        Me.txtOutsideCostsPct.Width = 0.875!
        '
        'Label56
        '
        Me.Label56.Height = 0.1875!
        Me.Label56.HyperLink = Nothing
        Me.Label56.Left = 0.12525!
        Me.Label56.Name = "Label56"
        Me.Label56.Style = "font-size: 8pt; font-style: normal"
        Me.Label56.Text = "Outside Media Costs"
        Me.Label56.Top = 3.989!
        Me.Label56.Width = 4.625!
        '
        'WIPVoucherAssetAccountAmount1
        '
        Me.WIPVoucherAssetAccountAmount1.DataField = "OutsideMediaCostsUnbilled"
        Me.WIPVoucherAssetAccountAmount1.Height = 0.1875!
        Me.WIPVoucherAssetAccountAmount1.Left = 4.75025!
        Me.WIPVoucherAssetAccountAmount1.Name = "WIPVoucherAssetAccountAmount1"
        Me.WIPVoucherAssetAccountAmount1.OutputFormat = "n"
        Me.WIPVoucherAssetAccountAmount1.Style = "font-size: 8pt; font-style: normal; text-align: right"
        Me.WIPVoucherAssetAccountAmount1.Text = Nothing
        Me.WIPVoucherAssetAccountAmount1.Top = 3.989!
        Me.WIPVoucherAssetAccountAmount1.Width = 1.6875!
        '
        'txtTotalWIP
        '
        Me.txtTotalWIP.Height = 0.1875!
        Me.txtTotalWIP.Left = 4.75025!
        Me.txtTotalWIP.Name = "txtTotalWIP"
        Me.txtTotalWIP.OutputFormat = "n"
        Me.txtTotalWIP.Style = "font-size: 8pt; font-style: normal; text-align: right"
        Me.txtTotalWIP.Text = Nothing
        Me.txtTotalWIP.Top = 4.207754!
        Me.txtTotalWIP.Width = 1.6875!
        '
        'Label57
        '
        Me.Label57.Height = 0.1875!
        Me.Label57.HyperLink = Nothing
        Me.Label57.Left = 0.12525!
        Me.Label57.Name = "Label57"
        Me.Label57.Style = "font-size: 8pt; font-style: normal"
        Me.Label57.Text = "Total WIP"
        Me.Label57.Top = 4.207754!
        Me.Label57.Width = 4.625!
        '
        'Label58
        '
        Me.Label58.Height = 0.1875!
        Me.Label58.HyperLink = Nothing
        Me.Label58.Left = 0.12525!
        Me.Label58.Name = "Label58"
        Me.Label58.Style = "font-size: 8pt; font-style: normal"
        Me.Label58.Text = "Inside Labor Cost"
        Me.Label58.Top = 5.790524!
        Me.Label58.Width = 4.625!
        '
        'InsideCostsNetApproved1
        '
        Me.InsideCostsNetApproved1.DataField = "LaborNetApproved"
        Me.InsideCostsNetApproved1.Height = 0.1875!
        Me.InsideCostsNetApproved1.Left = 4.75025!
        Me.InsideCostsNetApproved1.Name = "InsideCostsNetApproved1"
        Me.InsideCostsNetApproved1.OutputFormat = "n"
        Me.InsideCostsNetApproved1.Style = "font-size: 8pt; font-style: normal; text-align: right"
        Me.InsideCostsNetApproved1.Text = Nothing
        Me.InsideCostsNetApproved1.Top = 5.790524!
        Me.InsideCostsNetApproved1.Width = 1.6875!
        '
        'txtInsideLaborCostPct
        '
        Me.txtInsideLaborCostPct.Height = 0.1875!
        Me.txtInsideLaborCostPct.Left = 6.43775!
        Me.txtInsideLaborCostPct.Name = "txtInsideLaborCostPct"
        Me.txtInsideLaborCostPct.OutputFormat = "n"
        Me.txtInsideLaborCostPct.Style = "font-size: 8pt; font-style: normal; text-align: right"
        Me.txtInsideLaborCostPct.Text = Nothing
        Me.txtInsideLaborCostPct.Top = 5.790524!
        Me.txtInsideLaborCostPct.Width = 0.875!
        '
        'Label
        '
        Me.Label.Height = 0.1875!
        Me.Label.HyperLink = Nothing
        Me.Label.Left = 0.12525!
        Me.Label.Name = "Label"
        Me.Label.Style = "font-size: 8pt; font-style: normal"
        Me.Label.Text = "Operating Profit"
        Me.Label.Top = 6.009274!
        Me.Label.Width = 4.625!
        '
        'TextBox
        '
        Me.TextBox.DataField = "OperatingProfit"
        Me.TextBox.Height = 0.1875!
        Me.TextBox.Left = 4.75025!
        Me.TextBox.Name = "TextBox"
        Me.TextBox.OutputFormat = "n"
        Me.TextBox.Style = "font-size: 8pt; font-style: normal; text-align: right"
        Me.TextBox.Text = Nothing
        Me.TextBox.Top = 6.009274!
        Me.TextBox.Width = 1.6875!
        '
        'txtOperatingProfitPct
        '
        Me.txtOperatingProfitPct.Height = 0.1875!
        Me.txtOperatingProfitPct.Left = 6.43775!
        Me.txtOperatingProfitPct.Name = "txtOperatingProfitPct"
        Me.txtOperatingProfitPct.OutputFormat = "n"
        Me.txtOperatingProfitPct.Style = "font-size: 8pt; font-style: normal; text-align: right"
        Me.txtOperatingProfitPct.Text = Nothing
        Me.txtOperatingProfitPct.Top = 6.009274!
        Me.txtOperatingProfitPct.Width = 0.875!
        '
        'Label1
        '
        Me.Label1.Height = 0.1875!
        Me.Label1.HyperLink = Nothing
        Me.Label1.Left = 0.12525!
        Me.Label1.Name = "Label1"
        Me.Label1.Style = "font-size: 8pt; font-style: normal"
        Me.Label1.Text = "Other Income"
        Me.Label1.Top = 6.228024!
        Me.Label1.Width = 4.625!
        '
        'TextBox19
        '
        Me.TextBox19.DataField = "OtherIncome"
        Me.TextBox19.Height = 0.1875!
        Me.TextBox19.Left = 4.75025!
        Me.TextBox19.Name = "TextBox19"
        Me.TextBox19.OutputFormat = "n"
        Me.TextBox19.Style = "font-size: 8pt; font-style: normal; text-align: right"
        Me.TextBox19.Text = Nothing
        Me.TextBox19.Top = 6.228024!
        Me.TextBox19.Width = 1.6875!
        '
        'txtOtherIncomePct
        '
        Me.txtOtherIncomePct.Height = 0.1875!
        Me.txtOtherIncomePct.Left = 6.43775!
        Me.txtOtherIncomePct.Name = "txtOtherIncomePct"
        Me.txtOtherIncomePct.OutputFormat = "n"
        Me.txtOtherIncomePct.Style = "font-size: 8pt; font-style: normal; text-align: right"
        Me.txtOtherIncomePct.Text = Nothing
        Me.txtOtherIncomePct.Top = 6.228024!
        Me.txtOtherIncomePct.Width = 0.875!
        '
        'Label2
        '
        Me.Label2.Height = 0.1875!
        Me.Label2.HyperLink = Nothing
        Me.Label2.Left = 0.12525!
        Me.Label2.Name = "Label2"
        Me.Label2.Style = "font-size: 8pt; font-style: normal"
        Me.Label2.Text = "Other Expense"
        Me.Label2.Top = 6.446774!
        Me.Label2.Width = 4.625!
        '
        'TextBox22
        '
        Me.TextBox22.DataField = "OtherExpense"
        Me.TextBox22.Height = 0.1875!
        Me.TextBox22.Left = 4.75025!
        Me.TextBox22.Name = "TextBox22"
        Me.TextBox22.OutputFormat = "n"
        Me.TextBox22.Style = "font-size: 8pt; font-style: normal; text-align: right"
        Me.TextBox22.Text = Nothing
        Me.TextBox22.Top = 6.446774!
        Me.TextBox22.Width = 1.6875!
        '
        'txtOtherExpensePct
        '
        Me.txtOtherExpensePct.Height = 0.1875!
        Me.txtOtherExpensePct.Left = 6.43775!
        Me.txtOtherExpensePct.Name = "txtOtherExpensePct"
        Me.txtOtherExpensePct.OutputFormat = "n"
        Me.txtOtherExpensePct.Style = "font-size: 8pt; font-style: normal; text-align: right"
        Me.txtOtherExpensePct.Text = Nothing
        Me.txtOtherExpensePct.Top = 6.446774!
        Me.txtOtherExpensePct.Width = 0.875!
        '
        'Label3
        '
        Me.Label3.Height = 0.1875!
        Me.Label3.HyperLink = Nothing
        Me.Label3.Left = 0.125!
        Me.Label3.Name = "Label3"
        Me.Label3.Style = "font-size: 8pt"
        Me.Label3.Text = "Labor Contingency"
        Me.Label3.Top = 0.90625!
        Me.Label3.Width = 4.625!
        '
        'txtEstimatedVALLELOR
        '
        Me.txtEstimatedVALLELOR.DataField = "eContingencyTotal"
        Me.txtEstimatedVALLELOR.Height = 0.1875!
        Me.txtEstimatedVALLELOR.Left = 4.75!
        Me.txtEstimatedVALLELOR.Name = "txtEstimatedVALLELOR"
        Me.txtEstimatedVALLELOR.OutputFormat = "n"
        Me.txtEstimatedVALLELOR.Style = "font-size: 8pt; text-align: right"
        Me.txtEstimatedVALLELOR.Text = Nothing
        Me.txtEstimatedVALLELOR.Top = 0.90625!
        Me.txtEstimatedVALLELOR.Width = 1.6875!
        '
        'txtEstimatedVallelorPct
        '
        Me.txtEstimatedVallelorPct.DataField = "eProfitGrossPercent"
        Me.txtEstimatedVallelorPct.Height = 0.1875!
        Me.txtEstimatedVallelorPct.Left = 6.437!
        Me.txtEstimatedVallelorPct.Name = "txtEstimatedVallelorPct"
        Me.txtEstimatedVallelorPct.OutputFormat = "n"
        Me.txtEstimatedVallelorPct.Style = "font-size: 8pt; text-align: right"
        Me.txtEstimatedVallelorPct.Text = Nothing
        Me.txtEstimatedVallelorPct.Top = 1.777!
        Me.txtEstimatedVallelorPct.Width = 0.875!
        '
        'Label4
        '
        Me.Label4.Height = 0.1875!
        Me.Label4.HyperLink = Nothing
        Me.Label4.Left = 0.12!
        Me.Label4.Name = "Label4"
        Me.Label4.Style = "font-size: 8.25pt; font-style: normal"
        Me.Label4.Text = "Net Expenses"
        Me.Label4.Top = 1.564!
        Me.Label4.Width = 4.625!
        '
        'Label5
        '
        Me.Label5.Height = 0.1875!
        Me.Label5.HyperLink = Nothing
        Me.Label5.Left = 0.125!
        Me.Label5.Name = "Label5"
        Me.Label5.Style = "font-size: 8.25pt; font-style: normal"
        Me.Label5.Text = "Gross Profit (VALLELOR)"
        Me.Label5.Top = 1.782!
        Me.Label5.Width = 4.625!
        '
        'Label7
        '
        Me.Label7.Height = 0.1875!
        Me.Label7.HyperLink = Nothing
        Me.Label7.Left = 0.125!
        Me.Label7.Name = "Label7"
        Me.Label7.Style = "font-size: 8.25pt; font-style: normal"
        Me.Label7.Text = "Labor At Net"
        Me.Label7.Top = 2.001!
        Me.Label7.Width = 4.625!
        '
        'Label8
        '
        Me.Label8.Height = 0.1875!
        Me.Label8.HyperLink = Nothing
        Me.Label8.Left = 0.125!
        Me.Label8.Name = "Label8"
        Me.Label8.Style = "font-size: 8.25pt; font-style: normal"
        Me.Label8.Text = "Net Profit"
        Me.Label8.Top = 2.22!
        Me.Label8.Width = 4.625!
        '
        'Label9
        '
        Me.Label9.Height = 0.1875!
        Me.Label9.HyperLink = Nothing
        Me.Label9.Left = 0.125!
        Me.Label9.Name = "Label9"
        Me.Label9.Style = "font-size: 8.25pt; font-style: normal"
        Me.Label9.Text = "Sales Tax"
        Me.Label9.Top = 2.44!
        Me.Label9.Width = 4.625!
        '
        'Label10
        '
        Me.Label10.Height = 0.1875!
        Me.Label10.HyperLink = Nothing
        Me.Label10.Left = 0.125!
        Me.Label10.Name = "Label10"
        Me.Label10.Style = "font-size: 8.25pt; font-style: italic"
        Me.Label10.Text = "Total With Tax"
        Me.Label10.Top = 2.661!
        Me.Label10.Width = 4.625!
        '
        'Label11
        '
        Me.Label11.Height = 0.1875!
        Me.Label11.HyperLink = Nothing
        Me.Label11.Left = 0.12!
        Me.Label11.Name = "Label11"
        Me.Label11.Style = "font-size: 8.25pt; font-style: normal"
        Me.Label11.Text = "Projected Hourly Margin"
        Me.Label11.Top = 2.871!
        Me.Label11.Width = 4.625!
        '
        'TextBox1
        '
        Me.TextBox1.DataField = "eExpenseNet"
        Me.TextBox1.Height = 0.1875!
        Me.TextBox1.Left = 4.75!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.OutputFormat = "n"
        Me.TextBox1.Style = "font-size: 8.25pt; font-style: normal; text-align: right"
        Me.TextBox1.Text = Nothing
        Me.TextBox1.Top = 1.564!
        Me.TextBox1.Width = 1.6875!
        '
        'TextBox21
        '
        Me.TextBox21.DataField = "eProfitGross"
        Me.TextBox21.Height = 0.1875!
        Me.TextBox21.Left = 4.745!
        Me.TextBox21.Name = "TextBox21"
        Me.TextBox21.OutputFormat = "n"
        Me.TextBox21.Style = "font-size: 8.25pt; font-style: normal; text-align: right"
        Me.TextBox21.Text = Nothing
        Me.TextBox21.Top = 1.782!
        Me.TextBox21.Width = 1.6875!
        '
        'TextBox23
        '
        Me.TextBox23.DataField = "eLaborNet"
        Me.TextBox23.Height = 0.1875!
        Me.TextBox23.Left = 4.75!
        Me.TextBox23.Name = "TextBox23"
        Me.TextBox23.OutputFormat = "n"
        Me.TextBox23.Style = "font-size: 8.25pt; font-style: normal; text-align: right"
        Me.TextBox23.Text = Nothing
        Me.TextBox23.Top = 2.001!
        Me.TextBox23.Width = 1.6875!
        '
        'TextBox24
        '
        Me.TextBox24.DataField = "eProfitNet"
        Me.TextBox24.Height = 0.1875!
        Me.TextBox24.Left = 4.75!
        Me.TextBox24.Name = "TextBox24"
        Me.TextBox24.OutputFormat = "n"
        Me.TextBox24.Style = "font-size: 8.25pt; font-style: normal; text-align: right"
        Me.TextBox24.Text = Nothing
        Me.TextBox24.Top = 2.22!
        Me.TextBox24.Width = 1.6875!
        '
        'TextBox25
        '
        Me.TextBox25.DataField = "eTaxableTotal"
        Me.TextBox25.Height = 0.1875!
        Me.TextBox25.Left = 4.745!
        Me.TextBox25.Name = "TextBox25"
        Me.TextBox25.OutputFormat = "n"
        Me.TextBox25.Style = "font-size: 8.25pt; font-style: normal; text-align: right"
        Me.TextBox25.Text = Nothing
        Me.TextBox25.Top = 2.44!
        Me.TextBox25.Width = 1.6875!
        '
        'TextBox26
        '
        Me.TextBox26.DataField = "eTotalWithTax"
        Me.TextBox26.Height = 0.1875!
        Me.TextBox26.Left = 4.75!
        Me.TextBox26.Name = "TextBox26"
        Me.TextBox26.OutputFormat = "n"
        Me.TextBox26.Style = "font-size: 8.25pt; font-style: italic; text-align: right"
        Me.TextBox26.Text = Nothing
        Me.TextBox26.Top = 2.661!
        Me.TextBox26.Width = 1.6875!
        '
        'TextBox27
        '
        Me.TextBox27.DataField = "eHourlyMargin"
        Me.TextBox27.Height = 0.1875!
        Me.TextBox27.Left = 4.75!
        Me.TextBox27.Name = "TextBox27"
        Me.TextBox27.OutputFormat = "n"
        Me.TextBox27.Style = "font-size: 8.25pt; font-style: normal; text-align: right"
        Me.TextBox27.Text = Nothing
        Me.TextBox27.Top = 2.871!
        Me.TextBox27.Width = 1.6875!
        '
        'Label12
        '
        Me.Label12.Height = 0.1875!
        Me.Label12.HyperLink = Nothing
        Me.Label12.Left = 0.125!
        Me.Label12.Name = "Label12"
        Me.Label12.Style = "font-size: 8pt"
        Me.Label12.Text = "Realized Avg. Hourly Rate"
        Me.Label12.Top = 6.883!
        Me.Label12.Width = 4.625!
        '
        'Label13
        '
        Me.Label13.Height = 0.1875!
        Me.Label13.HyperLink = Nothing
        Me.Label13.Left = 0.112!
        Me.Label13.Name = "Label13"
        Me.Label13.Style = "font-size: 8pt"
        Me.Label13.Text = "Realized Avg. Hourly Cost"
        Me.Label13.Top = 7.103!
        Me.Label13.Width = 4.625!
        '
        'Label14
        '
        Me.Label14.Height = 0.1875!
        Me.Label14.HyperLink = Nothing
        Me.Label14.Left = 0.125!
        Me.Label14.Name = "Label14"
        Me.Label14.Style = "font-size: 8pt"
        Me.Label14.Text = "Realized Avg. Hourly Margin"
        Me.Label14.Top = 7.333!
        Me.Label14.Width = 4.625!
        '
        'txtRealizedAvgHourlyRate2
        '
        Me.txtRealizedAvgHourlyRate2.Height = 0.1875!
        Me.txtRealizedAvgHourlyRate2.Left = 4.75!
        Me.txtRealizedAvgHourlyRate2.Name = "txtRealizedAvgHourlyRate2"
        Me.txtRealizedAvgHourlyRate2.OutputFormat = "n"
        Me.txtRealizedAvgHourlyRate2.Style = "font-size: 8pt; font-style: normal; text-align: right"
        Me.txtRealizedAvgHourlyRate2.Text = Nothing
        Me.txtRealizedAvgHourlyRate2.Top = 6.883!
        Me.txtRealizedAvgHourlyRate2.Width = 1.6875!
        '
        'txtRealizedAvgHourlyCost
        '
        Me.txtRealizedAvgHourlyCost.Height = 0.1875!
        Me.txtRealizedAvgHourlyCost.Left = 4.75!
        Me.txtRealizedAvgHourlyCost.Name = "txtRealizedAvgHourlyCost"
        Me.txtRealizedAvgHourlyCost.OutputFormat = "n"
        Me.txtRealizedAvgHourlyCost.Style = "font-size: 8pt; font-style: normal; text-align: right"
        Me.txtRealizedAvgHourlyCost.Text = Nothing
        Me.txtRealizedAvgHourlyCost.Top = 7.103!
        Me.txtRealizedAvgHourlyCost.Width = 1.6875!
        '
        'txtRealizedAvgHourlyMargin
        '
        Me.txtRealizedAvgHourlyMargin.Height = 0.1875!
        Me.txtRealizedAvgHourlyMargin.Left = 4.75!
        Me.txtRealizedAvgHourlyMargin.Name = "txtRealizedAvgHourlyMargin"
        Me.txtRealizedAvgHourlyMargin.OutputFormat = "n"
        Me.txtRealizedAvgHourlyMargin.Style = "font-size: 8pt; font-style: normal; text-align: right"
        Me.txtRealizedAvgHourlyMargin.Text = Nothing
        Me.txtRealizedAvgHourlyMargin.Top = 7.333!
        Me.txtRealizedAvgHourlyMargin.Width = 1.6875!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Height = 0.0!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'rptProjectSnapshot
        '
        OleDBDataSource1.ConnectionString = ""
        OleDBDataSource1.SQL = ""
        Me.DataSource = OleDBDataSource1
        Me.PageSettings.DefaultPaperSize = False
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Portrait
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperKind = System.Drawing.Printing.PaperKind.Custom
        Me.PageSettings.PaperName = "Custom paper"
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.5!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font" & _
                    "-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold;" & _
                    " font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" & _
                    "size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label37, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label38, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.VoucherCostWriteOff1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBudgetHoursPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ActualHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActualHoursPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label39, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRemainingBudgetHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRemainingBudgetHoursPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label40, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProjAvgHourlyRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label41, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRealizedAvgHourlyRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label42, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBudgetFromApprovedEstimates, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBudgetFromApprovedEstimatesPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label43, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBudgetFromApprovedChangeOrders, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBudgetFromApprovedChangeOrdersPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label44, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalApprovedBudget, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalApprovedBudgetPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label45, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalActualBillable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalActualBillablePct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label46, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRemainingBudgetAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRemainingBudgetAmountPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label47, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label48, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label49, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRemainingToBill, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOpenUnappliedAdvBillPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalStdBillingPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label51, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalAmountBilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRemainingToBillPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox28, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox29, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox32, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox33, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalAmountBilledPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFutureAllocatedHoursPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox30, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAllocatedHoursPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox31, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalAdvBillingPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label52, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label53, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label54, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProjectNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStatus, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBillingStatus, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClient, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblClient, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field32, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label21, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.eLaborGross, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label22, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.EstimateExpenseNet1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label23, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProjProfit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProjProfitPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label24, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtWIPLabor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label25, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label26, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotBillableAmt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label27, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label29, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalAmtBilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtIndirectExpNet, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRevenuePct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtVALLELORPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label30, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProjectGrossProfit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtInsideExpenseCostPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label31, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label32, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UnbilledLabor3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtExpensesDirectPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProjectNetProfit, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNetProfitPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label33, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label34, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label35, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LaborNet1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LaborNet2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InsideCostWriteOff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLaborWriteOffGrossPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOutsideCostsWriteOffPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtInsideCostWriteOff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label36, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalWriteOff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalWriteOffPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label55, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAccruedExpNet, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOutsideCostsPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label56, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WIPVoucherAssetAccountAmount1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalWIP, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label57, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label58, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InsideCostsNetApproved1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtInsideLaborCostPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOperatingProfitPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOtherIncomePct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox22, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOtherExpensePct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstimatedVALLELOR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstimatedVallelorPct, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox21, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox23, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox24, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox25, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox26, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox27, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRealizedAvgHourlyRate2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRealizedAvgHourlyCost, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRealizedAvgHourlyMargin, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

End Class
End Namespace
