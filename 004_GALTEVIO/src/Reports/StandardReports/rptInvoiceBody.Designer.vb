Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Namespace Reports.StandardReports
Partial Public Class rptInvoiceBody
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptInvoiceBody))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.srDetail = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.lblNoLines = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.lblPage2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblPage4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblPage1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblPage3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.InvoiceHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtBillingAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Image1 = New GrapeCity.ActiveReports.SectionReportModel.Picture()
        Me.InvoiceNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.InvoiceDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.DueDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TermsDescription = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblInvoiceNumber = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblInvoiceDate = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblDueDate = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblTerms = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblInvoiceHeading = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.InvoiceFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.lblInvoiceSubtotal = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblAppliedPayments = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtBilledAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPaymentAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblAdvBilling = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtDiscountAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblAmountDue = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtAmountDue = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtInvoiceBilledTimeAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtInvoiceBilledExpenseAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesTaxDescription1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesTaxAmount1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblInvoiceTotal = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtInvoiceTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtFooterComment = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblSalesTaxSubtotal = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtSalesTaxSubtotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblSalesTaxSubtotal2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtSalesTaxSubtotal2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesTaxDescription2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesTaxAmount2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.srOtherTaxes = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.lblPriorInvoices = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtPriorInvoices = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblBilledToDate = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtBilledToDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblTotalEstimate = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtTotalEstimate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblToBill = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtToBill = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblAdvBillingTaxes = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtDiscountAmountTaxes = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.HeaderComment = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblCustom3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCustom3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblCustom4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCustom4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblCustom5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCustom5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblCustom6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCustom6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblCustom7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCustom7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblCustom8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCustom8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblCustom9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCustom9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblCustom10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCustom10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblCustom1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCustom1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblCustom2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCustom2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtProjectLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAELabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtProject = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAE = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtClientProject = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtClientProjectLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.CFSubReport = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.txtProjectDescription = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblProjectDescription = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtProductNameLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDivisionNameLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtProductName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDivisionName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.CFSubReportComp = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.txtCampaignNameLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCampaignName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPMLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPM = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtClientCampaignNumberLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtClientCampaignNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.lblDescription = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblQuantity = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblUnitAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblTotalAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line5 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        CType(Me.lblNoLines, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPage2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPage4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPage1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPage3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBillingAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InvoiceNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InvoiceDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DueDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TermsDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblInvoiceNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblInvoiceDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblDueDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTerms, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblInvoiceHeading, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblInvoiceSubtotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblAppliedPayments, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBilledAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPaymentAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblAdvBilling, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDiscountAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblAmountDue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAmountDue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInvoiceBilledTimeAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInvoiceBilledExpenseAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTaxDescription1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTaxAmount1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblInvoiceTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInvoiceTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFooterComment, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblSalesTaxSubtotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTaxSubtotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblSalesTaxSubtotal2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTaxSubtotal2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTaxDescription2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTaxAmount2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPriorInvoices, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPriorInvoices, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblBilledToDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBilledToDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTotalEstimate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalEstimate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblToBill, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtToBill, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblAdvBillingTaxes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDiscountAmountTaxes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.HeaderComment, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblCustom3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCustom3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblCustom4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCustom4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblCustom5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCustom5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblCustom6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCustom6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblCustom7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCustom7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblCustom8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCustom8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblCustom9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCustom9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblCustom10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCustom10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblCustom1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCustom1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblCustom2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCustom2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProjectLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAELabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProject, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAE, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClientProject, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClientProjectLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProjectDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblProjectDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProductNameLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDivisionNameLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProductName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDivisionName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCampaignNameLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCampaignName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPMLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPM, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClientCampaignNumberLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClientCampaignNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblQuantity, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblUnitAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTotalAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.srDetail, Me.lblNoLines})
        Me.Detail.Height = 0.2076389!
        Me.Detail.Name = "Detail"
        '
        'srDetail
        '
        Me.srDetail.CloseBorder = False
        Me.srDetail.Height = 0.1875!
        Me.srDetail.Left = 0!
        Me.srDetail.Name = "srDetail"
        Me.srDetail.Report = Nothing
        Me.srDetail.Top = 0!
        Me.srDetail.Width = 7.510417!
        '
        'lblNoLines
        '
        Me.lblNoLines.ClassName = "DetailLine"
        Me.lblNoLines.Height = 0.2!
        Me.lblNoLines.HyperLink = Nothing
        Me.lblNoLines.Left = 0.02083349!
        Me.lblNoLines.Name = "lblNoLines"
        Me.lblNoLines.Style = ""
        Me.lblNoLines.Text = "No Line Items"
        Me.lblNoLines.Top = 0!
        Me.lblNoLines.Width = 2.614583!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Height = 0!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'PageHeader
        '
        Me.PageHeader.Height = 0!
        Me.PageHeader.Name = "PageHeader"
        '
        'PageFooter
        '
        Me.PageFooter.CanShrink = True
        Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblPage2, Me.lblPage4, Me.lblPage1, Me.lblPage3})
        Me.PageFooter.Height = 0.2286667!
        Me.PageFooter.Name = "PageFooter"
        '
        'lblPage2
        '
        Me.lblPage2.ClassName = "Footer"
        Me.lblPage2.Height = 0.156!
        Me.lblPage2.Left = 0.437!
        Me.lblPage2.Name = "lblPage2"
        Me.lblPage2.Style = "font-size: 8pt; text-align: right; vertical-align: top"
        Me.lblPage2.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.lblPage2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.lblPage2.Text = Nothing
        Me.lblPage2.Top = 0.031!
        Me.lblPage2.Width = 0.125!
        '
        'lblPage4
        '
        Me.lblPage4.ClassName = "Footer"
        Me.lblPage4.Height = 0.156!
        Me.lblPage4.Left = 0.7500001!
        Me.lblPage4.Name = "lblPage4"
        Me.lblPage4.Style = "font-size: 8pt; vertical-align: top"
        Me.lblPage4.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.lblPage4.Text = Nothing
        Me.lblPage4.Top = 0.031!
        Me.lblPage4.Width = 0.437!
        '
        'lblPage1
        '
        Me.lblPage1.ClassName = "Footer"
        Me.lblPage1.Height = 0.15575!
        Me.lblPage1.HyperLink = Nothing
        Me.lblPage1.Left = 0.0625!
        Me.lblPage1.Name = "lblPage1"
        Me.lblPage1.Style = "font-size: 8pt; text-align: right; vertical-align: top"
        Me.lblPage1.Text = "Page:"
        Me.lblPage1.Top = 0.03125!
        Me.lblPage1.Width = 0.3745!
        '
        'lblPage3
        '
        Me.lblPage3.ClassName = "Footer"
        Me.lblPage3.Height = 0.156!
        Me.lblPage3.HyperLink = Nothing
        Me.lblPage3.Left = 0.5620001!
        Me.lblPage3.Name = "lblPage3"
        Me.lblPage3.Style = "font-size: 8pt; text-align: center; vertical-align: top"
        Me.lblPage3.Text = "of"
        Me.lblPage3.Top = 0.031!
        Me.lblPage3.Width = 0.1875!
        '
        'InvoiceHeader
        '
        Me.InvoiceHeader.CanShrink = True
        Me.InvoiceHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtAddress, Me.txtBillingAddress, Me.Image1, Me.InvoiceNumber, Me.InvoiceDate, Me.DueDate, Me.TermsDescription, Me.lblInvoiceNumber, Me.lblInvoiceDate, Me.lblDueDate, Me.lblTerms, Me.lblInvoiceHeading})
        Me.InvoiceHeader.DataField = "InvoiceKey"
        Me.InvoiceHeader.Height = 2.322917!
        Me.InvoiceHeader.Name = "InvoiceHeader"
        '
        'txtAddress
        '
        Me.txtAddress.CanShrink = True
        Me.txtAddress.ClassName = "Address"
        Me.txtAddress.Height = 0.875!
        Me.txtAddress.Left = 4.927083!
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.Style = "text-align: left"
        Me.txtAddress.Text = Nothing
        Me.txtAddress.Top = 0.34375!
        Me.txtAddress.Width = 2.5!
        '
        'txtBillingAddress
        '
        Me.txtBillingAddress.CanShrink = True
        Me.txtBillingAddress.ClassName = "Address"
        Me.txtBillingAddress.Height = 0.96875!
        Me.txtBillingAddress.Left = 0!
        Me.txtBillingAddress.Name = "txtBillingAddress"
        Me.txtBillingAddress.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 0, 0, 10)
        Me.txtBillingAddress.Text = Nothing
        Me.txtBillingAddress.Top = 1.28125!
        Me.txtBillingAddress.Width = 4.25!
        '
        'Image1
        '
        Me.Image1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Image1.Height = 0.875!
        Me.Image1.HyperLink = Nothing
        Me.Image1.ImageBytes = Nothing
        Me.Image1.Left = 0!
        Me.Image1.LineColor = System.Drawing.Color.Black
        Me.Image1.LineWeight = 1.0!
        Me.Image1.Name = "Image1"
        Me.Image1.PictureAlignment = GrapeCity.ActiveReports.SectionReportModel.PictureAlignment.TopLeft
        Me.Image1.SizeMode = GrapeCity.ActiveReports.SectionReportModel.SizeModes.Zoom
        Me.Image1.Top = 0!
        Me.Image1.Width = 4.4375!
        '
        'InvoiceNumber
        '
        Me.InvoiceNumber.ClassName = "Header"
        Me.InvoiceNumber.Height = 0.1875!
        Me.InvoiceNumber.Left = 5.25!
        Me.InvoiceNumber.Name = "InvoiceNumber"
        Me.InvoiceNumber.Style = "text-align: left; vertical-align: middle"
        Me.InvoiceNumber.Text = Nothing
        Me.InvoiceNumber.Top = 1.354!
        Me.InvoiceNumber.Width = 1.46875!
        '
        'InvoiceDate
        '
        Me.InvoiceDate.ClassName = "Header"
        Me.InvoiceDate.Height = 0.1875!
        Me.InvoiceDate.Left = 5.25!
        Me.InvoiceDate.Name = "InvoiceDate"
        Me.InvoiceDate.OutputFormat = "d"
        Me.InvoiceDate.Style = "text-align: left; vertical-align: middle"
        Me.InvoiceDate.Text = Nothing
        Me.InvoiceDate.Top = 1.573!
        Me.InvoiceDate.Width = 1.458333!
        '
        'DueDate
        '
        Me.DueDate.ClassName = "Header"
        Me.DueDate.Height = 0.1875!
        Me.DueDate.Left = 5.25!
        Me.DueDate.Name = "DueDate"
        Me.DueDate.OutputFormat = "d"
        Me.DueDate.Style = "text-align: left; vertical-align: middle"
        Me.DueDate.Text = Nothing
        Me.DueDate.Top = 1.792!
        Me.DueDate.Width = 1.447917!
        '
        'TermsDescription
        '
        Me.TermsDescription.ClassName = "Header"
        Me.TermsDescription.Height = 0.1875!
        Me.TermsDescription.Left = 5.25!
        Me.TermsDescription.Name = "TermsDescription"
        Me.TermsDescription.Style = "text-align: left; vertical-align: middle"
        Me.TermsDescription.Text = Nothing
        Me.TermsDescription.Top = 2.01!
        Me.TermsDescription.Width = 1.447917!
        '
        'lblInvoiceNumber
        '
        Me.lblInvoiceNumber.ClassName = "Header"
        Me.lblInvoiceNumber.Height = 0.1875!
        Me.lblInvoiceNumber.HyperLink = Nothing
        Me.lblInvoiceNumber.Left = 4.25!
        Me.lblInvoiceNumber.Name = "lblInvoiceNumber"
        Me.lblInvoiceNumber.Style = "text-align: left; vertical-align: middle"
        Me.lblInvoiceNumber.Text = "Invoice #"
        Me.lblInvoiceNumber.Top = 1.354167!
        Me.lblInvoiceNumber.Width = 1!
        '
        'lblInvoiceDate
        '
        Me.lblInvoiceDate.ClassName = "Header"
        Me.lblInvoiceDate.Height = 0.1875!
        Me.lblInvoiceDate.HyperLink = Nothing
        Me.lblInvoiceDate.Left = 4.25!
        Me.lblInvoiceDate.Name = "lblInvoiceDate"
        Me.lblInvoiceDate.Style = "text-align: left; vertical-align: middle"
        Me.lblInvoiceDate.Text = "Invoice Date"
        Me.lblInvoiceDate.Top = 1.572917!
        Me.lblInvoiceDate.Width = 1!
        '
        'lblDueDate
        '
        Me.lblDueDate.ClassName = "Header"
        Me.lblDueDate.Height = 0.1875!
        Me.lblDueDate.HyperLink = Nothing
        Me.lblDueDate.Left = 4.25!
        Me.lblDueDate.Name = "lblDueDate"
        Me.lblDueDate.Style = "text-align: left; vertical-align: middle"
        Me.lblDueDate.Text = "Due Date"
        Me.lblDueDate.Top = 1.791667!
        Me.lblDueDate.Width = 1!
        '
        'lblTerms
        '
        Me.lblTerms.ClassName = "Header"
        Me.lblTerms.Height = 0.1875!
        Me.lblTerms.HyperLink = Nothing
        Me.lblTerms.Left = 4.25!
        Me.lblTerms.Name = "lblTerms"
        Me.lblTerms.Style = "text-align: left; vertical-align: middle"
        Me.lblTerms.Text = "Terms"
        Me.lblTerms.Top = 2.010417!
        Me.lblTerms.Width = 1!
        '
        'lblInvoiceHeading
        '
        Me.lblInvoiceHeading.ClassName = "Label"
        Me.lblInvoiceHeading.Height = 0.3125!
        Me.lblInvoiceHeading.Left = 4.942708!
        Me.lblInvoiceHeading.Name = "lblInvoiceHeading"
        Me.lblInvoiceHeading.Style = "background-color: rgb(255,255,255); font-size: 14pt; font-weight: bold; text-alig" &
    "n: left"
        Me.lblInvoiceHeading.Text = " Invoice"
        Me.lblInvoiceHeading.Top = 0!
        Me.lblInvoiceHeading.Width = 2.505208!
        '
        'InvoiceFooter
        '
        Me.InvoiceFooter.CanShrink = True
        Me.InvoiceFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblInvoiceSubtotal, Me.lblAppliedPayments, Me.txtBilledAmount, Me.txtPaymentAmount, Me.lblAdvBilling, Me.txtDiscountAmount, Me.lblAmountDue, Me.txtAmountDue, Me.txtInvoiceBilledTimeAmount, Me.txtInvoiceBilledExpenseAmount, Me.txtSalesTaxDescription1, Me.txtSalesTaxAmount1, Me.lblInvoiceTotal, Me.txtInvoiceTotal, Me.txtFooterComment, Me.lblSalesTaxSubtotal, Me.txtSalesTaxSubtotal, Me.lblSalesTaxSubtotal2, Me.txtSalesTaxSubtotal2, Me.txtSalesTaxDescription2, Me.txtSalesTaxAmount2, Me.srOtherTaxes, Me.lblPriorInvoices, Me.txtPriorInvoices, Me.lblBilledToDate, Me.txtBilledToDate, Me.lblTotalEstimate, Me.txtTotalEstimate, Me.lblToBill, Me.txtToBill, Me.lblAdvBillingTaxes, Me.txtDiscountAmountTaxes})
        Me.InvoiceFooter.Height = 3.145834!
        Me.InvoiceFooter.KeepTogether = True
        Me.InvoiceFooter.Name = "InvoiceFooter"
        Me.InvoiceFooter.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
        '
        'lblInvoiceSubtotal
        '
        Me.lblInvoiceSubtotal.ClassName = "DetailLine"
        Me.lblInvoiceSubtotal.Height = 0.1875!
        Me.lblInvoiceSubtotal.HyperLink = Nothing
        Me.lblInvoiceSubtotal.Left = 2.984375!
        Me.lblInvoiceSubtotal.Name = "lblInvoiceSubtotal"
        Me.lblInvoiceSubtotal.Style = "text-align: right"
        Me.lblInvoiceSubtotal.Text = "Invoice Subtotal"
        Me.lblInvoiceSubtotal.Top = 0.04166667!
        Me.lblInvoiceSubtotal.Width = 3.203125!
        '
        'lblAppliedPayments
        '
        Me.lblAppliedPayments.ClassName = "DetailLine"
        Me.lblAppliedPayments.Height = 0.1875!
        Me.lblAppliedPayments.HyperLink = Nothing
        Me.lblAppliedPayments.Left = 2.984375!
        Me.lblAppliedPayments.Name = "lblAppliedPayments"
        Me.lblAppliedPayments.Style = "text-align: right"
        Me.lblAppliedPayments.Text = "Less Applied Payments"
        Me.lblAppliedPayments.Top = 1.270833!
        Me.lblAppliedPayments.Width = 3.203125!
        '
        'txtBilledAmount
        '
        Me.txtBilledAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtBilledAmount.ClassName = "DetailLine"
        Me.txtBilledAmount.DataField = "TotalNonTaxAmount"
        Me.txtBilledAmount.Height = 0.1875!
        Me.txtBilledAmount.Left = 6.260417!
        Me.txtBilledAmount.Name = "txtBilledAmount"
        Me.txtBilledAmount.OutputFormat = "c"
        Me.txtBilledAmount.Style = "text-align: right"
        Me.txtBilledAmount.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtBilledAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageTotal
        Me.txtBilledAmount.Text = Nothing
        Me.txtBilledAmount.Top = 0.05208349!
        Me.txtBilledAmount.Width = 1!
        '
        'txtPaymentAmount
        '
        Me.txtPaymentAmount.ClassName = "DetailLine"
        Me.txtPaymentAmount.DataField = "PaymentAmount"
        Me.txtPaymentAmount.Height = 0.1875!
        Me.txtPaymentAmount.Left = 6.260417!
        Me.txtPaymentAmount.Name = "txtPaymentAmount"
        Me.txtPaymentAmount.OutputFormat = "c"
        Me.txtPaymentAmount.Style = "text-align: right"
        Me.txtPaymentAmount.Text = Nothing
        Me.txtPaymentAmount.Top = 1.28125!
        Me.txtPaymentAmount.Width = 1!
        '
        'lblAdvBilling
        '
        Me.lblAdvBilling.ClassName = "DetailLine"
        Me.lblAdvBilling.Height = 0.1875!
        Me.lblAdvBilling.HyperLink = Nothing
        Me.lblAdvBilling.Left = 2.984375!
        Me.lblAdvBilling.Name = "lblAdvBilling"
        Me.lblAdvBilling.Style = "text-align: right"
        Me.lblAdvBilling.Text = "Less Advance Billings"
        Me.lblAdvBilling.Top = 1.458333!
        Me.lblAdvBilling.Width = 3.203125!
        '
        'txtDiscountAmount
        '
        Me.txtDiscountAmount.ClassName = "DetailLine"
        Me.txtDiscountAmount.DataField = "RetainerAmountSales"
        Me.txtDiscountAmount.Height = 0.1875!
        Me.txtDiscountAmount.Left = 6.260417!
        Me.txtDiscountAmount.Name = "txtDiscountAmount"
        Me.txtDiscountAmount.OutputFormat = "c"
        Me.txtDiscountAmount.Style = "text-align: right"
        Me.txtDiscountAmount.Text = Nothing
        Me.txtDiscountAmount.Top = 1.46875!
        Me.txtDiscountAmount.Width = 1!
        '
        'lblAmountDue
        '
        Me.lblAmountDue.ClassName = "DetailLine"
        Me.lblAmountDue.Height = 0.1875!
        Me.lblAmountDue.HyperLink = Nothing
        Me.lblAmountDue.Left = 2.984!
        Me.lblAmountDue.Name = "lblAmountDue"
        Me.lblAmountDue.Style = "text-align: right"
        Me.lblAmountDue.Text = "Amount Due"
        Me.lblAmountDue.Top = 1.836!
        Me.lblAmountDue.Width = 3.203125!
        '
        'txtAmountDue
        '
        Me.txtAmountDue.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAmountDue.ClassName = "DetailLine"
        Me.txtAmountDue.Height = 0.1875!
        Me.txtAmountDue.Left = 6.26!
        Me.txtAmountDue.Name = "txtAmountDue"
        Me.txtAmountDue.OutputFormat = "c"
        Me.txtAmountDue.Style = "text-align: right"
        Me.txtAmountDue.Text = Nothing
        Me.txtAmountDue.Top = 1.857!
        Me.txtAmountDue.Width = 1!
        '
        'txtInvoiceBilledTimeAmount
        '
        Me.txtInvoiceBilledTimeAmount.DataField = "InvoiceBilledTimeAmount"
        Me.txtInvoiceBilledTimeAmount.Height = 0.0625!
        Me.txtInvoiceBilledTimeAmount.Left = 0.09895834!
        Me.txtInvoiceBilledTimeAmount.Name = "txtInvoiceBilledTimeAmount"
        Me.txtInvoiceBilledTimeAmount.OutputFormat = "#,##0.00"
        Me.txtInvoiceBilledTimeAmount.Style = "font-size: 8pt; text-align: right"
        Me.txtInvoiceBilledTimeAmount.Text = Nothing
        Me.txtInvoiceBilledTimeAmount.Top = 0!
        Me.txtInvoiceBilledTimeAmount.Visible = False
        Me.txtInvoiceBilledTimeAmount.Width = 0.1875!
        '
        'txtInvoiceBilledExpenseAmount
        '
        Me.txtInvoiceBilledExpenseAmount.DataField = "InvoiceBilledExpenseAmount"
        Me.txtInvoiceBilledExpenseAmount.Height = 0.0625!
        Me.txtInvoiceBilledExpenseAmount.Left = 0.3489583!
        Me.txtInvoiceBilledExpenseAmount.Name = "txtInvoiceBilledExpenseAmount"
        Me.txtInvoiceBilledExpenseAmount.OutputFormat = "#,##0.00"
        Me.txtInvoiceBilledExpenseAmount.Style = "font-size: 8pt; text-align: right"
        Me.txtInvoiceBilledExpenseAmount.Text = Nothing
        Me.txtInvoiceBilledExpenseAmount.Top = 0!
        Me.txtInvoiceBilledExpenseAmount.Visible = False
        Me.txtInvoiceBilledExpenseAmount.Width = 0.1875!
        '
        'txtSalesTaxDescription1
        '
        Me.txtSalesTaxDescription1.ClassName = "DetailLine"
        Me.txtSalesTaxDescription1.DataField = "SalesTaxDescription"
        Me.txtSalesTaxDescription1.Height = 0.1875!
        Me.txtSalesTaxDescription1.Left = 2.984375!
        Me.txtSalesTaxDescription1.Name = "txtSalesTaxDescription1"
        Me.txtSalesTaxDescription1.Style = "text-align: right"
        Me.txtSalesTaxDescription1.Text = "Sales Tax"
        Me.txtSalesTaxDescription1.Top = 0.2291667!
        Me.txtSalesTaxDescription1.Width = 3.203125!
        '
        'txtSalesTaxAmount1
        '
        Me.txtSalesTaxAmount1.ClassName = "DetailLine"
        Me.txtSalesTaxAmount1.DataField = "SalesTax1Amount"
        Me.txtSalesTaxAmount1.Height = 0.1875!
        Me.txtSalesTaxAmount1.Left = 6.260417!
        Me.txtSalesTaxAmount1.Name = "txtSalesTaxAmount1"
        Me.txtSalesTaxAmount1.OutputFormat = "c"
        Me.txtSalesTaxAmount1.Style = "text-align: right"
        Me.txtSalesTaxAmount1.Text = Nothing
        Me.txtSalesTaxAmount1.Top = 0.2395835!
        Me.txtSalesTaxAmount1.Width = 1!
        '
        'lblInvoiceTotal
        '
        Me.lblInvoiceTotal.ClassName = "DetailLine"
        Me.lblInvoiceTotal.Height = 0.1875!
        Me.lblInvoiceTotal.HyperLink = Nothing
        Me.lblInvoiceTotal.Left = 2.984375!
        Me.lblInvoiceTotal.Name = "lblInvoiceTotal"
        Me.lblInvoiceTotal.Style = "text-align: right"
        Me.lblInvoiceTotal.Text = "Invoice Total"
        Me.lblInvoiceTotal.Top = 1.083333!
        Me.lblInvoiceTotal.Width = 3.203125!
        '
        'txtInvoiceTotal
        '
        Me.txtInvoiceTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtInvoiceTotal.CanShrink = True
        Me.txtInvoiceTotal.ClassName = "DetailLine"
        Me.txtInvoiceTotal.DataField = "InvoiceTotalAmount"
        Me.txtInvoiceTotal.Height = 0.1875!
        Me.txtInvoiceTotal.Left = 6.260417!
        Me.txtInvoiceTotal.Name = "txtInvoiceTotal"
        Me.txtInvoiceTotal.OutputFormat = "c"
        Me.txtInvoiceTotal.Style = "text-align: right"
        Me.txtInvoiceTotal.Text = Nothing
        Me.txtInvoiceTotal.Top = 1.09375!
        Me.txtInvoiceTotal.Width = 1!
        '
        'txtFooterComment
        '
        Me.txtFooterComment.CanShrink = True
        Me.txtFooterComment.ClassName = "Footer"
        Me.txtFooterComment.Height = 0.09375!
        Me.txtFooterComment.Left = 0.031!
        Me.txtFooterComment.Name = "txtFooterComment"
        Me.txtFooterComment.Text = Nothing
        Me.txtFooterComment.Top = 2.983!
        Me.txtFooterComment.Width = 7.40625!
        '
        'lblSalesTaxSubtotal
        '
        Me.lblSalesTaxSubtotal.ClassName = "DetailLine"
        Me.lblSalesTaxSubtotal.Height = 0.1875!
        Me.lblSalesTaxSubtotal.HyperLink = Nothing
        Me.lblSalesTaxSubtotal.Left = 2.984375!
        Me.lblSalesTaxSubtotal.Name = "lblSalesTaxSubtotal"
        Me.lblSalesTaxSubtotal.Style = "text-align: right"
        Me.lblSalesTaxSubtotal.Text = "Invoice Subtotal"
        Me.lblSalesTaxSubtotal.Top = 0.4166667!
        Me.lblSalesTaxSubtotal.Width = 3.203125!
        '
        'txtSalesTaxSubtotal
        '
        Me.txtSalesTaxSubtotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtSalesTaxSubtotal.ClassName = "DetailLine"
        Me.txtSalesTaxSubtotal.DataField = "TotalNonTaxAmount"
        Me.txtSalesTaxSubtotal.Height = 0.1875!
        Me.txtSalesTaxSubtotal.Left = 6.260417!
        Me.txtSalesTaxSubtotal.Name = "txtSalesTaxSubtotal"
        Me.txtSalesTaxSubtotal.OutputFormat = "c"
        Me.txtSalesTaxSubtotal.Style = "text-align: right"
        Me.txtSalesTaxSubtotal.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtSalesTaxSubtotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageTotal
        Me.txtSalesTaxSubtotal.Text = Nothing
        Me.txtSalesTaxSubtotal.Top = 0.4270835!
        Me.txtSalesTaxSubtotal.Width = 1!
        '
        'lblSalesTaxSubtotal2
        '
        Me.lblSalesTaxSubtotal2.ClassName = "DetailLine"
        Me.lblSalesTaxSubtotal2.Height = 0.1875!
        Me.lblSalesTaxSubtotal2.HyperLink = Nothing
        Me.lblSalesTaxSubtotal2.Left = 2.984375!
        Me.lblSalesTaxSubtotal2.Name = "lblSalesTaxSubtotal2"
        Me.lblSalesTaxSubtotal2.Style = "text-align: right"
        Me.lblSalesTaxSubtotal2.Text = "Invoice Subtotal"
        Me.lblSalesTaxSubtotal2.Top = 0.7916667!
        Me.lblSalesTaxSubtotal2.Width = 3.203125!
        '
        'txtSalesTaxSubtotal2
        '
        Me.txtSalesTaxSubtotal2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtSalesTaxSubtotal2.ClassName = "DetailLine"
        Me.txtSalesTaxSubtotal2.DataField = "TotalNonTaxAmount"
        Me.txtSalesTaxSubtotal2.Height = 0.1875!
        Me.txtSalesTaxSubtotal2.Left = 6.260417!
        Me.txtSalesTaxSubtotal2.Name = "txtSalesTaxSubtotal2"
        Me.txtSalesTaxSubtotal2.OutputFormat = "c"
        Me.txtSalesTaxSubtotal2.Style = "text-align: right"
        Me.txtSalesTaxSubtotal2.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtSalesTaxSubtotal2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageTotal
        Me.txtSalesTaxSubtotal2.Text = Nothing
        Me.txtSalesTaxSubtotal2.Top = 0.90625!
        Me.txtSalesTaxSubtotal2.Width = 1!
        '
        'txtSalesTaxDescription2
        '
        Me.txtSalesTaxDescription2.ClassName = "DetailLine"
        Me.txtSalesTaxDescription2.DataField = "SalesTax2Description"
        Me.txtSalesTaxDescription2.Height = 0.1875!
        Me.txtSalesTaxDescription2.Left = 2.984375!
        Me.txtSalesTaxDescription2.Name = "txtSalesTaxDescription2"
        Me.txtSalesTaxDescription2.Style = "text-align: right"
        Me.txtSalesTaxDescription2.Text = "SalesTaxDescription"
        Me.txtSalesTaxDescription2.Top = 0.6041666!
        Me.txtSalesTaxDescription2.Width = 3.203125!
        '
        'txtSalesTaxAmount2
        '
        Me.txtSalesTaxAmount2.ClassName = "DetailLine"
        Me.txtSalesTaxAmount2.DataField = "SalesTax2Amount"
        Me.txtSalesTaxAmount2.Height = 0.1875!
        Me.txtSalesTaxAmount2.Left = 6.260417!
        Me.txtSalesTaxAmount2.Name = "txtSalesTaxAmount2"
        Me.txtSalesTaxAmount2.OutputFormat = "c"
        Me.txtSalesTaxAmount2.Style = "text-align: right"
        Me.txtSalesTaxAmount2.Text = Nothing
        Me.txtSalesTaxAmount2.Top = 0.6145834!
        Me.txtSalesTaxAmount2.Width = 1!
        '
        'srOtherTaxes
        '
        Me.srOtherTaxes.CloseBorder = False
        Me.srOtherTaxes.Height = 0.1041667!
        Me.srOtherTaxes.Left = 0!
        Me.srOtherTaxes.Name = "srOtherTaxes"
        Me.srOtherTaxes.Report = Nothing
        Me.srOtherTaxes.Top = 0.9791667!
        Me.srOtherTaxes.Width = 7.510417!
        '
        'lblPriorInvoices
        '
        Me.lblPriorInvoices.ClassName = "DetailLine"
        Me.lblPriorInvoices.Height = 0.1875!
        Me.lblPriorInvoices.HyperLink = Nothing
        Me.lblPriorInvoices.Left = 2.968375!
        Me.lblPriorInvoices.Name = "lblPriorInvoices"
        Me.lblPriorInvoices.Style = "text-align: right"
        Me.lblPriorInvoices.Text = "Prior Invoices"
        Me.lblPriorInvoices.Top = 2.210167!
        Me.lblPriorInvoices.Width = 3.21875!
        '
        'txtPriorInvoices
        '
        Me.txtPriorInvoices.ClassName = "DetailLine"
        Me.txtPriorInvoices.Height = 0.1875!
        Me.txtPriorInvoices.Left = 6.26!
        Me.txtPriorInvoices.Name = "txtPriorInvoices"
        Me.txtPriorInvoices.OutputFormat = "c"
        Me.txtPriorInvoices.Style = "text-align: right"
        Me.txtPriorInvoices.Text = Nothing
        Me.txtPriorInvoices.Top = 2.20075!
        Me.txtPriorInvoices.Width = 1!
        '
        'lblBilledToDate
        '
        Me.lblBilledToDate.ClassName = "DetailLine"
        Me.lblBilledToDate.Height = 0.1875!
        Me.lblBilledToDate.HyperLink = Nothing
        Me.lblBilledToDate.Left = 2.968375!
        Me.lblBilledToDate.Name = "lblBilledToDate"
        Me.lblBilledToDate.Style = "text-align: right"
        Me.lblBilledToDate.Text = "Total Billed to Date"
        Me.lblBilledToDate.Top = 2.408084!
        Me.lblBilledToDate.Width = 3.21875!
        '
        'txtBilledToDate
        '
        Me.txtBilledToDate.ClassName = "DetailLine"
        Me.txtBilledToDate.Height = 0.1875!
        Me.txtBilledToDate.Left = 6.26!
        Me.txtBilledToDate.Name = "txtBilledToDate"
        Me.txtBilledToDate.OutputFormat = "c"
        Me.txtBilledToDate.Style = "text-align: right"
        Me.txtBilledToDate.Text = Nothing
        Me.txtBilledToDate.Top = 2.398667!
        Me.txtBilledToDate.Width = 1!
        '
        'lblTotalEstimate
        '
        Me.lblTotalEstimate.ClassName = "DetailLine"
        Me.lblTotalEstimate.Height = 0.1875!
        Me.lblTotalEstimate.HyperLink = Nothing
        Me.lblTotalEstimate.Left = 2.968375!
        Me.lblTotalEstimate.Name = "lblTotalEstimate"
        Me.lblTotalEstimate.Style = "text-align: right"
        Me.lblTotalEstimate.Text = "Total Estimate"
        Me.lblTotalEstimate.Top = 2.585167!
        Me.lblTotalEstimate.Width = 3.21875!
        '
        'txtTotalEstimate
        '
        Me.txtTotalEstimate.ClassName = "DetailLine"
        Me.txtTotalEstimate.Height = 0.1875!
        Me.txtTotalEstimate.Left = 6.26!
        Me.txtTotalEstimate.Name = "txtTotalEstimate"
        Me.txtTotalEstimate.OutputFormat = "c"
        Me.txtTotalEstimate.Style = "text-align: right"
        Me.txtTotalEstimate.Text = Nothing
        Me.txtTotalEstimate.Top = 2.57575!
        Me.txtTotalEstimate.Width = 1!
        '
        'lblToBill
        '
        Me.lblToBill.ClassName = "DetailLine"
        Me.lblToBill.Height = 0.1875!
        Me.lblToBill.HyperLink = Nothing
        Me.lblToBill.Left = 2.968375!
        Me.lblToBill.Name = "lblToBill"
        Me.lblToBill.Style = "text-align: right"
        Me.lblToBill.Text = "Remaining to Bill"
        Me.lblToBill.Top = 2.76225!
        Me.lblToBill.Width = 3.21875!
        '
        'txtToBill
        '
        Me.txtToBill.ClassName = "DetailLine"
        Me.txtToBill.Height = 0.1875!
        Me.txtToBill.Left = 6.26!
        Me.txtToBill.Name = "txtToBill"
        Me.txtToBill.OutputFormat = "c"
        Me.txtToBill.Style = "text-align: right"
        Me.txtToBill.Text = Nothing
        Me.txtToBill.Top = 2.752833!
        Me.txtToBill.Width = 1!
        '
        'lblAdvBillingTaxes
        '
        Me.lblAdvBillingTaxes.ClassName = "DetailLine"
        Me.lblAdvBillingTaxes.Height = 0.1875!
        Me.lblAdvBillingTaxes.HyperLink = Nothing
        Me.lblAdvBillingTaxes.Left = 2.984!
        Me.lblAdvBillingTaxes.Name = "lblAdvBillingTaxes"
        Me.lblAdvBillingTaxes.Style = "text-align: right"
        Me.lblAdvBillingTaxes.Text = "Less Taxes on Advance Billings"
        Me.lblAdvBillingTaxes.Top = 1.646!
        Me.lblAdvBillingTaxes.Width = 3.203125!
        '
        'txtDiscountAmountTaxes
        '
        Me.txtDiscountAmountTaxes.ClassName = "DetailLine"
        Me.txtDiscountAmountTaxes.DataField = "RetainerAmountTaxes"
        Me.txtDiscountAmountTaxes.Height = 0.1875!
        Me.txtDiscountAmountTaxes.Left = 6.26!
        Me.txtDiscountAmountTaxes.Name = "txtDiscountAmountTaxes"
        Me.txtDiscountAmountTaxes.OutputFormat = "c"
        Me.txtDiscountAmountTaxes.Style = "text-align: right"
        Me.txtDiscountAmountTaxes.Text = Nothing
        Me.txtDiscountAmountTaxes.Top = 1.656!
        Me.txtDiscountAmountTaxes.Width = 1!
        '
        'GroupHeader1
        '
        Me.GroupHeader1.CanShrink = True
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.HeaderComment, Me.lblCustom3, Me.txtCustom3, Me.lblCustom4, Me.txtCustom4, Me.lblCustom5, Me.txtCustom5, Me.lblCustom6, Me.txtCustom6, Me.lblCustom7, Me.txtCustom7, Me.lblCustom8, Me.txtCustom8, Me.lblCustom9, Me.txtCustom9, Me.lblCustom10, Me.txtCustom10, Me.lblCustom1, Me.txtCustom1, Me.lblCustom2, Me.txtCustom2, Me.txtProjectLabel, Me.txtAELabel, Me.txtProject, Me.txtAE, Me.txtClientProject, Me.txtClientProjectLabel, Me.CFSubReport, Me.txtProjectDescription, Me.lblProjectDescription, Me.txtProductNameLabel, Me.txtDivisionNameLabel, Me.txtProductName, Me.txtDivisionName, Me.CFSubReportComp, Me.txtCampaignNameLabel, Me.txtCampaignName, Me.txtPMLabel, Me.txtPM, Me.txtClientCampaignNumberLabel, Me.txtClientCampaignNumber})
        Me.GroupHeader1.DataField = "InvoiceKey"
        Me.GroupHeader1.Height = 0.5!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'HeaderComment
        '
        Me.HeaderComment.CanShrink = True
        Me.HeaderComment.ClassName = "Header"
        Me.HeaderComment.DataField = "HeaderComment"
        Me.HeaderComment.Height = 0.05!
        Me.HeaderComment.Left = 0.03!
        Me.HeaderComment.Name = "HeaderComment"
        Me.HeaderComment.Style = "text-align: left; vertical-align: top"
        Me.HeaderComment.Text = Nothing
        Me.HeaderComment.Top = 0.45!
        Me.HeaderComment.Width = 7.47!
        '
        'lblCustom3
        '
        Me.lblCustom3.CanShrink = True
        Me.lblCustom3.ClassName = "Header"
        Me.lblCustom3.Height = 0.01!
        Me.lblCustom3.Left = 0.03!
        Me.lblCustom3.Name = "lblCustom3"
        Me.lblCustom3.Style = "ddo-char-set: 1"
        Me.lblCustom3.Text = Nothing
        Me.lblCustom3.Top = 0.25!
        Me.lblCustom3.Width = 1.45!
        '
        'txtCustom3
        '
        Me.txtCustom3.CanShrink = True
        Me.txtCustom3.ClassName = "Header"
        Me.txtCustom3.Height = 0.01!
        Me.txtCustom3.Left = 1.5!
        Me.txtCustom3.Name = "txtCustom3"
        Me.txtCustom3.Style = "ddo-char-set: 1"
        Me.txtCustom3.Text = Nothing
        Me.txtCustom3.Top = 0.25!
        Me.txtCustom3.Width = 6.0!
        '
        'lblCustom4
        '
        Me.lblCustom4.CanShrink = True
        Me.lblCustom4.ClassName = "Header"
        Me.lblCustom4.Height = 0.01!
        Me.lblCustom4.Left = 0.03!
        Me.lblCustom4.Name = "lblCustom4"
        Me.lblCustom4.Style = "ddo-char-set: 1"
        Me.lblCustom4.Text = Nothing
        Me.lblCustom4.Top = 0.27!
        Me.lblCustom4.Width = 1.45!
        '
        'txtCustom4
        '
        Me.txtCustom4.CanShrink = True
        Me.txtCustom4.ClassName = "Header"
        Me.txtCustom4.Height = 0.01!
        Me.txtCustom4.Left = 1.5!
        Me.txtCustom4.Name = "txtCustom4"
        Me.txtCustom4.Style = "ddo-char-set: 1"
        Me.txtCustom4.Text = Nothing
        Me.txtCustom4.Top = 0.27!
        Me.txtCustom4.Width = 6.0!
        '
        'lblCustom5
        '
        Me.lblCustom5.CanShrink = True
        Me.lblCustom5.ClassName = "Header"
        Me.lblCustom5.Height = 0.01!
        Me.lblCustom5.Left = 0.03!
        Me.lblCustom5.Name = "lblCustom5"
        Me.lblCustom5.Style = "ddo-char-set: 1"
        Me.lblCustom5.Text = Nothing
        Me.lblCustom5.Top = 0.29!
        Me.lblCustom5.Width = 1.45!
        '
        'txtCustom5
        '
        Me.txtCustom5.CanShrink = True
        Me.txtCustom5.ClassName = "Header"
        Me.txtCustom5.Height = 0.01!
        Me.txtCustom5.Left = 1.5!
        Me.txtCustom5.Name = "txtCustom5"
        Me.txtCustom5.Style = "ddo-char-set: 1"
        Me.txtCustom5.Text = Nothing
        Me.txtCustom5.Top = 0.29!
        Me.txtCustom5.Width = 6.0!
        '
        'lblCustom6
        '
        Me.lblCustom6.CanShrink = True
        Me.lblCustom6.ClassName = "Header"
        Me.lblCustom6.Height = 0.01!
        Me.lblCustom6.Left = 0.03!
        Me.lblCustom6.Name = "lblCustom6"
        Me.lblCustom6.Style = "ddo-char-set: 1"
        Me.lblCustom6.Text = Nothing
        Me.lblCustom6.Top = 0.31!
        Me.lblCustom6.Width = 1.45!
        '
        'txtCustom6
        '
        Me.txtCustom6.CanShrink = True
        Me.txtCustom6.ClassName = "Header"
        Me.txtCustom6.Height = 0.01!
        Me.txtCustom6.Left = 1.5!
        Me.txtCustom6.Name = "txtCustom6"
        Me.txtCustom6.Style = "ddo-char-set: 1"
        Me.txtCustom6.Text = Nothing
        Me.txtCustom6.Top = 0.31!
        Me.txtCustom6.Width = 6.0!
        '
        'lblCustom7
        '
        Me.lblCustom7.CanShrink = True
        Me.lblCustom7.ClassName = "Header"
        Me.lblCustom7.Height = 0.01!
        Me.lblCustom7.Left = 0.03!
        Me.lblCustom7.Name = "lblCustom7"
        Me.lblCustom7.Style = "ddo-char-set: 1"
        Me.lblCustom7.Text = Nothing
        Me.lblCustom7.Top = 0.33!
        Me.lblCustom7.Width = 1.45!
        '
        'txtCustom7
        '
        Me.txtCustom7.CanShrink = True
        Me.txtCustom7.ClassName = "Header"
        Me.txtCustom7.Height = 0.01!
        Me.txtCustom7.Left = 1.5!
        Me.txtCustom7.Name = "txtCustom7"
        Me.txtCustom7.Style = "ddo-char-set: 1"
        Me.txtCustom7.Text = Nothing
        Me.txtCustom7.Top = 0.33!
        Me.txtCustom7.Width = 6.0!
        '
        'lblCustom8
        '
        Me.lblCustom8.CanShrink = True
        Me.lblCustom8.ClassName = "Header"
        Me.lblCustom8.Height = 0.01!
        Me.lblCustom8.Left = 0.03!
        Me.lblCustom8.Name = "lblCustom8"
        Me.lblCustom8.Style = "ddo-char-set: 1"
        Me.lblCustom8.Text = Nothing
        Me.lblCustom8.Top = 0.35!
        Me.lblCustom8.Width = 1.45!
        '
        'txtCustom8
        '
        Me.txtCustom8.CanShrink = True
        Me.txtCustom8.ClassName = "Header"
        Me.txtCustom8.Height = 0.01!
        Me.txtCustom8.Left = 1.5!
        Me.txtCustom8.Name = "txtCustom8"
        Me.txtCustom8.Style = "ddo-char-set: 1"
        Me.txtCustom8.Text = Nothing
        Me.txtCustom8.Top = 0.35!
        Me.txtCustom8.Width = 6.0!
        '
        'lblCustom9
        '
        Me.lblCustom9.CanShrink = True
        Me.lblCustom9.ClassName = "Header"
        Me.lblCustom9.Height = 0.01!
        Me.lblCustom9.Left = 0.03!
        Me.lblCustom9.Name = "lblCustom9"
        Me.lblCustom9.Style = "ddo-char-set: 1"
        Me.lblCustom9.Text = Nothing
        Me.lblCustom9.Top = 0.37!
        Me.lblCustom9.Width = 1.45!
        '
        'txtCustom9
        '
        Me.txtCustom9.CanShrink = True
        Me.txtCustom9.ClassName = "Header"
        Me.txtCustom9.Height = 0.01!
        Me.txtCustom9.Left = 1.5!
        Me.txtCustom9.Name = "txtCustom9"
        Me.txtCustom9.Style = "ddo-char-set: 1"
        Me.txtCustom9.Text = Nothing
        Me.txtCustom9.Top = 0.37!
        Me.txtCustom9.Width = 6.0!
        '
        'lblCustom10
        '
        Me.lblCustom10.CanShrink = True
        Me.lblCustom10.ClassName = "Header"
        Me.lblCustom10.Height = 0.01!
        Me.lblCustom10.Left = 0.03!
        Me.lblCustom10.Name = "lblCustom10"
        Me.lblCustom10.Style = "ddo-char-set: 1"
        Me.lblCustom10.Text = Nothing
        Me.lblCustom10.Top = 0.39!
        Me.lblCustom10.Width = 1.45!
        '
        'txtCustom10
        '
        Me.txtCustom10.CanShrink = True
        Me.txtCustom10.ClassName = "Header"
        Me.txtCustom10.Height = 0.01!
        Me.txtCustom10.Left = 1.5!
        Me.txtCustom10.Name = "txtCustom10"
        Me.txtCustom10.Style = "ddo-char-set: 1"
        Me.txtCustom10.Text = Nothing
        Me.txtCustom10.Top = 0.39!
        Me.txtCustom10.Width = 6.0!
        '
        'lblCustom1
        '
        Me.lblCustom1.CanShrink = True
        Me.lblCustom1.ClassName = "Header"
        Me.lblCustom1.Height = 0.01!
        Me.lblCustom1.Left = 0.03!
        Me.lblCustom1.Name = "lblCustom1"
        Me.lblCustom1.Style = "ddo-char-set: 1"
        Me.lblCustom1.Text = Nothing
        Me.lblCustom1.Top = 0.21!
        Me.lblCustom1.Width = 1.45!
        '
        'txtCustom1
        '
        Me.txtCustom1.CanShrink = True
        Me.txtCustom1.ClassName = "Header"
        Me.txtCustom1.Height = 0.01!
        Me.txtCustom1.Left = 1.5!
        Me.txtCustom1.Name = "txtCustom1"
        Me.txtCustom1.Style = "ddo-char-set: 1"
        Me.txtCustom1.Text = Nothing
        Me.txtCustom1.Top = 0.21!
        Me.txtCustom1.Width = 6.0!
        '
        'lblCustom2
        '
        Me.lblCustom2.CanShrink = True
        Me.lblCustom2.ClassName = "Header"
        Me.lblCustom2.Height = 0.01!
        Me.lblCustom2.Left = 0.03!
        Me.lblCustom2.Name = "lblCustom2"
        Me.lblCustom2.Style = "ddo-char-set: 1"
        Me.lblCustom2.Text = Nothing
        Me.lblCustom2.Top = 0.23!
        Me.lblCustom2.Width = 1.45!
        '
        'txtCustom2
        '
        Me.txtCustom2.CanShrink = True
        Me.txtCustom2.ClassName = "Header"
        Me.txtCustom2.Height = 0.01!
        Me.txtCustom2.Left = 1.5!
        Me.txtCustom2.Name = "txtCustom2"
        Me.txtCustom2.Style = "ddo-char-set: 1"
        Me.txtCustom2.Text = Nothing
        Me.txtCustom2.Top = 0.23!
        Me.txtCustom2.Width = 6.0!
        '
        'txtProjectLabel
        '
        Me.txtProjectLabel.CanShrink = True
        Me.txtProjectLabel.ClassName = "Header"
        Me.txtProjectLabel.Height = 0.01!
        Me.txtProjectLabel.HyperLink = Nothing
        Me.txtProjectLabel.Left = 0.03!
        Me.txtProjectLabel.Name = "txtProjectLabel"
        Me.txtProjectLabel.Style = "text-align: left; vertical-align: middle"
        Me.txtProjectLabel.Text = Nothing
        Me.txtProjectLabel.Top = 0.07!
        Me.txtProjectLabel.Width = 1.45!
        '
        'txtAELabel
        '
        Me.txtAELabel.CanShrink = True
        Me.txtAELabel.ClassName = "Header"
        Me.txtAELabel.Height = 0.01!
        Me.txtAELabel.HyperLink = Nothing
        Me.txtAELabel.Left = 0.03!
        Me.txtAELabel.Name = "txtAELabel"
        Me.txtAELabel.Style = "text-align: left; vertical-align: middle"
        Me.txtAELabel.Text = Nothing
        Me.txtAELabel.Top = 0.09!
        Me.txtAELabel.Width = 1.45!
        '
        'txtProject
        '
        Me.txtProject.CanShrink = True
        Me.txtProject.ClassName = "Header"
        Me.txtProject.Height = 0.01!
        Me.txtProject.Left = 1.5!
        Me.txtProject.Name = "txtProject"
        Me.txtProject.Style = "text-align: left; vertical-align: middle"
        Me.txtProject.Text = Nothing
        Me.txtProject.Top = 0.07!
        Me.txtProject.Width = 6.0!
        '
        'txtAE
        '
        Me.txtAE.CanShrink = True
        Me.txtAE.ClassName = "Header"
        Me.txtAE.Height = 0.01!
        Me.txtAE.Left = 1.5!
        Me.txtAE.Name = "txtAE"
        Me.txtAE.Style = "text-align: left; vertical-align: middle"
        Me.txtAE.Text = Nothing
        Me.txtAE.Top = 0.09!
        Me.txtAE.Width = 6.0!
        '
        'txtClientProject
        '
        Me.txtClientProject.CanShrink = True
        Me.txtClientProject.ClassName = "Header"
        Me.txtClientProject.Height = 0.01!
        Me.txtClientProject.Left = 1.5!
        Me.txtClientProject.Name = "txtClientProject"
        Me.txtClientProject.Style = "text-align: left; vertical-align: middle"
        Me.txtClientProject.Text = Nothing
        Me.txtClientProject.Top = 0.13!
        Me.txtClientProject.Width = 6.0!
        '
        'txtClientProjectLabel
        '
        Me.txtClientProjectLabel.CanShrink = True
        Me.txtClientProjectLabel.ClassName = "Header"
        Me.txtClientProjectLabel.Height = 0.01!
        Me.txtClientProjectLabel.HyperLink = Nothing
        Me.txtClientProjectLabel.Left = 0.03!
        Me.txtClientProjectLabel.Name = "txtClientProjectLabel"
        Me.txtClientProjectLabel.Style = "text-align: left; vertical-align: middle"
        Me.txtClientProjectLabel.Text = Nothing
        Me.txtClientProjectLabel.Top = 0.13!
        Me.txtClientProjectLabel.Width = 1.45!
        '
        'CFSubReport
        '
        Me.CFSubReport.CloseBorder = False
        Me.CFSubReport.Height = 0.01!
        Me.CFSubReport.Left = 0.03!
        Me.CFSubReport.Name = "CFSubReport"
        Me.CFSubReport.Report = Nothing
        Me.CFSubReport.Top = 0.41!
        Me.CFSubReport.Width = 7.47!
        '
        'txtProjectDescription
        '
        Me.txtProjectDescription.CanShrink = True
        Me.txtProjectDescription.ClassName = "Header"
        Me.txtProjectDescription.Height = 0.01!
        Me.txtProjectDescription.Left = 1.5!
        Me.txtProjectDescription.Name = "txtProjectDescription"
        Me.txtProjectDescription.Text = Nothing
        Me.txtProjectDescription.Top = 0.19!
        Me.txtProjectDescription.Width = 6.0!
        '
        'lblProjectDescription
        '
        Me.lblProjectDescription.CanShrink = True
        Me.lblProjectDescription.ClassName = "Header"
        Me.lblProjectDescription.Height = 0.01!
        Me.lblProjectDescription.Left = 0.032!
        Me.lblProjectDescription.Name = "lblProjectDescription"
        Me.lblProjectDescription.Text = Nothing
        Me.lblProjectDescription.Top = 0.19!
        Me.lblProjectDescription.Width = 1.45!
        '
        'txtProductNameLabel
        '
        Me.txtProductNameLabel.CanShrink = True
        Me.txtProductNameLabel.ClassName = "Header"
        Me.txtProductNameLabel.Height = 0.01!
        Me.txtProductNameLabel.HyperLink = Nothing
        Me.txtProductNameLabel.Left = 0.03!
        Me.txtProductNameLabel.Name = "txtProductNameLabel"
        Me.txtProductNameLabel.Style = "vertical-align: top"
        Me.txtProductNameLabel.Text = Nothing
        Me.txtProductNameLabel.Top = 0.03!
        Me.txtProductNameLabel.Visible = False
        Me.txtProductNameLabel.Width = 1.45!
        '
        'txtDivisionNameLabel
        '
        Me.txtDivisionNameLabel.CanShrink = True
        Me.txtDivisionNameLabel.ClassName = "Header"
        Me.txtDivisionNameLabel.Height = 0.01!
        Me.txtDivisionNameLabel.HyperLink = Nothing
        Me.txtDivisionNameLabel.Left = 0.03!
        Me.txtDivisionNameLabel.Name = "txtDivisionNameLabel"
        Me.txtDivisionNameLabel.Style = "vertical-align: top"
        Me.txtDivisionNameLabel.Text = Nothing
        Me.txtDivisionNameLabel.Top = 0.05!
        Me.txtDivisionNameLabel.Visible = False
        Me.txtDivisionNameLabel.Width = 1.45!
        '
        'txtProductName
        '
        Me.txtProductName.CanShrink = True
        Me.txtProductName.ClassName = "Header"
        Me.txtProductName.DataField = "ProductName"
        Me.txtProductName.Height = 0.01!
        Me.txtProductName.Left = 1.5!
        Me.txtProductName.Name = "txtProductName"
        Me.txtProductName.OutputFormat = ""
        Me.txtProductName.Style = "vertical-align: top"
        Me.txtProductName.Text = Nothing
        Me.txtProductName.Top = 0.03!
        Me.txtProductName.Visible = False
        Me.txtProductName.Width = 6.0!
        '
        'txtDivisionName
        '
        Me.txtDivisionName.CanShrink = True
        Me.txtDivisionName.ClassName = "Header"
        Me.txtDivisionName.DataField = "DivisionName"
        Me.txtDivisionName.Height = 0.01!
        Me.txtDivisionName.Left = 1.5!
        Me.txtDivisionName.Name = "txtDivisionName"
        Me.txtDivisionName.OutputFormat = ""
        Me.txtDivisionName.Style = "vertical-align: top"
        Me.txtDivisionName.Text = Nothing
        Me.txtDivisionName.Top = 0.05!
        Me.txtDivisionName.Visible = False
        Me.txtDivisionName.Width = 6.0!
        '
        'CFSubReportComp
        '
        Me.CFSubReportComp.CloseBorder = False
        Me.CFSubReportComp.Height = 0.01!
        Me.CFSubReportComp.Left = 0.03!
        Me.CFSubReportComp.Name = "CFSubReportComp"
        Me.CFSubReportComp.Report = Nothing
        Me.CFSubReportComp.ReportName = ""
        Me.CFSubReportComp.Top = 0.43!
        Me.CFSubReportComp.Width = 7.47!
        '
        'txtCampaignNameLabel
        '
        Me.txtCampaignNameLabel.CanShrink = True
        Me.txtCampaignNameLabel.ClassName = "Header"
        Me.txtCampaignNameLabel.DataField = ""
        Me.txtCampaignNameLabel.DistinctField = ""
        Me.txtCampaignNameLabel.Height = 0.01!
        Me.txtCampaignNameLabel.Left = 0.03!
        Me.txtCampaignNameLabel.Name = "txtCampaignNameLabel"
        Me.txtCampaignNameLabel.Style = "vertical-align: middle"
        Me.txtCampaignNameLabel.SummaryGroup = ""
        Me.txtCampaignNameLabel.Text = Nothing
        Me.txtCampaignNameLabel.Top = 0.15!
        Me.txtCampaignNameLabel.Width = 1.45!
        '
        'txtCampaignName
        '
        Me.txtCampaignName.CanShrink = True
        Me.txtCampaignName.ClassName = "Header"
        Me.txtCampaignName.DataField = "CampaignName"
        Me.txtCampaignName.DistinctField = ""
        Me.txtCampaignName.Height = 0.01!
        Me.txtCampaignName.Left = 1.5!
        Me.txtCampaignName.Name = "txtCampaignName"
        Me.txtCampaignName.Style = "vertical-align: middle"
        Me.txtCampaignName.SummaryGroup = ""
        Me.txtCampaignName.Text = Nothing
        Me.txtCampaignName.Top = 0.15!
        Me.txtCampaignName.Width = 6.0!
        '
        'txtPMLabel
        '
        Me.txtPMLabel.CanShrink = True
        Me.txtPMLabel.ClassName = "Header"
        Me.txtPMLabel.DataField = ""
        Me.txtPMLabel.DistinctField = ""
        Me.txtPMLabel.Height = 0.01!
        Me.txtPMLabel.Left = 0.03!
        Me.txtPMLabel.Name = "txtPMLabel"
        Me.txtPMLabel.Style = "text-align: left; vertical-align: middle"
        Me.txtPMLabel.SummaryGroup = ""
        Me.txtPMLabel.Text = Nothing
        Me.txtPMLabel.Top = 0.11!
        Me.txtPMLabel.Width = 1.45!
        '
        'txtPM
        '
        Me.txtPM.CanShrink = True
        Me.txtPM.ClassName = "Header"
        Me.txtPM.DataField = ""
        Me.txtPM.DistinctField = ""
        Me.txtPM.Height = 0.01!
        Me.txtPM.Left = 1.5!
        Me.txtPM.Name = "txtPM"
        Me.txtPM.Style = "text-align: left; vertical-align: middle"
        Me.txtPM.SummaryGroup = ""
        Me.txtPM.Text = Nothing
        Me.txtPM.Top = 0.11!
        Me.txtPM.Width = 6.0!
        '
        'txtClientCampaignNumberLabel
        '
        Me.txtClientCampaignNumberLabel.CanShrink = True
        Me.txtClientCampaignNumberLabel.ClassName = "Header"
        Me.txtClientCampaignNumberLabel.Height = 0.01!
        Me.txtClientCampaignNumberLabel.Left = 0.03!
        Me.txtClientCampaignNumberLabel.Name = "txtClientCampaignNumberLabel"
        Me.txtClientCampaignNumberLabel.Style = "vertical-align: middle"
        Me.txtClientCampaignNumberLabel.Text = Nothing
        Me.txtClientCampaignNumberLabel.Top = 0.17!
        Me.txtClientCampaignNumberLabel.Width = 1.45!
        '
        'txtClientCampaignNumber
        '
        Me.txtClientCampaignNumber.CanShrink = True
        Me.txtClientCampaignNumber.ClassName = "Header"
        Me.txtClientCampaignNumber.Height = 0.01!
        Me.txtClientCampaignNumber.Left = 1.5!
        Me.txtClientCampaignNumber.Name = "txtClientCampaignNumber"
        Me.txtClientCampaignNumber.Style = "vertical-align: middle"
        Me.txtClientCampaignNumber.Text = Nothing
        Me.txtClientCampaignNumber.Top = 0.17!
        Me.txtClientCampaignNumber.Width = 6.0!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Height = 0!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'GroupHeader2
        '
        Me.GroupHeader2.CanShrink = True
        Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblDescription, Me.lblQuantity, Me.lblUnitAmount, Me.lblTotalAmount, Me.Line5})
        Me.GroupHeader2.Height = 0.3333333!
        Me.GroupHeader2.Name = "GroupHeader2"
        '
        'lblDescription
        '
        Me.lblDescription.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblDescription.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblDescription.Height = 0.15625!
        Me.lblDescription.Left = 0.09375!
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Text = "Description"
        Me.lblDescription.Top = 0.125!
        Me.lblDescription.Visible = False
        Me.lblDescription.Width = 4.629!
        '
        'lblQuantity
        '
        Me.lblQuantity.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblQuantity.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQuantity.Height = 0.15625!
        Me.lblQuantity.Left = 4.775!
        Me.lblQuantity.Name = "lblQuantity"
        Me.lblQuantity.Style = "text-align: center"
        Me.lblQuantity.Text = "Quantity"
        Me.lblQuantity.Top = 0.125!
        Me.lblQuantity.Visible = False
        Me.lblQuantity.Width = 0.7!
        '
        'lblUnitAmount
        '
        Me.lblUnitAmount.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblUnitAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblUnitAmount.Height = 0.15625!
        Me.lblUnitAmount.Left = 5.525!
        Me.lblUnitAmount.Name = "lblUnitAmount"
        Me.lblUnitAmount.Style = "text-align: center"
        Me.lblUnitAmount.Text = "Unit Rate"
        Me.lblUnitAmount.Top = 0.125!
        Me.lblUnitAmount.Visible = False
        Me.lblUnitAmount.Width = 0.875!
        '
        'lblTotalAmount
        '
        Me.lblTotalAmount.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblTotalAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblTotalAmount.Height = 0.15625!
        Me.lblTotalAmount.Left = 6.4625!
        Me.lblTotalAmount.Name = "lblTotalAmount"
        Me.lblTotalAmount.Style = "text-align: center"
        Me.lblTotalAmount.Text = "Amount"
        Me.lblTotalAmount.Top = 0.125!
        Me.lblTotalAmount.Visible = False
        Me.lblTotalAmount.Width = 0.875!
        '
        'Line5
        '
        Me.Line5.Height = 0.0!
        Me.Line5.Left = 0.0!
        Me.Line5.LineWeight = 1.0!
        Me.Line5.Name = "Line5"
        Me.Line5.Top = 0.0625!
        Me.Line5.Width = 7.40675!
        Me.Line5.X1 = 0.0!
        Me.Line5.X2 = 7.40675!
        Me.Line5.Y1 = 0.0625!
        Me.Line5.Y2 = 0.0625!
        '
        'GroupFooter2
        '
        Me.GroupFooter2.Height = 0!
        Me.GroupFooter2.Name = "GroupFooter2"
        Me.GroupFooter2.Visible = False
        '
        'OleDBDataSource1
        '
        OleDBDataSource1.ConnectionString = ""
        OleDBDataSource1.SQL = ""
        Me.DataSource = OleDBDataSource1
        '
        '
        '
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.510834!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.InvoiceHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.GroupHeader2)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter2)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.InvoiceFooter)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: i" &
            "talic", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Address", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Header", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "SummaryLine", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "SummaryDesc", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "DetailLine", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "DetailDesc", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "DetailsHeader", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Details", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("vertical-align: bottom; font-size: 14pt; font-weight: bold", "Label", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Footer", "Normal"))
        CType(Me.lblNoLines, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPage2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPage4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPage1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPage3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAddress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBillingAddress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InvoiceNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InvoiceDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DueDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TermsDescription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblInvoiceNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblInvoiceDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblDueDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTerms, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblInvoiceHeading, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblInvoiceSubtotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblAppliedPayments, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBilledAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPaymentAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblAdvBilling, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDiscountAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblAmountDue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAmountDue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtInvoiceBilledTimeAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtInvoiceBilledExpenseAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTaxDescription1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTaxAmount1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblInvoiceTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtInvoiceTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFooterComment, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblSalesTaxSubtotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTaxSubtotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblSalesTaxSubtotal2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTaxSubtotal2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTaxDescription2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTaxAmount2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPriorInvoices, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPriorInvoices, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblBilledToDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBilledToDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTotalEstimate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalEstimate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblToBill, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtToBill, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblAdvBillingTaxes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDiscountAmountTaxes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.HeaderComment, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblCustom3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCustom3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblCustom4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCustom4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblCustom5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCustom5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblCustom6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCustom6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblCustom7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCustom7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblCustom8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCustom8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblCustom9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCustom9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblCustom10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCustom10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblCustom1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCustom1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblCustom2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCustom2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProjectLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAELabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProject, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAE, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClientProject, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClientProjectLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProjectDescription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblProjectDescription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProductNameLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDivisionNameLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProductName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDivisionName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCampaignNameLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCampaignName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPMLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPM, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClientCampaignNumberLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClientCampaignNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblDescription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblQuantity, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblUnitAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTotalAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

End Class
End Namespace
