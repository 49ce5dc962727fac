Namespace Reports.StandardReports
Partial Public Class rptMediaPrintBuyBlock
	Inherits GALTEVIO.Reports.Framework.ActiveReportBase

	'''<summary>
	'''InitializeComponentPart4.
	'''</summary>
	'''<remarks>
	'''Changes to this method (other then refactoring) will very likely cause errors.
	'''</remarks>
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponentPart4()
		Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptMediaPrintBuyBlock))
		' 
		' txtInsMonthPubTotal2
		' 
		Me.txtInsMonthPubTotal2.Top = 0!
		Me.txtInsMonthPubTotal2.Visible = false
		Me.txtInsMonthPubTotal2.Width = 1.15!
		' 
		' txtInsMonthPubTotal3
		' 
		Me.txtInsMonthPubTotal3.DataField = "Ins3"
		Me.txtInsMonthPubTotal3.DistinctField = "CompanyMediaKey"
		Me.txtInsMonthPubTotal3.Height = 0.2!
		Me.txtInsMonthPubTotal3.Left = 4.051!
		Me.txtInsMonthPubTotal3.Name = "txtInsMonthPubTotal3"
		Me.txtInsMonthPubTotal3.Style = "text-align: right"
		Me.txtInsMonthPubTotal3.SummaryGroup = "PublicationHeader"
		Me.txtInsMonthPubTotal3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtInsMonthPubTotal3.Text = Nothing
		Me.txtInsMonthPubTotal3.Top = 0!
		Me.txtInsMonthPubTotal3.Visible = false
		Me.txtInsMonthPubTotal3.Width = 1.15!
		' 
		' txtInsMonthPubTotal4
		' 
		Me.txtInsMonthPubTotal4.DataField = "Ins4"
		Me.txtInsMonthPubTotal4.DistinctField = "CompanyMediaKey"
		Me.txtInsMonthPubTotal4.Height = 0.2!
		Me.txtInsMonthPubTotal4.Left = 5.3!
		Me.txtInsMonthPubTotal4.Name = "txtInsMonthPubTotal4"
		Me.txtInsMonthPubTotal4.Style = "text-align: right"
		Me.txtInsMonthPubTotal4.SummaryGroup = "PublicationHeader"
		Me.txtInsMonthPubTotal4.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtInsMonthPubTotal4.Text = Nothing
		Me.txtInsMonthPubTotal4.Top = 0!
		Me.txtInsMonthPubTotal4.Visible = false
		Me.txtInsMonthPubTotal4.Width = 1.15!
		' 
		' txtInsMonthPubTotal5
		' 
		Me.txtInsMonthPubTotal5.DataField = "Ins5"
		Me.txtInsMonthPubTotal5.DistinctField = "CompanyMediaKey"
		Me.txtInsMonthPubTotal5.Height = 0.2!
		Me.txtInsMonthPubTotal5.Left = 6.55!
		Me.txtInsMonthPubTotal5.Name = "txtInsMonthPubTotal5"
		Me.txtInsMonthPubTotal5.Style = "text-align: right"
		Me.txtInsMonthPubTotal5.SummaryGroup = "PublicationHeader"
		Me.txtInsMonthPubTotal5.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtInsMonthPubTotal5.Text = Nothing
		Me.txtInsMonthPubTotal5.Top = 0!
		Me.txtInsMonthPubTotal5.Visible = false
		Me.txtInsMonthPubTotal5.Width = 1.15!
		' 
		' txtInsMonthPubTotal6
		' 
		Me.txtInsMonthPubTotal6.DataField = "Ins6"
		Me.txtInsMonthPubTotal6.DistinctField = "CompanyMediaKey"
		Me.txtInsMonthPubTotal6.Height = 0.2!
		Me.txtInsMonthPubTotal6.Left = 7.8!
		Me.txtInsMonthPubTotal6.Name = "txtInsMonthPubTotal6"
		Me.txtInsMonthPubTotal6.Style = "text-align: right"
		Me.txtInsMonthPubTotal6.SummaryGroup = "PublicationHeader"
		Me.txtInsMonthPubTotal6.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtInsMonthPubTotal6.Text = Nothing
		Me.txtInsMonthPubTotal6.Top = 0!
		Me.txtInsMonthPubTotal6.Visible = false
		Me.txtInsMonthPubTotal6.Width = 1.15!
		' 
		' txtInsPubTotal
		' 
		Me.txtInsPubTotal.DataField = "InsTotal"
		Me.txtInsPubTotal.DistinctField = "CompanyMediaKey"
		Me.txtInsPubTotal.Height = 0.2!
		Me.txtInsPubTotal.Left = 9.02!
		Me.txtInsPubTotal.Name = "txtInsPubTotal"
		Me.txtInsPubTotal.Style = "text-align: right"
		Me.txtInsPubTotal.SummaryGroup = "PublicationHeader"
		Me.txtInsPubTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtInsPubTotal.Text = Nothing
		Me.txtInsPubTotal.Top = 0!
		Me.txtInsPubTotal.Width = 0.2119995!
		' 
		' txtCostPubTotal
		' 
		Me.txtCostPubTotal.DataField = "CostTotal"
		Me.txtCostPubTotal.DistinctField = "CompanyMediaKey"
		Me.txtCostPubTotal.Height = 0.2!
		Me.txtCostPubTotal.Left = 9.35!
		Me.txtCostPubTotal.Name = "txtCostPubTotal"
		Me.txtCostPubTotal.OutputFormat = resources.GetString("txtCostPubTotal.OutputFormat")
		Me.txtCostPubTotal.Style = "text-align: right"
		Me.txtCostPubTotal.SummaryGroup = "PublicationHeader"
		Me.txtCostPubTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtCostPubTotal.Text = Nothing
		Me.txtCostPubTotal.Top = 0.2!
		Me.txtCostPubTotal.Width = 1.100001!
		' 
		' txtCostMonthPubTotal1
		' 
		Me.txtCostMonthPubTotal1.DataField = "Cost1"
		Me.txtCostMonthPubTotal1.DistinctField = "CompanyMediaKey"
		Me.txtCostMonthPubTotal1.Height = 0.2!
		Me.txtCostMonthPubTotal1.Left = 1.55!
		Me.txtCostMonthPubTotal1.Name = "txtCostMonthPubTotal1"
		Me.txtCostMonthPubTotal1.OutputFormat = resources.GetString("txtCostMonthPubTotal1.OutputFormat")
		Me.txtCostMonthPubTotal1.Style = "text-align: right"
		Me.txtCostMonthPubTotal1.SummaryGroup = "PublicationHeader"
		Me.txtCostMonthPubTotal1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtCostMonthPubTotal1.Text = Nothing
		Me.txtCostMonthPubTotal1.Top = 0.2!
		Me.txtCostMonthPubTotal1.Width = 1.15!
		' 
		' txtCostMonthPubTotal2
		' 
		Me.txtCostMonthPubTotal2.DataField = "Cost2"
		Me.txtCostMonthPubTotal2.DistinctField = "CompanyMediaKey"
		Me.txtCostMonthPubTotal2.Height = 0.2!
		Me.txtCostMonthPubTotal2.Left = 2.8!
		Me.txtCostMonthPubTotal2.Name = "txtCostMonthPubTotal2"
		Me.txtCostMonthPubTotal2.OutputFormat = resources.GetString("txtCostMonthPubTotal2.OutputFormat")
		Me.txtCostMonthPubTotal2.Style = "text-align: right"
		Me.txtCostMonthPubTotal2.SummaryGroup = "PublicationHeader"
		Me.txtCostMonthPubTotal2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtCostMonthPubTotal2.Text = Nothing
		Me.txtCostMonthPubTotal2.Top = 0.2!
		Me.txtCostMonthPubTotal2.Visible = false
		Me.txtCostMonthPubTotal2.Width = 1.15!
		' 
		' txtCostMonthPubTotal3
		' 
		Me.txtCostMonthPubTotal3.DataField = "Cost3"
		Me.txtCostMonthPubTotal3.DistinctField = "CompanyMediaKey"
		Me.txtCostMonthPubTotal3.Height = 0.2!
		Me.txtCostMonthPubTotal3.Left = 4.051!
		Me.txtCostMonthPubTotal3.Name = "txtCostMonthPubTotal3"
		Me.txtCostMonthPubTotal3.OutputFormat = resources.GetString("txtCostMonthPubTotal3.OutputFormat")
		Me.txtCostMonthPubTotal3.Style = "text-align: right"
		Me.txtCostMonthPubTotal3.SummaryGroup = "PublicationHeader"
		Me.txtCostMonthPubTotal3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtCostMonthPubTotal3.Text = Nothing
		Me.txtCostMonthPubTotal3.Top = 0.2!
		Me.txtCostMonthPubTotal3.Visible = false
		Me.txtCostMonthPubTotal3.Width = 1.15!
		' 
		' txtCostMonthPubTotal4
		' 
		Me.txtCostMonthPubTotal4.DataField = "Cost4"
		Me.txtCostMonthPubTotal4.DistinctField = "CompanyMediaKey"
		Me.txtCostMonthPubTotal4.Height = 0.2!
		Me.txtCostMonthPubTotal4.Left = 5.3!
		Me.txtCostMonthPubTotal4.Name = "txtCostMonthPubTotal4"
		Me.txtCostMonthPubTotal4.OutputFormat = resources.GetString("txtCostMonthPubTotal4.OutputFormat")
		Me.txtCostMonthPubTotal4.Style = "text-align: right"
		Me.txtCostMonthPubTotal4.SummaryGroup = "PublicationHeader"
		Me.txtCostMonthPubTotal4.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtCostMonthPubTotal4.Text = Nothing
		Me.txtCostMonthPubTotal4.Top = 0.2!
		Me.txtCostMonthPubTotal4.Visible = false
		Me.txtCostMonthPubTotal4.Width = 1.15!
		' 
		' txtCostMonthPubTotal5
		' 
		Me.txtCostMonthPubTotal5.DataField = "Cost5"
		Me.txtCostMonthPubTotal5.DistinctField = "CompanyMediaKey"
		Me.txtCostMonthPubTotal5.Height = 0.2!
		Me.txtCostMonthPubTotal5.Left = 6.55!
		Me.txtCostMonthPubTotal5.Name = "txtCostMonthPubTotal5"
		Me.txtCostMonthPubTotal5.OutputFormat = resources.GetString("txtCostMonthPubTotal5.OutputFormat")
		Me.txtCostMonthPubTotal5.Style = "text-align: right"
		Me.txtCostMonthPubTotal5.SummaryGroup = "PublicationHeader"
		Me.txtCostMonthPubTotal5.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtCostMonthPubTotal5.Text = Nothing
		Me.txtCostMonthPubTotal5.Top = 0.2!
		Me.txtCostMonthPubTotal5.Visible = false
		Me.txtCostMonthPubTotal5.Width = 1.15!
		' 
		' txtCostMonthPubTotal6
		' 
		Me.txtCostMonthPubTotal6.DataField = "Cost6"
		Me.txtCostMonthPubTotal6.DistinctField = "CompanyMediaKey"
		Me.txtCostMonthPubTotal6.Height = 0.2!
		Me.txtCostMonthPubTotal6.Left = 7.8!
		Me.txtCostMonthPubTotal6.Name = "txtCostMonthPubTotal6"
		Me.txtCostMonthPubTotal6.OutputFormat = resources.GetString("txtCostMonthPubTotal6.OutputFormat")
		Me.txtCostMonthPubTotal6.Style = "text-align: right"
		Me.txtCostMonthPubTotal6.SummaryGroup = "PublicationHeader"
		Me.txtCostMonthPubTotal6.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtCostMonthPubTotal6.Text = Nothing
		Me.txtCostMonthPubTotal6.Top = 0.2!
		Me.txtCostMonthPubTotal6.Visible = false
		Me.txtCostMonthPubTotal6.Width = 1.15!
		' 
		' Line12
		' 
		Me.Line12.Height = 0!
		Me.Line12.Left = 0!
		Me.Line12.LineWeight = 1!
		Me.Line12.Name = "Line12"
		Me.Line12.Top = 0.854!
		Me.Line12.Width = 10.5!
		Me.Line12.X1 = 0!
		Me.Line12.X2 = 10.5!
		Me.Line12.Y1 = 0.854!
		Me.Line12.Y2 = 0.854!
		' 
		' Label8
		' 
		Me.Label8.Height = 0.2!
		Me.Label8.HyperLink = Nothing
		Me.Label8.Left = 0.055!
		Me.Label8.Name = "Label8"
		Me.Label8.Style = "font-weight: bold; text-align: right; ddo-char-set: 1"
		Me.Label8.Text = "Publication Totals:"
		Me.Label8.Top = 0!
		Me.Label8.Width = 1.4!
		' 
		' lineTotalSep1
		' 
		Me.lineTotalSep1.Height = 0.85!
		Me.lineTotalSep1.Left = 2.75!
		Me.lineTotalSep1.LineWeight = 1!
		Me.lineTotalSep1.Name = "lineTotalSep1"
		Me.lineTotalSep1.Top = 0!
		Me.lineTotalSep1.Visible = false
		Me.lineTotalSep1.Width = 0!
		Me.lineTotalSep1.X1 = 2.75!
		Me.lineTotalSep1.X2 = 2.75!
		Me.lineTotalSep1.Y1 = 0!
		Me.lineTotalSep1.Y2 = 0.85!
		' 
		' lineTotalSep2
		' 
		Me.lineTotalSep2.Height = 0.85!
		Me.lineTotalSep2.Left = 4!
		Me.lineTotalSep2.LineWeight = 1!
		Me.lineTotalSep2.Name = "lineTotalSep2"
		Me.lineTotalSep2.Top = 0!
		Me.lineTotalSep2.Visible = false
		Me.lineTotalSep2.Width = 0!
		Me.lineTotalSep2.X1 = 4!
		Me.lineTotalSep2.X2 = 4!
		Me.lineTotalSep2.Y1 = 0!
		Me.lineTotalSep2.Y2 = 0.85!
		' 
		' lineTotalSep3
		' 
		Me.lineTotalSep3.Height = 0.85!
		Me.lineTotalSep3.Left = 5.25!
		Me.lineTotalSep3.LineWeight = 1!
		Me.lineTotalSep3.Name = "lineTotalSep3"
		Me.lineTotalSep3.Top = 0!
		Me.lineTotalSep3.Visible = false
		Me.lineTotalSep3.Width = 0!
		Me.lineTotalSep3.X1 = 5.25!
		Me.lineTotalSep3.X2 = 5.25!
		Me.lineTotalSep3.Y1 = 0!
		Me.lineTotalSep3.Y2 = 0.85!
		' 
		' lineTotalSep4
		' 
		Me.lineTotalSep4.Height = 0.85!
		Me.lineTotalSep4.Left = 6.5!
		Me.lineTotalSep4.LineWeight = 1!
		Me.lineTotalSep4.Name = "lineTotalSep4"
		Me.lineTotalSep4.Top = 0!
		Me.lineTotalSep4.Visible = false
		Me.lineTotalSep4.Width = 0!
		Me.lineTotalSep4.X1 = 6.5!
		Me.lineTotalSep4.X2 = 6.5!
		Me.lineTotalSep4.Y1 = 0!
		Me.lineTotalSep4.Y2 = 0.85!
		' 
		' lineTotalSep5
		' 
		Me.lineTotalSep5.Height = 0.85!
		Me.lineTotalSep5.Left = 7.75!
		Me.lineTotalSep5.LineWeight = 1!
		Me.lineTotalSep5.Name = "lineTotalSep5"
		Me.lineTotalSep5.Top = 0!
		Me.lineTotalSep5.Visible = false
		Me.lineTotalSep5.Width = 0!
		Me.lineTotalSep5.X1 = 7.75!
		Me.lineTotalSep5.X2 = 7.75!
		Me.lineTotalSep5.Y1 = 0!
		Me.lineTotalSep5.Y2 = 0.85!
		' 
		' lineTotalSep6
		' 
		Me.lineTotalSep6.Height = 0.85!
		Me.lineTotalSep6.Left = 9!
		Me.lineTotalSep6.LineWeight = 1!
		Me.lineTotalSep6.Name = "lineTotalSep6"
		Me.lineTotalSep6.Top = 0!
		Me.lineTotalSep6.Width = 0!
		Me.lineTotalSep6.X1 = 9!
		Me.lineTotalSep6.X2 = 9!
		Me.lineTotalSep6.Y1 = 0!
		Me.lineTotalSep6.Y2 = 0.85!
		' 
		' Line7
		' 
		Me.Line7.Height = 0.85!
		Me.Line7.Left = 9.3!
		Me.Line7.LineWeight = 1!
		Me.Line7.Name = "Line7"
		Me.Line7.Top = 0!
		Me.Line7.Width = 0!
		Me.Line7.X1 = 9.3!
		Me.Line7.X2 = 9.3!
		Me.Line7.Y1 = 0!
		Me.Line7.Y2 = 0.85!
		' 
		' Line14
		' 
		Me.Line14.Height = 0.854!
		Me.Line14.Left = 1.495!
		Me.Line14.LineWeight = 1!
		Me.Line14.Name = "Line14"
		Me.Line14.Top = 0!
		Me.Line14.Width = 0!
		Me.Line14.X1 = 1.495!
		Me.Line14.X2 = 1.495!
		Me.Line14.Y1 = 0!
		Me.Line14.Y2 = 0.854!
		' 
		' Line16
		' 
		Me.Line16.Height = 0.854!
		Me.Line16.Left = 0!
		Me.Line16.LineWeight = 1!
		Me.Line16.Name = "Line16"
		Me.Line16.Top = 0!
		Me.Line16.Width = 0!
		Me.Line16.X1 = 0!
		Me.Line16.X2 = 0!
		Me.Line16.Y1 = 0!
		Me.Line16.Y2 = 0.854!
		' 
		' Line17
		' 
		Me.Line17.Height = 0.85!
		Me.Line17.Left = 10.5!
		Me.Line17.LineWeight = 1!
		Me.Line17.Name = "Line17"
		Me.Line17.Top = 0!
		Me.Line17.Width = 0!
		Me.Line17.X1 = 10.5!
		Me.Line17.X2 = 10.5!
		Me.Line17.Y1 = 0!
		Me.Line17.Y2 = 0.85!
		' 
		' Line11
		' 
		Me.Line11.Height = 0!
		Me.Line11.Left = 0!
		Me.Line11.LineWeight = 1!
		Me.Line11.Name = "Line11"
		Me.Line11.Top = 0!
		Me.Line11.Width = 10.5!
		Me.Line11.X1 = 0!
		Me.Line11.X2 = 10.5!
		Me.Line11.Y1 = 0!
		Me.Line11.Y2 = 0!
		' 
		' lblTaxes
		' 
		Me.lblTaxes.Height = 0.2!
		Me.lblTaxes.HyperLink = Nothing
		Me.lblTaxes.Left = 0.01!
		Me.lblTaxes.Name = "lblTaxes"
		Me.lblTaxes.Style = "font-weight: bold; text-align: right"
		Me.lblTaxes.Text = "Taxes:"
		Me.lblTaxes.Top = 0.4!
		Me.lblTaxes.Width = 1.45!
		' 
		' txtSalesTaxTotal
		' 
		Me.txtSalesTaxTotal.DataField = "TaxTotal"
		Me.txtSalesTaxTotal.DistinctField = "CompanyMediaKey"
		Me.txtSalesTaxTotal.Height = 0.2!
		Me.txtSalesTaxTotal.Left = 9.35!
		Me.txtSalesTaxTotal.Name = "txtSalesTaxTotal"
		Me.txtSalesTaxTotal.OutputFormat = resources.GetString("txtSalesTaxTotal.OutputFormat")
		Me.txtSalesTaxTotal.Style = "text-align: right"
		Me.txtSalesTaxTotal.SummaryGroup = "PublicationHeader"
		Me.txtSalesTaxTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtSalesTaxTotal.Text = Nothing
		Me.txtSalesTaxTotal.Top = 0.4!
		Me.txtSalesTaxTotal.Width = 1.100001!
		' 
		' txtTaxPubTotal1
		' 
		Me.txtTaxPubTotal1.DataField = "Tax1"
		Me.txtTaxPubTotal1.DistinctField = "CompanyMediaKey"
		Me.txtTaxPubTotal1.Height = 0.2!
		Me.txtTaxPubTotal1.Left = 1.55!
		Me.txtTaxPubTotal1.Name = "txtTaxPubTotal1"
		Me.txtTaxPubTotal1.OutputFormat = resources.GetString("txtTaxPubTotal1.OutputFormat")
		Me.txtTaxPubTotal1.Style = "text-align: right"
		Me.txtTaxPubTotal1.SummaryGroup = "PublicationHeader"
		Me.txtTaxPubTotal1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtTaxPubTotal1.Text = Nothing
		Me.txtTaxPubTotal1.Top = 0.4!
		Me.txtTaxPubTotal1.Visible = false
		Me.txtTaxPubTotal1.Width = 1.15!
		' 
		' txtTaxPubTotal2
		' 
		Me.txtTaxPubTotal2.DataField = "Tax2"
		Me.txtTaxPubTotal2.DistinctField = "CompanyMediaKey"
		Me.txtTaxPubTotal2.Height = 0.2!
		Me.txtTaxPubTotal2.Left = 2.8!
		Me.txtTaxPubTotal2.Name = "txtTaxPubTotal2"
		Me.txtTaxPubTotal2.OutputFormat = resources.GetString("txtTaxPubTotal2.OutputFormat")
		Me.txtTaxPubTotal2.Style = "text-align: right"
		Me.txtTaxPubTotal2.SummaryGroup = "PublicationHeader"
		Me.txtTaxPubTotal2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtTaxPubTotal2.Text = Nothing
		Me.txtTaxPubTotal2.Top = 0.4!
		Me.txtTaxPubTotal2.Visible = false
		Me.txtTaxPubTotal2.Width = 1.15!
		' 
		' txtTaxPubTotal3
		' 
		Me.txtTaxPubTotal3.DataField = "Tax3"
		Me.txtTaxPubTotal3.DistinctField = "CompanyMediaKey"
		Me.txtTaxPubTotal3.Height = 0.2!
		Me.txtTaxPubTotal3.Left = 4.051!
		Me.txtTaxPubTotal3.Name = "txtTaxPubTotal3"
		Me.txtTaxPubTotal3.OutputFormat = resources.GetString("txtTaxPubTotal3.OutputFormat")
		Me.txtTaxPubTotal3.Style = "text-align: right"
		Me.txtTaxPubTotal3.SummaryGroup = "PublicationHeader"
		Me.txtTaxPubTotal3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtTaxPubTotal3.Text = Nothing
		Me.txtTaxPubTotal3.Top = 0.4!
		Me.txtTaxPubTotal3.Visible = false
		Me.txtTaxPubTotal3.Width = 1.15!
		' 
		' txtTaxPubTotal4
		' 
		Me.txtTaxPubTotal4.DataField = "Tax4"
		Me.txtTaxPubTotal4.DistinctField = "CompanyMediaKey"
		Me.txtTaxPubTotal4.Height = 0.2!
		Me.txtTaxPubTotal4.Left = 5.3!
		Me.txtTaxPubTotal4.Name = "txtTaxPubTotal4"
		Me.txtTaxPubTotal4.OutputFormat = resources.GetString("txtTaxPubTotal4.OutputFormat")
		Me.txtTaxPubTotal4.Style = "text-align: right"
		Me.txtTaxPubTotal4.SummaryGroup = "PublicationHeader"
		Me.txtTaxPubTotal4.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtTaxPubTotal4.Text = Nothing
		Me.txtTaxPubTotal4.Top = 0.4!
		Me.txtTaxPubTotal4.Visible = false
		Me.txtTaxPubTotal4.Width = 1.15!
		' 
		' txtTaxPubTotal5
		' 
		Me.txtTaxPubTotal5.DataField = "Tax5"
		Me.txtTaxPubTotal5.DistinctField = "CompanyMediaKey"
		Me.txtTaxPubTotal5.Height = 0.2!
		Me.txtTaxPubTotal5.Left = 6.55!
		Me.txtTaxPubTotal5.Name = "txtTaxPubTotal5"
		Me.txtTaxPubTotal5.OutputFormat = resources.GetString("txtTaxPubTotal5.OutputFormat")
		Me.txtTaxPubTotal5.Style = "text-align: right"
		Me.txtTaxPubTotal5.SummaryGroup = "PublicationHeader"
		Me.txtTaxPubTotal5.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtTaxPubTotal5.Text = Nothing
		Me.txtTaxPubTotal5.Top = 0.4!
		Me.txtTaxPubTotal5.Visible = false
		Me.txtTaxPubTotal5.Width = 1.15!
		' 
		' txtTaxPubTotal6
		' 
		Me.txtTaxPubTotal6.DataField = "Tax6"
		Me.txtTaxPubTotal6.DistinctField = "CompanyMediaKey"
		Me.txtTaxPubTotal6.Height = 0.2!
		Me.txtTaxPubTotal6.Left = 7.8!
		Me.txtTaxPubTotal6.Name = "txtTaxPubTotal6"
		Me.txtTaxPubTotal6.OutputFormat = resources.GetString("txtTaxPubTotal6.OutputFormat")
		Me.txtTaxPubTotal6.Style = "text-align: right"
		Me.txtTaxPubTotal6.SummaryGroup = "PublicationHeader"
		Me.txtTaxPubTotal6.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtTaxPubTotal6.Text = Nothing
		Me.txtTaxPubTotal6.Top = 0.4!
		Me.txtTaxPubTotal6.Visible = false
		Me.txtTaxPubTotal6.Width = 1.15!
		' 
		' Label3
		' 
		Me.Label3.Height = 0.2!
		Me.Label3.HyperLink = Nothing
		Me.Label3.Left = 0.163!
		Me.Label3.Name = "Label3"
		Me.Label3.Style = "font-weight: bold; text-align: right"
		Me.Label3.Text = "Subtotals:"
		Me.Label3.Top = 0.59!
		Me.Label3.Width = 1.292!
		' 
		' txtPubSubTotal1
		' 
		Me.txtPubSubTotal1.DataField = "CostAndTax1"
		Me.txtPubSubTotal1.DistinctField = "CompanyMediaKey"
		Me.txtPubSubTotal1.Height = 0.2!
		Me.txtPubSubTotal1.Left = 1.55!
		Me.txtPubSubTotal1.Name = "txtPubSubTotal1"
		Me.txtPubSubTotal1.OutputFormat = resources.GetString("txtPubSubTotal1.OutputFormat")
		Me.txtPubSubTotal1.Style = "text-align: right"
		Me.txtPubSubTotal1.SummaryGroup = "PublicationHeader"
		Me.txtPubSubTotal1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtPubSubTotal1.Text = Nothing
		Me.txtPubSubTotal1.Top = 0.59!
		Me.txtPubSubTotal1.Visible = false
		Me.txtPubSubTotal1.Width = 1.15!
		' 
		' txtPubSubTotal2
		' 
		Me.txtPubSubTotal2.DataField = "CostAndTax2"
		Me.txtPubSubTotal2.DistinctField = "CompanyMediaKey"
		Me.txtPubSubTotal2.Height = 0.2!
		Me.txtPubSubTotal2.Left = 2.8!
		Me.txtPubSubTotal2.Name = "txtPubSubTotal2"
		Me.txtPubSubTotal2.OutputFormat = resources.GetString("txtPubSubTotal2.OutputFormat")
		Me.txtPubSubTotal2.Style = "text-align: right"
		Me.txtPubSubTotal2.SummaryGroup = "PublicationHeader"
		Me.txtPubSubTotal2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtPubSubTotal2.Text = Nothing
		Me.txtPubSubTotal2.Top = 0.59!
		Me.txtPubSubTotal2.Visible = false
		Me.txtPubSubTotal2.Width = 1.15!
		' 
		' txtPubSubTotal3
		' 
		Me.txtPubSubTotal3.DataField = "CostAndTax3"
		Me.txtPubSubTotal3.DistinctField = "CompanyMediaKey"
		Me.txtPubSubTotal3.Height = 0.2!
		Me.txtPubSubTotal3.Left = 4.051!
		Me.txtPubSubTotal3.Name = "txtPubSubTotal3"
		Me.txtPubSubTotal3.OutputFormat = resources.GetString("txtPubSubTotal3.OutputFormat")
		Me.txtPubSubTotal3.Style = "text-align: right"
		Me.txtPubSubTotal3.SummaryGroup = "PublicationHeader"
		Me.txtPubSubTotal3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtPubSubTotal3.Text = Nothing
		Me.txtPubSubTotal3.Top = 0.59!
		Me.txtPubSubTotal3.Visible = false
		Me.txtPubSubTotal3.Width = 1.15!
		' 
		' txtPubSubTotal4
		' 
		Me.txtPubSubTotal4.DataField = "CostAndTax4"
		Me.txtPubSubTotal4.DistinctField = "CompanyMediaKey"
		Me.txtPubSubTotal4.Height = 0.2!
		Me.txtPubSubTotal4.Left = 5.3!
		Me.txtPubSubTotal4.Name = "txtPubSubTotal4"
		Me.txtPubSubTotal4.OutputFormat = resources.GetString("txtPubSubTotal4.OutputFormat")
		Me.txtPubSubTotal4.Style = "text-align: right; white-space: nowrap"
		Me.txtPubSubTotal4.SummaryGroup = "PublicationHeader"
		Me.txtPubSubTotal4.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtPubSubTotal4.Text = Nothing
		Me.txtPubSubTotal4.Top = 0.59!
		Me.txtPubSubTotal4.Visible = false
		Me.txtPubSubTotal4.Width = 1.15!
		' 
		' txtPubSubTotal5
		' 
		Me.txtPubSubTotal5.DataField = "CostAndTax5"
		Me.txtPubSubTotal5.DistinctField = "CompanyMediaKey"
		Me.txtPubSubTotal5.Height = 0.2!
		Me.txtPubSubTotal5.Left = 6.55!
		Me.txtPubSubTotal5.Name = "txtPubSubTotal5"
		Me.txtPubSubTotal5.OutputFormat = resources.GetString("txtPubSubTotal5.OutputFormat")
		Me.txtPubSubTotal5.Style = "text-align: right; white-space: nowrap"
		Me.txtPubSubTotal5.SummaryGroup = "PublicationHeader"
		Me.txtPubSubTotal5.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtPubSubTotal5.Text = Nothing
		Me.txtPubSubTotal5.Top = 0.6!
		Me.txtPubSubTotal5.Visible = false
		Me.txtPubSubTotal5.Width = 1.15!
		' 
		' txtPubSubTotal6
		' 
		Me.txtPubSubTotal6.DataField = "CostAndTax6"
		Me.txtPubSubTotal6.DistinctField = "CompanyMediaKey"
		Me.txtPubSubTotal6.Height = 0.2!
		Me.txtPubSubTotal6.Left = 7.8!
		Me.txtPubSubTotal6.Name = "txtPubSubTotal6"
		Me.txtPubSubTotal6.OutputFormat = resources.GetString("txtPubSubTotal6.OutputFormat")
		Me.txtPubSubTotal6.Style = "text-align: right; white-space: nowrap"
		Me.txtPubSubTotal6.SummaryGroup = "PublicationHeader"
		Me.txtPubSubTotal6.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtPubSubTotal6.Text = Nothing
		Me.txtPubSubTotal6.Top = 0.6!
		Me.txtPubSubTotal6.Visible = false
		Me.txtPubSubTotal6.Width = 1.15!
		' 
		' TextBox20
		' 
		Me.TextBox20.DataField = "CostAndTaxTotal"
		Me.TextBox20.DistinctField = "CompanyMediaKey"
		Me.TextBox20.Height = 0.2!
		Me.TextBox20.Left = 9.35!
		Me.TextBox20.Name = "TextBox20"
		Me.TextBox20.OutputFormat = resources.GetString("TextBox20.OutputFormat")
		Me.TextBox20.Style = "text-align: right"
		Me.TextBox20.SummaryGroup = "PublicationHeader"
		Me.TextBox20.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.TextBox20.Text = Nothing
		Me.TextBox20.Top = 0.59!
		Me.TextBox20.Width = 1.100001!
		' 
		' rptMediaPrintBuyBlock
		' 
		Me.MasterReport = false
		Me.PageSettings.PaperHeight = 11!
		Me.PageSettings.PaperWidth = 8.5!
		Me.PrintWidth = 10.58333!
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
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal; font-size: 1"& _ 
	"0pt; color: Black; ddo-char-set: 204", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: ita"& _ 
	"lic", "Heading2", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
		CType(Me.txtSpace1,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblSpace,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblPosition,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblPremiums,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblAdCaption,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblCost,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblOrderClose,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblMaterialClose,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtPosition1,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtPremiums1,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtAd1,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtCost1,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtOrderClose1,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtMaterialClose1,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtClientInvoices1,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtVendorInvoices1,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtSpace2,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtPosition2,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtPremiums2,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtAd2,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtCost2,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtOrderClose2,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtMaterialClose2,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtClientInvoices2,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtVendorInvoices2,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtSpace3,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtPosition3,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtPremiums3,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtAd3,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtCost3,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtOrderClose3,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtMaterialClose3,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtClientInvoices3,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtVendorInvoices3,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtSpace4,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtPosition4,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtPremiums4,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtAd4,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtCost4,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtOrderClose4,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtMaterialClose4,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtClientInvoices4,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtVendorInvoices4,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtSpace5,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtPosition5,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtPremiums5,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtAd5,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtCost5,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtOrderClose5,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtMaterialClose5,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtClientInvoices5,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtVendorInvoices5,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtSpace6,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtPosition,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtPremiums6,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtAd6,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtCost6,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtOrderClose6,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtMaterialClose6,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtClientInvoices6,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtVendorInvoices6,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtCostTotal,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtIns,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblIssueDate,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtIssueDate1,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtIssueDate2,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtIssueDate3,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtIssueDate4,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtIssueDate5,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtIssueDate6,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblClientInvoices,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblVendorInvoices,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.ReportInfo1,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.Image1,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblTitle,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblClient,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblProduct,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblCampaign,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblProject,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblWorksheet,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtClient,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtProduct,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtCampaign,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtProject,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtWorksheet,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblRev,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtRevNum,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblProjectDates,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblReportDates,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtProjectDates,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtReportDates,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblWorksheetDates,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtWorksheetDates,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblRptType,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtRptType,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtInsMonthGrandTotal1,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtInsMonthGrandTotal2,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtInsMonthGrandTotal3,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtInsMonthGrandTotal4,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtInsMonthGrandTotal5,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtInsMonthGrandTotal6,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtInsGrandTotal,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtCostGrandTotal,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtCostMonthGrandTotal1,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtCostMonthGrandTotal2,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtCostMonthGrandTotal3,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtCostMonthGrandTotal4,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtCostMonthGrandTotal5,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtCostMonthGrandTotal6,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.Label1,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.Label2,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtTaxGrandTotal1,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtTaxGrandTotal2,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtTaxGrandTotal3,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtTaxGrandTotal4,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtTaxGrandTotal5,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtTaxGrandTotal6,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.TextBox13,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.Label4,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtGrandTotal1,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtGrandTotal2,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtGrandTotal3,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtGrandTotal4,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtGrandTotal5,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtGrandTotal6,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.TextBox27,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtMarket,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtMediaCompanyName,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblCirculation,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtCirculation,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblFrequency,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtFrequency,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblMonth1,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblMonth2,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblMonth3,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblMonth4,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblMonth5,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblMonth6,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblIns,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblTotalCost,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtInsMonthPubTotal1,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtInsMonthPubTotal2,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtInsMonthPubTotal3,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtInsMonthPubTotal4,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtInsMonthPubTotal5,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtInsMonthPubTotal6,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtInsPubTotal,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtCostPubTotal,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtCostMonthPubTotal1,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtCostMonthPubTotal2,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtCostMonthPubTotal3,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtCostMonthPubTotal4,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtCostMonthPubTotal5,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtCostMonthPubTotal6,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.Label8,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.lblTaxes,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtSalesTaxTotal,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtTaxPubTotal1,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtTaxPubTotal2,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtTaxPubTotal3,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtTaxPubTotal4,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtTaxPubTotal5,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtTaxPubTotal6,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.Label3,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtPubSubTotal1,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtPubSubTotal2,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtPubSubTotal3,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtPubSubTotal4,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtPubSubTotal5,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.txtPubSubTotal6,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me.TextBox20,System.ComponentModel.ISupportInitialize).EndInit
		CType(Me,System.ComponentModel.ISupportInitialize).EndInit
	End Sub

End Class
End Namespace
