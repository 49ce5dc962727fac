' Declares the state and control fields of an ActiveReports section report for an invoice body,
' along with its constructor. Public fields hold invoice keys, display switches, tax settings,
' phone and fax text and currency options, which other code can set on the instance. Private
' fields hold the report sections and the text boxes, labels, lines and subreports placed in them.
' Construction runs in a fixed order: the base report first, then InitializeComponent, then
' loadLanguage with a map of display text per control and language.
Imports GALTEVIO.Reports.Framework
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GrapeCity.ActiveReports.Document.Section

Namespace Reports.StandardReports
Partial Public Class rptInvoiceBody
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    ''' <summary>
    ''' Each report instance creates its own DAL object through a field initializer, so it is
    ''' already set when InitializeComponent and loadLanguage run in the constructor.
    ''' </summary>
    Public d As GALTEVIO.Framework.DAL = New GALTEVIO.Framework.DAL
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '' Define all the variables used in the report or in the subreports
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ''common variables
    Public msGLCompanyLogo As String = String.Empty


    ''variables used throughout
    Public mlInvoiceKey As Long
    ''' <summary>
    ''' Created empty for every instance, so entries can be added without a null check; Hashtable
    ''' keys and values are untyped Object.
    ''' </summary>
    Public moFlds As Hashtable = New Hashtable
    ''' <summary>
    ''' A Long field would start at zero anyway, so this initializer only makes the starting
    ''' template key explicit.
    ''' </summary>
    Public mlInvoiceTemplateKey As Long = 0
    'if user wants logo, show on report.  Otherwise, can show static text
    'Company address goes underneath the picture
    'We need a top, left and width
    'Users can add phone and fax to address
    ''' <summary>
    ''' Phone and fax start empty rather than Nothing, so their length can be tested without a null
    ''' check.
    ''' </summary>
    Public msPhone As String = ""
    Public msFax As String = ""
    'client address
    Public miInvoiceLabelForAll As Integer = 0
    ''' <summary>
    ''' The display switches are Integer or Short codes rather than Booleans. miShowDetailLines
    ''' starts at 2 while its neighbours start at 0, so zero is not the default for every switch.
    ''' </summary>
    Public miShowAmountsAtSummary As Integer = 0
    Public miShowDetailLines As Integer = 2
    Public miQtyDescription As Short = 0
    Public mlLineInvoiceKey As Long
    Public mdPercentageSplit As Double
    ''' <summary>
    ''' Declared without an As clause, so the field's type is Object and it starts out holding a
    ''' boxed True.
    ''' </summary>
    Public mbChangeHeader = True
    Public UseGLCompanies As Boolean
    Public ClientLabel As String
    Public mlUserKey As Long
    ''' <summary>
    ''' Protected rather than Public, so only this class and classes derived from it can read or set
    ''' this switch.
    ''' </summary>
    Protected miShowClientUserDefined As Short
    Private miDetailsHeaderBorder As Integer
    'Tax Variables
    Public mlSalesTaxKey As Long
    Public mlSalesTax2Key As Long
    Public mdvOtherTaxes As DataView
    ''' <summary>
    ''' The count of other taxes is a separate field, not taken from mdvOtherTaxes, so its value
    ''' depends only on what is assigned to it.
    ''' </summary>
    Public miNumberOtherTaxes As Integer
    Public miShowSalesTax1 As Integer
    Public miShowSalesTax2 As Integer
    Public miShowOtherTaxes As Integer
    Public miKeepFooterTogether As Short = 0
    Public miShowBillingSummary As Integer = 0
    Public mdTotalEstimate As Double = 0

    ''' <summary>
    ''' Starts empty rather than Nothing, like the phone and fax fields, so its length can be tested
    ''' directly.
    ''' </summary>
    Public msForeignCurrencyID As String = ""
    ''' <summary>
    ''' A Boolean with no initializer, so it starts False until set.
    ''' </summary>
    Public mbRemoveCurrencyFormats As Boolean

    ''' <summary>
    ''' WithEvents lets Handles clauses in this class receive this text box's events, and rebinds
    ''' them whenever the field is reassigned.
    ''' </summary>
    Private WithEvents txtPMLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPM As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '' Declare all the controls used in the report or in the subreports
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Private WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing

    'DataSources
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing


    ''' <summary>
    ''' These controls are plain Private fields without WithEvents, so Handles clauses cannot bind
    ''' to their events the way they can for the sections above.
    ''' </summary>
    Private txtAddress As TextBox = Nothing
    Private txtBillingAddress As TextBox = Nothing
    ''Place where the logo goes... Do we use and image or a text box, depending on size?
    Public Image1 As Picture = Nothing



    Private InvoiceNumber As TextBox = Nothing
    Private InvoiceDate As TextBox = Nothing
    Private DueDate As TextBox = Nothing
    Private TermsDescription As TextBox = Nothing
    Private lblInvoiceNumber As Label = Nothing
    Private lblInvoiceDate As Label = Nothing
    Private lblDueDate As Label = Nothing
    Private lblTerms As Label = Nothing
    Private lblInvoiceHeading As TextBox = Nothing
    Private HeaderComment As TextBox = Nothing

    Private lblCustom3 As TextBox = Nothing
    Private txtCustom3 As TextBox = Nothing
    Private lblCustom4 As TextBox = Nothing
    Private txtCustom4 As TextBox = Nothing
    Private lblCustom5 As TextBox = Nothing
    Private txtCustom5 As TextBox = Nothing
    Private lblCustom6 As TextBox = Nothing
    Private txtCustom6 As TextBox = Nothing
    Private lblCustom7 As TextBox = Nothing
    Private txtCustom7 As TextBox = Nothing
    Private lblCustom8 As TextBox = Nothing
    Private txtCustom8 As TextBox = Nothing
    Private lblCustom9 As TextBox = Nothing
    Private txtCustom9 As TextBox = Nothing
    Private lblCustom10 As TextBox = Nothing
    Private txtCustom10 As TextBox = Nothing
    Private lblCustom1 As TextBox = Nothing
    Private txtCustom1 As TextBox = Nothing
    Private lblCustom2 As TextBox = Nothing
    Private txtCustom2 As TextBox = Nothing
    Private txtProjectLabel As TextBox = Nothing
    Private txtAELabel As TextBox = Nothing
    Private txtProject As TextBox = Nothing
    Private txtAE As TextBox = Nothing
    Private txtClientProject As TextBox = Nothing
    Private txtClientProjectLabel As TextBox = Nothing
    Private CFSubReport As SubReport = Nothing
    Private txtProjectDescription As TextBox = Nothing
    Private lblProjectDescription As TextBox = Nothing
    Private txtProductNameLabel As TextBox = Nothing
    Private txtDivisionNameLabel As TextBox = Nothing
    Private txtProductName As TextBox = Nothing
    Private txtDivisionName As TextBox = Nothing
    Private lblDescription As TextBox = Nothing
    Private lblQuantity As TextBox = Nothing
    Private lblUnitAmount As TextBox = Nothing
    Private lblTotalAmount As TextBox = Nothing
    Private Line5 As Line = Nothing
    Private srDetail As SubReport = Nothing
    Private lblNoLines As Label = Nothing
    Private lblInvoiceSubtotal As Label = Nothing
    Private lblAppliedPayments As Label = Nothing
    Private txtBilledAmount As TextBox = Nothing
    Private txtPaymentAmount As TextBox = Nothing
    Private lblAdvBilling As Label = Nothing
    Private txtDiscountAmount As TextBox = Nothing
    Private lblAmountDue As Label = Nothing
    Private txtAmountDue As TextBox = Nothing
    Private txtInvoiceBilledTimeAmount As TextBox = Nothing
    Private txtInvoiceBilledExpenseAmount As TextBox = Nothing
    Private txtSalesTaxDescription1 As TextBox = Nothing
    Private txtSalesTaxAmount1 As TextBox = Nothing
    ''' <summary>
    ''' This field has no initializer, but a reference-type field starts as Nothing either way, so
    ''' it begins in the same state as its neighbours.
    ''' </summary>
    Private lblInvoiceTotal As Label
    Private txtInvoiceTotal As TextBox = Nothing
    Private txtFooterComment As TextBox = Nothing
    Private lblSalesTaxSubtotal As Label = Nothing
    Private txtSalesTaxSubtotal As TextBox = Nothing
    Private lblSalesTaxSubtotal2 As Label = Nothing
    Private txtSalesTaxSubtotal2 As TextBox = Nothing
    Private txtSalesTaxDescription2 As TextBox = Nothing
    Private txtSalesTaxAmount2 As TextBox = Nothing
    Private srOtherTaxes As SubReport
    Private lblPriorInvoices As Label = Nothing
    Private txtPriorInvoices As TextBox = Nothing
    Private lblBilledToDate As Label = Nothing
    Private txtBilledToDate As TextBox = Nothing
    Private lblTotalEstimate As Label = Nothing
    Private txtTotalEstimate As TextBox = Nothing
    Private lblToBill As Label = Nothing
    Private txtToBill As TextBox = Nothing
    Private lblPage2 As TextBox = Nothing
    Private lblPage4 As TextBox = Nothing
    Private lblPage1 As Label = Nothing
    Private lblPage3 As Label = Nothing
    ''' <summary>
    ''' Friend rather than Private, so other code in the same assembly can reach this subreport
    ''' control directly.
    ''' </summary>
    Friend WithEvents CFSubReportComp As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Private WithEvents lblAdvBillingTaxes As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtDiscountAmountTaxes As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtCampaignNameLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtCampaignName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtClientCampaignNumberLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtClientCampaignNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox

    ''' <summary>
    ''' VB runs the field initializers right after MyBase.New returns. The DAL, the Hashtable and
    ''' all default values are therefore in place before InitializeComponent is called.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' The argument is a JSON-style object keyed by control name or by an S_ entry. Control
        ' entries with an empty object carry no translations. Filled entries give a 'text' default
        ' plus DE, ES and FR variants and a stringKey; for S_ entries the number after the prefix
        ' equals the stringKey, for example 'S_35950' carries stringKey 35950. The call comes
        ' after InitializeComponent, so the controls the map names have been set up by then.
        loadLanguage("{'txtCustom8':{},'txtProductName':{},'S_35946':{'text':'AE','DE':'Ae','stringKey':35946,'ES':'Ae','FR':'Ae'},'txtCustom4':{},'InvoiceNumber':{},'txtCustom3':{},'txtPaymentAmount':{},'txtSalesTaxDescription2':{'FR':'SalesTaxDescription (en)','stringKey':34243,'text':'SalesTaxDescription','ES':'SalesTaxDescription','DE':'SalesTaxDescription'},'txtSalesTaxDescription1':{'FR':'Taxe de vente','stringKey':34244,'text':'Sales Tax','ES':'Impuesto sobre las ventas','DE':'Umsatzsteuer'},'txtFooterComment':{},'txtAE':{},'txtProjectLabel':{},'txtInvoiceBilledExpenseAmount':{},'lblCustom10':{},'lblCustom8':{},'txtDivisionNameLabel':{},'DueDate':{},'txtSalesTaxSubtotal':{},'txtAmountDue':{},'lblCustom2':{},'lblPage4':{},'S_35952':{'text':' Date','DE':' Datum','stringKey':35952,'ES':' Fecha','FR':' Date'},'txtProject':{},'S_35950':{'text':'Phone: ','DE':'Telefon: ','stringKey':35950,'ES':'Teléfono: ','FR':'Téléphone: '},'txtProjectDescription':{},'S_35955':{'text':'Total with ','DE':'Insgesamt mit ','stringKey':35955,'ES':'Total con ','FR':'Total avec '},'S_35954':{'text':' Subtotal','DE':' Teilsumme','stringKey':35954,'ES':' Subtotal','FR':' Sous-total'},'HeaderComment':{},'txtCampaignName':{},'txtSalesTaxSubtotal2':{},'txtClientProject':{},'txtCustom9':{},'txtAELabel':{},'txtProductNameLabel':{},'txtBilledAmount':{},'txtSalesTaxAmount2':{},'InvoiceDate':{},'txtCustom10':{},'txtTotalEstimate':{},'txtCampaignNameLabel':{},'txtDivisionName':{},'lblDescription':{'FR':'Description','stringKey':34246,'text':'Description','ES':'Descripción','DE':'Beschreibung'},'lblQuantity':{'FR':'Quantité','stringKey':34245,'text':'Quantity','ES':'Cantidad','DE':'Menge'},'lblCustom7':{},'txtCustom7':{},'S_35945':{'text':'Project','DE':'Projekt','stringKey':35945,'ES':'Proyecto','FR':'Projet'},'lblCustom4':{},'S_35953':{'text':' Total','DE':' gesamt','stringKey':35953,'ES':' Total','FR':' Total'},'txtCustom5':{},'lblInvoiceHeading':{'FR':' Facture','stringKey':34247,'text':' Invoice','ES':' Factura','DE':' Rechnung'},'S_35951':{'text':'Fax: ','DE':'Fax: ','stringKey':35951,'ES':'Fax: ','FR':'Fax: '},'txtCustom1':{},'txtBilledToDate':{},'lblCustom5':{},'lblUnitAmount':{'FR':'Taux unitaire','stringKey':34248,'text':'Unit Rate','ES':'Tasa unitaria','DE':'Einheitsrate'},'txtDiscountAmount':{},'lblCustom1':{},'txtClientProjectLabel':{},'txtToBill':{},'lblCustom9':{},'lblCustom6':{},'lblCustom3':{},'txtAddress':{},'lblTotalAmount':{'FR':'Montant','stringKey':34249,'text':'Amount','ES':'Cantidad','DE':'Menge'},'txtPriorInvoices':{},'S_35949':{'text':'Division Name','DE':'Divisionsname','stringKey':35949,'ES':'Nombre de la división','FR':'Nom de la division'},'S_35948':{'text':'Product Name','DE':'Produktname','stringKey':35948,'ES':'Nombre del producto','FR':'Nom du produit'},'txtSalesTaxAmount1':{},'lblPage2':{},'TermsDescription':{},'txtDiscountAmountTaxes':{},'S_35947':{'text':'Campaign Name','DE':'Kampagnenname','stringKey':35947,'ES':'Nombre de la campaña','FR':'Nom de la campagne'},'txtInvoiceTotal':{},'txtInvoiceBilledTimeAmount':{},'txtCustom6':{},'txtCustom2':{},'txtBillingAddress':{}}")
    End Sub

End Class
End Namespace
