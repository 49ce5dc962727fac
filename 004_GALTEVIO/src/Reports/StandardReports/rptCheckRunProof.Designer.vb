Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.SectionReportModel
Imports System.Drawing

Namespace Reports.StandardReports
Partial Class rptCheckRunProof
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter

    Private Label6 As GrapeCity.ActiveReports.SectionReportModel.Label
    Public txtConditions As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field28 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field29 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field30 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field33 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Vendor As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private CheckDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Amount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Address As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Memo As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblReference As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblInvoiceDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblOriginalAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblAmountPaid As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblDiscountAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblOpenAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Reference As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private InvoiceDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private OriginalAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private AmountPaid As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private DiscountAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private OpenAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox

    Private InvoiceDescription As GrapeCity.ActiveReports.SectionReportModel.TextBox

    Private txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox

    Private Label18 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label19 As GrapeCity.ActiveReports.SectionReportModel.Label
    Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TotalAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private lblTotalAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptCheckRunProof))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
        Me.Reference = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.InvoiceDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.OriginalAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.AmountPaid = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.DiscountAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.OpenAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.InvoiceDescription = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter
        Me.TotalAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblTotalAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
        Me.Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtConditions = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field28 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field29 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field30 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field33 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
        Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Me.Vendor = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.CheckDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Amount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Address = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Memo = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblReference = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblInvoiceDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblOriginalAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblAmountPaid = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblDiscountAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblOpenAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        CType(Me.Reference, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InvoiceDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OriginalAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AmountPaid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DiscountAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OpenAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InvoiceDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TotalAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTotalAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field28, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field29, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field30, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field33, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Vendor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CheckDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Amount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Address, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Memo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblReference, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblInvoiceDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblOriginalAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblAmountPaid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblDiscountAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblOpenAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Reference, Me.InvoiceDate, Me.OriginalAmount, Me.AmountPaid, Me.DiscountAmount, Me.OpenAmount, Me.InvoiceDescription})
        Me.Detail.Height = 0.34375!
        Me.Detail.Name = "Detail"
        '
        'Reference
        '
        Me.Reference.Border.BottomColor = System.Drawing.Color.Black
        Me.Reference.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Reference.Border.LeftColor = System.Drawing.Color.Black
        Me.Reference.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Reference.Border.RightColor = System.Drawing.Color.Black
        Me.Reference.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Reference.Border.TopColor = System.Drawing.Color.Black
        Me.Reference.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Reference.DataField = "Reference"
        Me.Reference.Height = 0.1458333!
        Me.Reference.Left = 0.8958333!
        Me.Reference.Name = "Reference"
        Me.Reference.OutputFormat = resources.GetString("Reference.OutputFormat")
        Me.Reference.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; vertical-align: bottom; "
        Me.Reference.Text = Nothing
        Me.Reference.Top = 0!
        Me.Reference.Width = 1!
        '
        'InvoiceDate
        '
        Me.InvoiceDate.Border.BottomColor = System.Drawing.Color.Black
        Me.InvoiceDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.InvoiceDate.Border.LeftColor = System.Drawing.Color.Black
        Me.InvoiceDate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.InvoiceDate.Border.RightColor = System.Drawing.Color.Black
        Me.InvoiceDate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.InvoiceDate.Border.TopColor = System.Drawing.Color.Black
        Me.InvoiceDate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.InvoiceDate.DataField = "InvoiceDate"
        Me.InvoiceDate.Height = 0.1458333!
        Me.InvoiceDate.Left = 1.895833!
        Me.InvoiceDate.Name = "InvoiceDate"
        Me.InvoiceDate.OutputFormat = resources.GetString("InvoiceDate.OutputFormat")
        Me.InvoiceDate.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; vertical-align: bottom; "
        Me.InvoiceDate.Text = Nothing
        Me.InvoiceDate.Top = 0!
        Me.InvoiceDate.Width = 1!
        '
        'OriginalAmount
        '
        Me.OriginalAmount.Border.BottomColor = System.Drawing.Color.Black
        Me.OriginalAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.OriginalAmount.Border.LeftColor = System.Drawing.Color.Black
        Me.OriginalAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.OriginalAmount.Border.RightColor = System.Drawing.Color.Black
        Me.OriginalAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.OriginalAmount.Border.TopColor = System.Drawing.Color.Black
        Me.OriginalAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.OriginalAmount.DataField = "VoucherTotal"
        Me.OriginalAmount.Height = 0.1458333!
        Me.OriginalAmount.Left = 2.895833!
        Me.OriginalAmount.Name = "OriginalAmount"
        Me.OriginalAmount.OutputFormat = resources.GetString("OriginalAmount.OutputFormat")
        Me.OriginalAmount.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; vertical-align: bottom; "
        Me.OriginalAmount.Text = Nothing
        Me.OriginalAmount.Top = 0!
        Me.OriginalAmount.Width = 1!
        '
        'AmountPaid
        '
        Me.AmountPaid.Border.BottomColor = System.Drawing.Color.Black
        Me.AmountPaid.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.AmountPaid.Border.LeftColor = System.Drawing.Color.Black
        Me.AmountPaid.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.AmountPaid.Border.RightColor = System.Drawing.Color.Black
        Me.AmountPaid.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.AmountPaid.Border.TopColor = System.Drawing.Color.Black
        Me.AmountPaid.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.AmountPaid.DataField = "Amount"
        Me.AmountPaid.Height = 0.1458333!
        Me.AmountPaid.Left = 3.895833!
        Me.AmountPaid.Name = "AmountPaid"
        Me.AmountPaid.OutputFormat = resources.GetString("AmountPaid.OutputFormat")
        Me.AmountPaid.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; vertical-align: bottom; "
        Me.AmountPaid.Text = Nothing
        Me.AmountPaid.Top = 0!
        Me.AmountPaid.Width = 1!
        '
        'DiscountAmount
        '
        Me.DiscountAmount.Border.BottomColor = System.Drawing.Color.Black
        Me.DiscountAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.DiscountAmount.Border.LeftColor = System.Drawing.Color.Black
        Me.DiscountAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.DiscountAmount.Border.RightColor = System.Drawing.Color.Black
        Me.DiscountAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.DiscountAmount.Border.TopColor = System.Drawing.Color.Black
        Me.DiscountAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.DiscountAmount.CanShrink = True
        Me.DiscountAmount.DataField = "DiscAmount"
        Me.DiscountAmount.Height = 0.1458333!
        Me.DiscountAmount.Left = 4.895833!
        Me.DiscountAmount.Name = "DiscountAmount"
        Me.DiscountAmount.OutputFormat = resources.GetString("DiscountAmount.OutputFormat")
        Me.DiscountAmount.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.DiscountAmount.Text = Nothing
        Me.DiscountAmount.Top = 0!
        Me.DiscountAmount.Width = 1!
        '
        'OpenAmount
        '
        Me.OpenAmount.Border.BottomColor = System.Drawing.Color.Black
        Me.OpenAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.OpenAmount.Border.LeftColor = System.Drawing.Color.Black
        Me.OpenAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.OpenAmount.Border.RightColor = System.Drawing.Color.Black
        Me.OpenAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.OpenAmount.Border.TopColor = System.Drawing.Color.Black
        Me.OpenAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.OpenAmount.CanShrink = True
        Me.OpenAmount.DataField = "VoucherAmountOpen"
        Me.OpenAmount.Height = 0.1458333!
        Me.OpenAmount.Left = 5.90625!
        Me.OpenAmount.Name = "OpenAmount"
        Me.OpenAmount.OutputFormat = resources.GetString("OpenAmount.OutputFormat")
        Me.OpenAmount.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.OpenAmount.Text = Nothing
        Me.OpenAmount.Top = 0!
        Me.OpenAmount.Width = 1!
        '
        'InvoiceDescription
        '
        Me.InvoiceDescription.Border.BottomColor = System.Drawing.Color.Black
        Me.InvoiceDescription.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.InvoiceDescription.Border.LeftColor = System.Drawing.Color.Black
        Me.InvoiceDescription.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.InvoiceDescription.Border.RightColor = System.Drawing.Color.Black
        Me.InvoiceDescription.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.InvoiceDescription.Border.TopColor = System.Drawing.Color.Black
        Me.InvoiceDescription.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.InvoiceDescription.DataField = "InvoiceDescription"
        Me.InvoiceDescription.Height = 0.146!
        Me.InvoiceDescription.Left = 0.896!
        Me.InvoiceDescription.Name = "InvoiceDescription"
        Me.InvoiceDescription.Style = "ddo-char-set: 1; font-size: 7pt; "
        Me.InvoiceDescription.Text = Nothing
        Me.InvoiceDescription.Top = 0.16675!
        Me.InvoiceDescription.Width = 6.0!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0.25!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TotalAmount, Me.lblTotalAmount})
        Me.ReportFooter.Height = 0.5104167!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'TotalAmount
        '
        Me.TotalAmount.Border.BottomColor = System.Drawing.Color.Black
        Me.TotalAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TotalAmount.Border.LeftColor = System.Drawing.Color.Black
        Me.TotalAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TotalAmount.Border.RightColor = System.Drawing.Color.Black
        Me.TotalAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TotalAmount.Border.TopColor = System.Drawing.Color.Black
        Me.TotalAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.TotalAmount.DataField = "Amount"
        Me.TotalAmount.Height = 0.1458333!
        Me.TotalAmount.Left = 6.364584!
        Me.TotalAmount.Name = "TotalAmount"
        Me.TotalAmount.OutputFormat = resources.GetString("TotalAmount.OutputFormat")
        Me.TotalAmount.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 7pt; vertical-a" & _
            "lign: bottom; "
        Me.TotalAmount.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.TotalAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TotalAmount.Text = Nothing
        Me.TotalAmount.Top = 0.1770833!
        Me.TotalAmount.Width = 1.0!
        '
        'lblTotalAmount
        '
        Me.lblTotalAmount.Border.BottomColor = System.Drawing.Color.Black
        Me.lblTotalAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblTotalAmount.Border.LeftColor = System.Drawing.Color.Black
        Me.lblTotalAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblTotalAmount.Border.RightColor = System.Drawing.Color.Black
        Me.lblTotalAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblTotalAmount.Border.TopColor = System.Drawing.Color.Black
        Me.lblTotalAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblTotalAmount.Height = 0.15625!
        Me.lblTotalAmount.Left = 4.71875!
        Me.lblTotalAmount.Name = "lblTotalAmount"
        Me.lblTotalAmount.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.lblTotalAmount.Text = "Check Amount Total"
        Me.lblTotalAmount.Top = 0.1770833!
        Me.lblTotalAmount.Width = 1.427083!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label6, Me.txtConditions, Me.Field28, Me.Field29, Me.Field30, Me.Field33, Me.TextBox10})
        Me.PageHeader.Height = 0.625!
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
        Me.Label6.Height = 0.25!
        Me.Label6.HyperLink = Nothing
        Me.Label6.Left = 0!
        Me.Label6.Name = "Label6"
        Me.Label6.Style = "font-weight: bold; font-size: 12pt; "
        Me.Label6.Text = "Check Run Proof"
        Me.Label6.Top = 0.02083335!
        Me.Label6.Width = 2.833333!
        '
        'txtConditions
        '
        Me.txtConditions.Border.BottomColor = System.Drawing.Color.Black
        Me.txtConditions.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtConditions.Border.LeftColor = System.Drawing.Color.Black
        Me.txtConditions.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtConditions.Border.RightColor = System.Drawing.Color.Black
        Me.txtConditions.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtConditions.Border.TopColor = System.Drawing.Color.Black
        Me.txtConditions.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.txtConditions.CanShrink = True
        Me.txtConditions.Height = 0.125!
        Me.txtConditions.Left = 3.510417!
        Me.txtConditions.Name = "txtConditions"
        Me.txtConditions.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 7pt; "
        Me.txtConditions.Text = Nothing
        Me.txtConditions.Top = 0.02083335!
        Me.txtConditions.Width = 3.979167!
        '
        'Field28
        '
        Me.Field28.Border.BottomColor = System.Drawing.Color.Black
        Me.Field28.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field28.Border.LeftColor = System.Drawing.Color.Black
        Me.Field28.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field28.Border.RightColor = System.Drawing.Color.Black
        Me.Field28.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field28.Border.TopColor = System.Drawing.Color.Black
        Me.Field28.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field28.Height = 0.15625!
        Me.Field28.Left = 0.06250072!
        Me.Field28.Name = "Field28"
        Me.Field28.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-siz" & _
            "e: 7pt; font-family: Arial; vertical-align: middle; "
        Me.Field28.Text = "Vendor"
        Me.Field28.Top = 0.4375001!
        Me.Field28.Width = 1.833333!
        '
        'Field29
        '
        Me.Field29.Border.BottomColor = System.Drawing.Color.Black
        Me.Field29.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field29.Border.LeftColor = System.Drawing.Color.Black
        Me.Field29.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field29.Border.RightColor = System.Drawing.Color.Black
        Me.Field29.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field29.Border.TopColor = System.Drawing.Color.Black
        Me.Field29.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field29.Height = 0.15625!
        Me.Field29.Left = 1.895834!
        Me.Field29.Name = "Field29"
        Me.Field29.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-siz" & _
            "e: 7pt; font-family: Arial; vertical-align: middle; "
        Me.Field29.Text = "Check Date"
        Me.Field29.Top = 0.4375001!
        Me.Field29.Width = 1.0!
        '
        'Field30
        '
        Me.Field30.Border.BottomColor = System.Drawing.Color.Black
        Me.Field30.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field30.Border.LeftColor = System.Drawing.Color.Black
        Me.Field30.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field30.Border.RightColor = System.Drawing.Color.Black
        Me.Field30.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field30.Border.TopColor = System.Drawing.Color.Black
        Me.Field30.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field30.Height = 0.15625!
        Me.Field30.Left = 6.364584!
        Me.Field30.Name = "Field30"
        Me.Field30.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-siz" & _
            "e: 7pt; font-family: Arial; vertical-align: middle; "
        Me.Field30.Text = "Check Amount"
        Me.Field30.Top = 0.4375001!
        Me.Field30.Width = 1.0!
        '
        'Field33
        '
        Me.Field33.Border.BottomColor = System.Drawing.Color.Black
        Me.Field33.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field33.Border.LeftColor = System.Drawing.Color.Black
        Me.Field33.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field33.Border.RightColor = System.Drawing.Color.Black
        Me.Field33.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field33.Border.TopColor = System.Drawing.Color.Black
        Me.Field33.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field33.Height = 0.15625!
        Me.Field33.Left = 2.895834!
        Me.Field33.Name = "Field33"
        Me.Field33.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-siz" & _
            "e: 7pt; font-family: Arial; vertical-align: middle; "
        Me.Field33.Text = "Address"
        Me.Field33.Top = 0.4375001!
        Me.Field33.Width = 1.854167!
        '
        'TextBox10
        '
        Me.TextBox10.Border.BottomColor = System.Drawing.Color.Black
        Me.TextBox10.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox10.Border.LeftColor = System.Drawing.Color.Black
        Me.TextBox10.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox10.Border.RightColor = System.Drawing.Color.Black
        Me.TextBox10.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox10.Border.TopColor = System.Drawing.Color.Black
        Me.TextBox10.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox10.Height = 0.15625!
        Me.TextBox10.Left = 4.75!
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-siz" & _
            "e: 7pt; font-family: Arial; vertical-align: middle; "
        Me.TextBox10.Text = "Memo"
        Me.TextBox10.Top = 0.4375001!
        Me.TextBox10.Width = 1.614583!
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPageNumber, Me.txtPageCount, Me.Label18, Me.Label19, Me.txtDatePrinted})
        Me.PageFooter.Height = 0.34375!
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
        Me.txtPageNumber.Left = 2.708333!
        Me.txtPageNumber.Name = "txtPageNumber"
        Me.txtPageNumber.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtPageNumber.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtPageNumber.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageNumber.Text = "#"
        Me.txtPageNumber.Top = 0.125!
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
        Me.txtPageCount.Left = 3.427083!
        Me.txtPageCount.Name = "txtPageCount"
        Me.txtPageCount.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
        Me.txtPageCount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageCount.Text = "m"
        Me.txtPageCount.Top = 0.125!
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
        Me.Label18.Left = 2.302083!
        Me.Label18.Name = "Label18"
        Me.Label18.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.Label18.Text = "Page:"
        Me.Label18.Top = 0.125!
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
        Me.Label19.Left = 3.177083!
        Me.Label19.Name = "Label19"
        Me.Label19.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
        Me.Label19.Text = "Of"
        Me.Label19.Top = 0.125!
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
        Me.txtDatePrinted.Left = 4.541667!
        Me.txtDatePrinted.Name = "txtDatePrinted"
        Me.txtDatePrinted.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
        Me.txtDatePrinted.Text = Nothing
        Me.txtDatePrinted.Top = 0.125!
        Me.txtDatePrinted.Width = 2.90625!
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Vendor, Me.CheckDate, Me.Amount, Me.Address, Me.Memo, Me.lblReference, Me.lblInvoiceDate, Me.lblOriginalAmount, Me.lblAmountPaid, Me.lblDiscountAmount, Me.lblOpenAmount})
        Me.GroupHeader1.DataField = "PaymentKey"
        Me.GroupHeader1.Height = 0.4270833!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'Vendor
        '
        Me.Vendor.Border.BottomColor = System.Drawing.Color.Black
        Me.Vendor.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Vendor.Border.LeftColor = System.Drawing.Color.Black
        Me.Vendor.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Vendor.Border.RightColor = System.Drawing.Color.Black
        Me.Vendor.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Vendor.Border.TopColor = System.Drawing.Color.Black
        Me.Vendor.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Vendor.DataField = "VendorID"
        Me.Vendor.Height = 0.1458333!
        Me.Vendor.Left = 0.06250072!
        Me.Vendor.Name = "Vendor"
        Me.Vendor.OutputFormat = resources.GetString("Vendor.OutputFormat")
        Me.Vendor.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 7pt; vertical-ali" & _
            "gn: bottom; "
        Me.Vendor.Text = Nothing
        Me.Vendor.Top = 0.07291666!
        Me.Vendor.Width = 1.833333!
        '
        'CheckDate
        '
        Me.CheckDate.Border.BottomColor = System.Drawing.Color.Black
        Me.CheckDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.CheckDate.Border.LeftColor = System.Drawing.Color.Black
        Me.CheckDate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.CheckDate.Border.RightColor = System.Drawing.Color.Black
        Me.CheckDate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.CheckDate.Border.TopColor = System.Drawing.Color.Black
        Me.CheckDate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.CheckDate.DataField = "PaymentDate"
        Me.CheckDate.Height = 0.1458333!
        Me.CheckDate.Left = 1.895834!
        Me.CheckDate.Name = "CheckDate"
        Me.CheckDate.OutputFormat = resources.GetString("CheckDate.OutputFormat")
        Me.CheckDate.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 7pt; vertical-ali" & _
            "gn: bottom; "
        Me.CheckDate.Text = Nothing
        Me.CheckDate.Top = 0.07291666!
        Me.CheckDate.Width = 1.0!
        '
        'Amount
        '
        Me.Amount.Border.BottomColor = System.Drawing.Color.Black
        Me.Amount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Amount.Border.LeftColor = System.Drawing.Color.Black
        Me.Amount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Amount.Border.RightColor = System.Drawing.Color.Black
        Me.Amount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Amount.Border.TopColor = System.Drawing.Color.Black
        Me.Amount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Amount.DataField = "PaymentAmount"
        Me.Amount.Height = 0.1458333!
        Me.Amount.Left = 6.364584!
        Me.Amount.Name = "Amount"
        Me.Amount.OutputFormat = resources.GetString("Amount.OutputFormat")
        Me.Amount.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 7pt; vertical-a" & _
            "lign: bottom; "
        Me.Amount.Text = Nothing
        Me.Amount.Top = 0.07291666!
        Me.Amount.Width = 1.0!
        '
        'Address
        '
        Me.Address.Border.BottomColor = System.Drawing.Color.Black
        Me.Address.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Address.Border.LeftColor = System.Drawing.Color.Black
        Me.Address.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Address.Border.RightColor = System.Drawing.Color.Black
        Me.Address.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Address.Border.TopColor = System.Drawing.Color.Black
        Me.Address.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Address.DataField = "Address"
        Me.Address.Height = 0.1458333!
        Me.Address.Left = 2.895834!
        Me.Address.Name = "Address"
        Me.Address.OutputFormat = resources.GetString("Address.OutputFormat")
        Me.Address.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 7pt; vertical-ali" & _
            "gn: bottom; "
        Me.Address.Text = Nothing
        Me.Address.Top = 0.07291666!
        Me.Address.Width = 1.854167!
        '
        'Memo
        '
        Me.Memo.Border.BottomColor = System.Drawing.Color.Black
        Me.Memo.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Memo.Border.LeftColor = System.Drawing.Color.Black
        Me.Memo.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Memo.Border.RightColor = System.Drawing.Color.Black
        Me.Memo.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Memo.Border.TopColor = System.Drawing.Color.Black
        Me.Memo.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.Memo.CanShrink = True
        Me.Memo.DataField = "Memo"
        Me.Memo.Height = 0.1458333!
        Me.Memo.Left = 4.75!
        Me.Memo.Name = "Memo"
        Me.Memo.OutputFormat = resources.GetString("Memo.OutputFormat")
        Me.Memo.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 7pt; "
        Me.Memo.Text = Nothing
        Me.Memo.Top = 0.07291666!
        Me.Memo.Width = 1.614583!
        '
        'lblReference
        '
        Me.lblReference.Border.BottomColor = System.Drawing.Color.Black
        Me.lblReference.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblReference.Border.LeftColor = System.Drawing.Color.Black
        Me.lblReference.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblReference.Border.RightColor = System.Drawing.Color.Black
        Me.lblReference.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblReference.Border.TopColor = System.Drawing.Color.Black
        Me.lblReference.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblReference.Height = 0.15625!
        Me.lblReference.Left = 0.8958333!
        Me.lblReference.Name = "lblReference"
        Me.lblReference.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-siz" & _
            "e: 7pt; font-family: Arial; vertical-align: middle; "
        Me.lblReference.Text = "Reference"
        Me.lblReference.Top = 0.2604167!
        Me.lblReference.Width = 1.0!
        '
        'lblInvoiceDate
        '
        Me.lblInvoiceDate.Border.BottomColor = System.Drawing.Color.Black
        Me.lblInvoiceDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblInvoiceDate.Border.LeftColor = System.Drawing.Color.Black
        Me.lblInvoiceDate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblInvoiceDate.Border.RightColor = System.Drawing.Color.Black
        Me.lblInvoiceDate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblInvoiceDate.Border.TopColor = System.Drawing.Color.Black
        Me.lblInvoiceDate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblInvoiceDate.Height = 0.15625!
        Me.lblInvoiceDate.Left = 1.895833!
        Me.lblInvoiceDate.Name = "lblInvoiceDate"
        Me.lblInvoiceDate.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-siz" & _
            "e: 7pt; font-family: Arial; vertical-align: middle; "
        Me.lblInvoiceDate.Text = "Invoice Date"
        Me.lblInvoiceDate.Top = 0.2604167!
        Me.lblInvoiceDate.Width = 1.0!
        '
        'lblOriginalAmount
        '
        Me.lblOriginalAmount.Border.BottomColor = System.Drawing.Color.Black
        Me.lblOriginalAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblOriginalAmount.Border.LeftColor = System.Drawing.Color.Black
        Me.lblOriginalAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblOriginalAmount.Border.RightColor = System.Drawing.Color.Black
        Me.lblOriginalAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblOriginalAmount.Border.TopColor = System.Drawing.Color.Black
        Me.lblOriginalAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblOriginalAmount.Height = 0.15625!
        Me.lblOriginalAmount.Left = 2.895833!
        Me.lblOriginalAmount.Name = "lblOriginalAmount"
        Me.lblOriginalAmount.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-siz" & _
            "e: 7pt; font-family: Arial; vertical-align: middle; "
        Me.lblOriginalAmount.Text = "Original Amount"
        Me.lblOriginalAmount.Top = 0.2604167!
        Me.lblOriginalAmount.Width = 1.0!
        '
        'lblAmountPaid
        '
        Me.lblAmountPaid.Border.BottomColor = System.Drawing.Color.Black
        Me.lblAmountPaid.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblAmountPaid.Border.LeftColor = System.Drawing.Color.Black
        Me.lblAmountPaid.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblAmountPaid.Border.RightColor = System.Drawing.Color.Black
        Me.lblAmountPaid.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblAmountPaid.Border.TopColor = System.Drawing.Color.Black
        Me.lblAmountPaid.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblAmountPaid.Height = 0.15625!
        Me.lblAmountPaid.Left = 3.895833!
        Me.lblAmountPaid.Name = "lblAmountPaid"
        Me.lblAmountPaid.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-siz" & _
            "e: 7pt; font-family: Arial; vertical-align: middle; "
        Me.lblAmountPaid.Text = "Amount Paid"
        Me.lblAmountPaid.Top = 0.2604167!
        Me.lblAmountPaid.Width = 1.0!
        '
        'lblDiscountAmount
        '
        Me.lblDiscountAmount.Border.BottomColor = System.Drawing.Color.Black
        Me.lblDiscountAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblDiscountAmount.Border.LeftColor = System.Drawing.Color.Black
        Me.lblDiscountAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblDiscountAmount.Border.RightColor = System.Drawing.Color.Black
        Me.lblDiscountAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblDiscountAmount.Border.TopColor = System.Drawing.Color.Black
        Me.lblDiscountAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblDiscountAmount.Height = 0.15625!
        Me.lblDiscountAmount.Left = 4.895833!
        Me.lblDiscountAmount.Name = "lblDiscountAmount"
        Me.lblDiscountAmount.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-siz" & _
            "e: 7pt; font-family: Arial; vertical-align: middle; "
        Me.lblDiscountAmount.Text = "Discount Amount"
        Me.lblDiscountAmount.Top = 0.2604167!
        Me.lblDiscountAmount.Width = 1.0!
        '
        'lblOpenAmount
        '
        Me.lblOpenAmount.Border.BottomColor = System.Drawing.Color.Black
        Me.lblOpenAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblOpenAmount.Border.LeftColor = System.Drawing.Color.Black
        Me.lblOpenAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblOpenAmount.Border.RightColor = System.Drawing.Color.Black
        Me.lblOpenAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblOpenAmount.Border.TopColor = System.Drawing.Color.Black
        Me.lblOpenAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
        Me.lblOpenAmount.Height = 0.15625!
        Me.lblOpenAmount.Left = 5.90625!
        Me.lblOpenAmount.Name = "lblOpenAmount"
        Me.lblOpenAmount.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-siz" & _
            "e: 7pt; font-family: Arial; vertical-align: middle; "
        Me.lblOpenAmount.Text = "Open Amount"
        Me.lblOpenAmount.Top = 0.2604167!
        Me.lblOpenAmount.Width = 1.0!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Height = 0.0!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'rptCheckRunProof
        '
        Me.MasterReport = False
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.5!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; f" & _
                    "ont-size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: b" & _
                    "old; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; f" & _
                    "ont-size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
        CType(Me.Reference, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InvoiceDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OriginalAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AmountPaid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DiscountAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OpenAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InvoiceDescription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TotalAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTotalAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field28, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field29, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field30, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field33, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Vendor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CheckDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Amount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Address, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Memo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblReference, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblInvoiceDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblOriginalAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblAmountPaid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblDiscountAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblOpenAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

End Class
End Namespace
