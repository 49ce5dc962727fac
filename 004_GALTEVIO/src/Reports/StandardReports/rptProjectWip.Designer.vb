Namespace Reports.StandardReports
Partial Public Class rptProjectWip
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptProjectWip))
        Dim oleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
        Me.txtProjectName = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtActualHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtLaborGross = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtDirUnbilledExpensesCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtUnbilledExpensesCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtUnbilledExpenses = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTotalCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTotalGross = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtInvoices = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTotalAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtEstimate = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtDifference = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtWriteOff = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtEstimateE = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtEstimateL = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter
        Me.Field53 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field54 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtUnbilledExpensesGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtDirUnbilledExpensesCostGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtUnbilledExpensesCostGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTotalCostGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTotalGrossGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtInvoicesGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTotalAmountGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtEstimateGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtDifferenceGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtWriteOffGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field55 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtEstimateEGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtEstimateLGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
        Me.Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field14 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field15 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field16 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field18 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field19 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
        Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Me.txtHeader1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        Me.Field42 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field43 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtUnbilledExpensesGF1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtDirUnbilledExpensesCostGF1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtUnbilledExpensesCostGF1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTotalCostGF1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTotalGrossGF1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtInvoicesGF1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTotalAmountGF1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtEstimateGF1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtDifferenceGF1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtWriteOffGF1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtEstimateEGF1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtEstimateLGF1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Me.txtHeader2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        Me.txtGF2TotalHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field32 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtUnbilledExpensesGF2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtDirUnbilledExpensesCostGF2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtUnbilledExpensesCostGF2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTotalCostGF2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTotalGrossGF2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtInvoicesGF2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTotalAmountGF2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtEstimateGF2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtDifferenceGF2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtWriteOffGF2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtEstimateEGF2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtEstimateLGF2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        CType(Me.txtProjectName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActualHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLaborGross, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDirUnbilledExpensesCost, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnbilledExpensesCost, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnbilledExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalCost, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalGross, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInvoices, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstimate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDifference, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtWriteOff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstimateE, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstimateL, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field53, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field54, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnbilledExpensesGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDirUnbilledExpensesCostGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnbilledExpensesCostGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalCostGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalGrossGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInvoicesGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalAmountGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstimateGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDifferenceGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtWriteOffGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field55, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstimateEGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstimateLGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field42, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field43, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnbilledExpensesGF1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDirUnbilledExpensesCostGF1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnbilledExpensesCostGF1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalCostGF1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalGrossGF1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInvoicesGF1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalAmountGF1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstimateGF1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDifferenceGF1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtWriteOffGF1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstimateEGF1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstimateLGF1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2TotalHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field32, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnbilledExpensesGF2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDirUnbilledExpensesCostGF2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnbilledExpensesCostGF2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalCostGF2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalGrossGF2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInvoicesGF2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalAmountGF2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstimateGF2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDifferenceGF2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtWriteOffGF2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstimateEGF2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstimateLGF2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtProjectName, Me.txtActualHours, Me.txtLaborGross, Me.txtDirUnbilledExpensesCost, Me.txtUnbilledExpensesCost, Me.txtUnbilledExpenses, Me.txtTotalCost, Me.txtTotalGross, Me.txtInvoices, Me.txtTotalAmount, Me.txtEstimate, Me.txtDifference, Me.txtWriteOff, Me.txtEstimateE, Me.txtEstimateL})
        Me.Detail.Height = 0.1451389!
        Me.Detail.Name = "Detail"
        '
        'txtProjectName
        '
        Me.txtProjectName.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtProjectName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtProjectName.Border.LeftColor = System.Drawing.Color.Black
        Me.txtProjectName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtProjectName.Border.RightColor = System.Drawing.Color.Black
        Me.txtProjectName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtProjectName.Border.TopColor = System.Drawing.Color.Black
        Me.txtProjectName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtProjectName.Height = 0.125!
        Me.txtProjectName.Left = -0.03125023!
        Me.txtProjectName.Name = "txtProjectName"
        Me.txtProjectName.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
        Me.txtProjectName.Text = Nothing
        Me.txtProjectName.Top = 0.0!
        Me.txtProjectName.Width = 2.166667!
        '
        'txtActualHours
        '
        Me.txtActualHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtActualHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtActualHours.Border.LeftColor = System.Drawing.Color.Black
        Me.txtActualHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActualHours.Border.RightColor = System.Drawing.Color.Black
        Me.txtActualHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActualHours.Border.TopColor = System.Drawing.Color.Black
        Me.txtActualHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtActualHours.DataField = "LaborUnbilledCost"
        Me.txtActualHours.Height = 0.125!
        Me.txtActualHours.Left = 2.137915!
        Me.txtActualHours.Name = "txtActualHours"
        Me.txtActualHours.OutputFormat = resources.GetString("txtActualHours.OutputFormat")
        Me.txtActualHours.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtActualHours.Text = Nothing
        Me.txtActualHours.Top = 0.0!
        Me.txtActualHours.Width = 0.5597223!
        '
        'txtLaborGross
        '
        Me.txtLaborGross.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtLaborGross.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtLaborGross.Border.LeftColor = System.Drawing.Color.Black
        Me.txtLaborGross.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtLaborGross.Border.RightColor = System.Drawing.Color.Black
        Me.txtLaborGross.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtLaborGross.Border.TopColor = System.Drawing.Color.Black
        Me.txtLaborGross.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtLaborGross.DataField = "LaborUnbilled"
        Me.txtLaborGross.Height = 0.125!
        Me.txtLaborGross.Left = 2.697637!
        Me.txtLaborGross.Name = "txtLaborGross"
        Me.txtLaborGross.OutputFormat = resources.GetString("txtLaborGross.OutputFormat")
        Me.txtLaborGross.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtLaborGross.Text = Nothing
        Me.txtLaborGross.Top = 0.0!
        Me.txtLaborGross.Width = 0.5597223!
        '
        'txtDirUnbilledExpensesCost
        '
        Me.txtDirUnbilledExpensesCost.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtDirUnbilledExpensesCost.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDirUnbilledExpensesCost.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDirUnbilledExpensesCost.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDirUnbilledExpensesCost.Border.RightColor = System.Drawing.Color.Black
        Me.txtDirUnbilledExpensesCost.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDirUnbilledExpensesCost.Border.TopColor = System.Drawing.Color.Black
        Me.txtDirUnbilledExpensesCost.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDirUnbilledExpensesCost.DataField = "VOUnBilledCost"
        Me.txtDirUnbilledExpensesCost.Height = 0.125!
        Me.txtDirUnbilledExpensesCost.Left = 3.25736!
        Me.txtDirUnbilledExpensesCost.Name = "txtDirUnbilledExpensesCost"
        Me.txtDirUnbilledExpensesCost.OutputFormat = resources.GetString("txtDirUnbilledExpensesCost.OutputFormat")
        Me.txtDirUnbilledExpensesCost.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtDirUnbilledExpensesCost.Text = Nothing
        Me.txtDirUnbilledExpensesCost.Top = 0.0!
        Me.txtDirUnbilledExpensesCost.Width = 0.5597223!
        '
        'txtUnbilledExpensesCost
        '
        Me.txtUnbilledExpensesCost.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtUnbilledExpensesCost.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUnbilledExpensesCost.Border.LeftColor = System.Drawing.Color.Black
        Me.txtUnbilledExpensesCost.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtUnbilledExpensesCost.Border.RightColor = System.Drawing.Color.Black
        Me.txtUnbilledExpensesCost.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtUnbilledExpensesCost.Border.TopColor = System.Drawing.Color.Black
        Me.txtUnbilledExpensesCost.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtUnbilledExpensesCost.DataField = "=ERUnBilledCost+MCUnBilledCost"
        Me.txtUnbilledExpensesCost.Height = 0.125!
        Me.txtUnbilledExpensesCost.Left = 3.817082!
        Me.txtUnbilledExpensesCost.Name = "txtUnbilledExpensesCost"
        Me.txtUnbilledExpensesCost.OutputFormat = resources.GetString("txtUnbilledExpensesCost.OutputFormat")
        Me.txtUnbilledExpensesCost.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtUnbilledExpensesCost.Text = Nothing
        Me.txtUnbilledExpensesCost.Top = 0.0!
        Me.txtUnbilledExpensesCost.Width = 0.5597223!
        '
        'txtUnbilledExpenses
        '
        Me.txtUnbilledExpenses.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtUnbilledExpenses.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUnbilledExpenses.Border.LeftColor = System.Drawing.Color.Black
        Me.txtUnbilledExpenses.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtUnbilledExpenses.Border.RightColor = System.Drawing.Color.Black
        Me.txtUnbilledExpenses.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtUnbilledExpenses.Border.TopColor = System.Drawing.Color.Black
        Me.txtUnbilledExpenses.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtUnbilledExpenses.DataField = "=ERUnBilled+MCUnBilled+VOUnBilled"
        Me.txtUnbilledExpenses.Height = 0.125!
        Me.txtUnbilledExpenses.Left = 4.376804!
        Me.txtUnbilledExpenses.Name = "txtUnbilledExpenses"
        Me.txtUnbilledExpenses.OutputFormat = resources.GetString("txtUnbilledExpenses.OutputFormat")
        Me.txtUnbilledExpenses.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtUnbilledExpenses.Text = Nothing
        Me.txtUnbilledExpenses.Top = 0.0!
        Me.txtUnbilledExpenses.Width = 0.5597223!
        '
        'txtTotalCost
        '
        Me.txtTotalCost.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtTotalCost.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalCost.Border.LeftColor = System.Drawing.Color.Black
        Me.txtTotalCost.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalCost.Border.RightColor = System.Drawing.Color.Black
        Me.txtTotalCost.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalCost.Border.TopColor = System.Drawing.Color.Black
        Me.txtTotalCost.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalCost.DataField = "=ERUnBilledCost+MCUnBilledCost+VOUnBilledCost+LaborUnBilledCost"
        Me.txtTotalCost.Height = 0.125!
        Me.txtTotalCost.Left = 4.936526!
        Me.txtTotalCost.Name = "txtTotalCost"
        Me.txtTotalCost.OutputFormat = resources.GetString("txtTotalCost.OutputFormat")
        Me.txtTotalCost.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtTotalCost.Text = Nothing
        Me.txtTotalCost.Top = 0.0!
        Me.txtTotalCost.Width = 0.5597223!
        '
        'txtTotalGross
        '
        Me.txtTotalGross.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtTotalGross.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalGross.Border.LeftColor = System.Drawing.Color.Black
        Me.txtTotalGross.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalGross.Border.RightColor = System.Drawing.Color.Black
        Me.txtTotalGross.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalGross.Border.TopColor = System.Drawing.Color.Black
        Me.txtTotalGross.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalGross.DataField = "=ERUnBilled+MCUnBilled+VOUnBilled+LaborUnBilled"
        Me.txtTotalGross.Height = 0.125!
        Me.txtTotalGross.Left = 5.496249!
        Me.txtTotalGross.Name = "txtTotalGross"
        Me.txtTotalGross.OutputFormat = resources.GetString("txtTotalGross.OutputFormat")
        Me.txtTotalGross.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtTotalGross.Text = Nothing
        Me.txtTotalGross.Top = 0.0!
        Me.txtTotalGross.Width = 0.5597223!
        '
        'txtInvoices
        '
        Me.txtInvoices.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtInvoices.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtInvoices.Border.LeftColor = System.Drawing.Color.Black
        Me.txtInvoices.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtInvoices.Border.RightColor = System.Drawing.Color.Black
        Me.txtInvoices.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtInvoices.Border.TopColor = System.Drawing.Color.Black
        Me.txtInvoices.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtInvoices.DataField = "InvoiceAmount"
        Me.txtInvoices.Height = 0.125!
        Me.txtInvoices.Left = 6.055971!
        Me.txtInvoices.Name = "txtInvoices"
        Me.txtInvoices.OutputFormat = resources.GetString("txtInvoices.OutputFormat")
        Me.txtInvoices.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtInvoices.Text = Nothing
        Me.txtInvoices.Top = 0.0!
        Me.txtInvoices.Width = 0.5597223!
        '
        'txtTotalAmount
        '
        Me.txtTotalAmount.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtTotalAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalAmount.Border.LeftColor = System.Drawing.Color.Black
        Me.txtTotalAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalAmount.Border.RightColor = System.Drawing.Color.Black
        Me.txtTotalAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalAmount.Border.TopColor = System.Drawing.Color.Black
        Me.txtTotalAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalAmount.DataField = "=ERUnBilled+MCUnBilled+VOUnBilled+LaborUnBilled+InvoiceAmount"
        Me.txtTotalAmount.Height = 0.125!
        Me.txtTotalAmount.Left = 6.615694!
        Me.txtTotalAmount.Name = "txtTotalAmount"
        Me.txtTotalAmount.OutputFormat = resources.GetString("txtTotalAmount.OutputFormat")
        Me.txtTotalAmount.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtTotalAmount.Text = Nothing
        Me.txtTotalAmount.Top = 0.0!
        Me.txtTotalAmount.Width = 0.5597223!
        '
        'txtEstimate
        '
        Me.txtEstimate.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtEstimate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtEstimate.Border.LeftColor = System.Drawing.Color.Black
        Me.txtEstimate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimate.Border.RightColor = System.Drawing.Color.Black
        Me.txtEstimate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimate.Border.TopColor = System.Drawing.Color.Black
        Me.txtEstimate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimate.DataField = "=EstLabor+EstExpenses+COApprovedLabor+COApprovedExpense"
        Me.txtEstimate.Height = 0.125!
        Me.txtEstimate.Left = 8.294861!
        Me.txtEstimate.Name = "txtEstimate"
        Me.txtEstimate.OutputFormat = resources.GetString("txtEstimate.OutputFormat")
        Me.txtEstimate.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtEstimate.Text = Nothing
        Me.txtEstimate.Top = 0.0!
        Me.txtEstimate.Width = 0.5597223!
        '
        'txtDifference
        '
        Me.txtDifference.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtDifference.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDifference.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDifference.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDifference.Border.RightColor = System.Drawing.Color.Black
        Me.txtDifference.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDifference.Border.TopColor = System.Drawing.Color.Black
        Me.txtDifference.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDifference.DataField = "=(EstLabor+EstExpenses+COApprovedLabor+COApprovedExpense) - (ERUnBilled+MCUnBill" & _
            "ed+VOUnBilled+LaborUnBilled+InvoiceAmount)"
        Me.txtDifference.Height = 0.125!
        Me.txtDifference.Left = 8.854583!
        Me.txtDifference.Name = "txtDifference"
        Me.txtDifference.OutputFormat = resources.GetString("txtDifference.OutputFormat")
        Me.txtDifference.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtDifference.Text = Nothing
        Me.txtDifference.Top = 0.0!
        Me.txtDifference.Width = 0.61!
        '
        'txtWriteOff
        '
        Me.txtWriteOff.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtWriteOff.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtWriteOff.Border.LeftColor = System.Drawing.Color.Black
        Me.txtWriteOff.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtWriteOff.Border.RightColor = System.Drawing.Color.Black
        Me.txtWriteOff.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtWriteOff.Border.TopColor = System.Drawing.Color.Black
        Me.txtWriteOff.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtWriteOff.Height = 0.125!
        Me.txtWriteOff.Left = 9.46!
        Me.txtWriteOff.Name = "txtWriteOff"
        Me.txtWriteOff.OutputFormat = resources.GetString("txtWriteOff.OutputFormat")
        Me.txtWriteOff.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtWriteOff.Text = Nothing
        Me.txtWriteOff.Top = 0.0!
        Me.txtWriteOff.Width = 0.5597223!
        '
        'txtEstimateE
        '
        Me.txtEstimateE.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtEstimateE.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtEstimateE.Border.LeftColor = System.Drawing.Color.Black
        Me.txtEstimateE.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimateE.Border.RightColor = System.Drawing.Color.Black
        Me.txtEstimateE.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimateE.Border.TopColor = System.Drawing.Color.Black
        Me.txtEstimateE.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimateE.DataField = "=EstExpenses+COApprovedExpense"
        Me.txtEstimateE.Height = 0.125!
        Me.txtEstimateE.Left = 7.735138!
        Me.txtEstimateE.Name = "txtEstimateE"
        Me.txtEstimateE.OutputFormat = resources.GetString("txtEstimateE.OutputFormat")
        Me.txtEstimateE.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtEstimateE.Text = Nothing
        Me.txtEstimateE.Top = 0.0!
        Me.txtEstimateE.Width = 0.5597223!
        '
        'txtEstimateL
        '
        Me.txtEstimateL.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtEstimateL.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtEstimateL.Border.LeftColor = System.Drawing.Color.Black
        Me.txtEstimateL.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimateL.Border.RightColor = System.Drawing.Color.Black
        Me.txtEstimateL.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimateL.Border.TopColor = System.Drawing.Color.Black
        Me.txtEstimateL.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimateL.DataField = "=EstLabor+COApprovedLabor"
        Me.txtEstimateL.Height = 0.125!
        Me.txtEstimateL.Left = 7.175416!
        Me.txtEstimateL.Name = "txtEstimateL"
        Me.txtEstimateL.OutputFormat = resources.GetString("txtEstimateL.OutputFormat")
        Me.txtEstimateL.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtEstimateL.Text = Nothing
        Me.txtEstimateL.Top = 0.0!
        Me.txtEstimateL.Width = 0.5597223!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field53, Me.Field54, Me.txtUnbilledExpensesGT, Me.txtDirUnbilledExpensesCostGT, Me.txtUnbilledExpensesCostGT, Me.txtTotalCostGT, Me.txtTotalGrossGT, Me.txtInvoicesGT, Me.txtTotalAmountGT, Me.txtEstimateGT, Me.txtDifferenceGT, Me.txtWriteOffGT, Me.Field55, Me.txtEstimateEGT, Me.txtEstimateLGT})
        Me.ReportFooter.Height = 0.21875!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'Field53
        '
        Me.Field53.Border.BottomColor = System.Drawing.Color.Black
        Me.Field53.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field53.Border.LeftColor = System.Drawing.Color.Black
        Me.Field53.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field53.Border.RightColor = System.Drawing.Color.Black
        Me.Field53.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field53.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Field53.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field53.DataField = "LaborUnbilledCost"
        Me.Field53.Height = 0.125!
        Me.Field53.Left = 2.137915!
        Me.Field53.Name = "Field53"
        Me.Field53.OutputFormat = resources.GetString("Field53.OutputFormat")
        Me.Field53.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.Field53.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.Field53.Text = Nothing
        Me.Field53.Top = 0.03125!
        Me.Field53.Width = 0.5597223!
        '
        'Field54
        '
        Me.Field54.Border.BottomColor = System.Drawing.Color.Black
        Me.Field54.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field54.Border.LeftColor = System.Drawing.Color.Black
        Me.Field54.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field54.Border.RightColor = System.Drawing.Color.Black
        Me.Field54.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field54.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Field54.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field54.DataField = "LaborUnbilled"
        Me.Field54.Height = 0.125!
        Me.Field54.Left = 2.697637!
        Me.Field54.Name = "Field54"
        Me.Field54.OutputFormat = resources.GetString("Field54.OutputFormat")
        Me.Field54.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.Field54.SummaryGroup = "GroupHeader2"
        Me.Field54.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.Field54.Text = Nothing
        Me.Field54.Top = 0.03125!
        Me.Field54.Width = 0.5597223!
        '
        'txtUnbilledExpensesGT
        '
        Me.txtUnbilledExpensesGT.Border.BottomColor = System.Drawing.Color.Black
        Me.txtUnbilledExpensesGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtUnbilledExpensesGT.Border.LeftColor = System.Drawing.Color.Black
        Me.txtUnbilledExpensesGT.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtUnbilledExpensesGT.Border.RightColor = System.Drawing.Color.Black
        Me.txtUnbilledExpensesGT.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtUnbilledExpensesGT.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtUnbilledExpensesGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUnbilledExpensesGT.Height = 0.125!
        Me.txtUnbilledExpensesGT.Left = 4.376804!
        Me.txtUnbilledExpensesGT.Name = "txtUnbilledExpensesGT"
        Me.txtUnbilledExpensesGT.OutputFormat = resources.GetString("txtUnbilledExpensesGT.OutputFormat")
        Me.txtUnbilledExpensesGT.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtUnbilledExpensesGT.Text = Nothing
        Me.txtUnbilledExpensesGT.Top = 0.03125!
        Me.txtUnbilledExpensesGT.Width = 0.5597223!
        '
        'txtDirUnbilledExpensesCostGT
        '
        Me.txtDirUnbilledExpensesCostGT.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDirUnbilledExpensesCostGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDirUnbilledExpensesCostGT.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDirUnbilledExpensesCostGT.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDirUnbilledExpensesCostGT.Border.RightColor = System.Drawing.Color.Black
        Me.txtDirUnbilledExpensesCostGT.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDirUnbilledExpensesCostGT.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtDirUnbilledExpensesCostGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDirUnbilledExpensesCostGT.Height = 0.125!
        Me.txtDirUnbilledExpensesCostGT.Left = 3.25736!
        Me.txtDirUnbilledExpensesCostGT.Name = "txtDirUnbilledExpensesCostGT"
        Me.txtDirUnbilledExpensesCostGT.OutputFormat = resources.GetString("txtDirUnbilledExpensesCostGT.OutputFormat")
        Me.txtDirUnbilledExpensesCostGT.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtDirUnbilledExpensesCostGT.Text = Nothing
        Me.txtDirUnbilledExpensesCostGT.Top = 0.03125!
        Me.txtDirUnbilledExpensesCostGT.Width = 0.5597223!
        '
        'txtUnbilledExpensesCostGT
        '
        Me.txtUnbilledExpensesCostGT.Border.BottomColor = System.Drawing.Color.Black
        Me.txtUnbilledExpensesCostGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtUnbilledExpensesCostGT.Border.LeftColor = System.Drawing.Color.Black
        Me.txtUnbilledExpensesCostGT.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtUnbilledExpensesCostGT.Border.RightColor = System.Drawing.Color.Black
        Me.txtUnbilledExpensesCostGT.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtUnbilledExpensesCostGT.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtUnbilledExpensesCostGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUnbilledExpensesCostGT.Height = 0.125!
        Me.txtUnbilledExpensesCostGT.Left = 3.817082!
        Me.txtUnbilledExpensesCostGT.Name = "txtUnbilledExpensesCostGT"
        Me.txtUnbilledExpensesCostGT.OutputFormat = resources.GetString("txtUnbilledExpensesCostGT.OutputFormat")
        Me.txtUnbilledExpensesCostGT.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtUnbilledExpensesCostGT.Text = Nothing
        Me.txtUnbilledExpensesCostGT.Top = 0.03125!
        Me.txtUnbilledExpensesCostGT.Width = 0.5597223!
        '
        'txtTotalCostGT
        '
        Me.txtTotalCostGT.Border.BottomColor = System.Drawing.Color.Black
        Me.txtTotalCostGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalCostGT.Border.LeftColor = System.Drawing.Color.Black
        Me.txtTotalCostGT.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalCostGT.Border.RightColor = System.Drawing.Color.Black
        Me.txtTotalCostGT.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalCostGT.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtTotalCostGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalCostGT.Height = 0.125!
        Me.txtTotalCostGT.Left = 4.936526!
        Me.txtTotalCostGT.Name = "txtTotalCostGT"
        Me.txtTotalCostGT.OutputFormat = resources.GetString("txtTotalCostGT.OutputFormat")
        Me.txtTotalCostGT.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtTotalCostGT.Text = Nothing
        Me.txtTotalCostGT.Top = 0.03125!
        Me.txtTotalCostGT.Width = 0.5597223!
        '
        'txtTotalGrossGT
        '
        Me.txtTotalGrossGT.Border.BottomColor = System.Drawing.Color.Black
        Me.txtTotalGrossGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalGrossGT.Border.LeftColor = System.Drawing.Color.Black
        Me.txtTotalGrossGT.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalGrossGT.Border.RightColor = System.Drawing.Color.Black
        Me.txtTotalGrossGT.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalGrossGT.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtTotalGrossGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalGrossGT.Height = 0.125!
        Me.txtTotalGrossGT.Left = 5.496249!
        Me.txtTotalGrossGT.Name = "txtTotalGrossGT"
        Me.txtTotalGrossGT.OutputFormat = resources.GetString("txtTotalGrossGT.OutputFormat")
        Me.txtTotalGrossGT.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtTotalGrossGT.Text = Nothing
        Me.txtTotalGrossGT.Top = 0.03125!
        Me.txtTotalGrossGT.Width = 0.5597223!
        '
        'txtInvoicesGT
        '
        Me.txtInvoicesGT.Border.BottomColor = System.Drawing.Color.Black
        Me.txtInvoicesGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtInvoicesGT.Border.LeftColor = System.Drawing.Color.Black
        Me.txtInvoicesGT.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtInvoicesGT.Border.RightColor = System.Drawing.Color.Black
        Me.txtInvoicesGT.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtInvoicesGT.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtInvoicesGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtInvoicesGT.DataField = "InvoiceAmount"
        Me.txtInvoicesGT.Height = 0.125!
        Me.txtInvoicesGT.Left = 6.055971!
        Me.txtInvoicesGT.Name = "txtInvoicesGT"
        Me.txtInvoicesGT.OutputFormat = resources.GetString("txtInvoicesGT.OutputFormat")
        Me.txtInvoicesGT.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtInvoicesGT.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtInvoicesGT.Text = Nothing
        Me.txtInvoicesGT.Top = 0.03125!
        Me.txtInvoicesGT.Width = 0.5597223!
        '
        'txtTotalAmountGT
        '
        Me.txtTotalAmountGT.Border.BottomColor = System.Drawing.Color.Black
        Me.txtTotalAmountGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalAmountGT.Border.LeftColor = System.Drawing.Color.Black
        Me.txtTotalAmountGT.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalAmountGT.Border.RightColor = System.Drawing.Color.Black
        Me.txtTotalAmountGT.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalAmountGT.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtTotalAmountGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalAmountGT.Height = 0.125!
        Me.txtTotalAmountGT.Left = 6.615694!
        Me.txtTotalAmountGT.Name = "txtTotalAmountGT"
        Me.txtTotalAmountGT.OutputFormat = resources.GetString("txtTotalAmountGT.OutputFormat")
        Me.txtTotalAmountGT.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtTotalAmountGT.Text = Nothing
        Me.txtTotalAmountGT.Top = 0.03125!
        Me.txtTotalAmountGT.Width = 0.5597223!
        '
        'txtEstimateGT
        '
        Me.txtEstimateGT.Border.BottomColor = System.Drawing.Color.Black
        Me.txtEstimateGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimateGT.Border.LeftColor = System.Drawing.Color.Black
        Me.txtEstimateGT.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimateGT.Border.RightColor = System.Drawing.Color.Black
        Me.txtEstimateGT.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimateGT.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtEstimateGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtEstimateGT.Height = 0.125!
        Me.txtEstimateGT.Left = 8.294861!
        Me.txtEstimateGT.Name = "txtEstimateGT"
        Me.txtEstimateGT.OutputFormat = resources.GetString("txtEstimateGT.OutputFormat")
        Me.txtEstimateGT.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtEstimateGT.Text = Nothing
        Me.txtEstimateGT.Top = 0.03125!
        Me.txtEstimateGT.Width = 0.5597223!
        '
        'txtDifferenceGT
        '
        Me.txtDifferenceGT.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDifferenceGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDifferenceGT.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDifferenceGT.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDifferenceGT.Border.RightColor = System.Drawing.Color.Black
        Me.txtDifferenceGT.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDifferenceGT.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtDifferenceGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDifferenceGT.Height = 0.125!
        Me.txtDifferenceGT.Left = 8.854583!
        Me.txtDifferenceGT.Name = "txtDifferenceGT"
        Me.txtDifferenceGT.OutputFormat = resources.GetString("txtDifferenceGT.OutputFormat")
        Me.txtDifferenceGT.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtDifferenceGT.Text = Nothing
        Me.txtDifferenceGT.Top = 0.03125!
        Me.txtDifferenceGT.Width = 0.61!
        '
        'txtWriteOffGT
        '
        Me.txtWriteOffGT.Border.BottomColor = System.Drawing.Color.Black
        Me.txtWriteOffGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtWriteOffGT.Border.LeftColor = System.Drawing.Color.Black
        Me.txtWriteOffGT.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtWriteOffGT.Border.RightColor = System.Drawing.Color.Black
        Me.txtWriteOffGT.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtWriteOffGT.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtWriteOffGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtWriteOffGT.Height = 0.125!
        Me.txtWriteOffGT.Left = 9.46!
        Me.txtWriteOffGT.Name = "txtWriteOffGT"
        Me.txtWriteOffGT.OutputFormat = resources.GetString("txtWriteOffGT.OutputFormat")
        Me.txtWriteOffGT.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtWriteOffGT.Text = Nothing
        Me.txtWriteOffGT.Top = 0.03125!
        Me.txtWriteOffGT.Width = 0.46!
        '
        'Field55
        '
        Me.Field55.Border.BottomColor = System.Drawing.Color.Black
        Me.Field55.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field55.Border.LeftColor = System.Drawing.Color.Black
        Me.Field55.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field55.Border.RightColor = System.Drawing.Color.Black
        Me.Field55.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field55.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Field55.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field55.Height = 0.125!
        Me.Field55.Left = -0.2708335!
        Me.Field55.Name = "Field55"
        Me.Field55.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.Field55.Text = "Grand Totals"
        Me.Field55.Top = 0.03125!
        Me.Field55.Width = 2.40625!
        '
        'txtEstimateEGT
        '
        Me.txtEstimateEGT.Border.BottomColor = System.Drawing.Color.Black
        Me.txtEstimateEGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimateEGT.Border.LeftColor = System.Drawing.Color.Black
        Me.txtEstimateEGT.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimateEGT.Border.RightColor = System.Drawing.Color.Black
        Me.txtEstimateEGT.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimateEGT.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtEstimateEGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtEstimateEGT.Height = 0.125!
        Me.txtEstimateEGT.Left = 7.735138!
        Me.txtEstimateEGT.Name = "txtEstimateEGT"
        Me.txtEstimateEGT.OutputFormat = resources.GetString("txtEstimateEGT.OutputFormat")
        Me.txtEstimateEGT.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtEstimateEGT.Text = Nothing
        Me.txtEstimateEGT.Top = 0.03125!
        Me.txtEstimateEGT.Width = 0.5597223!
        '
        'txtEstimateLGT
        '
        Me.txtEstimateLGT.Border.BottomColor = System.Drawing.Color.Black
        Me.txtEstimateLGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimateLGT.Border.LeftColor = System.Drawing.Color.Black
        Me.txtEstimateLGT.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimateLGT.Border.RightColor = System.Drawing.Color.Black
        Me.txtEstimateLGT.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimateLGT.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtEstimateLGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtEstimateLGT.Height = 0.125!
        Me.txtEstimateLGT.Left = 7.175416!
        Me.txtEstimateLGT.Name = "txtEstimateLGT"
        Me.txtEstimateLGT.OutputFormat = resources.GetString("txtEstimateLGT.OutputFormat")
        Me.txtEstimateLGT.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtEstimateLGT.Text = Nothing
        Me.txtEstimateLGT.Top = 0.03125!
        Me.txtEstimateLGT.Width = 0.5597223!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label6, Me.Field2, Me.Field7, Me.Field8, Me.Field9, Me.Field10, Me.Field11, Me.Field12, Me.TextBox1, Me.Field13, Me.Field14, Me.Field15, Me.Field16, Me.Field17, Me.Field18, Me.Field19, Me.Field20, Me.TextBox2, Me.TextBox3, Me.TextBox4})
        Me.PageHeader.Height = 0.6131945!
        Me.PageHeader.Name = "PageHeader"
        '
        'Label6
        '
        Me.Label6.Border.BottomColor = System.Drawing.Color.Black
        Me.Label6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label6.Border.LeftColor = System.Drawing.Color.Black
        Me.Label6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label6.Border.RightColor = System.Drawing.Color.Black
        Me.Label6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label6.Border.TopColor = System.Drawing.Color.Black
        Me.Label6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label6.Height = 0.21875!
        Me.Label6.HyperLink = Nothing
        Me.Label6.Left = 0.0!
        Me.Label6.Name = "Label6"
        Me.Label6.Style = "font-weight: bold; font-size: 12pt; "
        Me.Label6.Text = "Project Work In Progress"
        Me.Label6.Top = 0.03125!
        Me.Label6.Width = 2.46875!
        '
        'Field2
        '
        Me.Field2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field2.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field2.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field2.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field2.Height = 0.15625!
        Me.Field2.Left = 0.0!
        Me.Field2.Name = "Field2"
        Me.Field2.Style = "color: Black; ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 7pt; " & _
            "vertical-align: middle; "
        Me.Field2.Tag = "heading"
        Me.Field2.Text = "Project"
        Me.Field2.Top = 0.4375!
        Me.Field2.Width = 2.135417!
        '
        'Field7
        '
        Me.Field7.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field7.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field7.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field7.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field7.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field7.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field7.Height = 0.15625!
        Me.Field7.Left = 2.697637!
        Me.Field7.Name = "Field7"
        Me.Field7.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: 7" & _
            "pt; vertical-align: middle; "
        Me.Field7.Tag = "heading"
        Me.Field7.Text = "Gross"
        Me.Field7.Top = 0.4375!
        Me.Field7.Width = 0.5597223!
        '
        'Field8
        '
        Me.Field8.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field8.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field8.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field8.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field8.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field8.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field8.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field8.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field8.Height = 0.15625!
        Me.Field8.Left = 2.135417!
        Me.Field8.Name = "Field8"
        Me.Field8.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: 7" & _
            "pt; vertical-align: middle; "
        Me.Field8.Tag = "heading"
        Me.Field8.Text = "Unbilled Labor"
        Me.Field8.Top = 0.25!
        Me.Field8.Width = 1.114583!
        '
        'Field9
        '
        Me.Field9.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field9.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field9.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field9.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field9.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field9.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field9.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field9.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field9.Height = 0.15625!
        Me.Field9.Left = 2.137915!
        Me.Field9.Name = "Field9"
        Me.Field9.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: 7" & _
            "pt; vertical-align: middle; "
        Me.Field9.Tag = "heading"
        Me.Field9.Text = "Cost"
        Me.Field9.Top = 0.4375!
        Me.Field9.Width = 0.5597223!
        '
        'Field10
        '
        Me.Field10.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field10.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field10.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field10.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field10.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field10.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field10.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field10.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field10.Height = 0.15625!
        Me.Field10.Left = 4.376804!
        Me.Field10.Name = "Field10"
        Me.Field10.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: 7" & _
            "pt; vertical-align: middle; "
        Me.Field10.Tag = "heading"
        Me.Field10.Text = "Gross"
        Me.Field10.Top = 0.4375!
        Me.Field10.Width = 0.5597223!
        '
        'Field11
        '
        Me.Field11.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field11.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field11.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field11.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field11.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field11.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field11.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field11.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field11.Height = 0.15625!
        Me.Field11.Left = 3.25!
        Me.Field11.Name = "Field11"
        Me.Field11.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: 7" & _
            "pt; vertical-align: middle; "
        Me.Field11.Tag = "heading"
        Me.Field11.Text = "Unbilled Expenses"
        Me.Field11.Top = 0.25!
        Me.Field11.Width = 1.697917!
        '
        'Field12
        '
        Me.Field12.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field12.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field12.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field12.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field12.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field12.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field12.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field12.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field12.Height = 0.15625!
        Me.Field12.Left = 3.25736!
        Me.Field12.Name = "Field12"
        Me.Field12.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: 7" & _
            "pt; vertical-align: middle; "
        Me.Field12.Tag = "heading"
        Me.Field12.Text = " Dir Cost"
        Me.Field12.Top = 0.4375!
        Me.Field12.Width = 0.5597223!
        '
        'TextBox1
        '
        Me.TextBox1.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox1.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox1.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox1.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox1.Height = 0.15625!
        Me.TextBox1.Left = 3.817082!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: 7" & _
            "pt; vertical-align: middle; "
        Me.TextBox1.Tag = "heading"
        Me.TextBox1.Text = " Oth Cost"
        Me.TextBox1.Top = 0.4375!
        Me.TextBox1.Width = 0.5597223!
        '
        'Field13
        '
        Me.Field13.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field13.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field13.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field13.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field13.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field13.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field13.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field13.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field13.Height = 0.15625!
        Me.Field13.Left = 5.496249!
        Me.Field13.Name = "Field13"
        Me.Field13.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: 7" & _
            "pt; vertical-align: middle; "
        Me.Field13.Tag = "heading"
        Me.Field13.Text = "Gross"
        Me.Field13.Top = 0.4375!
        Me.Field13.Width = 0.5597223!
        '
        'Field14
        '
        Me.Field14.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field14.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field14.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field14.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field14.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field14.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field14.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field14.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field14.Height = 0.15625!
        Me.Field14.Left = 4.947917!
        Me.Field14.Name = "Field14"
        Me.Field14.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: 7" & _
            "pt; vertical-align: middle; "
        Me.Field14.Tag = "heading"
        Me.Field14.Text = "Unbilled Total"
        Me.Field14.Top = 0.25!
        Me.Field14.Width = 1.114583!
        '
        'Field15
        '
        Me.Field15.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field15.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field15.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field15.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field15.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field15.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field15.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field15.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field15.Height = 0.15625!
        Me.Field15.Left = 4.936526!
        Me.Field15.Name = "Field15"
        Me.Field15.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: 7" & _
            "pt; vertical-align: middle; "
        Me.Field15.Tag = "heading"
        Me.Field15.Text = "Cost"
        Me.Field15.Top = 0.4375!
        Me.Field15.Width = 0.5597223!
        '
        'Field16
        '
        Me.Field16.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field16.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field16.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field16.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field16.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field16.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field16.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field16.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field16.Height = 0.15625!
        Me.Field16.Left = 6.055971!
        Me.Field16.Name = "Field16"
        Me.Field16.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: 7" & _
            "pt; vertical-align: middle; "
        Me.Field16.Tag = "heading"
        Me.Field16.Text = "Invoices"
        Me.Field16.Top = 0.4375!
        Me.Field16.Width = 0.5597223!
        '
        'Field17
        '
        Me.Field17.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field17.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field17.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field17.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field17.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field17.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field17.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field17.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field17.Height = 0.15625!
        Me.Field17.Left = 6.615694!
        Me.Field17.Name = "Field17"
        Me.Field17.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: 7" & _
            "pt; vertical-align: middle; "
        Me.Field17.Tag = "heading"
        Me.Field17.Text = "Total"
        Me.Field17.Top = 0.4375!
        Me.Field17.Width = 0.5597223!
        '
        'Field18
        '
        Me.Field18.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field18.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field18.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field18.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field18.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field18.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field18.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field18.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field18.Height = 0.15625!
        Me.Field18.Left = 8.294861!
        Me.Field18.Name = "Field18"
        Me.Field18.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: 7" & _
            "pt; vertical-align: middle; "
        Me.Field18.Tag = "heading"
        Me.Field18.Text = "Total"
        Me.Field18.Top = 0.4375!
        Me.Field18.Width = 0.5597223!
        '
        'Field19
        '
        Me.Field19.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field19.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field19.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field19.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field19.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field19.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field19.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field19.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field19.Height = 0.15625!
        Me.Field19.Left = 8.854583!
        Me.Field19.Name = "Field19"
        Me.Field19.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: 7" & _
            "pt; vertical-align: middle; "
        Me.Field19.Tag = "heading"
        Me.Field19.Text = "Difference"
        Me.Field19.Top = 0.4375!
        Me.Field19.Width = 0.61!
        '
        'Field20
        '
        Me.Field20.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field20.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field20.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field20.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field20.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field20.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field20.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field20.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field20.Height = 0.15625!
        Me.Field20.Left = 9.46!
        Me.Field20.Name = "Field20"
        Me.Field20.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: 7" & _
            "pt; vertical-align: middle; "
        Me.Field20.Tag = "heading"
        Me.Field20.Text = "Write Off"
        Me.Field20.Top = 0.4375!
        Me.Field20.Width = 0.46!
        '
        'TextBox2
        '
        Me.TextBox2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Height = 0.15625!
        Me.TextBox2.Left = 7.735138!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: 7" & _
            "pt; vertical-align: middle; "
        Me.TextBox2.Tag = "heading"
        Me.TextBox2.Text = "Expense"
        Me.TextBox2.Top = 0.4375!
        Me.TextBox2.Width = 0.5597223!
        '
        'TextBox3
        '
        Me.TextBox3.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox3.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox3.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox3.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox3.Height = 0.15625!
        Me.TextBox3.Left = 7.175416!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: 7" & _
            "pt; vertical-align: middle; "
        Me.TextBox3.Tag = "heading"
        Me.TextBox3.Text = "Labor"
        Me.TextBox3.Top = 0.4375!
        Me.TextBox3.Width = 0.5597223!
        '
        'TextBox4
        '
        Me.TextBox4.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Height = 0.15625!
        Me.TextBox4.Left = 7.177083!
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: 7" & _
            "pt; vertical-align: middle; "
        Me.TextBox4.Tag = "heading"
        Me.TextBox4.Text = "Estimate"
        Me.TextBox4.Top = 0.25!
        Me.TextBox4.Width = 1.677083!
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPageNumber, Me.txtPageCount, Me.Label18, Me.Label19, Me.txtDatePrinted})
        Me.PageFooter.Height = 0.2597222!
        Me.PageFooter.Name = "PageFooter"
        '
        'txtPageNumber
        '
        Me.txtPageNumber.Border.BottomColor = System.Drawing.Color.Black
        Me.txtPageNumber.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageNumber.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPageNumber.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageNumber.Border.RightColor = System.Drawing.Color.Black
        Me.txtPageNumber.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageNumber.Border.TopColor = System.Drawing.Color.Black
        Me.txtPageNumber.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageNumber.Height = 0.125!
        Me.txtPageNumber.Left = 2.90625!
        Me.txtPageNumber.Name = "txtPageNumber"
        Me.txtPageNumber.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtPageNumber.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtPageNumber.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageNumber.Text = "#"
        Me.txtPageNumber.Top = 0.0625!
        Me.txtPageNumber.Width = 0.40625!
        '
        'txtPageCount
        '
        Me.txtPageCount.Border.BottomColor = System.Drawing.Color.Black
        Me.txtPageCount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageCount.Border.LeftColor = System.Drawing.Color.Black
        Me.txtPageCount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageCount.Border.RightColor = System.Drawing.Color.Black
        Me.txtPageCount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageCount.Border.TopColor = System.Drawing.Color.Black
        Me.txtPageCount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtPageCount.Height = 0.125!
        Me.txtPageCount.Left = 3.625!
        Me.txtPageCount.Name = "txtPageCount"
        Me.txtPageCount.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
        Me.txtPageCount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageCount.Text = "m"
        Me.txtPageCount.Top = 0.0625!
        Me.txtPageCount.Width = 0.9375!
        '
        'Label18
        '
        Me.Label18.Border.BottomColor = System.Drawing.Color.Black
        Me.Label18.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label18.Border.LeftColor = System.Drawing.Color.Black
        Me.Label18.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label18.Border.RightColor = System.Drawing.Color.Black
        Me.Label18.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label18.Border.TopColor = System.Drawing.Color.Black
        Me.Label18.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label18.Height = 0.125!
        Me.Label18.HyperLink = Nothing
        Me.Label18.Left = 2.5!
        Me.Label18.Name = "Label18"
        Me.Label18.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.Label18.Text = "Page:"
        Me.Label18.Top = 0.0625!
        Me.Label18.Width = 0.375!
        '
        'Label19
        '
        Me.Label19.Border.BottomColor = System.Drawing.Color.Black
        Me.Label19.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label19.Border.LeftColor = System.Drawing.Color.Black
        Me.Label19.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label19.Border.RightColor = System.Drawing.Color.Black
        Me.Label19.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label19.Border.TopColor = System.Drawing.Color.Black
        Me.Label19.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Label19.Height = 0.125!
        Me.Label19.HyperLink = Nothing
        Me.Label19.Left = 3.375!
        Me.Label19.Name = "Label19"
        Me.Label19.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
        Me.Label19.Text = "Of"
        Me.Label19.Top = 0.0625!
        Me.Label19.Width = 0.1875!
        '
        'txtDatePrinted
        '
        Me.txtDatePrinted.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDatePrinted.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDatePrinted.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDatePrinted.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDatePrinted.Border.RightColor = System.Drawing.Color.Black
        Me.txtDatePrinted.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDatePrinted.Border.TopColor = System.Drawing.Color.Black
        Me.txtDatePrinted.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDatePrinted.Height = 0.125!
        Me.txtDatePrinted.Left = 7.75!
        Me.txtDatePrinted.Name = "txtDatePrinted"
        Me.txtDatePrinted.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtDatePrinted.Text = Nothing
        Me.txtDatePrinted.Top = 0.0625!
        Me.txtDatePrinted.Width = 2.1875!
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
        Me.txtHeader1.Border.BottomColor = System.Drawing.Color.Black
        Me.txtHeader1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHeader1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtHeader1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHeader1.Border.RightColor = System.Drawing.Color.Black
        Me.txtHeader1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHeader1.Border.TopColor = System.Drawing.Color.Black
        Me.txtHeader1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHeader1.Height = 0.15625!
        Me.txtHeader1.Left = 0.0!
        Me.txtHeader1.Name = "txtHeader1"
        Me.txtHeader1.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 7pt; vertical-al" & _
            "ign: middle; "
        Me.txtHeader1.Text = Nothing
        Me.txtHeader1.Top = 0.0!
        Me.txtHeader1.Width = 7.4375!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field42, Me.Field43, Me.txtUnbilledExpensesGF1, Me.txtDirUnbilledExpensesCostGF1, Me.txtUnbilledExpensesCostGF1, Me.txtTotalCostGF1, Me.txtTotalGrossGF1, Me.txtInvoicesGF1, Me.txtTotalAmountGF1, Me.txtEstimateGF1, Me.txtDifferenceGF1, Me.txtWriteOffGF1, Me.txtEstimateEGF1, Me.txtEstimateLGF1})
        Me.GroupFooter1.Height = 0.1763889!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'Field42
        '
        Me.Field42.Border.BottomColor = System.Drawing.Color.Black
        Me.Field42.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field42.Border.LeftColor = System.Drawing.Color.Black
        Me.Field42.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field42.Border.RightColor = System.Drawing.Color.Black
        Me.Field42.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field42.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Field42.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field42.DataField = "LaborUnbilledCost"
        Me.Field42.Height = 0.125!
        Me.Field42.Left = 2.137915!
        Me.Field42.Name = "Field42"
        Me.Field42.OutputFormat = resources.GetString("Field42.OutputFormat")
        Me.Field42.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.Field42.SummaryGroup = "GroupHeader1"
        Me.Field42.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Field42.Text = Nothing
        Me.Field42.Top = 0.03125!
        Me.Field42.Width = 0.5597223!
        '
        'Field43
        '
        Me.Field43.Border.BottomColor = System.Drawing.Color.Black
        Me.Field43.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field43.Border.LeftColor = System.Drawing.Color.Black
        Me.Field43.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field43.Border.RightColor = System.Drawing.Color.Black
        Me.Field43.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field43.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Field43.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field43.DataField = "LaborUnbilled"
        Me.Field43.Height = 0.125!
        Me.Field43.Left = 2.697637!
        Me.Field43.Name = "Field43"
        Me.Field43.OutputFormat = resources.GetString("Field43.OutputFormat")
        Me.Field43.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.Field43.SummaryGroup = "GroupHeader1"
        Me.Field43.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Field43.Text = Nothing
        Me.Field43.Top = 0.03125!
        Me.Field43.Width = 0.5597223!
        '
        'txtUnbilledExpensesGF1
        '
        Me.txtUnbilledExpensesGF1.Border.BottomColor = System.Drawing.Color.Black
        Me.txtUnbilledExpensesGF1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtUnbilledExpensesGF1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtUnbilledExpensesGF1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtUnbilledExpensesGF1.Border.RightColor = System.Drawing.Color.Black
        Me.txtUnbilledExpensesGF1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtUnbilledExpensesGF1.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtUnbilledExpensesGF1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUnbilledExpensesGF1.DataField = "=ERUnBilled+MCUnBilled+VOUnBilled"
        Me.txtUnbilledExpensesGF1.Height = 0.125!
        Me.txtUnbilledExpensesGF1.Left = 4.376804!
        Me.txtUnbilledExpensesGF1.Name = "txtUnbilledExpensesGF1"
        Me.txtUnbilledExpensesGF1.OutputFormat = resources.GetString("txtUnbilledExpensesGF1.OutputFormat")
        Me.txtUnbilledExpensesGF1.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtUnbilledExpensesGF1.SummaryGroup = "GroupHeader1"
        Me.txtUnbilledExpensesGF1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtUnbilledExpensesGF1.Text = Nothing
        Me.txtUnbilledExpensesGF1.Top = 0.03125!
        Me.txtUnbilledExpensesGF1.Width = 0.5597223!
        '
        'txtDirUnbilledExpensesCostGF1
        '
        Me.txtDirUnbilledExpensesCostGF1.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDirUnbilledExpensesCostGF1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDirUnbilledExpensesCostGF1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDirUnbilledExpensesCostGF1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDirUnbilledExpensesCostGF1.Border.RightColor = System.Drawing.Color.Black
        Me.txtDirUnbilledExpensesCostGF1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDirUnbilledExpensesCostGF1.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtDirUnbilledExpensesCostGF1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDirUnbilledExpensesCostGF1.DataField = "VOUnBilledCost"
        Me.txtDirUnbilledExpensesCostGF1.Height = 0.125!
        Me.txtDirUnbilledExpensesCostGF1.Left = 3.25736!
        Me.txtDirUnbilledExpensesCostGF1.Name = "txtDirUnbilledExpensesCostGF1"
        Me.txtDirUnbilledExpensesCostGF1.OutputFormat = resources.GetString("txtDirUnbilledExpensesCostGF1.OutputFormat")
        Me.txtDirUnbilledExpensesCostGF1.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtDirUnbilledExpensesCostGF1.SummaryGroup = "GroupHeader1"
        Me.txtDirUnbilledExpensesCostGF1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtDirUnbilledExpensesCostGF1.Text = Nothing
        Me.txtDirUnbilledExpensesCostGF1.Top = 0.03125!
        Me.txtDirUnbilledExpensesCostGF1.Width = 0.5597223!
        '
        'txtUnbilledExpensesCostGF1
        '
        Me.txtUnbilledExpensesCostGF1.Border.BottomColor = System.Drawing.Color.Black
        Me.txtUnbilledExpensesCostGF1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtUnbilledExpensesCostGF1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtUnbilledExpensesCostGF1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtUnbilledExpensesCostGF1.Border.RightColor = System.Drawing.Color.Black
        Me.txtUnbilledExpensesCostGF1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtUnbilledExpensesCostGF1.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtUnbilledExpensesCostGF1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUnbilledExpensesCostGF1.DataField = "=ERUnBilledCost+MCUnBilledCost"
        Me.txtUnbilledExpensesCostGF1.Height = 0.125!
        Me.txtUnbilledExpensesCostGF1.Left = 3.817082!
        Me.txtUnbilledExpensesCostGF1.Name = "txtUnbilledExpensesCostGF1"
        Me.txtUnbilledExpensesCostGF1.OutputFormat = resources.GetString("txtUnbilledExpensesCostGF1.OutputFormat")
        Me.txtUnbilledExpensesCostGF1.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtUnbilledExpensesCostGF1.SummaryGroup = "GroupHeader1"
        Me.txtUnbilledExpensesCostGF1.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.None
        Me.txtUnbilledExpensesCostGF1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtUnbilledExpensesCostGF1.Text = Nothing
        Me.txtUnbilledExpensesCostGF1.Top = 0.03125!
        Me.txtUnbilledExpensesCostGF1.Width = 0.5597223!
        '
        'txtTotalCostGF1
        '
        Me.txtTotalCostGF1.Border.BottomColor = System.Drawing.Color.Black
        Me.txtTotalCostGF1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalCostGF1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtTotalCostGF1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalCostGF1.Border.RightColor = System.Drawing.Color.Black
        Me.txtTotalCostGF1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalCostGF1.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtTotalCostGF1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalCostGF1.DataField = "=ERUnBilledCost+MCUnBilledCost+VOUnBilledCost+LaborUnBilledCost"
        Me.txtTotalCostGF1.Height = 0.125!
        Me.txtTotalCostGF1.Left = 4.936526!
        Me.txtTotalCostGF1.Name = "txtTotalCostGF1"
        Me.txtTotalCostGF1.OutputFormat = resources.GetString("txtTotalCostGF1.OutputFormat")
        Me.txtTotalCostGF1.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtTotalCostGF1.SummaryGroup = "GroupHeader1"
        Me.txtTotalCostGF1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotalCostGF1.Text = Nothing
        Me.txtTotalCostGF1.Top = 0.03125!
        Me.txtTotalCostGF1.Width = 0.5597223!
        '
        'txtTotalGrossGF1
        '
        Me.txtTotalGrossGF1.Border.BottomColor = System.Drawing.Color.Black
        Me.txtTotalGrossGF1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalGrossGF1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtTotalGrossGF1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalGrossGF1.Border.RightColor = System.Drawing.Color.Black
        Me.txtTotalGrossGF1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalGrossGF1.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtTotalGrossGF1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalGrossGF1.DataField = "=ERUnBilled+MCUnBilled+VOUnBilled+LaborUnBilled"
        Me.txtTotalGrossGF1.Height = 0.125!
        Me.txtTotalGrossGF1.Left = 5.496249!
        Me.txtTotalGrossGF1.Name = "txtTotalGrossGF1"
        Me.txtTotalGrossGF1.OutputFormat = resources.GetString("txtTotalGrossGF1.OutputFormat")
        Me.txtTotalGrossGF1.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtTotalGrossGF1.SummaryGroup = "GroupHeader1"
        Me.txtTotalGrossGF1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotalGrossGF1.Text = Nothing
        Me.txtTotalGrossGF1.Top = 0.03125!
        Me.txtTotalGrossGF1.Width = 0.5597223!
        '
        'txtInvoicesGF1
        '
        Me.txtInvoicesGF1.Border.BottomColor = System.Drawing.Color.Black
        Me.txtInvoicesGF1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtInvoicesGF1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtInvoicesGF1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtInvoicesGF1.Border.RightColor = System.Drawing.Color.Black
        Me.txtInvoicesGF1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtInvoicesGF1.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtInvoicesGF1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtInvoicesGF1.DataField = "InvoiceAmount"
        Me.txtInvoicesGF1.Height = 0.125!
        Me.txtInvoicesGF1.Left = 6.055971!
        Me.txtInvoicesGF1.Name = "txtInvoicesGF1"
        Me.txtInvoicesGF1.OutputFormat = resources.GetString("txtInvoicesGF1.OutputFormat")
        Me.txtInvoicesGF1.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtInvoicesGF1.SummaryGroup = "GroupHeader1"
        Me.txtInvoicesGF1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtInvoicesGF1.Text = Nothing
        Me.txtInvoicesGF1.Top = 0.03125!
        Me.txtInvoicesGF1.Width = 0.5597223!
        '
        'txtTotalAmountGF1
        '
        Me.txtTotalAmountGF1.Border.BottomColor = System.Drawing.Color.Black
        Me.txtTotalAmountGF1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalAmountGF1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtTotalAmountGF1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalAmountGF1.Border.RightColor = System.Drawing.Color.Black
        Me.txtTotalAmountGF1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalAmountGF1.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtTotalAmountGF1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalAmountGF1.DataField = "=ERUnBilled+MCUnBilled+VOUnBilled+LaborUnBilled+InvoiceAmount"
        Me.txtTotalAmountGF1.Height = 0.125!
        Me.txtTotalAmountGF1.Left = 6.615694!
        Me.txtTotalAmountGF1.Name = "txtTotalAmountGF1"
        Me.txtTotalAmountGF1.OutputFormat = resources.GetString("txtTotalAmountGF1.OutputFormat")
        Me.txtTotalAmountGF1.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtTotalAmountGF1.SummaryGroup = "GroupHeader1"
        Me.txtTotalAmountGF1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotalAmountGF1.Text = Nothing
        Me.txtTotalAmountGF1.Top = 0.03125!
        Me.txtTotalAmountGF1.Width = 0.5597223!
        '
        'txtEstimateGF1
        '
        Me.txtEstimateGF1.Border.BottomColor = System.Drawing.Color.Black
        Me.txtEstimateGF1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimateGF1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtEstimateGF1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimateGF1.Border.RightColor = System.Drawing.Color.Black
        Me.txtEstimateGF1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimateGF1.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtEstimateGF1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtEstimateGF1.DataField = "=EstLabor+EstExpenses+COApprovedLabor+COApprovedExpense"
        Me.txtEstimateGF1.Height = 0.125!
        Me.txtEstimateGF1.Left = 8.294861!
        Me.txtEstimateGF1.Name = "txtEstimateGF1"
        Me.txtEstimateGF1.OutputFormat = resources.GetString("txtEstimateGF1.OutputFormat")
        Me.txtEstimateGF1.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtEstimateGF1.SummaryGroup = "GroupHeader1"
        Me.txtEstimateGF1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtEstimateGF1.Text = Nothing
        Me.txtEstimateGF1.Top = 0.03125!
        Me.txtEstimateGF1.Width = 0.5597223!
        '
        'txtDifferenceGF1
        '
        Me.txtDifferenceGF1.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDifferenceGF1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDifferenceGF1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDifferenceGF1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDifferenceGF1.Border.RightColor = System.Drawing.Color.Black
        Me.txtDifferenceGF1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDifferenceGF1.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtDifferenceGF1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDifferenceGF1.DataField = "=(EstLabor+EstExpenses+COApprovedLabor+COApprovedExpense) - (ERUnBilled+MCUnBill" & _
            "ed+VOUnBilled+LaborUnBilled+InvoiceAmount)"
        Me.txtDifferenceGF1.Height = 0.125!
        Me.txtDifferenceGF1.Left = 8.854583!
        Me.txtDifferenceGF1.Name = "txtDifferenceGF1"
        Me.txtDifferenceGF1.OutputFormat = resources.GetString("txtDifferenceGF1.OutputFormat")
        Me.txtDifferenceGF1.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtDifferenceGF1.SummaryGroup = "GroupHeader1"
        Me.txtDifferenceGF1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtDifferenceGF1.Text = Nothing
        Me.txtDifferenceGF1.Top = 0.03125!
        Me.txtDifferenceGF1.Width = 0.61!
        '
        'txtWriteOffGF1
        '
        Me.txtWriteOffGF1.Border.BottomColor = System.Drawing.Color.Black
        Me.txtWriteOffGF1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtWriteOffGF1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtWriteOffGF1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtWriteOffGF1.Border.RightColor = System.Drawing.Color.Black
        Me.txtWriteOffGF1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtWriteOffGF1.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtWriteOffGF1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtWriteOffGF1.Height = 0.125!
        Me.txtWriteOffGF1.Left = 9.46!
        Me.txtWriteOffGF1.Name = "txtWriteOffGF1"
        Me.txtWriteOffGF1.OutputFormat = resources.GetString("txtWriteOffGF1.OutputFormat")
        Me.txtWriteOffGF1.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtWriteOffGF1.SummaryGroup = "GroupHeader1"
        Me.txtWriteOffGF1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtWriteOffGF1.Text = Nothing
        Me.txtWriteOffGF1.Top = 0.03125!
        Me.txtWriteOffGF1.Width = 0.46!
        '
        'txtEstimateEGF1
        '
        Me.txtEstimateEGF1.Border.BottomColor = System.Drawing.Color.Black
        Me.txtEstimateEGF1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimateEGF1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtEstimateEGF1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimateEGF1.Border.RightColor = System.Drawing.Color.Black
        Me.txtEstimateEGF1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimateEGF1.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtEstimateEGF1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtEstimateEGF1.DataField = "=EstExpenses+COApprovedExpense"
        Me.txtEstimateEGF1.Height = 0.125!
        Me.txtEstimateEGF1.Left = 7.735138!
        Me.txtEstimateEGF1.Name = "txtEstimateEGF1"
        Me.txtEstimateEGF1.OutputFormat = resources.GetString("txtEstimateEGF1.OutputFormat")
        Me.txtEstimateEGF1.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtEstimateEGF1.SummaryGroup = "GroupHeader1"
        Me.txtEstimateEGF1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtEstimateEGF1.Text = Nothing
        Me.txtEstimateEGF1.Top = 0.03125!
        Me.txtEstimateEGF1.Width = 0.5597223!
        '
        'txtEstimateLGF1
        '
        Me.txtEstimateLGF1.Border.BottomColor = System.Drawing.Color.Black
        Me.txtEstimateLGF1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimateLGF1.Border.LeftColor = System.Drawing.Color.Black
        Me.txtEstimateLGF1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimateLGF1.Border.RightColor = System.Drawing.Color.Black
        Me.txtEstimateLGF1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimateLGF1.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtEstimateLGF1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtEstimateLGF1.DataField = "=EstLabor+COApprovedLabor"
        Me.txtEstimateLGF1.Height = 0.125!
        Me.txtEstimateLGF1.Left = 7.175416!
        Me.txtEstimateLGF1.Name = "txtEstimateLGF1"
        Me.txtEstimateLGF1.OutputFormat = resources.GetString("txtEstimateLGF1.OutputFormat")
        Me.txtEstimateLGF1.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtEstimateLGF1.SummaryGroup = "GroupHeader1"
        Me.txtEstimateLGF1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtEstimateLGF1.Text = Nothing
        Me.txtEstimateLGF1.Top = 0.03125!
        Me.txtEstimateLGF1.Width = 0.5597223!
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
        Me.txtHeader2.Border.BottomColor = System.Drawing.Color.Black
        Me.txtHeader2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHeader2.Border.LeftColor = System.Drawing.Color.Black
        Me.txtHeader2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHeader2.Border.RightColor = System.Drawing.Color.Black
        Me.txtHeader2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHeader2.Border.TopColor = System.Drawing.Color.Black
        Me.txtHeader2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtHeader2.Height = 0.125!
        Me.txtHeader2.Left = 0.0!
        Me.txtHeader2.Name = "txtHeader2"
        Me.txtHeader2.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 7pt; vertical-al" & _
            "ign: middle; "
        Me.txtHeader2.Text = Nothing
        Me.txtHeader2.Top = 0.0!
        Me.txtHeader2.Width = 7.40625!
        '
        'GroupFooter2
        '
        Me.GroupFooter2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGF2TotalHours, Me.Field32, Me.txtUnbilledExpensesGF2, Me.txtDirUnbilledExpensesCostGF2, Me.txtUnbilledExpensesCostGF2, Me.txtTotalCostGF2, Me.txtTotalGrossGF2, Me.txtInvoicesGF2, Me.txtTotalAmountGF2, Me.txtEstimateGF2, Me.txtDifferenceGF2, Me.txtWriteOffGF2, Me.txtEstimateEGF2, Me.txtEstimateLGF2})
        Me.GroupFooter2.Height = 0.1875!
        Me.GroupFooter2.Name = "GroupFooter2"
        '
        'txtGF2TotalHours
        '
        Me.txtGF2TotalHours.Border.BottomColor = System.Drawing.Color.Black
        Me.txtGF2TotalHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGF2TotalHours.Border.LeftColor = System.Drawing.Color.Black
        Me.txtGF2TotalHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGF2TotalHours.Border.RightColor = System.Drawing.Color.Black
        Me.txtGF2TotalHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtGF2TotalHours.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtGF2TotalHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF2TotalHours.DataField = "LaborUnbilledCost"
        Me.txtGF2TotalHours.Height = 0.125!
        Me.txtGF2TotalHours.Left = 2.137915!
        Me.txtGF2TotalHours.Name = "txtGF2TotalHours"
        Me.txtGF2TotalHours.OutputFormat = resources.GetString("txtGF2TotalHours.OutputFormat")
        Me.txtGF2TotalHours.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtGF2TotalHours.SummaryGroup = "GroupHeader2"
        Me.txtGF2TotalHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF2TotalHours.Text = Nothing
        Me.txtGF2TotalHours.Top = 0.04166667!
        Me.txtGF2TotalHours.Width = 0.5597223!
        '
        'Field32
        '
        Me.Field32.Border.BottomColor = System.Drawing.Color.Black
        Me.Field32.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field32.Border.LeftColor = System.Drawing.Color.Black
        Me.Field32.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field32.Border.RightColor = System.Drawing.Color.Black
        Me.Field32.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field32.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Field32.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field32.DataField = "LaborUnbilled"
        Me.Field32.Height = 0.125!
        Me.Field32.Left = 2.697637!
        Me.Field32.Name = "Field32"
        Me.Field32.OutputFormat = resources.GetString("Field32.OutputFormat")
        Me.Field32.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.Field32.SummaryGroup = "GroupHeader2"
        Me.Field32.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Field32.Text = Nothing
        Me.Field32.Top = 0.04166667!
        Me.Field32.Width = 0.5597223!
        '
        'txtUnbilledExpensesGF2
        '
        Me.txtUnbilledExpensesGF2.Border.BottomColor = System.Drawing.Color.Black
        Me.txtUnbilledExpensesGF2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtUnbilledExpensesGF2.Border.LeftColor = System.Drawing.Color.Black
        Me.txtUnbilledExpensesGF2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtUnbilledExpensesGF2.Border.RightColor = System.Drawing.Color.Black
        Me.txtUnbilledExpensesGF2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtUnbilledExpensesGF2.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtUnbilledExpensesGF2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUnbilledExpensesGF2.DataField = "=ERUnBilled+MCUnBilled+VOUnBilled"
        Me.txtUnbilledExpensesGF2.Height = 0.125!
        Me.txtUnbilledExpensesGF2.Left = 4.376804!
        Me.txtUnbilledExpensesGF2.Name = "txtUnbilledExpensesGF2"
        Me.txtUnbilledExpensesGF2.OutputFormat = resources.GetString("txtUnbilledExpensesGF2.OutputFormat")
        Me.txtUnbilledExpensesGF2.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtUnbilledExpensesGF2.SummaryGroup = "GroupHeader2"
        Me.txtUnbilledExpensesGF2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtUnbilledExpensesGF2.Text = Nothing
        Me.txtUnbilledExpensesGF2.Top = 0.04166667!
        Me.txtUnbilledExpensesGF2.Width = 0.5597223!
        '
        'txtDirUnbilledExpensesCostGF2
        '
        Me.txtDirUnbilledExpensesCostGF2.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDirUnbilledExpensesCostGF2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDirUnbilledExpensesCostGF2.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDirUnbilledExpensesCostGF2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDirUnbilledExpensesCostGF2.Border.RightColor = System.Drawing.Color.Black
        Me.txtDirUnbilledExpensesCostGF2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDirUnbilledExpensesCostGF2.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtDirUnbilledExpensesCostGF2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDirUnbilledExpensesCostGF2.DataField = "VOUnBilledCost"
        Me.txtDirUnbilledExpensesCostGF2.Height = 0.125!
        Me.txtDirUnbilledExpensesCostGF2.Left = 3.25736!
        Me.txtDirUnbilledExpensesCostGF2.Name = "txtDirUnbilledExpensesCostGF2"
        Me.txtDirUnbilledExpensesCostGF2.OutputFormat = resources.GetString("txtDirUnbilledExpensesCostGF2.OutputFormat")
        Me.txtDirUnbilledExpensesCostGF2.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtDirUnbilledExpensesCostGF2.SummaryGroup = "GroupHeader2"
        Me.txtDirUnbilledExpensesCostGF2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtDirUnbilledExpensesCostGF2.Text = Nothing
        Me.txtDirUnbilledExpensesCostGF2.Top = 0.04166667!
        Me.txtDirUnbilledExpensesCostGF2.Width = 0.5597223!
        '
        'txtUnbilledExpensesCostGF2
        '
        Me.txtUnbilledExpensesCostGF2.Border.BottomColor = System.Drawing.Color.Black
        Me.txtUnbilledExpensesCostGF2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtUnbilledExpensesCostGF2.Border.LeftColor = System.Drawing.Color.Black
        Me.txtUnbilledExpensesCostGF2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtUnbilledExpensesCostGF2.Border.RightColor = System.Drawing.Color.Black
        Me.txtUnbilledExpensesCostGF2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtUnbilledExpensesCostGF2.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtUnbilledExpensesCostGF2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUnbilledExpensesCostGF2.Height = 0.125!
        Me.txtUnbilledExpensesCostGF2.Left = 3.817082!
        Me.txtUnbilledExpensesCostGF2.Name = "txtUnbilledExpensesCostGF2"
        Me.txtUnbilledExpensesCostGF2.OutputFormat = resources.GetString("txtUnbilledExpensesCostGF2.OutputFormat")
        Me.txtUnbilledExpensesCostGF2.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtUnbilledExpensesCostGF2.SummaryGroup = "GroupHeader2"
        Me.txtUnbilledExpensesCostGF2.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtUnbilledExpensesCostGF2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtUnbilledExpensesCostGF2.Text = Nothing
        Me.txtUnbilledExpensesCostGF2.Top = 0.04166667!
        Me.txtUnbilledExpensesCostGF2.Width = 0.5597223!
        '
        'txtTotalCostGF2
        '
        Me.txtTotalCostGF2.Border.BottomColor = System.Drawing.Color.Black
        Me.txtTotalCostGF2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalCostGF2.Border.LeftColor = System.Drawing.Color.Black
        Me.txtTotalCostGF2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalCostGF2.Border.RightColor = System.Drawing.Color.Black
        Me.txtTotalCostGF2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalCostGF2.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtTotalCostGF2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalCostGF2.Height = 0.125!
        Me.txtTotalCostGF2.Left = 4.936526!
        Me.txtTotalCostGF2.Name = "txtTotalCostGF2"
        Me.txtTotalCostGF2.OutputFormat = resources.GetString("txtTotalCostGF2.OutputFormat")
        Me.txtTotalCostGF2.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtTotalCostGF2.SummaryGroup = "GroupHeader2"
        Me.txtTotalCostGF2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotalCostGF2.Text = Nothing
        Me.txtTotalCostGF2.Top = 0.04166667!
        Me.txtTotalCostGF2.Width = 0.5597223!
        '
        'txtTotalGrossGF2
        '
        Me.txtTotalGrossGF2.Border.BottomColor = System.Drawing.Color.Black
        Me.txtTotalGrossGF2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalGrossGF2.Border.LeftColor = System.Drawing.Color.Black
        Me.txtTotalGrossGF2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalGrossGF2.Border.RightColor = System.Drawing.Color.Black
        Me.txtTotalGrossGF2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalGrossGF2.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtTotalGrossGF2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalGrossGF2.Height = 0.125!
        Me.txtTotalGrossGF2.Left = 5.496249!
        Me.txtTotalGrossGF2.Name = "txtTotalGrossGF2"
        Me.txtTotalGrossGF2.OutputFormat = resources.GetString("txtTotalGrossGF2.OutputFormat")
        Me.txtTotalGrossGF2.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtTotalGrossGF2.SummaryGroup = "GroupHeader2"
        Me.txtTotalGrossGF2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotalGrossGF2.Text = Nothing
        Me.txtTotalGrossGF2.Top = 0.04166667!
        Me.txtTotalGrossGF2.Width = 0.5597223!
        '
        'txtInvoicesGF2
        '
        Me.txtInvoicesGF2.Border.BottomColor = System.Drawing.Color.Black
        Me.txtInvoicesGF2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtInvoicesGF2.Border.LeftColor = System.Drawing.Color.Black
        Me.txtInvoicesGF2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtInvoicesGF2.Border.RightColor = System.Drawing.Color.Black
        Me.txtInvoicesGF2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtInvoicesGF2.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtInvoicesGF2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtInvoicesGF2.DataField = "InvoiceAmount"
        Me.txtInvoicesGF2.Height = 0.125!
        Me.txtInvoicesGF2.Left = 6.055971!
        Me.txtInvoicesGF2.Name = "txtInvoicesGF2"
        Me.txtInvoicesGF2.OutputFormat = resources.GetString("txtInvoicesGF2.OutputFormat")
        Me.txtInvoicesGF2.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtInvoicesGF2.SummaryGroup = "GroupHeader2"
        Me.txtInvoicesGF2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtInvoicesGF2.Text = Nothing
        Me.txtInvoicesGF2.Top = 0.04166667!
        Me.txtInvoicesGF2.Width = 0.5597223!
        '
        'txtTotalAmountGF2
        '
        Me.txtTotalAmountGF2.Border.BottomColor = System.Drawing.Color.Black
        Me.txtTotalAmountGF2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalAmountGF2.Border.LeftColor = System.Drawing.Color.Black
        Me.txtTotalAmountGF2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalAmountGF2.Border.RightColor = System.Drawing.Color.Black
        Me.txtTotalAmountGF2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalAmountGF2.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtTotalAmountGF2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalAmountGF2.DataField = "=ERUnBilled+MCUnBilled+VOUnBilled+LaborUnBilled+InvoiceAmount"
        Me.txtTotalAmountGF2.Height = 0.125!
        Me.txtTotalAmountGF2.Left = 6.615694!
        Me.txtTotalAmountGF2.Name = "txtTotalAmountGF2"
        Me.txtTotalAmountGF2.OutputFormat = resources.GetString("txtTotalAmountGF2.OutputFormat")
        Me.txtTotalAmountGF2.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtTotalAmountGF2.SummaryGroup = "GroupHeader2"
        Me.txtTotalAmountGF2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotalAmountGF2.Text = Nothing
        Me.txtTotalAmountGF2.Top = 0.04166667!
        Me.txtTotalAmountGF2.Width = 0.5597223!
        '
        'txtEstimateGF2
        '
        Me.txtEstimateGF2.Border.BottomColor = System.Drawing.Color.Black
        Me.txtEstimateGF2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimateGF2.Border.LeftColor = System.Drawing.Color.Black
        Me.txtEstimateGF2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimateGF2.Border.RightColor = System.Drawing.Color.Black
        Me.txtEstimateGF2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimateGF2.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtEstimateGF2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtEstimateGF2.DataField = "=EstLabor+EstExpenses+COApprovedLabor+COApprovedExpense"
        Me.txtEstimateGF2.Height = 0.125!
        Me.txtEstimateGF2.Left = 8.294861!
        Me.txtEstimateGF2.Name = "txtEstimateGF2"
        Me.txtEstimateGF2.OutputFormat = resources.GetString("txtEstimateGF2.OutputFormat")
        Me.txtEstimateGF2.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtEstimateGF2.SummaryGroup = "GroupHeader2"
        Me.txtEstimateGF2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtEstimateGF2.Text = Nothing
        Me.txtEstimateGF2.Top = 0.04166667!
        Me.txtEstimateGF2.Width = 0.5597223!
        '
        'txtDifferenceGF2
        '
        Me.txtDifferenceGF2.Border.BottomColor = System.Drawing.Color.Black
        Me.txtDifferenceGF2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDifferenceGF2.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDifferenceGF2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDifferenceGF2.Border.RightColor = System.Drawing.Color.Black
        Me.txtDifferenceGF2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDifferenceGF2.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtDifferenceGF2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDifferenceGF2.DataField = "=(EstLabor+EstExpenses+COApprovedLabor+COApprovedExpense) - (ERUnBilled+MCUnBill" & _
            "ed+VOUnBilled+LaborUnBilled+InvoiceAmount)"
        Me.txtDifferenceGF2.Height = 0.125!
        Me.txtDifferenceGF2.Left = 8.854583!
        Me.txtDifferenceGF2.Name = "txtDifferenceGF2"
        Me.txtDifferenceGF2.OutputFormat = resources.GetString("txtDifferenceGF2.OutputFormat")
        Me.txtDifferenceGF2.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtDifferenceGF2.SummaryGroup = "GroupHeader2"
        Me.txtDifferenceGF2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtDifferenceGF2.Text = Nothing
        Me.txtDifferenceGF2.Top = 0.04166667!
        Me.txtDifferenceGF2.Width = 0.61!
        '
        'txtWriteOffGF2
        '
        Me.txtWriteOffGF2.Border.BottomColor = System.Drawing.Color.Black
        Me.txtWriteOffGF2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtWriteOffGF2.Border.LeftColor = System.Drawing.Color.Black
        Me.txtWriteOffGF2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtWriteOffGF2.Border.RightColor = System.Drawing.Color.Black
        Me.txtWriteOffGF2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtWriteOffGF2.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtWriteOffGF2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtWriteOffGF2.Height = 0.125!
        Me.txtWriteOffGF2.Left = 9.46!
        Me.txtWriteOffGF2.Name = "txtWriteOffGF2"
        Me.txtWriteOffGF2.OutputFormat = resources.GetString("txtWriteOffGF2.OutputFormat")
        Me.txtWriteOffGF2.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtWriteOffGF2.SummaryGroup = "GroupHeader2"
        Me.txtWriteOffGF2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtWriteOffGF2.Text = Nothing
        Me.txtWriteOffGF2.Top = 0.04!
        Me.txtWriteOffGF2.Width = 0.46!
        '
        'txtEstimateEGF2
        '
        Me.txtEstimateEGF2.Border.BottomColor = System.Drawing.Color.Black
        Me.txtEstimateEGF2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimateEGF2.Border.LeftColor = System.Drawing.Color.Black
        Me.txtEstimateEGF2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimateEGF2.Border.RightColor = System.Drawing.Color.Black
        Me.txtEstimateEGF2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimateEGF2.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtEstimateEGF2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtEstimateEGF2.DataField = "=EstExpenses+COApprovedExpense"
        Me.txtEstimateEGF2.Height = 0.125!
        Me.txtEstimateEGF2.Left = 7.735138!
        Me.txtEstimateEGF2.Name = "txtEstimateEGF2"
        Me.txtEstimateEGF2.OutputFormat = resources.GetString("txtEstimateEGF2.OutputFormat")
        Me.txtEstimateEGF2.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtEstimateEGF2.SummaryGroup = "GroupHeader2"
        Me.txtEstimateEGF2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtEstimateEGF2.Text = Nothing
        Me.txtEstimateEGF2.Top = 0.04166667!
        Me.txtEstimateEGF2.Width = 0.5597223!
        '
        'txtEstimateLGF2
        '
        Me.txtEstimateLGF2.Border.BottomColor = System.Drawing.Color.Black
        Me.txtEstimateLGF2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimateLGF2.Border.LeftColor = System.Drawing.Color.Black
        Me.txtEstimateLGF2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimateLGF2.Border.RightColor = System.Drawing.Color.Black
        Me.txtEstimateLGF2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtEstimateLGF2.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.txtEstimateLGF2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtEstimateLGF2.DataField = "=EstLabor+COApprovedLabor"
        Me.txtEstimateLGF2.Height = 0.125!
        Me.txtEstimateLGF2.Left = 7.175416!
        Me.txtEstimateLGF2.Name = "txtEstimateLGF2"
        Me.txtEstimateLGF2.OutputFormat = resources.GetString("txtEstimateLGF2.OutputFormat")
        Me.txtEstimateLGF2.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtEstimateLGF2.SummaryGroup = "GroupHeader2"
        Me.txtEstimateLGF2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtEstimateLGF2.Text = Nothing
        Me.txtEstimateLGF2.Top = 0.04166667!
        Me.txtEstimateLGF2.Width = 0.5597223!
        '
        'rptProjectWip
        '
        Me.MasterReport = False
        oleDBDataSource1.ConnectionString = ""
        oleDBDataSource1.SQL = ""
        Me.DataSource = oleDBDataSource1
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 10.0!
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
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; " & _
                    "font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bol" & _
                    "d; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; " & _
                    "font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtProjectName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActualHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLaborGross, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDirUnbilledExpensesCost, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnbilledExpensesCost, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnbilledExpenses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalCost, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalGross, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtInvoices, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstimate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDifference, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtWriteOff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstimateE, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstimateL, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field53, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field54, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnbilledExpensesGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDirUnbilledExpensesCostGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnbilledExpensesCostGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalCostGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalGrossGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtInvoicesGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalAmountGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstimateGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDifferenceGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtWriteOffGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field55, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstimateEGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstimateLGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field42, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field43, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnbilledExpensesGF1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDirUnbilledExpensesCostGF1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnbilledExpensesCostGF1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalCostGF1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalGrossGF1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtInvoicesGF1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalAmountGF1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstimateGF1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDifferenceGF1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtWriteOffGF1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstimateEGF1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstimateLGF1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2TotalHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field32, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnbilledExpensesGF2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDirUnbilledExpensesCostGF2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnbilledExpensesCostGF2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalCostGF2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalGrossGF2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtInvoicesGF2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalAmountGF2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstimateGF2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDifferenceGF2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtWriteOffGF2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstimateEGF2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstimateLGF2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

End Class
End Namespace
