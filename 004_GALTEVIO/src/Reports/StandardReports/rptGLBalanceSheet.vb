' Builds a balance sheet grouped by major, median and minor group, with indented account rows and
' a total in each group footer. For each row, Detail_Format sets the indent, styles rollup rows,
' saves the row's group codes and adds non-rollup amounts to three running totals kept in fields.
' Each footer then labels itself from the saved codes, prints its total and resets it to zero.
' ReportStart resets this shared state before the first row. The reporting engine starts a new
' group whenever the grouping field changes, so rows must arrive sorted by MajorGroup, MedianGroup
' and MinorGroup for each group to appear once.
Namespace Reports.StandardReports
Public Class rptGLBalanceSheet
	Inherits GALTEVIO.Reports.Framework.ActiveReportBase
	''' <summary>
	''' Right edge in inches for the account name column. ReportStart sets it and Detail_Format
	''' reads it to size the indented text box.
	''' </summary>
	Dim lWidth As Integer
	''' <summary>
	''' Group codes copied from the most recent detail row. The footers read these because they
	''' format after their group's last row.
	''' </summary>
	Dim lCurMinor As Integer
	Dim lCurMedian As Integer
	Dim lCurMajor As Integer
	''' <summary>
	''' Running totals for each group level. Detail_Format adds to them and only the matching footer
	''' clears them.
	''' </summary>
	Dim dMinorTotal As Double
	Dim dMedianTotal As Double
	Dim dMajorTotal As Double
	''' <summary>
	''' When True, rollup rows are treated as ordinary rows: they print their amount in regular type
	''' and add it to all three totals.
	''' </summary>
	Public HideSubaccounts As Boolean = False

	'Required by the Active Reports Designer
	Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
	Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
	Private WithEvents MajorGroupHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
	Private WithEvents MedianGroupHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
	Private WithEvents MinorGroupHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
	Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
	Private WithEvents MinorGroupFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
	Private WithEvents MedianGroupFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
	Private WithEvents MajorGroupFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
	Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
	Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
	Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource
	Private lblTopLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Public txtConditions As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Public txtCompanyName As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtMajorHeaderLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtMedianHeaderLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtMinorHeaderLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtAccountName As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtPeriodAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtMinorYTDAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtMinorFooterLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtMedianYTDAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtMedianFooterLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtMajorYTDAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtMajorFooterLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Label18 As GrapeCity.ActiveReports.SectionReportModel.Label
	Private Label19 As GrapeCity.ActiveReports.SectionReportModel.Label
	''' <summary>
	''' ReportStart overwrites this from datePrinted, so text the caller sets before the run does
	''' not last.
	''' </summary>
	Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox

	Public Sub New()
		' InitializeComponent creates the controls before loadLanguage runs; the loaded table
		' lists entries under those control names, such as lblTopLabel and txtPageNumber.
		MyBase.New()
		InitializeComponent()
		' The S_ entries hold the translations for the localize calls below, matched by the number
		' between the first pair of bars, e.g. 35911 for ASSETS.
		loadLanguage("{'txtMedianFooterLabel':{},'lblTopLabel':{'FR':'Bilan','stringKey':34145,'text':'Balance Sheet','ES':'Balance','DE':'Bilanz'},'txtAccountName':{},'txtMinorYTDAmount':{},'txtMinorHeaderLabel':{},'S_35923':{'text':'Total Long Term Liabilities','DE':'Langfristige Verbindlichkeiten insgesamt','stringKey':35923,'ES':'Pasivos totales a largo plazo','FR':'Total des passifs à long terme'},'txtMedianYTDAmount':{},'txtPeriodAmount':{},'S_35920':{'text':'Total Fixed Assets','DE':'Anlagesumme','stringKey':35920,'ES':'Total de Activos Fijos','FR':'Total des immobilisations'},'S_35927':{'text':'Total Liabilities and Capital','DE':'Gesamtverbindlichkeiten und Kapital','stringKey':35927,'ES':'Total de Pasivos y Capital','FR':'Total des passifs et du capital'},'S_35926':{'text':'Total Assets','DE':'Bilanzsumme','stringKey':35926,'ES':'Total de Activos','FR':'Total des actifs'},'S_35925':{'text':'Total Liabilities','DE':'Gesamtverbindlichkeiten','stringKey':35925,'ES':'Pasivos totales','FR':'Total des passifs'},'S_35924':{'text':'Total Capital','DE':'Gesamtkapital','stringKey':35924,'ES':'Total Capital','FR':'Total Capital'},'txtConditions':{},'S_35922':{'text':'Total Current Liabilities','DE':'Kurzfristige Verbindlichkeiten insgesamt','stringKey':35922,'ES':'Pasivos corrientes totales','FR':'Total des passifs courants'},'txtDatePrinted':{},'txtMajorHeaderLabel':{},'S_35913':{'text':'Current Assets','DE':'Kurzfristige Vermögenswerte','stringKey':35913,'ES':'Activos actuales','FR':'Actifs courants'},'S_35912':{'text':'LIABILITIES AND CAPITAL','DE':'VERBINDLICHKEITEN UND KAPITAL','stringKey':35912,'ES':'PASIVOS Y CAPITAL','FR':'PASSIFS ET CAPITAL'},'S_35911':{'text':'ASSETS','DE':'Vermögenswerte','stringKey':35911,'ES':'Activos','FR':'Actifs'},'S_35917':{'text':'Long Term Liabilities','DE':'Langfristige Verbindlichkeiten','stringKey':35917,'ES':'Pasivos a largo plazo','FR':'Passifs à long terme'},'txtPageNumber':{'FR':'#','stringKey':34146,'text':'#','ES':'#','DE':'#'},'S_35915':{'text':'Other Assets','DE':'Sonstige Vermögenswerte','stringKey':35915,'ES':'Otros Activos','FR':'Autres actifs'},'S_35914':{'text':'Fixed Assets','DE':'Anlagevermögen','stringKey':35914,'ES':'Activos fijos','FR':'Immobilisations'},'S_35921':{'text':'Total Other Assets','DE':'Sonstige Vermögenswerte insgesamt','stringKey':35921,'ES':'Total de otros activos','FR':'Total des autres actifs'},'S_35919':{'text':'Total Current Assets','DE':'Aktuelle Vermögenswerte insgesamt','stringKey':35919,'ES':'Total de activos corrientes','FR':'Total des actifs courants'},'S_35918':{'text':'Capital','DE':'Hauptstadt','stringKey':35918,'ES':'Capital','FR':'Capital'},'txtMajorYTDAmount':{},'txtPageCount':{'FR':'M','stringKey':34144,'text':'m','ES':'M','DE':'M'},'txtMinorFooterLabel':{},'txtCompanyName':{},'txtMajorFooterLabel':{},'txtMedianHeaderLabel':{},'S_35916':{'text':'Current Liabilities','DE':'Kurzfristige Verbindlichkeiten','stringKey':35916,'ES':'Pasivos corrientes','FR':'Passifs courants'}}")
	End Sub

	'NOTE: The following procedure is required by the Active Reports Designer
	'It can be modified using the Active Reports Designer.
	'Do not modify it using the code editor.
	Private Sub InitializeComponent()
		Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptGLBalanceSheet))
		Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
		Me.txtAccountName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtPeriodAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
		Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
		Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
		Me.lblTopLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtConditions = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtCompanyName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
		Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label()
		Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.MajorGroupHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
		Me.txtMajorHeaderLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.MajorGroupFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
		Me.txtMajorYTDAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMajorFooterLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.MedianGroupHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
		Me.txtMedianHeaderLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.MedianGroupFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
		Me.txtMedianYTDAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMedianFooterLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.MinorGroupHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
		Me.txtMinorHeaderLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.MinorGroupFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
		Me.txtMinorYTDAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtMinorFooterLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		CType(Me.txtAccountName, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtPeriodAmount, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMajorHeaderLabel, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMajorYTDAmount, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMajorFooterLabel, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMedianHeaderLabel, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMedianYTDAmount, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMedianFooterLabel, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMinorHeaderLabel, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMinorYTDAmount, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtMinorFooterLabel, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
		'
		'Detail
		'
		Me.Detail.CanShrink = True
		Me.Detail.ColumnSpacing = 0!
		Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtAccountName, Me.txtPeriodAmount})
		Me.Detail.Height = 0.15625!
		Me.Detail.Name = "Detail"
		'
		'txtAccountName
		'
		Me.txtAccountName.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
		Me.txtAccountName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.txtAccountName.Border.LeftColor = System.Drawing.Color.Black
		Me.txtAccountName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtAccountName.Border.RightColor = System.Drawing.Color.Black
		Me.txtAccountName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtAccountName.Border.TopColor = System.Drawing.Color.Black
		Me.txtAccountName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtAccountName.DataField = "AccountName"
		Me.txtAccountName.Height = 0.15625!
		Me.txtAccountName.Left = 0!
		Me.txtAccountName.Name = "txtAccountName"
		Me.txtAccountName.Style = "ddo-char-set: 1; text-align: left; font-size: 8pt; white-space: nowrap; vertical-" &
    "align: middle; "
		Me.txtAccountName.Text = Nothing
		Me.txtAccountName.Top = 0!
		Me.txtAccountName.Width = 4.78125!
		'
		'txtPeriodAmount
		'
		Me.txtPeriodAmount.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
		Me.txtPeriodAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.txtPeriodAmount.Border.LeftColor = System.Drawing.Color.Black
		Me.txtPeriodAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtPeriodAmount.Border.RightColor = System.Drawing.Color.Black
		Me.txtPeriodAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtPeriodAmount.Border.TopColor = System.Drawing.Color.Black
		Me.txtPeriodAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtPeriodAmount.DataField = "Amount"
		Me.txtPeriodAmount.Height = 0.15625!
		Me.txtPeriodAmount.Left = 4.8125!
		Me.txtPeriodAmount.Name = "txtPeriodAmount"
		Me.txtPeriodAmount.OutputFormat = resources.GetString("txtPeriodAmount.OutputFormat")
		Me.txtPeriodAmount.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
		Me.txtPeriodAmount.Text = Nothing
		Me.txtPeriodAmount.Top = 0!
		Me.txtPeriodAmount.Width = 1.21875!
		'
		'ReportHeader
		'
		Me.ReportHeader.CanShrink = True
		Me.ReportHeader.Height = 0!
		Me.ReportHeader.Name = "ReportHeader"
		'
		'ReportFooter
		'
		Me.ReportFooter.Height = 0!
		Me.ReportFooter.KeepTogether = True
		Me.ReportFooter.Name = "ReportFooter"
		'
		'PageHeader
		'
		Me.PageHeader.CanShrink = True
		Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblTopLabel, Me.txtConditions, Me.txtCompanyName})
		Me.PageHeader.Height = 0.6354167!
		Me.PageHeader.Name = "PageHeader"
		'
		'lblTopLabel
		'
		Me.lblTopLabel.Border.BottomColor = System.Drawing.Color.Black
		Me.lblTopLabel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.lblTopLabel.Border.LeftColor = System.Drawing.Color.Black
		Me.lblTopLabel.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.lblTopLabel.Border.RightColor = System.Drawing.Color.Black
		Me.lblTopLabel.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.lblTopLabel.Border.TopColor = System.Drawing.Color.Black
		Me.lblTopLabel.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.lblTopLabel.Height = 0.21875!
		Me.lblTopLabel.Left = 0!
		Me.lblTopLabel.Name = "lblTopLabel"
		Me.lblTopLabel.Style = "font-weight: bold; font-size: 12pt; "
		Me.lblTopLabel.Text = "Balance Sheet"
		Me.lblTopLabel.Top = 0.3125!
		Me.lblTopLabel.Width = 2.59375!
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
		Me.txtConditions.Left = 2.6875!
		Me.txtConditions.Name = "txtConditions"
		Me.txtConditions.Style = "ddo-char-set: 1; text-align: right; font-weight: bold; font-size: 7pt; "
		Me.txtConditions.Text = Nothing
		Me.txtConditions.Top = 0.3125!
		Me.txtConditions.Width = 4.8125!
		'
		'txtCompanyName
		'
		Me.txtCompanyName.Border.BottomColor = System.Drawing.Color.Black
		Me.txtCompanyName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtCompanyName.Border.LeftColor = System.Drawing.Color.Black
		Me.txtCompanyName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtCompanyName.Border.RightColor = System.Drawing.Color.Black
		Me.txtCompanyName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtCompanyName.Border.TopColor = System.Drawing.Color.Black
		Me.txtCompanyName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtCompanyName.Height = 0.2!
		Me.txtCompanyName.Left = 0!
		Me.txtCompanyName.Name = "txtCompanyName"
		Me.txtCompanyName.Style = "ddo-char-set: 1; font-weight: bold; font-size: 12pt; "
		Me.txtCompanyName.Text = Nothing
		Me.txtCompanyName.Top = 0!
		Me.txtCompanyName.Width = 7.46875!
		'
		'PageFooter
		'
		Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPageNumber, Me.txtPageCount, Me.Label18, Me.Label19, Me.txtDatePrinted})
		Me.PageFooter.Height = 0.25!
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
		Me.txtPageNumber.Left = 3.3125!
		Me.txtPageNumber.Name = "txtPageNumber"
		Me.txtPageNumber.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
		Me.txtPageNumber.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
		Me.txtPageNumber.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
		Me.txtPageNumber.Text = "#"
		Me.txtPageNumber.Top = 0.03125!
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
		Me.txtPageCount.Left = 4.03125!
		Me.txtPageCount.Name = "txtPageCount"
		Me.txtPageCount.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
		Me.txtPageCount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
		Me.txtPageCount.Text = "m"
		Me.txtPageCount.Top = 0.03125!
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
		Me.Label18.Left = 2.90625!
		Me.Label18.Name = "Label18"
		Me.Label18.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
		Me.Label18.Text = "Page:"
		Me.Label18.Top = 0.03125!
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
		Me.Label19.Left = 3.78125!
		Me.Label19.Name = "Label19"
		Me.Label19.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; "
		Me.Label19.Text = "Of"
		Me.Label19.Top = 0.03125!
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
		Me.txtDatePrinted.Left = 4.9375!
		Me.txtDatePrinted.Name = "txtDatePrinted"
		Me.txtDatePrinted.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; "
		Me.txtDatePrinted.Text = Nothing
		Me.txtDatePrinted.Top = 0!
		Me.txtDatePrinted.Width = 2.625!
		'
		'MajorGroupHeader
		'
		Me.MajorGroupHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtMajorHeaderLabel})
		Me.MajorGroupHeader.DataField = "MajorGroup"
		Me.MajorGroupHeader.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.FirstDetail
		Me.MajorGroupHeader.Height = 0.1875!
		Me.MajorGroupHeader.Name = "MajorGroupHeader"
		'
		'txtMajorHeaderLabel
		'
		Me.txtMajorHeaderLabel.Border.BottomColor = System.Drawing.Color.Black
		Me.txtMajorHeaderLabel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtMajorHeaderLabel.Border.LeftColor = System.Drawing.Color.Black
		Me.txtMajorHeaderLabel.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtMajorHeaderLabel.Border.RightColor = System.Drawing.Color.Black
		Me.txtMajorHeaderLabel.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtMajorHeaderLabel.Border.TopColor = System.Drawing.Color.Black
		Me.txtMajorHeaderLabel.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtMajorHeaderLabel.Height = 0.1875!
		Me.txtMajorHeaderLabel.Left = 0!
		Me.txtMajorHeaderLabel.Name = "txtMajorHeaderLabel"
		Me.txtMajorHeaderLabel.Style = "ddo-char-set: 1; text-align: center; font-weight: bold; background-color: rgb(22" &
    "4,224,224); font-size: 10pt; vertical-align: middle; "
		Me.txtMajorHeaderLabel.Text = Nothing
		Me.txtMajorHeaderLabel.Top = 0!
		Me.txtMajorHeaderLabel.Width = 7.5!
		'
		'MajorGroupFooter
		'
		Me.MajorGroupFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtMajorYTDAmount, Me.txtMajorFooterLabel})
		Me.MajorGroupFooter.Height = 0.1979167!
		Me.MajorGroupFooter.Name = "MajorGroupFooter"
		'
		'txtMajorYTDAmount
		'
		Me.txtMajorYTDAmount.Border.BottomColor = System.Drawing.Color.Black
		Me.txtMajorYTDAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtMajorYTDAmount.Border.LeftColor = System.Drawing.Color.Black
		Me.txtMajorYTDAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtMajorYTDAmount.Border.RightColor = System.Drawing.Color.Black
		Me.txtMajorYTDAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtMajorYTDAmount.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.txtMajorYTDAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.txtMajorYTDAmount.Height = 0.15625!
		Me.txtMajorYTDAmount.Left = 6.0625!
		Me.txtMajorYTDAmount.Name = "txtMajorYTDAmount"
		Me.txtMajorYTDAmount.OutputFormat = resources.GetString("txtMajorYTDAmount.OutputFormat")
		Me.txtMajorYTDAmount.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
		Me.txtMajorYTDAmount.Text = Nothing
		Me.txtMajorYTDAmount.Top = 0.03125!
		Me.txtMajorYTDAmount.Width = 1.25!
		'
		'txtMajorFooterLabel
		'
		Me.txtMajorFooterLabel.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
		Me.txtMajorFooterLabel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.txtMajorFooterLabel.Border.LeftColor = System.Drawing.Color.Black
		Me.txtMajorFooterLabel.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtMajorFooterLabel.Border.RightColor = System.Drawing.Color.Black
		Me.txtMajorFooterLabel.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtMajorFooterLabel.Border.TopColor = System.Drawing.Color.Black
		Me.txtMajorFooterLabel.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtMajorFooterLabel.Height = 0.15625!
		Me.txtMajorFooterLabel.Left = 0!
		Me.txtMajorFooterLabel.Name = "txtMajorFooterLabel"
		Me.txtMajorFooterLabel.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 8pt; "
		Me.txtMajorFooterLabel.Text = Nothing
		Me.txtMajorFooterLabel.Top = 0.03125!
		Me.txtMajorFooterLabel.Width = 4.78125!
		'
		'MedianGroupHeader
		'
		Me.MedianGroupHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtMedianHeaderLabel})
		Me.MedianGroupHeader.DataField = "MedianGroup"
		Me.MedianGroupHeader.Height = 0.25!
		Me.MedianGroupHeader.Name = "MedianGroupHeader"
		Me.MedianGroupHeader.Visible = False
		'
		'txtMedianHeaderLabel
		'
		Me.txtMedianHeaderLabel.Border.BottomColor = System.Drawing.Color.Black
		Me.txtMedianHeaderLabel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtMedianHeaderLabel.Border.LeftColor = System.Drawing.Color.Black
		Me.txtMedianHeaderLabel.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtMedianHeaderLabel.Border.RightColor = System.Drawing.Color.Black
		Me.txtMedianHeaderLabel.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtMedianHeaderLabel.Border.TopColor = System.Drawing.Color.Black
		Me.txtMedianHeaderLabel.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtMedianHeaderLabel.Height = 0.1875!
		Me.txtMedianHeaderLabel.Left = 0!
		Me.txtMedianHeaderLabel.Name = "txtMedianHeaderLabel"
		Me.txtMedianHeaderLabel.Style = "ddo-char-set: 1; text-align: center; font-weight: bold; font-size: 10pt; vertical" &
    "-align: middle; "
		Me.txtMedianHeaderLabel.Text = Nothing
		Me.txtMedianHeaderLabel.Top = 0.05208333!
		Me.txtMedianHeaderLabel.Width = 7.5!
		'
		'MedianGroupFooter
		'
		Me.MedianGroupFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtMedianYTDAmount, Me.txtMedianFooterLabel})
		Me.MedianGroupFooter.Height = 0.25!
		Me.MedianGroupFooter.Name = "MedianGroupFooter"
		'
		'txtMedianYTDAmount
		'
		Me.txtMedianYTDAmount.Border.BottomColor = System.Drawing.Color.Black
		Me.txtMedianYTDAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtMedianYTDAmount.Border.LeftColor = System.Drawing.Color.Black
		Me.txtMedianYTDAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtMedianYTDAmount.Border.RightColor = System.Drawing.Color.Black
		Me.txtMedianYTDAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtMedianYTDAmount.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.txtMedianYTDAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.txtMedianYTDAmount.Height = 0.15625!
		Me.txtMedianYTDAmount.Left = 6.0625!
		Me.txtMedianYTDAmount.Name = "txtMedianYTDAmount"
		Me.txtMedianYTDAmount.OutputFormat = resources.GetString("txtMedianYTDAmount.OutputFormat")
		Me.txtMedianYTDAmount.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
		Me.txtMedianYTDAmount.Text = Nothing
		Me.txtMedianYTDAmount.Top = 0.03125!
		Me.txtMedianYTDAmount.Width = 1.25!
		'
		'txtMedianFooterLabel
		'
		Me.txtMedianFooterLabel.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
		Me.txtMedianFooterLabel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.txtMedianFooterLabel.Border.LeftColor = System.Drawing.Color.Black
		Me.txtMedianFooterLabel.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtMedianFooterLabel.Border.RightColor = System.Drawing.Color.Black
		Me.txtMedianFooterLabel.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtMedianFooterLabel.Border.TopColor = System.Drawing.Color.Black
		Me.txtMedianFooterLabel.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtMedianFooterLabel.Height = 0.15625!
		Me.txtMedianFooterLabel.Left = 0!
		Me.txtMedianFooterLabel.Name = "txtMedianFooterLabel"
		Me.txtMedianFooterLabel.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 8pt; "
		Me.txtMedianFooterLabel.Text = Nothing
		Me.txtMedianFooterLabel.Top = 0.03125!
		Me.txtMedianFooterLabel.Width = 4.78125!
		'
		'MinorGroupHeader
		'
		Me.MinorGroupHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtMinorHeaderLabel})
		Me.MinorGroupHeader.DataField = "MinorGroup"
		Me.MinorGroupHeader.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.FirstDetail
		Me.MinorGroupHeader.Height = 0.25!
		Me.MinorGroupHeader.Name = "MinorGroupHeader"
		'
		'txtMinorHeaderLabel
		'
		Me.txtMinorHeaderLabel.Border.BottomColor = System.Drawing.Color.Black
		Me.txtMinorHeaderLabel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtMinorHeaderLabel.Border.LeftColor = System.Drawing.Color.Black
		Me.txtMinorHeaderLabel.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtMinorHeaderLabel.Border.RightColor = System.Drawing.Color.Black
		Me.txtMinorHeaderLabel.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtMinorHeaderLabel.Border.TopColor = System.Drawing.Color.Black
		Me.txtMinorHeaderLabel.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtMinorHeaderLabel.Height = 0.15625!
		Me.txtMinorHeaderLabel.Left = 0!
		Me.txtMinorHeaderLabel.Name = "txtMinorHeaderLabel"
		Me.txtMinorHeaderLabel.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 8pt; "
		Me.txtMinorHeaderLabel.Text = Nothing
		Me.txtMinorHeaderLabel.Top = 0.09375!
		Me.txtMinorHeaderLabel.Width = 4.78125!
		'
		'MinorGroupFooter
		'
		Me.MinorGroupFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtMinorYTDAmount, Me.txtMinorFooterLabel})
		Me.MinorGroupFooter.Height = 0.2076389!
		Me.MinorGroupFooter.Name = "MinorGroupFooter"
		'
		'txtMinorYTDAmount
		'
		Me.txtMinorYTDAmount.Border.BottomColor = System.Drawing.Color.Black
		Me.txtMinorYTDAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtMinorYTDAmount.Border.LeftColor = System.Drawing.Color.Black
		Me.txtMinorYTDAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtMinorYTDAmount.Border.RightColor = System.Drawing.Color.Black
		Me.txtMinorYTDAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtMinorYTDAmount.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.txtMinorYTDAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.txtMinorYTDAmount.Height = 0.15625!
		Me.txtMinorYTDAmount.Left = 6.0625!
		Me.txtMinorYTDAmount.Name = "txtMinorYTDAmount"
		Me.txtMinorYTDAmount.OutputFormat = resources.GetString("txtMinorYTDAmount.OutputFormat")
		Me.txtMinorYTDAmount.Style = "ddo-char-set: 1; text-align: right; font-size: 8pt; "
		Me.txtMinorYTDAmount.Text = Nothing
		Me.txtMinorYTDAmount.Top = 0.03125!
		Me.txtMinorYTDAmount.Width = 1.25!
		'
		'txtMinorFooterLabel
		'
		Me.txtMinorFooterLabel.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
		Me.txtMinorFooterLabel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.txtMinorFooterLabel.Border.LeftColor = System.Drawing.Color.Black
		Me.txtMinorFooterLabel.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtMinorFooterLabel.Border.RightColor = System.Drawing.Color.Black
		Me.txtMinorFooterLabel.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtMinorFooterLabel.Border.TopColor = System.Drawing.Color.Black
		Me.txtMinorFooterLabel.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtMinorFooterLabel.Height = 0.15625!
		Me.txtMinorFooterLabel.Left = 0!
		Me.txtMinorFooterLabel.Name = "txtMinorFooterLabel"
		Me.txtMinorFooterLabel.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 8pt; "
		Me.txtMinorFooterLabel.Text = Nothing
		Me.txtMinorFooterLabel.Top = 0.03125!
		Me.txtMinorFooterLabel.Width = 4.78125!
		'
		'rptGLBalanceSheet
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
		Me.PrintWidth = 7.5625!
		Me.Sections.Add(Me.ReportHeader)
		Me.Sections.Add(Me.PageHeader)
		Me.Sections.Add(Me.MajorGroupHeader)
		Me.Sections.Add(Me.MedianGroupHeader)
		Me.Sections.Add(Me.MinorGroupHeader)
		Me.Sections.Add(Me.Detail)
		Me.Sections.Add(Me.MinorGroupFooter)
		Me.Sections.Add(Me.MedianGroupFooter)
		Me.Sections.Add(Me.MajorGroupFooter)
		Me.Sections.Add(Me.PageFooter)
		Me.Sections.Add(Me.ReportFooter)
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bol" &
            "d; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight:" &
            " bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold" &
            "; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
		CType(Me.txtAccountName, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtPeriodAmount, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblTopLabel, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMajorHeaderLabel, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMajorYTDAmount, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMajorFooterLabel, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMedianHeaderLabel, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMedianYTDAmount, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMedianFooterLabel, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMinorHeaderLabel, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMinorYTDAmount, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtMinorFooterLabel, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

	End Sub

	''' <summary>
	''' Totals are reset here so a rerun of the same instance starts from zero. lCurMedian starts at
	''' 1 so the median footer stays hidden until a detail row sets it.
	''' </summary>
	Private Sub rptGLBalanceSheet_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
		' With DisplayLevel 0 this gives an account name at Left 0.2 and Width 4.8, ending at 5.0.
		lWidth = 5
		dMinorTotal = 0.0
		dMedianTotal = 0.0
		dMajorTotal = 0.0
		lCurMinor = 0
		lCurMedian = 1
		' This runs on every start, so each run of the same instance shows the current
		' datePrinted.
		txtDatePrinted.Text = datePrinted
	End Sub


	''' <summary>
	''' Any MajorGroup other than 1 or 2 leaves the previous group's label in the reused text box.
	''' </summary>
	Private Sub MajorGroupHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles MajorGroupHeader.Format
		' The header formats when MajorGroup changes, so it reads the current field directly,
		' unlike the footers, which use saved codes.
		Select Case Fields("MajorGroup").Value
			Case 1
				txtMajorHeaderLabel.Text = localize("|35911|ASSETS|")
			Case 2
				txtMajorHeaderLabel.Text = localize("|35912|LIABILITIES AND CAPITAL|")
		End Select
	End Sub


	Private Sub MinorGroupHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles MinorGroupHeader.Format
		' The codes 1 to 6 match those in MinorGroupFooter_Format. A code outside that range keeps
		' the label from the previous minor group.
		Select Case Fields("MinorGroup").Value
			Case 1
				txtMinorHeaderLabel.Text = localize("|35913|Current Assets|")
			Case 2
				txtMinorHeaderLabel.Text = localize("|35914|Fixed Assets|")
			Case 3
				txtMinorHeaderLabel.Text = localize("|35915|Other Assets|")
			Case 4
				txtMinorHeaderLabel.Text = localize("|35916|Current Liabilities|")
			Case 5
				txtMinorHeaderLabel.Text = localize("|35917|Long Term Liabilities|")
			Case 6
				txtMinorHeaderLabel.Text = localize("|35918|Capital|")
		End Select
	End Sub


	Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
		' The indent grows 0.2 inch per level, and the width shrinks by the same amount, so the
		' right edge stays at lWidth. For example, level 2 gives Left 0.6 and Width 4.4, ending at
		' 5.0.
		txtAccountName.Left = (Fields("DisplayLevel").Value * 0.2) + 0.2
		' The width stays positive only for DisplayLevel up to 23: level 23 gives 5 − 4.6 − 0.2 =
		' 0.2, and level 24 gives 0.
		txtAccountName.Width = lWidth - (Fields("DisplayLevel").Value * 0.2) - 0.2

		' These values are saved on every row so the group footers, which format after the group's
		' last detail, label and total the group that is closing.
		lCurMinor = Fields("MinorGroup").Value
		' All three codes are stored on every row, rollup or not, so the footers see the last row
		' of the closing group.
		lCurMedian = Fields("MedianGroup").Value
		lCurMajor = Fields("MajorGroup").Value

		' Rollup rows print as bold headings with no amount and are kept out of all three totals.
		If (Fields("Rollup").Value = 1) And Not HideSubaccounts Then
			' The text box is reused for every row, so the style is set explicitly on both
			' branches. Otherwise bold would carry over to the next row.
			txtAccountName.Font = New System.Drawing.Font(txtAccountName.Font, System.Drawing.FontStyle.Bold)
			txtPeriodAmount.Visible = False
		Else
			txtAccountName.Font = New System.Drawing.Font(txtAccountName.Font, System.Drawing.FontStyle.Regular)
			txtPeriodAmount.Visible = True
			' Each running total is cleared only by its own footer after printing, so one amount
			' counts once at each level.
			dMinorTotal += Fields("Amount").Value
			dMedianTotal += Fields("Amount").Value
			dMajorTotal += Fields("Amount").Value
		End If
	End Sub


	Private Sub MinorGroupFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles MinorGroupFooter.Format
		' This uses the group saved from the last detail row, not the current field.
		Select Case lCurMinor
			Case 1
				txtMinorFooterLabel.Text = localize("|35919|Total Current Assets|")
			Case 2
				txtMinorFooterLabel.Text = localize("|35920|Total Fixed Assets|")
			Case 3
				txtMinorFooterLabel.Text = localize("|35921|Total Other Assets|")
			Case 4
				txtMinorFooterLabel.Text = localize("|35922|Total Current Liabilities|")
			Case 5
				txtMinorFooterLabel.Text = localize("|35923|Total Long Term Liabilities|")
			Case 6
				txtMinorFooterLabel.Text = localize("|35924|Total Capital|")
		End Select
		' The total is shown, then cleared, so the next minor group starts from zero.
		txtMinorYTDAmount.Value = dMinorTotal
		dMinorTotal = 0.0
	End Sub

	Private Sub MedianGroupFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles MedianGroupFooter.Format
		' Only median group 0 shows a footer, labelled Total Liabilities. For any other value the
		' footer is hidden, but its total is still cleared below.
		If lCurMedian = 0 Then
			' Both branches set Visible because one section object serves every median group, so a
			' value left by one group would carry into the next.
			MedianGroupFooter.Visible = True
			txtMedianFooterLabel.Text = localize("|35925|Total Liabilities|")
		Else
			MedianGroupFooter.Visible = False
		End If
		' The total is assigned and cleared even when the footer is hidden, so a hidden group's
		' amounts never reach the next median group.
		txtMedianYTDAmount.Value = dMedianTotal
		dMedianTotal = 0.0
	End Sub

	Private Sub MajorGroupFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles MajorGroupFooter.Format
		' Every MajorGroup other than 1 is labelled as liabilities and capital.
		If lCurMajor = 1 Then
			txtMajorFooterLabel.Text = localize("|35926|Total Assets|")
		Else
			txtMajorFooterLabel.Text = localize("|35927|Total Liabilities and Capital|")
		End If
		' Minor groups break inside major groups, so this total equals the sum of its minor
		' footers. For example, current 1000, fixed 4000 and other 500 give a Total Assets of
		' 5500.
		txtMajorYTDAmount.Value = dMajorTotal
		' Clearing here lets the second major group start from zero rather than adding onto the
		' first group's total.
		dMajorTotal = 0.0
	End Sub
End Class
End Namespace
