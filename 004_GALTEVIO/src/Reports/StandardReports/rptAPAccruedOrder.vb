' Builds a grouped accrued-order report in which each detail row is bound to order, invoice,
' estimate and three amount fields (NetAmount, NetAmountInvoiced, AccruedBalance). Three nested
' group levels and the report footer sum those three amounts. The constructor creates the sections
' and controls and then loads per-control language texts. At ReportStart the report applies
' setLayout, lines up the columns in AlignColumns, and then shows or hides columns, subtotal boxes
' and whole group levels according to bHideDetails and lHighestGrouping, so both must be set
' before the run. While rendering, each group footer's Format handler names its subtotal row from
' the value of the matching header box.
Namespace Reports.StandardReports
''' <summary>
''' Accrued-order report with three group levels; each level has a header and footer subtotal for
''' accrued, unaccrued and balance amounts, plus grand totals in the report footer.
''' </summary>
Public Class rptAPAccruedOrder
	Inherits GALTEVIO.Reports.Framework.ActiveReportBase

	''' <summary>
	''' InitializeComponent adds these sections in declaration order: the headers from outer to
	''' inner, then Detail, then the footers from inner to outer. That order nests level 3 inside
	''' level 2 inside level 1, and each footer closes the header at its own level.
	''' </summary>
	Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
	Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
	Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
	''' <summary>
	''' In summary mode, ReportStart reads whether GroupHeader2 and GroupHeader3 are visible to
	''' decide whether to hide the header subtotals one level up.
	''' </summary>
	Public WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
	Public WithEvents GroupHeader3 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
	Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
	Public WithEvents GroupFooter3 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
	Public WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
	''' <summary>
	''' Every subtotal box in a footer names its own level's header as SummaryGroup, so its sums
	''' restart each time that header's group changes.
	''' </summary>
	Public WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
	Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
	Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter

	Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource
	Private lblNetAmountInvoiced As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private lblOrderDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private lblInvoiceDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private lblOrderNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private lblInvoiceNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private lblLineNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private lblVendorID As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private lblNetAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private lblAccruedBalance As GrapeCity.ActiveReports.SectionReportModel.TextBox
	''' <summary>
	''' The designer sets no DataField on this box. GroupFooter1_Format reads its Value to caption
	''' the level 1 subtotal, and in summary mode with lHighestGrouping = 1 the box is moved into
	''' Detail.
	''' </summary>
	Public txtHeader1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtGH1NetAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtGH1NetAmountInvoiced As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtGH1AccruedBalance As GrapeCity.ActiveReports.SectionReportModel.TextBox
	''' <summary>
	''' Like txtHeader1, this box has no designer DataField. GroupFooter3_Format reads it, and it is
	''' moved into Detail when lHighestGrouping = 3.
	''' </summary>
	Public txtHeader3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtGH3NetAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtGH3NetAmountInvoiced As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtGH3AccruedBalance As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtVendorID As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtOrderDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtOrderNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtInvoiceNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtLineNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtInvoiceDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtShortDescription As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtNetAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtNetAmountInvoiced As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtAccruedBalance As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Line1 As GrapeCity.ActiveReports.SectionReportModel.Line
	''' <summary>
	''' The designer leaves Text empty; GroupFooter3_Format fills it in each time the footer is
	''' formatted.
	''' </summary>
	Public txtFooter3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtGF3NetAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtGF3NetAmountInvoiced As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtGF3AccruedBalance As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Public txtFooter2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtGF2NetAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtGF2NetAmountInvoiced As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtGF2AccruedBalance As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Public txtFooter1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtGF1NetAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtGF1NetAmountInvoiced As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtGF1AccruedBalance As GrapeCity.ActiveReports.SectionReportModel.TextBox
	''' <summary>
	''' The three GT boxes use SummaryType GrandTotal with no SummaryGroup, so each one sums its
	''' field across every detail row in the report.
	''' </summary>
	Private txtGTNetAmountInvoiced As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Field55 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtGTNetAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
	''' <summary>
	''' This is the only header box with a DataField (Project), so it shows that field for the
	''' current group and, once moved into Detail, on every row.
	''' </summary>
	Public WithEvents txtHeader2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtGH2NetAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtGH2NetAmountInvoiced As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtGH2AccruedBalance As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtEstimate As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents lblEstimate As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtGTAccruedBalance As GrapeCity.ActiveReports.SectionReportModel.TextBox
	''' <summary>
	''' Must be set before the report runs: both ReportStart and AlignColumns read it when the
	''' report starts.
	''' </summary>
	Public bHideDetails As Boolean
	''' <summary>
	''' Only 1, 2 or 3 has an effect in summary mode; any other value leaves every group header and
	''' footer in place.
	''' </summary>
	Public lHighestGrouping As Byte

	''' <summary>
	''' Passed straight to setLayout; stays empty unless the caller sets it.
	''' </summary>
	Public msGLCompanyLogo As String = ""

	''' <summary>
	''' The controls named as keys in the language string are created by InitializeComponent, which
	''' runs before loadLanguage.
	''' </summary>
	Public Sub New()
		MyBase.New()
		InitializeComponent()
		' The keys match control names, so renaming a control in the designer also means renaming
		' its key here.
		loadLanguage("{'lblVendorID':{'FR':'ID du fournisseur','stringKey':33620,'text':'Vendor ID','ES':'ID de proveedor','DE':'Kreditoren-ID'},'txtOrderDate':{},'txtGF3AccruedBalance':{},'txtHeader3':{},'txtEstimate':{},'txtGH1AccruedBalance':{},'txtFooter2':{'FR':'Sous-sols pour ','stringKey':33621,'text':'Subtotals for ','ES':'Subtotales para ','DE':'Zwischensummen für '},'txtGH3NetAmount':{},'txtFooter3':{'stringKey':33621,'text':'Subtotals for '},'txtNetAmount':{},'txtGF2AccruedBalance':{},'lblNetAmountInvoiced':{'FR':'Amt Unaccrued','stringKey':33622,'text':'Amt Unaccrued','ES':'Amt Unaccrued','DE':'Amt Unersammeltes'},'txtGH2NetAmountInvoiced':{},'txtLineNumber':{},'txtGF3NetAmount':{},'txtNetAmountInvoiced':{},'lblEstimate':{'FR':'Estimation','stringKey':33623,'text':'Estimate','ES':'Estimación','DE':'Schätzung'},'lblOrderNumber':{'FR':'Numéro de commande','stringKey':33625,'text':'Order Number','ES':'Número de pedido','DE':'Bestellnummer'},'txtGH2NetAmount':{},'txtGF1NetAmountInvoiced':{},'txtInvoiceDate':{},'txtGF1AccruedBalance':{},'txtGTNetAmountInvoiced':{},'S_35802':{'text':'Accrued Order Detail','DE':'Aufgelaufene Bestelldetails','stringKey':35802,'ES':'Detalle del pedido acumulado','FR':'Détail de la commande accumulée'},'txtGF3NetAmountInvoiced':{},'txtGH2AccruedBalance':{},'txtGH1NetAmount':{},'txtAccruedBalance':{},'lblInvoiceNumber':{'FR':'Numéro de facture','stringKey':33626,'text':'Invoice Number','ES':'Número de factura','DE':'Rechnungsnummer'},'txtInvoiceNumber':{},'txtGH3AccruedBalance':{},'txtHeader1':{},'txtGTAccruedBalance':{},'lblLineNumber':{'FR':'Ligne','stringKey':33627,'text':'Line','ES':'Línea','DE':'Linie'},'txtGF2NetAmountInvoiced':{},'txtOrderNumber':{},'S_35803':{'text':'Subtotals','DE':'Teilergebnisse','stringKey':35803,'ES':'Subtotales','FR':'Sous-totaux'},'txtGTNetAmount':{},'txtVendorID':{},'lblAccruedBalance':{'FR':'Ballance','stringKey':33628,'text':'Balance','ES':'equilibrar','DE':'Gleichgewicht'},'txtFooter1':{'stringKey':33621,'text':'Subtotals for '},'txtGH1NetAmountInvoiced':{},'txtHeader2':{},'lblNetAmount':{'FR':'Amt Accrued','stringKey':33624,'text':'Amt Accrued','ES':'Amt Acumulado','DE':'Amt aufgelaufen'},'txtGF2NetAmount':{},'lblInvoiceDate':{'FR':'Date de la facture','stringKey':33629,'text':'Invoice Date','ES':'Fecha de la factura','DE':'Rechnungsdatum'},'Field55':{'FR':'Grands Totaux','stringKey':33630,'text':'Grand Totals','ES':'Grand Totals','DE':'Grand Totals'},'lblOrderDate':{'FR':'Date de commande','stringKey':33631,'text':'Order Date','ES':'Fecha de pedido','DE':'Bestelldatum'},'txtGF1NetAmount':{},'S_33621':{'stringKey':33621,'text':'Subtotals for '},'txtGH3NetAmountInvoiced':{},'txtShortDescription':{}}")
	End Sub

	'NOTE: The following procedure is required by the ActiveReports Designer
	'It can be modified using the ActiveReports Designer.
	'Do not modify it using the code editor.
	Private Sub InitializeComponent()
		Dim reportDataSource As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptAPAccruedOrder))
		Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
		Me.txtVendorID = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtOrderDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtOrderNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtInvoiceNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtLineNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtInvoiceDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtShortDescription = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtNetAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtNetAmountInvoiced = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtAccruedBalance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
		Me.txtEstimate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
		Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
		Me.txtGTNetAmountInvoiced = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Field55 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtGTNetAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtGTAccruedBalance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
		Me.lblNetAmountInvoiced = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.lblOrderDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.lblInvoiceDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.lblOrderNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.lblInvoiceNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.lblLineNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.lblVendorID = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.lblNetAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.lblAccruedBalance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.lblEstimate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
		Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
		Me.txtHeader1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtGH1NetAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtGH1NetAmountInvoiced = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtGH1AccruedBalance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
		Me.txtFooter1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtGF1NetAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtGF1NetAmountInvoiced = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtGF1AccruedBalance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
		Me.txtHeader2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtGH2NetAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtGH2NetAmountInvoiced = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtGH2AccruedBalance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
		Me.txtFooter2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtGF2NetAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtGF2NetAmountInvoiced = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtGF2AccruedBalance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.GroupHeader3 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
		Me.txtHeader3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtGH3NetAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtGH3NetAmountInvoiced = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtGH3AccruedBalance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.GroupFooter3 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
		Me.txtFooter3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtGF3NetAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtGF3NetAmountInvoiced = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtGF3AccruedBalance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		CType(Me.txtVendorID, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtOrderDate, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtOrderNumber, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtInvoiceNumber, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtLineNumber, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtInvoiceDate, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtShortDescription, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtNetAmount, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtNetAmountInvoiced, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtAccruedBalance, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtEstimate, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtGTNetAmountInvoiced, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field55, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtGTNetAmount, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtGTAccruedBalance, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblNetAmountInvoiced, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblOrderDate, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblInvoiceDate, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblOrderNumber, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblInvoiceNumber, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblLineNumber, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblVendorID, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblNetAmount, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblAccruedBalance, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblEstimate, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtGH1NetAmount, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtGH1NetAmountInvoiced, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtGH1AccruedBalance, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtFooter1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtGF1NetAmount, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtGF1NetAmountInvoiced, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtGF1AccruedBalance, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtGH2NetAmount, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtGH2NetAmountInvoiced, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtGH2AccruedBalance, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtFooter2, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtGF2NetAmount, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtGF2NetAmountInvoiced, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtGF2AccruedBalance, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtHeader3, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtGH3NetAmount, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtGH3NetAmountInvoiced, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtGH3AccruedBalance, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtFooter3, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtGF3NetAmount, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtGF3NetAmountInvoiced, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtGF3AccruedBalance, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
		'
		'Detail
		'
		Me.Detail.CanShrink = True
		Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtVendorID, Me.txtOrderDate, Me.txtOrderNumber, Me.txtInvoiceNumber, Me.txtLineNumber, Me.txtInvoiceDate, Me.txtShortDescription, Me.txtNetAmount, Me.txtNetAmountInvoiced, Me.txtAccruedBalance, Me.Line1, Me.txtEstimate})
		Me.Detail.Height = 0.4!
		Me.Detail.Name = "Detail"
		'
		'txtVendorID
		'
		Me.txtVendorID.DataField = "VendorID"
		Me.txtVendorID.Height = 0.1875!
		Me.txtVendorID.Left = 0!
		Me.txtVendorID.Name = "txtVendorID"
		Me.txtVendorID.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
		Me.txtVendorID.Tag = "detail"
		Me.txtVendorID.Text = Nothing
		Me.txtVendorID.Top = 0!
		Me.txtVendorID.Width = 1.1875!
		'
		'txtOrderDate
		'
		Me.txtOrderDate.DataField = "DetailOrderDate"
		Me.txtOrderDate.Height = 0.1875!
		Me.txtOrderDate.Left = 1.1875!
		Me.txtOrderDate.Name = "txtOrderDate"
		Me.txtOrderDate.OutputFormat = resources.GetString("txtOrderDate.OutputFormat")
		Me.txtOrderDate.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
		Me.txtOrderDate.Tag = "detail"
		Me.txtOrderDate.Text = Nothing
		Me.txtOrderDate.Top = 0!
		Me.txtOrderDate.Width = 0.75!
		'
		'txtOrderNumber
		'
		Me.txtOrderNumber.DataField = "PurchaseOrderNumber"
		Me.txtOrderNumber.Height = 0.1875!
		Me.txtOrderNumber.Left = 1.9375!
		Me.txtOrderNumber.Name = "txtOrderNumber"
		Me.txtOrderNumber.OutputFormat = resources.GetString("txtOrderNumber.OutputFormat")
		Me.txtOrderNumber.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
		Me.txtOrderNumber.Tag = "detail"
		Me.txtOrderNumber.Text = Nothing
		Me.txtOrderNumber.Top = 0!
		Me.txtOrderNumber.Width = 0.8125!
		'
		'txtInvoiceNumber
		'
		Me.txtInvoiceNumber.DataField = "InvoiceNumber"
		Me.txtInvoiceNumber.Height = 0.1875!
		Me.txtInvoiceNumber.Left = 2.75!
		Me.txtInvoiceNumber.Name = "txtInvoiceNumber"
		Me.txtInvoiceNumber.OutputFormat = resources.GetString("txtInvoiceNumber.OutputFormat")
		Me.txtInvoiceNumber.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
		Me.txtInvoiceNumber.Tag = "detail"
		Me.txtInvoiceNumber.Text = Nothing
		Me.txtInvoiceNumber.Top = 0!
		Me.txtInvoiceNumber.Width = 0.8125!
		'
		'txtLineNumber
		'
		Me.txtLineNumber.DataField = "LineNumber"
		Me.txtLineNumber.Height = 0.1875!
		Me.txtLineNumber.Left = 4.3125!
		Me.txtLineNumber.Name = "txtLineNumber"
		Me.txtLineNumber.OutputFormat = resources.GetString("txtLineNumber.OutputFormat")
		Me.txtLineNumber.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
		Me.txtLineNumber.Tag = "detail"
		Me.txtLineNumber.Text = Nothing
		Me.txtLineNumber.Top = 0!
		Me.txtLineNumber.Width = 0.375!
		'
		'txtInvoiceDate
		'
		Me.txtInvoiceDate.DataField = "InvoiceDate"
		Me.txtInvoiceDate.Height = 0.1875!
		Me.txtInvoiceDate.Left = 3.5625!
		Me.txtInvoiceDate.Name = "txtInvoiceDate"
		Me.txtInvoiceDate.OutputFormat = resources.GetString("txtInvoiceDate.OutputFormat")
		Me.txtInvoiceDate.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
		Me.txtInvoiceDate.Tag = "detail"
		Me.txtInvoiceDate.Text = Nothing
		Me.txtInvoiceDate.Top = 0!
		Me.txtInvoiceDate.Width = 0.75!
		'
		'txtShortDescription
		'
		Me.txtShortDescription.CanShrink = True
		Me.txtShortDescription.DataField = "ShortDescription"
		Me.txtShortDescription.Height = 0.1875!
		Me.txtShortDescription.Left = 0.0625!
		Me.txtShortDescription.Name = "txtShortDescription"
		Me.txtShortDescription.OutputFormat = resources.GetString("txtShortDescription.OutputFormat")
		Me.txtShortDescription.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
		Me.txtShortDescription.Tag = "detail"
		Me.txtShortDescription.Text = Nothing
		Me.txtShortDescription.Top = 0.1875!
		Me.txtShortDescription.Width = 7.4375!
		'
		'txtNetAmount
		'
		Me.txtNetAmount.DataField = "NetAmount"
		Me.txtNetAmount.Height = 0.1875!
		Me.txtNetAmount.Left = 6.148!
		Me.txtNetAmount.Name = "txtNetAmount"
		Me.txtNetAmount.OutputFormat = resources.GetString("txtNetAmount.OutputFormat")
		Me.txtNetAmount.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
		Me.txtNetAmount.Tag = "detail"
		Me.txtNetAmount.Text = Nothing
		Me.txtNetAmount.Top = 0!
		Me.txtNetAmount.Width = 0.875!
		'
		'txtNetAmountInvoiced
		'
		Me.txtNetAmountInvoiced.DataField = "NetAmountInvoiced"
		Me.txtNetAmountInvoiced.Height = 0.1875!
		Me.txtNetAmountInvoiced.Left = 7.023!
		Me.txtNetAmountInvoiced.Name = "txtNetAmountInvoiced"
		Me.txtNetAmountInvoiced.OutputFormat = resources.GetString("txtNetAmountInvoiced.OutputFormat")
		Me.txtNetAmountInvoiced.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
		Me.txtNetAmountInvoiced.Tag = "detail"
		Me.txtNetAmountInvoiced.Text = Nothing
		Me.txtNetAmountInvoiced.Top = 0!
		Me.txtNetAmountInvoiced.Width = 1.0!
		'
		'txtAccruedBalance
		'
		Me.txtAccruedBalance.DataField = "AccruedBalance"
		Me.txtAccruedBalance.Height = 0.1875!
		Me.txtAccruedBalance.Left = 8.023001!
		Me.txtAccruedBalance.Name = "txtAccruedBalance"
		Me.txtAccruedBalance.OutputFormat = resources.GetString("txtAccruedBalance.OutputFormat")
		Me.txtAccruedBalance.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
		Me.txtAccruedBalance.Tag = "detail"
		Me.txtAccruedBalance.Text = Nothing
		Me.txtAccruedBalance.Top = 0!
		Me.txtAccruedBalance.Width = 0.9375!
		'
		'Line1
		'
		Me.Line1.Height = 0!
		Me.Line1.Left = 0.0625!
		Me.Line1.LineColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(211, Byte), Integer), CType(CType(211, Byte), Integer))
		Me.Line1.LineWeight = 1.0!
		Me.Line1.Name = "Line1"
		Me.Line1.Top = 0.375!
		Me.Line1.Width = 7.375!
		Me.Line1.X1 = 0.0625!
		Me.Line1.X2 = 7.4375!
		Me.Line1.Y1 = 0.375!
		Me.Line1.Y2 = 0.375!
		'
		'txtEstimate
		'
		Me.txtEstimate.DataField = "EstimateName"
		Me.txtEstimate.Height = 0.1875!
		Me.txtEstimate.Left = 4.687!
		Me.txtEstimate.Name = "txtEstimate"
		Me.txtEstimate.OutputFormat = resources.GetString("txtEstimate.OutputFormat")
		Me.txtEstimate.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
		Me.txtEstimate.Tag = "detail"
		Me.txtEstimate.Text = Nothing
		Me.txtEstimate.Top = 0!
		Me.txtEstimate.Width = 1.461!
		'
		'ReportHeader
		'
		Me.ReportHeader.Height = 0!
		Me.ReportHeader.Name = "ReportHeader"
		'
		'ReportFooter
		'
		Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGTNetAmountInvoiced, Me.Field55, Me.txtGTNetAmount, Me.txtGTAccruedBalance})
		Me.ReportFooter.Height = 0.2!
		Me.ReportFooter.Name = "ReportFooter"
		'
		'txtGTNetAmountInvoiced
		'
		Me.txtGTNetAmountInvoiced.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
		Me.txtGTNetAmountInvoiced.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.txtGTNetAmountInvoiced.DataField = "NetAmountInvoiced"
		Me.txtGTNetAmountInvoiced.Height = 0.1875!
		Me.txtGTNetAmountInvoiced.Left = 7.033!
		Me.txtGTNetAmountInvoiced.Name = "txtGTNetAmountInvoiced"
		Me.txtGTNetAmountInvoiced.OutputFormat = resources.GetString("txtGTNetAmountInvoiced.OutputFormat")
		Me.txtGTNetAmountInvoiced.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
		Me.txtGTNetAmountInvoiced.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
		Me.txtGTNetAmountInvoiced.Text = Nothing
		Me.txtGTNetAmountInvoiced.Top = 0!
		Me.txtGTNetAmountInvoiced.Width = 1.0!
		'
		'Field55
		'
		Me.Field55.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
		Me.Field55.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field55.Height = 0.1875!
		Me.Field55.Left = 0.0625!
		Me.Field55.Name = "Field55"
		Me.Field55.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
		Me.Field55.Text = "Grand Totals"
		Me.Field55.Top = 0!
		Me.Field55.Width = 5.9685!
		'
		'txtGTNetAmount
		'
		Me.txtGTNetAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
		Me.txtGTNetAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.txtGTNetAmount.DataField = "NetAmount"
		Me.txtGTNetAmount.Height = 0.1875!
		Me.txtGTNetAmount.Left = 6.158!
		Me.txtGTNetAmount.Name = "txtGTNetAmount"
		Me.txtGTNetAmount.OutputFormat = resources.GetString("txtGTNetAmount.OutputFormat")
		Me.txtGTNetAmount.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
		Me.txtGTNetAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
		Me.txtGTNetAmount.Text = Nothing
		Me.txtGTNetAmount.Top = 0!
		Me.txtGTNetAmount.Width = 0.875!
		'
		'txtGTAccruedBalance
		'
		Me.txtGTAccruedBalance.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
		Me.txtGTAccruedBalance.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.txtGTAccruedBalance.DataField = "AccruedBalance"
		Me.txtGTAccruedBalance.Height = 0.1875!
		Me.txtGTAccruedBalance.Left = 8.0205!
		Me.txtGTAccruedBalance.Name = "txtGTAccruedBalance"
		Me.txtGTAccruedBalance.OutputFormat = resources.GetString("txtGTAccruedBalance.OutputFormat")
		Me.txtGTAccruedBalance.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
		Me.txtGTAccruedBalance.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
		Me.txtGTAccruedBalance.Text = Nothing
		Me.txtGTAccruedBalance.Top = 0!
		Me.txtGTAccruedBalance.Width = 0.9375!
		'
		'PageHeader
		'
		Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblNetAmountInvoiced, Me.lblOrderDate, Me.lblInvoiceDate, Me.lblOrderNumber, Me.lblInvoiceNumber, Me.lblLineNumber, Me.lblVendorID, Me.lblNetAmount, Me.lblAccruedBalance, Me.lblEstimate})
		Me.PageHeader.Name = "PageHeader"
		'
		'lblNetAmountInvoiced
		'
		Me.lblNetAmountInvoiced.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblNetAmountInvoiced.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblNetAmountInvoiced.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblNetAmountInvoiced.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblNetAmountInvoiced.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblNetAmountInvoiced.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblNetAmountInvoiced.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblNetAmountInvoiced.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblNetAmountInvoiced.Height = 0.1875!
		Me.lblNetAmountInvoiced.Left = 7.023!
		Me.lblNetAmountInvoiced.Name = "lblNetAmountInvoiced"
		Me.lblNetAmountInvoiced.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
		"gn: middle; ddo-char-set: 1"
		Me.lblNetAmountInvoiced.Tag = "heading"
		Me.lblNetAmountInvoiced.Text = "Amt Unaccrued"
		Me.lblNetAmountInvoiced.Top = 0.062!
		Me.lblNetAmountInvoiced.Width = 1.0!
		'
		'lblOrderDate
		'
		Me.lblOrderDate.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblOrderDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblOrderDate.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblOrderDate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblOrderDate.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblOrderDate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblOrderDate.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblOrderDate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblOrderDate.Height = 0.1875!
		Me.lblOrderDate.Left = 1.1875!
		Me.lblOrderDate.Name = "lblOrderDate"
		Me.lblOrderDate.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
		"gn: middle; ddo-char-set: 1"
		Me.lblOrderDate.Tag = "heading"
		Me.lblOrderDate.Text = "Order Date"
		Me.lblOrderDate.Top = 0.0625!
		Me.lblOrderDate.Width = 0.75!
		'
		'lblInvoiceDate
		'
		Me.lblInvoiceDate.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblInvoiceDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblInvoiceDate.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblInvoiceDate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblInvoiceDate.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblInvoiceDate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblInvoiceDate.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblInvoiceDate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblInvoiceDate.Height = 0.1875!
		Me.lblInvoiceDate.Left = 3.5625!
		Me.lblInvoiceDate.Name = "lblInvoiceDate"
		Me.lblInvoiceDate.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
		"gn: middle; ddo-char-set: 1"
		Me.lblInvoiceDate.Tag = "heading"
		Me.lblInvoiceDate.Text = "Invoice Date"
		Me.lblInvoiceDate.Top = 0.0625!
		Me.lblInvoiceDate.Width = 0.75!
		'
		'lblOrderNumber
		'
		Me.lblOrderNumber.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblOrderNumber.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblOrderNumber.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblOrderNumber.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblOrderNumber.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblOrderNumber.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblOrderNumber.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblOrderNumber.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblOrderNumber.Height = 0.1875!
		Me.lblOrderNumber.Left = 1.9375!
		Me.lblOrderNumber.Name = "lblOrderNumber"
		Me.lblOrderNumber.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
		"gn: middle; ddo-char-set: 1"
		Me.lblOrderNumber.Tag = "heading"
		Me.lblOrderNumber.Text = "Order Number"
		Me.lblOrderNumber.Top = 0.0625!
		Me.lblOrderNumber.Width = 0.8125!
		'
		'lblInvoiceNumber
		'
		Me.lblInvoiceNumber.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblInvoiceNumber.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblInvoiceNumber.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblInvoiceNumber.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblInvoiceNumber.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblInvoiceNumber.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblInvoiceNumber.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblInvoiceNumber.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblInvoiceNumber.Height = 0.1875!
		Me.lblInvoiceNumber.Left = 2.75!
		Me.lblInvoiceNumber.Name = "lblInvoiceNumber"
		Me.lblInvoiceNumber.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
		"gn: middle; ddo-char-set: 1"
		Me.lblInvoiceNumber.Tag = "heading"
		Me.lblInvoiceNumber.Text = "Invoice Number"
		Me.lblInvoiceNumber.Top = 0.0625!
		Me.lblInvoiceNumber.Width = 0.8125!
		'
		'lblLineNumber
		'
		Me.lblLineNumber.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblLineNumber.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblLineNumber.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblLineNumber.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblLineNumber.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblLineNumber.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblLineNumber.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblLineNumber.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblLineNumber.Height = 0.1875!
		Me.lblLineNumber.Left = 4.3125!
		Me.lblLineNumber.Name = "lblLineNumber"
		Me.lblLineNumber.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
		"gn: middle; ddo-char-set: 1"
		Me.lblLineNumber.Tag = "heading"
		Me.lblLineNumber.Text = "Line"
		Me.lblLineNumber.Top = 0.0625!
		Me.lblLineNumber.Width = 0.375!
		'
		'lblVendorID
		'
		Me.lblVendorID.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblVendorID.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblVendorID.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblVendorID.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblVendorID.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblVendorID.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblVendorID.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblVendorID.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblVendorID.Height = 0.1875!
		Me.lblVendorID.Left = 0!
		Me.lblVendorID.Name = "lblVendorID"
		Me.lblVendorID.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
		"gn: middle; ddo-char-set: 1"
		Me.lblVendorID.Tag = "heading"
		Me.lblVendorID.Text = "Vendor ID"
		Me.lblVendorID.Top = 0.0625!
		Me.lblVendorID.Width = 1.1875!
		'
		'lblNetAmount
		'
		Me.lblNetAmount.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblNetAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblNetAmount.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblNetAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblNetAmount.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblNetAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblNetAmount.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblNetAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblNetAmount.Height = 0.1875!
		Me.lblNetAmount.Left = 6.148!
		Me.lblNetAmount.Name = "lblNetAmount"
		Me.lblNetAmount.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
		"gn: middle; ddo-char-set: 1"
		Me.lblNetAmount.Tag = "heading"
		Me.lblNetAmount.Text = "Amt Accrued"
		Me.lblNetAmount.Top = 0.062!
		Me.lblNetAmount.Width = 0.875!
		'
		'lblAccruedBalance
		'
		Me.lblAccruedBalance.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblAccruedBalance.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblAccruedBalance.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblAccruedBalance.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblAccruedBalance.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblAccruedBalance.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblAccruedBalance.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblAccruedBalance.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblAccruedBalance.Height = 0.1875!
		Me.lblAccruedBalance.Left = 8.023001!
		Me.lblAccruedBalance.Name = "lblAccruedBalance"
		Me.lblAccruedBalance.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
		"gn: middle; ddo-char-set: 1"
		Me.lblAccruedBalance.Tag = "heading"
		Me.lblAccruedBalance.Text = "Balance"
		Me.lblAccruedBalance.Top = 0.062!
		Me.lblAccruedBalance.Width = 0.9375!
		'
		'lblEstimate
		'
		Me.lblEstimate.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblEstimate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblEstimate.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblEstimate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblEstimate.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblEstimate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblEstimate.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblEstimate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblEstimate.Height = 0.1875!
		Me.lblEstimate.Left = 4.687!
		Me.lblEstimate.Name = "lblEstimate"
		Me.lblEstimate.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
		"gn: middle; ddo-char-set: 1"
		Me.lblEstimate.Tag = "heading"
		Me.lblEstimate.Text = "Estimate"
		Me.lblEstimate.Top = 0.062!
		Me.lblEstimate.Width = 1.461!
		'
		'PageFooter
		'
		Me.PageFooter.Height = 0.01041667!
		Me.PageFooter.Name = "PageFooter"
		'
		'GroupHeader1
		'
		Me.GroupHeader1.CanShrink = True
		Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader1, Me.txtGH1NetAmount, Me.txtGH1NetAmountInvoiced, Me.txtGH1AccruedBalance})
		Me.GroupHeader1.DataField = ""
		Me.GroupHeader1.Height = 0.2!
		Me.GroupHeader1.Name = "GroupHeader1"
		Me.GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.All
		'
		'txtHeader1
		'
		Me.txtHeader1.Height = 0.1875!
		Me.txtHeader1.Left = 0!
		Me.txtHeader1.Name = "txtHeader1"
		Me.txtHeader1.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-" &
		"char-set: 1"
		Me.txtHeader1.Text = Nothing
		Me.txtHeader1.Top = 0!
		Me.txtHeader1.Width = 4.6875!
		'
		'txtGH1NetAmount
		'
		Me.txtGH1NetAmount.DataField = "NetAmount"
		Me.txtGH1NetAmount.Height = 0.1875!
		Me.txtGH1NetAmount.Left = 6.158!
		Me.txtGH1NetAmount.Name = "txtGH1NetAmount"
		Me.txtGH1NetAmount.OutputFormat = resources.GetString("txtGH1NetAmount.OutputFormat")
		Me.txtGH1NetAmount.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
		Me.txtGH1NetAmount.SummaryGroup = "GroupHeader1"
		Me.txtGH1NetAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtGH1NetAmount.Text = Nothing
		Me.txtGH1NetAmount.Top = 0!
		Me.txtGH1NetAmount.Width = 0.875!
		'
		'txtGH1NetAmountInvoiced
		'
		Me.txtGH1NetAmountInvoiced.DataField = "NetAmountInvoiced"
		Me.txtGH1NetAmountInvoiced.Height = 0.1875!
		Me.txtGH1NetAmountInvoiced.Left = 7.033!
		Me.txtGH1NetAmountInvoiced.Name = "txtGH1NetAmountInvoiced"
		Me.txtGH1NetAmountInvoiced.OutputFormat = resources.GetString("txtGH1NetAmountInvoiced.OutputFormat")
		Me.txtGH1NetAmountInvoiced.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
		Me.txtGH1NetAmountInvoiced.SummaryGroup = "GroupHeader1"
		Me.txtGH1NetAmountInvoiced.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtGH1NetAmountInvoiced.Text = Nothing
		Me.txtGH1NetAmountInvoiced.Top = 0!
		Me.txtGH1NetAmountInvoiced.Width = 1.0!
		'
		'txtGH1AccruedBalance
		'
		Me.txtGH1AccruedBalance.DataField = "AccruedBalance"
		Me.txtGH1AccruedBalance.Height = 0.1875!
		Me.txtGH1AccruedBalance.Left = 8.033001!
		Me.txtGH1AccruedBalance.Name = "txtGH1AccruedBalance"
		Me.txtGH1AccruedBalance.OutputFormat = resources.GetString("txtGH1AccruedBalance.OutputFormat")
		Me.txtGH1AccruedBalance.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
		Me.txtGH1AccruedBalance.SummaryGroup = "GroupHeader1"
		Me.txtGH1AccruedBalance.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtGH1AccruedBalance.Text = Nothing
		Me.txtGH1AccruedBalance.Top = 0!
		Me.txtGH1AccruedBalance.Width = 0.9375!
		'
		'GroupFooter1
		'
		Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtFooter1, Me.txtGF1NetAmount, Me.txtGF1NetAmountInvoiced, Me.txtGF1AccruedBalance})
		Me.GroupFooter1.Height = 0.2!
		Me.GroupFooter1.Name = "GroupFooter1"
		'
		'txtFooter1
		'
		Me.txtFooter1.Height = 0.1875!
		Me.txtFooter1.Left = 0!
		Me.txtFooter1.Name = "txtFooter1"
		Me.txtFooter1.Style = "font-size: 7pt; font-weight: bold; text-align: right; vertical-align: middle; dd" &
		"o-char-set: 1"
		Me.txtFooter1.Text = Nothing
		Me.txtFooter1.Top = 0!
		Me.txtFooter1.Width = 4.6875!
		'
		'txtGF1NetAmount
		'
		Me.txtGF1NetAmount.DataField = "NetAmount"
		Me.txtGF1NetAmount.Height = 0.1875!
		Me.txtGF1NetAmount.Left = 6.148!
		Me.txtGF1NetAmount.Name = "txtGF1NetAmount"
		Me.txtGF1NetAmount.OutputFormat = resources.GetString("txtGF1NetAmount.OutputFormat")
		Me.txtGF1NetAmount.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
		Me.txtGF1NetAmount.SummaryGroup = "GroupHeader1"
		Me.txtGF1NetAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtGF1NetAmount.Text = Nothing
		Me.txtGF1NetAmount.Top = 0!
		Me.txtGF1NetAmount.Width = 0.875!
		'
		'txtGF1NetAmountInvoiced
		'
		Me.txtGF1NetAmountInvoiced.DataField = "NetAmountInvoiced"
		Me.txtGF1NetAmountInvoiced.Height = 0.1875!
		Me.txtGF1NetAmountInvoiced.Left = 7.023!
		Me.txtGF1NetAmountInvoiced.Name = "txtGF1NetAmountInvoiced"
		Me.txtGF1NetAmountInvoiced.OutputFormat = resources.GetString("txtGF1NetAmountInvoiced.OutputFormat")
		Me.txtGF1NetAmountInvoiced.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
		Me.txtGF1NetAmountInvoiced.SummaryGroup = "GroupHeader1"
		Me.txtGF1NetAmountInvoiced.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtGF1NetAmountInvoiced.Text = Nothing
		Me.txtGF1NetAmountInvoiced.Top = 0!
		Me.txtGF1NetAmountInvoiced.Width = 1.0!
		'
		'txtGF1AccruedBalance
		'
		Me.txtGF1AccruedBalance.DataField = "AccruedBalance"
		Me.txtGF1AccruedBalance.Height = 0.1875!
		Me.txtGF1AccruedBalance.Left = 8.023001!
		Me.txtGF1AccruedBalance.Name = "txtGF1AccruedBalance"
		Me.txtGF1AccruedBalance.OutputFormat = resources.GetString("txtGF1AccruedBalance.OutputFormat")
		Me.txtGF1AccruedBalance.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
		Me.txtGF1AccruedBalance.SummaryGroup = "GroupHeader1"
		Me.txtGF1AccruedBalance.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtGF1AccruedBalance.Text = Nothing
		Me.txtGF1AccruedBalance.Top = 0!
		Me.txtGF1AccruedBalance.Width = 0.9375!
		'
		'GroupHeader2
		'
		Me.GroupHeader2.CanShrink = True
		Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader2, Me.txtGH2NetAmount, Me.txtGH2NetAmountInvoiced, Me.txtGH2AccruedBalance})
		Me.GroupHeader2.Height = 0.2!
		Me.GroupHeader2.Name = "GroupHeader2"
		Me.GroupHeader2.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.All
		'
		'txtHeader2
		'
		Me.txtHeader2.DataField = "Project"
		Me.txtHeader2.Height = 0.1875!
		Me.txtHeader2.Left = 0!
		Me.txtHeader2.Name = "txtHeader2"
		Me.txtHeader2.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-" &
		"char-set: 1"
		Me.txtHeader2.Text = Nothing
		Me.txtHeader2.Top = 0!
		Me.txtHeader2.Width = 4.6875!
		'
		'txtGH2NetAmount
		'
		Me.txtGH2NetAmount.DataField = "NetAmount"
		Me.txtGH2NetAmount.Height = 0.1875!
		Me.txtGH2NetAmount.Left = 6.148!
		Me.txtGH2NetAmount.Name = "txtGH2NetAmount"
		Me.txtGH2NetAmount.OutputFormat = resources.GetString("txtGH2NetAmount.OutputFormat")
		Me.txtGH2NetAmount.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
		Me.txtGH2NetAmount.SummaryGroup = "GroupHeader2"
		Me.txtGH2NetAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtGH2NetAmount.Text = Nothing
		Me.txtGH2NetAmount.Top = 0!
		Me.txtGH2NetAmount.Width = 0.875!
		'
		'txtGH2NetAmountInvoiced
		'
		Me.txtGH2NetAmountInvoiced.DataField = "NetAmountInvoiced"
		Me.txtGH2NetAmountInvoiced.Height = 0.1875!
		Me.txtGH2NetAmountInvoiced.Left = 7.023!
		Me.txtGH2NetAmountInvoiced.Name = "txtGH2NetAmountInvoiced"
		Me.txtGH2NetAmountInvoiced.OutputFormat = resources.GetString("txtGH2NetAmountInvoiced.OutputFormat")
		Me.txtGH2NetAmountInvoiced.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
		Me.txtGH2NetAmountInvoiced.SummaryGroup = "GroupHeader2"
		Me.txtGH2NetAmountInvoiced.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtGH2NetAmountInvoiced.Text = Nothing
		Me.txtGH2NetAmountInvoiced.Top = 0!
		Me.txtGH2NetAmountInvoiced.Width = 1.0!
		'
		'txtGH2AccruedBalance
		'
		Me.txtGH2AccruedBalance.DataField = "AccruedBalance"
		Me.txtGH2AccruedBalance.Height = 0.1875!
		Me.txtGH2AccruedBalance.Left = 8.023001!
		Me.txtGH2AccruedBalance.Name = "txtGH2AccruedBalance"
		Me.txtGH2AccruedBalance.OutputFormat = resources.GetString("txtGH2AccruedBalance.OutputFormat")
		Me.txtGH2AccruedBalance.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
		Me.txtGH2AccruedBalance.SummaryGroup = "GroupHeader2"
		Me.txtGH2AccruedBalance.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtGH2AccruedBalance.Text = Nothing
		Me.txtGH2AccruedBalance.Top = 0!
		Me.txtGH2AccruedBalance.Width = 0.9375!
		'
		'GroupFooter2
		'
		Me.GroupFooter2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtFooter2, Me.txtGF2NetAmount, Me.txtGF2NetAmountInvoiced, Me.txtGF2AccruedBalance})
		Me.GroupFooter2.Height = 0.2!
		Me.GroupFooter2.Name = "GroupFooter2"
		'
		'txtFooter2
		'
		Me.txtFooter2.Height = 0.1875!
		Me.txtFooter2.Left = 0!
		Me.txtFooter2.Name = "txtFooter2"
		Me.txtFooter2.Style = "font-size: 7pt; font-weight: bold; text-align: right; vertical-align: middle; dd" &
		"o-char-set: 1"
		Me.txtFooter2.Text = Nothing
		Me.txtFooter2.Top = 0!
		Me.txtFooter2.Width = 4.6875!
		'
		'txtGF2NetAmount
		'
		Me.txtGF2NetAmount.DataField = "NetAmount"
		Me.txtGF2NetAmount.Height = 0.1875!
		Me.txtGF2NetAmount.Left = 6.148!
		Me.txtGF2NetAmount.Name = "txtGF2NetAmount"
		Me.txtGF2NetAmount.OutputFormat = resources.GetString("txtGF2NetAmount.OutputFormat")
		Me.txtGF2NetAmount.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
		Me.txtGF2NetAmount.SummaryGroup = "GroupHeader2"
		Me.txtGF2NetAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtGF2NetAmount.Text = Nothing
		Me.txtGF2NetAmount.Top = 0!
		Me.txtGF2NetAmount.Width = 0.875!
		'
		'txtGF2NetAmountInvoiced
		'
		Me.txtGF2NetAmountInvoiced.DataField = "NetAmountInvoiced"
		Me.txtGF2NetAmountInvoiced.Height = 0.1875!
		Me.txtGF2NetAmountInvoiced.Left = 7.023!
		Me.txtGF2NetAmountInvoiced.Name = "txtGF2NetAmountInvoiced"
		Me.txtGF2NetAmountInvoiced.OutputFormat = resources.GetString("txtGF2NetAmountInvoiced.OutputFormat")
		Me.txtGF2NetAmountInvoiced.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
		Me.txtGF2NetAmountInvoiced.SummaryGroup = "GroupHeader2"
		Me.txtGF2NetAmountInvoiced.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtGF2NetAmountInvoiced.Text = Nothing
		Me.txtGF2NetAmountInvoiced.Top = 0!
		Me.txtGF2NetAmountInvoiced.Width = 1.0!
		'
		'txtGF2AccruedBalance
		'
		Me.txtGF2AccruedBalance.DataField = "AccruedBalance"
		Me.txtGF2AccruedBalance.Height = 0.1875!
		Me.txtGF2AccruedBalance.Left = 8.023001!
		Me.txtGF2AccruedBalance.Name = "txtGF2AccruedBalance"
		Me.txtGF2AccruedBalance.OutputFormat = resources.GetString("txtGF2AccruedBalance.OutputFormat")
		Me.txtGF2AccruedBalance.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
		Me.txtGF2AccruedBalance.SummaryGroup = "GroupHeader2"
		Me.txtGF2AccruedBalance.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtGF2AccruedBalance.Text = Nothing
		Me.txtGF2AccruedBalance.Top = 0!
		Me.txtGF2AccruedBalance.Width = 0.9375!
		'
		'GroupHeader3
		'
		Me.GroupHeader3.CanShrink = True
		Me.GroupHeader3.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader3, Me.txtGH3NetAmount, Me.txtGH3NetAmountInvoiced, Me.txtGH3AccruedBalance})
		Me.GroupHeader3.Height = 0.2!
		Me.GroupHeader3.Name = "GroupHeader3"
		Me.GroupHeader3.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.All
		'
		'txtHeader3
		'
		Me.txtHeader3.Height = 0.1875!
		Me.txtHeader3.Left = 0!
		Me.txtHeader3.Name = "txtHeader3"
		Me.txtHeader3.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-" &
		"char-set: 1"
		Me.txtHeader3.Text = Nothing
		Me.txtHeader3.Top = 0!
		Me.txtHeader3.Width = 4.6875!
		'
		'txtGH3NetAmount
		'
		Me.txtGH3NetAmount.DataField = "NetAmount"
		Me.txtGH3NetAmount.Height = 0.1875!
		Me.txtGH3NetAmount.Left = 6.148!
		Me.txtGH3NetAmount.Name = "txtGH3NetAmount"
		Me.txtGH3NetAmount.OutputFormat = resources.GetString("txtGH3NetAmount.OutputFormat")
		Me.txtGH3NetAmount.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
		Me.txtGH3NetAmount.SummaryGroup = "GroupHeader3"
		Me.txtGH3NetAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtGH3NetAmount.Text = Nothing
		Me.txtGH3NetAmount.Top = 0!
		Me.txtGH3NetAmount.Width = 0.875!
		'
		'txtGH3NetAmountInvoiced
		'
		Me.txtGH3NetAmountInvoiced.DataField = "NetAmountInvoiced"
		Me.txtGH3NetAmountInvoiced.Height = 0.1875!
		Me.txtGH3NetAmountInvoiced.Left = 7.023!
		Me.txtGH3NetAmountInvoiced.Name = "txtGH3NetAmountInvoiced"
		Me.txtGH3NetAmountInvoiced.OutputFormat = resources.GetString("txtGH3NetAmountInvoiced.OutputFormat")
		Me.txtGH3NetAmountInvoiced.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
		Me.txtGH3NetAmountInvoiced.SummaryGroup = "GroupHeader3"
		Me.txtGH3NetAmountInvoiced.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtGH3NetAmountInvoiced.Text = Nothing
		Me.txtGH3NetAmountInvoiced.Top = 0!
		Me.txtGH3NetAmountInvoiced.Width = 1.0!
		'
		'txtGH3AccruedBalance
		'
		Me.txtGH3AccruedBalance.DataField = "AccruedBalance"
		Me.txtGH3AccruedBalance.Height = 0.1875!
		Me.txtGH3AccruedBalance.Left = 8.023001!
		Me.txtGH3AccruedBalance.Name = "txtGH3AccruedBalance"
		Me.txtGH3AccruedBalance.OutputFormat = resources.GetString("txtGH3AccruedBalance.OutputFormat")
		Me.txtGH3AccruedBalance.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
		Me.txtGH3AccruedBalance.SummaryGroup = "GroupHeader3"
		Me.txtGH3AccruedBalance.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtGH3AccruedBalance.Text = Nothing
		Me.txtGH3AccruedBalance.Top = 0!
		Me.txtGH3AccruedBalance.Width = 0.9375!
		'
		'GroupFooter3
		'
		Me.GroupFooter3.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtFooter3, Me.txtGF3NetAmount, Me.txtGF3NetAmountInvoiced, Me.txtGF3AccruedBalance})
		Me.GroupFooter3.Height = 0.2!
		Me.GroupFooter3.Name = "GroupFooter3"
		'
		'txtFooter3
		'
		Me.txtFooter3.Height = 0.1875!
		Me.txtFooter3.Left = 0!
		Me.txtFooter3.Name = "txtFooter3"
		Me.txtFooter3.Style = "font-size: 7pt; font-weight: bold; text-align: right; vertical-align: middle; dd" &
		"o-char-set: 1"
		Me.txtFooter3.Text = Nothing
		Me.txtFooter3.Top = 0!
		Me.txtFooter3.Width = 4.6875!
		'
		'txtGF3NetAmount
		'
		Me.txtGF3NetAmount.DataField = "NetAmount"
		Me.txtGF3NetAmount.Height = 0.1875!
		Me.txtGF3NetAmount.Left = 6.148!
		Me.txtGF3NetAmount.Name = "txtGF3NetAmount"
		Me.txtGF3NetAmount.OutputFormat = resources.GetString("txtGF3NetAmount.OutputFormat")
		Me.txtGF3NetAmount.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
		Me.txtGF3NetAmount.SummaryGroup = "GroupHeader3"
		Me.txtGF3NetAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtGF3NetAmount.Text = Nothing
		Me.txtGF3NetAmount.Top = 0!
		Me.txtGF3NetAmount.Width = 0.875!
		'
		'txtGF3NetAmountInvoiced
		'
		Me.txtGF3NetAmountInvoiced.DataField = "NetAmountInvoiced"
		Me.txtGF3NetAmountInvoiced.Height = 0.1875!
		Me.txtGF3NetAmountInvoiced.Left = 7.023!
		Me.txtGF3NetAmountInvoiced.Name = "txtGF3NetAmountInvoiced"
		Me.txtGF3NetAmountInvoiced.OutputFormat = resources.GetString("txtGF3NetAmountInvoiced.OutputFormat")
		Me.txtGF3NetAmountInvoiced.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
		Me.txtGF3NetAmountInvoiced.SummaryGroup = "GroupHeader3"
		Me.txtGF3NetAmountInvoiced.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtGF3NetAmountInvoiced.Text = Nothing
		Me.txtGF3NetAmountInvoiced.Top = 0!
		Me.txtGF3NetAmountInvoiced.Width = 1.0!
		'
		'txtGF3AccruedBalance
		'
		Me.txtGF3AccruedBalance.DataField = "AccruedBalance"
		Me.txtGF3AccruedBalance.Height = 0.1875!
		Me.txtGF3AccruedBalance.Left = 8.023001!
		Me.txtGF3AccruedBalance.Name = "txtGF3AccruedBalance"
		Me.txtGF3AccruedBalance.OutputFormat = resources.GetString("txtGF3AccruedBalance.OutputFormat")
		Me.txtGF3AccruedBalance.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
		Me.txtGF3AccruedBalance.SummaryGroup = "GroupHeader3"
		Me.txtGF3AccruedBalance.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtGF3AccruedBalance.Text = Nothing
		Me.txtGF3AccruedBalance.Top = 0!
		Me.txtGF3AccruedBalance.Width = 0.9375!
		'
		'rptAPAccruedOrder
		'
		Me.MasterReport = False
		reportDataSource.ConnectionString = ""
		reportDataSource.SQL = ""
		Me.DataSource = reportDataSource
		Me.PageSettings.Margins.Bottom = 0.5!
		Me.PageSettings.Margins.Left = 0.5!
		Me.PageSettings.Margins.Right = 0.5!
		Me.PageSettings.Margins.Top = 0.5!
		Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Portrait
		Me.PageSettings.PaperHeight = 11.0!
		Me.PageSettings.PaperWidth = 8.5!
		Me.PrintWidth = 9.0!
		Me.ScriptLanguage = "VB.NET"
		Me.Sections.Add(Me.ReportHeader)
		Me.Sections.Add(Me.PageHeader)
		Me.Sections.Add(Me.GroupHeader1)
		Me.Sections.Add(Me.GroupHeader2)
		Me.Sections.Add(Me.GroupHeader3)
		Me.Sections.Add(Me.Detail)
		Me.Sections.Add(Me.GroupFooter3)
		Me.Sections.Add(Me.GroupFooter2)
		Me.Sections.Add(Me.GroupFooter1)
		Me.Sections.Add(Me.PageFooter)
		Me.Sections.Add(Me.ReportFooter)
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-si" &
				"ze: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; fo" &
				"nt-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-siz" &
				"e: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
		CType(Me.txtVendorID, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtOrderDate, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtOrderNumber, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtInvoiceNumber, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtLineNumber, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtInvoiceDate, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtShortDescription, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtNetAmount, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtNetAmountInvoiced, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtAccruedBalance, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtEstimate, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtGTNetAmountInvoiced, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field55, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtGTNetAmount, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtGTAccruedBalance, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblNetAmountInvoiced, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblOrderDate, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblInvoiceDate, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblOrderNumber, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblInvoiceNumber, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblLineNumber, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblVendorID, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblNetAmount, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblAccruedBalance, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblEstimate, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtGH1NetAmount, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtGH1NetAmountInvoiced, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtGH1AccruedBalance, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtFooter1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtGF1NetAmount, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtGF1NetAmountInvoiced, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtGF1AccruedBalance, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtGH2NetAmount, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtGH2NetAmountInvoiced, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtGH2AccruedBalance, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtFooter2, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtGF2NetAmount, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtGF2NetAmountInvoiced, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtGF2AccruedBalance, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtHeader3, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtGH3NetAmount, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtGH3NetAmountInvoiced, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtGH3AccruedBalance, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtFooter3, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtGF3NetAmount, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtGF3NetAmountInvoiced, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtGF3AccruedBalance, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

	End Sub

	''' <summary>
	''' Summary mode hides the per-line columns and shows amounts only on subtotal rows; detail mode
	''' hides all header subtotals and keeps them in the footers.
	''' </summary>
	Private Sub rptAPAccruedOrder_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
		' The title argument packs string key 35802 and its English default between pipes, the
		' same key as the S_35802 entry in the language table.
		setLayout(Me, localize("|35802|Accrued Order Detail|"), 1,, 1,, msGLCompanyLogo)
		' Runs before the visibility changes below and reads bHideDetails to size the group header
		' text boxes.
		AlignColumns()

		' In summary mode each column is hidden together with its heading, which leaves Estimate
		' and the three amount columns as the only per-line columns still shown.
		If bHideDetails = True Then
			lblInvoiceDate.Visible = False : txtInvoiceDate.Visible = False
			lblInvoiceNumber.Visible = False : txtInvoiceNumber.Visible = False
			lblOrderDate.Visible = False : txtOrderDate.Visible = False
			lblOrderNumber.Visible = False : txtOrderNumber.Visible = False
			lblVendorID.Visible = False : txtVendorID.Visible = False
			lblLineNumber.Visible = False : txtLineNumber.Visible = False
			' Zero height lets the description row collapse so each detail record takes a single
			' line.
			txtShortDescription.Visible = False : txtShortDescription.Height = 0

			' Holds one 0.1875-inch row.
			Detail.Height = 0.2
			' These checks run before the Select Case below hides a level. For example, with
			' lHighestGrouping = 3, GroupHeader3 is still visible here, so the level 2 header
			' subtotals are hidden before level 3 is hidden too.
			If GroupHeader2.Visible = True Then
				' While a level 2 header prints, the level 1 amounts appear only in GroupFooter1.
				txtGH1NetAmount.Visible = False
				txtGH1NetAmountInvoiced.Visible = False
				txtGH1AccruedBalance.Visible = False
			End If
			' Likewise, while level 3 headers print, the level 2 amounts appear only in
			' GroupFooter2.
			If GroupHeader3.Visible = True Then
				txtGH2NetAmount.Visible = False
				txtGH2NetAmountInvoiced.Visible = False
				txtGH2AccruedBalance.Visible = False
			End If

			' The chosen level's header text box moves into Detail, so each detail row carries
			' that label. That level's own header and footer are then hidden.
			Select Case lHighestGrouping
				Case 1
					' Removing the box from GroupHeader1 before adding it to Detail leaves it
					' under one section only. It keeps Left 0 and Top 0, so it sits at the row's
					' left edge, where the now hidden Vendor ID column was.
					GroupHeader1.Controls.Remove(txtHeader1)
					' AlignColumns has already cut its width to 9.0 − 6.1485 = 2.8515, so it ends
					' well before the Estimate column, which starts at about 4.687.
					Detail.Controls.Add(txtHeader1)
					txtHeader1.Visible = True
					' These header subtotals are hidden here even if the checks above left them
					' visible, for instance when GroupHeader2 was already hidden.
					txtGH1NetAmount.Visible = False
					txtGH1NetAmountInvoiced.Visible = False
					txtGH1AccruedBalance.Visible = False
					GroupHeader1.Visible = False
					GroupFooter1.Visible = False
				Case 2
					' Same steps as Case 1, for level 2. Because txtHeader2 is bound to Project,
					' each detail row then prints its Project value.
					GroupHeader2.Controls.Remove(txtHeader2)
					Detail.Controls.Add(txtHeader2)
					txtHeader2.Visible = True
					txtGH2NetAmount.Visible = False
					txtGH2NetAmountInvoiced.Visible = False
					txtGH2AccruedBalance.Visible = False
					GroupHeader2.Visible = False
					GroupFooter2.Visible = False
				Case 3
					' Same steps for level 3, so levels 1 and 2 keep their headers and footers.
					GroupHeader3.Controls.Remove(txtHeader3)
					Detail.Controls.Add(txtHeader3)
					txtHeader3.Visible = True
					txtGH3NetAmount.Visible = False
					txtGH3NetAmountInvoiced.Visible = False
					txtGH3AccruedBalance.Visible = False
					GroupHeader3.Visible = False
					GroupFooter3.Visible = False
			End Select

		Else
			' In detail mode only the group footers show subtotals, so the header copies are
			' hidden at all three levels.
			txtGH1NetAmount.Visible = False
			txtGH1NetAmountInvoiced.Visible = False
			txtGH1AccruedBalance.Visible = False

			txtGH2NetAmount.Visible = False
			txtGH2NetAmountInvoiced.Visible = False
			txtGH2AccruedBalance.Visible = False

			txtGH3NetAmount.Visible = False
			txtGH3NetAmountInvoiced.Visible = False
			txtGH3AccruedBalance.Visible = False
		End If

		' This runs after setLayout, so every detail and group section is reset to no forced page
		' break whatever was set earlier.
		Detail.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.None
		GroupFooter1.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.None
		GroupFooter2.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.None
		GroupFooter3.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.None

		' The group headers still repeat on every page through RepeatStyle.All; only forced page
		' breaks are removed.
		GroupHeader1.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.None
		GroupHeader2.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.None
		GroupHeader3.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.None

	End Sub

	''' <summary>
	''' Lays the columns end to end from lblVendorID.Left, then lines up every detail, subtotal and
	''' grand-total box under its heading. A width change to one heading shifts every column to its
	''' right.
	''' </summary>
	Protected Sub AlignColumns()

		' With the designer widths the Amt Accrued column starts at 6.1485 and Balance ends at
		' 8.961, inside the 9.0 PrintWidth.
		lblOrderDate.Left = (lblVendorID.Left + lblVendorID.Width)
		lblOrderNumber.Left = (lblOrderDate.Left + lblOrderDate.Width)
		lblInvoiceNumber.Left = (lblOrderNumber.Left + lblOrderNumber.Width)
		lblInvoiceDate.Left = (lblInvoiceNumber.Left + lblInvoiceNumber.Width)
		lblLineNumber.Left = (lblInvoiceDate.Left + lblInvoiceDate.Width)
		' Estimate starts at 4.3125 + 0.375 = 4.6875, right after Line, whatever Left the designer
		' gave it.
		lblEstimate.Left = (lblLineNumber.Left + lblLineNumber.Width)
		lblNetAmount.Left = (lblEstimate.Left + lblEstimate.Width)
		lblNetAmountInvoiced.Left = (lblNetAmount.Left + lblNetAmount.Width)
		lblAccruedBalance.Left = (lblNetAmountInvoiced.Left + lblNetAmountInvoiced.Width)

		' Each detail box takes its heading's Left, so the designer Left values for these boxes
		' are overwritten.
		txtVendorID.Left = lblVendorID.Left
		' txtEstimate and txtShortDescription are not in this list, so they keep their designer
		' Left values.
		txtOrderDate.Left = lblOrderDate.Left
		txtOrderNumber.Left = lblOrderNumber.Left
		txtInvoiceNumber.Left = lblInvoiceNumber.Left
		txtInvoiceDate.Left = lblInvoiceDate.Left
		txtLineNumber.Left = lblLineNumber.Left
		txtNetAmount.Left = lblNetAmount.Left
		txtNetAmountInvoiced.Left = lblNetAmountInvoiced.Left
		txtAccruedBalance.Left = lblAccruedBalance.Left

		' Subtotals at all three levels and the grand total follow the detail amount box, not the
		' heading directly, so this block must come after the one above.
		txtGH1NetAmount.Left = txtNetAmount.Left
		txtGF1NetAmount.Left = txtNetAmount.Left
		txtGH2NetAmount.Left = txtNetAmount.Left
		txtGF2NetAmount.Left = txtNetAmount.Left
		txtGH3NetAmount.Left = txtNetAmount.Left
		txtGF3NetAmount.Left = txtNetAmount.Left
		txtGTNetAmount.Left = txtNetAmount.Left

		' These follow the Amt Unaccrued column, which starts at 7.0235 with the designer widths.
		txtGH1NetAmountInvoiced.Left = txtNetAmountInvoiced.Left
		txtGF1NetAmountInvoiced.Left = txtNetAmountInvoiced.Left
		txtGH2NetAmountInvoiced.Left = txtNetAmountInvoiced.Left
		txtGF2NetAmountInvoiced.Left = txtNetAmountInvoiced.Left
		txtGH3NetAmountInvoiced.Left = txtNetAmountInvoiced.Left
		txtGF3NetAmountInvoiced.Left = txtNetAmountInvoiced.Left
		txtGTNetAmountInvoiced.Left = txtNetAmountInvoiced.Left

		' These follow the Balance column, which starts at 8.0235 with the designer widths and
		' ends at 8.961.
		txtGH1AccruedBalance.Left = txtAccruedBalance.Left
		txtGF1AccruedBalance.Left = txtAccruedBalance.Left
		txtGH2AccruedBalance.Left = txtAccruedBalance.Left
		txtGF2AccruedBalance.Left = txtAccruedBalance.Left
		txtGH3AccruedBalance.Left = txtAccruedBalance.Left
		txtGF3AccruedBalance.Left = txtAccruedBalance.Left
		txtGTAccruedBalance.Left = txtAccruedBalance.Left

		' make all the field values the same width as the column header..
		txtVendorID.Width = lblVendorID.Width
		txtOrderDate.Width = lblOrderDate.Width
		txtOrderNumber.Width = lblOrderNumber.Width
		txtInvoiceNumber.Width = lblInvoiceNumber.Width
		txtInvoiceDate.Width = lblInvoiceDate.Width
		txtNetAmount.Width = lblNetAmount.Width
		txtNetAmountInvoiced.Width = lblNetAmountInvoiced.Width
		txtAccruedBalance.Width = lblAccruedBalance.Width

		' These widths are copied from the detail boxes resized just above, so changing a
		' heading's width reaches every subtotal and grand total in that column.
		txtGH1NetAmount.Width = txtNetAmount.Width
		txtGF1NetAmount.Width = txtNetAmount.Width
		txtGH2NetAmount.Width = txtNetAmount.Width
		txtGF2NetAmount.Width = txtNetAmount.Width
		txtGH3NetAmount.Width = txtNetAmount.Width
		txtGF3NetAmount.Width = txtNetAmount.Width
		txtGTNetAmount.Width = txtNetAmount.Width

		txtGH1NetAmountInvoiced.Width = txtNetAmountInvoiced.Width
		txtGF1NetAmountInvoiced.Width = txtNetAmountInvoiced.Width
		txtGH2NetAmountInvoiced.Width = txtNetAmountInvoiced.Width
		txtGF2NetAmountInvoiced.Width = txtNetAmountInvoiced.Width
		txtGH3NetAmountInvoiced.Width = txtNetAmountInvoiced.Width
		txtGF3NetAmountInvoiced.Width = txtNetAmountInvoiced.Width
		txtGTNetAmountInvoiced.Width = txtNetAmountInvoiced.Width

		txtGH1AccruedBalance.Width = txtAccruedBalance.Width
		txtGF1AccruedBalance.Width = txtAccruedBalance.Width
		txtGH2AccruedBalance.Width = txtAccruedBalance.Width
		txtGF2AccruedBalance.Width = txtAccruedBalance.Width
		txtGH3AccruedBalance.Width = txtAccruedBalance.Width
		txtGF3AccruedBalance.Width = txtAccruedBalance.Width
		txtGTAccruedBalance.Width = txtAccruedBalance.Width

		If bHideDetails = True Then
			' The header boxes start at 0, so this width ends left of the amount columns. For
			' example, 9.0 − 6.1485 gives 2.8515, which leaves room for the subtotals on the same
			' row.
			txtHeader1.Width = Me.PrintWidth - txtGH1NetAmount.Left
			txtHeader2.Width = Me.PrintWidth - txtGH2NetAmount.Left
			txtHeader3.Width = Me.PrintWidth - txtGH3NetAmount.Left
		Else
			' Full width is possible here because ReportStart hides the header subtotal boxes in
			' detail mode.
			txtHeader1.Width = Me.PrintWidth
			txtHeader2.Width = Me.PrintWidth
			txtHeader3.Width = Me.PrintWidth
		End If

	End Sub

	''' <summary>
	''' Reads the level 1 header box's value at footer time to name the subtotal.
	''' </summary>
	Private Sub GroupFooter1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupFooter1.Format
		' A blank or null header value falls back to the plain "Subtotals" label rather than
		' "Subtotals for " with nothing after it.
		If Len(OverrideBlank(txtHeader1.Value, "")) > 0 Then
			' The localized prefix (key 33621, shared by all three footer captions) ends in a
			' space, so the header value is appended directly; a header value of X gives
			' "Subtotals for X".
			txtFooter1.Text = localize("|33621|Subtotals for |") & OverrideBlank(txtHeader1.Value, "")
		Else
			' Key 35803 is the S_35803 entry in the language table.
			txtFooter1.Text = localize("|35803|Subtotals|")
		End If
	End Sub

	''' <summary>
	''' Same caption rule for level 2. txtHeader2.Value comes from the Project field, so a group
	''' with a blank Project gets the plain "Subtotals" caption.
	''' </summary>
	Private Sub GroupFooter2_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupFooter2.Format
		If Len(OverrideBlank(txtHeader2.Value, "")) > 0 Then
			txtFooter2.Text = localize("|33621|Subtotals for |") & OverrideBlank(txtHeader2.Value, "")
		Else
			txtFooter2.Text = localize("|35803|Subtotals|")
		End If
	End Sub

	''' <summary>
	''' Same caption rule for level 3, reading txtHeader3, which has no designer DataField.
	''' </summary>
	Private Sub GroupFooter3_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupFooter3.Format
		If Len(OverrideBlank(txtHeader3.Value, "")) > 0 Then
			txtFooter3.Text = localize("|33621|Subtotals for |") & OverrideBlank(txtHeader3.Value, "")
		Else
			txtFooter3.Text = localize("|35803|Subtotals|")
		End If
	End Sub

End Class
End Namespace
