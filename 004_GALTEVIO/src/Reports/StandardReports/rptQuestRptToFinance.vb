' Declares the fields and constructor of a GrapeCity ActiveReports section report derived from
' ActiveReportBase; its title text speaks of vendor invoice data sent to finance. Construction
' runs in a fixed order: the base report is built first, then InitializeComponent, then a
' localization table is passed to loadLanguage. That order matters because the table's keys name
' text box fields here, and those fields hold Nothing until initialization sets them. The public
' data source, the two DataViews and the two group sections are the members that code outside the
' class can reach.
Imports GrapeCity.ActiveReports
Imports GALTEVIO.Messaging
Imports GALTEVIO.Data
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.BaseAppComponents
Imports GALTEVIO.Authentication
Imports GALTEVIO.Reports.Framework
Imports com.TheSilentGroup.Fluorine.ClientConversions
Imports GALTEVIO.Collections
Imports GrapeCity.ActiveReports.Document.Drawing

Namespace Reports.StandardReports
    Partial Public Class rptQuestRptToFinance
        Inherits ActiveReportBase

        ''' <summary>
        ''' Starts as Nothing. Because it is Public, code outside the report can assign it.
        ''' </summary>
        Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
        ''' <summary>
        ''' These label boxes take their captions from the language table under their own names. For
        ''' example, Field2 has the entry 'Invoice Date', with French, Spanish and German forms
        ''' beside it. Renaming one of these fields also means renaming its key in the table passed
        ''' to loadLanguage.
        ''' </summary>
        Private Field2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field7 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field9 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field56 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field60 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Public, unlike the other boxes in this block, so outside code can set its text. Its
        ''' entry in the language table is empty, so that table supplies no caption for it.
        ''' </summary>
        Public txtHeader1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' These detail boxes have empty entries in the language table. Their text therefore does
        ''' not come from that table's translations.
        ''' </summary>
        Private txtDetail As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtActualHours As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtLaborGross As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtInvoiceNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field61 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Field43 and Field61 have empty entries in the language table, as does Field54. Field55
        ''' carries the 'Grand Total:' caption.
        ''' </summary>
        Private Field43 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field54 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field55 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Declared with no initializer, so both views are Nothing until something assigns them.
        ''' Being Public, they can be set from outside the class.
        ''' </summary>
        Public dvAttHeaders As DataView
        Public dvAttDetails As DataView
        ''' <summary>
        ''' As a Long field with no initializer, it starts at 0.
        ''' </summary>
        Private voucherKey As Long


#Region " Active Reports Designer generated code "

        ' Fields
        Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
        ''' <summary>
        ''' The sections are declared WithEvents so that methods can handle their events through
        ''' Handles clauses instead of AddHandler calls.
        ''' </summary>
        Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
        ''' <summary>
        ''' Only the group header and group footer sections are Public. The other sections stay
        ''' Private to the class.
        ''' </summary>
        Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
        Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
        Public WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
        Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
        Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
        ''' <summary>
        ''' These numbered boxes are Friend WithEvents with no initializer. They are visible across
        ''' the assembly and stay Nothing until initialization.
        ''' </summary>
        Friend WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox8 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox11 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox13 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox14 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox15 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox16 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox17 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox18 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox19 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox20 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox21 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox22 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox23 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox24 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox25 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox26 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox27 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox28 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox29 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox30 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' There are ten txtLinks boxes, numbered like the ten GF-suffixed boxes that follow them.
        ''' When adding or removing one of a pair, keep both sets in step.
        ''' </summary>
        Friend WithEvents txtLinks As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents txtLinks2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents txtLinks3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents txtLinks4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents txtLinks5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents txtLinks6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents txtLinks7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents txtLinks8 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents txtLinks9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents txtLinks10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents txtLinksGF As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents txtLinks2GF As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents txtLinks3GF As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents txtLinks4GF As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents txtLinks5GF As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents txtLinks6GF As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents txtLinks7GF As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents txtLinks8GF As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents txtLinks9GF As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents txtLinks10GF As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox31 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox32 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox33 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox34 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox35 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox36 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox37 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox38 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox41 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox42 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox43 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox44 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox45 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox46 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox47 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox48 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox49 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox50 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox51 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Friend WithEvents TextBox52 As GrapeCity.ActiveReports.SectionReportModel.TextBox

        ''' <summary>
        ''' Builds the report in three dependent steps. Each later step assumes the earlier one has
        ''' run.
        ''' </summary>
        Public Sub New()
            ' The base class is constructed first, so that ActiveReportBase state exists before
            ' this class initializes its components or loads language text.
            MyBase.New()
            InitializeComponent()
            ' The argument is a JSON-like table keyed by control name. Each non-empty entry holds
            ' 'text', the FR, ES and DE forms and a stringKey. Empty entries such as
            ' 'txtDetail':{} list a control without giving it any text. The key 'S_36063' does not
            ' name a field of this class and carries the report's title string. The call comes
            ' after InitializeComponent because the named boxes are Nothing before then.
            loadLanguage("{'Field55':{'FR':'Grand Total:','stringKey':34669,'text':'Grand Total:','ES':'Total general:','DE':'Gesamtsumme:'},'Field54':{},'Field56':{'FR':'Numéro de facture','stringKey':34670,'text':'Invoice Number','ES':'Número de factura','DE':'Rechnungsnummer'},'txtHeader1':{},'S_36063':{'text':'Quest Vendor Invoice Data - For Transmission to Finance','DE':'Rechnungdaten des Quest-Anbieters - Für die Übertragung an die Finanzwelt','stringKey':36063,'ES':'Datos de la factura del proveedor de Quest - Para la transmisión a la financiación','FR':'Données de facture du fournisseur Quest - Pour transmission au financement'},'Field7':{'FR':'Coût net de ligne','stringKey':34671,'text':'Line Net Cost','ES':'Costo neto de la línea','DE':'Leitung Nettokosten'},'txtLaborGross':{},'Field43':{},'Field9':{'FR':'ID du fournisseur','stringKey':34672,'text':'Vendor ID','ES':'ID de proveedor','DE':'Kreditoren-ID'},'Field2':{'FR':'Date de la facture','stringKey':34673,'text':'Invoice Date','ES':'Fecha de la factura','DE':'Rechnungsdatum'},'txtDetail':{},'Field61':{},'Field60':{'FR':'Montant d’approbation maximum','stringKey':34674,'text':'Max Approval Amount','ES':'Importe máximo de aprobación','DE':'Max. Genehmigungsbetrag'},'txtActualHours':{},'txtInvoiceNumber':{}}")
        End Sub
#End Region

    End Class

End Namespace
