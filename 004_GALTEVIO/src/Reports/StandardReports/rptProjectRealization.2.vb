Option Explicit On
Option Strict On
Namespace Reports.StandardReports
Partial Public Class rptProjectRealization
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

#Region " ActiveReports Designer generated code "

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptProjectRealization))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtDetail = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dBilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dDirectExpense = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dExpense = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dVALLELOR1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.gtBilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gtDirectExpense = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gtExpense = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gtVALLELOR1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.txtCompanyName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field14 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblVALLELOR1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.g1Billed = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g1DirectExpense = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g1Expense = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g1VALLELOR1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line3 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.g2Billed = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g2DirectExpense = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g2Expense = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g2VALLELOR1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line2 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dBilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dDirectExpense, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dExpense, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dVALLELOR1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gtBilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gtDirectExpense, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gtExpense, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gtVALLELOR1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblVALLELOR1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1Billed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1DirectExpense, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1Expense, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1VALLELOR1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g2Billed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g2DirectExpense, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g2Expense, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g2VALLELOR1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtDetail, Me.dBilled, Me.dDirectExpense, Me.dExpense, Me.dVALLELOR1, Me.Line1})
        Me.Detail.Height = 0.2597221!
        Me.Detail.Name = "Detail"
        '
        'txtDetail
        '
        Me.txtDetail.DataField = "Project"
        Me.txtDetail.Height = 0.15625!
        Me.txtDetail.Left = 0.001167297!
        Me.txtDetail.Name = "txtDetail"
        Me.txtDetail.Style = "font-size: 7pt; text-align: left; vertical-align: middle; white-space: inherit; " & _
    "ddo-char-set: 1"
        Me.txtDetail.Tag = "detail"
        Me.txtDetail.Text = Nothing
        Me.txtDetail.Top = 0.01041663!
        Me.txtDetail.Width = 2.266833!
        '
        'dBilled
        '
        Me.dBilled.DataField = "ActualBilled"
        Me.dBilled.Height = 0.15625!
        Me.dBilled.Left = 2.297!
        Me.dBilled.Name = "dBilled"
        Me.dBilled.OutputFormat = "n"
        Me.dBilled.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.dBilled.Tag = "detail"
        Me.dBilled.Text = Nothing
        Me.dBilled.Top = 0.01!
        Me.dBilled.Width = 0.9064167!
        '
        'dDirectExpense
        '
        Me.dDirectExpense.DataField = "VINet"
        Me.dDirectExpense.Height = 0.15625!
        Me.dDirectExpense.Left = 3.203!
        Me.dDirectExpense.Name = "dDirectExpense"
        Me.dDirectExpense.OutputFormat = "n"
        Me.dDirectExpense.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.dDirectExpense.Tag = "detail"
        Me.dDirectExpense.Text = Nothing
        Me.dDirectExpense.Top = 0.01!
        Me.dDirectExpense.Width = 0.7604167!
        '
        'dExpense
        '
        Me.dExpense.DataField = "OtherExpenseNet"
        Me.dExpense.Height = 0.15625!
        Me.dExpense.Left = 3.96!
        Me.dExpense.Name = "dExpense"
        Me.dExpense.OutputFormat = "n"
        Me.dExpense.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.dExpense.Tag = "detail"
        Me.dExpense.Text = Nothing
        Me.dExpense.Top = 0.01!
        Me.dExpense.Width = 0.7604167!
        '
        'dVALLELOR1
        '
        Me.dVALLELOR1.DataField = "AmountActualBilled"
        Me.dVALLELOR1.Height = 0.15625!
        Me.dVALLELOR1.Left = 4.72!
        Me.dVALLELOR1.Name = "dVALLELOR1"
        Me.dVALLELOR1.OutputFormat = "n"
        Me.dVALLELOR1.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.dVALLELOR1.Tag = "detail"
        Me.dVALLELOR1.Text = Nothing
        Me.dVALLELOR1.Top = 0.01!
        Me.dVALLELOR1.Width = 0.7604167!
        '
        'Line1
        '
        Me.Line1.Height = 0.002000004!
        Me.Line1.Left = 0.0009999275!
        Me.Line1.LineColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer))
        Me.Line1.LineWeight = 1.0!
        Me.Line1.Name = "Line1"
        Me.Line1.Top = 0.2!
        Me.Line1.Width = 11.141!
        Me.Line1.X1 = 0.0009999275!
        Me.Line1.X2 = 11.142!
        Me.Line1.Y1 = 0.202!
        Me.Line1.Y2 = 0.2!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.gtBilled, Me.gtDirectExpense, Me.gtExpense, Me.gtVALLELOR1})
        Me.ReportFooter.Height = 0.2604167!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'gtBilled
        '
        Me.gtBilled.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.gtBilled.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gtBilled.DataField = "ActualBilled"
        Me.gtBilled.Height = 0.15625!
        Me.gtBilled.Left = 2.297!
        Me.gtBilled.Name = "gtBilled"
        Me.gtBilled.OutputFormat = "n"
        Me.gtBilled.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.gtBilled.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.gtBilled.Text = Nothing
        Me.gtBilled.Top = 0.035!
        Me.gtBilled.Width = 0.9064167!
        '
        'gtDirectExpense
        '
        Me.gtDirectExpense.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.gtDirectExpense.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gtDirectExpense.DataField = "VINet"
        Me.gtDirectExpense.Height = 0.15625!
        Me.gtDirectExpense.Left = 3.203!
        Me.gtDirectExpense.Name = "gtDirectExpense"
        Me.gtDirectExpense.OutputFormat = "n"
        Me.gtDirectExpense.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.gtDirectExpense.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.gtDirectExpense.Text = Nothing
        Me.gtDirectExpense.Top = 0.035!
        Me.gtDirectExpense.Width = 0.7604167!
        '
        'gtExpense
        '
        Me.gtExpense.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.gtExpense.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gtExpense.DataField = "OtherExpenseNet"
        Me.gtExpense.Height = 0.15625!
        Me.gtExpense.Left = 3.96!
        Me.gtExpense.Name = "gtExpense"
        Me.gtExpense.OutputFormat = "n"
        Me.gtExpense.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.gtExpense.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.gtExpense.Text = Nothing
        Me.gtExpense.Top = 0.035!
        Me.gtExpense.Width = 0.7604167!
        '
        'gtVALLELOR1
        '
        Me.gtVALLELOR1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.gtVALLELOR1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gtVALLELOR1.DataField = "AmountActualBilled"
        Me.gtVALLELOR1.Height = 0.15625!
        Me.gtVALLELOR1.Left = 4.72!
        Me.gtVALLELOR1.Name = "gtVALLELOR1"
        Me.gtVALLELOR1.OutputFormat = "n"
        Me.gtVALLELOR1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.gtVALLELOR1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.gtVALLELOR1.Text = Nothing
        Me.gtVALLELOR1.Top = 0.035!
        Me.gtVALLELOR1.Width = 0.7604167!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtCompanyName, Me.Field13, Me.Field14, Me.TextBox1, Me.TextBox2, Me.lblVALLELOR1})
        Me.PageHeader.Height = 0.4895833!
        Me.PageHeader.Name = "PageHeader"
        '
        'txtCompanyName
        '
        Me.txtCompanyName.Height = 0.2!
        Me.txtCompanyName.Left = 0.0!
        Me.txtCompanyName.Name = "txtCompanyName"
        Me.txtCompanyName.Style = "font-size: 12pt; font-weight: bold; ddo-char-set: 1"
        Me.txtCompanyName.Tag = "aboveheadingline"
        Me.txtCompanyName.Text = Nothing
        Me.txtCompanyName.Top = 2.980232E-08!
        Me.txtCompanyName.Width = 10.382!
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
        Me.Field13.Left = 2.297!
        Me.Field13.Name = "Field13"
        Me.Field13.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & _
    "gn: middle; ddo-char-set: 1"
        Me.Field13.Tag = "heading"
        Me.Field13.Text = "Billed"
        Me.Field13.Top = 0.312!
        Me.Field13.Width = 0.9064167!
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
        Me.Field14.Left = 3.96!
        Me.Field14.Name = "Field14"
        Me.Field14.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & _
    "gn: middle; ddo-char-set: 1"
        Me.Field14.Tag = "heading"
        Me.Field14.Text = "Other Exp"
        Me.Field14.Top = 0.312!
        Me.Field14.Width = 0.7604167!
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
        Me.TextBox1.Left = 3.203!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & _
    "gn: middle; ddo-char-set: 1"
        Me.TextBox1.Tag = "heading"
        Me.TextBox1.Text = "Direct Exp"
        Me.TextBox1.Top = 0.312!
        Me.TextBox1.Width = 0.7604167!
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
        Me.TextBox2.Left = 0.0!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & _
    "gn: middle; ddo-char-set: 1"
        Me.TextBox2.Tag = "heading"
        Me.TextBox2.Text = "Project"
        Me.TextBox2.Top = 0.3125!
        Me.TextBox2.Width = 2.297!
        '
        'lblVALLELOR1
        '
        Me.lblVALLELOR1.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblVALLELOR1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblVALLELOR1.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblVALLELOR1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblVALLELOR1.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblVALLELOR1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblVALLELOR1.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblVALLELOR1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblVALLELOR1.Height = 0.15625!
        Me.lblVALLELOR1.Left = 4.72!
        Me.lblVALLELOR1.Name = "lblVALLELOR1"
        Me.lblVALLELOR1.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & _
    "gn: middle; ddo-char-set: 1"
        Me.lblVALLELOR1.Tag = "heading"
        Me.lblVALLELOR1.Text = "VALLELOR"
        Me.lblVALLELOR1.Top = 0.312!
        Me.lblVALLELOR1.Width = 0.7604167!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader1})
        Me.GroupHeader1.Height = 0.1979167!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'txtHeader1
        '
        Me.txtHeader1.Height = 0.15625!
        Me.txtHeader1.Left = 0.0!
        Me.txtHeader1.Name = "txtHeader1"
        Me.txtHeader1.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; dd" & _
    "o-char-set: 1"
        Me.txtHeader1.Text = Nothing
        Me.txtHeader1.Top = 0.01041669!
        Me.txtHeader1.Width = 7.41!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.g1Billed, Me.g1DirectExpense, Me.g1Expense, Me.g1VALLELOR1, Me.Line3, Me.TextBox3})
        Me.GroupFooter1.Height = 0.2673611!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'g1Billed
        '
        Me.g1Billed.DataField = "ActualBilled"
        Me.g1Billed.Height = 0.15625!
        Me.g1Billed.Left = 2.297!
        Me.g1Billed.Name = "g1Billed"
        Me.g1Billed.OutputFormat = "n"
        Me.g1Billed.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.g1Billed.SummaryGroup = "GroupHeader1"
        Me.g1Billed.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g1Billed.Text = Nothing
        Me.g1Billed.Top = 0.042!
        Me.g1Billed.Width = 0.9064167!
        '
        'g1DirectExpense
        '
        Me.g1DirectExpense.DataField = "VINet"
        Me.g1DirectExpense.Height = 0.15625!
        Me.g1DirectExpense.Left = 3.203!
        Me.g1DirectExpense.Name = "g1DirectExpense"
        Me.g1DirectExpense.OutputFormat = "n"
        Me.g1DirectExpense.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.g1DirectExpense.SummaryGroup = "GroupHeader1"
        Me.g1DirectExpense.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g1DirectExpense.Text = Nothing
        Me.g1DirectExpense.Top = 0.042!
        Me.g1DirectExpense.Width = 0.7604167!
        '
        'g1Expense
        '
        Me.g1Expense.DataField = "OtherExpenseNet"
        Me.g1Expense.Height = 0.15625!
        Me.g1Expense.Left = 3.96!
        Me.g1Expense.Name = "g1Expense"
        Me.g1Expense.OutputFormat = "n"
        Me.g1Expense.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.g1Expense.SummaryGroup = "GroupHeader1"
        Me.g1Expense.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g1Expense.Text = Nothing
        Me.g1Expense.Top = 0.042!
        Me.g1Expense.Width = 0.7604167!
        '
        'g1VALLELOR1
        '
        Me.g1VALLELOR1.DataField = "AmountActualBilled"
        Me.g1VALLELOR1.Height = 0.15625!
        Me.g1VALLELOR1.Left = 4.72!
        Me.g1VALLELOR1.Name = "g1VALLELOR1"
        Me.g1VALLELOR1.OutputFormat = "n"
        Me.g1VALLELOR1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.g1VALLELOR1.SummaryGroup = "GroupHeader1"
        Me.g1VALLELOR1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g1VALLELOR1.Text = Nothing
        Me.g1VALLELOR1.Top = 0.042!
        Me.g1VALLELOR1.Width = 0.7604167!
        '
        'Line3
        '
        Me.Line3.Height = 0.00500001!
        Me.Line3.Left = 2.47!
        Me.Line3.LineColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer))
        Me.Line3.LineWeight = 1.0!
        Me.Line3.Name = "Line3"
        Me.Line3.Top = 0.225!
        Me.Line3.Width = 8.521999!
        Me.Line3.X1 = 2.47!
        Me.Line3.X2 = 10.992!
        Me.Line3.Y1 = 0.225!
        Me.Line3.Y2 = 0.23!
        '
        'GroupHeader2
        '
        Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader2})
        Me.GroupHeader2.Height = 0.1875!
        Me.GroupHeader2.Name = "GroupHeader2"
        '
        'txtHeader2
        '
        Me.txtHeader2.Height = 0.15625!
        Me.txtHeader2.Left = 0.0!
        Me.txtHeader2.Name = "txtHeader2"
        Me.txtHeader2.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; dd" & _
    "o-char-set: 1"
        Me.txtHeader2.Text = Nothing
        Me.txtHeader2.Top = 0.01041669!
        Me.txtHeader2.Width = 7.41!
        '
        'GroupFooter2
        '
        Me.GroupFooter2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.g2Billed, Me.g2DirectExpense, Me.g2Expense, Me.g2VALLELOR1, Me.Line2, Me.TextBox4})
        Me.GroupFooter2.Height = 0.2643889!
        Me.GroupFooter2.Name = "GroupFooter2"
        '
        'g2Billed
        '
        Me.g2Billed.DataField = "ActualBilled"
        Me.g2Billed.Height = 0.15625!
        Me.g2Billed.Left = 2.297!
        Me.g2Billed.Name = "g2Billed"
        Me.g2Billed.OutputFormat = "n"
        Me.g2Billed.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.g2Billed.SummaryGroup = "GroupHeader2"
        Me.g2Billed.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g2Billed.Text = Nothing
        Me.g2Billed.Top = 0.021!
        Me.g2Billed.Width = 0.9064167!
        '
        'g2DirectExpense
        '
        Me.g2DirectExpense.DataField = "VINet"
        Me.g2DirectExpense.Height = 0.15625!
        Me.g2DirectExpense.Left = 3.203!
        Me.g2DirectExpense.Name = "g2DirectExpense"
        Me.g2DirectExpense.OutputFormat = "n"
        Me.g2DirectExpense.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.g2DirectExpense.SummaryGroup = "GroupHeader2"
        Me.g2DirectExpense.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g2DirectExpense.Text = Nothing
        Me.g2DirectExpense.Top = 0.021!
        Me.g2DirectExpense.Width = 0.7604167!
        '
        'g2Expense
        '
        Me.g2Expense.DataField = "OtherExpenseNet"
        Me.g2Expense.Height = 0.15625!
        Me.g2Expense.Left = 3.96!
        Me.g2Expense.Name = "g2Expense"
        Me.g2Expense.OutputFormat = "n"
        Me.g2Expense.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.g2Expense.SummaryGroup = "GroupHeader2"
        Me.g2Expense.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g2Expense.Text = Nothing
        Me.g2Expense.Top = 0.021!
        Me.g2Expense.Width = 0.7604167!
        '
        'g2VALLELOR1
        '
        Me.g2VALLELOR1.DataField = "AmountActualBilled"
        Me.g2VALLELOR1.Height = 0.15625!
        Me.g2VALLELOR1.Left = 4.72!
        Me.g2VALLELOR1.Name = "g2VALLELOR1"
        Me.g2VALLELOR1.OutputFormat = "n"
        Me.g2VALLELOR1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.g2VALLELOR1.SummaryGroup = "GroupHeader2"
        Me.g2VALLELOR1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g2VALLELOR1.Text = Nothing
        Me.g2VALLELOR1.Top = 0.021!
        Me.g2VALLELOR1.Width = 0.7604167!
        '
        'Line2
        '
        Me.Line2.Height = 0.001000002!
        Me.Line2.Left = 2.62!
        Me.Line2.LineColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer))
        Me.Line2.LineWeight = 1.0!
        Me.Line2.Name = "Line2"
        Me.Line2.Top = 0.21!
        Me.Line2.Width = 8.522!
        Me.Line2.X1 = 2.62!
        Me.Line2.X2 = 11.142!
        Me.Line2.Y1 = 0.211!
        Me.Line2.Y2 = 0.21!
        '
        'TextBox3
        '
        Me.TextBox3.Height = 0.156!
        Me.TextBox3.Left = 0.0!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Style = "font-size: 7pt; font-weight: bold; text-align: right; vertical-align: middle; dd" & _
    "o-char-set: 1"
        Me.TextBox3.Text = Nothing
        Me.TextBox3.Top = 0.042!
        Me.TextBox3.Width = 2.297!
        Me.TextBox3.Visible = False
        '
        'TextBox4
        '
        Me.TextBox4.Height = 0.156!
        Me.TextBox4.Left = 0.001!
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Style = "font-size: 7pt; font-weight: bold; text-align: right; vertical-align: middle; dd" & _
    "o-char-set: 1"
        Me.TextBox4.Text = Nothing
        Me.TextBox4.Top = 0.021!
        Me.TextBox4.Width = 2.296!
        Me.TextBox4.Visible = False
        '
        'rptProjectRealization
        '
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 13.5!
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
                    "size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; " & _
                    "font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" & _
                    "size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        CType(Me.txtDetail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dBilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dDirectExpense, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dExpense, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dVALLELOR1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gtBilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gtDirectExpense, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gtExpense, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gtVALLELOR1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblVALLELOR1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g1Billed, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g1DirectExpense, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g1Expense, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g1VALLELOR1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g2Billed, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g2DirectExpense, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g2Expense, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g2VALLELOR1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#End Region
End Class
End Namespace
