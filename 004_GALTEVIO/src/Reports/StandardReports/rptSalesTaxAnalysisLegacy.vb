' Lays out invoice-level sales tax lines in an ActiveReports section report, where the designer
' binds most columns and sums, and event handlers fill the text computed at run time. ReportStart
' runs once before any record and turns the caller's public settings into headings, visibility of
' the Type group and the optional summary subreport. For each record, FetchData stores the tax
' code heading in sName. GroupHeader1_Format copies that heading into the group header and sets
' the piggy-back label. Detail_Format builds the invoice number text. sName is the only state that
' two handlers share.
Imports WJFramework
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.SectionReportModel
Imports System.Drawing.Printing

Namespace Reports.StandardReports
''' <summary>
''' Sales tax report grouped by SalesTaxID and then by Type, with subtotals per group and grand
''' totals in the report footer. Callers set the public fields before the report runs, because
''' ReportStart reads them once.
''' </summary>
Public Class rptSalesTaxAnalysisLegacy
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    ''' <summary>
    ''' Written by FetchData for every record and read only by GroupHeader1_Format, so its value at
    ''' the moment a group header formats is the one that prints.
    ''' </summary>
    Dim sName As String
    ''' <summary>
    ''' localize runs once, as the instance is constructed, so this default uses the language in
    ''' effect at that time.
    ''' </summary>
    Public clientText As String = localize("|36069|Client|")
    ''' <summary>
    ''' Only the sum of iShowCollected and iShowPaid is read, in ReportStart. With 0+0 or 1+1 the
    ''' Type sections stay visible.
    ''' </summary>
    Public iShowCollected As Integer = 0
    Public iShowPaid As Integer = 0
    Public iPaidOnly As Integer = 0
    ''' <summary>
    ''' Placed in the report footer below the grand totals. ReportStart either gives it a summary
    ''' report or hides it.
    ''' </summary>
    Friend WithEvents SubReport1 As GrapeCity.ActiveReports.SectionReportModel.SubReport
    ''' <summary>
    ''' Only Count is checked here. The view's columns have to suit rptSalesTaxAnalysisSummary,
    ''' which receives the view as its datasource.
    ''' </summary>
    Public dvTaxSummary As DataView
    ''' <summary>
    ''' This is read twice: in ReportStart for the heading, and in Detail_Format for each row. It
    ''' must be set before the report runs.
    ''' </summary>
    Public AutoNbrVisible As Boolean

    ''' <summary>
    ''' InitializeComponent creates the controls that the loadLanguage table names by key, so it is
    ''' called first.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' Each control name has an entry here. The S_ entries share their string keys with the
        ' localize calls in this class.
        loadLanguage("{'txtType':{},'txtCollectedPaid':{},'S_36072':{'text':'/Vendor','DE':'/Vendor','stringKey':36072,'ES':'/Proveedor','FR':'/Vendeur'},'S_36073':{'text':'Unique Auto Number','DE':'Eindeutige Autonummer','stringKey':36073,'ES':'Número automático único','FR':'Numéro automatique unique'},'S_36070':{'text':'Piggy back tax','DE':'Piggy-Back-Steuer','stringKey':36070,'ES':'Impuesto de espalda de cerdito','FR':'Piggy retour de l’impôt'},'S_36071':{'text':'Sales Tax Analysis','DE':'Mehrwertsteueranalyse','stringKey':36071,'ES':'Análisis del impuesto sobre las ventas','FR':'Analyse de la taxe de vente'},'txtAccountName':{},'txtRFPaidCollected':{},'txtTaxablePlusTax':{},'TextBox7':{},'txtGF1TaxableAmount':{},'TextBox143':{'FR':'Recueilli/payé','stringKey':34711,'text':'Collected/Paid','ES':'Recopilado/Pagado','DE':'Gesammelt/Bezahlt'},'TextBox19':{},'txtPeriodAmount':{},'TextBox1':{'FR':'Ventes imposables','stringKey':34712,'text':'Taxable Sales','ES':'Ventas imponibles','DE':'Steuerpflichtige Verkäufe'},'S_34714':{'text':'Inv. Number','DE':'Inv. Zahl','stringKey':34714,'ES':'Número Inv.','FR':'Inv. Numéro'},'TextBox144':{'FR':'Amt collectionnable','stringKey':34713,'text':'Collectable Amt','ES':'Amt coleccionable','DE':'Sammelamt'},'txtInvNbr':{'FR':'Inv. Numéro','stringKey':34714,'text':'Inv. Number','ES':'Número Inv.','DE':'Inv. Zahl'},'TextBox':{'FR':'Impôt sur l’impôt plus imposable','stringKey':34715,'text':'Taxable Plus Tax','ES':'Impuesto sin impuestos más','DE':'Steuerpflichtige Plus-Steuer'},'Field38':{'FR':'Total des factures','stringKey':34716,'text':'Invoice Total','ES':'Total de facturas','DE':'Rechnungssumme'},'txtDatePrinted':{},'TextBox6':{},'TextBox18':{'FR':'Totaux  ','stringKey':34710,'text':'Totals  ','ES':'Totales  ','DE':'Summen  '},'txtGF2TaxableAmount':{},'txtSalesTaxName':{},'txtGF1SalesTaxAmount':{},'txtGF1PaidCollected':{},'TextBox20':{'FR':'Taux d’imposition:','stringKey':34717,'text':'Tax Rate:','ES':'Tasa impositiva:','DE':'Steuersatz:'},'txtRFInvoiceTotalAmount':{},'txtGF2InvoiceTotalAmount':{},'nbrInvNbr':{},'txtGF2PaidCollected':{},'txtRFTaxableAmount':{},'txtGF2CollectableAmt':{},'txtGF1InvoiceTotalAmount':{},'txtPiggyBack':{},'txtRFTaxablePlusTax':{},'txtSalesTaxAmount':{},'txtCollectableAmt':{},'txtRFSalesTaxAmount':{},'txtGF1TaxablePlusTax':{},'S_36069':{'text':'Client','DE':'Kunde','stringKey':36069,'ES':'Cliente','FR':'Client'},'txtGF1CollectableAmt':{},'txtGF2TaxablePlusTax':{},'txtClientVendor':{'FR':'Client / Vendeur','stringKey':34718,'text':'Client / Vendor','ES':'Cliente / Proveedor','DE':'Kunde / Lieferant'},'txtGF2SalesTaxAmount':{},'Field61':{'FR':'Montant fiscal','stringKey':34719,'text':'Tax Amount','ES':'Importe del impuesto','DE':'Steuerbetrag'},'txtRFCollectableAmt':{},'Field62':{'FR':'Date','stringKey':34720,'text':'Date','ES':'Fecha','DE':'Datum'}}")
    End Sub

    ''' <summary>
    ''' Runs for every record, not only the first of a group, so sName always holds the latest
    ''' fetched row.
    ''' </summary>
    Private Sub rptSalesTaxAnalysis_FetchData(ByVal sender As Object, ByVal eArgs As GrapeCity.ActiveReports.SectionReport.FetchEventArgs) Handles Me.FetchData
        ' FetchData runs before the group header formats, so the header shows this text for the
        ' first row of each SalesTaxID group, e.g. "GST - Goods and Services".
        sName = m.OverrideNull(Me.Fields("SalesTaxID").Value) & " - " & m.OverrideNull(Me.Fields("SalesTaxName").Value)
    End Sub

    ''' <summary>
    ''' Fires once for each SalesTaxID value, because GroupHeader1 is bound to that field. Both the
    ''' heading and the piggy-back label come from the row that is current at that point.
    ''' </summary>
    Private Sub GroupHeader1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader1.Format
        txtSalesTaxName.Text = sName
        ' Only a value of exactly 1 shows the label. Any other value clears it, so a previous
        ' group's label never carries over.
        If m.OverrideNull(Me.Fields("PiggyBackTax").Value, 0) = 1 Then
            txtPiggyBack.Text = localize("|36070|Piggy back tax|")
        Else
            txtPiggyBack.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Text assigned here replaces whatever txtClientVendor and txtInvNbr held from the designer or
    ''' from loadLanguage.
    ''' </summary>
    Private Sub rptSalesTaxAnalysisLegacy_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        Me.setLayout(Me, localize("|36071|Sales Tax Analysis|"), 1)

        ' A sum of 1 means one flag is 1 and the other is 0, e.g. collected only. With a single
        ' type, each Type subtotal would repeat its tax-code subtotal, so the Type header and
        ' footer are hidden.
        If iShowCollected + iShowPaid = 1 Then
            ' The header and footer are hidden together so that no Type subtotal row is printed
            ' without its heading. For example, iShowCollected=1 and iShowPaid=0 give 1 and hide
            ' both, while 1 and 1 give 2 and keep them.
            Me.GroupHeader2.Visible = False
            Me.GroupFooter2.Visible = False
        End If

        ' clientText is public, so a caller can replace "Client" before the report starts. The
        ' "/Vendor" suffix is always appended.
        txtClientVendor.Value = clientText & localize("|36072|/Vendor|")
        ' The heading is reset to the base label first, so the optional suffix below is added to a
        ' known value.
        txtInvNbr.Text = localize("|34714|Inv. Number|")

        If AutoNbrVisible Then
            ' This adds a second heading line to match the " / VoucherID" suffix that
            ' Detail_Format adds to each row.
            txtInvNbr.Text = txtInvNbr.Text & " /" + vbCrLf + localize("|36073|Unique Auto Number|")
        End If

        ' The summary subreport is attached only when the view has rows. It is hidden when the
        ' view is Nothing or empty, so the report footer shows just the grand totals.
        If Not dvTaxSummary Is Nothing Then
            ' Count is read only inside the Nothing check, so an unset view never has a member
            ' called on it.
            If dvTaxSummary.Count > 0 Then
                ' Declared As Object, so the datasource assignment is resolved by late binding at
                ' run time. A misspelled member fails only when the report runs.
                Dim oRpt As Object = New rptSalesTaxAnalysisSummary
                oRpt.datasource = dvTaxSummary
                Me.SubReport1.Report = oRpt
            Else
                SubReport1.Visible = False
            End If
        Else
            SubReport1.Visible = False

        End If

    End Sub

    ''' <summary>
    ''' nbrInvNbr has no DataField, so this handler is its only source of text. Because it is set
    ''' fresh for each row, one row's voucher suffix never carries into the next.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        nbrInvNbr.Text = m.OverrideNull(Me.Fields("InvoiceNumber").Value)
        ' Rows with an empty VoucherID keep the plain invoice number, e.g. "1001". A row with
        ' voucher 57 shows "1001 / 57".
        If AutoNbrVisible And m.OverrideNull(Me.Fields("VoucherID").Value) <> "" Then
            nbrInvNbr.Text = nbrInvNbr.Text + " / " + m.OverrideNull(Me.Fields("VoucherID").Value)
        End If
    End Sub

#Region " Designer Generated Code "

    'Required by the Active Report Designer
    'DO NOT MODIFY THE CODE WITHIN THIS SECTION
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptSalesTaxAnalysisLegacy))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtAccountName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPeriodAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.nbrInvNbr = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtSalesTaxAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCollectableAmt = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCollectedPaid = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTaxablePlusTax = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.txtRFInvoiceTotalAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtRFTaxableAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtRFSalesTaxAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox18 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtRFCollectableAmt = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtRFPaidCollected = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtRFTaxablePlusTax = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.SubReport1 = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Field38 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field61 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field62 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtInvNbr = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtClientVendor = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox143 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox144 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtSalesTaxName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox19 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPiggyBack = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtGF1InvoiceTotalAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF1TaxableAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF1SalesTaxAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF1PaidCollected = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF1CollectableAmt = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF1TaxablePlusTax = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtType = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtGF2InvoiceTotalAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF2TaxableAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF2SalesTaxAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF2CollectableAmt = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF2PaidCollected = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF2TaxablePlusTax = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtAccountName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPeriodAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nbrInvNbr, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTaxAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCollectableAmt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCollectedPaid, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTaxablePlusTax, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRFInvoiceTotalAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRFTaxableAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRFSalesTaxAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRFCollectableAmt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRFPaidCollected, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtRFTaxablePlusTax, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field38, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field61, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field62, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtInvNbr, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClientVendor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox143, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox144, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSalesTaxName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPiggyBack, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1InvoiceTotalAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1TaxableAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1SalesTaxAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1PaidCollected, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1CollectableAmt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1TaxablePlusTax, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2InvoiceTotalAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2TaxableAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2SalesTaxAmount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2CollectableAmt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2PaidCollected, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2TaxablePlusTax, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtAccountName, Me.txtPeriodAmount, Me.nbrInvNbr, Me.TextBox6, Me.TextBox7, Me.txtSalesTaxAmount, Me.txtCollectableAmt, Me.txtCollectedPaid, Me.txtTaxablePlusTax})
        Me.Detail.Height = 0.1763889!
        Me.Detail.Name = "Detail"
        '
        'txtAccountName
        '
        Me.txtAccountName.DataField = "InvoiceDate"
        Me.txtAccountName.Height = 0.156!
        Me.txtAccountName.Left = 0.05170799!
        Me.txtAccountName.Name = "txtAccountName"
        Me.txtAccountName.OutputFormat = "d"
        Me.txtAccountName.Style = "font-size: 8pt; text-align: center; vertical-align: middle; white-space: nowrap; " &
    "ddo-char-set: 1"
        Me.txtAccountName.Tag = "detail"
        Me.txtAccountName.Text = Nothing
        Me.txtAccountName.Top = 0.0!
        Me.txtAccountName.Width = 0.6875!
        '
        'txtPeriodAmount
        '
        Me.txtPeriodAmount.DataField = "InvoiceTotalAmount"
        Me.txtPeriodAmount.Height = 0.15625!
        Me.txtPeriodAmount.Left = 4.4375!
        Me.txtPeriodAmount.Name = "txtPeriodAmount"
        Me.txtPeriodAmount.OutputFormat = "n"
        Me.txtPeriodAmount.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtPeriodAmount.Tag = "detail"
        Me.txtPeriodAmount.Text = Nothing
        Me.txtPeriodAmount.Top = 0.0!
        Me.txtPeriodAmount.Width = 0.875!
        '
        'nbrInvNbr
        '
        Me.nbrInvNbr.Height = 0.156!
        Me.nbrInvNbr.Left = 0.7392076!
        Me.nbrInvNbr.Name = "nbrInvNbr"
        Me.nbrInvNbr.Style = "font-size: 8pt; text-align: left; vertical-align: middle; white-space: inherit; d" &
    "do-char-set: 1"
        Me.nbrInvNbr.Tag = "detail"
        Me.nbrInvNbr.Text = Nothing
        Me.nbrInvNbr.Top = 0.0!
        Me.nbrInvNbr.Width = 1.141!
        '
        'TextBox6
        '
        Me.TextBox6.DataField = "CompanyName"
        Me.TextBox6.Height = 0.15625!
        Me.TextBox6.Left = 1.875!
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Style = "font-size: 8pt; text-align: left; vertical-align: middle; white-space: nowrap; dd" &
    "o-char-set: 1"
        Me.TextBox6.Tag = "detail"
        Me.TextBox6.Text = Nothing
        Me.TextBox6.Top = 0.0!
        Me.TextBox6.Width = 2.5625!
        '
        'TextBox7
        '
        Me.TextBox7.DataField = "TaxableAmount"
        Me.TextBox7.Height = 0.156!
        Me.TextBox7.Left = 5.3125!
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.OutputFormat = "n"
        Me.TextBox7.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: nowrap; dd" &
    "o-char-set: 1"
        Me.TextBox7.Tag = "detail"
        Me.TextBox7.Text = Nothing
        Me.TextBox7.Top = 0.0!
        Me.TextBox7.Width = 0.875!
        '
        'txtSalesTaxAmount
        '
        Me.txtSalesTaxAmount.DataField = "SalesTaxAmount"
        Me.txtSalesTaxAmount.Height = 0.156!
        Me.txtSalesTaxAmount.Left = 6.1875!
        Me.txtSalesTaxAmount.Name = "txtSalesTaxAmount"
        Me.txtSalesTaxAmount.OutputFormat = "n"
        Me.txtSalesTaxAmount.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: nowrap; dd" &
    "o-char-set: 1"
        Me.txtSalesTaxAmount.Tag = "detail"
        Me.txtSalesTaxAmount.Text = Nothing
        Me.txtSalesTaxAmount.Top = 0.0!
        Me.txtSalesTaxAmount.Width = 0.875!
        '
        'txtCollectableAmt
        '
        Me.txtCollectableAmt.DataField = "CollectableAmount"
        Me.txtCollectableAmt.Height = 0.156!
        Me.txtCollectableAmt.Left = 7.9375!
        Me.txtCollectableAmt.Name = "txtCollectableAmt"
        Me.txtCollectableAmt.OutputFormat = "n"
        Me.txtCollectableAmt.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: nowrap; dd" &
    "o-char-set: 1"
        Me.txtCollectableAmt.Tag = "detail"
        Me.txtCollectableAmt.Text = Nothing
        Me.txtCollectableAmt.Top = 0.0!
        Me.txtCollectableAmt.Width = 0.9375!
        '
        'txtCollectedPaid
        '
        Me.txtCollectedPaid.DataField = "PaidCollected"
        Me.txtCollectedPaid.Height = 0.156!
        Me.txtCollectedPaid.Left = 7.0625!
        Me.txtCollectedPaid.Name = "txtCollectedPaid"
        Me.txtCollectedPaid.OutputFormat = "n"
        Me.txtCollectedPaid.Style = "font-size: 8pt; text-align: right"
        Me.txtCollectedPaid.Tag = "detail"
        Me.txtCollectedPaid.Text = Nothing
        Me.txtCollectedPaid.Top = 0.0!
        Me.txtCollectedPaid.Width = 0.875!
        '
        'txtTaxablePlusTax
        '
        Me.txtTaxablePlusTax.DataField = "TaxablePlusTax"
        Me.txtTaxablePlusTax.Height = 0.156!
        Me.txtTaxablePlusTax.Left = 8.875!
        Me.txtTaxablePlusTax.Name = "txtTaxablePlusTax"
        Me.txtTaxablePlusTax.OutputFormat = "n"
        Me.txtTaxablePlusTax.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: nowrap; dd" &
    "o-char-set: 1"
        Me.txtTaxablePlusTax.Tag = "detail"
        Me.txtTaxablePlusTax.Text = Nothing
        Me.txtTaxablePlusTax.Top = 0.0!
        Me.txtTaxablePlusTax.Width = 1.0625!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtRFInvoiceTotalAmount, Me.txtRFTaxableAmount, Me.txtRFSalesTaxAmount, Me.TextBox18, Me.txtRFCollectableAmt, Me.txtRFPaidCollected, Me.txtRFTaxablePlusTax, Me.SubReport1})
        Me.ReportFooter.Height = 0.90625!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'txtRFInvoiceTotalAmount
        '
        Me.txtRFInvoiceTotalAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtRFInvoiceTotalAmount.DataField = "InvoiceTotalAmount"
        Me.txtRFInvoiceTotalAmount.Height = 0.1875!
        Me.txtRFInvoiceTotalAmount.Left = 4.4375!
        Me.txtRFInvoiceTotalAmount.Name = "txtRFInvoiceTotalAmount"
        Me.txtRFInvoiceTotalAmount.OutputFormat = "n"
        Me.txtRFInvoiceTotalAmount.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtRFInvoiceTotalAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtRFInvoiceTotalAmount.Text = Nothing
        Me.txtRFInvoiceTotalAmount.Top = 0.04166662!
        Me.txtRFInvoiceTotalAmount.Width = 0.875!
        '
        'txtRFTaxableAmount
        '
        Me.txtRFTaxableAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtRFTaxableAmount.DataField = "TaxableAmount"
        Me.txtRFTaxableAmount.Height = 0.18725!
        Me.txtRFTaxableAmount.Left = 5.3125!
        Me.txtRFTaxableAmount.Name = "txtRFTaxableAmount"
        Me.txtRFTaxableAmount.OutputFormat = "n"
        Me.txtRFTaxableAmount.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: nowrap; dd" &
    "o-char-set: 1"
        Me.txtRFTaxableAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtRFTaxableAmount.Text = Nothing
        Me.txtRFTaxableAmount.Top = 0.041!
        Me.txtRFTaxableAmount.Width = 0.875!
        '
        'txtRFSalesTaxAmount
        '
        Me.txtRFSalesTaxAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtRFSalesTaxAmount.DataField = "SalesTaxAmount"
        Me.txtRFSalesTaxAmount.Height = 0.18725!
        Me.txtRFSalesTaxAmount.Left = 6.1875!
        Me.txtRFSalesTaxAmount.Name = "txtRFSalesTaxAmount"
        Me.txtRFSalesTaxAmount.OutputFormat = "n"
        Me.txtRFSalesTaxAmount.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: nowrap; dd" &
    "o-char-set: 1"
        Me.txtRFSalesTaxAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtRFSalesTaxAmount.Text = Nothing
        Me.txtRFSalesTaxAmount.Top = 0.041!
        Me.txtRFSalesTaxAmount.Width = 0.875!
        '
        'TextBox18
        '
        Me.TextBox18.Height = 0.15625!
        Me.TextBox18.Left = 1.875!
        Me.TextBox18.Name = "TextBox18"
        Me.TextBox18.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: right; vertical-align" &
    ": middle; ddo-char-set: 1"
        Me.TextBox18.Text = "Totals  "
        Me.TextBox18.Top = 0.0625!
        Me.TextBox18.Width = 2.5625!
        '
        'txtRFCollectableAmt
        '
        Me.txtRFCollectableAmt.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtRFCollectableAmt.DataField = "CollectableAmount"
        Me.txtRFCollectableAmt.Height = 0.18725!
        Me.txtRFCollectableAmt.Left = 7.9375!
        Me.txtRFCollectableAmt.Name = "txtRFCollectableAmt"
        Me.txtRFCollectableAmt.OutputFormat = "n"
        Me.txtRFCollectableAmt.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: nowrap; dd" &
    "o-char-set: 1"
        Me.txtRFCollectableAmt.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtRFCollectableAmt.Text = Nothing
        Me.txtRFCollectableAmt.Top = 0.041!
        Me.txtRFCollectableAmt.Width = 0.9375!
        '
        'txtRFPaidCollected
        '
        Me.txtRFPaidCollected.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtRFPaidCollected.DataField = "PaidCollected"
        Me.txtRFPaidCollected.Height = 0.18725!
        Me.txtRFPaidCollected.Left = 7.0625!
        Me.txtRFPaidCollected.Name = "txtRFPaidCollected"
        Me.txtRFPaidCollected.OutputFormat = "n"
        Me.txtRFPaidCollected.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: nowrap; dd" &
    "o-char-set: 1"
        Me.txtRFPaidCollected.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtRFPaidCollected.Text = Nothing
        Me.txtRFPaidCollected.Top = 0.042!
        Me.txtRFPaidCollected.Width = 0.875!
        '
        'txtRFTaxablePlusTax
        '
        Me.txtRFTaxablePlusTax.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtRFTaxablePlusTax.DataField = "TaxablePlusTax"
        Me.txtRFTaxablePlusTax.Height = 0.18725!
        Me.txtRFTaxablePlusTax.Left = 8.875!
        Me.txtRFTaxablePlusTax.Name = "txtRFTaxablePlusTax"
        Me.txtRFTaxablePlusTax.OutputFormat = "n"
        Me.txtRFTaxablePlusTax.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: nowrap; dd" &
    "o-char-set: 1"
        Me.txtRFTaxablePlusTax.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtRFTaxablePlusTax.Text = Nothing
        Me.txtRFTaxablePlusTax.Top = 0.041!
        Me.txtRFTaxablePlusTax.Width = 1.0625!
        '
        'SubReport1
        '
        Me.SubReport1.CloseBorder = False
        Me.SubReport1.Height = 0.125!
        Me.SubReport1.Left = 0.4375!
        Me.SubReport1.Name = "SubReport1"
        Me.SubReport1.Report = Nothing
        Me.SubReport1.ReportName = "SubReport1"
        Me.SubReport1.Top = 0.5625!
        Me.SubReport1.Width = 9.0!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field38, Me.Field61, Me.Field62, Me.TextBox1, Me.txtInvNbr, Me.txtClientVendor, Me.TextBox143, Me.TextBox144, Me.TextBox})
        Me.PageHeader.Height = 0.2395833!
        Me.PageHeader.Name = "PageHeader"
        '
        'Field38
        '
        Me.Field38.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field38.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field38.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field38.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field38.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field38.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field38.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field38.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field38.Height = 0.15625!
        Me.Field38.Left = 4.4375!
        Me.Field38.Name = "Field38"
        Me.Field38.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.Field38.Tag = "heading"
        Me.Field38.Text = "Invoice Total"
        Me.Field38.Top = 0.0625!
        Me.Field38.Width = 0.875!
        '
        'Field61
        '
        Me.Field61.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field61.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field61.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field61.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field61.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field61.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field61.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field61.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field61.Height = 0.15625!
        Me.Field61.Left = 6.1875!
        Me.Field61.Name = "Field61"
        Me.Field61.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.Field61.Tag = "heading"
        Me.Field61.Text = "Tax Amount"
        Me.Field61.Top = 0.0625!
        Me.Field61.Width = 0.875!
        '
        'Field62
        '
        Me.Field62.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field62.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field62.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field62.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field62.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field62.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field62.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field62.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field62.Height = 0.15625!
        Me.Field62.Left = 0.05170799!
        Me.Field62.Name = "Field62"
        Me.Field62.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.Field62.Tag = "heading"
        Me.Field62.Text = "Inv. Date"
        Me.Field62.Top = 0.0625!
        Me.Field62.Width = 0.6875!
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
        Me.TextBox1.Left = 5.3125!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox1.Tag = "heading"
        Me.TextBox1.Text = "Taxable Sales"
        Me.TextBox1.Top = 0.0625!
        Me.TextBox1.Width = 0.875!
        '
        'txtInvNbr
        '
        Me.txtInvNbr.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtInvNbr.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtInvNbr.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtInvNbr.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtInvNbr.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtInvNbr.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtInvNbr.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtInvNbr.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtInvNbr.Height = 0.15625!
        Me.txtInvNbr.Left = 0.7392076!
        Me.txtInvNbr.Name = "txtInvNbr"
        Me.txtInvNbr.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.txtInvNbr.Tag = "heading"
        Me.txtInvNbr.Text = "Inv. Number"
        Me.txtInvNbr.Top = 0.0625!
        Me.txtInvNbr.Width = 1.141!
        '
        'txtClientVendor
        '
        Me.txtClientVendor.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtClientVendor.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtClientVendor.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtClientVendor.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtClientVendor.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtClientVendor.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtClientVendor.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtClientVendor.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtClientVendor.Height = 0.15625!
        Me.txtClientVendor.Left = 1.875!
        Me.txtClientVendor.Name = "txtClientVendor"
        Me.txtClientVendor.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.txtClientVendor.Tag = "heading"
        Me.txtClientVendor.Text = "Client / Vendor"
        Me.txtClientVendor.Top = 0.0625!
        Me.txtClientVendor.Width = 2.5625!
        '
        'TextBox143
        '
        Me.TextBox143.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox143.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox143.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox143.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox143.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox143.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox143.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox143.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox143.Height = 0.15625!
        Me.TextBox143.Left = 7.0625!
        Me.TextBox143.Name = "TextBox143"
        Me.TextBox143.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox143.Tag = "heading"
        Me.TextBox143.Text = "Collected/Paid"
        Me.TextBox143.Top = 0.0625!
        Me.TextBox143.Width = 0.875!
        '
        'TextBox144
        '
        Me.TextBox144.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox144.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox144.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox144.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox144.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox144.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox144.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox144.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox144.Height = 0.15625!
        Me.TextBox144.Left = 7.9375!
        Me.TextBox144.Name = "TextBox144"
        Me.TextBox144.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox144.Tag = "heading"
        Me.TextBox144.Text = "Collectable Amt"
        Me.TextBox144.Top = 0.0625!
        Me.TextBox144.Width = 0.9375!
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
        Me.TextBox.Left = 8.875!
        Me.TextBox.Name = "TextBox"
        Me.TextBox.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox.Tag = "heading"
        Me.TextBox.Text = "Taxable Plus Tax"
        Me.TextBox.Top = 0.0625!
        Me.TextBox.Width = 1.0625!
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtDatePrinted})
        Me.PageFooter.Height = 0.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'txtDatePrinted
        '
        Me.txtDatePrinted.Height = 0.125!
        Me.txtDatePrinted.Left = 8.203125!
        Me.txtDatePrinted.Name = "txtDatePrinted"
        Me.txtDatePrinted.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtDatePrinted.Text = Nothing
        Me.txtDatePrinted.Top = 0.0625!
        Me.txtDatePrinted.Width = 2.1875!
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtSalesTaxName, Me.TextBox19, Me.TextBox20, Me.txtPiggyBack})
        Me.GroupHeader1.DataField = "SalesTaxID"
        Me.GroupHeader1.Height = 0.1979167!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'txtSalesTaxName
        '
        Me.txtSalesTaxName.Height = 0.15625!
        Me.txtSalesTaxName.Left = 0.0!
        Me.txtSalesTaxName.Name = "txtSalesTaxName"
        Me.txtSalesTaxName.Style = "font-size: 8pt; font-weight: bold; text-align: left; vertical-align: middle; whit" &
    "e-space: nowrap; ddo-char-set: 1"
        Me.txtSalesTaxName.Text = Nothing
        Me.txtSalesTaxName.Top = 0.0!
        Me.txtSalesTaxName.Width = 4.4375!
        '
        'TextBox19
        '
        Me.TextBox19.DataField = "TaxRate"
        Me.TextBox19.Height = 0.156!
        Me.TextBox19.Left = 7.9375!
        Me.TextBox19.Name = "TextBox19"
        Me.TextBox19.OutputFormat = "#,##0.000"
        Me.TextBox19.Style = "font-size: 8pt; font-weight: bold; text-align: left; vertical-align: middle; whit" &
    "e-space: nowrap; ddo-char-set: 1"
        Me.TextBox19.Text = Nothing
        Me.TextBox19.Top = 0.0!
        Me.TextBox19.Width = 0.9375!
        '
        'TextBox20
        '
        Me.TextBox20.Height = 0.15625!
        Me.TextBox20.Left = 7.0625!
        Me.TextBox20.Name = "TextBox20"
        Me.TextBox20.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: right; vertical-align" &
    ": middle; ddo-char-set: 1"
        Me.TextBox20.Text = "Tax Rate:"
        Me.TextBox20.Top = 0.0!
        Me.TextBox20.Width = 0.875!
        '
        'txtPiggyBack
        '
        Me.txtPiggyBack.Height = 0.15625!
        Me.txtPiggyBack.Left = 8.875!
        Me.txtPiggyBack.Name = "txtPiggyBack"
        Me.txtPiggyBack.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: right; vertical-align" &
    ": middle; ddo-char-set: 1"
        Me.txtPiggyBack.Text = Nothing
        Me.txtPiggyBack.Top = 0.0!
        Me.txtPiggyBack.Width = 1.0625!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGF1InvoiceTotalAmount, Me.txtGF1TaxableAmount, Me.txtGF1SalesTaxAmount, Me.txtGF1PaidCollected, Me.txtGF1CollectableAmt, Me.txtGF1TaxablePlusTax})
        Me.GroupFooter1.Height = 0.28125!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'txtGF1InvoiceTotalAmount
        '
        Me.txtGF1InvoiceTotalAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF1InvoiceTotalAmount.DataField = "InvoiceTotalAmount"
        Me.txtGF1InvoiceTotalAmount.Height = 0.1979167!
        Me.txtGF1InvoiceTotalAmount.Left = 4.4375!
        Me.txtGF1InvoiceTotalAmount.Name = "txtGF1InvoiceTotalAmount"
        Me.txtGF1InvoiceTotalAmount.OutputFormat = "n"
        Me.txtGF1InvoiceTotalAmount.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtGF1InvoiceTotalAmount.SummaryGroup = "GroupHeader1"
        Me.txtGF1InvoiceTotalAmount.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtGF1InvoiceTotalAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF1InvoiceTotalAmount.Text = Nothing
        Me.txtGF1InvoiceTotalAmount.Top = 0.02083331!
        Me.txtGF1InvoiceTotalAmount.Width = 0.875!
        '
        'txtGF1TaxableAmount
        '
        Me.txtGF1TaxableAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF1TaxableAmount.DataField = "TaxableAmount"
        Me.txtGF1TaxableAmount.Height = 0.198!
        Me.txtGF1TaxableAmount.Left = 5.3125!
        Me.txtGF1TaxableAmount.Name = "txtGF1TaxableAmount"
        Me.txtGF1TaxableAmount.OutputFormat = "n"
        Me.txtGF1TaxableAmount.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: nowrap; dd" &
    "o-char-set: 1"
        Me.txtGF1TaxableAmount.SummaryGroup = "GroupHeader1"
        Me.txtGF1TaxableAmount.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtGF1TaxableAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF1TaxableAmount.Text = Nothing
        Me.txtGF1TaxableAmount.Top = 0.021!
        Me.txtGF1TaxableAmount.Width = 0.875!
        '
        'txtGF1SalesTaxAmount
        '
        Me.txtGF1SalesTaxAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF1SalesTaxAmount.DataField = "SalesTaxAmount"
        Me.txtGF1SalesTaxAmount.Height = 0.198!
        Me.txtGF1SalesTaxAmount.Left = 6.1875!
        Me.txtGF1SalesTaxAmount.Name = "txtGF1SalesTaxAmount"
        Me.txtGF1SalesTaxAmount.OutputFormat = "n"
        Me.txtGF1SalesTaxAmount.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: nowrap; dd" &
    "o-char-set: 1"
        Me.txtGF1SalesTaxAmount.SummaryGroup = "GroupHeader1"
        Me.txtGF1SalesTaxAmount.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtGF1SalesTaxAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF1SalesTaxAmount.Text = Nothing
        Me.txtGF1SalesTaxAmount.Top = 0.021!
        Me.txtGF1SalesTaxAmount.Width = 0.875!
        '
        'txtGF1PaidCollected
        '
        Me.txtGF1PaidCollected.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF1PaidCollected.DataField = "PaidCollected"
        Me.txtGF1PaidCollected.Height = 0.198!
        Me.txtGF1PaidCollected.Left = 7.0625!
        Me.txtGF1PaidCollected.Name = "txtGF1PaidCollected"
        Me.txtGF1PaidCollected.OutputFormat = "n"
        Me.txtGF1PaidCollected.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: nowrap; dd" &
    "o-char-set: 1"
        Me.txtGF1PaidCollected.SummaryGroup = "GroupHeader1"
        Me.txtGF1PaidCollected.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtGF1PaidCollected.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF1PaidCollected.Text = Nothing
        Me.txtGF1PaidCollected.Top = 0.021!
        Me.txtGF1PaidCollected.Width = 0.875!
        '
        'txtGF1CollectableAmt
        '
        Me.txtGF1CollectableAmt.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF1CollectableAmt.DataField = "CollectableAmount"
        Me.txtGF1CollectableAmt.Height = 0.198!
        Me.txtGF1CollectableAmt.Left = 7.9375!
        Me.txtGF1CollectableAmt.Name = "txtGF1CollectableAmt"
        Me.txtGF1CollectableAmt.OutputFormat = "n"
        Me.txtGF1CollectableAmt.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: nowrap; dd" &
    "o-char-set: 1"
        Me.txtGF1CollectableAmt.SummaryGroup = "GroupHeader1"
        Me.txtGF1CollectableAmt.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtGF1CollectableAmt.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF1CollectableAmt.Text = Nothing
        Me.txtGF1CollectableAmt.Top = 0.021!
        Me.txtGF1CollectableAmt.Width = 0.9375!
        '
        'txtGF1TaxablePlusTax
        '
        Me.txtGF1TaxablePlusTax.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF1TaxablePlusTax.DataField = "TaxablePlusTax"
        Me.txtGF1TaxablePlusTax.Height = 0.198!
        Me.txtGF1TaxablePlusTax.Left = 8.875!
        Me.txtGF1TaxablePlusTax.Name = "txtGF1TaxablePlusTax"
        Me.txtGF1TaxablePlusTax.OutputFormat = "n"
        Me.txtGF1TaxablePlusTax.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: nowrap; dd" &
    "o-char-set: 1"
        Me.txtGF1TaxablePlusTax.SummaryGroup = "GroupHeader1"
        Me.txtGF1TaxablePlusTax.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtGF1TaxablePlusTax.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF1TaxablePlusTax.Text = Nothing
        Me.txtGF1TaxablePlusTax.Top = 0.021!
        Me.txtGF1TaxablePlusTax.Width = 1.0625!
        '
        'GroupHeader2
        '
        Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtType})
        Me.GroupHeader2.DataField = "Type"
        Me.GroupHeader2.Height = 0.15625!
        Me.GroupHeader2.Name = "GroupHeader2"
        '
        'txtType
        '
        Me.txtType.DataField = "Type"
        Me.txtType.Height = 0.15625!
        Me.txtType.Left = 0.09375!
        Me.txtType.Name = "txtType"
        Me.txtType.Style = "font-size: 8pt; font-weight: bold; text-align: left; vertical-align: middle; whit" &
    "e-space: nowrap; ddo-char-set: 1"
        Me.txtType.Text = Nothing
        Me.txtType.Top = 0.0!
        Me.txtType.Width = 4.34375!
        '
        'GroupFooter2
        '
        Me.GroupFooter2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGF2InvoiceTotalAmount, Me.txtGF2TaxableAmount, Me.txtGF2SalesTaxAmount, Me.txtGF2CollectableAmt, Me.txtGF2PaidCollected, Me.txtGF2TaxablePlusTax})
        Me.GroupFooter2.Height = 0.2708333!
        Me.GroupFooter2.Name = "GroupFooter2"
        '
        'txtGF2InvoiceTotalAmount
        '
        Me.txtGF2InvoiceTotalAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF2InvoiceTotalAmount.DataField = "InvoiceTotalAmount"
        Me.txtGF2InvoiceTotalAmount.Height = 0.198!
        Me.txtGF2InvoiceTotalAmount.Left = 4.4375!
        Me.txtGF2InvoiceTotalAmount.Name = "txtGF2InvoiceTotalAmount"
        Me.txtGF2InvoiceTotalAmount.OutputFormat = "n"
        Me.txtGF2InvoiceTotalAmount.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtGF2InvoiceTotalAmount.SummaryGroup = "GroupHeader2"
        Me.txtGF2InvoiceTotalAmount.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtGF2InvoiceTotalAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF2InvoiceTotalAmount.Text = Nothing
        Me.txtGF2InvoiceTotalAmount.Top = 0.0!
        Me.txtGF2InvoiceTotalAmount.Width = 0.875!
        '
        'txtGF2TaxableAmount
        '
        Me.txtGF2TaxableAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF2TaxableAmount.DataField = "TaxableAmount"
        Me.txtGF2TaxableAmount.Height = 0.1976667!
        Me.txtGF2TaxableAmount.Left = 5.3125!
        Me.txtGF2TaxableAmount.Name = "txtGF2TaxableAmount"
        Me.txtGF2TaxableAmount.OutputFormat = "n"
        Me.txtGF2TaxableAmount.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: nowrap; dd" &
    "o-char-set: 1"
        Me.txtGF2TaxableAmount.SummaryGroup = "GroupHeader2"
        Me.txtGF2TaxableAmount.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtGF2TaxableAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF2TaxableAmount.Text = Nothing
        Me.txtGF2TaxableAmount.Top = 0.0!
        Me.txtGF2TaxableAmount.Width = 0.875!
        '
        'txtGF2SalesTaxAmount
        '
        Me.txtGF2SalesTaxAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF2SalesTaxAmount.DataField = "SalesTaxAmount"
        Me.txtGF2SalesTaxAmount.Height = 0.1976667!
        Me.txtGF2SalesTaxAmount.Left = 6.1875!
        Me.txtGF2SalesTaxAmount.Name = "txtGF2SalesTaxAmount"
        Me.txtGF2SalesTaxAmount.OutputFormat = "n"
        Me.txtGF2SalesTaxAmount.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: nowrap; dd" &
    "o-char-set: 1"
        Me.txtGF2SalesTaxAmount.SummaryGroup = "GroupHeader2"
        Me.txtGF2SalesTaxAmount.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtGF2SalesTaxAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF2SalesTaxAmount.Text = Nothing
        Me.txtGF2SalesTaxAmount.Top = 0.0!
        Me.txtGF2SalesTaxAmount.Width = 0.875!
        '
        'txtGF2CollectableAmt
        '
        Me.txtGF2CollectableAmt.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF2CollectableAmt.DataField = "CollectableAmount"
        Me.txtGF2CollectableAmt.Height = 0.198!
        Me.txtGF2CollectableAmt.Left = 7.9375!
        Me.txtGF2CollectableAmt.Name = "txtGF2CollectableAmt"
        Me.txtGF2CollectableAmt.OutputFormat = "n"
        Me.txtGF2CollectableAmt.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: nowrap; dd" &
    "o-char-set: 1"
        Me.txtGF2CollectableAmt.SummaryGroup = "GroupHeader2"
        Me.txtGF2CollectableAmt.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtGF2CollectableAmt.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF2CollectableAmt.Text = Nothing
        Me.txtGF2CollectableAmt.Top = 0.0!
        Me.txtGF2CollectableAmt.Width = 0.9375!
        '
        'txtGF2PaidCollected
        '
        Me.txtGF2PaidCollected.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF2PaidCollected.DataField = "PaidCollected"
        Me.txtGF2PaidCollected.Height = 0.198!
        Me.txtGF2PaidCollected.Left = 7.0625!
        Me.txtGF2PaidCollected.Name = "txtGF2PaidCollected"
        Me.txtGF2PaidCollected.OutputFormat = "n"
        Me.txtGF2PaidCollected.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: nowrap; dd" &
    "o-char-set: 1"
        Me.txtGF2PaidCollected.SummaryGroup = "GroupHeader2"
        Me.txtGF2PaidCollected.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtGF2PaidCollected.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF2PaidCollected.Text = Nothing
        Me.txtGF2PaidCollected.Top = 0.0!
        Me.txtGF2PaidCollected.Width = 0.875!
        '
        'txtGF2TaxablePlusTax
        '
        Me.txtGF2TaxablePlusTax.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF2TaxablePlusTax.DataField = "TaxablePlusTax"
        Me.txtGF2TaxablePlusTax.Height = 0.198!
        Me.txtGF2TaxablePlusTax.Left = 8.875!
        Me.txtGF2TaxablePlusTax.Name = "txtGF2TaxablePlusTax"
        Me.txtGF2TaxablePlusTax.OutputFormat = "n"
        Me.txtGF2TaxablePlusTax.Style = "font-size: 8pt; text-align: right; vertical-align: middle; white-space: nowrap; dd" &
    "o-char-set: 1"
        Me.txtGF2TaxablePlusTax.SummaryGroup = "GroupHeader2"
        Me.txtGF2TaxablePlusTax.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtGF2TaxablePlusTax.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF2TaxablePlusTax.Text = Nothing
        Me.txtGF2TaxablePlusTax.Top = 0.0!
        Me.txtGF2TaxablePlusTax.Width = 1.0625!
        '
        'rptSalesTaxAnalysisLegacy
        '
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.45!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 10.0!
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
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-size:" &
                    " 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; fo" &
                    "nt-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-size:" &
                    " 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        CType(Me.txtAccountName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPeriodAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nbrInvNbr, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTaxAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCollectableAmt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCollectedPaid, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTaxablePlusTax, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRFInvoiceTotalAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRFTaxableAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRFSalesTaxAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRFCollectableAmt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRFPaidCollected, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtRFTaxablePlusTax, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field38, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field61, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field62, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtInvNbr, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClientVendor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox143, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox144, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSalesTaxName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPiggyBack, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1InvoiceTotalAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1TaxableAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1SalesTaxAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1PaidCollected, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1CollectableAmt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1TaxablePlusTax, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2InvoiceTotalAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2TaxableAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2SalesTaxAmount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2CollectableAmt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2PaidCollected, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2TaxablePlusTax, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    ''' <summary>
    ''' Column headings sit here so they repeat on each page. Each heading shares its Left and Width
    ''' with the detail, group and report footer boxes of the same column, such as 6.1875 and 0.875
    ''' for Tax Amount, so moving a column means moving every one of those boxes.
    ''' </summary>
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    ''' <summary>
    ''' Section order nests the SalesTaxID group outside the Type group. The data must be sorted by
    ''' SalesTaxID and then Type, or the groups and their subtotals break on every change of value.
    ''' </summary>
    Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    ''' <summary>
    ''' Bound to Type, which makes a new inner group start at each change of Type within a
    ''' SalesTaxID group. ReportStart may hide it.
    ''' </summary>
    Private WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    ''' <summary>
    ''' Its boxes use SummaryGroup GroupHeader2, so they reset each time Type changes.
    ''' </summary>
    Private WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    ''' <summary>
    ''' Its boxes use SummaryGroup GroupHeader1, so they reset each time SalesTaxID changes and
    ''' cover all Types within that code.
    ''' </summary>
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    ''' <summary>
    ''' Holds GrandTotal boxes over every detail row, the Totals label, and SubReport1 below them.
    ''' </summary>
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
    ''' <summary>
    ''' Heads the InvoiceTotalAmount column, which is shown by txtPeriodAmount and the GF1, GF2 and
    ''' RF invoice total boxes.
    ''' </summary>
    Private Field38 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field61 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Heads the InvoiceDate column shown by txtAccountName.
    ''' </summary>
    Private Field62 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtInvNbr As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtClientVendor As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox143 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox144 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtSalesTaxName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Bound to TaxRate with the format "#,##0.000", so a rate of 8.25 prints as 8.250 in the tax
    ''' code header.
    ''' </summary>
    Private TextBox19 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox20 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Has no data binding, so its text comes only from GroupHeader1_Format.
    ''' </summary>
    Private txtPiggyBack As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtType As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Despite its name, this box is bound to InvoiceDate with the short date format "d".
    ''' </summary>
    Private txtAccountName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Despite its name, this box is bound to InvoiceTotalAmount.
    ''' </summary>
    Private txtPeriodAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private nbrInvNbr As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Bound to CompanyName, under the heading that ReportStart builds from clientText.
    ''' </summary>
    Private TextBox6 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Bound to TaxableAmount, under the Taxable Sales heading.
    ''' </summary>
    Private TextBox7 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtSalesTaxAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtCollectableAmt As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Bound to PaidCollected, under the Collected/Paid heading.
    ''' </summary>
    Private txtCollectedPaid As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTaxablePlusTax As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' The GF2 boxes subtotal the same six amount fields as the detail row, one per Type group.
    ''' </summary>
    Private txtGF2InvoiceTotalAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtGF2TaxableAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtGF2SalesTaxAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtGF2CollectableAmt As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtGF2PaidCollected As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtGF2TaxablePlusTax As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' The GF1 boxes subtotal the same six fields, one per tax code.
    ''' </summary>
    Private txtGF1InvoiceTotalAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtGF1TaxableAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtGF1SalesTaxAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtGF1PaidCollected As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtGF1CollectableAmt As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtGF1TaxablePlusTax As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Public and blank in the designer. No code in this class fills it.
    ''' </summary>
    Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' The RF boxes total the six fields over the whole report.
    ''' </summary>
    Private txtRFInvoiceTotalAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtRFTaxableAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtRFSalesTaxAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Its text is the designer default, and the loadLanguage table gives translations under its
    ''' name.
    ''' </summary>
    Private TextBox18 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtRFCollectableAmt As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtRFPaidCollected As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtRFTaxablePlusTax As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
#End Region

End Class
End Namespace
