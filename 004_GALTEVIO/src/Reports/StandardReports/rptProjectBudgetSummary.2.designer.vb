Imports System.ComponentModel

Namespace Reports.StandardReports
Partial Public Class rptProjectBudgetSummary
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Private WithEvents txtProjectName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtLaborGross As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtUnbilledExpenses As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTotalGross As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtInvoices As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTotalAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtEstimate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtDifference As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtWriteOff As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtEstimateE As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtEstimateL As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtOrdersUnbilled As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox15 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox18 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox19 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Field54 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtUnbilledExpensesGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTotalGrossGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtInvoicesGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTotalAmountGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtEstimateGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtDifferenceGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtWriteOffGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Field55 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtEstimateEGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtEstimateLGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox28 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox29 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox30 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox31 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Field2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Field7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Field10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Field13 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Field16 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Field17 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Field18 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Field19 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Field20 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Field8 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox11 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox13 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox14 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox16 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox17 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtHeader1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Field43 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtUnbilledExpensesGF1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTotalGrossGF1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtInvoicesGF1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTotalAmountGF1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtEstimateGF1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtDifferenceGF1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtWriteOffGF1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtEstimateEGF1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtEstimateLGF1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox8 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox24 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox25 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox26 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox27 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtHeader2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Field32 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtUnbilledExpensesGF2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTotalGrossGF2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtInvoicesGF2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTotalAmountGF2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtEstimateGF2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtDifferenceGF2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtWriteOffGF2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtEstimateEGF2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtEstimateLGF2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox20 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox21 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox22 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox23 As GrapeCity.ActiveReports.SectionReportModel.TextBox

    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Dim resources As ComponentResourceManager = New ComponentResourceManager(GetType(rptProjectBudgetSummary))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtProjectName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtLaborGross = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUnbilledExpenses = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalGross = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtInvoices = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstimate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDifference = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtWriteOff = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstimateE = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstimateL = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtOrdersUnbilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox15 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox18 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox19 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.Field54 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUnbilledExpensesGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalGrossGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtInvoicesGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalAmountGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstimateGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDifferenceGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtWriteOffGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field55 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstimateEGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstimateLGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox28 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox29 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox30 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox31 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field16 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field18 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field19 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox14 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox16 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.Field43 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUnbilledExpensesGF1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalGrossGF1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtInvoicesGF1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalAmountGF1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstimateGF1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDifferenceGF1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtWriteOffGF1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstimateEGF1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstimateLGF1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox24 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox25 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox26 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox27 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.Field32 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUnbilledExpensesGF2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalGrossGF2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtInvoicesGF2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalAmountGF2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstimateGF2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDifferenceGF2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtWriteOffGF2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstimateEGF2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstimateLGF2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox21 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox22 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox23 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtProjectName, ISupportInitialize).BeginInit()
        CType(Me.txtLaborGross, ISupportInitialize).BeginInit()
        CType(Me.txtUnbilledExpenses, ISupportInitialize).BeginInit()
        CType(Me.txtTotalGross, ISupportInitialize).BeginInit()
        CType(Me.txtInvoices, ISupportInitialize).BeginInit()
        CType(Me.txtTotalAmount, ISupportInitialize).BeginInit()
        CType(Me.txtEstimate, ISupportInitialize).BeginInit()
        CType(Me.txtDifference, ISupportInitialize).BeginInit()
        CType(Me.txtWriteOff, ISupportInitialize).BeginInit()
        CType(Me.txtEstimateE, ISupportInitialize).BeginInit()
        CType(Me.txtEstimateL, ISupportInitialize).BeginInit()
        CType(Me.txtOrdersUnbilled, ISupportInitialize).BeginInit()
        CType(Me.TextBox10, ISupportInitialize).BeginInit()
        CType(Me.TextBox12, ISupportInitialize).BeginInit()
        CType(Me.TextBox15, ISupportInitialize).BeginInit()
        CType(Me.TextBox18, ISupportInitialize).BeginInit()
        CType(Me.TextBox19, ISupportInitialize).BeginInit()
        CType(Me.Field54, ISupportInitialize).BeginInit()
        CType(Me.txtUnbilledExpensesGT, ISupportInitialize).BeginInit()
        CType(Me.txtTotalGrossGT, ISupportInitialize).BeginInit()
        CType(Me.txtInvoicesGT, ISupportInitialize).BeginInit()
        CType(Me.txtTotalAmountGT, ISupportInitialize).BeginInit()
        CType(Me.txtEstimateGT, ISupportInitialize).BeginInit()
        CType(Me.txtDifferenceGT, ISupportInitialize).BeginInit()
        CType(Me.txtWriteOffGT, ISupportInitialize).BeginInit()
        CType(Me.Field55, ISupportInitialize).BeginInit()
        CType(Me.txtEstimateEGT, ISupportInitialize).BeginInit()
        CType(Me.txtEstimateLGT, ISupportInitialize).BeginInit()
        CType(Me.TextBox9, ISupportInitialize).BeginInit()
        CType(Me.TextBox28, ISupportInitialize).BeginInit()
        CType(Me.TextBox29, ISupportInitialize).BeginInit()
        CType(Me.TextBox30, ISupportInitialize).BeginInit()
        CType(Me.TextBox31, ISupportInitialize).BeginInit()
        CType(Me.Field2, ISupportInitialize).BeginInit()
        CType(Me.Field7, ISupportInitialize).BeginInit()
        CType(Me.Field10, ISupportInitialize).BeginInit()
        CType(Me.Field13, ISupportInitialize).BeginInit()
        CType(Me.Field16, ISupportInitialize).BeginInit()
        CType(Me.Field17, ISupportInitialize).BeginInit()
        CType(Me.Field18, ISupportInitialize).BeginInit()
        CType(Me.Field19, ISupportInitialize).BeginInit()
        CType(Me.Field20, ISupportInitialize).BeginInit()
        CType(Me.TextBox2, ISupportInitialize).BeginInit()
        CType(Me.TextBox3, ISupportInitialize).BeginInit()
        CType(Me.TextBox4, ISupportInitialize).BeginInit()
        CType(Me.Field8, ISupportInitialize).BeginInit()
        CType(Me.TextBox5, ISupportInitialize).BeginInit()
        CType(Me.TextBox11, ISupportInitialize).BeginInit()
        CType(Me.TextBox1, ISupportInitialize).BeginInit()
        CType(Me.TextBox6, ISupportInitialize).BeginInit()
        CType(Me.TextBox13, ISupportInitialize).BeginInit()
        CType(Me.TextBox14, ISupportInitialize).BeginInit()
        CType(Me.TextBox16, ISupportInitialize).BeginInit()
        CType(Me.TextBox17, ISupportInitialize).BeginInit()
        CType(Me.txtHeader1, ISupportInitialize).BeginInit()
        CType(Me.Field43, ISupportInitialize).BeginInit()
        CType(Me.txtUnbilledExpensesGF1, ISupportInitialize).BeginInit()
        CType(Me.txtTotalGrossGF1, ISupportInitialize).BeginInit()
        CType(Me.txtInvoicesGF1, ISupportInitialize).BeginInit()
        CType(Me.txtTotalAmountGF1, ISupportInitialize).BeginInit()
        CType(Me.txtEstimateGF1, ISupportInitialize).BeginInit()
        CType(Me.txtDifferenceGF1, ISupportInitialize).BeginInit()
        CType(Me.txtWriteOffGF1, ISupportInitialize).BeginInit()
        CType(Me.txtEstimateEGF1, ISupportInitialize).BeginInit()
        CType(Me.txtEstimateLGF1, ISupportInitialize).BeginInit()
        CType(Me.TextBox8, ISupportInitialize).BeginInit()
        CType(Me.TextBox24, ISupportInitialize).BeginInit()
        CType(Me.TextBox25, ISupportInitialize).BeginInit()
        CType(Me.TextBox26, ISupportInitialize).BeginInit()
        CType(Me.TextBox27, ISupportInitialize).BeginInit()
        CType(Me.txtHeader2, ISupportInitialize).BeginInit()
        CType(Me.Field32, ISupportInitialize).BeginInit()
        CType(Me.txtUnbilledExpensesGF2, ISupportInitialize).BeginInit()
        CType(Me.txtTotalGrossGF2, ISupportInitialize).BeginInit()
        CType(Me.txtInvoicesGF2, ISupportInitialize).BeginInit()
        CType(Me.txtTotalAmountGF2, ISupportInitialize).BeginInit()
        CType(Me.txtEstimateGF2, ISupportInitialize).BeginInit()
        CType(Me.txtDifferenceGF2, ISupportInitialize).BeginInit()
        CType(Me.txtWriteOffGF2, ISupportInitialize).BeginInit()
        CType(Me.txtEstimateEGF2, ISupportInitialize).BeginInit()
        CType(Me.txtEstimateLGF2, ISupportInitialize).BeginInit()
        CType(Me.TextBox7, ISupportInitialize).BeginInit()
        CType(Me.TextBox20, ISupportInitialize).BeginInit()
        CType(Me.TextBox21, ISupportInitialize).BeginInit()
        CType(Me.TextBox22, ISupportInitialize).BeginInit()
        CType(Me.TextBox23, ISupportInitialize).BeginInit()
        CType(Me, ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtProjectName, Me.txtLaborGross, Me.txtUnbilledExpenses, Me.txtTotalGross, Me.txtInvoices, Me.txtTotalAmount, Me.txtEstimate, Me.txtDifference, Me.txtWriteOff, Me.txtEstimateE, Me.txtEstimateL, Me.txtOrdersUnbilled, Me.TextBox10, Me.TextBox12, Me.TextBox15, Me.TextBox18, Me.TextBox19})
        Me.Detail.Height = 0.15625!
        Me.Detail.Name = "Detail"
        '
        'txtProjectName
        '
        Me.txtProjectName.Border.BottomColor = System.Drawing.Color.FromArgb(224, 224, 224)
        Me.txtProjectName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtProjectName.Height = 0.125!
        Me.txtProjectName.Left = -0.03125023!
        Me.txtProjectName.Name = "txtProjectName"
        Me.txtProjectName.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtProjectName.Tag = "detail"
        Me.txtProjectName.Text = Nothing
        Me.txtProjectName.Top = 0!
        Me.txtProjectName.Width = 2.166667!
        '
        'txtLaborGross
        '
        Me.txtLaborGross.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtLaborGross.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtLaborGross.DataField = "LaborUnbilled"
        Me.txtLaborGross.Height = 0.125!
        Me.txtLaborGross.Left = 2.161806!
        Me.txtLaborGross.Name = "txtLaborGross"
        Me.txtLaborGross.OutputFormat = resources.GetString("txtLaborGross.OutputFormat")
        Me.txtLaborGross.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtLaborGross.Tag = "detail"
        Me.txtLaborGross.Text = Nothing
        Me.txtLaborGross.Top = 0!
        Me.txtLaborGross.Width = 0.5597223!
        '
        'txtUnbilledExpenses
        '
        Me.txtUnbilledExpenses.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtUnbilledExpenses.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUnbilledExpenses.Height = 0.125!
        Me.txtUnbilledExpenses.Left = 2.721528!
        Me.txtUnbilledExpenses.Name = "txtUnbilledExpenses"
        Me.txtUnbilledExpenses.OutputFormat = resources.GetString("txtUnbilledExpenses.OutputFormat")
        Me.txtUnbilledExpenses.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtUnbilledExpenses.Tag = "detail"
        Me.txtUnbilledExpenses.Text = Nothing
        Me.txtUnbilledExpenses.Top = 0!
        Me.txtUnbilledExpenses.Width = 0.5597223!
        '
        'txtTotalGross
        '
        Me.txtTotalGross.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtTotalGross.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalGross.Height = 0.125!
        Me.txtTotalGross.Left = 3.96875!
        Me.txtTotalGross.Name = "txtTotalGross"
        Me.txtTotalGross.OutputFormat = resources.GetString("txtTotalGross.OutputFormat")
        Me.txtTotalGross.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtTotalGross.Tag = "detail"
        Me.txtTotalGross.Text = Nothing
        Me.txtTotalGross.Top = 0!
        Me.txtTotalGross.Width = 0.5597223!
        '
        'txtInvoices
        '
        Me.txtInvoices.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtInvoices.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtInvoices.DataField = "InvoiceAmount"
        Me.txtInvoices.Height = 0.125!
        Me.txtInvoices.Left = 4.528472!
        Me.txtInvoices.Name = "txtInvoices"
        Me.txtInvoices.OutputFormat = resources.GetString("txtInvoices.OutputFormat")
        Me.txtInvoices.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtInvoices.Tag = "detail"
        Me.txtInvoices.Text = Nothing
        Me.txtInvoices.Top = 0!
        Me.txtInvoices.Width = 0.5597223!
        '
        'txtTotalAmount
        '
        Me.txtTotalAmount.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtTotalAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalAmount.Height = 0.125!
        Me.txtTotalAmount.Left = 5.088194!
        Me.txtTotalAmount.Name = "txtTotalAmount"
        Me.txtTotalAmount.OutputFormat = resources.GetString("txtTotalAmount.OutputFormat")
        Me.txtTotalAmount.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtTotalAmount.Tag = "detail"
        Me.txtTotalAmount.Text = Nothing
        Me.txtTotalAmount.Top = 0!
        Me.txtTotalAmount.Width = 0.5597223!
        '
        'txtEstimate
        '
        Me.txtEstimate.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtEstimate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtEstimate.Height = 0.125!
        Me.txtEstimate.Left = 6.767362!
        Me.txtEstimate.Name = "txtEstimate"
        Me.txtEstimate.OutputFormat = resources.GetString("txtEstimate.OutputFormat")
        Me.txtEstimate.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtEstimate.Tag = "detail"
        Me.txtEstimate.Text = Nothing
        Me.txtEstimate.Top = 0!
        Me.txtEstimate.Width = 0.5597223!
        '
        'txtDifference
        '
        Me.txtDifference.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtDifference.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDifference.Height = 0.125!
        Me.txtDifference.Left = 7.327083!
        Me.txtDifference.Name = "txtDifference"
        Me.txtDifference.OutputFormat = resources.GetString("txtDifference.OutputFormat")
        Me.txtDifference.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtDifference.Tag = "detail"
        Me.txtDifference.Text = Nothing
        Me.txtDifference.Top = 0!
        Me.txtDifference.Width = 0.61!
        '
        'txtWriteOff
        '
        Me.txtWriteOff.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtWriteOff.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtWriteOff.Height = 0.125!
        Me.txtWriteOff.Left = 7.93!
        Me.txtWriteOff.Name = "txtWriteOff"
        Me.txtWriteOff.OutputFormat = resources.GetString("txtWriteOff.OutputFormat")
        Me.txtWriteOff.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtWriteOff.Tag = "detail"
        Me.txtWriteOff.Text = Nothing
        Me.txtWriteOff.Top = 0!
        Me.txtWriteOff.Width = 0.51!
        '
        'txtEstimateE
        '
        Me.txtEstimateE.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtEstimateE.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtEstimateE.Height = 0.125!
        Me.txtEstimateE.Left = 6.20764!
        Me.txtEstimateE.Name = "txtEstimateE"
        Me.txtEstimateE.OutputFormat = resources.GetString("txtEstimateE.OutputFormat")
        Me.txtEstimateE.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtEstimateE.Tag = "detail"
        Me.txtEstimateE.Text = Nothing
        Me.txtEstimateE.Top = 0!
        Me.txtEstimateE.Width = 0.5597223!
        '
        'txtEstimateL
        '
        Me.txtEstimateL.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtEstimateL.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtEstimateL.Height = 0.125!
        Me.txtEstimateL.Left = 5.647917!
        Me.txtEstimateL.Name = "txtEstimateL"
        Me.txtEstimateL.OutputFormat = resources.GetString("txtEstimateL.OutputFormat")
        Me.txtEstimateL.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtEstimateL.Tag = "detail"
        Me.txtEstimateL.Text = Nothing
        Me.txtEstimateL.Top = 0!
        Me.txtEstimateL.Width = 0.5597223!
        '
        'txtOrdersUnbilled
        '
        Me.txtOrdersUnbilled.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.txtOrdersUnbilled.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtOrdersUnbilled.DataField = "OrdersUnbilled"
        Me.txtOrdersUnbilled.Height = 0.125!
        Me.txtOrdersUnbilled.Left = 3.28125!
        Me.txtOrdersUnbilled.Name = "txtOrdersUnbilled"
        Me.txtOrdersUnbilled.OutputFormat = resources.GetString("txtOrdersUnbilled.OutputFormat")
        Me.txtOrdersUnbilled.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtOrdersUnbilled.Tag = "detail"
        Me.txtOrdersUnbilled.Text = Nothing
        Me.txtOrdersUnbilled.Top = 0!
        Me.txtOrdersUnbilled.Width = 0.6875!
        '
        'TextBox10
        '
        Me.TextBox10.Border.BottomColor = System.Drawing.Color.FromArgb(224, 224, 224)
        Me.TextBox10.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox10.DataField = "ClientNotes"
        Me.TextBox10.Height = 0.125!
        Me.TextBox10.Left = 10.569!
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox10.Tag = "detail"
        Me.TextBox10.Text = Nothing
        Me.TextBox10.Top = 0!
        Me.TextBox10.Width = 1.597943!
        '
        'TextBox12
        '
        Me.TextBox12.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.TextBox12.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox12.DataField = "AllocatedHours"
        Me.TextBox12.Height = 0.125!
        Me.TextBox12.Left = 8.529!
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.OutputFormat = resources.GetString("TextBox12.OutputFormat")
        Me.TextBox12.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox12.Tag = "detail"
        Me.TextBox12.Text = Nothing
        Me.TextBox12.Top = 0!
        Me.TextBox12.Width = 0.4!
        '
        'TextBox15
        '
        Me.TextBox15.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.TextBox15.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox15.DataField = "AllocatedGross"
        Me.TextBox15.Height = 0.125!
        Me.TextBox15.Left = 8.929001!
        Me.TextBox15.Name = "TextBox15"
        Me.TextBox15.OutputFormat = resources.GetString("TextBox15.OutputFormat")
        Me.TextBox15.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox15.Tag = "detail"
        Me.TextBox15.Text = Nothing
        Me.TextBox15.Top = 0!
        Me.TextBox15.Width = 0.63!
        '
        'TextBox18
        '
        Me.TextBox18.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.TextBox18.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox18.DataField = "FutureAllocatedHours"
        Me.TextBox18.Height = 0.125!
        Me.TextBox18.Left = 9.549001!
        Me.TextBox18.Name = "TextBox18"
        Me.TextBox18.OutputFormat = resources.GetString("TextBox18.OutputFormat")
        Me.TextBox18.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox18.Tag = "detail"
        Me.TextBox18.Text = Nothing
        Me.TextBox18.Top = 0!
        Me.TextBox18.Width = 0.4!
        '
        'TextBox19
        '
        Me.TextBox19.Border.BottomColor = System.Drawing.Color.FromArgb(192, 192, 192)
        Me.TextBox19.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox19.DataField = "FutureAllocatedGross"
        Me.TextBox19.Height = 0.125!
        Me.TextBox19.Left = 9.949!
        Me.TextBox19.Name = "TextBox19"
        Me.TextBox19.OutputFormat = resources.GetString("TextBox19.OutputFormat")
        Me.TextBox19.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox19.Tag = "detail"
        Me.TextBox19.Text = Nothing
        Me.TextBox19.Top = 0!
        Me.TextBox19.Width = 0.6199996!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field54, Me.txtUnbilledExpensesGT, Me.txtTotalGrossGT, Me.txtInvoicesGT, Me.txtTotalAmountGT, Me.txtEstimateGT, Me.txtDifferenceGT, Me.txtWriteOffGT, Me.Field55, Me.txtEstimateEGT, Me.txtEstimateLGT, Me.TextBox9, Me.TextBox28, Me.TextBox29, Me.TextBox30, Me.TextBox31})
        Me.ReportFooter.Height = 0.2597222!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'Field54
        '
        Me.Field54.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.Field54.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field54.DataField = "LaborUnbilled"
        Me.Field54.Height = 0.125!
        Me.Field54.Left = 2.1875!
        Me.Field54.Name = "Field54"
        Me.Field54.OutputFormat = resources.GetString("Field54.OutputFormat")
        Me.Field54.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Field54.SummaryGroup = "GroupHeader2"
        Me.Field54.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.Field54.Text = Nothing
        Me.Field54.Top = 0.03125!
        Me.Field54.Width = 0.5597223!
        '
        'txtUnbilledExpensesGT
        '
        Me.txtUnbilledExpensesGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtUnbilledExpensesGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUnbilledExpensesGT.Height = 0.125!
        Me.txtUnbilledExpensesGT.Left = 2.747222!
        Me.txtUnbilledExpensesGT.Name = "txtUnbilledExpensesGT"
        Me.txtUnbilledExpensesGT.OutputFormat = resources.GetString("txtUnbilledExpensesGT.OutputFormat")
        Me.txtUnbilledExpensesGT.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtUnbilledExpensesGT.Text = Nothing
        Me.txtUnbilledExpensesGT.Top = 0.03125!
        Me.txtUnbilledExpensesGT.Width = 0.5597223!
        '
        'txtTotalGrossGT
        '
        Me.txtTotalGrossGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtTotalGrossGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalGrossGT.Height = 0.125!
        Me.txtTotalGrossGT.Left = 3.994444!
        Me.txtTotalGrossGT.Name = "txtTotalGrossGT"
        Me.txtTotalGrossGT.OutputFormat = resources.GetString("txtTotalGrossGT.OutputFormat")
        Me.txtTotalGrossGT.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtTotalGrossGT.Text = Nothing
        Me.txtTotalGrossGT.Top = 0.03125!
        Me.txtTotalGrossGT.Width = 0.5597223!
        '
        'txtInvoicesGT
        '
        Me.txtInvoicesGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtInvoicesGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtInvoicesGT.DataField = "InvoiceAmount"
        Me.txtInvoicesGT.Height = 0.125!
        Me.txtInvoicesGT.Left = 4.554167!
        Me.txtInvoicesGT.Name = "txtInvoicesGT"
        Me.txtInvoicesGT.OutputFormat = resources.GetString("txtInvoicesGT.OutputFormat")
        Me.txtInvoicesGT.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtInvoicesGT.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtInvoicesGT.Text = Nothing
        Me.txtInvoicesGT.Top = 0.03125!
        Me.txtInvoicesGT.Width = 0.5597223!
        '
        'txtTotalAmountGT
        '
        Me.txtTotalAmountGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtTotalAmountGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalAmountGT.Height = 0.125!
        Me.txtTotalAmountGT.Left = 5.11389!
        Me.txtTotalAmountGT.Name = "txtTotalAmountGT"
        Me.txtTotalAmountGT.OutputFormat = resources.GetString("txtTotalAmountGT.OutputFormat")
        Me.txtTotalAmountGT.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtTotalAmountGT.Text = Nothing
        Me.txtTotalAmountGT.Top = 0.03125!
        Me.txtTotalAmountGT.Width = 0.5597223!
        '
        'txtEstimateGT
        '
        Me.txtEstimateGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtEstimateGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtEstimateGT.Height = 0.125!
        Me.txtEstimateGT.Left = 6.793057!
        Me.txtEstimateGT.Name = "txtEstimateGT"
        Me.txtEstimateGT.OutputFormat = resources.GetString("txtEstimateGT.OutputFormat")
        Me.txtEstimateGT.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtEstimateGT.Text = Nothing
        Me.txtEstimateGT.Top = 0.03125!
        Me.txtEstimateGT.Width = 0.5597223!
        '
        'txtDifferenceGT
        '
        Me.txtDifferenceGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtDifferenceGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDifferenceGT.Height = 0.125!
        Me.txtDifferenceGT.Left = 7.352778!
        Me.txtDifferenceGT.Name = "txtDifferenceGT"
        Me.txtDifferenceGT.OutputFormat = resources.GetString("txtDifferenceGT.OutputFormat")
        Me.txtDifferenceGT.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtDifferenceGT.Text = Nothing
        Me.txtDifferenceGT.Top = 0.03125!
        Me.txtDifferenceGT.Width = 0.61!
        '
        'txtWriteOffGT
        '
        Me.txtWriteOffGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtWriteOffGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtWriteOffGT.Height = 0.125!
        Me.txtWriteOffGT.Left = 7.93!
        Me.txtWriteOffGT.Name = "txtWriteOffGT"
        Me.txtWriteOffGT.OutputFormat = resources.GetString("txtWriteOffGT.OutputFormat")
        Me.txtWriteOffGT.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtWriteOffGT.Text = Nothing
        Me.txtWriteOffGT.Top = 0.03125!
        Me.txtWriteOffGT.Width = 0.51!
        '
        'Field55
        '
        Me.Field55.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.Field55.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field55.Height = 0.125!
        Me.Field55.Left = -0.2708335!
        Me.Field55.Name = "Field55"
        Me.Field55.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Field55.Text = "Grand Totals"
        Me.Field55.Top = 0.03125!
        Me.Field55.Width = 2.40625!
        '
        'txtEstimateEGT
        '
        Me.txtEstimateEGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtEstimateEGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtEstimateEGT.Height = 0.125!
        Me.txtEstimateEGT.Left = 6.233335!
        Me.txtEstimateEGT.Name = "txtEstimateEGT"
        Me.txtEstimateEGT.OutputFormat = resources.GetString("txtEstimateEGT.OutputFormat")
        Me.txtEstimateEGT.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtEstimateEGT.Text = Nothing
        Me.txtEstimateEGT.Top = 0.03125!
        Me.txtEstimateEGT.Width = 0.5597223!
        '
        'txtEstimateLGT
        '
        Me.txtEstimateLGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtEstimateLGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtEstimateLGT.Height = 0.125!
        Me.txtEstimateLGT.Left = 5.673612!
        Me.txtEstimateLGT.Name = "txtEstimateLGT"
        Me.txtEstimateLGT.OutputFormat = resources.GetString("txtEstimateLGT.OutputFormat")
        Me.txtEstimateLGT.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtEstimateLGT.Text = Nothing
        Me.txtEstimateLGT.Top = 0.03125!
        Me.txtEstimateLGT.Width = 0.5597223!
        '
        'TextBox9
        '
        Me.TextBox9.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.TextBox9.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox9.DataField = "OrdersUnbilled"
        Me.TextBox9.Height = 0.125!
        Me.TextBox9.Left = 3.306944!
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.OutputFormat = resources.GetString("TextBox9.OutputFormat")
        Me.TextBox9.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox9.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TextBox9.Text = Nothing
        Me.TextBox9.Top = 0.03125!
        Me.TextBox9.Width = 0.6875!
        '
        'TextBox28
        '
        Me.TextBox28.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.TextBox28.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox28.DataField = "AllocatedHours"
        Me.TextBox28.Height = 0.125!
        Me.TextBox28.Left = 8.563001!
        Me.TextBox28.Name = "TextBox28"
        Me.TextBox28.OutputFormat = resources.GetString("TextBox28.OutputFormat")
        Me.TextBox28.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox28.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TextBox28.Text = Nothing
        Me.TextBox28.Top = 0.031!
        Me.TextBox28.Width = 0.4!
        '
        'TextBox29
        '
        Me.TextBox29.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.TextBox29.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox29.DataField = "AllocatedGross"
        Me.TextBox29.Height = 0.125!
        Me.TextBox29.Left = 8.973001!
        Me.TextBox29.Name = "TextBox29"
        Me.TextBox29.OutputFormat = resources.GetString("TextBox29.OutputFormat")
        Me.TextBox29.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox29.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TextBox29.Text = Nothing
        Me.TextBox29.Top = 0.031!
        Me.TextBox29.Width = 0.63!
        '
        'TextBox30
        '
        Me.TextBox30.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.TextBox30.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox30.DataField = "FutureAllocatedHours"
        Me.TextBox30.Height = 0.125!
        Me.TextBox30.Left = 9.603001!
        Me.TextBox30.Name = "TextBox30"
        Me.TextBox30.OutputFormat = resources.GetString("TextBox30.OutputFormat")
        Me.TextBox30.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox30.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TextBox30.Text = Nothing
        Me.TextBox30.Top = 0.031!
        Me.TextBox30.Width = 0.4!
        '
        'TextBox31
        '
        Me.TextBox31.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.TextBox31.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox31.DataField = "FutureAllocatedGross"
        Me.TextBox31.Height = 0.125!
        Me.TextBox31.Left = 10.003!
        Me.TextBox31.Name = "TextBox31"
        Me.TextBox31.OutputFormat = resources.GetString("TextBox31.OutputFormat")
        Me.TextBox31.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox31.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TextBox31.Text = Nothing
        Me.TextBox31.Top = 0.031!
        Me.TextBox31.Width = 0.6200008!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field2, Me.Field7, Me.Field10, Me.Field13, Me.Field16, Me.Field17, Me.Field18, Me.Field19, Me.Field20, Me.TextBox2, Me.TextBox3, Me.TextBox4, Me.Field8, Me.TextBox5, Me.TextBox11, Me.TextBox1, Me.TextBox6, Me.TextBox13, Me.TextBox14, Me.TextBox16, Me.TextBox17})
        Me.PageHeader.Height = 0.3645833!
        Me.PageHeader.Name = "PageHeader"
        '
        'Field2
        '
        Me.Field2.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field2.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field2.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field2.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field2.Height = 0.15625!
        Me.Field2.Left = 0!
        Me.Field2.Name = "Field2"
        Me.Field2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.Field2.Tag = "heading"
        Me.Field2.Text = "Project"
        Me.Field2.Top = 0.1875!
        Me.Field2.Width = 2.15625!
        '
        'Field7
        '
        Me.Field7.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field7.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field7.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field7.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field7.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field7.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field7.Height = 0.15625!
        Me.Field7.Left = 2.125!
        Me.Field7.Name = "Field7"
        Me.Field7.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.Field7.Tag = "heading"
        Me.Field7.Text = "Labor"
        Me.Field7.Top = 0.1875!
        Me.Field7.Width = 0.5597223!
        '
        'Field10
        '
        Me.Field10.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field10.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field10.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field10.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field10.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field10.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field10.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field10.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field10.Height = 0.15625!
        Me.Field10.Left = 2.6875!
        Me.Field10.Name = "Field10"
        Me.Field10.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.Field10.Tag = "heading"
        Me.Field10.Text = "Expense"
        Me.Field10.Top = 0.1875!
        Me.Field10.Width = 0.5597223!
        '
        'Field13
        '
        Me.Field13.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field13.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field13.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field13.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field13.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field13.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field13.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field13.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field13.Height = 0.15625!
        Me.Field13.Left = 3.9375!
        Me.Field13.Name = "Field13"
        Me.Field13.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.Field13.Tag = "heading"
        Me.Field13.Text = "Total"
        Me.Field13.Top = 0.1875!
        Me.Field13.Width = 0.5597223!
        '
        'Field16
        '
        Me.Field16.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field16.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field16.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field16.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field16.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field16.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field16.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field16.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field16.Height = 0.15625!
        Me.Field16.Left = 4.5!
        Me.Field16.Name = "Field16"
        Me.Field16.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.Field16.Tag = "heading"
        Me.Field16.Text = "Invoices"
        Me.Field16.Top = 0.1875!
        Me.Field16.Width = 0.5597223!
        '
        'Field17
        '
        Me.Field17.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field17.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field17.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field17.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field17.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field17.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field17.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field17.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field17.Height = 0.15625!
        Me.Field17.Left = 5.0625!
        Me.Field17.Name = "Field17"
        Me.Field17.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.Field17.Tag = "heading"
        Me.Field17.Text = "Total"
        Me.Field17.Top = 0.1875!
        Me.Field17.Width = 0.5597223!
        '
        'Field18
        '
        Me.Field18.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field18.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field18.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field18.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field18.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field18.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field18.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field18.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field18.Height = 0.15625!
        Me.Field18.Left = 6.75!
        Me.Field18.Name = "Field18"
        Me.Field18.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.Field18.Tag = "heading"
        Me.Field18.Text = "Total"
        Me.Field18.Top = 0.1875!
        Me.Field18.Width = 0.5597223!
        '
        'Field19
        '
        Me.Field19.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field19.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field19.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field19.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field19.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field19.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field19.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field19.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field19.Height = 0.15625!
        Me.Field19.Left = 7.3125!
        Me.Field19.Name = "Field19"
        Me.Field19.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.Field19.Tag = "heading"
        Me.Field19.Text = "Diff"
        Me.Field19.Top = 0.1875!
        Me.Field19.Width = 0.61!
        '
        'Field20
        '
        Me.Field20.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field20.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field20.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field20.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field20.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field20.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field20.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field20.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field20.Height = 0.15625!
        Me.Field20.Left = 7.9375!
        Me.Field20.Name = "Field20"
        Me.Field20.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.Field20.Tag = "heading"
        Me.Field20.Text = "Write Off"
        Me.Field20.Top = 0.1875!
        Me.Field20.Width = 0.53!
        '
        'TextBox2
        '
        Me.TextBox2.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Height = 0.15625!
        Me.TextBox2.Left = 6.1875!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox2.Tag = "heading"
        Me.TextBox2.Text = "Expense"
        Me.TextBox2.Top = 0.1875!
        Me.TextBox2.Width = 0.5597223!
        '
        'TextBox3
        '
        Me.TextBox3.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox3.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox3.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox3.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox3.Height = 0.15625!
        Me.TextBox3.Left = 5.625!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox3.Tag = "heading"
        Me.TextBox3.Text = "Labor"
        Me.TextBox3.Top = 0.1875!
        Me.TextBox3.Width = 0.5597223!
        '
        'TextBox4
        '
        Me.TextBox4.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Height = 0.15625!
        Me.TextBox4.Left = 5.642362!
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox4.Tag = "heading"
        Me.TextBox4.Text = "Estimate"
        Me.TextBox4.Top = 0.03125!
        Me.TextBox4.Width = 1.670138!
        '
        'Field8
        '
        Me.Field8.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field8.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field8.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field8.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field8.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field8.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field8.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field8.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field8.Height = 0.15625!
        Me.Field8.Left = 2.15625!
        Me.Field8.Name = "Field8"
        Me.Field8.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.Field8.Tag = "heading"
        Me.Field8.Text = "Unbilled"
        Me.Field8.Top = 0.03125!
        Me.Field8.Width = 2.375!
        '
        'TextBox5
        '
        Me.TextBox5.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.Height = 0.15625!
        Me.TextBox5.Left = 3.25!
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox5.Tag = "heading"
        Me.TextBox5.Text = "Open Orders"
        Me.TextBox5.Top = 0.1875!
        Me.TextBox5.Width = 0.6875!
        '
        'TextBox11
        '
        Me.TextBox11.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox11.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox11.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox11.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox11.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox11.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox11.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox11.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox11.Height = 0.15625!
        Me.TextBox11.Left = 10.569!
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox11.Tag = "heading"
        Me.TextBox11.Text = "Notes"
        Me.TextBox11.Top = 0.208!
        Me.TextBox11.Width = 1.624!
        '
        'TextBox1
        '
        Me.TextBox1.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox1.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox1.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox1.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox1.Height = 0.15625!
        Me.TextBox1.Left = 8.467!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox1.Tag = "heading"
        Me.TextBox1.Text = "Allocated"
        Me.TextBox1.Top = 0!
        Me.TextBox1.Width = 1.026!
        '
        'TextBox6
        '
        Me.TextBox6.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox6.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox6.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox6.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox6.Height = 0.15625!
        Me.TextBox6.Left = 8.467!
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox6.Tag = "heading"
        Me.TextBox6.Text = "Hours"
        Me.TextBox6.Top = 0.187!
        Me.TextBox6.Width = 0.4!
        '
        'TextBox13
        '
        Me.TextBox13.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox13.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox13.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox13.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox13.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox13.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox13.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox13.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox13.Height = 0.15625!
        Me.TextBox13.Left = 8.867001!
        Me.TextBox13.Name = "TextBox13"
        Me.TextBox13.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox13.Tag = "heading"
        Me.TextBox13.Text = "$"
        Me.TextBox13.Top = 0.187!
        Me.TextBox13.Width = 0.6300001!
        '
        'TextBox14
        '
        Me.TextBox14.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox14.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox14.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox14.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox14.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox14.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox14.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox14.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox14.Height = 0.15625!
        Me.TextBox14.Left = 9.497001!
        Me.TextBox14.Name = "TextBox14"
        Me.TextBox14.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox14.Tag = "heading"
        Me.TextBox14.Text = "Allocated (Future)"
        Me.TextBox14.Top = 0!
        Me.TextBox14.Width = 1.233!
        '
        'TextBox16
        '
        Me.TextBox16.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox16.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox16.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox16.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox16.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox16.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox16.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox16.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox16.Height = 0.15625!
        Me.TextBox16.Left = 9.497001!
        Me.TextBox16.Name = "TextBox16"
        Me.TextBox16.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox16.Tag = "heading"
        Me.TextBox16.Text = "Hours"
        Me.TextBox16.Top = 0.187!
        Me.TextBox16.Width = 0.4!
        '
        'TextBox17
        '
        Me.TextBox17.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox17.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox17.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox17.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox17.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox17.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox17.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox17.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox17.Height = 0.15625!
        Me.TextBox17.Left = 9.897!
        Me.TextBox17.Name = "TextBox17"
        Me.TextBox17.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox17.Tag = "heading"
        Me.TextBox17.Text = "$"
        Me.TextBox17.Top = 0.188!
        Me.TextBox17.Width = 0.672!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.03125!
        Me.PageFooter.Name = "PageFooter"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.CanShrink = True
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader1})
        Me.GroupHeader1.Height = 0.1451389!
        Me.GroupHeader1.KeepTogether = True
        Me.GroupHeader1.Name = "GroupHeader1"
        Me.GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
        '
        'txtHeader1
        '
        Me.txtHeader1.Height = 0.15625!
        Me.txtHeader1.Left = 0!
        Me.txtHeader1.Name = "txtHeader1"
        Me.txtHeader1.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.txtHeader1.Text = Nothing
        Me.txtHeader1.Top = 0!
        Me.txtHeader1.Width = 7.4375!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field43, Me.txtUnbilledExpensesGF1, Me.txtTotalGrossGF1, Me.txtInvoicesGF1, Me.txtTotalAmountGF1, Me.txtEstimateGF1, Me.txtDifferenceGF1, Me.txtWriteOffGF1, Me.txtEstimateEGF1, Me.txtEstimateLGF1, Me.TextBox8, Me.TextBox24, Me.TextBox25, Me.TextBox26, Me.TextBox27})
        Me.GroupFooter1.Height = 0.3534722!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'Field43
        '
        Me.Field43.Border.TopColor = System.Drawing.Color.FromArgb(128, 128, 128)
        Me.Field43.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field43.DataField = "LaborUnbilled"
        Me.Field43.Height = 0.125!
        Me.Field43.Left = 2.15625!
        Me.Field43.Name = "Field43"
        Me.Field43.OutputFormat = resources.GetString("Field43.OutputFormat")
        Me.Field43.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Field43.SummaryGroup = "GroupHeader1"
        Me.Field43.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Field43.Text = Nothing
        Me.Field43.Top = 0.03125!
        Me.Field43.Width = 0.5597223!
        '
        'txtUnbilledExpensesGF1
        '
        Me.txtUnbilledExpensesGF1.Border.TopColor = System.Drawing.Color.FromArgb(128, 128, 128)
        Me.txtUnbilledExpensesGF1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUnbilledExpensesGF1.Height = 0.125!
        Me.txtUnbilledExpensesGF1.Left = 2.715972!
        Me.txtUnbilledExpensesGF1.Name = "txtUnbilledExpensesGF1"
        Me.txtUnbilledExpensesGF1.OutputFormat = resources.GetString("txtUnbilledExpensesGF1.OutputFormat")
        Me.txtUnbilledExpensesGF1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtUnbilledExpensesGF1.SummaryGroup = "GroupHeader1"
        Me.txtUnbilledExpensesGF1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtUnbilledExpensesGF1.Text = Nothing
        Me.txtUnbilledExpensesGF1.Top = 0.03125!
        Me.txtUnbilledExpensesGF1.Width = 0.5597223!
        '
        'txtTotalGrossGF1
        '
        Me.txtTotalGrossGF1.Border.TopColor = System.Drawing.Color.FromArgb(128, 128, 128)
        Me.txtTotalGrossGF1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalGrossGF1.Height = 0.125!
        Me.txtTotalGrossGF1.Left = 3.963194!
        Me.txtTotalGrossGF1.Name = "txtTotalGrossGF1"
        Me.txtTotalGrossGF1.OutputFormat = resources.GetString("txtTotalGrossGF1.OutputFormat")
        Me.txtTotalGrossGF1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtTotalGrossGF1.SummaryGroup = "GroupHeader1"
        Me.txtTotalGrossGF1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotalGrossGF1.Text = Nothing
        Me.txtTotalGrossGF1.Top = 0.03125!
        Me.txtTotalGrossGF1.Width = 0.5597223!
        '
        'txtInvoicesGF1
        '
        Me.txtInvoicesGF1.Border.TopColor = System.Drawing.Color.FromArgb(128, 128, 128)
        Me.txtInvoicesGF1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtInvoicesGF1.DataField = "InvoiceAmount"
        Me.txtInvoicesGF1.Height = 0.125!
        Me.txtInvoicesGF1.Left = 4.522917!
        Me.txtInvoicesGF1.Name = "txtInvoicesGF1"
        Me.txtInvoicesGF1.OutputFormat = resources.GetString("txtInvoicesGF1.OutputFormat")
        Me.txtInvoicesGF1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtInvoicesGF1.SummaryGroup = "GroupHeader1"
        Me.txtInvoicesGF1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtInvoicesGF1.Text = Nothing
        Me.txtInvoicesGF1.Top = 0.03125!
        Me.txtInvoicesGF1.Width = 0.5597223!
        '
        'txtTotalAmountGF1
        '
        Me.txtTotalAmountGF1.Border.TopColor = System.Drawing.Color.FromArgb(128, 128, 128)
        Me.txtTotalAmountGF1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalAmountGF1.Height = 0.125!
        Me.txtTotalAmountGF1.Left = 5.08264!
        Me.txtTotalAmountGF1.Name = "txtTotalAmountGF1"
        Me.txtTotalAmountGF1.OutputFormat = resources.GetString("txtTotalAmountGF1.OutputFormat")
        Me.txtTotalAmountGF1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtTotalAmountGF1.SummaryGroup = "GroupHeader1"
        Me.txtTotalAmountGF1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotalAmountGF1.Text = Nothing
        Me.txtTotalAmountGF1.Top = 0.03125!
        Me.txtTotalAmountGF1.Width = 0.5597223!
        '
        'txtEstimateGF1
        '
        Me.txtEstimateGF1.Border.TopColor = System.Drawing.Color.FromArgb(128, 128, 128)
        Me.txtEstimateGF1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtEstimateGF1.Height = 0.125!
        Me.txtEstimateGF1.Left = 6.761807!
        Me.txtEstimateGF1.Name = "txtEstimateGF1"
        Me.txtEstimateGF1.OutputFormat = resources.GetString("txtEstimateGF1.OutputFormat")
        Me.txtEstimateGF1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtEstimateGF1.SummaryGroup = "GroupHeader1"
        Me.txtEstimateGF1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtEstimateGF1.Text = Nothing
        Me.txtEstimateGF1.Top = 0.03125!
        Me.txtEstimateGF1.Width = 0.5597223!
        '
        'txtDifferenceGF1
        '
        Me.txtDifferenceGF1.Border.TopColor = System.Drawing.Color.FromArgb(128, 128, 128)
        Me.txtDifferenceGF1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDifferenceGF1.Height = 0.125!
        Me.txtDifferenceGF1.Left = 7.321528!
        Me.txtDifferenceGF1.Name = "txtDifferenceGF1"
        Me.txtDifferenceGF1.OutputFormat = resources.GetString("txtDifferenceGF1.OutputFormat")
        Me.txtDifferenceGF1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtDifferenceGF1.SummaryGroup = "GroupHeader1"
        Me.txtDifferenceGF1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtDifferenceGF1.Text = Nothing
        Me.txtDifferenceGF1.Top = 0.03125!
        Me.txtDifferenceGF1.Width = 0.61!
        '
        'txtWriteOffGF1
        '
        Me.txtWriteOffGF1.Border.TopColor = System.Drawing.Color.FromArgb(128, 128, 128)
        Me.txtWriteOffGF1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtWriteOffGF1.Height = 0.125!
        Me.txtWriteOffGF1.Left = 7.93!
        Me.txtWriteOffGF1.Name = "txtWriteOffGF1"
        Me.txtWriteOffGF1.OutputFormat = resources.GetString("txtWriteOffGF1.OutputFormat")
        Me.txtWriteOffGF1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtWriteOffGF1.SummaryGroup = "GroupHeader1"
        Me.txtWriteOffGF1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtWriteOffGF1.Text = Nothing
        Me.txtWriteOffGF1.Top = 0.03125!
        Me.txtWriteOffGF1.Width = 0.51!
        '
        'txtEstimateEGF1
        '
        Me.txtEstimateEGF1.Border.TopColor = System.Drawing.Color.FromArgb(128, 128, 128)
        Me.txtEstimateEGF1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtEstimateEGF1.Height = 0.125!
        Me.txtEstimateEGF1.Left = 6.202085!
        Me.txtEstimateEGF1.Name = "txtEstimateEGF1"
        Me.txtEstimateEGF1.OutputFormat = resources.GetString("txtEstimateEGF1.OutputFormat")
        Me.txtEstimateEGF1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtEstimateEGF1.SummaryGroup = "GroupHeader1"
        Me.txtEstimateEGF1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtEstimateEGF1.Text = Nothing
        Me.txtEstimateEGF1.Top = 0.03125!
        Me.txtEstimateEGF1.Width = 0.5597223!
        '
        'txtEstimateLGF1
        '
        Me.txtEstimateLGF1.Border.TopColor = System.Drawing.Color.FromArgb(128, 128, 128)
        Me.txtEstimateLGF1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtEstimateLGF1.Height = 0.125!
        Me.txtEstimateLGF1.Left = 5.642362!
        Me.txtEstimateLGF1.Name = "txtEstimateLGF1"
        Me.txtEstimateLGF1.OutputFormat = resources.GetString("txtEstimateLGF1.OutputFormat")
        Me.txtEstimateLGF1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtEstimateLGF1.SummaryGroup = "GroupHeader1"
        Me.txtEstimateLGF1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtEstimateLGF1.Text = Nothing
        Me.txtEstimateLGF1.Top = 0.03125!
        Me.txtEstimateLGF1.Width = 0.5597223!
        '
        'TextBox8
        '
        Me.TextBox8.Border.TopColor = System.Drawing.Color.FromArgb(128, 128, 128)
        Me.TextBox8.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox8.DataField = "OrdersUnbilled"
        Me.TextBox8.Height = 0.125!
        Me.TextBox8.Left = 3.275694!
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.OutputFormat = resources.GetString("TextBox8.OutputFormat")
        Me.TextBox8.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox8.SummaryGroup = "GroupHeader1"
        Me.TextBox8.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox8.Text = Nothing
        Me.TextBox8.Top = 0.03125!
        Me.TextBox8.Width = 0.6875!
        '
        'TextBox24
        '
        Me.TextBox24.Border.TopColor = System.Drawing.Color.FromArgb(128, 128, 128)
        Me.TextBox24.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox24.DataField = "AllocatedHours"
        Me.TextBox24.Height = 0.125!
        Me.TextBox24.Left = 8.529!
        Me.TextBox24.Name = "TextBox24"
        Me.TextBox24.OutputFormat = resources.GetString("TextBox24.OutputFormat")
        Me.TextBox24.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox24.SummaryGroup = "GroupHeader1"
        Me.TextBox24.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox24.Text = Nothing
        Me.TextBox24.Top = 0.031!
        Me.TextBox24.Width = 0.4!
        '
        'TextBox25
        '
        Me.TextBox25.Border.TopColor = System.Drawing.Color.FromArgb(128, 128, 128)
        Me.TextBox25.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox25.DataField = "AllocatedGross"
        Me.TextBox25.Height = 0.125!
        Me.TextBox25.Left = 8.929001!
        Me.TextBox25.Name = "TextBox25"
        Me.TextBox25.OutputFormat = resources.GetString("TextBox25.OutputFormat")
        Me.TextBox25.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox25.SummaryGroup = "GroupHeader1"
        Me.TextBox25.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox25.Text = Nothing
        Me.TextBox25.Top = 0.031!
        Me.TextBox25.Width = 0.6199996!
        '
        'TextBox26
        '
        Me.TextBox26.Border.TopColor = System.Drawing.Color.FromArgb(128, 128, 128)
        Me.TextBox26.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox26.DataField = "FutureAllocatedHours"
        Me.TextBox26.Height = 0.125!
        Me.TextBox26.Left = 9.549001!
        Me.TextBox26.Name = "TextBox26"
        Me.TextBox26.OutputFormat = resources.GetString("TextBox26.OutputFormat")
        Me.TextBox26.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox26.SummaryGroup = "GroupHeader1"
        Me.TextBox26.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox26.Text = Nothing
        Me.TextBox26.Top = 0.031!
        Me.TextBox26.Width = 0.4!
        '
        'TextBox27
        '
        Me.TextBox27.Border.TopColor = System.Drawing.Color.FromArgb(128, 128, 128)
        Me.TextBox27.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox27.DataField = "FutureAllocatedGross"
        Me.TextBox27.Height = 0.125!
        Me.TextBox27.Left = 9.949!
        Me.TextBox27.Name = "TextBox27"
        Me.TextBox27.OutputFormat = resources.GetString("TextBox27.OutputFormat")
        Me.TextBox27.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox27.SummaryGroup = "GroupHeader1"
        Me.TextBox27.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox27.Text = Nothing
        Me.TextBox27.Top = 0.031!
        Me.TextBox27.Width = 0.6199996!
        '
        'GroupHeader2
        '
        Me.GroupHeader2.CanShrink = True
        Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader2})
        Me.GroupHeader2.Height = 0.125!
        Me.GroupHeader2.Name = "GroupHeader2"
        Me.GroupHeader2.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
        '
        'txtHeader2
        '
        Me.txtHeader2.Height = 0.125!
        Me.txtHeader2.Left = 0!
        Me.txtHeader2.Name = "txtHeader2"
        Me.txtHeader2.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.txtHeader2.Text = Nothing
        Me.txtHeader2.Top = 0!
        Me.txtHeader2.Width = 7.40625!
        '
        'GroupFooter2
        '
        Me.GroupFooter2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field32, Me.txtUnbilledExpensesGF2, Me.txtTotalGrossGF2, Me.txtInvoicesGF2, Me.txtTotalAmountGF2, Me.txtEstimateGF2, Me.txtDifferenceGF2, Me.txtWriteOffGF2, Me.txtEstimateEGF2, Me.txtEstimateLGF2, Me.TextBox7, Me.TextBox20, Me.TextBox21, Me.TextBox22, Me.TextBox23})
        Me.GroupFooter2.Height = 0.15625!
        Me.GroupFooter2.Name = "GroupFooter2"
        '
        'Field32
        '
        Me.Field32.Border.TopColor = System.Drawing.Color.FromArgb(128, 128, 128)
        Me.Field32.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field32.DataField = "LaborUnbilled"
        Me.Field32.Height = 0.125!
        Me.Field32.Left = 2.15625!
        Me.Field32.Name = "Field32"
        Me.Field32.OutputFormat = resources.GetString("Field32.OutputFormat")
        Me.Field32.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Field32.SummaryGroup = "GroupHeader2"
        Me.Field32.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Field32.Text = Nothing
        Me.Field32.Top = 0!
        Me.Field32.Width = 0.5597223!
        '
        'txtUnbilledExpensesGF2
        '
        Me.txtUnbilledExpensesGF2.Border.TopColor = System.Drawing.Color.FromArgb(128, 128, 128)
        Me.txtUnbilledExpensesGF2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUnbilledExpensesGF2.Height = 0.125!
        Me.txtUnbilledExpensesGF2.Left = 2.715972!
        Me.txtUnbilledExpensesGF2.Name = "txtUnbilledExpensesGF2"
        Me.txtUnbilledExpensesGF2.OutputFormat = resources.GetString("txtUnbilledExpensesGF2.OutputFormat")
        Me.txtUnbilledExpensesGF2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtUnbilledExpensesGF2.SummaryGroup = "GroupHeader2"
        Me.txtUnbilledExpensesGF2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtUnbilledExpensesGF2.Text = Nothing
        Me.txtUnbilledExpensesGF2.Top = 0!
        Me.txtUnbilledExpensesGF2.Width = 0.5597223!
        '
        'txtTotalGrossGF2
        '
        Me.txtTotalGrossGF2.Border.TopColor = System.Drawing.Color.FromArgb(128, 128, 128)
        Me.txtTotalGrossGF2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalGrossGF2.Height = 0.125!
        Me.txtTotalGrossGF2.Left = 3.963194!
        Me.txtTotalGrossGF2.Name = "txtTotalGrossGF2"
        Me.txtTotalGrossGF2.OutputFormat = resources.GetString("txtTotalGrossGF2.OutputFormat")
        Me.txtTotalGrossGF2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtTotalGrossGF2.SummaryGroup = "GroupHeader2"
        Me.txtTotalGrossGF2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotalGrossGF2.Text = Nothing
        Me.txtTotalGrossGF2.Top = 0!
        Me.txtTotalGrossGF2.Width = 0.5597223!
        '
        'txtInvoicesGF2
        '
        Me.txtInvoicesGF2.Border.TopColor = System.Drawing.Color.FromArgb(128, 128, 128)
        Me.txtInvoicesGF2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtInvoicesGF2.DataField = "InvoiceAmount"
        Me.txtInvoicesGF2.Height = 0.125!
        Me.txtInvoicesGF2.Left = 4.522917!
        Me.txtInvoicesGF2.Name = "txtInvoicesGF2"
        Me.txtInvoicesGF2.OutputFormat = resources.GetString("txtInvoicesGF2.OutputFormat")
        Me.txtInvoicesGF2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtInvoicesGF2.SummaryGroup = "GroupHeader2"
        Me.txtInvoicesGF2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtInvoicesGF2.Text = Nothing
        Me.txtInvoicesGF2.Top = 0!
        Me.txtInvoicesGF2.Width = 0.5597223!
        '
        'txtTotalAmountGF2
        '
        Me.txtTotalAmountGF2.Border.TopColor = System.Drawing.Color.FromArgb(128, 128, 128)
        Me.txtTotalAmountGF2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalAmountGF2.Height = 0.125!
        Me.txtTotalAmountGF2.Left = 5.08264!
        Me.txtTotalAmountGF2.Name = "txtTotalAmountGF2"
        Me.txtTotalAmountGF2.OutputFormat = resources.GetString("txtTotalAmountGF2.OutputFormat")
        Me.txtTotalAmountGF2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtTotalAmountGF2.SummaryGroup = "GroupHeader2"
        Me.txtTotalAmountGF2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotalAmountGF2.Text = Nothing
        Me.txtTotalAmountGF2.Top = 0!
        Me.txtTotalAmountGF2.Width = 0.5597223!
        '
        'txtEstimateGF2
        '
        Me.txtEstimateGF2.Border.TopColor = System.Drawing.Color.FromArgb(128, 128, 128)
        Me.txtEstimateGF2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtEstimateGF2.Height = 0.125!
        Me.txtEstimateGF2.Left = 6.761807!
        Me.txtEstimateGF2.Name = "txtEstimateGF2"
        Me.txtEstimateGF2.OutputFormat = resources.GetString("txtEstimateGF2.OutputFormat")
        Me.txtEstimateGF2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtEstimateGF2.SummaryGroup = "GroupHeader2"
        Me.txtEstimateGF2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtEstimateGF2.Text = Nothing
        Me.txtEstimateGF2.Top = 0!
        Me.txtEstimateGF2.Width = 0.5597223!
        '
        'txtDifferenceGF2
        '
        Me.txtDifferenceGF2.Border.TopColor = System.Drawing.Color.FromArgb(128, 128, 128)
        Me.txtDifferenceGF2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDifferenceGF2.Height = 0.125!
        Me.txtDifferenceGF2.Left = 7.321528!
        Me.txtDifferenceGF2.Name = "txtDifferenceGF2"
        Me.txtDifferenceGF2.OutputFormat = resources.GetString("txtDifferenceGF2.OutputFormat")
        Me.txtDifferenceGF2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtDifferenceGF2.SummaryGroup = "GroupHeader2"
        Me.txtDifferenceGF2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtDifferenceGF2.Text = Nothing
        Me.txtDifferenceGF2.Top = 0!
        Me.txtDifferenceGF2.Width = 0.61!
        '
        'txtWriteOffGF2
        '
        Me.txtWriteOffGF2.Border.TopColor = System.Drawing.Color.FromArgb(128, 128, 128)
        Me.txtWriteOffGF2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtWriteOffGF2.Height = 0.125!
        Me.txtWriteOffGF2.Left = 7.93!
        Me.txtWriteOffGF2.Name = "txtWriteOffGF2"
        Me.txtWriteOffGF2.OutputFormat = resources.GetString("txtWriteOffGF2.OutputFormat")
        Me.txtWriteOffGF2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtWriteOffGF2.SummaryGroup = "GroupHeader2"
        Me.txtWriteOffGF2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtWriteOffGF2.Text = Nothing
        Me.txtWriteOffGF2.Top = 0!
        Me.txtWriteOffGF2.Width = 0.51!
        '
        'txtEstimateEGF2
        '
        Me.txtEstimateEGF2.Border.TopColor = System.Drawing.Color.FromArgb(128, 128, 128)
        Me.txtEstimateEGF2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtEstimateEGF2.Height = 0.125!
        Me.txtEstimateEGF2.Left = 6.202085!
        Me.txtEstimateEGF2.Name = "txtEstimateEGF2"
        Me.txtEstimateEGF2.OutputFormat = resources.GetString("txtEstimateEGF2.OutputFormat")
        Me.txtEstimateEGF2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtEstimateEGF2.SummaryGroup = "GroupHeader2"
        Me.txtEstimateEGF2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtEstimateEGF2.Text = Nothing
        Me.txtEstimateEGF2.Top = 0!
        Me.txtEstimateEGF2.Width = 0.5597223!
        '
        'txtEstimateLGF2
        '
        Me.txtEstimateLGF2.Border.TopColor = System.Drawing.Color.FromArgb(128, 128, 128)
        Me.txtEstimateLGF2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtEstimateLGF2.Height = 0.125!
        Me.txtEstimateLGF2.Left = 5.642362!
        Me.txtEstimateLGF2.Name = "txtEstimateLGF2"
        Me.txtEstimateLGF2.OutputFormat = resources.GetString("txtEstimateLGF2.OutputFormat")
        Me.txtEstimateLGF2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtEstimateLGF2.SummaryGroup = "GroupHeader2"
        Me.txtEstimateLGF2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtEstimateLGF2.Text = Nothing
        Me.txtEstimateLGF2.Top = 0!
        Me.txtEstimateLGF2.Width = 0.5597223!
        '
        'TextBox7
        '
        Me.TextBox7.Border.TopColor = System.Drawing.Color.FromArgb(128, 128, 128)
        Me.TextBox7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox7.DataField = "OrdersUnbilled"
        Me.TextBox7.Height = 0.125!
        Me.TextBox7.Left = 3.275694!
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.OutputFormat = resources.GetString("TextBox7.OutputFormat")
        Me.TextBox7.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox7.SummaryGroup = "GroupHeader2"
        Me.TextBox7.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox7.Text = Nothing
        Me.TextBox7.Top = 0!
        Me.TextBox7.Width = 0.6875!
        '
        'TextBox20
        '
        Me.TextBox20.Border.TopColor = System.Drawing.Color.FromArgb(128, 128, 128)
        Me.TextBox20.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox20.DataField = "AllocatedHours"
        Me.TextBox20.Height = 0.125!
        Me.TextBox20.Left = 8.529!
        Me.TextBox20.Name = "TextBox20"
        Me.TextBox20.OutputFormat = resources.GetString("TextBox20.OutputFormat")
        Me.TextBox20.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox20.SummaryGroup = "GroupHeader2"
        Me.TextBox20.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox20.Text = Nothing
        Me.TextBox20.Top = 0!
        Me.TextBox20.Width = 0.4!
        '
        'TextBox21
        '
        Me.TextBox21.Border.TopColor = System.Drawing.Color.FromArgb(128, 128, 128)
        Me.TextBox21.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox21.DataField = "AllocatedGross"
        Me.TextBox21.Height = 0.125!
        Me.TextBox21.Left = 8.929001!
        Me.TextBox21.Name = "TextBox21"
        Me.TextBox21.OutputFormat = resources.GetString("TextBox21.OutputFormat")
        Me.TextBox21.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox21.SummaryGroup = "GroupHeader2"
        Me.TextBox21.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox21.Text = Nothing
        Me.TextBox21.Top = 0!
        Me.TextBox21.Width = 0.6299989!
        '
        'TextBox22
        '
        Me.TextBox22.Border.TopColor = System.Drawing.Color.FromArgb(128, 128, 128)
        Me.TextBox22.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox22.DataField = "FutureAllocatedHours"
        Me.TextBox22.Height = 0.125!
        Me.TextBox22.Left = 9.549001!
        Me.TextBox22.Name = "TextBox22"
        Me.TextBox22.OutputFormat = resources.GetString("TextBox22.OutputFormat")
        Me.TextBox22.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox22.SummaryGroup = "GroupHeader2"
        Me.TextBox22.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox22.Text = Nothing
        Me.TextBox22.Top = 0!
        Me.TextBox22.Width = 0.4!
        '
        'TextBox23
        '
        Me.TextBox23.Border.TopColor = System.Drawing.Color.FromArgb(128, 128, 128)
        Me.TextBox23.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox23.DataField = "FutureAllocatedGross"
        Me.TextBox23.Height = 0.125!
        Me.TextBox23.Left = 9.949!
        Me.TextBox23.Name = "TextBox23"
        Me.TextBox23.OutputFormat = resources.GetString("TextBox23.OutputFormat")
        Me.TextBox23.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox23.SummaryGroup = "GroupHeader2"
        Me.TextBox23.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox23.Text = Nothing
        Me.TextBox23.Top = 0!
        Me.TextBox23.Width = 0.6199996!
        '
        'rptProjectBudgetSummary
        '
        Me.MasterReport = False
        OleDBDataSource1.ConnectionString = ""
        OleDBDataSource1.SQL = ""
        Me.DataSource = OleDBDataSource1
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 12.26041!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.GroupHeader2)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter2)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtProjectName, ISupportInitialize).EndInit()
        CType(Me.txtLaborGross, ISupportInitialize).EndInit()
        CType(Me.txtUnbilledExpenses, ISupportInitialize).EndInit()
        CType(Me.txtTotalGross, ISupportInitialize).EndInit()
        CType(Me.txtInvoices, ISupportInitialize).EndInit()
        CType(Me.txtTotalAmount, ISupportInitialize).EndInit()
        CType(Me.txtEstimate, ISupportInitialize).EndInit()
        CType(Me.txtDifference, ISupportInitialize).EndInit()
        CType(Me.txtWriteOff, ISupportInitialize).EndInit()
        CType(Me.txtEstimateE, ISupportInitialize).EndInit()
        CType(Me.txtEstimateL, ISupportInitialize).EndInit()
        CType(Me.txtOrdersUnbilled, ISupportInitialize).EndInit()
        CType(Me.TextBox10, ISupportInitialize).EndInit()
        CType(Me.TextBox12, ISupportInitialize).EndInit()
        CType(Me.TextBox15, ISupportInitialize).EndInit()
        CType(Me.TextBox18, ISupportInitialize).EndInit()
        CType(Me.TextBox19, ISupportInitialize).EndInit()
        CType(Me.Field54, ISupportInitialize).EndInit()
        CType(Me.txtUnbilledExpensesGT, ISupportInitialize).EndInit()
        CType(Me.txtTotalGrossGT, ISupportInitialize).EndInit()
        CType(Me.txtInvoicesGT, ISupportInitialize).EndInit()
        CType(Me.txtTotalAmountGT, ISupportInitialize).EndInit()
        CType(Me.txtEstimateGT, ISupportInitialize).EndInit()
        CType(Me.txtDifferenceGT, ISupportInitialize).EndInit()
        CType(Me.txtWriteOffGT, ISupportInitialize).EndInit()
        CType(Me.Field55, ISupportInitialize).EndInit()
        CType(Me.txtEstimateEGT, ISupportInitialize).EndInit()
        CType(Me.txtEstimateLGT, ISupportInitialize).EndInit()
        CType(Me.TextBox9, ISupportInitialize).EndInit()
        CType(Me.TextBox28, ISupportInitialize).EndInit()
        CType(Me.TextBox29, ISupportInitialize).EndInit()
        CType(Me.TextBox30, ISupportInitialize).EndInit()
        CType(Me.TextBox31, ISupportInitialize).EndInit()
        CType(Me.Field2, ISupportInitialize).EndInit()
        CType(Me.Field7, ISupportInitialize).EndInit()
        CType(Me.Field10, ISupportInitialize).EndInit()
        CType(Me.Field13, ISupportInitialize).EndInit()
        CType(Me.Field16, ISupportInitialize).EndInit()
        CType(Me.Field17, ISupportInitialize).EndInit()
        CType(Me.Field18, ISupportInitialize).EndInit()
        CType(Me.Field19, ISupportInitialize).EndInit()
        CType(Me.Field20, ISupportInitialize).EndInit()
        CType(Me.TextBox2, ISupportInitialize).EndInit()
        CType(Me.TextBox3, ISupportInitialize).EndInit()
        CType(Me.TextBox4, ISupportInitialize).EndInit()
        CType(Me.Field8, ISupportInitialize).EndInit()
        CType(Me.TextBox5, ISupportInitialize).EndInit()
        CType(Me.TextBox11, ISupportInitialize).EndInit()
        CType(Me.TextBox1, ISupportInitialize).EndInit()
        CType(Me.TextBox6, ISupportInitialize).EndInit()
        CType(Me.TextBox13, ISupportInitialize).EndInit()
        CType(Me.TextBox14, ISupportInitialize).EndInit()
        CType(Me.TextBox16, ISupportInitialize).EndInit()
        CType(Me.TextBox17, ISupportInitialize).EndInit()
        CType(Me.txtHeader1, ISupportInitialize).EndInit()
        CType(Me.Field43, ISupportInitialize).EndInit()
        CType(Me.txtUnbilledExpensesGF1, ISupportInitialize).EndInit()
        CType(Me.txtTotalGrossGF1, ISupportInitialize).EndInit()
        CType(Me.txtInvoicesGF1, ISupportInitialize).EndInit()
        CType(Me.txtTotalAmountGF1, ISupportInitialize).EndInit()
        CType(Me.txtEstimateGF1, ISupportInitialize).EndInit()
        CType(Me.txtDifferenceGF1, ISupportInitialize).EndInit()
        CType(Me.txtWriteOffGF1, ISupportInitialize).EndInit()
        CType(Me.txtEstimateEGF1, ISupportInitialize).EndInit()
        CType(Me.txtEstimateLGF1, ISupportInitialize).EndInit()
        CType(Me.TextBox8, ISupportInitialize).EndInit()
        CType(Me.TextBox24, ISupportInitialize).EndInit()
        CType(Me.TextBox25, ISupportInitialize).EndInit()
        CType(Me.TextBox26, ISupportInitialize).EndInit()
        CType(Me.TextBox27, ISupportInitialize).EndInit()
        CType(Me.txtHeader2, ISupportInitialize).EndInit()
        CType(Me.Field32, ISupportInitialize).EndInit()
        CType(Me.txtUnbilledExpensesGF2, ISupportInitialize).EndInit()
        CType(Me.txtTotalGrossGF2, ISupportInitialize).EndInit()
        CType(Me.txtInvoicesGF2, ISupportInitialize).EndInit()
        CType(Me.txtTotalAmountGF2, ISupportInitialize).EndInit()
        CType(Me.txtEstimateGF2, ISupportInitialize).EndInit()
        CType(Me.txtDifferenceGF2, ISupportInitialize).EndInit()
        CType(Me.txtWriteOffGF2, ISupportInitialize).EndInit()
        CType(Me.txtEstimateEGF2, ISupportInitialize).EndInit()
        CType(Me.txtEstimateLGF2, ISupportInitialize).EndInit()
        CType(Me.TextBox7, ISupportInitialize).EndInit()
        CType(Me.TextBox20, ISupportInitialize).EndInit()
        CType(Me.TextBox21, ISupportInitialize).EndInit()
        CType(Me.TextBox22, ISupportInitialize).EndInit()
        CType(Me.TextBox23, ISupportInitialize).EndInit()
        CType(Me, ISupportInitialize).EndInit()
    End Sub

End Class
End Namespace
