Namespace Reports.StandardReports
Partial Public Class rptARInvoiceLineItemSummary
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource
    Private Field2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field15 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field56 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field60 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field61 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public txtHeader1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public txtHeader2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtDetail As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtActualHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtUnbilledExpensesCost As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtUnbilledExpenses As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtTotalCost As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtInvoiceNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtProjectNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtLineSubject As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtGF2TotalHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtUnbilledExpensesGF2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtUnbilledExpensesCostGF2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtTotalCostGF2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field42 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtUnbilledExpensesGF1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtUnbilledExpensesCostGF1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtTotalCostGF1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field53 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtUnbilledExpensesGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtUnbilledExpensesCostGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtTotalCostGT As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field55 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Public WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Public WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    Public WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Public WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Public WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptARInvoiceLineItemSummary))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
        Me.txtDetail = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtActualHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtUnbilledExpensesCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtUnbilledExpenses = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTotalCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtInvoiceNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtProjectNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtLineSubject = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter
        Me.Field53 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtUnbilledExpensesGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtUnbilledExpensesCostGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTotalCostGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field55 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
        Me.Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field15 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field56 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field60 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field61 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Me.txtHeader1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        Me.Field42 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtUnbilledExpensesGF1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtUnbilledExpensesCostGF1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTotalCostGF1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Me.txtHeader2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        Me.txtGF2TotalHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtUnbilledExpensesGF2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtUnbilledExpensesCostGF2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTotalCostGF2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        CType(Me.txtDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActualHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnbilledExpensesCost, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnbilledExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalCost, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInvoiceNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProjectNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLineSubject, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field53, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnbilledExpensesGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnbilledExpensesCostGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalCostGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field55, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field56, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field60, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field61, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field42, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnbilledExpensesGF1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnbilledExpensesCostGF1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalCostGF1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2TotalHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnbilledExpensesGF2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnbilledExpensesCostGF2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalCostGF2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtDetail, Me.txtActualHours, Me.txtUnbilledExpensesCost, Me.txtUnbilledExpenses, Me.txtTotalCost, Me.txtInvoiceNumber, Me.txtProjectNumber, Me.txtLineSubject})
        Me.Detail.Height = 0.125!
        Me.Detail.Name = "Detail"
        '
        'txtDetail
        '
        Me.txtDetail.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtDetail.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDetail.Border.LeftColor = System.Drawing.Color.Black
        Me.txtDetail.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDetail.Border.RightColor = System.Drawing.Color.Black
        Me.txtDetail.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDetail.Border.TopColor = System.Drawing.Color.Black
        Me.txtDetail.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtDetail.DataField = "InvoiceDate"
        Me.txtDetail.Height = 0.125!
        Me.txtDetail.Left = 0.0!
        Me.txtDetail.Name = "txtDetail"
        Me.txtDetail.OutputFormat = resources.GetString("txtDetail.OutputFormat")
        Me.txtDetail.Style = "ddo-char-set: 1; text-align: center; font-size: 7pt; "
        Me.txtDetail.Tag = "detail"
        Me.txtDetail.Text = Nothing
        Me.txtDetail.Top = 0.0!
        Me.txtDetail.Width = 0.65625!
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
        Me.txtActualHours.DataField = "TotalAmount"
        Me.txtActualHours.Height = 0.125!
        Me.txtActualHours.Left = 4.03125!
        Me.txtActualHours.Name = "txtActualHours"
        Me.txtActualHours.OutputFormat = resources.GetString("txtActualHours.OutputFormat")
        Me.txtActualHours.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtActualHours.Tag = "detail"
        Me.txtActualHours.Text = Nothing
        Me.txtActualHours.Top = 0.0!
        Me.txtActualHours.Width = 0.875!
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
        Me.txtUnbilledExpensesCost.DataField = "BilledLabor"
        Me.txtUnbilledExpensesCost.Height = 0.125!
        Me.txtUnbilledExpensesCost.Left = 4.90625!
        Me.txtUnbilledExpensesCost.Name = "txtUnbilledExpensesCost"
        Me.txtUnbilledExpensesCost.OutputFormat = resources.GetString("txtUnbilledExpensesCost.OutputFormat")
        Me.txtUnbilledExpensesCost.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtUnbilledExpensesCost.Tag = "detail"
        Me.txtUnbilledExpensesCost.Text = Nothing
        Me.txtUnbilledExpensesCost.Top = 0.0!
        Me.txtUnbilledExpensesCost.Width = 0.875!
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
        Me.txtUnbilledExpenses.DataField = "Net"
        Me.txtUnbilledExpenses.Height = 0.125!
        Me.txtUnbilledExpenses.Left = 5.78125!
        Me.txtUnbilledExpenses.Name = "txtUnbilledExpenses"
        Me.txtUnbilledExpenses.OutputFormat = resources.GetString("txtUnbilledExpenses.OutputFormat")
        Me.txtUnbilledExpenses.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtUnbilledExpenses.Tag = "detail"
        Me.txtUnbilledExpenses.Text = Nothing
        Me.txtUnbilledExpenses.Top = 0.0!
        Me.txtUnbilledExpenses.Width = 0.875!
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
        Me.txtTotalCost.DataField = "MU"
        Me.txtTotalCost.Height = 0.125!
        Me.txtTotalCost.Left = 6.65625!
        Me.txtTotalCost.Name = "txtTotalCost"
        Me.txtTotalCost.OutputFormat = resources.GetString("txtTotalCost.OutputFormat")
        Me.txtTotalCost.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtTotalCost.Tag = "detail"
        Me.txtTotalCost.Text = Nothing
        Me.txtTotalCost.Top = 0.0!
        Me.txtTotalCost.Width = 0.875!
        '
        'txtInvoiceNumber
        '
        Me.txtInvoiceNumber.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtInvoiceNumber.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtInvoiceNumber.Border.LeftColor = System.Drawing.Color.Black
        Me.txtInvoiceNumber.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtInvoiceNumber.Border.RightColor = System.Drawing.Color.Black
        Me.txtInvoiceNumber.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtInvoiceNumber.Border.TopColor = System.Drawing.Color.Black
        Me.txtInvoiceNumber.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtInvoiceNumber.Height = 0.125!
        Me.txtInvoiceNumber.Left = 0.65625!
        Me.txtInvoiceNumber.Name = "txtInvoiceNumber"
        Me.txtInvoiceNumber.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtInvoiceNumber.Tag = "detail"
        Me.txtInvoiceNumber.Text = Nothing
        Me.txtInvoiceNumber.Top = 0.0!
        Me.txtInvoiceNumber.Width = 0.84375!
        '
        'txtProjectNumber
        '
        Me.txtProjectNumber.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtProjectNumber.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtProjectNumber.Border.LeftColor = System.Drawing.Color.Black
        Me.txtProjectNumber.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtProjectNumber.Border.RightColor = System.Drawing.Color.Black
        Me.txtProjectNumber.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtProjectNumber.Border.TopColor = System.Drawing.Color.Black
        Me.txtProjectNumber.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtProjectNumber.Height = 0.125!
        Me.txtProjectNumber.Left = 1.5!
        Me.txtProjectNumber.Name = "txtProjectNumber"
        Me.txtProjectNumber.Style = "ddo-char-set: 1; text-align: center; font-size: 7pt; "
        Me.txtProjectNumber.Tag = "detail"
        Me.txtProjectNumber.Text = Nothing
        Me.txtProjectNumber.Top = 0.0!
        Me.txtProjectNumber.Width = 0.84375!
        '
        'txtLineSubject
        '
        Me.txtLineSubject.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtLineSubject.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtLineSubject.Border.LeftColor = System.Drawing.Color.Black
        Me.txtLineSubject.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtLineSubject.Border.RightColor = System.Drawing.Color.Black
        Me.txtLineSubject.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtLineSubject.Border.TopColor = System.Drawing.Color.Black
        Me.txtLineSubject.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtLineSubject.DataField = "LineSubject"
        Me.txtLineSubject.Height = 0.125!
        Me.txtLineSubject.Left = 2.34375!
        Me.txtLineSubject.Name = "txtLineSubject"
        Me.txtLineSubject.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
        Me.txtLineSubject.Tag = "detail"
        Me.txtLineSubject.Text = Nothing
        Me.txtLineSubject.Top = 0.0!
        Me.txtLineSubject.Width = 1.6875!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field53, Me.txtUnbilledExpensesGT, Me.txtUnbilledExpensesCostGT, Me.txtTotalCostGT, Me.Field55})
        Me.ReportFooter.Height = 0.2076389!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'Field53
        '
        Me.Field53.Border.BottomColor = System.Drawing.Color.Black
        Me.Field53.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.Field53.Border.LeftColor = System.Drawing.Color.Black
        Me.Field53.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field53.Border.RightColor = System.Drawing.Color.Black
        Me.Field53.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field53.Border.TopColor = System.Drawing.Color.Black
        Me.Field53.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field53.DataField = "TotalAmount"
        Me.Field53.Height = 0.125!
        Me.Field53.Left = 4.03125!
        Me.Field53.Name = "Field53"
        Me.Field53.OutputFormat = resources.GetString("Field53.OutputFormat")
        Me.Field53.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.Field53.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.Field53.Tag = ""
        Me.Field53.Text = Nothing
        Me.Field53.Top = 0.03125!
        Me.Field53.Width = 0.875!
        '
        'txtUnbilledExpensesGT
        '
        Me.txtUnbilledExpensesGT.Border.BottomColor = System.Drawing.Color.Black
        Me.txtUnbilledExpensesGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtUnbilledExpensesGT.Border.LeftColor = System.Drawing.Color.Black
        Me.txtUnbilledExpensesGT.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtUnbilledExpensesGT.Border.RightColor = System.Drawing.Color.Black
        Me.txtUnbilledExpensesGT.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtUnbilledExpensesGT.Border.TopColor = System.Drawing.Color.Black
        Me.txtUnbilledExpensesGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUnbilledExpensesGT.DataField = "Net"
        Me.txtUnbilledExpensesGT.Height = 0.125!
        Me.txtUnbilledExpensesGT.Left = 5.78125!
        Me.txtUnbilledExpensesGT.Name = "txtUnbilledExpensesGT"
        Me.txtUnbilledExpensesGT.OutputFormat = resources.GetString("txtUnbilledExpensesGT.OutputFormat")
        Me.txtUnbilledExpensesGT.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtUnbilledExpensesGT.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtUnbilledExpensesGT.Tag = ""
        Me.txtUnbilledExpensesGT.Text = Nothing
        Me.txtUnbilledExpensesGT.Top = 0.03125!
        Me.txtUnbilledExpensesGT.Width = 0.875!
        '
        'txtUnbilledExpensesCostGT
        '
        Me.txtUnbilledExpensesCostGT.Border.BottomColor = System.Drawing.Color.Black
        Me.txtUnbilledExpensesCostGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtUnbilledExpensesCostGT.Border.LeftColor = System.Drawing.Color.Black
        Me.txtUnbilledExpensesCostGT.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtUnbilledExpensesCostGT.Border.RightColor = System.Drawing.Color.Black
        Me.txtUnbilledExpensesCostGT.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtUnbilledExpensesCostGT.Border.TopColor = System.Drawing.Color.Black
        Me.txtUnbilledExpensesCostGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUnbilledExpensesCostGT.DataField = "BilledLabor"
        Me.txtUnbilledExpensesCostGT.Height = 0.125!
        Me.txtUnbilledExpensesCostGT.Left = 4.90625!
        Me.txtUnbilledExpensesCostGT.Name = "txtUnbilledExpensesCostGT"
        Me.txtUnbilledExpensesCostGT.OutputFormat = resources.GetString("txtUnbilledExpensesCostGT.OutputFormat")
        Me.txtUnbilledExpensesCostGT.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtUnbilledExpensesCostGT.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtUnbilledExpensesCostGT.Tag = ""
        Me.txtUnbilledExpensesCostGT.Text = Nothing
        Me.txtUnbilledExpensesCostGT.Top = 0.03125!
        Me.txtUnbilledExpensesCostGT.Width = 0.875!
        '
        'txtTotalCostGT
        '
        Me.txtTotalCostGT.Border.BottomColor = System.Drawing.Color.Black
        Me.txtTotalCostGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtTotalCostGT.Border.LeftColor = System.Drawing.Color.Black
        Me.txtTotalCostGT.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalCostGT.Border.RightColor = System.Drawing.Color.Black
        Me.txtTotalCostGT.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtTotalCostGT.Border.TopColor = System.Drawing.Color.Black
        Me.txtTotalCostGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalCostGT.DataField = "MU"
        Me.txtTotalCostGT.Height = 0.125!
        Me.txtTotalCostGT.Left = 6.65625!
        Me.txtTotalCostGT.Name = "txtTotalCostGT"
        Me.txtTotalCostGT.OutputFormat = resources.GetString("txtTotalCostGT.OutputFormat")
        Me.txtTotalCostGT.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtTotalCostGT.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtTotalCostGT.Tag = ""
        Me.txtTotalCostGT.Text = Nothing
        Me.txtTotalCostGT.Top = 0.03125!
        Me.txtTotalCostGT.Width = 0.875!
        '
        'Field55
        '
        Me.Field55.Border.BottomColor = System.Drawing.Color.Black
        Me.Field55.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.Field55.Border.LeftColor = System.Drawing.Color.Black
        Me.Field55.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field55.Border.RightColor = System.Drawing.Color.Black
        Me.Field55.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Field55.Border.TopColor = System.Drawing.Color.Black
        Me.Field55.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field55.Height = 0.125!
        Me.Field55.Left = 0.03125!
        Me.Field55.Name = "Field55"
        Me.Field55.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.Field55.Tag = ""
        Me.Field55.Text = "Grand Totals"
        Me.Field55.Top = 0.03125!
        Me.Field55.Width = 3.96875!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field2, Me.Field9, Me.Field10, Me.Field12, Me.Field15, Me.Field56, Me.Field60, Me.Field61})
        Me.PageHeader.Height = 0.1770833!
        Me.PageHeader.Name = "PageHeader"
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
        Me.Field2.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " & _
    "7pt; vertical-align: middle; "
        Me.Field2.Tag = "heading"
        Me.Field2.Text = "Date"
        Me.Field2.Top = 0.0!
        Me.Field2.Width = 0.65625!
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
        Me.Field9.Left = 4.0!
        Me.Field9.Name = "Field9"
        Me.Field9.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " & _
    "7pt; vertical-align: middle; "
        Me.Field9.Tag = "heading"
        Me.Field9.Text = "Line Total"
        Me.Field9.Top = 0.0!
        Me.Field9.Width = 0.875!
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
        Me.Field10.Left = 5.75!
        Me.Field10.Name = "Field10"
        Me.Field10.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " & _
    "7pt; vertical-align: middle; "
        Me.Field10.Tag = "heading"
        Me.Field10.Text = "Expense @ Net"
        Me.Field10.Top = 0.0!
        Me.Field10.Width = 0.875!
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
        Me.Field12.Left = 4.875!
        Me.Field12.Name = "Field12"
        Me.Field12.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " & _
    "7pt; vertical-align: middle; "
        Me.Field12.Tag = "heading"
        Me.Field12.Text = "Labor @ Gross"
        Me.Field12.Top = 0.0!
        Me.Field12.Width = 0.875!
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
        Me.Field15.Left = 6.625!
        Me.Field15.Name = "Field15"
        Me.Field15.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " & _
    "7pt; vertical-align: middle; "
        Me.Field15.Tag = "heading"
        Me.Field15.Text = "Expense MU"
        Me.Field15.Top = 0.0!
        Me.Field15.Width = 0.875!
        '
        'Field56
        '
        Me.Field56.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field56.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field56.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field56.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field56.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field56.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field56.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field56.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field56.Height = 0.15625!
        Me.Field56.Left = 0.65625!
        Me.Field56.Name = "Field56"
        Me.Field56.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " & _
    "7pt; vertical-align: middle; "
        Me.Field56.Tag = "heading"
        Me.Field56.Text = "Invoice #"
        Me.Field56.Top = 0.0!
        Me.Field56.Width = 0.84375!
        '
        'Field60
        '
        Me.Field60.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field60.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field60.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field60.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field60.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field60.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field60.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field60.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field60.Height = 0.15625!
        Me.Field60.Left = 1.5!
        Me.Field60.Name = "Field60"
        Me.Field60.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " & _
    "7pt; vertical-align: middle; "
        Me.Field60.Tag = "heading"
        Me.Field60.Text = "Project #"
        Me.Field60.Top = 0.0!
        Me.Field60.Width = 0.84375!
        '
        'Field61
        '
        Me.Field61.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field61.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field61.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field61.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field61.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field61.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field61.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field61.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field61.Height = 0.15625!
        Me.Field61.Left = 2.322917!
        Me.Field61.Name = "Field61"
        Me.Field61.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " & _
    "7pt; vertical-align: middle; "
        Me.Field61.Tag = "heading"
        Me.Field61.Text = "Subject"
        Me.Field61.Top = 0.0!
        Me.Field61.Width = 1.6875!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.CanShrink = True
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader1})
        Me.GroupHeader1.Height = 0.15625!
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
        Me.txtHeader1.Width = 7.09375!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field42, Me.txtUnbilledExpensesGF1, Me.txtUnbilledExpensesCostGF1, Me.txtTotalCostGF1})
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
        Me.Field42.DataField = "TotalAmount"
        Me.Field42.Height = 0.125!
        Me.Field42.Left = 4.03125!
        Me.Field42.Name = "Field42"
        Me.Field42.OutputFormat = resources.GetString("Field42.OutputFormat")
        Me.Field42.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.Field42.SummaryGroup = "GroupHeader1"
        Me.Field42.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Field42.Text = Nothing
        Me.Field42.Top = 0.03125!
        Me.Field42.Width = 0.875!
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
        Me.txtUnbilledExpensesGF1.DataField = "Net"
        Me.txtUnbilledExpensesGF1.Height = 0.125!
        Me.txtUnbilledExpensesGF1.Left = 5.78125!
        Me.txtUnbilledExpensesGF1.Name = "txtUnbilledExpensesGF1"
        Me.txtUnbilledExpensesGF1.OutputFormat = resources.GetString("txtUnbilledExpensesGF1.OutputFormat")
        Me.txtUnbilledExpensesGF1.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtUnbilledExpensesGF1.SummaryGroup = "GroupHeader1"
        Me.txtUnbilledExpensesGF1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtUnbilledExpensesGF1.Text = Nothing
        Me.txtUnbilledExpensesGF1.Top = 0.03125!
        Me.txtUnbilledExpensesGF1.Width = 0.875!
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
        Me.txtUnbilledExpensesCostGF1.DataField = "BilledLabor"
        Me.txtUnbilledExpensesCostGF1.Height = 0.125!
        Me.txtUnbilledExpensesCostGF1.Left = 4.90625!
        Me.txtUnbilledExpensesCostGF1.Name = "txtUnbilledExpensesCostGF1"
        Me.txtUnbilledExpensesCostGF1.OutputFormat = resources.GetString("txtUnbilledExpensesCostGF1.OutputFormat")
        Me.txtUnbilledExpensesCostGF1.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtUnbilledExpensesCostGF1.SummaryGroup = "GroupHeader1"
        Me.txtUnbilledExpensesCostGF1.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtUnbilledExpensesCostGF1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtUnbilledExpensesCostGF1.Text = Nothing
        Me.txtUnbilledExpensesCostGF1.Top = 0.03125!
        Me.txtUnbilledExpensesCostGF1.Width = 0.875!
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
        Me.txtTotalCostGF1.DataField = "MU"
        Me.txtTotalCostGF1.Height = 0.125!
        Me.txtTotalCostGF1.Left = 6.65625!
        Me.txtTotalCostGF1.Name = "txtTotalCostGF1"
        Me.txtTotalCostGF1.OutputFormat = resources.GetString("txtTotalCostGF1.OutputFormat")
        Me.txtTotalCostGF1.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtTotalCostGF1.SummaryGroup = "GroupHeader1"
        Me.txtTotalCostGF1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotalCostGF1.Text = Nothing
        Me.txtTotalCostGF1.Top = 0.03125!
        Me.txtTotalCostGF1.Width = 0.875!
        '
        'GroupHeader2
        '
        Me.GroupHeader2.CanShrink = True
        Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader2})
        Me.GroupHeader2.Height = 0.15625!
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
        Me.txtHeader2.Height = 0.15625!
        Me.txtHeader2.Left = 0.0!
        Me.txtHeader2.Name = "txtHeader2"
        Me.txtHeader2.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 7pt; vertical-al" & _
    "ign: middle; "
        Me.txtHeader2.Text = Nothing
        Me.txtHeader2.Top = 0.0!
        Me.txtHeader2.Width = 7.0625!
        '
        'GroupFooter2
        '
        Me.GroupFooter2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGF2TotalHours, Me.txtUnbilledExpensesGF2, Me.txtUnbilledExpensesCostGF2, Me.txtTotalCostGF2})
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
        Me.txtGF2TotalHours.DataField = "TotalAmount"
        Me.txtGF2TotalHours.Height = 0.125!
        Me.txtGF2TotalHours.Left = 4.03125!
        Me.txtGF2TotalHours.Name = "txtGF2TotalHours"
        Me.txtGF2TotalHours.OutputFormat = resources.GetString("txtGF2TotalHours.OutputFormat")
        Me.txtGF2TotalHours.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtGF2TotalHours.SummaryGroup = "GroupHeader2"
        Me.txtGF2TotalHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF2TotalHours.Text = Nothing
        Me.txtGF2TotalHours.Top = 0.03125!
        Me.txtGF2TotalHours.Width = 0.875!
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
        Me.txtUnbilledExpensesGF2.DataField = "Net"
        Me.txtUnbilledExpensesGF2.Height = 0.125!
        Me.txtUnbilledExpensesGF2.Left = 5.78125!
        Me.txtUnbilledExpensesGF2.Name = "txtUnbilledExpensesGF2"
        Me.txtUnbilledExpensesGF2.OutputFormat = resources.GetString("txtUnbilledExpensesGF2.OutputFormat")
        Me.txtUnbilledExpensesGF2.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtUnbilledExpensesGF2.SummaryGroup = "GroupHeader2"
        Me.txtUnbilledExpensesGF2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtUnbilledExpensesGF2.Text = Nothing
        Me.txtUnbilledExpensesGF2.Top = 0.03125!
        Me.txtUnbilledExpensesGF2.Width = 0.875!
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
        Me.txtUnbilledExpensesCostGF2.DataField = "BilledLabor"
        Me.txtUnbilledExpensesCostGF2.Height = 0.125!
        Me.txtUnbilledExpensesCostGF2.Left = 4.90625!
        Me.txtUnbilledExpensesCostGF2.Name = "txtUnbilledExpensesCostGF2"
        Me.txtUnbilledExpensesCostGF2.OutputFormat = resources.GetString("txtUnbilledExpensesCostGF2.OutputFormat")
        Me.txtUnbilledExpensesCostGF2.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtUnbilledExpensesCostGF2.SummaryGroup = "GroupHeader2"
        Me.txtUnbilledExpensesCostGF2.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtUnbilledExpensesCostGF2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtUnbilledExpensesCostGF2.Text = Nothing
        Me.txtUnbilledExpensesCostGF2.Top = 0.03125!
        Me.txtUnbilledExpensesCostGF2.Width = 0.875!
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
        Me.txtTotalCostGF2.DataField = "MU"
        Me.txtTotalCostGF2.Height = 0.125!
        Me.txtTotalCostGF2.Left = 6.65625!
        Me.txtTotalCostGF2.Name = "txtTotalCostGF2"
        Me.txtTotalCostGF2.OutputFormat = resources.GetString("txtTotalCostGF2.OutputFormat")
        Me.txtTotalCostGF2.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtTotalCostGF2.SummaryGroup = "GroupHeader2"
        Me.txtTotalCostGF2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotalCostGF2.Text = Nothing
        Me.txtTotalCostGF2.Top = 0.03125!
        Me.txtTotalCostGF2.Width = 0.875!
        '
        'rptARInvoiceLineItemSummary
        '
        Me.MasterReport = False
        OleDBDataSource1.ConnectionString = ""
        OleDBDataSource1.SQL = ""
        Me.DataSource = OleDBDataSource1
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Portrait
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.53125!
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
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" & _
                    "size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold;" & _
                    " font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" & _
                    "size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtDetail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActualHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnbilledExpensesCost, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnbilledExpenses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalCost, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtInvoiceNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProjectNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLineSubject, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field53, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnbilledExpensesGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnbilledExpensesCostGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalCostGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field55, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field56, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field60, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field61, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field42, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnbilledExpensesGF1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnbilledExpensesCostGF1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalCostGF1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2TotalHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnbilledExpensesGF2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnbilledExpensesCostGF2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalCostGF2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
End Class
End Namespace
