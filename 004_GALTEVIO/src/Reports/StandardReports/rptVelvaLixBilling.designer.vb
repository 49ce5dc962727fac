Namespace Reports.StandardReports
Partial Public Class rptVelvaLixBilling
  Inherits GALTEVIO.Reports.Framework.ActiveReportBase

  'NOTE: The following procedure is required by the ActiveReports Designer
  'It can be modified using the ActiveReports Designer.
  'Do not modify it using the code editor.
  Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
  Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
  Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
  Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
  Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
  Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing

  Private Field2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private Field7 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private Field9 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private Field10 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private Field12 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private Field15 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private Field56 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private Field60 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtDetail As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtActualHours As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtUnbilledExpensesCost As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtUnbilledExpenses As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtTotalCost As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtInvoiceNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private Field53 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private txtUnbilledExpensesCostGT As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private Field55 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private Field64 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
  Private WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox8 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  Private WithEvents TextBox10 As GrapeCity.ActiveReports.SectionReportModel.TextBox

  Private Sub InitializeComponent()
    Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptVelvaLixBilling))
    Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
    Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
    Me.txtDetail = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtActualHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtUnbilledExpensesCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtUnbilledExpenses = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtTotalCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtInvoiceNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.TextBox6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.TextBox7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.TextBox8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.TextBox9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.TextBox10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
    Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
    Me.Field53 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.txtUnbilledExpensesCostGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.Field55 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.Field64 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
    Me.Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.Field7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.Field9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.Field10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.Field12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.Field15 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.Field56 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.Field60 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
    Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
    CType(Me.txtDetail, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtActualHours, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtUnbilledExpensesCost, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtUnbilledExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtTotalCost, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtInvoiceNumber, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field53, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtUnbilledExpensesCostGT, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field55, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field64, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field7, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field9, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field10, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field12, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field15, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field56, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field60, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
    '
    'Detail
    '
    Me.Detail.CanShrink = True
    Me.Detail.ColumnSpacing = 0!
    Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtDetail, Me.txtActualHours, Me.txtUnbilledExpensesCost, Me.txtUnbilledExpenses, Me.txtTotalCost, Me.txtInvoiceNumber, Me.TextBox5, Me.TextBox6, Me.TextBox7, Me.TextBox8, Me.TextBox9, Me.TextBox10})
    Me.Detail.Height = 0.1354167!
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
    Me.txtDetail.Left = 0.5!
    Me.txtDetail.Name = "txtDetail"
    Me.txtDetail.OutputFormat = resources.GetString("txtDetail.OutputFormat")
    Me.txtDetail.Style = "color: Black; ddo-char-set: 1; text-align: right; font-size: 7pt; "
    Me.txtDetail.Tag = "detail"
    Me.txtDetail.Text = Nothing
    Me.txtDetail.Top = 0.0!
    Me.txtDetail.Width = 0.75!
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
    Me.txtActualHours.DataField = "InvoiceTotalAmount"
    Me.txtActualHours.Height = 0.125!
    Me.txtActualHours.Left = 1.25!
    Me.txtActualHours.Name = "txtActualHours"
    Me.txtActualHours.OutputFormat = resources.GetString("txtActualHours.OutputFormat")
    Me.txtActualHours.Style = "color: Black; ddo-char-set: 1; text-align: right; font-size: 7pt; "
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
    Me.txtUnbilledExpensesCost.DataField = "ClassName"
    Me.txtUnbilledExpensesCost.Height = 0.125!
    Me.txtUnbilledExpensesCost.Left = 8.25!
    Me.txtUnbilledExpensesCost.Name = "txtUnbilledExpensesCost"
    Me.txtUnbilledExpensesCost.Style = "color: Black; ddo-char-set: 1; text-align: right; font-size: 7pt; "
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
    Me.txtUnbilledExpenses.DataField = "AccountManagerName"
    Me.txtUnbilledExpenses.Height = 0.125!
    Me.txtUnbilledExpenses.Left = 9.125!
    Me.txtUnbilledExpenses.Name = "txtUnbilledExpenses"
    Me.txtUnbilledExpenses.Style = "color: Black; ddo-char-set: 1; text-align: right; font-size: 7pt; "
    Me.txtUnbilledExpenses.Tag = "detail"
    Me.txtUnbilledExpenses.Text = Nothing
    Me.txtUnbilledExpenses.Top = 0.0!
    Me.txtUnbilledExpenses.Width = 1.1875!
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
    Me.txtTotalCost.DataField = "ProjectNumber"
    Me.txtTotalCost.Height = 0.125!
    Me.txtTotalCost.Left = 7.375!
    Me.txtTotalCost.Name = "txtTotalCost"
    Me.txtTotalCost.Style = "color: Black; ddo-char-set: 1; text-align: right; font-size: 7pt; "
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
    Me.txtInvoiceNumber.DataField = "InvoiceNumber"
    Me.txtInvoiceNumber.Height = 0.125!
    Me.txtInvoiceNumber.Left = 0.0!
    Me.txtInvoiceNumber.Name = "txtInvoiceNumber"
    Me.txtInvoiceNumber.Style = "color: Black; ddo-char-set: 1; text-align: right; font-size: 7pt; "
    Me.txtInvoiceNumber.Tag = "detail"
    Me.txtInvoiceNumber.Text = Nothing
    Me.txtInvoiceNumber.Top = 0.0!
    Me.txtInvoiceNumber.Width = 0.5!
    '
    'TextBox5
    '
    Me.TextBox5.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
    Me.TextBox5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox5.Border.LeftColor = System.Drawing.Color.Black
    Me.TextBox5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.TextBox5.Border.RightColor = System.Drawing.Color.Black
    Me.TextBox5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.TextBox5.Border.TopColor = System.Drawing.Color.Black
    Me.TextBox5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.TextBox5.DataField = "WorkTypeName"
    Me.TextBox5.Height = 0.125!
    Me.TextBox5.Left = 2.125!
    Me.TextBox5.Name = "TextBox5"
    Me.TextBox5.Style = "color: Black; ddo-char-set: 1; text-align: right; font-size: 7pt; "
    Me.TextBox5.Tag = "detail"
    Me.TextBox5.Text = Nothing
    Me.TextBox5.Top = 0.0!
    Me.TextBox5.Width = 0.875!
    '
    'TextBox6
    '
    Me.TextBox6.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
    Me.TextBox6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox6.Border.LeftColor = System.Drawing.Color.Black
    Me.TextBox6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.TextBox6.Border.RightColor = System.Drawing.Color.Black
    Me.TextBox6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.TextBox6.Border.TopColor = System.Drawing.Color.Black
    Me.TextBox6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.TextBox6.DataField = "EstimateDate"
    Me.TextBox6.Height = 0.125!
    Me.TextBox6.Left = 3.5625!
    Me.TextBox6.Name = "TextBox6"
    Me.TextBox6.OutputFormat = resources.GetString("TextBox6.OutputFormat")
    Me.TextBox6.Style = "color: Black; ddo-char-set: 1; text-align: right; font-size: 7pt; "
    Me.TextBox6.Tag = "detail"
    Me.TextBox6.Text = Nothing
    Me.TextBox6.Top = 0.0!
    Me.TextBox6.Width = 0.75!
    '
    'TextBox7
    '
    Me.TextBox7.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
    Me.TextBox7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox7.Border.LeftColor = System.Drawing.Color.Black
    Me.TextBox7.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.TextBox7.Border.RightColor = System.Drawing.Color.Black
    Me.TextBox7.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.TextBox7.Border.TopColor = System.Drawing.Color.Black
    Me.TextBox7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.TextBox7.DataField = "EstimateNumber"
    Me.TextBox7.Height = 0.125!
    Me.TextBox7.Left = 3.0!
    Me.TextBox7.Name = "TextBox7"
    Me.TextBox7.Style = "color: Black; ddo-char-set: 1; text-align: right; font-size: 7pt; "
    Me.TextBox7.Tag = "detail"
    Me.TextBox7.Text = Nothing
    Me.TextBox7.Top = 0.0!
    Me.TextBox7.Width = 0.55!
    '
    'TextBox8
    '
    Me.TextBox8.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.TextBox8.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox8.Border.LeftColor = System.Drawing.Color.Black
    Me.TextBox8.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.TextBox8.Border.RightColor = System.Drawing.Color.Black
    Me.TextBox8.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.TextBox8.Border.TopColor = System.Drawing.Color.Black
    Me.TextBox8.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.TextBox8.DataField = "ExpenseGross"
    Me.TextBox8.Height = 0.125!
    Me.TextBox8.Left = 4.3125!
    Me.TextBox8.Name = "TextBox8"
    Me.TextBox8.OutputFormat = resources.GetString("TextBox8.OutputFormat")
    Me.TextBox8.Style = "color: Black; ddo-char-set: 1; text-align: right; font-size: 7pt; "
    Me.TextBox8.Tag = "detail"
    Me.TextBox8.Text = Nothing
    Me.TextBox8.Top = 0.0!
    Me.TextBox8.Width = 0.875!
    '
    'TextBox9
    '
    Me.TextBox9.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.TextBox9.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox9.Border.LeftColor = System.Drawing.Color.Black
    Me.TextBox9.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.TextBox9.Border.RightColor = System.Drawing.Color.Black
    Me.TextBox9.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.TextBox9.Border.TopColor = System.Drawing.Color.Black
    Me.TextBox9.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.TextBox9.DataField = "ExpenseNet"
    Me.TextBox9.Height = 0.125!
    Me.TextBox9.Left = 5.1875!
    Me.TextBox9.Name = "TextBox9"
    Me.TextBox9.OutputFormat = resources.GetString("TextBox9.OutputFormat")
    Me.TextBox9.Style = "color: Black; ddo-char-set: 1; text-align: right; font-size: 7pt; "
    Me.TextBox9.Tag = "detail"
    Me.TextBox9.Text = Nothing
    Me.TextBox9.Top = 0.0!
    Me.TextBox9.Width = 0.875!
    '
    'TextBox10
    '
    Me.TextBox10.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
    Me.TextBox10.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.TextBox10.Border.LeftColor = System.Drawing.Color.Black
    Me.TextBox10.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.TextBox10.Border.RightColor = System.Drawing.Color.Black
    Me.TextBox10.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.TextBox10.Border.TopColor = System.Drawing.Color.Black
    Me.TextBox10.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.TextBox10.DataField = "ClientFullName"
    Me.TextBox10.Height = 0.125!
    Me.TextBox10.Left = 6.0625!
    Me.TextBox10.Name = "TextBox10"
    Me.TextBox10.Style = "color: Black; ddo-char-set: 1; text-align: right; font-size: 7pt; "
    Me.TextBox10.Tag = "detail"
    Me.TextBox10.Text = Nothing
    Me.TextBox10.Top = 0.0!
    Me.TextBox10.Width = 1.3125!
    '
    'ReportHeader
    '
    Me.ReportHeader.Height = 0.0!
    Me.ReportHeader.Name = "ReportHeader"
    '
    'ReportFooter
    '
    Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field53, Me.txtUnbilledExpensesCostGT, Me.Field55, Me.Field64})
    Me.ReportFooter.Height = 0.28125!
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
    Me.Field53.DataField = "InvoiceTotalAmount"
    Me.Field53.Height = 0.125!
    Me.Field53.Left = 1.25!
    Me.Field53.Name = "Field53"
    Me.Field53.OutputFormat = resources.GetString("Field53.OutputFormat")
    Me.Field53.Style = "color: Black; ddo-char-set: 1; text-align: right; font-size: 7pt; "
    Me.Field53.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
    Me.Field53.Text = Nothing
    Me.Field53.Top = 0.0625!
    Me.Field53.Width = 0.875!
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
    Me.txtUnbilledExpensesCostGT.DataField = "ExpenseNet"
    Me.txtUnbilledExpensesCostGT.Height = 0.125!
    Me.txtUnbilledExpensesCostGT.Left = 5.25!
    Me.txtUnbilledExpensesCostGT.Name = "txtUnbilledExpensesCostGT"
    Me.txtUnbilledExpensesCostGT.OutputFormat = resources.GetString("txtUnbilledExpensesCostGT.OutputFormat")
    Me.txtUnbilledExpensesCostGT.Style = "color: Black; ddo-char-set: 1; text-align: right; font-size: 7pt; "
    Me.txtUnbilledExpensesCostGT.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
    Me.txtUnbilledExpensesCostGT.Text = Nothing
    Me.txtUnbilledExpensesCostGT.Top = 0.063!
    Me.txtUnbilledExpensesCostGT.Width = 0.875!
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
    Me.Field55.Left = 0.0!
    Me.Field55.Name = "Field55"
    Me.Field55.Style = "color: Black; ddo-char-set: 1; text-align: right; font-size: 7pt; "
    Me.Field55.Text = "Grand Totals"
    Me.Field55.Top = 0.0625!
    Me.Field55.Width = 1.1875!
    '
    'Field64
    '
    Me.Field64.Border.BottomColor = System.Drawing.Color.Black
    Me.Field64.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
    Me.Field64.Border.LeftColor = System.Drawing.Color.Black
    Me.Field64.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Field64.Border.RightColor = System.Drawing.Color.Black
    Me.Field64.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
    Me.Field64.Border.TopColor = System.Drawing.Color.Black
    Me.Field64.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Field64.DataField = "ExpenseGross"
    Me.Field64.Height = 0.125!
    Me.Field64.Left = 4.375!
    Me.Field64.Name = "Field64"
    Me.Field64.OutputFormat = resources.GetString("Field64.OutputFormat")
    Me.Field64.Style = "color: Black; ddo-char-set: 1; text-align: right; font-size: 7pt; "
    Me.Field64.SummaryGroup = "GroupHeader2"
    Me.Field64.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
    Me.Field64.Text = Nothing
    Me.Field64.Top = 0.063!
    Me.Field64.Width = 0.875!
    '
    'PageHeader
    '
    Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field2, Me.Field7, Me.Field9, Me.Field10, Me.Field12, Me.Field15, Me.Field56, Me.Field60, Me.TextBox1, Me.TextBox2, Me.TextBox3, Me.TextBox4})
    Me.PageHeader.Height = 0.1666667!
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
    Me.Field2.Left = 0.5!
    Me.Field2.Name = "Field2"
    Me.Field2.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
    Me.Field2.Tag = "heading"
    Me.Field2.Text = "Invoice Date"
    Me.Field2.Top = 0.0!
    Me.Field2.Width = 0.75!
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
    Me.Field7.Left = 2.125!
    Me.Field7.Name = "Field7"
    Me.Field7.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
    Me.Field7.Tag = "heading"
    Me.Field7.Text = "Billing Item"
    Me.Field7.Top = 0.0!
    Me.Field7.Width = 0.875!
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
    Me.Field9.Left = 1.25!
    Me.Field9.Name = "Field9"
    Me.Field9.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
    Me.Field9.Tag = "heading"
    Me.Field9.Text = "Invoice Amount"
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
    Me.Field10.Left = 8.25!
    Me.Field10.Name = "Field10"
    Me.Field10.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
    Me.Field10.Tag = "heading"
    Me.Field10.Text = "Class"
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
    Me.Field12.Left = 7.375!
    Me.Field12.Name = "Field12"
    Me.Field12.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
    Me.Field12.Tag = "heading"
    Me.Field12.Text = "Project"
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
    Me.Field15.Left = 9.125!
    Me.Field15.Name = "Field15"
    Me.Field15.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
    Me.Field15.Tag = "heading"
    Me.Field15.Text = "Account Executive"
    Me.Field15.Top = 0.0!
    Me.Field15.Width = 1.2!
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
    Me.Field56.Left = 0.0!
    Me.Field56.Name = "Field56"
    Me.Field56.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
    Me.Field56.Tag = "heading"
    Me.Field56.Text = "Invoice #"
    Me.Field56.Top = 0.0!
    Me.Field56.Width = 0.5!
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
    Me.Field60.Left = 6.0625!
    Me.Field60.Name = "Field60"
    Me.Field60.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
    Me.Field60.Tag = "heading"
    Me.Field60.Text = "Client"
    Me.Field60.Top = 0.0!
    Me.Field60.Width = 1.3!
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
    Me.TextBox1.Left = 3.0!
    Me.TextBox1.Name = "TextBox1"
    Me.TextBox1.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
    Me.TextBox1.Tag = "heading"
    Me.TextBox1.Text = "Estimate #"
    Me.TextBox1.Top = 0.0!
    Me.TextBox1.Width = 0.55!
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
    Me.TextBox2.Left = 3.5625!
    Me.TextBox2.Name = "TextBox2"
    Me.TextBox2.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
    Me.TextBox2.Tag = "heading"
    Me.TextBox2.Text = "Estimate Date"
    Me.TextBox2.Top = 0.0!
    Me.TextBox2.Width = 0.75!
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
    Me.TextBox3.Left = 4.3125!
    Me.TextBox3.Name = "TextBox3"
    Me.TextBox3.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
    Me.TextBox3.Tag = "heading"
    Me.TextBox3.Text = "Estimate Amount"
    Me.TextBox3.Top = 0.0!
    Me.TextBox3.Width = 0.875!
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
    Me.TextBox4.Left = 5.1875!
    Me.TextBox4.Name = "TextBox4"
    Me.TextBox4.Style = "color: Black; ddo-char-set: 1; text-align: center; font-weight: bold; font-size: " &
    "7pt; vertical-align: middle; "
    Me.TextBox4.Tag = "heading"
    Me.TextBox4.Text = "Estimate Cost"
    Me.TextBox4.Top = 0.0!
    Me.TextBox4.Width = 0.875!
    '
    'PageFooter
    '
    Me.PageFooter.Height = 0.01041667!
    Me.PageFooter.Name = "PageFooter"
    '
    'rptVelvaLixBilling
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
    Me.PrintWidth = 10.35417!
    Me.Sections.Add(Me.ReportHeader)
    Me.Sections.Add(Me.PageHeader)
    Me.Sections.Add(Me.Detail)
    Me.Sections.Add(Me.PageFooter)
    Me.Sections.Add(Me.ReportFooter)
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bol" &
            "d; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: " &
            "bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bol" &
            "d; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
    CType(Me.txtDetail, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtActualHours, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtUnbilledExpensesCost, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtUnbilledExpenses, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtTotalCost, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtInvoiceNumber, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field53, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtUnbilledExpensesCostGT, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field55, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field64, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field7, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field9, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field10, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field12, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field15, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field56, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field60, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

  End Sub

End Class
End Namespace
