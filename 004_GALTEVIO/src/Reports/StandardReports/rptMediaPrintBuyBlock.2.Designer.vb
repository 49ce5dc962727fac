Namespace Reports.StandardReports
Partial Public Class rptMediaPrintBuyBlock
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptMediaPrintBuyBlock))
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
        Me.txtSpace1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblSpace = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblPosition = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblPremiums = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblAdCaption = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblCost = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblOrderClose = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblMaterialClose = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtPosition1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPremiums1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtAd1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCost1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtOrderClose1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMaterialClose1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtClientInvoices1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtVendorInvoices1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtSpace2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPosition2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPremiums2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtAd2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCost2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtOrderClose2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMaterialClose2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtClientInvoices2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtVendorInvoices2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtSpace3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPosition3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPremiums3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtAd3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCost3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtOrderClose3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMaterialClose3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtClientInvoices3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtVendorInvoices3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtSpace4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPosition4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPremiums4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtAd4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCost4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtOrderClose4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMaterialClose4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtClientInvoices4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtVendorInvoices4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtSpace5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPosition5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPremiums5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtAd5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCost5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtOrderClose5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMaterialClose5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtClientInvoices5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtVendorInvoices5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtSpace6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPosition = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPremiums6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtAd6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCost6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtOrderClose6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMaterialClose6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtClientInvoices6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtVendorInvoices6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCostTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtIns = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lineSep1 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.lineSep2 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.lineSep3 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.lineSep4 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.lineSep5 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.lineSep6 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.lineSep7 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.lineSep0 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.lblIssueDate = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtIssueDate1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtIssueDate2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtIssueDate3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtIssueDate4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtIssueDate5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtIssueDate6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Line6 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.lineBorder1 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.lineBorder2 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.lblClientInvoices = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblVendorInvoices = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
        Me.ReportInfo1 = New GrapeCity.ActiveReports.SectionReportModel.ReportInfo
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader
        Me.Image1 = New GrapeCity.ActiveReports.SectionReportModel.Picture
        Me.lblTitle = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblClient = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblProduct = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblCampaign = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblProject = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblWorksheet = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtClient = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtProduct = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCampaign = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtProject = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtWorksheet = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblRev = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtRevNum = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblProjectDates = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblReportDates = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtProjectDates = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtReportDates = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblWorksheetDates = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtWorksheetDates = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblRptType = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtRptType = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Line5 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter
        Me.Shape3 = New GrapeCity.ActiveReports.SectionReportModel.Shape
        Me.txtInsMonthGrandTotal1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtInsMonthGrandTotal2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtInsMonthGrandTotal3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtInsMonthGrandTotal4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtInsMonthGrandTotal5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtInsMonthGrandTotal6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtInsGrandTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCostGrandTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCostMonthGrandTotal1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCostMonthGrandTotal2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCostMonthGrandTotal3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCostMonthGrandTotal4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCostMonthGrandTotal5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCostMonthGrandTotal6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Line8 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lineGrandTotalSep1 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.lineGrandTotalSep2 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.lineGrandTotalSep3 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.lineGrandTotalSep4 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.lineGrandTotalSep5 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.lineGrandTotalSep6 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.Line20 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.Line21 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.Line22 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.Line23 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.Line24 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtTaxGrandTotal1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTaxGrandTotal2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTaxGrandTotal3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTaxGrandTotal4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTaxGrandTotal5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTaxGrandTotal6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtGrandTotal1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtGrandTotal2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtGrandTotal3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtGrandTotal4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtGrandTotal5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtGrandTotal6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox27 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.MarketHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Me.txtMarket = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.MarketFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        Me.PublicationHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Me.Shape2 = New GrapeCity.ActiveReports.SectionReportModel.Shape
        Me.txtMediaCompanyName = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblCirculation = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtCirculation = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblFrequency = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtFrequency = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.lblMonth1 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblMonth2 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblMonth3 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblMonth4 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblMonth5 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblMonth6 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblIns = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lblTotalCost = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.Line2 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.Line3 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.Line4 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.PublicationFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        Me.txtInsMonthPubTotal1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtInsMonthPubTotal2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtInsMonthPubTotal3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtInsMonthPubTotal4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtInsMonthPubTotal5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtInsMonthPubTotal6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtInsPubTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCostPubTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCostMonthPubTotal1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCostMonthPubTotal2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCostMonthPubTotal3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCostMonthPubTotal4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCostMonthPubTotal5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtCostMonthPubTotal6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Line12 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.Label8 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.lineTotalSep1 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.lineTotalSep2 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.lineTotalSep3 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.lineTotalSep4 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.lineTotalSep5 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.lineTotalSep6 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.Line7 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.Line14 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.Line16 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.Line17 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.Line11 = New GrapeCity.ActiveReports.SectionReportModel.Line
        Me.lblTaxes = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtSalesTaxTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTaxPubTotal1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTaxPubTotal2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTaxPubTotal3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTaxPubTotal4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTaxPubTotal5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtTaxPubTotal6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Label3 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.txtPubSubTotal1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPubSubTotal2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPubSubTotal3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPubSubTotal4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPubSubTotal5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtPubSubTotal6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        CType(Me.txtSpace1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblSpace, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPosition, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPremiums, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblAdCaption, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblCost, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblOrderClose, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMaterialClose, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPosition1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPremiums1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAd1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCost1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOrderClose1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMaterialClose1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClientInvoices1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtVendorInvoices1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSpace2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPosition2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPremiums2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAd2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCost2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOrderClose2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMaterialClose2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClientInvoices2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtVendorInvoices2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSpace3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPosition3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPremiums3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAd3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCost3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOrderClose3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMaterialClose3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClientInvoices3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtVendorInvoices3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSpace4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPosition4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPremiums4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAd4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCost4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOrderClose4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMaterialClose4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClientInvoices4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtVendorInvoices4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSpace5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPosition5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPremiums5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAd5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCost5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOrderClose5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMaterialClose5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClientInvoices5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtVendorInvoices5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSpace6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPosition, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPremiums6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAd6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCost6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtOrderClose6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMaterialClose6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClientInvoices6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtVendorInvoices6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCostTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtIns, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblIssueDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtIssueDate1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtIssueDate2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtIssueDate3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtIssueDate4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtIssueDate5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtIssueDate6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblClientInvoices, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblVendorInvoices, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ReportInfo1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblClient, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblProduct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblCampaign, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblProject, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblWorksheet, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClient, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProduct, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCampaign, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProject, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtWorksheet, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblRev, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRevNum, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblProjectDates, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblReportDates, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProjectDates, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtReportDates, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblWorksheetDates, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtWorksheetDates, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblRptType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRptType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInsMonthGrandTotal1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInsMonthGrandTotal2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInsMonthGrandTotal3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInsMonthGrandTotal4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInsMonthGrandTotal5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInsMonthGrandTotal6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInsGrandTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCostGrandTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCostMonthGrandTotal1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCostMonthGrandTotal2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCostMonthGrandTotal3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCostMonthGrandTotal4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCostMonthGrandTotal5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCostMonthGrandTotal6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTaxGrandTotal1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTaxGrandTotal2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTaxGrandTotal3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTaxGrandTotal4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTaxGrandTotal5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTaxGrandTotal6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotal1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotal2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotal3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotal4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotal5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGrandTotal6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox27, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMarket, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMediaCompanyName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblCirculation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCirculation, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblFrequency, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFrequency, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMonth1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMonth2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMonth3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMonth4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMonth5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMonth6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblIns, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTotalCost, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInsMonthPubTotal1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInsMonthPubTotal2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInsMonthPubTotal3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInsMonthPubTotal4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInsMonthPubTotal5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInsMonthPubTotal6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInsPubTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCostPubTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCostMonthPubTotal1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCostMonthPubTotal2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCostMonthPubTotal3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCostMonthPubTotal4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCostMonthPubTotal5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCostMonthPubTotal6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTaxes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTaxTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTaxPubTotal1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTaxPubTotal2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTaxPubTotal3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTaxPubTotal4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTaxPubTotal5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTaxPubTotal6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPubSubTotal1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPubSubTotal2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPubSubTotal3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPubSubTotal4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPubSubTotal5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPubSubTotal6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'PageHeader
        '
        Me.PageHeader.Height = 0.0!
        Me.PageHeader.Name = "PageHeader"
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtSpace1, Me.lblSpace, Me.lblPosition, Me.lblPremiums, Me.lblAdCaption, Me.lblCost, Me.lblOrderClose, Me.lblMaterialClose, Me.txtPosition1, Me.txtPremiums1, Me.txtAd1, Me.txtCost1, Me.txtOrderClose1, Me.txtMaterialClose1, Me.txtClientInvoices1, Me.txtVendorInvoices1, Me.txtSpace2, Me.txtPosition2, Me.txtPremiums2, Me.txtAd2, Me.txtCost2, Me.txtOrderClose2, Me.txtMaterialClose2, Me.txtClientInvoices2, Me.txtVendorInvoices2, Me.txtSpace3, Me.txtPosition3, Me.txtPremiums3, Me.txtAd3, Me.txtCost3, Me.txtOrderClose3, Me.txtMaterialClose3, Me.txtClientInvoices3, Me.txtVendorInvoices3, Me.txtSpace4, Me.txtPosition4, Me.txtPremiums4, Me.txtAd4, Me.txtCost4, Me.txtOrderClose4, Me.txtMaterialClose4, Me.txtClientInvoices4, Me.txtVendorInvoices4, Me.txtSpace5, Me.txtPosition5, Me.txtPremiums5, Me.txtAd5, Me.txtCost5, Me.txtOrderClose5, Me.txtMaterialClose5, Me.txtClientInvoices5, Me.txtVendorInvoices5, Me.txtSpace6, Me.txtPosition, Me.txtPremiums6, Me.txtAd6, Me.txtCost6, Me.txtOrderClose6, Me.txtMaterialClose6, Me.txtClientInvoices6, Me.txtVendorInvoices6, Me.txtCostTotal, Me.txtIns, Me.lineSep1, Me.lineSep2, Me.lineSep3, Me.lineSep4, Me.lineSep5, Me.lineSep6, Me.lineSep7, Me.lineSep0, Me.lblIssueDate, Me.txtIssueDate1, Me.txtIssueDate2, Me.txtIssueDate3, Me.txtIssueDate4, Me.txtIssueDate5, Me.txtIssueDate6, Me.Line6, Me.lineBorder1, Me.lineBorder2, Me.lblClientInvoices, Me.lblVendorInvoices})
        Me.Detail.Height = 1.814167!
        Me.Detail.KeepTogether = True
        Me.Detail.Name = "Detail"
        '
        'txtSpace1
        '
        Me.txtSpace1.CanGrow = False
        Me.txtSpace1.DataField = "Space1"
        Me.txtSpace1.Height = 0.2!
        Me.txtSpace1.Left = 1.55!
        Me.txtSpace1.Name = "txtSpace1"
        Me.txtSpace1.Style = "white-space: nowrap"
        Me.txtSpace1.Text = Nothing
        Me.txtSpace1.Top = 0.22!
        Me.txtSpace1.Visible = False
        Me.txtSpace1.Width = 1.15!
        '
        'lblSpace
        '
        Me.lblSpace.Height = 0.2!
        Me.lblSpace.HyperLink = Nothing
        Me.lblSpace.Left = 0.05500012!
        Me.lblSpace.Name = "lblSpace"
        Me.lblSpace.Style = "font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.lblSpace.Text = "Space:"
        Me.lblSpace.Top = 0.22!
        Me.lblSpace.Width = 1.4!
        '
        'lblPosition
        '
        Me.lblPosition.Height = 0.2!
        Me.lblPosition.HyperLink = Nothing
        Me.lblPosition.Left = 0.055!
        Me.lblPosition.Name = "lblPosition"
        Me.lblPosition.Style = "font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.lblPosition.Text = "Position:"
        Me.lblPosition.Top = 0.4220001!
        Me.lblPosition.Width = 1.4!
        '
        'lblPremiums
        '
        Me.lblPremiums.Height = 0.2!
        Me.lblPremiums.HyperLink = Nothing
        Me.lblPremiums.Left = 0.055!
        Me.lblPremiums.Name = "lblPremiums"
        Me.lblPremiums.Style = "font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.lblPremiums.Text = "Premiums:"
        Me.lblPremiums.Top = 0.6249999!
        Me.lblPremiums.Width = 1.4!
        '
        'lblAdCaption
        '
        Me.lblAdCaption.Height = 0.2!
        Me.lblAdCaption.HyperLink = Nothing
        Me.lblAdCaption.Left = 0.055!
        Me.lblAdCaption.Name = "lblAdCaption"
        Me.lblAdCaption.Style = "font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.lblAdCaption.Text = "Ad:"
        Me.lblAdCaption.Top = 0.837!
        Me.lblAdCaption.Width = 1.4!
        '
        'lblCost
        '
        Me.lblCost.Height = 0.2!
        Me.lblCost.HyperLink = Nothing
        Me.lblCost.Left = 0.055!
        Me.lblCost.Name = "lblCost"
        Me.lblCost.Style = "font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.lblCost.Text = "Gross Cost:"
        Me.lblCost.Top = 1.039!
        Me.lblCost.Width = 1.4!
        '
        'lblOrderClose
        '
        Me.lblOrderClose.Height = 0.2!
        Me.lblOrderClose.HyperLink = Nothing
        Me.lblOrderClose.Left = 0.055!
        Me.lblOrderClose.Name = "lblOrderClose"
        Me.lblOrderClose.Style = "font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.lblOrderClose.Text = "Order Close:"
        Me.lblOrderClose.Top = 1.251!
        Me.lblOrderClose.Width = 1.4!
        '
        'lblMaterialClose
        '
        Me.lblMaterialClose.Height = 0.2!
        Me.lblMaterialClose.HyperLink = Nothing
        Me.lblMaterialClose.Left = 0.055!
        Me.lblMaterialClose.Name = "lblMaterialClose"
        Me.lblMaterialClose.Style = "font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.lblMaterialClose.Text = "Material Close:"
        Me.lblMaterialClose.Top = 1.461!
        Me.lblMaterialClose.Width = 1.4!
        '
        'txtPosition1
        '
        Me.txtPosition1.CanGrow = False
        Me.txtPosition1.DataField = "Position1"
        Me.txtPosition1.Height = 0.2!
        Me.txtPosition1.Left = 1.55!
        Me.txtPosition1.Name = "txtPosition1"
        Me.txtPosition1.Style = "white-space: nowrap"
        Me.txtPosition1.Text = Nothing
        Me.txtPosition1.Top = 0.4220001!
        Me.txtPosition1.Visible = False
        Me.txtPosition1.Width = 1.15!
        '
        'txtPremiums1
        '
        Me.txtPremiums1.DataField = "Premiums1"
        Me.txtPremiums1.Height = 0.2!
        Me.txtPremiums1.Left = 1.55!
        Me.txtPremiums1.Name = "txtPremiums1"
        Me.txtPremiums1.Text = Nothing
        Me.txtPremiums1.Top = 0.6249999!
        Me.txtPremiums1.Visible = False
        Me.txtPremiums1.Width = 1.15!
        '
        'txtAd1
        '
        Me.txtAd1.CanGrow = False
        Me.txtAd1.DataField = "AdCaption1"
        Me.txtAd1.Height = 0.2!
        Me.txtAd1.Left = 1.55!
        Me.txtAd1.Name = "txtAd1"
        Me.txtAd1.Style = "white-space: nowrap"
        Me.txtAd1.Text = Nothing
        Me.txtAd1.Top = 0.837!
        Me.txtAd1.Visible = False
        Me.txtAd1.Width = 1.15!
        '
        'txtCost1
        '
        Me.txtCost1.CanGrow = False
        Me.txtCost1.DataField = "Cost1"
        Me.txtCost1.Height = 0.2!
        Me.txtCost1.Left = 1.55!
        Me.txtCost1.Name = "txtCost1"
        Me.txtCost1.OutputFormat = resources.GetString("txtCost1.OutputFormat")
        Me.txtCost1.Style = "text-align: right; white-space: nowrap"
        Me.txtCost1.Text = Nothing
        Me.txtCost1.Top = 1.039!
        Me.txtCost1.Visible = False
        Me.txtCost1.Width = 1.15!
        '
        'txtOrderClose1
        '
        Me.txtOrderClose1.CanGrow = False
        Me.txtOrderClose1.DataField = "UserDate1_1"
        Me.txtOrderClose1.Height = 0.2!
        Me.txtOrderClose1.Left = 1.55!
        Me.txtOrderClose1.Name = "txtOrderClose1"
        Me.txtOrderClose1.OutputFormat = resources.GetString("txtOrderClose1.OutputFormat")
        Me.txtOrderClose1.Text = Nothing
        Me.txtOrderClose1.Top = 1.251!
        Me.txtOrderClose1.Visible = False
        Me.txtOrderClose1.Width = 1.15!
        '
        'txtMaterialClose1
        '
        Me.txtMaterialClose1.CanGrow = False
        Me.txtMaterialClose1.DataField = "UserDate2_1"
        Me.txtMaterialClose1.Height = 0.2!
        Me.txtMaterialClose1.Left = 1.55!
        Me.txtMaterialClose1.Name = "txtMaterialClose1"
        Me.txtMaterialClose1.OutputFormat = resources.GetString("txtMaterialClose1.OutputFormat")
        Me.txtMaterialClose1.Text = Nothing
        Me.txtMaterialClose1.Top = 1.461!
        Me.txtMaterialClose1.Visible = False
        Me.txtMaterialClose1.Width = 1.15!
        '
        'txtClientInvoices1
        '
        Me.txtClientInvoices1.DataField = "ClientInvoices1"
        Me.txtClientInvoices1.Height = 0.01!
        Me.txtClientInvoices1.Left = 1.55!
        Me.txtClientInvoices1.Name = "txtClientInvoices1"
        Me.txtClientInvoices1.OutputFormat = resources.GetString("txtClientInvoices1.OutputFormat")
        Me.txtClientInvoices1.Text = Nothing
        Me.txtClientInvoices1.Top = 1.663!
        Me.txtClientInvoices1.Visible = False
        Me.txtClientInvoices1.Width = 1.15!
        '
        'txtVendorInvoices1
        '
        Me.txtVendorInvoices1.DataField = "VendorInvoices1"
        Me.txtVendorInvoices1.Height = 0.01!
        Me.txtVendorInvoices1.Left = 1.55!
        Me.txtVendorInvoices1.Name = "txtVendorInvoices1"
        Me.txtVendorInvoices1.OutputFormat = resources.GetString("txtVendorInvoices1.OutputFormat")
        Me.txtVendorInvoices1.Text = Nothing
        Me.txtVendorInvoices1.Top = 1.7!
        Me.txtVendorInvoices1.Visible = False
        Me.txtVendorInvoices1.Width = 1.15!
        '
        'txtSpace2
        '
        Me.txtSpace2.CanGrow = False
        Me.txtSpace2.DataField = "Space2"
        Me.txtSpace2.Height = 0.2!
        Me.txtSpace2.Left = 2.8!
        Me.txtSpace2.Name = "txtSpace2"
        Me.txtSpace2.Style = "white-space: nowrap"
        Me.txtSpace2.Text = Nothing
        Me.txtSpace2.Top = 0.22!
        Me.txtSpace2.Visible = False
        Me.txtSpace2.Width = 1.15!
        '
        'txtPosition2
        '
        Me.txtPosition2.CanGrow = False
        Me.txtPosition2.DataField = "Position2"
        Me.txtPosition2.Height = 0.2!
        Me.txtPosition2.Left = 2.8!
        Me.txtPosition2.Name = "txtPosition2"
        Me.txtPosition2.Style = "white-space: nowrap"
        Me.txtPosition2.Text = Nothing
        Me.txtPosition2.Top = 0.4220001!
        Me.txtPosition2.Visible = False
        Me.txtPosition2.Width = 1.15!
        '
        'txtPremiums2
        '
        Me.txtPremiums2.DataField = "Premiums2"
        Me.txtPremiums2.Height = 0.2!
        Me.txtPremiums2.Left = 2.8!
        Me.txtPremiums2.Name = "txtPremiums2"
        Me.txtPremiums2.Text = Nothing
        Me.txtPremiums2.Top = 0.6249999!
        Me.txtPremiums2.Visible = False
        Me.txtPremiums2.Width = 1.15!
        '
        'txtAd2
        '
        Me.txtAd2.CanGrow = False
        Me.txtAd2.DataField = "AdCaption2"
        Me.txtAd2.Height = 0.2!
        Me.txtAd2.Left = 2.8!
        Me.txtAd2.Name = "txtAd2"
        Me.txtAd2.Style = "white-space: nowrap"
        Me.txtAd2.Text = Nothing
        Me.txtAd2.Top = 0.837!
        Me.txtAd2.Visible = False
        Me.txtAd2.Width = 1.15!
        '
        'txtCost2
        '
        Me.txtCost2.CanGrow = False
        Me.txtCost2.DataField = "Cost2"
        Me.txtCost2.Height = 0.2!
        Me.txtCost2.Left = 2.8!
        Me.txtCost2.Name = "txtCost2"
        Me.txtCost2.OutputFormat = resources.GetString("txtCost2.OutputFormat")
        Me.txtCost2.Style = "text-align: right; white-space: nowrap"
        Me.txtCost2.Text = Nothing
        Me.txtCost2.Top = 1.039!
        Me.txtCost2.Visible = False
        Me.txtCost2.Width = 1.15!
        '
        'txtOrderClose2
        '
        Me.txtOrderClose2.CanGrow = False
        Me.txtOrderClose2.DataField = "UserDate1_2"
        Me.txtOrderClose2.Height = 0.2!
        Me.txtOrderClose2.Left = 2.8!
        Me.txtOrderClose2.Name = "txtOrderClose2"
        Me.txtOrderClose2.OutputFormat = resources.GetString("txtOrderClose2.OutputFormat")
        Me.txtOrderClose2.Text = Nothing
        Me.txtOrderClose2.Top = 1.251!
        Me.txtOrderClose2.Visible = False
        Me.txtOrderClose2.Width = 1.15!
        '
        'txtMaterialClose2
        '
        Me.txtMaterialClose2.CanGrow = False
        Me.txtMaterialClose2.DataField = "UserDate2_2"
        Me.txtMaterialClose2.Height = 0.2!
        Me.txtMaterialClose2.Left = 2.8!
        Me.txtMaterialClose2.Name = "txtMaterialClose2"
        Me.txtMaterialClose2.OutputFormat = resources.GetString("txtMaterialClose2.OutputFormat")
        Me.txtMaterialClose2.Text = Nothing
        Me.txtMaterialClose2.Top = 1.461!
        Me.txtMaterialClose2.Visible = False
        Me.txtMaterialClose2.Width = 1.15!
        '
        'txtClientInvoices2
        '
        Me.txtClientInvoices2.DataField = "ClientInvoices2"
        Me.txtClientInvoices2.Height = 0.01!
        Me.txtClientInvoices2.Left = 2.8!
        Me.txtClientInvoices2.Name = "txtClientInvoices2"
        Me.txtClientInvoices2.OutputFormat = resources.GetString("txtClientInvoices2.OutputFormat")
        Me.txtClientInvoices2.Text = Nothing
        Me.txtClientInvoices2.Top = 1.663!
        Me.txtClientInvoices2.Visible = False
        Me.txtClientInvoices2.Width = 1.15!
        '
        'txtVendorInvoices2
        '
        Me.txtVendorInvoices2.DataField = "VendorInvoices2"
        Me.txtVendorInvoices2.Height = 0.01!
        Me.txtVendorInvoices2.Left = 2.8!
        Me.txtVendorInvoices2.Name = "txtVendorInvoices2"
        Me.txtVendorInvoices2.OutputFormat = resources.GetString("txtVendorInvoices2.OutputFormat")
        Me.txtVendorInvoices2.Text = Nothing
        Me.txtVendorInvoices2.Top = 1.7!
        Me.txtVendorInvoices2.Visible = False
        Me.txtVendorInvoices2.Width = 1.15!
        '
        'txtSpace3
        '
        Me.txtSpace3.CanGrow = False
        Me.txtSpace3.DataField = "Space3"
        Me.txtSpace3.Height = 0.2!
        Me.txtSpace3.Left = 4.051!
        Me.txtSpace3.Name = "txtSpace3"
        Me.txtSpace3.Style = "white-space: nowrap"
        Me.txtSpace3.Text = Nothing
        Me.txtSpace3.Top = 0.22!
        Me.txtSpace3.Visible = False
        Me.txtSpace3.Width = 1.15!
        '
        'txtPosition3
        '
        Me.txtPosition3.CanGrow = False
        Me.txtPosition3.DataField = "Position3"
        Me.txtPosition3.Height = 0.2!
        Me.txtPosition3.Left = 4.051!
        Me.txtPosition3.Name = "txtPosition3"
        Me.txtPosition3.Style = "white-space: nowrap"
        Me.txtPosition3.Text = Nothing
        Me.txtPosition3.Top = 0.4220001!
        Me.txtPosition3.Visible = False
        Me.txtPosition3.Width = 1.15!
        '
        'txtPremiums3
        '
        Me.txtPremiums3.DataField = "Premiums3"
        Me.txtPremiums3.Height = 0.2!
        Me.txtPremiums3.Left = 4.051!
        Me.txtPremiums3.Name = "txtPremiums3"
        Me.txtPremiums3.Text = Nothing
        Me.txtPremiums3.Top = 0.6249999!
        Me.txtPremiums3.Visible = False
        Me.txtPremiums3.Width = 1.15!
        '
        'txtAd3
        '
        Me.txtAd3.CanGrow = False
        Me.txtAd3.DataField = "AdCaption3"
        Me.txtAd3.Height = 0.2!
        Me.txtAd3.Left = 4.051!
        Me.txtAd3.Name = "txtAd3"
        Me.txtAd3.Style = "white-space: nowrap"
        Me.txtAd3.Text = Nothing
        Me.txtAd3.Top = 0.837!
        Me.txtAd3.Visible = False
        Me.txtAd3.Width = 1.15!
        '
        'txtCost3
        '
        Me.txtCost3.CanGrow = False
        Me.txtCost3.DataField = "Cost3"
        InitializeComponentPart2()
        InitializeComponentPart3()
        InitializeComponentPart4()
    End Sub
End Class
End Namespace
