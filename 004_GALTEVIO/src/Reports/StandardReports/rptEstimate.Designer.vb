Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.SectionReportModel
Imports System.ComponentModel

Namespace Reports.StandardReports
Partial Public Class rptEstimate
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Private Sub InitializeComponent()
        Dim resources As ComponentResourceManager = New ComponentResourceManager(GetType(rptEstimate))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.SubReport1 = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.SubReport2 = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.txtOneLineDescription = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtOneLineAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.lblPage2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblPage4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblPage1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblPage3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.EstimateHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Image1 = New GrapeCity.ActiveReports.SectionReportModel.Picture()
        Me.lblInvoiceHeading = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtBillingAddress = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.EstimateFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.lblApprovedBy = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lineApprovedBy1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.lineApprovedBy2 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.txtApprover = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.srSpec = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.txtApproverSign = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtApprover2Sign = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtApprover2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtApproverDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtApprover2Date = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.lblEstimateDate = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblDeliveryDate = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblProjectName = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblProjectNumber = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblEstimateName = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblEstimateNumber = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblEstimateDesc = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtEstimateDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDeliveryDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtProjectShortName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtProjectNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstimateName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtRevision = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtProjectDescription = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtHeaderDescription = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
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
        Me.lblProjectDesc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtProductName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblProductName = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.lblDivisionName = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtDivisionName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblClientProjectNumber = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtClientProjectNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.lblEstimateTotal = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtEstimateTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtFooterText = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesDescription = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesTaxAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblGrandTotal = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtGrandTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSales2Description = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesTax2Amount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblSalesTaxSubtotal = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtSalesTaxSubtotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblContGrandTotal = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtContingency = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtContGrandTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstimateTotal1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesTaxAmount1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesTaxSubtotal1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesTax2Amount1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrandTotal1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtContingency1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtContGrandTotal1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstimateTotal2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesTaxAmount2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesTaxSubtotal2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesTax2Amount2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrandTotal2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtContingency2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtContGrandTotal2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstimateTotal3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesTaxAmount3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesTaxSubtotal3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesTax2Amount3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrandTotal3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtContingency3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtContGrandTotal3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstimateTotal4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesTaxAmount4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesTaxSubtotal4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesTax2Amount4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrandTotal4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtContingency4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtContGrandTotal4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstimateTotal5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesTaxAmount5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesTaxSubtotal5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesTax2Amount5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrandTotal5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtContingency5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtContGrandTotal5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstimateTotal6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesTaxAmount6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesTaxSubtotal6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesTax2Amount6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrandTotal6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtContingency6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtContGrandTotal6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblContingency = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblLaborTotal = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtLaborTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblExpensesTotal = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtExpensesTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtLaborTotalO = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtExpensesTotalO = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtEstimateTotalO = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesTaxAmountO = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesTaxSubtotalO = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesTax2AmountO = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGrandTotalO = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtContingencyO = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtContGrandTotalO = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtOneLineDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOneLineAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPage2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPage4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPage1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPage3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblInvoiceHeading, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtBillingAddress, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblApprovedBy, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtApprover, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtApproverSign, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtApprover2Sign, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtApprover2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtApproverDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtApprover2Date, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblEstimateDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblDeliveryDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblProjectName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblProjectNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblEstimateName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblEstimateNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblEstimateDesc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstimateDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDeliveryDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProjectShortName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProjectNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstimateName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRevision, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProjectDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeaderDescription, System.ComponentModel.ISupportInitialize).BeginInit()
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
        CType(Me.lblProjectDesc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProductName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblProductName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblDivisionName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDivisionName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblClientProjectNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClientProjectNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblEstimateTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstimateTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFooterText, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesDescription, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTaxAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblGrandTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSales2Description, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTax2Amount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblSalesTaxSubtotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTaxSubtotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblContGrandTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtContingency, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtContGrandTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstimateTotal1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTaxAmount1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTaxSubtotal1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTax2Amount1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotal1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtContingency1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtContGrandTotal1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstimateTotal2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTaxAmount2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTaxSubtotal2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTax2Amount2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotal2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtContingency2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtContGrandTotal2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstimateTotal3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTaxAmount3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTaxSubtotal3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTax2Amount3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotal3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtContingency3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtContGrandTotal3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstimateTotal4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTaxAmount4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTaxSubtotal4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTax2Amount4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotal4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtContingency4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtContGrandTotal4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstimateTotal5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTaxAmount5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTaxSubtotal5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTax2Amount5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotal5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtContingency5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtContGrandTotal5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstimateTotal6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTaxAmount6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTaxSubtotal6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTax2Amount6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotal6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtContingency6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtContGrandTotal6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblContingency, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblLaborTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLaborTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblExpensesTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtExpensesTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLaborTotalO, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtExpensesTotalO, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtEstimateTotalO, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTaxAmountO, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTaxSubtotalO, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTax2AmountO, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotalO, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtContingencyO, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtContGrandTotalO, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.SubReport1, Me.SubReport2, Me.txtOneLineDescription, Me.txtOneLineAmount})
        Me.Detail.Height = 0.4472222!
        Me.Detail.Name = "Detail"
        '
        'SubReport1
        '
        Me.SubReport1.CloseBorder = False
        Me.SubReport1.Height = 0.15625!
        Me.SubReport1.Left = 0.015625!
        Me.SubReport1.Name = "SubReport1"
        Me.SubReport1.Report = Nothing
        Me.SubReport1.Top = 0.125!
        Me.SubReport1.Width = 7.46875!
        '
        'SubReport2
        '
        Me.SubReport2.CloseBorder = False
        Me.SubReport2.Height = 0.15625!
        Me.SubReport2.Left = 0.015625!
        Me.SubReport2.Name = "SubReport2"
        Me.SubReport2.Report = Nothing
        Me.SubReport2.Top = 0.28125!
        Me.SubReport2.Width = 7.46875!
        '
        'txtOneLineDescription
        '
        Me.txtOneLineDescription.ClassName = "TrackingSubject"
        Me.txtOneLineDescription.Height = 0.1791667!
        Me.txtOneLineDescription.Left = 0.02083329!
        Me.txtOneLineDescription.Name = "txtOneLineDescription"
        Me.txtOneLineDescription.Style = "vertical-align: top"
        Me.txtOneLineDescription.Text = Nothing
        Me.txtOneLineDescription.Top = 0.125!
        Me.txtOneLineDescription.Visible = False
        Me.txtOneLineDescription.Width = 5.84375!
        '
        'txtOneLineAmount
        '
        Me.txtOneLineAmount.ClassName = "TrackingSubject"
        Me.txtOneLineAmount.Height = 0.1791667!
        Me.txtOneLineAmount.Left = 6.010417!
        Me.txtOneLineAmount.Name = "txtOneLineAmount"
        Me.txtOneLineAmount.OutputFormat = resources.GetString("txtOneLineAmount.OutputFormat")
        Me.txtOneLineAmount.Style = "text-align: right"
        Me.txtOneLineAmount.Text = Nothing
        Me.txtOneLineAmount.Top = 0.125!
        Me.txtOneLineAmount.Visible = False
        Me.txtOneLineAmount.Width = 1.385417!
        '
        'ReportHeader
        '
        Me.ReportHeader.CanShrink = True
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.CanShrink = True
        Me.ReportFooter.Height = 0.0!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'PageHeader
        '
        Me.PageHeader.Height = 0.0!
        Me.PageHeader.Name = "PageHeader"
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblPage2, Me.lblPage4, Me.lblPage1, Me.lblPage3})
        Me.PageFooter.Name = "PageFooter"
        '
        'lblPage2
        '
        Me.lblPage2.Height = 0.2!
        Me.lblPage2.Left = 0.4375!
        Me.lblPage2.Name = "lblPage2"
        Me.lblPage2.Style = "font-size: 8pt; text-align: right; vertical-align: middle"
        Me.lblPage2.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.lblPage2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.lblPage2.Text = Nothing
        Me.lblPage2.Top = 0.02!
        Me.lblPage2.Width = 0.6875!
        '
        'lblPage4
        '
        Me.lblPage4.Height = 0.2!
        Me.lblPage4.Left = 1.4375!
        Me.lblPage4.Name = "lblPage4"
        Me.lblPage4.Style = "font-size: 8pt; vertical-align: middle"
        Me.lblPage4.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.lblPage4.Text = Nothing
        Me.lblPage4.Top = 0.02!
        Me.lblPage4.Width = 0.9375!
        '
        'lblPage1
        '
        Me.lblPage1.Height = 0.2!
        Me.lblPage1.HyperLink = Nothing
        Me.lblPage1.Left = 0.0!
        Me.lblPage1.Name = "lblPage1"
        Me.lblPage1.Style = "font-size: 8pt; vertical-align: middle"
        Me.lblPage1.Text = "Page:"
        Me.lblPage1.Top = 0.02!
        Me.lblPage1.Width = 0.375!
        '
        'lblPage3
        '
        Me.lblPage3.Height = 0.2!
        Me.lblPage3.HyperLink = Nothing
        Me.lblPage3.Left = 1.1875!
        Me.lblPage3.Name = "lblPage3"
        Me.lblPage3.Style = "font-size: 8pt; vertical-align: middle"
        Me.lblPage3.Text = "of"
        Me.lblPage3.Top = 0.02!
        Me.lblPage3.Width = 0.1875!
        '
        'EstimateHeader
        '
        Me.EstimateHeader.CanShrink = True
        Me.EstimateHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtAddress, Me.Image1, Me.lblInvoiceHeading, Me.txtBillingAddress})
        Me.EstimateHeader.DataField = "EstimateKey"
        Me.EstimateHeader.Height = 2.28125!
        Me.EstimateHeader.Name = "EstimateHeader"
        '
        'txtAddress
        '
        Me.txtAddress.CanShrink = True
        Me.txtAddress.ClassName = "Address"
        Me.txtAddress.Height = 0.875!
        Me.txtAddress.Left = 4.953125!
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.Text = Nothing
        Me.txtAddress.Top = 0.0!
        Me.txtAddress.Width = 2.5!
        '
        'Image1
        '
        Me.Image1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.Image1.Height = 0.875!
        Me.Image1.HyperLink = Nothing
        Me.Image1.ImageData = Nothing
        Me.Image1.Left = 0.0!
        Me.Image1.LineColor = System.Drawing.Color.Black
        Me.Image1.LineWeight = 1.0!
        Me.Image1.Name = "Image1"
        Me.Image1.PictureAlignment = GrapeCity.ActiveReports.SectionReportModel.PictureAlignment.TopLeft
        Me.Image1.SizeMode = GrapeCity.ActiveReports.SectionReportModel.SizeModes.Zoom
        Me.Image1.Top = 0.0!
        Me.Image1.Width = 4.4375!
        '
        'lblInvoiceHeading
        '
        Me.lblInvoiceHeading.ClassName = "Label"
        Me.lblInvoiceHeading.Height = 0.2760417!
        Me.lblInvoiceHeading.Left = 0.0!
        Me.lblInvoiceHeading.Name = "lblInvoiceHeading"
        Me.lblInvoiceHeading.Text = "Estimate"
        Me.lblInvoiceHeading.Top = 1.0!
        Me.lblInvoiceHeading.Width = 2.5!
        '
        'txtBillingAddress
        '
        Me.txtBillingAddress.CanShrink = True
        Me.txtBillingAddress.ClassName = "Address"
        Me.txtBillingAddress.Height = 0.96875!
        Me.txtBillingAddress.Left = 0.0!
        Me.txtBillingAddress.Name = "txtBillingAddress"
        Me.txtBillingAddress.Text = Nothing
        Me.txtBillingAddress.Top = 1.28125!
        Me.txtBillingAddress.Width = 3.34375!
        '
        'EstimateFooter
        '
        Me.EstimateFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblApprovedBy, Me.lineApprovedBy1, Me.lineApprovedBy2, Me.txtApprover, Me.srSpec, Me.txtApproverSign, Me.txtApprover2Sign, Me.txtApprover2, Me.txtApproverDate, Me.txtApprover2Date})
        Me.EstimateFooter.Height = 1.219!
        Me.EstimateFooter.Name = "EstimateFooter"
        '
        'lblApprovedBy
        '
        Me.lblApprovedBy.ClassName = "Header"
        Me.lblApprovedBy.Height = 0.203125!
        Me.lblApprovedBy.HyperLink = Nothing
        Me.lblApprovedBy.Left = 0.3333333!
        Me.lblApprovedBy.Name = "lblApprovedBy"
        Me.lblApprovedBy.Style = ""
        Me.lblApprovedBy.Tag = "ApprovedBy"
        Me.lblApprovedBy.Text = "Approved By"
        Me.lblApprovedBy.Top = 0.3229167!
        Me.lblApprovedBy.Width = 0.9375!
        '
        'lineApprovedBy1
        '
        Me.lineApprovedBy1.Height = 8.332729E-05!
        Me.lineApprovedBy1.Left = 1.385417!
        Me.lineApprovedBy1.LineWeight = 1.0!
        Me.lineApprovedBy1.Name = "lineApprovedBy1"
        Me.lineApprovedBy1.Tag = "ApprovedBy"
        Me.lineApprovedBy1.Top = 0.552!
        Me.lineApprovedBy1.Width = 2.968583!
        Me.lineApprovedBy1.X1 = 1.385417!
        Me.lineApprovedBy1.X2 = 4.354!
        Me.lineApprovedBy1.Y1 = 0.5520833!
        Me.lineApprovedBy1.Y2 = 0.552!
        '
        'lineApprovedBy2
        '
        Me.lineApprovedBy2.Height = 8.332729E-05!
        Me.lineApprovedBy2.Left = 4.406!
        Me.lineApprovedBy2.LineWeight = 1.0!
        Me.lineApprovedBy2.Name = "lineApprovedBy2"
        Me.lineApprovedBy2.Tag = "ApprovedBy"
        Me.lineApprovedBy2.Top = 0.552!
        Me.lineApprovedBy2.Width = 2.93775!
        Me.lineApprovedBy2.X1 = 4.406!
        Me.lineApprovedBy2.X2 = 7.34375!
        Me.lineApprovedBy2.Y1 = 0.552!
        Me.lineApprovedBy2.Y2 = 0.5520833!
        '
        'txtApprover
        '
        Me.txtApprover.ClassName = "Header"
        Me.txtApprover.Height = 0.2!
        Me.txtApprover.Left = 1.385!
        Me.txtApprover.Name = "txtApprover"
        Me.txtApprover.Tag = "ApprovedBy"
        Me.txtApprover.Text = Nothing
        Me.txtApprover.Top = 0.604!
        Me.txtApprover.Width = 2.968583!
        '
        'srSpec
        '
        Me.srSpec.CloseBorder = False
        Me.srSpec.Height = 0.08333334!
        Me.srSpec.Left = 0.057!
        Me.srSpec.Name = "srSpec"
        Me.srSpec.Report = Nothing
        Me.srSpec.Top = 1.135!
        Me.srSpec.Width = 7.427083!
        '
        'txtApproverSign
        '
        Me.txtApproverSign.ClassName = "Header"
        Me.txtApproverSign.Height = 0.2!
        Me.txtApproverSign.Left = 1.385!
        Me.txtApproverSign.Name = "txtApproverSign"
        Me.txtApproverSign.Tag = "ApprovedBy"
        Me.txtApproverSign.Text = Nothing
        Me.txtApproverSign.Top = 0.323!
        Me.txtApproverSign.Width = 2.969!
        '
        'txtApprover2Sign
        '
        Me.txtApprover2Sign.ClassName = "Header"
        Me.txtApprover2Sign.Height = 0.2!
        Me.txtApprover2Sign.Left = 4.406!
        Me.txtApprover2Sign.Name = "txtApprover2Sign"
        Me.txtApprover2Sign.Tag = "ApprovedBy"
        Me.txtApprover2Sign.Text = Nothing
        Me.txtApprover2Sign.Top = 0.323!
        Me.txtApprover2Sign.Width = 2.958!
        '
        'txtApprover2
        '
        Me.txtApprover2.ClassName = "Header"
        Me.txtApprover2.Height = 0.2!
        Me.txtApprover2.Left = 4.406!
        Me.txtApprover2.Name = "txtApprover2"
        Me.txtApprover2.Tag = "ApprovedBy"
        Me.txtApprover2.Text = Nothing
        Me.txtApprover2.Top = 0.604!
        Me.txtApprover2.Width = 2.958!
        '
        'txtApproverDate
        '
        Me.txtApproverDate.ClassName = "Header"
        Me.txtApproverDate.Height = 0.2!
        Me.txtApproverDate.Left = 1.385!
        Me.txtApproverDate.Name = "txtApproverDate"
        Me.txtApproverDate.Style = "text-align: left"
        Me.txtApproverDate.Tag = "ApprovedBy"
        Me.txtApproverDate.Text = Nothing
        Me.txtApproverDate.Top = 0.8650001!
        Me.txtApproverDate.Width = 2.969!
        '
        'txtApprover2Date
        '
        Me.txtApprover2Date.ClassName = "Header"
        Me.txtApprover2Date.Height = 0.2!
        Me.txtApprover2Date.Left = 4.406!
        Me.txtApprover2Date.Name = "txtApprover2Date"
        Me.txtApprover2Date.Style = "text-align: left"
        Me.txtApprover2Date.Tag = "ApprovedBy"
        Me.txtApprover2Date.Text = Nothing
        Me.txtApprover2Date.Top = 0.8650001!
        Me.txtApprover2Date.Width = 2.958!
        '
        'GroupHeader1
        '
        Me.GroupHeader1.CanShrink = True
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblEstimateDate, Me.lblDeliveryDate, Me.lblProjectName, Me.lblProjectNumber, Me.lblEstimateName, Me.lblEstimateNumber, Me.lblEstimateDesc, Me.txtEstimateDate, Me.txtDeliveryDate, Me.txtProjectShortName, Me.txtProjectNumber, Me.txtEstimateName, Me.txtRevision, Me.txtProjectDescription, Me.txtHeaderDescription, Me.lblCustom3, Me.txtCustom3, Me.lblCustom4, Me.txtCustom4, Me.lblCustom5, Me.txtCustom5, Me.lblCustom6, Me.txtCustom6, Me.lblCustom7, Me.txtCustom7, Me.lblCustom8, Me.txtCustom8, Me.lblCustom9, Me.txtCustom9, Me.lblCustom10, Me.txtCustom10, Me.lblCustom1, Me.txtCustom1, Me.lblCustom2, Me.txtCustom2, Me.lblProjectDesc, Me.txtProductName, Me.lblProductName, Me.lblDivisionName, Me.txtDivisionName, Me.lblClientProjectNumber, Me.txtClientProjectNumber})
        Me.GroupHeader1.Height = 3.84375!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'lblEstimateDate
        '
        Me.lblEstimateDate.ClassName = "Header"
        Me.lblEstimateDate.Height = 0.1875!
        Me.lblEstimateDate.HyperLink = Nothing
        Me.lblEstimateDate.Left = 0.0!
        Me.lblEstimateDate.Name = "lblEstimateDate"
        Me.lblEstimateDate.Style = "vertical-align: top"
        Me.lblEstimateDate.Text = "Date:"
        Me.lblEstimateDate.Top = 0.0625!
        Me.lblEstimateDate.Width = 1.40625!
        '
        'lblDeliveryDate
        '
        Me.lblDeliveryDate.ClassName = "Header"
        Me.lblDeliveryDate.Height = 0.1875!
        Me.lblDeliveryDate.HyperLink = Nothing
        Me.lblDeliveryDate.Left = 0.0!
        Me.lblDeliveryDate.Name = "lblDeliveryDate"
        Me.lblDeliveryDate.Style = "vertical-align: top"
        Me.lblDeliveryDate.Text = "Delivery Date:"
        Me.lblDeliveryDate.Top = 0.25!
        Me.lblDeliveryDate.Width = 1.40625!
        '
        'lblProjectName
        '
        Me.lblProjectName.ClassName = "Header"
        Me.lblProjectName.Height = 0.1875!
        Me.lblProjectName.HyperLink = Nothing
        Me.lblProjectName.Left = 0.0!
        Me.lblProjectName.Name = "lblProjectName"
        Me.lblProjectName.Style = "vertical-align: top"
        Me.lblProjectName.Text = "Project Name:"
        Me.lblProjectName.Top = 0.8125!
        Me.lblProjectName.Width = 1.40625!
        '
        'lblProjectNumber
        '
        Me.lblProjectNumber.ClassName = "Header"
        Me.lblProjectNumber.Height = 0.1875!
        Me.lblProjectNumber.HyperLink = Nothing
        Me.lblProjectNumber.Left = 0.0!
        Me.lblProjectNumber.Name = "lblProjectNumber"
        Me.lblProjectNumber.Style = "vertical-align: top"
        Me.lblProjectNumber.Text = "Project Number:"
        Me.lblProjectNumber.Top = 1.0!
        Me.lblProjectNumber.Width = 1.40625!
        '
        'lblEstimateName
        '
        Me.lblEstimateName.ClassName = "Header"
        Me.lblEstimateName.Height = 0.1875!
        Me.lblEstimateName.HyperLink = Nothing
        Me.lblEstimateName.Left = 0.0!
        Me.lblEstimateName.Name = "lblEstimateName"
        Me.lblEstimateName.Style = "vertical-align: top"
        Me.lblEstimateName.Text = "Estimate Name:"
        Me.lblEstimateName.Top = 1.456!
        Me.lblEstimateName.Width = 1.40625!
        '
        'lblEstimateNumber
        '
        Me.lblEstimateNumber.ClassName = "Header"
        Me.lblEstimateNumber.Height = 0.1875!
        Me.lblEstimateNumber.HyperLink = Nothing
        Me.lblEstimateNumber.Left = 0.0!
        Me.lblEstimateNumber.Name = "lblEstimateNumber"
        Me.lblEstimateNumber.Style = "vertical-align: top"
        Me.lblEstimateNumber.Text = "Estimate Number:"
        Me.lblEstimateNumber.Top = 1.6435!
        Me.lblEstimateNumber.Width = 1.40625!
        '
        'lblEstimateDesc
        '
        Me.lblEstimateDesc.ClassName = "Header"
        Me.lblEstimateDesc.Height = 0.188!
        Me.lblEstimateDesc.HyperLink = Nothing
        Me.lblEstimateDesc.Left = 0.0!
        Me.lblEstimateDesc.Name = "lblEstimateDesc"
        Me.lblEstimateDesc.Style = "vertical-align: top"
        Me.lblEstimateDesc.Text = "Estimate Description:"
        Me.lblEstimateDesc.Top = 3.64!
        Me.lblEstimateDesc.Width = 1.40625!
        '
        'txtEstimateDate
        '
        Me.txtEstimateDate.CanShrink = True
        Me.txtEstimateDate.ClassName = "Header"
        Me.txtEstimateDate.Height = 0.1875!
        Me.txtEstimateDate.Left = 1.40625!
        Me.txtEstimateDate.Name = "txtEstimateDate"
        Me.txtEstimateDate.OutputFormat = resources.GetString("txtEstimateDate.OutputFormat")
        Me.txtEstimateDate.Style = "vertical-align: top"
        Me.txtEstimateDate.Text = Nothing
        Me.txtEstimateDate.Top = 0.0625!
        Me.txtEstimateDate.Width = 1.90625!
        '
        'txtDeliveryDate
        '
        Me.txtDeliveryDate.CanShrink = True
        Me.txtDeliveryDate.ClassName = "Header"
        Me.txtDeliveryDate.Height = 0.1875!
        Me.txtDeliveryDate.Left = 1.40625!
        Me.txtDeliveryDate.Name = "txtDeliveryDate"
        Me.txtDeliveryDate.OutputFormat = resources.GetString("txtDeliveryDate.OutputFormat")
        Me.txtDeliveryDate.Style = "vertical-align: top"
        Me.txtDeliveryDate.Text = Nothing
        Me.txtDeliveryDate.Top = 0.25!
        Me.txtDeliveryDate.Width = 1.90625!
        '
        'txtProjectShortName
        '
        Me.txtProjectShortName.CanShrink = True
        Me.txtProjectShortName.ClassName = "Header"
        Me.txtProjectShortName.Height = 0.1875!
        Me.txtProjectShortName.Left = 1.40625!
        Me.txtProjectShortName.Name = "txtProjectShortName"
        Me.txtProjectShortName.OutputFormat = resources.GetString("txtProjectShortName.OutputFormat")
        Me.txtProjectShortName.Style = "vertical-align: top"
        Me.txtProjectShortName.Text = Nothing
        Me.txtProjectShortName.Top = 0.8125!
        Me.txtProjectShortName.Width = 5.989583!
        '
        'txtProjectNumber
        '
        Me.txtProjectNumber.CanShrink = True
        Me.txtProjectNumber.ClassName = "Header"
        Me.txtProjectNumber.Height = 0.1875!
        Me.txtProjectNumber.Left = 1.40625!
        Me.txtProjectNumber.Name = "txtProjectNumber"
        Me.txtProjectNumber.OutputFormat = resources.GetString("txtProjectNumber.OutputFormat")
        Me.txtProjectNumber.Style = "vertical-align: top"
        Me.txtProjectNumber.Text = Nothing
        Me.txtProjectNumber.Top = 1.0!
        Me.txtProjectNumber.Width = 1.90625!
        '
        'txtEstimateName
        '
        Me.txtEstimateName.CanShrink = True
        Me.txtEstimateName.ClassName = "Header"
        Me.txtEstimateName.DataField = "EstimateName"
        Me.txtEstimateName.Height = 0.1875!
        Me.txtEstimateName.Left = 1.40625!
        Me.txtEstimateName.Name = "txtEstimateName"
        Me.txtEstimateName.Style = "vertical-align: top"
        Me.txtEstimateName.Text = Nothing
        Me.txtEstimateName.Top = 1.456!
        Me.txtEstimateName.Width = 6.0!
        '
        'txtRevision
        '
        Me.txtRevision.CanShrink = True
        Me.txtRevision.ClassName = "Header"
        Me.txtRevision.Height = 0.1875!
        Me.txtRevision.Left = 1.40625!
        Me.txtRevision.Name = "txtRevision"
        Me.txtRevision.OutputFormat = resources.GetString("txtRevision.OutputFormat")
        Me.txtRevision.Style = "vertical-align: top"
        Me.txtRevision.Text = Nothing
        Me.txtRevision.Top = 1.6435!
        Me.txtRevision.Width = 2.5625!
        '
        'txtProjectDescription
        '
        Me.txtProjectDescription.CanShrink = True
        Me.txtProjectDescription.ClassName = "Header"
        Me.txtProjectDescription.Height = 0.1875!
        Me.txtProjectDescription.Left = 1.40625!
        Me.txtProjectDescription.Name = "txtProjectDescription"
        Me.txtProjectDescription.Style = "vertical-align: top"
        Me.txtProjectDescription.Text = Nothing
        Me.txtProjectDescription.Top = 1.1875!
        Me.txtProjectDescription.Width = 5.989583!
        '
        'txtHeaderDescription
        '
        Me.txtHeaderDescription.CanShrink = True
        Me.txtHeaderDescription.ClassName = "Header"
        Me.txtHeaderDescription.DataField = "EstDescription"
        Me.txtHeaderDescription.Height = 0.188!
        Me.txtHeaderDescription.Left = 1.406!
        Me.txtHeaderDescription.Name = "txtHeaderDescription"
        Me.txtHeaderDescription.Style = "vertical-align: top; white-space: inherit; ddo-wrap-mode: inherit"
        Me.txtHeaderDescription.Text = Nothing
        Me.txtHeaderDescription.Top = 3.64!
        Me.txtHeaderDescription.Width = 5.989583!
        '
        'lblCustom3
        '
        Me.lblCustom3.CanShrink = True
        Me.lblCustom3.ClassName = "Header"
        Me.lblCustom3.Height = 0.15625!
        Me.lblCustom3.Left = 0.0!
        Me.lblCustom3.Name = "lblCustom3"
        Me.lblCustom3.Style = "vertical-align: top; ddo-char-set: 1"
        Me.lblCustom3.Text = Nothing
        Me.lblCustom3.Top = 2.1435!
        Me.lblCustom3.Width = 1.40625!
        '
        'txtCustom3
        '
        Me.txtCustom3.CanShrink = True
        Me.txtCustom3.ClassName = "Header"
        Me.txtCustom3.Height = 0.15625!
        Me.txtCustom3.Left = 1.40625!
        Me.txtCustom3.Name = "txtCustom3"
        Me.txtCustom3.Style = "vertical-align: top; ddo-char-set: 1"
        Me.txtCustom3.Text = Nothing
        Me.txtCustom3.Top = 2.1435!
        Me.txtCustom3.Width = 6.010417!
        '
        'lblCustom4
        '
        Me.lblCustom4.CanShrink = True
        Me.lblCustom4.ClassName = "Header"
        Me.lblCustom4.Height = 0.15625!
        Me.lblCustom4.Left = 0.0!
        Me.lblCustom4.Name = "lblCustom4"
        Me.lblCustom4.Style = "vertical-align: top; ddo-char-set: 1"
        Me.lblCustom4.Text = Nothing
        Me.lblCustom4.Top = 2.29975!
        Me.lblCustom4.Width = 1.40625!
        '
        'txtCustom4
        '
        Me.txtCustom4.CanShrink = True
        Me.txtCustom4.ClassName = "Header"
        Me.txtCustom4.Height = 0.15625!
        Me.txtCustom4.Left = 1.40625!
        Me.txtCustom4.Name = "txtCustom4"
        Me.txtCustom4.Style = "vertical-align: top; ddo-char-set: 1"
        Me.txtCustom4.Text = Nothing
        Me.txtCustom4.Top = 2.29975!
        Me.txtCustom4.Width = 6.010417!
        '
        'lblCustom5
        '
        Me.lblCustom5.CanShrink = True
        Me.lblCustom5.ClassName = "Header"
        Me.lblCustom5.Height = 0.15625!
        Me.lblCustom5.Left = 0.0!
        Me.lblCustom5.Name = "lblCustom5"
        Me.lblCustom5.Style = "vertical-align: top; ddo-char-set: 1"
        Me.lblCustom5.Text = Nothing
        Me.lblCustom5.Top = 2.456!
        Me.lblCustom5.Width = 1.40625!
        '
        'txtCustom5
        '
        Me.txtCustom5.CanShrink = True
        Me.txtCustom5.ClassName = "Header"
        Me.txtCustom5.Height = 0.15625!
        Me.txtCustom5.Left = 1.40625!
        Me.txtCustom5.Name = "txtCustom5"
        Me.txtCustom5.Style = "vertical-align: top; ddo-char-set: 1"
        Me.txtCustom5.Text = Nothing
        Me.txtCustom5.Top = 2.456!
        Me.txtCustom5.Width = 6.010417!
        '
        'lblCustom6
        '
        Me.lblCustom6.CanShrink = True
        Me.lblCustom6.ClassName = "Header"
        Me.lblCustom6.Height = 0.15625!
        Me.lblCustom6.Left = 0.0!
        Me.lblCustom6.Name = "lblCustom6"
        Me.lblCustom6.Style = "vertical-align: top; ddo-char-set: 1"
        Me.lblCustom6.Text = Nothing
        Me.lblCustom6.Top = 2.61225!
        Me.lblCustom6.Width = 1.40625!
        '
        'txtCustom6
        '
        Me.txtCustom6.CanShrink = True
        Me.txtCustom6.ClassName = "Header"
        Me.txtCustom6.Height = 0.15625!
        Me.txtCustom6.Left = 1.40625!
        Me.txtCustom6.Name = "txtCustom6"
        Me.txtCustom6.Style = "vertical-align: top; ddo-char-set: 1"
        Me.txtCustom6.Text = Nothing
        Me.txtCustom6.Top = 2.61225!
        Me.txtCustom6.Width = 6.010417!
        '
        'lblCustom7
        '
        Me.lblCustom7.CanShrink = True
        Me.lblCustom7.ClassName = "Header"
        Me.lblCustom7.Height = 0.15625!
        Me.lblCustom7.Left = 0.0!
        Me.lblCustom7.Name = "lblCustom7"
        Me.lblCustom7.Style = "vertical-align: top; ddo-char-set: 1"
        Me.lblCustom7.Text = Nothing
        Me.lblCustom7.Top = 2.7685!
        Me.lblCustom7.Width = 1.40625!
        '
        'txtCustom7
        '
        Me.txtCustom7.CanShrink = True
        Me.txtCustom7.ClassName = "Header"
        Me.txtCustom7.Height = 0.15625!
        Me.txtCustom7.Left = 1.40625!
        Me.txtCustom7.Name = "txtCustom7"
        Me.txtCustom7.Style = "vertical-align: top; ddo-char-set: 1"
        Me.txtCustom7.Text = Nothing
        Me.txtCustom7.Top = 2.7685!
        Me.txtCustom7.Width = 6.010417!
        '
        'lblCustom8
        '
        Me.lblCustom8.CanShrink = True
        Me.lblCustom8.ClassName = "Header"
        Me.lblCustom8.Height = 0.15625!
        Me.lblCustom8.Left = 0.0!
        Me.lblCustom8.Name = "lblCustom8"
        Me.lblCustom8.Style = "vertical-align: top; ddo-char-set: 1"
        Me.lblCustom8.Text = Nothing
        Me.lblCustom8.Top = 2.92475!
        Me.lblCustom8.Width = 1.40625!
        '
        'txtCustom8
        '
        Me.txtCustom8.CanShrink = True
        Me.txtCustom8.ClassName = "Header"
        Me.txtCustom8.Height = 0.15625!
        Me.txtCustom8.Left = 1.40625!
        Me.txtCustom8.Name = "txtCustom8"
        Me.txtCustom8.Style = "vertical-align: top; ddo-char-set: 1"
        Me.txtCustom8.Text = Nothing
        Me.txtCustom8.Top = 2.92475!
        Me.txtCustom8.Width = 6.010417!
        '
        'lblCustom9
        '
        Me.lblCustom9.CanShrink = True
        Me.lblCustom9.ClassName = "Header"
        Me.lblCustom9.Height = 0.15625!
        Me.lblCustom9.Left = 0.0!
        Me.lblCustom9.Name = "lblCustom9"
        Me.lblCustom9.Style = "vertical-align: top; ddo-char-set: 1"
        Me.lblCustom9.Text = Nothing
        Me.lblCustom9.Top = 3.081!
        Me.lblCustom9.Width = 1.40625!
        '
        'txtCustom9
        '
        Me.txtCustom9.CanShrink = True
        Me.txtCustom9.ClassName = "Header"
        Me.txtCustom9.Height = 0.15625!
        Me.txtCustom9.Left = 1.40625!
        Me.txtCustom9.Name = "txtCustom9"
        Me.txtCustom9.Style = "vertical-align: top; ddo-char-set: 1"
        Me.txtCustom9.Text = Nothing
        Me.txtCustom9.Top = 3.081!
        Me.txtCustom9.Width = 6.010417!
        '
        'lblCustom10
        '
        Me.lblCustom10.CanShrink = True
        Me.lblCustom10.ClassName = "Header"
        Me.lblCustom10.Height = 0.15625!
        Me.lblCustom10.Left = 0.0!
        Me.lblCustom10.Name = "lblCustom10"
        Me.lblCustom10.Style = "vertical-align: top; ddo-char-set: 1"
        Me.lblCustom10.Text = Nothing
        Me.lblCustom10.Top = 3.237!
        Me.lblCustom10.Width = 1.40625!
        '
        'txtCustom10
        '
        Me.txtCustom10.CanShrink = True
        Me.txtCustom10.ClassName = "Header"
        Me.txtCustom10.Height = 0.15625!
        Me.txtCustom10.Left = 1.40625!
        Me.txtCustom10.Name = "txtCustom10"
        Me.txtCustom10.Style = "vertical-align: top; ddo-char-set: 1"
        Me.txtCustom10.Text = Nothing
        Me.txtCustom10.Top = 3.23725!
        Me.txtCustom10.Width = 6.010417!
        '
        'lblCustom1
        '
        Me.lblCustom1.CanShrink = True
        Me.lblCustom1.ClassName = "Header"
        Me.lblCustom1.Height = 0.15625!
        Me.lblCustom1.Left = 0.0!
        Me.lblCustom1.Name = "lblCustom1"
        Me.lblCustom1.Style = "vertical-align: top; ddo-char-set: 1"
        Me.lblCustom1.Text = Nothing
        Me.lblCustom1.Top = 1.831!
        Me.lblCustom1.Width = 1.40625!
        '
        'txtCustom1
        '
        Me.txtCustom1.CanShrink = True
        Me.txtCustom1.ClassName = "Header"
        Me.txtCustom1.Height = 0.15625!
        Me.txtCustom1.Left = 1.40625!
        Me.txtCustom1.Name = "txtCustom1"
        Me.txtCustom1.Style = "vertical-align: top; ddo-char-set: 1"
        Me.txtCustom1.Text = Nothing
        Me.txtCustom1.Top = 1.831!
        Me.txtCustom1.Width = 6.010417!
        '
        'lblCustom2
        '
        Me.lblCustom2.CanShrink = True
        Me.lblCustom2.ClassName = "Header"
        Me.lblCustom2.Height = 0.15625!
        Me.lblCustom2.Left = 0.0!
        Me.lblCustom2.Name = "lblCustom2"
        Me.lblCustom2.Style = "vertical-align: top; ddo-char-set: 1"
        Me.lblCustom2.Text = Nothing
        Me.lblCustom2.Top = 1.98725!
        Me.lblCustom2.Width = 1.40625!
        '
        'txtCustom2
        '
        Me.txtCustom2.CanShrink = True
        Me.txtCustom2.ClassName = "Header"
        Me.txtCustom2.Height = 0.15625!
        Me.txtCustom2.Left = 1.40625!
        Me.txtCustom2.Name = "txtCustom2"
        Me.txtCustom2.Style = "vertical-align: top; ddo-char-set: 1"
        Me.txtCustom2.Text = Nothing
        Me.txtCustom2.Top = 1.98725!
        Me.txtCustom2.Width = 6.010417!
        '
        'lblProjectDesc
        '
        Me.lblProjectDesc.CanShrink = True
        Me.lblProjectDesc.ClassName = "Header"
        Me.lblProjectDesc.Height = 0.1875!
        Me.lblProjectDesc.Left = 0.0!
        Me.lblProjectDesc.Name = "lblProjectDesc"
        Me.lblProjectDesc.Style = "vertical-align: top"
        Me.lblProjectDesc.Text = "Project Description:"
        Me.lblProjectDesc.Top = 1.1875!
        Me.lblProjectDesc.Width = 1.40625!
        '
        'txtProductName
        '
        Me.txtProductName.CanShrink = True
        Me.txtProductName.ClassName = "Header"
        Me.txtProductName.DataField = "ProductName"
        Me.txtProductName.Height = 0.1875!
        Me.txtProductName.Left = 1.406!
        Me.txtProductName.Name = "txtProductName"
        Me.txtProductName.OutputFormat = resources.GetString("txtProductName.OutputFormat")
        Me.txtProductName.Style = "vertical-align: top"
        Me.txtProductName.Text = Nothing
        Me.txtProductName.Top = 0.4375!
        Me.txtProductName.Width = 5.927083!
        '
        'lblProductName
        '
        Me.lblProductName.ClassName = "Header"
        Me.lblProductName.Height = 0.1875!
        Me.lblProductName.HyperLink = Nothing
        Me.lblProductName.Left = 0.0!
        Me.lblProductName.Name = "lblProductName"
        Me.lblProductName.Style = "vertical-align: top"
        Me.lblProductName.Text = "Product Name:"
        Me.lblProductName.Top = 0.4375!
        Me.lblProductName.Width = 1.3125!
        '
        'lblDivisionName
        '
        Me.lblDivisionName.ClassName = "Header"
        Me.lblDivisionName.Height = 0.1875!
        Me.lblDivisionName.HyperLink = Nothing
        Me.lblDivisionName.Left = 0.0!
        Me.lblDivisionName.Name = "lblDivisionName"
        Me.lblDivisionName.Style = "vertical-align: top"
        Me.lblDivisionName.Text = "Division Name:"
        Me.lblDivisionName.Top = 0.625!
        Me.lblDivisionName.Width = 1.3125!
        '
        'txtDivisionName
        '
        Me.txtDivisionName.CanShrink = True
        Me.txtDivisionName.ClassName = "Header"
        Me.txtDivisionName.DataField = "DivisionName"
        Me.txtDivisionName.Height = 0.1875!
        Me.txtDivisionName.Left = 1.406!
        Me.txtDivisionName.Name = "txtDivisionName"
        Me.txtDivisionName.OutputFormat = resources.GetString("txtDivisionName.OutputFormat")
        Me.txtDivisionName.Style = "vertical-align: top"
        Me.txtDivisionName.Text = Nothing
        Me.txtDivisionName.Top = 0.625!
        Me.txtDivisionName.Width = 5.927083!
        '
        'lblClientProjectNumber
        '
        Me.lblClientProjectNumber.ClassName = "Header"
        Me.lblClientProjectNumber.Height = 0.188!
        Me.lblClientProjectNumber.HyperLink = Nothing
        Me.lblClientProjectNumber.Left = 0.0!
        Me.lblClientProjectNumber.Name = "lblClientProjectNumber"
        Me.lblClientProjectNumber.Style = "vertical-align: top"
        Me.lblClientProjectNumber.Text = "Client Project Number:"
        Me.lblClientProjectNumber.Top = 3.44!
        Me.lblClientProjectNumber.Width = 1.40625!
        '
        'txtClientProjectNumber
        '
        Me.txtClientProjectNumber.CanGrow = False
        Me.txtClientProjectNumber.CanShrink = True
        Me.txtClientProjectNumber.ClassName = "Header"
        Me.txtClientProjectNumber.DataField = "ClientProjectNumber"
        Me.txtClientProjectNumber.Height = 0.188!
        Me.txtClientProjectNumber.Left = 1.406!
        Me.txtClientProjectNumber.Name = "txtClientProjectNumber"
        Me.txtClientProjectNumber.Style = "vertical-align: top"
        Me.txtClientProjectNumber.Text = Nothing
        Me.txtClientProjectNumber.Top = 3.44!
        Me.txtClientProjectNumber.Width = 5.989583!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.CanShrink = True
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblEstimateTotal, Me.txtEstimateTotal, Me.txtFooterText, Me.txtSalesDescription, Me.txtSalesTaxAmount, Me.lblGrandTotal, Me.txtGrandTotal, Me.txtSales2Description, Me.txtSalesTax2Amount, Me.lblSalesTaxSubtotal, Me.txtSalesTaxSubtotal, Me.lblContGrandTotal, Me.txtContingency, Me.txtContGrandTotal, Me.txtEstimateTotal1, Me.txtSalesTaxAmount1, Me.txtSalesTaxSubtotal1, Me.txtSalesTax2Amount1, Me.txtGrandTotal1, Me.txtContingency1, Me.txtContGrandTotal1, Me.txtEstimateTotal2, Me.txtSalesTaxAmount2, Me.txtSalesTaxSubtotal2, Me.txtSalesTax2Amount2, Me.txtGrandTotal2, Me.txtContingency2, Me.txtContGrandTotal2, Me.txtEstimateTotal3, Me.txtSalesTaxAmount3, Me.txtSalesTaxSubtotal3, Me.txtSalesTax2Amount3, Me.txtGrandTotal3, Me.txtContingency3, Me.txtContGrandTotal3, Me.txtEstimateTotal4, Me.txtSalesTaxAmount4, Me.txtSalesTaxSubtotal4, Me.txtSalesTax2Amount4, Me.txtGrandTotal4, Me.txtContingency4, Me.txtContGrandTotal4, Me.txtEstimateTotal5, Me.txtSalesTaxAmount5, Me.txtSalesTaxSubtotal5, Me.txtSalesTax2Amount5, Me.txtGrandTotal5, Me.txtContingency5, Me.txtContGrandTotal5, Me.txtEstimateTotal6, Me.txtSalesTaxAmount6, Me.txtSalesTaxSubtotal6, Me.txtSalesTax2Amount6, Me.txtGrandTotal6, Me.txtContingency6, Me.txtContGrandTotal6, Me.lblContingency, Me.lblLaborTotal, Me.txtLaborTotal, Me.lblExpensesTotal, Me.txtExpensesTotal, Me.txtLaborTotalO, Me.txtExpensesTotalO, Me.txtEstimateTotalO, Me.txtSalesTaxAmountO, Me.txtSalesTaxSubtotalO, Me.txtSalesTax2AmountO, Me.txtGrandTotalO, Me.txtContingencyO, Me.txtContGrandTotalO})
        Me.GroupFooter1.Height = 1.864583!
        Me.GroupFooter1.KeepTogether = True
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'lblEstimateTotal
        '
        Me.lblEstimateTotal.ClassName = "TrackingSubject"
        Me.lblEstimateTotal.Height = 0.25!
        Me.lblEstimateTotal.HyperLink = Nothing
        Me.lblEstimateTotal.Left = 4.302!
        Me.lblEstimateTotal.Name = "lblEstimateTotal"
        Me.lblEstimateTotal.Style = "text-align: right; ddo-char-set: 1"
        Me.lblEstimateTotal.Text = "Subtotal"
        Me.lblEstimateTotal.Top = 0.062!
        Me.lblEstimateTotal.Width = 2.03125!
        '
        'txtEstimateTotal
        '
        Me.txtEstimateTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtEstimateTotal.ClassName = "TrackingSubject"
        Me.txtEstimateTotal.Height = 0.234375!
        Me.txtEstimateTotal.Left = 6.395833!
        Me.txtEstimateTotal.Name = "txtEstimateTotal"
        Me.txtEstimateTotal.OutputFormat = resources.GetString("txtEstimateTotal.OutputFormat")
        Me.txtEstimateTotal.Style = "text-align: right; ddo-char-set: 1"
        Me.txtEstimateTotal.Text = Nothing
        Me.txtEstimateTotal.Top = 0.0625!
        Me.txtEstimateTotal.Width = 1.0!
        '
        'txtFooterText
        '
        Me.txtFooterText.CanShrink = True
        Me.txtFooterText.ClassName = "Footer"
        Me.txtFooterText.Height = 0.1458333!
        Me.txtFooterText.Left = 0.0!
        Me.txtFooterText.Name = "txtFooterText"
        Me.txtFooterText.Style = "vertical-align: top"
        Me.txtFooterText.Text = Nothing
        Me.txtFooterText.Top = 1.732!
        Me.txtFooterText.Width = 7.40625!
        '
        'txtSalesDescription
        '
        Me.txtSalesDescription.ClassName = "TrackingSubject"
        Me.txtSalesDescription.Height = 0.2291667!
        Me.txtSalesDescription.Left = 3.125!
        Me.txtSalesDescription.Name = "txtSalesDescription"
        Me.txtSalesDescription.Style = "text-align: right; ddo-char-set: 1"
        Me.txtSalesDescription.Text = "Sales Tax"
        Me.txtSalesDescription.Top = 0.3125!
        Me.txtSalesDescription.Width = 3.203125!
        '
        'txtSalesTaxAmount
        '
        Me.txtSalesTaxAmount.ClassName = "TrackingSubject"
        Me.txtSalesTaxAmount.Height = 0.2291667!
        Me.txtSalesTaxAmount.Left = 6.395833!
        Me.txtSalesTaxAmount.Name = "txtSalesTaxAmount"
        Me.txtSalesTaxAmount.OutputFormat = resources.GetString("txtSalesTaxAmount.OutputFormat")
        Me.txtSalesTaxAmount.Style = "text-align: right; ddo-char-set: 1"
        Me.txtSalesTaxAmount.Text = Nothing
        Me.txtSalesTaxAmount.Top = 0.296875!
        Me.txtSalesTaxAmount.Width = 1.0!
        '
        'lblGrandTotal
        '
        Me.lblGrandTotal.ClassName = "TrackingSubject"
        Me.lblGrandTotal.Height = 0.2291667!
        Me.lblGrandTotal.HyperLink = Nothing
        Me.lblGrandTotal.Left = 3.135!
        Me.lblGrandTotal.Name = "lblGrandTotal"
        Me.lblGrandTotal.Style = "text-align: right; ddo-char-set: 1"
        Me.lblGrandTotal.Text = "Total"
        Me.lblGrandTotal.Top = 1.008!
        Me.lblGrandTotal.Width = 3.203125!
        '
        'txtGrandTotal
        '
        Me.txtGrandTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrandTotal.ClassName = "TrackingSubject"
        Me.txtGrandTotal.Height = 0.234375!
        Me.txtGrandTotal.Left = 6.395!
        Me.txtGrandTotal.Name = "txtGrandTotal"
        Me.txtGrandTotal.OutputFormat = resources.GetString("txtGrandTotal.OutputFormat")
        Me.txtGrandTotal.Style = "text-align: right; ddo-char-set: 1"
        Me.txtGrandTotal.Text = Nothing
        Me.txtGrandTotal.Top = 1.008!
        Me.txtGrandTotal.Width = 1.0!
        '
        'txtSales2Description
        '
        Me.txtSales2Description.ClassName = "TrackingSubject"
        Me.txtSales2Description.Height = 0.2291667!
        Me.txtSales2Description.Left = 3.135!
        Me.txtSales2Description.Name = "txtSales2Description"
        Me.txtSales2Description.Style = "text-align: right; ddo-char-set: 1"
        Me.txtSales2Description.Text = "SalesTaxDescription"
        Me.txtSales2Description.Top = 0.772!
        Me.txtSales2Description.Width = 3.203125!
        '
        'txtSalesTax2Amount
        '
        Me.txtSalesTax2Amount.ClassName = "TrackingSubject"
        Me.txtSalesTax2Amount.Height = 0.2291667!
        Me.txtSalesTax2Amount.Left = 6.395!
        Me.txtSalesTax2Amount.Name = "txtSalesTax2Amount"
        Me.txtSalesTax2Amount.OutputFormat = resources.GetString("txtSalesTax2Amount.OutputFormat")
        Me.txtSalesTax2Amount.Style = "text-align: right; ddo-char-set: 1"
        Me.txtSalesTax2Amount.Text = Nothing
        Me.txtSalesTax2Amount.Top = 0.768!
        Me.txtSalesTax2Amount.Width = 1.0!
        '
        'lblSalesTaxSubtotal
        '
        Me.lblSalesTaxSubtotal.ClassName = "TrackingSubject"
        Me.lblSalesTaxSubtotal.Height = 0.23!
        Me.lblSalesTaxSubtotal.HyperLink = Nothing
        Me.lblSalesTaxSubtotal.Left = 3.594!
        Me.lblSalesTaxSubtotal.Name = "lblSalesTaxSubtotal"
        Me.lblSalesTaxSubtotal.Style = "text-align: right; ddo-char-set: 1"
        Me.lblSalesTaxSubtotal.Text = "Total with Sales Tax "
        Me.lblSalesTaxSubtotal.Top = 0.5420001!
        Me.lblSalesTaxSubtotal.Width = 2.75!
        '
        'txtSalesTaxSubtotal
        '
        Me.txtSalesTaxSubtotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtSalesTaxSubtotal.ClassName = "TrackingSubject"
        Me.txtSalesTaxSubtotal.Height = 0.229!
        Me.txtSalesTaxSubtotal.Left = 6.396!
        Me.txtSalesTaxSubtotal.Name = "txtSalesTaxSubtotal"
        Me.txtSalesTaxSubtotal.OutputFormat = resources.GetString("txtSalesTaxSubtotal.OutputFormat")
        Me.txtSalesTaxSubtotal.Style = "text-align: right; ddo-char-set: 1"
        Me.txtSalesTaxSubtotal.Text = Nothing
        Me.txtSalesTaxSubtotal.Top = 0.534!
        Me.txtSalesTaxSubtotal.Width = 1.0!
        '
        'lblContGrandTotal
        '
        Me.lblContGrandTotal.ClassName = "TrackingSubject"
        Me.lblContGrandTotal.Height = 0.2291667!
        Me.lblContGrandTotal.HyperLink = Nothing
        Me.lblContGrandTotal.Left = 3.135!
        Me.lblContGrandTotal.Name = "lblContGrandTotal"
        Me.lblContGrandTotal.Style = "text-align: right; ddo-char-set: 1"
        Me.lblContGrandTotal.Text = "Grand Total"
        Me.lblContGrandTotal.Top = 1.492!
        Me.lblContGrandTotal.Width = 3.203125!
        '
        'txtContingency
        '
        Me.txtContingency.ClassName = "TrackingSubject"
        Me.txtContingency.Height = 0.234375!
        Me.txtContingency.Left = 6.395!
        Me.txtContingency.Name = "txtContingency"
        Me.txtContingency.OutputFormat = resources.GetString("txtContingency.OutputFormat")
        Me.txtContingency.Style = "text-align: right; ddo-char-set: 1"
        Me.txtContingency.Text = Nothing
        Me.txtContingency.Top = 1.242!
        Me.txtContingency.Width = 1.0!
        '
        'txtContGrandTotal
        '
        Me.txtContGrandTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtContGrandTotal.ClassName = "TrackingSubject"
        Me.txtContGrandTotal.Height = 0.234375!
        Me.txtContGrandTotal.Left = 6.396!
        Me.txtContGrandTotal.Name = "txtContGrandTotal"
        Me.txtContGrandTotal.OutputFormat = resources.GetString("txtContGrandTotal.OutputFormat")
        Me.txtContGrandTotal.Style = "text-align: right; ddo-char-set: 1"
        Me.txtContGrandTotal.Text = Nothing
        Me.txtContGrandTotal.Top = 1.482!
        Me.txtContGrandTotal.Width = 1.0!
        '
        'txtEstimateTotal1
        '
        Me.txtEstimateTotal1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtEstimateTotal1.ClassName = "TrackingSubject"
        Me.txtEstimateTotal1.Height = 0.234375!
        Me.txtEstimateTotal1.Left = 1.1875!
        Me.txtEstimateTotal1.Name = "txtEstimateTotal1"
        Me.txtEstimateTotal1.OutputFormat = resources.GetString("txtEstimateTotal1.OutputFormat")
        Me.txtEstimateTotal1.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtEstimateTotal1.Text = Nothing
        Me.txtEstimateTotal1.Top = 0.1875!
        Me.txtEstimateTotal1.Width = 0.75!
        '
        'txtSalesTaxAmount1
        '
        Me.txtSalesTaxAmount1.ClassName = "TrackingSubject"
        Me.txtSalesTaxAmount1.Height = 0.2291667!
        Me.txtSalesTaxAmount1.Left = 1.1875!
        Me.txtSalesTaxAmount1.Name = "txtSalesTaxAmount1"
        Me.txtSalesTaxAmount1.OutputFormat = resources.GetString("txtSalesTaxAmount1.OutputFormat")
        Me.txtSalesTaxAmount1.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtSalesTaxAmount1.Text = Nothing
        Me.txtSalesTaxAmount1.Top = 0.421875!
        Me.txtSalesTaxAmount1.Visible = False
        Me.txtSalesTaxAmount1.Width = 0.75!
        '
        'txtSalesTaxSubtotal1
        '
        Me.txtSalesTaxSubtotal1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtSalesTaxSubtotal1.ClassName = "TrackingSubject"
        Me.txtSalesTaxSubtotal1.Height = 0.229!
        Me.txtSalesTaxSubtotal1.Left = 1.1875!
        Me.txtSalesTaxSubtotal1.Name = "txtSalesTaxSubtotal1"
        Me.txtSalesTaxSubtotal1.OutputFormat = resources.GetString("txtSalesTaxSubtotal1.OutputFormat")
        Me.txtSalesTaxSubtotal1.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtSalesTaxSubtotal1.Text = Nothing
        Me.txtSalesTaxSubtotal1.Top = 0.6927083!
        Me.txtSalesTaxSubtotal1.Width = 0.75!
        '
        'txtSalesTax2Amount1
        '
        Me.txtSalesTax2Amount1.ClassName = "TrackingSubject"
        Me.txtSalesTax2Amount1.Height = 0.2291667!
        Me.txtSalesTax2Amount1.Left = 1.1875!
        Me.txtSalesTax2Amount1.Name = "txtSalesTax2Amount1"
        Me.txtSalesTax2Amount1.OutputFormat = resources.GetString("txtSalesTax2Amount1.OutputFormat")
        Me.txtSalesTax2Amount1.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtSalesTax2Amount1.Text = Nothing
        Me.txtSalesTax2Amount1.Top = 0.9427083!
        Me.txtSalesTax2Amount1.Visible = False
        Me.txtSalesTax2Amount1.Width = 0.75!
        '
        'txtGrandTotal1
        '
        Me.txtGrandTotal1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrandTotal1.ClassName = "TrackingSubject"
        Me.txtGrandTotal1.Height = 0.234375!
        Me.txtGrandTotal1.Left = 1.1875!
        Me.txtGrandTotal1.Name = "txtGrandTotal1"
        Me.txtGrandTotal1.OutputFormat = resources.GetString("txtGrandTotal1.OutputFormat")
        Me.txtGrandTotal1.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtGrandTotal1.Text = Nothing
        Me.txtGrandTotal1.Top = 1.192708!
        Me.txtGrandTotal1.Width = 0.75!
        '
        'txtContingency1
        '
        Me.txtContingency1.ClassName = "TrackingSubject"
        Me.txtContingency1.Height = 0.234375!
        Me.txtContingency1.Left = 1.1875!
        Me.txtContingency1.Name = "txtContingency1"
        Me.txtContingency1.OutputFormat = resources.GetString("txtContingency1.OutputFormat")
        Me.txtContingency1.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtContingency1.Text = Nothing
        Me.txtContingency1.Top = 1.262153!
        Me.txtContingency1.Width = 1.0!
        '
        'txtContGrandTotal1
        '
        Me.txtContGrandTotal1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtContGrandTotal1.ClassName = "TrackingSubject"
        Me.txtContGrandTotal1.Height = 0.234375!
        Me.txtContGrandTotal1.Left = 1.1875!
        Me.txtContGrandTotal1.Name = "txtContGrandTotal1"
        Me.txtContGrandTotal1.OutputFormat = resources.GetString("txtContGrandTotal1.OutputFormat")
        Me.txtContGrandTotal1.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtContGrandTotal1.Text = Nothing
        Me.txtContGrandTotal1.Top = 1.331597!
        Me.txtContGrandTotal1.Width = 1.0!
        '
        'txtEstimateTotal2
        '
        Me.txtEstimateTotal2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtEstimateTotal2.ClassName = "TrackingSubject"
        Me.txtEstimateTotal2.Height = 0.234375!
        Me.txtEstimateTotal2.Left = 1.1875!
        Me.txtEstimateTotal2.Name = "txtEstimateTotal2"
        Me.txtEstimateTotal2.OutputFormat = resources.GetString("txtEstimateTotal2.OutputFormat")
        Me.txtEstimateTotal2.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtEstimateTotal2.Text = Nothing
        Me.txtEstimateTotal2.Top = 0.1875!
        Me.txtEstimateTotal2.Width = 0.75!
        '
        'txtSalesTaxAmount2
        '
        Me.txtSalesTaxAmount2.ClassName = "TrackingSubject"
        Me.txtSalesTaxAmount2.Height = 0.2291667!
        Me.txtSalesTaxAmount2.Left = 1.1875!
        Me.txtSalesTaxAmount2.Name = "txtSalesTaxAmount2"
        Me.txtSalesTaxAmount2.OutputFormat = resources.GetString("txtSalesTaxAmount2.OutputFormat")
        Me.txtSalesTaxAmount2.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtSalesTaxAmount2.Text = Nothing
        Me.txtSalesTaxAmount2.Top = 0.421875!
        Me.txtSalesTaxAmount2.Visible = False
        Me.txtSalesTaxAmount2.Width = 0.75!
        '
        'txtSalesTaxSubtotal2
        '
        Me.txtSalesTaxSubtotal2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtSalesTaxSubtotal2.ClassName = "TrackingSubject"
        Me.txtSalesTaxSubtotal2.Height = 0.229!
        Me.txtSalesTaxSubtotal2.Left = 1.1875!
        Me.txtSalesTaxSubtotal2.Name = "txtSalesTaxSubtotal2"
        Me.txtSalesTaxSubtotal2.OutputFormat = resources.GetString("txtSalesTaxSubtotal2.OutputFormat")
        Me.txtSalesTaxSubtotal2.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtSalesTaxSubtotal2.Text = Nothing
        Me.txtSalesTaxSubtotal2.Top = 0.6927083!
        Me.txtSalesTaxSubtotal2.Width = 0.75!
        '
        'txtSalesTax2Amount2
        '
        Me.txtSalesTax2Amount2.ClassName = "TrackingSubject"
        Me.txtSalesTax2Amount2.Height = 0.2291667!
        Me.txtSalesTax2Amount2.Left = 1.1875!
        Me.txtSalesTax2Amount2.Name = "txtSalesTax2Amount2"
        Me.txtSalesTax2Amount2.OutputFormat = resources.GetString("txtSalesTax2Amount2.OutputFormat")
        Me.txtSalesTax2Amount2.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtSalesTax2Amount2.Text = Nothing
        Me.txtSalesTax2Amount2.Top = 0.9427083!
        Me.txtSalesTax2Amount2.Visible = False
        Me.txtSalesTax2Amount2.Width = 0.75!
        '
        'txtGrandTotal2
        '
        Me.txtGrandTotal2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrandTotal2.ClassName = "TrackingSubject"
        Me.txtGrandTotal2.Height = 0.234375!
        Me.txtGrandTotal2.Left = 1.1875!
        Me.txtGrandTotal2.Name = "txtGrandTotal2"
        Me.txtGrandTotal2.OutputFormat = resources.GetString("txtGrandTotal2.OutputFormat")
        Me.txtGrandTotal2.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtGrandTotal2.Text = Nothing
        Me.txtGrandTotal2.Top = 1.192708!
        Me.txtGrandTotal2.Width = 0.75!
        '
        'txtContingency2
        '
        Me.txtContingency2.ClassName = "TrackingSubject"
        Me.txtContingency2.Height = 0.234375!
        Me.txtContingency2.Left = 1.1875!
        Me.txtContingency2.Name = "txtContingency2"
        Me.txtContingency2.OutputFormat = resources.GetString("txtContingency2.OutputFormat")
        Me.txtContingency2.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtContingency2.Text = Nothing
        Me.txtContingency2.Top = 1.262153!
        Me.txtContingency2.Width = 1.0!
        '
        'txtContGrandTotal2
        '
        Me.txtContGrandTotal2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtContGrandTotal2.ClassName = "TrackingSubject"
        Me.txtContGrandTotal2.Height = 0.234375!
        Me.txtContGrandTotal2.Left = 1.1875!
        Me.txtContGrandTotal2.Name = "txtContGrandTotal2"
        Me.txtContGrandTotal2.OutputFormat = resources.GetString("txtContGrandTotal2.OutputFormat")
        Me.txtContGrandTotal2.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtContGrandTotal2.Text = Nothing
        Me.txtContGrandTotal2.Top = 1.331597!
        Me.txtContGrandTotal2.Width = 1.0!
        '
        'txtEstimateTotal3
        '
        Me.txtEstimateTotal3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtEstimateTotal3.ClassName = "TrackingSubject"
        Me.txtEstimateTotal3.Height = 0.234375!
        Me.txtEstimateTotal3.Left = 1.1875!
        Me.txtEstimateTotal3.Name = "txtEstimateTotal3"
        Me.txtEstimateTotal3.OutputFormat = resources.GetString("txtEstimateTotal3.OutputFormat")
        Me.txtEstimateTotal3.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtEstimateTotal3.Text = Nothing
        Me.txtEstimateTotal3.Top = 0.1875!
        Me.txtEstimateTotal3.Width = 0.75!
        '
        'txtSalesTaxAmount3
        '
        Me.txtSalesTaxAmount3.ClassName = "TrackingSubject"
        Me.txtSalesTaxAmount3.Height = 0.2291667!
        Me.txtSalesTaxAmount3.Left = 1.1875!
        Me.txtSalesTaxAmount3.Name = "txtSalesTaxAmount3"
        Me.txtSalesTaxAmount3.OutputFormat = resources.GetString("txtSalesTaxAmount3.OutputFormat")
        Me.txtSalesTaxAmount3.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtSalesTaxAmount3.Text = Nothing
        Me.txtSalesTaxAmount3.Top = 0.421875!
        Me.txtSalesTaxAmount3.Visible = False
        Me.txtSalesTaxAmount3.Width = 0.75!
        '
        'txtSalesTaxSubtotal3
        '
        Me.txtSalesTaxSubtotal3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtSalesTaxSubtotal3.ClassName = "TrackingSubject"
        Me.txtSalesTaxSubtotal3.Height = 0.229!
        Me.txtSalesTaxSubtotal3.Left = 1.1875!
        Me.txtSalesTaxSubtotal3.Name = "txtSalesTaxSubtotal3"
        Me.txtSalesTaxSubtotal3.OutputFormat = resources.GetString("txtSalesTaxSubtotal3.OutputFormat")
        Me.txtSalesTaxSubtotal3.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtSalesTaxSubtotal3.Text = Nothing
        Me.txtSalesTaxSubtotal3.Top = 0.6927083!
        Me.txtSalesTaxSubtotal3.Width = 0.75!
        '
        'txtSalesTax2Amount3
        '
        Me.txtSalesTax2Amount3.ClassName = "TrackingSubject"
        Me.txtSalesTax2Amount3.Height = 0.2291667!
        Me.txtSalesTax2Amount3.Left = 1.1875!
        Me.txtSalesTax2Amount3.Name = "txtSalesTax2Amount3"
        Me.txtSalesTax2Amount3.OutputFormat = resources.GetString("txtSalesTax2Amount3.OutputFormat")
        Me.txtSalesTax2Amount3.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtSalesTax2Amount3.Text = Nothing
        Me.txtSalesTax2Amount3.Top = 0.9427083!
        Me.txtSalesTax2Amount3.Visible = False
        Me.txtSalesTax2Amount3.Width = 0.75!
        '
        'txtGrandTotal3
        '
        Me.txtGrandTotal3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrandTotal3.ClassName = "TrackingSubject"
        Me.txtGrandTotal3.Height = 0.234375!
        Me.txtGrandTotal3.Left = 1.1875!
        Me.txtGrandTotal3.Name = "txtGrandTotal3"
        Me.txtGrandTotal3.OutputFormat = resources.GetString("txtGrandTotal3.OutputFormat")
        Me.txtGrandTotal3.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtGrandTotal3.Text = Nothing
        Me.txtGrandTotal3.Top = 1.192708!
        Me.txtGrandTotal3.Width = 0.75!
        '
        'txtContingency3
        '
        Me.txtContingency3.ClassName = "TrackingSubject"
        Me.txtContingency3.Height = 0.234375!
        Me.txtContingency3.Left = 1.1875!
        Me.txtContingency3.Name = "txtContingency3"
        Me.txtContingency3.OutputFormat = resources.GetString("txtContingency3.OutputFormat")
        Me.txtContingency3.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtContingency3.Text = Nothing
        Me.txtContingency3.Top = 1.262153!
        Me.txtContingency3.Width = 1.0!
        '
        'txtContGrandTotal3
        '
        Me.txtContGrandTotal3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtContGrandTotal3.ClassName = "TrackingSubject"
        Me.txtContGrandTotal3.Height = 0.234375!
        Me.txtContGrandTotal3.Left = 1.1875!
        Me.txtContGrandTotal3.Name = "txtContGrandTotal3"
        Me.txtContGrandTotal3.OutputFormat = resources.GetString("txtContGrandTotal3.OutputFormat")
        Me.txtContGrandTotal3.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtContGrandTotal3.Text = Nothing
        Me.txtContGrandTotal3.Top = 1.331597!
        Me.txtContGrandTotal3.Width = 1.0!
        '
        'txtEstimateTotal4
        '
        Me.txtEstimateTotal4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtEstimateTotal4.ClassName = "TrackingSubject"
        Me.txtEstimateTotal4.Height = 0.234375!
        Me.txtEstimateTotal4.Left = 1.1875!
        Me.txtEstimateTotal4.Name = "txtEstimateTotal4"
        Me.txtEstimateTotal4.OutputFormat = resources.GetString("txtEstimateTotal4.OutputFormat")
        Me.txtEstimateTotal4.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtEstimateTotal4.Text = Nothing
        Me.txtEstimateTotal4.Top = 0.1875!
        Me.txtEstimateTotal4.Width = 0.75!
        '
        'txtSalesTaxAmount4
        '
        Me.txtSalesTaxAmount4.ClassName = "TrackingSubject"
        Me.txtSalesTaxAmount4.Height = 0.2291667!
        Me.txtSalesTaxAmount4.Left = 1.1875!
        Me.txtSalesTaxAmount4.Name = "txtSalesTaxAmount4"
        Me.txtSalesTaxAmount4.OutputFormat = resources.GetString("txtSalesTaxAmount4.OutputFormat")
        Me.txtSalesTaxAmount4.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtSalesTaxAmount4.Text = Nothing
        Me.txtSalesTaxAmount4.Top = 0.421875!
        Me.txtSalesTaxAmount4.Visible = False
        Me.txtSalesTaxAmount4.Width = 0.75!
        '
        'txtSalesTaxSubtotal4
        '
        Me.txtSalesTaxSubtotal4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtSalesTaxSubtotal4.ClassName = "TrackingSubject"
        Me.txtSalesTaxSubtotal4.Height = 0.229!
        Me.txtSalesTaxSubtotal4.Left = 1.1875!
        Me.txtSalesTaxSubtotal4.Name = "txtSalesTaxSubtotal4"
        Me.txtSalesTaxSubtotal4.OutputFormat = resources.GetString("txtSalesTaxSubtotal4.OutputFormat")
        Me.txtSalesTaxSubtotal4.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtSalesTaxSubtotal4.Text = Nothing
        Me.txtSalesTaxSubtotal4.Top = 0.6927083!
        Me.txtSalesTaxSubtotal4.Width = 0.75!
        '
        'txtSalesTax2Amount4
        '
        Me.txtSalesTax2Amount4.ClassName = "TrackingSubject"
        Me.txtSalesTax2Amount4.Height = 0.2291667!
        Me.txtSalesTax2Amount4.Left = 1.1875!
        Me.txtSalesTax2Amount4.Name = "txtSalesTax2Amount4"
        Me.txtSalesTax2Amount4.OutputFormat = resources.GetString("txtSalesTax2Amount4.OutputFormat")
        Me.txtSalesTax2Amount4.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtSalesTax2Amount4.Text = Nothing
        Me.txtSalesTax2Amount4.Top = 0.9427083!
        Me.txtSalesTax2Amount4.Visible = False
        Me.txtSalesTax2Amount4.Width = 0.75!
        '
        'txtGrandTotal4
        '
        Me.txtGrandTotal4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrandTotal4.ClassName = "TrackingSubject"
        Me.txtGrandTotal4.Height = 0.234375!
        Me.txtGrandTotal4.Left = 1.1875!
        Me.txtGrandTotal4.Name = "txtGrandTotal4"
        Me.txtGrandTotal4.OutputFormat = resources.GetString("txtGrandTotal4.OutputFormat")
        Me.txtGrandTotal4.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtGrandTotal4.Text = Nothing
        Me.txtGrandTotal4.Top = 1.192708!
        Me.txtGrandTotal4.Width = 0.75!
        '
        'txtContingency4
        '
        Me.txtContingency4.ClassName = "TrackingSubject"
        Me.txtContingency4.Height = 0.234375!
        Me.txtContingency4.Left = 1.1875!
        Me.txtContingency4.Name = "txtContingency4"
        Me.txtContingency4.OutputFormat = resources.GetString("txtContingency4.OutputFormat")
        Me.txtContingency4.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtContingency4.Text = Nothing
        Me.txtContingency4.Top = 1.262153!
        Me.txtContingency4.Width = 1.0!
        '
        'txtContGrandTotal4
        '
        Me.txtContGrandTotal4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtContGrandTotal4.ClassName = "TrackingSubject"
        Me.txtContGrandTotal4.Height = 0.234375!
        Me.txtContGrandTotal4.Left = 1.1875!
        Me.txtContGrandTotal4.Name = "txtContGrandTotal4"
        Me.txtContGrandTotal4.OutputFormat = resources.GetString("txtContGrandTotal4.OutputFormat")
        Me.txtContGrandTotal4.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtContGrandTotal4.Text = Nothing
        Me.txtContGrandTotal4.Top = 1.331597!
        Me.txtContGrandTotal4.Width = 1.0!
        '
        'txtEstimateTotal5
        '
        Me.txtEstimateTotal5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtEstimateTotal5.ClassName = "TrackingSubject"
        Me.txtEstimateTotal5.Height = 0.234375!
        Me.txtEstimateTotal5.Left = 1.1875!
        Me.txtEstimateTotal5.Name = "txtEstimateTotal5"
        Me.txtEstimateTotal5.OutputFormat = resources.GetString("txtEstimateTotal5.OutputFormat")
        Me.txtEstimateTotal5.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtEstimateTotal5.Text = Nothing
        Me.txtEstimateTotal5.Top = 0.1875!
        Me.txtEstimateTotal5.Width = 0.75!
        '
        'txtSalesTaxAmount5
        '
        Me.txtSalesTaxAmount5.ClassName = "TrackingSubject"
        Me.txtSalesTaxAmount5.Height = 0.2291667!
        Me.txtSalesTaxAmount5.Left = 1.1875!
        Me.txtSalesTaxAmount5.Name = "txtSalesTaxAmount5"
        Me.txtSalesTaxAmount5.OutputFormat = resources.GetString("txtSalesTaxAmount5.OutputFormat")
        Me.txtSalesTaxAmount5.Style = "text-align: right; ddo-char-set: 1"
        Me.txtSalesTaxAmount5.Text = Nothing
        Me.txtSalesTaxAmount5.Top = 0.375!
        Me.txtSalesTaxAmount5.Visible = False
        Me.txtSalesTaxAmount5.Width = 0.75!
        '
        'txtSalesTaxSubtotal5
        '
        Me.txtSalesTaxSubtotal5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtSalesTaxSubtotal5.ClassName = "TrackingSubject"
        Me.txtSalesTaxSubtotal5.Height = 0.229!
        Me.txtSalesTaxSubtotal5.Left = 1.1875!
        Me.txtSalesTaxSubtotal5.Name = "txtSalesTaxSubtotal5"
        Me.txtSalesTaxSubtotal5.OutputFormat = resources.GetString("txtSalesTaxSubtotal5.OutputFormat")
        Me.txtSalesTaxSubtotal5.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtSalesTaxSubtotal5.Text = Nothing
        Me.txtSalesTaxSubtotal5.Top = 0.6927083!
        Me.txtSalesTaxSubtotal5.Width = 0.75!
        '
        'txtSalesTax2Amount5
        '
        Me.txtSalesTax2Amount5.ClassName = "TrackingSubject"
        Me.txtSalesTax2Amount5.Height = 0.2291667!
        Me.txtSalesTax2Amount5.Left = 1.1875!
        Me.txtSalesTax2Amount5.Name = "txtSalesTax2Amount5"
        Me.txtSalesTax2Amount5.OutputFormat = resources.GetString("txtSalesTax2Amount5.OutputFormat")
        Me.txtSalesTax2Amount5.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtSalesTax2Amount5.Text = Nothing
        Me.txtSalesTax2Amount5.Top = 0.9427083!
        Me.txtSalesTax2Amount5.Visible = False
        Me.txtSalesTax2Amount5.Width = 0.75!
        '
        'txtGrandTotal5
        '
        Me.txtGrandTotal5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrandTotal5.ClassName = "TrackingSubject"
        Me.txtGrandTotal5.Height = 0.234375!
        Me.txtGrandTotal5.Left = 1.1875!
        Me.txtGrandTotal5.Name = "txtGrandTotal5"
        Me.txtGrandTotal5.OutputFormat = resources.GetString("txtGrandTotal5.OutputFormat")
        Me.txtGrandTotal5.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtGrandTotal5.Text = Nothing
        Me.txtGrandTotal5.Top = 1.192708!
        Me.txtGrandTotal5.Width = 0.75!
        '
        'txtContingency5
        '
        Me.txtContingency5.ClassName = "TrackingSubject"
        Me.txtContingency5.Height = 0.234375!
        Me.txtContingency5.Left = 1.1875!
        Me.txtContingency5.Name = "txtContingency5"
        Me.txtContingency5.OutputFormat = resources.GetString("txtContingency5.OutputFormat")
        Me.txtContingency5.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtContingency5.Text = Nothing
        Me.txtContingency5.Top = 1.262153!
        Me.txtContingency5.Width = 1.0!
        '
        'txtContGrandTotal5
        '
        Me.txtContGrandTotal5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtContGrandTotal5.ClassName = "TrackingSubject"
        Me.txtContGrandTotal5.Height = 0.234375!
        Me.txtContGrandTotal5.Left = 1.1875!
        Me.txtContGrandTotal5.Name = "txtContGrandTotal5"
        Me.txtContGrandTotal5.OutputFormat = resources.GetString("txtContGrandTotal5.OutputFormat")
        Me.txtContGrandTotal5.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtContGrandTotal5.Text = Nothing
        Me.txtContGrandTotal5.Top = 1.331597!
        Me.txtContGrandTotal5.Width = 1.0!
        '
        'txtEstimateTotal6
        '
        Me.txtEstimateTotal6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtEstimateTotal6.ClassName = "TrackingSubject"
        Me.txtEstimateTotal6.Height = 0.234375!
        Me.txtEstimateTotal6.Left = 1.1875!
        Me.txtEstimateTotal6.Name = "txtEstimateTotal6"
        Me.txtEstimateTotal6.OutputFormat = resources.GetString("txtEstimateTotal6.OutputFormat")
        Me.txtEstimateTotal6.Style = "text-align: right; ddo-char-set: 1"
        Me.txtEstimateTotal6.Text = Nothing
        Me.txtEstimateTotal6.Top = 0.1875!
        Me.txtEstimateTotal6.Width = 0.75!
        '
        'txtSalesTaxAmount6
        '
        Me.txtSalesTaxAmount6.ClassName = "TrackingSubject"
        Me.txtSalesTaxAmount6.Height = 0.2291667!
        Me.txtSalesTaxAmount6.Left = 0.969!
        Me.txtSalesTaxAmount6.Name = "txtSalesTaxAmount6"
        Me.txtSalesTaxAmount6.OutputFormat = resources.GetString("txtSalesTaxAmount6.OutputFormat")
        Me.txtSalesTaxAmount6.Style = "text-align: right; ddo-char-set: 1"
        Me.txtSalesTaxAmount6.Text = Nothing
        Me.txtSalesTaxAmount6.Top = 0.375!
        Me.txtSalesTaxAmount6.Visible = False
        Me.txtSalesTaxAmount6.Width = 0.75!
        '
        'txtSalesTaxSubtotal6
        '
        Me.txtSalesTaxSubtotal6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtSalesTaxSubtotal6.ClassName = "TrackingSubject"
        Me.txtSalesTaxSubtotal6.Height = 0.229!
        Me.txtSalesTaxSubtotal6.Left = 1.1875!
        Me.txtSalesTaxSubtotal6.Name = "txtSalesTaxSubtotal6"
        Me.txtSalesTaxSubtotal6.OutputFormat = resources.GetString("txtSalesTaxSubtotal6.OutputFormat")
        Me.txtSalesTaxSubtotal6.Style = "text-align: right; ddo-char-set: 1"
        Me.txtSalesTaxSubtotal6.Text = Nothing
        Me.txtSalesTaxSubtotal6.Top = 0.6927083!
        Me.txtSalesTaxSubtotal6.Width = 0.75!
        '
        'txtSalesTax2Amount6
        '
        Me.txtSalesTax2Amount6.ClassName = "TrackingSubject"
        Me.txtSalesTax2Amount6.Height = 0.2291667!
        Me.txtSalesTax2Amount6.Left = 1.1875!
        Me.txtSalesTax2Amount6.Name = "txtSalesTax2Amount6"
        Me.txtSalesTax2Amount6.OutputFormat = resources.GetString("txtSalesTax2Amount6.OutputFormat")
        Me.txtSalesTax2Amount6.Style = "text-align: right; ddo-char-set: 1"
        Me.txtSalesTax2Amount6.Text = Nothing
        Me.txtSalesTax2Amount6.Top = 0.9375!
        Me.txtSalesTax2Amount6.Visible = False
        Me.txtSalesTax2Amount6.Width = 0.75!
        '
        'txtGrandTotal6
        '
        Me.txtGrandTotal6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrandTotal6.ClassName = "TrackingSubject"
        Me.txtGrandTotal6.Height = 0.234375!
        Me.txtGrandTotal6.Left = 1.1875!
        Me.txtGrandTotal6.Name = "txtGrandTotal6"
        Me.txtGrandTotal6.OutputFormat = resources.GetString("txtGrandTotal6.OutputFormat")
        Me.txtGrandTotal6.Style = "text-align: right; ddo-char-set: 1"
        Me.txtGrandTotal6.Text = Nothing
        Me.txtGrandTotal6.Top = 1.192708!
        Me.txtGrandTotal6.Width = 0.75!
        '
        'txtContingency6
        '
        Me.txtContingency6.ClassName = "TrackingSubject"
        Me.txtContingency6.Height = 0.234375!
        Me.txtContingency6.Left = 1.1875!
        Me.txtContingency6.Name = "txtContingency6"
        Me.txtContingency6.OutputFormat = resources.GetString("txtContingency6.OutputFormat")
        Me.txtContingency6.Style = "font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtContingency6.Text = Nothing
        Me.txtContingency6.Top = 1.262153!
        Me.txtContingency6.Width = 1.0!
        '
        'txtContGrandTotal6
        '
        Me.txtContGrandTotal6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtContGrandTotal6.ClassName = "TrackingSubject"
        Me.txtContGrandTotal6.Height = 0.234375!
        Me.txtContGrandTotal6.Left = 1.1875!
        Me.txtContGrandTotal6.Name = "txtContGrandTotal6"
        Me.txtContGrandTotal6.OutputFormat = resources.GetString("txtContGrandTotal6.OutputFormat")
        Me.txtContGrandTotal6.Style = "text-align: right; ddo-char-set: 1"
        Me.txtContGrandTotal6.Text = Nothing
        Me.txtContGrandTotal6.Top = 1.331597!
        Me.txtContGrandTotal6.Width = 1.0!
        '
        'lblContingency
        '
        Me.lblContingency.ClassName = "TrackingSubject"
        Me.lblContingency.Height = 0.234375!
        Me.lblContingency.Left = 2.323!
        Me.lblContingency.Name = "lblContingency"
        Me.lblContingency.OutputFormat = resources.GetString("lblContingency.OutputFormat")
        Me.lblContingency.Style = "text-align: right; ddo-char-set: 1"
        Me.lblContingency.Text = "Contingency"
        Me.lblContingency.Top = 1.252!
        Me.lblContingency.Width = 4.015625!
        '
        'lblLaborTotal
        '
        Me.lblLaborTotal.ClassName = "TrackingSubject"
        Me.lblLaborTotal.Height = 0.234375!
        Me.lblLaborTotal.HyperLink = Nothing
        Me.lblLaborTotal.Left = 2.3125!
        Me.lblLaborTotal.Name = "lblLaborTotal"
        Me.lblLaborTotal.Style = "text-align: right; ddo-char-set: 1"
        Me.lblLaborTotal.Text = "Labor Subtotal"
        Me.lblLaborTotal.Top = 0.0!
        Me.lblLaborTotal.Width = 2.09375!
        '
        'txtLaborTotal
        '
        Me.txtLaborTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtLaborTotal.ClassName = "TrackingSubject"
        Me.txtLaborTotal.Height = 0.234375!
        Me.txtLaborTotal.Left = 2.1875!
        Me.txtLaborTotal.Name = "txtLaborTotal"
        Me.txtLaborTotal.OutputFormat = resources.GetString("txtLaborTotal.OutputFormat")
        Me.txtLaborTotal.Style = "text-align: right; ddo-char-set: 1"
        Me.txtLaborTotal.Text = Nothing
        Me.txtLaborTotal.Top = 0.3125!
        Me.txtLaborTotal.Width = 1.0!
        '
        'lblExpensesTotal
        '
        Me.lblExpensesTotal.ClassName = "TrackingSubject"
        Me.lblExpensesTotal.Height = 0.234375!
        Me.lblExpensesTotal.HyperLink = Nothing
        Me.lblExpensesTotal.Left = 2.0625!
        Me.lblExpensesTotal.Name = "lblExpensesTotal"
        Me.lblExpensesTotal.Style = "text-align: right; ddo-char-set: 1"
        Me.lblExpensesTotal.Text = "Expenses Subtotal"
        Me.lblExpensesTotal.Top = 0.0!
        Me.lblExpensesTotal.Width = 2.09375!
        '
        'txtExpensesTotal
        '
        Me.txtExpensesTotal.ClassName = "TrackingSubject"
        Me.txtExpensesTotal.Height = 0.234375!
        Me.txtExpensesTotal.Left = 2.8125!
        Me.txtExpensesTotal.Name = "txtExpensesTotal"
        Me.txtExpensesTotal.OutputFormat = resources.GetString("txtExpensesTotal.OutputFormat")
        Me.txtExpensesTotal.Style = "text-align: right; ddo-char-set: 1"
        Me.txtExpensesTotal.Text = Nothing
        Me.txtExpensesTotal.Top = 0.3125!
        Me.txtExpensesTotal.Width = 1.0!
        '
        'txtLaborTotalO
        '
        Me.txtLaborTotalO.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtLaborTotalO.ClassName = "TrackingSubject"
        Me.txtLaborTotalO.Height = 0.234375!
        Me.txtLaborTotalO.Left = 0.0!
        Me.txtLaborTotalO.Name = "txtLaborTotalO"
        Me.txtLaborTotalO.OutputFormat = resources.GetString("txtLaborTotalO.OutputFormat")
        Me.txtLaborTotalO.Style = "text-align: right; ddo-char-set: 1"
        Me.txtLaborTotalO.Text = Nothing
        Me.txtLaborTotalO.Top = 0.0!
        Me.txtLaborTotalO.Visible = False
        Me.txtLaborTotalO.Width = 1.0!
        '
        'txtExpensesTotalO
        '
        Me.txtExpensesTotalO.ClassName = "TrackingSubject"
        Me.txtExpensesTotalO.Height = 0.234375!
        Me.txtExpensesTotalO.Left = 0.0!
        Me.txtExpensesTotalO.Name = "txtExpensesTotalO"
        Me.txtExpensesTotalO.OutputFormat = resources.GetString("txtExpensesTotalO.OutputFormat")
        Me.txtExpensesTotalO.Style = "text-align: right; ddo-char-set: 1"
        Me.txtExpensesTotalO.Text = Nothing
        Me.txtExpensesTotalO.Top = 0.0!
        Me.txtExpensesTotalO.Visible = False
        Me.txtExpensesTotalO.Width = 1.0!
        '
        'txtEstimateTotalO
        '
        Me.txtEstimateTotalO.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtEstimateTotalO.ClassName = "TrackingSubject"
        Me.txtEstimateTotalO.Height = 0.234375!
        Me.txtEstimateTotalO.Left = 0.021!
        Me.txtEstimateTotalO.Name = "txtEstimateTotalO"
        Me.txtEstimateTotalO.OutputFormat = resources.GetString("txtEstimateTotalO.OutputFormat")
        Me.txtEstimateTotalO.Style = "text-align: right; ddo-char-set: 1"
        Me.txtEstimateTotalO.Text = Nothing
        Me.txtEstimateTotalO.Top = 0.0!
        Me.txtEstimateTotalO.Visible = False
        Me.txtEstimateTotalO.Width = 1.0!
        '
        'txtSalesTaxAmountO
        '
        Me.txtSalesTaxAmountO.ClassName = "TrackingSubject"
        Me.txtSalesTaxAmountO.Height = 0.2291667!
        Me.txtSalesTaxAmountO.Left = 0.021!
        Me.txtSalesTaxAmountO.Name = "txtSalesTaxAmountO"
        Me.txtSalesTaxAmountO.OutputFormat = resources.GetString("txtSalesTaxAmountO.OutputFormat")
        Me.txtSalesTaxAmountO.Style = "text-align: right; ddo-char-set: 1"
        Me.txtSalesTaxAmountO.Text = Nothing
        Me.txtSalesTaxAmountO.Top = 0.004999995!
        Me.txtSalesTaxAmountO.Visible = False
        Me.txtSalesTaxAmountO.Width = 1.0!
        '
        'txtSalesTaxSubtotalO
        '
        Me.txtSalesTaxSubtotalO.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtSalesTaxSubtotalO.ClassName = "TrackingSubject"
        Me.txtSalesTaxSubtotalO.Height = 0.229!
        Me.txtSalesTaxSubtotalO.Left = 0.016!
        Me.txtSalesTaxSubtotalO.Name = "txtSalesTaxSubtotalO"
        Me.txtSalesTaxSubtotalO.OutputFormat = resources.GetString("txtSalesTaxSubtotalO.OutputFormat")
        Me.txtSalesTaxSubtotalO.Style = "text-align: right; ddo-char-set: 1"
        Me.txtSalesTaxSubtotalO.Text = Nothing
        Me.txtSalesTaxSubtotalO.Top = 0.0!
        Me.txtSalesTaxSubtotalO.Visible = False
        Me.txtSalesTaxSubtotalO.Width = 1.0!
        '
        'txtSalesTax2AmountO
        '
        Me.txtSalesTax2AmountO.ClassName = "TrackingSubject"
        Me.txtSalesTax2AmountO.Height = 0.2291667!
        Me.txtSalesTax2AmountO.Left = 0.021!
        Me.txtSalesTax2AmountO.Name = "txtSalesTax2AmountO"
        Me.txtSalesTax2AmountO.OutputFormat = resources.GetString("txtSalesTax2AmountO.OutputFormat")
        Me.txtSalesTax2AmountO.Style = "text-align: right; ddo-char-set: 1"
        Me.txtSalesTax2AmountO.Text = Nothing
        Me.txtSalesTax2AmountO.Top = 0.0!
        Me.txtSalesTax2AmountO.Visible = False
        Me.txtSalesTax2AmountO.Width = 1.0!
        '
        'txtGrandTotalO
        '
        Me.txtGrandTotalO.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGrandTotalO.ClassName = "TrackingSubject"
        Me.txtGrandTotalO.Height = 0.234375!
        Me.txtGrandTotalO.Left = 0.021!
        Me.txtGrandTotalO.Name = "txtGrandTotalO"
        Me.txtGrandTotalO.OutputFormat = resources.GetString("txtGrandTotalO.OutputFormat")
        Me.txtGrandTotalO.Style = "text-align: right; ddo-char-set: 1"
        Me.txtGrandTotalO.Text = Nothing
        Me.txtGrandTotalO.Top = 0.0!
        Me.txtGrandTotalO.Visible = False
        Me.txtGrandTotalO.Width = 1.0!
        '
        'txtContingencyO
        '
        Me.txtContingencyO.ClassName = "TrackingSubject"
        Me.txtContingencyO.Height = 0.234375!
        Me.txtContingencyO.Left = 0.021!
        Me.txtContingencyO.Name = "txtContingencyO"
        Me.txtContingencyO.OutputFormat = resources.GetString("txtContingencyO.OutputFormat")
        Me.txtContingencyO.Style = "text-align: right; ddo-char-set: 1"
        Me.txtContingencyO.Text = Nothing
        Me.txtContingencyO.Top = 0.0!
        Me.txtContingencyO.Visible = False
        Me.txtContingencyO.Width = 1.0!
        '
        'txtContGrandTotalO
        '
        Me.txtContGrandTotalO.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtContGrandTotalO.ClassName = "TrackingSubject"
        Me.txtContGrandTotalO.Height = 0.234375!
        Me.txtContGrandTotalO.Left = 0.0!
        Me.txtContGrandTotalO.Name = "txtContGrandTotalO"
        Me.txtContGrandTotalO.OutputFormat = resources.GetString("txtContGrandTotalO.OutputFormat")
        Me.txtContGrandTotalO.Style = "text-align: right; ddo-char-set: 1"
        Me.txtContGrandTotalO.Text = Nothing
        Me.txtContGrandTotalO.Top = 0.0!
        Me.txtContGrandTotalO.Visible = False
        Me.txtContGrandTotalO.Width = 1.0!
        '
        'rptEstimate
        '
        Me.MasterReport = False
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.552!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.EstimateHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.EstimateFooter)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bol" & _
                    "d; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight:" & _
                    " bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bol" & _
                    "d; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Address", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Header", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "SummarySubject", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "SummaryDescription", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "TrackingSubject", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "TrackingDescription", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "DetailHeader", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "DetailBody", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("vertical-align: bottom; font-size: 14pt; font-weight: bold", "Label", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Footer", "Normal"))
        CType(Me.txtOneLineDescription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtOneLineAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPage2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPage4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPage1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPage3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAddress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblInvoiceHeading, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtBillingAddress, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblApprovedBy, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtApprover, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtApproverSign, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtApprover2Sign, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtApprover2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtApproverDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtApprover2Date, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblEstimateDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblDeliveryDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblProjectName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblProjectNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblEstimateName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblEstimateNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblEstimateDesc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstimateDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDeliveryDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProjectShortName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProjectNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstimateName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRevision, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProjectDescription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeaderDescription, System.ComponentModel.ISupportInitialize).EndInit()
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
        CType(Me.lblProjectDesc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProductName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblProductName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblDivisionName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDivisionName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblClientProjectNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClientProjectNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblEstimateTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstimateTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFooterText, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesDescription, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTaxAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblGrandTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSales2Description, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTax2Amount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblSalesTaxSubtotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTaxSubtotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblContGrandTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtContingency, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtContGrandTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstimateTotal1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTaxAmount1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTaxSubtotal1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTax2Amount1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandTotal1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtContingency1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtContGrandTotal1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstimateTotal2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTaxAmount2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTaxSubtotal2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTax2Amount2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandTotal2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtContingency2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtContGrandTotal2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstimateTotal3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTaxAmount3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTaxSubtotal3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTax2Amount3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandTotal3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtContingency3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtContGrandTotal3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstimateTotal4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTaxAmount4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTaxSubtotal4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTax2Amount4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandTotal4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtContingency4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtContGrandTotal4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstimateTotal5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTaxAmount5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTaxSubtotal5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTax2Amount5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandTotal5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtContingency5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtContGrandTotal5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstimateTotal6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTaxAmount6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTaxSubtotal6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTax2Amount6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandTotal6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtContingency6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtContGrandTotal6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblContingency, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblLaborTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLaborTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblExpensesTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtExpensesTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLaborTotalO, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtExpensesTotalO, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtEstimateTotalO, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTaxAmountO, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTaxSubtotalO, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTax2AmountO, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGrandTotalO, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtContingencyO, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtContGrandTotalO, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

End Class
End Namespace
