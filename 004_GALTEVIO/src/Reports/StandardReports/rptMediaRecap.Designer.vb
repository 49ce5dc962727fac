Namespace Reports.StandardReports
Partial Public Class rptMediaRecap
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents GroupHeaderOrderMonth As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Public WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    Public WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents GroupFooterOrderMonth As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
	Public lblTopLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Public txtConditions As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Field38 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Field62 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Public txtCompanyName As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Public txtNameLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private TextBox19 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private TextBox22 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private TextBox23 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Public txtGroupHeader1Name As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtOrderMonthName As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Public txtDetailName As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Field19 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Field20 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Field26 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Field33 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Field52 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private TotalCost2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private TotalCost1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private TotalCost3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private InvoiceTotalAmount8 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private TotalCost4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Label18 As GrapeCity.ActiveReports.SectionReportModel.Label
	Private Label19 As GrapeCity.ActiveReports.SectionReportModel.Label
	Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private TextBox17 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public WithEvents txtGroupHeader2Name As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents SubtotalForMonthLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents SubtotalForGroup1Label As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents SubtotalForGroup2Label As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public WithEvents txtSubtotalForGroup1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public WithEvents txtSubtotalForGroup2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public WithEvents txtSubtotalForMonth As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Line1 As GrapeCity.ActiveReports.SectionReportModel.Line
    Private WithEvents TextBox12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TotalCost5 As GrapeCity.ActiveReports.SectionReportModel.TextBox

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptMediaRecap))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtDetailName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field19 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field26 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field33 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field52 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TotalCost2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.TextBox17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TotalCost5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.lblTopLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtConditions = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field38 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field62 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCompanyName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtNameLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox19 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox22 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox23 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtGroupHeader1Name = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.InvoiceTotalAmount8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TotalCost4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.SubtotalForGroup1Label = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSubtotalForGroup1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.GroupHeaderOrderMonth = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtOrderMonthName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtGroupHeader2Name = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.SubtotalForGroup2Label = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSubtotalForGroup2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooterOrderMonth = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.TotalCost1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TotalCost3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.SubtotalForMonthLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSubtotalForMonth = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtDetailName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field26, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field33, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field52, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TotalCost2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TotalCost5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field38, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field62, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtNameLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox22, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox23, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGroupHeader1Name, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InvoiceTotalAmount8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TotalCost4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SubtotalForGroup1Label, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSubtotalForGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOrderMonthName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGroupHeader2Name, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SubtotalForGroup2Label, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSubtotalForGroup2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TotalCost1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TotalCost3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SubtotalForMonthLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSubtotalForMonth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtDetailName, Me.Field19, Me.Field20, Me.Field26, Me.Field33, Me.Field52, Me.TotalCost2, Me.TextBox2})
        Me.Detail.Height = 0.1680556F
        Me.Detail.Name = "Detail"
        '
        'txtDetailName
        '
        Me.txtDetailName.Height = 0.135F
        Me.txtDetailName.Left = 1.551F
        Me.txtDetailName.Name = "txtDetailName"
        Me.txtDetailName.OutputFormat = resources.GetString("txtDetailName.OutputFormat")
        Me.txtDetailName.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
        Me.txtDetailName.Text = Nothing
        Me.txtDetailName.Top = 0F
        Me.txtDetailName.Width = 1.521F
        '
        'Field19
        '
        Me.Field19.DataField = "PurchaseOrderNumber"
        Me.Field19.Height = 0.1354167F
        Me.Field19.Left = 5.96F
        Me.Field19.Name = "Field19"
        Me.Field19.OutputFormat = resources.GetString("Field19.OutputFormat")
        Me.Field19.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.Field19.Text = Nothing
        Me.Field19.Top = 0F
        Me.Field19.Width = 0.71875F
        '
        'Field20
        '
        Me.Field20.DataField = "TotalCost"
        Me.Field20.Height = 0.1354167F
        Me.Field20.Left = 4.389F
        Me.Field20.Name = "Field20"
        Me.Field20.OutputFormat = resources.GetString("Field20.OutputFormat")
        Me.Field20.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.Field20.Text = Nothing
        Me.Field20.Top = 0F
        Me.Field20.Width = 0.739584F
        '
        'Field26
        '
        Me.Field26.DataField = "DetailOrderDate"
        Me.Field26.Height = 0.1354167F
        Me.Field26.Left = 0F
        Me.Field26.Name = "Field26"
        Me.Field26.OutputFormat = resources.GetString("Field26.OutputFormat")
        Me.Field26.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
        Me.Field26.Text = Nothing
        Me.Field26.Top = 1.192093E-07F
        Me.Field26.Width = 0.7600001F
        '
        'Field33
        '
        Me.Field33.DataField = "ShortDescription"
        Me.Field33.Height = 0.1354167F
        Me.Field33.Left = 3.072F
        Me.Field33.Name = "Field33"
        Me.Field33.OutputFormat = resources.GetString("Field33.OutputFormat")
        Me.Field33.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
        Me.Field33.Text = Nothing
        Me.Field33.Top = 1.192093E-07F
        Me.Field33.Width = 1.367583F
        '
        'Field52
        '
        Me.Field52.DataField = "InvoiceNumber"
        Me.Field52.Height = 0.1354167F
        Me.Field52.Left = 6.689999F
        Me.Field52.Name = "Field52"
        Me.Field52.OutputFormat = resources.GetString("Field52.OutputFormat")
        Me.Field52.Style = "font-size: 8pt; text-align: center; ddo-char-set: 1"
        Me.Field52.Text = Nothing
        Me.Field52.Top = 0F
        Me.Field52.Width = 0.8F
        '
        'TotalCost2
        '
        Me.TotalCost2.DataField = "BillableCost"
        Me.TotalCost2.Height = 0.1354167F
        Me.TotalCost2.Left = 5.15F
        Me.TotalCost2.Name = "TotalCost2"
        Me.TotalCost2.OutputFormat = resources.GetString("TotalCost2.OutputFormat")
        Me.TotalCost2.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.TotalCost2.Text = Nothing
        Me.TotalCost2.Top = 0F
        Me.TotalCost2.Width = 0.78125F
        '
        'TextBox2
        '
        Me.TextBox2.DataField = "DetailOrderEndDate"
        Me.TextBox2.Height = 0.1354167F
        Me.TextBox2.Left = 0.7900002F
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.OutputFormat = resources.GetString("TextBox2.OutputFormat")
        Me.TextBox2.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
        Me.TextBox2.Text = Nothing
        Me.TextBox2.Top = 0F
        Me.TextBox2.Width = 0.76F
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0F
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox17, Me.TotalCost5, Me.TextBox12})
        Me.ReportFooter.Height = 0.3756945F
        Me.ReportFooter.Name = "ReportFooter"
        '
        'TextBox17
        '
        Me.TextBox17.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox17.DataField = "TotalCost"
        Me.TextBox17.Height = 0.18725F
        Me.TextBox17.Left = 4.389F
        Me.TextBox17.Name = "TextBox17"
        Me.TextBox17.OutputFormat = resources.GetString("TextBox17.OutputFormat")
        Me.TextBox17.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: nowrap; ddo-char-set: 1"
        Me.TextBox17.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TextBox17.Text = Nothing
        Me.TextBox17.Top = 0.021F
        Me.TextBox17.Width = 0.739584F
        '
        'TotalCost5
        '
        Me.TotalCost5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TotalCost5.DataField = "BillableCost"
        Me.TotalCost5.Height = 0.18725F
        Me.TotalCost5.Left = 5.15F
        Me.TotalCost5.Name = "TotalCost5"
        Me.TotalCost5.OutputFormat = resources.GetString("TotalCost5.OutputFormat")
        Me.TotalCost5.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: nowrap; ddo-char-set: 1"
        Me.TotalCost5.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TotalCost5.Text = Nothing
        Me.TotalCost5.Top = 0.021F
        Me.TotalCost5.Width = 0.78125F
        '
        'TextBox12
        '
        Me.TextBox12.Height = 0.18725F
        Me.TextBox12.Left = 4.04F
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.Style = "font-size: 8.25pt; font-weight: bold; text-align: right; ddo-char-set: 0"
        Me.TextBox12.Text = "Total"
        Me.TextBox12.Top = 0.021F
        Me.TextBox12.Width = 0.3490005F
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblTopLabel, Me.txtConditions, Me.Field38, Me.Field62, Me.TextBox1, Me.txtCompanyName, Me.txtNameLabel, Me.TextBox19, Me.TextBox22, Me.TextBox23})
        Me.PageHeader.Height = 0.84375F
        Me.PageHeader.Name = "PageHeader"
        '
        'lblTopLabel
        '
        Me.lblTopLabel.Height = 0.21875F
        Me.lblTopLabel.Left = 0F
        Me.lblTopLabel.Name = "lblTopLabel"
        Me.lblTopLabel.Style = "font-size: 12pt; font-weight: bold"
        Me.lblTopLabel.Text = "Media Recap"
        Me.lblTopLabel.Top = 0.2291667F
        Me.lblTopLabel.Width = 3.421875F
        '
        'txtConditions
        '
        Me.txtConditions.CanShrink = True
        Me.txtConditions.Height = 0.125F
        Me.txtConditions.Left = 3.578125F
        Me.txtConditions.Name = "txtConditions"
        Me.txtConditions.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.txtConditions.Text = Nothing
        Me.txtConditions.Top = 0.2291667F
        Me.txtConditions.Width = 3.796875F
        '
        'Field38
        '
        Me.Field38.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field38.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field38.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field38.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field38.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field38.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field38.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field38.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field38.Height = 0.15625F
        Me.Field38.Left = 3.042F
        Me.Field38.Name = "Field38"
        Me.Field38.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.Field38.Text = "Name"
        Me.Field38.Top = 0.6670001F
        Me.Field38.Width = 1.347F
        '
        'Field62
        '
        Me.Field62.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field62.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field62.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field62.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field62.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field62.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field62.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.Field62.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field62.Height = 0.15625F
        Me.Field62.Left = 0F
        Me.Field62.Name = "Field62"
        Me.Field62.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.Field62.Text = "Dates"
        Me.Field62.Top = 0.6670001F
        Me.Field62.Width = 1.5205F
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
        Me.TextBox1.Height = 0.15625F
        Me.TextBox1.Left = 4.389F
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox1.Text = "Net Amount"
        Me.TextBox1.Top = 0.6670001F
        Me.TextBox1.Width = 0.76F
        '
        'txtCompanyName
        '
        Me.txtCompanyName.Height = 0.2F
        Me.txtCompanyName.Left = 0F
        Me.txtCompanyName.Name = "txtCompanyName"
        Me.txtCompanyName.Style = "font-size: 12pt; font-weight: bold; ddo-char-set: 1"
        Me.txtCompanyName.Text = Nothing
        Me.txtCompanyName.Top = 0F
        Me.txtCompanyName.Width = 7.364583F
        '
        'txtNameLabel
        '
        Me.txtNameLabel.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.txtNameLabel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNameLabel.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.txtNameLabel.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNameLabel.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.txtNameLabel.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNameLabel.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.txtNameLabel.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtNameLabel.Height = 0.15625F
        Me.txtNameLabel.Left = 1.52F
        Me.txtNameLabel.Name = "txtNameLabel"
        Me.txtNameLabel.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.txtNameLabel.Text = "Client"
        Me.txtNameLabel.Top = 0.6670001F
        Me.txtNameLabel.Width = 1.519F
        '
        'TextBox19
        '
        Me.TextBox19.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox19.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox19.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox19.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox19.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox19.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox19.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox19.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox19.Height = 0.15625F
        Me.TextBox19.Left = 5.91F
        Me.TextBox19.Name = "TextBox19"
        Me.TextBox19.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox19.Text = "Order Number"
        Me.TextBox19.Top = 0.6670001F
        Me.TextBox19.Width = 0.75F
        '
        'TextBox22
        '
        Me.TextBox22.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox22.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox22.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox22.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox22.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox22.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox22.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox22.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox22.Height = 0.15625F
        Me.TextBox22.Left = 6.66F
        Me.TextBox22.Name = "TextBox22"
        Me.TextBox22.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox22.Text = "Invoice Number"
        Me.TextBox22.Top = 0.6670001F
        Me.TextBox22.Width = 0.8F
        '
        'TextBox23
        '
        Me.TextBox23.Border.BottomColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox23.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox23.Border.LeftColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox23.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox23.Border.RightColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox23.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox23.Border.TopColor = System.Drawing.Color.FromArgb(0, 0, 0)
        Me.TextBox23.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox23.Height = 0.15625F
        Me.TextBox23.Left = 5.15F
        Me.TextBox23.Name = "TextBox23"
        Me.TextBox23.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox23.Text = "Gross Amount"
        Me.TextBox23.Top = 0.6670001F
        Me.TextBox23.Width = 0.76F
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPageNumber, Me.txtPageCount, Me.Label18, Me.Label19, Me.txtDatePrinted})
        Me.PageFooter.Name = "PageFooter"
        '
        'txtPageNumber
        '
        Me.txtPageNumber.Height = 0.125F
        Me.txtPageNumber.Left = 2.833333F
        Me.txtPageNumber.Name = "txtPageNumber"
        Me.txtPageNumber.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtPageNumber.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtPageNumber.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageNumber.Text = "#"
        Me.txtPageNumber.Top = 0.03125F
        Me.txtPageNumber.Width = 0.40625F
        '
        'txtPageCount
        '
        Me.txtPageCount.Height = 0.125F
        Me.txtPageCount.Left = 3.552083F
        Me.txtPageCount.Name = "txtPageCount"
        Me.txtPageCount.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtPageCount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageCount.Text = "m"
        Me.txtPageCount.Top = 0.03125F
        Me.txtPageCount.Width = 0.9375F
        '
        'Label18
        '
        Me.Label18.Height = 0.125F
        Me.Label18.HyperLink = Nothing
        Me.Label18.Left = 2.427083F
        Me.Label18.Name = "Label18"
        Me.Label18.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Label18.Text = "Page:"
        Me.Label18.Top = 0.03125F
        Me.Label18.Width = 0.375F
        '
        'Label19
        '
        Me.Label19.Height = 0.125F
        Me.Label19.HyperLink = Nothing
        Me.Label19.Left = 3.302083F
        Me.Label19.Name = "Label19"
        Me.Label19.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.Label19.Text = "Of"
        Me.Label19.Top = 0.03125F
        Me.Label19.Width = 0.1875F
        '
        'txtDatePrinted
        '
        Me.txtDatePrinted.Height = 0.125F
        Me.txtDatePrinted.Left = 5.213541F
        Me.txtDatePrinted.Name = "txtDatePrinted"
        Me.txtDatePrinted.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtDatePrinted.Text = Nothing
        Me.txtDatePrinted.Top = 0.04166667F
        Me.txtDatePrinted.Width = 2.1875F
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGroupHeader1Name})
        Me.GroupHeader1.Height = 0.1763889F
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'txtGroupHeader1Name
        '
        Me.txtGroupHeader1Name.DataField = ""
        Me.txtGroupHeader1Name.DistinctField = ""
        Me.txtGroupHeader1Name.Height = 0.156F
        Me.txtGroupHeader1Name.Left = 0F
        Me.txtGroupHeader1Name.Name = "txtGroupHeader1Name"
        Me.txtGroupHeader1Name.Style = "font-size: 8pt; font-weight: bold; text-align: left; vertical-align: middle; white-space: nowrap; ddo-char-set: 1"
        Me.txtGroupHeader1Name.SummaryGroup = ""
        Me.txtGroupHeader1Name.Text = Nothing
        Me.txtGroupHeader1Name.Top = 0F
        Me.txtGroupHeader1Name.Width = 4.895833F
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.InvoiceTotalAmount8, Me.TotalCost4, Me.SubtotalForGroup1Label, Me.txtSubtotalForGroup1, Me.Line1})
        Me.GroupFooter1.Height = 0.3972223F
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'InvoiceTotalAmount8
        '
        Me.InvoiceTotalAmount8.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.InvoiceTotalAmount8.DataField = "TotalCost"
        Me.InvoiceTotalAmount8.Height = 0.1979167F
        Me.InvoiceTotalAmount8.Left = 4.389F
        Me.InvoiceTotalAmount8.Name = "InvoiceTotalAmount8"
        Me.InvoiceTotalAmount8.OutputFormat = resources.GetString("InvoiceTotalAmount8.OutputFormat")
        Me.InvoiceTotalAmount8.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.InvoiceTotalAmount8.SummaryGroup = "GroupHeader1"
        Me.InvoiceTotalAmount8.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.InvoiceTotalAmount8.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.InvoiceTotalAmount8.Text = Nothing
        Me.InvoiceTotalAmount8.Top = 0F
        Me.InvoiceTotalAmount8.Width = 0.739584F
        '
        'TotalCost4
        '
        Me.TotalCost4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TotalCost4.DataField = "BillableCost"
        Me.TotalCost4.Height = 0.1979167F
        Me.TotalCost4.Left = 5.15F
        Me.TotalCost4.Name = "TotalCost4"
        Me.TotalCost4.OutputFormat = resources.GetString("TotalCost4.OutputFormat")
        Me.TotalCost4.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.TotalCost4.SummaryGroup = "GroupHeader1"
        Me.TotalCost4.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.TotalCost4.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TotalCost4.Text = Nothing
        Me.TotalCost4.Top = 0F
        Me.TotalCost4.Width = 0.78125F
        '
        'SubtotalForGroup1Label
        '
        Me.SubtotalForGroup1Label.DataField = ""
        Me.SubtotalForGroup1Label.DistinctField = ""
        Me.SubtotalForGroup1Label.Height = 0.1979167F
        Me.SubtotalForGroup1Label.Left = 0F
        Me.SubtotalForGroup1Label.Name = "SubtotalForGroup1Label"
        Me.SubtotalForGroup1Label.Style = "font-size: 8.25pt; font-weight: bold; ddo-char-set: 0"
        Me.SubtotalForGroup1Label.SummaryGroup = ""
        Me.SubtotalForGroup1Label.Text = "Subtotal for"
        Me.SubtotalForGroup1Label.Top = 0F
        Me.SubtotalForGroup1Label.Width = 0.682F
        '
        'txtSubtotalForGroup1
        '
        Me.txtSubtotalForGroup1.DataField = ""
        Me.txtSubtotalForGroup1.DistinctField = ""
        Me.txtSubtotalForGroup1.Height = 0.1979167F
        Me.txtSubtotalForGroup1.Left = 0.682F
        Me.txtSubtotalForGroup1.Name = "txtSubtotalForGroup1"
        Me.txtSubtotalForGroup1.Style = "font-size: 8.25pt; font-weight: bold; ddo-char-set: 0"
        Me.txtSubtotalForGroup1.SummaryGroup = ""
        Me.txtSubtotalForGroup1.Text = Nothing
        Me.txtSubtotalForGroup1.Top = 0F
        Me.txtSubtotalForGroup1.Width = 2.134F
        '
        'Line1
        '
        Me.Line1.Height = 0F
        Me.Line1.Left = 0F
        Me.Line1.LineWeight = 1.0F
        Me.Line1.Name = "Line1"
        Me.Line1.Top = 0.323F
        Me.Line1.Width = 7.365F
        Me.Line1.X1 = 0F
        Me.Line1.X2 = 7.365F
        Me.Line1.Y1 = 0.323F
        Me.Line1.Y2 = 0.323F
        '
        'GroupHeaderOrderMonth
        '
        Me.GroupHeaderOrderMonth.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtOrderMonthName})
        Me.GroupHeaderOrderMonth.DataField = "OrderMonth"
        Me.GroupHeaderOrderMonth.Height = 0.1664166F
        Me.GroupHeaderOrderMonth.Name = "GroupHeaderOrderMonth"
        '
        'txtOrderMonthName
        '
        Me.txtOrderMonthName.DataField = "OrderMonthName"
        Me.txtOrderMonthName.DistinctField = ""
        Me.txtOrderMonthName.Height = 0.156F
        Me.txtOrderMonthName.Left = 0.222F
        Me.txtOrderMonthName.Name = "txtOrderMonthName"
        Me.txtOrderMonthName.Style = "font-size: 8pt; font-weight: bold; text-align: left; vertical-align: middle; white-space: nowrap; ddo-char-set: 1"
        Me.txtOrderMonthName.SummaryGroup = ""
        Me.txtOrderMonthName.Text = Nothing
        Me.txtOrderMonthName.Top = 0F
        Me.txtOrderMonthName.Width = 4.84375F
        '
        'GroupHeader2
        '
        Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGroupHeader2Name})
        Me.GroupHeader2.DataField = ""
        Me.GroupHeader2.Height = 0.1618056F
        Me.GroupHeader2.Name = "GroupHeader2"
        '
        'txtGroupHeader2Name
        '
        Me.txtGroupHeader2Name.DataField = ""
        Me.txtGroupHeader2Name.DistinctField = ""
        Me.txtGroupHeader2Name.Height = 0.156F
        Me.txtGroupHeader2Name.Left = 0.1F
        Me.txtGroupHeader2Name.Name = "txtGroupHeader2Name"
        Me.txtGroupHeader2Name.Style = "font-size: 8pt; font-weight: bold; text-align: left; vertical-align: middle; white-space: nowrap; ddo-char-set: 1"
        Me.txtGroupHeader2Name.SummaryGroup = ""
        Me.txtGroupHeader2Name.Text = Nothing
        Me.txtGroupHeader2Name.Top = 0F
        Me.txtGroupHeader2Name.Width = 4.895833F
        '
        'GroupFooter2
        '
        Me.GroupFooter2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox4, Me.TextBox5, Me.SubtotalForGroup2Label, Me.txtSubtotalForGroup2})
        Me.GroupFooter2.Height = 0.2201389F
        Me.GroupFooter2.Name = "GroupFooter2"
        '
        'TextBox4
        '
        Me.TextBox4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.DataField = "TotalCost"
        Me.TextBox4.Height = 0.1979167F
        Me.TextBox4.Left = 4.389F
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.OutputFormat = resources.GetString("TextBox4.OutputFormat")
        Me.TextBox4.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.TextBox4.SummaryGroup = "GroupHeader2"
        Me.TextBox4.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.TextBox4.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox4.Text = Nothing
        Me.TextBox4.Top = 0F
        Me.TextBox4.Width = 0.739584F
        '
        'TextBox5
        '
        Me.TextBox5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.DataField = "BillableCost"
        Me.TextBox5.Height = 0.1979167F
        Me.TextBox5.Left = 5.15F
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.OutputFormat = resources.GetString("TextBox5.OutputFormat")
        Me.TextBox5.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.TextBox5.SummaryGroup = "GroupHeader2"
        Me.TextBox5.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.TextBox5.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox5.Text = Nothing
        Me.TextBox5.Top = 0F
        Me.TextBox5.Width = 0.78125F
        '
        'SubtotalForGroup2Label
        '
        Me.SubtotalForGroup2Label.DataField = ""
        Me.SubtotalForGroup2Label.DistinctField = ""
        Me.SubtotalForGroup2Label.Height = 0.1979167F
        Me.SubtotalForGroup2Label.Left = 0.1F
        Me.SubtotalForGroup2Label.Name = "SubtotalForGroup2Label"
        Me.SubtotalForGroup2Label.Style = "font-size: 8.25pt; font-weight: bold; ddo-char-set: 0"
        Me.SubtotalForGroup2Label.SummaryGroup = ""
        Me.SubtotalForGroup2Label.Text = "Subtotal for"
        Me.SubtotalForGroup2Label.Top = 0F
        Me.SubtotalForGroup2Label.Width = 0.682F
        '
        'txtSubtotalForGroup2
        '
        Me.txtSubtotalForGroup2.DataField = ""
        Me.txtSubtotalForGroup2.DistinctField = ""
        Me.txtSubtotalForGroup2.Height = 0.1979167F
        Me.txtSubtotalForGroup2.Left = 0.772F
        Me.txtSubtotalForGroup2.Name = "txtSubtotalForGroup2"
        Me.txtSubtotalForGroup2.Style = "font-size: 8.25pt; font-weight: bold; ddo-char-set: 0"
        Me.txtSubtotalForGroup2.SummaryGroup = ""
        Me.txtSubtotalForGroup2.Text = Nothing
        Me.txtSubtotalForGroup2.Top = 0F
        Me.txtSubtotalForGroup2.Width = 2.134F
        '
        'GroupFooterOrderMonth
        '
        Me.GroupFooterOrderMonth.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TotalCost1, Me.TotalCost3, Me.SubtotalForMonthLabel, Me.txtSubtotalForMonth})
        Me.GroupFooterOrderMonth.Height = 0.220139F
        Me.GroupFooterOrderMonth.Name = "GroupFooterOrderMonth"
        '
        'TotalCost1
        '
        Me.TotalCost1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TotalCost1.DataField = "TotalCost"
        Me.TotalCost1.Height = 0.1979167F
        Me.TotalCost1.Left = 4.389F
        Me.TotalCost1.Name = "TotalCost1"
        Me.TotalCost1.OutputFormat = resources.GetString("TotalCost1.OutputFormat")
        Me.TotalCost1.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.TotalCost1.SummaryGroup = "GroupHeaderOrderMonth"
        Me.TotalCost1.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.TotalCost1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TotalCost1.Text = Nothing
        Me.TotalCost1.Top = 0F
        Me.TotalCost1.Width = 0.739584F
        '
        'TotalCost3
        '
        Me.TotalCost3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TotalCost3.DataField = "BillableCost"
        Me.TotalCost3.Height = 0.1979167F
        Me.TotalCost3.Left = 5.15F
        Me.TotalCost3.Name = "TotalCost3"
        Me.TotalCost3.OutputFormat = resources.GetString("TotalCost3.OutputFormat")
        Me.TotalCost3.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.TotalCost3.SummaryGroup = "GroupHeaderOrderMonth"
        Me.TotalCost3.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.TotalCost3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TotalCost3.Text = Nothing
        Me.TotalCost3.Top = 0F
        Me.TotalCost3.Width = 0.78125F
        '
        'SubtotalForMonthLabel
        '
        Me.SubtotalForMonthLabel.DataField = ""
        Me.SubtotalForMonthLabel.DistinctField = ""
        Me.SubtotalForMonthLabel.Height = 0.1979167F
        Me.SubtotalForMonthLabel.Left = 0.222F
        Me.SubtotalForMonthLabel.Name = "SubtotalForMonthLabel"
        Me.SubtotalForMonthLabel.Style = "font-size: 8.25pt; font-weight: bold; ddo-char-set: 0"
        Me.SubtotalForMonthLabel.SummaryGroup = ""
        Me.SubtotalForMonthLabel.Text = "Subtotal for"
        Me.SubtotalForMonthLabel.Top = 0F
        Me.SubtotalForMonthLabel.Width = 0.682F
        '
        'txtSubtotalForMonth
        '
        Me.txtSubtotalForMonth.DataField = "OrderMonthName"
        Me.txtSubtotalForMonth.DistinctField = ""
        Me.txtSubtotalForMonth.Height = 0.1979167F
        Me.txtSubtotalForMonth.Left = 0.882F
        Me.txtSubtotalForMonth.Name = "txtSubtotalForMonth"
        Me.txtSubtotalForMonth.Style = "font-size: 8.25pt; font-weight: bold; ddo-char-set: 0"
        Me.txtSubtotalForMonth.SummaryGroup = ""
        Me.txtSubtotalForMonth.Text = Nothing
        Me.txtSubtotalForMonth.Top = 0F
        Me.txtSubtotalForMonth.Width = 2.134F
        '
        'rptMediaRecap
        '
        Me.MasterReport = False
        Me.PageSettings.Margins.Bottom = 0.5F
        Me.PageSettings.Margins.Left = 0.5F
        Me.PageSettings.Margins.Right = 0.5F
        Me.PageSettings.Margins.Top = 0.5F
        Me.PageSettings.PaperHeight = 11.0F
        Me.PageSettings.PaperWidth = 8.5F
        Me.PrintWidth = 7.490001F
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.GroupHeader2)
        Me.Sections.Add(Me.GroupHeaderOrderMonth)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooterOrderMonth)
        Me.Sections.Add(Me.GroupFooter2)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        CType(Me.txtDetailName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field26, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field33, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field52, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TotalCost2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TotalCost5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field38, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field62, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtNameLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox22, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox23, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGroupHeader1Name, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InvoiceTotalAmount8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TotalCost4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SubtotalForGroup1Label, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSubtotalForGroup1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOrderMonthName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGroupHeader2Name, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SubtotalForGroup2Label, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSubtotalForGroup2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TotalCost1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TotalCost3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SubtotalForMonthLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSubtotalForMonth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
    End Sub
End Class
End Namespace
