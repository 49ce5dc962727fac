' Lays out an invoice backup listing of billed transactions in ActiveReports, with four nested
' group levels, each closed by a footer that subtotals quantity, cost and amount billed for its
' level. The constructor builds the sections and controls and then passes localized label texts to
' loadLanguage. ReportStart reads the public AutoNbrVisible and PortraitLayout flags once and
' moves, resizes or hides columns before any section formats. For each row, FetchData computes a
' markup percentage into a private field, and Detail_Format then copies it into the markup box.
' GroupHeader1's Format handler compares the row with the public msLast fields to decide whether
' GroupFooter1 starts a new page.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
Public Class rptInvoiceBackup
	Inherits ActiveReportBase

#Region "Designer Code"


    ''' <summary>
    ''' These fields are set by the caller and are only read when GroupHeader1 formats.
    ''' </summary>
    Public msLastAccountManager As String
    Public msLastClientName As String
    Public msLastInvoiceNumber As String
    ''' <summary>
    ''' Both flags take effect only if they are set before ReportStart runs.
    ''' </summary>
    Public AutoNbrVisible As Boolean
    Public PortraitLayout As Boolean = False

	''' <summary>
	''' ReportHeader is created with zero height and no controls, and ReportFooter is almost zero
	''' high, so neither adds visible content.
	''' </summary>
	Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
	Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
	''' <summary>
	''' With OnPageIncludeNoDetail, this header, including the column labels, repeats on every page
	''' of its group.
	''' </summary>
	Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
	''' <summary>
	''' GroupHeader2 to GroupHeader4 each hold a single header text box. The footer subtotals find
	''' their group through SummaryGroup, which names the header.
	''' </summary>
	Public WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
	Public WithEvents GroupHeader3 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
	Public WithEvents GroupHeader4 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
	Public WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
	''' <summary>
	''' The footers are declared innermost first, the same order in which they are added to Sections
	''' after Detail.
	''' </summary>
	Public WithEvents GroupFooter4 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
	Public WithEvents GroupFooter3 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
	Public WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
	Public WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
	Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
	Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
	''' <summary>
	''' The company name gets no text or DataField here. Only its width changes, in the portrait
	''' branch of ReportStart.
	''' </summary>
	Public txtCompanyName As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Label6 As GrapeCity.ActiveReports.SectionReportModel.Label
	Public txtConditions As GrapeCity.ActiveReports.SectionReportModel.TextBox
	''' <summary>
	''' ReportStart fills Image1 through setLogo. In the portrait layout its width shrinks to the
	''' new right edge.
	''' </summary>
	Public Image1 As GrapeCity.ActiveReports.SectionReportModel.Picture
	Private lblAccountManager As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private lblClient As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private lblInvoiceNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
	''' <summary>
	''' These three sit to the right of the account manager, client and invoice labels in
	''' GroupHeader1. None has a DataField, and their text is Nothing here.
	''' </summary>
	Public txtHeader1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Public txtHeader12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Public txtHeader13 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private lblNet As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private lblGross As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private lblMarkup As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private lblType As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private lblDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private lblDetail As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private lblQuantity As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Public txtHeader2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Public txtHeader3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Public txtHeader4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtType As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Public txtDetail As GrapeCity.ActiveReports.SectionReportModel.TextBox
	''' <summary>
	''' The detail quantity, gross and net boxes bind to Quantity, AmountBilled and TotalCost. The
	''' footer boxes subtotal the same three fields.
	''' </summary>
	Private dQuantity As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private dGross As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private dNet As GrapeCity.ActiveReports.SectionReportModel.TextBox
	''' <summary>
	''' dMarkup has no DataField. Its value comes only from Detail_Format.
	''' </summary>
	Private dMarkup As GrapeCity.ActiveReports.SectionReportModel.TextBox
	''' <summary>
	''' FetchData shows or hides this box for each row, depending on TransactionComments.
	''' </summary>
	Public txtComments As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private dGross3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private dGross4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private dNet3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private dNet4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Label20 As GrapeCity.ActiveReports.SectionReportModel.Label
	Private Label29 As GrapeCity.ActiveReports.SectionReportModel.Label
	Public txtFooter3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Public txtFooter4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	''' <summary>
	''' The suffix does not match the level: dQuantity1 is placed in GroupFooter3 and subtotals over
	''' GroupHeader3.
	''' </summary>
	Private dQuantity1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private dGross2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private dNet2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Label22 As GrapeCity.ActiveReports.SectionReportModel.Label
	Public txtFooter2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private dQuantity2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private dGross1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private dNet1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Label23 As GrapeCity.ActiveReports.SectionReportModel.Label
	Public txtFooter1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	''' <summary>
	''' dQuantity3 is the GroupFooter1 quantity total, and dQuantity4 belongs to GroupFooter4.
	''' </summary>
	Private dQuantity3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private dQuantity4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	''' <summary>
	''' Page number and page count both summarise over GroupHeader1. As a result, "Page x Of y"
	''' restarts for each account manager group.
	''' </summary>
	Private txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Label18 As GrapeCity.ActiveReports.SectionReportModel.Label
	Private Label19 As GrapeCity.ActiveReports.SectionReportModel.Label
	Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Both voucher controls sit at Left 4.0 and are shown or hidden together, following
    ''' AutoNbrVisible.
    ''' </summary>
    Private WithEvents lblUniqueAutoNbr As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtUniqueAutoNbr As GrapeCity.ActiveReports.SectionReportModel.TextBox

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' The argument maps control names to a stringKey and a text for each language. The S_35944
        ' entry carries the Amount Billed text used in ReportStart. It runs after
        ' InitializeComponent, so every named control already exists.
        loadLanguage("{'txtType':{},'lblGross':{'FR':'Brut','stringKey':34230,'text':'Gross','ES':'Bruto','DE':'Brutto'},'lblDate':{'FR':'Date','stringKey':34231,'text':'Date','ES':'Fecha','DE':'Datum'},'txtFooter2':{},'txtFooter3':{},'dGross':{},'dQuantity':{},'lblQuantity':{'FR':'Quantité','stringKey':34232,'text':'Quantity','ES':'Cantidad','DE':'Menge'},'lblNet':{'FR':'Net','stringKey':34234,'text':'Net','ES':'Red','DE':'netto'},'txtConditions':{},'S_35944':{'text':'Amount Billed','DE':'Betrag in Rechnung gestellt','stringKey':35944,'ES':'Importe facturado','FR':'Montant facturé'},'lblAccountManager':{'FR':'Gestionnaire de compte:','stringKey':34235,'text':'Account Manager:','ES':'Gerente de cuenta:','DE':'Account-Manager:'},'txtHeader13':{},'dGross3':{},'dGross2':{},'dGross1':{},'txtHeader12':{},'lblDetail':{'FR':'Description','stringKey':34233,'text':'Description','ES':'Descripción','DE':'Beschreibung'},'lblClient':{'FR':'Client:','stringKey':34236,'text':'Client:','ES':'Cliente:','DE':'Kunde:'},'txtUniqueAutoNbr':{},'txtDate':{},'txtPageNumber':{'FR':'#','stringKey':34237,'text':'#','ES':'#','DE':'#'},'txtDetail':{},'dNet':{},'txtPageCount':{'FR':'M','stringKey':34238,'text':'m','ES':'M','DE':'M'},'lblInvoiceNumber':{'FR':'Numéro de facture:','stringKey':34239,'text':'Invoice Number:','ES':'Número de factura:','DE':'Rechnungsnummer:'},'lblMarkup':{'FR':'Balisage','stringKey':34240,'text':'Markup','ES':'Marcado','DE':'Markup'},'dNet3':{},'dNet2':{},'dNet1':{},'txtHeader1':{},'lblUniqueAutoNbr':{'FR':'Unique Auto Nbr','stringKey':34241,'text':'Unique Auto Nbr','ES':'Auto Nbr único','DE':'Einzigartige Auto Nbr'},'txtCompanyName':{},'dQuantity1':{},'lblType':{'FR':'Type','stringKey':34242,'text':'Type','ES':'Tipo','DE':'Typ'},'txtComments':{},'txtHeader2':{},'txtHeader3':{},'txtHeader4':{},'dMarkup':{},'txtFooter1':{},'txtDatePrinted':{},'dQuantity2':{},'dQuantity3':{}}")
    End Sub

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager
        resources = New System.ComponentModel.ComponentResourceManager(
            GetType(rptInvoiceBackup))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtType = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDetail = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dQuantity = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dGross = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dNet = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dMarkup = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtComments = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUniqueAutoNbr = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.txtCompanyName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtConditions = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Image1 = New GrapeCity.ActiveReports.SectionReportModel.Picture()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.lblAccountManager = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblClient = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblInvoiceNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtHeader1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtHeader12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtHeader13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblNet = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblGross = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblMarkup = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblType = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblDetail = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblQuantity = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblUniqueAutoNbr = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.dGross1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dNet1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label23 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtFooter1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dQuantity3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.dGross2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dNet2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label22 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtFooter2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dQuantity2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader3 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter3 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.dGross3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dNet3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label20 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtFooter3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dQuantity1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader4 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter4 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.dGross4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dNet4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label29 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtFooter4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dQuantity4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dQuantity, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dGross, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dNet, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dMarkup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtComments, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUniqueAutoNbr, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblAccountManager, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblClient, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblInvoiceNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblNet, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblGross, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblMarkup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblType, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblQuantity, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblUniqueAutoNbr, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dGross1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dNet1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label23, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFooter1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dQuantity3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dGross2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dNet2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label22, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFooter2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dQuantity2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dGross3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dNet3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFooter3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dQuantity1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dGross4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dNet4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label29, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFooter4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dQuantity4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = true
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtType, Me.txtDetail, Me.dQuantity, Me.txtDate, Me.dGross, Me.dNet, Me.dMarkup, Me.txtComments, Me.txtUniqueAutoNbr})
        Me.Detail.Height = 0.3020833!
        Me.Detail.Name = "Detail"
        '
        'txtType
        '
        Me.txtType.DataField = "TypeName"
        Me.txtType.Height = 0.15625!
        Me.txtType.Left = 4.885417!
        Me.txtType.Name = "txtType"
        Me.txtType.OutputFormat = resources.GetString("txtType.OutputFormat")
        Me.txtType.Style = "font-size: 7pt; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.txtType.Text = Nothing
        Me.txtType.Top = 0.0!
        Me.txtType.Width = 0.9583333!
        '
        'txtDetail
        '
        Me.txtDetail.DataField = "Description2"
        Me.txtDetail.Height = 0.15625!
        Me.txtDetail.Left = 0.03125!
        Me.txtDetail.Name = "txtDetail"
        Me.txtDetail.Style = "font-size: 7pt; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.txtDetail.Text = Nothing
        Me.txtDetail.Top = 0.0!
        Me.txtDetail.Width = 3.96875!
        '
        'dQuantity
        '
        Me.dQuantity.DataField = "Quantity"
        Me.dQuantity.Height = 0.15625!
        Me.dQuantity.Left = 6.729167!
        Me.dQuantity.Name = "dQuantity"
        Me.dQuantity.OutputFormat = resources.GetString("dQuantity.OutputFormat")
        Me.dQuantity.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.dQuantity.Text = Nothing
        Me.dQuantity.Top = 0.0!
        Me.dQuantity.Width = 0.7604167!
        '
        'txtDate
        '
        Me.txtDate.DataField = "TransactionDate"
        Me.txtDate.Height = 0.15625!
        Me.txtDate.Left = 5.84375!
        Me.txtDate.Name = "txtDate"
        Me.txtDate.OutputFormat = resources.GetString("txtDate.OutputFormat")
        Me.txtDate.Style = "font-size: 7pt; text-align: center; vertical-align: middle; ddo-char-set: 1"
        Me.txtDate.Text = Nothing
        Me.txtDate.Top = 0.0!
        Me.txtDate.Width = 0.8854167!
        '
        'dGross
        '
        Me.dGross.DataField = "AmountBilled"
        Me.dGross.Height = 0.15625!
        Me.dGross.Left = 9.010417!
        Me.dGross.Name = "dGross"
        Me.dGross.OutputFormat = resources.GetString("dGross.OutputFormat")
        Me.dGross.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.dGross.Text = Nothing
        Me.dGross.Top = 0.0!
        Me.dGross.Width = 0.7604167!
        '
        'dNet
        '
        Me.dNet.DataField = "TotalCost"
        Me.dNet.Height = 0.15625!
        Me.dNet.Left = 7.489583!
        Me.dNet.Name = "dNet"
        Me.dNet.OutputFormat = resources.GetString("dNet.OutputFormat")
        Me.dNet.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.dNet.Text = Nothing
        Me.dNet.Top = 0.0!
        Me.dNet.Width = 0.7604167!
        '
        'dMarkup
        '
        Me.dMarkup.Height = 0.15625!
        Me.dMarkup.Left = 8.25!
        Me.dMarkup.Name = "dMarkup"
        Me.dMarkup.OutputFormat = resources.GetString("dMarkup.OutputFormat")
        Me.dMarkup.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.dMarkup.Text = Nothing
        Me.dMarkup.Top = 0.0!
        Me.dMarkup.Width = 0.7604167!
        '
        'txtComments
        '
        Me.txtComments.CanShrink = true
        Me.txtComments.DataField = "TransactionComments"
        Me.txtComments.Height = 0.09375!
        Me.txtComments.Left = 0.40625!
        Me.txtComments.Name = "txtComments"
        Me.txtComments.OutputFormat = resources.GetString("txtComments.OutputFormat")
        Me.txtComments.Style = "color: Black; font-size: 7.2pt; font-style: italic; text-align: left; vertical-" &
    "align: top; ddo-char-set: 0"
        Me.txtComments.Text = Nothing
        Me.txtComments.Top = 0.1875!
        Me.txtComments.Width = 9.375!
        '
        'txtUniqueAutoNbr
        '
        Me.txtUniqueAutoNbr.DataField = "VoucherID"
        Me.txtUniqueAutoNbr.Height = 0.15625!
        Me.txtUniqueAutoNbr.Left = 4.0!
        Me.txtUniqueAutoNbr.Name = "txtUniqueAutoNbr"
        Me.txtUniqueAutoNbr.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.txtUniqueAutoNbr.Text = Nothing
        Me.txtUniqueAutoNbr.Top = 0.0!
        Me.txtUniqueAutoNbr.Width = 0.8850002!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Height = 0.01041667!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtCompanyName, Me.Label6, Me.txtConditions, Me.Image1})
        Me.PageHeader.Height = 1.6!
        Me.PageHeader.Name = "PageHeader"
        '
        'txtCompanyName
        '
        Me.txtCompanyName.Height = 0.21875!
        Me.txtCompanyName.Left = 0.0!
        Me.txtCompanyName.Name = "txtCompanyName"
        Me.txtCompanyName.Style = "font-size: 12pt; font-weight: bold; ddo-char-set: 1"
        Me.txtCompanyName.Text = Nothing
        Me.txtCompanyName.Top = 1.1!
        Me.txtCompanyName.Width = 9.78125!
        '
        'Label6
        '
        Me.Label6.Height = 0.21875!
        Me.Label6.HyperLink = Nothing
        Me.Label6.Left = 0.0!
        Me.Label6.Name = "Label6"
        Me.Label6.Style = "font-size: 12pt; font-weight: bold"
        Me.Label6.Text = "Invoice Backup"
        Me.Label6.Top = 1.35!
        Me.Label6.Width = 2.46875!
        '
        'txtConditions
        '
        Me.txtConditions.CanShrink = true
        Me.txtConditions.Height = 0.125!
        Me.txtConditions.Left = 2.625!
        Me.txtConditions.Name = "txtConditions"
        Me.txtConditions.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.txtConditions.Text = Nothing
        Me.txtConditions.Top = 1.381!
        Me.txtConditions.Width = 7.15625!
        '
        'Image1
        '
        Me.Image1.Height = 1.0!
        Me.Image1.ImageData = Nothing
        Me.Image1.Left = 0.0!
        Me.Image1.LineColor = System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(255,Byte),Integer))
        Me.Image1.Name = "Image1"
        Me.Image1.Top = 0.03125!
        Me.Image1.Width = 9.78125!
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPageNumber, Me.txtPageCount, Me.Label18, Me.Label19, Me.txtDatePrinted})
        Me.PageFooter.Height = 0.2291667!
        Me.PageFooter.Name = "PageFooter"
        '
        'txtPageNumber
        '
        Me.txtPageNumber.Height = 0.125!
        Me.txtPageNumber.Left = 2.96875!
        Me.txtPageNumber.Name = "txtPageNumber"
        Me.txtPageNumber.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtPageNumber.SummaryGroup = "GroupHeader1"
        Me.txtPageNumber.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtPageNumber.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageNumber.Text = "#"
        Me.txtPageNumber.Top = 0.0625!
        Me.txtPageNumber.Width = 0.40625!
        '
        'txtPageCount
        '
        Me.txtPageCount.Height = 0.125!
        Me.txtPageCount.Left = 3.6875!
        Me.txtPageCount.Name = "txtPageCount"
        Me.txtPageCount.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtPageCount.SummaryGroup = "GroupHeader1"
        Me.txtPageCount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageCount.Text = "m"
        Me.txtPageCount.Top = 0.0625!
        Me.txtPageCount.Width = 0.9375!
        '
        'Label18
        '
        Me.Label18.Height = 0.125!
        Me.Label18.HyperLink = Nothing
        Me.Label18.Left = 2.5625!
        Me.Label18.Name = "Label18"
        Me.Label18.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Label18.Text = "Page:"
        Me.Label18.Top = 0.0625!
        Me.Label18.Width = 0.375!
        '
        'Label19
        '
        Me.Label19.Height = 0.125!
        Me.Label19.HyperLink = Nothing
        Me.Label19.Left = 3.4375!
        Me.Label19.Name = "Label19"
        Me.Label19.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.Label19.Text = "Of"
        Me.Label19.Top = 0.0625!
        Me.Label19.Width = 0.1875!
        '
        'txtDatePrinted
        '
        Me.txtDatePrinted.Height = 0.125!
        Me.txtDatePrinted.Left = 7.75!
        Me.txtDatePrinted.Name = "txtDatePrinted"
        Me.txtDatePrinted.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtDatePrinted.Text = Nothing
        Me.txtDatePrinted.Top = 0.03125!
        Me.txtDatePrinted.Width = 2.03125!
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblAccountManager, Me.lblClient, Me.lblInvoiceNumber, Me.txtHeader1, Me.txtHeader12, Me.txtHeader13, Me.lblNet, Me.lblGross, Me.lblMarkup, Me.lblType, Me.lblDate, Me.lblDetail, Me.lblQuantity, Me.lblUniqueAutoNbr})
        Me.GroupHeader1.Height = 0.7604167!
        Me.GroupHeader1.Name = "GroupHeader1"
        Me.GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPageIncludeNoDetail
        '
        'lblAccountManager
        '
        Me.lblAccountManager.Height = 0.15625!
        Me.lblAccountManager.Left = 0.0!
        Me.lblAccountManager.Name = "lblAccountManager"
        Me.lblAccountManager.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.lblAccountManager.Text = "Account Manager:"
        Me.lblAccountManager.Top = 0.0!
        Me.lblAccountManager.Width = 0.90625!
        '
        'lblClient
        '
        Me.lblClient.Height = 0.15625!
        Me.lblClient.Left = 0.0!
        Me.lblClient.Name = "lblClient"
        Me.lblClient.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align" &
    ": middle; ddo-char-set: 1"
        Me.lblClient.Text = "Client:"
        Me.lblClient.Top = 0.2083335!
        Me.lblClient.Width = 0.90625!
        '
        'lblInvoiceNumber
        '
        Me.lblInvoiceNumber.Height = 0.15625!
        Me.lblInvoiceNumber.Left = 0.03125!
        Me.lblInvoiceNumber.Name = "lblInvoiceNumber"
        Me.lblInvoiceNumber.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.lblInvoiceNumber.Text = "Invoice Number:"
        Me.lblInvoiceNumber.Top = 0.40625!
        Me.lblInvoiceNumber.Width = 0.875!
        '
        'txtHeader1
        '
        Me.txtHeader1.Height = 0.15625!
        Me.txtHeader1.Left = 0.9270833!
        Me.txtHeader1.Name = "txtHeader1"
        Me.txtHeader1.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo" &
    "-char-set: 1"
        Me.txtHeader1.Text = Nothing
        Me.txtHeader1.Top = 0.0!
        Me.txtHeader1.Width = 8.854167!
        '
        'txtHeader12
        '
        Me.txtHeader12.Height = 0.15625!
        Me.txtHeader12.Left = 0.9375!
        Me.txtHeader12.Name = "txtHeader12"
        Me.txtHeader12.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo" &
    "-char-set: 1"
        Me.txtHeader12.Text = Nothing
        Me.txtHeader12.Top = 0.21875!
        Me.txtHeader12.Width = 8.84375!
        '
        'txtHeader13
        '
        Me.txtHeader13.Height = 0.15625!
        Me.txtHeader13.Left = 0.9375!
        Me.txtHeader13.Name = "txtHeader13"
        Me.txtHeader13.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo" &
    "-char-set: 1"
        Me.txtHeader13.Text = Nothing
        Me.txtHeader13.Top = 0.40625!
        Me.txtHeader13.Width = 8.833501!
        '
        'lblNet
        '
        Me.lblNet.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblNet.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblNet.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblNet.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblNet.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblNet.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblNet.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblNet.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblNet.Height = 0.15625!
        Me.lblNet.Left = 7.5!
        Me.lblNet.Name = "lblNet"
        Me.lblNet.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.lblNet.Text = "Net"
        Me.lblNet.Top = 0.59375!
        Me.lblNet.Width = 0.75!
        '
        'lblGross
        '
        Me.lblGross.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblGross.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGross.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblGross.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGross.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblGross.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGross.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblGross.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblGross.Height = 0.15625!
        Me.lblGross.Left = 9.0!
        Me.lblGross.Name = "lblGross"
        Me.lblGross.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.lblGross.Text = "Gross"
        Me.lblGross.Top = 0.59375!
        Me.lblGross.Width = 0.78125!
        '
        'lblMarkup
        '
        Me.lblMarkup.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblMarkup.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblMarkup.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblMarkup.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblMarkup.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblMarkup.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblMarkup.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblMarkup.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblMarkup.Height = 0.15625!
        Me.lblMarkup.Left = 8.25!
        Me.lblMarkup.Name = "lblMarkup"
        Me.lblMarkup.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.lblMarkup.Text = "Markup"
        Me.lblMarkup.Top = 0.59375!
        Me.lblMarkup.Width = 0.75!
        '
        'lblType
        '
        Me.lblType.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblType.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblType.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblType.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblType.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblType.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblType.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblType.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblType.Height = 0.15625!
        Me.lblType.Left = 4.885417!
        Me.lblType.Name = "lblType"
        Me.lblType.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.lblType.Text = "Type"
        Me.lblType.Top = 0.59375!
        Me.lblType.Width = 0.9583333!
        '
        'lblDate
        '
        Me.lblDate.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblDate.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblDate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblDate.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblDate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblDate.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblDate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblDate.Height = 0.15625!
        Me.lblDate.Left = 5.84375!
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.lblDate.Text = "Date"
        Me.lblDate.Top = 0.59375!
        Me.lblDate.Width = 0.875!
        '
        'lblDetail
        '
        Me.lblDetail.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblDetail.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblDetail.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblDetail.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblDetail.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblDetail.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblDetail.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblDetail.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblDetail.Height = 0.15625!
        Me.lblDetail.Left = 0.03125!
        Me.lblDetail.Name = "lblDetail"
        Me.lblDetail.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.lblDetail.Text = "Description"
        Me.lblDetail.Top = 0.59375!
        Me.lblDetail.Width = 3.96875!
        '
        'lblQuantity
        '
        Me.lblQuantity.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblQuantity.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQuantity.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblQuantity.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQuantity.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblQuantity.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQuantity.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblQuantity.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblQuantity.Height = 0.15625!
        Me.lblQuantity.Left = 6.71875!
        Me.lblQuantity.Name = "lblQuantity"
        Me.lblQuantity.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.lblQuantity.Text = "Quantity"
        Me.lblQuantity.Top = 0.59375!
        Me.lblQuantity.Width = 0.78125!
        '
        'lblUniqueAutoNbr
        '
        Me.lblUniqueAutoNbr.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblUniqueAutoNbr.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblUniqueAutoNbr.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblUniqueAutoNbr.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblUniqueAutoNbr.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblUniqueAutoNbr.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblUniqueAutoNbr.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer), CType(CType(0,Byte),Integer))
        Me.lblUniqueAutoNbr.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblUniqueAutoNbr.Height = 0.15625!
        Me.lblUniqueAutoNbr.Left = 4.0!
        Me.lblUniqueAutoNbr.Name = "lblUniqueAutoNbr"
        Me.lblUniqueAutoNbr.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.lblUniqueAutoNbr.Text = "Unique Auto Nbr"
        Me.lblUniqueAutoNbr.Top = 0.594!
        Me.lblUniqueAutoNbr.Width = 0.8853334!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.dGross1, Me.dNet1, Me.Label23, Me.txtFooter1, Me.dQuantity3})
        Me.GroupFooter1.Height = 0.1979167!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'dGross1
        '
        Me.dGross1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.dGross1.DataField = "AmountBilled"
        Me.dGross1.Height = 0.15625!
        Me.dGross1.Left = 9.0!
        Me.dGross1.Name = "dGross1"
        Me.dGross1.OutputFormat = resources.GetString("dGross1.OutputFormat")
        Me.dGross1.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.dGross1.SummaryGroup = "GroupHeader1"
        Me.dGross1.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.dGross1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.dGross1.Text = Nothing
        Me.dGross1.Top = 0.0!
        Me.dGross1.Width = 0.78125!
        '
        'dNet1
        '
        Me.dNet1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.dNet1.DataField = "TotalCost"
        Me.dNet1.Height = 0.15625!
        Me.dNet1.Left = 7.5!
        Me.dNet1.Name = "dNet1"
        Me.dNet1.OutputFormat = resources.GetString("dNet1.OutputFormat")
        Me.dNet1.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.dNet1.SummaryGroup = "GroupHeader1"
        Me.dNet1.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.dNet1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.dNet1.Text = Nothing
        Me.dNet1.Top = 0.0!
        Me.dNet1.Width = 0.75!
        '
        'Label23
        '
        Me.Label23.Height = 0.15625!
        Me.Label23.HyperLink = Nothing
        Me.Label23.Left = 1.452!
        Me.Label23.Name = "Label23"
        Me.Label23.Style = "font-size: 7pt; font-style: italic; vertical-align: middle; ddo-char-set: 1"
        Me.Label23.Text = "Total for"
        Me.Label23.Top = 0.0!
        Me.Label23.Width = 0.6875!
        '
        'txtFooter1
        '
        Me.txtFooter1.Height = 0.15625!
        Me.txtFooter1.Left = 2.1395!
        Me.txtFooter1.Name = "txtFooter1"
        Me.txtFooter1.Style = "font-size: 7pt; font-style: italic; vertical-align: middle; ddo-char-set: 1"
        Me.txtFooter1.Text = Nothing
        Me.txtFooter1.Top = 0.0!
        Me.txtFooter1.Width = 2.71875!
        '
        'dQuantity3
        '
        Me.dQuantity3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.dQuantity3.DataField = "Quantity"
        Me.dQuantity3.Height = 0.15625!
        Me.dQuantity3.Left = 6.71875!
        Me.dQuantity3.Name = "dQuantity3"
        Me.dQuantity3.OutputFormat = resources.GetString("dQuantity3.OutputFormat")
        Me.dQuantity3.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.dQuantity3.SummaryGroup = "GroupHeader1"
        Me.dQuantity3.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.dQuantity3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.dQuantity3.Text = Nothing
        Me.dQuantity3.Top = 0.0!
        Me.dQuantity3.Width = 0.78125!
        '
        'GroupHeader2
        '
        Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader2})
        Me.GroupHeader2.Height = 0.1902777!
        Me.GroupHeader2.Name = "GroupHeader2"
        '
        'txtHeader2
        '
        Me.txtHeader2.Height = 0.15625!
        Me.txtHeader2.Left = 0.0!
        Me.txtHeader2.Name = "txtHeader2"
        Me.txtHeader2.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo" &
    "-char-set: 1"
        Me.txtHeader2.Text = Nothing
        Me.txtHeader2.Top = 0.0!
        Me.txtHeader2.Width = 4.0!
        '
        'GroupFooter2
        '
        Me.GroupFooter2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.dGross2, Me.dNet2, Me.Label22, Me.txtFooter2, Me.dQuantity2})
        Me.GroupFooter2.Height = 0.1979167!
        Me.GroupFooter2.Name = "GroupFooter2"
        '
        'dGross2
        '
        Me.dGross2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.dGross2.DataField = "AmountBilled"
        Me.dGross2.Height = 0.15625!
        Me.dGross2.Left = 9.0!
        Me.dGross2.Name = "dGross2"
        Me.dGross2.OutputFormat = resources.GetString("dGross2.OutputFormat")
        Me.dGross2.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.dGross2.SummaryGroup = "GroupHeader2"
        Me.dGross2.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.dGross2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.dGross2.Text = Nothing
        Me.dGross2.Top = 0.0!
        Me.dGross2.Width = 0.78125!
        '
        'dNet2
        '
        Me.dNet2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.dNet2.DataField = "TotalCost"
        Me.dNet2.Height = 0.15625!
        Me.dNet2.Left = 7.5!
        Me.dNet2.Name = "dNet2"
        Me.dNet2.OutputFormat = resources.GetString("dNet2.OutputFormat")
        Me.dNet2.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.dNet2.SummaryGroup = "GroupHeader2"
        Me.dNet2.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.dNet2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.dNet2.Text = Nothing
        Me.dNet2.Top = 0.0!
        Me.dNet2.Width = 0.75!
        '
        'Label22
        '
        Me.Label22.Height = 0.15625!
        Me.Label22.HyperLink = Nothing
        Me.Label22.Left = 1.441!
        Me.Label22.Name = "Label22"
        Me.Label22.Style = "font-size: 7pt; font-style: italic; vertical-align: middle; ddo-char-set: 1"
        Me.Label22.Text = "Subtotal for"
        Me.Label22.Top = 0.0!
        Me.Label22.Width = 0.71875!
        '
        'txtFooter2
        '
        Me.txtFooter2.Height = 0.15625!
        Me.txtFooter2.Left = 2.159751!
        Me.txtFooter2.Name = "txtFooter2"
        Me.txtFooter2.Style = "font-size: 7pt; font-style: italic; vertical-align: middle; ddo-char-set: 1"
        Me.txtFooter2.Text = Nothing
        Me.txtFooter2.Top = 0.0!
        Me.txtFooter2.Width = 2.71875!
        '
        'dQuantity2
        '
        Me.dQuantity2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.dQuantity2.DataField = "Quantity"
        Me.dQuantity2.Height = 0.15625!
        Me.dQuantity2.Left = 6.71875!
        Me.dQuantity2.Name = "dQuantity2"
        Me.dQuantity2.OutputFormat = resources.GetString("dQuantity2.OutputFormat")
        Me.dQuantity2.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.dQuantity2.SummaryGroup = "GroupHeader2"
        Me.dQuantity2.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.dQuantity2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.dQuantity2.Text = Nothing
        Me.dQuantity2.Top = 0.0!
        Me.dQuantity2.Width = 0.78125!
        '
        'GroupHeader3
        '
        Me.GroupHeader3.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader3})
        Me.GroupHeader3.Height = 0.1875!
        Me.GroupHeader3.Name = "GroupHeader3"
        '
        'txtHeader3
        '
        Me.txtHeader3.Height = 0.15625!
        Me.txtHeader3.Left = 0.0!
        Me.txtHeader3.Name = "txtHeader3"
        Me.txtHeader3.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo" &
    "-char-set: 1"
        Me.txtHeader3.Text = Nothing
        Me.txtHeader3.Top = 0.0!
        Me.txtHeader3.Width = 7.5!
        '
        'GroupFooter3
        '
        Me.GroupFooter3.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.dGross3, Me.dNet3, Me.Label20, Me.txtFooter3, Me.dQuantity1})
        Me.GroupFooter3.Name = "GroupFooter3"
        '
        'dGross3
        '
        Me.dGross3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.dGross3.DataField = "AmountBilled"
        Me.dGross3.Height = 0.15625!
        Me.dGross3.Left = 9.0!
        Me.dGross3.Name = "dGross3"
        Me.dGross3.OutputFormat = resources.GetString("dGross3.OutputFormat")
        Me.dGross3.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.dGross3.SummaryGroup = "GroupHeader3"
        Me.dGross3.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.dGross3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.dGross3.Text = Nothing
        Me.dGross3.Top = 0.0625!
        Me.dGross3.Width = 0.78125!
        '
        'dNet3
        '
        Me.dNet3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.dNet3.DataField = "TotalCost"
        Me.dNet3.Height = 0.15625!
        Me.dNet3.Left = 7.5!
        Me.dNet3.Name = "dNet3"
        Me.dNet3.OutputFormat = resources.GetString("dNet3.OutputFormat")
        Me.dNet3.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.dNet3.SummaryGroup = "GroupHeader3"
        Me.dNet3.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.dNet3.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.dNet3.Text = Nothing
        Me.dNet3.Top = 0.0625!
        Me.dNet3.Width = 0.75!
        '
        'Label20
        '
        Me.Label20.Height = 0.15625!
        Me.Label20.HyperLink = Nothing
        Me.Label20.Left = 1.431!
        Me.Label20.Name = "Label20"
        Me.Label20.Style = "font-size: 7pt; font-style: italic; vertical-align: middle; ddo-char-set: 1"
        Me.Label20.Text = "Subtotal for"
        Me.Label20.Top = 0.062!
        Me.Label20.Width = 0.71875!
        '
        'txtFooter3
        '
        Me.txtFooter3.Height = 0.15625!
        Me.txtFooter3.Left = 2.149751!
        Me.txtFooter3.Name = "txtFooter3"
        Me.txtFooter3.Style = "font-size: 7pt; font-style: italic; vertical-align: middle; ddo-char-set: 1"
        Me.txtFooter3.Text = Nothing
        Me.txtFooter3.Top = 0.062!
        Me.txtFooter3.Width = 2.71875!
        '
        'dQuantity1
        '
        Me.dQuantity1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.dQuantity1.DataField = "Quantity"
        Me.dQuantity1.Height = 0.15625!
        Me.dQuantity1.Left = 6.71875!
        Me.dQuantity1.Name = "dQuantity1"
        Me.dQuantity1.OutputFormat = resources.GetString("dQuantity1.OutputFormat")
        Me.dQuantity1.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.dQuantity1.SummaryGroup = "GroupHeader3"
        Me.dQuantity1.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.dQuantity1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.dQuantity1.Text = Nothing
        Me.dQuantity1.Top = 0.0625!
        Me.dQuantity1.Width = 0.78125!
        '
        'GroupHeader4
        '
        Me.GroupHeader4.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader4})
        Me.GroupHeader4.Height = 0.1875!
        Me.GroupHeader4.Name = "GroupHeader4"
        '
        'txtHeader4
        '
        Me.txtHeader4.Height = 0.15625!
        Me.txtHeader4.Left = 0.0!
        Me.txtHeader4.Name = "txtHeader4"
        Me.txtHeader4.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo" &
    "-char-set: 1"
        Me.txtHeader4.Text = Nothing
        Me.txtHeader4.Top = 0.0!
        Me.txtHeader4.Width = 7.5!
        '
        'GroupFooter4
        '
        Me.GroupFooter4.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.dGross4, Me.dNet4, Me.Label29, Me.txtFooter4, Me.dQuantity4})
        Me.GroupFooter4.Name = "GroupFooter4"
        '
        'dGross4
        '
        Me.dGross4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.dGross4.DataField = "AmountBilled"
        Me.dGross4.Height = 0.15625!
        Me.dGross4.Left = 9.0!
        Me.dGross4.Name = "dGross4"
        Me.dGross4.OutputFormat = resources.GetString("dGross4.OutputFormat")
        Me.dGross4.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.dGross4.SummaryGroup = "GroupHeader4"
        Me.dGross4.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.dGross4.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.dGross4.Text = Nothing
        Me.dGross4.Top = 0.0625!
        Me.dGross4.Width = 0.78125!
        '
        'dNet4
        '
        Me.dNet4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.dNet4.DataField = "TotalCost"
        Me.dNet4.Height = 0.15625!
        Me.dNet4.Left = 7.5!
        Me.dNet4.Name = "dNet4"
        Me.dNet4.OutputFormat = resources.GetString("dNet4.OutputFormat")
        Me.dNet4.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.dNet4.SummaryGroup = "GroupHeader4"
        Me.dNet4.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.dNet4.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.dNet4.Text = Nothing
        Me.dNet4.Top = 0.0625!
        Me.dNet4.Width = 0.75!
        '
        'Label29
        '
        Me.Label29.Height = 0.15625!
        Me.Label29.HyperLink = Nothing
        Me.Label29.Left = 1.431!
        Me.Label29.Name = "Label29"
        Me.Label29.Style = "font-size: 7pt; font-style: italic; vertical-align: middle; ddo-char-set: 1"
        Me.Label29.Text = "Subtotal for"
        Me.Label29.Top = 0.062!
        Me.Label29.Width = 0.71875!
        '
        'txtFooter4
        '
        Me.txtFooter4.Height = 0.15625!
        Me.txtFooter4.Left = 2.149751!
        Me.txtFooter4.Name = "txtFooter4"
        Me.txtFooter4.Style = "font-size: 7pt; font-style: italic; vertical-align: middle; ddo-char-set: 1"
        Me.txtFooter4.Text = Nothing
        Me.txtFooter4.Top = 0.062!
        Me.txtFooter4.Width = 2.71875!
        '
        'dQuantity4
        '
        Me.dQuantity4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.dQuantity4.DataField = "Quantity"
        Me.dQuantity4.Height = 0.15625!
        Me.dQuantity4.Left = 6.71875!
        Me.dQuantity4.Name = "dQuantity4"
        Me.dQuantity4.OutputFormat = resources.GetString("dQuantity4.OutputFormat")
        Me.dQuantity4.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.dQuantity4.SummaryGroup = "GroupHeader4"
        Me.dQuantity4.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.dQuantity4.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.dQuantity4.Text = Nothing
        Me.dQuantity4.Top = 0.0625!
        Me.dQuantity4.Width = 0.78125!
        '
        'rptInvoiceBackup
        '
        Me.MasterReport = false
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 9.96875!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.GroupHeader2)
        Me.Sections.Add(Me.GroupHeader3)
        Me.Sections.Add(Me.GroupHeader4)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter4)
        Me.Sections.Add(Me.GroupFooter3)
        Me.Sections.Add(Me.GroupFooter2)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fon" &
            "t-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bol" &
            "d; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fon" &
            "t-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        CType(Me.txtType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDetail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dQuantity, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dGross, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dNet, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dMarkup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtComments, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUniqueAutoNbr, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCompanyName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblAccountManager, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblClient, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblInvoiceNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblNet, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblGross, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblMarkup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblType, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblDetail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblQuantity, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblUniqueAutoNbr, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dGross1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dNet1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label23, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFooter1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dQuantity3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dGross2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dNet2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label22, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFooter2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dQuantity2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dGross3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dNet3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFooter3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dQuantity1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dGross4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dNet4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label29, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFooter4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dQuantity4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
#End Region

#Region "Events"

	''' <summary>
	''' Runs once before any data is read, so every width, position and visibility set here holds
	''' for every page. Changing the flags later has no effect.
	''' </summary>
	Private Sub rptInvoiceBackup_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart
		setLogo(Image1, "")

		' The wide setting lets the description run across the voucher column: 0.031 + 4.854
		' reaches 4.885, where Type begins. Sending the voucher controls to the back keeps them
		' beneath the description.
		lblDetail.Width = 4.854
		txtDetail.Width = 4.854

		' The layering matters only when the description is wide, because then it overlaps the
		' voucher column.
		lblUniqueAutoNbr.SendToBack()
		txtUniqueAutoNbr.SendToBack()

		If AutoNbrVisible Then
			' At this width the description ends at 4.0, which is where the voucher column starts.
			lblDetail.Width = 3.969
			txtDetail.Width = 3.969

		End If

		' When AutoNbrVisible is False, the wide 4.854 setting from above stays, and the hidden
		' voucher column leaves no gap.
		lblUniqueAutoNbr.Visible = AutoNbrVisible
		txtUniqueAutoNbr.Visible = AutoNbrVisible

		' The page orientation stays Landscape as set in InitializeComponent; only PrintWidth and
		' control positions change.
		If PortraitLayout Then
			' This removes the three hidden columns: 0.958 + 0.75 + 0.75 = 2.458, so a print width
			' of 9.969 becomes about 7.51.
			PrintWidth -= (lblType.Width + lblNet.Width + lblMarkup.Width)
			lblType.Visible = False
			txtType.Visible = False
			lblNet.Visible = False
			dNet.Visible = False
			' The Net subtotals in all four footers are hidden along with the detail Net box, so
			' no part of that column prints.
			dNet1.Visible = False
			dNet2.Visible = False
			dNet3.Visible = False
			dNet4.Visible = False
			lblMarkup.Visible = False
			dMarkup.Visible = False


			' Each Left is built from the one before it, so this order has to stay. Date moves to
			' 4.885, Quantity to 5.760, and Amount Billed to 6.542, which ends at 7.323.
			lblDate.Left = lblType.Left
			' Each detail box and the footer subtotals copy their header label's Left, so the
			' values stay under their headings.
			txtDate.Left = lblDate.Left
			lblQuantity.Left = lblDate.Left + lblDate.Width
			dQuantity.Left = lblQuantity.Left
			dQuantity1.Left = lblQuantity.Left
			dQuantity2.Left = lblQuantity.Left
			dQuantity3.Left = lblQuantity.Left
			dQuantity4.Left = lblQuantity.Left
			lblGross.Left = lblQuantity.Left + lblQuantity.Width
			' The Gross heading is replaced by the localized 35944 string, matching the S_35944
			' entry passed to loadLanguage.
			lblGross.Text = localize("|35944|Amount Billed|")
			dGross.Left = lblGross.Left
			dGross1.Left = lblGross.Left
			dGross2.Left = lblGross.Left
			dGross3.Left = lblGross.Left
			dGross4.Left = lblGross.Left

			' lblGross ends the row: 6.542 + 0.781 gives about 7.323, which is the new right edge.
			Dim newWidth As Double = lblGross.Left + lblGross.Width
			' Right-aligns the print date to the new edge: 7.323 - 2.031 = 5.292.
			txtDatePrinted.Left = newWidth - txtDatePrinted.Width

			' Image1 and txtCompanyName start at Left 0, so their width equals the new edge.
			Image1.Width = newWidth
			txtCompanyName.Width = newWidth
			' The remaining fields keep their left positions and stretch to the new right edge.
			txtConditions.Width = newWidth - txtConditions.Left
			txtHeader1.Width = newWidth - txtHeader1.Left
			txtHeader12.Width = newWidth - txtHeader12.Left
			txtHeader13.Width = newWidth - txtHeader13.Left
			txtComments.Width = newWidth - txtComments.Left

		End If

	End Sub

	''' <summary>
	''' For each row, FetchData runs before this handler, so dMarkupValue already holds that row's
	''' result.
	''' </summary>
	Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format
		' dMarkup has no DataField. It shows the value that FetchData computed for the current
		' row.
		dMarkup.Value = dMarkupValue
	End Sub

	''' <summary>
	''' Holds state shared between FetchData and Detail_Format. It holds only the most recently
	''' fetched row's markup.
	''' </summary>
	Private dMarkupValue As Double

	''' <summary>
	''' Runs once for each data row. It prepares the markup value and the comment visibility before
	''' Detail formats.
	''' </summary>
	Private Sub rptInvoiceBackup_FetchData(ByVal sender As Object, ByVal eArgs As GrapeCity.ActiveReports.SectionReport.FetchEventArgs) Handles Me.FetchData

		' Markup is AmountBilled divided by TotalCost, with null fields read as 0. For example,
		' 120 billed on a cost of 100 gives a ratio of 1.2, which the next steps turn into 20.0.
		dMarkupValue = m.SafeDiv(m.OverrideNull(Fields("AmountBilled").Value, 0.0, 2), m.OverrideNull(Fields("TotalCost").Value, 0.0, 2), 0D)

		' With a ratio of 0.95, the next step gives 100 × (0.95 − 1) = −5.0, a negative markup.
		Const ONEHUNDRED = 100.0

		' A zero ratio stays 0 instead of becoming -100. After this step the value is a
		' percentage, and Math.Round keeps one decimal, rounding halves to even by default.
		If dMarkupValue <> 0.0 Then dMarkupValue = ONEHUNDRED * (dMarkupValue - 1.0)

		'Round it
		dMarkupValue = Math.Round(dMarkupValue, 1)

		' A null or empty TransactionComments hides the comment line, so the Detail section, which
		' has CanShrink set, takes up less height.
		If m.OverrideNull(Fields("TransactionComments").Value, "") = "" Then
			txtComments.Visible = False
		Else
			txtComments.Visible = True
		End If

	End Sub

	''' <summary>
	''' This handler runs on GroupHeader1.Format, not on a footer. If the row's account manager,
	''' client and invoice all equal the msLast values, GroupFooter1 does not break the page. In VB,
	''' a Nothing string compares equal to "", so unset msLast values match empty fields.
	''' </summary>
	Private Sub GroupFooter1_Format(sender As Object, e As EventArgs) Handles GroupHeader1.Format

		' An exception from a field lookup or a comparison is caught and ignored, so GroupFooter1
		' keeps its current NewPage setting.
		Try
			' And evaluates all three comparisons; the match needs all three fields to equal their
			' msLast values.
			If m.OverrideNull(Fields("AccountManager").Value, "") = msLastAccountManager And
                    m.OverrideNull(Fields("ClientName").Value, "") = msLastClientName And
                    m.OverrideNull(Fields("InvoiceNumber").Value, "") = msLastInvoiceNumber Then
				' Nothing in this handler sets NewPage back, so once it is None it stays None for
				' the rest of the run.
				GroupFooter1.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.None
			End If

		Catch
		End Try

	End Sub

#End Region

End Class

End Namespace
