Namespace Reports.StandardReports
Partial Public Class rptMediaPrintBuyCalendar
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

#Region "ActiveReports Designer generated code"
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptMediaPrintBuyCalendar))
		Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
		Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
		Me.txtSpace = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtIns = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtGross = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthCount1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthCount2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthCount3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthCount4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthCount5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthCount6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthCount7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthCount8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthCount9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthCount10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthCount11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthCount12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthCount13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtComment = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthPubDates1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthPubDates2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthPubDates3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthPubDates4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthPubDates5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthPubDates6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthPubDates7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthPubDates8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthPubDates9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthPubDates10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthPubDates11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthPubDates12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthPubDates13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
		Me.ReportInfo1 = New GrapeCity.ActiveReports.SectionReportModel.ReportInfo()
		Me.MarketHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
		Me.txtMarket = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.MarketFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
		Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
		Me.Image1 = New GrapeCity.ActiveReports.SectionReportModel.Picture()
		Me.lblTitle = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.lblClient = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.lblProduct = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.lblCampaign = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.lblProject = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.lblWorksheet = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.txtClient = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtProduct = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtCampaign = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtProject = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtWorksheet = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.lblRev = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.txtRevNum = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.lblProjectDates = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.lblReportDates = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.txtProjectDates = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtReportDates = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Line5 = New GrapeCity.ActiveReports.SectionReportModel.Line()
		Me.lblWorksheetDates = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.txtWorksheetDates = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.lblRptType = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.txtRptType = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
		Me.txtMonthTotal1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthTotal2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthTotal3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthTotal4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthTotal5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthTotal6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthTotal7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthTotal8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthTotal9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthTotal10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthTotal11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthTotal12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMonthTotal13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtCostGrandTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Label3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.Label5 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.txtTaxesGrandTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtGrandTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.txtTotalIns = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.PublicationHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
		Me.txtMediaCompanyName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.lblMonth1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.lblMonth2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.lblMonth4 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.lblMonth3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.lblMonth6 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.lblMonth5 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.lblMonth8 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.lblMonth7 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.lblMonth10 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.lblMonth9 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.lblMonth12 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.lblMonth11 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.lblMonth13 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.lblCirculation = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
		Me.txtCirculation = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.lblTotalCost = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.lblFrequency = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.txtFrequency = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.lblCost = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.lblIns = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.PublicationFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
		Me.Line2 = New GrapeCity.ActiveReports.SectionReportModel.Line()
		Me.Line3 = New GrapeCity.ActiveReports.SectionReportModel.Line()
		Me.Line4 = New GrapeCity.ActiveReports.SectionReportModel.Line()
		Me.lblPublicationTotal = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.lblTaxes = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.lblMediaAndTaxes = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.txtCostSubtotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtPublicationIns = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtPublicationMonth1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtPublicationMonth2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtPublicationMonth3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtPublicationMonth4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtPublicationMonth5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtPublicationMonth6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtPublicationMonth7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtPublicationMonth8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtPublicationMonth9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtPublicationMonth10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtPublicationMonth11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtPublicationMonth12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtPublicationMonth13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtTaxSubtotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtSubtotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		CType(Me.txtSpace, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtIns, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtGross, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtCost, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthCount1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthCount2, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthCount3, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthCount4, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthCount5, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthCount6, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthCount7, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthCount8, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthCount9, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthCount10, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthCount11, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthCount12, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthCount13, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtComment, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthPubDates1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthPubDates2, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthPubDates3, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthPubDates4, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthPubDates5, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthPubDates6, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthPubDates7, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthPubDates8, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthPubDates9, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthPubDates10, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthPubDates11, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthPubDates12, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthPubDates13, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.ReportInfo1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMarket, System.ComponentModel.ISupportInitialize).BeginInit()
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
		CType(Me.txtMonthTotal1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthTotal2, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthTotal3, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthTotal4, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthTotal5, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthTotal6, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthTotal7, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthTotal8, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthTotal9, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthTotal10, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthTotal11, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthTotal12, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMonthTotal13, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtCostGrandTotal, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label3, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label4, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label5, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtTaxesGrandTotal, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtGrandTotal, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtTotalIns, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMediaCompanyName, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblMonth1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblMonth2, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblMonth4, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblMonth3, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblMonth6, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblMonth5, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblMonth8, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblMonth7, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblMonth10, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblMonth9, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblMonth12, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblMonth11, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblMonth13, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblCirculation, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtCirculation, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblTotalCost, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblFrequency, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtFrequency, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblCost, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblIns, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblPublicationTotal, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblTaxes, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblMediaAndTaxes, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtCostSubtotal, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtPublicationIns, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtPublicationMonth1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtPublicationMonth2, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtPublicationMonth3, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtPublicationMonth4, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtPublicationMonth5, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtPublicationMonth6, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtPublicationMonth7, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtPublicationMonth8, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtPublicationMonth9, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtPublicationMonth10, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtPublicationMonth11, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtPublicationMonth12, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtPublicationMonth13, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtTaxSubtotal, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtSubtotal, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
		'
		'PageHeader
		'
		Me.PageHeader.Height = 0!
		Me.PageHeader.Name = "PageHeader"
		'
		'Detail
		'
		Me.Detail.ColumnSpacing = 0!
		Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtSpace, Me.txtIns, Me.txtGross, Me.txtCost, Me.txtMonthCount1, Me.txtMonthCount2, Me.txtMonthCount3, Me.txtMonthCount4, Me.txtMonthCount5, Me.txtMonthCount6, Me.txtMonthCount7, Me.txtMonthCount8, Me.txtMonthCount9, Me.txtMonthCount10, Me.txtMonthCount11, Me.txtMonthCount12, Me.txtMonthCount13, Me.txtComment, Me.txtMonthPubDates1, Me.txtMonthPubDates2, Me.txtMonthPubDates3, Me.txtMonthPubDates4, Me.txtMonthPubDates5, Me.txtMonthPubDates6, Me.txtMonthPubDates7, Me.txtMonthPubDates8, Me.txtMonthPubDates9, Me.txtMonthPubDates10, Me.txtMonthPubDates11, Me.txtMonthPubDates12, Me.txtMonthPubDates13})
		Me.Detail.Height = 0.3645833!
		Me.Detail.Name = "Detail"
		'
		'txtSpace
		'
		Me.txtSpace.DataField = "SpaceDescription"
		Me.txtSpace.Height = 0.2!
		Me.txtSpace.Left = 0!
		Me.txtSpace.Name = "txtSpace"
		Me.txtSpace.Text = Nothing
		Me.txtSpace.Top = 0!
		Me.txtSpace.Width = 2.5!
		'
		'txtIns
		'
		Me.txtIns.DataField = "TotalCount"
		Me.txtIns.Height = 0.2!
		Me.txtIns.Left = 3.656979!
		Me.txtIns.Name = "txtIns"
		Me.txtIns.Style = "font-family: Microsoft Sans Serif; font-size: 10pt; ddo-char-set: 0"
		Me.txtIns.Text = Nothing
		Me.txtIns.Top = 0!
		Me.txtIns.Width = 0.5!
		'
		'txtGross
		'
		Me.txtGross.DataField = "Cost"
		Me.txtGross.Height = 0.2!
		Me.txtGross.Left = 2.573!
		Me.txtGross.Name = "txtGross"
		Me.txtGross.OutputFormat = resources.GetString("txtGross.OutputFormat")
		Me.txtGross.Style = "text-align: right"
		Me.txtGross.Text = Nothing
		Me.txtGross.Top = 0!
		Me.txtGross.Width = 1!
		'
		'txtCost
		'
		Me.txtCost.DataField = "TotalGross"
		Me.txtCost.Height = 0.2!
		Me.txtCost.Left = 9.356001!
		Me.txtCost.Name = "txtCost"
		Me.txtCost.OutputFormat = resources.GetString("txtCost.OutputFormat")
		Me.txtCost.Style = "font-family: Microsoft Sans Serif; font-size: 10pt; ddo-char-set: 0"
		Me.txtCost.Text = Nothing
		Me.txtCost.Top = 0!
		Me.txtCost.Width = 1!
		'
		'txtMonthCount1
		'
		Me.txtMonthCount1.DataField = "Month1Count"
		Me.txtMonthCount1.Height = 0.2!
		Me.txtMonthCount1.Left = 4.16!
		Me.txtMonthCount1.Name = "txtMonthCount1"
		Me.txtMonthCount1.Style = "font-family: Microsoft Sans Serif; font-size: 10pt; ddo-char-set: 0"
		Me.txtMonthCount1.Text = Nothing
		Me.txtMonthCount1.Top = 6.519258E-09!
		Me.txtMonthCount1.Visible = False
		Me.txtMonthCount1.Width = 0.4!
		'
		'txtMonthCount2
		'
		Me.txtMonthCount2.DataField = "Month2Count"
		Me.txtMonthCount2.Height = 0.2!
		Me.txtMonthCount2.Left = 4.56!
		Me.txtMonthCount2.Name = "txtMonthCount2"
		Me.txtMonthCount2.Style = "font-family: Microsoft Sans Serif; font-size: 10pt; ddo-char-set: 0"
		Me.txtMonthCount2.Text = Nothing
		Me.txtMonthCount2.Top = 6.519258E-09!
		Me.txtMonthCount2.Visible = False
		Me.txtMonthCount2.Width = 0.4!
		'
		'txtMonthCount3
		'
		Me.txtMonthCount3.DataField = "Month3Count"
		Me.txtMonthCount3.Height = 0.2!
		Me.txtMonthCount3.Left = 4.965!
		Me.txtMonthCount3.Name = "txtMonthCount3"
		Me.txtMonthCount3.Style = "font-family: Microsoft Sans Serif; font-size: 10pt; ddo-char-set: 0"
		Me.txtMonthCount3.Text = Nothing
		Me.txtMonthCount3.Top = 6.519258E-09!
		Me.txtMonthCount3.Visible = False
		Me.txtMonthCount3.Width = 0.4!
		'
		'txtMonthCount4
		'
		Me.txtMonthCount4.DataField = "Month4Count"
		Me.txtMonthCount4.Height = 0.2!
		Me.txtMonthCount4.Left = 5.36!
		Me.txtMonthCount4.Name = "txtMonthCount4"
		Me.txtMonthCount4.Style = "font-family: Microsoft Sans Serif; font-size: 10pt; ddo-char-set: 0"
		Me.txtMonthCount4.Text = Nothing
		Me.txtMonthCount4.Top = 6.519258E-09!
		Me.txtMonthCount4.Visible = False
		Me.txtMonthCount4.Width = 0.4!
		'
		'txtMonthCount5
		'
		Me.txtMonthCount5.DataField = "Month5Count"
		Me.txtMonthCount5.Height = 0.2!
		Me.txtMonthCount5.Left = 5.765!
		Me.txtMonthCount5.Name = "txtMonthCount5"
		Me.txtMonthCount5.Style = "font-family: Microsoft Sans Serif; font-size: 10pt; ddo-char-set: 0"
		Me.txtMonthCount5.Text = Nothing
		Me.txtMonthCount5.Top = 6.519258E-09!
		Me.txtMonthCount5.Visible = False
		Me.txtMonthCount5.Width = 0.4!
		'
		'txtMonthCount6
		'
		Me.txtMonthCount6.DataField = "Month6Count"
		Me.txtMonthCount6.Height = 0.2!
		Me.txtMonthCount6.Left = 6.165!
		Me.txtMonthCount6.Name = "txtMonthCount6"
		Me.txtMonthCount6.Style = "font-family: Microsoft Sans Serif; font-size: 10pt; ddo-char-set: 0"
		Me.txtMonthCount6.Text = Nothing
		Me.txtMonthCount6.Top = 6.519258E-09!
		Me.txtMonthCount6.Visible = False
		Me.txtMonthCount6.Width = 0.4!
		'
		'txtMonthCount7
		'
		Me.txtMonthCount7.DataField = "Month7Count"
		Me.txtMonthCount7.Height = 0.2!
		Me.txtMonthCount7.Left = 6.565001!
		Me.txtMonthCount7.Name = "txtMonthCount7"
		Me.txtMonthCount7.Style = "font-family: Microsoft Sans Serif; font-size: 10pt; ddo-char-set: 0"
		Me.txtMonthCount7.Text = Nothing
		Me.txtMonthCount7.Top = 6.519258E-09!
		Me.txtMonthCount7.Visible = False
		Me.txtMonthCount7.Width = 0.4!
		'
		'txtMonthCount8
		'
		Me.txtMonthCount8.DataField = "Month8Count"
		Me.txtMonthCount8.Height = 0.2!
		Me.txtMonthCount8.Left = 6.965!
		Me.txtMonthCount8.Name = "txtMonthCount8"
		Me.txtMonthCount8.Style = "font-family: Microsoft Sans Serif; font-size: 10pt; ddo-char-set: 0"
		Me.txtMonthCount8.Text = Nothing
		Me.txtMonthCount8.Top = 6.519258E-09!
		Me.txtMonthCount8.Visible = False
		Me.txtMonthCount8.Width = 0.4!
		'
		'txtMonthCount9
		'
		Me.txtMonthCount9.DataField = "Month9Count"
		Me.txtMonthCount9.Height = 0.2!
		Me.txtMonthCount9.Left = 7.365!
		Me.txtMonthCount9.Name = "txtMonthCount9"
		Me.txtMonthCount9.Style = "font-family: Microsoft Sans Serif; font-size: 10pt; ddo-char-set: 0"
		Me.txtMonthCount9.Text = Nothing
		Me.txtMonthCount9.Top = 6.519258E-09!
		Me.txtMonthCount9.Visible = False
		Me.txtMonthCount9.Width = 0.4!
		'
		'txtMonthCount10
		'
		Me.txtMonthCount10.DataField = "Month10Count"
		Me.txtMonthCount10.Height = 0.2!
		Me.txtMonthCount10.Left = 7.765!
		Me.txtMonthCount10.Name = "txtMonthCount10"
		Me.txtMonthCount10.Style = "font-family: Microsoft Sans Serif; font-size: 10pt; ddo-char-set: 0"
		Me.txtMonthCount10.Text = Nothing
		Me.txtMonthCount10.Top = 6.519258E-09!
		Me.txtMonthCount10.Visible = False
		Me.txtMonthCount10.Width = 0.4!
		'
		'txtMonthCount11
		'
		Me.txtMonthCount11.DataField = "Month11Count"
		Me.txtMonthCount11.Height = 0.2!
		Me.txtMonthCount11.Left = 8.164001!
		Me.txtMonthCount11.Name = "txtMonthCount11"
		Me.txtMonthCount11.Style = "font-family: Microsoft Sans Serif; font-size: 10pt; ddo-char-set: 0"
		Me.txtMonthCount11.Text = Nothing
		Me.txtMonthCount11.Top = 0!
		Me.txtMonthCount11.Visible = False
		Me.txtMonthCount11.Width = 0.4!
		'
		'txtMonthCount12
		'
		Me.txtMonthCount12.DataField = "Month12Count"
		Me.txtMonthCount12.Height = 0.2!
		Me.txtMonthCount12.Left = 8.566!
		Me.txtMonthCount12.Name = "txtMonthCount12"
		Me.txtMonthCount12.Style = "font-family: Microsoft Sans Serif; font-size: 10pt; ddo-char-set: 0"
		Me.txtMonthCount12.Text = Nothing
		Me.txtMonthCount12.Top = 0!
		Me.txtMonthCount12.Visible = False
		Me.txtMonthCount12.Width = 0.4!
		'
		'txtMonthCount13
		'
		Me.txtMonthCount13.DataField = "Month13Count"
		Me.txtMonthCount13.Height = 0.2!
		Me.txtMonthCount13.Left = 8.96!
		Me.txtMonthCount13.Name = "txtMonthCount13"
		Me.txtMonthCount13.Style = "font-family: Microsoft Sans Serif; font-size: 10pt; ddo-char-set: 0"
		Me.txtMonthCount13.Text = Nothing
		Me.txtMonthCount13.Top = 6.519258E-09!
		Me.txtMonthCount13.Visible = False
		Me.txtMonthCount13.Width = 0.4!
		'
		'txtComment
		'
		Me.txtComment.DataField = "Comment"
		Me.txtComment.Height = 0.01!
		Me.txtComment.Left = 0!
		Me.txtComment.Name = "txtComment"
		Me.txtComment.Text = Nothing
		Me.txtComment.Top = 0.281!
		Me.txtComment.Width = 2.5!
		'
		'txtMonthPubDates1
		'
		Me.txtMonthPubDates1.DataField = "Month1PubDates"
		Me.txtMonthPubDates1.Height = 0.2!
		Me.txtMonthPubDates1.Left = 4.16!
		Me.txtMonthPubDates1.Name = "txtMonthPubDates1"
		Me.txtMonthPubDates1.Style = "font-family: Microsoft Sans Serif; font-size: 8pt; ddo-char-set: 0"
		Me.txtMonthPubDates1.Text = Nothing
		Me.txtMonthPubDates1.Top = 0!
		Me.txtMonthPubDates1.Visible = False
		Me.txtMonthPubDates1.Width = 0.4!
		'
		'txtMonthPubDates2
		'
		Me.txtMonthPubDates2.DataField = "Month2PubDates"
		Me.txtMonthPubDates2.Height = 0.2!
		Me.txtMonthPubDates2.Left = 4.563!
		Me.txtMonthPubDates2.Name = "txtMonthPubDates2"
		Me.txtMonthPubDates2.Style = "font-family: Microsoft Sans Serif; font-size: 8pt; ddo-char-set: 0"
		Me.txtMonthPubDates2.Text = Nothing
		Me.txtMonthPubDates2.Top = 0!
		Me.txtMonthPubDates2.Visible = False
		Me.txtMonthPubDates2.Width = 0.4!
		'
		'txtMonthPubDates3
		'
		Me.txtMonthPubDates3.DataField = "Month3PubDates"
		Me.txtMonthPubDates3.Height = 0.2!
		Me.txtMonthPubDates3.Left = 4.958!
		Me.txtMonthPubDates3.Name = "txtMonthPubDates3"
		Me.txtMonthPubDates3.Style = "font-family: Microsoft Sans Serif; font-size: 8pt; ddo-char-set: 0"
		Me.txtMonthPubDates3.Text = Nothing
		Me.txtMonthPubDates3.Top = 0!
		Me.txtMonthPubDates3.Visible = False
		Me.txtMonthPubDates3.Width = 0.4!
		'
		'txtMonthPubDates4
		'
		Me.txtMonthPubDates4.DataField = "Month4PubDates"
		Me.txtMonthPubDates4.Height = 0.2!
		Me.txtMonthPubDates4.Left = 5.36!
		Me.txtMonthPubDates4.Name = "txtMonthPubDates4"
		Me.txtMonthPubDates4.Style = "font-family: Microsoft Sans Serif; font-size: 8pt; ddo-char-set: 0"
		Me.txtMonthPubDates4.Text = Nothing
		Me.txtMonthPubDates4.Top = 0!
		Me.txtMonthPubDates4.Visible = False
		Me.txtMonthPubDates4.Width = 0.4!
		'
		'txtMonthPubDates5
		'
		Me.txtMonthPubDates5.DataField = "Month5PubDates"
		Me.txtMonthPubDates5.Height = 0.2!
		Me.txtMonthPubDates5.Left = 5.758!
		Me.txtMonthPubDates5.Name = "txtMonthPubDates5"
		Me.txtMonthPubDates5.Style = "font-family: Microsoft Sans Serif; font-size: 8pt; ddo-char-set: 0"
		Me.txtMonthPubDates5.Text = Nothing
		Me.txtMonthPubDates5.Top = 0!
		Me.txtMonthPubDates5.Visible = False
		Me.txtMonthPubDates5.Width = 0.4!
		'
		'txtMonthPubDates6
		'
		Me.txtMonthPubDates6.DataField = "Month6PubDates"
		Me.txtMonthPubDates6.Height = 0.2!
		Me.txtMonthPubDates6.Left = 6.158!
		Me.txtMonthPubDates6.Name = "txtMonthPubDates6"
		Me.txtMonthPubDates6.Style = "font-family: Microsoft Sans Serif; font-size: 8pt; ddo-char-set: 0"
		Me.txtMonthPubDates6.Text = Nothing
		Me.txtMonthPubDates6.Top = 0!
		Me.txtMonthPubDates6.Visible = False
		Me.txtMonthPubDates6.Width = 0.4!
		'
		'txtMonthPubDates7
		'
		Me.txtMonthPubDates7.DataField = "Month7PubDates"
		Me.txtMonthPubDates7.Height = 0.2!
		Me.txtMonthPubDates7.Left = 6.558!
		Me.txtMonthPubDates7.Name = "txtMonthPubDates7"
		Me.txtMonthPubDates7.Style = "font-family: Microsoft Sans Serif; font-size: 8pt; ddo-char-set: 0"
		Me.txtMonthPubDates7.Text = Nothing
		Me.txtMonthPubDates7.Top = 0!
		Me.txtMonthPubDates7.Visible = False
		Me.txtMonthPubDates7.Width = 0.4!
		'
		'txtMonthPubDates8
		'
		Me.txtMonthPubDates8.DataField = "Month8PubDates"
		Me.txtMonthPubDates8.Height = 0.2!
		Me.txtMonthPubDates8.Left = 6.958!
		Me.txtMonthPubDates8.Name = "txtMonthPubDates8"
		Me.txtMonthPubDates8.Style = "font-family: Microsoft Sans Serif; font-size: 8pt; ddo-char-set: 0"
		Me.txtMonthPubDates8.Text = Nothing
		Me.txtMonthPubDates8.Top = 0!
		Me.txtMonthPubDates8.Visible = False
		Me.txtMonthPubDates8.Width = 0.4!
		'
		'txtMonthPubDates9
		'
		Me.txtMonthPubDates9.DataField = "Month9PubDates"
		Me.txtMonthPubDates9.Height = 0.2!
		Me.txtMonthPubDates9.Left = 7.358!
		Me.txtMonthPubDates9.Name = "txtMonthPubDates9"
		Me.txtMonthPubDates9.Style = "font-family: Microsoft Sans Serif; font-size: 8pt; ddo-char-set: 0"
		Me.txtMonthPubDates9.Text = Nothing
		Me.txtMonthPubDates9.Top = 0!
		Me.txtMonthPubDates9.Visible = False
		Me.txtMonthPubDates9.Width = 0.4!
		'
		'txtMonthPubDates10
		'
		Me.txtMonthPubDates10.DataField = "Month10PubDates"
		Me.txtMonthPubDates10.Height = 0.2!
		Me.txtMonthPubDates10.Left = 7.758!
		Me.txtMonthPubDates10.Name = "txtMonthPubDates10"
		Me.txtMonthPubDates10.Style = "font-family: Microsoft Sans Serif; font-size: 8pt; ddo-char-set: 0"
		Me.txtMonthPubDates10.Text = Nothing
		Me.txtMonthPubDates10.Top = 0!
		Me.txtMonthPubDates10.Visible = False
		Me.txtMonthPubDates10.Width = 0.4!
		'
		'txtMonthPubDates11
		'
		Me.txtMonthPubDates11.DataField = "Month11PubDates"
		Me.txtMonthPubDates11.Height = 0.2!
		Me.txtMonthPubDates11.Left = 8.157001!
		Me.txtMonthPubDates11.Name = "txtMonthPubDates11"
		Me.txtMonthPubDates11.Style = "font-family: Microsoft Sans Serif; font-size: 8pt; ddo-char-set: 0"
		Me.txtMonthPubDates11.Text = Nothing
		Me.txtMonthPubDates11.Top = 0!
		Me.txtMonthPubDates11.Visible = False
		Me.txtMonthPubDates11.Width = 0.4!
		'
		'txtMonthPubDates12
		'
		Me.txtMonthPubDates12.DataField = "Month12PubDates"
		Me.txtMonthPubDates12.Height = 0.2!
		Me.txtMonthPubDates12.Left = 8.558998!
		Me.txtMonthPubDates12.Name = "txtMonthPubDates12"
		Me.txtMonthPubDates12.Style = "font-family: Microsoft Sans Serif; font-size: 8pt; ddo-char-set: 0"
		Me.txtMonthPubDates12.Text = Nothing
		Me.txtMonthPubDates12.Top = 0!
		Me.txtMonthPubDates12.Visible = False
		Me.txtMonthPubDates12.Width = 0.4!
		'
		'txtMonthPubDates13
		'
		Me.txtMonthPubDates13.DataField = "Month13PubDates"
		Me.txtMonthPubDates13.Height = 0.2!
		Me.txtMonthPubDates13.Left = 8.959001!
		Me.txtMonthPubDates13.Name = "txtMonthPubDates13"
		Me.txtMonthPubDates13.Style = "font-family: Microsoft Sans Serif; font-size: 8pt; ddo-char-set: 0"
		Me.txtMonthPubDates13.Text = Nothing
		Me.txtMonthPubDates13.Top = 0!
		Me.txtMonthPubDates13.Visible = False
		Me.txtMonthPubDates13.Width = 0.4!
		'
		'PageFooter
		'
		Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.ReportInfo1})
		Me.PageFooter.Height = 0.25!
		Me.PageFooter.Name = "PageFooter"
		'
		'ReportInfo1
		'
		Me.ReportInfo1.FormatString = "Page {PageNumber} of {PageCount} on {RunDateTime}"
		Me.ReportInfo1.Height = 0.2!
		Me.ReportInfo1.Left = 0!
		Me.ReportInfo1.Name = "ReportInfo1"
		Me.ReportInfo1.Style = "text-align: center"
		Me.ReportInfo1.Top = 0!
		Me.ReportInfo1.Width = 10.5!
		'
		'MarketHeader
		'
		Me.MarketHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtMarket})
		Me.MarketHeader.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.FirstDetail
		Me.MarketHeader.Height = 0.25!
		Me.MarketHeader.KeepTogether = True
		Me.MarketHeader.Name = "MarketHeader"
		Me.MarketHeader.Visible = False
		'
		'txtMarket
		'
		Me.txtMarket.DataField = "Market"
		Me.txtMarket.Height = 0.2!
		Me.txtMarket.Left = 0!
		Me.txtMarket.Name = "txtMarket"
		Me.txtMarket.Style = "font-size: 14pt; font-weight: bold"
		Me.txtMarket.Text = Nothing
		Me.txtMarket.Top = 0!
		Me.txtMarket.Width = 6.791999!
		'
		'MarketFooter
		'
		Me.MarketFooter.Height = 0!
		Me.MarketFooter.Name = "MarketFooter"
		'
		'ReportHeader
		'
		Me.ReportHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Image1, Me.lblTitle, Me.lblClient, Me.lblProduct, Me.lblCampaign, Me.lblProject, Me.lblWorksheet, Me.txtClient, Me.txtProduct, Me.txtCampaign, Me.txtProject, Me.txtWorksheet, Me.lblRev, Me.txtRevNum, Me.lblProjectDates, Me.lblReportDates, Me.txtProjectDates, Me.txtReportDates, Me.Line5, Me.lblWorksheetDates, Me.txtWorksheetDates, Me.lblRptType, Me.txtRptType})
		Me.ReportHeader.Height = 2.3!
		Me.ReportHeader.Name = "ReportHeader"
		'
		'Image1
		'
		Me.Image1.Height = 1.0!
		Me.Image1.HyperLink = Nothing
		Me.Image1.ImageData = Nothing
		Me.Image1.Left = 0!
		Me.Image1.Name = "Image1"
		Me.Image1.Top = 0!
		Me.Image1.Width = 4.5!
		'
		'lblTitle
		'
		Me.lblTitle.Height = 0.356!
		Me.lblTitle.HyperLink = Nothing
		Me.lblTitle.Left = 4.5!
		Me.lblTitle.Name = "lblTitle"
		Me.lblTitle.Style = "font-size: 18pt; font-weight: bold; text-align: left"
		Me.lblTitle.Text = "Print Buy Calendar"
		Me.lblTitle.Top = 0.169!
		Me.lblTitle.Width = 6.000001!
		'
		'lblClient
		'
		Me.lblClient.Height = 0.2!
		Me.lblClient.HyperLink = Nothing
		Me.lblClient.Left = 4.5!
		Me.lblClient.Name = "lblClient"
		Me.lblClient.Style = "font-weight: bold; text-align: right; text-justify: auto; ddo-font-vertical: non"& _ 
	"e"
		Me.lblClient.Text = "Client:"
		Me.lblClient.Top = 0.525!
		Me.lblClient.Width = 1.235!
		'
		'lblProduct
		'
		Me.lblProduct.Height = 0.2!
		Me.lblProduct.HyperLink = Nothing
		Me.lblProduct.Left = 4.5!
		Me.lblProduct.Name = "lblProduct"
		Me.lblProduct.Style = "font-weight: bold; text-align: right; text-justify: auto; ddo-font-vertical: non"& _ 
	"e"
		Me.lblProduct.Text = "Product:"
		Me.lblProduct.Top = 0.715!
		Me.lblProduct.Width = 1.235!
		'
		'lblCampaign
		'
		Me.lblCampaign.Height = 0.2!
		Me.lblCampaign.HyperLink = Nothing
		Me.lblCampaign.Left = 4.5!
		Me.lblCampaign.Name = "lblCampaign"
		Me.lblCampaign.Style = "font-weight: bold; text-align: right; text-justify: auto; ddo-font-vertical: non"& _ 
	"e"
		Me.lblCampaign.Text = "Campaign:"
		Me.lblCampaign.Top = 0.915!
		Me.lblCampaign.Width = 1.235!
		'
		'lblProject
		'
		Me.lblProject.Height = 0.2!
		Me.lblProject.HyperLink = Nothing
		Me.lblProject.Left = 4.5!
		Me.lblProject.Name = "lblProject"
		Me.lblProject.Style = "font-weight: bold; text-align: right; text-justify: auto; ddo-font-vertical: non"& _ 
	"e"
		Me.lblProject.Text = "Project:"
		Me.lblProject.Top = 1.115!
		Me.lblProject.Width = 1.235!
		'
		'lblWorksheet
		'
		Me.lblWorksheet.Height = 0.2!
		Me.lblWorksheet.HyperLink = Nothing
		Me.lblWorksheet.Left = 4.5!
		Me.lblWorksheet.Name = "lblWorksheet"
		Me.lblWorksheet.Style = "font-weight: bold; text-align: right; text-justify: auto; ddo-font-vertical: non"& _ 
	"e"
		Me.lblWorksheet.Text = "Worksheet:"
		Me.lblWorksheet.Top = 1.315!
		Me.lblWorksheet.Width = 1.235!
		'
		'txtClient
		'
		Me.txtClient.DataField = "ClientName"
		Me.txtClient.Height = 0.2000001!
		Me.txtClient.Left = 5.735!
		Me.txtClient.Name = "txtClient"
		Me.txtClient.Text = Nothing
		Me.txtClient.Top = 0.525!
		Me.txtClient.Width = 2.588!
		'
		'txtProduct
		'
		Me.txtProduct.DataField = "ProductName"
		Me.txtProduct.Height = 0.2!
		Me.txtProduct.Left = 5.738!
		Me.txtProduct.Name = "txtProduct"
		Me.txtProduct.Text = Nothing
		Me.txtProduct.Top = 0.715!
		Me.txtProduct.Width = 2.588!
		'
		'txtCampaign
		'
		Me.txtCampaign.DataField = "Campaign"
		Me.txtCampaign.Height = 0.2!
		Me.txtCampaign.Left = 5.738!
		Me.txtCampaign.Name = "txtCampaign"
		Me.txtCampaign.Text = Nothing
		Me.txtCampaign.Top = 0.915!
		Me.txtCampaign.Width = 2.585!
		'
		'txtProject
		'
		Me.txtProject.DataField = "Project"
		Me.txtProject.Height = 0.1999999!
		Me.txtProject.Left = 5.735!
		Me.txtProject.Name = "txtProject"
		Me.txtProject.Text = Nothing
		Me.txtProject.Top = 1.115!
		Me.txtProject.Width = 2.588!
		'
		'txtWorksheet
		'
		Me.txtWorksheet.DataField = "Worksheet"
		Me.txtWorksheet.Height = 0.2000001!
		Me.txtWorksheet.Left = 5.738!
		Me.txtWorksheet.Name = "txtWorksheet"
		Me.txtWorksheet.Text = Nothing
		Me.txtWorksheet.Top = 1.315!
		Me.txtWorksheet.Width = 2.588!
		'
		'lblRev
		'
		Me.lblRev.Height = 0.2!
		Me.lblRev.HyperLink = Nothing
		Me.lblRev.Left = 8.323!
		Me.lblRev.Name = "lblRev"
		Me.lblRev.Style = "font-weight: bold; text-align: right; text-justify: auto; ddo-font-vertical: non"& _ 
	"e"
		Me.lblRev.Text = "Rev #:"
		Me.lblRev.Top = 0.715!
		Me.lblRev.Width = 0.7149992!
		'
		'txtRevNum
		'
		Me.txtRevNum.DataField = "Revision"
		Me.txtRevNum.Height = 0.2!
		Me.txtRevNum.Left = 9.038!
		Me.txtRevNum.Name = "txtRevNum"
		Me.txtRevNum.Text = Nothing
		Me.txtRevNum.Top = 0.715!
		Me.txtRevNum.Width = 1.462!
		'
		'lblProjectDates
		'
		Me.lblProjectDates.Height = 0.2!
		Me.lblProjectDates.HyperLink = Nothing
		Me.lblProjectDates.Left = 4.485!
		Me.lblProjectDates.Name = "lblProjectDates"
		Me.lblProjectDates.Style = "font-weight: bold; text-align: right"
		Me.lblProjectDates.Text = "Project Dates:"
		Me.lblProjectDates.Top = 1.613!
		Me.lblProjectDates.Width = 1.25!
		'
		'lblReportDates
		'
		Me.lblReportDates.Height = 0.2!
		Me.lblReportDates.HyperLink = Nothing
		Me.lblReportDates.Left = 4.485!
		Me.lblReportDates.Name = "lblReportDates"
		Me.lblReportDates.Style = "font-weight: bold; text-align: right"
		Me.lblReportDates.Text = "Report Dates:"
		Me.lblReportDates.Top = 2.013!
		Me.lblReportDates.Width = 1.25!
		'
		'txtProjectDates
		'
		Me.txtProjectDates.Height = 0.2!
		Me.txtProjectDates.Left = 5.735!
		Me.txtProjectDates.Name = "txtProjectDates"
		Me.txtProjectDates.Text = Nothing
		Me.txtProjectDates.Top = 1.613!
		Me.txtProjectDates.Width = 3.075!
		'
		'txtReportDates
		'
		Me.txtReportDates.Height = 0.2!
		Me.txtReportDates.Left = 5.735!
		Me.txtReportDates.Name = "txtReportDates"
		Me.txtReportDates.Text = Nothing
		Me.txtReportDates.Top = 2.013!
		Me.txtReportDates.Width = 3.075!
		'
		'Line5
		'
		Me.Line5.Height = 0!
		Me.Line5.Left = 0!
		Me.Line5.LineWeight = 1.0!
		Me.Line5.Name = "Line5"
		Me.Line5.Top = 2.3!
		Me.Line5.Width = 10.5!
		Me.Line5.X1 = 0!
		Me.Line5.X2 = 10.5!
		Me.Line5.Y1 = 2.3!
		Me.Line5.Y2 = 2.3!
		'
		'lblWorksheetDates
		'
		Me.lblWorksheetDates.Height = 0.2!
		Me.lblWorksheetDates.HyperLink = Nothing
		Me.lblWorksheetDates.Left = 4.485!
		Me.lblWorksheetDates.Name = "lblWorksheetDates"
		Me.lblWorksheetDates.Style = "font-weight: bold; text-align: right"
		Me.lblWorksheetDates.Text = "Worksheet Dates:"
		Me.lblWorksheetDates.Top = 1.813!
		Me.lblWorksheetDates.Width = 1.25!
		'
		'txtWorksheetDates
		'
		Me.txtWorksheetDates.Height = 0.2!
		Me.txtWorksheetDates.Left = 5.735!
		Me.txtWorksheetDates.Name = "txtWorksheetDates"
		Me.txtWorksheetDates.Text = Nothing
		Me.txtWorksheetDates.Top = 1.813!
		Me.txtWorksheetDates.Width = 3.075!
		'
		'lblRptType
		'
		Me.lblRptType.Height = 0.2!
		Me.lblRptType.HyperLink = Nothing
		Me.lblRptType.Left = 8.323002!
		Me.lblRptType.Name = "lblRptType"
		Me.lblRptType.Style = "font-weight: bold; text-align: right; text-justify: auto; ddo-font-vertical: non"& _ 
	"e"
		Me.lblRptType.Text = "Rpt Type:"
		Me.lblRptType.Top = 0.525!
		Me.lblRptType.Width = 0.7149992!
		'
		'txtRptType
		'
		Me.txtRptType.Height = 0.2!
		Me.txtRptType.Left = 9.038!
		Me.txtRptType.Name = "txtRptType"
		Me.txtRptType.Text = Nothing
		Me.txtRptType.Top = 0.525!
		Me.txtRptType.Width = 1.462001!
		'
		'ReportFooter
		'
		Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtMonthTotal1, Me.txtMonthTotal2, Me.txtMonthTotal3, Me.txtMonthTotal4, Me.txtMonthTotal5, Me.txtMonthTotal6, Me.txtMonthTotal7, Me.txtMonthTotal8, Me.txtMonthTotal9, Me.txtMonthTotal10, Me.txtMonthTotal11, Me.txtMonthTotal12, Me.txtMonthTotal13, Me.txtCostGrandTotal, Me.Label3, Me.Label4, Me.Label5, Me.txtTaxesGrandTotal, Me.txtGrandTotal, Me.Label2, Me.txtTotalIns})
		Me.ReportFooter.Height = 0.6!
		Me.ReportFooter.Name = "ReportFooter"
		'
		'txtMonthTotal1
		'
		Me.txtMonthTotal1.DataField = "Month1Count"
		Me.txtMonthTotal1.Height = 0.2!
		Me.txtMonthTotal1.Left = 4.16298!
		Me.txtMonthTotal1.Name = "txtMonthTotal1"
		Me.txtMonthTotal1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
		Me.txtMonthTotal1.Text = Nothing
		Me.txtMonthTotal1.Top = 6.519258E-09!
		Me.txtMonthTotal1.Visible = False
		Me.txtMonthTotal1.Width = 0.4!
		'
		'txtMonthTotal2
		'
		Me.txtMonthTotal2.DataField = "Month2Count"
		Me.txtMonthTotal2.Height = 0.2!
		Me.txtMonthTotal2.Left = 4.563!
		Me.txtMonthTotal2.Name = "txtMonthTotal2"
		Me.txtMonthTotal2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
		Me.txtMonthTotal2.Text = Nothing
		Me.txtMonthTotal2.Top = 6.519258E-09!
		Me.txtMonthTotal2.Visible = False
		Me.txtMonthTotal2.Width = 0.4!
		'
		'txtMonthTotal3
		'
		Me.txtMonthTotal3.DataField = "Month3Count"
		Me.txtMonthTotal3.Height = 0.2!
		Me.txtMonthTotal3.Left = 4.963001!
		Me.txtMonthTotal3.Name = "txtMonthTotal3"
		Me.txtMonthTotal3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
		Me.txtMonthTotal3.Text = Nothing
		Me.txtMonthTotal3.Top = 6.519258E-09!
		Me.txtMonthTotal3.Visible = False
		Me.txtMonthTotal3.Width = 0.4!
		'
		'txtMonthTotal4
		'
		Me.txtMonthTotal4.DataField = "Month4Count"
		Me.txtMonthTotal4.Height = 0.2!
		Me.txtMonthTotal4.Left = 5.363!
		Me.txtMonthTotal4.Name = "txtMonthTotal4"
		Me.txtMonthTotal4.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
		Me.txtMonthTotal4.Text = Nothing
		Me.txtMonthTotal4.Top = 0!
		Me.txtMonthTotal4.Visible = False
		Me.txtMonthTotal4.Width = 0.4!
		'
		'txtMonthTotal5
		'
		Me.txtMonthTotal5.DataField = "Month5Count"
		Me.txtMonthTotal5.Height = 0.2!
		Me.txtMonthTotal5.Left = 5.762999!
		Me.txtMonthTotal5.Name = "txtMonthTotal5"
		Me.txtMonthTotal5.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
		Me.txtMonthTotal5.Text = Nothing
		Me.txtMonthTotal5.Top = 6.519258E-09!
		Me.txtMonthTotal5.Visible = False
		Me.txtMonthTotal5.Width = 0.4!
		'
		'txtMonthTotal6
		'
		Me.txtMonthTotal6.DataField = "Month6Count"
		Me.txtMonthTotal6.Height = 0.2!
		Me.txtMonthTotal6.Left = 6.163!
		Me.txtMonthTotal6.Name = "txtMonthTotal6"
		Me.txtMonthTotal6.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
		Me.txtMonthTotal6.Text = Nothing
		Me.txtMonthTotal6.Top = 6.519258E-09!
		Me.txtMonthTotal6.Visible = False
		Me.txtMonthTotal6.Width = 0.4!
		'
		'txtMonthTotal7
		'
		Me.txtMonthTotal7.DataField = "Month7Count"
		Me.txtMonthTotal7.Height = 0.2!
		Me.txtMonthTotal7.Left = 6.563!
		Me.txtMonthTotal7.Name = "txtMonthTotal7"
		Me.txtMonthTotal7.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
		Me.txtMonthTotal7.Text = Nothing
		Me.txtMonthTotal7.Top = 6.519258E-09!
		Me.txtMonthTotal7.Visible = False
		Me.txtMonthTotal7.Width = 0.4!
		'
		'txtMonthTotal8
		'
		Me.txtMonthTotal8.DataField = "Month8Count"
		Me.txtMonthTotal8.Height = 0.2!
		Me.txtMonthTotal8.Left = 6.963!
		Me.txtMonthTotal8.Name = "txtMonthTotal8"
		Me.txtMonthTotal8.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
		Me.txtMonthTotal8.Text = Nothing
		Me.txtMonthTotal8.Top = 6.519258E-09!
		Me.txtMonthTotal8.Visible = False
		Me.txtMonthTotal8.Width = 0.4!
		'
		'txtMonthTotal9
		'
		Me.txtMonthTotal9.DataField = "Month9Count"
		Me.txtMonthTotal9.Height = 0.2!
		Me.txtMonthTotal9.Left = 7.363!
		Me.txtMonthTotal9.Name = "txtMonthTotal9"
		Me.txtMonthTotal9.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
		Me.txtMonthTotal9.Text = Nothing
		Me.txtMonthTotal9.Top = 6.519258E-09!
		Me.txtMonthTotal9.Visible = False
		Me.txtMonthTotal9.Width = 0.4!
		'
		'txtMonthTotal10
		'
		Me.txtMonthTotal10.DataField = "Month10Count"
		Me.txtMonthTotal10.Height = 0.2!
		Me.txtMonthTotal10.Left = 7.758!
		Me.txtMonthTotal10.Name = "txtMonthTotal10"
		Me.txtMonthTotal10.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
		Me.txtMonthTotal10.Text = Nothing
		Me.txtMonthTotal10.Top = 6.519258E-09!
		Me.txtMonthTotal10.Visible = False
		Me.txtMonthTotal10.Width = 0.4!
		'
		'txtMonthTotal11
		'
		Me.txtMonthTotal11.DataField = "Month11Count"
		Me.txtMonthTotal11.Height = 0.2!
		Me.txtMonthTotal11.Left = 8.157001!
		Me.txtMonthTotal11.Name = "txtMonthTotal11"
		Me.txtMonthTotal11.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
		Me.txtMonthTotal11.Text = Nothing
		Me.txtMonthTotal11.Top = 0!
		Me.txtMonthTotal11.Visible = False
		Me.txtMonthTotal11.Width = 0.4!
		'
		'txtMonthTotal12
		'
		Me.txtMonthTotal12.DataField = "Month12Count"
		Me.txtMonthTotal12.Height = 0.2!
		Me.txtMonthTotal12.Left = 8.558998!
		Me.txtMonthTotal12.Name = "txtMonthTotal12"
		Me.txtMonthTotal12.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
		Me.txtMonthTotal12.Text = Nothing
		Me.txtMonthTotal12.Top = 0!
		Me.txtMonthTotal12.Visible = False
		Me.txtMonthTotal12.Width = 0.4!
		'
		'txtMonthTotal13
		'
		Me.txtMonthTotal13.DataField = "Month13Count"
		Me.txtMonthTotal13.Height = 0.2!
		Me.txtMonthTotal13.Left = 8.959001!
		Me.txtMonthTotal13.Name = "txtMonthTotal13"
		Me.txtMonthTotal13.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
		Me.txtMonthTotal13.Text = Nothing
		Me.txtMonthTotal13.Top = 6.519258E-09!
		Me.txtMonthTotal13.Visible = False
		Me.txtMonthTotal13.Width = 0.4!
		'
		'txtCostGrandTotal
		'
		Me.txtCostGrandTotal.DataField = "TotalGross"
		Me.txtCostGrandTotal.Height = 0.2!
		Me.txtCostGrandTotal.Left = 9.356001!
		Me.txtCostGrandTotal.Name = "txtCostGrandTotal"
		Me.txtCostGrandTotal.OutputFormat = resources.GetString("txtCostGrandTotal.OutputFormat")
		Me.txtCostGrandTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
		Me.txtCostGrandTotal.Text = Nothing
		Me.txtCostGrandTotal.Top = 0!
		Me.txtCostGrandTotal.Width = 1!
		'
		'Label3
		'
		Me.Label3.Height = 0.2!
		Me.Label3.HyperLink = Nothing
		Me.Label3.Left = 1.208!
		Me.Label3.Name = "Label3"
		Me.Label3.Style = "font-weight: bold; text-align: right"
		Me.Label3.Text = "Total Media:"
		Me.Label3.Top = 0!
		Me.Label3.Width = 1.292!
		'
		'Label4
		'
		Me.Label4.Height = 0.2!
		Me.Label4.HyperLink = Nothing
		Me.Label4.Left = 1.208!
		Me.Label4.Name = "Label4"
		Me.Label4.Style = "font-weight: bold; text-align: right"
		Me.Label4.Text = "Taxes:"
		Me.Label4.Top = 0.2!
		Me.Label4.Width = 1.292!
		'
		'Label5
		'
		Me.Label5.Height = 0.2!
		Me.Label5.HyperLink = Nothing
		Me.Label5.Left = 1.208!
		Me.Label5.Name = "Label5"
		Me.Label5.Style = "font-weight: bold; text-align: right"
		Me.Label5.Text = "Grand Total:"
		Me.Label5.Top = 0.4!
		Me.Label5.Width = 1.292!
		'
		'txtTaxesGrandTotal
		'
		Me.txtTaxesGrandTotal.DataField = "SalesTaxAmount"
		Me.txtTaxesGrandTotal.Height = 0.2!
		Me.txtTaxesGrandTotal.Left = 9.356001!
		Me.txtTaxesGrandTotal.Name = "txtTaxesGrandTotal"
		Me.txtTaxesGrandTotal.OutputFormat = resources.GetString("txtTaxesGrandTotal.OutputFormat")
		Me.txtTaxesGrandTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
		Me.txtTaxesGrandTotal.Text = Nothing
		Me.txtTaxesGrandTotal.Top = 0.2!
		Me.txtTaxesGrandTotal.Width = 1!
		'
		'txtGrandTotal
		'
		Me.txtGrandTotal.Height = 0.2!
		Me.txtGrandTotal.Left = 9.356001!
		Me.txtGrandTotal.Name = "txtGrandTotal"
		Me.txtGrandTotal.OutputFormat = resources.GetString("txtGrandTotal.OutputFormat")
		Me.txtGrandTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
		Me.txtGrandTotal.Text = Nothing
		Me.txtGrandTotal.Top = 0.4!
		Me.txtGrandTotal.Width = 1!
		'
		'Label2
		'
		Me.Label2.Height = 0.2!
		Me.Label2.HyperLink = Nothing
		Me.Label2.Left = 0!
		Me.Label2.Name = "Label2"
		Me.Label2.Style = "font-weight: bold; text-align: right"
		Me.Label2.Text = "Grand Totals:"
		Me.Label2.Top = 0!
		Me.Label2.Width = 1.208!
		'
		'txtTotalIns
		'
		Me.txtTotalIns.DataField = "TotalCount"
		Me.txtTotalIns.Height = 0.2!
		Me.txtTotalIns.Left = 3.656979!
		Me.txtTotalIns.Name = "txtTotalIns"
		Me.txtTotalIns.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
		Me.txtTotalIns.Text = Nothing
		Me.txtTotalIns.Top = 0!
		Me.txtTotalIns.Width = 0.5!
		'
		'PublicationHeader
		'
		Me.PublicationHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtMediaCompanyName, Me.lblMonth1, Me.lblMonth2, Me.lblMonth4, Me.lblMonth3, Me.lblMonth6, Me.lblMonth5, Me.lblMonth8, Me.lblMonth7, Me.lblMonth10, Me.lblMonth9, Me.lblMonth12, Me.lblMonth11, Me.lblMonth13, Me.lblCirculation, Me.Line1, Me.txtCirculation, Me.lblTotalCost, Me.lblFrequency, Me.txtFrequency, Me.lblCost, Me.lblIns})
		Me.PublicationHeader.DataField = "CompanyMediaKey"
		Me.PublicationHeader.Height = 0.7050001!
		Me.PublicationHeader.Name = "PublicationHeader"
		'
		'txtMediaCompanyName
		'
		Me.txtMediaCompanyName.DataField = "Publication"
		Me.txtMediaCompanyName.Height = 0.2!
		Me.txtMediaCompanyName.Left = 0!
		Me.txtMediaCompanyName.Name = "txtMediaCompanyName"
		Me.txtMediaCompanyName.Style = "font-size: 12pt; font-weight: bold; text-decoration: underline"
		Me.txtMediaCompanyName.Text = Nothing
		Me.txtMediaCompanyName.Top = 0!
		Me.txtMediaCompanyName.Width = 8.003!
		'
		'lblMonth1
		'
		Me.lblMonth1.Height = 0.2!
		Me.lblMonth1.HyperLink = Nothing
		Me.lblMonth1.Left = 4.16298!
		Me.lblMonth1.Name = "lblMonth1"
		Me.lblMonth1.Style = "font-weight: bold"
		Me.lblMonth1.Text = "Mo1"
		Me.lblMonth1.Top = 0.505!
		Me.lblMonth1.Visible = False
		Me.lblMonth1.Width = 0.4!
		'
		'lblMonth2
		'
		Me.lblMonth2.Height = 0.2!
		Me.lblMonth2.HyperLink = Nothing
		Me.lblMonth2.Left = 4.563!
		Me.lblMonth2.Name = "lblMonth2"
		Me.lblMonth2.Style = "font-weight: bold"
		Me.lblMonth2.Text = "Mo2"
		Me.lblMonth2.Top = 0.505!
		Me.lblMonth2.Visible = False
		Me.lblMonth2.Width = 0.4!
		'
		'lblMonth4
		'
		Me.lblMonth4.Height = 0.2!
		Me.lblMonth4.HyperLink = Nothing
		Me.lblMonth4.Left = 5.363!
		Me.lblMonth4.Name = "lblMonth4"
		Me.lblMonth4.Style = "font-weight: bold"
		Me.lblMonth4.Text = "Mo4"
		Me.lblMonth4.Top = 0.505!
		Me.lblMonth4.Visible = False
		Me.lblMonth4.Width = 0.4!
		'
		'lblMonth3
		'
		Me.lblMonth3.Height = 0.2!
		Me.lblMonth3.HyperLink = Nothing
		Me.lblMonth3.Left = 4.963001!
		Me.lblMonth3.Name = "lblMonth3"
		Me.lblMonth3.Style = "font-weight: bold"
		Me.lblMonth3.Text = "Mo3"
		Me.lblMonth3.Top = 0.505!
		Me.lblMonth3.Visible = False
		Me.lblMonth3.Width = 0.4!
		'
		'lblMonth6
		'
		Me.lblMonth6.Height = 0.2!
		Me.lblMonth6.HyperLink = Nothing
		Me.lblMonth6.Left = 6.163!
		Me.lblMonth6.Name = "lblMonth6"
		Me.lblMonth6.Style = "font-weight: bold"
		Me.lblMonth6.Text = "Mo6"
		Me.lblMonth6.Top = 0.505!
		Me.lblMonth6.Visible = False
		Me.lblMonth6.Width = 0.4!
		'
		'lblMonth5
		'
		Me.lblMonth5.Height = 0.2!
		Me.lblMonth5.HyperLink = Nothing
		Me.lblMonth5.Left = 5.762999!
		Me.lblMonth5.Name = "lblMonth5"
		Me.lblMonth5.Style = "font-weight: bold"
		Me.lblMonth5.Text = "Mo5"
		Me.lblMonth5.Top = 0.505!
		Me.lblMonth5.Visible = False
		Me.lblMonth5.Width = 0.4!
		'
		'lblMonth8
		'
		Me.lblMonth8.Height = 0.2!
		Me.lblMonth8.HyperLink = Nothing
		Me.lblMonth8.Left = 6.963!
		Me.lblMonth8.Name = "lblMonth8"
		Me.lblMonth8.Style = "font-weight: bold"
		Me.lblMonth8.Text = "Mo8"
		Me.lblMonth8.Top = 0.505!
		Me.lblMonth8.Visible = False
		Me.lblMonth8.Width = 0.4!
		'
		'lblMonth7
		'
		Me.lblMonth7.Height = 0.2!
		Me.lblMonth7.HyperLink = Nothing
		Me.lblMonth7.Left = 6.563!
		Me.lblMonth7.Name = "lblMonth7"
		Me.lblMonth7.Style = "font-weight: bold"
		Me.lblMonth7.Text = "Mo7"
		Me.lblMonth7.Top = 0.505!
		Me.lblMonth7.Visible = False
		Me.lblMonth7.Width = 0.4!
		'
		'lblMonth10
		'
		Me.lblMonth10.Height = 0.2!
		Me.lblMonth10.HyperLink = Nothing
		Me.lblMonth10.Left = 7.763!
		Me.lblMonth10.Name = "lblMonth10"
		Me.lblMonth10.Style = "font-weight: bold"
		Me.lblMonth10.Text = "Mo10"
		Me.lblMonth10.Top = 0.505!
		Me.lblMonth10.Visible = False
		Me.lblMonth10.Width = 0.4!
		'
		'lblMonth9
		'
		Me.lblMonth9.Height = 0.2!
		Me.lblMonth9.HyperLink = Nothing
		Me.lblMonth9.Left = 7.363!
		Me.lblMonth9.Name = "lblMonth9"
		Me.lblMonth9.Style = "font-weight: bold"
		Me.lblMonth9.Text = "Mo9"
		Me.lblMonth9.Top = 0.505!
		Me.lblMonth9.Visible = False
		Me.lblMonth9.Width = 0.4!
		'
		'lblMonth12
		'
		Me.lblMonth12.Height = 0.2!
		Me.lblMonth12.HyperLink = Nothing
		Me.lblMonth12.Left = 8.557!
		Me.lblMonth12.Name = "lblMonth12"
		Me.lblMonth12.Style = "font-weight: bold"
		Me.lblMonth12.Text = "Mo12"
		Me.lblMonth12.Top = 0.505!
		Me.lblMonth12.Visible = False
		Me.lblMonth12.Width = 0.4!
		'
		'lblMonth11
		'
		Me.lblMonth11.Height = 0.2!
		Me.lblMonth11.HyperLink = Nothing
		Me.lblMonth11.Left = 8.161985!
		Me.lblMonth11.Name = "lblMonth11"
		Me.lblMonth11.Style = "font-weight: bold"
		Me.lblMonth11.Text = "Mo11"
		Me.lblMonth11.Top = 0.505!
		Me.lblMonth11.Visible = False
		Me.lblMonth11.Width = 0.4!
		'
		'lblMonth13
		'
		Me.lblMonth13.Height = 0.2!
		Me.lblMonth13.HyperLink = Nothing
		Me.lblMonth13.Left = 8.96!
		Me.lblMonth13.Name = "lblMonth13"
		Me.lblMonth13.Style = "font-weight: bold"
		Me.lblMonth13.Text = "Mo13"
		Me.lblMonth13.Top = 0.505!
		Me.lblMonth13.Visible = False
		Me.lblMonth13.Width = 0.4!
		'
		'lblCirculation
		'
		Me.lblCirculation.Height = 0.2!
		Me.lblCirculation.HyperLink = Nothing
		Me.lblCirculation.Left = 4.021!
		Me.lblCirculation.Name = "lblCirculation"
		Me.lblCirculation.Style = "font-weight: bold"
		Me.lblCirculation.Text = "Circulation:"
		Me.lblCirculation.Top = 0.254!
		Me.lblCirculation.Width = 0.802!
		'
		'Line1
		'
		Me.Line1.Height = 0!
		Me.Line1.Left = 0!
		Me.Line1.LineWeight = 1.0!
		Me.Line1.Name = "Line1"
		Me.Line1.Top = 0.705!
		Me.Line1.Width = 10.5!
		Me.Line1.X1 = 0!
		Me.Line1.X2 = 10.5!
		Me.Line1.Y1 = 0.705!
		Me.Line1.Y2 = 0.705!
		'
		'txtCirculation
		'
		Me.txtCirculation.DataField = "Circulation"
		Me.txtCirculation.Height = 0.2!
		Me.txtCirculation.Left = 4.823!
		Me.txtCirculation.Name = "txtCirculation"
		Me.txtCirculation.OutputFormat = resources.GetString("txtCirculation.OutputFormat")
		Me.txtCirculation.Text = Nothing
		Me.txtCirculation.Top = 0.254!
		Me.txtCirculation.Width = 1!
		'
		'lblTotalCost
		'
		Me.lblTotalCost.Height = 0.2!
		Me.lblTotalCost.HyperLink = Nothing
		Me.lblTotalCost.Left = 9.356001!
		Me.lblTotalCost.Name = "lblTotalCost"
		Me.lblTotalCost.Style = "font-weight: bold"
		Me.lblTotalCost.Text = "Total Client Cost:"
		Me.lblTotalCost.Top = 0.505!
		Me.lblTotalCost.Width = 1.18!
		'
		'lblFrequency
		'
		Me.lblFrequency.Height = 0.2!
		Me.lblFrequency.HyperLink = Nothing
		Me.lblFrequency.Left = 6!
		Me.lblFrequency.Name = "lblFrequency"
		Me.lblFrequency.Style = "font-weight: bold; text-align: right"
		Me.lblFrequency.Text = "Frequency:"
		Me.lblFrequency.Top = 0.254!
		Me.lblFrequency.Width = 1!
		'
		'txtFrequency
		'
		Me.txtFrequency.DataField = "PublicationFrequency"
		Me.txtFrequency.Height = 0.2!
		Me.txtFrequency.Left = 7!
		Me.txtFrequency.Name = "txtFrequency"
		Me.txtFrequency.Text = Nothing
		Me.txtFrequency.Top = 0.254!
		Me.txtFrequency.Width = 1!
		'
		'lblCost
		'
		Me.lblCost.Height = 0.2!
		Me.lblCost.HyperLink = Nothing
		Me.lblCost.Left = 2.573!
		Me.lblCost.Name = "lblCost"
		Me.lblCost.Style = "font-weight: bold"
		Me.lblCost.Text = "Gross"
		Me.lblCost.Top = 0.505!
		Me.lblCost.Width = 1!
		'
		'lblIns
		'
		Me.lblIns.Height = 0.2!
		Me.lblIns.HyperLink = Nothing
		Me.lblIns.Left = 3.656979!
		Me.lblIns.Name = "lblIns"
		Me.lblIns.Style = "font-weight: bold"
		Me.lblIns.Text = "Ins"
		Me.lblIns.Top = 0.5050001!
		Me.lblIns.Width = 0.5!
		'
		'PublicationFooter
		'
		Me.PublicationFooter.BackColor = System.Drawing.Color.WhiteSmoke
		Me.PublicationFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Line2, Me.Line3, Me.Line4, Me.lblPublicationTotal, Me.lblTaxes, Me.lblMediaAndTaxes, Me.txtCostSubtotal, Me.txtPublicationIns, Me.txtPublicationMonth1, Me.txtPublicationMonth2, Me.txtPublicationMonth3, Me.txtPublicationMonth4, Me.txtPublicationMonth5, Me.txtPublicationMonth6, Me.txtPublicationMonth7, Me.txtPublicationMonth8, Me.txtPublicationMonth9, Me.txtPublicationMonth10, Me.txtPublicationMonth11, Me.txtPublicationMonth12, Me.txtPublicationMonth13, Me.txtTaxSubtotal, Me.txtSubtotal})
		Me.PublicationFooter.Height = 0.78!
		Me.PublicationFooter.Name = "PublicationFooter"
		'
		'Line2
		'
		Me.Line2.Height = 0!
		Me.Line2.Left = 0!
		Me.Line2.LineWeight = 1.0!
		Me.Line2.Name = "Line2"
		Me.Line2.Top = 0!
		Me.Line2.Width = 10.5!
		Me.Line2.X1 = 0!
		Me.Line2.X2 = 10.5!
		Me.Line2.Y1 = 0!
		Me.Line2.Y2 = 0!
		'
		'Line3
		'
		Me.Line3.Height = 0!
		Me.Line3.Left = 0!
		Me.Line3.LineWeight = 1.2!
		Me.Line3.Name = "Line3"
		Me.Line3.Top = 0.7589999!
		Me.Line3.Width = 10.5!
		Me.Line3.X1 = 0!
		Me.Line3.X2 = 10.5!
		Me.Line3.Y1 = 0.7589999!
		Me.Line3.Y2 = 0.7589999!
		'
		'Line4
		'
		Me.Line4.Height = 0!
		Me.Line4.Left = 0!
		Me.Line4.LineWeight = 1.0!
		Me.Line4.Name = "Line4"
		Me.Line4.Top = 0.726!
		Me.Line4.Width = 10.5!
		Me.Line4.X1 = 0!
		Me.Line4.X2 = 10.5!
		Me.Line4.Y1 = 0.726!
		Me.Line4.Y2 = 0.726!
		'
		'lblPublicationTotal
		'
		Me.lblPublicationTotal.Height = 0.2!
		Me.lblPublicationTotal.HyperLink = Nothing
		Me.lblPublicationTotal.Left = 1.208!
		Me.lblPublicationTotal.Name = "lblPublicationTotal"
		Me.lblPublicationTotal.Style = "font-weight: bold; text-align: right"
		Me.lblPublicationTotal.Text = "Publication Total:"
		Me.lblPublicationTotal.Top = 0.01000003!
		Me.lblPublicationTotal.Width = 1.292!
		'
		'lblTaxes
		'
		Me.lblTaxes.Height = 0.2!
		Me.lblTaxes.HyperLink = Nothing
		Me.lblTaxes.Left = 1.208!
		Me.lblTaxes.Name = "lblTaxes"
		Me.lblTaxes.Style = "font-weight: bold; text-align: right"
		Me.lblTaxes.Text = "Taxes:"
		Me.lblTaxes.Top = 0.21!
		Me.lblTaxes.Width = 1.292!
		'
		'lblMediaAndTaxes
		'
		Me.lblMediaAndTaxes.Height = 0.2!
		Me.lblMediaAndTaxes.HyperLink = Nothing
		Me.lblMediaAndTaxes.Left = 1.208!
		Me.lblMediaAndTaxes.Name = "lblMediaAndTaxes"
		Me.lblMediaAndTaxes.Style = "font-weight: bold; text-align: right"
		Me.lblMediaAndTaxes.Text = "Subtotal:"
		Me.lblMediaAndTaxes.Top = 0.41!
		Me.lblMediaAndTaxes.Width = 1.292!
		'
		'txtCostSubtotal
		'
		Me.txtCostSubtotal.DataField = "TotalGross"
		Me.txtCostSubtotal.DistinctField = "CompanyMediaKey"
		Me.txtCostSubtotal.Height = 0.2!
		Me.txtCostSubtotal.Left = 9.356001!
		Me.txtCostSubtotal.Name = "txtCostSubtotal"
		Me.txtCostSubtotal.OutputFormat = resources.GetString("txtCostSubtotal.OutputFormat")
		Me.txtCostSubtotal.SummaryGroup = "PublicationHeader"
		Me.txtCostSubtotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtCostSubtotal.Text = Nothing
		Me.txtCostSubtotal.Top = 0.01!
		Me.txtCostSubtotal.Width = 1!
		'
		'txtPublicationIns
		'
		Me.txtPublicationIns.DataField = "TotalCount"
		Me.txtPublicationIns.DistinctField = "CompanyMediaKey"
		Me.txtPublicationIns.Height = 0.2!
		Me.txtPublicationIns.Left = 3.656979!
		Me.txtPublicationIns.Name = "txtPublicationIns"
		Me.txtPublicationIns.SummaryGroup = "PublicationHeader"
		Me.txtPublicationIns.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtPublicationIns.Text = Nothing
		Me.txtPublicationIns.Top = 0.01!
		Me.txtPublicationIns.Width = 0.5!
		'
		'txtPublicationMonth1
		'
		Me.txtPublicationMonth1.DataField = "Month1Count"
		Me.txtPublicationMonth1.DistinctField = "CompanyMediaKey"
		Me.txtPublicationMonth1.Height = 0.2!
		Me.txtPublicationMonth1.Left = 4.16298!
		Me.txtPublicationMonth1.Name = "txtPublicationMonth1"
		Me.txtPublicationMonth1.SummaryGroup = "PublicationHeader"
		Me.txtPublicationMonth1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtPublicationMonth1.Text = Nothing
		Me.txtPublicationMonth1.Top = 0.01!
		Me.txtPublicationMonth1.Visible = False
		Me.txtPublicationMonth1.Width = 0.4!
		'
		'txtPublicationMonth2
		'
		Me.txtPublicationMonth2.DataField = "Month2Count"
		Me.txtPublicationMonth2.DistinctField = "CompanyMediaKey"
		Me.txtPublicationMonth2.Height = 0.2!
		Me.txtPublicationMonth2.Left = 4.563!
		Me.txtPublicationMonth2.Name = "txtPublicationMonth2"
		Me.txtPublicationMonth2.SummaryGroup = "PublicationHeader"
		Me.txtPublicationMonth2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtPublicationMonth2.Text = Nothing
		Me.txtPublicationMonth2.Top = 0.01!
		Me.txtPublicationMonth2.Visible = False
		Me.txtPublicationMonth2.Width = 0.4!
		'
		'txtPublicationMonth3
		'
		Me.txtPublicationMonth3.DataField = "Month3Count"
		Me.txtPublicationMonth3.DistinctField = "CompanyMediaKey"
		Me.txtPublicationMonth3.Height = 0.2!
		Me.txtPublicationMonth3.Left = 4.963001!
		Me.txtPublicationMonth3.Name = "txtPublicationMonth3"
		Me.txtPublicationMonth3.SummaryGroup = "PublicationHeader"
		Me.txtPublicationMonth3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtPublicationMonth3.Text = Nothing
		Me.txtPublicationMonth3.Top = 0.01!
		Me.txtPublicationMonth3.Visible = False
		Me.txtPublicationMonth3.Width = 0.4!
		'
		'txtPublicationMonth4
		'
		Me.txtPublicationMonth4.DataField = "Month4Count"
		Me.txtPublicationMonth4.DistinctField = "CompanyMediaKey"
		Me.txtPublicationMonth4.Height = 0.2!
		Me.txtPublicationMonth4.Left = 5.363!
		Me.txtPublicationMonth4.Name = "txtPublicationMonth4"
		Me.txtPublicationMonth4.SummaryGroup = "PublicationHeader"
		Me.txtPublicationMonth4.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtPublicationMonth4.Text = Nothing
		Me.txtPublicationMonth4.Top = 0.01!
		Me.txtPublicationMonth4.Visible = False
		Me.txtPublicationMonth4.Width = 0.4!
		'
		'txtPublicationMonth5
		'
		Me.txtPublicationMonth5.DataField = "Month5Count"
		Me.txtPublicationMonth5.DistinctField = "CompanyMediaKey"
		Me.txtPublicationMonth5.Height = 0.2!
		Me.txtPublicationMonth5.Left = 5.762999!
		Me.txtPublicationMonth5.Name = "txtPublicationMonth5"
		Me.txtPublicationMonth5.SummaryGroup = "PublicationHeader"
		Me.txtPublicationMonth5.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtPublicationMonth5.Text = Nothing
		Me.txtPublicationMonth5.Top = 0.01!
		Me.txtPublicationMonth5.Visible = False
		Me.txtPublicationMonth5.Width = 0.4!
		'
		'txtPublicationMonth6
		'
		Me.txtPublicationMonth6.DataField = "Month6Count"
		Me.txtPublicationMonth6.DistinctField = "CompanyMediaKey"
		Me.txtPublicationMonth6.Height = 0.2!
		Me.txtPublicationMonth6.Left = 6.163!
		Me.txtPublicationMonth6.Name = "txtPublicationMonth6"
		Me.txtPublicationMonth6.SummaryGroup = "PublicationHeader"
		Me.txtPublicationMonth6.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtPublicationMonth6.Text = Nothing
		Me.txtPublicationMonth6.Top = 0.01!
		Me.txtPublicationMonth6.Visible = False
		Me.txtPublicationMonth6.Width = 0.4!
		'
		'txtPublicationMonth7
		'
		Me.txtPublicationMonth7.DataField = "Month7Count"
		Me.txtPublicationMonth7.DistinctField = "CompanyMediaKey"
		Me.txtPublicationMonth7.Height = 0.2!
		Me.txtPublicationMonth7.Left = 6.563!
		Me.txtPublicationMonth7.Name = "txtPublicationMonth7"
		Me.txtPublicationMonth7.SummaryGroup = "PublicationHeader"
		Me.txtPublicationMonth7.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtPublicationMonth7.Text = Nothing
		Me.txtPublicationMonth7.Top = 0.01!
		Me.txtPublicationMonth7.Visible = False
		Me.txtPublicationMonth7.Width = 0.4!
		'
		'txtPublicationMonth8
		'
		Me.txtPublicationMonth8.DataField = "Month8Count"
		Me.txtPublicationMonth8.DistinctField = "CompanyMediaKey"
		Me.txtPublicationMonth8.Height = 0.2!
		Me.txtPublicationMonth8.Left = 6.963!
		Me.txtPublicationMonth8.Name = "txtPublicationMonth8"
		Me.txtPublicationMonth8.SummaryGroup = "PublicationHeader"
		Me.txtPublicationMonth8.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtPublicationMonth8.Text = Nothing
		Me.txtPublicationMonth8.Top = 0.01!
		Me.txtPublicationMonth8.Visible = False
		Me.txtPublicationMonth8.Width = 0.4!
		'
		'txtPublicationMonth9
		'
		Me.txtPublicationMonth9.DataField = "Month9Count"
		Me.txtPublicationMonth9.DistinctField = "CompanyMediaKey"
		Me.txtPublicationMonth9.Height = 0.2!
		Me.txtPublicationMonth9.Left = 7.363!
		Me.txtPublicationMonth9.Name = "txtPublicationMonth9"
		Me.txtPublicationMonth9.SummaryGroup = "PublicationHeader"
		Me.txtPublicationMonth9.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtPublicationMonth9.Text = Nothing
		Me.txtPublicationMonth9.Top = 0.01!
		Me.txtPublicationMonth9.Visible = False
		Me.txtPublicationMonth9.Width = 0.4!
		'
		'txtPublicationMonth10
		'
		Me.txtPublicationMonth10.DataField = "Month10Count"
		Me.txtPublicationMonth10.DistinctField = "CompanyMediaKey"
		Me.txtPublicationMonth10.Height = 0.2!
		Me.txtPublicationMonth10.Left = 7.758!
		Me.txtPublicationMonth10.Name = "txtPublicationMonth10"
		Me.txtPublicationMonth10.SummaryGroup = "PublicationHeader"
		Me.txtPublicationMonth10.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtPublicationMonth10.Text = Nothing
		Me.txtPublicationMonth10.Top = 0.01!
		Me.txtPublicationMonth10.Visible = False
		Me.txtPublicationMonth10.Width = 0.4!
		'
		'txtPublicationMonth11
		'
		Me.txtPublicationMonth11.DataField = "Month11Count"
		Me.txtPublicationMonth11.DistinctField = "CompanyMediaKey"
		Me.txtPublicationMonth11.Height = 0.2!
		Me.txtPublicationMonth11.Left = 8.157001!
		Me.txtPublicationMonth11.Name = "txtPublicationMonth11"
		Me.txtPublicationMonth11.SummaryGroup = "PublicationHeader"
		Me.txtPublicationMonth11.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtPublicationMonth11.Text = Nothing
		Me.txtPublicationMonth11.Top = 0.009999994!
		Me.txtPublicationMonth11.Visible = False
		Me.txtPublicationMonth11.Width = 0.4!
		'
		'txtPublicationMonth12
		'
		Me.txtPublicationMonth12.DataField = "Month12Count"
		Me.txtPublicationMonth12.DistinctField = "CompanyMediaKey"
		Me.txtPublicationMonth12.Height = 0.2!
		Me.txtPublicationMonth12.Left = 8.558998!
		Me.txtPublicationMonth12.Name = "txtPublicationMonth12"
		Me.txtPublicationMonth12.SummaryGroup = "PublicationHeader"
		Me.txtPublicationMonth12.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtPublicationMonth12.Text = Nothing
		Me.txtPublicationMonth12.Top = 0.009999994!
		Me.txtPublicationMonth12.Visible = False
		Me.txtPublicationMonth12.Width = 0.4!
		'
		'txtPublicationMonth13
		'
		Me.txtPublicationMonth13.DataField = "Month13Count"
		Me.txtPublicationMonth13.DistinctField = "CompanyMediaKey"
		Me.txtPublicationMonth13.Height = 0.2!
		Me.txtPublicationMonth13.Left = 8.959001!
		Me.txtPublicationMonth13.Name = "txtPublicationMonth13"
		Me.txtPublicationMonth13.SummaryGroup = "PublicationHeader"
		Me.txtPublicationMonth13.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtPublicationMonth13.Text = Nothing
		Me.txtPublicationMonth13.Top = 0.01!
		Me.txtPublicationMonth13.Visible = False
		Me.txtPublicationMonth13.Width = 0.4!
		'
		'txtTaxSubtotal
		'
		Me.txtTaxSubtotal.DataField = "SalesTaxAmount"
		Me.txtTaxSubtotal.DistinctField = "CompanyMediaKey"
		Me.txtTaxSubtotal.Height = 0.2!
		Me.txtTaxSubtotal.Left = 9.356001!
		Me.txtTaxSubtotal.Name = "txtTaxSubtotal"
		Me.txtTaxSubtotal.OutputFormat = resources.GetString("txtTaxSubtotal.OutputFormat")
		Me.txtTaxSubtotal.SummaryGroup = "PublicationHeader"
		Me.txtTaxSubtotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtTaxSubtotal.Text = Nothing
		Me.txtTaxSubtotal.Top = 0.21!
		Me.txtTaxSubtotal.Width = 1!
		'
		'txtSubtotal
		'
		Me.txtSubtotal.DistinctField = "CompanyMediaKey"
		Me.txtSubtotal.Height = 0.2!
		Me.txtSubtotal.Left = 9.356001!
		Me.txtSubtotal.Name = "txtSubtotal"
		Me.txtSubtotal.OutputFormat = resources.GetString("txtSubtotal.OutputFormat")
		Me.txtSubtotal.SummaryGroup = "PublicationHeader"
		Me.txtSubtotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtSubtotal.Text = Nothing
		Me.txtSubtotal.Top = 0.41!
		Me.txtSubtotal.Width = 1!
		'
		'rptMediaPrintBuyCalendar
		'
		Me.MasterReport = False
		Me.PageSettings.PaperHeight = 11.0!
		Me.PageSettings.PaperWidth = 8.5!
		Me.PrintWidth = 10.5!
		Me.ScriptLanguage = "VB.NET"
		Me.Sections.Add(Me.ReportHeader)
		Me.Sections.Add(Me.PageHeader)
		Me.Sections.Add(Me.MarketHeader)
		Me.Sections.Add(Me.PublicationHeader)
		Me.Sections.Add(Me.Detail)
		Me.Sections.Add(Me.PublicationFooter)
		Me.Sections.Add(Me.MarketFooter)
		Me.Sections.Add(Me.PageFooter)
		Me.Sections.Add(Me.ReportFooter)
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal; f"& _ 
            "ont-size: 10pt; color: Black; ddo-char-set: 204", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: itali"& _ 
            "c", "Heading2", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
		CType(Me.txtSpace, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtIns, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtGross, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtCost, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthCount1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthCount2, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthCount3, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthCount4, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthCount5, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthCount6, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthCount7, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthCount8, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthCount9, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthCount10, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthCount11, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthCount12, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthCount13, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtComment, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthPubDates1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthPubDates2, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthPubDates3, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthPubDates4, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthPubDates5, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthPubDates6, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthPubDates7, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthPubDates8, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthPubDates9, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthPubDates10, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthPubDates11, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthPubDates12, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthPubDates13, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.ReportInfo1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMarket, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Image1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblTitle, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblClient, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblProduct, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblCampaign, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblProject, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblWorksheet, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtClient, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtProduct, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtCampaign, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtProject, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtWorksheet, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblRev, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtRevNum, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblProjectDates, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblReportDates, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtProjectDates, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtReportDates, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblWorksheetDates, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtWorksheetDates, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblRptType, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtRptType, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthTotal1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthTotal2, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthTotal3, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthTotal4, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthTotal5, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthTotal6, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthTotal7, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthTotal8, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthTotal9, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthTotal10, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthTotal11, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthTotal12, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMonthTotal13, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtCostGrandTotal, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label3, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label4, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label5, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtTaxesGrandTotal, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtGrandTotal, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtTotalIns, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMediaCompanyName, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblMonth1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblMonth2, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblMonth4, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblMonth3, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblMonth6, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblMonth5, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblMonth8, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblMonth7, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblMonth10, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblMonth9, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblMonth12, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblMonth11, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblMonth13, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblCirculation, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtCirculation, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblTotalCost, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblFrequency, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtFrequency, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblCost, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblIns, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblPublicationTotal, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblTaxes, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblMediaAndTaxes, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtCostSubtotal, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtPublicationIns, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtPublicationMonth1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtPublicationMonth2, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtPublicationMonth3, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtPublicationMonth4, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtPublicationMonth5, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtPublicationMonth6, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtPublicationMonth7, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtPublicationMonth8, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtPublicationMonth9, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtPublicationMonth10, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtPublicationMonth11, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtPublicationMonth12, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtPublicationMonth13, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtTaxSubtotal, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtSubtotal, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

	End Sub

#End Region

End Class
End Namespace
