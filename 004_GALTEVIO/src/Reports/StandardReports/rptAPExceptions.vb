' Lays out an ActiveReports section report on portrait letter paper with half-inch margins,
' listing payments with their invoice and purchase-order lines. The constructor builds every
' section and control in InitializeComponent, then passes loadLanguage a table of control names
' and translated texts. When the report starts, ReportStart sends the localized title to setLayout
' and shows or hides the voucher column according to AutoNbrVisible, which the caller must set
' first. The grand totals need no code: three report-footer boxes use the GrandTotal summary over
' the detail data fields.
Option Explicit On

Imports System.Text
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document

Namespace Reports.StandardReports
    ''' <summary>
    ''' Section report with one group per payment. The check fields sit in the group header, the
    ''' invoice and order lines are detail rows, and the grand totals are in the report footer.
    ''' </summary>
    Public Class rptAPExceptions
        Inherits GALTEVIO.Reports.Framework.ActiveReportBase

        ''' <summary>
        ''' Read only once, in ReportStart, so it must be set before the report runs. It defaults to
        ''' False, which hides the voucher number column.
        ''' </summary>
        Public AutoNbrVisible As Boolean

        Private f As New GALTEVIO.Framework.Functions
        Public Sub New()

            ' The base ActiveReportBase constructor runs before any field is touched, so none of
            ' this report's controls exist while it runs.
            MyBase.New()

            ' Fields are cleared first and then built by InitializeComponent below.
            ReportHeader = Nothing
            PageHeader = Nothing
            GroupHeader1 = Nothing
            Detail = Nothing
            GroupFooter1 = Nothing
            PageFooter = Nothing
            ReportFooter = Nothing
            ds = Nothing
            lblTotalInvoiced = Nothing
            lblPODate = Nothing
            lblInvoiceDate = Nothing
            lblOrderNumber = Nothing
            lblInvoiceNumber = Nothing
            lblInvoiceAmount = Nothing
            lblPOIssuedBy = Nothing
            TextBox3 = Nothing
            TextBox4 = Nothing
            TextBox = Nothing
            TextBox1 = Nothing
            lblVendor = Nothing
            TextBox2 = Nothing
            txtCheckDate = Nothing
            txtCheckNumber = Nothing
            txtVendorName = Nothing
            txtCheckAmount = Nothing
            txtPODate = Nothing
            txtPONumber = Nothing
            txtInvoiceNum = Nothing
            txtInvoiceDate1 = Nothing
            txtInvoiceAmount = Nothing
            txtTotalInvoiced = Nothing
            txtIssuedBy = Nothing
            txtJobNumber = Nothing
            txtPOAmount = Nothing
            Line1 = Nothing
            txtGTNetAmountInvoiced = Nothing
            Field55 = Nothing
            txtGTNetAmount = Nothing
            txtGTAccruedBalance = Nothing

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Each key is a control Name from InitializeComponent, except S_35809, which carries
            ' the same key as the report title in ReportStart. Entries with empty braces have no
            ' text to translate. This call comes after InitializeComponent so that the controls
            ' already exist.
            loadLanguage("{'txtCheckDate':{},'nbrUniqueAutoNbr':{},'txtPODate':{},'txtPONumber':{},'txtInvoiceAmount':{},'TextBox1':{'FR':'Numéro de vérification','stringKey':33646,'text':'Check Number','ES':'Verificar número','DE':'Prüfnummer'},'TextBox2':{'FR':'Vérifier le montant','stringKey':33647,'text':'Check Amount','ES':'Comprobar cantidad','DE':'Prüfbetrag'},'TextBox3':{'FR':'Numéro d’emploi','stringKey':33648,'text':'Job Number','ES':'Número de trabajo','DE':'Auftragsnummer'},'lblInvoiceAmount':{'FR':'Montant de la facture','stringKey':33649,'text':'Invoice Amount','ES':'Importe de la factura','DE':'Rechnungsbetrag'},'TextBox':{'FR':'Date de vérification','stringKey':33645,'text':'Check Date','ES':'Comprobar fecha','DE':'Prüfdatum'},'txtUniqueAutoNbr':{'FR':'Numéro auto unique','stringKey':33650,'text':'Unique Auto Number','ES':'Número automático único','DE':'Eindeutige Autonummer'},'lblOrderNumber':{'FR':'Numéro PO','stringKey':33651,'text':'PO Number','ES':'Número de pedido','DE':'PO-Nummer'},'S_35809':{'text':'AP Exceptions Report','DE':'AP-Ausnahmebericht','stringKey':35809,'ES':'Informe de Excepciones AP','FR':'Rapport d’exceptions AP'},'txtPOAmount':{},'txtGTNetAmountInvoiced':{},'txtInvoiceDate1':{},'txtCheckNumber':{},'lblVendor':{'FR':'Fournisseur','stringKey':33652,'text':'Vendor','ES':'Proveedor','DE':'Anbieter'},'lblTotalInvoiced':{'FR':'Total facturé','stringKey':33653,'text':'Total Invoiced','ES':'Total facturado','DE':'Gesamtfaktur'},'txtInvoiceNum':{},'TextBox4':{'FR':'Montant PO','stringKey':33654,'text':'PO Amount','ES':'Importe del pedido','DE':'PO-Betrag'},'txtTotalInvoiced':{},'txtGTAccruedBalance':{},'lblInvoiceNumber':{'FR':'Numéro de facture','stringKey':33655,'text':'Invoice Number','ES':'Número de factura','DE':'Rechnungsnummer'},'lblPODate':{'FR':'PO Date','stringKey':33656,'text':'PO Date','ES':'Fecha del pedido de compra','DE':'PO-Datum'},'txtIssuedBy':{},'txtGTNetAmount':{},'lblPOIssuedBy':{'FR':'PO Émis par','stringKey':33657,'text':'PO Issued By','ES':'PO emitido por','DE':'PO Ausgestellt von'},'txtJobNumber':{},'txtCheckAmount':{},'txtVendorName':{},'lblInvoiceDate':{'FR':'Date de la facture','stringKey':33658,'text':'Invoice Date','ES':'Fecha de la factura','DE':'Rechnungsdatum'},'Field55':{'FR':'Grands Totaux','stringKey':33659,'text':'Grand Totals','ES':'Grand Totals','DE':'Grand Totals'}}")

        End Sub
        ''' <summary>
        ''' Its height is zero, so it prints nothing; the report title reaches the page only through
        ''' setLayout in ReportStart.
        ''' </summary>
        Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
        ''' <summary>
        ''' Column headings repeat on every page. Each heading shares its Left and Width with the
        ''' detail field below it, for example lblInvoiceAmount and txtInvoiceAmount, both at 2.5
        ''' inches and 0.875 wide, so moving a detail field means moving its heading as well.
        ''' </summary>
        Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
        ''' <summary>
        ''' Groups on PaymentKey, so the rows must arrive sorted by that key. The group breaks
        ''' whenever the value changes, so unsorted rows would split one payment into several
        ''' groups, each with its own check header.
        ''' </summary>
        Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        ''' <summary>
        ''' One row per record. CanShrink lets the 0.145-inch row shrink when its content is
        ''' shorter.
        ''' </summary>
        Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
        ''' <summary>
        ''' Holds only Line1, a light gray rule 7.75 inches long drawn at the top of the footer,
        ''' which marks the end of each payment group.
        ''' </summary>
        Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        ''' <summary>
        ''' At about a hundredth of an inch high with no controls, it adds no visible footer to the
        ''' page.
        ''' </summary>
        Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
        ''' <summary>
        ''' Printed once after the last group, so its summary boxes cover every row in the report
        ''' and not just one payment.
        ''' </summary>
        Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
        Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource
        Private lblTotalInvoiced As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private lblPODate As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private lblInvoiceDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private lblOrderNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private lblInvoiceNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private lblInvoiceAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private lblPOIssuedBy As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Like TextBox1, TextBox2 and lblVendor, this heading sits in the group header and not the
        ''' page header, so the check headings repeat above every payment.
        ''' </summary>
        Private TextBox As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private lblVendor As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' The group-header fields bind to CheckDate, CheckNumber, VendorName and CheckAmount once
        ''' per group, so these columns are expected to carry the same values on every row of one
        ''' payment.
        ''' </summary>
        Private txtCheckDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtCheckNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtVendorName As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtCheckAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtPODate As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtPONumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtInvoiceNum As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtInvoiceDate1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtInvoiceAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Shows the TotalInvoiced value for the current row only. The running grand total of the
        ''' same column is txtGTNetAmountInvoiced in the report footer.
        ''' </summary>
        Private txtTotalInvoiced As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtIssuedBy As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private txtJobNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Bound to POLineAmount; txtGTAccruedBalance sums the same field.
        ''' </summary>
        Private txtPOAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private Line1 As GrapeCity.ActiveReports.SectionReportModel.Line
        ''' <summary>
        ''' Grand total of TotalInvoiced over every detail row in the report. With two rows of 100
        ''' and 250 it shows 350.
        ''' </summary>
        Private txtGTNetAmountInvoiced As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Static "Grand Totals" caption at the left of the report footer. loadLanguage replaces
        ''' its text under the key Field55.
        ''' </summary>
        Private Field55 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Grand total of InvoiceAmount over all detail rows.
        ''' </summary>
        Private txtGTNetAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Grand total of POLineAmount over all detail rows. If an order line appears on several
        ''' rows, its amount is counted once per row.
        ''' </summary>
        Private txtGTAccruedBalance As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' This heading and nbrUniqueAutoNbr start at about 7.75 inches, where the other columns
        ''' end; txtUniqueAutoNbr runs to about 8.84 inches. Hiding them therefore leaves every
        ''' other column in place.
        ''' </summary>
        Private WithEvents txtUniqueAutoNbr As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Detail field bound to VoucherID, placed under the txtUniqueAutoNbr heading.
        ''' </summary>
        Private WithEvents nbrUniqueAutoNbr As GrapeCity.ActiveReports.SectionReportModel.TextBox

        Private Sub InitializeComponent()
            Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptAPExceptions))
            Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
            Me.txtPODate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtPONumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtInvoiceNum = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtInvoiceDate1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtInvoiceAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtTotalInvoiced = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtIssuedBy = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtJobNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtPOAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.nbrUniqueAutoNbr = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
            Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
            Me.txtGTNetAmountInvoiced = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Field55 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGTNetAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtGTAccruedBalance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
            Me.lblTotalInvoiced = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.lblPODate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.lblInvoiceDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.lblOrderNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.lblInvoiceNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.lblInvoiceAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.lblPOIssuedBy = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtUniqueAutoNbr = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
            Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
            Me.TextBox = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.lblVendor = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtCheckDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtCheckNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtVendorName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtCheckAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
            Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
            CType(Me.txtPODate, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtPONumber, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtInvoiceNum, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtInvoiceDate1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtInvoiceAmount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtTotalInvoiced, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtIssuedBy, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtJobNumber, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtPOAmount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.nbrUniqueAutoNbr, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGTNetAmountInvoiced, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field55, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGTNetAmount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGTAccruedBalance, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblTotalInvoiced, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblPODate, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblInvoiceDate, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblOrderNumber, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblInvoiceNumber, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblInvoiceAmount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblPOIssuedBy, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtUniqueAutoNbr, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblVendor, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtCheckDate, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtCheckNumber, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtVendorName, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtCheckAmount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'Detail
            '
            Me.Detail.CanShrink = True
            Me.Detail.ColumnSpacing = 0!
            Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPODate, Me.txtPONumber, Me.txtInvoiceNum, Me.txtInvoiceDate1, Me.txtInvoiceAmount, Me.txtTotalInvoiced, Me.txtIssuedBy, Me.txtJobNumber, Me.txtPOAmount, Me.nbrUniqueAutoNbr})
            Me.Detail.Height = 0.1451389!
            Me.Detail.Name = "Detail"
            '
            'txtPODate
            '
            Me.txtPODate.DataField = "PurchaseOrderDate"
            Me.txtPODate.Height = 0.125!
            Me.txtPODate.Left = 5.1875!
            Me.txtPODate.Name = "txtPODate"
            Me.txtPODate.OutputFormat = resources.GetString("txtPODate.OutputFormat")
            Me.txtPODate.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
            Me.txtPODate.Tag = "detail"
            Me.txtPODate.Text = Nothing
            Me.txtPODate.Top = 0!
            Me.txtPODate.Width = 0.875!
            '
            'txtPONumber
            '
            Me.txtPONumber.DataField = "PurchaseOrderNumber"
            Me.txtPONumber.Height = 0.125!
            Me.txtPONumber.Left = 4.25!
            Me.txtPONumber.Name = "txtPONumber"
            Me.txtPONumber.OutputFormat = resources.GetString("txtPONumber.OutputFormat")
            Me.txtPONumber.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
            Me.txtPONumber.Tag = "detail"
            Me.txtPONumber.Text = Nothing
            Me.txtPONumber.Top = 0!
            Me.txtPONumber.Width = 0.9375!
            '
            'txtInvoiceNum
            '
            Me.txtInvoiceNum.DataField = "InvoiceNumber"
            Me.txtInvoiceNum.Height = 0.125!
            Me.txtInvoiceNum.Left = 0!
            Me.txtInvoiceNum.Name = "txtInvoiceNum"
            Me.txtInvoiceNum.OutputFormat = resources.GetString("txtInvoiceNum.OutputFormat")
            Me.txtInvoiceNum.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
            Me.txtInvoiceNum.Tag = "detail"
            Me.txtInvoiceNum.Text = Nothing
            Me.txtInvoiceNum.Top = 0!
            Me.txtInvoiceNum.Width = 0.828125!
            '
            'txtInvoiceDate1
            '
            Me.txtInvoiceDate1.DataField = "InvoiceDate"
            Me.txtInvoiceDate1.Height = 0.125!
            Me.txtInvoiceDate1.Left = 0.84375!
            Me.txtInvoiceDate1.Name = "txtInvoiceDate1"
            Me.txtInvoiceDate1.OutputFormat = resources.GetString("txtInvoiceDate1.OutputFormat")
            Me.txtInvoiceDate1.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
            Me.txtInvoiceDate1.Tag = "detail"
            Me.txtInvoiceDate1.Text = Nothing
            Me.txtInvoiceDate1.Top = 0!
            Me.txtInvoiceDate1.Width = 0.71875!
            '
            'txtInvoiceAmount
            '
            Me.txtInvoiceAmount.DataField = "InvoiceAmount"
            Me.txtInvoiceAmount.Height = 0.125!
            Me.txtInvoiceAmount.Left = 2.5!
            Me.txtInvoiceAmount.Name = "txtInvoiceAmount"
            Me.txtInvoiceAmount.OutputFormat = resources.GetString("txtInvoiceAmount.OutputFormat")
            Me.txtInvoiceAmount.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.txtInvoiceAmount.Tag = "detail"
            Me.txtInvoiceAmount.Text = Nothing
            Me.txtInvoiceAmount.Top = 0!
            Me.txtInvoiceAmount.Width = 0.875!
            '
            'txtTotalInvoiced
            '
            Me.txtTotalInvoiced.DataField = "TotalInvoiced"
            Me.txtTotalInvoiced.Height = 0.125!
            Me.txtTotalInvoiced.Left = 3.375!
            Me.txtTotalInvoiced.Name = "txtTotalInvoiced"
            Me.txtTotalInvoiced.OutputFormat = resources.GetString("txtTotalInvoiced.OutputFormat")
            Me.txtTotalInvoiced.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.txtTotalInvoiced.Tag = "detail"
            Me.txtTotalInvoiced.Text = Nothing
            Me.txtTotalInvoiced.Top = 0!
            Me.txtTotalInvoiced.Width = 0.875!
            '
            'txtIssuedBy
            '
            Me.txtIssuedBy.DataField = "IssuedBy"
            Me.txtIssuedBy.Height = 0.125!
            Me.txtIssuedBy.Left = 6.0625!
            Me.txtIssuedBy.Name = "txtIssuedBy"
            Me.txtIssuedBy.OutputFormat = resources.GetString("txtIssuedBy.OutputFormat")
            Me.txtIssuedBy.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.txtIssuedBy.Tag = "detail"
            Me.txtIssuedBy.Text = Nothing
            Me.txtIssuedBy.Top = 0!
            Me.txtIssuedBy.Width = 0.875!
            '
            'txtJobNumber
            '
            Me.txtJobNumber.DataField = "JobNumber"
            Me.txtJobNumber.Height = 0.125!
            Me.txtJobNumber.Left = 1.5625!
            Me.txtJobNumber.Name = "txtJobNumber"
            Me.txtJobNumber.OutputFormat = resources.GetString("txtJobNumber.OutputFormat")
            Me.txtJobNumber.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
            Me.txtJobNumber.Tag = "detail"
            Me.txtJobNumber.Text = Nothing
            Me.txtJobNumber.Top = 0!
            Me.txtJobNumber.Width = 0.9375!
            '
            'txtPOAmount
            '
            Me.txtPOAmount.DataField = "POLineAmount"
            Me.txtPOAmount.Height = 0.125!
            Me.txtPOAmount.Left = 6.9375!
            Me.txtPOAmount.Name = "txtPOAmount"
            Me.txtPOAmount.OutputFormat = resources.GetString("txtPOAmount.OutputFormat")
            Me.txtPOAmount.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.txtPOAmount.Tag = "detail"
            Me.txtPOAmount.Text = Nothing
            Me.txtPOAmount.Top = 0!
            Me.txtPOAmount.Width = 0.8125!
            '
            'nbrUniqueAutoNbr
            '
            Me.nbrUniqueAutoNbr.DataField = "VoucherID"
            Me.nbrUniqueAutoNbr.Height = 0.125!
            Me.nbrUniqueAutoNbr.Left = 7.75!
            Me.nbrUniqueAutoNbr.Name = "nbrUniqueAutoNbr"
            Me.nbrUniqueAutoNbr.OutputFormat = resources.GetString("nbrUniqueAutoNbr.OutputFormat")
            Me.nbrUniqueAutoNbr.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.nbrUniqueAutoNbr.Tag = "detail"
            Me.nbrUniqueAutoNbr.Text = Nothing
            Me.nbrUniqueAutoNbr.Top = 0!
            Me.nbrUniqueAutoNbr.Width = 0.8125!
            '
            'ReportHeader
            '
            Me.ReportHeader.Height = 0!
            Me.ReportHeader.Name = "ReportHeader"
            '
            'ReportFooter
            '
            Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGTNetAmountInvoiced, Me.Field55, Me.txtGTNetAmount, Me.txtGTAccruedBalance})
            Me.ReportFooter.Height = 0.3118056!
            Me.ReportFooter.Name = "ReportFooter"
            '
            'txtGTNetAmountInvoiced
            '
            Me.txtGTNetAmountInvoiced.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
            Me.txtGTNetAmountInvoiced.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGTNetAmountInvoiced.DataField = "TotalInvoiced"
            Me.txtGTNetAmountInvoiced.Height = 0.198!
            Me.txtGTNetAmountInvoiced.Left = 3.447917!
            Me.txtGTNetAmountInvoiced.Name = "txtGTNetAmountInvoiced"
            Me.txtGTNetAmountInvoiced.OutputFormat = resources.GetString("txtGTNetAmountInvoiced.OutputFormat")
            Me.txtGTNetAmountInvoiced.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.txtGTNetAmountInvoiced.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
            Me.txtGTNetAmountInvoiced.Text = Nothing
            Me.txtGTNetAmountInvoiced.Top = 0!
            Me.txtGTNetAmountInvoiced.Width = 0.84375!
            '
            'Field55
            '
            Me.Field55.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
            Me.Field55.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Field55.Height = 0.198!
            Me.Field55.Left = 0.0625!
            Me.Field55.Name = "Field55"
            Me.Field55.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.Field55.Text = "Grand Totals"
            Me.Field55.Top = 0!
            Me.Field55.Width = 2.21875!
            '
            'txtGTNetAmount
            '
            Me.txtGTNetAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
            Me.txtGTNetAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGTNetAmount.DataField = "InvoiceAmount"
            Me.txtGTNetAmount.Height = 0.198!
            Me.txtGTNetAmount.Left = 2.479167!
            Me.txtGTNetAmount.Name = "txtGTNetAmount"
            Me.txtGTNetAmount.OutputFormat = resources.GetString("txtGTNetAmount.OutputFormat")
            Me.txtGTNetAmount.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.txtGTNetAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
            Me.txtGTNetAmount.Text = Nothing
            Me.txtGTNetAmount.Top = 0!
            Me.txtGTNetAmount.Width = 0.9375!
            '
            'txtGTAccruedBalance
            '
            Me.txtGTAccruedBalance.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
            Me.txtGTAccruedBalance.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGTAccruedBalance.DataField = "POLineAmount"
            Me.txtGTAccruedBalance.Height = 0.198!
            Me.txtGTAccruedBalance.Left = 6.947917!
            Me.txtGTAccruedBalance.Name = "txtGTAccruedBalance"
            Me.txtGTAccruedBalance.OutputFormat = resources.GetString("txtGTAccruedBalance.OutputFormat")
            Me.txtGTAccruedBalance.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.txtGTAccruedBalance.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
            Me.txtGTAccruedBalance.Text = Nothing
            Me.txtGTAccruedBalance.Top = 0!
            Me.txtGTAccruedBalance.Width = 0.8125!
            '
            'PageHeader
            '
            Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblTotalInvoiced, Me.lblPODate, Me.lblInvoiceDate, Me.lblOrderNumber, Me.lblInvoiceNumber, Me.lblInvoiceAmount, Me.lblPOIssuedBy, Me.TextBox3, Me.TextBox4, Me.txtUniqueAutoNbr})
            Me.PageHeader.Height = 0.1875!
            Me.PageHeader.Name = "PageHeader"
            '
            'lblTotalInvoiced
            '
            Me.lblTotalInvoiced.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblTotalInvoiced.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblTotalInvoiced.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblTotalInvoiced.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblTotalInvoiced.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblTotalInvoiced.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblTotalInvoiced.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblTotalInvoiced.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblTotalInvoiced.Height = 0.15625!
            Me.lblTotalInvoiced.Left = 3.375!
            Me.lblTotalInvoiced.Name = "lblTotalInvoiced"
            Me.lblTotalInvoiced.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
            Me.lblTotalInvoiced.Tag = "heading"
            Me.lblTotalInvoiced.Text = "Total Invoiced"
            Me.lblTotalInvoiced.Top = 0!
            Me.lblTotalInvoiced.Width = 0.875!
            '
            'lblPODate
            '
            Me.lblPODate.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblPODate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblPODate.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblPODate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblPODate.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblPODate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblPODate.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblPODate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblPODate.Height = 0.15625!
            Me.lblPODate.Left = 5.1875!
            Me.lblPODate.Name = "lblPODate"
            Me.lblPODate.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
            Me.lblPODate.Tag = "heading"
            Me.lblPODate.Text = "PO Date"
            Me.lblPODate.Top = 0!
            Me.lblPODate.Width = 0.859375!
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
            Me.lblInvoiceDate.Height = 0.15625!
            Me.lblInvoiceDate.Left = 0.875!
            Me.lblInvoiceDate.Name = "lblInvoiceDate"
            Me.lblInvoiceDate.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
            Me.lblInvoiceDate.Tag = "heading"
            Me.lblInvoiceDate.Text = "Invoice Date"
            Me.lblInvoiceDate.Top = 0!
            Me.lblInvoiceDate.Width = 0.6875!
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
            Me.lblOrderNumber.Height = 0.15625!
            Me.lblOrderNumber.Left = 4.25!
            Me.lblOrderNumber.Name = "lblOrderNumber"
            Me.lblOrderNumber.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
            Me.lblOrderNumber.Tag = "heading"
            Me.lblOrderNumber.Text = "PO Number"
            Me.lblOrderNumber.Top = 0!
            Me.lblOrderNumber.Width = 0.9375!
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
            Me.lblInvoiceNumber.Height = 0.15625!
            Me.lblInvoiceNumber.Left = 0!
            Me.lblInvoiceNumber.Name = "lblInvoiceNumber"
            Me.lblInvoiceNumber.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
            Me.lblInvoiceNumber.Tag = "heading"
            Me.lblInvoiceNumber.Text = "Invoice Number"
            Me.lblInvoiceNumber.Top = 0!
            Me.lblInvoiceNumber.Width = 0.8802083!
            '
            'lblInvoiceAmount
            '
            Me.lblInvoiceAmount.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblInvoiceAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblInvoiceAmount.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblInvoiceAmount.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblInvoiceAmount.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblInvoiceAmount.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblInvoiceAmount.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblInvoiceAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblInvoiceAmount.Height = 0.15625!
            Me.lblInvoiceAmount.Left = 2.5!
            Me.lblInvoiceAmount.Name = "lblInvoiceAmount"
            Me.lblInvoiceAmount.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
            Me.lblInvoiceAmount.Tag = "heading"
            Me.lblInvoiceAmount.Text = "Invoice Amount"
            Me.lblInvoiceAmount.Top = 0!
            Me.lblInvoiceAmount.Width = 0.875!
            '
            'lblPOIssuedBy
            '
            Me.lblPOIssuedBy.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblPOIssuedBy.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblPOIssuedBy.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblPOIssuedBy.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblPOIssuedBy.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblPOIssuedBy.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblPOIssuedBy.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblPOIssuedBy.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblPOIssuedBy.Height = 0.15625!
            Me.lblPOIssuedBy.Left = 6.0625!
            Me.lblPOIssuedBy.Name = "lblPOIssuedBy"
            Me.lblPOIssuedBy.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
            Me.lblPOIssuedBy.Tag = "heading"
            Me.lblPOIssuedBy.Text = "PO Issued By"
            Me.lblPOIssuedBy.Top = 0!
            Me.lblPOIssuedBy.Width = 0.875!
            '
            'TextBox3
            '
            Me.TextBox3.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.TextBox3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox3.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.TextBox3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox3.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.TextBox3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox3.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.TextBox3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox3.Height = 0.15625!
            Me.TextBox3.Left = 1.5625!
            Me.TextBox3.Name = "TextBox3"
            Me.TextBox3.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
            Me.TextBox3.Tag = "heading"
            Me.TextBox3.Text = "Job Number"
            Me.TextBox3.Top = 0!
            Me.TextBox3.Width = 0.9375!
            '
            'TextBox4
            '
            Me.TextBox4.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.TextBox4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox4.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.TextBox4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox4.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.TextBox4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox4.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.TextBox4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox4.Height = 0.15625!
            Me.TextBox4.Left = 6.9375!
            Me.TextBox4.Name = "TextBox4"
            Me.TextBox4.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
            Me.TextBox4.Tag = "heading"
            Me.TextBox4.Text = "PO Amount"
            Me.TextBox4.Top = 0!
            Me.TextBox4.Width = 0.8125!
            '
            'txtUniqueAutoNbr
            '
            Me.txtUniqueAutoNbr.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.txtUniqueAutoNbr.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtUniqueAutoNbr.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.txtUniqueAutoNbr.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtUniqueAutoNbr.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.txtUniqueAutoNbr.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtUniqueAutoNbr.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.txtUniqueAutoNbr.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtUniqueAutoNbr.Height = 0.15625!
            Me.txtUniqueAutoNbr.Left = 7.76!
            Me.txtUniqueAutoNbr.Name = "txtUniqueAutoNbr"
            Me.txtUniqueAutoNbr.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
            Me.txtUniqueAutoNbr.Tag = "heading"
            Me.txtUniqueAutoNbr.Text = "Unique Auto Number"
            Me.txtUniqueAutoNbr.Top = 0!
            Me.txtUniqueAutoNbr.Width = 1.079!
            '
            'PageFooter
            '
            Me.PageFooter.Height = 0.01041667!
            Me.PageFooter.Name = "PageFooter"
            '
            'GroupHeader1
            '
            Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox, Me.TextBox1, Me.lblVendor, Me.TextBox2, Me.txtCheckDate, Me.txtCheckNumber, Me.txtVendorName, Me.txtCheckAmount})
            Me.GroupHeader1.DataField = "PaymentKey"
            Me.GroupHeader1.Height = 0.2076389!
            Me.GroupHeader1.Name = "GroupHeader1"
            '
            'TextBox
            '
            Me.TextBox.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.TextBox.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.TextBox.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.TextBox.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.TextBox.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox.Height = 0.15625!
            Me.TextBox.Left = 0!
            Me.TextBox.Name = "TextBox"
            Me.TextBox.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
            Me.TextBox.Text = "Check Date"
            Me.TextBox.Top = 0!
            Me.TextBox.Width = 0.859375!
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
            Me.TextBox1.Left = 1.75!
            Me.TextBox1.Name = "TextBox1"
            Me.TextBox1.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
            Me.TextBox1.Text = "Check Number"
            Me.TextBox1.Top = 0!
            Me.TextBox1.Width = 0.8125!
            '
            'lblVendor
            '
            Me.lblVendor.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblVendor.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblVendor.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblVendor.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblVendor.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblVendor.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblVendor.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblVendor.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblVendor.Height = 0.15625!
            Me.lblVendor.Left = 3.5625!
            Me.lblVendor.Name = "lblVendor"
            Me.lblVendor.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
            Me.lblVendor.Text = "Vendor"
            Me.lblVendor.Top = 0!
            Me.lblVendor.Width = 1.302083!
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
            Me.TextBox2.Left = 6.1875!
            Me.TextBox2.Name = "TextBox2"
            Me.TextBox2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
            Me.TextBox2.Text = "Check Amount"
            Me.TextBox2.Top = 0!
            Me.TextBox2.Width = 0.8125!
            '
            'txtCheckDate
            '
            Me.txtCheckDate.DataField = "CheckDate"
            Me.txtCheckDate.Height = 0.125!
            Me.txtCheckDate.Left = 0.875!
            Me.txtCheckDate.Name = "txtCheckDate"
            Me.txtCheckDate.OutputFormat = resources.GetString("txtCheckDate.OutputFormat")
            Me.txtCheckDate.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
            Me.txtCheckDate.Text = Nothing
            Me.txtCheckDate.Top = 0!
            Me.txtCheckDate.Width = 0.859375!
            '
            'txtCheckNumber
            '
            Me.txtCheckNumber.DataField = "CheckNumber"
            Me.txtCheckNumber.Height = 0.125!
            Me.txtCheckNumber.Left = 2.5625!
            Me.txtCheckNumber.Name = "txtCheckNumber"
            Me.txtCheckNumber.OutputFormat = resources.GetString("txtCheckNumber.OutputFormat")
            Me.txtCheckNumber.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
            Me.txtCheckNumber.Text = Nothing
            Me.txtCheckNumber.Top = 0!
            Me.txtCheckNumber.Width = 1!
            '
            'txtVendorName
            '
            Me.txtVendorName.DataField = "VendorName"
            Me.txtVendorName.Height = 0.125!
            Me.txtVendorName.Left = 4.875!
            Me.txtVendorName.Name = "txtVendorName"
            Me.txtVendorName.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
            Me.txtVendorName.Text = Nothing
            Me.txtVendorName.Top = 0!
            Me.txtVendorName.Width = 1.317708!
            '
            'txtCheckAmount
            '
            Me.txtCheckAmount.DataField = "CheckAmount"
            Me.txtCheckAmount.Height = 0.125!
            Me.txtCheckAmount.Left = 7.0!
            Me.txtCheckAmount.Name = "txtCheckAmount"
            Me.txtCheckAmount.OutputFormat = resources.GetString("txtCheckAmount.OutputFormat")
            Me.txtCheckAmount.RightToLeft = True
            Me.txtCheckAmount.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
            Me.txtCheckAmount.Text = Nothing
            Me.txtCheckAmount.Top = 0!
            Me.txtCheckAmount.Width = 0.8177083!
            '
            'GroupFooter1
            '
            Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Line1})
            Me.GroupFooter1.Height = 0.04166667!
            Me.GroupFooter1.Name = "GroupFooter1"
            '
            'Line1
            '
            Me.Line1.Height = 0!
            Me.Line1.Left = 0!
            Me.Line1.LineColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(211, Byte), Integer), CType(CType(211, Byte), Integer))
            Me.Line1.LineWeight = 1!
            Me.Line1.Name = "Line1"
            Me.Line1.Top = 0!
            Me.Line1.Width = 7.75!
            Me.Line1.X1 = 0!
            Me.Line1.X2 = 7.75!
            Me.Line1.Y1 = 0!
            Me.Line1.Y2 = 0!
            '
            'rptAPExceptions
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
            Me.PrintWidth = 10.02083!
            Me.Sections.Add(Me.ReportHeader)
            Me.Sections.Add(Me.PageHeader)
            Me.Sections.Add(Me.GroupHeader1)
            Me.Sections.Add(Me.Detail)
            Me.Sections.Add(Me.GroupFooter1)
            Me.Sections.Add(Me.PageFooter)
            Me.Sections.Add(Me.ReportFooter)
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bo" &
            "ld; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weig" &
            "ht: bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bo" &
            "ld; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
            CType(Me.txtPODate, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtPONumber, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtInvoiceNum, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtInvoiceDate1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtInvoiceAmount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtTotalInvoiced, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtIssuedBy, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtJobNumber, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtPOAmount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.nbrUniqueAutoNbr, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGTNetAmountInvoiced, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field55, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGTNetAmount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGTAccruedBalance, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblTotalInvoiced, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblPODate, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblInvoiceDate, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblOrderNumber, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblInvoiceNumber, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblInvoiceAmount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblPOIssuedBy, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtUniqueAutoNbr, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblVendor, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtCheckDate, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtCheckNumber, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtVendorName, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtCheckAmount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
        End Sub

        ''' <summary>
        ''' Raised once for each detail row before that row is rendered. The body is empty, so each
        ''' row prints exactly as its data fields are bound.
        ''' </summary>
        Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format

        End Sub

        ''' <summary>
        ''' Raised once before the first section is formatted, so the title and column visibility
        ''' set here apply to every page of the run.
        ''' </summary>
        Private Sub rptAPExceptions_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart

            ' The title string holds key 35809 and the English fallback text between the bars.
            setLayout(Me, localize("|35809|AP Exceptions Report|"), 1, "", 1, , "")

            ' Both the voucher header and its detail field are switched together, so the column
            ' and its heading always appear or vanish as a pair.
            txtUniqueAutoNbr.Visible = AutoNbrVisible
            nbrUniqueAutoNbr.Visible = AutoNbrVisible

        End Sub
    End Class

End Namespace
